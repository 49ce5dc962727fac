' Serves client remote calls that create, list, edit and delete scheduled report deliveries, and
' that run one scheduled report on request. Each schedule is a calendar event whose ReportOptions
' column holds the report's settings as JSON. Every public entry point first calls initRequest,
' which validates the request through the base handler and builds the per-request Calendar held in
' cal; entry points that change an existing schedule check tCalendarReport access before writing.
' Loading rebuilds the recurrence-pattern fields the client edits from the stored Freq, Interval
' and ByMonthDay values, and saving passes the event to cal.updateMeeting before recording the
' report link. Running a schedule either sends a keyed custom report to the listing manager, or
' picks a standard report class in getReportRPT after getReportOptions and updateFinancialRange
' have shifted its saved relative date ranges to the current date.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Drawing
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Admin
''' <summary>
''' Each public Function returns the ASObject response the client receives: most finish through
''' setResponse, and deleteMultipleReportSchedule returns response directly. Every one returns early
''' with the base handler's response when initRequest fails, so no data is read or written for a
''' request that failed validation.
''' </summary>
Public Class ReportSchedule
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Created again in every successful initRequest and used by the load, save and delete paths
    ''' for event and attendee work, so no method may touch cal before initRequest has returned True
    ''' for the current request.
    ''' </summary>
    Private cal As Calendar

#Region "Constants"

    ' @FrequencyType
    Public Const FREQ_DAILY As String = "DAILY"
    ''' <summary>
    ''' Weekly schedules get no pattern field of their own: the readers below only raise a stored
    ''' Interval of 0 or blank to 1 so the client always shows a repeat-every value of at least one
    ''' week.
    ''' </summary>
    Public Const FREQ_WEEKLY As String = "WEEKLY"
    Public Const FREQ_MONTHLY As String = "MONTHLY"
    Public Const FREQ_YEARLY As String = "YEARLY"

    ' @DayPattern
    Public Const DAILY_DAY_PATTERN_DAY_NUMBER As Integer = 0
    ''' <summary>
    ''' Chosen from the stored Interval when Freq is DAILY: a positive Interval selects DAY_NUMBER
    ''' (every n days), and an Interval of 0 or blank selects WEEK_DAY.
    ''' </summary>
    Public Const DAILY_DAY_PATTERN_WEEK_DAY As Integer = 1

    ' @MonthPattern
    Public Const MONTHLY_MONTH_PATTERN_DAY As Integer = 0
    ''' <summary>
    ''' Chosen from ByMonthDay when Freq is MONTHLY: a positive ByMonthDay selects the DAY pattern
    ''' with the interval copied to IntervalA, otherwise the WEEK pattern with the interval in
    ''' IntervalB and a DaysOption derived from the day flags.
    ''' </summary>
    Public Const MONTHLY_MONTH_PATTERN_WEEK As Integer = 1

    ' @YearPattern
    Public Const YEARLY_YEAR_PATTERN_DATE As Integer = 0
    ''' <summary>
    ''' Chosen from ByMonthDay when Freq is YEARLY, as for monthly: DATE copies ByMonth into
    ''' ByMonthA, and WEEK copies it into ByMonthB together with BySetPos and a DaysOption.
    ''' </summary>
    Public Const YEARLY_YEAR_PATTERN_WEEK As Integer = 1

    ' @DaysOption
    Public Const DAYS_OPTION_SUNDAY As Integer = 1
    ''' <summary>
    ''' Single-day values run Sunday first from 1 to 7, which is DayOfWeek plus one; setDaysOption
    ''' writes these same numbers as literals, so renumbering them here would not change what it
    ''' stores.
    ''' </summary>
    Public Const DAYS_OPTION_MONDAY As Integer = 2
    Public Const DAYS_OPTION_TUESDAY As Integer = 3
    Public Const DAYS_OPTION_WEDNESDAY As Integer = 4
    Public Const DAYS_OPTION_THURSDAY As Integer = 5
    Public Const DAYS_OPTION_FRIDAY As Integer = 6
    Public Const DAYS_OPTION_SATURDAY As Integer = 7
    ''' <summary>
    ''' WEEKDAY is stored when Monday through Friday are all flagged, and WEEKEND_DAY when Saturday
    ''' and Sunday are both flagged (and the weekday test failed); see setDaysOption for the
    ''' precedence.
    ''' </summary>
    Public Const DAYS_OPTION_WEEKDAY As Integer = 8
    Public Const DAYS_OPTION_WEEKEND_DAY As Integer = 9

    ' Date Ranges
    Public Const CUSTOM As Integer = -1
    ''' <summary>
    ''' CUSTOM and ALL are the two keys for which updateFinancialRange leaves the saved StartDate
    ''' and EndDate untouched; every other key overwrites them with dates computed from today.
    ''' </summary>
    Public Const ALL As Integer = 0
    Public Const TODAY As Integer = 1
    Public Const THIS_WEEK As Integer = 2
    Public Const THIS_WEEK_TO_DATE As Integer = 3
    Public Const THIS_MONTH As Integer = 4
    Public Const THIS_MONTH_TO_DATE As Integer = 5
    ''' <summary>
    ''' The fiscal keys measure quarters and years from the company's FirstMonth preference, read in
    ''' updateFinancialRange with 1 as its fallback, so with no preference they follow calendar
    ''' quarters and years.
    ''' </summary>
    Public Const THIS_FISCAL_QTR As Integer = 6
    Public Const THIS_FISCAL_QTR_TO_DATE As Integer = 7
    Public Const THIS_FISCAL_YEAR As Integer = 8
    Public Const THIS_FISCAL_YEAR_TO_DATE As Integer = 9
    Public Const YESTERDAY As Integer = 10
    Public Const LAST_WEEK As Integer = 11
    Public Const LAST_WEEK_TO_DATE As Integer = 12
    Public Const LAST_MONTH As Integer = 13
    Public Const LAST_MONTH_TO_DATE As Integer = 14
    Public Const LAST_FISCAL_QTR As Integer = 15
    Public Const LAST_FISCAL_QTR_TO_DATE As Integer = 16
    Public Const LAST_FISCAL_YEAR As Integer = 17
    Public Const LAST_FISCAL_YEAR_TO_DATE As Integer = 18
    Public Const NEXT_WEEK As Integer = 19
    ''' <summary>
    ''' Covers four whole Monday-to-Sunday weeks starting with the current week, 28 days in all,
    ''' rather than the four weeks after it.
    ''' </summary>
    Public Const NEXT_4_WEEKS As Integer = 20
    Public Const NEXT_MONTH As Integer = 21
    Public Const NEXT_FISCAL_QTR As Integer = 22
    Public Const NEXT_FISCAL_YEAR As Integer = 23
    Public Const ALL_TO_DATE As Integer = 24
    Public Const LAST_YEAR As Integer = 25
    ''' <summary>
    ''' Not contiguous with the other keys; any key without a Case in updateFinancialRange, for
    ''' example 30, falls to Case Else and yields a range of today only.
    ''' </summary>
    Public Const LAST_MONTH_YEAR_TO_DATE As Integer = 44

