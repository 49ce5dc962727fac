<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Admin.myinfo_laborbudget" %>
