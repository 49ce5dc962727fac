' Server-side handlers for the traffic calendar screens. Each public method calls initRequest
' first and returns the prepared response early if it fails; otherwise it reads inputs from parms,
' puts results into data, and finishes with setResponse. Every database call clears DB's
' parameters first, because the DB object is shared between calls. Queries that return a table
' store it in the shared dt field, so a later query replaces the earlier result.
' getTrafficCalendarTasks loads the filtered task rows and then adds the summary-task rows above
' them before sorting the result.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports GALTEVIO.Reports
Imports GALTEVIO.Reports.StandardReports
Imports GALTEVIO.Framework.CommonFunctions
Imports WJAPP.Framework.CommonFunctions
Imports WJAPP.C
Imports System.Data
Imports System.Web.Script.Serialization
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Project
Partial Public Class Traffic
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Turns each filter key sent by the client into display text, so the screen can show names
    ''' without looking them up itself. A key of 0 or a blank key means the filter is not set.
    ''' </summary>
    Public Function getFilterOptions(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim ds As DataRow

        ' OverrideBlank turns a missing or blank parameter into 0, so the "> 0" checks below skip
        ' the lookups for filters that are not set.
        Dim officeKey As Long = OverrideBlank(parms("officeKey"), 0)
        Dim officeName As String = ""
        Dim officeID As String = ""
        Dim serviceKey As Long = OverrideBlank(parms("serviceKey"), 0)
        Dim serviceName As String = ""
        Dim selectedUserkey As Long = OverrideBlank(parms("selectedUserKey"), 0)
        Dim selectedUserName As String = ""
        Dim parentClientKey As Long = OverrideBlank(parms("parentClientKey"), 0)
        Dim parentClientName As String = ""
        Dim companyClientkey As Long = OverrideBlank(parms("companyClientKey"), 0)
        Dim clientName As String = ""
        Dim clientID As String = ""
        Dim selectedProjectKey As Long = OverrideBlank(parms("searchProjectKey"), 0)
        Dim projectName As String = ""
        Dim projectNumber As String = ""
        ' The GL company key is read into selectedServiceKey, and that variable only holds the GL
        ' company filter.
        Dim selectedServiceKey As Long = OverrideBlank(parms("GLCompanyKey"), 0)
        Dim GLCompanyID As String = ""
        Dim selectGLCompanyName As String = ""

        If officeKey > 0 Then
            officeName = f.GetOfficeName(officeKey)
            officeID = f.GetOfficeID(officeKey)
        End If
        If serviceKey > 0 Then serviceName = f.GetServiceDescription(serviceKey)

        If selectedUserkey > 0 Then selectedUserName = f.GetUserName(selectedUserkey)

        If parentClientKey > 0 Then
            ds = f.GetCompanyRow(parentClientKey)
            parentClientName = ds("CompanyName")
        End If

        If companyClientkey > 0 Then
            ds = f.GetCompanyRow(companyClientkey)
            clientName = ds("CompanyName")
            clientID = ds("CustomerID")
        End If

        If selectedProjectKey > 0 Then
            ds = f.GetProjectRow(selectedProjectKey)
            projectName = ds("ProjectName")
            projectNumber = ds("ProjectNumber")
        End If

        ' With no GL company chosen, both the ID and the name become "All", while the key is still
        ' sent back as 0.
        If selectedServiceKey > 0 Then
            ds = f.GetGLCompanyRow(selectedServiceKey)
            GLCompanyID = ds("GLCompanyID")
            selectGLCompanyName = ds("GLCompanyName")
        Else
            GLCompanyID = "All"
            selectGLCompanyName = "All"
        End If

        data("OfficeKey") = officeKey
        data("OfficeName") = officeName
        data("OfficeID") = officeID
        data("ServiceKey") = serviceKey
        data("ServiceName") = serviceName
        data("UserKey") = selectedUserkey
        data("UserName") = selectedUserName
        data("ParentClientKey") = parentClientKey
        data("ParentClientName") = parentClientName
        data("ClientKey") = companyClientkey
        data("ClientName") = clientName
        data("ClientID") = clientID
        data("ProjectKey") = selectedProjectKey
        data("ProjectName") = projectName
        data("ProjectNumber") = projectNumber
        data("glCompanyKey") = selectedServiceKey
        data("glCompanyID") = GLCompanyID
        data("glCompanyName") = selectGLCompanyName

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the calendar's security groups as keys and names in one string. For rows (3,"Art")
    ''' and (7,"Media") the result is "3,7~Art|Media"; with no rows it is "~".
    ''' </summary>
    Private Function getSecurityGroups(ByVal publishCalendarKey As Long) As String
        Dim securityGroupKeys As String = ""
        Dim securityGroupNames As String = ""

        DB.RemoveParameters()
        DB.AddParameter("@PublishCalendarKey", publishCalendarKey)
        dt = DB.ExecuteDataTable("sptPublishCalendarSecurityGetList")

        If DB.Populated Then
            For Each dr As DataRow In dt.Rows
                ' A separator goes in front of every item except the first, so no list starts or
                ' ends with a separator.
                If securityGroupKeys.Length > 0 Then securityGroupKeys &= ","
                securityGroupKeys &= OverrideNull(dr("SecurityGroupKey"))
                If securityGroupNames.Length > 0 Then securityGroupNames &= "|"
                securityGroupNames &= OverrideNull(dr("GroupName"))
            Next
        End If

        Return securityGroupKeys & "~" & securityGroupNames
    End Function

    ''' <summary>
    ''' Runs the same stored procedure as getSecurityGroups but returns the raw table. The table is
    ''' also left in the shared dt field.
    ''' </summary>
    Private Function getSecurityData(ByVal publishCalendarKey As Long) As DataTable

        DB.RemoveParameters()
        DB.AddParameter("@PublishCalendarKey", publishCalendarKey)
        dt = DB.ExecuteDataTable("sptPublishCalendarSecurityGetList")

        Return dt
    End Function

    ''' <summary>
    ''' Loads the tasks that match the criteria, adds the summary-task rows above them (up to five
    ''' levels), turns colours into numbers, and sorts by the GroupBy code.
    ''' </summary>
    Public Function getTrafficCalendarTasks(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        ' Setup data for the package is added only on the first request, while the client has not
        ' yet set "loaded".
        If Not loaded("loaded") Then
            packageSetup(data, "", "adminUserSettings,prjQuickAddTask", "", "trafficCalendar", "tTimelineSegment,tOffice,tGLCompany")
        End If

        Dim crit As ASObject = parms("criteria")
        Dim groupBy As Long = OverrideBlank(crit("GroupBy"), 0)
        Dim cnt As Integer = 0

        Dim psList As String = ""
        Dim psRestrict As String = ""
        Dim psWhere As String = ""
        Dim psOrder As String = ""

        ' Lengths not given in the criteria default to 100 for project names, 500 for task names
        ' and 200 for timeline names.
        Dim sql As String = TrafficHotSheet.buildSelect(OverrideBlank(crit("ProjectNameLength"), 100), OverrideBlank(crit("TaskNameLength"), 500), OverrideBlank(crit("TimelineNameLength"), 200))
        psRestrict = TrafficHotSheet.buildRestrict(crit, companyKey, userKey)
        psWhere = TrafficHotSheet.buildWhere(crit, companyKey, userKey)

        Dim currentSummaryKeysHT As New Hashtable
        Dim currentTaskKeysHT As New Hashtable
        Dim dr As DataRow
        Dim atLeastOneTaskHasAProjectColor As Boolean = False

        psList = sql & psRestrict & psWhere
        ' The SQL for the query is sent back to the client only in encrypted form.
        data("data") = Encrypt(psList)
        DB.RemoveParameters()
        dt = DB.ExecuteDataTable(CommandType.Text, psList)
        If DB.Populated() Then
            ' The 0 entry is a seed so the loop runs at least once. It is removed after the first
            ' scan of the rows.
            currentSummaryKeysHT.Add(CLng(0), 0)
            ' Each pass climbs one level up the summary hierarchy. The loop ends when no parent is
            ' left to fetch or after five passes, so deeper parents are not loaded.
            While currentSummaryKeysHT.Count > 0 And cnt < 5
                For Each dr In dt.Rows
                    If Not atLeastOneTaskHasAProjectColor Then
                        If OverrideBlank(dr("ProjectColor"), "").Length > 0 Then atLeastOneTaskHasAProjectColor = True
                    End If

                    ' The table of task keys is cleared at the end of each pass, so it only holds
                    ' the keys seen in the current pass. A value of 0 means the row is already in
                    ' the table.
                    currentTaskKeysHT.Add(CLng(dr("TaskKey")), 0)

                    Dim projectColor As String = OverrideBlank(dr("ProjectColor"))

                    ' A colour such as "#FF0000", or "_#_FF0000" after the prefix is fixed, is
                    ' read as hex and stored as the decimal text "16711680". A value that no
                    ' longer contains "#" is left alone on later passes.
                    If projectColor.Length > 0 And projectColor.Contains("#") Then
                        If projectColor.StartsWith("_#_") Then dr("ProjectColor") = projectColor.Replace("_#_", "#")
                        dr("ProjectColor") = Convert.ToInt32(OverrideBlank(dr("ProjectColor")).Replace("#", ""), 16).ToString()
                    End If

                    ' A missing summary key becomes 0, which the seed already holds, so top-level
                    ' tasks add no parent to fetch.
                    If Not currentSummaryKeysHT.ContainsKey(OverrideNull(dr("SummaryTaskKey"), 0L)) Then currentSummaryKeysHT.Add(OverrideNull(dr("SummaryTaskKey"), 0L), 0)
                Next
                currentSummaryKeysHT.Remove(CLng(0))
                For Each en As DictionaryEntry In currentSummaryKeysHT
                    ' Summary tasks whose rows are already in the table are marked -1 and then
                    ' dropped from the set, so they are not queried again.
                    If currentTaskKeysHT.ContainsKey(CLng(en.Key)) Then currentTaskKeysHT(CLng(en.Key)) = -1
                Next
                For Each en As DictionaryEntry In currentTaskKeysHT
                    If en.Value < 0 Then currentSummaryKeysHT.Remove(CLng(en.Key))
                Next

                ' Each parent still missing is loaded alone with the base select, without the
                ' restrict and filter clauses, and merged into dt.
                For Each en As DictionaryEntry In currentSummaryKeysHT
                    psWhere = " WHERE t.TaskKey = " & en.Key
                    psList = sql & psWhere
                    DB.RemoveParameters()
                    dr = DB.ExecuteDataRow(CommandType.Text, psList)
                    If DB.Populated() Then
                        If OverrideBlank(dr("ProjectColor"), "").Length > 0 And OverrideBlank(dr("ProjectColor"), "").Contains("#") Then
                            dr("ProjectColor") = Convert.ToInt32(OverrideBlank(dr("ProjectColor")).Replace("#", ""), 16).ToString()
                        End If
                        dt.Merge(dr.Table)
                        ' The fetched row records its own parent key. A parent of 0 or null is
                        ' stored as -1, which means it has no parent left to climb to.
                        currentTaskKeysHT.Add(CLng(en.Key), CLng(IIf(OverrideNull(dr("SummaryTaskKey"), -1L) = 0, -1, OverrideNull(dr("SummaryTaskKey"), -1L))))
                    End If
                Next
                ' Fetched keys leave the set, and their positive parents join it for the next
                ' pass. For example, task 40 under 12, and 12 under 5, gives {12} in the first
                ' pass and {5} in the second.
                For Each en As DictionaryEntry In currentTaskKeysHT
                    If en.Value <> 0 Then
                        currentSummaryKeysHT.Remove(CLng(en.Key))
                        If en.Value > 0 And Not currentSummaryKeysHT.ContainsKey(CLng(en.Value)) Then
                            currentSummaryKeysHT.Add(CLng(en.Value), 0)
                        End If
                    End If
                Next
                currentTaskKeysHT.Clear()
                cnt += 1
            End While
            ' This runs only when no row scanned in the loop had a colour. Any colour left in the
            ' table is then read as hex after removing "#".
            If Not atLeastOneTaskHasAProjectColor Then
                For Each dr In dt.Rows
                    If OverrideBlank(dr("ProjectColor"), "").Length > 0 Then
                        dr("ProjectColor") = Convert.ToInt32(OverrideBlank(dr("ProjectColor")).Replace("#", ""), 16).ToString()
                    End If
                Next

            End If
        End If

        ' GroupBy codes 1 and 12 both sort by company. Any other code leaves the sort empty, so
        ' the rows keep the order they already have.
        Select Case groupBy
            Case 1
                psOrder = "CompanyName, ProjectNumber, ProjectOrder"
            Case 2
                psOrder = "DisplayOrder, ProjectStatus, ProjectNumber, ProjectOrder"
            Case 3
                psOrder = "UserName, ProjectNumber, ProjectOrder"
            Case 4
                psOrder = "ProjectTypeName, ProjectNumber, ProjectOrder"
            Case 5
                psOrder = "CampaignName, ProjectNumber, ProjectOrder"
            Case 6
                psOrder = "CampaignSegmentName, ProjectNumber, ProjectOrder"
            Case 7
                psOrder = "DisplaySegmentName, ProjectNumber, ProjectOrder"
            Case 8
                psOrder = "ProjectManagerName, ProjectNumber, ProjectOrder"
            Case 12
                psOrder = "CompanyName, ProjectNumber, ProjectOrder"
        End Select

        ' ToTable returns a copy of the table in the sorted view order.
        dt.DefaultView.Sort = psOrder
        data("trafficCalendarTasks") = dt.DefaultView.ToTable

        Return setResponse()
    End Function

    ''' <summary>
    ''' Reads the RestrictToGLCompany preference of the user's owner company, or of the user's own
    ''' company if there is no owner company. Only the value 1 gives True, and a null preference
    ''' counts as 0.
    ''' </summary>
    Private Function restrictToGLCompany() As Boolean
        Dim sql As String
        sql = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
        sql &= " from tUser u (nolock) "
        sql &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
        sql &= " Where u.UserKey = " & userKey
        DB.RemoveParameters()
        Dim intRestrictToGLCompany As Integer = DB.ExecScalar(CommandType.Text, sql)
        If intRestrictToGLCompany = 1 Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Builds calendar meetings from the task list the client sent back, together with its schedule
    ''' options.
    ''' </summary>
    Public Function getCalendarData(ByVal request As ASObject) As ASObject
        If Not (initRequest(request, True)) Then Return response
        Dim crit As ASObject = parms("criteria")
        Dim schedOptions As ASObject = parms("scheduleOptions")
        Dim publishCalendarObj As New WJAPP.Framework.CommonObjects.PublishCalendar
        publishCalendarObj.userKey = userKey
        publishCalendarObj.companyKey = companyKey
        Dim cal As New WJAPP.Framework.CommonObjects.Calendar(userKey, companyKey, "WJApp_TrafficCalendar")

        ' The dates default to 1/1/1900 and 1/1/2079, so a missing date does not narrow the range.
        ' Of the options, only detail tasks default to on. The result is written to response
        ' directly, not to data.
        response("calData") = publishCalendarObj.buildCalendarMeetings(cal, OverrideBlank(crit("TaskStartDate"), #1/1/1900#), OverrideBlank(crit("TaskEndDate"), #1/1/2079#), publishCalendarObj.createFlatTaskList(parms("tasks")), OverrideBlank(schedOptions(INCLUDE_PROJECTS), False), OverrideBlank(schedOptions(INCLUDE_SUMMARY_TASKS), False), OverrideBlank(schedOptions(INCLUDE_DETAIL_TASKS), True), OverrideBlank(schedOptions(USE_END_DATES), False), OverrideBlank(schedOptions(SHOW_PROJECT_NUMBERS), False), -1L, "", False, -1L, OverrideBlank(schedOptions(USE_TIMELINE_SEGMENT_COLORS), False), OverrideBlank(schedOptions(SHOW_PROJECT_NAMES), False))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Joins SQL batches with a "GO" line between them: adding "B" to "A" gives "A", "GO" and "B"
    ''' on separate lines.
    ''' </summary>
    Private Function addDebugSQL(ByVal debugSQL As String, ByVal sql As String) As String
        Return debugSQL & vbCrLf & "GO" & vbCrLf & sql
    End Function

    ''' <summary>
    ''' Reports the blockout days in the filter range and the state of the blockout cache. When the
    ''' cache does not exist, it also lists the users queued for building it.
    ''' </summary>
    Public Function checkBlockoutCache(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim filter As ASObject = parms("Filter")

        Dim startDate As Date = filter("StartDate")
        ' The range grows by one day on each side: a filter from the 10th to the 12th looks up the
        ' 9th to the 13th.
        startDate = startDate.AddDays(-1)
        Dim endDate As Date = filter("EndDate")
        endDate = endDate.AddDays(1)

        Dim lmExt As ListManager = New ListManager
        lmExt.companyKey = companyKey
        lmExt.userKey = userKey
        With lmExt.getBlockOutOnScheduleAll(False, True, Nothing, startDate, endDate, True, "Traffic/checkBlockoutCache")

            data("blockoutDays") = .blockoutCache
            data("cacheStatus") = .cacheStatus
            If .cacheStatus = GALTEVIO.Framework.CommonFunctions.BlockoutDays.BlockoutCacheStatus.NotExists Then
                getCacheQueueUsers()
            End If

        End With

        Return setResponse()


    End Function

    ''' <summary>
    ''' Puts the queued users for the company in blockoutQueueList and the stored procedure's return
    ''' value in blockoutQueueFound.
    ''' </summary>
    Private Sub getCacheQueueUsers()
        DB.RemoveParameters()
        DB.AddParameter("@CompanyKey", companyKey)
        data("blockoutQueueList") = DB.ExecuteArrayList("sptBlockoutCacheGetQueueUsers")
        data("blockoutQueueFound") = DB.ReturnValue
    End Sub

End Class
End Namespace
