<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Client.file_add" %>
