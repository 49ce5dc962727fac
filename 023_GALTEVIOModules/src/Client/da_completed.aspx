<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Client.da_completed" %>