#End Region

    ' The base class maps the client request to the @parms hashtable and validates security tickets (when able).
    ' @request object passed from client has 1 main element:
    '	@parms - Hashtable of parameters used for client->server communication
    ' A calendar object is created for the requested method once the base validation succeeds.
    Public Overrides Function initRequest(ByVal request As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean

        ' When base validation fails, cal and permissions are left as they were and False is
        ' returned, so every caller returns the base response untouched instead of reaching code
        ' that needs cal.
        If MyBase.initRequest(request, validateTicket, validateClientLogin) Then
            ' The application string combines the called method name and an optional appName, e.g.
            ' methodName loadList with appName Admin gives WJApp_loadList_Admin, and without
            ' appName just WJApp_loadList.
            Dim appStr As String = "WJApp_" & request("methodName")
            If u.OverrideBlank(parms("appName")).Length > 0 Then
                appStr &= "_" & parms("appName")
            End If

            ' The Calendar is built for the current user, company and application string, and
            ' permissions is then taken from its rights, so rights differ between methods and
            ' appName values.
            cal = New Calendar(userKey, companyKey, appStr)
            permissions = cal.rights

            Return True
        Else
            ' validation failed so error returned from base class can be returned to client without getting data
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns everything the schedule editor needs for one schedule: the event with its
    ''' recurrence-pattern and label fields, the parsed report options, the attendees and the report
    ''' activity rows. A positive CalendarKey loads the stored schedule; otherwise a new recurring
    ''' event is prepared with default folder, time zone and creator values.
    ''' </summary>
    Public Function loadReportSchedule(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        ' Package setup data is only added when the client reports that it has not been loaded
        ' yet, so repeat openings of the editor skip it.
        If Not loaded("loaded") Then
            packageSetup(data)
        End If

        ' Without the adminsetup_scheduleReports right an access-denied response is returned
        ' before any schedule row is read.
        If Not hasRight("adminsetup_scheduleReports", True) Then
            Return setResponseAccessDenied()
        End If

        ' A missing, blank or zero CalendarKey is treated as a request for a new schedule.
        Dim existingID As Long = u.OverrideBlank(parms("CalendarKey"), 0, "")
        Dim calendarUpdateLogKey As Long = u.OverrideBlank(parms("CalendarUpdateLogKey"), 0, "")
        Dim e As ASObject
        Dim isNew As Boolean = True
        ' The user's rights object supplies the time-zone index used to turn stored times into the
        ' user's local time below.
        Dim myRights As New GALTEVIO.Framework.Rights(userKey, True)
        Dim tz As GALTEVIO.Framework.TimeZoneUtil
        Dim createdBy As String
        ' If the schedule exists, load its details; otherwise set up a new one.

        If existingID > 0 Then
            isNew = False
            d.RemoveParameters(False)
            d.AddParameter("@CalendarKey", existingID, 0)
            ' The procedure returns three tables that are used by position: 0 is the schedule row,
            ' 1 the attendees and 2 the report activity; Rows(0) is read directly, so the key must
            ' match a stored schedule.
            Dim ds As DataSet = d.ExecuteDataset("sptCalendarGetScheduleReport")

            Dim scheduleTable As DataTable = ds.Tables(0)
            ' EventStart, EventEnd and DateCreated are converted before the row is copied into e,
            ' so the client edits local times.
            u.TableToLocalTime(scheduleTable, "EventStart,EventEnd,DateCreated", myRights.TimeZoneIndex, userKey)
            e = u.getASObjectFromDataRow(scheduleTable.Rows(0))
            Dim json As GALTEVIO.Framework.Converters.WJsonSerializer = New GALTEVIO.Framework.Converters.WJsonSerializer
            Dim reportOptionsSer As System.String = e.Item("ReportOptions")
            ' Carriage returns and line feeds are removed before deserializing, matching what
            ' updateReportSchedule does before it stores the JSON; loadList and
            ' createScheduledReports strip the same way.
            reportOptionsSer = reportOptionsSer.Replace(vbCr, "").Replace(vbLf, "")
            Dim reportOptions As ASObject = json.DeserializeObject(reportOptionsSer)
            ' ReportOptions carries DisplayOptions (an array for the display settings panel) and
            ' ReportData (an object whose dataset value becomes DataSetName below).
            Dim displayOptions As Array = reportOptions.Item("DisplayOptions")
            Dim reportData As ASObject = reportOptions.Item("ReportData")
            data("reportOptions") = reportOptions  'Will be used to populate the schedule options section
            data("scheduleOptions") = displayOptions 'Will be used to populate the schedule display settings. Set view as default;
            data("reportData") = reportData
            dt = ds.Tables(1) ' attendees

            Dim dt2 As DataTable = ds.Tables(2)
            u.TableToLocalTime(dt2, "DateCreated", myRights.TimeZoneIndex, userKey)
            data("attendees") = dt
            data("reportActivity") = dt2
            ' Interval is normalised to an Integer with 0 for blank, and tmpInt carries that value
            ' into the pattern selection below.
            Dim tmpInt As Integer = u.OverrideBlank(e("Interval"), 0, "")
            e("Freq") = u.OverrideBlank(e("Freq"))
            e("Interval") = tmpInt
            e("DataSetName") = u.OverrideBlank(reportOptions("ReportData")("dataset"))

            ' Rebuilds the client's pattern fields from the stored rule. Example: MONTHLY with
            ' ByMonthDay 15 and Interval 2 gives MonthPattern 0 and IntervalA 2; MONTHLY with
            ' ByMonthDay 0, Interval 1 and only Mo flagged gives MonthPattern 1, IntervalB 1 and
            ' DaysOption 2. Any other Freq value sets no pattern field.
            Select Case u.OverrideBlank(e("Freq"))
                Case FREQ_DAILY
                    ' Interval 3 means every third day (DAY_NUMBER); Interval 0 is read as the
                    ' every-weekday pattern.
                    If tmpInt > 0 Then
                        e("DayPattern") = DAILY_DAY_PATTERN_DAY_NUMBER
                    Else
                        e("DayPattern") = DAILY_DAY_PATTERN_WEEK_DAY
                    End If

                Case FREQ_WEEKLY
                    ' Both e and tmpInt are raised to 1 so the saved rule and the value used
                    ' afterwards agree.
                    If tmpInt = 0 Then
                        e("Interval") = 1
                        tmpInt = 1
                    End If


                Case FREQ_MONTHLY
                    If u.OverrideBlank(e("ByMonthDay"), 0, "") > 0 Then
                        e("MonthPattern") = MONTHLY_MONTH_PATTERN_DAY
                        e("IntervalA") = tmpInt
                    Else
                        e("MonthPattern") = MONTHLY_MONTH_PATTERN_WEEK
                        e("IntervalB") = tmpInt
                        setDaysOption(e)
                    End If

                Case FREQ_YEARLY
                    ' ByMonthDay is rewritten in its normalised numeric form so the DATE pattern
                    ' receives a number even when it was stored as text.
                    If u.OverrideBlank(e("ByMonthDay"), 0, "") > 0 Then
                        e("YearPattern") = YEARLY_YEAR_PATTERN_DATE
                        e("ByMonthA") = u.OverrideBlank(e("ByMonth"), 0, "")
                        e("ByMonthDay") = u.OverrideBlank(e("ByMonthDay"), 0, "")
                    Else
                        e("YearPattern") = YEARLY_YEAR_PATTERN_WEEK
                        e("ByMonthB") = u.OverrideBlank(e("ByMonth"), 0, "")
                        e("BySetPos") = u.OverrideBlank(e("BySetPos"), 0, "")
                        setDaysOption(e)
                    End If
            End Select
            ' Labels are added after the Select so they are produced for every frequency; BySetPos
            ' is tested for nonzero, so negative positions also get a label.
            If u.OverrideBlank(e("BySetPos"), 0, "") <> 0 Then
                e("BySetPosLabel") = Calendar.weekLabel(e("BySetPos"))
            End If
            ' DaysOption only exists here when setDaysOption ran (monthly or yearly week patterns)
            ' and found a flagged day.
            If u.OverrideBlank(e("DaysOption"), 0, "") > 0 Then
                e("DaysOptionLabel") = Calendar.daysOptionLabel(e("DaysOption"))
            End If
            ' MonthName gives the culture's full month name for ByMonth 1 to 12.
            If u.OverrideBlank(e("ByMonth"), 0, "") > 0 Then
                e("ByMonthLabel") = MonthName(e("ByMonth"))
            End If
        Else
            ' recurrenceDescription is passed to newMeeting as 0; the event it returns becomes e,
            ' with its otherLists consumed in the isNew block at the end.
            Dim recurrenceDescription As Integer = 0
            e = cal.newMeeting(0, recurrenceDescription)
            e("TimeZoneIndex") = u.OverrideBlank(timeZoneIndex, 35, "")

            ' CreatedByUser is filled now because the CreatedByLabel built below is read from it
            ' for both new and existing schedules.
            e("CreatedByUser") = u.OverrideBlank(userName) ' Needs to be populated here so label can be set

            e("UserName") = u.OverrideBlank(userName, "")
            e("CreatedBy") = u.OverrideBlank(userKey, 0, "")
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey)
            ' The default content folder key for the company comes back as the procedure's return
            ' value, not as a result set.
            d.ExecNonQuery("sptCalendarScheduleReportGetDefaultCMFolder")
            Dim actualFolderKey As Long = d.ReturnValue
            e("ActualFolderKey") = actualFolderKey 'Populate default Folder = Default Report
            e("ActualFolderName") = "Default Report"
            ' New schedules start as recurring and not blocking time on the schedule; Recurring 1
            ' also makes the code below set RecurringOption 2.
            e("Recurring") = 1
            e("BlockOutOnSchedule") = 0

        End If
        ' Covers an e of Nothing from either branch, reporting error -101 instead of building
        ' labels on a missing event.
        If e Is Nothing Then
            appendError("-101", "row")
            Return setResponse()
        End If


        tz = New GALTEVIO.Framework.TimeZoneUtil

        ' TimeZoneName turns the stored index into the name shown beside the event times.
        e.Item("TimeZoneName") = tz.TimeZoneName(u.OverrideBlank(e.Item("TimeZoneIndex"), 35, ""))

        createdBy = "Created By: " & u.OverrideBlank(e.Item("CreatedByUser"))

        ' A DateCreated that cannot be converted or formatted is ignored by the empty Catch,
        ' leaving the label as the creator name alone.
        If Not e.Item("DateCreated") Is Nothing Then
            Try
                createdBy &= " (" & u.FormatDate(tz.ToLocalTime(e.Item("DateCreated"), timeZoneIndex), culture, 0) & ")"
            Catch ex As Exception

            End Try

        End If

        e.Item("CreatedByLabel") = createdBy

        ' Set recurrence description flag
        If u.OverrideBlank(e.Item("ParentKey"), 0, "") > 0 Then
            ' A positive ParentKey marks one changed occurrence of a series; its fixed description
            ' also stops the edit default below from applying. A series without a parent that is
            ' recurring gets RecurringOption 2 instead.
            e.Item("RecurrenceDescription") = "Modified occurrence - Click to edit series"
        ElseIf u.OverrideBlank(e.Item("Recurring"), 0, "") = 1 Then
            e.Item("RecurringOption") = 2

        End If

        ' Set to description for client-side handling
        If u.OverrideBlank(e.Item("RecurrenceDescription")).Length = 0 Then e.Item("RecurrenceDescription") = "edit"

        ' Needed so organizer does not become attendee when IsPublic = 1
        e.Item("OldIsPublic") = e.Item("IsPublic")
        ' e is stored by reference, so reminderLabel and the removal of otherLists below still
        ' reach the scheduleReport the client receives.
        data("scheduleReport") = e
        ' Drop-down sources for the week-position and days-option pickers, taken from shared
        ' Calendar lists.
        data("weekList") = Calendar.weekDD
        data("daysOptionList") = Calendar.daysOptionDD

        ' ReminderTime falls back to 0 when blank before its label is looked up.
        e.Item("reminderLabel") = Calendar.reminderLabel(u.OverrideBlank(e.Item("ReminderTime"), 0, ""))

        ' Only a new schedule takes its organizer, attendees and resources from the otherLists
        ' that newMeeting returned; an existing one already set attendees from table 1 above.
        If isNew Then
            ' new meeting so otherLists has lists for organizer, resources, etc.
            Dim otherLists As ASObject = e.Item("otherLists")
            ' otherLists is removed from the event so it is not sent back inside scheduleReport;
            ' its attendee data goes out as the separate organizer, attendees and resources
            ' entries.
            e.Item("otherLists") = Nothing

            ' create attendee list from input parameters
            Dim scheduleAttendees As AttendeeList = cal.getAttendeeList(otherLists("attendees"))

            ' Replaces the attendees entry only on the new-schedule path, with the list split into
            ' organizer, attendees and resources.
            With scheduleAttendees
                data("organizer") = .organizer
                data("attendees") = .attendees
                data("resources") = .resources
            End With
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the company's scheduled reports, optionally narrowed to those whose stored options
    ''' name one report ID or report key, with EventStart converted to the user's local time.
    ''' </summary>
    Public Function loadList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' Package setup data is only added when the client says it is not loaded yet, here with
        ' the list-specific setup arguments.
        If Not loaded("loaded") Then packageSetup(data, "", "adminUserSettings", "", "scheduledReportList")

        Dim myRights As New GALTEVIO.Framework.Rights(userKey, True)

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        ' The list is always company-wide; narrowing to one report happens in memory below rather
        ' than in the procedure.
        dt = d.ExecuteDataTable("sptCalendarScheduleReportGetList")
        ' The filter block runs when either reportID or reportKey is present; when both are given,
        ' only reportID is used to filter.
        If (parms("reportID") IsNot Nothing = True) Or (parms("reportKey") IsNot Nothing = True) Then
            ' Added with DataColumn's default String type, so ReportKey is filtered as text and
            ' compared against a quoted value.
            dt.Columns.Add(New DataColumn("ReportID"))
            dt.Columns.Add(New DataColumn("ReportKey"))
            Dim json As GALTEVIO.Framework.Converters.WJsonSerializer = New GALTEVIO.Framework.Converters.WJsonSerializer

            ' Each row's ReportOptions JSON is parsed to copy its ReportID and ReportKey into the
            ' new columns; assigning through the late-bound dr sets the DataRow's own columns.
            For Each dr As Object In dt.Rows
                Dim e As ASObject = u.getASObjectFromDataRow(dr)

                Dim reportOptionsSer As System.String = e.Item("ReportOptions")
                reportOptionsSer = reportOptionsSer.Replace(vbCr, "").Replace(vbLf, "")
                Dim reportOptions As ASObject = json.DeserializeObject(reportOptionsSer)
                Dim reportID As String = reportOptions.Item("ReportID")
                Dim reportKey As String = reportOptions.Item("ReportKey")
                dr("ReportID") = reportID
                dr("ReportKey") = reportKey

            Next
            ' The single quote in a filter value is doubled for DataView RowFilter syntax, so a
            ' value a'b becomes 'a''b' inside the expression.
            Dim currentView As DataView = New DataView(dt)
            If parms("reportID") IsNot Nothing Then
                currentView.RowFilter = "ReportID = '" & CStr(parms("reportID")).Replace("'", "''") & "'"
            ElseIf parms("reportKey") IsNot Nothing Then
                currentView.RowFilter = "ReportKey = '" & CStr(parms("reportKey")).Replace("'", "''") & "'"
            End If

            ' ToTable returns a new table with only the rows that pass the filter, and that table
            ' replaces dt.
            dt = currentView.ToTable
        End If


        ' Conversion runs after filtering, so only the returned rows are converted.
        If dt IsNot Nothing Then
            u.TableToLocalTime(dt, "EventStart", myRights.TimeZoneIndex)
        End If

        data("list") = dt

        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves a schedule sent from the editor: report options are serialized into the event, the
    ''' event and its attendees are saved through cal.updateMeeting, and on success the report link
    ''' fields and SendNoData are written for the saved calendar key, which is returned in the
    ''' response.
    ''' </summary>
    Public Function updateReportSchedule(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return response
        End If


        Dim json As GALTEVIO.Framework.Converters.WJsonSerializer = New GALTEVIO.Framework.Converters.WJsonSerializer
        ' reportSchedule is the event object as edited on the client; its ReportID, ViewKey and
        ' ReportKey are stored later as the report link.
        Dim e As ASObject = parms("reportSchedule")
        Dim reportID As String = u.OverrideBlank(e("ReportID"), "")
        Dim viewKey As Long = u.OverrideBlank(e("ViewKey"), 0, "")
        Dim reportKey As Long = u.OverrideBlank(e("ReportKey"), 0, "")
        ' A blank SendNoData falls back to 1 before it is written below.
        Dim sendNoData As Integer = u.OverrideBlank(e("SendNoData"), 1, "") 'Info on if they want to send the no data reports.

        ' The options are serialized with dates in a fixed year-month-day T hour:minute:second
        ' form, and line breaks are removed so loadReportSchedule can parse the stored text the
        ' same way.
        Dim reportOptionsSer As System.String = json.SerializeASObject(parms("reportOptions"), "yyyy'-'MM'-'dd'T'HH':'mm':'ss")
        reportOptionsSer = reportOptionsSer.Replace(vbCr, "").Replace(vbLf, "")
        e("ReportOptions") = reportOptionsSer
        Dim existingID As Long = u.OverrideBlank(e("CalendarKey"), 0, "")

        ' New schedules (key 0) skip the access check; saving over an existing key needs access to
        ' that tCalendarReport record.
        If existingID > 0 And checkAccess("tCalendarReport", existingID) = False Then
            Return setResponseAccessDenied()
        End If

        Dim addedItems As New ArrayList()
        Dim updatedItems As New ArrayList()
        Dim deletedItems As New ArrayList()

        ' A non-empty OriginalStart is converted to UTC using the event's own TimeZoneIndex before
        ' saving.
        If e("OriginalStart") > "" Then e("OriginalStart") = u.ToUTCTime(e("OriginalStart"), e("TimeZoneIndex"))

        Dim links As Array = parms("links")
        If links Is Nothing Then links = (New ArrayList).ToArray()

        ' The DataManager is given empty insert, update and delete arrays, so updateMeeting
        ' receives no item changes besides the event and attendees.
        Dim updates As New GALTEVIO.Framework.DataManager(Nothing)
        With updates
            .insertedItems = addedItems.ToArray
            .updatedItems = updatedItems.ToArray
            .deletedItems = deletedItems.ToArray
        End With

        ' Attendees come from the organizer, attendees and resources parameters, so the client
        ' must send the full lists.
        Dim savedSchedule As ASObject = cal.updateMeeting(e, _
                      New AttendeeList(parms("organizer"), parms("attendees"), _
                      parms("resources")), updates)
        ' On failure only the error message is added; no link update runs and no CalendarKey is
        ' put in the response.
        If responseErrorsExist(savedSchedule) Then
            appendError(getResponseErrorMessage(savedSchedule), "row")

        Else
            ' The link and SendNoData are written only when the saved event reports a positive
            ' calendarKey.
            If u.OverrideBlank(savedSchedule("calendarKey"), 0, "") > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@CalendarKey", savedSchedule("calendarKey"), 0)
                d.AddParameter("@ReportID", u.DBValue(reportID), 0)
                d.AddParameter("@ViewKey", u.DBValue(viewKey, 0), 0)
                d.AddParameter("@ReportKey", u.DBValue(reportKey, 0), 0)

                d.ExecNonQuery("sptCalendarScheduledReportUpdate")
                ' SendNoData is an Integer here, so only a number is placed into the text command
                ' for the saved key.
                Dim CalendarSendNoData As String = "update tCalendar set SendNoData = " & sendNoData.ToString() & "  where CalendarKey = " & u.SQLKey(savedSchedule("calendarKey"))
                d.ExecNonQuery(CommandType.Text, CalendarSendNoData, True)
            End If
            response("CalendarKey") = (u.OverrideBlank(savedSchedule("calendarKey"), 0, ""))

        End If

        Return setResponse()

    End Function
    ''' <summary>
    ''' Rewrites only the report link (ReportID, ViewKey, ReportKey) of an existing schedule without
    ''' resaving the calendar event, and returns the key in data rather than in response.
    ''' </summary>
    Public Function updateMissingDataReportSchedule(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then
            Return response
        End If


        Dim e As ASObject = parms("reportSchedule")
        Dim existingID As Long = u.OverrideBlank(e("CalendarKey"), 0, "")
        Dim reportID As String = u.OverrideBlank(e("ReportID"), "")
        Dim viewKey As Long = u.OverrideBlank(e("ViewKey"), 0, "")
        Dim reportKey As Long = u.OverrideBlank(e("ReportKey"), 0, "")
        ' The access check only applies to a positive key; a key of 0 still reaches the update
        ' procedure.
        If existingID > 0 And checkAccess("tCalendarReport", existingID) = False Then
            Return setResponseAccessDenied()
        End If
        d.RemoveParameters(False)
        d.AddParameter("@CalendarKey", existingID, 0)
        d.AddParameter("@ReportID", u.DBValue(reportID), 0)
        d.AddParameter("@ViewKey", u.DBValue(viewKey, 0), 0)
        d.AddParameter("@ReportKey", u.DBValue(reportKey, 0), 0)

        d.ExecNonQuery("sptCalendarScheduledReportUpdate")
        data("CalendarKey") = existingID
        Return setResponse()
    End Function
    ''' <summary>
    ''' Deletes one schedule through cal.deleteMeeting and, once that succeeds, removes the
    ''' generated files of each report activity row not already marked deleted.
    ''' </summary>
    Public Function deleteReportSchedule(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If

        ' reportSchedule must be present; its CalendarKey picks both the access check and the rows
        ' read below.
        Dim currentCalendarKey As Long = u.OverrideBlank(parms("reportSchedule")("CalendarKey"), 0, "")
        If currentCalendarKey > 0 And checkAccess("tCalendarReport", currentCalendarKey) = False Then
            Return setResponseAccessDenied()
        End If
        d.RemoveParameters(False)
        d.AddParameter("@CalendarKey", currentCalendarKey, 0)

        ' Table 2 of this procedure holds the report activity rows, each with the
        ' CalendarReportKey and CompanyKey that locate its output folder.
        Dim ds As DataSet = d.ExecuteDataset("sptCalendarGetScheduleReport")

        Dim tmp1 As Array = u.getArrayFromDataTable(ds.Tables(2))
        ' Without an attendees parameter the stored attendees are loaded through cal.getAttendees;
        ' otherwise the lists sent by the client are used for the delete.
        If parms("attendees") Is Nothing Then
            If Not cal.deleteMeeting(parms("reportSchedule"), cal.getAttendees(currentCalendarKey)) Then
                appendError("-103", "row")
            Else
                ' Files are removed only after the calendar delete succeeds, so a failed delete
                ' (error -103) leaves the report output in place.
                For i As Integer = 0 To tmp1.Length - 1
                    If u.OverrideBlank(tmp1(i)("Deleted"), 0, "") = 0 Then
                        deleteScheduledReportsByKey(tmp1(i)("CalendarReportKey"), tmp1(i)("CompanyKey"))
                    End If
                Next
            End If
        Else
            ' Same as the branch above except that organizer, attendees and resources come from
            ' the request.
            If Not cal.deleteMeeting(parms("reportSchedule"), _
                      New AttendeeList(parms("organizer"), parms("attendees"), _
                      parms("resources"))) Then
                appendError("-103", "row")
            Else
                For i As Integer = 0 To tmp1.Length - 1
                    If u.OverrideBlank(tmp1(i)("Deleted"), 0, "") = 0 Then
                        deleteScheduledReportsByKey(tmp1(i)("CalendarReportKey"), tmp1(i)("CompanyKey"))
                    End If
                Next
            End If
        End If


        Return setResponse()
    End Function
    ''' <summary>
    ''' Deletes every schedule in a comma-separated keys string. All keys are access-checked before
    ''' any deletion, then each schedule is reloaded, given the pattern fields deleteMeeting works
    ''' from, deleted, and has its report output files removed.
    ''' </summary>
    Public Function deleteMultipleReportSchedule(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If
        Try
            Dim deleteKeys As String = parms("keys")
            ' Splitting gives one string per key, e.g. "12,40" gives "12" and "40"; the strings
            ' are passed to the procedure as they are.
            Dim tmpArray As Array = deleteKeys.Split(",")
            Dim e As ASObject
            ' A single denied key returns access denied before anything is deleted; keys that are
            ' 0 or not numeric skip the check.
            For Each checkKeyObj As Object In tmpArray
                Dim checkKey As Long = u.OverrideBlank(checkKeyObj, 0, "")
                If checkKey > 0 And checkAccess("tCalendarReport", checkKey) = False Then
                    Return setResponseAccessDenied()
                End If
            Next
            ' Each key is handled on its own: a failed deleteMeeting adds error -103 and the loop
            ' moves on to the next key.
            For Each calendarKey As Object In tmpArray
                d.RemoveParameters(False)
                d.AddParameter("@CalendarKey", calendarKey, 0)

                Dim ds As DataSet = d.ExecuteDataset("sptCalendarGetScheduleReport")

                Dim dt As DataTable = ds.Tables(0)
                e = u.getASObjectFromDataRow(dt.Rows(0))
                ' The pattern fields are rebuilt with the same rules as loadReportSchedule,
                ' without the display labels, so deleteMeeting sees the event in the form the
                ' editor would send.
                Dim intervalx As Integer = u.OverrideBlank(e("Interval"), 0, "")
                e("Freq") = u.OverrideBlank(e("Freq"))
                e("Interval") = intervalx

                Select Case u.OverrideBlank(e("Freq"))
                    Case FREQ_DAILY
                        If intervalx > 0 Then
                            e("DayPattern") = DAILY_DAY_PATTERN_DAY_NUMBER
                        Else
                            e("DayPattern") = DAILY_DAY_PATTERN_WEEK_DAY
                        End If

                    Case FREQ_WEEKLY
                        If intervalx = 0 Then
                            e("Interval") = 1
                            intervalx = 1
                        End If

                    Case FREQ_MONTHLY
                        If u.OverrideBlank(e("ByMonthDay"), 0, "") > 0 Then
                            e("MonthPattern") = MONTHLY_MONTH_PATTERN_DAY
                            e("IntervalA") = intervalx
                        Else
                            e("MonthPattern") = MONTHLY_MONTH_PATTERN_WEEK
                            e("IntervalB") = intervalx
                            setDaysOption(e)
                        End If

                    Case FREQ_YEARLY
                        If u.OverrideBlank(e("ByMonthDay"), 0, "") > 0 Then
                            e("YearPattern") = YEARLY_YEAR_PATTERN_DATE
                            e("ByMonthA") = u.OverrideBlank(e("ByMonth"), 0, "")
                            e("ByMonthDay") = u.OverrideBlank(e("ByMonthDay"), 0, "")
                        Else
                            e("YearPattern") = YEARLY_YEAR_PATTERN_WEEK
                            e("ByMonthB") = u.OverrideBlank(e("ByMonth"), 0, "")
                            e("BySetPos") = u.OverrideBlank(e("BySetPos"), 0, "")
                            setDaysOption(e)
                        End If
                End Select

                ' noEmail is set and RecurringOption is 1 for every event deleted here.
                e("noEmail") = True
                e("RecurringOption") = 1

                ' Table 1 supplies the stored attendees and table 2 the report activity rows whose
                ' files are removed after a successful delete.
                Dim tmp1 As Array = u.getArrayFromDataTable(ds.Tables(1))
                Dim tmp2 As Array = u.getArrayFromDataTable(ds.Tables(2))
                ' Organizer and resources still come from the request parameters, while attendees
                ' come from the stored rows.
                If Not cal.deleteMeeting(e, _
                                         New AttendeeList(parms("organizer"), tmp1, _
                                                          parms("resources"))) Then
                    appendError("-103", "row")
                Else

                    For i As Integer = 0 To tmp2.Length - 1
                        If u.OverrideBlank(tmp2(i)("Deleted"), 0, "") = 0 Then
                            deleteScheduledReportsByKey(tmp2(i)("CalendarReportKey"), tmp2(i)("CompanyKey"))
                        End If
                    Next
                End If

            Next
        Catch ex As Exception
            ' An exception ends the whole loop, so keys after the failing one are not deleted; the
            ' message is returned as an error.
            appendError(ex.Message, "row")
        End Try

        Return response
    End Function

    ''' <summary>
    ''' Removes the generated files of one scheduled report run. The folder is built from the
    ''' FileRoot setting, the company key, a scheduled_reports segment and the calendar report key.
    ''' </summary>
    Public Sub deleteScheduledReportsByKey(ByVal currentCalendarReportKey As Long, ByVal currentCompanyKey As Long)
        Dim FileRoot As String = ""
        Dim ReportFolder As String = ""
        FileRoot = u.GetAppSetting("FileRoot")
        ReportFolder = u.EndsWith(FileRoot, "\") & u.EndsWith(currentCompanyKey.ToString, "\") & "scheduled_reports\" & u.EndsWith(currentCalendarReportKey.ToString, "\")
        Try

            ' GetFiles lists only the folder's top level, so subfolders and the folder itself are
            ' kept.
            Dim Files As String() = Directory.GetFiles(ReportFolder)
            Dim fil As String

            ' A missing folder or a failed delete throws, the empty Catch swallows it, and any
            ' files after the failing one stay.
            For Each fil In Files
                File.Delete(fil)
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Adds users to a schedule's recipient list and returns the same user objects, each given the
    ''' CalendarAttendeeKey of its new attendee row.
    ''' </summary>
    Public Function addPeopleToEmailTo(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim existingID As Long = u.OverrideBlank(parms("CalendarKey"), 0, "")

        If existingID > 0 And checkAccess("tCalendarReport", existingID) = False Then
            Return setResponseAccessDenied()
        End If

        ' addedUsers must be supplied; a For Each over Nothing throws.
        Dim addedUsers As Array = parms("addedUsers")

        ' Loop through and add entry to tCalendarAttendee
        For Each addedUser As Object In addedUsers
            ' Each user is inserted as an Attendee entity with Status 2 for this calendar key.
            d.RemoveParameters(False)
            d.AddParameter("@CalendarKey", existingID, 0)
            d.AddParameter("@EntityKey", addedUser("EntityKey"), 0)
            d.AddParameter("@Entity", "Attendee", 0)
            d.AddParameter("@Status", 2, 0)
            ' The insert does not give back the new key, so it is read back in the text query
            ' below by calendar key, entity type and entity key.
            d.ExecNonQuery("sptCalendarAttendeeInsert")
            ' Returns the tCalendarAttendee Key so need to query for it
            d.RemoveParameters(False)
            d.AddParameter("@calendarKey", existingID, 0)
            d.AddParameter("@entityKey", addedUser("EntityKey"), 0)
            Dim sql As String = "Select CalendarAttendeeKey "
            sql &= " from tCalendarAttendee (nolock) "
            sql &= " where CalendarKey = @calendarKey and Entity = 'Attendee' and EntityKey = @entityKey"
            Dim sdr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
            ' When the query finds no row, the user object is returned without a
            ' CalendarAttendeeKey.
            If d.Populated Then
                addedUser("CalendarAttendeeKey") = u.OverrideBlank(sdr("CalendarAttendeeKey"), 0, "")
            End If
        Next

        ' The client gets the same objects it sent, now carrying the keys it needs to remove those
        ' recipients later.
        data("addedUsers") = addedUsers
        Return setResponse()
    End Function
    ''' <summary>
    ''' Removes one recipient by its CalendarAttendeeKey and echoes that key back so the client can
    ''' drop it from its list.
    ''' </summary>
    Public Function removePeopleToEmailTo(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim existingID As Long = u.OverrideBlank(parms("CalendarKey"), 0, "")
        Dim calendarAttendeeKey As Long = u.OverrideBlank(parms("CalendarAttendeeKey"), 0, "")

        If existingID > 0 And checkAccess("tCalendarReport", existingID) = False Then
            Return setResponseAccessDenied()
        End If


        ' Delete the attendee
        d.RemoveParameters(False)
        ' Both the calendar key and the attendee key are passed, so the delete is limited to an
        ' attendee row of this schedule.
        d.AddParameter("@CalendarKey", existingID, 0)
        d.AddParameter("@CalendarAttendeeKey", calendarAttendeeKey, 0)

        d.ExecNonQuery("sptCalendarAttendeeDelete")

        data("CalendarAttendeeKey") = calendarAttendeeKey

        Return setResponse()
    End Function
    ''' <summary>
    ''' Calls the procedure that places a schedule in the reminder cache for the current company,
    ''' after the usual access check on an existing key.
    ''' </summary>
    Public Function addScheduleReportToReminderCache(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim existingID As Long = u.OverrideBlank(parms("CalendarKey"), 0, "")
        If existingID > 0 And checkAccess("tCalendarReport", existingID) = False Then
            Return setResponseAccessDenied()
        End If

        d.RemoveParameters(False)
        d.AddParameter("@CalendarKey", existingID, 0)
        d.AddParameter("@CompanyKey", companyKey, 0)

        d.ExecNonQuery("sptCalendarScheduledReportSetReminderCache")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Turns the per-day flags Su to Sa into one DaysOption value. All of Mo to Fr flagged gives 8;
    ''' otherwise Sa and Su both flagged gives 9; otherwise the last flagged day in
    ''' Sunday-to-Saturday order wins, e.g. Mo and We gives 4. With no day flagged, DaysOption is
    ''' left as it was.
    ''' </summary>
    Private Sub setDaysOption(ByRef eventData As ASObject)
        If u.OverrideBlank(eventData("Mo"), 0, "") = 1 And u.OverrideBlank(eventData("Tu"), 0, "") = 1 And u.OverrideBlank(eventData("We"), 0, "") = 1 And u.OverrideBlank(eventData("Th"), 0, "") = 1 And u.OverrideBlank(eventData("Fr"), 0, "") = 1 Then
            eventData("DaysOption") = 8
        ElseIf u.OverrideBlank(eventData("Sa"), 0, "") = 1 And u.OverrideBlank(eventData("Su"), 0, "") = 1 Then
            eventData("DaysOption") = 9
        Else
            ' The tests below do not stop at the first match; each later flagged day overwrites
            ' the value, which is why the last flagged day wins.
            If u.OverrideBlank(eventData("Su"), 0, "") = 1 Then
                eventData("DaysOption") = 1
            End If
            If u.OverrideBlank(eventData("Mo"), 0, "") = 1 Then
                eventData("DaysOption") = 2
            End If
            If u.OverrideBlank(eventData("Tu"), 0, "") = 1 Then
                eventData("DaysOption") = 3
            End If
            If u.OverrideBlank(eventData("We"), 0, "") = 1 Then
                eventData("DaysOption") = 4
            End If
            If u.OverrideBlank(eventData("Th"), 0, "") = 1 Then
                eventData("DaysOption") = 5
            End If
            If u.OverrideBlank(eventData("Fr"), 0, "") = 1 Then
                eventData("DaysOption") = 6
            End If
            If u.OverrideBlank(eventData("Sa"), 0, "") = 1 Then
                eventData("DaysOption") = 7
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs one scheduled report for a calendar key. It first writes back the report link when the
    ''' stored ReportID, ReportKey or ViewKey no longer match the report options, then produces the
    ''' output either through the listing manager (nonzero ReportKey in the options) or a standard
    ''' report class (ReportKey 0), and returns it as reportData.
    ''' </summary>
    Public Function createScheduledReports(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then
            Return response
        End If
        Dim eventID As Long
        Dim createdBy As Long
        Dim calendarReportKey As Long
        ' When any of the three parameters cannot be converted, eventID becomes -1, and the values
        ' that failed, or were not reached before the failure, stay 0.
        Try
            eventID = parms("CalendarKey")
            createdBy = parms("CreatedBy")
            calendarReportKey = parms("CalendarReportKey")
        Catch ex As Exception
            eventID = -1
        End Try

        Dim e As ASObject
        Dim changesToReport As Boolean = False
        Dim myRights As New GALTEVIO.Framework.Rights(userKey, True)
        d.RemoveParameters(False)
        d.AddParameter("@CalendarKey", eventID, 0)
        ' Only table 0, the schedule row, is used here; its times are converted with the user's
        ' time zone as in loadReportSchedule.
        Dim ds As DataSet = d.ExecuteDataset("sptCalendarGetScheduleReport")

        Dim dt As DataTable = ds.Tables(0)
        u.TableToLocalTime(dt, "EventStart,EventEnd", myRights.TimeZoneIndex, userKey)
        e = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))
        ' These are the link values saved on the schedule; the checks below compare them with what
        ' the serialized options now say.
        Dim reportID As String = u.OverrideBlank(e("ReportID"), "")
        Dim reportKey As Long = u.OverrideBlank(e("ReportKey"), 0, "")
        Dim viewKey As Long = u.OverrideBlank(e("ViewKey"), 0, "")
        Dim json As GALTEVIO.Framework.Converters.WJsonSerializer = New GALTEVIO.Framework.Converters.WJsonSerializer
        Dim reportOptionsSer As System.String = e.Item("ReportOptions")
        reportOptionsSer = reportOptionsSer.Replace(vbCr, "").Replace(vbLf, "")
        Dim reportOptions As ASObject = json.DeserializeObject(reportOptionsSer)
        Dim displayOptions As Array = reportOptions.Item("DisplayOptions")
        Dim reportData As ASObject = reportOptions.Item("ReportData")
        'Check to see if there are any changes to the report that have occured since the time that the report was scheduled.
        If reportID <> u.OverrideBlank(reportOptions("ReportID"), "") Then
            If Not changesToReport Then
                changesToReport = True
            End If
            reportID = u.OverrideBlank(reportOptions("ReportID"), "")
        End If
        ' Key and view checks only apply to keyed reports. Example: stored ReportKey 0, report
        ' ReportKey 0 and DefaultReportKey 12 take the Else branch, and reportKey becomes 12, so
        ' the link is updated.
        If u.OverrideBlank(reportOptions("ReportKey"), 0, "") <> 0 Then
            If reportKey <> u.OverrideBlank(reportData("report")("ReportKey"), 0, "") Then
                If Not changesToReport Then
                    changesToReport = True
                End If
                reportKey = u.OverrideBlank(reportData("report")("ReportKey"), 0, "")
            Else
                If reportKey = 0 And u.OverrideBlank(reportData("report")("DefaultReportKey"), 0, "") <> 0 Then
                    If Not changesToReport Then
                        changesToReport = True
                    End If
                    reportKey = u.OverrideBlank(reportData("report")("DefaultReportKey"), 0, "")
                End If
            End If
            ' The view key is compared separately, so a changed view alone also triggers the link
            ' update.
            If viewKey <> u.OverrideBlank(reportData("report")("ViewKey"), 0, "") Then
                If Not changesToReport Then
                    changesToReport = True
                End If
                viewKey = u.OverrideBlank(reportData("report")("ViewKey"), 0, "")
            End If
        End If
        ' One update writes all three link values together, including any that did not change.
        If changesToReport = True Then
            d.RemoveParameters(False)
            d.AddParameter("@CalendarKey", eventID, 0)
            d.AddParameter("@ReportID", u.DBValue(reportID), 0)
            d.AddParameter("@ViewKey", u.DBValue(viewKey, 0), 0)
            d.AddParameter("@ReportKey", u.DBValue(reportKey, 0), 0)
            d.ExecNonQuery("sptCalendarScheduledReportUpdate")
        End If
        Dim reportDataVal As New ASObject
        ' RepKey is read from the options' own ReportKey, not from the link values just updated,
        ' so the run path follows the stored options.
        Dim RepKey As Long = u.OverrideBlank(reportOptions("ReportKey"), 0, "")
        Dim ViewK As Long = u.OverrideBlank(reportOptions("ViewKey"), 0, "")
        If RepKey <> 0 Then
            ' Only ReportType 2 goes through updateDynamicOptions first, which refreshes the
            ' dynamic report's date range; a blank ReportType counts as 1.
            If u.OverrideBlank(reportData("report")("ReportType"), 1, "") = 2 Then
                reportOptions = updateDynamicOptions(reportOptions)
            End If
            ' The full options go in as the dynamic options and ReportData as the report, with an
            ' empty restriction object and no search text; this local data is separate from the
            ' inherited data collection.
            Dim data As ASObject = getReportOther(reportOptions, reportData, reportDataVal, calendarReportKey, "", e("ExportType"), False)

            response("reportData") = data

        Else
            ' Standard reports are identified by ReportID; getReportOptions refreshes dates in the
            ' options and getReportRPT runs the matching report class.
            Dim optionSet2 As ASObject = getReportOptions(reportOptions("ReportID"), reportOptions, e("ExportType"))
            Dim data As ASObject = getReportRPT(reportOptions("ReportID"), optionSet2, calendarReportKey, reportOptions("ReportName"))
            response("reportData") = data
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Runs one standard report. The report ID picks a report class and the ID recorded with the
    ''' output folder, the folder record is updated for this calendar report key, and the class is
    ''' then run through whichever entry point that report uses.
    ''' </summary>
    Private Function getReportRPT(ByVal report As String, ByVal options As ASObject, ByVal calendarReportKey As Long, ByVal reportName As String) As ASObject
        Dim rpt As Object = New Object, asOfDate As String = "", overrideDateRange As Integer = 0
        Dim data As ASObject = New ASObject
        ' An ID not listed here leaves rpt as a plain Object, so the late-bound property set after
        ' the Select raises an exception for it.
        Select Case report
            Case "ProjectScheduleSetup"
                rpt = New GALTEVIO.Reports.StandardReports.TasksSetup
                asOfDate = "TaskSetup"
            Case "APAging"
                rpt = New GALTEVIO.Reports.StandardReports.APAging
                asOfDate = "APAging"
            Case "ARAging"
                rpt = New GALTEVIO.Reports.StandardReports.ARAging
                asOfDate = "ARAging"
            Case "FinancialCashProjection"
                rpt = New GALTEVIO.Reports.StandardReports.FinancialCashProjection
                asOfDate = "FinancialCashProjection"
            Case "GLGeneralJournal"
                rpt = New GALTEVIO.Reports.StandardReports.GLGeneralJournal
                asOfDate = "GLGeneralJournal"
            Case "GLGeneralLedger"
                rpt = New GALTEVIO.Reports.StandardReports.GLGeneralLedger
                ' The ledger records a separate summary ID when HideDetails is 1.
                If u.OverrideBlank(options("HideDetails"), 0, "") = 1 Then
                    asOfDate = "GLGeneralLedgerSummary"
                Else
                    asOfDate = "GLGeneralLedger"
                End If
            Case "FinancialOverheadAllocationDetail"
                rpt = New GALTEVIO.Reports.StandardReports.FinancialOverheadAllocationDetail
                asOfDate = "FinancialOverheadAllocationDetail"
            Case "GLUnclearedTransactions"
                rpt = New GALTEVIO.Reports.StandardReports.GLUnclearedTransactions
                asOfDate = "GLUnclearedTransactions"
            Case "WIPAnalysis"
                rpt = New GALTEVIO.Reports.StandardReports.FinancialWIPAnalysis
                asOfDate = "WIPAnalysis"
            Case "FinancialStatementCashFlow"
                rpt = New GALTEVIO.Reports.StandardReports.FinancialStatementCashFlow
                asOfDate = "FinancialStatementCashFlow"
            Case "FinancialTrialBalance"
                rpt = New GALTEVIO.Reports.StandardReports.FinancialTrialBalance
                asOfDate = "FinancialTrialBalance"
            Case "FinancialBalanceSheet"
                rpt = New GALTEVIO.Reports.StandardReports.FinancialBalanceSheet
                asOfDate = "FinancialBalanceSheet"
            Case "FinancialCorporatePL"
                rpt = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
                asOfDate = "FinancialCorporatePL"
            ' PyramidLabor is run by its own class but recorded under the trial balance ID.
            Case "PyramidLabor"
                rpt = New GALTEVIO.Reports.StandardReports.CustomPyramidLabor
                asOfDate = "FinancialTrialBalance"
            Case "ProjectBillingWorksheet"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectBillingWorksheet
                asOfDate = "ProjectBillingWorksheet"
            Case "ProjectBillableDollarSummary"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectBillableDollarSummary
                asOfDate = "ProjectBillableDollarSummary"
            Case "ProjectBillableHourSummary"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectBillableHourSummary
                asOfDate = "ProjectBillableHourSummary"
            Case "ProjectEmployeeActualHours"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectEmployeeActualHours
                asOfDate = "ProjectEmployeeActualHours"
            Case "ProjectActualsByMonth"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectActualsByMonth
                asOfDate = "ProjectActualsByMonth"
            Case "ProjectHourlyRealization"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectHourlyRealization
                asOfDate = "ProjectHourlyRealization"
            Case "ProjectSummaryScoreboard"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectSummaryScoreboard
                asOfDate = "ProjectSummaryScoreboard"
            Case "ProjectPOProjectList"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectPOProjectList
                asOfDate = "ProjectPOProjectList"
            Case "ProjectRecap"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectRecapAnalysis
                asOfDate = "ProjectRecap"
            Case "PNMonthlyHours"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectRetainer
                asOfDate = "PNMonthlyHours"
            Case "PNMonthlyHoursBudget"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectRetainer
                asOfDate = "PNMonthlyHoursBudget"
                ' Only this case sets overrideDateRange, which sends the run to runWithBudget
                ' instead of the usual entry points.
                overrideDateRange = 1
            Case "ProjectTimeAnalysis"
                rpt = New GALTEVIO.Reports.StandardReports.ProjectTimeAnalysis
                asOfDate = "ProjectTimeAnalysis"
            ' These three IDs share one form class; the ID set here is what tells the runs apart
            ' in the folder record.
            Case "AP1099Misc"
                rpt = New GALTEVIO.Reports.StandardReports.AP1099Form
                asOfDate = "AP1099Misc"
            Case "AP1099INT"
                rpt = New GALTEVIO.Reports.StandardReports.AP1099Form
                asOfDate = "AP1099INT"
            Case "AP1096Misc"
                rpt = New GALTEVIO.Reports.StandardReports.AP1099Form
                asOfDate = "AP1096Misc"
            Case "AP1099VendorDetail"
                rpt = New GALTEVIO.Reports.StandardReports.AP1099VendorDetail
                asOfDate = "AP1099VendorDetail"
            Case "APExceptions"
                rpt = New GALTEVIO.Reports.StandardReports.APExceptions
                asOfDate = "APExceptions"
            Case "APCashDisbursementJournal"
                rpt = New GALTEVIO.Reports.StandardReports.APCashDisbursementJournal
                asOfDate = "APCashDisbursementJournal"
            Case "APCheckListing"
                rpt = New GALTEVIO.Reports.StandardReports.APCheckListing
                asOfDate = "APCheckListing"
            Case "APPurchaseJournal"
                rpt = New GALTEVIO.Reports.StandardReports.APPurchaseJournal
                asOfDate = "APPurchaseJournal"
            Case "APPurchaseOrderListing"
                rpt = New GALTEVIO.Reports.StandardReports.APPurchaseOrderListing
                asOfDate = "APPurchaseOrderListing"
            Case "APVendorInvoiceDetail"
                rpt = New GALTEVIO.Reports.StandardReports.APVendorInvoiceDetail
                asOfDate = "APVendorInvoiceDetail"
            Case "ARCashReceiptsJournal"
                rpt = New GALTEVIO.Reports.StandardReports.ARCashReceiptsJournal
                asOfDate = "ARCashReceiptsJournal"
            Case "ARClientStatements"
                rpt = New GALTEVIO.Reports.StandardReports.ARClientStatements
                asOfDate = "ARClientStatements"
            Case "rptPNSalesJournal"
                rpt = New GALTEVIO.Reports.StandardReports.ARPNSalesJournal
                asOfDate = "rptPNSalesJournal"
            Case "ARInvoiceBackup"
                rpt = New GALTEVIO.Reports.StandardReports.ARInvoiceBackup
                asOfDate = "ARInvoiceBackup"
            Case "ARInvoiceLineItemSummary"
                rpt = New GALTEVIO.Reports.StandardReports.ARInvoiceLineItemSummary
                asOfDate = "ARInvoiceLineItemSummary"
            Case "ARInvoiceSummary"
                rpt = New GALTEVIO.Reports.StandardReports.ARInvoiceSummary
                asOfDate = "ARInvoiceSummary"
            Case "ARSalesJournal"
                rpt = New GALTEVIO.Reports.StandardReports.ARSalesJournal
                asOfDate = "ARSalesJournal"
            Case "ARSalesTaxAnalysis"
                rpt = New GALTEVIO.Reports.StandardReports.ARSalesTaxAnalysis
                asOfDate = "ARSalesTaxAnalysis"
            Case "TrafficProjectStatus"
                rpt = New GALTEVIO.Reports.StandardReports.TrafficProjectStatus
                asOfDate = "TrafficProjectStatus"
            Case "TrafficProjectTasks"
                rpt = New GALTEVIO.Reports.StandardReports.TrafficProjectTasks
                asOfDate = "TrafficProjectTasks"
            Case "TrafficProjectTasksByDate"
                rpt = New GALTEVIO.Reports.StandardReports.TrafficProjectTasksByDate
                asOfDate = "TrafficProjectTasksByDate"
            Case "TrafficProjectTasksByPerson"
                rpt = New GALTEVIO.Reports.StandardReports.TrafficProjectTasksByPerson
                asOfDate = "TrafficProjectTasksByPerson"
            Case "TrafficProjectTasksByPersonDate"
                rpt = New GALTEVIO.Reports.StandardReports.TrafficProjectTasksByPersonDate
                asOfDate = "TrafficProjectTasksByPersonDate"
            Case "TrafficProjectTimeline"
                rpt = New GALTEVIO.Reports.StandardReports.TrafficProjectTimeline
                asOfDate = "TrafficProjectTimeline"
            Case "CMBusinessDevelopment"
                rpt = New GALTEVIO.Reports.StandardReports.CMBusinessDevelopment
                asOfDate = "CMBusinessDevelopment"
            Case "CMDowngradedOpportunities"
                rpt = New GALTEVIO.Reports.StandardReports.CMDowngradedOpportunities
                asOfDate = "CMDowngradedOpportunities"
            Case "MediaBilling"
                rpt = New GALTEVIO.Reports.StandardReports.MediaBilling
                asOfDate = "MediaBilling"
            Case "MediaDetails"
                rpt = New GALTEVIO.Reports.StandardReports.MediaDiscrepancy
                asOfDate = "MediaDetails"
        End Select
        ' Set late-bound, so every class chosen above must expose DoNotUseURLEncoding.
        rpt.DoNotUseURLEncoding = True
        d.RemoveParameters(False)
        d.AddParameter("@CalendarReportKey", calendarReportKey, 0)
        d.AddParameter("@FolderName", calendarReportKey.ToString)
        d.AddParameter("@ReportID", asOfDate)
        d.AddParameter("@ReportName", reportName)
        ' The folder is named after the calendar report key, which matches the folder that
        ' deleteScheduledReportsByKey later clears under scheduled_reports.
        d.ExecNonQuery("sptCalendarReportFolderNameUpdate")
        Dim rptRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        rptRequest.setParms(options)
        ' The report receives the calendar report key next to its options, matching how
        ' getReportOther builds its request.
        rptRequest.Add("calendarReportKey", calendarReportKey)

        If overrideDateRange = 1 Then
            If asOfDate = "PNMonthlyHoursBudget" Then
                data = rpt.runWithBudget(rptRequest)
            End If
        Else

            ' The balance sheet runs twice: runPlatinum first produces the account tree and column
            ' definitions, which are flattened and added as parameters before Run makes the final
            ' output.
            If asOfDate = "FinancialBalanceSheet" Then
                Dim exportTypeMain As Integer = 1
                Dim exportTypeDetail As Integer = 2
                Dim exportTypeDifference As Integer = 3
                data = rpt.runPlatinum(rptRequest)
                Dim TreeParms As Object = data("data")("balanceSheetTree")
                updateChildrenToArray(TreeParms)
                rptRequest.addParam("BalanceSheetTree", TreeParms)

                Dim ColumnParms As ArrayList = data("data")("columnDefinitions")
                rptRequest.addParam("ColumnDefintions", ColumnParms)
                Dim ColumnHeaders As String = String.Empty
                Dim i As Integer, columnDefinitions As ASObject
                ' For RunMode 3 the labels from index 1 onward are joined. Example: four
                ' definitions labelled Account, A, B, Diff give "A,B,Diff," and then "A,B,Diff";
                ' the trailing comma is only trimmed when there are more than three definitions.
                If options("RunMode") = exportTypeDifference Then
                    For i = 1 To ColumnParms.Count - 1
                        columnDefinitions = ColumnParms(i)
                        ColumnHeaders = ColumnHeaders + columnDefinitions("label") + ","

                    Next
                    If ColumnParms.Count > 3 Then
                        ColumnHeaders = ColumnHeaders.TrimEnd(",")
                    End If
                ElseIf options("RunMode") = exportTypeDetail Then
                    ColumnHeaders = ColumnHeaders + ColumnParms(1)("label") + ","
                    ColumnHeaders = ColumnHeaders + ColumnParms(2)("label")
                End If
                rptRequest.addParam("ColumnHeaders", ColumnHeaders)
                data = rpt.Run(rptRequest)
            ElseIf asOfDate = "FinancialCorporatePL" Then
                ' The corporate P&L runs getReport first to obtain its tab data, then adds
                ' date-range, tab and header parameters before the final Run.
                data = rpt.getReport(rptRequest)

                ' The start date begins from SingleEndDate and is moved to the first day of the
                ' fiscal year that contains it. Example: FirstMonth 7 with SingleEndDate in March
                ' gives July 1 of the previous year; in September it gives July 1 of the same
                ' year.
                Dim startDate As Date = Convert.ToDateTime(rptRequest("parameters")("SingleEndDate")).ToShortDateString
                Dim startYear As Integer = startDate.Year
                Dim firstMonth As Integer = u.OverrideBlank(f.GetPreferenceRow(companyKey)("FirstMonth"), 1, "")
                If startDate.Month < firstMonth Then
                    startYear -= 1
                End If
                If firstMonth = 1 Then
                    startDate = New Date(startYear, firstMonth, 1)
                Else
                    startDate = New Date(startYear, firstMonth, 1)
                End If

                Dim rangeType As Integer = rptRequest("parameters")("Range")
                ' Range 1 labels the selected period as DateRange1, and with IncludeYTD adds a
                ' fiscal-year-to-date range ending on the same end date as DateRange2.
                If rangeType = 1 Then
                    Dim endDate As String = Date.Parse(rptRequest("parameters")("SingleEndDate")).ToShortDateString
                    Dim startDateYTD As String = Date.Parse(rptRequest("parameters")("SingleStartDate")).ToShortDateString & " - " & endDate
                    Dim startDateComp As String = (Date.Parse(startDate)).ToShortDateString & " - " & endDate
                    rptRequest.addParam("DateRange1", startDateYTD)
                    If rptRequest("parameters")("IncludeYTD") Then
                        rptRequest.addParam("DateRange2", startDateComp)
                    End If
                End If
                If rangeType = 2 Then
                    ' ShowDifference is negated into HideDifference, so 1 becomes -1 and 0 stays
                    ' 0; both comparison periods are formatted as start - end.
                    rptRequest.addParam("HideDifference", u.OverrideBlank(rptRequest("parameters")("ShowDifference"), 0, "") * -1)
                    Dim startDate1 As String = Date.Parse(rptRequest("parameters")("Comp1StartDate")).ToShortDateString & " - " & Date.Parse(rptRequest("parameters")("Comp1EndDate")).ToShortDateString
                    Dim startDate2 As String = Date.Parse(rptRequest("parameters")("Comp2StartDate")).ToShortDateString & " - " & Date.Parse(rptRequest("parameters")("Comp2EndDate")).ToShortDateString
                    rptRequest.addParam("DateRange1", startDate1)
                    rptRequest.addParam("DateRange2", startDate2)
                    rptRequest.addParam("OneColumnPer", 0)
                End If
                ' Each entry of tabParmsList is one tab; its count becomes TabCount.
                Dim dataList As Object = data("data")("tabParmsList")

                rptRequest.addParam("TabCount", dataList.Count())
                Dim reportData As New List(Of ASObject)()
                Dim headers As New ArrayList()
                ' Tabs are numbered from 1, so the first tab is passed as Tab1 with its label
                ' under Tab1Label.
                For z As Integer = 0 To dataList.Count - 1
                    Dim tabParms As ASObject = dataList(z)
                    Dim gridData As Object = tabParms("gridData")
                    ' Grid rows are flattened to arrays before they are added as parameters, as
                    ' for the balance sheet tree.
                    updateChildrenToArray(gridData)
                    tabParms("key") = "Tab" + (z + 1).ToString()

                    rptRequest.addParam("Tab" + (z + 1).ToString() + "Label", tabParms("label"))
                    rptRequest.addParam("Tab" + (z + 1).ToString(), gridData)
                    reportData.Add(tabParms)
                    ' With OneColumnPer set on a single range, the labelled column definitions of
                    ' every tab are appended in tab order, so labels repeated across tabs appear
                    ' more than once.
                    If u.OverrideBlank(rptRequest("parameters")("OneColumnPer"), 0, "") > 0 And rangeType = 1 Then
                        For Each col As ASObject In tabParms("columnDefinitions")
                            Dim newCol As ASObject = New ASObject
                            If Not IsNothing(col("label")) Then
                                newCol.Add("HeaderLabel", col("label"))
                                headers.Add(newCol)
                            End If
                        Next
                    End If
                Next
                If headers.Count > 0 Then
                    rptRequest.addParam("columnHeaders", headers.ToArray)
                End If
                ' This switch happens after the tab and header parameters are built, so it only
                ' affects what the final Run reads.
                If (rptRequest("parameters")("Type") = 1) And rptRequest("parameters")("IncludeYTD") Then
                    ' In Corporate P&L report, HideDifference should be true to hide the Difference amount column when Run mode is main
                    rptRequest("parameters")("Type") = 2
                    rptRequest("parameters")("ShowDifference") = 0
                    rptRequest("parameters")("HideDifference") = 1
                End If
                ' Range 5 replaces any headers collected above with Account followed by the first
                ' tab's labels from index 1.
                If rangeType = 5 Then
                    headers = New ArrayList()
                    Dim newCol As ASObject = New ASObject
                    newCol.Add("HeaderLabel", "Account")
                    headers.Add(New ASObject(newCol))
                    For i As Integer = 1 To dataList(0)("columnDefinitions").Count - 1
                        Dim col As ASObject = dataList(0)("columnDefinitions")(i)
                        newCol = New ASObject
                        newCol.Add("HeaderLabel", col("label"))
                        headers.Add(newCol)
                    Next
                    rptRequest.addParam("columnHeaders", headers.ToArray)
                End If
                rptRequest.addParam("reportData", reportData.ToArray)
                data = rpt.Run(rptRequest)
            Else
                ' Every other report uses the single run entry point with the request as built
                ' above.
                data = rpt.run(rptRequest)
            End If


        End If

        Return data
    End Function
    ''' <summary>
    ''' Walks a general-ledger result tree and converts every node's children into an array. Arrays
    ''' and ArrayLists are walked element by element; values of any other type are left alone.
    ''' </summary>
    Private Sub updateChildrenToArray(ByRef glAccountNode As Object)
        ' Check for children property and array
        ' The array is stored b/c the objects returned from SQL are combinded to restrict object
        ' and this causes arraylists to not serialize the the client side which causes problems.
        If glAccountNode.GetType() Is Type.GetType("System.Object[]") Then
            ' Object arrays and ArrayLists are not nodes themselves, so only their elements are
            ' processed.
            For Each obj As Object In glAccountNode
                updateChildrenToArray(obj)
            Next
        ElseIf glAccountNode.GetType() Is Type.GetType("System.Collections.ArrayList") Then
            For Each obj As Object In glAccountNode
                updateChildrenToArray(obj)
            Next
        ElseIf glAccountNode.GetType().ToString = "WJ.Reports.Framework.GLAccountNode" Then
            ' A leaf without children is returned as is, without the amount clearing below.
            If glAccountNode("children") Is Nothing Then
                Return
            End If
            ' Children are processed before the list itself is converted, so deeper levels are
            ' already arrays when this level's ToArray runs.
            updateChildrenToArray(glAccountNode("children"))
            glAccountNode("children") = glAccountNode("children").ToArray
            ' Parent rows have every amount, comparison, difference and percentage field that is
            ' present set to an empty string; fields that are Nothing stay Nothing.
            If glAccountNode("parent") = True Then
                If Not IsNothing(glAccountNode("amount")) Then
                    glAccountNode("amount") = ""
                End If
                If Not IsNothing(glAccountNode("amount1")) Then
                    glAccountNode("amount1") = ""
                End If
                If Not IsNothing(glAccountNode("amount2")) Then
                    glAccountNode("amount2") = ""
                End If
                If Not IsNothing(glAccountNode("amount3")) Then
                    glAccountNode("amount3") = ""
                End If
                If Not IsNothing(glAccountNode("amount4")) Then
                    glAccountNode("amount4") = ""
                End If
                If Not IsNothing(glAccountNode("amount5")) Then
                    glAccountNode("amount5") = ""
                End If
                If Not IsNothing(glAccountNode("amount6")) Then
                    glAccountNode("amount6") = ""
                End If
                If Not IsNothing(glAccountNode("amount7")) Then
                    glAccountNode("amount7") = ""
                End If
                If Not IsNothing(glAccountNode("amount8")) Then
                    glAccountNode("amount8") = ""
                End If
                If Not IsNothing(glAccountNode("amount9")) Then
                    glAccountNode("amount9") = ""
                End If
                If Not IsNothing(glAccountNode("amount10")) Then
                    glAccountNode("amount10") = ""
                End If
                If Not IsNothing(glAccountNode("amount11")) Then
                    glAccountNode("amount11") = ""
                End If
                If Not IsNothing(glAccountNode("amount12")) Then
                    glAccountNode("amount12") = ""
                End If
                If Not IsNothing(glAccountNode("CompareAmount")) Then
                    glAccountNode("CompareAmount") = ""
                End If
                If Not IsNothing(glAccountNode("Difference")) Then
                    glAccountNode("Difference") = ""
                End If
                If Not IsNothing(glAccountNode("pct1")) Then
                    glAccountNode("pct1") = ""
                End If
                If Not IsNothing(glAccountNode("pct2")) Then
                    glAccountNode("pct2") = ""
                End If
                If Not IsNothing(glAccountNode("pct3")) Then
                    glAccountNode("pct3") = ""
                End If
                If Not IsNothing(glAccountNode("pct4")) Then
                    glAccountNode("pct4") = ""
                End If
                If Not IsNothing(glAccountNode("diff")) Then
                    glAccountNode("diff") = ""
                End If
                If Not IsNothing(glAccountNode("diff2")) Then
                    glAccountNode("diff2") = ""
                End If
                If Not IsNothing(glAccountNode("diffPct")) Then
                    glAccountNode("diffPct") = ""
                End If
                If Not IsNothing(glAccountNode("diffPct2")) Then
                    glAccountNode("diffPct2") = ""
                End If
            End If
        ElseIf glAccountNode.GetType().ToString = "WJ.Reports.Framework.GLAccountNode[]" Then
            ' Arrays of nodes are walked like object arrays.
            For Each obj As Object In glAccountNode
                updateChildrenToArray(obj)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Prepares a standard report's options for a run now: each listed report sets exportType and
    ''' then refreshes its as-of date or date ranges. A report ID not listed returns an empty new
    ''' object instead of the options.
    ''' </summary>
    Private Function getReportOptions(ByVal reportID As String, ByVal options As ASObject, ByVal exportType As Integer) As ASObject
        Dim returnData As ASObject = New ASObject
        ' currentDate has no time part, and the as-of dates below are built from it or from Now,
        ' in short-date form.
        Dim currentDate As Date = Date.Today
        Select Case reportID
            Case "ProjectScheduleSetup"
                ' returnData is the same object as options, so every change below also changes the
                ' caller's report options.
                returnData = options
                returnData("exportType") = exportType
            Case "APAging"
                returnData = options
                returnData("exportType") = exportType
                returnData("AsOfDate") = u.getSQLDate(FormatDateTime(Now, DateFormat.ShortDate), False)
            Case "ARAging"
                returnData = options
                ' Aging buckets fall back to 30, 60 and 90 days when the saved periods are blank.
                returnData("days1") = u.OverrideBlank(returnData("FirstPeriod"), 30, "")
                returnData("days2") = u.OverrideBlank(returnData("SecondPeriod"), 60, "")
                returnData("days3") = u.OverrideBlank(returnData("ThirdPeriod"), 90, "")
                returnData("exportType") = exportType
                returnData("AsOfDate") = u.getSQLDate(FormatDateTime(Now, DateFormat.ShortDate), False)
            Case "FinancialCashProjection"
                returnData = options
                returnData("exportType") = exportType
                Dim StartDate As New DateTime
                Dim EndDate As New DateTime
                Dim sn As Integer = 0
                ' The saved span length is kept and moved to start today. Example: a saved range
                ' from the 1st to the 31st of a month gives a difference of 30 days, so the run
                ' covers today through 30 days from today.
                StartDate = options("StartDate")
                EndDate = options("EndDate")
                sn = DateDiff(DateInterval.Day, StartDate, EndDate)

                Dim tempStart As DateTime = DateTime.Now
                Dim tempEnd As DateTime = tempStart.AddDays(sn)
                returnData("StartDate") = u.getSQLDate(tempStart.ToShortDateString(), False)
                returnData("EndDate") = u.getSQLDate(tempEnd.ToShortDateString(), False)
            Case "GLGeneralJournal"
                returnData = options
                returnData("exportType") = exportType
                ' Most reports fall back to key 5 (this month to date) when no DateRangeKey was
                ' saved; a saved CUSTOM or ALL key keeps the saved dates.
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "GLGeneralLedger"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "FinancialOverheadAllocationDetail"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "GLUnclearedTransactions"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "WIPAnalysis"
                returnData = options
                returnData("exportType") = exportType
                returnData("AsOfDate") = u.getSQLDate(FormatDateTime(currentDate, DateFormat.ShortDate), False)
            Case "FinancialStatementCashFlow"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
                ' BalanceDate follows the refreshed EndDate, and keeps its saved value when
                ' EndDate is blank.
                returnData("BalanceDate") = u.OverrideBlank(returnData("EndDate"), returnData("BalanceDate"))
            Case "FinancialTrialBalance"
                returnData = options
                returnData("exportType") = exportType
                returnData("AsOfDate") = u.getSQLDate(FormatDateTime(currentDate, DateFormat.ShortDate), False)
            Case "FinancialBalanceSheet"
                returnData = options
                returnData("exportType") = exportType
                returnData("AsOfDate") = u.getSQLDate(FormatDateTime(currentDate, DateFormat.ShortDate), False)
            Case "FinancialCorporatePL"
                returnData = options
                returnData("exportType") = exportType
                returnData("AsOfDate") = u.getSQLDate(FormatDateTime(currentDate, DateFormat.ShortDate), False)
                ' A single range writes StartDate and EndDate and copies them into the Single
                ' fields the P&L run reads back in getReportRPT.
                If options("Range") = 1 Then
                    Dim selectedRangeKey As Integer = u.OverrideBlank(options("SingleRangeKey"), 5, "")
                    updateFinancialRange(returnData, selectedRangeKey)
                    returnData("SingleStartDate") = returnData("StartDate")
                    returnData("SingleEndDate") = returnData("EndDate")
                End If
                ' The comparison periods of Range 2 are fixed dates and are kept as saved.
                If options("Range") = 2 Then
                    returnData("Comp1StartDate") = returnData("Comp1StartDate")
                    returnData("Comp1EndDate") = returnData("Comp1EndDate")
                    returnData("Comp2StartDate") = returnData("Comp2StartDate")
                    returnData("Comp2EndDate") = returnData("Comp2EndDate")
                End If

            Case "PyramidLabor"
                returnData = options
                returnData("exportType") = exportType
            Case "ProjectBillingWorksheet"
                returnData = options
                returnData("exportType") = exportType
            Case "ProjectBillableDollarSummary"
                returnData = options
                returnData("exportType") = exportType
            Case "ProjectBillableHourSummary"
                returnData = options
                returnData("exportType") = exportType
            Case "ProjectEmployeeActualHours"
                returnData = options
                returnData("exportType") = exportType
                ' This report falls back to key 1 (today) rather than 5.
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 1, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "ProjectActualsByMonth"
                returnData = options
                returnData("exportType") = exportType
            Case "ProjectHourlyRealization"
                returnData = options
                returnData("exportType") = exportType
            Case "ProjectSummaryScoreboard"
                returnData = options
                returnData("exportType") = exportType
                ' The scoreboard falls back to key 13 (last month).
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 13, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "ProjectPOProjectList"
                returnData = options
                returnData("exportType") = exportType
            Case "ProjectRecap"
                returnData = options
                returnData("exportType") = exportType
            Case "PNMonthlyHours"
                returnData = options
                returnData("exportType") = exportType
                ' A blank starting month or year falls back to the current month and year.
                returnData("StartingMonth") = u.OverrideBlank(options("StartingMonth"), currentDate.Month, "")
                returnData("StartingYear") = u.OverrideBlank(options("StartingYear"), currentDate.Year, "")
            Case "PNMonthlyHoursBudget"
                returnData = options
                returnData("exportType") = exportType
                returnData("StartingMonth") = u.OverrideBlank(options("StartingMonth"), currentDate.Month, "")
                returnData("StartingYear") = u.OverrideBlank(options("StartingYear"), currentDate.Year, "")


            Case "ProjectTimeAnalysis"
                returnData = options
                returnData("exportType") = exportType
                ' The primary range writes StartDate and EndDate; the second slot takes the
                ' comparative range when HasComparative is 1, else the second range, and the third
                ' slot is separate.
                Dim primaryRangeKey As Integer = u.OverrideBlank(options("FirstDateRange"), 5, "")
                updateFinancialRange(returnData, primaryRangeKey, "StartDate", "EndDate")
                If u.OverrideBlank(returnData("HasComparative"), 0, "") = 1 Then
                    Dim comparativeRangeKey As Integer = u.OverrideBlank(options("CompareDateRange"), 5, "")
                    updateFinancialRange(returnData, comparativeRangeKey, "StartDate2", "EndDate2")
                ElseIf u.OverrideBlank(returnData("HasSecondRange"), 0, "") = 1 Then
                    Dim secondRangeKey As Integer = u.OverrideBlank(options("SecondDateRange"), 5, "")
                    updateFinancialRange(returnData, secondRangeKey, "StartDate2", "EndDate2")
                End If
                If u.OverrideBlank(returnData("HasThirdRange"), 0, "") = 1 Then
                    Dim thirdRangeKey As Integer = u.OverrideBlank(options("ThirdDateRange"), 5, "")
                    updateFinancialRange(returnData, thirdRangeKey, "StartDate3", "EndDate3")
                End If
            Case "AP1099Misc", "AP1099INT", "AP1096Misc"
                returnData = options
                returnData("exportType") = exportType
                ' The 1099 and 1096 forms fall back to key 17 (last fiscal year).
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 17, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "AP1099VendorDetail"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "APExceptions"
                returnData = options
                returnData("exportType") = exportType
            Case "APCashDisbursementJournal"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "APCheckListing"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "APPurchaseJournal"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "APPurchaseOrderListing"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "APVendorInvoiceDetail"
                returnData = options
                returnData("exportType") = exportType
            Case "ARCashReceiptsJournal"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "ARClientStatements"
                returnData = options
                returnData("exportType") = exportType
                returnData("AsOfDate") = u.getSQLDate(FormatDateTime(currentDate, DateFormat.ShortDate), False)
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "rptPNSalesJournal"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "ARInvoiceBackup"
                returnData = options
                returnData("exportType") = exportType
            Case "ARInvoiceLineItemSummary"
                returnData = options
                returnData("exportType") = exportType
            Case "ARInvoiceSummary"
                returnData = options
                returnData("exportType") = exportType
            Case "ARSalesJournal"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 5, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "ARSalesTaxAnalysis"
                returnData = options
                returnData("exportType") = exportType
                ' Key 0 is ALL, which leaves the saved dates as they are.
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 0, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "TrafficProjectStatus"
                returnData = options
                returnData("exportType") = exportType
            Case "TrafficProjectTasks"
                returnData = options
                returnData("exportType") = exportType
                Dim selectedRangeKey As Integer = u.OverrideBlank(options("DateRangeKey"), 0, "")
                updateFinancialRange(returnData, selectedRangeKey)
            Case "TrafficProjectTasksByDate"
                returnData = options
                returnData("exportType") = exportType
            Case "TrafficProjectTasksByPerson"
                returnData = options
                returnData("exportType") = exportType
            Case "TrafficProjectTasksByPersonDate"
                returnData = options
                returnData("exportType") = exportType
            Case "TrafficProjectTimeline"
                returnData = options
                returnData("exportType") = exportType
                ' The timeline always starts today and uses the current year, whatever was saved.
                returnData("StartDate") = u.getSQLDate(FormatDateTime(currentDate, DateFormat.ShortDate), False)
                returnData("Year") = currentDate.Year
            Case "CMBusinessDevelopment"
                returnData = options
                returnData("exportType") = exportType
                returnData("AsOfDate") = u.getSQLDate(FormatDateTime(currentDate, DateFormat.ShortDate), False)
            Case "CMDowngradedOpportunities"
                returnData = options
                returnData("exportType") = exportType
                returnData("AsOfDate") = u.getSQLDate(FormatDateTime(currentDate, DateFormat.ShortDate), False)
            Case "MediaBilling"
                returnData = options
                returnData("exportType") = exportType
                ' Each media section that is switched on has its own range key and writes its own
                ' start and end fields, so enabled sections are refreshed independently.
                If options("IO") = 1 Then
                    Dim selectedRangeKey As Integer = u.OverrideBlank(options("SingleRangeKey"), 0, "")
                    updateFinancialRange(returnData, selectedRangeKey)
                End If
                If options("BC") = 1 Then
                    Dim selectedRangeKey As Integer = u.OverrideBlank(options("SingleRangeBOKey"), 0, "")
                    updateFinancialRange(returnData, selectedRangeKey, "StartDateBO", "EndDateBO")
                End If
                If options("Invoice") = 1 Then
                    Dim selectedRangeKey As Integer = u.OverrideBlank(options("SingleRangeVIKey"), 0, "")
                    updateFinancialRange(returnData, selectedRangeKey, "StartDateVI", "EndDateVI")
                End If
            Case "MediaDetails"
                returnData = options
                returnData("exportType") = exportType
                If options("IO") = 1 Then
                    Dim selectedRangeKey As Integer = u.OverrideBlank(options("SingleRangeKey"), 0, "")
                    updateFinancialRange(returnData, selectedRangeKey)
                End If
                If options("BC") = 1 Then
                    Dim selectedRangeKey As Integer = u.OverrideBlank(options("SingleRangeBOKey"), 0, "")
                    updateFinancialRange(returnData, selectedRangeKey, "StartDateBO", "EndDateBO")
                End If
                If options("IncludePurchaseOrders") = 1 Then
                    Dim selectedRangeKey As Integer = u.OverrideBlank(options("SingleRangePOKey"), 0, "")
                    updateFinancialRange(returnData, selectedRangeKey, "StartDatePO", "EndDatePO")
                End If
        End Select
        ' For listed reports this is the caller's options object after the updates above.
        Return returnData
    End Function

    ''' <summary>
    ''' Refreshes the date range of a dynamic (ReportType 2) report. Four report IDs read their
    ''' DateRangeKey; every other ID keeps the key at its default of 0, which is ALL, so their saved
    ''' dates are left unchanged.
    ''' </summary>
    Private Function updateDynamicOptions(ByVal options As ASObject) As ASObject
        Dim fdateRangeKey As Integer
        Select Case CStr(options("ReportID"))
            Case "ProjectBudgetAnalysis"
                fdateRangeKey = u.OverrideBlank(options("DateRangeKey"), 0, "")
            Case "FinancialProfitByProjectMulti"
                fdateRangeKey = u.OverrideBlank(options("DateRangeKey"), 0, "")
            Case "CampaignPLMulti"
                fdateRangeKey = u.OverrideBlank(options("DateRangeKey"), 0, "")
            Case "FinancialProfitByClientMulti"
                fdateRangeKey = u.OverrideBlank(options("DateRangeKey"), 0, "")
        End Select
        ' Dates are written into the options object itself, which is also what is returned.
        updateFinancialRange(options, fdateRangeKey)
        Return options
    End Function
    ''' <summary>
    ''' Turns a range key into a start and end date relative to today and writes them into options,
    ''' under StartDate and EndDate or the field names given, then returns the same object. CUSTOM
    ''' and ALL write nothing, and keys without a case give today to today.
    ''' </summary>
    Private Function updateFinancialRange(ByVal options As ASObject, ByVal rangeKey As Integer, Optional ByVal optStartDate As String = "", Optional ByVal optEndDate As String = "") As ASObject
        Dim startDate As Date, endDate As Date
        Dim validRange As Boolean = True
        ' The fiscal cases measure from the first day of FirstMonth; a blank preference falls back
        ' to 1, which makes fiscal periods equal calendar periods.
        Dim firstMonth As Integer = u.OverrideBlank(f.GetPreferenceRow(companyKey)("FirstMonth"), 1, "")


        Select Case rangeKey
            ' Custom ranges keep the dates the user saved.
            Case CUSTOM
                validRange = False
            ' The dates computed here are never written, because validRange is set to False.
            Case ALL
                startDate = CDate("01/01/1901").ToShortDateString
                endDate = CDate("01/01/2079").ToShortDateString
                validRange = False
            ' ToShortDateString followed by conversion back to Date drops the time of day, so
            ' ranges hold whole dates.
            Case TODAY
                startDate = Now.ToShortDateString
                endDate = Now.ToShortDateString
            ' Weeks run Monday to Sunday; on a Thursday this gives that week's Monday through the
            ' following Sunday.
            Case THIS_WEEK
                startDate = calcWeekStartDate(Now()).ToShortDateString
                endDate = startDate.AddDays(6).ToShortDateString
            Case THIS_WEEK_TO_DATE
                startDate = calcWeekStartDate(Now()).ToShortDateString
                endDate = Now.ToShortDateString
            ' The month/1/year text is converted to a Date implicitly under the current culture;
            ' the end is the first of next month minus one day, i.e. the month's last day.
            Case THIS_MONTH
                startDate = Now.Month & "/1/" & Now.Year
                endDate = startDate.AddMonths(1).ToShortDateString
                endDate = endDate.AddDays(-1).ToShortDateString
            Case THIS_MONTH_TO_DATE
                startDate = CDate(Now.Month & "/1/" & Now.Year).ToShortDateString
                endDate = Now.ToShortDateString
            Case THIS_FISCAL_QTR
                startDate = firstMonth & "/1/" & Now.Year
                ' When the fiscal year starts later in the calendar year than today, the start
                ' steps back by quarters until it is not after now. Example: FirstMonth 4 in
                ' February steps from April 1 to January 1, giving January 1 to March 31.
                If firstMonth > Now.Month Then
                    Do While startDate > Now()
                        startDate = startDate.AddMonths(-3)
                    Loop
                Else
                    ' Otherwise it steps forward by quarters while a full quarter still fits.
                    ' Example: FirstMonth 1 in August moves to April 1 and then July 1, giving
                    ' July 1 to September 30.
                    Do While startDate.Month + 3 <= Now.Month
                        startDate = startDate.AddMonths(3)
                    Loop
                End If
                ' The quarter ends the day before three months after its start.
                endDate = startDate.AddMonths(3)
                endDate = endDate.AddDays(-1)
                startDate = startDate.ToShortDateString
                endDate = endDate.ToShortDateString
            Case THIS_FISCAL_QTR_TO_DATE
                startDate = firstMonth & "/1/" & Now.Year
                If firstMonth > Now.Month Then
                    Do While startDate > Now()
                        startDate = startDate.AddMonths(-3)
                    Loop
                Else
                    Do While startDate.Month + 3 <= Now.Month
                        startDate = startDate.AddMonths(3)
                    Loop
                End If
                startDate = startDate.ToShortDateString
                endDate = Now.ToShortDateString
            ' The fiscal year starting this calendar year is used unless it is still in the
            ' future. Example: FirstMonth 4 in January moves back to the previous April 1, ending
            ' on March 31 of this year.
            Case THIS_FISCAL_YEAR
                startDate = firstMonth & "/1/" & Now.Year

                If startDate > Now() Then
                    startDate = startDate.AddYears(-1)
                End If

                endDate = startDate.AddYears(1)
                endDate = endDate.AddDays(-1).ToShortDateString
            Case THIS_FISCAL_YEAR_TO_DATE
                startDate = firstMonth & "/1/" & Now.Year
                If startDate > Now() Then
                    startDate = startDate.AddYears(-1)
                End If
                startDate = startDate.ToShortDateString
                endDate = Now.ToShortDateString
            Case YESTERDAY
                startDate = Now.AddDays(-1).ToShortDateString
                endDate = Now.AddDays(-1).ToShortDateString
            ' Last week is the Monday seven days before this week's Monday through the Sunday
            ' after it.
            Case LAST_WEEK
                startDate = calcWeekStartDate(Now())
                startDate = startDate.AddDays(-7).ToShortDateString
                endDate = startDate.AddDays(6).ToShortDateString
            Case LAST_WEEK_TO_DATE
                startDate = calcWeekStartDate(Now())
                startDate = startDate.AddDays(-7).ToShortDateString
                endDate = Now.ToShortDateString
            ' The first of the current month moved back one month gives the start; adding a month
            ' and subtracting a day gives the last day of the previous month.
            Case LAST_MONTH
                startDate = Now.Month & "/1/" & Now.Year
                startDate = startDate.AddMonths(-1).ToShortDateString
                endDate = startDate.AddMonths(1)
                endDate = endDate.AddDays(-1).ToShortDateString
            ' Runs from the first of the previous month to yesterday.
            Case LAST_MONTH_TO_DATE
                startDate = Now.Month & "/1/" & Now.Year
                startDate = startDate.AddMonths(-1).ToShortDateString
                endDate = Now.ToShortDateString
                endDate = endDate.AddDays(-1).ToShortDateString
            ' Runs from the start of the current fiscal year to the last day of the previous
            ' month. Example: FirstMonth 1 in May gives January 1 through April 30.
            Case LAST_MONTH_YEAR_TO_DATE
                startDate = firstMonth & "/1/" & Now.Year
                If startDate > Now() Then
                    startDate = startDate.AddYears(-1)
                End If
                startDate = startDate.ToShortDateString

                endDate = CDate(CDate(Now.Month & "/1/" & Now.Year).AddMonths(-1).ToShortDateString).AddMonths(1)
                endDate = endDate.AddDays(-1).ToShortDateString
            ' The current quarter is found as in THIS_FISCAL_QTR; the previous quarter ends the
            ' day before it starts and begins three months before that start.
            Case LAST_FISCAL_QTR
                startDate = firstMonth & "/1/" & Now.Year
                If firstMonth > Now.Month Then
                    Do While startDate > Now()
                        startDate = startDate.AddMonths(-3)
                    Loop
                Else
                    Do While startDate.Month + 3 <= Now.Month
                        startDate = startDate.AddMonths(3)
                    Loop
                End If
                endDate = startDate.AddDays(-1)

                startDate = startDate.AddMonths(-3)
                startDate = startDate.ToShortDateString
                endDate = endDate.ToShortDateString
            ' Runs from the start of the previous fiscal quarter to today, so it spans more than
            ' one quarter.
            Case LAST_FISCAL_QTR_TO_DATE
                startDate = firstMonth & "/1/" & Now.Year
                If firstMonth > Now.Month Then
                    Do While startDate > Now()
                        startDate = startDate.AddMonths(-3)
                    Loop
                Else
                    Do While startDate.Month + 3 <= Now.Month
                        startDate = startDate.AddMonths(3)
                    Loop
                End If
                startDate = startDate.AddMonths(-3)
                startDate = startDate.ToShortDateString
                endDate = Now.ToShortDateString
            ' The end is the day before the current fiscal year starts and the start is a year
            ' before that. Example: FirstMonth 7 in March gives the July 1 two years back through
            ' the June 30 that follows it.
            Case LAST_FISCAL_YEAR
                startDate = firstMonth & "/1/" & Now.Year
                If startDate > Now() Then
                    startDate = startDate.AddYears(-1)
                End If
                endDate = startDate.AddDays(-1).ToShortDateString
                startDate = startDate.AddYears(-1).ToShortDateString
            ' Runs from the start of the previous fiscal year to today.
            Case LAST_FISCAL_YEAR_TO_DATE
                startDate = firstMonth & "/1/" & Now.Year
                If startDate > Now() Then
                    startDate = startDate.AddYears(-1)
                End If
                startDate = startDate.AddYears(-1).ToShortDateString
                endDate = Now.ToShortDateString
            ' Next week is next Monday through the Sunday after it, both seven days after the
            ' current week's bounds.
            Case NEXT_WEEK
                startDate = calcWeekStartDate(Now())
                endDate = calcWeekStartDate(Now())
                endDate = endDate.AddDays(6)

                startDate = startDate.AddDays(7).ToShortDateString
                endDate = endDate.AddDays(7).ToShortDateString
            ' Starts at this week's Monday and ends 27 days later on a Sunday.
            Case NEXT_4_WEEKS
                startDate = calcWeekStartDate(Now())
                endDate = calcWeekStartDate(Now())
                endDate = endDate.AddDays(6)

                startDate = startDate.ToShortDateString
                endDate = endDate.AddDays(21).ToShortDateString
            Case NEXT_FISCAL_QTR
                startDate = firstMonth & "/1/" & Now.Year
                If firstMonth > Now.Month Then
                    Do While startDate > Now()
                        startDate = startDate.AddMonths(-3)
                    Loop
                Else
                    Do While startDate.Month + 3 <= Now.Month
                        startDate = startDate.AddMonths(3)
                    Loop
                End If

                ' The next quarter begins three months after the current quarter's start and ends
                ' the day before three months later.
                startDate = startDate.AddMonths(3)
                endDate = startDate.AddMonths(3)
                endDate = endDate.AddDays(-1).ToShortDateString
                startDate = startDate.ToShortDateString
            ' The current fiscal year start is moved forward a year; the end is one more year on,
            ' minus a day.
            Case NEXT_FISCAL_YEAR
                startDate = firstMonth & "/1/" & Now.Year

                If startDate > Now() Then
                    startDate = startDate.AddYears(-1)
                End If

                startDate = startDate.AddYears(1)
                endDate = startDate.AddYears(1).ToShortDateString
                endDate = endDate.AddDays(-1).ToShortDateString
            Case ALL_TO_DATE
                startDate = CDate("01/01/1901").ToShortDateString
                endDate = Now.ToShortDateString
            ' Always the previous calendar year from January 1 to December 31, whatever FirstMonth
            ' is.
            Case LAST_YEAR
                startDate = "01/01/" & Now.Year - 1
                endDate = "12/31/" & Now.Year - 1
            ' Keys without a case, such as 30, give today as both start and end.
            Case Else
                startDate = Now.ToShortDateString
                endDate = Now.ToShortDateString
        End Select

        ' Blank field-name arguments mean StartDate and EndDate; ProjectTimeAnalysis and the media
        ' reports pass their own names so several ranges can live in one options object.
        If validRange Then
            If optStartDate.Length > 0 Then
                options(optStartDate) = startDate
            Else
                options("StartDate") = startDate
            End If

            If optEndDate.Length > 0 Then
                options(optEndDate) = endDate
            Else
                options("EndDate") = endDate
            End If
        End If

        Return options
    End Function
    ''' <summary>
    ''' Runs a keyed custom report through the listing manager. The options, restrictions, search
    ''' text, export type and assigned-project flag are packed into one request object, and the
    ''' output folder is recorded under the calendar report key before the run.
    ''' </summary>
    Private Function getReportOther(ByVal dynamicOptions As ASObject, ByVal reportOptions As ASObject, ByVal restrictOptions As ASObject, ByVal calendarReportKey As Long, ByVal searchText As String, ByVal exportType As Integer, ByVal customReportAssignedProject As Boolean) As ASObject
        Dim listing As Object = New GALTEVIO.Reports.Framework.Platinum.ReportingManager
        Dim rptOptions As ASObject = New ASObject
        ' The report slot receives what the caller passes as reportOptions; createScheduledReports
        ' passes its ReportData there and the full report options as dynamicOptions.
        rptOptions("report") = reportOptions
        rptOptions("restrictOptions") = restrictOptions
        rptOptions("dynamicOptions") = dynamicOptions
        rptOptions("searchText") = searchText
        rptOptions("ExportType") = exportType
        rptOptions("customReportAssignedProjectOnly") = customReportAssignedProject
        rptOptions("DoNotUseURLEncoding") = True
        ' The folder record takes the report ID and name from the dynamic options, mirroring
        ' getReportRPT for standard reports.
        d.RemoveParameters(False)
        d.AddParameter("@CalendarReportKey", calendarReportKey, 0)
        d.AddParameter("@FolderName", calendarReportKey.ToString)
        d.AddParameter("@ReportID", dynamicOptions("ReportID"))
        d.AddParameter("@ReportName", dynamicOptions("ReportName"))
        d.ExecNonQuery("sptCalendarReportFolderNameUpdate")
        Dim rptRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        rptRequest.setParms(rptOptions)
        rptRequest.Add("calendarReportKey", calendarReportKey)
        ' runListing is called late-bound on the manager, and its result is returned unchanged to
        ' become reportData in the response.
        Dim data1 As ASObject = listing.runListing(rptRequest)
        Return data1
    End Function

    ''' <summary>
    ''' Returns the Monday of the week that contains the given date, keeping its time of day. Weeks
    ''' start on Monday, so a Sunday belongs to the week that began six days earlier.
    ''' </summary>
    Private Function calcWeekStartDate(ByVal startDate As DateTime) As DateTime
        Dim rtnDate As DateTime
        Dim shift As Integer
        ' DayOfWeek counts Sunday as 0, so Tuesday to Saturday shift back by their value minus
        ' one; e.g. Thursday (4) shifts -3 to Monday.
        If startDate.DayOfWeek > DayOfWeek.Monday Then
            shift = (-startDate.DayOfWeek) + 1
        Else
            If startDate.DayOfWeek = DayOfWeek.Monday Then
                shift = 0
            Else
                shift = -6
            End If
        End If
        ' The shift is at most 0, so the result is never later than the input date.
        rtnDate = DateAdd(DateInterval.Day, shift, startDate)
        Return rtnDate
    End Function

    ''' <summary>
    ''' Appends one line to ScheduleReportErrorLog.txt in the application's base folder; the
    ''' writer's append flag creates the file when it does not exist.
    ''' </summary>
    Public Sub LogMessage(sMessage As String)
        Try
            ' Any failure to open or write the log is swallowed by the empty Catch, so logging
            ' never raises an error to the caller.
            Dim logStreamWriter As New StreamWriter(AppDomain.CurrentDomain.SetupInformation.ApplicationBase & "ScheduleReportErrorLog.txt", True)
            logStreamWriter.WriteLine(sMessage)
            logStreamWriter.Close()
            logStreamWriter = Nothing
        Catch ex As Exception

        End Try
    End Sub
End Class
End Namespace
