<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.API.CompanyTypes" %>
