<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Client.project_timeline" %>
