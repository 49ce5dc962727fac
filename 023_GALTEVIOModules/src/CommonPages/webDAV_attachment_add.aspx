<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.CommonPages.webDAV_attachment_add" %>
