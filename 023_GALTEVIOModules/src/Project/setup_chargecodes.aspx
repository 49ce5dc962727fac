<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Project.setup_chargecodes" %>
