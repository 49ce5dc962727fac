<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.SyncML" %>
