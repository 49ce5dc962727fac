<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.downloadDeliverableFile" %>
