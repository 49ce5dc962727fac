<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.EmailDesigns.TM_credit_card_error" %>
