<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Reports.PN_SalesJournal" %>
