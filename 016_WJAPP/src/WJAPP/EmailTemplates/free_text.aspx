<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailTemplates.free_text" %>
