<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.CustomFields.custom_field_detail" %>
