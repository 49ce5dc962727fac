' Checks whether a task can take a cross-project predecessor, searches chains of cross-project
' predecessor links for a cycle that returns to the current project, and adds, removes and reads
' projects in a cross-project queue through stored procedures. DayMgr answers working-day
' questions from three sources: company blocked-out dates, personal blocked-out dates, and a
' per-weekday project calendar. The date tables are Hashtables keyed by ToShortDateString text, so
' they must be filled and queried under the same culture. Load the tables first, through
' LoadIdleDays, LoadProjectWorkDays or the three-key constructor; IsWorkDay then reads them, and
' the date-moving methods call IsWorkDay for each day they step to.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.CommonFunctions

Public Class CrossProjectPreds
    Private d As New DAL
    Private u As New Utilities

    ''' <summary>
    ''' The two checks are independent, so one task can come back with both notScheduleTask and
    ''' constraintIsDurationOfProject set. A missing task row only clears isValid and sets no flag.
    ''' </summary>
    Public Function validateTask(taskKey As Long) As ValidateTaskResponse
        Dim output As New ValidateTaskResponse

        Dim f As New Functions
        Dim drTask As DataRow = f.GetTaskRow(taskKey)

        If drTask Is Nothing Then
            output.isValid = False
        Else
            If u.OverrideNull(drTask("ScheduleTask"), 0) = 0 Then
                output.isValid = False
                output.notScheduleTask = True
            End If
            ' A TaskConstraint value of 7 is the only constraint value rejected here.
            If u.OverrideNull(drTask("TaskConstraint"), 0) = 7 Then
                output.isValid = False
                output.constraintIsDurationOfProject = True
            End If
        End If

        Return output
    End Function

    ''' <summary>
    ''' Depth-first search. It reads the cross-project predecessor rows of predProjectKey, and the
    ''' first row whose PredProjectKey equals currentProjectKey ends the search as invalid. Each
    ''' other row's predecessor project is searched in turn the same way. Example: A is given B as a
    ''' predecessor, B lists C, and C lists A, so the result is invalid and carries the project
    ''' number and task name from C's row. A project with no rows returns the default valid
    ''' response.
    ''' </summary>
    Public Function checkForCircular(currentProjectKey As Long, predProjectKey As Long) As CircularCheckResponse
        Dim crossProjectPreds As Array = getProjectPreds(predProjectKey)

        Dim predPredProjectKey As Long
        Dim output As New CircularCheckResponse()
        Dim f As New Functions
        For Each riPred As ASObject In crossProjectPreds
            predPredProjectKey = u.OverrideBlank(riPred("PredProjectKey"), 0, "")
            If predPredProjectKey = currentProjectKey Then
                With output
                    .isValid = False
                    .circularProjectNumber = f.GetProjectNumber(u.OverrideBlank(riPred("ProjectKey"), 0, ""))
                    .circularTaskName = f.GetTaskName(u.OverrideBlank(riPred("TaskKey"), 0, ""))
                End With
                Return output
            End If
            ' The recursive result replaces output. Returning at once on an invalid result keeps
            ' the first cycle found and stops the scan of the remaining rows.
            output = checkForCircular(currentProjectKey, predPredProjectKey)
            If Not output.isValid Then
                Return output
            End If
        Next

        Return output
    End Function

    Private Function getProjectPreds(projectKey As Long) As Array
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        Return d.ExecuteArrayList("sptTaskPredecessorGetCrossProject").ToArray
    End Function

    ''' <summary>
    ''' The Boolean is converted with DBBoolValue before it is passed to the stored procedure. The
    ''' queue methods below do the same with their flags.
    ''' </summary>
    Public Sub addProjectIfNecessary(projectKey As Long, Optional includeIfProjectIsSuccessor As Boolean = False)
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        d.AddParameter("@IncludeIfProjectIsSuccessor", u.DBBoolValue(includeIfProjectIsSuccessor), 0, 0)
        d.ExecNonQuery("sptCrossProjectPredsQueueAddIfNeccessary")
    End Sub

    Public Sub addToQueue(projectKey As Long, Optional forceToBottom As Boolean = False, Optional scheduleLock As Boolean = True)
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        d.AddParameter("@ForceToBottom", u.DBBoolValue(forceToBottom), 0, 0)
        d.AddParameter("@ScheduleLock", u.DBBoolValue(scheduleLock), 0, 0)
        d.ExecNonQuery("sptCrossProjectPredsQueueUpdate")
    End Sub

    Public Sub removeFromQueue(projectKey As Long)
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        d.ExecNonQuery("sptCrossProjectPredsQueueDelete")
    End Sub

    Public Sub removeAllForCompany(companyKey As Long)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.ExecNonQuery("sptCrossProjectPredsQueueDeleteForCompany")
    End Sub

    ''' <summary>
    ''' With no queue row, isInQueue stays False and addedToQueue keeps the DateTime default value.
    ''' </summary>
    Public Function isProjectInQueue(projectKey As Long) As CrossProjectQueueResponse
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        Dim dr As DataRow = d.ExecuteDataRow("sptCrossProjectPredsQueueGet")
        Dim output As New CrossProjectQueueResponse
        If Not dr Is Nothing Then
            ' A blank ScheduleLock counts as True, so a row without that value reads as in the
            ' queue. Only an explicit false reports a queued row as not in the queue.
            If u.OverrideBlank(dr("ScheduleLock"), True, "") Then
                output.isInQueue = True
            Else
                output.isInQueue = False
            End If
            ' A missing or non-date AddedToQueue falls back to the current time, so callers always
            ' get a usable timestamp whenever a row exists.
            If IsDate(dr("AddedToQueue")) Then
                output.addedToQueue = CDate(dr("AddedToQueue"))
            Else
                output.addedToQueue = Now
            End If
        End If


        Return output

    End Function

End Class

''' <summary>
''' Responses start valid and empty, and the checks only ever change them toward invalid.
''' </summary>
Public Class CircularCheckResponse
    Public isValid As Boolean = True
    Public circularProjectNumber As String = ""
    Public circularTaskName As String = ""
