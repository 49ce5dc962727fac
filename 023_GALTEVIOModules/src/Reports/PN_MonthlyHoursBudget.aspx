<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Reports.PN_MonthlyHoursBudget" %>
<form id="Form1" runat="server">
</form>
