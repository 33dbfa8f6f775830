<%@ Page Inherits="Config, CyberCafe.Root" AutoEventWireup="false" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title>Config</title></head>
<body>
    <form id="form1" runat="server">
        <p><asp:Label ID="lblSettings" runat="server" Text="LiteApp.config" /></p>
        <p>
            <asp:FileUpload ID="upl" runat="server" />
            <asp:RequiredFieldValidator ID="uploadValidator" runat="server" ControlToValidate="upl" Text="*" />
            <asp:Button ID="btnUpload" runat="server" Text="Upload" />
        </p>
        <p><asp:Label ID="lblAlert" runat="server" /></p>
        <p><asp:HyperLink ID="lnkHome" runat="server" NavigateUrl="~/Default.aspx" Visible="false" Text="Home" /></p>
    </form>
</body>
</html>
