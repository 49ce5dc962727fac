''' <summary>The work-day calendar (DayMgr) that task dates are moved with.</summary>
Public Class DayMgrTests

    <Fact>
    Public Sub NextWorkDateIsFoundWhenNoProjectIsLoaded()
        ' With all three arguments zero no project is loaded. The search runs on a pool task so
        ' that a search that never ends fails after ten seconds instead of hanging the run.
        Dim days As New WJAPP.Modules.Common.DayMgr(0, 0, 0)
        Dim search = Threading.Tasks.Task.Run(Function() days.FindNextWorkDate(#3/15/2024#, 1))
        Assert.True(search.Wait(10000), "FindNextWorkDate did not return")
        ' 15 March 2024 is a Friday, so one work day on lands on Monday the 18th, with the weekend
        ' skipped.
        Assert.Equal(#3/18/2024#, CDate(search.Result))
    End Sub

    <Fact>
    Public Sub CompanyBlockoutIsReadYearMonthDayUnderADayFirstCulture()
        Dim culture = Threading.Thread.CurrentThread.CurrentCulture
        ' Under a day-first culture, the yyyyMMdd CalendarDate below must still be read as year,
        ' month, day.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            Dim days As New WJAPP.Modules.Common.DayMgr()
            days.LoadIdleDays(0, True, New Object() {New Hashtable From {{"CalendarDate", "20240315"}, {"UserKey", -1}}})
            ' Only the blocked date stops being a work day; the day before is still one.
            Assert.False(days.IsWorkDay(#3/15/2024#, True, False, False))
            Assert.True(days.IsWorkDay(#3/14/2024#, True, False, False))
        Finally
            ' The culture is restored in Finally so that it does not reach other tests on this
            ' thread.
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
    End Sub

End Class
