<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Media.pubs_detail" %>
