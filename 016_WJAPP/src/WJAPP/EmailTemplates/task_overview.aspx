<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailTemplates.task_overview" %>
