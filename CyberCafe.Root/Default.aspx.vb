' Routes each request to the right front end. A missing LiteApp.config sends it to the
' configuration page, and a ServiceMode of 1 sends it to the service area. Otherwise the browser
' decides between the mobile and desktop default pages.
Imports System.IO

Public Class _Default
Inherits PageBase
   Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim blnisMobile As Boolean = Me.Request.Browser.IsMobileDevice()
        Dim strPlatform As String = Me.Request.Browser.Platform.ToLower()

        If Not File.Exists(Server.MapPath("~/Config/") + "LiteApp.config") Then
            Response.Redirect("~/Config.aspx", False)
            Exit Sub
        Else
         If CInt(System.Configuration.ConfigurationManager.AppSettings("ServiceMode")) = 1 Then
            Response.Redirect("~/Service/Default.aspx", True)
         End If
            ' Browsers that report an unknown platform also get the mobile page, which
            ' Server.Transfer serves without changing the URL.
            If blnisMobile Or strPlatform = "unknown" Then
                ' Проверка за базовите браузъри който не отговарят на строението на HTML тага. 
                Server.Transfer("~/Mobile/Default.aspx")
            Else
                Response.Redirect("~/Desktop/Default.aspx", True)
            End If
        End If
    End Sub
End Class
