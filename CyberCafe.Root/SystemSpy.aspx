<%@ Page Inherits="SystemSpy, CyberCafe.Root" AutoEventWireup="false" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title>SystemSpy</title></head>
<body>
    <form id="form1" runat="server">
        <div id="pnlSystemInfo" runat="server"></div>
        <p>
            <asp:DropDownList ID="cmbLanguage" runat="server">
                <asp:ListItem Value="bg-BG" Text="Български" />
                <asp:ListItem Value="en-US" Text="English" />
            </asp:DropDownList>
            <asp:Button ID="btnSave" runat="server" Text="Save" />
            <asp:Label ID="lblMessage" runat="server" Visible="false" />
            <asp:LinkButton ID="btnRefresh" runat="server" Visible="false" Text="Refresh" />
        </p>
        <p>
            <asp:Button ID="btnClean" runat="server" Text="Clean" />
            <asp:Button ID="btnLoad" runat="server" Text="Load" />
        </p>
        <div id="pnlOrderCodesInfo" runat="server"></div>
    </form>
</body>
</html>
