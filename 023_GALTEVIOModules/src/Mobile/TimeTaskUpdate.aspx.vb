' Mobile page where the signed-in user updates progress on one task assignment (actual start,
' actual completion, percent complete, status comments) and can log hours against one of their
' timesheets in the same post. Page_Load drives everything: with a TaskKey it loads the task, the
' timesheet list and custom fields, then the timesheet header, services and company time options
' once a timesheet is selected. On postback ReadForm overwrites the loaded values with posted
' ones, and the command button picks the action. Save runs validation, the assignment update,
' custom fields, rescheduling, notification mail, an optional project status change and the time
' insert, then closes the window if no errors were added. The Protected fields hold one request's
' state and are read afterwards by the dropdown and formatting functions the markup calls.
Imports GALTEVIO.Framework.Functions
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Controls
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports GALTEVIO.Enums

Namespace Mobile
Partial Class timetaskupdate
    Inherits ReportPage

    ''' <summary>
    ''' Time-entry values for the row that InsertTime writes. They are filled by ReadForm on
    ''' postback and by GetTimeSheetData for the rate level.
    ''' </summary>
    Protected msTimeKey As String
    Protected mlTimeSheetKey As Long
    Protected mlUserKey As Long
    Protected mlProjectKey As Long
    Protected msProjectNumber As String
    Protected msProjectName As String
    Protected mlTaskKey As Long
    Protected msTaskID As String
    Protected msTaskName As String
    Protected mlServiceKey As Long
    Protected mlRateLevel As Long
    Protected mdteWorkDate As String
    Protected mdteStartTime As String
    Protected mdteEndTime As String
    Protected mdActualHours As Double
    Protected mdPauseHours As Double
    Protected msComments As String
    Protected mdtePlanStart As String
    Protected miLinkSource As Short

    Protected PageList As Global.GALTEVIO.Framework.Controls.DataGrid
    Protected TaskList As Global.GALTEVIO.Framework.Controls.DataGrid
    Protected IncompleteTAList As Global.GALTEVIO.Framework.Controls.DataGrid
    ''' <summary>
    ''' Company time options set by GetTimeSettings, which runs only when a timesheet is selected.
    ''' ValidateForm reads mbReqServiceOnTime under the same condition.
    ''' </summary>
    Protected mbReqProjectOnTime As Boolean
    Protected mbShowServicesOnGrid As Boolean
    Protected mbReqServiceOnTime As Boolean
    ''' <summary>
    ''' Timesheet period bounds. DayDD walks from the start date to the end date to build the
    ''' work-date list.
    ''' </summary>
    Protected mdteStartDate As Date
    Protected mdteEndDate As Date
    Protected miStatus As Integer
    Protected msApprovalComments As String
    Protected mdteDateCreated As String
    Protected mdteDateSubmitted As String
    Protected mdteDateApproved As String
    Protected msApproverEmail As String
    Protected mlApproverKey As Long
    Protected msUserName As String
    Protected msUserEmail As String
    ''' <summary>
    ''' Set when the timesheet row has Billed or WipPost equal to 1.
    ''' </summary>
    Protected mbLocked As Boolean
    Protected miBilled As Short
    Protected miWip As Short
    ''' <summary>
    ''' Rate level used when the form posts no RateLevel value.
    ''' </summary>
    Protected miUserRateLevel As Long = 1
    Protected msStatusComments As String
    ''' <summary>
    ''' Indexes 1 to 5 hold one service dropdown per rate level, built from columns Description1 to
    ''' Description5. Index 0 is never filled.
    ''' </summary>
    Protected msServiceDD(5) As String
    Protected mbEditRateLevel As Boolean
    Protected mbAllowEdit As Boolean
    Protected mbShowGrids As Boolean
    Protected mbShowIncompleteTAGrid As Boolean
    ''' <summary>
    ''' Sort key for the assignment grid. On first load it is restored from the session value
    ''' TimeTaskUpdateTaskSort.
    ''' </summary>
    Protected msSort As String = "PlanComplete"
    Protected mlAssignmentPercent As Long
    Protected msTitle As String
    Protected msWorkDescription As String
    ''' <summary>
    ''' Assignment progress values. GetData fills them, ReadForm replaces them, and ValidateForm may
    ''' adjust them before UpdateAssignment stores them.
    ''' </summary>
    Protected mdteActStart As String
    Protected mdteActComplete As String
    Protected mlPercComp As Long
    Protected msDueBy As String
    ''' <summary>
    ''' Hours assigned to the user on this task. GetList subtracts the logged subtotal from it to
    ''' get mdRemaining.
    ''' </summary>
    Protected mdHours As Double
    Protected mlBudgetTaskKey As Long
    Protected mdteActualStartDate As String
    Protected mdteActualCompleteDate As String
    Protected mlPercComplete As Long
    Protected mlProjectStatusKey As Long
    Protected msTimeSheetDD As String
    Protected mdRemaining As Double
    ''' <summary>
    ''' Key of the custom field set for the task. It round-trips through a hidden field so LoadCF
    ''' and UpdateCF work on the same set across postbacks.
    ''' </summary>
    Protected mlCustomFieldKey As Long
    Protected moCF As GALTEVIO.Framework.Controls.CustomFields = New GALTEVIO.Framework.Controls.CustomFields
    Protected msCustomFields As String
    Protected mbAllowTime As Boolean
    Protected mbHasAttachments As Boolean = False
    Protected miUseMilitaryTime As Short
    Protected mlCalIndex As Integer = 0
    ''' <summary>
    ''' Set to 1 when the completed-predecessors filter is checked. SetListEndDateAndOptions turns
    ''' it into miProjectStatusKey: -4 when 1, otherwise -1.
    ''' </summary>
    Protected miCompletedPredecessors As Integer
    ''' <summary>
    ''' Text of the chosen date filter. It must match one of the option values in DateOptionDD to
    ''' select a specific cutoff.
    ''' </summary>
    Protected msDateRange As String
    Protected msListEndDate As String
    Protected miListDateOption As Integer
    Protected miProjectStatusKey As Integer

    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        UsingCalendar = True

        InitPage()

        moCF.Session = s

        miUseMilitaryTime = s.Session("UseMilitaryTime", 0)

        ' The task key comes from the query string. Everything task-related below runs only when
        ' the key is positive.
        mlTaskKey = u.OverrideBlank(QS("TaskKey"), 0)
        ' Listing link that points back to this page for the same task.
        msListingPage = u.BuildLink("timetaskupdate.aspx", "TaskKey=" & CStr(mlTaskKey))
        msDateRange = u.OverrideBlank(QS("DateOption"), "All")

        mlUserKey = s.UserKey

        ' The first load restores the sort, the predecessor filter and the date range saved to the
        ' session by GetList. The old sort value "title" is mapped to "TaskID".
        ' SetListEndDateAndOptions must run after both filter values are set, because it derives
        ' the list cutoff from them.
        If Not IsPostBack Then
            msSort = s.Session("TimeTaskUpdateTaskSort", "PlanComplete")
            If msSort.ToLower = "title" Then msSort = "TaskID"

            miCompletedPredecessors = s.Session("TimeTaskUpdateCompletedPred", 0)
            msDateRange = s.Session("TimeTaskUpdateDateOption", "All")
            SetListEndDateAndOptions()

            ' The default service is set only on first load. On postback, ReadForm takes the
            ' service from the form instead.
            mlServiceKey = f.DefaultServiceKey(mlUserKey)
        End If

        ' GetData must run before LoadCF, because it supplies mlCustomFieldKey. LoadTimeSheets
        ' must run before the timesheet block, because it sets mlTimeSheetKey. On first load it
        ' selects the first listed timesheet, so this block runs whenever the user has any
        ' timesheet.
        If mlTaskKey > 0 Then
            SetFocus("ActStart")

            GetData()
            LoadTimeSheets()
            LoadCF()

            If mlTimeSheetKey > 0 Then
                LoadServices()
                GetTimeSheetData()
                GetTimeSettings()
            End If
        End If
        ' ReadForm runs after the loads above, so posted values win over stored ones. LoadCF runs
        ' again because ReadForm may have replaced mlCustomFieldKey with the hidden field's value.
        If IsPostBack Then
            ReadForm()
            LoadCF()
            Select Case msCommandButton

                Case "Save"
                    ' Any error added by validation or by the assignment update stops the rest of
                    ' Save. The page then re-renders with the posted values and the error list.
                    If ValidateForm() Then
                        UpdateAssignment()

                        If u.ErrorCount = 0 Then
                            UpdateCF()

                            ' The project is rescheduled after the actual dates and percent
                            ' complete have been stored, so the schedule reflects this update.
                            f.RescheduleProject(mlProjectKey, s, False)
                            SendNotification()

                            If s.Session("SendAssignmentEmail", False) Then
                                ' At 100 percent, the next-task notification is sent. The task row
                                ' is then re-read so that the stored task percentage, not the
                                ' posted one, decides whether the project moves to the task's
                                ' TCProjectStatusKey.
                                If mlPercComp = 100 Then
                                    Dim oS As New ScheduleMgr
                                    f.SendAssignmentNotificationComplete(mlProjectKey, mlTaskKey, "Task ready to begin work on", "This task is ready to begin work on.", s.UserKey, u.OverrideBlank(s.UserEmail), s.Culture, s.CompanyKey, oS)

                                    Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "Select * from tTask (nolock) Where TaskKey = " & mlTaskKey)

                                    If dr("PercComp") = 100 Then
                                        ' A TCProjectStatusKey of 0 or blank leaves the project
                                        ' status unchanged.
                                        If u.OverrideBlank(dr("TCProjectStatusKey"), 0) > 0 Then
                                            d.RemoveParameters()
                                            d.AddParameter("@ProjectKey", u.OverrideBlank(mlProjectKey, 0))
                                            d.AddParameter("@ProjectStatusKey", u.OverrideBlank(dr("TCProjectStatusKey"), 0))
                                            d.ExecNonQuery("sptProjectUpdateStatus")
                                        End If
                                    End If
                                End If
                            End If

                            ' Time is written only when a timesheet is selected and the hours are
                            ' positive. A save with zero hours updates only the assignment.
                            ' InsertTime runs after the assignment update, so its errors keep the
                            ' window open but do not undo that update.
                            If mlTimeSheetKey > 0 And mdActualHours > 0 Then
                                InsertTime()
                            End If

                            If u.ErrorCount = 0 Then
                                ' Exit Sub skips building the form and hidden fields, because the
                                ' close script ends the page.
                                mlTaskKey = 0

                                Response.Write(f.CloseScript())
                                Exit Sub
                            End If
                        End If
                    End If

                Case "Cancel"
                    Response.Write(f.CloseScript())
                    Exit Sub

                ' These commands only move focus. The page has already been reloaded above with
                ' the posted timesheet, rate level or date filter.
                Case "ChangeTimeSheet"
                    SetFocus("TimeSheetKey")

                Case "NewTimeSheet"
                    SetFocus("TimeSheetKey")

                Case "ChangeLevel"
                    SetFocus("RateLevel")

                Case "ChangeDate"
                    SetFocus("ListDate")

                ' The report receives the same filters as the assignment list: the user, the
                ' cutoff date, the date option, the status key and the predecessor flag.
                Case "Print"
                    AddParam("UserKey", CStr(s.UserKey))
                    AddParam("EndDate", msListEndDate)
                    AddParam("DateOption", CStr(miListDateOption))
                    AddParam("DateConditions", "Date Range: " & msDateRange)
                    AddParam("ProjectStatusKey", CStr(miProjectStatusKey))
                    AddParam("PredecessorsComplete", CStr(miCompletedPredecessors))
                    RunReport("rptTasks_MyTasks")

                Case "AddAttachment"

                Case "DeleteAttachment"
                    DeleteAttachment()
            End Select
        End If

        ' Custom fields are rendered after any update, so values and errors from this post are
        ' shown.
        msCustomFields = moCF.RenderForInput()

        ctlFormButtons.AddStandardButtons(True)
        AddSecondButton()

        ' Hidden fields carry the task, plan start, custom field set and budget task into the next
        ' post. NewTimeSheetKey and AttachmentKey are emptied so a one-time value set by script is
        ' not applied again.
        AddField("TaskKey", CStr(mlTaskKey))
        AddField("PlanStart", mdtePlanStart)
        AddField("CustomFieldKey", CStr(mlCustomFieldKey))
        AddField("NewTimeSheetKey", "")
        AddField("AttachmentKey", "")
        AddField("BudgetTaskKey", CStr(mlBudgetTaskKey))
    End Sub

    ''' <summary>
    ''' Loads the task for the current user through sptTaskGetUser. It fills the display fields and
    ''' progress fields only when a row was found. If no row is found, they keep their defaults.
    ''' </summary>
    Private Sub GetData()
        d.RemoveParameters()
        d.AddParameter("@TaskKey", SqlDbType.Int, 16, mlTaskKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
        row = d.ExecuteDataRow("sptTaskGetUser")
        If d.Populated Then
            mlTaskKey = u.OverrideNull(row("TaskKey"), 0)
            mlProjectKey = u.OverrideNull(row("ProjectKey"), 0)
            msTitle = u.OverrideNull(row("TaskName"))
            ' Converted with ToHTML because the description is shown as page markup.
            msWorkDescription = u.ToHTML(u.OverrideNull(row("Description"), ""))
            msStatusComments = u.OverrideNull(row("Comments"), "")
            msDueBy = u.OverrideNull(row("DueBy"))
            ' Number and name are joined with " - ", so a task with neither field still shows the
            ' separator.
            msProjectName = u.OverrideNull(row("ProjectNumber")) & " - " & u.OverrideNull(row("ProjectName"))
            msTaskName = u.OverrideNull(row("BudgetTaskID")) & " - " & u.OverrideNull(row("BudgetTaskName"))
            mlBudgetTaskKey = u.OverrideNull(row("BudgetTaskKey"), 0)
            'Do we need to use separate assignment percent complete and actual dates?
            If u.OverrideNull(row("PercCompSeparate"), 0) = 1 Then
                ' When PercCompSeparate is 1, the user's own assignment dates and percent are
                ' edited instead of the shared task values.
                mdteActStart = u.OverrideNull(row("UserActStart"), "")
                mdteActComplete = u.OverrideNull(row("UserActComplete"), "")
                mlPercComp = u.OverrideNull(row("UserPercComp"), 0)
            Else
                mdteActStart = u.OverrideNull(row("ActStart"), "")
                mdteActComplete = u.OverrideNull(row("ActComplete"), "")
                mlPercComp = u.OverrideNull(row("PercComp"), 0)
            End If
            mdHours = u.OverrideNull(row("UserHours"), 0, 2)
            mdtePlanStart = u.OverrideNull(row("PlanStart"), "")
            mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
            ' Time entry is allowed only when BudgetTrackBudget and TimeActive are both 1. If
            ' either is 0 or missing, mbAllowTime is False.
            If u.OverrideNull(row("BudgetTrackBudget"), 0) = 1 And u.OverrideNull(row("TimeActive"), 0) = 1 Then
                mbAllowTime = True
            Else
                mbAllowTime = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies posted values over the fields loaded earlier in Page_Load. It finishes by recomputing
    ''' the list cutoff, because the date option and the predecessor checkbox also come from the
    ''' form.
    ''' </summary>
    Private Sub ReadForm()

        GetButton("Save")

        ' This posted timesheet key replaces the one LoadTimeSheets chose earlier in the same
        ' request.
        mlTimeSheetKey = u.OverrideBlank(Request.Form("TimeSheetKey"), 0)
        mlServiceKey = u.OverrideBlank(Request.Form("ServiceKey"), 0)
        mlRateLevel = u.OverrideBlank(Request.Form("RateLevel"), miUserRateLevel)
        mdteWorkDate = u.OverrideBlank(Request.Form("WorkDate"), "")
        mdteStartTime = u.OverrideBlank(Request.Form("StartTime"), "")
        mdteEndTime = u.OverrideBlank(Request.Form("EndTime"), "")
        mdActualHours = u.OverrideBlank(Request.Form("ActualHours"), 0, "The actual hours is not a valid number format", 3)
        mdPauseHours = u.OverrideBlank(Request.Form("PauseHours"), 0, "The paused hours is not a valid number format", 3)
        msComments = u.OverrideBlank(Request.Form("Comments"), "")
        msStatusComments = u.OverrideBlank(Request.Form("StatusComments"), "")
        ' Dates are converted with ToSystemDate before ValidateForm checks them and
        ' UpdateAssignment stores them.
        mdteActStart = u.ToSystemDate(Request.Form("ActStart"))
        mdteActComplete = u.ToSystemDate(Request.Form("ActComplete"))
        mlPercComp = u.OverrideBlank(Request.Form("PercComp"), 0, "The percentage complete is not a valid number")
        mdtePlanStart = u.OverrideBlank(Request.Form("PlanStart"), "")
        mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0)
        mlBudgetTaskKey = u.OverrideBlank(Request.Form("BudgetTaskKey"), 0)
        miCompletedPredecessors = u.CheckBoxDBVal(Request.Form("CompletedPredecessors"))
        msDateRange = u.OverrideBlank(Request.Form("DateOption"), "All")
        SetListEndDateAndOptions()
    End Sub

    ''' <summary>
    ''' Returns True only when no errors were added. The time-entry rules apply only when a
    ''' timesheet is selected. The progress rules always apply, and they may change mlPercComp and
    ''' the actual dates.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        If mlTimeSheetKey > 0 Then
            ' A start time and an end time must be given together. Each one is checked by joining
            ' it to the work date and testing the result with IsDate.
            If mdteStartTime.Length > 0 Then
                If mdteEndTime.Length = 0 Then u.ErrorAdd("An end time is required when a start time is specified")
                If Not IsDate(mdteWorkDate & " " & mdteStartTime) Then u.ErrorAdd("The start time is not a valid time format")
            End If

            If mdteEndTime.Length > 0 Then
                If mdteStartTime.Length = 0 Then u.ErrorAdd("A start time is required when an end time is specified")
                If Not IsDate(mdteWorkDate & " " & mdteEndTime) Then u.ErrorAdd("The end time is not a valid time format")
            End If

            ' With RequireUserTimeDetails set to 1 and positive hours, this check fails only when
            ' both times are empty, since one missing time is already caught above. Comments are
            ' also required.
            If s.Session("RequireUserTimeDetails", 0) = 1 And mdActualHours > 0 Then
                If mdteStartTime.Length = 0 And mdteEndTime.Length = 0 Then u.ErrorAdd("Start and end times are required on each time entry")
                If msComments.Length = 0 Then u.ErrorAdd("Comments are required on each time entry")
            End If

            If mdActualHours < 0 Then AppendError("The hours worked must be greater than 0")

            If mdActualHours > 0 Then
                If mbReqServiceOnTime And mlServiceKey = 0 Then u.ErrorAdd("A Service is required on each time entry")
            End If
        End If

        ' Percent complete is clamped first. For example, 120 becomes 100 and -5 becomes 0. The
        ' date defaults below use the clamped value.
        If mlPercComp < 0 Then mlPercComp = 0
        If mlPercComp > 100 Then mlPercComp = 100
        If Len(mdteActStart) > 0 Then
            u.ValidateDate(mdteActStart, "The actual start date is not a valid date")
        Else
            ' Any progress without a start date stamps today's date as the actual start.
            If mlPercComp > 0 Then mdteActStart = Now.ToShortDateString
        End If

        If Len(mdteActComplete) > 0 Then
            u.ValidateDate(mdteActComplete, "The actual completion date is not a valid date")
            ' A completion date forces 100 percent. For example, a post of 40 percent with a
            ' completion date is saved as 100. A post of 100 percent without a completion date
            ' gets today's date as the completion.
            mlPercComp = 100
        Else
            If mlPercComp = 100 Then mdteActComplete = Now.ToShortDateString
        End If

        ' The order check runs only when both dates parse, so an invalid date produces one message
        ' rather than two.
        If Len(mdteActStart) > 0 And Len(mdteActComplete) > 0 Then
            If u.ValidateDate(mdteActStart) And u.ValidateDate(mdteActComplete) Then
                If CDate(mdteActStart) > CDate(mdteActComplete) Then u.ErrorAdd("The start date must be before the completion date")
            End If
        End If

        If u.ErrorCount > 0 Then
            ' Custom field input is still processed on failure, so its errors join the list before
            ' False is returned.
            UpdateCF()

            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Runs only after a successful time insert. It empties the time-entry inputs and restores the
    ''' user's default service so the form is ready for another entry.
    ''' </summary>
    Private Sub ClearForm()
        mdHours = 0
        mdPauseHours = 0
        mdteStartTime = ""
        mdteEndTime = ""
        msComments = ""
        mlBudgetTaskKey = 0
        mlServiceKey = f.DefaultServiceKey(mlUserKey)
    End Sub

    ''' <summary>
    ''' Stores the validated actual dates, percent complete and status comments through
    ''' sptTaskUpdateActual, for this task and the current user.
    ''' </summary>
    Private Sub UpdateAssignment()
        'Store Actuals on Assignment and Task Records
        d.RemoveParameters()
        d.AddParameter("@TaskKey", SqlDbType.Int, 16, mlTaskKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
        d.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, u.DBValue(mdteActStart))
        d.AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, u.DBValue(mdteActComplete))
        d.AddParameter("@PercComp", SqlDbType.Int, 16, u.DBValue(mlPercComp))
        d.AddParameter("@Comments", SqlDbType.VarChar, 1000, u.DBValue(msStatusComments))
        d.ExecNonQuery("sptTaskUpdateActual")

    End Sub

    ''' <summary>
    ''' Writes one time row through sptTimeInsert. On success it rolls up project totals and clears
    ''' the entry form. On failure it maps the negative return value to a message.
    ''' </summary>
    Private Sub InsertTime()

        d.RemoveParameters()
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, 16, u.DBValue(mlTimeSheetKey))
        d.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
        d.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(mlProjectKey, 0))
        d.AddParameter("@TaskKey", SqlDbType.Int, u.DBValue(mlBudgetTaskKey, 0))
        d.AddParameter("@ServiceKey", SqlDbType.Int, u.DBValue(mlServiceKey, 0))
        d.AddParameter("@WorkDate", SqlDbType.SmallDateTime, u.DBValue(mdteWorkDate))

        ' Start and end times are sent as the work date plus the time of day. A blank time is sent
        ' as DBNull.
        If mdteStartTime.Length > 0 Then d.AddParameter("@StartTime", SqlDbType.SmallDateTime, mdteWorkDate & " " & mdteStartTime) Else d.AddParameter("@StartTime", SqlDbType.SmallDateTime, DBNull.Value)
        If mdteEndTime.Length > 0 Then d.AddParameter("@EndTime", SqlDbType.SmallDateTime, mdteWorkDate & " " & mdteEndTime) Else d.AddParameter("@EndTime", SqlDbType.SmallDateTime, DBNull.Value)

        d.AddParameterDec("@ActualHours", u.DBValue(mdActualHours))
        d.AddParameterDec("@PauseHours", u.DBValue(mdPauseHours))
        d.AddParameter("@Comments", SqlDbType.VarChar, 2000, u.DBValue(msComments))
        d.AddParameter("@RateLevel", SqlDbType.Int, u.DBValue(mlRateLevel))
        d.AddParameter("@DetailTaskKey", SqlDbType.Int, mlTaskKey)
        d.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, ParameterDirection.Output)
        d.ExecNonQuery("sptTimeInsert")

        ' Values from -1 to -12 and -100 each have their own message. Values below -100 are
        ' matched in a nested Select. A value below -100 that is not listed there adds no error,
        ' so the page then treats the save as successful.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case Is < -100
                    Select Case d.ReturnValue
                        Case -101 : AppendError("Rate should come from task, but system does not use tasks.")
                        Case -200 : AppendError("Your company preferences require a start time")
                        Case -201 : AppendError("Your company preferences require a end time")
                        Case -202 : AppendError("Your company preferences require comments")
                    End Select
                Case -100 : AppendError("No rate could be found for the Service or a Service was not selected, and no rate was found for the User.")
                Case -1 : AppendError("The Project is set to get the rate from the Client, however no rate was found for the Client.")
                Case -2 : AppendError("The Project is set to get the rate from the Project, however no rate was found for the Project.")
                Case -3 : AppendError("The Project is set to get the rate from the Project/User, however no rate was found for the Project/User.")
                Case -4 : AppendError("The Project is set to get the rate from the Service, however no rate was found for the Service, or a Service was not selected.")
                Case -5 : AppendError("There is no rate sheet specified for the project")
                Case -6 : AppendError("There is no task specified for the project")
                Case -7 : AppendError("The Project is set to get the rate from the Service on Task, however no rate was found for the Service, or a Service was not selected.")
                Case -8 : AppendError("The Project is set to get the rate from the Rate Sheet - Get Service on Task, however no rate was found for the Service, or a Service was not selected.")
                Case -9 : AppendError("The Project is set to a status that is not currently allowing time entries")
                Case -10 : AppendError("Cannot save hours, the work date is outside the range of the timesheet")
                Case -11 : AppendError("Hours cannot be saved. Cannot determine where to get the rate from.  Check the 'Get Rate From' field on the Accounting tab in Project Setup and make sure the correct value is selected.")
                Case -12 : AppendError("Cannot save hours, the work date is before the gl close date")
            End Select
        Else
            ' The rollup and ClearForm run only when the return value is zero or positive.
            f.ProjectRollup(0, mlProjectKey, ProjectRollupTranType.SaveTime)
            ClearForm()
        End If
    End Sub

    ''' <summary>
    ''' Reads the company's time options through sptTimeOptionGet. The row is used without a
    ''' Populated check.
    ''' </summary>
    Private Sub GetTimeSettings()
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
        row = d.ExecuteDataRow("sptTimeOptionGet")
        mbReqProjectOnTime = u.DBBool(row("ReqProjectOnTime"))
        mbShowServicesOnGrid = u.DBBool(row("ShowServicesOnGrid"))
        mbReqServiceOnTime = u.DBBool(row("ReqServiceOnTime"))
    End Sub

    ''' <summary>
    ''' Loads the selected timesheet's header. Its rate level, defaulting to 1, becomes the starting
    ''' rate level, and ReadForm may replace it on postback.
    ''' </summary>
    Private Sub GetTimeSheetData()
        d.RemoveParameters()
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, 16, mlTimeSheetKey)
        row = d.ExecuteDataRow("sptTimeSheetGet")
        If d.Populated Then
            mdteStartDate = u.OverrideNull(row("StartDate"), "")
            mdteEndDate = u.OverrideNull(row("EndDate"), "")
            miStatus = u.OverrideNull(row("Status"), 0)
            msApprovalComments = u.OverrideNull(row("ApprovalComments"), "")
            mdteDateCreated = u.OverrideNull(row("DateCreated"), "")
            mdteDateSubmitted = u.OverrideNull(row("DateSubmitted"), "")
            mdteDateApproved = u.OverrideNull(row("DateApproved"), "")
            msApproverEmail = u.OverrideNull(row("ApproverEmail"))
            msUserName = u.OverrideNull(row("UserName"))
            msUserEmail = u.OverrideNull(row("UserEmail"))
            mlApproverKey = u.OverrideNull(row("ApproverKey"), 0)
            ' Whether the user may change the rate level depends on a user right, not on the
            ' timesheet row.
            mbEditRateLevel = f.GetUserRight(mlUserKey, "time_editratelevel")
            mlRateLevel = u.OverrideNull(row("RateLevel"), 1)
            miBilled = u.OverrideNull(row("Billed"), 0)
            miWip = u.OverrideNull(row("WipPost"), 0)
            If miBilled = 1 Or miWip = 1 Then mbLocked = True Else mbLocked = False
        End If
    End Sub

    '************** Get List Grid Methods Below *****************
    Private Sub GetList()
        'Required for older cookie change from Title to TaskID
        If msSort.ToLower = "title" Then msSort = "TaskID"

        ' On postback the sort comes from the form. The date option, sort and predecessor flag are
        ' saved to the session, so the next first load in Page_Load restores them.
        If IsPostBack Then
            msSort = u.OverrideBlank(Request.Form("TaskSort"))

            s.SetValue("TimeTaskUpdateDateOption", msDateRange)
            s.SetValue("TimeTaskUpdateTaskSort", msSort)
            s.SetValue("TimeTaskUpdateCompletedPred", miCompletedPredecessors)
            s.Save()
        End If

        RegisterClientScriptBlock("TaskSort", f.SortScript("SetTaskSort", "TaskSort"))
        AddField("TaskSort", msSort)

        'User Assignments
        d.RemoveParameters()
        d.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
        d.AddParameter("@TaskKey", SqlDbType.Int, mlTaskKey)

        ' The first grid lists this user's time on this task. mbShowGrids follows whether that
        ' query returned rows.
        PageList.DataSource = d.ExecuteDataView("sptTimeGetUserTimeTaskList")
        PageList.s = s
        PageList.Theme = mlTheme
        mbShowGrids = d.Populated
        PageList.DataBind()

        Dim srow As DataItem = PageList.GetDataItem("Hours")

        ' Remaining hours are the assigned hours minus the subtotal of the Hours column. For
        ' example, 10 assigned hours with 6.5 logged leaves 3.5.
        mdRemaining = mdHours - srow.SubTotal

        'Incomplete Task Assignments
        d.RemoveParameters()
        d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
        d.AddParameter("@ProjectStatusKey", SqlDbType.Int, miProjectStatusKey)
        d.AddParameter("@EndDate", SqlDbType.SmallDateTime, msListEndDate)
        d.AddParameter("@DateOption", miListDateOption)
        ' The second grid lists the user's assignments, filtered by status key, cutoff date and
        ' date option, sorted by msSort, with the current task marked as selected.
        With TaskList
            .DataSource = d.ExecuteDataView("spvTaskAssignmentGetList")

            .Sort = msSort
            .Theme = mlTheme
            .SelectedField = "TaskKey"
            .SelectedValue = CStr(mlTaskKey)

            .Sort = msSort
            .Theme = mlTheme
            .DataBind()
        End With
    End Sub

    ''' <summary>
    ''' Maps the date filter text to a cutoff date and an option code. "Due" ranges use option 1 and
    ''' "Start" ranges use option 2. For example, "Start on or before a week from Today" gives today
    ''' plus 7 days with option 2. Any other text, including "All", sets the cutoff ten years ahead
    ''' with option 1.
    ''' </summary>
    Private Sub SetListEndDateAndOptions()
        If msDateRange = "Due on or before Today" Then
            msListEndDate = Now.ToShortDateString
            miListDateOption = 1
        ElseIf msDateRange = "Due on or before a week from Today" Then
            msListEndDate = Now.AddDays(7).ToShortDateString
            miListDateOption = 1
        ElseIf msDateRange = "Due on or before 2 weeks from Today" Then
            msListEndDate = Now.AddDays(14).ToShortDateString
            miListDateOption = 1
        ElseIf msDateRange = "Start on or before Today" Then
            msListEndDate = Now.ToShortDateString
            miListDateOption = 2
        ElseIf msDateRange = "Start on or before a week from Today" Then
            msListEndDate = Now.AddDays(7).ToShortDateString
            miListDateOption = 2
        ElseIf msDateRange = "Start on or before 2 weeks from Today" Then
            msListEndDate = Now.AddDays(14).ToShortDateString
            miListDateOption = 2
        Else
            msListEndDate = Now.AddYears(10)
            miListDateOption = 1
        End If

        ' The predecessor checkbox is sent to the list procedure as a status key rather than as
        ' its own parameter.
        If miCompletedPredecessors = 1 Then
            miProjectStatusKey = -4
        Else
            miProjectStatusKey = -1
        End If
    End Sub

    Private Sub LoadServices()
        ' Read service information
        Dim rows As DataView

        d.RemoveParameters()
        If s.Right("timeallservices") Then
            d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
            d.AddParameter("@ServiceKey", mlServiceKey)
            rows = d.ExecuteDataView("spGetServiceForCompany")
        Else
            d.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
            d.AddParameter("@ServiceKey", mlServiceKey)
            rows = d.ExecuteDataView("spGetServiceForUser")
        End If

        If d.Populated Then
            ' Each rate level gets its own dropdown labelled from a different description column.
            ' All five share ServiceKey as the option value.
            msServiceDD(1) = u.DDBuildDropDown(rows, "Description1", "ServiceKey")
            msServiceDD(2) = u.DDBuildDropDown(rows, "Description2", "ServiceKey")
            msServiceDD(3) = u.DDBuildDropDown(rows, "Description3", "ServiceKey")
            msServiceDD(4) = u.DDBuildDropDown(rows, "Description4", "ServiceKey")
            msServiceDD(5) = u.DDBuildDropDown(rows, "Description5", "ServiceKey")
        End If
    End Sub

    ''' <summary>
    ''' Builds the timesheet dropdown with an empty first option and one option per timesheet,
    ''' labelled start to end in local date format. It also decides which timesheet key is current
    ''' for the rest of the load.
    ''' </summary>
    Private Sub LoadTimeSheets()
        Dim sb As New System.Text.StringBuilder
        Dim row As DataRowView
        Dim lRowCnt As Long = 0
        Dim sStart As String
        Dim sEnd As String

        d.RemoveParameters()
        d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
        Dim rows As DataView

        rows = d.ExecuteDataView("sptTimeSheetGetList")

        sb.Append("<option value=''></option>")
        ' On postback a newly created timesheet, passed in NewTimeSheetKey, takes priority over
        ' the one chosen in the dropdown.
        If IsPostBack Then
            'If we are adding a new timesheet make it the one selected
            If u.OverrideBlank(Request.Form("NewTimeSheetKey"), 0) > 0 Then mlTimeSheetKey = u.OverrideBlank(Request.Form("NewTimeSheetKey"), 0) Else mlTimeSheetKey = u.OverrideBlank(Request.Form("TimeSheetKey"), 0)
            For Each row In rows
                sStart = u.OverrideNull(row("StartDate"), "")
                sStart = u.ToLocalDate(sStart)
                sEnd = u.OverrideNull(row("EndDate"), "")
                sEnd = u.ToLocalDate(sEnd)
                sb.Append("<option value='" & row("TimeSheetKey") & "'>" & sStart & " - " & sEnd & "</option>")
            Next

            msTimeSheetDD = sb.ToString
            msTimeSheetDD = u.DDSetSelected(msTimeSheetDD, CStr(mlTimeSheetKey))
        Else
            For Each row In rows
                sStart = u.OverrideNull(row("StartDate"), "")
                sStart = u.ToLocalDate(sStart)
                sEnd = u.OverrideNull(row("EndDate"), "")
                sEnd = u.ToLocalDate(sEnd)
                ' On first load the first row returned is marked Selected and becomes the current
                ' timesheet. The procedure's row order therefore decides the default.
                If lRowCnt = 0 Then
                    lRowCnt = 1
                    mlTimeSheetKey = row("TimeSheetKey")
                    sb.Append("<option value='" & row("TimeSheetKey") & "' Selected>" & sStart & " - " & sEnd & "</option>")
                Else
                    sb.Append("<option value='" & row("TimeSheetKey") & "'>" & sStart & " - " & sEnd & "</option>")
                End If
            Next

            msTimeSheetDD = sb.ToString

        End If
    End Sub

    ''' <summary>
    ''' Option values here must match the strings compared in SetListEndDateAndOptions exactly. The
    ''' current msDateRange is marked as selected.
    ''' </summary>
    Protected Function DateOptionDD() As String
        Dim s As String

        s = "<option value='Due on or before Today'>Due on or before Today</option>" & _
        "<option value='Due on or before a week from Today'>Due on or before a week from Today</option>" & _
        "<option value='Due on or before 2 weeks from Today'>Due on or before 2 weeks from Today</option>" & _
        "<option value='Start on or before Today'>Start on or before Today</option>" & _
        "<option value='Start on or before a week from Today'>Start on or before a week from Today</option>" & _
        "<option value='Start on or before 2 weeks from Today'>Start on or before 2 weeks from Today</option>" & _
        "<option value='All'>All</option>"
        Return u.DDSetSelected(s, msDateRange)
    End Function

    ''' <summary>
    ''' Re-applies the selection using the current key, which may have changed after LoadTimeSheets
    ''' built the list.
    ''' </summary>
    Protected Function TimeSheetDD() As String
        Return u.DDSetSelected(msTimeSheetDD, CStr(mlTimeSheetKey))
    End Function

    ''' <summary>
    ''' Shows the dropdown for the current rate level, so a ChangeLevel post switches the
    ''' description column while keeping the selected service.
    ''' </summary>
    Protected Function ServiceDD() As String
        Dim sDD As String

        sDD = u.DDSetSelected(msServiceDD(mlRateLevel), CStr(mlServiceKey))
        Return sDD
    End Function

    ''' <summary>
    ''' Levels 1 to 5 match the indexes filled in msServiceDD.
    ''' </summary>
    Protected Function RateLevelDD() As String
        Dim s As String

        s = "<option value='1'>1</option>" & _
        "<option value='2'>2</option>" & _
        "<option value='3'>3</option>" & _
        "<option value='4'>4</option>" & _
        "<option value='5'>5</option>"
        Return u.DDSetSelected(s, CStr(mlRateLevel))
    End Function

    ''' <summary>
    ''' Builds one option per day from the timesheet's start date to its end date, inclusive,
    ''' labelled with a short weekday name. A seven-day timesheet gives seven options. The posted
    ''' work date is selected, or today when nothing was posted.
    ''' </summary>
    Protected Function DayDD() As String
        Dim sb As New System.Text.StringBuilder
        Dim shortDayCount As Short
        Dim day As Date

        day = mdteStartDate

        While day <= mdteEndDate
            shortDayCount = day.DayOfWeek
            sb.Append("<option value='" & day.ToShortDateString & "'>" & u.ToLocalDate(day.ToShortDateString) & " " & DayOfWeekName(shortDayCount) & "</option>")
            day = day.AddDays(1)
        End While

        Return u.DDSetSelected(sb.ToString, u.OverrideBlank(mdteWorkDate, Now.ToShortDateString))

    End Function

    ''' <summary>
    ''' The argument is a DayOfWeek value, where Sunday is 0 and Saturday is 6.
    ''' </summary>
    Private Function DayOfWeekName(ByVal Day As Short) As String
        Select Case Day
            Case 1 : Return "Mon"
            Case 2 : Return "Tue"
            Case 3 : Return "Wed"
            Case 4 : Return "Thur"
            Case 5 : Return "Fri"
            Case 6 : Return "Sat"
            Case 0 : Return "Sun"
        End Select
    End Function

    ''' <summary>
    ''' Builds a status icon link whose hover popup shows project, task, plan dates, percent
    ''' complete and schedule note. Double and single quotes are removed from free text because they
    ''' would end the script string or the HTML attribute it sits in.
    ''' </summary>
    Protected Function EditHint(ByVal row As DataRowView) As String
        Dim s As String
        Dim sHint As String = "<a href=""javascript:void(0);"" onmouseout=""return nd()"" onmouseover=""return overlib('Project: "
        sHint = sHint & u.OverrideNull(row("ProjectNumber"), "") & " "
        s = u.OverrideNull(row("ProjectName"), "")
        s = u.Replace(s, """", "")
        s = u.Replace(s, "'", "")
        sHint = sHint & s & "<br>"
        sHint = sHint & "Task: " & u.OverrideNull(row("TaskID"), "") & " "
        s = u.OverrideNull(row("TaskName"), "")
        s = u.Replace(s, """", "")
        s = u.Replace(s, "'", "")
        sHint = sHint & s & "<br>"
        sHint = sHint & "Start: "
        s = u.OverrideNull(row("PlanStart"), "")
        s = u.ToLocalDate(s, Me.s.Culture)
        sHint = sHint & s & "<br>"
        sHint = sHint & "Finish: "
        s = u.OverrideNull(row("PlanComplete"), "")
        s = u.ToLocalDate(s, Me.s.Culture)
        sHint = sHint & s & "<br>"
        sHint = sHint & "Complete: " & u.OverrideNull(row("PercComp"), 0)
        s = u.OverrideNull(row("ScheduleNote"), "")
        s = u.Replace(s, """", "")
        s = u.Replace(s, "'", "")
        sHint = sHint & "<br>" & s & "', CAPTION, 'Task Status');"">"
        ' The icon file name is built from TaskStatus, with 0 when it is missing.
        sHint = sHint & "<img border=0 src='../images/" & mlTheme & "/status_" & u.OverrideNull(row("TaskStatus"), 0) & ".gif'></a>"

        Return sHint

    End Function

    ''' <summary>
    ''' Sends up to two "Task Update" emails. The first goes to recipients configured for the
    ''' TASKUPDATE notification. The second goes to the task's assignment notify list. Each is sent
    ''' only when it has at least one recipient, and the sender is the user's email when set.
    ''' </summary>
    Private Sub SendNotification()
        Dim da As DataTable
        Dim dr As DataRow
        Dim sMsg As String
        Dim sDT As String
        Dim oSend As New SMTP(s)
        Dim iCulture As Integer = s.Culture

        d.RemoveParameters()
        d.AddParameter("@TaskKey", SqlDbType.Int, mlTaskKey)
        Dim row As DataRow = d.ExecuteDataRow("spNotifyTaskDetails")

        If d.Populated Then
            sMsg = "The following task was updated by " & s.UserName & " on " & u.ToLocalDate(Now.ToShortDateString, iCulture) & vbNewLine
            sMsg = sMsg & "Project              : " & row("ProjectNumber") & " - " & row("ProjectName") & vbNewLine
            If Len(u.OverrideNull(row("TaskID"), "")) > 0 Then
                sMsg = sMsg & "Task                 : " & u.OverrideNull(row("TaskID"), "") & " - " & row("TaskName") & vbNewLine
            Else
                sMsg = sMsg & "Task                 : " & row("TaskName") & vbNewLine
            End If
            sDT = u.OverrideNull(row("PlanStart"), "")
            sDT = u.ToLocalDate(sDT, iCulture)
            sMsg = sMsg & "Plan Start Date      : " & sDT & vbNewLine
            sDT = u.OverrideNull(row("PlanComplete"), "")
            sDT = u.ToLocalDate(sDT, iCulture)
            sMsg = sMsg & "Plan Complete Date   : " & sDT & vbNewLine
            sDT = u.OverrideNull(row("ActStart"), "")
            sDT = u.ToLocalDate(sDT, iCulture)
            sMsg = sMsg & "Actual Start Date    : " & sDT & vbNewLine
            sDT = u.OverrideNull(row("ActComplete"), "")
            sDT = u.ToLocalDate(sDT, iCulture)
            sMsg = sMsg & "Actual Complete Date : " & sDT & vbNewLine
            sMsg = sMsg & "% Complete           : " & u.OverrideNull(row("PercComp"), 0) & "%" & vbNewLine
            sMsg = sMsg & "Sent From: Time Task Update 1" & vbNewLine
            sMsg = sMsg & vbNewLine & u.OverrideNull(row("Comments")) & vbNewLine

            d.RemoveParameters()
            d.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "TASKUPDATE")
            d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            da = d.ExecuteDataTable("sptNotificationIDCompanyList")
            Dim lLevel As Long
            If d.Populated Then
                ' Each configured entry's Value picks its rule. With 1 it is added if
                ' AssignedToProject is 1. With 2 its UserKey must equal the task's AccountManager.
                ' With 3 its positive OfficeKey must equal the task's office. Other values are
                ' skipped.
                For Each dr In da.Rows
                    lLevel = u.OverrideNull(dr("Value"), 0)
                    Select Case lLevel
                        Case 1
                            'Assigned Resource
                            If dr("AssignedToProject") = 1 Then oSend.AddTo(u.OverrideNull(dr("Email")))
                        Case 2
                            'Account Manager
                            If u.OverrideNull(dr("UserKey"), -1) = u.OverrideNull(row("AccountManager"), 0) Then oSend.AddTo(u.OverrideNull(dr("Email")))
                        Case 3
                            'Office Manager
                            If u.OverrideNull(dr("OfficeKey"), -1) = u.OverrideNull(row("OfficeKey"), 0) And u.OverrideNull(dr("OfficeKey"), 0) > 0 Then oSend.AddTo(u.OverrideNull(dr("Email")))
                    End Select
                Next
            End If

            If oSend.Recipients.Count > 0 Then

                With oSend
                    .Subject = "Task Update"
                    .Body = sMsg
                    .From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
                    .SendMail()
                End With
            End If
        End If

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", mlProjectKey)
        d.AddParameter("@TaskKey", mlTaskKey)
        da = d.ExecuteDataTable("sptTaskAssignmentGetNotifyList")

        If d.Populated Then
            ' A new sender object is created so recipients of the first message are not carried
            ' into the second.
            oSend = New SMTP(s)

            'Get task info
            d.RemoveParameters()
            d.AddParameter("@TaskKey", SqlDbType.Int, mlTaskKey)
            row = d.ExecuteDataRow("sptTaskGet")
            ' Without the task row, the second message is not built and the method ends.
            If Not d.Populated Then Exit Sub

            sMsg = "The following task was updated by " & s.UserName & " on " & u.ToLocalDate(Now.ToShortDateString, iCulture) & vbNewLine
            sMsg = sMsg & "Project              : " & row("ProjectNumber") & " - " & row("ProjectName") & vbNewLine
            If Len(u.OverrideNull(row("TaskID"), "")) > 0 Then
                sMsg = sMsg & "Task                 : " & u.OverrideNull(row("TaskID"), "") & " - " & row("TaskName") & vbNewLine
            Else
                sMsg = sMsg & "Task                 : " & row("TaskName") & vbNewLine
            End If

            sDT = u.OverrideNull(row("PlanStart"), "")
            sDT = u.ToLocalDate(sDT, iCulture)
            sMsg = sMsg & "Plan Start Date      : " & sDT & vbNewLine

            sDT = u.OverrideNull(row("PlanComplete"), "")
            sDT = u.ToLocalDate(sDT, iCulture)
            sMsg = sMsg & "Plan Complete Date   : " & sDT & vbNewLine

            ' DueBy is included as stored text without local date formatting.
            sDT = u.OverrideNull(row("DueBy"), "")
            sMsg = sMsg & "Due By               : " & sDT & vbNewLine

            sDT = u.OverrideNull(row("ActStart"), "")
            sDT = u.ToLocalDate(sDT, iCulture)
            sMsg = sMsg & "Actual Start Date    : " & sDT & vbNewLine

            sDT = u.OverrideNull(row("ActComplete"), "")
            sDT = u.ToLocalDate(sDT, iCulture)
            sMsg = sMsg & "Actual Complete Date : " & sDT & vbNewLine

            sMsg = sMsg & "% Complete           : " & u.OverrideNull(row("PercComp"), 0) & "%" & vbNewLine
            ' The "Sent From" lines tell the two messages apart.
            sMsg += "Sent From: Time Task Update 2" & vbNewLine
            If u.OverrideNull(row("Description")).Length > 0 Then
                sMsg = sMsg & vbNewLine & u.OverrideNull(row("Description")) & vbNewLine
            End If
            sMsg = sMsg & vbNewLine & u.OverrideNull(row("Comments")) & vbNewLine

            For Each dr In da.Rows
                oSend.AddTo(u.OverrideNull(dr("Email")))
            Next
            If oSend.Recipients.Count > 0 Then
                With oSend
                    .Subject = "Task Update"
                    .Body = sMsg
                    .From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
                    .SendMail()
                End With
            End If
        End If

    End Sub

    ''' <summary>
    ''' Points the custom field control at the task's field set and loads its values. It is called
    ''' again after ReadForm, because the key may change.
    ''' </summary>
    Private Sub LoadCF()

        moCF.Session = s
        moCF.ObjectFieldSetKey = mlCustomFieldKey
        moCF.GetData()

    End Sub

    ''' <summary>
    ''' On success the control's field set key is kept, since saving may assign a key. On failure
    ''' the control's error text joins the page errors.
    ''' </summary>
    Private Sub UpdateCF()
        If moCF.UpdateFromForm Then
            mlCustomFieldKey = moCF.ObjectFieldSetKey
        Else
            AppendError(moCF.ErrorString)
        End If

    End Sub

    ''' <summary>
    ''' Priority 1 shows the high icon, 3 shows the low icon, and any other value shows nothing.
    ''' </summary>
    Protected Function PriorityImage(ByVal Priority As Short) As String

        Select Case Priority
            Case 1 : Return "<img src='../images/" & mlTheme & "/high.gif' border=0>"

            Case 3 : Return "<img src='../images/" & mlTheme & "/low.gif' border=0>"
        End Select

        Return ""

    End Function

    ''' <summary>
    ''' When EventEnd has a value other than the sentinel date compared below, only its time of day
    ''' is shown. Otherwise the DueBy text is shown.
    ''' </summary>
    Protected Function FormatDueBy(ByVal row As DataRowView) As String
        Dim dteEvent As Date

        If u.OverrideNull(row("EventEnd")).Length > 0 Then
            dteEvent = row("EventEnd")
            If dteEvent <> "1/1/1900" Then Return dteEvent.ToShortTimeString Else Return u.OverrideNull(row("DueBy"))
        Else
            Return u.OverrideNull(row("DueBy"))
        End If
    End Function

    ''' <summary>
    ''' Binds the task's attachments to AttList and sets mbHasAttachments when any were returned.
    ''' </summary>
    Private Sub GetAttachments()
        d.RemoveParameters()
        d.AddParameter("@AssociatedEntity", SqlDbType.VarChar, 50, "Task")
        d.AddParameter("@EntityKey", SqlDbType.Int, 16, mlTaskKey)
        AttList.Theme = mlTheme
        AttList.DataSource = d.ExecuteDataView("sptAttachmentGetEntityList")
        AttList.DataBind()

        If d.Populated Then mbHasAttachments = True

    End Sub

    ''' <summary>
    ''' The script call carries the entity key and the attachment key. The attachment key comes back
    ''' in the AttachmentKey hidden field for DeleteAttachment.
    ''' </summary>
    Protected Function FormatDeleteAttachmentLink(ByVal row As DataRowView) As String
        Return "<a href=""javascript:DeleteAttachment(" & row("EntityKey") & "," & row("AttachmentKey") & ");"">" & "<img src=""../images/" & mlTheme & "/icon_delete.gif"" border=0 align=absmiddle>" & "</a>"
    End Function


    ''' <summary>
    ''' Reads the posted attachment key and passes it to the delete call along with the company and
    ''' the current user.
    ''' </summary>
    Private Function DeleteAttachment() As Boolean
        Dim lKey As Long = u.OverrideBlank(Request.Form("AttachmentKey"), 0)

        f.DeleteAttachment(lKey, s.CompanyKey, s.UserKey)

    End Function


End Class
End Namespace
