<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Services.HMRC" %>
