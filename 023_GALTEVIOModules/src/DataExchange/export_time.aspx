<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.DataExchange.export_time" %>
