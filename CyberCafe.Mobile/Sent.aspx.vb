' Page whose submit button redirects the user back to the mobile menu.
Partial Class Sent
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected Sub submit_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles submit.ServerClick
        Response.Redirect("~/Mobile/Default.aspx")
    End Sub
End Class
