''' <summary>
''' Drives the running site through SiteClient and checks where requests end up (Status, final Url,
''' Html), which admin pages refuse a client from another address, and what gets written to config
''' files and the error log. Site supplies config-file paths, localized strings through Bg and
''' seeded codes through NewCode. Tests that move LiteApp.config or change the language put them
''' back in a Finally block, so later tests still see the usual settings.
''' </summary>
Public Class RoutingTests
    <Fact>
    Public Sub PlainClientGetsTheMobileMenuAndDesktopBrowserTheDesktopPage()
        ' A client built with Nothing stays on / and gets the order form, while the default client
        ' ends on the desktop page.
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

Public Class AdminPagesTests
    ''' <summary>Opens an admin page from 127.0.0.2, which is neither PrintServerName nor PrintServerIP.</summary>
    Private Shared Function RefusedFromAnotherAddress(ByVal page As String) As String
        Dim stranger As New SiteClient() With {.LocalAddress = Net.IPAddress.Parse("127.0.0.2")}
        stranger.Get(page)
        Assert.Contains(Site.Bg("msgNotAuthorized"), stranger.Html)
        Return stranger.Html
    End Function

    <Fact>
    Public Sub GetNumberKeepsTheTrialCheck()
        Dim client As New SiteClient()
        client.Get("GetNumber.aspx")
        ' The trial check must block the page, so the button for a new number is not rendered.
        Assert.Contains("Your licence is expired!", client.Html)
        Assert.DoesNotContain("btnNew", client.Html)
    End Sub

    <Fact>
    Public Sub RootWithoutSettingsSendsToConfig()
        Dim settings As String = Site.ConfigFile("LiteApp.config")
        ' Renaming rather than deleting lets the Finally block restore the exact file even when an
        ' assertion fails.
        File.Move(settings, settings & ".off")
        Try
            Dim client As New SiteClient()
            client.Get("/")
            Assert.Equal("/Config.aspx", client.Url.AbsolutePath)
        Finally
            File.Move(settings & ".off", settings)
        End Try
    End Sub

    <Fact>
    Public Sub PageErrorsGoToTheErrorLog()
        Dim log As String = Site.ConfigFile("error.log")
        ' The log may not exist yet, so the baseline is 0; any growth after the 404 shows the
        ' error was written.
        Dim before As Long = If(File.Exists(log), New FileInfo(log).Length, 0)
        Dim client As New SiteClient()
        client.Get("Nowhere.aspx")
        Assert.Equal(404, client.Status)
        Assert.True(New FileInfo(log).Length > before)
    End Sub

    <Fact>
    Public Sub ConfigUploadsTheDatabaseSettingsFromThePrintServerOnly()
        Assert.DoesNotContain("btnUpload", RefusedFromAnotherAddress("Config.aspx"))

        Dim settings As String = File.ReadAllText(Site.ConfigFile("LiteApp.config"))
        Dim client As New SiteClient()
        client.Get("Config.aspx")
        ' Any name other than LiteApp.config is rejected with msgInvalidFile, even from the
        ' default address.
        client.Post(New Dictionary(Of String, String) From {{"btnUpload", "Upload"}}, "upl", "notes.txt", "x")
        Assert.Contains(Site.Bg("msgInvalidFile"), client.Html)

        ' Uploading the current settings leaves the file unchanged, and the group 3 page listing
        ' Espresso shows the database is still reachable with them.
        client.Post(New Dictionary(Of String, String) From {{"btnUpload", "Upload"}}, "upl", "LiteApp.config", settings)
        Assert.Contains(Site.Bg("msgSettingsSuccess"), client.Html)
        Assert.Contains("id=""lnkHome""", client.Html)
        Assert.Equal(settings, File.ReadAllText(Site.ConfigFile("LiteApp.config")))
        client.Get("Desktop/Default.aspx?gid=3")
        Assert.Contains("Espresso", client.Html)
    End Sub

    <Fact>
    Public Sub SystemSpyShowsSettingsAndLoadsTodaysAndYesterdaysCodes()
        RefusedFromAnotherAddress("SystemSpy.aspx")

        Dim today As Integer = Site.NewCode(1, 2)
        ' Codes from today and yesterday must be listed and one from two days ago not, so the page
        ' covers a two-day window.
        Dim yesterday As Integer = Site.NewCode(2, 1, Date.Now.AddDays(-1))
        Dim older As Integer = Site.NewCode(2, 1, Date.Now.AddDays(-2))
        Dim spy As New SiteClient()
        spy.Get("SystemSpy.aspx")
        Assert.Contains(Site.Bg("strServer") & " 127.0.0.1<br />" & Site.Bg("strUser") & " pos<br />" & Site.Bg("strDBtype") & " MySql<br />" & Site.Bg("strDBname") & " pos", spy.Html)
        Assert.Contains(today & " | Table 1<br />", spy.Html)
        Assert.Contains(yesterday & " | Table 2<br />", spy.Html)
        Assert.DoesNotContain(older & " | ", spy.Html)

        ' Cleaning must keep today's code, which then still works for the VIP login.
        spy.Click("btnClean")
        Assert.Contains(today & " | Table 1<br />", spy.Html)

        Dim desktop As New SiteClient()
        desktop.Get("Desktop/Default.aspx")
        desktop.Click("btnVIP", New Dictionary(Of String, String) From {{"tbCode", CStr(today)}})
        Assert.Contains("<span id=""lblVipClientName"">VIP Club</span>", desktop.Html)
    End Sub

    <Fact>
    Public Sub SystemSpySavesTheLanguage()
        Dim spy As New SiteClient()
        spy.Get("SystemSpy.aspx")
        Try
            Dim before As String = File.ReadAllText(Site.ConfigFile("CyberCafe.config"))
            Dim replayed As New SiteClient()
            replayed.Get("SystemSpy.aspx")
            replayed.LocalAddress = Net.IPAddress.Parse("127.0.0.2")
            replayed.Click("btnSave", New Dictionary(Of String, String) From {{"cmbLanguage", "en-US"}})
            Assert.Contains(Site.Bg("msgNotAuthorized"), replayed.Html)
            Assert.Equal(before, File.ReadAllText(Site.ConfigFile("CyberCafe.config")))
            spy.Click("btnSave", New Dictionary(Of String, String) From {{"cmbLanguage", "en-US"}})
            Assert.Contains(Site.Bg("msgSettingsSuccess"), spy.Html)
            Assert.Equal("culture=en-US", File.ReadAllText(Site.ConfigFile("CyberCafe.config")))
            Dim mobile As New SiteClient(Nothing)
            mobile.Get("Mobile/Default.aspx")
            Assert.Contains("<b>Price</b>", mobile.Html)
        Finally
            ' Reloads the page so the click posts a fresh form, then saves bg-BG; the assert after
            ' the Finally confirms the restore.
            spy.Get("SystemSpy.aspx")
            spy.Click("btnSave", New Dictionary(Of String, String) From {{"cmbLanguage", "bg-BG"}})
        End Try
        Assert.Equal("culture=bg-BG", File.ReadAllText(Site.ConfigFile("CyberCafe.config")))
    End Sub
End Class
