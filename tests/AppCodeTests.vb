Imports Telbebex.Data

''' <summary>
''' Each test calls Common.Init with a new temporary folder, so the file-based settings and logs of
''' one test do not reach another.
''' </summary>
Public Class CommonCodeTests
    ''' <summary>Common as Global.asax starts it, with the stand-in database's settings file.</summary>
    Friend Shared Function StartCommon() As Database
        ' Follows the start-up order the rest of Common needs: Init sets appPath, the settings
        ' file is placed in its Config folder, InitDatabase reads it, and LoadDatabase fills db
        ' through its argument.
        Common.Init(CryptoTests.TempFolder())
        Directory.CreateDirectory(Path.Combine(Common.appPath, "Config"))
        File.Copy(Path.Combine(Site.Dir, "..", "stubs", "database", "LiteApp.config"), Path.Combine(Common.appPath, "Config", "LiteApp.config"))
        Common.InitDatabase()
        Dim db As Database = Nothing
        Common.LoadDatabase(db)
        Return db
    End Function

    ''' <summary>
    ''' Each settings value from 0 to 4 maps to a database type. Both 1 and 3 map to MSSqlServer.
    ''' </summary>
    <Theory>
    <InlineData(0, TDBAccessTypePro.MSAccess)>
    <InlineData(1, TDBAccessTypePro.MSSqlServer)>
    <InlineData(2, TDBAccessTypePro.MySql)>
    <InlineData(3, TDBAccessTypePro.MSSqlServer)>
    <InlineData(4, TDBAccessTypePro.Oracle)>
    Public Sub InitDatabaseReadsEveryField(ByVal value As Integer, ByVal expected As TDBAccessTypePro)
        Common.Init(CryptoTests.TempFolder())
        Directory.CreateDirectory(Path.Combine(Common.appPath, "Config"))
        ' The settings file holds one bracketed section per field, each followed by a Value= line.
        File.WriteAllText(Path.Combine(Common.appPath, "Config", "LiteApp.config"), "[DatabaseType]" & vbCrLf & "Value=" & value & vbCrLf &
            "[ServerName]" & vbCrLf & "Value=srv" & vbCrLf & "[DatabaseName]" & vbCrLf & "Value=db" & vbCrLf & "[UserName]" & vbCrLf &
            "Value=usr" & vbCrLf & "[Password]" & vbCrLf & "Value=pwd" & vbCrLf & "[DatabasePath]" & vbCrLf & "Value=C:\db" & vbCrLf)
        Common.InitDatabase()
        Assert.Equal(expected, Common.dbType)
        ' Each of the five text fields must come back from its own section.
        Assert.Equal(New String() {"srv", "db", "usr", "pwd", "C:\db"}, New String() {Common.dbServerName, Common.dbName, Common.dbUserName, Common.dbPassword, Common.dbPath})
    End Sub

    <Fact>
    Public Sub GetCodeReservesTheTableForTheOperatorFoundByPassword()
        Dim db As Database = StartCommon()
        ' Encryption is deterministic, so the encrypted password can be matched with plain SQL
        ' equality. An unknown password yields no row, and CInt(Nothing) gives 0, which is what
        ' the next assertion relies on.
        Dim operatorID As Integer = CInt(db.ExecuteScalar("SELECT ID FROM Users WHERE Password = ? ", Crypto.EncryptText("1234")))
        Assert.Equal(0, CInt(db.ExecuteScalar("SELECT ID FROM Users WHERE Password = ? ", Crypto.EncryptText("4321"))))
        ' GetCode takes table, partner and operator IDs, in that order, and returns a five-digit
        ' code.
        Dim code As Integer = Common.GetCode(2, 1, operatorID)
        Assert.InRange(code, 10000, 99999)
        ' Passing True reads the entry without starting it, so Active stays False.
        Dim entry As Common.reservationEntry = Common.GetReservation(code, True)
        Assert.Equal(New Integer() {2, 1, 1}, New Integer() {entry.TableID, entry.PartnerID, entry.OperatorID})
        Assert.False(entry.Active)

        ' Filling every code from 10000 to 99998 and then removing the reserved one leaves that
        ' code as the only free value in that range. A second GetCode must therefore hand it back.
        For taken As Integer = 10000 To 99998
            Common.AllReservations(taken) = entry
        Next
        Common.AllReservations.Remove(code)
        Assert.Equal(code, Common.GetCode(2, 1, operatorID))
    End Sub

    <Fact>
    Public Sub CheckCodeTellsUnknownPendingExpiredAndValid()
        Common.Init(CryptoTests.TempFolder())
        Dim status As Common.ResultStatus
        ' An unknown code fails with status Invalid.
        Assert.False(Common.CheckCode(12345, status))
        Assert.Equal(Common.ResultStatus.Invalid, status)

        ' A code that has been issued but not started passes the check.
        Dim code As Integer = Common.GetCode(1, 1, 1)
        status = Common.ResultStatus.Allowed
        Assert.True(Common.CheckCode(code, status))

        ' Starting the code sets a pending time about a minute ahead. Until that passes, the check
        ' fails with Pending.
        Common.GetReservation(code, False)
        Assert.False(Common.CheckCode(code, status))
        Assert.Equal(Common.ResultStatus.Pending, status)

        Dim entry As Common.reservationEntry = Common.GetReservation(code, True)
        ' With both pending and expiry times in the past, an active code fails with Expired.
        entry.Pending = Date.Now.AddHours(-2) : entry.Expire = Date.Now.AddHours(-1)
        Common.AllReservations(code) = entry
        Assert.False(Common.CheckCode(code, status))
        Assert.Equal(Common.ResultStatus.Expired, status)

        ' The same past times do not matter once Active is False: an inactive entry passes.
        entry.Active = False
        Common.AllReservations(code) = entry
        Assert.True(Common.CheckCode(code, status))
    End Sub

    <Fact>
    Public Sub GetReservationStartsTheCodeUnlessItIsAReport()
        Common.Init(CryptoTests.TempFolder())
        Dim code As Integer = Common.GetCode(1, 2, 1)
        Dim before As Common.reservationEntry = Common.GetReservation(code, True)
        ' Reading with True twice returns equal entries, so a report read changes nothing.
        Assert.Equal(before, Common.GetReservation(code, True))
        Assert.False(Common.GetReservation(code, True).Active)

        ' Reading with False starts the code. Pending becomes about now plus one minute, Expire
        ' becomes now plus four hours, and later reads return the same entry.
        Dim used As Common.reservationEntry = Common.GetReservation(code, False)
        Assert.True(used.Active)
        Assert.InRange(used.Pending, Date.Now.AddSeconds(50), Date.Now.AddMinutes(1))
        Assert.InRange(used.Expire, Date.Now.AddHours(4).AddMinutes(-1), Date.Now.AddHours(4))
        Assert.Equal(used, Common.GetReservation(code, True))
        ' An unknown code yields an empty entry whose TableID is 0.
        Assert.Equal(0, Common.GetReservation(12345, False).TableID)
    End Sub

    <Fact>
    Public Sub RemoveExpiredDropsCodesPastTheCleanTime()
        Common.Init(CryptoTests.TempFolder())
        Dim old As Integer = Common.GetCode(1, 1, 1)
        Dim recent As Integer = Common.GetCode(1, 1, 1)
        Dim entry As Common.reservationEntry = Common.GetReservation(old, True)
        ' The code expired two hours ago is dropped, while the one that expired thirty minutes ago
        ' stays. RemoveExpired's cut-off therefore lies between those two ages.
        entry.Expire = Date.Now.AddHours(-2)
        Common.AllReservations(old) = entry
        entry.Expire = Date.Now.AddMinutes(-30)
        Common.AllReservations(recent) = entry
        Common.RemoveExpired()
        Assert.False(Common.AllReservations.Contains(old))
        Assert.True(Common.AllReservations.Contains(recent))
    End Sub

    <Fact>
    Public Sub CleanUpThreadDropsUsedCodesWithoutOrders()
        Dim db As Database = StartCommon()
        ' Clearing the table's orders makes sure the started code has none.
        db.ExecuteNonQuery("DELETE FROM Operations WHERE OperType = 33 AND ObjectID = ?", 101)
        Dim used As Integer = Common.GetCode(101, 1, 1)
        Dim unused As Integer = Common.GetCode(101, 1, 1)
        Common.GetReservation(used, False)
        ' CleanExpiredCodes loops on its own thread. IsBackground keeps the thread from holding
        ' the test process open, and the 1.5 second sleep gives it at least one pass.
        Dim cleaner As New Threading.Thread(AddressOf Common.CleanExpiredCodes)
        cleaner.IsBackground = True
        cleaner.Start()
        Try
            Threading.Thread.Sleep(1500)
            ' The started code without orders is removed, while the code never started stays.
            Assert.False(Common.AllReservations.Contains(used))
            Assert.True(Common.AllReservations.Contains(unused))
        Finally
            ' Stops the loop in Finally, even when an assertion fails.
            cleaner.Abort()
        End Try
    End Sub
