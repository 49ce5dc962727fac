<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Mobile.approvals" %>
<%@ Register TagPrefix="uc" TagName="header" Src="header.ascx" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<form id="Form1" runat="server">
  <uc:header ID="MobileHeader" runat="server" />
  <table id="trInvoice" runat="server"></table>
  <wj:DataGrid ID="InvoiceList" runat="server" />
  <table id="trTime" runat="server"></table>
  <wj:DataGrid ID="TimeList" runat="server" />
  <table id="trExpense" runat="server"></table>
  <wj:DataGrid ID="ExpenseList" runat="server" />
  <table id="trProjApproval" runat="server"></table>
  <wj:DataGrid ID="ProjApprovalList" runat="server" />
  <table id="trQuoteReply" runat="server"></table>
  <wj:DataGrid ID="QuoteReplyList" runat="server" />
  <table id="trPO" runat="server"></table>
  <wj:DataGrid ID="POList" runat="server" />
  <table id="trIO" runat="server"></table>
  <wj:DataGrid ID="IOList" runat="server" />
  <table id="trBC" runat="server"></table>
  <wj:DataGrid ID="BCList" runat="server" />
  <table id="trVoucher" runat="server"></table>
  <wj:DataGrid ID="VoucherList" runat="server" />
  <table id="trProjRequest" runat="server"></table>
  <wj:DataGrid ID="ProjRequestList" runat="server" />
  <table id="trEstimate" runat="server"></table>
  <wj:DataGrid ID="EstimateList" runat="server" />
  <table id="trChangeOrder" runat="server"></table>
  <wj:DataGrid ID="ChangeOrderList" runat="server" />
  <table id="trBWR" runat="server"></table>
  <wj:DataGrid ID="BWRList" runat="server" />
  <table id="trBWA" runat="server"></table>
  <wj:DataGrid ID="BWAList" runat="server" />
  <table id="trMM" runat="server"></table>
  <wj:DataGrid ID="MMList" runat="server" />
  <table id="trOM" runat="server"></table>
  <wj:DataGrid ID="OMList" runat="server" />
</form>
