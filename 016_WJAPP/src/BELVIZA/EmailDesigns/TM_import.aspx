<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.TM_import" %>
