<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Project.traffic_projects_task_pu" %>
