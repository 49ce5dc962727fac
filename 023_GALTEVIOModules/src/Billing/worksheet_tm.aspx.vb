' Renders and controls a billing worksheet page that summarizes a project's estimated, billed and
' to-be-billed amounts, and lets the user move the worksheet between statuses. Page_Load first
' loads the worksheet row, then the project row, then runs any posted status action, and only then
' checks access and binds the grid for the chosen display mode. Display mode 1 shows the task
' grid, mode 0 shows the service and expense grids, and mode 2 shows the title and expense grids.
' The Format and Link functions build the HTML for each grid cell from a DataRowView. Each status
' action writes a new status through sptBillingChangeStatus and then reloads the worksheet, so the
' buttons built afterwards match the new status.
Namespace Billing
Public Class worksheet_tm

    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Set by GetWorksheet from the worksheet row. It is the key that every summary procedure and
    ''' drill-down link uses to load the project's data.
    ''' </summary>
    Protected mlProjectKey As Long
    ''' <summary>
    ''' Read from the BillingKey query-string value, or 0 when it is blank. Every stored procedure
    ''' call and tab link in this page passes it.
    ''' </summary>
    Protected mlBillingKey As Long
    ''' <summary>
    ''' The worksheet's ID as shown to the user. It appears in the breadcrumb text and in the event
    ''' log messages, while mlBillingKey is used for lookups.
    ''' </summary>
    Protected mlBillingID As Long
    ''' <summary>
    ''' The raw row from sptBillingGet. GetWorksheet replaces it on each call, including the reload
    ''' after each status action.
    ''' </summary>
    Protected moBillingRow As DataRow
    ''' <summary>
    ''' These project fields are filled by GetProjectInfo from the project row. mlCurrentStatusKey
    ''' starts out equal to mlProjectStatusKey.
    ''' </summary>
    Protected miClosed As Short
    Protected mlProjectStatusKey As Long
    Protected mlCurrentStatusKey As Long
    Protected msProjectStatus As String

    ''' <summary>
    ''' Each view exists only while its grid is bound. Page_Load disposes it and sets it to Nothing
    ''' right after DataBind.
    ''' </summary>
    Protected mdvTasks As DataView
    Protected mdvServices As DataView
    Protected mdvExpenses As DataView
    Protected mdvTitles As DataView

    ''' <summary>
    ''' Receives the project key and the value of s at the end of Page_Load, after the grids are
    ''' bound.
    ''' </summary>
    Protected WithEvents Snapshot As GALTEVIO.Modules.CommonPages.snapshot_project

    Protected WithEvents TaskList As GALTEVIO.Framework.Controls.DataGrid
    Protected WithEvents ServiceList As GALTEVIO.Framework.Controls.DataGrid
    Protected WithEvents ExpenseList As GALTEVIO.Framework.Controls.DataGrid
    Protected WithEvents TitleList As GALTEVIO.Framework.Controls.DataGrid
    ''' <summary>
    ''' Selects the grid layout: 1 is By Task, 0 is By Service, and 2 is By Title. On postback it
    ''' comes from the posted DisplayMode field; otherwise it comes from the session value
    ''' ApprovedBudget_Mode, which defaults to 1.
    ''' </summary>
    Protected miDisplayMode As Integer

    ''' <summary>
    ''' Stays False unless sptProjectGetEstimateCount returns a row whose HasApprovedEstimates value
    ''' is nonzero.
    ''' </summary>
    Protected mbHasApprovedEstimates As Boolean

    ''' <summary>
    ''' These worksheet totals are filled by GetWorksheet from the worksheet row, with null columns
    ''' passed through OverrideNull as 0.0. For example, LaborTotal 1200 and ExpenseTotal 300 give
    ''' mdTotalToBill 1500, mdTotalToBillLabor 1200 and mdTotalToBillExpense 300.
    ''' </summary>
    Protected mdFFTotal As Double
    Protected mdOriginalToBill As Double
    Protected mdTotalToBill As Double
    Protected mdTotalToBillLabor As Double
    Protected mdTotalToBillExpense As Double
    Protected mdTotalToMarkAsBilled As Double
    Protected mdTotalToWriteoff As Double
    Protected mdTotalToTransfer As Double
    Protected mdTotalToMarkAsOnHold As Double
    Protected mdTotalOnHoldAsBillable As Double
    Protected mdTotalDoNotBill As Double
    Protected mdTotalTransferred As Double

    Protected msProject As String
    ''' <summary>
    ''' Read from the Source query-string value. It picks the breadcrumb wording and the section: 0
    ''' is Edit, 1 is Review, 2 is Approve, and 3 is Review shown under the staff section. The value
    ''' is also passed on in the tab links.
    ''' </summary>
    Protected miSource As Short
    ''' <summary>
    ''' When the billing method is 2, a value of 0 here adds a selected Transactions tab. Any other
    ''' value leaves that tab out.
    ''' </summary>
    Protected miAdvanceBill As Short
    ''' <summary>
    ''' Compared with s.UserKey to decide access and which status actions to offer.
    ''' </summary>
    Protected mlApprover As Long
    ''' <summary>
    ''' Status codes as this page uses them: SubmitForApproval writes 2, Approve writes 4, Reject
    ''' writes 3 and Unapprove writes 1. Actions are offered only for statuses 1 through 4.
    ''' </summary>
    Protected miWorksheetStatus As Short
    ''' <summary>
    ''' A value of 2 adds the Fixed Fee tab. Any other value selects the Details tab instead.
    ''' </summary>
    Protected miBillingMethod As Short
    Protected mbAddTrans As Boolean
    ''' <summary>
    ''' When True, the display-mode dropdown also offers By Title, which is mode 2.
    ''' </summary>
    Protected mbUseBillingTitles As Boolean = False

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
        '
        ' CODEGEN: This method call is required by the Web Form Designer
        ' Do not modify it using the code editor.
        '
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The order of steps matters here. GetWorksheet must run before GetProjectInfo because the
    ''' project lookup needs mlProjectKey, mlApprover and miWorksheetStatus. The posted action runs
    ''' before the access check and before binding, so both see the status as reloaded after the
    ''' action.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        DualModeQS = True
        InitPage("", "")
        ' Session value with a default of False. It controls whether By Title is offered in
        ' DisplayModeDD.
        mbUseBillingTitles = s.Session("UseBillingTitles", False)

        mbAddMode = s.Right("billingaddtran")

        mlBillingKey = u.OverrideBlank(QS("BillingKey"), 0)
        miSource = u.OverrideBlank(QS("Source"), 0)

        GetWorksheet()
        GetProjectInfo()

        If IsPostBack Then
            miDisplayMode = Request.Form("DisplayMode")
            ' Saves the chosen mode only when it differs from the stored one. The next
            ' non-postback load then reopens in the same mode.
            If miDisplayMode <> s.Session("ApprovedBudget_Mode", 1) Then
                s.SetValue("ApprovedBudget_Mode", miDisplayMode)
            End If

            ' Reads the posted command into msCommandButton. Refresh matches a case that does
            ' nothing, so it only rebinds the page.
            GetButton("Save", "CommandButton")
            Select Case msCommandButton
                Case "Refresh"
                Case "SubmitForApproval"
                    SubmitForApproval()
                Case "Approve"
                    Approve()
                Case "Reject"
                    Reject()
                Case "Unapprove"
                    Unapprove()
            End Select
        Else
            ' On the first load, when the billingWorksheet lab flag is on, the user is sent to the
            ' other worksheet editor with the billing key appended. The development install uses a
            ' different relative path. Exit Sub stops the rest of the page from building.
            If hasLab("billingWorksheet") Then
                Dim url As String = "../platinum/default.aspx?aid=billing.worksheets.edit&k="
                If u.GetAppSetting("InstallLocation").ToLower = "development" Then url = "../../WJApp/default.aspx?aid=billing.worksheets.edit&k="
                Response.Redirect(url & mlBillingKey)
                Exit Sub
            End If
            miDisplayMode = s.Session("ApprovedBudget_Mode", 1)
        End If

        ' Access rule for users without the billingeditinvoice right. A user who is not the
        ' approver gets the close script. The approver also gets it when the status is 2 or above
        ' 4. For example, an approver viewing a status-2 worksheet is closed out, while one
        ' viewing status 1 or 3 stays.
        If Not s.Right("billingeditinvoice") Then
            If mlApprover <> s.UserKey Then
                AddCloseScript()
                Exit Sub
            Else
                If miWorksheetStatus > 4 Or miWorksheetStatus = 2 Then
                    AddCloseScript()
                    Exit Sub
                End If
            End If
        End If

        ' Task mode. The four derived columns are added to the returned table and filled row by
        ' row before the rollup, so the rollup can total them too.
        If miDisplayMode = 1 Then
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
            mdvTasks = d.ExecuteDataView("sptBillingGetTaskSummary")
            If d.Populated Then
                mdvTasks.Table.Columns.Add("AmountBilled", Type.GetType("System.Double"))
                mdvTasks.Table.Columns.Add("AmountToBeBilled", Type.GetType("System.Double"))
                mdvTasks.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
                mdvTasks.Table.Columns.Add("AmountOnBW", Type.GetType("System.Double"))
                For Each oRow As DataRowView In mdvTasks
                    ' AmountBilled must be set before AmountVariance, because the variance reads
                    ' it back from the same row. The same holds for AmountToBeBilled.
                    oRow("AmountBilled") = u.OverrideNull(oRow("ActualLaborBilled"), 0.0) + u.OverrideNull(oRow("ExpReceiptAmtBilled"), 0.0) + u.OverrideNull(oRow("MiscCostAmtBilled"), 0.0) + u.OverrideNull(oRow("OpenPOAmtBilled"), 0.0) + u.OverrideNull(oRow("VoucherAmtBilled"), 0.0) + u.OverrideNull(oRow("AmountBilledNoDetail"), 0.0)
                    oRow("AmountToBeBilled") = u.OverrideNull(oRow("LaborToBeBilled"), 0.0) + u.OverrideNull(oRow("ExpReceiptToBeBilled"), 0.0) + u.OverrideNull(oRow("MiscCostToBeBilled"), 0.0) + u.OverrideNull(oRow("OpenPOToBeBilled"), 0.0) + u.OverrideNull(oRow("VoucherToBeBilled"), 0.0)
                    ' Variance is estimated labor, plus approved change-order labor, plus
                    ' estimated expenses, plus approved change-order expenses, minus what was
                    ' billed and what is to be billed. For example, 1000 + 200 + 300 + 0 − 800 −
                    ' 400 = 300.
                    oRow("AmountVariance") = u.OverrideNull(oRow("EstLabor"), 0.0) + u.OverrideNull(oRow("ApprovedCOLabor"), 0.0) + u.OverrideNull(oRow("EstExpenses"), 0.0) + u.OverrideNull(oRow("ApprovedCOExpense"), 0.0) - u.OverrideNull(oRow("AmountBilled"), 0.0) - u.OverrideNull(oRow("AmountToBeBilled"), 0.0)
                    oRow("AmountOnBW") = u.OverrideNull(oRow("LaborOnBW"), 0.0) + u.OverrideNull(oRow("ExpReceiptOnBW"), 0.0) + u.OverrideNull(oRow("MiscCostOnBW"), 0.0) + u.OverrideNull(oRow("OpenPOOnBW"), 0.0) + u.OverrideNull(oRow("VoucherOnBW"), 0.0)
                Next
                Dim sSumColumns As String = "EstHours|ApprovedCOHours|EstLabor|ApprovedCOLabor|EstExpenses|ApprovedCOExpense|ActHours|ActualLabor|OpenPOAmt|ExpReceiptAmt|MiscCostAmt|VoucherAmt|AmountBilled|AmountToBeBilled|AmountVariance|AmountNotSelected|AmountOnBW"
                ' Called with TaskKey, SummaryTaskKey and the pipe-separated column list. The list
                ' includes the derived AmountBilled, AmountToBeBilled, AmountVariance and
                ' AmountOnBW columns, so those must already be filled.
                u.RollupValuesMulti(mdvTasks, "TaskKey", "SummaryTaskKey", sSumColumns)
            End If
            TaskList.DataSource = mdvTasks
            TaskList.Sort = "ProjectOrder"
            ' Rows with TaskKey -1 are kept only when at least one of the listed amounts is
            ' nonzero. Every row with TaskKey above -1 is kept whatever its amounts.
            TaskList.RowFilter = " ( TaskKey = -1 And (isnull(AmountBilled, 0.0) <> 0.0 Or isnull(EstLabor, 0.0) <> 0.0 OR isnull(EstExpenses, 0.0) <> 0.0 Or isnull(ApprovedCOLabor, 0.0) <> 0.0 Or isnull(ApprovedCOExpense, 0.0) <> 0.0 Or isnull(ActualLabor, 0.0) <> 0.0 OR isnull(ExpReceiptAmt, 0.0) <> 0.0 Or isnull(MiscCostAmt, 0.0) <> 0.0 Or isnull(OpenPOAmt, 0.0) <> 0.0 Or isnull(VoucherAmt, 0.0) <> 0.0 ))  Or (TaskKey > -1) "
            TaskList.DataBind()
            ' The view is released right after binding. The grid is not rebound later in this
            ' request.
            mdvTasks.Dispose()
            mdvTasks = Nothing
            ServiceList.Visible = False
            ExpenseList.Visible = False
            TitleList.Visible = False
        ElseIf miDisplayMode = 0 Then
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
            mdvServices = d.ExecuteDataView("sptBillingGetServiceSummary")

            If d.Populated Then
                mdvServices.Table.Columns.Add("EstimatedHours", Type.GetType("System.Double"))
                mdvServices.Table.Columns.Add("EstimatedLabor", Type.GetType("System.Double"))
                mdvServices.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
                For Each oRow As DataRowView In mdvServices
                    ' Estimates are budget plus change order. For example, BudgetAmt 500 + COAmt
                    ' 100 gives EstimatedLabor 600. With 250 billed and 100 to be billed,
                    ' AmountVariance is 600 − 250 − 100 = 250.
                    oRow("EstimatedHours") = u.OverrideNull(oRow("BudgetHrs"), 0.0) + u.OverrideNull(oRow("COHrs"), 0.0)
                    oRow("EstimatedLabor") = u.OverrideNull(oRow("BudgetAmt"), 0.0) + u.OverrideNull(oRow("COAmt"), 0.0)
                    oRow("AmountVariance") = u.OverrideNull(oRow("EstimatedLabor"), 0.0) - u.OverrideNull(oRow("AmountBilled"), 0.0) - u.OverrideNull(oRow("AmountToBeBilled"), 0.0)
                Next
                ' Drops services that have no estimate, actual, billed, on-worksheet or
                ' not-selected amount. A row is still kept when BillingWorksheetExists is nonzero.
                mdvServices.RowFilter = "EstimatedHours <> 0.0 OR EstimatedLabor <> 0.0 OR ActAmt <> 0.0 OR AmountBilled <> 0.0 or AmountOnBW <> 0.0 OR AmountNotSelected <> 0.0 OR BillingWorksheetExists <> 0 "
                mdvServices.Sort = "Description"
            End If

            ' When d.Populated is false, the view is bound without the derived columns, filter or
            ' sort.
            ServiceList.DataSource = mdvServices
            ServiceList.DataBind()
            mdvServices.Dispose()
            mdvServices = Nothing

            ' Get the expense information
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
            mdvExpenses = d.ExecuteDataView("sptBillingGetExpenseSummary")

            If d.Populated Then
                mdvExpenses.Table.Columns.Add("EstimatedExpenses", Type.GetType("System.Double"))
                mdvExpenses.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
                For Each oRow As DataRowView In mdvExpenses
                    ' Expense estimates are computed the same way: BudgetAmt + COAmt, and the
                    ' variance subtracts AmountBilled and AmountToBeBilled. This block is repeated
                    ' in the title branch below.
                    oRow("EstimatedExpenses") = u.OverrideNull(oRow("BudgetAmt"), 0.0) + u.OverrideNull(oRow("COAmt"), 0.0)
                    oRow("AmountVariance") = u.OverrideNull(oRow("EstimatedExpenses"), 0.0) - u.OverrideNull(oRow("AmountBilled"), 0.0) - u.OverrideNull(oRow("AmountToBeBilled"), 0.0)
                Next
                mdvExpenses.RowFilter = "EstimatedExpenses <> 0.0 OR ActAmt <> 0.0 OR AmountBilled <> 0.0 or AmountOnBW <> 0.0 OR AmountNotSelected <> 0.0 OR BillingWorksheetExists <> 0 "
                mdvExpenses.Sort = "ItemName"
            End If

            ExpenseList.DataSource = mdvExpenses
            ExpenseList.DataBind()
            mdvExpenses.Dispose()
            mdvExpenses = Nothing
            TaskList.Visible = False
            TitleList.Visible = False
        ElseIf miDisplayMode = 2 Then

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
            mdvTitles = d.ExecuteDataView("sptBillingGetTitleSummary")

            If d.Populated Then
                mdvTitles.Table.Columns.Add("EstimatedHours", Type.GetType("System.Double"))
                mdvTitles.Table.Columns.Add("EstimatedLabor", Type.GetType("System.Double"))
                mdvTitles.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
                For Each oRow As DataRowView In mdvTitles
                    oRow("EstimatedHours") = u.OverrideNull(oRow("BudgetHrs"), 0.0) + u.OverrideNull(oRow("COHrs"), 0.0)
                    oRow("EstimatedLabor") = u.OverrideNull(oRow("BudgetAmt"), 0.0) + u.OverrideNull(oRow("COAmt"), 0.0)
                    ' Same variance as the service rows. EstimatedLabor is filled first and then
                    ' read back from the row.
                    oRow("AmountVariance") = u.OverrideNull(oRow("EstimatedLabor"), 0.0) - u.OverrideNull(oRow("AmountBilled"), 0.0) - u.OverrideNull(oRow("AmountToBeBilled"), 0.0)
                Next
                mdvTitles.RowFilter = "EstimatedHours <> 0.0 OR EstimatedLabor <> 0.0 OR ActAmt <> 0.0 OR AmountBilled <> 0.0 or AmountOnBW <> 0.0 OR AmountNotSelected <> 0.0 OR BillingWorksheetExists <> 0 "
                mdvTitles.Sort = "Description"
            End If

            TitleList.DataSource = mdvTitles
            TitleList.DataBind()
            mdvTitles.Dispose()
            mdvTitles = Nothing

            ' Get the expense information
            d.RemoveParameters()
            d.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
            d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
            mdvExpenses = d.ExecuteDataView("sptBillingGetExpenseSummary")

            If d.Populated Then
                mdvExpenses.Table.Columns.Add("EstimatedExpenses", Type.GetType("System.Double"))
                mdvExpenses.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
                For Each oRow As DataRowView In mdvExpenses
                    oRow("EstimatedExpenses") = u.OverrideNull(oRow("BudgetAmt"), 0.0) + u.OverrideNull(oRow("COAmt"), 0.0)
                    oRow("AmountVariance") = u.OverrideNull(oRow("EstimatedExpenses"), 0.0) - u.OverrideNull(oRow("AmountBilled"), 0.0) - u.OverrideNull(oRow("AmountToBeBilled"), 0.0)
                Next
                mdvExpenses.RowFilter = "EstimatedExpenses <> 0.0 OR ActAmt <> 0.0 OR AmountBilled <> 0.0 or AmountOnBW <> 0.0 OR AmountNotSelected <> 0.0 OR BillingWorksheetExists <> 0 "
                mdvExpenses.Sort = "ItemName"
            End If

            ExpenseList.DataSource = mdvExpenses
            ExpenseList.DataBind()
            mdvExpenses.Dispose()
            mdvExpenses = Nothing
            TaskList.Visible = False
            ServiceList.Visible = False

        End If

        ctlFormButtons.AddButton("Refresh")
        ' Mass Change is offered only while the status is below 4, meaning not yet at the approved
        ' value 4 or beyond.
        If miWorksheetStatus < 4 Then
            ctlFormButtons.AddButton("Mass Change", "MassChange();")
        End If

        With ctlFormTabs
            .Theme = mlTheme
            ' A miSource value outside 0 to 3 leaves the CCSection unset and adds no breadcrumb.
            Select Case miSource
                Case 0
                    .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
                    .AddCrumb("Edit Worksheet (Worksheet ID-" + mlBillingID.ToString + ")", "")
                Case 1
                    .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
                    .AddCrumb("Review Worksheet (Worksheet ID-" + mlBillingID.ToString + ")", "")
                Case 2
                    .CCSection = GALTEVIO.Framework.Controls.CCSection.Billing
                    .AddCrumb("Approve Worksheet (Worksheet ID-" + mlBillingID.ToString + ")", "")
                Case 3
                    .CCSection = GALTEVIO.Framework.Controls.CCSection.Staff
                    Header1.Section = "staff"
                    Header1.PageID = "appr"
                    .AddCrumb("Review Worksheet (Worksheet ID-" + mlBillingID.ToString + ")", "")
            End Select
            .AddTab("Worksheet Settings", u.BuildLink("worksheet_detail.aspx", "Source=" & miSource & "&BillingKey=" & mlBillingKey), 80, False)

            ' With billing method 2, the Details tab is never added. The Transactions tab is then
            ' the selected tab only when miAdvanceBill is 0.
            If miBillingMethod = 2 Then
                .AddTab("Fixed Fee", u.BuildLink("worksheet_ff.aspx", "Source=" & miSource & "&BillingKey=" & mlBillingKey), 80, False)
                If miAdvanceBill = 0 Then
                    .AddSelectedTab("Transactions", 80)
                End If
            Else
                .AddSelectedTab("Details", 80)
            End If
        End With
        ' The actions depend on status, approver and right. With status 1 or 3, the approver
        ' without the right gets Submit for Approval, and anyone with the right gets Approve. With
        ' status 2, only users with the right get Approve and Reject. With status 4, Unapprove is
        ' added with no right check. Print is always added.
        Select Case miWorksheetStatus
            Case 1, 3
                If mlApprover = s.UserKey Then
                    If s.Right("billingeditinvoice") Then
                        ctlFormTabs.AddAction("Approve", "Submit('Approve');")
                    Else
                        ctlFormTabs.AddAction("Submit for Approval", "Submit('SubmitForApproval');")
                    End If
                Else
                    If s.Right("billingeditinvoice") Then
                        ctlFormTabs.AddAction("Approve", "Submit('Approve');")
                    End If
                End If
            Case 2
                If s.Right("billingeditinvoice") Then
                    ctlFormTabs.AddAction("Approve", "Submit('Approve');")
                    ctlFormTabs.AddAction("Reject", "Submit('Reject');")
                End If
            Case 4
                ctlFormTabs.AddAction("Unapprove", "Submit('Unapprove');")
        End Select
        ctlFormTabs.AddAction("Print", "OpenPrintPopup();")

        Snapshot.ProjectKey = mlProjectKey
        Snapshot.s = s

        ' Hidden fields carry the keys back on postback and to the client script.
        AddField("ProjectKey", mlProjectKey)
        AddField("BillingKey", mlBillingKey)
    End Sub


    ''' <summary>
    ''' Loads the worksheet row by mlBillingKey and copies its values into the page fields. The
    ''' status action handlers call it again after their change, so miWorksheetStatus reflects the
    ''' new status. When sptBillingGet returns nothing, it only adds the close script and leaves the
    ''' fields as they were.
    ''' </summary>
    Private Sub GetWorksheet()
  
        d.RemoveParameters()
        d.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
        moBillingRow = d.ExecuteDataRow("sptBillingGet")
  
        If d.Populated Then
            mlProjectKey = u.OverrideNull(moBillingRow("ProjectKey"), 0)
            mlBillingID = u.OverrideNull(moBillingRow("BillingID"), 0)
            mdFFTotal = u.OverrideNull(moBillingRow("FFTotal"), 0.0)
            ' The original total is generated labor plus generated expense. For example, 900 + 100
            ' = 1000 is kept apart from the edited LaborTotal + ExpenseTotal.
            mdOriginalToBill = u.OverrideNull(moBillingRow("GeneratedLabor"), 0.0) + u.OverrideNull(moBillingRow("GeneratedExpense"), 0.0)
            mdTotalToBill = u.OverrideNull(moBillingRow("LaborTotal"), 0.0) + u.OverrideNull(moBillingRow("ExpenseTotal"), 0.0)
            mdTotalToBillLabor = u.OverrideNull(moBillingRow("LaborTotal"), 0.0)
            mdTotalToBillExpense = u.OverrideNull(moBillingRow("ExpenseTotal"), 0.0)
            mdTotalToMarkAsBilled = u.OverrideNull(moBillingRow("MBTotal"), 0.0)
            mdTotalToWriteoff = u.OverrideNull(moBillingRow("WOTotal"), 0.0)
            mdTotalTransferred = u.OverrideNull(moBillingRow("TransferredTotal"), 0.0)
            mdTotalToTransfer = u.OverrideNull(moBillingRow("TransferTotal"), 0.0)
            mdTotalToMarkAsOnHold = u.OverrideNull(moBillingRow("HoldTotal"), 0.0)
            mdTotalOnHoldAsBillable = u.OverrideNull(moBillingRow("OffHoldTotal"), 0.0)
            mdTotalDoNotBill = u.OverrideNull(moBillingRow("DoNotBillTotal"), 0.0)
            miAdvanceBill = u.OverrideNull(moBillingRow("AdvanceBill"), 0)
            mlApprover = u.OverrideNull(moBillingRow("Approver"), 0)
            miWorksheetStatus = u.OverrideNull(moBillingRow("Status"), 0)
            miBillingMethod = u.OverrideNull(moBillingRow("BillingMethod"), 0)
        Else
            AddCloseScript()
        End If

  
    End Sub

    ''' <summary>
    ''' Loads the project row for mlProjectKey, so GetWorksheet must have run first. When no project
    ''' row comes back, it applies the same close-script rule as Page_Load and then redirects to
    ''' worksheet_detail.aspx with the same Source and BillingKey. Response.Redirect ends the
    ''' response by default.
    ''' </summary>
    Function GetProjectInfo() As String

        Dim oTaskRow, oProjectRow As DataRow

        oProjectRow = f.GetProjectRow(mlProjectKey)
      
        If IsNothing(oProjectRow) Then
            If mlApprover <> s.UserKey Then
                AddCloseScript()
            Else
                If miWorksheetStatus > 4 Or miWorksheetStatus = 2 Then AddCloseScript()
            End If
            Response.Redirect(u.BuildLink("worksheet_detail.aspx", "Source=" & miSource & "&BillingKey=" & mlBillingKey))
        End If
        miClosed = oProjectRow("Closed")
        mlProjectStatusKey = oProjectRow("ProjectStatusKey")
        mlCurrentStatusKey = mlProjectStatusKey
        msProjectStatus = oProjectRow("ProjectStatus")
        ' Project number and name are joined with " - ". A null part becomes an empty string, so a
        ' missing name leaves a trailing " - ".
        msProject = u.OverrideNull(oProjectRow("ProjectNumber"), "") + " - " + u.OverrideNull(oProjectRow("ProjectName"), "")

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", glProjectKey)
        ' Only HasApprovedEstimates is read from this row. When no row is returned,
        ' mbHasApprovedEstimates keeps its earlier value.
        oTaskRow = d.ExecuteDataRow("sptProjectGetEstimateCount")
        If Not oTaskRow Is Nothing Then
            mbHasApprovedEstimates = (u.OverrideNull(oTaskRow("HasApprovedEstimates"), 0) <> 0)
        End If

    End Function

    ''' <summary>
    ''' Returns the edit icon only for rows with BudgetTaskType 2 that have a positive AmountOnBW.
    ''' Every other row gets an empty string.
    ''' </summary>
    Protected Function FormatEditLabor(ByVal row As System.Data.DataRowView) As String
        Dim sRet As String = ""
        If row("BudgetTaskType") = 2 And u.OverrideNull(row("AmountOnBW"), 0) > 0 Then
            sRet &= "<a href=""javascript:EditTransactions('Task','" & row("TaskKey") & "');""><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=0 align=absmiddle></a>"
        End If
        Return sRet
    End Function

    ''' <summary>
    ''' Rows with BudgetTaskType 2 get an underlined link that calls EditTransactions with the task
    ''' key and a third argument of 2. All other rows show the formatted amount in bold, with no
    ''' link.
    ''' </summary>
    Protected Function ToBillLink(ByVal row As System.Data.DataRowView) As String
        Dim sRet As String = ""
        If row("BudgetTaskType") = 2 Then
            sRet = "<a class='ul' href=""javascript:EditTransactions('Task','" & row("TaskKey") & "', 2);"">" & u.FormatNumber(row("AmountToBeBilled"), s.Culture) & "</a>"
        Else
            sRet = "<b>" & u.FormatNumber(row("AmountToBeBilled"), s.Culture) & "</b>"
        End If
        Return sRet
    End Function

    ''' <summary>
    ''' The edit icon appears only when the service has a positive AmountOnBW. A null amount is
    ''' passed through OverrideNull as 0, so it gets no icon.
    ''' </summary>
    Protected Function FormatEditService(ByVal row As System.Data.DataRowView) As String
        Dim sRet As String = ""

        If u.OverrideNull(row("AmountOnBW"), 0) > 0 Then
            sRet &= "<a href=""javascript:EditTransactions('Service','" & row("ServiceKey") & "');""><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=0 align=absmiddle></a>"
        End If
        Return sRet
    End Function

    ''' <summary>
    ''' Always returns a link, even for a zero amount. A null AmountToBeBilled is passed through
    ''' OverrideNull as 0.0 before formatting.
    ''' </summary>
    Protected Function ToBillServiceLink(ByVal row As System.Data.DataRowView) As String
        Dim sRet As String = ""
        sRet = "<a class='ul' href=""javascript:EditTransactions('Service','" & row("ServiceKey") & "', 2);"">" & u.FormatNumber(u.OverrideNull(row("AmountToBeBilled"), 0.0), s.Culture) & "</a>"
        Return sRet
    End Function

    ''' <summary>
    ''' The title version of FormatEditService. It is keyed by TitleKey and shows the icon only for
    ''' a positive AmountOnBW.
    ''' </summary>
    Protected Function FormatEditTitle(ByVal row As System.Data.DataRowView) As String
        Dim sRet As String = ""

        If u.OverrideNull(row("AmountOnBW"), 0) > 0 Then
            sRet &= "<a href=""javascript:EditTransactions('Title','" & row("TitleKey") & "');""><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=0 align=absmiddle></a>"
        End If
        Return sRet
    End Function

    Protected Function ToBillTitleLink(ByVal row As System.Data.DataRowView) As String
        Dim sRet As String = ""
        sRet = "<a class='ul' href=""javascript:EditTransactions('Title','" & row("TitleKey") & "', 2);"">" & u.FormatNumber(u.OverrideNull(row("AmountToBeBilled"), 0.0), s.Culture) & "</a>"
        Return sRet
    End Function

    ''' <summary>
    ''' The expense version, keyed by ItemKey. The icon appears only when AmountOnBW is positive.
    ''' </summary>
    Protected Function FormatEditExpense(ByVal row As System.Data.DataRowView) As String
        Dim sRet As String = ""

        If u.OverrideNull(row("AmountOnBW"), 0) > 0 Then
            sRet &= "<a href=""javascript:EditTransactions('Expense','" & row("ItemKey") & "');""><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=0 align=absmiddle></a>"
        End If
        Return sRet
    End Function

    Protected Function ToBillExpenseLink(ByVal row As System.Data.DataRowView) As String
        Dim sRet As String = ""
        sRet = "<a class='ul' href=""javascript:EditTransactions('Expense','" & row("ItemKey") & "', 2);"">" & u.FormatNumber(row("AmountToBeBilled"), s.Culture) & "</a>"
        Return sRet
    End Function

    ''' <summary>
    ''' Builds the task label from the ID and the name, using whichever is present, or both joined
    ''' by " - ". For example, ID 1.2 with name Design gives "1.2 - Design". The label is indented
    ''' by 10 px per TaskLevel, so level 2 gives 20px, and BudgetTaskType 1 rows are shown in bold.
    ''' </summary>
    Protected Function FormatTask(ByVal row As System.Data.DataRowView) As String
        Dim s2 As String
        If Len(u.OverrideNull(row("TaskName"), "")) = 0 Then
            s2 = u.OverrideNull(row("TaskID"), "")
        Else
            If Len(u.OverrideNull(row("TaskID"), "")) = 0 Then
                s2 = u.OverrideNull(row("TaskName"), "")
            Else
                s2 = u.OverrideNull(row("TaskID"), "") & " - " & u.OverrideNull(row("TaskName"), "")
            End If

        End If
        If row("BudgetTaskType") = 1 Then
            Return "<div style=""font-weight:bold; margin-left:" & 10 * u.OverrideNull(row("TaskLevel"), 0) & "px"">" & s2 & "</div>"
        Else
            Return "<div style=""margin-left:" & 10 * u.OverrideNull(row("TaskLevel"), 0) & "px"">" & s2 & "</div>"
        End If

    End Function

    ''' <summary>
    ''' A TaskKey of -1, or a null that passes through OverrideNull as 0, is sent to the drill-down
    ''' as 0. BudgetTaskType 1 rows show a bold, unlinked amount instead of a DD link.
    ''' </summary>
    Protected Function LaborLink(ByVal row As System.Data.DataRowView) As String
        Dim lTaskKey As Long
        If u.OverrideNull(row("TaskKey"), 0) = -1 Then
            lTaskKey = 0
        Else
            lTaskKey = u.OverrideNull(row("TaskKey"), 0)
        End If
        If row("BudgetTaskType") = 1 Then
            Return "<b>" & u.FormatNumber(u.OverrideNull(row("ActualLabor"), 0.0), s.Culture) & "</b>"
        Else
            Return "<a class=ul href=""javascript:DD('labor', 'Task'," & row("ProjectKey") & ", " & lTaskKey & ");"" >" & u.FormatNumber(u.OverrideNull(row("ActualLabor"), 0.0), s.Culture) & "</a>"
        End If
    End Function

    ''' <summary>
    ''' The drill-down uses the page's mlProjectKey rather than a project column from the row.
    ''' </summary>
    Protected Function LaborLinkService(ByVal row As System.Data.DataRowView) As String
        Return "<a class=ul href=""javascript:DDS('labor'," & mlProjectKey & ", " & row("ServiceKey") & ");"" >" & u.FormatNumber(u.OverrideNull(row("ActAmt"), 0.0), s.Culture) & "</a>"
    End Function

    Protected Function LaborLinkTitle(ByVal row As System.Data.DataRowView) As String
        Return "<a class=ul href=""javascript:DDT('labor'," & mlProjectKey & ", " & row("TitleKey") & ");"" >" & u.FormatNumber(u.OverrideNull(row("ActAmt"), 0.0), s.Culture) & "</a>"
    End Function

    ''' <summary>
    ''' Same key mapping and type-1 bold rule as LaborLink, but for OpenPOAmt.
    ''' </summary>
    Protected Function POLink(ByVal row As System.Data.DataRowView) As String
        Dim lTaskKey As Long

        If u.OverrideNull(row("TaskKey"), 0) = -1 Then
            lTaskKey = 0
        Else
            lTaskKey = u.OverrideNull(row("TaskKey"), 0)
        End If

        If row("BudgetTaskType") = 1 Then
            Return "<b>" & u.FormatNumber(u.OverrideNull(row("OpenPOAmt"), 0.0), s.Culture) & "</b>"
        Else
            Return "<a class=ul href=""javascript:DD('po','Task'," & row("ProjectKey") & ", " & lTaskKey & ");"" >" & u.FormatNumber(u.OverrideNull(row("OpenPOAmt"), 0.0), s.Culture) & "</a>"
        End If
    End Function

    Protected Function POLinkExpenseItem(ByVal row As System.Data.DataRowView) As String
        Return "<a class=ul href=""javascript:DDI('po','Item'," & mlProjectKey & ", " & row("ItemKey") & ");"" >" & u.FormatNumber(u.OverrideNull(row("OpenPOAmt"), 0.0), s.Culture) & "</a>"
    End Function

    ''' <summary>
    ''' Shows MiscCostAmt + ExpReceiptAmt + VoucherAmt, with open POs left out since they have their
    ''' own column. For example, 50 + 120 + 30 displays 200.
    ''' </summary>
    Protected Function ExpenseLink(ByVal row As System.Data.DataRowView) As String
        Dim lTaskKey As Long
        If u.OverrideNull(row("TaskKey"), 0) = -1 Then
            lTaskKey = 0
        Else
            lTaskKey = u.OverrideNull(row("TaskKey"), 0)
        End If
        If row("BudgetTaskType") = 1 Then
            Return "<b>" & u.FormatNumber(u.OverrideNull(row("MiscCostAmt"), 0.0) + u.OverrideNull(row("ExpReceiptAmt"), 0.0) + u.OverrideNull(row("VoucherAmt"), 0.0), s.Culture) & "</b>"
        Else
            Return "<a class=ul href=""javascript:DD('expense','Task'," & row("ProjectKey") & ", " & lTaskKey & ");"" >" & u.FormatNumber(u.OverrideNull(row("MiscCostAmt"), 0.0) + u.OverrideNull(row("ExpReceiptAmt"), 0.0) + u.OverrideNull(row("VoucherAmt"), 0.0), s.Culture) & "</a>"
        End If
    End Function

    ''' <summary>
    ''' The expense-item drill-down shows the row's ActAmt and is keyed by ItemKey and mlProjectKey.
    ''' </summary>
    Protected Function ExpenseLinkExpenseItem(ByVal row As System.Data.DataRowView) As String
        Return "<a class=ul href=""javascript:DDI('expense','Item'," & mlProjectKey & ", " & row("ItemKey") & ");"" >" & u.FormatNumber(u.OverrideNull(row("ActAmt"), 0.0), s.Culture) & "</a>"
    End Function


    ''' <summary>
    ''' Builds the option list in the order By Task (1), By Service (0), then By Title (2) when
    ''' titles are enabled. DDSetSelected is then called with the current miDisplayMode.
    ''' </summary>
    Protected Function DisplayModeDD() As String
        Dim sRet As String = "<option value='1'>By Task</option><option value='0'>By Service</option>"
        If mbUseBillingTitles Then
            sRet = sRet + "<option value='2'>By Title</option>"
        End If

        Return u.DDSetSelected(sRet, miDisplayMode)
    End Function


    ''' <summary>
    ''' Each action handler first exits when errors are already recorded. It then checks the current
    ''' status before writing a new one.
    ''' </summary>
    Protected Sub SubmitForApproval()
        If u.ErrorCount > 0 Then Exit Sub


        ' Only status 1 or 3 can be submitted, and the new status written is 2.
        If miWorksheetStatus <> 1 And miWorksheetStatus <> 3 Then Exit Sub


        d.RemoveParameters()
        d.AddParameter("@BillingKey", mlBillingKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
        d.AddParameter("@Status", 2)
        d.ExecNonQuery("sptBillingChangeStatus")

        ' A negative return value means the change was refused. Only -10 has a message here, so
        ' other negative values add no error and write no log entry.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -10
                    u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
            End Select
        Else
            f.LogEvent(s, "Billing Worksheet Approvals", mlBillingKey, "Billing Worksheets Reviewed", 0, "Billing worksheet " & mlBillingID & " was reviewed and submitted for approval.", "ID " & mlBillingID)
        End If

        ' Reloads the worksheet so that the access check and action buttons in Page_Load use the
        ' post-change status.
        GetWorksheet()

    End Sub

    Protected Sub Approve()
        If u.ErrorCount > 0 Then Exit Sub


        ' Any status up to 4 passes this check, so the call to sptBillingChangeStatus is made even
        ' from status 4. The user also needs the billingeditinvoice right.
        If miWorksheetStatus > 4 Then Exit Sub

        If Not s.Right("billingeditinvoice") Then Exit Sub


        d.RemoveParameters()
        d.AddParameter("@BillingKey", mlBillingKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
        d.AddParameter("@Status", 4)
        d.ExecNonQuery("sptBillingChangeStatus")

        ' Each known negative return value maps to a message through u.ErrorAdd. A negative value
        ' not listed adds nothing, and only a non-negative value logs the approval.
        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -10
                    u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
                Case -11
                    u.ErrorAdd("You must first edit a fixed fee worksheet before approving it")
                Case -8
                    u.ErrorAdd("Some transfers are not valid and cannot be completed")
                Case -7
                    u.ErrorAdd("Some children worksheets are not approved")
                Case -6
                    u.ErrorAdd("A Class ID is required")
                Case -5
                    u.ErrorAdd("The Class ID does not exist")
                Case -4
                    u.ErrorAdd("The default sales account does not exist")
                Case -3
                    u.ErrorAdd("The sales tax 2 does not exist")
                Case -2
                    u.ErrorAdd("The sales tax 1 does not exist")
                Case -1
                    u.ErrorAdd("You can not apply an advance billing amount greater than the amount to bill")
            End Select
        Else
            f.LogEvent(s, "Billing Worksheet Approvals", mlBillingKey, "Billing Worksheets Approved", 0, "Billing worksheet " & mlBillingID & " was approved.", "ID " & mlBillingID)
        End If

        GetWorksheet()

    End Sub

    Protected Sub Reject()
        If u.ErrorCount > 0 Then Exit Sub

        ' Only status 2 can be rejected, and only by a user with the right. The status written is
        ' 3, which can then be submitted again.
        If miWorksheetStatus <> 2 Then Exit Sub

        If Not s.Right("billingeditinvoice") Then Exit Sub

        d.RemoveParameters()
        d.AddParameter("@BillingKey", mlBillingKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
        d.AddParameter("@Status", 3)
        d.ExecNonQuery("sptBillingChangeStatus")

        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -10
                    u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
            End Select
        Else
            f.LogEvent(s, "Billing Worksheet Approvals", mlBillingKey, "Billing Worksheets Rejected", 0, "Billing worksheet " & mlBillingID & " was rejected.", "ID " & mlBillingID)
        End If

        GetWorksheet()
    End Sub

    Protected Sub Unapprove()
        If u.ErrorCount > 0 Then Exit Sub

        ' Only status 4 can be unapproved. Status 1 is written, and no rights check is made. On
        ' success, no event is logged.
        If miWorksheetStatus <> 4 Then Exit Sub

        d.RemoveParameters()
        d.AddParameter("@BillingKey", mlBillingKey)
        d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
        d.AddParameter("@Status", 1)
        d.ExecNonQuery("sptBillingChangeStatus")

        If d.ReturnValue < 0 Then
            Select Case d.ReturnValue
                Case -10
                    u.ErrorAdd("You can not change the status of a billing worksheet with an existing invoice")
            End Select
        End If

        GetWorksheet()
    End Sub

End Class
End Namespace
