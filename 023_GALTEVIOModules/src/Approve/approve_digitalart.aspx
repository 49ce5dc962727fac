<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Approve.approve_digitalart" %>
