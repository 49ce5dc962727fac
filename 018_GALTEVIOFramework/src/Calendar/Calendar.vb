' Builds HTML calendar views from events added through AddEvent: a month grid with floating
' multi-day bars, a month summary list, a week list, a single-day time grid and a five-day time
' grid. Each event is stored once in moRSEvents, and events spanning days are also split into one
' row per visible week in moRSEventMD. Setting the month or year recomputes the visible
' Sunday-to-Saturday range, and AddEvent uses that range to assign week indexes, so the range
' should be set before events are added. RenderMonthCalendar fills the multi-day slot grid and the
' per-week heights that RenderMonthMDEvents and SlideJS need afterwards. RowFilter and Sort on the
' two views are shared state that each query rewrites before it reads.
Imports System.Text

Namespace Calendar
Public Class Calendar


    ''' <summary>
    ''' Month shown by the month views, kept within 1 to 12 by SelectedMonth; together with miYear
    ''' it drives SetCalendarLimits.
    ''' </summary>
    Private miMonth As Long
    Private miYear As Long

    Private msUserAgent As String

    Private mbClientLogin As Boolean

    Private msStartDate As String 'HTML Form 0
    Private msEndDate As String 'HTML form 1

    Private miCurrWeek As Long
    Private miWeekIdx As Long
    Private miCurrDay As Long

    Private mdteStartDate As DateTime
    Private mdteEndDate As DateTime
    ''' <summary>
    ''' Number of week rows in the visible range, set by SetCalendarLimits; it bounds the first
    ''' index of the slot grid and the height arrays, and AddEvent drops week rows outside 1 to this
    ''' value.
    ''' </summary>
    Private miMaxWeeks As Long
    Private miStartWeek As Long
    Private miEndWeek As Long
    Private sDayClass As String
    Private iWeekHeight As Long
    Private miTasks As Long

    Private msDayClass1 As String
    Private msAltDayClass1 As String
    Private msDayClass2 As String
    Private msDayClassToday As String

    ''' <summary>
    ''' Week-of-year number of the first visible Sunday, used by WeekIndex when no date is given, so
    ''' that this week maps to row 1.
    ''' </summary>
    Private miBaseWeek As Long
    Private mlTheme As Long
    Private mbAllowAddNew As Boolean
    Private mbShowRegularWeek As Boolean
    ''' <summary>
    ''' Read by SetCalendarLimits only; it takes effect on the next month or year assignment, not on
    ''' its own.
    ''' </summary>
    Private mbDateFlag As Boolean

    Private u As New Utilities
    ''' <summary>
    ''' Pixel height of each week row of the month grid, indexed 1 to miMaxWeeks and filled by
    ''' CalcWeekHeights.
    ''' </summary>
    Private malWeekHeights() As Long
    ''' <summary>
    ''' Height of each week row up to the end of its single-day events, before the multi-day bars;
    ''' CalcMDTop places bars just below it.
    ''' </summary>
    Private malWeekSDHeights() As Long


    ''' <summary>
    ''' Slot grid of multi-day bars indexed by week, weekday 1 to 7 and slot, holding "type-key" for
    ''' the bar in that slot or an empty string when free.
    ''' </summary>
    Private malMDEventPos(1, 1, 1) As String
    ''' <summary>
    ''' Equals the number of rows in moRSEventMD after each AddEvent, and serves as the slot depth
    ''' of the grid.
    ''' </summary>
    Private miMaxMDs As Long
    ''' <summary>
    ''' Script bodies rebuilt by RenderMonthMDEvents and joined by SlideJS, so SlideJS needs
    ''' RenderMonthMDEvents to have run first.
    ''' </summary>
    Private msbMoveLeft As StringBuilder
    Private msbMoveRight As StringBuilder

    Private malDayEventPos(1, 1) As Long
    Private miMaxDayEvents As Long

    ''' <summary>
    ''' Pixel and character layout values, all assigned in the constructor; CalcWeekHeights,
    ''' CalcMDTop and RenderMonthMDEvents must use the same ones for bars to line up with the table
    ''' cells.
    ''' </summary>
    Private kDefHeight As Long
    Private kDayNumHeight As Long
    Private kSDHeight As Long
    Private kMDHeight As Long
    Private kSDMDSpace As Long
    Private kMDMDSpace As Long
    Private kBottomSpace As Long
    Private kTopOffset As Long
    Private kBorderHeight As Long
    Private kDayWidth As Long
    Private kLeftOffset As Long
    Private kSlideOffset As Long
    Private kBorderWidth As Long
    Private kBgColorMilestone As String
    Private kBgColorForm As String
    Private kTypeCalendar As Long
    Private kTypeMilestone As Long
    Private kTypeForm As Long
    Private kTypeTask As Long
    Private kSDMaxChars As Long
    ''' <summary>
    ''' Horizontal shift, in pixels, applied to every bar by the generated MoveMDLeft script.
    ''' </summary>
    Private miSlideOffset As Short = -60

    ''' <summary>
    ''' One row per added event, used by every view; the month grid reads its Week and WeekDay
    ''' columns and the time grids read StartTime and EndTime.
    ''' </summary>
    Public moRSEvents As DataView
    ''' <summary>
    ''' One row per event per visible week spanned, for events shown as bars; only the month grid
    ''' reads it.
    ''' </summary>
    Private moRSEventMD As DataView
    Private d As New DAL
    Private s As DBSession


    'DLL - DIRECT
    Public Property Session() As DBSession
        Get
            ' Returns the session last assigned.
            Session = s
        End Get
        Set(ByVal Value As DBSession)
            ' The same session is handed to the utility object too; MonthSummary and GetCellEvents
            ' read its Culture, so it must be set before those calls.
            s = Value
            u.s = s

        End Set
    End Property

    ''' <summary>
    ''' Base vertical offset added to every bar top in CalcMDTop; changing it moves all multi-day
    ''' bars together.
    ''' </summary>
    Public Property TopOffset() As Long
        Get
            TopOffset = kTopOffset
        End Get
        Set(ByVal Value As Long)
            kTopOffset = Value
        End Set
    End Property
    Public Property ClientVendorLogin() As Boolean
        Get
            ClientVendorLogin = mbClientLogin
        End Get
        Set(ByVal Value As Boolean)
            mbClientLogin = Value
        End Set
    End Property

    Public Property AllowAddNew() As Boolean
        Get
            AllowAddNew = mbAllowAddNew
        End Get
        Set(ByVal Value As Boolean)
            mbAllowAddNew = Value
        End Set
    End Property

    ''' <summary>
    ''' Values outside 1 to 12 are silently ignored; a valid value immediately recomputes the
    ''' visible range.
    ''' </summary>
    Public WriteOnly Property SelectedMonth() As Long
        Set(ByVal Value As Long)
            If (Value >= 1 And Value <= 12) Then
                miMonth = Value
                SetCalendarLimits()
            End If
        End Set
    End Property

    Public WriteOnly Property SelectedYear() As Long
        Set(ByVal Value As Long)
            ' Years outside this range are silently ignored, leaving the previous year and range
            ' in place.
            If Value >= 1955 And Value <= 2049 Then
                miYear = Value
                SetCalendarLimits()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only changes the week-numbering choice inside SetCalendarLimits, so it must be set before
    ''' SelectedMonth or SelectedYear to have any effect.
    ''' </summary>
    Public WriteOnly Property SetDateFlag() As Boolean
        Set(ByVal Value As Boolean)
            mbDateFlag = Value
        End Set
    End Property

    Public ReadOnly Property Events() As DataView
        Get
            Events = moRSEvents
        End Get
    End Property

    Public ReadOnly Property EventCount() As Long
        Get
            ' Clearing the filter makes the count cover every stored event, and leaves the view
            ' unfiltered after the call.
            moRSEvents.RowFilter = ""
            EventCount = moRSEvents.Count
        End Get
    End Property


    Public Property StartDate() As Date
        Get
            StartDate = mdteStartDate
        End Get
        Set(ByVal Value As Date)
            ' Assigning this does not recompute miMaxWeeks or miBaseWeek; the day, week and
            ' work-week views start from this value directly.
            mdteStartDate = Value
        End Set
    End Property

    Public Property EndDate() As Date
        Get
            EndDate = mdteEndDate
        End Get
        Set(ByVal Value As Date)
            mdteEndDate = Value
        End Set
    End Property

    Public Property Theme() As Long
        Get
            Theme = mlTheme
        End Get
        Set(ByVal Value As Long)
            mlTheme = Value
        End Set
    End Property

    Public ReadOnly Property SlideJS() As String
        Get
            ' Joins the MoveMDLeft and MoveMDRight function texts built by the last
            ' RenderMonthMDEvents call, separated by a line break.
            SlideJS = msbMoveLeft.ToString & vbCrLf & msbMoveRight.ToString()
        End Get
    End Property

    Public Property ShowRegularWeek() As Boolean
        Get
            ShowRegularWeek = mbShowRegularWeek
        End Get
        Set(ByVal Value As Boolean)
            mbShowRegularWeek = Value
        End Set
    End Property

    ' Adds EventType, Key, Subject, Description, Location, StartTime, EndTime, EventColor, Href, DisplayType

    Public Sub AddEvent(ByRef EventType As Long, ByRef Key As Long, ByRef Subject As String, ByRef Description As String, ByRef Location As String, ByRef StartTime As DateTime, ByRef EndTime As DateTime, ByRef EventColor As String, ByRef Href As String, ByRef DisplayType As Long, Optional ByVal PopupDescription As String = "", Optional ByVal ShowTimeAs As Short = 3)


        ' Takes one event and stores it in both views: one row in moRSEvents always, plus one row
        ' per visible week in moRSEventMD when it spans days or is flagged DisplayType 2. Empty
        ' Href is stored as "#", and the popup text is passed through the utility's JSSafe before
        ' storage.
        Dim i As Long
        Dim dteTmpStartDate As DateTime
        Dim dteTmpEndDate As DateTime
        Dim lWeekFrom As Long
        Dim lWeekTo As Long
        Dim r As DataRowView


        ' Converting through the short date string drops the time of day, so these two hold
        ' midnight of the start and end days.
        dteTmpStartDate = StartTime.ToShortDateString
        dteTmpEndDate = EndTime.ToShortDateString
        ' With a date passed, WeekIndex counts week boundaries from the first visible Sunday; a
        ' Wednesday ten days after that Sunday gives DateDiff 1 and week index 2.
        lWeekFrom = WeekIndex(DatePart("ww", dteTmpStartDate), dteTmpStartDate)
        lWeekTo = WeekIndex(DatePart("ww", dteTmpEndDate), dteTmpEndDate)

        ' Lowering lWeekFrom makes the two week indexes differ, so the per-week branch below
        ' treats the row in lWeekTo as a continuation that starts at weekday 1.
        If lWeekFrom = lWeekTo And dteTmpStartDate < mdteStartDate Then
            lWeekFrom -= 1
        End If

        ' An end day before the start day stores nothing in either view.
        If dteTmpStartDate > dteTmpEndDate Then
            Exit Sub
        End If

        '**********************************************************************************
        '*** IF IT'S A MULTIDAY EVENT, WE CALCULATE HOW MANY WEEKS IT SPANS AND CREATE A
        '*** SEPARATE ENTRY FOR EACH WEEK.
        '**********************************************************************************
        If DisplayType = 2 Or dteTmpStartDate <> dteTmpEndDate Then
            ' Weeks outside the visible rows are skipped, so a long event is clipped to the shown
            ' range; an event from a Thursday in week 2 to a Tuesday in week 3 yields a week 2 row
            ' for days 5 to 7 and a week 3 row for days 1 to 3.
            For i = lWeekFrom To lWeekTo
                If i >= 1 And i <= miMaxWeeks Then
                    ' Create a new RowView Object
                    With moRSEventMD
                        r = .AddNew
                        r("EventType") = EventType
                        r("Key") = Key
                        r("Subject") = Subject
                        r("Description") = Description
                        r("PopupDescription") = u.JSSafe(PopupDescription, False)
                        r("Location") = Location
                        r("EventColor") = EventColor
                        If Len(Href) = 0 Then
                            r("Href") = "#"
                        Else
                            r("Href") = Href
                        End If
                        ' Every week row is stored as a bar, even for a same-day event that only
                        ' carried DisplayType 2.
                        r("DisplayType") = 2
                        r("StartDate") = dteTmpStartDate
                        r("EndDate") = dteTmpEndDate
                        r("Week") = i
                        r("ShowTimeAs") = ShowTimeAs

                        ' Within one week the bar runs from the real start weekday to the real end
                        ' weekday, counted with Sunday as 1.
                        If lWeekFrom = lWeekTo Then
                            r("StartWeekDay") = Weekday(dteTmpStartDate, vbSunday)
                            r("EndWeekDay") = Weekday(dteTmpEndDate, vbSunday)
                        Else
                            'If it continues the same day previous week, start at day 1
                            If i = lWeekFrom Then
                                r("StartWeekDay") = Weekday(dteTmpStartDate, vbSunday)
                            Else
                                r("StartWeekDay") = 1
                            End If
                            If i = lWeekTo Then
                                r("EndWeekDay") = Weekday(dteTmpEndDate, vbSunday)
                            Else
                                r("EndWeekDay") = 7
                            End If
                        End If

                        r.EndEdit()
                        ' Keeping this equal to the total bar rows guarantees the slot grid is
                        ' deep enough: no day can hold more bars than there are rows.
                        miMaxMDs = moRSEventMD.Count
                    End With
                End If
            Next
        End If

        '**********************************************************************************
        '*** NO MATTER WHAT TYPE OF EVENT IT IS, WE NEED TO STORE AT LEAST 1 INSTANCE OF IT
        '*** IN THE ORIGINAL RECORDSET.
        '**********************************************************************************
        ' Create a new DataSet Object
        With moRSEvents
            r = .AddNew
            r("EventType") = EventType
            r("Key") = Key
            r("Subject") = Subject
            r("Description") = Description
            r("PopupDescription") = u.JSSafe(PopupDescription, False)
            r("Location") = Location
            r("StartDate") = dteTmpStartDate
            r("EndDate") = dteTmpEndDate
            r("StartTime") = StartTime
            r("EndTime") = EndTime
            r("EventColor") = EventColor
            ' This week number comes from the week-of-year path of WeekIndex, relative to
            ' miBaseWeek, not from the date difference used for the bar rows.
            r("Week") = WeekIndex(DatePart("ww", dteTmpStartDate))
            ' Sunday is 1 and Saturday 7; CalcWeekHeights counts single-day events per column with
            ' this value.
            r("WeekDay") = Weekday(dteTmpStartDate, vbSunday)
            r("ShowTimeAs") = ShowTimeAs
            If Len(Href) = 0 Then
                r("Href") = "#"
            Else
                r("Href") = Href
            End If
            ' Any event whose start and end days differ is stored as type 2, so the single-day
            ' queries that filter on DisplayType 1 never see it.
            If dteTmpStartDate <> dteTmpEndDate Then
                r("DisplayType") = 2
            Else
                r("DisplayType") = DisplayType
            End If
            r.EndEdit()
        End With

    End Sub

    Public Function RenderMonthCalendar() As String

        ' The order matters: heights need the slot counts from CalcMDEventPos, and CreateMonth
        ' sizes each row from the heights; RenderMonthMDEvents reuses both afterwards.
        CalcMDEventPos()
        CalcWeekHeights()

        RenderMonthCalendar = CreateMonth()

    End Function

    ' This will update the Multiday Event array and keep track of which
    ' positions are available when we build out the SD events
    Private Sub CalcMDEventPos()

        Dim lWeekIdx As Long
        Dim lDayIdx As Long
        Dim sRowFilter As String
        Dim lEventKey As Integer
        Dim lMaxWeekPos As Long
        Dim lThisWeekPos As Long
        Dim lEventType As Long
        Dim lWeekCount As Long
        Dim lEndDayIdx As Long


        ' ReDim without Preserve discards the previous grid, so the slots are rebuilt from scratch
        ' on every render.
        ReDim malMDEventPos(miMaxWeeks, 7, miMaxMDs)
        ResetMDEventPos()


        ' Bars are placed in week then start-day order, each taking the lowest slot free on its
        ' start day and keeping that slot for the rest of its days. Example: A on Monday to
        ' Wednesday takes slot 1 on days 2 to 4; B starting Tuesday finds slot 1 taken on day 3
        ' and gets slot 2.
        For lWeekIdx = 1 To miMaxWeeks
            'Set the Start Date
            For lDayIdx = 1 To 7
                sRowFilter = "Week = " & lWeekIdx & " and StartWeekDay = " & lDayIdx

                moRSEventMD.RowFilter = sRowFilter

                Dim row As DataRowView
                For Each row In moRSEventMD

                    lEventKey = row("Key")
                    lEndDayIdx = row("EndWeekDay")
                    lEventType = row("EventType")

                    ' Only the start day is checked for a free slot; the following days are
                    ' reserved in that same slot.
                    lThisWeekPos = GetNextMDEventPos(lWeekIdx, lDayIdx)

                    'we found an available spot for this event
                    malMDEventPos(lWeekIdx, lDayIdx, lThisWeekPos) = CStr(lEventType) & "-" & CStr(lEventKey)

                    'Now that we have determined the next open position, we can populate the Week Pos array 
                    If lEndDayIdx <> lDayIdx Then
                        ' Single-day bars already occupy their one cell from the line above, so
                        ' only longer bars need the reservation loop.
                        ReserveMDEventPos(lWeekIdx, lDayIdx, lEndDayIdx, lThisWeekPos, lEventKey, lEventType)
                    End If
                Next

            Next

        Next

    End Sub

    Private Function GetNextMDEventPos(ByRef iWeekIdx As Long, ByRef iDayIdx As Long) As Long

        Dim i As Long

        ' Returns the first empty slot for that week and day. Before the current row is placed, a
        ' day holds at most miMaxMDs - 1 entries, so a free slot always exists within 1 to
        ' miMaxMDs.
        For i = 1 To miMaxMDs
            'Found a spot in the array that we can put the day of events
            If malMDEventPos(iWeekIdx, iDayIdx, i) = "" Then
                Exit For
            End If
        Next

        GetNextMDEventPos = i

    End Function

    ''' <summary>
    ''' Writes the same "type-key" into one slot across the bar's days, inclusive of both ends, so
    ''' later bars starting on those days skip that slot.
    ''' </summary>
    Private Sub ReserveMDEventPos(ByRef iWeekIdx As Long, ByRef iWeekStart As Long, ByRef iWeekEnd As Long, ByRef iMDEventPos As Long, ByRef lEventKey As Integer, ByRef iEventType As Long)
        Dim iDayIdx As Long

        For iDayIdx = iWeekStart To iWeekEnd
            malMDEventPos(iWeekIdx, iDayIdx, iMDEventPos) = CStr(iEventType) & "-" & CStr(lEventKey)
        Next

    End Sub

    ''' <summary>
    ''' Counts occupied slots for one week and day, which CalcWeekHeights uses as the number of bars
    ''' stacked on that day.
    ''' </summary>
    Private Function GetMaxMDEventPos(ByRef iWeekIdx As Long, ByRef iDayIdx As Long) As Long

        Dim i As Long
        Dim iCount As Long

        iCount = 0
        For i = 1 To miMaxMDs
            If Len(Trim(malMDEventPos(iWeekIdx, iDayIdx, i))) > 0 Then
                iCount = iCount + 1
            End If

        Next

        GetMaxMDEventPos = iCount

    End Function

    ''' <summary>
    ''' Finds the slot index holding the "type-key" of an event. When nothing matches, the loops run
    ''' out and the result is miMaxMDs + 1.
    ''' </summary>
    Private Function GetMDEventPos(ByRef iWeekIdx As Long, ByRef lEventKey As Integer, ByRef iEventType As Long, Optional ByVal lDayPos As Long = 0) As Long
        ' If lDayPos = 0, then it returns the first matching MD event for any day of week,
        ' Otherwise it just returns the MD event for the one specified day of week (1 - 7)

        Dim i As Long
        Dim iDayIdx As Long

        Dim f As Boolean = False


        If lDayPos = 0 Then
            ' Days are scanned in order and the scan stops at the first day holding the event;
            ' because a bar keeps one slot across all its days, any day gives the same answer.
            For iDayIdx = 1 To 7
                For i = 1 To miMaxMDs
                    If malMDEventPos(iWeekIdx, iDayIdx, i) = CStr(iEventType) & "-" & CStr(lEventKey) Then
                        f = True
                        Exit For
                    End If
                Next
                If f Then
                    Exit For
                End If
            Next
        Else
            For i = 1 To miMaxMDs
                If malMDEventPos(iWeekIdx, lDayPos, i) = CStr(iEventType) & "-" & CStr(lEventKey) Then
                    f = True
                    Exit For
                End If
            Next
        End If

        GetMDEventPos = i

    End Function

    ''' <summary>
    ''' Slot index 0 is never used by the lookups, so only 1 to miMaxMDs is cleared for each week
    ''' and day.
    ''' </summary>
    Private Sub ResetMDEventPos()

        Dim i As Long
        Dim lDayIdx As Long
        Dim lWeekIdx As Long
        For lWeekIdx = 1 To miMaxWeeks
            For i = 1 To miMaxMDs
                For lDayIdx = 1 To 7
                    malMDEventPos(lWeekIdx, lDayIdx, i) = ""
                Next lDayIdx
            Next i
        Next lWeekIdx

    End Sub

    ''' <summary>
    ''' Computes each week row's pixel height from the most single-day events on any one day plus
    ''' the most stacked bars on any one day. Example with 3 single-day events and 2 bars: 14 + 3 ×
    ''' 13 = 53 is saved as the single-day height, then 53 + 20 + 2 × 15 + 1 + 15 = 119. A week with
    ''' no events gives 14 + 15 = 29, which is raised to 80.
    ''' </summary>
    Private Sub CalcWeekHeights()

        Dim lCurrDay As Long
        Dim lWeekIdx As Long
        Dim sFilter As String
        Dim lMaxSD As Long
        Dim lMaxMD As Long
        ' Sized 7 so days can be indexed 1 to 7, leaving element 0 unused.
        Dim lSDCount(7) As Long
        Dim lMDCount(7) As Long
        Dim lCurrHeight As Long

        ReDim malWeekHeights(miMaxWeeks)
        ReDim malWeekSDHeights(miMaxWeeks)

        lCurrDay = 1

        ' For each week we need to calculate the height as we draw it.
        ' Is there enough room on the screen to put this many SDs? if not, throw new screen
        ' Is there enough room for this many MDs. if not, throw new screen

        ' FOR EACH WEEK
        For lWeekIdx = 1 To miMaxWeeks

            ' Calc the total events for each day
            For lCurrDay = 1 To 7
                lSDCount(lCurrDay) = 0
                lMDCount(lCurrDay) = 0
            Next lCurrDay

            ' One query for the whole week avoids seven per-day queries when the week has no
            ' single-day events.
            sFilter = "DisplayType = 1 and Week = " & lWeekIdx
            moRSEvents.RowFilter = sFilter
            If moRSEvents.Count > 0 Then
                ' for each day, count how many SDs
                For lCurrDay = 1 To 7
                    sFilter = "DisplayType = 1 and Week = " & lWeekIdx & " and WeekDay = " & lCurrDay
                    moRSEvents.RowFilter = sFilter
                    If moRSEvents.Count > 0 Then
                        lSDCount(lCurrDay) = moRSEvents.Count
                    End If
                Next lCurrDay
            End If


            ' For each day, find out the max number of parallel MDs
            ' How many parallel MDs are ther
            For lCurrDay = 1 To 7
                ' Uses the slot grid built by CalcMDEventPos, so this must run after it.
                lMDCount(lCurrDay) = GetMaxMDEventPos(lWeekIdx, lCurrDay)
            Next

            ' Now find out how many parallel SDs and MDs we have in the whole week 
            lMaxSD = 0
            lMaxMD = 0
            For lCurrDay = 1 To 7
                If lSDCount(lCurrDay) > lMaxSD Then
                    lMaxSD = lSDCount(lCurrDay)
                End If

                If lMDCount(lCurrDay) > lMaxMD Then
                    lMaxMD = lMDCount(lCurrDay)
                End If
            Next


            ' Determine how high the box needs to be according to how many events.
            lCurrHeight = kDayNumHeight + (lMaxSD * kSDHeight)

            ' save this for later when we render the week for MDs
            malWeekSDHeights(lWeekIdx) = lCurrHeight

            ' Now take the MD into consideration
            If lMaxMD > 0 Then
                lCurrHeight = lCurrHeight + kSDMDSpace
                lCurrHeight = lCurrHeight + (lMaxMD * kMDHeight) + ((lMaxMD - 1) * kMDMDSpace)
            End If
            lCurrHeight = lCurrHeight + kBottomSpace

            ' kDefHeight sets a minimum, so empty weeks still get a usable cell height.
            If lCurrHeight < kDefHeight Then
                lCurrHeight = kDefHeight
            End If

            malWeekHeights(lWeekIdx) = lCurrHeight
        Next lWeekIdx

    End Sub

    ''' <summary>
    ''' Emits an absolutely positioned div for every bar row, placed by pixel arithmetic that
    ''' matches the table built by CreateMonth, and builds the two slide scripts. It relies on the
    ''' slot grid and heights from the most recent RenderMonthCalendar call on the same events.
    ''' </summary>
    Public Function RenderMonthMDEvents() As String
        ' Now we can just store the x,y order in a querystring array
        Dim sMDEvent As String = ""
        Dim iSpan As Long
        Dim sSubject As String
        Dim sHREF As String
        Dim sDisplayColor As String
        Dim sPopupDescription As String

        Dim lCurrWeek As Long
        Dim lWeekStart As Long
        Dim lWeekEnd As Long
        Dim lEventKey As Integer
        Dim lEventType As Long

        Dim iWidth1 As Integer
        Dim iLeft1 As Integer
        Dim iTop1 As Integer

        Dim d As DataRowView

        ' The view must be unfiltered here; CalcMDEventPos leaves the last week-and-day filter on
        ' it.
        moRSEventMD.RowFilter = ""

        ' New builders on each call, so SlideJS reflects only the latest render.
        msbMoveLeft = New StringBuilder()
        msbMoveRight = New StringBuilder()

        msbMoveLeft.Append("function MoveMDLeft() {")
        msbMoveRight.Append("function MoveMDRight() {")


        For Each d In moRSEventMD
            lEventKey = d("Key")
            lEventType = d("EventType")
            sSubject = Trim(u.OverrideNull(d("Subject")))
            ' Both kinds of quote are removed from the subject before it is measured and
            ' truncated.
            sSubject = u.Replace(sSubject, "'", "")
            sSubject = u.Replace(sSubject, """", "")
            sPopupDescription = Trim(u.OverrideNull(d("PopupDescription"), ""))
            sDisplayColor = d("EventColor")
            sHREF = d("Href")
            lCurrWeek = d("Week")
            lWeekStart = d("StartWeekDay")
            lWeekEnd = d("EndWeekDay")
            ' How many days do we span?
            iSpan = lWeekEnd - lWeekStart + 1
            If iSpan <= 0 Then
                iSpan = 1
            End If

            ' Can the heading fit in the meta space allotted
            ' The characters that fit are relative to the number of days it spans (so it span 3 days it can fit 3 times as many characters -
            If Len(sSubject) > kSDMaxChars * iSpan Then
                sSubject = Left(sSubject, kSDMaxChars * iSpan) & "..."
            End If

            Dim lDayPos As Long

            ' We need to make sure that MDs that first mess with other events on lWeekStart are moved to front
            If iSpan = 1 Then
                iTop1 = CalcMDTop(lCurrWeek, lEventKey, lEventType, lWeekStart)
            Else
                'Otherwise any day is good so we will use the first one (when lDaypos = 0)
                lDayPos = 0
                iTop1 = CalcMDTop(lCurrWeek, lEventKey, lEventType, lDayPos)
            End If


            ' Width covers the days plus the borders between them: a 3-day bar is 89 × 3 + 2 × 2 +
            ' 1 = 272 pixels.
            iWidth1 = ((kDayWidth * iSpan) + (kBorderWidth * (iSpan - 1))) + 1
            ' Left edge is the grid offset plus one day and border per preceding day; a bar
            ' starting Wednesday (4) sits at 11 + 91 × 3 + 2 = 286 pixels.
            iLeft1 = (kLeftOffset + ((kBorderWidth + kDayWidth) * (lWeekStart - 1)) + 2)

            ' The div id joins type, key and top, so the same event in different weeks gets
            ' distinct ids; kSlideOffset is not assigned in this class, so it stays 0 and the
            ' initial left equals iLeft1.
            sMDEvent = sMDEvent & (FormatMDEvent(lEventType & "-" & lEventKey & "-" & iTop1, iTop1, iWidth1, iLeft1 + kSlideOffset, sSubject, sHREF, sDisplayColor, sPopupDescription))

            ' Each bar gets a moveHorizontal call to its left position shifted by miSlideOffset,
            ' and the right script returns it to iLeft1, using the same id as its div.
            msbMoveLeft.Append("moveHorizontal('" & lEventType & "-" & lEventKey & "-" & iTop1 & "', '" & iLeft1 + miSlideOffset & "px');")
            msbMoveRight.Append("moveHorizontal('" & lEventType & "-" & lEventKey & "-" & iTop1 & "', '" & iLeft1 & "px');")
        Next

        msbMoveLeft.Append("}")
        msbMoveRight.Append("}")

        RenderMonthMDEvents = sMDEvent

    End Function

    ''' <summary>
    ''' Builds a div 15 pixels high at the given top, left and width, with z-index 2 and the event
    ''' color attribute-encoded as its background; the content comes from FormatEventATag.
    ''' </summary>
    Private Function FormatMDEvent(ID As String, ByRef lTop As Integer, ByRef lWidth As Integer, ByRef lLeft As Integer, ByRef sSubject As String, ByRef sHref As String, ByRef DisplayColor As String, sPopupDescription As String)
        FormatMDEvent = "<div id='" & ID & "' style='top:" & lTop & "px; left:" & lLeft
        FormatMDEvent = FormatMDEvent & "px; width:" & lWidth & "px; "
        FormatMDEvent = FormatMDEvent & "BORDER: black 1px solid; COLOR: #000000; background-color: " & System.Web.HttpUtility.HtmlAttributeEncode(DisplayColor) & "; FONT: 10px Geneva, Arial, Helvetica, sans-serif; HEIGHT: 15px; OVERFLOW: hidden; POSITION: absolute; TEXT-ALIGN: center; Z-INDEX: 2'>"
        FormatMDEvent = FormatMDEvent & FormatEventATag(sSubject, sPopupDescription, sHref)
        FormatMDEvent = FormatMDEvent & "</div>"

    End Function

    ''' <summary>
    ''' Subject is HTML-encoded and href attribute-encoded here, but the popup text goes into the
    ''' overlib call as given, so its escaping depends on the caller; AddEvent stores it through
    ''' JSSafe.
    ''' </summary>
    Private Function FormatEventATag(sSubject As String, ByVal sPopupDescription As String, ByVal sHref As String) As String
        Dim sHTML As String
        sSubject = System.Web.HttpUtility.HtmlEncode(sSubject)
        sHref = System.Web.HttpUtility.HtmlAttributeEncode(sHref)
        ' For client logins the href is never used: a popup text yields a void link carrying the
        ' popup, otherwise plain text.
        If mbClientLogin Then
            If sPopupDescription.Length > 0 Then
                sHTML = "<a href=""javascript:void(0);"" "
                sHTML = sHTML & " onmouseout=""return nd()"" onmouseover=""return overlib('"
                sHTML = sHTML & sPopupDescription
                sHTML = sHTML & "', RIGHT);"" > "
                sHTML = sHTML & sSubject & "</a>"
            Else
                sHTML = sSubject
            End If
        Else
            ' Otherwise the real href is used when present, with or without the popup handlers;
            ' events stored by AddEvent always have an href of at least "#".
            If sPopupDescription.Length > 0 Then
                If sHref.Length > 0 Then
                    sHTML = "<a href=""" & sHref & """ "
                Else
                    sHTML = "<a href=""javascript:void(0);"" "
                End If
                sHTML = sHTML & " onmouseout=""return nd()"" " &
                       " onmouseover=""return overlib('"
                sHTML = sHTML & sPopupDescription
                sHTML = sHTML & "', RIGHT);"" > "
                sHTML = sHTML & sSubject & "</a>"
            Else
                If sHref.Length > 0 Then
                    sHTML = "<a href=""" & sHref & """>" & sSubject & "</a>"
                Else
                    sHTML = sSubject
                End If
            End If
        End If

        Return sHTML
    End Function

    ''' <summary>
    ''' Pixel top of a bar: kTopOffset plus every earlier week's height and border, this week's
    ''' single-day height, the gap, and one bar pitch per slot above. Example for slot 2 of week 2
    ''' after an 80-pixel week with a 53-pixel single-day height: 132 + 82 + 53 + 20 + 16 = 303.
    ''' </summary>
    Private Function CalcMDTop(ByRef iCurrWeek As Long, ByRef lEventKey As Integer, ByRef iEventType As Long, Optional ByRef lDayPosIdx As Long = 0) As Long

        Dim iCalcTop As Long = kTopOffset
        Dim i As Long
        Dim iWeekIdx As Long
        Dim iPos As Long

        iWeekIdx = iCurrWeek
        iPos = GetMDEventPos(iWeekIdx, lEventKey, iEventType, lDayPosIdx)

        If iWeekIdx > 1 Then
            For i = 1 To iWeekIdx - 1
                iCalcTop = iCalcTop + malWeekHeights(i) + kBorderHeight
            Next i

        End If
        iCalcTop = iCalcTop + malWeekSDHeights(iWeekIdx) + kSDMDSpace

        If iPos > 1 Then
            iCalcTop = iCalcTop + ((iPos - 1) * (kMDHeight + kMDMDSpace))
        End If

        CalcMDTop = iCalcTop

    End Function

    ''' <summary>
    ''' Writes the month grid as table rows from mdteStartDate to mdteEndDate, one cell per day,
    ''' sized from malWeekHeights and holding the day header and that day's single-day events. Bars
    ''' are not part of this markup; they come from RenderMonthMDEvents.
    ''' </summary>
    Private Function CreateMonth() As String

        Dim sHTML As String
        Dim lWeekIdx As Long
        Dim iCount As Long
        Dim dteCurDate As DateTime
        Dim lCurrHeight As Long
        Dim iCurrDay As Short
        Dim sCellClass As String

        lWeekIdx = 0

        dteCurDate = mdteStartDate
        lCurrHeight = 0

        iCurrDay = 1

        ' Write Headers
        sHTML = "<tr><td width=""89"" height=""20"" align=""center"" class=""textLargeWhite"">SUN</td>"
        sHTML = sHTML & "<td width=""89"" height=""20"" align=""center"" class=""textLargeWhite"">MON</td>"
        sHTML = sHTML & "<td width=""89"" height=""20"" align=""center"" class=""textLargeWhite"">TUE</td>"
        sHTML = sHTML & "<td width=""89"" height=""20"" align=""center"" class=""textLargeWhite"">WED</td>"
        sHTML = sHTML & "<td width=""89"" height=""20"" align=""center"" class=""textLargeWhite"">THU</td>"
        sHTML = sHTML & "<td width=""89"" height=""20"" align=""center"" class=""textLargeWhite"">FRI</td>"
        sHTML = sHTML & "<td width=""89"" height=""20"" align=""center"" class=""textLargeWhite"">SAT</td></tr>"

        ' SetCalendarLimits starts the range on a Sunday and ends it on a Saturday, so the first
        ' day opens a row and the last day closes one.
        While dteCurDate <= mdteEndDate
            If Weekday(dteCurDate) = 1 Then
                lWeekIdx = lWeekIdx + 1
                sHTML = sHTML & "<tr>"
                ' Every cell in the week uses the week's computed height, leaving room below the
                ' single-day events for the bars CalcMDTop places there.
                lCurrHeight = malWeekHeights(lWeekIdx)
            End If

            Dim sCellClassTmp As String
            ' Days of the shown month use the normal class, or the today class for the current
            ' date; days from the neighbouring months use the second class.
            If DatePart("m", dteCurDate) = miMonth Then
                ' Highlight today yellow
                If (dteCurDate.Day = Today.Day) And (dteCurDate.Month = Today.Month) And (dteCurDate.Year = Today.Year) Then
                    sCellClassTmp = msDayClassToday
                Else
                    sCellClassTmp = msDayClass1
                End If
            Else
                sCellClassTmp = msDayClass2
            End If

            sHTML = sHTML & "<td width=""89"" class=" & sCellClassTmp & " height=" & lCurrHeight & " valign='top' NOWRAP>"
            ' Client logins see only the day number; other users get a link to the day view, a
            ' week link on Sundays and, when allowed, an add link.
            If mbClientLogin Then
                sHTML = sHTML & "<table border=0 cellpadding=0 cellspacing=0 width=88><tr><td width=60 class='textMedium'>"
                sHTML = sHTML & "&nbsp;" & dteCurDate.Day.ToString
                sHTML = sHTML & "</td><td width=28 align=right>&nbsp;</td></tr></table>"
            Else
                sHTML = sHTML & "<table border=0 cellpadding=0 cellspacing=0 width=88><tr><td width=60>"
                sHTML = sHTML & "&nbsp;<a class='textMedium' href=""" & u.BuildLink("day.aspx", "Date=" & dteCurDate, False) & """>" & dteCurDate.Day.ToString & "</a>"
                If Weekday(dteCurDate) = 1 Then
                    ' The week link goes to the full week page or the work-week page depending on
                    ' ShowRegularWeek.
                    If mbShowRegularWeek Then
                        sHTML = sHTML & "&nbsp;<a class='textNormal' href=""" & u.BuildLink("week.aspx", "Date=" & dteCurDate, False) & """>week</a>"
                    Else
                        sHTML = sHTML & "&nbsp;<a class='textNormal' href=""" & u.BuildLink("workweek.aspx", "Date=" & dteCurDate, False) & """>week</a>"
                    End If

                End If
                sHTML = sHTML & "</td><td width=28 align=right>&nbsp;"
                If mbAllowAddNew Then
                    sHTML = sHTML & "<a href=""" & u.BuildLink("calendar_detail.aspx", "Date=" & dteCurDate.ToShortDateString, False) & """><img src=""../images/" & mlTheme & "/plus.gif"" border=""0"" alt=""Add New Event"" align=""absmiddle""></a>"
                End If
                sHTML = sHTML & "</td></tr></table>"

            End If
            ' Grab all the SD events
            sHTML = sHTML & GetSDEvents(dteCurDate)

            sHTML = sHTML & "</td>"


            If Weekday(dteCurDate) = 7 Then
                sHTML = sHTML & "</tr>"
            End If
            ' Adding 1 to the OLE automation value advances exactly one day and keeps the time of
            ' day.
            dteCurDate = DateTime.FromOADate(dteCurDate.ToOADate + 1)

        End While
        CreateMonth = sHTML

    End Function

    ''' <summary>
    ''' Lists single-day events starting on the given date, sorted by start time and separated by
    ''' line breaks, each subject cut to 12 characters plus "...". It leaves that filter and sort on
    ''' moRSEvents.
    ''' </summary>
    Private Function GetSDEvents(ByRef dteCurDate As DateTime) As String

        Dim sHTML As String = ""
        Dim sSubject As String
        Dim sPopupDescription As String
        Dim sHref As String
        Dim bFirst As Boolean = True

        moRSEvents.RowFilter = "DisplayType = 1 and StartDate = '" & dteCurDate & "'"

        moRSEvents.Sort = "StartTime"

        Dim r As DataRowView
        For Each r In moRSEvents
            If bFirst Then
                bFirst = False
            Else
                sHTML = sHTML & "<br>"

            End If
            'If the SD event is too long, Truncate it and add ... to indicate more
            sSubject = Trim(r("Subject"))
            If Len(sSubject) > kSDMaxChars Then
                sSubject = Left(sSubject, kSDMaxChars) & "..."

            End If
            sPopupDescription = Trim(u.OverrideNull(r("PopupDescription"), ""))
            sHref = u.OverrideNull(r("Href"), "")
            sHTML = sHTML & "&nbsp;" & FormatEventATag(sSubject, sPopupDescription, sHref)

        Next

        GetSDEvents = sHTML

    End Function

    ''' <summary>
    ''' Lists only the days in the visible range that have events, as date and event-list rows with
    ''' classes alternating from the first class; the Filter text is added to each day's query by
    ''' GetCellEvents.
    ''' </summary>
    Public Function MonthSummary(ByRef DayCellWidth As Long, ByRef DescriptionCellWidth As Long, Filter As String) As String

        Dim sHTML As String
        Dim lEventIdx As Long = 0
        Dim sCellEvents As String
        Dim dCurDate As DateTime
        Dim sCellClassTmp As String
        Dim sCellClass As String

        sHTML = "<table border=0 cellspacing=1 cellpadding=0>"
        sCellClass = msDayClass2
        dCurDate = mdteStartDate
        While dCurDate <= mdteEndDate
            Dim sDateDisplay As String
            ' Type 0 selects every event whose date span covers the day, whatever its display
            ' type.
            sCellEvents = GetCellEvents(0, dCurDate, Filter)
            If Len(sCellEvents) > 0 Then
                lEventIdx = lEventIdx + 1
                If sCellClass = msDayClass2 Then
                    sCellClass = msDayClass1
                Else
                    sCellClass = msDayClass2
                End If
                ' The date shown is localised with the session culture, so Session must be set.
                sDateDisplay = u.ToLocalDate(dCurDate.ToShortDateString, s.Culture)
                sHTML = sHTML & "<tr><td class=""" & sCellClass & """ width=" & DayCellWidth & " align=center>" & sDateDisplay & "</td>"
                sHTML = sHTML & "<td class=""" & sCellClass & """ width=" & DescriptionCellWidth & ">" & sCellEvents & "</td></tr>"
            End If
            dCurDate = DateTime.FromOADate(dCurDate.ToOADate + 1)
        End While

        sHTML = sHTML & "</table>"

        ' EventCount clears the filter and counts all stored events; with none, the result is
        ' empty rather than an empty table.
        If EventCount > 0 Then
            MonthSummary = sHTML
        Else
            MonthSummary = ""
        End If

    End Function

    ''' <summary>
    ''' Lists every day of the current range, including days with no events, as one row with a day
    ''' link and all events covering that day; row classes alternate.
    ''' </summary>
    Public Function RenderWeek() As String

        Dim sHTML As String
        Dim sCellEvents As String
        Dim dCurDate As DateTime
        Dim sCellClass As String
        Dim iEventIdx As Long = 0

        sHTML = "<table width=639 border=0 cellspacing=1 cellpadding=0>"
        sCellClass = msDayClass2
        dCurDate = mdteStartDate
        While dCurDate <= mdteEndDate
            'Grab all the events occuring this day
            sCellEvents = GetCellEvents(0, dCurDate, "")
            iEventIdx = iEventIdx + 1
            If sCellClass = msDayClass2 Then
                sCellClass = msDayClass1
            Else
                sCellClass = msDayClass2
            End If
            sHTML = sHTML & "<tr><td class=""" & sCellClass & """ width=89 align=left height=25>&nbsp;"
            If mbAllowAddNew Then
                sHTML = sHTML & "<a href=""" & u.BuildLink("calendar_detail.aspx", "Date=" & dCurDate.ToShortDateString, False) & """><img src=""../images/" & mlTheme & "/plus.gif"" border=""0"" align=""absmiddle""></a>&nbsp;&nbsp;&nbsp;&nbsp;"
            End If
            ' The label is the day of month followed by the short weekday name, counted with
            ' Sunday as 1.
            sHTML = sHTML & "<a href=""" & u.BuildLink("day.aspx", "Date=" & dCurDate, False) & """>" & dCurDate.Day.ToString & " " & WeekdayName(Weekday(dCurDate), True, FirstDayOfWeek.Sunday) & "</a>"
            sHTML = sHTML & "</td>"
            sHTML = sHTML & "<td class=""" & sCellClass & """ width=542>" & sCellEvents & "&nbsp;</td></tr>"

            dCurDate = DateTime.FromOADate(dCurDate.ToOADate + 1)
        End While

        sHTML = sHTML & "</table>"

        RenderWeek = sHTML

    End Function

    ''' <summary>
    ''' Renders one day, mdteStartDate, as a grid of 15-minute rows with one column per event that
    ''' can run at the same moment, preceded by an all-day row. Events that start in a row get a
    ''' cell spanning their duration in rows.
    ''' </summary>
    Public Function RenderDay(ByRef DayCellWidth As Long, ByRef DescriptionCellWidth As Long) As String

        Dim sHTML As String
        Dim sCellEvents As String
        Dim sCellClassTmp As String
        Dim dteCurTime As DateTime
        Dim lPadding As Long
        Dim lNumColumns As Long
        Dim r As DataRowView
        Dim dteEventStart As DateTime
        Dim dteEventEnd As DateTime
        Dim lColSpan As Long
        Dim lNextTimeIdx As DateTime
        Dim j As Long

        Dim dteScheduleStart As DateTime
        Dim dteScheduleEnd As DateTime


        '***************************************************************************************
        '*** Figure out which time we want to start the daily rendition on
        '*** and which time we want to end the daily rendition on
        '***************************************************************************************
        dteScheduleStart = DateAdd("h", 7, mdteStartDate)
        dteScheduleEnd = DateAdd("h", 18, mdteStartDate)

        ' We will override these times if there are events before 7am or past 6pm
        moRSEvents.RowFilter = "StartDate = #" & mdteStartDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "# and DisplayType = 1"
        moRSEvents.Sort = "StartTime"
        If moRSEvents.Count > 0 Then
            r = moRSEvents(0)
            If r("StartTime") < dteScheduleStart Then
                dteScheduleStart = r("StartTime")
            End If

            r = moRSEvents(moRSEvents.Count - 1)
            If r("EndTime") > dteScheduleEnd Then
                If (r("EndTime") < DateTime.FromOADate(mdteStartDate.ToOADate + 1)) Then
                    dteScheduleEnd = r("EndTime")
                Else
                    dteScheduleEnd = mdteStartDate.AddHours(1)
                End If
            End If

        End If
        '***************************************************************************************
        '*** Now adjust dteScheduleStart by 15 minutes to accommodate all day events.
        '*** ALL DAY EVENTS
        '***************************************************************************************
        dteScheduleStart = dteScheduleStart.AddMinutes(-15)

        '***************************************************************************************
        '*** Figure out the most number of parallel events this coming day
        '***************************************************************************************
        Dim dteTick As DateTime
        Dim dteHolder As DateTime
        Dim lPullerIdx As Long
        Dim i As Long
        Dim sfilter As String


        ' At least one column is kept even when no event overlaps any tick.
        lNumColumns = 1
        dteTick = mdteStartDate


        ' Steps through the day in 15-minute ticks until the date changes at midnight, counting
        ' for each tick inside the window the single-day events overlapping it. Events from 9:00
        ' to 10:00 and 9:30 to 10:30 both overlap the 9:30 tick, giving 2 columns.
        While Format(dteTick, "Short Date") = Format(mdteStartDate, "Short Date")
            ' Makes it easier
            dteHolder = dteTick
            dteTick = DateAdd("n", 15, dteTick)

            If dteHolder >= dteScheduleStart And dteHolder <= dteScheduleEnd Then

                ' This tick has a possible event in it.
                ' Take the tick B4 and see if it has any overlapping appointments going on -- if it does add 15 to the holder.
                sfilter = "DisplayType = 1 and StartTime < '" & dteTick & "' and EndTime > '" & dteHolder & "'"
                moRSEvents.RowFilter = sfilter
                If moRSEvents.Count > lNumColumns Then
                    lNumColumns = moRSEvents.Count
                End If

            End If
        End While

        '***************************************************************************************
        '*** Adjust the number of columns for this one days worth
        '*** ALL DAY EVENTS
        '***************************************************************************************
        Dim lColumnWidth As Long
        ' Assigning the division to a Long rounds it; 540 pixels over 2 columns gives 270 per
        ' column.
        lColumnWidth = DescriptionCellWidth / lNumColumns

        '***************************************************************************************
        '*** Render the all day events section of the table.
        '*** ALL DAY EVENTS
        '***************************************************************************************
        lPadding = 0
        sHTML = "<table border=0 cellspacing=1 cellpadding=0>"

        'Get all day events (display type 2)
        sCellEvents = GetCellEvents(2, mdteStartDate, "")
        sCellClassTmp = msDayClass2
        ' The all-day row appears only when some type-2 event covers the date, and spans all event
        ' columns.
        If Len(sCellEvents) > 0 Then
            sHTML = sHTML & "<tr><td align=center class=""" & msDayClass1 & """ width=" & DayCellWidth & ">All Day Events</td>"
            sHTML = sHTML & "<td class=""" & msDayClass1 & """ width=" & lColumnWidth & " colspan=" & lNumColumns & ">" & sCellEvents & "</td>"
        End If

        '***************************************************************************************
        '*** Loop from dteScheduleStart to dteScheduleEnd in 15 minute increments
        '*** render only events in those time columns
        '*** MAIN BODY OF WORK DAY
        '***************************************************************************************

        dteHolder = mdteStartDate
        ' Walks the same 15-minute ticks; only those inside the window produce a table row,
        ' starting with the time label.
        While Format(dteHolder, "Short Date") = Format(mdteStartDate, "Short Date")
            dteTick = dteHolder
            dteHolder = DateAdd("n", 15, dteHolder)

            If dteTick >= dteScheduleStart And dteTick <= dteScheduleEnd Then
                sHTML = sHTML + "<tr>"

                moRSEvents.RowFilter = "DisplayType = 1 and StartTime < '" & dteHolder & "' and EndTime > '" & dteTick & "'"
                ' Sorting by start time makes column j the j-th overlapping event in start order.
                moRSEvents.Sort = "StartTime"
                sHTML = sHTML + "<td class=""" & msDayClass1 & """ width=" & DayCellWidth & " align=center height=15>" & Format(dteTick, "hh:mm tt") & "</td>"

                If moRSEvents.Count = 0 Then
                    For lPullerIdx = 1 To lNumColumns
                        sHTML = sHTML & "<td class=""" & msDayClass1 & """ width=" & lColumnWidth & ">&nbsp;</td>"
                    Next
                Else

                    ' Columns past the number of overlapping events get blank cells.
                    For lPullerIdx = 1 To lNumColumns
                        ' Add a blank space until you reach the first hour

                        ' Get the first event of the day
                        If lPullerIdx > moRSEvents.Count Then
                            sHTML = sHTML & "<td class=""" & msDayClass1 & """ width=" & lColumnWidth & ">&nbsp;</td>"

                        Else
                            r = moRSEvents(lPullerIdx - 1)
                            ' An event starting inside this tick opens a cell spanning its
                            ' duration in 15-minute rows, using integer division: 9:00 to 10:30
                            ' gives rowspan 6.
                            If r("StartTime") >= dteTick And r("StartTime") < dteHolder Then
                                'This is where the event is supposed to start
                                ' Calculate its duration in terms of ticks (we know that ticks are 15 min long)
                                lColSpan = DateDiff("n", r("StartTime"), r("EndTime")) \ 15

                                ' Display the event with the number of ticks it will consume
                                sHTML = sHTML & "<td valign=top class=""" & msDayClass2 & """ width=" & lColumnWidth & " rowspan=" & lColSpan & ">"
                                sHTML = sHTML & Format(r("StartTime"), "hh:mm tt") & " - " & Format(r("EndTime"), "hh:mm tt")
                                sHTML = sHTML & "<br><b>"
                                sHTML = sHTML & FormatEventATag(r("Subject"), "", r("Href"))
                                sHTML = sHTML & "</b>"
                                If Len(r("Location")) > 0 Then
                                    sHTML = sHTML & "<br><b>Location: </b>" & System.Web.HttpUtility.HtmlEncode(Convert.ToString(r("Location")))
                                End If

                                ' The description is HTML-encoded before line breaks become <br>,
                                ' so the inserted tags are the only markup.
                                If (Len(u.OverrideNull(r("Description")).Trim) > 0) Then
                                    sHTML = sHTML & "<br>" & Replace(System.Web.HttpUtility.HtmlEncode(Convert.ToString(r("Description"))), vbCrLf, "<br>")
                                End If
                                sHTML = sHTML & "</td>"

                            Else
                                'An event already exists
                                If r("StartTime") < dteHolder And r("EndTime") > dteTick Then
                                    Continue For
                                Else
                                    sHTML = sHTML & "<td class=""" & msDayClass1 & """ width=" & lColumnWidth & ">&nbsp;</td>"

                                End If

                            End If

                        End If
                    Next lPullerIdx
                End If

                sHTML = sHTML & "</tr>"
            End If
        End While

        sHTML = sHTML & "</table>"
        RenderDay = sHTML

    End Function
    ''' <summary>
    ''' Renders five consecutive days starting at mdteStartDate as one time grid: each day gets as
    ''' many columns as its most simultaneous events, the header rows span those columns, and each
    ''' 15-minute row emits cells day by day in the same way as RenderDay.
    ''' </summary>
    Public Function RenderWorkWeek(ByRef TickCellWidth As Long, ByRef TableWidth As Long) As String


        Dim sHTML As String = ""

        Dim sCellEvents As String
        Dim sCellClassTmp As String
        Dim dteCurTime As DateTime
        Dim iSpan As Long
        Dim iCellWidth As Long
        Dim iDayCellWidth As Long
        Dim r As DataRowView
        Dim dteTemp As DateTime
        Dim dteTemp2 As DateTime
        Dim dteTemp3 As DateTime
        Dim iColSpan As Long
        Dim dteEventStart As DateTime
        Dim dteEventEnd As DateTime
        Dim lEventIdx As Long
        Dim strAMPM As String
        Dim sDateDisplay As String
        Dim j As Long

        Dim dteScheduleStart As DateTime
        Dim dteScheduleEnd As DateTime

        Dim TickCount(5) As Long

        '***************************************************************************************
        '*** Figure out which time we want to start the daily rendition on
        '*** and which time we want to end the daily rendition on
        '***************************************************************************************
        dteScheduleStart = DateAdd("h", 7, mdteStartDate)
        dteScheduleEnd = DateAdd("h", 18, mdteStartDate)

        ' We will override these times if there are events before 7am or past 6pm
        Dim i As Integer
        Dim dteDayHolder As DateTime
        ' The window moves forward a day per iteration and only widens, so after five days it
        ' holds the earliest start and latest end time of day across all five days, expressed on
        ' day 5. Example: one Tuesday event at 6:00 makes the whole grid start at 6:00.
        For i = 1 To 5
            dteDayHolder = mdteStartDate.AddDays(i - 1)
            If i > 1 Then
                dteScheduleStart = dteScheduleStart.AddDays(1)
                dteScheduleEnd = dteScheduleEnd.AddDays(1)
            End If
            moRSEvents.RowFilter = "StartDate = #" & dteDayHolder.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture) & "# and DisplayType = 1"
            moRSEvents.Sort = "StartTime"
            If moRSEvents.Count > 0 Then
                r = moRSEvents(0)
                If r("StartTime") < dteScheduleStart Then
                    dteScheduleStart = r("StartTime")
                End If

                r = moRSEvents(moRSEvents.Count - 1)
                If r("EndTime") > dteScheduleEnd Then
                    If (r("EndTime") < DateTime.FromOADate(dteDayHolder.ToOADate + 1)) Then
                        dteScheduleEnd = r("EndTime")
                    Else
                        dteScheduleEnd = dteDayHolder.AddHours(1)
                    End If
                End If

            End If
        Next
        '***************************************************************************************
        '*** Move the schedule window back to the first day of the week.
        '***************************************************************************************
        dteScheduleStart = dteScheduleStart.AddDays(-4)
        dteScheduleEnd = dteScheduleEnd.AddDays(-4)

        '***************************************************************************************
        '*** Figure out the most number of parallel events for each of the week's days
        '***************************************************************************************
        Dim dteTickHolder As DateTime
        Dim dteTickLimit As DateTime
        Dim dteTickHolderEnd As DateTime
        Dim lParallel As Long

        For i = 1 To 5
            lParallel = 1
            dteDayHolder = mdteStartDate.AddDays(i - 1)
            dteTemp = dteDayHolder
            dteTemp2 = dteDayHolder
            dteTemp3 = dteDayHolder.AddDays(i)
            dteTemp3 = dteTemp3.AddSeconds(-1)

            ' Ticks cover the whole of each day whatever the schedule window, counting overlapping
            ' single-day events per tick; TickCount(i) is at least 1.
            While Format(dteTemp, "Short Date") = Format(dteDayHolder, "Short Date")
                ' Makes it easier
                dteTickHolder = dteTemp
                dteTemp = DateAdd("n", 15, dteTemp)
                If dteTickHolder >= dteTemp2 And dteTickHolder <= dteTemp3 Then

                    ' This tick has a possible event in it.
                    ' Take the tick B4 and see if it has any overlapping appointments going on -- if it does add 15 to the holder.
                    moRSEvents.RowFilter = "DisplayType = 1 and StartTime < '" & dteTemp & "' and EndTime > '" & dteTickHolder & "'"
                    If moRSEvents.Count > lParallel Then
                        lParallel = moRSEvents.Count
                    End If

                End If
            End While
            TickCount(i) = lParallel
        Next

        'Add together the max column count for each day of the week
        lParallel = 0
        For i = 1 To 5
            lParallel = lParallel + TickCount(i)
        Next

        ' Now loop thru each tick it will contain how many parallel events are in that tick
        '
        iCellWidth = TableWidth / lParallel

        '***************************************************************************************
        '*** Render the all day events section of the table.
        '*** ALL DAY EVENTS
        '***************************************************************************************
        sHTML = "<table border=0 cellspacing=1 cellpadding=0>"
        Dim sCellClass As String = "textLargeWhite"

        'Add the Week days in the header row.
        sHTML = sHTML & "<tr><td align=center class=""" & sCellClass & """ width=" & TickCellWidth & ">&nbsp;</td>"


        Dim sDayOfWeek As String
        Dim sCellUrl As String
        For i = 1 To 5
            dteDayHolder = mdteStartDate.AddDays(i - 1)
            ' DayOfWeek counts Sunday as 0, so adding 1 matches WeekdayName's numbering with
            ' Sunday as 1.
            sDayOfWeek = UCase(WeekdayName(dteDayHolder.DayOfWeek + 1, True, FirstDayOfWeek.Sunday))
            sCellUrl = u.BuildLink("day.aspx", "Date=" & dteDayHolder.ToShortDateString, False)
            ' Each day header spans that day's event columns, keeping it above them.
            sHTML = sHTML & "<td align=center colspan=""" & TickCount(i) & """ class=""" & sCellClass & """  > "
            sHTML = sHTML & "<a href=""" & sCellUrl & """ >"
            sHTML = sHTML & "<b>" & sDayOfWeek & "<b></a></td>"
        Next i
        sHTML = sHTML & "</tr>"


        'Add the day of month date header
        sCellClass = msDayClass1

        sHTML = sHTML & "<tr><td align=center class=""" & sCellClass & """ width=" & TickCellWidth & ">&nbsp;</td>"


        For i = 1 To 5
            dteDayHolder = mdteStartDate.AddDays(i - 1)
            sDayOfWeek = MonthName(dteDayHolder.Month, True) & " " & dteDayHolder.Day
            sCellUrl = u.BuildLink("day.aspx", "Date=" & dteDayHolder.ToShortDateString, False)
            sHTML = sHTML & "<td align=center colspan=""" & TickCount(i) & """ class=""" & sCellClass & """  > "
            sHTML = sHTML & "<a href=""" & sCellUrl & """ >"
            sHTML = sHTML & "<b>" & sDayOfWeek & "<b></a></td>"
        Next i
        sHTML = sHTML & "</tr>"

        'Do all day events (display type 2)
        sHTML = sHTML & "<tr><td align=center class=""" & msDayClass1 & """ width=""" & TickCellWidth & """>All Day Events</td>"

        For i = 1 To 5
            dteDayHolder = mdteStartDate.AddDays(i - 1)
            ' The current date takes the today class; days 2 and 4 take the alternate class so
            ' neighbouring days differ.
            If dteDayHolder.ToShortDateString = Today.ToShortDateString Then
                sCellClass = msDayClassToday
            Else
                'display alternate color every other day for easy to read formatting
                If i = 2 Or i = 4 Then
                    sCellClass = msAltDayClass1
                Else
                    sCellClass = msDayClass1
                End If
            End If

            sCellEvents = GetCellEventsForWorkWeek(2, dteDayHolder, "")

            ' The all-day cell is as wide as all of the day's event columns.
            iDayCellWidth = iCellWidth * TickCount(i)

            sHTML = sHTML & "<td valign=""top"" colspan=""" & TickCount(i) & """ class=""" & sCellClass & """  width=""" & iDayCellWidth & """> "
            sHTML = sHTML & sCellEvents & "</td>"
        Next i

        sHTML = sHTML & "</tr>"

        '***************************************************************************************
        '*** Loop from dteScheduleStart to dteScheduleEnd in 15 minute increments
        '*** render only events in those time columns
        '*** MAIN BODY OF WORK DAY
        '***************************************************************************************
        Dim sTimeDisp As String
        Dim lEventLengthInTicks As Long

        dteTickHolder = mdteStartDate
        ' Ticks are walked on the first day only; for each other day the same time is shifted
        ' forward by i - 1 days.
        While Format(dteTickHolder, "Short Date") = Format(mdteStartDate, "Short Date")
            dteTemp2 = dteTickHolder
            dteTickHolder = DateAdd("n", 15, dteTickHolder)

            If dteTemp2 >= dteScheduleStart And dteTemp2 <= dteScheduleEnd Then
                sHTML = sHTML + "<tr>"

                sTimeDisp = Format(dteTemp2, "hh:mm tt")
                ' The 7:00 AM and 6:00 PM labels, the edges of the default window, get the
                ' alternate class.
                If sTimeDisp = "07:00 AM" Or sTimeDisp = "06:00 PM" Then
                    sCellClass = msAltDayClass1
                Else
                    sCellClass = msDayClass1
                End If
                sHTML = sHTML & "<td class=""" & sCellClass & """ width=" & TickCellWidth & " align=center height=15>" & Format(dteTemp2, "hh:mm tt") & "</td>"

                For i = 1 To 5
                    dteDayHolder = mdteStartDate.AddDays(i - 1)
                    If dteDayHolder.ToShortDateString = Today.ToShortDateString Then
                        sCellClass = msDayClassToday
                    Else
                        'display alternate color every other day for easy to read formatting
                        If i = 2 Or i = 4 Then
                            sCellClass = msAltDayClass1
                        Else
                            sCellClass = msDayClass1
                        End If
                    End If
                    dteTemp = dteTickHolder.AddDays(i - 1)
                    dteEventStart = dteTemp2.AddDays(i - 1)
                    ' Selects single-day events overlapping this tick on day i, sorted by start
                    ' time, so column j holds the j-th of them in start order.
                    moRSEvents.RowFilter = "DisplayType = 1 and StartTime < '" & dteTemp & "' and EndTime > '" & dteEventStart & "'"
                    moRSEvents.Sort = "StartTime"
                    If moRSEvents.Count = 0 Then
                        For j = 1 To TickCount(i)
                            sHTML = sHTML & "<td class=""" & sCellClass & """ width=" & iCellWidth & ">&nbsp;</td>"
                        Next
                    Else
                        For j = 1 To TickCount(i)
                            If j > moRSEvents.Count Then
                                sHTML = sHTML & "<td class=""" & sCellClass & """ width=" & iCellWidth & ">&nbsp;</td>"
                            Else
                                r = moRSEvents(j - 1)
                                ' An event starting in this tick opens a cell spanning its
                                ' duration in 15-minute rows; unlike the day view, the popup text
                                ' is passed on.
                                If r("StartTime") >= dteEventStart And r("StartTime") < dteTemp Then
                                    lEventLengthInTicks = DateDiff("n", r("StartTime"), r("EndTime")) \ 15
                                    sHTML = sHTML & "<td valign=top class=""" & msDayClass2 & """ width=" & iCellWidth & " rowspan=" & lEventLengthInTicks & ">"
                                    sHTML = sHTML & FormatEventATag(r("Subject"), r("PopupDescription"), r("Href"))
                                    sHTML = sHTML & "</td>"
                                Else
                                    'An event already exists
                                    If r("StartTime") < dteTemp And r("EndTime") > dteEventStart Then
                                        Continue For
                                    Else
                                        sHTML = sHTML & "<td class=""" & sCellClass & """ width=" & iCellWidth & ">&nbsp;</td>"
                                    End If
                                End If

                            End If
                        Next
                    End If
                Next i
                sHTML = sHTML & "</tr>"
            End If
        End While


        RenderWorkWeek = sHTML & "</table>"

    End Function


    Private Function GetNextDayEventPos(ByRef iTimeIdx As Long) As Long

        Dim i As Long

        For i = 1 To miMaxDayEvents
            ' Did we find the end of this row
            If malMDEventPos(iTimeIdx, i, 0) = "" Then
                Exit For
            End If
        Next

        GetNextDayEventPos = i

    End Function

    Private Sub ReserveDayEventPos(ByRef iWeekStart As Long, ByRef iWeekEnd As Long, ByRef iMDEventPos As Long, ByRef lEventKey As Integer, ByRef iEventType As Long)
        Dim iDayIdx As Long
        Dim iTimeIdx As Object = Nothing

        For iDayIdx = iWeekStart To iWeekEnd
            malMDEventPos(iTimeIdx, iDayIdx, iMDEventPos) = iEventType & "-" & lEventKey
        Next

    End Sub

    Private Function GetMaxDayEventPos(ByRef iTimeIdx As Long) As Long

        Dim i As Long
        Dim iCount As Long
        Dim iDayIdx As Long

        iCount = 0
        For i = 1 To miMaxDayEvents
            If Len(Trim(malDayEventPos(iTimeIdx, i))) > 0 Then
                GetMaxDayEventPos = GetMaxDayEventPos + 1
            End If
        Next

    End Function


    ''' <summary>
    ''' Returns HTML describing the events for one date, each entry separated by &lt;br&gt;. Display
    ''' type 1 selects events starting or ending that day, 2 selects type-2 events whose span covers
    ''' it, and any other value selects every event covering it. When both time strings are given,
    ''' events overlapping that time range on the date are selected instead. A non-empty Filter is
    ''' joined with "and".
    ''' </summary>
    Public Function GetCellEvents(ByRef iDisplayType As Long, ByRef dteEventDate As DateTime, Filter As String, Optional ByRef sStartTime As String = "", Optional ByRef sEndTime As String = "") As String

        Dim sHTML As String
        Dim sSubject As String
        Dim sLocation As String
        Dim sDescription As String
        Dim sEventColor As String
        Dim sHREF As String
        Dim sRowFilter As String
        Dim iMaxPos As Long
        Dim iPos As Long
        Dim dteStart As String 'Date object
        Dim dteEnd As String 'Date object
        Dim r As DataRowView

        sHTML = ""
        ' Month/day/year with invariant culture is the date form DataView expressions read inside
        ' # marks.
        Dim sEventDate As String = dteEventDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        ' Select that day's events
        moRSEvents.RowFilter = ""
        ' With no stored events at all, the result is an empty string.
        If moRSEvents.Count > 0 Then
            If Len(sStartTime) > 0 And Len(sEndTime) > 0 Then
                sRowFilter = "StartTime <= #" & sEventDate & " " & sEndTime & "# and EndTime >= #" & sEventDate & " " & sStartTime & "#"
                If iDisplayType = 1 Then
                    sRowFilter = sRowFilter & " and DisplayType = 1"
                ElseIf iDisplayType = 2 Then
                    sRowFilter = sRowFilter & " and DisplayType = 2"
                End If
            Else
                If iDisplayType = 1 Then
                    sRowFilter = "(StartDate = #" & sEventDate & "# and DisplayType = 1) OR (EndDate = #" & sEventDate & "# and DisplayType = 1)"
                ElseIf iDisplayType = 2 Then
                    sRowFilter = "StartDate <= #" & sEventDate & "# and EndDate >= #" & sEventDate & "# and DisplayType = 2"
                Else
                    sRowFilter = "(StartDate <= #" & sEventDate & "# AND EndDate >= #" & sEventDate & "#)"
                End If
            End If

            If Filter.Length > 0 Then
                If sRowFilter.Length > 0 Then
                    sRowFilter = sRowFilter & " and " & Filter
                Else
                    sRowFilter = Filter
                End If
            End If

            ' Now run thru each event and put it in the cell. -- we need to find out how big the cell is first.
            ' and how many can be displayed in it
            ' when we create this cell we will create a table row for each one
            moRSEvents.RowFilter = sRowFilter
            moRSEvents.Sort = "StartTime"

            Dim sEntryCell As String
            For Each r In moRSEvents
                sEntryCell = ""
                sSubject = Trim(r("Subject"))
                ' Location and description are HTML-encoded here; the subject is encoded inside
                ' FormatEventATag.
                sLocation = System.Web.HttpUtility.HtmlEncode(Trim(r("Location")))
                sDescription = System.Web.HttpUtility.HtmlEncode(Trim(r("Description")))
                sEventColor = Trim(r("EventColor"))
                sHREF = Trim(r("Href"))
                ' From here the variable holds each row's own display type; being ByRef, a
                ' variable passed by the caller is overwritten with it.
                iDisplayType = CShort(Trim(r("DisplayType")))
                dteStart = u.OverrideNull(r("StartDate"))
                dteStart = u.ToLocalDate(dteStart, s.Culture)
                dteEnd = u.OverrideNull(r("EndDate"))
                dteEnd = u.ToLocalDate(dteEnd, s.Culture)

                If iDisplayType = 2 Then
                    ' A type-2 event starting and ending on one day is shown with its date,
                    ' subject, location and description.
                    If r("StartDate") = r("EndDate") Then
                        'This is a single day event scheduled to last more than one day,
                        sEntryCell = "<b>" & dteStart & "&nbsp;&nbsp;"
                        sEntryCell = sEntryCell & FormatEventATag(sSubject, "", sHREF) & "</b>"
                        If Len(sLocation) > 0 Then
                            sEntryCell = sEntryCell & "<br>Location: " & sLocation
                        End If
                        If Len(sDescription) > 0 Then
                            sEntryCell = sEntryCell & "<br>" & u.Replace(sDescription, vbCrLf, "<br>")
                        End If
                    Else
                        ' For a span, the start day shows "Starting:" and the end day shows
                        ' "Ending:", which replaces the start entry when both match; on a day
                        ' strictly between them neither block runs and the entry stays empty.
                        If r("StartDate") = dteEventDate Then
                            sEntryCell = "<b>Starting: " & dteStart & "&nbsp;&nbsp;"
                            sEntryCell = sEntryCell & FormatEventATag(sSubject, "", sHREF) & "</b>"
                            If Len(sLocation) > 0 Then
                                sEntryCell = sEntryCell & "<br>Location: " & sLocation
                            End If
                            If Len(sDescription) > 0 Then
                                sEntryCell = sEntryCell & "<br>" & u.Replace(sDescription, vbCrLf, "<br>")
                            End If
                        End If
                        If r("EndDate") = dteEventDate Then
                            sEntryCell = "<b>Ending: " & dteEnd & "&nbsp;&nbsp;"
                            sEntryCell = sEntryCell & FormatEventATag(sSubject, "", sHREF) & "</b>"
                            If Len(sLocation) > 0 Then
                                sEntryCell = sEntryCell & "<br>Location: " & sLocation
                            End If
                            If Len(sDescription) > 0 Then
                                sEntryCell = sEntryCell & "<br>" & u.Replace(sDescription, vbCrLf, "<br>")
                            End If
                        End If
                    End If
                Else
                    ' Single-day events show their time range before the subject.
                    sEntryCell = "<b>" & Format(r("StartTime"), "hh:mm tt") & " - " & Format(r("EndTime"), "hh:mm tt") & "&nbsp;&nbsp;"
                    sEntryCell = sEntryCell & FormatEventATag(sSubject, "", sHREF) & "</b>"
                    If Len(sLocation) > 0 Then
                        sEntryCell = sEntryCell & "<br>Location: " & sLocation
                    End If
                    If Len(sDescription) > 0 Then
                        sEntryCell = sEntryCell & "<br>" & u.Replace(sDescription, vbCrLf, "<br>")
                    End If
                End If

                If Len(sHTML) = 0 Then
                    sHTML = sHTML & sEntryCell
                Else
                    sHTML = sHTML & "<br>" & sEntryCell
                End If
            Next

        End If

        GetCellEvents = sHTML

    End Function


    ''' <summary>
    ''' Selects events exactly as GetCellEvents does, but each entry is only the subject link with
    ''' its popup text, as used in the work-week all-day row.
    ''' </summary>
    Public Function GetCellEventsForWorkWeek(ByRef iDisplayType As Long, ByRef dteEventDate As DateTime, Filter As String, Optional ByRef sStartTime As String = "", Optional ByRef sEndTime As String = "") As String

        Dim sHTML As String
        Dim sSubject As String
        Dim sRowFilter As String
        Dim r As DataRowView

        sHTML = ""
        Dim sEventDate As String = dteEventDate.ToString("MM/dd/yyyy", System.Globalization.CultureInfo.InvariantCulture)

        moRSEvents.RowFilter = ""

        ' Select that day's events
        If moRSEvents.Count > 0 Then
            If Len(sStartTime) > 0 And Len(sEndTime) > 0 Then
                sRowFilter = "StartTime <= #" & sEventDate & " " & sEndTime & "# and EndTime >= #" & sEventDate & " " & sStartTime & "#"
                If iDisplayType = 1 Then
                    sRowFilter = sRowFilter & " and DisplayType = 1"
                ElseIf iDisplayType = 2 Then
                    sRowFilter = sRowFilter & " and DisplayType = 2"
                End If
            Else
                If iDisplayType = 1 Then
                    sRowFilter = "(StartDate = #" & sEventDate & "# and DisplayType = 1) OR (EndDate = #" & sEventDate & "# and DisplayType = 1)"
                ElseIf iDisplayType = 2 Then
                    sRowFilter = "StartDate <= #" & sEventDate & "# and EndDate >= #" & sEventDate & "# and DisplayType = 2"
                Else
                    sRowFilter = "(StartDate <= #" & sEventDate & "# AND EndDate >= #" & sEventDate & "#)"
                End If
            End If

            If Filter.Length > 0 Then
                If sRowFilter.Length > 0 Then
                    sRowFilter = sRowFilter & " and " & Filter
                Else
                    sRowFilter = Filter
                End If
            End If


            moRSEvents.RowFilter = sRowFilter
            moRSEvents.Sort = "StartTime"

            ' Now run thru each event and put it in the cell.
            Dim sEntryCell As String
            For Each r In moRSEvents
                sEntryCell = ""
                sSubject = Trim(r("Subject"))
                Dim sHREF As String = Trim(r("Href"))
                Dim sPopupDescription As String = Trim(r("PopupDescription"))
                sEntryCell = sEntryCell & FormatEventATag(sSubject, sPopupDescription, sHREF) & "</b>"

                If Len(sHTML) = 0 Then
                    sHTML = sHTML & sEntryCell
                Else
                    sHTML = sHTML & "<br>" & sEntryCell
                End If
            Next

        End If
        GetCellEventsForWorkWeek = sHTML

    End Function

    ''' <summary>
    ''' Maps a date or a week-of-year number to a week row, where 1 is the week of the first visible
    ''' Sunday. A date gives the count of week boundaries since mdteStartDate plus 1. A week number
    ''' is taken relative to miBaseWeek, with a wrap past year end: base 49 and week 1 give -47,
    ''' which becomes 52 - 49 + 1 + 1 = 5.
    ''' </summary>
    Private Function WeekIndex(ByRef iWeek As Long, Optional ByRef dteDate As Object = Nothing) As Long

        If Not IsNothing(dteDate) Then
            WeekIndex = DateDiff("ww", mdteStartDate, dteDate) + 1
        Else
            WeekIndex = iWeek - miBaseWeek + 1
            If WeekIndex < 0 Then
                WeekIndex = 52 - miBaseWeek + iWeek + 1
            End If
        End If

    End Function


    ''' <summary>
    ''' Sets the visible range from miMonth and miYear: back from the 1st to its Sunday and forward
    ''' from the last day to its Saturday, then derives the base week and the number of week rows. A
    ''' month whose 1st is a Wednesday (weekday 4) starts three days earlier; one ending on a
    ''' Thursday (5) ends two days later.
    ''' </summary>
    Private Sub SetCalendarLimits()
        Dim iDaysLimit As Long
        Dim dteStart As DateTime
        Dim dteEnd As DateTime

        'Create start of calendar date object based on month and year passed
        dteStart = New DateTime(CInt(miYear), CInt(miMonth), 1)
        'Set start date of calendar to previous number of days to start calendar on Sunday
        dteStart = dteStart.AddDays(1 - Weekday(dteStart))

        dteEnd = New DateTime(CInt(miYear), CInt(miMonth), 1)
        dteEnd = dteEnd.AddMonths(1)
        dteEnd = dteEnd.AddDays(-1)
        'Set end date of calendar to next number of days to start calendar on Sunday
        dteEnd = dteEnd.AddDays(7 - Weekday(dteEnd))

        iDaysLimit = DateDiff("d", dteStart, dteEnd)

        ' The Sunday-based week-of-year of the first visible day becomes row 1 for WeekIndex.
        miBaseWeek = DatePart("ww", dteStart)

        'After fixing calendar to start on Sunday, the calendar could start
        'on the last week of the prior year
        If mbDateFlag = True And miBaseWeek >= 49 Then
            miBaseWeek = DatePart("ww", dteStart, vbMonday)
        End If
        miStartWeek = 1
        mdteStartDate = dteStart

        ' The row count is the week index of the last visible Saturday; a December range ending in
        ' week 1 with base 49 gives 5 rows through the wrap in WeekIndex.
        miEndWeek = WeekIndex(DatePart("ww", dteEnd), Nothing)
        mdteEndDate = dteEnd
        miMaxWeeks = miEndWeek

    End Sub

    ''' <summary>
    ''' Creates the two empty tables and keeps their default views; the column names are the ones
    ''' AddEvent writes and every row filter reads. Rows added through AddNew on a view and
    ''' confirmed with EndEdit land in its table.
    ''' </summary>
    Private Sub InitRecordsets()

        Dim dteSmall As DateTime
        Dim sMDFilter As String
        Dim dtblSingleDay As New DataTable
        Dim dtblMultiDay As New DataTable
        Dim c As New DataColumn


        With dtblSingleDay
            '-----------------------------------
            ' Create Column 1: EventType
            '-----------------------------------
            .Columns.Add("EventType", Type.GetType("System.Int32"))
            .Columns.Add("Key", Type.GetType("System.Int64"))
            .Columns.Add("Subject", Type.GetType("System.String"))
            .Columns.Add("Description", Type.GetType("System.String"))
            .Columns.Add("Location", Type.GetType("System.String"))
            .Columns.Add("StartDate", Type.GetType("System.DateTime"))
            .Columns.Add("EndDate", Type.GetType("System.DateTime"))
            .Columns.Add("StartTime", Type.GetType("System.DateTime"))
            .Columns.Add("EndTime", Type.GetType("System.DateTime"))
            .Columns.Add("EventColor", Type.GetType("System.String"))
            .Columns.Add("Href", Type.GetType("System.String"))
            .Columns.Add("DisplayType", Type.GetType("System.Int32"))
            .Columns.Add("Week", Type.GetType("System.Int32"))
            .Columns.Add("WeekDay", Type.GetType("System.Int32"))

            .Columns.Add("PopupDescription", Type.GetType("System.String"))
            .Columns.Add("ShowTimeAs", Type.GetType("System.Int32"))


            c = .Columns("Key")
            Debug.WriteLine(c.AllowDBNull)
        End With
        ' Only the single-day table carries StartTime, EndTime and WeekDay, which the time grids
        ' and CalcWeekHeights filter on.
        moRSEvents = dtblSingleDay.DefaultView

        With dtblMultiDay
            '-----------------------------------
            ' Create Column 1: EventType
            '-----------------------------------
            .Columns.Add("EventType", Type.GetType("System.Int32"))
            .Columns.Add("Key", Type.GetType("System.Int64"))
            .Columns.Add("Subject", Type.GetType("System.String"))
            .Columns.Add("Description", Type.GetType("System.String"))
            .Columns.Add("Location", Type.GetType("System.String"))
            .Columns.Add("StartDate", Type.GetType("System.DateTime"))
            .Columns.Add("EndDate", Type.GetType("System.DateTime"))
            .Columns.Add("Week", Type.GetType("System.Int32"))
            .Columns.Add("StartWeekDay", Type.GetType("System.Int32"))
            .Columns.Add("EndWeekDay", Type.GetType("System.Int32"))
            .Columns.Add("EventColor", Type.GetType("System.String"))
            .Columns.Add("Href", Type.GetType("System.String"))
            .Columns.Add("DisplayType", Type.GetType("System.Int32"))
            .Columns.Add("PopupDescription", Type.GetType("System.String"))
            .Columns.Add("ShowTimeAs", Type.GetType("System.Int32"))

        End With
        ' The bar table carries StartWeekDay and EndWeekDay instead of times, which the slot grid
        ' and bar positions use.
        moRSEventMD = dtblMultiDay.DefaultView

    End Sub

    Public Sub New()
        ' Initialize the stuff


        '*******************************************************************************
        '*** DEFINE CALENDAR AND ALL EVENT'S CONSTANTS
        '*******************************************************************************
        kDefHeight = 80
        kDayNumHeight = 14
        kSDHeight = 13 'this include the space between each SD for spacing
        kMDHeight = 15
        kSDMDSpace = 20 'spacing between SD and MD
        kMDMDSpace = 1
        kBottomSpace = 15
        kTopOffset = 132
        kBorderHeight = 2
        kDayWidth = 89
        kLeftOffset = 11
        kBorderWidth = 2
        kBgColorMilestone = "#FF0000"
        kBgColorForm = "#00FF00"
        kTypeCalendar = 1
        kTypeMilestone = 2
        kTypeForm = 3
        kTypeTask = 4
        kSDMaxChars = 12

        '*******************************************************************************
        '*** INITIALIZE THE RECORDSETS
        '*******************************************************************************
        InitRecordsets()

        '*******************************************************************************
        '*** INITIALIZE THE CALENDAR LIMITES
        '*******************************************************************************
        miMonth = Today.Month
        miYear = Today.Year

        msDayClass1 = "CalDay1"
        msAltDayClass1 = "AltCalDay1"
        msDayClass2 = "CalDay2"
        msDayClassToday = "CalToday"


        ' Runs with mbDateFlag still False, so the initial range uses Sunday-based week numbering
        ' throughout.
        SetCalendarLimits()

        mlTheme = 0
        mbClientLogin = False
        mbAllowAddNew = True

        '*******************************************************************************
        '*** INIT EVENT OBJECT COLLECTION
        '*******************************************************************************
        Dim ctx As System.Web.HttpContext = System.Web.HttpContext.Current

    End Sub

End Class
End Namespace
