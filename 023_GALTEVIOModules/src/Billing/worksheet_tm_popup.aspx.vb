' Shows one billing worksheet in a popup: a list of its transactions, filtered by entity and
' status, where the user applies one bulk action to the checked rows, plus estimate and actual
' summary totals. On the first request the keys come from the query string. On a postback the page
' reads its state back from the hidden fields that AddField writes at the end of Page_Load. A
' postback runs validation chosen by the button, then ProcessWorkSheet loads the checked rows into
' a temp table and calls a stored procedure. After that GetWorksheet, GetList and GetSummaryInfo
' rebuild the totals, the list and the summary. The checkbox names, the packed Keys field and the
' prefix parsing must all keep the same Type-plus-TranKey format.
#Region " Imports "
Imports System.Text
Imports System.Text.RegularExpressions
#End Region

Namespace Billing
Partial Class worksheet_tm_popup
  Inherits Framework.Page

#Region " Class Level Declarations "
  ''' <summary>
  ''' Primary key of the worksheet. It is read from the query string on every request, postbacks
  ''' included, so BuildSQL and every stored procedure call always get it.
  ''' </summary>
  Protected mlBillingKey As Long
  ''' <summary>
  ''' Display ID and header values. GetWorksheet fills them from sptBillingGet, and on a postback
  ''' they come back from hidden fields until GetWorksheet runs again after processing.
  ''' </summary>
  Protected mlBillingID As Long
  Protected msClientID As String
  Protected mlProjectKey As Long
  ''' <summary>
  ''' Entity picks which summary procedure and which list filter apply ("Task", "Service", "Title"
  ''' or "Expense"). EntityKey -1 means rows with no entity, 0 means all rows, and a positive value
  ''' means one entity.
  ''' </summary>
  Protected msEntity As String
  Protected mlEntityKey As Long
  Protected mlUserKey As Long

  Protected moBillingRow As DataRow
  ''' <summary>
  ''' Worksheet-level totals that GetWorksheet reads from one sptBillingGet row. The bill total is
  ''' LaborTotal plus ExpenseTotal, with nulls counted as 0.
  ''' </summary>
  Protected mdTotalToBill As Double
  Protected mdTotalToMarkAsBilled As Double
  Protected mdTotalToWriteoff As Double
  Protected mdTotalToTransfer As Double
  Protected mdTotalToMarkAsOnHold As Double
  Protected mdTotalOnHoldAsBillable As Double
  Protected mdTotalDoNotBill As Double
  Protected mdTotalTransferred As Double

  ''' <summary>
  ''' Running sums that GetSummaryInfo adds to across the filtered summary rows. They start at 0 and
  ''' are summed only once per request, so they are never reset.
  ''' </summary>
  Protected mdActHours As Double = 0
  Protected mdActLabor As Double = 0
  Protected mdMiscCostAmt As Double = 0
  Protected mdExpReceiptAmt As Double = 0
  Protected mdVoucherAmt As Double = 0
  Protected mdOpenPOAmt As Double = 0
  Protected mdActAmt As Double = 0

  ''' <summary>
  ''' Estimate-side sums. Estimates include approved change orders, so EstHours 100 plus
  ''' ApprovedCOHours 20 adds 120.
  ''' </summary>
  Protected mdEstHours As Double = 0
  Protected mdEstLabor As Double = 0
  Protected mdEstExpenses As Double = 0
  Protected mdPercComp As Double = 0
  Protected mdAmountBilled As Double = 0
  Protected mdAmountToBeBilled As Double = 0
  Protected mdAmountVariance As Double = 0
  Protected mdAmountNotSelected As Double = 0

  Protected msPostingAction As String = ""
  Protected msSort As String = ""
  Protected msToProjectNumber As String
  Protected mlToProjectKey As Long
  Protected msToTaskID As String
  Protected mlToTaskKey As Long
  ''' <summary>
  ''' List status filter from the status dropdown. BuildSQL turns it into a BillingAction filter by
  ''' subtracting one, and 0 adds no filter.
  ''' </summary>
  Protected miTranStatus As Short
  ''' <summary>
  ''' Column the list groups by, which is also the first ORDER BY column. It defaults to TypeName on
  ''' the first request and to UserName when a postback sends no value.
  ''' </summary>
  Protected msGroupBy As String = "TypeName"
  ''' <summary>
  ''' Pipe-separated list of "Type+TranKey" names for every row shown in the last render.
  ''' ProcessWorkSheet uses it to find which posted checkboxes to read.
  ''' </summary>
  Protected msKeys As String
  Protected mlWriteOffReasonKey As Long

  ''' <summary>
  ''' Bill percentage as a whole number. It is 100 by default and is sent to the procedure as a
  ''' fraction, so 85 becomes 0.85.
  ''' </summary>
  Protected mdBillPercent As Double
  ''' <summary>
  ''' Posting or transfer date kept as a string. A postback sets it from the form before processing,
  ''' and GetWorksheet then replaces it with the worksheet's DefaultAsOfDate.
  ''' </summary>
  Protected mdtePostingDate As String = Now.ToShortDateString
  Protected mbTranNotXfer As Boolean
  Protected miTranNotXferCnt As Integer

  ''' <summary>
  ''' Summary view that GetSummaryInfo fills, with its computed columns added. It stays in a field
  ''' so the page markup can read it after Page_Load.
  ''' </summary>
  Protected mdvSum As DataView
  Protected mrowSum As DataRowView
#End Region

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
  End Sub
  Protected msEditComments As String
  ''' <summary>
  ''' Worksheet status. Below 4, FormatEdit and FormatCheck render edit links and checkboxes. At 4
  ''' or above the rows are read-only.
  ''' </summary>
  Protected miWorkSheetStatus As Short
  ''' <summary>
  ''' GL company of the worksheet. The transfer branch passes it to ValidProjectGLCompany so the
  ''' target project is checked against it.
  ''' </summary>
  Protected mlGLCompanyKey As Long
  ''' <summary>
  ''' Set from UseCustomTransfers, which returns True, so the transfer branch always reads and
  ''' validates TransferDate.
  ''' </summary>
  Protected mbUseCustomTransfers As Boolean
  Protected mbAllowTransferDate As Boolean = True
  Protected mbUseBillingTitles As Boolean = False

  Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

#End Region

  ''' <summary>
  ''' Order matters here: processing on a postback uses the Keys field posted from the previous
  ''' render before GetList rebuilds msKeys. The worksheet is reloaded after processing so the
  ''' header totals reflect the changes.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    DualModeQS = True
    UsingCalendar = True
    InitPage()
    miTaskLookupRestrict = Framework.TaskRestriction.AssignedTasksOnly
    mbUseBillingTitles = s.Session("UseBillingTitles", False)

    mlBillingKey = OverrideBlank(QS("BillingKey", False), 0)

    mbUseCustomTransfers = Me.UseCustomTransfers()
    mbAllowTransferDate = s.Session("AllowTransferDate", True)

    ' First request: load the header, then take the entity and status filters from the query
    ' string and set the default sort and bill percentage.
    If Not IsPostBack Then
      Me.GetWorksheet()
      msEntity = OverrideBlank(QS("Entity", False))
      mlEntityKey = OverrideBlank(QS("EntityKey", False), 0)
      mlUserKey = s.Session("LoggedUserKey", 0)
      msSort = "TransactionDate"
      msKeys = ""
      mdBillPercent = 100
      miTranStatus = OverrideBlank(QS("TranStatus", False), 0)
    Else
      ' From here on a postback restores its state from the hidden fields written below, so every
      ' value the next request needs must also go through AddField or come from a form control.
      GetButton("Save", "CommandButton")
      mlBillingID = OverrideBlank(Request.Form("BillingID"), 0)
      msClientID = OverrideBlank(Request.Form("ClientID"))
      mlProjectKey = OverrideBlank(Request.Form("ProjectKey"), 0)
      mlUserKey = OverrideBlank(Request.Form("UserKey"), 0)
      mlGLCompanyKey = OverrideBlank(Request.Form("GLCompanyKey"), 0)
      msEntity = OverrideBlank(Request.Form("Entity"))
      mlEntityKey = OverrideBlank(Request.Form("EntityKey"), 0)
      miTranStatus = OverrideBlank(Request.Form("TranStatus"), 0)
      msSort = OverrideBlank(Request.Form("_sort"))
      ' A blank BillPercent falls back to 100. The Bill branch below rejects 0 and negative values
      ' before any processing.
      mdBillPercent = OverrideBlank(Request.Form("BillPercent"), 100, "The percentage of actual is not a valid number", 2)
      msToProjectNumber = OverrideBlank(Request.Form("ToProjectNumber"))
      msToTaskID = OverrideBlank(Request.Form("ToTaskID"))
      msKeys = OverrideBlank(Request.Form("Keys"))
      mlWriteOffReasonKey = OverrideBlank(Request.Form("WriteOffReasonKey"), 0)
      msEditComments = OverrideBlank(Request.Form("EditComments"), "")
      msGroupBy = OverrideBlank(Request.Form("GroupBy"), "UserName")

      ' The button text only chooses which validation runs. The action ProcessWorkSheet actually
      ' performs comes from the separate FormCommand field.
      Select Case msCommandButton
        Case "Bill"
          If mdBillPercent <= 0 Then ErrorAdd("The percentage of actual must be greater than 0")
          If ErrorCount = 0 Then ProcessWorkSheet()
        Case "Mark as Billed"
          ' Mark as Billed and Write Off each read their own posting date field, and processing is
          ' skipped if either the date check or an earlier error failed.
          mdtePostingDate = ToSystemDate(Request.Form("MBPostingDate"))
          ValidateDate(mdtePostingDate, "Invalid Posting Date")
          If ErrorCount = 0 Then ProcessWorkSheet()
        Case "Process Write Off"
          mdtePostingDate = ToSystemDate(Request.Form("WOPostingDate"))
          ValidateDate(mdtePostingDate, "Invalid Posting Date")
          If ErrorCount = 0 Then ProcessWorkSheet()
        Case "Process Transfer Costs"
          ' ValidProjectGLCompany returns 0 for an unknown project and -1 for a GL company
          ' mismatch. Only a positive key lets the transfer go on.
          If Required(msToProjectNumber, "You must select a project to transfer the costs to") Then
            mlToProjectKey = f.ValidProjectGLCompany(s.Session("LoggedCompanyKey", 0), msToProjectNumber, s.Session("LoggedUserKey", 0), , mlGLCompanyKey)
            If mlToProjectKey = 0 Then ErrorAdd("The project you selected to transfer costs to is not valid")
            If mlToProjectKey = -1 Then ErrorAdd("The GL company on the project to transfer costs to is invalid")
          End If
          If mbUseCustomTransfers Then
            mdtePostingDate = ToSystemDate(Request.Form("TransferDate"))
            ValidateDate(mdtePostingDate, "Invalid Transfer Date")
          End If
          If ErrorCount = 0 Then ProcessWorkSheet()
        ' These actions need no page-level validation and go straight to ProcessWorkSheet, which
        ' still exits when no rows are packed or FormCommand is blank.
        Case "Mark as On Hold"
          ProcessWorkSheet()
        Case "Mark On Hold as Billable"
          ProcessWorkSheet()
        Case "Remove"
          ProcessWorkSheet()
        Case "Process Do Not Bill"
          ProcessWorkSheet()
      End Select
      ' Reload after processing so the totals and status reflect what the stored procedure
      ' changed. This also replaces mdtePostingDate with the worksheet default.
      Me.GetWorksheet()
    End If
    ' The paging choice is kept in the session, so it carries over to later requests that do not
    ' post it.
    If IsPostBack Then s.SetValue("ListUsePaging", OverrideBlank(Request.Form("ListUsePaging"), 0), False)
    ' The title column appears only when billing titles are enabled, which matches the title
    ' option in GroupByDD.
    If Not mbUseBillingTitles Then PageList.RemoveItem("title")
    PageList.CurrentPage = OverrideBlank(Request.Form("PagePosition"), 1)
    PageList.UsePaging = s.Session("ListUsePaging", False)
    ' GetList also recomputes msKeys from the rows now shown, and AddField("Keys") below sends it
    ' back so the next postback parses the right checkbox names.
    Me.GetList()
    GetSummaryInfo()

    With ctlFormButtons
      .AddButton(" Search ")
    End With

    With ctlFormTabs
      .Theme = mlTheme
      .CCSection = Framework.Controls.CCSection.Billing
      .AddCrumb(" Edit Details (Worksheet ID-" & mlBillingID.ToString & ")")
    End With

    ' Hidden fields that carry page state to the next postback. The names must match the
    ' Request.Form reads above.
    AddField("BillingKey", mlBillingKey)
    AddField("BillingID", mlBillingID)
    AddField("ClientID", msClientID)
    AddField("ProjectKey", mlProjectKey)
    AddField("UserKey", mlUserKey)
    AddField("GLCompanyKey", mlGLCompanyKey)
    AddField("Entity", msEntity)
    AddField("PostingKey", "")
    AddField("PostingType", "")
    AddField("_sort", msSort)
    AddField("Keys", msKeys)
    AddField("PagePosition")

  End Sub

  ''' <summary>
  ''' Runs the SQL from BuildSQL with no parameters, packs the row keys for the next postback, and
  ''' binds the grouped list with totals. When the query returns nothing, msKeys keeps its earlier
  ''' value.
  ''' </summary>
  Private Sub GetList()

    Dim sSQL As String = BuildSQL()
    Dim dv As DataView

    moDBO.RemoveParameters(False)
    dv = moDBO.ExecuteDataView(CommandType.Text, sSQL)
    If moDBO.Populated Then
      msKeys = PackKeys(dv)
    End If

    Dim g As New Framework.Controls.Group
    g.GroupByField = msGroupBy
    g.ShowTotals = True
    PageList.Group = g

    PageList.s = s
    PageList.Theme = mlTheme
    PageList.DataSource = dv
    DataBind()

    mlRecordCount = PageList.RecordCount

  End Sub

  ''' <summary>
  ''' Fills mdvSum from the summary procedure for the current entity type and adds derived per-row
  ''' columns. It then filters the view like the list filter and adds the visible rows into the page
  ''' total fields. An unknown entity, or a procedure that returns no rows, leaves every total at 0.
  ''' The local mrowSum hides the field of the same name.
  ''' </summary>
  Private Sub GetSummaryInfo()
    Dim mrowSum As DataRowView

    Select Case msEntity
      Case "Task"
        moDBO.RemoveParameters(False)
        moDBO.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
        moDBO.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
        mdvSum = moDBO.ExecuteDataView("sptBillingGetTaskSummary")
        If moDBO.Populated Then
          ' The added columns are computed in memory below. They are not part of the procedure
          ' result.
          mdvSum.Table.Columns.Add("AmountBilled", Type.GetType("System.Double"))
          mdvSum.Table.Columns.Add("AmountToBeBilled", Type.GetType("System.Double"))
          mdvSum.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
          mdvSum.Table.Columns.Add("AmountOnBW", Type.GetType("System.Double"))
          For Each mrowSum In mdvSum
            ' Billed so far is the sum of the five detail-type billed amounts plus the amounts
            ' billed without detail, each rounded to 2 places and with nulls as 0.
            mrowSum("AmountBilled") = OverrideNull(mrowSum("ActualLaborBilled"), 0, 2) _
                                    + OverrideNull(mrowSum("ExpReceiptAmtBilled"), 0, 2) _
                                    + OverrideNull(mrowSum("MiscCostAmtBilled"), 0, 2) _
                                    + OverrideNull(mrowSum("OpenPOAmtBilled"), 0, 2) _
                                    + OverrideNull(mrowSum("VoucherAmtBilled"), 0, 2) _
                                    + OverrideNull(mrowSum("AmountBilledNoDetail"), 0, 2)

            mrowSum("AmountToBeBilled") = OverrideNull(mrowSum("LaborToBeBilled"), 0, 2) _
                                        + OverrideNull(mrowSum("ExpReceiptToBeBilled"), 0, 2) _
                                        + OverrideNull(mrowSum("MiscCostToBeBilled"), 0, 2) _
                                        + OverrideNull(mrowSum("OpenPOToBeBilled"), 0, 2) _
                                        + OverrideNull(mrowSum("VoucherToBeBilled"), 0, 2)

            ' Variance is estimate plus approved change orders, minus billed, minus to be billed.
            ' For example 1000 labor + 200 CO labor + 300 expenses + 0 CO expense = 1500, minus
            ' 600 billed and 400 to bill gives 500.
            mrowSum("AmountVariance") = (OverrideNull(mrowSum("EstLabor"), 0, 2) _
                                       + OverrideNull(mrowSum("ApprovedCOLabor"), 0, 2) _
                                       + OverrideNull(mrowSum("EstExpenses"), 0, 2) _
                                       + OverrideNull(mrowSum("ApprovedCOExpense"), 0, 2)) _
                                       - OverrideNull(mrowSum("AmountBilled"), 0, 2) _
                                       - OverrideNull(mrowSum("AmountToBeBilled"), 0, 2)

            mrowSum("AmountOnBW") = OverrideNull(mrowSum("LaborOnBW"), 0, 2) _
                                       + OverrideNull(mrowSum("ExpReceiptOnBW"), 0, 2) _
                                       + OverrideNull(mrowSum("MiscCostOnBW"), 0, 2) _
                                       + OverrideNull(mrowSum("OpenPOOnBW"), 0, 2) _
                                       + OverrideNull(mrowSum("VoucherOnBW"), 0, 2)
          Next

          ' The RowFilter is applied after the derived columns are computed, so the columns exist
          ' on every row but only the filtered rows are summed below.
          If mlEntityKey = -1 Then
            ' We want to show the person who has not task assigned
            mdvSum.RowFilter = " TaskKey = -1 "
          End If

          If mlEntityKey = 0 Then
            ' We want to show all -- so do not set RowFilter
          End If

          If mlEntityKey > 0 Then
            ' We want to show only one
            mdvSum.RowFilter = " TaskKey = " & mlEntityKey.ToString
          End If

          ' Actual amounts are summed across the visible rows. With EntityKey 0 that is every
          ' task.
          For Each mrowSum In mdvSum
            mdActHours += OverrideNull(mrowSum("ActHours"), 0, 2)
            mdActLabor += OverrideNull(mrowSum("ActualLabor"), 0, 2)
            mdMiscCostAmt += OverrideNull(mrowSum("MiscCostAmt"), 0, 2)
            mdExpReceiptAmt += OverrideNull(mrowSum("ExpReceiptAmt"), 0, 2)
            mdVoucherAmt += OverrideNull(mrowSum("VoucherAmt"), 0, 2)
            mdOpenPOAmt += OverrideNull(mrowSum("OpenPOAmt"), 0, 2)

            mdEstHours = mdEstHours + OverrideNull(mrowSum("EstHours"), 0, 2) + OverrideNull(mrowSum("ApprovedCOHours"), 0, 2)
            mdEstLabor = mdEstLabor + OverrideNull(mrowSum("EstLabor"), 0, 2) + OverrideNull(mrowSum("ApprovedCOLabor"), 0, 2)
            mdEstExpenses = mdEstExpenses + OverrideNull(mrowSum("EstExpenses"), 0, 2) + OverrideNull(mrowSum("ApprovedCOExpense"), 0, 2)
            ' Percent complete is only meaningful for one task. It is overwritten on each row, so
            ' it keeps the value of the last visible row.
            If mlEntityKey > 0 Then mdPercComp = OverrideNull(mrowSum("PercComp"), 0, 2)

            mdAmountBilled += OverrideNull(mrowSum("AmountBilled"), 0, 2)
            mdAmountToBeBilled += OverrideNull(mrowSum("AmountToBeBilled"), 0, 2)
            mdAmountVariance += OverrideNull(mrowSum("AmountVariance"), 0, 2)
            mdAmountNotSelected += OverrideNull(mrowSum("AmountNotSelected"), 0, 2)
          Next
        End If

      ' Service and Title summaries use budget plus change-order columns for the estimate, and
      ' their variance covers labor only.
      Case "Service"
        moDBO.RemoveParameters(False)
        moDBO.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
        moDBO.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
        mdvSum = moDBO.ExecuteDataView("sptBillingGetServiceSummary")
        If moDBO.Populated Then
          mdvSum.Table.Columns.Add("EstimatedHours", Type.GetType("System.Double"))
          mdvSum.Table.Columns.Add("EstimatedLabor", Type.GetType("System.Double"))
          mdvSum.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
          For Each mrowSum In mdvSum
            mrowSum("EstimatedHours") = OverrideNull(mrowSum("BudgetHrs"), 0, 2) + OverrideNull(mrowSum("COHrs"), 0, 2)
            mrowSum("EstimatedLabor") = OverrideNull(mrowSum("BudgetAmt"), 0, 2) + OverrideNull(mrowSum("COAmt"), 0, 2)
            ' Variance for services: for example budget 800 + CO 100 = 900 estimated labor, minus
            ' 500 billed and 150 to bill gives 250.
            mrowSum("AmountVariance") = OverrideNull(mrowSum("EstimatedLabor"), 0, 2) - OverrideNull(mrowSum("AmountBilled"), 0, 2) - OverrideNull(mrowSum("AmountToBeBilled"), 0, 2)
          Next

          If mlEntityKey = -1 Then
            ' We want to show the person who has not task assigned
            mdvSum.RowFilter = " ServiceKey = -1 "
          End If

          If mlEntityKey = 0 Then
            ' We want to show all -- so do not set RowFilter
          End If

          If mlEntityKey > 0 Then
            ' We want to show only one
            mdvSum.RowFilter = " ServiceKey = " & mlEntityKey.ToString
          End If

          ' This branch fills only the hours, labor and billing sums. The expense totals stay 0.
          For Each mrowSum In mdvSum
            mdActHours += OverrideNull(mrowSum("ActHrs"), 0, 2)
            mdActLabor += OverrideNull(mrowSum("ActAmt"), 0, 2)

            mdEstHours += OverrideNull(mrowSum("EstimatedHours"), 0, 2)
            mdEstLabor += OverrideNull(mrowSum("EstimatedLabor"), 0, 2)

            mdAmountBilled += OverrideNull(mrowSum("AmountBilled"), 0, 2)
            mdAmountToBeBilled += OverrideNull(mrowSum("AmountToBeBilled"), 0, 2)
            mdAmountVariance += OverrideNull(mrowSum("AmountVariance"), 0, 2)
            mdAmountNotSelected += OverrideNull(mrowSum("AmountNotSelected"), 0, 2)
          Next
        End If

      Case "Title"
        moDBO.RemoveParameters(False)
        moDBO.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
        moDBO.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
        mdvSum = moDBO.ExecuteDataView("sptBillingGetTitleSummary")
        If moDBO.Populated Then
          mdvSum.Table.Columns.Add("EstimatedHours", Type.GetType("System.Double"))
          mdvSum.Table.Columns.Add("EstimatedLabor", Type.GetType("System.Double"))
          mdvSum.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
          For Each mrowSum In mdvSum
            mrowSum("EstimatedHours") = OverrideNull(mrowSum("BudgetHrs"), 0, 2) + OverrideNull(mrowSum("COHrs"), 0, 2)
            mrowSum("EstimatedLabor") = OverrideNull(mrowSum("BudgetAmt"), 0, 2) + OverrideNull(mrowSum("COAmt"), 0, 2)
            mrowSum("AmountVariance") = OverrideNull(mrowSum("EstimatedLabor"), 0, 2) - OverrideNull(mrowSum("AmountBilled"), 0, 2) - OverrideNull(mrowSum("AmountToBeBilled"), 0, 2)
          Next

          If mlEntityKey = -1 Then
            ' We want to show the person who has not task assigned
            mdvSum.RowFilter = " TitleKey = -1 "
          End If

          If mlEntityKey = 0 Then
            ' We want to show all -- so do not set RowFilter
          End If

          If mlEntityKey > 0 Then
            ' We want to show only one
            mdvSum.RowFilter = " TitleKey = " & mlEntityKey.ToString
          End If

          For Each mrowSum In mdvSum
            mdActHours += OverrideNull(mrowSum("ActHrs"), 0, 2)
            mdActLabor += OverrideNull(mrowSum("ActAmt"), 0, 2)

            mdEstHours += OverrideNull(mrowSum("EstimatedHours"), 0, 2)
            mdEstLabor += OverrideNull(mrowSum("EstimatedLabor"), 0, 2)

            mdAmountBilled += OverrideNull(mrowSum("AmountBilled"), 0, 2)
            mdAmountToBeBilled += OverrideNull(mrowSum("AmountToBeBilled"), 0, 2)
            mdAmountVariance += OverrideNull(mrowSum("AmountVariance"), 0, 2)
            mdAmountNotSelected += OverrideNull(mrowSum("AmountNotSelected"), 0, 2)
          Next
        End If

      ' Expense summary: the estimate is budget plus change order amounts, and the actual side
      ' fills mdActAmt and mdOpenPOAmt instead of the labor fields.
      Case "Expense"
        moDBO.RemoveParameters(False)
        moDBO.AddParameter("@ProjectKey", SqlDbType.Int, mlProjectKey)
        moDBO.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
        mdvSum = moDBO.ExecuteDataView("sptBillingGetExpenseSummary")
        If moDBO.Populated Then
          mdvSum.Table.Columns.Add("EstimatedExpenses", Type.GetType("System.Double"))
          mdvSum.Table.Columns.Add("AmountVariance", Type.GetType("System.Double"))
          For Each mrowSum In mdvSum
            mrowSum("EstimatedExpenses") = OverrideNull(mrowSum("BudgetAmt"), 0, 2) + OverrideNull(mrowSum("COAmt"), 0, 2)
            mrowSum("AmountVariance") = OverrideNull(mrowSum("EstimatedExpenses"), 0, 2) - OverrideNull(mrowSum("AmountBilled"), 0, 2) - OverrideNull(mrowSum("AmountToBeBilled"), 0, 2)
          Next

          ' DataView filter expressions support ISNULL, so items with a null ItemKey count as
          ' unassigned here.
          If mlEntityKey = -1 Then
            ' We want to show the person who has not task assigned
            mdvSum.RowFilter = " ISNULL(ItemKey, 0) = 0 "
          End If

          If mlEntityKey = 0 Then
            ' We want to show all
            mdvSum.RowFilter = ""
          End If

          If mlEntityKey > 0 Then
            ' We want to show only one
            mdvSum.RowFilter = " ItemKey = " & mlEntityKey.ToString
          End If

          For Each mrowSum In mdvSum
            mdActAmt += OverrideNull(mrowSum("ActAmt"), 0, 2)
            mdOpenPOAmt += OverrideNull(mrowSum("OpenPOAmt"), 0, 2)

            mdEstExpenses += OverrideNull(mrowSum("EstimatedExpenses"), 0, 2)

            mdAmountBilled += OverrideNull(mrowSum("AmountBilled"), 0, 2)
            mdAmountToBeBilled += OverrideNull(mrowSum("AmountToBeBilled"), 0, 2)
            mdAmountVariance += OverrideNull(mrowSum("AmountVariance"), 0, 2)
            mdAmountNotSelected += OverrideNull(mrowSum("AmountNotSelected"), 0, 2)
          Next
        End If
    End Select
  End Sub

  ''' <summary>
  ''' Builds the list query for this worksheet. It filters by status and by entity key, limits
  ''' Service and Title to LABOR rows and Expense to the four expense types, and orders by group
  ''' then sort. Only numeric keys are put directly into the text, and the two ORDER BY parts pass a
  ''' character whitelist first.
  ''' </summary>
  Private Function BuildSQL() As String
    Dim sb As New StringBuilder

    sb.Append("select * from vBillingGetTransactions")
    sb.Append(" where BillingKey = " & mlBillingKey)

    ' miTranStatus values:
    '     0. All
    '     1. Write Off
    '     2. Bill
    '     3. Mark as Billed
    '     4. Put on Hold
    '     5. On Hold as Billable
    '     6. transfer
    ' BillingAction values:
    '     0. Bill
    '     1. Write Off
    '     2. Mark as Billed
    '     3. Put On Hold
    '     4. On Hold as Billable
    '     5. Transfer
    '     6. Remove
    '     7. Mark as Billed Writeoff
    '     8. Mark as Billed Collected
    If miTranStatus > 0 Then
      ' Status is shifted down by one, so status 6 (transfer) filters BillingAction 5 and status 0
      ' adds no condition.
      sb.Append(" AND BillingAction = " & miTranStatus - 1)
    End If

    Select Case msEntity
      ' The Task case adds no Type condition, so labor and expense rows both appear.
      Case "Task"
        If mlEntityKey = -1 Then
          sb.Append(" AND ISNULL(TaskKey, 0) =  0 ")
        End If
        If mlEntityKey = 0 Then
          ' We want to show all 
        End If
        If mlEntityKey > 0 Then
          sb.Append(" AND TaskKey = " & mlEntityKey.ToString)
        End If
      Case "Service"
        If mlEntityKey = -1 Then
          sb.Append(" AND Type = 'LABOR' AND ISNULL(ItemKey, 0) =  0 ")
        End If
        If mlEntityKey = 0 Then
          sb.Append(" AND Type = 'LABOR' ")
        End If
        If mlEntityKey > 0 Then
          sb.Append(" AND Type = 'LABOR' AND ItemKey = " & mlEntityKey.ToString)
        End If
      Case "Title"
        If mlEntityKey = -1 Then
          sb.Append(" AND Type = 'LABOR' AND ISNULL(TitleKey, 0) =  0 ")
        End If
        If mlEntityKey = 0 Then
          sb.Append(" AND Type = 'LABOR' ")
        End If
        If mlEntityKey > 0 Then
          sb.Append(" AND Type = 'LABOR' AND TitleKey = " & mlEntityKey.ToString)
        End If
      Case "Expense"
        If mlEntityKey = -1 Then
          sb.Append(" AND Type IN ('MISCCOST', 'VOUCHER', 'ORDER', 'EXPRPT') AND ISNULL(ItemKey, 0) = 0 ")
        End If
        If mlEntityKey = 0 Then
          sb.Append(" AND Type IN ('MISCCOST', 'VOUCHER', 'ORDER', 'EXPRPT') ")
        End If
        If mlEntityKey > 0 Then
          sb.Append(" AND Type IN ('MISCCOST', 'VOUCHER', 'ORDER', 'EXPRPT') AND ItemKey = " & mlEntityKey.ToString)
        End If
    End Select

    ' A value that fails the whitelist is replaced by its default before it is added to ORDER BY.
    If Not IsSafeSortExpression(msGroupBy) Then msGroupBy = "TypeName"
    If Not IsSafeSortExpression(msSort) Then msSort = "TransactionDate"

    ' If the sort text is part of the group text, only the group column is used. For example group
    ' "TransactionDate" with sort "TransactionDate", or with an empty sort (InStr returns 1 for an
    ' empty search string), gives "Order By TransactionDate".
    If InStr(msGroupBy, msSort) > 0 Then
      sb.Append(" Order By " & msGroupBy)
    Else
      sb.Append(" Order By " & msGroupBy & ", " & msSort)
    End If

    Return sb.ToString

  End Function

  ''' <summary>
  ''' Allows only letters, digits, underscore, space, comma, dot and square brackets. Both Nothing
  ''' and an empty string pass.
  ''' </summary>
  Private Function IsSafeSortExpression(ByVal sValue As String) As Boolean
    If sValue Is Nothing Then Return True
    Return Regex.IsMatch(sValue, "^[A-Za-z0-9_ ,.\[\]]*$")
  End Function

  Protected Function UseCustomTransfers() As Boolean
    Return True
  End Function

  ''' <summary>
  ''' Joins "Type" and "TranKey" for each row with "|", for example "LABOR12|EXPRPT7". The trailing
  ''' pipe is removed, and an empty view gives "". FormatCheck builds checkbox names the same way,
  ''' so each entry is also a form field name.
  ''' </summary>
  Private Function PackKeys(ByVal dv As DataView) As String
    Dim sb As New StringBuilder
    Dim sRet As String
    Dim drv As DataRowView

    For Each drv In dv
      sb.Append(OverrideNull(drv("Type")) & OverrideNull(drv("TranKey")) & "|")
    Next

    sRet = sb.ToString
    If sRet.Length = 0 Then
      Return ""
    Else
      Return Mid(sRet, 1, sRet.Length - 1)
    End If
  End Function

  ''' <summary>
  ''' Loads the worksheet header row and sets the key, ID, client, project, GL company, status,
  ''' default posting date and the per-action totals from it. Nulls become 0, "" or today's date.
  ''' </summary>
  Private Sub GetWorksheet()
    moDBO.RemoveParameters(False)
    moDBO.AddParameter("@BillingKey", SqlDbType.Int, mlBillingKey)
    moBillingRow = moDBO.ExecuteDataRow("sptBillingGet")

    mlBillingID = OverrideNull(moBillingRow("BillingID"), 0)
    msClientID = OverrideNull(moBillingRow("ClientID"), "")
    mlProjectKey = OverrideNull(moBillingRow("ProjectKey"), 0)
    mdTotalToBill = OverrideNull(moBillingRow("LaborTotal"), 0, 2) + OverrideNull(moBillingRow("ExpenseTotal"), 0, 2)
    mdTotalToMarkAsBilled = OverrideNull(moBillingRow("MBTotal"), 0, 2)
    mdTotalToWriteoff = OverrideNull(moBillingRow("WOTotal"), 0, 2)
    mdTotalToTransfer = OverrideNull(moBillingRow("TransferTotal"), 0, 2)
    mdTotalTransferred = OverrideNull(moBillingRow("TransferredTotal"), 0, 2)
    mdTotalToMarkAsOnHold = OverrideNull(moBillingRow("HoldTotal"), 0, 2)
    mdTotalOnHoldAsBillable = OverrideNull(moBillingRow("OffHoldTotal"), 0, 2)
    mdTotalDoNotBill = OverrideNull(moBillingRow("DoNotBillTotal"), 0, 2)
    miWorkSheetStatus = OverrideNull(moBillingRow("Status"), 0)
    mlGLCompanyKey = OverrideNull(moBillingRow("GLCompanyKey"), 0)
    mdtePostingDate = OverrideNull(moBillingRow("DefaultAsOfDate"), Now.ToShortDateString)

  End Sub

  ''' <summary>
  ''' Runs only for the transfer action, before any data changes. It checks that a target task is
  ''' given when needed, is valid for the selected detail types, and that the user may move rows off
  ''' completed tasks. It stops at the first error so ErrorAdd collects one message per step.
  ''' </summary>
  Private Sub ValidateTasksForTransfer()

    ' An empty Keys value splits into one empty element, so the second check is what ends the
    ' method when the list had no rows.
    Dim sKeys() As String = Split(msKeys, "|")
    If sKeys.Length = 0 Then Exit Sub
    If Len(sKeys(0)) = 0 Then Exit Sub

    Dim sKey As String
    Dim sTranID As String
    Dim sDetailType As String
    Dim lRow As Long
    Dim lReturn As Long

    Dim bLabor As Boolean
    Dim bExpense As Boolean

    ' First pass: find out whether any checked row is labor (prefix "L") and whether any is an
    ' expense type, because that decides if a task is required and which detail type to validate.
    For lRow = 0 To sKeys.Length - 1
      sKey = sKeys(lRow)
      If CheckBoxBoolVal(Request.Form(sKey)) Then
        Select Case Left(sKey, 1)
          Case "L" ' Prefix for time details
            bLabor = True
          Case Else ' All other types are related to expense tabs
            bExpense = True
        End Select
      End If
    Next

    ' A task is required when labor is selected or the session requires tasks.
    If bLabor Or s.RequireTasks Then
      If Len(msToTaskID) = 0 Then ErrorAdd("You must select a task to transfer the costs to")
    End If

    If ErrorCount > 0 Then Exit Sub

    If Len(msToTaskID) > 0 Then
      ' Detail type will be 
      '   All -- if both time and expense detail are selected
      '   tMiscCost 
      '   tTime 
      ' _ Verify that task is valid.
      ' _ Set mlTaskKey
      ' _ Check for Errors.
      If bExpense And bLabor Then
        ' "All" is used when both kinds are selected, so the task is checked for time and expense
        ' together.
        sDetailType = "All"
      Else
        If bExpense Then sDetailType = "tMiscCost"
        If bLabor Then sDetailType = "tTime"
      End If
      mlToTaskKey = f.ValidTaskIDPercentComplete(sDetailType, 0, "", mlToProjectKey, msToTaskID, s.UserKey, -1)

      ' Any result of zero or less is an error. -2 and -3 get completed-task messages, every other
      ' value the generic one, and the key is cleared to 0.
      If mlToTaskKey <= 0 Then
        Select Case mlToTaskKey
          Case -1
            ErrorAdd("The Task ID is invalid")
          Case -2
            ErrorAdd("The task is 100% complete and you do not have the right to charge labor or expense to completed tasks.")
          Case -3
            ErrorAdd("The previous task is 100% complete and you do not have the right to modify labor or expense on completed tasks.")
          Case Else
            ErrorAdd("The Task ID is invalid")
        End Select
        mlToTaskKey = 0
      End If

    End If

    If ErrorCount > 0 Then Exit Sub

    ' Only process if user does NOT have the right to modify entries on completed tasks
    If Not s.Right("prjTimeCompletedTask") And bLabor Then

      For lRow = 0 To sKeys.Length - 1
        sKey = sKeys(lRow)
        If CheckBoxBoolVal(Request.Form(sKey)) Then
          Select Case Left(sKey, 1)
            Case "L" ' Prefix for time details
              ' "LABOR" is 5 characters, so the TranKey starts at position 6. For example
              ' "LABOR123" gives "123".
              sTranID = Mid(sKey, 6)
              lReturn = f.ValidTaskIDPercentComplete("tTime", 0, sTranID, mlToProjectKey, msToTaskID, s.UserKey, -1)

              If lReturn = -3 Then
                ErrorAdd("A task is 100% complete and you do not have the right to modify labor on completed tasks.")
              End If

              If ErrorCount > 0 Then Exit Sub
          End Select
        End If
      Next

    End If

    If ErrorCount > 0 Then Exit Sub

    ' Only process if user does NOT have the right to modify entries on completed tasks
    If Not s.Right("prjExpenseCompletedTask") And bExpense Then

      ' Third pass for expense rows. The Mid offsets skip the type prefix: MISCCOST (8) starts at
      ' 9, EXPRPT (6) at 7, VOUCHER (7) at 8 and ORDER (5) at 6.
      For lRow = 0 To sKeys.Length - 1
        sKey = sKeys(lRow)

        If CheckBoxBoolVal(Request.Form(sKey)) Then
          Select Case Left(sKey, 1)
            Case "L" ' Prefix for time details
              sDetailType = "tTime"
              sTranID = Mid(sKey, 6)
            Case "M"
              sDetailType = "tMiscCost"
              sTranID = Mid(sKey, 9)
            Case "E"
              sDetailType = "tExpenseReceipt"
              sTranID = Mid(sKey, 7)
            Case "V"
              sDetailType = "tVoucherDetail"
              sTranID = Mid(sKey, 8)
            Case "O"
              sDetailType = "tPurchaseOrderDetail"
              sTranID = Mid(sKey, 6)
          End Select
          ' Labor rows were handled in the previous pass. Expense rows pass the TranKey as the
          ' second argument instead of the third.
          If Not sDetailType = "tTime" Then
            lReturn = f.ValidTaskIDPercentComplete(sDetailType, sTranID, "", mlToProjectKey, msToTaskID, s.UserKey, -1)

            If lReturn = -3 Then
              ErrorAdd("A task is 100% complete and you do not have the right to modify expense on completed tasks.")
            End If

            If ErrorCount > 0 Then Exit Sub
          End If
        End If

      Next

    End If

  End Sub

  ''' <summary>
  ''' Applies the action in FormCommand to every checked row. It writes one row per checked checkbox
  ''' into the temp table #tProcBillingKeys, then runs the transfer procedure or the general
  ''' worksheet procedure and maps negative return values to messages. Nothing happens when no rows
  ''' were listed or FormCommand is blank.
  ''' </summary>
  Private Sub ProcessWorkSheet()
    Dim sKeys() As String = Split(msKeys, "|")
    If sKeys.Length = 0 Then Exit Sub
    If Len(sKeys(0)) = 0 Then Exit Sub

    Dim sKey As String
    Dim lRow As Long
    Dim sTranID As String
    Dim sDetailType As String
    Dim sAction As String = OverrideBlank(Request.Form("FormCommand"))
    If sAction.Length = 0 Then Exit Sub

    Dim sError As String

    ' Action 5 is transfer, which gets task validation first. Any error stops processing before
    ' the database is touched.
    If CDbl(sAction) = 5 Then
      ValidateTasksForTransfer()
      If ErrorCount > 0 Then Exit Sub
    End If

    Try
      ' The connection stays open across the next calls so the temp table lives until the
      ' procedure and FormatTransferErrors read it.
      moDBO.AutoCloseConnection = False
      moDBO.RemoveParameters(False)

      moDBO.ExecNonQuery(CommandType.Text, "create table #tProcBillingKeys (Entity varchar(50), EntityKey varchar(50), Action int, BillingDetailKey int null, ErrorNumber int null, ActualRate money null) ", True)
      moDBO.ExecNonQuery(CommandType.Text, "truncate table #tProcBillingKeys", True)

      For lRow = 0 To sKeys.Length - 1
        sKey = sKeys(lRow)

        ' Only checkboxes posted as checked are sent. The prefix letter gives the detail table and
        ' the TranKey follows the type name, as in ValidateTasksForTransfer.
        If CheckBoxBoolVal(Request.Form(sKey)) Then
          Select Case Left(sKey, 1)
            Case "L" ' Prefix for time details
              sDetailType = "tTime"
              sTranID = Mid(sKey, 6)
            Case "M"
              sDetailType = "tMiscCost"
              sTranID = Mid(sKey, 9)
            Case "E"
              sDetailType = "tExpenseReceipt"
              sTranID = Mid(sKey, 7)
            Case "V"
              sDetailType = "tVoucherDetail"
              sTranID = Mid(sKey, 8)
            Case "O"
              sDetailType = "tPurchaseOrderDetail"
              sTranID = Mid(sKey, 6)
          End Select
          ' ErrorNumber starts at 1 so that FormatTransferErrors, which reads only negative
          ' values, reports just the rows the procedure flagged.
          moDBO.ExecNonQuery(CommandType.Text, "insert #tProcBillingKeys values ('" & sDetailType & "','" & Replace(sTranID, "'", "''") & "'," & CDbl(sAction) & ", 0, 1, 0)", True)
        End If
      Next

      ' The transfer procedure runs only when the user also holds billingedittran. Otherwise
      ' action 5 goes through the general procedure with the same temp table.
      If CDbl(sAction) = 5 And s.Right("billingedittran") Then
        moDBO.AddParameter("@BillingKey", DBValue(Me.mlBillingKey), 0, 0)
        d.AddParameter("@UserKey", s.Session("LoggedUserKey", 0), 0, 0)
        moDBO.AddParameter("@ToProjectKey", DBValue(mlToProjectKey), 0, 0)
        moDBO.AddParameter("@ToTaskKey", DBValue(mlToTaskKey, 0), 0, 0)
        moDBO.AddParameter("@TransferDate", SqlDbType.SmallDateTime, 16, DBValue(mdtePostingDate), 0, 0)
        moDBO.AddParameter("@EditComments", Left(msEditComments, 2000), 0, 0)

        moDBO.ExecNonQuery("spBillingProcessWorksheetTransfer")
        If moDBO.ReturnValue < 0 Then
          Select Case moDBO.ReturnValue
            Case -1
              ErrorAdd("This project no longer accept any time entries.")
            Case -2
              ErrorAdd("This project no longer accept any expenses.")
            Case -4
              ErrorAdd("There are time entries selected that have been transferred and cannot be processed.")
            ' For return codes not listed here, the per-row error numbers left in the temp table
            ' are turned into a list of messages.
            Case Else
              sError = FormatTransferErrors()
              If Len(sError) > 0 Then
                sError = "Some transactions could not be transferred.<br>" & sError
              Else
                sError = "Some transactions could not be transferred."
              End If
              ErrorAdd(sError)
          End Select
        End If
      Else
        moDBO.AddParameter("@BillingKey", DBValue(Me.mlBillingKey), 0, 0)
        d.AddParameter("@UserKey", s.Session("LoggedUserKey", 0), 0, 0)
        moDBO.AddParameter("@WriteOffReasonKey", DBValue(Me.mlWriteOffReasonKey), 0, 0)
        ' Bill percentage is sent as a decimal(15,8) fraction, so 100 becomes 1.0.
        moDBO.AddParameter("@BillPercentage", SqlDbType.Decimal, ParameterDirection.Input, 16, (Me.mdBillPercent / 100), 15, 8)
        moDBO.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, DBValue(mdtePostingDate), 0, 0)
        moDBO.AddParameter("@ToProjectKey", DBValue(mlToProjectKey), 0, 0)
        moDBO.AddParameter("@ToTaskKey", DBValue(mlToTaskKey, 0), 0, 0)
        moDBO.AddParameter("@EditComments", Left(msEditComments, 2000), 0, 0)

        moDBO.ExecNonQuery("spBillingProcessWorksheet")
        If moDBO.ReturnValue < 0 Then
          ' Return codes -1 to -7 each map to a specific message. Any other negative code is shown
          ' with its number.
          Select Case moDBO.ReturnValue
            Case -1
              ErrorAdd("This project no longer accept any time entries.")
            Case -2
              ErrorAdd("This project no longer accept any expenses.")
            Case -3
              ErrorAdd("A project to transfer to is non billable and some transactions are in WIP.")
            Case -4
              ErrorAdd("Some transactions are marked as billed and posted out of WIP.")
            Case -5
              ErrorAdd("Some transactions are written off.")
            Case -6
              ErrorAdd("The new project has a different currency.")
            Case -7
              ErrorAdd("There are time entries selected that have been transferred and cannot be processed.")
            Case Else
              ErrorAdd("This action could not be performed " & moDBO.ReturnValue)
          End Select
        End If
      End If

    Catch ex As Exception
      ErrorAdd("The request could not be completed")
    End Try
  End Sub

  ''' <summary>
  ''' Reads the temp table rows the transfer procedure marked with a negative ErrorNumber and builds
  ''' one HTML line per row. Voucher rows use their own code table (prebilled order, unpost and
  ''' repost failures, WIP adjustment) and other rows the labor and expense codes. Any failure
  ''' returns whatever text was built before it.
  ''' </summary>
  Private Function FormatTransferErrors() As String

    Dim sReturn As String = ""
    Try
      Dim drv As DataRowView
      Dim dv As DataView
      Dim sSQL As String
      Dim lError As Integer
      Dim sEntity As String

      sSQL = "SELECT * FROM #tProcBillingKeys WHERE ErrorNumber < 0 "
      moDBO.RemoveParameters(False)
      dv = moDBO.ExecuteDataView(CommandType.Text, sSQL)
      If moDBO.Populated Then
        For Each drv In dv
          lError = OverrideNull(drv("ErrorNumber"), 0)
          sEntity = OverrideNull(drv("Entity"), "")

          ' -7, -8 and -13 appear in both tables, so voucher codes give the same text whichever
          ' branch reads them.
          If Not sEntity = "tVoucherDetail" Then
            Select Case lError
              Case -1
                sReturn &= "A labor transaction has already been written off<br>"
              Case -2
                sReturn &= "A labor transaction has already been billed<br>"
              Case -10
                sReturn &= "A labor transaction has already been marked as billed<br>"
              Case -3
                sReturn &= "An expense receipt has already been written off<br>"
              Case -4
                sReturn &= "An expense receipt has already been billed<br>"
              Case -11
                sReturn &= "An expense receipt has already been marked as billed<br>"
              Case -5
                sReturn &= "A miscellaneous cost has already been written off<br>"
              Case -6
                sReturn &= "A miscellaneous cost has already been billed<br>"
              Case -12
                sReturn &= "A miscellaneous cost has already been marked as billed<br>"
              Case -7
                sReturn &= "A voucher detail has already been written off<br>"
              Case -8
                sReturn &= "A voucher detail has already been billed<br>"
              Case -13
                sReturn &= "A voucher detail has already been marked as billed<br>"
              Case -200
                sReturn &= "The new project has a different currency<br>"
              Case -101
                sReturn &= "The new project does not accept expenses<br>"
              Case -100
                sReturn &= "The new project does not accept labor<br>"
              Case Else
                sReturn &= "An unexpected error occurred. Error " & lError & "<br>"
            End Select
          End If

          If sEntity = "tVoucherDetail" Then
            Select Case lError
              Case -7
                sReturn &= "A voucher detail has already been written off<br>"
              Case -8
                sReturn &= "A voucher detail has already been billed<br>"
              Case -9
                sReturn &= "A voucher detail is linked to a prebilled order<br>"
              Case -13
                sReturn &= "A voucher detail has already been marked as billed<br>"
              Case -14
                sReturn &= "A voucher detail has a prebilled PO<br>"
              Case -1100
                sReturn &= "The voucher could not be unposted<br>"
              Case -1200
                sReturn &= "The voucher could not be reposted<br>"
              Case -1201
                sReturn &= "The voucher could not be reposted, because the accounts are invalid<br>"
              Case -1202
                sReturn &= "The voucher could not be reposted, because the GL is not balanced<br>"
              Case -1203
                sReturn &= "The voucher could not be reposted, because a GL company is missing<br>"
              Case -1204
                sReturn &= "The voucher could not be reposted, because an office is missing<br>"
              Case -1205
                sReturn &= "The voucher could not be reposted, because a department is missing<br>"
              Case -1206
                sReturn &= "The voucher could not be reposted, because a class is missing<br>"
              Case -1300
                sReturn &= "There was an error performing a WIP adjustment<br>"
              Case -200
                sReturn &= "The new project has a different currency<br>"
              Case -101
                sReturn &= "The new project does not accept expenses<br>"
              Case Else
                sReturn &= "An unexpected error occurred. Error " & lError & "<br>"
            End Select
          End If

        Next
      End If
    Catch ex As Exception

    End Try
    Return sReturn
  End Function

