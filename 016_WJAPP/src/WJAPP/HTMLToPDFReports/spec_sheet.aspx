<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.HTMLToPDFReports.spec_sheet" %>
