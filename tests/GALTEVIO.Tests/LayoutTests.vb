Imports GALTEVIO.Reports.StandardReports

''' <summary>A report layout run through the ActiveReports stand-in over a table the test builds.</summary>
Public Class LayoutTests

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
        Assert.Equal(New String() {"Cover|10|8", "Insert|5|4", "15|12", "Gatefold|7|6", "7|6"}, lines.ToArray())
    End Sub

    <Fact>
    Public Sub SinglePremiumHidesTheSubtotals()
        Dim rpt As New rptMediaInsertionOrderPremium With {.premiumCount = 1, .DataSource = Premiums()}
        rpt.Run()
        Assert.Equal(New String() {"Cover|10|8", "Insert|5|4", "Gatefold|7|6"}, Printed(rpt).ToArray())
    End Sub

End Class
