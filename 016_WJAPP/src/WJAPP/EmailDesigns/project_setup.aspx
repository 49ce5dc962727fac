<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.project_setup" %>
