<%@ Application Inherits="ASP.global_asax, CyberCafe.Global" ClassName="CyberCafeApplication" %>
