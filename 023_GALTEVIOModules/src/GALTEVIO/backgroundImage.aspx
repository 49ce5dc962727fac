<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.backgroundImage" %>
