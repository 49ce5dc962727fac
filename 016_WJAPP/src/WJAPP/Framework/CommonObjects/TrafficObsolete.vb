' Builds and runs the task query behind a traffic calendar, returning each scheduled task with its
' project, summary task, client, status and campaign details. getTrafficCalendarTasks reads a
' Criteria object and appends a WHERE clause piece by piece, one per filter that is set. It then
' adds an optional team join, the WHERE clause and an ORDER BY chosen by GroupBy. safeKeyList
' keeps only numeric entries of each comma-separated key list before it is placed inside an IN
' clause. restrictToGLCompany runs its own lookup while the WHERE clause is being built, so it
' runs before the main query.
Imports com.TheSilentGroup.Fluorine

Imports WJAPI.Framework

Namespace WJAPP.Framework.CommonObjects

    Public Class TrafficObsolete
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        Public Const INCLUDE_PROJECTS As String = "IncludeProjects"
        Public Const INCLUDE_SUMMARY_TASKS As String = "IncludeSummaryTasks"
        Public Const INCLUDE_DETAIL_TASKS As String = "IncludeDetailTasks"
        Public Const USE_END_DATES As String = "UseEndDates"
        Public Const SHOW_PROJECT_NUMBERS As String = "ShowProjectNumbers"

        ''' <summary>
        ''' If initRequest fails, its response is returned unchanged; otherwise the method returns
        ''' the task rows, or an error entry when there are too many rows.
        ''' </summary>
        Public Function getTrafficCalendarTasks(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then
                Return response
            Else


                Dim criteria As ASObject = parms("Criteria")

                ' Numeric filters get 0 as their OverrideBlank fallback, and every filter below
                ' ignores a value of 0. The plural Keys fields are strings handed to safeKeyList.
                Dim clientKey As Int64 = OverrideBlank(criteria("ClientKey"), 0, "")
                Dim clientKeys As String = OverrideBlank(criteria("ClientKeys"))
                Dim accountManagerKey As Int64 = OverrideBlank(criteria("UserKey"), 0, "")
                Dim accountManagerKeys As String = OverrideBlank(criteria("UserKeys"))
                Dim statusKey As Int64 = OverrideBlank(criteria("ProjectStatusKey"), 0, "")
                ' When no DateRangeType is given it falls back to 1, which filters on PlanStart.
                Dim dateType As Byte = OverrideBlank(criteria("DateRangeType"), 1, "")
                ' These fallback bounds are the same values tested below, so the date filter
                ' applies only when the caller moves at least one bound.
                Dim taskStartDate As String = OverrideBlank(criteria("TaskStartDate"), #1/2/1900#, "")
                Dim taskEndDate As String = OverrideBlank(criteria("TaskEndDate"), #1/1/2079#, "")
                Dim visibleToClient As Integer = OverrideBlank(criteria("VisibleToClient"), 0, "")
                Dim priority As Integer = OverrideBlank(criteria("Priority"), 0, "")
                Dim uncompletedTasks As Integer = OverrideBlank(criteria("UncompletedTasks"), 0, "")
                Dim completedTasks As Integer = OverrideBlank(criteria("CompletedTasks"), 0, "")
                Dim assignedUserKey As Int64 = OverrideBlank(criteria("AssignedUserKey"), 0, "")
                Dim assignedUserKeys As String = OverrideBlank(criteria("AssignedUserKeys"))
                Dim serviceKey As Int64 = OverrideBlank(criteria("ServiceKey"), 0, "")
                Dim taskStatus As Int64 = OverrideBlank(criteria("TaskStatus"), 0, "")
                Dim predecessorsComplete As Integer = OverrideBlank(criteria("PredecessorsComplete"), 0, "")
                Dim campaignKey As Int64 = OverrideBlank(criteria("CampaignKey"), 0, "")
                Dim projectKey As Int64 = OverrideBlank(criteria("ProjectKey"), 0, "")
                Dim officeKey As Int64 = OverrideBlank(criteria("OfficeKey"), 0, "")
                Dim taskNameContains As String = OverrideBlank(criteria("TaskNameContains"), "")
                Dim onlyOpenActivities As Int64 = OverrideBlank(criteria("OnlyOpenActivities"), 0, "")
                Dim projectTypeKeys As String = OverrideBlank(criteria("ProjectTypeKeys"))
                Dim teamKeys As String = OverrideBlank(criteria("TeamKeys"))
                Dim timelineSegmentKeys As String = OverrideBlank(criteria("TimelineSegmentKeys"))
                Dim groupBy As Int64 = OverrideBlank(criteria("GroupBy"), 0, "")


                ' Project type, team and timeline segment lists arrive pipe-delimited. For example
                ' "3|5||7|" loses its trailing pipe, then "||" collapses, giving "3|5|7" and
                ' finally "3,5,7", the comma form that safeKeyList splits.
                If projectTypeKeys.EndsWith("|") Then
                    projectTypeKeys = projectTypeKeys.Remove(projectTypeKeys.Length - 1)
                End If

                If teamKeys.EndsWith("|") Then
                    teamKeys = teamKeys.Remove(teamKeys.Length - 1)
                End If

                If timelineSegmentKeys.EndsWith("|") Then
                    timelineSegmentKeys = timelineSegmentKeys.Remove(timelineSegmentKeys.Length - 1)
                End If

                If Len(projectTypeKeys) > 0 Then
                    ' Replace works on non-overlapping pairs, so a run of three pipes still leaves
                    ' "||", which becomes ",,". The empty entry is dropped later because it fails
                    ' to parse in safeKeyList.
                    projectTypeKeys = Replace(Replace(projectTypeKeys, "||", "|"), "|", ",")
                End If

                If Len(teamKeys) > 0 Then
                    teamKeys = Replace(Replace(teamKeys, "||", "|"), "|", ",")
                End If

                If Len(timelineSegmentKeys) > 0 Then
                    timelineSegmentKeys = Replace(Replace(timelineSegmentKeys, "||", "|"), "|", ",")
                End If

                ' Every query is limited to scheduled tasks of type 2 in the caller's company. The
                ' optional filters below are all ANDed onto this base.
                Dim sqlWhere As String = " WHERE t.TaskType = 2 and t.ScheduleTask = 1 and p.CompanyKey = " & CompanyKey

                If clientKey > 0 Then
                    sqlWhere &= " AND p.ClientKey = " & clientKey.ToString
                End If

                ' Client, account manager and assigned user lists are used as given, with no pipe
                ' conversion, so only comma-separated entries survive safeKeyList.
                If clientKeys.Length > 0 Then
                    sqlWhere &= " AND p.ClientKey IN (" & safeKeyList(clientKeys) & ")"
                End If

                If accountManagerKey > 0 Then
                    sqlWhere &= " AND p.AccountManager = " & accountManagerKey.ToString
                End If

                If accountManagerKeys.Length > 0 Then
                    sqlWhere &= " AND p.AccountManager IN (" & safeKeyList(accountManagerKeys) & ")"
                End If

                If projectTypeKeys.Length > 0 Then
                    sqlWhere &= " AND p.ProjectTypeKey in (" & safeKeyList(projectTypeKeys) & ")"
                End If

                ' statusKey has three meanings: a positive value matches one status, -1 and -2 use
                ' the project's Active flag, and 0 adds no filter.
                If statusKey > 0 Then
                    sqlWhere &= " AND p.ProjectStatusKey = " & statusKey.ToString
                End If

                If statusKey = -1 Then
                    'This means active projects
                    sqlWhere &= " AND p.Active = 1 "
                End If

                If statusKey = -2 Then
                    'This means inactive projects
                    sqlWhere &= " AND p.Active = 0 "
                End If

                ' Only type 1 (plan start) and type 3 (overlap) are chosen here; any other
                ' dateType adds no date filter even when the bounds are set.
                If taskStartDate > #1/2/1900# Or taskEndDate < #1/1/2079# Then

                    Select Case dateType

                        Case 1
                            sqlWhere &= getSQLDateRange(taskStartDate, taskEndDate, "t.PlanStart", True)
                        Case 2
                            sqlWhere &= getSQLDateRange(taskStartDate, taskEndDate, "t.PlanComplete", True)
                        Case 3
                            ' Overlap test: a task spanning days 10–20 matches a range of days
                            ' 15–30, because 10 <= 30 and 20 >= 15.
                            sqlWhere &= " AND t.PlanStart <= '" & getSQLDate(taskEndDate, False) & "' AND t.PlanComplete >= '" & getSQLDate(taskStartDate, False) & "'"
                    End Select


                End If

                If visibleToClient = 1 Then
                    sqlWhere &= " AND t.HideFromClient = 0" 'Return only tasks visible to clients
                End If

                If priority > 0 Then
                    sqlWhere &= " AND t.Priority = " & priority.ToString
                End If

                ' The completion filter applies only when exactly one of the two flags is set.
                ' With both set or neither set, tasks of every completion state are returned.
                If uncompletedTasks > 0 And completedTasks = 0 Then
                    sqlWhere &= " AND t.PercComp < 100 "
                End If

                If completedTasks > 0 And uncompletedTasks = 0 Then
                    sqlWhere &= " AND t.PercComp = 100 "
                End If

                If assignedUserKey > 0 Then
                    ' Assignment filters go through tTaskUser, so a task with several assignees
                    ' still appears once, because IN does not multiply rows.
                    sqlWhere &= " AND t.TaskKey IN (SELECT TaskKey FROM tTaskUser (nolock) WHERE UserKey = " & assignedUserKey.ToString & ")"
                End If

                If assignedUserKeys.Length > 0 Then
                    sqlWhere &= " AND t.TaskKey IN (SELECT TaskKey FROM tTaskUser (nolock) WHERE UserKey IN (" & safeKeyList(assignedUserKeys) & "))"
                End If

                If serviceKey > 0 Then
                    ' Selects tasks assigned to any user who offers the given service, not tasks
                    ' tagged with that service.
                    sqlWhere &= " AND t.TaskKey IN (SELECT TaskKey FROM tTaskUser a (nolock) INNER JOIN tUserService s (nolock) ON a.UserKey = s.UserKey WHERE s.ServiceKey = " & serviceKey.ToString & ")"
                End If

                If taskStatus > 0 Then
                    sqlWhere &= " AND t.TaskStatus = " & taskStatus.ToString
                End If

                If predecessorsComplete = 1 Then
                    sqlWhere &= " AND t.PredecessorsComplete = 1"
                End If

                If campaignKey > 0 Then
                    'Return Only Tasks Related to the Selected Campaign
                    sqlWhere &= " AND p.CampaignKey = " & campaignKey.ToString
                End If

                If projectKey > 0 Then
                    'Return Only Tasks Related to the Selected Project
                    sqlWhere &= " AND p.ProjectKey = " & projectKey.ToString
                End If

                If officeKey > 0 Then
                    'Return Only Projects Related to the Selected Office
                    sqlWhere &= " AND p.OfficeKey = " & officeKey.ToString
                End If

                If timelineSegmentKeys.Length > 0 Then
                    'Return Only Tasks Related to the Selected Task Groups
                    sqlWhere &= " AND t.TimelineSegmentKey in (" & safeKeyList(timelineSegmentKeys) & ")"
                End If

                If taskNameContains.Length > 0 Then
                    'Return Only Tasks whose name contains the given text
                    sqlWhere &= " AND UPPER(t.TaskName) like '%" & taskNameContains.ToUpper.Replace("'", "''") & "%' "
                End If


                If onlyOpenActivities > 0 Then
                    ' Keeps tasks linked to at least one incomplete activity in the company. A
                    ' private activity counts only when it is assigned to the current user.
                    sqlWhere &= " AND t.TaskKey IN (SELECT EntityKey FROM tActivity a (nolock) INNER JOIN tActivityLink al (nolock) ON a.ActivityKey = al.ActivityKey "
                    sqlWhere &= " WHERE Entity = 'tTask' and a.Completed = 0 and a.CompanyKey = " & CompanyKey
                    sqlWhere &= " AND (ISNULL(a.Private, 0) = 0 OR (a.Private = 1 and a.AssignedUserKey = " & UserKey & "))" 'Private activities only for this user
                    sqlWhere &= ")"

                End If

                ' Runs a separate lookup before the main query. When the restriction is on, a
                ' project whose GLCompanyKey is null is treated as 0, so it must also appear in
                ' the user's access list.
                If restrictToGLCompany() Then
                    'Apply gl company restriction
                    sqlWhere &= vbCrLf & " AND ISNULL(p.GLCompanyKey, 0) IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey =" & UserKey & ") " & vbCrLf
                End If


                ' TaskColor and STaskColor fall back to 0 when there is no segment. The calendar
                ' start and end use the event times when ShowOnCalendar is 1, and the plan dates
                ' otherwise. A constraint code outside 1–7, or null, is named 'As Soon As
                ' Possible'. Columns starting with S come from the summary task through
                ' SummaryTaskKey and are null when there is none. The inner join to tProjectStatus
                ' drops tasks whose project status has no match.
                Dim sqlSelect As String = "SELECT	t.*,   " &
                                          "CASE       " &
                                          "WHEN ISNULL(t.TimelineSegmentKey, 0) > 0 THEN ts.SegmentColor       " &
                                          "ELSE 0   " &
                                          "END AS TaskColor,   " &
                                          "CASE t.ShowOnCalendar       " &
                                          "WHEN 1 THEN t.EventStart       " &
                                          "ELSE t.PlanStart   " &
                                          "END AS CalendarEventStart,   " &
                                          "CASE t.ShowOnCalendar       " &
                                          "WHEN 1 THEN t.EventEnd       " &
                                          "ELSE t.PlanComplete   " &
                                          "END AS CalendarEventEnd,   " &
                                          "CASE       " &
                                          "WHEN ISNULL(t.TaskConstraint, 0) = 1 THEN 'Must Start On'       " &
                                          "WHEN ISNULL(t.TaskConstraint, 0) = 2 THEN 'Must Finish On'       " &
                                          "WHEN ISNULL(t.TaskConstraint, 0) = 3 THEN 'Finish No Earlier Than'       " &
                                          "WHEN ISNULL(t.TaskConstraint, 0) = 4 THEN 'Finish No Later Than'       " &
                                          "WHEN ISNULL(t.TaskConstraint, 0) = 5 THEN 'Start No Earlier Than'       " &
                                          "WHEN ISNULL(t.TaskConstraint, 0) = 6 THEN 'Start no Later Than'       " &
                                          "WHEN ISNULL(t.TaskConstraint, 0) = 7 THEN 'Duration Of Project'       " &
                                          "Else 'As Soon As Possible'   " &
                                          "END AS TaskConstraintName," &
                                          "	t.PercComp as OrigPercComp, " &
                                          "t2.TaskName as STaskName, " &
                                          "t2.TaskID as STaskID, " &
                                          "t2.TaskKey as STaskKey," &
                                          "t2.PlanStart as SPlanStart, " &
                                          "t2.PlanComplete as SPlanComplete, " &
                                          "t2.PercComp as SPercComp, " &
                                          "t2.PlanDuration as SPlanDuration, " &
                                          "t2.EventStart AS SEventStart, " &
                                          "t2.EventEnd AS SEventEnd,    " &
                                          "CASE       " &
                                          "WHEN ISNULL(t2.TimelineSegmentKey, 0) > 0 THEN ts2.SegmentColor       " &
                                          "ELSE 0   " &
                                          "END AS STaskColor,   " &
                                          "ca.CampaignName, " &
                                          "ca.CampaignKey,	" &
                                          "t2.ShowOnCalendar AS SShowOnCalendar, " &
                                          "p.ProjectNumber, " &
                                          "p.ProjectName, " &
                                          "p.StartDate as ProjectStartDate, " &
                                          "p.CompleteDate as ProjectCompleteDate, " &
                                          "p.PercComp as ProjectPercComp, " &
                                          "p.ProjectStatusKey, " &
                                          "ps.ProjectStatus, " &
                                          "ps.ProjectStatusID, " &
                                          "	p.WorkMon, " &
                                          "p.WorkTue, " &
                                          "p.WorkWed, " &
                                          "p.WorkThur, " &
                                          "p.WorkFri, " &
                                          "p.WorkSat, " &
                                          "p.WorkSun, " &
                                          "pt.ProjectTypeName, " &
                                          "pt.ProjectTypeKey, " &
                                          "  pbs.ProjectBillingStatusKey, " &
                                          "pbs.ProjectBillingStatus, " &
                                          "pbs.ProjectBillingStatusID, " &
                                          "p.StatusNotes, " &
                                          "p.DetailedNotes, " &
                                          "p.ClientNotes, " &
                                          " p.ClientKey, " &
                                          "ps.Locked, " &
                                          "p.ScheduleLockedByKey," &
                                          "p.ScheduleDirection," &
                                          "	c.CompanyName, " &
                                          "c.CustomerID, " &
                                          "u.UserName as AccountManagerName, " &
                                          "u.UserKey as AccountManager, " &
                                          "p.ProjectColor,  " &
                                          " (Select count(*) from tActivity a (nolock) inner join tActivityLink al (nolock) on a.ActivityKey = al.ActivityKey Where al.Entity = 'tTask' and al.EntityKey = t.TaskKey and a.Completed = 0) as OpenActivities,    " &
                                          "p.Description as ProjectDescription,   " &
                                          "t.Description as TaskDescription,   " &
                                          "p.StatusNotes as ProjectStatusNotes,   " &
                                          "t.Comments as TaskComments" &
                                          " FROM 	tTask t (nolock)   " &
                                          "INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey   " &
                                          "INNER JOIN tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey    " &
                                          "LEFT OUTER JOIN tTimelineSegment ts (nolock) ON t.TimelineSegmentKey = ts.TimelineSegmentKey   " &
                                          "LEFT OUTER JOIN tProjectBillingStatus pbs (nolock) on p.ProjectBillingStatusKey = pbs.ProjectBillingStatusKey " &
                                          "	LEFT OUTER JOIN tTask t2 (nolock) ON t.SummaryTaskKey = t2.TaskKey   " &
                                          "LEFT OUTER JOIN tTimelineSegment ts2 (nolock) ON t2.TimelineSegmentKey = ts2.TimelineSegmentKey" &
                                          "	LEFT OUTER JOIN tCompany c ON p.ClientKey = c.CompanyKey " &
                                          "	LEFT OUTER JOIN vUserName u ON p.AccountManager = u.UserKey " &
                                          "	LEFT OUTER JOIN tProjectType pt ON p.ProjectTypeKey = pt.ProjectTypeKey " &
                                          "	LEFT OUTER JOIN tCampaign ca ON p.CampaignKey = ca.CampaignKey "

                ' The inner join keeps only tasks that have an assignee in one of the teams.
                ' DISTINCT makes a task appear once even when several team members share it.
                If teamKeys.Length > 0 Then
                    sqlSelect &=
                        " inner join (Select Distinct ta.TaskKey from tTaskUser ta (nolock) inner join tTeamUser tu (nolock) on ta.UserKey = tu.UserKey Where tu.TeamKey in (" &
                        safeKeyList(teamKeys) & ")) as team on team.TaskKey = t.TaskKey "
                End If


                sqlSelect &= sqlWhere


                ' GroupBy values 0–4 pick a leading sort column, then project number and task
                ' order. Any other value leaves the rows unordered.
                Select Case groupBy
                    Case 0
                        sqlSelect &= " ORDER BY c.CustomerID, p.ProjectNumber, t.ProjectOrder"
                    Case 1
                        sqlSelect &= " ORDER BY ps.DisplayOrder, ps.ProjectStatus, p.ProjectNumber, t.ProjectOrder"
                    Case 2
                        sqlSelect &= " ORDER BY u.UserName, p.ProjectNumber, t.ProjectOrder"
                    Case 3
                        sqlSelect &= " ORDER BY pt.ProjectTypeName, p.ProjectNumber, t.ProjectOrder"
                    Case 4
                        sqlSelect &= " ORDER BY ca.CampaignName, p.ProjectNumber, t.ProjectOrder"
                End Select

                d.RemoveParameters(False)
                dt = d.ExecuteDataTable(CommandType.Text, sqlSelect)

                ' Above 100000 rows, an error entry is appended instead of the table, and the
                ' response is still built.
                If dt.Rows.Count > 100000 Then
                    appendError("Your search has returned more than 10,000 tasks. Please narrow your search criteria", "row", "", "")
                Else
                    addTable(dt, "table", "")
                End If

                Return setResponse()

            End If

        End Function

        ''' <summary>
        ''' Splits on commas and keeps each entry that parses as a Long after trimming, rewritten in
        ''' canonical form. For example, " 12, x,007" becomes "12,7". If no entry parses, the result
        ''' is an empty string.
        ''' </summary>
        Private Function safeKeyList(ByVal keys As String) As String
            Dim safeKeys As New List(Of String)
            For Each key As String In keys.Split(","c)
                Dim value As Long
                If Long.TryParse(key.Trim, value) Then safeKeys.Add(value.ToString)
            Next
            Return String.Join(",", safeKeys)
        End Function

        Private Function restrictToGLCompany() As Boolean
            ' Reads the preference of the user's owner company when one is set, and of the user's
            ' own company otherwise. A null setting counts as 0.
            Dim sqlSelect As String = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
            sqlSelect &= " from tUser u (nolock) "
            sqlSelect &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
            sqlSelect &= " Where u.UserKey = " & UserKey

            d.RemoveParameters(False)
            Dim restrict As Integer = d.ExecScalar(CommandType.Text, sqlSelect)

            ' Only a stored value of exactly 1 turns the restriction on; any other value leaves it
            ' off.
            If restrict = 1 Then
                Return True
            Else
                Return False
            End If

        End Function

    End Class

End Namespace
