' Runs the single-entry time editor for one time sheet. Page_Load first loads the sheet header,
' the company time options and the service lists. It then either fills the form (from sptTimeGet
' or defaults) or, on postback, reads the posted fields and dispatches the posted command to the
' insert, update, delete, status or redirect routines. Edit permission is decided after the
' command has run, from rights, sheet status, owner and approver. Non-editable sheets are
' redirected to viewtimesheet.aspx; editable ones get a button set that fits their status. The
' protected fields are shared state for all routines and the markup, and hidden fields carry the
' entry key and mode to the next postback.
Imports GALTEVIO.Framework
Imports System.Text
Imports GALTEVIO.Framework.Controls
Imports System.Web.UI.HtmlControls

Namespace Mobile.Time
Partial Class singleentry
    Inherits GALTEVIO.Framework.ReportPage

    'buffer vars
    Protected msTimeKey As String
    ''' <summary>
    ''' Taken from the query string; zero or blank sends the user back to mytimesheets.aspx before
    ''' anything else loads.
    ''' </summary>
    Protected mlTimeSheetKey As Long
    ''' <summary>
    ''' Owner of the time sheet, set by GetTimeSheetData. It is used for the default service, the
    ''' project and task checks, the service list and the edit-permission checks.
    ''' </summary>
    Protected mlUserKey As Long
    Protected mlProjectKey As Long
    ''' <summary>
    ''' Project stored on the entry before this postback's change, so a rollup can cover both the
    ''' project the hours left and the one they moved to.
    ''' </summary>
    Protected mlOldProjectKey As Long
    Protected msProjectNumber As String
    Protected msProjectName As String
    Protected mlTaskKey As Long
    Protected msTaskID As String
    Protected msTaskName As String
    Protected mlServiceKey As Long
    ''' <summary>
    ''' Ranges 1 to 5, matching RateLevelDD. It also picks which msServiceDD list ServiceDD shows,
    ''' so a value outside 1 to 5 would index outside the filled slots.
    ''' </summary>
    Protected mlRateLevel As Long
    ''' <summary>
    ''' Kept as text. Start and end times are joined to this date with a space before validation and
    ''' before being sent as SmallDateTime.
    ''' </summary>
    Protected mdteWorkDate As String
    Protected mdteStartTime As String
    Protected mdteEndTime As String
    Protected mdActualHours As Double

    Protected mdPauseHours As Double
    Protected msComments As String
    ''' <summary>
    ''' Defaults to 1 when absent; the value 2 makes a foreign-company redirect go to
    ''' alltimesheets.aspx instead of mytimesheets.aspx.
    ''' </summary>
    Protected miLinkSource As Short

    'controls
    Protected tblTime As HtmlTable
    Protected PageList As GALTEVIO.Framework.Controls.DataGrid
    Protected ProjectList As GALTEVIO.Framework.Controls.DataGrid
    Protected DayList As GALTEVIO.Framework.Controls.DataGrid

    'control flow variables
    Protected mbReqProjectOnTime As Boolean
    Protected mbShowServicesOnGrid As Boolean
    Protected mbReqServiceOnTime As Boolean
    Protected mdteStartDate As Date
    Protected mdteEndDate As Date
    ''' <summary>
    ''' Sheet status as named by StatusName: 1 Unsubmitted, 2 Submitted, 3 Rejected, 4 Approved.
    ''' </summary>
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
    ''' True when the sheet is billed, WIP-posted or has billing detail; it overrides every right
    ''' and forces the view page.
    ''' </summary>
    Protected mbLocked As Boolean
    Protected miBilled As Short
    Protected miWip As Short
    Protected miUserRateLevel As Long
    ''' <summary>
    ''' Slots 1 to 5 hold one service dropdown per description column; slot 0 is never filled here.
    ''' </summary>
    Protected msServiceDD(5) As String
    Protected mbEditRateLevel As Boolean
    Protected mbAllowEdit As Boolean
    Protected mbShowGrids As Boolean
    Protected miTimeSheetPeriod As Short
    Protected miPrintAsGrid As Short
    Protected miUseMilitaryTime As Short

    ''' <summary>
    ''' Posted back through a hidden field and sent to sptTimeInsert; reset to 0 for each new entry.
    ''' </summary>
    Protected mlDetailTaskKey As Long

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
    ''' Order matters here: the header load sets mlUserKey and miUserRateLevel before LoadServices
    ''' and ClearForm use them, and the options load sets the requirement flags before any
    ''' ValidateForm call on Save.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DualModeQS = True
        InitPage("", "")
        MobileHeader.s = s
        miTaskLookupRestrict = Framework.TaskRestriction.User
        '=========
        miUseMilitaryTime = s.Session("UseMilitaryTime", 0)
        ' A blank LinkSource becomes 1, and a blank TimeSheetKey becomes 0, which ends the request
        ' with a redirect.
        miLinkSource = u.OverrideBlank(QS("LinkSource", False), 1, "")
        mlTimeSheetKey = u.OverrideBlank(QS("TimeSheetKey", False), 0, "")
        If mlTimeSheetKey = 0 Then
            Response.Redirect("mytimesheets.aspx")
        End If

        f.platinumRedirect(s.CompanyKey, Response, Framework.Functions.redirectEntity.Time, mlTimeSheetKey, True, "")

        ' A tab click records "Single" as the last-used time page in the saved session values.
        If u.OverrideBlank(QS("TabClick", False)).Length > 0 Then
            s.SetValue("TimeLastPage", "Single", False)
            s.Save()
        End If

        GetTimeSheetData()
        GetTimeSettings()
        LoadServices()

        SetFocus("ProjectNumber")

        ' Points back to this page with the same sheet; Cancel redirects here, which discards
        ' unsaved input.
        msListingPage = u.BuildLink("singleentry.aspx", "LinkSource=" & miLinkSource & "&TimeSheetKey=" & mlTimeSheetKey, False)
        If Not IsPostBack Then
            ' With no TimeKey the form opens blank in add mode; otherwise the stored entry is
            ' loaded for editing.
            msTimeKey = u.OverrideBlank(QS("TimeKey", False))
            If msTimeKey.Length = 0 Then
                ClearForm()
                mbAddMode = True
            Else
                GetData()
                mbAddMode = False
            End If
        Else
            ReadForm()

            ' Read before the command runs, because Update and Delete remove the stored row and
            ' the old project key could not be looked up afterwards.
            mlOldProjectKey = GetOldProjectToRollup(msTimeKey)

            Select Case msCommandButton
                Case "Save"
                    ' Add or edit is decided by the AddMode hidden field written at the end of the
                    ' previous request, not by whether TimeKey is present.
                    If mbAddMode Then
                        Insert()
                    Else
                        Update()
                    End If
                    ' On success the form is reset for the next entry; on any error the posted
                    ' values stay so the user can correct them.
                    If u.ErrorCount = 0 Then
                        ClearForm()
                        mbAddMode = True
                    End If
                    ' Runs whether or not the save succeeded. Passing both keys lets an entry
                    ' moved between projects refresh both of them.
                    ProjectRollup(mlOldProjectKey, mlProjectKey)
                Case "New"
                    ClearForm()
                    mbAddMode = True
                Case "Cancel"
                    Cancel()
                Case "Delete"
                    Delete()
                    ' Passing the old key twice means only that project is rolled up, because
                    ' ProjectRollup skips the second key when the two are equal.
                    ProjectRollup(mlOldProjectKey, mlOldProjectKey)
                    ClearForm()
                Case "DeleteTimeSheet"
                    DeleteTimeSheet()
                Case "CopyTimeSheet"
                    CopyTimeSheet()
                Case "Print"
                    Print()
                Case "Excel"
                    Excel()
                Case "SubmitForApproval"
                    SubmitForApproval()
                Case "Approve"
                    Approve()

                Case "Reject"
                    Reject()
                Case "Unapprove"
                    Unapprove()
            End Select
        End If
        ' Permission matrix. With billingeditanyone alone, the sheet is editable in status 1, 2 or
        ' 3, or when the current user is its approver. With accteditanytime alone, only the owner
        ' can edit, in any status. With neither, the owner can edit only in status 1 or 3. For
        ' example, an owner without either right on a submitted sheet (status 2) is sent to the
        ' view page.
        If s.Right("billingeditanyone") Then
            If s.Right("accteditanytime") Then
                mbAllowEdit = True
            Else
                If miStatus = 1 Or miStatus = 3 Or miStatus = 2 Or mlApproverKey = s.UserKey Then
                    mbAllowEdit = True
                Else
                    mbAllowEdit = False
                End If
            End If
        Else
            If s.Right("accteditanytime") Then
                If mlUserKey = s.UserKey Then
                    mbAllowEdit = True
                Else
                    mbAllowEdit = False
                End If
            Else
                If mlUserKey = s.UserKey And (miStatus = 1 Or miStatus = 3) Then
                    mbAllowEdit = True
                Else
                    mbAllowEdit = False
                End If
            End If
        End If
        ' The lock wins over every right, so billed or WIP-posted sheets can only be viewed.
        If mbLocked Then mbAllowEdit = False
        If Not mbAllowEdit Then
            Response.Redirect(u.BuildLink("viewtimesheet.aspx", "LinkSource=" & miLinkSource & "&TimeSheetKey=" & mlTimeSheetKey, False))
        End If
        If mbAllowEdit Then
            With ctlFormButtons
                .AddStandardButtons(mbAddMode, False)
                .AddButton("Delete Time Sheet", "Submit('DeleteTimeSheet');")
                ' An open sheet (1 or 3) offers Approve when the current user is its approver and
                ' Submit otherwise; a submitted sheet offers Approve and Reject only to its
                ' approver.
                If miStatus = 1 Or miStatus = 3 Then
                    If mlApproverKey = s.UserKey Then
                        .AddButton("Approve", "Submit('Approve');")
                    Else
                        .AddButton("Submit For Approval", "Submit('SubmitForApproval');")
                    End If
                End If
                If miStatus = 2 And mlApproverKey = s.UserKey Then
                    .AddButton("Approve", "Submit('Approve');")
                    .AddButton("Reject", "Submit('Reject');")
                End If
                If Not mbLocked And miStatus = 4 Then
                    .AddButton("Unapprove", "Submit('Unapprove');")
                End If
                .AddButton("Copy Time Sheet", "Submit('CopyTimeSheet');")
            End With

            AddSecondButton()
        End If
        ' Bound after the command so the lists and summaries already reflect a save or delete made
        ' in this request.
        GetList()

        ' These hidden fields are what ReadForm reads back on the next postback.
        AddField("AddMode", mbAddMode)
        AddField("TimeKey", msTimeKey)
        AddField("TimeSheetKey", mlTimeSheetKey)
        AddField("LinkSource", miLinkSource)
        AddField("DetailTaskKey", mlDetailTaskKey)

    End Sub

    ''' <summary>
    ''' Returns an empty string for Nothing, DBNull or non-date input. A stored time of 14:05
    ''' becomes "2:05 PM" when iUseMilitaryTime is 0, and "14:05" for any other value.
    ''' </summary>
    Public Function FormatTimeForEntry(ByVal Val As Object, ByVal iUseMilitaryTime As Integer) As String
        If IsNothing(Val) Then Return ""
        If IsDBNull(Val) Then Return ""
        If Not IsDate(Val) Then Return ""
        If iUseMilitaryTime = 0 Then Return Format(CDate(Val), "h:mm tt")
        Return Format(CDate(Val), "HH:mm")
    End Function

    ''' <summary>
    ''' The service defaults to the owner's default and the rate level to the sheet's rate level,
    ''' not to the previous entry's values. The work date defaults to today.
    ''' </summary>
    Private Sub ClearForm()
        msTimeKey = Nothing
        msProjectNumber = ""
        msTaskID = ""
        mlServiceKey = f.DefaultServiceKey(mlUserKey)
        mlRateLevel = miUserRateLevel
        mdteWorkDate = Now.ToShortDateString
        mdteStartTime = ""
        mdteEndTime = ""
        mdActualHours = 0
        mdPauseHours = 0
        msComments = Nothing
        mbAddMode = True
        mlDetailTaskKey = 0
    End Sub
    ''' <summary>
    ''' Mirror of the hidden and visible form fields. A blank numeric field becomes 0, and text
    ''' fields become empty strings.
    ''' </summary>
    Private Sub ReadForm()
        GetButton("Save", "CommandButton")
        mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
        msTimeKey = u.OverrideBlank(Request.Form("TimeKey"))
        msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
        msTaskID = u.OverrideBlank(Request.Form("TaskID"))
        mlServiceKey = u.OverrideBlank(Request.Form("ServiceKey"), 0, "")
        mlRateLevel = u.OverrideBlank(Request.Form("RateLevel"), 0, "")
        mdteWorkDate = u.OverrideBlank(Request.Form("WorkDate"), "")
        mdteStartTime = u.OverrideBlank(Request.Form("StartTime"), "")
        mdteEndTime = u.OverrideBlank(Request.Form("EndTime"), "")
        mdActualHours = u.OverrideBlank(Request.Form("ActualHours"), 0.0, "The actual hours is not a valid number format", 3)
        mdPauseHours = u.OverrideBlank(Request.Form("PauseHours"), 0.0, "The paused hours is not a valid number format", 3)
        msComments = u.OverrideBlank(Request.Form("Comments"), "")
        mlDetailTaskKey = u.OverrideBlank(Request.Form("DetailTaskKey"), 0, "")

    End Sub
    ''' <summary>
    ''' Collects every problem instead of stopping at the first, so the user sees all messages at
    ''' once. It returns False when any error is recorded, including errors recorded before this
    ''' call.
    ''' </summary>
    Private Function ValidateForm() As Boolean
        If msProjectNumber.Length > 0 Then
            ' A result of 0 means the number did not match a project the owner may charge; the
            ' message gives the two usual causes.
            mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, mlUserKey, 3, -1, 1, 0)
            If mlProjectKey = 0 Then
                u.ErrorAdd("The project number is invalid. Verify that it is active and you are assigned to the project.")
            End If
            If mlProjectKey > 0 Then
                If msTaskID.Length = 0 Then
                    u.ErrorAdd("A Task ID is required with a project number")
                Else
                    ' The TimeAllTasks right allows any task on the project; without it the task
                    ' must be one the owner is assigned to.
                    If s.Right("TimeAllTasks") Then
                        mlTaskKey = f.ValidTask(mlProjectKey, msTaskID, miTaskLookupRestrict, -1)
                    Else
                        mlTaskKey = f.ValidUserTask(mlProjectKey, msTaskID, mlUserKey, -1)
                    End If

                    If mlTaskKey = 0 Then
                        u.ErrorAdd("The Task ID is invalid")
                    End If
                    If mlTaskKey > 0 Then
                        ' The check returns the task key when the entry may be charged, and
                        ' otherwise 0 or a negative code. -2 blocks charging a completed task, and
                        ' -3 blocks moving an entry off a completed task.
                        mlTaskKey = f.ValidTaskPercentComplete("tTime", 0, msTimeKey, mlTaskKey, s.UserKey, -1)
                        If mlTaskKey <= 0 Then
                            Select Case mlTaskKey
                                Case -1
                                    u.ErrorAdd("The Task ID is invalid")
                                Case -2
                                    u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
                                Case -3
                                    u.ErrorAdd("The previous task is 100% complete and you do not have the rights to modify completed tasks.")
                                Case Else
                                    u.ErrorAdd("The Task ID is invalid")
                            End Select
                            ' Reset so a negative code is never sent to sptTimeInsert as a task
                            ' key.
                            mlTaskKey = 0
                        End If
                    End If
                End If
            End If
        Else
            If mbReqProjectOnTime Then
                u.ErrorAdd("A project number is required on a time entry")
            End If
        End If

        If mbReqServiceOnTime And mlServiceKey = 0 Then u.ErrorAdd("A Service is required on each time entry")

        ' Start and end must be given together. Each is checked by parsing it joined to the work
        ' date, so an invalid work date also fails both time checks.
        If mdteStartTime.Length > 0 Then
            If mdteEndTime.Length = 0 Then u.ErrorAdd("An end time is required when a start time is specified")
            If Not IsDate(mdteWorkDate & " " & mdteStartTime) Then u.ErrorAdd("The start time is not a valid time format")
        End If
        If mdteEndTime.Length > 0 Then
            If mdteStartTime.Length = 0 Then u.ErrorAdd("A start time is required when an end time is specified")
            If Not IsDate(mdteWorkDate & " " & mdteEndTime) Then u.ErrorAdd("The end time is not a valid time format")
        End If
        ' When the company requires details, at least one time and a comment must be present; the
        ' pairing rule above then forces both times.
        If s.Session("RequireUserTimeDetails", 0) = 1 Then
            If mdteStartTime.Length = 0 And mdteEndTime.Length = 0 Then u.ErrorAdd("Your company preferences require start and end times")
            If msComments.Length = 0 Then u.ErrorAdd("Your company preferences require comments")
        End If
        If u.ErrorCount > 0 Then
            Return False
        Else
            Return True
        End If
    End Function
    Private Sub Cancel()
        Response.Redirect(msListingPage)
    End Sub
    ''' <summary>
    ''' Loads one entry for editing. Names are kept for display, and the work date is cut to its
    ''' short date. Stored times are reformatted to the user's 12- or 24-hour entry style. An
    ''' unknown key falls back to a blank form.
    ''' </summary>
    Private Sub GetData()
        d.RemoveParameters(False)
        d.AddParameter("@TimeKey", SqlDbType.VarChar, 100, msTimeKey, 0, 0)
        row = d.ExecuteDataRow("sptTimeGet")

        If d.Populated Then
            msTimeKey = u.cGUID(row("TimeKey"))
            msProjectNumber = u.OverrideNull(row("ProjectNumber"))
            msTaskID = u.OverrideNull(row("TaskID"))
            msProjectName = u.OverrideNull(row("ProjectName"))
            msTaskName = u.OverrideNull(row("TaskName"))
            mlServiceKey = u.OverrideNull(row("ServiceKey"), 0)
            ' A missing rate level defaults to 1, so ServiceDD always has a filled slot to show.
            mlRateLevel = u.OverrideNull(row("RateLevel"), 1)
            mdteWorkDate = u.OverrideNull(row("WorkDate"), "")
            If IsDate(mdteWorkDate) Then mdteWorkDate = CDate(mdteWorkDate).ToShortDateString
            mdteStartTime = u.OverrideNull(row("StartTime"), "")
            mdteEndTime = u.OverrideNull(row("EndTime"), "")
            mdActualHours = u.OverrideNull(row("ActualHours"), 0.0, 3)
            mdPauseHours = u.OverrideNull(row("PauseHours"), 0.0, 3)
            msComments = u.OverrideNull(row("Comments"), "")
            'convert time for entry
            If mdteStartTime.Length > 0 Then mdteStartTime = FormatTimeForEntry(mdteStartTime, miUseMilitaryTime)
            If mdteEndTime.Length > 0 Then mdteEndTime = FormatTimeForEntry(mdteEndTime, miUseMilitaryTime)

            mlDetailTaskKey = u.OverrideNull(row("DetailTaskKey"), 0)

        Else
            ClearForm()
        End If
    End Sub
    ''' <summary>
    ''' Returns 0 for an empty key. It also returns 0 when no row is found, because the function
    ''' then ends without a Return and yields the Long default.
    ''' </summary>
    Private Function GetOldProjectToRollup(ByVal sTimeKey As String) As Long
        If Len(sTimeKey) = 0 Then
            Return 0
        End If

        d.RemoveParameters(False)
        d.AddParameter("@TimeKey", SqlDbType.VarChar, 100, sTimeKey, 0, 0)
        row = d.ExecuteDataRow("sptTimeGet")

        If d.Populated Then
            Return u.OverrideNull(row("ProjectKey"), 0)
        End If
    End Function
    ''' <summary>
    ''' Builds a pipe-separated project list. For example, (5, 8) gives "5|8", (5, 5) gives "5", (0,
    ''' 8) gives "8", and (0, 0) exits at once.
    ''' </summary>
    Private Sub ProjectRollup(ByVal lOldProjectKey As Long, ByVal lProjectKey As Long)
        Dim sProjectsToRollup As String = ""
        If (lOldProjectKey + lProjectKey) = 0 Then
            Exit Sub
        End If
        If lOldProjectKey > 0 Then
            sProjectsToRollup = CStr(lOldProjectKey)
        End If

        If lProjectKey > 0 And lOldProjectKey <> lProjectKey Then
            If Len(sProjectsToRollup) > 0 Then
                sProjectsToRollup &= "|" & CStr(lProjectKey)
            Else
                sProjectsToRollup = CStr(lProjectKey)
            End If
        End If

        If Len(sProjectsToRollup) > 0 Then
            f.ProjectRollup(0, sProjectsToRollup, 1, 1, 1, 1, 1, 1, 0)
        End If
    End Sub
    ''' <summary>
    ''' Editing replaces the entry instead of changing it in place. A new row is inserted, then the
    ''' row under the old msTimeKey is deleted, inside one transaction. The inserted key is not read
    ''' back, so Delete still targets the original row.
    ''' </summary>
    Private Sub Update()
        d.BeginTransaction()
        Insert()
        If u.ErrorCount = 0 Then
            Delete()
        Else
            d.RollbackTransaction()
        End If
        If u.ErrorCount = 0 Then
            d.CommitTransaction()
        Else
            d.RollbackTransaction()
        End If
    End Sub
    ''' <summary>
    ''' Validates first and exits without touching the database when validation fails, leaving the
    ''' messages for the caller's error check. Blank start or end times are sent as DBNull, and the
    ''' new key comes back through the TimeKey output parameter.
    ''' </summary>
    Private Sub Insert()
        If Not ValidateForm() Then Exit Sub

        d.RemoveParameters(False)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, 16, u.DBValue(mlTimeSheetKey), 0, 0)
        d.AddParameter("@UserKey", SqlDbType.Int, u.DBValue(mlUserKey))
        d.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(mlProjectKey, 0))
        d.AddParameter("@TaskKey", SqlDbType.Int, u.DBValue(mlTaskKey, 0))
        d.AddParameter("@ServiceKey", SqlDbType.Int, u.DBValue(mlServiceKey, 0))
        d.AddParameter("@WorkDate", SqlDbType.SmallDateTime, u.DBValue(mdteWorkDate))
        If mdteStartTime.Length > 0 Then
            d.AddParameter("@StartTime", SqlDbType.SmallDateTime, mdteWorkDate & " " & mdteStartTime)
        Else
            d.AddParameter("@StartTime", SqlDbType.SmallDateTime, DBNull.Value)
        End If
        If mdteEndTime.Length > 0 Then
            d.AddParameter("@EndTime", SqlDbType.SmallDateTime, mdteWorkDate & " " & mdteEndTime)
        Else
            d.AddParameter("@EndTime", SqlDbType.SmallDateTime, DBNull.Value)
        End If
        d.AddParameterDec("@ActualHours", u.DBValue(mdActualHours))
        d.AddParameterDec("@PauseHours", u.DBValue(mdPauseHours))
        d.AddParameter("@Comments", SqlDbType.VarChar, 2000, u.DBValue(msComments), 0, 0)
        d.AddParameter("@RateLevel", SqlDbType.Int, u.DBValue(mlRateLevel))
        d.AddParameter("@DetailTaskKey", u.DBValue(mlDetailTaskKey, 0), 0, 0)
        d.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, ParameterDirection.Output)

        d.ExecNonQuery("sptTimeInsert")
        ' Negative return codes are the procedure's refusals and are turned into readable
        ' messages. Codes from -1 to -12 cover rate lookup, project status, sheet date range and
        ' close-date rules. Codes from -200 to -202 repeat the company detail requirements, and
        ' -101 covers a rate taken from tasks.
        If d.ErrorCount = 0 And d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -100
                    AppendError("No rate could be found for the Service or a Service was not selected, and no rate was found for the User.")
                Case -1
                    AppendError("The Project is set to get the rate from the Client, however no rate was found for the Client.")
                Case -2
                    AppendError("The Project is set to get the rate from the Project, however no rate was found for the Project.")
                Case -3
                    AppendError("The Project is set to get the rate from the Project/User, however no rate was found for the Project/User.")
                Case -4
                    AppendError("The Project is set to get the rate from the Service, however no rate was found for the Service, or a Service was not selected.")
                Case -5
                    AppendError("There is no rate sheet specified for the project")
                Case -6
                    AppendError("There is no task specified for the project")
                Case -7
                    AppendError("The Project is set to get the rate from the Service on Task, however no rate was found for the Service, or a Service was not selected.")
                Case -8
                    AppendError("The Project is set to get the rate from the Rate Sheet - Get Service on Task, however no rate was found for the Service, or a Service was not selected.")
                Case -9
                    AppendError("The Project is set to a status that is not currently allowing time entries")
                Case -10
                    AppendError("Cannot save hours, the work date is outside the range of the timesheet")
                Case -11
                    AppendError("Hours cannot be saved. Cannot determine where to get the rate from.  Check the 'Get Rate From' field on the Accounting tab in Project Setup and make sure the correct value is selected.")
                Case -12
                    AppendError("Cannot save hours, the work date is before the gl close date")
                Case -200
                    AppendError("Your company preferences require a start time")
                Case -201
                    AppendError("Your company preferences require a end time")
                Case -202
                    AppendError("Your company preferences require comments")
                Case -101
                    AppendError("Rate should come from task, but system does not use tasks.")
            End Select
            ' After a refusal the form stays in add mode.
            mbAddMode = True
        End If
    End Sub
    ''' <summary>
    ''' Blocked when the entry's task is complete and the user lacks the right to change completed
    ''' tasks. It also does nothing when errors already exist, such as a failed insert earlier in
    ''' Update.
    ''' </summary>
    Private Sub Delete()
        Dim lRetVal As Integer
        lRetVal = f.ValidTaskPercentCompleteDelete("tTime", 0, msTimeKey, s.UserKey, -1)

        If lRetVal = -1 Then
            u.ErrorAdd("The task is 100% complete and you do not have the rights to charge completed tasks.")
        End If

        If u.ErrorCount <> 0 Then
            Exit Sub
        End If

        d.RemoveParameters(False)
        d.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, u.cGUID(msTimeKey))
        d.ExecNonQuery("sptTimeDelete")

    End Sub
    ''' <summary>
    ''' Company-wide time options. TimeSheetPeriod defaults to 1 and PrintAsGrid to 0; both decide
    ''' the report chosen by Print.
    ''' </summary>
    Private Sub GetTimeSettings()
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
        row = d.ExecuteDataRow("sptTimeOptionGet")
        mbReqProjectOnTime = u.DBBool(row("ReqProjectOnTime"))
        mbShowServicesOnGrid = u.DBBool(row("ShowServicesOnGrid"))
        mbReqServiceOnTime = u.DBBool(row("ReqServiceOnTime"))
        miTimeSheetPeriod = u.OverrideNull(row("TimeSheetPeriod"), 1)
        miPrintAsGrid = u.OverrideNull(row("PrintAsGrid"), 0)
    End Sub
    ''' <summary>
    ''' Loads the sheet header and stops the request with a redirect when the sheet is not for a
    ''' registered user or belongs to another company. It also redirects when the sheet is another
    ''' user's and the current user lacks billingviewalltime. SubmitForApproval calls it again to
    ''' refresh the status.
    ''' </summary>
    Private Sub GetTimeSheetData()
        d.RemoveParameters(False)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, 16, mlTimeSheetKey, 0, 0)
        row = d.ExecuteDataRow("sptTimeSheetGet")
        If d.Populated Then
            If u.OverrideNull(row("RegisteredUser"), 0) <> 1 Then
                Response.Redirect(u.BuildLink("viewtimesheet.aspx", "TimeSheetKey=" & mlTimeSheetKey, False))
            End If
            If row("CompanyKey") <> s.CompanyKey Then
                If miLinkSource = 2 Then
                    Response.Redirect("alltimesheets.aspx")
                Else
                    Response.Redirect("mytimesheets.aspx")
                End If
            End If
            mlUserKey = u.OverrideNull(row("UserKey"), 0)
            If mlUserKey <> s.UserKey And Not s.Right("billingviewalltime") Then
                Response.Redirect("mytimesheets.aspx")
            End If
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
            ' The rate-level edit right is looked up for the sheet's owner, not the signed-in
            ' user.
            mbEditRateLevel = f.GetUserRight(mlUserKey, "time_editratelevel")
            miUserRateLevel = u.OverrideNull(row("RateLevel"), 1)
            miBilled = u.OverrideNull(row("Billed"), 0)
            miWip = u.OverrideNull(row("WipPost"), 0)
            If miBilled = 1 Or miWip = 1 Or u.OverrideNull(row("BillingDetail"), 0) = 1 Then
                mbLocked = True
            Else
                mbLocked = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' The same sheet-key parameter serves all three procedures. PageList lists entries with the
    ''' newest work date first, while DayList and ProjectList show per-day and per-project
    ''' summaries. mbShowGrids follows whether the entry list returned rows.
    ''' </summary>
    Private Sub GetList()
        d.RemoveParameters(False)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlTimeSheetKey)
        PageList.Sort = "WorkDate DESC"
        PageList.DataSource = d.ExecuteDataView("sptTimeGetList")
        mbShowGrids = d.Populated
        PageList.s = s
        PageList.Theme = mlTheme
        PageList.PageVariables.Add("LinkSource", miLinkSource)
        DayList.DataSource = d.ExecuteDataView("sptTimeSheetDaySummary")
        DayList.s = s
        DayList.Theme = mlTheme
        ProjectList.DataSource = d.ExecuteDataView("sptTimeSheetProjectSummary")
        ProjectList.s = s
        ProjectList.Theme = mlTheme
        Me.DataBind()
    End Sub

    ''' <summary>
    ''' With timeallservices, every company service is offered; otherwise only the owner's services
    ''' are. Five dropdowns are built from the same rows, one per description column, so the label
    ''' can follow the rate level.
    ''' </summary>
    Private Sub LoadServices()
        d.RemoveParameters(False)
        Dim dv As DataView
        If s.Right("timeallservices") Then
            d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
            d.AddParameter("@ServiceKey", mlServiceKey, 0, 0)
            dv = d.ExecuteDataView("spGetServiceForCompany")
        Else
            d.AddParameter("@UserKey", SqlDbType.Int, mlUserKey)
            d.AddParameter("@ServiceKey", mlServiceKey, 0, 0)
            dv = d.ExecuteDataView("spGetServiceForUser")
        End If
        If d.Populated Then
            msServiceDD(1) = u.DDBuildDropDown(dv, "Description1", "ServiceKey", "", "")
            msServiceDD(2) = u.DDBuildDropDown(dv, "Description2", "ServiceKey", "", "")
            msServiceDD(3) = u.DDBuildDropDown(dv, "Description3", "ServiceKey", "", "")
            msServiceDD(4) = u.DDBuildDropDown(dv, "Description4", "ServiceKey", "", "")
            msServiceDD(5) = u.DDBuildDropDown(dv, "Description5", "ServiceKey", "", "")
        End If
    End Sub
    Protected Function StatusName() As String
        Select Case miStatus

            Case 1
                StatusName = "Unsubmitted"
            Case 2
                StatusName = "Submitted"
            Case 3
                StatusName = "Rejected"
            Case 4
                StatusName = "Approved"
        End Select
    End Function
    ''' <summary>
    ''' Rate level 3, for example, shows the Description3 labels with the current service marked as
    ''' selected.
    ''' </summary>
    Protected Function ServiceDD() As String
        Return u.DDSetSelected(msServiceDD(mlRateLevel), mlServiceKey)
    End Function
    ''' <summary>
    ''' Fixed options 1 to 5 with the current rate level marked as selected.
    ''' </summary>
    Protected Function RateLevelDD() As String
        Return u.DDSetSelected("<option value='1'>1</option><option value='2'>2</option><option value='3'>3</option><option value='4'>4</option><option value='5'>5</option>", mlRateLevel)
    End Function
    ''' <summary>
    ''' One option per day from the sheet's start date to its end date inclusive, so a seven-day
    ''' sheet gives seven options. Each value is the short date, and the label is the localized date
    ''' plus a weekday. The option matching mdteWorkDate is selected.
    ''' </summary>
    Protected Function DayDD() As String
        Dim i As Date
        Dim iDayOfWeek As Short
        Dim sb As New StringBuilder
        i = mdteStartDate
        While i <= mdteEndDate
            iDayOfWeek = CShort(i.DayOfWeek)
            sb.Append("<option value='" & i.ToShortDateString & "'>" & u.ToLocalDate(i.ToShortDateString, -1) & " " & DayOfWeekName(iDayOfWeek) & "</option>")
            i = i.AddDays(1)
        End While
        Return u.DDSetSelected(sb.ToString, mdteWorkDate)
    End Function
    ''' <summary>
    ''' Uses .NET DayOfWeek numbering, where Sunday is 0 and Saturday is 6.
    ''' </summary>
    Private Function DayOfWeekName(ByVal Day As Short) As String
        Select Case Day

            Case 1
                DayOfWeekName = "Mon"
            Case 2
                DayOfWeekName = "Tue"
            Case 3
                DayOfWeekName = "Wed"
            Case 4
                DayOfWeekName = "Thur"
            Case 5
                DayOfWeekName = "Fri"
            Case 6
                DayOfWeekName = "Sat"
            Case 0
                DayOfWeekName = "Sun"
        End Select
    End Function
    ''' <summary>
    ''' Refuses when any task on the sheet is complete and the user lacks rights to change completed
    ''' tasks; otherwise the actual deletion happens on deletetimesheet.aspx.
    ''' </summary>
    Private Sub DeleteTimeSheet()
        Dim lRetVal As Integer
        lRetVal = f.ValidTaskPercentCompleteDeleteHeader("tTimeSheet", mlTimeSheetKey, s.UserKey, -1)
        If lRetVal = -1 Then
            u.ErrorAdd("A task is 100% complete and you do not have the rights to change completed tasks.")
        End If
        If u.ErrorCount <> 0 Then Exit Sub

        Response.Redirect(u.BuildLink("deletetimesheet.aspx", "LinkSource=" & miLinkSource & "&TimeSheetKey=" & mlTimeSheetKey & "&LinkDetailSource=1", False))

    End Sub
    ''' <summary>
    ''' ReturnPage brings the user back to this page after the copy.
    ''' </summary>
    Private Sub CopyTimeSheet()
        Response.Redirect(u.BuildLink("copytimesheet.aspx", "ReturnPage=singleentry.aspx&LinkSource=" & miLinkSource & "&CopyTimeSheetKey=" & mlTimeSheetKey & "&LinkDetailSource=1", False))

    End Sub
    ''' <summary>
    ''' The weekly grid report is used only when the sheet period is 2 and grid printing is on;
    ''' every other combination prints the standard time sheet.
    ''' </summary>
    Private Sub Print()
        AddParam("TimeSheetKey", CStr(mlTimeSheetKey))
        If miTimeSheetPeriod = 2 And miPrintAsGrid = 1 Then
            RunReport("rptTimeSheetWeek")
        Else
            RunReport("rptTimeSheet")
        End If
    End Sub
    ''' <summary>
    ''' Always uses the weekly report and passes ExportType 4 with the sheet key.
    ''' </summary>
    Private Sub Excel()
        AddParam("TimeSheetKey", CStr(mlTimeSheetKey))
        AddParam("ExportType", CStr(4))
        RunReport("rptTimeSheetWeek")
    End Sub

    ''' <summary>
    ''' Sets status 2, then emails the approver. Mail is sent only when the EmailTimeSubmittal
    ''' preference is on, the approver address is valid and differs from the owner's. The sender
    ''' falls back to the system address when the owner has none.
    ''' </summary>
    Private Sub SubmitForApproval()
        d.RemoveParameters(False)
        d.AddParameter("@Approver", s.UserKey, 0, 0)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlTimeSheetKey)
        d.AddParameter("@Status", 2, 0, 0)
        d.ExecNonQuery("sptTimeSheetUpdateStatus")


        ' A blank preference becomes 0, which converts to False.
        Dim bSendEmail As Boolean = u.OverrideBlank(f.GetPreference(s.CompanyKey, "EmailTimeSubmittal"), 0, "")

        If u.ValidateEMail(msApproverEmail, "") And msApproverEmail <> msUserEmail And bSendEmail Then

            With New GALTEVIO.Framework.SMTP(s, Nothing)
                .Body = "A timesheet has been submitted for your approval by " & s.UserName
                .From = u.OverrideBlank(msUserEmail, s.SystemEmail("system@mailhost.example"))
                .Subject = "A timesheet has been submitted for your approval"
                .AddTo(msApproverEmail, "")
                .SendMail("", "", 0)
            End With

        End If

        ' Reloaded so miStatus and the header fields are current when Page_Load builds the
        ' buttons.
        GetTimeSheetData()
    End Sub
    ''' <summary>
    ''' Sets status 4 and updates miStatus directly, so the button logic in Page_Load sees the new
    ''' status without a reload.
    ''' </summary>
    Private Sub Approve()
        d.RemoveParameters(False)
        d.AddParameter("@Approver", s.UserKey, 0, 0)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlTimeSheetKey)
        d.AddParameter("@Status", 4, 0, 0)
        d.ExecNonQuery("sptTimeSheetUpdateStatus")

        miStatus = 4

    End Sub
    ''' <summary>
    ''' Sets status 3 and, when the owner's address is valid, mails a body built from
    ''' emailtimesheet.aspx with Action=3. The sender falls back to the system address when there is
    ''' no approver address. If the body cannot be built, an error message is added instead.
    ''' </summary>
    Private Sub Reject()
        d.RemoveParameters(False)
        d.AddParameter("@Approver", s.UserKey, 0, 0)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlTimeSheetKey)
        d.AddParameter("@Status", 3, 0, 0)
        d.ExecNonQuery("sptTimeSheetUpdateStatus")

        If u.ValidateEMail(msUserEmail, "") Then
            With New GALTEVIO.Framework.SMTP(s, Nothing)
                If .GetBodyFromPage(s.CompanyKey, "time", u.BuildLink("emailtimesheet.aspx", "Action=3&CompanyKey=" & s.CompanyKey & "&UserKey=" & s.UserKey & "&TimeSheetKey=" & mlTimeSheetKey, False), False, True) Then
                    .From = u.OverrideBlank(msApproverEmail, s.SystemEmail("system@mailhost.example"))
                    .Subject = "Your time sheet has been rejected"
                    .AddTo(msUserEmail, "")
                    .SendMail("", "", 0)
                Else
                    u.ErrorAdd("There was a problem sending the email")
                End If
            End With
        End If
        miStatus = 3
    End Sub

    ''' <summary>
    ''' Returns an approved sheet to status 1, which reopens it for the owner's edits and
    ''' submission.
    ''' </summary>
    Private Sub Unapprove()
        d.RemoveParameters(False)
        d.AddParameter("@Approver", s.UserKey, 0, 0)
        d.AddParameter("@TimeSheetKey", SqlDbType.Int, mlTimeSheetKey)
        d.AddParameter("@Status", 1, 0, 0)
        d.ExecNonQuery("sptTimeSheetUpdateStatus")

        miStatus = 1
    End Sub
End Class
End Namespace
