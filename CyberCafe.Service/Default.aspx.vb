Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls

''' <summary>
''' Lets an operator take orders for a chosen table. Page_Load shows the page only when ServiceMode
''' is 1, fills the region and table lists on first load, and rebuilds the full menu of every group
''' on each request. btnLogin_Click stores the operator in the session. The order buttons then send
''' the chosen quantities for the selected table, and Page_PreRender lists the operator's recorded
''' orders.
''' </summary>
Public Class _Default
    Inherits PageBase
    Implements System.Web.SessionState.IRequiresSessionState

    Protected WithEvents lblRegion As Global.System.Web.UI.WebControls.Label
    Protected WithEvents cmbRegions As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents cmbTable As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblPassword As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tbPassword As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents btnLogin As Global.System.Web.UI.WebControls.Button
    Protected WithEvents passwordValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lblOperatorName As Global.System.Web.UI.WebControls.Label
    Protected WithEvents shortcutMenu As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents myOrders As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents btnOrderUp As Global.System.Web.UI.HtmlControls.HtmlInputSubmit
    Protected WithEvents menu As Global.System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents btnOrder As Global.System.Web.UI.HtmlControls.HtmlInputSubmit
    Protected WithEvents Literal As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    Dim m_dbApplication As Telbebex.Data.Database
    ''' <summary>
    ''' Starts at 1 because menu row 0 is the heading row. LoadGoods keeps it equal to the index of
    ''' the next row added, so each control suffix equals its row index.
    ''' </summary>
    Dim m_counter As Integer = 1
    Dim m_orders As Hashtable
    ''' <summary>
    ''' Never reassigned on this page, so goods and GetMyOrder always use this default price column.
    ''' </summary>
    Dim m_priceColumn As String = "PriceOut2"
    Dim m_discount As Double = 0.0
    Dim m_dsGoods As DataSet
    ''' <summary>
    ''' SQL returning the tables; its rows feed cmbTable through the filter below.
    ''' </summary>
    Dim tablesSql As String = System.Configuration.ConfigurationManager.AppSettings("TablesSQL")
    ''' <summary>
    ''' A format string receiving the lower and upper bounds of the selected region as {0} and {1}.
    ''' </summary>
    Dim tablesFilter As String = System.Configuration.ConfigurationManager.AppSettings("TablesFilter")

    Protected ReadOnly Property Profile() As Global.System.Web.Profile.DefaultProfile
        Get
            Return CType(Me.Context.Profile, Global.System.Web.Profile.DefaultProfile)
        End Get
    End Property

    Protected ReadOnly Property ApplicationInstance() As Global.ASP.global_asax
        Get
            Return CType(Me.Context.ApplicationInstance, Global.ASP.global_asax)
        End Get
    End Property

    ''' <summary>
    ''' Quantity choices 0 to MaxQtty inclusive; 0 means not ordered.
    ''' </summary>
    Private Function InitCombo() As ArrayList
        Dim result As New ArrayList()
        Dim index As Integer

        Dim maxQtty As Int16 = System.Configuration.ConfigurationManager.AppSettings("MaxQtty")
        For index = 0 To maxQtty
            result.Add(index)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Adds a group header row and one row per good in the current view of m_dsGoods; an empty view
    ''' adds nothing, not even the header. Example: the heading is row 0 and the first group header
    ''' row 1, so its goods are rows 2 and 3 with suffixes 2 and 3, and the next group header is row
    ''' 4.
    ''' </summary>
    Private Sub LoadGoods(ByVal headerRow As HtmlTableRow)
        Dim cell As HtmlTableCell
        Dim goodsRow As HtmlTableRow
        Dim cmbQtty As DropDownList

        If m_dsGoods.Tables(0).DefaultView.Count <= 0 Then Return

        m_counter += 1

        menu.Rows.Add(headerRow)
        For Each drv As DataRowView In m_dsGoods.Tables(0).DefaultView
            goodsRow = New HtmlTableRow

            'row style
            If m_counter Mod 2 = 0 Then
                goodsRow.Style.Add("background-color", "#D6DEE7")
            Else
                goodsRow.Style.Add("background-color", "#BDCCDF")
            End If

            cell = New HtmlTableCell

            '*store good id
            Dim hiddenID As System.Web.UI.WebControls.HiddenField = New HiddenField()
            hiddenID.Value = drv("ID")

            hiddenID.ID = "hid_" & m_counter

            '*****
            cell.Controls.Add(hiddenID)

            goodsRow.Cells.Add(cell)

            'insert name
            cell = New HtmlTableCell
            cell.InnerText = drv("Name")
            goodsRow.Cells.Add(cell)

            'insert price
            cell = New HtmlTableCell
            ' The price is read by column name, so the column must exist in the GetAllGoods
            ' result.
            Dim price As Double = drv(m_priceColumn)
            cell.InnerText = Format(price, "0.00")
            cell.Align = "right"
            goodsRow.Cells.Add(cell)

            'insert qtty
            cell = New HtmlTableCell
            cmbQtty = New DropDownList
            cmbQtty.ID = "cmbQtty_" & m_counter
            cmbQtty.DataSource = InitCombo()
            cmbQtty.DataBind()
            If Not m_orders Is Nothing AndAlso m_orders.Contains(drv("ID")) Then
                cmbQtty.SelectedValue = CType(m_orders(drv("ID")), OrderData).Qtty
            End If

            cell.Controls.Add(cmbQtty)
            cell.Align = "right"

            goodsRow.Cells.Add(cell)
            m_counter += 1

            'add row to table
            menu.Rows.Add(goodsRow)
        Next

    End Sub

    Private Sub MessageBox(ByVal message As String)
        Literal.Visible = True
        Literal.Text = "<script>alert('" & message & "'); </script>"
    End Sub

    ''' <summary>
    ''' Adds a menu link whose "#" target is the group ID, which Page_Load sets as the id of that
    ''' group's header cell.
    ''' </summary>
    Private Sub AddShortCutMenuRow(ByVal itemID As Integer, ByVal itemName As String)
        Dim tableRow As HtmlTableRow
        Dim tableCell As HtmlTableCell
        Dim anc As HtmlAnchor

        tableRow = New HtmlTableRow

        tableCell = New HtmlTableCell()

        anc = New HtmlAnchor
        anc.InnerText = itemName
        anc.HRef = "#" & itemID

        tableCell.Controls.Add(anc)
        tableRow.Cells.Add(tableCell)

        shortcutMenu.Rows.Add(tableRow)
    End Sub

    ''' <summary>
    ''' Lists the operator's operations of type 33 joined to their goods and tables, sorted by table
    ''' ID; nothing is shown until an operator is in the session. The price shown is the good's
    ''' current value in m_priceColumn, not a value stored with the operation.
    ''' </summary>
    Private Sub GetMyOrder(ByVal tab As HtmlTable)
        Dim order As DataSet
        Dim myrow As DataRow
        Dim cell As HtmlTableCell
        Dim row As HtmlTableRow

        If Not Session("OperatorID") Is Nothing Then

            order = m_dbApplication.ExecuteDataset("Select G.Name AS GoodName, O.Qtty AS Qtty, G." & m_priceColumn & " AS PriceOut, Objects.Name as TableName FROM Goods AS G, Operations AS O, Objects" & _
            " WHERE O.GoodID = G.ID And O.ObjectID = Objects.ID AND O.OperType = 33 AND OperatorID = ? ORDER BY Objects.ID", Session("OperatorID"))

            If order.Tables(0).Rows.Count > 0 Then
                For Each myrow In order.Tables(0).Rows
                    row = New HtmlTableRow

                    cell = New HtmlTableCell
                    cell.InnerText = myrow("GoodName")
                    row.Cells.Add(cell)

                    cell = New HtmlTableCell
                    cell.InnerText = myrow("Qtty")
                    row.Cells.Add(cell)

                    cell = New HtmlTableCell
                    cell.InnerText = Format(CDbl(myrow("PriceOut")), "0.00")
                    row.Cells.Add(cell)

                    cell = New HtmlTableCell
                    cell.InnerText = myrow("TableName")
                    row.Cells.Add(cell)

                    myOrders.Rows.Add(row)
                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs on every request before the click handlers. The menu is rebuilt each time with the same
    ''' control IDs so posted quantities are restored before btnOrder_ServerClick reads them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim region() As String
        Dim objCommon As New Common

        Common.LoadDatabase(m_dbApplication)

        ' Cleared each request so an alert from an earlier post is not sent again.
        Literal.Text = ""

        ' A missing ServiceMode converts to 0, which also redirects; Redirect with True ends the
        ' response.
        If CInt(System.Configuration.ConfigurationManager.AppSettings("ServiceMode")) <> 1 Then
            Response.Redirect("~/Desktop/Default.aspx", True)
            Return
        End If

        If IsPostBack = False Then
            cmbRegions.Items.Add("001-100")
            cmbRegions.Items.Add("101-200")
            cmbRegions.Items.Add("201-300")
            cmbRegions.Items.Add("301-400")
            cmbRegions.Items.Add("401-500")
            cmbRegions.Items.Add("501-600")
            cmbRegions.Items.Add("601-700")
            cmbRegions.Items.Add("701-800")
            cmbRegions.Items.Add("801-900")
            ' The last entry covers the whole range from 1 to 1000.
            cmbRegions.Items.Add("001-1000")

            ' On first load the first entry is selected, so "001-100" splits into bounds 1 and
            ' 100.
            region = cmbRegions.SelectedItem.Text.Split("-")

            Dim myDataset As DataSet = m_dbApplication.ExecuteDataset(tablesSql)

            ' Binding a DataTable uses its DefaultView, so the list shows only the filtered
            ' tables. Rows.Count counts rows before the filter, so the list is cleared only when
            ' the query returns no tables at all.
            myDataset.Tables(0).DefaultView.RowFilter = String.Format(tablesFilter, CInt(region(0)), CInt(region(1)))

            If myDataset.Tables(0).Rows.Count <> 0 Then
                cmbTable.DataValueField = "ID"
                cmbTable.DataTextField = "Name"
                cmbTable.DataSource = myDataset.Tables(0)
                cmbTable.DataBind()
            Else
                cmbTable.Items.Clear()
            End If
            lblOperatorName.Text = Session("OperatorName")
        End If

        Dim groups As DataSet = objCommon.GetGoodGroups(m_dbApplication, 0)

        'add header for goods price and qtty
        Dim headerRow As HtmlTableRow = New HtmlTableRow
        Dim cell As HtmlTableCell = New HtmlTableCell
        cell.ColSpan = 2
        headerRow.Cells.Add(cell)

        cell = New HtmlTableCell()
        cell.Align = "right"
        cell.VAlign = "top"
        cell.InnerHtml = "<b>" & Resources.Resource.strPrice & "</b>"
        headerRow.Cells.Add(cell)

        cell = New HtmlTableCell()
        cell.Align = "right"
        cell.VAlign = "top"
        cell.InnerHtml = "<b>" & Resources.Resource.strQtty & "</b>"
        headerRow.Cells.Add(cell)

        menu.Rows.Add(headerRow)

        'load table on bottom
        m_dsGoods = objCommon.GetAllGoods(m_dbApplication, m_priceColumn)

        For Each dr As DataRow In groups.Tables(0).Rows
            ' LoadGoods reads this filtered view, so it sees only this group's goods.
            m_dsGoods.Tables(0).DefaultView.RowFilter = " GroupID = " & dr("ID")
            If m_dsGoods.Tables(0).DefaultView.Count = 0 Then
                'No good from this group is sent to visual catalog, therefore don't display whole group
            Else
                Dim row As HtmlTableRow = New HtmlTableRow
                cell = New HtmlTableCell
                cell.InnerText = objCommon.GetParents(m_dbApplication, dr("Code"))
                cell.InnerText &= dr("Name")
                cell.Attributes.Add("id", dr("ID"))
                ' Three columns plus the menu link cell span the four menu columns.
                cell.ColSpan = 3
                row.Cells.Add(cell)
                row.Attributes.Add("style", "background-color:#9EB3CC; font-size:18px;")

                cell = New HtmlTableCell
                cell.InnerHtml = "<a href='#shortcutmenu'>" & Resources.Resource.strMenu & "</a>"
                cell.Align = "right"
                cell.Attributes.Add("style", "font-size:14px;")
                row.Cells.Add(cell)
                LoadGoods(row)

                ' A shortcut row is added only for groups that have goods.
                AddShortCutMenuRow(dr("ID"), dr("Name"))
            End If
        Next

    End Sub

    ''' <summary>
    ''' Handles both order buttons. It requires a logged-in operator, collects every quantity above
    ''' 0 from the rebuilt menu, and sends the order for the selected table. Hashtable.Add throws if
    ''' the same GoodID appears in two rows.
    ''' </summary>
    Protected Sub btnOrder_ServerClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOrder.ServerClick, btnOrderUp.ServerClick
        Dim orders As New Hashtable
        Dim cmbQtty As DropDownList
        Dim ctl As Object
        Dim index As Integer
        ' Filled field by field without New, so each Hashtable entry gets its own boxed copy.
        Dim data As OrderData
        Dim objCommon As New Common


        If Session("OperatorID") Is Nothing Then
            MessageBox(Resources.Resource.msgValidPass)
            Return
        End If

        For index = 0 To menu.Rows.Count - 1
            ctl = menu.Rows(index).FindControl("cmbQtty_" & index)
            If Not ctl Is Nothing Then
                cmbQtty = ctl
            Else
                Continue For
            End If
            ' The text value is converted for a numeric comparison, so "0" is skipped.
            If cmbQtty.SelectedValue > 0 Then
                data.GoodID = CType(menu.Rows(index).FindControl("hid_" & index), HiddenField).Value
                data.Name = menu.Rows(index).Cells(1).InnerText
                ' The price is read from the displayed text, so it is rounded to two decimals.
                data.Price = CDbl(menu.Rows(index).Cells(2).InnerText)
                data.Qtty = cmbQtty.SelectedValue
                orders.Add(data.GoodID, data)
            End If
        Next

        Dim reservation As Common.reservationEntry
        reservation.OperatorID = Session("OperatorID")
        reservation.PartnerID = 1
        ' The table list is empty when the region query returns no tables; the order is then
        ' refused before sending.
        If cmbTable.SelectedValue = "" Then
            MessageBox(Resources.Resource.msgProblemSend)
            Return
        End If
        reservation.TableID = CType(cmbTable.SelectedValue, Integer)

        If objCommon.AddLightOrder(m_dbApplication, orders, reservation) Then
            MessageBox(Resources.Resource.msgOrederSendShort)
        Else
            MessageBox(Resources.Resource.msgProblemSend)
        End If

    End Sub

    ''' <summary>
    ''' Refills the table list for the newly chosen region, with the same query and filter as the
    ''' first load.
    ''' </summary>
    Protected Sub cmbRegions_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbRegions.SelectedIndexChanged
        Dim region() As String
        region = cmbRegions.SelectedItem.Text.Split("-")
        Dim myDataset As DataSet

        myDataset = m_dbApplication.ExecuteDataset(tablesSql)

        myDataset.Tables(0).DefaultView.RowFilter = String.Format(tablesFilter, CInt(region(0)), CInt(region(1)))

        If myDataset.Tables(0).Rows.Count <> 0 Then
            cmbTable.DataValueField = "ID"
            cmbTable.DataTextField = "Name"
            cmbTable.DataSource = myDataset.Tables(0)
            cmbTable.DataBind()
        Else
            cmbTable.Items.Clear()
        End If
    End Sub

    ''' <summary>
    ''' The entered password goes through Crypto.EncryptText and is compared with the stored
    ''' Password. The first matching user's ID and name go into the session, and Page_PreRender then
    ''' lists that operator's orders on the same post.
    ''' </summary>
    Protected Sub btnLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLogin.Click
        Dim dataSet As DataSet
        dataSet = m_dbApplication.ExecuteDataset("SELECT ID, Name FROM Users WHERE Password = ?", Telbebex.Common.Crypto.EncryptText(tbPassword.Text))
        If dataSet.Tables(0).Rows.Count = 0 Then
            MessageBox(Resources.Resource.msgInvalidPass)
        Else
            Session("OperatorID") = dataSet.Tables(0).Rows(0)("ID")
            Session("OperatorName") = dataSet.Tables(0).Rows(0)("Name")
            lblOperatorName.Text = Session("OperatorName")
        End If
    End Sub

    ''' <summary>
    ''' Runs after the click handlers, so a login or an order sent on this post is already reflected
    ''' in the list.
    ''' </summary>
    Protected Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        GetMyOrder(myOrders)
        MyBase.Page_PreRender(sender, e)
    End Sub
End Class
