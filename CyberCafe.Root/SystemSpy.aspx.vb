Imports System.Collections
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Data
Imports System.IO
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telbebex.Data

Partial Public Class SystemSpy
    Inherits PageBase

#Region "Functions"
    ''' <summary>
    ''' Loads a database through Common.LoadDatabase and returns the Name of the Objects row with
    ''' this ID. It runs once per reservation while the order-code list is rendered.
    ''' </summary>
    Private Function GetTableName(ByVal tableID As Integer) As String
        Dim db As Database = Nothing
        Common.LoadDatabase(db)

        Return CStr(db.ExecuteScalar("SELECT Name FROM Objects WHERE ID = " & tableID))
    End Function
#End Region

#Region "Event Handlers for Buttons"
    Protected Sub btnClean_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles btnClean.Click
        Common.RemoveExpired()
    End Sub

    ''' <summary>
    ''' Reads reservations from Config\codes.log under the application root through a new Common
    ''' instance.
    ''' </summary>
    Protected Sub btnLoad_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles btnLoad.Click
        Dim c As New Common()
        c.LoadReservations(Server.MapPath("~") + "\Config\codes.log")
    End Sub

    ''' <summary>
    ''' Replaces CyberCafe.config with a single line of "culture=" plus the selected value. It then
    ''' caches that value so later requests use it without rereading the file.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) _
            Handles btnSave.Click
        Try
            Dim sw As New StreamWriter(Server.MapPath("~/Config/CyberCafe.config"), False)
            sw.Write("culture=" & cmbLanguage.SelectedValue)
            sw.Close()
            Cache("Culture") = cmbLanguage.SelectedValue
            lblMessage.Text = Resources.Resource.msgSettingsSuccess
            lblMessage.Visible = True
            btnRefresh.Visible = True
        Catch exc As Exception
            Common.LogError(exc)
            lblMessage.Text = exc.Message
            lblMessage.Visible = True
        End Try
    End Sub
#End Region

#Region "Page Event Handlers"
    ''' <summary>
    ''' Only the address in the PrintServerIP app setting may use this page; Response.End stops
    ''' processing for anyone else.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Request.UserHostAddress <> ConfigurationManager.AppSettings("PrintServerIP") Then
            Response.Write("<center>" & Resources.Resource.msgNotAuthorized & "</center>")
            Response.End()
        End If
        ' Sets the dropdown from the cache only on first load, so a postback keeps the user's pick
        ' for btnSave. TryCast gives Nothing when no string is cached.
        If Not IsPostBack Then
            cmbLanguage.SelectedValue = TryCast(Cache("Culture"), String)
        End If
    End Sub

    ''' <summary>
    ''' Runs after the button handlers, so the counts and list shown reflect any clean or load done
    ''' in the same request.
    ''' </summary>
    Protected Sub Page_Prerender(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.PreRender
        ' Keys are boxed Integers, which is why dbType is converted with CInt before lookup. A
        ' value outside 0 to 4 finds nothing and shows an empty name.
        Dim dbTypeNames As New Hashtable
        dbTypeNames.Add(0, "MSAccess")
        dbTypeNames.Add(1, "MSSQL Server")
        dbTypeNames.Add(2, "MySql")
        dbTypeNames.Add(3, "MSDE")
        dbTypeNames.Add(4, "Oracle")

        Dim sb As New StringBuilder
        Dim sbOrderCodes As New StringBuilder

        Dim reserves As Hashtable = Common.AllReservations

        sb.Append("<fieldset>")
        sb.Append(Resources.Resource.strServer & " " & Common.dbServerName & "<br />")
        sb.Append(Resources.Resource.strUser & " " & Common.dbUserName & "<br />")
        sb.Append(Resources.Resource.strDBtype & " " & dbTypeNames(CInt(Common.dbType)) & "<br />")
        sb.Append(Resources.Resource.strDBname & " " & Common.dbName & "<br />")
        sb.Append(Resources.Resource.strRoot & " " & Common.appPath & "<br />")
        sb.Append(Resources.Resource.strCodeQtty & " " & reserves.Count & "<br />")
        sb.Append("</fieldset>")

        pnlSystemInfo.InnerHtml = sb.ToString()

        ' The order-code panel is written only when reservations exist; otherwise it keeps
        ' whatever content it already had.
        If (reserves.Count > 0) Then
            sbOrderCodes.Append("<fieldset>")
            sbOrderCodes.Append("<legend>")
            sbOrderCodes.Append(Resources.Resource.msgOrderCode)
            sbOrderCodes.Append("</legend>")

            ' Locks the shared table while enumerating, because a Hashtable enumerator throws if
            ' the table changes mid-loop. This only helps if writers lock the same object.
            SyncLock reserves
                For Each entry As DictionaryEntry In reserves
                    Dim reservation As Common.reservationEntry = DirectCast(entry.Value, Common.reservationEntry)
                    Dim pcID As Integer = reservation.TableID
                    sbOrderCodes.Append(entry.Key & " | " & GetTableName(pcID) & "<br />")
                Next
            End SyncLock

            sbOrderCodes.Append("</fieldset>")
            pnlOrderCodesInfo.InnerHtml = sbOrderCodes.ToString()
        End If

        ' Hands off to the base class PreRender handler after both panels are filled.
        MyBase.Page_PreRender(sender, e)
    End Sub
#End Region

End Class
