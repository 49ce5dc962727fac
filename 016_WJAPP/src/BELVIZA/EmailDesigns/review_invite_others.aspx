<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.review_invite_others" %>
