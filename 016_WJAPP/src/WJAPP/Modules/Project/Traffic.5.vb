' Serves two remote calls on the Traffic handler: a task search and a save of publish-calendar
' settings. searchTasks loads the filter key lists into # temp tables and then runs
' sptTaskUserSearchTaskListRM twice. The first run covers the requested date range and the second
' covers an overdue window before it, and each result is added to the response as a named table.
' saveData can merge option fields into a calendar's stored criteria, writes the criteria through
' sptPublishCalendarUpdate, reports any new key in a keyMap and rebuilds the calendar's security
' group rows. Both methods return the prepared response at once, with no database work, when
' initRequest returns False.
#Region " Imports "

Imports System.Data.SqlClient

Imports com.TheSilentGroup.Fluorine
Imports AuthorizeNet
Imports GALTEVIO.Framework.Converters

#End Region

Namespace WJAPP.Modules.Project

    Partial Public Class Traffic
        Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " API "

        ''' <summary>
        ''' Returns two tables built from the same filters: "table" for the requested range and
        ''' "overdueTasks" for the window before it. The steps must run in this order, because the
        ''' temp tables have to exist before the procedure is called.
        ''' </summary>
        Public Function searchTasks(ByVal request As ASObject) As ASObject

            ' When initRequest returns False the response is returned as it stands and nothing
            ' below runs.
            If Not Me.initRequest(request, True, False) Then

                Return Me.response

            Else

                Dim searchOptions As ASObject = parms.Item("searchOptions")
                ' Project and activity status keys are split on commas as they arrive. The
                ' department, office, service and team lists below are pipe-separated and get
                ' extra handling first.
                Dim projectStatusKeyList As String = u.OverrideBlank(parms.Item("ProjectStatusKeys"), "")
                Dim activityStatusKeyList As String = u.OverrideBlank(parms.Item("ActivityStatusKeys"), "")
                Dim departmentKeyList As String = u.OverrideBlank(parms.Item("DepartmentKeys"), "")
                Dim officeKeyList As String = u.OverrideBlank(parms.Item("OfficeKeys"), "")
                Dim serviceKeyList As String = u.OverrideBlank(parms.Item("ServiceKeys"), "")
                Dim teamKeyList As String = u.OverrideBlank(parms.Item("teamKeys"), "")

                ' A trailing pipe is dropped so the list passed to the procedure later does not
                ' end in a separator; for example "3|5|" becomes "3|5".
                If departmentKeyList.EndsWith("|") Then departmentKeyList = departmentKeyList.Remove(departmentKeyList.Length - 1)
                If officeKeyList.EndsWith("|") Then officeKeyList = officeKeyList.Remove(officeKeyList.Length - 1)
                If serviceKeyList.EndsWith("|") Then serviceKeyList = serviceKeyList.Remove(serviceKeyList.Length - 1)
                If teamKeyList.EndsWith("|") Then teamKeyList = teamKeyList.Remove(teamKeyList.Length - 1)

                ' SQL Server drops a # temp table when the session that created it ends, so the
                ' connection has to stay open from the create statements through both procedure
                ' calls. The Finally block restores AutoCloseConnection even when a step throws.
                d.AutoCloseConnection = False
                Try
                d.RemoveParameters(False)

                Dim sql As String
                Dim keyValue As Integer

                'ProjectStatusKeyList
                sql = "create table #projectStatusKeys (ProjectStatusKey int null)"
                ' Each temp table is created even when its list is empty, so it exists whether or
                ' not any keys were sent.
                d.ExecNonQuery(CommandType.Text, sql, True)

                Dim projectStatusKeys As Array
                If Len(projectStatusKeyList) > 0 Then
                    projectStatusKeys = projectStatusKeyList.Split(","c)
                    For i = 0 To projectStatusKeys.Length - 1
                        ' Blank entries and anything Integer.TryParse rejects are skipped, and
                        ' only the parsed integer is written into the insert. For example "4,x,7"
                        ' inserts the rows 4 and 7.
                        If u.OverrideBlank(projectStatusKeys(i)).Length > 0 AndAlso Integer.TryParse(u.OverrideBlank(projectStatusKeys(i)), keyValue) Then
                            sql = "insert #projectStatusKeys (ProjectStatusKey) "
                            sql += " values (" & keyValue.ToString & ") "
                            d.ExecNonQuery(CommandType.Text, sql, True)
                        End If
                    Next
                End If

                'ActivityStatusKeyList
                sql = "create table #activityStatusKeys (ActivityStatusKey int null)"
                d.ExecNonQuery(CommandType.Text, sql, True)

                Dim taskStatusKeys As Array
                If Len(activityStatusKeyList) > 0 Then
                    taskStatusKeys = activityStatusKeyList.Split(","c)
                    For i = 0 To taskStatusKeys.Length - 1
                        ' Same filtering as the project status loop. keyValue is shared by every
                        ' loop, but it is only inserted right after a successful parse, so a stale
                        ' value is never written.
                        If u.OverrideBlank(taskStatusKeys(i)).Length > 0 AndAlso Integer.TryParse(u.OverrideBlank(taskStatusKeys(i)), keyValue) Then
                            sql = "insert #activityStatusKeys (ActivityStatusKey) "
                            sql += " values (" & keyValue.ToString & ") "
                            d.ExecNonQuery(CommandType.Text, sql, True)
                        End If
                    Next
                End If

                ' department
                sql = "create table #departmentKeys (DepartmentKey int null)"
                d.ExecNonQuery(CommandType.Text, sql, True)

                Dim departmentKeys As Array
                If Len(departmentKeyList) > 0 Then
                    ' After this line the list is split on commas. The rewritten list, not the raw
                    ' input, is also what @DepartmentKeys receives later; the office, service and
                    ' team blocks follow the same pattern.
                    departmentKeyList = u.Replace(u.Replace(departmentKeyList, "||", "|"), "|", ",")
                    departmentKeys = departmentKeyList.Split(","c)
                    For i = 0 To departmentKeys.Length - 1
                        If u.OverrideBlank(departmentKeys(i)).Length > 0 AndAlso Integer.TryParse(u.OverrideBlank(departmentKeys(i)), keyValue) Then
                            sql = "insert #departmentKeys (DepartmentKey) "
                            sql += " values (" & keyValue.ToString & ") "
                            d.ExecNonQuery(CommandType.Text, sql, True)
                        End If
                    Next
                End If

                ' office
                sql = "create table #officeKeys (OfficeKey int null)"
                d.ExecNonQuery(CommandType.Text, sql, True)

                Dim officeKeys As Array
                If Len(officeKeyList) > 0 Then
                    officeKeyList = u.Replace(u.Replace(officeKeyList, "||", "|"), "|", ",")
                    officeKeys = officeKeyList.Split(","c)
                    For i = 0 To officeKeys.Length - 1
                        If u.OverrideBlank(officeKeys(i)).Length > 0 AndAlso Integer.TryParse(u.OverrideBlank(officeKeys(i)), keyValue) Then
                            sql = "insert #officeKeys (OfficeKey) "
                            sql += " values (" & keyValue.ToString & ") "
                            d.ExecNonQuery(CommandType.Text, sql, True)
                        End If
                    Next
                End If

                ' service
                sql = "create table #serviceKeys (ServiceKey int null)"
                d.ExecNonQuery(CommandType.Text, sql, True)

                Dim serviceKeys As Array
                If Len(serviceKeyList) > 0 Then
                    serviceKeyList = u.Replace(u.Replace(serviceKeyList, "||", "|"), "|", ",")
                    serviceKeys = serviceKeyList.Split(","c)
                    For i = 0 To serviceKeys.Length - 1
                        If u.OverrideBlank(serviceKeys(i)).Length > 0 AndAlso Integer.TryParse(u.OverrideBlank(serviceKeys(i)), keyValue) Then
                            sql = "insert #serviceKeys (ServiceKey) "
                            sql += " values (" & keyValue.ToString & ") "
                            d.ExecNonQuery(CommandType.Text, sql, True)
                        End If
                    Next
                End If

                ' team
                sql = "create table #teamKeys (TeamKey int null)"
                d.ExecNonQuery(CommandType.Text, sql, True)

                Dim teamKeys As Array
                If Len(teamKeyList) > 0 Then
                    teamKeyList = u.Replace(u.Replace(teamKeyList, "||", "|"), "|", ",")
                    teamKeys = teamKeyList.Split(","c)
                    For i = 0 To teamKeys.Length - 1
                        If u.OverrideBlank(teamKeys(i)).Length > 0 AndAlso Integer.TryParse(u.OverrideBlank(teamKeys(i)), keyValue) Then
                            sql = "insert #teamKeys (TeamKey) "
                            sql += " values (" & keyValue.ToString & ") "
                            d.ExecNonQuery(CommandType.Text, sql, True)
                        End If
                    Next
                End If

                ' Parameters are cleared again so nothing from the inserts carries into the
                ' procedure call. Now.ToShortDateString is passed as the fallback for a missing
                ' startDate or endDate.
                d.RemoveParameters(False)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@StartDate", u.OverrideBlank(parms.Item("startDate"), Now.ToShortDateString), 0, 0)
                d.AddParameter("@EndDate", u.OverrideBlank(parms.Item("endDate"), Now.ToShortDateString), 0, 0)
                d.AddParameter("@SearchText", u.DBValue(parms.Item("searchText")), 0, 0)
                d.AddParameter("@OtherPeoplesTasks", u.OverrideBlank(parms.Item("otherPeoplesTasks"), 0, ""), 0, 0)
                d.AddParameter("@CompletedPredecessors", u.OverrideBlank(parms.Item("completedPredecessors"), 0, ""), 0, 0)
                d.AddParameter("@UnassignedTasks", u.OverrideBlank(parms.Item("unassignedTasks"), 0, ""), 0, 0)
                d.AddParameter("@GLCompanyKey", u.OverrideBlank(searchOptions("GLCompanyKey"), 0, ""), 0, 0)
                d.AddParameter("@OnlyTasksWithOpenToDos", u.OverrideBlank(parms.Item("onlyTasksWithOpenToDos"), 0, ""), 0, 0)
                d.AddParameter("@ProjectStatusKeys", u.DBValue(projectStatusKeyList), 0, 0)
                d.AddParameter("@ActivityStatusKeys", u.DBValue(activityStatusKeyList), 0, 0)
                d.AddParameter("@DepartmentKeys", u.DBValue(departmentKeyList), 0, 0)
                d.AddParameter("@OfficeKeys", u.DBValue(officeKeyList), 0, 0)
                d.AddParameter("@ServiceKeys", u.DBValue(serviceKeyList), 0, 0)
                d.AddParameter("@TeamKeys", u.DBValue(teamKeyList), 0, 0)
                ' 0 selects the regular search. The second call below repeats every filter but
                ' sets this flag to 1.
                d.AddParameter("@PullOverDueAssignments", 0L, 0, 0)

                addTable(d.ExecuteDataTable("sptTaskUserSearchTaskListRM"), "table", "")

                ' thisMonth holds today's date, not the start of a month. The overdue window
                ' begins on the same day two months earlier and ends the day before the requested
                ' startDate.
                Dim thisMonth As Date = Me.Today
                Dim monthStart As Date = thisMonth.AddMonths(-2)
                ' CDate parses the startDate text with the current culture. If startDate lies more
                ' than two months before today, this end date falls before monthStart.
                Dim monthEnd As Date = CDate(u.OverrideBlank(parms.Item("startDate"), Now.ToShortDateString)).AddDays(-1)

                ' clear parameters
                d.RemoveParameters(False)
                ' Only the two dates and @PullOverDueAssignments differ from the first call; all
                ' other parameters must stay in step with it.
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@StartDate", monthStart.ToShortDateString, 0, 0)
                d.AddParameter("@EndDate", monthEnd.ToShortDateString, 0, 0)
                d.AddParameter("@SearchText", u.DBValue(parms.Item("searchText")), 0, 0)
                d.AddParameter("@OtherPeoplesTasks", u.OverrideBlank(parms.Item("otherPeoplesTasks"), 0, ""), 0, 0)
                d.AddParameter("@CompletedPredecessors", u.OverrideBlank(parms.Item("completedPredecessors"), 0, ""), 0, 0)
                d.AddParameter("@UnassignedTasks", u.OverrideBlank(parms.Item("unassignedTasks"), 0, ""), 0, 0)
                d.AddParameter("@GLCompanyKey", u.OverrideBlank(searchOptions("GLCompanyKey"), 0, ""), 0, 0)
                d.AddParameter("@OnlyTasksWithOpenToDos", u.OverrideBlank(parms.Item("onlyTasksWithOpenToDos"), 0, ""), 0, 0)
                d.AddParameter("@ProjectStatusKeys", u.DBValue(projectStatusKeyList), 0, 0)
                d.AddParameter("@ActivityStatusKeys", u.DBValue(activityStatusKeyList), 0, 0)
                d.AddParameter("@DepartmentKeys", u.DBValue(departmentKeyList), 0, 0)
                d.AddParameter("@OfficeKeys", u.DBValue(officeKeyList), 0, 0)
                d.AddParameter("@ServiceKeys", u.DBValue(serviceKeyList), 0, 0)
                d.AddParameter("@TeamKeys", u.DBValue(teamKeyList), 0, 0)
                d.AddParameter("@PullOverDueAssignments", 1L, 0, 0)
                ' This second result is stored under "overdueTasks", next to the first result
                ' under "table".
                addTable(d.ExecuteDataTable("sptTaskUserSearchTaskListRM"), "overdueTasks", "")

                ' setResponse runs before the Finally block, so the connection setting is restored
                ' after the response is built.
                Return setResponse()

                Finally
                    d.AutoCloseConnection = True
                End Try

            End If

        End Function

        ''' <summary>
        ''' Saves one publish calendar. A key of zero or below stands for a calendar not yet stored,
        ''' and in that case the stored key comes back in data "keyMap".
        ''' </summary>
        Public Function saveData(ByVal request As ASObject) As ASObject

            If Not Me.initRequest(request, True, False) Then

                Return Me.response

            Else

                Dim serializer As WJsonSerializer = New WJsonSerializer
                Dim criteria As ASObject = parms.Item("criteria")
                ' The calendar key is read from the criteria object itself, not from a separate
                ' parameter.
                Dim publishCalendarKey As Long = u.OverrideBlank(criteria("PublishCalendarKey"), 0, "")
                Dim publishOptionsOnly As Boolean = u.OverrideBlank(parms.Item("publishOptionsOnly"), False, "")
                Dim serializedCriteria As String = ""

                Dim actualKeyMap As New ASObject
                Dim securityGroupKeys As Array

                ' ******************
                ' update standard calendar values
                ' ******************
                If publishOptionsOnly And u.OverrideBlank(publishCalendarKey) > 0 Then
                    ' Only the option fields are laid over the stored criteria, and every other
                    ' stored entry is kept. The merged object then replaces criteria for the rest
                    ' of the method.
                    d.RemoveParameters(False)
                    d.AddParameter("@PublishCalendarKey", publishCalendarKey, 0, 0)

                    ' This branch needs a positive key, because it reads the stored row and
                    ' deserializes its Criteria column.
                    Dim row As DataRow = d.ExecuteDataRow("sptPublishCalendarGet")
                    Dim originalCriteria As ASObject = serializer.DeserializeObject(u.OverrideBlank(row.Item("Criteria")))

                    originalCriteria("PublishCalendarName") = u.OverrideBlank(criteria("PublishCalendarName"))
                    originalCriteria("ShowInPersonalCalendars") = u.OverrideBlank(criteria("ShowInPersonalCalendars"), 0, "")
                    originalCriteria(INCLUDE_PROJECTS) = u.OverrideBlank(criteria(INCLUDE_PROJECTS), 1, "")
                    ' The three name length limits are copied only when
                    ' hasCustomization("nameLengthLimit") is True, with defaults of 100, 500 and
                    ' 200. Otherwise the stored limits stay as they were.
                    If Me.hasCustomization("nameLengthLimit") Then
                        originalCriteria("ProjectNameLength") = u.OverrideBlank(criteria("ProjectNameLength"), 100, "")
                        originalCriteria("TaskNameLength") = u.OverrideBlank(criteria("TaskNameLength"), 500, "")
                        originalCriteria("TimelineNameLength") = u.OverrideBlank(criteria("TimelineNameLength"), 200, "")
                    End If
                    originalCriteria(INCLUDE_SUMMARY_TASKS) = u.convertBoolean(criteria(INCLUDE_SUMMARY_TASKS), False)
                    originalCriteria(INCLUDE_DETAIL_TASKS) = u.convertBoolean(criteria(INCLUDE_DETAIL_TASKS), False)
                    originalCriteria(USE_END_DATES) = u.convertBoolean(criteria(USE_END_DATES), False)
                    originalCriteria(SHOW_PROJECT_NUMBERS) = u.convertBoolean(criteria(SHOW_PROJECT_NUMBERS), False)
                    originalCriteria(SHOW_PROJECT_NAMES) = u.convertBoolean(criteria(SHOW_PROJECT_NAMES), False)
                    ' SecurityGroupKeys is copied into the merged object so the split below still
                    ' finds it.
                    originalCriteria("SecurityGroupKeys") = u.OverrideBlank(criteria("SecurityGroupKeys"))

                    criteria = originalCriteria
                End If

                ' The group list is split off and removed before serializing, so it is kept only
                ' as tPublishCalendarSecurity rows and never in the stored Criteria. An empty list
                ' splits into one empty entry, and IsNumeric later skips that entry.
                securityGroupKeys = u.OverrideBlank(criteria("SecurityGroupKeys")).Split(","c)
                criteria.Remove("SecurityGroupKeys")
                ' Dates inside the criteria are written in the fixed pattern yyyy-MM-ddTHH:mm:ss,
                ' so the text does not depend on the server culture.
                serializedCriteria = serializer.SerializeASObject(criteria, "yyyy'-'MM'-'dd'T'HH':'mm':'ss")

                d.RemoveParameters(False)
                ' A negative key is sent as 0, so every unsaved calendar reaches the procedure
                ' with the same key value.
                d.AddParameter("@PublishCalendarKey", IIf(publishCalendarKey < 0, 0, publishCalendarKey), 0, 0)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@PublishCalendarName", criteria("PublishCalendarName"), 0, 0)
                d.AddParameter("@Criteria", serializedCriteria, 0, 0)
                d.ExecNonQuery("sptPublishCalendarUpdate")

                ' For a new calendar the keyMap pairs the key the caller sent with d.ReturnValue,
                ' so the caller can swap in the stored key.
                If publishCalendarKey <= 0 Then
                    actualKeyMap("OldKey") = publishCalendarKey
                    actualKeyMap("NewKey") = d.ReturnValue
                    data.Item("keyMap") = actualKeyMap
                End If

                ' From here on the key is d.ReturnValue for both new and existing calendars, and
                ' that value is what the security rows use.
                publishCalendarKey = d.ReturnValue

                ' ******************
                ' update calendar security
                ' ******************
                d.RemoveParameters(False)
                ' clean out all the PublishCalendarSecurity records
                d.ExecNonQuery(CommandType.Text, "DELETE tPublishCalendarSecurity WHERE PublishCalendarKey = " & publishCalendarKey, True)
                ' The calendar's security rows are always deleted first and rebuilt only when
                ' ShowInPersonalCalendars is non-zero, so turning that option off leaves no rows.
                ' Entries that IsNumeric rejects are skipped.
                If u.OverrideBlank(criteria("ShowInPersonalCalendars"), 0, "") <> 0 Then
                    For Each securityGroupKey As Object In securityGroupKeys
                        If IsNumeric(securityGroupKey) Then
                            Dim sql As String = "INSERT tPublishCalendarSecurity (PublishCalendarKey, SecurityGroupKey) VALUES (" & publishCalendarKey.ToString & ", " & securityGroupKey.ToString & ")"
                            d.ExecNonQuery(CommandType.Text, sql, True)
                        End If
                    Next
                End If

                ' The response carries the keyMap only when a new calendar was created.
                Return setResponse()

            End If

        End Function

#End Region


    End Class

End Namespace
