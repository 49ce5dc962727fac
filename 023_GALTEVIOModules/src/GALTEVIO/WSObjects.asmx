<%@ WebService Language="C#" Class="GALTEVIO.ZalteVioWebService" %>
