<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Calendar.distribution_groups" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<form runat="server">
  <wj:DataGrid ID="PageList" runat="server" />
</form>
