<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Reviews.email_review" %>
