<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP._Default" %>
