<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.activity" %>
