' Serves the mobile timer requests, picking the action from methodName: listing the user's active
' timers, loading or creating a timer, saving a timer and optionally turning it into a time entry,
' pausing or resuming, and deleting. Every request loads the company time options first, because
' updateTimer checks them before converting a timer. All database calls share the page's d
' parameter collection, so each call clears it before adding its own parameters. Loading and
' deleting first check that the timer is in the current user's timer list.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Data

Public Class Timers
    Inherits GALTEVIO.Framework.MobilePage

    Protected rv As DataRowView
    Protected listID As String = "TimeSheet"
    ''' <summary>
    ''' Only toggleTimer writes this field, with the key returned by sptTimerUpdate; updateTimer and
    ''' loadTimer declare local variables of the same name instead.
    ''' </summary>
    Protected mlTimerKey As Long
    Protected editStatus As ASObject
    ''' <summary>
    ''' Set by getTimeSettings; a nonzero value makes updateTimer reject a conversion that lacks a
    ''' project and task, or a service.
    ''' </summary>
    Protected miRequireProjectOnTime As Short
    Protected miRequireServiceOnTime As Short
    Protected miShowServiceOnTime As Short
    Protected mlTimeSheetKey As Long
    Protected msReturnData As String = ""

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' If initRequest fails, the session and time settings are never loaded and no action runs.
        If Not initRequest(True) Then Exit Sub
        loadSession()

        ' Must run before the dispatch below, since updateTimer reads the require flags it sets.
        getTimeSettings()

        ' A method name not listed here does nothing. activeTimers only fills dv and does not call
        ' sendResponse here, while loadTimer(True) sends its own response.
        Select Case methodName
            Case "activeTimers"
                d.removeParameters()
                d.addParameter("@UserKey", userKey)
                dv = d.executeDataView("sptTimerGetList")
            Case "loadTimer"
                loadTimer(True)
            Case "updateTimer"
                updateTimer()
                sendResponse()
            Case "toggleTimer"
                toggleTimer()
                sendResponse()
            Case "deleteTimer"
                deleteTimer()
                sendResponse()
        End Select
    End Sub

