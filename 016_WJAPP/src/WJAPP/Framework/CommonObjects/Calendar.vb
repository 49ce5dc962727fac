' Serves one user's calendar for one company: it reads and builds meeting records as ASObject
' property bags for the client, keeps the user's list of displayed calendars and their colours in
' the database, works out attendee free/busy timelines in 15-minute blocks, sends event
' notifications with ICS attachments, and turns tasks into calendar items. The constructor must
' run first, inside a web request, because it loads the user's rights and preferences and builds
' the calendar manager that almost every other method calls. getMeetings depends on
' getAppCalendarList, which can seed the list through defaultUserCalendarsFromSession before
' colouring it. Free/busy data flows getAttendeeCalendarList → getAttendeeCalendar →
' getAllUserMeetings → createTimelineObjects. deleteMeeting and sendNotifications both end in
' sendEmail.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Sync
Imports GALTEVIO.Framework.Sync.dataObjects
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.CommonObjects
''' <summary>
''' Each instance is bound to the user and company passed to the constructor, and every query and
''' update below runs for that pair unless a method takes its own user key.
''' </summary>
Public Class Calendar
    ''' <summary>
    ''' Set once in the constructor and never changed afterwards. Several methods accept a userKey
    ''' argument of -1 that falls back to this field.
    ''' </summary>
    Private userKey, companyKey As Long
    ''' <summary>
    ''' Built at the end of the constructor from the loaded rights, and used by nearly every public
    ''' method; nothing here replaces it later.
    ''' </summary>
    Private calMgr As GALTEVIO.Framework.MobileCalendarManager
    Private u As New GALTEVIO.Framework.Utilities
    Private d As New GALTEVIO.Framework.DAL
    ''' <summary>
    ''' Loaded with the company's preferences before the manager is created. Its time zone index,
    ''' culture and UseMilitaryTime preference configure the manager, and createTask reads its
    ''' customizations.
    ''' </summary>
    Private _rights As GALTEVIO.Framework.Rights
    Public ReadOnly Property rights() As GALTEVIO.Framework.Rights
        Get
            Return _rights
        End Get
    End Property
    ''' <summary>
    ''' defaultUserCalendarsFromSession treats this colour, compared in upper case, as having no
    ''' colour at all. getCalendarColor's fallback is the same value in lower case.
    ''' </summary>
    Public Const FLEX_DEFAULT_COLOR As String = "#DBEDF5"
    ''' <summary>
    ''' Also treated as having no colour when calendars are seeded from session settings, so a
    ''' seeded calendar never keeps it.
    ''' </summary>
    Public Const PLATINUM_TODAY_COLOR As String = "#DFF1FA"
    ''' <summary>
    ''' A new 24-entry array is built on every access. The order matters because getAppCalendarList
    ''' scans from the front and gives a colourless calendar the first colour not already in use.
    ''' </summary>
    Public ReadOnly Property defaultColorList() As String()
        Get
            Return New String() {"#AC725E", "#D06B64", "#F83A22", "#FA573C", "#FF7537", "#FFAD46",
                "#42D692", "#16A765", "#7BD148", "#B3DC6C", "#FBE983", "#FAD165", "#92E1C0", "#9FE1E7",
                "#9FC6E7", "#4986E7", "#9A9CFF", "#B99AFF", "#C2C2C2", "#CABDBF", "#CCA6AC", "#F691B2", "#CD74E6", "#A47AE2"}
        End Get
    End Property
    ''' <summary>
    ''' HttpContext.Current must be available here, because its Application state is passed to the
    ''' manager. A call from outside a web request therefore fails at the manager line.
    ''' </summary>
    Public Sub New(ByVal userKey As Long, ByVal companyKey As Long, ByVal application As String)
        Me.userKey = userKey
        Me.companyKey = companyKey
        _rights = New GALTEVIO.Framework.Rights(userKey, True)
        ' Preferences have to be loaded before the next line, since the manager takes its time
        ' zone, culture and 24-hour flag from them.
        _rights.loadPreferences(companyKey, "")
        calMgr = New GALTEVIO.Framework.MobileCalendarManager(companyKey, userKey, System.Web.HttpContext.Current.Application, application, _rights.TimeZoneIndex, _rights.Culture, u.DBBool(_rights.Pref("UseMilitaryTime")))
    End Sub
#Region "Update Meeting"
    ''' <summary>
    ''' organizerKey defaults to Nothing, which for a Long is 0. So both an omitted key and an
    ''' explicit 0 make the current user the organizer. newUserKey keeps its default of -1 unless
    ''' organizer calendars are also wanted.
    ''' </summary>
    Public Function newMeeting(Optional ByVal organizerKey As Long = Nothing, Optional ByVal reminderTime As Integer = 30, Optional ByVal newUserKey As Long = -1) As ASObject
        If organizerKey = Nothing Then organizerKey = userKey
        ' The manager creates the blank event. The reminder lead time is passed through in
        ' minutes, with 30 as the default.
        Dim newEvent As ASObject = calMgr.newEvent(organizerKey, True, 15, reminderTime)
        ' A blank ShowTimeAs falls back to 1, so a fresh event is labelled "Free" unless the
        ' manager set another value.
        newEvent("ShowTimeAsLabel") = showTimeAsLabel(u.OverrideBlank(newEvent("ShowTimeAs"), 1))
        Dim otherLists As ASObject = newEvent("otherLists")
        ' otherLists is created when the manager left it out, so the assignments below always have
        ' a target.
        If otherLists Is Nothing Then
            otherLists = New ASObject()
            newEvent("otherLists") = otherLists
        End If
        ' Runs only when a non-negative newUserKey is passed. Each manageList entry whose UserKey
        ' is the current user or newUserKey gets its organizer calendars, stored under that user
        ' key. A duplicate entry only overwrites the same slot.
        If newUserKey >= 0 Then
            Dim orgCalList As New ASObject()
            ' A missing manageList is replaced by an empty array, so the loop simply does nothing.
            For Each o As Object In If(otherLists("manageList"), New Object() {})
                Dim manageUserKey As Long = u.OverrideBlank(o("UserKey"), 0)
                If manageUserKey = userKey Or manageUserKey = newUserKey Then orgCalList(manageUserKey) = getOrganizerCalendars(manageUserKey, True, 0, False)
            Next
            otherLists("organizerCalendars") = orgCalList
        End If
        ' The current user's own calendars are attached on every call, whatever the branch above
        ' did.
        otherLists("userCalendars") = calMgr.getUserCalendars
        Return newEvent
    End Function
    ''' <summary>
    ''' dateRequested defaults to Nothing, which is DateTime.MinValue. That value is how the code
    ''' tells "no specific occurrence asked for" apart from a real date.
    ''' </summary>
    Public Function getMeeting(ByVal calendarKey As Long, Optional ByVal getParent As Boolean = False, Optional ByVal dateRequested As DateTime = Nothing, Optional ByVal calendarUpdateLogKey As Long = 0) As ASObject
        ' A Nothing result from the manager skips all decoration, and the method returns Nothing.
        Dim meetingData As ASObject = calMgr.getEvent(calendarKey, True, False, calendarUpdateLogKey)
        If Not meetingData Is Nothing Then
            ' Only the master record of a recurring series, with Recurring 1 and ParentKey 0, gets
            ' the Recurring* fields. Single events and exception occurrences keep their own times.
            If u.OverrideBlank(meetingData("Recurring"), 0) = 1 And u.OverrideBlank(meetingData("ParentKey"), 0) = 0 _
            Then
                ' With getParent the series times are copied into the Recurring* fields and the
                ' event times stay as stored.
                If getParent Then
                    meetingData("RecurringEventStart") = meetingData("EventStart")
                    meetingData("RecurringEventEnd") = meetingData("EventEnd")
                Else
                    ' Moves the series' time of day onto the requested date and keeps the
                    ' duration. Example: a series stored 09:30–10:45 is 75 minutes long, so a
                    ' request for day D yields D 09:30 to D 10:45, with the series times kept in
                    ' the Recurring* fields.
                    If dateRequested <> DateTime.MinValue Then
                        '   Display actual meeting date/time as well as recurring meeting date/time
                        Try
                            meetingData("RecurringEventStart") = meetingData("EventStart")
                            meetingData("RecurringEventEnd") = meetingData("EventEnd")
                            ' The length is taken in whole minutes before EventStart is
                            ' overwritten, because the new end is rebuilt from the new start.
                            Dim eventLength As Integer = DateDiff(DateInterval.Minute, CDate(meetingData("EventStart")), CDate(meetingData("EventEnd")))
                            meetingData("EventStart") = New DateTime(dateRequested.Year, dateRequested.Month, _
                                    dateRequested.Day, meetingData("EventStart").Hour, meetingData("EventStart").Minute, 0)
                            meetingData("EventEnd") = DateAdd(DateInterval.Minute, eventLength, CDate(meetingData("EventStart")))
                        Catch ex As Exception

                        End Try
                    End If
                End If
            End If
            ' The display fields below are derived from the times as they stand now, so they
            ' reflect the requested occurrence when one was chosen.
            meetingData("DisplayEventStartDate") = FormatDateTime(meetingData("EventStart"), DateFormat.LongDate)
            meetingData("DisplayEventEndDate") = FormatDateTime(meetingData("EventEnd"), DateFormat.LongDate)
            meetingData("ShowTimeAsLabel") = showTimeAsLabel(u.OverrideBlank(meetingData("ShowTimeAs"), 1))
            ' BySetPos, DaysOption and ByMonth get readable labels only when they are set. ByMonth
            ' uses MonthName, which expects 1–12.
            If u.OverrideBlank(meetingData("BySetPos"), 0) <> 0 Then meetingData("BySetPosLabel") = weekLabel(meetingData("BySetPos"))
            If u.OverrideBlank(meetingData("DaysOption"), 0) > 0 Then meetingData("DaysOptionLabel") = daysOptionLabel(meetingData("DaysOption"))
            If u.OverrideBlank(meetingData("ByMonth"), 0) > 0 Then meetingData("ByMonthLabel") = MonthName(meetingData("ByMonth"))
            ' MultiDayEvent starts at 0. Only all-day events can become 1. Timed events get
            ' formatted start and end times and AM/PM parts instead.
            meetingData("MultiDayEvent") = 0
            If u.OverrideBlank(meetingData("AllDayEvent"), 0) = 0 Then
                meetingData("DisplayEventStartTime") = calMgr.formatTimeDisplay(meetingData("EventStart"))
                meetingData("DisplayEventStartAMPM") = calMgr.formatTimeDisplay(meetingData("EventStart"), MobileCalendarManager.timeParts.AMPM)
                meetingData("DisplayEventEndTime") = calMgr.formatTimeDisplay(meetingData("EventEnd"))
                meetingData("DisplayEventEndAMPM") = calMgr.formatTimeDisplay(meetingData("EventEnd"), MobileCalendarManager.timeParts.AMPM)
            Else
                ' DateDiff counts hour boundaries between the two times. An all-day event from
                ' midnight to the next midnight gives 24 and is flagged multi-day.
                Dim hours As Long = DateDiff(DateInterval.Hour, CDate(meetingData("EventStart")), CDate(meetingData("EventEnd")))
                If hours >= 24 Then meetingData("MultiDayEvent") = 1
            End If
            Dim cfMgr As New GALTEVIO.Framework.CFManager
            ' A specific CustomFieldKey takes priority. Otherwise, when the event has a calendar
            ' type, the field set named by FieldSetKey is loaded and attached only if it has at
            ' least one field.
            If u.OverrideBlank(meetingData("CustomFieldKey"), 0) > 0 Then
                meetingData("CF") = cfMgr.loadCF(0, meetingData("CustomFieldKey"), , userKey)
            ElseIf u.OverrideBlank(meetingData("CalendarTypeKey"), 0) > 0 Then
                Dim cf As ASObject = cfMgr.loadCF(meetingData("FieldSetKey"), , , userKey)
                If Not cf Is Nothing Then
                    If Not cf("fields") Is Nothing Then
                        If cf("fields").length > 0 Then meetingData("CF") = cf
                    End If
                End If
            End If
            Return meetingData
        Else
            Return Nothing
        End If
    End Function
    ''' <summary>
    ''' Delegates to the manager. folderKey 0 is the default when the caller has no folder context.
    ''' </summary>
    Public Function getMeetingRights(ByVal calendarKey As Long, Optional ByVal folderKey As Long = 0) As GALTEVIO.Framework.EventRights
        Return calMgr.getEventRights(calendarKey, folderKey)
    End Function
    Public Function getAttendeeList(ByVal attendees As Array) As AttendeeList
        Return New AttendeeList(attendees)
    End Function
    ''' <summary>
    ''' calendarKey Nothing, which is 0, means the meeting is not saved yet. The list is then just
    ''' the current user as organizer, with placeholder key -1, sort order 0 and Status 2.
    ''' </summary>
    Public Function getAttendees(ByVal calendarKey As Long) As AttendeeList
        Dim qAttendees As Array
        If calendarKey = Nothing Then
            Dim l As New ArrayList
            Dim f As New GALTEVIO.Framework.Functions
            Dim attendee As New ASObject
            attendee("CalendarAttendeeKey") = -1
            attendee("Entity") = "Organizer"
            attendee("EntityKey") = userKey
            attendee("SortOrder") = 0
            ' Status 2 is the value getAttendeeCalendarList shows without a "Tentative" or "Cannot
            ' attend" note.
            attendee("Status") = 2
            attendee("UserName") = f.GetUserName(userKey)
            l.Add(attendee)
            qAttendees = l.ToArray()
        Else
            qAttendees = calMgr.getAttendees(calendarKey)
        End If
        Return getAttendeeList(qAttendees)
    End Function
    ''' <summary>
    ''' Reads the user's display list, seeding it first when the procedure's return value is -1.
    ''' Every calendar without a colour then gets a default colour that no other calendar in the
    ''' list uses, and that colour is saved.
    ''' </summary>
    Public Function getAppCalendarList(Optional ByVal phone As Boolean = False) As Array
        d.RemoveParameters()
        d.AddParameter("@UserKey", Me.userKey)
        d.AddParameter("@Phone", u.DBBoolValue(phone))
        Dim qList As Array = u.getArrayFromDataTable(d.ExecuteDataTable("sptAppCalendarGetUser"))
        ' A return value of -1 triggers seeding from session settings, then the same procedure
        ' runs again with the same parameters so the seeded rows are returned.
        If d.ReturnValue = -1 Then
            defaultUserCalendarsFromSession()
            d.RemoveParameters()
            d.AddParameter("@UserKey", Me.userKey)
            d.AddParameter("@Phone", u.DBBoolValue(phone))
            qList = u.getArrayFromDataTable(d.ExecuteDataTable("sptAppCalendarGetUser"))
        End If
        ' Holds every colour already in use. Keys are compared as exact strings, so two spellings
        ' of one colour in different case count as different colours.
        Dim htCalendars As New HashTable()
        Dim noColorCalendars As New ArrayList()
        Dim entityKey As String = ""
        For Each appCalendar As ASObject In qList
            ' Despite its name, entityKey holds a colour string throughout this method.
            entityKey = u.OverrideBlank(appCalendar("CalendarColor"))
            If entityKey = "" Then
                'Assign default color
                noColorCalendars.Add(appCalendar)
            Else
                If Not htCalendars.Contains(entityKey) Then htCalendars.Add(entityKey, True)
            End If
        Next
        ' Each chosen colour is added to the used set straight away, so two colourless calendars
        ' never get the same colour while a free one remains. Example: with #AC725E and #F83A22 in
        ' use, the first gets #D06B64 and the second #FA573C.
        If noColorCalendars.Count > 0 Then
            Dim i As Integer = 0
            For Each appCalendar As ASObject In noColorCalendars
                i = 0
                While i < defaultColorList.Length - 1 And htCalendars.Contains(defaultColorList(i))
                    i += 1
                End While
                ' Once the scan finds no free entry, the first list colour is reused and is not
                ' added to the used set.
                If i < defaultColorList.Length - 1 Then
                    entityKey = defaultColorList(i)
                    If Not htCalendars.Contains(entityKey) Then htCalendars.Add(entityKey, True)
                Else
                    entityKey = defaultColorList(0)
                End If
                ' The colour is set on the returned row as well as saved, so callers see it
                ' without reloading. These saves always store WhiteText as 1.
                appCalendar("CalendarColor") = entityKey
                d.RemoveParameters()
                d.AddParameter("@UserKey", Me.userKey)
                d.AddParameter("@Entity", u.OverrideBlank(appCalendar("Entity")))
                d.AddParameter("@EntityKey", u.OverrideBlank(appCalendar("EntityKey"), 0))
                d.AddParameter("@CalendarColor", entityKey)
                d.AddParameter("@WhiteText", 1)
                d.ExecNonQuery("sptAppCalendarUpdateColor")
            Next
        End If
        Return qList
    End Function
    ''' <summary>
    ''' For every available folder whose session flag CalendarView_&lt;folder key&gt; is true,
    ''' writes a displayed entry to the user's calendar list. Folders without that flag are not
    ''' written.
    ''' </summary>
    Public Sub defaultUserCalendarsFromSession()
        Dim folders As Array = calMgr.getAvailableCalendarList(
            blockoutAttendees:=True
        )
        Dim session As New GALTEVIO.Framework.DBSession()
        session.Load("user", userKey)
        Dim f As New GALTEVIO.Framework.Functions
        Dim defaultNewCalendarColor As String = ""
        Dim rUser As DataRow = f.GetUserRow(userKey)
        ' The user's DefaultCalendarColor is the fallback for a folder that has no Color of its
        ' own. It stays empty when the user row is missing.
        If Not rUser Is Nothing Then defaultNewCalendarColor = Me.u.OverrideNull(rUser("DefaultCalendarColor"))
        Dim calendarColors As String = session.Session("CalendarColors")

        Dim DefaultCMFolderKey As Long
        Dim DefaultView As Boolean
        For Each calendarFolder As ASObject In folders
            DefaultCMFolderKey = u.OverrideBlank(calendarFolder("CMFolderKey"), 0)
            DefaultView = u.OverrideBlank(session.Session("CalendarView_" & DefaultCMFolderKey.ToString), False)
            If DefaultView Then
                Dim user_defaultCalendarColor As String = u.OverrideBlank(calendarFolder("Color"), defaultNewCalendarColor)
                ' getFolderColor receives the folder key, the fallback colour and the session's
                ' CalendarColors string, and returns the colour to store.
                Dim defaultCalendarColor As String = calMgr.getFolderColor(DefaultCMFolderKey, user_defaultCalendarColor, calendarColors)
                ' Upper-casing makes the check case-insensitive against the two constants, black
                ' and white. Any of them is stored as an empty colour, so getAppCalendarList will
                ' later assign a default.
                If defaultCalendarColor.ToUpper = FLEX_DEFAULT_COLOR Or defaultCalendarColor.ToUpper = PLATINUM_TODAY_COLOR _
                    Or defaultCalendarColor.ToUpper = "#000000" Or defaultCalendarColor.ToUpper = "#FFFFFF" Then
                    defaultCalendarColor = ""
                End If
                d.RemoveParameters()
                d.AddParameter("@UserKey", userKey)
                ' A negative folder key stands for a resource: it is stored as entity
                ' tCalendarResource with the key made positive, so -7 becomes resource 7.
                ' Non-negative keys are stored as tCMFolder.
                d.AddParameter("@Entity", IIf(DefaultCMFolderKey < 0, "tCalendarResource", "tCMFolder"))
                d.AddParameter("@EntityKey", IIf(DefaultCMFolderKey < 0, DefaultCMFolderKey * -1, DefaultCMFolderKey))
                d.AddParameter("@Display", 1)
                d.AddParameter("@CalendarColor", u.DBValue(defaultCalendarColor))
                d.AddParameter("@OwnerUserKey", u.OverrideBlank(calendarFolder("UserKey"), 0))
                d.AddParameter("@WhiteText", 0)
                d.ExecNonQuery("sptAppCalendarUpdate")
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same list the seeding step uses, with blockout-attendee calendars included.
    ''' </summary>
    Public Function getAvailableCalendars() As Array
        Return calMgr.getAvailableCalendarList(blockoutAttendees:=True)
    End Function
    ''' <summary>
    ''' Turns the user's display list into one flat, coloured list of events between startDate and
    ''' endDate. Each event gets the owner of its shared folder. Optional other data can be merged
    ''' in, followed by a date sort.
    ''' </summary>
    Public Function getMeetings(ByVal startDate As DateTime, ByVal endDate As DateTime, _
                                Optional ByVal minDataFields As String = "", _
                                Optional ByVal sortByDate As Boolean = False, _
                                Optional ByVal calendarList As Array = Nothing, _
                                Optional ByVal otherCalendarData As Array = Nothing, _
                                Optional ByVal calendarKey As Long = 0, _
                                Optional ByVal includeWillNotAttend As Boolean = False) As Array
        Dim htFolderOptions As New HashTable()
        ' When the caller has no list, the stored one is loaded, with seeding and default colours
        ' applied.
        If calendarList Is Nothing Then calendarList = getAppCalendarList()
        Dim alDisplayCals As New ArrayList()
        Dim documentType = "", FordeEntityKey As Long
        For Each app As asobject In calendarList
            documentType = u.OverrideBlank(app("Entity"))
            FordeEntityKey = u.OverrideBlank(app("EntityKey"), 0)
            ' Published calendars are skipped here, so they add neither colour options nor display
            ' entries.
            If documentType <> "tPublishCalendar" Then
                ' Resources are negated to match the manager's folder-key convention. Resource 12
                ' becomes folder key -12, the same form defaultUserCalendarsFromSession decodes.
                If documentType = "tCalendarResource" Then FordeEntityKey = 0 - FordeEntityKey
                ' On a duplicate key the first entry's colour and WhiteText win.
                If Not htFolderOptions.Contains(FordeEntityKey.ToString) Then
                    Dim options As New asobject()
                    options("color") = u.OverrideBlank(app("CalendarColor"))
                    options("whiteText") = u.DBBool(app("WhiteText"))
                    htFolderOptions.Add(FordeEntityKey.ToString, options)
                End If
                ' Registers the key with its Display flag in alDisplayCals, which is the only list
                ' handed to getEvents below.
                GALTEVIO.Framework.MobileCalendarManager.updateDisplayCalendar(alDisplayCals, FordeEntityKey, u.DBBool(app("Display")))
            End If
        Next
        Dim qList As Array = calMgr.getEvents(alDisplayCals.ToArray, startDate, endDate, True, , includeWillNotAttend, , , , , , , calendarKey)
        'get list of unique calendarFolderKeys in session
        Dim htFolders As New HashTable()
        Dim calendarFolderKey As Long
        For Each dataObj As asobject In qList
            calendarFolderKey = dataObj("folderKey")
            ' Only positive folder keys are looked up for owners below. Resource and other
            ' non-positive keys are handled separately further down.
            If calendarFolderKey > 0 Then '-1 = ppt notifications
                If Not htFolders.Contains(calendarFolderKey.ToString) Then htFolders.Add(calendarFolderKey.ToString, True)
            End If
        Next
        ' The list starts with "0" so the IN clause is valid even when no folder was found.
        ' Folders 5 and 9 give "0,5,9", though the order after 0 follows hashtable order.
        Dim cmFolderKeyList As String = "0"
        For Each de As DictionaryEntry In htFolders
            cmFolderKeyList &= "," & de.Key
        Next
        Dim htFolderUserKeys As New HashTable()
        Dim folderList As New asobject()
        Dim sql As String = "SELECT CMFolderKey, UserKey FROM tCMFolder (nolock) "
        sql &= "WHERE CMFolderKey IN (" & cmFolderKeyList & ")"
        For Each row As DataRowView In d.ExecuteDataView(CommandType.Text, sql)
            ' Maps each folder key to the user that owns that folder.
            folderList(u.OverrideNull(row("CMFolderKey"), 0)) = u.OverrideNull(row("UserKey"), 0)
        Next
        'For each meeting, add host usekey from folders list (set folderUserKey to 0 if meeting not a public shared folder)
        qList = flattenCalendarData(qList, minDataFields, htFolderOptions)
        For Each meeting As asobject In qList
            calendarFolderKey = u.OverrideBlank(meeting("folderKey"))
            ' A positive folder key gets its owner's user key when the lookup found one, and is
            ' otherwise left unset. A zero or negative key is copied as is, so a resource event
            ' carries -12 and not 0.
            If calendarFolderKey > 0 Then
                If Not folderList(calendarFolderKey) Is Nothing Then meeting("folderUserKey") = folderList(calendarFolderKey)
            Else
                meeting("folderUserKey") = calendarFolderKey
            End If
        Next
        ' otherCalendarData is merged only in the sorted branch. Without sortByDate it is ignored
        ' and the flat list keeps the manager's order.
        If sortByDate Then
            Dim al As New ArrayList(qList)
            If Not otherCalendarData Is Nothing Then al.AddRange(otherCalendarData)
            sortEventsByDate(al)
            Return al.ToArray
        Else
            Return qList
        End If
    End Function
    ''' <summary>
    ''' Every entry whose CalendarKey matches is overwritten in place with the same fields. The
    ''' result is a newly sorted array, while the input array keeps its original order.
    ''' </summary>
    Public Function softUpdateMeeting(ByVal list As Array, ByVal meeting As asobject) As Array
        Dim updatedKey As Long = u.OverrideBlank(meeting("CalendarKey"), 0)
        For Each evt As asobject In list
            If u.OverrideBlank(evt("CalendarKey"), 0) = updatedKey Then
                evt("Subject") = u.OverrideBlank(meeting("Subject"))
                evt("EventStart") = meeting("EventStart")
                evt("EventEnd") = meeting("EventEnd")
                evt("AllDayEvent") = u.OverrideBlank(meeting("AllDayEvent"), 0)
                evt("CalendarTypeKey") = u.OverrideBlank(meeting("CalendarTypeKey"), 0)
                evt("ShowTimeAs") = u.OverrideBlank(meeting("ShowTimeAs"), 0)
            End If
        Next
        Dim al As New ArrayList(list)
        sortEventsByDate(al)
        Return al.ToArray
    End Function
    Public Sub setLocalMeetingTime(ByVal eventData As ASObject)
        calMgr.setLocalMeetingTime(eventData)
    End Sub
#Region "App Calendar Display List"
    ''' <summary>
    ''' The userKey parameter shadows the field, and -1 means the current user. The row is written
    ''' through the same procedure that seeding uses.
    ''' </summary>
    Public Sub addAppCalendar(ByVal entity As String, ByVal entityKey As Long, ByVal ownerUserKey As Long, _
                              Optional ByVal userKey As Long = -1, Optional ByVal display As Boolean = True, _
                              Optional ByVal calendarColor As String = "", Optional ByVal whiteText As Boolean = False, _
                              Optional ByVal calendarList As Array = Nothing)
        If userKey = -1 Then userKey = Me.userKey
        ' A colour is chosen only for resources or calendars with an owner, only when none was
        ' given, and only when the caller passed no calendarList. In every other case the colour
        ' given, or an empty one, is stored.
        If entity = "tCalendarResource" Or ownerUserKey > 0 Then
            'only need calendar color for resource, task, or activities calendar
            If calendarColor.Length = 0 Then
                'get a default color
                If calendarList Is Nothing Then
                    calendarList = getAppCalendarList()
                    Dim usc As New UserSelectedCalendars(calendarList)
                    calendarColor = usc.nextDefaultColor(defaultColorList, True)
                End If
            End If
        End If
        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        d.AddParameter("@Display", u.DBBoolValue(display))
        d.AddParameter("@CalendarColor", calendarColor)
        d.AddParameter("@OwnerUserKey", ownerUserKey)
        d.AddParameter("@WhiteText", u.DBBoolValue(whiteText))
        d.ExecNonQuery("sptAppCalendarUpdate")
    End Sub
    ''' <summary>
    ''' Removes one entity from the user's display list. userKey -1 again means the current user.
    ''' </summary>
    Public Sub removeAppCalendar(ByVal entity As String, ByVal entityKey As Long, Optional ByVal userKey As Long = -1)
        If userKey = -1 Then userKey = Me.userKey
        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        d.ExecNonQuery("sptAppCalendarDelete")
    End Sub
