<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Billing.worksheets_bill" %>
