<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Framework.Data" %>
