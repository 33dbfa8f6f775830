' Builds a mobile ordering menu and turns the user's choices into an order. On every request
' Page_Load picks a price column from the entered reservation code, then rebuilds a table: a
' column header row, and for each goods group a group header row followed by one row per product.
' Each product row holds a hidden ID and a quantity dropdown, both named by a shared counter. The
' order handler reads those controls back by row index, stores the chosen items in session and
' transfers to the confirmation page, so the rows must be rebuilt with identical numbering on
' every postback.
Imports System.Data
Imports System.Configuration
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports Telbebex.Data

Partial Class _Default
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Loaded by Common.LoadDatabase at the start of every Page_Load, before any handler or
    ''' PreRender uses it.
    ''' </summary>
    Private m_dbApplication As Database
    ''' <summary>
    ''' Suffix for control IDs and the colour parity. Starting at 1 and being advanced before each
    ''' group header keeps every product row's suffix equal to its row index in menu.
    ''' </summary>
    Private m_counter As Integer=1
    Private m_orders As Hashtable
    ''' <summary>
    ''' Column used when no usable code is entered; a valid code replaces it with the partner's
    ''' column.
    ''' </summary>
    Private m_priceColumn As String="PriceOut2"
    Private m_discount As Double=0
    Private m_dsGoods As DataSet

    ''' <summary>
    ''' Returns the quantities 0 through MaxQtty inclusive, so MaxQtty 5 gives six choices with 0
    ''' meaning not ordered.
    ''' </summary>
    Private Function InitCombo() As ArrayList
        Dim lst As New ArrayList()

        For i As Integer=0 To CType(ConfigurationManager.AppSettings("MaxQtty"),Short)
            lst.Add(i)
        Next

        Return lst

    End Function

    ''' <summary>
    ''' Adds the group header and then the goods currently passing the view's RowFilter; does
    ''' nothing when the filter leaves no rows.
    ''' </summary>
    Private Sub LoadGoods(ByVal headerRow As HtmlTableRow)
        Dim cmb As DropDownList
        Dim hid As HiddenField
        Dim price As Double
        Dim drv As DataRowView

        If (m_dsGoods.Tables(0).DefaultView.Count>0) Then
            ' Counts the header row so the next product suffix matches its row index. Example:
            ' header row at 0, counter 1 becomes 2, the group header lands at index 1 and its
            ' first product at index 2 with suffix 2.
            m_counter+=1

            menu.Rows.Add(headerRow)

            For Each drv In m_dsGoods.Tables(0).DefaultView
                Dim prodRow As New HtmlTableRow()

                ' Parity of the suffix alternates the row colours.
                If (m_counter Mod 2=0) Then
                    prodRow.Style.Add("background-color", "#D6DEE7")
                Else
                    prodRow.Style.Add("background-color", "#BDCCDF")
                End If
                Dim cell As New HtmlTableCell()

                hid=New HiddenField()
                hid.Value=CType(drv.Item("ID"), String)
                hid.ID="hid_" & CStr(m_counter)
                cell.Controls.Add(hid)
                prodRow.Cells.Add(cell)

                cell=New HtmlTableCell()
                cell.InnerText=CType(drv.Item("Name"), String)
                prodRow.Cells.Add(cell)

                cell=New HtmlTableCell()
                price=CDbl(drv.Item(m_priceColumn))
                ' This formatted text is later parsed back as the order price, so the order keeps
                ' the two-decimal value.
                cell.InnerText=Format(price, "0.00")
                cell.Align="right"
                prodRow.Cells.Add(cell)

                cell=New HtmlTableCell()
                cmb=New DropDownList()
                cmb.ID="cmbQtty_" & CStr(m_counter)
                cmb.DataSource=InitCombo()
                cmb.DataBind()

                ' Preselects the quantity already in the session order, keyed by product ID.
                If (Not m_orders Is Nothing) Then
                    If (m_orders.Contains(drv.Item("ID"))) Then
                        Dim ordered As OrderData=CType(m_orders.Item(drv.Item("ID")), OrderData)

                        cmb.SelectedValue = ordered.Qtty
                    End If
                End If

                cell.Controls.Add(cmb)

                cell.Align="right"

                prodRow.Cells.Add(cell)
                m_counter+=1

                menu.Rows.Add(prodRow)
            Next
        End If
    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim code As Integer=0
        Dim co As New Common()
        Dim dsMainGroups As DataSet

        Common.LoadDatabase(m_dbApplication)

        If (Not IsPostBack) Then
            ' Restores the code only on the first request; on postback the posted field value is
            ' kept.
            If (Not String.IsNullOrEmpty(CType(Session("orderCode"), String))) Then
                tbCode.Value=CType(Session("orderCode"), String)
            End If
        End If

        ' A non-numeric or empty code leaves code at 0, keeping the default price column and no
        ' discount.
        Integer.TryParse(tbCode.Value, code)
        ' An Expired or Pending code still switches prices, since only Invalid is excluded below.
        If (code>0) Then
            Dim cs As Common.ResultStatus
            Dim res As Common.reservationEntry

            Common.CheckCode(code, cs)

            If (cs<>Common.ResultStatus.Invalid) Then
                res=Common.GetReservation(code, True)
                Dim partner As TPartner=co.GetPartnerDetails(m_dbApplication, res.PartnerID)

                m_priceColumn=partner.PriceColumn
                m_discount=partner.Discount
            End If
        End If


        ' Kept so LoadGoods can preselect quantities from an earlier order.
        If (Not Session("orders") Is Nothing) Then
            m_orders=CType(Session("orders"), Hashtable)
        End If

        dsMainGroups=co.GetGoodGroups(m_dbApplication, 0)

        Dim row As HtmlTableRow
        Dim cell As HtmlTableCell

        row=New HtmlTableRow()
        cell=New HtmlTableCell()
        cell.ColSpan=2
        row.Cells.Add(cell)

        cell=New HtmlTableCell()
        cell.Align="right"
        cell.VAlign="top"
        cell.InnerHtml="<b>" & [Resources].Resource.strPrice & "</b>"
        row.Cells.Add(cell)

        cell=New HtmlTableCell()
        cell.Align="right"
        cell.VAlign="top"
        cell.InnerHtml="<b>" & [Resources].Resource.strQtty & "</b>"
        row.Cells.Add(cell)
        menu.Rows.Add(row)


        ' All goods are loaded once; each group then only changes the view's RowFilter.
        m_dsGoods=co.GetAllGoods(m_dbApplication, m_priceColumn)

        For Each mainGroupRow As DataRow In dsMainGroups.Tables(0).Rows

            m_dsGoods.Tables(0).DefaultView.RowFilter=" GroupID = " & mainGroupRow.Item("ID")
            ' Groups with no goods add no row and do not advance the counter.
            If (m_dsGoods.Tables(0).DefaultView.Count=0) Then
                Continue For
            End If
            row=New HtmlTableRow()
            cell=New HtmlTableCell()

            ' Group label is the GetParents text for the group's Code followed by its name.
            cell.InnerText=co.GetParents(m_dbApplication, CType(mainGroupRow.Item("Code"), String))
            cell.InnerText &= mainGroupRow.Item("Name")

            cell.Attributes.Add("id", CType(mainGroupRow.Item("ID"), String))
            cell.ColSpan=4

            row.Cells.Add(cell)
            row.Attributes.Add("style", "background-color:#9EB3CC; font-size:18px;")

            LoadGoods(row)
        Next
    End Sub

    Protected Sub btnOrder_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOrder.ServerClick
        Dim co As New Common()
        Dim item As OrderData
        Dim orders As New Hashtable()
        Dim code As Integer
        Dim cmbQtty As DropDownList
        Dim qttyControl As Object

        ' An unparseable code stays 0 and is passed to CheckCode like any other value.
        Integer.TryParse(tbCode.Value, code)

        Dim status As Common.ResultStatus
        If (Common.CheckCode(code, status)) Then
            If (Not Session("orders") Is Nothing) Then
                CType(Session("orders"), Hashtable).Clear()
            End If

            ' Works because each product row's dropdown suffix equals its row index; header rows
            ' have no dropdown and are skipped.
            For i As Integer=0 To menu.Rows.Count-1
                qttyControl=menu.Rows(i).FindControl("cmbQtty_" & CStr(i))
                If Not qttyControl Is Nothing Then
                    cmbQtty=CType(qttyControl, DropDownList)
                Else
                    Continue For
                End If

                If (CDbl(cmbQtty.SelectedValue)>0) Then
                    item.GoodID=CType(CType(menu.Rows(i).FindControl("hid_" & CStr(i)), HiddenField).Value, Integer)
                    item.Name=menu.Rows(i).Cells(1).InnerText
                    ' Parses the displayed price in the current culture rather than rereading the
                    ' data.
                    item.Price=CDbl(menu.Rows(i).Cells(2).InnerText)
                    item.Qtty=CType(cmbQtty.SelectedValue, Double)
                    ' Hashtable.Add throws if the same GoodID appears on two rows.
                    orders.Add(item.GoodID, item)
                End If
            Next

            ' Replaces the session order as a whole, so quantities set back to 0 drop out.
            Session("orders")=orders
            Session("orderCode")=code

            ' Server.Transfer ends this request, so the GetMyOrder call below runs only when the
            ' code check fails.
            Server.Transfer("~/Mobile/Confirm.aspx")
        Else
            ' Each failure status gets its own message; any other status shows the invalid-code
            ' text.
            Select Case status
                Case Common.ResultStatus.Expired
                    lblAlert.InnerText=[Resources].Resource.msgCodeExpired
                Case Common.ResultStatus.Pending
                    lblAlert.InnerText=[Resources].Resource.msgPlsWait
                Case Else
                    lblAlert.InnerText=[Resources].Resource.msgInvalidCode
            End Select
            lblAlert.Visible=True
        End If

        co.GetMyOrder(m_dbApplication, myOrderTabBorder, myOrder, tbCode.Value, m_priceColumn, False)
    End Sub

    Protected Sub btnPayment_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPayment.ServerClick
        Dim co As New Common()

        ' A missing session flag converts to False, so the first request is allowed.
        If (Not CBool(Session("RequestTheBill"))) Then
            If (co.AddBillRequest(m_dbApplication, Session)) Then
                lblAlert.InnerText=[Resources].Resource.msgReqBar
                lblAlert.Visible=True
            Else
                lblAlert.InnerText=[Resources].Resource.msgPrbPay
                lblAlert.Visible=True
            End If
        End If

    End Sub

    Protected Sub btnVIP_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnVIP.ServerClick
        Dim co As New Common()
        Dim code As Integer

        Integer.TryParse(tbCode.Value, code)

        Dim status As Common.ResultStatus
        Common.CheckCode(code, status)

        ' Expired and Pending codes are still stored; only Invalid is rejected.
        If (status<>Common.ResultStatus.Invalid) Then
            Session("orderCode")=code
        Else
            lblAlert.InnerText=[Resources].Resource.msgInvalidCode
            lblAlert.Visible=True
        End If

        ' Passes CStr(code), so an unparseable entry becomes "0".
        co.GetMyOrder(m_dbApplication, myOrderTabBorder, myOrder, CStr(code), m_priceColumn, True)
    End Sub

    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        Dim co As New Common()

        ' A missing flag converts to False, leaving the button enabled.
        btnPayment.Disabled=CType(Session("RequestTheBill"), Boolean)

        ' Payment is also disabled when GetMyOrder returns 0 for the current code.
        If (co.GetMyOrder(m_dbApplication, myOrderTabBorder, myOrder, tbCode.Value, m_priceColumn, False) = 0) Then
            btnPayment.Disabled=True
        End If
    End Sub
End Class
