<%@ Page language="vb" autoeventwireup="false" inherits="WJAPP.EmailDesigns.assignment_notification" codebehind="assignment_notification.aspx.vb"%>
<%@ import namespace="System.IO" %>
<%@ import namespace="System.Web.UI" %>
<%@ import namespace="System.Data" %>
<%@ import namespace="com.TheSilentGroup.Fluorine" %>
<%
  Dim td_left As String = "<td valign=""top"" width=25%" & ">"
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
                <tr>
                  <td>&nbsp;</td>
                  <td colspan="3"><b><%=rowProject("ClientName")%>
                    <br />
                    </b><%=rowProject("ProjectNumber")%>&nbsp;<%=rowProject("ProjectName")%>
                    <br />
                    <% 
                    if servicesOnly then
                    %>
                    <a href="<%=projectLink%>">|36502|Click here to view this project.|</a>
                    <%
                    else
                    %>
                    <% 
                      dim colors as new htmlColors()
                      Dim rowColor As DataRowView
                      dim CssClass,cssClass2 as string
                      cssClass=""
                      cssClass2=""
                      dim columnCount,colspan as integer
                      columnCount=0
                      colspan=2
                      dv.rowfilter=""
                      if ampmEmail then
                        columnCount=1
                      end if
                      %><table width="<%=Report_Width%>"><tr><% 
                      For Each rowColor In dv
                        columnCount=columnCount+1
                        if cssClass=colors.Normal_Row_Color then
                          cssClass=colors.Alternating_Row_Color
                        else
                          cssClass=colors.Normal_Row_Color
                        end if
                        if cssClass2=colors.Cell_Highlight_Normal then
                          cssClass2=colors.Cell_Highlight_Alternative
                        else
                          cssClass2=colors.Cell_Highlight_Normal
                        end if
                        %>
                    <%=td_left%><b><%=dvw(rowColor, "TaskName")%></b><br />
                        <%=u.DateFormat(dvw(rowColor, "Planstart"),EmailBase.dateFormat.LongFormat)%><br /><%=dvw(rowColor, "PlanStartTime")%><br />
                        |36503|ETC|: <%=dvw(rowColor, "ETCHours")%><br />
                        <%If u.DBBool(dvw(rowColor, "Milestone")) Then
                            Response.Write("|36504|Milestone|")
                          End If%><br />
                        </td>
                    <%
                      If columnCount=4 Then
                        colspan=4
                      end if
                      if columnCount=4 Then
                        columncount=0
                    %></tr><tr><% 
                      end if
                    Next
                    if columnCount<>0 then
                      response.write("<td  colspan=" & columnCount & ">&nbsp;</td></tr>")
                    end if
                    %> </table><% end if %>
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
