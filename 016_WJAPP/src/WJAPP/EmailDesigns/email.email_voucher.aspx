<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.email_voucher" %>
