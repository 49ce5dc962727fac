<%@ Control Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.DigitalAssets.folder_nav" %>
<asp:Panel ID="FolderActions" runat="server" />
