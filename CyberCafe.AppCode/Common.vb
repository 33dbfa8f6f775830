Imports System.Configuration
Imports Telbebex.Data
Imports System.IO
Imports System.Threading

''' <summary>
''' Database kinds the application can be set up for. TransformDBTypes maps numeric config codes
''' onto these, and LoadDatabase picks the connection type from them.
''' </summary>
Public Enum TDBAccessTypePro
    MSAccess
    MSSqlServer
    MySql
    Oracle
End Enum

''' <summary>
''' One ordered item. AddLightOrder reads only GoodID and Qtty from each value in the orders table
''' it receives.
''' </summary>
Public Structure OrderData
    Public GoodID As Integer
    Public GoodGroupID As Integer
    Public Name As String
    Public Price As Double
    Public Qtty As Double
End Structure
''' <summary>
''' Pricing details for one partner, filled by GetPartnerDetails: the Goods price column to read,
''' the discount and the company name.
''' </summary>
Public Structure TPartner
    Public PriceColumn As String
    Public Discount As Double
    Public Name As String
End Structure

''' <summary>
''' The shared members hold the process-wide reservation table and database settings. The instance
''' methods keep no state and take the Database to use as an argument.
''' </summary>
Public Class Common

#Region "Fields"
    ''' <summary>
    ''' Reported by CheckCode through its ByRef argument. CheckCode writes it only when it returns
    ''' False, so on True the caller's variable keeps whatever it held before.
    ''' </summary>
    Public Enum ResultStatus As Integer
        Expired
        Pending
        Allowed
        Invalid
    End Enum

    ''' <summary>
    ''' State behind one issued code. Before Pending the code is refused as Pending. Expire and
    ''' Active decide between allowed and expired after that. The three IDs tie the code to its
    ''' Objects, Partners and operator rows.
    ''' </summary>
    Public Structure reservationEntry
        Public Expire As DateTime
        Public Pending As DateTime
        Public TableID As Integer
        Public PartnerID As Integer
        Public OperatorID As Integer
        Public Active As Boolean
    End Structure

    ''' <summary>
    ''' Maps each integer code to its reservationEntry and is shared by all requests. Init creates
    ''' it, so Init must run before any other reservation method. The entries are structures, so a
    ''' change is made on a copy and stored back under a lock on this table.
    ''' </summary>
    Private Shared reservations As Hashtable

    Public Shared dbServerName As String
    Public Shared dbUserName As String
    Public Shared dbPassword As String
    Public Shared dbName As String
    Public Shared dbType As TDBAccessTypePro
    Public Shared dbPath As String
    Private Const dbOracleSID As String = "microinv"

    Public Shared appPath As String

    ''' <summary>
    ''' AppSettings returns strings, which are converted once when the shared fields are
    ''' initialized. From their uses, ExpireTime and CleanAfterTime count hours and PendingTime
    ''' counts minutes.
    ''' </summary>
    Private Shared ExpireTime As Short = ConfigurationManager.AppSettings("ExpireTime")
    Private Shared CleanAfterTime As Short = ConfigurationManager.AppSettings("CleanAfterTime")
    Private Shared PendingTime As Double = ConfigurationManager.AppSettings("PendingTime")
#End Region

#Region "Constructors"
#End Region

#Region "Properties"
    ''' <summary>
    ''' Returns the live table, not a copy. The methods here lock on this same object while they
    ''' change it.
    ''' </summary>
    Public Shared ReadOnly Property AllReservations() As Hashtable
        Get
            Return reservations
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Calling this again discards every issued code, because it replaces the table.
    ''' </summary>
    Public Shared Sub Init(ByVal applicationPath As String)
        reservations = New Hashtable()
        appPath = applicationPath
    End Sub

    ''' <summary>
    ''' priceColumn is joined into the SQL text as a column name, while groupID is passed as a
    ''' parameter. Goods whose price in that column is zero or less, or whose Catalog3 is '0', are
    ''' left out.
    ''' </summary>
    Public Function GetGoodsList(ByVal db As Database, ByVal groupID As String, Optional ByVal priceColumn As String = "PriceOut2") As DataSet
        Return db.ExecuteDataset("SELECT ID, Name, " & priceColumn & " FROM Goods WHERE GroupID = ? AND " & priceColumn & " > 0.0 AND Catalog3 <> '0' ORDER BY Name", groupID)
    End Function

    ''' <summary>
    ''' Same price and Catalog3 filter as GetGoodsList, but across all groups and with every column.
    ''' </summary>
    Public Function GetAllGoods(ByVal db As Database, Optional ByVal priceColumn As String = "PriceOut2") As DataSet
        Return db.ExecuteDataset("SELECT * FROM Goods WHERE " & priceColumn & " > 0.0 AND Catalog3 <> '0' ORDER BY Name")
    End Function

    ''' <summary>
    ''' Group codes nest in three-character steps. The result lists the names of the ancestors,
    ''' outermost first, and leaves out the group itself. Example: "001002003" looks up "001002" and
    ''' then "001", giving "Name001 - Name001002 - ". A code of exactly three characters returns an
    ''' empty string.
    ''' </summary>
    Public Function GetParents(ByVal db As Database, ByVal groupCode As String) As String
        Dim s As String = ""
        Dim tempCode As String

        ' A code shorter than three characters makes Substring throw here.
        tempCode = groupCode.Substring(0, groupCode.Length - 3)
        While tempCode.Length >= 3
            Dim groupRows As DataSet = db.ExecuteDataset("SELECT Name FROM GoodsGroups WHERE Code = ?", tempCode)
            If groupRows.Tables(0).Rows.Count > 0 Then
                s = groupRows.Tables(0).Rows(0).Item("Name") & " - " & s
            Else
                ' An ancestor code missing from GoodsGroups still adds a separator, so the
                ' positions of the other names are kept.
                s = " - " & s
            End If
            ' The prefix is always cut from the full groupCode, three characters shorter than the
            ' previous one, so the loop ends once it reaches length zero.
            tempCode = groupCode.Substring(0, tempCode.Length - 3)
        End While
        Return s
    End Function
    ''' <summary>
    ''' An unknown partnerID returns no rows, so Rows(0) throws. PriceGroup values 0 to 9 pick
    ''' PriceOut1 to PriceOut10. Any other value leaves PriceColumn as Nothing.
    ''' </summary>
    Public Function GetPartnerDetails(ByVal db As Database, ByVal partnerID As Integer) As TPartner
        Dim s As New TPartner
        Dim PID As Short
        Dim ds As DataSet = db.ExecuteDataset("SELECT PriceGroup, Discount, Company FROM Partners WHERE ID = " & partnerID)
        PID = ds.Tables(0).Rows(0).Item("PriceGroup")
        s.Discount = ds.Tables(0).Rows(0).Item("Discount")
        s.Name = ds.Tables(0).Rows(0).Item("Company")
        Select Case PID
            Case 0
                s.PriceColumn = "PriceOut1"
            Case 1
                s.PriceColumn = "PriceOut2"
            Case 2
                s.PriceColumn = "PriceOut3"
            Case 3
                s.PriceColumn = "PriceOut4"
            Case 4
                s.PriceColumn = "PriceOut5"
            Case 5
                s.PriceColumn = "PriceOut6"
            Case 6
                s.PriceColumn = "PriceOut7"
            Case 7
                s.PriceColumn = "PriceOut8"
            Case 8
                s.PriceColumn = "PriceOut9"
            Case 9
                s.PriceColumn = "PriceOut10"
        End Select
        Return s
    End Function

    ''' <summary>
    ''' With groupID 0 every group except ID 1 is returned. Otherwise only the group with that ID is
    ''' returned.
    ''' </summary>
    Public Function GetGoodGroups(ByVal db As Database, Optional ByVal groupID As Integer = 0) As DataSet
        If groupID = 0 Then
            Return db.ExecuteDataset("SELECT ID, Name, Code FROM GoodsGroups WHERE ID <> 1 ORDER BY Name")
        Else
            Return db.ExecuteDataset("SELECT ID, Name, Code FROM GoodsGroups WHERE ID = " & groupID & " ORDER BY Name")
        End If
    End Function

    ''' <summary>
    ''' Codes 1 and 3 both mean SQL Server. Any unlisted code reaches the end without a Return, so
    ''' the function yields the enum default, MSAccess, which LoadDatabase then rejects.
    ''' </summary>
    Private Shared Function TransformDBTypes(ByVal dbTypeLite As Short) As TDBAccessTypePro
        Select Case dbTypeLite
            Case 0
                Return TDBAccessTypePro.MSAccess
            Case 1, 3
                Return TDBAccessTypePro.MSSqlServer
            Case 2
                Return TDBAccessTypePro.MySql
            Case 4
                Return TDBAccessTypePro.Oracle
        End Select
    End Function

    ''' <summary>
    ''' The checks run in order, and the first match wins. Example with PendingTime 5: after
    ''' GetReservation, the first five minutes give Pending, then True until Expire, then Expired.
    ''' An entry from GetCode starts with Pending equal to its issue time and Active False, so it
    ''' gives True both before and after Expire.
    ''' </summary>
    Public Overloads Shared Function CheckCode(ByVal code As Integer, ByRef resStatus As ResultStatus) As Boolean
        Dim entry As reservationEntry
        Dim res As Boolean

        If reservations.Contains(code) Then
            entry = DirectCast(reservations(code), reservationEntry)
            If entry.Pending >= DateTime.Now Then
                resStatus = ResultStatus.Pending
                res = False
            ElseIf entry.Expire > DateTime.Now Then
                res = True
            ElseIf entry.Active Then
                resStatus = ResultStatus.Expired
                res = False
            Else
                res = True
            End If
        Else
            resStatus = ResultStatus.Invalid
            res = False
        End If
        Return res
    End Function

    ''' <summary>
    ''' An unknown code returns a default entry whose TableID is 0, which GetMyOrder treats as no
    ''' reservation. With isReport True the entry is only read. Otherwise it is activated: Expire
    ''' restarts at now plus ExpireTime hours, Pending at now plus PendingTime minutes, and the copy
    ''' is written back.
    ''' </summary>
    Public Overloads Shared Function GetReservation(ByVal code As Integer, Optional ByVal isReport As Boolean = False) As reservationEntry
        Dim res As reservationEntry

        If reservations.Contains(code) Then
            res = DirectCast(reservations(code), reservationEntry)
            If Not isReport Then
                res.Expire = DateTime.Now.AddHours(ExpireTime)
                res.Pending = DateTime.Now.AddMinutes(PendingTime)
                res.Active = True
                SyncLock (reservations)
                    reservations(code) = res
                End SyncLock
            End If
        End If
        Return res
    End Function

    ''' <summary>
    ''' Reads Config\LiteApp.config under appPath, so Init must have set appPath. A missing file
    ''' leaves every setting unchanged. Each recognised "[Section]" line is followed by a line whose
    ''' "Value=" text is removed to give the setting. Unknown lines are skipped.
    ''' </summary>
    Public Shared Sub InitDatabase()
        Dim strRead As String = ""
        Dim str As String
        Dim cfgFileName As String = appPath & "\Config\LiteApp.config"

        If Not File.Exists(cfgFileName) Then
            Exit Sub
        End If
        Dim rdr As New StreamReader(cfgFileName)
        ' strRead starts empty, so the first pass matches no section and only reads the first
        ' line. After that, each section case takes its own value line before the next line is
        ' read.
        Do
            Select Case strRead
                Case "[DatabaseType]"
                    str = rdr.ReadLine
                    ' Numeric codes are converted by TransformDBTypes. A non-numeric value makes
                    ' CShort throw.
                    dbType = TransformDBTypes(CShort(str.Replace("Value=", "")))
                Case "[ServerName]"
                    str = rdr.ReadLine
                    dbServerName = str.Replace("Value=", "")
                Case "[DatabaseName]"
                    str = rdr.ReadLine
                    dbName = str.Replace("Value=", "")
                Case "[UserName]"
                    str = rdr.ReadLine
                    dbUserName = str.Replace("Value=", "")
                Case "[Password]"
                    str = rdr.ReadLine
                    dbPassword = str.Replace("Value=", "")
                Case "[DatabasePath]"
                    str = rdr.ReadLine
                    dbPath = str.Replace("Value=", "")
            End Select
            strRead = rdr.ReadLine()
        Loop While strRead IsNot Nothing
        rdr.Close()
    End Sub

    ''' <summary>
    ''' Appends a block with the time, message and stack trace to Config\error.log. If writing the
    ''' file fails, the same text goes to the Windows event log under the source "Telbebex
    ''' CyberCafe". A failure there is not caught.
    ''' </summary>
    Public Shared Sub LogError(ByVal ex As Exception)
        Try
            Dim fileStream As New StreamWriter(appPath & "\Config\error.log", True)
            fileStream.WriteLine("____________________________________________________________")
            fileStream.WriteLine(DateTime.Now.ToShortDateString & " " & DateTime.Now.ToLongTimeString)
            fileStream.WriteLine(ex.Message)
            fileStream.WriteLine(ex.StackTrace)
            fileStream.WriteLine("____________________________________________________________")
            fileStream.Close()
        Catch ex1 As Exception
            Dim myLog As New EventLog
            myLog.Source = "Telbebex CyberCafe"
            myLog.WriteEntry(ex.Message & "   " & ex.StackTrace)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the settings loaded by InitDatabase. MSAccess, which is also the value when nothing was
    ''' configured, reaches Case Else. Every failure is logged, sets dbApplication to Nothing and
    ''' returns False, so callers must check the result. Only Oracle gets the extra dbOracleSID
    ''' argument.
    ''' </summary>
    Public Shared Function LoadDatabase(ByRef dbApplication As Database) As Boolean
        Try
            Select Case dbType
                Case TDBAccessTypePro.MSSqlServer
                    dbApplication = New Database(dbServerName, dbUserName, dbPassword, dbName, Telbebex.Data.Database.DatabaseTypes.MSSQL)
                Case TDBAccessTypePro.MySql
                    dbApplication = New Database(dbServerName, dbUserName, dbPassword, dbName, Telbebex.Data.Database.DatabaseTypes.MySQL)
                Case TDBAccessTypePro.Oracle
                    dbApplication = New Database(dbServerName, dbUserName, dbPassword, dbName, Telbebex.Data.Database.DatabaseTypes.Oracle, dbOracleSID)
                Case Else
                    Throw New Exception("Database type is not supported!")
            End Select
        Catch ex As Exception
            LogError(ex)
            dbApplication = Nothing
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Drops entries whose Expire is more than CleanAfterTime hours in the past. Example: with
    ''' Expire 12:00 and CleanAfterTime 2, the entry goes on the first call after 14:00. Keys are
    ''' gathered first because a Hashtable cannot be changed while it is being enumerated.
    ''' </summary>
    Public Shared Sub RemoveExpired()
        Dim keysToRemove As New ArrayList()
        Dim entry As reservationEntry

        SyncLock (reservations)
            For Each de As DictionaryEntry In reservations
                entry = DirectCast(de.Value, reservationEntry)
                If DateTime.Now > entry.Expire.AddHours(CleanAfterTime) Then keysToRemove.Add(de.Key)
            Next
            For Each key As Integer In keysToRemove
                reservations.Remove(key)
            Next
        End SyncLock
    End Sub

    ''' <summary>
    ''' Inserts one Operations row with OperType 33 for each ordered item, using the reservation's
    ''' partner, table (as ObjectID) and operator, then adds one InternalLog message. A failed
    ''' insert is logged and the loop goes on. The result is False if any step failed.
    ''' </summary>
    Public Function AddLightOrder(ByVal db As Database, ByVal orders As Hashtable, ByVal resEntry As reservationEntry) As Boolean
        Dim hasError As Boolean = False
        Dim sql As String
        Dim internalLog As String

        Dim myPriceGroup As String = db.ExecuteScalar("Select PriceGroup from Partners where ID = " & resEntry.PartnerID & "")

        ' Read before the inserts, so the logged ID belongs to the last row before this order. An
        ' empty table gives 1.
        Dim lastIDObj As Object = db.ExecuteScalar("SELECT MAX(ID) FROM Operations")
        Dim lastID As Long

        If lastIDObj Is DBNull.Value Then
            lastID = 1
        Else
            lastID = CLng(lastIDObj)
        End If

        ' Only the values of the orders table are used. The keys are ignored.
        For Each orderEntry As DictionaryEntry In orders

            Dim item As OrderData = DirectCast(orderEntry.Value, OrderData)

            ' Qtty is formatted with the invariant culture, so it always uses a decimal point
            ' whatever culture PageBase set for the request. The date column is GETDATE() cut to
            ' midnight through a float cast, and the partner's PriceGroup goes into the Lot column
            ' as text.
            sql = String.Format("INSERT INTO Operations (OperType, Acct, GoodID, PartnerID, ObjectID, OperatorID, Qtty, Sign, PriceIn, PriceOut, VATIn, VATOut, Discount, CurrencyID, Date, LotID, SrcDocID, UserID, UserRealTime, Lot, Note) VALUES (33,0, " & item.GoodID & " ," & resEntry.PartnerID & "," & resEntry.TableID & "," & resEntry.OperatorID & "," & item.Qtty.ToString(Globalization.CultureInfo.InvariantCulture) & ",0, 0, 0, 0, 0, 0, 1, CAST(FLOOR(CAST(GETDATE() AS FLOAT)) AS DATETIME), 1, 0, " & resEntry.OperatorID & " , GETDATE(),  '" & myPriceGroup & "', '')")

            Try
                db.ExecuteNonQuery(sql)
            Catch ex As Exception
                LogError(ex)
                hasError = True
            End Try
        Next

        Try
            ' The message is "PrintServer-<name>:PU" followed by the partner, table, operator and
            ' lastID, each ended by ChrW(1). A missing PrintServerName setting makes Trim throw,
            ' which is logged below.
            internalLog = "PrintServer-" & ConfigurationManager.AppSettings("PrintServerName").Trim & ":PU" & ChrW(1) & resEntry.PartnerID & ChrW(1) & resEntry.TableID & ChrW(1) & resEntry.OperatorID & ChrW(1) & lastID & ChrW(1)
            sql = "INSERT INTO InternalLog (Message) VALUES ('" & internalLog & "') "
            db.ExecuteNonQuery(sql)
        Catch ex As Exception
            LogError(ex)
            hasError = True
        End Try

        Return Not hasError
    End Function

    ''' <summary>
    ''' Appends one row with a single centred cell styled txtOrdersArea. Existing rows are kept.
    ''' </summary>
    Private Sub addEmptyRow(ByVal tab As System.Web.UI.HtmlControls.HtmlTable, ByVal text As String)
        Dim tr As System.Web.UI.HtmlControls.HtmlTableRow
        Dim tc As System.Web.UI.HtmlControls.HtmlTableCell

        tr = New System.Web.UI.HtmlControls.HtmlTableRow()
        tc = New System.Web.UI.HtmlControls.HtmlTableCell
        tc.InnerText = text
        tc.Attributes.Add("class", "txtOrdersArea")
        tc.Align = "center"
        tr.Cells.Add(tc)
        tab.Rows.Add(tr)
    End Sub

    ''' <summary>
    ''' Shows the OperType 33 rows recorded for the reservation behind strCode, priced from
    ''' PriceColumn, and returns how many there are, or 0. A non-numeric strCode parses to 0, which
    ''' normally finds no reservation. The entry is read with isReport True, so viewing does not
    ''' reset its times.
    ''' </summary>
    Public Function GetMyOrder(ByVal db As Database, ByVal myOrderTabBorder As System.Web.UI.HtmlControls.HtmlTable, ByVal myOrderTab As System.Web.UI.HtmlControls.HtmlTable, ByVal strCode As String, ByVal PriceColumn As String, Optional ByVal isMobileDevice As Boolean = False) As Integer
        Dim tr As System.Web.UI.HtmlControls.HtmlTableRow
        Dim tc As System.Web.UI.HtmlControls.HtmlTableCell
        Dim sid As Integer
        Int32.TryParse(strCode, sid)
        Dim entry As reservationEntry
        Dim ds As DataSet

        entry = GetReservation(sid, True)
        ' A TableID of 0, as in the default entry, converts to False.
        If entry.TableID Then
            ds = db.ExecuteDataset("SELECT Name, Qtty, " & PriceColumn & ", Qtty * " & PriceColumn & " as RowTotal FROM Operations, Goods WHERE OperType = 33 AND Operations.GoodID = Goods.ID AND ObjectID = ? AND OperatorID = ? And PartnerID = ?", entry.TableID, entry.OperatorID, entry.PartnerID)
            If ds.Tables(0).Rows.Count > 0 Then
                myOrderTabBorder.Visible = True
                ' The table is cleared only when orders exist. The empty-result paths below append
                ' a row to whatever is already there.
                myOrderTab.Rows.Clear()
                ' title
                tr = New System.Web.UI.HtmlControls.HtmlTableRow()
                tc = New System.Web.UI.HtmlControls.HtmlTableCell()
                tc.Width = "100%"
                tr.Cells.Add(tc)
                tc = New System.Web.UI.HtmlControls.HtmlTableCell()
                tc.Align = "right"
                tc.InnerText = Resources.Resource.strQtty
                tr.Cells.Add(tc)
                tc = New System.Web.UI.HtmlControls.HtmlTableCell()
                tc.Align = "right"
                tc.InnerText = Resources.Resource.strPrice
                tc.Width = "70px"
                tr.Cells.Add(tc)
                myOrderTab.Rows.Add(tr)
                ' items
                For Each dr As DataRow In ds.Tables(0).Rows
                    tr = New System.Web.UI.HtmlControls.HtmlTableRow()
                    tc = New System.Web.UI.HtmlControls.HtmlTableCell()
                    tc.Align = "left"
                    tc.InnerText = dr("Name")
                    tr.Cells.Add(tc)
                    tc = New System.Web.UI.HtmlControls.HtmlTableCell()
                    tc.Align = "right"
                    tc.InnerText = dr("Qtty")
                    tr.Cells.Add(tc)
                    tc = New System.Web.UI.HtmlControls.HtmlTableCell()
                    tc.Align = "right"
                    tc.Width = "100"
                    tc.InnerText = Format(CDbl(dr(PriceColumn)), "0.00")
                    tr.Cells.Add(tc)
                    myOrderTab.Rows.Add(tr)
                    ' Separator rows are added only for non-mobile devices, after each item row.
                    If Not isMobileDevice Then
                        tr = New System.Web.UI.HtmlControls.HtmlTableRow()
                        tc = New System.Web.UI.HtmlControls.HtmlTableCell()
                        tc.ColSpan = 4
                        tr.Cells.Add(tc)
                        tc.Attributes.Add("class", "ordersSeparator")
                        myOrderTab.Rows.Add(tr)
                    End If
                Next
                ' total
                tr = New System.Web.UI.HtmlControls.HtmlTableRow()
                tc = New System.Web.UI.HtmlControls.HtmlTableCell()
                tc.ColSpan = 2
                tc.Align = "left"
                tc.InnerText = Resources.Resource.strTotal
                tr.Cells.Add(tc)
                tc = New System.Web.UI.HtmlControls.HtmlTableCell()
                tc.Align = "right"
                ' Sums RowTotal, which is Qtty times the price column. Example: 2 × 1.50 and 1 ×
                ' 3.00 give 6.00, shown with the current culture's decimal separator.
                tc.InnerText = Format(CDbl(ds.Tables(0).Compute("Sum([RowTotal])", "")), "0.00")
                tr.Cells.Add(tc)
                myOrderTab.Rows.Add(tr)
                Return ds.Tables(0).Rows.Count
            End If
            addEmptyRow(myOrderTab, Resources.Resource.msgNoOrders)
        Else
            addEmptyRow(myOrderTab, Resources.Resource.msgNoOrders)
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Sends at most one bill request per session. The session flag is set after the insert, so
    ''' later calls, and calls with an empty PrintServerName, do nothing but still return True. A
    ''' missing PrintServerIP or PrintServerName setting makes Trim throw, which is logged and
    ''' returns False.
    ''' </summary>
    Public Function AddBillRequest(ByVal db As Database, ByVal sess As System.Web.SessionState.HttpSessionState) As Boolean
        Dim internalLog As String
        Dim serverName As String
        Dim ipAddress As String
        Dim entry As reservationEntry
        Dim tableName As String
        Try
            ipAddress = ConfigurationManager.AppSettings("PrintServerIP").Trim
            serverName = ConfigurationManager.AppSettings("PrintServerName").Trim
            If CBool(sess("RequestTheBill")) = False AndAlso Not serverName = "" Then
                ' A missing orderCode converts to 0, which finds no reservation, so TableID is 0.
                entry = GetReservation(CInt(sess("orderCode")), True)
                tableName = db.ExecuteScalar("SELECT Name FROM Objects WHERE ID = " & entry.TableID)
                internalLog = "PrintServer-" & serverName
                ' Fields are ended by ChrW(1), as in the message built by AddLightOrder. Here the
                ' text is passed as a parameter.
                internalLog = internalLog & ":WN" & ChrW(1) & Resources.Resource.strNoteMessageBillReguest1 & ChrW(1) & Resources.Resource.strNoteMessageBillReguest2 & ChrW(1) & Resources.Resource.strFrom & tableName & ChrW(1)
                db.ExecuteNonQuery("INSERT INTO InternalLog (Message) VALUES (?) ", internalLog)
                sess("RequestTheBill") = True
            End If
            Return True
        Catch ex As Exception
            LogError(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Never returns, so it has to run on its own thread. Each pass removes every Active
    ''' reservation that has no OperType 33 row with the same PartnerID and ObjectID. Inactive codes
    ''' are kept. It then sleeps for CleanExpiredAfter milliseconds.
    ''' </summary>
    Public Shared Sub CleanExpiredCodes()
        Dim ds As DataSet
        Dim cleanAfter As Integer
        Dim db As Database = Nothing
        Dim keysToRemove As New ArrayList()
        Dim entry As reservationEntry

        cleanAfter = CInt(ConfigurationManager.AppSettings("CleanExpiredAfter"))
        Do While True
            Try
                ' The connection is made once and reused. If LoadDatabase fails, db stays Nothing,
                ' the query throws, and the error is logged and retried on the next pass.
                If db Is Nothing Then LoadDatabase(db)
                ds = db.ExecuteDataset("SELECT ObjectID, PartnerID FROM Operations WHERE OperType = 33")
                SyncLock (reservations)
                    For Each deRes As DictionaryEntry In reservations
                        entry = DirectCast(deRes.Value, reservationEntry)
                        ds.Tables(0).DefaultView.RowFilter = " PartnerID = " & entry.PartnerID & " AND ObjectID = " & entry.TableID
                        If entry.Active And ds.Tables(0).DefaultView.Count = 0 Then
                            keysToRemove.Add(deRes.Key)
                        End If
                    Next
                    For Each key As Integer In keysToRemove
                        reservations.Remove(key)
                    Next
                End SyncLock
            Catch ex As Exception
                LogError(ex)
            End Try

            ' Cleared even after an exception, so stale keys never carry over into the next pass.
            keysToRemove.Clear()
            Thread.Sleep(cleanAfter)
        Loop
    End Sub
    ''' <summary>
    ''' Issues a code from 10000 to 99998. A random unsigned value mod 89999 gives 0 to 89998, and
    ''' 10000 is added. Example: 90000 mod 89999 = 1, so the code is 10001. The lock covers both the
    ''' pick and the Add, so two callers cannot get the same code. The new entry is inactive, and
    ''' its Pending is already reached.
    ''' </summary>
    Public Shared Function GetCode(ByVal TableID As Integer, ByVal PartnerID As Integer, ByVal OperatorID As Integer) As Integer
        Dim rng As New System.Security.Cryptography.RNGCryptoServiceProvider
        ' An upper bound of 3 gives four bytes, exactly what ToUInt32 reads.
        Dim randomBytes(3) As Byte
        Dim Code As Integer
        Dim rsv As New reservationEntry
        rsv.Expire = DateTime.Now.AddHours(ExpireTime)
        rsv.Pending = DateTime.Now
        rsv.TableID = TableID
        rsv.PartnerID = PartnerID
        rsv.OperatorID = OperatorID
        rsv.Active = False
        SyncLock (reservations)
            Do
                rng.GetBytes(randomBytes)
                Code = 10000 + CInt(BitConverter.ToUInt32(randomBytes, 0) Mod 89999UI)
            Loop While reservations.Contains(Code)
            reservations.Add(Code, rsv)
        End SyncLock
        Return Code
    End Function

    ''' <summary>
    ''' Rebuilds the table from a text file of space-separated lines: date as dd.MM.yyyy, code,
    ''' table, partner, operator. Only lines dated today or one day earlier are used, and the first
    ''' line for a code wins. A missing file is logged and leaves the table untouched. Otherwise the
    ''' table is cleared first.
    ''' </summary>
    Public Sub LoadReservations(ByVal path As String)
        Dim sr As StreamReader = Nothing
        Dim line As String()
        Dim entry As reservationEntry
        Dim expiration As TimeSpan = New TimeSpan(1, 0, 0, 0)

        If File.Exists(path) Then
            sr = New StreamReader(path)
        Else
            LogError(New FileNotFoundException("Common:LoadReservations: Log file not found!"))
            Return
        End If
        SyncLock (reservations)
            reservations.Clear()
            Do While sr.EndOfStream = False
                line = sr.ReadLine().Split(New Char() {" "c})
                ' Dates are compared as text, so the file must use exactly the two-digit day and
                ' month with dots.
                If String.Compare(DateTime.Now.ToString("dd.MM.yyyy"), line(0), True) = 0 Or String.Compare(DateTime.Now.Subtract(expiration).ToString("dd.MM.yyyy"), line(0), True) = 0 Then
                    If Not reservations.Contains(CInt(line(1))) Then
                        entry = New reservationEntry()
                        entry.TableID = CInt(line(2))
                        entry.PartnerID = CInt(line(3))
                        entry.OperatorID = CInt(line(4))
                        ' Restored entries get fresh times and stay inactive, like codes from
                        ' GetCode.
                        entry.Expire = DateTime.Now.AddHours(ExpireTime)
                        entry.Pending = DateTime.Now
                        reservations.Add(CInt(line(1)), entry)
                    End If
                End If
            Loop
        End SyncLock
        sr.Close()
    End Sub
#End Region

End Class
