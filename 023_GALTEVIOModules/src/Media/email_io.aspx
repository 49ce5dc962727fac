<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Media.email_io" %>
