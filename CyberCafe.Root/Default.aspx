<%@ Page Inherits="_Default, CyberCafe.Root" AutoEventWireup="false" %>
<html>
<body>
    <form id="form1" runat="server"></form>
</body>
</html>
