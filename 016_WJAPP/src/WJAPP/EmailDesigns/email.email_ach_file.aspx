<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.email_ACH_File" %>
