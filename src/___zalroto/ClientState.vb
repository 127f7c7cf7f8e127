Imports System.IO
Imports System.Reflection

Namespace ___zalroto
''' <summary>
''' Holds the client's shared state and the two text-file readers that fill it. ServerEntryList
''' parses tab-separated server records and publishes their names to ServerNames. Localize copies
''' one language column of an embedded string table into the like-named shared fields of ClientState
''' by reflection. StringDecoder.Decode returns its argument unchanged.
''' </summary>
Public NotInheritable Class StringDecoder
    Public Shared Function Decode(s As String) As String
        Return s
    End Function
End Class

Public NotInheritable Class ClientState
    Public Enum Chronicle
        Version2
    End Enum

    Public Shared LocalizedStrings As New Localize.Localize
    Public Shared BinaryValue01 As Long
    Public Shared BinaryValue02 As Long
    Public Shared BinaryValue03 As Long
    Public Shared BinaryValue04 As Long
    Public Shared BinaryValue05 As Long
    Public Shared BinaryValue06 As Long
    Public Shared ServerNames As String()
    ''' <summary>
    ''' ProtocolSession.Connect indexes this list with LoginServerIndex, so that index must lie
    ''' inside it.
    ''' </summary>
    Public Shared ActiveProfile As New ServerEntryList
    Public Shared LoginServerIndex As Integer
    Public Shared ClientFlags As Integer
    Public Shared ResourceKey As String
    Public Shared VisualScript As ScriptRunner
    Public Shared Text002, Text003, Text004, Text005, Text006, Text007, Text009, Text010, Text011 As String
    Public Shared Text016, Text020, Text021, Text026, Text027, Text028, Text029, Text030 As String
End Class

Public NotInheritable Class ServerEntryList
    Inherits List(Of ServerEntryList.Entry)

    Public NotInheritable Class Entry
        Public Name As String
        Public Host As String
        Public Port As Integer
        Public Language As String
    End Class

    Public Shared Function FromStream(stream As Stream) As ServerEntryList
        Dim res As New ServerEntryList
        Using reader As New StreamReader(stream)
            Do While reader.Peek() >= 0
                Dim f() As String = reader.ReadLine().Split(ControlChars.Tab)
                ' Lines with fewer than four tab fields are skipped, and fields past the fourth
                ' are ignored; a non-numeric port makes CInt throw and abandons the whole read.
                If f.Length >= 4 Then res.Add(New Entry With {.Name = f(0), .Host = f(1), .Port = CInt(f(2)), .Language = f(3)})
            Loop
        End Using
        Return res
    End Function

    Public Sub SetServerEntries(list As ServerEntryList)
        Clear()
        AddRange(list)
        ' Names keep list order, so ServerNames(i) names entry i.
        ClientState.ServerNames = ConvertAll(Function(e) e.Name).ToArray()
    End Sub
End Class

Public NotInheritable Class AccountRotator
    Public Enum SessionStatus
        Status2
    End Enum
End Class

Public NotInheritable Class MapServiceClient
End Class
End Namespace

Namespace ServiceReference1
Public NotInheritable Class CaptchaImage
End Class
End Namespace

Namespace Localize
Public NotInheritable Class Localize
    Public Sub Initialize(language As String)
        Using reader As New StreamReader(GetType(Localize).Assembly.GetManifestResourceStream("strings.txt"))
            ' The header row picks the column. An unknown language gives IndexOf -1, which
            ' Math.Max lifts to column 1; a match in column 0, the key column, is lifted the same
            ' way.
            Dim column As Integer = Math.Max(1, Array.IndexOf(reader.ReadLine().Split(ControlChars.Tab), language))
            Do While reader.Peek() >= 0
                Dim f() As String = reader.ReadLine().Split(ControlChars.Tab)
                ' Column 0 must name a public shared field of ClientState; otherwise GetField
                ' returns Nothing and the SetValue call throws.
                GetType(ClientState).GetField(f(0)).SetValue(Nothing, f(column))
            Loop
        End Using
    End Sub
End Class
End Namespace
