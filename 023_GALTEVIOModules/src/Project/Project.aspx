<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Project.ProjectRequest" %>
