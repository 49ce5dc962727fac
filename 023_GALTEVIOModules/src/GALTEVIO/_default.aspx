<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO._Default" %>