#End Region
    ''' <summary>
    ''' Holds the display list that getAllUserMeetings last passed to getEvents. It is Nothing until
    ''' that method gets past its events call at least once.
    ''' </summary>
    Public ReadOnly Property lastCalendarList() As Array
        Get
            Return _lastCalendarList
        End Get
    End Property
    Private _lastCalendarList As Array

    ''' <summary>
    ''' Collects every event the given user can see between the two dates, across all available
    ''' calendars or only those in folderKeyList. It returns compact, date-sorted meeting objects
    ''' with folder colours. On any exception the result is an empty array, which looks the same as
    ''' having no meetings.
    ''' </summary>
    Public Function getAllUserMeetings(ByVal startDate As DateTime, ByVal endDate As DateTime, _
                                Optional ByVal getUserKey As Long = -1, _
                                Optional ByVal includeAllItemData As Boolean = False, _
                                Optional ByVal includePublicMeetings As TriState = TriState.UseDefault, _
                                Optional ByVal entity As String = "user", _
                                Optional ByVal includePublicBlockoutAttendeeCalendars As TriState = TriState.UseDefault, _
                                Optional ByVal onlyVacationAttendees As Boolean = False, _
                                Optional ByVal includeActivities As Boolean = False, _
                                Optional ByVal noDuplicates As Boolean = False, _
                                Optional ByVal includeNoUserAccess As Boolean = False, _
                                Optional ByVal excludeCalendarKeys As Array = Nothing, _
                                Optional ByVal todayScreen As Boolean = False, _
                                Optional ByVal folderKeyList As Array = Nothing) As Array
        Try
            If getUserKey = -1 Then getUserKey = userKey
            Dim meetingList As New ArrayList
            Dim htFolderColors As New Hashtable()
            Dim htVacationFolders As New Hashtable()
            Dim folderKey As Long
            Dim folderKeys As asobject = Nothing
            ' With a folder filter, only the listed folder keys are sent to getEvents, and the
            ' activities and exclusion steps below are skipped.
            If Not folderKeyList Is Nothing Then
                folderKeys = New asobject()
                For Each id As Long In folderKeyList
                    folderKeys(id) = True
                Next
            End If
            Dim htMeetings As Hashtable = Nothing
            If noDuplicates Then htMeetings = New Hashtable
            ' When no blockout setting is passed, it follows includePublicMeetings.
            If includePublicBlockoutAttendeeCalendars = TriState.UseDefault Then includePublicBlockoutAttendeeCalendars = includePublicMeetings
            ' The manager flag has to be set before the calendar list is fetched, and is then set
            ' to True again whatever it was before this call.
            calMgr.includePublicBlockoutAttendeeCalendars = includePublicBlockoutAttendeeCalendars
            Dim calendarList As Array = calMgr.getAvailableCalendarList(entity:=entity, userKey:=getUserKey, includePublicMeetings:=includePublicMeetings)
            calMgr.includePublicBlockoutAttendeeCalendars = True
            Dim addCalendar As Boolean = False
            For Each availableCalendar As ASObject In calendarList
                folderKey = u.OverrideBlank(availableCalendar("CMFolderKey"), 0)
                ' The first colour seen for a folder is kept, and each folder marked
                ' BlockoutAttendees is remembered for the vacation filter.
                If Not htFolderColors.Contains(folderKey.ToString) Then htFolderColors.Add(folderKey.ToString, availableCalendar("color"))
                If u.OverrideBlank(availableCalendar("BlockoutAttendees"), 0) = 1 Then
                    If Not htVacationFolders.Contains(folderKey.ToString) Then htVacationFolders.Add(folderKey.ToString, True)
                End If
                addCalendar = False
                If folderKeys Is Nothing Then
                    addCalendar = True
                Else
                    If Not folderKeys(folderKey) Is Nothing Then addCalendar = True
                End If
                If addCalendar Then GALTEVIO.Framework.MobileCalendarManager.updateDisplayCalendar(meetingList, folderKey, True)
            Next
            ' Activities are added only when there is no folder filter. The extra key is built
            ' from this instance's userKey field, not from getUserKey.
            If includeActivities And folderKeys Is Nothing Then GALTEVIO.Framework.MobileCalendarManager.updateDisplayCalendar(meetingList, userKey + 1000000000, True)
            ' Excluded calendar keys are registered as not displayed, and only when there is no
            ' folder filter.
            If folderKeys Is Nothing And Not excludeCalendarKeys Is Nothing Then
                For Each calendarKey As Long In excludeCalendarKeys
                    GALTEVIO.Framework.MobileCalendarManager.updateDisplayCalendar(meetingList, calendarKey, False)
                Next
            End If
            ' The events call passes True for the tenth argument and passes includeNoUserAccess
            ' and todayScreen through. The display list it used is then kept in lastCalendarList.
            Dim qList As Array = calMgr.getEvents(meetingList.ToArray, startDate, endDate, True, , , , , , True, includeNoUserAccess, , , todayScreen)
            _lastCalendarList = meetingList.ToArray
            Dim list As New ArrayList
            Dim vacationAttendee As Boolean
            Dim eventData As asobject
            Dim includeEvent As Boolean
            Dim mKey As String = Nothing
            For Each meeting As asobject In qList
                folderKey = u.OverrideBlank(meeting("folderKey"), 0)
                vacationAttendee = False
                ' With onlyVacationAttendees, events in blockout folders are kept only when the
                ' user is an attendee or the organizer. Events in other folders are unaffected.
                If onlyVacationAttendees Then
                    If htVacationFolders.Contains(folderKey.ToString) Then vacationAttendee = True
                End If
                Dim events As Array = meeting("events")
                If Not events Is Nothing Then
                    For Each e As asobject In events
                        eventData = e("data")
                        If Not eventData Is Nothing Then
                            includeEvent = True
                            If onlyVacationAttendees And vacationAttendee Then
                                includeEvent = False
                                If u.OverrideBlank(eventData("IsAttendee"), 0) = 1 Or u.OverrideBlank(eventData("OrganizerKey"), 0) = getUserKey Then includeEvent = True
                            End If
                            ' With noDuplicates the first occurrence of a CalendarKey wins and
                            ' later copies from other folders are dropped. Which folder's copy
                            ' survives depends on the order getEvents returns.
                            If noDuplicates Then
                                mKey = u.OverrideBlank(eventData("CalendarKey"), 0).ToString
                                If htMeetings.Contains(mKey) Then includeEvent = False
                            End If
                            If includeEvent Then
                                Dim mtg As New asobject()
                                mtg("CalendarKey") = u.OverrideBlank(eventData("CalendarKey"), 0)
                                mtg("CMFolderKey") = folderKey
                                mtg("Subject") = u.OverrideBlank(eventData("Subject"))
                                mtg("Location") = u.OverrideBlank(eventData("Location"))
                                mtg("EventStart") = eventData("EventStart")
                                mtg("EventEnd") = eventData("EventEnd")
                                mtg("FolderColor") = getCalendarColor(htFolderColors, folderKey)
                                mtg("AllDayEvent") = u.OverrideBlank(eventData("AllDayEvent"), 0)
                                mtg("CompanyName") = u.OverrideBlank(eventData("CompanyName"))
                                mtg("ContactName") = u.OverrideBlank(eventData("ContactName"))
                                mtg("ReminderTime") = u.OverrideBlank(eventData("ReminderTime"), 0)
                                mtg("type") = e("type")
                                ' The colour without its leading "#" for use in URLs: "#4986E7"
                                ' becomes "4986E7". Values of two characters or fewer get no URL
                                ' colour.
                                If u.OverrideBlank(mtg("FolderColor")).Length > 2 Then mtg("URLFolderColor") = mtg("FolderColor").ToString.Substring(1)
                                If includeAllItemData Then mtg("data") = eventData
                                If noDuplicates Then
                                    If Not htMeetings.Contains(mKey) Then htMeetings.Add(mKey, True)
                                End If
                                list.Add(mtg)
                            End If
                        End If
                    Next
                End If
            Next
            sortEventsByDate(list)
            Return list.ToArray
        Catch ex As Exception
            Return New ArrayList().ToArray
        End Try
    End Function
    ''' <summary>
    ''' Turns the manager's "organizerCalendars" table into an array. When the manager returns
    ''' nothing the result is an empty array, never Nothing.
    ''' </summary>
    Public Function getOrganizerCalendars(ByVal organizerKey As Long, Optional ByVal includeUserCalendar As Boolean = True, Optional ByVal calendarKey As Long = 0, Optional ByVal allowPullCalendars As Boolean = True) As Array
        Dim ds As ASObject = calMgr.getOrganizerCalendars(organizerKey, includeUserCalendar, calendarKey, allowPullCalendars)
        If Not ds Is Nothing Then
            Return u.getArrayFromDataTable(ds, "organizerCalendars")
        Else
            Return New ArrayList().ToArray
        End If
    End Function
    ''' <summary>
    ''' Saves an event with its attendees and links. Before saving, an edit of the master of a
    ''' recurring series is rewritten as either a new series or a single-occurrence exception,
    ''' depending on RecurringOption.
    ''' </summary>
    Public Function updateMeeting(ByVal eventData As ASObject, ByVal attendees As AttendeeList, ByVal links As DataManager) As ASObject
        eventData("CompanyKey") = companyKey
        If u.OverrideBlank(eventData("CalendarKey"), 0) > 0 Then
            ' Only an existing master of a series is rewritten. New events, single events and
            ' existing exceptions go to the manager unchanged.
            If u.OverrideBlank(eventData("Recurring"), 0) = 1 And u.OverrideBlank(eventData("ParentKey"), 0) = 0 Then
                ' When RecurringOption is blank, 2 is passed as the fallback, so "this occurrence
                ' only" is assumed. Values other than 1 and 2 leave the event unchanged.
                Select Case u.OverrideBlank(eventData("RecurringOption"), 2)
                    Case 1  'Change all
                        ' Change all: the old key moves to OldCalendarKey, Following is set, and
                        ' CalendarKey -1 makes the manager save a new record.
                        eventData("OldCalendarKey") = u.OverrideBlank(eventData("CalendarKey"), 0)
                        eventData("Following") = 1
                        eventData("CalendarKey") = -1
                    Case 2  'Change only this one
                        ' This occurrence only: for series 500 the result is ParentKey 500,
                        ' CalendarKey -1 and Recurring 0. That is a new non-recurring exception
                        ' linked to the series.
                        eventData("ParentKey") = u.OverrideBlank(eventData("CalendarKey"), 0)
                        eventData("CalendarKey") = -1
                        eventData("Recurring") = 0
                End Select
            End If
        End If
        ' attendees and links are both used directly, so callers have to pass objects for both.
        Return calMgr.updateEvent(eventData, attendees.getFullArray, links.toASObject)
    End Function
    ''' <summary>
    ''' attendeeUserKey defaults to Nothing, which for a Long is 0, and is passed through to the
    ''' manager unchanged.
    ''' </summary>
    Public Function updateAttendance(ByVal calendarKey As Long, ByVal status As Short, ByVal comments As String, Optional ByVal attendeeUserKey As Long = Nothing) As asobject
        Return calMgr.updateAttendance(calendarKey, status, comments, attendeeUserKey)
    End Function
    ''' <summary>
    ''' Runs the sync manager's processing once for this company and user, on the calling thread.
    ''' </summary>
    Public Sub processGoogleSync()
        Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim SyncManager As New GALTEVIO.Framework.Sync.SyncManager()
        SyncManager.processSync(req)
    End Sub
    ''' <summary>
    ''' Notifies attendees of the cancellation, then deletes the event. For the master of a
    ''' recurring series, the delete is first rewritten into the same all-or-one form that
    ''' updateMeeting uses.
    ''' </summary>
    Public Function deleteMeeting(ByVal meeting As asobject, ByVal attendees As AttendeeList) As Boolean
        ' sendEmail reads DBEventStart and DBEventEnd from the meeting, so these values are set
        ' before the notification goes out.
        calMgr.setDBStartEnd(meeting, u.OverrideBlank(meeting("TimeZoneIndex"), -1))
        ' Notices go out before the key rewrite below. Otherwise sendEmail would read CalendarKey
        ' -1 and find no attendees.
        sendEmail(meeting, True)
        '   Cancel recurring event
        If u.OverrideBlank(meeting("Recurring"), 0) = 1 And u.OverrideBlank(meeting("ParentKey"), 0) = 0 Then
            Select Case u.OverrideBlank(meeting("RecurringOption"), 2)
                Case 1  'Change all
                    meeting("OldCalendarKey") = u.OverrideBlank(meeting("CalendarKey"), 0)
                    meeting("Following") = 1
                    meeting("CalendarKey") = -1
                Case 2  'Change only this one
                    meeting("ParentKey") = u.OverrideBlank(meeting("CalendarKey"), 0)
                    meeting("CalendarKey") = -1
                    meeting("Recurring") = 0
                    ' Deleting a single occurrence saves a deleted exception (ParentKey set,
                    ' Recurring 0, Deleted 1) instead of removing the series.
                    meeting("Deleted") = 1
            End Select
        End If
        ' Cancellation notices have already been sent above, and noEmail is set on the meeting
        ' before it is handed to the manager's delete.
        meeting("noEmail") = True
        Return calMgr.delete(meeting, attendees.getFullArray)
    End Function
    Public Function getDistributionGroupUsers(ByVal currentList As Array, ByVal selectedGroups As Array) As Array
        Return calMgr.getDistributionGroupUsers(currentList, selectedGroups)
    End Function
    ''' <summary>
    ''' Returns "" for Nothing. Otherwise it reads RecurrenceDescription from the same object after
    ''' setupRecurrence has run on it, so the input is left with whatever the setup wrote.
    ''' </summary>
    Public Function getRecurrenceDscription(ByVal eventData As ASObject) As String
        If eventData Is Nothing Then
            Return ""
        Else
            calMgr.setupRecurrence(eventData)
            Return u.OverrideBlank(eventData("RecurrenceDescription"))
        End If
    End Function
    Public Sub updateUserCalendar(ByVal calendarKey As Long, ByVal userFolderKey As Long)
        calMgr.updateUserCalendar(calendarKey, userFolderKey)
    End Sub
    ''' <summary>
    ''' Unlike addAppCalendar, a userKey of -1 is passed straight to the manager and not replaced
    ''' here.
    ''' </summary>
    Public Sub updateDefaultCalendar(ByVal folderKey As Long, Optional ByVal userKey As Long = -1)
        calMgr.updateDefaultCalendar(folderKey, userKey)
    End Sub
    Public Function deleteCalendar(ByVal folderKey As Long, ByVal isPublic As Boolean, ByVal isUserDefaultFolder As Boolean, ByVal sendNotifications As Boolean, ByVal deleteAction As Short, ByVal moveToFolderKey As Long) As Boolean
        Return calMgr.deleteCalendar(folderKey, isPublic, isUserDefaultFolder, sendNotifications, deleteAction, moveToFolderKey)
    End Function
    ''' <summary>
    ''' Sets the DB start and end that sendEmail reads, then turns the optional recipient rows into
    ''' their UserKey values. dvAttendees is never passed, so sendEmail loads attendees itself when
    ''' there is no list.
    ''' </summary>
    Public Sub sendNotifications(ByVal meeting As asobject, ByVal attendees As Array, Optional ByVal sendToAll As Boolean = False, Optional ByVal sendToList As Array = Nothing, Optional ByVal reloadAttendees As Boolean = False, Optional ByVal newCalendarEvent As Boolean = False, Optional ByVal growlOnly As Boolean = False)
        calMgr.setDBStartEnd(meeting, u.OverrideBlank(meeting("TimeZoneIndex"), -1))
        If Not sendToList Is Nothing Then
            ' An empty sendToList still yields a zero-length array and takes the explicit-list
            ' path in sendEmail, where it becomes the single key 0.
            Dim aUsers(sendToList.Length - 1) As String
            For i As Integer = 0 To sendToList.Length - 1
                aUsers(i) = sendToList(i)("UserKey")
            Next
            sendEmail(meeting, False, sendToAll, aUsers, newCalendarEvent, , growlOnly)
        Else
            sendEmail(meeting, False, sendToAll, , newCalendarEvent, , growlOnly)
        End If
    End Sub
    ''' <summary>
    ''' Chooses recipients, updates notification counts and publishes a notification event for each
    ''' one. Unless growlOnly applies, it then emails each recipient with a valid address, with the
    ''' event times in their zone and an ICS attachment, and marks the notice as sent.
    ''' </summary>
    Public Sub sendEmail(ByVal eventDetail As asobject, Optional ByVal meetingCancelled As Boolean = False, Optional ByVal sendToAll As Boolean = False, Optional ByVal sendToList As String() = Nothing, Optional ByVal newCalendarEvent As Boolean = False, Optional ByVal dvAttendees As DataView = Nothing, Optional ByVal growlOnly As Boolean = False)
        ' This template data object is shared by all recipients. toUserKey and the two time
        ' strings are overwritten on each pass.
        Dim oDataObj As New ASObject()
        oDataObj("meetingCancelled") = meetingCancelled
        oDataObj("newCalendarEvent") = newCalendarEvent
        oDataObj("sendToAll") = sendToAll
        oDataObj("sendToList") = sendToList
        Dim CalendarKey As Long = u.OverrideBlank(eventDetail("CalendarKey"), 0)
        Dim AllDay As Boolean = u.OverrideBlank(eventDetail("AllDayEvent"), 0) = 1
        Dim Functions As New GALTEVIO.Framework.Functions
        Dim userRights As New Rights(userKey, True)
        Dim ci As Globalization.CultureInfo = u.ci(userRights.Culture)
        Dim prefRow As DataRow = Functions.GetPreferenceRow(companyKey)
        ' Without a company preference row nothing happens: no counts, no published events and no
        ' email.
        If prefRow Is Nothing Then Exit Sub
        Dim CalendarNotificationsToOrganizer As Boolean = u.DBBool(prefRow("CalendarNotificationsToOrganizer"))
        Dim CalendarNotificationsToStaffOnly As Boolean = u.DBBool(prefRow("CalendarNotificationsToStaffOnly"))
        Dim SystemEmail As String = u.OverrideNull(prefRow("SystemEmail"))
        Dim Email As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
        Dim uRow As DataRow = Functions.GetUserRow(userKey)
        Dim FromAddr, FromName As String
        FromAddr = "" : FromName = ""
        If Not uRow Is Nothing Then
            FromAddr = u.OverrideNull(uRow("Email"))
            FromName = u.OverrideNull(uRow("FirstName")) & " " & u.OverrideNull(uRow("LastName"))
        End If
        Dim dvAllAttendees As DataView
        ' Without an explicit list, recipients come from the event's attendee rows, loaded here
        ' unless the caller supplied a view, and then narrowed by RowFilter.
        If sendToList Is Nothing Then
            If dvAttendees Is Nothing Then
                d.RemoveParameters()
                d.AddParameter("@CalendarKey", CalendarKey)
                dvAllAttendees = d.ExecuteDataView("sptCalendarGetAttendees")
            Else
                dvAllAttendees = dvAttendees
            End If
            ' sendToAll ignores NoticeSent. Groups are always excluded, and the organizer is
            ' excluded unless the company sends notifications to organizers.
            If sendToAll Then
                dvAllAttendees.RowFilter = " Entity NOT IN ( 'Organizer', 'Group' )"
                ' This line replaces the filter instead of appending to it, so the staff-only
                ' clause has to be added after the organizer choice.
                If CalendarNotificationsToOrganizer Then dvAllAttendees.RowFilter = " Entity NOT IN ( 'Group' )"

                ' Staff only keeps rows with no owner company, or with an owner company, a
                ' non-empty UserID and ClientVendorLogin 0.
                If CalendarNotificationsToStaffOnly Then
                    dvAllAttendees.RowFilter &= " AND (ISNULL(OwnerCompanyKey, 0) = 0 OR (ISNULL(OwnerCompanyKey, 0) > 0 AND LEN(ISNULL(UserID, '')) > 0 AND ClientVendorLogin = 0)) "
                End If
            Else
                If meetingCancelled Then
                    ' A cancellation goes only to rows already marked NoticeSent, so people who
                    ' were never invited get no cancellation.
                    dvAllAttendees.RowFilter = " Isnull(NoticeSent, 0) = 1 "

                    If CalendarNotificationsToStaffOnly Then
                        dvAllAttendees.RowFilter &= " AND (ISNULL(OwnerCompanyKey, 0) = 0 OR (ISNULL(OwnerCompanyKey, 0) > 0 AND LEN(ISNULL(UserID, '')) > 0 AND ClientVendorLogin = 0)) "
                    End If
                Else
                    ' A normal send goes only to rows not yet marked NoticeSent, which keeps a
                    ' repeated call from emailing the same people twice.
                    dvAllAttendees.RowFilter = " Entity NOT IN ( 'Organizer', 'Group' ) AND " & _
                                                 " Isnull(NoticeSent, 0) = 0"
                    If CalendarNotificationsToOrganizer Then dvAllAttendees.RowFilter = " Entity NOT IN ( 'Group' ) AND " & _
                                                 " Isnull(NoticeSent, 0) = 0"

                    If CalendarNotificationsToStaffOnly Then
                        dvAllAttendees.RowFilter &= " AND (ISNULL(OwnerCompanyKey, 0) = 0 OR (ISNULL(OwnerCompanyKey, 0) > 0 AND LEN(ISNULL(UserID, '')) > 0 AND ClientVendorLogin = 0)) "
                    End If
                End If
            End If
        Else
            ' Each list entry is parsed as a Long and written back from the parsed number, so only
            ' digit strings reach the SQL. {"12","abc","7"} gives "12,7", and an empty result
            ' becomes "0".
            Dim keys As New List(Of String)
            For Each listUserKey As String In sendToList
                Dim parsedKey As Long
                If Long.TryParse(listUserKey, parsedKey) Then keys.Add(parsedKey.ToString)
            Next
            If keys.Count = 0 Then keys.Add("0")
            Dim key As String = Join(keys.ToArray, ",")
            ' Rows from an explicit list carry an empty Entity and EntityKey 0, and these are
            ' passed on to the ICS builder.
            Dim sql As String = "SELECT UserKey, UserName AS ContactName, Email, TimeZoneIndex, '' AS Entity, 0 AS EntityKey FROM vUserName (nolock) WHERE UserKey IN(" & key & ")"
            dvAllAttendees = d.ExecuteDataView(CommandType.Text, sql)
        End If
        Dim ToUserKey As Long
        For Each attendee As DataRowView In dvAllAttendees
            ToUserKey = u.OverrideNull(attendee("UserKey"), 0)
            Dim opType As String = ""
            Dim usageType As String = "calendar"
            ' opType is "cancelled" for cancellations, "changed" for updates and "" for new
            ' events. usageType follows the same choice.
            If meetingCancelled Then
                opType = "cancelled"
                usageType = "calendar_cancelled"
            Else
                If Not newCalendarEvent Then
                    opType = "changed"
                    usageType = "calendar_changed"
                End If
            End If
            ' Counts and published events happen for every recipient, before the growlOnly and
            ' email-address checks.
            u.notificationCountUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.eventsInvitation, CalendarKey, ToUserKey, False, False, "", opType, usageType)
            u.publishAPINotificationEvent(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.eventsInvitation, CalendarKey, ToUserKey, "", opType, usageType)
            ' growlOnly stops the email for new and changed events, but cancellations are still
            ' emailed.
            If growlOnly And Not meetingCancelled Then Continue For
            With Email
                Dim ToAddr As String = u.OverrideNull(attendee("Email"))
                If u.ValidateEMail(ToAddr) Then
                    .clearAll()
                    .dropAttachments()
                    .from = FromAddr
                    .fromName = FromName
                    .addTo(ToAddr, u.OverrideNull(attendee("ContactName")))
                    ' The recipient's own time zone wins, then the event's time zone, then the
                    ' sending user's.
                    Dim TimeZoneIndex As Integer = u.OverrideNull(attendee("TimeZoneIndex"), u.OverrideBlank(eventDetail("TimeZoneIndex"), userRights.TimeZoneIndex))
                    ' The DB start and end are converted into the recipient's zone from the
                    ' event's zone, or from the recipient's zone when the event has none.
                    Dim dbEventStart As Date = u.ToLocalTime(u.OverrideBlank(eventDetail("DBEventStart")), (TimeZoneIndex), u.OverrideBlank(eventDetail("TimeZoneIndex"), TimeZoneIndex), New DateTime(1900, 1, 1), False)
                    Dim dbEventEnd As Date = u.ToLocalTime(u.OverrideBlank(eventDetail("DBEventEnd")), (TimeZoneIndex), u.OverrideBlank(eventDetail("TimeZoneIndex"), TimeZoneIndex), New DateTime(1900, 1, 1), False)
                    Dim template_dtStart As String
                    Dim template_dtEnd As String
                    ' All-day events show only the long date. Timed events show the full date and
                    ' time in the sender's culture, followed by the zone name.
                    If AllDay Then
                        template_dtStart = Format(dbEventStart, ci.DateTimeFormat.LongDatePattern)
                        template_dtEnd = Format(dbEventEnd, ci.DateTimeFormat.LongDatePattern)
                    Else
                        template_dtStart = Format(dbEventStart, ci.DateTimeFormat.FullDateTimePattern) & " " & u.TimeZoneName(TimeZoneIndex)
                        template_dtEnd = Format(dbEventEnd, ci.DateTimeFormat.FullDateTimePattern) & " " & u.TimeZoneName(TimeZoneIndex)
                    End If
                    oDataObj("toUserKey") = u.OverrideNull(attendee("UserKey"), 0)
                    oDataObj("sUserEventStart") = template_dtStart
                    oDataObj("sUserEventEnd") = template_dtEnd
                    If meetingCancelled Then
                        .subject = .localizeSubject("|36642|Cancelled Calendar Event Notification: |", EmailV2.EmailType.Calendar) & u.OverrideBlank(eventDetail("Subject")) & " " & template_dtStart
                    Else
                        .subject = .localizeSubject("|35694|Calendar Event Notification: |", EmailV2.EmailType.Calendar) & u.OverrideBlank(eventDetail("Subject")) & " " & template_dtStart
                    End If
                    ' The ICS is built and the mail sent only when processing the email page
                    ' returns a positive result.
                    If .processEmailPage(EmailV2.EmailType.Calendar, CalendarKey, oDataObj) > 0 Then
                        Dim ics As New GALTEVIO.Framework.Sync.ICS(d, SystemEmail, True, userRights.hasCustomization("DowICS"))
                        ' One ICS is built per recipient, in that recipient's time zone and with
                        ' their entity, so each attachment matches the times in that person's
                        ' email.
                        ics.BuildICS(CalendarKey, u.OverrideNull(attendee("Entity")), u.OverrideNull(attendee("EntityKey")), 1, 1, TimeZoneIndex, False, False, True, False, False, False)
                        If ics.FileBuilt Then
                            .addDataAttachment("Event" & CalendarKey & ".ics", ics.ICSData)
                        End If
                        .sendMail(, , , , , True)
                        '- Indicate that notice was sent
                        Dim sql As String = "UPDATE tCalendarAttendee SET NoticeSent = 1 WHERE CalendarKey = " & CalendarKey
                        If CalendarNotificationsToOrganizer Then
                            sql &= " AND Entity NOT IN ( 'Group' ) "
                        Else
                            sql &= " AND Entity NOT IN ( 'Organizer', 'Group' ) "
                        End If
                        d.RemoveParameters()
                        d.ExecNonQuery(CommandType.Text, sql)
                    End If
                End If
            End With
        Next
    End Sub
#End Region
#Region "Attendeee Calendar"
    ''' <summary>
    ''' Builds the free/busy view for a proposed meeting. Each Organizer, Attendee or Resource gets
    ''' a colour-coded timeline, descriptions and meetings. Rows with any other entity are left out
    ''' of the result. The organizer comes first, followed by the others in input order.
    ''' </summary>
    Public Function getAttendeeCalendarList(ByVal attendees As Array, ByVal calendarKey As Long, ByVal parentKey As Long, ByVal allDay As Integer, _
                                            ByVal startDate As Date, ByVal endDate As Date, _
                                            ByVal blockStart As Date, ByVal blockEnd As Date, _
                                            Optional ByVal includePublicBlockoutAttendeeCalendars As TriState = TriState.UseDefault) As AttendeeCalendarList
        Dim al As ArrayList = New ArrayList
        Dim o As asobject = Nothing
        Dim organizer As asobject = Nothing
        Dim atts As asobject
        Dim status As Integer
        Dim conflict As Boolean = False
        For Each att As asobject In attendees
            atts = New asobject
            atts("Entity") = u.OverrideBlank(att("Entity"))
            atts("EntityKey") = u.OverrideBlank(att("EntityKey"), 0)
            atts("UserName") = u.OverrideBlank(att("UserName"))
            ' The role suffix is appended only when it is missing, so a list that went through
            ' here before does not get it twice.
            If atts("Entity") = "Organizer" And atts("UserName").ToString.IndexOf("(Organizer)") < 0 Then _
                atts("UserName") &= " (Organizer)"
            If atts("Entity") = "Resource" And atts("UserName").ToString.IndexOf("(Resource)") < 0 Then _
                atts("UserName") &= " (Resource)"
            ' A missing Status is treated as 1. Any status except 2 gets a note: 3 reads "Cannot
            ' attend", and all others, 1 included, read "Tentative".
            status = u.OverrideBlank(att("Status"), 1)
            atts("Status") = status
            atts("icon") = u.OverrideBlank(att("icon"))
            atts("iconColor") = u.OverrideBlank(att("iconColor"))
            If status <> 2 Then
                atts("StatusText") = IIf(status = 3, "Cannot attend", "Tentative")
            End If
            If atts("Entity") = "Organizer" Or atts("Entity") = "Attendee" Or atts("Entity") = "Resource" Then
                If atts("Entity") = "Organizer" Then
                    organizer = atts
                Else
                    al.Add(atts)
                End If
                Dim entity As String
                ' Resources are looked up as entity "Resource" and everyone else as "User". The
                ' value is lower-cased before it reaches getAllUserMeetings.
                If atts("Entity") = "Resource" Then
                    entity = "Resource"
                Else
                    entity = "User"
                End If
                ' A "meetings" array on the input attendee is reused as is. Without one, the
                ' attendee's meetings are fetched over the wider of the two ranges.
                Dim meetings As AttendeeCalendarReturn = getAttendeeCalendar(atts("EntityKey"), calendarKey, parentKey, allDay, startDate, endDate, blockStart, blockEnd, att("meetings"), entity, includePublicBlockoutAttendeeCalendars)
                Dim timeblocks As SortedList = meetings.timeblocks
                atts("timeline") = createTimelineObjects(timeblocks)
                atts("descriptions") = createTimelineObjects(meetings.timeblockDescription)
                atts("meetings") = meetings.meetings
                ' If any attendee has a conflicting block, conflictsExist is set for the whole
                ' list.
                If u.OverrideBlank(timeblocks("conflict"), False) Then
                    atts("conflict") = True
                    conflict = True
                End If
            Else
                'if you add other attendees (maybe only if resources turned on?) do not process timeline unless Attendee or Organizer
                'Entities you add to a meeting invite will not have a timeline JSON array, but the UI will still process it the same.
            End If
        Next
        Dim sortedAttendees As New ArrayList()
        If Not organizer Is Nothing Then sortedAttendees.Add(organizer)
        For Each o In al
            sortedAttendees.Add(o)
        Next
        Dim acl As New AttendeeCalendarList
        acl.attendees = sortedAttendees.ToArray
        acl.conflictsExist = conflict
        Return acl
    End Function
    ''' <summary>
    ''' Walks the blocks in key order. Because block IDs are fixed-width, that order is
    ''' chronological, and the "conflict" entry is skipped. Runs of the same non-empty value become
    ''' one timeline range. Example: 09:00 blue, 09:15 blue and 09:30 empty give one blue range from
    ''' 09:00 to 09:30.
    ''' </summary>
    Private Function createTimelineObjects(ByVal attCalendar As SortedList) As Array
        Dim timeSlot As Date
        Dim timeSlotActual As Date
        Dim attTimeline, attTimelineBase As String
        Dim tlBegin As Date
        Dim entry As DictionaryEntry
        Dim tlList As New ArrayList
        Dim key As String
        attTimeline = ""
        attTimelineBase = ""
        For Each entry In attCalendar
            key = entry.Key
            If key <> "conflict" Then
                attTimeline = u.OverrideBlank(entry.Value)
                timeSlot = getTimeFromBlockID(key)
                timeSlotActual = timeSlot
                ' A value change closes the previous range at the start of the current block. An
                ' empty value starts no new range, which tlBegin = Nothing (DateTime.MinValue)
                ' records.
                If attTimeline <> attTimelineBase Then  ' new range, ends old range
                    If Not tlBegin = Nothing Then tlList.Add(Timeline.createTimelineObject(tlBegin, timeSlotActual, attTimelineBase))
                    If attTimeline <> "" Then
                        tlBegin = timeSlot
                    Else
                        tlBegin = Nothing
                    End If
                    attTimelineBase = attTimeline
                End If
            End If
        Next
        ' A run still open at the end is closed at the start of the last block, so a trailing blue
        ' run of 09:00 and 09:15 becomes 09:00 to 09:15.
        If attTimeline.Length > 0 Then tlList.Add(Timeline.createTimelineObject(tlBegin, timeSlotActual, attTimeline))
        Return tlList.ToArray
    End Function
    ''' <summary>
    ''' Builds a 12-character key of year, month, day, hour and minute, each part after the year
    ''' zero-padded to two digits. A block at 9:05 ends in "0905", so keys sort chronologically as
    ''' strings.
    ''' </summary>
    Private Function getBlockID(ByVal blockTime As DateTime) As String
        Dim bID As String = ""
        bID &= blockTime.Year.ToString
        If blockTime.Month < 10 Then
            bID &= "0" & blockTime.Month.ToString
        Else
            bID &= blockTime.Month.ToString
        End If
        If blockTime.Day < 10 Then
            bID &= "0" & blockTime.Day.ToString
        Else
            bID &= blockTime.Day.ToString
        End If
        If blockTime.Hour < 10 Then
            bID &= "0" & blockTime.Hour.ToString
        Else
            bID &= blockTime.Hour.ToString
        End If
        If blockTime.Minute < 10 Then
            bID &= "0" & blockTime.Minute.ToString
        Else
            bID &= blockTime.Minute.ToString
        End If
        Return bID
    End Function
    ''' <summary>
    ''' Reverses getBlockID. Any key that is not exactly 12 characters, such as "conflict", gives
    ''' DateTime.MinValue.
    ''' </summary>
    Private Function getTimeFromBlockID(ByVal blockID As String) As DateTime
        If blockID.Length <> 12 Then Return DateTime.MinValue
        Return New DateTime(CType(blockID.Substring(0, 4), Integer), CType(blockID.Substring(4, 2), Integer), CType(blockID.Substring(6, 2), Integer), CType(blockID.Substring(8, 2), Integer), CType(blockID.Substring(10, 2), Integer), 0)
    End Function
    ''' <summary>
    ''' Groups what getAttendeeCalendar returns: block colours with the "conflict" flag, the
    ''' meetings used, and per-block text descriptions.
    ''' </summary>
    Private Class AttendeeCalendarReturn
        Public timeblocks As SortedList
        Public meetings As Array
        Public timeblockDescription As SortedList
    End Class
    ''' <summary>
    ''' Colours 15-minute blocks from blockStart up to blockEnd for one attendee. Blue marks this
    ''' meeting, black marks the attendee busy elsewhere, and red marks busy time that overlaps this
    ''' meeting. Each block also collects a description of the events in it.
    ''' </summary>
    Private Function getAttendeeCalendar(ByVal getUserKey As Long, ByVal calendarKey As Long, ByVal parentKey As Long, ByVal allDay As Short, ByVal startDate As Date, ByVal endDate As Date, ByVal blockStart As Date, ByVal blockEnd As Date, Optional ByVal userMeetings As Array = Nothing, Optional ByVal entity As String = "user", Optional ByVal includePublicBlockoutAttendeeCalendars As TriState = TriState.UseDefault) As AttendeeCalendarReturn
        Dim meetings As New AttendeeCalendarReturn

        If userMeetings Is Nothing Then
            ' Meetings are fetched over the union of the meeting range and the display range, with
            ' full item data (read below as "data") and includeNoUserAccess set to True.
            userMeetings = getAllUserMeetings(New Date(Math.Min(startDate.Ticks, blockStart.Ticks)), New Date(Math.Max(endDate.Ticks, blockEnd.Ticks)), getUserKey, True, , entity.ToLower, includePublicBlockoutAttendeeCalendars, , , , True)
        End If
        meetings.meetings = userMeetings
        Dim timeblocks As New SortedList
        ' The conflict flag is stored in the same list as the blocks, which is why
        ' createTimelineObjects skips that key.
        timeblocks("conflict") = False
        Dim description As New SortedList
        Dim tCursor As DateTime = blockStart
        ' Every block starts empty. A range from 08:00 to 10:00 gives eight blocks, 08:00 to
        ' 09:45, and blockEnd itself is not included.
        While tCursor < blockEnd
            timeblocks(getBlockID(tCursor)) = ""
            description(getBlockID(tCursor)) = ""
            tCursor = tCursor.AddMinutes(15)
        End While
        'Is meeting within date range??

        If (blockStart < endDate And blockEnd > startDate) Then
            Dim tBegin As String
            tCursor = blockStart
            While tCursor < blockEnd
                ' A block [t, t+15) overlaps the meeting when t is before the end and t+15 is
                ' after the start. A meeting from 09:10 to 09:40 paints the 09:00, 09:15 and 09:30
                ' blocks blue.
                If tCursor < endDate And (tCursor.AddMinutes(15)) > startDate Then
                    tBegin = getBlockID(tCursor)
                    timeblocks(tBegin) = "blue"
                    description(tBegin) = "[This Meeting]"
                End If
                tCursor = tCursor.AddMinutes(15)
            End While
        End If
        Dim tKey, tValue, tDescription As String
        Dim evtKey As Long
        Dim eventData As asobject
        For Each evt As asobject In userMeetings
            eventData = evt("data")
            evtKey = u.OverrideBlank(eventData("CalendarKey"), 0)
            ' Only events that touch the displayed range are examined, using the same half-open
            ' overlap test per block.
            If eventData("EventStart") < blockEnd And eventData("EventEnd") > blockStart Then
                tCursor = blockStart
                While tCursor < blockEnd
                    If tCursor < eventData("EventEnd") And tCursor.AddMinutes(15) > eventData("EventStart") Then
                        tKey = getBlockID(tCursor)
                        tValue = timeblocks(tKey)
                        ' A blue block turns red only for a different event that is not marked
                        ' Free (ShowTimeAs 1) and that overlaps the proposed meeting's own start
                        ' and end. A free event or the meeting itself leaves the block blue.
                        If u.OverrideBlank(tValue) = "blue" Then
                            If calendarKey <> evtKey Then
                                ' parentKey Nothing is 0, so a meeting with no parent always
                                ' passes this test.
                                If parentKey = Nothing Or parentKey <> calendarKey Then
                                    If allDay = 1 Or u.OverrideBlank(eventData("AllDayEvent"), 0) = 1 Then
                                        If u.OverrideBlank(eventData("ShowTimeAs"), 0) <> 1 Then
                                            'ShowTimeAs: 1=free, 4=out of office
                                            'query adds overlap time block to test (since for an event attendee 1 hour long they would see it as busy all day long but the min EventStart still overlaps the time range even though the event ends before the search date)
                                            If startDate < eventData("EventEnd") And endDate > eventData("EventStart") Then
                                                tValue = "red"
                                                timeblocks("conflict") = True
                                            End If
                                        End If
                                    Else
                                        If (Not evtKey = calendarKey) And u.OverrideBlank(eventData("ShowTimeAs"), 0) <> 1 Then
                                            If startDate < eventData("EventEnd") And endDate > eventData("EventStart") Then
                                                tValue = "red"
                                                timeblocks("conflict") = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        ElseIf u.OverrideBlank(tValue) <> "red" Then
                            tValue = "black"
                        End If
                        timeblocks(tKey) = tValue
                        tDescription = u.OverrideBlank(description(tKey))
                        If tDescription.Length > 0 Then
                            ' Several events in one block are listed one per line, each with its
                            ' time and location when one is set.
                            tDescription &= vbCrLf & eventData("Subject")
                        Else
                            tDescription = eventData("Subject")
                        End If
                        'attach time of event
                        tDescription &= formatStartEndTime(eventData, blockStart, blockEnd) & IIf(Not u.OverrideBlank(eventData("Location")).Length = 0, " / " & eventData("Location"), "")
                        description(tKey) = tDescription
                    End If
                    tCursor = tCursor.AddMinutes(15)
                End While
            End If
        Next
        meetings.timeblocks = timeblocks
        meetings.timeblockDescription = description
        Return meetings
    End Function
    ''' <summary>
    ''' Gives a short time suffix for a description, or "" for all-day events or when the times
    ''' cannot be read. Under a culture whose short time looks like "9:00 AM", an event from 9:00 to
    ''' 10:30 inside the range gives " 9 AM-10:30 AM".
    ''' </summary>
    Private Function formatStartEndTime(ByVal calEvent As asobject, ByVal blockStart As Date, ByVal blockEnd As Date) As String
        If u.OverrideBlank(calEvent("AllDayEvent"), 0) = 1 Then Return ""
        Try
            Dim eventStart As DateTime = calEvent("EventStart")
            Dim eventEnd As DateTime = calEvent("EventEnd")
            Dim sStart As String = eventStart.ToShortTimeString.Replace(":00", "")
            Dim sEnd As String = eventEnd.ToShortTimeString.Replace(":00", "")
            Dim st As String = ""
            ' An event that started before the range shows only " until <end>", and only when it
            ' also ends inside the range. One that runs past both edges shows nothing.
            If eventStart < blockStart Then
                If eventEnd < blockEnd Then st &= " until " & sEnd
            Else
                st &= " " & sStart
                If eventEnd < blockEnd Then st &= "-" & sEnd
            End If
            Return st
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region
    Public Function getCalendarRights(ByVal folderKey As Long) As Integer
        Return GALTEVIO.Framework.MobileCalendarManager.getCalendarRights(userKey, folderKey)
    End Function
    ''' <summary>
    ''' Returns the available folder with the user's stored colour settings overlaid, or Nothing
    ''' when the folder is not among the available calendars. The folder's own Color and color
    ''' fields are cleared so only CalendarColor remains.
    ''' </summary>
    Public Function getDisplayCalendar(ByVal folderKey As Long) As asobject
        Dim qList As Array = calMgr.getAvailableCalendarList(blockoutAttendees:=True)
        Dim entity As String = "tCMFolder"
        For Each calendarFolder As Object In qList
            If u.OverrideBlank(calendarFolder("CMFolderKey"), 0) = folderKey Then
                d.RemoveParameters()
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@Entity", entity)
                d.AddParameter("@EntityKey", folderKey)
                Dim r As DataRow = d.ExecuteDataRow("sptAppCalendarGet")
                If Not r Is Nothing Then
                    calendarFolder("CalendarColor") = u.OverrideBlank(r("CalendarColor"))
                    calendarFolder("WhiteText") = u.OverrideBlank(r("WhiteText"), 0)
                    calendarFolder("CompanyColor") = u.OverrideBlank(r("CompanyColor"))
                End If
                calendarFolder("Color") = Nothing
                calendarFolder("color") = Nothing
                Return calendarFolder
            End If
        Next
        Return Nothing
    End Function
    Public Function getDisplayResourceCalendar(ByVal calendarResourceKey As Long) As asobject
        Return getDisplayMiscCalendar("tCalendarResource", calendarResourceKey)
    End Function
    Public Function getDisplayPublishCalendar(ByVal publishCalendarKey As Long) As asobject
        Return getDisplayMiscCalendar("tPublishCalendar", publishCalendarKey)
    End Function
    ''' <summary>
    ''' Reads one stored display entry and copies EntityKey and ItemName into CMFolderKey and
    ''' FolderName, so resources and published calendars have the same fields as folder entries.
    ''' </summary>
    Public Function getDisplayMiscCalendar(ByVal entity As String, ByVal entityKey As Long) As asobject
        d.RemoveParameters()
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@Entity", entity)
        d.AddParameter("@EntityKey", entityKey)
        Dim qList As asobject = u.getASObjectFromDataRow(d.ExecuteDataRow("sptAppCalendarGet"))
        qList("CMFolderKey") = u.OverrideBlank(qList("EntityKey"), 0)
        qList("FolderName") = qList("ItemName")
        Return qList
    End Function
