<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Media.bc_header" %>