#Region " Timers "
    Private Sub updateTimer()
        d.removeParameters()
        ' A blank TimerKey becomes 0. The procedure's ReturnValue supplies the saved timer's key,
        ' which is tested below.
        d.addParameter("@TimerKey", u.OverrideBlank(parms("TimerKey"), 0))
        d.addParameter("@CompanyKey", companyKey)
        d.addParameter("@UserKey", userKey)
        d.addParameter("@ProjectKey", u.DBValue(u.OverrideBlank(parms("ProjectKey"), 0)))
        ' The task here comes from the BudgetTaskKey parameter, whereas toggleTimer reads TaskKey.
        d.addParameter("@TaskKey", u.DBValue(u.OverrideBlank(parms("BudgetTaskKey"), 0)))
        d.addParameter("@DetailTaskKey", u.DBValue(u.OverrideBlank(parms("DetailTaskKey"), 0)))
        d.addParameter("@TaskUserKey", u.DBValue(u.OverrideBlank(parms("TaskUserKey"), 0)))
        d.addParameter("@ServiceKey", u.DBValue(u.OverrideBlank(parms("ServiceKey"), 0)))
        ' A blank RateLevel defaults to 1.
        d.addParameter("@RateLevel", u.OverrideBlank(parms("RateLevel"), 1))
        d.addParameter("@Comments", u.DBValue(parms("Comments")))
        d.addParameter("@Paused", u.DBValue(parms("Paused")))
        d.ExecNonQuery("sptTimerUpdate")

        ' Conversion is considered only when the save returned a positive timer key.
        If d.ReturnValue > 0 Then
            Dim mlTimerKey As Long
            mlTimerKey = d.ReturnValue

            Dim row As DataRow
            Dim timeEntry As New ASObject
            Dim time As New GALTEVIO.Modules.Timesheet.Timesheet

            ' The timer is re-read from the database so that validation and the time entry use the
            ' stored values, not the request values.
            If u.OverrideBlank(parms("MakeTimeEntry"), 0) = 1 Then
                d.removeParameters()
                d.addParameter("@TimerKey", mlTimerKey)
                row = d.executeDataRow("sptTimerGet")

                ' Checks run in the order project, task, service. The first failure adds a single
                ' error and exits, which leaves the timer undeleted.
                If miRequireProjectOnTime > 0 Then
                    If u.OverrideBlank(row("ProjectKey"), 0) = 0 Then
                        appendError("A Project is required")
                        Exit Sub
                    End If
                    If u.OverrideBlank(row("BudgetTaskKey"), 0) = 0 Then
                        appendError("A Task is required")
                        Exit Sub
                    End If
                End If
                If miRequireServiceOnTime > 0 Then
                    If u.OverrideBlank(row("ServiceKey"), 0) = 0 Then
                        appendError("A Service is required")
                        Exit Sub
                    End If
                End If

                ' Both times are converted with the user's time zone index, and WorkDate is taken
                ' from the local start, so the entry is dated by the user's day.
                Dim dStart As Date = f.ToLocalTime(row("StartTime"), s.TimeZoneIndex)
                Dim dEnd As Date = f.ToLocalTime(row("EndTime"), s.TimeZoneIndex)
                timeEntry.Add("ProjectKey", u.OverrideBlank(row("ProjectKey"), 0))
                timeEntry.Add("ProjectNumber", row("ProjectNumber"))
                timeEntry.Add("ProjectName", row("ProjectName"))
                timeEntry.Add("TaskKey", u.OverrideBlank(row("BudgetTaskKey"), 0))
                timeEntry.Add("TaskID", row("BudgetTaskID"))
                timeEntry.Add("TaskName", row("BudgetTaskName"))
                timeEntry.Add("TimeKey", "-")
                timeEntry.Add("ActualHours", u.OverrideBlank(row("ActualHours"), 0.0, "", 2))
                timeEntry.Add("ServiceKey", u.OverrideBlank(row("ServiceKey"), 0))
                timeEntry.Add("Comments", row("Comments"))
                timeEntry.Add("StartTime", dStart)
                timeEntry.Add("EndTime", dEnd)
                timeEntry.Add("WorkDate", dStart.ToShortDateString)

                ' The entry travels inside ro as the timeEntry parameter, with timesheetKey 0 and
                ' empty firstUpdate and updateColumn values.
                ro.clearParams()
                ro.addParam("firstUpdate", "")
                ro.addParam("timesheetKey", 0)
                ro.addParam("userKey", userKey)
                ro.addParam("updateColumn", "")
                ro.addParam("timeEntry", timeEntry)

                ' The returned object replaces timeEntry. An "errors" member that is not Nothing
                ' means the entry was rejected.
                timeEntry = time.updateTimeEntry(ro)
                If timeEntry("errors") Is Nothing Then
                    ' When CompleteTask is 1, the task key from the timer row is marked complete
                    ' as of today.
                    If u.OverrideBlank(parms("CompleteTask"), 0) = 1 Then
                        d.removeParameters()
                        d.addParameter("@TaskKey", u.OverrideBlank(row("TaskKey"), 0))
                        d.addParameter("@UserKey", userKey)
                        d.addParameter("@CompleteDate", Today)
                        d.addParameter("@ProjectKey", SqlDbType.Int, ParameterDirection.Output)
                        d.addParameter("@PercComp", SqlDbType.Int, ParameterDirection.Output)
                        d.ExecNonQuery("sptTaskSetComplete")
                    End If
                    ' The timer is deleted only after a successful conversion, so a rejected entry
                    ' leaves the timer in place for another attempt.
                    d.removeParameters()
                    d.addParameter("@TimerKey", u.OverrideBlank(row("TimerKey"), 0))
                    d.ExecNonQuery("sptTimerDelete")
                Else
                    ' Each error's message is added to the response. For example, two errors
                    ' produce two appended messages.
                    For x As Integer = 0 To (timeEntry("errors").count - 1)
                        appendError(timeEntry("errors")(x)("message"))
                    Next
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Falls back to newTimer when the key is 0, is not in the user's list, or sptTimerGet returns
    ''' nothing. The result is "" after sending JSON; otherwise it is oResponse serialized.
    ''' </summary>
    Protected Function loadTimer(Optional ByVal sendJSON As Boolean = False) As String
        Dim mlTimerKey As Long = u.OverrideBlank(parms("TimerKey"), 0)

        If mlTimerKey = 0 OrElse Not timerBelongsToUser(mlTimerKey) Then
            Return newTimer(sendJSON)
        Else
            d.removeParameters()
            d.addParameter("@TimerKey", u.OverrideBlank(parms("TimerKey"), 0))
            dt = d.executeDataTable("sptTimerGet")

            If d.Populated Then
                ' StartTime is converted to local time inside the table before the row becomes the
                ' response's timer object.
                dt.Rows(0)("StartTime") = f.ToLocalTime(dt.Rows(0)("StartTime"), s.TimeZoneIndex)
                data("timer") = getASObjectFromDataRow(dt.Rows(0))
            Else
                Return newTimer(sendJSON)
            End If
        End If

        If sendJSON Then
            ' just send the response as json.
            sendResponse()
            Return ""
        Else
            ' return data as a serialized ASObject
            Return SerializeASObject(oResponse)
        End If
    End Function
    ''' <summary>
    ''' Builds an unsaved timer from the request defaults, which the client receives as
    ''' data("timer").
    ''' </summary>
    Private Function newTimer(Optional ByVal sendJSON As Boolean = False) As String
        Dim timer As New ASObject
        Dim timeEntry As New TimeEntry

        ' default user to logged in user unless assigning to user
        If u.OverrideBlank(parms("TaskUserKey"), 0) = 0 Then timer("UserKey") = userKey

        timeEntry.setDefaults(parms, timer)
        ' Forced to 1 after setDefaults, so a new timer always starts paused.
        timer("Paused") = 1

        data("timer") = timer

        If sendJSON Then
            ' just send the response as json.
            sendResponse()
            Return ""
        Else
            ' return data as a serialized ASObject
            Return SerializeASObject(oResponse)
        End If
    End Function
    ''' <summary>
    ''' Without a TimerKey, this first saves a new timer from the request (task from TaskKey) and
    ''' keeps the returned key in mlTimerKey, then applies the Paused value. With a key, it only
    ''' applies Paused to that timer.
    ''' </summary>
    Public Sub toggleTimer()
        If u.OverrideBlank(parms("TimerKey"), 0) = 0 Then
            d.removeParameters()
            d.addParameter("@TimerKey", u.OverrideBlank(parms("TimerKey"), 0))
            d.addParameter("@CompanyKey", companyKey)
            d.addParameter("@UserKey", userKey)
            d.addParameter("@ProjectKey", u.DBValue(u.OverrideBlank(parms("ProjectKey"), 0)))
            d.addParameter("@TaskKey", u.DBValue(u.OverrideBlank(parms("TaskKey"), 0)))
            d.addParameter("@DetailTaskKey", u.DBValue(u.OverrideBlank(parms("DetailTaskKey"), 0)))
            d.addParameter("@TaskUserKey", u.DBValue(u.OverrideBlank(parms("TaskUserKey"), 0)))
            d.addParameter("@ServiceKey", u.DBValue(u.OverrideBlank(parms("ServiceKey"), 0)))
            d.addParameter("@RateLevel", u.OverrideBlank(parms("RateLevel"), 1))
            d.addParameter("@Comments", u.DBValue(parms("Comments")))
            d.addParameter("@Paused", u.DBValue(parms("Paused")))
            d.ExecNonQuery("sptTimerUpdate")
            mlTimerKey = d.ReturnValue

            d.removeParameters(False)
            d.addParameter("@TimerKey", mlTimerKey)
            ' Paused is passed as received, without the DBValue wrapping used when saving.
            d.addParameter("@Paused", parms("Paused"))
            d.ExecNonQuery("sptTimerPause")
        Else
            d.removeParameters(False)
            d.addParameter("@TimerKey", parms("TimerKey"))
            d.addParameter("@Paused", parms("Paused"))
            d.ExecNonQuery("sptTimerPause")
        End If
    End Sub
    Public Sub deleteTimer()
        ' A key that is not in the user's list makes this exit without deleting and without adding
        ' an error.
        If Not timerBelongsToUser(u.OverrideBlank(parms("TimerKey"), 0)) Then Exit Sub
        d.removeParameters()
        d.addParameter("@TimerKey", u.OverrideBlank(parms("TimerKey"), 0))
        d.ExecNonQuery("sptTimerDelete")
    End Sub
    ''' <summary>
    ''' Fetches the user's whole timer list and scans it in order; a null TimerKey compares as 0. A
    ''' list of Nothing gives False.
    ''' </summary>
    Private Function timerBelongsToUser(ByVal timerKey As Long) As Boolean
        d.removeParameters()
        d.addParameter("@UserKey", userKey)
        Dim timerList As DataView = d.executeDataView("sptTimerGetList")
        If timerList Is Nothing Then Return False
        For Each r As DataRowView In timerList
            If CLng(u.OverrideBlank(r("TimerKey"), 0)) = timerKey Then Return True
        Next
        Return False
    End Function
#End Region

#Region " Get Options "
    ''' <summary>
    ''' Reads the company's time options; null columns become 0, which leaves the corresponding
    ''' requirement off.
    ''' </summary>
    Private Sub getTimeSettings()
        d.removeParameters()
        d.addParameter("@CompanyKey", companyKey)

        row = d.executeDataRow("sptTimeOptionGet")

        miRequireProjectOnTime = u.OverrideNull(row("ReqProjectOnTime"), 0)
        miRequireServiceOnTime = u.OverrideNull(row("ReqServiceOnTime"), 0)
        miShowServiceOnTime = u.OverrideNull(row("ShowServicesOnGrid"), 0)
    End Sub
#End Region

End Class
