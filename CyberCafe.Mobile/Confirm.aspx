<%@ Page Inherits="Confirm, CyberCafe.Mobile" AutoEventWireup="false" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%# Resources.Resource.strTotal %></title></head>
<body>
    <form id="form1" runat="server">
        <p><asp:Label ID="lblAlert" runat="server" Visible="false" /></p>
        <table id="preview" runat="server" width="100%">
            <tr>
                <td><asp:Label ID="lblGood" runat="server" Text="<%# Resources.Resource.strMenu %>" /></td>
                <td align="right"><asp:Label ID="lblPrice" runat="server" Text="<%# Resources.Resource.strPrice %>" /></td>
                <td align="right"><asp:Label ID="lblQuantity" runat="server" Text="<%# Resources.Resource.strQtty %>" /></td>
            </tr>
        </table>
        <asp:Table ID="tblTotal" runat="server" />
        <p>
            <input type="submit" id="submit" runat="server" value="Send" />
            <input type="submit" id="submitBack" runat="server" value="Back" />
        </p>
    </form>
</body>
</html>
