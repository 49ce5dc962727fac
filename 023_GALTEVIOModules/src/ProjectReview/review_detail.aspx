<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.ProjectReview.review_detail" %>
