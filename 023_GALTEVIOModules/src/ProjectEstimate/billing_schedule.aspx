<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.ProjectEstimate.billing_schedule" %>
