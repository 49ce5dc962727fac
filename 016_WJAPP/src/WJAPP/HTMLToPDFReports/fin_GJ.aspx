<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.HTMLToPDFReports.fin_GJ" %>
