<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailTemplates.project_progress" %>
