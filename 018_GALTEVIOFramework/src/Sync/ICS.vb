' Builds iCalendar text for calendar events, activities, forms and tasks in one string buffer,
' msICS, which callers read as a string or as bytes through ICSData. Each public entry point first
' fills the shared row mrowCalendar. It loads that row by key, takes a caller's DataRow, or
' overwrites a blank row shaped like tCalendar, and then calls BuildData. BuildData writes an
' optional header and VTIMEZONE block, then one VEVENT with dates, text, people, UID, recurrence,
' exceptions and alarm, then an optional footer. The row, the keys and the buffer are instance
' state, so calls must not overlap on one instance.
Imports System.Web
Imports System.Xml

Namespace Sync
Public Class ICS

    ''' <summary>
    ''' Data access object from the constructor. Every stored procedure and ad hoc query goes
    ''' through it, and its parameter list is cleared before each procedure call because the same
    ''' instance serves every call.
    ''' </summary>
    Private d As DAL
    Private u As New Utilities
    ''' <summary>
    ''' Forces GMT output in addDateLine and addICSTimeZone. It comes from the constructor, and
    ''' getTimeZone also switches it on when the time zone file cannot be loaded. After that, every
    ''' later build on this instance writes GMT.
    ''' </summary>
    Private alwaysGMT As Boolean
    ''' <summary>
    ''' Selects the plain "Name &lt;email&gt;" forms for ORGANIZER and ATTENDEE lines and the
    ''' u.StripHTML description path, instead of the CN/MAILTO forms and space-joined descriptions.
    ''' </summary>
    Private useOutlookStyleEmail As Boolean
    ''' <summary>
    ''' Passed as the second argument to u.OverrideNull wherever an organizer or attendee email
    ''' column is read.
    ''' </summary>
    Private msSystemEmail As String

    'Build
    Private mlCalendarKey As Long
    ''' <summary>
    ''' GetOrganizer tests only for the value "Organizer". With that value, mlEntityKey is used
    ''' directly as the organizer's user key and no organizer lookup runs.
    ''' </summary>
    Private msEntity As String = "" 'ie Event room organizer attendee
    Private mlEntityKey As Long
    ''' <summary>
    ''' Set when BuildICS(CalendarKey) receives a key different from the one it last held, which
    ''' makes that overload reload mrowCalendar through LoadCalendarData.
    ''' </summary>
    Private mbLoadCalendarData As Boolean
    ''' <summary>
    ''' The row that every BuildData step reads. LoadCalendarData loads it, BuildICS(row) hands it
    ''' in, or the other builders create it. It stays set between calls.
    ''' </summary>
    Private mrowCalendar As DataRow
    ''' <summary>
    ''' Start of the parent occurrence, passed to addDateLine for RECURRENCE-ID so the offset
    ''' adjustment can run. Only BuildICS(row) assigns it, and the other overloads leave whatever it
    ''' last held. The value #1/1/1900# switches the adjustment off.
    ''' </summary>
    Private parentOriginalEventStart As Date

    ''' <summary>
    ''' Output buffer that AddLine appends to. BuildICS(CalendarKey) and BuildICS(data) clear it
    ''' first. The row, activity, form and task builders keep appending, so a caller can place
    ''' several VEVENTs between one header and one footer.
    ''' </summary>
    Private msICS As String = ""
    ''' <summary>
    ''' True only after BuildICS(CalendarKey) finishes BuildData successfully. The other overloads
    ''' report through their return value instead.
    ''' </summary>
    Private mbFileBuilt As Boolean

    'Recurring
    Private msRecurString As String = ""
    Protected mlPatternKey As Long
    Protected miEveryDay As Integer
    Protected miDays As Integer
    Protected miWeeks As Integer
    Protected mbEveryWeekDay As Boolean
    Protected msRecurRangeStart As String
    Protected miNoEndDate As Integer
    Protected miEndAfterDays As Integer = 0
    Protected msRecurRangeEndDate As String
    Protected msDayPattern As String
    Protected mbDayPattern As Boolean = False
    Protected mbDayPatternNumber As Boolean = False
    Protected mbDayPatternWeekday As Boolean = False
    'Week
    Protected msWeekPattern As String
    Protected mbWeekPattern As Boolean = False
    'Month
    Protected msMonthPattern As String
    Protected mbMonthPattern As Boolean = False
    Protected mbMonthDayPattern As Boolean = False
    Protected mbMonthWeekPattern As Boolean = False
    'Year
    Protected msYearPattern As String
    Protected mbYearPattern As Boolean = False
    Protected mbYearDatePattern As Boolean = False
    Protected mbYearMonthPattern As Boolean = False
    Protected mbYearWeekPattern As Boolean = False

    ''' <summary>
    ''' Client identifiers compared with BuildData's clientID. Value 1 adds an extra all-day
    ''' property and writes AALARM instead of VALARM. Among the shown calls, only BuildICS(data)
    ''' passes 1.
    ''' </summary>
    Private Enum appID
        funambol = 1
    End Enum
    Private Settings As New XmlDocument
    Private us As XmlElement
    Protected msSettings As String = "<settings></settings>"
    Protected miMonthDays As Integer
    Protected miRecurringCount As Integer
    Protected msRangeEnd As String
    Protected miPattern As Integer
    Protected mdteEventStart As Date
    Protected mdteEventEnd As Date
    Protected miDayofWeek As Integer
    Protected msDays As String
    Protected msMonthDays As String
    Protected miMonths As Integer
    Protected mbSettingsExist As Boolean = False
    Protected miYears As Integer

    'Day of the week
    Protected mbSunday As Boolean = False
    Protected mbMonday As Boolean = False
    Protected mbTuesday As Boolean = False
    Protected mbWednesday As Boolean = False
    Protected mbThursday As Boolean = False
    Protected mbFriday As Boolean = False
    Protected mbSaturday As Boolean = False

    Protected mlTimeZoneIndex As Long

    'Range End type
    Protected mbRangeEndByDate As Boolean = False
    Protected mbRangeEndOccurence As Boolean = False
    Protected mbRangeNoEnd As Boolean
    Protected miDayRange As Integer
    Protected miWeekRange As Integer
    Protected miMonthRange As Integer
    Protected msRangeEndType As String
    Protected miDay As Integer
    Protected mlCalendarTypeKey As Long
    Protected miEventLevel As Integer
    Protected mlParentKey As Long
    Protected miOldRecurring As Integer = 0
    Protected msLocalDate As String = ""

    ''' <summary>
    ''' Header lines are joined by CRLF with no trailing break, because AddLine adds one.
    ''' METHOD:REQUEST is part of every output that includes this header.
    ''' </summary>
    Public Const VCALENDAR_HEADER = "BEGIN:VCALENDAR" & vbCrLf &
        "VERSION:2.0" & vbCrLf &
        "METHOD:REQUEST" & vbCrLf &
        "PRODID:-//Creative Manager//Creative Manager//FN" & vbCrLf &
        "CALSCALE:GREGORIAN"
    Public Const VCALENDAR_FOOTER = "END:VCALENDAR"

    ''' <summary>
    ''' When True, BuildData writes a RECURRENCE-ID line for rows whose ParentKey is above 0, tying
    ''' that row to an occurrence of its parent series.
    ''' </summary>
    Public includeRecurrenceID As Boolean = True
    ''' <summary>
    ''' Example: UID "abc" with CalendarKey 42 is written as UID:abc_42.
    ''' </summary>
    Public appendKeyToUID As Boolean = False 'Add the event key to UID to make unique etc (Rendition Add)

    ''' <summary>
    ''' Stores the data layer and options only. Nothing is loaded until one of the Build methods
    ''' runs.
    ''' </summary>
    Public Sub New(ByVal dIn As DAL, ByVal systemEmail As String, Optional ByVal alwaysGMT As Boolean = False, Optional ByVal useOutlookStyleEmail As Boolean = False)
        d = dIn
        msSystemEmail = systemEmail
        Me.alwaysGMT = alwaysGMT
        Me.useOutlookStyleEmail = useOutlookStyleEmail
    End Sub

    Public ReadOnly Property FileBuilt() As Boolean
        Get
            Return mbFileBuilt
        End Get
    End Property

    ''' <summary>
    ''' Encodes the whole buffer through u.ByteString. It therefore holds everything appended since
    ''' the buffer was last cleared, not only the most recent event.
    ''' </summary>
    Public ReadOnly Property ICSData() As Byte()
        Get
            Return u.ByteString(msICS)
        End Get
    End Property

    ''' <summary>
    ''' Loads the tCalendar event by key through sptCalendarGet and writes a complete VCALENDAR by
    ''' default. The row is reloaded when the key differs from the previous call or no row is held
    ''' yet. If LoadCalendarData reports nothing, the call ends with FileBuilt False and an empty
    ''' buffer.
    ''' </summary>
    Public Sub BuildICS(ByVal CalendarKey As Long, Optional ByVal Entity As String = "", Optional ByVal EntityKey As Long = 0, Optional ByVal beginTag As Boolean = True, Optional ByVal endTag As Boolean = True, Optional ByVal timeZoneIndex As Integer = -1, Optional ByVal forceICSTimeZone As Boolean = False, Optional ByVal noTimeZoneBlock As Boolean = False, Optional ByVal includeAttendees As Boolean = True, Optional ByVal calendarFeed As Boolean = False, Optional ByVal noTZID As Boolean = False, Optional ByVal includeDescription As Boolean = False, Optional ByVal trimDescription As Boolean = False)

        mbFileBuilt = False
        msICS = ""

        ' Once set, this flag stays True for the life of the instance, so after the first key
        ' change each call reloads the row.
        If CalendarKey <> mlCalendarKey Then mbLoadCalendarData = True
        mlCalendarKey = CalendarKey
        msEntity = Entity
        mlEntityKey = EntityKey

        If mbLoadCalendarData = True Or IsNothing(mrowCalendar) Then
            If LoadCalendarData() = False Then Exit Sub
        End If

        ' On this path reminders are always included, ver10 is off and clientID is 0. Description,
        ' feed and time zone choices come from the caller's arguments.
        If BuildData(beginTag, endTag, timeZoneIndex, False, 0, -1, "", forceICSTimeZone, noTimeZoneBlock, includeAttendees, True, calendarFeed, noTZID, includeDescription, trimDescription) Then mbFileBuilt = True
    End Sub

    ''' <summary>
    ''' Writes an event from a row the caller already loaded. It appends to the existing buffer
    ''' rather than clearing it, and returns the whole buffer on success or "" when BuildData fails.
    ''' CMFolderKey widens the exception dates to include one folder's declined occurrences.
    ''' RequestSource picks the description format.
    ''' </summary>
    Public Function BuildICS(ByVal row As DataRow, Optional ByVal beginTag As Boolean = True, Optional ByVal endTag As Boolean = True, Optional ByVal timeZoneIndex As Integer = -1, Optional ByVal CMFolderKey As Long = -1, Optional ByRef parentOriginalEventStart As Date = #1/1/1900#, Optional ByVal RequestSource As String = "", Optional ByVal forceICSTimeZone As Boolean = False, Optional ByVal noTimeZoneBlock As Boolean = False, Optional ByVal includeAttendees As Boolean = True, Optional ByVal includeReminderTime As Boolean = True, Optional ByVal calendarFeed As Boolean = False, Optional ByVal noTZID As Boolean = False, Optional ByVal includeDescription As Boolean = False) As String
        mrowCalendar = row
        ' Kept for the RECURRENCE-ID step. The default #1/1/1900# turns off the offset adjustment
        ' in addDateLine.
        Me.parentOriginalEventStart = parentOriginalEventStart
        mlCalendarKey = u.OverrideNull(mrowCalendar.Item("CalendarKey"), 0)
        If BuildData(beginTag, endTag, timeZoneIndex, False, 0, CMFolderKey, RequestSource, forceICSTimeZone, noTimeZoneBlock, includeAttendees, includeReminderTime, calendarFeed, noTZID, includeDescription, False) Then Return msICS
        Return ""
    End Function

    ''' <summary>
    ''' Converts parsed event properties into a tCalendar-shaped row and writes a full VCALENDAR
    ''' with header and footer. Unlike the other overloads, it passes clientID 1 and the row's
    ''' Recurring flag as ver10. That selects the rebuilt DTSTART/DTEND arithmetic, the
    ''' BuildRecurringV10 rule format, a single joined EXDATE line and AALARM reminders.
    ''' </summary>
    Public Function BuildICS(ByVal data As icsParserEventProperties, Optional ByVal timeZoneIndex As Integer = -1) As String
        msICS = ""

        ' The one-row select on CalendarKey -1, left-joined to tCalendar, yields a row carrying
        ' every tCalendar column, so the assignments below can set columns by name. The activity,
        ' form and task builders use the same query.
        mrowCalendar = d.ExecuteDataRow(CommandType.Text, "SELECT c.* FROM (SELECT CalendarKey = -1) a LEFT JOIN tCalendar c (NOLOCK) ON a.CalendarKey = c.CalendarKey")

        mrowCalendar.Item("CalendarKey") = data.applicationItemKey
        ' All-day values are copied unchanged. Timed values are first passed through u.ToUTCTime
        ' with the caller's timeZoneIndex.
        If data.allDay = 1 Then
            mrowCalendar.Item("EventStart") = data.eventStart
            mrowCalendar.Item("EventEnd") = data.eventEnd
        Else
            mrowCalendar.Item("EventStart") = u.ToUTCTime(data.eventStart, timeZoneIndex)
            mrowCalendar.Item("EventEnd") = u.ToUTCTime(data.eventEnd, timeZoneIndex)
        End If
        mrowCalendar.Item("Location") = data.location
        mrowCalendar.Item("Subject") = data.subject
        mrowCalendar.Item("UID") = data.UID
        mrowCalendar.Item("ParentKey") = data.parentApplicationItemKey
        ' OriginalStart also becomes DateCreated, which DTSTAMP reads. With an empty
        ' originalStart, both columns keep whatever the blank row held.
        If Not data.originalStart = "" Then
            mrowCalendar.Item("OriginalStart") = data.originalStart
            mrowCalendar.Item("DateCreated") = data.originalStart
        End If
        mrowCalendar.Item("AllDayEvent") = u.OverrideNull(data.allDay, 0)
        mrowCalendar.Item("Sequence") = data.sequence
        mrowCalendar.Item("ShowTimeAs") = data.showTimeAs
        mrowCalendar.Item("LastModified") = data.lastModified
        mrowCalendar.Item("Recurring") = data.recurring
        mrowCalendar.Item("RecurringEndType") = data.recurringEndType
        mrowCalendar.Item("RecurringCount") = data.recurringCount
        If u.OverrideNull(data.recurringEndDate, "") <> "" Then
            mrowCalendar.Item("RecurringEndDate") = data.recurringEndDate
        End If
        mrowCalendar.Item("Freq") = data.freq
        mrowCalendar.Item("Interval") = data.interval
        mrowCalendar.Item("Su") = data.su
        mrowCalendar.Item("Mo") = data.mo
        mrowCalendar.Item("Tu") = data.tu
        mrowCalendar.Item("We") = data.we
        mrowCalendar.Item("Th") = data.th
        mrowCalendar.Item("Fr") = data.fr
        mrowCalendar.Item("Sa") = data.sa
        mrowCalendar.Item("ByMonthDay") = data.byMonthDay
        mrowCalendar.Item("BySetPos") = data.bySetPos
        mrowCalendar.Item("ByMonth") = data.byMonth
        mrowCalendar.Item("Deleted") = data.deleted
        mrowCalendar.Item("ReminderTime") = data.reminderTime
        mrowCalendar.Item("Description") = data.description

        ' Re-read from the row, so GetAttendees and GetOrganizer query with the item key just
        ' written.
        mlCalendarKey = u.OverrideNull(mrowCalendar.Item("CalendarKey"), 0)


        If BuildData(True, True, timeZoneIndex, u.DBBool(mrowCalendar.Item("Recurring")), 1, -1, "", False, False, True, True, False, False, False) Then Return msICS
        Return ""

    End Function

    ''' <summary>
    ''' Maps an activity row onto a blank tCalendar-shaped row and writes it as a non-recurring
    ''' VEVENT. It uses the activity's own TimeZoneIndex, or -1, which BuildData then replaces with
    ''' the calendar row's TimeZoneIndex or the default given there.
    ''' </summary>
    Public Function BuildActivityICS(ByVal row As DataRow, Optional ByVal beginTag As Boolean = True, Optional ByVal endTag As Boolean = True) As String

        Dim timeZoneIndex As Integer = u.OverrideNull(row.Item("TimeZoneIndex"), -1)

        mrowCalendar = d.ExecuteDataRow(CommandType.Text, "SELECT c.* FROM (SELECT CalendarKey = -1) a LEFT JOIN tCalendar c (NOLOCK) ON a.CalendarKey = c.CalendarKey")

        mrowCalendar.Item("CalendarKey") = u.OverrideNull(row.Item("ActivityKey"), 0)
        ' Start and end are given ActivityDate as the u.OverrideNull fallback. When StartTime is
        ' null the item is flagged all-day, so BuildData formats its dates without times.
        mrowCalendar.Item("EventStart") = u.ToUTCTime(CDate(u.OverrideNull(row.Item("StartTime"), row.Item("ActivityDate"))), CType(timeZoneIndex, Integer))
        mrowCalendar.Item("EventEnd") = u.ToUTCTime(CDate(u.OverrideNull(row.Item("EndTime"), row.Item("ActivityDate"))), timeZoneIndex)
        If IsDBNull(row.Item("StartTime")) Then mrowCalendar.Item("AllDayEvent") = 1
        mrowCalendar.Item("Location") = ""
        mrowCalendar.Item("Subject") = u.OverrideNull(row.Item("Subject"))
        mrowCalendar.Item("Description") = u.OverrideNull(row.Item("Notes"))
        mrowCalendar.Item("UID") = u.OverrideNull(row.Item("UID"))
        mrowCalendar.Item("ParentKey") = 0
        mrowCalendar.Item("OriginalStart") = row.Item("ActivityDate")
        mrowCalendar.Item("Sequence") = u.OverrideNull(row.Item("Sequence"), 0)
        mrowCalendar.Item("DateCreated") = row.Item("DateAdded")
        ' ShowTimeAs 3 is neither 1 nor 2, so BuildData writes TRANSP:OPAQUE for activities, forms
        ' and tasks.
        mrowCalendar.Item("ShowTimeAs") = 3
        mrowCalendar.Item("LastModified") = row.Item("DateUpdated")
        mrowCalendar.Item("Recurring") = 0
        mrowCalendar.Item("ReminderTime") = u.OverrideNull(row.Item("ReminderMinutes"), 0)

        ' Negated so that GetAttendees takes its activity branch, which negates it back. Example:
        ' ActivityKey 17 is stored as -17 and queried as @ActivityKey 17.
        mlCalendarKey = u.OverrideNull(row.Item("ActivityKey"), 0) * -1
        ' The assigned user becomes the organizer directly, so the sptCalendarGetOrganizer lookup
        ' is skipped.
        msEntity = "Organizer"
        mlEntityKey = u.OverrideNull(row.Item("AssignedUserKey"), 0)

        If BuildData(beginTag, endTag, timeZoneIndex, False, 0, -1, "", False, False, True, True, False, False, False) Then Return msICS
        Return ""

    End Function

    ''' <summary>
    ''' Writes a form's due date as an all-day, non-recurring VEVENT using the fixed zone index 35.
    ''' Start and end are the same due date passed through u.ToUTCTime. Outside ver10, BuildData
    ''' then moves DTEND one day later unless tzID is "GMT" or Nothing.
    ''' </summary>
    Public Function BuildFormICS(ByVal row As DataRow, Optional ByVal beginTag As Boolean = True, Optional ByVal endTag As Boolean = True) As String

        Dim timeZoneIndex As Integer = 35

        mrowCalendar = d.ExecuteDataRow(CommandType.Text, "SELECT c.*, TimeZoneIndex = NULL FROM (SELECT CalendarKey = -1) a LEFT JOIN tCalendar c (NOLOCK) ON a.CalendarKey = c.CalendarKey")

        mrowCalendar.Item("CalendarKey") = u.OverrideNull(row.Item("FormKey"), 0)
        mrowCalendar.Item("EventStart") = u.ToUTCTime(CDate(u.OverrideNull(row.Item("DueDate"))), CType(timeZoneIndex, Integer))
        mrowCalendar.Item("EventEnd") = u.ToUTCTime(CDate(u.OverrideNull(row.Item("DueDate"))), timeZoneIndex)
        mrowCalendar.Item("AllDayEvent") = 1
        mrowCalendar.Item("Location") = ""
        mrowCalendar.Item("Subject") = u.OverrideNull(row.Item("Subject"))
        ' A new GUID on every call means each build of the same form carries a different UID.
        mrowCalendar.Item("UID") = System.Guid.NewGuid.ToString
        mrowCalendar.Item("ParentKey") = 0
        mrowCalendar.Item("OriginalStart") = row.Item("DueDate")
        mrowCalendar.Item("Sequence") = 0
        mrowCalendar.Item("DateCreated") = row.Item("DueDate")
        mrowCalendar.Item("ShowTimeAs") = 3
        mrowCalendar.Item("LastModified") = row.Item("DueDate")
        mrowCalendar.Item("Recurring") = 0
        mrowCalendar.Item("ReminderTime") = 0

        'Ensure that the organizer email is not used if the user creating the task (reminder) is also assigned to it
        mlCalendarKey = 0
        ' With the item key and the entity key both 0, GetOrganizer looks up user key 0 and
        ' GetAttendees runs the activity list query for activity key 0.
        msEntity = "Organizer"
        mlEntityKey = 0

        If BuildData(beginTag, endTag, timeZoneIndex, False, 0, -1, "", False, False, True, True, False, False, False) Then Return msICS
        Return ""

    End Function
    ''' <summary>
    ''' Same flow as BuildFormICS, but start and end come from the task's EventStart and EventEnd,
    ''' and the task name passes through FoldString before it becomes SUMMARY.
    ''' </summary>
    Public Function BuildTaskICS(ByVal row As DataRow, Optional ByVal beginTag As Boolean = True, Optional ByVal endTag As Boolean = True) As String

        Dim timeZoneIndex As Integer = 35

        mrowCalendar = d.ExecuteDataRow(CommandType.Text, "SELECT c.*, TimeZoneIndex = NULL FROM (SELECT CalendarKey = -1) a LEFT JOIN tCalendar c (NOLOCK) ON a.CalendarKey = c.CalendarKey")

        mrowCalendar.Item("CalendarKey") = u.OverrideNull(row.Item("TaskKey"), 0)
        mrowCalendar.Item("EventStart") = u.ToUTCTime(CDate(u.OverrideNull(row.Item("EventStart"))), CType(timeZoneIndex, Integer))
        mrowCalendar.Item("EventEnd") = u.ToUTCTime(CDate(u.OverrideNull(row.Item("EventEnd"))), timeZoneIndex)
        mrowCalendar.Item("AllDayEvent") = 1
        mrowCalendar.Item("Location") = ""
        ' Folding happens before BuildData prefixes "SUMMARY:", so the widths FoldString counts do
        ' not include that prefix.
        mrowCalendar.Item("Subject") = FoldString(u.OverrideNull(row.Item("TaskName")))
        mrowCalendar.Item("UID") = System.Guid.NewGuid.ToString
        mrowCalendar.Item("ParentKey") = 0
        mrowCalendar.Item("OriginalStart") = row.Item("EventStart")
        mrowCalendar.Item("Sequence") = 0
        mrowCalendar.Item("DateCreated") = row.Item("EventStart")
        mrowCalendar.Item("ShowTimeAs") = 3
        mrowCalendar.Item("LastModified") = row.Item("EventStart")
        mrowCalendar.Item("Recurring") = 0
        mrowCalendar.Item("ReminderTime") = 0

        'Ensure that the organizer email is not used if the user creating the task (reminder) is also assigned to it
        mlCalendarKey = 0
        msEntity = "Organizer"
        mlEntityKey = 0

        If BuildData(beginTag, endTag, timeZoneIndex, False, 0, -1, "", False, False, True, True, False, False, False) Then Return msICS
        Return ""

    End Function

    ''' <summary>
    ''' CRLF pairs first become the two characters "/n". A CRLF plus a space is then inserted before
    ''' the 73rd character and after every further 73 characters. Example: a 150-character input
    ''' becomes 72 characters, a break, 73 characters, a break, then 5 characters. Double quotes,
    ''' colons and semicolons are removed only after folding, so lines containing them end up
    ''' shorter.
    ''' </summary>
    Private Function FoldString(ByVal sInput) As String
        Dim x As Long
        Dim iCount As Long = 0
        Dim sOutput As String = ""

        sInput = u.Replace(u.OverrideBlank(sInput), vbCrLf, "/n")

        For x = 0 To sInput.Length - 1
            iCount = iCount + 1

            If iCount = 73 Then
                sOutput = sOutput & vbCrLf & " "
                iCount = 0
            End If

            sOutput = sOutput & sInput.Chars(x)

        Next

        sOutput = Replace(sOutput, Chr(34), "")
        sOutput = Replace(sOutput, Chr(58), "")
        sOutput = Replace(sOutput, Chr(59), "")

        Return sOutput
    End Function

    ''' <summary>
    ''' Fetches the event by mlCalendarKey through sptCalendarGet into mrowCalendar and returns
    ''' d.Populated. BuildICS(CalendarKey) uses that result to stop before building.
    ''' </summary>
    Private Function LoadCalendarData() As Boolean
        d.RemoveParameters(False)
        d.AddParameter("@CalendarKey", mlCalendarKey, 0, 0)
        mrowCalendar = d.ExecuteDataRow("sptCalendarGet")
        Return d.Populated
    End Function

    ''' <summary>
    ''' Writes one VEVENT from mrowCalendar, optionally preceded by the header and VTIMEZONE and
    ''' followed by the footer. ver10 rebuilds DTSTART and DTEND from the rule's month and day and
    ''' selects BuildRecurringV10. clientID 1 adds the extra all-day property and AALARM. Any
    ''' exception truncates msICS back to its length on entry and returns False, so events appended
    ''' by earlier calls survive.
    ''' </summary>
    Private Function BuildData(ByVal beginTag As Boolean, ByVal endTag As Boolean, ByVal timeZoneIndex As Integer, Optional ByVal ver10 As Boolean = False, Optional ByVal clientID As Integer = 0, Optional ByVal CMFolderKey As Long = -1, Optional ByVal RequestSource As String = "", Optional ByVal forceICSTimeZone As Boolean = False, Optional ByVal noTimeZoneBlock As Boolean = False, Optional ByVal includeAttendees As Boolean = True, Optional ByVal includeReminderTime As Boolean = True, Optional ByVal calendarFeed As Boolean = False, Optional ByVal noTZID As Boolean = False, Optional ByVal includeDescription As Boolean = False, Optional ByVal trimDescription As Boolean = False) As Boolean
        Dim startLength As Integer = msICS.Length
        Try
            Dim dteAlarm As Date
            Dim dteLocal As Date
            Dim tzID As String
            Dim beginNewEvent As Boolean = False
            Dim tempDate As Integer,
                tempDateWasNull As Boolean = False,
                tempDateAllDay As Boolean = False,
                tempDateRecurring As Boolean = False

            ' -1 means the caller gave no zone. The row's TimeZoneIndex is then used, with 35 as
            ' the default handed to u.OverrideNull.
            If timeZoneIndex = -1 Then timeZoneIndex = u.OverrideNull(mrowCalendar.Item("TimeZoneIndex"), 35)
            ' Read once here. Recurrence lines are written later only when Recurring is exactly 1.
            If u.OverrideNull(mrowCalendar.Item("Recurring"), 0) = 1 Then tempDateRecurring = True

            ' One of four zone paths is taken. noTZID leaves tzID empty and writes neither
            ' VTIMEZONE nor the header, even when beginTag is True. noTimeZoneBlock only looks up
            ' the name, also without the header. beginTag writes the header and a VTIMEZONE.
            ' Otherwise forceICSTimeZone adds a VTIMEZONE into a calendar the caller already
            ' opened, or only the name is looked up.
            If noTZID Then
                tzID = ""
            Else

                If noTimeZoneBlock Then
                    tzID = getTZID(timeZoneIndex)
                Else

                    If beginTag Then
                        AddLine(VCALENDAR_HEADER)
                        tzID = addICSTimeZone(timeZoneIndex)
                    Else
                        If forceICSTimeZone Then
                            tzID = addICSTimeZone(timeZoneIndex)
                        Else
                            tzID = getTZID(timeZoneIndex)
                        End If
                    End If

                End If

            End If



            ' All-day starts pass includeTime False and timed starts pass True. Outside ver10,
            ' all-day starts also pass useValueDate, which produces ;VALUE=DATE only on the GMT
            ' path of addDateLine. The DTSTART call also captures dteAlarm for AALARM.
            AddLine("BEGIN:VEVENT")
            If u.OverrideNull(mrowCalendar.Item("AllDayEvent"), 0) = 1 Then
                If ver10 Then
                    ' ver10 rebuilds DTSTART when the start's day is past ByMonthDay or ByMonth is
                    ' later than the start's month. Example: MONTHLY, Interval 1, ByMonthDay 10,
                    ' ByMonth 0, start on day 20 of month 4 at 09:00. The year stays, the month
                    ' stays 4 and the day becomes 10. Since 20 > 10 and the rule is MONTHLY, the
                    ' date then moves to day 10 of month 5.
                    If DateAndTime.Day(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) > u.OverrideNull(mrowCalendar.Item("ByMonthDay"), 0) Or u.OverrideNull(mrowCalendar.Item("ByMonth"), 0) > DateAndTime.Month(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) Then
                        ' With Interval 0 and a start already past ByMonthDay within the rule's
                        ' own month, the first occurrence falls in the next year. beginNewEvent
                        ' lets DTEND use the same year.
                        If mrowCalendar.Item("Interval") = 0 And DateAndTime.Day(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) > u.OverrideNull(mrowCalendar.Item("ByMonthDay"), 0) And DateAndTime.Month(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) = u.OverrideNull(mrowCalendar.Item("ByMonth"), 0) Then
                            tempDate = DateAndTime.Year(mrowCalendar.Item("EventStart")) + 1
                            beginNewEvent = True
                        Else

                            ' YEARLY moves forward by Interval years. Every other frequency keeps
                            ' the start year.
                            If mrowCalendar.Item("Freq").ToString.ToUpper = "YEARLY" Then
                                tempDate = DateAndTime.Year(mrowCalendar.Item("EventStart")) + mrowCalendar.Item("Interval")
                            Else
                                tempDate = DateAndTime.Year(mrowCalendar.Item("EventStart"))
                            End If

                        End If

                        Dim aMonth As Integer

                        ' A ByMonth or ByMonthDay of 0 falls back to the start's month or day. The
                        ' hour, minute and second are copied from EventStart in every case.
                        If mrowCalendar.Item("ByMonth") = 0 Then
                            aMonth = DateAndTime.Month(mrowCalendar.Item("EventStart"))
                        Else
                            aMonth = mrowCalendar.Item("ByMonth")
                        End If

                        Dim aDay As Integer

                        If mrowCalendar.Item("ByMonthDay") = 0 Then
                            aDay = DateAndTime.Day(mrowCalendar.Item("EventStart"))
                        Else
                            aDay = mrowCalendar.Item("ByMonthDay")
                        End If

                        Dim dteDate As Date = New Date(CType(tempDate, Integer), CType(aMonth, Integer), CType(aDay, Integer), DateAndTime.Hour(mrowCalendar.Item("EventStart")), DateAndTime.Minute(mrowCalendar.Item("EventStart")), DateAndTime.Second(mrowCalendar.Item("EventStart")))

                        ' tempDateAllDay records this one-month push, which the timed branch below
                        ' sets too, so that DTEND repeats it.
                        If DateAndTime.Day(mrowCalendar.Item("EventStart")) > mrowCalendar.Item("ByMonthDay") And mrowCalendar.Item("Freq").ToString.ToUpper = "MONTHLY" Then
                            dteDate = dteDate.AddMonths(1)
                            tempDateAllDay = True
                        End If

                        addDateLine("DTSTART", tzID, timeZoneIndex, dteDate, False, dteAlarm, , , noTZID)
                    Else
                        addDateLine("DTSTART", tzID, timeZoneIndex, u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900")), False, dteAlarm, , , noTZID)
                    End If

                Else
                    addDateLine("DTSTART", tzID, timeZoneIndex, u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900")), False, dteAlarm, , True, noTZID)
                End If
            Else
                If ver10 Then
                    ' Same rebuild as the all-day ver10 branch, but DTSTART is written with its
                    ' time part.
                    If DateAndTime.Day(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) > u.OverrideNull(mrowCalendar.Item("ByMonthDay"), 0) Or u.OverrideNull(mrowCalendar.Item("ByMonth"), 0) > DateAndTime.Month(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) Then
                        If mrowCalendar.Item("Interval") = 0 And DateAndTime.Day(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) > u.OverrideNull(mrowCalendar.Item("ByMonthDay"), 0) And DateAndTime.Month(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) = u.OverrideNull(mrowCalendar.Item("ByMonth"), 0) Then
                            tempDate = DateAndTime.Year(mrowCalendar.Item("EventStart")) + 1
                            beginNewEvent = True
                        Else

                            If mrowCalendar.Item("Freq") = "YEARLY" Then
                                tempDate = DateAndTime.Year(mrowCalendar.Item("EventStart")) + mrowCalendar.Item("Interval")
                            Else
                                tempDate = DateAndTime.Year(mrowCalendar.Item("EventStart"))
                            End If

                        End If

                        Dim aMonth As Integer

                        If mrowCalendar.Item("ByMonth") = 0 Then
                            aMonth = DateAndTime.Month(mrowCalendar.Item("EventStart"))
                        Else
                            aMonth = mrowCalendar.Item("ByMonth")
                        End If

                        Dim aDay As Integer

                        If mrowCalendar.Item("ByMonthDay") = 0 Then
                            aDay = DateAndTime.Day(mrowCalendar.Item("EventStart"))
                        Else
                            aDay = mrowCalendar.Item("ByMonthDay")
                        End If

                        Dim dteDate As Date = New Date(CType(tempDate, Integer), CType(aMonth, Integer), CType(aDay, Integer), DateAndTime.Hour(mrowCalendar.Item("EventStart")), DateAndTime.Minute(mrowCalendar.Item("EventStart")), DateAndTime.Second(mrowCalendar.Item("EventStart")))

                        If DateAndTime.Day(mrowCalendar.Item("EventStart")) > mrowCalendar.Item("ByMonthDay") And mrowCalendar.Item("Freq").ToString.ToUpper = "MONTHLY" Then
                            dteDate = dteDate.AddMonths(1)
                            tempDateAllDay = True
                        End If

                        addDateLine("DTSTART", tzID, timeZoneIndex, dteDate, True, dteAlarm, , , noTZID)
                    Else
                        addDateLine("DTSTART", tzID, timeZoneIndex, u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900")), True, dteAlarm, , , noTZID)
                    End If

                Else
                    addDateLine("DTSTART", tzID, timeZoneIndex, u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900")), True, dteAlarm, , , noTZID)
                End If
            End If

            If u.OverrideNull(mrowCalendar.Item("AllDayEvent"), 0) = 1 Then
                If ver10 Then
                    ' DTEND is rebuilt at the rule's month and day like DTSTART. Then any one-month
                    ' push made to DTSTART is repeated, and the time from EventStart to EventEnd is
                    ' added.
                    If DateAndTime.Day(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) > u.OverrideNull(mrowCalendar.Item("ByMonthDay"), 0) Or u.OverrideNull(mrowCalendar.Item("ByMonth"), 0) > DateAndTime.Month(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) Then
                        Dim year As Integer = 0

                        If beginNewEvent Then
                            year = DateAndTime.Year(mrowCalendar.Item("EventStart")) + 1
                        Else
                            ' The start's year is kept, as for DTSTART. The time to EventEnd is
                            ' added below.
                            year = DateAndTime.Year(mrowCalendar.Item("EventStart"))
                        End If

                        Dim month As Integer

                        If mrowCalendar.Item("ByMonth") = 0 Then
                            month = DateAndTime.Month(mrowCalendar.Item("EventStart"))
                        Else
                            month = mrowCalendar.Item("ByMonth")
                        End If

                        Dim day As Integer

                        If mrowCalendar.Item("ByMonthDay") = 0 Then
                            day = DateAndTime.Day(mrowCalendar.Item("EventStart"))
                        Else
                            day = mrowCalendar.Item("ByMonthDay")
                        End If

                        ' Continuing the earlier example: an EventEnd one hour after EventStart
                        ' gives DTEND at day 10 of month 5, 10:00.
                        Dim dteEnd As Date = New Date(year, month, CType(day, Integer), DateAndTime.Hour(mrowCalendar.Item("EventStart")), DateAndTime.Minute(mrowCalendar.Item("EventStart")), DateAndTime.Second(mrowCalendar.Item("EventStart")))

                        If tempDateAllDay Then dteEnd = dteEnd.AddMonths(1)

                        dteEnd = dteEnd.Add(CDate(mrowCalendar.Item("EventEnd")).Subtract(CDate(mrowCalendar.Item("EventStart"))))

                        addDateLine("DTEND", tzID, timeZoneIndex, dteEnd, False, , , , noTZID)

                    Else
                        addDateLine("DTEND", tzID, timeZoneIndex, u.OverrideNull(mrowCalendar.Item("EventEnd"), CDate("1/1/1900")), False, , , , noTZID)
                    End If
                Else
                    ' EventEnd moves one day later unless tzID is "GMT" or Nothing. This test
                    ' reads only tzID, so with alwaysGMT and another tzID the day is still added.
                    ' On the GMT path, useValueDate writes ;VALUE=DATE instead of ;TZID=GMT.
                    addDateLine("DTEND", tzID, timeZoneIndex, IIf(tzID = "GMT" Or tzID Is Nothing, u.OverrideNull(mrowCalendar.Item("EventEnd"), CDate("1/1/1900")), u.OverrideNull(mrowCalendar.Item("EventEnd"), CDate("1/1/1900")).AddDays(1)), False, , , True, noTZID)
                End If
            Else
                If ver10 Then

                    ' Same end rebuild as the all-day ver10 branch, with times kept in the output.
                    If DateAndTime.Day(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) > u.OverrideNull(mrowCalendar.Item("ByMonthDay"), 0) Or u.OverrideNull(mrowCalendar.Item("ByMonth"), 0) > DateAndTime.Month(u.OverrideNull(mrowCalendar.Item("EventStart"), CDate("1/1/1900"))) Then
                        Dim year As Integer = 0

                        If beginNewEvent Then
                            year = DateAndTime.Year(mrowCalendar.Item("EventStart")) + 1
                        Else
                            year = DateAndTime.Year(mrowCalendar.Item("EventStart"))
                        End If

                        Dim month As Integer

                        If mrowCalendar.Item("ByMonth") = 0 Then
                            month = DateAndTime.Month(mrowCalendar.Item("EventStart"))
                        Else
                            month = mrowCalendar.Item("ByMonth")
                        End If

                        Dim day As Integer

                        If mrowCalendar.Item("ByMonthDay") = 0 Then
                            day = DateAndTime.Day(mrowCalendar.Item("EventStart"))
                        Else
                            day = mrowCalendar.Item("ByMonthDay")
                        End If

                        Dim dteEnd As Date = New Date(year, month, CType(day, Integer), DateAndTime.Hour(mrowCalendar.Item("EventStart")), DateAndTime.Minute(mrowCalendar.Item("EventStart")), DateAndTime.Second(mrowCalendar.Item("EventStart")))

                        If tempDateAllDay Then dteEnd = dteEnd.AddMonths(1)

                        dteEnd = dteEnd.Add(CDate(mrowCalendar.Item("EventEnd")).Subtract(CDate(mrowCalendar.Item("EventStart"))))

                        addDateLine("DTEND", tzID, timeZoneIndex, dteEnd, True, , , , noTZID)

                    Else
                        addDateLine("DTEND", tzID, timeZoneIndex, u.OverrideNull(mrowCalendar.Item("EventEnd"), CDate("1/1/1900")), True, , , , noTZID)
                    End If
                Else
                    addDateLine("DTEND", tzID, timeZoneIndex, u.OverrideNull(mrowCalendar.Item("EventEnd"), CDate("1/1/1900")), True, , , , noTZID)
                End If
            End If

            ' clientID 1 matches appID's only member and adds an X- all-day property carrying the
            ' raw AllDayEvent value.
            Dim iClientID As Integer = clientID

            Select Case iClientID
                Case appID.funambol
                    AddLine("X-FUNAMBOL-ALLDAY:" & u.OverrideNull(mrowCalendar.Item("AllDayEvent")))
            End Select

            AddLine("LOCATION:" & u.OverrideNull(mrowCalendar.Item("Location")))

            AddLine("SUMMARY:" & u.OverrideNull(mrowCalendar.Item("Subject")))


            ' Descriptions take one of four forms. When RequestSource contains either tested
            ' token, LF becomes the two characters \r and CR is dropped, so a CRLF pair ends as
            ' \r. A feed with includeDescription gets an HTML X-ALT-DESC instead of DESCRIPTION.
            ' Otherwise useOutlookStyleEmail passes the text through u.StripHTML with
            ' trimDescription, and the default replaces CRLF pairs with spaces.
            If RequestSource.Length > 0 And (RequestSource.Contains("Mac_OS") Or RequestSource.Contains("iOS")) Then
                Dim Description As String = u.OverrideNull(mrowCalendar.Item("Description"))

                Description = Description.Replace(vbLf, "\r") '10
                Description = Description.Replace(vbCr, "") '13

                AddLine("DESCRIPTION:" & Description)
            Else
                If calendarFeed And includeDescription = True Then
                    AddLine("X-ALT-DESC;FMTTYPE=text/html:<!DOCTYPE HTML PUBLIC "" -// W3C // DTD HTML 3.2//En""><HTML><HEAD><META NAME=""Generator"" CONTENT=""MS Exchange Server version rmj.rmm.rup.rpr""><TITLE></TITLE></HEAD><BODY>" & u.OverrideNull(mrowCalendar.Item("Description")) & "</BODY></HTML>")
                Else
                    If useOutlookStyleEmail Then
                        AddLine("DESCRIPTION:" & u.StripHTML(u.OverrideNull(mrowCalendar.Item("Description")), trimDescription, False))
                    Else
                        AddLine("DESCRIPTION:" & u.OverrideNull(mrowCalendar.Item("Description")).Replace(vbCrLf, " "))
                    End If
                End If
            End If

            ' ORGANIZER is written first, then one ATTENDEE line per row from GetAttendees. Both
            ' are skipped when includeAttendees is False.
            If includeAttendees Then
                'Already set as if an activity then the assigned user is the organizer >0 is an event
                AddLine("ORGANIZER:" & GetOrganizer())
                GetAttendees()
            End If

            ' An empty UID gets a new GUID on every build, so an event stored without a UID
            ' receives a different UID each time it is written.
            Dim tUID As String = u.OverrideNull(mrowCalendar.Item("UID"))
            If tUID.Length = 0 Then tUID = System.Guid.NewGuid.ToString
            If appendKeyToUID Then tUID = tUID & "_" & u.OverrideNull(mrowCalendar.Item("CalendarKey"), 0)
            AddLine("UID:" & tUID)

            ' RECURRENCE-ID comes from OriginalStart. Feeds write all-day occurrences without a
            ' time, and all other cases include the time. parentOriginalEventStart lets
            ' addDateLine cancel an offset change between the parent's start and this occurrence.
            If includeRecurrenceID And u.OverrideNull(mrowCalendar.Item("ParentKey"), 0) > 0 Then
                If calendarFeed Then
                    If u.OverrideNull(mrowCalendar.Item("AllDayEvent"), 0) = 1 Then
                        addDateLine("RECURRENCE-ID", tzID, timeZoneIndex, mrowCalendar.Item("OriginalStart"), False, , parentOriginalEventStart, , noTZID)
                    Else
                        addDateLine("RECURRENCE-ID", tzID, timeZoneIndex, mrowCalendar.Item("OriginalStart"), True, , parentOriginalEventStart, , noTZID)
                    End If
                Else
                    addDateLine("RECURRENCE-ID", tzID, timeZoneIndex, mrowCalendar.Item("OriginalStart"), True, , parentOriginalEventStart, , noTZID)
                End If
            End If


            ' Both DTSTAMP forms read DateCreated. The feed path goes through the zone-aware
            ' addDateLine and defaults to #1/2/1900#, which FormatICSDate does print. The other
            ' path writes a bare timestamp, which is empty when u.OverrideNull yields the
            ' #1/1/1900# default.
            AddLine("SEQUENCE:" & u.OverrideNull(mrowCalendar.Item("Sequence"), 0))
            If calendarFeed Then
                addDateLine("DTSTAMP", tzID, timeZoneIndex, u.OverrideNull(mrowCalendar.Item("DateCreated"), CDate("1/2/1900")), True, , , , noTZID)
            Else
                AddLine("DTSTAMP:" & FormatICSDate(u.OverrideNull(mrowCalendar.Item("DateCreated"), CDate("1/1/1900")), True))
            End If

            ' ShowTimeAs 1 or 2 writes TRANSPARENT. The values 0 and 3, and any other value, write
            ' OPAQUE.
            If u.OverrideNull(mrowCalendar.Item("ShowTimeAs"), 0) = 1 Or u.OverrideNull(mrowCalendar.Item("ShowTimeAs"), 0) = 2 Then
                AddLine("TRANSP:TRANSPARENT")
            Else
                AddLine("TRANSP:OPAQUE")
            End If
            ' LastModified has no null default here. A null value makes the Date conversion throw,
            ' and the Catch below drops the whole event. Only feeds append Z.
            AddLine("LAST-MODIFIED:" & FormatICSDate(mrowCalendar.Item("LastModified"), True) & IIf(calendarFeed, "Z", ""))

            If tempDateRecurring Then
                If ver10 Then
                    BuildRecurringV10()
                    ' ver10 lists the OriginalStart of every child row, with no Deleted filter,
                    ' joined by semicolons into one EXDATE line. All-day events list dates without
                    ' times.
                    Dim dvExceptions As DataView = d.ExecuteDataView(CommandType.Text, "SELECT OriginalStart FROM tCalendar (NOLOCK) WHERE ParentKey = " & u.OverrideNull(mrowCalendar.Item("CalendarKey"), 0))
                    If d.Populated Then
                        Dim exDate As String = ""
                        For Each dr As DataRowView In dvExceptions
                            If exDate.Length > 0 Then exDate = exDate & ";"
                            If mrowCalendar.Item("AllDayEvent") = 1 Then
                                exDate = exDate & FormatICSDate(dr.Item("OriginalStart"), False)
                            Else
                                exDate = exDate & FormatICSDate(dr.Item("OriginalStart"))
                            End If
                        Next
                        AddLine("EXDATE:" & exDate)
                    End If
                Else

                    BuildRecurring()

                    'When viewing the calendar
                    Dim dvExceptions As DataView
                    ' Outside ver10, exceptions are deleted child rows. With a CMFolderKey, a
                    ' child whose attendee row for that folder has Status 3, which GetAttendees
                    ' writes as DECLINED, also counts. One EXDATE line is written per row.
                    If CMFolderKey = -1 Then
                        dvExceptions = d.ExecuteDataView(CommandType.Text, "SELECT OriginalStart FROM tCalendar (NOLOCK) WHERE ParentKey = " & u.OverrideNull(mrowCalendar.Item("CalendarKey"), 0) & " AND Deleted = 1")
                    Else
                        dvExceptions = d.ExecuteDataView(CommandType.Text, "SELECT c.OriginalStart FROM tCalendar c (nolock) " &
                                                                            "LEFT JOIN tCalendarAttendee ca (nolock) ON c.CalendarKey = ca.CalendarKey AND ca.CMFolderKey = " & CMFolderKey.ToString & " " &
                                                                            "WHERE c.ParentKey = " & u.OverrideNull(mrowCalendar.Item("CalendarKey"), 0) & " AND (c.Deleted = 1 OR ca.Status = 3) AND c.OriginalStart IS NOT NULL")
                    End If

                    If d.Populated Then

                        For Each dv As DataRowView In dvExceptions

                            ' When the zone is GMT, missing, or alwaysGMT is set, dates are
                            ' formatted as stored. Otherwise each OriginalStart is passed through
                            ' u.ToLocalTime with the event's zone before formatting, as
                            ' addDateLine does for DTSTART.
                            If tzID = "GMT" Or IsNothing(tzID) Or alwaysGMT Then
                                If calendarFeed Then
                                    If mrowCalendar.Item("AllDayEvent") = 1 Then
                                        ' The element name "EXDATE;VALUE=DATE" goes to the string
                                        ' overload, which still appends ;TZID=, giving
                                        ' EXDATE;VALUE=DATE;TZID=GMT: followed by the date.
                                        addDateLine("EXDATE;VALUE=DATE", tzID, timeZoneIndex, FormatICSDate(CDate(dv.Item("OriginalStart")), False), False, noTZID)
                                    Else
                                        'Fix the recurrence id which should not have a seconds component
                                        If IsDate(mrowCalendar.Item("EventStart")) And IsDate(dv.Item("OriginalStart")) Then
                                            ' The exception keeps its own date but takes hour and
                                            ' minute from EventStart, with seconds set to 0.
                                            ' Example: OriginalStart on day 9 at 14:30:27 with
                                            ' EventStart at 14:30 gives day 9 at 14:30:00. The new
                                            ' value is set on the DataRowView only.
                                            Dim d1 As Date = dv.Item("OriginalStart")
                                            Dim d2 As Date = mrowCalendar.Item("EventStart")
                                            dv.Item("OriginalStart") = New Date(d1.Year, d1.Month, d1.Day, d2.Hour, d2.Minute, 0)
                                        End If
                                        addDateLine("EXDATE", tzID, timeZoneIndex, FormatICSDate(u.OverrideBlank(dv.Item("OriginalStart")), True), True, noTZID)
                                    End If
                                Else
                                    addDateLine("EXDATE", tzID, timeZoneIndex, FormatICSDate(dv.Item("OriginalStart"), IIf(tzID Is Nothing, False, True)), True, noTZID)
                                End If
                            Else
                                If calendarFeed Then
                                    If mrowCalendar.Item("AllDayEvent") = 1 Then
                                        addDateLine("EXDATE;VALUE=DATE", tzID, timeZoneIndex, FormatICSDate(u.ToLocalTime(CDate(dv.Item("OriginalStart")), timeZoneIndex, -1, #1/1/1900#, False), False), False, noTZID)
                                    Else
                                        If IsDate(mrowCalendar.Item("EventStart")) And IsDate(dv.Item("OriginalStart")) Then
                                            'Fix the recurrence ID (original start date) which now has a seconds component
                                            Dim d1 As Date = dv.Item("OriginalStart")
                                            Dim d2 As Date = mrowCalendar.Item("EventStart")
                                            ' EventStart is converted first, so the copied hour
                                            ' and minute match the local times written in DTSTART.
                                            d2 = u.ToLocalTime(d2, timeZoneIndex, -1, #1/1/1900#, False)
                                            dv.Item("OriginalStart") = New Date(d1.Year, d1.Month, d1.Day, d2.Hour, d2.Minute, 0)
                                            addDateLine("EXDATE", tzID, timeZoneIndex, FormatICSDate(dv.Item("OriginalStart"), True), True, noTZID)
                                        Else
                                            addDateLine("EXDATE", tzID, timeZoneIndex, FormatICSDate(u.ToLocalTime(CDate(dv.Item("OriginalStart")), timeZoneIndex, -1, #1/1/1900#, False), True), True, noTZID)
                                        End If
                                    End If
                                Else
                                    addDateLine("EXDATE", tzID, timeZoneIndex, FormatICSDate(u.ToLocalTime(CDate(dv.Item("OriginalStart")), timeZoneIndex, -1, #1/1/1900#, False), True), False, noTZID)
                                End If
                            End If

                        Next
                    End If

                End If
            End If

            ' A reminder needs includeReminderTime and a ReminderTime above 0. clientID 1 writes
            ' AALARM at dteAlarm minus the reminder minutes, where dteAlarm is the start that
            ' addDateLine returned through its ByRef argument. Other clients get a VALARM; for
            ' example, 15 gives TRIGGER:-PT15M.
            If includeReminderTime And u.OverrideNull(mrowCalendar.Item("ReminderTime"), 0) > 0 Then
                If clientID = 1 Then
                    AddLine("AALARM:" & FormatICSDate(dteAlarm.AddMinutes(-1 * mrowCalendar.Item("ReminderTime")), True) & ";;;")
                Else
                    AddLine("BEGIN:VALARM")
                    AddLine("TRIGGER:-PT" & u.OverrideNull(mrowCalendar.Item("ReminderTime"), 0) & "M")
                    AddLine("ACTION:DISPLAY")
                    AddLine("DESCRIPTION:" & u.OverrideNull(mrowCalendar.Item("Subject")))
                    AddLine("END:VALARM")
                End If
            End If

            AddLine("END:VEVENT")

            ' Without endTag the VCALENDAR stays open, so a later call with endTag True must close
            ' it.
            If endTag Then AddLine(VCALENDAR_FOOTER)

            Return True
        Catch ex As Exception
            ' Rolls back only this call's lines, including any header and VTIMEZONE it wrote, so
            ' events appended earlier remain in the buffer.
            msICS = msICS.Substring(0, startLength)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each call ends its value with CRLF. Values such as the header that already contain CRLFs are
    ''' written as they are.
    ''' </summary>
    Private Sub AddLine(ByVal Value As String)
        msICS &= Value & vbCrLf
    End Sub

    ''' <summary>
    ''' Writes one date property. noTimeZone writes a bare value, with Z added to timed values. The
    ''' GMT path writes ;VALUE=DATE or ;TZID=GMT with the value as given. Other zones write
    ''' ;TZID=tzID with the value passed through u.ToLocalTime. aalarm receives the written time for
    ''' BuildData's AALARM.
    ''' </summary>
    Private Sub addDateLine(ByVal elementName As String, ByVal tzID As String, ByVal timeZoneIndex As Integer, ByVal value As DateTime, Optional ByVal includeTime As Boolean = True, Optional ByRef aalarm As Date = Nothing, Optional ByVal originalDate As Date = #1/1/1900#, Optional ByVal useValueDate As Boolean = False, Optional ByVal noTimeZone As Boolean = False)

        If noTimeZone Then
            If includeTime Then
                AddLine(elementName & ":" & FormatICSDate(value, True) & "Z")
            Else
                AddLine(elementName & ":" & FormatICSDate(value, False))
            End If
        Else
            If tzID = "GMT" Or alwaysGMT Then
                If useValueDate Then
                    AddLine(elementName & ";VALUE=DATE:" & FormatICSDate(value, includeTime))
                Else
                    AddLine(elementName & ";TZID=GMT:" & FormatICSDate(value, includeTime))
                End If

                ' A Date argument always passes IsDate, so aalarm is assigned on every call.
                ' Callers that omit it pass a temporary that is discarded.
                If IsDate(aalarm) Then aalarm = value
            Else
                ' Example: an offset of 60 minutes at originalDate and 0 at value gives 60 - 0, so
                ' value moves 60 minutes later before the local conversion. Equal offsets leave
                ' value unchanged.
                If originalDate <> #1/1/1900# Then
                    'Ensure that the BST / GMT flag has not changed. The time has to be adjusted to native time
                    'which would then be converted to UTC when the event data entered.
                    Dim offset1 As TimeSpan = u.getTimeZoneOffset(originalDate, timeZoneIndex)
                    Dim offset2 As TimeSpan = u.getTimeZoneOffset(value, timeZoneIndex)

                    Dim intM1 As Integer = offset1.TotalMinutes
                    Dim intM2 As Integer = offset2.TotalMinutes

                    If intM1 <> intM2 Then
                        value = DateAndTime.DateAdd(DateInterval.Minute, intM1 - intM2, value)
                    End If

                End If

                AddLine(elementName & ";TZID=" & tzID & ":" & FormatICSDate(u.ToLocalTime(value, timeZoneIndex, -1, #1/1/1900#, False), includeTime))
                If IsDate(aalarm) Then aalarm = u.ToLocalTime(value, timeZoneIndex, -1, #1/1/1900#, False)
            End If
        End If


    End Sub

    ''' <summary>
    ''' Writes an already formatted value with the same prefix choice as the Date overload, without
    ''' conversion and without a Z suffix.
    ''' </summary>
    Private Sub addDateLine(ByVal elementName As String, ByVal tzID As String, ByVal timeZoneIndex As Integer, ByVal ICSDateValue As String, Optional ByVal includeTime As Boolean = True, Optional ByVal noTimeZone As Boolean = False)
        If noTimeZone Then
            AddLine(elementName & ":" & ICSDateValue)
        Else
            If tzID = "GMT" Or alwaysGMT Then
                AddLine(elementName & ";TZID=GMT:" & ICSDateValue)
            Else
                AddLine(elementName & ";TZID=" & tzID & ":" & ICSDateValue)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the text of the tzid child. A Nothing node raises a NullReferenceException, which
    ''' addICSTimeZone catches to write its fallback block.
    ''' </summary>
    Public Function getTZID(ByVal xmlTimeZone As XmlNode) As String
        Dim xmlTZID As XmlNode = xmlTimeZone.SelectSingleNode("tzid")
        Return xmlTZID.InnerText
    End Function

    ''' <summary>
    ''' Returns "" when no timeZone node matches the index.
    ''' </summary>
    Private Function getTZID(ByVal timeZoneIndex As Integer) As String
        Dim xmlTimeZone As XmlNode = getTimeZone(timeZoneIndex)
        If Not xmlTimeZone Is Nothing Then
            Return getTZID(xmlTimeZone)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Looks up the timeZone element whose index child equals timeZoneIndex in TimeZones.xml,
    ''' cached in application state under xmlTimeZones. Without a cache, the file is loaded from the
    ''' application root and stored. Any exception, including the one raised when there is no
    ''' current HttpContext, returns Nothing.
    ''' </summary>
    Public Function getTimeZone(ByVal timeZoneIndex As Integer) As XmlNode
        Try
            Dim xml As XmlDocument = CType(HttpContext.Current.Application.Item("xmlTimeZones"), XmlDocument)

            If xml Is Nothing Then
                Try
                    xml = New XmlDocument()
                    xml.Load(u.EndsWith(HttpContext.Current.Server.MapPath(HttpContext.Current.Request.ApplicationPath), "\") & "TimeZones.xml")
                    HttpContext.Current.Application.Item("xmlTimeZones") = xml
                Catch ex As Exception

                End Try
                ' xml cannot be Nothing here, because it was created before Load. A failed Load
                ' leaves it empty, which the length test catches and answers by setting alwaysGMT.
                ' Nothing is cached in that case, so later calls retry the load.
                If xml Is Nothing Then
                    alwaysGMT = True
                    Return Nothing
                Else
                    If xml.OuterXml.Length = 0 Then
                        alwaysGMT = True
                        Return Nothing
                    End If
                End If
            End If

            ' Example: index 7 selects timeZone[index = "7"]. No match returns Nothing without an
            ' error.
            Dim r As XmlNode = xml.DocumentElement.SelectSingleNode("timeZone[index = """ & timeZoneIndex & """]")

            Return r
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Appends a VTIMEZONE block and returns the TZID that date lines should use. alwaysGMT writes
    ''' a fixed GMT block. Otherwise the zone's tzid is written, followed by each standard and
    ''' daylight child's text between its BEGIN and END lines. On any exception, the fixed GMT lines
    ''' plus an empty DAYLIGHT are appended after whatever was already written, and "GMT" is
    ''' returned. Finally closes the block in every case.
    ''' </summary>
    Private Function addICSTimeZone(ByVal timeZoneIndex As Integer) As String
        Dim tzID As String = "GMT"

        Try

            AddLine("BEGIN:VTIMEZONE")

            If alwaysGMT Then
                AddLine("TZID:GMT")
                AddLine("BEGIN:STANDARD")
                AddLine("DTSTART:20061029T020000")
                AddLine("RRULE:FREQ=YEARLY;INTERVAL=1;BYDAY=-1SU;BYMONTH=10")
                AddLine("TZOFFSETFROM:+0100")
                AddLine("TZOFFSETTO:+0000")
                AddLine("TZNAME:Standard Time")
                AddLine("END:STANDARD")
            Else
                Dim xmlTimeZone As XmlNode = getTimeZone(timeZoneIndex)

                tzID = getTZID(xmlTimeZone)

                AddLine("TZID:" & tzID)
                AddLine("X-LIC-LOCATION:" & tzID)

                Dim nodeListStandard As XmlNodeList = xmlTimeZone.SelectNodes("standard")
                Dim nodeListDaylight As XmlNodeList = xmlTimeZone.SelectNodes("daylight")

                If Not nodeListStandard Is Nothing Then
                    If nodeListStandard.Count > 0 Then
                        For Each xml As XmlNode In nodeListStandard
                            AddLine("BEGIN:STANDARD")

                            ' Each node's InnerText goes out in one AddLine, so any line breaks
                            ' inside that text pass through as written.
                            AddLine(xml.InnerText)

                            AddLine("END:STANDARD")
                        Next
                    End If
                End If

                If Not nodeListDaylight Is Nothing Then
                    If nodeListDaylight.Count > 0 Then
                        For Each xml As XmlNode In nodeListDaylight
                            AddLine("BEGIN:DAYLIGHT")

                            AddLine(xml.InnerText)

                            AddLine("END:DAYLIGHT")
                        Next
                    End If
                End If
            End If


        Catch ex As Exception
            AddLine("TZID:GMT")
            AddLine("BEGIN:STANDARD")
            AddLine("DTSTART:20061029T020000")
            AddLine("RRULE:FREQ=YEARLY;INTERVAL=1;BYDAY=-1SU;BYMONTH=10")
            AddLine("TZOFFSETFROM:+0100")
            AddLine("TZOFFSETTO:+0000")
            AddLine("TZNAME:Standard Time")
            AddLine("END:STANDARD")
            AddLine("BEGIN:DAYLIGHT")
            AddLine("END:DAYLIGHT")
        Finally
            AddLine("END:VTIMEZONE")
        End Try

        Return tzID
    End Function

    ''' <summary>
    ''' Returns the year, zero-padded month and day, then optionally T with zero-padded hour and
    ''' minute and a literal 00 for seconds. No Z is added; callers append it. #1/1/1900# is the
    ''' blank sentinel and returns "". Example: year Y, month 3, day 5 at 9:07 gives Y followed by
    ''' 0305T090700.
    ''' </summary>
    Private Function FormatICSDate(ByVal Value As DateTime, Optional ByVal IncludeTime As Boolean = True) As String
        Dim sICSDate As String = ""

        If Value <> CDate("1/1/1900") Then
            sICSDate = Value.Year

            If Value.Month < 10 Then
                sICSDate = sICSDate & "0" & Value.Month
            Else
                sICSDate = sICSDate & Value.Month
            End If

            If Value.Day < 10 Then
                sICSDate = sICSDate & "0" & Value.Day
            Else
                sICSDate = sICSDate & Value.Day
            End If

            If IncludeTime Then
                sICSDate = sICSDate & "T"
                If Value.Hour < 10 Then
                    sICSDate = sICSDate & "0" & Value.Hour
                Else
                    sICSDate = sICSDate & Value.Hour
                End If

                If Value.Minute < 10 Then
                    sICSDate = sICSDate & "0" & Value.Minute
                Else
                    sICSDate = sICSDate & Value.Minute
                End If

                sICSDate = sICSDate & "00"
            End If
        End If

        Return sICSDate
    End Function

    ''' <summary>
    ''' With msEntity "Organizer", the entity key is the user key. Otherwise sptCalendarGetOrganizer
    ''' supplies the first row's EntityKey, and organizerKey stays 0 when nothing is returned. The
    ''' user row from sptUserGet is formatted as "First Last &lt;email&gt;" or as CN=First
    ''' Last:MAILTO:email. An empty value is returned when no user row comes back.
    ''' </summary>
    Private Function GetOrganizer() As String
        Dim organizerKey As Long

        If msEntity = "Organizer" Then
            organizerKey = mlEntityKey
        Else
            'No organizer isn't set in the database for an activity as it is the assigned user that should be shown as
            'the organizer. IN an email iCal request the CM user is set to organizer. Only passed in for activities.
            d.RemoveParameters(False)
            d.AddParameter("@CalendarKey", mlCalendarKey, 0, 0)
            Dim dvOrganizer As DataView = d.ExecuteDataView("sptCalendarGetOrganizer")
            If d.Populated Then
                organizerKey = u.OverrideNull(dvOrganizer.Item(0).Item("EntityKey"), 0)
            End If
        End If

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", organizerKey, 0, 0)
        Dim drOrganizer As DataRow = d.ExecuteDataRow("sptUserGet")

        If d.Populated Then

            If useOutlookStyleEmail Then
                Return (u.OverrideNull(drOrganizer.Item("FirstName")) & " " & u.OverrideNull(drOrganizer.Item("LastName") & " <" & u.OverrideNull(drOrganizer.Item("Email"), msSystemEmail)) & ">")
            Else
                Return ("CN=" & u.OverrideNull(drOrganizer.Item("FirstName")) & " " & u.OverrideNull(drOrganizer.Item("LastName") & ":MAILTO:" & u.OverrideNull(drOrganizer.Item("Email"), msSystemEmail)))
            End If
        Else
            Return ""
        End If

    End Function

    ''' <summary>
    ''' Writes one ATTENDEE line per returned row. Events read sptCalendarAttendeeGetList for entity
    ''' Attendee and include role and participation status. Activities read sptActivityEmailGetList.
    ''' Missing emails use msSystemEmail as the u.OverrideNull fallback.
    ''' </summary>
    Private Sub GetAttendees()
        Dim dv As DataView

        ' Positive keys are calendar events. Zero and negative keys take the activity branch;
        ' BuildActivityICS stores the activity key negated.
        If mlCalendarKey > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@CalendarKey", mlCalendarKey, 0, 0)
            d.AddParameter("@Entity", "Attendee", 0, 0)
            dv = d.ExecuteDataView("sptCalendarAttendeeGetList")

            If d.Populated Then

                For Each dr As DataRowView In dv
                    Dim attendeeType As String

                    ' Optional 1 gives OPT-PARTICIPANT and any other value gives REQ-PARTICIPANT.
                    ' Status 1, 2 and 3 map to TENTATIVE, ACCEPTED and DECLINED; 0, null or any
                    ' other value maps to NEEDS-ACTION.
                    If u.OverrideNull(dr.Item("Optional"), 0) = 1 Then
                        attendeeType = "OPT-PARTICIPANT"
                    Else
                        attendeeType = "REQ-PARTICIPANT"
                    End If

                    Dim aStatus = u.OverrideNull(dr.Item("Status"), 0)

                    Dim attendeeStatus As String
                    Select Case aStatus
                        Case 1 : attendeeStatus = "TENTATIVE"
                        Case 2 : attendeeStatus = "ACCEPTED"
                        Case 3 : attendeeStatus = "DECLINED"
                        Case Else : attendeeStatus = "NEEDS-ACTION"
                    End Select

                    ' The plain form carries only the name and email, without role or status.
                    If useOutlookStyleEmail Then
                        AddLine("ATTENDEE:" & u.OverrideNull(dr.Item("AttendeeName2")) & " <" & u.OverrideNull(dr.Item("AttendeeEmail"), msSystemEmail) & ">")
                    Else
                        AddLine("ATTENDEE;CN=""" & u.OverrideNull(dr.Item("AttendeeName2")) & """;PARTSTAT=" & attendeeStatus & ";ROLE=" & attendeeType & ";RSVP=FALSE:MAILTO:" & u.OverrideNull(dr.Item("AttendeeEmail"), msSystemEmail))
                    End If
                Next

            End If
        Else
            'CalendarKey passed in entity key was Activity key whereby the Organizer added as attendee on the email block.
            d.RemoveParameters(False)
            d.AddParameter("@ActivityKey", mlCalendarKey * -1, 0, 0)
            dv = d.ExecuteDataView("sptActivityEmailGetList")

            If d.Populated Then
                Dim attendeeType As String

                For Each dr As DataRowView In dv
                    ' Activity rows are read from different columns per format: AttendeeName2 and
                    ' AttendeeEmail in the plain form, UserName and Email in the CN form. Every
                    ' activity attendee is REQ-PARTICIPANT with no PARTSTAT.
                    If useOutlookStyleEmail Then
                        AddLine("ATTENDEE:" & u.OverrideNull(dr.Item("AttendeeName2")) & " <" & u.OverrideNull(dr.Item("AttendeeEmail"), msSystemEmail) & ">")
                    Else
                        attendeeType = "REQ-PARTICIPANT"
                        AddLine("ATTENDEE;CN=""" & u.OverrideNull(dr.Item("UserName")) & """;ROLE=" & attendeeType & ";RSVP=FALSE:MAILTO:" & u.OverrideNull(dr.Item("Email"), msSystemEmail))
                    End If
                Next
            End If
        End If

    End Sub

    'Recurring
    Private Sub BuildRecurring()

        ' Works out the range end type first. GetSettings then decodes Freq, Interval, ByMonthDay,
        ' ByMonth, BySetPos and the day columns into fields. NAME=value; pairs are appended and
        ' the last semicolon is trimmed. Example: MONTHLY, ByMonthDay 15, Interval 2, NoEndDate
        ' gives RRULE:FREQ=MONTHLY;BYMONTHDAY=15;INTERVAL=2.
        msRecurString = "RRULE:"

        miPattern = u.OverrideNull(mrowCalendar.Item("Pattern"), 0)
        msRangeEndType = u.OverrideNull(mrowCalendar.Item("RecurringEndType"), "")
        mbRangeNoEnd = False : mbRangeEndOccurence = False : mbRangeEndByDate = False
        ' Only the exact strings NoEndDate, Occurence and Date are recognised. Any other value
        ' sets none of the flags, and then neither COUNT nor UNTIL is written.
        If msRangeEndType = "NoEndDate" Then
            mbRangeNoEnd = True
            msRecurRangeEndDate = ""
        ElseIf msRangeEndType = "Occurence" Then
            mbRangeEndOccurence = True
            msRecurRangeEndDate = ""
        ElseIf msRangeEndType = "Date" Then
            mbRangeEndByDate = True
        End If
        miRecurringCount = u.OverrideNull(mrowCalendar.Item("RecurringCount"), 0)
        ' Read after the branch above, so the end date is loaded for every end type. It is used
        ' only when the type is Date.
        msRecurRangeEndDate = u.OverrideNull(mrowCalendar.Item("RecurringEndDate"), "")

        GetSettings()

        Select Case u.OverrideNull(mrowCalendar.Item("Freq"))
            Case "DAILY"
                AddRecurringAttribute("FREQ", "DAILY")

                ' Daily with Interval above 0 repeats every n days. An Interval of 0 or null
                ' becomes every weekday through BYDAY=MO,TU,WE,TH,FR.
                If mbDayPatternNumber Then
                    AddRecurringAttribute("INTERVAL", miDays.ToString)
                Else
                    AddRecurringAttribute("BYDAY", "MO,TU,WE,TH,FR")
                End If

            Case "WEEKLY"
                AddRecurringAttribute("FREQ", "WEEKLY")

                AddRecurringAttribute("INTERVAL", miWeeks)

                ' Example: Monday and Wednesday give " MO,WE,". The last comma is cut, and the
                ' Trim in AddRecurringAttribute removes the leading space, giving BYDAY=MO,WE.
                Dim DaysOfWeek As String = " "
                If mbSunday Then DaysOfWeek = "SU,"
                If mbMonday Then DaysOfWeek = DaysOfWeek & "MO,"
                If mbTuesday Then DaysOfWeek = DaysOfWeek & "TU,"
                If mbWednesday Then DaysOfWeek = DaysOfWeek & "WE,"
                If mbThursday Then DaysOfWeek = DaysOfWeek & "TH,"
                If mbFriday Then DaysOfWeek = DaysOfWeek & "FR,"
                If mbSaturday Then DaysOfWeek = DaysOfWeek & "SA,"

                AddRecurringAttribute("BYDAY", DaysOfWeek.Substring(0, DaysOfWeek.Length - 1))

            Case "MONTHLY"
                AddRecurringAttribute("FREQ", "MONTHLY")

                If mbMonthDayPattern Then
                    AddRecurringAttribute("BYMONTHDAY", miDays.ToString)
                    AddRecurringAttribute("INTERVAL", miMonths.ToString)
                Else 'Week
                    Dim intWeek As Integer
                    ' Week 5 stands for the last week, which GetSettings derived from BySetPos -1,
                    ' and it is written back as -1. Example: BySetPos -1 with only Mo set gives
                    ' BYDAY=-1MO.
                    If miWeekRange = 5 Then
                        intWeek = -1 'Last
                    Else
                        intWeek = miWeekRange
                    End If

                    ' GetSettings sets miDayRange: 2 for all weekdays, 3 for Sunday plus Saturday,
                    ' and 4 to 10 for a single day from Sunday to Saturday. Range 1 writes the
                    ' week number as BYMONTHDAY.
                    Select Case miDayRange
                        Case 1 'Day of the week of the month
                            AddRecurringAttribute("BYMONTHDAY", intWeek.ToString)
                        Case 2 'Workday of the month
                            AddRecurringAttribute("BYDAY", "MO,TU,WE,TH,FR")
                            AddRecurringAttribute("BYSETPOS", intWeek.ToString)
                        Case 3 'Weekend of the month
                            AddRecurringAttribute("BYDAY", "SU,SA")
                            AddRecurringAttribute("BYSETPOS", intWeek.ToString)
                        Case 4 'Sunday of the week of the month
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "SU")
                        Case 5 'Monday of the week of the month
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "MO")
                        Case 6 'Tuesday of the week of the month
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "TU")
                        Case 7 'Wednesday of the week of the month
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "WE")
                        Case 8 'Thursday of the week of the month
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "TH")
                        Case 9 'Friday of the week of the month
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "FR")
                        Case 10 'Saturday of the week of the month
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "SA")
                    End Select

                    AddRecurringAttribute("INTERVAL", miMonths)
                End If
            Case "YEARLY"
                AddRecurringAttribute("FREQ", "YEARLY")
                ' Yearly on a date writes BYMONTH and BYMONTHDAY. The week form writes the same
                ' BYDAY/BYSETPOS choices as monthly, followed by BYMONTH. No INTERVAL is written
                ' for yearly rules.
                If mbYearDatePattern Then
                    AddRecurringAttribute("BYMONTH", miMonthRange)
                    AddRecurringAttribute("BYMONTHDAY", miDay)
                Else
                    Dim intWeek As Integer
                    If miWeekRange = 5 Then
                        intWeek = -1
                    Else
                        intWeek = miWeekRange
                    End If
                    Select Case miDayRange
                        Case 1
                            AddRecurringAttribute("BYMONTHDAY", intWeek.ToString)
                        Case 2
                            AddRecurringAttribute("BYDAY", "MO,TU,WE,TH,FR")
                            AddRecurringAttribute("BYSETPOS", intWeek.ToString)
                        Case 3
                            AddRecurringAttribute("BYDAY", "SU,SA")
                            AddRecurringAttribute("BYSETPOS", intWeek.ToString)
                        Case 4
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "SU")
                        Case 5
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "MO")
                        Case 6
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "TU")
                        Case 7
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "WE")
                        Case 8
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "TH")
                        Case 9
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "FR")
                        Case 10
                            AddRecurringAttribute("BYDAY", intWeek.ToString & "SA")
                    End Select
                    AddRecurringAttribute("BYMONTH", miMonthRange)
                End If
        End Select

        ' Occurence writes COUNT and Date writes UNTIL. UNTIL is the end date plus one day minus
        ' one minute, so an end date at midnight on day D becomes D at 23:59, written with
        ' T235900Z. An end date that fails IsDate writes no UNTIL.
        If mbRangeNoEnd = False Then
            If mbRangeEndOccurence Then
                AddRecurringAttribute("COUNT", miRecurringCount)
            End If

            If mbRangeEndByDate Then
                If IsDate(msRecurRangeEndDate) Then
                    Dim dteRangeEndDate As Date = CType(msRecurRangeEndDate, Date)
                    dteRangeEndDate = dteRangeEndDate.AddDays(1)
                    dteRangeEndDate = dteRangeEndDate.AddMinutes(-1)
                    AddRecurringAttribute("UNTIL", FormatICSDate(dteRangeEndDate) & "Z")
                End If
            End If
        End If

        ' Each attribute ends with a semicolon, so only the final one is removed. A Freq outside
        ' the four cases leaves the bare "RRULE:".
        If msRecurString.Substring(msRecurString.Length - 1) = ";" Then
            msRecurString = msRecurString.Substring(0, msRecurString.Length - 1)
        End If

        AddLine(msRecurString)
    End Sub

    'Recurring
    Private Sub BuildRecurringV10()

        ' Builds the older space-separated form: frequency letters, interval, pattern tokens, day
        ' tokens, then either #count or an UNTIL time. Example: WEEKLY, Interval 1, Monday and
        ' Wednesday, NoEndDate gives RRULE:W1 MO WE #0.
        Dim nFREQ As String = ""
        Dim nCOUNT As String = ""
        Dim nRECURR As String = ""
        Dim nPATTERN As String = ""
        Dim nCHANGE As String = ""
        Dim nUNTIL As String = ""
        Dim nBYSETPOS As String = ""
        msRecurString = "RRULE:"

        miPattern = u.OverrideNull(mrowCalendar.Item("Pattern"), 0)
        msRangeEndType = u.OverrideNull(mrowCalendar.Item("RecurringEndType"), "")
        mbRangeNoEnd = False : mbRangeEndOccurence = False : mbRangeEndByDate = False
        If msRangeEndType = "NoEndDate" Then
            mbRangeNoEnd = True
            msRecurRangeEndDate = ""
        ElseIf msRangeEndType = "Occurence" Then
            mbRangeEndOccurence = True
            msRecurRangeEndDate = ""
        ElseIf msRangeEndType = "Date" Then
            mbRangeEndByDate = True
        End If
        miRecurringCount = u.OverrideNull(mrowCalendar.Item("RecurringCount"), 0)
        msRecurRangeEndDate = u.OverrideNull(mrowCalendar.Item("RecurringEndDate"), "")

        GetSettings()

        Select Case u.OverrideNull(mrowCalendar.Item("Freq"))
            Case "DAILY"
                nFREQ = "D"
                If mbDayPatternNumber Then
                    nRECURR = miDays.ToString
                Else
                    ' An Interval of 0 or null writes D1.
                    nRECURR = 1
                End If

            Case "WEEKLY"
                nFREQ = "W"

                nRECURR = miWeeks

                Dim DaysOfWeek As String = " "
                If mbSunday Then nPATTERN = "SU "
                If mbMonday Then nPATTERN = nPATTERN & "MO "
                If mbTuesday Then nPATTERN = nPATTERN & "TU "
                If mbWednesday Then nPATTERN = nPATTERN & "WE "
                If mbThursday Then nPATTERN = nPATTERN & "TH "
                If mbFriday Then nPATTERN = nPATTERN & "FR "
                If mbSaturday Then nPATTERN = nPATTERN & "SA "

            Case "MONTHLY"
                nFREQ = "M"

                ' Monthly by day gives MD, the month interval, then the day number. By position
                ' gives MP, the month interval, n+ or 1- for the last week, then the day tokens.
                ' Example: Interval 1, BySetPos 2, Tuesday only gives MP1 2+ TU, followed by the
                ' count.
                If mbMonthDayPattern Then
                    nFREQ = nFREQ & "D"
                    nPATTERN = miDays & " "
                    nRECURR = miMonths
                Else 'Week
                    nFREQ = nFREQ & "P"
                    nPATTERN = IIf(miWeekRange = 5, "1- ", miWeekRange & "+ ")

                    Select Case miDayRange
                        Case 1 'Day of the week of the month
                        Case 2 'Workday of the month
                            nBYSETPOS = "MO TU WE TH FR"
                        Case 3 'Weekend of the month
                            nBYSETPOS = "SU SA"
                        Case 4 'Sunday of the week of the month
                            nBYSETPOS = "SU"
                        Case 5 'Monday of the week of the month
                            nBYSETPOS = "MO"
                        Case 6 'Tuesday of the week of the month
                            nBYSETPOS = "TU"
                        Case 7 'Wednesday of the week of the month
                            nBYSETPOS = "WE"
                        Case 8 'Thursday of the week of the month
                            nBYSETPOS = "TH"
                        Case 9 'Friday of the week of the month
                            nBYSETPOS = "FR"
                        Case 10 'Sat of the week of the month
                            nBYSETPOS = "SA"
                    End Select

                    nRECURR = miMonths
                End If
            ' Yearly always writes YM, the year interval, then the month number as the pattern,
            ' plus any day tokens. The day of the month is not written, and an interval of 0 is
            ' raised to 1.
            Case "YEARLY"
                nFREQ = "Y"

                nFREQ = nFREQ & "M"
                nPATTERN = miMonthRange & " "
                Select Case miDayRange
                    Case 1
                    Case 2
                        nBYSETPOS = "MO TU WE TH FR"
                    Case 3
                        nBYSETPOS = "SU SA"
                    Case 4
                        nBYSETPOS = "SU"
                    Case 5
                        nBYSETPOS = "MO"
                    Case 6
                        nBYSETPOS = "TU"
                    Case 7
                        nBYSETPOS = "WE"
                    Case 8
                        nBYSETPOS = "TH"
                    Case 9
                        nBYSETPOS = "FR"
                    Case 10
                        nBYSETPOS = "SA"
                End Select
                If miYears = 0 Then miYears = 1
                nRECURR = miYears
        End Select

        ' Occurence writes #count. A Date end with a valid date writes the UNTIL time and clears
        ' the count. No end writes #0, and any other type writes neither.
        If mbRangeNoEnd = False Then
            If mbRangeEndOccurence Then
                nCOUNT = "#" & miRecurringCount
            End If

            If mbRangeEndByDate Then
                If IsDate(msRecurRangeEndDate) Then
                    Dim dteRangeEndDate As Date = CType(msRecurRangeEndDate, Date)
                    dteRangeEndDate = dteRangeEndDate.AddDays(1)
                    dteRangeEndDate = dteRangeEndDate.AddMinutes(-1)
                    nUNTIL = FormatICSDate(dteRangeEndDate) & "Z"
                    nCOUNT = ""
                End If
            End If
        Else
            nCOUNT = "#0"
        End If

        ' Tokens are joined in a fixed order: frequency and interval, pattern, day tokens with a
        ' trailing space, then count or UNTIL.
        Dim msConstruct As String = nFREQ & nRECURR & " "
        If Not nPATTERN = "" Then msConstruct = msConstruct & nPATTERN
        If Not nBYSETPOS = "" Then msConstruct = msConstruct & nBYSETPOS & " "
        If Not nCOUNT = "" Or Not nUNTIL = "" Then msConstruct = msConstruct & nCOUNT & nUNTIL
        msRecurString &= msConstruct

        If msRecurString.Substring(msRecurString.Length - 1) = ";" Then
            msRecurString = msRecurString.Substring(0, msRecurString.Length - 1)
        End If

        AddLine(msRecurString)
    End Sub

    ''' <summary>
    ''' The value passes through u.OverrideBlank and is trimmed. Integer arguments such as miWeeks
    ''' reach this String parameter by implicit conversion.
    ''' </summary>
    Private Sub AddRecurringAttribute(ByVal Attribute As String, ByVal Value As String)
        msRecurString &= Attribute & "=" & u.OverrideBlank(Value).Trim & ";"
    End Sub

    ''' <summary>
    ''' Resets every pattern and weekday flag, then decodes the recurrence columns for the row's
    ''' Freq. miDays, miWeeks, miMonths, miYears, miMonthRange, miDay, miWeekRange and miDayRange
    ''' are assigned only in the branches that use them. Values left from an earlier event can
    ''' therefore remain in the others.
    ''' </summary>
    Protected Sub GetSettings()
        mbDayPattern = False : mbDayPatternNumber = False : mbDayPatternWeekday = False : mbWeekPattern = False
        mbMonthPattern = False : mbMonthDayPattern = False : mbMonthWeekPattern = False
        mbYearPattern = False : mbYearDatePattern = False : mbYearMonthPattern = False : mbYearWeekPattern = False
        mbSunday = False : mbMonday = False : mbTuesday = False : mbWednesday = False
        mbThursday = False : mbFriday = False : mbSaturday = False

        Select Case u.OverrideNull(mrowCalendar.Item("Freq"))
            Case "DAILY"
                mbDayPattern = True
                If u.OverrideNull(mrowCalendar.Item("Interval"), 0) > 0 Then
                    mbDayPatternNumber = True
                    miDays = u.OverrideNull(mrowCalendar.Item("Interval"), 0)

                Else
                    mbDayPatternWeekday = True
                End If

            Case "WEEKLY"
                mbWeekPattern = True
                miWeeks = u.OverrideNull(mrowCalendar.Item("Interval"), 0)

                If u.OverrideNull(mrowCalendar.Item("Su"), 0) <> 0 Then mbSunday = True
                If u.OverrideNull(mrowCalendar.Item("Mo"), 0) <> 0 Then mbMonday = True
                If u.OverrideNull(mrowCalendar.Item("Tu"), 0) <> 0 Then mbTuesday = True
                If u.OverrideNull(mrowCalendar.Item("We"), 0) <> 0 Then mbWednesday = True
                If u.OverrideNull(mrowCalendar.Item("Th"), 0) <> 0 Then mbThursday = True
                If u.OverrideNull(mrowCalendar.Item("Fr"), 0) <> 0 Then mbFriday = True
                If u.OverrideNull(mrowCalendar.Item("Sa"), 0) <> 0 Then mbSaturday = True

            Case "MONTHLY"
                mbMonthPattern = True

                miMonths = u.OverrideNull(mrowCalendar.Item("Interval"), 0)

                'Get month day/week number/week
                If u.OverrideNull(mrowCalendar.Item("ByMonthDay"), 0) > 0 Then
                    mbMonthDayPattern = True
                    msMonthPattern = "Day"
                    miDays = u.OverrideNull(mrowCalendar.Item("ByMonthDay"), 0)
                Else 'Day number / Week number
                    mbMonthWeekPattern = True
                    msMonthPattern = "Week"

                    ' BySetPos -1 is stored as week 5, so week ranges run from 1 to 5.
                    ' BuildRecurring turns 5 back into -1, and BuildRecurringV10 writes it as 1-.
                    Dim WeekNumber As Integer = u.OverrideNull(mrowCalendar.Item("BySetPos"), 0)
                    If WeekNumber = -1 Then WeekNumber = 5
                    miWeekRange = WeekNumber

                    Dim bsunday As Short = u.OverrideNull(mrowCalendar.Item("Su"), 0)
                    Dim bmonday As Short = u.OverrideNull(mrowCalendar.Item("Mo"), 0)
                    Dim btuesday As Short = u.OverrideNull(mrowCalendar.Item("Tu"), 0)
                    Dim bwednesday As Short = u.OverrideNull(mrowCalendar.Item("We"), 0)
                    Dim bthursday As Short = u.OverrideNull(mrowCalendar.Item("Th"), 0)
                    Dim bfriday As Short = u.OverrideNull(mrowCalendar.Item("Fr"), 0)
                    Dim bsaturday As Short = u.OverrideNull(mrowCalendar.Item("Sa"), 0)

                    ' All five weekdays set gives a workday rule, and Sunday with Saturday gives a
                    ' weekend rule. Otherwise the last flagged day in Sunday-to-Saturday order
                    ' wins; for example, Tu and Th set gives 8. If no flag is 1, miDayRange keeps
                    ' its previous value.
                    If bmonday = 1 And btuesday = 1 And bwednesday = 1 And bthursday = 1 And bfriday = 1 Then
                        'Workday
                        miDayRange = 2
                    ElseIf bsunday = 1 And bsaturday = 1 Then
                        'Weekend
                        miDayRange = 3
                    Else
                        If bsunday = 1 Then miDayRange = 4
                        If bmonday = 1 Then miDayRange = 5
                        If btuesday = 1 Then miDayRange = 6
                        If bwednesday = 1 Then miDayRange = 7
                        If bthursday = 1 Then miDayRange = 8
                        If bfriday = 1 Then miDayRange = 9
                        If bsaturday = 1 Then miDayRange = 10
                    End If
                End If


            Case "YEARLY"
                mbYearPattern = True
                ' Yearly intervals get 1 as the u.OverrideNull default. ByMonth gets 0, which
                ' BuildRecurring writes as BYMONTH=0.
                miYears = u.OverrideNull(mrowCalendar.Item("Interval"), 1)
                'Get month
                miMonthRange = u.OverrideNull(mrowCalendar.Item("ByMonth"), 0)

                If u.OverrideNull(mrowCalendar.Item("ByMonthDay"), 0) > 0 Then
                    mbYearDatePattern = True
                    msYearPattern = "Date"
                    miDay = u.OverrideNull(mrowCalendar.Item("ByMonthDay"), 0)
                Else
                    'Month and week number/week
                    mbYearWeekPattern = True
                    msYearPattern = "Week"

                    Dim WeekNumber As Integer = u.OverrideNull(mrowCalendar.Item("BySetPos"), 0)
                    If WeekNumber = -1 Then WeekNumber = 5
                    miWeekRange = WeekNumber

                    Dim bsunday As Short = u.OverrideNull(mrowCalendar.Item("Su"), 0)
                    Dim bmonday As Short = u.OverrideNull(mrowCalendar.Item("Mo"), 0)
                    Dim btuesday As Short = u.OverrideNull(mrowCalendar.Item("Tu"), 0)
                    Dim bwednesday As Short = u.OverrideNull(mrowCalendar.Item("We"), 0)
                    Dim bthursday As Short = u.OverrideNull(mrowCalendar.Item("Th"), 0)
                    Dim bfriday As Short = u.OverrideNull(mrowCalendar.Item("Fr"), 0)
                    Dim bsaturday As Short = u.OverrideNull(mrowCalendar.Item("Sa"), 0)

                    ' Same day-range decoding as the monthly branch, feeding the yearly
                    ' BYDAY/BYSETPOS choice and the BuildRecurringV10 day tokens.
                    If bmonday = 1 And btuesday = 1 And bwednesday = 1 And bthursday = 1 And bfriday = 1 Then
                        'Workday
                        miDayRange = 2
                    ElseIf bsunday = 1 And bsaturday = 1 Then
                        'Weekend
                        miDayRange = 3
                    Else
                        If bsunday = 1 Then miDayRange = 4
                        If bmonday = 1 Then miDayRange = 5
                        If btuesday = 1 Then miDayRange = 6
                        If bwednesday = 1 Then miDayRange = 7
                        If bthursday = 1 Then miDayRange = 8
                        If bfriday = 1 Then miDayRange = 9
                        If bsaturday = 1 Then miDayRange = 10
                    End If
                End If

        End Select

    End Sub

End Class
End Namespace
