' Builds fixed-fee invoices for one project from an estimate's budget, in one of four modes: a
' single line, a line per task, lines per service and expense item, or a line per billing item.
' Page_Load looks up the project and estimate totals, then on a postback reads the posted settings
' and, for "Create Invoice", validates and calls the Create method for the chosen mode. Each
' Create method reads the per-row amounts and checkboxes that the Format* functions rendered,
' inserts an invoice header and then its lines, and deletes the whole invoice if any line insert
' fails. After the commands, the Get*List methods rebind the grids and fill the pipe-separated key
' lists that go back to the browser as hidden fields. Page fields such as mlEstimateKey,
' miInvoiceBy and mdEstimateRemainingAmount are shared state, so GetEstimateData must run before
' GetDefaultPercentage, and the posted values must be read before any Create method runs.
Imports System.Web.UI.WebControls

Namespace ProjectEstimate
  Public Class fixed_fees
    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Project number echoed back from the hidden LastProjectNumber field. Page_Load runs a posted
    ''' command only when it still equals gsProjectNumber, so switching projects in the lookup never
    ''' runs a command against the new project.
    ''' </summary>
    Protected msLastProjectNumber As String
    Protected TaskList As GALTEVIO.Framework.Controls.DataGrid
    Protected ServiceList As GALTEVIO.Framework.Controls.DataGrid
    Protected ItemList As GALTEVIO.Framework.Controls.DataGrid
    Protected BillingItemList As GALTEVIO.Framework.Controls.DataGrid
    Protected InvoiceList As GALTEVIO.Framework.Controls.DataGrid
    ''' <summary>
    ''' Page_Load and InvoiceByDD also accept 4, which bills by billing item. On a postback the
    ''' value comes from the form, falls back to the session, and is saved back to the session so
    ''' the next visit opens in the same mode.
    ''' </summary>
    Protected miInvoiceBy As Int16 = 1   '                       1 = One line invoice
    '                                 2 = Fixed Fee invoice by Task
    '                                 3 = Fixed Fee invoice by Item
    Protected mdBudgetPercentage As Double

    ''' <summary>
    ''' Pipe-separated keys of the rows shown in the task, service, item and billing-item grids, for
    ''' example "12|15|20". Each Get*List method builds one of them, and Page_Load writes them out
    ''' as the hidden fields Keys, SKeys, IKeys and BKeys.
    ''' </summary>
    Protected msKeys As String
    Protected msServiceKeys As String = ""
    Protected msItemKeys As String = ""
    Protected msBillingItemKeys As String = ""
    Protected miAdvancedBilling As Int16 = 0
    Protected msClassID As String
    ''' <summary>
    ''' Set only by ValidateForm: 0 when no class ID was entered, otherwise the key that
    ''' ValidClassID returns for msClassID, where 0 also means the ID was rejected.
    ''' </summary>
    Protected mlClassKey As Long
    Protected mbHasApprovedEstimates As Boolean
    ''' <summary>
    ''' Key returned by the header insert. Page_Load runs the rollup and opens the invoice only when
    ''' this is above 0 and no errors were added, so a failed line insert, which deletes the invoice
    ''' and adds an error, keeps the page from opening it.
    ''' </summary>
    Private mlNewInvoiceKey As Long = 0
    Protected Snapshot As GALTEVIO.Modules.CommonPages.snapshot_project

    Protected mlEstimateKey As Long = 0

    Protected BillingSchedule As GALTEVIO.Framework.Controls.DataGrid
    Protected tblBillingSchedule As System.Web.UI.HtmlControls.HtmlTable
    Protected mdTotalToBill As Double
    ''' <summary>
    ''' Used only in GetDefaultPercentage, and only when miInvoiceBy is 1.
    ''' </summary>
    Protected miFixedFeeCalcMethod As Int16 = 0   ' 0 - Bill a percentage of remaining, 1 - Bill a percentage of the estimate totals
    ''' <summary>
    ''' Budget, remaining and billed totals for the selected estimate, filled by GetEstimateData.
    ''' The budget and remaining values are also written to hidden fields for the browser.
    ''' </summary>
    Protected mdEstimateBudgetAmount As Double
    Protected mdBilledAmount As Double
    Protected mdEstimateRemainingAmount As Double
    ''' <summary>
    ''' Project setup keys read in GetProjectInfo. ValidateForm rejects the invoice when the GL
    ''' company or office is 0 and the session requires one. mlProjectClassKey, when above 0,
    ''' replaces the chosen class on invoice headers.
    ''' </summary>
    Protected mlGLCompanyKey As Long
    Protected mlOfficeKey As Long
    Protected mlDepartmentKey As Long
    Protected mlProjectClassKey As Long
    ''' <summary>
    ''' Posted 0/1 switches: group item lines by billing item, add a project group line as the
    ''' parent of all lines, and keep lines whose amount is zero. miClosed comes from the project
    ''' row and hides the Create Invoice button.
    ''' </summary>
    Protected miGroupByBillingItem As Int16 = 0
    Protected miClosed As Int16 = 0
    Protected miAddProjectLine As Int16 = 0
    Protected miAllowZeroLines As Int16 = 0

#Region " Web Form Designer Generated Code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
      'CODEGEN: This method call is required by the Web Form Designer
      'Do not modify it using the code editor.
      InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Drives the page. A first request only loads defaults. A postback reads every posted setting,
    ''' runs the chosen command for the same project, and then both paths rebind the grids and write
    ''' the hidden fields that the next postback reads.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
      Dim sProject As String
      Dim sCommand As String

			InitPage("billingeditinvoice", "")

			With ctlFormTabs
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Project
				.Theme = mlTheme
				.ShowProjectLookup = TRUE
			End With
      ' First request: nothing is posted yet, so defaults come from the session and the project
      ' comes from the query string.
      If IsPostBack = FALSE Then

        msClassID = s.Session("GL_DefaultClassID")
        ' Mode last used by this session, falling back to 1 (one line).
        miInvoiceBy = s.Session("InvoiceBy", 1)

        sProject = u.OverrideBlank(Request.QueryString("ProjectNumber"))

        ' Without a ProjectNumber in the query string no project is loaded, and the grids below
        ' are bound only when glProjectKey is above 0.
        If sProject.Length > 0 Then
          LoadProject(sProject)
        End If


        ' mlEstimateKey is still 0 here, so the first view shows the totals across all estimates,
        ' and the default percentage is computed from those totals.
        GetEstimateData()
        GetDefaultPercentage()

      Else    '        Get posted form data
        ' Read before LoadProject changes gsProjectNumber, so the comparison below sees the
        ' project that the form was rendered for.
        msLastProjectNumber = u.OverrideBlank(Request.Form("LastProjectNumber"))
        ' The estimate chosen in the drop-down. Because it is read before GetEstimateData, a
        ' change of estimate takes effect in the same postback.
        mlEstimateKey = u.OverrideBlank(Request.Form("EstimateKey"), 0, "")
        ' PN is the project lookup field, which may name a different project from the one last
        ' shown.
        LoadProject(u.OverrideNull(Request.Form("PN")))
        ' An unknown project number leaves glProjectKey at 0, and the page exits below without
        ' binding grids, adding fields or adding buttons.
        If glProjectKey <> 0 Then
          GetEstimateData()

          miInvoiceBy = u.OverrideBlank(Request.Form("InvoiceBy"), s.Session("InvoiceBy", 1), "")
          s.SetValue("InvoiceBy", miInvoiceBy, FALSE)
          s.Save()


          miFixedFeeCalcMethod = u.OverrideBlank(Request.Form("FixedFeeCalcMethod"), 0, "")
          miAdvancedBilling = u.OverrideBlank(Request.Form("AdvancedBilling"), 0, "")
          msClassID = u.OverrideBlank(Request.Form("ClassID"))

          ' The percentage is kept to 4 decimal places and money to 2. Invalid text becomes 0 here
          ' without an error, because the message is empty; CreateOneLineInvoice reads the same
          ' fields again and does report errors.
          mdBudgetPercentage = u.OverrideBlank(Request.Form("BudgetPercentage"), 0, "", 4)
          mdTotalToBill = u.OverrideBlank(Request.Form("TotalToBill"), 0, "", 2)
          mlDepartmentKey = u.OverrideBlank(Request.Form("DepartmentKey"), 0, "")
          miGroupByBillingItem = u.OverrideBlank(Request.Form("GroupByBillingItem"), 0, "")
          miAddProjectLine = u.OverrideBlank(Request.Form("AddProjectLine"), 0, "")
          miAllowZeroLines = u.OverrideBlank(Request.Form("AllowZeroLines"), 0, "")

          ' Reads the posted command into msCommandButton, which the Select below dispatches on.
          GetButton("Save", "CommandButton")
          ' A project switched in the lookup since the last render skips every command, so amounts
          ' entered for one project are never applied to another.
          If gsProjectNumber = msLastProjectNumber Then

            sCommand = msCommandButton
            Select Case sCommand
              Case "Create Invoice"
                ' ValidateForm must pass before any database write, because each Create method
                ' inserts the header straight away.
                If ValidateForm() Then

                  ' The mode picks the builder. Only values 1 to 4 create anything; any other
                  ' value skips creation and leaves mlNewInvoiceKey at 0.
                  If miInvoiceBy = 1 Then
                    CreateOneLineInvoice()
                  ElseIf miInvoiceBy = 2 Then
                    CreateTaskInvoice()
                  ElseIf miInvoiceBy = 3 Then
                    CreateItemInvoice()
                  ElseIf miInvoiceBy = 4 Then
                    CreateBillingItemInvoice()
                  End If

                  ' Rollup and the editInvoice script run only for an invoice that was created and
                  ' not deleted again. A deleted invoice keeps its key but also leaves at least
                  ' one error.
                  If u.ErrorCount = 0 And mlNewInvoiceKey > 0 Then
                      ProjectRollup()
                      AddScript("editinvoice", "editInvoice(" & mlNewInvoiceKey & ");")
                  End If

                End If

              ' Changing the estimate, the mode or the calculation method recomputes the one-line
              ' defaults, which discards the percentage and total that were just posted.
              Case "ChangeEstimate"
                GetDefaultPercentage()

              Case "ChangeInvoiceBy"
                GetDefaultPercentage()

              Case "ChangeFixedFeeCalcMethod"
                GetDefaultPercentage()

            End Select

          End If

        Else
          Exit Sub
        End If

      End If

      ' Reached on a first request and after every postback command, so the grids show the current
      ' estimate and mode.
      If glProjectKey > 0 Then

        ' Modes 1 and 2 both bind the task grid. GetTaskList trims its columns in mode 1.
        If miInvoiceBy <= 2 Then
          GetTaskList()
        ElseIf miInvoiceBy = 3 Then
          GetServiceList()
          GetItemList()
        ElseIf miInvoiceBy = 4 Then
          GetBillingItemList()
        End If

        ' The billing schedule and existing invoice lines are shown whatever the mode.
        GetBillingScheduleList()
        GetInvoiceLines()

        ' The project snapshot control gets the same project key and session.
        Snapshot.ProjectKey = glProjectKey
        Snapshot.s = s

      End If

			With ctlFormTabs
				.Theme = mlTheme
				.ShowProjectLookup = TRUE
				.AddCrumb("Fixed Fee Billing", "")
				.CCSection = GALTEVIO.Framework.Controls.CCSection.Project
			End With
      ' Hidden fields for the next postback: LastProjectNumber guards commands, the key lists tell
      ' the browser which rows have inputs, and the estimate totals give it a base for
      ' percentages.
      AddField("LastProjectNumber", gsProjectNumber)
      AddField("Keys", msKeys)
      AddField("SKeys", msServiceKeys)
      AddField("IKeys", msItemKeys)
      AddField("BKeys", msBillingItemKeys)
      AddField("ProjectKey", glProjectKey)
      AddField("EstimateRemainingAmount", mdEstimateRemainingAmount)
      AddField("EstimateBudgetAmount", mdEstimateBudgetAmount)
      ' The billing method is written as the constant "2".
      AddField("BillingMethod", "2")


      ' A closed project gets only Refresh, so no invoice can be started from this page.
      If miClosed = 1 Then
        ctlFormButtons.AddButton("Refresh")
      Else
        ctlFormButtons.AddButton("Refresh")
        ctlFormButtons.AddButton("Create Invoice")
      End If

    End Sub

    ''' <summary>
    ''' Looks up the project by number within the session's company and user. On a match it sets the
    ''' project globals, loads setup data and adds a breadcrumb. With no match it clears them, and
    ''' callers treat glProjectKey = 0 as "no project".
    ''' </summary>
    Sub LoadProject(ByVal projectNumber As String)

      d.RemoveParameters(False)
      d.AddParameter("@CompanyKey", SqlDbType.Int, 16, s.CompanyKey, 0, 0)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
      d.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, projectNumber, 0, 0)
      ' The result row goes into the page's shared row field, not a local one.
      row = d.ExecuteDataRow("sptProjectGetByNumber")
      If d.Populated Then
        glProjectKey = row("ProjectKey")
        gsProjectName = u.OverrideNull(row("ProjectName"))
        gsProjectNumber = row("ProjectNumber")
        ' Must follow the key assignment, because GetProjectInfo reads glProjectKey.
        GetProjectInfo()
				With ctlFormTabs
					.CCSection = GALTEVIO.Framework.Controls.CCSection.Project
					.Theme = mlTheme
					.ShowProjectLookup = TRUE
					.ProjectNumber = gsProjectNumber
					.AddCrumb(gsProjectName, "")
				End With
      Else
        ' Clearing all three values keeps later code from using a project left over from an
        ' earlier lookup.
        glProjectKey = 0
        gsProjectName = ""
        gsProjectNumber = ""
      End If

    End Sub

    ''' <summary>
    ''' Copies the project's GL company, office, class and closed flag into page fields, each null
    ''' treated as 0, then reads whether the project has approved estimates. Returns no value;
    ''' callers use only its side effects on those fields.
    ''' </summary>
    Function GetProjectInfo() As String
      Dim row As DataRow

      row = f.GetProjectRow(glProjectKey)
      mlGLCompanyKey = u.OverrideNull(row("GLCompanyKey"), 0)
      mlOfficeKey = u.OverrideNull(row("OfficeKey"), 0)
      mlProjectClassKey = u.OverrideNull(row("ClassKey"), 0)
      miClosed = u.OverrideNull(row("Closed"), 0)

      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      row = d.ExecuteDataRow("sptProjectGetEstimateCount")
      ' A missing row leaves mbHasApprovedEstimates at its previous value.
      If Not row Is Nothing Then
        mbHasApprovedEstimates = u.OverrideNull(row("HasApprovedEstimates"), 0) <> 0
      End If

    End Function

    ''' <summary>
    ''' Loads the budget, remaining and billed totals for glProjectKey and mlEstimateKey, each
    ''' rounded to 2 places. When no row comes back all three are set to 0, so the defaults fall
    ''' back to nothing to bill.
    ''' </summary>
    Private Sub GetEstimateData()
      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      row = d.ExecuteDataRow("sptProjectGetEstimateDataForFF")
      If d.Populated Then
        mdEstimateBudgetAmount = u.OverrideNull(row("BudgetAmount"), 0.0, 2)
        mdEstimateRemainingAmount = u.OverrideNull(row("RemainingAmount"), 0.0, 2)
        ' A project billed past its budget would return a negative remaining amount. Clamping it
        ' to 0 keeps the defaults and the hidden field from suggesting a negative invoice. For
        ' example, -150.00 becomes 0.
        If mdEstimateRemainingAmount < 0 Then
          mdEstimateRemainingAmount = 0
        End If
        mdBilledAmount = u.OverrideNull(row("BilledAmount"), 0.0, 2)
      Else
        mdEstimateBudgetAmount = 0
        mdEstimateRemainingAmount = 0
        mdBilledAmount = 0
      End If
    End Sub

    ''' <summary>
    ''' Sets the starting percentage and total only for the one-line mode; every other mode resets
    ''' both to 0. Method 1 with budget 10,000 and remaining 2,500 gives 2,500 / 10,000 * 100 = 25%,
    ''' billing 2,500. Method 0 gives 100% of the same 2,500.
    ''' </summary>
    Private Sub GetDefaultPercentage()
      Dim mdDefaultPercentage As Double = 0
      Dim mdDefaultTotalToBill As Double = 0
      If miInvoiceBy = 1 Then
        If miFixedFeeCalcMethod = 1 Then
          ' Both amounts must be positive. A zero budget would divide by zero, and a zero
          ' remaining leaves nothing to bill, so the defaults stay 0.
          If mdEstimateBudgetAmount > 0 And mdEstimateRemainingAmount > 0 Then
            mdDefaultPercentage = mdEstimateRemainingAmount / mdEstimateBudgetAmount * 100
            If mdDefaultPercentage < 0 Then
              mdDefaultPercentage = 0
            End If
            ' Rounded to the same 4 places used when the percentage is posted back. For example,
            ' 1,000 / 3,000 gives 33.3333.
            mdDefaultPercentage = Math.Round(mdDefaultPercentage, 4)
            mdDefaultTotalToBill = mdEstimateRemainingAmount
          End If
        Else
          ' Method 0 expresses the percentage against the remaining amount, so the whole remaining
          ' amount is 100%.
          If mdEstimateRemainingAmount > 0 Then
            mdDefaultPercentage = 100
            mdDefaultTotalToBill = mdEstimateRemainingAmount
          End If
        End If
      End If

      mdBudgetPercentage = mdDefaultPercentage
      mdTotalToBill = mdDefaultTotalToBill

    End Sub

    ''' <summary>
    ''' Binds the project's billing schedule to its grid and shows the schedule table only when rows
    ''' came back.
    ''' </summary>
    Private Sub GetBillingScheduleList()
      Dim dvScheduleList As DataView

      'Billing Schedule
      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", SqlDbType.Int, glProjectKey)
      dvScheduleList = d.ExecuteDataView("sptBillingScheduleGetList")
      BillingSchedule.DataSource = dvScheduleList
      BillingSchedule.s = s
      BillingSchedule.Theme = mlTheme
      BillingSchedule.DataBind()

      tblBillingSchedule.Visible = d.Populated

    End Sub


    ''' <summary>
    ''' Adds one error for each unmet rule and returns True only when u.ErrorCount is 0 after the
    ''' checks. The rules are: a class ID that must resolve to a key, a class the session may
    ''' require, and the GL company, office and department that the session may require. As a side
    ''' effect it sets mlClassKey, which the Create methods need.
    ''' </summary>
    Private Function ValidateForm() As Boolean
      If Len(msClassID) > 0 Then
        ' The lookup uses the LoggedCompanyKey session value, not s.CompanyKey, which LoadProject
        ' uses. A result of 0 means the ID did not resolve.
        mlClassKey = f.ValidClassID(s.Session("LoggedCompanyKey"), msClassID, -1)
        If mlClassKey = 0 Then
          u.ErrorAdd("You have selected an invalid class")
        End If
      Else
        ' A blank class ID gives key 0, which u.DBValue turns into the "no value" the line inserts
        ' receive.
        mlClassKey = 0
        If s.RequireClasses Then
          u.ErrorAdd("A Class is required")
        End If
      End If
      If mlGLCompanyKey = 0 And s.RequireGLCompanies = True Then
        u.ErrorAdd("A Company is required in Project Setup")
      End If

      If mlOfficeKey = 0 And s.RequireOffices = True Then
        u.ErrorAdd("An Office is required in Project Setup")
      End If

      ' The department is checked from the posted value; the company and office come from project
      ' setup.
      If mlDepartmentKey = 0 And s.RequireDepartments = True Then
        u.ErrorAdd("A Department is required")
      End If

      If u.ErrorCount > 0 Then
        Return FALSE
      End If
      Return TRUE

    End Function

    '------------
    ' Create an invoice line for each task that a user entered an amount for
    '------------
    Private Sub CreateTaskInvoice()
      ' Builds a task-mode invoice. It writes each posted amount and checkbox into the task
      ' summary rows, rolls them up to summary tasks, inserts the header, then inserts a line for
      ' each selected row in ProjectOrder, linking each child to the line already created for its
      ' summary task.
      Dim dv As DataView
      Dim drv As DataRowView
      Dim dvBudget As DataView

      ' Entry variables
      Dim mdValue As Double

      Dim lNewLineKey As Long = 0
      Dim lTaskKey As Long
      Dim bIsSelected As Boolean
      Dim sAddDescription As String = ""


      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      ' Reads the same procedure and estimate filter as GetTaskList, so the rows match the inputs
      ' rendered on the grid.
      If mlEstimateKey = 0 Then
        d.AddParameter("@IncludeNullTaskLines", 1, 0, 0)
        dv = d.ExecuteDataView("spRptTaskSummary")
      Else
        d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
        d.AddParameter("@IncludeNullTaskLines", 1, 0, 0)
        dv = d.ExecuteDataView("spRptTaskSummaryByEstimate")
      End If

      ' Build the invoice lines
      dvBudget = dv.Table.Copy.DefaultView
      ' Only rows with BudgetTaskType 2 have input fields, so only they are read here. The copy is
      ' iterated while the original view is refiltered inside the loop.
      dvBudget.RowFilter = "BudgetTaskType = 2"
      For Each drv In dvBudget
        lTaskKey = u.OverrideNull(drv("TaskKey"))
        ' The row for lines with no task has TaskKey -1. Its inputs are rendered with key 0, so
        ' the form fields are read with 0.
        If lTaskKey = -1 Then
          lTaskKey = 0
        End If
        ' A blank VALUE field gives 0. Text that is not a number adds the message naming the
        ' task's ID.
        mdValue = u.OverrideBlank(Request.Form("VALUE" & lTaskKey), 0, "The task amount for " & u.OverrideNull(drv("TaskID"), "") & " is not a valid number", 2)

        bIsSelected = IsSelectedOnGrid("", lTaskKey)

        ' The filter uses the original TaskKey, so the -1 row is still found here.
        dv.RowFilter = "TaskKey = " & drv("TaskKey")
        dv(0)("InvoiceLineAmount") = mdValue

        If bIsSelected Then
          dv(0)("Selected") = 1
        End If
      Next drv

      ' RollupValues is given TaskKey and SummaryTaskKey as the parent link. Phase rows are never
      ' marked in the loop above, so they can pass the Selected > 0 filter below only through
      ' these rollups.
      u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "InvoiceLineAmount")
      u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "Selected")

      dv.RowFilter = ""
      ' Clears the per-task filter left by the loop before the view is copied for line creation.
      dv.Sort = "ProjectOrder"

      ' Add the invoice header
      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      d.AddParameter("@UserKey", s.Session("LoggedUserKey", 0), 0, 0)
      d.AddParameter("@AdvanceBilling", miAdvancedBilling, 0, 0)
      ' A class set on the project overrides the class chosen on the form, for the header and for
      ' the default line class.
      If mlProjectClassKey > 0 Then
        d.AddParameter("@ClassKey", u.DBValue(mlProjectClassKey, 0), 0, 0)
      Else
        d.AddParameter("@ClassKey", u.DBValue(mlClassKey, 0), 0, 0)
      End If
      d.ExecNonQuery("sptInvoiceInsertProject")
      mlNewInvoiceKey = d.ReturnValue
      ' -1 means the project has no client. Any other value of 0 or less is a general failure. In
      ' both cases no lines are inserted.
      If mlNewInvoiceKey = -1 Then
        u.ErrorAdd("You must assign a " & s.LangS("Client") & " to the project before you can bill it")
      Else

        If mlNewInvoiceKey <= 0 Then
          u.ErrorAdd("There was an error creating the invoice")
        Else
          ' Add the invoice lines
          dvBudget = dv.Table.Copy.DefaultView
          ' Only selected rows become lines, and zero-amount rows are skipped unless
          ' AllowZeroLines was posted as 1. For example, a checked task with amount 0 and the flag
          ' off gets no line.
          dvBudget.RowFilter = " Selected > 0  "
          If miAllowZeroLines = 0 Then
            dvBudget.RowFilter = dvBudget.RowFilter & " And InvoiceLineAmount <> 0"
          End If          
          ' A child finds its parent's InvoiceLineKey in dv, so this order must place each summary
          ' task before the tasks under it.
          dvBudget.Sort = "ProjectOrder"
          For Each drv In dvBudget

            d.RemoveParameters(False)
            d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
            d.AddParameter("@ProjectKey", glProjectKey, 0, 0)

            ' Rows without a task name are labelled "[No Task]".
            sAddDescription = u.OverrideNull(drv("TaskName"), "")
            If sAddDescription.Length = 0 Then
              sAddDescription = "[No Task]"
            End If
            d.AddParameter("@Description", sAddDescription, 0, 0)
            If u.OverrideNull(drv("BudgetTaskType"), 0) = 1 Then
              d.AddParameter("@LineType", 1, 0, 0)   'Phase. Display only on invoice
            Else
              d.AddParameter("@LineType", 2, 0, 0)   'Task
            End If
            d.AddParameter("@WorkTypeKey", drv("WorkTypeKey"), 0, 0)
            ' A parent's key is looked up in the working view. A parent row that was filtered out
            ' above has no InvoiceLineKey recorded there.
            If (drv("SummaryTaskKey") = 0) Then
              d.AddParameter("@ParentLineKey", 0, 0, 0)
            Else
              dv.RowFilter = "TaskKey = " & drv("SummaryTaskKey")
              d.AddParameter("@ParentLineKey", dv(0)("InvoiceLineKey"), 0, 0)
            End If
            ' Phase lines carry 0 so that only task lines add to the invoice amount.
            If u.OverrideNull(drv("BudgetTaskType"), 0) = 1 Then
              d.AddParameter("@LineAmount", 0, 0, 0)  'This is a phase. set amount to 0
            Else
              d.AddParameter("@LineAmount", drv("InvoiceLineAmount"), 0, 0)
            End If
            d.AddParameter("@Taxable", u.OverrideNull(drv("Taxable"), 0), 0, 0)
            d.AddParameter("@Taxable2", u.OverrideNull(drv("Taxable2"), 0), 0, 0)
            d.AddParameter("@AdvanceBilling", miAdvancedBilling, 0, 0)
            d.AddParameter("@TaskKey", drv("TaskKey"), 0, 0)
            d.AddParameter("@Entity", DBNull.Value, 0, 0)
            d.AddParameter("@EntityKey", DBNull.Value, 0, 0)
            If mlProjectClassKey > 0 Then
              d.AddParameter("@DefaultClassKey", u.DBValue(mlProjectClassKey, 0), 0, 0)
            Else
              d.AddParameter("@DefaultClassKey", u.DBValue(mlClassKey, 0), 0, 0)
            End If
            d.AddParameter("@EstimateKey", u.DBValue(mlEstimateKey, 0), 0, 0)
            d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0), 0, 0)
            d.ExecNonQuery("sptInvoiceLineProjectInsert")
            lNewLineKey = d.ReturnValue
            ' A negative result removes the whole invoice before the error is reported, so no
            ' partial invoice is left. -3 means no default advance billing account; every other
            ' negative value gets the generic message.
            If lNewLineKey < 0 Then
              d.RemoveParameters(False)
              d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
              d.ExecNonQuery("sptInvoiceDelete")
              Select Case lNewLineKey
                Case -3
                  u.ErrorAdd("There is no default advance billing account setup " & _
                  "and it is required when creating an advance billing invoice")
                Case Else
                  u.ErrorAdd("There was a problem adding the lines")
              End Select

              Exit Sub
            End If
            ' Add the newly created invoice line key to the grid
            dv.RowFilter = "TaskKey = " & drv("TaskKey")
            ' Recorded so that later children of this task can use it as their parent line key.
            dv(0)("InvoiceLineKey") = lNewLineKey
          Next

          d.RemoveParameters(False)
          d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
          ' Recalculates the invoice amounts once, after all lines exist.
          d.ExecNonQuery("sptInvoiceRecalcAmounts")

          ' The parameters are not cleared, so @InvoiceKey from the recalc call is also passed to
          ' sptInvoiceOrder, which starts ordering from the top level (parent 0, order 0, level
          ' 0).
          d.AddParameter("@ParentLineKey", 0, 0, 0)
          d.AddParameter("@CurrentOrder", 0, 0, 0)
          d.AddParameter("@LineLevel", 0, 0, 0)
          d.ExecNonQuery("sptInvoiceOrder")
        End If
      End If
    End Sub

    Private Function IsSelectedOnGrid(ByVal sType As String, ByVal lKey As Long) As Boolean
      Dim sName As String = ""

      Select Case sType
        Case ""
          sName = "USE" & lKey
        Case "S"
          sName = "SUSE" & lKey
        Case "I"
          sName = "IUSE" & lKey
        Case "B"
          sName = "BUSE" & lKey
      End Select

      Return (u.CheckBoxBoolVal(Request.Form(sName)))
    End Function

    ''' <summary>
    ''' Builds a service and expense-item invoice. Posted amounts are written into the service and
    ''' item summary rows, the header is inserted, and each selected, nonzero row becomes a line.
    ''' All lines sit under an optional project group line, and the whole invoice is deleted if any
    ''' insert fails.
    ''' </summary>
    Private Sub CreateItemInvoice()
      Dim dv As DataView
      Dim drv As DataRowView
      Dim dvBudget, dvItem As DataView

      ' Entry variables
      Dim mdValue As Double

      Dim lNewLineKey As Long = 0
      Dim lParentLineKey As Long = 0
      Dim sType As String
      Dim bIsSelected As Boolean
      Dim lEntityKey As Long


      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      If mlEstimateKey = 0 Then
        dv = d.ExecuteDataView("spRptServiceSummary")
      Else
        d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
        dv = d.ExecuteDataView("spRptServiceSummaryByEstimate")
      End If


      ' Amounts are read from the SVALUE fields keyed by ServiceKey, and a value that is not a
      ' number adds a message naming the service's description.
      dvBudget = dv.Table.Copy.DefaultView
      For Each drv In dvBudget
        mdValue = u.OverrideBlank(Request.Form("SVALUE" & drv("ServiceKey")), 0, "The amount for service " & drv("Description") & " is not a valid number", 2)
        dv.RowFilter = "ServiceKey = " & drv("ServiceKey")
        dv(0)("InvoiceLineAmount") = mdValue
      Next drv
      ' Clears the last per-row filter before line creation copies the table.
      dv.RowFilter = ""
      dv.Sort = "Description"

      '-----------------------------------------------------------------------------------
      ' GET ITEM LIST
      '-----------------------------------------------------------------------------------
      d.RemoveParameters(False)
      ' Expense items come from a second summary procedure, again filtered by estimate only when
      ' one is chosen.
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      If mlEstimateKey = 0 Then
        dvItem = d.ExecuteDataView("spRptExpenseSummary")
      Else
        d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
        dvItem = d.ExecuteDataView("spRptExpenseSummaryByEstimate")
      End If

      ' Build the invoice lines
      dvBudget = dvItem.Table.Copy.DefaultView

      For Each drv In dvBudget
        sType = "I"
        ' Item fields use the "I" prefix, matching FormatItemInput3.
        mdValue = u.OverrideBlank(Request.Form(sType & "VALUE" & drv("ItemKey")), 0, "The amount for item " & drv("ItemName") & " is not a valid number", 2)
        dvItem.RowFilter = "ItemKey = " & drv("ItemKey")
        dvItem(0)("InvoiceLineAmount") = mdValue
      Next drv
      dvItem.RowFilter = ""
      dvItem.Sort = "ItemName"

      ' Add the invoice header

      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      d.AddParameter("@UserKey", s.Session("LoggedUserKey", 0), 0, 0)
      d.AddParameter("@AdvanceBilling", miAdvancedBilling, 0, 0)
      ' The header class follows the same project-over-form rule as in CreateTaskInvoice.
      If mlProjectClassKey > 0 Then
        d.AddParameter("@ClassKey", u.DBValue(mlProjectClassKey, 0), 0, 0)
      Else
        d.AddParameter("@ClassKey", u.DBValue(mlClassKey, 0), 0, 0)
      End If
      d.ExecNonQuery("sptInvoiceInsertProject")
      mlNewInvoiceKey = d.ReturnValue
      If mlNewInvoiceKey = -1 Then
        u.ErrorAdd("You must assign a " & s.LangS("Client") & " to the project before you can bill it")
      Else
        If mlNewInvoiceKey <= 0 Then

          u.ErrorAdd("There was an error creating the invoice")

        Else

          ' When requested, the project name becomes a group line and every service and item line
          ' hangs under it. If the group insert fails, AddProjectLine returns 0 and the lines go
          ' at the top level.
          If miAddProjectLine = 1 Then
            lParentLineKey = AddProjectLine(mlNewInvoiceKey)
          End If

          ' Add the invoice lines for services
          '-----------------------------------------------------------------------------------
          ' ADD SERVICES
          '-----------------------------------------------------------------------------------
          If dv.Count > 0 Then
            ' The copy is taken after the amounts were written, so the zero-amount filter sees the
            ' posted values.
            dvBudget = dv.Table.Copy.DefaultView
            If miAllowZeroLines = 0 Then
              dvBudget.RowFilter = "InvoiceLineAmount <> 0"
            End If
            dvBudget.Sort = "Description"
            For Each drv In dvBudget

              lEntityKey = drv("ServiceKey")

              ' A row is invoiced only when both its amount passes the filter and its checkbox was
              ' ticked.
              bIsSelected = IsSelectedOnGrid("S", lEntityKey)

              If bIsSelected = TRUE Then

                d.RemoveParameters(False)
                d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
                d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
                d.AddParameter("@Description", drv("Description"), 0, 0)
                    d.AddParameter("@LineType", 2, 0, 0)
                d.AddParameter("@WorkTypeKey", drv("WorkTypeKey"), 0, 0)
                ' 8/12/04 Changed to put everything under a parent item
                d.AddParameter("@ParentLineKey", lParentLineKey, 0, 0)
                ' The posted amount is inserted as typed; it is not capped at the remaining
                ' budget.
                d.AddParameter("@LineAmount", drv("InvoiceLineAmount"), 0, 0)
                d.AddParameter("@Taxable", u.OverrideNull(drv("Taxable"), 0), 0, 0)
                d.AddParameter("@Taxable2", u.OverrideNull(drv("Taxable2"), 0), 0, 0)
                d.AddParameter("@AdvanceBilling", miAdvancedBilling, 0, 0)
                d.AddParameter("@TaskKey", DBNull.Value, 0, 0)
                d.AddParameter("@Entity", LIST_tService, 0, 0)
                d.AddParameter("@EntityKey", drv("ServiceKey"), 0, 0)
                ' Service and item lines take the form's class as their default, without the
                ' project-class override used on the header.
                d.AddParameter("@DefaultClassKey", u.DBValue(mlClassKey, 0), 0, 0)
                d.AddParameter("@EstimateKey", u.DBValue(mlEstimateKey, 0), 0, 0)
                d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0), 0, 0)
                d.ExecNonQuery("sptInvoiceLineProjectInsert")

                ' Add the newly created invoice line key to the grid
                If d.ReturnValue < 0 Then
                  ' -2 reports a missing class on this service and -3 a missing advance billing
                  ' account. The invoice is then deleted and the method exits, skipping any rows
                  ' that remain.
                  Select Case d.ReturnValue
                    Case -3
                      u.ErrorAdd("There is no default advance billing account setup " & _
                        "and it is required when creating an advance billing invoice")
                    Case -2
                      u.ErrorAdd("There is a class missing on service " & drv("Description"))
                    Case Else
                      u.ErrorAdd("There was a problem adding the lines for the services")
                  End Select

                  d.RemoveParameters(False)
                  d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
                  d.ExecNonQuery("sptInvoiceDelete")

                  Exit Sub
                End If

                ' Stored on the working view, in the same way CreateTaskInvoice stores parent
                ' keys.
                lNewLineKey = d.ReturnValue
                dv.RowFilter = "ServiceKey = " & drv("ServiceKey")
                dv(0)("InvoiceLineKey") = lNewLineKey
              End If

            Next
          End If

          '-----------------------------------------------------------------------------------
          ' ADD ITEMS
          '-----------------------------------------------------------------------------------
          If dvItem.Count > 0 Then
            ' Expense items follow the same selection, zero-amount and failure rules as services,
            ' under the same parent line.
            dvBudget = dvItem.Table.Copy.DefaultView
            If miAllowZeroLines = 0 Then
              dvBudget.RowFilter = "InvoiceLineAmount <> 0"
            End If
            dvBudget.Sort = "ItemName"
            For Each drv In dvBudget

              lEntityKey = drv("ItemKey")
              bIsSelected = IsSelectedOnGrid("I", lEntityKey)

              If bIsSelected = TRUE Then

                d.RemoveParameters(False)
                d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
                d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
                d.AddParameter("@Description", drv("ItemName"), 0, 0)
                d.AddParameter("@LineType", 2, 0, 0)
                d.AddParameter("@WorkTypeKey", drv("WorkTypeKey"), 0, 0)
                ' 8/12/04 Changed to put everything under a parent item
                d.AddParameter("@ParentLineKey", lParentLineKey, 0, 0)
                d.AddParameter("@LineAmount", drv("InvoiceLineAmount"), 0, 0)
                d.AddParameter("@Taxable", u.OverrideNull(drv("Taxable"), 0), 0, 0)
                d.AddParameter("@Taxable2", u.OverrideNull(drv("Taxable2"), 0), 0, 0)
                d.AddParameter("@AdvanceBilling", miAdvancedBilling, 0, 0)
                d.AddParameter("@TaskKey", DBNull.Value, 0, 0)
                d.AddParameter("@Entity", LIST_tItem, 0, 0)
                d.AddParameter("@EntityKey", drv("ItemKey"), 0, 0)
                d.AddParameter("@DefaultClassKey", u.DBValue(mlClassKey, 0), 0, 0)
                d.AddParameter("@EstimateKey", u.DBValue(mlEstimateKey, 0), 0, 0)
                d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0), 0, 0)
                d.ExecNonQuery("sptInvoiceLineProjectInsert")

                ' Add the newly created invoice line key to the grid
                If d.ReturnValue < 0 Then
                  Select Case d.ReturnValue
                    Case -3
                      u.ErrorAdd("There is no default advance billing account setup " & _
                      "and it is required when creating an advance billing invoice")
                    Case -2
                      u.ErrorAdd("There is a class missing on item " & drv("ItemName"))
                    Case Else
                      u.ErrorAdd("There was a problem adding the lines for the expense items")
                  End Select

                  d.RemoveParameters(False)
                  d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
                  d.ExecNonQuery("sptInvoiceDelete")

                  Exit Sub
                End If

                lNewLineKey = d.ReturnValue
                dvItem.RowFilter = "ItemKey = " & drv("ItemKey")
                dvItem(0)("InvoiceLineKey") = lNewLineKey

              End If
            Next
          End If

          ' Grouping runs after all lines exist and starts from the project line key, which is 0
          ' when no project line was added.
          If miGroupByBillingItem = 1 Then
            d.RemoveParameters(False)
            d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
            d.AddParameter("@TopParentLineKey", lParentLineKey, 0, 0)
            d.AddParameter("@CalcInvoiceOrder", 0, 0, 0)
            d.ExecNonQuery("sptInvoiceLineGroupFFByBillingItem")
          End If

          ' Amounts are recalculated and lines reordered last, reusing the @InvoiceKey parameter
          ' for the ordering call.
          d.RemoveParameters(False)
          d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
          d.ExecNonQuery("sptInvoiceRecalcAmounts")

          d.AddParameter("@ParentLineKey", 0, 0, 0)
          d.AddParameter("@CurrentOrder", 0, 0, 0)
          d.AddParameter("@LineLevel", 0, 0, 0)
          d.ExecNonQuery("sptInvoiceOrder")
        End If

      End If

    End Sub


    ''' <summary>
    ''' Creates the percentage-of-estimate invoice. It re-reads the posted percentage and total with
    ''' error messages, and only when no error exists inserts a one-line invoice for mdTotalToBill.
    ''' Unlike the other modes, the procedure receives the estimate and department directly.
    ''' </summary>
    Private Sub CreateOneLineInvoice()

      ' Entry variables
      mdBudgetPercentage = u.OverrideBlank(Request.Form("BudgetPercentage"), 0, "The percentage of the budget is not a valid number", 4)
      ' Negative percentages are raised to 0. The percentage itself is not passed to the
      ' procedure; only the total is.
      If mdBudgetPercentage <= 0 Then
        mdBudgetPercentage = 0
      End If
      ' The total is not clamped, so the posted total goes to the database as entered.
      mdTotalToBill = u.OverrideBlank(Request.Form("TotalToBill"), 0, "Total To Bill is not a valid number", 2)

      ' Any error, including one added by ValidateForm or by the reads above, skips the insert.
      If u.ErrorCount > 0 Then
        ' Do nothing.
      Else

        ' Add the invoice header
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
        d.AddParameter("@UserKey", s.Session("LoggedUserKey", 0), 0, 0)
        d.AddParameter("@InvoiceAmount", mdTotalToBill, 0, 0)
        d.AddParameter("@AdvanceBilling", miAdvancedBilling, 0, 0)
        If mlProjectClassKey > 0 Then
          d.AddParameter("@ClassKey", u.DBValue(mlProjectClassKey, 0), 0, 0)
        Else
          d.AddParameter("@ClassKey", u.DBValue(mlClassKey, 0), 0, 0)
        End If
        d.AddParameter("@EstimateKey", u.DBValue(mlEstimateKey, 0), 0, 0)
        d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0), 0, 0)
        d.ExecNonQuery("sptInvoiceInsertProjectOneLine")
        mlNewInvoiceKey = d.ReturnValue
        ' -1 means the project has no client. Any other non-positive key is a general failure.
        ' Either one leaves mlNewInvoiceKey at or below 0, which keeps Page_Load from opening an invoice.
        If mlNewInvoiceKey = -1 Then
          u.ErrorAdd("You must assign a " & s.LangS("Client") & " to the project before you can bill it")
        ElseIf mlNewInvoiceKey <= 0 Then
          u.ErrorAdd("There was an error creating the invoice")
        End If
      End If
    End Sub

    '------------
    ' Create an invoice line for each billing item that a user entered an amount for
    '------------
    Private Sub CreateBillingItemInvoice()
      ' Builds a billing-item invoice. Posted BVALUE amounts are written into the billing item
      ' summary rows keyed by WorkTypeKey, the header is inserted, and each selected, nonzero row
      ' becomes a line under an optional project group line. The invoice is deleted if any line
      ' insert fails.
      Dim dv As DataView
      Dim drv As DataRowView
      Dim dvBudget As DataView

      ' Entry variables
      Dim mdValue As Double

      Dim lNewLineKey As Long = 0
      Dim lKey As Long
      Dim bIsSelected As Boolean
      Dim lAdvLineKey As Long = 0

      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      If mlEstimateKey = 0 Then
        dv = d.ExecuteDataView("spRptBillingItemSummary")
      Else
        d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
        dv = d.ExecuteDataView("spRptBillingItemSummaryByEstimate")
      End If

      ' Build the invoice lines
      dvBudget = dv.Table.Copy.DefaultView
      For Each drv In dvBudget
        ' The amount is read by WorkTypeKey, matching FormatBillingItemInput3. A value that is not
        ' a number adds a message naming the billing item.
        mdValue = u.OverrideBlank(Request.Form("BVALUE" & drv("WorkTypeKey")), 0, "The amount for billing item " & drv("WorkTypeName") & " is not a valid number", 2)
        dv.RowFilter = "WorkTypeKey = " & drv("WorkTypeKey")
        dv(0)("InvoiceLineAmount") = mdValue
      Next drv
      dv.RowFilter = ""
      dv.Sort = "WorkTypeName"

      ' Add the invoice header

      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      d.AddParameter("@UserKey", s.Session("LoggedUserKey", 0), 0, 0)
      d.AddParameter("@AdvanceBilling", miAdvancedBilling, 0, 0)
      ' The header class follows the same project-over-form rule as the other modes.
      If mlProjectClassKey > 0 Then
        d.AddParameter("@ClassKey", u.DBValue(mlProjectClassKey, 0), 0, 0)
      Else
        d.AddParameter("@ClassKey", u.DBValue(mlClassKey, 0), 0, 0)
      End If
      d.ExecNonQuery("sptInvoiceInsertProject")
      mlNewInvoiceKey = d.ReturnValue
      If mlNewInvoiceKey = -1 Then
        u.ErrorAdd("You must assign a " & s.LangS("Client") & " to the project before you can bill it")
      Else

        If mlNewInvoiceKey <= 0 Then

          u.ErrorAdd("There was an error creating the invoice")

        Else

          ' Add the invoice lines
          If miAddProjectLine = 1 Then
            ' Returns 0 when the group line is not added or its insert fails, in which case the
            ' lines are inserted with no parent.
            lAdvLineKey = AddProjectLine(mlNewInvoiceKey)
          End If

          ' This is the count of the copy made before the header insert. It has the same rows as
          ' dv, so it only skips the loop when the summary returned nothing.
          If dvBudget.Count > 0 Then

            dvBudget = dv.Table.Copy.DefaultView
            If miAllowZeroLines = 0 Then
              dvBudget.RowFilter = "InvoiceLineAmount <> 0"
            End If
            dvBudget.Sort = "WorkTypeName"
            For Each drv In dvBudget

              lKey = drv("WorkTypeKey")
              ' The checkbox is named BUSE plus the WorkTypeKey.
              bIsSelected = IsSelectedOnGrid("B", lKey)

              If bIsSelected = TRUE Then

                d.RemoveParameters(False)
                d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
                d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
                d.AddParameter("@Description", drv("WorkTypeName"), 0, 0)
                d.AddParameter("@LineType", 2, 0, 0)
                d.AddParameter("@WorkTypeKey", drv("WorkTypeKey"), 0, 0)
                ' The billing item is sent as @WorkTypeKey, while @Entity and @EntityKey stay
                ' null, unlike service and item lines.
                d.AddParameter("@ParentLineKey", lAdvLineKey, 0, 0)
                d.AddParameter("@LineAmount", drv("InvoiceLineAmount"), 0, 0)
                d.AddParameter("@Taxable", u.OverrideNull(drv("Taxable"), 0), 0, 0)
                d.AddParameter("@Taxable2", u.OverrideNull(drv("Taxable2"), 0), 0, 0)
                d.AddParameter("@AdvanceBilling", miAdvancedBilling, 0, 0)
                d.AddParameter("@TaskKey", DBNull.Value, 0, 0)
                d.AddParameter("@Entity", DBNull.Value, 0, 0)
                d.AddParameter("@EntityKey", DBNull.Value, 0, 0)
                d.AddParameter("@DefaultClassKey", u.DBValue(mlClassKey, 0), 0, 0)
                d.AddParameter("@EstimateKey", u.DBValue(mlEstimateKey, 0), 0, 0)
                d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0), 0, 0)
                d.ExecNonQuery("sptInvoiceLineProjectInsert")

                ' Add the newly created invoice line key to the grid
                If d.ReturnValue < 0 Then
                  ' The error codes are handled as in CreateItemInvoice: -3 for the advance
                  ' billing account, -2 for a missing class. The invoice is then deleted and the
                  ' method exits.
                  Select Case d.ReturnValue
                    Case -3
                      u.ErrorAdd("There is no default advance billing account setup " & _
                        "and it is required when creating an advance billing invoice")
                    Case -2
                      u.ErrorAdd("There is a class missing on item " & drv("WorkTypeName"))
                    Case Else
                      u.ErrorAdd("There was a problem adding the lines for the expense items")
                  End Select

                  d.RemoveParameters(False)
                  d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
                  d.ExecNonQuery("sptInvoiceDelete")

                  Exit Sub
                Else
                  lNewLineKey = d.ReturnValue
                  dv.RowFilter = "WorkTypeKey = " & drv("WorkTypeKey")
                  dv(0)("InvoiceLineKey") = lNewLineKey
                End If

              End If

            Next
          End If

          ' Amounts are recalculated and lines ordered only after every line exists.
          d.RemoveParameters(False)
          d.AddParameter("@InvoiceKey", mlNewInvoiceKey, 0, 0)
          d.ExecNonQuery("sptInvoiceRecalcAmounts")

          d.AddParameter("@ParentLineKey", 0, 0, 0)
          d.AddParameter("@CurrentOrder", 0, 0, 0)
          d.AddParameter("@LineLevel", 0, 0, 0)
          d.ExecNonQuery("sptInvoiceOrder")
        End If
      End If
    End Sub

    Private Function AddProjectLine(ByVal lInvoiceKey As Long) As Long
      Dim lReturn As Long = 0

      d.RemoveParameters(False)
      d.AddParameter("@InvoiceKey", lInvoiceKey, 0, 0)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      d.AddParameter("@TaskKey", DBNull.Value, 0, 0)
      d.AddParameter("@LineSubject", gsProjectName, 0, 0)
      d.AddParameter("@LineDescription", DBNull.Value, 0, 0)
      d.AddParameter("@BillFrom", 1, 0, 0)
      d.AddParameter("@Quantity", 0, 0, 0)
      d.AddParameter("@UnitAmount", 0, 0, 0)
      d.AddParameter("@TotalAmount", 0, 0, 0)
      d.AddParameter("@LineType", 1, 0, 0)   'Group
      d.AddParameter("@ParentLineKey", 0, 0, 0)
      d.AddParameter("@SalesAccountKey", DBNull.Value, 0, 0)
      d.AddParameter("@ClassKey", DBNull.Value, 0, 0)
      d.AddParameter("@Taxable", 0, 0, 0)
      d.AddParameter("@Taxable2", 0, 0, 0)
      d.AddParameter("@WorkTypeKey", DBNull.Value, 0, 0)
      d.AddParameter("@PostSalesUsingDetail", 0, 0, 0)
      d.AddParameter("@Entity", DBNull.Value, 0, 0)
      d.AddParameter("@EntityKey", DBNull.Value, 0, 0)
      d.AddParameter("@OfficeKey", DBNull.Value, 0, 0)
      d.AddParameter("@DepartmentKey", DBNull.Value, 0, 0)

      ' Registers the output parameter before execution so that the new line's key can be read
      ' back afterwards.
      d.AddIdentity("@oIdentity")
      d.ExecNonQuery("sptInvoiceLineInsertMassBilling")

      If d.ReturnValue > 0 Then
        lReturn = d.GetIdentity("@oIdentity")
      End If

      Return lReturn

    End Function

    ''' <summary>
    ''' Runs the framework's fee rollup for this project after an invoice is created. Page_Load
    ''' calls it only when creation succeeded.
    ''' </summary>
    Private Sub ProjectRollup()
      f.ProjectRollup(0, glProjectKey, GALTEVIO.Framework.ProjectRollupTranType.Fees, 1, 1, 1, 1, 1, 0)
    End Sub

    ''' <summary>
    ''' Markup for the mode drop-down. Its option values are the miInvoiceBy codes that Page_Load
    ''' dispatches on, with the current mode passed in to be selected.
    ''' </summary>
    Protected Function InvoiceByDD() As String
      InvoiceByDD = u.DDSetSelected("<option value='1'>Percentage of Estimate</option>" & _
                                                          "<option value='2'>Percentage of Task</option>" & _
                                                          "<option value='3'>Percentage of Service / Item</option>" & _
                                                          "<option value='4'>Percentage of Billing Item</option>", miInvoiceBy)
    End Function

    ''' <summary>
    ''' Option values 0 and 1 are the miFixedFeeCalcMethod codes that GetDefaultPercentage reads.
    ''' </summary>
    Protected Function FixedFeeCalcMethodDD() As String
      FixedFeeCalcMethodDD = u.DDSetSelected("<option value='0'>Percentage of Remaining</option>" & _
                                             "<option value='1'>Percentage of Estimate Total</option>", miFixedFeeCalcMethod)
    End Function

    ''' <summary>
    ''' Department options for the session's company, with the posted department passed in as the
    ''' selection.
    ''' </summary>
    Protected Function DepartmentDD() As String
      DepartmentDD = f.GetDepartmentDD(s.CompanyKey, 1, "", mlDepartmentKey)

    End Function

    ''' <summary>
    ''' Loads the task summary for the project or estimate and adds per-row budget and remaining
    ''' amounts. It rolls the numeric columns up to summary tasks, builds msKeys from the billable
    ''' tasks, trims the grid for the current mode and binds it.
    ''' </summary>
    Private Sub GetTaskList()
      Dim dv As DataView
      Dim drv, drv2 As DataRowView

      ' Get the list of tasks
      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      If mlEstimateKey = 0 Then
        d.AddParameter("@IncludeNullTaskLines", 1, 0, 0)
        dv = d.ExecuteDataView("spRptTaskSummary")
      Else
        d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
        d.AddParameter("@IncludeNullTaskLines", 1, 0, 0)
        dv = d.ExecuteDataView("spRptTaskSummaryByEstimate")
      End If

      If d.Populated Then
        ' Three columns are added to the result; RemainingInv and BudgetAmount are filled below.
        dv.Table.Columns.Add("Remaining", System.Type.GetType("System.Double"))
        dv.Table.Columns.Add("RemainingInv", System.Type.GetType("System.Double"))
        dv.Table.Columns.Add("BudgetAmount", System.Type.GetType("System.Double"))
        For Each drv In dv
          ' Remaining = estimated labor + expenses + approved change orders - billed. For example,
          ' 5,000 + 1,000 + 500 + 0 - 2,000 = 4,500. FormatTaskInput2 sends this as HVALUE, with
          ' negative values sent as 0.
          drv("RemainingInv") = u.OverrideNull(drv("EstLabor"), 0.0, 2) + u.OverrideNull(drv("EstExpenses"), 0.0, 2) + u.OverrideNull(drv("ApprovedCOLabor"), 0.0, 2) + u.OverrideNull(drv("ApprovedCOExpense"), 0.0, 2) - u.OverrideNull(drv("AmountBilled"), 0.0, 2)
          drv("BudgetAmount") = u.OverrideNull(drv("EstLabor"), 0.0, 2) + u.OverrideNull(drv("EstExpenses"), 0.0, 2) + u.OverrideNull(drv("ApprovedCOLabor"), 0.0, 2) + u.OverrideNull(drv("ApprovedCOExpense"), 0.0, 2)
        Next

        ' RollupValues is given the TaskKey/SummaryTaskKey link for each numeric column, so
        ' summary rows also show figures. BudgetAmount is not in this list.
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "EstHours")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "ApprovedCOHours")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "EstLabor")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "ApprovedCOLabor")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "EstExpenses")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "ApprovedCOExpense")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "ActHours")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "ActualLabor")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "ExpReceiptAmt")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "MiscCostAmt")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "VoucherAmt")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "OpenPOAmt")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "AmountBilled")
        u.RollupValues(dv, "TaskKey", "SummaryTaskKey", "RemainingInv")

        ' msKeys lists only billable tasks and leaves out the no-task row (-1), in project order.
        ' For example, tasks 12, 15 and 20 give "12|15|20".
        dv.RowFilter = "BudgetTaskType = 2 AND TaskKey <> -1"
        dv.Sort = "ProjectOrder"
        msKeys = ""
        For Each drv2 In dv
          msKeys = msKeys & drv2("TaskKey") & "|"
        Next
        ' Clears the filter so the grid is bound to every row, including phases.
        dv.RowFilter = ""
        If msKeys.Length > 0 Then
          ' Drops the trailing "|" left by the loop.
          msKeys = Left(msKeys, msKeys.Length - 1)
        End If
      End If

      ' In one-line mode the amounts come from the single percentage and total fields, and
      ' RemoveItem(1) is called three times on the task grid.
      If miInvoiceBy = 1 Then
        TaskList.RemoveItem(1)
        TaskList.RemoveItem(1)
        TaskList.RemoveItem(1)
      End If

      ' With no estimate selected, the grid's "total" item is removed.
      If mlEstimateKey = 0 Then
        TaskList.RemoveItem("total")
      End If

      ' Rows whose BudgetTaskType is 1 are set as both the ignore-total value and the bold value,
      ' matching the bold markup that FormatName gives them.
      TaskList.IgnoreTotalField = "BudgetTaskType"
      TaskList.IgnoreTotalValue = 1
      TaskList.BoldField = "BudgetTaskType"
      TaskList.BoldValue = 1
      TaskList.s = s
      TaskList.Theme = mlTheme

      TaskList.DataSource = dv
      TaskList.DataBind()

    End Sub

    ''' <summary>
    ''' Loads the service summary for the project or estimate, adds budget and remaining amounts,
    ''' limits the rows to services with any budget, change order, actual hours or billing, builds
    ''' msServiceKeys and binds the service grid.
    ''' </summary>
    Private Sub GetServiceList()
      Dim dvList As DataView
      Dim drv, drv2 As DataRowView

      ' Get the list of services
      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      If mlEstimateKey = 0 Then
        dvList = d.ExecuteDataView("spRptServiceSummary")
      Else
        d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
        dvList = d.ExecuteDataView("spRptServiceSummaryByEstimate")
      End If
      If d.Populated Then
        dvList.Table.Columns.Add("Remaining", System.Type.GetType("System.Double"))
        dvList.Table.Columns.Add("BudgetAmount", System.Type.GetType("System.Double"))
        For Each drv In dvList
          ' Remaining = budget + change orders - billed; for example, 3,000 + 200 - 1,000 = 2,200.
          ' RemainingInv is written without being added above, so the summary procedure's result
          ' must already include that column.
          drv("RemainingInv") = u.OverrideNull(drv("BudgetAmt"), 0.0, 2) + u.OverrideNull(drv("COAmt"), 0.0, 2) - u.OverrideNull(drv("AmountBilled"), 0.0, 2)
          drv("BudgetAmount") = u.OverrideNull(drv("BudgetAmt"), 0.0, 2) + u.OverrideNull(drv("COAmt"), 0.0, 2)
        Next
        ' This filter also decides which services CreateItemInvoice can receive checked rows for,
        ' because only rows shown here render inputs.
        dvList.RowFilter = "BudgetHrs <> 0.0 OR COHrs <> 0.0 OR ActHrs <> 0.0 OR AmountBilled > 0.0 OR AllEstimatesAmountBilled > 0.0 "
        dvList.Sort = "Description"
        For Each drv2 In dvList
          ' Appended onto whatever msServiceKeys already holds, which is the empty string the
          ' field starts with.
          msServiceKeys = msServiceKeys & drv2("ServiceKey") & "|"
        Next
        If msServiceKeys.Length > 0 Then
          msServiceKeys = Left(msServiceKeys, msServiceKeys.Length - 1)
        End If
      End If

      If mlEstimateKey = 0 Then
        ServiceList.RemoveItem("total")
      End If

      ServiceList.s = s
      ServiceList.Theme = mlTheme

      ServiceList.DataSource = dvList
      ServiceList.DataBind()

    End Sub

    ''' <summary>
    ''' Same flow as GetServiceList for expense items, using amounts, open purchase orders and
    ''' billing as the filter and ItemName as the order, and filling msItemKeys.
    ''' </summary>
    Private Sub GetItemList()
      Dim dvList As DataView
      Dim drv, drv2 As DataRowView

      ' Get the list of items
      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      If mlEstimateKey = 0 Then
        dvList = d.ExecuteDataView("spRptExpenseSummary")
      Else
        d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
        dvList = d.ExecuteDataView("spRptExpenseSummaryByEstimate")
      End If
      If d.Populated Then
        dvList.Table.Columns.Add("Remaining", System.Type.GetType("System.Double"))
        dvList.Table.Columns.Add("BudgetAmount", System.Type.GetType("System.Double"))
        For Each drv In dvList
          ' Same remaining rule as for services, and the RemainingInv column must likewise come
          ' from the procedure.
          drv("RemainingInv") = u.OverrideNull(drv("BudgetAmt"), 0.0, 2) + u.OverrideNull(drv("COAmt"), 0.0, 2) - u.OverrideNull(drv("AmountBilled"), 0.0, 2)
          drv("BudgetAmount") = u.OverrideNull(drv("BudgetAmt"), 0.0, 2) + u.OverrideNull(drv("COAmt"), 0.0, 2)
        Next
        ' Items with no budget, change order, open PO, actual amount or billing are hidden and get
        ' no inputs.
        dvList.RowFilter = "BudgetAmt <> 0.0 OR COAmt <> 0.0 OR OpenPOAmt <> 0.0 OR ActAmt <> 0.0 OR AmountBilled > 0.0 OR AllEstimatesAmountBilled > 0.0"
        dvList.Sort = "ItemName"
        For Each drv2 In dvList
          msItemKeys = msItemKeys & drv2("ItemKey") & "|"
        Next
        If msItemKeys.Length > 0 Then
          msItemKeys = Left(msItemKeys, msItemKeys.Length - 1)
        End If
      End If

      If mlEstimateKey = 0 Then
        ItemList.RemoveItem("total")
      End If

      ItemList.s = s
      ItemList.Theme = mlTheme

      ItemList.DataSource = dvList
      ItemList.DataBind()

    End Sub

    ''' <summary>
    ''' Billing-item version of the list: it computes budget and remaining from estimated labor and
    ''' expenses, filters out inactive billing items, builds msBillingItemKeys from WorkTypeKey and
    ''' binds the grid.
    ''' </summary>
    Private Sub GetBillingItemList()
      Dim dv As DataView
      Dim drv, drv2 As DataRowView

      ' Get the list of billing items
      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      If mlEstimateKey = 0 Then
        dv = d.ExecuteDataView("spRptBillingItemSummary")
      Else
        d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
        dv = d.ExecuteDataView("spRptBillingItemSummaryByEstimate")
      End If
      If d.Populated Then
        dv.Table.Columns.Add("Remaining", System.Type.GetType("System.Double"))
        dv.Table.Columns.Add("BudgetAmount", System.Type.GetType("System.Double"))
        For Each drv In dv
          ' Remaining = estimated labor + estimated expenses - billed; for example, 2,000 + 500 -
          ' 2,700 = -200, which FormatBillingItemInput2 sends as 0.
          drv("RemainingInv") = u.OverrideNull(drv("EstLabor"), 0.0, 2) + u.OverrideNull(drv("EstExpenses"), 0.0, 2) - u.OverrideNull(drv("AmountBilled"), 0.0, 2)
          drv("BudgetAmount") = u.OverrideNull(drv("EstLabor"), 0.0, 2) + u.OverrideNull(drv("EstExpenses"), 0.0, 2)
        Next
        ' BudgetAmount is the column computed just above, so a billing item with an estimate but
        ' no activity still shows.
        dv.RowFilter = "BudgetAmount <> 0.0 OR ActLabor <> 0.0 OR OpenPOAmt <> 0.0 OR ActExpenses <> 0.0 OR AmountBilled > 0.0 OR AllEstimatesAmountBilled > 0.0"
        dv.Sort = "WorkTypeName"
        For Each drv2 In dv
          msBillingItemKeys = msBillingItemKeys & drv2("WorkTypeKey") & "|"
        Next
        If msBillingItemKeys.Length > 0 Then
          msBillingItemKeys = Left(msBillingItemKeys, msBillingItemKeys.Length - 1)
        End If
      End If

      If mlEstimateKey = 0 Then
        BillingItemList.RemoveItem("total")
      End If

      BillingItemList.s = s
      BillingItemList.Theme = mlTheme

      BillingItemList.DataSource = dv
      BillingItemList.DataBind()

    End Sub


    ''' <summary>
    ''' Shows the project's existing invoice lines and hides the grid when there are none.
    ''' </summary>
    Private Sub GetInvoiceLines()
      Dim dvList As DataView

      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      dvList = d.ExecuteDataView("sptInvoiceLineGetProjectLines")
      InvoiceList.DataSource = dvList
      InvoiceList.s = s
      InvoiceList.Theme = mlTheme

      InvoiceList.DataBind()

      InvoiceList.Visible = d.Populated

    End Sub


    ''' <summary>
    ''' Estimate drop-down for the project with an "All" entry, selected by mlEstimateKey. Choosing
    ''' "All" leaves the estimate key at 0, which makes every summary call use the non-estimate
    ''' procedure.
    ''' </summary>
    Protected Function EstimateDD() As String
      Dim sOptions As String
      Dim dv As DataView

      d.RemoveParameters(False)
      d.AddParameter("@ProjectKey", glProjectKey, 0, 0)
      dv = d.ExecuteDataView("sptEstimateGetDD")

      sOptions = u.DDBuildDropDown(dv, "EstimateFullName", "EstimateKey", "All")
      Return u.DDSetSelected(sOptions, mlEstimateKey)

    End Function

    ''' <summary>
    ''' Renders a task's label for the grid: bold for phases (BudgetTaskType 1), indented by level,
    ''' showing "ID - Name", the name alone, or the ID alone when there is no name. A null
    ''' BudgetTaskType counts as 2, so it is not bold.
    ''' </summary>
    Protected Function FormatName(ByVal row As DataRowView) As String
      Dim sRet As String = ""

      If u.OverrideNull(row("BudgetTaskType"), 2) = 1 Then
        sRet = "<b>"
      End If
      sRet = sRet & "<nobr>"
      ' The indent is a blank image 20 pixels wide for each level; TaskLevel 2 gives width=40, and
      ' a null level gives 0.
      sRet = sRet & "<img src='../images/blank.gif' height=1 width=" & (20 * u.OverrideNull(row("TaskLevel"), 0)) & " >"
      If Len(u.OverrideNull(row("TaskName"))) > 0 Then
        If Len(u.OverrideNull(row("TaskID"))) > 0 Then
          ' The ID and name are HTML-encoded because they are written straight into the cell
          ' markup.
          sRet = sRet & System.Web.HttpUtility.HtmlEncode(u.OverrideNull(row("TaskID"))) & " - " & System.Web.HttpUtility.HtmlEncode(u.OverrideNull(row("TaskName")))
        Else
          sRet = sRet & System.Web.HttpUtility.HtmlEncode(u.OverrideNull(row("TaskName")))
        End If
      Else
        sRet = sRet & System.Web.HttpUtility.HtmlEncode(u.OverrideNull(row("TaskID")))
      End If
      sRet = sRet & "</nobr>"
      If u.OverrideNull(row("BudgetTaskType"), 2) = 1 Then
        sRet = sRet & "</b>"
      End If
      Return sRet

    End Function

    ''' <summary>
    ''' Checkbox for a billable task, named USE plus the task key, which IsSelectedOnGrid("") reads
    ''' back. Phase rows get a blank cell instead.
    ''' </summary>
    Protected Function FormatTaskInput1(ByVal row As DataRowView) As String
      Dim lKey As Long
      Dim sRet As String

      lKey = u.OverrideNull(row("TaskKey"), 0)
      ' The no-task row's -1 becomes 0 here, as CreateTaskInvoice expects when it reads the form.
      If lKey = -1 Then
        lKey = 0
      End If
      If row("BudgetTaskType") = 2 Then
        sRet = "<input type='checkbox' name='USE" & lKey & "' onclick=" & Chr(34) & "CheckTask('" & lKey & "');" & Chr(34) & ">"
        Return sRet
      Else
        Return "&nbsp;"
      End If

    End Function

    ''' <summary>
    ''' Percentage box for a billable task, plus hidden remaining (HVALUE) and budget (HBUDGETVALUE)
    ''' amounts for the CalcP browser function. The field names use the same key as the other task
    ''' inputs.
    ''' </summary>
    Protected Function FormatTaskInput2(ByVal row As DataRowView) As String
      Dim lKey As Long
      Dim sRet As String

      lKey = u.OverrideNull(row("TaskKey"), 0)
      If lKey = -1 Then
        lKey = 0
      End If

      If row("BudgetTaskType") = 2 Then
        sRet = sRet & "<input type='text' size='7' class='textbox' name='PERC" & lKey & "' value=0 onchange=" & Chr(34) & "CalcP('" & lKey & "');" & Chr(34) & ">"
        ' A negative remaining amount is sent as 0, so the browser is not given a negative
        ' remaining amount for the task.
        If u.OverrideNull(row("RemainingInv"), 0.0, 2) < 0 Then
          sRet = sRet & "<input type='hidden' name='HVALUE" & lKey & "' value=0 >"
        Else
          sRet = sRet & "<input type='hidden' name='HVALUE" & lKey & "' value=" & row("RemainingInv") & " >"
        End If
        sRet = sRet & "<input type='hidden' name='HBUDGETVALUE" & lKey & "' value=" & row("BudgetAmount") & " >"
        Return sRet
      Else
        Return "&nbsp;"
      End If
    End Function

    ''' <summary>
    ''' Amount box named VALUE plus the task key. This is the only task field CreateTaskInvoice
    ''' reads for the amount; the percentage box is not posted to any line.
    ''' </summary>
    Protected Function FormatTaskInput3(ByVal row As DataRowView) As String
      Dim lKey As Long
      Dim sRet As String

      lKey = u.OverrideNull(row("TaskKey"), 0)
      If lKey = -1 Then
        lKey = 0
      End If

      If row("BudgetTaskType") = 2 Then
        sRet = sRet & "<input type='text' size='10' class='numbertextbox' name='VALUE" & lKey & "' value=0 onchange=" & Chr(34) & "CalcA('" & lKey & "');" & Chr(34) & ">"
        Return sRet
      Else
        Return "&nbsp;"
      End If

    End Function


    ''' <summary>
    ''' Checkbox for a service ("S") or item ("I") row, named with that prefix plus USE and the key.
    ''' Any other type leaves lKey at 0.
    ''' </summary>
    Protected Function FormatItemInput1(ByVal sType As String, ByVal row As DataRowView) As String
      Dim lKey As Long
      Dim sRet As String

      Select Case sType
        Case "S"
          lKey = row("ServiceKey")
        Case "I"
          lKey = row("ItemKey")
      End Select

      sRet = "<input type='checkbox' name='" & sType & "USE" & lKey & "' onclick=" & Chr(34) & "CheckItem('" & sType & "','" & lKey & "');" & Chr(34) & ">"
      Return sRet

    End Function

    ''' <summary>
    ''' Percentage box and hidden remaining and budget amounts for a service or item row, all
    ''' prefixed with the type letter so the two grids' fields do not clash.
    ''' </summary>
    Protected Function FormatItemInput2(ByVal sType As String, ByVal row As DataRowView) As String
      Dim lKey As Long
      Dim sRet As String

      Select Case sType
        Case "S"
          lKey = row("ServiceKey")
        Case "I"
          lKey = row("ItemKey")
      End Select

      ' mdBudgetPercentage
      sRet = sRet & "<input type='text' size='7' class='textbox' name='" & sType & "PERC" & lKey & "' value=0 onchange=" & Chr(34) & "CalcItemP('" & sType & "','" & lKey & "');" & Chr(34) & ">"
      ' A negative remaining amount is sent as 0, as in the task grid.
      If u.OverrideNull(row("RemainingInv"), 0.0, 2) < 0 Then
        sRet = sRet & "<input type='hidden' name='" & sType & "HVALUE" & lKey & "' value=0 >"
      Else
        sRet = sRet & "<input type='hidden' name='" & sType & "HVALUE" & lKey & "' value=" & row("RemainingInv") & " >"
      End If
      sRet = sRet & "<input type='hidden' name='" & sType & "HBUDGETVALUE" & lKey & "' value=" & row("BudgetAmount") & " >"
      Return sRet

    End Function

    ''' <summary>
    ''' Amount box named with the type letter, VALUE and the key. CreateItemInvoice reads it back as
    ''' SVALUE or IVALUE.
    ''' </summary>
    Protected Function FormatItemInput3(ByVal sType As String, ByVal row As DataRowView) As String
      Dim lKey As Long
      Dim sRet As String

      Select Case sType
        Case "S"
          lKey = row("ServiceKey")
        Case "I"
          lKey = row("ItemKey")
      End Select

      ' mdTotalToBill
      sRet = sRet & "<input type='text' size='10' class='numbertextbox' name='" & sType & "VALUE" & lKey & "' value=0 onchange=" & Chr(34) & "CalcItemA('" & sType & "','" & lKey & "');" & Chr(34) & ">"
      Return sRet

    End Function

    ''' <summary>
    ''' Checkbox for a billing-item row, named BUSE plus the WorkTypeKey, with a null key treated as
    ''' 0.
    ''' </summary>
    Protected Function FormatBillingItemInput1(ByVal row As DataRowView) As String
      Dim lKey As Long
      Dim sRet As String

      lKey = u.OverrideNull(row("WorkTypeKey"), 0)

      sRet = "<input type='checkbox' name='BUSE" & lKey & "' onclick=" & Chr(34) & "CheckBillingItem('" & lKey & "');" & Chr(34) & ">"
      Return sRet

    End Function

    ''' <summary>
    ''' Percentage box with hidden remaining and budget amounts for a billing item, using the
    ''' B-prefixed names that CalcBillingItemP receives the key for. A negative remaining amount is
    ''' again sent as 0.
    ''' </summary>
    Protected Function FormatBillingItemInput2(ByVal row As DataRowView) As String
      Dim lKey As Long
      Dim sRet As String

      lKey = u.OverrideNull(row("WorkTypeKey"), 0)

      ' mdBudgetPercentage
      sRet = sRet & "<input type='text' size='7' class='textbox' name='BPERC" & lKey & "' value=0 onchange=" & Chr(34) & "CalcBillingItemP('" & lKey & "');" & Chr(34) & ">"
      If u.OverrideNull(row("RemainingInv"), 0.0, 2) < 0 Then
        sRet = sRet & "<input type='hidden' name='BHVALUE" & lKey & "' value=0 >"
      Else
        sRet = sRet & "<input type='hidden' name='BHVALUE" & lKey & "' value=" & row("RemainingInv") & " >"
      End If
      sRet = sRet & "<input type='hidden' name='BHBUDGETVALUE" & lKey & "' value=" & row("BudgetAmount") & " >"
      Return sRet

    End Function

    ''' <summary>
    ''' Amount box named BVALUE plus the WorkTypeKey, which CreateBillingItemInvoice reads as the
    ''' line amount.
    ''' </summary>
    Protected Function FormatBillingItemInput3(ByVal row As DataRowView) As String
      Dim lKey As Long
      Dim sRet As String

      lKey = u.OverrideNull(row("WorkTypeKey"), 0)

      ' mdTotalToBill
      sRet = sRet & "<input type='text' size='10' class='numbertextbox' name='BVALUE" & lKey & "' value=0 onchange=" & Chr(34) & "CalcBillingItemA('" & lKey & "');" & Chr(34) & ">"
      Return sRet

    End Function


  End Class
End Namespace
