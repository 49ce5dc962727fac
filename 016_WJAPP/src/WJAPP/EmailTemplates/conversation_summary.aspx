<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailTemplates.conversation_summary" %>
