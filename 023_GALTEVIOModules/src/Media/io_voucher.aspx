<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Media.io_voucher" %>
