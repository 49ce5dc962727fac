<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Root.lookup_request" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<form runat="server">
  <wj:DataGrid ID="PageList" runat="server" />
</form>
