<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Forms.form_otherinfo" %>
