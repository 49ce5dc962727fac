<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.TM_scheduled_reports" %>
