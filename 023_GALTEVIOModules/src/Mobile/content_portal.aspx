<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Mobile.content_portal" %>
<%@ Register TagPrefix="uc" TagName="header" Src="header.ascx" %>
<form id="Form2" runat="server">
  <uc:header ID="MobileHeader" runat="server" />
</form>
