' Formats the invoice's subtotal group footers, rolls up time and expense detail rows, and binds
' the tax and expense subreports for each invoice detail line. It also writes performance log
' entries, marks posted invoices as printed, and builds the sort fields and subreport groups used
' to order detail by date. expensesBreakout_Detail loads expense rows per invoice line through the
' db field, passes them through expensesRollup and suppressMarkup, then binds them to the
' subreport. The footer handler relies on report-level state set elsewhere in the class
' (htSubtotalGroupMap and originalBounds). groupSortFieldTranslation can return the month sort
' column, which exists only after addOrderMonthSortField has run on the same data.
Imports GALTEVIO.Reports.Framework.Reporting
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Extensibility
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Drawing
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Rendering
Imports GrapeCity.ActiveReports.Document.Drawing
Imports System.IO
Imports GALTEVIO.Reports.Framework.ReportDesigner

Namespace Reports.DesignerReports
Partial Public Class Invoice

  Inherits DesignerReportBase
  ''' <summary>
  ''' Shared data-access object for setPrinted and expensesBreakout_Detail; each use clears its
  ''' parameters first, so values from an earlier call do not leak into the next command.
  ''' </summary>
  Private db As GALTEVIO.Framework.DAL = d


#Region " Member Variables "

  'Regions

  'Subreports

  'perf logging

#End Region

