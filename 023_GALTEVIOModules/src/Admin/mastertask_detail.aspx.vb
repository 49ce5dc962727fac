' Runs the admin page that adds, edits and deletes the detail master tasks under one summary
' master task, whose key must arrive in the query string. Page_Load reads posted fields into the
' page fields through ReadForm, sends the posted command to Insert, Update, Delete, Assign,
' UpdateTasks or SetDefaultFS, and then renders the custom fields and the detail list. State
' survives between posts only through hidden fields written at the end of Page_Load, such as the
' add-mode flag and the task, custom field and field set keys. Custom fields are kept in moCF,
' which LoadCF must set up before they are read, validated, saved or rendered.
Imports GALTEVIO.Framework.Controls
Imports GALTEVIO.Framework

Namespace Admin

Public Class mastertask_detail
	Inherits GALTEVIO.Framework.Page

	''' <summary>
	''' Key of the detail task being edited; 0 means a new task is being added.
	''' </summary>
	Protected mlMasterTaskKey As Long
	Protected mlCompanyKey As Long
	Protected msTaskName As String
	Protected msDescription As String
	''' <summary>
	''' Rounded to 2 decimals in ReadForm and GetData, while markup and the two commissions are
	''' rounded to 4.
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
	''' Set to 2 by ClearForm and used as the default when the field or column is empty.
	''' </summary>
	Protected miTaskType As Integer
	Protected mlTaskAssignmentTypeKey As Long
	Protected msTaskAssignmentType As String
	''' <summary>
	''' Key of this task's saved custom field set; 0 until UpdateCF first saves one.
	''' </summary>
	Protected mlCustomFieldKey As Long
	''' <summary>
	''' Field set used to build custom fields for a task that has no saved set yet; it comes from
	''' the chosen assignment type.
	''' </summary>
	Protected mlFieldSetKey As Long
	''' <summary>
	''' Replaced with a new instance by ClearForm, so values from a saved task do not carry over
	''' into the next new one.
	''' </summary>
	Protected moCF As New Controls.CustomFields
	''' <summary>
	''' Custom field markup rendered for input at the end of Page_Load.
	''' </summary>
	Protected msCustomFields As String
	Protected miAllowAnyone As Int16
	Protected miPriority As Integer
	Protected mlPlanDuration As Long
	Protected miWorkAnyDay As Integer
	Protected miPercCompSeparate As Integer
	''' <summary>
	''' Parent summary task; every detail task is saved with it, and the list shows only its
	''' children.
	''' </summary>
	Protected mlSummaryMasterTaskKey As Long
	Protected mlWorkOrder As Long


	Protected PageList As GALTEVIO.Framework.Controls.DataGrid

