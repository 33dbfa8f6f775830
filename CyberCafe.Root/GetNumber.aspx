<%@ Page Inherits="GetNumber, CyberCafe.Root" AutoEventWireup="false" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%# Resources.Resource.msgOrderCode %></title></head>
<body>
    <form id="form1" runat="server">
        <p><asp:Label ID="lblAlert" runat="server" Visible="false" /></p>
        <p><asp:Label ID="lblCode" runat="server" Visible="false" /></p>
        <p>
            <asp:Label ID="lblTables" runat="server" Text="Table" />
            <asp:DropDownList ID="cmbTableGroups" runat="server" AutoPostBack="true" />
            <asp:DropDownList ID="cmbTables" runat="server" />
            <asp:RequiredFieldValidator ID="cmbTablesValidator" runat="server" ControlToValidate="cmbTables" Text="*" />
        </p>
        <p>
            <asp:Label ID="lblPartners" runat="server" Text="Partner" />
            <asp:DropDownList ID="cmbPartners" runat="server" />
        </p>
        <p>
            <asp:Label ID="lblPassword" runat="server" Text="Password" />
            <asp:TextBox ID="tbPassword" runat="server" TextMode="Password" />
            <asp:RequiredFieldValidator ID="passwordValidator" runat="server" ControlToValidate="tbPassword" Text="*" />
        </p>
        <p><asp:Button ID="btnNew" runat="server" Text="New" /></p>
        <p><asp:Label ID="lblVersion" runat="server" /></p>
    </form>
</body>
</html>
