' Stand-in for the Silverlight runtime: System.Windows.Browser. Extra: HtmlPage.Output (default Console.WriteLine)
' gets one line per call: "navigate <uri> [<target>]", "eval <script>", "register <name>".
Namespace System.Windows.Browser
    Public NotInheritable Class HtmlPage
        Public Shared Property Output As Action(Of String) = AddressOf Console.WriteLine
        Public Shared ReadOnly Property Window As New HtmlWindow
        Public Shared ReadOnly Property Plugin As New HtmlElement(Nothing, New HtmlElement("silverlightControlHost", Nothing))

        Public Shared Sub RegisterScriptableObject(scriptKey As String, instance As Object)
            Output.Invoke("register " & scriptKey)
        End Sub
    End Class

    Public NotInheritable Class HtmlWindow
        Friend Sub New()
        End Sub

        Public Sub Navigate(navigateToUri As Uri)
            HtmlPage.Output.Invoke("navigate " & navigateToUri.OriginalString)
        End Sub

        Public Sub Navigate(navigateToUri As Uri, target As String)
            HtmlPage.Output.Invoke("navigate " & navigateToUri.OriginalString & " " & target)
        End Sub

        ''' <summary>
        ''' Eval here always returns Nothing without running the script, while Silverlight runs it
        ''' and returns its result.
        ''' </summary>
        Public Function Eval(code As String) As Object
            HtmlPage.Output.Invoke("eval " & code)
            Return Nothing
        End Function
    End Class

    Public NotInheritable Class HtmlElement
        Friend Sub New(id As String, parent As HtmlElement)
            Me.Id = id
            Me.Parent = parent
        End Sub
        Public ReadOnly Property Id As String
        Public ReadOnly Property Parent As HtmlElement
    End Class
End Namespace
