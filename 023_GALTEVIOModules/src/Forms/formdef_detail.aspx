<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Forms.formdef_detail" %>
