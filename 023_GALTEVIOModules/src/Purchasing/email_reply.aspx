<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Purchasing.email_reply" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<form runat="server">
  <wj:DataGrid ID="DtlList" runat="server" />
</form>
