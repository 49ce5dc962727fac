<%@ Page language="vb" autoeventwireup="false" inherits="WJAPP.EmailDesigns.api_status" codebehind="api_status.aspx.vb"%>
<%
  Dim td_left As String = "<td width=""1%"" nowrap valign=""top"">"
%>
<!-- #include file="../web2/inc/inc_stylessl.aspx"-->
</head>
<!-- #include file="inc/debug.aspx"-->
<body bgcolor="#FFFFFF" leftmargin="5" topmargin="5" marginwidth="5" marginheight="5">
  <!-- #include file="inc/table_head.aspx"-->
    <tr>
      <td width="5" ><img src="" width="5" height="1"></td>
      <td width="395" valign="top"><%=emailHeading%></td>
      <td width="25" ><img src="" width="25" height="1"></td>
    </tr>

    Params: <%=Server.HtmlEncode(Convert.ToString(row("Params")))%><br>
    IP: <%=Server.HtmlEncode(Convert.ToString(row("ClientIPAddress")))%><br>
  <!-- #include file="inc/table_foot.aspx"-->
