<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Calendar.ical" %>
