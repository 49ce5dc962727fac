' Serves the admin page for adding, editing and deleting one master task. It also edits the task's
' custom fields, lists its tracking rows and pushes it out to tasks. Page_Load drives each
' request: a first load either blanks the fields or fills them with GetData, while a postback
' rebuilds them with ReadForm and runs the posted command. The Protected fields carry the task
' between these steps and out to the markup. Hidden fields written at the end of Page_Load carry
' mode and keys into the next postback. Custom fields live in moCF, which LoadCF must point at a
' field set before anything renders or saves.
Option Strict Off
Option Explicit On

Imports GALTEVIO.Framework

Namespace Admin
Public Class mastertask_summary
	Inherits Framework.Page
	'************************************************************************************
	'Modification History:
	'2/16/06 - Allow New 
	'4/17/08 - Add CF to Style
	'5/6/12 - Hourly Rate changed to money
	'************************************************************************************
    Protected mlMasterTaskKey As Long
	''' <summary>
	''' Owning company; both ClearForm and ReadForm take it from the session rather than from the
	''' posted form.
	''' </summary>
	Protected mlCompanyKey As Long
	Protected msTaskID As String
	Protected msTaskName As String
	Protected msDescription As String
	''' <summary>
	''' Held as a Double and rounded to 2 places on read, but sent to the database as a Money
	''' parameter.
	''' </summary>
	Protected mcHourlyRate As Double
	Protected mdMarkup As Double
    Protected mdIOCommission As Double
    Protected mdBCCommission As Double
    Protected miShowDescOnEst As Integer
    Protected miTaxable As Integer
    Protected miTaxable2 As Integer
    Protected mlWorkTypeKey As Long
	Protected miScheduleTask As Integer
	Protected miHideFromClient As Integer
	Protected miActive As Integer
    ''' <summary>
    ''' Task type 1 is the default for new tasks; Page_Load uses it to decide whether the tracking
    ''' list is bound in add mode.
    ''' </summary>
    Protected miTaskType As Integer
	Protected mlTaskAssignmentTypeKey As Long
	Protected msTaskAssignmentType As String
	''' <summary>
	''' Key of this task's stored custom field record; 0 means none has been saved yet, and LoadCF
	''' then falls back to mlFieldSetKey.
	''' </summary>
	Protected mlCustomFieldKey As Long
	''' <summary>
	''' Field set that new custom fields are built from, taken from the task assignment type; it is
	''' kept in a hidden field across postbacks.
	''' </summary>
	Protected mlFieldSetKey As Long
    ''' <summary>
    ''' Custom field editor shared by LoadCF, ValidateForm, UpdateCF and Delete; ClearForm swaps in
    ''' a fresh instance, so LoadCF resets its Session every time.
    ''' </summary>
    Protected moCF As New Framework.Controls.CustomFields
	Protected msCustomFields As String
    Protected miAllowAnyone As Short
    Protected miPriority As Integer
    Protected mlPlanDuration As Long
    Protected miWorkAnyDay As Integer
    Protected miPercCompSeparate As Integer
    Protected miTrackBudget As Integer
    Protected mlSummaryMasterTaskKey As Long
    Protected mlWorkorder As Long

    ''' <summary>
    ''' Grid filled by GetList with the tracking rows of this master task.
    ''' </summary>
    Protected PageList As Framework.Controls.DataGrid

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
	Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

	Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		InitPage("adminsetup_globaloptions", "")
		msListingPage = "mastertask.aspx"
        moCF.Session = s
		' The task key always comes from the query string, never from the posted form; 0 means a
		' new task.
		mlMasterTaskKey = u.OverrideBlank(QS("MasterTaskKey", False), 0, "")
			If Not IsPostBack Then
				If mlMasterTaskKey = 0 Then
					ClearForm()
					mbAddMode = True
				Else
					GetData()
					mbAddMode = False

				End If
			Else
				' Posted values are read and the custom field editor loaded before the command
				' runs, because Save validates and writes through moCF.
				ReadForm()
                LoadCF()

				Select Case msCommandButton
					Case "Save"
						' mbAddMode here is the value ReadForm took from the AddMode hidden field,
						' so it reflects the mode of the previous render.
						If mbAddMode Then
							Insert()
						Else
							Update()
                        End If
                        ' Custom fields are saved only when the task save raised no error; after
                        ' Insert this also guarantees mlMasterTaskKey holds the new key that
                        ' UpdateCF writes back.
                        If u.ErrorCount = 0 Then
                            UpdateCF()
                        End If
                    Case "New"
                        ClearForm()
                        mbAddMode = True
                    Case "Cancel"
                        Cancel()
                    Case "Delete"
                        Delete()
                    Case "Assign"
                        Assign()
                    Case "UpdateTasks"
                        UpdateTasks()
                    Case "ChangeAssignmentType"
                        SetDefaultFS()
                    ' Any other command value, including an empty one, runs Update.
                    Case Else
                        Update()
                End Select
            End If

            ' Loaded again after the command because Save, New or ChangeAssignmentType may have
            ' changed mlCustomFieldKey, mlFieldSetKey or replaced moCF. For example, after
            ' ChangeAssignmentType to a type whose field set is 12, with no custom record yet,
            ' this call shows field set 12.
            LoadCF()
            msCustomFields = moCF.RenderForInput(False)

            ' A type 1 task in add mode has no key yet, so its list is skipped; every other task
            ' type binds the list even in add mode.
            If miTaskType = 1 Then
                If Not mbAddMode Then
                    GetList()
                End If
            Else
                GetList()
            End If

            With ctlFormTabs
                .Theme = CType(mlTheme, Short)
                .CCSection = Framework.Controls.CCSection.Admin
                .AddCrumb("Master Tasks", "mastertask.aspx")
                .AddCrumb("Edit Task", "")
                ' Tabs and actions that need an existing key, such as Assign and UpdateTasks,
                ' appear only once the task has been saved.
                If Not mbAddMode Then
                    .AddSelectedTab("Task", 80)
                    .AddTab("Detail Tasks", u.BuildLink("mastertask_detail.aspx", "SummaryMasterTaskKey=" & mlMasterTaskKey, False), 80, False)
                    .AddAction("Assign to Tasks", "Submit('Assign');", "#")
                    .AddAction("Update Tasks", "Submit('UpdateTasks');", "#")
                End If
            End With

            With ctlFormButtons
                .AddStandardButtons(mbAddMode, False)
            End With

            AddSecondButton()

            ' These hidden fields round-trip state that ReadForm reads back on the next postback;
            ' MasterTaskKey is written too, though Page_Load takes the key from the query string.
            AddField("AddMode", mbAddMode)
            AddField("MasterTaskKey", mlMasterTaskKey)
            AddField("CustomFieldKey", mlCustomFieldKey)
            AddField("FieldSetKey", mlFieldSetKey)
            AddField("TaskType", miTaskType)
            AddField("TaskAssignmentType", msTaskAssignmentType)
            AddField("SummaryMasterTaskKey", mlSummaryMasterTaskKey)
            AddField("Workorder", mlWorkorder)

        End Sub
    ''' <summary>
    ''' Resets every field to the defaults of a new task: scheduled, active, budget tracked, task
    ''' type 1 and priority 2 (Medium in PriorityDD). It also drops any custom field state by
    ''' replacing moCF.
    ''' </summary>
    Private Sub ClearForm()
		mlMasterTaskKey = 0
		mlCompanyKey = s.CompanyKey
		msTaskID = ""
		msTaskName = ""
		msDescription = ""
		mcHourlyRate = 0
		mdMarkup = 0
        mdIOCommission = 0
        mdBCCommission = 0
        miShowDescOnEst = 0
        miTaxable = 0
        miTaxable2 = 0
        mlWorkTypeKey = 0
		miScheduleTask = 1
		miHideFromClient = 0
		miActive = 1
        mlSummaryMasterTaskKey = 0
        mlWorkorder = 0
        miTrackBudget = 1
        miTaskType = 1
        mlPlanDuration = 0
        miWorkAnyDay = 0
        miPercCompSeparate = 0
        miAllowAnyone = 0
		msTaskAssignmentType = ""
		mlTaskAssignmentTypeKey = 0
		mlCustomFieldKey = 0
		mlFieldSetKey = 0
        moCF = New Framework.Controls.CustomFields
        miPriority = 2
    End Sub
    ''' <summary>
    ''' Rebuilds the fields from the posted form. Blank entries fall back to the second argument, so
    ''' Priority becomes 2, TaskType 1 and all other flags and keys 0. Money and percent values are
    ''' rounded to 2 and 4 places, with the message used when the text is not a number.
    ''' </summary>
    Private Sub ReadForm()

		' Sets the posted command, defaulting to "Save", before Page_Load's Select Case reads
		' msCommandButton.
		GetButton("Save", "CommandButton")
		mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
		mlCompanyKey = s.CompanyKey
		msTaskID = u.OverrideBlank(Request.Form("TaskID"))
		msTaskName = u.OverrideBlank(Request.Form("TaskName"))
		msDescription = u.OverrideBlank(Request.Form("Description"))
		mcHourlyRate = u.OverrideBlank(Request.Form("HourlyRate"), 0, "The Hourly Rate is not a valid number", 2)
		mdMarkup = u.OverrideBlank(Request.Form("Markup"), 0, "The Markup is not a valid number", 4)
		mdIOCommission = u.OverrideBlank(Request.Form("IOCommission"), 0, "The Insertion Order Commission is not a valid number", 4)
		mdBCCommission = u.OverrideBlank(Request.Form("BCCommission"), 0, "The Broadcast Order Commission is not a valid number", 4)
        miShowDescOnEst = u.OverrideBlank(Request.Form("ShowDescOnEst"), 0, "")
        miTaxable = u.OverrideBlank(Request.Form("Taxable"), 0, "")
        miTaxable2 = u.OverrideBlank(Request.Form("Taxable2"), 0, "")
        mlWorkTypeKey = u.OverrideBlank(Request.Form("WorkTypeKey"), 0, "")
		miScheduleTask = u.OverrideBlank(Request.Form("ScheduleTask"), 0, "")
		miHideFromClient = u.OverrideBlank(Request.Form("HideFromClient"), 0, "")
        miActive = u.OverrideBlank(Request.Form("Active"), 0, "")
        miAllowAnyone = u.OverrideBlank(Request.Form("AllowAnyone"), 0, "")
        mlPlanDuration = u.OverrideBlank(Request.Form("PlanDuration"), 0, "")
        miWorkAnyDay = u.OverrideBlank(Request.Form("WorkAnyDay"), 0, "")
        miPercCompSeparate = u.OverrideBlank(Request.Form("PercCompSeparate"), 0, "")
        miTrackBudget = u.OverrideBlank(Request.Form("TrackBudget"), 0, "")
		msTaskAssignmentType = u.OverrideBlank(Request.Form("TaskAssignmentType"))
		mlTaskAssignmentTypeKey = u.OverrideBlank(Request.Form("TaskAssignmentTypeKey"), 0, "")
		mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0, "")
        mlFieldSetKey = u.OverrideBlank(Request.Form("FieldSetKey"), 0, "")
        miPriority = u.OverrideBlank(Request.Form("Priority"), 2, "")
        miTaskType = u.OverrideBlank(Request.Form("TaskType"), 1, "")
        mlSummaryMasterTaskKey = u.OverrideBlank(Request.Form("SummaryMasterTaskKey"), 0, "")
        mlWorkorder = u.OverrideBlank(Request.Form("Workorder"), 0, "")

    End Sub

	''' <summary>
	''' Returns True only when u.ErrorCount is 0 at the end, so an error counted earlier in the
	''' request, for example one recorded while reading the form, also blocks the save.
	''' </summary>
	Private Function ValidateForm() As Boolean

		u.Required(msTaskID, "A Task ID is required")
		u.Required(msTaskName, "A Task Name is required")

		If mlPlanDuration < 0 Then
			AppendError("The duration cannot be less than 0")
		End If
		If mcHourlyRate < 0 Then
			AppendError("The hourly rate cannot be negative")
		End If
        ' Custom field input is read and checked here, so a bad custom value stops the task itself
        ' from being inserted or updated.
        moCF.ReadFromForm()
        moCF.Validate()
        If Not moCF.Validated Then
            u.ErrorAdd(moCF.ErrorString)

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
    ''' Loads the task by key into the fields; if no row comes back the fields keep their current
    ''' values. TaskType falls back to 1 and Priority to 2 when the stored value is null.
    ''' </summary>
    Private Sub GetData()

        d.RemoveParameters(False)

        d.AddParameter("@MasterTaskKey", SqlDbType.Int, 16, mlMasterTaskKey, 0, 0)

        row = d.ExecuteDataRow("sptMasterTaskGet")

		If d.Populated Then
			mlMasterTaskKey = u.OverrideNull(row("MasterTaskKey"), 0)
			mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
			msTaskID = u.OverrideNull(row("TaskID"))
			msTaskName = u.OverrideNull(row("TaskName"))
			msDescription = u.OverrideNull(row("Description"))
			mcHourlyRate = u.OverrideNull(row("HourlyRate"), 0, 2)
            mdMarkup = u.OverrideNull(row("Markup"), 0, 4)
            mdIOCommission = u.OverrideNull(row("IOCommission"), 0, 4)
            mdBCCommission = u.OverrideNull(row("BCCommission"), 0, 4)
            miShowDescOnEst = u.OverrideNull(row("ShowDescOnEst"), 0)
            miTaxable = u.OverrideNull(row("Taxable"), 0)
            miTaxable2 = u.OverrideNull(row("Taxable2"), 0)
            mlWorkTypeKey = u.OverrideNull(row("WorkTypeKey"), 0)
            miScheduleTask = u.OverrideNull(row("ScheduleTask"), 0)
            miHideFromClient = u.OverrideNull(row("HideFromClient"), 0)
            miActive = u.OverrideNull(row("Active"), 0)
            miTaskType = u.OverrideNull(row("TaskType"), 1)
            mlPlanDuration = u.OverrideNull(row("PlanDuration"), 0)
            miWorkAnyDay = u.OverrideNull(row("WorkAnyDay"), 0)
            miPercCompSeparate = u.OverrideNull(row("PercCompSeparate"), 0)
            miTrackBudget = u.OverrideNull(row("TrackBudget"), 0)
            miAllowAnyone = u.OverrideNull(row("AllowAnyone"), 0)
            msTaskAssignmentType = u.OverrideNull(row("TaskAssignmentType"))
			mlTaskAssignmentTypeKey = u.OverrideNull(row("TaskAssignmentTypeKey"), 0)
			mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
            miPriority = u.OverrideNull(row("Priority"), 2)
            mlSummaryMasterTaskKey = u.OverrideNull(row("SummaryMasterTaskKey"), 0)
            mlWorkorder = u.OverrideNull(row("Workorder"), 0)
		
        End If

	End Sub

    ''' <summary>
    ''' Saves the current fields over the stored task after validation. On success it reloads the
    ''' row, so the page shows what was stored, and refreshes the master task list.
    ''' </summary>
    Private Sub Update()

        If ValidateForm() Then

			d.RemoveParameters(False)

			d.AddParameter("@MasterTaskKey", SqlDbType.Int, 16, u.DBValue(mlMasterTaskKey), 0, 0)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
			d.AddParameter("@TaskID", SqlDbType.VarChar, 30, u.DBValue(msTaskID), 0, 0)
			d.AddParameter("@TaskName", SqlDbType.VarChar, 300, u.DBValue(msTaskName), 0, 0)
			d.AddParameter("@Description", SqlDbType.VarChar, 4000, u.DBValue(msDescription), 0, 0)
            d.AddParameter("@HourlyRate", SqlDbType.Money, 16, u.DBValue(mcHourlyRate), 0, 0)
            d.AddParameterDec("@Markup", mdMarkup)
            d.AddParameterDec("@IOCommission", mdIOCommission)
            d.AddParameterDec("@BCCommission", mdBCCommission)
            d.AddParameter("@ShowDescOnEst", SqlDbType.TinyInt, 16, u.DBValue(miShowDescOnEst), 0, 0)
            d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(miTaxable), 0, 0)
            d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(miTaxable2), 0, 0)
            d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, u.DBValue(mlWorkTypeKey, 0), 0, 0)
            d.AddParameter("@ScheduleTask", SqlDbType.TinyInt, 16, u.DBValue(miScheduleTask), 0, 0)
            ' @MoneyTask and @TrackBudget are both sent miTrackBudget.
            d.AddParameter("@MoneyTask", SqlDbType.TinyInt, 16, miTrackBudget, 0, 0)
            d.AddParameter("@HideFromClient", SqlDbType.TinyInt, 16, u.DBValue(miHideFromClient), 0, 0)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)
            d.AddParameter("@TaskType", SqlDbType.SmallInt, 16, u.DBValue(miTaskType), 0, 0)
            d.AddParameter("@PlanDuration", SqlDbType.Int, 16, u.DBValue(mlPlanDuration), 0, 0)
            d.AddParameter("@TrackBudget", SqlDbType.TinyInt, 16, miTrackBudget, 0, 0)
            d.AddParameter("@AllowAnyone", SqlDbType.TinyInt, 16, u.DBValue(miAllowAnyone), 0, 0)
            d.AddParameter("@WorkAnyDay", SqlDbType.TinyInt, 16, u.DBValue(miWorkAnyDay), 0, 0)
            d.AddParameter("@PercCompSeparate", SqlDbType.TinyInt, 16, u.DBValue(miPercCompSeparate), 0, 0)
            d.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, 16, u.DBValue(mlTaskAssignmentTypeKey, 0), 0, 0)
            d.AddParameter("@Priority", SqlDbType.SmallInt, 16, u.DBValue(miPriority), 0, 0)
            d.AddParameter("@WorkOrder", SqlDbType.Int, 16, u.DBValue(mlWorkorder), 0, 0)
            d.AddParameter("@SummaryMasterTaskKey", SqlDbType.Int, 16, u.DBValue(mlSummaryMasterTaskKey), 0, 0)
            d.ExecNonQuery("sptMasterTaskUpdate")

			' A negative return value signals failure: -1 means the Task ID is already used, and
			' any other negative value gets the generic message.
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
						Case -1
							u.ErrorAdd("This Task ID already exists")
						Case Else
							u.ErrorAdd("This value could not be updated")
					End Select
			Else
				mbAddMode = False
                ctlFormButtons.Updated()
				GetData()
                AddRefreshListScript(LIST_tMasterTask)
                
            End If
        End If

    End Sub

    Private Sub Insert()

		If ValidateForm() Then

			d.RemoveParameters(False)

			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
			d.AddParameter("@TaskID", SqlDbType.VarChar, 30, u.DBValue(msTaskID), 0, 0)
			d.AddParameter("@TaskName", SqlDbType.VarChar, 300, u.DBValue(msTaskName), 0, 0)
			d.AddParameter("@Description", SqlDbType.VarChar, 4000, u.DBValue(msDescription), 0, 0)
            d.AddParameter("@HourlyRate", SqlDbType.Money, 16, u.DBValue(mcHourlyRate), 0, 0)
            d.AddParameterDec("@Markup", mdMarkup)
            d.AddParameterDec("@IOCommission", mdIOCommission)
            d.AddParameterDec("@BCCommission", mdBCCommission)
            d.AddParameter("@ShowDescOnEst", SqlDbType.TinyInt, 16, u.DBValue(miShowDescOnEst), 0, 0)
            d.AddParameter("@Taxable", SqlDbType.TinyInt, 16, u.DBValue(miTaxable), 0, 0)
            d.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, u.DBValue(miTaxable2), 0, 0)
            d.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, u.DBValue(mlWorkTypeKey, 0), 0, 0)
            d.AddParameter("@ScheduleTask", SqlDbType.TinyInt, 16, u.DBValue(miScheduleTask), 0, 0)
            d.AddParameter("@MoneyTask", SqlDbType.TinyInt, 16, miTrackBudget, 0, 0)
            d.AddParameter("@HideFromClient", SqlDbType.TinyInt, 16, u.DBValue(miHideFromClient), 0, 0)
            d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)
            d.AddParameter("@TaskType", SqlDbType.SmallInt, 16, u.DBValue(miTaskType), 0, 0)
            d.AddParameter("@PlanDuration", SqlDbType.Int, 16, u.DBValue(mlPlanDuration), 0, 0)
            d.AddParameter("@TrackBudget", SqlDbType.TinyInt, 16, miTrackBudget, 0, 0)
            d.AddParameter("@AllowAnyone", SqlDbType.TinyInt, 16, u.DBValue(miAllowAnyone), 0, 0)
            d.AddParameter("@WorkAnyDay", SqlDbType.TinyInt, 16, u.DBValue(miWorkAnyDay), 0, 0)
            d.AddParameter("@PercCompSeparate", SqlDbType.TinyInt, 16, u.DBValue(miPercCompSeparate), 0, 0)
            d.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, 16, u.DBValue(mlTaskAssignmentTypeKey, 0), 0, 0)
            d.AddParameter("@Priority", SqlDbType.SmallInt, 16, u.DBValue(miPriority), 0, 0)
            d.AddParameter("@WorkOrder", SqlDbType.Int, 16, u.DBValue(mlWorkorder), 0, 0)
            d.AddParameter("@SummaryMasterTaskKey", SqlDbType.Int, 16, u.DBValue(mlSummaryMasterTaskKey), 0, 0)
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptMasterTaskInsert")
			' Return codes are checked only when the call itself raised no data error.
			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					Select Case d.ReturnValue
					   Case -1
							u.ErrorAdd("This Task ID already exists")
						Case Else
							u.ErrorAdd("This value could not be added")
					End Select
					' Staying in add mode on failure makes the next Save try the insert again
					' instead of updating key 0.
					mbAddMode = True
				Else
					' The new key must be set before GetData and before Page_Load calls UpdateCF,
					' since both use mlMasterTaskKey.
					mlMasterTaskKey = d.GetIdentity("@oIdentity")
					mbAddMode = False
                    ctlFormButtons.Added()
                    GetData()
                    AddRefreshListScript(LIST_tMasterTask)

				End If
			End If

		End If

	End Sub

	''' <summary>
	''' Deletes the task by key. The procedure refuses with -1 when tasks use the master task and -2
	''' when detail master tasks point to it; any other negative value adds no message. On success
	''' the custom field record goes too and the browser goes back to the listing page.
	''' </summary>
	Private Sub Delete()

		d.RemoveParameters(False)

		d.AddParameter("@MasterTaskKey", SqlDbType.Int, 16, mlMasterTaskKey, 0, 0)

		d.ExecNonQuery("sptMasterTaskDelete")

		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					u.ErrorAdd("This value could not be deleted because it is associated with tasks")
				End If
				If d.ReturnValue = -2 Then
					u.ErrorAdd("This value could not be deleted because it is associated with detail master tasks")
				End If
				mbAddMode = False
			Else
                moCF.Delete(mlCustomFieldKey)
                AddRefreshListScript(LIST_tMasterTask)
                Response.Redirect(msListingPage)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Binds the tracking rows of this master task to PageList in the current theme.
    ''' </summary>
    Protected Sub GetList()

        d.RemoveParameters(False)

        d.AddParameter("@MasterTaskKey", mlMasterTaskKey, 0, 0)
        PageList.DataSource = d.ExecuteDataView("sptMasterTaskTrackingGetList")
        PageList.Theme = mlTheme
        PageList.DataBind()


    End Sub

    ''' <summary>
    ''' Runs the assignment procedure and treats its return value as the number of tasks touched; a
    ''' return of 5 shows "( Master Task Assigned to 5 Tasks )".
    ''' </summary>
    Private Sub Assign()

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		d.AddParameter("@MasterTaskKey", mlMasterTaskKey, 0, 0)
		d.ExecNonQuery("sptMasterTaskAssignToTasks")
		ctlFormButtons.StatusMsg = "( Master Task Assigned to " & d.ReturnValue & " Tasks )"

	End Sub

	''' <summary>
	''' Pushes this master task's settings to its tasks through the stored procedure; the status
	''' message is set without checking any result.
	''' </summary>
	Private Sub UpdateTasks()

		d.RemoveParameters(False)
		d.AddParameter("@MasterTaskKey", mlMasterTaskKey, 0, 0)
		d.ExecNonQuery("sptMasterTaskUpdateTasks")
		ctlFormButtons.StatusMsg = "( Tasks Updated )"

	End Sub

	''' <summary>
	''' Runs when the assignment type changes: it copies the type's name and default field set, or
	''' clears the field set when no type is chosen. The LoadCF call later in Page_Load then uses
	''' the new field set if the task has no custom record yet.
	''' </summary>
	Private Sub SetDefaultFS()
		If mlTaskAssignmentTypeKey > 0 Then
			d.RemoveParameters(False)
			d.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, mlTaskAssignmentTypeKey)
			Dim oRow As DataRow = d.ExecuteDataRow("sptTaskAssignmentTypeGet")
			If d.Populated Then
				msTaskAssignmentType = u.OverrideNull(oRow("TaskAssignmentType"))
				mlFieldSetKey = u.OverrideNull(oRow("FieldSetKey"), 0)
            End If
        Else
            mlFieldSetKey = 0
        End If
    End Sub

    ''' <summary>
    ''' Picks which custom fields moCF loads. A saved custom record is used when one exists.
    ''' Otherwise a first load looks up the assignment type's field set, and a postback uses the
    ''' field set from the hidden field. When no type is chosen on a first load, mlFieldSetKey is
    ''' set to 0 but moCF.FieldSetKey is left untouched.
    ''' </summary>
    Private Sub LoadCF()

        moCF.Session = s
        If mlCustomFieldKey = 0 Then
            If Not IsPostBack Then
                If mlTaskAssignmentTypeKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, mlTaskAssignmentTypeKey)
                    Dim oRow As DataRow = d.ExecuteDataRow("sptTaskAssignmentTypeGet")
                    If d.Populated Then
                        mlFieldSetKey = u.OverrideNull(oRow("FieldSetKey"), 0)
                        moCF.FieldSetKey = mlFieldSetKey
                    End If
                Else
                    mlFieldSetKey = 0
                End If
            Else
                moCF.FieldSetKey = mlFieldSetKey
            End If
        Else
            moCF.ObjectFieldSetKey = mlCustomFieldKey
        End If
        moCF.GetData()
    End Sub

    ''' <summary>
    ''' Saves custom field input and links a newly created custom record to the task.
    ''' </summary>
    Private Sub UpdateCF()

        ' Whether the record is new must be noted before UpdateFromForm, since that call can set
        ' the ObjectFieldSetKey read next.
        Dim bNew As Boolean
        If mlCustomFieldKey = 0 Then
            bNew = True
        End If
        If moCF.UpdateFromForm(False, True) Then
            mlCustomFieldKey = moCF.ObjectFieldSetKey
			If bNew Then
				d.RemoveParameters(False)
				' The key is stored on the master task only the first time, so later saves reuse
				' the same custom record; both values are Longs joined into the statement text.
				d.ExecNonQuery(CommandType.Text, "Update tMasterTask Set CustomFieldKey = " & mlCustomFieldKey & " Where MasterTaskKey = " & mlMasterTaskKey, True)
			End If
		Else
			' A failed custom field save is reported as a page error; the task save that ran
			' before it stays in place.
			AppendError(moCF.ErrorString)
		End If

    End Sub


    ''' <summary>
    ''' Builds the work type options from the company's active work types plus the current key, then
    ''' marks the current work type as selected.
    ''' </summary>
    Protected Function BillingItemDD() As String
        Dim oDV As DataView
        Dim sOut As String

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
        d.AddParameter("@WorkTypeKey", u.DBValue(mlWorkTypeKey, 0), 0, 0)
        d.AddParameter("@Active", 1, 0, 0)
        oDV = d.ExecuteDataView("sptWorkTypeGetList")

        sOut = u.DDBuildDropDown(oDV, "WorkTypeName", "WorkTypeKey", "", "")
        sOut = u.DDSetSelected(sOut, mlWorkTypeKey)

        Return sOut

    End Function

    ''' <summary>
    ''' Builds the assignment type options from the active list plus the current key and marks the
    ''' current one as selected; the result goes out through the function name.
    ''' </summary>
    Public Function GetAssignmentTypeDD() As String

        Dim iDV As DataView

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
        d.AddParameter("@TaskAssignmentTypeKey", mlTaskAssignmentTypeKey, 0, 0)
        iDV = d.ExecuteDataView("sptTaskAssignmentTypeGetActiveList")
        GetAssignmentTypeDD = u.DDBuildDropDown(iDV, "TaskAssignmentType", "TaskAssignmentTypeKey", "", "")
        GetAssignmentTypeDD = u.DDSetSelected(GetAssignmentTypeDD, mlTaskAssignmentTypeKey)

    End Function
    ''' <summary>
    ''' Fixed list in which a lower value means a higher priority: 1 is High, 2 Medium and 3 Low.
    ''' With the default miPriority of 2, the Medium option is the one marked selected.
    ''' </summary>
    Protected Function PriorityDD() As String

        Dim sOut As String
        sOut = "<option value='3'>Low</option><option value='2'>Medium</option><option value='1'>High</option>"
        Return u.DDSetSelected(sOut, miPriority)

    End Function


End Class
End Namespace
