<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Forms.email_form" %>
<table id="Table1" runat="server"></table>
