<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.welcome_email" %>
