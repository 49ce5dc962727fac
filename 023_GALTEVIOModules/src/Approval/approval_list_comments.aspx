<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Approval.approval_list_comments" %>
