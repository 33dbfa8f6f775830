Imports System.Threading
Imports System.Web.UI.WebControls
Imports System.Configuration

Partial Public Class Config
    Inherits PageBase

#Region "Buttons' Event Handlers"
    Protected Sub btnUpload_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpload.Click
        If upl.HasFile Then
            ' Keeps only the text after the last backslash, since some browsers send a full client
            ' path; for example, "C:\tmp\LiteApp.config" becomes "LiteApp.config".
            Dim fileName As String _
            = upl.PostedFile.FileName.Substring(upl.PostedFile.FileName.LastIndexOf("\") + 1)
            ' The name comparison ignores case, but the content type is whatever the browser
            ' reported.
            If fileName.ToLower <> "liteapp.config" Or _
               upl.PostedFile.ContentType <> "application/xml" Then
                lblAlert.Text = Resources.Resource.msgInvalidFile
            Else
                ' Overwrites Config\LiteApp.config under the application root. The database is
                ' then re-initialised from it, and expired-code cleanup runs on its own thread so
                ' this request does not wait for it.
                upl.PostedFile.SaveAs(Server.MapPath("~") + "\Config\LiteApp.config")
                lblAlert.Text = Resources.Resource.msgSettingsSuccess
                Common.InitDatabase()
                lnkHome.Visible = True
                Dim cleaner As New Thread(AddressOf Common.CleanExpiredCodes)
                cleaner.Start()
            End If
        End If
    End Sub
#End Region

#Region "Page Event Handlers"
    ''' <summary>
    ''' Any client whose address differs from the PrintServerName app setting gets a not-authorized
    ''' message, and Response.End stops the page before button handlers run.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request.UserHostAddress <> ConfigurationManager.AppSettings("PrintServerName") Then
            Response.Write("<center>" & Resources.Resource.msgNotAuthorized & "</center>")
            Response.End()
        End If
    End Sub
#End Region

End Class
