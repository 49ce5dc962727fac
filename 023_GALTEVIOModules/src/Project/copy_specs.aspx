<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Project.copy_specs" %>
