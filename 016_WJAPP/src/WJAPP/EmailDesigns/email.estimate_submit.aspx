<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.estimate_submit" %>
