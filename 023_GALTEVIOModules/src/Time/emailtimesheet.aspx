<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Time.emailtimesheet" %>
