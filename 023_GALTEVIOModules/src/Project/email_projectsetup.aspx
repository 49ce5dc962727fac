<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Project.email_projectsetup" %>
