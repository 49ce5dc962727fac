<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.DataExchange.import_forms" %>
