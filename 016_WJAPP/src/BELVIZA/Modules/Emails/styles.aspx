<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Modules.Emails.styles" %>
