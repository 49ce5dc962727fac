<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.CommonPages.view_specsheet" %>
