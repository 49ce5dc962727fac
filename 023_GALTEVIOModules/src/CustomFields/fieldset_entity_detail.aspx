<%@ Page Language="C#" AutoEventWireup="false" Inherits="GALTEVIO.Modules.CustomFields.fieldset_entity_detail" %>
