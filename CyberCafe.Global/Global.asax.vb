Namespace ASP
Public Class global_asax
    Inherits System.Web.HttpApplication

    Sub Application_Start(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is started
        Common.Init(Server.MapPath("~"))
        Common.InitDatabase()

        ' Cleanup runs on its own thread, so startup does not wait for it.
        Dim threadCleanExpiredCodes As Threading.Thread = New System.Threading.Thread(AddressOf Common.CleanExpiredCodes)
        threadCleanExpiredCodes.Start()

        '--- Cultima configuracion
        Dim reader As System.IO.StreamReader = New System.IO.StreamReader(Me.Server.MapPath("~/Config/CyberCafe.config"))
        Dim line As String
        ' Only the first line is read. It holds the culture as culture=name.
        line = reader.ReadLine() '--- Cultura
        reader.Close()

        ' Replace strips every occurrence of culture=, not only a leading one. An empty file makes
        ' line Nothing, and this throws.
        Me.Context.Cache("Culture") = line.Replace("culture=", "")
    End Sub

    Sub Application_End(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when the application is shut down

        Common.LogError(New Exception("Application stop!"))
    End Sub

    Sub Application_Error(ByVal sender As Object, ByVal e As EventArgs)
        ' Fires when an error occurs
        Common.LogError(Server.GetLastError)
    End Sub

End Class
End Namespace
