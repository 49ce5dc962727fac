<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Purchasing.email_voucher" %>
