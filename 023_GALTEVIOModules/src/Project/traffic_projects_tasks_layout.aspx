<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Project.traffic_projects_tasks_layout" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<form runat="server">
  <wj:DataGrid ID="PageList" runat="server" />
</form>
