<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Mobile.GoogleCalDAV" %>
