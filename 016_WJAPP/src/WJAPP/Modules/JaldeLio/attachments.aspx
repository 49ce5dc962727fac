<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Modules.JaldeLio.attachments" %>
