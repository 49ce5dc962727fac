<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Purchasing.check_expense" %>
