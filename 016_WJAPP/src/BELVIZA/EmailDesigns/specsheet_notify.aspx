<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.specsheet_notify" %>
