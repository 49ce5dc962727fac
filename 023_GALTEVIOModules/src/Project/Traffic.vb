' Server-side handlers for schedule and project screens, compiled only when the CLIENT symbol is
' not defined. Each public function calls initRequest first, reads its inputs from parms, runs
' stored procedures or composed SQL text, and puts its results into data or response before
' returning through setEndTime or setResponse. The calendar methods gather blockout days, calendar
' events, tasks, time entries and staff or role lists for a date range and a set of filters. The
' update methods reassign task users, change task and project fields, mark assignments complete,
' reschedule projects and send notifications. The class fields tie the update methods together:
' the DBSession s must be loaded for the current user before NotifyUsers, RescheduleProjects or
' either UpdateAssignment runs, and mhProjects collects projects during updateSelected so each one
' is rescheduled once at the end.
#If Not CLIENT Then
Imports System.Data.SqlClient
Imports System.Math
Imports System.Web
Imports System.Web.HttpServerUtility
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Project
''' <summary>
''' Inherits RemoteObjectHandler, and every public function relies on its request plumbing:
''' initRequest, parms, data, response, addTable, appendError, setEndTime and setResponse. When
''' initRequest fails, a function returns response straight away, so none of its queries or updates
''' run for that request.
''' </summary>
Public Class Traffic
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Shared session object. getStaffCalendarTasksEvents2, UpdateProjectSingle,
    ''' UpdateProjectMultiple, updateSelected, updateTask and updateProject load it with
    ''' Load("user", userKey) before they use it. NotifyUsers, RescheduleProjects and both
    ''' UpdateAssignment overloads read it without loading it, so their callers must load it first.
    ''' </summary>
    Private s As New DBSession
    ''' <summary>
    ''' Collects one HTML line per assignment that AddWarning rejects during updateSelected. After
    ''' its loop, updateSelected reports the whole text in a single error.
    ''' </summary>
    Private msWarningMsg As String = ""
    Private WarningBox As System.Web.UI.HtmlControls.HtmlGenericControl
    Private msStatus As String = ""

    ''' <summary>
    ''' Keys of projects whose assignment dates were changed by UpdateAssignment(TaskUserKey). The
    ''' key and the value are both the project key, so a project appears only once however many of
    ''' its assignments change. RescheduleProjects walks this table after the loop.
    ''' </summary>
    Private mhProjects As New Hashtable
    ''' <summary>
    ''' Chooses the completion date for assignments that have none; updateSelected sets it for each
    ''' call. 0 uses today, 1 the planned complete date, and 2 the value of msActualComplete.
    ''' </summary>
    Private miSetCompleteTo As Short = 0 'To actual
    ''' <summary>
    ''' Completion date string used when miSetCompleteTo is 2. It starts as today's short date, and
    ''' updateSelected overwrites it from the actualDate parameter.
    ''' </summary>
    Private msActualComplete As String = Now.ToShortDateString
    ''' <summary>
    ''' Functions instance used by UpdateAssignment, RescheduleProjects, the task-level
    ''' UpdateAssignment and updateProject. Several other methods declare a local f that hides this
    ''' field inside their own bodies.
    ''' </summary>
    Private f As New Functions

    ''' <summary>
    ''' Returns the company's user-service and user-skill lists as the tables userServices and
    ''' userSkills. Each table is added only when its procedure returned rows, so the client must
    ''' cope with either key being absent.
    ''' </summary>
    Public Function getUsersInfo(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        'Loading UserInfo for a project does not belong to load UserInfo, so I created a separate method, but it can be replaced
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        Dim dt As DataTable = d.ExecuteDataTable("sptUserServiceGetCompanyList")
        If d.Populated Then
            MyBase.addTable(dt, "userServices")
        End If


        'Same as above. Not belong, but can be moved.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        dt = d.ExecuteDataTable("sptUserSkillGetCompanyList")
        If d.Populated Then
            MyBase.addTable(dt, "userSkills")
        End If

        setEndTime()
        Return response

    End Function

    ''' <summary>
    ''' Builds the whole schedule view for a date range in one response. It returns blockout days,
    ''' the calendar events of matching staff reshaped as task-like rows (trafficCalendarEvents),
    ''' scheduled tasks (trafficTasks), time entries (trafficTime), staff (trafficUsers), unassigned
    ''' roles (trafficRoles) and, when a ProjectKey is given, actual hours per user and task. The
    ''' time each stage takes is added to response under a debug key.
    ''' </summary>
    Public Function getStaffCalendarTasksEvents2(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then _
            Return response

        Dim dt As DataTable
        Dim sProjectStatusKeys As String
        Dim sDepartmentKeys As String
        Dim lOfficeKey As Long
        Dim lProjectKey As Long
        Dim lSearchProjectKey As Long
        Dim lClientKey As Long
        Dim sTeamKeys As String
        Dim sProjectTypeKeys As String
        Dim lServiceKey As Long
        Dim lSkillKey As Long
        Dim lAssignedUserKey As Long
        Dim lProjectStatusKey As Integer

        Dim sStartDate As String = ""
        Dim sEndDate As String = ""
        Dim CurrentDate As DateTime = Now
        Dim slm As New CommonFunctions.ListManager
        slm.companyKey = companyKey
        slm.userKey = userKey

        'I need to send in those Hashtables, but it can be that classes, to validate Blackouts
        'I can send result of that method getBlockOutOnScheduleAll
        ' to the Client side in Hashtable, can check it Date and validate on that side with any implementation

        data.Add("blockoutDays", slm.getBlockOutOnScheduleAll(False, True, Nothing, DateTime.MinValue, DateTime.MinValue, False))

        Dim t2 = Now
        ' Ticks are 100-nanosecond units, so dividing the difference by 10,000,000 gives seconds.
        ' For example, a stage that takes 25,000,000 ticks is reported as 2.5. CurrentDate is
        ' reset after each measurement so that each debug key times only its own stage.
        response.Add("debugBOOS", (t2.Ticks - CurrentDate.Ticks) / 10000000)
        CurrentDate = Now

        sStartDate = parms("StartDate")
        sEndDate = parms("EndDate")
        ' SelectProjectStatus falls back to -1. The staff and role queries below treat -1 as
        ' active projects only and -2 as inactive projects only. Any other value, such as the -3
        ' set for a project search, adds no status clause.
        lProjectStatusKey = OverrideBlank(parms("SelectProjectStatus"), -1, "")
        sProjectStatusKeys = OverrideBlank(parms("ProjectStatusKeys"), "")


        ' A GLCompanyKey of 0 means no GL company was chosen. In that case, when the session is
        ' restricted to GL companies, the event filter further down uses the user's accessible GL
        ' companies instead.
        Dim lGLCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), 0, "")
        sDepartmentKeys = OverrideBlank(parms("DepartmentKeys"), "")
        lOfficeKey = OverrideBlank(parms("OfficeKey"), 0, "")
        lServiceKey = OverrideBlank(parms("ServiceKey"), 0, "")
        lSkillKey = OverrideBlank(parms("SkillKey"), 0, "")
        lAssignedUserKey = OverrideBlank(parms("AssignedUserKey"), 0, "")
        lProjectKey = OverrideBlank(parms("ProjectKey"), 0, "")
        lSearchProjectKey = OverrideBlank(parms("SearchProjectKey"), 0, "")
        lClientKey = OverrideBlank(parms("ClientKey"), 0, "")
        sTeamKeys = OverrideBlank(parms("TeamKeys"), "")

        sProjectTypeKeys = OverrideBlank(parms("ProjectTypeKeys"), "")

        ' A search for one project overrides the status filters so that the project is found
        ' whatever its status. The status list is cleared, and the key becomes -3, which neither
        ' the Active = 1 branch nor the Active = 0 branch matches.
        If lSearchProjectKey > 0 Then
            sProjectStatusKeys = ""
            lProjectStatusKey = -3 'search all project statuses
        End If

        '''''''''''''''''''''''''''''''''''''''''''''''''''
        'CREATE TEMP TABLES FOR FILTERS THAT CONNECT TO TIMEENTRY KEY!
        '''''''''''''''''''''''''''''''''''''''''''''''''

        Dim sSQL As String

        ' Key lists arrive pipe-separated, often ending with a pipe. Removing that last pipe first
        ' keeps the later Split from producing an empty final entry; for example, "4|9|" becomes
        ' "4|9".
        If sDepartmentKeys.EndsWith("|") Then
            sDepartmentKeys = sDepartmentKeys.Remove(sDepartmentKeys.Length - 1)
        End If
        If sProjectStatusKeys.EndsWith("|") Then
            sProjectStatusKeys = sProjectStatusKeys.Remove(sProjectStatusKeys.Length - 1)
        End If
        If sTeamKeys.EndsWith("|") Then
            sTeamKeys = sTeamKeys.Remove(sTeamKeys.Length - 1)
        End If

        If sProjectTypeKeys.EndsWith("|") Then
            sProjectTypeKeys = sProjectTypeKeys.Remove(sProjectTypeKeys.Length - 1)
        End If

        ' The #temp tables created next belong to the SQL Server session that creates them.
        ' Automatic closing is therefore switched off for the rest of the method so that the
        ' connection stays the same, and it is set back to True once the last query has run.
        d.AutoCloseConnection = False

        d.RemoveParameters(False)
        ' The table is always created, even when no department keys were sent, so it exists either
        ' way; an empty table stands for no department filter.
        sSQL = "create table #departmentKeys (DepartmentKey int null)"
        d.ExecNonQuery(CommandType.Text, sSQL)
        If Len(sDepartmentKeys) > 0 Then
            ' Doubled pipes are collapsed and the remaining pipes turned into commas, and then
            ' ToKeyList forces each entry to a whole number. For example, "3||5" becomes "3|5" and
            ' then "3,5". A non-numeric entry such as "x" becomes 0 and is inserted as key 0.
            sDepartmentKeys = Replace(Replace(sDepartmentKeys, "||", "|"), "|", ",")
            sDepartmentKeys = ToKeyList(sDepartmentKeys)
            Dim arrDepartmentKeys As Array = sDepartmentKeys.Split(",")
            Dim ndx As Integer
            For ndx = 0 To arrDepartmentKeys.Length - 1
                ' Each key gets its own INSERT statement, so a list of n keys costs n separate
                ' commands.
                If OverrideBlank(arrDepartmentKeys(ndx)).Length > 0 Then
                    sSQL = "insert #departmentKeys (DepartmentKey) "
                    sSQL &= " values (" & OverrideBlank(arrDepartmentKeys(ndx), 0, "") & ") "
                    d.ExecNonQuery(CommandType.Text, sSQL)
                End If
            Next
        End If


        d.RemoveParameters(False)
        ' Teams follow the same pattern as departments. The table is always created and receives
        ' one row per entry of the cleaned list, and the same comma list is reused later in the
        ' team subquery of the staff query.
        sSQL = "create table #teamKeys (TeamKey int null)"
        d.ExecNonQuery(CommandType.Text, sSQL)
        If Len(sTeamKeys) > 0 Then
            sTeamKeys = Replace(Replace(sTeamKeys, "||", "|"), "|", ",")
            sTeamKeys = ToKeyList(sTeamKeys)
            Dim arrTeamKeys As Array = sTeamKeys.Split(",")
            Dim ndx As Integer
            For ndx = 0 To arrTeamKeys.Length - 1
                If OverrideBlank(arrTeamKeys(ndx)).Length > 0 Then
                    sSQL = "insert #teamKeys (TeamKey) "
                    sSQL &= " values (" & OverrideBlank(arrTeamKeys(ndx), 0, "") & ") "
                    d.ExecNonQuery(CommandType.Text, sSQL)
                End If
            Next
        End If


        d.RemoveParameters(False)
        ' Project types follow the same pattern. The cleaned comma list is reused later in the
        ' ProjectTypeKey IN clauses of both the staff query and the role query.
        sSQL = "create table #projectTypeKeys (ProjectTypeKey int null)"
        d.ExecNonQuery(CommandType.Text, sSQL)
        If Len(sProjectTypeKeys) > 0 Then
            sProjectTypeKeys = Replace(Replace(sProjectTypeKeys, "||", "|"), "|", ",")
            sProjectTypeKeys = ToKeyList(sProjectTypeKeys)
            Dim arrProjectTypeKeys As Array = sProjectTypeKeys.Split(",")
            Dim ndx As Integer
            For ndx = 0 To arrProjectTypeKeys.Length - 1
                If OverrideBlank(arrProjectTypeKeys(ndx)).Length > 0 Then
                    sSQL = "insert #projectTypeKeys (ProjectTypeKey) "
                    sSQL &= " values (" & OverrideBlank(arrProjectTypeKeys(ndx), 0, "") & ") "
                    d.ExecNonQuery(CommandType.Text, sSQL)
                End If
            Next
        End If


        d.RemoveParameters(False)
        ' #projectStatusKeys is filled from the cleaned sProjectStatusKeys. That string is reused
        ' as a comma list in the IN clauses of the staff and role queries, where it takes
        ' precedence over lProjectStatusKey.
        sSQL = "create table #projectStatusKeys (ProjectStatusKey int null)"
        d.ExecNonQuery(CommandType.Text, sSQL)
        If Len(sProjectStatusKeys) > 0 Then
            sProjectStatusKeys = Replace(Replace(sProjectStatusKeys, "||", "|"), "|", ",")
            sProjectStatusKeys = ToKeyList(sProjectStatusKeys)
            Dim arrProjectStatusKeys As Array = sProjectStatusKeys.Split(",")
            Dim ndx As Integer
            For ndx = 0 To arrProjectStatusKeys.Length - 1
                If OverrideBlank(arrProjectStatusKeys(ndx)).Length > 0 Then
                    sSQL = "insert #projectStatusKeys (ProjectStatusKey) "
                    sSQL &= " values (" & OverrideBlank(arrProjectStatusKeys(ndx), 0, "") & ") "
                    d.ExecNonQuery(CommandType.Text, sSQL)
                End If
            Next
        End If

        ' #userKeys, #officeKeys and #serviceKeys are created empty here. The office, service and
        ' assigned-user filters reach the procedures as single-key parameters instead.
        sSQL = "create table #userKeys (UserKey int null)"
        d.ExecNonQuery(CommandType.Text, sSQL)
        sSQL = "create table #officeKeys (OfficeKey int null)"
        d.ExecNonQuery(CommandType.Text, sSQL)
        sSQL = "create table #serviceKeys (ServiceKey int null)"
        d.ExecNonQuery(CommandType.Text, sSQL)

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(lOfficeKey, 0))
        d.AddParameter("@ServiceKey", SqlDbType.Int, 16, DBValue(lServiceKey, 0))
        d.AddParameter("@SkillKey", SqlDbType.Int, 16, DBValue(lSkillKey, 0))
        d.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(lAssignedUserKey, 0))
        ' Returns the users whose calendars are gathered below. Only the office, service, skill
        ' and assigned-user filters narrow this list; the department and team filters do not.
        Dim dv = d.ExecuteDataView("spTrafficStaffScheduleGetUserCalendars")

        Dim dataVals As New ArrayList()


        If d.Populated Then
            ' The session is loaded here for its TimeZoneIndex and its RestrictToGLCompany
            ' setting. Both are read only inside this If, so it is loaded only when the calendar
            ' query returned rows.
            s.Load("user", userKey)

            ' The calendar manager takes the session's time zone and is used only for the
            ' getEvents call below.
            Dim o As New MobileCalendarManager(companyKey, userKey, HttpContext.Current.Application, "TrafficGetUserCalendar", s.TimeZoneIndex)

            ' Runs one query for each user returned, and each query appends that user's company
            ' calendars to dataVals. The cost therefore grows with the number of staff, and all
            ' the calendars are then passed one by one to updateDisplayCalendar.
            For Each drv As DataRowView In dv
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@CompanyOnly", 0)
                d.AddParameter("@UserKey", OverrideNull(drv("UserKey"), 0))
                Dim arr = MyBase.getArrayFromDataTable(d.ExecuteDataTable("spCalendarManagerGetAllCompanyCalendars"))
                dataVals.AddRange(arr)
            Next

            Dim arrCalendars = dataVals.ToArray
            Dim arrFinalCalendars As New ArrayList
            Dim co As ASObject
            For Each co In arrCalendars
                'Calendar can be from different user. In the end we need calendars that are checked.
                'If my userkey matches parm "user" then this calendar belongs to requesting user.
                'If it's from another user, this code will be triggered:
                MobileCalendarManager.updateDisplayCalendar(arrFinalCalendars, OverrideBlank(co("CMFolderKey"), 0, ""), True, co)
            Next


            Dim events As Array
            ' The event window is widened by one day at each end. For example, StartDate 3/1 and
            ' EndDate 3/7 request events from 2/28 to 3/8. The per-event checks below then trim
            ' the results back to the requested dates, comparing by calendar day.
            Dim t As DateTime = CDate(parms("StartDate"))
            t = t.AddDays(-1)
            Dim tEnd As DateTime = CDate(parms("EndDate"))
            tEnd = tEnd.AddDays(1)
            events = o.getEvents(arrFinalCalendars.ToArray(), t, tEnd)

            Dim userListCompanies As New Hashtable

            Dim arrEvents As New ArrayList
            ' The user's accessible GL companies are loaded only when no GL company was chosen and
            ' the session is restricted. They are stored keyed by their string form so that event
            ' keys can be looked up the same way. Otherwise the hashtable stays empty and is never
            ' consulted.
            If lGLCompanyKey = 0 And s.RestrictToGLCompany Then
                Dim dv2 As DataView = d.ExecuteDataView(CommandType.Text, "SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey)
                If d.Populated Then
                    Dim drv2 As DataRowView
                    Dim lGLCompanyKey2 As Int64

                    For Each drv2 In dv2
                        lGLCompanyKey2 = OverrideNull(drv2("GLCompanyKey"), 0)

                        If Not userListCompanies.Contains(lGLCompanyKey2.ToString) Then
                            userListCompanies.Add(lGLCompanyKey2.ToString, lGLCompanyKey2)
                        End If
                    Next
                End If
            End If

            Dim addEvent As Boolean

            For Each co In events
                Dim lUserKey As Long
                ' Each entry from getEvents carries the calendar owner's userKey and its own
                ' events array. The owner key is copied onto every kept event as CalUserKey and
                ' later becomes the row's UserKey.
                lUserKey = OverrideBlank(co("userKey"), 0, "")


                Dim eArray() As Object = co("events")
                If Not eArray Is Nothing Then
                    For Each evt As ASObject In eArray

                        Dim eventData As ASObject = evt("data")

                        If Not eventData Is Nothing Then
                            addEvent = True

                            ' Start and end are cut to their date with MM/dd/yyyy before
                            ' comparing, so the time of day is ignored. For example, an event from
                            ' 2/28 23:00 to 3/1 01:00 has d1 = 2/28 and is dropped for a StartDate
                            ' of 3/1.
                            Dim d1 As DateTime = CDate(ShortDate(eventData("EventStart"), "MM/dd/yyyy"))
                            Dim d2 As DateTime = CDate(ShortDate(eventData("EventEnd"), "MM/dd/yyyy"))

                            Dim cDateStart As DateTime
                            Dim cDateEnd As DateTime


                            ' If StartDate is not a date, cDateStart keeps the default DateTime
                            ' value, so no event falls before it and the start check drops
                            ' nothing.
                            If IsDate(sStartDate) Then
                                cDateStart = CDate(sStartDate)
                            End If

                            If IsDate(sEndDate) Then
                                cDateEnd = CDate(sEndDate)
                            End If

                            ' addEvent starts as True and each check can only turn it off. The
                            ' checks therefore combine as AND, and each later check is skipped
                            ' once an event has been rejected.
                            If addEvent And d1 < cDateStart Then
                                addEvent = False
                            End If

                            If addEvent And d2 > cDateEnd Then
                                addEvent = False
                            End If

                            'IF EVENT HAS PROJECT KEY, WE ONLY WANT TO SEE THIS PROJECT
                            'project key is being sent even if searching  by project number
                            If addEvent And lSearchProjectKey > 0 Then
                                If OverrideBlank(eventData("ProjectKey"), 0, "") <> lSearchProjectKey Then
                                    addEvent = False
                                End If

                            End If


                            ' A client filter keeps only events whose ClientKey equals it. An
                            ' event without a ClientKey reads as 0 and is dropped whenever a
                            ' client is chosen.
                            If addEvent And lClientKey > 0 Then
                                If OverrideBlank(eventData("ClientKey"), 0, "") <> lClientKey Then
                                    addEvent = False
                                End If
                            End If


                            If addEvent Then
                                'for checking preferences I only need glCompanyKey.
                                If OverrideBlank(eventData("GLCompanyKey"), 0, "") > 0 Then
                                    If lGLCompanyKey = 0 And s.RestrictToGLCompany Then

                                        If Not userListCompanies.Contains(OverrideBlank(eventData("GLCompanyKey"), 0, "").ToString) Then
                                            addEvent = False
                                        End If

                                    End If

                                    ' A chosen GLCompanyKey requires an exact match and applies
                                    ' whether or not the session is restricted.
                                    If addEvent And lGLCompanyKey > 0 Then
                                        If OverrideBlank(eventData("GLCompanyKey"), 0, "") <> lGLCompanyKey Then
                                            addEvent = False
                                        End If

                                    End If
                                End If
                            End If

                            If addEvent Then
                                eventData("CalUserKey") = lUserKey
                                arrEvents.Add(eventData)
                            End If

                        End If

                    Next
                End If
            Next

            ' Each kept event is rewritten into the shape of a task row. TaskKey holds the
            ' CalendarKey, every weekday is a work day, PercComp and ActualHours are 0, and Entity
            ' = "tCalendar" tells the rows apart from real tasks.
            Dim co2 As ASObject
            Dim arrFinalList As New ArrayList
            For Each co2 In arrEvents
                co = New ASObject
                co("Entity") = "tCalendar"
                co("TaskKey") = OverrideBlank(co2("CalendarKey"), 0, "")
                ' Events with Private = 1 lose their subject and are shown as "Private meeting";
                ' every other event shows its Subject.
                co("FormattedName") = IIf(OverrideBlank(co2("Private"), 0, "") = 1, "Private meeting", OverrideBlank(co2("Subject")))
                co("EventStart") = co2("EventStart")
                co("EventEnd") = co2("EventEnd")
                co("ValidDate") = 1
                co("PlanDuration") = 1
                co("WorkAnyDay") = 1
                ' For all-day events, a start after noon moves one day later and an end before
                ' noon moves one day earlier. For example, a start of 3/4 19:00 becomes 3/5 19:00,
                ' and an end of 3/6 05:00 becomes 3/5 05:00. These events get 0 Hours.
                If OverrideBlank(co2("AllDayEvent"), 0, "") = 1 Then
                    If IsDate(co("EventStart")) Then
                        If Hour(co("EventStart")) > 12 Then
                            co("EventStart") = DateAdd(DateInterval.Day, 1, CDate(co("EventStart")))
                        End If
                    End If

                    If IsDate(co("EventEnd")) Then
                        If Hour(co("EventEnd")) < 12 Then
                            co("EventEnd") = DateAdd(DateInterval.Day, -1, CDate(co("EventEnd")))
                        End If
                    End If
                    co("Hours") = 0
                Else
                    ' Timed events get Hours from the minute difference of the original times,
                    ' divided by 60 and rounded to two places. For example, 09:00 to 10:20 is 80
                    ' minutes, which gives 1.33.
                    co("Hours") = Round(DateDiff(DateInterval.Minute, CDate(co2("EventStart")), CDate(co2("EventEnd"))) / 60, 2)
                End If

                ' PlanStart and PlanComplete copy the event times after the all-day shift, so they
                ' carry that shift too.
                co("PlanStart") = co("EventStart")
                co("PlanComplete") = co("EventEnd")
                co("UserKey") = OverrideBlank(co2("CalUserKey"), 0, "")

                co("CompanyKey") = companyKey

                co("WorkSun") = 1
                co("WorkMon") = 1
                co("WorkTue") = 1
                co("WorkWed") = 1
                co("WorkThur") = 1
                co("WorkFri") = 1
                co("WorkSat") = 1

                co("PercComp") = 0
                co("ActualHours") = 0

                ' TimeZoneIndex falls back to 35 when the event has none.
                co("TimeZoneIndex") = OverrideBlank(co2("TimeZoneIndex"), 35, "")

                co("Organizer") = OverrideBlank(co2("AuthorName"))


                arrFinalList.Add(co)


            Next
            co = New ASObject
            co("rows") = (arrFinalList.ToArray())
            data.Add("trafficCalendarEvents", co)

        End If


        t2 = Now
        response.Add("debugTSSGCE", (t2.Ticks - CurrentDate.Ticks) / 10000000)
        CurrentDate = Now

        ' spTrafficStaffScheduleGetTasks2 gets the same filters plus status, GL company, project
        ' and the UnassignedOnly, ExcludeZeroHourTasks and PredecessorsComplete flags.
        ' SearchProjectKey and ClientKey are added only when they are positive, so the procedure
        ' receives them only when they are set.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@StartDate", SqlDbType.DateTime, parms("StartDate"))
        d.AddParameter("@EndDate", SqlDbType.DateTime, parms("EndDate"))
        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, 16, lProjectStatusKey)
        d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(lOfficeKey, 0))
        d.AddParameter("@ServiceKey", SqlDbType.Int, 16, DBValue(lServiceKey, 0))
        d.AddParameter("@SkillKey", SqlDbType.Int, 16, DBValue(lSkillKey, 0))
        d.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(lAssignedUserKey, 0))
        If lSearchProjectKey > 0 Then
            d.AddParameter("@SearchProjectKey", SqlDbType.Int, 16, lSearchProjectKey)
        End If

        If lClientKey > 0 Then
            d.AddParameter("@ClientKey", SqlDbType.Int, 16, lClientKey)
        End If

        d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBValue(lGLCompanyKey, 0))

        d.AddParameter("@ProjectKey", SqlDbType.Int, 16, lProjectKey)
        d.AddParameter("@UnassignedOnly", OverrideBlank(parms("UnassignedOnly"), 0, ""))
        d.AddParameter("@ExcludeZeroHourTasks", OverrideBlank(parms("ExcludeZeroHourTasks"), 0, ""))
        d.AddParameter("@PredecessorsComplete", OverrideBlank(parms("PredecessorsComplete"), 0, ""))
        d.AddParameter("@LoggedUserKey", SqlDbType.Int, 16, userKey)


        'This one is another bottleneck!
        dt = d.ExecuteDataTable("spTrafficStaffScheduleGetTasks2")


        If d.Populated Then
            Dim dvTasks = dt.DefaultView
            Dim drv As DataRowView

            ' Rows are sorted by PlanStart and copied column by column into ASObjects, so every
            ' column of the procedure's result reaches the client under its own name.
            dvTasks.Sort = "PlanStart"
            Dim dataVals2 As New ArrayList()

            Dim dcColumns As DataColumnCollection = dt.Columns
            Dim dc As DataColumn


            For Each drv In dvTasks
                Dim co2 As New ASObject
                For Each dc In dcColumns
                    co2(dc.ColumnName) = drv(dc.ColumnName)
                Next
                ' A row with both a service and a user moves the service into TimeServiceKey and
                ' sets ServiceKey to 0. For example, ServiceKey 12 with UserKey 40 becomes
                ' TimeServiceKey 12 and ServiceKey 0. A row that has only a service keeps it in
                ' ServiceKey.
                If OverrideBlank(co2("ServiceKey"), 0, "") > 0 And
                OverrideBlank(co2("UserKey"), 0, "") > 0 Then
                    co2.Add("TimeServiceKey", OverrideBlank(co2("ServiceKey"), 0, ""))
                    co2("ServiceKey") = 0
                End If
                dataVals2.Add(co2)
            Next
            Dim co As New ASObject
            co("rows") = dataVals2.ToArray
            data.Add("trafficTasks", co)
        End If


        t2 = Now
        response.Add("debugTSSGTask2", (t2.Ticks - CurrentDate.Ticks) / 10000000)
        CurrentDate = Now

        Dim dtToday As DateTime = Today
        Dim dtYesterday As DateTime = Today.AddDays(-1)

        sSQL = "create table #officeKeys (OfficeKey int null)"
        d.ExecNonQuery(CommandType.Text, sSQL)
        sSQL = "create table #serviceKeys (ServiceKey int null)"
        d.ExecNonQuery(CommandType.Text, sSQL)

        ' Loads time entries for the range. Unlike the task call, this one sends no status, skill,
        ' project or flag parameters.
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@StartDate", SqlDbType.DateTime, parms("StartDate"))
        d.AddParameter("@EndDate", SqlDbType.DateTime, parms("EndDate"))
        d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(lOfficeKey, 0))
        d.AddParameter("@ServiceKey", SqlDbType.Int, 16, DBValue(lServiceKey, 0))
        d.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(lAssignedUserKey, 0))
        If lSearchProjectKey > 0 Then
            d.AddParameter("@SearchProjectKey", SqlDbType.Int, 16, lSearchProjectKey)
        End If

        If lClientKey > 0 Then
            d.AddParameter("@ClientKey", SqlDbType.Int, 16, lClientKey)
        End If

        d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBValue(lGLCompanyKey, 0))

        d.AddParameter("@LoggedUserKey", SqlDbType.Int, 16, userKey)
        dt = d.ExecuteDataTable("spTrafficStaffScheduleGetTime")

        If d.Populated Then
            data.Add("trafficTime", dt)
        End If

        t2 = Now
        response.Add("debugTSSGTime", (t2.Ticks - CurrentDate.Ticks) / 10000000)
        CurrentDate = Now

        ' The staff list is built as SQL text. DISTINCT over vTaskUser gives one row per user, and
        ' the index columns fall back to 0 so that users without an office or department can still
        ' be grouped.
        sSQL = "  Select Distinct "
        sSQL &= " ta.UserKey, "
        sSQL &= " ta.UserName AS FormattedName, "
        sSQL &= " ISNULL(u.OfficeKey, 0) as IndexOfficeKey, "
        sSQL &= " ISNULL(u.DepartmentKey, 0) as IndexDepartmentKey, "
        sSQL &= " u.TimeZoneIndex "

        sSQL &= " from vTaskUser ta (nolock) "
        sSQL &= " Inner Join tUser u (nolock) On ta.UserKey = u.UserKey "

        ' With a ProjectKey and ShowEveryone 0 or blank, only users with an assignment on that
        ' project are listed. ShowEveryone 1 lists every user who matches the other filters.
        If lProjectKey > 0 Then
            If OverrideBlank(parms("ShowEveryone"), 0, "") = 0 Then
                sSQL += " INNER JOIN tAssignment a (nolock) ON u.UserKey = a.UserKey AND a.ProjectKey = " & lProjectKey
            End If
        End If

        'The datatable joins to Project status key.
        'Changing it to include all tasks, including those with no project status key.

        sSQL &= " Where ta.UserActive = 1 AND ta.CompanyKey = " & companyKey

        ' A status list takes precedence. Without one, -1 limits the list to active and -2 to
        ' inactive, and other values such as -3 add no status clause.
        If sProjectStatusKeys.Length > 0 Then
            sSQL &= " AND ta.ProjectStatusKey in (" & sProjectStatusKeys & ") "

        Else
            If lProjectStatusKey = -1 Then
                sSQL += " AND ta.Active = 1 "
            End If
            If lProjectStatusKey = -2 Then
                sSQL += " AND ta.Active = 0 "
            End If
        End If

        If lOfficeKey > 0 Then
            sSQL += " AND u.OfficeKey = " & lOfficeKey
        End If

        ' The department, project type and team filters use the comma lists cleaned earlier, so
        ' each entry is already a whole number.
        If sDepartmentKeys.Length > 0 Then
            sSQL += " AND ISNULL(u.DepartmentKey, 0) in (" & sDepartmentKeys & ")"
        End If

        If sProjectTypeKeys.Length > 0 Then
            sSQL += " AND ISNULL(ta.ProjectTypeKey, 0) in (" & sProjectTypeKeys & ")"
        End If


        If lSkillKey > 0 Then
            sSQL += " AND u.UserKey IN (SELECT UserKey FROM tUserSkill (NOLOCK) WHERE SkillKey = " & lSkillKey & ") "
        End If

        If lServiceKey > 0 Then
            sSQL += " AND u.UserKey IN (SELECT UserKey FROM tUserService (NOLOCK) WHERE ServiceKey = " & lServiceKey & ") "
        End If

        If sTeamKeys.Length > 0 Then
            sSQL += " AND u.UserKey IN (SELECT UserKey FROM tTeamUser (NOLOCK) WHERE TeamKey in (" & sTeamKeys & "))"
        End If

        If lAssignedUserKey > 0 Then
            sSQL += " AND ta.UserKey = " & lAssignedUserKey
        End If

        If lSearchProjectKey > 0 Then
            sSQL += " AND ta.ProjectKey = " & lSearchProjectKey
        End If

        If lClientKey > 0 Then
            sSQL += " AND ta.ClientKey = " & lClientKey
        End If

        ' When the user's preference restricts to GL companies, staff are limited to GL companies
        ' in the current user's access list. A staff member with no GL company counts as 0, so
        ' that person appears only if 0 is in the list.
        If restrictToGLCompany() Then
            sSQL += "AND ISNULL(u.GLCompanyKey, 0) IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey =" & userKey & ") " & vbCrLf
        End If

        sSQL += " Order By FormattedName"

        d.RemoveParameters(False)
        MyBase.addTable(d.ExecuteDataTable(CommandType.Text, sSQL), "trafficUsers", "")

        t2 = Now
        response.Add("debugTUGet", (t2.Ticks - CurrentDate.Ticks) / 10000000)
        CurrentDate = Now

        'Load Roles Unassigned to Users

        sSQL = "  Select Distinct "
        ' Roles are service rows on task assignments that have no user (ta.UserKey IS NULL), one
        ' row per service. The department filter here uses the service's own department, not a
        ' user's, and there is no skill, team or GL company filter.
        sSQL &= " ta.ServiceKey,"
        sSQL &= " s.Description AS FormattedName, "
        sSQL &= " ISNULL(s.DepartmentKey, 0) as IndexDepartmentKey "
        sSQL &= " from vTaskUser ta (nolock) "
        sSQL &= " inner Join tService s (nolock) on ta.ServiceKey = s.ServiceKey "

        If lProjectKey > 0 Then
            If OverrideBlank(parms("ShowEveryone"), 0, "") = 0 Then
                sSQL += " INNER JOIN tAssignment a (nolock) ON ta.UserKey = a.UserKey AND a.ProjectKey = " & lProjectKey
            End If
        End If

        sSQL &= " Where ta.UserKey IS NULL AND ta.CompanyKey = " & companyKey

        If sProjectStatusKeys.Length > 0 Then
            sSQL &= " AND ta.ProjectStatusKey in (" & sProjectStatusKeys & ") "

        Else
            If lProjectStatusKey = -1 Then
                sSQL += " AND ta.Active = 1 "
            End If
            If lProjectStatusKey = -2 Then
                sSQL += " AND ta.Active = 0 "
            End If
        End If

        If sDepartmentKeys.Length > 0 Then
            sSQL += " AND ISNULL(s.DepartmentKey, 0) in (" & sDepartmentKeys & ")"
        End If

        If sProjectTypeKeys.Length > 0 Then
            sSQL += " AND ISNULL(ta.ProjectTypeKey, 0) in (" & sProjectTypeKeys & ")"
        End If

        If lServiceKey > 0 Then
            sSQL += " AND s.ServiceKey = " & lServiceKey
        End If

        If lAssignedUserKey > 0 Then
            sSQL += " AND ta.UserKey = " & lAssignedUserKey
        End If

        If lSearchProjectKey > 0 Then
            sSQL += " AND ta.ProjectKey = " & lSearchProjectKey
        End If

        If lClientKey > 0 Then
            sSQL += " AND ta.ClientKey = " & lClientKey
        End If


        sSQL += " Order By FormattedName"

        d.RemoveParameters(False)
        MyBase.addTable(d.ExecuteDataTable(CommandType.Text, sSQL), "trafficRoles", "")

        t2 = Now
        response.Add("debugTRGet", (t2.Ticks - CurrentDate.Ticks) / 10000000)

        ' Actual hours are grouped by user and by DetailTaskKey when present, otherwise by
        ' TaskKey. For example, time rows for user 5 with detail task 21 of 2 and 1.5 hours give
        ' one row: 5, 21, 3.5.
        If lProjectKey > 0 Then
            CurrentDate = Now
            'projectActualHours
            sSQL = "SELECT UserKey, ISNULL(DetailTaskKey, TaskKey) as DetailTaskKey, SUM(ActualHours) AS ActualHours FROM tTime (nolock) "
            sSQL &= " WHERE ProjectKey = " & lProjectKey
            sSQL &= " GROUP BY UserKey, ISNULL(DetailTaskKey, TaskKey)"

            d.RemoveParameters(False)
            MyBase.addTable(d.ExecuteDataTable(CommandType.Text, sSQL), "projectActualHours")

            t2 = Now
            response.Add("debugPAHGet", (t2.Ticks - CurrentDate.Ticks) / 10000000)
        End If

        ' Restores automatic closing now that the last query of the method has run.
        d.AutoCloseConnection = True

        setEndTime()
        Return response

    End Function


    ''' <summary>
    ''' Reads RestrictToGLCompany from the preferences of the user's owner company, or of the user's
    ''' own company when OwnerCompanyKey is null. Only a value of 1 returns True; 0 or a null
    ''' setting returns False.
    ''' </summary>
    Private Function restrictToGLCompany() As Boolean

        Dim sSQL As String
        sSQL = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
        sSQL &= " from tUser u (nolock) "
        sSQL &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
        sSQL &= " Where u.UserKey = " & userKey

        d.RemoveParameters(False)
        Dim iRestrict As Integer = d.ExecScalar(CommandType.Text, sSQL)

        If iRestrict = 1 Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Normalises a comma list so that every entry is a whole number. Each part is trimmed and
    ''' parsed as a Long, and any part that fails becomes 0; for example, " 12,abc, 7" gives
    ''' "12,0,7". An empty part, as in "3,,4", also becomes 0, while null or empty input is returned
    ''' unchanged.
    ''' </summary>
    Private Function ToKeyList(ByVal keys As String) As String
        If String.IsNullOrEmpty(keys) Then Return keys
        Dim parts() As String = keys.Split(","c)
        Dim lKey As Long
        Dim ndx As Integer
        For ndx = 0 To parts.Length - 1
            If Not Long.TryParse(parts(ndx).Trim, lKey) Then lKey = 0
            parts(ndx) = lKey.ToString
        Next
        Return String.Join(",", parts)
    End Function

    ''' <summary>
    ''' Returns False as soon as any tTaskUser row for the task has a UserKey above 0. It returns
    ''' True otherwise, including when the task has no rows at all.
    ''' </summary>
    Private Function isTaskServicesOnly(ByVal taskKey As Long) As Boolean
        Dim dv As DataView
        d.RemoveParameters(False)
        Dim sSQL As String = "SELECT * FROM tTaskUser (nolock) WHERE TaskKey = " & taskKey.ToString
        dv = d.ExecuteDataView(CommandType.Text, sSQL)

        If d.Populated Then
            Dim drv As DataRowView
            Dim lResourceKey As Int64
            For Each drv In dv
                lResourceKey = OverrideNull(drv("UserKey"), 0)
                If lResourceKey > 0 Then
                    Return False
                End If
            Next
        End If

        Return True

    End Function

    ''' <summary>
    ''' Single-key version of the schedule load: each filter is one key rather than a list. Calendar
    ''' events come from spTrafficGetCalendarEvents and are converted to local days, tasks come from
    ''' spTrafficGetTasks, and time is loaded only for dates before today. It creates no #temp
    ''' tables and returns no roles.
    ''' </summary>
    Public Function getStaffCalendarTasksEvents(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim dt As DataTable

        Dim lDepartmentKey As Long
        Dim lOfficeKey As Long
        Dim lProjectKey As Long
        Dim lSearchProjectKey As Long
        Dim lClientKey As Long
        Dim lTeamkey As Long
        Dim lServiceKey As Long
        Dim lSkillKey As Long
        Dim lAssignedUserKey As Long
        Dim lProjectStatusKey As Long

        Dim sStartDate As String = ""
        Dim sEndDate As String = ""

        Dim slm As New CommonFunctions.ListManager
        slm.companyKey = companyKey
        data.Add("blockoutDays", slm.getBlockOutOnScheduleAll(False, False, Nothing, DateTime.MinValue, DateTime.MinValue, True))

        sStartDate = parms("StartDate")
        sEndDate = parms("EndDate")
        lProjectStatusKey = OverrideBlank(parms("ProjectStatusKey"), -1, "")
        lDepartmentKey = OverrideBlank(parms("DepartmentKey"), 0, "")
        lOfficeKey = OverrideBlank(parms("OfficeKey"), 0, "")
        lServiceKey = OverrideBlank(parms("ServiceKey"), 0, "")
        lSkillKey = OverrideBlank(parms("SkillKey"), 0, "")
        lAssignedUserKey = OverrideBlank(parms("AssignedUserKey"), 0, "")
        lProjectKey = OverrideBlank(parms("ProjectKey"), 0, "")
        lSearchProjectKey = OverrideBlank(parms("SearchProjectKey"), 0, "")
        lClientKey = OverrideBlank(parms("ClientKey"), 0, "")
        lTeamkey = OverrideBlank(parms("TeamKey"), 0, "")

        ' As in getStaffCalendarTasksEvents2, a project search forces the status to -3 so that no
        ' status restriction applies.
        If lSearchProjectKey > 0 Then lProjectStatusKey = -3 'search all project statuses

        d.RemoveParameters(False)

        If lSearchProjectKey > 0 Then d.AddParameter("@SearchProjectKey", SqlDbType.Int, 16, lSearchProjectKey)

        If lClientKey > 0 Then d.AddParameter("@ClientKey", SqlDbType.Int, 16, lClientKey)

        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@StartDate", SqlDbType.DateTime, parms("StartDate"))
        d.AddParameter("@EndDate", SqlDbType.DateTime, parms("EndDate"))
        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, 16, lProjectStatusKey)
        d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(lOfficeKey, 0))
        d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBValue(lDepartmentKey, 0))
        d.AddParameter("@ServiceKey", SqlDbType.Int, 16, DBValue(lServiceKey, 0))
        d.AddParameter("@SkillKey", SqlDbType.Int, 16, DBValue(lSkillKey, 0))
        d.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(lAssignedUserKey, 0))
        d.AddParameter("@TeamKey", SqlDbType.Int, 16, DBValue(lTeamkey, 0))

        dt = d.ExecuteDataTable("spTrafficGetCalendarEvents")

        ' ConvertEventsToLocalDays edits dt in place and may remove rows from it before dt is
        ' added as trafficCalendarEvents.
        If d.Populated Then
            ConvertEventsToLocalDays(dt, sStartDate, sEndDate)
            data.Add("trafficCalendarEvents", dt)
        End If

        ' No RemoveParameters call comes before this line, so the parameters added for
        ' spTrafficGetCalendarEvents stay in place and @ProjectKey is appended to them for
        ' spTrafficGetTasks.
        d.AddParameter("@ProjectKey", SqlDbType.Int, 16, lProjectKey)


        dt = d.ExecuteDataTable("spTrafficGetTasks")

        If d.Populated Then
            Dim dv = dt.DefaultView
            Dim drv As DataRowView

            dv.Sort = "PlanStart"
            Dim dataVals2 As New ArrayList()

            Dim dcColumns As DataColumnCollection = dt.Columns
            Dim dc As DataColumn


            For Each drv In dv
                Dim co2 As New ASObject
                For Each dc In dcColumns
                    co2(dc.ColumnName) = drv(dc.ColumnName)
                Next
                dataVals2.Add(co2)
            Next
            Dim co As New ASObject

            co("rows") = dataVals2.ToArray

            If d.Populated Then data.Add("trafficTasks", co)
        End If

        Dim dtToday As DateTime = Today
        Dim dtYesterday As DateTime = Today.AddDays(-1)

        ' Time is loaded only when StartDate is before today, and only up to yesterday. For
        ' example, StartDate 3/1 with today 3/10 requests 3/1 to 3/9. A blank StartDate falls back
        ' to today, so no time is loaded.
        If OverrideBlank(parms("StartDate"), Today(), "") < Today() Then

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@StartDate", SqlDbType.DateTime, parms("StartDate"))
            d.AddParameter("@EndDate", SqlDbType.DateTime, dtYesterday)
            d.AddParameter("@ProjectStatusKey", SqlDbType.Int, 16, lProjectStatusKey)
            d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(lOfficeKey, 0))
            d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBValue(lDepartmentKey, 0))
            d.AddParameter("@ServiceKey", SqlDbType.Int, 16, DBValue(lServiceKey, 0))
            d.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(lAssignedUserKey, 0))
            d.AddParameter("@TeamKey", SqlDbType.Int, 16, DBValue(lTeamkey, 0))
            If lSearchProjectKey > 0 Then
                d.AddParameter("@SearchProjectKey", SqlDbType.Int, 16, lSearchProjectKey)
            End If

            If lClientKey > 0 Then
                d.AddParameter("@ClientKey", SqlDbType.Int, 16, lClientKey)
            End If

            dt = d.ExecuteDataTable("spTrafficGetTime")
            If d.Populated Then data.Add("trafficTime", dt)
        End If

        Dim sSQL As String
        ' Same staff query as in getStaffCalendarTasksEvents2, but with single keys. A positive
        ' ProjectStatusKey matches exactly, -1 and -2 pick active or inactive projects, and there
        ' is no GL company restriction and no TimeZoneIndex column.
        sSQL = "Select Distinct ta.UserKey, ta.UserName As FormattedName "
        sSQL &= ", ISNULL(u.OfficeKey, 0) as IndexOfficeKey "
        sSQL &= ", ISNULL(u.DepartmentKey, 0) as IndexDepartmentKey "

        sSQL &= " from vTaskUser ta (nolock) "
        sSQL &= " Inner Join tUser u (nolock) On ta.UserKey = u.UserKey "

        If lProjectKey > 0 Then
            If OverrideBlank(parms("ShowEveryone"), 0, "") = 0 Then
                sSQL += " INNER JOIN tAssignment a (nolock) ON u.UserKey = a.UserKey AND a.ProjectKey = " & lProjectKey
            End If
        End If

        'The following where clause joins to project.  For showing everone we must show tasks without a project
        sSQL &= " Where ta.UserActive = 1 AND ta.CompanyKey = " & companyKey

        If lProjectStatusKey > 0 Then
            sSQL += " AND ta.ProjectStatusKey = " & lProjectStatusKey
        Else
            If lProjectStatusKey = -1 Then
                sSQL += "AND ta.Active = 1 "
            End If
            If lProjectStatusKey = -2 Then
                sSQL += "AND ta.Active = 0 "
            End If
        End If
        If lOfficeKey > 0 Then
            sSQL += " AND u.OfficeKey = " & lOfficeKey
        End If
        If lDepartmentKey > 0 Then
            sSQL += " AND u.DepartmentKey = " & lDepartmentKey
        End If
        If lSkillKey > 0 Then
            sSQL += " AND u.UserKey IN (SELECT UserKey FROM tUserSkill (NOLOCK) WHERE SkillKey = " & lSkillKey & ") "
        End If
        If lServiceKey > 0 Then
            sSQL += " AND u.UserKey IN (SELECT UserKey FROM tUserService (NOLOCK) WHERE ServiceKey = " & lServiceKey & ") "
        End If
        If lTeamkey > 0 Then
            sSQL += " AND u.UserKey IN (SELECT UserKey FROM tTeamUser (NOLOCK) WHERE TeamKey = " & lTeamkey & ") "
        End If
        If lAssignedUserKey > 0 Then
            sSQL += " AND ta.UserKey = " & lAssignedUserKey
        End If
        If lSearchProjectKey > 0 Then
            sSQL += " AND ta.ProjectKey = " & lSearchProjectKey
        End If

        If lClientKey > 0 Then
            sSQL += " AND ta.ClientKey = " & lClientKey
        End If

        sSQL += " Order By ta.UserName"

        d.RemoveParameters(False)
        Dim dtUsers As DataTable = d.ExecuteDataTable(CommandType.Text, sSQL)
        data.Add("trafficUsers", dtUsers)

        If lProjectKey > 0 Then
            'projectActualHours
            sSQL = "SELECT UserKey, ISNULL(DetailTaskKey, TaskKey) as DetailTaskKey, SUM(ActualHours) AS ActualHours FROM tTime (nolock) "
            sSQL &= " WHERE ProjectKey = " & lProjectKey
            sSQL &= " GROUP BY UserKey, ISNULL(DetailTaskKey, TaskKey)"

            d.RemoveParameters(False)
            MyBase.addTable(d.ExecuteDataTable(CommandType.Text, sSQL), "projectActualHours")
        End If

        setEndTime()
        Return response

    End Function

    ''' <summary>
    ''' Searches scheduled tasks (TaskType 2, ScheduleTask 1) on non-opportunity projects of the
    ''' company, using the Criteria object. It returns them as "table", with project, status,
    ''' client, campaign and summary-task columns. Filters are appended to one WHERE string, which
    ''' is then combined with the SELECT text, an optional team join and an ORDER BY chosen by
    ''' GroupBy.
    ''' </summary>
    Public Function getTrafficCalendarTasks(ByVal reqeust As ASObject) As ASObject
        If Not initRequest(reqeust) Then Return response
        Dim lClientKey As Long
        Dim ClientKeys As String
        Dim lUserKey As Long
        Dim lProjectStatusKey As Long
        Dim iDateRangeType As Byte
        Dim sTaskStartDate As String
        Dim sTaskEndDate As String
        Dim iVisibleToClient As Integer
        Dim iPriority As Integer
        Dim iUncompletedTasks As Integer
        Dim iCompletedTasks As Integer
        Dim lAssignedUserKey As Long
        Dim lServiceKey As Long
        Dim lTaskStatus As Long
        Dim iPredecessorsComplete As Integer
        Dim lCampaignKey As Long
        Dim lProjectKey As Long
        Dim lOfficeKey As Long
        Dim sTaskNameContains As String
        Dim lOnlyOpenActivities As Long
        Dim sProjectTypeKeys As String
        Dim sTeamKeys As String
        Dim sTimelineSegmentKeys As String
        Dim lGroupBy As Long

        Dim co As ASObject
        ' All filters come from the Criteria ASObject inside parms, not from parms directly.
        co = parms("Criteria")

        lClientKey = OverrideBlank(co("ClientKey"), 0, "")
        ClientKeys = OverrideBlank(co("ClientKeys"))
        lUserKey = OverrideBlank(co("UserKey"), 0, "")
        lProjectStatusKey = OverrideBlank(co("ProjectStatusKey"), 0, "")
        iDateRangeType = OverrideBlank(co("DateRangeType"), 1, "")
        ' The dates 1/2/1900 and 1/1/2079 stand for no limit. The date clause below is added only
        ' when at least one bound differs from them.
        sTaskStartDate = OverrideBlank(co("TaskStartDate"), #1/2/1900#, "")
        sTaskEndDate = OverrideBlank(co("TaskEndDate"), #1/1/2079#, "")
        iVisibleToClient = OverrideBlank(co("VisibleToClient"), 0, "")
        iPriority = OverrideBlank(co("Priority"), 0, "")
        iUncompletedTasks = OverrideBlank(co("UncompletedTasks"), 0, "")
        iCompletedTasks = OverrideBlank(co("CompletedTasks"), 0, "")
        lAssignedUserKey = OverrideBlank(co("AssignedUserKey"), 0, "")
        lServiceKey = OverrideBlank(co("ServiceKey"), 0, "")
        lTaskStatus = OverrideBlank(co("TaskStatus"), 0, "")
        iPredecessorsComplete = OverrideBlank(co("PredecessorsComplete"), 0, "")
        lCampaignKey = OverrideBlank(co("CampaignKey"), 0, "")
        lProjectKey = OverrideBlank(co("ProjectKey"), 0, "")
        lOfficeKey = OverrideBlank(co("OfficeKey"), 0, "")

        sTaskNameContains = OverrideBlank(co("TaskNameContains"), "")

        lOnlyOpenActivities = OverrideBlank(co("OnlyOpenActivities"), 0, "")

        sProjectTypeKeys = OverrideBlank(co("ProjectTypeKeys"))
        sTeamKeys = OverrideBlank(co("TeamKeys"))
        sTimelineSegmentKeys = OverrideBlank(co("TimelineSegmentKeys"))


        lGroupBy = OverrideBlank(co("GroupBy"), 0, "")


        ' The project type, team and timeline segment lists are cleaned as in
        ' getStaffCalendarTasksEvents2. The trailing pipe is dropped, pipes become commas, and
        ' ToKeyList forces whole numbers, so "2||8|" ends as "2,8".
        If sProjectTypeKeys.EndsWith("|") Then
            sProjectTypeKeys = sProjectTypeKeys.Remove(sProjectTypeKeys.Length - 1)
        End If
        If sTeamKeys.EndsWith("|") Then
            sTeamKeys = sTeamKeys.Remove(sTeamKeys.Length - 1)
        End If
        If sTimelineSegmentKeys.EndsWith("|") Then
            sTimelineSegmentKeys = sTimelineSegmentKeys.Remove(sTimelineSegmentKeys.Length - 1)
        End If

        If Len(sProjectTypeKeys) > 0 Then
            sProjectTypeKeys = Replace(Replace(sProjectTypeKeys, "||", "|"), "|", ",")
            sProjectTypeKeys = ToKeyList(sProjectTypeKeys)
        End If
        If Len(sTeamKeys) > 0 Then
            sTeamKeys = Replace(Replace(sTeamKeys, "||", "|"), "|", ",")
            sTeamKeys = ToKeyList(sTeamKeys)
        End If
        If Len(sTimelineSegmentKeys) > 0 Then
            sTimelineSegmentKeys = Replace(Replace(sTimelineSegmentKeys, "||", "|"), "|", ",")
            sTimelineSegmentKeys = ToKeyList(sTimelineSegmentKeys)
        End If


        Dim sSQLWhere As String = " WHERE t.TaskType = 2" &
            " and t.ScheduleTask = 1 and ISNULL(p.Opportunity, 0) = 0 and p.CompanyKey = " & companyKey

        If lClientKey > 0 Then
            sSQLWhere = sSQLWhere & " AND p.ClientKey = " & lClientKey.ToString
        End If
        ' ClientKeys is already comma-separated and is only normalised by ToKeyList. ClientKey and
        ' ClientKeys can both apply at once, combined with AND.
        If ClientKeys.Length > 0 Then
            sSQLWhere += " AND p.ClientKey IN (" & ToKeyList(ClientKeys) & ")"
        End If
        If lUserKey > 0 Then sSQLWhere = sSQLWhere & " AND p.AccountManager = " & lUserKey.ToString

        If sProjectTypeKeys.Length > 0 Then
            sSQLWhere += " AND p.ProjectTypeKey in (" & sProjectTypeKeys & ")"
        End If

        ' A positive ProjectStatusKey matches exactly, -1 keeps active projects and -2 inactive
        ' ones, and 0 (the default here) adds no status clause.
        If lProjectStatusKey > 0 Then
            sSQLWhere = sSQLWhere & " AND p.ProjectStatusKey = " & lProjectStatusKey.ToString
        Else
            If lProjectStatusKey = -1 Then
                sSQLWhere += " AND p.Active = 1 "
            End If
            If lProjectStatusKey = -2 Then
                sSQLWhere += " AND p.Active = 0 "
            End If
        End If

        ' DateRangeType 1 filters on PlanStart and 2 on PlanComplete, both through
        ' getSQLDateRange. Type 3 keeps tasks whose planned span overlaps the range; for example,
        ' a range of 3/1 to 3/7 keeps a task planned 2/25 to 3/2, because it starts before 3/7 and
        ' ends after 3/1. Any other type adds no date clause.
        If CDate(sTaskStartDate) > #1/2/1900# Or CDate(sTaskEndDate) < #1/1/2079# Then
            Select Case iDateRangeType
                Case 1
                    sSQLWhere = sSQLWhere & getSQLDateRange(CDate(sTaskStartDate), CDate(sTaskEndDate), "t.PlanStart", True)

                Case 2
                    sSQLWhere = sSQLWhere & getSQLDateRange(CDate(sTaskStartDate), CDate(sTaskEndDate), "t.PlanComplete", True)

                Case 3
                    sSQLWhere &= " AND t.PlanStart <= '" & getSQLDate(CDate(sTaskEndDate), False) & "' AND t.PlanComplete >= '" & getSQLDate(CDate(sTaskStartDate), False) & "'"

            End Select
        End If

        If iVisibleToClient = 1 Then
            sSQLWhere = sSQLWhere & " AND t.HideFromClient = 0"
        End If

        If iPriority > 0 Then
            sSQLWhere = sSQLWhere & " AND t.Priority = " & iPriority.ToString
        End If

        ' The completed and uncompleted flags filter only when exactly one of them is set. With
        ' both set or neither set, all tasks are shown.
        If iUncompletedTasks > 0 And iCompletedTasks = 0 Then
            sSQLWhere = sSQLWhere & " AND t.PercComp < 100 "
        End If

        If iCompletedTasks > 0 And iUncompletedTasks = 0 Then
            sSQLWhere = sSQLWhere & " AND t.PercComp = 100 "
        End If

        If lAssignedUserKey > 0 Then
            sSQLWhere = sSQLWhere & " AND t.TaskKey IN (SELECT TaskKey FROM tTaskUser (nolock) WHERE UserKey = " & lAssignedUserKey.ToString & ")"
        End If

        If lServiceKey > 0 Then
            ' A service filter keeps tasks that have at least one assigned user who holds that
            ' service. It does not match tasks assigned to the service itself.
            sSQLWhere = sSQLWhere & " AND t.TaskKey IN (SELECT TaskKey FROM tTaskUser a (nolock) INNER JOIN tUserService s (nolock) ON a.UserKey = s.UserKey WHERE s.ServiceKey = " & lServiceKey.ToString & ")"
        End If

        If lTaskStatus > 0 Then
            sSQLWhere = sSQLWhere & " AND t.TaskStatus = " & lTaskStatus.ToString
        End If

        If iPredecessorsComplete = 1 Then
            sSQLWhere = sSQLWhere & " AND t.PredecessorsComplete = 1"
        End If

        If lCampaignKey > 0 Then
            sSQLWhere = sSQLWhere & " AND p.CampaignKey = " & lCampaignKey.ToString
        End If

        If lProjectKey > 0 Then
            sSQLWhere = sSQLWhere & " AND p.ProjectKey = " & lProjectKey.ToString
        End If

        If lOfficeKey > 0 Then
            sSQLWhere = sSQLWhere & " AND p.OfficeKey = " & lOfficeKey.ToString
        End If

        If sTimelineSegmentKeys.Length > 0 Then
            sSQLWhere += " AND t.TimelineSegmentKey in (" & sTimelineSegmentKeys & ")"
        End If

        If sTaskNameContains.Length > 0 Then
            ' The name search ignores case by upper-casing both sides. Single quotes are doubled
            ' so that they stay inside the SQL string literal.
            sSQLWhere = sSQLWhere & " AND UPPER(t.TaskName) like '%" & sTaskNameContains.ToUpper.Replace("'", "''") & "%' "
        End If

        ' Keeps tasks linked to an activity of this company that is not yet completed and is
        ' either public or private and assigned to the current user.
        If lOnlyOpenActivities > 0 Then
            sSQLWhere = sSQLWhere & " AND t.TaskKey IN (SELECT EntityKey FROM tActivity a (nolock) INNER JOIN tActivityLink al (nolock) ON a.ActivityKey = al.ActivityKey "
            sSQLWhere = sSQLWhere & " WHERE Entity = 'tTask' and a.Completed = 0 and a.CompanyKey = " & companyKey
            sSQLWhere = sSQLWhere & " AND (ISNULL(a.Private, 0) = 0 OR (a.Private = 1 and a.AssignedUserKey = " & userKey & "))"
            sSQLWhere += ")"
        End If

        If restrictToGLCompany() Then
            sSQLWhere += vbCrLf & " AND ISNULL(p.GLCompanyKey, 0) IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey =" & userKey & ") " & vbCrLf
        End If

        ' CalendarEventStart and CalendarEventEnd use the event times when ShowOnCalendar is 1 and
        ' the planned dates otherwise. TaskConstraint codes 1 to 7 become names, and any other
        ' value shows as As Soon As Possible. The columns prefixed with S come from the summary
        ' task, joined through SummaryTaskKey.
        Dim sSQL As String = "SELECT" & vbTab & "t.*, " & _
            "  CASE       WHEN ISNULL(t.TimelineSegmentKey, 0) > 0 THEN ts.SegmentColor       " & _
            "ELSE 0   END AS TaskColor, " & _
            "  CASE t.ShowOnCalendar       WHEN 1 THEN t.EventStart       ELSE t.PlanStart   END AS CalendarEventStart, " & _
            "  CASE t.ShowOnCalendar       WHEN 1 THEN t.EventEnd       ELSE t.PlanComplete   END AS CalendarEventEnd, " & _
            "  CASE       WHEN ISNULL(t.TaskConstraint, 0) = 1 THEN 'Must Start On'       " & _
            "WHEN ISNULL(t.TaskConstraint, 0) = 2 THEN 'Must Finish On'       " & _
            "WHEN ISNULL(t.TaskConstraint, 0) = 3 THEN 'Finish No Ealier Than'       " & _
            "WHEN ISNULL(t.TaskConstraint, 0) = 4 THEN 'Finish No Later Than'       " & _
            "WHEN ISNULL(t.TaskConstraint, 0) = 5 THEN 'Start No Ealier Than'       " & _
            "WHEN ISNULL(t.TaskConstraint, 0) = 6 THEN 'Start no Later Than'       " & _
            "WHEN ISNULL(t.TaskConstraint, 0) = 7 THEN 'Duration Of Project'       " & _
            "Else 'As Soon As Possible'   END AS TaskConstraintName," & vbTab & _
            "t.PercComp as OrigPercComp, " & _
            "t2.TaskName as STaskName, t2.TaskID as STaskID, t2.TaskKey as STaskKey, t2.Description as STaskDescription, t2.Comments as STaskComments,t2.PlanStart as SPlanStart, t2.PlanComplete as SPlanComplete, t2.PercComp as SPercComp, t2.PlanDuration as SPlanDuration, t2.EventStart AS SEventStart, t2.EventEnd AS SEventEnd,  " & _
            "  CASE       WHEN ISNULL(t2.TimelineSegmentKey, 0) > 0 THEN ts2.SegmentColor       ELSE 0   END AS STaskColor, " & _
            "  ca.CampaignName, ca.CampaignKey,cps.SegmentName,cps.CampaignSegmentKey," & vbTab & "t2.ShowOnCalendar AS SShowOnCalendar, p.ProjectNumber, " & _
            "p.ProjectName, p.StartDate as ProjectStartDate, p.CompleteDate as ProjectCompleteDate, p.PercComp as ProjectPercComp, p.ProjectStatusKey, " & _
            "ps.ProjectStatus, ps.ProjectStatusID, " & vbTab & "p.WorkMon, p.WorkTue, p.WorkWed, p.WorkThur, p.WorkFri, p.WorkSat, p.WorkSun, " & _
            "pt.ProjectTypeName, pt.ProjectTypeKey,   pbs.ProjectBillingStatusKey, pbs.ProjectBillingStatus, pbs.ProjectBillingStatusID, " & _
            "p.StatusNotes, p.DetailedNotes, p.ClientNotes,  p.ClientKey, ps.Locked, p.ScheduleLockedByKey,p.ScheduleDirection," & vbTab & "c.CompanyName, c.CustomerID, " & _
            "u.UserName as AccountManagerName, u.UserKey as AccountManager, p.ProjectColor,   (Select count(*) from tActivity a (nolock) inner join tActivityLink al (nolock) on a.ActivityKey = al.ActivityKey Where al.Entity = 'tTask' and al.EntityKey = t.TaskKey and a.Completed = 0) as OpenActivities,    p.Description as ProjectDescription,   t.Description as TaskDescription,   p.StatusNotes as ProjectStatusNotes,   t.Comments as TaskComments " & _
            "FROM " & vbTab & "tTask t (nolock)   INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey   INNER JOIN tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey  " & _
            "  LEFT OUTER JOIN tTimelineSegment ts (nolock) ON t.TimelineSegmentKey = ts.TimelineSegmentKey   LEFT OUTER JOIN tProjectBillingStatus pbs (nolock) on p.ProjectBillingStatusKey = pbs.ProjectBillingStatusKey " & _
            vbTab & "LEFT OUTER JOIN tTask t2 (nolock) ON t.SummaryTaskKey = t2.TaskKey   LEFT OUTER JOIN tTimelineSegment ts2 (nolock) ON t2.TimelineSegmentKey = ts2.TimelineSegmentKey" & _
            vbTab & "LEFT OUTER JOIN tCompany c ON p.ClientKey = c.CompanyKey " & _
            vbTab & "LEFT OUTER JOIN vUserName u ON p.AccountManager = u.UserKey " & _
            vbTab & "LEFT OUTER JOIN tProjectType pt ON p.ProjectTypeKey = pt.ProjectTypeKey " & _
            vbTab & "LEFT OUTER JOIN tCampaign ca ON p.CampaignKey = ca.CampaignKey " & _
            vbTab & "LEFT OUTER JOIN tCampaignSegment cps ON p.CampaignSegmentKey = cps.CampaignSegmentKey "

        ' Team keys add an inner join to the distinct tasks that have any assigned user in those
        ' teams, so a task appears only once however many team members it has.
        If sTeamKeys.Length > 0 Then
            sSQL += " inner join (Select Distinct ta.TaskKey from tTaskUser ta (nolock) inner join tTeamUser tu (nolock) on ta.UserKey = tu.UserKey Where tu.TeamKey in (" & sTeamKeys & ")) as team on team.TaskKey = t.TaskKey "
        End If

        sSQL &= sSQLWhere

        ' GroupBy picks the ORDER BY, and every choice ends with project number and task order.
        ' Values outside 0 to 5 leave the rows in no set order.
        Select Case lGroupBy
            Case 0
                sSQL = sSQL & " ORDER BY c.CustomerID, p.ProjectNumber, t.ProjectOrder"
            Case 1
                sSQL = sSQL & " ORDER BY ps.DisplayOrder, ps.ProjectStatus, p.ProjectNumber, t.ProjectOrder"
            Case 2
                sSQL = sSQL & " ORDER BY u.UserName, p.ProjectNumber, t.ProjectOrder"
            Case 3
                sSQL = sSQL & " ORDER BY pt.ProjectTypeName, p.ProjectNumber, t.ProjectOrder"
            Case 4
                sSQL = sSQL & " ORDER BY ca.CampaignName, p.ProjectNumber, t.ProjectOrder"
            Case 5
                sSQL = sSQL & " ORDER BY cps.SegmentName, p.ProjectNumber, t.ProjectOrder"
        End Select

        d.RemoveParameters(False)
        dt = d.ExecuteDataTable(CommandType.Text, sSQL)

        Dim lProjectNumber As Long = -1
        Dim lDetailTaskKey As Long = 0
        Dim lTaskKey As Long = 0
        Dim arrRows As New ArrayList

        ' Above the row count in this condition, the table is withheld and only the error message
        ' is returned.
        If dt.Rows.Count > 100000 Then

            appendError("Your search has returned more than 10,000 tasks. Please narrow your search criteria")

        Else
            addTable(dt, "table", "")
        End If


        Return setResponse()

    End Function

    ''' <summary>
    ''' Converts each event's stored times to local time using the event's TimeZoneIndex, or 35 when
    ''' it is null, and then turns them into whole days. Only events whose start day lies between
    ''' startDate and endDate are kept, and kept rows get PlanStart, PlanComplete and ValidDate = 1.
    ''' The loop walks backward so that removing a row never shifts a row it has not visited yet.
    ''' </summary>
    Private Sub ConvertEventsToLocalDays(ByRef dtResponse As DataTable, startDate As String, endDate As String)

        Dim dtLocalStart As DateTime
        Dim dtLocalEnd As DateTime

        Dim lDuration As Long

        Dim lTimeZoneIndex As Short
        Dim ndx As Long
        Dim iValidDate As Integer = 1

        Dim f As New Functions
        Dim dr As DataRow
        For ndx = dtResponse.Rows.Count - 1 To 0 Step -1
            dr = dtResponse.Rows(ndx)
            lTimeZoneIndex = OverrideNull(dr("TimeZoneIndex"), 35)

            dtLocalStart = f.ToLocalTime(CDate(dr("EventStart")), lTimeZoneIndex, -1, #1/1/1900#)
            dtLocalEnd = f.ToLocalTime(CDate(dr("EventEnd")), lTimeZoneIndex, -1, #1/1/1900#)

            dr("EventStart") = dtLocalStart
            dr("EventEnd") = dtLocalEnd

            ' The duration in days is the minute difference divided by 1440, stored in a Long, so
            ' it is rounded rather than cut. For example, 2880 minutes gives 2 and 2160 minutes
            ' (1.5) also gives 2. A result of 0 or less becomes 1, so a 30-minute event spans one
            ' day.
            lDuration = DateDiff(DateInterval.Minute, dtLocalStart, dtLocalEnd) / 1440
            If lDuration <= 0 Then
                lDuration = 1
            End If
            ' The start is cut to its date, and the end is recomputed as the start plus the
            ' duration minus one day. For example, a 2-day event starting 3/4 10:00 gets 3/4 to
            ' 3/5, regardless of its original end time.
            dtLocalStart = dtLocalStart.ToShortDateString
            dtLocalEnd = DateAdd(DateInterval.Day, lDuration - 1, dtLocalStart)

            iValidDate = 1

            ' Events that start before startDate or after endDate are removed. Both comparisons
            ' use calendar days, so the time of day never decides the result.
            If DateDiff(DateInterval.Day, dtLocalStart, CDate(startDate)) > 0 Then
                dtResponse.Rows.Remove(dr)
            ElseIf DateDiff(DateInterval.Day, CDate(endDate), dtLocalStart) > 0 Then
                dtResponse.Rows.RemoveAt(ndx)
            Else
                dr("PlanStart") = dtLocalStart.ToShortDateString
                dr("PlanComplete") = dtLocalEnd.ToShortDateString
                dr("ValidDate") = iValidDate
            End If

        Next

    End Sub

    ''' <summary>
    ''' Moves the selected task assignments to ToUserKey. SelectedTasks is a pipe list of
    ''' taskKey-userKey pairs. For example, "101-7|102-9" with ToUserKey 9 reassigns task 101 from
    ''' user 7 and skips task 102, which already belongs to user 9.
    ''' </summary>
    Public Function reassignTasks(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim sTaskRecord As String = ""
        Dim sTaskSingle As String = ""
        Dim lToUserKey As Long
        Dim iRemoveUser As Integer
        Dim iReturn As Integer
        Dim sRemovedUsers As String = ""
        Dim lTaskKey As Long
        Dim lUserKey As Long
        Dim ndx As Long
        ' Starts as "0" so that the IN list used for notifications is never empty. In the example
        ' above it becomes "0,101,102", which includes task 102 even though that task was skipped.
        Dim sTaskKeys As String = "0"
        Dim iSendNotification As Integer

        sTaskRecord = parms("SelectedTasks")
        lToUserKey = OverrideBlank(parms("ToUserKey"), 0, "")
        iRemoveUser = OverrideBlank(parms("RemoveUser"), 0, "")
        iSendNotification = OverrideBlank(parms("SendNotification"), 0, "")

        Dim arr() As String = Split(sTaskRecord, "|")
        For ndx = 0 To arr.Length - 1
            sTaskSingle = arr(ndx)

            Dim tu() As String = Split(sTaskSingle, "-")
            lTaskKey = tu(0)
            lUserKey = tu(1)

            sTaskKeys &= "," & lTaskKey

            If lUserKey <> lToUserKey Then 'when changing hours for single assignment
                d.RemoveParameters(False)
                d.AddParameter("@TaskKey", lTaskKey)
                d.AddParameter("@OldUserKey", lUserKey)
                d.AddParameter("@NewUserKey", lToUserKey)
                d.AddParameter("@RemoveFromProject", iRemoveUser)
                d.ExecNonQuery("sptTaskUserReassign")
                ' A return value of 1 from sptTaskUserReassign adds the original pair to
                ' RemovedUsers, pipe-separated like the input.
                iReturn = d.ReturnValue
                If iReturn = 1 Then
                    If Len(sRemovedUsers) = 0 Then
                        sRemovedUsers = sTaskSingle
                    Else
                        sRemovedUsers &= "|" & sTaskSingle
                    End If

                End If

            End If

        Next

        Dim s2 As New DBSession
        Dim f As New Functions
        Dim sSQL As String
        Dim lProjectKey As Long

        'Send a task assignment notice to project resources
        If iSendNotification = 1 Then
            ' Notifications go out once per distinct project among the selected tasks, only when
            ' ToUserKey is positive. The sender details come from the current user, loaded into
            ' the local s2.
            s2.Load("user", userKey)

            sSQL = "SELECT DISTINCT t.ProjectKey FROM tTask t (NOLOCK) "
            sSQL &= "INNER JOIN tProject p (NOLOCK) ON t.ProjectKey = p.ProjectKey "
            sSQL &= "WHERE p.CompanyKey = " & companyKey & " "
            sSQL &= "AND t.TaskKey IN( " & sTaskKeys & ") "

            d.RemoveParameters(False)
            Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sSQL)

            Dim drv As DataRowView

            For Each drv In dv
                lProjectKey = OverrideNull(drv("ProjectKey"), 0)

                If lToUserKey > 0 Then f.SendAssignmentNotification(lProjectKey, lToUserKey, "You have been given the following assignments", "You have been given the following assignments.", s2.UserKey, s2.UserEmail, s2.Culture, companyKey, Nothing, False, True, False)


            Next
        End If

        data.Add("SelectedTasks", sTaskRecord)
        data.Add("ToUserKey", lToUserKey)
        data.Add("RemovedUsers", sRemovedUsers)

        setEndTime()
        Return response

    End Function

    ''' <summary>
    ''' Reassigns task-user rows by their own keys. For each key in SelectedTaskUserKeys it reads
    ''' the row, works out labels for the new and old assignee, and calls
    ''' sptTaskUserReassignDORLEMEX with that row's new hours. It then either logs the move
    ''' (AddToTask 0) or records the new row for the client (AddToTask 1).
    ''' </summary>
    Public Function reassignTasksByPK(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim sTaskUserKey As String = ""
        Dim sTaskRecord As String = ""
        Dim sTaskSingle As String = ""
        Dim lToUserKey As Long
        Dim iRemoveUser As Integer
        Dim iAddToTask As Integer
        Dim lTaskKey As Long
        Dim lProjectKey As Long
        Dim arrTaskUsers As New ArrayList
        Dim sTaskName As String = ""
        Dim lAssignmentKey As Long
        Dim sServiceDescription As String = ""
        Dim ndx As Long
        Dim sTaskKeys As String = "0"
        Dim iSendNotification As Integer
        Dim sSQL As String

        ' This method uses a local DBSession and Functions instead of the class fields. The local
        ' session supplies the sender details for the notifications at the end.
        Dim s As New DBSession
        Dim f As New Functions
        s.Load("user", userKey)


        'Following are put in order to be processed
        sTaskRecord = parms("SelectedTasks")
        sTaskUserKey = parms("SelectedTaskUserKeys")


        'These are processed together
        lToUserKey = OverrideBlank(parms("ToUserKey"), 0, "")
        iRemoveUser = OverrideBlank(parms("RemoveUser"), 0, "")
        iAddToTask = OverrideBlank(parms("AddToTask"), 0, "")
        iSendNotification = OverrideBlank(parms("SendNotification"), 0, "")

        'Not used by NG but we need full information to send to client.
        'Client only saves hours for task user keys who's userKey != UserKey.
        'That code is commented in client and we save hours for every taskuserkey
        Dim iHoursTable As Array = parms("TaskHours")
        ' Holds the new hours per TaskUserKey, rounded to two places, taken from the TaskHours
        ' array. A key missing from the array is looked up below with a fallback of 0.0.
        Dim hashHours As New ASObject

        If Not iHoursTable Is Nothing Then

            For Each co As ASObject In iHoursTable

                hashHours(OverrideBlank(co("TaskUserKey"), 0L, "")) = (OverrideBlank(co("NewHours"), 0.0, "", 2))

            Next

        End If

        Dim arrTu() As String = Split(sTaskUserKey, ",")

        Dim drTaskUser As DataRow
        Dim lTaskUserKey As Long

        For ndx = 0 To arrTu.Length - 1
            lTaskUserKey = arrTu(ndx)

            drTaskUser = f.GetTaskUser(lTaskUserKey)

            lTaskKey = OverrideBlank(drTaskUser("TaskKey"), 0, "")
            lProjectKey = OverrideBlank(drTaskUser("ProjectKey"), 0, "")


            ' ToUserKey encodes the target. Above 0 it is a user, whose name becomes the new
            ' label. At 0 the row is left unassigned and is labelled by its service or
            ' "Unassigned". Below 0 it is a service whose key is the negated value; for example,
            ' -14 means service 14.
            If lToUserKey > 0 Then
                Dim drUser As DataRow = f.GetUserRow(lToUserKey)
                sTaskName = drUser("UserName")
            ElseIf lToUserKey = 0 Then
                If OverrideBlank(drTaskUser("ServiceKey"), 0, "") > 0 Then
                    sTaskName = f.GetServiceDescription(CLng(OverrideBlank(drTaskUser("ServiceKey"))), "")
                Else
                    sTaskName = "Unassigned"
                End If

            Else
                sTaskName = f.GetServiceDescription(lToUserKey * -1, "")
            End If

            ' sSQL holds the previous assignee's label here, not SQL. It is built from the current
            ' row in the same order: user name, else service description, else "Unassigned".
            If OverrideBlank(drTaskUser("UserKey"), 0, "") > 0 Then
                sSQL = f.GetUserName(OverrideBlank(drTaskUser("UserKey"), 0, ""))
            Else
                If OverrideBlank(drTaskUser("ServiceKey"), 0, "") > 0 Then
                    sSQL = f.GetServiceDescription(CLng(OverrideBlank(drTaskUser("ServiceKey"))), "")
                Else
                    sSQL = "Unassigned"
                End If

            End If

            d.RemoveParameters(False)
            d.AddParameter("@OldTaskUserKey", lTaskUserKey)
            d.AddParameter("@NewUserKey", lToUserKey)
            d.AddParameter("@RemoveFromProject", iRemoveUser)
            d.AddParameter("@AddToTask", iAddToTask)
            d.AddParameterDec("@NewTaskHours", OverrideBlank(hashHours(lTaskUserKey), 0.0, "", 2))
            d.ExecNonQuery("sptTaskUserReassignDORLEMEX")

            If iAddToTask = 0 Then
                ' The log line reads like "T5 - Layout was reassigned to Design from Unassigned",
                ' with the task ID, task name, new label and old label in that order.
                f.LogEvent(companyKey, userKey, "Project", OverrideBlank(drTaskUser("ProjectKey"), 0, ""), "Task Reassigned", OverrideBlank(drTaskUser("ProjectKey"), 0, ""), OverrideBlank(drTaskUser("TaskID")) & " - " & OverrideBlank(drTaskUser("TaskName")) & " was reassigned to " & sTaskName & " from " & sSQL, OverrideBlank(drTaskUser("ProjectNumber")), "", 0)
            Else

                ' When adding to a task, the assignment key comes from the project's assignment
                ' for the new user. A service target has no assignment, so 0 is sent with the
                ' service description.
                If lToUserKey > 0 Then
                    Dim drAssignment As DataRow = f.GetAssignedProjectUser(lProjectKey, lToUserKey)
                    lAssignmentKey = OverrideBlank(drAssignment("AssignmentKey"), 0, "")
                Else
                    lAssignmentKey = 0
                    sServiceDescription = f.GetServiceDescription(lToUserKey * -1, "")

                End If

                Dim hashEntry As New Hashtable
                ' The return value of the reassign procedure is passed back to the client as
                ' NewTaskUserKey.
                hashEntry.Add("NewTaskUserKey", d.ReturnValue)
                hashEntry.Add("CurrentTaskKey", lTaskKey)
                hashEntry.Add("NewHours", OverrideBlank(hashHours(lTaskUserKey), 0.0, "", 2))
                hashEntry.Add("NewAssignmentKey", lAssignmentKey)
                hashEntry.Add("CurrentServiceDescription", sServiceDescription)
                arrTaskUsers.Add(hashEntry)
            End If


        Next

        ' SelectedTasks is a comma list whose entries start with the task key followed by "*".
        ' Only that first part is used, to build the task key list for notifications.
        Dim arr() As String = Split(sTaskRecord, ",")
        For ndx = 0 To arr.Length - 1
            sTaskSingle = arr(ndx)

            Dim tu() As String = Split(sTaskSingle, "*")
            lTaskKey = tu(0)
            sTaskKeys &= "," & lTaskKey

        Next


        Dim dv As DataView
        Dim drv As DataRowView

        'Send a task assignment notice to project resources
        If iSendNotification = 1 And lToUserKey > 0 Then

            ' Notifications are sent only for a user target, once per distinct project among the
            ' selected tasks.
            sSQL = "SELECT DISTINCT t.ProjectKey FROM tTask t (NOLOCK) "
            sSQL &= "INNER JOIN tProject p (NOLOCK) ON t.ProjectKey = p.ProjectKey "
            sSQL &= "WHERE p.CompanyKey = " & companyKey & " "
            sSQL &= "AND t.TaskKey IN( " & sTaskKeys & ") "

            d.RemoveParameters(False)
            dv = d.ExecuteDataView(CommandType.Text, sSQL)

            For Each drv In dv
                lProjectKey = OverrideNull(drv("ProjectKey"), 0)


                If lToUserKey > 0 Then f.SendAssignmentNotification(lProjectKey, lToUserKey, "You have been given the following assignments", "You have been given the following assignments.", s.UserKey, s.UserEmail, s.Culture, companyKey, Nothing, False, True, False)


            Next
        End If

        data.Add("SelectedTasks", sTaskRecord)
        data.Add("ToUserKey", lToUserKey)
        data.Add("NewUserTaskData", arrTaskUsers)
        data.Add("AddToTask", iAddToTask)

        setEndTime()
        Return response

    End Function

    Public Function setTaskPriority(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim sSQL As String = "UPDATE tTask SET Priority = " & OverrideBlank(parms("priority"), 2, "").ToString & " WHERE TaskKey = " & OverrideBlank(parms("taskKey"), 0, "").ToString
        sSQL &= " AND ProjectKey IN (SELECT ProjectKey FROM tProject (nolock) WHERE CompanyKey = @CompanyKey)"

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        d.ExecNonQuery(CommandType.Text, sSQL)

        Return setResponse()
    End Function

    ''' <summary>
    ''' Passes the keys parameter unchanged to getProjectTimelines and returns the result as
    ''' "table".
    ''' </summary>
    Public Function getTimelines(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim func As New Functions
        MyBase.addTable(func.getProjectTimelines(MyBase.parms("keys")), "table")

        Return setResponse()


    End Function


    ''' <summary>
    ''' Saves the status fields of one project and can also close it. When closing, it can first
    ''' close open purchase orders and mark open transactions billed. sptProjectUpdateStatus2 then
    ''' saves the fields and its return code becomes a user message. A changed status finally calls
    ''' NotifyUsers with the previous status.
    ''' </summary>
    Public Function UpdateProjectSingle(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        s.Load("user", userKey)

        Dim f As New Functions

        Dim iCloseOpenOrders As Integer = OverrideBlank(parms("CloseOpenOrders"), 0, "")
        Dim iCloseProject As Integer = OverrideBlank(parms("CloseProject"), 0, "")
        Dim iMarkBilledOpenTransactions As Integer = OverrideBlank(parms("MarkBilledOpenTransactions"), 0, "")
        Dim lProjectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")

        If iCloseProject = 1 And iCloseOpenOrders = 1 Then

            'We can only close the order if the closed date is actually equal to or 
            ' greater than the date of the order due to accrued vouchers.  We don't want to close 
            ' the order and post accruals until the closed date is equal to the last day of the month

            Dim sSQL As String = ""
            Dim dt As DataTable

            ' Each purchase order with an open line on the project is closed with
            ' sptPurchaseOrderClose as the current user. An open line is one with Closed = 0 whose
            ' InvoiceLineKey is null or positive.
            sSQL = "Select DISTINCT(PurchaseOrderKey) from tPurchaseOrderDetail (nolock) Where ProjectKey = " & lProjectKey & " and (InvoiceLineKey is null or InvoiceLineKey > 0) and Closed = 0 "

            dt = d.ExecuteDataTable(CommandType.Text, sSQL)


            For Each dr In dt.Rows
                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, dr("PurchaseOrderKey"))
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
                d.ExecNonQuery("sptPurchaseOrderClose")
            Next

        End If

        If iCloseProject = 1 And iMarkBilledOpenTransactions = 1 Then

            ' Marking transactions billed needs a BilledDate. Without one, the method returns
            ' before the status save, although any purchase orders closed above stay closed.
            If IsDate(parms("BilledDate")) Then

                d.RemoveParameters(False)

                d.AddParameter("@ProjectKey", SqlDbType.Int, 16, lProjectKey)
                d.AddParameter("@BilledDate", SqlDbType.SmallDateTime, 16, parms("BilledDate"))

                d.ExecNonQuery("sptProjectUpdateMarkAllTransactionsBilled")

                ' Codes from -306 to -700 each map to a message, and any other value adds nothing.
                ' These errors do not stop the status update below.
                Select Case d.ReturnValue
                    Case -700
                        appendError("Error marking vouchers as billed")

                    Case -600
                        appendError("Error marking expense receipts as billed")

                    Case -500
                        appendError("Error marking misc cost as billed")

                    Case -400
                        appendError("Error marking time entries as billed")

                    Case -308
                        appendError("Cannot mark transactions as billed with unapproved vouchers on a project")

                    Case -307
                        appendError("Cannot mark transactions as billed with unapproved expense receipts on a project")

                    Case -306
                        appendError("Cannot mark transactions as billed with unapproved timesheets on a project")

                    Case Else
                        Exit Select
                End Select

            Else

                appendError("Cannot mark transactions as billed with no mark billed date")
                Return response

            End If
        End If


        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", SqlDbType.Int, parms("ProjectKey"))
        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, parms("ProjectStatusKey"))
        d.AddParameter("@ProjectBillingStatusKey", SqlDbType.Int, 10, DBValue(parms("ProjectBillingStatusKey"), 0))
        d.AddParameter("@ProjectTypeKey", SqlDbType.Int, parms("ProjectTypeKey"))
        d.AddParameter("@StatusNotes", SqlDbType.VarChar, 100, DBValue(parms("StatusNotes")))
        d.AddParameter("@DetailedNotes", SqlDbType.VarChar, 4000, DBValue(parms("DetailedNotes")))
        d.AddParameter("@ClientNotes", SqlDbType.VarChar, 4000, DBValue(parms("ClientNotes")))
        d.AddParameter("@AccountManager", SqlDbType.Int, 10, DBValue(parms("AccountManager")))
        d.AddParameter("@BillingManagerKey", SqlDbType.Int, 10, DBValue(parms("BillingManagerKey")))
        d.AddParameter("@KeyPeople1", SqlDbType.Int, 10, DBValue(parms("KeyPeople1")))
        d.AddParameter("@KeyPeople2", SqlDbType.Int, 10, DBValue(parms("KeyPeople2")))
        d.AddParameter("@KeyPeople3", SqlDbType.Int, 10, DBValue(parms("KeyPeople3")))
        d.AddParameter("@KeyPeople4", SqlDbType.Int, 10, DBValue(parms("KeyPeople4")))
        d.AddParameter("@KeyPeople5", SqlDbType.Int, 10, DBValue(parms("KeyPeople5")))
        d.AddParameter("@KeyPeople6", SqlDbType.Int, 10, DBValue(parms("KeyPeople6")))
        d.AddParameter("@ProjectColor", SqlDbType.VarChar, 10, DBValue(parms("ProjectColor")))
        d.AddParameter("@Closed", SqlDbType.Int, 10, iCloseProject)
        d.ExecNonQuery("sptProjectUpdateStatus2")

        ' Return codes from sptProjectUpdateStatus2 map to messages. The -301 to -305 codes name
        ' the kind of unbilled item that blocks the close, and other values add nothing.
        Select Case d.ReturnValue
            Case -305
                appendError("You cannot close this project as it has open unbilled orders")
            Case -304
                appendError("You cannot close this project as it has unbilled vendor invoices")

            Case -303
                appendError("You cannot close this project as it has unbilled miscellaneous costs")

            Case -302
                appendError("You cannot close this project as it has unbilled expense receipts")

            Case -301
                appendError("You cannot close this project as it has unbilled time entries")

            Case -3
                appendError("You can not close a project unless it is set to an inactive production status")

            Case -2
                appendError("The status you have selected has been removed from the system")

            Case -1
                appendError("This project has been closed or locked and you do not have sufficient rights to update it")

            Case -9
                appendError("You can not close a project with an inactive project status that still allows Time or Expenses")

            Case Else
                Exit Select

        End Select

        ' The previous status row is read by CurrentStatusKey and the project row is reloaded
        ' after the save. NotifyUsers can then compare the old status name with the one just
        ' saved.
        If parms("CurrentStatusKey") <> parms("ProjectStatusKey") Then
            'Send notification to selected users

            Dim drPS As DataRow

            d.RemoveParameters(False)

            d.AddParameter("@ProjectStatusKey", SqlDbType.Int, parms("CurrentStatusKey"))

            drPS = d.ExecuteDataRow("sptProjectStatusGet")

            Dim drProj As DataRow

            drProj = f.GetProjectRow(parms("ProjectKey"))


            NotifyUsers(drProj, drPS.Item("ProjectStatus"), drPS.Item("ProjectStatusKey"))

        End If
        setEndTime()
        Return response

    End Function


    ''' <summary>
    ''' Logs a status change and emails the UPDATESTATUS notification list when currentStatus (the
    ''' prior status name passed in) differs from the project's ProjectStatus. The class field s
    ''' must already be loaded, because it supplies the mail session and the sender. When projectKey
    ''' is 0, the ProjectKey request parameter is used instead.
    ''' </summary>
    Private Sub NotifyUsers(ByVal proj As DataRow, ByVal currentStatus As String, ByVal oldStatusKey As Long, Optional ByVal projectKey As Long = 0)

        Dim f As New Functions
        Dim dv As DataView

        If Not currentStatus = OverrideNull(proj("ProjectStatus")) Then

            If projectKey = 0 Then
                projectKey = parms("ProjectKey")
            End If

            ' The log reads like "Prior Status: Open  Current Status: On Hold", with the status
            ' notes on a second line when there are any.
            Dim Log As String = "Prior Status: " & currentStatus & "  Current Status: " & proj("ProjectStatus")
            If OverrideNull(proj("StatusNotes")).Length > 0 Then Log = Log & vbCrLf & "Status Notes: " & proj("StatusNotes")
            f.LogEvent(companyKey, userKey, "Project", projectKey, "Update Project Status", projectKey, Log)

            d.RemoveParameters(False)
            d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "UPDATESTATUS")
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@ProjectKey", SqlDbType.Int, proj("ProjectKey"))
            dv = d.ExecuteDataView("sptNotificationIDCompanyList")


            If d.Populated Then

                ' send email report
                Dim oSMTP As New SMTP(s, Nothing)
                With oSMTP

                    Dim dr As Object

                    For Each dr In dv
                        If ValidateEMail(OverrideNull(dr("Email")), "") Then

                            ' Value picks the rule for each recipient with a valid email. 1 adds
                            ' them only if assigned to the project, 2 only if they are the
                            ' project's account manager, 3 only if their office is the project's
                            ' and is not 0, and 4 always. Other values add no one.
                            Select Case (OverrideNull(dr("Value"), 0))
                                Case 1
                                    ' Assigned to the project - but only if they were originally
                                    ' assigned to the project and not removed later.
                                    If OverrideNull(dr("AssignedToProject"), 0) = 1 Then
                                        .AddTo(OverrideNull(dr("Email")))
                                    End If
                                Case 2
                                    ' Only sent to the account manager if they matches the account manager
                                    ' on the updated schedule record

                                    If OverrideNull(dr("UserKey"), 0) = OverrideNull(proj("AccountManager"), 0) Then
                                        .AddTo(OverrideNull(dr("Email")))
                                    End If

                                Case 3

                                    ' must match both these criteria, otherwise neither will be true!
                                    If OverrideNull(dr("OfficeKey"), 0) = OverrideNull(proj("OfficeKey"), 0) And OverrideNull(dr("OfficeKey"), 0) > 0 Then
                                        .AddTo(OverrideNull(dr("Email")))
                                    End If

                                Case 4

                                    .AddTo(OverrideNull(dr("Email")))

                            End Select
                        End If

                    Next

                    ' The body comes from email_projectsetup.aspx with Action=1 and OldStatusKey.
                    ' The mail is sent only when the body loads, as one message per recipient,
                    ' from the user's email or else the system address.
                    If oSMTP.GetBodyFromPage(companyKey, "project", BuildLink("email_projectsetup.aspx",
                         "UserKey=" & userKey & _
                         "&ProjectKey=" & projectKey & _
                         "&CompanyKey=" & companyKey & _
                         "&Action=1" & _
                         "&OldStatusKey=" & oldStatusKey, False _
                             ), True, True) Then
                        .Subject = "Updated Project Status"
                        .SendIndividual = True
                        .From = OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
                        .SendMail()
                    End If


                End With

            End If
        End If

    End Sub

    ''' <summary>
    ''' Applies one set of edits to every project in Keys. When closing, each project first goes
    ''' through the order-closing and mark-billed steps, and a failure there keeps that project out
    ''' of the save. Each remaining project is then saved with sptProjectUpdateStatus2, taking a
    ''' field from the request only when its Update flag is set. Failures are returned in
    ''' projectStatusNotUpdated, and custom fields are saved for all keys.
    ''' </summary>
    Public Function UpdateProjectMultiple(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response
        s.Load("user", userKey)

        Dim Keys As String = MyBase.parms("Keys")

        Dim cf As New GALTEVIO.Framework.CustomFields

        ' prjEditLocked is passed to every project save as @EditLocked.
        Dim lprojEditLocked As Short = OverrideBlank(parms("prjEditLocked"), 0)

        Dim hshUpdateStatusFailed As New Hashtable

        Dim iCloseOpenOrders As Integer = OverrideBlank(parms("CloseOpenOrders"), 0, "")
        Dim iCloseProject As Integer = OverrideBlank(parms("UpdateCloseProject"), 0, "")
        Dim iCloseProject2 As Integer = OverrideBlank(parms("CloseProject"), 0, "")
        Dim iMarkBilledOpenTransactions As Integer = OverrideBlank(parms("MarkBilledOpenTransactions"), 0, "")
        Dim ContinueSaving As Boolean = False

        Dim f As New Functions

        Dim sSQL As String

        ' Keys is passed through ToKeyList before going into the IN list. The rows read here
        ' supply the current value of every field that the request does not update.
        sSQL = "Select p.*, ps.ProjectStatus from tProject p (nolock) inner join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey Where ProjectKey in (" & ToKeyList(Keys) & ")"
        Dim dt As DataTable = d.ExecuteDataTable(CommandType.Text, sSQL)

        Dim hshClosedProjects As New Hashtable
        Dim drItem As DataRow

        ' CloseProject 1 runs the closing steps for each project. UpdateCloseProject 1 with
        ' CloseProject 0 only logs a reopen for each project. The Closed flag itself is written in
        ' the save loop below.
        If iCloseProject2 = 1 Then

            'We can only close the order if the closed date is actually equal to or 
            ' greater than the date of the order due to accrued vouchers.  We don't want to close 
            ' the order and post accruals until the closed date is equal to the last day of the month


            For Each drItem In dt.Rows

                Dim lProjectKey As Long = OverrideBlank(drItem("ProjectKey"), 0, "")
                Dim ProjectNumber As String = OverrideNull(drItem("ProjectNumber"), "")
                If iCloseOpenOrders = 1 Then


                    sSQL = "Select DISTINCT(PurchaseOrderKey) from tPurchaseOrderDetail (nolock) Where ProjectKey = " & lProjectKey & " and (InvoiceLineKey is null or InvoiceLineKey > 0) and Closed = 0 "

                    Dim dt2 As DataTable = d.ExecuteDataTable(CommandType.Text, sSQL)


                    For Each dr In dt2.Rows
                        d.RemoveParameters(False)
                        d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, dr("PurchaseOrderKey"))
                        d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                        d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
                        d.ExecNonQuery("sptPurchaseOrderClose")
                    Next


                End If


                If lProjectKey > 0 And iMarkBilledOpenTransactions = 1 Then
                    If IsDate(parms("BilledDate")) Then

                        d.RemoveParameters(False)

                        d.AddParameter("@ProjectKey", SqlDbType.Int, 16, lProjectKey)
                        d.AddParameter("@BilledDate", SqlDbType.SmallDateTime, 16, parms("BilledDate"))

                        d.ExecNonQuery("sptProjectUpdateMarkAllTransactionsBilled")

                        Dim ProjectUpdateResponse As ASObject

                        ' A negative mark-billed result records the project under
                        ' projectStatusNotUpdated and in hshClosedProjects. The save loop below
                        ' skips every key in hshClosedProjects, so that project is not saved.
                        If d.ReturnValue < 0 Then

                            ProjectUpdateResponse = New ASObject()

                            ProjectUpdateResponse.Add("ProjectKey", lProjectKey)

                            ProjectUpdateResponse.Add("ReturnValue", d.ReturnValue)

                            hshUpdateStatusFailed.Add(drItem("ProjectKey"), ProjectUpdateResponse)

                            hshClosedProjects.Add(lProjectKey.ToString, lProjectKey)

                        End If

                    Else

                        ' A missing BilledDate ends the whole call at once. Orders already closed
                        ' for projects processed earlier in this loop stay closed, and nothing is
                        ' saved.
                        appendError("Cannot mark transactions as billed with no mark billed date")
                        Return response

                    End If

                End If

                Dim strLog As String = ""
                strLog = "Project was closed by " & s.UserName


                ' The Project Closed event is logged for every project in this branch, including
                ' those whose mark-billed step failed.
                f.LogEvent(companyKey, userKey, "Project", lProjectKey, "Project Closed", lProjectKey, strLog, ProjectNumber)

            Next

        ElseIf iCloseProject = 1 And iCloseProject2 = 0 Then

            For Each drItem In dt.Rows

                Dim lProjectKey As Long = OverrideBlank(drItem("ProjectKey"), 0, "")
                Dim ProjectNumber As String = OverrideNull(drItem("ProjectNumber"), "")
                Dim CompleteLog As String = "Project was reopened by " & s.UserName


                f.LogEvent(companyKey, userKey, "Project", lProjectKey, "Project Reopened", lProjectKey, CompleteLog, ProjectNumber)

            Next
        End If

        For Each drItem In dt.Rows

            Dim lProjectKey As Long
            Dim sProjectNumber As String
            lProjectKey = OverrideBlank(drItem("ProjectKey"), 0, "")
            sProjectNumber = OverrideNull(drItem("ProjectNumber"), "")

            If Not hshClosedProjects.Contains(lProjectKey.ToString) Then
                d.RemoveParameters(False)

                Dim OldStatus As String = drItem("ProjectStatus")
                Dim OldStatusKey As Integer = drItem("ProjectStatusKey")
                d.AddParameter("ProjectKey", lProjectKey)

                ' Each field is taken from the request only when its Update flag is true.
                ' Otherwise the project's stored value is sent again, so the procedure always
                ' receives a full set of values.
                If CBool(parms("UpdateProjectStatusKey")) Then
                    d.AddParameter("@ProjectStatusKey", parms("ProjectStatusKey"))
                Else
                    d.AddParameter("@ProjectStatusKey", drItem("ProjectStatusKey"))
                End If

                If CBool(parms("UpdateProjectBillingStatusKey")) Then
                    d.AddParameter("@ProjectBillingStatusKey", parms("ProjectBillingStatusKey"))
                Else
                    d.AddParameter("@ProjectBillingStatusKey", drItem("ProjectBillingStatusKey"))
                End If


                If CBool(parms("UpdateProjectTypeKey")) Then
                    d.AddParameter("@ProjectTypeKey", parms("ProjectTypeKey"))
                Else
                    d.AddParameter("@ProjectTypeKey", drItem("ProjectTypeKey"))
                End If


                If CBool(parms("UpdateStatusNote")) Then
                    d.AddParameter("@StatusNotes", parms("StatusNotes"))
                    'Retain value for email notification below (bug 30153).
                    drItem("StatusNotes") = parms("StatusNotes")
                Else
                    d.AddParameter("@StatusNotes", drItem("StatusNotes"))
                End If

                If CBool(parms("UpdateNextSteps")) Then
                    d.AddParameter("@DetailedNotes", parms("DetailedNotes"))
                Else
                    d.AddParameter("@DetailedNotes", drItem("DetailedNotes"))
                End If

                If CBool(parms("UpdateClientNotes")) Then
                    d.AddParameter("@ClientNotes", parms("ClientNotes"))
                Else
                    d.AddParameter("@ClientNotes", drItem("ClientNotes"))
                End If

                If CBool(parms("UpdateAccountManager")) Then
                    d.AddParameter("@AccountManager", parms("AccountManager"))
                Else
                    d.AddParameter("@AccountManager", drItem("AccountManager"))
                End If

                If CBool(parms("UpdateBillingManager")) Then
                    d.AddParameter("@BillingManagerKey", parms("BillingManagerKey"))
                Else
                    d.AddParameter("@BillingManagerKey", drItem("BillingManagerKey"))
                End If

                If CBool(parms("UpdateKeyPeople1")) Then
                    d.AddParameter("@KeyPeople1", parms("KeyPeople1"))
                Else
                    d.AddParameter("@KeyPeople1", drItem("KeyPeople1"))
                End If

                If CBool(parms("UpdateKeyPeople2")) Then
                    d.AddParameter("@KeyPeople2", parms("KeyPeople2"))
                Else
                    d.AddParameter("@KeyPeople2", drItem("KeyPeople2"))
                End If

                If CBool(parms("UpdateKeyPeople3")) Then
                    d.AddParameter("@KeyPeople3", parms("KeyPeople3"))
                Else
                    d.AddParameter("@KeyPeople3", drItem("KeyPeople3"))
                End If

                If CBool(parms("UpdateKeyPeople4")) Then
                    d.AddParameter("@KeyPeople4", parms("KeyPeople4"))
                Else
                    d.AddParameter("@KeyPeople4", drItem("KeyPeople4"))
                End If

                If CBool(parms("UpdateKeyPeople5")) Then
                    d.AddParameter("@KeyPeople5", parms("KeyPeople5"))
                Else
                    d.AddParameter("@KeyPeople5", drItem("KeyPeople5"))
                End If

                If CBool(parms("UpdateKeyPeople6")) Then
                    d.AddParameter("@KeyPeople6", parms("KeyPeople6"))
                Else
                    d.AddParameter("@KeyPeople6", drItem("KeyPeople6"))
                End If

                If CBool(parms("UpdateProjectColor")) Then
                    d.AddParameter("@ProjectColor", parms("ProjectColor"))
                Else
                    d.AddParameter("@ProjectColor", drItem("ProjectColor"))
                End If

                ' When the close flag is being updated, @Closed takes CloseProject rather than
                ' UpdateCloseProject.
                If CBool(parms("UpdateCloseProject")) Then
                    d.AddParameter("@Closed", iCloseProject2)
                Else
                    d.AddParameter("@Closed", drItem("Closed"))
                End If

                ' @UpdateProjectStatus is added only when the status is being updated; otherwise
                ' it is left out of the call.
                If CBool(parms("UpdateProjectStatusKey")) Then
                    d.AddParameter("@UpdateProjectStatus", 1)
                End If

                d.AddParameter("@EditLocked", lprojEditLocked)

                d.ExecNonQuery("sptProjectUpdateStatus2")

                ' A negative return records the project and its code in projectStatusNotUpdated.
                ' On success, a changed status reloads the project and notifies users with the old
                ' status name and key.
                If d.ReturnValue < 0 Then

                    ' Failure to save - add project to the list of projects not saved
                    Dim ProjectUpdateResponse As ASObject = New ASObject()
                    ProjectUpdateResponse.Add("ProjectKey", lProjectKey)
                    ProjectUpdateResponse.Add("ReturnValue", d.ReturnValue)
                    hshUpdateStatusFailed.Add(lProjectKey, ProjectUpdateResponse)

                Else

                    ' Send notifications if status has changed
                    If CBool(parms("UpdateProjectStatusKey")) Then

                        If Not OldStatusKey = parms("ProjectStatusKey") Then

                            Dim drProj As DataRow

                            drProj = f.GetProjectRow(lProjectKey)
                            NotifyUsers(drProj, OldStatus, OldStatusKey, lProjectKey)

                        End If
                    End If
                End If

            End If

        Next

        ' Custom fields from cfData are saved for every key in Keys, including projects whose save
        ' failed or was skipped.
        Dim aKeys() As String = Keys.Split(",")

        If aKeys.Length > 0 Then
            ' Save custom fields
            cf.saveDataMultiple(d, parms("cfData"), aKeys, "tProject", "ProjectKey")
            cf.saveDataCompleteMultiple("tProject", "ProjectKey")
        End If

        response.Add("projectStatusNotUpdated", hshUpdateStatusFailed)

        setEndTime()
        Return response

    End Function


    ''' <summary>
    ''' Marks the given assignments complete. Each record with a positive numeric TaskUserKeyPK goes
    ''' to UpdateAssignment, which sets its actual dates according to setCompletedDateTo and
    ''' actualDate. Rejected assignments are reported together afterwards, and every project whose
    ''' dates moved is rescheduled once.
    ''' </summary>
    Public Function updateSelected(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        s.Load("user", userKey)

        Dim records As Array = parms("request")
        miSetCompleteTo = parms("setCompletedDateTo")
        msActualComplete = parms("actualDate")

        Dim i As Integer
        Dim Upper As Integer = records.GetUpperBound(0)
        For i = 0 To Upper
            ' loop through each one and update it
            If IsNumeric(records(i)("TaskUserKeyPK")) Then
                If records(i)("TaskUserKeyPK") > 0 Then UpdateAssignment(records(i)("TaskUserKeyPK"))
            End If
        Next

        If msWarningMsg.Length > 0 Then
            appendError("These assignment(s) cannot have actual complete date before actual start date<br>" + msWarningMsg)
        End If

        RescheduleProjects()
        setEndTime()
        Return response
    End Function


    ''' <summary>
    ''' Gives every selected task the name in updatedTaskName. sptTaskAssignmentTaskNameUpdate is
    ''' called only for records whose TaskName differs, and a blank new name is applied like any
    ''' other.
    ''' </summary>
    Public Function updateSelectedTaskNames(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim records As Array = parms("request")
        Dim sTaskName As String = OverrideBlank(parms("updatedTaskName"), "")

        Dim i As Integer
        Dim Upper As Integer = records.GetUpperBound(0)
        For i = 0 To Upper
            ' loop through each one and update it
            If records(i)("TaskKey") > 0 Then

                If Not OverrideBlank(records(i)("TaskName"), "") = sTaskName Then
                    d.RemoveParameters(False)
                    d.AddParameter("@TaskKey", records(i)("TaskKey"))
                    d.AddParameter("@TaskName", sTaskName)
                    d.ExecNonQuery("sptTaskAssignmentTaskNameUpdate")
                End If
            End If
        Next

        setEndTime()
        Return response
    End Function



    ''' <summary>
    ''' Completes one assignment row. If the row already has ActComplete, it is saved with
    ''' UpdateActuals 0 and only the review fields change. Otherwise a completion date is chosen by
    ''' miSetCompleteTo, the start date is checked or filled in, and the row is saved with
    ''' UpdateActuals 1.
    ''' </summary>
    Private Sub UpdateAssignment(ByVal TaskUserKey As Long)
        d.RemoveParameters(False)
        d.AddParameter("@TaskUserKey", TaskUserKey)
        Dim dr As DataRow
        dr = d.ExecuteDataRow("sptTaskAssignmentGet")
        If d.Populated Then
            Dim lProjectKey As Int64 = OverrideNull(dr("projectKey"), 0)
            Dim lTaskKey As Int64 = OverrideNull(dr("TaskKey"), 0)
            Dim sTaskName As String = OverrideNull(dr("TaskName"))
            Dim sTaskID As String = OverrideNull(dr("TaskID"))
            Dim sActStart As String = OverrideNull(dr("ActStart"), "")
            Dim sActComplete = OverrideNull(dr("ActComplete"), "")
            Dim sPlanStart As String = OverrideNull(dr("PlanStart"), "")
            Dim sPlanComplete As String = OverrideNull(dr("PlanComplete"), "")
            Dim iReviewedByTraffic As Integer = OverrideNull(dr("ReviewedByTraffic"), 0)
            Dim sReviewedByDate As String = OverrideNull(dr("ReviewedByDate"), "")

            Dim bPercCompHit As Boolean
            Dim bDateChanged As Boolean
            Dim lDate As Date
            Dim dteComplete As Date

            'Get UTC time at the moment..
            If iReviewedByTraffic = 0 Or Len(sReviewedByDate) = 0 Then
                ' The review stamp is renewed only when the row was not yet reviewed or has no
                ' review date, so an earlier review date is kept.
                sReviewedByDate = f.ToUTCTime(Now, s.TimeZoneIndex)
            End If

            If sActComplete.Length > 0 Then
                bPercCompHit = True
            Else
                Select Case miSetCompleteTo
                    Case 0
                        sActComplete = Now.ToShortDateString
                    Case 1
                        sActComplete = sPlanComplete
                    Case 2
                        sActComplete = msActualComplete
                End Select
                dteComplete = CDate(sActComplete)

                ' An existing ActStart later than the chosen completion date is not moved. The
                ' assignment is added to the warning list, and because neither flag is set,
                ' nothing is saved for it.
                If sActStart.Length > 0 Then
                    lDate = CDate(sActStart)
                    If lDate <= dteComplete Then
                        bDateChanged = True
                    Else
                        AddWarning(dr)
                    End If
                Else
                    ' With no actual start, the planned start is used, and if it falls after the
                    ' completion date the start is set equal to it. For example, with PlanStart
                    ' 3/10 and completion today on 3/8, both ActStart and ActComplete become 3/8.
                    sActStart = sPlanStart
                    lDate = CDate(sPlanStart)
                    If lDate <= dteComplete Then
                        bDateChanged = True
                    Else
                        sActStart = sActComplete
                        bDateChanged = True
                    End If
                End If
            End If


            If bDateChanged Then

                ' The project is queued for rescheduling only when the actual dates differ from
                ' the planned ones as text. For example, miSetCompleteTo 1 with no ActStart copies
                ' PlanStart and PlanComplete exactly and queues nothing.
                If sActStart <> sPlanStart Or sActComplete <> sPlanComplete Then
                    If Not mhProjects.ContainsKey(lProjectKey) Then
                        mhProjects.Add(lProjectKey, lProjectKey)
                    End If
                End If
            End If

            If bDateChanged Or bPercCompHit Then
                msStatus = "(Updated)"

                d.RemoveParameters(False)
                d.AddParameter("@TaskUserKey", TaskUserKey)
                If bPercCompHit Then
                    d.AddParameter("@UpdateActuals", 0)
                Else
                    d.AddParameter("@UpdateActuals", 1)
                End If

                d.AddParameter("@ActStart", sActStart)
                d.AddParameter("@ActComplete", sActComplete)
                d.AddParameter("@ReviewedByDate", sReviewedByDate)
                d.AddParameter("@ReviewedByKey", userKey)
                d.ExecNonQuery("sptTaskAssignmentUpdateReviewedByTraffic")

                ' Every saved row logs "Task ID-Name was marked completed", including rows that
                ' were already complete before.
                f.LogEvent(companyKey, userKey, "Project", lProjectKey, "Task Completed", lProjectKey, "Task " & sTaskID & "-" & sTaskName & " was marked completed", OverrideNull(dr("ProjectNumber")))
            End If

        End If
    End Sub

    ''' <summary>
    ''' Reschedules each queued project once, using the loaded session and False as the third
    ''' argument. The queue is not cleared here.
    ''' </summary>
    Private Sub RescheduleProjects()
        If mhProjects.Count = 0 Then Return
        Dim value As Long
        Dim iterator As IDictionaryEnumerator = mhProjects.GetEnumerator()
        While iterator.MoveNext()
            value = iterator.Key
            f.RescheduleProject(value, s, False)
        End While
    End Sub


    ''' <summary>
    ''' Appends "Project: X ,Task: Y, Assignment: Z&lt;br&gt;" to msWarningMsg, leaving blanks for
    ''' missing values.
    ''' </summary>
    Private Sub AddWarning(ByVal row As DataRow)
        Dim sMsg As String
        sMsg = "Project: " & OverrideNull(row("ProjectNumber"), "")
        sMsg &= " ,Task: " & OverrideNull(row("TaskID"), "")
        sMsg &= ", Assignment: " & OverrideNull(row("Title"), "") & "<br>"
        msWarningMsg &= sMsg
    End Sub

    ''' <summary>
    ''' Saves one edited task with sptTaskUpdate2, then applies its inserted, updated and deleted
    ''' assignments and rolls percent complete up or down. It logs percent changes, reschedules the
    ''' project, and sends completion notices when the task reaches 100. Finally it returns the
    ''' project's refreshed schedule as "tasks". Constraint errors skip all of this and only the
    ''' messages are returned.
    ''' </summary>
    Public Function updateTask(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim co As ASObject = parms("task")
        Dim lTaskKey As Long = co("TaskKey")

        Dim assignments As ASObject = parms("assignments")
        Dim lProjectKey As Long = co("ProjectKey")
        Dim sPlanStart As String
        Dim sPlanComplete As String

        'bugid:11840
        Dim bUpdateSchedule As Boolean = OverrideBlank(co("UpdateSchedule"), False, "")
        Dim bUpdateActuals As Boolean = OverrideBlank(co("UpdateActuals"), False, "")

        Dim hasError As Boolean = False
        Dim f As New Functions
        s.Load("user", userKey)

        ' Constraint 7, which getTrafficCalendarTasks names Duration Of Project, is refused for a
        ' task under a summary task, for a summary task (TaskType 1) and when ValidTaskConstraint
        ' fails. Every message found is collected, and nothing is saved.
        If OverrideBlank(co("TaskConstraint"), 0, "") = 7 Then
            If OverrideBlank(co("SummaryTaskKey"), 0, "") > 0 Then
                appendError("This task can not have constraint Duration Of Project because it has a summary task.")
                hasError = True
            End If

            If OverrideBlank(co("TaskType"), 2, "") = 1 Then
                appendError("This task can not have constraint Duration Of Project because it is a summary task.")
                hasError = True
            End If

            If Not f.ValidTaskConstraint(lTaskKey) Then
                appendError("Task with constraint Duration of Project can not have a predecessor or be a predecessor.")
                hasError = True
            End If

        End If

        'Task rollups occur at the database level when actuals are entered.  However, we need to 
        'Log the previous percent complete for notifications.
        Dim drTask As DataRow = f.GetTaskRow(lTaskKey)

        Dim sProject As String = f.GetProjectNumber(lProjectKey)
        sPlanStart = OverrideBlank(co("PlanStart"), "")
        sPlanComplete = OverrideBlank(co("PlanComplete"), "")

        ' Plan dates are normalised with ShortDate only when present; a blank date stays blank.
        If sPlanStart.Length > 0 Then
            sPlanStart = ShortDate(sPlanStart)
        End If
        If sPlanComplete.Length > 0 Then
            sPlanComplete = ShortDate(sPlanComplete)
        End If


        If Not hasError Then

            d.RemoveParameters(False)
            d.AddParameter("@TaskKey", lTaskKey)
            d.AddParameter("@TaskName", co("TaskName"))
            d.AddParameter("@PlanStart", sPlanStart)
            d.AddParameter("@PlanComplete", sPlanComplete)
            d.AddParameter("@PlanDuration", OverrideBlank(co("PlanDuration"), 0, ""))
            d.AddParameter("@TaskConstraint", OverrideBlank(co("TaskConstraint"), 0, ""))
            d.AddParameter("@ConstraintDate", DBValue(OverrideBlank(co("ConstraintDate"))))
            d.AddParameter("@Priority", OverrideBlank(co("Priority"), 2, ""))
            d.AddParameter("@PercCompSeparate", OverrideBlank(co("PercCompSeparate"), 0, ""))
            d.AddParameter("@ActStart", DBValue(OverrideBlank(co("ActStart"))))
            d.AddParameter("@ActComplete", DBValue(OverrideBlank(co("ActComplete"))))
            d.AddParameter("@PercComp", OverrideBlank(co("PercComp"), 0, ""))
            d.AddParameter("@Comments", DBValue(OverrideBlank(co("Comments"))))
            d.AddParameter("@Description", DBValue(OverrideBlank(co("Description"))))

            d.ExecNonQuery("sptTaskUpdate2")

            If Not assignments Is Nothing Then

                Dim insertedItems As Array = assignments("insertedItems")
                Dim updatedItems As Array = assignments("updatedItems")
                Dim deletedItems As Array = assignments("deletedItems")
                Dim i As Long

                ' Inserted and updated items both go through UpdateAssignment, which tells them
                ' apart by a TaskUserKey below 1. Deletions run after both.
                For i = 0 To insertedItems.Length - 1
                    UpdateAssignment(co, insertedItems(i))
                Next

                For i = 0 To updatedItems.Length - 1
                    UpdateAssignment(co, updatedItems(i))
                Next

                For i = 0 To deletedItems.Length - 1
                    deleteAssignment(deletedItems(i))
                Next

                ' With PercCompSeparate 1 and assigned names present, percent complete rolls up
                ' from the assignments to the task. Otherwise it rolls down from the task to them.
                If co("PercCompSeparate") = 1 And Not co("AssignedNames") Is Nothing Then


                    d.RemoveParameters(False)
                    d.AddParameter("@TaskKey", lTaskKey)
                    d.ExecNonQuery("sptTaskUserRollup")
                Else

                    d.RemoveParameters(False)
                    d.AddParameter("@TaskKey", lTaskKey)
                    d.ExecNonQuery("sptTaskUserRolldown")

                End If

            End If

            'Event Logging
            If OverrideBlank(drTask("PercComp"), 0, "") <> OverrideBlank(co("PercComp"), 0, "") Then
                ' The comparison uses the task row read before the save. For example, 40 to 100
                ' logs Task Completed, and 40 to 60 logs a percent update showing both values.
                If OverrideBlank(co("PercComp"), 0, "") = 100 Then
                    f.LogEvent(companyKey, userKey, "Project", lProjectKey, "Task Completed", lProjectKey, ("Task " & co("TaskID") & "-" & co("TaskName") & " was marked completed"), sProject)
                Else
                    f.LogEvent(companyKey, userKey, "Project", lProjectKey, "Task Percent Updated", lProjectKey, ("Task " & co("TaskID") & "-" & co("TaskName") & " percent complete was updated to " & OverrideBlank(co("PercComp"), 0, "") & " from " & OverrideBlank(drTask("PercComp"), 0, "")), sProject)
                End If
            End If


            ' The project is rescheduled after every save, whether or not its dates changed.
            f.RescheduleProject(lProjectKey, s)

            d.RemoveParameters(False)
            d.AddParameter("ProjectKey", lProjectKey)

            ' Completion notices go out only when PercComp changes to 100 from an OrigPercComp
            ' below 100. The ready-to-begin notice is sent only when the session setting
            ' SendAssignmentEmail is on; the completed notice is always sent.
            If OverrideBlank(co("PercComp"), 0, "") = 100 And OverrideBlank(co("OrigPercComp"), 0, "") < 100 Then

                If s.Session("SendAssignmentEmail", False) Then
                    Dim sched As New ScheduleMgr
                    f.SendAssignmentNotificationComplete(lProjectKey, lTaskKey, "Task ready to begin work on", "This task is ready to begin work on.", s.UserKey, OverrideBlank(s.UserEmail, ""), s.Culture, s.CompanyKey, sched)
                End If
                f.SendAssignmentNotificationService(lProjectKey, lTaskKey, "Task completed", "This task has been completed.", s.UserKey, OverrideBlank(s.UserEmail, ""), s.Culture, s.CompanyKey, True)


                Dim TasksDR As DataRow
                TasksDR = d.ExecuteDataRow(CommandType.Text, "Select * from tTask (nolock) Where TaskKey = " & lTaskKey)

                ' Once the task is complete, a TCProjectStatusKey on it moves the project to that
                ' status.
                If TasksDR("PercComp") = 100 And OverrideBlank(TasksDR("TCProjectStatusKey"), 0, "") > 0 Then

                    d.RemoveParameters(False)
                    d.AddParameter("@ProjectKey", OverrideBlank(lProjectKey, 0, ""))
                    d.AddParameter("@ProjectStatusKey", OverrideBlank(TasksDR("TCProjectStatusKey"), 0, ""))
                    d.ExecNonQuery("sptProjectUpdateStatus")

                End If
            End If

            ' Returns the project's refreshed schedule as "tasks" so that the client can redraw
            ' every task the reschedule moved.
            d.RemoveParameters(False)
            d.AddParameter("@ProjectKey", lProjectKey)
            MyBase.addTable(d.ExecuteDataTable("sptTaskGetScheduleUpdateList"), "tasks")
        End If

        Return setResponse()

    End Function

    Private Sub UpdateAssignment(ByVal task As ASObject, ByVal item As ASObject)
        d.RemoveParameters(False)
        d.AddParameter("@TaskUserKey", SqlDbType.Int, 16, (OverrideBlank(item("TaskUserKey"), 0, "")))
        d.AddParameter("@TaskKey", SqlDbType.Int, 16, task("TaskKey"))
        d.AddParameter("@UserKey", SqlDbType.Int, 16, DBValue(item("UserKey")))
        d.AddParameter("@ServiceKey", SqlDbType.Int, 16, DBValue(item("ServiceKey")))
        d.AddParameterDec("@Hours", OverrideNull(item("Hours"), 0.0, 3))
        d.AddParameter("@PercComp", SqlDbType.Int, 16, (OverrideBlank(item("PercComp"), 0, "")))
        d.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, DBValue(item("ActStart")))
        d.AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, DBValue(item("ActComplete")))
        d.AddParameter("@ReviewedByTraffic", SqlDbType.SmallInt, 16, (OverrideBlank(item("ReviewedByTraffic"), 0, "")))
        d.AddParameter("@LoggedUserKey", SqlDbType.Int, 16, userKey)
        d.ExecNonQuery("sptTaskUserUpdate")

        Dim iTaskKeys(0) As Long
        iTaskKeys(0) = OverrideBlank(task("TaskKey"), 0, "")

        'Only After ExecNonQuery
        If OverrideBlank(item("TaskUserKey"), 0, "") < 1 Then
            ' Only after the insert, a new row for a real user at less than 100 percent triggers
            ' an assignment notice. The notice is limited to this task through the single-entry
            ' iTaskKeys.
            If OverrideBlank(item("UserKey"), 0, "") > 0 And OverrideBlank(item("PercComp"), 0, "") < 100 Then
                f.SendAssignmentNotification(task("ProjectKey"), item("UserKey"), "You have been given the following assignments", "You have been given the following assignments.", userKey, s.UserEmail, s.Culture, companyKey, iTaskKeys, False, True, False)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Deletes the tTaskUser row by its key; a blank TaskUserKey becomes 0.
    ''' </summary>
    Private Sub deleteAssignment(ByVal item As ASObject)

        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, "Delete tTaskUser Where TaskUserKey = " & OverrideBlank(item("TaskUserKey"), 0, ""), True)

    End Sub

    ''' <summary>
    ''' Saves one project's status, billing status, dates, notes, account manager and color with
    ''' sptProjectUpdateStatus3. Each changed field is compared with the stored row and logged.
    ''' Users are notified when the status changed, and the project is rescheduled when a date
    ''' changed. Any exception becomes an error message in the response.
    ''' </summary>
    Public Function updateProject(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Try

            Dim record As ASObject = parms("project")
            Dim lProjectKey As Long = OverrideBlank(record("ProjectKey"), 0, "")
            Dim sProjectNumber As String = OverrideBlank(record("ProjectNumber"))
            Dim iUpdateProjectStatus As Integer = 0
            Dim bUpdateReschedule As Boolean = False
            Dim lAccountManager As Long
            Dim lProjectBillingStatusKey As Long
            Dim lProjectStatusKey As Long
            Dim oldNextSteps As String
            Dim oldStatusNotes As String

            s.Load("user", userKey)

            ' A missing or zero ProjectStatusKey stops the call before the project is read.
            If OverrideBlank(record("ProjectStatusKey"), 0, "") = 0 Then
                appendError("A Project Status code is required")
                Return setResponse()

            End If

            Dim drProject As DataRow = f.GetProjectRow(lProjectKey)

            ' The status counts as changed when the stored key differs. This sets
            ' @UpdateProjectStatus and later calls ProjectSetup.notifyUsers with the old key.
            If drProject("ProjectStatusKey") <> record("ProjectStatusKey") Then
                iUpdateProjectStatus = 1
            End If

            'These values are the current values and are logged for change events---
            lAccountManager = OverrideNull(drProject("AccountManager"), 0)
            lProjectBillingStatusKey = OverrideNull(drProject("ProjectBillingStatusKey"), 0)
            lProjectStatusKey = OverrideNull(drProject("ProjectStatusKey"), 0)

            oldNextSteps = OverrideBlank(drProject("DetailedNotes"))
            oldStatusNotes = OverrideBlank(drProject("StatusNotes"))

            Dim sDescription As String = ""
            Dim bNeedsProjectChangeLog As Boolean = False
            ' If the stored and new start dates are both present but differ, the new date is
            ' logged. A stored date with a blank new one logs that it was cleared, and a null
            ' stored date with a new one logs the new date. Both empty logs nothing, and the
            ' complete date follows the same rules below.
            If Not IsDBNull(drProject("StartDate")) Then
                If OverrideBlank(record("ProjectStartDate")).Length > 0 Then
                    If Not Date.Equals(CDate(OverrideBlank(drProject("StartDate"))), CDate(OverrideBlank(record("ProjectStartDate")))) Then
                        bNeedsProjectChangeLog = True
                        sDescription = "Start Date was changed to " & FormatDate(OverrideBlank(record("ProjectStartDate")), s.Culture)
                    End If
                Else
                    bNeedsProjectChangeLog = True
                    sDescription = "Start Date was set to nothing on this project "
                End If
            Else
                If OverrideBlank(record("ProjectStartDate")).Length > 0 Then
                    bNeedsProjectChangeLog = True
                    sDescription = "Start Date was changed to " & FormatDate(OverrideBlank(record("ProjectStartDate")), s.Culture)
                End If
            End If

            Dim bCompleteNeedsProjectChangeLog As Boolean = False
            Dim Cdescription As String = ""

            If Not IsDBNull(drProject("CompleteDate")) Then
                If OverrideBlank(record("ProjectCompleteDate")).Length > 0 Then
                    'only create event log if not equal.
                    '10420-if client sets to blank, then end date is ok since current end date is null
                    If Not Date.Equals(CDate(OverrideBlank(drProject("CompleteDate"))), CDate(OverrideBlank(record("ProjectCompleteDate")))) Then
                        bCompleteNeedsProjectChangeLog = True
                        Cdescription = "Complete Date was changed to " & FormatDate(OverrideBlank(record("ProjectCompleteDate")), s.Culture)
                    End If
                Else
                    bCompleteNeedsProjectChangeLog = True
                    Cdescription = "Complete Date was set to nothing on this project "
                End If
            Else
                If OverrideBlank(record("ProjectCompleteDate")).Length > 0 Then
                    bCompleteNeedsProjectChangeLog = True
                    Cdescription = "Complete Date was changed to " & FormatDate(OverrideBlank(record("ProjectCompleteDate")), s.Culture)
                End If
            End If

            ' was either the start date or the end date changed?
            If OverrideBlank(drProject("StartDate")) <> OverrideBlank(record("ProjectStartDate")) Or OverrideBlank(drProject("CompleteDate")) <> OverrideBlank(record("ProjectCompleteDate")) Then
                ' Whether to reschedule is decided by comparing the stored and new date values as
                ' text, not as dates.
                bUpdateReschedule = True
            End If

            If lProjectKey > 0 Then


                ' The project type is sent again from the stored row, so this method never changes
                ' it.
                Dim iProjectTypeKey As Long = OverrideBlank(drProject("ProjectTypeKey"), 0, "")

                d.RemoveParameters(False)
                d.AddParameter("@ProjectKey", lProjectKey)
                d.AddParameter("@ProjectStatusKey", DBValue(record("ProjectStatusKey")))
                d.AddParameter("@ProjectBillingStatusKey", DBValue(record("ProjectBillingStatusKey")))
                d.AddParameter("@StartDate", DBValue(record("ProjectStartDate")))
                d.AddParameter("@CompleteDate", DBValue(record("ProjectCompleteDate")))
                d.AddParameter("@ProjectTypeKey", DBValue(iProjectTypeKey, 0))

                d.AddParameter("@StatusNotes", DBValue(record("StatusNotes")))
                d.AddParameter("@DetailedNotes", DBValue(record("DetailedNotes")))
                d.AddParameter("@ClientNotes", DBValue(record("ClientNotes")))
                d.AddParameter("@AccountManager", DBValue(record("AccountManager")))
                d.AddParameter("@ProjectColor", DBValue(record("ProjectColor")))

                d.AddParameter("@UpdateProjectStatus", iUpdateProjectStatus)
                d.AddParameter("@EditLocked", 1) 'disable edit lock
                d.ExecNonQuery("sptProjectUpdateStatus3")

                If iUpdateProjectStatus = 1 Then
                    'bugid:11627

                    Dim project As New ProjectSetup
                    project.userKey = s.UserKey
                    project.companyKey = s.CompanyKey
                    project.notifyUsers(lProjectKey, drProject("ProjectStatusKey"), s.UserName, s.UserEmail)

                End If

                ' Each changed field gets its own log event, comparing the request with values
                ' read before the save. For example, an AccountManager of 0 logs a removal, and a
                ' positive key logs the new user's name.
                If Not lAccountManager = OverrideBlank(record("AccountManager"), 0, "") Then
                    'log-event-data
                    Dim sLogAM As String = ""

                    If OverrideBlank(record("AccountManager"), 0, "") > 0 Then
                        sLogAM = "Account Manager was changed to " & f.GetUserName(OverrideBlank(record("AccountManager"), 0, ""))
                    Else
                        sLogAM = "Account Manager was removed from the project"
                    End If

                    f.LogEvent(companyKey, userKey, "Project", lProjectKey, "Account Manager Changed", lProjectKey, sLogAM, sProjectNumber)
                End If

                If Not lProjectBillingStatusKey = OverrideBlank(record("ProjectBillingStatusKey"), 0, "") Then
                    Dim sBilling As String = ""

                    If OverrideBlank(record("ProjectBillingStatusKey"), 0, "") > 0 Then
                        sBilling = "Billing Status was changed to " & f.GetBillingStatusName(OverrideBlank(record("ProjectBillingStatusKey"), 0, ""))
                    Else
                        sBilling = "Billing Status was set to nothing on the project"
                    End If
                    f.LogEvent(companyKey, userKey, "Project", lProjectKey, "Project Billing Status Changed", lProjectKey, sBilling, sProjectNumber)
                End If

                If Not oldNextSteps = OverrideBlank(record("DetailedNotes")) Then
                    Dim sNextSteps As String = OverrideBlank(record("DetailedNotes"))

                    If sNextSteps.Length > 0 Then
                        sNextSteps = "Next Steps changed: " & sNextSteps
                    Else
                        sNextSteps = "All Comments were removed from next step "
                    End If
                    f.LogEvent(companyKey, userKey, "Project", lProjectKey, "Project Next Steps Updated", lProjectKey, sNextSteps, sProjectNumber)
                End If

                If Not oldStatusNotes = OverrideBlank(record("StatusNotes")) Then
                    Dim sStatusNotes As String = OverrideBlank(record("StatusNotes"))

                    If sStatusNotes.Length > 0 Then
                        sStatusNotes = "Status Notes changed: " & sStatusNotes
                    Else
                        sStatusNotes = "All Comments were removed from status notes "
                    End If
                    f.LogEvent(companyKey, userKey, "Project", lProjectKey, "Project Status Notes Updated", lProjectKey, sStatusNotes, sProjectNumber)
                End If

                If bNeedsProjectChangeLog Then

                    f.LogEvent(companyKey, userKey, "Project", lProjectKey, "Project Start Date Changed", lProjectKey, sDescription, sProjectNumber)

                End If

                If bCompleteNeedsProjectChangeLog Then
                    f.LogEvent(companyKey, userKey, "Project", lProjectKey, "Project Project Complete Date Changed", lProjectKey, Cdescription, sProjectNumber)
                End If
            End If

            ' Only a date change reschedules the project and returns the refreshed task list as
            ' "tasks".
            If bUpdateReschedule Then

                'Reschedule the entire project based upon such a change.
                f.RescheduleProject(lProjectKey, s)

                d.RemoveParameters(False)
                d.AddParameter("ProjectKey", lProjectKey)
                MyBase.addTable(d.ExecuteDataTable("sptTaskGetScheduleUpdateList"), "tasks")

            End If

        Catch ex As Exception
            ' Any exception raised in the update is turned into an error message, and setResponse
            ' still builds the reply.
            appendError(ex.Message)
        End Try

        Return setResponse()

    End Function


End Class
End Namespace
#End If
