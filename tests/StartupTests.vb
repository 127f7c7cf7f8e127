Public Class StartupTests
    <Fact>
    Public Sub StartupShowsMainPageWithItsElements()
        Dim page As MainPage = TestApp.Start()
        Assert.Same(page, Application.Current.RootVisual)
        Assert.Same(page, page.FindName("mp"))
        Assert.IsType(Of ComboBox)(page.FindName("LoginServerIndex"))
        Assert.Same(page.Button48, page.FirstActionButton)
        Assert.Empty(TestApp.Errors)
    End Sub
End Class
