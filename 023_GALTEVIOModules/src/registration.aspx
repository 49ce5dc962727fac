<%@ Page Language="VB" AutoEventWireup="false" %>
<html>
<head><title>Registration</title></head>
<body>
<p><%= Server.HtmlEncode(Request.QueryString("RegistrationError")) %></p>
</body>
</html>
