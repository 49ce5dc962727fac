<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.sales.activity_email" %>
