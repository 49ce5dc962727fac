<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Project.task_forms" %>
