<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Admin.invoicetemplate_IO_layout" %>
