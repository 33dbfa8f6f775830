<%@ Page Inherits="_Default, CyberCafe.Mobile" AutoEventWireup="false" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%# Resources.Resource.strMenu %></title></head>
<body>
    <form id="form1" runat="server">
        <p><span id="lblAlert" runat="server" visible="false"></span></p>
        <p>
            <input type="text" id="tbCode" runat="server" />
            <input type="submit" id="btnVIP" runat="server" value="VIP" />
        </p>
        <table id="menu" runat="server" width="100%"></table>
        <p><input type="submit" id="btnOrder" runat="server" value="Order" /></p>
        <table id="myOrderTabBorder" runat="server" visible="false" width="100%">
            <tr><td><table id="myOrder" runat="server" width="100%"></table></td></tr>
        </table>
        <p><input type="submit" id="btnPayment" runat="server" value="Payment" /></p>
    </form>
</body>
</html>
