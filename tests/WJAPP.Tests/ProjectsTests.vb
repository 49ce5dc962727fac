''' <summary>Project billing worksheet actions and the schedule's blockout days.</summary>
Public Class ProjectsTests

    <Fact>
    Public Sub BillingMapsTheWorksheetActionsAndCostTypes()
        Dim billing As New Billing
        Assert.Equal(0, billing.convertAction("WriteOff"))
        Assert.Equal(5, billing.convertAction("Transfer"))
        Assert.Equal(8, billing.convertAction("transferDate"))
        ' The worksheet's WIP types and the project cost types map both ways; each names its table.
        For Each wipType In {"LABOR", "EXPRPT", "MISCCOST", "VOUCHER", "ORDER"}
            Dim costType = billing.convertProjectCostsType(wipType)
            Assert.Equal(wipType, billing.convertWIPType(costType))
            Assert.Equal(billing.convertTypeToTableName(wipType), billing.convertTypeToTableName(costType))
        Next
        Assert.Equal("tMiscCost", billing.convertTypeToTableName("MiscExpense"))
        ' An action the worksheet does not know stops the job before anything is written.
        Assert.Throws(Of InvalidCastException)(Function() billing.convertAction("archive"))
    End Sub

    <Fact>
    Public Sub BlockoutDaysAreKeyedAsTheScheduleReadsThemFromMonday()
        Dim rows = New Object() {
            New ASObject From {{"CalendarDate", "20240305"}, {"UserKey", -1}},
            New ASObject From {{"EventStart", #11/28/2024 9:00:00 AM#}, {"UserKey", 12}}}
        Dim days = TaskUserHour.formatBlockoutDaysFromArray(rows)
        Assert.NotNull(days("2024305")("-1"))
        Assert.NotNull(days("20241128")("12"))
        Assert.Same(days, TaskUserHour.formatBlockoutDaysFromArray(days))
        Assert.Equal(#3/4/2024#, TaskUserHour.getPreviousMonday(#3/10/2024 11:00:00 PM#))
        Assert.Equal(#3/4/2024#, TaskUserHour.getPreviousMonday(#3/4/2024#))
    End Sub

    <Fact>
    Public Sub StaffDetailUpdateWithoutADetailItemIsSkipped()
        Dim traffic As New WJAPP.Modules.Project.Traffic With {.userKey = 7, .companyKey = 3, .isSynchronous = True}
        Dim response = traffic.updateStaffScheduleDetail(New ASObject From {{"parameters", New ASObject From {{"application", "WJAPP"}}}, {"authentication", ""}})
        Assert.False(response.ContainsKey("errors"))
    End Sub

End Class
