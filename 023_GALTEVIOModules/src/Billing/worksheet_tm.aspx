<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Billing.worksheet_tm" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<form runat="server">
  <wj:DataGrid ID="TaskList" runat="server" />
  <wj:DataGrid ID="ServiceList" runat="server" />
  <wj:DataGrid ID="ExpenseList" runat="server" />
  <wj:DataGrid ID="TitleList" runat="server" />
  <tr id="trExpanded" runat="server"></tr>
</form>
