<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.ExpenseReport.email_expensereport" %>
