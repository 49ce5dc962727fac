<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.reset_password" %>
