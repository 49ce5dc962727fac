<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.CommonPages.attachment_view" %>
