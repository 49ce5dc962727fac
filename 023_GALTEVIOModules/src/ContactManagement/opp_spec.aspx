<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.ContactManagement.opp_spec" %>
