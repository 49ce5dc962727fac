<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.billing_worksheet_generate" %>
