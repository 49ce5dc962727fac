' Serves remote scheduling requests that take and return Fluorine ASObject values, answering with
' tables of a user's hours and changing task assignments. For availability, days before the
' caller's "today" are read from recorded time in tTime, while days from today on are asked of
' TrafficMgr; the two runs are joined into one 1-based daily array and then summed into day, week
' or month slots. getNumDays and getZoomTotalHours must agree on where week and month slots begin,
' or the daily array will not line up with the slot count. Each public method calls initRequest
' first and setEndTime last, and places its results in data or through addTable.
Imports Microsoft.VisualBasic
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Constants
Imports System.Drawing
Imports GALTEVIO.Modules.Common

Namespace Project
''' <summary>
''' Each public function is a remote entry point; every one returns response unchanged when
''' initRequest fails, before any parameter is read.
''' </summary>
Public Class ScheduleTaskAssign
    Inherits RemoteObjectHandler

#Region " Get "

    ''' <summary>
    ''' Returns one Hours row per slot for a user; the range length comes from getNumDays, so the
    ''' slot count and zoom decide the dates covered, not an end date.
    ''' </summary>
    Public Function getUserAvailability(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim lUserKey As Long = u.OverrideBlank(parms("UserKey"), 0)
        ' StartDate and TodayDate arrive as strings and become Dates by implicit conversion, so
        ' they must parse in the server's current culture.
        Dim sStartDate As String = u.OverrideBlank(parms("StartDate"), Now.ToShortDateString)
        ' TodayDate is supplied by the caller and only falls back to the server clock when blank;
        ' it decides which days count as past.
        Dim sTodayDate As String = u.OverrideBlank(parms("TodayDate"), Now.ToShortDateString)
        ' Zoom 0 is days, 1 is weeks and 2 is months, matching the cases in getNumDays and
        ' getZoomTotalHours.
        Dim zoom As Integer = u.OverrideBlank(parms("Zoom"), 0)
        Dim iNumSlots As Integer = u.OverrideBlank(parms("NumSlots"), 0)
        Dim lExcludeProjectKey As Long = u.OverrideBlank(parms("ExcludeProjectKey"), 0)
        Dim aDayPartBlockOutOnSchedule As Array = parms("BlockOutOnSchedule")
        Dim aDynamicTask As Array = parms("Tasks")
        Dim dStartDate As Date = sStartDate
        Dim dDtCurDate As Date = sTodayDate
        Dim bIsType1Today As Boolean = False
        Dim bIsType2Today As Boolean = False
        Dim dGetActualHoursStartDate As Date
        Dim dGetActualHoursEndDate As Date
        Dim dGetCalendarHoursStartDate As Date
        Dim dGetCalendarHoursEndDate As Date
        Dim iNumDays As Integer
        Dim iActualHoursOffset As Integer
        Dim iCalendarOffset As Integer

        Dim trafficMgr As New GALTEVIO.Modules.Common.TrafficMgr

        'Get the # of days from start days based on zoom

        iNumDays = getNumDays(dStartDate, zoom, iNumSlots)
        ' End date is inclusive: a 14-day range starting on a Monday ends on the second Sunday, 13
        ' days later.
        Dim dEndDate As Date = DateAdd(DateInterval.Day, iNumDays - 1, dStartDate)
        Dim aActualHours As Array
        Dim aTotalHours As Array
        Dim aCalendarHours As Array
        Dim iDay As Integer

        ' If the traffic view starts in the future, only get what views we need to
        ' show data
        If dStartDate >= dDtCurDate Then
            bIsType1Today = False
            bIsType2Today = True
            dGetCalendarHoursStartDate = dStartDate
            dGetCalendarHoursEndDate = dEndDate
            iActualHoursOffset = 0
            ' The whole range lies from today onward, so only calendar availability is fetched and
            ' it covers all iNumDays days.
            iCalendarOffset = DateDiff(DateInterval.Day, dGetCalendarHoursStartDate, dGetCalendarHoursEndDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) + 1

        ElseIf dEndDate < dDtCurDate Then
            ' The whole range lies before today, so only recorded hours are read.
            bIsType1Today = True
            bIsType2Today = False
            dGetActualHoursStartDate = dStartDate
            dGetActualHoursEndDate = dEndDate
            iActualHoursOffset = DateDiff(DateInterval.Day, dGetActualHoursStartDate, dGetActualHoursEndDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) + 1
            iCalendarOffset = 0
        Else
            ' The range straddles today and is split: for example, with today the fourth day of a
            ' 14-day range, days 1 to 3 come from recorded hours (offset 3) and days 4 to 14 from
            ' the calendar (offset 11), and the two offsets add up to iNumDays.
            bIsType1Today = True
            bIsType2Today = True
            dGetActualHoursStartDate = dStartDate
            dGetActualHoursEndDate = DateAdd(DateInterval.Day, -1, dDtCurDate)

            dGetCalendarHoursStartDate = dDtCurDate
            dGetCalendarHoursEndDate = dEndDate

            iActualHoursOffset = DateDiff(DateInterval.Day, dGetActualHoursStartDate, dGetActualHoursEndDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) + 1
            iCalendarOffset = DateDiff(DateInterval.Day, dGetCalendarHoursStartDate, dGetCalendarHoursEndDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) + 1

        End If

        If bIsType1Today = True Then
            ' getActualHours works out its own end date from the start date and day count it is
            ' given.
            aActualHours = getActualHours(lUserKey, dStartDate, iActualHoursOffset)
        End If

        If bIsType2Today = True Then
            aCalendarHours = trafficMgr.DisplayTrafficAvailability(companyKey, lUserKey, lExcludeProjectKey, dDtCurDate, dGetCalendarHoursStartDate, iCalendarOffset, aDayPartBlockOutOnSchedule, aDynamicTask)
        End If

        ' Array has iNumDays + 2 elements; index 0 is never written and days fill indexes 1 to
        ' iNumDays.
        Dim aTmpTotalHours(iNumDays + 1) As Double
        If bIsType1Today = True Then
            For iDay = 1 To iActualHoursOffset
                aTmpTotalHours(iDay) = aActualHours(iDay)
            Next iDay
        End If

        If bIsType2Today = True Then
            For iDay = 1 To iCalendarOffset
                ' Calendar days are placed after the recorded days, so with an offset of 3 the
                ' first calendar day lands at index 4.
                aTmpTotalHours(iActualHoursOffset + iDay) = aCalendarHours(iDay)
            Next iDay

        End If


        'get the number of slots based on the zoom
        aTotalHours = getZoomTotalHours(aTmpTotalHours, dStartDate, zoom, iNumSlots, iNumDays)

        Dim dtTotalHours As New DataTable
        Dim dtTotalRow As DataRow
        Dim iSlot As Integer

        dtTotalHours.Columns.Add("Hours", Type.GetType("System.Decimal"))

        ' For zoom 0 getZoomTotalHours returns the daily array itself, so slot n here is day n of
        ' the range.
        For iSlot = 1 To iNumSlots

            dtTotalRow = dtTotalHours.NewRow

            dtTotalRow("Hours") = aTotalHours(iSlot)
            dtTotalHours.Rows.Add(dtTotalRow)

        Next iSlot

        data.Add("UserKey", lUserKey)

        addTable(dtTotalHours, "TotalHours")

        setEndTime()

        Return response

    End Function
    ''' <summary>
    ''' Uses the same past and from-today split over an explicit StartDate to EndDate range, but
    ''' returns detail tables instead of slot totals.
    ''' </summary>
    Public Function getUserAvailabilityDetail(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim lUserKey As Long = u.OverrideBlank(parms("UserKey"), 0)
        Dim sStartDate As String = u.OverrideBlank(parms("StartDate"), Now.ToShortDateString)
        Dim sEndDate As String = u.OverrideBlank(parms("EndDate"), Now.ToShortDateString)
        Dim sTodayDate As String = u.OverrideBlank(parms("TodayDate"), Now.ToShortDateString)
        Dim lExcludeProjectKey As Long = u.OverrideBlank(parms("ExcludeProjectKey"), 0)
        Dim sFilterProjectNumber As String = u.OverrideBlank(parms("FilterProjectNumber"), "")
        ' A blank FilterProjectNumber gives key 0, which getActualHoursDetail treats as no project
        ' filter.
        Dim lFilterProjectKey As Long = getProjectKey(sFilterProjectNumber)
        Dim aDynamicTask As Array = parms("Tasks")
        Dim dStartDate As Date = sStartDate
        Dim dEndDate As Date = sEndDate
        Dim dDtCurDate As Date = sTodayDate
        Dim bIsType1Today As Boolean = False
        Dim bIsType2Today As Boolean = False
        Dim dGetActualHoursStartDate As Date
        Dim dGetActualHoursEndDate As Date
        Dim dGetCalendarHoursStartDate As Date
        Dim dGetCalendarHoursEndDate As Date
        Dim iNumDays As Integer
        Dim iActualHoursOffset As Integer
        Dim iCalendarOffset As Integer

        Dim trafficMgr As New GALTEVIO.Modules.Common.TrafficMgr
        'check if enddate is less than start date
        If dStartDate > dEndDate Then
            ' A reversed range collapses to the single start day rather than failing.
            dEndDate = dStartDate
        End If

        'Get the # of days from start to end date
        iNumDays = DateDiff(DateInterval.Day, dStartDate, dEndDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) + 1

        ' If the traffic view starts in the future, only get what views we need to
        ' show data
        If dStartDate >= dDtCurDate Then
            bIsType1Today = False
            bIsType2Today = True
            dGetCalendarHoursStartDate = dStartDate
            dGetCalendarHoursEndDate = dEndDate
            iActualHoursOffset = 0
            iCalendarOffset = DateDiff(DateInterval.Day, dGetCalendarHoursStartDate, dGetCalendarHoursEndDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) + 1

        ElseIf dEndDate < dDtCurDate Then
            bIsType1Today = True
            bIsType2Today = False
            dGetActualHoursStartDate = dStartDate
            dGetActualHoursEndDate = dEndDate
            iActualHoursOffset = DateDiff(DateInterval.Day, dGetActualHoursStartDate, dGetActualHoursEndDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) + 1
            iCalendarOffset = 0
        Else
            bIsType1Today = True
            bIsType2Today = True
            dGetActualHoursStartDate = dStartDate
            dGetActualHoursEndDate = DateAdd(DateInterval.Day, -1, dDtCurDate)

            dGetCalendarHoursStartDate = dDtCurDate
            dGetCalendarHoursEndDate = dEndDate

            iActualHoursOffset = DateDiff(DateInterval.Day, dGetActualHoursStartDate, dGetActualHoursEndDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) + 1
            iCalendarOffset = DateDiff(DateInterval.Day, dGetCalendarHoursStartDate, dGetCalendarHoursEndDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday) + 1

        End If


        ' All three tables start empty so that addTable always receives a table, even for the
        ' parts a branch skips.
        Dim dtAvailableHours As New DataTable
        Dim dtAllocatedHours As New DataTable
        Dim dtCalendarHours As New DataTable

        ' With a user, recorded and calendar data follow the date split; with no user (key 0 or
        ' less), only unassigned tasks for the whole range are returned as AllocatedHours.
        If lUserKey > 0 Then
            If bIsType1Today = True Then
                ' Unlike the summary path, the detail query takes the recorded-hours start and end
                ' dates directly.
                dtAvailableHours = getActualHoursDetail(lUserKey, lFilterProjectKey, dGetActualHoursStartDate, dGetActualHoursEndDate)
            End If

            If bIsType2Today = True Then
                dtAllocatedHours = trafficMgr.DayUserTrafficAvailability(companyKey, lUserKey, lExcludeProjectKey, lFilterProjectKey, dDtCurDate, dGetCalendarHoursStartDate, iCalendarOffset, aDynamicTask)

                ' Calendar hours are fetched only for the part of the range from today onward,
                ' using the same start and day count as the allocation call.
                dtCalendarHours = trafficMgr.CalendarUserTrafficAvailability(lUserKey, dGetCalendarHoursStartDate, iCalendarOffset)
            End If
        Else
            'If no user selected, display unassigned tasks
            dtAllocatedHours = getUnassignedTasks(companyKey, dStartDate, dEndDate, lExcludeProjectKey, lFilterProjectKey, aDynamicTask)
        End If

        data.Add("UserKey", lUserKey)

        addTable(dtAvailableHours, "ActualHours")
        addTable(dtAllocatedHours, "AllocatedHours")
        addTable(dtCalendarHours, "CalendarHours")

        setEndTime()

        Return response

    End Function
    ''' <summary>
    ''' Turns a slot count into a day count. Zoom 0 gives one day per slot, and any zoom other than
    ''' 0, 1 or 2 gives 0 days.
    ''' </summary>
    Private Function getNumDays(ByVal startDate As Date, ByVal zoom As Integer, ByVal numSlots As Integer) As Integer

        Dim iNumDays As Integer
        Dim dWkNextWeekStartDate As Date

        Select Case zoom
            Case 0
                iNumDays = numSlots
            Case 1

                dWkNextWeekStartDate = getNextWeekStartDate(startDate)
                ' The first week slot runs from startDate up to the Sunday before the next Monday,
                ' and each later slot is a full Monday to Sunday week. For a Wednesday start with
                ' 3 slots, the next Monday is 5 days on; adding 13 days reaches a Sunday 18 days
                ' after the start, so the range is 19 days, made of 5 plus 14.
                dWkNextWeekStartDate = DateAdd("d", (numSlots - 2) * 7 + 6, dWkNextWeekStartDate)
                iNumDays = DateDiff("d", startDate, dWkNextWeekStartDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1
            Case 2
                ' For months, the range ends on the last day of the month numSlots - 1 months
                ' after the start, so the first slot may be a partial month: starting on the 10th
                ' with 2 slots covers the 10th through the end of the following month.
                dWkNextWeekStartDate = DateAdd("m", (numSlots - 1), startDate)

                Dim iCurMonth As Integer = dWkNextWeekStartDate.Month
                Dim iCurYear As Integer = dWkNextWeekStartDate.Year

                ' Steps back to the first of the month, on to the next month, then back one day,
                ' which finds the month's last day whatever its length.
                dWkNextWeekStartDate = New Date(iCurYear, iCurMonth, 1)
                dWkNextWeekStartDate = DateAdd(DateInterval.Month, 1, dWkNextWeekStartDate)
                dWkNextWeekStartDate = DateAdd(DateInterval.Day, -1, dWkNextWeekStartDate)

                iNumDays = DateDiff("d", startDate, dWkNextWeekStartDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1
        End Select

        Return iNumDays

    End Function
    ''' <summary>
    ''' For a Monday start, returns the Monday a week later, so that the whole first week forms one
    ''' slot.
    ''' </summary>
    Private Function getNextWeekStartDate(ByVal startDate As Date) As Date

        'Gets the start date for next week if zoom is set to "By Week".

        'startDate - Current start date (if start date is a Monday, add 7 days)

        Dim dWkNextWeekStartDate As Date

        If startDate.DayOfWeek = DayOfWeek.Monday Then
            dWkNextWeekStartDate = DateAdd(DateInterval.Day, 7, startDate)
        Else
            Dim i As Integer

            ' The scan starts at startDate itself (i = 1), so for any non-Monday it finds the
            ' Monday 1 to 6 days ahead.
            For i = 1 To 7
                Dim dWkDay As Date = DateAdd(DateInterval.Day, i - 1, startDate)

                If dWkDay.DayOfWeek = DayOfWeek.Monday Then
                    dWkNextWeekStartDate = dWkDay
                End If
            Next

        End If

        getNextWeekStartDate = dWkNextWeekStartDate

    End Function
    ''' <summary>
    ''' zoom is declared String and is compared with whole numbers through implicit conversion;
    ''' aTotalHours is only read, never changed.
    ''' </summary>
    Private Function getZoomTotalHours(ByRef aTotalHours() As Double, ByVal startDate As Date, ByVal zoom As String, ByVal numSlots As Integer, ByVal numDays As Integer) As Array

        'Gets the total hours for each time slot based on zoom.
        'For example, the available hours for days are combined into weeks if the display view is set to "By Week".

        'aTotalHours - Array of total hours for each date
        'startDate - First date in the display
        'zoom - Time slot for display: Days, Weeks, Months
        'numSlots - Number of time slots in display
        'numDays - Number of days being considered for zooms (eg. if numslots is 5 and zoom is 7 weeks, then numdays is 35)

        Dim aZoomTotalHours(numSlots + 1) As Double

        ' Zoom 0 returns the daily array as is, which has iNumDays + 2 elements rather than
        ' numSlots + 2.
        If zoom = 0 Then
            Return aTotalHours

        Else
            Dim dWkDate As Date
            Dim iWkSlot As Integer
            Dim iWkWeek As Integer
            Dim iWkCurWeek As Integer = -1
            Dim iMonth As Integer
            Dim iCurMonth As Integer = -1
            Dim iWkMonth As Integer
            Dim iDay As Integer

            If zoom = 2 Then
                iWkMonth = 0
                iCurMonth = -1
                For iDay = 1 To numDays
                    dWkDate = DateAdd(DateInterval.Day, iDay - 1, startDate)
                    iMonth = DatePart(DateInterval.Month, dWkDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1)

                    ' iCurMonth starts at -1, so the first day always starts slot 1; after that,
                    ' each change of calendar month moves to the next slot.
                    If iMonth <> iCurMonth Then
                        iWkMonth = iWkMonth + 1
                        iCurMonth = iMonth
                    End If

                    aZoomTotalHours(iWkMonth) += aTotalHours(iDay)
                Next

            End If

            If zoom = 1 Then
                iWkSlot = 0
                iWkCurWeek = -1

                For iDay = 1 To numDays

                    dWkDate = DateAdd(DateInterval.Day, iDay - 1, startDate)
                    ' Counts the Monday week boundaries crossed since startDate: for a Wednesday
                    ' start, Wednesday to Sunday give 0 and the following Monday gives 1, which
                    ' matches the partial first week in getNumDays.
                    iWkWeek = CInt(DateDiff(DateInterval.WeekOfYear, startDate, dWkDate, FirstDayOfWeek.Monday))

                    If iWkWeek <> iWkCurWeek Then
                        iWkSlot = iWkSlot + 1
                        iWkCurWeek = iWkWeek
                    End If

                    aZoomTotalHours(iWkSlot) += aTotalHours(iDay)
                Next
            End If

            Return aZoomTotalHours

        End If

    End Function

    'Available Hours
    Private Function getActualHours(ByVal userKey As Long, ByVal startDate As Date, ByVal numDays As Integer) As Array

        'userKey - User logged in.
        'startDate - First date of available hours.
        'numDays - Number of days to get available hours.

        Dim dWkEndDate As Date = DateAdd(DateInterval.Day, numDays - 1, startDate)

        Dim sSQL As String

        ' Sums recorded hours per WorkDate for the user over startDate to startDate + numDays - 1.
        ' Dates are embedded as short-date strings, so the database must read them in the same
        ' format.
        sSQL = "Select Sum(ActualHours) as Hours, WorkDate "
        sSQL += " from tTime (Nolock) Where UserKey = " & userKey
        sSQL += " And WorkDate Between '" & startDate.ToShortDateString & "' And '" & dWkEndDate.ToShortDateString & "' "
        sSQL += " Group By WorkDate "
        sSQL += " Order By WorkDate "


        Dim dvTime As DataView
        Dim drvTime As DataRowView
        Dim iSlot As Integer
        Dim dHours As Double
        Dim dWorkDate As Date

        ' Days with no time rows stay 0, and an empty result returns an all-zero array of numDays
        ' + 2 elements.
        Dim aActualHours(numDays + 1) As Double

        dvTime = d.ExecuteDataView(CommandType.Text, sSQL)

        If dvTime.Count = 0 Then
            Return aActualHours
        Else
            For Each drvTime In dvTime
                dHours = u.OverrideNull(drvTime("Hours"), 0, 2)
                dWorkDate = u.OverrideNull(drvTime("WorkDate"), Now.ToShortDateString)

                ' Maps each WorkDate to a 1-based slot by its day difference: a Wednesday row with
                ' a Monday startDate lands in slot 3.
                iSlot = DateDiff(DateInterval.Day, startDate, dWorkDate, Microsoft.VisualBasic.FirstDayOfWeek.Sunday, Microsoft.VisualBasic.FirstWeekOfYear.Jan1) + 1

                'Added to prevent an exception when numDays is 1. Every time this happening, the column on actual hours should show 1st Day of week.
                'This is mainly related to a task that start on future days.
                If (iSlot > numDays) Then
                    iSlot = numDays
                End If

                aActualHours(iSlot) = dHours
            Next

            Return aActualHours
        End If

    End Function

    ''' <summary>
    ''' Returns one row per time entry, typed 'Time', with project and task names. Left joins keep
    ''' entries that have no project or task, and filterProjectKey narrows the rows only when it is
    ''' positive.
    ''' </summary>
    Private Function getActualHoursDetail(ByVal userKey As Long, ByVal filterProjectKey As Long, ByVal startDate As Date, ByVal endDate As Date) As DataTable

        Dim sSQL As String

        'Static SQL Statement
        sSQL = "Select 'Time' AS Type, ti.ActualHours, ti.WorkDate, ISNULL(ti.Comments, '') AS Comments "
        sSQL &= ", p.ProjectNumber, p.ProjectName "

        ' ticket:#8461
        sSQL &= ",CASE WHEN ti.DetailTaskKey IS NOT NULL "
        sSQL &= vbTab & "THEN ISNULL(t.TaskID, '') "
        sSQL &= vbTab & "ELSE ISNULL(bt.TaskID, '') "
        sSQL &= "END AS TaskID "
        ' ticket:#8461
        sSQL &= ",CASE WHEN ti.DetailTaskKey IS NOT NULL "
        sSQL &= vbTab & "THEN ISNULL(t.TaskName, '') "
        sSQL &= vbTab & "ELSE ISNULL(bt.TaskName, '') "
        sSQL &= "END AS TaskName "
        sSQL += " from tTime ti (Nolock) "

        sSQL += " left outer join tProject p (Nolock) on ti.ProjectKey = p.ProjectKey "
        sSQL += " left outer join tTask t (Nolock) on ti.DetailTaskKey = t.TaskKey "
        sSQL += " left outer join tTask bt (Nolock) on ti.TaskKey = bt.TaskKey "

        sSQL += " Where ti.UserKey = " & userKey
        'If filter project select, add to criteria
        If filterProjectKey > 0 Then
            sSQL = sSQL & " And ti.ProjectKey = " & filterProjectKey
        End If

        sSQL = sSQL & " And ti.WorkDate Between '" & startDate.ToShortDateString & "' And '" & endDate.ToShortDateString & "' "

        sSQL += " Order By ti.WorkDate "

        Return d.ExecuteDataTable(CommandType.Text, sSQL)

    End Function

    ''' <summary>
    ''' Loads unassigned tasks for the company and range through a stored procedure, then appends
    ''' the caller's unsaved tasks so that they show alongside.
    ''' </summary>
    Private Function getUnassignedTasks(ByVal companyKey As Long,
                                        ByVal startDate As Date,
                                        ByVal endDate As Date,
                                        ByVal excludeProjectKey As Long,
                                        ByVal filterProjectKey As Long,
                                        ByRef aDynamicTask() As Object) As DataTable

        d.RemoveParameters(False)

        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
        d.AddParameter("@StartDate", SqlDbType.SmallDateTime, startDate)
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, endDate)
        d.AddParameter("@ExcludeProjectKey", SqlDbType.Int, 16, u.DBValue(excludeProjectKey, 0))
        d.AddParameter("@FilterProjectKey", SqlDbType.Int, 16, u.DBValue(filterProjectKey, 0))

        Dim dtTask As DataTable = d.ExecuteDataTable("spTrafficGetUnassignedTasks")

        addDynamicTasks(dtTask, aDynamicTask)

        Return dtTask

    End Function

    ''' <summary>
    ''' Adds one row per element of aDynamicTask, and none when it is empty. Every field named here
    ''' must exist as a column in dtStaticTask, or the row assignment throws.
    ''' </summary>
    Private Sub addDynamicTasks(ByRef dtStaticTask As DataTable, ByRef aDynamicTask() As Object)

        Dim drNewTask As DataRow
        Dim i As Integer

        For i = 0 To aDynamicTask.Length - 1
            drNewTask = dtStaticTask.NewRow

            ' Every added row gets ProjectKey -1 and ActualHours 0, whatever project the task
            ' belongs to.
            drNewTask("ProjectKey") = -1
            drNewTask("TaskKey") = aDynamicTask(i)("TaskKey")
            drNewTask("PlanStart") = aDynamicTask(i)("PlanStart")
            drNewTask("PlanComplete") = aDynamicTask(i)("PlanComplete")
            drNewTask("PlanDuration") = aDynamicTask(i)("PlanDuration")
            drNewTask("Hours") = aDynamicTask(i)("Hours")
            drNewTask("WorkAnyDay") = aDynamicTask(i)("WorkAnyDay")
            drNewTask("WorkSun") = aDynamicTask(i)("WorkSun")
            drNewTask("WorkMon") = aDynamicTask(i)("WorkMon")
            drNewTask("WorkTue") = aDynamicTask(i)("WorkTue")
            drNewTask("WorkWed") = aDynamicTask(i)("WorkWed")
            drNewTask("WorkThur") = aDynamicTask(i)("WorkThur")
            drNewTask("WorkFri") = aDynamicTask(i)("WorkFri")
            drNewTask("WorkSat") = aDynamicTask(i)("WorkSat")
            drNewTask("WorkSun") = aDynamicTask(i)("WorkSun")
            drNewTask("PercComp") = aDynamicTask(i)("PercComp")

            drNewTask("ActualHours") = 0

            ' formattedName is "TaskID - TaskName", or just TaskName when the ID is empty.
            If Len(aDynamicTask(i)("TaskID")) = 0 Then
                drNewTask("formattedName") = aDynamicTask(i)("TaskName")
            Else
                drNewTask("formattedName") = aDynamicTask(i)("TaskID") + " - " + aDynamicTask(i)("TaskName")
            End If

            drNewTask("ProjectFullName") = aDynamicTask(i)("ProjectNumber") + " - " + aDynamicTask(i)("ProjectName")

            dtStaticTask.Rows.Add(drNewTask)
        Next

    End Sub

    ''' <summary>
    ''' A blank project number returns 0 without a query; otherwise the lookup is limited to the
    ''' current company.
    ''' </summary>
    Private Function getProjectKey(ByVal projectNumber As String) As Long
        If Len(projectNumber) = 0 Then Return 0

        Dim sSQL As String
        Dim lProjectKey As Long

        sSQL = "SELECT ProjectKey FROM tProject (NOLOCK) WHERE CompanyKey = " & companyKey
        sSQL = sSQL & " AND ProjectNumber = @ProjectNumber"

        d.RemoveParameters(False)
        d.AddParameter("@ProjectNumber", projectNumber)

        lProjectKey = d.ExecScalar(CommandType.Text, sSQL)

        Return lProjectKey

    End Function
#End Region

#Region " Update "
    ''' <summary>
    ''' Chooses one of three modes by the sign of the two user keys: positive to positive reassigns,
    ''' none to positive assigns unassigned tasks, and positive to none unassigns. When both keys
    ''' are 0 or less, nothing is changed.
    ''' </summary>
    Public Function reassignTasks(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim lFromUserKey As Long = u.OverrideBlank(parms("FromUserKey"), 0)
        Dim lToUserKey As Long = u.OverrideBlank(parms("ToUserKey"), 0)
        Dim iSendEmail As Integer = u.OverrideBlank(parms("SendEmail"), 0)
        Dim iRemoveUser As Integer = u.OverrideBlank(parms("RemoveUser"), 0)
        Dim aProjectTasks As Array = parms("Tasks")

        ' An empty task list returns before setEndTime is called.
        If aProjectTasks.Length = 0 Then Return response

        Dim lProjectKey As Long
        Dim i As Integer
        Dim lTaskKey As Long
        ' The list starts with "0" so that each key can be appended after ", " and the IN list is
        ' never empty: tasks 5 and 9 give "0, 5, 9".
        Dim sTasks As String = "0"
        Dim sSQL As String
        Dim dvProjects As DataView
        Dim drvProject As DataRowView

        If lFromUserKey > 0 And lToUserKey > 0 Then
            For i = 0 To aProjectTasks.Length - 1
                lTaskKey = aProjectTasks(i)
                sTasks = sTasks & ", " & lTaskKey

                d.RemoveParameters(False)
                d.AddParameter("@TaskKey", lTaskKey)
                d.AddParameter("@OldUserKey", lFromUserKey)
                d.AddParameter("@NewUserKey", lToUserKey)
                d.AddParameter("@RemoveFromProject", iRemoveUser)

                d.ExecNonQuery("sptTaskUserReassign")
            Next

            ' When SendEmail is 1, one notification goes to the new user for each distinct project
            ' among the moved tasks.
            If iSendEmail = 1 Then
                sSQL = "SELECT DISTINCT ProjectKey FROM tTask (NOLOCK) WHERE TaskKey IN (" & sTasks & ") "

                d.RemoveParameters(False)
                dvProjects = d.ExecuteDataView(CommandType.Text, sSQL)

                For Each drvProject In dvProjects
                    lProjectKey = u.OverrideNull(drvProject("ProjectKey"), 0)
                    sendAssignmentNotification(lProjectKey, lToUserKey)
                Next
            End If

        End If

        If lFromUserKey <= 0 And lToUserKey > 0 Then
            For i = 0 To aProjectTasks.Length - 1
                lTaskKey = aProjectTasks(i)
                sTasks = sTasks & ", " & lTaskKey

                d.RemoveParameters(False)
                ' ProjectKey is sent as a database null for this procedure; only the task and the
                ' new user are given.
                d.AddParameter("@ProjectKey", DBNull.Value)
                d.AddParameter("@NewUserKey", lToUserKey)
                d.AddParameter("@TaskKey", lTaskKey)

                d.ExecNonQuery("sptTaskUserReassignUnassigned")
            Next

            If iSendEmail = 1 Then
                sSQL = "SELECT DISTINCT ProjectKey FROM tTask (NOLOCK) WHERE TaskKey IN (" & sTasks & ") "

                d.RemoveParameters(False)
                dvProjects = d.ExecuteDataView(CommandType.Text, sSQL)

                For Each drvProject In dvProjects
                    lProjectKey = u.OverrideNull(drvProject("ProjectKey"), 0)
                    sendAssignmentNotification(lProjectKey, lToUserKey)
                Next
            End If

        End If

        ' Unassigning sends no notification, whatever SendEmail holds.
        If lFromUserKey > 0 And lToUserKey <= 0 Then
            For i = 0 To aProjectTasks.Length - 1
                lTaskKey = aProjectTasks(i)

                d.RemoveParameters(False)
                d.AddParameter("@TaskKey", lTaskKey)
                d.AddParameter("@OldUserKey", lFromUserKey)
                d.AddParameter("@RemoveFromProject", iRemoveUser)

                d.ExecNonQuery("sptTaskUserUnassign")
            Next
        End If

        setEndTime()

        Return response

    End Function
    ''' <summary>
    ''' Loads the session of the requesting user (userKey) and passes that user's key, email (blank
    ''' when missing) and culture as the sender, with fixed subject and body text.
    ''' </summary>
    Private Sub sendAssignmentNotification(ByVal lProjectKey As Long, ByVal lToUserKey As Long)
        Dim dbs As New GALTEVIO.Framework.DBSession
        dbs.Load("user", userKey)
        Dim functions As New GALTEVIO.Framework.Functions
        functions.SendAssignmentNotification(lProjectKey, lToUserKey, "You have been given the following assignments", "You have been given the following assignments.", dbs.UserKey, u.OverrideBlank(dbs.UserEmail, ""), dbs.Culture, companyKey)
    End Sub

#End Region

    ''' <summary>
    ''' Assigns users to the project's tasks from its services through a stored procedure;
    ''' BreakServicesDownToUsers defaults to 1 when not given.
    ''' </summary>
    Public Function assignUsersToTasksFromService(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim lProjectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)
        Dim lBreakServicesDownToUsers As Long = u.OverrideBlank(parms("BreakServicesDownToUsers"), 1)

        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey)
        d.AddParameter("@BreakServicesDownToUsers", lBreakServicesDownToUsers)

        d.ExecNonQuery("sptTaskAssignFromService")

        Dim iReturnValue As Long = d.ReturnValue

        ' Return values -4 to -1 each add a warning and leave taskUsers out of data; any other
        ' value reloads the task users for the project.
        Select Case iReturnValue
            Case -4
                appendWarning("Users could not be assigned because there is no approved budget or task assignments with services")
            Case -3
                appendWarning("Tasks with estimated hours are already complete")
            Case -2
                appendWarning("Tasks with available hours could not be found")
            Case -1
                appendWarning("Tasks with available hours and user/service assignments could not be found")
            Case Else
                d.RemoveParameters(False)
                d.AddParameter("@ProjectKey", lProjectKey)

                data.Add("taskUsers", d.ExecuteDataTable("spProjectLoadTaskUsers"))
        End Select

        setEndTime()

        Return response

    End Function

End Class
End Namespace
