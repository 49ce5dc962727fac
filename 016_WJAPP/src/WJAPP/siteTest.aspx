<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.siteTest" %>
<form id="form1" runat="server">
</form>
