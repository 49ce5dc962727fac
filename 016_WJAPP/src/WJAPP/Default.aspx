<%@ Page Language="VB" AutoEventWireup="false" Inherits="WJAPP._Default" %>
<% If Request.HttpMethod.ToUpper() <> "POST" Then ' a POST is answered with AppPage's JSON alone %>
<!DOCTYPE html>
<html>
<head><title>WJAPP</title></head>
<body style="margin:0">
<%-- The Flash client (not in the repository) reads the variables handleGet builds as data-* attributes. --%>
<object id="WJAPP" type="application/x-shockwave-flash" data="WJAPP.swf" width="100%" height="100%"<%= msFlashVars %>>
<param name="movie" value="WJAPP.swf" />
</object>
</body>
</html>
<% End If %>
