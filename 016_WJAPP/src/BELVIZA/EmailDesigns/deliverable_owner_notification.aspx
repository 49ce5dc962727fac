<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.deliverable_owner_notification" %>
