<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Requests.add_request_finish" %>
