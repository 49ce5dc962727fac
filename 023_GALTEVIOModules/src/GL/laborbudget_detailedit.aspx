<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.GL.laborbudget_detailedit" %>
