<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.HTMLToPDFReports.gridPrint" %>
