<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.HTMLToPDFReports.job_jacket" %>
