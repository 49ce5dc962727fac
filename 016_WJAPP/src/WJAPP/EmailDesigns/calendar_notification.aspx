<%@ Page language="vb" autoeventwireup="false" inherits="WJAPP.EmailDesigns.calendar_notification" codebehind="calendar_notification.aspx.vb" %>
<%@ import namespace="System.IO" %>
<%@ import namespace="System.Web.UI" %>
<%@ import namespace="System.Data" %>
<%@ import namespace="com.TheSilentGroup.Fluorine" %>
<%
  Dim td_left As String = "<td class='wjrs-label' valign=""top"">"
%>
<!-- #include file="../web2/inc/inc_stylessl.aspx"-->
</head>
<!-- #include file="inc/debug.aspx"-->
<body bgcolor="#FFFFFF" leftmargin="5" topmargin="5" marginwidth="5" marginheight="5">
<!-- #include file="inc/table_head.aspx"-->
                <tr>
                  <td width="5" ><img src="../inc/spacer.gif" width="5" height="1"></td>
                  <td width="350" valign="top" class="wjrs-value"><%=emailHeading%></td>
                  <td width="5" ><img src="../inc/spacer.gif" width="1" height="1"></td>
                </tr>
                <%=td_left%><%=Server.HtmlEncode(Convert.ToString(row("Subject")))%></td>
                  <td width="25" ><img src="../inc/spacer.gif" width="25" height="1"></td>
                </tr>
                <%If sUserEventStart <> "" Then%>
                <%=td_left%>|36519|User Time:|&nbsp;</td>
                  <td width="400" colspan="2" class="wjrs-value">(<%=sUserEventStart%>) - (<%=sUserEventEnd%>)</td>
                </tr>
                <%End If%>
                <%=td_left%>|36520|Location:|&nbsp;</td>
                  <td class="wjrs-value"><%=Server.HtmlEncode(Convert.ToString(row("Location")))%></td>
                </tr>
                <%If publicCalendarName <> "" Then%>
                <%=td_left%>|41748|Public Calendar:|&nbsp;</td>
                  <td class="wjrs-value"><%=publicCalendarName%></td>
                </tr>
                <%End If%>
                <%If projectNumberName <> "" Then%>
                <%=td_left%>|39123|Project:|&nbsp;</td>
                  <td class="wjrs-value"><%=projectNumberName%></td>
                </tr>
                <%End If%>
                <%If u.OverrideDBBool(row("ContactUserKey")) Then%>
                <%=td_left%>|34014|Company Name:|&nbsp;</td>
                  <td class="wjrs-value"><%=companyName%></td>
                </tr>
                <%=td_left%>|34016|Contact Name:|&nbsp;</td>
                  <td class="wjrs-value"><%=contactName%></td>
                </tr>
                <%=td_left%>|34015|Contact Phone:|&nbsp;</td>
                  <td class="wjrs-value"><%=phone%></td>
                </tr>
                <%=td_left%>|34017|Contact Email:|&nbsp;</td>
                  <td class="wjrs-value"><%=email%></td>
                </tr>
                <%=td_left%>|34018|Contact Address:|&nbsp;</td>
                  <td class="wjrs-value"><%=address%></td>
                </tr>
                <%end if%>
                <%=td_left%>|36521|Meeting Attendees:|&nbsp;</td>
                  <td class="wjrs-value"><%=attendees%></td>
                </tr>
                <%If resources <> "" Then%>
                <%=td_left%>|36522|Meeting Resources:|&nbsp;</td>
                  <td class="wjrs-value"><%=resources%></td>
                </tr>
                <%End If%>
                <%=td_left%>|33212|Description:|&nbsp;</td>
                  <td colspan="2" class="wjrs-value"><%=row("ActualDescription")%></td>
                </tr>
                <%If dtAtt.Rows.Count > 0 Then%>
                <%=td_left%>|44428|Attachments:|&nbsp;</td>
                  <td colspan="2" class="wjrs-value"><%
                    dim rowAtt As DataRow
                    dim attLink As String
                    For Each rowAtt in dtAtt.Rows
                            attLink = appLink("details.attachment", rowAtt("AttachmentKey"))
                          %>
                        <a href="<%=attLink %>"><img src="../inc/spacer.gif" width="10" height="1"><img src="../images/email_attach.gif" border="0" alt="|29472|Attachment|"> <%=Server.HtmlEncode(Convert.ToString(rowAtt("AttachmentFileName")))%></a><br><%
                    Next%></td>
                </tr>
                <%End If%>
                <%=td_left%>|33218|Categories:|&nbsp;</td>
                  <td colspan="2" class="wjrs-value"><%=Server.HtmlEncode(Convert.ToString(row("Category")))%></td>
                </tr>
                <%If Not meetingCancelled Then%>
                <%=td_left%>|36524|Additional Information:|&nbsp;</td>
                  <td colspan="2" class="wjrs-value"><%=approveLink%></td>
                </tr>
                <%End If%>
<!-- #include file="inc/table_foot.aspx"-->
