' Serves remote requests for the traffic calendar, the staff schedule screens and published
' calendars. Each public entry point first calls initRequest and returns the prepared response
' unchanged if that fails. It loads setup packages only when the request's "loaded" flag is not
' set, fills the shared data collection and finishes with setResponse. Published calendars come
' from a stored procedure, and each row's JSON Criteria is unpacked into typed columns that
' setCriteriaTable must add first; the raw Criteria column is then dropped. The shared command
' object d has its parameters cleared before each new parameter set.
Imports System.Web.HttpContext
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports GALTEVIO.Framework.Converters
Imports WJAPP.Modules.Projects
Imports WJAPP.Framework.Utils
Imports GALTEVIO.Framework.Sync
Imports WJAPP.Considerations
Namespace WJAPP.Modules.Project
    Partial Public Class Traffic
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' These constants serve both as keys read from the deserialized criteria JSON and as
        ''' column names in the schedules table, so renaming one changes both the stored criteria
        ''' field and the column sent to the client.
        ''' </summary>
        Public Const INCLUDE_PROJECTS As String = "IncludeProjects"
        Public Const INCLUDE_SUMMARY_TASKS As String = "IncludeSummaryTasks"
        Public Const INCLUDE_DETAIL_TASKS As String = "IncludeDetailTasks"
        Public Const USE_END_DATES As String = "UseEndDates"
        Public Const SHOW_PROJECT_NUMBERS As String = "ShowProjectNumbers"
        Public Const SHOW_PROJECT_NAMES As String = "ShowProjectNames"
        Public Const USE_TIMELINE_SEGMENT_COLORS As String = "UseTimelineColors"
#Region "Staff Schedule"
        ''' <summary>
        ''' Prepares the criteria editor by sending user setting packages on first load and, on
        ''' every call, a task priority lookup list that includes an "All" entry and an "Is Blank"
        ''' entry.
        ''' </summary>
        Public Function loadCriteriaEdit(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then
                Return response
            End If
            If Not loaded("loaded") Then
                packageSetup(data, "", "adminUserSettings", "Customizations,ShowProjectManager,UseDepartment", "", "")
            End If
            ' Parameters are cleared first because d is shared, and parameters left over from an
            ' earlier call would otherwise go to this procedure as well.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            data("taskPriorities") = LookupUtils.packageLookupList(d.ExecuteDataTable("sptTaskPriorityGetList"), "PriorityName", "TaskPriorityKey", "", "", "", False, False, 0L, "All", "", "", False, 0L, "Is Blank")
            Return setResponse()
        End Function
        ''' <summary>
        ''' The setup packages, including the timeline segment, office and GL company lists, are
        ''' sent only on first load, but the calendar tasks are rebuilt from the request on every
        ''' call.
        ''' </summary>
        Public Function loadCalendar(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then
                Return response
            End If
            If Not loaded("loaded") Then
                packageSetup(data, "", "adminUserSettings,prjQuickAddTask", "", "trafficCalendar", "tTimelineSegment,tOffice,tGLCompany")
            End If
            data("trafficCalendarTasks") = getTrafficCalendarTasks(request)
            Return setResponse()
        End Function
        ''' <summary>
        ''' Uses the same task priority lookup as loadCriteriaEdit, with staff schedule settings and
        ''' the office list added on first load.
        ''' </summary>
        Public Function initStaffSchedule(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then
                Return response
            End If
            If Not loaded("loaded") Then
                packageSetup(data, "", "prjEditTeam,prjAccessAny,prjviewtasks", "UseGLCompany,RequireGLCompany,UseMinHoursOnStaffSchedule,Customizations", "staffScheduleOptions|staffScheduleDetail", "tOffice")
            End If
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            data("taskPriorities") = LookupUtils.packageLookupList(d.ExecuteDataTable("sptTaskPriorityGetList"), "PriorityName", "TaskPriorityKey", "", "", "", False, False, 0L, "All", "", "", False, 0L, "Is Blank")
            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns only setup packages on first load; on later calls the response carries no extra
        ''' data.
        ''' </summary>
        Public Function initStaffScheduleDayDetail(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then
                Return response
            End If
            If Not loaded("loaded") Then
                packageSetup(data, "", "prjEditTeam,prjAccessAny,adminUserSettings", "UseGLCompany,RequireGLCompany", "staffScheduleDayDetail", "")
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Passes the current company and user on to the shared Schedule routine so that callers in
        ''' this class only supply the assignment key.
        ''' </summary>
        Private Sub assignmentUpdatedRTN(taskUserKey As Long)
            WJAPP.Modules.Projects.Schedule.assignmentUpdatedRTN(companyKey, userKey, taskUserKey)
        End Sub
        ''' <summary>
        ''' Forwards a project schedule change with the current company and user and an empty final
        ''' argument.
        ''' </summary>
        Private Sub scheduleUpdatedRTN(projectKey As Long)
            WJAPP.Modules.Projects.Schedule.scheduleUpdatedRTN(companyKey, userKey, projectKey, "")
        End Sub

#End Region
#Region "General Calendar"
        ''' <summary>
        ''' Remote entry point that puts the published calendar table into data; getSchedules also
        ''' adds the security group list to the response as a side effect.
        ''' </summary>
        Public Function getSchedules(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then
                Return response
            End If
            data("schedules") = getSchedules()
            Return setResponse()
        End Function

        ''' <summary>
        ''' Reads the user's published calendars and turns each row's stored JSON criteria into
        ''' separate typed columns with defaults, so the client gets flat fields instead of raw
        ''' JSON. A blank or missing publishCalendarKey parameter is passed as 0. The order is
        ''' fixed: columns are added by setCriteriaTable before any row is written, and Criteria is
        ''' removed only after the loop has read it.
        ''' </summary>
        Private Function getSchedules() As DataTable
            Dim criteriaASO As New ASObject
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", userKey, 0, 0)
            ' OverrideBlank replaces a blank parameter with 0 before DBValue converts it to a Long
            ' for the procedure.
            d.AddParameter("@PublishCalendarKey", u.DBValue(u.OverrideBlank(parms("publishCalendarKey"), 0, ""), 0L), 0, 0)
            Dim sched As DataTable = d.ExecuteDataTable("sptPublishCalendarGetList")
            'Translate the Criteria here
            setCriteriaTable(sched)
            ' When the query returns no rows the loop is skipped, but the added columns and the
            ' removal of Criteria below still apply, so the client sees the same empty shape.
            If d.Populated Then
                Dim serializer As WJsonSerializer
                Dim groupKeys As String
                Dim row As DataRow
                For Each row In sched.Rows
                    ' A new serializer is made for each row; criteriaASO is replaced by each row's
                    ' deserialized criteria, and a blank Criteria is passed through OverrideBlank
                    ' before deserializing.
                    serializer = New WJsonSerializer
                    ' getSecurityGroups is expected to return "keys~names", and the text before
                    ' and after the "~" fill SecurityGroupKeys and GroupNames.
                    groupKeys = getSecurityGroups(row("PublishCalendarKey"))
                    criteriaASO = serializer.DeserializeObject(u.OverrideBlank(row("Criteria")))
                    row("SecurityGroupKeys") = groupKeys.Split("~")(0)
                    row("GroupNames") = groupKeys.Split("~")(1)
                    row("PublishCalendarName") = u.OverrideBlank(row("PublishCalendarName"))
                    row("PublishCalendarKey") = u.OverrideBlank(row("PublishCalendarKey"), 0, "")

                    ' Boolean options default to True when absent from the criteria, except
                    ' ShowProjectNames below, which defaults to False; convertBoolean supplies the
                    ' values written into the Byte columns.
                    row("ShowInPersonalCalendars") = u.convertBoolean(criteriaASO("ShowInPersonalCalendars"), True)
                    row(INCLUDE_PROJECTS) = u.convertBoolean(criteriaASO(INCLUDE_PROJECTS), True)
                    row("IncludeOpportunityProjects") = u.convertBoolean(criteriaASO("IncludeOpportunityProjects"), True)
                    ' This check must match the one in setCriteriaTable, because writing a name
                    ' length value to a column that was never added would fail. The defaults are
                    ' 100, 500 and 200.
                    If hasCustomization("nameLengthLimit") Then
                        row("ProjectNameLength") = u.OverrideBlank(criteriaASO("ProjectNameLength"), 100, "")
                        row("TaskNameLength") = u.OverrideBlank(criteriaASO("TaskNameLength"), 500, "")
                        row("TimelineNameLength") = u.OverrideBlank(criteriaASO("TimelineNameLength"), 200, "")
                    End If
                    row(INCLUDE_SUMMARY_TASKS) = u.convertBoolean(criteriaASO(INCLUDE_SUMMARY_TASKS), True)
                    row(INCLUDE_DETAIL_TASKS) = u.convertBoolean(criteriaASO(INCLUDE_DETAIL_TASKS), True)
                    row(USE_END_DATES) = u.convertBoolean(criteriaASO(USE_END_DATES), True)
                    row(SHOW_PROJECT_NUMBERS) = u.convertBoolean(criteriaASO(SHOW_PROJECT_NUMBERS), True)
                    row(SHOW_PROJECT_NAMES) = u.convertBoolean(criteriaASO(SHOW_PROJECT_NAMES), False)
                    ' Numeric flags and keys default to 0 when blank; DateRangeType defaults to 1
                    ' and TaskDates to 3.
                    row("UncompletedTasks") = u.OverrideBlank(criteriaASO("UncompletedTasks"), 0, "")
                    row("CompletedTasks") = u.OverrideBlank(criteriaASO("CompletedTasks"), 0, "")
                    row("PredecessorsComplete") = u.OverrideBlank(criteriaASO("PredecessorsComplete"), 0, "")
                    row("VisibleToClient") = u.OverrideBlank(criteriaASO("VisibleToClient"), 0, "")
                    row("OnlyOpenActivities") = u.OverrideBlank(criteriaASO("OnlyOpenActivities"), 0, "")
                    row("TaskNameContains") = u.OverrideBlank(criteriaASO("TaskNameContains"))
                    row("SelectedName") = u.OverrideBlank(criteriaASO("SelectedName"))
                    row("CampaignName") = u.OverrideBlank(criteriaASO("CampaignName"))
                    ' Name lists are converted with "," then "|" as arguments, while the matching
                    ' key lists below use "|" then ","; the argument order is reversed between the
                    ' two kinds.
                    row("CampaignNames") = u.convertDelimiter(criteriaASO("CampaignNames"), ",", "|")
                    row("ParentClientName") = u.OverrideBlank(criteriaASO("ParentClientName"))
                    row("ProjectName") = u.OverrideBlank(criteriaASO("ProjectName"))
                    row("OfficeName") = u.OverrideBlank(criteriaASO("OfficeName"))
                    row("AssignedToName") = u.OverrideBlank(criteriaASO("AssignedToName"))
                    row("AssignedToNames") = u.convertDelimiter(criteriaASO("AssignedToNames"), ",", "|")
                    row("DateRangeType") = u.OverrideBlank(criteriaASO("DateRangeType"), 1, "")
                    row("TaskDates") = u.OverrideBlank(criteriaASO("TaskDates"), 3, "")
                    row("TaskStartDate") = u.OverrideBlank(criteriaASO("TaskStartDate"))
                    row("TaskEndDate") = u.OverrideBlank(criteriaASO("TaskEndDate"))
                    row("CustomStartDate") = u.OverrideBlank(criteriaASO("CustomStartDate"))
                    row("CustomEndDate") = u.OverrideBlank(criteriaASO("CustomEndDate"))
                    row("GroupBy") = u.OverrideBlank(criteriaASO("GroupBy"), 0, "")
                    row("Priority") = u.OverrideBlank(criteriaASO("Priority"), 0, "")
                    row("TaskStatus") = u.OverrideBlank(criteriaASO("TaskStatus"), 0, "")
                    row("SelectedUserKey") = u.OverrideBlank(criteriaASO("UserKey"), 0, "")
                    row("UserName") = u.convertDelimiter(criteriaASO("UserName"), ",", "|")
                    row("UserNames") = u.convertDelimiter(criteriaASO("UserNames"), ",", "|")
                    row("UserKeys") = u.OverrideBlank(criteriaASO("UserKeys"))
                    row("PMName") = u.convertDelimiter(criteriaASO("PMName"), ",", "|")
                    row("PMNames") = u.convertDelimiter(criteriaASO("PMNames"), ",", "|")
                    row("PMKeys") = u.OverrideBlank(criteriaASO("PMKeys"))
                    row("ServiceKeys") = u.OverrideBlank(criteriaASO("ServiceKeys"))
                    row("ServiceNames") = u.convertDelimiter(criteriaASO("ServiceNames"), ",", "|")
                    row("DepartmentKeys") = u.OverrideBlank(criteriaASO("DepartmentKeys"))
                    row("DepartmentNames") = u.convertDelimiter(criteriaASO("DepartmentNames"), ",", "|")
                    row("ParentClientKey") = u.OverrideBlank(criteriaASO("ParentClientKey"), 0, "")
                    row("CampaignKey") = u.OverrideBlank(criteriaASO("CampaignKey"), 0, "")
                    row("ClientKey") = u.OverrideBlank(criteriaASO("ClientKey"), 0, "")
                    row("CampaignKeys") = u.convertDelimiter(criteriaASO("CampaignKeys"), "|", ",")
                    row("ClientKeys") = u.convertDelimiter(criteriaASO("ClientKeys"), "|", ",")
                    row("ProjectKey") = u.OverrideBlank(criteriaASO("ProjectKey"), 0, "")
                    row("OfficeKey") = u.OverrideBlank(criteriaASO("OfficeKey"), 0, "")
                    row("AssignedUserKey") = u.OverrideBlank(criteriaASO("AssignedUserKey"), 0, "")
                    row("AssignedUserKeys") = u.OverrideBlank(criteriaASO("AssignedUserKeys"))
                    row("ClientName") = u.OverrideBlank(criteriaASO("ClientName"), "")
                    row("ClientKeys") = u.OverrideBlank(criteriaASO("ClientKeys"))
                    row("ProjectStatusKey") = u.OverrideBlank(criteriaASO("ProjectStatusKey"), 0, "")
                    row("ProjectStatusKeys") = u.convertDelimiter(criteriaASO("ProjectStatusKeys"), "|", ",")
                    row("ProjectStatus") = u.OverrideBlank(criteriaASO("ProjectStatus"))
                    row("ProjectTypeNames") = u.convertDelimiter(criteriaASO("ProjectTypeNames"), ",", "|")
                    row("ProjectTypeKeys") = u.convertDelimiter(criteriaASO("ProjectTypeKeys"), "|", ",")
                    row("TeamNames") = u.convertDelimiter(criteriaASO("TeamNames"), ",", "|")
                    row("TeamKeys") = u.convertDelimiter(criteriaASO("TeamKeys"), "|", ",")
                    row("TimelineSegmentNames") = u.convertDelimiter(criteriaASO("TimelineSegmentNames"), ",", "|")
                    row("TimelineSegmentKeys") = u.convertDelimiter(criteriaASO("TimelineSegmentKeys"), "|", ",")
                    ' The feed URL is built from the key after OverrideBlank, so a blank key asks
                    ' for the URL of calendar 0.
                    Dim iCalFeedURL As String = getiCalFeedURL(u.OverrideBlank(row("PublishCalendarKey"), 0, ""))
                    'not sure what the current maximum iCal URL length is so I'm limiting the length to avoid a database error on the returned recordset
                    If iCalFeedURL.Length < 255 Then row("iCalFeedURL") = iCalFeedURL
                Next
            End If
            ' Criteria is dropped from every result, so the raw JSON never reaches the client; its
            ' values now live in the typed columns.
            sched.Columns.Remove("Criteria")
            ' Clears the calendar parameters from d before the group query. A report key of -1 is
            ' passed, and the result is added to the response as "securityGroups" rather than
            ' returned.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@ReportKey", -1L, 0, 0)
            addTable(d.ExecuteDataTable("sptReportGetGroups"), "securityGroups", "")

            Return sched
        End Function
        ''' <summary>
        ''' Delegates to iCalFeed using the "publish" feed type and the current user and company;
        ''' clearToken is passed through unchanged, and cleariCalFeedURL is the caller that sets it
        ''' to True.
        ''' </summary>
        Private Function getiCalFeedURL(ByVal publishCalendarKey As Long, Optional ByVal clearToken As Boolean = False) As String
            Return iCalFeed.getiCalFeedURL(userKey, companyKey, publishCalendarKey, "publish", clearToken)
        End Function
        ''' <summary>
        ''' Returns a feed URL for the requested calendar with clearToken set; a blank
        ''' publishCalendarKey becomes 0.
        ''' </summary>
        Public Function cleariCalFeedURL(request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then
                Return response
            End If
            data("iCalFeedURL") = getiCalFeedURL(u.OverrideBlank(parms("publishCalendarKey"), 0, ""), True)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Adds every column that getSchedules writes, with its data type: Byte for boolean flags
        ''' and small codes, Int32 for keys and lengths, String for names, delimited key lists,
        ''' dates and the feed URL. The table is changed in place. A column added here that the loop
        ''' never fills stays empty, and a column the loop writes that is missing here makes the
        ''' write fail, so the two lists must be kept in step.
        ''' </summary>
        Private Sub setCriteriaTable(ByRef criteriaTable As DataTable)
            criteriaTable.Columns.Add("SecurityGroupKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("GroupNames", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ShowInPersonalCalendars", Type.GetType("System.Byte"))
            criteriaTable.Columns.Add(INCLUDE_PROJECTS, Type.GetType("System.Byte"))
            criteriaTable.Columns.Add("IncludeOpportunityProjects", Type.GetType("System.Byte"))
            ' The three name length columns exist only for companies with the nameLengthLimit
            ' customization; this condition is the one getSchedules checks before writing them.
            If hasCustomization("nameLengthLimit") Then
                criteriaTable.Columns.Add("ProjectNameLength", Type.GetType("System.Int32"))
                criteriaTable.Columns.Add("TaskNameLength", Type.GetType("System.Int32"))
                criteriaTable.Columns.Add("TimelineNameLength", Type.GetType("System.Int32"))
            End If
            criteriaTable.Columns.Add(INCLUDE_SUMMARY_TASKS, Type.GetType("System.Byte"))
            criteriaTable.Columns.Add(INCLUDE_DETAIL_TASKS, Type.GetType("System.Byte"))
            criteriaTable.Columns.Add(USE_END_DATES, Type.GetType("System.Byte"))
            criteriaTable.Columns.Add(SHOW_PROJECT_NUMBERS, Type.GetType("System.Byte"))
            criteriaTable.Columns.Add(SHOW_PROJECT_NAMES, Type.GetType("System.Byte"))
            criteriaTable.Columns.Add("UncompletedTasks", Type.GetType("System.Byte"))
            criteriaTable.Columns.Add("CompletedTasks", Type.GetType("System.Byte"))
            criteriaTable.Columns.Add("PredecessorsComplete", Type.GetType("System.Byte"))
            criteriaTable.Columns.Add("VisibleToClient", Type.GetType("System.Byte"))
            criteriaTable.Columns.Add("OnlyOpenActivities", Type.GetType("System.Byte"))
            criteriaTable.Columns.Add("TaskNameContains", Type.GetType("System.String"))
            criteriaTable.Columns.Add("SelectedName", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ParentClientName", Type.GetType("System.String"))
            criteriaTable.Columns.Add("CampaignName", Type.GetType("System.String"))
            criteriaTable.Columns.Add("CampaignNames", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ProjectName", Type.GetType("System.String"))
            criteriaTable.Columns.Add("OfficeName", Type.GetType("System.String"))
            criteriaTable.Columns.Add("AssignedToName", Type.GetType("System.String"))
            criteriaTable.Columns.Add("AssignedToNames", Type.GetType("System.String"))
            criteriaTable.Columns.Add("DateRangeType", Type.GetType("System.Byte"))
            criteriaTable.Columns.Add("TaskDates", Type.GetType("System.Int32"))
            ' Task and custom dates are kept as strings, so the client receives them as stored in
            ' the criteria and no date parsing happens here.
            criteriaTable.Columns.Add("TaskStartDate", Type.GetType("System.String"))
            criteriaTable.Columns.Add("TaskEndDate", Type.GetType("System.String"))
            criteriaTable.Columns.Add("CustomStartDate", Type.GetType("System.String"))
            criteriaTable.Columns.Add("CustomEndDate", Type.GetType("System.String"))
            criteriaTable.Columns.Add("GroupBy", Type.GetType("System.Byte"))
            criteriaTable.Columns.Add("Priority", Type.GetType("System.Byte"))
            criteriaTable.Columns.Add("TaskStatus", Type.GetType("System.Byte"))
            criteriaTable.Columns.Add("SelectedUserKey", Type.GetType("System.Int32"))
            criteriaTable.Columns.Add("UserName", Type.GetType("System.String"))
            criteriaTable.Columns.Add("UserNames", Type.GetType("System.String"))
            criteriaTable.Columns.Add("UserKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("PMName", Type.GetType("System.String"))
            criteriaTable.Columns.Add("PMNames", Type.GetType("System.String"))
            criteriaTable.Columns.Add("PMKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ParentClientKey", Type.GetType("System.Int32"))
            criteriaTable.Columns.Add("CampaignKey", Type.GetType("System.Int32"))
            ' ClientKey is typed String, unlike the other single keys, which are Int32.
            criteriaTable.Columns.Add("ClientKey", Type.GetType("System.String"))
            criteriaTable.Columns.Add("CampaignKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ClientKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ProjectKey", Type.GetType("System.Int32"))
            criteriaTable.Columns.Add("OfficeKey", Type.GetType("System.Int32"))
            criteriaTable.Columns.Add("AssignedUserKey", Type.GetType("System.Int32"))
            criteriaTable.Columns.Add("AssignedUserKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ServiceNames", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ServiceKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("DepartmentNames", Type.GetType("System.String"))
            criteriaTable.Columns.Add("DepartmentKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ClientName", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ProjectTypeNames", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ProjectTypeKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("TeamNames", Type.GetType("System.String"))
            criteriaTable.Columns.Add("TeamKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("TimelineSegmentNames", Type.GetType("System.String"))
            criteriaTable.Columns.Add("TimelineSegmentKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ProjectStatusKey", Type.GetType("System.Int32"))
            criteriaTable.Columns.Add("ProjectStatusKeys", Type.GetType("System.String"))
            criteriaTable.Columns.Add("ProjectStatus", Type.GetType("System.String"))
            ' iCalFeedURL is filled only when the generated URL is under 255 characters; otherwise
            ' the row keeps an empty value.
            criteriaTable.Columns.Add("iCalFeedURL", Type.GetType("System.String"))
        End Sub
#End Region
    End Class
End Namespace
