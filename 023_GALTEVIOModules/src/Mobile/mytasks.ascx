<%@ Control Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Mobile.mytasks" %>
<%@ Register TagPrefix="wj" Namespace="GALTEVIO.Framework.Controls" Assembly="GALTEVIO.Modules" %>
<asp:Panel ID="pnlDashPart" runat="server" />
<wj:ErrorBox ID="ctlErrorBox" runat="server" />
<tr id="trExpanded" runat="server"></tr>
<wj:DataGrid ID="TaskList" runat="server" />
