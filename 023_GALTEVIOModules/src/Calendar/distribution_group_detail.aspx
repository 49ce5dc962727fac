<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Calendar.distribution_group_detail" %>
