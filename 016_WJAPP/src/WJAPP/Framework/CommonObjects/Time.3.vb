' Turns time-entry grids sent by the client into save lists, and builds the data behind timesheet
' submit screens, task-hour totals and deleted-time lookups. Every public method calls initRequest
' first and returns its response early if that fails, then reads the client's values from parms.
' Where UserKey is zero or missing, the public methods fall back to the current user and check
' access before any query runs. Results are placed on response and returned through setResponse.
' getSubmitData fills each timesheet through the private daily, weekly or project helpers, and a
' failed access check in any helper aborts the whole request.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Net.Mail
Imports System.Web
Imports System.Web.Script.Serialization
Imports Aspose.Pdf
Imports Aspose.Pdf.Text
Imports com.TheSilentGroup.Fluorine
Imports System.Web.UI.WebControls
Namespace WJAPP.Framework.CommonObjects
Partial Public Class Time
    Inherits GALTEVIO.Framework.TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Works out which work date to use from the day cells H0 to H6, starting from Today. Each cell
    ''' is tested for the inserted items, then the updated items, and every later match overwrites
    ''' rVal. So the highest day index with positive hours wins, and for the same day an updated
    ''' item beats an inserted one. Example: inserted H2 = 3 and updated H5 = 1.5 give the WorkDate
    ''' from updated H5_Props. Any exception is swallowed, and the date found up to that point is
    ''' returned.
    ''' </summary>
    Private Function getTaskCompleteDate(inserteditems As Object, updateditems As Object) As Date
        Dim rVal As Date = Today
        Try

            If inserteditems IsNot Nothing AndAlso u.OverrideBlank(inserteditems("H0"), 0, "") > 0 Then
                rVal = CDate(inserteditems("H0_Props")("WorkDate"))
            End If

            If updateditems IsNot Nothing AndAlso u.OverrideBlank(updateditems("H0"), 0, "") > 0 Then
                rVal = CDate(updateditems("H0_Props")("WorkDate"))
            End If

            If inserteditems IsNot Nothing AndAlso u.OverrideBlank(inserteditems("H1"), 0, "") > 0 Then
                rVal = CDate(inserteditems("H1_Props")("WorkDate"))
            End If

            If updateditems IsNot Nothing AndAlso u.OverrideBlank(updateditems("H1"), 0, "") > 0 Then
                rVal = CDate(updateditems("H1_Props")("WorkDate"))
            End If

            If inserteditems IsNot Nothing AndAlso u.OverrideBlank(inserteditems("H2"), 0, "") > 0 Then
                rVal = CDate(inserteditems("H2_Props")("WorkDate"))
            End If

            If updateditems IsNot Nothing AndAlso u.OverrideBlank(updateditems("H2"), 0, "") > 0 Then
                rVal = CDate(updateditems("H2_Props")("WorkDate"))
            End If

            If inserteditems IsNot Nothing AndAlso u.OverrideBlank(inserteditems("H3"), 0, "") > 0 Then
                rVal = CDate(inserteditems("H3_Props")("WorkDate"))
            End If

            If updateditems IsNot Nothing AndAlso u.OverrideBlank(updateditems("H3"), 0, "") > 0 Then
                rVal = CDate(updateditems("H3_Props")("WorkDate"))
            End If

            If inserteditems IsNot Nothing AndAlso u.OverrideBlank(inserteditems("H4"), 0, "") > 0 Then
                rVal = CDate(inserteditems("H4_Props")("WorkDate"))
            End If

            If updateditems IsNot Nothing AndAlso u.OverrideBlank(updateditems("H4"), 0, "") > 0 Then
                rVal = CDate(updateditems("H4_Props")("WorkDate"))
            End If

            If inserteditems IsNot Nothing AndAlso u.OverrideBlank(inserteditems("H5"), 0, "") > 0 Then
                rVal = CDate(inserteditems("H5_Props")("WorkDate"))
            End If

            If updateditems IsNot Nothing AndAlso u.OverrideBlank(updateditems("H5"), 0, "") > 0 Then
                rVal = CDate(updateditems("H5_Props")("WorkDate"))
            End If

            If inserteditems IsNot Nothing AndAlso u.OverrideBlank(inserteditems("H6"), 0, "") > 0 Then
                rVal = CDate(inserteditems("H6_Props")("WorkDate"))
            End If

            If updateditems IsNot Nothing AndAlso u.OverrideBlank(updateditems("H6"), 0, "") > 0 Then
                rVal = CDate(updateditems("H6_Props")("WorkDate"))
            End If

        Catch oEx As Exception
        End Try
        Return rVal
    End Function

    ''' <summary>
    ''' Sorts every day cell of every grid row into the deletedItems, insertedItems or updatedItems
    ''' lists of dmTemp, based on rowAction, the cell's hours and comments, the lock flags and
    ''' whether the cell already has a TimeKey. Each queued record combines the row's values and the
    ''' cell's properties. It also carries the row's position in list and the action that produced
    ''' it.
    ''' </summary>
    Private Sub processUpdateList(ByRef dmTemp As LocalDM, list As Array, rowAction As DataAction)
        Dim asoTwix, asoTemp As ASObject
        Dim key As String
        Dim hours As Double
        Dim rowUpdated As Boolean = False
        Dim strTimeKey As String
        Dim hasRowKey As Boolean
        Dim rowIndex As Integer = 0
        Dim dayIndex As Integer
        Dim locked As Boolean

        For Each o As Object In list
            'for each key/value in time entry
            rowUpdated = u.OverrideBlank(o("rowUpdated"), False, "")
            For Each de As DictionaryEntry In o
                key = CStr(de.Key)

                'if de.key is single H char followed by digit, it is a time hours hash
                If key.StartsWith("H") And key.IndexOf("_") = -1 Then
                    hours = u.OverrideBlank(de.Value, 0, "", 3)
                    ' The digits after "H" become the day index, which is used to find the
                    ' matching "lock" entry in lockedDays.
                    dayIndex = CInt(key.Substring(1))
                    locked = False
                    ' If lockedDays or its entry is missing, the lookup throws and the day stays
                    ' unlocked.
                    Try
                        locked = u.OverrideBlank(o("lockedDays")("lock" & dayIndex), False, "")
                    Catch oEx As Exception
                    End Try

                    'find the properties record
                    asoTwix = o(key & "_Props")
                    If asoTwix IsNot Nothing Then

                        ' A cell whose properties record is marked Locked is skipped entirely,
                        ' even for deletes.
                        If CBool(asoTwix("Locked")) Then Continue For

                        strTimeKey = u.OverrideBlank(asoTwix("TimeKey"))
                        ' A TimeKey that is not numeric counts as a key of an existing stored row.
                        ' Only such cells are ever sent to deletedItems or updatedItems.
                        hasRowKey = Not (IsNumeric(strTimeKey))


                        'merge the two objects we need together
                        asoTemp = Nothing
                        ' Starts from Nothing so each cell gets its own record. Row values are
                        ' merged first, then the cell's properties.
                        Call u.mergeASObjects(o, asoTemp)
                        Call u.mergeASObjects(asoTwix, asoTemp)
                        asoTemp("RowIndex") = rowIndex
                        asoTemp("DMSet") = rowAction

                        ' A whole-row delete queues only cells that already exist and whose day is
                        ' not locked; new or locked cells are simply dropped.
                        If rowAction = DataAction.DELETE Then
                            'we must delete this if we can
                            If hasRowKey And Not (locked) Then
                                dmTemp.deletedItems.Add(asoTemp)
                            End If
                        Else

                            'we add an update or insert depending on if row key exists
                            If rowUpdated Or u.OverrideBlank(asoTwix("updated"), False, "") Then
                                'row has been updated, do insert, update or delete
                                If hours = 0 And u.OverrideBlank(asoTwix("Comments")).Length = 0 Then
                                    If rowAction = DataAction.UPDATE Then
                                        If hasRowKey And Not (locked) Then
                                            dmTemp.deletedItems.Add(asoTemp)
                                        End If
                                    End If
                                Else
                                    asoTemp("ActualHours") = hours

                                    'clean start and end times
                                    If asoTemp("StartTime") = "0001-01-01T00:00:00" Then asoTemp("StartTime") = Nothing
                                    If asoTemp("EndTime") = "0001-01-01T00:00:00" Then asoTemp("EndTime") = Nothing

                                    'we add a row to insert/update list
                                    If rowAction = DataAction.INSERT Then
                                        If Not (locked) Then dmTemp.insertedItems.Add(asoTemp)
                                    Else
                                        If Not (locked) Then
                                            ' In an update, a cell without an existing key is new,
                                            ' so it is inserted rather than updated.
                                            If hasRowKey Then
                                                'we need theKey on properties
                                                dmTemp.updatedItems.Add(asoTemp)
                                            Else
                                                dmTemp.insertedItems.Add(asoTemp)
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Next
            ' Counts rows of list, not cells, so every cell of a row shares the same RowIndex.
            rowIndex += 1
        Next

    End Sub

    ''' <summary>
    ''' Returns two lists for the user. The first holds open timesheets in a seven-day window
    ''' starting at StartDate, or Today when StartDate is missing. The second holds timesheets
    ''' already submitted or approved in a separate window. A failed access check in any timesheet
    ''' helper turns the whole reply into access denied.
    ''' </summary>
    Public Function getSubmitData(ByVal request As ASObject) As ASObject
        If Not initRequest(request,, False) Then Return response
        Dim itemSet, submittedApprovedTimeSheets As Array
        Dim item, userPref As ASObject
        Dim userKey As Long
        Dim today As Date
        Dim dateThreshold As Date
        Dim oGroup As ASObject
        Dim showZeroHourTimesheets As Boolean
        Dim lookbackDays As Integer
        Dim submittedOrApprovedStartDate As Date
        Dim submittedOrApprovedEndDate As Date

        userKey = u.OverrideBlank(parms("UserKey"), 0, "")
        If userKey = 0 Then userKey = Me.userKey

        If Not checkAccess("tUser_Employee", userKey) Then Return setResponseAccessDenied()

        If parms("StartDate") IsNot Nothing Then
            today = CDate(parms("StartDate"))
        Else
            today = Me.Today
        End If

        dateThreshold = today.AddDays(7)


        'check if user has preference setting
        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        userPref = getASObjectFromDataRow(d.ExecuteDataRow("sptUserPreferenceGet"))

        showZeroHourTimesheets = False

        ' ShowZeroHourTimesheets stays False when the group settings are missing. When the
        ' settings entry exists but has no value for this flag, 1 is used before conversion.
        oGroup = getGroupSettings(SETTINGS_GROUP)
        If oGroup IsNot Nothing Then
            If oGroup(SETTINGS_GROUP) IsNot Nothing Then
                showZeroHourTimesheets = u.DBBool(u.OverrideBlank(oGroup(SETTINGS_GROUP)("ShowZeroHourTimesheets"), 1, ""))
            End If
        End If

        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@StartDate", today)
        d.AddParameter("@EndDate", dateThreshold)
        d.AddParameter("@ShowZeroHourTimesheets", showZeroHourTimesheets)
        itemSet = getArrayFromDataTable(d.ExecuteDataTable("sptTimeSheetGetSubmitList"))

        For Each item In itemSet

            ' A timesheet whose StartDate equals its EndDate, a zero-day span, is treated as
            ' daily. Anything longer uses the weekly helper in the open list and the project
            ' helper in the submitted list.
            lookbackDays = DateDiff(DateInterval.Day, CDate(item("StartDate")), CDate(item("EndDate")))

            If lookbackDays = 0 Then
                item("IsDaily") = 1
                If Not getDailySubmitData(item, userPref) Then
                    Return setResponseAccessDenied()
                End If
            Else
                If Not getWeeklySubmitData(item, userPref) Then
                    Return setResponseAccessDenied()
                End If
            End If
        Next

        response("list") = itemSet

        ' With both submitted-list dates sent, the range runs from StartDateForSubmittedList minus
        ' 7 days to EndDateForSubmittedList. Otherwise it ends at StartDateForSubmittedList and
        ' starts 14 days earlier. Example: only StartDateForSubmittedList = the 20th gives the 6th
        ' through the 20th.
        If parms("EndDateForSubmittedList") IsNot Nothing Then
            submittedOrApprovedStartDate = CDate(parms("StartDateForSubmittedList"))
            submittedOrApprovedStartDate = submittedOrApprovedStartDate.AddDays(-7)
            submittedOrApprovedEndDate = CDate(parms("EndDateForSubmittedList"))
        Else
            submittedOrApprovedEndDate = CDate(parms("StartDateForSubmittedList"))
            submittedOrApprovedStartDate = submittedOrApprovedEndDate.AddDays(-14)
        End If

        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@StartDate", submittedOrApprovedStartDate)
        d.AddParameter("@EndDate", submittedOrApprovedEndDate)

        submittedApprovedTimeSheets = getArrayFromDataTable(d.ExecuteDataTable("sptTimeSheetGetSubmittedAndApproved"))


        For Each submittedApprovedTimeSheet As ASObject In submittedApprovedTimeSheets
            lookbackDays = DateDiff(DateInterval.Day, CDate(submittedApprovedTimeSheet("StartDate")), CDate(submittedApprovedTimeSheet("EndDate")))

            If lookbackDays = 0 Then
                submittedApprovedTimeSheet("IsDaily") = 1
                If Not getDailySubmitData(submittedApprovedTimeSheet, userPref) Then
                    Return setResponseAccessDenied()
                End If
            Else
                If Not getProjectSubmitData(submittedApprovedTimeSheet, userPref) Then
                    Return setResponseAccessDenied()
                End If
            End If

            ' Only status 2 (Submitted) and status 4 (Approved) get a StatusDescription; any other
            ' status is left without one.
            If submittedApprovedTimeSheet("Status") = 2 Then
                submittedApprovedTimeSheet("StatusDescription") = "Submitted"
            ElseIf submittedApprovedTimeSheet("Status") = 4 Then
                submittedApprovedTimeSheet("StatusDescription") = "Approved"
            End If
        Next

        response("submittedApprovedList") = submittedApprovedTimeSheets

        Return setResponse()
    End Function


    ''' <summary>
    ''' Returns, for each requested task and service pair, the user's total actual hours and the
    ''' task's total allocated hours from tTaskUser, using SQL built in code.
    ''' </summary>
    Public Function getTaskHours(ByVal request As ASobject) As ASobject
        Dim item As Object
        Dim userKey As Long
        Dim str As String
        Dim strhours As String

        If Not initRequest(request,, False) Then Return response
        userKey = u.OverrideBlank(parms("UserKey"), 0, "")
        If userKey = 0 Then userKey = Me.userKey

        'get parms from client
        str = ""
        strhours = ""

        If Not userCanAccessTime(userKey, False) Then Return setResponseAccessDenied()

        ' Each key passes through IsNumeric and CLng before reaching the SQL text, so only numbers
        ' end up in the IN list. Example: {"12", "abc", 7} gives "12,7".
        For Each item In parms("taskKeys")
            If IsNumeric(item) Then str &= CLng(item).ToString & ","
        Next

        ' The trailing comma is trimmed. With no valid keys the list becomes NULL, and IN (NULL)
        ' matches no rows, so an empty taskHours array comes back.
        If str.Length > 0 Then str = str.Substring(0, str.Length - 1) Else str = "NULL"

        ' With ShowActualHours on, actual hours also need a matching service key whenever the
        ' outer row has one. With it off, every time row for the task or its detail task counts,
        ' whatever the service.
        If u.OverrideBlank(f.GetPreference(companyKey, "ShowActualHours"), 0, "") <> 0 Then

            strhours = "SELECT t.TaskKey, t.ServiceKey, " &
           "(ISNULL((SELECT SUM(ti.ActualHours) " &
            "  FROM tTime ti WITH (INDEX=IX_tTime_1, NOLOCK) " &
            "  WHERE ti.UserKey = " & userKey.ToString &
            "   AND (ti.TaskKey = t.TaskKey OR ti.DetailTaskKey = t.TaskKey) " &
            "  AND (t.ServiceKey is null OR ti.ServiceKey = t.ServiceKey)), 0)) AS ActualHoursTotal, (ISNULL((Select SUM(Hours) From tTaskUser tu (nolock) Where t.TaskKey = tu.TaskKey) ,0)) As AllocatedHours " &
            "FROM tTime t (nolock) " &
            "JOIN tTask ta (nolock) on ta.TaskKey = t.TaskKey " &
            "WHERE t.TaskKey IN (" & str & ") " &
            "GROUP BY t.TaskKey, t.ServiceKey "
        Else

            strhours = "SELECT t.TaskKey, t.ServiceKey," &
           "(ISNULL((SELECT SUM(ti.ActualHours) " &
            "  FROM tTime ti WITH (INDEX=IX_tTime_1, NOLOCK) " &
            "  WHERE ti.UserKey = " & userKey.ToString & " " &
            "  AND (ti.TaskKey = t.TaskKey OR ti.DetailTaskKey = t.TaskKey)), 0)) AS ActualHoursTotal, (ISNULL((Select SUM(Hours) From tTaskUser tu (nolock) Where t.TaskKey = tu.TaskKey) ,0)) As AllocatedHours " &
            "FROM tTime t (nolock) " &
            "JOIN tTask ta (nolock) on ta.TaskKey = t.TaskKey " &
            "WHERE t.TaskKey IN (" & str & ") " &
            "GROUP BY t.TaskKey, t.ServiceKey "
        End If

        response("taskHours") = getArrayFromDataTable(d.ExecuteDataTable(CommandType.Text, strhours))

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the user's deleted time as the "DeletedTime" table. The same stored procedure serves
    ''' both branches.
    ''' </summary>
    Public Function getDeletedTime(ByVal request As ASobject) As ASobject
        If Not initRequest(request,, False) Then Return response
        Dim userKey As Long
        Dim workDate, endDate As Date

        userKey = u.OverrideBlank(parms("UserKey"), 0, "")
        If userKey = 0 Then userKey = Me.userKey

        If Not userCanAccessTime(userKey, False) Then Return setResponseAccessDenied()

        Dim forWeek As Int16 = u.OverrideBlank(parms("ForWeek"), 0, "")

        workDate = CType(parms("StartDate"), Date)
        endDate = CType(parms("EndDate"), Date)

        ' When ForWeek is 1, EndDate is also sent as @EndWorkDate to cover a range. Otherwise only
        ' the single work date is sent, and EndDate is read but not passed.
        If forWeek = 1 Then
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@WorkDate", workDate)
            d.AddParameter("@EndWorkDate", endDate)
            addTable(d.ExecuteDataTable("sptTimeGetUserDeletedTimeForWorkDate"), "DeletedTime")
        Else
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@WorkDate", workDate)
            addTable(d.ExecuteDataTable("sptTimeGetUserDeletedTimeForWorkDate"), "DeletedTime")
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Attaches the timesheet's project detail rows to item as Details and sums their ActualHours
    ''' into TotalHours. TotalHours is 0 when no rows come back. It returns False only when the
    ''' timesheet access check fails.
    ''' </summary>
    Private Function getProjectSubmitData(ByRef item As ASObject, ByVal userPref As ASObject) As Boolean
        Dim timesheetKey As Long
        Dim timeset As Array
        Dim detailItem As ASObject
        Dim total As Decimal
        Dim hasAccess As Boolean
        hasAccess = True

        'admins have access to any timesheet
        timesheetKey = u.OverrideBlank(item("TimeSheetKey"), 0, "")

        If Not checkAccess("tTimesheet", timesheetKey) Then Return False

        d.RemoveParameters()
        d.AddParameter("@TimeSheetKey", timesheetKey)
        timeset = getArrayFromDataTable(d.ExecuteDataTable("sptTimeGetProjectSubmitList"))

        hasAccess = True

        If Not timeset Is Nothing Then
            item("Details") = timeset
            For Each detailItem In timeset
                total += detailItem("ActualHours")
            Next
        End If

        item("TotalHours") = total

        Return True

    End Function

    ''' <summary>
    ''' Attaches a daily timesheet's detail rows and total actual hours to item, then sets
    ''' ShowSubmit, which decides whether the timesheet can still be submitted. It returns False
    ''' only on a failed access check, so a timesheet that cannot be submitted still returns True.
    ''' </summary>
    Private Function getDailySubmitData(ByRef item As ASObject, ByVal userPref As ASObject) As Boolean
        Dim timesheetKey As Long
        Dim timeset As Array
        Dim detailItem As ASObject
        Dim total, totalHours As Decimal
        Dim hasAccess As Boolean
        Dim status As TimesheetStatus
        hasAccess = True

        'admins have access to any timesheet
        timesheetKey = u.OverrideBlank(item("TimeSheetKey"), 0, "")
        If Not checkAccess("tTimesheet", timesheetKey) Then Return False

        d.RemoveParameters()
        d.AddParameter("@TimeSheetKey", timesheetKey)
        timeset = getArrayFromDataTable(d.ExecuteDataTable("sptTimeGetDailySubmitList"))

        hasAccess = True

        ' With no detail rows, ShowSubmit stays True and TotalHours is 0, because the status and
        ' minimum-hour checks run only inside this block.
        If Not timeset Is Nothing Then

            item("Details") = timeset

            ' A missing status is treated as Unapproved, which keeps the timesheet open for
            ' submission.
            status = u.OverrideBlank(item("Status"), TimesheetStatus.Unapproved, "")

            For Each detailItem In timeset
                total += detailItem("ActualHours")
                totalHours += detailItem("TotalHours")
            Next

            hasAccess = True

            'check if need min hours for this day
            If u.OverrideBlank(userPref("RequireMinimumHours"), 0, "") = 1 Then
                If (status = TimesheetStatus.Unapproved) Or (status = TimesheetStatus.Rejected) Then
                    Dim field As String = getMinHoursField(CType(item("StartDate"), Date).DayOfWeek)
                    ' A missing minimum for that weekday counts as 0, so any total passes.
                    Dim minHrs As Double = u.OverrideNull(userPref(field), 0, 2)
                    If total < minHrs Then
                        item("HrsReq") = minHrs
                        hasAccess = False
                    End If
                Else
                    hasAccess = False
                End If
            Else
                'show the submit button if the status is 1 (new), 3(rejected) 
                If (status <> TimesheetStatus.Unapproved) And (status <> TimesheetStatus.Rejected) Then hasAccess = False
            End If

        End If

        item("TotalHours") = total
        item("ShowSubmit") = hasAccess

        Return True

    End Function

End Class
End Namespace
