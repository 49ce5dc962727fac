''' <summary>The text a report prints to say which filters it ran with.</summary>
Public Class ConditionTextTests

    <Fact>
    Public Sub OpenEndedDateRangeNamesTheSideItKeeps()
        ' The report is built while a throwaway HttpContext is current, then the context is
        ' cleared so no later code inherits it.
        HttpContext.Current = New HttpContext(New HttpRequest("", "http://localhost/", ""), New HttpResponse(TextWriter.Null))
        Dim rpt As New GALTEVIO.Reports.DynamicReports.APAccruedOrder
        HttpContext.Current = Nothing
        ' With Between and only one side filled in, the text names the side that was given: a
        ' start alone gives "After/On" and an end alone gives "Before/On".
        Assert.StartsWith("After/On ", rpt.getDateRangeConditions(DateRangeValues.Between, "2024-03-05", "", -1))
        Assert.StartsWith("Before/On ", rpt.getDateRangeConditions(DateRangeValues.Between, "", "2024-03-05", -1))
    End Sub

End Class
