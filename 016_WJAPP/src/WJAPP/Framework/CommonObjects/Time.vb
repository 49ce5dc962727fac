' Server handlers for the time-sheet screen and its phone variant. loadTimeSheet returns the setup
' a sheet needs: settings, the user's defaults and whether the caller approves. getData returns
' the entries, dates, locked days and rights for a week, a date range or a stored sheet. Both
' follow the same order: initRequest, an access check, resolving the target user, aligning the
' start date to the first day of the week, then, when TimeSheetKey is given, replacing the user
' and range with the stored sheet's and re-checking access. Results go into the shared data and
' response objects and are returned through setResponse, with failures returning early.
Imports System.Web
Imports WJFramework
Imports GALTEVIO.Framework.CommonObjects
Imports com.TheSilentGroup.Fluorine
Imports WJAPI
Imports WJRpt
Imports Aspose.Pdf


Namespace WJAPP.Framework.CommonObjects
    Partial Public Class Time
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

        REM "GLOBALS"
        Private Const SETTINGS_GROUP As String = "timeEntry"
        ' The task-completion steps reach the handler's Functions (f) under these names.
        Private ReadOnly project As GALTEVIO.Framework.Functions = f, projects As GALTEVIO.Framework.Functions = f


        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Right identifier this handler hands to its base class through the override.
        ''' </summary>
        Protected Overrides ReadOnly Property actionRightID() As String
            Get
                Return "billingusetimesheet"
            End Get
        End Property


        ''' <summary>
        ''' Reads the "source" parameter, then "Source", and uses a fixed label when both are blank.
        ''' </summary>
        Private Function setSource() As String
            Return u.OverrideBlank(parms("source"), u.OverrideBlank(parms("Source"), "Not Specified - Platinum"))
        End Function

        ''' <summary>
        ''' Returns the setup for the time-sheet form, without the entries. These are the packaged
        ''' settings and rights, the target user's row and default service, the stored sheet when
        ''' TimeSheetKey is given, and whether the caller approves that user's time.
        ''' </summary>
        Public Function loadTimeSheet(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            If Not checkAccess("CLIENT", 0, "", True, False, False, "") Then Return setResponseAccessDenied()

            ' Comparing an Int64 with Nothing compares it with 0, so a blank or zero UserKey falls
            ' back to the logged-in user.
            Dim userKey As Int64 = u.OverrideBlank(parms("UserKey"), 0L, "")
            If userKey = Nothing Then userKey = Me.userKey
            If Not userCanAccessTime(userKey, False) Then Return setResponseAccessDenied()

            Dim user As DataRow = f.GetUserRow(userKey)
            ' Error -998 covers a user key with no user row; the response still goes out through
            ' setResponse rather than as an access denial.
            If user Is Nothing Then appendError("-998", "row", "", "") : Return setResponse()

            data("user") = u.getASObjectFromDataRow(user, False)
            ' load setting groups and defaults
            packageSetup(data, "timeSheetViewMode", "useTime,adminUserSettings,accteditanytime,timealltasks,billingeditanyone,billingeditusersiapprove,billingtimesheetunapprove,billingviewalltime,billingviewusersiapprove",
             "RequireCommentsOnTime,UseMilitaryTime,ReqProjectOnTime,ReqServiceOnTime,ShowServicesOnGrid,TimeSheetPeriod,AllowOverlap,TimesheetCertify,CertifyMessage,TimerInterval,TimerRounding,ShowProjectManager,UseTimeOnDeliverables,TrackOvertime",
             SETTINGS_GROUP, "")

            Dim allowOverlap As Boolean = u.DBBool(u.OverrideBlank(data("init")("prefs")("AllowOverlap"), 0, ""))
            ' login user, use some prefs from the employee record to set us up.
            Dim projectsDefault As Boolean = u.DBBool(u.OverrideBlank(data("init")("session")(SETTINGS_GROUP)("DefaultProjects"), 1, ""))
            Dim actionLogDefault As Boolean = u.DBBool(u.OverrideBlank(data("init")("session")(SETTINGS_GROUP)("DefaultSystemLog"), 1, ""))

            ' The per-user RequireUserTimeDetails flag is copied into the prefs so the client sees
            ' it with the other settings; a null becomes 0.
            data("init")("prefs")("RequireUserTimeDetails") = u.OverrideNull(user("RequireUserTimeDetails"), 0)

            ' Compares the caller with the target user's TimeApprover, so it is set for a user
            ' viewing someone they approve as well as for one who approves their own time.
            If Me.userKey = u.OverrideNull(user("TimeApprover"), 0) Then data("selfApprove") = True
            Dim timeSheetKey As Int64 = u.OverrideBlank(parms("TimeSheetKey"), 0, "")

            Dim numDays As Integer = u.OverrideBlank(parms("NumberOfDays"), 0, "")

            Dim startDate As DateTime
            If Not parms("StartDate") Is Nothing Then
                startDate = parms("StartDate")
            Else
                startDate = Me.Today
            End If

            Dim endDate As DateTime
            Dim firstDOW As System.DayOfWeek = getFirstDayOfWeek()

            ' Without a day count a one-week view is assumed and the start is moved to the first
            ' day of the week. For example, with Monday (1) first and a Wednesday (3) start it
            ' adds -2 days. A Sunday (0) start adds +1 and lands on the following Monday, because
            ' there is no rollback here as in getData.
            If numDays = 0 Then
                numDays = 7
                If startDate.DayOfWeek <> firstDOW Then
                    startDate = startDate.AddDays(firstDOW - startDate.DayOfWeek)
                End If
            End If

            If Not parms("EndDate") Is Nothing Then
                endDate = parms("EndDate")
            Else
                ' The end date is inclusive: a Monday start with 7 days gives Monday + 6 = Sunday.
                endDate = startDate.AddDays(numDays - 1)
            End If
            Dim retValue As ASObject

            ' if we already have a timesheet load it
            If timeSheetKey > 0 Then
                ' A stored sheet is checked against its own key and then replaces the requested
                ' range and user, so the dates computed above only matter when no sheet is given.
                If Not checkAccess("tTimesheet", timeSheetKey, "", True, False, False, "") Then Return setResponseAccessDenied()
                d.RemoveParameters(False)
                d.AddParameter("@TimeSheetKey", timeSheetKey, 0, 0)
                retValue = getASObjectFromDataRow(d.ExecuteDataRow("sptTimeSheetGet"), False)
                If retValue Is Nothing Then appendError("-407", "row", "", "") : Return setResponse()
                startDate = retValue("StartDate")
                endDate = retValue("EndDate")
                userKey = u.OverrideBlank(retValue("UserKey"), 0, "")
                ' Access is checked again for the sheet's owner, who can differ from the requested
                ' user.
                If Not userCanAccessTime(userKey, False) Then Return setResponseAccessDenied()
                user = f.GetUserRow(userKey)
                If user Is Nothing Then appendError("-998", "row", "", "") : Return setResponse()
                response("timeSheet") = retValue
            End If

            Dim usersDefaults = New ASObject()


            ' Null defaults become service 0 and rate level 1; the description and code are looked
            ' up only for a positive service key.
            usersDefaults("ServiceKey") = u.OverrideNull(user("DefaultServiceKey"), 0)
            usersDefaults("RateLevel") = u.OverrideNull(user("RateLevel"), 1)
            If usersDefaults("ServiceKey") > 0 Then
                usersDefaults("ServiceDescription") = f.GetServiceDescription(usersDefaults("ServiceKey"), "")
                usersDefaults("ServiceCode") = u.OverrideBlank(user("ServiceCode"))
            End If

            usersDefaults("MonthlyCost") = u.OverrideNull(user("MonthlyCost"), 0)
            response("userDefaults") = usersDefaults
            ' set whether we can approve the timesheet
            If userKey <> Me.userKey Then
                If u.OverrideBlank(user("TimeApprover"), 0, "") = Me.userKey _
                 Or u.OverrideBlank(user("TimeApproverBackupApprover"), 0, "") = Me.userKey Then
                    response("isApprover") = True
                Else
                    response("isApprover") = False
                End If
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the time entries for a stored sheet or a user and date range, shaped for the web
        ''' grid or the phone. It also returns the dates, the locked days and, for a stored sheet,
        ''' the edit, approve, submit and unapprove flags. rawTimeOnly returns just the table of
        ''' entries and skips the shaping, locks and defaults.
        ''' </summary>
        Public Overrides Function getData(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim phone As Boolean = u.OverrideBlank(parms("phone"), False, "")
            Dim userKey As Int64 = u.OverrideBlank(parms("UserKey"), 0L, "")
            If userKey = Nothing Then userKey = Me.userKey
            Dim rawTimeOnly As Boolean = u.OverrideBlank(parms("rawTimeOnly"), False, "")

            ' Access is first checked for the requested user; a stored sheet can later switch to
            ' its owner and re-check.
            If Not userCanAccessTime(userKey, False) Then Return setResponseAccessDenied()

            Dim user As DataRow = f.GetUserRow(userKey)

            ' for admin users
            Dim doAdmin As Boolean = False
            ' specifically for selfApprove (when they are approving own time sheet
            If permissions.Admin Then
                doAdmin = True
            End If

            If user Is Nothing Then appendError("-998", "row", "", "") : Return setResponse()

            Dim allowOverlap As Boolean
            Dim projectsDefault As Boolean
            Dim actionLogDefault As Boolean

            ' The phone posts its settings fresh on each call. When loaded("loaded") is false it
            ' runs the full packageSetup; otherwise it reads only AllowOverlap and the group
            ' settings. If the group settings are missing, both default flags keep their Boolean
            ' default of False.
            If phone Then
                ' for phone time we let the app post the login parms fresh in case users settings change
                ' on the device. 
                If Not loaded("loaded") Then
                    packageSetup(data, "", "useTime,adminUserSettings,timealltasks,timeallservices,billingviewalltime,billingeditanyone,billingeditusersiapprove",
                        "RequireCommentsOnTime,UseMilitaryTime,ReqProjectOnTime,ReqServiceOnTime,ShowServicesOnGrid,TimeSheetPeriod,AllowOverlap,UseTimeOnDeliverables", SETTINGS_GROUP, "")
                    allowOverlap = u.DBBool(u.OverrideBlank(data("init")("prefs")("AllowOverlap"), 0, ""))
                    projectsDefault = u.DBBool(u.OverrideBlank(data("init")("session")(SETTINGS_GROUP)("DefaultProjects"), 1, ""))
                    actionLogDefault = u.DBBool(u.OverrideBlank(data("init")("session")(SETTINGS_GROUP)("DefaultSystemLog"), 1, ""))
                    data("init")("prefs")("RequireUserTimeDetails") = u.OverrideNull(user("RequireUserTimeDetails"), 0)
                Else
                    Dim prefs As ASObject = loadPreferences("AllowOverlap")
                    allowOverlap = u.DBBool(u.OverrideBlank(prefs("AllowOverlap"), False, ""))

                    Dim obj As ASObject = getGroupSettings(SETTINGS_GROUP)
                    If Not obj Is Nothing Then
                        If Not obj(SETTINGS_GROUP) Is Nothing Then
                            projectsDefault = u.DBBool(u.OverrideBlank(obj(SETTINGS_GROUP)("DefaultProjects"), 1, ""))
                            actionLogDefault = u.DBBool(u.OverrideBlank(obj(SETTINGS_GROUP)("DefaultSystemLog"), 1, ""))
                        End If
                    End If
                End If
            Else
                ' for Time Sheet Entry all login parms were loaded when the form loaded so we save a trip to the server.
                ' we wouldn't want to change them as the user works.  Show what they started with.
                Dim prefs As ASObject = loadPreferences("AllowOverlap")
                allowOverlap = u.DBBool(u.OverrideBlank(prefs("AllowOverlap"), False, ""))

                ' The web grid sends the remembered-choice flags it received at form load, so a
                ' blank parameter means False here, whereas the packaged session settings default
                ' to 1.
                projectsDefault = u.OverrideBlank(parms("DefaultProjects"), False, "")
                actionLogDefault = u.OverrideBlank(parms("DefaultSystemLog"), False, "")
            End If

            Dim timeSheetKey As Int64 = u.OverrideBlank(parms("TimeSheetKey"), 0, "")

            Dim numDays As Integer = u.OverrideBlank(parms("NumberOfDays"), 0, "")
            ' default to monday start for calcs
            Dim firstDOW As System.DayOfWeek = getFirstDayOfWeek()

            Dim startDate As DateTime
            If Not parms("StartDate") Is Nothing Then
                startDate = parms("StartDate")
            Else
                startDate = Me.Today
            End If
            ' hideWeekend only reaches TimeEntryList; the phone list ignores it.
            Dim hideWeekend As Boolean = u.DBBool(u.OverrideBlank(parms("hideWeekend"), 0, ""))

            ' Same alignment as in loadTimeSheet, with a correction when the shift moved forward.
            ' A requested Sunday with Monday first becomes the next Monday (+1 day). DateDiff from
            ' the requested date to it is then 1, which is greater than 0, so 7 days are taken
            ' off. The result is the Monday of the week that holds the Sunday.
            If numDays = 0 Then
                numDays = 7
                If startDate.DayOfWeek <> firstDOW Then
                    startDate = startDate.AddDays(firstDOW - startDate.DayOfWeek)
                    ' fix for week rollback.  When we hit the prev button before end of month on week date selectors.
                    If Not parms("StartDate") Is Nothing Then
                        Dim numDaysBack As Int64 = DateDiff(DateInterval.Day, parms("StartDate"), startDate)
                        ' not sure why this is negative instead of positive
                        If numDaysBack > 0 Then
                            startDate = startDate.AddDays(-7)
                        End If
                    End If
                End If
            End If

            Dim endDate As DateTime
            If Not parms("EndDate") Is Nothing Then
                endDate = parms("EndDate")
            Else
                endDate = startDate.AddDays(numDays - 1)
            End If

            ' These keep the requested range; a stored sheet replaces startDate and endDate
            ' further down, so the entries and lock lookups use the sheet's own range.
            data("startDate") = startDate
            data("endDate") = endDate

            ' canEditAnyTime is passed to TimeEntryList and also turns off the locked-day report
            ' further down.
            Dim canEditAnyTime As Boolean = hasRight("accteditanytime", True)
            Dim canViewAnyTime As Boolean = hasRight("billingviewalltime", True)

            ' Read below for the user and range the entries are loaded for: the sheet's owner and
            ' range when a sheet is loaded, otherwise the requested ones.
            Dim locks As Hashtable

            ''''''''''''''''''''''
            ' do the load
            Dim retValue As ASObject
            Dim timeEntries As IEntryList
            Dim selfApprove As Boolean

            If timeSheetKey > 0 Then
                If Not checkAccess("tTimesheet", timeSheetKey, "", True, False, False, "") Then Return setResponseAccessDenied()
                d.RemoveParameters(False)
                d.AddParameter("@TimeSheetKey", timeSheetKey, 0, 0)
                retValue = getASObjectFromDataRow(d.ExecuteDataRow("sptTimeSheetGet"), False)
                If retValue Is Nothing Then appendError("-407", "row", "", "") : Return setResponse()
                ' The owner is kept apart from userKey because userKey is replaced just below when
                ' the caller opens someone else's sheet.
                Dim sheetUserKey As Int64 = retValue("UserKey")
                startDate = retValue("StartDate")
                endDate = retValue("EndDate")
                If u.OverrideBlank(retValue("UserKey"), 0, "") <> userKey Then
                    ' if user key is X then time X is authorized to impersonate the page is being used to edit someone
                    ' elses time.  get their row so we can properly calculate rights
                    userKey = retValue("UserKey")
                    user = f.GetUserRow(userKey)

                    If user Is Nothing Then appendError("-998", "row", "", "") : Return setResponse()
                End If
                ' Locks are read for the sheet owner and the sheet's range, after both were
                ' swapped in.
                locks = getLockedDays(allowOverlap, userKey, startDate, endDate)
                ' set whether we can approve the timesheet
                If sheetUserKey <> Me.userKey Then
                    If u.OverrideBlank(user("TimeApprover"), 0, "") = Me.userKey _
                     Or u.OverrideBlank(user("TimeApproverBackupApprover"), 0, "") = Me.userKey Then
                        selfApprove = True
                    Else
                        selfApprove = False
                    End If
                End If
                If Not selfApprove Then
                    ' what you can't approve your own timesheet there are complications
                    If Not userCanAccessTime(userKey, False) Then Return setResponseAccessDenied()
                End If
                ' push rights down based on status of the time sheet.
                ' these rights are granted to "me" (the logged in user) if I'm giving my own time sheet, or submitting it to someone else.
                ' even though I may also have those rights (because I'm also an admin for example), but if I'm giving it to myself then they
                ' are my backups grants for the time sheet status -- do NOT use the user rights loaded with the login package and the stored procedure.
                If retValue("Status") < 4 Then
                    ' userKey is the sheet owner here, so this branch is the caller's own sheet,
                    ' which is always editable. The approve check uses the BackupApprover column,
                    ' unlike the other branches.
                    If userKey = Me.userKey Then

                        retValue("canEdit") = True
                        If u.OverrideBlank(user("TimeApprover"), 0, "") = Me.userKey _
                            Or u.OverrideBlank(user("BackupApprover"), 0, "") = Me.userKey Then
                            retValue("canApprove") = True
                        End If
                    Else
                        ' actually getting it from a team member, so we grant backups based on whether were boss or his backup
                        If u.OverrideBlank(user("TimeApprover"), 0, "") = Me.userKey _
                            Or u.OverrideBlank(user("TimeApproverBackupApprover"), 0, "") = Me.userKey Then
                            retValue("canApprove") = True
                        End If
                        ' And binds tighter than Or in VB, so this reads as billingeditanyone Or
                        ' (billingeditusersiapprove And selfApprove). Both hasRight calls run
                        ' because Or and And do not short-circuit.
                        If (hasRight("billingeditanyone", True) Or hasRight("billingeditusersiapprove", True) And selfApprove) Then retValue("canEdit") = True
                        If doAdmin Then retValue("canApprove") = True
                    End If
                    ' backups or resubmit can submit and resubmit
                    ' both can edit, submit and approve
                    If u.OverrideBlank(user("TimeApprover"), 0, "") <> Me.userKey _
                        And u.OverrideBlank(user("TimeApproverBackupApprover"), 0, "") <> Me.userKey _
                        And ((retValue("Status") = 1 Or retValue("Status") = 3) _
                        And (u.OverrideBlank(retValue("canApprove"), False, "") Or hasRight("billingeditanyone", True))) Then
                        retValue("canSubmit") = True
                    End If
                Else
                    If retValue("Billed") = 0 And retValue("WipPost") = 0 And retValue("BillingDetail") = 0 Then
                        ' approved or partially approved
                        If hasRight("accteditanytime", True) Then
                            retValue("canEdit") = True
                        End If

                        If hasRight("billingtimesheetunapprove", True) Then
                            retValue("canUnapprove") = True
                        End If
                    End If
                End If

                response("timeSheet") = retValue

                d.RemoveParameters(False)
                d.AddParameter("@TimeSheetKey", timeSheetKey, 0, 0)

                ' The raw path returns before the entry lists, locks report and defaults, but
                ' after the sheet's rights flags were set in response.
                If rawTimeOnly Then
                    addTable(d.ExecuteDataTable("sptTimeGetList"), "table", "")
                    Return setResponse()
                End If

                If phone Then
                    Dim dv As DataView = d.ExecuteDataView("sptTimeGetList")
                    ' Phone entries are ordered by work date and then project order, so the phone
                    ' list receives them already sorted.
                    dv.Sort = "WorkDate, ProjectOrder"

                    Dim aList As New ArrayList

                    For Each drv As DataRowView In dv
                        aList.Add(getASObjectFromDataRow(drv.Row, False))
                    Next
                    timeEntries = New PhoneEntryList(aList.ToArray, startDate, endDate, allowOverlap, locks)
                Else
                    timeEntries = New TimeEntryList(getArrayFromDataTable(d.ExecuteDataTable("sptTimeGetList"), False), startDate, endDate, allowOverlap, locks, canEditAnyTime, hideWeekend)
                End If
            Else
                ' Locks are read before the employee access check, but nothing is returned until
                ' that check passes.
                locks = getLockedDays(allowOverlap, userKey, startDate, endDate)
                ' grant rights.   We are actually impersonating this user populating their time sheet.
                If Not checkAccess("tUser_Employee", userKey, "", True, False, False, "") Then Return setResponseAccessDenied()
                d.RemoveParameters(False)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@WorkDate", startDate, 0, 0)
                d.AddParameter("@EndWorkDate", endDate, 0, 0)

                If rawTimeOnly Then
                    addTable(d.ExecuteDataTable("sptTimeGetUserForWorkDate"), "table", "")
                    Return setResponse()
                End If

                If phone Then
                    Dim dv As DataView = d.ExecuteDataView("sptTimeGetUserForWorkDate")
                    ' The range path sorts phone rows by project and task name instead of project
                    ' order, as this procedure's rows are what this sort uses.
                    dv.Sort = "WorkDate, ProjectFullName, TaskFullName"

                    Dim aList As New ArrayList

                    For Each drv As DataRowView In dv
                        aList.Add(getASObjectFromDataRow(drv.Row, False))
                    Next
                    timeEntries = New PhoneEntryList(aList.ToArray, startDate, endDate, allowOverlap, locks)

                Else
                    timeEntries = New TimeEntryList(getArrayFromDataTable(d.ExecuteDataTable("sptTimeGetUserForWorkDate"), False), startDate, endDate, allowOverlap, locks, canEditAnyTime, hideWeekend)
                End If
            End If
            ' get default service key for dynamic selectors.   Get the description as well.
            If phone Then
                ' default the slections
                Dim usersDefaults = New ASObject()
                ' Same defaults as loadTimeSheet but without ServiceCode; they only go to the
                ' phone.
                usersDefaults("ServiceKey") = u.OverrideNull(user("DefaultServiceKey"), 0)
                usersDefaults("RateLevel") = u.OverrideNull(user("RateLevel"), 1)
                If usersDefaults("ServiceKey") > 0 Then
                    usersDefaults("ServiceDescription") = f.GetServiceDescription(usersDefaults("ServiceKey"), "")
                End If

                response("userDefaults") = usersDefaults
            End If

            Dim lockedDays As New ASObject
            Dim allLocked As Boolean = False
            Dim lockedDaysCount As Integer = 0

            ' Entries are always built by the branches above that reach here; the check guards the
            ' rest of the response against a null list.
            If Not timeEntries Is Nothing Then
                response("dates") = timeEntries.getDates()
                If Not canEditAnyTime Then
                    Dim day As Date
                    ' Walks the dates D0 to D{NumDays-1} and matches each against the lock table,
                    ' whose keys are the day's Ticks as a string. A date that is missing or cannot
                    ' be read is skipped by the empty Catch, so it counts as unlocked.
                    Dim dayCount As Integer = u.OverrideBlank(response("dates")("NumDays"), 0, "")
                    For index As Integer = 0 To dayCount - 1
                        Try
                            day = response("dates")("D" & index.ToString())

                            If locks.Contains(day.Ticks.ToString()) Then
                                lockedDays("lock" & index.ToString()) = True
                                lockedDaysCount += 1
                                If day = Today Then response("currentDayLocked") = True
                            End If
                        Catch ex As Exception

                        End Try

                    Next

                    ' When every day is locked, no default tasks are added below. With NumDays 0
                    ' both counts are 0, so this also counts as all locked.
                    If lockedDaysCount = dayCount Then allLocked = True
                End If

                response("lockedDays") = lockedDays
                ' dates gets set in timeEntries if the weekly header needs to be displayed
                ' get default tasks if we have flagged "remember my last choices" for the current user.
                ' for phone we always want to give the latest selected.
                If Not allLocked Then
                    ' The phone always gets the latest task choices, as a raw array in userTasks.
                    ' The grid merges them into its entry list and only when DefaultProjects is
                    ' set.
                    If projectsDefault Or phone Then
                        d.RemoveParameters(False)
                        d.AddParameter("@UserKey", userKey, 0, 0)
                        d.AddParameter("@EndDate", endDate, 0, 0)
                        Dim tasks As Array = getArrayFromDataTable(d.ExecuteDataTable("sptTaskUserGetDefaultsForTime"), False)
                        If phone Then
                            response("userTasks") = tasks
                        Else
                            timeEntries.addUserTasks(tasks)
                        End If
                    End If
                    If actionLogDefault Then
                        Dim workDate As DateTime = startDate
                        ' A user time-zone index of 0 falls back to the session's. The offset is
                        ' taken at the start date, and TimeSpan.Hours drops the minutes, so an
                        ' offset of 5:30 is passed as 5.
                        Dim tzIndex As Integer = u.OverrideNull(user("TimeZoneIndex"), 0)
                        If tzIndex = 0 Then tzIndex = Me.timeZoneIndex
                        Dim tzSpan As TimeSpan = u.getTimeZoneOffset(workDate, tzIndex)

                        d.RemoveParameters(False)
                        d.AddParameter("@UserKey", userKey, 0, 0)
                        d.AddParameter("@WorkDate", startDate, 0, 0)
                        d.AddParameter("@EndWorkDate", endDate, 0, 0)
                        d.AddParameter("@UTCOffsetHours", CLng(tzSpan.Hours), 0, 0)
                        Dim tasks As Array = getArrayFromDataTable(d.ExecuteDataTable("sptActionLogGetDefaultsForTime"), False)
                        ' Action-log defaults are merged into the entry list on both the phone and
                        ' the grid, unlike the project defaults above.
                        timeEntries.addUserTasks(tasks)
                    End If
                End If
                response("time") = timeEntries.toArray()
            End If

            response("firstDayOfWeek") = firstDOW
            response("hoursData") = getWeeklyHoursThreshold(timeSheetKey, userKey) ' threshold, allocated, entered, remaining, weeklyThreshold, weeklyAllocated, weeklyEntered, weeklyRemaining
            ' isApprover carries selfApprove, which stays False when no stored sheet was loaded.
            response("isApprover") = selfApprove
            Return setResponse()

        End Function

    End Class
End Namespace
