<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Emails.lead_conversion" %>
