<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Billing.email_invoice" %>
