' Serves the mobile calendar page. Page_Load reads the user's preferences, builds a
' MobileCalendarManager in calMgr and runs one handler chosen by methodName. Handlers put their
' results in data or oResponse, and sendResponse sends them unless the handler has already
' replied. Month summaries and day details both start from getAvailableCalendarList, keep the
' folders whose MobileCalendarView_ session flag is on, fetch events through calMgr.getEvents and
' regroup them. Meeting editing goes through getEvent and a chain of getAttendees overloads, which
' normalise attendees and use getAttendeeCalendar to build 15-minute busy grids and conflict
' flags. Save, delete, notification and recurrence handlers merge the posted edit records and pass
' them to calMgr.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework


''' <summary>
''' Throughout this class, parms, data, oResponse and methodName serve as the request input and the
''' containers for the reply.
''' </summary>
Public Class calendar
    Inherits MobilePage

    ''' <summary>
    ''' Orders event objects by their EventStart value, parsed as a date. sortEventsByDate uses it
    ''' both for summary folder lists and for getAllUserMeetings results.
    ''' </summary>
    Private Class DateComparer
        Implements IComparer

        Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements IComparer.Compare
            Dim returnValue As Integer

            Try
                ' Both items are indexed by the EventStart key, so each item must be an object
                ' that carries that key.
                returnValue = Date.Parse(x("EventStart")).CompareTo(Date.Parse(y("EventStart")))
            Catch e As Exception
                ' If either parse fails, x is reported as the smaller, so items without a readable
                ' EventStart tend to sort ahead of dated ones.
                Return -1
            End Try

            Return returnValue
        End Function
    End Class
    ''' <summary>
    ''' Pairs the calendar list, already ordered by section, with a table of folder colors, so
    ''' callers get both from one getAvailableCalendarList call.
    ''' </summary>
    Private Class CalendarListObjects
        Public calendarList As ArrayList
        ''' <summary>
        ''' Keys are CMFolderKey values as strings, which is the form getCalendarColor looks up.
        ''' </summary>
        Public htCalendarColors As Hashtable
    End Class

    ''' <summary>
    ''' Read from the user row in Page_Load. When a folder has no MobileCalendarView_ session flag,
    ''' it is shown only if its key equals this value.
    ''' </summary>
    Private userDefaultCMFolderKey As Long
    ''' <summary>
    ''' Created on every load before dispatch, so every handler can use it.
    ''' </summary>
    Protected calMgr As MobileCalendarManager
    ''' <summary>
    ''' Filled only by the todaysMeetings method, with the current user's events for today sorted by
    ''' start.
    ''' </summary>
    Protected todayList As Array
    Protected calItem As ASObject
    ''' <summary>
    ''' Taken from the CalendarKey parameter. loadMeeting preloads that event when the value is
    ''' positive and starts a new meeting otherwise.
    ''' </summary>
    Protected calendarKey As Long

    ''' <summary>
    ''' Entity codes that arrive in the entity parameter. getNewAttendeeList and newAttendeesHeader
    ''' branch on them.
    ''' </summary>
    Protected Const STAFF As Short = 0
    Protected Const CONTACTS As Short = 1
    Protected Const GLOBAL_DISTRIBUTION_GROUPS As Short = 2
    Protected Const PERSONAL_DISTRIBUTION_GROUPS As Short = 3
    Protected Const RESOURCES As Short = 4
    Protected Const COMPANY As Short = 5

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Nothing else runs when initRequest reports failure.
        If Not initRequest(True) Then Return
        loadSession()

        Me.calendarKey = u.OverrideBlank(parms("CalendarKey"), 0, "")
        Dim useMilitaryTime As Boolean = False
        Dim defaultCalendarColor As String = ""
        Dim f As New GALTEVIO.Framework.Functions

        ' Military time stays off when the company has no mobile preference row.
        Dim pref As DataRow = f.GetMobilePreferenceRow(Me.companyKey)
        If Not pref Is Nothing Then
            useMilitaryTime = u.DBBoolValue(u.OverrideNull(pref("UseMilitaryTime"), 0))
        End If

        ' Without a user row, the default color stays empty and userDefaultCMFolderKey stays 0.
        Dim row As DataRow = f.GetUserRow(Me.userKey)
        If Not row Is Nothing Then
            defaultCalendarColor = u.OverrideNull(row("DefaultCalendarColor"))
            Me.userDefaultCMFolderKey = u.OverrideNull(row("DefaultCMFolderKey"), 0)
        End If

        ' The manager receives the session's time zone, culture and stored CalendarColors,
        ' together with the two preferences read above, so every handler formats times and colors
        ' through the same settings.
        calMgr = New MobileCalendarManager(Me.companyKey, Me.userKey, Me.Application, "WJMobile-calendar.aspx.vb", Me.s.TimeZoneIndex, Me.s.Culture, useMilitaryTime, Me.s.Session("CalendarColors"), defaultCalendarColor, False)

        ' Most handlers fill data or oResponse and rely on the single send at the end.
        ' todaysMeetings turns that send off, and saveSelectedCalendars turns it off because it
        ' replies itself.
        Dim sendResponse As Boolean = True
        Select Case methodName
            Case "getSummary"
                Me.getSummary()

            Case "todaysMeetings"
                Me.getTodaysMeetings()
                sendResponse = False

            Case "saveSelectedCalendars"
                Me.saveSelectedCalendars()
                sendResponse = False

            Case "getDetail"
                Me.getDetail()

            Case "getEvent"
                Me.getEvent()

            Case "getAttendees"
                Me.getAttendees()

            Case "updateAttendance"
                Me.updateAttendance()

            Case "getNewAttendeeList"
                Me.getNewAttendeeList()

            Case "getAttendeesOnly"
                Me.getAttendeesOnly()

            Case "getDistributionGroup"
                Me.getDistributionGroup()

            Case "getResource"
                Me.getResource()

            Case "refreshAttendeeCalendars"
                Me.refreshAttendeeCalendars()

            Case "save"
                Me.save()

            Case "delete"
                Me.delete()

            Case "updateRecurrenceSettings"
                Me.updateRecurrenceSettings()

            Case "sendNotification"
                Me.sendNotification()

            Case "processCaldav"
                Me.processCaldav()

        End Select

        ' A methodName that matches no case still reaches this line and sends whatever reply
        ' exists.
        If sendResponse Then Me.sendResponse()
    End Sub

    ''' <summary>
    ''' Hands a request built from the current company and user keys to the Google CalDAV sync;
    ''' nothing from the sync is added to the reply.
    ''' </summary>
    Private Sub processCaldav()
        Dim g As New Sync.GoogleCalDAV
        g.processSync(New RemoteObjectRequest(Me.companyKey, Me.userKey))
    End Sub


    ''' <summary>
    ''' Fetches every calendar the user can see and records one color per folder. It returns the
    ''' items regrouped by section in this order: my calendars, other people, resources, public
    ''' calendars. An item whose Section matches none of these four still gets a color entry but is
    ''' dropped from the list. With includeUserNameInFolderName true, FolderName gains a prefix: the
    ''' owner's UserName and a colon, or "Resource: ", or "Public: ". getCalendarList passes false
    ''' because it shows owners as group headers instead.
    ''' </summary>
    Private Function getAvailableCalendarList(Optional ByVal includeUserNameInFolderName As Boolean = True) As CalendarListObjects

        Dim htColors As New Hashtable
        Dim alMyCalendars As New ArrayList
        Dim alOtherPeople As New ArrayList
        Dim alResources As New ArrayList
        Dim alPublicCalendars As New ArrayList

        Dim folderKey As Long
        Dim calendarList As Array = Me.calMgr.getAvailableCalendarList(True)
        For Each calItem As ASObject In calendarList
            ' Only the first color seen for a folder key is kept. A missing color falls back to
            ' the same light blue that getCalendarColor uses.
            folderKey = u.OverrideBlank(calItem("CMFolderKey"), 0, "")
            If Not htColors.Contains(folderKey.ToString()) Then
                htColors.Add(folderKey.ToString(), u.OverrideBlank(calItem("color"), "#dbedf5"))
            End If

            Select Case u.OverrideBlank(calItem("Section")).ToLower
                Case "my calendars"
                    alMyCalendars.Add(calItem)

                Case "other people"
                    ' The prefixed name is written back into the item itself, so every later
                    ' reader of that item sees the changed FolderName.
                    calItem("FolderName") = IIf(includeUserNameInFolderName, u.OverrideBlank(calItem("UserName")) & ": ", "") & u.OverrideBlank(calItem("FolderName"))
                    alOtherPeople.Add(calItem)

                Case "resources"
                    calItem("FolderName") = IIf(includeUserNameInFolderName, "Resource: ", "") & u.OverrideBlank(calItem("FolderName"))
                    alResources.Add(calItem)

                Case "public calendars"
                    calItem("FolderName") = IIf(includeUserNameInFolderName, "Public: ", "") & u.OverrideBlank(calItem("FolderName"))
                    alPublicCalendars.Add(calItem)
            End Select
        Next

        ' Appending the four buckets in turn keeps the manager's original order within each
        ' section.
        Dim calendarListSorted As New ArrayList
        For Each calItem As ASObject In alMyCalendars
            calendarListSorted.Add(calItem)
        Next

        For Each calItem As ASObject In alOtherPeople
            calendarListSorted.Add(calItem)
        Next

        For Each calItem As ASObject In alResources
            calendarListSorted.Add(calItem)
        Next

        For Each calItem As ASObject In alPublicCalendars
            calendarListSorted.Add(calItem)
        Next

        Dim co As New CalendarListObjects
        co.calendarList = calendarListSorted
        co.htCalendarColors = htColors

        Return co
    End Function

    ''' <summary>
    ''' Builds the calendar-picker data. Consecutive items of one section form a group, and within
    ''' "other people" a new group starts whenever the owner changes. Grouping depends on
    ''' getAvailableCalendarList having already placed sections together. One person's calendars
    ''' form a single group only if the manager returns them next to each other.
    ''' </summary>
    Protected Function getCalendarList() As String
        Dim co As CalendarListObjects = getAvailableCalendarList(False)
        Dim coa As ArrayList = co.calendarList
        Dim cos As Hashtable = co.htCalendarColors

        Dim coaSorted As New ArrayList
        Dim section As String
        Dim userName As String
        Dim ao As ArrayList
        Dim sectionUpdated As String = ""
        Dim userNameUpdated As String = ""
        Dim calendarObject As ASObject
        Dim o As ASObject
        Dim dsSource As New ASObject
        For Each item As ASObject In coa
            section = u.OverrideBlank(item("Section"))
            userName = u.OverrideBlank(item("UserName"))
            ' Example: items (My Calendars), (Other People, A), (Other People, A), (Other People,
            ' B) give three groups, named "My Calendars", "A" and "B".
            If sectionUpdated <> section Or (sectionUpdated.ToLower = "other people" And userNameUpdated <> userName) Then
                sectionUpdated = section
                userNameUpdated = userName
                calendarObject = New ASObject
                coaSorted.Add(calendarObject)
                Select Case sectionUpdated.ToLower
                    Case "my calendars"
                        calendarObject("GroupName") = "My Calendars"

                    Case "other people"
                        calendarObject("GroupName") = userNameUpdated

                    Case "resources"
                        calendarObject("GroupName") = "Resources"

                    Case "public calendars"
                        calendarObject("GroupName") = "Public Calendars"

                End Select
                ' Later items of the same group are appended to this list through ao until the
                ' next group starts.
                ao = New ArrayList
                calendarObject("items") = ao
            End If
            o = New ASObject
            Dim key As Long = u.OverrideBlank(item("CMFolderKey"), 0, "")
            o("CMFolderKey") = key
            o("FolderName") = u.OverrideBlank(item("FolderName"))
            o("FolderColor") = Me.getCalendarColor(cos, o("CMFolderKey"))
            ' dsSource stores each folder's checked state under Calendar_ plus the key. The value
            ' comes from the MobileCalendarView_ session flag and defaults to checked only for the
            ' user's default folder. saveSelectedCalendars later parses these same names.
            dsSource("Calendar_" & key) = u.BoolToDB(s.Session("MobileCalendarView_" & key, IIf(key = Me.userDefaultCMFolderKey, True, False)))
            ao.Add(o)

        Next

        ' Returns the serialized oResponse text, with the groups under data and the checked states
        ' under dsSource.
        oResponse("data") = coaSorted.ToArray
        oResponse("dsSource") = dsSource

        Return SerializeASObject(oResponse)
    End Function

    ''' <summary>
    ''' Lists candidates of one entity type that match searchText and are not already on the
    ''' meeting. The entity types are staff, contacts, company contacts, the two kinds of
    ''' distribution group and resources.
    ''' </summary>
    Private Sub getNewAttendeeList()

        Dim attendees As Array = parms("currentAttendees")
        Dim entity As String = u.OverrideBlank(parms("entity"), 0, "")
        Dim searchText As String = u.OverrideBlank(parms("searchText"))
        Dim searchCompanyKey As Long = u.OverrideBlank(parms("searchCompanyKey"), 0, "")
        Dim searchCompanyName As String = u.OverrideBlank(parms("searchCompanyName"))

        Dim htSelected As New Hashtable
    
        Dim id As String
        ' Current attendees are indexed as Entity_EntityKey, for example "Attendee_42", so the
        ' checks below test both role and key.
        For Each attendee As ASObject In attendees
            id = u.OverrideBlank(attendee("Entity")) & "_" & u.OverrideBlank(attendee("EntityKey"), 0, "")
            If Not htSelected.Contains(id) Then htSelected.Add(id, attendee)
        Next

        Dim combo As New ComboSettings(False, "All", -1, False, Nothing)
    
        Dim initDataArr As Array
    
        ' entity arrives as a number and is compared with the Short constants.
        Select Case entity
            Case STAFF
                initDataArr = useInitLoad("UserName", "UserKey", "tUser", combo, "", "Active")

            Case CONTACTS
                Dim o As New comboList
                Dim folderList As String = o.getFolders("tCMFolderContact")

                ro.clearParams()
                ro.addParam("searchMode", "contacts")
                ro.addParam("useContactFolders", f.GetPreference(Me.companyKey, "UseContactFolders") = 1)
                ro.addParam("folders", folderList)
                ro.addParam("viewOtherContactsRight", s.Right("viewOtherContacts"))
                ro.addParam("requireCompany", False)
                ro.addParam("restictCompanyKey", 0)
                ro.addParam("activeOnly", True)
                ro.addParam("fullUsersOnly", False)
                ro.addParam("value", searchText)

                Dim c As New CommonFunctions.Lookup
                ' Contacts come from the shared lookup with searchText passed in, and the label
                ' filter below is applied again on top.
                initDataArr = Me.packageLookup(RemoteObjectRequest.getArrayFromDataTable(c.contact(ro), "table"), "UserName", "UserKey", combo, "", "")

            Case COMPANY
                ' Company mode searches the contacts of searchCompanyKey through the
                ' sptUserContactSearch procedure.
                d.RemoveParameters(False)
                d.AddParameter("CompanyKey", companyKey)
                d.AddParameter("UserKey", userKey)
                d.AddParameter("SearchTerm", searchText)
                d.AddParameter("ContactCompanyKey", searchCompanyKey)
                initDataArr = Me.packageLookup(RemoteObjectRequest.getArrayFromDataTable(d.ExecuteDataTable("sptUserContactSearch")), "UserName", "UserKey", combo, "", "")

            Case GLOBAL_DISTRIBUTION_GROUPS, PERSONAL_DISTRIBUTION_GROUPS
                ' Both kinds of group load together, with the Personal field carried along so the
                ' loop below can split them.
                initDataArr = useInitLoad("UserName", "DistributionGroupKey", "tDistributionGroup", combo, "Personal", "")

            Case RESOURCES
                initDataArr = useInitLoad("UserName", "CalendarResourceKey", "tCalendarResource", combo, "", "")


        End Select

        Dim alNewAttendees As New ArrayList
        ' When entity matches no case, initDataArr stays Nothing and the reply is an empty array.
        If Not initDataArr Is Nothing Then
            For Each o As ASObject In initDataArr
                Dim key As Long = u.OverrideBlank(o("data"), 0, "")
                Select Case entity
                    Case STAFF, CONTACTS, COMPANY
                        ' Matching is a case-insensitive substring test on the label; an empty
                        ' search keeps every entry.
                        If searchText.Length = 0 Or u.OverrideBlank(o("label")).ToUpper.IndexOf(searchText.ToUpper) >= 0 Then
                            ' A person already present as organizer or as attendee is skipped, so
                            ' both role prefixes are checked with the same key.
                            If Not htSelected.Contains("Organizer_" & key) And Not htSelected.Contains("Attendee_" & key) Then
                                alNewAttendees.Add(o)
                            End If
                        End If

                    Case GLOBAL_DISTRIBUTION_GROUPS, PERSONAL_DISTRIBUTION_GROUPS
                        If searchText.Length = 0 Or u.OverrideBlank(o("label")).ToUpper.IndexOf(searchText.ToUpper) >= 0 Then
                            Dim as_ADD As ASObject = o("additionalFields")
                            If Not as_ADD Is Nothing Then
                                ' Groups whose Personal field equals 1 are personal groups.
                                ' Entries without additionalFields are never listed.
                                Dim bPersonal As Boolean = u.OverrideBlank(as_ADD("Personal"), 0, "") = 1
                                If (entity = PERSONAL_DISTRIBUTION_GROUPS And bPersonal) Or (entity = GLOBAL_DISTRIBUTION_GROUPS And Not bPersonal) Then
                                    alNewAttendees.Add(o)
                                End If
                            End If
                        End If

                    Case RESOURCES
                        If searchText.Length = 0 Or u.OverrideBlank(o("label")).ToUpper.IndexOf(searchText.ToUpper) >= 0 Then
                            ' A resource is excluded only when it is already present as a Resource
                            ' entry.
                            If Not htSelected.Contains("Resource_" & key) Then
                                alNewAttendees.Add(o)
                            End If
                        End If
                End Select
            Next
        End If
        oResponse("data") = alNewAttendees.ToArray
    End Sub

    ''' <summary>
    ''' Loads one event into data("eventData") with display fields added, then fills the attendee
    ''' data for it. The default of -1 means the key is read from the calendarKey parameter; save
    ''' and loadMeeting pass the key directly.
    ''' </summary>
    Private Sub getEvent(Optional ByVal calendarKey As Long = -1)
        If calendarKey = -1 Then calendarKey = u.OverrideBlank(parms("calendarKey"), 0, "")
        Dim eventData As ASObject = Me.calMgr.getEvent(calendarKey, True, True)
        If Not eventData Is Nothing Then
            ' A posted folderColor replaces the event's own color and gains a leading # if it
            ' lacks one, so "ff0000" becomes "#ff0000".
            If u.OverrideBlank(Me.parms("folderColor")).Length > 0 Then
                Dim folderColor As String = u.OverrideBlank(Me.parms("folderColor"))
                If folderColor.IndexOf("#") <> 0 Then
                    folderColor = "#" & folderColor
                End If
                eventData("FolderColor") = folderColor
            End If

            ' Only the parent record of a recurring series (ParentKey 0) is adjusted. Occurrences
            ' stored as their own records pass through unchanged.
            If u.OverrideBlank(eventData("Recurring"), 0, "") = 1 And u.OverrideBlank(eventData("ParentKey"), 0, "") = 0 Then
                ' With getParent, the series' own start and end are exposed unchanged as
                ' RecurringEventStart and RecurringEventEnd.
                If u.OverrideBlank(parms("getParent"), False, "") Then
                    eventData("RecurringEventStart") = eventData("EventStart")
                    eventData("RecurringEventEnd") = eventData("EventEnd")
                Else
                    If Not parms("dateRequested") Is Nothing Then
                        'this is calling for a specific date vs the parent (0) record
                        Try
                            'first, let's edit the dates of the parent (0) record and store it
                            eventData("RecurringEventStart") = eventData("EventStart")
                            eventData("RecurringEventEnd") = eventData("EventEnd")

                            ' The occurrence keeps the parent's time of day and duration, moved
                            ' onto the requested date. Example: a parent running 09:30 to 10:45 on
                            ' one day, with dateRequested set to a later Tuesday, yields 09:30 to
                            ' 10:45 on that Tuesday, a duration of 75 minutes.
                            Dim dr As Date = parms("dateRequested")
                            Dim minuteDiff As Integer = DateDiff(DateInterval.Minute, eventData("EventStart"), eventData("EventEnd"))
                            ' Seconds are dropped from the rebuilt start.
                            eventData("EventStart") = New Date(dr.Year, dr.Month, dr.Day, eventData("EventStart").Hour, eventData("EventStart").Minute, 0)
                            eventData("EventEnd") = DateAdd(DateInterval.Minute, minuteDiff, eventData("EventStart"))
                        Catch ex As Exception
                            Dim e As Exception = ex
                        End Try
                    End If
                End If
            End If
            ' Long-date strings are built for every event, timed or all-day.
            eventData("DisplayEventStartDate") = FormatDateTime(eventData("EventStart"), DateFormat.LongDate)
            eventData("DisplayEventEndDate") = FormatDateTime(eventData("EventEnd"), DateFormat.LongDate)
            eventData("MultiDayEvent") = 0
            ' Timed events get separate time and AM/PM strings from calMgr. All-day events get no
            ' time strings, only the multi-day check below.
            If u.OverrideBlank(eventData("AllDayEvent"), 0, "") = 0 Then
                eventData("DisplayEventStartTime") = calMgr.formatTimeDisplay(eventData("EventStart"), MobileCalendarManager.timeParts.time)
                eventData("DisplayEventStartAMPM") = calMgr.formatTimeDisplay(eventData("EventStart"), MobileCalendarManager.timeParts.ampm)
                eventData("DisplayEventEndTime") = calMgr.formatTimeDisplay(eventData("EventEnd"), MobileCalendarManager.timeParts.time)
                eventData("DisplayEventEndAMPM") = calMgr.formatTimeDisplay(eventData("EventEnd"), MobileCalendarManager.timeParts.ampm)
            Else
                ' An all-day span of exactly 24 hours already counts as multi-day.
                If DateDiff(DateInterval.Hour, eventData("EventStart"), eventData("EventEnd")) >= 24 Then
                    eventData("MultiDayEvent") = 1
                End If
            End If
            Me.data("eventData") = eventData

            ' Runs only when the event was found. A missing event leaves both eventData and the
            ' attendee fields unset.
            getAttendees(eventData)
        End If
    End Sub

    ''' <summary>
    ''' Takes the keys and times from an event record. updateAttendance also calls it with the
    ''' record that calMgr returns.
    ''' </summary>
    Private Sub getAttendees(ByVal eventData As ASObject)
        getAttendees(u.OverrideBlank(eventData("CalendarKey"), 0, ""), u.OverrideBlank(eventData("ParentKey"), 0, ""), u.OverrideBlank(eventData("AllDayEvent"), 0, ""), eventData("EventStart"), eventData("EventEnd"))
    End Sub

    ''' <summary>
    ''' Request-driven form, used by the getAttendees method and for new meetings in loadMeeting. It
    ''' returns quietly when either time is missing.
    ''' </summary>
    Private Sub getAttendees()
        If parms("eventStart") Is Nothing Then Exit Sub
        If parms("eventEnd") Is Nothing Then Exit Sub
        getAttendees(u.OverrideBlank(parms("calendarKey"), 0, ""), u.OverrideBlank(parms("parentKey"), 0, ""), u.OverrideBlank(parms("allDay"), 0, ""), parms("eventStart"), parms("eventEnd"))

        ' Also adds contact data when requested: a user row when ContactUserKey is positive,
        ' otherwise company data when ContactCompanyKey is positive.
        If u.OverrideBlank(parms("ContactUserKey"), 0, "") > 0 Then
            Me.data("ContactData") = getASObjectFromDataRow(f.GetUserRow(parms("ContactUserKey")))

        ElseIf u.OverrideBlank(parms("ContactCompanyKey"), 0, "") > 0 Then
            Me.data("ContactData") = calMgr.getCompanyData(parms("ContactCompanyKey"))
        End If
    End Sub

    ''' <summary>
    ''' Resolves the attendee array. A key of 0 means the meeting is unsaved, so a one-entry list is
    ''' built with the current user as organizer and status 2, a value that gets no StatusText
    ''' below. Otherwise the saved attendees come from calMgr.
    ''' </summary>
    Private Sub getAttendees(ByVal calendarKey As Long, ByVal parentKey As Long, ByVal allDay As Integer, ByVal startDate As DateTime, ByVal endDate As DateTime)
        Dim attendees As Array
        If calendarKey = 0 Then
            Dim al As New ArrayList
            Dim oAttendee As New ASObject
            oAttendee("CalendarAttendeeKey") = -1
            oAttendee("Entity") = "Organizer"
            oAttendee("EntityKey") = Me.userKey
            oAttendee("SortOrder") = 0
            oAttendee("Status") = 2
            oAttendee("UserName") = f.GetUserName(Me.userKey)
            al.Add(oAttendee)
            attendees = al.ToArray
        Else
            attendees = Me.calMgr.getAttendees(calendarKey)
        End If

        getAttendees(attendees, calendarKey, parentKey, allDay, startDate, endDate)
    End Sub

    ''' <summary>
    ''' Normalises each attendee, computes a busy grid and conflict flag for it, and writes the
    ''' organizer-first list into data along with the current user's own status and comments. Only
    ''' Organizer, Attendee and Resource entries are kept. The refresh and add-attendee paths pass
    ''' returnOrganizerCalendars as false, so they do not set organizerCalendars.
    ''' </summary>
    Private Sub getAttendees(ByVal attendees As Array, ByVal calendarKey As Long, ByVal parentKey As Long, ByVal allDay As Integer, ByVal startDate As DateTime, ByVal endDate As DateTime, Optional ByVal returnOrganizerCalendars As Boolean = True)
        Dim isAttendee As Boolean
        Dim myStatus As Integer
        Dim myComments As String = ""

        Dim aoAttendee As ASObject
        Dim alAtt As New ArrayList
        Dim aoOrg As ASObject
        Dim iStat As Integer
        Dim conflictsExist As Boolean = False
        For Each att As ASObject In attendees
            aoAttendee = New ASObject
            aoAttendee("Entity") = u.OverrideBlank(att("Entity"))
            aoAttendee("EntityKey") = u.OverrideBlank(att("EntityKey"), 0, "")
            aoAttendee("UserName") = u.OverrideBlank(att("UserName"))

            ' The suffix is added only when absent. Lists that have already passed through here,
            ' and are posted back by the refresh paths, therefore keep a single "(Organizer)". The
            ' same holds for "(Resource)".
            If aoAttendee("Entity") = "Organizer" And aoAttendee("UserName").ToString.IndexOf("(Organizer)") < 0 Then
                aoAttendee("UserName") = aoAttendee("UserName") & " (Organizer)"
            End If

            If aoAttendee("Entity") = "Resource" And aoAttendee("UserName").ToString.IndexOf("(Resource)") < 0 Then
                aoAttendee("UserName") = aoAttendee("UserName") & " (Resource)"
            End If

            ' A missing status reads as 1. Status 3 shows "Cannot attend", and every value other
            ' than 2 and 3 shows "Tentative".
            iStat = u.OverrideBlank(att("Status"), 1, "")
            aoAttendee("Status") = iStat
            If iStat <> 2 Then aoAttendee("StatusText") = IIf(iStat = 3, "Cannot attend", "Tentative")

            If aoAttendee("Entity") = "Organizer" Or aoAttendee("Entity") = "Attendee" Or aoAttendee("Entity") = "Resource" Then
                ' If several organizers are present, only the last one is kept; it is placed first
                ' in the output.
                If aoAttendee("Entity") = "Organizer" Then
                    aoOrg = aoAttendee

                Else
                    ' isAttendee, myStatus and myComments are set only when the current user is
                    ' listed as an Attendee, not when they are the organizer.
                    If aoAttendee("Entity") = "Attendee" And aoAttendee("EntityKey") = Me.userKey Then
                        isAttendee = True
                        myStatus = iStat
                        myComments = u.OverrideBlank(att("Comments"))
                    End If

                    alAtt.Add(aoAttendee)
                End If

                ' Every kept entry, the organizer included, gets its own 15-minute grid for the
                ' meeting's day. conflictsExist becomes true if any of them clashes.
                aoAttendee("attCalendar") = getAttendeeCalendar(aoAttendee("EntityKey"), calendarKey, parentKey, allDay, startDate, endDate)

                If u.OverrideBlank(aoAttendee("attCalendar")("conflict"), False, "") Then
                    conflictsExist = True
                End If
            Else
                ' skip all others...
            End If
        Next

        ' The output order is the organizer first, then the others in their input order.
        Dim al As New ArrayList
        If Not aoOrg Is Nothing Then al.Add(aoOrg)
        For Each att As ASObject In alAtt
            al.Add(att)
        Next

        Me.data("attendees") = al.ToArray
        Me.data("isAttendee") = isAttendee
        Me.data("myStatus") = myStatus
        Me.data("myComments") = myComments
        Me.data("conflictsExist") = conflictsExist

        ' meetingDetails is fetched for calendarKey, which is 0 for an unsaved meeting.
        Me.data("meetingDetails") = Me.calMgr.getMeetingDetails(calendarKey)


        If returnOrganizerCalendars Then
            ' Any failure here is ignored and leaves organizerCalendars unset, including the case
            ' where no organizer was found.
            Try
                'need to get existing dsOrganizerCalendars for organizer (same logic)
                Dim oList As ASObject = Me.calMgr.getOrganizerCalendars(u.OverrideBlank(aoOrg("EntityKey"), 0, ""), True)
                Dim dt As DataTable = oList("data")("organizerCalendars")
                ' The organizer's folders are packaged with FolderName and CMFolderKey, and
                ' IsPublic is passed as the extra field.
                Me.data("organizerCalendars") = Me.packageLookup(dt, "FolderName", "CMFolderKey", New ComboSettings(False, "All", -1, False, Nothing), "IsPublic", "")
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' Recomputes grids and conflicts for an attendee list posted by the client, measured against
    ''' the posted meeting's times.
    ''' </summary>
    Private Sub refreshAttendeeCalendars()
        Dim meeting As ASObject = parms("meeting")
        getAttendees(parms("attendees"), u.OverrideBlank(meeting("CalendarKey"), 0, ""), u.OverrideBlank(meeting("ParentKey"), 0, ""), u.OverrideBlank(meeting("AllDayEvent"), 0, ""), meeting("EventStart"), meeting("EventEnd"), False)
    End Sub


    ''' <summary>
    ''' Adds the picked staff to the posted attendee list, then rebuilds the attendee data exactly
    ''' as refreshAttendeeCalendars does.
    ''' </summary>
    Private Sub getAttendeesOnly()
        Dim attendeesExist As Array = parms("attendees")
        Dim newAttendees As ASObject = parms("newAttendees")
        Dim meeting As ASObject = parms("meeting")

        Dim alAttendees As New ArrayList(attendeesExist)

        Dim attendeeData As ASObject
        Dim lngUserKey As Long
        ' The list starts with 0, so the IN clause is well formed even when nothing was picked.
        Dim userKeys As String = "0"
        Dim s As String, sSQL As String
        Dim dv As DataView
        ' Each newAttendees key carries a user key after a 12-character prefix, and keys that are
        ' not longer than 12 characters are ignored. Example: a 14-character key ending in "57"
        ' adds 57.
        For Each dict As DictionaryEntry In newAttendees
            s = dict.Key.ToString
            If s.Length > 12 Then
                lngUserKey = u.OverrideBlank(dict.Key.ToString.Substring(12), 0, "")
                userKeys = userKeys & "," & lngUserKey.ToString
            End If
        Next

        ' Display names for all picked keys come from one query. Only keys found in vUserName are
        ' added, each as an Attendee with status 1.
        sSQL = "SELECT UserKey, UserName FROM vUserName (nolock) WHERE UserKey IN (" & userKeys & ")"
        dv = d.ExecuteDataView(System.Data.CommandType.Text, sSQL)
        If d.Populated Then
            For Each drv As DataRowView In dv
                attendeeData = New ASObject
                attendeeData("Entity") = "Attendee"
                attendeeData("EntityKey") = u.OverrideNull(drv("UserKey"), 0)
                attendeeData("UserName") = u.OverrideNull(drv("UserName"))
                attendeeData("Status") = 1
                alAttendees.Add(attendeeData)
            Next
        End If

        getAttendees(alAttendees.ToArray, u.OverrideBlank(meeting("CalendarKey"), 0, ""), u.OverrideBlank(meeting("ParentKey"), 0, ""), u.OverrideBlank(meeting("AllDayEvent"), 0, ""), meeting("EventStart"), meeting("EventEnd"), False)
    End Sub

    ''' <summary>
    ''' Expands the picked distribution groups into their member users through calMgr, which also
    ''' receives the current attendees. Each returned user is added as an Attendee with status 1.
    ''' </summary>
    Private Sub getDistributionGroup()
        Dim attendeesExist As Array = parms("attendees")
        Dim newAttendees As ASObject = parms("newAttendees")
        Dim meeting As ASObject = parms("meeting")

        Dim alAttendees As New ArrayList(attendeesExist)

        Dim alDistroParms As New ArrayList
        Dim lngUserKey As Long

        Dim attendeeData As ASObject
        Dim s As String
        For Each dict As DictionaryEntry In newAttendees
            s = dict.Key.ToString
            ' Keys follow the same 12-character-prefix form as in getAttendeesOnly.
            If s.Length > 12 Then
                lngUserKey = u.OverrideBlank(dict.Key.ToString.Substring(12), 0, "")

                attendeeData = New ASObject
                attendeeData("DistributionGroupKey") = lngUserKey
                alDistroParms.Add(attendeeData)
            End If
        Next

        Dim dsDistroUsers As Array = Me.calMgr.getDistributionGroupUsers(attendeesExist, alDistroParms.ToArray)
        For Each row As ASObject In dsDistroUsers
            attendeeData = New ASObject
            attendeeData("Entity") = "Attendee"
            attendeeData("EntityKey") = u.OverrideBlank(row("UserKey"), 0, "")
            attendeeData("UserName") = u.OverrideBlank(row("UserName"))
            attendeeData("Status") = 1
            alAttendees.Add(attendeeData)
        Next

        getAttendees(alAttendees.ToArray, u.OverrideBlank(meeting("CalendarKey"), 0, ""), u.OverrideBlank(meeting("ParentKey"), 0, ""), u.OverrideBlank(meeting("AllDayEvent"), 0, ""), meeting("EventStart"), meeting("EventEnd"), False)
    End Sub

    ''' <summary>
    ''' Adds the picked resources to the posted attendee list. ResourceName is stored as UserName so
    ''' the shared attendee code can label it, and getAttendees then appends " (Resource)".
    ''' </summary>
    Private Sub getResource()
        Dim attendeesExist As Array = parms("attendees")
        Dim newAttendees As ASObject = parms("newAttendees")
        Dim meeting As ASObject = parms("meeting")

        Dim alAttendees As New ArrayList(attendeesExist)

        Dim attendeeData As ASObject
        Dim lngUserKey As Long
        Dim userKeys As String = "0"
        Dim s As String, sSQL As String
        Dim dv As DataView
        For Each dict As DictionaryEntry In newAttendees
            s = dict.Key.ToString
            If s.Length > 12 Then
                lngUserKey = u.OverrideBlank(dict.Key.ToString.Substring(12), 0, "")
                userKeys = userKeys & "," & lngUserKey.ToString
            End If
        Next

        sSQL = "SELECT CalendarResourceKey, ResourceName FROM tCalendarResource (nolock) WHERE CalendarResourceKey IN (" & userKeys & ")"
        dv = d.ExecuteDataView(System.Data.CommandType.Text, sSQL)
        If d.Populated Then
            For Each drv As DataRowView In dv
                attendeeData = New ASObject
                attendeeData("Entity") = "Resource"
                attendeeData("EntityKey") = u.OverrideNull(drv("CalendarResourceKey"), 0)
                attendeeData("UserName") = u.OverrideNull(drv("ResourceName"))
                attendeeData("Status") = 1
                alAttendees.Add(attendeeData)
            Next
        End If

        getAttendees(alAttendees.ToArray, u.OverrideBlank(meeting("CalendarKey"), 0, ""), u.OverrideBlank(meeting("ParentKey"), 0, ""), u.OverrideBlank(meeting("AllDayEvent"), 0, ""), meeting("EventStart"), meeting("EventEnd"), False)
    End Sub


    ''' <summary>
    ''' Returns each visible event between startDate and endDate, keyed by calendar key. Both dates
    ''' are required; if either is missing, the handler returns with nothing added to data.
    ''' </summary>
    Private Sub getDetail()
        Dim alUsers As New ArrayList
        
        Dim oDetail As New ASObject

        If parms("startDate") Is Nothing Then Exit Sub
        If parms("endDate") Is Nothing Then Exit Sub

        Dim startDate As Date = parms("startDate")
        Dim endDate As Date = parms("endDate")

        Dim co As CalendarListObjects = Me.getAvailableCalendarList()
        Dim alCal As ArrayList = co.calendarList
        Dim lngFolderKey As Long
        For Each aoCalendar As ASObject In alCal
            lngFolderKey = u.OverrideBlank(aoCalendar("CMFolderKey"), 0, "")
            ' updateDisplayCalendar receives the folder's visibility from its session flag, which
            ' defaults to visible only for the user's default folder. alUsers is what getEvents
            ' queries next.
            MobileCalendarManager.updateDisplayCalendar(alUsers, lngFolderKey, s.Session("MobileCalendarView_" & lngFolderKey, IIf(lngFolderKey = Me.userDefaultCMFolderKey, True, False)), aoCalendar)
        Next

        ' The end becomes endDate plus one day minus one minute, so an endDate at midnight covers
        ' that whole day up to 23:59.
        Dim da As Array = calMgr.getEvents(alUsers.ToArray, startDate, endDate.AddDays(1).AddMinutes(-1), False, True, False, True, False, False, False)

        Dim events As Array
        For Each aoUser As ASObject In da
            events = aoUser("events")
            If Not events Is Nothing Then
                For Each aoEvent As ASObject In events
                    Me.addDetailEvent(oDetail, aoUser, aoEvent)
                Next
            End If
        Next

        ' An event found in several folders appears only once here, as the last folder's copy,
        ' because detail is keyed by calendar key.
        Me.data("detail") = oDetail
        Me.data("startDate") = startDate
        Me.data("endDate") = endDate

    End Sub

    ''' <summary>
    ''' Builds the month view. Events of the visible calendars for one month are grouped by month
    ''' key, then by two-digit day, then by folder group, with each group's events sorted by start.
    ''' eventDays marks which days have events. Without both month and year, the current month is
    ''' used.
    ''' </summary>
    Private Sub getSummary()
        Dim alUsers As New ArrayList

        Dim cal As New Date

        If Not parms("month") Is Nothing And Not parms("year") Is Nothing Then
            ' Month and year are used as posted, and the day is always 1.
            cal = New Date(parms("year"), parms("month"), 1)
        Else
            cal = Today()
        End If

        Dim monthStart As New Date(cal.Year, cal.Month, 1)
        ' monthEnd is the month's last calendar day; the query below extends it to 23:59.
        Dim monthEnd As New Date(cal.Year, cal.Month, Date.DaysInMonth(cal.Year, cal.Month))

        Dim co As CalendarListObjects = Me.getAvailableCalendarList
        Dim alCalendars As ArrayList = co.calendarList
        Dim htCalendarColors As Hashtable = co.htCalendarColors

        Dim lngFolderKey As Long
        For Each aoFolder As ASObject In alCalendars
            lngFolderKey = u.OverrideBlank(aoFolder("CMFolderKey"), 0, "")
            MobileCalendarManager.updateDisplayCalendar(alUsers, lngFolderKey, s.Session("MobileCalendarView_" & lngFolderKey, IIf(lngFolderKey = Me.userDefaultCMFolderKey, True, False)), aoFolder)
        Next

        Dim da As Array = calMgr.getEvents(alUsers.ToArray, monthStart, monthEnd.AddDays(1).AddMinutes(-1), True, False, False, True, False, False, False)

        Dim htSummary As New Hashtable
        Dim eventDays As New ASObject
        Dim events As Array
        For Each aoUser As ASObject In da
            events = aoUser("events")
            If Not events Is Nothing Then
                For Each aoEvent As ASObject In events
                    ' Multi-day events can add entries in months outside the requested one, and
                    ' those show up in summary as extra month keys.
                    Me.addSummaryEvent(htSummary, eventDays, aoUser, aoEvent, htCalendarColors)
                Next
            End If
        Next

        Dim aoOut As New ASObject
        Dim sortKey As String
        For Each dictSummary As DictionaryEntry In htSummary
            sortKey = dictSummary.Key
            Dim aoSummary As ASObject = dictSummary.Value
            ' Each day holds an ArrayList of folder groups. Each group's events are sorted, then
            ' converted to an array for serialization.
            For Each dictDay As DictionaryEntry In aoSummary
                Dim alEvents As ArrayList = dictDay.Value
                For Each aoFolder As ASObject In alEvents
                    sortEventsByDate(aoFolder("events"))
                    aoFolder("events") = aoFolder("events").ToArray
                Next
            Next
            aoOut(sortKey) = aoSummary
        Next

        Dim monthKey As String = getMonthKey(monthStart.Month, monthStart.Year)
        ' The requested month is always present in the reply, as an empty object when no event
        ' falls in it.
        If Not aoOut.Contains(monthKey) Then aoOut(monthKey) = New ASObject

        Me.data("summary") = aoOut
        Me.data("eventDays") = eventDays
    End Sub

    ''' <summary>
    ''' Formats the year, a hyphen and a two-digit month, so month 3 gives a key ending "-03" and
    ''' month 11 one ending "-11".
    ''' </summary>
    Private Function getMonthKey(ByVal month As Integer, ByVal year As Integer) As String
        Return year.ToString & "-" & IIf(month < 10, "0" & month.ToString, month.ToString)
    End Function

    ''' <summary>
    ''' Gives the group id that merges one owner's events within a summary day. Own and other
    ''' people's calendars use "user_" plus userKey. Resources use "resource_" plus the negated
    ''' userKey, so -7 gives "resource_7". All public calendars share the single id "public_0".
    ''' </summary>
    Private Function getFolderUID(ByVal folderItem As ASObject) As String
        If folderItem Is Nothing Then Return ""
        Dim section As String = u.OverrideBlank(folderItem("section"))
        Dim userKey As Long = u.OverrideBlank(folderItem("userKey"), 0, "")
        Select Case section.ToLower
            Case "my calendars", "other people"
                Return "user_" & userKey.ToString
            Case "resources"
                Return "resource_" & (userKey * -1).ToString
            Case "public calendars"
                Return "public_0"
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Gives each group's header: the session user's name for own calendars, the owner's name for
    ''' other people, and fixed labels for resources and public calendars.
    ''' </summary>
    Private Function getFolderName(ByVal folderItem As ASObject) As String
        If folderItem Is Nothing Then Return ""
        Dim section As String = u.OverrideBlank(folderItem("section"))
        Select Case section.ToLower
            Case "my calendars"
                Return s.UserName
            Case "other people"
                Return u.OverrideBlank(folderItem("userName"))
            Case "resources"
                Return "Resources"
            Case "public calendars"
                Return "Public Meetings"
            Case Else
                Return ""
        End Select
    End Function

    Private Sub addSummaryEvent(ByRef htSummaryData As Hashtable, ByRef eventDays As ASObject, ByVal folderItem As ASObject, ByVal eventItem As ASObject, ByRef htCalendarColors As Hashtable)
        If eventItem("data") Is Nothing Then Exit Sub

        Dim dataItem As ASObject = eventItem("data")
        Dim eventStart As Date = dataItem("EventStart")
        Dim eventEnd As Date = dataItem("EventEnd")

        ' A multi-day event is added to every day it touches. The loop steps one day at a time and
        ' compares calendar dates only, so starting at 10:00 and ending two days later at 09:00
        ' covers all three days.
        Dim cal As Date = eventStart
        While cal.Date <= eventEnd.Date
            Dim monthKey As String = getMonthKey(cal.Month, cal.Year)
            ' Days are zero-padded, so day 5 gives "05", matching the month key's two-digit form.
            Dim dayKey As String = IIf(cal.Day < 10, "0" & cal.Day.ToString, cal.Day.ToString)

            If Not htSummaryData.Contains(monthKey) Then
                htSummaryData.Add(monthKey, New ASObject)
            End If

            Dim folderUID As String = Me.getFolderUID(folderItem)

            Dim objItem As ASObject = htSummaryData(monthKey)
            If objItem(dayKey) Is Nothing Then objItem(dayKey) = New ArrayList

            If eventDays(monthKey) Is Nothing Then eventDays(monthKey) = New ASObject

            eventDays(monthKey)(dayKey) = True

            Dim alItems As ArrayList = objItem(dayKey)
            Dim aoData As ASObject
            Dim added As Boolean = False
            ' One owner's events share a single group per day. A group is created the first time
            ' that owner's folderUID appears on that day.
            For Each item As ASObject In alItems
                If u.OverrideBlank(item("folderUID")) = folderUID Then
                    added = True
                    aoData = item
                    Exit For
                End If
            Next

            If Not added Then
                aoData = New ASObject
                aoData("folderUID") = folderUID
                aoData("folderName") = getFolderName(folderItem)
                aoData("events") = New ArrayList
                alItems.Add(aoData)
            End If

            ' EventStart must stay on aoItem itself because DateComparer reads it there when the
            ' group is sorted; display strings go into the nested data object.
            Dim aoItem As New ASObject
            aoItem("calendarKey") = eventItem("calendarKey")
            aoItem("editLevel") = eventItem("editLevel")
            aoItem("folderKey") = eventItem("folderKey")

            Dim asItem As New ASObject
            asItem("Subject") = dataItem("Subject")
            asItem("Location") = dataItem("Location")

            aoItem("EventStart") = dataItem("EventStart")
            asItem("EventStartTime") = calMgr.formatTimeDisplay(dataItem("EventStart"), MobileCalendarManager.timeParts.time)
            asItem("EventStartAMPM") = calMgr.formatTimeDisplay(dataItem("EventStart"), MobileCalendarManager.timeParts.ampm)

            aoItem("EventEnd") = dataItem("EventEnd")
            asItem("EventEndTime") = calMgr.formatTimeDisplay(dataItem("EventEnd"), MobileCalendarManager.timeParts.time)
            asItem("EventEndAMPM") = calMgr.formatTimeDisplay(dataItem("EventEnd"), MobileCalendarManager.timeParts.ampm)

            asItem("AllDayEvent") = u.OverrideBlank(dataItem("AllDayEvent"), 0, "")

            ' The color is looked up by the folder record's folderKey; an unknown key gets the
            ' default light blue.
            asItem("FolderColor") = getCalendarColor(htCalendarColors, u.OverrideBlank(folderItem("folderKey"), 0, ""))

            aoItem("data") = asItem

            aoData("events").Add(aoItem)

            ' Each day of a multi-day event receives its own entry, carrying the full original
            ' start and end.
            cal = cal.AddDays(1)
        End While
    End Sub

    ''' <summary>
    ''' Adds one event to detail under its calendar key. Events without data, or with a key of 0 or
    ''' below, are ignored. MultiDayEvent is set on the shared data record: 1 when the span is 24
    ''' hours or more, 0 otherwise, and 0 if the date arithmetic fails.
    ''' </summary>
    Private Sub addDetailEvent(ByRef detail As ASObject, ByRef folderItem As ASObject, ByRef eventItem As ASObject)
        If eventItem("data") Is Nothing Then Exit Sub

        Dim calendarKey As Long = u.OverrideBlank(eventItem("calendarKey"), 0, "")
        If calendarKey <= 0 Then Exit Sub

        Dim dataItem As ASObject = eventItem("data")

        Try
            dataItem("MultiDayEvent") = 0
            If DateDiff(DateInterval.Hour, dataItem("EventStart"), dataItem("EventEnd")) >= 24 Then
                dataItem("MultiDayEvent") = 1
            End If
        Catch ex As Exception

        End Try
        detail(calendarKey) = dataItem
    End Sub

    ''' <summary>
    ''' Runs getSummary and returns the serialized reply as a string instead of sending it.
    ''' </summary>
    Protected Shadows Function loadCalendar() As String
        Me.getSummary()
        Return SerializeASObject(oResponse)
    End Function

    ''' <summary>
    ''' Preloads meeting data for the meetingEdit and meetingView methods and returns it serialized;
    ''' any other method gets an empty string. A positive calendarKey loads that event. Otherwise a
    ''' new meeting is prepared for today from 08:00 to 08:30, with the current user as organizer.
    ''' </summary>
    Protected Shadows Function loadMeeting() As String
        Select Case methodName
            Case "meetingEdit", "meetingView"
                ' do nothing as we will load from javascript getEvent()
            Case Else
                Return ""
        End Select

        If calendarKey > 0 Then
            ' call getEvent to preload
            If parms("dateRequested") Is Nothing Then parms("dateRequested") = Today() ' for when clicking from list of meetings and not from calendar
            Me.getEvent(calendarKey)

        Else
            ' Writing these values into parms lets the request-driven getAttendees overload run as
            ' if they had been posted.
            parms("calendarKey") = 0
            parms("eventStart") = New Date(Today.Year, Today.Month, Today.Day, 8, 0, 0)
            parms("eventEnd") = New Date(Today.Year, Today.Month, Today.Day, 8, 30, 0)
            Me.getAttendees()

            ' support appointment to user from task
            data("ContactCompanyKey") = parms("ContactCompanyKey")
            data("ContactUserKey") = parms("ContactUserKey")

        End If

        Return SerializeASObject(oResponse)
    End Function

    Private Sub getTodaysMeetings()
        ' The range covers today from midnight to 23:59.
        Me.todayList = Me.getAllUserMeetings(Me.userKey, Today(), Today.AddDays(1).AddMinutes(-1))
    End Sub

    ''' <summary>
    ''' Builds a busy grid for one user on the meeting's day. Keys from 8 to 19.75 in steps of 0.25
    ''' stand for 15-minute slots from 08:00 to 20:00, and a slot is true when any of the user's
    ''' events overlaps it. "conflict" becomes true when some other event overlaps the meeting's own
    ''' times, unless that event is the meeting's series parent or has ShowTimeAs set to 1.
    ''' </summary>
    Private Function getAttendeeCalendar(ByVal getUserKey As Long, ByVal calendarKey As Long, ByVal parentKey As Long, ByVal allDay As Short, ByVal startDate As Date, ByVal endDate As Date) As ASObject
        Dim TempStartDTS As New Date(startDate.Year, startDate.Month, startDate.Day, 8, 0, 0)
        Dim TempEndDTS As New Date(TempStartDTS.Year, TempStartDTS.Month, TempStartDTS.Day, 20, 0, 0)

        ' The query window is widened to cover both the 08:00 to 20:00 grid and the meeting
        ' itself. Example: a meeting from 07:00 to 07:30 queries 07:00 to 20:00.
        Dim da As Array = getAllUserMeetings(getUserKey, New Date(Math.Min(startDate.Ticks, TempStartDTS.Ticks)), New Date(Math.Max(endDate.Ticks, TempEndDTS.Ticks)), True)

        'create hashtable 8:00 to 19:45 in increments of 15 mins
        Dim oCalendar As New ASObject
        Dim i As Single
        ' Steps of 0.25 are exact in Single, so the loop makes 48 slots. The same ToString is used
        ' here and when marking, so the keys match.
        For i = 8 To 19.75 Step 0.25
            oCalendar(i.ToString) = False
        Next
        oCalendar("conflict") = False

        Dim eventData As ASObject
        Dim iKey As Long
        Dim CheckDate As Date
        For Each event_Item As ASObject In da
            eventData = event_Item("data")

            ' Only events overlapping the 08:00 to 20:00 window mark slots.
            If TempStartDTS < eventData("EventEnd") And TempEndDTS > eventData("EventStart") Then

                CheckDate = TempStartDTS

                i = 8
                While CheckDate < TempEndDTS
                    '7:00 - 9:00   9:00 - 10:00
                    '8:45 - 9:45
                    If CheckDate < eventData("EventEnd") And CheckDate.AddMinutes(15) > eventData("EventStart") Then
                        oCalendar(i.ToString) = True
                    End If

                    CheckDate = CheckDate.AddMinutes(15)
                    i = i + 0.25
                End While
            End If

            ' Once a conflict is found, later events only mark slots.
            If Not oCalendar("conflict") Then
                iKey = u.OverrideBlank(eventData("CalendarKey"), 0, "")

                ' The meeting itself, and for an occurrence its series parent, are never counted
                ' against it.
                If calendarKey <> iKey Then
                    If parentKey = 0 Or parentKey <> iKey Then

                        ' Both branches use the same half-open overlap test against the meeting's
                        ' start and end, and both skip events whose ShowTimeAs is 1.
                        If allDay = 1 Or u.OverrideBlank(eventData("AllDayEvent"), 0, "") = 1 Then
                            If u.OverrideBlank(eventData("ShowTimeAs"), 0, "") <> 1 Then
                                If startDate < eventData("EventEnd") And endDate > eventData("EventStart") Then
                                    oCalendar("conflict") = True
                                End If
                            End If
                        Else
                            If iKey <> calendarKey And u.OverrideBlank(eventData("ShowTimeAs"), 0, "") <> 1 Then
                                If startDate < eventData("EventEnd") And endDate > eventData("EventStart") Then
                                    oCalendar("conflict") = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Next

        Return oCalendar
    End Function

    ''' <summary>
    ''' Lists every event in all calendars available to getUserKey between the two dates as flat
    ''' items sorted by start, each with its folder color. includeAllItemData adds the full event
    ''' record, which getAttendeeCalendar needs for times and ShowTimeAs. Any exception yields an
    ''' empty array.
    ''' </summary>
    Private Function getAllUserMeetings(ByVal getUserKey As Long, ByVal startDate As Date, ByVal endDate As Date, Optional ByVal includeAllItemData As Boolean = False) As Array
        Try
            Dim alCalendar As New ArrayList
            Dim htCalendarColors As New Hashtable

            Dim key As Long

            Dim calendarList As Array = calMgr.getAvailableCalendarList(False, "user", getUserKey)
            For Each aoCalendar As ASObject In calendarList
                key = u.OverrideBlank(aoCalendar("CMFolderKey"), 0, "")

                If Not htCalendarColors.Contains(key.ToString) Then
                    htCalendarColors.Add(key.ToString, aoCalendar("color"))
                End If
                ' Every folder is included, whatever visibility the user chose in the session
                ' flags.
                MobileCalendarManager.updateDisplayCalendar(alCalendar, key, True)
            Next

            Dim summary As Array = calMgr.getEvents(alCalendar.ToArray, startDate, endDate, True, False, False, False, False, False, False)

            Dim alOut As New ArrayList

            For Each aoFolderData As ASObject In summary
                Dim folderKey As Long = u.OverrideBlank(aoFolderData("folderKey"), 0, "")
                Dim events As Array = aoFolderData("events")
                If Not events Is Nothing Then
                    For Each aoEvent As ASObject In events
                        Dim aoEventData As ASObject = aoEvent("data")
                        If Not aoEventData Is Nothing Then
                            Dim aoItem As New ASObject
                            aoItem("CalendarKey") = u.OverrideBlank(aoEventData("CalendarKey"), 0, "")
                            aoItem("Subject") = u.OverrideBlank(aoEventData("Subject"))
                            aoItem("Location") = u.OverrideBlank(aoEventData("Location"))
                            aoItem("EventStart") = aoEventData("EventStart")
                            aoItem("FolderColor") = getCalendarColor(htCalendarColors, folderKey)

                            aoItem("AllDayEvent") = u.OverrideBlank(aoEventData("AllDayEvent"), 0, "")

                            ' URLFolderColor drops the first character, so "#dbedf5" gives
                            ' "dbedf5". Colors of two characters or fewer get no URLFolderColor.
                            If u.OverrideBlank(aoItem("FolderColor")).Length > 2 Then
                                aoItem("URLFolderColor") = aoItem("FolderColor").ToString.Substring(1)
                            End If


                            If includeAllItemData Then aoItem("data") = aoEventData
                            alOut.Add(aoItem)
                        End If
                    Next
                End If
            Next

            sortEventsByDate(alOut)
            Return alOut.ToArray
        Catch ex As Exception
            Return (New ArrayList).ToArray
        End Try


    End Function

    ''' <summary>
    ''' Stores each posted checkbox as a MobileCalendarView_ session flag, then replies directly.
    ''' The folder key is the text after the first underscore, so "Calendar_15" sets
    ''' MobileCalendarView_15, matching the names built in getCalendarList. Keys without an
    ''' underscore are skipped.
    ''' </summary>
    Private Sub saveSelectedCalendars()
        Dim selectedCalendars As ASObject = parms("selectedCalendars")
        If Not selectedCalendars Is Nothing Then

            Dim sDictKey As String
            Dim bDictValue As Boolean
            Dim lngCMFolderKey As Long
            Dim iIndexOf As Integer
            For Each dict As DictionaryEntry In selectedCalendars
                sDictKey = dict.Key
                bDictValue = u.DBBool(u.OverrideBlank(dict.Value, 0, ""))

                iIndexOf = sDictKey.IndexOf("_")
                If iIndexOf >= 0 Then
                    lngCMFolderKey = u.OverrideBlank(sDictKey.Substring(iIndexOf + 1), 0, "")
                    s.SetValue("MobileCalendarView_" & lngCMFolderKey, bDictValue)
                End If
            Next

            ' Called once, after all flags are set.
            s.Save()

        End If

        ' The reply is sent even when nothing was posted, because Page_Load skips its own send for
        ' this method.
        sendResponse()
    End Sub

    ''' <summary>
    ''' Returns the stored color for the folder, or the default light blue when the folder has none.
    ''' </summary>
    Private Function getCalendarColor(ByRef htCalendarColors As Hashtable, ByVal folderKey As Long) As String
        If htCalendarColors.Contains(folderKey.ToString) Then Return htCalendarColors(folderKey.ToString)
        Return "#dbedf5"
    End Function

    ''' <summary>
    ''' Returns an inline style attribute, so "red" gives style="background-color:red;".
    ''' </summary>
    Protected Function backgroundColorStyle(ByVal color As String) As String
        Return "style=""background-color:" & color & ";"""
    End Function

    Private Sub sortEventsByDate(ByRef al As ArrayList)
        al.Sort(New calendar.DateComparer)
    End Sub

    ''' <summary>
    ''' Records the current user's status and comments for an event, then rebuilds the attendee data
    ''' from the record calMgr returns. myComments is then overwritten with the posted comments.
    ''' </summary>
    Private Sub updateAttendance()
        Dim data As ASObject = parms("item")
        ' update status, and comments.

        Dim oReturn As ASObject = calMgr.updateAttendance(u.OverrideBlank(data("CalendarKey"), 0, ""), u.OverrideBlank(data("Status"), 0, ""), u.OverrideBlank(data("Comments")))

        ' oReturn contains tAttendees data.
        getAttendees(oReturn)
        Me.data("myComments") = u.OverrideBlank(data("Comments"))
    End Sub

    ''' <summary>
    ''' Gives the picker title for the entity code. Any other code, COMPANY included, gives an empty
    ''' string.
    ''' </summary>
    Protected Function newAttendeesHeader() As String
        Select Case u.OverrideBlank(parms("entity"), 0, "")
            Case STAFF : Return "Select Staff"
            Case CONTACTS : Return "Select Contacts"
            Case PERSONAL_DISTRIBUTION_GROUPS : Return "Select Personal Distribution Groups"
            Case GLOBAL_DISTRIBUTION_GROUPS : Return "Select Global Distribution Groups"
            Case RESOURCES : Return "Select Resources"
        End Select

        Return ""
    End Function

    ''' <summary>
    ''' Copies every dsEditDetails field onto dsEdit, so detail values win on shared keys. dsEdit is
    ''' changed in place and returned.
    ''' </summary>
    Private Function mergeEditAndEditDetails() As ASObject
        Dim dsEdit As ASObject = parms("dsEdit")
        Dim dsEditDetails As ASObject = parms("dsEditDetails")
        For Each Dict As DictionaryEntry In dsEditDetails
            dsEdit(Dict.Key) = Dict.Value
        Next

        Return dsEdit
    End Function

    ''' <summary>
    ''' Saves the merged event with its attendees. A negative returned key adds an error, but the
    ''' key is still placed in the reply. The event is then reloaded through getEvent so the reply
    ''' carries the saved record and its attendees.
    ''' </summary>
    Private Sub save()
        Dim dsEdit As ASObject = Me.mergeEditAndEditDetails()
        Dim dsAttendees As Array = parms("dsAttendees")
        Dim oReturn As Object = calMgr.updateEvent(dsEdit, dsAttendees, Nothing)
        Dim calendarKey As Long = u.OverrideBlank(oReturn("calendarKey"), 0, "")

        If calendarKey < 0 Then appendError("Error saving meeting")
        oResponse("calendarKey") = calendarKey
        ' The sendNotification method reads a newCalendarEvent value of the same name, defaulting
        ' to true when it is absent.
        oResponse("newCalendarEvent") = oReturn("newCalendarEvent")
        oResponse("sendNotification") = u.DBBool(u.OverrideBlank(dsEdit("SendNotification"), 0, ""))

        Me.getEvent(calendarKey)
    End Sub

    ''' <summary>
    ''' Applies setDBStartEnd to the merged record and then passes it with the posted attendees to
    ''' sendNotifications. newCalendarEvent defaults to true.
    ''' </summary>
    Private Sub sendNotification()
        Dim dsEdit As ASObject = Me.mergeEditAndEditDetails()
        Dim dsAttendees As Array = parms("dsAttendees")

        Dim newCalendarEvent As Boolean = u.OverrideBlank(parms("newCalendarEvent"), True, "")

        calMgr.setDBStartEnd(dsEdit)
        calMgr.sendNotifications(dsEdit, dsAttendees, False, Nothing, False, newCalendarEvent)
    End Sub

    ''' <summary>
    ''' Adds an error to the reply when calMgr reports that the delete failed.
    ''' </summary>
    Private Sub delete()
        Dim dsEdit As ASObject = Me.mergeEditAndEditDetails()
        Dim dsAttendees As Array = parms("dsAttendees")
        If Not calMgr.delete(dsEdit, dsAttendees) Then
            appendError("Error deleting meeting")
        End If
    End Sub

    ''' <summary>
    ''' Turns a simple recurrence choice into rule fields on the posted event record, lets calMgr
    ''' complete it with setupRecurrence, and returns it as eventData. An empty MobileRecurrence
    ''' turns recurrence off. CUSTOM leaves the posted rule fields as they are. Every other choice
    ''' first resets the interval, positions and weekday flags.
    ''' </summary>
    Private Sub updateRecurrenceSettings()
        Dim dsEdit As ASObject = parms("eventData")
        Dim type As String = u.OverrideBlank(dsEdit("MobileRecurrence"))
        ' RecurCalcDate supplies the weekday and the day of the month for the choices below.
        Dim dEventStart As Date = dsEdit("RecurCalcDate")
        If type.Length = 0 Then
            dsEdit("Recurring") = 0
            dsEdit("RecurrenceDescription") = ""
        Else
            If type <> "CUSTOM" Then
                dsEdit("Recurring") = 1
                dsEdit("Interval") = 1
                dsEdit("BySetPos") = 0
                dsEdit("ByMonthDay") = 0
                dsEdit("ByMonth") = 0
                dsEdit("Su") = 0 : dsEdit("Mo") = 0 : dsEdit("Tu") = 0 : dsEdit("We") = 0 : dsEdit("Th") = 0 : dsEdit("Fr") = 0 : dsEdit("Sa") = 0

                Select Case type

                    Case "DAILY"
                        dsEdit("Freq") = "DAILY"
                    Case "WEEKDAY"
                        dsEdit("Freq") = "DAILY"
                        dsEdit("Interval") = 0
                        dsEdit("Mo") = 1
                        dsEdit("Tu") = 1
                        dsEdit("We") = 1
                        dsEdit("Th") = 1
                        dsEdit("Fr") = 1

                    Case "WEEKLY"
                        dsEdit("Freq") = "WEEKLY"
                        ' The event repeats on RecurCalcDate's weekday, so a Wednesday sets only
                        ' We.
                        Select Case dEventStart.DayOfWeek
                            Case DayOfWeek.Sunday
                                dsEdit("Su") = 1
                            Case DayOfWeek.Monday
                                dsEdit("Mo") = 1
                            Case DayOfWeek.Tuesday
                                dsEdit("Tu") = 1
                            Case DayOfWeek.Wednesday
                                dsEdit("We") = 1
                            Case DayOfWeek.Thursday
                                dsEdit("Th") = 1
                            Case DayOfWeek.Friday
                                dsEdit("Fr") = 1
                            Case DayOfWeek.Saturday
                                dsEdit("Sa") = 1
                        End Select

                    Case "MONTHLYSPECIAL"
                        dsEdit("Freq") = "MONTHLY"
                        ' BySetPos takes the posted Week, defaulting to 1, paired with the start's
                        ' weekday. For example, Week 2 on a Tuesday means the second Tuesday of
                        ' each month.
                        dsEdit("BySetPos") = u.OverrideBlank(dsEdit("Week"), 1, "")
                        Select Case dEventStart.DayOfWeek
                            Case DayOfWeek.Sunday
                                dsEdit("Su") = 1
                            Case DayOfWeek.Monday
                                dsEdit("Mo") = 1
                            Case DayOfWeek.Tuesday
                                dsEdit("Tu") = 1
                            Case DayOfWeek.Wednesday
                                dsEdit("We") = 1
                            Case DayOfWeek.Thursday
                                dsEdit("Th") = 1
                            Case DayOfWeek.Friday
                                dsEdit("Fr") = 1
                            Case DayOfWeek.Saturday
                                dsEdit("Sa") = 1
                        End Select

                    Case "MONTHLY"
                        dsEdit("Freq") = "MONTHLY"
                        ' The event repeats on the same day number as RecurCalcDate.
                        dsEdit("ByMonthDay") = dEventStart.Day

                    Case "YEARLY"
                        dsEdit("Freq") = "MONTHLY"
                        dsEdit("ByMonth") = dEventStart.Month
                        dsEdit("ByMonthDay") = dEventStart.Day

                End Select
            End If
        End If

        Me.calMgr.setupRecurrence(dsEdit)
        Me.data("eventData") = dsEdit
    End Sub

#Region "Lookups"

    ''' <summary>
    ''' These read-only properties fix the arguments passed to the shared lookup-parameter builders.
    ''' </summary>
    Protected ReadOnly Property companyParms() As String
        Get
            Return companyLookupParms(True, False)
        End Get
    End Property

    Protected ReadOnly Property contactParms() As String
        Get
            Return contactLookupParms(True, "contacts", False, False)
        End Get

    End Property

    Protected ReadOnly Property opportunityParms() As String
        Get
            Return opportunityLookupParms(True, False)
        End Get

    End Property

#End Region

End Class
