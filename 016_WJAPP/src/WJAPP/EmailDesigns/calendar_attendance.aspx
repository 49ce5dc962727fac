<%@ Page language="vb" autoeventwireup="false" inherits="WJAPP.EmailDesigns.calendar_attendance" codebehind="calendar_attendance.aspx.vb" %>
<%@ import namespace="System.IO" %>
<%@ import namespace="System.Web.UI" %>
<%@ import namespace="System.Data" %>
<%
Dim url, url2 As String
Dim td_left As String = "<td class='wjrs-label' valign=""top"">"
If Me.timeOnly Then 
url = "<a href='" & Me.appLink(, Me.key, , , , , , False) & "'>" & emailHeading & "</a>"
%>
<!-- #include file="../web2/inc/inc_stylessl.aspx"-->
</head>
<!-- #include file="inc/debug.aspx"-->
<body bgcolor="#FFFFFF" leftmargin="5" topmargin="5" marginwidth="5" marginheight="5">
<!-- #include file="inc/table_head.aspx"-->
                <tr>
                  <td width="5" ><img src="" width="5" height="1"></td>
                  <td width="360" valign="top" colspan="2" class="wjrs-value"></td>
                </tr>
                <%=td_left%><%=url%></td>
                </tr>
                </tr>
                <%If startTime <> "" Then%>
                <%=td_left%><%=startTimeLabel%></td>
                  <td class="wjrs-value"><%=startTime%></td>
                </tr>
                <%End If%>
                <%If endTime <> "" Then%>
                <%=td_left%><%=endTimeLabel%></td>
                  <td colspan="2" class="wjrs-value"><%=endTime%></td>
                </tr>
                <%End If%>

            <%End If%>


<!-- #include file="inc/table_foot.aspx"-->
