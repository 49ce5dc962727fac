<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Root._default" %>
