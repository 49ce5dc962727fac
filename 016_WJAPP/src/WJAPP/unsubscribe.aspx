<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.unsubscribe" %>
<form id="frmUnsubscribe" runat="server">
  <asp:Button ID="btnConfirmUnsubscribe" runat="server" />
</form>
