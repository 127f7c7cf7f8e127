' Stand-in for the browser plug-in's host: loads lineage2_sl.App, raises Startup and the page's Loaded, then reads
' commands (show, click, text, select, edit, key, wait, close, quit) from standard input and acts on elements by x:Name.
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Threading

Module Program
    Private _app As lineage2_sl.App

    Sub Main(args As String())
        Dim site = Path.GetFullPath(If(args.FirstOrDefault(Function(a) a <> "--oob"), Path.Combine("stubs", "site")))
        MessageBox.Answer = Function(text, caption, button)
                                Console.WriteLine("message: " & text & " [" & caption & "] (OK/Cancel)?")
                                ' A reply starting with c, in either case, counts as Cancel; any
                                ' other reply, including end of input, counts as OK. Silverlight's
                                ' MessageBox.Show instead waits for a button press in a modal
                                ' dialog.
                                Return If(If(Console.ReadLine(), "").StartsWith("c", StringComparison.OrdinalIgnoreCase), MessageBoxResult.Cancel, MessageBoxResult.OK)
                            End Function
        FileDialog.Answer = Function(prompt)
                                Console.WriteLine(prompt & "?")
                                Dim answer = Console.ReadLine()
                                Return If(String.IsNullOrWhiteSpace(answer), Nothing, answer.Trim())
                            End Function
        Run(Sub()
                _app = New lineage2_sl.App()
                ' Silverlight sets Host.Source to the address of the .xap package. Here it is a
                ' local index.html, so relative requests such as data.zip resolve to files in the
                ' site folder.
                _app.Host.Source = New Uri(Path.Combine(site, "index.html"))
                _app.IsRunningOutOfBrowser = args.Contains("--oob")
                If _app.IsRunningOutOfBrowser Then _app.MainWindow = New Window
                _app.RaiseStartup()
                CType(_app.RootVisual, FrameworkElement).RaiseLoaded()
            End Sub, 300)
        Dim line = Console.ReadLine()
        Do Until line Is Nothing OrElse line.Trim() = "quit"
            Dim parts = line.Split(New Char() {" "c}, 3, StringSplitOptions.RemoveEmptyEntries)
            If parts.Length > 0 Then Run(Sub() Execute(parts), 50)
            line = Console.ReadLine()
        Loop
        Environment.Exit(0)
    End Sub

    Private Sub Run(action As Action, drain As Integer)
        Try
            action()
            Dispatcher.ProcessQueue(drain)
        Catch ex As Exception
            Console.WriteLine("error: " & ex.Message)
        End Try
    End Sub

    Private Sub Execute(parts() As String)
        Select Case parts(0)
            Case "show"
                For Each el In Tree(_app.RootVisual, True).OfType(Of FrameworkElement)().Where(Function(e) Not String.IsNullOrEmpty(e.Name))
                    Console.WriteLine(Describe(el))
                Next
            Case "click"
                Dim el = Find(parts(1))
                If TypeOf el Is ButtonBase Then
                    el.PerformClick()
                Else
                    el.RaiseMouseLeftButtonDown(0, 0)
                    el.RaiseMouseLeftButtonUp(0, 0)
                End If
            Case "text" : CType(Find(parts(1)), TextBox).Text = If(parts.Length > 2, parts(2), "")
            Case "select" : CType(Find(parts(1)), Selector).SelectedIndex = CInt(parts(2))
            Case "edit" : CType(Find(parts(1)), DataGrid).EditCell(CInt(parts(2)))
            Case "key" : CType(Find(parts(1)), UIElement).RaiseKeyDown(Input.Key.Enter)
            Case "wait" : Dispatcher.ProcessQueue(CInt(parts(1)))
            Case "close"
                If _app.MainWindow IsNot Nothing AndAlso Not _app.MainWindow.RaiseClosing() Then
                    Console.WriteLine("close cancelled")
                Else
                    Console.WriteLine("closed")
                    Environment.Exit(0)
                End If
            Case Else : Throw New ArgumentException("unknown command " & parts(0))
        End Select
    End Sub

    Private Iterator Function Tree(o As Object, visibleOnly As Boolean) As IEnumerable(Of Object)
        If o Is Nothing OrElse (visibleOnly AndAlso TypeOf o Is UIElement AndAlso CType(o, UIElement).Visibility <> Visibility.Visible) Then Return
        Yield o
        Dim kids As IEnumerable = {}
        If TypeOf o Is Panel Then kids = o.Children
        If TypeOf o Is ItemsControl Then kids = o.Items
        If TypeOf o Is ContentControl Then kids = {o.Content}
        If TypeOf o Is Border Then kids = {o.Child}
        For Each kid In kids
            For Each d In Tree(kid, visibleOnly)
                Yield d
            Next
        Next
    End Function

    Private Function Find(name As String) As Object
        Dim found As Object = Nothing
        For Each scope In Tree(_app.RootVisual, False).OfType(Of FrameworkElement)().Where(Function(e) e.NamedElements IsNot Nothing)
            If scope.NamedElements.TryGetValue(name, found) Then Return found
        Next
        Throw New ArgumentException("no element named " & name)
    End Function

    Private Function Describe(el As FrameworkElement) As String
        Dim s = el.Name & " " & el.GetType().Name
        If TypeOf el Is TextBox OrElse TypeOf el Is TextBlock Then s &= " text=" & Quote(CObj(el).Text)
        If TypeOf el Is ContentControl AndAlso CObj(el).Content IsNot Nothing AndAlso Not TypeOf CObj(el).Content Is UIElement Then s &= " content=" & Quote(CObj(el).Content.ToString())
        If TypeOf el Is ToggleButton Then s &= " checked=" & CObj(el).IsChecked.ToString()
        If TypeOf el Is Control AndAlso Not CObj(el).IsEnabled Then s &= " disabled"
        If TypeOf el Is TextBox AndAlso CObj(el).Background IsNot Nothing Then s &= " background=" & String.Join(",", CObj(el).Background.Color.R, CObj(el).Background.Color.G, CObj(el).Background.Color.B)
        If TypeOf el Is Selector Then s &= " selected=" & CObj(el).SelectedIndex
        If TypeOf el Is ItemsControl Then
            Dim source = CType(el, ItemsControl).ItemsSource
            s &= " items=" & If(source Is Nothing, CType(el, ItemsControl).Items.Count, source.Cast(Of Object)().Count())
        End If
        Return s
    End Function

    Private Function Quote(text As String) As String
        Return """" & text.Replace(vbCr, "").Replace(vbLf, "\n") & """"
    End Function
End Module
