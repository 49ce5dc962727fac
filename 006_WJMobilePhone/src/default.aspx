<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJMobile.Phone._default" %>
