''' <summary>Totals, ratios and periods the statements and summary reports print, run through the ActiveReports stand-in.</summary>
Public Class ReportTotalsTests

    ''' <summary>
    ''' Each printed row becomes its cells joined by "|", page after page.
    ''' </summary>
    Private Shared Function Printed(rpt As GrapeCity.ActiveReports.SectionReport) As List(Of String)
        Dim lines As New List(Of String)
        For Each p As GrapeCity.ActiveReports.Document.Section.Page In rpt.Document.Pages
            For Each row As String() In p.Rows
                lines.Add(String.Join("|", row))
            Next
        Next
        Return lines
    End Function

    <Fact>
    Public Sub CashFlowSectionWithOnlyAPlaceholderTotalsZero()
        Dim t As New DataTable
        t.Columns.Add("AccountNumber", GetType(String))
        t.Columns.Add("AccountName", GetType(String))
        For Each c In {"MajorGroup", "DisplayLevel", "Rollup"}
            t.Columns.Add(c, GetType(Integer))
        Next
        t.Columns.Add("PeriodAmount", GetType(Decimal))
        t.Rows.Add("100", "Receivables", 1, 0, 0, 40D)
        ' The zero-amount "dummy" row is the only entry in major group 2, so that section prints
        ' but sums to 0.
        t.Rows.Add("dummy", "", 2, 0, 0, 0D)
        Dim rpt As New rptGLStatementCashflow With {.DataSource = t}
        ' Net income and ending cash are fixed before Run, so the statement's other lines have
        ' values to print.
        rpt.txtNetIncome.Value = 60
        rpt.txtCashEnd.Value = 500
        For Each c In rpt.Sections("Detail").Controls.OfType(Of GrapeCity.ActiveReports.SectionReportModel.TextBox)()
            c.Font = New Drawing.Font("Arial", 7)
        Next
        rpt.Run()
        Assert.Contains("Net cash provided by Investing Activities|0", Printed(rpt))
    End Sub

    <Fact>
    Public Sub LedgerRowsWithoutAccountKeepARunningBalance()
        Dim t As New DataTable
        t.Columns.Add("GLAccountKey", GetType(Integer))
        For Each c In {"StartingBal", "Amount", "Debit", "Credit"}
            t.Columns.Add(c, GetType(Decimal))
        Next
        t.Columns.Add("Reference", GetType(String))
        ' Both rows have no account, and the balance runs on from one row to the next starting
        ' from 100.
        t.Rows.Add(DBNull.Value, 100D, 25D, 25D, 0D, "r1")
        t.Rows.Add(DBNull.Value, 100D, -10D, 0D, 10D, "r2")
        Dim rpt As New rptGLGeneralLedger With {.DataSource = t}
        rpt.Run()
        ' The balance is 100 + 25 = 125 after r1, then 125 − 10 = 115 after r2, printed with debit
        ' 0 and credit 10.
        Assert.Contains("||r2|||-10|115|0|10", Printed(rpt))
    End Sub

    <Fact>
    Public Sub GrandTotalAllocationDividesChargeableHoursByPlannedAvailableHours()
        Dim t As New DataTable
        For Each c In {"CurHoursBillable", "CurHoursPlanBillable", "CurHoursTotal", "CurHoursPlanAvailable", "PrevHoursBillable", "PrevHoursPlanBillable", "PrevHoursTotal", "PrevHoursPlanAvailable"}
            t.Columns.Add(c, GetType(Double))
        Next
        ' The row ratios are 30 / 60 = 0.5 and 10 / 40 = 0.25; adding them would give 0.75 and
        ' averaging them 0.375.
        t.Rows.Add(30, 40, 50, 60, 0, 0, 0, 0)
        t.Rows.Add(10, 10, 10, 40, 0, 0, 0, 0)
        Dim rpt As New meldeVioChargeability With {.DataSource = t}
        rpt.Run()
        ' The rows print 30 / 60 and 10 / 40; the grand total is 40 chargeable of 100 available.
        Dim footer = Printed(rpt).Single(Function(l) l.Contains("|60|100|"))
        Assert.Equal("0.4", footer.Split("|"c)(0))
    End Sub

    <Fact>
    Public Sub TotalPlanPercentDividesTheSummedHours()
        Dim t As New DataTable
        For Each c In {"HoursPlanBillable", "HoursPlanAvailable", "DollarsPlanBillable", "DollarsBilled", "DollarsUnbilled", "DollarsWriteOff"}
            t.Columns.Add(c, GetType(Double))
        Next
        ' Planned billable hours sum to 10 + 30 = 40, and planned available hours to 20 + 40 = 60.
        t.Rows.Add(10, 20, 100, 50, 0, 0)
        t.Rows.Add(30, 40, 100, 50, 0, 0)
        Dim rpt As New rptBillableDollarSummary With {.DataSource = t}
        rpt.Run()
        Dim pages = rpt.Document.Pages
        ' The report footer is printed on the last page.
        Dim rows = pages(pages.Count - 1).Rows
        ' The report footer, above the page footer: 40 of 60 hours is 66.7%; the last row alone
        ' would give 75.0%.
        Assert.Contains("66.7%", rows(rows.Count - 2))
    End Sub

    <Fact>
    Public Sub BudgetColumnsReadFiscalPeriodsForAJulyFiscalYear()
        Dim pl As New FinancialCorporatePL
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        ' firstFiscalMonth is private and is set to 7 by reflection, so July counts as fiscal
        ' period 1.
        GetType(FinancialCorporatePL).GetField("firstFiscalMonth", flags).SetValue(pl, 7)
        ' calcBudgetMonths returns the fiscal period numbers to read as an array, which is cast to
        ' Integer for comparison.
        Dim calc = GetType(FinancialCorporatePL).GetMethod("calcBudgetMonths", flags)
        ' Year to date through September is July to September, fiscal periods 1 to 3.
        Assert.Equal({1, 2, 3}, CType(calc.Invoke(pl, {9, 0, "ytd", 0, 0}), Array).Cast(Of Integer))
        ' The month before July is June, the last fiscal period.
        Assert.Equal({12}, CType(calc.Invoke(pl, {7, 0, "month", -1, -1}), Array).Cast(Of Integer))
    End Sub

    <Fact>
    Public Sub WipPostingFooterTotalsOnlyItsOwnTransaction()
        Dim t As New DataTable
        t.Columns.Add("TransactionKey", GetType(Integer))
        t.Columns.Add("SrcAmount", GetType(Decimal))
        ' Transaction 1 totals 10 + 20 = 30, and transaction 2 totals 5.
        t.Rows.Add(1, 10D)
        t.Rows.Add(1, 20D)
        t.Rows.Add(2, 5D)
        Dim rpt As New rptWIPPost With {.DataSource = t}
        rpt.Run()
        ' Both transactions share the page; the second footer totals its own 5, not the page's 35.
        Assert.Contains("5", Printed(rpt))
    End Sub

    <Fact>
    Public Sub ReconciliationRowWithoutBilledAmountStillPrints()
        Dim t As New DataTable
        t.Columns.Add("ProjectKey", GetType(Integer))
        t.Columns.Add("InvoiceNumber", GetType(String))
        For Each c In {"BilledAmount", "ActLaborGross", "ActExpenses"}
            t.Columns.Add(c, GetType(Decimal))
        Next
        ' The row's BilledAmount is DBNull.
        t.Rows.Add(1, "I1", DBNull.Value, 100D, 0D)
        Dim rpt As New rptProjectReconciliationSummary With {.DataSource = t}
        rpt.Run()
        ' The row is found by its invoice number.
        Assert.Contains(Printed(rpt), Function(l) l.Contains("I1"))
    End Sub

End Class
