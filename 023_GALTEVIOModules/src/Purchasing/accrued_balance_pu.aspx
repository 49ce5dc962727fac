<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Purchasing.accrued_balance_pu" %>
