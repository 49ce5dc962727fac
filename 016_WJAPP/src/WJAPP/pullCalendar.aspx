<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.pullCalendar" %>
