<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Media.line_adjustment_pu" %>
