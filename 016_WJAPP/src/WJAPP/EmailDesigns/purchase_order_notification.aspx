<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.purchase_order_notification" %>
