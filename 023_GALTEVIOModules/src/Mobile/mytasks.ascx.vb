' Lists the signed-in user's task assignments in a mobile dashboard part and lets them enter
' today's hours and mark tasks complete. Page_Load reads the filter options from session on a
' first request, or from the posted form on a postback, and writes them back to session. On a
' postback, InputValid collects the Hours_ and Complete_ fields into mhtHours and mhtSetComplete;
' then SaveHours and SetComplete run when the Save button was pressed. SetLayout then queries the
' assignments, applies sorting and grouping, and binds TaskList. The markup calls the dropdown and
' formatting functions, which read the same fields, so GetTimeSettings, GetRateLevel and
' InputValid must run first.
Imports GALTEVIO.Framework
Namespace Mobile

    Public Class mytasks
        Inherits System.Web.UI.UserControl

        ''' <summary>
        ''' s is declared without New and is not assigned anywhere in this class, yet Page_Load
        ''' reads it first thing, so the host has to set it before Load runs.
        ''' </summary>
        Public s As DBSession
        Public d As New DAL
        Public u As New Utilities
        Public f As New Functions
        Protected GraphLink As String
        Protected mbShow As Boolean
        Protected msGroupBy As String = ""
        Protected msSortBy As String = ""
        Protected msEditQS As String
        Protected msDateRange As String
        Protected miCompletedPredecessors As Integer
        ''' <summary>
        ''' A value of 1 keeps the SetComplete checkbox column in the grid; any other value removes
        ''' it.
        ''' </summary>
        Protected miAllowCompleteTasks As Short
        ''' <summary>
        ''' A value of 0 removes the Hours column in SetLayout and turns off hour entry.
        ''' </summary>
        Protected miAllowHours As Short
        ''' <summary>
        ''' Stays 0 unless completing tasks is allowed, in which case Page_Load sets it to 20.
        ''' </summary>
        Protected miCheckBoxWidth As Integer
        Protected bFromMyTasks As Boolean
        Protected msAscDesc As String = "ASC"
        Protected mbAllowHourentry As Boolean = True
        ''' <summary>
        ''' On a first request this comes from f.DefaultServiceKey; on a postback InputValid takes
        ''' it from the posted ServiceKey. SetTaskComplete, SaveHours and ServiceDD all use it.
        ''' </summary>
        Protected mlServiceKey As Long
        ''' <summary>
        ''' Set by GetTimeSettings from the company's time options; when true, InputValid rejects
        ''' hours that are posted without a service.
        ''' </summary>
        Protected mbReqServiceOnTime As Boolean

        ''' <summary>
        ''' Keyed by the task key as a string, holding the raw text of each posted Hours_&lt;key&gt;
        ''' field, including blank ones. InputValid fills it, SetHoursEntered and SaveHours read it,
        ''' and FormatHours echoes it back into the text boxes.
        ''' </summary>
        Protected mhtHours As New Hashtable
        ''' <summary>
        ''' Keyed by the task key as a string, with one entry for each posted Complete_&lt;key&gt;
        ''' checkbox. SetComplete completes each entry, and SetLayout uses the entries to pre-tick
        ''' the SetComplete column.
        ''' </summary>
        Protected mhtSetComplete As New Hashtable
        Protected mbHoursEntered As Boolean
        ''' <summary>
        ''' GetRateLevel clamps this to 1 through 5. It picks the service description column in
        ''' ServiceDD (for example, level 3 reads "Description3") and is sent with each time insert.
        ''' </summary>
        Protected mlRateLevel As Long = 1

        Public HideControls As Boolean = True
        ''' <summary>
        ''' Copied into mbEditMode on a postback; GetOptions returns an empty string while it is
        ''' true.
        ''' </summary>
        Public bIsEditMode As Boolean = False
        ''' <summary>
        ''' Goes into the grid theme and the priority image path, for example ../images/2/high.gif
        ''' when it is 2.
        ''' </summary>
        Public mlTheme As Long = 0
        ''' <summary>
        ''' SetLayout switches on this: Icon hides the whole panel, Maximize loads and binds the
        ''' grid, and Minimize shows the panel with the expanded row hidden.
        ''' </summary>
        Public DisplayStatus As DisplayStatus = Framework.DisplayStatus.Maximize
        '******* REQUIRED Modifiable variable for Debug mode
        '******* REQUIRED MUST Define UserSettings as Modifiable variable, used in LoadSettings and EditSettings calls
        Public UserSettings As String = "<settings></settings>"

        '******* REQUIRED Define DashboardModuleKey as Modifiable variable, used in LoadSettings and EditSettings calls
        Public DashboardModuleKey As Long = 0
        ''' <summary>
        ''' Only the FromMyTasks entry is read by this class.
        ''' </summary>
        Public Parameters As New Hashtable

        '*******************************************************************
        '*** OBJECT VARIABLES DECLARATIONS *********************************
        Private Settings As New Xml.XmlDocument
        Private us As Xml.XmlElement


        '*******************************************************************
        '*** DECLARED CONTROL VARIABLES - ONLY CORRESPOND TO IDs in .ASPX **
        Protected WithEvents pnlDashPart As Web.UI.WebControls.Panel
        Protected WithEvents ctlErrorBox As Framework.Controls.ErrorBox
        Protected WithEvents trExpanded As System.Web.UI.HtmlControls.HtmlTableRow
        Protected WithEvents TaskList As Framework.Controls.DataGrid

        '*******************************************************************
        '*** FORM LEVEL DECLARATIONS ****************************************
        Private mbEditMode As Boolean = False 'used to store current mode - standard
        ''' <summary>
        ''' Set to "(Updated)" only after a Save that raised no errors.
        ''' </summary>
        Protected msStatus As String = ""

        '********************************************************************
        '********************************************************************
        Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
            bFromMyTasks = u.DBBool(Parameters("FromMyTasks"))
            'just for services, first get time settings associated with company
            GetTimeSettings()
            ' Both settings calls run before any postback handling, because InputValid needs
            ' mbReqServiceOnTime, and SaveHours and ServiceDD need mlRateLevel.
            GetRateLevel()
            ' The session keys have the same names as the posted form fields, so a postback can
            ' overwrite each value and store it back for the next first request. When nothing is
            ' stored, the defaults apply, such as "PlanStart" for sorting and "Due on or before
            ' Today" for the date range.
            miCompletedPredecessors = u.OverrideBlank(s.Session("CompletedPredecessors"), 0)
            miAllowCompleteTasks = u.OverrideBlank(s.Session("AllowCompleteTasks"), 0)
            miAllowHours = u.OverrideBlank(s.Session("AllowHours"), 0)
            msDateRange = u.OverrideBlank(s.Session("DateRange"), "Due on or before Today")
            msGroupBy = u.OverrideBlank(s.Session("GroupBy"), "")
            msSortBy = u.OverrideBlank(s.Session("SortBy"), "PlanStart")
            msAscDesc = u.OverrideBlank(s.Session("AscDesc"), "ASC")
            ' A stored group-by of "null" or "0" means no grouping; for example, "0" becomes "",
            ' so SetLayout attaches no Group.
            msGroupBy = IIf(msGroupBy = "null", "", msGroupBy)
            msGroupBy = IIf(msGroupBy.Trim = "0", "", msGroupBy)

            ' With completing allowed, the checkbox width becomes 20; otherwise it stays 0.
            If miAllowCompleteTasks = 1 Then miCheckBoxWidth = 20


            ' On a postback the form values win. Here SortBy and AscDesc default to "" rather than
            ' to PlanStart and ASC, so an empty post leads SetLayout into its no-sort branch.
            If IsPostBack Then
                '   If PostBack then we need to retrieve values from the control
                miCompletedPredecessors = u.OverrideBlank(Request.Form("CompletedPredecessors"), 0)
                miAllowCompleteTasks = u.OverrideBlank(Request.Form("AllowCompleteTasks"), 0)
                miAllowHours = u.OverrideBlank(Request.Form("AllowHours"), 0)
                msDateRange = u.OverrideBlank(Request.Form("DateRange"), "Due on or before Today")
                msGroupBy = u.OverrideBlank(Request.Form("GroupBy"), "")
                msSortBy = u.OverrideBlank(Request.Form("SortBy"), "")
                msAscDesc = u.OverrideBlank(Request.Form("AscDesc"), "")

                'save these with session
                s.SetValue("CompletedPredecessors", miCompletedPredecessors)
                ' These values are saved whether or not the input turns out to be valid, so the
                ' filters persist even when a save is rejected.
                s.SetValue("AllowCompleteTasks", miAllowCompleteTasks)
                s.SetValue("AllowHours", miAllowHours)
                s.SetValue("DateRange", msDateRange)
                s.SetValue("GroupBy", msGroupBy)
                s.SetValue("SortBy", msSortBy)
                s.SetValue("AscDesc", msAscDesc)
                ' InputValid must run before any saving, because it fills mhtHours and
                ' mhtSetComplete. Saving happens only when no errors were raised and the posted
                ' CommandButton equals "  Save  " exactly, with two spaces on each side.
                If InputValid() Then
                        If u.OverrideBlank(Request.Form("CommandButton")) = "  Save  " Then

                            ' Hours are saved before tasks are completed. The result of SaveHours
                            ' is ignored, so errors from either step show up only through
                            ' u.ErrorCount, which also stops "(Updated)" from being set.
                            SaveHours()
                            SetComplete()
                            If u.ErrorCount = 0 Then msStatus = "(Updated)"
                        End If
                    End If
                ' The edit flag is copied from bIsEditMode only on a postback, so a first request
                ' keeps mbEditMode False.
                mbEditMode = bIsEditMode

                If mbEditMode Then
                    EditSettings_Click()
                End If
            Else
                ' Only a first request takes the default service; on a postback InputValid has
                ' already taken the posted one.
                mlServiceKey = f.DefaultServiceKey(s.UserKey)
            End If

            ' The grid is built after any saves, so the bound data reflects the tasks just
            ' completed and the hours just entered.
            SetLayout()

        End Sub


        ''' <summary>
        ''' Builds the stored-procedure parameters from the filter fields, composes the sort and
        ''' grouping, loads the assignment list, adjusts the columns to the permission flags and
        ''' binds the grid; only the Maximize case touches the database.
        ''' </summary>
        Protected Sub SetLayout()
            '*******************************************************************
            '*** SUBROUTINE to view mode not to edit mode ****
            Dim lProjectStatusKey As Integer
            ' The stored procedure interprets these two status keys; here the only rule is that 1
            ' selects -4 and anything else selects -1.
            If miCompletedPredecessors = 1 Then
                lProjectStatusKey = -4
            Else
                lProjectStatusKey = -1
            End If

            Select Case DisplayStatus
                Case Framework.DisplayStatus.Icon
                    pnlDashPart.Visible = False
                Case Framework.DisplayStatus.Maximize
                    Dim gr As Framework.Controls.Group
                    Dim dgrTemp As Framework.Controls.DataGrid
                    Dim dvList As DataView
                    Dim dtData As DataTable
                    Dim drvTemp As DataRowView
                    Dim ldTaskKey As Long
                    d.RemoveParameters()
                    d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
                    ' The Due options send DateOption 1 and the Start options send 2, with
                    ' @EndDate set to today, 7 days ahead or 14 days ahead as a short date string.
                    ' For example, "Start on or before a week from Today" sends today plus 7 days
                    ' with option 2. These strings must match the option values in DateRangeDD
                    ' exactly.
                    If msDateRange = "Due on or before Today" Then
                        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
                        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, Now.ToShortDateString)
                        d.AddParameter("@DateOption", 1, 0, 0)
                    ElseIf msDateRange = "Due on or before a week from Today" Then
                        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
                        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, Now.AddDays(7).ToShortDateString)
                        d.AddParameter("@DateOption", 1, 0, 0)
                    ElseIf msDateRange = "Due on or before 2 weeks from Today" Then
                        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
                        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, Now.AddDays(14).ToShortDateString)
                        d.AddParameter("@DateOption", 1, 0, 0)

                    ElseIf msDateRange = "Start on or before Today" Then
                        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
                        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, Now.ToShortDateString)
                        d.AddParameter("@DateOption", 2, 0, 0)
                    ElseIf msDateRange = "Start on or before a week from Today" Then
                        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
                        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, Now.AddDays(7).ToShortDateString)
                        d.AddParameter("@DateOption", 2, 0, 0)
                    ElseIf msDateRange = "Start on or before 2 weeks from Today" Then
                        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
                        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, Now.AddDays(14).ToShortDateString)
                        d.AddParameter("@DateOption", 2, 0, 0)
                    Else
                        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, lProjectStatusKey)
                        ' Any unmatched range, including "All", falls here: an end date ten years
                        ' ahead with DateOption 1. Unlike the other branches, it passes the
                        ' DateTime itself rather than a string.
                        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, Now.AddYears(10))
                        d.AddParameter("@DateOption", 1, 0, 0)

                    End If

                    ' The group field goes first so that grouped rows stay together. For example,
                    ' GroupBy "CustomerID", SortBy "PlanStart" and AscDesc "DESC" give
                    ' "CustomerID, PlanStart DESC". With neither set, the grid uses the posted
                    ' TaskSort value.
                    If Len(msSortBy) > 0 Then
                        If Len(msGroupBy) > 0 Then
                            TaskList.Sort = msGroupBy & ", " & msSortBy & " " & msAscDesc
                        Else
                            TaskList.Sort = msSortBy & " " & msAscDesc
                        End If
                    Else

                        If Len(msGroupBy) > 0 Then
                            TaskList.Sort = msGroupBy
                        Else
                            TaskList.Sort = u.OverrideBlank(Request.Form("TaskSort"))
                        End If
                    End If

                    ' A grouping header is attached only when a group-by field is set, and its
                    ' totals are switched off.
                    If msGroupBy.Length > 0 Then
                        gr = New Framework.Controls.Group
                        gr.GroupByField = msGroupBy
                        gr.ShowTotals = False
                        TaskList.Group = gr
                    End If


                    dgrTemp = TaskList
                    ' The grid alias lets the rest of the method work on TaskList through one
                    ' variable, which is released after binding.
                    dvList = d.ExecuteDataView("spvTaskAssignmentGetList")
                    dtData = dvList.Table
                    'add column used to set complete via checkbox, add here so data grid column will save properly
                    dtData.Columns.Add("SetComplete", GetType(Short))

                    ' The new SetComplete column starts as DBNull in every row; rows with a posted
                    ' Complete_ checkbox are set to 1 below.
                    dvList = dtData.DefaultView
                    ' This filter limits both the loop and what the grid shows, since the filtered
                    ' view becomes the data source, so only TaskType 2 rows are listed.
                    dvList.RowFilter = "TaskType = 2"
                    For Each drvTemp In dvList
                        ldTaskKey = u.OverrideNull(drvTemp("TaskKey"), 0)
                        ' Ticks re-posted tasks, so the checkboxes keep their state after a
                        ' postback, whether or not the save ran.
                        If mhtSetComplete.Contains(ldTaskKey.ToString) Then
                            drvTemp.BeginEdit()
                            drvTemp("SetComplete") = 1
                            drvTemp.EndEdit()
                        End If
                    Next

                    dgrTemp.DataSource = dvList

                    dgrTemp.Theme = mlTheme

                    If miAllowCompleteTasks = 1 Then
                        ' The checkbox column is kept at 1% width when completing is allowed and
                        ' is dropped from the grid otherwise.
                        dgrTemp.GetDataItem("SetComplete").Width = "1%"
                    Else
                        dgrTemp.RemoveItem("SetComplete")
                    End If

                    'if do not allow hourntry remove hours field from task list
                    If miAllowHours = 0 Or s.Session("RequireUserTimeDetails", 0) = 1 Or s.ClientVendorLogin Then
                        ' Hours entry is turned off if any of three conditions holds: hours are
                        ' not allowed, the session requires time details, or the user has a client
                        ' or vendor login.
                        mbAllowHourentry = False
                        dgrTemp.RemoveItem("Hours")
                    End If

                    ' The grid is bound while the column removals above are still in effect; the
                    ' alias is disposed and cleared only afterwards.
                    dgrTemp.DataBind()
                    dgrTemp.Dispose()
                    dgrTemp = Nothing

                    pnlDashPart.Visible = True
                    trExpanded.Visible = True
                ' Minimize keeps the part's frame visible but hides the row holding the task list,
                ' and no query is run.
                Case Framework.DisplayStatus.Minimize

                    pnlDashPart.Visible = True
                    trExpanded.Visible = False
            End Select

        End Sub

        '*******************************************************************
        '*** ROUTINE TO SHOW EDIT SETTINGS SCREEN ****
        Protected Sub EditSettings_Click()
            '*** Set EditMode Global variable to True
            mbEditMode = True
        End Sub

        '*******************************************************************
        '*** FINAL ROUTINES - THESE ALL HAVE TO BE INCLUDED AS IS       ****
        '*** Make sure you alter the names of the routines referenced  ****
        Private Sub Page_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
            ' Errors collected in u by any step of this request, including SaveHours and
            ' SetComplete, are handed to the error box here, but only when that box exists.
            If u.ErrorCount > 0 And Not ctlErrorBox Is Nothing Then ctlErrorBox.AddError(u.ErrorGetHTML())
            us = Nothing
        End Sub

        '********************************************************************
        '********************************************************************

        Function DateRangeDD() As String
            Dim sRet As String
            ' These option values are the exact strings that SetLayout compares against, so
            ' changing any text here means changing the matching branch there; DDSetSelected marks
            ' the current msDateRange.
            sRet = "<option value='Due on or before Today'>Due on or before Today</option>" & _
                "<option value='Due on or before a week from Today'>Due on or before a week from Today</option>" & _
                "<option value='Due on or before 2 weeks from Today'>Due on or before 2 weeks from Today</option>" & _
                "<option value='Start on or before Today'>Start on or before Today</option>" & _
                "<option value='Start on or before a week from Today'>Start on or before a week from Today</option>" & _
                "<option value='Start on or before 2 weeks from Today'>Start on or before 2 weeks from Today</option>" & _
                "<option value='All'>All</option>"
            Return u.DDSetSelected(sRet, msDateRange)
        End Function

        Protected Function GetOptions() As String
            Dim sRet As String = ""

            ' For example, with predecessors filtering on, this gives "(Due on or before Today -
            ' With completed predecessors only)"; in edit mode the result is an empty string.
            If Not bIsEditMode Then
                sRet = "("
                sRet &= msDateRange
                If miCompletedPredecessors = 1 Then
                    sRet &= " - With completed predecessors only"
                End If
                sRet &= ")"
            End If

            Return sRet
        End Function

        Protected Function PriorityImage(ByVal Priority As Short) As String

            ' Priority 1 shows the high icon and 3 shows the low icon; any other value, including
            ' 2, shows nothing.
            Select Case Priority
                Case 1
                    Return "<img src='../images/" & mlTheme & "/high.gif' border=0>"
                Case 3
                    Return "<img src='../images/" & mlTheme & "/low.gif' border=0>"
            End Select

            Return ""

        End Function

        Protected Function FormatDueBy(ByVal row As DataRowView) As String
            'may still need to test if the date is put in external to the project
            Dim dt As Date
            ' If EventEnd holds a real date other than 1/1/1900, only its time is shown (for
            ' example, 3:30 PM); otherwise, including when EventEnd is empty, the DueBy text is
            ' shown as is.
            If u.OverrideNull(row("EventEnd")).Length > 0 Then
                dt = row("EventEnd")
                If dt <> CDate("1/1/1900") Then
                    Return dt.ToShortTimeString
                Else
                    Return u.OverrideNull(row("DueBy"))
                End If
            Else
                Return u.OverrideNull(row("DueBy"))
            End If

        End Function

        ''' <summary>
        ''' Completes every ticked task. It first reschedules each affected project, then, for each
        ''' task whose roll-up reached 100%, sends notifications and may move the project to the
        ''' status stored on the task.
        ''' </summary>
        Private Sub SetComplete()
            Dim oProjectKey As Object
            Dim lTaskKey As Long
            Dim lProjectKey As Long
            Dim colProjects As Collection
            Dim colParentTasks As Collection
            Dim cST As Collection
            Dim sm As ScheduleMgr
            Dim sRtn As String
            Dim aRtn() As String
            Dim lPercComp As Integer

            'first set tasks complete
            colProjects = New Collection
            'two collections used so that just the parent task can be send by reference
            colParentTasks = New Collection
            ' cST holds the fully completed task keys in order, and colParentTasks maps each task
            ' key string to its project key, for lookup in the notification loop.
            cST = New Collection

            sm = New Framework.ScheduleMgr
            Dim entry As DictionaryEntry
            For Each entry In mhtSetComplete
                lTaskKey = entry.Key
                ' The result has the form "projectKey|percComp"; for example, "512|100" gives
                ' project 512 with the roll-up at 100%.
                sRtn = SetTaskComplete(lTaskKey)
                aRtn = Split(sRtn, "|")
                lProjectKey = aRtn(0)
                lPercComp = aRtn(1)
                Try
                    colProjects.Add(lProjectKey)
                Catch
                    'ignore if added already
                End Try
                ' Only tasks whose rolled-up percentage is at least 100 are tracked for
                ' notifications and the status check; partly complete ones are only rescheduled.
                If lPercComp >= 100 Then
                    'cannot rely on parent always showing up in list, so track it here as well
                    cST.Add(lTaskKey, lTaskKey.ToString)
                    colParentTasks.Add(lProjectKey, lTaskKey.ToString)
                End If
            Next

            'then reschedule the project so all the start and end dates stay correct
            For Each oProjectKey In colProjects
                ' Each project is rescheduled before any notification is sent or task row re-read,
                ' so those later steps see the recalculated dates and percentages.
                sm.ScheduleProject(oProjectKey, Nothing)
            Next

            For Each oProjectKey In cST
                lTaskKey = oProjectKey
                lProjectKey = colParentTasks(lTaskKey.ToString)
                Dim dr As DataRow
                ' The assignment-ready email depends on the session's SendAssignmentEmail setting,
                ' while the service completion notice below is sent for every tracked task.
                If s.Session("SendAssignmentEmail", False) Then
                    '  Send Assignment Completion notification
                    Dim sched As New ScheduleMgr
                    f.SendAssignmentNotificationComplete(lProjectKey, lTaskKey, "Task ready to begin work on", "This task is ready to begin work on.", s.UserKey, u.OverrideBlank(s.UserEmail, ""), s.Culture, s.CompanyKey, sched, Nothing, False, 0, 0)
                End If

                f.SendAssignmentNotificationService(lProjectKey, lTaskKey, "Task completed", _
                                                 "This task has been completed.", s.UserKey, u.OverrideBlank(s.UserEmail, ""), s.Culture, s.CompanyKey, True) 'use service true

                ' The task row is re-read after rescheduling. Only if it still shows PercComp of
                ' 100 and has a TCProjectStatusKey greater than 0 is the project moved to that
                ' status through sptTaskSetComplete's sibling procedure sptProjectUpdateStatus.
                dr = d.ExecuteDataRow(CommandType.Text, "Select * from tTask (nolock) Where TaskKey = " & lTaskKey)
                If dr("PercComp") = 100 Then
                    If u.OverrideBlank(dr("TCProjectStatusKey"), 0, "") > 0 Then
                        d.RemoveParameters()
                        d.AddParameter("@ProjectKey", u.OverrideBlank(lProjectKey, 0, ""))
                        d.AddParameter("@ProjectStatusKey", u.OverrideBlank(dr("TCProjectStatusKey"), 0, ""))
                        d.ExecNonQuery("sptProjectUpdateStatus")
                    End If
                End If
            Next
        End Sub


        ''' <summary>
        ''' Runs sptTaskSetComplete for one task with today's date and the current service, and
        ''' reads back the project key and rolled-up percentage from the output parameters. When the
        ''' procedure leaves them null, the defaults 0 and 100 give "0|100".
        ''' </summary>
        Private Function SetTaskComplete(ByVal TaskKey As Long) As String

            d.RemoveParameters()
            d.AddParameter("@TaskKey", TaskKey)
            d.AddParameter("@UserKey", s.UserKey)
            d.AddParameter("@CompleteDate", Now.ToShortDateString)
            d.AddParameter("@ServiceKey", u.OverrideBlank(mlServiceKey, 0, ""))
            d.AddParameter("@ProjectKey", SqlDbType.Int, ParameterDirection.Output)
            'pass back rolled up percentage complete since changing task to be a sent back and have not checked if rolls to 100 before sending back
            d.AddParameter("@PercComp", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptTaskSetComplete")

            Dim sRtn As String
            Dim lProjectKey As Long
            Dim iPercComp As Integer
            sRtn = u.OverrideNull(d.Parameters("@ProjectKey").Value, 0)
            sRtn &= "|" & u.OverrideNull(d.Parameters("@PercComp").Value, 100)
            Return sRtn

        End Function


        ''' <summary>
        ''' Does nothing unless some hours were entered. It looks up the timesheet for today, then
        ''' inserts one time entry per non-blank, non-zero value in mhtHours, turning each negative
        ''' return code into a readable error.
        ''' </summary>
        Private Function SaveHours() As Boolean
            Dim lTaskKey As Long
            Dim lTimeSheetKey As Long

            Dim sHours As String
            Dim dHours As Double


            If mbHoursEntered Then
                'first get time sheet that hours will go directly in
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", s.CompanyKey)
                d.AddParameter("@UserKey", s.UserKey)
                ' The date is formatted as yyyyMMdd with the invariant culture, so the procedure
                ' receives the same text whatever the server's culture is.
                d.AddParameter("@Date", Now.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture))
                d.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
                d.ExecNonQuery("sptTimeSheetGetByDate")

                ' A negative return means a submitted or approved timesheet blocks today; nothing
                ' is inserted and the method stops early.
                If d.ReturnValue < 0 Then
                    u.ErrorAdd("A submitted or approved timesheet already exists for today's date and your time sheet options don't allow overlapping.")
                    Return False
                End If


                lTimeSheetKey = d.GetParameterValue("@TimeSheetKey")
                ' A key of 0 or less means no open timesheet, so nothing is inserted and an error
                ' is added.
                If lTimeSheetKey > 0 Then
                    If mhtHours.Count > 0 Then
                        Dim entry As DictionaryEntry
                        For Each entry In mhtHours
                            lTaskKey = entry.Key
                            sHours = entry.Value
                            ' Blank boxes and values that parse to 0 are skipped. Text reaching
                            ' CDbl has already passed ValidateNumber in InputValid, because an
                            ' invalid value stops the save before this point.
                            If sHours.Length > 0 Then
                                dHours = CDbl(sHours)
                                If dHours <> 0 Then
                                    d.RemoveParameters()
                                    d.AddParameter("@UserKey", s.UserKey)
                                    d.AddParameter("@TaskKey", lTaskKey)
                                    d.AddParameter("@TimeSheetKey", lTimeSheetKey)
                                    d.AddParameter("@WorkDate", Now.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture))
                                    d.AddParameter("@ActualHours", dHours)
                                    d.AddParameter("@ServiceKey", mlServiceKey)
                                    d.AddParameter("@RateLevel", mlRateLevel)
                                    d.ExecNonQuery("sptTimeInsertFromDashboard")

                                    ' -200 to -202 mean time details are required, -12 is a GL
                                    ' close date conflict, and -10 means today lies outside the
                                    ' timesheet. Any other negative code is reported as a rate
                                    ' problem, with the code appended to the message.
                                    If d.ReturnValue < 0 Then
                                        Select Case d.ReturnValue
                                            Case -200, -201, -202
                                                u.ErrorAdd("If you require time details, you can not add hours through this interface")
                                            Case -12
                                                u.ErrorAdd("Cannot save hours, the work date is before the gl close date")
                                            Case -10
                                                u.ErrorAdd("Cannot save hours, today's date is outside the range of the timesheet.")
                                            Case Else
                                                u.ErrorAdd("Cannot save hours, the system was not able to correctly identify a rate, please check the project and services setup (" & d.ReturnValue & ")")
                                        End Select
                                    End If
                                End If
                            End If
                        Next
                        ' Clearing the table makes FormatHours render empty boxes afterwards, even
                        ' for rows whose insert returned an error.
                        mhtHours.Clear()
                    End If
                Else
                    u.ErrorAdd("You do not have a current open timesheet. Please create one and then enter your hours")
                End If
            End If

            ' Errors raised inside the loop or for a missing timesheet still return True, so
            ' callers must check u.ErrorCount.
            Return True
        End Function

        ''' <summary>
        ''' Scans every posted field name: "Hours_42" records the text for task 42 in mhtHours, and
        ''' "Complete_42" records task 42 in mhtSetComplete. It then reads the service and checks
        ''' the service rule, and returns True only when no error has been raised so far in the
        ''' request.
        ''' </summary>
        Private Function InputValid() As Boolean
            Dim sKey As Object
            Dim sValue As String
            Dim lTaskKey As Long
            Dim sHours As String
            Dim dHours As Double
            Dim bOnce As Boolean = True


            For Each sKey In Request.Form
                sValue = sKey.ToString
                ' The length checks require at least one character after each prefix, so a bare
                ' "Hours_" or "Complete_" is ignored.
                If sValue.Length > 6 Then
                    If sValue.Substring(0, 6) = "Hours_" Then
                        'hours are set for each task
                        lTaskKey = sValue.Substring(6)
                        sHours = u.OverrideBlank(Request.Form(sValue))
                        mhtHours.Add(lTaskKey.ToString, sHours)
                        If sHours.Length > 0 Then
                            If Not u.ValidateNumber(sHours) Then
                                ' bOnce limits the message to a single occurrence, however many
                                ' boxes hold invalid numbers.
                                If bOnce Then
                                    u.ErrorAdd("One or more of the hours were invalid numbers.")
                                    bOnce = False
                                End If
                            End If
                        End If
                    End If
                End If
                If sValue.Length > 9 Then
                    If sValue.Substring(0, 9) = "Complete_" Then
                        lTaskKey = sValue.Substring(9)
                        mhtSetComplete.Add(lTaskKey.ToString, True)
                    End If
                End If
            Next

            mlServiceKey = u.OverrideBlank(Request.Form("ServiceKey"), 0)
            ' mbHoursEntered must be set before the service check just below and before SaveHours,
            ' which both depend on it.
            SetHoursEntered()

            If mbReqServiceOnTime AndAlso mbHoursEntered Then
                If mlServiceKey = 0 Then u.ErrorAdd("A Service is required when you enter hours.")
            End If

            ' This counts every error raised in the request, not only those added in this method.
            If u.ErrorCount = 0 Then Return True

            Return False
        End Function


        ''' <summary>
        ''' Sets mbHoursEntered to True as soon as any task has non-blank hours text, and never sets
        ''' it back to False; the field starts False on each new instance.
        ''' </summary>
        Private Sub SetHoursEntered()
            'see if any hours are entered
            Dim entry As DictionaryEntry
            For Each entry In mhtHours
                If u.OverrideBlank(entry.Value).Length > 0 Then
                    mbHoursEntered = True
                    Exit Sub
                End If
            Next
        End Sub

        Function GroupByDD() As String
            Dim sRet As String

            ' Each value is a column name used directly in TaskList.Sort and as the Group field,
            ' and "" means no grouping; the client label comes from s.LangS.
            sRet = "<option value=''>No Grouping</option>"
            sRet &= "<option value='CustomerID'>" & s.LangS("Client") & "</option>"
            sRet &= "<option value='ProjectNumber'>Project Number</option>"
            sRet &= "<option value='PlanStart'>Start</option>"
            sRet &= "<option value='DueBy'>Due Date</option>"

            Return u.DDSetSelected(sRet, msGroupBy)
        End Function

        Function SortByDD() As String
            Dim sRet As String

            ' The values are the column names that SetLayout places into the sort expression;
            ' choosing "" sends SetLayout to its group-only or TaskSort fallback.
            sRet = "<option value=''>No Sorting</option>"
            sRet &= "<option value='CustomerID'>" & s.LangS("Client") & "</option>"
            sRet &= "<option value='TaskStatus'>Status</option>"
            sRet &= "<option value='ProjectNumber'>Project Number</option>"
            sRet &= "<option value='Priority'>Priority</option>"
            sRet &= "<option value='TaskID'>Assignment</option>"
            sRet &= "<option value='PlanStart'>Start Date</option>"
            sRet &= "<option value='PlanComplete'>Due Date</option>"
            sRet &= "<option value='DueBy'>Due Time</option>"
            sRet &= "<option value='PercComp'>Percent Complete</option>"

            Return u.DDSetSelected(sRet, msSortBy)
        End Function

        Function AscDescDD() As String
            Dim sRet As String

            sRet = "<option value='ASC'>Ascending</option>"
            sRet &= "<option value='DESC'>Descending</option>"

            ' ASC and DESC are appended directly after the sort field in SetLayout.
            Return u.DDSetSelected(sRet, msAscDesc)
        End Function

        Protected Function ServiceDD() As String
            Dim dvService As DataView
            d.RemoveParameters()
            ' Users with the timeallservices right choose from the company's services; everyone
            ' else sees only their own. Both queries receive the current service key.
            If s.Right("timeallservices") Then
                d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
                d.AddParameter("@ServiceKey", mlServiceKey)
                dvService = d.ExecuteDataView("spGetServiceForCompany")
            Else
                d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
                d.AddParameter("@ServiceKey", mlServiceKey)
                dvService = d.ExecuteDataView("spGetServiceForUser")
            End If

            ' The text column depends on the rate level; for example, level 2 shows
            ' "Description2". The option matching mlServiceKey is marked as selected.
            Return u.DDSetSelected(u.DDBuildDropDown(dvService, "Description" & mlRateLevel, "ServiceKey", "", ""), mlServiceKey)
        End Function

        Private Sub GetRateLevel()
            Dim dr As DataRow
            dr = f.GetUserRow(s.UserKey)
            If Not IsNothing(dr) Then
                ' A missing user row leaves the default of 1.
                mlRateLevel = u.OverrideNull(dr("RateLevel"), 1)
            End If
            ' Anything outside 1 to 5 falls back to 1, for example 0 or 7, so ServiceDD always
            ' names an existing DescriptionN column in that range.
            If mlRateLevel < 1 Or mlRateLevel > 5 Then mlRateLevel = 1

        End Sub

        Private Sub GetTimeSettings()
            Dim dr As DataRow
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
            dr = d.ExecuteDataRow("sptTimeOptionGet")
            ' Only the service requirement flag is taken from the company's time options;
            ' InputValid reads it.
            mbReqServiceOnTime = u.DBBool(dr("ReqServiceOnTime"))
        End Sub

        ''' <summary>
        ''' Renders the hours text box for a task row. Its name is "Hours_" plus the task key, for
        ''' example "Hours_42", which is the prefix InputValid parses.
        ''' </summary>
        Protected Function FormatHours(ByVal row As DataRowView) As String
            Dim sReturn As String = ""
            Dim lTaskKey As Long
            lTaskKey = u.OverrideNull(row("TaskKey"), 0)
            'For control to work properly, must put hours back on control on post back
            If IsPostBack Then
                If Not IsNothing(mhtHours) Then
                    If mhtHours.ContainsKey(lTaskKey.ToString) Then
                        sReturn = mhtHours(lTaskKey.ToString)
                    End If
                End If

            End If

            ' Only rows tied to a budget task, meaning a BudgetTaskKey greater than 0, get a box;
            ' the value is attribute-encoded before being written into the HTML.
            If u.OverrideNull(row("BudgetTaskKey"), 0) > 0 Then
                Return "<input type=""text"" class=""textbox"" name=""Hours_" & lTaskKey & """ size=""5"" maxlength=""10"" value=""" & System.Web.HttpUtility.HtmlAttributeEncode(sReturn) & """>"

            Else
                Return ""
            End If

        End Function

        ''' <summary>
        ''' Builds the hover text for the project link. The client lines appear only when
        ''' CompanyName is not null, and within that block each phone, contact or email line is
        ''' added only when its column is not null, each value passed through u.JSSafe.
        ''' </summary>
        Protected Function ProjectDetails(ByVal row As DataRowView) As String
            Dim sReturn As String
            sReturn = "Click here to view the Project Dashboard"

            If Not IsDBNull(row("CompanyName")) Then
                sReturn &= "<br>Client: " & u.JSSafe(row("CompanyName"), False)

                If Not IsDBNull(row("Phone")) Then
                    sReturn &= "<br>Main Phone: " & u.JSSafe(row("Phone"), False)
                End If
                If Not IsDBNull(row("PrimaryContact")) Then
                    sReturn &= "<br>Main Contact: " & u.JSSafe(row("PrimaryContact"), False)
                End If
                If Not IsDBNull(row("Phone1")) Then
                    sReturn &= "<br>Contact Phone: " & u.JSSafe(row("Phone1"), False)
                End If
                If Not IsDBNull(row("Email")) Then
                    sReturn &= "<br>Email: " & u.JSSafe(row("Email"), False)
                End If

            End If
            Return sReturn
        End Function

    End Class

End Namespace
