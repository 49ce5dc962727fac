<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.request_for_quote_recall" %>
