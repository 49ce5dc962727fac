''' <summary>A report layout run through the ActiveReports stand-in over a table the test builds.</summary>
Public Class LayoutTests

    ''' <summary>
    ''' Order 1 has two premium rows and order 2 has one, so grouping on PurchaseOrderKey gives one
    ''' group of two rows and one group of one.
    ''' </summary>
    Private Shared Function Premiums() As DataTable
        Dim t As New DataTable
        t.Columns.Add("PurchaseOrderKey", GetType(Integer))
        t.Columns.Add("PremiumID", GetType(String))
        t.Columns.Add("GrossAmount", GetType(Decimal))
        t.Columns.Add("TotalCost", GetType(Decimal))
        t.Rows.Add(1, "Cover", 10D, 8D)
        t.Rows.Add(1, "Insert", 5D, 4D)
        t.Rows.Add(2, "Gatefold", 7D, 6D)
        Return t
    End Function

    ''' <summary>
    ''' Each printed row becomes its cells joined by "|", page after page, so a test can compare
    ''' whole lines.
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
    Public Sub PremiumsPrintEachRowAndSubtotalEachOrder()
        Dim rpt As New rptMediaInsertionOrderPremium With {.premiumCount = 3, .DataSource = Premiums()}
        rpt.Run()
        Dim lines = Printed(rpt)
        ' Each order's rows are followed by its subtotal: 10 + 5 = 15 gross and 8 + 4 = 12 cost
        ' for order 1, then 7 and 6 for order 2.
        Assert.Equal(New String() {"Cover|10|8", "Insert|5|4", "15|12", "Gatefold|7|6", "7|6"}, lines.ToArray())
    End Sub

    <Fact>
    Public Sub SinglePremiumHidesTheSubtotals()
        Dim rpt As New rptMediaInsertionOrderPremium With {.premiumCount = 1, .DataSource = Premiums()}
        rpt.Run()
        ' With premiumCount 1 the same detail rows print, but no subtotal lines.
        Assert.Equal(New String() {"Cover|10|8", "Insert|5|4", "Gatefold|7|6"}, Printed(rpt).ToArray())
    End Sub

    <Fact>
    Public Sub DiscrepancyLineListsItsPaidNetAndGrossInvoices()
        Dim lines As New DataTable
        lines.Columns.Add("PurchaseOrderDetailKey", GetType(Integer))
        lines.Columns.Add("PurchaseOrderNumber", GetType(String))
        lines.Rows.Add(7, "PO7")
        Dim invoices As New DataTable
        For Each c In {"PurchaseOrderDetailKey", "InvoiceType", "Paid"}
            invoices.Columns.Add(c, GetType(Integer))
        Next
        invoices.Columns.Add("InvoiceNumber", GetType(String))
        ' Only invoices whose PurchaseOrderDetailKey matches the line's key (7) are listed, so N2
        ' under key 8 is left out. The paid invoice gets the "pd. " prefix.
        invoices.Rows.Add(7, 1, 1, "N1")
        invoices.Rows.Add(7, 0, 0, "G1")
        invoices.Rows.Add(8, 1, 0, "N2")
        Dim rpt As New rptMediaDiscrpency With {.DataSource = lines, .mdvInvoices = invoices.DefaultView, .sGroupBy1 = "", .sGroupBy2 = "", .sGroupBy3 = ""}
        rpt.Run()
        ' The InvoiceType 1 invoice prints in an earlier column than the InvoiceType 0 one, and
        ' the unpaid G1 follows a single space.
        Assert.Contains("PO7||||||pd. N1|||| G1||||||", Printed(rpt))
    End Sub

    <Fact>
    Public Sub FormDetailLaysOutEachFormByItsOwnLevel()
        Dim t As New DataTable
        For Each c In {"WorkingLevel", "FormType", "Priority"}
            t.Columns.Add(c, GetType(Integer))
        Next
        For Each c In {"Subject", "ClientProject", "TaskName", "FormName"}
            t.Columns.Add(c, GetType(String))
        Next
        ' The level 2 row prints its project, its task and priority 1 as "High". The level 1 row
        ' prints its subject but not its project or task, and priority 3 as "Low".
        t.Rows.Add(2, 1, 1, "S1", "P1", "T1", "F")
        t.Rows.Add(1, 1, 3, "S2", "P2", "T2", "F")
        Dim rpt As New GALTEVIO.Modules.Reports.SourceFiles.rptFormDetail With {.DataSource = t}
        rpt.Run()
        Dim lines = Printed(rpt)
        Assert.Contains(lines, Function(l) l.Contains("P1") AndAlso l.Contains("T1") AndAlso l.Contains("High"))
        Assert.Contains(lines, Function(l) l.Contains("S2") AndAlso Not l.Contains("P2") AndAlso Not l.Contains("T2") AndAlso l.Contains("Low"))
    End Sub

    <Fact>
    Public Sub RecapRowWithoutBaseOrPlanDateShowsNoDataNotThePreviousRowsResult()
        Dim t As New DataTable
        For Each c In {"EstLabor", "ApprovedCOLabor", "TaskActualLabor", "EstHours", "ApprovedCOHours", "TaskActualHours", "TaskType", "TrackBudget"}
            t.Columns.Add(c, GetType(Integer))
        Next
        For Each c In {"TaskFullName", "ActComplete", "BaseComplete", "PlanComplete"}
            t.Columns.Add(c, GetType(String))
        Next
        ' T1 has no base date, so it is judged against its plan date, which is two days before it
        ' finished. T2 has neither date.
        t.Rows.Add(10, 0, 10, 5, 0, 5, 0, 1, "T1", "2024-03-10", "", "2024-03-08")
        t.Rows.Add(10, 0, 10, 5, 0, 5, 0, 1, "T2", "2024-03-10", "", "")
        Dim rpt As New rptProjectRecapAnalysis With {.DataSource = t}
        rpt.Run()
        Dim lines = Printed(rpt)
        Assert.Contains(lines, Function(l) l.EndsWith("|T1") AndAlso l.Contains("2 Days Late (Plan)"))
        ' T2 must show NO DATA rather than carry over T1's "Late" result; the task name is the
        ' row's last cell.
        Assert.Contains(lines, Function(l) l.EndsWith("|T2") AndAlso l.Contains("NO DATA") AndAlso Not l.Contains("Late"))
    End Sub

End Class
