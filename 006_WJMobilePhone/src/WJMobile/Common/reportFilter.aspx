<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJMobile.Common.reportFilter" %>
