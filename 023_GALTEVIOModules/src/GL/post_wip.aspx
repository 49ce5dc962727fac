<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.GL.post_wip" %>
