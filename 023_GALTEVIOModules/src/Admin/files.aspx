<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Admin.company_files" %>
