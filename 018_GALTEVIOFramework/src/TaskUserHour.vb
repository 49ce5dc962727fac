''' <summary>
''' Planned hours of task assignments spread over days ("buckets"). The spreading itself is done
''' by the database procedures, as for the rest of the schedule.
''' </summary>
Public Class TaskUserHour

    Private ReadOnly application As String
    Private ReadOnly companyKey As Long
    Private ReadOnly userKey As Long
    Private ReadOnly connectionString As String

    Public Sub New(ByVal application As String, ByVal companyKey As Long, ByVal userKey As Long, Optional ByVal connectionString As String = "")
        Me.application = application
        Me.companyKey = companyKey
        Me.userKey = userKey
        Me.connectionString = connectionString
    End Sub

    ''' <summary>
    ''' Rebuilds the day buckets of every assignment of the project.
    ''' </summary>
    Public Shared Sub recalcProjectBuckets(ByVal projectKey As Long, ByVal companyKey As Long, ByVal userKey As Long, ByVal forceRecalc As Boolean, ByVal planningProject As Boolean, ByVal application As String)
        Dim u As New Utilities
        Dim d As New DAL
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey, 0, 0)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@ForceRecalc", u.BoolToDB(forceRecalc), 0, 0)
        d.AddParameter("@PlanningProject", u.BoolToDB(planningProject), 0, 0)
        d.ExecNonQuery("sptTaskUserHourRecalcProject")
    End Sub

    ''' <summary>
    ''' Puts the assignment's current day buckets into assignment("buckets") (rows from today on
    ''' when futureOnly is set).
    ''' </summary>
    Public Shared Sub loadForAssignment(ByVal assignment As Object, ByVal loadBuckets As Boolean, ByVal futureOnly As Boolean, ByVal connectionString As String,
                                        Optional ByVal startDate As Object = Nothing, Optional ByVal endDate As Object = Nothing, Optional ByVal application As String = "",
                                        Optional ByVal today As Date = Nothing)
        If Not loadBuckets Then Return
        Dim u As New Utilities
        Dim d As New DAL
        d.RemoveParameters(False)
        d.AddParameter("@TaskUserKey", u.OverrideBlank(assignment("TaskUserKey"), 0L, ""), 0, 0)
        d.AddParameter("@StartDate", u.DBDateValue(If(futureOnly AndAlso today <> Nothing, CObj(today), startDate)), 0, 0)
        d.AddParameter("@EndDate", u.DBDateValue(endDate), 0, 0)
        assignment("buckets") = u.getArrayFromDataTable(d.ExecuteDataTable("sptTaskUserHourGetForAssignment"))
    End Sub

    ''' <summary>
    ''' Today's date in the company's time zone (the timeZoneIndex given, else the company's,
    ''' else 35), as ScheduleMgr reckons it.
    ''' </summary>
    Public Shared Function getCompanyToday(ByVal companyKey As Long, Optional ByVal connectionString As String = "", Optional ByVal timeZoneIndex As Integer = -1) As Date
        Dim u As New Utilities
        If timeZoneIndex < 0 Then
            timeZoneIndex = 35
            Dim d As New DAL
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            Dim dr As DataRow = d.ExecuteDataRow("sptCompanyGet")
            If dr IsNot Nothing Then timeZoneIndex = u.OverrideNull(dr("TimeZoneIndex"), 35)
        End If
        Return u.ToLocalTime(Now.ToUniversalTime(), timeZoneIndex).Date
    End Function

    ''' <summary>
    ''' The day buckets from today on of every assignment in the list, one flat list; each bucket
    ''' row carries its TaskUserKey.
    ''' </summary>
    Public Shared Function loadBucketListForTaskUserList(ByVal taskUsers As Array, ByVal keyField As String, ByVal connectionString As String, ByVal today As Date) As Array
        Dim u As New Utilities
        Dim buckets As New ArrayList
        Dim done As New HashSet(Of Long)
        For Each taskUser As Object In taskUsers
            Dim taskUserKey As Long = u.OverrideBlank(taskUser(keyField), 0L, "")
            If taskUserKey = 0 OrElse Not done.Add(taskUserKey) Then Continue For
            Dim assignment As New ASObject
            assignment("TaskUserKey") = taskUserKey
            loadForAssignment(assignment, True, True, connectionString, Nothing, Nothing, "", today)
            buckets.AddRange(CType(assignment("buckets"), Array))
        Next
        Return buckets.ToArray()
    End Function

    ''' <summary>
    ''' Spreads the assignment's hours again over the task's planned dates.
    ''' </summary>
    Public Sub recalcBucketRow(ByVal assignment As Object, ByVal planStart As Object, ByVal planComplete As Object, ByVal planDuration As Double)
        Dim u As New Utilities
        Dim d As New DAL
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@TaskUserKey", u.OverrideBlank(assignment("TaskUserKey"), 0L, ""), 0, 0)
        d.AddParameter("@PlanStart", u.DBDateValue(planStart), 0, 0)
        d.AddParameter("@PlanComplete", u.DBDateValue(planComplete), 0, 0)
        d.AddParameter("@PlanDuration", planDuration, 0, 0)
        d.AddParameter("@Application", application, 0, 0)
        d.ExecNonQuery("sptTaskUserHourRecalcAssignment")
    End Sub

End Class
