<%@ Page language="vb" autoeventwireup="false" inherits="WJAPP.EmailDesigns.assignment_notification_complete" codebehind="assignment_notification_complete.aspx.vb"%>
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
                  <td width="395" valign="top">|36505|This task has been completed.|</td>
                  <td width="25" ><img src="" width="25" height="1"></td>
                </tr>
                <tr>
                  <td>&nbsp;</td>
                  <td colspan="3" ><b><%=row("ClientName")%>
                    <br />
                    </b><%=row("ProjectNumber")%>&nbsp;<%=row("ProjectName")%>
                    <br />
                    <a href="<%=projectLink%>">|36507|Click here to view this project.|</a><br />
                    <br />
                    <b><%=row("TaskName")%></b><br />
                    <%=u.DateFormat(row("PlanStart"),EmailBase.dateFormat.LongFormat)%><br />
                    |36503|ETC|: <%=row("ETCHours")%> <%If row("Milestone") = True Then response.write("|36504|Milestone|")%><br /><br />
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
