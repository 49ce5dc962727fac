<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Requests.email_request" %>
