<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Billing.chargebackfile_download" %>
