<%@ Page language="vb" autoeventwireup="false" inherits="WJAPP.EmailDesigns.campaign_project_add" codebehind="campaign_project_add.aspx.vb" %>
<%@ import namespace="System.IO" %>
<%@ import namespace="System.Web.UI" %>
<%@ import namespace="System.Data" %>
<%@ import namespace="com.TheSilentGroup.Fluorine" %>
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
                <tr>
                  <td>&nbsp;</td>
                  <td colspan="3"><b><%=row("ClientName")%>
                    <br />
                    </b><%=row("ProjectNumber")%>&nbsp;<%=row("ProjectName")%>
                    <br />
                  </td>
                </tr>
              </table>
            </td>
          </tr>
        </table>
      </td>
    </tr>
  </table>

  <!-- #include file="inc/table_foot.aspx"-->
