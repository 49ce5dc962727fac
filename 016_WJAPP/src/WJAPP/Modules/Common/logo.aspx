<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Modules.Common.logo" %>
