<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.credit_card" %>
