' Stand-in for the Silverlight runtime: System.Windows.Controls, plain objects without drawing.
' Extras: ButtonBase.PerformClick() (a ToggleButton toggles first); DataGrid.EditCell(columnIndex);
' FileDialog.Answer (prompt -> path; Nothing or blank: cancelled) answers SaveFileDialog and OpenFileDialog.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows.Media

Namespace System.Windows.Controls
    Public Class UIElementCollection
        Inherits Collection(Of UIElement)
        Private ReadOnly _owner As DependencyObject
        Friend Sub New(owner As DependencyObject)
            _owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As UIElement)
            FrameworkElement.Adopt(item, _owner)
            MyBase.InsertItem(index, item)
        End Sub
    End Class

    Public Class ItemCollection
        Inherits Collection(Of Object)
        Private ReadOnly _owner As ItemsControl
        Friend Sub New(owner As ItemsControl)
            _owner = owner
        End Sub
        Protected Overrides Sub InsertItem(index As Integer, item As Object)
            FrameworkElement.Adopt(item, _owner)
            MyBase.InsertItem(index, item)
            If TypeOf _owner Is TabControl AndAlso CType(_owner, TabControl)._index < 0 Then CType(_owner, TabControl)._index = 0
        End Sub
    End Class

    Public Class Control
        Inherits FrameworkElement
        Public Property IsEnabled As Boolean = True
        Public Property Background As Brush
        ''' <summary>
        ''' Focus always reports True in this stub, while Silverlight returns False when the control
        ''' cannot take focus.
        ''' </summary>
        Public Function Focus() As Boolean
            Return True
        End Function
    End Class

    Public Class ContentControl
        Inherits Control
        Private _content As Object
        Public Property Content As Object
            Get
                Return _content
            End Get
            Set(value As Object)
                _content = value
                FrameworkElement.Adopt(value, Me)
            End Set
        End Property
    End Class

    Public Class UserControl
        Inherits ContentControl
    End Class

    Public Class Label
        Inherits ContentControl
    End Class

    Public Class TabItem
        Inherits ContentControl
        Public Property Header As Object
    End Class

    Public Class Panel
        Inherits FrameworkElement
        Public Sub New()
            Children = New UIElementCollection(Me)
        End Sub
        Public ReadOnly Property Children As UIElementCollection
        Public Property Background As Brush
    End Class

    Public Class Grid
        Inherits Panel
    End Class

    Public Class Border
        Inherits FrameworkElement
        Private _child As UIElement
        Public Property Background As Brush
        Public Property Child As UIElement
            Get
                Return _child
            End Get
            Set(value As UIElement)
                _child = value
                FrameworkElement.Adopt(value, Me)
            End Set
        End Property
    End Class

    Public Class ButtonBase
        Inherits ContentControl
        Public Event Click As RoutedEventHandler
        Public Sub PerformClick()
            Application.Route(AddressOf OnClick)
        End Sub
        Protected Overridable Sub OnClick()
            RaiseEvent Click(Me, New RoutedEventArgs)
        End Sub
    End Class

    Public Class Button
        Inherits ButtonBase
    End Class

    Public Class ToggleButton
        Inherits ButtonBase
        Public Property IsChecked As Boolean? = False
        Protected Overrides Sub OnClick()
            IsChecked = Not IsChecked.GetValueOrDefault()
            MyBase.OnClick()
        End Sub
    End Class

    Public Class CheckBox
        Inherits ToggleButton
    End Class

    Public Class TextBlock
        Inherits FrameworkElement
        Public Property Text As String = ""
    End Class

    Public Delegate Sub TextChangedEventHandler(sender As Object, e As TextChangedEventArgs)

    Public Class TextChangedEventArgs
        Inherits RoutedEventArgs
    End Class

    Public Class TextBox
        Inherits Control
        Private _text As String = ""
        Public Event TextChanged As TextChangedEventHandler
        Public Property Text As String
            Get
                Return _text
            End Get
            Set(value As String)
                If value Is Nothing Then value = ""
                If value = _text Then Return
                _text = value
                Application.Route(Sub() RaiseEvent TextChanged(Me, New TextChangedEventArgs))
            End Set
        End Property
        ''' <summary>
        ''' The empty body here leaves no selection at all, whereas Silverlight selects the given
        ''' range of the text.
        ''' </summary>
        Public Sub [Select](start As Integer, length As Integer)
        End Sub
    End Class

    Public Class PasswordBox
        Inherits Control
        Public Property Password As String = ""
    End Class

    Public Class RichTextBox
        Inherits Control
    End Class

    Public Class Image
        Inherits FrameworkElement
        Public Property Source As ImageSource
    End Class

    Public Class ProgressBar
        Inherits Control
        Public Property Value As Double
        Public Property Minimum As Double
        Public Property Maximum As Double = 100
    End Class

    Public Class ItemsControl
        Inherits Control
        Private _source As IEnumerable
        Public Sub New()
            Items = New ItemCollection(Me)
        End Sub
        Public ReadOnly Property Items As ItemCollection
        Public Property ItemsSource As IEnumerable
            Get
                Return _source
            End Get
            Set(value As IEnumerable)
                _source = value
                If TypeOf Me Is Selector Then CType(Me, Selector)._index = -1
            End Set
        End Property
    End Class

    Public Delegate Sub SelectionChangedEventHandler(sender As Object, e As SelectionChangedEventArgs)

    Public Class SelectionChangedEventArgs
        Inherits RoutedEventArgs
        Public Sub New(removedItems As IList, addedItems As IList)
            Me.RemovedItems = removedItems
            Me.AddedItems = addedItems
        End Sub
        Public ReadOnly Property RemovedItems As IList
        Public ReadOnly Property AddedItems As IList
    End Class

    Public Class Selector
        Inherits ItemsControl
        Friend _index As Integer = -1
        Public Event SelectionChanged As SelectionChangedEventHandler

        Private Function View() As IList
            If ItemsSource Is Nothing Then Return Items
            If TypeOf ItemsSource Is IList Then Return ItemsSource
            Return ItemsSource.Cast(Of Object)().ToList()
        End Function

        Public Property SelectedIndex As Integer
            Get
                Return _index
            End Get
            Set(value As Integer)
                If value < -1 OrElse value >= View().Count Then Throw New ArgumentOutOfRangeException(NameOf(SelectedIndex))
                If value = _index Then Return
                Dim removed = SelectedItem
                _index = value
                Dim e As New SelectionChangedEventArgs(If(removed Is Nothing, {}, {removed}), If(SelectedItem Is Nothing, {}, {SelectedItem}))
                Application.Route(Sub() RaiseEvent SelectionChanged(Me, e))
            End Set
        End Property

        Public Property SelectedItem As Object
            Get
                Dim list = View()
                Return If(_index >= 0 AndAlso _index < list.Count, list(_index), Nothing)
            End Get
            Set(value As Object)
                SelectedIndex = View().IndexOf(value)
            End Set
        End Property
    End Class

    Public Class ComboBox
        Inherits Selector
    End Class

    Public Class ListBox
        Inherits Selector
    End Class

    Public Class TabControl
        Inherits Selector
    End Class

    Public Class DataGridColumn
        Inherits DependencyObject
        Public Property Header As Object
        Public Property Visibility As Visibility
    End Class

    Public Class DataGridTextColumn
        Inherits DataGridColumn
    End Class

    Public Class DataGridPreparingCellForEditEventArgs
        Inherits EventArgs
        Friend Sub New(column As DataGridColumn)
            Me.Column = column
        End Sub
        Public ReadOnly Property Column As DataGridColumn
    End Class

    Public Class DataGridCellEditEndedEventArgs
        Inherits EventArgs
        Friend Sub New(column As DataGridColumn)
            Me.Column = column
        End Sub
        Public ReadOnly Property Column As DataGridColumn
    End Class

    Public Class DataGrid
        Inherits Selector
        Public ReadOnly Property Columns As New ObservableCollection(Of DataGridColumn)
        Public Event PreparingCellForEdit As EventHandler(Of DataGridPreparingCellForEditEventArgs)
        Public Event CellEditEnded As EventHandler(Of DataGridCellEditEndedEventArgs)

        ''' <summary>
        ''' This stub does not scroll at all; Silverlight brings the given item and column into
        ''' view.
        ''' </summary>
        Public Sub ScrollIntoView(item As Object, column As DataGridColumn)
        End Sub

        Public Sub EditCell(columnIndex As Integer)
            Dim column = Columns(columnIndex)
            Application.Route(Sub() RaiseEvent PreparingCellForEdit(Me, New DataGridPreparingCellForEditEventArgs(column)))
            Application.Route(Sub() RaiseEvent CellEditEnded(Me, New DataGridCellEditEndedEventArgs(column)))
        End Sub
    End Class

    Public MustInherit Class FileDialog
        Public Shared Property Answer As Func(Of String, String)
        Public Property Filter As String
        Protected _path As String

        ''' <summary>
        ''' Silverlight throws a SecurityException when a file dialog is not shown from a
        ''' user-initiated action, but this stub asks Answer whatever the caller.
        ''' </summary>
        Protected Function Ask(prompt As String) As Boolean?
            _path = Answer?.Invoke(prompt & " " & Filter)
            Return Not String.IsNullOrWhiteSpace(_path)
        End Function
    End Class

    Public NotInheritable Class SaveFileDialog
        Inherits FileDialog
        Public Property DefaultExt As String

        Public Function ShowDialog() As Boolean?
            Return Ask("save file")
        End Function

        Public Function OpenFile() As Stream
            Return IO.File.Create(_path)
        End Function
    End Class

    Public NotInheritable Class OpenFileDialog
        Inherits FileDialog
        Public Property Multiselect As Boolean

        Public Function ShowDialog() As Boolean?
            Return Ask("open file")
        End Function

        Public ReadOnly Property File As FileInfo
            Get
                Return If(String.IsNullOrWhiteSpace(_path), Nothing, New FileInfo(_path))
            End Get
        End Property
    End Class
End Namespace