End Class

Public Class CommonOrderTests
    ''' <summary>
    ''' The test framework builds a new instance for each test, so each test starts Common afresh.
    ''' </summary>
    Private ReadOnly db As Database = CommonCodeTests.StartCommon()
    Private ReadOnly co As New Common()

    ''' <summary>
    ''' The basket is keyed by GoodID and holds one OrderData for good 4.
    ''' </summary>
    Private Function Basket(ByVal qtty As Double) As Hashtable
        Dim item As New OrderData With {.GoodID = 4, .Qtty = qtty}
        Return New Hashtable From {{item.GoodID, item}}
    End Function

    <Fact>
    Public Sub AddLightOrderRecordsRowsAndThePrintServerMessage()
        db.ExecuteNonQuery("DELETE FROM Operations WHERE ObjectID = ?", 101)
        ' Read before the order, this maximum ID is the value the print message must end with.
        ' When the table is empty it reads as DBNull, and the message then ends with 1.
        Dim lastID As Object = db.ExecuteScalar("SELECT MAX(ID) FROM Operations")
        Dim entry As New Common.reservationEntry With {.TableID = 101, .PartnerID = 2, .OperatorID = 1}
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' Under bg-BG the decimal separator is a comma. The stored Qtty must still be 2.5, so the
        ' order is written independently of the current culture.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("bg-BG")
        Try
            Assert.True(co.AddLightOrder(db, Basket(2.5), entry))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        ' The message has a fixed prefix, then partner 2, table 101, operator 1 and the ID. Each
        ' field is followed by ChrW(1).
        Assert.Equal("PrintServer-127.0.0.1:PU" & ChrW(1) & "2" & ChrW(1) & "101" & ChrW(1) & "1" & ChrW(1) & If(IsDBNull(lastID), "1", CStr(lastID)) & ChrW(1),
                     db.ExecuteScalar("SELECT Message FROM InternalLog ORDER BY ID DESC"))
        Dim row As DataRow = db.ExecuteDataset("SELECT GoodID, Qtty, Lot, Date FROM Operations WHERE OperType = 33 AND ObjectID = ?", 101).Tables(0).Rows(0)
        ' The order row has OperType 33 and the date of today, with the time removed.
        Assert.Equal(New Object() {4, 2.5, "2", Date.Today}, row.ItemArray)
    End Sub

    <Fact>
    Public Sub AddLightOrderReportsAFailedRow()
        Dim entry As New Common.reservationEntry With {.TableID = 101, .PartnerID = 2, .OperatorID = 1}
        ' A NaN quantity makes the row insert fail. AddLightOrder then returns False and writes
        ' error.log in the Config folder.
        Assert.False(co.AddLightOrder(db, Basket(Double.NaN), entry))
        Assert.True(File.Exists(Path.Combine(Common.appPath, "Config", "error.log")))
    End Sub

    ''' <summary>
    ''' Mono's System.Web, at its first HTML encoding outside a site, swaps the configuration
    ''' system for its web one, and this process's appSettings are gone; the test puts it back.
    ''' </summary>
    <Fact>
    Public Sub GetMyOrderListsTheRowsAndTheirTotal()
        ' The private static field configSystem is read by reflection so that the Finally block
        ' can put the saved value back.
        Dim configSystem As Reflection.FieldInfo = GetType(Configuration.ConfigurationManager).GetField("configSystem", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static)
        Dim saved As Object = configSystem.GetValue(Nothing)
        Try
            ListsTheRowsAndTheirTotal()
        Finally
            configSystem.SetValue(Nothing, saved)
        End Try
    End Sub

    Private Sub ListsTheRowsAndTheirTotal()
        db.ExecuteNonQuery("DELETE FROM Operations WHERE ObjectID = ?", 101)
        Dim code As Integer = Common.GetCode(101, 1, 1)
        Dim border As New HtmlControls.HtmlTable() With {.Visible = False}
        Dim tab As New HtmlControls.HtmlTable()
        ' A table with no orders returns 0 and a single row holding msgNoOrders, and the border
        ' stays hidden.
        Assert.Equal(0, co.GetMyOrder(db, border, tab, CStr(code), "PriceOut2"))
        Assert.Equal(Resources.Resource.msgNoOrders, tab.Rows(0).Cells(0).InnerText)
        Assert.False(border.Visible)

        db.ExecuteNonQuery("INSERT INTO Operations (OperType, Acct, GoodID, PartnerID, ObjectID, OperatorID, Qtty, Sign, PriceIn, PriceOut, VATIn, VATOut, Discount, CurrencyID, Date, LotID, SrcDocID, UserID, UserRealTime, Lot, Note) VALUES (33, 0, 4, 1, 101, 1, 2, 0, 0, 0, 0, 0, 0, 1, NOW(), 1, 0, 1, NOW(), '1', '')")
        tab = New HtmlControls.HtmlTable()
        ' Row 1 holds the good's name, its quantity and the PriceOut2 price to two decimals. Row 2
        ' holds the total: 2 × 3.50 = 7.00.
        Assert.Equal(1, co.GetMyOrder(db, border, tab, CStr(code), "PriceOut2", True))
        Assert.True(border.Visible)
        Assert.Equal(New String() {"Sandwich", "2", "3.50"}, tab.Rows(1).Cells.Cast(Of HtmlControls.HtmlTableCell).Select(Function(c) c.InnerText).ToArray())
        Assert.Equal("7.00", tab.Rows(2).Cells(1).InnerText)

        tab = New HtmlControls.HtmlTable()
        ' A code that is not a number is treated like a table with no orders.
        Assert.Equal(0, co.GetMyOrder(db, border, tab, "nonsense", "PriceOut2"))
        Assert.Equal(Resources.Resource.msgNoOrders, tab.Rows(0).Cells(0).InnerText)
    End Sub

    <Fact>
    Public Sub GetParentsNamesTheGroupsAbove()
        ' Group codes nest in three-character steps. 002001 gives its parent 002 by name, followed
        ' by " - ".
        Assert.Equal("Drinks - ", co.GetParents(db, "002001"))
        ' A top-level group has no parents, so the result is empty.
        Assert.Equal("", co.GetParents(db, "002"))
        ' The parent 009 yields an empty name, but the separator is still appended.
        Assert.Equal(" - ", co.GetParents(db, "009001"))
    End Sub

    <Fact>
    Public Sub GetPartnerDetailsPicksThePriceColumnOfThePriceGroup()
        ' Partner 99 is deleted both before the test and in Finally, so a leftover row cannot
        ' break the insert.
        db.ExecuteNonQuery("DELETE FROM Partners WHERE ID = ?", 99)
        db.ExecuteNonQuery("INSERT INTO Partners (ID, Company, PriceGroup, Discount) VALUES (?, ?, ?, ?)", 99, "Group test", 0, 5.5)
        Try
            ' Price groups 0 to 9 map to columns PriceOut1 to PriceOut10, that is group + 1.
            For group As Integer = 0 To 9
                db.ExecuteNonQuery("UPDATE Partners SET PriceGroup = ? WHERE ID = ?", group, 99)
                Dim partner As TPartner = co.GetPartnerDetails(db, 99)
                Assert.Equal("PriceOut" & (group + 1), partner.PriceColumn)
                Assert.Equal(5.5, partner.Discount)
                Assert.Equal("Group test", partner.Name)
            Next
        Finally
            db.ExecuteNonQuery("DELETE FROM Partners WHERE ID = ?", 99)
        End Try
    End Sub
End Class
