Public Class RoutingTests
    <Fact>
    Public Sub PlainClientGetsTheMobileMenuAndDesktopBrowserTheDesktopPage()
        Dim plain As New SiteClient(Nothing)
        plain.Get("/")
        Assert.Equal(200, plain.Status)
        Assert.Equal("/", plain.Url.AbsolutePath)
        Assert.Contains("name=""btnOrder""", plain.Html)
        Assert.Contains("name=""tbCode""", plain.Html)

        Dim desktop As New SiteClient()
        desktop.Get("/")
        Assert.Equal("/Desktop/Default.aspx", desktop.Url.AbsolutePath)
    End Sub
End Class
