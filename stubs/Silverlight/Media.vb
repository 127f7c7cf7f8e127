' Stand-in for the Silverlight runtime: System.Windows.Media and System.Windows.Media.Imaging.
' BitmapImage.SetSource queues ImageOpened (stream with data) or ImageFailed (otherwise) to the Dispatcher, as Silverlight does.
Namespace System.Windows.Media
    Public Structure Color
        Public Property A As Byte
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte
        Public Shared Function FromArgb(a As Byte, r As Byte, g As Byte, b As Byte) As Color
            Return New Color With {.A = a, .R = r, .G = g, .B = b}
        End Function
    End Structure

    Public NotInheritable Class Colors
        Public Shared ReadOnly Property White As Color = Color.FromArgb(255, 255, 255, 255)
    End Class

    Public Class Brush
        Inherits DependencyObject
    End Class

    Public Class SolidColorBrush
        Inherits Brush
        Public Sub New()
        End Sub
        Public Sub New(color As Color)
            Me.Color = color
        End Sub
        Public Property Color As Color
    End Class

    Public Class ImageSource
        Inherits DependencyObject
    End Class

    Public Class Transform
        Inherits DependencyObject
    End Class

    Public Class TranslateTransform
        Inherits Transform
        Public Property X As Double
        Public Property Y As Double
    End Class
End Namespace

Namespace System.Windows.Media.Imaging
    Public Class BitmapImage
        Inherits ImageSource
        Public Event ImageOpened As EventHandler(Of RoutedEventArgs)
        Public Event ImageFailed As EventHandler(Of ExceptionRoutedEventArgs)

        ''' <summary>
        ''' No image is decoded here, so any stream with data raises ImageOpened even if it is not a
        ''' valid image, whereas Silverlight raises ImageFailed for such data.
        ''' </summary>
        Public Sub SetSource(streamSource As IO.Stream)
            If streamSource IsNot Nothing AndAlso streamSource.Length > 0 Then
                Dispatcher.BeginInvoke(Sub() RaiseEvent ImageOpened(Me, New RoutedEventArgs))
            Else
                Dispatcher.BeginInvoke(Sub() RaiseEvent ImageFailed(Me, New ExceptionRoutedEventArgs(New IO.InvalidDataException("The image stream is empty."))))
            End If
        End Sub
    End Class
End Namespace
