<%@ Control Language="C#" AutoEventWireup="false" Inherits="WJMobile.Phone.header" %>
