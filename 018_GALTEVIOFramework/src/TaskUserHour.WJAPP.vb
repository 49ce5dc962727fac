''' <summary>
''' TaskUserHour members the WJAPP schedule, traffic and resource screens (016) call: blockout days,
''' the Monday cutoff, buckets taken from lists the caller already read, and saving the buckets of
''' the assignments the client edited. Blockout days are keyed by date (year, month, two-digit day:
''' 2024305 is 5 March 2024) and then by the UserKey of the blockout as a string.
''' </summary>
Partial Public Class TaskUserHour

    Private ReadOnly assignments As Array
    Private ReadOnly batch As New List(Of Object())
    Private ReadOnly taskBatch As New List(Of Object())

    Public blockoutDays As ASObject
    ''' <summary>When set, recalcBucketRow(..., True) holds the rows until saveBatch.</summary>
    Public useBatchSave As Boolean
    Public dsRecalcData As DataSet

    ''' <summary>The blockout days sent by the client (rows or already keyed), else the company's.</summary>
    Public Sub New(ByVal application As String, ByVal companyKey As Long, ByVal userKey As Long, ByVal connectionString As String, ByVal blockoutDays As Object)
        Me.New(application, companyKey, userKey, connectionString)
        Me.blockoutDays = If(blockoutDays Is Nothing, getBlockoutDays(companyKey, userKey), formatBlockoutDaysFromArray(blockoutDays))
    End Sub

    Public Sub New(ByVal application As String, ByVal assignments As Array, ByVal companyKey As Long, ByVal userKey As Long)
        Me.New(application, companyKey, userKey, "")
        Me.assignments = assignments
    End Sub

    ''' <summary>One assignment with its bucket slots as the client edited them.</summary>
    Public Sub New(ByVal application As String, ByVal assignment As ASObject, ByVal buckets As Array, ByVal companyKey As Long, ByVal userKey As Long)
        Me.New(application, companyKey, userKey, "")
        If buckets IsNot Nothing Then assignment("buckets") = buckets
        Me.assignments = New Object() {assignment}
    End Sub

    ''' <summary>The Monday of the week holding the date (the date itself on a Monday).</summary>
    Public Shared Function getPreviousMonday(ByVal value As Date) As Date
        Return value.Date.AddDays(-((CInt(value.DayOfWeek) + 6) Mod 7))
    End Function

    Private Shared Function dateKey(ByVal value As Date) As String
        Return value.Year & value.Month & value.Day.ToString("00")
    End Function

    ''' <summary>
    ''' Blockout rows (CalendarDate yyyyMMdd, else EventStart, and UserKey) keyed by date and user;
    ''' a list already keyed is returned as it is.
    ''' </summary>
    Public Shared Function formatBlockoutDaysFromArray(ByVal rows As Object) As ASObject
        If TypeOf rows Is ASObject Then Return rows
        Dim u As New Utilities
        Dim result As New ASObject
        If rows Is Nothing Then Return result
        For Each row As Object In rows
            Dim day As Date
            Dim calendarDate As String = u.OverrideBlank(row("CalendarDate"))
            If Not Date.TryParseExact(calendarDate, "yyyyMMdd", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, day) Then
                If Not IsDate(row("EventStart")) Then Continue For
                day = CDate(row("EventStart"))
            End If
            Dim key As String = dateKey(day)
            If result(key) Is Nothing Then result(key) = New ASObject
            result(key)(u.OverrideBlank(row("UserKey"), 0L, "").ToString) = row
        Next
        Return result
    End Function

    ''' <summary>The company's blockout days from the blockout cache ListManager reads.</summary>
    Public Shared Function getBlockoutDays(ByVal companyKey As Long, ByVal userKey As Long) As ASObject
        Dim u As New Utilities
        Dim d As New DAL
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@CompanyOnly", 0)
        d.AddParameter("@Application", "TaskUserHour")
        Dim dr As DataRow = d.ExecuteDataRow("sptBlockoutCacheGet")
        If dr Is Nothing OrElse d.ReturnValue < -1 Then Return New ASObject
        Dim data As String = u.OverrideNull(dr("BlockoutData"))
        If data.Length = 0 Then Return New ASObject
        Return formatBlockoutDaysFromArray(New WJsonSerializer().DeserializeArray(data))
    End Function

    ''' <summary>True when the assignment holds no buckets, so they must be spread again.</summary>
    Public Shared Function recalcRequired(ByVal assignment As Object) As Boolean
        Dim buckets As Array = TryCast(assignment("buckets"), Array)
        Return buckets Is Nothing OrElse buckets.Length = 0
    End Function

    ''' <summary>Buckets up to the end of the month of tomorrow (eom) or all, from tomorrow on.</summary>
    Public Shared Sub loadForAssignment(ByVal assignment As Object, ByVal loadBuckets As Boolean, ByVal eom As Boolean, ByVal tomorrow As Date)
        Dim endDate As Object = Nothing
        If eom Then endDate = New Date(tomorrow.Year, tomorrow.Month, 1).AddMonths(1).AddDays(-1)
        loadForAssignment(assignment, loadBuckets, True, "", Nothing, endDate, "", tomorrow)
    End Sub

    ''' <summary>The project's stored buckets by TaskUserKey: each entry holds "buckets" and "hours".</summary>
    Public Shared Function getBucketsForProject(ByVal projectKey As Long, ByVal futureOnly As Boolean) As ASObject
        Dim u As New Utilities
        Dim d As New DAL
        d.RemoveParameters()
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@FutureOnly", u.BoolToDB(futureOnly))
        Dim result As New ASObject
        Dim tbl As DataTable = d.ExecuteDataTable("sptTaskUserHourGetForProject")
        If tbl Is Nothing Then Return result
        For Each row As DataRow In tbl.Rows
            Dim key As String = u.OverrideNull(row("TaskUserKey"), 0L).ToString
            If result(key) Is Nothing Then
                Dim entry As New ASObject
                entry("buckets") = New ArrayList
                entry("hours") = New ArrayList
                result(key) = entry
            End If
            result(key)("buckets").Add(u.getASObjectFromDataRow(row))
            result(key)("hours").Add(u.OverrideNull(row("Hours"), 0.0))
        Next
        Return result
    End Function

    ''' <summary>Puts the buckets from today on, and their hours, into the assignment.</summary>
    Public Shared Sub loadForAssignmentForProject(ByVal assignment As Object, ByVal buckets As Array, ByVal hours As Array, ByVal today As Date)
        Dim keptBuckets As New ArrayList, keptHours As New ArrayList
        For i As Integer = 0 To buckets.Length - 1
            Dim startDate As Object = buckets(i)("StartDate")
            If IsDate(startDate) AndAlso CDate(startDate) < today Then Continue For
            keptBuckets.Add(buckets(i))
            keptHours.Add(hours(i))
        Next
        assignment("buckets") = keptBuckets.ToArray()
        assignment("hours") = keptHours.ToArray()
    End Sub

    ''' <summary>
    ''' Each row gets its buckets (and its retainer buckets) between the dates from the views the
    ''' caller loaded; the views' filters are left as they were.
    ''' </summary>
    Public Shared Sub loadForAssignmentFromList(ByVal companyKey As Long, ByVal rows As Object, ByVal buckets As DataView, ByVal retainerBuckets As DataView, ByVal startDate As Object, ByVal endDate As Object)
        If rows Is Nothing Then Return
        Dim u As New Utilities
        For Each row As Object In rows
            Dim filter As String = "TaskUserKey = " & u.OverrideBlank(row("TaskUserKey"), 0L, "")
            row("buckets") = rowsBetween(buckets, filter, startDate, endDate)
            If retainerBuckets IsNot Nothing Then row("retainerBuckets") = rowsBetween(retainerBuckets, filter, startDate, endDate)
        Next
    End Sub

    Private Shared Function rowsBetween(ByVal view As DataView, ByVal filter As String, ByVal startDate As Object, ByVal endDate As Object) As Array
        Dim u As New Utilities
        Dim list As New ArrayList
        If view Is Nothing OrElse Not view.Table.Columns.Contains("TaskUserKey") Then Return list.ToArray()
        Dim oldFilter As String = view.RowFilter
        view.RowFilter = filter
        For Each rowView As DataRowView In view
            If view.Table.Columns.Contains("StartDate") AndAlso IsDate(rowView("StartDate")) Then
                Dim day As Date = rowView("StartDate")
                If IsDate(startDate) AndAlso CDate(startDate) > Date.MinValue AndAlso day < CDate(startDate) Then Continue For
                If IsDate(endDate) AndAlso CDate(endDate) > Date.MinValue AndAlso day > CDate(endDate) Then Continue For
            End If
            list.Add(u.getASObjectFromDataRow(rowView))
        Next
        view.RowFilter = oldFilter
        Return list.ToArray()
    End Function

    ''' <summary>recalcBucketRow for a row the caller found in need of it; held when useBatchSave is set.</summary>
    Public Sub recalcBucketRow(ByVal assignment As Object, ByVal planStart As Object, ByVal planComplete As Object, ByVal planDuration As Double, ByVal recalc As Boolean)
        If Not recalc Then Return
        If useBatchSave Then
            batch.Add(New Object() {assignment, planStart, planComplete, planDuration})
        Else
            recalcBucketRow(assignment, planStart, planComplete, planDuration)
        End If
    End Sub

    Public Sub saveBatch()
        For Each item As Object() In batch
            recalcBucketRow(item(0), item(1), item(2), CDbl(item(3)))
        Next
        batch.Clear()
        For Each item As Object() In taskBatch
            recalcTask(CLng(item(0)), CBool(item(1)))
        Next
        taskBatch.Clear()
    End Sub

    ''' <summary>
    ''' Spreads the hours of every assignment of the task again (held until saveBatch when
    ''' useBatchSave is set); with recalcData given, its rows are spread instead.
    ''' </summary>
    Public Sub recalcBuckets(ByVal taskKey As Long, Optional ByVal forceRecalc As Boolean = True, Optional ByVal recalcData As DataSet = Nothing)
        If recalcData IsNot Nothing Then
            dsRecalcData = recalcData
            recalcBucketsWithDataSet()
        ElseIf useBatchSave Then
            taskBatch.Add(New Object() {taskKey, forceRecalc})
        Else
            recalcTask(taskKey, forceRecalc)
        End If
    End Sub

    Private Sub recalcTask(ByVal taskKey As Long, ByVal forceRecalc As Boolean)
        Dim u As New Utilities
        Dim d As New DAL
        d.RemoveParameters(False)
        d.AddParameter("@TaskKey", taskKey, 0, 0)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@ForceRecalc", u.BoolToDB(forceRecalc), 0, 0)
        d.AddParameter("@Application", application, 0, 0)
        d.ExecNonQuery("sptTaskUserHourRecalcTask")
    End Sub

    ''' <summary>recalcBucketRow for each assignment row of dsRecalcData's first table.</summary>
    Public Sub recalcBucketsWithDataSet()
        If dsRecalcData Is Nothing OrElse dsRecalcData.Tables.Count = 0 Then Return
        Dim u As New Utilities
        For Each row As DataRow In dsRecalcData.Tables(0).Rows
            recalcBucketRow(u.getASObjectFromDataRow(row), row("PlanStart"), row("PlanComplete"), u.OverrideNull(row("PlanDuration"), 0.0))
        Next
    End Sub

    ''' <summary>
    ''' Writes the buckets of the assignments given to the constructor: a new assignment takes its
    ''' key from the key map (OldKey to NewKey); only the slots named in updatedIndexList are written
    ''' when it is given, and an assignment with no buckets is spread again over its plan dates.
    ''' </summary>
    Public Sub save(ByVal keyMap As Array, Optional ByVal updatedIndexList As Object = Nothing)
        If assignments Is Nothing Then Return
        Dim u As New Utilities
        Dim d As New DAL
        For Each assignment As Object In assignments
            Dim taskUserKey As Long = u.OverrideBlank(assignment("TaskUserKey"), 0L, "")
            If taskUserKey <= 0 AndAlso keyMap IsNot Nothing Then
                For Each map As Object In keyMap
                    If u.OverrideBlank(map("OldKey"), 0L, "") = taskUserKey Then taskUserKey = u.OverrideBlank(map("NewKey"), 0L, "")
                Next
                assignment("TaskUserKey") = taskUserKey
            End If
            If taskUserKey <= 0 Then Continue For
            Dim buckets As Array = TryCast(assignment("buckets"), Array)
            If buckets Is Nothing Then
                recalcBucketRow(assignment, assignment("PlanStart"), assignment("PlanComplete"), u.OverrideBlank(assignment("PlanDuration"), 0.0))
                Continue For
            End If
            For i As Integer = 0 To buckets.Length - 1
                If updatedIndexList IsNot Nothing AndAlso updatedIndexList(i.ToString) Is Nothing Then Continue For
                d.RemoveParameters(False)
                d.AddParameter("@TaskUserKey", taskUserKey, 0, 0)
                d.AddParameter("@StartDate", u.DBDateValue(buckets(i)("StartDate")), 0, 0)
                d.AddParameter("@EndDate", u.DBDateValue(buckets(i)("EndDate")), 0, 0)
                d.AddParameter("@Hours", u.OverrideBlank(buckets(i)("Hours"), 0.0), 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.ExecNonQuery("sptTaskUserHourUpdate")
            Next
        Next
    End Sub

End Class
