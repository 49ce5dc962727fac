<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Mobile.Time.addtimesheet" %>
<%@ Register TagPrefix="uc" TagName="header" Src="../header.ascx" %>
<form id="Form1" runat="server">
  <uc:header ID="MobileHeader" runat="server" />
</form>
