<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Services.SlackAdminHandler" %>
