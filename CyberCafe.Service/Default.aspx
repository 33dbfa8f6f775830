<%@ Page Inherits="_Default, CyberCafe.Service" AutoEventWireup="false" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%# Resources.Resource.strMenu %></title></head>
<body>
    <form id="form1" runat="server">
        <asp:Literal ID="Literal" runat="server" Visible="false" />
        <p>
            <asp:Label ID="lblPassword" runat="server" Text="Password" />
            <asp:TextBox ID="tbPassword" runat="server" TextMode="Password" />
            <asp:RequiredFieldValidator ID="passwordValidator" runat="server" ControlToValidate="tbPassword" ValidationGroup="login" Text="*" />
            <asp:Button ID="btnLogin" runat="server" Text="Login" ValidationGroup="login" />
            <asp:Label ID="lblOperatorName" runat="server" />
        </p>
        <p>
            <asp:Label ID="lblRegion" runat="server" Text="Region" />
            <asp:DropDownList ID="cmbRegions" runat="server" AutoPostBack="true" />
            <asp:DropDownList ID="cmbTable" runat="server" />
        </p>
        <a name="shortcutmenu"></a>
        <table id="shortcutMenu" runat="server"></table>
        <table id="myOrders" runat="server" width="100%"></table>
        <p><input type="submit" id="btnOrderUp" runat="server" value="Order" /></p>
        <table id="menu" runat="server" width="100%"></table>
        <p><input type="submit" id="btnOrder" runat="server" value="Order" /></p>
    </form>
</body>
</html>
