' Expands one recurring calendar event into its concrete occurrences inside a date window set by
' the caller and, optionally, stores them in a database cache. GetEvents reads the event row and
' converts its start and end with the event's time zone. It turns the end-type and frequency
' columns into flags and numeric codes, then GetPattern runs at most one of the daily, weekly,
' monthly or yearly walkers. Each walker steps one day at a time through the shared field
' dteLoopDate and asks RecurrLimit whether the count or end-date limit has been reached. It hands
' matching days to BuildReturn, which converts them back, skips dates covered by an exception row
' in mdvEvents and appends the rest to dtResult. Callers must set dteStartDate and dteEndDate
' before GetEvents, and some pattern fields keep their values between calls unless Clear resets
' them.
Namespace Calendar
''' <summary>
''' Keeps every setting and intermediate value in fields, so an instance expands one event per
''' GetEvents call; dtResult and the time-zone fields are replaced on each call, while the public
''' window and option fields stay as the caller left them.
''' </summary>
Public Class Recurrence

    ''' <summary>
    ''' Key of the event being expanded; it is written into every result row, used as ParentKey when
    ''' looking up exception rows, and used in the cache statements.
    ''' </summary>
    Private mlCalendarKey As Long

    ''' <summary>
    ''' Inclusive window for results: walkers stop once the loop date passes dteEndDate, and
    ''' BuildReturn is only called for dates on or after dteStartDate, although earlier occurrences
    ''' can still be counted toward a count limit.
    ''' </summary>
    Public dteStartDate As Date
    Public dteEndDate As Date
    ''' <summary>
    ''' When True, GetEvents also rewrites the cache rows and the cached range for this calendar key
    ''' after expansion.
    ''' </summary>
    Public cacheEvents As Boolean = False
    ''' <summary>
    ''' Event length in minutes, from local start to local end; every occurrence gets this same
    ''' length.
    ''' </summary>
    Public mlDuration As Long
    Private iWeeks As Integer
    Public IsRunning As Boolean = True

    Private miPattern As Integer
    ''' <summary>
    ''' Day of the month for the yearly date form, copied from ByMonthDay.
    ''' </summary>
    Public miDay As Integer = 1
    Public dbDayRange As enDayRange = enDayRange.Monday
    Public dbWeekRange As enWeekRange = enWeekRange.Second
    Public dbDayType As enDayType = enDayType.Day
    Public iNumMonth As Integer = 1
    Private mbDayPattern As Boolean = False
    Private msDayPattern As String
    Private miDays As Integer
    ''' <summary>
    ''' After a DAILY row only one of these two flags is True: number mode repeats every N days, and
    ''' weekday mode repeats on each Monday to Friday.
    ''' </summary>
    Public mbDayPatternNumber As Boolean = False
    Public mbDayPatternWeekDay As Boolean = True
    Private mbWeekPattern As Boolean = False
    ''' <summary>
    ''' Week interval for WEEKLY rows; WeekCounter wraps after this many weeks, so 0 and 1 both give
    ''' every week.
    ''' </summary>
    Private miWeeks As Integer
    ''' <summary>
    ''' Comma-separated full day names such as Monday,Friday, matched by substring against
    ''' DayOfWeek.ToString, so the names must be the English enum names.
    ''' </summary>
    Private msDays As String
    ''' <summary>
    ''' Nth-occurrence code, 1 to 4 or 5 for the last one, read as an enWeekRange value by
    ''' GetEventDay.
    ''' </summary>
    Private miWeekRange As Integer
    ''' <summary>
    ''' Day selector code whose values line up with enDayRange: 2 weekday, 3 weekend day, 4 to 10
    ''' for Sunday to Saturday. It stays 0 when no day column is set, and GetEventDay matches
    ''' nothing for 0.
    ''' </summary>
    Private miDayRange As Integer
    ''' <summary>
    ''' Month interval for MONTHLY rows; the event's own month is month 1 of each cycle.
    ''' </summary>
    Private miMonths As Integer

    Private mbMonthPattern As Boolean = False
    Private msMonthPattern As String
    ''' <summary>
    ''' Calendar month number, 1 to 12, that yearly occurrences must fall in; it is compared with
    ''' Date.Month.
    ''' </summary>
    Private miMonthRange As Integer
    Public mbMonthDayPattern As Boolean = False
    Public mbMonthWeekPattern As Boolean = False
    Private mbYearPattern As Boolean = False
    Private msYearPattern As String
    Public mbYearDatePattern As Boolean = False
    Public mbYearWeekPattern As Boolean = False

    ''' <summary>
    ''' Number of occurrences allowed in count mode; RecurrLimit stops a walker when its counter
    ''' equals this value, so a value of 0 yields no occurrences.
    ''' </summary>
    Public miRecurLimit As Integer = 0
    ''' <summary>
    ''' Last allowed date in end-date mode; the whole of that day is included because every check
    ''' compares against the following day.
    ''' </summary>
    Public dteRecurEnd As Date
    Public mbRecurrDayLimit As Boolean = False
    Public mbRecurrEndDate As Boolean = False

    Public drRecurrence As DataRow

    ''' <summary>
    ''' Output table built by BuildResultTable, holding one row per emitted occurrence with its
    ''' start and end after ToUniversalTime.
    ''' </summary>
    Public dtResult As DataTable
    Private dv As DataView

    Public mbCalMonth As Boolean = False
    Public mbCalDay As Boolean = False
    Public mbCallWeek As Boolean = False

    Private dteEventStartDate As Date
    Private dteEventEndDate As Date
    Private msRecurringEndType As String
    ''' <summary>
    ''' Optional view of exception rows with ParentKey and OriginalStart columns; an occurrence
    ''' whose dates match a row here is not emitted. BuildReturn changes its RowFilter and leaves it
    ''' set afterwards.
    ''' </summary>
    Public mdvEvents As DataView
    Private mbNoEndDate As Boolean
    ''' <summary>
    ''' Current day of the active walker, shared with RecurrLimit, which reads this field rather
    ''' than its own date parameter.
    ''' </summary>
    Private dteLoopDate As Date
    Public mlTimeZoneIndex As Long
    ''' <summary>
    ''' Time zone of the event, used to turn the stored start and end into local time and each
    ''' occurrence back with ToUniversalTime.
    ''' </summary>
    Private mtzLocal As Win32TimeZone

    Dim f As New Functions
    Dim u As New Utilities

    ''' <summary>
    ''' 1 for all-day events; it changes the exception lookup range and, when mobileCM is set, the
    ''' weekly start date.
    ''' </summary>
    Private miAllDayEvent As Int16


    ''' <summary>
    ''' Optional; when set and the event is all-day, the weekly walker starts from the value
    ''' mobileCM.toUTCTime returns for the event start.
    ''' </summary>
    Public mobileCM As MobileCalendarManager

    ''' <summary>
    ''' Entry point: loads one event row, expands it into dtResult for the current window and, if
    ''' cacheEvents is set, stores the results. dteStartDate and dteEndDate must be set first
    ''' because every walker reads them.
    ''' </summary>
    Sub GetEvents(ByVal drEvent As DataRowView)
        Dim db As DAL

        mlCalendarKey = drEvent.Item("CalendarKey")

        ' A null row value falls back to the SystemTimeZoneIndex app setting, and a blank setting
        ' falls back to index 35.
        Me.mlTimeZoneIndex = u.OverrideNull(drEvent.Item("TimeZoneIndex"), u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35))
        mtzLocal = f.TimeZone(mlTimeZoneIndex)
        ' Start and end go through the zone's ToLocalTime so the day-of-week and day-of-month
        ' tests work on local dates; BuildReturn applies the opposite conversion to each
        ' occurrence.
        dteEventStartDate = mtzLocal.ToLocalTime(drEvent.Item("EventStart"))
        dteEventEndDate = mtzLocal.ToLocalTime(drEvent.Item("EventEnd"))
        ' For example, a local start of 09:00 and end of 10:30 give 90, which BuildReturn adds to
        ' each occurrence start.
        mlDuration = DateDiff(DateInterval.Minute, dteEventStartDate, dteEventEndDate)

        miPattern = u.OverrideNull(drEvent.Item("Pattern"), 0)
        ' A missing end date becomes 12/25/2050, far enough ahead that the end-date check does not
        ' cut the walk short.
        dteRecurEnd = u.OverrideNull(drEvent.Item("RecurringEndDate"), #12/25/2050#)
        ' A missing count becomes 0; in count mode that yields no occurrences.
        miRecurLimit = u.OverrideNull(drEvent.Item("RecurringCount"), 0)
        ' A missing end type becomes None, for which SetBooleans sets no limit flag, so only
        ' dteRecurEnd and the window bound the walk.
        msRecurringEndType = u.OverrideNull(drEvent.Item("RecurringEndType"), "None")

        miAllDayEvent = u.OverrideNull(drEvent.Item("AllDayEvent"), 0)

        ' A new table is created on every call, so results from an earlier event are not carried
        ' over.
        dtResult = Me.BuildResultTable
        ' Order matters: SetBooleans sets the limit flags and dates, and ParseSettings fills the
        ' pattern fields; only then can GetPattern run a walker that reads both.
        SetBooleans()
        ParseSettings(drEvent)
        GetPattern()
        If Me.cacheEvents Then
            Try
                db = New DAL
                db.RemoveParameters()
                ' Existing cache rows for this key are deleted before inserting, so the cache
                ' holds only the latest expansion.
                db.ExecNonQuery(CommandType.Text, "DELETE tCalendarCache WHERE CalendarKey = " & mlCalendarKey)
                ' This local dv hides the class field of the same name within this block.
                Dim dv As DataView = dtResult.DefaultView
                ' ToTable(True) keeps only rows that are distinct across all columns, so duplicate
                ' occurrences are inserted once.
                Dim distinctValues As DataTable = dv.ToTable(True)
                For Each drResult As DataRow In distinctValues.Rows
                    db.RemoveParameters()
                    db.ExecNonQuery(CommandType.Text, "INSERT tCalendarCache (CalendarKey, EventStart, EventEnd) VALUES (" & Me.mlCalendarKey & ", '" & drResult.Item("EventStart") & "', '" & drResult.Item("EventEnd") & "')")
                Next
                db.RemoveParameters()
                ' Records on the calendar row which window the cache covers.
                db.ExecNonQuery(CommandType.Text, "UPDATE tCalendar SET CacheStart = '" & Me.dteStartDate & "', CacheEnd = '" & Me.dteEndDate & "' WHERE CalendarKey = " & Me.mlCalendarKey)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Maps the RecurringEndType text to limit flags: Date turns on end-date mode, Occurence turns
    ''' on count mode, and NoEndDate pushes dteRecurEnd far ahead. Any other value sets no flag, and
    ''' flags are only ever set here, never cleared.
    ''' </summary>
    Private Sub SetBooleans()
        Select Case Me.msRecurringEndType
            Case "Date"
                mbRecurrEndDate = True
            Case "Occurence"
                ' Count mode pushes the stored end date out to 12/25/2050, so only the count ends
                ' the walk.
                dteRecurEnd = u.ParseStringToDate("12/25/2050")
                mbRecurrDayLimit = True
            Case "NoEndDate"
                mbNoEndDate = True
                dteRecurEnd = u.ParseStringToDate("12/25/2050")
        End Select
    End Sub

    ''' <summary>
    ''' Reads the frequency row and fills the fields for at most one pattern. Only the four main
    ''' pattern flags are reset first; the sub-flags and numbers of other patterns keep earlier
    ''' values, which do no harm because only the matching walker runs.
    ''' </summary>
    Private Sub ParseSettings(ByVal row As DataRowView)

        Dim iWeek As Integer

        mbDayPattern = False
        mbWeekPattern = False
        mbMonthPattern = False
        mbYearPattern = False

        ' Freq selects the pattern; a value other than the four listed leaves all pattern flags
        ' False, and GetPattern then produces nothing.
        Select Case u.OverrideNull(row.Item("Freq"))
            Case "DAILY"
                mbDayPattern = True
                ' A positive Interval gives every-N-days mode with miDays as N; a zero or null
                ' Interval gives the weekday form.
                If u.OverrideNull(row.Item("Interval"), 0) > 0 Then
                    mbDayPatternNumber = True
                    mbDayPatternWeekDay = False
                    miDays = u.OverrideNull(row.Item("Interval"), 0)
                Else
                    mbDayPatternWeekDay = True
                    mbDayPatternNumber = False
                End If
            Case "WEEKLY"    '#Weekly - Weekly on Sunday, Monday and Saturday
                mbWeekPattern = True
                ' Interval is the week spacing; null or 0 gives every week in GetWeekPattern.
                miWeeks = u.OverrideNull(row.Item("Interval"), 0)
                msDays = ""
                ' Each day column is used as a Boolean, so any nonzero value adds that day; days
                ' are added in order starting with Sunday.
                If u.OverrideNull(row.Item("Su"), 0) Then msDays &= "Sunday,"
                If u.OverrideNull(row.Item("Mo"), 0) Then msDays &= "Monday,"
                If u.OverrideNull(row.Item("Tu"), 0) Then msDays &= "Tuesday,"
                If u.OverrideNull(row.Item("We"), 0) Then msDays &= "Wednesday,"
                If u.OverrideNull(row.Item("Th"), 0) Then msDays &= "Thursday,"
                If u.OverrideNull(row.Item("Fr"), 0) Then msDays &= "Friday,"
                If u.OverrideNull(row.Item("Sa"), 0) Then msDays &= "Saturday,"
                ' Drops the trailing comma; with no day columns set, msDays stays empty and no day
                ' ever matches.
                If msDays.Length > 0 Then
                    If msDays.Substring(msDays.Length - 1, 1) = "," Then msDays = msDays.Substring(0, msDays.Length - 1)
                End If

            Case "MONTHLY"
                mbMonthPattern = True
                miMonths = u.OverrideNull(row.Item("Interval"), 0)
                ' A positive ByMonthDay selects the fixed day-of-month form; otherwise the
                ' Nth-weekday form is built from BySetPos and the day columns.
                If u.OverrideNull(row.Item("ByMonthDay"), 0) > 0 Then
                    mbMonthDayPattern = True
                    mbMonthWeekPattern = False
                    Me.msMonthPattern = "Day"
                    miDays = u.OverrideNull(row.Item("ByMonthDay"), 0)
                Else
                    mbMonthWeekPattern = True
                    mbMonthDayPattern = False
                    msMonthPattern = "Week"
                    iWeek = u.OverrideNull(row.Item("BySetPos"), 0)
                    ' BySetPos -1 means the last occurrence and is stored as 5, the
                    ' enWeekRange.Last value.
                    If iWeek = -1 Then iWeek = 5
                    miWeekRange = iWeek

                    Dim Su As Int16 = u.OverrideNull(row.Item("Su"), 0)
                    Dim Mo As Int16 = u.OverrideNull(row.Item("Mo"), 0)
                    Dim Tu As Int16 = u.OverrideNull(row.Item("Tu"), 0)
                    Dim We As Int16 = u.OverrideNull(row.Item("We"), 0)
                    Dim Th As Int16 = u.OverrideNull(row.Item("Th"), 0)
                    Dim Fr As Int16 = u.OverrideNull(row.Item("Fr"), 0)
                    Dim Sa As Int16 = u.OverrideNull(row.Item("Sa"), 0)

                    ' All five weekday columns give code 2 even if Saturday or Sunday are also
                    ' set; Sunday plus Saturday gives 3.
                    If Mo = 1 And Tu = 1 And We = 1 And Th = 1 And Fr = 1 Then
                        miDayRange = 2 'weekday
                    ElseIf Su = 1 And Sa = 1 Then
                        miDayRange = 3 'weekendday
                    Else
                        ' With a single day set this gives that day's code, 4 to 10; with several,
                        ' the later test wins, so Mo and We both set yields 7 for Wednesday.
                        If Su = 1 Then miDayRange = 4
                        If Mo = 1 Then miDayRange = 5
                        If Tu = 1 Then miDayRange = 6
                        If We = 1 Then miDayRange = 7
                        If Th = 1 Then miDayRange = 8
                        If Fr = 1 Then miDayRange = 9
                        If Sa = 1 Then miDayRange = 10
                    End If
                End If
            Case "YEARLY"
                mbYearPattern = True
                ' ByMonth is the month of the yearly occurrence; the rest mirrors the MONTHLY
                ' branch, except that ByMonthDay goes to miDay.
                miMonthRange = u.OverrideNull(row.Item("ByMonth"), 0)

                If u.OverrideNull(row.Item("ByMonthDay"), 0) > 0 Then

                    mbYearDatePattern = True
                    mbYearWeekPattern = False
                    msYearPattern = "Date"
                    miDay = u.OverrideNull(row.Item("ByMonthDay"), 0)

                Else
                    mbYearWeekPattern = True
                    mbYearDatePattern = False
                    msYearPattern = "Week"

                    iWeek = u.OverrideNull(row.Item("BySetPos"), 0)
                    If iWeek = -1 Then iWeek = 5
                    miWeekRange = iWeek

                    Dim Su As Int16 = u.OverrideNull(row.Item("Su"), 0)
                    Dim Mo As Int16 = u.OverrideNull(row.Item("Mo"), 0)
                    Dim Tu As Int16 = u.OverrideNull(row.Item("Tu"), 0)
                    Dim We As Int16 = u.OverrideNull(row.Item("We"), 0)
                    Dim Th As Int16 = u.OverrideNull(row.Item("Th"), 0)
                    Dim Fr As Int16 = u.OverrideNull(row.Item("Fr"), 0)
                    Dim Sa As Int16 = u.OverrideNull(row.Item("Sa"), 0)

                    If Mo = 1 And Tu = 1 And We = 1 And Th = 1 And Fr = 1 Then
                        miDayRange = 2 'weekday
                    ElseIf Su = 1 And Sa = 1 Then
                        miDayRange = 3 'weekendday
                    Else
                        If Su = 1 Then miDayRange = 4
                        If Mo = 1 Then miDayRange = 5
                        If Tu = 1 Then miDayRange = 6
                        If We = 1 Then miDayRange = 7
                        If Th = 1 Then miDayRange = 8
                        If Fr = 1 Then miDayRange = 9
                        If Sa = 1 Then miDayRange = 10
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Runs the walker for the pattern chosen by ParseSettings; the integer codes are passed where
    ''' enum parameters are declared and keep their numeric values.
    ''' </summary>
    Private Sub GetPattern()
        If mbDayPattern Then GetDayPattern(miDays)
        If mbWeekPattern Then GetWeekPattern()
        If mbMonthPattern Then GetMonthPattern(miWeekRange, miDayRange, miDays)
        If mbYearPattern Then GetYearPattern(Me.miDay, Me.miWeekRange, Me.miDayRange, Me.miMonthRange)
        If msRecurringEndType = "Date" Then mbRecurrEndDate = True
        If msRecurringEndType = "Occurence" Then mbRecurrDayLimit = True
    End Sub

    ''' <summary>
    ''' Resets pattern and limit state to zero, empty or False. It leaves alone the window dates,
    ''' dteRecurEnd, miRecurLimit, mbNoEndDate, cacheEvents and dtResult, and it sets
    ''' mbDayPatternWeekDay and miDay to False and 0 rather than to their declared defaults of True
    ''' and 1.
    ''' </summary>
    Public Sub Clear()
        miPattern = 0
        mbDayPattern = False
        msDayPattern = ""
        msDayPattern = ""
        mbDayPatternNumber = False
        msDayPattern = ""
        mbDayPatternWeekDay = False
        miDays = 0
        mbWeekPattern = False
        miWeeks = 0
        msDays = ""

        mbMonthPattern = False
        msMonthPattern = ""
        msMonthPattern = ""
        mbMonthDayPattern = False
        miMonthRange = 0
        miDays = 0
        msMonthPattern = ""
        mbMonthWeekPattern = False
        miWeekRange = 0
        miDayRange = 0
        miMonths = 0

        mbYearPattern = False
        msYearPattern = ""
        msYearPattern = ""
        mbYearDatePattern = False
        miDay = 0
        msYearPattern = ""
        mbYearWeekPattern = False
        miWeekRange = 0
        miDayRange = 0
        miMonthRange = 0

        mbRecurrDayLimit = False
        mbRecurrEndDate = False
    End Sub

    ''' <summary>
    ''' Adds one occurrence for LoopDate to dtResult unless an exception row covers it. The start
    ''' keeps the date of LoopDate and the local time of day of the original event, then goes
    ''' through ToUniversalTime; the end adds mlDuration.
    ''' </summary>
    Private Sub BuildReturn(ByVal CalendarKey As Long, ByVal LoopDate As Date)
        Dim row As DataRow
        Dim dteStart As Date
        Dim dteEnd As Date
        Dim AddNewRow As Boolean

        Dim mydate As String
        mydate = LoopDate.ToShortDateString
        ' For example, an event starting at 09:00 local and a loop date of the 4th give the 4th at
        ' 09:00 local, converted by mtzLocal.ToUniversalTime.
        dteStart = mtzLocal.ToUniversalTime(mydate & " " & Format(dteEventStartDate, "HH:mm:ss"))
        dteEnd = DateAdd(DateInterval.Minute, mlDuration, dteStart)

        ' With no exception view, every occurrence is added.
        If IsNothing(mdvEvents) Then
            AddNewRow = True
        Else
            ' Filters compare OriginalStart with short-date text, so only the dates of dteStart
            ' and dteEnd count. All-day events look from the start date up to the end date
            ' exclusive; timed events extend the range through the end date.
            If miAllDayEvent = 1 Then
                mdvEvents.RowFilter = "ParentKey = " & CalendarKey & " and OriginalStart >= '" & dteStart.ToShortDateString & "' and OriginalStart < '" & dteEnd.ToShortDateString & "'"
            Else
                mdvEvents.RowFilter = "ParentKey = " & CalendarKey & " and OriginalStart >= '" & dteStart.ToShortDateString & "' and OriginalStart < '" & dteEnd.AddDays(1).ToShortDateString & "'"
            End If
            ' Any matching exception row suppresses this occurrence.
            If mdvEvents.Count = 0 Then
                AddNewRow = True
            Else
                AddNewRow = False
            End If
        End If
        If AddNewRow Then
            row = dtResult.NewRow
            row.Item("CalendarKey") = CalendarKey
            row.Item("EventStart") = dteStart
            row.Item("EventEnd") = dteEnd
            dtResult.Rows.Add(row)
        End If

    End Sub

    ''' <summary>
    ''' Builds the empty result schema: CalendarKey as Int64, and EventStart and EventEnd as
    ''' DateTime. The local variable names differ from the column names, and callers use the column
    ''' names.
    ''' </summary>
    Public Function BuildResultTable() As DataTable

        Dim data As New DataTable("Events")

        Dim idColumn As New DataColumn
        idColumn.DataType = System.Type.GetType("System.Int64")
        idColumn.ColumnName = "CalendarKey"
        data.Columns.Add(idColumn)

        Dim DisplayOrder As New DataColumn
        DisplayOrder.DataType = System.Type.GetType("System.DateTime")
        DisplayOrder.ColumnName = "EventStart"
        data.Columns.Add(DisplayOrder)

        Dim ItemName As New DataColumn
        ItemName.DataType = System.Type.GetType("System.DateTime")
        ItemName.ColumnName = "EventEnd"
        data.Columns.Add(ItemName)

        Return data
    End Function

    ''' <summary>
    ''' Daily walker. Number mode emits a date when its day distance from the event date is a
    ''' multiple of DayNumber; weekday mode emits each Monday to Friday. loopday counts occurrences
    ''' for the count limit.
    ''' </summary>
    Public Sub GetDayPattern(Optional ByVal DayNumber As Integer = 1)
        Dim loopday As Integer = 0
        Dim loopinterval As Integer = 0
        dteLoopDate = dteStartDate
        ' In count mode the walk starts at the event start instead of the window start, so
        ' occurrences before the window use up the count even though they are not emitted.
        If mbRecurrDayLimit = True Then dteLoopDate = dteEventStartDate
        Do Until dteLoopDate > dteEndDate
            ' The end-date bound includes dteRecurEnd itself, since the walk stops only after the
            ' day that follows it.
            If dteLoopDate > dteRecurEnd.AddDays(1) Then Exit Sub
            If mbDayPatternNumber Then
                ' The short-date text is turned back into a Date for the comparison, so only the
                ' event's date counts, not its time of day.
                If dteLoopDate >= dteEventStartDate.ToShortDateString Then
                    ' Example with DayNumber 3 and an event on the 1st: the 4th gives 3 and the
                    ' 7th gives 6 Mod 3 = 0, so both are occurrences; the 5th gives 4 Mod 3 = 1
                    ' and is skipped.
                    loopinterval = DateDiff(DateInterval.Day, CDate(dteEventStartDate.ToShortDateString), dteLoopDate)
                    If loopinterval > DayNumber Then loopinterval = loopinterval Mod DayNumber
                    If (loopinterval = DayNumber Or loopinterval = 0) And RecurrLimit(dteLoopDate, loopday) = False Then
                        ' Dates before the window still count toward loopday but are not added.
                        If dteLoopDate >= dteStartDate Then BuildReturn(mlCalendarKey, dteLoopDate)
                        loopinterval = 1
                        loopday += 1
                    Else
                        loopinterval += 1
                    End If
                End If
            ElseIf mbDayPatternWeekDay Then
                If dteLoopDate >= dteEventStartDate.ToShortDateString Then
                    ' Weekday mode ignores DayNumber and emits every date that is not a Saturday
                    ' or Sunday.
                    If IsWeekEndDay(dteLoopDate) = False And RecurrLimit(dteLoopDate) = False Then
                        If dteLoopDate >= dteStartDate Then BuildReturn(mlCalendarKey, dteLoopDate)
                        loopday += 1
                    End If
                End If
            End If

            ' This runs after the counter may have reached the limit, so the walk ends right after
            ' the last allowed occurrence.
            If RecurrLimit(dteLoopDate, loopday) Then Exit Sub
            dteLoopDate = dteLoopDate.AddDays(1)
        Loop
    End Sub

    ''' <summary>
    ''' Weekly walker. It steps day by day from the event start and emits the days listed in msDays
    ''' only during week 1 of each miWeeks cycle; week boundaries fall on Sundays.
    ''' </summary>
    Sub GetWeekPattern()

        Dim loopday As Integer = 0
        Dim loopinterval As Integer
        Dim walk As Boolean = False
        Dim lookforFirstWeekDay As Boolean = False

        If Not Me.mobileCM Is Nothing And miAllDayEvent = 1 Then
            dteLoopDate = mobileCM.toUTCTime(dteEventStartDate, mlTimeZoneIndex)
        Else
            dteLoopDate = dteEventStartDate
        End If

        Do Until dteLoopDate > dteEndDate
            If dteLoopDate > dteRecurEnd.AddDays(1) Then Exit Sub
            ' The week counter starts at 1 and only begins advancing after the first occurrence,
            ' so the first cycle is anchored to the week of the first emitted day.
            If dteLoopDate >= dteEventStartDate.ToShortDateString Then
                If loopinterval = 0 Then loopinterval = 1
                If lookforFirstWeekDay = True Then loopinterval = WeekCounter(dteLoopDate.DayOfWeek, loopinterval)
            End If

            If dteLoopDate >= dteEventStartDate.ToShortDateString Then
                ' Example with miWeeks 2, days Monday and Wednesday, and a first occurrence on
                ' Monday the 6th: the 6th and 8th are emitted. Sunday the 12th moves to week 2,
                ' which is skipped, and Sunday the 19th wraps back to 1, so Monday the 20th is
                ' emitted.
                If InStr(msDays, dteLoopDate.DayOfWeek.ToString) >= 1 And RecurrLimit(dteLoopDate, loopday) = False Then
                    If loopinterval = 1 Then
                        If dteLoopDate >= dteStartDate Then BuildReturn(mlCalendarKey, dteLoopDate)
                        lookforFirstWeekDay = True
                        loopinterval = 1
                        loopday += 1
                    End If
                End If
            End If
            If RecurrLimit(dteLoopDate, loopday) Then Exit Sub
            dteLoopDate = dteLoopDate.AddDays(1)
        Loop
    End Sub

    ''' <summary>
    ''' Advances the week counter on Sundays and wraps it to 1 once it passes miWeeks, so with
    ''' miWeeks 3 it runs 1, 2, 3, 1; on other days it returns the count unchanged.
    ''' </summary>
    Private Function WeekCounter(ByVal Day As DayOfWeek, ByVal iWeekCount As Integer) As Integer
        If Day = DayOfWeek.Sunday Then
            iWeekCount += 1
            If iWeekCount > miWeeks Then iWeekCount = 1
        End If
        Return iWeekCount
    End Function

    ''' <summary>
    ''' Monthly walker. loopinterval numbers the months from the event's month, and only months
    ''' numbered 1 emit; within those months a date emits when its day equals iDay, or, for the
    ''' Nth-weekday form, when GetEventDay accepts it. loopweek counts occurrences for the count
    ''' limit.
    ''' </summary>
    Public Sub GetMonthPattern(Optional ByVal WeekRange As enWeekRange = enWeekRange.First, Optional ByVal DayRange As enDayRange = enDayRange.Day, Optional ByVal iDay As Integer = 0)
        Dim loopmonth As Integer = 0
        Dim loopinterval As Integer = 0
        Dim currentmonthnumber As Integer
        Dim iMyDay As Integer = Me.GetNumberofDays(dteStartDate)
        Dim loopweek As Integer
        Dim IsEventDay As Boolean = False
        ' The walk always starts at the event start, so in count mode every earlier occurrence is
        ' counted.
        dteLoopDate = dteEventStartDate
        currentmonthnumber = dteLoopDate.Month

        Do Until dteLoopDate > dteEndDate
            If dteLoopDate > dteRecurEnd.AddDays(1) Then Exit Sub
            If dteLoopDate >= dteEventStartDate.ToShortDateString Then
                If loopinterval = 0 Then loopinterval = 1
                ' Example with miMonths 3 and an event in January: February is 2, March 3, and
                ' April wraps to 1, so January, April, July and October emit; a value of 0 or 1
                ' gives every month.
                If dteLoopDate.Month <> currentmonthnumber Then
                    loopinterval += 1
                    currentmonthnumber = dteLoopDate.Month
                    If loopinterval > miMonths Then
                        loopinterval = 1
                    End If
                End If
            End If

            If mbMonthDayPattern Then
                ' A fixed day larger than the month length, such as 31 in April, never matches, so
                ' that month has no occurrence.
                If dteLoopDate.Day = iDay And RecurrLimit(dteLoopDate, loopweek) = False Then
                    If loopinterval = 1 Then
                        If dteLoopDate >= dteStartDate Then BuildReturn(mlCalendarKey, dteLoopDate)
                        loopweek += 1
                    End If
                End If
            ElseIf mbMonthWeekPattern Then
                ' GetEventDay is asked about every day, including months outside the cycle, but
                ' only cycle month 1 emits.
                IsEventDay = GetEventDay(dteLoopDate, DayRange, WeekRange)
                If IsEventDay And RecurrLimit(dteLoopDate, loopweek) = False Then
                    If loopinterval = 1 Then
                        If dteLoopDate >= dteStartDate Then BuildReturn(mlCalendarKey, dteLoopDate)
                        loopweek += 1
                    End If
                End If
            End If
            If RecurrLimit(dteLoopDate, loopweek) Then Exit Sub
            dteLoopDate = dteLoopDate.AddDays(1)
        Loop
    End Sub

    ''' <summary>
    ''' Yearly walker with no year interval: it emits in month miMonthRange of every year, either on
    ''' day iDay or on the day GetEventDay picks. The month test reads the miMonthRange field.
    ''' </summary>
    Public Sub GetYearPattern(Optional ByVal iDay As Integer = 0, Optional ByVal WeekRange As enWeekRange = enWeekRange.First, Optional ByVal DayRange As enDayRange = enDayRange.Day, Optional ByVal MonthRange As enMonthRange = enMonthRange.January)
        Dim loopday As Integer = 0
        Dim loopweek As Integer = 0
        Dim IsEventDay As Boolean = False

        Dim iEventDay As Integer = 0

        dteLoopDate = dteEventStartDate
        Do Until dteLoopDate > dteEndDate
            If dteLoopDate > dteRecurEnd.AddDays(1) Then Exit Sub
            If miMonthRange = dteLoopDate.Month Then
                If mbYearDatePattern Then
                    ' In the date form, once the count is reached no further date matches, but the
                    ' walk continues to the window end.
                    If dteLoopDate.Day = iDay And RecurrLimit(dteLoopDate, loopweek) = False Then
                        If dteLoopDate >= dteStartDate Then BuildReturn(mlCalendarKey, dteLoopDate)
                        loopweek += 1
                    End If
                ElseIf mbYearWeekPattern Then
                    IsEventDay = GetEventDay(dteLoopDate, DayRange, WeekRange)
                    If IsEventDay And RecurrLimit(dteLoopDate, loopweek) = False Then
                        If dteLoopDate >= dteStartDate Then BuildReturn(mlCalendarKey, dteLoopDate)
                        loopweek += 1
                    End If
                    If RecurrLimit(dteLoopDate, loopweek) Then Exit Sub
                End If
            End If

            dteLoopDate = dteLoopDate.AddDays(1)
        Loop
    End Sub

    ''' <summary>
    ''' Count mode takes priority: the result is True only when the counter equals miRecurLimit.
    ''' Otherwise, in end-date mode, it is True from the day after dteRecurEnd onward, judged on the
    ''' field dteLoopDate; with neither mode it is False.
    ''' </summary>
    Private Function RecurrLimit(ByVal myDate As Date, Optional ByVal iRecurrCount As Integer = 0) As Boolean
        If mbRecurrDayLimit Then
            If iRecurrCount = miRecurLimit Then
                Return True
            Else
                Return False
            End If
        ElseIf mbRecurrEndDate Then
            ' Example: a dteRecurEnd of the 10th at midnight gives a bound of the 11th, so the
            ' 10th passes and the 11th stops the walk.
            If dteLoopDate < dteRecurEnd.AddDays(1) Then
                Return False
            Else
                Return True
            End If
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Steps a local date forward one day at a time from StartDate until it passes five years after
    ''' EndDate.
    ''' </summary>
    Private Sub GetRecurrenceEndDate(ByVal StartDate As Date, ByVal EndDate As Date, ByVal iRecurrLimit As Long)
        Dim RecurEndDate As Date = StartDate
        Dim lastDate As Date = EndDate.AddYears(5)
        Dim loopcount As Integer = 0

        Do Until RecurEndDate > lastDate
            RecurEndDate = RecurEndDate.AddDays(1)
        Loop
    End Sub

    ''' <summary>
    ''' Decides whether myDate is the Nth day of the kind named by myDayRange in its month; week
    ''' range values 1 to 4 mean first to fourth, and Last means the final one. Comparisons go
    ''' through short-date text, so only the date part of myDate matters.
    ''' </summary>
    Private Function GetEventDay(ByVal myDate As Date, ByVal myDayRange As enDayRange, Optional ByVal myWeekRange As enWeekRange = enWeekRange.First, Optional ByVal sDay As String = "") As Boolean

        Dim StartDate As Date
        ' First day of myDate's month, built from month/1/year text; every search below starts
        ' from it or from the first of the next month.
        StartDate = CStr(myDate.Month) & "/1/" & CStr(myDate.Year)
        Dim tmpdate As Date
        Dim i As Int16, iWeekCount As Int16

        Select Case myDayRange
            ' Day form: First to Fourth mean the 1st to the 4th of the month, and Last means the
            ' final day.
            Case enDayRange.Day
                Select Case myWeekRange
                    Case enWeekRange.First
                        If myDate.Day = 1 Then
                            Return True
                        End If
                    Case enWeekRange.Second
                        If myDate.Day = 2 Then
                            Return True
                        End If
                    Case enWeekRange.Third
                        If myDate.Day = 3 Then
                            Return True
                        End If
                    Case enWeekRange.Fourth
                        If myDate.Day = 4 Then
                            Return True
                        End If
                    Case enWeekRange.Last
                        ' The first of the next month minus one day is the month's last day, for
                        ' example the 29th in a leap-year February.
                        If myDate.Day = StartDate.AddMonths(1).AddDays(-1).Day Then
                            Return True
                        End If
                End Select
            Case enDayRange.WeekDay
                Select Case myWeekRange
                    ' Weekday forms scan the first seven days, skip Saturday and Sunday, and stop
                    ' at the Nth weekday; seven days always hold five weekdays, so even the fourth
                    ' is always found.
                    Case enWeekRange.First
                        For i = 0 To 6
                            tmpdate = StartDate.AddDays(i)
                            If IsWeekEndDay(tmpdate) Then
                            Else
                                Exit For
                            End If
                        Next
                        If myDate.ToShortDateString = tmpdate Then
                            Return True
                        End If

                    Case enWeekRange.Second
                        ' Example for a month starting on a Saturday: the 3rd is weekday 1 and the
                        ' 4th is weekday 2, so the Second case ends on the 4th.
                        iWeekCount = 1
                        For i = 0 To 6
                            tmpdate = StartDate.AddDays(i)
                            If IsWeekEndDay(tmpdate) Then
                            Else
                                If iWeekCount = 2 Then
                                    Exit For
                                Else
                                    iWeekCount += 1
                                End If
                            End If
                        Next
                        If myDate.ToShortDateString = tmpdate Then
                            Return True
                        End If

                    Case enWeekRange.Third
                        iWeekCount = 1
                        For i = 0 To 6
                            tmpdate = StartDate.AddDays(i)
                            If IsWeekEndDay(tmpdate) Then
                            Else
                                If iWeekCount = 3 Then
                                    Exit For
                                Else
                                    iWeekCount += 1
                                End If
                            End If
                        Next
                        If myDate.ToShortDateString = tmpdate Then
                            Return True
                        End If

                    Case enWeekRange.Fourth
                        iWeekCount = 1
                        For i = 0 To 6
                            tmpdate = StartDate.AddDays(i)
                            If IsWeekEndDay(tmpdate) Then
                            Else
                                If iWeekCount = 4 Then
                                    Exit For
                                Else
                                    iWeekCount += 1
                                End If

                            End If

                        Next
                        If myDate.ToShortDateString = tmpdate Then
                            Return True
                        End If

                    Case enWeekRange.Last
                        iWeekCount = 1
                        ' Steps back from the first of the next month; i = 0 lies in the next
                        ' month and fails the month test, so the first weekday found going back is
                        ' the last weekday of myDate's month.
                        For i = 0 To -6 Step -1
                            tmpdate = StartDate.AddMonths(1).AddDays(i)
                            If IsWeekEndDay(tmpdate) = False And myDate.Month = tmpdate.Month Then
                                Exit For
                            End If
                        Next
                        If myDate.ToShortDateString = tmpdate Then
                            Return True
                        End If
                End Select
            Case enDayRange.WeekEndDay
                Select Case myWeekRange
                    ' Weekend forms count Saturdays and Sundays from the 1st; First and Second
                    ' scan only the first seven days, which always contain two weekend days.
                    Case enWeekRange.First
                        For i = 0 To 6
                            tmpdate = StartDate.AddDays(i)
                            If IsWeekEndDay(tmpdate) Then
                                Exit For
                            End If
                        Next
                        If myDate.ToShortDateString = tmpdate Then
                            Return True
                        End If

                    Case enWeekRange.Second
                        iWeekCount = 1
                        For i = 0 To 6
                            tmpdate = StartDate.AddDays(i)
                            If IsWeekEndDay(tmpdate) Then
                                If iWeekCount = 2 Then
                                    Exit For
                                Else
                                    iWeekCount += 1
                                End If
                            End If
                        Next
                        If myDate.ToShortDateString = tmpdate Then
                            Return True
                        End If

                    ' Third and Fourth jump from a Monday straight to Saturday by adding 5 days.
                    ' Example for a month starting on a Wednesday: Saturday the 4th and Sunday the
                    ' 5th are the first two, then Monday the 6th jumps to Saturday the 11th, the
                    ' third.
                    Case enWeekRange.Third
                        iWeekCount = 1
                        i = 0
                        tmpdate = StartDate.AddDays(i)
                        ' The loop also stops when the search leaves myDate's month; tmpdate then
                        ' lies in the next month and cannot equal myDate.
                        Do While iWeekCount < 4 And myDate.Month = tmpdate.Month
                            If IsWeekEndDay(tmpdate) Then
                                If iWeekCount = 3 Then
                                    Exit Do
                                Else
                                    iWeekCount += 1
                                End If
                            End If

                            If tmpdate.DayOfWeek = DayOfWeek.Monday Then
                                i = i + 5
                            Else
                                i += 1
                            End If
                            tmpdate = StartDate.AddDays(i)
                        Loop

                        If myDate.ToShortDateString = tmpdate Then
                            Return True
                        End If

                    Case enWeekRange.Fourth
                        iWeekCount = 1
                        i = 0
                        tmpdate = StartDate.AddDays(i)
                        Do While iWeekCount < 5 And myDate.Month = tmpdate.Month
                            If IsWeekEndDay(tmpdate) Then
                                If iWeekCount = 4 Then
                                    Exit Do
                                Else
                                    iWeekCount += 1
                                End If
                            End If

                            If tmpdate.DayOfWeek = DayOfWeek.Monday Then
                                i = i + 5
                            Else
                                i += 1
                            End If
                            tmpdate = StartDate.AddDays(i)
                        Loop
                        If myDate.ToShortDateString = tmpdate Then
                            Return True
                        End If

                    Case enWeekRange.Last
                        iWeekCount = 1
                        ' Same backward scan as the weekday Last case, stopping at the final
                        ' Saturday or Sunday of the month.
                        For i = 0 To -6 Step -1
                            tmpdate = StartDate.AddMonths(1).AddDays(i)
                            If IsWeekEndDay(tmpdate) And myDate.Month = tmpdate.Month Then
                                Exit For
                            End If
                        Next
                        If myDate.ToShortDateString = tmpdate Then
                            Return True
                        End If
                End Select
            ' Named-day forms: StartDate plus the weekday number minus StartDate.DayOfWeek lands
            ' on that weekday in the Sunday-based week holding the 1st. If that falls before the
            ' 1st it moves a week on, and Second to Fourth add 7, 14 or 21 days more.
            Case enDayRange.Saturday
                Select Case myWeekRange
                    Case enWeekRange.First
                        ' Saturday is 6, the largest DayOfWeek value, so this offset is never
                        ' negative and the first Saturday is never earlier than the 1st.
                        tmpdate = StartDate.AddDays(6 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then tmpdate = tmpdate.AddDays(7)
                    Case enWeekRange.Second
                        tmpdate = StartDate.AddDays(6 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(14)
                        Else
                            tmpdate = tmpdate.AddDays(7)
                        End If

                    Case enWeekRange.Third
                        tmpdate = StartDate.AddDays(6 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(21)
                        Else
                            tmpdate = tmpdate.AddDays(14)
                        End If

                    Case enWeekRange.Fourth
                        tmpdate = StartDate.AddDays(6 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(28)
                        Else
                            tmpdate = tmpdate.AddDays(21)
                        End If

                    ' Last: walk back from the month's final day to the first Saturday found,
                    ' which takes at most six steps.
                    Case enWeekRange.Last
                        tmpdate = StartDate.AddMonths(1).AddDays(-1)
                        Do Until tmpdate.DayOfWeek = DayOfWeek.Saturday
                            tmpdate = tmpdate.AddDays(-1)
                        Loop
                End Select
                If tmpdate.ToShortDateString = myDate.ToShortDateString Then Return True
            Case enDayRange.Sunday
                Select Case myWeekRange
                    Case enWeekRange.First
                        ' For Sunday the offset 0 - DayOfWeek is zero or negative, so it lands on
                        ' the 1st only when the 1st is a Sunday, and otherwise moves a week
                        ' forward.
                        tmpdate = StartDate.AddDays(0 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then tmpdate = tmpdate.AddDays(7)
                    Case enWeekRange.Second
                        tmpdate = StartDate.AddDays(0 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(14)
                        Else
                            tmpdate = tmpdate.AddDays(7)
                        End If

                    Case enWeekRange.Third
                        tmpdate = StartDate.AddDays(0 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(21)
                        Else
                            tmpdate = tmpdate.AddDays(14)
                        End If

                    Case enWeekRange.Fourth
                        tmpdate = StartDate.AddDays(0 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(28)
                        Else
                            tmpdate = tmpdate.AddDays(21)
                        End If

                    Case enWeekRange.Last
                        tmpdate = StartDate.AddMonths(1).AddDays(-1)
                        Do Until tmpdate.DayOfWeek = DayOfWeek.Sunday
                            tmpdate = tmpdate.AddDays(-1)
                        Loop
                End Select
                If tmpdate.ToShortDateString = myDate.ToShortDateString Then Return True
            Case enDayRange.Monday
                Select Case myWeekRange
                    Case enWeekRange.First
                        ' Example for a month starting on a Wednesday (3): 1 - 3 gives the Monday
                        ' two days before the 1st, which First moves to the 6th; Second adds 14
                        ' instead, giving the 13th.
                        tmpdate = StartDate.AddDays(1 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then tmpdate = tmpdate.AddDays(7)
                    Case enWeekRange.Second
                        tmpdate = StartDate.AddDays(1 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(14)
                        Else
                            tmpdate = tmpdate.AddDays(7)
                        End If

                    Case enWeekRange.Third
                        tmpdate = StartDate.AddDays(1 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(21)
                        Else
                            tmpdate = tmpdate.AddDays(14)
                        End If

                    Case enWeekRange.Fourth
                        tmpdate = StartDate.AddDays(1 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(28)
                        Else
                            tmpdate = tmpdate.AddDays(21)
                        End If

                    Case enWeekRange.Last
                        tmpdate = StartDate.AddMonths(1).AddDays(-1)
                        Do Until tmpdate.DayOfWeek = DayOfWeek.Monday
                            tmpdate = tmpdate.AddDays(-1)
                        Loop
                End Select
                If tmpdate.ToShortDateString = myDate.ToShortDateString Then Return True
            Case enDayRange.Tuesday
                Select Case myWeekRange
                    Case enWeekRange.First
                        tmpdate = StartDate.AddDays(2 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then tmpdate = tmpdate.AddDays(7)
                    Case enWeekRange.Second
                        tmpdate = StartDate.AddDays(2 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(14)
                        Else
                            tmpdate = tmpdate.AddDays(7)
                        End If

                    Case enWeekRange.Third
                        tmpdate = StartDate.AddDays(2 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(21)
                        Else
                            tmpdate = tmpdate.AddDays(14)
                        End If

                    Case enWeekRange.Fourth
                        tmpdate = StartDate.AddDays(2 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(28)
                        Else
                            tmpdate = tmpdate.AddDays(21)
                        End If

                    Case enWeekRange.Last
                        tmpdate = StartDate.AddMonths(1).AddDays(-1)
                        Do Until tmpdate.DayOfWeek = DayOfWeek.Tuesday
                            tmpdate = tmpdate.AddDays(-1)
                        Loop
                End Select
                If tmpdate.ToShortDateString = myDate.ToShortDateString Then Return True
            Case enDayRange.Wednesday
                Select Case myWeekRange
                    Case enWeekRange.First
                        tmpdate = StartDate.AddDays(3 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then tmpdate = tmpdate.AddDays(7)
                    Case enWeekRange.Second
                        tmpdate = StartDate.AddDays(3 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(14)
                        Else
                            tmpdate = tmpdate.AddDays(7)
                        End If

                    Case enWeekRange.Third
                        tmpdate = StartDate.AddDays(3 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(21)
                        Else
                            tmpdate = tmpdate.AddDays(14)
                        End If

                    Case enWeekRange.Fourth
                        tmpdate = StartDate.AddDays(3 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(28)
                        Else
                            tmpdate = tmpdate.AddDays(21)
                        End If

                    Case enWeekRange.Last
                        tmpdate = StartDate.AddMonths(1).AddDays(-1)
                        Do Until tmpdate.DayOfWeek = DayOfWeek.Wednesday
                            tmpdate = tmpdate.AddDays(-1)
                        Loop
                End Select
                If tmpdate.ToShortDateString = myDate.ToShortDateString Then Return True
            Case enDayRange.Thursday
                Select Case myWeekRange
                    Case enWeekRange.First
                        tmpdate = StartDate.AddDays(4 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then tmpdate = tmpdate.AddDays(7)
                    Case enWeekRange.Second
                        tmpdate = StartDate.AddDays(4 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(14)
                        Else
                            tmpdate = tmpdate.AddDays(7)
                        End If

                    Case enWeekRange.Third
                        tmpdate = StartDate.AddDays(4 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(21)
                        Else
                            tmpdate = tmpdate.AddDays(14)
                        End If

                    Case enWeekRange.Fourth
                        tmpdate = StartDate.AddDays(4 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(28)
                        Else
                            tmpdate = tmpdate.AddDays(21)
                        End If

                    Case enWeekRange.Last
                        tmpdate = StartDate.AddMonths(1).AddDays(-1)
                        Do Until tmpdate.DayOfWeek = DayOfWeek.Thursday
                            tmpdate = tmpdate.AddDays(-1)
                        Loop
                End Select
                If tmpdate.ToShortDateString = myDate.ToShortDateString Then Return True
            Case enDayRange.Friday
                Select Case myWeekRange
                    Case enWeekRange.First
                        tmpdate = StartDate.AddDays(5 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then tmpdate = tmpdate.AddDays(7)
                    Case enWeekRange.Second
                        tmpdate = StartDate.AddDays(5 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(14)
                        Else
                            tmpdate = tmpdate.AddDays(7)
                        End If

                    Case enWeekRange.Third
                        tmpdate = StartDate.AddDays(5 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(21)
                        Else
                            tmpdate = tmpdate.AddDays(14)
                        End If

                    Case enWeekRange.Fourth
                        tmpdate = StartDate.AddDays(5 - StartDate.DayOfWeek)
                        If tmpdate < StartDate Then
                            tmpdate = tmpdate.AddDays(28)
                        Else
                            tmpdate = tmpdate.AddDays(21)
                        End If

                    Case enWeekRange.Last
                        tmpdate = StartDate.AddMonths(1).AddDays(-1)
                        Do Until tmpdate.DayOfWeek = DayOfWeek.Friday
                            tmpdate = tmpdate.AddDays(-1)
                        Loop
                End Select
                If tmpdate.ToShortDateString = myDate.ToShortDateString Then Return True
        End Select

        ' Any code or week range without a match, such as the unset day code 0, ends here with
        ' False.
        Return False
    End Function

    ''' <summary>
    ''' Counts the days from myDate through the end of its month, including myDate itself, so 30
    ''' January gives 2; the target month comes from AddMonths(1), which also works on the 31st.
    ''' </summary>
    Private Function GetDaysRemaining(ByVal myDate As Date) As Integer
        Dim iDayCount As Integer = 0
        Dim iCurrentMonthNumber As Integer = myDate.AddMonths(1).Month

        Do Until myDate.Month = iCurrentMonthNumber
            iDayCount += 1
            myDate = myDate.AddDays(1)
        Loop

        Return iDayCount
    End Function

    ''' <summary>
    ''' Adds one to the count on Sundays, like WeekCounter but without wrapping.
    ''' </summary>
    Private Function CountSunday(ByVal Day As DayOfWeek, ByVal iWeekCount As Integer) As Integer
        If Day = DayOfWeek.Sunday Then
            Return iWeekCount + 1
        Else
            Return iWeekCount
        End If
    End Function

    ''' <summary>
    ''' Counts day steps from dteStart until the date passes dteEndDate, so a start on the 1st and
    ''' an end on the 3rd at the same time of day give 3, and a start after the end gives 0. No
    ''' return type is declared, so the result is returned as Object.
    ''' </summary>
    Private Function GetNumberofDays(ByVal dteStart As Date)
        Dim tmpDate As Date = dteStart
        Dim iCount As Integer = 0
        Do Until tmpDate > dteEndDate
            iCount += 1
            tmpDate = tmpDate.AddDays(1)
        Loop
        Return iCount
    End Function

    ''' <summary>
    ''' Saturday and Sunday are the weekend days for every weekday and weekend test in this class.
    ''' </summary>
    Private Function IsWeekEndDay(ByVal myDate As Date) As Boolean
        If myDate.DayOfWeek = DayOfWeek.Saturday Or myDate.DayOfWeek = DayOfWeek.Sunday Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Counts the days from dteStartDate through dteEndDate that match DayType; for the Day type it
    ''' compares names, because enDay numbers differ from DayOfWeek numbers.
    ''' </summary>
    Private Function DayCount(ByVal DayType As enDayType, Optional ByVal Day As enDay = enDay.Monday) As Integer
        Dim dteDate As Date = dteStartDate
        Dim ioutput As Integer
        Do Until dteDate > dteEndDate
            Select Case DayType
                Case enDayType.Day
                    If dteDate.DayOfWeek.ToString = Day.ToString Then
                        ioutput += 1
                    End If
                Case enDayType.WeekDay
                    If dteDate.DayOfWeek <> DayOfWeek.Saturday And dteDate.DayOfWeek <> DayOfWeek.Sunday Then
                        ioutput += 1
                    End If
                Case enDayType.WeekEndDay
                    If dteDate.DayOfWeek = DayOfWeek.Saturday Or dteDate.DayOfWeek = DayOfWeek.Sunday Then
                        ioutput += 1
                    End If
            End Select
            dteDate = dteDate.AddDays(1)
        Loop

        Return ioutput
    End Function

    ''' <summary>
    ''' Monday is 1 and Sunday 7 here, unlike DayOfWeek, where Sunday is 0, so values are matched by
    ''' name and not by number.
    ''' </summary>
    Public Enum enDay As Integer
        Monday = 1
        Tuesday = 2
        Wednesday = 3
        Thursday = 4
        Friday = 5
        Saturday = 6
        Sunday = 7
    End Enum

    Public Enum enDayType As Integer
        Day = 1
        WeekDay = 2
        WeekEndDay = 3
    End Enum

    ''' <summary>
    ''' Last is 5, the value ParseSettings stores for BySetPos -1.
    ''' </summary>
    Public Enum enWeekRange As Integer
        First = 1
        Second = 2
        Third = 3
        Fourth = 4
        Last = 5
    End Enum

    ''' <summary>
    ''' Values match the miDayRange codes from ParseSettings; Sunday is 4, so Sunday to Saturday run
    ''' from 4 to 10 in DayOfWeek order.
    ''' </summary>
    Public Enum enDayRange As Integer
        Day = 1
        WeekDay = 2
        WeekEndDay = 3
        Monday = 5
        Tuesday = 6
        Wednesday = 7
        Thursday = 8
        Friday = 9
        Saturday = 10
        Sunday = 4
    End Enum

    ''' <summary>
    ''' Values equal the Date.Month numbers.
    ''' </summary>
    Public Enum enMonthRange As Integer
        January = 1
        Feburay = 2
        March = 3
        April = 4
        May = 5
        June = 6
        July = 7
        August = 8
        September = 9
        October = 10
        November = 11
        December = 12
    End Enum

End Class
End Namespace
