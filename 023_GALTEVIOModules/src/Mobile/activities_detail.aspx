<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Mobile.activities_detail" %>
<%@ Register TagPrefix="uc" TagName="header" Src="header.ascx" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<form id="Form1" runat="server">
  <uc:header ID="MobileHeader" runat="server" />
  <wj:DataGrid ID="AttList" runat="server" />
  <wj:DataGrid ID="NotifyList" runat="server" />
</form>
