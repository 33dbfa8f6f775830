<%@ Page Inherits="Sent, CyberCafe.Mobile" AutoEventWireup="false" %>
<html>
<head><meta http-equiv="Content-Type" content="text/html; charset=utf-8" /><title><%# Resources.Resource.msgOrederSendShort %></title></head>
<body>
    <form id="form1" runat="server">
        <p><%# Resources.Resource.msgOrederSend %></p>
        <p><input type="submit" id="submit" runat="server" value="OK" /></p>
    </form>
</body>
</html>
