<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.ProjectEstimate.transactions_editexpense" %>
