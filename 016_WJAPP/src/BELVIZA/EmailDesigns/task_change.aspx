<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.task_change" %>
