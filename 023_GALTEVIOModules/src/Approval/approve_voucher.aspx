<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Approval.approve_voucher" %>
