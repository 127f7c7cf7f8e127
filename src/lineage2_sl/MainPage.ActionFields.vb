Imports System.Windows.Controls
Imports System.Windows

Namespace lineage2_sl
    Partial Public NotInheritable Class MainPage
        Inherits UserControl

#Region "Variables"
#Region "References"
#Region "Standard References"
        ''' <summary>
        ''' Every field here is Friend WithEvents, so a method in this partial class with a Handles
        ''' clause for one of them runs for whichever control the field holds at the time. Assigning
        ''' a new control moves those handlers to it. Until a field is assigned it is Nothing, so
        ''' its handlers cannot fire and reading its members throws NullReferenceException.
        ''' </summary>
        Friend WithEvents FirstOptionCheckBox As CheckBox
        Friend WithEvents SecondOptionCheckBox As CheckBox
        Friend WithEvents ThirdOptionCheckBox As CheckBox
        Friend WithEvents FirstActionButton As Button
        Friend WithEvents FourthOptionCheckBox As CheckBox
        Friend WithEvents FifthOptionCheckBox As CheckBox
        Friend WithEvents SecondActionButton As Button
        ''' <summary>
        ''' Grid and Border fields are also WithEvents, so their own events, such as size or mouse
        ''' events, can be handled the same way as button clicks.
        ''' </summary>
        Friend WithEvents MainGrid As Grid
        ''' <summary>
        ''' While ItemListBox has ItemsSource set, changing its Items collection directly throws
        ''' InvalidOperationException, so a list is filled either through Items or through
        ''' ItemsSource, not both.
        ''' </summary>
        Friend WithEvents ItemListBox As ListBox
        Friend WithEvents ThirdActionButton As Button
        Friend WithEvents ContentGrid2 As Grid
        Friend WithEvents OuterBorder As Border
        Friend WithEvents FourthActionButton As Button
        ''' <summary>
        ''' Setting Text on this or any other control field from a thread other than the UI thread
        ''' throws, so updates from background work must go through the page's Dispatcher.
        ''' </summary>
        Friend WithEvents StatusTextBlock As TextBlock
        Friend WithEvents FifthActionButton As Button
        Friend WithEvents SixthActionButton As Button
        Friend WithEvents SeventhActionButton As Button
        Friend WithEvents FirstInputTextBox As TextBox
        Friend WithEvents InputGrid As Grid
        Friend WithEvents InputBorder As Border
        Friend WithEvents EighthActionButton As Button
        Friend WithEvents FirstTextBlock As TextBlock
        Friend WithEvents SecondTextBlock As TextBlock
        Friend WithEvents ThirdTextBlock As TextBlock
        Friend WithEvents FourthTextBlock As TextBlock
        Friend WithEvents SecondInputTextBox As TextBox
        Friend WithEvents ThirdInputTextBox As TextBox
        ''' <summary>
        ''' The Label type used by these fields comes from the Silverlight SDK assemblies rather
        ''' than the core runtime.
        ''' </summary>
        Friend WithEvents ClickableLabel As Label
        Friend WithEvents DetailGrid As Grid
        Friend WithEvents FirstLabel As Label
        Friend WithEvents ResizingTextBlock As TextBlock
        Friend WithEvents SecondLabel As Label
        Friend WithEvents ScalingTextBlock As TextBlock
        ''' <summary>
        ''' ProgressBar coerces Value into the range from Minimum to Maximum, which is 0 to 100 by
        ''' default, so setting it to 150 shows 100 and setting it to -5 shows 0.
        ''' </summary>
        Friend WithEvents LoadingProgressBar As ProgressBar
        Friend WithEvents FooterGrid As Grid
        Friend WithEvents FooterBorder As Border
        Friend WithEvents FourthInputTextBox As TextBox
        Friend WithEvents NinthActionButton As Button
        Friend WithEvents FifthInputTextBox As TextBox
        Friend WithEvents TenthActionButton As Button
        Friend WithEvents ThirdLabel As Label
        Friend WithEvents FourthLabel As Label

        Friend WithEvents EleventhActionButton As Button
        Friend WithEvents TwelfthActionButton As Button
        Friend WithEvents SideGrid As Grid
        Friend WithEvents SideBorder As Border
        Friend WithEvents ThirteenthActionButton As Button

        Friend WithEvents FourteenthActionButton As Button
        Friend WithEvents FifteenthActionButton As Button
        Friend WithEvents SixteenthActionButton As Button

        Friend WithEvents SeventeenthActionButton As Button
        Friend WithEvents EighteenthActionButton As Button
        Friend WithEvents NineteenthActionButton As Button
        Friend WithEvents TwentiethActionButton As Button
        Friend WithEvents TwentyFirstActionButton As Button

        Friend WithEvents TwentySecondActionButton As Button
        Friend WithEvents TwentyThirdActionButton As Button
        Friend WithEvents TwentyFourthActionButton As Button
        Friend WithEvents TwentyFifthActionButton As Button
        Friend WithEvents NavigationGrid As Grid
        Friend WithEvents NavigationBorder As Border
        Friend WithEvents TwentySixthActionButton As Button
        Friend WithEvents FifthTextBlock As TextBlock
        Friend WithEvents TwentySeventhActionButton As Button
        Friend WithEvents SixthInputTextBox As TextBox
        Friend WithEvents TwentyEighthActionButton As Button
        Friend WithEvents TwentyNinthActionButton As Button
        Friend WithEvents HeaderGrid As Grid
        Friend WithEvents HeaderBorder As Border
        Friend WithEvents ThirtiethActionButton As Button

        ''' <summary>
        ''' A Button raises Click only while IsEnabled is True, so setting IsEnabled to False on any
        ''' of these buttons keeps its Handles method from running.
        ''' </summary>
        Friend WithEvents ThirtyFirstActionButton As Button
        Friend WithEvents ThirtySecondActionButton As Button
        Friend WithEvents ThirtyThirdActionButton As Button
#End Region
#End Region
#End Region
    End Class
End Namespace
