<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Services.web_to_lead_hubspot" %>
