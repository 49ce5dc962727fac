<%@ Page Language="vb" autoeventwireup="false" Inherits="WJAPP.EmailDesigns.ar_statements" Codebehind="ar_statements.aspx.vb" %>
<%@ Import Namespace="System.IO" %>
<%@ Import Namespace="System.Web.UI" %>
<%@ Import Namespace="System.Data" %>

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
                <%=body%>
<!-- #include file="inc/table_foot.aspx"-->
