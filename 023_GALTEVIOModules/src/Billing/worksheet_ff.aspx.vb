' Drives the fixed-fee tab of a billing worksheet. It loads the worksheet header and the chosen
' estimate's budget figures, lets the user enter a percentage or amount per estimate, task,
' service or item, or billing item, saves those as fixed-fee lines, and moves the worksheet
' between statuses. Page_Load calls GetData first so saved header values exist, then on postback
' replaces them with posted form fields before dispatching the pressed command. The Get*List
' methods bind the grid for the current Invoice By mode and collect pipe-joined keys sent back as
' hidden fields, and the Format* functions emit inputs whose names the Update* methods read on the
' next post. Every stored-procedure call is preceded by d.RemoveParameters(False) and then its own
' AddParameter calls.
Namespace Billing
''' <summary>
''' Page fields carry state across Page_Load, the command methods and the binding functions called
''' from the markup; most are filled by GetData and may then be overwritten from the posted form.
''' </summary>
Public Class worksheet_ff
  Inherits GALTEVIO.Framework.Page

  Protected msLastProjectNumber As String

  ''' <summary>
  ''' Invoice By mode: 1 estimate, 2 task, 3 service and item, 4 billing item, as listed in
  ''' InvoiceByDD. It picks both the grid that Page_Load binds and the Update* method that Update
  ''' runs.
  ''' </summary>
  Protected miInvoiceBy As Short = 1
  ''' <summary>
  ''' Percentage of the estimate budget, held to four decimals; only the mode 1 save path,
  ''' UpdateEstimate, stores it.
  ''' </summary>
  Protected mdBudgetPercentage As Double

  ''' <summary>
  ''' Pipe-joined keys of the rows that received input boxes, built by the Get*List methods and sent
  ''' as hidden fields Keys, SKeys, IKeys and BKeys; for example task keys 12 and 0 give "12|0".
  ''' </summary>
  Protected msKeys As String = ""
  Protected msServiceKeys As String = ""
  Protected msItemKeys As String = ""
  Protected msBillingItemKeys As String = ""

  Protected mbHasApprovedEstimates As Boolean
  Dim mlNewInvoiceKey As Long = 0

  ''' <summary>
  ''' Zero means no estimate is chosen; it selects the non-estimate list procedures everywhere and
  ''' is written as NULL by UpdateBillingHeader.
  ''' </summary>
  Protected mlEstimateKey As Long = 0
  ''' <summary>
  ''' 0 for percentage of remaining and 1 for percentage of estimate total, as listed in
  ''' FixedFeeCalcMethodDD; GetDefaultPercentage branches on it.
  ''' </summary>
  Protected miFixedFeeCalcMethod As Short = 0
  Protected miFixedFeeGroupByBI As Short = 0

  Protected mlProjectKey As Long
  Protected msProjectNumber As String
  Protected msProjectName As String
  Protected mlBillingKey As Long
  Protected mlBillingID As Long
  Protected miSource As Short
  Protected mlApprover As Long
  ''' <summary>
  ''' Worksheet status; the command methods request 2 on submit, 3 on reject, 4 on approve and 1 on
  ''' unapprove.
  ''' </summary>
  Protected miStatus As Short
  ''' <summary>
  ''' Count of saved fixed-fee lines; zero on first view makes Page_Load apply the default
  ''' percentage and total.
  ''' </summary>
  Protected miFFCount As Short
  Protected miParentWorksheet As Short
  Protected miAdvanceBill As Short
  Protected mdTotalToBill As Double
  ''' <summary>
  ''' Estimate figures are filled by GetEstimateData, which never leaves the remaining amount below
  ''' zero.
  ''' </summary>
  Protected mdEstimateBudgetAmount As Double
  Protected mdBilledAmount As Double
  Protected mdEstimateRemainingAmount As Double
  Protected mlDepartmentKey As Long

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim sPath As String

    InitPage()

    ' Key and Source are read from the query string on every request, before GetData, which needs
    ' mlBillingKey.
    mlBillingKey = u.OverrideBlank(QS("BillingKey", False), 0, "")
    miSource = u.OverrideBlank(QS("Source", False), 0, "")

    'get the data
    GetData()

    ' On postback the header values GetData just loaded are replaced by the posted fields, so the
    ' page keeps what the user last had on screen even when nothing has been saved yet.
    If IsPostBack Then

      ' The estimate is read and GetEstimateData rerun here so that a Change* command below
      ' computes its defaults from the newly picked estimate's budget and remaining.
      mlEstimateKey = u.OverrideBlank(Request.Form("EstimateKey"), 0, "")
      GetEstimateData()

      miInvoiceBy = u.OverrideBlank(Request.Form("InvoiceBy"), 1, "")

      miFixedFeeCalcMethod = u.OverrideBlank(Request.Form("FixedFeeCalcMethod"), 0, "")

      mdBudgetPercentage = u.OverrideBlank(Request.Form("BudgetPercentage"), 0, "", 4)
      mdTotalToBill = u.OverrideBlank(Request.Form("TotalToBill"), 0, "", 2)

      mlDepartmentKey = u.OverrideBlank(Request.Form("DepartmentKey"), 0, "")
      miFixedFeeGroupByBI = u.OverrideBlank(Request.Form("FixedFeeGroupByBI"), 0, "")

      GetButton("Save", "CommandButton")

      ' The three Change* commands only recompute the default percentage and total; nothing is
      ' written. Save and the four status commands all go through Update before anything else.
      Select Case msCommandButton
        Case "SubmitForApproval" : SubmitForApproval()
        Case "Approve" : Approve()
        Case "Reject" : Reject()
        Case "Unapprove" : Unapprove()
        Case "Save" : Update()
        Case "ChangeEstimate" : Call GetDefaultPercentage()
        Case "ChangeInvoiceBy" : Call GetDefaultPercentage()
        Case "ChangeFixedFeeCalcMethod" : Call GetDefaultPercentage()
      End Select

    Else

      ' On first view only, a worksheet for which hasLab("billingWorksheet") is true is redirected
      ' to the other worksheet editor; the development install uses a different relative path.
      If Me.hasLab("billingWorksheet") Then
        sPath = "../platinum/default.aspx?aid=billing.worksheets.edit&k="
        If u.GetAppSetting("InstallLocation").ToLower = "development" Then
          sPath = "../../WJApp/default.aspx?aid=billing.worksheets.edit&k="
        End If
        Response.Redirect(sPath & mlBillingKey)
        Exit Sub
      End If

      ' Cleared so that the Format*Input3 functions render the saved amounts instead of zeroing
      ' them.
      msCommandButton = ""

      GetEstimateData()

      ' With no saved fixed-fee lines, the percentage and total loaded by GetData are replaced by
      ' defaults computed from the estimate.
      If miFFCount = 0 Then Call GetDefaultPercentage()


    End If

    'Check their rights. If they can't edit then show them the close button and get out
    If s.Right("billingeditinvoice") = False Then

      ' Without the edit right, anyone but the approver gets a close button and the rest of the
      ' page (lists, tabs, buttons, hidden fields) is skipped; the approver goes on unless the
      ' status is 2 or above 4.
      If mlApprover <> s.UserKey Then
        Call AddCloseScript()
        'make it a view only page so get out
        Exit Sub
      Else
        If miStatus > 4 Or miStatus = 2 Then
          Call AddCloseScript()
          Exit Sub
        End If
      End If
    End If

    'get the list
    If miInvoiceBy <= 2 Then
      ' Mode 1 also uses the task grid, with three columns removed inside GetTaskList.
      GetTaskList()
    ElseIf miInvoiceBy = 3 Then
      GetServiceList()
      GetItemList()
    ElseIf miInvoiceBy = 4 Then
      GetBillingItemList()
    End If

    GetBillingScheduleList()

    'get any existing invoices
    GetInvoiceLines()

    Snapshot.ProjectKey = mlProjectKey
    Snapshot.s = s

    'ok, set up the page buttons and tabs
    With ctlFormTabs
      .Theme = mlTheme

      ' Source sets the section, the crumb and, for 3, the header section and page; any other
      ' value sets none of them.
      Select Case miSource
        Case 0
          .CCSection = Framework.Controls.CCSection.Billing
          .AddCrumb("Edit Worksheet", "")
        Case 1
          .CCSection = Framework.Controls.CCSection.Billing
          .AddCrumb("Review Worksheet", "")
        Case 2
          .CCSection = Framework.Controls.CCSection.Billing
          .AddCrumb("Approve Worksheet", "")
        Case 3
          .CCSection = Framework.Controls.CCSection.Staff
          Header1.Section = "staff"
          Header1.PageID = "appr"
          .AddCrumb("Review Worksheet", "")
      End Select

      .AddTab("Worksheet Settings", u.BuildLink("worksheet_detail.aspx", "Source=" & miSource & "&BillingKey=" & mlBillingKey, False), 80, False)
      .AddSelectedTab("Fixed Fee", 80)
      ' The Transactions tab is left out when the worksheet is an advance bill.
      If miAdvanceBill = 0 Then
        .AddTab("Transactions", u.BuildLink("worksheet_tm.aspx", "Source=" & miSource & "&BillingKey=" & mlBillingKey, False), 80, False)
      End If

    End With

    'define the form buttons
    If miStatus < 4 Then
      ' Standard form buttons appear only while the status is below 4.
      With ctlFormButtons
        .AddStandardButtons(True, False)
        .StatusMsg = msStatus
      End With
    End If

    'Set up special buttons
    Select Case miStatus

      ' Status 1 or 3: an approver without the edit right may only submit for approval, while
      ' anyone with the right can approve directly.
      Case 1, 3
        If mlApprover = s.UserKey Then
          If s.Right("billingeditinvoice") Then
            'access to edit, so show the approve button
            ctlFormTabs.AddAction("Approve", "Submit('Approve');", "#")
          Else
            'access to view only, so show approve submit
            ctlFormTabs.AddAction("Submit for Approval", "Submit('SubmitForApproval');", "#")
          End If
        Else
          If s.Right("billingeditinvoice") Then
            ctlFormTabs.AddAction("Approve", "Submit('Approve');", "#")
          End If
        End If

      ' Status 2 is what SubmitForApproval requests; it offers Approve and Reject only to users
      ' with the edit right.
      Case 2
        If s.Right("billingeditinvoice") Then
          ctlFormTabs.AddAction("Approve", "Submit('Approve');", "#")
          ctlFormTabs.AddAction("Reject", "Submit('Reject');", "#")
        End If

      Case 4
        ' Unapprove is offered on status 4 with no rights check at this point.
        ctlFormTabs.AddAction("Unapprove", "Submit('Unapprove');", "#")

    End Select

    'print options
    ctlFormTabs.AddAction("Print", "OpenPrintPopup();", "#")

    'define any fields that should be transfered to the page for validation and update
    AddField("Keys", msKeys)
    ' These key lists are filled only by the Get*List method that ran for the current mode, so for
    ' mode 4 only BKeys can be non-empty and for modes 1 and 2 only Keys.
    AddField("SKeys", msServiceKeys)
    AddField("IKeys", msItemKeys)
    AddField("BKeys", msBillingItemKeys)

    AddField("BillingKey", mlBillingKey)
    AddField("Source", miSource)

    ' The estimate figures here reflect any estimate change made on this postback, because
    ' GetEstimateData ran after the posted EstimateKey was read.
    AddField("EstimateRemainingAmount", mdEstimateRemainingAmount)
    AddField("BilledAmount", mdBilledAmount)
    AddField("EstimateBudgetAmount", mdEstimateBudgetAmount)

  End Sub

  ''' <summary>
  ''' Computes defaults only for mode 1; every other mode resets both the percentage and the total
  ''' to 0. With calc method 1, a budget of 10,000 and a remaining amount of 2,500 give 25% and a
  ''' total of 2,500; with method 0 the same remaining amount gives 100% and 2,500. A zero budget
  ''' (method 1) or a zero remaining amount gives 0 and 0.
  ''' </summary>
  Private Sub GetDefaultPercentage()
    Dim retVal, dTotalAmount As Double

    retVal = 0
    dTotalAmount = 0
    If miInvoiceBy = 1 Then
      If miFixedFeeCalcMethod = 1 Then
        If mdEstimateBudgetAmount > 0 And mdEstimateRemainingAmount > 0 Then
          retVal = (mdEstimateRemainingAmount / mdEstimateBudgetAmount * 100)
          If retVal < 0 Then retVal = 0
          ' Four decimals, the same precision used wherever the percentage is read.
          retVal = Math.Round(retVal, 4)
          dTotalAmount = mdEstimateRemainingAmount
        End If
      Else
        If mdEstimateRemainingAmount > 0 Then
          retVal = 100
          dTotalAmount = mdEstimateRemainingAmount

        End If
      End If
    End If
    mdBudgetPercentage = retVal
    mdTotalToBill = dTotalAmount

  End Sub

  ''' <summary>
  ''' Loads the header for mlBillingKey into the page fields. It runs at the start of every request
  ''' and again after saves and status changes, so fields such as miStatus match the database when
  ''' Page_Load builds the buttons.
  ''' </summary>
  Private Sub GetData()

    'Get the data
    'execute the proc
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    row = d.ExecuteDataRow("sptBillingGet")

    'set the page variables
    If d.Populated Then

      mlBillingID = u.OverrideNull(row("BillingID"))
      mlProjectKey = u.OverrideNull(row("ProjectKey"), 0)
      msProjectNumber = u.OverrideNull(row("ProjectNumber"))
      msProjectName = u.OverrideNull(row("ProjectName"))

      mlApprover = u.OverrideNull(row("Approver"), 0)
      miStatus = u.OverrideNull(row("Status"), 0)
      ' Two decimals for the total and four for the percentage match the precision used when the
      ' posted values are read.
      mdTotalToBill = u.OverrideNull(row("FFTotal"), 0, 2)
      miFFCount = u.OverrideNull(row("FFCount"), 0)
      miAdvanceBill = u.OverrideNull(row("AdvanceBill"), 0)
      miParentWorksheet = u.OverrideNull(row("ParentWorksheet"), 0)

      ' The FixedFeeDisplay column holds the Invoice By mode, with 1 as the fallback passed in.
      miInvoiceBy = u.OverrideNull(row("FixedFeeDisplay"), 1)
      mdBudgetPercentage = u.OverrideNull(row("FFBudgetPercentage"), 0, 4)

      miFixedFeeCalcMethod = u.OverrideNull(row("FixedFeeCalcMethod"), 0)
      mlEstimateKey = u.OverrideNull(row("EstimateKey"), 0)
      mlDepartmentKey = u.OverrideNull(row("DepartmentKey"), 0)
      miFixedFeeGroupByBI = u.OverrideNull(row("FixedFeeGroupByBI"), 0)


    Else
      'no records returned, bad key passed in
      'send them back to the list
      Select Case miSource
        ' With no row for the key, the user is sent to a page chosen by Source; a Source outside 0
        ' to 3 falls through with the fields left as they were.
        Case 0 : Response.Redirect("worksheet_ff.aspx")
        Case 1 : Response.Redirect("worksheets_review.aspx")
        Case 2 : Response.Redirect("worksheets_approve.aspx")
        Case 3 : Response.Redirect("../approval/approval_list.aspx")
      End Select
    End If

  End Sub

  ''' <summary>
  ''' Fetches the budget, remaining and billed amounts for the project and the chosen estimate.
  ''' mlProjectKey must already be set by GetData, and an estimate key of 0 is passed as is.
  ''' </summary>
  Private Sub GetEstimateData()

    'Get the data
    'execute the proc
    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
    row = d.ExecuteDataRow("sptProjectGetEstimateDataForFF")

    'set the page variables
    If d.Populated Then

      mdEstimateBudgetAmount = u.OverrideNull(row("BudgetAmount"), 0, 2)
      mdEstimateRemainingAmount = u.OverrideNull(row("RemainingAmount"), 0, 2)
      ' Clamped at 0 so that GetDefaultPercentage and the hidden EstimateRemainingAmount field
      ' never carry a negative remaining amount.
      If mdEstimateRemainingAmount < 0 Then mdEstimateRemainingAmount = 0
      mdBilledAmount = u.OverrideNull(row("BilledAmount"), 0, 2)
    Else
      ' Without data all three are zero, which makes GetDefaultPercentage return a percentage and
      ' a total of 0.
      mdEstimateBudgetAmount = 0
      mdEstimateRemainingAmount = 0
      mdBilledAmount = 0
    End If

  End Sub

  ''' <summary>
  ''' Binds the project's billing schedule; the schedule table's visibility follows d.Populated as
  ''' left by this call.
  ''' </summary>
  Private Sub GetBillingScheduleList()

    'execute the proc
    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
    BillingSchedule.DataSource = d.ExecuteDataView("sptBillingScheduleGetList")
    BillingSchedule.s = s
    BillingSchedule.Theme = mlTheme
    BillingSchedule.DataBind()

    tblBillingSchedule.Visible = d.Populated

  End Sub

  ''' <summary>
  ''' Returns false if any error has been added during this request, including parse errors added
  ''' before it ran, not only the department check.
  ''' </summary>
  Private Function ValidateForm() As Boolean

    If mlDepartmentKey = 0 And s.RequireDepartments Then u.ErrorAdd("A Department is required")

    If u.ErrorCount > 0 Then ValidateForm = False Else ValidateForm = True

  End Function

  ''' <summary>
  ''' Saves the lines for the current mode only if validation passes. The header (mode, calc method,
  ''' group-by, estimate) is written and totals recalculated either way, then GetData reloads the
  ''' header and replaces the posted values. Mode 3 runs UpdateServices before UpdateItems, and only
  ''' UpdateServices issues the delete.
  ''' </summary>
  Protected Function Update()

    If ValidateForm() Then

      'ok, now update 
      Select Case miInvoiceBy
        Case 1 : UpdateEstimate()
        Case 2 : UpdateTasks()
        Case 3 : UpdateServices() : UpdateItems()
        Case 4 : UpdateBillingItems()
      End Select

    End If

    ' The header write sits outside the validation check, so a changed mode or estimate is kept
    ' even when the lines fail to save.
    UpdateBillingHeader()

    'And Get the Data one more time to refresh everything (will handle all of the calculations)
    GetData()

    ' The "(Updated)" notice appears only when neither validation nor the save added errors.
    If u.ErrorCount = 0 Then msStatus = "(Updated)"

  End Function

  ''' <summary>
  ''' Writes the mode settings and the estimate to tBilling with the numeric values placed in the
  ''' SQL text, then runs sptBillingRecalcTotals for the same key. For example, mode 2, method 0,
  ''' group 0, estimate 0 and key 55 end with "EstimateKey = NULL  Where BillingKey = 55".
  ''' </summary>
  Protected Sub UpdateBillingHeader()
    Dim sQuery As String

    sQuery = "Update tBilling Set FixedFeeDisplay = " & miInvoiceBy
    sQuery &= " ,FixedFeeCalcMethod = " & miFixedFeeCalcMethod
    sQuery &= " ,FixedFeeGroupByBI = " & miFixedFeeGroupByBI
    ' An estimate key of 0 is stored as NULL rather than 0.
    If mlEstimateKey = 0 Then
      sQuery &= " ,EstimateKey = NULL "
    Else
      sQuery &= " ,EstimateKey = " & mlEstimateKey
    End If
    sQuery &= " Where BillingKey = " & mlBillingKey

    d.RemoveParameters(False)
    d.ExecNonQuery(CommandType.Text, sQuery, True)

    'Update the totals
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.ExecNonQuery("sptBillingRecalcTotals")

  End Sub

  ''' <summary>
  ''' Mode 1 save: a single tEstimate line keyed by mlEstimateKey. The percentage and total are
  ''' parsed again, this time with error messages, and any error so far stops the method before the
  ''' existing lines are deleted.
  ''' </summary>
  Protected Sub UpdateEstimate()
    mdBudgetPercentage = u.OverrideBlank(Request.Form("BudgetPercentage"), 0, "The percentage of the budget is not a valid number", 4)
    ' A negative percentage is stored as 0.
    If mdBudgetPercentage <= 0 Then mdBudgetPercentage = 0

    mdTotalToBill = u.OverrideBlank(Request.Form("TotalToBill"), 0, "Total To Bill is not a valid number", 2)

    If u.ErrorCount > 0 Then Exit Sub

    'First, remove any existing ones
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBNull.Value, 0, 0)
    d.ExecNonQuery("sptBillingFixedFeeDelete")

    ' A negative total leaves the worksheet with no lines, because the delete has already run; a
    ' total of exactly 0 is still inserted.
    If mdTotalToBill < 0 Then Exit Sub

    'only save it for ones with values
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@Entity", "tEstimate", 0, 0)
    d.AddParameter("@EntityKey", mlEstimateKey, 0, 0)
    d.AddParameterDec("@Percentage", mdBudgetPercentage)
    d.AddParameter("@Amount", mdTotalToBill, 0, 0)
    d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0), 0, 0)
    d.ExecNonQuery("sptBillingFixedFeeInsert")


  End Sub

  ''' <summary>
  ''' Mode 2 save. It reloads the task list with the same procedures GetTaskList uses and writes
  ''' each posted VALUE/PERC pair into the matching row. If there are no errors, it deletes the
  ''' existing lines and inserts one tTask line for each billable task with an amount above 0.
  ''' </summary>
  Protected Sub UpdateTasks()
    Dim dTmpDetailAmount, dPercentage As Double

    'get the list of tasks
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    Dim View As DataView
    If mlEstimateKey = 0 Then
      View = d.ExecuteDataView("sptBillingFixedFeeGetTaskList")
    Else
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      View = d.ExecuteDataView("sptBillingFixedFeeGetTaskEstimateList")

    End If

    ' The loop walks a copy so that changing View.RowFilter inside it does not change the rows
    ' being enumerated; the edits land in View's own table, which the insert loop reads later.
    Dim STView As DataView = View.Table.Copy.DefaultView
    ' Type 2 rows are the billable tasks, the only rows that FormatTaskInput1 to 3 give inputs to.
    STView.RowFilter = "BudgetTaskType = 2"

    For Each mrowTask As DataRowView In STView
      Dim lTaskKey As Long = u.OverrideNull(mrowTask("TaskKey"))

      ' A TaskKey of -1 maps to 0, as in GetTaskList and the Format functions, so the form names
      ' line up, for example VALUE0 and PERC0.
      If lTaskKey = -1 Then lTaskKey = 0

      dTmpDetailAmount = u.OverrideBlank(Request.Form("VALUE" & lTaskKey), 0, "The task amount for " & mrowTask("TaskID") & " is not a valid number", 2)
      dPercentage = u.OverrideBlank(Request.Form("PERC" & lTaskKey), 0, "The task percentage for " & mrowTask("TaskID") & " is not a valid number", 4)

      ' A negative amount adds an error; zero is allowed and is simply skipped at insert time.
      If dTmpDetailAmount < 0 Then u.ErrorAdd("The task amount for " & mrowTask("TaskID") & " must be greater than 0")

      ' The filter uses the raw key (including -1) to find the row in the original view; View(0)
      ' is the single match.
      View.RowFilter = "TaskKey = " & mrowTask("TaskKey")

      View(0)("InvoiceLineAmount") = dTmpDetailAmount
      View(0)("InvoiceLinePercent") = dPercentage

    Next

    If u.ErrorCount = 0 Then

      'First, remove any existing ones
      d.RemoveParameters(False)
      d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
      d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBNull.Value, 0, 0)
      d.ExecNonQuery("sptBillingFixedFeeDelete")

      ' Reapplied because the loop's last filter left only one task visible.
      View.RowFilter = "BudgetTaskType = 2"

      For Each mrowTask As DataRowView In View
        ' Only rows with a positive amount are inserted; a row with a percentage but an amount of
        ' 0 gets no line.
        If u.OverrideNull(mrowTask("InvoiceLineAmount"), 0, 2) > 0 Then

          d.RemoveParameters(False)
          d.AddParameter("@BillingKey", SqlDbType.Int, 16, mlBillingKey, 0, 0)
          d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tTask", 0, 0)
          Dim lTaskKey As Long = u.OverrideNull(mrowTask("TaskKey"))
          If lTaskKey = -1 Then lTaskKey = 0
          d.AddParameter("@EntityKey", SqlDbType.Int, 16, lTaskKey, 0, 0)
          d.AddParameterDec("@Percentage", mrowTask("InvoiceLinePercent"))
          d.AddParameter("@Amount", SqlDbType.Money, 16, mrowTask("InvoiceLineAmount"), 0, 0)
          d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0), 0, 0)
          d.ExecNonQuery("sptBillingFixedFeeInsert")

        End If
      Next

    End If


  End Sub

  ''' <summary>
  ''' Mode 3 save for services. It follows the same pattern as UpdateTasks, reading SVALUE/SPERC
  ''' fields keyed by ServiceKey, with no task-type filter, and inserts LIST_tService lines.
  ''' </summary>
  Protected Sub UpdateServices()
    Dim dTmpDetailAmount, dPercentage As Double

    'get the DataView
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    Dim DV1 As DataView
    If mlEstimateKey = 0 Then
      DV1 = d.ExecuteDataView("sptBillingFixedFeeGetServiceList")
    Else
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      DV1 = d.ExecuteDataView("sptBillingFixedFeeGetServiceEstimateList")
    End If

    Dim DV2 As DataView = DV1.Table.Copy.DefaultView

    For Each mrowTask As DataRowView In DV2
      dTmpDetailAmount = u.OverrideBlank(Request.Form("SVALUE" & mrowTask("ServiceKey")), 0, "The service amount for " & mrowTask("Description") & " is not a valid number", 2)

      dPercentage = u.OverrideBlank(Request.Form("SPERC" & mrowTask("ServiceKey")), 0, "The service percentage for " & mrowTask("Description") & " is not a valid number", 4)

      If dTmpDetailAmount < 0 Then u.ErrorAdd("The service amount for " & mrowTask("Description") & " must be greater than 0")

      DV1.RowFilter = "ServiceKey = " & mrowTask("ServiceKey")
      DV1(0)("InvoiceLineAmount") = dTmpDetailAmount
      DV1(0)("InvoiceLinePercent") = dPercentage

    Next

    If u.ErrorCount = 0 Then

      'First, remove any existing ones
      d.RemoveParameters(False)
      d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
      d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBNull.Value, 0, 0)
      ' In Update's mode 3 branch this delete runs before UpdateItems, which inserts its item
      ' lines afterwards without a delete of its own.
      d.ExecNonQuery("sptBillingFixedFeeDelete")

      ' Clears the single-row filter left by the loop so that every service is considered for
      ' insert.
      DV1.RowFilter = ""

      For Each mrowTask As DataRowView In DV1
        If u.OverrideNull(mrowTask("InvoiceLineAmount"), 0, 2) > 0 Then
          d.RemoveParameters(False)
          d.AddParameter("@BillingKey", SqlDbType.Int, 16, mlBillingKey, 0, 0)
          d.AddParameter("@Entity", SqlDbType.VarChar, 50, LIST_tService, 0, 0)
          d.AddParameter("@EntityKey", SqlDbType.Int, 16, mrowTask("ServiceKey"), 0, 0)
          d.AddParameterDec("@Percentage", mrowTask("InvoiceLinePercent"))
          d.AddParameter("@Amount", SqlDbType.Money, 16, mrowTask("InvoiceLineAmount"), 0, 0)
          d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0), 0, 0)
          d.ExecNonQuery("sptBillingFixedFeeInsert")

        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Mode 3 save for items, reading IVALUE/IPERC fields keyed by ItemKey. It performs no delete
  ''' and, in Update, runs right after UpdateServices.
  ''' </summary>
  Protected Sub UpdateItems()
    Dim dTmpDetailAmount, dPercentage As Double

    'get the DataView
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    Dim DV1 As DataView
    If mlEstimateKey = 0 Then
      DV1 = d.ExecuteDataView("sptBillingFixedFeeGetItemList")
    Else
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      DV1 = d.ExecuteDataView("sptBillingFixedFeeGetItemEstimateList")

    End If
    Dim DV2 As DataView = DV1.Table.Copy.DefaultView

    For Each mrowTask As DataRowView In DV2

      ' The "I" prefix matches the sType passed to FormatItemInput1 to 3 for item rows.
      Dim sType As String = "I"

      dTmpDetailAmount = u.OverrideBlank(Request.Form(sType & "VALUE" & mrowTask("ItemKey")), 0, "The item amount for " & mrowTask("ItemName") & " is not a valid number", 2)

      dPercentage = u.OverrideBlank(Request.Form(sType & "PERC" & mrowTask("ItemKey")), 0, "The item percentage for " & mrowTask("ItemName") & " is not a valid number", 4)

      If dTmpDetailAmount < 0 Then u.ErrorAdd("The item amount for " & mrowTask("ItemName") & " must be greater than 0")

      DV1.RowFilter = "ItemKey = " & mrowTask("ItemKey")
      DV1(0)("InvoiceLineAmount") = dTmpDetailAmount
      DV1(0)("InvoiceLinePercent") = dPercentage

    Next

    If u.ErrorCount = 0 Then

      DV1.RowFilter = ""

      For Each mrowTask As DataRowView In DV1

        If u.OverrideNull(mrowTask("InvoiceLineAmount"), 0, 2) > 0 Then

          Dim sEntity As String
          sEntity = LIST_tItem

          d.RemoveParameters(False)
          d.AddParameter("@BillingKey", SqlDbType.Int, 16, mlBillingKey, 0, 0)
          d.AddParameter("@Entity", SqlDbType.VarChar, 50, sEntity, 0, 0)
          d.AddParameter("@EntityKey", SqlDbType.Int, 16, mrowTask("ItemKey"), 0, 0)
          d.AddParameterDec("@Percentage", mrowTask("InvoiceLinePercent"))
          d.AddParameter("@Amount", SqlDbType.Money, 16, mrowTask("InvoiceLineAmount"), 0, 0)
          d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0), 0, 0)
          d.ExecNonQuery("sptBillingFixedFeeInsert")

        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Mode 4 save keyed by WorkTypeKey. It reads the BVALUE/BPERC fields emitted by
  ''' FormatBillingItemInput2 and 3, then, if there are no errors, deletes the existing lines and
  ''' inserts LIST_tWorkType lines for amounts above 0.
  ''' </summary>
  Protected Sub UpdateBillingItems()
    Dim dTmpDetailAmount, dPercentage As Double

    'get the DataView
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    Dim DV1 As DataView
    If mlEstimateKey = 0 Then
      DV1 = d.ExecuteDataView("sptBillingFixedFeeGetBillingItemList")
    Else
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      DV1 = d.ExecuteDataView("sptBillingFixedFeeGetBillingItemEstimateList")

    End If
    Dim DV2 As DataView = DV1.Table.Copy.DefaultView

    For Each mrowTask As DataRowView In DV2

      dTmpDetailAmount = u.OverrideBlank(Request.Form("BVALUE" & mrowTask("WorkTypeKey")), 0, "The amount for " & mrowTask("WorkTypeName") & " is not a valid number", 2)

      dPercentage = u.OverrideBlank(Request.Form("BPERC" & mrowTask("WorkTypeKey")), 0, "The percentage for " & mrowTask("WorkTypeName") & " is not a valid number", 4)

      If dTmpDetailAmount < 0 Then u.ErrorAdd("The amount for " & mrowTask("WorkTypeName") & " must be greater than 0")

      DV1.RowFilter = "WorkTypeKey = " & mrowTask("WorkTypeKey")
      DV1(0)("InvoiceLineAmount") = dTmpDetailAmount
      DV1(0)("InvoiceLinePercent") = dPercentage

    Next

    If u.ErrorCount = 0 Then

      'First, remove any existing ones
      d.RemoveParameters(False)
      d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
      d.AddParameter("@Entity", SqlDbType.VarChar, 50, DBNull.Value, 0, 0)
      d.ExecNonQuery("sptBillingFixedFeeDelete")

      DV1.RowFilter = ""

      For Each mrowTask As DataRowView In DV1

        If u.OverrideNull(mrowTask("InvoiceLineAmount"), 0, 2) > 0 Then

          d.RemoveParameters(False)
          d.AddParameter("@BillingKey", SqlDbType.Int, 16, mlBillingKey, 0, 0)
          d.AddParameter("@Entity", SqlDbType.VarChar, 50, LIST_tWorkType, 0, 0)
          d.AddParameter("@EntityKey", SqlDbType.Int, 16, mrowTask("WorkTypeKey"), 0, 0)
          d.AddParameterDec("@Percentage", mrowTask("InvoiceLinePercent"))
          d.AddParameter("@Amount", SqlDbType.Money, 16, mrowTask("InvoiceLineAmount"), 0, 0)
          d.AddParameter("@DepartmentKey", u.DBValue(mlDepartmentKey, 0), 0, 0)
          d.ExecNonQuery("sptBillingFixedFeeInsert")

        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Option list for the Invoice By dropdown; the current miInvoiceBy picks the selected option.
  ''' </summary>
  Protected Function InvoiceByDD() As String

    Return u.DDSetSelected("<option value='1'>Percentage of Estimate</option>" & _
              "<option value='2'>Percentage of Task</option>" & _
              "<option value='3'>Percentage of Service / Item</option>" & _
              "<option value='4'>Percentage of Billing Item</option>", miInvoiceBy)
  End Function

  Protected Function FixedFeeCalcMethodDD() As String
    Return u.DDSetSelected("<option value='0'>Percentage of Remaining</option>" & _
          "<option value='1'>Percentage of Estimate Total</option>", miFixedFeeCalcMethod)
  End Function

  ''' <summary>
  ''' Any mode other than 1 to 4 leaves the result as Nothing.
  ''' </summary>
  Protected Function InvoiceByLabel() As String
    Select Case miInvoiceBy
      Case 1 : InvoiceByLabel = "Percentage of Estimate"
      Case 2 : InvoiceByLabel = "Percentage of Task"
      Case 3 : InvoiceByLabel = "Percentage of Service / Item"
      Case 4 : InvoiceByLabel = "Percentage of Billing Item"
    End Select
  End Function

  ''' <summary>
  ''' Binds the task grid for modes 1 and 2. It adds computed RemainingInv and BudgetAmount columns,
  ''' rolls numeric fields up into summary tasks, and collects the keys of billable tasks into
  ''' msKeys. For example, EstLabor 5,000, EstExpenses 1,000, ApprovedCOLabor 500, ApprovedCOExpense
  ''' 0 and AmountBilled 2,000 give BudgetAmount 6,500 and RemainingInv 4,500.
  ''' </summary>
  Private Sub GetTaskList()
    Dim odvTaskList As DataView

    'Selects the tasks for a Project (and Estimate, if neccesary)

    'execute the proc
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    If mlEstimateKey = 0 Then
      odvTaskList = d.ExecuteDataView("sptBillingFixedFeeGetTaskList")
    Else
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      odvTaskList = d.ExecuteDataView("sptBillingFixedFeeGetTaskEstimateList")
    End If

    If d.Populated Then
      odvTaskList.Table.Columns.Add("Remaining", Type.GetType("System.Double"))
      odvTaskList.Table.Columns.Add("RemainingInv", Type.GetType("System.Double"))

      odvTaskList.Table.Columns.Add("BudgetAmount", Type.GetType("System.Double"))
      For Each oRow As DataRowView In odvTaskList
        oRow("RemainingInv") = u.OverrideNull(oRow("EstLabor"), 0, 2) + u.OverrideNull(oRow("EstExpenses"), 0, 2) + u.OverrideNull(oRow("ApprovedCOLabor"), 0, 2) + u.OverrideNull(oRow("ApprovedCOExpense"), 0, 2) - u.OverrideNull(oRow("AmountBilled"), 0, 2)
        oRow("BudgetAmount") = u.OverrideNull(oRow("EstLabor"), 0, 2) + u.OverrideNull(oRow("EstExpenses"), 0, 2) + u.OverrideNull(oRow("ApprovedCOLabor"), 0, 2) + u.OverrideNull(oRow("ApprovedCOExpense"), 0, 2)
      Next

      'sum any numeric fields for summary tasks
      Dim sSumFields As String = "EstHours|ApprovedCOHours|EstLabor|ApprovedCOLabor|EstExpenses|ApprovedCOExpense|ActHours|ActualLabor|ExpReceiptAmt|MiscCostAmt|VoucherAmt|AmountBilled|AllEstimatesAmountBilled|RemainingInv"
      u.RollupValuesMulti(odvTaskList, "TaskKey", "SummaryTaskKey", sSumFields)

      'build a string of the keys submitted & clean the dataview
      odvTaskList.RowFilter = "BudgetTaskType = 2"
      For Each oRow As DataRowView In odvTaskList
        Dim lTaskKey As Long = oRow("TaskKey")
        If lTaskKey = -1 Then lTaskKey = 0
        msKeys &= lTaskKey & "|"
      Next

      odvTaskList.RowFilter = ""
      odvTaskList.Sort = "ProjectOrder"
      ' Drops the trailing pipe, so "12|0|" becomes "12|0".
      If msKeys.Length > 0 Then msKeys = Left(msKeys, msKeys.Length - 1)

    End If

    ' Mode 1 removes the column at index 1 three times; each removal shifts the next column into
    ' that position, so the columns originally at 1, 2 and 3 go.
    If miInvoiceBy = 1 Then
      TaskList.RemoveItem(1)
      TaskList.RemoveItem(1)
      TaskList.RemoveItem(1)
    End If

    ' Without an estimate, the total column is removed.
    If mlEstimateKey = 0 Then TaskList.RemoveItem("total")

    ' Summary rows (type 1) are the rows named for exclusion from totals and for bold display.
    TaskList.IgnoreTotalField = "BudgetTaskType"
    TaskList.IgnoreTotalValue = 1
    TaskList.BoldField = "BudgetTaskType"
    TaskList.BoldValue = 1

    TaskList.s = s
    TaskList.Theme = mlTheme
    TaskList.DataSource = odvTaskList
    TaskList.DataBind()

  End Sub

  ''' <summary>
  ''' Binds the service grid for mode 3. It adds Remaining and BudgetAmount but also fills
  ''' RemainingInv, so that column must already be in the returned table. For example, a budget of
  ''' 3,000, a change order of 500 and 1,000 billed give BudgetAmount 3,500 and RemainingInv 2,500.
  ''' </summary>
  Private Sub GetServiceList()
    Dim odvServiceList As DataView

    'Selects the services for a Project (and Estimate, if neccesary)
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    If mlEstimateKey = 0 Then
      odvServiceList = d.ExecuteDataView("sptBillingFixedFeeGetServiceList")
    Else
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      odvServiceList = d.ExecuteDataView("sptBillingFixedFeeGetServiceEstimateList")
    End If

    If d.Populated Then
      odvServiceList.Table.Columns.Add("Remaining", Type.GetType("System.Double"))
      odvServiceList.Table.Columns.Add("BudgetAmount", Type.GetType("System.Double"))
      For Each oRow As DataRowView In odvServiceList
        oRow("RemainingInv") = u.OverrideNull(oRow("BudgetAmt"), 0, 2) + u.OverrideNull(oRow("COAmt"), 0, 2) - u.OverrideNull(oRow("AmountBilled"), 0, 2)
        oRow("BudgetAmount") = u.OverrideNull(oRow("BudgetAmt"), 0, 2) + u.OverrideNull(oRow("COAmt"), 0, 2)
      Next

      ' Only services with hours or billing remain visible, and only those add their keys to
      ' msServiceKeys.
      odvServiceList.RowFilter = "BudgetHrs > 0.0 OR COHrs > 0.0 OR ActHrs > 0.0 OR AmountBilled > 0.0 OR AllEstimatesAmountBilled > 0.0"
      For Each mrowTask As DataRowView In odvServiceList
        msServiceKeys &= mrowTask("ServiceKey") & "|"
      Next

      odvServiceList.Sort = "Description"
      If msServiceKeys.Length > 0 Then msServiceKeys = Left(msServiceKeys, msServiceKeys.Length - 1)

    End If

    'We don't use this for billing items (its gives too many)
    If mlEstimateKey = 0 Then ServiceList.RemoveItem("total")

    ServiceList.s = s
    ServiceList.Theme = mlTheme
    ServiceList.DataSource = odvServiceList
    ServiceList.DataBind()

  End Sub

  ''' <summary>
  ''' Binds the item grid for mode 3, with the same computed columns and the same precondition on
  ''' RemainingInv as GetServiceList.
  ''' </summary>
  Private Sub GetItemList()
    Dim odvItemList As DataView

    'Selects the Items for a Project (and Estimate, if neccesary)
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    If mlEstimateKey = 0 Then
      odvItemList = d.ExecuteDataView("sptBillingFixedFeeGetItemList")
    Else
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      odvItemList = d.ExecuteDataView("sptBillingFixedFeeGetItemEstimateList")

    End If

    If d.Populated Then
      odvItemList.Table.Columns.Add("Remaining", Type.GetType("System.Double"))
      odvItemList.Table.Columns.Add("BudgetAmount", Type.GetType("System.Double"))
      For Each oRow As DataRowView In odvItemList
        oRow("RemainingInv") = u.OverrideNull(oRow("BudgetAmt"), 0, 2) + u.OverrideNull(oRow("COAmt"), 0, 2) - u.OverrideNull(oRow("AmountBilled"), 0, 2)
        oRow("BudgetAmount") = u.OverrideNull(oRow("BudgetAmt"), 0, 2) + u.OverrideNull(oRow("COAmt"), 0, 2)
      Next

      ' Rows with no amounts or billing are hidden, and only the visible rows contribute to
      ' msItemKeys.
      odvItemList.RowFilter = "BudgetAmt > 0.0 OR COAmt > 0.0 OR OpenPOAmt > 0.0 OR ActAmt > 0.0 OR AmountBilled > 0.0 OR AllEstimatesAmountBilled > 0.0"
      msItemKeys = ""
      For Each mrowTask As DataRowView In odvItemList
        msItemKeys &= mrowTask("ItemKey") & "|"
      Next

      odvItemList.Sort = "ItemName"
      If msItemKeys.Length > 0 Then msItemKeys = Left(msItemKeys, msItemKeys.Length - 1)

    End If

    'We don't use this for billing items (its gives too many)
    If mlEstimateKey = 0 Then ItemList.RemoveItem("total")

    ItemList.s = s
    ItemList.Theme = mlTheme
    ItemList.DataSource = odvItemList
    ItemList.DataBind()

  End Sub

  ''' <summary>
  ''' Binds the billing-item grid for mode 4. The budget is EstLabor plus EstExpenses, with no
  ''' change orders; for example labor 4,000, expenses 800 and 1,200 billed give BudgetAmount 4,800
  ''' and RemainingInv 3,600.
  ''' </summary>
  Private Sub GetBillingItemList()
    Dim odvStaffingList As DataView

    'Selects the billing items for a Project and Estimate, if neccesary
    d.RemoveParameters(False)
    d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    If mlEstimateKey = 0 Then
      odvStaffingList = d.ExecuteDataView("sptBillingFixedFeeGetBillingItemList")
    Else
      d.AddParameter("@EstimateKey", mlEstimateKey, 0, 0)
      odvStaffingList = d.ExecuteDataView("sptBillingFixedFeeGetBillingItemEstimateList")

    End If

    If d.Populated Then
      odvStaffingList.Table.Columns.Add("Remaining", Type.GetType("System.Double"))
      odvStaffingList.Table.Columns.Add("BudgetAmount", Type.GetType("System.Double"))
      For Each oRow As DataRowView In odvStaffingList
        oRow("RemainingInv") = u.OverrideNull(oRow("EstLabor"), 0, 2) + u.OverrideNull(oRow("EstExpenses"), 0, 2) - u.OverrideNull(oRow("AmountBilled"), 0, 2)
        oRow("BudgetAmount") = u.OverrideNull(oRow("EstLabor"), 0, 2) + u.OverrideNull(oRow("EstExpenses"), 0, 2)
      Next
      ' The filter can test BudgetAmount because the loop above has just computed it for every
      ' row.
      odvStaffingList.RowFilter = "BudgetAmount > 0.0 OR ActLabor > 0.0 OR OpenPOAmt > 0.0 OR ActExpenses > 0.0 OR AmountBilled > 0.0 OR AllEstimatesAmountBilled > 0.0"

      For Each mrowTask As DataRowView In odvStaffingList
        msBillingItemKeys &= mrowTask("WorkTypeKey") & "|"
      Next

      odvStaffingList.Sort = "WorkTypeName"
      If msBillingItemKeys.Length > 0 Then msBillingItemKeys = Left(msBillingItemKeys, msBillingItemKeys.Length - 1)

    End If

    'We don't use this for billing items (its gives too many)
    If mlEstimateKey = 0 Then BillingItemList.RemoveItem("total")

    BillingItemList.s = s
    BillingItemList.Theme = mlTheme
    BillingItemList.DataSource = odvStaffingList
    BillingItemList.DataBind()

  End Sub

  ''' <summary>
  ''' Lists existing invoice lines for the whole project rather than for this worksheet; the list's
  ''' visibility follows d.Populated.
  ''' </summary>
  Private Sub GetInvoiceLines()

    'Selects the invoice details for a Project & Estimate
    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)

    Dim odv As DataView = d.ExecuteDataView("sptInvoiceLineGetProjectLines")
    InvoiceList.DataSource = odv
    InvoiceList.s = s
    InvoiceList.Theme = mlTheme
    InvoiceList.DataBind()

    InvoiceList.Visible = d.Populated
  End Sub

  ''' <summary>
  ''' Builds the estimate dropdown for the project with an "All" entry. mlEstimateKey picks the
  ''' selection, so after a ChangeEstimate postback the new choice stays selected.
  ''' </summary>
  Protected Function EstimateDD() As String
    Dim sOptions As String
    Dim odv As DataView

    d.RemoveParameters(False)
    d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
    odv = d.ExecuteDataView("sptEstimateGetDD")

    sOptions = u.DDBuildDropDown(odv, "EstimateFullName", "EstimateKey", "All")

    EstimateDD = u.DDSetSelected(sOptions, mlEstimateKey)

  End Function

  ''' <summary>
  ''' Builds the indented task label. Summary rows (type 1) are bold, and a missing type counts as
  ''' 2. Indentation is a blank image 20 px wide per level, so level 2 gives width 40. The text is
  ''' "ID - Name", or whichever of the two is present.
  ''' </summary>
  Protected Function FormatName(ByVal row As DataRowView) As String
    Dim sName As String = ""

    If u.OverrideNull(row("BudgetTaskType"), 2) = 1 Then sName = "<b>"

    sName &= "<nobr>"
    sName = sName & "<img src='../images/blank.gif' height=1 width=" & 20 * u.OverrideNull(row("TaskLevel"), 0) & " >"
    If Len(u.OverrideNull(row("TaskName"))) > 0 Then
      If Len(u.OverrideNull(row("TaskID"))) > 0 Then
        sName &= u.OverrideNull(row("TaskID")) & " - " & u.OverrideNull(row("TaskName"))
      Else
        sName &= u.OverrideNull(row("TaskName"))
      End If
    Else
      sName &= u.OverrideNull(row("TaskID"))
    End If
    sName &= "</nobr>"

    If u.OverrideNull(row("BudgetTaskType"), 2) = 1 Then sName &= "</b>"

    Return sName
  End Function

  ''' <summary>
  ''' Checkbox USE{key} for billable rows, pre-checked when a saved percentage or amount is above 0;
  ''' all other rows get a non-breaking space.
  ''' </summary>
  Protected Function FormatTaskInput1(ByVal row As DataRowView) As String
    Dim lTaskKey As Long
    Dim sTmp As String

    lTaskKey = u.OverrideNull(row("TaskKey"), 0)
    If lTaskKey = -1 Then lTaskKey = 0

    'Don't format the not billable ones
    If row("BudgetTaskType") = 2 Then

      sTmp = "<input type='checkbox' name='USE" & lTaskKey & "' onclick=""CheckTask('" & lTaskKey & "');"""
      If u.OverrideNull(row("InvoiceLinePercent"), 0, 4) > 0 Or u.OverrideNull(row("InvoiceLineAmount"), 0, 2) > 0 Then
        sTmp &= " checked "
      End If
      sTmp &= ">"

      Return sTmp
    Else
      Return "&nbsp;"
    End If

  End Function

  ''' <summary>
  ''' Percentage box PERC{key}, read by UpdateTasks, plus hidden HVALUE (remaining, written as 0
  ''' when negative) and HBUDGETVALUE (budget) fields for the CalcP handler named in onchange; both
  ''' hidden values come from the columns GetTaskList computed.
  ''' </summary>
  Protected Function FormatTaskInput2(ByVal row As DataRowView) As String
    Dim lTaskKey As Long
    Dim sTmp As String

    lTaskKey = u.OverrideNull(row("TaskKey"), 0)
    If lTaskKey = -1 Then lTaskKey = 0

    'Don't format the not billable ones
    If row("BudgetTaskType") = 2 Then

      sTmp = sTmp & "<input type='text' size='7' class='textbox' name='PERC" & lTaskKey & "' value="
      sTmp &= u.OverrideNull(row("InvoiceLinePercent"), 0, 4)
      sTmp &= " onchange=""CalcP('" & lTaskKey & "');"">"

      'Add a hidden column for sending across the remaining amount & budget amount
      If u.OverrideNull(row("RemainingInv"), 0, 2) < 0 Then
        sTmp &= "<input type='hidden' name='HVALUE" & lTaskKey & "' value=0 >"
      Else
        sTmp &= "<input type='hidden' name='HVALUE" & lTaskKey & "' value=" & row("RemainingInv") & " >"
      End If

      sTmp &= "<input type='hidden' name='HBUDGETVALUE" & lTaskKey & "' value=" & row("BudgetAmount") & " >"

      Return sTmp
    Else
      Return "&nbsp;"
    End If

  End Function

  ''' <summary>
  ''' Amount box VALUE{key}, read by UpdateTasks. After ChangeEstimate or ChangeFixedFeeCalcMethod
  ''' the value is 0; after any other command, or on first view, it is the saved amount.
  ''' </summary>
  Protected Function FormatTaskInput3(ByVal row As DataRowView) As String
    Dim lTaskKey As Long
    Dim sTmp As String

    lTaskKey = u.OverrideNull(row("TaskKey"), 0)
    If lTaskKey = -1 Then lTaskKey = 0

    'Don't format the not billable ones
    If row("BudgetTaskType") = 2 Then

      sTmp = sTmp & "<input type='text' size='10' class='numbertextbox' name='VALUE" & lTaskKey & "' value="
      If msCommandButton.Length > 0 Then
        If msCommandButton = "ChangeEstimate" Or msCommandButton = "ChangeFixedFeeCalcMethod" Then
          sTmp &= 0
        Else
          sTmp &= u.OverrideNull(row("InvoiceLineAmount"), 0, 2)
        End If
      Else
        sTmp &= u.OverrideNull(row("InvoiceLineAmount"), 0, 2)
      End If
      sTmp &= " onchange=""CalcA('" & lTaskKey & "');"">"

      Return sTmp
    Else
      Return "&nbsp;"
    End If

  End Function

  ''' <summary>
  ''' sType "S" or "I" chooses ServiceKey or ItemKey and prefixes the names, for example SUSE7 or
  ''' IUSE7; any other sType leaves the key at 0.
  ''' </summary>
  Protected Function FormatItemInput1(ByVal sType As String, ByVal row As DataRowView) As String
    Dim lKey As Long
    Dim sTmp As String

    Select Case sType
      Case "S" : lKey = row("ServiceKey")
      Case "I" : lKey = row("ItemKey")
    End Select

    sTmp = "<input type='checkbox' name='" & sType & "USE" & lKey & "' onclick=""CheckItem('" & sType & "','" & lKey & "');"""
    If u.OverrideNull(row("InvoiceLinePercent"), 0, 4) > 0 Or u.OverrideNull(row("InvoiceLineAmount"), 0, 2) > 0 Then
      sTmp &= " checked "
    End If
    sTmp &= ">"

    Return sTmp
  End Function

  ''' <summary>
  ''' Same as FormatTaskInput2 but with the prefix, feeding CalcItemP; this gives SPERC or IPERC,
  ''' read by UpdateServices or UpdateItems.
  ''' </summary>
  Protected Function FormatItemInput2(ByVal sType As String, ByVal row As DataRowView) As String
    Dim lKey As Long
    Dim sTmp As String

    Select Case sType
      Case "S" : lKey = row("ServiceKey")
      Case "I" : lKey = row("ItemKey")
    End Select

    sTmp = sTmp & "<input type='text' size='7' class='textbox' name='" & sType & "PERC" & lKey & "' value="
    sTmp &= u.OverrideNull(row("InvoiceLinePercent"), 0, 4)
    sTmp &= " onchange=""CalcItemP('" & sType & "','" & lKey & "');"">"

    'Add a hidden column for sending across the remaining amount & budget amount
    If u.OverrideNull(row("RemainingInv"), 0, 2) < 0 Then
      sTmp &= "<input type='hidden' name='" & sType & "HVALUE" & lKey & "' value=0 >"
    Else
      sTmp &= "<input type='hidden' name='" & sType & "HVALUE" & lKey & "' value=" & row("RemainingInv") & " >"
    End If

    sTmp &= "<input type='hidden' name='" & sType & "HBUDGETVALUE" & lKey & "' value=" & row("BudgetAmount") & " >"

    Return sTmp

  End Function

  ''' <summary>
  ''' Prefixed amount box (SVALUE or IVALUE), zeroed after the same two commands as in
  ''' FormatTaskInput3.
  ''' </summary>
  Protected Function FormatItemInput3(ByVal sType As String, ByVal row As DataRowView) As String
    Dim lKey As Long
    Dim sTmp As String

    Select Case sType
      Case "S" : lKey = row("ServiceKey")
      Case "I" : lKey = row("ItemKey")
    End Select

    sTmp = sTmp & "<input type='text' size='10' class='numbertextbox' name='" & sType & "VALUE" & lKey & "' value="
    If msCommandButton.Length > 0 Then
      If msCommandButton = "ChangeEstimate" Or msCommandButton = "ChangeFixedFeeCalcMethod" Then
        sTmp &= 0
      Else
        sTmp &= u.OverrideNull(row("InvoiceLineAmount"), 0, 2)
      End If
    Else
      sTmp &= u.OverrideNull(row("InvoiceLineAmount"), 0, 2)
    End If
    sTmp &= " onchange=""CalcItemA('" & sType & "','" & lKey & "');"">"

    Return sTmp
  End Function

  ''' <summary>
  ''' The billing-item versions use WorkTypeKey and the fixed prefix B, so their names match the
  ''' BVALUE/BPERC fields read by UpdateBillingItems.
  ''' </summary>
  Protected Function FormatBillingItemInput1(ByVal row As DataRowView) As String
    Dim lKey As Long
    Dim sTmp As String, sType As String

    lKey = row("WorkTypeKey")

    sType = "B"
    sTmp = "<input type='checkbox' name='" & sType & "USE" & lKey & "' onclick=""CheckBillingItem('" & lKey & "');"""
    If u.OverrideNull(row("InvoiceLinePercent"), 0, 4) > 0 Or u.OverrideNull(row("InvoiceLineAmount"), 0, 2) > 0 Then
      sTmp &= " checked "
    End If
    sTmp &= ">"

    Return sTmp
  End Function

  ''' <summary>
  ''' Emits BPERC plus the hidden BHVALUE (negative remaining written as 0) and BHBUDGETVALUE fields
  ''' for CalcBillingItemP.
  ''' </summary>
  Protected Function FormatBillingItemInput2(ByVal row As DataRowView) As String
    Dim lKey As Long
    Dim sTmp As String, sType As String

    lKey = row("WorkTypeKey")
    sType = "B"

    sTmp = sTmp & "<input type='text' size='7' class='textbox' name='" & sType & "PERC" & lKey & "' value="
    sTmp &= u.OverrideNull(row("InvoiceLinePercent"), 0, 4)
    sTmp &= " onchange=""CalcBillingItemP('" & lKey & "');"">"

    'Add a hidden column for sending across the remaining amount & budget amount
    If u.OverrideNull(row("RemainingInv"), 0, 2) < 0 Then
      sTmp &= "<input type='hidden' name='" & sType & "HVALUE" & lKey & "' value=0 >"
    Else
      sTmp &= "<input type='hidden' name='" & sType & "HVALUE" & lKey & "' value=" & row("RemainingInv") & " >"
    End If

    sTmp &= "<input type='hidden' name='" & sType & "HBUDGETVALUE" & lKey & "' value=" & row("BudgetAmount") & " >"

    Return sTmp

  End Function

  ''' <summary>
  ''' BVALUE box, zeroed after ChangeEstimate or ChangeFixedFeeCalcMethod, as in the other Input3
  ''' functions.
  ''' </summary>
  Protected Function FormatBillingItemInput3(ByVal row As DataRowView) As String
    Dim lKey As Long
    Dim sTmp As String, sType As String

    lKey = row("WorkTypeKey")
    sType = "B"


    sTmp = sTmp & "<input type='text' size='10' class='numbertextbox' name='" & sType & "VALUE" & lKey & "' value="
    If msCommandButton.Length > 0 Then
      If msCommandButton = "ChangeEstimate" Or msCommandButton = "ChangeFixedFeeCalcMethod" Then
        sTmp &= 0
      Else
        sTmp &= u.OverrideNull(row("InvoiceLineAmount"), 0, 2)
      End If
    Else
      sTmp &= u.OverrideNull(row("InvoiceLineAmount"), 0, 2)
    End If
    sTmp &= " onchange=""CalcBillingItemA('" & lKey & "');"">"

    Return sTmp
  End Function

  ''' <summary>
  ''' Saves first, then moves status 1 or 3 to 2; any error from validation or the save stops it
  ''' before the status change. A return of -10 from the procedure adds the existing-invoice
  ''' message, and other negative values add nothing. On success an event is logged.
  ''' </summary>
  Protected Sub SubmitForApproval()

    'Validate the amount to bill entered
    If ValidateForm() Then Update()

    If u.ErrorCount > 0 Then Exit Sub

    If miStatus = 1 Or miStatus = 3 Then
      d.RemoveParameters(False)
      d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
      d.AddParameter("@Status", 2, 0, 0)
      d.ExecNonQuery("sptBillingChangeStatus")

      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -10 : u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
        End Select
      Else
        Call f.LogEvent(s, "Billing Worksheet Approvals", mlBillingKey, "Billing Worksheets Reviewed", 0, "Billing worksheet " & mlBillingID & " was reviewed and submitted for approval.", "ID " & mlBillingID, "", 0)
      End If
    End If

  End Sub

  ''' <summary>
  ''' Saves, then requests status 4 for any status up to 4 and maps the procedure's negative return
  ''' codes to messages. It logs on success and reloads the header so that miStatus matches the
  ''' outcome before Page_Load builds the buttons.
  ''' </summary>
  Protected Sub Approve()

    'Validate the amount to bill entered
    If ValidateForm() Then Update()

    If u.ErrorCount > 0 Then Exit Sub

    If miStatus <= 4 Then
      d.RemoveParameters(False)
      d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
      d.AddParameter("@Status", 4, 0, 0)
      d.ExecNonQuery("sptBillingChangeStatus")

      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -10 : u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
          Case -11 : u.ErrorAdd("You must first edit a fixed fee worksheet before approving it")
          Case -1 : u.ErrorAdd("You can not apply an advance billing amount greater than the amount to bill")
          Case -4 : u.ErrorAdd("The default sales account does not exist")
          Case -2 : u.ErrorAdd("The sales tax 1 does not exist")
          Case -3 : u.ErrorAdd("The sales tax 2 does not exist")
          Case -5 : u.ErrorAdd("The Class ID does not exist")
        End Select
      Else
        Call f.LogEvent(s, "Billing Worksheet Approvals", mlBillingKey, "Billing Worksheets Approved", 0, "Billing worksheet " & mlBillingID & " was approved.", "ID " & mlBillingID, "", 0)
      End If

      GetData()
    End If

  End Sub

  ''' <summary>
  ''' Saves, then moves only status 2 to 3, logging on success and reloading the header.
  ''' </summary>
  Protected Sub Reject()

    'Validate the amount to bill entered
    If ValidateForm() Then Update()

    If u.ErrorCount > 0 Then Exit Sub

    If miStatus = 2 Then
      d.RemoveParameters(False)
      d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
      d.AddParameter("@Status", 3, 0, 0)
      d.ExecNonQuery("sptBillingChangeStatus")

      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -10 : u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
        End Select
      Else
        Call f.LogEvent(s, "Billing Worksheet Approvals", mlBillingKey, "Billing Worksheets Rejected", 0, "Billing worksheet " & mlBillingID & " was rejected.", "ID " & mlBillingID, "", 0)
      End If

      GetData()
    End If

  End Sub

  ''' <summary>
  ''' Saves, then moves only status 4 back to 1 and reloads the header; no event is logged for this
  ''' change.
  ''' </summary>
  Protected Sub Unapprove()

    If ValidateForm() Then Update()

    If u.ErrorCount > 0 Then Exit Sub

    If miStatus = 4 Then
      d.RemoveParameters(False)
      d.AddParameter("@BillingKey", mlBillingKey, 0, 0)
      d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
      d.AddParameter("@Status", 1, 0, 0)
      d.ExecNonQuery("sptBillingChangeStatus")

      If d.ReturnValue < 0 Then
        Select Case d.ReturnValue
          Case -10 : u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
        End Select
      End If

      GetData()
    End If

  End Sub

  Protected Function DepartmentDD() As String
    Return f.GetDepartmentDD(s.CompanyKey, 1, "", mlDepartmentKey)
  End Function


  Protected moDataView As DataView

End Class
End Namespace
