<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Purchasing.email_quote" %>
<form runat="server">
  <asp:DataGrid ID="PageList" runat="server" />
  <asp:DataGrid ID="PageList2" runat="server" />
</form>
