' Serves timesheet requests: it prepares a week's totals and submit flag, loads timers, reads one
' or many timesheets with the services their owner may book against, and creates, deletes or
' bulk-changes the status of timesheets. Request methods take an ASObject, call initRequest, read
' values from parms, add result tables to the response and finish with setResponse or setEndTime.
' Overloads that take plain keys return DataTables, and the request methods put those tables into
' the response. Each stored procedure call starts with RemoveParameters, so parameters from an
' earlier call don't reach the next procedure. Failures are reported as appendError codes, and the
' response is returned early.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.RemoteObjectRequest
Imports LMS.Server.Utilities
Imports System.Math
Imports com.TheSilentGroup.Fluorine
Imports MELVOTRO.Framework

Namespace WJAPP.Framework.CommonObjects
Partial Public Class Time
    Inherits TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

    ''' <summary>
    ''' Writes Details, TotalHours and ShowSubmit back into item. Returns False only when
    ''' checkAccess refuses the timesheet. It returns True otherwise, even when no daily totals come
    ''' back, and in that case item is left unchanged.
    ''' </summary>
    Private Function getWeeklySubmitData(ByRef item As ASObject, userPref As ASObject) As Boolean
        Dim timesheetKey As Int64 = u.OverrideBlank(item("TimeSheetKey"), 0, "")
        If checkAccess("tTimesheet", timesheetKey) = False Then Return False

        db.RemoveParameters()
        db.AddParameter("@TimeSheetKey", timesheetKey)
        ' When details is Nothing the method returns before ShowSubmit is written, so the caller
        ' gets no submit flag at all.
        Dim details As Array = getArrayFromDataTable(db.ExecuteDataTable("sptTimeGetDailyTotals"))
        If details Is Nothing Then Return True
        Dim showSubmit As Boolean = True
        Dim status As TimesheetStatus = u.OverrideBlank(item("Status"), 1, "")

        ' The two sums are kept apart: total adds ActualHours and is reported as TotalHours, while
        ' totalHours adds TotalHours and is used only in the weekly minimum test.
        Dim total As Decimal
        Dim totalHours As Decimal
        For Each detail As ASObject In details
            total += detail("ActualHours")
            totalHours += detail("TotalHours")
        Next


        ' Weekly minimum: with MinHoursPerWeek 40 and daily TotalHours summing to 38.5, submit is
        ' hidden. MinHoursPerWeek is copied into item so the client can show the requirement.
        If u.OverrideBlank(userPref("RequireMinHoursPerWeek"), 0, "") = 1 AndAlso _
            Convert.ToDouble(totalHours) < u.OverrideNull(userPref("MinHoursPerWeek"), 0.0, 2) Then
            showSubmit = False
            item("MinHoursPerWeek") = userPref("MinHoursPerWeek")
        End If
        ' Per-day minimums are only checked on Unapproved or Rejected sheets. Any other status
        ' hides submit outright. Without this preference the status alone decides.
        If u.OverrideBlank(userPref("RequireMinimumHours"), 0, "") = 1 Then
            If status = TimesheetStatus.Unapproved Or status = TimesheetStatus.Rejected Then

                Dim detailList As New ArrayList(details)

                'Put each details data record (activity) in hash table so that lookup by workdate is fast.
                'Activity records only have a day stored if the activity existed on that date
                'Thus you most likely will not have a record for every date in the week range.  For instance Saturday and Sunday will not exist
                'Each day has a minimum hours but a day can exist in the timesheet without a min hours set and be worked for any number of hours.
                'Thus we must work backwards by day and if that day exists in the timesheet record, then test for compliance
                Dim detailHash As New ASObject
                ' Keys are WorkDate tick strings, so a day matches startDay.AddDays(i) only when
                ' both carry the same time of day.
                For Each detailItem As ASObject In detailList
                    If IsDate(detailItem("WorkDate")) Then
                        Dim workDate As DateTime = DirectCast(detailItem("WorkDate"), DateTime)
                        detailHash(workDate.Ticks.ToString) = True
                    End If
                Next
                Dim daysDiff As Integer
                Dim startDay As DateTime
                startDay = CDate(item("StartDate"))
                ' The loop runs from 0 to daysDiff inclusive. A Monday start with the following
                ' Sunday as end gives daysDiff 6, and i takes the values 0 to 6, which covers
                ' seven days.
                daysDiff = DateDiff(DateInterval.Day, startDay, CDate(item("EndDate")))

                For i As Integer = 0 To daysDiff
                    Dim itemDate As DateTime = startDay.AddDays(i)
                    ' A day with no activity gets a placeholder row only if its weekday minimum is
                    ' above 0. The placeholder has no TotalHours, so the test below reads it as 0
                    ' hours and it always fails.
                    If Not u.OverrideBlank(detailHash(itemDate.Ticks.ToString), False, "") Then
                        If u.OverrideNull(userPref(getMinHoursField(itemDate.DayOfWeek)), 0.0, 2) > 0 Then
                            Dim dayItem As New ASObject
                            dayItem("WorkDate") = itemDate
                            dayItem("ActualHours") = 0
                            detailList.Add(dayItem)
                        End If
                    End If
                Next

                ' Sorting by WorkDate places the placeholder rows among the real ones, so Details
                ' comes back in date order.
                detailList.Sort(New sortByWorkDate)


                'now we have everything we would need to test against the rule sort array by date
                details = detailList.ToArray
                ' Each row is compared with the minimum for its weekday. For example, a Tuesday
                ' with HoursTuesday 8 and TotalHours 6 gets HrsReq "8" and hides submit. Rows that
                ' meet the minimum get no HrsReq.
                For Each detailItem As ASObject In details

                    Dim fieldName As String = getMinHoursField(DirectCast(detailItem("WorkDate"), DateTime).DayOfWeek)
                    Dim value As Double = u.OverrideNull(userPref(fieldName), 0.0, 2)
                    Dim curHours As Double = u.OverrideBlank(detailItem("TotalHours"), 0.0, "", 2)
                    If curHours < value Then
                        detailItem("HrsReq") = value.ToString
                        showSubmit = False
                    End If
                Next
            Else
                showSubmit = False
            End If
        Else
            If Not (status = TimesheetStatus.Unapproved Or status = TimesheetStatus.Rejected) Then
                showSubmit = False
            End If
        End If

        ' Details is the padded, sorted list only when the per-day check ran. Otherwise it is the
        ' raw daily totals.
        item("Details") = details
        item("TotalHours") = total
        item("ShowSubmit") = showSubmit

        Return True
    End Function

    ''' <summary>
    ''' Maps a weekday to the preference column that holds that day's minimum hours. Every DayOfWeek
    ''' value has its own case, so Case Else is reached only for values outside the enumeration.
    ''' </summary>
    Private Function getMinHoursField(ByVal weekday As DayOfWeek) As String
        Select Case weekday
            Case DayOfWeek.Monday : Return "HoursMonday"
            Case DayOfWeek.Tuesday : Return "HoursTuesday"
            Case DayOfWeek.Wednesday : Return "HoursWednesday"
            Case DayOfWeek.Thursday : Return "HoursThursday"
            Case DayOfWeek.Friday : Return "HoursFriday"
            Case DayOfWeek.Saturday : Return "HoursSaturday"
            Case DayOfWeek.Sunday : Return "HoursSunday"
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Returns the timer list for the calling user only. The request gives no way to choose another
    ''' user.
    ''' </summary>
    Public Function loadTimers(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        db.RemoveParameters()
        db.AddParameter("@UserKey", userKey)
        addTable(db.ExecuteDataTable("sptTimerGetList"))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Own time is always allowed, and so is any time for holders of billingeditanyone or
    ''' billingviewalltime. Others need billingviewusersiapprove or billingeditusersiapprove and
    ''' must be the owner's TimeApprover or BackupApprover. For editing, billingeditusersiapprove is
    ''' also required. Example: an approver with only the view right gets True when viewing and
    ''' False when editTime is True.
    ''' </summary>
    Private Function userCanAccessTime(ByVal timeUserKey As Long, Optional ByVal editTime As Boolean = False) As Boolean
        Dim sql As String = ""
        If timeUserKey <> userKey Then
            If Not (hasRight("billingeditanyone")) Then
                If Not hasRight("billingviewalltime") Then 'user has the right to view and edit all time 
                    If Not (hasRight("billingviewusersiapprove")) And Not (hasRight("billingeditusersiapprove")) Then
                        Return False
                    Else
                        sql = "SELECT COUNT(UserKey) AS CanViewOrEditTime FROM tUser WHERE UserKey = " & timeUserKey _
                            & " AND (TimeApprover = " & userKey & " OR BackupApprover = " & userKey & ")"
                        ' A count of 0 means the caller approves neither as primary nor backup for
                        ' this user.
                        Dim hour As Short = CType(db.ExecuteDataRow(CommandType.Text, sql)("CanViewOrEditTime"), Short)
                        If hour = 0 Then
                            Return False
                        End If
                        If editTime And Not (hasRight("billingeditusersiapprove")) Then
                            Return False
                        End If
                    End If
                End If
            End If
        End If
        Return True
    End Function

    Public Function getTimesheet(ByVal TimeSheetKey As Long) As DataTable
        db.RemoveParameters()
        db.AddParameter("@TimeSheetKey", TimeSheetKey)
        Return db.ExecuteDataTable("sptTimeSheetGet")
    End Function

    Public Function getTimesheet(ByVal request As ASObject) As ASObject
        'Inputs: companyKey previously set.
        'Inputs: TimeSheetKey
        'Outputs: TimeSheet data row.
        'Outputs: Time data table.

        If Not initRequest(request) Then Return response
        Dim TimeSheetKey As Long = u.OverrideBlank(parms("timesheetKey"), 0, "")
        ' Access is checked before anything is read, and a refusal returns through
        ' setResponseAccessDenied.
        If checkAccess("tTimesheet", TimeSheetKey) = False Then Return setResponseAccessDenied()


        Dim result As DataTable = getTimesheet(TimeSheetKey)

        ' An empty result returns the bare response, without entries, services or setEndTime.
        If result.Rows.Count > 0 Then
            addTable(result, "tTimeSheet")
        Else
            Return response
        End If
        Dim timesheetItems As DataTable = getTimesheetEntries(TimeSheetKey)
        If timesheetItems.Rows.Count > 0 Then
            addTable(timesheetItems, "tTime")
        End If

        'get tService table.
        db.RemoveParameters()
        ' Services depend on the timesheet's owner, not on the caller. ReturnValue 1 from
        ' sptUserGetRight means the owner holds timeallservices and gets every company service.
        ' Any other value limits the list to the services for that user's time.
        db.AddParameter("@UserKey", result.Rows(0)("UserKey"))
        db.AddParameter("@RightID", "timeallservices")
        db.ExecNonQuery("sptUserGetRight")
        Dim table As DataTable
        If db.ReturnValue = 1 Then
            table = getServiceForCompany(companyKey)
        Else
            table = getServiceForUserTime(companyKey, result.Rows(0)("UserKey"))
        End If
        If table.Rows.Count > 0 Then addTable(table, "tService", "")
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Only holders of billingviewalltime search by SearchUserKey. Everyone else gets their own
    ''' timesheets whatever key is passed. The end date is sent only when it is non-empty, so the
    ''' procedure's own handling applies when it is left out.
    ''' </summary>
    Public Function getTimesheets(ByVal TimeSheetStatus As Short, ByVal SearchUserKey As String, ByVal TimeSheetStartDate As String, Optional ByVal TimeSheetEndDate As String = "") As DataTable
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@TimeSheetStatus", CType(TimeSheetStatus, Long))
        If hasRight("billingviewalltime") Then
            db.AddParameter("@UserKey", SearchUserKey)
        Else
            db.AddParameter("@UserKey", userKey)
        End If
        db.AddParameter("@TimeSheetStartDate", TimeSheetStartDate)

        db.AddParameter("@RestrictToGLCompany", u.BoolToDB(f.restrictToGLCompany(userKey)))
        db.AddParameter("@GLUserKey", userKey)

        If TimeSheetEndDate.Length > 0 Then
            db.AddParameter("@TimeSheetEndDate", TimeSheetEndDate)
        End If
        Return db.ExecuteDataTable("sptTimeSheetGetListSearch")
    End Function

    Public Function getTimesheets(ByVal request As ASObject) As ASObject
        'Inputs: companyKey previously set.
        'Inputs: TimeSheetStartDate
        'Inputs: TimeSheetEndDate - optional
        'Outputs: TimeSheet data table.

        If Not initRequest(request) Then Return response
        Dim TimeSheetStatus As Short = CType(u.OverrideBlank(parms("TimesheetStatus"), ""), Short)
        Dim SearchUserKey As Long = u.OverrideBlank(parms("SearchUserKey"), 0, "")
        Dim TimeSheetStartDate As String = u.OverrideBlank(parms("TimesheetStartDate"), "")
        Dim TimeSheetEndDate As String = u.OverrideBlank(parms("TimesheetEndDate"), "")
        ' SearchUserKey is parsed as a Long and passed on as a string, because the overload takes
        ' a string.
        Dim result As DataTable = getTimesheets(TimeSheetStatus, CType(SearchUserKey, String), TimeSheetStartDate, TimeSheetEndDate)

        If result.Rows.Count > 0 Then
            addTable(result, "tTimeSheet")
            'get tService table.
            db.RemoveParameters()
            ' Services are chosen from the first row's owner only, even when the list holds
            ' timesheets of several users.
            db.AddParameter("@UserKey", result.Rows(0)("UserKey"))
            db.AddParameter("@RightID", "timeallservices")
            db.ExecNonQuery("sptUserGetRight")
            Dim table As DataTable
            If db.ReturnValue = 1 Then
                table = getServiceForCompany(companyKey)
            Else
                table = getServiceForUserTime(companyKey, result.Rows(0)("UserKey"))
            End If
            If table.Rows.Count > 0 Then addTable(table, "tService", "")
        Else
            Return response
        End If

        setEndTime()
        Return response
    End Function

    Public Function getTimesheetEntries(ByVal TimeSheetKey As Long) As DataTable
        db.RemoveParameters()
        db.AddParameter("@TimeSheetKey", TimeSheetKey)
        Return db.ExecuteDataTable("sptTimeGetList")
    End Function

    ''' <summary>
    ''' Same service selection as in getTimesheet, but for the caller rather than a timesheet owner.
    ''' </summary>
    Public Function getServices(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        db.RemoveParameters()
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@RightID", "timeallservices")
        db.ExecNonQuery("sptUserGetRight")
        Dim table As DataTable
        If db.ReturnValue = 1 Then
            table = getServiceForCompany(companyKey)
        Else
            table = getServiceForUserTime(companyKey, userKey)
        End If
        If table.Rows.Count > 0 Then addTable(table, "tService", "")
        setEndTime()
        Return response
    End Function

    Public Function getServiceForCompany(ByVal CompanyKey As Long) As DataTable
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", CompanyKey)
        Return db.ExecuteDataTable("spGetServiceForCompany")
    End Function

    Public Function getServiceForUserTime(ByVal CompanyKey As Long, ByVal UserKey As Long) As DataTable
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", CompanyKey)
        db.AddParameter("@UserKey", UserKey)
        Return db.ExecuteDataTable("spGetServiceForUserTime")
    End Function

    ''' <summary>
    ''' Checks run in a fixed order, and the first failure returns: start date required (-602),
    ''' dates parseable (-603), start not after end (-604), span of at most 31 days (-605), right to
    ''' create for another user (-307). Example: an end 32 days after the start gives TotalDays 32
    ''' and -605. Preference checks follow, and only then the insert.
    ''' </summary>
    Public Function insertTimesheet(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim ApprovalComments As String = u.OverrideBlank(parms("ApprovalComments"))
        Dim StartDate As String = u.OverrideBlank(parms("StartDate"))
        Dim EndDate As String = u.OverrideBlank(parms("EndDate"))
        Dim ApprovalCommentsTS As String = u.OverrideBlank(parms("ApprovalComments"))
        Dim DateCreatedTS As String = u.OverrideBlank(parms("DateCreated"))
        Dim DateSubmittedTS As String = u.OverrideBlank(parms("DateSubmitted"))
        Dim DateApprovedTS As String = u.OverrideBlank(parms("DateApproved"))
        ' With no UserKey given, the timesheet is created for the caller.
        Dim UserKeyTS As Long = u.OverrideBlank(parms("UserKey"), userKey, "")
        Dim beginDateTimesheet As DateTime
        Dim endDateTimesheet As DateTime

        If StartDate = "" Then
            appendError("-602")
            Return response
        End If

        If Not DateTime.TryParse(StartDate, beginDateTimesheet) Or (EndDate <> "" And Not DateTime.TryParse(EndDate, endDateTimesheet)) Then
            appendError("-603")
            Return response
        End If

        If EndDate <> "" And beginDateTimesheet > endDateTimesheet Then
            appendError("-604")
            Return response
        End If

        If EndDate <> "" And (endDateTimesheet - beginDateTimesheet).TotalDays > 31 Then
            appendError("-605")
            Return response
        End If

        If Not hasRight("billingeditanyone", True) Then
            If UserKeyTS <> userKey Then
                appendError("-307") 'Not authorized to edit other user timesheets.
                Return response
            End If
        End If

        'Get Preferences
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        ' Preferences are read for the caller, not for UserKeyTS, even when creating for another
        ' user.
        Dim ResultPref As DataRow = db.ExecuteDataRow("sptPreferenceGetWJ")
        Dim AllowOverLap As Boolean = ResultPref("AllowOverlap")
        Dim AllowCustomDates As Boolean = ResultPref("AllowCustomDates")

        Dim datesTimeSheets As New DataTable
        ' Periods are fetched only when one of the three checks below needs them. When all three
        ' are skipped, the empty table makes their loops do nothing.
        If Not AllowOverLap Or Not AllowCustomDates Or EndDate = "" Then
            datesTimeSheets = getTimePeriods(UserKeyTS, companyKey)
        End If

        ' With no end date, the end is taken from the period whose BeginPeriod equals the start
        ' exactly. If no period matches, endDateTimesheet keeps its default value and -607 is
        ' returned.
        If EndDate = "" Then
            For Each row As DataRow In datesTimeSheets.Rows
                If beginDateTimesheet = CType(row("BeginPeriod"), DateTime) Then
                    endDateTimesheet = CType(row("EndPeriod"), DateTime)
                End If
            Next
            If endDateTimesheet = Nothing Then
                appendError("-607")
                Return response
            End If
        End If

        ' Only periods marked Exists are checked. Two ranges overlap when the new end is on or
        ' after the existing begin and the new begin is on or before the existing end. Because
        ' both bounds are inclusive, sharing a single boundary day already counts as overlap.
        If Not AllowOverLap Then
            For Each row As DataRow In datesTimeSheets.Rows
                If row("AlreadyCreated").ToString() = "Exists" Then
                    'Check overlap both begining and end
                    If endDateTimesheet >= CType(row("BeginPeriod"), DateTime) Then
                        If beginDateTimesheet <= CType(row("EndPeriod"), DateTime) Then
                            appendError("-210")
                            Return response
                        End If
                    End If
                End If
            Next
        End If

        'If customs not allowed check if range equals a period.
        If Not AllowCustomDates Then
            ' Both the start and the end must equal the same period. A range that fits inside a
            ' period but is shorter is still rejected with -607.
            Dim isCustomRangeEqualPeriod As Boolean = False
            For Each row As DataRow In datesTimeSheets.Rows
                If beginDateTimesheet = CType(row("BeginPeriod"), DateTime) And endDateTimesheet = CType(row("EndPeriod"), DateTime) Then
                    isCustomRangeEqualPeriod = True
                End If
            Next
            If Not isCustomRangeEqualPeriod Then
                appendError("-607")
                Return response
            End If
        End If

        Try
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", UserKeyTS)
            db.AddParameter("@StartDate", u.DBValue(beginDateTimesheet))
            db.AddParameter("@EndDate", u.DBValue(endDateTimesheet))
            ' New timesheets are always inserted with status 1, whatever the request holds.
            db.AddParameter("@Status", 1)
            db.AddParameter("@ApprovalComments", u.DBValue(ApprovalCommentsTS))
            db.AddParameter("@DateCreated", u.DBValue(DateCreatedTS))
            db.AddParameter("DateSubmitted", u.DBValue(DateSubmittedTS))
            db.AddParameter("DateApproved", u.DBValue(DateApprovedTS))
            db.ExecNonQuery("sptTimeSheetInsert")
            ' The new key comes back in ReturnValue. A return of 0 or below with no errors adds
            ' neither a key nor an error.
            If db.ErrorCount = 0 Then
                If db.ReturnValue > 0 Then
                    data.Add("TimesheetKey", db.ReturnValue)
                End If
            Else
                appendError("-703")
            End If

        Catch ex As Exception
            appendError(ex.Message)
        End Try
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Client or vendor logins never delete. With billingeditanyone, a caller deletes any
    ''' timesheet, or only those with status 3 or below if accteditanytime is missing. Without
    ''' billingeditanyone, a caller deletes only their own timesheets, under the same status limit
    ''' unless they hold accteditanytime. A timesheet that isn't found ends in -306.
    ''' </summary>
    Public Function deleteTimesheet(ByVal request As ASObject) As ASObject
        'Inputs: TimeSheetKey
        'Outputs: none.
        If Not initRequest(request) Then Return response
        Dim userCanDelete As Boolean = False
        Dim user As DataRow = f.GetUserRow(userKey)
        If user("ClientVendorLogin") = 1 Then
            userCanDelete = False
        Else
            Dim timesheet As New DataTable

            timesheet = getTimesheet(parms("TimeSheetKey"))
            If timesheet.Rows.Count > 0 Then
                If hasRight("billingeditanyone") Then
                    If hasRight("accteditanytime") Then
                        userCanDelete = True
                    Else
                        If CInt(timesheet.Rows(0)("Status")) <= 3 Then
                            userCanDelete = True
                        End If
                    End If
                Else
                    If hasRight("accteditanytime") Then
                        If CLng(timesheet.Rows(0)("UserKey")) = userKey Then
                            userCanDelete = True
                        End If
                    Else
                        If CLng(timesheet.Rows(0)("UserKey")) = userKey And CInt(timesheet.Rows(0)("Status")) <= 3 Then
                            userCanDelete = True
                        End If
                    End If
                End If
            End If
        End If

        If userCanDelete = False Then
            appendError("-306")
            Return setResponse()
        End If
        db.RemoveParameters()
        db.AddParameter("@Entity", "tTimeSheet")
        db.AddParameter("@EntityKey", parms("TimeSheetKey"))
        db.AddParameter("@UserKey", -1)
        ' Task percent-complete validation runs before the delete. A negative result stops it with
        ' -803.
        db.ExecNonQuery("spTaskValidatePercCompDeleteHeader")
        If db.ReturnValue < 0 Then
            appendError("-803")
            Return setResponse()
        End If

        db.RemoveParameters()
        db.AddParameter("@TimeSheetKey", parms("TimeSheetKey"))
        db.AddParameter("@UserKey", userKey)
        db.ExecNonQuery("sptTimeSheetDelete")

        If db.ReturnValue < 0 Then
            ' Only return codes -3 to -6 are mapped to messages. Any other negative value adds no
            ' error.
            Select Case db.ReturnValue
                Case -3
                    appendError("-303")
                Case -6
                    appendError("-308")
                Case -5
                    appendError("-305")
                Case -4
                    appendError("-304")
            End Select
        Else
            ' The notification is sent only when the delete returned a non-negative value.
            u.notificationApprovalStatusUpdate(companyKey, userKey, Utilities.NotificationType.Timesheet, u.OverrideBlank(parms("TimeSheetKey"), 0, ""), "deleted")
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Applies the same status and comments to every key through changeTimesheetStatus on a
    ''' separate Time object, with fresh parameters for each key. A failure on one key is copied
    ''' into this response, and the loop goes on with the rest, so some keys can change while others
    ''' fail.
    ''' </summary>
    Public Function changeTimesheetStatusMultiple(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim timeSheetKeys As Array = CType(parms("timeSheetKeys"), Array)

        Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

        Dim obj As New Time
        For Each timeSheetKey As Long In timeSheetKeys
            ro.clearParams()
            ro.addParam("timesheetKey", timeSheetKey)
            ro.addParam("status", u.OverrideBlank(parms("status"), 1, ""))
            ro.addParam("comments", u.OverrideBlank(parms("comments")))
            Dim res As ASObject = obj.changeTimesheetStatus(ro)
            If responseErrorsExist(res) Then
                appendError(getResponseErrorMessage(res))
            End If
        Next

        Return setResponse()
    End Function

End Class
End Namespace
