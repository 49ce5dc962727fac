<%@ Application Inherits="WJAPP.Global" Language="C#" %>
