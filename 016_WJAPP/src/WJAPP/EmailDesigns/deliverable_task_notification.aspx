<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.deliverable_task_notification" %>