#Region "group footer format handler"

  ''' <summary>
  ''' One handler serves all five subtotal footers. A first pass reads the footer's bound labels and
  ''' amounts into locals. A second pass applies per-level layout settings to each textbox and fills
  ''' in the percentage fields. The footer ends up visible only if at least one "subtotal" textbox
  ''' qualifies.
  ''' </summary>
  Private Sub subtotalFooter_Format(sender As Object, e As System.EventArgs) _
  Handles subtotalFooter1.Format, subtotalFooter2.Format,
  subtotalFooter3.Format, subtotalFooter4.Format, subtotalFooter5.Format

    'some variables for calculating the suppression of rows based on various combos of 0s or not in the layout properties.  Complex.

    Dim groupFooter As GroupFooter = CType(sender, GroupFooter)
    Dim suppressLine As Boolean = False 'assume not suppress
    Dim subtotalLabel As Label
    Dim subtotalValue As TextBox
    Dim lp As LayoutItem
    Dim subtotalLineLevel As Integer
    Dim subtotalLineGroup As Integer
    Dim addIndent As Integer
    Dim subtotalSubjectIndentWidth As Single
    Dim subtotalAmountIndentWidth As Single
    Dim fontName As String
    Dim boldOpt As Boolean
    Dim italicOpt As Boolean
    Dim suppressSubtotal As Boolean
    Dim defaultLabel As String
    Dim hideLabel As Boolean
    ' Sized 5, so indices run 0 to 5; the loop below fills 1 to 5, and the group level read from
    ' the data picks the entry.
    Dim subtotalType(5) As String
    Dim subtotalTypeFlag(5) As Integer
    Dim EST_LINE_TYPE As String = ""
    Dim dblETCPercentage As Double = 0
    Dim dblAmountFromSourceDB As Double = 0
    Dim dblAmountETCFromSourceDB As Double = 0
    Dim dblPrevPercentage As Double = 0
    Dim dblAmountPrevFromSourceDB As Double = 0
    Dim dblTotalPercentage As Double = 0

    ' Hiding first means the early exit for estimate lines leaves the footer hidden without any
    ' further work.
    groupFooter.Visible = False   'suppressed until revealed

    For Each ctrl As ARControl In groupFooter.Controls
      If TypeOf (ctrl) Is Label Then
        subtotalLabel = ctrl
        Select Case subtotalLabel.DataField
          Case "SubtotalLineLevel"
            subtotalLineLevel = subtotalLabel.Value
          Case "SubtotalGroupLevel"
            subtotalLineGroup = subtotalLabel.Value
            ' Indent grows as the group sits higher in the map, e.g. a map of 3 groups where this
            ' group maps to 1 gives 3 - 1 + 1 = 3 indent units, and one mapping to 3 gives 1; a
            ' group missing from the map leaves addIndent at 0.
            If htSubtotalGroupMap.ContainsKey(subtotalLineGroup) Then addIndent = htSubtotalGroupMap.Count - htSubtotalGroupMap(subtotalLineGroup) + 1
          Case "SubtotalSubjectIndentWidth"
            subtotalSubjectIndentWidth = subtotalLabel.Value
          Case "SubtotalAmountIndentWidth"
            subtotalAmountIndentWidth = subtotalLabel.Value
          Case Else
            ' Matches numbered fields such as SubtotalSubject3 and SubtotalLineType3, storing each
            ' at the index of its number.
            For n = 1 To 5
              If ctrl.DataField = "SubtotalSubject" & n.ToString Then subtotalType(n) = subtotalLabel.Value
              If ctrl.DataField = "SubtotalLineType" & n.ToString Then subtotalTypeFlag(n) = subtotalLabel.Value
            Next
        End Select
      ElseIf TypeOf (ctrl) Is TextBox Then
        subtotalValue = ctrl
        Select Case ctrl.DataField
          Case "TotalAmount"
            dblAmountFromSourceDB = subtotalValue.Value
          Case "TaskBudget"
            dblAmountETCFromSourceDB = subtotalValue.Value
          Case "PrevAmountBilled"
            dblAmountPrevFromSourceDB = subtotalValue.Value
        End Select
      End If
    Next

    ' Checked before any percentages or layout are applied, so estimate-type groups stay
    ' untouched.
    If subtotalTypeFlag(subtotalLineGroup) = 2 Then Exit Sub 'do not proceed for estimate line types.  Leave suppressed.

    ' Percentages are of the task budget, e.g. TotalAmount 2500, TaskBudget 10000 and
    ' PrevAmountBilled 5000 give 25, 50 and a total of 75; these are Double divisions, so a zero
    ' budget yields Infinity or NaN rather than an exception.
    dblETCPercentage = dblAmountFromSourceDB / dblAmountETCFromSourceDB * 100
    dblPrevPercentage = dblAmountPrevFromSourceDB / dblAmountETCFromSourceDB * 100
    dblTotalPercentage = dblETCPercentage + dblPrevPercentage

    For Each ctrl As ARControl In groupFooter.Controls
      If TypeOf (ctrl) Is TextBox Then
        subtotalValue = ctrl

        ' Layout properties are keyed by the textbox name up to "_subtotal", e.g.
        ' "Amount_subtotal" looks up "Amount"; every textbox in these footers must contain
        ' "_subtotal" in its name, or Substring throws.
        lp = getControlLayoutProperties(subtotalValue.Name.Substring(0, subtotalValue.Name.IndexOf("_subtotal")))

        ' Settings are read per group level, e.g. group 2 reads Level2SuppressSubtotal, Level2Font
        ' and so on; blank settings fall back to the textbox's current font values or the given
        ' defaults.
        suppressSubtotal = OverrideBlank(lp.configData("Level" & subtotalLineGroup.ToString() & "SuppressSubtotal"), False, "")
        fontName = OverrideBlank(lp.configData("Level" & subtotalLineGroup.ToString() & "Font"), subtotalValue.Font.Name)
        boldOpt = OverrideBlank(lp.configData("Level" & subtotalLineGroup.ToString() & "Bold"), subtotalValue.Font.Bold, "")
        italicOpt = OverrideBlank(lp.configData("Level" & subtotalLineGroup.ToString() & "Italic"), subtotalValue.Font.Italic, "")
        defaultLabel = OverrideBlank(lp.configData("Level" & subtotalLineGroup.ToString() & "SubtotalSubjectDisplay"), "Same as subject")
        hideLabel = (defaultLabel = "Hidden")

        ' Rebuilds the font from the level settings but keeps the control's size and underline.
        subtotalValue.Font = getFont(fontName, subtotalValue.Font.Size, boldOpt, italicOpt, subtotalValue.Font.Underline)
        Select Case ctrl.Tag

          Case "subtotal"
            ' A subtotal shows only when it has a value, its group level does not exceed the level
            ' it belongs under, and the level is not set to suppress; e.g. group 2 under line
            ' level 3 shows, group 4 under level 3 does not.
            If subtotalValue.Value IsNot DBNull.Value And subtotalLineGroup <= subtotalLineLevel And suppressSubtotal = False Then
              suppressLine = True  'un-suppress this group footer
              'Default the positioning to directly above the detail line that preceded it, or be pushed to the left depending on the group level.  
              'If LineType = Estimate, then just leave suppressed.  subtotalLineLevel  is the level that this subtotal should appear under (supports floating).
              ctrl.Left = originalBounds(ctrl).Left + addIndent * subtotalAmountIndentWidth
            End If
          Case "subtotalSubject"
            With subtotalValue
              ' Left moves right and width shrinks by the same amount, so the right edge stays
              ' fixed; e.g. group 3 with width 0.2 shifts 0.4 and narrows 0.4, and group 1 is not
              ' moved.
              .Left = originalBounds(subtotalValue).Left + (subtotalLineGroup - 1) * subtotalSubjectIndentWidth
              .Width = originalBounds(subtotalValue).Width - (subtotalLineGroup - 1) * subtotalSubjectIndentWidth
              ' The default "Same as subject" matches no case, so the bound subject text is kept
              ' as is.
              Select Case defaultLabel
                Case "Subject plus ""Subtotal"""
                  .Value &= " Subtotal"
                Case """Subtotal"" only"
                  .Value = "Subtotal"
              End Select
              .Visible = Not hideLabel
            End With
        End Select
        ' Percentage fields are overwritten by DataField regardless of Tag, so they always show
        ' the values computed above.
        Select Case ctrl.DataField
          Case "EstimatePct"
            subtotalValue.Value = dblETCPercentage
          Case "PreviousBilledPct"
            subtotalValue.Value = dblPrevPercentage
          Case "TotalBilledPct"
            subtotalValue.Value = dblTotalPercentage
        End Select
      End If
    Next

    If suppressLine Then groupFooter.Visible = True

  End Sub

#End Region

#Region "Performance logging"

  ''' <summary>
  ''' Writes nothing unless performanceLoggingOn is set. The details go into one pipe-delimited
  ''' string: instanceKey, iteration, methodKey, methodStep, methodEntityKey and a millisecond
  ''' timestamp, e.g. a step-1 call for method key 3 yields "instance|iteration|3|1|lineKey|time".
  ''' </summary>
  Private Sub perfLog(ByVal comments As String, ByVal invoiceKey As Long, ByVal methodName As String, ByVal methodKey As Integer, ByVal methodStep As Integer, Optional ByVal methodEntityKey As Long = 0, Optional ByVal projectKey As Long = 0)
    'Performance logging
    If performanceLoggingOn = True Then

      'INFO
      'Processing Status (1= start, 2=Middle, 3=Complete)
      'Application(Administrator, Billing, TimeExpense, Reports)
      'Application Area (e.g OpenProject, CloseProject, Billing, GenerateReports, DeleteInvoice)
      'Frameworkl Resource (e.g class name)
      'Method Name (e.g function name)
      'UserAgent (browswer and version, device, OS, OS version)
      'UserIP
      'DataTimeStamp
      'MethodKey (calling this function, mthod='calledfYyy|calledMthod|callingMthod
      'MethodStep i.e. 1=start   2=before    3=After   4=complete
      'CalledEntity i.e called class name
      'CalledEntityKey   e.g. if applicationArea=tBilling then pass the InvocieKey 
      'Processing time =0   Processing time means how long a process took;  i.e. query, function, javascript, window rendering
      'ServerName
      'ProcessType i.e.  javascript, query(DB type), Function,Webservice, File IO, VBReport, TempReportTable Populate(dynamic) webpage/user control rendering

      'StepComment
      'StepComment2
      perfLogger.LogEvent(userKey, "Invoice", invoiceKey, methodName, projectKey, comments, instanceKey.ToString & "|" & iteration.ToString & "|" & methodKey.ToString & "|" & methodStep.ToString & "|" & methodEntityKey.ToString & "|" & Now.ToString("yyyy-MM-dd HH:mm:ss.fff"), "", 0)
    End If

  End Sub

#End Region

#Region "prints the invoice"

  ''' <summary>
  ''' Sets Printed only when the invoice is in status 4; invoices in any other status are left
  ''' unchanged by this update.
  ''' </summary>
  Private Sub setPrinted(ByVal invoiceKey As Long)
    Dim strQuery As String = ""

    strQuery = "Update tInvoice Set Printed = 1 Where InvoiceStatus = 4 and InvoiceKey = " & invoiceKey

    ' The statement carries no parameters, so leftovers from earlier commands are cleared before
    ' running it.
    db.RemoveParameters(False)
    db.ExecNonQuery(CommandType.Text, strQuery, True)
  End Sub

#End Region

#Region "Rollups and Grouping and Categorization"

  ''' <summary>
  ''' Summary 2 merges rows sharing an ExpenseDescription into the first row of each run, summing
  ''' AmountBilled and Quantity; Summary 1 and any other value leave the rows as they are. The
  ''' Rollup column is added on every call, so a table must pass through here only once. ByRef lets
  ''' the caller receive the filtered copy.
  ''' </summary>
  Private Sub expensesRollup(ByRef expenseTable As DataTable, ByVal Summary As Integer)
    'Roll up the expense details in the invoice into the categories of details.

    Dim dvExpenses As DataView

    expenseTable.Columns.Add("Rollup", System.Type.GetType("System.Boolean"))
    dvExpenses = expenseTable.DefaultView

    Dim prevExpDesc As String = ""
    Dim skipNextRow As Boolean
    Dim rolledUpExpenseKey As Long = 0

    Select Case Summary
      Case 1 'No rollup performed.  Do nothing.

      Case 2   'Rollup by expense category
        ' Sorting brings equal descriptions together, so one pass comparing each row with the
        ' previous run's description is enough; the row indexes are positions in the sorted view.
        dvExpenses.Sort = "ExpenseDescription"
        For e As Integer = 0 To dvExpenses.Count - 1
          ' Blank descriptions are replaced by RandomWebColor() before comparing, both here and
          ' when a run starts.
          If OverrideBlank(dvExpenses(e)("ExpenseDescription"), RandomWebColor()) = prevExpDesc Then
            ' E.g. sorted rows A 10, A 5, B 7 leave A at 15 and B at 7, with only the A and B
            ' leading rows marked.
            dvExpenses(rolledUpExpenseKey)("AmountBilled") = OverrideNull(dvExpenses(rolledUpExpenseKey)("AmountBilled"), 0.0, 2) + OverrideNull(dvExpenses(e)("AmountBilled"), 0.0, 2)
            dvExpenses(rolledUpExpenseKey)("Quantity") = OverrideNull(dvExpenses(rolledUpExpenseKey)("Quantity"), 0.0, 2) + OverrideNull(dvExpenses(e)("Quantity"), 0.0, 2)
          Else
            rolledUpExpenseKey = e
            skipNextRow = False
            ' Only the first row of each run is marked; unmarked rows keep a null Rollup and drop
            ' out at the filter.
            dvExpenses(e)("Rollup") = 1
            prevExpDesc = OverrideBlank(dvExpenses(e)("ExpenseDescription"), RandomWebColor())
          End If
        Next
        ' The filtered copy keeps only run leaders, in sorted order, and replaces the caller's
        ' table.
        dvExpenses.RowFilter = "Rollup = 1"
        expenseTable = dvExpenses.ToTable
        dvExpenses.RowFilter = "Rollup = 1"
        expenseTable = dvExpenses.ToTable

    End Select

  End Sub

  ''' <summary>
  ''' Summary 1 only sets a task sort on the table's default view when GroupTasks is set. Summary 3
  ''' merges rows by ServiceDescription, and 4 merges them by the combined user name, title and
  ''' rate. Merging sums hours and totals into the first row of each run. As in expensesRollup, the
  ''' Rollup column is added on every call.
  ''' </summary>
  Private Sub timeRollup(ByRef Time As DataTable, ByVal Summary As Integer, Optional ByVal GroupTasks As Boolean = False)

    'Group time details into the three rollup categories used for detail summary 
    'while in schedule of fees mode.

    Dim dvTime As DataView

    Time.Columns.Add("Rollup", System.Type.GetType("System.Boolean"))
    dvTime = Time.DefaultView

    Dim prevDesc As String = ""
    Dim skipNextRow As Boolean
    Dim rolledUpTimeKey As Long = 0

    Select Case Summary
      Case 1   'No rollup performed.  Do nothing.
        If GroupTasks Then dvTime.Sort = "SummaryTaskName, TaskName"

      Case 3  'Summarize by service for Detail Summary Rollup
        dvTime.Sort = "ServiceDescription"
        For t As Integer = 0 To dvTime.Count - 1
          If OverrideBlank(dvTime(t)("ServiceDescription"), RandomWebColor()) = prevDesc Then
            dvTime(rolledUpTimeKey)("BilledHours") = OverrideNull(dvTime(rolledUpTimeKey)("BilledHours"), 0.0, 2) + OverrideNull(dvTime(t)("BilledHours"), 0.0, 2)
            dvTime(rolledUpTimeKey)("BilledTotal") = OverrideNull(dvTime(rolledUpTimeKey)("BilledTotal"), 0.0, 2) + OverrideNull(dvTime(t)("BilledTotal"), 0.0, 2)
            ' While every merged row shares a rate, the run keeps it. Once a different rate
            ' appears, the rate becomes total divided by hours, and skipNextRow keeps recomputing
            ' it for the rest of the run. E.g. 2h at 100 (200) plus 3h at 150 (450) gives 5h, 650
            ' and a rate of 130; zero hours gives a rate of 0.
            If dvTime(rolledUpTimeKey)("BilledRate") <> dvTime(t)("BilledRate") Or skipNextRow Then
              'The billing rate on this row is different from the previous rows.
              dvTime(rolledUpTimeKey)("BilledRate") = IIf(OverrideNull(dvTime(rolledUpTimeKey)("BilledHours"), 0.0, 2) <> 0, _
                OverrideNull(dvTime(rolledUpTimeKey)("BilledTotal"), 0.0, 2) / OverrideNull(dvTime(rolledUpTimeKey)("BilledHours"), 0.0, 2), _
                0.0)
              skipNextRow = True
            Else
              dvTime(rolledUpTimeKey)("BilledRate") = dvTime(t)("BilledRate")
            End If
          Else
            rolledUpTimeKey = t
            ' Resets the mixed-rate marker so a new run starts by keeping its own rate.
            skipNextRow = False
            dvTime(t)("Rollup") = 1
            prevDesc = OverrideBlank(dvTime(t)("ServiceDescription"), RandomWebColor())
          End If
        Next
        dvTime.RowFilter = "Rollup = 1"
        Time = dvTime.ToTable

      Case 4 'Summarize by User for Detail Summary Rollup
        dvTime.Sort = "UserName, UserTitle, UserRate"
        For t As Integer = 0 To dvTime.Count - 1
          ' The run key joins the three sort fields with "|", so two rows merge only when name,
          ' title and rate all match.
          If OverrideBlank(dvTime(t)("UserName") & "|" & dvTime(t)("UserTitle") & "|" & dvTime(t)("UserRate"), RandomWebColor()) = prevDesc Then
            dvTime(rolledUpTimeKey)("BilledHours") = OverrideNull(dvTime(rolledUpTimeKey)("BilledHours"), 0.0, 2) + OverrideNull(dvTime(t)("BilledHours"), 0.0, 2)
            dvTime(rolledUpTimeKey)("BilledTotal") = OverrideNull(dvTime(rolledUpTimeKey)("BilledTotal"), 0.0, 2) + OverrideNull(dvTime(t)("BilledTotal"), 0.0, 2)
            If dvTime(rolledUpTimeKey)("BilledRate") <> dvTime(t)("BilledRate") Or skipNextRow Then
              'The billing rate on this row is different from the previous rows.
              dvTime(rolledUpTimeKey)("BilledRate") = IIf(OverrideNull(dvTime(rolledUpTimeKey)("BilledHours"), 0.0, 2) <> 0, _
                OverrideNull(dvTime(rolledUpTimeKey)("BilledTotal"), 0.0, 2) / OverrideNull(dvTime(rolledUpTimeKey)("BilledHours"), 0.0, 2), _
                0.0)
              skipNextRow = True
            Else
              dvTime(rolledUpTimeKey)("BilledRate") = dvTime(t)("BilledRate")
            End If
          Else
            rolledUpTimeKey = t
            skipNextRow = False
            dvTime(t)("Rollup") = 1
            prevDesc = OverrideBlank(dvTime(t)("UserName") & "|" & dvTime(t)("UserTitle") & "|" & dvTime(t)("UserRate"), RandomWebColor())
          End If
        Next
        dvTime.RowFilter = "Rollup = 1"
        Time = dvTime.ToTable

    End Select

  End Sub

  ''' <summary>
  ''' Shows the subreport only if it sits in the detail section and the line has taxes of Type above
  ''' 2. A comma list becomes a quoted IN list, e.g. "101,102" filters InvoiceLineKey IN
  ''' ('101','102').
  ''' </summary>
  Private Sub otherTaxesBreakout_Detail(ByVal invoiceLineKeys As String)
    If Not otherTaxes Is Nothing Then
      If CType(otherTaxes, ARControl).Parent.Type = GrapeCity.ActiveReports.Document.Section.SectionType.Detail Then
        dvOtherTaxes.RowFilter = "Type > 2 AND InvoiceLineKey IN ('" & invoiceLineKeys.Replace(",", "','") & "')"
        If dvOtherTaxes.Count > 0 Then
          CType(otherTaxes, ARControl).Visible = True
          otherTaxes.Report.DataSource = dvOtherTaxes
        Else
          hideControl(otherTaxes) 'No other taxes found for this line
        End If
      Else
        hideControl(otherTaxes) 'Tax subreport is not in the detail section
      End If
    End If
  End Sub

  ''' <summary>
  ''' Binds every tax row for the line's keys, but the subreport is also hidden when the line shows
  ''' no detail. For SUB_ITEM_DETAIL, the subreport stays visible while its inner header and detail
  ''' sections are hidden.
  ''' </summary>
  Private Sub allTaxesBreakout_Detail(ByVal lineDisplayOption As DisplayOption, ByVal invoiceLineKeys As String)
    If Not allTaxes Is Nothing Then
      If CType(allTaxes, ARControl).Parent.Type = GrapeCity.ActiveReports.Document.Section.SectionType.Detail Then
        dvAllTaxes.RowFilter = "InvoiceLineKey IN ('" & invoiceLineKeys.Replace(",", "','") & "')"
        If dvAllTaxes.Count > 0 And lineDisplayOption <> DisplayOption.NO_DETAIL Then
          CType(allTaxes, ARControl).Visible = True
          Dim employeeSS As Section = getSection("AllTaxSubDetail")
          Dim headerSS As Section = getSection("AllTaxSubHeader")
          If lineDisplayOption = DisplayOption.SUB_ITEM_DETAIL Then
            employeeSS.Visible = False
            headerSS.Visible = False
          Else
            employeeSS.Visible = True
            headerSS.Visible = True
          End If
          allTaxes.Report.DataSource = dvAllTaxes
        Else
          hideControl(allTaxes) 'No taxes found for this line
        End If
      Else
        hideControl(allTaxes) 'Tax subreport is not in the detail section
      End If
    End If
  End Sub

  ''' <summary>
  ''' Collects expenses for every invoice line key through sptInvoiceLineExpenseGetAll, using
  ''' percentageSplit and mode 1. It then rolls them up according to the subreport's OneRowPerExp
  ''' setting and binds the result. The subreport is hidden when it is outside the detail section,
  ''' the line shows no detail, or no rows come back.
  ''' </summary>
  Private Sub expensesBreakout_Detail(ByVal lineDisplayOption As DisplayOption, ByVal invoiceLineKeys As String)

    Dim expensesBy As Object
    Dim invoiceLineKeyList() As String
    Dim invoiceLineKey As Long
    Dim summaryOption As Integer
    Dim TempExpenses As DataTable
    Dim expenseData As DataTable
    Dim dv As DataView
    Dim lp As LayoutItem

    If Not expenses Is Nothing Then 'There is an expense subreport on the report.
      If CType(expenses, ARControl).Parent.Type = GrapeCity.ActiveReports.Document.Section.SectionType.Detail And lineDisplayOption <> DisplayOption.NO_DETAIL Then
        expenseData = Nothing
        lp = getControlLayoutProperties(CType(expenses, ARControl).Name)
        summaryOption = 0 'No summary
        expensesBy = lp.configData("OneRowPerExp")
        ' "Item" selects the rollup by expense description; any other setting, including blank,
        ' leaves rows unmerged.
        If expensesBy = "Item" Then summaryOption = 2 Else summaryOption = 1 'Expense

        'Now loop through the invoice lines for this subreport and add all the expenses from the lines to the subreports dt.
        invoiceLineKeyList = invoiceLineKeys.Split(",")
        'Get the list of expenses that need to be processed on this invoice line
        For i As Integer = 0 To invoiceLineKeyList.Length - 1
          ' Each entry is converted to Long, so the key list must hold only numeric values
          ' separated by commas.
          invoiceLineKey = invoiceLineKeyList(i)

          perfLog("Invoice GET LINE EXPENSES START", invoiceKey, "detailSection_Format", 3, 1, invoiceLineKey)
          db.RemoveParameters(False)
          db.AddParameter("@InvoiceLineKey", invoiceLineKey, 0, 0)
          db.AddParameter("@Percentage", percentageSplit, 0, 0)
          db.AddParameter("@Mode", 1, 0, 0)

          ' The first result supplies the table and its schema; later results are appended by
          ' ItemArray, which assumes the procedure returns the same columns in the same order each
          ' time.
          If expenseData Is Nothing Then
            expenseData = db.ExecuteDataTable("sptInvoiceLineExpenseGetAll")
          Else
            TempExpenses = db.ExecuteDataTable("sptInvoiceLineExpenseGetAll")
            For Each row As DataRow In TempExpenses.Rows
              expenseData.Rows.Add(row.ItemArray)
            Next
          End If
          perfLog("Invoice GET EXPENSES COMPLETE", invoiceKey, "detailSection_Format", 3, 2, invoiceLineKey)
        Next

        If Not expenseData Is Nothing Then

          If expenseData.Rows.Count > 0 Then

            ' Passed ByRef, so expenseData becomes the rolled-up copy before it is bound below.
            expensesRollup(expenseData, summaryOption)

            CType(expenses, ARControl).Visible = True

            Dim expensesSS As Section = getSection("ExpensesSubDetail")
            Dim expensesHeader As Section = getSection("ExpensesSubHeader")

            dv = expenseData.DefaultView
            ' DefaultView returns the same view that is bound below, so whatever suppressMarkup
            ' sets on it carries into the subreport.
            Call suppressMarkup(dv)

            ' Sub-item detail keeps the subreport but hides its own header and detail sections.
            If lineDisplayOption = DisplayOption.SUB_ITEM_DETAIL Then
              expensesSS.Visible = False
              expensesHeader.Visible = False
            Else
              expensesSS.Visible = True
              expensesHeader.Visible = True
            End If

            expenses.Report.DataSource = expenseData.DefaultView

          Else
            HideControl(expenses)
          End If
        Else
          HideControl(expenses)
        End If
      Else
        HideControl(expenses)
      End If
    End If

  End Sub

  'Code for bug: 3868
  'Compare header field value and load next group's TemplateGroupConfig.xml 
  'file to know if the group sort field should be changed based  on the selected Date option choices in load configuration page
  Private Function groupSortFieldTranslation(ByRef fieldAlias As String) As String

    ' Month groupings sort on the first-of-month column so groups fall in calendar order; other
    ' aliases use the normal field translation. The ByRef argument is not changed.
    Select Case fieldAlias
      Case "Month", "Month and Year"
        Return orderMonthSortField
    End Select
    Return groupFieldTranslation(fieldAlias)

  End Function

  ''' <summary>
  ''' Source date column; the helpers below add it to sort orders only if the data contains it.
  ''' </summary>
  Private Const orderDateField As String = "DetailOrderDate"
  ''' <summary>
  ''' Column created by addOrderMonthSortField; it exists only after that method has run on the
  ''' data.
  ''' </summary>
  Private Const orderMonthSortField As String = "DetailOrderDateMonthSort"

  ''' <summary>
  ''' Safe to call repeatedly, since it returns once the column exists, and it does nothing without
  ''' the date column. Each date maps to the first of its month at midnight, e.g. the 17th becomes
  ''' the 1st; null dates leave the new column null.
  ''' </summary>
  Private Sub addOrderMonthSortField(ByVal orderData As DataTable)
    If orderData Is Nothing OrElse orderData.Columns.Contains(orderMonthSortField) Then Exit Sub
    If orderData.Columns.Contains(orderDateField) = False Then Exit Sub

    orderData.Columns.Add(orderMonthSortField, GetType(DateTime))

    For Each row As DataRow In orderData.Rows
      If IsDBNull(row(orderDateField)) = False Then
        Dim orderDate As DateTime = CDate(row(orderDateField))
        row(orderMonthSortField) = New DateTime(orderDate.Year, orderDate.Month, 1)
      End If
    Next

  End Sub

  ''' <summary>
  ''' Adds a field to a comma-separated sort list, e.g. "A,B" plus "C" gives "A,B,C"; an empty name
  ''' or one already listed is ignored.
  ''' </summary>
  Private Sub appendSortField(ByRef sortOrder As String, ByVal fieldName As String)
    If fieldName.Length = 0 OrElse sortOrderContainsField(sortOrder, fieldName) Then Exit Sub

    If sortOrder.Length > 0 Then
      sortOrder &= ","
    End If
    sortOrder &= fieldName
  End Sub

  Private Function sortOrderContainsField(ByVal sortOrder As String, ByVal fieldName As String) As Boolean
    If sortOrder.Length = 0 Then Return False

    ' Entries are trimmed and compared ignoring case, so "A, detailorderdate" already contains
    ' DetailOrderDate.
    For Each item As String In sortOrder.Split(",")
      If item.Trim.Equals(fieldName, StringComparison.OrdinalIgnoreCase) Then Return True
    Next
    Return False
  End Function

  ''' <summary>
  ''' Adds DetailOrderDate as a sort key only when the data actually has that column and the order
  ''' does not already list it.
  ''' </summary>
  Private Sub appendOrderDateSortField(ByRef sortOrder As String, ByVal orderData As DataTable)
    If sortOrderContainsField(sortOrder, orderDateField) Then Exit Sub
    If orderData Is Nothing OrElse orderData.Columns.Contains(orderDateField) = False Then Exit Sub

    appendSortField(sortOrder, orderDateField)
  End Sub

  ''' <summary>
  ''' The group breaks and sorts on sortField while its header textbox shows displayField, e.g.
  ''' grouping on the first-of-month column while displaying the month text.
  ''' </summary>
  Private Sub insertOrderSubreportGroup(ByVal subReport As SubReport, ByVal displayField As String, ByVal sortField As String,
                                          ByVal nameSuffix As String, ByRef groupHeader As GroupHeader, ByRef groupFooter As GroupFooter)

    InsertSubreportGroup(subReport, sortField, nameSuffix, groupHeader, groupFooter, Nothing)

    ' The header textbox is found by the name "txtGroupHeader" plus the suffix; if it is absent,
    ' the display field is left as it was.
    Dim txt As TextBox = getControlByName(groupHeader, "txtGroupHeader" & nameSuffix)
    If txt IsNot Nothing Then
      txt.DataField = displayField
    End If

  End Sub

#End Region

End Class
End Namespace
