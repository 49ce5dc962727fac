' Builds the corporate profit and loss report from the request parameters. getReport reads the
' options, then builds two lists in step: an ordered list of column definitions and a list of date
' ranges, one per data column. It fetches one data table per column, or one table for a custom
' layout, and feeds each table into a GLProfitAndLoss tree. That tree is computed, trimmed and
' stored in a GLAccountReport. Later loops find columns by the field name amountN and read
' dateRanges at index N-1, so the column numbering, spreadColumnCount and dateRanges must agree.
' NormalizeKeyList cleans the comma-separated key lists before they go into DataView row filters.
Imports GALTEVIO.Reports.StandardReports
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports com.TheSilentGroup.Fluorine
Namespace Reports.StandardReports

    Partial Public Class FinancialCorporatePL
        Inherits StandardReportBase
        ''' <summary>
        ''' Helper instance created with each report object. Here it is used only to read the
        ''' company preference row, which supplies the first fiscal month, the multi-currency flag
        ''' and the switches that say which location dimensions are in use.
        ''' </summary>
        Private DBInterface As New GALTEVIO.Framework.Functions

        ''' <summary>
        ''' Returns the response built by setResponse, carrying the condition lines and one
        ''' GLAccountReport per tab. Control runs in three phases: the Select Case on range builds
        ''' columns and date ranges, then the condition lines are added, then one or more
        ''' GLProfitAndLoss trees are filled column by column. The condition text written by each
        ''' case labels range 1 as single range, 2 as comparative, 3 as a monthly layout, 4 and 6 as
        ''' budget comparison and 5 as custom layout.
        ''' </summary>
        Public Function getReport(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            ' When initRequest reports failure, the base response is returned at once, so no
            ' columns, conditions or reports are built.
            If Not initRequest(request, True, False) Then Return response

            ' Range selects the layout branch below. It is rewritten from 1 to 2 when IncludeYTD
            ' is set, and the rewritten value is the one later passed to getData and tested in the
            ' fetch loops.
            Dim range As Long = OverrideBlank(parms("Range"), 0, "")
            Dim showGLAccountNumber As Boolean = OverrideBlank(parms("ShowGLAccountNumber"), False, "")

            ' The four key lists are normalized so they hold only integer text joined by commas,
            ' because they are spliced into RowFilter IN clauses and searched for "0" below. Each
            ' GLAccountReport still stores the raw parameter values in its key properties.
            Dim GLCompanyKeys As String = NormalizeKeyList(OverrideBlank(parms("GLCompanyKeys")))
            Dim OfficeKeys As String = NormalizeKeyList(OverrideBlank(parms("OfficeKeys")))
            Dim ClassKeys As String = NormalizeKeyList(OverrideBlank(parms("ClassKeys")))
            Dim DepartmentKeys As String = NormalizeKeyList(OverrideBlank(parms("DepartmentKeys")))
            ' OverrideBlank falls back to 1 when Basis is blank, so accrual is the default. A
            ' Basis of 0 converts to False and selects one of the two cash modes, which also
            ' decides the beginning balance column below.
            Dim accrualBasis As Boolean = OverrideBlank(parms("Basis"), 1, "")
            Dim cashBasisLegacy As Boolean = OverrideBlank(parms("CashBasisLegacy"), False, "")
            Dim CustomGLBudgetKey As Long = OverrideBlank(parms("CustomGLBudgetKey"), 0, "")
            ' revalueRates and columnNumber are not read in this method. They are passed unchanged
            ' to getData, and revalueRates also to getCustomLayoutData.
            Dim revalueRates As Array = CType(parms("RevalueRates"), Array)
            Dim columnNumber As Integer = CType(OverrideBlank(parms("columnNumber"), -1, ""), Integer)
            Dim includeTranCount As Boolean = OverrideBlank(parms("includeTranCount"), False, "")
            Dim reportLayout As Integer = CType(OverrideBlank(parms("Type"), 1, ""), Integer)
            Dim extraCondition As String = ""
            Dim tabCount As Integer = CType(OverrideBlank(parms("TabCount"), 1, ""), Integer)
            ' ShowDifference is an Integer that is tested as a Boolean in range 2. Any nonzero
            ' value there adds the difference columns and turns on CalculateDifference; the YTD
            ' conversion below resets it to 0.
            Dim showDifference As Integer = CType(OverrideBlank(parms("ShowDifference"), 0, ""), Integer)
            Dim hideDifference As Integer = CType(OverrideBlank(parms("HideDifference"), 0, ""), Integer)
            ' LoadingBudgetYTD adds four year-to-date columns in ranges 4 and 6, and range 4
            ' forces it off for a full fiscal year. The fetch calls read the raw LoadingBudgetYTD
            ' parameter again instead of this variable.
            Dim loadingBudgetYTD As Boolean = OverrideBlank(parms("LoadingBudgetYTD"), False, "")
            ' OneColumnPer spreads a single-range report into one column per company (1), office
            ' (2), class (3) or department (4). OneReportPer uses the same codes to build one
            ' separate report per location instead. Zero turns either option off.
            Dim oneColumnPer As Integer = CType(OverrideBlank(parms("OneColumnPer"), 0, ""), Integer)
            Dim oneReportPer As Integer = CType(OverrideBlank(parms("OneReportPer"), 0, ""), Integer)
            Dim hideColumns As Array = CType(parms("hideColumns"), Array)
            Dim hideSub As Boolean = OverrideBlank(parms("HideSub"), False, "")
            Dim hideZero As Boolean = OverrideBlank(parms("HideZero"), False, "")
            Dim showEBITDA As Boolean = OverrideBlank(parms("ShowEBITDA"), False, "")
            Dim companyHeader As String = OverrideBlank(parms("companyHeader"))
            Dim runInGLCHome As Integer = CType(OverrideBlank(parms("RunInGLCHomeCurrency"), 0, ""), Integer)
            ' Set by range 2 when ShowDifference is on, and by ranges 4 and 6. When True, each
            ' report runs CalculateDifference after its columns are loaded.
            Dim budgetReport As Boolean = False

            ' Holds one two-element Date array (start, end) per data column, in column order. The
            ' fetch loops read entry columnCounter - 1, so every non-custom branch must add
            ' exactly spreadColumnCount entries, in the order of the amountN fields. Range 5 adds
            ' none, because its data comes from one getCustomLayoutData call.
            Dim dateRanges As New ArrayList

            Dim includeYTD As Boolean = False

            Dim revalueDateRanges As New ArrayList
            Dim beginBalColumn As Boolean = False

            Dim columnDefinitions As New ArrayList

            Dim column As ColumnDefinition

            ' Number of data columns, amount1 through amountN. It drives the fetch loop, is passed
            ' to HideGLAccountNodes and becomes NumColumns on each report.
            Dim spreadColumnCount As Integer = 1
            Dim accounts As GLAccountReport
            Dim profitAndLoss As GLProfitAndLoss
            Dim accountReports As New ArrayList
            ' Loop variable of the fetch loops. In range 5 its value at that moment is passed to
            ' getCustomLayoutData instead of being looped.
            Dim columnCounter As Integer = 1
            Dim fyMonth As Integer
            Dim fiscalMonth As Integer
            Dim fiscalYear As Integer
            Dim reportStartDate As Date
            Dim reportEndDate As Date
            Dim rep As Integer
            Dim sumValue As String = ""
            ' The company's preference row supplies FirstMonth, MultiCurrency and the
            ' UseGLCompany, UseOffice, UseClass and UseDepartment switches that decide which
            ' filter conditions are printed.
            Dim preferenceRow As DataRow = DBInterface.GetPreferenceRow(companyKey)
            Dim fyStartDate As DateTime
            Dim multiCurrency As Boolean

            Dim custColMatrixDRO As DataView
            Dim compCustColRowCount As Integer
            Dim sameKeySpecified As Boolean
            Dim showTotalColumn As Boolean = OverrideBlank(parms("showTotalColumn"), False, "")

            ' firstFiscalMonth and sumSubTotals are members set here and read later. fyMonth
            ' anchors every fiscal-year start date built below. firstFiscalMonth converts calendar
            ' months into budget period numbers, and a blank FirstMonth falls back to 1, meaning
            ' the fiscal year starts in January.
            firstFiscalMonth = CType(OverrideNull(preferenceRow("FirstMonth"), 1), Integer)
            fyMonth = firstFiscalMonth
            sumSubTotals = OverrideBlank(parms("sumSubTotals"), False, "")

            ' The Account label column is always added first, with order 1. The data columns that
            ' follow are numbered from order 2 upward in every layout except range 5.
            column = New ColumnDefinition("Account", "label", 1, 50, ColumnDefinition.GroupTotalOperation.NONE)
            columnDefinitions.Add(column)

            multiCurrency = OverrideNull(preferenceRow("MultiCurrency"), False)

            ' A beginning balance column is requested from GLProfitAndLoss only on cash basis
            ' (Basis 0) with the legacy cash option off. Accrual basis and legacy cash both leave
            ' it False.
            If OverrideBlank(parms("Basis"), 1, "") = 0 Then
                If OverrideBlank(parms("CashBasisLegacy"), False, "") Then
                    beginBalColumn = False
                Else
                    beginBalColumn = True
                End If
            End If

            ' A single range with YTD becomes a two-column comparative layout. Range changes to 2
            ' and the difference columns are suppressed, so case 2 can put the fiscal year-to-date
            ' range in the second column.
            If range = 1 And OverrideBlank(parms("IncludeYTD"), False, "") Then
                includeYTD = True
                range = 2
                showDifference = 0
            End If

            Select Case range
                Case 1
                    'begin calculations for a single date range
                    reportStartDate = OverrideBlank(parms("SingleStartDate"), #1/1/1900#, "")
                    ' Blank dates fall back to a far past start and a far future end, so a missing
                    ' parameter widens the range rather than emptying it.
                    reportEndDate = OverrideBlank(parms("SingleEndDate"), #12/31/2078#, "")

                    ' In spread mode every column shares the same dates and differs only by
                    ' location key. The view lists the rows for the chosen dimension and is
                    ' narrowed to the selected keys only when some keys were sent.
                    If oneColumnPer > 0 Then
                        ' Starts True and stays True when no keys were sent or when the selection
                        ' includes key 0. Only a non-empty selection without 0 drops the extra
                        ' unassigned column. For example, keys "3,0" keep it True, while keys
                        ' "3,5" make it False.
                        sameKeySpecified = True
                        custColMatrixDRO = getOneColumnPerList(oneColumnPer).DefaultView
                        Select Case oneColumnPer
                            Case 1
                                'company
                                If GLCompanyKeys.Length > 0 Then
                                    ' The normalized list is placed straight into the filter
                                    ' expression, for example "GLCompanyKey IN (3,5)".
                                    custColMatrixDRO.RowFilter = "GLCompanyKey IN (" & GLCompanyKeys & ")"
                                    ' FindIndex returns -1 when no part equals "0". Because the
                                    ' list was normalized, a sent value of "00" also counts as key
                                    ' 0 here.
                                    If Array.FindIndex(GLCompanyKeys.Split(","), Function(s As String) s = "0") < 0 Then
                                        sameKeySpecified = False
                                    End If
                                End If
                            Case 2
                                'office
                                If OfficeKeys.Length > 0 Then
                                    custColMatrixDRO.RowFilter = "OfficeKey IN (" & OfficeKeys & ")"
                                    If Array.FindIndex(OfficeKeys.Split(","), Function(s As String) s = "0") < 0 Then
                                        sameKeySpecified = False
                                    End If
                                End If
                            Case 3
                                'class
                                If ClassKeys.Length > 0 Then
                                    custColMatrixDRO.RowFilter = "ClassKey IN (" & ClassKeys & ")"
                                    If Array.FindIndex(ClassKeys.Split(","), Function(s As String) s = "0") < 0 Then
                                        sameKeySpecified = False
                                    End If
                                End If
                            Case 4
                                'department
                                If DepartmentKeys.Length > 0 Then
                                    custColMatrixDRO.RowFilter = "DepartmentKey IN (" & DepartmentKeys & ")"
                                    If Array.FindIndex(DepartmentKeys.Split(","), Function(s As String) s = "0") < 0 Then
                                        sameKeySpecified = False
                                    End If
                                End If
                        End Select
                        ' Columns are numbered from 1 as each visible row is read, giving fields
                        ' amount1, amount2 and so on, with order N+2 (amount1 has order 3). No
                        ' percent columns are built in this mode. Each column copies one row's
                        ' name and key into the matching dimension property, and the fetch loop
                        ' later uses that key as the column's filter.
                        spreadColumnCount = 0
                        For Each row As DataRowView In custColMatrixDRO
                            spreadColumnCount += 1
                            column = New ColumnDefinition
                            With column
                                .Field = "amount" & spreadColumnCount.ToString
                                .Order = spreadColumnCount + 2
                                .Format = "n2"
                                .TotalOperation = ColumnDefinition.GroupTotalOperation.SUM
                                .IsClickable = True
                                .StartDate = reportStartDate
                                .EndDate = reportEndDate
                                Select Case oneColumnPer
                                    Case 1
                                        .Label = OverrideNull(row("GLCompanyName"))
                                        .GLCompanyKey = CType(OverrideNull(row("GLCompanyKey")), Long)
                                    Case 2
                                        .Label = OverrideNull(row("OfficeName"))
                                        .OfficeKey = CType(OverrideNull(row("OfficeKey")), Long)
                                    Case 3
                                        .Label = OverrideNull(row("ClassName"))
                                        .ClassKey = CType(OverrideNull(row("ClassKey")), Long)
                                    Case 4
                                        .Label = OverrideNull(row("DepartmentName"))
                                        .DepartmentKey = CType(OverrideNull(row("DepartmentKey")), Long)
                                End Select
                            End With
                            columnDefinitions.Add(column)
                            ' One date range per column keeps dateRanges aligned with the amountN
                            ' numbering.
                            dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                        Next
                        ' The unassigned column gets key 0 for the chosen dimension, and that key
                        ' becomes the filter for its data fetch. Its label is built from the
                        ' dimension word, for example "No Office Specified".
                        If sameKeySpecified Then
                            'If the same location was selected for every column, default in a column, without a location, for each selected location
                            spreadColumnCount += 1
                            column = New ColumnDefinition

                            Select Case oneColumnPer
                                Case 1
                                    extraCondition = "Company"
                                    column.GLCompanyKey = 0
                                Case 2
                                    extraCondition = "Office"
                                    column.OfficeKey = 0
                                Case 3
                                    extraCondition = "Class"
                                    column.ClassKey = 0
                                Case 4
                                    extraCondition = "Department"
                                    column.DepartmentKey = 0
                            End Select

                            extraCondition = "No " & extraCondition & " Specified"

                            With column
                                .Label = extraCondition
                                .Field = "amount" & spreadColumnCount.ToString
                                .Order = spreadColumnCount + 2
                                .Format = "n2"
                                .TotalOperation = ColumnDefinition.GroupTotalOperation.SUM
                                .IsClickable = True
                                .StartDate = reportStartDate
                                .EndDate = reportEndDate
                            End With
                            columnDefinitions.Add(column)
                            dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                        End If
                        ' The Total column carries key -1 and is not clickable. In the fetch loop,
                        ' -1 means the whole selected list for that dimension is used, or the text
                        ' "-1" itself when no list was sent.
                        If showTotalColumn Then
                            spreadColumnCount += 1
                            column = New ColumnDefinition
                            Select Case oneColumnPer
                                Case 1
                                    column.GLCompanyKey = -1
                                Case 2
                                    column.OfficeKey = -1
                                Case 3
                                    column.ClassKey = -1
                                Case 4
                                    column.DepartmentKey = -1
                            End Select

                            extraCondition = "Total "

                            With column
                                .Label = extraCondition
                                .Field = "amount" & spreadColumnCount.ToString
                                .Order = spreadColumnCount + 2
                                .Format = "n2"
                                .TotalOperation = ColumnDefinition.GroupTotalOperation.SUM
                                .IsClickable = False
                                .StartDate = reportStartDate
                                .EndDate = reportEndDate
                            End With
                            columnDefinitions.Add(column)
                            dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                        End If
                    Else

                        ' Without spreading, a single range has one amount column and one percent
                        ' column sharing one date range. spreadColumnCount therefore stays at 1,
                        ' and only amount1 is fetched.
                        column = New ColumnDefinition("Amount", "amount1", 2, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.IsClickable = True
                        column.StartDate = reportStartDate
                        column.EndDate = reportEndDate
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("%", "pct1", 3, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.Width = 6
                        column.IsClickable = False
                        column.StartDate = reportStartDate
                        column.EndDate = reportEndDate
                        columnDefinitions.Add(column)

                        dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                    End If
                    ' Each condition string holds a code between pipes followed by display text.
                    ' Dates are formatted with the culture from permissions.
                    addCondition("|35105|Type = Single Range|", 100)
                    addCondition("|35106|Date Range: |" & FormatDate(reportStartDate, permissions.Culture, 0) & " - " & FormatDate(reportEndDate, permissions.Culture, 0), 100)

                Case 2
                    Dim firstLabel As String = ""
                    Dim secondLabel As String = ""
                    ' The comparative and YTD layouts both have two data columns, each with an
                    ' amount and a percent, headed by the text of its own date range.
                    spreadColumnCount = 2

                    If includeYTD Then
                        ' The two ranges are the single range itself and the fiscal year-to-date
                        ' that ends on the same day. The fiscal year starts in the end year unless
                        ' the end month comes before the first fiscal month. With fyMonth 7 and an
                        ' end in March of year Y, tempYear is Y-1, so the YTD range starts on July
                        ' 1 of Y-1. An end in September of Y starts it on July 1 of Y.
                        reportEndDate = OverrideBlank(parms("SingleEndDate"), #12/31/2079#, "")
                        reportStartDate = OverrideBlank(parms("SingleStartDate"), #1/2/1900#, "")
                        Dim tempYear As Integer
                        Dim reportMonth As New Date
                        tempYear = reportEndDate.Year
                        If reportEndDate.Month < fyMonth Then
                            tempYear -= 1
                        End If
                        reportMonth = New Date(tempYear, fyMonth, 1)
                        firstLabel = FormatDate(reportStartDate, permissions.Culture, 0) & " - " & FormatDate(reportEndDate, permissions.Culture, 0)
                        secondLabel = FormatDate(reportMonth, permissions.Culture, 0) & " - " & FormatDate(reportEndDate, permissions.Culture, 0)
                        dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                        dateRanges.Add(New Date() {reportMonth, reportEndDate})
                        addCondition("|35105|Type = Single Range|", 100)
                        addCondition("|35107|Include YTD|", 100)
                    Else

                        ' Blank comparison dates all default to the same early day, so an unset
                        ' period yields a one-day range.
                        Dim comp1StartDate As Date = OverrideBlank(parms("Comp1StartDate"), #1/2/1900#, "")
                        Dim comp1EndDate As Date = OverrideBlank(parms("Comp1EndDate"), #1/2/1900#, "")
                        Dim comp2StartDate As Date = OverrideBlank(parms("Comp2StartDate"), #1/2/1900#, "")
                        Dim comp2EndDate As Date = OverrideBlank(parms("Comp2EndDate"), #1/2/1900#, "")

                        firstLabel = FormatDate(comp1StartDate, permissions.Culture, 0) & " - " & FormatDate(comp1EndDate, permissions.Culture, 0)
                        secondLabel = FormatDate(comp2StartDate, permissions.Culture, 0) & " - " & FormatDate(comp2EndDate, permissions.Culture, 0)

                        dateRanges.Add(New Date() {comp1StartDate, comp1EndDate})
                        dateRanges.Add(New Date() {comp2StartDate, comp2EndDate})
                        addCondition("|35108|Type = Comparative|", 100)
                    End If

                    ' Each column takes its dates from dateRanges, so the two ranges added above
                    ' decide both the headings and the data fetched for amount1 and amount2.
                    column = New ColumnDefinition("Amount", "amount1", 2, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.Width = 12
                    column.GroupHeading = firstLabel
                    column.IsClickable = True
                    column.StartDate = dateRanges(0)(0)
                    column.EndDate = dateRanges(0)(1)
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("%", "pct1", 3, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.Width = 9
                    column.GroupHeading = firstLabel
                    column.IsClickable = False
                    column.StartDate = dateRanges(0)(0)
                    column.EndDate = dateRanges(0)(1)
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("Amount", "amount2", 4, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.Width = 12
                    column.GroupHeading = secondLabel
                    column.IsClickable = True
                    column.StartDate = dateRanges(1)(0)
                    column.EndDate = dateRanges(1)(1)
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("%", "pct2", 5, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.Width = 9
                    column.GroupHeading = secondLabel
                    column.IsClickable = False
                    column.StartDate = dateRanges(1)(0)
                    column.EndDate = dateRanges(1)(1)
                    columnDefinitions.Add(column)

                    ' The difference columns have no dates and no fetch of their own.
                    ' CalculateDifference fills them after both amount columns are loaded. diffPct
                    ' uses no group total, unlike the summed columns.
                    If showDifference Then
                        budgetReport = True
                        column = New ColumnDefinition("Amount", "diff", 6, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.Width = 12
                        column.GroupHeading = "Difference"
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("%", "diffPct", 7, "n2", ColumnDefinition.GroupTotalOperation.NONE)
                        column.Width = 9
                        column.IsClickable = False
                        column.GroupHeading = "Difference"
                        columnDefinitions.Add(column)
                    End If

                Case 3
                    'start of buget compare
                    Dim months As Array = CType(parms("Months"), Array)
                    Dim startingMonth As String = OverrideBlank(parms("StartingMonth"))
                    ' MonthCount defaults to 12. The layout has one column per month plus a Total
                    ' column, so 12 months give 13 data columns, amount1 to amount13, and a count
                    ' below 12 changes the printed type to, for example, "6 Months".
                    Dim monthCount As Integer = CType(OverrideBlank(parms("MonthCount"), 12, ""), Integer)
                    Dim reportType As String = "One Year Monthly"
                    Dim firstDate As Date

                    fiscalYear = CType(parms("Year"), Integer)
                    For Each m As ASObject In months
                        If m("l") = startingMonth Then
                            fiscalMonth = CType(m("k"), Integer)
                            Exit For
                        End If
                    Next

                    If monthCount < 12 Then
                        reportType = monthCount.ToString & " Months"
                    End If

                    addCondition("|35109|Type = |" & reportType & " beginning " & startingMonth & " " & fiscalYear.ToString, 100)
                    spreadColumnCount = monthCount + 1

                    ' Each pass builds the column for fiscalMonth in fiscalYear, then advances the
                    ' month, rolling 12 over to 1 and adding a year. Fields are amountI and pctI,
                    ' with orders 2I and 2I+1, so pass 3 gives orders 6 and 7. Columns and date
                    ' ranges are only created when some month's "k" matches fiscalMonth.
                    For i As Integer = 1 To spreadColumnCount
                        For Each m As ASObject In months
                            If m("k") = fiscalMonth Then
                                ' The date is built from its year, month and day, so the current
                                ' culture does not change how it is read.
                                reportStartDate = New Date(fiscalYear, fiscalMonth, 1)
                                ' firstDate records the start of the first month, which the Total
                                ' range keeps as its start.
                                If i = 1 Then
                                    firstDate = reportStartDate
                                    reportEndDate = reportStartDate.AddMonths(1).AddDays(-1)
                                End If
                                ' On the last pass reportEndDate is not recomputed, so it still
                                ' holds the end of the previous month. The Total range therefore
                                ' runs from the first month's start to the last month's end; with
                                ' 3 months starting in April, it covers April 1 to June 30.
                                If i = spreadColumnCount Then
                                    dateRanges.Add(New Date() {firstDate, reportEndDate})
                                Else
                                    reportEndDate = reportStartDate.AddMonths(1).AddDays(-1)
                                    dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                                End If
                                If i < spreadColumnCount Then
                                    column = New ColumnDefinition("Amount", "amount" & i.ToString, (i * 2), "n2", ColumnDefinition.GroupTotalOperation.SUM)
                                    column.GroupHeading = CType(m("l"), String)
                                    column.IsClickable = True
                                    column.StartDate = reportStartDate
                                    column.EndDate = reportEndDate
                                    columnDefinitions.Add(column)

                                    column = New ColumnDefinition("%", "pct" & i.ToString, (i * 2) + 1, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                                    column.Width = 6
                                    column.GroupHeading = CType(m("l"), String)
                                    column.IsClickable = False
                                    column.StartDate = reportStartDate
                                    column.EndDate = reportEndDate
                                    columnDefinitions.Add(column)
                                Else
                                    ' The Total column uses the combined range and is not
                                    ' clickable. Its amount is fetched as one range, not added up
                                    ' from the monthly columns.
                                    column = New ColumnDefinition("Amount", "amount" & i.ToString, (i * 2), "n2", ColumnDefinition.GroupTotalOperation.SUM)
                                    column.GroupHeading = "Total"
                                    column.IsClickable = False
                                    column.StartDate = firstDate
                                    column.EndDate = reportEndDate
                                    columnDefinitions.Add(column)

                                    column = New ColumnDefinition("%", "pct" & i.ToString, (i * 2) + 1, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                                    column.Width = 6
                                    column.GroupHeading = "Total"
                                    column.IsClickable = False
                                    column.StartDate = firstDate
                                    column.EndDate = reportEndDate
                                    columnDefinitions.Add(column)
                                End If
                            End If
                        Next
                        ' The rollover keeps fiscalMonth a valid calendar month for the next New
                        ' Date, so November plus 3 months gives November, December, January and
                        ' then the Total.
                        fiscalMonth += 1
                        If fiscalMonth = 13 Then
                            fiscalMonth = 1
                            fiscalYear += 1
                        End If
                    Next

                ' Budget comparison for one month or a whole fiscal year. FullFiscalYear sets
                ' fiscalMonth to -1, which selects the year branch, turns off the YTD columns and
                ' is passed to getBudget as -1.
                Case 4
                    'start of buget compare
                    Dim months As Array = CType(parms("Months"), Array)
                    fiscalYear = CType(parms("BudgetYear"), Integer)
                    ' The month is found by matching its label to BudgetMonth. Its "k" value is a
                    ' calendar month number and is used directly in New Date.
                    If Not OverrideBlank(parms("FullFiscalYear"), False, "") Then
                        For Each m As ASObject In months
                            If m("l") = parms("BudgetMonth") Then
                                fiscalMonth = CType(m("k"), Integer)
                                Exit For
                            End If
                        Next
                    Else
                        fiscalMonth = -1
                        loadingBudgetYTD = False
                    End If
                    ' A month gives that calendar month. A full year starts at the first fiscal
                    ' month of BudgetYear and ends one day before the same date in the next year;
                    ' fyMonth 4 gives April 1 of the year to March 31 of the next.
                    If fiscalMonth > 0 Then
                        reportStartDate = New Date(fiscalYear, fiscalMonth, 1)
                        reportEndDate = reportStartDate.AddMonths(1).AddDays(-1)
                    Else
                        reportStartDate = New Date(fiscalYear, fyMonth, 1)
                        reportEndDate = reportStartDate.AddYears(1).AddDays(-1)
                    End If
                    budgetReport = True
                    spreadColumnCount = 2
                    ' The Actual columns carry dates and are clickable. The Budget columns carry
                    ' none, because the fetch loop fills columns 2 and 4 from getBudget instead of
                    ' from a date range.
                    column = New ColumnDefinition("Amount", "amount1", 2, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.GroupHeading = "Actual"
                    column.IsClickable = True
                    column.StartDate = reportStartDate
                    column.EndDate = reportEndDate
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("%", "pct1", 3, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.Width = 6
                    column.GroupHeading = "Actual"
                    column.IsClickable = False
                    column.StartDate = reportStartDate
                    column.EndDate = reportEndDate
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("Amount", "amount2", 4, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.GroupHeading = "Budget"
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("%", "pct2", 5, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.Width = 6
                    column.IsClickable = False
                    column.GroupHeading = "Budget"
                    columnDefinitions.Add(column)

                    ' Difference columns are filled by CalculateDifference from the Actual and
                    ' Budget amounts, and so have no dates.
                    column = New ColumnDefinition("Amount", "diff", 6, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.GroupHeading = "Difference"
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("%", "diffPct", 7, "n2", ColumnDefinition.GroupTotalOperation.NONE)
                    column.Width = 6
                    column.IsClickable = False
                    column.GroupHeading = "Difference"
                    columnDefinitions.Add(column)

                    ' The YTD block adds columns 3 and 4 (fields amount3 and amount4, orders 8 to
                    ' 13) and raises spreadColumnCount to 4. It overwrites fiscalYear with the
                    ' fiscal year that contains the report end date, using the same rule as range
                    ' 2, so the Year condition written below shows this recomputed year.
                    If loadingBudgetYTD Then
                        Dim reportMonth As New Date
                        fiscalYear = reportEndDate.Year
                        If reportEndDate.Month < fyMonth Then
                            fiscalYear -= 1
                        End If
                        reportMonth = New Date(fiscalYear, fyMonth, 1)

                        spreadColumnCount = 4

                        column = New ColumnDefinition("Amount", "amount3", 8, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.GroupHeading = "Actual YTD"
                        column.IsClickable = True
                        column.StartDate = reportMonth
                        column.EndDate = reportEndDate
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("%", "pct3", 9, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.Width = 6
                        column.GroupHeading = "Actual YTD"
                        column.IsClickable = False
                        column.StartDate = reportMonth
                        column.EndDate = reportEndDate
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("Amount", "amount4", 10, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.GroupHeading = "Budget YTD"
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("%", "pct4", 11, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.Width = 6
                        column.IsClickable = False
                        column.GroupHeading = "Budget YTD"
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("Amount", "diff2", 12, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.GroupHeading = "Difference"
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("%", "diffPct2", 13, "n2", ColumnDefinition.GroupTotalOperation.NONE)
                        column.Width = 6
                        column.IsClickable = False
                        column.GroupHeading = "Difference"
                        columnDefinitions.Add(column)

                        ' fyStartDate is moved back a year if it would fall after the report
                        ' start. The YTD ranges then run from that date to the month end.
                        fyStartDate = New Date(fiscalYear, fyMonth, 1)
                        If fyStartDate > reportStartDate Then
                            fyStartDate = DateAdd(DateInterval.Year, -1, fyStartDate)
                        End If

                        ' Four entries are added so that indexes 0 to 3 line up with columns 1 to
                        ' 4. Entries 1 and 3 belong to the budget columns, which getBudget fills,
                        ' so only entries 0 and 2 reach getData.
                        dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                        dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                        dateRanges.Add(New Date() {fyStartDate, reportEndDate})
                        dateRanges.Add(New Date() {fyStartDate, reportEndDate})
                    Else
                        ' Without YTD, two identical entries cover columns 1 and 2.
                        For i As Integer = 1 To spreadColumnCount
                            dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                        Next
                    End If
                    addCondition("|35110|Type = Budget Comparison|", 100)
                    addCondition("|35111|Year = |" & fiscalYear.ToString, 100)
                    ' A fiscalMonth above zero means a single month, and -1 prints Full Year. A
                    ' month condition is written only in the first case.
                    If fiscalMonth > 0 Then
                        addCondition("|35112|Month = |" & parms("BudgetMonth"), 100)
                    Else
                        addCondition("|35113|Full Year|", 100)
                    End If
                    addCondition("|35114|Budget = |" & parms("GLBudgetName"), 100)
                    If loadingBudgetYTD Then
                        addCondition("|35107|Include YTD|", 100)
                    End If

                Case 5
                    ' In the custom layout, columns come from the rows of a saved column set
                    ' rather than from fixed code. All data is fetched later by one
                    ' getCustomLayoutData call, so no dateRanges entries are made. CustomMonthKey
                    ' defaults to 1 and CustomYear to the current year.
                    Dim columnSetKey As Long = OverrideBlank(parms("ColumnSetKey"), 0, "")
                    Dim customMonthKey As Integer = CType(OverrideBlank(parms("CustomMonthKey"), 1, ""), Integer)
                    Dim customYear As Integer = CType(OverrideBlank(parms("CustomYear"), Today.Year, ""), Integer)
                    Dim budgetMonths As Array = CType(parms("Months"), Array)
                    Dim session As New DBSession
                    session.Load("user", userKey, False)

                    'get custom column set matrix
                    dt = customColumns(columnSetKey)
                    ' dt is a member table that is reused later for each data fetch; here it holds
                    ' the column set rows. Each row becomes column N, with field amountN, order N
                    ' and ID ColN, numbered in row order.
                    spreadColumnCount = 0
                    For Each cr As DataRow In dt.Rows
                        spreadColumnCount += 1
                        ' Source falls back to 1 when null, and Period falls back to PERIOD_MONTH,
                        ' lowercased before it is stored and passed on.
                        Dim source As CUSTOM_COLUMN_SOURCE = OverrideNull(cr("Source"), 1)
                        Dim period As String = OverrideNull(cr("Period"), PERIOD_MONTH).ToLower
                        Select Case source
                            Case CUSTOM_COLUMN_SOURCE.ACTUAL
                                ' Actual columns get their dates from calcDatesFromOffset, using
                                ' the chosen month and year plus the row's year, start and end
                                ' offsets. The range is kept both as start and end dates and as
                                ' the DateRange property, and its header label names the column.
                                Dim dateRange As CustomColumnDateRange = calcDatesFromOffset(customMonthKey, customYear, OverrideNull(cr("YearOffset"), 0), period, OverrideNull(cr("StartOffset"), 0), OverrideNull(cr("EndOffset"), 0), OverrideNull(cr("HeaderLabel")))
                                column = New ColumnDefinition(dateRange.headerLabel, "amount" & spreadColumnCount.ToString, spreadColumnCount, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                                column.ID = "Col" & spreadColumnCount.ToString
                                column("Source") = source
                                column("Period") = period
                                column("DateRange") = dateRange
                                column.IsClickable = True
                                column.StartDate = dateRange.startDate
                                column.EndDate = dateRange.endDate
                                columnDefinitions.Add(column)
                            Case CUSTOM_COLUMN_SOURCE.BUDGET
                                Dim dateRange As CustomColumnDateRange = calcDatesFromOffset(customMonthKey, customYear, OverrideNull(cr("YearOffset"), 0), period, OverrideNull(cr("StartOffset"), 0), OverrideNull(cr("EndOffset"), 0), OverrideNull(cr("HeaderLabel")))
                                ' Budget columns store the month list from calcBudgetMonths
                                ' instead of dates, and they are not marked clickable.
                                Dim budgetMonthsList As Array = calcBudgetMonths(customMonthKey, OverrideNull(cr("YearOffset"), 0), period, OverrideNull(cr("StartOffset"), 0), OverrideNull(cr("EndOffset"), 0))
                                column = New ColumnDefinition(dateRange.headerLabel, "amount" & spreadColumnCount.ToString, spreadColumnCount, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                                column.ID = "Col" & spreadColumnCount.ToString
                                column("BudgetMonths") = budgetMonthsList
                                column("Source") = source
                                column("Period") = period
                                columnDefinitions.Add(column)
                            Case CUSTOM_COLUMN_SOURCE.CALCULATION
                                ' Calculation columns keep the row's Calculation text and header
                                ' label. They have no dates and no budget months.
                                column = New ColumnDefinition(OverrideNull(cr("HeaderLabel")), "amount" & spreadColumnCount.ToString, spreadColumnCount, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                                column.ID = "Col" & spreadColumnCount.ToString
                                column("Source") = source
                                column("Period") = period
                                column("Calculation") = OverrideNull(cr("Calculation"))
                                columnDefinitions.Add(column)
                        End Select
                    Next

                    addCondition("|35115|Type = Custom Layout|", 100)
                    addCondition("|35111|Year = |" & customYear.ToString, 100)
                    addCondition("|35112|Month = |" & parms("CustomMonth"), 100)
                    addCondition("|35114|Budget = |" & parms("CustomGLBudgetName"), 100)

                    ' The column set's statistics are updated after its columns are built; Exit
                    ' Select then leaves the case.
                    updateColSetReportStats(columnSetKey)

                    Exit Select
                ' Range 6 builds the same columns as range 4, with these differences:
                ' LoadingBudgetYTD is not reset for a full year, the YTD columns carry the report
                ' start date, fyStartDate is not moved back, and the Month condition is always
                ' written. The fetch loops test only for range 4, so every range 6 column, the
                ' budget ones included, is fetched by getData over its dateRanges entry.
                Case 6
                    Dim months As Array = CType(parms("Months"), Array)
                    fiscalYear = CType(parms("BudgetYear"), Integer)
                    If Not OverrideBlank(parms("FullFiscalYear"), False, "") Then
                        For Each m As ASObject In months
                            If m("l") = parms("BudgetMonth") Then
                                fiscalMonth = CType(m("k"), Integer)
                                Exit For
                            End If
                        Next
                    Else
                        fiscalMonth = -1
                    End If
                    If fiscalMonth > 0 Then
                        reportStartDate = New Date(fiscalYear, fiscalMonth, 1)
                        reportEndDate = reportStartDate.AddMonths(1).AddDays(-1)
                    Else
                        reportStartDate = New Date(fiscalYear, fyMonth, 1)
                        reportEndDate = reportStartDate.AddYears(1).AddDays(-1)
                    End If
                    budgetReport = True
                    spreadColumnCount = 2
                    column = New ColumnDefinition("Amount", "amount1", 2, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.GroupHeading = "Actual"
                    column.IsClickable = True
                    column.StartDate = reportStartDate
                    column.EndDate = reportEndDate
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("%", "pct1", 3, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.Width = 6
                    column.GroupHeading = "Actual"
                    column.IsClickable = False
                    column.StartDate = reportStartDate
                    column.EndDate = reportEndDate
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("Amount", "amount2", 4, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.GroupHeading = "Budget"
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("%", "pct2", 5, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.Width = 6
                    column.IsClickable = False
                    column.GroupHeading = "Budget"
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("Amount", "diff", 6, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.GroupHeading = "Difference"
                    columnDefinitions.Add(column)

                    column = New ColumnDefinition("%", "diffPct", 7, "n2", ColumnDefinition.GroupTotalOperation.NONE)
                    column.Width = 6
                    column.IsClickable = False
                    column.GroupHeading = "Difference"
                    columnDefinitions.Add(column)

                    If loadingBudgetYTD Then
                        spreadColumnCount = 4

                        column = New ColumnDefinition("Amount", "amount3", 8, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.GroupHeading = "Actual YTD"
                        column.IsClickable = True
                        column.StartDate = reportStartDate
                        column.EndDate = reportEndDate
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("%", "pct3", 9, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.Width = 6
                        column.GroupHeading = "Actual YTD"
                        column.IsClickable = False
                        column.StartDate = reportStartDate
                        column.EndDate = reportEndDate
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("Amount", "amount4", 10, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.GroupHeading = "Budget YTD"
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("%", "pct4", 11, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.Width = 6
                        column.IsClickable = False
                        column.GroupHeading = "Budget YTD"
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("Amount", "diff2", 12, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                        column.GroupHeading = "Difference"
                        columnDefinitions.Add(column)

                        column = New ColumnDefinition("%", "diffPct2", 13, "n2", ColumnDefinition.GroupTotalOperation.NONE)
                        column.Width = 6
                        column.IsClickable = False
                        column.GroupHeading = "Difference"
                        columnDefinitions.Add(column)

                        ' The YTD ranges for columns 3 and 4 start at the first fiscal month of
                        ' the BudgetYear, which is unchanged in this case.
                        fyStartDate = New Date(fiscalYear, fyMonth, 1)
                        dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                        dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                        dateRanges.Add(New Date() {fyStartDate, reportEndDate})
                        dateRanges.Add(New Date() {fyStartDate, reportEndDate})
                    Else
                        For i As Integer = 1 To spreadColumnCount
                            dateRanges.Add(New Date() {reportStartDate, reportEndDate})
                        Next
                    End If
                    addCondition("|35110|Type = Budget Comparison|", 100)
                    addCondition("|35111|Year = |" & fiscalYear.ToString, 100)
                    addCondition("|35112|Month = |" & parms("BudgetMonth"), 100)
                    addCondition("|35114|Budget = |" & parms("GLBudgetName"), 100)
                    If loadingBudgetYTD Then
                        addCondition("|35107|Include YTD|", 100)
                    End If

            End Select

            ' Location conditions appear only for the dimensions the company preference uses.
            ' Names sent separated by "|" are shown separated by commas, and a blank list reads
            ' All.
            If OverrideBlank(preferenceRow("UseGLCompany"), False, "") Then
                addCondition("|35116|Company = |" & String.Join(", ", OverrideBlank(parms("GLCompanyNames"), "All").Split("|")), 100)
            End If
            If OverrideBlank(preferenceRow("UseOffice"), False, "") Then
                addCondition("|35117|Office = |" & String.Join(", ", OverrideBlank(parms("OfficeNames"), "All").Split("|")), 100)
            End If
            If OverrideBlank(preferenceRow("UseClass"), False, "") Then
                addCondition("|35118|GL Class = |" & String.Join(", ", OverrideBlank(parms("ClassNames"), "All").Split("|")), 100)
            End If
            If OverrideBlank(preferenceRow("UseDepartment"), False, "") Then
                addCondition("|35119|Department = |" & String.Join(", ", OverrideBlank(parms("DepartmentNames"), "All").Split("|")), 100)
            End If
            ' These conditions only print the display options. The options themselves take effect
            ' in HideGLAccountNodes, CalculateDifference and SetColumnData.
            If hideSub Then
                addCondition("|35120|Hide Sub Accounts|", 100)
            End If
            If hideZero Then
                addCondition("|35121|Hide 0 Amounts|", 100)
            End If
            If sumSubTotals Then
                addCondition("|35122|Show Summary Acct Subtotals|", 100)
            End If
            ' accrualBasis is True for any nonzero Basis, so these three conditions follow the
            ' same choice that decided beginBalColumn.
            If accrualBasis Then
                addCondition("|35123|Accrual Basis|", 100)
            Else
                If cashBasisLegacy Then
                    addCondition("|35124|Cash Basis Legacy|", 100)
                Else
                    addCondition("|35125|Cash Basis|", 100)
                End If
            End If
            ' PctCalc 2 bases the percent columns on VALLELOR, and any other value bases them on
            ' revenue. The same test is passed to SetColumnData below.
            If OverrideBlank(parms("PctCalc"), 1, "") = 2 Then
                addCondition("|35126|% Column Based on VALLELOR|", 100)
            Else
                addCondition("|35127|% Column Based on Revenue|", 100)
            End If
            'padding for no location columns
            custColMatrixDRO = Nothing
            ' compCustColRowCount fixes the plain path at one report. The per-location path loops
            ' over the view rows instead.
            compCustColRowCount = 1
            ' One report per location. The view lists the rows for the chosen dimension and is
            ' filtered and checked for key 0 exactly as in column spreading. extraCondition keeps
            ' the dimension word for the label of the unassigned report.
            If oneReportPer > 0 Then
                sameKeySpecified = True
                custColMatrixDRO = getOneColumnPerList(oneReportPer).DefaultView
                Select Case oneReportPer
                    Case 1
                        extraCondition = "Company"
                        'company
                        If GLCompanyKeys.Length > 0 Then
                            custColMatrixDRO.RowFilter = "GLCompanyKey IN (" & GLCompanyKeys & ")"
                            If Array.FindIndex(GLCompanyKeys.Split(","), Function(s As String) s = "0") < 0 Then
                                sameKeySpecified = False
                            End If
                        End If
                    Case 2
                        extraCondition = "Office"
                        'office
                        If OfficeKeys.Length > 0 Then
                            custColMatrixDRO.RowFilter = "OfficeKey IN (" & OfficeKeys & ")"
                            If Array.FindIndex(OfficeKeys.Split(","), Function(s As String) s = "0") < 0 Then
                                sameKeySpecified = False
                            End If
                        End If
                    Case 3
                        extraCondition = "Class"
                        'class
                        If ClassKeys.Length > 0 Then
                            custColMatrixDRO.RowFilter = "ClassKey IN (" & ClassKeys & ")"
                            If Array.FindIndex(ClassKeys.Split(","), Function(s As String) s = "0") < 0 Then
                                sameKeySpecified = False
                            End If
                        End If
                    Case 4
                        extraCondition = "Department"
                        'department
                        If DepartmentKeys.Length > 0 Then
                            custColMatrixDRO.RowFilter = "DepartmentKey IN (" & DepartmentKeys & ")"
                            If Array.FindIndex(DepartmentKeys.Split(","), Function(s As String) s = "0") < 0 Then
                                sameKeySpecified = False
                            End If
                        End If
                End Select

                ' Each visible row produces one GLAccountReport with its own GLProfitAndLoss tree.
                ' All reports share the same columnDefinitions list and the same date ranges.
                For Each locationRow As DataRowView In custColMatrixDRO
                    Dim RowView As DataRow = locationRow.Row
                    Dim extraColCreated As Boolean = False

                    accounts = New GLAccountReport
                    accounts.GLCompanyKeys = OverrideBlank(parms("GLCompanyKeys"))
                    accounts.OfficeKeys = OverrideBlank(parms("OfficeKeys"))
                    accounts.ClassKeys = OverrideBlank(parms("ClassKeys"))
                    accounts.DepartmentKeys = OverrideBlank(parms("DepartmentKeys"))
                    If oneReportPer > 0 Then
                        ' The row's label and key are copied into the report and into the shared
                        ' key variable for that dimension. getBudget and getCustomLayoutData read
                        ' those variables, so they fetch only this location. After the loop, the
                        ' variable still holds the last row's key.
                        accounts.Label = CType(RowView("Label"), String)
                        Select Case oneReportPer
                            Case 1
                                accounts.GLCompanyKeys = RowView("GLCompanyKey")
                                GLCompanyKeys = accounts.GLCompanyKeys
                            Case 2
                                accounts.OfficeKeys = RowView("OfficeKey")
                                OfficeKeys = accounts.OfficeKeys
                            Case 3
                                accounts.ClassKeys = RowView("ClassKey")
                                ClassKeys = accounts.ClassKeys
                            Case 4
                                accounts.DepartmentKeys = RowView("DepartmentKey")
                                DepartmentKeys = accounts.DepartmentKeys
                        End Select
                    Else
                        accounts.Label = "Corporate P&L"
                    End If

                    ' Each report gets a fresh tree. The flags decide the beginning balance
                    ' column, whether GL account numbers are shown and whether multi-currency
                    ' handling applies.
                    profitAndLoss = New GLProfitAndLoss(GLProfitAndLoss.ProfitAndLossType.CORPORATE, companyKey, beginBalColumn, showGLAccountNumber, multiCurrency)

                    ' Range 5 loads every column from one table, so SetColumnData receives the
                    ' column count and True instead of a single column number.
                    If range = 5 Then
                        dt = getCustomLayoutData(columnDefinitions, range, CustomGLBudgetKey, GLCompanyKeys, OfficeKeys, ClassKeys, DepartmentKeys, accrualBasis, cashBasisLegacy, columnCounter, revalueRates, _
                                                      OverrideBlank(parms("LoadingBudgetYTD"), False, ""), runInGLCHome)
                        profitAndLoss.SetColumnData(spreadColumnCount, dt, True, sumSubTotals, OverrideBlank(parms("PctCalc"), 1, "") = 2)
                    Else
                        ' One fetch per data column, in order. Each result goes to SetColumnData
                        ' with its column number, sumSubTotals, and whether percents use the
                        ' PctCalc 2 basis.
                        For columnCounter = 1 To spreadColumnCount
                            ' Only range 4 fetches budgets; columns 2 and 4 are its Budget and
                            ' Budget YTD columns. Column 2 always asks for the period amount, and
                            ' column 4 passes the LoadingBudgetYTD flag.
                            If (range = 4) And ((columnCounter = 2) Or (columnCounter = 4)) Then
                                Dim newFiscalMonth As Integer
                                If fiscalMonth < 0 Then
                                    newFiscalMonth = -1
                                Else
                                    ' Converts the calendar month into its position in the fiscal
                                    ' year, counting the first fiscal month as 1. With
                                    ' firstFiscalMonth 4, April gives 4-4+1 = 1, December gives
                                    ' 12-4+1 = 9, and March gives 3-4+13 = 12.
                                    newFiscalMonth = fiscalMonth - firstFiscalMonth + IIf(fiscalMonth < firstFiscalMonth, 13, 1)
                                End If
                                If columnCounter = 2 Then
                                    dt = getBudget(GLCompanyKeys, OfficeKeys, ClassKeys, DepartmentKeys, newFiscalMonth, OverrideBlank(parms("GLBudgetKey"), 0, ""), OverrideBlank(parms("UseCashBasisAccountType"), 0, "") <> 0, False)
                                Else
                                    dt = getBudget(GLCompanyKeys, OfficeKeys, ClassKeys, DepartmentKeys, newFiscalMonth, OverrideBlank(parms("GLBudgetKey"), 0, ""), OverrideBlank(parms("UseCashBasisAccountType"), 0, "") <> 0, OverrideBlank(parms("LoadingBudgetYTD"), False, ""))
                                End If
                            Else
                                ' The temporary keys start as copies of the shared lists and may
                                ' be narrowed for this column only, so the shared variables stay
                                ' unchanged by the column lookup.
                                Dim tempGLCompanyKeys As String = GLCompanyKeys
                                Dim tempOfficeKeys As String = OfficeKeys
                                Dim tempClassKeys As String = ClassKeys
                                Dim tempDepartmentKeys As String = DepartmentKeys
                                ' Finds the definition whose Field is amountN for this column
                                ' number, and Exit For leaves column pointing at it. Its key then
                                ' replaces the filter for that dimension, though a Total column
                                ' keeps the given list when one was sent. This lookup relies on
                                ' Field names and spreadColumnCount having been numbered together
                                ' above.
                                If (range = 1) And (oneColumnPer > 0) Then
                                    For Each column In columnDefinitions
                                        If column.Field = "amount" & columnCounter.ToString Then
                                            Exit For
                                        End If
                                    Next
                                    Select Case oneColumnPer
                                        Case 1
                                            ' With key -1 and a list present, the whole list is
                                            ' used. Otherwise the column's own key becomes the
                                            ' filter, such as 0 for the unassigned column or a
                                            ' single location key.
                                            If column.GLCompanyKey = -1 And GLCompanyKeys.Length > 0 Then
                                                tempGLCompanyKeys = GLCompanyKeys
                                            Else
                                                tempGLCompanyKeys = column.GLCompanyKey.ToString
                                            End If
                                        Case 2
                                            If column.OfficeKey = -1 And OfficeKeys.Length > 0 Then
                                                tempOfficeKeys = OfficeKeys
                                            Else
                                                tempOfficeKeys = column.OfficeKey.ToString
                                            End If
                                        Case 3
                                            If column.ClassKey = -1 And ClassKeys.Length > 0 Then
                                                tempClassKeys = ClassKeys
                                            Else
                                                tempClassKeys = column.ClassKey.ToString
                                            End If
                                        Case 4
                                            If column.DepartmentKey = -1 And DepartmentKeys.Length > 0 Then
                                                tempDepartmentKeys = DepartmentKeys
                                            Else
                                                tempDepartmentKeys = column.DepartmentKey.ToString
                                            End If
                                    End Select
                                End If
                                ' In per-location reports, the report's own key overrides any
                                ' column key for that dimension. A column spread on the same
                                ' dimension is therefore fetched for the report's location.
                                Select Case oneReportPer
                                    Case 1
                                        tempGLCompanyKeys = accounts.GLCompanyKeys.ToString
                                    Case 2
                                        tempOfficeKeys = accounts.OfficeKeys.ToString
                                    Case 3
                                        tempClassKeys = accounts.ClassKeys.ToString
                                    Case 4
                                        tempDepartmentKeys = accounts.DepartmentKeys.ToString
                                End Select
                                ' Dates come from dateRanges at columnCounter - 1, not from the
                                ' column definition, which is why every branch adds its entries in
                                ' column order.
                                reportStartDate = CType(dateRanges(columnCounter - 1)(0), Date)
                                reportEndDate = CType(dateRanges(columnCounter - 1)(1), Date)
                                dt = getData(range, tempGLCompanyKeys, tempOfficeKeys, tempClassKeys, tempDepartmentKeys, reportStartDate, reportEndDate, accrualBasis, cashBasisLegacy, columnNumber, includeTranCount, revalueRates, runInGLCHome)
                            End If
                            profitAndLoss.SetColumnData(columnCounter, dt, False, sumSubTotals, OverrideBlank(parms("PctCalc"), 1, "") = 2)
                        Next
                    End If

                    ' Difference columns are computed from the loaded amounts only after all
                    ' columns are set.
                    If budgetReport Then
                        profitAndLoss.CalculateDifference(False, hideSub, sumSubTotals, loadingBudgetYTD)
                    End If

                    ' Hiding runs after every column and difference is loaded, so the sub-account,
                    ' zero-row and EBITDA choices act on the final figures.
                    profitAndLoss.HideGLAccountNodes(spreadColumnCount, hideSub, hideZero, showEBITDA)

                    ' The report keeps the filled account tree, the column count and the shared
                    ' column list that the response carries.
                    accounts.GridData = profitAndLoss.GLAccounts
                    accounts.NumColumns = spreadColumnCount
                    accounts.ColumnDefinitions = columnDefinitions
                    accountReports.Add(accounts)

                Next

                ' The unassigned report is added after the location reports, with key "0" for the
                ' chosen dimension; that key becomes the filter in every fetch for this report.
                ' The steps that follow repeat the per-location steps above.
                If sameKeySpecified Then
                    'If the same location was the only location selected for the companyAnd company filter was selected, default in a company report for each company selected
                    accounts = New GLAccountReport
                    accounts.GLCompanyKeys = OverrideBlank(parms("GLCompanyKeys"))
                    accounts.OfficeKeys = OverrideBlank(parms("OfficeKeys"))
                    accounts.ClassKeys = OverrideBlank(parms("ClassKeys"))
                    accounts.DepartmentKeys = OverrideBlank(parms("DepartmentKeys"))
                    accounts.Label = "No " & extraCondition & " Specified"
                    Select Case oneReportPer
                        Case 1
                            'Company
                            accounts.GLCompanyKeys = "0"
                            GLCompanyKeys = accounts.GLCompanyKeys
                        Case 2
                            'Office
                            accounts.OfficeKeys = "0"
                            OfficeKeys = accounts.OfficeKeys
                        Case 3
                            'Class
                            accounts.ClassKeys = "0"
                            ClassKeys = accounts.ClassKeys
                        Case 4
                            'Department
                            accounts.DepartmentKeys = "0"
                            DepartmentKeys = accounts.DepartmentKeys
                    End Select

                    profitAndLoss = New GLProfitAndLoss(GLProfitAndLoss.ProfitAndLossType.CORPORATE, companyKey, beginBalColumn, showGLAccountNumber, multiCurrency)

                    If range = 5 Then
                        dt = getCustomLayoutData(columnDefinitions, range, CustomGLBudgetKey, GLCompanyKeys, OfficeKeys, ClassKeys, DepartmentKeys, accrualBasis, cashBasisLegacy, columnCounter, revalueRates, _
                                                      OverrideBlank(parms("LoadingBudgetYTD"), False, ""), runInGLCHome)
                        profitAndLoss.SetColumnData(spreadColumnCount, dt, True, sumSubTotals, OverrideBlank(parms("PctCalc"), 1, "") = 2)
                    Else
                        For columnCounter = 1 To spreadColumnCount
                            ' These are the same fetch rules as in the loop above, now with the
                            ' dimension variable and the report key both set to "0".
                            If (range = 4) And ((columnCounter = 2) Or (columnCounter = 4)) Then
                                Dim newFiscalMonth As Integer
                                If fiscalMonth < 0 Then
                                    newFiscalMonth = -1
                                Else
                                    newFiscalMonth = fiscalMonth - firstFiscalMonth + IIf(fiscalMonth < firstFiscalMonth, 13, 1)
                                End If
                                If columnCounter = 2 Then
                                    dt = getBudget(GLCompanyKeys, OfficeKeys, ClassKeys, DepartmentKeys, newFiscalMonth, OverrideBlank(parms("GLBudgetKey"), 0, ""), OverrideBlank(parms("UseCashBasisAccountType"), 0, "") <> 0, False)
                                Else
                                    dt = getBudget(GLCompanyKeys, OfficeKeys, ClassKeys, DepartmentKeys, newFiscalMonth, OverrideBlank(parms("GLBudgetKey"), 0, ""), OverrideBlank(parms("UseCashBasisAccountType"), 0, "") <> 0, OverrideBlank(parms("LoadingBudgetYTD"), False, ""))
                                End If
                            Else
                                Dim tempGLCompanyKeys As String = GLCompanyKeys
                                Dim tempOfficeKeys As String = OfficeKeys
                                Dim tempClassKeys As String = ClassKeys
                                Dim tempDepartmentKeys As String = DepartmentKeys
                                If (range = 1) And (oneColumnPer > 0) Then
                                    For Each column In columnDefinitions
                                        If column.Field = "amount" & columnCounter.ToString Then
                                            Exit For
                                        End If
                                    Next
                                    Select Case oneColumnPer
                                        Case 1
                                            If column.GLCompanyKey = -1 And GLCompanyKeys.Length > 0 Then
                                                tempGLCompanyKeys = GLCompanyKeys
                                            Else
                                                tempGLCompanyKeys = column.GLCompanyKey.ToString
                                            End If
                                        Case 2
                                            If column.OfficeKey = -1 And OfficeKeys.Length > 0 Then
                                                tempOfficeKeys = OfficeKeys
                                            Else
                                                tempOfficeKeys = column.OfficeKey.ToString
                                            End If
                                        Case 3
                                            If column.ClassKey = -1 And ClassKeys.Length > 0 Then
                                                tempClassKeys = ClassKeys
                                            Else
                                                tempClassKeys = column.ClassKey.ToString
                                            End If
                                        Case 4
                                            If column.DepartmentKey = -1 And DepartmentKeys.Length > 0 Then
                                                tempDepartmentKeys = DepartmentKeys
                                            Else
                                                tempDepartmentKeys = column.DepartmentKey.ToString
                                            End If
                                    End Select
                                End If
                                Select Case oneReportPer
                                    Case 1
                                        tempGLCompanyKeys = accounts.GLCompanyKeys.ToString
                                    Case 2
                                        tempOfficeKeys = accounts.OfficeKeys.ToString
                                    Case 3
                                        tempClassKeys = accounts.ClassKeys.ToString
                                    Case 4
                                        tempDepartmentKeys = accounts.DepartmentKeys.ToString
                                End Select
                                reportStartDate = CType(dateRanges(columnCounter - 1)(0), Date)
                                reportEndDate = CType(dateRanges(columnCounter - 1)(1), Date)
                                dt = getData(range, tempGLCompanyKeys, tempOfficeKeys, tempClassKeys, tempDepartmentKeys, reportStartDate, reportEndDate, accrualBasis, cashBasisLegacy, columnNumber, includeTranCount, revalueRates, runInGLCHome)
                            End If
                            profitAndLoss.SetColumnData(columnCounter, dt, False, sumSubTotals, OverrideBlank(parms("PctCalc"), 1, "") = 2)
                        Next
                    End If

                    If budgetReport Then
                        profitAndLoss.CalculateDifference(False, hideSub, sumSubTotals, loadingBudgetYTD)
                    End If

                    profitAndLoss.HideGLAccountNodes(spreadColumnCount, hideSub, hideZero, showEBITDA)

                    accounts.GridData = profitAndLoss.GLAccounts
                    accounts.NumColumns = spreadColumnCount
                    accounts.ColumnDefinitions = columnDefinitions
                    accountReports.Add(accounts)

                End If
            Else
                ' Without per-location reports, a single report labelled Corporate P&L uses the
                ' selected lists unchanged. The oneReportPer Select Case inside matches no case on
                ' this path.
                For rep = 0 To compCustColRowCount - 1
                    accounts = New GLAccountReport
                    accounts.GLCompanyKeys = OverrideBlank(parms("GLCompanyKeys"))
                    accounts.OfficeKeys = OverrideBlank(parms("OfficeKeys"))
                    accounts.ClassKeys = OverrideBlank(parms("ClassKeys"))
                    accounts.DepartmentKeys = OverrideBlank(parms("DepartmentKeys"))
                    accounts.Label = "Corporate P&L"

                    profitAndLoss = New GLProfitAndLoss(GLProfitAndLoss.ProfitAndLossType.CORPORATE, companyKey, beginBalColumn, showGLAccountNumber, multiCurrency)

                    If range = 5 Then
                        dt = getCustomLayoutData(columnDefinitions, range, CustomGLBudgetKey, GLCompanyKeys, OfficeKeys, ClassKeys, DepartmentKeys, accrualBasis, cashBasisLegacy, columnCounter, revalueRates, _
                                                      OverrideBlank(parms("LoadingBudgetYTD"), False, ""), runInGLCHome)
                        profitAndLoss.SetColumnData(spreadColumnCount, dt, True, sumSubTotals, OverrideBlank(parms("PctCalc"), 1, "") = 2)
                    Else
                        For columnCounter = 1 To spreadColumnCount
                            If (range = 4) And ((columnCounter = 2) Or (columnCounter = 4)) Then
                                Dim newFiscalMonth As Integer
                                If fiscalMonth < 0 Then
                                    newFiscalMonth = -1
                                Else
                                    newFiscalMonth = fiscalMonth - firstFiscalMonth + IIf(fiscalMonth < firstFiscalMonth, 13, 1)
                                End If
                                If columnCounter = 2 Then
                                    dt = getBudget(GLCompanyKeys, OfficeKeys, ClassKeys, DepartmentKeys, newFiscalMonth, OverrideBlank(parms("GLBudgetKey"), 0, ""), OverrideBlank(parms("UseCashBasisAccountType"), 0, "") <> 0, False)
                                Else
                                    ' Column 4 passes the LoadingBudgetYTD flag to getBudget, as
                                    ' in the per-location loop, while column 2 always passes
                                    ' False.
                                    dt = getBudget(GLCompanyKeys, OfficeKeys, ClassKeys, DepartmentKeys, newFiscalMonth, OverrideBlank(parms("GLBudgetKey"), 0, ""), OverrideBlank(parms("UseCashBasisAccountType"), 0, "") <> 0, OverrideBlank(parms("LoadingBudgetYTD"), False, ""))
                                End If
                            Else
                                Dim tempGLCompanyKeys As String = GLCompanyKeys
                                Dim tempOfficeKeys As String = OfficeKeys
                                Dim tempClassKeys As String = ClassKeys
                                Dim tempDepartmentKeys As String = DepartmentKeys
                                If (range = 1) And (oneColumnPer > 0) Then
                                    For Each column In columnDefinitions
                                        If column.Field = "amount" & columnCounter.ToString Then
                                            Exit For
                                        End If
                                    Next
                                    Select Case oneColumnPer
                                        Case 1
                                            If column.GLCompanyKey = -1 And GLCompanyKeys.Length > 0 Then
                                                tempGLCompanyKeys = GLCompanyKeys
                                            Else
                                                tempGLCompanyKeys = column.GLCompanyKey.ToString
                                            End If
                                        Case 2
                                            If column.OfficeKey = -1 And OfficeKeys.Length > 0 Then
                                                tempOfficeKeys = OfficeKeys
                                            Else
                                                tempOfficeKeys = column.OfficeKey.ToString
                                            End If
                                        Case 3
                                            If column.ClassKey = -1 And ClassKeys.Length > 0 Then
                                                tempClassKeys = ClassKeys
                                            Else
                                                tempClassKeys = column.ClassKey.ToString
                                            End If
                                        Case 4
                                            If column.DepartmentKey = -1 And DepartmentKeys.Length > 0 Then
                                                tempDepartmentKeys = DepartmentKeys
                                            Else
                                                tempDepartmentKeys = column.DepartmentKey.ToString
                                            End If
                                    End Select
                                End If
                                Select Case oneReportPer
                                    Case 1
                                        tempGLCompanyKeys = accounts.GLCompanyKeys.ToString
                                    Case 2
                                        tempOfficeKeys = accounts.OfficeKeys.ToString
                                    Case 3
                                        tempClassKeys = accounts.ClassKeys.ToString
                                    Case 4
                                        tempDepartmentKeys = accounts.DepartmentKeys.ToString
                                End Select
                                reportStartDate = CType(dateRanges(columnCounter - 1)(0), Date)
                                reportEndDate = CType(dateRanges(columnCounter - 1)(1), Date)
                                ' Each column's data is fetched for its own date range and keys,
                                ' with the basis, revaluation and home-currency options shared by
                                ' all columns.
                                dt = getData(range, tempGLCompanyKeys, tempOfficeKeys, tempClassKeys, tempDepartmentKeys, reportStartDate, reportEndDate, accrualBasis, cashBasisLegacy, columnNumber, includeTranCount, revalueRates, runInGLCHome)
                            End If
                            profitAndLoss.SetColumnData(columnCounter, dt, False, sumSubTotals, OverrideBlank(parms("PctCalc"), 1, "") = 2)
                        Next
                    End If
                    If budgetReport Then
                        profitAndLoss.CalculateDifference(False, hideSub, sumSubTotals, loadingBudgetYTD)
                    End If
                    profitAndLoss.HideGLAccountNodes(spreadColumnCount, hideSub, hideZero, showEBITDA)
                    accounts.GridData = profitAndLoss.GLAccounts
                    accounts.NumColumns = spreadColumnCount
                    accounts.ColumnDefinitions = columnDefinitions
                    accountReports.Add(accounts)
                Next
            End If
            ' The response data gets the condition list and the list of reports, one per tab, and
            ' setResponse builds the returned object from it.
            data.Add("conditions", conditions)
            data.Add("tabParmsList", accountReports)
            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns null or empty input as it is. Otherwise each comma-separated part that is not
        ''' blank is parsed as a Long under the invariant culture and written back the same way. The
        ''' Integer style allows surrounding white space and a leading sign, so " 5, ,007" becomes
        ''' "5,7" and "-0" becomes "0". A part that is not an integer raises FormatException, and
        ''' one outside the Long range raises OverflowException, which ends getReport before any
        ''' filter is built.
        ''' </summary>
        Private Function NormalizeKeyList(ByVal keys As String) As String
            If String.IsNullOrEmpty(keys) Then Return keys
            Dim parsed As New System.Collections.Generic.List(Of String)
            For Each part As String In keys.Split(","c)
                If part.Trim().Length > 0 Then
                    parsed.Add(Long.Parse(part, System.Globalization.NumberStyles.Integer, System.Globalization.CultureInfo.InvariantCulture).ToString(System.Globalization.CultureInfo.InvariantCulture))
                End If
            Next
            ' Joining the parsed parts gives only integer text separated by commas, which is what
            ' the IN clauses and the "0" checks rely on. Input made only of blanks and commas,
            ' such as " , ", yields an empty string.
            Return String.Join(",", parsed)
        End Function

    End Class

End Namespace
