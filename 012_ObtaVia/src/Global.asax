<%@ Application Inherits="ObtaVia.Global_asax" Language="C#" %>
