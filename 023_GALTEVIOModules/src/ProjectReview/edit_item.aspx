<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.ProjectReview.edit_item" %>
