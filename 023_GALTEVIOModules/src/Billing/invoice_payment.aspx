<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Billing.invoice_payment" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<form runat="server">
  <table id="tblApply" runat="server"></table>
  <wj:DataGrid ID="ApplyList" runat="server" />
  <table id="tblApplied" runat="server"></table>
  <wj:DataGrid ID="AppliedList" runat="server" />
</form>
