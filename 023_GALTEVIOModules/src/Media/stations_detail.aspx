<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.Media.stations_detail" %>
