<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Modules.DataExchange.sync" %>
