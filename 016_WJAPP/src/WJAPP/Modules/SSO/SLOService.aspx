<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Modules.SSO.SLOService" %>
