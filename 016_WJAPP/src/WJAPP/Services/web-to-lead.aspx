<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Services.web_to_lead" %>
