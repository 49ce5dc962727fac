<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Purchasing.quote_replies" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<form runat="server">
  <wj:DataGrid ID="PageList" runat="server" />
  <wj:DataGrid ID="PageListMultiple" runat="server" />
  <wj:DataGrid ID="DtlList" runat="server" />
  <wj:DataGrid ID="AttList" runat="server" />
  <wj:DataGrid ID="ReplyAttList" runat="server" />
</form>
