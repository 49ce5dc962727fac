' Renders one project's schedule as a month calendar for a client or vendor login. The project
' comes from the query string, and the month and year come from the query string or, on postback,
' from the posted form and the Next/Prev buttons. Page_Load sets the month and year on the shared
' moCal calendar, loads task events into it through AddTasks, and only then renders the calendar
' and multi-day event HTML into the page literals. The other Add functions follow the same
' pattern: clear the shared data helper's parameters, run a stored procedure over moCal's date
' window, apply access rules, and add rows to moCal with an event kind of 1, 2 or 3. The dropdown
' functions return option HTML with the current value marked selected.
Option Explicit On

Imports System.Text
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Modules.Calendar

Namespace Client
''' <summary>
''' Page fields carry the request's month, year, keys and option HTML from Page_Load to the Add
''' functions and the dropdown functions.
''' </summary>
Public Class project_calendar
    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Month and year of the displayed calendar; Next and Prev keep the month within 1 to 12 by
    ''' wrapping it and adjusting the year.
    ''' </summary>
    Protected miMonth As Short
    Protected miYear As Short
    Protected msStartDate As String
    Protected msEndDate As String
    Protected miCurrWeek As Short
    Protected miWeekIdx As Short
    Protected miCurrDay As Short
    Protected miMaxWeeks As Short
    Protected miStartWeek As Short
    Protected miEndWeek As Short
    Protected msDayClass As String
    Protected miWeekHeight As Short
    Protected miTasks As Short
    ''' <summary>
    ''' Option HTML built in Page_Load and returned with a selection by TasksDD, MonthDD, YearDD and
    ''' FormsDD.
    ''' </summary>
    Protected msTasksDD As String
    Protected msMonthDD As String
    Protected msYearDD As String
    ''' <summary>
    ''' Set False in Page_Load; when True, both calendar-event functions link every event to its
    ''' detail page, not only rows with IsAssigned = 1.
    ''' </summary>
    Protected mbManage As Boolean
    ''' <summary>
    ''' Each flag must equal 1 to let its event level pass the access checks: personal is level 1,
    ''' project is level 2, and company is level 3 (checked only for resource events).
    ''' </summary>
    Protected miPersonal As Short
    Protected miProject As Short
    Protected miCompany As Short
    Protected msProjectNumber As String
    Protected miMilestones As Short
    Protected miForms As Short
    Protected msFormsDD As String

    ''' <summary>
    ''' mlUserKey comes from s.UserKey and mlCompanyKey from the session's LoggedCompanyKey; both
    ''' are sent to every event, form and task query.
    ''' </summary>
    Protected mlUserKey As Long
    Protected mlCompanyKey As Long
    Protected mlProjectKey As Long
    ''' <summary>
    ''' Viewer's time zone, used to convert the calendar window to UTC for event queries and to
    ''' convert stored event times back to local time.
    ''' </summary>
    Protected mlTimeZoneIndex As Long
    ''' <summary>
    ''' Shared calendar that collects events from the Add functions and renders them, so events must
    ''' be added before the Render calls in Page_Load.
    ''' </summary>
    Protected moCal As GALTEVIO.Framework.Calendar.Calendar = New GALTEVIO.Framework.Calendar.Calendar
    ''' <summary>
    ''' Literals that receive the rendered month grid and multi-day event HTML.
    ''' </summary>
    Protected MonthCalendar As System.Web.UI.WebControls.Literal
    Protected MonthSummary As System.Web.UI.WebControls.Literal
    Protected MonthMDEvents As System.Web.UI.WebControls.Literal


#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' First day of the displayed month, set at the end of Page_Load from the final month and year
    ''' numbers.
    ''' </summary>
    Protected dteStartDate As Date

    ''' <summary>
    ''' Resolves project, month and year, loads tasks, renders the calendar and builds dropdown
    ''' HTML, tabs and buttons, in that order.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oFTabs As FormTabs
        Dim oButtons As FormButtons

        ClientVendorAllowed = True
        InitPage("client_schedule")

        'Get page variables
        mlCompanyKey = CLng(s.Session("LoggedCompanyKey"))
        ' A blank ProjectKey becomes 0, and a zero key redirects to the project list before
        ' anything else is loaded.
        mlProjectKey = u.OverrideBlank(QS("ProjectKey", False), CLng(0), "")
        If mlProjectKey = 0 Then Response.Redirect("project_list.aspx")
        msProjectNumber = f.GetProjectNumber(mlProjectKey)
        mlUserKey = s.UserKey
        mbManage = False
        mlTimeZoneIndex = s.TimeZoneIndex

        'Get month and year
        miMonth = CShort(u.OverrideBlank(QS("Month", False), CLng(Now.Month), ""))
        ' A blank Month or Year in the query string falls back to the current month or year.
        miYear = CShort(u.OverrideBlank(QS("Year", False), CLng(Now.Year), ""))

        'Get form variables
        If IsPostBack Then
            ' On postback the posted month and year replace the query-string values, and a missing
            ' button counts as Refresh, which leaves the month unchanged.
            msCommandButton = u.OverrideBlank(Request.Item("CommandButton"), "Refresh").ToString.Trim
            miMonth = CShort(u.OverrideBlank(Request.Form("Month"), CLng(Now.Month), ""))
            miYear = CShort(u.OverrideBlank(Request.Form("Year"), CLng(Now.Year), ""))

            'See if the Save button was pressed
            GetButton("Save", "CommandButton")
            ' Next from month 12 gives 13, which wraps to 1 of the following year; Prev from month
            ' 1 gives 0, which wraps to 12 of the year before.
            If msCommandButton = "Next >>" Then
                miMonth += CShort(1)
                If miMonth = 13 Then
                    miMonth = 1
                    miYear += CShort(1)
                End If
            ElseIf msCommandButton = "<< Prev" Then
                miMonth -= CShort(1)
                If miMonth = 0 Then
                    miMonth = 12
                    miYear -= CShort(1)
                End If
            End If

        End If

        'Set the month/year
        moCal.SelectedMonth = miMonth
        ' The selection is set before AddTasks reads moCal.StartDate and EndDate for its query,
        ' and rendering comes after AddTasks so the tasks appear in the output.
        moCal.SelectedYear = miYear
        moCal.AllowAddNew = False
        moCal.Session = s
        AddTasks()  'calling this function here since we need to set the record selector rowfilter.
        ' This flag is set after AddTasks and before rendering; the task filter in AddTasks uses
        ' the session's ClientVendorLogin, not this property.
        moCal.ClientVendorLogin = True

        'Build the month calendar
        MonthCalendar.Text = moCal.RenderMonthCalendar
        ' Both outputs are built only from events added before this point, which in this method
        ' means the tasks.
        MonthMDEvents.Text = moCal.RenderMonthMDEvents

        msFormsDD = "<option value='0'>No Forms</option><option value='1'>My Forms</option>"
        ' All Forms (value 2) is offered only to users holding the formviewall right.
        If s.Right("formviewall") Then msFormsDD &= "<option value='2'>All Forms</option>"

        msTasksDD = "<option value='0'>No Tasks</option>" & _
                    "<option value='1'>My Tasks</option>" & _
                    "<option value='2'>All Tasks</option>"

        msMonthDD = "<option value='1'>January</option>" & _
                    "<option value='2'>February</option>" & _
                    "<option value='3'>March</option>" & _
                    "<option value='4'>April</option>" & _
                    "<option value='5'>May</option>" & _
                    "<option value='6'>June</option>" & _
                    "<option value='7'>July</option>" & _
                    "<option value='8'>August</option>" & _
                    "<option value='9'>September</option>" & _
                    "<option value='10'>October</option>" & _
                    "<option value='11'>November</option>" & _
                    "<option value='12'>December</option>"

        ' Years up to 2020 are fixed; later years are appended by the loop below.
        msYearDD = "<option value='2000'>2000</option>" & _
                   "<option value='2001'>2001</option>" & _
                   "<option value='2002'>2002</option>" & _
                   "<option value='2003'>2003</option>" & _
                   "<option value='2004'>2004</option>" & _
                   "<option value='2005'>2005</option>" & _
                   "<option value='2006'>2006</option>" & _
                   "<option value='2007'>2007</option>" & _
                   "<option value='2008'>2008</option>" & _
                   "<option value='2009'>2009</option>" & _
                   "<option value='2010'>2010</option>" & _
                   "<option value='2011'>2011</option>" & _
                   "<option value='2012'>2012</option>" & _
                   "<option value='2013'>2013</option>" & _
                   "<option value='2014'>2014</option>" & _
                   "<option value='2015'>2015</option>" & _
                   "<option value='2016'>2016</option>" & _
                   "<option value='2017'>2017</option>" & _
                   "<option value='2018'>2018</option>" & _
                   "<option value='2019'>2019</option>" & _
                   "<option value='2020'>2020</option>"
        Dim iYearOpt As Integer
        ' The loop runs from 2021 to whichever is later, the current year or the chosen one, so a
        ' year reached with Next past the current year still gets an option; when both are 2020 or
        ' earlier nothing is appended.
        For iYearOpt = 2021 To Math.Max(Now.Year, CInt(miYear))
            msYearDD &= "<option value='" & iYearOpt & "'>" & iYearOpt & "</option>"
        Next

        'Add the tabs and toolbar to the page
        oFTabs = CType(Me.ctlFormTabs, FormTabs)
        oFTabs.Theme = CShort(mlTheme)
        oFTabs.CCSection = CCSection.Client

        ' The breadcrumb shows the project number looked up from the query-string key.
        oFTabs.AddCrumb("Project - " & msProjectNumber, "")
        oFTabs = Nothing

        'Add buttons to the page
        oButtons = CType(Me.ctlFormButtons, FormButtons)
        ' The New button needs both the caladdmeetings right and mbManage.
        If s.Right("caladdmeetings") And mbManage Then
            oButtons.AddButton(" New ")
        End If
        oButtons = Nothing

        ' The start date is built from the month and year numbers, so it does not depend on the
        ' current culture.
        dteStartDate = New Date(miYear, miMonth, 1)
        AddField("MonthCalendar", "1")
        AddField("ProjectKey", mlProjectKey.ToString)
    End Sub

    ''' <summary>
    ''' Queries calendar events for the project over moCal's window, expands recurring ones into
    ''' occurrences, and adds each visible row or occurrence to moCal as a kind 1 event.
    ''' </summary>
    Protected Function AddCalendarEvents()
        Dim oDV As DataView
        Dim oRow As DataRowView
        Dim oEventRow As DataRow
        Dim bDisplay As Boolean
        Dim sLink As String
        Dim sTmp As String
        Dim lDuration As Long
        Dim iDurationType As Short
        Dim oRecurrence As GALTEVIO.Framework.Calendar.Recurrence

        d.RemoveParameters(False)  'added this so we can loops back thru for multiple months!
        d.AddParameter("@UserKey", mlUserKey, 0, 0)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
        ' The window runs from moCal's start to the day after its end, in UTC, so events on the
        ' last displayed day are included whatever their time.
        d.AddParameter("@StartDate", ToUTCTime(moCal.StartDate, mlTimeZoneIndex), 0, 0)
        d.AddParameter("@EndDate", ToUTCTime(moCal.EndDate.AddDays(1), mlTimeZoneIndex), 0, 0)
        d.AddParameter("@LoggedUserKey", s.UserKey, 0, 0)

        oDV = d.ExecuteDataView("sptCalendarGetEvents")

        oRecurrence = New GALTEVIO.Framework.Calendar.Recurrence
        If d.Populated Then
            ' Recurrence works on a copy of the table, so the RowFilter set below on oDV does not
            ' narrow the rows it can see.
            oRecurrence.mdvEvents = oDV.Table.Copy.DefaultView
            oRecurrence.mlTimeZoneIndex = mlTimeZoneIndex

            ' Recurring rows pass whatever their stored dates, because their occurrences are
            ' computed later; other rows pass only when they overlap the UTC window.
            oDV.RowFilter = "Recurring = 1 or (EventStart <= '" & ToUTCTime(moCal.EndDate.AddDays(1), mlTimeZoneIndex) & "' AND EventEnd >= '" & ToUTCTime(moCal.StartDate, mlTimeZoneIndex) & "')"
            For Each oRow In oDV
                'Check access rights
                bDisplay = False
                ' Level 1 rows need miPersonal = 1 and show only to attendees, with a null
                ' IsAttendee counted as 0. Level 2 rows need miProject = 1: Visibility 1 shows to
                ' attendees or assignees, and any other visibility shows to attendees only.
                If oRow("EventLevel") = 1 And miPersonal = 1 Then
                    If u.OverrideNull(oRow("IsAttendee"), CLng(0)) = 1 Then bDisplay = True 'Only show attendees
                ElseIf oRow("EventLevel") = 2 And miProject = 1 Then
                    If oRow("Visibility") = 1 Then  'Project/Personal
                        If oRow("IsAttendee") = 1 Or oRow("IsAssigned") = 1 Then bDisplay = True 'Only show attendees and those assigned
                    Else  'Project/General
                        If (oRow("IsAttendee") = 1) Then bDisplay = True
                    End If
                ElseIf oRow("EventLevel") = 3 Then
                    ' Level 3 rows are never displayed by this function; rows whose level flag is
                    ' off also stay hidden, because bDisplay starts False.
                    bDisplay = False
                End If

                'Get length of appointment
                lDuration = DateDiff("n", oRow("EventStart"), oRow("EventEnd"))
                ' Length is in minutes: 9:00 to 22:00 is 780, above 775, so type 2 is used; 9:00
                ' to 17:00 is 480, so type 1.
                If lDuration > 775 Then
                    iDurationType = 2
                Else
                    iDurationType = 1
                End If

                'Create the link
                If (mbManage Or oRow("IsAssigned") = 1) Then
                    sLink = u.BuildLink("calendar_detail.aspx", "CalendarKey=" & oRow("CalendarKey"), False)
                Else
                    sLink = ""
                End If
                'Build the description line
                sTmp = u.OverrideNull(oRow("Description"))
                If u.OverrideNull(oRow("ContactCompanyKey"), CLng(0)) > 0 Then
                    sTmp = u.AppendText(sTmp, "Company: ", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("CompanyName"))), "<br>", "")
                    sTmp = u.AppendText(sTmp, "Contact: ", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("ContactName"))), "<br>", "")
                    sTmp = u.AppendText(sTmp, "Phone: ", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("Phone"))), "<br>", "")

                    sTmp = u.AppendText(sTmp, "Address:<br> ", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("Address1"))), "<br>", "")
                    sTmp = u.AppendText(sTmp, "", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("Address2"))), "<br>", "")
                    sTmp = u.AppendText(sTmp, "", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("Address3"))), "<br>", "")

                    ' The city line is added when any of City, State or PostalCode is non-empty;
                    ' City "Austin" alone yields "Austin,  ".
                    If Len(u.OverrideNull(oRow("City")) & u.OverrideNull(oRow("State")) & u.OverrideNull(oRow("PostalCode"))) > 0 Then
                        sTmp = u.AppendText(sTmp, "", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("City")) & ", " & u.OverrideNull(oRow("State")) & " " & u.OverrideNull(oRow("PostalCode"))), "<br>", "")
                    End If
                End If
                ' Deleted rows still go through the recurrence expansion below but add nothing,
                ' because bDisplay is False.
                If oRow("Deleted") = 1 Then bDisplay = False
                If oRow("Recurring") = 1 Then
                    ' The occurrence window is the same UTC range sent to the query.
                    oRecurrence.dteStartDate = ToUTCTime(moCal.StartDate, mlTimeZoneIndex)
                    oRecurrence.dteEndDate = ToUTCTime(moCal.EndDate.AddDays(1), mlTimeZoneIndex)

                    oRecurrence.GetEvents(oRow)
                    For Each oEventRow In oRecurrence.dtResult.Rows
                        'Loop thru the return values and add to the calendar
                        If bDisplay Then
                            ' Each occurrence gets its own link carrying its start and end, built
                            ' whether or not the row qualified for a link above.
                            sLink = u.BuildLink("calendar_detail.aspx", "CalendarKey=" & oRow("CalendarKey") & "&rStartDate=" & oEventRow("EventStart") & "&rEndDate=" & oEventRow("EventEnd"), False)
                            ' Each occurrence keeps the original local time of day, shifted by the
                            ' whole days between the original and the occurrence; an event
                            ' starting at 9:00 on the 3rd, with an occurrence on the 10th, is
                            ' placed at 9:00 on the 10th (7 days later).
                            moCal.AddEvent(1, oRow("CalendarKey"), u.OverrideNull(oRow("Subject")), sTmp, u.OverrideNull(oRow("Location")), DateAdd(DateInterval.Day, DateDiff(DateInterval.Day, CDate(oRow("EventStart")), CDate(oEventRow("EventStart"))), ToLocalTime(oRow("EventStart"), mlTimeZoneIndex, u.OverrideNull(oRow("TimeZoneIndex"), CLng(-1)), oRecurrence.dteStartDate)), DateAdd(DateInterval.Day, DateDiff(DateInterval.Day, CDate(oRow("EventEnd")), CDate(oEventRow("EventEnd"))), ToLocalTime(oRow("EventEnd"), mlTimeZoneIndex, u.OverrideNull(oRow("TimeZoneIndex"), CLng(-1)), oRecurrence.dteEndDate)), u.OverrideNull(oRow("TypeColor"), "#cccccc"), sLink, iDurationType, "", 3)
                        End If
                    Next
                    'Clean up
                    oRecurrence.Clear()
                Else
                    ' Non-recurring events are converted with #1/1/1900# as the reference date
                    ' instead of the recurrence window.
                    If bDisplay Then
                        'Add one from a clients point of view
                        moCal.AddEvent(1, oRow("CalendarKey"), u.OverrideNull(oRow("Subject")), sTmp, u.OverrideNull(oRow("Location")), ToLocalTime(oRow("EventStart"), mlTimeZoneIndex, u.OverrideNull(oRow("TimeZoneIndex"), CLng(-1)), #1/1/1900#), ToLocalTime(oRow("EventEnd"), mlTimeZoneIndex, u.OverrideNull(oRow("TimeZoneIndex"), CLng(-1)), #1/1/1900#), u.OverrideNull(oRow("TypeColor"), "#cccccc"), sLink, iDurationType, "", 3)
                    End If
                End If

            Next
        End If
    End Function

    ''' <summary>
    ''' Same flow as AddCalendarEvents, but for resource events; the organizer can also see rows,
    ''' and company-level rows are allowed.
    ''' </summary>
    Protected Function AddCalendarResourceEvents()
        'Adds the resource only events for the calendar
        Dim oDV As DataView
        Dim oRow As DataRowView
        Dim oEventRow As DataRow
        Dim bDisplay As Boolean
        Dim sLink As String
        Dim sTmp As String
        Dim lDuration As Long
        Dim iDurationType As Short
        Dim oRecurrence As GALTEVIO.Framework.Calendar.Recurrence

        d.RemoveParameters(False)  'added this so we can loops back thru for multiple months!

        d.AddParameter("@UserKey", mlUserKey, 0, 0)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        ' No project key is sent and no RowFilter is applied, so every returned row goes through
        ' the checks.
        d.AddParameter("@StartDate", ToUTCTime(moCal.StartDate, mlTimeZoneIndex), 0, 0)
        d.AddParameter("@EndDate", ToUTCTime(moCal.EndDate.AddDays(1), mlTimeZoneIndex), 0, 0)

        oDV = d.ExecuteDataView("sptCalendarGetResourceEvents")

        oRecurrence = New GALTEVIO.Framework.Calendar.Recurrence
        If d.Populated Then
            oRecurrence.mdvEvents = oDV.Table.Copy.DefaultView
            oRecurrence.mlTimeZoneIndex = mlTimeZoneIndex

            For Each oRow In oDV
                'Check access rights
                bDisplay = False
                ' At every level, a row also shows to the user when EntityKey is that user and
                ' Entity is "Organizer", except project rows with Visibility 1, which need
                ' attendee or assignee.
                If oRow("EventLevel") = 1 And miPersonal = 1 Then
                    If (oRow("EntityKey") = mlUserKey And oRow("Entity") = "Organizer") Or u.OverrideNull(oRow("IsAttendee"), CLng(0)) = 1 Then bDisplay = True
                ElseIf oRow("EventLevel") = 2 And miProject = 1 Then
                    If oRow("Visibility") = 1 Then  'Project/Personal
                        If oRow("IsAttendee") = 1 Or oRow("IsAssigned") = 1 Then bDisplay = True 'Only show attendees and those assigned
                    Else  'Project/General
                        If (oRow("IsAttendee") = 1 Or (oRow("EntityKey") = mlUserKey And oRow("Entity") = "Organizer")) Then bDisplay = True 'Only show attendees and the organizer
                    End If
                ElseIf (oRow("EventLevel") = 3) And miCompany = 1 Then
                    If oRow("Visibility") = 1 Then  'Company/Personal
                        bDisplay = True
                    Else  'Company/General
                        If (oRow("IsAttendee") = 1 Or (oRow("EntityKey") = mlUserKey And oRow("Entity") = "Organizer")) Then bDisplay = True 'Only show attendees and the organizer
                    End If
                End If

                'Get length of appointment
                lDuration = DateDiff("n", oRow("EventStart"), oRow("EventEnd"))
                If lDuration > 775 Then
                    iDurationType = 2
                Else
                    iDurationType = 1
                End If

                'Create the link
                If (mbManage Or oRow("IsAssigned") = 1) Then
                    sLink = u.BuildLink("calendar_detail.aspx", "CalendarKey=" & oRow("CalendarKey"), False)
                Else
                    sLink = ""
                End If
                'Build the description line
                sTmp = u.OverrideNull(oRow("Description"))
                If u.OverrideNull(oRow("ContactCompanyKey"), CLng(0)) > 0 Then
                    sTmp = u.AppendText(sTmp, "Company: ", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("CompanyName"))), "<br>", "")
                    sTmp = u.AppendText(sTmp, "Contact: ", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("ContactName"))), "<br>", "")
                    sTmp = u.AppendText(sTmp, "Phone: ", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("Phone"))), "<br>", "")

                    sTmp = u.AppendText(sTmp, "Address:<br> ", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("Address1"))), "<br>", "")
                    sTmp = u.AppendText(sTmp, "", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("Address2"))), "<br>", "")
                    sTmp = u.AppendText(sTmp, "", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("Address3"))), "<br>", "")

                    If Len(u.OverrideNull(oRow("City")) & u.OverrideNull(oRow("State")) & u.OverrideNull(oRow("PostalCode"))) > 0 Then
                        sTmp = u.AppendText(sTmp, "", System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("City")) & ", " & u.OverrideNull(oRow("State")) & " " & u.OverrideNull(oRow("PostalCode"))), "<br>", "")
                    End If
                End If
                ' This runs after the access checks, so a deleted row stays hidden whatever those
                ' checks decided.
                If oRow("Deleted") = 1 Then bDisplay = False

                If oRow("Recurring") = 1 Then
                    oRecurrence.dteStartDate = ToUTCTime(moCal.StartDate, mlTimeZoneIndex)
                    oRecurrence.dteEndDate = ToUTCTime(moCal.EndDate.AddDays(1), mlTimeZoneIndex)

                    oRecurrence.GetEvents(oRow)
                    For Each oEventRow In oRecurrence.dtResult.Rows
                        'Loop thru the return values and add to the calendar
                        If bDisplay Then
                            ' Occurrence links are built as in AddCalendarEvents, with the
                            ' occurrence's start and end in the query string.
                            sLink = u.BuildLink("calendar_detail.aspx", "CalendarKey=" & oRow("CalendarKey") & "&rStartDate=" & oEventRow("EventStart") & "&rEndDate=" & oEventRow("EventEnd"), False)
                            moCal.AddEvent(1, oRow("CalendarKey"), u.OverrideNull(oRow("Subject")), sTmp, u.OverrideNull(oRow("Location")), DateAdd(DateInterval.Day, DateDiff(DateInterval.Day, CDate(oRow("EventStart")), CDate(oEventRow("EventStart"))), ToLocalTime(oRow("EventStart"), mlTimeZoneIndex, u.OverrideNull(oRow("TimeZoneIndex"), CLng(-1)), oRecurrence.dteStartDate)), DateAdd(DateInterval.Day, DateDiff(DateInterval.Day, CDate(oRow("EventEnd")), CDate(oEventRow("EventEnd"))), ToLocalTime(oRow("EventEnd"), mlTimeZoneIndex, u.OverrideNull(oRow("TimeZoneIndex"), CLng(-1)), oRecurrence.dteEndDate)), u.OverrideNull(oRow("TypeColor"), "#cccccc"), sLink, iDurationType, "", 3)
                        End If
                    Next
                    'Clean up
                    oRecurrence.Clear()
                Else
                    If bDisplay Then
                        'Add one from a clients point of view
                        moCal.AddEvent(1, oRow("CalendarKey"), u.OverrideNull(oRow("Subject")), sTmp, u.OverrideNull(oRow("Location")), ToLocalTime(oRow("EventStart"), mlTimeZoneIndex, u.OverrideNull(oRow("TimeZoneIndex"), CLng(-1)), #1/1/1900#), ToLocalTime(oRow("EventEnd"), mlTimeZoneIndex, u.OverrideNull(oRow("TimeZoneIndex"), CLng(-1)), #1/1/1900#), u.OverrideNull(oRow("TypeColor"), "#cccccc"), sLink, iDurationType, "", 3)
                    End If
                End If

            Next
        End If
    End Function

    ''' <summary>
    ''' Adds the forms due in moCal's window as kind 2 events, one per form on its due date.
    ''' </summary>
    Protected Function AddForms() As Object
        Dim oDV As DataView
        Dim oRow As DataRowView

        Dim bDisplay As Boolean
        Dim sLink As String

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", mlUserKey, 0, 0)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
        ' Forms use moCal's local start and end directly, without the UTC conversion or the extra
        ' day used for calendar events.
        d.AddParameter("@StartDate", moCal.StartDate, 0, 0)
        d.AddParameter("@EndDate", moCal.EndDate, 0, 0)
        d.AddParameter("@FormFlag", miForms, 0, 0)

        oDV = d.ExecuteDataView("sptCalendarGetForms")
        If d.Populated Then
            ' More than 1000 rows reports an error and adds no forms at all.
            If oDV.Count > 1000 Then
                u.ErrorAdd("You have selected to view more than 1000 events. Please narrow your search criteria")
            Else
                ' Each form is titled by its subject or, when that is null, its form number, with
                ' the encoded form and project numbers as its description.
                For Each oRow In oDV
                    'Build the link
                    bDisplay = True
                    ' The link is built only when the page's user is the logged-in user and the
                    ' session is not a client or vendor login.
                    If mlUserKey = s.Session("LoggedUserKey", CLng(0)) And Not s.Session("ClientVendorLogin", False) Then
                        sLink = u.BuildLink("../forms/form_detail.aspx", "FormKey=" & oRow("FormKey") & "&FormDefKey=" & oRow("FormKey"), False)
                    Else
                        sLink = ""
                    End If

                    'Add the event
                    moCal.AddEvent(2, oRow("FormKey"), u.OverrideNull(oRow("Subject"), u.OverrideNull(oRow("FormNumber"))), System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("FormNumber"))) & "<br>" & System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("ProjectNumber"))), "", u.OverrideNull(oRow("DueDate")), u.OverrideNull(oRow("DueDate")), u.OverrideNull(oRow("FormColor")), sLink, CShort(2), "", 3)
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Adds the project's tasks in moCal's window as kind 3 events; Page_Load calls this before
    ''' rendering.
    ''' </summary>
    Protected Function AddTasks() As Object
        Dim oDV As DataView
        Dim oRow As DataRowView
        Dim sTmp As String
        Dim sJump As String
        Dim bEdit As Boolean = s.Right("prjedittasks")
        Dim sTaskDesc As String
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", mlUserKey, 0, 0)
        d.AddParameter("@CompanyKey", mlCompanyKey, 0, 0)
        d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
        d.AddParameter("@StartDate", moCal.StartDate, 0, 0)
        d.AddParameter("@EndDate", moCal.EndDate, 0, 0)
        ' TaskFlag is fixed at 2 here instead of being taken from miTasks.
        d.AddParameter("@TaskFlag", 2, 0, 0)  '2 = ALL
        oDV = d.ExecuteDataView("sptCalendarGetTasks")
        If d.Populated Then
            ' More than 1000 rows reports an error and adds no tasks.
            If oDV.Count > 1000 Then
                u.ErrorAdd("You have selected to view more than 1000 tasks. Please narrow your search criteria")
            Else
                ' Client and vendor logins see only tasks with HideFromClient = 0 and ScheduleTask
                ' = 1.
                If s.ClientVendorLogin = True Then
                    oDV.RowFilter = "HideFromClient = 0 and ScheduleTask = 1"
                End If
                For Each oRow In oDV
                    'Build the description line
                    sTmp = "% Complete:" & u.OverrideNull(oRow("PercComp"), CLng(0))
                    If Len(u.OverrideNull(oRow("Comments"))) > 0 Then sTmp &= "<br>" & System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("Comments")))
                    'add on task note
                    If Len(u.OverrideNull(oRow("ScheduleNote"))) > 0 Then sTmp &= "<br>" & System.Web.HttpUtility.HtmlEncode(u.OverrideNull(oRow("ScheduleNote")))
                    sJump = ""
                    ' TaskName "Pour slab" with comments "east wing" gives "Pour slab - east
                    ' wing"; empty comments leave just the task name.
                    sTaskDesc = Trim(u.OverrideNull(oRow("Comments"), ""))
                    If sTaskDesc.Length > 0 Then
                        sTaskDesc = Trim(u.OverrideNull(oRow("TaskName"), "")) & " - " & sTaskDesc
                    Else
                        sTaskDesc = Trim(u.OverrideNull(oRow("TaskName"), ""))
                    End If

                    ' Tasks span PlanStart to PlanComplete in gray, with no link and duration type
                    ' 2.
                    moCal.AddEvent(3, oRow("TaskKey"), Trim(u.OverrideNull(oRow("TaskName"))), sTmp, "", u.OverrideNull(oRow("PlanStart")), u.OverrideNull(oRow("PlanComplete")), "#cccccc", sJump, CShort(2), sTaskDesc, 3)
                Next
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds the user dropdown: the logged-in user, then the schedule sharing list, then, for
    ''' non-client logins only, the roles sharing list, with mlUserKey marked selected.
    ''' </summary>
    Protected Function UsersDD() As String
        Dim oDV As DataView
        Dim sb As StringBuilder = New StringBuilder

        sb.Append("<option value='" & s.Session("LoggedUserKey") & "'>" & s.Session("LoggedFirstName") & " " & s.Session("LoggedLastName") & "</option>")  'Always show them first

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", s.Session("LoggedUserKey", CLng(0)), 0, 0)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        ' Type 1 asks for the schedule sharing list; the second query below uses type 2 for roles.
        d.AddParameter("@Type", 1, 0, 0)  '1 - Schedule
        oDV = d.ExecuteDataView("sptCalendarGetSharingList")
        If d.Populated Then
            sb.Append(u.DDBuildDropDown(oDV, "UserName", "UserKey", True))
        End If

        If Not s.ClientVendorLogin Then
            'Now add the view the roles sharing list
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", s.Session("LoggedUserKey", CLng(0)), 0, 0)
            d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
            d.AddParameter("@Type", 2, 0, 0)  '2 - Roles
            oDV = d.ExecuteDataView("sptCalendarGetSharingList")
            If d.Populated Then
                sb.Append(u.DDBuildDropDown(oDV, "UserName", "UserKey", True))
            End If
        End If
        ' The selection uses mlUserKey, which equals s.UserKey.
        Return u.DDSetSelected(sb.ToString, mlUserKey)
    End Function

    ''' <summary>
    ''' Each of these returns the option HTML built in Page_Load with the option whose value matches
    ''' the current field marked selected.
    ''' </summary>
    Protected Function FormsDD() As String
        Return u.DDSetSelected(msFormsDD, miForms)
    End Function

    Protected Function TasksDD() As String
        Return u.DDSetSelected(msTasksDD, miTasks)
    End Function

    Protected Function MonthDD() As String
        Return u.DDSetSelected(msMonthDD, miMonth)
    End Function

    Protected Function YearDD() As String
        Return u.DDSetSelected(msYearDD, miYear)
    End Function

End Class
End Namespace
