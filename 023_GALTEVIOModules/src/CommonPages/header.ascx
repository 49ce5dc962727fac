<%@ Control Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.CommonPages.header" %>