#Region " Data Grid Formatting "
  ''' <summary>
  ''' Shows the edit icon only when the worksheet status is below 4, the row is not an ORDER and its
  ''' BillingAction is 1. Status 4 or above renders a non-breaking space instead.
  ''' </summary>
  Protected Function FormatEdit(ByVal row As DataRowView) As String
    Dim sButtons As String = ""
    If miWorkSheetStatus < 4 Then
      If row("Type") <> "ORDER" Then
        If OverrideNull(row("BillingAction"), -1) = 1 Then
          sButtons &= "<a href=""javascript:EditBilling('" & row("Type") & "', '" & row("TranKey") & "')""><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=0 align=absmiddle></a>"
        End If
      End If
    Else
      sButtons = "&nbsp;"
    End If
    Return sButtons
  End Function

  ''' <summary>
  ''' Renders the row checkbox named Type+TranKey, which is the name ProcessWorkSheet reads back.
  ''' Its value is "BillableCost|Quantity" for the onclick recalculation, for example "150.25|3". No
  ''' checkbox appears when the worksheet status is 4 or above or when BillingAction is 8.
  ''' </summary>
  Protected Function FormatCheck(ByVal row As DataRowView) As String
    Dim sButtons As String = ""
    Dim dBillableCost As Double = OverrideNull(row("BillableCost"), 0, 2)
    Dim dQuantity As Double = OverrideNull(row("Quantity"), 0, 2)
    Dim sCheckBoxValue As String = CStr(dBillableCost) & "|" & CStr(dQuantity)
    If miWorkSheetStatus < 4 And Not OverrideNull(row("BillingAction")) = 8 Then
      If row("Type") = "ORDER" Then
        sButtons &= "<input type=checkbox value=""" & sCheckBoxValue & """ name=""" & row("Type") & row("TranKey") & """ onclick='RecalSelectedTotal();' />"
      Else
        sButtons &= "<input type=checkbox value=""" & sCheckBoxValue & """ name=""" & row("Type") & row("TranKey") & """ onclick='RecalSelectedTotal();' />"
      End If
    End If
    Return sButtons
  End Function

  ''' <summary>
  ''' Insertion and broadcast orders take their date from TransactionDate2 and other rows from
  ''' TransactionDate, formatted for the session culture.
  ''' </summary>
  Protected Function FormatTransactionDate(ByVal row As DataRowView) As String

    Dim sType As String, sDate As String

    sType = UCase(OverrideNull(row("TypeName"), ""))

    Select Case sType
      Case "INSERTION ORDER"
        sDate = OverrideNull(row("TransactionDate2"), "")
        sDate = FormatDate(sDate, s.Culture, FormatCodes.None)
      Case "BROADCAST ORDER"
        sDate = OverrideNull(row("TransactionDate2"), "")
        ' A broadcast order date of the form "first+second" is split and each part formatted, then
        ' joined with a space. An empty second part leaves only the first date.
        If InStr(sDate, "+") Then
          Dim sDates() As String = Split(sDate, "+")
          sDate = sDates(0)
          Dim sMultiple As String = sDates(1)
          sDate = FormatDate(sDate, s.Culture, FormatCodes.None)
          sMultiple = FormatDate(sMultiple, s.Culture, FormatCodes.None)
          If sMultiple.Length > 0 Then sDate = sDate & " " & sMultiple
        Else
          sDate = FormatDate(sDate, s.Culture, FormatCodes.None)
        End If
      Case Else
        sDate = OverrideNull(row("TransactionDate"), "")
        sDate = FormatDate(sDate, s.Culture, FormatCodes.None)
    End Select

    Return sDate

  End Function

  ''' <summary>
  ''' Shows the as-of date only for Bill (0), Mark as Billed (2) and Transfer (5) actions. Any other
  ''' action gives an empty string.
  ''' </summary>
  Protected Function FormatAsOfDate(ByVal row As DataRowView) As String

    Dim sDate As String
    Select Case CInt(UCase(OverrideNull(row("BillingAction"), "")))
      Case 0 'Bill
        sDate = OverrideNull(row("AsOfDate"), "")
        sDate = FormatDate(sDate, s.Culture, FormatCodes.None)
      Case 2 ' Mark as Billed
        sDate = OverrideNull(row("AsOfDate"), "")
        sDate = FormatDate(sDate, s.Culture, FormatCodes.None)
      Case 5 ' Transfer
        sDate = OverrideNull(row("AsOfDate"), "")
        sDate = FormatDate(sDate, s.Culture, FormatCodes.None)
      Case Else
        sDate = ""
    End Select
    Return sDate

  End Function

  ''' <summary>
  ''' Returns the editor's initials, one letter each from first, middle and last name, or a
  ''' non-breaking space when no editor key is set.
  ''' </summary>
  Protected Function EditedBy(ByVal row As DataRowView) As String
    If IsDBNull(row("EditorKey")) Then
      Return "&nbsp;"
    Else
      Return Left(OverrideNull(row("FirstName")), 1) & Left(OverrideNull(row("MiddleName")), 1) & Left(OverrideNull(row("LastName")), 1)
    End If
  End Function

  ''' <summary>
  ''' Returns YES when the row has a nonzero WIP posting key, and a non-breaking space otherwise.
  ''' </summary>
  Protected Function PostedToWIP(ByVal row As DataRowView) As String
    If OverrideNull(row("WIPPostingInKey"), 0) = 0 Then
      Return "&nbsp;"
    End If
    Return "YES"
  End Function

  ''' <summary>
  ''' Builds the comment cell in a fixed order: original and billing comments, then worksheet edit
  ''' comments, then the transfer comment and the transfer project. Parts are separated by
  ''' &lt;br&gt; only when earlier text exists. Only the edit comments are HTML-encoded here.
  ''' </summary>
  Protected Function FormatComments(ByVal row As DataRowView) As String
    Dim sComment As String = ""
    If OverrideNull(row("Comments")).Length > 0 Then 'The comment fall in to case 1(original comments), case 2(billing comments) or 3(worksheet comments)
      If OverrideNull(row("BillingComments")).Length > 0 Then 'Case 1
        sComment = "<b>Original Comments:</b> " & OverrideNull(row("Comments"))
        sComment &= "<br><b>Billing Comments:</b> " & OverrideNull(row("BillingComments"))
      Else
        sComment = OverrideNull(row("Comments"))
      End If
    Else
      If OverrideNull(row("BillingComments")).Length > 0 Then ' case 2
        sComment = OverrideNull(row("BillingComments"))
      End If
    End If
    If OverrideNull(row("EditComments")).Length > 0 Then 'Case 1 or case 2
      If sComment.Length > 0 Then
        sComment &= "<br><b>Worksheet Comments:</b> " & Server.HtmlEncode(OverrideNull(row("EditComments")))
      Else
        sComment = Server.HtmlEncode(OverrideNull(row("EditComments")))
      End If
    End If
    If OverrideNull(row("TransferComment")).Length > 0 Then
      If sComment.Length > 0 Then
        sComment = sComment & "<br>" & OverrideNull(row("TransferComment"))
      Else
        sComment = OverrideNull(row("TransferComment"))
      End If
    End If

    Dim sHTML As String = ""
        ' BillingAction 5 is a pending transfer and gets "Transfer to". Any other action gets
        ' "Transferred to".
        If OverrideNull(row("BillingAction")) = 5 Then  'transfer
            sHTML = "Transfer to Project "
        Else
            sHTML = "Transferred to Project "
        End If
    If OverrideNull(row("TransferProjectNumber")).Length > 0 Then
      If sComment.Length > 0 Then
        sComment = sComment & "<br>" & sHTML & OverrideNull(row("TransferProjectNumber"))
      Else
        sComment = sHTML & OverrideNull(row("TransferProjectNumber"))
      End If
    End If

    Return sComment
  End Function
#End Region

#Region "DropDown Lists"
  ''' <summary>
  ''' The entity dropdowns start with an "All" option whose value is 0, which matches EntityKey 0
  ''' meaning no filter. The current key is selected, and the key is also passed to the procedure
  ''' only when it is positive.
  ''' </summary>
  Protected Function TaskDD() As String
    moDBO.RemoveParameters(False)
    moDBO.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    If mlEntityKey > 0 Then moDBO.AddParameter("@TaskKey", mlEntityKey, 0, 0)
    Return DDSetSelected(DDBuildDropDown(moDBO.ExecuteDataView("sptBillingGetTaskList"), "EntityID", "EntityKey", "All", "0"), mlEntityKey)
  End Function

  Protected Function ServiceDD() As String
    moDBO.RemoveParameters(False)
    moDBO.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    If mlEntityKey > 0 Then moDBO.AddParameter("@ServiceKey", mlEntityKey, 0, 0)
    Return DDSetSelected(DDBuildDropDown(moDBO.ExecuteDataView("sptBillingGetServiceList"), "EntityID", "EntityKey", "All", "0"), mlEntityKey)
  End Function

  Protected Function TitleDD() As String
    moDBO.RemoveParameters(False)
    moDBO.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    If mlEntityKey > 0 Then moDBO.AddParameter("@TitleKey", mlEntityKey, 0, 0)
    Return DDSetSelected(DDBuildDropDown(moDBO.ExecuteDataView("sptBillingGetTitleList"), "EntityID", "EntityKey", "All", "0"), mlEntityKey)
  End Function

  Protected Function ExpenseDD() As String
    moDBO.RemoveParameters(False)
    moDBO.AddParameter("@BillingKey", mlBillingKey, 0, 0)
    If mlEntityKey > 0 Then moDBO.AddParameter("@ItemKey", mlEntityKey, 0, 0)
    Dim dv As DataView = moDBO.ExecuteDataView("sptBillingGetExpenseList")
    Return DDSetSelected(DDBuildDropDown(dv, "EntityID", "EntityKey", "All", "0"), mlEntityKey)
  End Function

  ''' <summary>
  ''' Option values are the status codes BuildSQL shifts down by one, so "To Transfer" (6) lists
  ''' BillingAction 5 rows.
  ''' </summary>
  Protected Function TranStatusDD() As String
    Dim sHTML As String
    sHTML = "<option value='0'>All</option>" & _
            "<option value='2'>To Bill</option>" & _
            "<option value='3'>To Mark As Billed</option>" & _
            "<option value='1'>To Write Off</option>" & _
            "<option value='6'>To Transfer</option>" & _
            "<option value='4'>To Put On Hold</option>" & _
            "<option value='5'>To Change On Hold to Billable</option>" & _
            "<option value='8'>To not Bill</option>" & _
            "<option value='9'>Transferred</option>"
    Return DDSetSelected(sHTML, miTranStatus)
  End Function

  ''' <summary>
  ''' Lists active write-off reasons with no blank option and selects the posted reason key.
  ''' </summary>
  Protected Function WriteOffReasonDD() As String
    moDBO.RemoveParameters(False)
    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
    moDBO.AddParameter("@WriteOffReasonKey", mlWriteOffReasonKey, 0, 0)
    Return DDSetSelected(DDBuildDropDown(moDBO.ExecuteDataView("sptWriteOffReasonGetActiveList"), "ReasonName", "WriteOffReasonKey", "", ""), mlWriteOffReasonKey)
  End Function

  ''' <summary>
  ''' Option values become msGroupBy, which BuildSQL checks against its whitelist before using it in
  ''' ORDER BY. The title option is added only when billing titles are enabled.
  ''' </summary>
  Public Function GroupByDD() As String
    Dim sHTML As String
    sHTML = "<option value='Description'>Group By Person</option>" & _
            "<option value='TransactionDate'>Group By Date</option>" & _
            "<option value='ItemName'>Group By Service</option>" & _
            "<option value='TaskID'>Group By Task</option>" & _
            "<option value='TypeName'>Group By Transaction Type</option>"
    If mbUseBillingTitles Then sHTML &= "<option value='TitleName'>Group By Title</option>"
    Return DDSetSelected(sHTML, msGroupBy)
  End Function

#End Region

End Class
End Namespace
