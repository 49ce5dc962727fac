<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Mobile.Time.singleentry" %>
<%@ Register TagPrefix="uc" TagName="header" Src="../header.ascx" %>
<form id="Form1" runat="server">
  <uc:header ID="MobileHeader" runat="server" />
  <table id="Table1" runat="server"></table>
</form>
