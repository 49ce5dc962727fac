<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.TM_diary_pop_error" %>
