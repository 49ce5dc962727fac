<%@ Control Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Mobile.header" %>
