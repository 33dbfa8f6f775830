' Shows the order kept in the session's "orders" hashtable for confirmation, then sends it.
' Page_Load adds one row per entry with name, unit price and quantity, sums price times quantity
' into a total row, and hides the send button when that total is zero. Send refuses while the
' reservation for the session's order code is still pending. Otherwise it passes the orders to
' AddLightOrder and, on success, empties them and moves to the sent page.
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

Partial Public Class Confirm
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState
    ''' <summary>
    ''' Loaded in Page_Load, which runs before the click handlers, so submit_ServerClick can use it.
    ''' </summary>
    Private m_database As Telbebex.Data.Database

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Call Common.LoadDatabase(m_database)

        Dim orderTable As Hashtable = New Hashtable
        Dim total As Double = 0
        ' Without a session order the loop adds no rows, the total stays 0 and sending is hidden.
        If (Session("orders") IsNot Nothing) Then
            orderTable = Session("orders")
        End If

        Dim pair As DictionaryEntry
        For Each pair In orderTable

            Dim row As New HtmlTableRow
            Dim td As New HtmlTableCell
            Dim item As OrderData = DirectCast(pair.Value, OrderData)

            'name
            td.InnerText = item.Name
            row.Cells.Add(td)

            'price
            td = New HtmlTableCell
            td.InnerText = Format(item.Price, "0.00")
            td.Align = "right"
            row.Cells.Add(td)

            ' Only the total uses the quantity, while the price cell shows the unit price: price
            ' 2.50 with quantity 3 adds 7.50.
            total += item.Price * item.Qtty

            'quantity
            td = New HtmlTableCell
            td.InnerText = item.Qtty
            td.Align = "right"
            row.Cells.Add(td)

            'add row
            preview.Rows.Add(row)
        Next pair

        Dim rowTotal As New TableRow
        Dim cell As New TableCell
        cell.Text = Resources.Resource.strTotal & " " & Format(total, "0.00") & " " & Resources.Resource.strCurrency
        rowTotal.Controls.Add(cell)
        tblTotal.Controls.Add(rowTotal)
        If (total = 0.0) Then
            submit.Visible = False
        End If
    End Sub

    Protected Sub submitBack_ServerClick(ByVal sender As Object, ByVal e As EventArgs) Handles submitBack.ServerClick
        Server.Transfer("~/Mobile/Default.aspx")
    End Sub

    ' send button was pressed
    Protected Sub submit_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles submit.ServerClick
        Dim res As Common.reservationEntry = Common.GetReservation(Session("orderCode"), True)
        Dim orderTable As Hashtable = Session("orders")
        Dim commonInstance As New Common
        ' A Pending time still in the future means the previous send is not finished, so the user
        ' is asked to wait and nothing is stored.
        If (res.Pending > Date.Now) Then
            lblAlert.Visible = True
            lblAlert.Text = Resources.Resource.msgPlsWait
            Exit Sub
        End If

        ' The reservation is fetched again, now with False, before it goes to AddLightOrder.
        res = Common.GetReservation(Session("orderCode"), False)
        If (commonInstance.AddLightOrder(m_database, orderTable, res)) Then
            Session("RequestTheBill") = False
            ' The hashtable is the object held in the session, so clearing it empties the stored
            ' order too.
            orderTable.Clear()
            Server.Transfer("~/Mobile/Sent.aspx")
        Else
            lblAlert.Visible = True
            lblAlert.Text = Resources.Resource.msgProblemSend
        End If
    End Sub

#Region " Web Form Designer Generated Code "

    Protected WithEvents lblAlert As System.Web.UI.WebControls.Label
    Protected WithEvents lblGood As System.Web.UI.WebControls.Label
    Protected WithEvents lblPrice As System.Web.UI.WebControls.Label
    Protected WithEvents lblQuantity As System.Web.UI.WebControls.Label
    Protected WithEvents preview As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents tblTotal As System.Web.UI.WebControls.Table
    Protected WithEvents submit As System.Web.UI.HtmlControls.HtmlInputSubmit
    Protected WithEvents submitBack As System.Web.UI.HtmlControls.HtmlInputSubmit
    Protected WithEvents form1 As System.Web.UI.HtmlControls.HtmlForm

#End Region

End Class
