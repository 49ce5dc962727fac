<%@ Page Language="VB" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Root._default" %>
<html>
<head><title>GALTEVIO</title></head>
<body style="margin:0">
<object type="application/x-shockwave-flash" data="<%= HttpUtility.HtmlAttributeEncode(If(msFlexRoot.Contains("?"), msFlexRoot.Replace("?", ".swf?"), msFlexRoot & ".swf")) %>" width="100%" height="100%">
<param name="flashvars" value="<%= HttpUtility.HtmlAttributeEncode(msFlashVars.Trim(""""c)) %>" />
</object>
</body>
</html>
