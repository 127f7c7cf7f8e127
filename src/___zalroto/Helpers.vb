' Gathers small shared helpers: clearing a byte range, shared stream, resource and pending-image
' state for image loading, a fixed catalog of chronicle entries, and byte-to-text conversion.
' ImageResourceLoader keeps all of its state in Shared fields, so every caller works on the same
' buffers, readers and pending list. ChronicleCatalog.Load returns a fresh catalog on every call,
' and literal text is passed through StringDecoder.Decode before it is stored.
Namespace ___zalroto
Public NotInheritable Class ArrayUtil

    ''' <summary>
    ''' Sets each byte from startIndex through startIndex + length - 1 to zero, so startIndex 2 with
    ''' length 3 clears indices 2, 3 and 4. A length of zero or less clears nothing. A range past
    ''' the end of the array throws at the first index that does not exist, and the bytes before it
    ''' are already cleared.
    ''' </summary>
    Public Shared Sub Clear(ByRef source As Byte(), startIndex As Integer, length As Integer)
        For i = startIndex To (startIndex + length) - 1
            source(i) = 0
        Next i
    End Sub

End Class



Partial Public NotInheritable Class ImageResourceLoader

    Private Shared _separator As Char = vbTab
    Private Shared sync As New Object()

    ''' <summary>
    ''' These are shared memory buffers. The readers on buffers six and seven are created once here,
    ''' so they stay bound to those same streams for the life of the process.
    ''' </summary>
    Private Shared _buffer1 As New IO.MemoryStream()
    Private Shared _buffer2 As New IO.MemoryStream()
    Private Shared _buffer3 As New IO.MemoryStream()
    Private Shared _buffer4 As New IO.MemoryStream()
    Private Shared _buffer5 As New IO.MemoryStream()
    Private Shared _buffer6 As New IO.MemoryStream()
    Private Shared _bufferReader6 As New IO.StreamReader(_buffer6)
    Private Shared _buffer7 As New IO.MemoryStream()
    Private Shared _bufferReader7 As New IO.StreamReader(_buffer7)
    Public Shared _primaryStream As IO.Stream
    Public Shared _secondaryStream As IO.Stream

    Private Shared _resourceInfo3 As Windows.Resources.StreamResourceInfo
    Private Shared _resourceInfo1 As System.Windows.Resources.StreamResourceInfo
    Private Shared _resourceInfo2 As System.Windows.Resources.StreamResourceInfo

    Private NotInheritable Class PendingImage
        Public name As String
        Public _bmp As System.Windows.Media.Imaging.BitmapImage
    End Class

    Private Shared _pendingImages As New List(Of PendingImage)

    ''' <summary>
    ''' A bitmap that fails to load has both its open and fail handlers detached, so neither fires
    ''' again for it, and is then passed to ReleaseImage.
    ''' </summary>
    Private Shared Sub ImageFailed(sender As Object, e As Windows.ExceptionRoutedEventArgs)
        Dim bmp = TryCast(sender, System.Windows.Media.Imaging.BitmapImage)

        RemoveHandler bmp.ImageOpened, AddressOf OnImageOpened
        RemoveHandler bmp.ImageFailed, AddressOf ImageFailed
        ReleaseImage(bmp)
    End Sub

    Private Shared _reader1 As IO.StreamReader
    Private Shared _reader2 As IO.StreamReader
    Private Shared _reader3 As IO.StreamReader
    Private Shared _reader4 As IO.StreamReader
    Private Shared _reader5 As IO.StreamReader
    Private Shared _reader6 As IO.StreamReader
End Class

Public NotInheritable Class ChronicleCatalog

    Public NotInheritable Class ChronicleEntry
        Public name As String
        Public _category As String
        Public _id As Integer
        Public _recordId As Integer
        Public _rank As Integer
        Public _chronicleType As ClientState.Chronicle
    End Class
    Private _categories As New List(Of ChronicleEntry)
    Private _chronicles As New List(Of ChronicleEntry)
    Private sync As New Object()


    ''' <summary>
    ''' Adds one category entry, with id 0 and record 4530. It then appends four Version2 chronicle
    ''' entries with ids 2, 27, 3 and 4, in that order, so list order is not id order.
    ''' </summary>
    Public Shared Function Load() As ChronicleCatalog

        Dim res As New ChronicleCatalog

        Dim s As New ChronicleEntry
        s._id = 0
        s._category = StringDecoder.Decode("]PK" + ChrW(17) + "MOX" + ChrW(18) + "\SJ]" + ChrW(17) + "\PR")
        s._recordId = 4530
        res._categories.Add(s)

        s = New ChronicleEntry
        s.name = StringDecoder.Decode("oMZLV[ZQK" + ChrW(31) + "dG" + ChrW(12) + "b")
        s._id = 2

        s._recordId = 4525
        s._chronicleType = ClientState.Chronicle.Version2
        res._chronicles.Add(s)

        s = New ChronicleEntry
        s.name = StringDecoder.Decode("yMZZ[PR" + ChrW(31) + "dG" + ChrW(10) + "b")
        s._id = 27
        s._recordId = 4527
        s._chronicleType = ClientState.Chronicle.Version2
        res._chronicles.Add(s)

        s = New ChronicleEntry
        s.name = StringDecoder.Decode("yZ[ZM^KVPQ" + ChrW(31) + "dG" + ChrW(14) + ChrW(10) + "b")
        s._id = 3
        s._recordId = 4533
        s._chronicleType = ClientState.Chronicle.Version2
        res._chronicles.Add(s)

        s = New ChronicleEntry
        s.name = StringDecoder.Decode("")
        s._id = 4
        s._recordId = 4534
        s._chronicleType = ClientState.Chronicle.Version2
        res._chronicles.Add(s)

        Return res


    End Function

End Class


Partial Public NotInheritable Class ByteStringConverter

    ''' <summary>
    ''' Maps each byte from b(offset) through b(offset + len - 1) with DecodeByte and appends the
    ''' results, in order, to the decoded starting value. With len 0 that starting value is returned
    ''' unchanged.
    ''' </summary>
    Public Shared Function GetString(b As Byte(), offset As Integer, len As Integer) As String
        Dim res As String = StringDecoder.Decode("")
        For i = offset To (offset + len) - 1
            res += DecodeByte(b(i))
        Next i
        Return res
    End Function


End Class
End Namespace
