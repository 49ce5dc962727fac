<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.HTMLToPDFReports.ap_aging" %>
