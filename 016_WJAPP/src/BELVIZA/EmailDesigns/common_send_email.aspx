<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.common_send_email" %>
