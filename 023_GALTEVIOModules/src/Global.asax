<%@ Application Inherits="GALTEVIO.Global" Language="C#" %>
