<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Mobile.timetaskupdate" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<form id="Form1" runat="server">
  <wj:DataGrid ID="AttList" runat="server" />
</form>
