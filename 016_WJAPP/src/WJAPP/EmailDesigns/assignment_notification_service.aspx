<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.assignment_notification_service" %>
