Imports System.IO
Imports System.Windows
Imports System.Windows.Media.Imaging
Imports System.Windows.Resources

Namespace ___zalroto
Partial Public NotInheritable Class ImageResourceLoader
    ''' <summary>
    ''' Loads item icons and recipe rows from the resource package held in _primaryStream, taking
    ''' the shared sync lock around each access to it and to the pending-image list. Each bitmap is
    ''' recorded as pending until it opens, and OnImageOpened then detaches both handlers and drops
    ''' the record. ByteStringConverter holds small conversion helpers and a blocking OK/Cancel
    ''' prompt.
    ''' </summary>
    Public Shared Function GetIconPath(itemId As Integer) As String
        Return "icon/" & itemId & ".png"
    End Function

    Public Shared Function LoadBitmap(path As String) As BitmapImage
        Dim bmp As New BitmapImage
        Dim res As StreamResourceInfo = Nothing
        SyncLock sync
            _pendingImages.Add(New PendingImage With {.name = path, ._bmp = bmp})
            ' With no package loaded, res stays Nothing and the bitmap gets no source.
            If _primaryStream IsNot Nothing Then res = Application.GetResourceStream(New StreamResourceInfo(_primaryStream, Nothing), New Uri(path, UriKind.Relative))
        End SyncLock
        AddHandler bmp.ImageOpened, AddressOf OnImageOpened
        AddHandler bmp.ImageFailed, AddressOf ImageFailed
        bmp.SetSource(If(res Is Nothing, Nothing, res.Stream))
        Return bmp
    End Function

    Private Shared Sub OnImageOpened(sender As Object, e As RoutedEventArgs)
        Dim bmp = TryCast(sender, BitmapImage)

        RemoveHandler bmp.ImageOpened, AddressOf OnImageOpened
        RemoveHandler bmp.ImageFailed, AddressOf ImageFailed
        ReleaseImage(bmp)
    End Sub

    Private Shared Sub ReleaseImage(bmp As BitmapImage)
        SyncLock sync
            _pendingImages.RemoveAll(Function(p) p._bmp Is bmp)
        End SyncLock
    End Sub

    Public Shared Function GetRecipeFields(recipeId As UInteger) As String()
        Dim res As StreamResourceInfo
        SyncLock sync
            res = Application.GetResourceStream(New StreamResourceInfo(_primaryStream, Nothing), New Uri("recipe.txt", UriKind.Relative))
        End SyncLock
        Using reader As New StreamReader(res.Stream)
            Do While reader.Peek() >= 0
                Dim fields() As String = reader.ReadLine().Split(_separator)
                ' Returns the first line whose first field equals the id in decimal; with no match
                ' it returns Nothing.
                If fields(0) = recipeId.ToString() Then Return fields
            Loop
        End Using
        Return Nothing
    End Function
End Class

Partial Public NotInheritable Class ByteStringConverter
    Public Shared Function DecodeByte(b As Byte) As String
        ' Gives the character with the same code as the byte, 0 to 255.
        Return ChrW(b)
    End Function

    Public Shared Function IntegerToString(n As Integer) As String
        Return n.ToString()
    End Function

    Public Shared Sub Confirm(question As String, answer As Action(Of Boolean))
        ' MessageBox.Show blocks, so the callback runs before Confirm returns, with True only for
        ' OK.
        answer(MessageBox.Show(question, String.Empty, MessageBoxButton.OKCancel) = MessageBoxResult.OK)
    End Sub
End Class
End Namespace
