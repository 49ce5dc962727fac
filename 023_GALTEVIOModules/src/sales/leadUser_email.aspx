<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.sales.leadUser_email" %>
