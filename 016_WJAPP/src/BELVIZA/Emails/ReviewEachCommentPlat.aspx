<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.Emails.ReviewEachCommentPlat" %>
