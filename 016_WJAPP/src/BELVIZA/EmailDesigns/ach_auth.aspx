<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.ach_auth" %>