#Region "Dropdown Lists"
    ''' <summary>
    ''' Shared by the dropdown builders below, which pass text of {k, l} pairs to the serializer and
    ''' get back an array.
    ''' </summary>
    Private Shared Function deserializeArray(ByVal json As String) As Array
        Dim dao As New GALTEVIO.Framework.Converters.WJsonSerializer()
        Return dao.DeserializeArray(json)
    End Function
    ''' <summary>
    ''' Builds the options from weekLabel, so the labels always match what getMeeting shows. -1
    ''' stands for "last".
    ''' </summary>
    Public Shared ReadOnly Property weekDD() As Array
        Get
            Return deserializeArray("[{k:" & 1 & ", l:""" & weekLabel(1) & """}," & _
                "{k:" & 2 & ", l:""" & weekLabel(2) & """}," & _
                "{k:" & 3 & ", l:""" & weekLabel(3) & """}," & _
                "{k:" & 4 & ", l:""" & weekLabel(4) & """}," & _
                "{k:" & -1 & ", l:""" & weekLabel(-1) & """}" & _
                "]")
        End Get
    End Property
    ''' <summary>
    ''' Maps BySetPos values. Any value without a label, including 0, gives "".
    ''' </summary>
    Public Shared Function weekLabel(ByVal val As Integer) As String
        Select Case val
            Case 1
                Return "first"
            Case 2
                Return "second"
            Case 3
                Return "third"
            Case 4
                Return "fourth"
            Case -1
                Return "last"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Nine options built from daysOptionLabel, in key order.
    ''' </summary>
    Public Shared ReadOnly Property daysOptionDD() As Array
        Get
            Return deserializeArray("[{k:" & 1 & ", l:""" & daysOptionLabel(1) & """}," & _
                "{k:" & 2 & ", l:""" & daysOptionLabel(2) & """}," & _
                "{k:" & 3 & ", l:""" & daysOptionLabel(3) & """}," & _
                "{k:" & 4 & ", l:""" & daysOptionLabel(4) & """}," & _
                "{k:" & 5 & ", l:""" & daysOptionLabel(5) & """}," & _
                "{k:" & 6 & ", l:""" & daysOptionLabel(6) & """}," & _
                "{k:" & 7 & ", l:""" & daysOptionLabel(7) & """}," & _
                "{k:" & 8 & ", l:""" & daysOptionLabel(8) & """}," & _
                "{k:" & 9 & ", l:""" & daysOptionLabel(9) & """}" & _
                "]")
        End Get
    End Property
    ''' <summary>
    ''' 1 to 7 are Sunday to Saturday, 8 is any weekday and 9 is any weekend day. Other values give
    ''' "".
    ''' </summary>
    Public Shared Function daysOptionLabel(ByVal val As Integer) As String
        Select Case val
            Case 1
                Return "Sunday"
            Case 2
                Return "Monday"
            Case 3
                Return "Tuesday"
            Case 4
                Return "Wednesday"
            Case 5
                Return "Thursday"
            Case 6
                Return "Friday"
            Case 7
                Return "Saturday"
            Case 8
                Return "weekday"
            Case 9
                Return "weekend day"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Options 1 to 4, with labels from showTimeAsLabel.
    ''' </summary>
    Public Shared ReadOnly Property showTimeAsDD() As Array
        Get
            Return deserializeArray("[{k:" & 1 & ", l:""" & showTimeAsLabel(1) & """}," & _
                "{k:" & 2 & ", l:""" & showTimeAsLabel(2) & """}," & _
                "{k:" & 3 & ", l:""" & showTimeAsLabel(3) & """}," & _
                "{k:" & 4 & ", l:""" & showTimeAsLabel(4) & """}" & _
                "]")
        End Get
    End Property
    ''' <summary>
    ''' Callers fall back to 1 when ShowTimeAs is blank, which is why new and loaded events default
    ''' to "Free". getAttendeeCalendar does not count 1 as busy.
    ''' </summary>
    Public Shared Function showTimeAsLabel(ByVal val As Integer) As String
        Select Case val
            Case 1
                Return "Free"
            Case 2
                Return "Tentative"
            Case 3
                Return "Busy"
            Case 4
                Return "Out Of Office"
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Keys are lead times in minutes, and the order written here is the order the options appear
    ''' in.
    ''' </summary>
    Public Shared Function reminderDD() As Array
        Return deserializeArray("[" & _
            "{k:" & 0 & ", l:""" & reminderLabel(0) & """}," & _
            "{k:" & 5 & ", l:""" & reminderLabel(5) & """}," & _
            "{k:" & 10 & ", l:""" & reminderLabel(10) & """}," & _
            "{k:" & 15 & ", l:""" & reminderLabel(15) & """}," & _
            "{k:" & 30 & ", l:""" & reminderLabel(30) & """}," & _
            "{k:" & 60 & ", l:""" & reminderLabel(60) & """}," & _
            "{k:" & 120 & ", l:""" & reminderLabel(120) & """}," & _
            "{k:" & 180 & ", l:""" & reminderLabel(180) & """}," & _
            "{k:" & 240 & ", l:""" & reminderLabel(240) & """}," & _
            "{k:" & 300 & ", l:""" & reminderLabel(300) & """}," & _
            "{k:" & 360 & ", l:""" & reminderLabel(360) & """}," & _
            "{k:" & 420 & ", l:""" & reminderLabel(420) & """}," & _
            "{k:" & 480 & ", l:""" & reminderLabel(480) & """}," & _
            "{k:" & 540 & ", l:""" & reminderLabel(540) & """}," & _
            "{k:" & 600 & ", l:""" & reminderLabel(600) & """}," & _
            "{k:" & 660 & ", l:""" & reminderLabel(660) & """}," & _
            "{k:" & 720 & ", l:""" & reminderLabel(720) & """}," & _
            "{k:" & 1080 & ", l:""" & reminderLabel(1080) & """}," & _
            "{k:" & 1440 & ", l:""" & reminderLabel(1440) & """}," & _
            "{k:" & 2880 & ", l:""" & reminderLabel(2880) & """}," & _
            "{k:" & 4320 & ", l:""" & reminderLabel(4320) & """}," & _
            "{k:" & 5760 & ", l:""" & reminderLabel(5760) & """}," & _
            "{k:" & 7200 & ", l:""" & reminderLabel(7200) & """}," & _
            "{k:" & 8640 & ", l:""" & reminderLabel(8640) & """}," & _
            "{k:" & 10080 & ", l:""" & reminderLabel(10080) & """}," & _
            "{k:" & 20160 & ", l:""" & reminderLabel(20160) & """}" & _
            "]")
    End Function
    ''' <summary>
    ''' Any minute count not listed falls back to the generic form: 45 gives "45 Minutes Before".
    ''' </summary>
    Public Shared Function reminderLabel(ByVal minutes As Long) As String

        Select Case minutes
            Case 0
                Return "No Reminder"
            Case 5
                Return "5 Minutes Before"
            Case 10
                Return "10 Minutes Before"
            Case 15
                Return "15 Minutes Before"
            Case 30
                Return "30 Minutes Before"
            Case 60
                Return "1 Hour Before"
            Case 120
                Return "2 Hours Before"
            Case 180
                Return "3 Hours Before"
            Case 240
                Return "4 Hours Before"
            Case 300
                Return "5 Hours Before"
            Case 360
                Return "6 Hours Before"
            Case 420
                Return "7 Hours Before"
            Case 480
                Return "8 Hours Before"
            Case 540
                Return "9 Hours Before"
            Case 600
                Return "10 Hours Before"
            Case 660
                Return "11 Hours Before"
            Case 720
                Return "0.5 Days Before"
            Case 1080
                Return "18 Hours Before"
            Case 1440
                Return "1 Day Before"
            Case 2880
                Return "2 Days Before"
            Case 4320
                Return "3 Days Before"
            Case 5760
                Return "4 Days Before"
            Case 7200
                Return "5 Days Before"
            Case 8640
                Return "6 Days Before"
            Case 10080
                Return "1 Week Before"
            Case 20160
                Return "2 Weeks Before"
            Case Else
                Return minutes.ToString & " Minutes Before"
        End Select
    End Function
#End Region
    ''' <summary>
    ''' Orders events by EventStart parsed as a date. When either value cannot be parsed the result
    ''' is -1 in both directions, so such items have no fixed place in the sort.
    ''' </summary>
    Private Class DateComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Try
                Return DateTime.Parse(x("EventStart")).CompareTo(DateTime.Parse(y("EventStart")))
            Catch ex As Exception
                Return -1
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Sorts groups by ascending integer sortOrder. A missing or non-numeric value gives -1, as in
    ''' DateComparer.
    ''' </summary>
    Private Class CalendarGroupComparer
        Implements IComparer

        Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
            Try
                Dim xInt, yInt As Integer
                xInt = x("sortOrder")
                yInt = y("sortOrder")
                If yInt < xInt Then
                    Return 1
                ElseIf xInt < yInt Then
                    Return -1
                Else
                    Return 0
                End If
            Catch ex As Exception
                Return -1
            End Try
        End Function
    End Class
    ''' <summary>
    ''' Returns the folder colour recorded by getAllUserMeetings, or a lower-case value equal to
    ''' FLEX_DEFAULT_COLOR when the folder was not recorded.
    ''' </summary>
    Private Function getCalendarColor(ByRef htCalendarColors As HashTable, ByVal folderKey As Long) As String
        If htCalendarColors.Contains(folderKey.ToString) Then
            Return htCalendarColors(folderKey.ToString)
        Else
            Return "#dbedf5"
        End If
    End Function
    ''' <summary>
    ''' Sorts the caller's list in place by event start.
    ''' </summary>
    Private Sub sortEventsByDate(ByRef al As ArrayList)
        al.Sort(New DateComparer)
    End Sub
    Public Sub sortCalendarGroups(ByRef al As ArrayList)
        al.Sort(New CalendarGroupComparer)
    End Sub
    ''' <summary>
    ''' A missing edit level counts as 0, so with the default minimum of 1 the event is not
    ''' editable.
    ''' </summary>
    Public Function checkAccess(ByVal eventData As asobject, Optional ByVal minimumEditLevel As Integer = 1, Optional ByVal editLevelField As String = "editLevel") As Boolean
        Return u.OverrideBlank(eventData(editLevelField), 0) >= minimumEditLevel
    End Function
    ''' <summary>
    ''' Flattens the per-folder groups returned by the manager into one event list. It can cut each
    ''' event down to the fields named in minDataFields, a serialized array of names, and it masks
    ''' private subjects, flags duplicate public events, drops unapproved ones and adds the folder,
    ''' colour and MKey.
    ''' </summary>
    Private Function flattenCalendarData(ByVal data As Array, Optional ByVal minDataFields As String = "", Optional ByVal htCalendarOptions As Hashtable = Nothing) As Array
        Dim minFields As Array = Nothing
        If minDataFields.Length > 0 Then
            Dim dao As New GALTEVIO.Framework.Converters.WJsonSerializer()
            minFields = dao.DeserializeArray(minDataFields)
        End If
        Dim meetingArray As New ArrayList()
        Dim folderKey As Long
        Dim calendarColor As String
        Dim whiteText As Boolean
        ' The first pass records every folder key present, so the duplicate check below can see
        ' folders that come later in the data.
        Dim htFolderKeys As New Hashtable()
        For Each cal As asObject In data
            folderKey = u.OverrideBlank(cal("folderKey"), 0)
            If Not htFolderKeys.Contains(folderKey.ToString) Then htFolderKeys.Add(folderKey.ToString, True)
        Next
        For Each cal As asObject In data
            folderKey = u.OverrideBlank(cal("folderKey"), 0)
            ' Contains is called on htCalendarOptions for every group, so callers pass a table.
            ' Folders missing from it get an empty colour and no white text.
            If htCalendarOptions.Contains(folderKey.ToString) Then
                Dim htCalendar As asObject = htCalendarOptions(folderKey.ToString)
                calendarColor = u.OverrideBlank(htCalendar("color"))
                whiteText = u.OverrideBlank(htCalendar("whiteText"), False)
            Else
                calendarColor = ""
                whiteText = False
            End If
            Dim events As Array = cal("events")
            If Not events Is Nothing Then
                Dim eventData As asObject
                For Each evt As asobject In events
                    eventData = evt("data")
                    Dim newEventData As New asobject()
                    If Not minFields Is Nothing Then
                        newEventData = New asobject
                        For Each field As String In minFields
                            newEventData(field) = eventData(field)
                        Next
                    Else
                        ' Without a field list, newEventData is the same object as eventData, so
                        ' the masking and added fields below change the manager's event objects
                        ' too.
                        newEventData = eventData
                    End If
                    If u.OverrideBlank(eventData("Private"), 0) = 1 Then
                        ' A private event keeps its subject only for its organizer or an attendee.
                        ' For everyone else it reads "Private meeting", and Subject is added even
                        ' when the field list leaves it out.
                        If Not u.OverrideBlank(eventData("OrganizerKey"), 0) = userKey And u.OverrideBlank(eventData("IsAttendee"), 0) = 0 Then
                            newEventData("Subject") = "Private meeting"
                        End If
                    End If
                    ' A public event listed under a non-negative folder other than its own is
                    ' marked Duplicate when its own folder also appears in this data. Duplicates
                    ' are marked, not removed.
                    If folderKey >= 0 And u.OverrideBlank(eventData("IsPublicEvent"), 0) = 1 Then
                        Dim calendarFolderKey As Long = u.OverrideBlank(eventData("CMFolderKey"), 0)
                        If Not calendarFolderKey = folderKey Then
                            'Public meetings show more than once only if published by a user app has been shared with
                            If htFolderKeys.Contains(calendarFolderKey.ToString) Then newEventData("Duplicate") = True
                        End If
                    End If
                    'Do not show meeting if owner has not approved the invite
                    If u.OverrideBlank(eventData("editLevel"), 0) < 2 Then
                        ' Applies only below edit level 2: the event is skipped when
                        ' ApprovalStatus is present and below 4, unless AttendeeStatus is 4.
                        If Not eventData("ApprovalStatus") Is Nothing Then If eventData("ApprovalStatus") < 4 And Not eventData("AttendeeStatus") = 4 Then Continue For
                    End If
                    newEventData("MKey") = createMKey(eventData, folderKey)
                    newEventData("folderKey") = folderKey
                    newEventData("color") = calendarColor
                    newEventData("whiteText") = whiteText
                    meetingArray.Add(newEventData)
                Next
            End If
        Next
        Return meetingArray.ToArray
    End Function
    ''' <summary>
    ''' Builds "&lt;CalendarKey&gt;_&lt;yyyyMMdd&gt;%&lt;folderKey&gt;". Key 500 in folder 12,
    ''' starting on the 7th of the 3rd month, gives "500_&lt;year&gt;0307%12". The same occurrence
    ''' in two folders therefore gets two different keys. Any failure gives "".
    ''' </summary>
    Private Function createMKey(ByVal meetingData As asObject, ByVal folderKey As Long) As String
        Try
            Dim dt As DateTime = meetingData("EventStart")
            Return u.OverrideBlank(meetingData("CalendarKey"), 0).ToString & "_" & dt.Year.ToString & _
                IIf(dt.Month < 10, "0" & dt.Month.ToString, dt.Month.ToString) & _
                IIf(dt.Day < 10, "0" & dt.Day.ToString, dt.Day.ToString) & "%" & folderKey.ToString
        Catch ex As Exception
            Return ""
        End Try
    End Function
#Region "Tasks"
    ''' <summary>
    ''' Turns a task or project row into a calendar item, or returns Nothing when either date is
    ''' unset or the item lies wholly outside startDate to endDate. The subject, colour, folder and
    ''' MKey depend on the flags passed in.
    ''' </summary>
    Public Function createTask(ByVal taskData As asobject, ByVal startDate As DateTime, ByVal endDate As DateTime, Optional ByVal timeZoneIndex As Long = -1, Optional ByVal useProjectColor As Boolean = False, _
        Optional ByVal useTaskColor As Boolean = False, Optional ByVal canEditTask As Boolean = False, Optional ByVal eventStartField As String = "EventStart", _
        Optional ByVal eventEndField As String = "EventEnd", Optional ByVal labelField As String = "TaskName", Optional ByVal canDrag As Boolean = False, Optional ByVal showProjectNumber As Boolean = False, _
        Optional ByVal showAssignedUser As Boolean = True, Optional ByVal colorOverride As String = "", Optional ByVal projectNameNumCharactersToShow As Integer = 0, _
        Optional ByVal whiteText As Boolean = False, Optional ByVal folderKey As Long = -1, Optional ByVal showProjectName As Boolean = False) As asobject

        ' This local variable hides the field of the same name inside this method.
        Dim u As New GALTEVIO.Framework.Utilities()

        Dim taskEventStart As DateTime = taskData(eventStartField)
        Dim taskEventEnd As DateTime = taskData(eventEndField)
        ' Comparing with Nothing tests for DateTime.MinValue, so a task without a start or an end
        ' never becomes an item.
        If taskEventStart = Nothing Or taskEventEnd = Nothing Then Return Nothing
        If taskEventStart.Ticks > endDate.Ticks Or taskEventEnd.Ticks < startDate.Ticks Then Return Nothing
        Dim calendarItem As New asobject()
        ' When ShowOnCalendar is 0 the item is shown all day with the stored dates. Otherwise the
        ' times are converted to UTC from the given zone, or from the user's zone when -1 is
        ' passed.
        If u.OverrideBlank(taskData("ShowOnCalendar"), 0) = 0 Then
            calendarItem("EventStart") = taskEventStart
            calendarItem("EventEnd") = taskEventEnd
            calendarItem("AllDayEvent") = 1
        Else
            If timeZoneIndex = -1 Then
                Dim userRights As New Rights(userKey, True)
                timeZoneIndex = userRights.TimeZoneIndex
            End If

            calendarItem("EventStart") = u.ToUTCTime(taskEventStart, timeZoneIndex)
            calendarItem("EventEnd") = u.ToUTCTime(taskEventEnd, timeZoneIndex)
        End If

        ' A positive character limit shortens the project name: with a limit of 5, "Warehouse"
        ' becomes "Wareh". The subject is that name, a hyphen and the task name. The
        ' nameLengthLimit customization also exposes the two parts separately.
        If projectNameNumCharactersToShow > 0 Then
            Dim projectName As String = u.OverrideBlank(taskData("ProjectName"))
            If projectName.Length > projectNameNumCharactersToShow Then projectName = projectName.Substring(0, projectNameNumCharactersToShow)
            If rights.hasCustomization("nameLengthLimit") Then
                calendarItem("Subject") = projectName & "-" & u.OverrideBlank(taskData("TaskNameOnly"), u.OverrideBlank(taskData(labelField)))
                calendarItem("ProjectName") = projectName
                calendarItem("TaskName") = u.OverrideBlank(taskData("TaskNameOnly"), u.OverrideBlank(taskData(labelField)))
            Else
                calendarItem("Subject") = projectName & "-" & u.OverrideBlank(taskData("TaskNameOnly"), u.OverrideBlank(taskData(labelField)))
            End If
        Else
            ' Without a limit the subject is built from the project number, the project name, or
            ' both, followed by the task name. With neither flag, only labelField is used.
            If showProjectNumber Then
                If showProjectName Then
                    calendarItem("Subject") = u.OverrideBlank(taskData("ProjectNumber")) & "-" & u.OverrideBlank(taskData("ProjectName")) & "-" & u.OverrideBlank(taskData("TaskNameOnly"), u.OverrideBlank(taskData(labelField)))
                Else
                    calendarItem("Subject") = u.OverrideBlank(taskData("ProjectNumber")) & "-" & u.OverrideBlank(taskData("TaskNameOnly"), u.OverrideBlank(taskData(labelField)))
                End If
            Else
                If showProjectName Then
                    calendarItem("Subject") = u.OverrideBlank(taskData("ProjectName")) & "-" & u.OverrideBlank(taskData("TaskNameOnly"), u.OverrideBlank(taskData(labelField)))
                Else
                    calendarItem("Subject") = u.OverrideBlank(taskData(labelField))
                End If
            End If
        End If
        ' An override containing "#" is used as is. Otherwise it is read as a number and turned
        ' into six hex digits: "255" becomes "#0000FF".
        If colorOverride.Length > 0 Then
            If colorOverride.IndexOf("#") >= 0 Then
                calendarItem("color") = colorOverride
            Else
                calendarItem("color") = "#" & Hex(colorOverride).ToString.PadLeft(6, "0")
            End If
        Else
            ' The task colour is used first. The project colour is used only when the task colour
            ' is 0 or task colour is not requested. A task colour is turned into hex without
            ' padding, so 255 becomes "#FF".
            If useProjectColor Or useTaskColor Then
                Dim c As Integer = 0
                If useTaskColor Then c = u.OverrideBlank(taskData("TaskColor"), 0)
                If useProjectColor And c = 0 Then calendarItem("color") = u.OverrideBlank(taskData("ProjectColor"))
                If c > 0 Then calendarItem("color") = "#" & Hex(c).ToString
            End If
        End If
        ' Any colour without a "#", including an empty one, ends up as "".
        If u.OverrideBlank(calendarItem("color")).IndexOf("#") < 0 Then calendarItem("color") = ""
        calendarItem("whiteText") = whiteText
        ' A positive folderKey is stored as both folderKey and folderUserKey. Otherwise neither
        ' field is set.
        If folderKey > 0 Then
            calendarItem("folderKey") = folderKey
            calendarItem("folderUserKey") = folderKey
        End If
        calendarItem("TaskKey") = u.OverrideBlank(taskData("TaskKey"), 0)
        calendarItem("ProjectKey") = u.OverrideBlank(taskData("ProjectKey"), 0)
        calendarItem("ProjectFullName") = u.OverrideBlank(taskData("ProjectNumber")) & "-" & u.OverrideBlank(taskData("ProjectName"))
        Dim entity As String = u.OverrideBlank(taskData("Entity"))
        ' MKey is "PCP_<ProjectKey>" for projects and "PCT_<TaskKey>" for tasks and subtasks.
        ' Other entities get no MKey.
        Select Case entity
            Case "Project"
                calendarItem("MKey") = "PCP_" & u.OverrideBlank(taskData("ProjectKey"), 0)
            Case "STask", "Task"
                calendarItem("MKey") = "PCT_" & u.OverrideBlank(taskData("TaskKey"), 0)
        End Select
        calendarItem("CanEditTask") = canEditTask
        calendarItem("canDrag") = canDrag
        Return calendarItem
    End Function
#End Region
    Public Function checkForOpps(ByVal contactCompanyKey As Long, ByVal viewOtherOppRight As Boolean, ByVal forUserKey As Long) As Array
        Return calMgr.checkForOpps(contactCompanyKey, viewOtherOppRight, forUserKey)
    End Function
End Class
End Namespace
