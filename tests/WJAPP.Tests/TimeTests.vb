Imports WJAPP.Framework.CommonObjects

''' <summary>Time entry and timesheets (Time).</summary>
Public Class TimeTests

    ''' <summary>User 7 of company 3 with none of the timesheet rights; the rights are given, so no database is asked.</summary>
    Private Shared Function Handler() As Time
        Return New Time With {.userKey = 7, .companyKey = 3, .isSynchronous = True, .permissions = Without("billingusetimesheet", "billingeditanyone", "billingviewalltime", "billingviewusersiapprove", "billingeditusersiapprove")}
    End Function

    <Fact>
    Public Sub AnotherUsersTimesheetAndDeletedTimeAreRefused()
        Assert.True(CBool(Handler().getTimesheet(Request(New ASObject From {{"timesheetKey", 5}}))("accessDenied")))
        Dim week As New ASObject From {{"UserKey", 12}, {"ForWeek", 1}, {"StartDate", #3/4/2024#}, {"EndDate", #3/10/2024#}}
        Assert.True(CBool(Handler().getDeletedTime(Request(week))("accessDenied")))
    End Sub

    <Fact>
    Public Sub JobLineWithHoursAndBlankRateLevelIsOneGridRow()
        ' Time on Tuesday for project 12, task 5 with no rate level, and the same task among the user's tasks.
        Dim entry As New ASObject From {{"ProjectKey", 12}, {"TaskKey", 5}, {"WorkDate", #3/5/2024#}, {"ActualHours", 2.5}}
        Dim task As New ASObject From {{"ProjectKey", 12}, {"TaskKey", 5}}
        Dim listType = GetType(Time).GetNestedType("TimeEntryList", Reflection.BindingFlags.NonPublic)
        Dim list = Activator.CreateInstance(listType, New Object() {New Object() {entry}, #3/4/2024#, #3/10/2024#, True, New Hashtable, False, False})
        listType.GetMethod("addUserTasks").Invoke(list, New Object() {New Object() {task}})
        Dim rows = CType(listType.GetMethod("toArray").Invoke(list, Nothing), Array)
        Assert.Equal(1, rows.Length)
        Assert.Equal(2.5, CDbl(CType(rows(0), ASObject)("H1")))
    End Sub

End Class
