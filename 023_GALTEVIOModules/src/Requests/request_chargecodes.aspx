<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Requests.request_chargecodes" %>
