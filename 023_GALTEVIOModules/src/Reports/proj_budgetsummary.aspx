<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Reports.proj_budgetsummary" %>
