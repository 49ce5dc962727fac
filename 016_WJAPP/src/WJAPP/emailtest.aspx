<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.emailtest" %>
<form id="form1" runat="server">
  <asp:TextBox ID="txtPassword" runat="server" />
  <asp:TextBox ID="txtFrom" runat="server" />
  <asp:TextBox ID="txtTo" runat="server" />
  <asp:TextBox ID="txtSubject" runat="server" />
  <asp:TextBox ID="txtBody" runat="server" />
  <asp:Button ID="btnSend" runat="server" OnClick="btnSend_Click" />
  <asp:Panel ID="pnlResult" runat="server" />
  <asp:Literal ID="litResult" runat="server" />
</form>
