<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Reports.report_email" %>
