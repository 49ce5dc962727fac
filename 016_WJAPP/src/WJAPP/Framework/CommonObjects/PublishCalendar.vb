' Serves a saved publish calendar and turns task rows into calendar entries. getData loads the
' stored calendar, whose Criteria column holds serialized criteria, and can add its security
' groups. getTasks reuses getData without security data, turns the criteria's TaskDates code into
' concrete TaskStartDate and TaskEndDate values through setTaskDateRange, and hands the criteria
' to Traffic.getTrafficCalendarTasks. createFlatTaskList turns grouped query rows into one flat
' list of client, project, summary-task and task nodes that also link through children lists, then
' fills missing parent dates with rollupDates. buildCalendarMeetings takes a list keyed by the
' same Entity values and asks a Calendar to build one entry per included node.
Imports System.Security.Cryptography
Imports System.Globalization

Imports System.Collections
Imports System.Web
Imports System.Web.UI


Imports GALTEVIO
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Converters

Imports com.TheSilentGroup.Fluorine

Imports WJAPP.Modules
Imports WJAPP.Modules.Common
Imports WJAPP.Modules.Admin
Imports WJAPP.Modules.InEBank
Imports WJAPP.Modules.Project

Namespace WJAPP.Framework.CommonObjects
''' <summary>
''' getData and getTasks both call initRequest first and return the early response when it fails,
''' before touching parms or db.
''' </summary>
Public Class PublishCalendar

    Inherits GALTEVIO.Framework.RemoteObjectHandler
    ''' <summary>
    ''' Deserializer for the stored Criteria text; a new instance is made each time getData finds a
    ''' row, so the field only holds the latest one.
    ''' </summary>
    Dim ser As GALTEVIO.Framework.Converters.WJsonSerializer

    Public Function getData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' The key comes from the request parameters, with 0 as the OverrideBlank fallback.
        Dim PublishCalendarKey As Long = OverrideBlank(parms("PublishCalendarKey"), 0, "")

        ' Parameters left from an earlier command on the shared db object are cleared before every
        ' query in this class, then the new ones are added.
        db.RemoveParameters(False)
        db.AddParameter("@PublishCalendarKey", PublishCalendarKey, 0, 0)
        Dim dr As DataRow = db.ExecuteDataRow("sptPublishCalendarGet")
        ' When no calendar row exists nothing is added to the response, and getTasks then finds no
        ' criteria and skips the task query.
        If dr IsNot Nothing Then
            Dim stData As ASObject = getASObjectFromDataRow(dr, False)

            ser = New WJsonSerializer

            ' The key and name are copied onto the deserialized criteria so callers receive one
            ' object describing the whole calendar.
            Dim criteria As ASObject = ser.DeserializeObject(OverrideBlank(stData("Criteria")))
            criteria("PublishCalendarKey") = PublishCalendarKey
            criteria("PublishCalendarName") = OverrideBlank(stData("PublishCalendarName"))
            response("criteria") = criteria

            ' Security groups are loaded unless the caller passes getSecurityData as false; a
            ' blank value counts as true.
            If OverrideBlank(parms("getSecurityData"), True, "") Then
                db.RemoveParameters(False)
                db.AddParameter("@PublishCalendarKey", PublishCalendarKey, 0, 0)
                addTable(db.ExecuteDataTable("sptPublishCalendarSecurityGetList"), "securityGroups", "")
            End If

        End If

        Return setResponse()
    End Function
    Public Function getTasks(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' The incoming request is wrapped and getSecurityData forced to false so the nested
        ' getData call skips the security list query.
        Dim criteriaRequest As New RemoteObjectRequest(request)
        criteriaRequest.addParam("getSecurityData", False)

        ' getData runs on this same instance, so it works against the same inherited db and
        ' response members; its criteria is read back from the returned object.
        Dim getDataResponse As com.TheSilentGroup.Fluorine.ASObject = getData(criteriaRequest)
        If getDataResponse IsNot Nothing Then
            Dim criteria As ASObject = getDataResponse("criteria")
            If criteria IsNot Nothing Then
                ' setTaskDateRange rewrites TaskStartDate and TaskEndDate inside this criteria
                ' object before it is echoed back and passed on.
                setTaskDateRange(criteria)
                response("criteria") = criteria

                ' The task query gets a fresh request built from the company and user keys plus
                ' the criteria.
                Dim tq_request As New RemoteObjectRequest(companyKey, userKey)
                tq_request.addParam("criteria", criteria)
                Dim tq As New Traffic
                Dim tq_response As com.TheSilentGroup.Fluorine.ASObject = tq.getTrafficCalendarTasks(tq_request)

                response("getTasksResponse") = tq_response
            End If
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Maps the TaskDates code to concrete start and end dates, with weeks running Sunday through
    ''' Saturday because DayOfWeek counts Sunday as 0. A code not listed here, such as 3, leaves
    ''' both locals at Date.MinValue, and that value is written back.
    ''' </summary>
    Private Sub setTaskDateRange(ByVal criteria As ASObject)
        ' A blank TaskDates value becomes 0, the all-dates case.
        Dim studyFromDay As Long = OverrideBlank(criteria("TaskDates"), 0, "")
        Dim startDate As Date
        Dim endDate As Date

        Select Case studyFromDay
            Case -1 'custom dates
                ' A missing custom start or end falls back to the same wide bounds as the
                ' all-dates case.
                If criteria("TaskStartDate") IsNot Nothing Then
                    startDate = criteria("TaskStartDate")
                Else 'ugly way to deal with sub-queries - joined query has funky results using dates
                    startDate = New DateTime(1900, 1, 1)
                End If
                ' The custom end is read from CustomEndDate but stored as TaskEndDate, while the
                ' custom start uses TaskStartDate for both.
                If criteria("CustomEndDate") IsNot Nothing Then
                    endDate = criteria("CustomEndDate")
                Else 'ugly way to deal with sub-queries - joined query has funky results using dates
                    endDate = New DateTime(2079, 1, 1)
                End If

            Case 0 'all dates
                startDate = New DateTime(1900, 1, 1)
                endDate = New DateTime(2079, 1, 1)

            Case 1 'today
                startDate = Today()
                endDate = Today()

            Case 2 'this week
                ' Example: on a Wednesday DayOfWeek is 3, so the start is three days back on
                ' Sunday and the end six days later on Saturday.
                startDate = Today.AddDays(-today.DayOfWeek)
                endDate = startDate.AddDays(6)

            Case 4 'this month
                startDate = New Date(Today.Year, Today.Month, 1)
                ' Adding a month to the first and stepping back one day gives the last day
                ' whatever the month length; on the 15th of a 30-day month this yields the 1st and
                ' the 30th.
                endDate = startDate.AddMonths(1).AddDays(-1)

            Case 19 'next week (sunday thru saturday)
                ' Same Sunday anchor as this week, shifted seven days forward.
                startDate = Today.AddDays(-today.DayOfWeek).AddDays(7)
                endDate = startDate.AddDays(6)

            Case 20 'next four weeks (sunday thru saturday)
                startDate = Today.AddDays(-today.DayOfWeek)
                ' Starts on this week's Sunday and ends on the fourth Saturday, 27 days later.
                endDate = startDate.AddDays((7 * 4) - 1)

            Case 21 'next month
                ' The first of the current month is built before AddMonths, so the day number is
                ' never clipped; from any day of a month the start is the 1st of the following
                ' month.
                startDate = New Date(Today.Year, Today.Month, 1).AddMonths(1)
                endDate = startDate.AddMonths(1).AddDays(-1)

            Case 10 'yesterday
                startDate = Today.AddDays(-1)
                endDate = startDate

            Case 11 'last week
                ' Same Sunday anchor as this week, shifted seven days back.
                startDate = Today.AddDays(-today.DayOfWeek).AddDays(-7)
                endDate = startDate.AddDays(6)

            Case 13 'last month
                ' Same as next month but one month back; the end is the day before the current
                ' month's first.
                startDate = New Date(Today.Year, Today.Month, 1).AddMonths(-1)
                endDate = startDate.AddMonths(1).AddDays(-1)

        End Select

        ' Both results go onto the shared criteria object, replacing any TaskStartDate it held in
        ' the custom case.
        criteria("TaskStartDate") = startDate
        criteria("TaskEndDate") = endDate

    End Sub
    ''' <summary>
    ''' Builds calendar entries from nodes whose Entity is Client, Project, STask or Task, skipping
    ''' clients and any kind excluded by the include flags. Color precedence is colorOverride first,
    ''' then SegmentColor when useTimelineSegmentColor is set, then ProjectColor; projects never use
    ''' segment color. With an override of #123456, every built entry gets that color whatever the
    ''' segment flag says. When useEndDates is set, the start field name given to createTask equals
    ''' the end field, so both come from the completion value.
    ''' </summary>
    Public Function buildCalendarMeetings(ByVal cal As Calendar, ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal taskList As Array, ByVal includeProjects As Boolean, ByVal includeSummaryTasks As Boolean, ByVal includeDetailTasks As Boolean, ByVal useEndDates As Boolean, ByVal showProjectNumber As Boolean, Optional ByVal timeZoneIndex As Long = -1, Optional ByVal colorOverride As String = "", Optional ByVal whiteText As Boolean = False, Optional ByVal folderKey As Long = -1, Optional ByVal useTimelineSegmentColor As Boolean = False, Optional ByVal showProjectName As Boolean = False) As Array
        'condensed projects - w/sumamry tasks, no parent tasks for individual tasking
        Dim ses As New DBSession
        ses.LoadUser(userKey, False)
        ' customerKey is 20 for sessions with the bribelia customization and 0 otherwise; in this
        ' method it is only passed on to createTask.
        Dim customerKey As Integer = IIf(ses.HasCustomization("bribelia"), 20, 0)
        ' -1 means use the time zone of the loaded user session.
        If timeZoneIndex = -1 Then
            timeZoneIndex = ses.TimeZoneIndex
        End If

        Dim calEvents As New ArrayList
        Dim calEntity As ASObject
        ' The general task-edit right is read once; per-project access is combined with it inside
        ' the loop.
        Dim hasEditRight As Boolean = hasRight("prjEditTasks", True)


        Dim projectAccess As New ASObject
        ' The connection stays open because a #TaskKeys temporary table lives only in the database
        ' session that created it, so the later commands on db run in that same session.
        db.AutoCloseConnection = False
        db.RemoveParameters(False)
        db.ExecNonQuery(CommandType.Text, "CREATE TABLE #TaskKeys (TaskKey int NULL)", True)
        ' Only Task entities are inserted; the key, 0 when blank, is concatenated into the SQL
        ' text, and a failure on one row is swallowed so the remaining keys are still inserted.
        For Each evt As ASObject In taskList
            Try
                If evt("Entity") = "Task" Then
                    db.RemoveParameters(False)
                    db.ExecNonQuery(CommandType.Text, "INSERT #TaskKeys (TaskKey) VALUES (" & OverrideBlank(evt("TaskKey"), 0, "").ToString() & ")", True)
                End If
            Catch ex As Exception

            End Try
        Next

        db.RemoveParameters(False)
        db.AddParameter("@UserKey", userKey, 0, 0)
        db.AddParameter("@CompanyKey", companyKey, 0, 0)
        ' One row per project with AllowAccess, stored in projectAccess keyed by the project key
        ' as text so projkey.ToString can find it.
        Dim projectAccessList As Array = getArrayFromDataTable(db.ExecuteDataTable("spTrafficCalendarProjectAccess"), False)
        For Each projRecord As ASObject In projectAccessList
            projectAccess(OverrideBlank(projRecord("ProjectKey"))) = DBBool(OverrideBlank(projRecord("AllowAccess"), 0, ""))
        Next

        Dim projkey As Long
        Dim hasProjectEdit As Boolean
        Dim MeetingColor As String
        For Each evt As ASObject In taskList
            calEntity = Nothing
            hasProjectEdit = False
            projkey = OverrideBlank(evt("ProjectKey"), 0, "")
            ' Edit is allowed only when the user has the edit right and the project is marked
            ' accessible; projects missing from the access list, and nodes without a project key,
            ' get no edit.
            If projkey > 0 Then hasProjectEdit = (hasEditRight And OverrideBlank(projectAccess(projkey.ToString), False, ""))
            Select Case OverrideBlank(evt("Entity"))
                ' Client nodes produce no entry, so calEntity stays Nothing and nothing is added.
                Case "Client"
                Case "Project"
                    If includeProjects Then
                        If colorOverride.Length = 0 Then
                            MeetingColor = OverrideBlank(evt("ProjectColor"))
                        Else
                            MeetingColor = colorOverride
                        End If
                        ' Projects use the PlanStart and PlanComplete fields, while task kinds use
                        ' CalendarEventStart and CalendarEventEnd, which createFlatTaskList fills
                        ' from either event or plan dates.
                        calEntity = cal.createTask(evt, startDate, endDate, timeZoneIndex, True, False, hasProjectEdit, IIf(useEndDates, "PlanComplete", "PlanStart"), "PlanComplete", "DisplayName", False, showProjectNumber, False, meetingColor, customerKey, whiteText, folderKey, False)
                    End If
                Case "STask"
                    If includeSummaryTasks Then
                        If useTimelineSegmentColor And colorOverride.Length = 0 Then
                            MeetingColor = OverrideBlank(evt("SegmentColor"))
                        Else
                            If colorOverride.Length = 0 Then
                                MeetingColor = OverrideBlank(evt("ProjectColor"))
                            Else
                                MeetingColor = colorOverride
                            End If
                        End If

                        calEntity = cal.createTask(evt, startDate, endDate, timeZoneIndex, True, True, hasProjectEdit, IIf(useEndDates, "CalendarEventEnd", "CalendarEventStart"), "CalendarEventEnd", "DisplayName", False, showProjectNumber, False, meetingColor, customerKey, whiteText, folderKey, showProjectName)
                    End If
                Case "Task"
                    If useTimelineSegmentColor And colorOverride.Length = 0 Then
                        MeetingColor = OverrideBlank(evt("SegmentColor"))
                    Else
                        If colorOverride.Length = 0 Then
                            MeetingColor = OverrideBlank(evt("ProjectColor"))
                        Else
                            MeetingColor = colorOverride
                        End If
                    End If
                    ' TaskType 1, or blank, marks a summary-style task that follows
                    ' includeSummaryTasks; any other type is a detail task, the only case passing
                    ' True as the eleventh createTask argument.
                    If OverrideBlank(evt("TaskType"), 1, "") = 1 Then
                        If includeSummaryTasks Then
                            calEntity = cal.createTask(evt, startDate, endDate, timeZoneIndex, True, True, hasProjectEdit, IIf(useEndDates, "CalendarEventEnd", "CalendarEventStart"), "CalendarEventEnd", "DisplayName", False, showProjectNumber, False, meetingColor, customerKey, whiteText, folderKey, showProjectName)
                        End If
                    Else
                        If includeDetailTasks Then
                            calEntity = cal.createTask(evt, startDate, endDate, timeZoneIndex, True, True, hasProjectEdit, IIf(useEndDates, "CalendarEventEnd", "CalendarEventStart"), "CalendarEventEnd", "DisplayName", True, showProjectNumber, False, meetingColor, customerKey, whiteText, folderKey, showProjectName)
                        End If
                    End If
            End Select

            If calEntity IsNot Nothing Then calEvents.Add(calEntity)
        Next

        Return calEvents.ToArray
    End Function

    ''' <summary>
    ''' Turns query rows into a flat, parent-before-child list: a client node (only when groupBy is
    ''' 0), a project node, a summary-task node, then the row itself as a detail task, at DataLevel
    ''' 0 to 3. Rows must arrive grouped by client, project and summary task, because a new node
    ''' starts whenever a key differs from the previous row's, so a project whose rows are split
    ''' apart appears twice. Parents collect direct children in a children list for rollupDates;
    ''' detail rows join no children list.
    ''' </summary>
    Public Function createFlatTaskList(ByVal rows As Array, Optional ByVal groupBy As Integer = 0) As Array
        ' Starting at -1 makes the first row always open a client node, even when its blank
        ' ClientKey reads as 0.
        Dim clientKey As Long = -1
        Dim projKey As Long = 0
        Dim taskKey As Long = 0
        Dim clientDetail As ASObject = Nothing
        Dim projDetail As ASObject = Nothing
        Dim taskDetail As ASObject = Nothing
        Dim taskList As New ArrayList
        ' Client nodes keyed by client key; only these roots reach rollupDates, and for any
        ' groupBy other than 0 it stays empty, so no dates roll up.
        Dim clientKeys As New ASObject

        For Each row As ASObject In rows
            Select Case groupBy
                Case 0
                    If OverrideBlank(row("ClientKey"), 0, "") <> clientKey Then
                        clientDetail = New ASObject
                        clientDetail("DisplayName") = OverrideBlank(row("CompanyName"), "No Client")
                        clientDetail("DisplayID") = OverrideBlank(row("CustomerID"))
                        clientDetail("Entity") = "Client"
                        clientDetail("EntityKey") = OverrideBlank(row("ClientKey"), 0, "")
                        clientDetail("TreeKey") = "C" & OverrideBlank(row("ClientKey"))
                        clientDetail("DataLevel") = 0

                        clientKey = clientDetail("EntityKey")
                        ' Resetting to -1 forces a new project node under each new client, even if
                        ' the same project key continues across the boundary.
                        projKey = -1
                        taskKey = 0
                        taskList.Add(clientDetail)

                        clientDetail("children") = New ArrayList
                        clientKeys(clientKey) = clientDetail
                    End If
            End Select

            If OverrideBlank(row("ProjectKey"), 0, "") <> projKey Then
                projDetail = New ASObject
                projDetail("DisplayID") = OverrideBlank(row("ProjectNumber"))
                projDetail("DisplayName") = OverrideBlank(row("ProjectName"))
                projDetail("ProjectNumber") = projDetail("DisplayID")
                projDetail("ProjectName") = projDetail("DisplayName")
                projDetail("Entity") = "Project"
                projDetail("EntityKey") = OverrideBlank(row("ProjectKey"), 0, "")
                projDetail("ProjectKey") = row("ProjectKey")
                projDetail("PlanStart") = row("ProjectStartDate")
                projDetail("PlanComplete") = row("ProjectCompleteDate")
                projDetail("ProjectStartDate") = row("ProjectStartDate")
                projDetail("ProjectCompleteDate") = row("ProjectCompleteDate")
                projDetail("PlanDuration") = 1
                projDetail("PercComp") = row("ProjectPercComp")
                projDetail("ProjectStatusKey") = row("ProjectStatusKey")
                projDetail("ProjectStatus") = row("ProjectStatus")
                projDetail("ProjectStatusID") = row("ProjectStatusID")
                projDetail("ProjectBillingStatusKey") = row("ProjectBillingStatusKey")
                projDetail("ProjectBillingStatus") = row("ProjectBillingStatus")
                projDetail("ProjectBillingStatusID") = row("ProjectBillingStatusID")
                projDetail("AccountManager") = row("AccountManager")
                projDetail("AccountManagerName") = row("AccountManagerName")
                projDetail("ProjectColor") = row("ProjectColor")
                ' Project color falls back to black, and this is the color summary tasks inherit
                ' when they have no timeline segment.
                projDetail("TaskColor") = OverrideBlank(projDetail("ProjectColor"), "#000000")
                projDetail("ClientNotes") = row("ClientNotes")
                projDetail("StatusNotes") = row("StatusNotes")
                projDetail("DetailedNotes") = row("DetailedNotes")
                projDetail("Description") = row("ProjectDescription")
                projDetail("Comments") = row("ProjectStatusNotes")
                projDetail("TaskType") = 1
                projDetail("TreeKey") = "P" & OverrideBlank(row("ProjectKey"), 0, "")
                projDetail("ScheduleLockedByKey") = row("ScheduleLockedByKey")
                projDetail("Locked") = row("Locked")
                projDetail("Client") = row("CompanyName")
                projDetail("ShowBold") = 1
                projDetail("DataLevel") = 1

                taskList.Add(projDetail)

                projKey = row("ProjectKey")
                taskKey = 0

                ' With groupBy other than 0, clientDetail stays Nothing and projects have no
                ' parent node.
                If clientDetail IsNot Nothing Then clientDetail("children").Add(projDetail)
                projDetail("children") = New ArrayList
            End If
            ' A row with no summary task resets taskKey so the next comparison is false and no
            ' summary node is made; the next row that has a summary key then opens a fresh summary
            ' node.
            If OverrideBlank(row("STaskKey"), 0, "") = 0 Then taskKey = 0
            If OverrideBlank(row("STaskKey"), 0, "") <> taskKey Then
                taskDetail = New ASObject
                taskDetail("DisplayName") = row("STaskName")
                taskDetail("DisplayID") = row("STaskID")
                taskDetail("Entity") = "STask"
                taskDetail("TaskKey") = row("STaskKey")
                taskDetail("ProjectKey") = row("ProjectKey")
                taskDetail("Client") = row("CompanyName")
                taskDetail("EntityKey") = row("STaskKey")
                taskDetail("PlanStart") = row("SPlanStart")
                taskDetail("PlanComplete") = row("SPlanComplete")
                taskDetail("ShowOnCalendar") = row("SShowOnCalendar")
                taskDetail("ProjectNumber") = row("ProjectNumber")
                taskDetail("ProjectName") = row("ProjectName")
                taskDetail("Description") = row("TaskDescription")
                taskDetail("Comments") = row("TaskComments")
                taskDetail("TaskID") = row("TaskID")
                taskDetail("TaskName") = row("TaskName")

                If OverrideBlank(row("TimelineSegmentKey"), 0, "") = 0 Then
                    taskDetail("TaskColor") = projDetail("TaskColor")
                Else
                    taskDetail("TaskColor") = row("STaskColor")
                End If
                ' Summary nodes show their own event dates only when SShowOnCalendar is 1;
                ' otherwise their plan dates double as event dates.
                If OverrideBlank(taskDetail("ShowOnCalendar"), 0, "") = 1 Then
                    taskDetail("CalendarEventStart") = row("SEventStart")
                    taskDetail("CalendarEventEnd") = row("SEventEnd")
                Else
                    taskDetail("CalendarEventStart") = row("SPlanStart")
                    taskDetail("CalendarEventEnd") = row("SPlanComplete")
                End If
                taskDetail("PlanDuration") = row("SPlanDuration")
                taskDetail("PercComp") = row("SPercComp")

                taskDetail("ShowBold") = 1
                taskKey = row("STaskKey")
                taskDetail("TreeKey") = "T" & OverrideBlank(row("STaskKey"), 0, "")
                taskDetail("DataLevel") = 2
                taskList.Add(taskDetail)
                projDetail("children").Add(taskDetail)
            End If
            ' The source row itself becomes the detail task node, so the caller's row objects are
            ' changed in place.
            row("DisplayName") = row("TaskName")
            row("Client") = row("CompanyName")
            row("DisplayID") = row("TaskID")
            row("Entity") = "Task"
            row("EntityKey") = row("TaskKey")
            row("CalendarEventStart") = row("PlanStart")
            row("CalendarEventEnd") = row("PlanComplete")
            ' Summary and detail nodes share the T prefix.
            row("TreeKey") = "T" & OverrideBlank(row("TaskKey"), 0, "")
            row("ShowBold") = 0
            row("DataLevel") = 3

            ' Status colors apply only outside a timeline segment; tasks in a segment keep
            ' whatever TaskColor the row already carried.
            If OverrideBlank(row("TimelineSegmentKey"), 0, "") = 0 Then
                Select Case row("TaskStatus")
                    Case 1 'green
                        row("TaskColor") = "#00FF00"
                    Case 2 'yellow
                        row("TaskColor") = "#FFFF00"
                    Case 3 'red
                        row("TaskColor") = "#FF0000"
                    Case Else ' black
                        row("TaskColor") = "#000000"
                End Select
            End If

            taskList.Add(row)
        Next

        ' An exception during rollup is swallowed, leaving the remaining clients without rolled-up
        ' dates while the list is still returned.
        Try
            For Each de As DictionaryEntry In clientKeys
                rollupDates(de.Value)
            Next
        Catch ex As Exception

        End Try

        Return taskList.ToArray
    End Function
    ''' <summary>
    ''' Fills a parent's missing PlanStart and PlanComplete with the earliest start and latest
    ''' completion among its direct children, recursing first into children at DataLevel 1 or lower
    ''' so a project gets dates from its summary tasks before the client compares projects. Example:
    ''' summary tasks planned day 3 to 10 and day 5 to 20 give an undated project day 3 to 20. Dates
    ''' the parent already has are kept even when children fall outside them.
    ''' </summary>
    Private Sub rollupDates(ByVal parent As ASObject)
        Dim children As ArrayList = parent("children")
        ' Nothing for a Date is Date.MinValue, which serves as the not-yet-set marker; child dates
        ' equal to it are ignored.
        Dim minStart As Date = Nothing
        Dim maxEnd As Date = Nothing

        For Each child As ASObject In children
            If child("children") IsNot Nothing And OverrideBlank(child("DataLevel"), 0, "") <= 1 Then
                rollupDates(child)
            End If
            If child("PlanStart") IsNot Nothing And child("PlanStart") <> Date.MinValue Then
                If minStart = Nothing Then
                    minStart = child("PlanStart")
                Else
                    If minStart > child("PlanStart") Then
                        minStart = child("PlanStart")
                    End If
                End If
            End If
            If child("PlanComplete") IsNot Nothing And child("PlanComplete") <> Date.MinValue Then
                If maxEnd = Nothing Then
                    maxEnd = child("PlanComplete")
                Else
                    If maxEnd < child("PlanComplete") Then
                        maxEnd = child("PlanComplete")
                    End If
                End If
            End If

        Next

        ' When no child has a start date, the parent receives Date.MinValue.
        If parent("PlanStart") Is Nothing Or parent("PlanStart") = Date.MinValue Then
            parent("PlanStart") = minStart
        End If

        If parent("PlanComplete") Is Nothing Or parent("PlanComplete") = Date.MinValue Then
            parent("PlanComplete") = maxEnd
        End If

        ' Clients get a duration of 1 here; projects already have one from createFlatTaskList.
        If parent("PlanDuration") Is Nothing Then
            parent("PlanDuration") = 1
        End If


    End Sub

End Class
End Namespace
