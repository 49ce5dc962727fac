<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Admin.address_pu" %>
