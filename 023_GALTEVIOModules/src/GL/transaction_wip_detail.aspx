<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.GL.transaction_wip_detail" %>
