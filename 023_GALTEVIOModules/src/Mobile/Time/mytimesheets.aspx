<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Mobile.Time.mytimesheets" %>
<%@ Register TagPrefix="uc" TagName="header" Src="../header.ascx" %>
<uc:header ID="MobileHeader" runat="server" />
