<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.ProjectEstimate.fixed_fees" %>
