Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports System.Configuration
Imports System.Data
Imports Telbebex.Data

''' <summary>
''' Serves the ordering page for one group of goods at a time. Page_Load rebuilds the goods rows and
''' the group menu on every request, so the posted quantities can be read back. The click handlers
''' then change the order held in the session. Page_PreRender draws the current order from that
''' session data after every handler has run.
''' </summary>
Public Class _Default
    Inherits PageBase

    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents lblVipClientName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents shortcutMenu As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents left_add_top As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents center_add As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents left_add_bottom As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents bannersArea1 As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents lblGroup As Global.System.Web.UI.WebControls.Label
    Protected WithEvents listItems As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents btnAdd As Global.System.Web.UI.HtmlControls.HtmlInputImage
    Protected WithEvents tbCode As Global.System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents tbCodeValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents tbCodeValidatorSummary As Global.System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents btnVIP As Global.System.Web.UI.HtmlControls.HtmlInputImage
    Protected WithEvents myCurrentOrder As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents btnDel As Global.System.Web.UI.HtmlControls.HtmlInputImage
    Protected WithEvents btnOrder As Global.System.Web.UI.HtmlControls.HtmlInputImage
    Protected WithEvents myOrder As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents right_Payment_bottomLeft As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents btnPayment As Global.System.Web.UI.HtmlControls.HtmlInputImage
    Protected WithEvents right_Payment_bottomRight As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents myOrderTabBorder As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents bannersArea2 As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents hidGroupID As Global.System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents Literal As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Passed to Common.LoadDatabase in Page_Load and then used by every database call on the page.
    ''' </summary>
    Private m_dbApplication As Database
    ''' <summary>
    ''' Keyed by good ID with OrderData values. It is the same Hashtable object held in
    ''' Session("orders") whenever one exists, so changes made here are also seen in the session.
    ''' </summary>
    Private m_orders As Hashtable
    ''' <summary>
    ''' Price column name handed to GetGoodsList, GetAllGoods and GetMyOrder. It keeps this default
    ''' unless Page_Load finds a code that is not Invalid, and then takes the partner's PriceColumn.
    ''' </summary>
    Private m_priceColumn As String = "PriceOut2"
    Private m_discount As Double = 0
    ''' <summary>
    ''' Filled from the partner details in Page_Load and shown in lblVipClientName; it stays empty
    ''' when no usable code was posted.
    ''' </summary>
    Private m_partnerName As String = ""

    ''' <summary>
    ''' Returns the quantity choices 0 to MaxQtty inclusive, so a MaxQtty of 5 gives six entries; 0
    ''' means the good is not ordered.
    ''' </summary>
    Private Function InitCombo() As ArrayList
        Dim aList As New ArrayList
        Dim maxValue As Int16 = ConfigurationManager.AppSettings("MaxQtty")
        For i As Integer = 0 To maxValue
            aList.Add(i)
        Next
        Return aList
    End Function

    ''' <summary>
    ''' Adds one row per good of the group to listItems. Each row holds a hidden ID in cell 0, the
    ''' name in cell 1, the price text in cell 2 and a quantity list in cell 3. The suffix i counts
    ''' only the rows added here, and btnAdd_ServerClick reads the name and price from
    ''' listItems.Rows(i). The suffix and the row index must therefore stay equal.
    ''' </summary>
    Private Sub LoadGoods(ByVal groupID As String)
        Dim trVI As HtmlTableRow
        Dim tcVI As HtmlTableCell
        Dim ddlQuantity As DropDownList
        Dim i As Integer = 0
        Dim myCommon As New Common
        Dim editEnabled As Boolean = False
        Dim goodsDS As DataSet = myCommon.GetGoodsList(m_dbApplication, groupID, m_priceColumn)
        Dim price As Double
        If goodsDS.Tables(0).Rows.Count > 0 Then
            For Each dr As DataRow In goodsDS.Tables(0).Rows
                trVI = New HtmlTableRow
                ' Even rows get row_item1 and odd rows get row_item2, so the first good row is
                ' row_item1.
                If (i Mod 2 = 0) Then
                    trVI.Attributes.Add("class", "row_item1")
                Else
                    trVI.Attributes.Add("class", "row_item2")
                End If
                tcVI = New HtmlTableCell
                Dim hidKey As New HiddenField
                hidKey.Value = dr("ID")
                hidKey.ID = "hid_" & groupID & "_" & i
                tcVI.Controls.Add(hidKey)
                trVI.Cells.Add(tcVI)

                tcVI = New HtmlTableCell
                tcVI.InnerText = dr("Name")
                tcVI.Align = "left"
                trVI.Cells.Add(tcVI)

                tcVI = New HtmlTableCell
                ' The price is read by position, from the third column of the GetGoodsList result.
                price = dr(2)
                ' btnAdd_ServerClick parses this text back, so a stored price is the value rounded
                ' to two decimals; 3.456 is shown and later stored as 3.46.
                tcVI.InnerText = Format(price, "0.00")
                tcVI.Align = "right"
                tcVI.Attributes.Add("class", "listItemsPrice")
                trVI.Cells.Add(tcVI)

                tcVI = New HtmlTableCell
                tcVI.Align = "right"
                tcVI.Width = "50px"
                ddlQuantity = New DropDownList
                ddlQuantity.ID = "cmbQtty_" & groupID & "_" & i
                ddlQuantity.DataSource = InitCombo()
                ddlQuantity.DataBind()

                ' Only the links built in LoadMyCurrentOrder pass EditMode=1, which the VB
                ' string-to-Boolean conversion reads as True. Without EditMode every list starts
                ' at 0.
                If (Not Request("EditMode") Is Nothing) Then editEnabled = Request("EditMode")
                If Not m_orders Is Nothing Then

                    If m_orders.Contains(dr("ID")) And editEnabled Then
                        ' A quantity of 2.0 converts to the text "2", which matches the item bound
                        ' from InitCombo.
                        ddlQuantity.SelectedValue = CType(m_orders.Item(dr("ID")), OrderData).Qtty
                    Else
                        ddlQuantity.SelectedIndex = 0
                    End If
                Else
                    ddlQuantity.SelectedIndex = 0
                End If
                ddlQuantity.Width = 40
                tcVI.Controls.Add(ddlQuantity)
                trVI.Cells.Add(tcVI)

                i += 1
                listItems.Rows.Add(trVI)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Draws the session order into myCurrentOrder. It adds a heading row and, for each entry, an
    ''' item row plus a separator row, then a total row. Entries appear in Hashtable enumeration
    ''' order, not in the order they were added. The total is the sum of Price times Qtty; for
    ''' example, 2 × 3.50 plus 1 × 1.20 gives 8.20.
    ''' </summary>
    Private Sub LoadMyCurrentOrder()
        Dim trVI As HtmlTableRow
        Dim tcVI As HtmlTableCell
        Dim chkItem As CheckBox
        Dim totalPrice As Double = 0
        Dim ordData As OrderData
        If Not m_orders Is Nothing AndAlso m_orders.Count > 0 Then
            trVI = New HtmlTableRow
            tcVI = New HtmlTableCell
            ' Spans the checkbox and name columns, so the quantity and price headings sit over
            ' their columns.
            tcVI.ColSpan = 2
            trVI.Cells.Add(tcVI)

            tcVI = New HtmlTableCell
            tcVI.InnerText = Resources.Resource.strQtty
            tcVI.Align = "right"
            trVI.Cells.Add(tcVI)

            tcVI = New HtmlTableCell
            tcVI.InnerText = Resources.Resource.strPrice
            tcVI.Align = "right"
            trVI.Cells.Add(tcVI)
            myCurrentOrder.Rows.Add(trVI)

            Dim ordersEnum As IDictionaryEnumerator = m_orders.GetEnumerator
            While ordersEnum.MoveNext
                Dim de As DictionaryEntry = ordersEnum.Current
                trVI = New HtmlTableRow
                ordData = CType(de.Value, OrderData)

                tcVI = New HtmlTableCell
                chkItem = New CheckBox
                ' A checked box posts "on" under this name. These boxes are created only in
                ' Page_PreRender, so they do not exist while click handlers run, and
                ' btnDel_ServerClick reads Request.Params instead of the control.
                chkItem.ID = "chkItem_" & ordData.GoodID
                tcVI.Controls.Add(chkItem)

                tcVI.Align = "left"
                trVI.Cells.Add(tcVI)

                tcVI = New HtmlTableCell
                ' The link reopens the good's own group with EditMode=1, so LoadGoods preselects
                ' the quantity already ordered.
                tcVI.InnerHtml = "<a href='Default.aspx?gid=" & ordData.GoodGroupID & "&EditMode=1'>" & Server.HtmlEncode(ordData.Name) _
                                 & "</a>"
                tcVI.Align = "left"
                trVI.Cells.Add(tcVI)

                tcVI = New HtmlTableCell
                tcVI.InnerText = ordData.Qtty
                tcVI.Align = "right"
                trVI.Cells.Add(tcVI)

                tcVI = New HtmlTableCell
                tcVI.InnerText = Format(ordData.Price, "0.00")
                tcVI.Align = "right"
                trVI.Cells.Add(tcVI)
                trVI.Attributes.Add("class", "txtOrdersArea")
                myCurrentOrder.Rows.Add(trVI)

                ' Accumulates Price times Qtty for the total row.
                totalPrice += ordData.Price * ordData.Qtty
                trVI = New HtmlTableRow
                tcVI = New HtmlTableCell
                tcVI.ColSpan = 4
                trVI.Cells.Add(tcVI)
                tcVI.Attributes.Add("class", "ordersSeparator")
                myCurrentOrder.Rows.Add(trVI)
            End While

            trVI = New HtmlTableRow
            tcVI = New HtmlTableCell
            tcVI.InnerText = Resources.Resource.strTotal & " " & Format(totalPrice, "0.00") & " " & Resources.Resource.strCurrency
            tcVI.Align = "center"
            tcVI.ColSpan = 4
            trVI.Cells.Add(tcVI)
            myCurrentOrder.Rows.Add(trVI)
        Else
            trVI = New HtmlTableRow
            tcVI = New HtmlTableCell
            tcVI.InnerText = Resources.Resource.msgNoAddProducts
            tcVI.Attributes.Add("class", "txtOrdersArea")
            tcVI.ColSpan = 4
            tcVI.Align = "center"
            trVI.Cells.Add(tcVI)
            myCurrentOrder.Rows.Add(trVI)
            ' With nothing ordered, sending and deleting are both disabled.
            btnOrder.Disabled = True
            btnDel.Disabled = True
        End If
    End Sub

    ''' <summary>
    ''' Shows an alert by writing a script block into Literal; the message text is placed directly
    ''' inside the JavaScript string literal.
    ''' </summary>
    Private Sub MessageBox(ByVal message As String)
        Literal.Visible = True
        Literal.Text = "<script>alert('" & message & "'); </script>"
    End Sub

    ''' <summary>
    ''' Runs on every request, postbacks included, before the click handlers. Steps in order: load
    ''' the database, load the session order, choose the price column from the code, find the group,
    ''' build the group menu, then rebuild the goods rows with the same control IDs.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles MyBase.Load
        Dim groupDS, goodsDS As DataSet
        Dim groupID As Integer
        Dim myCommon As New Common
        Common.LoadDatabase(m_dbApplication)
        ' A new Hashtable is not stored in the session here; btnAdd_ServerClick and
        ' btnDel_ServerClick write it back.
        If Not Me.Session("orders") Is Nothing Then
            m_orders = CType(Session.Item("orders"), Hashtable)
        Else
            m_orders = New Hashtable
        End If

        If Not Me.IsPostBack Then
            ' The session code fills the box only on first load; on postback the posted value is
            ' used.
            If Not String.IsNullOrEmpty(Me.Session("orderCode")) Then tbCode.Value = Me.Session("orderCode")
        End If

        Dim oCode As Integer = 0
        ' A non-numeric or empty code leaves oCode at 0, so the default price column and an empty
        ' partner name remain.
        Int32.TryParse(tbCode.Value, oCode)
        Dim partner As TPartner
        Dim status As Common.ResultStatus
        If oCode > 0 Then
            Common.CheckCode(oCode, status)
            ' Any status other than Invalid, Expired and Pending included, switches the page to
            ' the partner's prices.
            If status <> Common.ResultStatus.Invalid Then
                partner = myCommon.GetPartnerDetails(m_dbApplication, Common.GetReservation(oCode, True).PartnerID)
                m_priceColumn = partner.PriceColumn
                m_discount = partner.Discount
                m_partnerName = partner.Name
                lblVipClientName.Text = m_partnerName
            End If
        End If

        groupDS = myCommon.GetGoodGroups(m_dbApplication, 0)

        If Not Me.Request.QueryString("gid") Is Nothing Then
            ' A non-numeric gid leaves groupID at 0.
            Int32.TryParse(Me.Request.QueryString("gid"), groupID)
            hidGroupID.Value = groupID
        Else
            If String.IsNullOrEmpty(ConfigurationManager.AppSettings("DefaultGroupID")) Then
                ' Without a DefaultGroupID setting, the first group row returned by GetGoodGroups
                ' is used.
                groupID = groupDS.Tables(0).Rows(0)("ID")
            Else
                groupID = ConfigurationManager.AppSettings("DefaultGroupID")
            End If
            hidGroupID.Value = groupID
        End If

        ' All goods are loaded only to test which groups have any goods, through the row filter
        ' below.
        goodsDS = myCommon.GetAllGoods(m_dbApplication, m_priceColumn)

        ' The menu is built only when there is more than one group; with a single group,
        ' shortcutMenu and lblGroup are left as they are.
        If groupDS.Tables(0).Rows.Count > 1 Then
            'group tabs
            Dim trVI As HtmlTableRow
            Dim tcVI As HtmlTableCell
            trVI = New HtmlTableRow
            tcVI = New HtmlTableCell
            tcVI.InnerHtml = "<a class='menuLink' href='../Mobile/Default.aspx'>" & Resources.Resource.msgMenuMobileDevice & "</a>"
            tcVI.Attributes.Add("class", "menu_top")

            trVI.Cells.Add(tcVI)
            shortcutMenu.Rows.Add(trVI)

            For Each dr As DataRow In groupDS.Tables(0).Rows
                ' Groups with no goods get no menu row.
                goodsDS.Tables(0).DefaultView.RowFilter = " GroupID = " & dr("ID")
                If goodsDS.Tables(0).DefaultView.Count = 0 Then Continue For
                trVI = New HtmlTableRow
                tcVI = New HtmlTableCell
                tcVI.Attributes.Add("class", "menu_center")
                trVI.Align = "left"
                Dim linkVI As New LinkButton
                ' Posts back to the chosen group. CausesValidation is False so the required-code
                ' validator does not block switching groups.
                linkVI.PostBackUrl = "Default.aspx?gid=" & dr("ID")
                ' The parent path from GetParents is prefixed to the encoded group name.
                linkVI.Text = myCommon.GetParents(m_dbApplication, dr("Code"))

                linkVI.Text &= Server.HtmlEncode(CStr(dr("Name")))
                linkVI.CausesValidation = False
                If (groupID = CInt(dr("ID"))) Then
                    linkVI.CssClass = "menuLinkActive"
                Else
                    linkVI.CssClass = "menuLink"
                End If
                tcVI.Controls.Add(linkVI)
                trVI.Cells.Add(tcVI)
                shortcutMenu.Rows.Add(trVI)
            Next
            ' The last row gets the bottom style; if every group was skipped, that is the mobile
            ' link row.
            shortcutMenu.Rows(shortcutMenu.Rows.Count - 1).Cells(0).Attributes.Add("class", "menu_bottom")
            ' Filters the groups down to the current one to show its name.
            groupDS.Tables(0).DefaultView.RowFilter = " ID = " & groupID
            If groupDS.Tables(0).DefaultView.Count > 0 Then lblGroup.Text = Server.HtmlEncode(CStr(groupDS.Tables(0).DefaultView.Item(0).Item("Name")))
        End If

        LoadGoods(groupID)
    End Sub

    ''' <summary>
    ''' Adds the chosen quantities of the shown group to the session order, but only when CheckCode
    ''' returns True. hidGroupID was set in Page_Load of this same request, so the control IDs
    ''' rebuilt by LoadGoods match the ones looked up here.
    ''' </summary>
    Protected Sub btnAdd_ServerClick(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles btnAdd.ServerClick
        Dim groupid As Integer = CType(hidGroupID.Value, Integer)
        Dim qttyControl As Object
        Dim ddl As WebControls.DropDownList
        ' oneOrder is filled field by field without New, so OrderData is used as a value type;
        ' each Hashtable entry keeps its own boxed copy while the variable is reused.
        Dim oneOrder As OrderData
        Dim oCode As Integer = 0
        Int32.TryParse(tbCode.Value, oCode)
        Dim status As Common.ResultStatus
        If Common.CheckCode(oCode, status) Then
            For i As Integer = 0 To listItems.Rows.Count - 1

                qttyControl = listItems.Rows(i).FindControl("cmbQtty_" & groupid & "_" & i)
                If Not qttyControl Is Nothing Then
                    ddl = CType(qttyControl, WebControls.DropDownList)
                Else
                    Continue For
                End If
                ' A quantity of 0 leaves an existing entry unchanged; entries are removed only
                ' through btnDel_ServerClick.
                If CType(ddl.SelectedValue, Double) > 0 Then
                    oneOrder.GoodID = CType(CType(listItems.Rows(i).FindControl("hid_" & groupid & "_" & i), _
                                                  HiddenField).Value, Integer)
                    oneOrder.Name = listItems.Rows(i).Cells(1).InnerText
                    oneOrder.Price = CType(listItems.Rows(i).Cells(2).InnerText, Double)
                    oneOrder.Qtty = CType(ddl.SelectedValue, Double)
                    oneOrder.GoodGroupID = CType(hidGroupID.Value, Integer)
                    ' An entry for the same good is replaced, not summed: 2 already ordered plus a
                    ' new choice of 3 stores 3.
                    If (m_orders.Contains(oneOrder.GoodID)) Then
                        m_orders(oneOrder.GoodID) = oneOrder
                    Else
                        m_orders.Add(oneOrder.GoodID, oneOrder)
                    End If
                End If
            Next
            Me.Session.Item("orders") = m_orders
            ' Saving the code lets Page_Load refill tbCode on later first loads.
            Me.Session.Item("orderCode") = oCode
        Else
            Select Case status
                Case Common.ResultStatus.Expired
                    MessageBox(Resources.Resource.msgCodeExpired)
                Case Common.ResultStatus.Pending
                    MessageBox(Resources.Resource.msgPlsWait)
                Case Else
                    MessageBox(Resources.Resource.msgInvalidCode)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Requests the bill only while Session("RequestTheBill") is not True; a missing value converts
    ''' to False. btnOrder_ServerClick sets the flag back to False.
    ''' </summary>
    Protected Sub btnPayment_ServerClick(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles btnPayment.ServerClick
        Dim myCommon As New Common
        If Not CBool(Me.Session("RequestTheBill")) Then
            If myCommon.AddBillRequest(m_dbApplication, Me.Session) Then
                MessageBox(Resources.Resource.msgReqBar)
            Else
                MessageBox(Resources.Resource.msgPrbPay)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Removes the goods whose checkboxes were posted as "on". Keys are collected first and removed
    ''' afterwards, because changing a Hashtable while enumerating it makes MoveNext throw.
    ''' </summary>
    Protected Sub btnDel_ServerClick(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles btnDel.ServerClick
        Dim ValuesToDelete As New ArrayList()
        Dim de As DictionaryEntry
        Dim i As Integer

        Dim itemsEnum As IDictionaryEnumerator = m_orders.GetEnumerator
        While itemsEnum.MoveNext
            de = itemsEnum.Current
            ' The Integer key converts to text, giving the same name as the checkbox ID built from
            ' GoodID.
            If Me.Request.Params.Get("chkItem_" & de.Key) = "on" Then
                ValuesToDelete.Add(de.Key)
            End If
        End While
        For i = 0 To ValuesToDelete.Count - 1
            m_orders.Remove(ValuesToDelete(i))
        Next
        Me.Session("orders") = m_orders
    End Sub

    Protected Sub btnOrder_ServerClick(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles btnOrder.ServerClick
        ' Reads the reservation for the session code. If its Pending time is still in the future,
        ' the order is refused; otherwise the reservation is read again with False before sending.
        Dim res As Common.reservationEntry = Common.GetReservation(Me.Session("orderCode"), True)
        Dim myCommon As New Common
        If res.Pending > DateTime.Now Then
            MessageBox(Resources.Resource.msgPlsWait)
            Exit Sub
        Else
            res = Common.GetReservation(Me.Session("orderCode"), False)
        End If
        If myCommon.AddLightOrder(m_dbApplication, m_orders, res) Then
            Me.Session("RequestTheBill") = False
            ' m_orders is the object held in Session("orders"), so clearing it also empties the
            ' session order.
            m_orders.Clear()
            MessageBox(Resources.Resource.msgOrederSend)
        Else
            MessageBox(Resources.Resource.msgProblemSend)
        End If
    End Sub

    ''' <summary>
    ''' Stores the entered code in the session unless CheckCode reports Invalid. The label uses
    ''' m_partnerName, which Page_Load already computed from the same posted code.
    ''' </summary>
    Protected Sub btnVIP_ServerClick(ByVal sender As Object, ByVal e As System.Web.UI.ImageClickEventArgs) _
            Handles btnVIP.ServerClick
        Dim orderCode As Integer
        Int32.TryParse(tbCode.Value, orderCode)

        Dim status As Common.ResultStatus
        Common.CheckCode(orderCode, status)

        If status <> Common.ResultStatus.Invalid Then
            Me.Session("orderCode") = orderCode
        Else
            MessageBox(Resources.Resource.msgOrderCode)
        End If
        lblVipClientName.Text = m_partnerName
    End Sub

    ''' <summary>
    ''' Runs after the click handlers, so the order table and buttons reflect this post's add,
    ''' delete or send. The culture name from Cache selects the image folder for every button.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
        Dim language As String
        Dim myCommon As New Common
        language = TryCast(Cache("Culture"), String)

        LoadMyCurrentOrder()
        ' Payment stays disabled once a bill is requested, and also when GetMyOrder returns 0.
        btnPayment.Disabled = Me.Session("RequestTheBill")
        If myCommon.GetMyOrder(m_dbApplication, myOrderTabBorder, myOrder, tbCode.Value, m_priceColumn, False) = 0 Then _
            btnPayment.Disabled = True

        btnAdd.Src = "../images/" & language & "/middle_bottomAdd.jpg"
        btnDel.Src = "../images/" & language & "/right_Order_bottomDeL.jpg"
        btnOrder.Src = "../images/" & language & "/right_Order_bottomOrder.jpg"
        btnPayment.Src = "../images/" & language & "/right_Payment_bottomPayment.jpg"
        btnVIP.Src = "../images/" & language & "/right_VIPright.jpg"

        ' The base PreRender runs last, after this page's controls are set.
        MyBase.Page_PreRender(sender, e)
    End Sub
End Class
