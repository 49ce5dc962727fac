<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Services.site_admin" %>
