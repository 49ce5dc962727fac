<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.client_invoice_submit" %>
