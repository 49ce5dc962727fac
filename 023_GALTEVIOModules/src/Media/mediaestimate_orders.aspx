<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Media.mediaestimate_orders" %>
