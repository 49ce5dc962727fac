<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Emails.ClientInvoiceApproval" %>
<form id="form1" runat="server">
</form>
