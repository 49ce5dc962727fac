<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.review_each_comment" %>
