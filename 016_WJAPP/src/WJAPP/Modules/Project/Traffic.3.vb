' getStaffSchedule answers one remote request and fills the response with schedule data: optional
' grid columns and days, calendar meetings turned into task-like rows, and, unless a calendar list
' was passed in, the task assignments, bucket hours, time, users, roles and project actual hours.
' The filter lists sent by the client are written into # temp tables, and stored procedures that
' run later on the same session read them, so temp tables must be created before the procedures
' that use them. AutoCloseConnection is switched off near the start and back on just before the
' final setResponse, which keeps those temp tables alive across the separate calls. Results
' collect in data and response as each phase finishes, and response("timings") records how long
' each phase took in seconds.
#Region "Namespaces"
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.IPWorksSSL
Imports System.Web
#End Region

Namespace WJAPP.Modules.Project
    Partial Public Class Traffic
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' The work runs in a fixed order: filters and temp tables, then calendars and meetings,
        ''' then tasks and buckets, then time, users and roles. When loadCalendarList is present,
        ''' the method returns right after the meetings phase. The bucket block needs the four
        ''' tables from spTrafficStaffScheduleGetTasksPlat, plus a non-empty "application"
        ''' parameter, or it stops or throws.
        ''' </summary>
        Public Function getStaffSchedule(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            ' stamp stays fixed for the total run time, while pStamp is reset after each phase, so
            ' each timing entry measures only its own phase rather than the time since the request
            ' began.
            Dim stamp As DateTime = Now
            Dim pStamp As DateTime = Now
            Dim nowStamp As DateTime

            ' When initRequest returns False, response goes back at once, before any rights,
            ' filters or database work; none of the data keys below are set.
            If initRequest(request) = False Then Return response

            ' rights serves several later steps: its preferences supply RestrictToGLCompany for
            ' event filtering, and its TimeZoneIndex feeds the calendar manager and the local-time
            ' conversion of DateTaskAssigned. That is why loadPreferences runs immediately after
            ' construction.
            Dim rights As New GALTEVIO.Framework.Rights(userKey, companyKey)
            rights.loadPreferences(companyKey)

            ' loadBuckets controls the day columns, the @IncludeBuckets and @IncludeActualHours
            ' flags, the four-table check after the task query, and the whole bucket-hour
            ' adjustment block.
            Dim loadBuckets As Boolean = u.OverrideBlank(parms("loadBuckets"), False)
            ' The client sends this flag under the key "InvalidSlots", with True passed as the
            ' second argument. When it is off, the gridCols, gridDayCols and gridDays entries are
            ' never added to data.
            Dim loadInvalidSlots As Boolean = u.OverrideBlank(parms("InvalidSlots"), True)
            ' s is the filter object that every search value below is read from. Its StartDate and
            ' EndDate are assigned to Date variables further down, so they must convert to dates
            ' or those assignments throw.
            Dim s As com.TheSilentGroup.Fluorine.ASObject = parms("Filter")
            ' A non-null loadCalendarList switches to calendar-only mode. In that mode no filter
            ' temp tables are built, calendars come from the listed folder keys, rollup calendars
            ' and blockout days are skipped, and the method returns right after the meetings are
            ' added.
            Dim loadCalendars As Array = parms("loadCalendarList")
            Dim getUserCalendarRights As Boolean = True
            If loadCalendars IsNot Nothing Then
                ' we will get the rights when we load the calendars on the client side.
                getUserCalendarRights = False
            End If

            ' This flag becomes True only when EndDate falls before the current period start. In
            ' that case the four-table check on the task results is skipped, even when loadBuckets
            ' is set.
            Dim OriginalCalendarProcess As Boolean = False

            If loadInvalidSlots Then
                ' getGridCols is called once with False for the main columns, and again with True
                ' for day columns only when buckets are requested; gridDays comes from
                ' getStaffScheduleDays over the same range.
                Dim gridCols As Array = getGridCols(s("StartDate"), s("EndDate"), False, rights)
                data("gridCols") = gridCols
                If loadBuckets Then
                    Dim gridDayCols As Array = getGridCols(s("StartDate"), s("EndDate"), True, rights)
                    data("gridDayCols") = gridDayCols
                End If
                Dim gridDays As Array = getStaffScheduleDays(s("StartDate"), s("EndDate"))
                data("gridDays") = gridDays
            End If

            data.Add("InvalidSlots", loadInvalidSlots)

            ' totalDays counts whole days from the current period start to EndDate. For example, a
            ' period starting on the 10th and an EndDate on the 5th gives -5, so
            ' OriginalCalendarProcess is set.
            Dim e As Date = s("EndDate")
            Dim staffStart = calcPeriodStartDate(Now)
            Dim totalDays = DateDiff(DateInterval.Day, staffStart, e)
            If totalDays < 0 Then OriginalCalendarProcess = True

            'Debug information for site performance
            Dim startDateString As String = ""
            Dim endDateString As String = ""

            nowStamp = Now
            response("timings") = New com.TheSilentGroup.Fluorine.ASObject
            ' A tick is 100 nanoseconds, so dividing the tick difference by 10,000,000 gives
            ' seconds; for example, 25,000,000 ticks is recorded as 2.5.
            response("timings")("debugInit") = (nowStamp.Ticks - pStamp.Ticks) / 10000000
            pStamp = Now


            Dim timeZoneIndex As Long = 35


            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim rw As DataRow = d.ExecuteDataRow("sptCompanyGet")
            If rw IsNot Nothing Then
                timeZoneIndex = u.OverrideNull(rw("TimeZoneIndex"), 35)
            End If

            ' to the Friendly local extension method is only compatible with local DateTime but we need local 
            ' dates and DateTime's that are backed by UTC
            Dim nowLocal As Date = u.ToLocalTime(Now.ToUniversalTime, timeZoneIndex, , New Date(1900, 1, 1))

            ' Assigning the short date string back to a Date drops the time of day, so dteToday is
            ' local midnight in the company's time zone. sqlToday is its SQL text form and is
            ' passed as @DefaultTimeStart to both the task query and the time query.
            Dim dteToday As Date = nowLocal.ToShortDateString
            Dim sqlToday As String = u.getSQLDate(dteToday)

            startDateString = s("StartDate")
            endDateString = s("EndDate")

            ' projectStatusKey defaults to -1. In the users and roles queries, -1 adds ta.Active =
            ' 1 and -2 adds ta.Active = 0, but only when no ProjectStatusKeys list is given. Any
            ' other value, such as the -3 set for a project search, adds no status clause.
            Dim projectStatusKey As Integer = u.OverrideBlank(s("SelectProjectStatus"), -1)
            Dim projectStatusKeys = u.OverrideBlank(s("ProjectStatusKeys"), "")

            ' A GLCompanyKey of 0 means no single GL company was chosen. Combined with the
            ' RestrictToGLCompany preference, that case makes events filter against the user's GL
            ' company access list instead of one key.
            Dim GLCompanyKey As Long = u.OverrideBlank(s("GLCompanyKey"), 0, "")

            Dim departmentKey = u.OverrideBlank(s("DepartmentKeys"), "")
            Dim officeKey = u.OverrideBlank(s("OfficeKeys"), "")
            Dim PRJOfficeKey = u.OverrideBlank(s("PRJOfficeKeys"), "")
            Dim serviceKey = u.OverrideBlank(s("ServiceKeys"), "")
            Dim skillKey As Long = u.OverrideBlank(s("SkillKey"), 0, "")

            Dim assignedUserKeys = u.OverrideBlank(s("AssignedUserKeys"), "")
            ' selectedUserList defaults to 1, which adds no contractor clause to the users query.
            ' A value of 2 keeps only users with Contractor = 0, and 3 keeps only Contractor = 1;
            ' the same value is sent as @SelectUsers.
            Dim selectedUserList As Integer = u.OverrideBlank(s("SelectedUserList"), 1)
            Dim projectKey As Long = u.OverrideBlank(s("ProjectKey"), 0, "")
            Dim searchProjectKey As Long = u.OverrideBlank(s("SearchProjectKey"), 0, "")

            ' clientKey defaults to -1. Only a value above 0 turns on parent-client rollup, where
            ' events and users match the client itself or any company whose ParentCompanyKey
            ' equals it.
            Dim clientKey As Long = u.OverrideBlank(s("ParentClientKey"), -1, "")
            Dim companyClientKey As Long = u.OverrideBlank(s("CompanyClientKey"), 0, "")

            Dim clientKeys = u.OverrideBlank(s("ClientKeys"), "")

            Dim priorities As String = u.OverrideBlank(s("TaskPriorityKeys"), "")
            'End 1/12/09 mod

            Dim taskUserKeys = u.OverrideBlank(s("UserKeys"), "")
            Dim teamKeys = u.OverrideBlank(s("TeamKeys"), "")
            Dim projectTypeKeys = u.OverrideBlank(s("ProjectTypeKeys"), "")
            Dim campaignKeys = u.OverrideBlank(s("CampaignKeys"), "")

            Dim excludeProjectMeetings As Integer = u.OverrideBlank(s("ExcludeProjectMeetings"), 0, "")


            ' Searching one project clears the status list and sets status -3, so the project's
            ' status cannot hide it: -3 adds no Active clause, and the status temp table stays
            ' empty.
            If searchProjectKey > 0 Then
                projectStatusKeys = ""
                projectStatusKey = -3
            End If

            ' Each pipe-delimited list below loses one trailing pipe, so "3|7|" becomes "3|7".
            ' Only one pipe is removed, so "3|7||" becomes "3|7|" and leaves an empty last entry,
            ' which the insert loops skip.
            Dim rarray() As String
            'Start 1/12/09 mod
            If departmentKey.EndsWith("|") Then departmentKey = departmentKey.Remove(departmentKey.Length - 1)
            If officeKey.EndsWith("|") Then officeKey = officeKey.Remove(officeKey.Length - 1)
            If PRJOfficeKey.EndsWith("|") Then PRJOfficeKey = PRJOfficeKey.Remove(PRJOfficeKey.Length - 1)
            If serviceKey.EndsWith("|") Then serviceKey = serviceKey.Remove(serviceKey.Length - 1)
            If projectStatusKeys.EndsWith("|") Then projectStatusKeys = projectStatusKeys.Remove(projectStatusKeys.Length - 1)
            If teamKeys.EndsWith("|") Then teamKeys = teamKeys.Remove(teamKeys.Length - 1)
            If projectTypeKeys.EndsWith("|") Then projectTypeKeys = projectTypeKeys.Remove(projectTypeKeys.Length - 1)
            If campaignKeys.EndsWith("|") Then campaignKeys = campaignKeys.Remove(campaignKeys.Length - 1)
            If clientKeys.EndsWith("|") Then clientKeys = clientKeys.Remove(clientKeys.Length - 1)
            If priorities.EndsWith("|") Then priorities = priorities.Remove(priorities.Length - 1)

            Dim debugSQL As String = ""
            Dim query As String
            Dim clientFilter As Hashtable

            ' Local # temp tables belong to the session that created them. Keeping the connection
            ' from closing between calls lets the tables created by the separate ExecNonQuery
            ' calls stay visible to the stored procedures run afterwards.
            d.AutoCloseConnection = False
            If getUserCalendarRights Then

                d.RemoveParameters()
                ' Each filter list gets its own temp table, created whether or not the list has
                ' values; an empty list leaves the table with no rows. Every insert is also
                ' appended to debugSQL, which is only printed at the end.
                query = "create table #departmentKeys (DepartmentKey int null)"
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)

                If Len(departmentKey) > 0 Then
                    ' "||" is collapsed to "|", then pipes become commas. The reassigned comma
                    ' form is what keyList later splits on. Each entry goes through Val and CLng,
                    ' so "4||9" inserts 4 and 9, "12abc" inserts 12, and "abc" inserts 0.
                    departmentKey = u.Replace(u.Replace(departmentKey, "||", "|"), "|", ",")
                    rarray = departmentKey.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            query = "insert #departmentKeys (DepartmentKey) "
                            query += " values (" & CLng(Val(u.OverrideBlank(rarray(i), 0))).ToString & ") "
                            d.ExecNonQuery(CommandType.Text, query)
                            debugSQL = addDebugSQL(debugSQL, query)
                        End If
                    Next
                End If



                query = "create table #officeKeys (OfficeKey int null)"
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)
                If Len(officeKey) > 0 Then
                    ' Same conversion as the department list. This branch is the only place the
                    ' lists get their comma form, and the users and roles queries that rely on
                    ' that form are only reached in this branch.
                    officeKey = u.Replace(u.Replace(officeKey, "||", "|"), "|", ",")
                    rarray = officeKey.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            query = "insert #officeKeys (OfficeKey) "
                            query += " values (" & CLng(Val(u.OverrideBlank(rarray(i), 0))).ToString & ") "
                            d.ExecNonQuery(CommandType.Text, query)
                            debugSQL = addDebugSQL(debugSQL, query)
                        End If
                    Next
                End If

                query = "create table #prjOfficeKeys (OfficeKey int null)"
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)
                If Len(PRJOfficeKey) > 0 Then
                    PRJOfficeKey = u.Replace(u.Replace(PRJOfficeKey, "||", "|"), "|", ",")
                    rarray = PRJOfficeKey.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            query = "insert #prjOfficeKeys (OfficeKey) "
                            query += " values (" & CLng(Val(u.OverrideBlank(rarray(i), 0))).ToString & ") "
                            d.ExecNonQuery(CommandType.Text, query)
                            debugSQL = addDebugSQL(debugSQL, query)
                        End If
                    Next
                End If

                query = "create table #serviceKeys (ServiceKey int null)"
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)
                If Len(serviceKey) > 0 Then
                    serviceKey = u.Replace(u.Replace(serviceKey, "||", "|"), "|", ",")
                    rarray = serviceKey.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            query = "insert #serviceKeys (ServiceKey) "
                            query += " values (" & CLng(Val(u.OverrideBlank(rarray(i), 0))).ToString & ") "
                            d.ExecNonQuery(CommandType.Text, query)
                            debugSQL = addDebugSQL(debugSQL, query)
                        End If
                    Next
                End If


                query = "create table #userKeys (UserKey int null)"
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)
                If Len(assignedUserKeys) > 0 Then
                    assignedUserKeys = u.Replace(u.Replace(assignedUserKeys, "||", "|"), "|", ",")
                    rarray = assignedUserKeys.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            query = "insert #userKeys (UserKey) "
                            query += " values (" & CLng(Val(u.OverrideBlank(rarray(i), 0))).ToString & ") "
                            d.ExecNonQuery(CommandType.Text, query)
                            debugSQL = addDebugSQL(debugSQL, query)
                        End If
                    Next
                End If

                query = "create table #teamKeys (TeamKey int null)"
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)
                If Len(teamKeys) > 0 Then
                    teamKeys = u.Replace(u.Replace(teamKeys, "||", "|"), "|", ",")
                    rarray = teamKeys.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            query = "insert #teamKeys (TeamKey) "
                            query += " values (" & CLng(Val(u.OverrideBlank(rarray(i), 0))).ToString & ") "
                            d.ExecNonQuery(CommandType.Text, query)
                            debugSQL = addDebugSQL(debugSQL, query)
                        End If
                    Next
                End If

                query = "create table #projectTypeKeys (ProjectTypeKey int null)"
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)
                If Len(projectTypeKeys) > 0 Then
                    projectTypeKeys = u.Replace(u.Replace(projectTypeKeys, "||", "|"), "|", ",")
                    rarray = projectTypeKeys.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            query = "insert #projectTypeKeys (ProjectTypeKey) "
                            query += " values (" & CLng(Val(u.OverrideBlank(rarray(i), 0))).ToString & ") "
                            d.ExecNonQuery(CommandType.Text, query)
                            debugSQL = addDebugSQL(debugSQL, query)
                        End If
                    Next
                End If


                query = "create table #campaignKeys (CampaignKey int null)"
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)
                If Len(campaignKeys) > 0 Then
                    campaignKeys = u.Replace(u.Replace(campaignKeys, "||", "|"), "|", ",")
                    rarray = campaignKeys.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            query = "insert #campaignKeys (CampaignKey) "
                            query += " values (" & CLng(Val(u.OverrideBlank(rarray(i), 0))).ToString & ") "
                            d.ExecNonQuery(CommandType.Text, query)
                            debugSQL = addDebugSQL(debugSQL, query)
                        End If
                    Next
                End If


                query = "create table #clientKeys (ClientKey int null)"
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)
                ' clientFilter is keyed by the raw text of each list entry, for example "12".
                ' Event ClientKey values are converted to text before the lookup, so the entry
                ' must match that text form. A repeated key in the list makes Hashtable.Add throw.
                clientFilter = New Hashtable
                If Len(clientKeys) > 0 Then
                    clientKeys = u.Replace(u.Replace(clientKeys, "||", "|"), "|", ",")
                    rarray = clientKeys.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            query = "insert #clientKeys (ClientKey) "
                            query += " values (" & CLng(Val(u.OverrideBlank(rarray(i), 0))).ToString & ") "
                            d.ExecNonQuery(CommandType.Text, query)
                            debugSQL = addDebugSQL(debugSQL, query)
                            clientFilter.Add(rarray(i), rarray(i))
                        End If
                    Next
                End If

                query = "create table #projectStatusKeys (ProjectStatusKey int null)"
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)
                If Len(projectStatusKeys) > 0 Then
                    projectStatusKeys = u.Replace(u.Replace(projectStatusKeys, "||", "|"), "|", ",")
                    rarray = projectStatusKeys.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            query = "insert #projectStatusKeys (ProjectStatusKey) "
                            query += " values (" & CLng(Val(u.OverrideBlank(rarray(i), 0))).ToString & ") "
                            d.ExecNonQuery(CommandType.Text, query)
                            debugSQL = addDebugSQL(debugSQL, query)
                        End If
                    Next
                End If

                query = "create table #taskPriorityKeys (Priority int null)"
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)
                If Len(priorities) > 0 Then
                    priorities = u.Replace(u.Replace(priorities, "||", "|"), "|", ",")
                    rarray = priorities.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            query = "insert #taskPriorityKeys (Priority) "
                            query += " values (" & CLng(Val(u.OverrideBlank(rarray(i), 0))).ToString & ") "
                            d.ExecNonQuery(CommandType.Text, query)
                            debugSQL = addDebugSQL(debugSQL, query)
                        End If
                    Next
                End If
                ' #RecalcTask is created empty here. The later task query sends
                ' @UseRecalcTempTable = 1 on the same session, and this is the only place the
                ' table is created.
                query = "CREATE TABLE #RecalcTask (TaskKey int NULL, PlanStart smalldatetime NULL, PlanComplete smalldatetime NULL, PlanDuration int NULL, ProjectKey int NULL, WorkAnyDay tinyint NULL)"
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, query)
                debugSQL = addDebugSQL(debugSQL, query)

                nowStamp = Now
                ' This timing covers the whole temp-table setup, from the end of the init phase to
                ' here.
                response("timings")("debugSetupSearch") = (nowStamp.Ticks - pStamp.Ticks) / 10000000
                pStamp = Now
            Else
                ' In calendar-only mode no temp tables are built, but the event loop still checks
                ' clientKeys against clientFilter, so the lookup set is filled here from the same
                ' converted list.
                clientFilter = New Hashtable
                If Len(clientKeys) > 0 Then
                    clientKeys = u.Replace(u.Replace(clientKeys, "||", "|"), "|", ",")
                    rarray = clientKeys.Split(",".ToCharArray)
                    For i As Integer = 0 To rarray.Length - 1
                        If u.OverrideBlank(rarray(i)).Length > 0 Then
                            clientFilter.Add(rarray(i), rarray(i))
                        End If
                    Next
                End If
            End If

            Dim cals As Array
            If getUserCalendarRights Then

                d.RemoveParameters()
                ' In full mode the calendar list comes from the skill and user-selection filters.
                ' @UserKey = -1 is added only when specific assigned users were requested.
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                d.AddParameter("@SkillKey", SqlDbType.Int, 16, u.DBValue(skillKey, 0))

                If u.OverrideBlank(assignedUserKeys).Length > 0 Then
                    d.AddParameter("@UserKey", SqlDbType.Int, 16, -1)
                End If

                d.AddParameter("@ReturnCalendars", 1)
                d.AddParameter("@SelectUsers", selectedUserList)
                d.AddParameter("@LoggedUserKey", userKey)
                cals = getArrayFromDataTable(d.ExecuteDataTable("spTrafficStaffScheduleGetUserCalendars"))

            Else
                d.RemoveParameters()
                ' The requested folder keys go into #folderKeys, one insert per key.
                ' @UseFolderTable = 1 then points the same procedure at that table instead of the
                ' skill and user filters. Each element of loadCalendars is converted to Long by
                ' the For Each.
                Dim createFolderCommand As String = "CREATE TABLE #folderKeys (CMFolderKey int NULL)"
                d.ExecNonQuery(CommandType.Text, createFolderCommand, True)

                Dim insertFolderStatement As String
                For Each folderID As Long In loadCalendars
                    d.RemoveParameters()
                    insertFolderStatement = "INSERT #folderKeys VALUES (" & folderID & ")"
                    d.ExecNonQuery(CommandType.Text, insertFolderStatement, True)
                Next

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                d.AddParameter("@ReturnCalendars", 1)
                d.AddParameter("@LoggedUserKey", userKey)
                d.AddParameter("@UseFolderTable", 1)

                cals = getArrayFromDataTable(d.ExecuteDataTable("spTrafficStaffScheduleGetUserCalendars"))
            End If

            If cals.Length > 0 Then
                Dim calendarRights As New ASObject
                For Each valueObj As ASObject In cals
                    calendarRights(valueObj("CMFolderKey").ToString) = valueObj("CanView")
                Next

                ' create a temp table to hold calendar folders info
                Dim tempTableSQL As String = "CREATE TABLE #tAvailableCalendars"
                tempTableSQL &= " (Section varchar(50) NULL,"
                tempTableSQL &= " UserName nvarchar(200) NULL,"
                tempTableSQL &= " CMFolderKey bigint NULL,"
                tempTableSQL &= " FolderName varchar(200) NULL,"
                tempTableSQL &= " UserKey int NULL,"
                tempTableSQL &= " UserID varchar(100) NULL,"
                tempTableSQL &= " Color varchar(50) NULL,"
                tempTableSQL &= " SyncFolderKey int NULL,"
                tempTableSQL &= " SyncDirection smallint NULL,"
                tempTableSQL &= " IsDefault tinyint NULL,"
                tempTableSQL &= " IncludeInSync tinyint NULL,"
                tempTableSQL &= " CanAdd tinyint NULL,"
                tempTableSQL &= " GroupKey int NULL,"
                tempTableSQL &= " GroupName varchar(200) NULL,"
                tempTableSQL &= " BlockoutAttendees tinyint NULL,"
                tempTableSQL &= " GoogleUserID varchar(100) NULL,"
                tempTableSQL &= " GooglePassword varchar(250) NULL,"
                tempTableSQL &= " GoogleSyncDirection smallint NULL,"
                tempTableSQL &= " GoogleSyncFolderKey int NULL,"
                tempTableSQL &= " GoogleSyncFolderName varchar(500) NULL,"
                tempTableSQL &= " GoogleAccessCode varchar(2000) NULL,"
                tempTableSQL &= " GoogleRefreshToken varchar(2000) NULL,"
                tempTableSQL &= " FolderID varchar(6000) NULL,"
                tempTableSQL &= " GoogleLastSync datetime NULL,"
                tempTableSQL &= " GoogleCalDAVEnabled tinyint NULL,"
                tempTableSQL &= " CalendarTypeKey int NULL,"
                tempTableSQL &= " TypeName varchar(200) NULL)"

                d.RemoveParameters()
                ' #tAvailableCalendars is created empty, right before
                ' spCalendarManagerGetAvailableCalendars runs on the same session.
                d.ExecNonQuery(CommandType.Text, tempTableSQL, True)

                d.RemoveParameters()
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@IncludeOtherUserCalendars", 0)
                d.AddParameter("@IncludePersonalCalendars", 0)
                d.AddParameter("@IncludePublicCalendars", 1)
                d.AddParameter("@IncludePublicBlockoutAttendeeCalendars", 1)
                'WJ-13465: To get blockoutattendee calendar
                Dim calendarDV As DataView = d.ExecuteDataView("spCalendarManagerGetAvailableCalendars")
                ' Only folders with BlockoutAttendees = 1 are checked. For each one,
                ' spCalendarManagerGetCalendarRights returns @CanView as an output parameter, and
                ' a value of 1 sets that folder's right to 1. These checks can only grant view
                ' rights; they never remove them.
                calendarDV.RowFilter = "BlockoutAttendees = 1"
                For Each dvwRow As DataRowView In calendarDV
                    d.RemoveParameters()
                    d.AddParameter("@CMFolderKey", u.OverrideBlank(dvwRow.Item("CMFolderKey"), 0, ""))
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@CanView", SqlDbType.TinyInt, ParameterDirection.Output)
                    d.AddParameter("@CanEdit", SqlDbType.TinyInt, ParameterDirection.Output)
                    d.AddParameter("@DefaultCalendarColor", SqlDbType.VarChar, ParameterDirection.Output, 50)
                    d.AddParameter("@FolderIsPublic", SqlDbType.TinyInt, ParameterDirection.Output)

                    d.ExecNonQuery("spCalendarManagerGetCalendarRights")
                    If u.OverrideNull(d.GetParameterValue("@CanView"), 0) = 1 Then
                        calendarRights(dvwRow("CMFolderKey").ToString) = 1
                    End If
                Next

                Dim mcm As New GALTEVIO.Framework.MobileCalendarManager(companyKey, userKey, HttpContext.Current.Application, "TrafficGetUserCalendar", rights.TimeZoneIndex)
                Dim calFolders As New ASObject
                Dim blockoutAttendeeCalendarFolders As ASObject ' Hash table indexed by CMFolderKey
                'Start 1/12/09 mod
                If hasCustomization("vsacalendar") Then
                    blockoutAttendeeCalendarFolders = New ASObject
                End If
                'End 1/12/09 mod
                Dim defaultFolderUsers As New ArrayList
                ' defaultFolderUsers holds one entry with UserKey 0, and that same list instance
                ' is shared. It is used for public folders with no office users and for every
                ' per-user calendar, so each such meeting yields exactly one row.
                Dim defaultOrganizer = New ASObject
                defaultOrganizer("UserKey") = 0
                defaultFolderUsers.Add(defaultOrganizer)

                'WJ-14271: Get Display Calendar
                Dim displayCalendars As New ArrayList
                ' Per-user calendars that pass the rollup checks go into complexCalendars and are
                ' read from precomputed rollup data; every other calendar goes into
                ' displayCalendars and is read through mcm.
                Dim complexCalendars As New ArrayList

                ' The event window is widened by one day on each side. For example, a range of the
                ' 1st to the 7th fetches events from the last day of the prior month through the
                ' 8th; events outside the real range are filtered later.
                Dim minCalendarDate As Date = s("StartDate")
                minCalendarDate = minCalendarDate.AddDays(-1)
                Dim maxCalendarDate As Date = s("EndDate")
                maxCalendarDate = maxCalendarDate.AddDays(1)

                For Each calFolder As ASObject In cals
                    Dim folderKey As Long = u.OverrideBlank(calFolder("CMFolderKey"), 0, "")
                    ' A folder with UserKey 0 is a shared folder: it is always read through mcm.
                    ' Its attendee list comes from sptCMFolderOfficeGetUserList, or from the
                    ' default single entry when that list is empty.
                    If u.OverrideBlank(calFolder("UserKey"), 0, "") = 0 Then
                        GALTEVIO.Framework.MobileCalendarManager.updateDisplayCalendar(displayCalendars, folderKey, True, calFolder)
                        d.RemoveParameters()
                        d.AddParameter("@CMFolderKey", folderKey)
                        Dim folderUsers As ArrayList = d.ExecuteArrayList("sptCMFolderOfficeGetUserList")
                        If folderUsers.Count > 0 Then
                            calFolders(folderKey.ToString) = folderUsers
                        Else
                            calFolders(folderKey.ToString) = defaultFolderUsers
                        End If

                        If blockoutAttendeeCalendarFolders IsNot Nothing Then
                            ' Keep a list of public calendars that are enabled to use followme and their office colleagues as attendee when scheduling appointment
                            d.RemoveParameters()
                            Dim sql As String = "SELECT ISNULL(BlockoutAttendees, 0) FROM tCMFolder (nolock) WHERE CMFolderKey = " & folderKey
                            ' A scalar of 1 marks the folder so that its meetings later use their
                            ' organizer as the only attendee, instead of the folder's office
                            ' users.
                            If d.ExecScalar(CommandType.Text, sql) = 1 Then
                                blockoutAttendeeCalendarFolders(folderKey.ToString) = True
                            End If
                        End If
                    Else
                        'WJ-16107: Rollup Calendar functionality
                        Dim canUseRollup As Boolean = getUserCalendarRights

                        ' A per-user calendar uses rollup data only when all of these hold: full
                        ' mode is on, the rollup is at most 8 days old, and CalendarRollupMin..Max
                        ' covers the widened window. For example, a rollup last updated 9 days ago
                        ' falls back to mcm.
                        If calFolder("CalendarRollupLastUpdate") Is Nothing Then
                            canUseRollup = False
                        ElseIf DateDiff(DateInterval.Day, CDate(calFolder("CalendarRollupLastUpdate")), Today) > 8 Then
                            canUseRollup = False
                        End If

                        If calFolder("CalendarRollupMin") Is Nothing Then
                            canUseRollup = False
                        ElseIf minCalendarDate < calFolder("CalendarRollupMin") Then
                            canUseRollup = False
                        End If

                        If calFolder("CalendarRollupMax") Is Nothing Then
                            canUseRollup = False
                        ElseIf maxCalendarDate > calFolder("CalendarRollupMax") Then
                            canUseRollup = False
                        End If

                        If canUseRollup Then
                            complexCalendars.Add(calFolder)
                        Else
                            GALTEVIO.Framework.MobileCalendarManager.updateDisplayCalendar(displayCalendars, folderKey, True, calFolder)
                        End If
                    End If
                Next

                If getUserCalendarRights Then
                    Dim cc As New GALTEVIO.Framework.CommonFunctions.ListManager
                    cc.companyKey = companyKey
                    cc.userKey = userKey

                    ' Blockout days are loaded only in full mode, for the widened window. When the
                    ' cache reports OutOfDate, getCacheQueueUsers runs after the status and days
                    ' are already stored in data.
                    Dim blockOutList = cc.getBlockOutOnScheduleAll(False, True, Nothing, minCalendarDate, maxCalendarDate, True, "Traffic/getStaffSchedule")
                    data("cacheStatus") = blockOutList.cacheStatus
                    data("blockoutDays") = blockOutList.blockoutCache

                    If blockOutList.cacheStatus = GALTEVIO.Framework.CommonFunctions.BlockoutDays.BlockoutCacheStatus.OutOfDate Then
                        getCacheQueueUsers()
                    End If
                End If

                Dim clientRollupFilter As New Hashtable
                If clientKey > 0 Then
                    ' clientRollupFilter collects the keys of every company whose parent is
                    ' clientKey. An event then passes the rollup check if its ClientKey equals
                    ' clientKey or appears in this set.
                    Dim cDV As DataView = d.ExecuteDataView(CommandType.Text, "SELECT CompanyKey FROM tCompany (nolock) WHERE ParentCompanyKey = " & clientKey)

                    If d.Populated Then
                        Dim cKey As Long
                        For Each cDVR As DataRowView In cDV
                            cKey = u.OverrideNull(cDVR("CompanyKey"), 0)
                            If Not clientRollupFilter.Contains(cKey.ToString) Then
                                clientRollupFilter.Add(cKey.ToString, cKey)
                            End If
                        Next
                    End If
                End If

                Dim glCompanyRollupFilter As New Hashtable
                If GLCompanyKey = 0 And u.OverrideNull(rights.Pref.Item("RestrictToGLCompany"), 0) Then

                    Dim glcDV As DataView = d.ExecuteDataView(CommandType.Text, "SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey)

                    If d.Populated Then
                        Dim gKey As Long
                        For Each glcDVR As DataRowView In glcDV
                            gKey = u.OverrideNull(glcDVR("GLCompanyKey"), 0)
                            If Not glCompanyRollupFilter.Contains(gKey.ToString) Then
                                glCompanyRollupFilter.Add(gKey.ToString, gKey)
                            End If
                        Next
                    End If
                End If

                ' todayDate is the server's Date.Today, not the company-local dteToday. Events
                ' whose start and end both fall before it are dropped.
                Dim todayDate As Date = Date.Today
                Dim dateFrom As Date
                Dim dateTo As Date

                If IsDate(startDateString) Then
                    dateFrom = startDateString
                End If
                If IsDate(endDateString) Then
                    dateTo = endDateString
                End If

                Dim complexMeetings As New ArrayList
                ' Rollup calendars are read through sptCalendarRollupGet and wrapped into the same
                ' shape the mcm results use: folderKey, userKey, events and folderName. Both
                ' sources are then merged into complexEvents and filtered by one loop, with rollup
                ' folders first.
                Dim folderEvents As Array = mcm.getEvents(displayCalendars.ToArray, minCalendarDate, maxCalendarDate)
                Dim complexEvents As New ArrayList
                For Each calFolder As ASObject In complexCalendars
                    d.RemoveParameters()
                    d.AddParameter("@CMFolderKey", u.OverrideBlank(calFolder("CMFolderKey"), 0, ""))
                    d.AddParameter("@StartDate", minCalendarDate)
                    d.AddParameter("@EndDate", maxCalendarDate)
                    Dim calFolderEvents As Array = d.ExecuteArrayList("sptCalendarRollupGet").ToArray
                    Dim explodedFolder As New ASObject
                    explodedFolder("folderKey") = u.OverrideBlank(calFolder("CMFolderKey"), 0, "")
                    explodedFolder("userKey") = u.OverrideBlank(calFolder("UserKey"), 0, "")
                    explodedFolder("events") = calFolderEvents
                    explodedFolder("folderName") = u.OverrideBlank(calFolder("FolderName"))
                    complexEvents.Add(explodedFolder)
                Next
                complexEvents.AddRange(folderEvents)

                For Each cal As ASObject In complexEvents
                    Dim calUserKey As Long = u.OverrideBlank(cal("userKey"), 0, "")
                    Dim calEvents As Array = cal("events")
                    If calEvents IsNot Nothing Then
                        For Each calEventWrapper As ASObject In calEvents
                            ' An event may come wrapped in a "data" member or be the event object
                            ' itself; both forms are handled the same way from here on.
                            Dim calEvent As ASObject = calEventWrapper("data")
                            If calEvent Is Nothing Then
                                calEvent = calEventWrapper
                            End If
                            If calEvent IsNot Nothing Then
                                Dim validEvent As Boolean = True

                                ' Start and end are reduced to dates in MM/dd/yyyy form, so only
                                ' the calendar day is compared. An event that ends on the same day
                                ' as todayDate is kept.
                                Dim evtStart As Date = u.ShortDate(calEvent("EventStart"), "MM/dd/yyyy")
                                Dim evtEnd As Date = u.ShortDate(calEvent("EventEnd"), "MM/dd/yyyy")
                                If validEvent And (evtStart < todayDate And evtEnd < todayDate) Then
                                    validEvent = False
                                End If
                                ' An event is dropped only when both its start and end are after
                                ' dateTo; an event that starts inside the range and runs past it
                                ' is kept.
                                If validEvent And (evtEnd > dateTo) And (evtStart > dateTo) Then
                                    validEvent = False
                                End If

                                ' With ExcludeProjectMeetings = 1, any event that has a ProjectKey
                                ' above 0 is dropped.
                                If validEvent And excludeProjectMeetings = 1 Then
                                    If u.OverrideBlank(calEvent("ProjectKey"), 0, "") > 0 Then
                                        validEvent = False
                                    End If
                                End If

                                ' When a project is being searched, only events whose ProjectKey
                                ' equals it are kept; events with no project are dropped.
                                If validEvent And searchProjectKey > 0 Then
                                    If u.OverrideBlank(calEvent("ProjectKey"), 0, "") <> searchProjectKey Then
                                        validEvent = False
                                    End If
                                End If

                                'clientKey > 0 is client rollup search criteria. 
                                If validEvent And clientKey > 0 Then
                                    If u.OverrideBlank(calEvent("ClientKey"), 0, "") <> clientKey Then
                                        If Not clientRollupFilter.Contains(u.OverrideBlank(calEvent("ClientKey"), 0, "").ToString) Then
                                            validEvent = False
                                        End If
                                    End If
                                End If

                                ' This check uses the lookup set built from ClientKeys, separate
                                ' from the parent rollup above. An event must pass both checks
                                ' when both filters are set.
                                If validEvent AndAlso clientKeys.Length > 0 Then
                                    If Not clientFilter.Contains(u.OverrideBlank(calEvent("ClientKey"), 0, "").ToString) Then
                                        validEvent = False
                                    End If
                                End If

                                If validEvent Then
                                    ' The GL checks apply only to events that carry a GLCompanyKey
                                    ' above 0; events without one pass. With a chosen GL company,
                                    ' the event's key must match it exactly.
                                    If u.OverrideBlank(calEvent("GLCompanyKey"), 0, "") > 0 Then
                                        If GLCompanyKey = 0 And u.OverrideNull(rights.Pref.Item("RestrictToGLCompany"), 0) Then
                                            If Not glCompanyRollupFilter.Contains(u.OverrideBlank(calEvent("GLCompanyKey"), 0, "").ToString) Then
                                                validEvent = False
                                            End If
                                        End If

                                        If validEvent And GLCompanyKey > 0 Then
                                            If u.OverrideBlank(calEvent("GLCompanyKey"), 0, "") <> GLCompanyKey Then
                                                validEvent = False
                                            End If
                                        End If
                                    End If
                                End If

                                If validEvent Then
                                    calEvent("CalUserKey") = calUserKey
                                    calEvent("FolderName") = u.OverrideBlank(cal("folderName"))
                                    calEvent("CanView") = u.OverrideBlank(calendarRights(cal("folderKey").ToString))
                                    If calEvent("CanView") = 0 And u.OverrideBlank(calEvent("CMFolderKey"), 0, "") > 0 Then
                                        calEvent("CanView") = u.OverrideBlank(calendarRights(calEvent("CMFolderKey").ToString))
                                    End If
                                    complexMeetings.Add(calEvent)
                                End If
                            End If
                        Next
                    End If
                Next

                Dim meetingsRows As New ArrayList
                Dim projects = New ASObject

                For Each meeting As ASObject In complexMeetings
                    Dim calFolderUsers As ArrayList
                    Dim tempRow As ASObject
                    ' calFolderKey is the calendar's user key (CalUserKey), not a folder key. A
                    ' value of 0 means the meeting came from a shared folder, and attendees are
                    ' then resolved from folder data.
                    Dim calFolderKey As Long = u.OverrideBlank(meeting("CalUserKey"), 0, "")

                    'WJ-18816
                    'Start from 1/12/09
                    If calFolderKey = 0 Then
                        Dim blockOutforClient As Boolean = False
                        If blockoutAttendeeCalendarFolders IsNot Nothing Then
                            Dim meetingFolderKey As String = u.OverrideBlank(meeting("CMFolderKey"), 0, "").ToString
                            If blockoutAttendeeCalendarFolders(meetingFolderKey) IsNot Nothing Then
                                ' in this case, we will use calendar Organizer as the attendee for scheduling, if the calendar is enabled
                                calFolderUsers = New ArrayList
                                tempRow = New ASObject
                                tempRow("UserKey") = u.OverrideBlank(meeting("OrganizerKey"), 0, "")
                                calFolderUsers.Add(tempRow)
                                blockOutforClient = True
                            End If
                        End If
                        'End 1/12/09
                        If Not blockOutforClient Then
                            ' if this calendar is not the type we are looking for, or no folder rows exists in tCMFolderOffice, then use the default folder row
                            calFolderUsers = calFolders(u.OverrideBlank(meeting("CMFolderKey"), 0, "").ToString)
                            If calFolderUsers Is Nothing Then calFolderUsers = defaultFolderUsers
                            If calFolderUsers.Count = 0 Then calFolderUsers = defaultFolderUsers
                        End If

                    Else
                        calFolderUsers = defaultFolderUsers
                    End If

                    ' One output row is built per attendee. For example, a shared-folder meeting
                    ' with three office users yields three rows that differ only in UserKey, so
                    ' each user's schedule shows the meeting.
                    For Each userRow As ASObject In calFolderUsers
                        Dim projP
                        'Note that CITEM type is getting passed to the traffic calendar
                        'WJAPP.spCommentsDocsGet is used to queried the Items using a CalendarKey (CITEM_KEY)
                        'The entity type passed in this procedure is part of tComment table
                        'A check needs to be added. This is part of wjapp.spcomentsdocsget so this could impact other areas if changed
                        'So, the client will pass the CITEM type
                        Dim tempMeeting As New ASObject
                        ' Meetings are shaped like task rows: Entity tCalendar, TaskKey holds the
                        ' CalendarKey, and ProjectTaskKey holds the meeting's own TaskKey.
                        tempMeeting("Entity") = "tCalendar"
                        tempMeeting("TaskKey") = u.OverrideBlank(meeting("CalendarKey"), 0, "")
                        tempMeeting("CMFolderKey") = u.OverrideBlank(meeting("CMFolderKey"), 0, "")
                        tempMeeting("ForCMFolderKey") = u.OverrideBlank(meeting("ForCMFolderKey"), 0, "")
                        tempMeeting("FormattedName") = IIf(u.OverrideBlank(meeting("Private"), 0, "") = 1 Or u.OverrideBlank(meeting("CanView"), 0, "") = 0, "Private meeting", u.OverrideBlank(meeting("Subject")))

                        'this is normal start and end date. may or may not actually use it
                        tempMeeting("EventStart") = meeting("EventStart")
                        ' ValidDate, PlanDuration and WorkAnyDay are fixed at 1 for every meeting
                        ' row, whatever the meeting's length.
                        tempMeeting("EventEnd") = meeting("EventEnd")
                        tempMeeting("ValidDate") = 1
                        tempMeeting("PlanDuration") = 1
                        tempMeeting("WorkAnyDay") = 1

                        tempMeeting("FolderName") = u.OverrideBlank(meeting("FolderName"))

                        tempMeeting("ProjectKey") = u.OverrideBlank(meeting("ProjectKey"), 0, "")
                        tempMeeting("ProjectTaskKey") = u.OverrideBlank(meeting("TaskKey"), 0, "")
                        ' When the source has no AllDayEvent member, an AllDayCount above 0 marks
                        ' the row as all-day and is copied over; otherwise the row is marked as
                        ' not all-day.
                        If meeting("AllDayEvent") Is Nothing Then
                            If u.OverrideBlank(meeting("AllDayCount"), 0, "") > 0 Then
                                tempMeeting("AllDayEvent") = 1
                                tempMeeting("AllDayCount") = meeting("AllDayCount")
                            Else
                                tempMeeting("AllDayEvent") = 0
                            End If
                        Else
                            tempMeeting("AllDayEvent") = u.OverrideBlank(meeting("AllDayEvent"), 0, "")
                        End If
                        ' Project details are cached in projects by ProjectKey, so f.GetProjectRow
                        ' runs once per distinct project, and later meetings for the same project
                        ' reuse the cached row.
                        If tempMeeting("ProjectKey") > 0 Then
                            If Not projects(tempMeeting("ProjectKey")) Is Nothing Then
                                projP = projects(tempMeeting("ProjectKey"))
                                If Not projP Is Nothing Then
                                    tempMeeting("ProjectFullName") = projP("ProjectNumber") & " - " & projP("ProjectName")
                                    tempMeeting("ProjectNumber") = projP("ProjectNumber")
                                    tempMeeting("AccountManagerName") = projP("AccountManagerName")
                                    tempMeeting("ProjectManagerName") = projP("ProjectManagerName")
                                End If
                            Else
                                projP = f.GetProjectRow(tempMeeting("ProjectKey"))
                                tempMeeting("ProjectFullName") = projP("ProjectNumber") & " - " & projP("ProjectName")
                                tempMeeting("ProjectNumber") = projP("ProjectNumber")
                                tempMeeting("AccountManagerName") = projP("AccountManagerName")
                                tempMeeting("ProjectManagerName") = projP("ProjectManagerName")
                                projects(tempMeeting("ProjectKey")) = projP
                            End If
                        End If

                        ' This test reads the source meeting's AllDayEvent, so rows marked all-day
                        ' only through AllDayCount keep their times and get hours from the clock.
                        ' For example, a start at 20:00 moves to the next day, an end at 04:00
                        ' moves back a day, and Hours is 0.
                        If u.OverrideBlank(meeting("AllDayEvent"), 0, "") = 1 Then
                            If IsDate(tempMeeting("EventStart")) Then
                                If Hour(tempMeeting("EventStart")) > 12 Then
                                    tempMeeting("EventStart") = DateAdd(DateInterval.Day, 1, tempMeeting("EventStart"))
                                End If
                            End If
                            If IsDate(tempMeeting("EventEnd")) Then
                                If Hour(tempMeeting("EventEnd")) < 12 Then
                                    tempMeeting("EventEnd") = DateAdd(DateInterval.Day, -1, tempMeeting("EventEnd"))
                                End If
                            End If
                            tempMeeting("Hours") = 0
                        Else
                            ' Rows that carry ScheduleDate take their Hours as given, rounded to 2
                            ' places, and are marked Rollup. Other timed meetings get minutes
                            ' divided by 60; for example, 90 minutes gives 1.5.
                            If meeting("ScheduleDate") IsNot Nothing Then
                                tempMeeting("Hours") = u.OverrideBlank(meeting("Hours"), 0, "", 2)
                                tempMeeting("Rollup") = 1
                            Else
                                tempMeeting("Hours") = u.Round(DateDiff(DateInterval.Minute, CDate(meeting("EventStart")), CDate(meeting("EventEnd"))) / 60, 2)
                            End If
                        End If
                        tempMeeting("PlanStart") = tempMeeting("EventStart")
                        tempMeeting("PlanComplete") = tempMeeting("EventEnd")

                        ' Shared-folder meetings are assigned to each attendee's UserKey in turn;
                        ' personal-calendar meetings are assigned to the calendar owner.
                        If calFolderKey = 0 Then
                            ' when look at all calendars
                            tempMeeting("UserKey") = u.OverrideBlank(userRow("UserKey"), 0, "")
                        Else
                            tempMeeting("UserKey") = calFolderKey
                        End If

                        tempMeeting("CompanyKey") = companyKey
                        ' Every weekday is marked as a working day and progress and actual hours
                        ' start at zero, so a meeting row is never shifted or reduced like a task.
                        ' A missing time zone falls back to 35, as in the company lookup.
                        tempMeeting("WorkSun") = 1
                        tempMeeting("WorkMon") = 1
                        tempMeeting("WorkTue") = 1
                        tempMeeting("WorkWed") = 1
                        tempMeeting("WorkThur") = 1
                        tempMeeting("WorkFri") = 1
                        tempMeeting("WorkSat") = 1
                        tempMeeting("PercComp") = 0
                        tempMeeting("ActualHours") = 0
                        tempMeeting("TimeZoneIndex") = u.OverrideBlank(meeting("TimeZoneIndex"), 35, "")

                        tempMeeting("Organizer") = u.OverrideBlank(meeting("AuthorName"))
                        tempMeeting("Location") = u.OverrideBlank(meeting("Location"))

                        ' The client fields come from ClientKey when it is above 0; otherwise they
                        ' come from the contact's company fields.
                        If u.OverrideBlank(meeting("ClientKey"), 0, "") > 0 Then
                            tempMeeting("ClientKey") = u.OverrideBlank(meeting("ClientKey"), 0, "")
                            tempMeeting("CustomerID") = u.OverrideBlank(meeting("CustomerID"))
                            tempMeeting("ClientName") = u.OverrideBlank(meeting("ClientName"))
                        Else
                            tempMeeting("ClientKey") = u.OverrideBlank(meeting("ContactCompanyKey"), 0, "")
                            tempMeeting("CustomerID") = u.OverrideBlank(meeting("ContactCompanyID"))
                            tempMeeting("ClientName") = u.OverrideBlank(meeting("ContactCompanyName"))
                        End If

                        meetingsRows.Add(tempMeeting)
                    Next
                Next

#Region "fentetec customization"
                ' Under the fentetec customization, only meetings whose name contains "[add]",
                ' "[Add]" or "[ADD]" are kept. Other casings, and meetings renamed "Private
                ' meeting", are dropped.
                If rights.hasCustomization("fentetec") Then
                    ' The match uses Contains on FormattedName and is case-sensitive, so each
                    ' accepted casing is listed as its own keyword.
                    Dim keyword1 As String = "[add]"
                    Dim keyword2 As String = "[Add]"
                    Dim keyword3 As String = "[ADD]"
                    Dim newMeetingsRows As New ArrayList
                    For j As Integer = 0 To meetingsRows.Count - 1
                        If meetingsRows(j)("FormattedName").Contains(keyword1) Or meetingsRows(j)("FormattedName").Contains(keyword2) Or meetingsRows(j)("FormattedName").Contains(keyword3) Then
                            newMeetingsRows.Add(meetingsRows(j))
                        End If
                    Next
                    meetingsRows = newMeetingsRows
                End If
#End Region


                ' Sorting runs after the customization filter, so only the kept rows are ordered
                ' by date before being sent as trafficCalendarEvents.rows.
                sortEventsByDate(meetingsRows)
                Dim meetingData As New ASObject
                meetingData("rows") = meetingsRows.ToArray

                data("trafficCalendarEvents") = meetingData
            End If


            nowStamp = Now
            response("timings")("debugMeetings") = (nowStamp.Ticks - pStamp.Ticks) / 10000000

            ' In calendar-only mode the response ends here, with grid data and meetings only: no
            ' tasks, buckets, time, users or roles, and no debugTotalRunTime.
            If getUserCalendarRights = False Then
                Return setResponse()
            End If
            pStamp = Now


            Dim includeTaskUserStatus As Boolean = u.OverrideBlank(parms("includeTaskUserStatus"), False)
            Dim includeCompletedTasks As Boolean = u.OverrideBlank(parms("includeCompletedTasks"), False)
            Dim includePastTasks As Boolean = u.OverrideBlank(parms("includePastTasks"), False)
            Dim includeAllPastTasks As Boolean = u.OverrideBlank(parms("includeAllPastTasks"), False)

            ' The task query gets its dates straight from s. It reads the temp tables built
            ' earlier on this session through @UseRecalcTempTable = 1. @SearchProjectKey is sent
            ' only when a project is being searched.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@StartDate", SqlDbType.DateTime, s("StartDate"))
            d.AddParameter("@EndDate", SqlDbType.DateTime, s("EndDate"))
            d.AddParameter("@ProjectStatusKey", SqlDbType.Int, 16, projectStatusKey)
            d.AddParameter("@SkillKey", SqlDbType.Int, 16, u.DBValue(skillKey, 0))

            If searchProjectKey > 0 Then
                d.AddParameter("@SearchProjectKey", SqlDbType.Int, 16, searchProjectKey)
            End If

            d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(GLCompanyKey, 0))

            d.AddParameter("@ProjectKey", SqlDbType.Int, 16, projectKey)
            d.AddParameter("@UnassignedOnly", u.OverrideBlank(s("UnassignedOnly"), 0, ""))
            d.AddParameter("@ExcludeZeroHourTasks", u.OverrideBlank(s("ExcludeZeroHourTasks"), 0, ""))
            d.AddParameter("@PredecessorsComplete", u.OverrideBlank(s("PredecessorsComplete"), 0, ""))
            'Start 1/12/09 mod
            d.AddParameter("@LoggedUserKey", SqlDbType.Int, 16, userKey)
            'End 1/12/09 mod

            d.AddParameter("@IncludeTaskUserStatus", u.DBBoolValue(includeTaskUserStatus))
            d.AddParameter("@IncludeCompletedTasks", u.DBBoolValue(includeCompletedTasks))
            d.AddParameter("@IncludePastTasks", u.DBBoolValue(includePastTasks))
            d.AddParameter("@IncludeAllPastTasks", u.DBBoolValue(includeAllPastTasks))
            d.AddParameter("@IncludeBuckets", u.DBBoolValue(loadBuckets))
            d.AddParameter("@IncludeActualHours", u.DBBoolValue(loadBuckets))
            d.AddParameter("@RecalcAllBuckets", u.OverrideBlank(s("RecalcAllBuckets"), 0, ""))

            d.AddParameter("@SelectUsers", selectedUserList)
            d.AddParameter("@DefaultTimeStart", SqlDbType.DateTime, sqlToday)
            d.AddParameter("@ParentClientKey", SqlDbType.Int, 16, u.DBValue(clientKey, -1))
            ' @UseRecalcTempTable = 1 ties this call to #RecalcTask, which only the full-mode
            ' branch creates; that is why calendar-only mode has already returned by this point.
            d.AddParameter("@UseRecalcTempTable", 1)

            debugSQL = addDebugSQL(debugSQL, "EXEC spTrafficStaffScheduleGetTasksPlat @CompanyKey = " &
                                                companyKey.ToString & ", @StartDate = '" & s("StartDate") & "'," &
                                                " @EndDate = '" & s("EndDate") & "'," &
                                                " @ProjectStatusKey = " & projectStatusKey.ToString & "," &
                                                " @SkillKey = " & IIf(IsDBNull(u.DBValue(skillKey, 0)), "NULL", skillKey.ToString) & "," &
                                                " @UserKey = NULL," &
                                                " @SearchProjectKey = " & IIf(searchProjectKey > 0, searchProjectKey.ToString, "NULL") & "," &
                                                " @GLCompanyKey = " & IIf(IsDBNull(u.DBValue(GLCompanyKey, 0)), "NULL", GLCompanyKey.ToString) & "," &
                                                " @ProjectKey = " & projectKey.ToString & "," &
                                                " @UnassignedOnly = " & u.OverrideBlank(s("UnassignedOnly"), 0, "").ToString & "," &
                                                " @ExcludeZeroHourTasks = " & u.OverrideBlank(s("ExcludeZeroHourTasks"), 0, "").ToString & "," &
                                                " @PredecessorsComplete = " & u.OverrideBlank(s("PredecessorsComplete"), 0, "").ToString & "," &
                                                " @LoggedUserKey = " & userKey.ToString & "," &
                                                " @IncludeTaskUserStatus = " & u.DBBoolValue(includeTaskUserStatus).ToString & "," &
                                                " @IncludeCompletedTasks = " & u.DBBoolValue(includeCompletedTasks).ToString & "," &
                                                " @IncludePastTasks = " & u.DBBoolValue(includePastTasks).ToString & "," &
                                                " @IncludeAllPastTasks = " & u.DBBoolValue(includeAllPastTasks).ToString & "," &
                                                " @IncludeBuckets = " & u.DBBoolValue(loadBuckets).ToString & "," &
                                                " @IncludeActualHours = " & u.DBBoolValue(loadBuckets).ToString & "," &
                                                " @RecalcAllBuckets = " & u.OverrideBlank(s("RecalcAllBuckets"), 0, "").ToString & "," &
                                                " @SelectUsers = " & selectedUserList.ToString & "," &
                                                " @DefaultTimeStart = '" & sqlToday.ToString & "'," &
                                                " @ParentClientKey = " & IIf(clientKey <> -1, clientKey.ToString, "NULL") & "," &
                                                " @UseRecalcTempTable = 1")

            'WJ-31608: Pass in extra long time for ScheduleGetTasks sp. This sp is where user will look for error.
            d.CommandTimeOut = 300
            Dim ds As DataSet
            Try
                ds = d.ExecuteDataset("spTrafficStaffScheduleGetTasksPlat")
            Catch e2 As Exception
                appendError(e2.Message)
            End Try

            If OriginalCalendarProcess = False Then
                If loadBuckets Then
                    ' Bucket mode reads four result tables: 0 is the task assignments, 1 is the
                    ' assignments needing recalculation, 2 is the buckets, and 3 goes to
                    ' loadForAssignmentFromList. With fewer than four, an error is appended and
                    ' the method returns early.
                    If ds Is Nothing OrElse ds.Tables.Count < 4 Then
                        appendError("Less than 4 tables returned", "row")
                        appendError("DB Errors: " & d.ErrorsHTML)
                        Return setResponse()
                    End If
                End If
            End If

            Debug.Print(debugSQL)

            nowStamp = Now
            response("timings")("debugLoadTasks") = (nowStamp.Ticks - pStamp.Ticks) / 10000000
            pStamp = Now

            Dim dv As DataView
            If d.Populated AndAlso ds IsNot Nothing Then
                If loadBuckets Then
                    dv = ds.Tables(2).DefaultView
                    Dim logApp As String = u.OverrideBlank(parms("application"))
                    If logApp.Length = 0 Then
                        ' Bucket processing requires the caller's application name for
                        ' TaskUserHour; without it, an exception is thrown instead of returning
                        ' partial buckets.
                        Throw New Exception("Application parameter not set")
                    End If
                    Dim taskDone As DataTable = ds.Tables(0)
                    ' DateTaskAssigned is converted with the user's time zone from rights, not the
                    ' company time zone used for sqlToday.
                    u.TableToLocalTime(taskDone, "DateTaskAssigned", rights.TimeZoneIndex)

                    Dim msHash As New Hashtable
                    Dim assignmentDone As DataTable = ds.Tables(1)

                    Dim tuh As New GALTEVIO.Framework.TaskUserHour(logApp, companyKey, userKey)
                    Dim recalcCount As Long = 0

                    response("Recalc Assignments Count") = assignmentDone.Rows.Count
                    ' When assignments need recalculation and the customization is off, buckets
                    ' are recalculated in one batch. dv is then reloaded from vTaskUserHour for
                    ' every task user in taskDone, keeping retainer rows and buckets from a week
                    ' before StartDate to a week after EndDate.
                    If Not hasCustomization("fusionPastBucket") Then
                        If assignmentDone.Rows.Count > 0 Then
                            response("timings")("_recalcBucketCount") = assignmentDone.Rows.Count.ToString

                            d.RemoveParameters()
                            d.AddParameter("@CompanyKey", companyKey)
                            Dim dsBucketRecalc As DataSet = d.ExecuteDataset("spScheduleBucketBatchLoad")

                            If Not dsBucketRecalc Is Nothing Then
                                tuh.dsRecalcData = dsBucketRecalc
                                tuh.recalcBucketsWithDataSet()
                            End If


                            ' The list is seeded with "0" so the IN clause is never empty. For
                            ' example, task users 11 and 12 give "0, 11, 12".
                            Dim taskUserKeyList As String = "0"
                            For Each assignmentDoneRow As DataRow In taskDone.Rows
                                taskUserKeyList &= ", " & u.OverrideNull(assignmentDoneRow("TaskUserKey"), 0).ToString
                            Next

                            d.RemoveParameters()
                            dv = d.ExecuteDataView(CommandType.Text, "SELECT" & vbTab & "v.*, p.PlanningProject, p.Retainer, p.RetainerKey " &
                                                                           "FROM vTaskUserHour v INNER JOIN tProject p (nolock) ON v.ProjectKey = p.ProjectKey " &
                                                                           "WHERE TaskUserKey IN (" & taskUserKeyList & ") AND (p.Retainer = 1 OR " & u.getSQLDateRange(DateAdd(DateInterval.Day, -7, s("StartDate")), DateAdd(DateInterval.Day, 7, s("EndDate")), "BucketStart") & ")")
                        End If
                        nowStamp = Now
                        response("timings")("debugRecalcBuckets") = (nowStamp.Ticks - pStamp.Ticks) / 10000000
                        pStamp = Now
                    End If


                    ' For each planning-project bucket, Hours becomes the task user's hours for
                    ' that bucket minus the planning project's hours for the same bucket from both
                    ' tables of sptTaskUserHourGetForPlanningProject; for example, 10 - (3 + 2) =
                    ' 5. Editing Hours does not change PlanningProject, so the row stays in the
                    ' filtered view.
                    dv.RowFilter = "PlanningProject = 1"

                    Dim taskUserHourValue As Double
                    For Each row As DataRowView In dv
                        Dim planningProjectHour As Double = 0
                        taskUserHourValue = 0
                        Dim planningProjectBucketStart As Date = row("BucketStart")

                        d.RemoveParameters()
                        d.AddParameter("@TaskUserKey", u.OverrideNull(row("TaskUserKey"), 0))
                        Dim tuhRows As DataTable = d.ExecuteDataTable("sptTaskUserHourGet")

                        If Not tuhRows Is Nothing Then
                            ' Only the first row whose BucketStart matches is used; if none
                            ' matches, taskUserHourValue stays 0 and the row's Hours can come out
                            ' negative.
                            For Each tuhRow In tuhRows.Rows
                                If tuhRow("BucketStart") = planningProjectBucketStart Then
                                    taskUserHourValue = u.OverrideNull(tuhRow("Hours"), 0, 2)
                                    Exit For
                                End If
                            Next
                        End If

                        d.RemoveParameters()
                        d.AddParameter("@PlanningProjectKey", u.OverrideNull(row("ProjectKey"), 0))
                        d.AddParameter("@TaskUserKey", u.OverrideNull(row("TaskUserKey"), 0))
                        Dim ds2 As DataSet = d.ExecuteDataset("sptTaskUserHourGetForPlanningProject")

                        ' The row is changed only when exactly two tables come back. In each table
                        ' only the first matching bucket counts; otherwise Hours keeps its loaded
                        ' value.
                        If ds2.Tables.Count = 2 Then
                            Dim dt As DataTable
                            dt = ds2.Tables(0)
                            For Each dataRow In dt.Rows
                                If dataRow("BucketStart") = planningProjectBucketStart Then
                                    planningProjectHour += u.OverrideNull(dataRow("Hours"), 0, 2)
                                    Exit For
                                End If
                            Next

                            dt = ds2.Tables(1)
                            For Each dataRow In dt.Rows
                                If dataRow("BucketStart") = planningProjectBucketStart Then
                                    planningProjectHour += u.OverrideNull(dataRow("Hours"), 0, 2)
                                    Exit For
                                End If
                            Next

                            row.BeginEdit()
                            row("Hours") = taskUserHourValue - planningProjectHour
                            row.EndEdit()
                        End If
                    Next


                    Dim retainerDS As New ASObject

                    ' Retainer rows are reloaded from sptTaskUserHourGetForRetainerList. Distinct
                    ' RetainerKeys are gathered as keys of retainerDS, so repeats collapse to one
                    ' key, and then written to #RetainerKeys. The call is made from the previous
                    ' Monday.
                    dv.RowFilter = "Retainer = 1"

                    If dv.Count > 0 Then
                        Dim lastMonday As Date = GALTEVIO.Framework.TaskUserHour.getPreviousMonday(Today)
                        For Each row As DataRowView In dv
                            retainerDS(u.OverrideNull(row("RetainerKey"), 0).ToString) = True
                        Next

                        'WJ-28464: tempTable creation to avoid parameter limit.
                        'WJ-28545: Actually using the data that is loaded to the tempTable to avoid duplicate hours.
                        Dim createTempTableStatement As String = "CREATE TABLE #RetainerKeys(RetainerKey int NULL)"
                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, createTempTableStatement, True)

                        For Each rk As DictionaryEntry In retainerDS
                            d.ExecNonQuery(CommandType.Text, "INSERT #RetainerKeys (RetainerKey) VALUES (" & rk.Key & ")")
                        Next

                        d.RemoveParameters()
                        d.AddParameter("@StartDate", lastMonday)
                        Dim ds3 As DataSet = d.ExecuteDataset("sptTaskUserHourGetForRetainerList")

                        Dim dt As DataTable = ds3.Tables(0)
                        Dim dt2 As DataTable = ds3.Tables(1)

                        ' Per bucket, Hours becomes the first AdjustedHours row that matches
                        ' retainer, bucket start, user and service. The date is written in
                        ' invariant MM/dd/yyyy HH:mm:ss form between # marks, as the
                        ' DataTable.Select expression syntax requires for date literals.
                        For Each row As DataRowView In dv
                            Dim rowSearch As String = u.OverrideNull(row("TaskUserKey"), 0).ToString
                            row.BeginEdit()
                            ' If Select fails here, the error is ignored and the row keeps its
                            ' current Hours.
                            Try
                                'Fix for JT-27015.
                                Dim findString As String = "RetainerKey = " & u.OverrideNull(row("RetainerKey"), 0).ToString & " And BucketStart = #" & CDate(row("BucketStart")).ToString("MM/dd/yyyy HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "# AND UserKey = " & u.OverrideNull(row("UserKey"), 0).ToString & " AND ServiceKey = " & u.OverrideNull(row("ServiceKey"), 0).ToString
                                Dim findRows() As DataRow = dt.Select(findString)
                                If findRows.Length > 0 Then
                                    Dim findRow As DataRow = findRows(0)
                                    If Not findRow Is Nothing Then
                                        row("Hours") = u.OverrideNull(findRow("AdjustedHours"), 0, 2)
                                    End If
                                End If

                            Catch ex As Exception

                            End Try
                            row.EndEdit()
                        Next

                        ' The second result table holds totals per task user: each
                        ' TotalAdjustedHours replaces Hours on the first taskDone row with the
                        ' same TaskUserKey. Rows with no total keep their Hours, and an error on a
                        ' row is ignored.
                        For Each findRow As DataRow In dt2.Rows
                            Dim findTUK As Long = u.OverrideNull(findRow("TaskUserKey"), 0)
                            Dim findRows() As DataRow = taskDone.Select("TaskUserKey = " & findTUK)
                            If findRows.Length > 0 Then
                                Dim replaceRow As DataRow = findRows(0)
                                If Not replaceRow Is Nothing Then
                                    Try
                                        replaceRow.BeginEdit()
                                        replaceRow("Hours") = u.OverrideNull(findRow("TotalAdjustedHours"), 0, 2)
                                        replaceRow.EndEdit()
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        Next

                    End If

                    ' The filter is cleared so the bucket view shows every row again after the
                    ' planning and retainer passes.
                    dv.RowFilter = ""

                    Try
                        'This code creates grid for online task. Online task are not place in planning project so they should not show in bucket.
                        Dim dvOnline As DataView = taskDone.DefaultView
                        ' For each planning-project task, Hours is reduced by the current-table
                        ' buckets dated before last Monday plus the past-due-table buckets dated
                        ' on or after it. For example, 20 - (4 + 1) gives 15. An error stops the
                        ' loop, keeps edits already made and appends the message.
                        dvOnline.RowFilter = "PlanningProject = 1"

                        Dim lastMondayOnline As Date = GALTEVIO.Framework.TaskUserHour.getPreviousMonday(Today)
                        For Each row As DataRowView In dvOnline
                            Dim planningProjectHourOnline As Double = 0
                            Dim rowServiceKey As Long = u.OverrideNull(row("ServiceKey"), 0)

                            d.RemoveParameters()
                            d.AddParameter("@PlanningProjectKey", u.OverrideNull(row("ProjectKey"), 0))
                            d.AddParameter("@UserKey", u.OverrideNull(row("UserKey"), 0))
                            d.AddParameter("@ServiceKey", rowServiceKey)
                            Dim ds4 As DataSet = d.ExecuteDataset("sptTaskUserHourGetForPlanningProject")

                            Dim dt4 As DataTable
                            Dim dt5 As DataTable

                            dt4 = ds4.Tables(0) 'pastdue
                            dt5 = ds4.Tables(1) 'current

                            For Each dataRow In dt5.Rows
                                If dataRow("BucketStart") < lastMondayOnline Then
                                    planningProjectHourOnline += u.OverrideNull(dataRow("Hours"), 0, 2)
                                End If
                            Next

                            For Each dataRow As DataRow In dt4.Rows
                                If dataRow("BucketStart") >= lastMondayOnline Then
                                    planningProjectHourOnline += u.OverrideNull(dataRow("Hours"), 0, 2)
                                End If
                            Next

                            row.BeginEdit()
                            row("Hours") = u.OverrideNull(row("Hours"), 0, 2) - planningProjectHourOnline
                            row.EndEdit()
                        Next
                    Catch e2 As Exception
                        appendError(e2.Message)
                    End Try

                    Dim sendMeData As New ASObject
                    ' The task rows are converted after every Hours edit above, and
                    ' loadForAssignmentFromList then works on that converted array together with
                    ' the bucket view and result table 3.
                    sendMeData("rows") = getArrayFromDataTable(taskDone)

                    GALTEVIO.Framework.TaskUserHour.loadForAssignmentFromList(companyKey, sendMeData("rows"), dv, ds.Tables(3).DefaultView, s("StartDate"), s("EndDate"))

                    ' dv.Table is the whole underlying table, not the filtered view, so every
                    ' bucket row is sent regardless of RowFilter.
                    data("trafficBuckets") = dv.Table

                    'End 1/12/09 mod
                    data.Add("trafficTasks", sendMeData)
                End If
            End If

            nowStamp = Now
            response("timings")("debugBucketTasks") = (nowStamp.Ticks - pStamp.Ticks) / 10000000
            pStamp = Now

            ' The time query runs unless skipTime is set. It takes the same date, project, GL,
            ' client and status values as the task query, but none of the list filters.
            If u.OverrideBlank(parms("skipTime"), False, "") = False Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                d.AddParameter("@StartDate", SqlDbType.DateTime, s("StartDate"))
                d.AddParameter("@EndDate", SqlDbType.DateTime, s("EndDate"))
                If searchProjectKey > 0 Then
                    d.AddParameter("@SearchProjectKey", SqlDbType.Int, 16, searchProjectKey)
                End If
                d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(GLCompanyKey, 0))
                d.AddParameter("@LoggedUserKey", SqlDbType.Int, 16, userKey)
                d.AddParameter("@DefaultTimeStart", SqlDbType.DateTime, sqlToday)
                d.AddParameter("@ParentClientKey", SqlDbType.Int, 16, u.DBValue(clientKey, -1))
                d.AddParameter("@ProjectStatusKey", SqlDbType.Int, 16, projectStatusKey)
                Dim timeDone As DataTable = d.ExecuteDataTable("spTrafficStaffScheduleGetTime")
                'End 1/12/09 mod
                If d.Populated Then
                    data.Add("trafficTime", timeDone)
                End If

                nowStamp = Now
                response("timings")("debugTSSGTime") = (nowStamp.Ticks - pStamp.Ticks) / 10000000
                pStamp = Now
            End If

            ' key lists pasted into the queries below are reduced to whole numbers
            Dim keyList As Func(Of String, String) = Function(keys) String.Join(",", keys.Split(","c).Where(Function(k) k.Trim.Length > 0).Select(Function(k) CLng(Val(k)).ToString()))

            ' keyList splits on commas, drops blank entries and sends each through Val and CLng;
            ' for example, "3, 7,,x" becomes "3,7,0". It relies on the comma form the lists were
            ' given when the temp tables were built.
            If u.OverrideBlank(parms("skipUsers"), False, "") = False Then
                query = "  Select Distinct "
                query += " ta.UserKey, "
                query += " ta.UserName As FormattedName, "
                'I'm not sure if this entity should be lowercased ("tUser") The push to client change has reverted the changes for
                'WJ-19047 but I'm unsure if it's intentionally. Leaving it as is until we understand to avoid a load time regression.
                query += " 'Users' AS Entity, "
                ' One row is returned per distinct user, with office and department names,
                ' defaulting to 'No Office' and 'No Department', for grouping, plus daily hour
                ' targets that default to 0 when no preference row exists.
                query += " 'Users' AS NoGroupName, "
                query += " ISNULL(u.OfficeKey, 0) as IndexOfficeKey, "
                query += " ISNULL(o.OfficeName, 'No Office') as IndexOfficeName, "
                query += " ISNULL(u.DepartmentKey, 0) as IndexDepartmentKey, "
                query += " ISNULL(d.DepartmentName, 'No Department') as IndexDepartmentName, "
                query += " u.TimeZoneIndex, ISNULL(usp.HoursSunday, 0) as HoursSunday, ISNULL(usp.HoursMonday, 0) as HoursMonday, ISNULL(usp.HoursTuesday, 0) as HoursTuesday, ISNULL(usp.HoursWednesday, 0) as HoursWednesday, ISNULL(usp.HoursThursday, 0) as HoursThursday , ISNULL(usp.HoursFriday, 0) as HoursFriday , ISNULL(usp.HoursSaturday, 0) as HoursSaturday, usp.MinHoursPerWeek, usp.RequireMinHoursPerWeek, usp.RequireMinimumHours "
                query += " from vTaskUser ta (nolock) "
                query += " Inner Join tUser u (nolock) On ta.UserKey = u.UserKey "
                query += " Left Outer Join tUserPreference usp (nolock) On u.UserKey = usp.UserKey "
                query += " Left Outer Join tOffice o (nolock) On u.OfficeKey = o.OfficeKey "
                query += " Left Outer Join tDepartment d (nolock) On u.DepartmentKey = d.DepartmentKey "
                ' With a project chosen and ShowEveryone off, the join keeps only users who have
                ' an assignment on that project.
                If projectKey > 0 AndAlso u.OverrideBlank(s("ShowEveryone"), 0, "") = 0 Then
                    'Requested to show all users on assignment to schedule a meeting or administrative task. Otherwise just the users assigned exactly.
                    query += " INNER JOIN tAssignment a (nolock) ON u.UserKey = a.UserKey AND a.ProjectKey = " & projectKey
                End If
                query += " Where ta.UserActive = 1 AND ta.CompanyKey = " & companyKey
                ' A status list takes precedence over the single status value; the single value
                ' adds a clause only for -1 or -2.
                If projectStatusKeys.Length > 0 Then
                    query &= " AND ta.ProjectStatusKey in (" & keyList(projectStatusKeys) & ") "
                Else
                    If projectStatusKey = -1 Then
                        query += " AND ta.Active = 1 "
                    End If
                    If projectStatusKey = -2 Then
                        query += " AND ta.Active = 0 "
                    End If
                End If
                'Start 1/12/09 mod
                If departmentKey.Length > 0 Then
                    ' The department and office filters use the user's own keys, while the
                    ' project-office filter uses the task's OfficeKey; a missing key counts as 0,
                    ' so 0 in a list matches users or tasks without one.
                    query += " AND ISNULL(u.DepartmentKey, 0) in (" & keyList(departmentKey) & ")"
                End If
                If officeKey.Length > 0 Then
                    query += " AND ISNULL(u.OfficeKey, 0) in (" & keyList(officeKey) & ")"
                End If
                If PRJOfficeKey.Length > 0 Then
                    query += " AND ISNULL(ta.OfficeKey, 0) in (" & keyList(PRJOfficeKey) & ")"
                End If
                If projectTypeKeys.Length > 0 Then
                    query += " AND ISNULL(ta.ProjectTypeKey, 0) in (" & keyList(projectTypeKeys) & ")"
                End If
                If campaignKeys.Length > 0 Then
                    query += " AND ISNULL(ta.CampaignKey, 0) in (" & keyList(campaignKeys) & ")"
                End If
                If clientKeys.Length > 0 Then
                    query += " AND ISNULL(ta.ClientKey, 0) in (" & keyList(clientKeys) & ")"
                End If
                If priorities.Length > 0 Then
                    query += " AND ISNULL(ta.TaskPriorityKey, 0) in (" & keyList(priorities) & ")"
                End If
                'End 1/12/09 mod
                If skillKey > 0 Then
                    ' Skill, service and team filters keep a user who belongs to any of the listed
                    ' keys, through subqueries on the membership tables.
                    query += " AND u.UserKey IN (SELECT UserKey FROM tUserSkill (NOLOCK) WHERE SkillKey = " & skillKey & ") "
                End If
                If serviceKey.Length > 0 Then
                    query += " AND u.UserKey IN (SELECT UserKey FROM tUserService (NOLOCK) WHERE ServiceKey in (" & keyList(serviceKey) & "))"
                End If
                If teamKeys.Length > 0 Then
                    query += " AND u.UserKey IN (SELECT UserKey FROM tTeamUser (NOLOCK) WHERE TeamKey in (" & keyList(teamKeys) & "))"
                End If
                If assignedUserKeys.Length > 0 Then
                    query += " AND ISNULL(ta.UserKey, 0) in (" & keyList(assignedUserKeys) & ")" 'ta is taskuser, u is user
                End If
                ' This value is compared with 2 and 3 here; 1 adds no clause, so every user is
                ' kept.
                If selectedUserList = 2 Then ' "1" = "All Users" ' radioHourlyUsers
                    query += " AND ISNULL(u.Contractor, 0) =  0"
                End If
                If selectedUserList = 3 Then ' "2" = "Contractors" ' radioContractorsOnly
                    query += " AND ISNULL(u.Contractor, 0) =  1"
                End If
                If searchProjectKey > 0 Then
                    query += " AND ta.ProjectKey = " & searchProjectKey
                End If
                ' Client rollup is applied directly in SQL here, through the parent company,
                ' rather than through the lookup set used for events.
                If clientKey > 0 Then
                    '2/2/2012 JT-34690 Remove rollup logic and instead use actual client filter logic that is utilized for performance on client side.
                    query += " AND (ta.ClientKey =  " & clientKey & " or ta.ClientKey in (select CompanyKey from tCompany (nolock) where ParentCompanyKey = " & clientKey & "))"

                End If
                'Start 1/12/09 mod
                If restrictToGLCompany() Then
                    ' When GL restriction applies, only users whose GL company appears in the
                    ' logged-in user's access list are kept; a user with no GL company counts as
                    ' 0.
                    query += "AND ISNULL(u.GLCompanyKey, 0) IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey =" & userKey & ") " & vbCrLf
                End If
                'End 1/12/09 mod
                query += " Order By FormattedName"
                d.RemoveParameters()
                ' Rows are ordered by name and added to the response under "trafficUsers".
                addTable(d.ExecuteDataTable(CommandType.Text, query), "trafficUsers")

                nowStamp = Now
                response("timings")("debugTUGet") = (nowStamp.Ticks - pStamp.Ticks) / 10000000
                pStamp = Now
            End If

            'Start 1/12/09 mod
            If u.OverrideBlank(parms("skipRoles"), False, "") = False Then
                ' Roles are the services on unassigned task rows (ta.UserKey IS NULL), grouped by
                ' the service's department; office is fixed to 0 and 'No Office'. Most user
                ' filters are mirrored here, but not office, skill, team, contractor or GL
                ' restriction.
                query = "  Select Distinct "
                query += " ta.ServiceKey,"
                query += " s.Description AS FormattedName, "
                query += " 'Service' AS Entity, "
                query += " 'Roles' AS NoGroupName, "
                query += " 0 as IndexOfficeKey, "
                query += " 'No Office' as IndexOfficeName, "
                query += " ISNULL(s.DepartmentKey, 0) as IndexDepartmentKey, "
                query += " ISNULL(d.DepartmentName, 'No Department') as IndexDepartmentName "
                query += " from vTaskUser ta (nolock) "
                query += " inner Join tService s (nolock) on ta.ServiceKey = s.ServiceKey "
                query += " Left Outer Join tDepartment d (nolock) On s.DepartmentKey = d.DepartmentKey "
                If projectKey > 0 AndAlso u.OverrideBlank(s("ShowEveryone"), 0, "") = 0 Then
                    'Requested to show all users on assignment to schedule a meeting or administrative task. Otherwise just the users assigned exactly.
                    query += " INNER JOIN tAssignment a (nolock) ON ta.UserKey = a.UserKey AND a.ProjectKey = " & projectKey
                End If
                query += " Where ta.ServiceActive = 1 AND ta.UserKey IS NULL AND ta.CompanyKey = " & companyKey
                If projectStatusKeys.Length > 0 Then
                    query &= " AND ta.ProjectStatusKey in (" & keyList(projectStatusKeys) & ") "
                Else
                    If projectStatusKey = -1 Then
                        query += " AND ta.Active = 1 "
                    End If
                    If projectStatusKey = -2 Then
                        query += " AND ta.Active = 0 "
                    End If
                End If
                If departmentKey.Length > 0 Then
                    query += " AND ISNULL(s.DepartmentKey, 0) in (" & keyList(departmentKey) & ")"
                End If
                If projectTypeKeys.Length > 0 Then
                    query += " AND ISNULL(ta.ProjectTypeKey, 0) in (" & keyList(projectTypeKeys) & ")"
                End If
                If PRJOfficeKey.Length > 0 Then
                    query += " AND ISNULL(ta.OfficeKey, 0) in (" & keyList(PRJOfficeKey) & ")"
                End If
                If campaignKeys.Length > 0 Then
                    query += " AND ISNULL(ta.CampaignKey, 0) in (" & keyList(campaignKeys) & ")"
                End If
                If clientKeys.Length > 0 Then
                    query += " AND ISNULL(ta.ClientKey, 0) in (" & keyList(clientKeys) & ")"
                End If
                If priorities.Length > 0 Then
                    query += " AND ISNULL(ta.TaskPriorityKey, 0) in (" & keyList(priorities) & ")"
                End If
                If serviceKey.Length > 0 Then
                    query += " AND s.ServiceKey in (" & keyList(serviceKey) & ")"
                End If
                If assignedUserKeys.Length > 0 Then
                    query += " AND ISNULL(ta.UserKey, 0) in (" & keyList(assignedUserKeys) & ")" 'ta is taskuser, u is user
                End If
                If searchProjectKey > 0 Then
                    query += " AND ta.ProjectKey = " & searchProjectKey
                End If
                If clientKey > 0 Then
                    '2/2/2012 JT-34690 Remove rollup logic and instead use actual client filter logic that is utilized for performance on client side.
                    query += " AND (ta.ClientKey =  " & clientKey & " or ta.ClientKey in (select CompanyKey from tCompany (nolock) where ParentCompanyKey = " & clientKey & "))"
                End If
                query += " Order By FormattedName"
                d.RemoveParameters()
                addTable(d.ExecuteDataTable(CommandType.Text, query), "trafficRoles")

                nowStamp = Now
                response("timings")("debugTRGet") = (nowStamp.Ticks - pStamp.Ticks) / 10000000
                pStamp = Now

                ' For a chosen project, actual hours are summed per user and per task, where
                ' DetailTaskKey is used when present and TaskKey otherwise.
                If projectKey > 0 Then
                    query = "SELECT UserKey, ISNULL(DetailTaskKey, TaskKey) as DetailTaskKey, SUM(ActualHours) AS ActualHours FROM tTime (nolock) "
                    query += " WHERE ProjectKey = " & projectKey
                    query += " GROUP BY UserKey, ISNULL(DetailTaskKey, TaskKey)"
                    d.RemoveParameters()
                    addTable(d.ExecuteDataTable(CommandType.Text, query), "projectActualHours")

                    nowStamp = Now
                    response("timings")("debugPAHGet") = (nowStamp.Ticks - pStamp.Ticks) / 10000000
                    pStamp = Now
                End If
            End If
            'End 1/12/09 mod

            response("timings")("debugTotalRunTime") = (nowStamp.Ticks - stamp.Ticks) / 10000000

            ' debugTotalRunTime uses the last nowStamp taken, so it spans up to the last timed
            ' phase rather than to this line. AutoCloseConnection is restored before the response
            ' is built.
            d.AutoCloseConnection = True
            Return setResponse()
        End Function

    End Class
End Namespace
