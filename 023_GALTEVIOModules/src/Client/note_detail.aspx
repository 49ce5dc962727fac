<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Client.note_detail" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<form runat="server">
  <wj:DataGrid ID="AttList" runat="server" />
</form>