End Class

Public Class ValidateTaskResponse
    Public isValid As Boolean = True
    Public notScheduleTask As Boolean = False
    Public constraintIsDurationOfProject As Boolean = False
End Class

Public Class CrossProjectQueueResponse
    Public isInQueue As Boolean = False
    Public addedToQueue As DateTime
End Class

Public Class DayMgr
    ''' <summary>
    ''' Holds company blocked-out dates as short-date strings used both as key and value. Only key
    ''' presence is tested. A null table means no company day is blocked.
    ''' </summary>
    Public mhCompanyIdleDay As Hashtable
    Private mhPersonalIdleDay As Hashtable
    ''' <summary>
    ''' Indexed by VB Weekday values, from kSUN = 1 through kSAT = 7. Index 0 is stored but never
    ''' read by IsWorkDay.
    ''' </summary>
    Private mabProjectWorkDay(7) As Boolean
    Private d As New DAL
    Private u As New Utilities
    Private f As New Functions

    ''' <summary>
    ''' Holds the reason for the first failed check in the latest IsWorkDay call, or an empty
    ''' string.
    ''' </summary>
    Public ErrMsg As String = ""

    Private Const kSUN As Integer = 1
    Private Const kMON As Integer = 2
    Private Const kTUE As Integer = 3
    Private Const kWED As Integer = 4
    Private Const kTHU As Integer = 5
    Private Const kFRI As Integer = 6
    Private Const kSAT As Integer = 7

    ''' <summary>
    ''' The company path first tries the blockout cache and returns as soon as that succeeds. The
    ''' calendar-event path below runs for a user, or for a company only when the cache step throws.
    ''' </summary>
    Public Sub LoadIdleDays(ByVal lKey As Long, ByVal bCompany As Boolean, Optional ByVal officeKey As Long = 0)
        Dim lBlockOutUser As Long
        Dim hBlockedOut As New Hashtable
        hBlockedOut.Clear()

        Dim sIdleDate As String
        Dim dIdleDate As System.DateTime
        Dim dIdleStart As System.DateTime
        Dim dIdleEnd As System.DateTime

        Dim lTimeZoneIndex As Long = 0
        Dim lCompanyKey As Long

        If bCompany Then
            lCompanyKey = lKey
            ' The lowest active administrator UserKey of the company is used as the user identity
            ' for reading blockouts.
            Dim drUser As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT MIN(UserKey) AS UserKey FROM tUser (nolock) WHERE CompanyKey=" & lCompanyKey.ToString & " AND Active = 1 AND Administrator = 1")
            If Not drUser Is Nothing Then
                lBlockOutUser = u.OverrideNull(drUser("UserKey"), 0)
            End If

            Try
                Dim lmNew As CommonFunctions.ListManager
                lmNew = New CommonFunctions.ListManager
                With lmNew
                    .companyKey = lCompanyKey
                    .userKey = lBlockOutUser
                    ' The first argument is True exactly when no office is given.
                    Dim boRes As CommonFunctions.BlockoutDays = .getBlockOutOnScheduleAll(officeKey = 0, False, Nothing, Date.MinValue, Date.MinValue, True, "DayMgr/LoadIdleDays", officeKey)
                    Dim dtCache As DataTable = boRes.blockoutCache
                    If boRes.cacheExists And Not dtCache Is Nothing Then
                        For Each drCache As DataRow In dtCache.Rows
                            Dim sCacheDate As String = u.OverrideNull(drCache("CalendarDate"))
                            If sCacheDate.Length > 0 Then
                                ' CalendarDate is read as an eight-character string of year, month
                                ' and day digits, such as 20240315.
                                dIdleDate = New Date(CInt(sCacheDate.Substring(0, 4)), CInt(sCacheDate.Substring(4, 2)), CInt(sCacheDate.Substring(6, 2)))
                                sIdleDate = dIdleDate.ToShortDateString
                                ' Hashtable.Add throws on a duplicate key. That exception, or any
                                ' other in this block, is caught below, and control moves on to
                                ' the calendar-event path. Any dates already added stay in
                                ' hBlockedOut and are kept.
                                hBlockedOut.Add(sIdleDate, sIdleDate)
                            End If
                        Next
                    End If
                    ' This is assigned even when the cache does not exist, which leaves the
                    ' company table empty instead of null.
                    mhCompanyIdleDay = hBlockedOut
                End With
                Exit Sub
            Catch ex As Exception

            End Try
        Else
            lBlockOutUser = lKey

            Dim dbS As New DBSession
            dbS.Load("user", lKey, False)
            ' A user's own time zone and company come from the user session record and are passed
            ' to the calendar manager.
            lTimeZoneIndex = dbS.TimeZoneIndex
            lCompanyKey = dbS.CompanyKey
        End If

        ' Web.HttpContext.Current.Application is read here, so this path needs to run inside a web
        ' request.
        Dim mcm As New MobileCalendarManager(lCompanyKey, lBlockOutUser, Web.HttpContext.Current.Application, "DayMgrGetBlockoutDays", lTimeZoneIndex, 1033, False, "", "", False)
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", lCompanyKey, 0, 0)
        d.AddParameter("@CompanyOnly", u.DBBoolValue(bCompany), 0, 0)
        d.AddParameter("@UserKey", lBlockOutUser, 0, 0)
        d.AddParameter("@OfficeKey", officeKey, 0, 0)
        Dim aCalendars As Array = u.getArrayFromDataTable(d.ExecuteDataTable("spCalendarManagerGetAllCompanyCalendars"))
        Dim arCMFolders As New ArrayList

        For Each riDisplayCal As ASObject In aCalendars
            MobileCalendarManager.updateDisplayCalendar(arCMFolders, u.OverrideBlank(riDisplayCal("CMFolderKey"), 0, ""), True, riDisplayCal)
        Next

        ' The window starts one month and one day before today. A company looks back two more
        ' years and covers ten years from that start, which is about eight years ahead. A user
        ' covers one year from the start.
        Dim dStartNew As DateTime = Today.AddMonths(-1)
        Dim dFromDate As DateTime = dStartNew.AddDays(-1)
        Dim dToDate As DateTime
        If bCompany Then
            dFromDate = dFromDate.AddYears(-2)
            dToDate = dFromDate.AddYears(10)
        Else
            dToDate = dFromDate.AddYears(1)
        End If

        Dim aCalEvents As Array = mcm.getEvents(arCMFolders.ToArray, dFromDate, dToDate, True, False, False, False, True, False, False, False, False, 0, False, False)
        Dim iTimeZoneIndex As Long
        Dim iDuration As Long
        Dim dNewDate As Date

        For Each riCalEvent As ASObject In aCalEvents
            Dim aEvents As Array = DirectCast(riCalEvent("events"), Array)
            If (aEvents Is Nothing) Then Continue For
            For Each ri As ASObject In aEvents
                Dim riData As ASObject = DirectCast(ri("data"), ASObject)
                If (riData Is Nothing) Then Continue For
                ' A missing TimeZoneIndex falls back to 35 before both event ends are converted to
                ' local time.
                iTimeZoneIndex = u.OverrideBlank(riData("TimeZoneIndex"), 35, "")
                dIdleStart = f.ToLocalTime(CDate(riData("DBEventStart")), CInt(iTimeZoneIndex), -1, #1/1/1900#)
                dIdleEnd = f.ToLocalTime(CDate(riData("DBEventEnd")), CInt(iTimeZoneIndex), -1, #1/1/1900#)
                iDuration = DateDiff(DateInterval.Minute, dIdleStart, dIdleEnd)
                ' Assigning the Double quotient to a Long rounds to nearest, with ties to even. A
                ' 36-hour event (2160 minutes) gives 1.5, which becomes 2 days. A 12-hour event
                ' gives 0.5, which becomes 0 and is then raised to 1.
                iDuration = iDuration / 1440
                If iDuration <= 0 Then iDuration = 1
                ' The round trip through ToShortDateString drops the time of day, so the day range
                ' starts at midnight. Example: duration 3 from day D blocks D, D+1 and D+2.
                dIdleStart = CDate(dIdleStart.ToShortDateString)
                dIdleEnd = DateAdd(DateInterval.Day, iDuration - 1, dIdleStart)
                dNewDate = dIdleStart
                Do Until dNewDate > dIdleEnd
                    sIdleDate = dNewDate.ToShortDateString
                    ' Overlapping events can cover the same day, hence the key check before Add.
                    If Not hBlockedOut.ContainsKey(sIdleDate) Then hBlockedOut.Add(sIdleDate, sIdleDate)
                    dNewDate = DateAdd(DateInterval.Day, 1, dNewDate)
                Loop

            Next
        Next

        If bCompany Then
            mhCompanyIdleDay = hBlockedOut
        Else
            mhPersonalIdleDay = hBlockedOut
        End If
    End Sub

    ''' <summary>
    ''' This overload builds the table from an array the caller has already loaded, with no database
    ''' access. Each element is read late-bound for CalendarDate and UserKey.
    ''' </summary>
    Public Sub LoadIdleDays(ByVal lKey As Long, ByVal bCompany As Boolean, ByRef aBlockedOut() As Object)
        Dim hBlockedOut As New Hashtable
        Dim sIdleDate As String = ""
        Dim lUserKey As Long
        Dim lIdx As Long
        Dim lNewDate As Object

        hBlockedOut.Clear()
        For lIdx = 0 To aBlockedOut.Length - 1
            lNewDate = aBlockedOut(lIdx)
            ' A CalendarDate that is not eight characters long becomes an empty-string key, which
            ' no real date lookup will match.
            sIdleDate = ConvertToShortDateString(lNewDate("CalendarDate"))
            lUserKey = lNewDate("UserKey")
            If bCompany Then
                ' Company mode keeps only rows whose UserKey is -1. User mode keeps only rows
                ' belonging to lKey.
                If lUserKey = -1 Then
                    If Not hBlockedOut.ContainsKey(sIdleDate) Then hBlockedOut.Add(sIdleDate, sIdleDate)
                End If
            Else
                If lUserKey = lKey Then
                    If Not hBlockedOut.ContainsKey(sIdleDate) Then hBlockedOut.Add(sIdleDate, sIdleDate)
                End If
            End If
        Next

        If bCompany Then
            mhCompanyIdleDay = hBlockedOut
        Else
            mhPersonalIdleDay = hBlockedOut
        End If
    End Sub

    Public Sub LoadProjectWorkDays(ByVal lProjectKey As Long)
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", lProjectKey, 0, 0)
        Dim drProject As DataRow = d.ExecuteDataRow("sptProjectGet")
        ' If the project row is missing, the current week pattern is kept: the constructor's
        ' Monday–Friday default, or an earlier load.
        If drProject Is Nothing Then Exit Sub

        mabProjectWorkDay(0) = True

        mabProjectWorkDay(kSUN) = u.DBBool(drProject("WorkSun"))
        mabProjectWorkDay(kMON) = u.DBBool(drProject("WorkMon"))
        mabProjectWorkDay(kTUE) = u.DBBool(drProject("WorkTue"))
        mabProjectWorkDay(kWED) = u.DBBool(drProject("WorkWed"))
        mabProjectWorkDay(kTHU) = u.DBBool(drProject("WorkThur"))
        mabProjectWorkDay(kFRI) = u.DBBool(drProject("WorkFri"))
        mabProjectWorkDay(kSAT) = u.DBBool(drProject("WorkSat"))

        ' The raw column values are added together, so a sum of 0 means no working weekday is set.
        ' In that case Monday through Friday are switched on, and Saturday and Sunday keep their
        ' loaded values.
        Dim iTotalWorkDays As Long = u.OverrideNull(drProject("WorkSun"), 0) + u.OverrideNull(drProject("WorkMon"), 0) + u.OverrideNull(drProject("WorkTue"), 0) + u.OverrideNull(drProject("WorkWed"), 0) + u.OverrideNull(drProject("WorkThur"), 0) + u.OverrideNull(drProject("WorkFri"), 0) + u.OverrideNull(drProject("WorkSat"), 0)

        If iTotalWorkDays = 0 Then
            mabProjectWorkDay(kMON) = True
            mabProjectWorkDay(kTUE) = True
            mabProjectWorkDay(kWED) = True
            mabProjectWorkDay(kTHU) = True
            mabProjectWorkDay(kFRI) = True

        End If

    End Sub

    ''' <summary>
    ''' Copies indexes 0 through 7, so the caller's array needs at least eight elements. A pattern
    ''' with no working weekday falls back to Monday–Friday, as in the loader above.
    ''' </summary>
    Public Sub LoadProjectWorkDays(ByVal abProjectWorkDay() As Boolean)
        mabProjectWorkDay(0) = abProjectWorkDay(0)
        mabProjectWorkDay(kSUN) = abProjectWorkDay(kSUN)
        mabProjectWorkDay(kMON) = abProjectWorkDay(kMON)
        mabProjectWorkDay(kTUE) = abProjectWorkDay(kTUE)
        mabProjectWorkDay(kWED) = abProjectWorkDay(kWED)
        mabProjectWorkDay(kTHU) = abProjectWorkDay(kTHU)
        mabProjectWorkDay(kFRI) = abProjectWorkDay(kFRI)
        mabProjectWorkDay(kSAT) = abProjectWorkDay(kSAT)
        If (Not mabProjectWorkDay(kMON)) And (Not mabProjectWorkDay(kTUE)) And (Not mabProjectWorkDay(kWED)) And (Not mabProjectWorkDay(kTHU)) And (Not mabProjectWorkDay(kFRI)) And (Not mabProjectWorkDay(kSAT)) And (Not mabProjectWorkDay(kSUN)) Then
            mabProjectWorkDay(kMON) = True
            mabProjectWorkDay(kTUE) = True
            mabProjectWorkDay(kWED) = True
            mabProjectWorkDay(kTHU) = True
            mabProjectWorkDay(kFRI) = True
        End If
    End Sub

    ''' <summary>
    ''' By default the company and project checks run and the personal check does not. Each enabled
    ''' check can only turn the result false, so the day is a workday only when all three pass.
    ''' ErrMsg keeps the first failing reason, in the order company, project, user.
    ''' </summary>
    Public Function IsWorkDay(ByVal dteDate As Date, Optional ByVal bCompany As Boolean = True, Optional ByVal bProject As Boolean = True, Optional ByVal bPersonal As Boolean = False) As Boolean
        Dim bCompanyDay As Boolean
        Dim bProjectDay As Boolean
        Dim bPersonalDay As Boolean

        Dim sDate As String
        Dim iDayOfWeek As Integer

        ErrMsg = ""
        If bCompany Then
            sDate = dteDate.ToShortDateString
            If (Not mhCompanyIdleDay Is Nothing) Then
                If mhCompanyIdleDay.ContainsKey(sDate) Then
                    bCompanyDay = False
                Else
                    bCompanyDay = True
                End If
            Else
                bCompanyDay = True
            End If
        Else
            bCompanyDay = True
        End If
        If Not bCompanyDay Then ErrMsg = "This date is a company blocked out day."

        If bProject Then
            ' Weekday uses Sunday = 1, which lines up with the kSUN to kSAT indexes.
            iDayOfWeek = Weekday(dteDate)
            bProjectDay = mabProjectWorkDay(iDayOfWeek)
        Else
            bProjectDay = True
        End If
        If (Not bProjectDay) Then
            If Len(ErrMsg) = 0 Then ErrMsg = "This date is not a working day for the project."
        End If

        If bPersonal Then
            sDate = dteDate.ToShortDateString
            If (Not mhPersonalIdleDay Is Nothing) Then
                If mhPersonalIdleDay.ContainsKey(sDate) Then
                    bPersonalDay = False
                Else
                    bPersonalDay = True
                End If
            Else
                bPersonalDay = True
            End If
        Else
            bPersonalDay = True
        End If

        If Not bPersonalDay Then
            If Len(ErrMsg) = 0 Then ErrMsg = "This date is not a working day for the user."
        End If

        Return bCompanyDay And bProjectDay And bPersonalDay

    End Function

    ''' <summary>
    ''' Counts working days from dteStart to dteEnd, with both ends included. Example: Friday to
    ''' Monday on a Monday–Friday week with no blockouts loops over 4 days and returns 2. An end
    ''' before the start runs no loop and gives 0. The same date gives 1 if that day is a workday,
    ''' unless lOrigDur is 0.
    ''' </summary>
    Public Function CalcDuration(ByVal dteStart As Date, ByVal dteEnd As Date, Optional ByVal lOrigDur As Long = 1, Optional ByVal bWorkAnyDay As Boolean = False) As Long
        Dim lDurationDays As Long
        Dim lNewDur As Long
        Dim lDateDiff As Long

        If lOrigDur = 0 And dteStart = dteEnd Then
            Return 0
        End If
        lDateDiff = DateDiff(DateInterval.Day, dteStart, dteEnd)
        For lDurationDays = 0 To lDateDiff
            If bWorkAnyDay Then
                lNewDur += 1
            Else
                ' Company and project rules are applied and personal days are ignored.
                If IsWorkDay(DateAdd(DateInterval.Day, lDurationDays, dteStart), True, True, False) Then
                    lNewDur += 1
                End If
            End If
        Next lDurationDays
        Return lNewDur
    End Function

    ''' <summary>
    ''' Without a push, lDur is an inclusive duration. The start date counts as day one without
    ''' being checked, and each further day moves to the next workday in iDirection. Example: lDur 3
    ''' from Monday on a Monday–Friday week gives Wednesday. A nonzero iPush instead moves lDur
    ''' workdays, and when moving forward it moves one more workday.
    ''' </summary>
    Public Function FindNextDate(ByVal lDur As Long, ByVal dteDate As Date, ByVal iDirection As Short, ByVal iPush As Short, ByVal bWorkAnyDay As Boolean) As DateTime
        Dim lIdx As Long
        Dim dNewDate As DateTime = dteDate

        If lDur = 0 And iPush = 0 Then
            Return dNewDate
        End If

        ' A zero duration with a push moves exactly one workday in the given direction.
        If lDur = 0 And iPush = 1 Then '1 working day time.
            dNewDate = dNewDate.AddDays(iDirection)
            If Not bWorkAnyDay Then
                Do Until IsWorkDay(dNewDate, True, True, False)
                    dNewDate = dNewDate.AddDays(iDirection)
                Loop
            End If
            Return dNewDate
        End If

        If iPush = 0 Then
            If lDur = 1 Then
                Return dNewDate
            Else
                For lIdx = 2 To lDur
                    dNewDate = dNewDate.AddDays(iDirection)
                    If Not bWorkAnyDay Then
                        Do Until IsWorkDay(dNewDate, True, True, False)
                            dNewDate = dNewDate.AddDays(iDirection)
                        Loop
                    End If
                Next
                Return dNewDate
            End If
        Else
            ' Example for a push of one day: forward from Monday on a Monday–Friday week moves to
            ' Tuesday and then Wednesday. Backward from Monday moves to the previous Friday only.
            If lDur = 1 Then 'push 1 working day time (lDiff must be zero if moving backwards)
                dNewDate = dNewDate.AddDays(iDirection)
                If Not bWorkAnyDay Then
                    Do Until IsWorkDay(dNewDate, True, True, False)
                        dNewDate = dNewDate.AddDays(iDirection)
                    Loop
                End If
                If iDirection > 0 Then
                    dNewDate = dNewDate.AddDays(iDirection)
                    If Not bWorkAnyDay Then
                        Do Until IsWorkDay(dNewDate, True, True, False)
                            dNewDate = dNewDate.AddDays(iDirection)
                        Loop
                    End If
                End If
                Return dNewDate
            End If
            ' Example for a longer push: lDur 2 forward from Monday steps to Tuesday and
            ' Wednesday, and the extra forward step below ends on Thursday.
            For lIdx = 1 To lDur
                dNewDate = dNewDate.AddDays(iDirection)
                If Not bWorkAnyDay Then
                    Do Until IsWorkDay(dNewDate, True, True, False)
                        dNewDate = dNewDate.AddDays(iDirection)
                    Loop
                End If
            Next
            If iDirection > 0 Then
                dNewDate = dNewDate.AddDays(iDirection)
                If Not bWorkAnyDay Then
                    Do Until IsWorkDay(dNewDate, True, True, False)
                        dNewDate = dNewDate.AddDays(iDirection)
                    Loop
                End If
            End If
            Return dNewDate
        End If
    End Function

    ''' <summary>
    ''' Same counting as the push-free path above, but the result is returned as a short-date
    ''' string. A zero direction is treated as forward, and a duration of 0 or 1 returns the start
    ''' date unchanged.
    ''' </summary>
    Public Function FindNextDate(ByVal lDur As Long, ByVal dteDate As Date, ByVal iDirection As Short, ByVal bWorkAnyDay As Boolean) As String
        Dim lIdx As Long
        Dim dNewDate As DateTime = dteDate

        If iDirection = 0 Then iDirection = 1
        Select Case lDur
            Case 0
                Return dNewDate.ToShortDateString
            Case 1
                Return dNewDate.ToShortDateString
        End Select
        For lIdx = 2 To lDur
            dNewDate = dNewDate.AddDays(iDirection)
            If Not bWorkAnyDay Then
                Do Until IsWorkDay(dNewDate, True, True, False)
                    dNewDate = dNewDate.AddDays(iDirection)
                Loop
            End If
        Next
        Return dNewDate.ToShortDateString
    End Function

    ''' <summary>
    ''' Any direction other than 1 or -1 becomes 1. The result always moves at least one day, even
    ''' when the start date is already a workday.
    ''' </summary>
    Public Function FindNextWorkDate(ByVal dteDate As Date, ByVal iDirection As Integer) As String
        If (iDirection <> 1) And (iDirection <> -1) Then
            iDirection = 1
        End If

        Dim dNextDate As Date = dteDate

        dNextDate = dNextDate.AddDays(iDirection)
        Do Until IsWorkDay(dNextDate, True, True, False)
            dNextDate = dNextDate.AddDays(iDirection)
        Loop

        Return dNextDate.ToShortDateString()
    End Function

    ''' <summary>
    ''' First moves the start forward until it reaches a workday. The forward move happens only when
    ''' lDirection is 1, and it is capped at 500 checks. This step runs even when bWorkAnyDay is
    ''' True, unless skipInitialWorkDayCheck is set. The method then steps a day or a week at a time
    ''' and counts only landings on workdays until lMoveBy steps are counted. A non-positive lMoveBy
    ''' skips the counting loop.
    ''' </summary>
    Public Function MoveDate(ByVal dteDate As DateTime, ByVal lMoveBy As Integer, Optional ByVal lDirection As Short = 1, Optional ByVal bWorkAnyDay As Boolean = False, Optional ByVal bMoveByWeeks As Boolean = False, Optional ByVal skipInitialWorkDayCheck As Boolean = False) As String
        Dim dNewDate As DateTime = dteDate
        Dim lMoved As Long
        If lMoveBy = 0 Then
            Return dNewDate.ToShortDateString
        End If
        Dim iCheckNumber As Integer = 0
        If Not skipInitialWorkDayCheck Then
            Do Until IsWorkDay(dNewDate, True, True, False) Or iCheckNumber >= 500
                If lDirection = 1 Then
                    If bMoveByWeeks Then
                        dNewDate = dNewDate.AddDays(7)
                    Else
                        dNewDate = dNewDate.AddDays(1)
                    End If
                End If
                iCheckNumber += 1
            Loop
        End If

        lMoved = 0
        Do Until lMoved >= lMoveBy
            ' Any lDirection other than 1 steps backward here. In the initial check above, such a
            ' value leaves the date unchanged.
            If lDirection = 1 Then
                If bMoveByWeeks Then
                    dNewDate = dNewDate.AddDays(7)
                Else
                    dNewDate = dNewDate.AddDays(1)
                End If
            Else
                If bMoveByWeeks Then
                    dNewDate = dNewDate.AddDays(-7)
                Else
                    dNewDate = dNewDate.AddDays(-1)
                End If
            End If
            If Not bWorkAnyDay Then
                ' When moving by weeks, a landing on a non-workday is stepped past without being
                ' counted, so the result keeps the original weekday.
                If IsWorkDay(dNewDate, True, True, False) Then
                    lMoved += 1
                End If
            Else
                lMoved += 1
            End If
        Loop

        Return dNewDate.ToShortDateString

    End Function

    ''' <summary>
    ''' True only for a personal blocked-out date that is not also a company blocked-out date and
    ''' falls Monday to Friday on the calendar. The project week pattern plays no part. Both tables
    ''' must be loaded before this is called.
    ''' </summary>
    Public Function IsPersonalDayOff(ByVal CurrDate As Date) As Boolean
        Dim CurrDateStr As String = CurrDate.ToShortDateString
        Dim iDayOfWeek As Integer

        If mhPersonalIdleDay.ContainsKey(CurrDateStr) And Not mhCompanyIdleDay.ContainsKey(CurrDateStr) Then
            iDayOfWeek = CurrDate.DayOfWeek
            If iDayOfWeek <> DayOfWeek.Saturday And iDayOfWeek <> DayOfWeek.Sunday Then
                Return True
            End If
        End If
        Return False
    End Function

    Private Function ConvertToShortDateString(ByVal sDate As String) As String
        Dim sNewDate As String = ""
        Dim dNewDate As Date

        ' Expects year, month and day digits. The value is rebuilt as MM/dd/yyyy and parsed with
        ' the invariant culture, then formatted as a current-culture short date so it matches the
        ' keys IsWorkDay looks up. Digits that do not form a valid date throw from ParseExact.
        If (Len(sDate) <> 8) Then Return sNewDate
        sNewDate = sDate.Substring(4, 2) & "/" & sDate.Substring(6, 2) & "/" & sDate.Substring(0, 4)
        dNewDate = Date.ParseExact(sNewDate, "MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)
        sNewDate = dNewDate.ToShortDateString
        Return sNewDate

    End Function

    Public Sub New(ByVal sConn As String)
        ' Replaces the instance created by the field initializer with one built from the given
        ' connection string.
        d = New DAL(sConn)
        d.AutoCloseConnection = True
        mabProjectWorkDay(kSUN) = False
        mabProjectWorkDay(kMON) = True
        mabProjectWorkDay(kTUE) = True
        mabProjectWorkDay(kWED) = True
        mabProjectWorkDay(kTHU) = True
        mabProjectWorkDay(kFRI) = True
        mabProjectWorkDay(kSAT) = False

    End Sub

    Public Sub New()
        mabProjectWorkDay(kSUN) = False
        mabProjectWorkDay(kMON) = True
        mabProjectWorkDay(kTUE) = True
        mabProjectWorkDay(kWED) = True
        mabProjectWorkDay(kTHU) = True
        mabProjectWorkDay(kFRI) = True
        mabProjectWorkDay(kSAT) = False
    End Sub

    ''' <summary>
    ''' Loads only the sources whose key is positive. Company days are read with no office filter.
    ''' The project pattern overrides the Monday–Friday default that the parameterless constructor
    ''' sets first.
    ''' </summary>
    Public Sub New(ByVal lCompanyKey As Long, ByVal lProjectKey As Long, ByVal lUserKey As Long)
        Me.New()
        If lCompanyKey > 0 Then
            LoadIdleDays(lCompanyKey, True, 0)
        End If
        If lProjectKey > 0 Then
            LoadProjectWorkDays(lProjectKey)
        End If
        If lUserKey > 0 Then
            LoadIdleDays(lUserKey, False, 0)
        End If
    End Sub

End Class