#Region " Web Form Designer Generated Code "

	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Without a summary key there is no parent, so the user is sent back to the master task
		' list.
		DualModeQS = True
		InitPage("adminsetup_globaloptions", "")

		moCF.Session = s
		mlSummaryMasterTaskKey = u.OverrideBlank(QS("SummaryMasterTaskKey", False), 0, "")
		If mlSummaryMasterTaskKey = 0 Then
			Response.Redirect("mastertask.aspx")
		End If
		' The listing link points back to this same page with only the summary key, so Cancel and
		' a successful Delete land in add mode for a new detail task under the same summary.
		msListingPage = u.BuildLink("mastertask_detail.aspx", "SummaryMasterTaskKey=" & CStr(mlSummaryMasterTaskKey), False)

		mlMasterTaskKey = u.OverrideBlank(QS("MasterTaskKey", False), 0, "")

		' On the first request, a MasterTaskKey in the query string opens that task for editing;
		' otherwise the form starts empty in add mode.
		If Not IsPostBack Then
			If mlMasterTaskKey = 0 Then
				ClearForm()
				GetSummaryData()
				mbAddMode = True
			Else
				GetData()
				mbAddMode = False
			End If
		Else
			' Custom fields are loaded before the command runs, because ValidateForm and UpdateCF
			' read and save them through moCF.
			ReadForm()
			LoadCF()
			Select Case msCommandButton
				Case "Save"
					' mbAddMode was restored from the AddMode hidden field by ReadForm, so it
					' reflects what the page showed when the user pressed Save.
					If mbAddMode = True Then
						Insert()
					Else
						Update()
					End If
					' The custom field set is saved only after the task row exists, so that a new
					' task has a key that UpdateCF can link it to.
					If u.ErrorCount = 0 Then
						UpdateCF()
					End If
					' After a clean save the form resets for the next detail task instead of
					' staying on the saved one; on any error the entered values stay on screen.
					If u.ErrorCount = 0 Then
						ClearForm()
						GetSummaryData()
						mbAddMode = True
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
				' Any other command, including an empty one, is handled as a save of an existing
				' task that keeps the form on that task.
				Case Else
					Update()
			End Select
		End If

		' Loaded again because the command may have replaced moCF (ClearForm) or changed the field
		' set (SetDefaultFS).
		LoadCF()
		msCustomFields = moCF.RenderForInput(False)
		GetList()

		With ctlFormTabs
			.Theme = mlTheme
			.CCSection = CCSection.Admin
			.AddCrumb("Master Tasks", "mastertask.aspx")
			.AddCrumb("Edit Detail Tasks", "")
			.AddTab("Task", u.BuildLink("mastertask_summary.aspx", "MasterTaskKey=" & CStr(mlSummaryMasterTaskKey), False), 80, False)
			.AddSelectedTab("Detail Tasks", 80)

			' Assign and Update Tasks act on a saved task, so they are offered only when one is
			' being edited.
			If mbAddMode = False Then
				.AddAction("Assign to Tasks", "Submit('Assign');", "#")
				.AddAction("Update Tasks", "Submit('UpdateTasks');", "#")
			End If
		End With

		With ctlFormButtons
			.AddStandardButtons(mbAddMode, False)
		End With
		AddSecondButton()
		' These hidden fields carry state to the next post, where ReadForm reads them back.
		AddField("AddMode", CStr(mbAddMode))
		AddField("MasterTaskKey", CStr(mlMasterTaskKey))
		AddField("CustomFieldKey", CStr(mlCustomFieldKey))
		AddField("FieldSetKey", CStr(mlFieldSetKey))
		AddField("TaskType", CStr(miTaskType))
		AddField("TaskAssignmentType", msTaskAssignmentType)
		AddField("SummaryMasterTaskKey", CStr(mlSummaryMasterTaskKey))
	End Sub


	''' <summary>
	''' The defaults for a new detail task are scheduled, active, task type 2 and priority 2, which
	''' PriorityDD shows as Medium.
	''' </summary>
	Private Sub ClearForm()
		mlMasterTaskKey = 0
		mlCompanyKey = s.CompanyKey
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
		mlWorkOrder = 0
		miTaskType = 2
		mlPlanDuration = 0
		miWorkAnyDay = 0
		miPercCompSeparate = 0
		miAllowAnyone = 0
		msTaskAssignmentType = ""
		mlTaskAssignmentTypeKey = 0
		mlCustomFieldKey = 0
		mlFieldSetKey = 0
		moCF = New Controls.CustomFields
		miPriority = 2
	End Sub


	Private Sub ReadForm()
		' Save is passed here alongside the CommandButton field name for GetButton.
		GetButton("Save", "CommandButton")

		mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False, "")
		mlCompanyKey = s.CompanyKey
		msTaskName = u.OverrideBlank(Request.Form("TaskName"))
		msDescription = u.OverrideBlank(Request.Form("Description"))
		mcHourlyRate = u.OverrideBlank(Request.Form("HourlyRate"), 0, "The Hourly Rate is not a valid number", 2)
		mdMarkup = u.OverrideBlank(Request.Form("Markup"), 0, "The Markup is not a valid number", 4)
		mdIOCommission = u.OverrideBlank(Request.Form("IOCommission"), 0, "The Insertion Order Commission is not a valid number", 4)
		mdBCCommission = u.OverrideBlank(Request.Form("BCCommission"), 0, "The Broadcast Order Commission is not a valid number", 4)
		' Browsers post nothing for an unchecked box, so these flags take the 0 given for a
		' missing value.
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
		msTaskAssignmentType = u.OverrideBlank(Request.Form("TaskAssignmentType"))
		mlTaskAssignmentTypeKey = u.OverrideBlank(Request.Form("TaskAssignmentTypeKey"), 0, "")
		mlCustomFieldKey = u.OverrideBlank(Request.Form("CustomFieldKey"), 0, "")
		mlFieldSetKey = u.OverrideBlank(Request.Form("FieldSetKey"), 0, "")
		' Priority and task type use 2 as the default, matching ClearForm.
		miPriority = u.OverrideBlank(Request.Form("Priority"), 2, "")
		miTaskType = u.OverrideBlank(Request.Form("TaskType"), 2, "")
		mlSummaryMasterTaskKey = u.OverrideBlank(Request.Form("SummaryMasterTaskKey"), 0, "")
		mlWorkOrder = u.OverrideBlank(Request.Form("WorkOrder"), 0, "")
	End Sub


	''' <summary>
	''' Returns False if there are any errors at all, including number errors raised earlier in the
	''' same request by ReadForm, not only those added here.
	''' </summary>
	Private Function ValidateForm() As Boolean
		u.Required(msTaskName, "A Task Name is required")
		If mlPlanDuration < 0 Then
			AppendError("The duration cannot be less than 0")
		End If
		If mcHourlyRate < 0 Then
			AppendError("The hourly rate cannot be negative")
		End If
		' A negative work order is quietly set to 0 instead of being reported, unlike duration and
		' hourly rate.
		If mlWorkOrder < 0 Then
			mlWorkOrder = 0
		End If
		' Custom field input is read and checked here, so failing custom fields stop the task save
		' as well.
		moCF.ReadFromForm()
		moCF.Validate()
		If Not moCF.Validated Then
			u.ErrorAdd(moCF.ErrorString)
		End If
		If u.ErrorCount > 0 Then
			ValidateForm = False
		Else
			ValidateForm = True
		End If
	End Function


	Private Sub Cancel()
		Response.Redirect(msListingPage)
	End Sub


	''' <summary>
	''' Copies the stored task into the page fields; if no row comes back the fields keep their
	''' current values. The field set key is not read here, since a saved task uses its
	''' CustomFieldKey instead.
	''' </summary>
	Private Sub GetData()
		d.RemoveParameters(False)
		d.AddParameter("@MasterTaskKey", SqlDbType.Int, 16, mlMasterTaskKey, 0, 0)
		row = d.ExecuteDataRow("sptMasterTaskGet")

		If d.Populated Then
			mlMasterTaskKey = u.OverrideNull(row("MasterTaskKey"), 0)
			mlCompanyKey = u.OverrideNull(row("CompanyKey"), 0)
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
			miTaskType = u.OverrideNull(row("TaskType"), 2)
			mlPlanDuration = u.OverrideNull(row("PlanDuration"), 0)
			miWorkAnyDay = u.OverrideNull(row("WorkAnyDay"), 0)
			miPercCompSeparate = u.OverrideNull(row("PercCompSeparate"), 0)
			miAllowAnyone = u.OverrideNull(row("AllowAnyone"), 0)
			msTaskAssignmentType = u.OverrideNull(row("TaskAssignmentType"))
			mlTaskAssignmentTypeKey = u.OverrideNull(row("TaskAssignmentTypeKey"), 0)
			mlCustomFieldKey = u.OverrideNull(row("CustomFieldKey"), 0)
			miPriority = u.OverrideNull(row("Priority"), 2)
			mlWorkOrder = u.OverrideNull(row("WorkOrder"), 0)
		End If

	End Sub


	''' <summary>
	''' Fetches the summary task into row without copying anything into the page fields, which stay
	''' at their ClearForm values.
	''' </summary>
	Private Sub GetSummaryData()
		d.RemoveParameters(False)
		d.AddParameter("@MasterTaskKey", SqlDbType.Int, 16, mlSummaryMasterTaskKey, 0, 0)
		row = d.ExecuteDataRow("sptMasterTaskGet")
	End Sub


	Private Sub Update()
		If ValidateForm() = False Then Exit Sub

		d.RemoveParameters(False)
		d.AddParameter("@MasterTaskKey", SqlDbType.Int, 16, u.DBValue(mlMasterTaskKey), 0, 0)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
		' Task ID is always sent empty, and MoneyTask and TrackBudget are always sent as 0 from
		' this page.
		d.AddParameter("@TaskID", SqlDbType.VarChar, 30, u.DBValue(""), 0, 0)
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
		d.AddParameter("@MoneyTask", SqlDbType.TinyInt, 16, 0, 0, 0)
		d.AddParameter("@HideFromClient", SqlDbType.TinyInt, 16, u.DBValue(miHideFromClient), 0, 0)
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)
		d.AddParameter("@TaskType", SqlDbType.SmallInt, 16, u.DBValue(miTaskType), 0, 0)
		d.AddParameter("@PlanDuration", SqlDbType.Int, 16, u.DBValue(mlPlanDuration), 0, 0)
		d.AddParameter("@TrackBudget", SqlDbType.TinyInt, 16, 0, 0, 0)
		d.AddParameter("@AllowAnyone", SqlDbType.TinyInt, 16, u.DBValue(miAllowAnyone), 0, 0)
		d.AddParameter("@WorkAnyDay", SqlDbType.TinyInt, 16, u.DBValue(miWorkAnyDay), 0, 0)
		d.AddParameter("@PercCompSeparate", SqlDbType.TinyInt, 16, u.DBValue(miPercCompSeparate), 0, 0)
		d.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, 16, u.DBValue(mlTaskAssignmentTypeKey, 0), 0, 0)
		d.AddParameter("@Priority", SqlDbType.SmallInt, 16, u.DBValue(miPriority), 0, 0)
		d.AddParameter("@WorkOrder", SqlDbType.Int, 16, u.DBValue(mlWorkOrder), 0, 0)
		d.AddParameter("@SummaryMasterTaskKey", SqlDbType.Int, 16, u.DBValue(mlSummaryMasterTaskKey), 0, 0)

		d.ExecNonQuery("sptMasterTaskUpdate")

		' A return of -1 gets its own message; any other negative value gets a general one.
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -1
					u.ErrorAdd("This Task ID already exists")
					Exit Sub
				Case Else
					u.ErrorAdd("This value could not be updated")
			End Select
		Else
			mbAddMode = False
			ctlFormButtons.Updated()
			' Reloads from the database so the form shows the values as stored.
			GetData()
			AddRefreshListScript(LIST_tMasterTask)

		End If

	End Sub


	Private Sub Insert()
		If ValidateForm() = False Then Exit Sub

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, u.DBValue(mlCompanyKey), 0, 0)
		d.AddParameter("@TaskID", SqlDbType.VarChar, 30, u.DBValue(""), 0, 0)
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
		d.AddParameter("@MoneyTask", SqlDbType.TinyInt, 16, 0, 0, 0)
		d.AddParameter("@HideFromClient", SqlDbType.TinyInt, 16, u.DBValue(miHideFromClient), 0, 0)
		d.AddParameter("@Active", SqlDbType.TinyInt, 16, u.DBValue(miActive), 0, 0)
		d.AddParameter("@TaskType", SqlDbType.SmallInt, 16, u.DBValue(miTaskType), 0, 0)
		d.AddParameter("@PlanDuration", SqlDbType.Int, 16, u.DBValue(mlPlanDuration), 0, 0)
		d.AddParameter("@TrackBudget", SqlDbType.TinyInt, 16, 0, 0, 0)
		d.AddParameter("@AllowAnyone", SqlDbType.TinyInt, 16, u.DBValue(miAllowAnyone), 0, 0)
		d.AddParameter("@WorkAnyDay", SqlDbType.TinyInt, 16, u.DBValue(miWorkAnyDay), 0, 0)
		d.AddParameter("@PercCompSeparate", SqlDbType.TinyInt, 16, u.DBValue(miPercCompSeparate), 0, 0)
		d.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, 16, u.DBValue(mlTaskAssignmentTypeKey, 0), 0, 0)
		d.AddParameter("@Priority", SqlDbType.SmallInt, 16, u.DBValue(miPriority), 0, 0)
		d.AddParameter("@WorkOrder", SqlDbType.Int, 16, u.DBValue(mlWorkOrder), 0, 0)
		d.AddParameter("@SummaryMasterTaskKey", SqlDbType.Int, 16, u.DBValue(mlSummaryMasterTaskKey), 0, 0)

		' The new key comes back through this output parameter, and Save then needs it for
		' UpdateCF to link the custom field set.
		d.AddIdentity("@oIdentity")
		d.ExecNonQuery("sptMasterTaskInsert")

		If d.ErrorCount = 0 Then
			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1
						u.ErrorAdd("This Task ID already exists")
					Case Else
						u.ErrorAdd("This value could not be added")
				End Select
				' Stays in add mode so that a second Save tries the insert again instead of
				' updating a missing row.
				mbAddMode = True
			Else
				mlMasterTaskKey = d.GetIdentity("@oIdentity")
				mbAddMode = False
				ctlFormButtons.Added()
				GetData()
				AddRefreshListScript(LIST_tMasterTask)
			End If
		End If
	End Sub


	Private Sub Delete()
		d.RemoveParameters(False)
		d.AddParameter("@MasterTaskKey", SqlDbType.Int, 16, mlMasterTaskKey, 0, 0)
		d.ExecNonQuery("sptMasterTaskDelete")

		If d.ErrorCount = 0 Then
			' -1 and -2 each name what still refers to the task; other negative values add no
			' message, and the form stays on the task in edit mode.
			If d.ReturnValue < 0 Then
				If d.ReturnValue = -1 Then
					u.ErrorAdd("This value could not be deleted because it is associated with tasks")
				End If
				If d.ReturnValue = -2 Then
					u.ErrorAdd("This value could not be deleted because it is associated with detail master tasks")
				End If
				mbAddMode = False
			Else
				' The custom field set is removed only after the task itself was deleted.
				moCF.Delete(mlCustomFieldKey)
				AddRefreshListScript(LIST_tMasterTask)
				Response.Redirect(msListingPage)
			End If
		End If

	End Sub

	''' <summary>
	''' Fills the grid with the rows returned for the summary task key.
	''' </summary>
	Protected Sub GetList()
		d.RemoveParameters(False)
		d.AddParameter("@MasterTaskKey", mlSummaryMasterTaskKey, 0, 0)
		PageList.DataSource = d.ExecuteDataView("sptMasterTaskTrackingGetList")
		PageList.Theme = mlTheme
		PageList.DataBind()
	End Sub


	Private Sub Assign()

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		d.AddParameter("@MasterTaskKey", mlMasterTaskKey, 0, 0)
		d.ExecNonQuery("sptMasterTaskAssignToTasks")
		' The return value is shown as the number of tasks the master task was assigned to.
		ctlFormButtons.StatusMsg = "( Master Task Assigned to " & d.ReturnValue & " Tasks )"
	End Sub


	Private Sub UpdateTasks()

		d.RemoveParameters(False)
		d.AddParameter("@MasterTaskKey", mlMasterTaskKey, 0, 0)
		d.ExecNonQuery("sptMasterTaskUpdateTasks")
		ctlFormButtons.StatusMsg = "( Tasks Updated )"
	End Sub


	''' <summary>
	''' Runs when the assignment type changes: it looks up the type's name and field set so that the
	''' LoadCF call after the command builds the matching custom fields; with no type chosen the
	''' field set is cleared.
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
	''' Chooses which custom fields to load. A task with a saved set loads that set. A new or
	''' unlinked task on its first request takes the field set of its assignment type, or none. On a
	''' post back it uses the field set key from the hidden field or SetDefaultFS. For example, if
	''' the type changes to one with field set 12, the call before the command still uses the old
	''' key, SetDefaultFS sets 12, and the call after the command loads set 12.
	''' </summary>
	Private Sub LoadCF()
		moCF.Session = s
		If mlCustomFieldKey = 0 Then
			'we are adding - make sure we add the correct fieldset based on the task assignment type selected in the dropdown
			If Not IsPostBack Then
				'first time in the page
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
	''' bUpdated records that no set was linked before this save, so the key of the newly created
	''' set has to be written onto the task row; an existing link does not change.
	''' </summary>
	Private Sub UpdateCF()
		Dim bUpdated As Boolean

		If mlCustomFieldKey = 0 Then bUpdated = True

		If moCF.UpdateFromForm(False, True) Then
			mlCustomFieldKey = moCF.ObjectFieldSetKey
			If bUpdated Then
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, "Update tMasterTask Set CustomFieldKey = " & mlCustomFieldKey & " Where MasterTaskKey = " & mlMasterTaskKey, True)
			End If
		Else
			' Adding an error here keeps Save from clearing the form.
			AppendError(moCF.ErrorString)
		End If
	End Sub


	''' <summary>
	''' Builds the active work type list with the task's current work type marked as selected.
	''' </summary>
	Protected Function BillingItemDD() As String
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
		d.AddParameter("@WorkTypeKey", u.DBValue(mlWorkTypeKey, 0), 0, 0)
		d.AddParameter("@Active", 1, 0, 0)
		Dim oDataView As DataView = d.ExecuteDataView("sptWorkTypeGetList")
		Return u.DDSetSelected(u.DDBuildDropDown(oDataView, "WorkTypeName", "WorkTypeKey", "", ""), mlWorkTypeKey)
	End Function

	''' <summary>
	''' Builds the active assignment type list with the task's current type marked as selected.
	''' </summary>
	Function GetAssignmentTypeDD() As String

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
		d.AddParameter("@TaskAssignmentTypeKey", mlTaskAssignmentTypeKey, 0, 0)

		Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptTaskAssignmentTypeGetActiveList"), "TaskAssignmentType", "TaskAssignmentTypeKey", "", ""), mlTaskAssignmentTypeKey)

	End Function


	''' <summary>
	''' Lower numbers are higher priority: 1 is High and 3 is Low.
	''' </summary>
	Protected Function PriorityDD() As String

		Dim sTemp As String = "<option value='3'>Low</option>" & _
		"<option value='2'>Medium</option>" & _
		"<option value='1'>High</option>"

		Return u.DDSetSelected(sTemp, miPriority)

	End Function

End Class

End Namespace
