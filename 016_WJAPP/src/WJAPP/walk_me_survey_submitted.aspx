<%@ Page Language="C#" AutoEventWireup="false" Inherits="WJAPP.walk_me_survey_submitted" %>
