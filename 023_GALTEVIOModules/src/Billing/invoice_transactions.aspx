<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Billing.invoice_transactions" %>
<form runat="server">
  <asp:DataGrid ID="PageList" runat="server" />
</form>
