<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Project.invoice_linetax_pu" %>
