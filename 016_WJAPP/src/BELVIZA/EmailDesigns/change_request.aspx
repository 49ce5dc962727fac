<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.change_request" %>
