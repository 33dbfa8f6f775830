Imports Telbebex.Data
Imports System.Text.RegularExpressions

''' <summary>
''' Each test class gets its own db field, and xUnit builds a new instance for every test, so
''' nothing stored in this field carries over between tests.
''' </summary>
Public Class MobileOrderTests
    Private ReadOnly db As Database = DatabaseTests.StandIn()

    ''' <summary>
    ''' Returns one partner's OperType 33 rows in insertion order. The column list fixes the
    ''' ItemArray layout that the assertions compare whole, so reordering the columns breaks them.
    ''' </summary>
    Private Function OrderRows(ByVal partner As Integer) As DataTable
        Return db.ExecuteDataset("SELECT GoodID, PartnerID, ObjectID, OperatorID, Qtty, Date FROM Operations WHERE OperType = 33 AND PartnerID = ? ORDER BY ID", partner).Tables(0)
    End Function

    ''' <summary>
    ''' Sets tbCode from the code, then reads quantities as name/value pairs. An odd count fails on
    ''' quantities(i + 1), and a repeated name keeps its last value. For example, Fields(42,
    ''' "cmbQtty_a", "2") gives tbCode=42 and cmbQtty_a=2.
    ''' </summary>
    Private Function Fields(ByVal code As Integer, ByVal ParamArray quantities() As String) As Dictionary(Of String, String)
        Dim all As New Dictionary(Of String, String) From {{"tbCode", CStr(code)}}
        For i As Integer = 0 To quantities.Length - 1 Step 2
            all(quantities(i)) = quantities(i + 1)
        Next
        Return all
    End Function

    <Fact>
    Public Sub MenuShowsTheGroupsAndThePartnersPrices()
        ' Passing Nothing sends no User-Agent header, and RoutingTests shows that such a client
        ' gets the mobile pages.
        Dim guest As New SiteClient(Nothing)
        guest.Get("Mobile/Default.aspx")
        ' Without a code the menu shows Espresso at its plain price, 1,80, and none of the
        ' excluded names below may appear.
        Assert.Contains("<td id=""3"" colspan=""4"">Drinks - Coffee</td>", guest.Html)
        Assert.Contains("<td>Espresso</td><td align=""right"">1,80</td>", guest.Html)
        Assert.DoesNotContain("Old beer", guest.Html)
        Assert.DoesNotContain("Free tea", guest.Html)
        Assert.DoesNotContain(">Empty<", guest.Html)
        Assert.DoesNotContain(">All<", guest.Html)
        Assert.Contains("<option value=""10"">10</option>", guest.Html)

        ' NewCode(1, 2) issues a code for table 1 and partner 2. Opening VIP with it switches
        ' Espresso to that partner's price, 1,70 instead of 1,80.
        Dim code As Integer = Site.NewCode(1, 2)
        guest.Click("btnVIP", Fields(code))
        Assert.Contains("<td>Espresso</td><td align=""right"">1,70</td>", guest.Html)
    End Sub

    <Fact>
    Public Sub GuestOrdersThroughConfirmAndSent()
        ' Clears partner 2's operations first, so the row counts below start from zero whatever
        ' earlier runs left behind.
        db.ExecuteNonQuery("DELETE FROM Operations WHERE PartnerID = ?", 2)
        Dim code As Integer = Site.NewCode(1, 2)
        Dim guest As New SiteClient(Nothing)
        guest.Get("Mobile/Default.aspx")
        ' Orders two of good 3 (Espresso) and one of good 2, finding each quantity list through
        ' the good's hidden ID.
        guest.Click("btnOrder", Fields(code, guest.QttyList(3), "2", guest.QttyList(2), "1"))
        Assert.Contains("<td>Espresso</td><td align=""right"">1,70</td><td align=""right"">2</td>", guest.Html)
        ' The confirm page totals 5,70. Two Espresso at 1,70 make 3,40, which leaves 2,30 for good
        ' 2 at this partner's price.
        Assert.Contains(Site.Bg("strTotal") & " 5,70 " & Site.Bg("strCurrency"), guest.Html)
        ' Keeps the confirm page and its URL so that the same form can be posted a second time
        ' below.
        Dim confirm As String = guest.Html
        Dim confirmUrl As Uri = guest.Url

        guest.Click("submit")
        Assert.Contains(Site.Bg("msgOrederSend"), guest.Html)
        Dim rows As DataTable = OrderRows(2)
        Assert.Equal(2, rows.Rows.Count)
        ' The Espresso row holds GoodID 3, partner 2, ObjectID 1 (the table given to NewCode),
        ' operator 1, quantity 2 as a double, and today's date with no time part.
        Assert.Equal(New Object() {3, 2, 1, 1, 2.0, Date.Today}, rows.Rows.Cast(Of DataRow).First(Function(r) CInt(r("GoodID")) = 3).ItemArray)
        Dim message As String = CStr(db.ExecuteScalar("SELECT Message FROM InternalLog ORDER BY ID DESC"))
        Assert.StartsWith("PrintServer-127.0.0.1:PU" & ChrW(1) & "2" & ChrW(1) & "1" & ChrW(1) & "1" & ChrW(1), message)

        ' Putting the saved page back makes the next Click re-post the old confirm form. The site
        ' answers with its wait message and the count stays at 2, so a resubmitted order is not
        ' stored twice.
        guest.Html = confirm : guest.Url = confirmUrl
        guest.Click("submit")
        Assert.Contains(Site.Bg("msgPlsWait"), guest.Html)
        Assert.Equal(2, OrderRows(2).Rows.Count)

        ' A fresh order with the same code is also held back while the earlier one is pending.
        guest.Get("Mobile/Default.aspx")
        guest.Click("btnOrder", Fields(code, guest.QttyList(1), "1"))
        Assert.Contains(Site.Bg("msgPlsWait"), guest.Html)
    End Sub

    <Fact>
    Public Sub SentGoesBackToTheMenuAndConfirmBackToo()
        ' Issues a code for table 2 and partner 1. The Sent page is then opened directly, without
        ' any order.
        Dim code As Integer = Site.NewCode(2, 1)
        Dim guest As New SiteClient(Nothing)
        guest.Get("Mobile/Sent.aspx")
        guest.Click("submit")
        Assert.Equal("/Mobile/Default.aspx", guest.Url.AbsolutePath)
        Assert.Contains("name=""btnOrder""", guest.Html)

        ' Ordering with no quantities gives a confirm page with no submit button, so nothing can
        ' be sent from it.
        guest.Click("btnOrder", Fields(code))
        Assert.DoesNotContain("name=""submit""", guest.Html)
        guest.Click("submitBack")
        Assert.Contains("name=""btnOrder""", guest.Html)

        ' After going back, the menu keeps quantity 2 selected. Post would send that selection
        ' again, which is why the next order passes 3 explicitly.
        guest.Click("btnOrder", Fields(code, guest.QttyList(4), "2"))
        guest.Click("submitBack")
        Assert.Contains("<option selected=""selected"" value=""2"">2</option>", guest.Html)
        guest.Click("btnOrder", Fields(code, guest.QttyList(4), "3"))
        Assert.Contains("<td>Sandwich</td><td align=""right"">3,50</td><td align=""right"">3</td>", guest.Html)
    End Sub

    <Fact>
    Public Sub UnknownCodeIsRefused()
        Dim guest As New SiteClient(Nothing)
        guest.Get("Mobile/Default.aspx")
        ' Code 1 can never be issued, because NewCode draws codes from 10000 to 99998. Both the
        ' order button and the VIP button refuse it.
        guest.Click("btnOrder", Fields(1, guest.QttyList(1), "1"))
        Assert.Contains(Site.Bg("msgInvalidCode"), guest.Html)
        guest.Click("btnVIP", Fields(1))
        Assert.Contains(Site.Bg("msgInvalidCode"), guest.Html)
    End Sub

    <Fact>
    Public Sub VipShowsTheOrderSoFarAndPaymentAsksForTheBillOnce()
        ' Replaces partner 1's operations with one earlier order of three of good 2 at ObjectID 2.
        ' This matches the table and partner that NewCode(2, 1) issues below.
        db.ExecuteNonQuery("DELETE FROM Operations WHERE PartnerID = ?", 1)
        db.ExecuteNonQuery("INSERT INTO Operations (OperType, Acct, GoodID, PartnerID, ObjectID, OperatorID, Qtty, Sign, PriceIn, PriceOut, VATIn, VATOut, Discount, CurrencyID, Date, LotID, SrcDocID, UserID, UserRealTime, Lot, Note) VALUES (33, 0, 2, 1, 2, 1, 3, 0, 0, 0, 0, 0, 0, 1, NOW(), 1, 0, 1, NOW(), '1', '')")
        Dim code As Integer = Site.NewCode(2, 1)
        Dim guest As New SiteClient(Nothing)
        guest.Get("Mobile/Default.aspx")
        guest.Click("btnVIP", Fields(code))
        Assert.Contains("id=""myOrderTabBorder""", guest.Html)
        ' The VIP page lists that earlier order as three Cola at 2,50 each, so the total is 3 ×
        ' 2,50 = 7,50.
        Assert.Contains("<td align=""left"">Cola</td><td align=""right"">3</td><td align=""right"" width=""100"">2,50</td>", guest.Html)
        Assert.Contains(Site.Bg("strTotal") & "</td><td align=""right"">7,50</td>", guest.Html)
        ' When the same client reopens the menu, the code is still filled in.
        guest.Get("Mobile/Default.aspx")
        Assert.Equal(CStr(code), guest.Value("tbCode"))

        Dim bills As String = "SELECT COUNT(*) FROM InternalLog WHERE Message LIKE ?"
        ' A LIKE pattern for bill requests from table 2. Counting matches before and after shows
        ' how many requests the two clicks add.
        Dim pattern As String = "%:WN%" & Site.Bg("strFrom") & "Table 2%"
        Dim before As Integer = CInt(db.ExecuteScalar(bills, pattern))
        guest.Click("btnPayment")
        Assert.Contains(Site.Bg("msgReqBar"), guest.Html)
        ' Clicking payment twice adds exactly one matching log message, so a repeated bill request
        ' is not logged again.
        guest.Click("btnPayment")
        Assert.Equal(before + 1, CInt(db.ExecuteScalar(bills, pattern)))
    End Sub
End Class

Public Class DesktopOrderTests
    Private ReadOnly db As Database = DatabaseTests.StandIn()

    <Fact>
    Public Sub MenuShowsGroupLinksGoodsAndLanguageImages()
        ' The default User-Agent is the desktop browser string, so the site serves the Desktop
        ' pages.
        Dim guest As New SiteClient()
        guest.Get("Desktop/Default.aspx")
        ' Without gid the page opens on the Coffee group. The group-5 link must be absent, and the
        ' button images come from the bg-BG folder.
        Assert.Contains("<span id=""lblGroup"">Coffee</span>", guest.Html)
        Assert.Contains(">Espresso</td>", guest.Html)
        Assert.Contains("Default.aspx?gid=2", guest.Html)
        Assert.DoesNotContain("Default.aspx?gid=5", guest.Html)
        Assert.Contains("src=""../images/bg-BG/middle_bottomAdd.jpg""", guest.Html)
        Assert.Contains("src=""../images/bg-BG/right_VIPright.jpg""", guest.Html)
        guest.Get("Desktop/Default.aspx?gid=2")
        Assert.Contains("<span id=""lblGroup"">Drinks</span>", guest.Html)
        Assert.Contains(">Cola</td>", guest.Html)
        Assert.DoesNotContain(">Espresso</td>", guest.Html)
        ' An unknown group id still answers 200 with an empty group label, rather than an error
        ' page.
        guest.Get("Desktop/Default.aspx?gid=9999")
        Assert.Equal(200, guest.Status)
        Assert.Contains("<span id=""lblGroup""></span>", guest.Html)
    End Sub

    <Fact>
    Public Sub GuestAddsDeletesAndOrders()
        ' Clears table 2's operations (ObjectID 2) so that the single-row check below holds.
        db.ExecuteNonQuery("DELETE FROM Operations WHERE ObjectID = ?", 2)
        Dim code As Integer = Site.NewCode(2, 1)
        Dim guest As New SiteClient()
        guest.Get("Desktop/Default.aspx?gid=2")
        ' Code 1 is refused with an alert, and the added-products list stays empty.
        guest.Click("btnAdd", New Dictionary(Of String, String) From {{"tbCode", "1"}, {guest.QttyList(2), "2"}})
        Assert.Contains("alert('" & Site.Bg("msgInvalidCode") & "')", guest.Html)
        Assert.Contains(Site.Bg("msgNoAddProducts"), guest.Html)

        ' Adds two Cola (good 2) and one Water (good 1). Two Cola at 2,50 make 5,00, so the 6,20
        ' total puts Water at 1,20.
        guest.Click("btnAdd", New Dictionary(Of String, String) From {{"tbCode", CStr(code)}, {guest.QttyList(2), "2"}, {guest.QttyList(1), "1"}})
        Assert.Contains(">Cola</a></td><td align=""right"">2</td><td align=""right"">2,50</td>", guest.Html)
        Assert.Contains(Site.Bg("strTotal") & " 6,20 " & Site.Bg("strCurrency"), guest.Html)

        ' Ticking chkItem_2 and deleting removes Cola, good 2, and leaves Water in the list.
        guest.Click("btnDel", New Dictionary(Of String, String) From {{"chkItem_2", "on"}})
        Assert.DoesNotContain(">Cola</a>", guest.Html)
        Assert.Contains(">Water</a>", guest.Html)

        ' Ordering sends what is left and empties the list. The only stored row is one Water for
        ' partner 1 and operator 1, and the page then shows it as ordered.
        guest.Click("btnOrder")
        Assert.Contains("alert('" & Site.Bg("msgOrederSend") & "')", guest.Html)
        Assert.Contains(Site.Bg("msgNoAddProducts"), guest.Html)
        Dim rows As DataTable = db.ExecuteDataset("SELECT GoodID, PartnerID, OperatorID, Qtty FROM Operations WHERE OperType = 33 AND ObjectID = ?", 2).Tables(0)
        Assert.Equal(New Object() {1, 1, 1, 1.0}, rows.Rows.Cast(Of DataRow).Single().ItemArray)
        Assert.Contains("<td align=""left"">Water</td><td align=""right"">1</td>", guest.Html)

        ' Payment after an order answers with the bill-request alert.
        guest.Click("btnPayment")
        Assert.Contains("alert('" & Site.Bg("msgReqBar") & "')", guest.Html)
    End Sub

    <Fact>
    Public Sub PendingCodeWaits()
        Dim code As Integer = Site.NewCode(2, 1)
        Dim guest As New SiteClient()
        guest.Get("Desktop/Default.aspx?gid=2")
        ' The second add with the same code, straight after an order, is answered with the wait
        ' alert.
        guest.Click("btnAdd", New Dictionary(Of String, String) From {{"tbCode", CStr(code)}, {guest.QttyList(1), "1"}})
        guest.Click("btnOrder")
        guest.Click("btnAdd", New Dictionary(Of String, String) From {{"tbCode", CStr(code)}, {guest.QttyList(1), "1"}})
        Assert.Contains("alert('" & Site.Bg("msgPlsWait") & "')", guest.Html)
    End Sub
End Class

Public Class ServiceModeTests
    Private ReadOnly db As Database = DatabaseTests.StandIn()

    ''' <summary>
    ''' Rewrites the ServiceMode value in the site's Web.config. The pattern matches only a single
    ''' digit, so mode must be one digit or later calls stop matching. The three-second pause gives
    ''' the site time to pick up the changed Web.config before the next request.
    ''' </summary>
    Private Shared Sub SetServiceMode(ByVal mode As String)
        Dim config As String = Path.Combine(Site.Dir, "Web.config")
        File.WriteAllText(config, Regex.Replace(File.ReadAllText(config), "key=""ServiceMode"" value=""\d""", "key=""ServiceMode"" value=""" & mode & """"))
        Threading.Thread.Sleep(3000)
    End Sub

    <Fact>
    Public Sub WaiterLogsInAndOrdersForATable()
        Dim waiter As New SiteClient()
        ' With service mode off, the Service page redirects to the Desktop page.
        waiter.Get("Service/Default.aspx")
        Assert.Equal("/Desktop/Default.aspx", waiter.Url.AbsolutePath)

        db.ExecuteNonQuery("DELETE FROM Operations WHERE ObjectID = ?", 101)
        SetServiceMode("1")
        ' Everything after the mode switch sits in Try, so Finally always sets the mode back to 0,
        ' even when an assertion fails.
        Try
            waiter.Get("/")
            Assert.Equal("/Service/Default.aspx", waiter.Url.AbsolutePath)
            Assert.Contains(">Drinks - Coffee</td>", waiter.Html)

            ' Ordering before logging in asks for a password. A wrong password is then refused,
            ' and the right one shows the operator's name.
            waiter.Click("btnOrder", New Dictionary(Of String, String) From {{waiter.QttyList(3), "1"}})
            Assert.Contains("alert('" & Site.Bg("msgValidPass") & "')", waiter.Html)
            waiter.Click("btnLogin", New Dictionary(Of String, String) From {{"tbPassword", "4321"}})
            Assert.Contains("alert('" & Site.Bg("msgInvalidPass") & "')", waiter.Html)
            waiter.Click("btnLogin", New Dictionary(Of String, String) From {{"tbPassword", "1234"}})
            Assert.Contains("<span id=""lblOperatorName"">Waiter</span>", waiter.Html)

            ' Posting __EVENTTARGET as cmbRegions mimics the list's auto-postback and changes the
            ' region without a button. An order in region 201-300 is then refused with the
            ' send-problem alert.
            waiter.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "cmbRegions"}, {"cmbRegions", "201-300"}})
            waiter.Click("btnOrder", New Dictionary(Of String, String) From {{waiter.QttyList(3), "2"}})
            Assert.Contains("alert('" & Site.Bg("msgProblemSend") & "')", waiter.Html)

            waiter.Post(New Dictionary(Of String, String) From {{"__EVENTTARGET", "cmbRegions"}, {"cmbRegions", "101-200"}})
            Assert.Contains("<option value=""101"">Table 101</option>", waiter.Html)
            ' Region 101-200 offers Table 101. Ordering two of good 3 for it stores one row and
            ' lists the order with the table's name.
            waiter.Click("btnOrder", New Dictionary(Of String, String) From {{"cmbTable", "101"}, {waiter.QttyList(3), "2"}})
            Assert.Contains("alert('" & Site.Bg("msgOrederSendShort") & "')", waiter.Html)
            Dim rows As DataTable = db.ExecuteDataset("SELECT GoodID, PartnerID, OperatorID, Qtty FROM Operations WHERE OperType = 33 AND ObjectID = ?", 101).Tables(0)
            Assert.Equal(New Object() {3, 1, 1, 2.0}, rows.Rows.Cast(Of DataRow).Single().ItemArray)
            Assert.Contains("<td>Espresso</td><td>2</td><td>1,80</td><td>Table 101</td>", waiter.Html)
        Finally
            SetServiceMode("0")
        End Try
    End Sub
End Class
