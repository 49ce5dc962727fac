' Lays out a Gantt chart on a worksheet through the ExcelBuilder it is given. The constructor
' turns the date range and zoom level into a list of column buckets. createHeaders writes two
' label rows over those columns, and each createDetailLine call paints one task bar across the
' buckets that its start and end dates fall in. Buckets are built only in the constructor, so
' headers and detail lines share one column mapping. Tasks are read as ASObject key/value records
' under the key names held in the public field members, and header merging keeps its open group in
' mergeStart between mergeHeader calls.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.PageReportModel
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Reports.Framework.ReportDesigner.ReportDesignerUtils
Imports System.Web
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.SpreadBuilder

Namespace Reports.StandardReports
''' <summary>
''' zoomLevel must be DAY, WEEK, MONTH or QUARTER. Any other value builds no buckets, so the headers
''' stay empty and every drawn bar collapses to a single cell at startColumn.
''' </summary>
Public Class GANTTExcel
    ''' <summary>
    ''' Keys read from each task record. Callers can reassign them before drawing detail lines, and
    ''' the string-array overload writes under these same names.
    ''' </summary>
    Public displayField As String = "Display"
    Public startField As String = "PlanStart"
    Public endField As String = "PlanComplete"
    Public durationField As String = "PlanDuration"
    Public colorField As String = "Color"
    Public displayNameField As String = "DisplayName"
    Private xl As GALTEVIO.Reports.Framework.ExcelBuilder
    Private startRow As Integer
    Private startColumn As Integer
    Private startDate As Date
    Private endDate As Date
    Private zoomLevel As String = ""
    Private buckets As New ArrayList
    Private u As New GALTEVIO.Framework.Utilities
    ''' <summary>
    ''' Only 0 hides Saturdays and Sundays, and only at DAY zoom. WEEK zoom keeps one column per day
    ''' whatever this holds.
    ''' </summary>
    Private showWeekend As Integer
    Private bucketDuration As Integer = -1
    ''' <summary>
    ''' Column where the header group now open began, or -1 when none is open.
    ''' </summary>
    Private mergeStart As Integer = -1

    Public Sub New(ByRef xl As GALTEVIO.Reports.Framework.ExcelBuilder, ByVal startRow As Integer, ByVal startColumn As Integer, ByVal startDate As Date, ByVal endDate As Date, ByVal zoomLevel As String, Optional ByVal showWeekend As Integer = 1)
        Me.xl = xl
        Me.startRow = startRow
        Me.startColumn = startColumn
        ' Times are dropped so bucket dates and renderDataPoint's range checks compare whole days.
        Me.startDate = startDate.Date
        Me.endDate = endDate.Date
        Me.zoomLevel = zoomLevel
        Me.showWeekend = showWeekend
        ' Buckets must exist before createHeaders or any detail line can map dates to columns.
        createBuckets()
    End Sub

    ''' <summary>
    ''' Writes two rows from startRow. The upper row labels groups (weeks, months, quarters or
    ''' halves by zoom), the lower row labels units inside them, and each label is merged up to the
    ''' column before the next label. Then every bucket column gets one width for the zoom.
    ''' </summary>
    Public Sub createHeaders()
        Dim row As Integer = Me.startRow
        Dim lastMonth As Integer = -1
        Dim lastBucketCell As GrapeCity.SpreadBuilder.Cells.DDCell
        Dim Bucket As Bucket = Nothing
        With buckets
            For Each Bucket In buckets
                Dim d As Date = Bucket.bucketDate
                Select Case Me.zoomLevel
                    Case "DAY"
                        ' DAY buckets begin on a Monday, so each Monday opens a week group
                        ' labelled with its full date.
                        If d.DayOfWeek = DayOfWeek.Monday Then
                            lastBucketCell = xl.addCell(row, Bucket.actualColumn, MonthName(d.Month, True) & " " & d.Day & ", " & d.Year.ToString, False)
                            lastBucketCell.FontBold = True
                            Me.mergeHeader(row, Bucket.actualColumn)
                        End If
                    Case "WEEK"
                        ' lastMonth starts at -1, so the first bucket always opens a month group.
                        If d.Month <> lastMonth Then
                            lastMonth = d.Month
                            lastBucketCell = xl.addCell(row, Bucket.actualColumn, MonthName(d.Month, True) & " " & d.Year.ToString, False)
                            lastBucketCell.FontBold = True
                            Me.mergeHeader(row, Bucket.actualColumn)
                        End If
                    Case "MONTH"
                        ' MONTH zoom has four buckets per month, and a label appears only on
                        ' quarter-starting months. Buckets before the first quarter start carry no
                        ' upper label and belong to no merge.
                        If d.Month <> lastMonth Then
                            lastMonth = d.Month
                            Select Case lastMonth
                                Case 1
                                    lastBucketCell = xl.addCell(row, Bucket.actualColumn, "Q1, " & d.Year.ToString, False)
                                    lastBucketCell.FontBold = True
                                    Me.mergeHeader(row, Bucket.actualColumn)
                                Case 4
                                    lastBucketCell = xl.addCell(row, Bucket.actualColumn, "Q2, " & d.Year.ToString, False)
                                    lastBucketCell.FontBold = True
                                    Me.mergeHeader(row, Bucket.actualColumn)
                                Case 7
                                    lastBucketCell = xl.addCell(row, Bucket.actualColumn, "Q3, " & d.Year.ToString, False)
                                    lastBucketCell.FontBold = True
                                    Me.mergeHeader(row, Bucket.actualColumn)
                                Case 10
                                    lastBucketCell = xl.addCell(row, Bucket.actualColumn, "Q4, " & d.Year.ToString, False)
                                    lastBucketCell.FontBold = True
                                    Me.mergeHeader(row, Bucket.actualColumn)
                            End Select
                        End If
                    Case "QUARTER"
                        If d.Month <> lastMonth Then
                            lastMonth = d.Month
                            ' Each QUARTER bucket is one month, so halves open at months 1 and 7.
                            Select Case lastMonth
                                Case 1
                                    lastBucketCell = xl.addCell(row, Bucket.actualColumn, "H1, " & d.Year.ToString, False)
                                    lastBucketCell.FontBold = True
                                    Me.mergeHeader(row, Bucket.actualColumn)
                                Case 7
                                    lastBucketCell = xl.addCell(row, Bucket.actualColumn, "H2, " & d.Year.ToString, False)
                                    lastBucketCell.FontBold = True
                                    Me.mergeHeader(row, Bucket.actualColumn)
                            End Select
                        End If
                End Select
            Next
        End With
        ' Closes the group still open after the loop. Bucket still holds the last bucket here; with
        ' no buckets there is nothing to close.
        If Bucket IsNot Nothing Then
            Me.mergeHeader(row, Bucket.actualColumn + 1)
        End If
        ' Without this reset, the lower row's first merge would start from the upper row's last
        ' label column.
        Me.clearMergeStart()
        lastMonth = -1
        row += 1
        With buckets
            For Each Bucket In buckets
                Dim d As Date = Bucket.bucketDate
                Select Case Me.zoomLevel
                    Case "DAY"
                        ' Every DAY bucket gets its own day number, so this row opens no merge
                        ' groups.
                        lastBucketCell = xl.addCell(row, Bucket.actualColumn, d.Day.ToString, False)
                        lastBucketCell.FontBold = True
                    Case "WEEK"
                        ' A WEEK bucket is one day, so each Monday's day number heads a
                        ' seven-column week.
                        If d.DayOfWeek = DayOfWeek.Monday Then
                            lastBucketCell = xl.addCell(row, Bucket.actualColumn, d.Day.ToString, False)
                            lastBucketCell.FontBold = True
                            Me.mergeHeader(row, Bucket.actualColumn)
                        End If
                    Case "MONTH"
                        If d.Day = 1 Then
                            ' Writes the first letter of the abbreviated month name over that
                            ' month's four week columns.
                            lastBucketCell = xl.addCell(row, Bucket.actualColumn, MonthName(d.Month, True).Substring(0, 1), False)
                            lastBucketCell.FontBold = True
                            Me.mergeHeader(row, Bucket.actualColumn)
                        End If
                    Case "QUARTER"
                        If d.Month <> lastMonth Then
                            lastMonth = d.Month
                            Select Case lastMonth
                                Case 1
                                    lastBucketCell = xl.addCell(row, Bucket.actualColumn, "Q1", False)
                                    lastBucketCell.FontBold = True
                                    Me.mergeHeader(row, Bucket.actualColumn)
                                Case 4
                                    lastBucketCell = xl.addCell(row, Bucket.actualColumn, "Q2", False)
                                    lastBucketCell.FontBold = True
                                    Me.mergeHeader(row, Bucket.actualColumn)
                                Case 7
                                    lastBucketCell = xl.addCell(row, Bucket.actualColumn, "Q3", False)
                                    lastBucketCell.FontBold = True
                                    Me.mergeHeader(row, Bucket.actualColumn)
                                Case 10
                                    lastBucketCell = xl.addCell(row, Bucket.actualColumn, "Q4", False)
                                    lastBucketCell.FontBold = True
                                    Me.mergeHeader(row, Bucket.actualColumn)
                            End Select
                        End If
                End Select
            Next
        End With
        ' Closes the last lower-row group. DAY is excluded because it opened none.
        If Me.zoomLevel <> "DAY" AndAlso Bucket IsNot Nothing Then
            Me.mergeHeader(row, Bucket.actualColumn + 1)
        End If
        ' Wider columns for DAY and QUARTER, where each column stands for a single day or a whole
        ' month.
        Dim colWidth As Integer
        Select Case Me.zoomLevel
            Case "DAY"
                colWidth = 13
            Case "QUARTER"
                colWidth = 10
            Case Else
                colWidth = 5
        End Select
        With buckets
            For Each Bucket In buckets
                xl.setColumnWidth(Bucket.actualColumn, colWidth)
            Next
        End With
    End Sub

    Private Sub clearMergeStart()
        mergeStart = -1
    End Sub
    ''' <summary>
    ''' The first call only records col as the group start. Later calls merge from the stored start
    ''' toward col and make col the new start. Example: with a group opened at column 3 and the next
    ''' label at 10, the call is mergeCells(row, 3, 0, 6, False), and 10 becomes the start.
    ''' </summary>
    Private Sub mergeHeader(ByVal row As Integer, ByVal col As Integer)
        If mergeStart < 0 Then
            mergeStart = col
        Else
            ' A repeated column would give a width of -1, so it is ignored.
            If mergeStart = col Then Exit Sub
            xl.mergeCells(row, mergeStart, 0, CShort(col - mergeStart - 1), False)
            mergeStart = col
        End If
    End Sub

    ''' <summary>
    ''' Every record in the array is drawn on the same row, so several tasks can share one line.
    ''' </summary>
    Public Sub createDetailLine(ByVal rowIndex As Integer, ByRef data As System.Array)

        'this is for ArrayCollections of ASObjects
        If data.Length = 0 Then Exit Sub
        For i = 0 To data.Length - 1
            renderDataPoint(rowIndex, data(i))
        Next
    End Sub

    Public Sub createDetailLine(ByVal rowIndex As Integer, ByRef data As ASObject)
        renderDataPoint(rowIndex, data)
    End Sub

    ''' <summary>
    ''' Turns a row of text cells into a task record, taking each value from the given column index,
    ''' and draws it like any other record. A start or end is set only when its text parses as a
    ''' date. An index past the end of the row leaves that key unset, and colorCol and displayCol
    ''' are read only when they are 0 or more.
    ''' </summary>
    Public Sub createDetailLine(ByVal rowIndex As Integer, ByRef data() As String, ByVal startCol As Integer, ByVal endCol As Integer, ByVal durationCol As Integer, Optional ByVal colorCol As Integer = -1, Optional ByVal displayCol As Integer = -1)
        Dim d As New ASObject
        If startCol < data.Length Then
            If IsDate(data(startCol)) Then d(startField) = CDate(data(startCol))
        End If
        If endCol < data.Length Then
            If IsDate(data(endCol)) Then d(endField) = CDate(data(endCol))
        End If
        If durationCol < data.Length Then d(durationField) = u.OverrideBlank(data(durationCol), 0L, "")
        If colorCol >= 0 Then
            If colorCol < data.Length Then d(colorField) = u.OverrideBlank(data(colorCol), 0L, "")
        End If
        If displayCol >= 0 Then
            If displayCol < data.Length Then d(displayNameField) = u.OverrideBlank(data(displayCol))
        End If
        createDetailLine(rowIndex, d)
    End Sub

    ''' <summary>
    ''' Walks day by day from an aligned start up to the day before endDate, making buckets from
    ''' chosen days: every day for DAY and WEEK (weekdays only when weekends are hidden), days 1, 8,
    ''' 15 and 22 for MONTH, and the 1st for QUARTER.
    ''' </summary>
    Private Sub createBuckets()
        Dim bDate As Date = startDate
        Select Case zoomLevel
            Case "DAY", "WEEK"
                ' Backs up to the Monday on or before startDate. A Wednesday start moves back two
                ' days, so the first week is whole.
                Do Until bDate.DayOfWeek = DayOfWeek.Monday
                    bDate = bDate.AddDays(-1)
                Loop
            Case "MONTH", "QUARTER"
                ' Backs up to the 1st so month and quarter columns align with month boundaries.
                Do Until bDate.Day = 1
                    bDate = bDate.AddDays(-1)
                Loop
        End Select
        ' Counts days from the aligned start to endDate, excluding endDate. Example: a Monday
        ' start with endDate the next Monday gives 7, so days 0 to 6 are walked. If endDate is not
        ' after the aligned start, the count is zero or less and no buckets are made.
        Dim maxBuckets As Integer = DateDiff(DateInterval.Day, bDate, endDate)
        Dim columnIndex As Integer = 0
        For i = 0 To maxBuckets - 1
            Dim woTime As Date = bDate.Date.AddDays(i)
            Select Case zoomLevel
                Case "DAY"
                    Dim mBucket As Bucket
                    ' With weekends hidden, columnIndex numbers only Monday to Friday (DayOfWeek 1
                    ' to 5), so columns stay contiguous. Otherwise the day offset i is the column.
                    If Me.showWeekend = 0 Then
                        Select Case woTime.DayOfWeek
                            Case 1 To 5
                                mBucket = New Bucket(startColumn)
                                With mBucket
                                    .column = columnIndex
                                    .bucketDate = woTime
                                    .throughDate = woTime
                                End With
                                buckets.Add(mBucket)
                                columnIndex += 1
                        End Select
                    Else
                        mBucket = New Bucket(startColumn)
                        With mBucket
                            .column = i
                            .bucketDate = woTime
                            .throughDate = woTime
                        End With
                        buckets.Add(mBucket)
                    End If
                ' WEEK zoom also makes one bucket per day. Only its headers and column width
                ' differ from DAY.
                Case "WEEK"
                    Dim mBucket As New Bucket(startColumn)
                    With mBucket
                        .column = i
                        .bucketDate = woTime
                        .throughDate = woTime
                    End With
                    buckets.Add(mBucket)
                Case "MONTH"
                    ' Each bucket spans seven days, so the day-22 bucket ends on the 28th. Dates
                    ' from the 29th to the 31st map to the next bucket, which is the following
                    ' month's first column when there is one.
                    Select Case woTime.Day
                        Case 1
                            Dim mBucket As New Bucket(startColumn)
                            With mBucket
                                .column = columnIndex
                                .bucketDate = woTime
                                .throughDate = woTime.AddDays(6)
                            End With
                            buckets.Add(mBucket)
                            columnIndex += 1
                        Case 8
                            Dim mBucket As New Bucket(startColumn)
                            With mBucket
                                .column = columnIndex
                                .bucketDate = woTime
                                .throughDate = woTime.AddDays(6)
                            End With
                            buckets.Add(mBucket)
                            columnIndex += 1
                        Case 15
                            Dim mBucket As New Bucket(startColumn)
                            With mBucket
                                .column = columnIndex
                                .bucketDate = woTime
                                .throughDate = woTime.AddDays(6)
                            End With
                            buckets.Add(mBucket)
                            columnIndex += 1
                        Case 22
                            Dim mBucket As New Bucket(startColumn)
                            With mBucket
                                .column = columnIndex
                                .bucketDate = woTime
                                .throughDate = woTime.AddDays(6)
                            End With
                            buckets.Add(mBucket)
                            columnIndex += 1
                    End Select
                Case "QUARTER"
                    If woTime.Day = 1 Then
                        Dim mBucket As New Bucket(startColumn)
                        With mBucket
                            .column = columnIndex
                            .bucketDate = woTime
                            ' Ends on the last day of that month, whatever its length.
                            .throughDate = woTime.AddMonths(1).AddDays(-1)
                        End With
                        buckets.Add(mBucket)
                        columnIndex += 1
                    End If
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Maps a date to a sheet column and clamps it. With no buckets it returns startColumn, and a
    ''' date before the first bucket goes to the first column. A date past every throughDate falls
    ''' through the loop with mBucket holding the last bucket, so it goes to the last column.
    ''' </summary>
    Private Function getBucketColumn(ByVal posDate As Date) As Integer
        If buckets.Count = 0 Then Return startColumn
        Dim mBucket As Bucket = buckets(0)
        If posDate < mBucket.bucketDate Then Return mBucket.actualColumn
        For Each mBucket In buckets
            ' Dates map to the first bucket ending on or after them. At MONTH zoom a task
            ' from the 10th to the 20th fills the day-8 and day-15 columns. A weekend date with
            ' weekends hidden lands on the next Monday.
            If mBucket.throughDate >= posDate Then
                Return mBucket.actualColumn
            End If
        Next
        Return mBucket.actualColumn
    End Function

    ''' <summary>
    ''' Skips hidden and undated tasks and those wholly outside the range. Otherwise it fills every
    ''' column from the start date's bucket to the end date's bucket in the task colour, and puts
    ''' the text in the first cell only.
    ''' </summary>
    Private Sub renderDataPoint(ByVal rowIndex As Integer, ByRef item As ASObject)
        'the list of tasks could either be filtered down here with a IF statement or
        'with a ConditionGroupify on the collection passed in.  That non-visual list seems easier to manage and maybe ConditionGroupify wouldn't work on a 2-d array?
        If u.OverrideBlank(item(displayField), True, "") = False Then Exit Sub
        ' For each date, DBNull and Nothing are tested before ToString is called.
        If IsDBNull(item(startField)) Then Exit Sub
        If IsDBNull(item(endField)) Then Exit Sub
        If item(startField) Is Nothing Then Exit Sub
        If item(startField).ToString = "" Then Exit Sub
        If item(endField) Is Nothing Then Exit Sub
        If item(endField).ToString = "" Then Exit Sub

        ' The values are read through late binding and are expected to be dates, as the
        ' string-array overload stores them.
        Dim s As Date = item(startField).Date
        Dim e As Date = item(endField).Date
        ' Drops tasks ending before startDate and tasks starting after endDate. Tasks overlapping
        ' an edge are kept, and getBucketColumn clamps their ends to the first or last column.
        If s.Date <= startDate And e.Date < startDate Then
            Exit Sub
        End If
        If s.Date > endDate And e.Date >= endDate Then
            Exit Sub
        End If

        Dim duration As Long = u.OverrideBlank(item(durationField), 0L, "")
        If duration = 0 Then duration = 1

        ' A task lying inside one bucket gets a single cell. If the end maps to an earlier column
        ' than the start, the loop below does not run and nothing is drawn.
        Dim startBucket As Single = getBucketColumn(s)
        Dim endBucket As Single = getBucketColumn(e)
        Dim color As Integer = u.OverrideBlank(item(colorField), 0L, "")
        ' Reads the literal key DisplayName, the default of displayNameField, which the
        ' string-array overload fills.
        Dim strText As String = u.OverrideBlank(item("DisplayName"))
        Dim firstCell As Boolean = True
        Dim aCell As GrapeCity.SpreadBuilder.Cells.DDCell
        For c = CInt(startBucket) To CInt(endBucket)
            If firstCell Then
                firstCell = False
                aCell = xl.addCell(rowIndex, c, strText, False)
                aCell.FillColor = intToColor(color, -1, 255)
                ' A truthy showSummaryTails value turns only the first cell's text white.
                If u.OverrideBlank(item("showSummaryTails"), False, "") Then
                    aCell.ForeColor = System.Drawing.Color.White
                End If
            Else
                aCell = xl.addCell(rowIndex, c, "", False)
                aCell.FillColor = intToColor(color, -1, 255)
            End If
        Next
    End Sub

    ''' <summary>
    ''' One chart column. bucketDate is its first day and throughDate its last, and getBucketColumn
    ''' compares dates against throughDate.
    ''' </summary>
    Private Class Bucket
        Private startColumn As Integer
        Public column As Integer
        Public bucketDate As Date
        Public throughDate As Date

        Public Sub New(ByVal startColumn As Integer)
            Me.startColumn = startColumn
        End Sub

        ''' <summary>
        ''' Sheet column is the zero-based column offset by startColumn. Example: startColumn 4 and
        ''' column 2 give sheet column 6.
        ''' </summary>
        Public ReadOnly Property actualColumn As Integer
            Get
                Return Me.column + Me.startColumn
            End Get
        End Property
    End Class

End Class
End Namespace
