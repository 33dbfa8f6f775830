' Issues codes for a chosen table and partner. An operator enters a password and picks a table
' group, a table and a partner; the page then generates a code, optionally queues a print message
' and appends the code to a log. Page_Init checks first loads against a policy setting or Trick,
' takes the Database from session or loads and tests it, then fills the drop-downs. Every handler
' shares m_dbApplication, and Trick reads the same codes.log that btnNew_Click appends to.
Imports Telbebex.Common
Imports Telbebex.Data
Imports System.IO

Public Class GetNumber
   Inherits PageBase
   Implements System.Web.SessionState.IRequiresSessionState

   Private m_dbApplication As Database
   ''' <summary>
   ''' The SQL for the table list, plus a format string whose {0} and {1} receive the lower and
   ''' upper table numbers of the selected group.
   ''' </summary>
   Private tablesSql As String = System.Configuration.ConfigurationManager.AppSettings("TablesSQL")
   Private tablesFilter As String = System.Configuration.ConfigurationManager.AppSettings("TablesFilter")

   ''' <summary>
   ''' Finds the user whose stored password matches the encrypted input; btnNew_Click treats a
   ''' result of 0 as no matching operator.
   ''' </summary>
   Private Function GetOperator() As Integer
      Return CInt(m_dbApplication.ExecuteScalar("SELECT ID FROM Users WHERE Password = ? ", _
                                                Crypto.EncryptText(tbPassword.Text)))
   End Function

   ''' <summary>
   ''' Simple tricking for trial
   ''' </summary>
   ''' <returns>True/False</returns>
   Private Function Trick() As Boolean
      ' Returns False when now is earlier than the date on the last line of codes.log, and
      ' otherwise True only before this fixed cutoff. An unreadable or empty log falls back to
      ' today, so only the cutoff applies.
      Dim dtLimitDate As New Date(2011, 6, 30)
      Dim strLastLine As String = String.Empty
      Dim arrDate() As String
      Dim dtLastDate As Date
      Try
         Dim sr As New StreamReader(Server.MapPath("~/Config/codes.log"))
         While Not sr.EndOfStream
            strLastLine = sr.ReadLine()
         End While
         sr.Close()
      Catch ex As Exception
         Common.LogError(ex)
      End Try
      If Not String.IsNullOrEmpty(strLastLine) Then
         ' The first space-separated token is the dd.MM.yyyy date that btnNew_Click writes. Split
         ' on the culture's date separator, parts 0, 1 and 2 become day, month and year.
         arrDate = strLastLine.Split(New Char() {" "c})
         arrDate = arrDate(0).Split(New Char() {CChar(Threading.Thread.CurrentThread.CurrentCulture.DateTimeFormat.DateSeparator)})
         dtLastDate = New Date(CInt(arrDate(2)), CInt(arrDate(1)), CInt(arrDate(0)))
      Else
         dtLastDate = Date.Now()
      End If
      If Date.Now() < dtLastDate Then
         Return False
      Else
         If Date.Now() < dtLimitDate Then
            Return True
         Else
            Return False
         End If
      End If
   End Function

   Protected Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
      ' Any decrypted policy other than "1" makes first loads depend on Trick; postbacks skip the
      ' check.
      Dim strPolicy As String = Crypto.DecryptText(System.Configuration.ConfigurationManager.AppSettings("Policy"))
      If Not IsPostBack Then
         If strPolicy <> "1" Then
            If Not Trick() Then
               Response.Write("Your licence is expired!")
               Response.End()
            End If
         End If
      End If

      ' Open database
      If (Session("dbApplication") Is Nothing) Then
         Common.LoadDatabase(m_dbApplication)
         If (m_dbApplication Is Nothing) Then
            ' Without a database, the page shows the alert and disables code generation.
            lblAlert.Visible = True
            lblAlert.Text = Resources.Resource.msgDbProblem
            btnNew.Enabled = False
            Exit Sub
         Else
            ' Test database connection
            If Not m_dbApplication.TestConnection Then
               lblAlert.Visible = True
               lblAlert.Text = Resources.Resource.msgConnectionProblem
               Exit Sub
            Else
               ' The Database is cached only after its test passes, so a failed load or connection
               ' test is retried on the next request.
               Session("dbApplication") = m_dbApplication
            End If
         End If
      Else
         m_dbApplication = CType(Session("dbApplication"), Database)
      End If

      If (IsPostBack = False) Then
         'Load cmbTableGroups
         cmbTableGroups.Items.Add("001-100")
         cmbTableGroups.Items.Add("101-200")
         cmbTableGroups.Items.Add("201-300")
         cmbTableGroups.Items.Add("301-400")
         cmbTableGroups.Items.Add("401-500")
         cmbTableGroups.Items.Add("501-600")
         cmbTableGroups.Items.Add("601-700")
         cmbTableGroups.Items.Add("701-800")
         cmbTableGroups.Items.Add("801-900")
         cmbTableGroups.Items.Add("001-1000")
         ' The range comes from the group text itself: "101-200" splits into 101 and 200 for the
         ' filter, and the last group, "001-1000", spans 1 to 1000.
         Dim arrRange() As String = cmbTableGroups.SelectedItem.Text.Split(New Char() {CChar("-")})
         Dim dsTables As DataSet = m_dbApplication.ExecuteDataset(tablesSql)
         dsTables.Tables(0).DefaultView.RowFilter = String.Format(tablesFilter, CInt(arrRange(0)), CInt(arrRange(1)))
         cmbTables.DataSource = dsTables.Tables(0)
         cmbTables.DataTextField = "Name"
         cmbTables.DataValueField = "ID"
         cmbTables.DataBind()

         ' Load cmbPartners
         Dim dsPartners As DataSet = m_dbApplication.ExecuteDataset(System.Configuration.ConfigurationManager.AppSettings("PartnersSQL"))
         cmbPartners.DataSource = dsPartners
         cmbPartners.DataTextField = "Company"
         cmbPartners.DataValueField = "ID"
         cmbPartners.DataBind()
         ' Set version
         lblVersion.Text = Resources.Resource.strVersion & "&nbsp;" & System.Configuration.ConfigurationManager.AppSettings("AppVersion")

         ' After btnNew_Click redirects back with the code in the query string, the code is shown
         ' again, HTML-encoded.
         If (Request.QueryString("code") IsNot Nothing) Then
            lblCode.Visible = True
            lblCode.Text = Server.HtmlEncode(Request.QueryString("code"))
         End If
      End If

      tbPassword.Focus()
   End Sub

   Protected Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
      Dim intOperator As Integer = GetOperator()

      ' Check operator
      If (intOperator = 0) Then
         lblAlert.Text = Resources.Resource.msgInvalidPass
         lblAlert.Visible = True
         lblCode.Visible = False
         Exit Sub
      Else
         lblAlert.Visible = False
      End If

      ' Generate Code
      Dim strMessage As String = String.Empty
      Dim sql As String = "INSERT INTO InternalLog (Message) VALUES (?) "
      Dim strPrintServerIP As String = System.Configuration.ConfigurationManager.AppSettings("PrintServerIP").Trim
      Dim strPrintServerName As String = System.Configuration.ConfigurationManager.AppSettings("PrintServerName").Trim

      Try
         ' Any failure while generating the code hides the code label and stops before queuing,
         ' logging or redirecting.
         lblCode.Text = CStr(Common.GetCode(CInt(cmbTables.SelectedValue), CInt(cmbPartners.SelectedValue), intOperator))
      Catch ex As Exception
         lblAlert.Text = Resources.Resource.msgErrorGeneratingCode
         lblAlert.Visible = True
         lblCode.Visible = False
         Exit Sub
      End Try

      lblCode.Visible = True
      ' Insert code to database
      If strPrintServerName <> "" Then
         ' Joins the print server name, contract text, table name and code with Chr(1) separators;
         ' the message is queued in InternalLog only when PrintServerName is set.
         strMessage = "PrintServer-" & strPrintServerName + ":WN" & Chr(1) & Resources.Resource.msgElectronicContract & Chr(1) & Resources.Resource.strFrom & cmbTables.SelectedItem.Text & Chr(1) & Resources.Resource.msgOrederForCode & lblCode.Text & Chr(1)
         m_dbApplication.ExecuteNonQuery(sql, New Object() {strMessage})
      End If

      ' In order to track daily sold quantity 
      If CInt(System.Configuration.ConfigurationManager.AppSettings("LogCodes")) = 1 Then
         ' Each appended line holds date, code, table ID, partner ID and operator ID, separated by
         ' spaces; Trick reads only the date of the last line.
         Dim sw As New StreamWriter(Server.MapPath("~") + "\Config\codes.log", True)
         sw.WriteLine(Date.Now.ToString("dd.MM.yyyy") & " " & lblCode.Text & " " & cmbTables.SelectedValue & " " & cmbPartners.SelectedValue & " " & intOperator)
         sw.Close()
      End If
      ' Redirect
      Response.Redirect("GetNumber.aspx?code=" & lblCode.Text, False)
   End Sub

   Protected Sub cmbTableGroups_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbTableGroups.SelectedIndexChanged
      Dim arrRange() As String = cmbTableGroups.SelectedItem.Text.Split(New Char() {CChar("-")})
      Dim dsTables As DataSet = m_dbApplication.ExecuteDataset(tablesSql)

      dsTables.Tables(0).DefaultView.RowFilter = String.Format(tablesFilter, CInt(arrRange(0)), CInt(arrRange(1)))
      cmbTables.DataSource = dsTables.Tables(0)
      ' Rows.Count counts the whole table, not the filtered view, so the list is cleared only when
      ' the query returns no tables at all.
      If (dsTables.Tables(0).Rows.Count > 0) Then
         cmbTables.DataTextField = "Name"
         cmbTables.DataValueField = "ID"
         cmbTables.DataBind()
      Else
         cmbTables.Items.Clear()
      End If
   End Sub
End Class
