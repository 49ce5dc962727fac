<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.DataExchange.load_standard" %>
