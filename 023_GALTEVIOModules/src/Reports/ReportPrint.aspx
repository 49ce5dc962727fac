<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Reports.report_print" %>
<form id="Form1" runat="server">
</form>
