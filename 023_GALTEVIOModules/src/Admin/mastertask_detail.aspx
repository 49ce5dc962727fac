<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Admin.mastertask_detail" %>
