<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Root.demologin" %>
