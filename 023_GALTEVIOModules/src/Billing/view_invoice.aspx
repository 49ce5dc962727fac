<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Billing.view_invoice" %>
