<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Calendar.reminder" %>
<form id="Form1" runat="server">
</form>
