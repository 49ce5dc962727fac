' Pivots flat time records, one per project, task, service, deliverable, rate level and work date,
' into grid rows that have one hour column per day of a date range. TimeEntryList groups the
' incoming ASObject records by a pipe-joined composite key into TimeEntryRow objects. Each
' TimeEntryRow is pre-filled with one TimeItem per day, keyed by ISO date, and setHours writes a
' record's values into its day. toArray then flattens every row through ItemBucket snapshots into
' H<n> and H<n>_Props columns, and getDates supplies the matching D<n>/L<n> column headers and the
' day count.
Imports GALTEVIO.Framework
Imports System.Collections.Generic
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.CommonObjects
Partial Public Class Time
    Inherits TransactionEntryBase
    Implements GALTEVIO.Framework.IValidation

#Region "Nested Classes"

#Region "Transfer Object Classes"
    Partial Private Class TimeEntryList
        Implements IEntryList

        ''' <summary>
        ''' htRows maps each composite row key string to its TimeEntryRow, so records sharing a key
        ''' land in the same grid row.
        ''' </summary>
        Private u As New Utilities
        Private htRows As New Hashtable

        Public Sub New(ByVal list As Array, ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal allowOverlap As Boolean, ByVal lockedDays As Hashtable, ByVal editAnytime As Boolean, ByVal hideWeekend As Boolean)
            Me.startDate = startDate
            Me.endDate = endDate
            Me.allowOverlap = allowOverlap
            Me.lockedDays = lockedDays
            Me.editAnyTime = editAnytime
            Me.hideWeekend = hideWeekend
            For Each row As ASObject In list
                ' The four key parts fall back to 0 and the rate level to 1 through OverrideBlank,
                ' so records that differ only by blank versus zero keys share a row.
                Dim projectKey As Int64 = u.OverrideBlank(row("ProjectKey"), 0, "")
                Dim taskKey As Int64 = u.OverrideBlank(row("TaskKey"), 0, "")
                Dim serviceKey As Int64 = u.OverrideBlank(row("ServiceKey"), 0, "")
                Dim deliverableKey As Int64 = u.OverrideBlank(row("DeliverableKey"), 0, "")
                Dim rateLevel As Integer = u.OverrideBlank(row("RateLevel"), 1, "")
                ' The id part defaults to 0, e.g. project 12, task 5, no service or deliverable,
                ' rate 1 gives "12|5|0|0|1|0".
                Dim rowKey As String = TimeEntryRow.generateRowKey(projectKey, taskKey, serviceKey, deliverableKey, rateLevel)
                Dim tew As TimeEntryRow
                If Not htRows.Contains(rowKey) Then
                    ' The first record for a key becomes the row's rowItem, so its non-hour
                    ' columns represent the whole row in toArray.
                    htRows.Add(rowKey, New TimeEntryRow(projectKey, taskKey, serviceKey, deliverableKey, rateLevel, startDate, endDate, allowOverlap, lockedDays, row, editAnytime, hideWeekend))
                    tew = htRows(rowKey)
                Else 'add it with another ID so the row is unique. 
                    ' A key already seen is tried again with ids 0 to 49, and id 0 is the same row
                    ' as the plain key. A row whose day for this WorkDate is still empty is
                    ' reused; one already holding hours or comments for that day pushes the search
                    ' to the next id. An id not yet used gets a new row.
                    Dim iNextId As Integer = 0
                    tew = Nothing
                    While tew Is Nothing And iNextId < 50
                        rowKey = TimeEntryRow.generateRowKey(projectKey, taskKey, serviceKey, deliverableKey, rateLevel, iNextId)
                        If htRows.Contains(rowKey) Then
                            tew = htRows(rowKey)
                            ' Example: two records for "12|5|0|0|1" on the same date with hours
                            ' both set makes the second one create "12|5|0|0|1|1".
                            If tew.dateContainsHours(row("WorkDate")) Then
                                tew = Nothing
                                iNextId = iNextId + 1
                            Else
                                tew = htRows(rowKey)
                                Exit While
                            End If
                        Else
                            htRows.Add(rowKey, New TimeEntryRow(projectKey, taskKey, serviceKey, deliverableKey, rateLevel, startDate, endDate, allowOverlap, lockedDays, row, editAnytime, hideWeekend))
                            tew = htRows(rowKey)
                        End If
                    End While
                End If
                ' tew stays Nothing only when all 50 ids already have hours or comments on this
                ' date, and then the record's hours are not stored.
                If Not tew Is Nothing Then
                    ' setHours only fills a day that exists in the row's range, so work dates
                    ' outside startDate..endDate (or hidden weekend days) are ignored.
                    tew.setHours(u.OverrideBlank(row("TimeSheetKey"), 0, ""), u.OverrideBlank(row("TimeKey")), row("WorkDate"), u.OverrideBlank(row("ActualHours"), 0.0, "", 3), u.OverrideBlank(row("Status"), 1, ""), row("StartTime"), row("EndTime"), u.OverrideBlank(row("Comments")), u.OverrideBlank(row("PauseHours"), 0.0, "", 3), u.OverrideNull(row("Locked"), False), u.OverrideNull(row("LockedTaskComplete"), False), u.OverrideNull(row("LockNotPredComplete"), False), u.OverrideBlank(row("Overtime"), 0, ""))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Adds empty rows for user tasks not yet present under their id-0 key, so tasks with no
        ''' recorded time still appear in the grid; existing rows are left unchanged.
        ''' </summary>
        Public Sub addUserTasks(ByVal list As Array) Implements IEntryList.addUserTasks
            For Each row As ASObject In list
                Dim projectKey As Int64 = u.OverrideBlank(row("ProjectKey"), 0, "")
                Dim taskKey As Int64 = u.OverrideBlank(row("TaskKey"), 0, "")
                Dim serviceKey As Int64 = u.OverrideBlank(row("ServiceKey"), 0, "")
                Dim deliverableKey As Int64 = u.OverrideBlank(row("DeliverableKey"), 0, "")
                Dim rateLevel As Integer = u.OverrideBlank(row("RateLevel"), 1, "")
                Dim rowKey As String = TimeEntryRow.generateRowKey(projectKey, taskKey, serviceKey, deliverableKey, rateLevel)
                If Not htRows.Contains(rowKey) Then
                    htRows.Add(rowKey, New TimeEntryRow(projectKey, taskKey, serviceKey, deliverableKey, rateLevel, startDate, endDate, allowOverlap, lockedDays, row, editAnyTime, hideWeekend))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds one output ASObject per row. Each day bucket adds "H&lt;id&gt;" with the hours
        ''' and "H&lt;id&gt;_Props" with the day's details, e.g. bucket 3 gives H3 and H3_Props. Row
        ''' order follows Hashtable enumeration, not insertion.
        ''' </summary>
        Public Function toArray() As System.Array Implements IEntryList.toArray
            Dim arList As New ArrayList()
            Dim tew As TimeEntryRow
            Dim items() As ItemBucket
            Dim apIndex As ItemBucket
            Dim newRow As ASObject
            For Each de As DictionaryEntry In htRows
                tew = de.Value
                If Not tew Is Nothing Then
                    With tew
                        If Not .rowItem Is Nothing Then
                            ' The source record is reused as the output row after its per-day
                            ' fields are removed, so the hour values live only in the H columns.
                            .removeExtraFields()
                            newRow = .rowItem
                        Else
                            newRow = New ASObject
                            newRow("ProjectKey") = .projectKey
                            newRow("TaskKey") = .taskKey
                            newRow("ServiceKey") = .serviceKey
                            newRow("RateLevel") = .rateLevel
                        End If
                        items = .buckets
                        For Each apIndex In items
                            newRow("H" & apIndex.id) = apIndex.actualHours
                            newRow("H" & apIndex.id & "_Props") = apIndex.props
                        Next
                    End With
                    arList.Add(newRow)
                End If
            Next
            Return arList.ToArray
        End Function

        ''' <summary>
        ''' Every row is built from the same startDate, endDate and hideWeekend, so the headers of
        ''' the first row stand for all rows.
        ''' </summary>
        Public Function getDates() As ASObject Implements IEntryList.getDates
            Dim tew As TimeEntryRow
            If htRows.Count > 0 Then
                For Each de As DictionaryEntry In htRows
                    tew = de.Value
                    If Not tew Is Nothing Then
                        Return tew.dates
                    End If
                Next
            End If
            ' With no rows, a throwaway row covering the range is built only to produce the
            ' headers.
            tew = New TimeEntryRow(0, 0, 0, 0, 0, startDate, endDate, True, New Hashtable, New ASObject, True, hideWeekend)
            Return tew.dates
        End Function

    End Class

    Private Enum DataAction
        INSERT = 0
        UPDATE = 1
        DELETE = 2
    End Enum

    ''' <summary>
    ''' Holds one grid row, with a TimeItem for every shown day of the range keyed by the ISO date
    ''' string.
    ''' </summary>
    Private Class TimeEntryRow

        Public projectKey As Int64
        Public taskKey As Int64
        Public serviceKey As Int64
        Public deliverableKey As Int64
        Public rateLevel As Integer = 0
        Public id As Integer
        Public rowItem As ASObject
        Private startDate As DateTime
        Private endDate As DateTime
        Private u As New Utilities
        Private htTimeItems As New Hashtable
        ''' <summary>
        ''' Seed for nextTimeKey; it is counted per row, so placeholder keys repeat across rows.
        ''' </summary>
        Private newTimeKey As Int64 = 0
        Private hideWeekend As Boolean = False

        ''' <summary>
        ''' Joins the parts with "|", so every distinct combination, including the duplicate-row id,
        ''' gives a distinct key.
        ''' </summary>
        Public Shared Function generateRowKey(ByVal projectKey As Int64, ByVal taskKey As Int64, ByVal serviceKey As Int64, ByVal deliverableKey As Int64, ByVal rateLevel As Integer, Optional ByVal id As Integer = 0) As String
            Return projectKey.ToString & "|" & taskKey.ToString & "|" & serviceKey.ToString & "|" & deliverableKey.ToString & "|" & rateLevel & "|" & id
        End Function

        Public ReadOnly Property rowKey() As String
            Get
                Return generateRowKey(projectKey, taskKey, serviceKey, deliverableKey, rateLevel, id)
            End Get
        End Property

        ''' <summary>
        ''' Each read decrements first, giving -1, -2, … for successive days that have no TimeKey.
        ''' </summary>
        Public ReadOnly Property nextTimeKey() As Int64
            Get
                newTimeKey -= 1
                Return newTimeKey
            End Get
        End Property
        Private _buckets() As ItemBucket

        ''' <summary>
        ''' Cached snapshot. It is rebuilt only when its length differs from the day count, which is
        ''' fixed after construction, so setHours must run before the first read of buckets, dates
        ''' or toArray.
        ''' </summary>
        Public ReadOnly Property buckets() As ItemBucket()
            Get
                If Not _buckets Is Nothing Then
                    If _buckets.Length = htTimeItems.Count Then
                        Return _buckets
                    End If
                End If
                ' With zero days (endDate before startDate, or only weekend days hidden) this
                ' declares an empty array.
                Dim items(htTimeItems.Count - 1) As ItemBucket
                Dim counter As Integer = 0
                Dim ti As TimeItem
                For Each de As DictionaryEntry In htTimeItems
                    ti = de.Value
                    items(counter) = ti.formatForRow
                    ' Days without a stored TimeKey get a fresh negative placeholder in their
                    ' props.
                    If u.OverrideBlank(ti.timeKey).Length = 0 Then
                        CType(items(counter).props, Hashtable)("TimeKey") = nextTimeKey
                    End If
                    counter += 1
                Next
                _buckets = items
                Return _buckets
            End Get
        End Property

        ''' <summary>
        ''' Produces "D&lt;id&gt;" with the work date and "L&lt;id&gt;" with the weekday initial
        ''' plus day of month, e.g. Monday the 7th gives "M7", plus "NumDays". With no days the
        ''' object is empty.
        ''' </summary>
        Public ReadOnly Property dates() As ASObject
            Get
                Dim idxActual As Integer = 0
                Dim o As New ASObject
                Dim workDate As Date
                If buckets.Length > 0 Then
                    For Each apIndex As ItemBucket In buckets
                        o("D" & apIndex.id) = CType(apIndex.props, Hashtable)("WorkDate")
                        If IsDate(CType(apIndex.props, Hashtable)("WorkDate")) Then
                            workDate = CDate(CType(apIndex.props, Hashtable)("WorkDate"))
                            ' DayOfWeek counts Sunday as 0, and adding 1 matches WeekdayName's
                            ' Sunday-first numbering.
                            o("L" & apIndex.id) = WeekdayName(workDate.DayOfWeek + 1, False, FirstDayOfWeek.Sunday).Substring(0, 1) & workDate.Day
                        End If
                    Next
                    o("NumDays") = buckets.Length
                End If
                Return o
            End Get
        End Property

        ''' <summary>
        ''' True only when the day exists in the range and has nonzero hours or a non-empty comment.
        ''' The constructor of TimeEntryList uses it to decide whether a duplicate record needs
        ''' another row.
        ''' </summary>
        Public Function dateContainsHours(ByVal workDate As Date) As Boolean
            Dim rowKey As String = u.FormatISODate(workDate, True)
            If htTimeItems.Contains(rowKey) Then
                Dim ti As TimeItem = htTimeItems(rowKey)
                If Not ti Is Nothing Then
                    Return u.OverrideBlank(ti.actualHours, 0.0, "", 3) <> 0 Or u.OverrideBlank(ti.comments).Length > 0
                End If
            End If
            Return False
        End Function

        Public Sub New(ByVal projectKey As Int64, ByVal taskKey As Int64, ByVal serviceKey As Int64, ByVal deliverableKey As Int64, ByVal rateLevel As Integer, ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal allowOverlap As Boolean, ByVal lockedDays As Hashtable, ByVal rowItem As ASObject, ByVal editAnyTime As Boolean, ByVal hideWeekend As Boolean)
            Me.projectKey = projectKey
            Me.taskKey = taskKey
            Me.serviceKey = serviceKey
            Me.deliverableKey = deliverableKey
            ' A rate level of 0 is stored as 1, matching the default used for blank input.
            Me.rateLevel = IIf(rateLevel = 0, 1, rateLevel)
            Me.startDate = startDate
            Me.endDate = endDate
            Me.rowItem = rowItem
            Me.hideWeekend = hideWeekend
            Dim counter As Integer = 0
            ' Walks every date from startDate to endDate inclusive. The ids count only the kept
            ' days, so with weekends hidden a Monday-to-Monday range gives ids 0–5 for the six
            ' weekdays.
            Dim wDate As DateTime = startDate
            While wDate <= endDate
                If Not hideWeekend Or (wDate.DayOfWeek <> DayOfWeek.Saturday And wDate.DayOfWeek <> DayOfWeek.Sunday) Then
                    htTimeItems.Add(u.FormatISODate(wDate, True), New TimeItem(counter, wDate, False))
                    counter += 1
                End If
                wDate = wDate.AddDays(1)
            End While
        End Sub

        ''' <summary>
        ''' Overwrites every field of the matching day, so a later record for the same date replaces
        ''' an earlier one. A date with no slot is ignored silently.
        ''' </summary>
        Public Sub setHours(ByVal timeSheetKey As Int64, ByVal timeKey As String, ByVal workDate As DateTime,
                ByVal actualHours As Double, ByVal status As Integer, ByVal startTime As DateTime,
                ByVal endTime As DateTime, ByVal comments As String, ByVal pauseHours As Double,
                ByVal locked As Boolean, ByVal lockedTaskComplete As Boolean, ByVal lockNotPredComplete As Boolean, ByVal overtime As Integer)
            Dim rowKey As String = u.FormatISODate(workDate, True)
            If htTimeItems.Contains(rowKey) Then
                Dim ti As TimeItem = htTimeItems(rowKey)
                If Not ti Is Nothing Then
                    With ti
                        .timeSheetKey = timeSheetKey
                        .timeKey = timeKey
                        .workDate = workDate
                        .actualHours = actualHours
                        .status = status
                        .startTime = startTime
                        .endTime = endTime
                        .comments = comments
                        .pauseHours = pauseHours
                        .overtime = overtime
                        .locked = locked
                        .lockedTaskComplete = lockedTaskComplete
                        .lockNotPredComplete = lockNotPredComplete
                    End With
                End If
            End If
        End Sub

        ''' <summary>
        ''' Strips the per-day fields from the shared source record before it is sent. WorkDate is
        ''' not among them, so the first record's date stays on the row.
        ''' </summary>
        Public Sub removeExtraFields()
            With rowItem
                .Remove("TimeSheetKey")
                .Remove("TimeKey")
                .Remove("ActualHours")
                .Remove("Status")
                .Remove("StartTime")
                .Remove("EndTime")
                .Remove("Comments")
                .Remove("PauseHours")
                .Remove("Locked")
                .Remove("LockedTaskComplete")
                .Remove("LockNotPredComplete")
                .Remove("Overtime")
            End With
        End Sub
    End Class

    ''' <summary>
    ''' Values for one day of one row, copied into an ItemBucket for output.
    ''' </summary>
    Private Class TimeItem
        Public id As Integer
        Public actualHours As Double
        Public timeSheetKey As Int64
        Public timeKey As String
        Public status As Integer
        Public workDate As DateTime
        Public startTime As DateTime
        Public endTime As DateTime
        Public comments As String = ""
        Public pauseHours As Double
        Public overtime As Integer
        Public locked As Boolean = False
        Public lockedTaskComplete As Boolean = False
        Public lockNotPredComplete As Boolean = False
        Public ReadOnly Property enabled() As Boolean
            Get
                Return True
            End Get
        End Property
        Public Const ICON_GRAY = "icon-gray"
        Public Const ICON_BLUE = "icon-blue"
        Public ReadOnly Property iconColor As String
            Get
                ' Comparing a DateTime with Nothing tests for DateTime.MinValue, so any comment or
                ' a set start or end time gives the blue icon.
                Return If(comments.Length > 0 Or startTime <> Nothing Or endTime <> Nothing, ICON_BLUE, ICON_GRAY)
            End Get
        End Property
        Public Sub New(ByVal id As Integer, ByVal workDate As DateTime, Optional ByVal locked As Boolean = False)
            Me.id = id
            Me.workDate = workDate
            Me.locked = locked
        End Sub

        Public Function formatForRow() As ItemBucket
            Return New ItemBucket(Me)
        End Function
    End Class

    ''' <summary>
    ''' Snapshot of a TimeItem taken when buckets is built; later changes to the TimeItem do not
    ''' reach it.
    ''' </summary>
    Private Class ItemBucket
        ''' <summary>
        ''' The Integer day id is narrowed to Short here.
        ''' </summary>
        Public id As Short
        Public actualHours As Double
        Public props As New ASObject

        Public Sub New(ByVal item As Time.TimeItem)
            With item
                Me.id = .id
                Me.actualHours = .actualHours
                props("TimeSheetKey") = .timeSheetKey
                props("TimeKey") = .timeKey
                props("Status") = .status
                props("Enabled") = .enabled
                props("WorkDate") = .workDate
                ' IIf returns Object, so an unset time is stored as Nothing rather than as
                ' DateTime.MinValue.
                props("StartTime") = IIf(.startTime = Nothing, Nothing, .startTime)
                props("EndTime") = IIf(.endTime = Nothing, Nothing, .endTime)
                props("Comments") = .comments
                props("PauseHours") = .pauseHours
                props("Overtime") = .overtime
                props("IconColor") = .iconColor
                props("Locked") = .locked
                props("LockedTaskComplete") = .lockedTaskComplete
                props("LockNotPredComplete") = .lockNotPredComplete
            End With
        End Sub
    End Class

    ''' <summary>
    ''' Contract used to fill the grid, add task rows and read the day headers.
    ''' </summary>
    Private Interface IEntryList
        Function toArray() As System.Array
        Function getDates() As ASObject
        Sub addUserTasks(ByVal list As Array)
    End Interface

    Private Class sortByWorkDate
        Implements System.Collections.IComparer
        ''' <summary>
        ''' Orders records by their WorkDate values; any exception during the comparison returns -1.
        ''' </summary>
        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Try
                Return DateTime.Compare(x("WorkDate"), y("WorkDate"))
            Catch ex As Exception
                Return -1
            End Try
        End Function
    End Class
#End Region

#Region "Enums"
    ''' <summary>
    ''' Timesheet period lengths, numbered from 1.
    ''' </summary>
    Public Enum TimesheetPriods
        Daily = 1
        Weekly = 2
        BiWeekly = 3
        SemiMonthly = 4
        Monthly = 5
    End Enum

    ''' <summary>
    ''' Approval states of a timesheet, numbered from 1.
    ''' </summary>
    Public Enum TimesheetStatus
        Unapproved = 1
        SentForApproval = 2
        Rejected = 3
        Approved = 4
    End Enum
#End Region

#End Region

End Class

End Namespace
