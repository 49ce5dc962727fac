<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.two_factor_auth_code" %>
