<%@ Page Inherits="_Default, CyberCafe.Desktop" AutoEventWireup="false" %>
<html>
<head id="Head1" runat="server"><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%# Resources.Resource.strMenu %></title></head>
<body>
    <form id="form1" runat="server">
        <asp:Literal ID="Literal" runat="server" Visible="false" />
        <input type="hidden" id="hidGroupID" runat="server" />
        <table width="100%">
            <tr>
                <td id="left_add_top" runat="server" valign="top">
                    <table id="shortcutMenu" runat="server"></table>
                    <table id="bannersArea1" runat="server"></table>
                </td>
                <td id="center_add" runat="server" valign="top">
                    <h3><asp:Label ID="lblGroup" runat="server" /></h3>
                    <table id="listItems" runat="server" width="100%"></table>
                    <input type="image" id="btnAdd" runat="server" alt="Add" />
                </td>
                <td id="left_add_bottom" runat="server" valign="top">
                    <input type="text" id="tbCode" runat="server" />
                    <asp:RequiredFieldValidator ID="tbCodeValidator" runat="server" ControlToValidate="tbCode" Text="*" ErrorMessage="<%# Resources.Resource.msgOrderCode %>" />
                    <asp:ValidationSummary ID="tbCodeValidatorSummary" runat="server" />
                    <input type="image" id="btnVIP" runat="server" alt="VIP" />
                    <asp:Label ID="lblVipClientName" runat="server" />
                    <table id="myCurrentOrder" runat="server" width="100%"></table>
                    <input type="image" id="btnDel" runat="server" alt="Delete" enableviewstate="false" />
                    <input type="image" id="btnOrder" runat="server" alt="Order" enableviewstate="false" />
                    <table id="myOrderTabBorder" runat="server" visible="false" width="100%">
                        <tr><td><table id="myOrder" runat="server" width="100%"></table></td></tr>
                    </table>
                    <table>
                        <tr>
                            <td id="right_Payment_bottomLeft" runat="server"></td>
                            <td><input type="image" id="btnPayment" runat="server" alt="Payment" /></td>
                            <td id="right_Payment_bottomRight" runat="server"></td>
                        </tr>
                    </table>
                    <table id="bannersArea2" runat="server"></table>
                </td>
            </tr>
        </table>
    </form>
</body>
</html>
