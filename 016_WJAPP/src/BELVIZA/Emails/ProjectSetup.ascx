<%@ Control Language="C#" AutoEventWireup="false" Inherits="WJAPP.Emails.ProjectSetup" %>
