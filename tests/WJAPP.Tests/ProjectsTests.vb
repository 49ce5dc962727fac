''' <summary>Project billing worksheet actions, the schedule's blockout days and its recurring tasks.</summary>
Public Class ProjectsTests

    <Fact>
    Public Sub BillingMapsTheWorksheetActionsAndCostTypes()
        Dim billing As New Billing
        Assert.Equal(0, billing.convertAction("WriteOff"))
        Assert.Equal(5, billing.convertAction("Transfer"))
        Assert.Equal(8, billing.convertAction("transferDate"))
        ' The worksheet's WIP types and the project cost types map both ways; each names its table.
        For Each wipType In {"LABOR", "EXPRPT", "MISCCOST", "VOUCHER", "ORDER"}
            ' Each type round-trips from WIP type to cost type and back, and both spellings name
            ' the same table.
            Dim costType = billing.convertProjectCostsType(wipType)
            Assert.Equal(wipType, billing.convertWIPType(costType))
            Assert.Equal(billing.convertTypeToTableName(wipType), billing.convertTypeToTableName(costType))
        Next
        ' The cost-type name MiscExpense still maps to tMiscCost.
        Assert.Equal("tMiscCost", billing.convertTypeToTableName("MiscExpense"))
        ' An action the worksheet does not know stops the job before anything is written.
        Assert.Throws(Of InvalidCastException)(Function() billing.convertAction("archive"))
    End Sub

    <Fact>
    Public Sub BlockoutDaysAreKeyedAsTheScheduleReadsThemFromMonday()
        Dim rows = New Object() {
            New ASObject From {{"CalendarDate", "20240305"}, {"UserKey", -1}},
            New ASObject From {{"EventStart", #11/28/2024 9:00:00 AM#}, {"UserKey", 12}}}
        ' Rows with a CalendarDate and rows with an EventStart both end up keyed by date and then
        ' by the user key as text.
        Dim days = TaskUserHour.formatBlockoutDaysFromArray(rows)
        ' The date key has no leading zero on the month but keeps two digits for the day: 5 March
        ' 2024 gives 2024305, while 28 November gives 20241128.
        Assert.NotNull(days("2024305")("-1"))
        Assert.NotNull(days("20241128")("12"))
        ' Input that is already in this form comes back as the same object, unchanged.
        Assert.Same(days, TaskUserHour.formatBlockoutDaysFromArray(days))
        ' Sunday 10 March at 11 PM goes back to Monday 4 March with the time dropped; a Monday is
        ' its own previous Monday.
        Assert.Equal(#3/4/2024#, TaskUserHour.getPreviousMonday(#3/10/2024 11:00:00 PM#))
        Assert.Equal(#3/4/2024#, TaskUserHour.getPreviousMonday(#3/4/2024#))
    End Sub

    <Fact>
    Public Sub StaffDetailUpdateWithoutADetailItemIsSkipped()
        Dim traffic As New WJAPP.Modules.Project.Traffic With {.userKey = 7, .companyKey = 3, .isSynchronous = True}
        ' No detail item is sent, so nothing is updated and no errors come back.
        Dim response = traffic.updateStaffScheduleDetail(Request(New ASObject From {{"application", "WJAPP"}}))
        Assert.False(response.ContainsKey("errors"))
    End Sub

    <Fact>
    Public Sub RecurringTaskClosesEarlierOccurrencesAndStartsABlankPlanToday()
        ' Keys 1 to 7 are all 1, so every day of the week counts as a work day.
        Dim workDays As New ASObject From {{"1", 1}, {"2", 1}, {"3", 1}, {"4", 1}, {"5", 1}, {"6", 1}, {"7", 1}}
        Dim earlier As New ASObject From {{"RecurringOrder", 1}, {"PlanStart", #3/4/2024#}, {"PercComp", 50}}
        ' This is occurrence 2 of at most 2, with one earlier occurrence that started on 4 March
        ' and is 50% done.
        Dim task As New ASObject From {{"RecurringFreq", 1}, {"RecurringOrder", 2}, {"RecurringMax", 2}, {"recurringTasks", New Object() {earlier}}}
        Call New Schedule().validateRecurringTasks(task, workDays, New ASObject)
        Assert.Equal(100, CInt(earlier("PercComp")))
        ' The earlier occurrence is closed at 100%, and the task's PlanStart is set to today.
        Assert.Equal(Today, CDate(task("PlanStart")))
    End Sub

    <Fact>
    Public Sub SpecCopyWithNoSpecSelectedAsksForOne()
        ' An empty keys string means no spec was chosen, so the answer carries errors.
        Dim response = New Specs With {.userKey = 7, .companyKey = 3, .isSynchronous = True}.CopySpecs(Request(New ASObject From {{"keys", ""}, {"entityKey", 12}}))
        Assert.True(response.ContainsKey("errors"))
    End Sub

End Class
