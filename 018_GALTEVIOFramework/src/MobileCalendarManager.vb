' Wraps a CalendarManager for a mobile client: each public call clears the shared
' RemoteObjectRequest, adds named parameters, calls the manager and reshapes the returned ASObject
' or DataTable into arrays of ASObjects with display-ready fields. Times are stored and sent as
' UTC and come back converted to the user's time zone index through toLocalTime and toUTCTime,
' which share a Hashtable of Win32TimeZone entries cached in Application("TimeZones"). getEvents
' is the main read path: it expands recurring series, through a Recurrence object or cached
' occurrences held in connection temp tables, then sets edit level, privacy masking, recurrence
' text and reminder label per event. The write paths (updateEvent, delete, updateAttendance) turn
' local EventStart and EventEnd back into DBEventStart and DBEventEnd before sending. Because
' every call reuses the one request object, calls on one instance must not overlap.
Imports Microsoft.VisualBasic
Imports System.Data
Imports GALTEVIO.Framework.Calendar
Imports com.TheSilentGroup.Fluorine
Imports System.IO
Imports System.Web.HttpApplicationState

Public Class MobileCalendarManager
    ''' <summary>
    ''' Company and user whose context every request runs in; userKey also decides organizer checks
    ''' and private-meeting masking in getEvents.
    ''' </summary>
    Private companyKey As Int64
    Private userKey As Int64
    ''' <summary>
    ''' Local zone index used for every conversion in this class; the constructor replaces 0 with
    ''' the SystemTimeZoneIndex app setting, or 35 when that setting is blank.
    ''' </summary>
    Private timeZoneIndex As Int64
    ''' <summary>
    ''' Application state holding the shared time zone Hashtable under the key "TimeZones";
    ''' toLocalTime, toUTCTime, timeZoneName and getTimeZoneDelta each fill it on first use and read
    ''' it afterwards.
    ''' </summary>
    Private Application As System.Web.HttpApplicationState
    ''' <summary>
    ''' Culture index handed to u.ci by formatTimeDisplay to pick the short time pattern when
    ''' useMilitaryTime is False.
    ''' </summary>
    Private cultureIndex As Integer
    ''' <summary>
    ''' When True, formatTimeDisplay uses a fixed 24-hour "HH:mm" pattern and ignores the culture.
    ''' </summary>
    Private useMilitaryTime As Boolean
    ''' <summary>
    ''' Per-folder color overrides parsed by getFolderColor when the caller passes none; an empty
    ''' string means no overrides, so folders keep their server or default color.
    ''' </summary>
    Private folderColorSessionVals As String = ""
    ''' <summary>
    ''' Color given only to folders in the "my calendars" section that have no override in
    ''' folderColorSessionVals.
    ''' </summary>
    Private userDefaultCalendarColor As String = ""
    ''' <summary>
    ''' Application name sent with updates, deletes and user-folder changes; the constructor refuses
    ''' a blank value.
    ''' </summary>
    Private loggingApplication As String = ""

    ''' <summary>
    ''' User's stored notification preference, loaded once in the constructor and copied onto each
    ''' event returned by getEvents and getEvent as SendNotification; values follow the
    ''' SEND_NOTIFICATIONS_* constants and default to 0 when nothing is stored.
    ''' </summary>
    Private sendNotification As Integer = 0
    ''' <summary>
    ''' Calendar manager that does the remote work; every request from this class goes through it
    ''' with the shared ro object.
    ''' </summary>
    Private calMgr As New CalendarManager
    ''' <summary>
    ''' Single request object reused by every call; each method calls clearParams before adding its
    ''' own parameters so nothing carries over from the previous call.
    ''' </summary>
    Private ro As RemoteObjectRequest

    ''' <summary>
    ''' Instance defaults for getAvailableCalendarList; the TriState arguments there override the
    ''' public-calendar flags for one call, while includePersonalCalendars is always taken from
    ''' here.
    ''' </summary>
    Public includePublicCalendars As Boolean = True
    Public includePublicBlockoutAttendeeCalendars As Boolean = True
    Public includePersonalCalendars As Boolean = True
    ''' <summary>
    ''' The constructor forwards its own useErrorCodes argument straight to calMgr and does not
    ''' assign this field.
    ''' </summary>
    Public useErrorCodes As Boolean = False

    ''' <summary>
    ''' Helper whose OverrideBlank and OverrideNull calls turn missing or null values into the given
    ''' default throughout this class.
    ''' </summary>
    Private u As New Utilities
    'calendar folder types
    Public Const FOLDER_TYPE_MY_CALENDARS As String = "my calendars"
    Public Const FOLDER_TYPE_OTHER_PEOPLE As String = "other people"
    Public Const FOLDER_TYPE_RESOURCES As String = "resources"
    Public Const FOLDER_TYPE_PUBLIC_CALENDARS As String = "public calendars"
    ''' <summary>
    ''' Node types for folders; the header and group node types below start at 100, so they never
    ''' collide with these folder kinds.
    ''' </summary>
    Public Const FOLDER_NODE_TYPE_EVENT_FOLDER As Int16 = 0
    Public Const FOLDER_NODE_TYPE_ACTIVITY_FOLDER As Int16 = 1
    Public Const FOLDER_NODE_TYPE_RESOURCE_FOLDER As Int16 = 2
    Public Const FOLDER_NODE_TYPE_PUBLIC_FOLDER As Int16 = 3
    Public Const FOLDER_NODE_TYPE_TASK_FOLDER As Int16 = 4
    Public Const FOLDER_NODE_TYPE_FORM_FOLDER As Int16 = 5
    Public Const FOLDER_NODE_TYPE_TIME_FOLDER As Int16 = 6
    Public Const FOLDER_NODE_TYPE_HEADERS As Int16 = 100
    Public Const FOLDER_NODE_TYPE_MY_CALENDAR_HEADER As Int16 = 101
    Public Const FOLDER_NODE_TYPE_OTHER_PEOPLE_HEADER As Int16 = 102
    Public Const FOLDER_NODE_TYPE_OTHER_PEOPLE_GROUP As Int16 = 103
    Public Const FOLDER_NODE_TYPE_OTHER_PEOPLE_NAME As Int16 = 104
    Public Const FOLDER_NODE_TYPE_RESOURCE_HEADER As Int16 = 105
    Public Const FOLDER_NODE_TYPE_PUBLIC_HEADER As Int16 = 106

    ''' <summary>
    ''' Session property names; SESSION_PROPERTY_SEND_NOTIFICATIONS is the one read by the
    ''' constructor from the user's DBSession.
    ''' </summary>
    Public Const SESSION_PROPERTY_CALENDAR_COLOR As String = "CalendarColors"
    Public Const SESSION_PROPERTY_CALENDAR_VIEW As String = "MobileCalendarView"
    Public Const SESSION_PROPERTY_SEND_NOTIFICATIONS As String = "SendNotifications"

    Public Const DEFAULT_CALENDAR_COLOR As String = "#dbedf5"

    'frequency constants
    Public Const FREQ_DAILY As String = "DAILY"
    Public Const FREQ_WEEKLY As String = "WEEKLY"
    Public Const FREQ_MONTHLY As String = "MONTHLY"
    Public Const FREQ_YEARLY As String = "YEARLY"
    Public Const FREQ_WEEKDAY As String = "WEEKDAY"
    Public Const FREQ_MONTHLY_SPECIAL As String = "MONTHLYSPECIAL"
    Public Const FREQ_CUSTOM As String = "CUSTOM"
    'week constants
    Public Const WEEK_FIRST As Integer = 1
    Public Const WEEK_SECOND As Integer = 2
    Public Const WEEK_THIRD As Integer = 3
    Public Const WEEK_FOURTH As Integer = 4
    Public Const WEEK_LAST As Integer = -1
    'day options constants
    Public Const DAYS_OPTION_SUNDAY As Integer = 1
    Public Const DAYS_OPTION_MONDAY As Integer = 2
    Public Const DAYS_OPTION_TUESDAY As Integer = 3
    Public Const DAYS_OPTION_WEDNESDAY As Integer = 4
    Public Const DAYS_OPTION_THURSDAY As Integer = 5
    Public Const DAYS_OPTION_FRIDAY As Integer = 6
    Public Const DAYS_OPTION_SATURDAY As Integer = 7
    Public Const DAYS_OPTION_WEEKDAY As Integer = 8
    Public Const DAYS_OPTION_WEEKEND_DAY As Integer = 9
    'Daily recurring constants
    Public Const DAILY_DAY_PATTERN_DAY_NUMBER As Integer = 0
    Public Const DAILY_DAY_PATTERN_WEEK_DAY As Integer = 1
    'Monthly recurring constants
    Public Const MONTHLY_MONTH_PATTERN_DAY As Integer = 0
    Public Const MONTHLY_MONTH_PATTERN_WEEK As Integer = 1
    'Yearly recurring constants
    Public Const YEARLY_YEAR_PATTERN_DATE As Integer = 0
    Public Const YEARLY_YEAR_PATTERN_WEEK As Integer = 1
    'End type
    Public Const END_TYPE_NO_END_DATE As String = "NoEndDate"
    Public Const END_TYPE_OCCURRENCE As String = "Occurence"
    Public Const END_TYPE_DATE As String = "Date"
    'response constants
    Public Const RESPONSE_TENTATIVE As Integer = 1
    Public Const RESPONSE_WILL_ATTEND As Integer = 2
    Public Const RESPONSE_CANNOT_ATTEND As Integer = 3
    'Show time as costants
    Public Const SHOW_TIME_AS_FREE As Integer = 1
    Public Const SHOW_TIME_AS_TENTATIVE As Integer = 2
    Public Const SHOW_TIME_AS_BUSY As Integer = 3
    Public Const SHOW_TIME_AS_OUT_OF_OFFICE As Integer = 4
    'Send notifications constants
    Public Const SEND_NOTIFICATIONS_ALWAYS As Integer = 0
    Public Const SEND_NOTIFICATIONS_ASK As Integer = 1
    Public Const SEND_NOTIFICATIONS_NEVER As Integer = 2
    'Event Edit Level constants
    Public Const EVENT_EDIT_LEVEL_NONE As Integer = 0
    Public Const EVENT_EDIT_LEVEL_VIEW As Integer = 1
    Public Const EVENT_EDIT_LEVEL_EDIT As Integer = 2
    'Recurring Event updating constants
    Public Const RECURRING_UPDATE_ALL As Integer = 0
    Public Const RECURRING_UPDATE_FOLLOWING As Integer = 1
    Public Const RECURRING_UPDATE_ONLY_THIS As Integer = 2

    ''' <summary>
    ''' Item type on each returned calendar item; TYPE_EVENT also serves as the request parameter
    ''' name under which event data is sent.
    ''' </summary>
    Public Const TYPE_EVENT As String = "event"
    Public Const TYPE_ACTIVITY As String = "activity"


    ''' <summary>
    ''' Selects which half of a split short-time string the second formatTimeDisplay overload
    ''' returns.
    ''' </summary>
    Public Enum timeParts
        TIME = 0
        AMPM = 1
    End Enum

    ''' <summary>
    ''' Stores the user's context, checks loggingApplication, resolves the time zone, loads the
    ''' notification preference and creates the request object; all other methods depend on ro,
    ''' which is only assigned at the end here.
    ''' </summary>
    Public Sub New(ByVal companyKey As Int64, ByVal userKey As Int64, ByRef Application As System.Web.HttpApplicationState, ByVal loggingApplication As String, Optional ByVal timeZoneIndex As Int64 = 0, Optional ByVal cultureIndex As Integer = 1033, Optional ByVal useMilitaryTime As Boolean = False, Optional ByVal folderColorSessionVals As String = "", Optional ByVal userDefaultCalendarColor As String = "", Optional ByVal useErrorCodes As Boolean = False)
        Me.companyKey = companyKey
        Me.userKey = userKey
        Me.Application = Application
        Me.cultureIndex = cultureIndex
        Me.useMilitaryTime = useMilitaryTime
        Me.folderColorSessionVals = folderColorSessionVals
        Me.userDefaultCalendarColor = userDefaultCalendarColor
        ' The argument goes to the calendar manager directly, so the manager decides how errors
        ' are reported.
        Me.calMgr.useErrorCodes = useErrorCodes

        ' Throws before any database access when loggingApplication is Nothing or blank.
        If u.OverrideBlank(loggingApplication).Length = 0 Then Throw New Exception("loggingApplication variable not set for MobileCalendarManager class")
        Me.loggingApplication = loggingApplication

        ' A zone index of 0 means not given; the app setting is used, and 35 when that setting is
        ' blank.
        If timeZoneIndex = 0 Then
            'get default server time zone from config file
            timeZoneIndex = u.OverrideBlank(u.GetAppSetting("SystemTimeZoneIndex"), 35)
        End If
        Me.timeZoneIndex = timeZoneIndex

        'get default notification sending option
        Dim users As New DBSession
        ' Loads the user's stored session values so the notification preference can be read.
        users.Load("user", userKey, False)
        ' A missing preference becomes 0, which equals SEND_NOTIFICATIONS_ALWAYS.
        Me.sendNotification = u.OverrideBlank(users.Session(SESSION_PROPERTY_SEND_NOTIFICATIONS), 0)

        ' Created last with this company and user; every request method clears and reuses it.
        ro = New RemoteObjectRequest(companyKey, userKey)
    End Sub

    Public Sub New(ByVal companyKey As Int64, ByVal userKey As Int64, ByVal loggingApplication As String, Optional ByVal timeZoneIndex As Int64 = 0, Optional ByVal cultureIndex As Integer = 1033, Optional ByVal useMilitaryTime As Boolean = False, Optional ByVal folderColorSessionVals As String = "", Optional ByVal userDefaultCalendarColor As String = "")
    End Sub

    Public Sub setD(ByVal d As DAL)
    End Sub

    ''' <summary>
    ''' Asks the calendar manager for the folders this user may display and returns them as
    ''' ASObjects with a resolved color; an error response gives an empty array. The TriState
    ''' arguments override the instance include flags for this call only.
    ''' </summary>
    Public Function getAvailableCalendarList(Optional ByVal includeOtherUserCalendars As Boolean = True, Optional ByVal entity As String = "", Optional ByVal entityKey As Int64 = 0, Optional ByVal includePublicMeetings As TriState = TriState.UseDefault, Optional ByVal userKey As Int64 = 0, Optional ByVal blockoutAttendees As TriState = TriState.UseDefault) As Array
        ro.clearParams()
        ' userKey names the user whose list is read (the entityKey of entity "user").
        If entityKey = 0 Then entityKey = userKey
        ' entity is sent only when non-empty and entityKey only when positive, so with neither set
        ' the manager applies its own defaults.
        If entity.Length > 0 Then
            ro.addParam("entity", entity)
        End If
        If entityKey > 0 Then
            ro.addParam("entityKey", entityKey)
        End If
        ' Always sent as 0, so the list is never grouped by the manager.
        ro.addParam("groupBy", 0)
        ' Booleans are turned into database flag values by u.BoolToDB before sending.
        ro.addParam("includeOtherUserCalendars", u.BoolToDB(includeOtherUserCalendars))
        ro.addParam("includePersonalCalendars", u.BoolToDB(includePersonalCalendars))

        ' UseDefault falls back to the public includePublicCalendars field; True or False sends
        ' that value instead.
        If includePublicMeetings = TriState.UseDefault Then
            ro.addParam("includePublicCalendars", u.BoolToDB(Me.includePublicCalendars))
        Else
            ro.addParam("includePublicCalendars", u.BoolToDB(includePublicMeetings))
        End If
        ' blockoutAttendees overrides the instance setting for this call only, like includePublicMeetings.
        If blockoutAttendees = TriState.UseDefault Then
            ro.addParam("includePublicBlockoutAttendeeCalendars", u.BoolToDB(includePublicBlockoutAttendeeCalendars))
        Else
            ro.addParam("includePublicBlockoutAttendeeCalendars", u.BoolToDB(blockoutAttendees))
        End If

        Dim o As ASObject = calMgr.getAvailableCalendarList(ro)
        ' Any error in the response yields an empty array rather than a partial list.
        If RemoteObjectRequest.responseErrorsExist(o) Then Return (New ArrayList).ToArray
        ' Turns the response's data table into an array of ASObjects, one per folder row.
        Dim arr As Array = RemoteObjectRequest.getArrayFromDataTable(RemoteObjectRequest.getDataTable(o), False)

        Dim defaultCalendarColor As String = userDefaultCalendarColor

        Dim folderKey As Int64, folderType As String, folderColor As String, userBaseColor As String
        ' Color rule per folder: a saved override wins; otherwise "my calendars" folders take
        ' userDefaultCalendarColor and then the server color, and other sections take the server
        ' color. For example, with no override, default "#ff0000" and server color "#00ff00", a
        ' my-calendars folder gets "#ff0000" and a resources folder "#00ff00".
        For Each floder As ASObject In arr
            folderKey = u.OverrideBlank(floder("CMFolderKey"), 0)
            folderType = u.OverrideBlank(floder("Section"))
            folderColor = u.OverrideBlank(floder("Color"))
            ' Called with an empty default, so an empty result means the folder has no saved
            ' override.
            userBaseColor = getFolderColor(folderKey)
            Select Case folderType.ToLower
                Case FOLDER_TYPE_MY_CALENDARS
                    floder("color") = IIf(userBaseColor <> "", userBaseColor, IIf(defaultCalendarColor <> "", defaultCalendarColor, folderColor))
                Case Else
                    floder("color") = IIf(userBaseColor <> "", userBaseColor, folderColor)
            End Select
        Next

        Return arr
    End Function

    ''' <summary>
    ''' Finds folderKey in a pipe-separated list of key*color pairs and returns its color; an empty
    ''' list, an absent key or a blank color all return defaultColor. With
    ''' "1232*#931204|3434*#FFFFFF", folderKey 3434 gives "#FFFFFF" and folderKey 99 gives
    ''' defaultColor.
    ''' </summary>
    Public Function getFolderColor(ByVal folderKey As Int64, Optional ByVal defaultColor As String = "", Optional ByVal folderColorSessionVals As String = "") As String
        'get folder color base from webpref variable
        If folderColorSessionVals.Length = 0 Then folderColorSessionVals = Me.folderColorSessionVals
        If folderColorSessionVals.Length = 0 Then Return defaultColor

        'pref saved as 1232*#931204|3434*#FFFFFF
        Dim arr() As String = folderColorSessionVals.Split("|"c)
        Dim valPair As Array
        Dim cmFolderKey As Int64
        Dim folderColor As String = ""
        For i As Integer = 0 To arr.Length - 1
            ' Reset for each entry so a blank entry, or one without exactly one "*", does not keep
            ' the previous pair's key.
            cmFolderKey = 0
            If u.OverrideBlank(arr(i)).Length > 0 Then
                valPair = arr(i).Split("*"c)
                If valPair.Length = 2 Then
                    cmFolderKey = u.OverrideBlank(valPair(0), 0)
                    folderColor = u.OverrideBlank(valPair(1))
                End If
            End If
            ' The first entry with a matching key decides the result; later duplicates of that key
            ' are never reached.
            If cmFolderKey = folderKey Then
                If folderColor.Length > 0 Then Return folderColor
                Return defaultColor
            End If
        Next
        Return defaultColor
    End Function

    ''' <summary>
    ''' Returns one ASObject per display calendar that has at least one visible item, holding
    ''' folderKey, folder details taken from its data entry and an "events" array of items with
    ''' calendarKey, folderKey, data and type. Dates in are local to the user's zone and are turned
    ''' into UTC; all window tests below compare UTC values, and event times are converted back to
    ''' local time before they are returned.
    ''' </summary>
    Public Function getEvents(ByVal displayCalendars As Array, ByVal startDate As Date, ByVal endDate As Date, Optional ByVal createRecurringEvents As Boolean = True, Optional ByVal includeAddresses As Boolean = False, Optional ByVal includeWillNotAttend As Boolean = False, Optional ByVal checkDisplayCalendarSecurity As Boolean = True, Optional ByVal blockOutOnly As Boolean = False, Optional ByVal allowPartialDayBlockouts As Boolean = False, Optional ByVal includeActivities As Boolean = False, Optional ByVal includeNoUserAccess As Boolean = False, Optional ByVal specialBlockout As Boolean = False, Optional ByVal restrictCalendarKey As Int64 = 0, Optional ByVal todayScreen As Boolean = False, Optional ByVal useTempTable As Boolean = False) As Array

        Dim arr As New ArrayList
        Dim calendarEvents As New ArrayList
        ' One DAL kept open for the whole call so the temp tables below stay on the same
        ' connection.
        Dim d As New DAL

        ' The manager and the cache table store UTC, so the requested window is converted before
        ' anything is sent or compared.
        startDate = toUTCTime(startDate, timeZoneIndex)
        endDate = toUTCTime(endDate, timeZoneIndex)

        ro.clearParams()
        ' Each entry must be an ASObject with folderKey and, optionally, a data ASObject with the
        ' folder's name, section, owner and rights.
        ro.addParam("displayCalendars", displayCalendars)
        ro.addParam("startDate", startDate)
        ro.addParam("endDate", endDate)
        ro.addParam("includeAddresses", includeAddresses)
        ro.addParam("blockOutOnly", blockOutOnly)
        ro.addParam("specialBlockout", specialBlockout)
        ro.addParam("allowPartialDayBlockouts", allowPartialDayBlockouts)
        ro.addParam("showActivities", includeActivities)
        ro.addParam("calendarKey", restrictCalendarKey)
        ro.addParam("useTempTable", useTempTable)

        Dim o As ASObject = calMgr.getEvents(ro)
        ' An error response returns an empty array before any temp table is created.
        If RemoteObjectRequest.responseErrorsExist(o) Then Return calendarEvents.ToArray

        Dim calendarKey As Int64
        Dim tableName As String
        ' Filled only for a folder that has recurring series masters, and read only in that same
        ' folder through hasCachedEvents.
        Dim cacheDV As DataView = Nothing

        'create temp tables to store cache and modified occurrance data - used in EventRecurrence logic
        d.AutoCloseConnection = False
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #CacheLookup (CalendarKey int NULL)")
        ' The false condition copies the column layout of tCalendarCache without copying any rows.
        d.ExecNonQuery(CommandType.Text, "SELECT * INTO #CalendarCache FROM tCalendarCache (nolock) WHERE 1 = 2")
        d.ExecNonQuery(CommandType.Text, "CREATE NONCLUSTERED INDEX IX_Cache ON #CalendarCache (CalendarKey)")
        d.ExecNonQuery(CommandType.Text, "CREATE TABLE #Modified (ParentKey int NULL, OriginalStart smalldatetime NULL)")
        d.ExecNonQuery(CommandType.Text, "CREATE NONCLUSTERED INDEX IX_Modified ON #Modified (ParentKey)")

        ' Each display calendar is handled on its own; calendarEvents is cleared per folder, and
        ' its array copy is what ends up on the folder object.
        For Each folder As ASObject In displayCalendars
            calendarEvents.Clear()
            Dim folderKey As Int64 = u.OverrideBlank(folder("folderKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@CMFolderKey", folderKey)
            ' The scalar function's return value is read from d.ReturnValue; 1 marks a pull
            ' folder, whose series are expanded directly instead of rebuilding the cache.
            d.ExecNonQuery("dbo.fCMFolderIsPullCalendar")
            Dim isPullFolder As Integer = u.OverrideNull(d.ReturnValue, 0)

            Dim thisDisplayCalendar As New ASObject
            thisDisplayCalendar.Item("folderKey") = folderKey
            ' Folder details are copied only when the caller supplied a data object; otherwise the
            ' result carries folderKey alone.
            If Not folder.Item("data") Is Nothing Then
                Dim dataFolder As ASObject = folder.Item("data")
                thisDisplayCalendar.Item("folderName") = u.OverrideBlank(dataFolder("FolderName"))
                thisDisplayCalendar.Item("section") = u.OverrideBlank(dataFolder("Section"))
                thisDisplayCalendar.Item("userKey") = u.OverrideBlank(dataFolder("UserKey"), 0)
                thisDisplayCalendar.Item("userName") = u.OverrideBlank(dataFolder("UserName"))
            End If

            Dim dtCalendarItems As System.Data.DataTable
            ' Keys above 1000000000 are read from the "Act_" table and handled as activities;
            ' other keys use "Cal_", so folder 42 reads table "Cal_42".
            If folderKey > 1000000000 Then
                tableName = "Act_" & folderKey
                dtCalendarItems = RemoteObjectRequest.getDataTable(o, tableName)
            Else
                tableName = "Cal_" & folderKey
                dtCalendarItems = RemoteObjectRequest.getDataTable(o, tableName)
            End If

            ' A folder with no table or no rows is skipped and never appears in the result.
            If dtCalendarItems Is Nothing Then Continue For
            Dim calendarItems As DataView = dtCalendarItems.DefaultView
            If calendarItems.Count = 0 Then Continue For

            Dim hasCachedEvents As Boolean = False
            ' One Recurrence per folder, reused for each series in it; mdvEvents gets a copy of
            ' the whole table so the RowFilter changes below do not affect it.
            Dim rc As New Recurrence
            rc.mobileCM = Me
            rc.mdvEvents = calendarItems.Table.Copy.DefaultView
            rc.mlTimeZoneIndex = timeZoneIndex
            rc.cacheEvents = True

            ' Selects series masters: recurring rows with no parent.
            calendarItems.RowFilter = "Recurring = 1 AND ISNULL(ParentKey, 0) = 0"
            If calendarItems.Count > 0 Then
                ' Set only when masters exist; the recurring expansion path below is taken only
                ' when this is True.
                hasCachedEvents = True

                Dim dt As System.Data.DataTable = calendarItems.ToTable
                Dim arrCacheCalIDs As Array = u.getArrayFromDataTable(dt)

                'get calendar keys and dates of series with cached occurrances and populate #CalendarCache temp table with their annual dates
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "DELETE #CacheLookup")
                ' The master rows go into #CacheLookup so the next insert can select cache rows by
                ' CalendarKey.
                d.bulkCopyFromArray(arrCacheCalIDs, "#CacheLookup")
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "DELETE #CalendarCache")
                ' Keeps only cached occurrences of these series that lie wholly inside the
                ' requested UTC window.
                d.ExecNonQuery(CommandType.Text, "INSERT #CalendarCache SELECT * FROM tCalendarCache (nolock) WHERE CalendarKey IN (SELECT CalendarKey FROM #CacheLookup) AND EventStart >= '" & startDate & "' AND EventEnd <= '" & endDate & "'")

                'get modified occurrance data for cache series then delete any modified occurrance from #CalendarCache temp table that matches these modifed events
                calendarItems.RowFilter = "ParentKey > 0 AND OriginalStart IS NOT NULL"
                Dim dt2 As System.Data.DataTable = calendarItems.ToTable
                Dim arrCacheMods As Array = u.getArrayFromDataTable(dt2)
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "DELETE #Modified")
                d.bulkCopyFromArray(arrCacheMods, "#Modified")
                d.RemoveParameters()
                ' Removes a cached occurrence when the same series has a modified occurrence whose
                ' OriginalStart gives the same dbo.fFormatDateNoTime value, so the modified row is
                ' not shown twice.
                d.ExecNonQuery(CommandType.Text, "DELETE #CalendarCache FROM #Modified m WHERE #CalendarCache.CalendarKey = m.ParentKey AND dbo.fFormatDateNoTime(#CalendarCache.EventStart) = dbo.fFormatDateNoTime(m.OriginalStart)")

                'get all valid cached data for shifting to organizer time zone
                d.RemoveParameters()
                ' Sorted by series and start; each series is later picked out with a RowFilter on
                ' CalendarKey.
                cacheDV = d.ExecuteDataView(CommandType.Text, "SELECT DISTINCT CalendarKey, EventStart, EventEnd FROM #CalendarCache ORDER BY CalendarKey, EventStart")
            End If

            ' Clears the filter so every row, masters, modified occurrences and single events
            ' alike, goes through the loop.
            calendarItems.RowFilter = ""
            For Each dr As DataRowView In calendarItems
                ' Activity folders skip the attendee, rights and recurrence checks and add every
                ' row.
                If folderKey > 1000000000 Then
                    'add activities
                    Dim calendarItem As New ASObject
                    calendarItem.Item("calendarKey") = calendarKey
                    calendarItem.Item("folderKey") = folderKey
                    calendarItem.Item("data") = u.getASObjectFromDataRow(dr.Row)
                    calendarItem.Item("type") = TYPE_ACTIVITY
                    Dim modEvent As ASObject = calendarItem.Item("data")
                    ' An activity with a date but no StartTime becomes all-day, ending 1439
                    ' minutes after its start, that is at 23:59 the same day.
                    If IsDate(modEvent("ActivityDate")) Then
                        If Not IsDate(modEvent("StartTime")) Then
                            modEvent("AllDayEvent") = 1
                            modEvent("EventStart") = modEvent("ActivityDate")
                            modEvent("EventEnd") = CDate(modEvent("EventStart")).AddMinutes(1439)
                            modEvent("DBEventStart") = modEvent("ActivityDate")
                            modEvent("DBEventEnd") = CDate(modEvent("EventStart")).AddMinutes(1439)
                        Else
                            modEvent("EventStart") = modEvent("StartTime")
                            modEvent("EventEnd") = modEvent("EndTime")
                            modEvent("DBEventStart") = toUTCTime(modEvent("StartTime"), timeZoneIndex)
                            modEvent("DBEventEnd") = toUTCTime(modEvent("EndTime"), timeZoneIndex)
                        End If
                    End If
                    ' DateCreated is held in UTC and shown in the user's zone.
                    modEvent("DateCreated") = toLocalTime(modEvent("DateCreated"), timeZoneIndex)

                    calendarEvents.Add(calendarItem)
                Else
                    calendarKey = u.OverrideNull(dr("CalendarKey"), 0)

                    'check attendee status if set else event is pending
                    Dim displayEvent As Boolean = False
                    ' Rows whose AttendeeStatus is 3 (cannot attend) are hidden unless
                    ' includeWillNotAttend is True.
                    If u.OverrideNull(dr("AttendeeStatus"), 0) <> 3 Or includeWillNotAttend = True Then

                        Dim evtTimeZone As Int64
                        ' All-day series are expanded in their own stored zone, falling back to
                        ' the user's, so each occurrence keeps its calendar day; timed series use
                        ' the user's zone.
                        If u.OverrideNull(dr("AllDayEvent"), 0) = 1 Then
                            evtTimeZone = u.OverrideNull(dr("TimeZoneIndex"), timeZoneIndex)
                        Else
                            evtTimeZone = timeZoneIndex
                        End If

                        ' Deleted rows are never shown; others are shown when any override flag is
                        ' set or the row grants view or edit.
                        If u.OverrideNull(dr("Deleted"), 0) = 0 Then
                            If includeNoUserAccess Or blockOutOnly Or specialBlockout Or u.OverrideNull(dr("CanView"), 0) > 0 Or u.OverrideNull(dr("CanEdit"), 0) > 0 Then displayEvent = True
                        End If

                        If displayEvent Then
                            ' Series are expanded only when this folder has masters and
                            ' createRecurringEvents is True; otherwise a recurring row is handled
                            ' once in the single-event branch below.
                            If hasCachedEvents And u.OverrideNull(dr("Recurring"), 0) = 1 And createRecurringEvents = True Then
                                Dim dtCache As System.Data.DataTable = Nothing
                                ' Cached occurrences are used only when the row carries CacheStart
                                ' and CacheEnd and the requested window lies strictly inside them;
                                ' for a cache two years either side of today, a one-week request
                                ' uses the cache and a request three years ahead does not.
                                If dr.Row.Table.Columns.Contains("CacheStart") Then
                                    If IsDate(dr("CacheStart")) And IsDate(dr("CacheEnd")) Then
                                        If startDate > dr("CacheStart") And endDate < dr("CacheEnd") Then
                                            'use cached events
                                            cacheDV.RowFilter = "CalendarKey = " & calendarKey.ToString
                                            dtCache = cacheDV.ToTable
                                        End If
                                    End If
                                End If

                                ' Without usable cache rows the series is expanded here, either
                                ' only for the requested window or over a wide window that refills
                                ' the cache.
                                If dtCache Is Nothing Then
                                    ' Today screens and pull folders expand just the requested
                                    ' window with caching off, using the series' own zone.
                                    If todayScreen Or isPullFolder = 1 Then
                                        rc.cacheEvents = False
                                        rc.mlTimeZoneIndex = evtTimeZone
                                        rc.dteStartDate = u.ToLocalTime(startDate, timeZoneIndex)
                                        rc.dteEndDate = u.ToLocalTime(endDate, timeZoneIndex)
                                    Else
                                        'create cached events - this should only happen once or sever times a day
                                        Dim cacheStart As Date = Microsoft.VisualBasic.Today
                                        cacheStart = cacheStart.AddYears(-2)
                                        Dim createStart As Date = cacheStart.AddMonths(-2)
                                        Dim cacheEnd As Date = Microsoft.VisualBasic.Today.AddYears(2)
                                        Dim createEnd As Date = cacheEnd.AddMonths(2)

                                        ' The creation window is widened when the request reaches
                                        ' past it, so the request is always covered.
                                        If startDate < createStart Then createStart = startDate
                                        If endDate > createEnd Then createEnd = endDate

                                        rc.cacheEvents = True
                                        rc.dteStartDate = u.ToLocalTime(createStart, evtTimeZone)
                                        rc.dteEndDate = u.ToLocalTime(createEnd, evtTimeZone)
                                    End If

                                    ' Fills rc.dtResult with the series' occurrences, whose
                                    ' EventStart and EventEnd are compared below against the UTC
                                    ' window.
                                    rc.GetEvents(dr)
                                    dtCache = rc.dtResult
                                End If

                                For Each rDR As DataRow In dtCache.Rows
                                    ' Drops occurrences outside the requested UTC window, since
                                    ' the cache or creation window is usually much wider.
                                    If CDate(rDR("EventEnd")) < startDate Or CDate(rDR("EventStart")) > endDate Then Continue For
                                    Dim calendarItem As New ASObject
                                    calendarItem.Item("calendarKey") = calendarKey
                                    calendarItem.Item("folderKey") = folderKey
                                    ' Each occurrence gets a fresh copy of the master row, and
                                    ' only its times are replaced below.
                                    calendarItem.Item("data") = u.getASObjectFromDataRow(dr.Row)
                                    calendarItem.Item("type") = TYPE_EVENT

                                    Dim modEvent As ASObject = calendarItem.Item("data")
                                    ' DB fields keep the occurrence's UTC times so later updates
                                    ' and deletes can find this occurrence.
                                    modEvent("DBEventStart") = rDR("EventStart")
                                    modEvent("DBEventEnd") = rDR("EventEnd")

                                    ' All-day occurrences are shown in the event's own zone so the
                                    ' day does not move for viewers elsewhere; adjustAllDayDST
                                    ' then snaps the end to a whole-day boundary.
                                    If u.OverrideBlank(modEvent("AllDayEvent"), 0) = 1 Then
                                        modEvent("EventStart") = toLocalTime(CDate(rDR("EventStart")), u.OverrideBlank(modEvent("TimeZoneIndex"), 0))
                                        modEvent("EventEnd") = toLocalTime(CDate(rDR("EventEnd")), u.OverrideBlank(modEvent("TimeZoneIndex"), 0))
                                        adjustAllDayDST(modEvent)

                                        ' On the today screen an all-day occurrence is kept only
                                        ' when it covers the whole requested window.
                                        If todayScreen Then
                                            If modEvent("EventStart") <= toLocalTime(startDate, timeZoneIndex) And _
                                               modEvent("EventEnd") >= toLocalTime(endDate, timeZoneIndex) Then
                                                'keep even
                                            Else
                                                ' Jumps to the label just before Next, which skips
                                                ' the rest of the work for this occurrence.
                                                GoTo SkipToNextEventInLoop
                                            End If
                                        End If
                                    Else
                                        modEvent("EventStart") = toLocalTime(CDate(rDR("EventStart")), timeZoneIndex)
                                        modEvent("EventEnd") = toLocalTime(CDate(rDR("EventEnd")), timeZoneIndex)
                                    End If
                                    modEvent("DateCreated") = toLocalTime(modEvent("DateCreated"), timeZoneIndex)
                                    ' The occurrence's own local times are also kept as
                                    ' RecurringEventStart and RecurringEventEnd.
                                    modEvent("RecurringEventStart") = modEvent("EventStart")
                                    modEvent("RecurringEventEnd") = modEvent("EventEnd")

                                    ' Reminder minutes not found in reminderDD give an empty
                                    ' label.
                                    modEvent("ReminderLabel") = getReminderLabel(u.OverrideBlank(modEvent("ReminderTime"), 0))
                                    modEvent("MobileRecurrence") = getMobileRecurrenceSetting(modEvent)

                                    ' With security checks on, the level comes from the matching
                                    ' display calendar's CanAdd; otherwise from the row's CanEdit
                                    ' and CanView, giving 2, 1 or 0.
                                    If checkDisplayCalendarSecurity And folderKey > 0 Then
                                        modEvent("editLevel") = setEditLevel(displayCalendars, folderKey)
                                    Else
                                        If u.OverrideNull(dr("CanEdit"), 0) > 0 Then
                                            modEvent("editLevel") = 2
                                        Else
                                            If u.OverrideNull(dr("CanView"), 0) > 0 Then
                                                modEvent("editLevel") = 1
                                            Else
                                                modEvent("editLevel") = 0
                                            End If
                                        End If
                                    End If

                                    ' A private meeting seen by someone who is neither organizer
                                    ' nor attendee has its subject replaced and is capped at view
                                    ' level.
                                    If u.OverrideNull(dr("OrganizerKey"), 0) <> userKey And _
                                        (u.OverrideNull(dr("Private"), 0) = 1 And u.OverrideNull(dr("IsAttendee"), 0) = 0) Then
                                        modEvent("Subject") = "Private Meeting"
                                        modEvent("editLevel") = Math.Min(modEvent("editLevel"), 1)
                                    End If

                                    ' Formatted addresses swap line breaks for "<br>" for HTML
                                    ' display; the link address joins the company parts with "+".
                                    If includeAddresses Then
                                        modEvent("CompanyFormattedAddress") = u.FormatAddress(modEvent("CompanyAddress1"), modEvent("CompanyAddress2"), modEvent("CompanyAddress3"), modEvent("CompanyCity"), modEvent("CompanyState"), modEvent("CompanyPostalCode"), modEvent("CompanyCountry")).Replace(vbCrLf, "<br>")
                                        modEvent("ContactFormattedAddress") = u.FormatAddress(modEvent("ContactAddress1"), modEvent("ContactAddress2"), modEvent("ContactAddress3"), modEvent("ContactCity"), modEvent("ContactState"), modEvent("ContactPostalCode"), modEvent("ContactCountry")).Replace(vbCrLf, "<br>")
                                        modEvent("CompanyLinkAddress") = u.OverrideBlank(modEvent("CompanyAddress1")) & "+" & u.OverrideBlank(modEvent("CompanyAddress2")) & "+" & u.OverrideBlank(modEvent("CompanyAddress3")) & "+" & u.OverrideBlank(modEvent("CompanyCity")) & "+" & u.OverrideBlank(modEvent("CompanyState")) & "+" & u.OverrideBlank(modEvent("CompanyPostalCode")) & "+" & u.OverrideBlank(modEvent("CompanyCountry"))
                                    End If

                                    modEvent("SendNotification") = sendNotification

                                    ' Items left at edit level 0 are dropped unless
                                    ' includeNoUserAccess or blockOutOnly is set.
                                    If includeNoUserAccess Or blockOutOnly Or modEvent("editLevel") >= 1 Then
                                        calendarEvents.Add(calendarItem)
                                    End If
SkipToNextEventInLoop:
                                Next
                                ' Called after each expanded series, before the same Recurrence
                                ' object is used for the next master.
                                rc.Clear()
                            Else
                                'handle non recurring events
                                Dim calendarItem As New ASObject
                                calendarItem.Item("calendarKey") = calendarKey
                                calendarItem.Item("folderKey") = folderKey
                                calendarItem.Item("data") = u.getASObjectFromDataRow(dr.Row)
                                calendarItem.Item("type") = TYPE_EVENT

                                Dim modEvent As ASObject = calendarItem.Item("data")
                                ' Overlap test in UTC: a row ending at or after the window start
                                ' and starting at or before its end is kept, so a 08:00 to 09:30
                                ' event shows in a 09:00 to 17:00 window.
                                If modEvent("EventEnd") >= startDate And modEvent("EventStart") <= endDate Then
                                    ' The stored UTC times are kept in the DB fields before the
                                    ' display fields are made local.
                                    modEvent("DBEventStart") = modEvent("EventStart")
                                    modEvent("DBEventEnd") = modEvent("EventEnd")

                                    If u.OverrideBlank(modEvent("AllDayEvent"), 0) = 1 Then
                                        modEvent("EventStart") = toLocalTime(modEvent("EventStart"), u.OverrideBlank(modEvent("TimeZoneIndex"), 0))
                                        modEvent("EventEnd") = toLocalTime(modEvent("EventEnd"), u.OverrideBlank(modEvent("TimeZoneIndex"), 0))
                                        adjustAllDayDST(modEvent)

                                        If todayScreen Then
                                            If modEvent("EventStart") <= toLocalTime(startDate, timeZoneIndex) And _
                                               modEvent("EventEnd") >= toLocalTime(endDate, timeZoneIndex) Then
                                                'keep even
                                            Else
                                                GoTo SkipToNextEvent
                                            End If
                                        End If
                                    Else
                                        ' Timed events are converted through the organizer's zone
                                        ' and then shifted by the zone difference on that date.
                                        modEvent("EventStart") = toLocalTime(modEvent("EventStart"), timeZoneIndex, u.OverrideBlank(modEvent("TimeZoneIndex"), 0))
                                        modEvent("EventEnd") = toLocalTime(modEvent("EventEnd"), timeZoneIndex, u.OverrideBlank(modEvent("TimeZoneIndex"), 0))
                                    End If

                                    modEvent("RecurringEventStart") = modEvent("EventStart")
                                    modEvent("RecurringEventEnd") = modEvent("EventEnd")

                                    ' Recurring rows shown unexpanded still get their recurrence
                                    ' description and pattern fields.
                                    If u.OverrideNull(dr("Recurring"), 0) = 1 Then
                                        setupRecurrence(modEvent)
                                    End If

                                    ' Turns a missing description into an empty string for
                                    ' non-recurring rows, which setupRecurrence never visits here.
                                    modEvent("RecurrenceDescription") = u.OverrideBlank(modEvent("RecurrenceDescription"))
                                    modEvent("ReminderLabel") = getReminderLabel(u.OverrideBlank(modEvent("ReminderTime"), 0))
                                    modEvent("MobileRecurrence") = getMobileRecurrenceSetting(modEvent)

                                    If checkDisplayCalendarSecurity And folderKey > 0 Then
                                        modEvent("editLevel") = setEditLevel(displayCalendars, folderKey)
                                    Else
                                        If u.OverrideNull(dr("CanEdit"), 0) > 0 Then
                                            modEvent("editLevel") = 2
                                        Else
                                            If u.OverrideNull(dr("CanView"), 0) > 0 Then
                                                modEvent("editLevel") = 1
                                            Else
                                                modEvent("editLevel") = 0
                                            End If
                                        End If
                                    End If

                                    If u.OverrideNull(dr("OrganizerKey"), 0) <> userKey And _
                                        (u.OverrideNull(dr("Private"), 0) = 1 And u.OverrideNull(dr("IsAttendee"), 0) = 0) Then
                                        modEvent("Subject") = "Private Meeting"
                                        modEvent("editLevel") = Math.Min(modEvent("editLevel"), 1)
                                    End If

                                    If includeAddresses Then
                                        modEvent("CompanyFormattedAddress") = u.FormatAddress(dr.Row("CompanyAddress1"), dr.Row("CompanyAddress2"), dr.Row("CompanyAddress3"), dr.Row("CompanyCity"), dr.Row("CompanyState"), dr.Row("CompanyPostalCode"), dr.Row("CompanyCountry")).Replace(vbCrLf, "<br>")
                                        modEvent("ContactFormattedAddress") = u.FormatAddress(dr.Row("ContactAddress1"), dr.Row("ContactAddress2"), dr.Row("ContactAddress3"), dr.Row("ContactCity"), dr.Row("ContactState"), dr.Row("ContactPostalCode"), dr.Row("ContactCountry")).Replace(vbCrLf, "<br>")
                                        modEvent("CompanyLinkAddress") = u.OverrideBlank(modEvent("CompanyAddress1")) & "+" & u.OverrideBlank(modEvent("CompanyAddress2")) & "+" & u.OverrideBlank(modEvent("CompanyAddress3")) & "+" & u.OverrideBlank(modEvent("CompanyCity")) & "+" & u.OverrideBlank(modEvent("CompanyState")) & "+" & u.OverrideBlank(modEvent("CompanyPostalCode")) & "+" & u.OverrideBlank(modEvent("CompanyCountry"))
                                    End If

                                    modEvent("SendNotification") = sendNotification

                                    ' Same visibility rule as the expanded path: level 0 items
                                    ' drop unless an override flag is set.
                                    If (includeNoUserAccess Or blockOutOnly) Or modEvent("editLevel") >= 1 Then calendarEvents.Add(calendarItem)
                                End If
SkipToNextEvent:
                            End If
                        End If
                    End If
                End If
            Next
            ' Folders with no visible item are left out of the result entirely.
            thisDisplayCalendar("events") = calendarEvents.ToArray
            If calendarEvents.Count > 0 Then arr.Add(thisDisplayCalendar)
        Next

        ' Restores normal connection handling after the temp tables are no longer needed.
        d.AutoCloseConnection = True
        Return arr.ToArray
    End Function

    ''' <summary>
    ''' Snaps an all-day event's local end to one minute before a day boundary after a zone or
    ''' daylight shift. The remainder of the span in minutes decides: 1439 is left alone, below 1380
    ''' rounds down to the previous boundary, and 1380 to 1438 rounds up. A span of 1438 becomes
    ''' 1439; a span of 1499 becomes 1439; a span of 2938 becomes 2879.
    ''' </summary>
    Private Sub adjustAllDayDST(ByVal eventData As ASObject)
        'to fix daylight savings end time button bug above midnight
        Dim eventStart As Date = eventData("EventStart")

        Dim minutes As Integer = DateDiff(DateInterval.Minute, eventStart, eventData("EventEnd")) Mod 1440
        Dim days As Integer = DateDiff(DateInterval.Minute, eventStart, eventData("EventEnd")) \ 1440


        If minutes = 1439 Then
            Exit Sub
        ElseIf minutes < 1380 Then  '1380 is 11PM
            ' For a span under one day with remainder below 1380 this lands before the start,
            ' which the check below catches.
            eventData("EventEnd") = eventStart.AddMinutes((days * 1440) - 1)
        Else
            eventData("EventEnd") = eventStart.AddMinutes(((days + 1) * 1440) - 1)
        End If

        ' Guards against an end before the start, falling back to a single full day.
        If eventData("EventEnd") < eventData("EventStart") Then
            eventData("EventEnd") = eventStart.AddMinutes(1439)
        End If

    End Sub

    ''' <summary>
    ''' Builds rights for this user on the given event and, when given, folder.
    ''' </summary>
    Public Function getEventRights(ByVal calendarKey As Int64, Optional ByVal folderKey As Int64 = 0) As EventRights
        Return New EventRights(calendarKey, userKey, folderKey)
    End Function

    ''' <summary>
    ''' Builds the data for a new, unsaved event owned by organizerKey (this user when 0): busy,
    ''' blocked out on the schedule, the given reminder, the organizer's default folder and zone, an
    ''' optional start rounded up in UTC with a 30-minute length, and an attendee list holding only
    ''' the organizer.
    ''' </summary>
    Public Function newEvent(Optional ByVal organizerKey As Int64 = 0, Optional ByVal defaultTimeToNow As Boolean = True, Optional ByVal roundToMinute As Integer = 15, Optional ByVal reminderTime As Integer = 30) As ASObject
        If organizerKey = 0 Then organizerKey = userKey

        With ro
            .clearParams()
            .addParam("newEvent", True)
        End With

        ' Called with newEvent set only to obtain the manageList table placed in otherLists.
        Dim o As ASObject = calMgr.getEvent(ro)
        Dim eventData As New ASObject
        eventData("CompanyKey") = companyKey
        ' A new event is always fully editable by its creator.
        eventData("editLevel") = 2
        eventData("ShowTimeAs") = 3
        eventData("BlockOutOnSchedule") = 1
        eventData("ReminderTime") = reminderTime
        eventData("ReminderLabel") = getReminderLabel(reminderTime)
        eventData("OrganizerKey") = organizerKey
        Dim fncs As New Functions
        ' Organizer name, default folder and zone come from the organizer's user row; when no row
        ' is found these fields stay unset and the zone falls back to 35 below.
        Dim drOrganizer As DataRow = fncs.GetUserRow(organizerKey)
        If Not drOrganizer Is Nothing Then
            eventData.Item("OrganizerName") = u.OverrideNull(drOrganizer("UserName"))
            eventData.Item("ActualFolderKey") = u.OverrideNull(drOrganizer("DefaultCMFolderKey"), 0)
            eventData.Item("ActualFolderName") = u.OverrideNull(drOrganizer("DefaultCalendarName"))
            eventData.Item("TimeZoneIndex") = u.OverrideNull(drOrganizer("TimeZoneIndex"), 35)
        End If
        Dim defaultTimeZoneIndex As Integer = u.OverrideBlank(eventData("TimeZoneIndex"), 35)
        If defaultTimeToNow Then
            'round up to the next multiple of roundToMinute
            Dim dteEventStart As Date = Now.ToUniversalTime
            Dim modminutes As Integer = dteEventStart.Minute Mod roundToMinute
            If modminutes > 0 Then dteEventStart = dteEventStart.AddMinutes(roundToMinute - modminutes)

            eventData("EventStart") = dteEventStart
            eventData("EventEnd") = dteEventStart.AddMinutes(30)

            ' Passing the same index twice skips the organizer shift, so this is a plain UTC to
            ' organizer-zone conversion.
            eventData("EventStart") = toLocalTime(eventData("EventStart"), defaultTimeZoneIndex, defaultTimeZoneIndex)
            eventData("EventEnd") = toLocalTime(eventData("EventEnd"), defaultTimeZoneIndex, defaultTimeZoneIndex)
            ' Duration in minutes from the local times; 30 unless a daylight change falls inside
            ' the half hour.
            eventData("Duration") = DateDiff(DateInterval.Minute, CDate(eventData("EventStart")), CDate(eventData("EventEnd")), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        End If


        Dim otherLists As New ASObject()
        eventData("otherLists") = otherLists
        otherLists("manageList") = u.getArrayFromDataTable(o, "manageList")

        Dim attendee As ASObject
        Dim attendees As New ArrayList
        attendee = New ASObject
        attendee("EntityKey") = organizerKey
        attendee("Entity") = "Organizer"
        ' The organizer starts with status 2, will attend.
        attendee("Status") = 2
        attendees.Add(attendee)

        otherLists("attendees") = attendees.ToArray

        Return eventData
    End Function

    ''' <summary>
    ''' Loads one event, optionally overlays values from a calendar update log, then adds recurrence
    ''' text, reminder label, addresses, local times, duration and the manager's rights fields.
    ''' Returns Nothing when the event does not exist. With abbreviated False it also returns
    ''' attachments, attendees, folders and links in otherLists.
    ''' </summary>
    Public Function getEvent(ByVal calendarKey As Int64, Optional ByVal includeAddresses As Boolean = True, Optional ByVal abbreviated As Boolean = True, Optional ByVal calendarUpdateLogKey As Int64 = 0) As ASObject
        With ro
            .clearParams()
            .addParam("calendarKey", calendarKey)
            .addParam("abbreviated", abbreviated)
        End With
        Dim o As ASObject = calMgr.getEvent(ro)
        ' The first row of the response is the event; the table named "table" holds the company
        ' and contact addresses.
        Dim eventData As ASObject = u.getASObjectFromFirstRow(o)
        Dim drAddresses As DataRow = u.getDataRow(o, "table")

        Dim arrAttendees As Array = Nothing
        If Not eventData Is Nothing Then
            ' A positive log key merges the logged detail into the loaded event and reads the
            ' logged attendee list, which replaces the current attendees in otherLists below.
            If calendarUpdateLogKey > 0 Then
                'get any overrides if from a calendar update log
                Dim d As New DAL
                d.RemoveParameters()
                d.AddParameter("@CalendarUpdateLogKey", calendarUpdateLogKey)
                Dim returnObject As ASObject = d.ExecuteASObject("sptCalendarUpdateLogGetDetail")
                u.mergeASObjects(returnObject, eventData)

                'get attendees from log if different from current attendee table
                d.RemoveParameters()
                d.AddParameter("@CalendarUpdateLogKey", calendarUpdateLogKey)
                arrAttendees = u.getArrayFromDataTable(d.ExecuteDataTable("spCalendarManagerGetEventAttendeesFromLog"))
            End If
        End If

        If eventData Is Nothing Then Return Nothing

        ' Modified occurrences, with ParentKey set, also get their series description.
        If u.OverrideBlank(eventData("Recurring"), 0) = 1 Or u.OverrideBlank(eventData("ParentKey"), 0) > 0 Then
            setupRecurrence(eventData)
        End If

        eventData("RecurrenceDescription") = u.OverrideBlank(eventData("RecurrenceDescription"))
        eventData("ReminderLabel") = getReminderLabel(u.OverrideBlank(eventData("ReminderTime"), 0))
        eventData("MobileRecurrence") = getMobileRecurrenceSetting(eventData)
        eventData("ActualFolderName") = u.OverrideBlank(o("actualFolderName"))

        If includeAddresses Then
            eventData("ContactCompanyName") = eventData("CompanyName")
            If Not drAddresses Is Nothing Then
                eventData("CompanyFormattedAddress") = u.OverrideBlank(u.FormatAddress(u.OverrideNull(drAddresses("CompanyAddress1")), u.OverrideNull(drAddresses("CompanyAddress2")), u.OverrideNull(drAddresses("CompanyAddress3")), u.OverrideNull(drAddresses("CompanyCity")), u.OverrideNull(drAddresses("CompanyState")), u.OverrideNull(drAddresses("CompanyPostalCode")), u.OverrideNull(drAddresses("CompanyCountry"))), "").Replace(vbCrLf, "<br>")
                eventData("ContactFormattedAddress") = u.OverrideBlank(u.FormatAddress(u.OverrideNull(drAddresses("Address1")), u.OverrideNull(drAddresses("Address2")), u.OverrideNull(drAddresses("Address3")), u.OverrideNull(drAddresses("City")), u.OverrideNull(drAddresses("State")), u.OverrideNull(drAddresses("PostalCode")), u.OverrideNull(drAddresses("Country"))), "").Replace(vbCrLf, "<br>")
            End If
            eventData("CompanyLinkAddress") = u.OverrideBlank(eventData("CompanyAddress1")) & "+" & u.OverrideBlank(eventData("CompanyAddress2")) & "+" & u.OverrideBlank(eventData("CompanyAddress3")) & "+" & u.OverrideBlank(eventData("CompanyCity")) & "+" & u.OverrideBlank(eventData("CompanyState")) & "+" & u.OverrideBlank(eventData("CompanyPostalCode")) & "+" & u.OverrideBlank(eventData("CompanyCountry"))
            eventData("ContactUserName") = eventData("ContactName")
            eventData("ContactPhone1") = eventData("Phone1")
        End If

        ' Events without a start keep their fields as loaded, with no DB copies and no Duration.
        If Not eventData("EventStart") Is Nothing Then
            ' DB fields keep the stored UTC times before the display fields are made local.
            eventData("DBEventStart") = eventData("EventStart")
            eventData("DBEventEnd") = eventData("EventEnd")

            Dim eventTimeZone As Integer = u.OverrideBlank(eventData("TimeZoneIndex"), 0)

            ' An all-day event from another zone is shown in its own zone so its days stay the
            ' same; otherwise times go to the user's zone through the organizer's zone shift.
            If eventData("AllDayEvent") = 1 And Not timeZoneIndex = eventTimeZone Then 'object as integer does not play with double ==
                eventData("EventStart") = toLocalTime(eventData("EventStart"), eventTimeZone)
                eventData("EventEnd") = toLocalTime(eventData("EventEnd"), eventTimeZone)
            Else
                eventData("EventStart") = toLocalTime(eventData("EventStart"), timeZoneIndex, eventTimeZone)
                eventData("EventEnd") = toLocalTime(eventData("EventEnd"), timeZoneIndex, eventTimeZone)
            End If

            If eventData("AllDayEvent") = 1 Then
                adjustAllDayDST(eventData)
            End If

            ' Duration is measured after the all-day adjustment, so an all-day event gives a
            ' multiple of 1440 less one minute.
            eventData("Duration") = DateDiff(DateInterval.Minute, CDate(eventData("EventStart")), CDate(eventData("EventEnd")), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        End If


        eventData("SendNotification") = sendNotification
        ' Edit level, public flag and the user's own folder come from the manager's response
        ' rather than from the event row.
        eventData("editLevel") = o("editLevel")
        eventData("IsPublic") = u.DBBoolValue(u.OverrideBlank(o("isPublic"), False))
        eventData("UserCMFolderKey") = o("userCMFolderKey")
        eventData("UserFolderName") = o("userFolderName")

        If Not abbreviated Then
            Dim otherLists As New ASObject()
            eventData("otherLists") = otherLists
            otherLists("attachments") = u.getArrayFromDataTable(o, "attachments")
            ' IIf evaluates both branches, so the attendees table is always read even when logged
            ' attendees replace it.
            otherLists("attendees") = IIf(Not arrAttendees Is Nothing, arrAttendees, u.getArrayFromDataTable(o, "attendees"))
            otherLists("manageList") = u.getArrayFromDataTable(o, "manageList")
            otherLists("organizerCalendars") = u.getArrayFromDataTable(o, "organizerCalendars")
            otherLists("links") = u.getArrayFromDataTable(o, "links")
            otherLists("userCalendars") = u.getArrayFromDataTable(o, "userCalendars")
        End If

        Return eventData
    End Function

    ''' <summary>
    ''' Returns the event's attendees as an array of ASObjects; any exception gives an empty array.
    ''' </summary>
    Public Function getAttendees(ByVal calendarKey As Int64) As Array
        Dim arr As Array
        Try
            ro.clearParams()
            ro.addParam("calendarKey", calendarKey)
            Dim o As ASObject = calMgr.getAttendees(ro)
            arr = RemoteObjectRequest.getArrayFromDataTable(RemoteObjectRequest.getDataTable(o), False)
        Catch ex As Exception
            arr = (New ArrayList).ToArray
        End Try

        Return arr
    End Function

    ''' <summary>
    ''' True when userKey appears as organizer or attendee in the list; other entity kinds never
    ''' match.
    ''' </summary>
    Public Function isAttendee(ByVal userKey As Int64, ByVal attendees As Array) As Boolean
        Dim entity As String

        For i As Integer = 0 To attendees.Length - 1
            entity = u.OverrideBlank(attendees(i)("Entity"))
            If entity = "Organizer" Or entity = "Attendee" Then
                If u.OverrideBlank(attendees(i)("EntityKey"), 0) = userKey Then Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Loads the event's attendees and checks them; an unknown event gives an empty list and
    ''' therefore False.
    ''' </summary>
    Public Function isAttendee(ByVal calendarKey As Int64, ByVal userKey As Int64) As Boolean
        Dim attendees As Array = getAttendees(calendarKey)
        Return isAttendee(userKey, attendees)
    End Function

    ''' <summary>
    ''' True only when the meeting uses approval, the user is its approver or backup approver, and
    ''' ApprovalStatus is 2.
    ''' </summary>
    Public Function isApprover(ByVal userKey As Int64, ByVal meeting As ASObject) As Boolean
        If u.OverrideBlank(meeting("UseApproval"), 0) = 0 Then
            Return False
        Else
            If u.OverrideBlank(meeting("CalendarApprover"), 0) = userKey Then
                Return u.OverrideBlank(meeting("ApprovalStatus"), 0) = 2
            Else
                If u.OverrideBlank(meeting("BackupApprover"), 0) = userKey Then
                    Return u.OverrideBlank(meeting("ApprovalStatus"), 0) = 2
                Else
                    Return False
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Lists attachments stored for the calendar event through the attachment stored procedure.
    ''' </summary>
    Public Function getAttachments(ByVal calendarKey As Int64) As Array
        Dim d As New DAL

        d.RemoveParameters()
        d.AddParameter("@AssociatedEntity", "Calendar")
        d.AddParameter("@EntityKey", calendarKey)

        Return RemoteObjectRequest.getArrayFromDataTable(d.ExecuteDataTable("sptAttachmentGetEntityList"), False)
    End Function

    ''' <summary>
    ''' For an existing event, first finds its folder (the event's own public folder, otherwise the
    ''' smallest organizer attendee folder) and then loads folder name, contact, type and display
    ''' fields. For calendarKey 0 or less it returns defaults for a new meeting in the user's
    ''' default calendar.
    ''' </summary>
    Public Function getMeetingDetails(ByVal calendarKey As Int64) As ASObject
        Dim d As New DAL
        Dim folderKey As Int64, sql As String

        If calendarKey > 0 Then
            sql = "SELECT " & _
            "CASE " & _
            "    WHEN c.CMFolderKey IS NOT NULL THEN c.CMFolderKey " & _
            "    ELSE " & _
            "      (SELECT MIN(cca.CMFolderKey)  " & _
            "       FROM tCalendarAttendee cca (nolock)   " & _
            "       WHERE c.CalendarKey = cca.CalendarKey   " & _
            "       AND  cca.Entity = 'Organizer') " & _
            "    END AS ActualFolderKey " & _
            "FROM tCalendar c (nolock) " & _
            "WHERE c.CalendarKey = " & calendarKey

            d.RemoveParameters()
            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
            ' When the event row is missing, folderKey stays 0 and the second query still runs.
            If d.Populated Then folderKey = u.OverrideNull(dr("ActualFolderKey"), 0)

            ' IsPublic is 1 when the event row itself names a folder.
            sql = "SELECT " & folderKey & " AS ActualFolderKey,   " & _
                "(SELECT f.FolderName  " & _
                " FROM tCMFolder f (nolock)  " & _
                " WHERE f.CMFolderKey = " & folderKey & ") AS ActualFolderName, " & _
                "c.ContactCompanyKey, " & _
                "co.CompanyName AS ContactCompanyName, " & _
                "c.ContactUserKey, " & _
                "con.UserName AS ContactName, " & _
                "c.ShowTimeAs, " & _
                "c.BlockOutOnSchedule, " & _
                "c.Private, " & _
                "c.CalendarTypeKey,  " & _
                "ct.TypeName,  " & _
                "l.Subject AS OpportunitySubject, " & _
                "CASE WHEN c.CMFolderKey IS NOT NULL THEN 1 ELSE 0 END AS IsPublic " & _
            "FROM	tCalendar c (nolock) " & _
                "LEFT JOIN tCompany co (nolock) ON c.ContactCompanyKey = co.CompanyKey " & _
                "LEFT JOIN vUserName con (nolock) ON c.ContactUserKey = con.UserKey " & _
                "LEFT JOIN tLead l (nolock) ON c.ContactLeadKey = l.LeadKey " & _
                "LEFT JOIN tCalendarType ct (nolock) ON c.CalendarTypeKey = ct.CalendarTypeKey " & _
            "WHERE c.CalendarKey = " & calendarKey

            d.RemoveParameters()
            Return u.getASObjectFromDataRow(d.ExecuteDataRow(CommandType.Text, sql))
        Else
            ' New meetings go to the user's default calendar, busy and blocked out, with this user
            ' as organizer.
            Dim userCalendarKey As Int64 = calMgr.getUserDefaultCalendar(userKey)
            sql = "SELECT " & userCalendarKey & " AS ActualFolderKey, " & _
                "FolderName AS ActualFolderName, " & _
                "3 AS ShowTimeAs, " & _
                "1 AS BlockOutOnSchedule, " & _
                companyKey & " AS CompanyKey, " & _
                userKey & " AS OrganizerKey " & _
            "FROM tCMFolder (nolock) WHERE CMFolderKey = " & userCalendarKey
            d.RemoveParameters()
            Return u.getASObjectFromDataRow(d.ExecuteDataRow(CommandType.Text, sql))
        End If
    End Function

    ''' <summary>
    ''' Writes an English recurrence summary to RecurrenceDescription and sets the pattern fields an
    ''' editor needs. Examples: DAILY Interval 2 gives "Occurs every 2 days"; WEEKLY Interval 0 with
    ''' Mo and We gives "Occurs every Monday and Wednesday"; MONTHLY ByMonthDay 15 Interval 1 gives
    ''' "Occurs every day 15 of every month"; YEARLY ByMonth 3 ByMonthDay 4 gives "Occurs every
    ''' March 4". Events neither recurring nor modified get "No recurrence".
    ''' </summary>
    Public Sub setupRecurrence(ByRef eventData As ASObject)
        Dim recurrentce As String = ""
        Dim interval As Integer = u.OverrideBlank(eventData("Interval"), 0)

        If u.OverrideBlank(eventData("Recurring"), 0) = 1 Or u.OverrideBlank(eventData("ParentKey"), 0) > 0 Then
            recurrentce = "Occurs"
            eventData("Freq") = u.OverrideBlank(eventData("Freq"))
            ' A missing Interval is written back as 0 so later readers see a number.
            eventData("Interval") = interval
            Select Case u.OverrideBlank(eventData("Freq"))
                Case FREQ_DAILY
                    recurrentce &= " every"
                    ' Daily with Interval 0 means every weekday rather than every n days.
                    If interval > 0 Then
                        eventData("DayPattern") = DAILY_DAY_PATTERN_DAY_NUMBER
                        If interval = 1 Then
                            recurrentce &= " day"
                        Else
                            recurrentce &= " " & interval.ToString & " days"
                        End If

                    Else
                        eventData("DayPattern") = DAILY_DAY_PATTERN_WEEK_DAY
                        recurrentce &= " weekday"
                    End If
                Case FREQ_WEEKLY
                    recurrentce &= " every"
                    ' Weekly Interval 0 is treated and stored as 1.
                    If interval = 0 Then
                        eventData("Interval") = 1
                        interval = 1
                    End If
                    ' An Interval of 1 adds no count, giving "every Monday".
                    If interval > 1 Then
                        recurrentce &= " " & interval.ToString & " weeks"
                    End If
                    recurrentce &= " " & setupDayString(eventData)
                Case FREQ_MONTHLY
                    ' A positive ByMonthDay selects the fixed-day pattern and fills IntervalA;
                    ' otherwise the week pattern fills IntervalB and DaysOption.
                    If u.OverrideBlank(eventData("ByMonthDay"), 0) > 0 Then
                        eventData("MonthPattern") = MONTHLY_MONTH_PATTERN_DAY
                        eventData("IntervalA") = interval
                        recurrentce &= " every day " & u.OverrideBlank(eventData("ByMonthDay"), 0).ToString & " of every"
                        If interval = 1 Then
                            recurrentce &= " month"
                        Else
                            recurrentce &= " " & interval.ToString & " months"
                        End If
                    Else
                        eventData("MonthPattern") = MONTHLY_MONTH_PATTERN_WEEK
                        eventData("IntervalB") = interval
                        setDaysOption(eventData)
                        recurrentce &= " the"
                        ' BySetPos values outside the week constants add no ordinal word.
                        Select Case u.OverrideBlank(eventData("BySetPos"), 0)
                            Case WEEK_FIRST
                                recurrentce &= " first"
                            Case WEEK_SECOND
                                recurrentce &= " second"
                            Case WEEK_THIRD
                                recurrentce &= " third"
                            Case WEEK_FOURTH
                                recurrentce &= " fourth"
                            Case WEEK_LAST
                                recurrentce &= " last"
                        End Select
                        Select Case u.OverrideBlank(eventData("DaysOption"), 0)
                            Case DAYS_OPTION_SUNDAY
                                recurrentce &= " Sunday"
                            Case DAYS_OPTION_MONDAY
                                recurrentce &= " Monday"
                            Case DAYS_OPTION_TUESDAY
                                recurrentce &= " Tuesday"
                            Case DAYS_OPTION_WEDNESDAY
                                recurrentce &= " Wednesday"
                            Case DAYS_OPTION_THURSDAY
                                recurrentce &= " Thursday"
                            Case DAYS_OPTION_FRIDAY
                                recurrentce &= " Friday"
                            Case DAYS_OPTION_SATURDAY
                                recurrentce &= " Saturday"
                            Case DAYS_OPTION_WEEKDAY
                                recurrentce &= " weekday"
                            Case DAYS_OPTION_WEEKEND_DAY
                                recurrentce &= " weekend day"
                        End Select
                        recurrentce &= " of every"
                        If interval = 1 Then
                            recurrentce &= " month"
                        Else
                            recurrentce &= " " & interval.ToString & " months"
                        End If
                    End If
                Case FREQ_YEARLY
                    If u.OverrideBlank(eventData("ByMonthDay"), 0) > 0 Then
                        eventData("YearPattern") = YEARLY_YEAR_PATTERN_DATE
                        eventData("ByMonthA") = u.OverrideBlank(eventData("ByMonth"), 0)
                        eventData("ByMonthDay") = u.OverrideBlank(eventData("ByMonthDay"), 0)
                        ' MonthName needs ByMonth from 1 to 12; a missing ByMonth becomes 0, which
                        ' MonthName rejects with an exception.
                        recurrentce &= " every " & MonthName(u.OverrideBlank(eventData("ByMonth"), 0)) & " " & u.OverrideBlank(eventData("ByMonthDay"), 0)
                    Else
                        eventData("YearPattern") = YEARLY_YEAR_PATTERN_WEEK
                        eventData("ByMonthB") = u.OverrideBlank(eventData("ByMonth"), 0)
                        eventData("BySetPos") = u.OverrideBlank(eventData("BySetPos"), 0)
                        setDaysOption(eventData)
                        recurrentce &= " the"
                        Select Case u.OverrideBlank(eventData("BySetPos"), 0)
                            Case WEEK_FIRST
                                recurrentce &= " first"
                            Case WEEK_SECOND
                                recurrentce &= " second"
                            Case WEEK_THIRD
                                recurrentce &= " third"
                            Case WEEK_FOURTH
                                recurrentce &= " fourth"
                            Case WEEK_LAST
                                recurrentce &= " last"
                        End Select
                        Select Case u.OverrideBlank(eventData("DaysOption"), 0)
                            Case DAYS_OPTION_SUNDAY
                                recurrentce &= " Sunday"
                            Case DAYS_OPTION_MONDAY
                                recurrentce &= " Monday"
                            Case DAYS_OPTION_TUESDAY
                                recurrentce &= " Tuesday"
                            Case DAYS_OPTION_WEDNESDAY
                                recurrentce &= " Wednesday"
                            Case DAYS_OPTION_THURSDAY
                                recurrentce &= " Thursday"
                            Case DAYS_OPTION_FRIDAY
                                recurrentce &= " Friday"
                            Case DAYS_OPTION_SATURDAY
                                recurrentce &= " Saturday"
                            Case DAYS_OPTION_WEEKDAY
                                recurrentce &= " weekday"
                            Case DAYS_OPTION_WEEKEND_DAY
                                recurrentce &= " weekend day"
                        End Select
                        recurrentce &= " of " & MonthName(u.OverrideBlank(eventData("ByMonth"), 0))
                    End If
            End Select

            ' NoEndDate and unknown end types add nothing; a count of 1 reads "for 1 occurrence"
            ' and 3 reads "for 3 occurrences".
            Select Case u.OverrideBlank(eventData("RecurringEndType"))
                Case END_TYPE_OCCURRENCE
                    recurrentce &= " for " & u.OverrideBlank(eventData("RecurringCount"), 0)
                    recurrentce &= " occurrence"
                    If u.OverrideBlank(eventData("RecurringCount"), 0) > 1 Then recurrentce &= "s"
                Case END_TYPE_DATE
                    If Not eventData("RecurringEndDate") Is Nothing Then
                        ' The end date is formatted by u.ToLocalDate before it is appended.
                        recurrentce &= " until " & u.ToLocalDate(eventData("RecurringEndDate"))
                    End If
            End Select

            ' Modified occurrences keep their series text with this suffix added.
            If u.OverrideBlank(eventData("ParentKey"), 0) > 0 Then recurrentce &= " (modified occurrence)"
        End If

        If recurrentce.Length = 0 Then
            eventData("RecurrenceDescription") = "No recurrence"
        Else
            eventData("RecurrenceDescription") = recurrentce
        End If

    End Sub

    ''' <summary>
    ''' Gives 2 when the first matching display calendar that has data allows adding, 1 when it does
    ''' not, and 0 when no matching entry has data.
    ''' </summary>
    Private Function setEditLevel(ByVal displayCalendars As Array, ByVal folderKey As Int64) As Int16
        For Each folder As ASObject In displayCalendars
            If u.OverrideBlank(folder("folderKey"), 0) = folderKey Then
                Dim data As ASObject = folder("data")
                If Not data Is Nothing Then
                    If u.OverrideBlank(data("CanAdd"), 0) = 1 Then
                        Return 2
                    Else
                        Return 1
                    End If
                End If
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Lists the set days Sunday to Saturday and puts "and" before the last; Mo, We and Fr give
    ''' "Monday, Wednesday and Friday", a single day stays as it is, and no days give "".
    ''' </summary>
    Private Function setupDayString(ByRef eventData As ASObject) As String
        Dim arr As New ArrayList
        If u.OverrideBlank(eventData("Su"), 0) = 1 Then arr.Add("Sunday")
        If u.OverrideBlank(eventData("Mo"), 0) = 1 Then arr.Add("Monday")
        If u.OverrideBlank(eventData("Tu"), 0) = 1 Then arr.Add("Tuesday")
        If u.OverrideBlank(eventData("We"), 0) = 1 Then arr.Add("Wednesday")
        If u.OverrideBlank(eventData("Th"), 0) = 1 Then arr.Add("Thursday")
        If u.OverrideBlank(eventData("Fr"), 0) = 1 Then arr.Add("Friday")
        If u.OverrideBlank(eventData("Sa"), 0) = 1 Then arr.Add("Saturday")
        Dim s As String = Join(arr.ToArray, ", ")
        Dim commaIndex As Integer = s.LastIndexOf(",")
        ' Skips the comma and its following space when splicing in " and ".
        If commaIndex >= 0 Then s = s.Substring(0, commaIndex) & " and " & s.Substring(commaIndex + 2)

        Return s
    End Function

    ''' <summary>
    ''' All five weekdays set give WEEKDAY whatever the weekend flags, Saturday and Sunday together
    ''' give WEEKEND_DAY, and otherwise the last set day in Sunday to Saturday order wins, so Monday
    ''' and Thursday give Thursday. With no day set, DaysOption is left as it was.
    ''' </summary>
    Private Sub setDaysOption(ByRef eventData As ASObject)
        If u.OverrideBlank(eventData("Mo"), 0) = 1 And u.OverrideBlank(eventData("Tu"), 0) = 1 And u.OverrideBlank(eventData("We"), 0) = 1 And u.OverrideBlank(eventData("Th"), 0) = 1 And u.OverrideBlank(eventData("Fr"), 0) = 1 Then
            eventData("DaysOption") = DAYS_OPTION_WEEKDAY
            Exit Sub
        End If
        If u.OverrideBlank(eventData("Sa"), 0) = 1 And u.OverrideBlank(eventData("Su"), 0) = 1 Then
            eventData("DaysOption") = DAYS_OPTION_WEEKEND_DAY
            Exit Sub
        End If
        If u.OverrideBlank(eventData("Su"), 0) = 1 Then eventData("DaysOption") = DAYS_OPTION_SUNDAY
        If u.OverrideBlank(eventData("Mo"), 0) = 1 Then eventData("DaysOption") = DAYS_OPTION_MONDAY
        If u.OverrideBlank(eventData("Tu"), 0) = 1 Then eventData("DaysOption") = DAYS_OPTION_TUESDAY
        If u.OverrideBlank(eventData("We"), 0) = 1 Then eventData("DaysOption") = DAYS_OPTION_WEDNESDAY
        If u.OverrideBlank(eventData("Th"), 0) = 1 Then eventData("DaysOption") = DAYS_OPTION_THURSDAY
        If u.OverrideBlank(eventData("Fr"), 0) = 1 Then eventData("DaysOption") = DAYS_OPTION_FRIDAY
        If u.OverrideBlank(eventData("Sa"), 0) = 1 Then eventData("DaysOption") = DAYS_OPTION_SATURDAY
    End Sub

    ''' <summary>
    ''' Passes the organizer and filters to the manager and returns its response unchanged.
    ''' </summary>
    Public Function getOrganizerCalendars(ByVal organizerKey As Int64, Optional ByVal includeUserCalendar As Boolean = True, Optional ByVal calendarKey As Int64 = 0, Optional ByVal allowPullCalendars As Boolean = True) As ASObject
        ro.clearParams()
        ro.addParam("organizerKey", organizerKey)
        ro.addParam("includeUserCalendar", includeUserCalendar)
        ro.addParam("calendarKey", calendarKey)
        ro.addParam("allowPullCalendars", allowPullCalendars)
        Return calMgr.getOrganizerCalendars(ro)
    End Function

    Public Function getUserCalendars() As Array
        Return u.getArrayFromDataTable(calMgr.getUserCalendars)
    End Function

    ''' <summary>
    ''' Files the event under the given folder for this user through the stored procedure, tagged
    ''' with the logging application.
    ''' </summary>
    Public Sub updateUserCalendar(ByVal calendarKey As Int64, ByVal userFolderKey As Int64)
        Dim d As New DAL

        d.RemoveParameters()
        d.AddParameter("@CalendarKey", calendarKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CMFolderKey", userFolderKey)
        d.AddParameter("@Application", loggingApplication)
        d.ExecNonQuery("spCalendarManagerUpdateUserFolder")
    End Sub

    ''' <summary>
    ''' Sends the current attendee list and the chosen groups; the returned "table" holds the
    ''' resulting users.
    ''' </summary>
    Public Function getDistributionGroupUsers(ByVal currentList As Array, ByVal selectedGroups As Array) As Array
        With ro
            .clearParams()
            .addParam("currentList", currentList)
            .addParam("selectedGroups", selectedGroups)
        End With
        Return RemoteObjectRequest.getArrayFromDataTable(calMgr.getDistributionGroupUsers(ro), "table", False)
    End Function

    ''' <summary>
    ''' Maps an event's rule to one of the simple mobile choices, or CUSTOM when the rule uses
    ''' anything beyond that choice. Non-recurring events and unknown Freq values give "". A missing
    ''' Interval counts as 1. For example DAILY with all five weekdays gives WEEKDAY, WEEKLY with
    ''' only Tuesday gives WEEKLY, and MONTHLY with BySetPos 2 and one day gives MONTHLYSPECIAL.
    ''' </summary>
    Private Function getMobileRecurrenceSetting(ByVal eventData As ASObject) As String
        Dim interval As Integer

        If u.OverrideBlank(eventData("Recurring"), 0) = 0 Then
            Return ""
        Else
            interval = u.OverrideBlank(eventData("Interval"), 1)
            ' Any repeat every 2 or more units is CUSTOM.
            If interval > 1 Then
                Return FREQ_CUSTOM
            Else
                Select Case u.OverrideBlank(eventData("Freq"))
                    Case FREQ_DAILY
                        If u.OverrideBlank(eventData("BySetPos"), 0) <> 0 Then Return FREQ_CUSTOM
                        If u.OverrideBlank(eventData("ByMonthDay"), 0) <> 0 Then Return FREQ_CUSTOM
                        If u.OverrideBlank(eventData("ByMonth"), 0) <> 0 Then Return FREQ_CUSTOM
                        If u.OverrideBlank(eventData("Su"), 0) <> 0 Then Return FREQ_CUSTOM
                        If u.OverrideBlank(eventData("Sa"), 0) <> 0 Then Return FREQ_CUSTOM
                        ' Daily with no weekday flags is plain DAILY; all five gives WEEKDAY; any
                        ' other mix is CUSTOM.
                        Dim sum As Integer = u.OverrideBlank(eventData("Mo"), 0) + u.OverrideBlank(eventData("Tu"), 0) + u.OverrideBlank(eventData("We"), 0) + u.OverrideBlank(eventData("Th"), 0) + u.OverrideBlank(eventData("Fr"), 0)
                        If sum = 5 Then
                            Return FREQ_WEEKDAY
                        ElseIf sum = 0 Then
                            Return FREQ_DAILY
                        Else
                            Return FREQ_CUSTOM
                        End If
                    Case FREQ_WEEKLY
                        If u.OverrideBlank(eventData("BySetPos"), 0) <> 0 Then Return FREQ_CUSTOM
                        If u.OverrideBlank(eventData("ByMonthDay"), 0) <> 0 Then Return FREQ_CUSTOM
                        If u.OverrideBlank(eventData("ByMonth"), 0) <> 0 Then Return FREQ_CUSTOM
                        Dim sum As Integer = u.OverrideBlank(eventData("Su"), 0) + u.OverrideBlank(eventData("Mo"), 0) + u.OverrideBlank(eventData("Tu"), 0) + u.OverrideBlank(eventData("We"), 0) + u.OverrideBlank(eventData("Th"), 0) + u.OverrideBlank(eventData("Fr"), 0) + u.OverrideBlank(eventData("Sa"), 0)
                        ' Weekly is simple only when exactly one day is set.
                        If sum = 1 Then
                            Return FREQ_WEEKLY
                        Else
                            Return FREQ_CUSTOM
                        End If
                    Case FREQ_MONTHLY
                        If u.OverrideBlank(eventData("ByMonth"), 0) <> 0 Then Return FREQ_CUSTOM
                        Dim sum As Integer = u.OverrideBlank(eventData("Su"), 0) + u.OverrideBlank(eventData("Mo"), 0) + u.OverrideBlank(eventData("Tu"), 0) + u.OverrideBlank(eventData("We"), 0) + u.OverrideBlank(eventData("Th"), 0) + u.OverrideBlank(eventData("Fr"), 0) + u.OverrideBlank(eventData("Sa"), 0)
                        ' Week-of-month needs a positive BySetPos and exactly one day, so BySetPos
                        ' -1 (last) falls to CUSTOM; day-of-month needs BySetPos 0 and no day
                        ' flags.
                        If u.OverrideBlank(eventData("BySetPos"), 0) > 0 And u.OverrideBlank(eventData("ByMonthDay"), 0) = 0 Then
                            If sum = 1 Then
                                Return FREQ_MONTHLY_SPECIAL
                            End If
                        Else
                            If u.OverrideBlank(eventData("BySetPos"), 0) = 0 And u.OverrideBlank(eventData("ByMonthDay"), 0) > 0 Then
                                If sum = 0 Then
                                    Return FREQ_MONTHLY
                                End If
                            End If
                        End If
                        Return FREQ_CUSTOM
                    Case FREQ_YEARLY
                        If u.OverrideBlank(eventData("BySetPos"), 0) <> 0 Then Return FREQ_CUSTOM
                        Dim sum As Integer = u.OverrideBlank(eventData("Su"), 0) + u.OverrideBlank(eventData("Mo"), 0) + u.OverrideBlank(eventData("Tu"), 0) + u.OverrideBlank(eventData("We"), 0) + u.OverrideBlank(eventData("Th"), 0) + u.OverrideBlank(eventData("Fr"), 0) + u.OverrideBlank(eventData("Sa"), 0)
                        If sum > 0 Then Return FREQ_CUSTOM
                        ' Yearly is simple only as a fixed month and day with no day flags.
                        If u.OverrideBlank(eventData("ByMonth"), 0) > 0 And u.OverrideBlank(eventData("ByMonthDay"), 0) > 0 Then
                            Return FREQ_YEARLY
                        Else
                            Return FREQ_CUSTOM
                        End If
                    Case Else
                        Return ""
                End Select
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns the first row of the company's "table" as an ASObject.
    ''' </summary>
    Public Function getCompanyData(ByVal contactCompanyKey As Int64) As ASObject
        ro.clearParams()
        ro.addParam("companyKey", contactCompanyKey)
        Return RemoteObjectRequest.getASObjectFromFirstRow(calMgr.getCompanyData(ro), "table", False)
    End Function

    ''' <summary>
    ''' Converts loaded UTC EventStart and EventEnd to display times by the same rule as getEvent
    ''' and recomputes Duration; it overwrites them in place, so it must run once per loaded event
    ''' and leaves the DB fields untouched.
    ''' </summary>
    Public Sub setLocalMeetingTime(ByVal eventData As ASObject)
        If Not eventData("EventStart") Is Nothing Then
            Dim eventTimeZone As Integer = u.OverrideBlank(eventData("TimeZoneIndex"), 0)
            If eventData("AllDayEvent") = 1 And Not timeZoneIndex = eventTimeZone Then 'object as integer does not play with double ==
                eventData("EventStart") = toLocalTime(eventData("EventStart"), eventTimeZone)
                eventData("EventEnd") = toLocalTime(eventData("EventEnd"), eventTimeZone)
            Else
                eventData("EventStart") = toLocalTime(eventData("EventStart"), timeZoneIndex, eventTimeZone)
                eventData("EventEnd") = toLocalTime(eventData("EventEnd"), timeZoneIndex, eventTimeZone)
            End If
            If eventData("AllDayEvent") = 1 Then adjustAllDayDST(eventData)
            eventData("Duration") = DateDiff(DateInterval.Minute, CDate(eventData("EventStart")), CDate(eventData("EventEnd")), FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)
        End If
    End Sub

    Public Function updateAttendance(ByVal calendarKey As Int64, ByVal status As Int16, ByVal comments As String, Optional ByVal attendeeUserKey As Int64 = 0, Optional ByVal sendEmail As Boolean = True, Optional ByVal returnFullResponse As Boolean = False) As ASObject
        ' calendarKey must name an existing event, since getEvent returns Nothing otherwise;
        ' addresses are skipped because only times and keys are needed here.
        Dim eventData As ASObject = getEvent(calendarKey, False)
        Dim e As Date = eventData("EventStart")

        ' EventStart is local in the zone getEvent used, so it is turned back into UTC from that
        ' zone, and the end is rebuilt from Duration. For example, a 90-minute event ends 90
        ' minutes after the UTC start.
        Dim eventTimeZone As Integer = u.OverrideBlank(eventData("TimeZoneIndex"), 0)
        ' Uses the zone getEvent used for display, so the round trip returns the stored UTC start.
        If u.OverrideBlank(eventData("AllDayEvent"), 0) = 1 And Not timeZoneIndex = eventTimeZone Then
            eventData("DBEventStart") = u.ToUTCTime(e, eventTimeZone)
        Else
            eventData("DBEventStart") = u.ToUTCTime(e, timeZoneIndex)
        End If
        eventData("DBEventEnd") = DateAdd(DateInterval.Minute, u.OverrideBlank(eventData("Duration"), 0), CDate(eventData("DBEventStart")))

        With ro
            .clearParams()
            .addParam(TYPE_EVENT, eventData)
            .addParam("status", status)
            .addParam("comments", comments)
            .addParam("sendEmail", sendEmail)
            ' The attendee key is sent only when positive, leaving the manager its own default
            ' otherwise.
            If attendeeUserKey > 0 Then .addParam("attendeeUserKey", attendeeUserKey)
        End With
        Dim o As ASObject = calMgr.updateAttendance(ro)

        ' Callers get either the manager's raw response or the event data with rebuilt DB times.
        If returnFullResponse Then
            Return o
        Else
            Return eventData
        End If
    End Function

    ''' <summary>
    ''' Sets DBEventStart and DBEventEnd from the local EventStart and EventEnd; the zone is the
    ''' argument when given, else the event's TimeZoneIndex, else this instance's zone when that
    ''' value is missing or not positive.
    ''' </summary>
    Public Sub setDBStartEnd(ByRef eventData As ASObject, Optional ByVal timeZoneIndex As Integer = -1)
        If timeZoneIndex = -1 Then
            timeZoneIndex = u.OverrideBlank(eventData("TimeZoneIndex"), Me.timeZoneIndex)
            If timeZoneIndex <= 0 Then timeZoneIndex = Me.timeZoneIndex
        End If

        eventData("DBEventStart") = toUTCTime(CDate(eventData("EventStart")), timeZoneIndex)
        eventData("DBEventEnd") = toUTCTime(CDate(eventData("EventEnd")), timeZoneIndex)
    End Sub

    ''' <summary>
    ''' Saves an event: converts times to UTC, works out which company and lead links to remove and
    ''' add, resets attendee responses when an existing event's times change, then sends everything
    ''' to the manager. An error response comes back with CalendarKey set to -1.
    ''' </summary>
    Public Function updateEvent(ByVal eventData As ASObject, ByVal attendees As Array, Optional ByVal linksDM As ASObject = Nothing) As ASObject
        Dim d As New DAL
        Dim calendarKey As Int64 = u.OverrideBlank(eventData("CalendarKey"), 0)

        Dim timeZoneIndexToSave As Integer = -1
        ' Timed events with a logged zone are converted from that zone; all-day events and events
        ' without one use setDBStartEnd's own choice.
        If u.OverrideBlank(eventData("AllDayEvent"), 0) = 0 And u.OverrideBlank(eventData("LoggedTimeZoneIndex"), 0) > 0 Then
            timeZoneIndexToSave = eventData("LoggedTimeZoneIndex")
        End If

        setDBStartEnd(eventData, timeZoneIndexToSave)

        Dim insertedItems As New ArrayList
        Dim deletedItems As New ArrayList
        Dim companyKey As Int64
        Dim leadKey As Int64
        Dim eventStart As DateTime
        Dim eventEnd As DateTime

        Dim contactCompanyKey As Int64 = u.OverrideBlank(eventData("ContactCompanyKey"), 0)
        Dim contactLeadKey As Int64 = u.OverrideBlank(eventData("ContactLeadKey"), 0)

        ' For an existing event the stored links and times are read to compare with the new
        ' values.
        If calendarKey > 0 Then
            Dim sql As String = "SELECT ContactCompanyKey, ContactLeadKey, EventStart, EventEnd FROM tCalendar (nolock) WHERE CalendarKey = " & calendarKey.ToString
            d.RemoveParameters()
            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
            If d.Populated Then
                companyKey = u.OverrideNull(dr("ContactCompanyKey"), 0)
                leadKey = u.OverrideNull(dr("ContactLeadKey"), 0)
                eventStart = CDate(dr("EventStart"))
                eventEnd = CDate(dr("EventEnd"))
            End If

            ' A changed company adds the old key to deletedItems; when there was no old link that
            ' key is 0, so going from none to 12 gives a deleted 0 and an inserted 12.
            If companyKey <> contactCompanyKey Then
                Dim deletedItem As New ASObject
                deletedItem("Entity") = "tCompany"
                deletedItem("EntityKey") = companyKey
                deletedItems.Add(deletedItem)
            End If

            If leadKey <> contactLeadKey Then
                Dim deletedItem As New ASObject
                deletedItem("Entity") = "tLead"
                deletedItem("EntityKey") = leadKey
                deletedItems.Add(deletedItem)
            End If

            ' Any change in the UTC start or end clears sent flags and moves will-attend and
            ' cannot-attend responses back to tentative.
            If eventStart <> eventData("DBEventStart") Or eventEnd <> eventData("DBEventEnd") Then
                clearAttendeeSentFlags(attendees, True, True)
            End If
        End If

        ' Every current non-zero link is listed as inserted, whether it changed or not.
        If contactCompanyKey > 0 Then
            Dim insertedItem As New ASObject
            insertedItem("Entity") = "tCompany"
            insertedItem("EntityKey") = contactCompanyKey
            insertedItems.Add(insertedItem)
        End If

        If contactLeadKey > 0 Then
            Dim insertedItem As New ASObject
            insertedItem("Entity") = "tLead"
            insertedItem("EntityKey") = contactLeadKey
            insertedItems.Add(insertedItem)
        End If


        ' A caller-supplied linksDM is sent as given and the computed lists are not used.
        If linksDM Is Nothing Then
            linksDM = New ASObject
            linksDM("deletedItems") = deletedItems.ToArray
            linksDM("insertedItems") = insertedItems.ToArray
        End If

        With ro
            .clearParams()
            .addParam(TYPE_EVENT, eventData)
            ' eventDirty is always True, so the manager treats the event data as changed.
            .addParam("eventDirty", True)
            .addParam("application", loggingApplication)
            .addParam("attendees", attendees)
            .addParam("links", linksDM)
        End With
        Dim o As ASObject = calMgr.updateEvent(ro)
        ' Marks failure on the returned object so callers can test CalendarKey.
        If RemoteObjectRequest.responseErrorsExist(o) Then o("CalendarKey") = -1
        Return o
    End Function

    ''' <summary>
    ''' Resets DisplaySent to 0 for every non-organizer attendee and optionally moves responses back
    ''' to tentative. The will-attend reset skips the organizer, but the cannot-attend reset applies
    ''' to every entry, organizer included.
    ''' </summary>
    Public Sub clearAttendeeSentFlags(ByRef attendees As Array, Optional ByVal setCannotAttendToTentative As Boolean = False, Optional ByVal setWillAttendToTentative As Boolean = False)
        ' Clear display sent flags for all attendees except organizer
        Dim attendee As ASObject
        For idx As Int16 = 0 To attendees.Length - 1
            attendee = attendees(idx)
            If Not u.OverrideBlank(attendee("Entity")) = "Organizer" Then
                If setWillAttendToTentative Then
                    If u.OverrideBlank(attendee("Status"), 0) = 2 Then attendee("Status") = 1
                End If

                attendee("DisplaySent") = 0
            End If

            If setCannotAttendToTentative Then
                If u.OverrideBlank(attendee("Status"), 0) = 3 Then attendee("Status") = 1
            End If
        Next
    End Sub

    ''' <summary>
    ''' Asks the manager to send notifications for the event; any exception is swallowed, so callers
    ''' get no signal of failure.
    ''' </summary>
    Public Sub sendNotifications(ByVal eventData As ASObject, ByVal attendees As Array, Optional ByVal sendToAll As Boolean = False, Optional ByVal sendToList As Array = Nothing, Optional ByVal reloadAttendees As Boolean = False, Optional ByVal newCalendarEvent As Boolean = False)
        Try
            With ro
                .clearParams()
                .addParam(TYPE_EVENT, eventData)
                .addParam("attendees", attendees)
                .addParam("sendToAll", sendToAll)
                .addParam("sendToList", sendToList)
                .addParam("reloadAttendees", reloadAttendees)
                .addParam("newCalendarEvent", newCalendarEvent)
            End With
            calMgr.sendNotifications(ro)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes an event or one occurrence and returns True when the manager reports no errors.
    ''' Times are converted to UTC in this instance's zone first. An occurrence that exists only as
    ''' expanded data is saved first so it has a key to delete.
    ''' </summary>
    Public Function delete(ByVal eventData As ASObject, ByVal attendees As Array) As Boolean
        eventData("DBEventStart") = toUTCTime(eventData("EventStart"), timeZoneIndex)
        eventData("DBEventEnd") = toUTCTime(eventData("EventEnd"), timeZoneIndex)
        ' OriginalStart, which identifies the replaced occurrence, is converted only when present.
        If Not eventData("OriginalStart") Is Nothing Then eventData("OriginalStart") = toUTCTime(eventData("OriginalStart"), timeZoneIndex)

        Dim deleteRecurring As Boolean = False

        ' A row with a parent but no key of its own has never been stored.
        If u.OverrideBlank(eventData("CalendarKey"), 0) <= 0 And u.OverrideBlank(eventData("ParentKey"), 0) > 0 Then
            'A cache event exists with no ever being saved - need to insert then delete only the modified occurrance
            deleteRecurring = True

            'insert calendar record
            Dim response As ASObject = updateEvent(eventData, attendees)
            ' The new key is read from the save response and used for the delete request.
            If Not response Is Nothing Then eventData("CalendarKey") = u.OverrideBlank(response("calendarKey"), 0)
        End If

        ' Any event with a parent is deleted as an occurrence of a recurring series.
        If u.OverrideBlank(eventData("ParentKey"), 0) > 0 Then deleteRecurring = True

        With ro
            .clearParams()
            .addParam("deleteRecurring", deleteRecurring)
            .addParam("calendarKey", u.OverrideBlank(eventData("CalendarKey"), 0))
            .addParam(TYPE_EVENT, eventData)
            .addParam("attendees", attendees)
            .addParam("application", loggingApplication)
            ' noEmail defaults to False, so notification emails follow the manager's default
            ' unless the event data turns them off.
            .addParam("noEmail", u.OverrideBlank(eventData("noEmail"), False))
        End With
        Dim o As ASObject = calMgr.deleteEvent(ro)

        Return Not RemoteObjectRequest.responseErrorsExist(o)
    End Function

    ''' <summary>
    ''' The user key is sent only when positive; the default -1 leaves the manager's own default
    ''' user.
    ''' </summary>
    Public Sub updateDefaultCalendar(ByVal folderKey As Int64, Optional ByVal userKey As Int64 = -1)
        ro.clearParams()
        ro.addParam("CMFolderKey", folderKey)
        If userKey > 0 Then ro.addParam("userKey", userKey)
        calMgr.updateDefaultCalendar(ro)
    End Sub

    ''' <summary>
    ''' Empties and removes a folder. deleteAction 0 moves all its events and attendee rows to
    ''' moveToFolderKey and returns False without changes when that key is 0. Any other action
    ''' deletes: in a public folder every event; in a personal folder the events this folder
    ''' organizes, while for other events only this folder's attendee row is removed. A delete
    ''' return value of -1 stops at once with False; any exception also gives False.
    ''' </summary>
    Public Function deleteCalendar(ByVal folderKey As Int64, ByVal isPublic As Boolean, ByVal isUserDefaultFolder As Boolean, ByVal sendNotifications As Boolean, ByVal deleteAction As Int16, ByVal moveToFolderKey As Int64) As Boolean
        Dim sql As String = ""
        Dim calendarKey As Int64
        Dim d As New DAL
        Try
            If deleteAction = 0 Then
                'move
                If moveToFolderKey <> 0 Then
                    sql = "UPDATE tCalendar"
                    sql &= " SET CMFolderKey = " & moveToFolderKey
                    sql &= " WHERE CMFolderKey = " & folderKey
                    ' Events and attendee rows are moved with two separate updates on the same
                    ' connection.
                    d.ExecNonQuery(CommandType.Text, sql)

                    sql = "UPDATE tCalendarAttendee"
                    sql &= " SET CMFolderKey = " & moveToFolderKey
                    sql &= " WHERE CMFolderKey = " & folderKey
                    d.ExecNonQuery(CommandType.Text, sql)
                Else
                    Return False
                End If
            Else
                If isPublic Then
                    Dim dv As DataView = d.ExecuteDataView(CommandType.Text, "SELECT CalendarKey FROM tCalendar (nolock) WHERE CMFolderKey = " & folderKey)
                    If d.Populated Then
                        For Each dr As DataRowView In dv
                            calendarKey = u.OverrideNull(dr("CalendarKey"), 0)
                            If calendarKey > 0 Then
                                ' Notifications go out before the event is deleted, while its
                                ' attendees still exist.
                                If sendNotifications Then calMgr.sendNotificationsByCalendarKey(calendarKey)
                                d.RemoveParameters()
                                d.AddParameter("@CalendarKey", calendarKey)
                                d.AddParameter("@UserKey", userKey)
                                d.AddParameter("@Application", "FolderDelete-Public")
                                d.ExecNonQuery("sptCalendarDelete")
                                If d.ErrorCount = 0 Then
                                    ' Only -1 stops the loop; other negative results skip
                                    ' attachment removal and continue with the next event.
                                    If d.ReturnValue < 0 Then
                                        If d.ReturnValue = -1 Then
                                            Return False 'RI failure
                                        End If
                                    Else
                                        'need to delete attachments here
                                        Dim fnc As New Functions
                                        ' Attachments are removed only after a successful event
                                        ' delete.
                                        fnc.DeleteAttachments("Calendar", calendarKey, companyKey, userKey)
                                    End If
                                End If
                            End If
                        Next
                    End If
                Else
                    'personal calendar - need to delete all events before deleting calendar
                    Dim dv As DataView = d.ExecuteDataView(CommandType.Text, "SELECT * FROM tCalendarAttendee (nolock) WHERE CMFolderKey = " & folderKey)
                    If d.Populated Then
                        For Each dr As DataRowView In dv
                            calendarKey = u.OverrideNull(dr("CalendarKey"), 0)
                            If calendarKey > 0 Then
                                ' Only the organizer's row deletes the event; attendee rows only
                                ' unlink the event from this folder.
                                If u.OverrideNull(dr("Entity")) = "Organizer" Then
                                    If sendNotifications Then calMgr.sendNotificationsByCalendarKey(calendarKey)
                                    d.RemoveParameters()
                                    d.AddParameter("@CalendarKey", calendarKey)
                                    d.AddParameter("@UserKey", userKey)
                                    d.AddParameter("@Application", "FolderDelete-Personal")
                                    d.ExecNonQuery("sptCalendarDelete")
                                    If d.ErrorCount = 0 Then
                                        If d.ReturnValue < 0 Then
                                            If d.ReturnValue = -1 Then
                                                Return False 'RI failure
                                            End If
                                        Else
                                            'need to delete attachments here
                                            Dim fnc As New Functions
                                            fnc.DeleteAttachments("Calendar", calendarKey, companyKey, userKey)
                                        End If
                                    End If
                                Else
                                    sql = "DELETE tCalendarAttendee WHERE CalendarKey = " & calendarKey & " AND CMFolderKey = " & folderKey
                                    d.ExecNonQuery(CommandType.Text, sql)
                                End If
                            End If
                        Next
                    End If

                    ' When the removed folder was the user's default, the default becomes the
                    ' user's lowest folder key.
                    If isUserDefaultFolder Then
                        sql = "UPDATE tUser"
                        sql &= " SET DefaultCMFolderKey = (SELECT MIN(CMFolderKey) FROM tCMFolder (nolock) WHERE UserKey = " & userKey & ")"
                        sql &= " WHERE UserKey = " & userKey
                        d.ExecNonQuery(CommandType.Text, sql)
                    End If
                End If
            End If
            ' The folder itself is removed only after its events have been moved or deleted.
            d.RemoveParameters()
            d.AddParameter("@CMFolderKey", folderKey)
            d.ExecNonQuery("sptCMFolderDelete")
            CalendarManager.updatedFolderRTN(companyKey, userKey, folderKey)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the opportunities found for the contact company from the response's data table, or
    ''' an empty array on errors.
    ''' </summary>
    Public Function checkForOpps(ByVal contactCompanyKey As Int64, ByVal viewOtherOppRight As Boolean, ByVal forUserKey As Int64) As Array
        With ro
            .clearParams()
            .addParam("contactCompanyKey", contactCompanyKey)
            .addParam("viewOtherOppRight", viewOtherOppRight)
            .addParam("forUserKey", forUserKey)
        End With
        Dim o As ASObject = calMgr.checkForOpps(ro)
        If Not u.responseErrorsExist(o) Then
            Return u.getArrayFromDataTable(o("data")("table"))
        Else
            Return New ArrayList().ToArray
        End If
    End Function

    ''' <summary>
    ''' Converts a UTC time to local time in TimeZoneIndex. With a different organizer index it
    ''' converts into the organizer's zone and adds the offset difference on daylightCheckDate,
    ''' which defaults to dteTime when left at the sentinel value. For example, organizer offset -5
    ''' hours and user offset -8 give a shift of -3 hours. A zero shift falls through to a plain
    ''' conversion, and an unknown index returns the input unchanged.
    ''' </summary>
    Public Function toLocalTime(ByVal dteTime As Date, ByVal TimeZoneIndex As Integer, Optional ByVal organizerTimeZoneIndex As Integer = -1, Optional ByVal daylightCheckDate As Date = #11/11/1899#) As Date
        ' Moved to Utilities on 10/13/11
        ' Get list of timezones
        Dim zoneList() As Win32TimeZone
        Dim timeZonesTable As New Hashtable
        Dim x As Win32TimeZone

        If organizerTimeZoneIndex >= 0 And Not organizerTimeZoneIndex = TimeZoneIndex Then
            If daylightCheckDate = #11/11/1899# Then daylightCheckDate = dteTime
            Dim ts As TimeSpan = getTimeZoneDelta(daylightCheckDate, organizerTimeZoneIndex, TimeZoneIndex)
            ' A non-zero tick count is True, so only a real offset difference takes this path.
            If ts.Ticks Then
                Return toLocalTime(dteTime, organizerTimeZoneIndex).Add(ts)
            End If
        End If

        ' The zone table is built once per application and shared; when two zones share an Index,
        ' the first one listed is kept.
        If Application("TimeZones") Is Nothing Then
            zoneList = TimeZones.GetTimeZones
            For Each thisTimeZone As Win32TimeZone In zoneList
                If Not timeZonesTable.ContainsKey(thisTimeZone.Index) Then timeZonesTable.Add(thisTimeZone.Index, thisTimeZone)
            Next

            Application("TimeZones") = timeZonesTable
        Else
            timeZonesTable = Application("TimeZones")
        End If

        If timeZonesTable.ContainsKey(TimeZoneIndex) Then
            x = timeZonesTable.Item(TimeZoneIndex)
        Else
            Return dteTime
        End If

        ' Return the meeting time in the user's local time
        Dim retDate As Date = x.ToLocalTime(dteTime) 'The win32 function only works on local ticks
        x = Nothing

        Return retDate
    End Function

    ''' <summary>
    ''' Converts a local time in TimeZoneIndex to UTC, passing the zone's own daylight test for that
    ''' time; an unknown index returns the input unchanged.
    ''' </summary>
    Public Function toUTCTime(ByVal dteTime As Date, ByVal TimeZoneIndex As Integer) As Date
        ' Moved to Utilities on 10/13/11
        ' Get list of timezones
        Dim zoneList() As Win32TimeZone
        Dim timeZonesTable As New Hashtable
        Dim x As Win32TimeZone

        If Application("TimeZones") Is Nothing Then
            zoneList = TimeZones.GetTimeZones
            For Each thisTimeZone As Win32TimeZone In zoneList
                If Not timeZonesTable.ContainsKey(thisTimeZone.Index) Then timeZonesTable.Add(thisTimeZone.Index, thisTimeZone)
            Next

            Application("TimeZones") = timeZonesTable
        Else
            timeZonesTable = Application("TimeZones")
        End If

        If timeZonesTable.ContainsKey(TimeZoneIndex) Then
            x = timeZonesTable.Item(TimeZoneIndex)
        Else
            Return dteTime
        End If

        'daylight savings end bug
        Dim retDate As Date = x.ToUniversalTime(dteTime, x.IsDaylightSavingTime(dteTime))


        x = Nothing

        Return retDate
    End Function

    ''' <summary>
    ''' Returns the zone's name as at the current moment, so the daylight or standard name follows
    ''' today rather than any event date; an unknown index gives "???".
    ''' </summary>
    Public Function timeZoneName(ByVal TimeZoneIndex As Integer) As String
        ' Moved to Utilities on 10/13/11
        ' Get list of timezones
        Dim zoneList() As Win32TimeZone
        Dim timeZonesTable As New Hashtable
        Dim x As Win32TimeZone

        If Application("TimeZones") Is Nothing Then
            zoneList = TimeZones.GetTimeZones
            For Each thisTimeZone As Win32TimeZone In zoneList
                If Not timeZonesTable.ContainsKey(thisTimeZone.Index) Then timeZonesTable.Add(thisTimeZone.Index, thisTimeZone)
            Next

            Application("TimeZones") = timeZonesTable
        Else
            timeZonesTable = Application("TimeZones")
        End If

        If timeZonesTable.ContainsKey(TimeZoneIndex) Then
            x = timeZonesTable.Item(TimeZoneIndex)
        Else
            Return "???"
        End If

        Dim retString As String = x.GetNameLocalTime(Now())
        x = Nothing

        Return retString
    End Function

    ''' <summary>
    ''' Returns the offset of zone 2 minus the offset of zone 1 on dte, each using its daylight
    ''' offset when in effect; offsets +1 and +3 hours give +2 hours. Either index unknown gives
    ''' zero.
    ''' </summary>
    Public Function getTimeZoneDelta(ByVal dte As Date, ByVal timeZoneIndex1 As Integer, ByVal timeZoneIndex2 As Integer) As TimeSpan
        'takes into account the daylight time if applicable on given date
        Dim zoneList() As Win32TimeZone
        Dim timeZonesTable As New Hashtable
        Dim tz1 As Win32TimeZone
        Dim tz2 As Win32TimeZone

        If Application("TimeZones") Is Nothing Then
            zoneList = TimeZones.GetTimeZones
            For Each thisTimeZone As Win32TimeZone In zoneList
                If Not timeZonesTable.ContainsKey(thisTimeZone.Index) Then timeZonesTable.Add(thisTimeZone.Index, thisTimeZone)
            Next

            Application("TimeZones") = timeZonesTable
        Else
            timeZonesTable = Application("TimeZones")
        End If

        If timeZonesTable.ContainsKey(timeZoneIndex1) Then
            tz1 = timeZonesTable.Item(timeZoneIndex1)
        Else
            Return New TimeSpan(0)
        End If

        If timeZonesTable.ContainsKey(timeZoneIndex2) Then
            tz2 = timeZonesTable.Item(timeZoneIndex2)
        Else
            Return New TimeSpan(0)
        End If

        Dim ts1 As TimeSpan
        If tz1.IsDaylightSavingTime(dte) Then
            ts1 = tz1.DaylightOffset
        Else
            ts1 = tz1.StandardOffset
        End If

        Dim ts2 As TimeSpan
        If tz2.IsDaylightSavingTime(dte) Then
            ts2 = tz2.DaylightOffset
        Else
            ts2 = tz2.StandardOffset
        End If

        Return ts2 - ts1
    End Function

    ''' <summary>
    ''' Formats a time for display: "HH:mm" in 24-hour mode, otherwise the culture's short time
    ''' pattern with the part after a single space wrapped in a span, so "9:30 PM" becomes
    ''' "9:30&lt;span&gt;PM&lt;/span&gt;". Patterns with no space or several spaces are returned as
    ''' formatted.
    ''' </summary>
    Public Function formatTimeDisplay(ByVal dte As Date) As String
        If useMilitaryTime Then
            Return Format(dte, "HH:mm")
        Else
            Dim fmt As String = Format(dte, u.ci(cultureIndex).DateTimeFormat.ShortTimePattern)
            If fmt.IndexOf(" ") >= 0 Then
                Dim arr() As String = fmt.Split(" "c)
                If arr.Length = 2 Then
                    Return arr(0) & "<span>" & arr(1) & "</span>"
                End If
            End If
            Return fmt
        End If
    End Function


    ''' <summary>
    ''' Returns one part of the split display time; in 24-hour mode the AM/PM part is "", and a
    ''' pattern that does not split into exactly two parts gives "" for both parts.
    ''' </summary>
    Public Function formatTimeDisplay(ByVal dte As Date, ByVal part As timeParts) As String
        If useMilitaryTime Then
            If part = timeParts.TIME Then Return Format(dte, "HH:mm")
            Return ""
        Else
            Dim fmt As String = Format(dte, u.ci(cultureIndex).DateTimeFormat.ShortTimePattern)
            If fmt.IndexOf(" ") >= 0 Then
                Dim arr() As String = fmt.Split(" "c)
                If arr.Length = 2 Then
                    If part = timeParts.TIME Then Return arr(0)
                    Return arr(1)
                End If
            End If
            Return ""
        End If
    End Function

    ''' <summary>
    ''' Sets display on the first entry whose folderKey matches, or appends a new entry with the
    ''' optional data when none does; a Nothing list is left alone.
    ''' </summary>
    Public Shared Sub updateDisplayCalendar(ByRef displayCalendars As ArrayList, ByVal folderKey As Int64, ByVal display As Boolean, Optional ByVal calendarItem As ASObject = Nothing)
        'updates display status else adds calendar item
        If displayCalendars Is Nothing Then Exit Sub
        Dim u As New Utilities
        For Each folder As ASObject In displayCalendars
            If u.OverrideBlank(folder("folderKey"), 0) = folderKey Then
                folder("display") = display
                Exit Sub
            End If
        Next

        Dim newFolder As New ASObject
        newFolder("folderKey") = folderKey
        newFolder("display") = display
        If Not calendarItem Is Nothing Then newFolder("data") = calendarItem
        displayCalendars.Add(newFolder)
    End Sub

    ''' <summary>
    ''' Returns the display flag of the first matching entry, and False for a Nothing list, no match
    ''' or a missing flag.
    ''' </summary>
    Public Shared Function isCalendarDisplayed(ByRef displayCalendars As ArrayList, ByVal folderKey As Int64) As Boolean
        If displayCalendars Is Nothing Then Return False
        Dim u As New Utilities
        For Each folder As ASObject In displayCalendars
            If u.OverrideBlank(folder("folderKey"), 0) = folderKey Then
                Return u.OverrideBlank(folder("display"), False)
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Reminder choices as minutes and labels, built fresh on each call; getReminderLabel searches
    ''' this same list.
    ''' </summary>
    Public Shared Function reminderDD() As Array
        Dim arr As New ArrayList
        arr.Add(reminderItem(0, "No Reminder"))
        arr.Add(reminderItem(5, "5 Minutes Before"))
        arr.Add(reminderItem(10, "10 Minutes Before"))
        arr.Add(reminderItem(15, "15 Minutes Before"))
        arr.Add(reminderItem(30, "30 Minutes Before"))
        arr.Add(reminderItem(60, "1 Hour Before"))
        arr.Add(reminderItem(120, "2 Hours Before"))
        arr.Add(reminderItem(180, "3 Hours Before"))
        arr.Add(reminderItem(240, "4 Hours Before"))
        arr.Add(reminderItem(300, "5 Hours Before"))
        arr.Add(reminderItem(360, "6 Hours Before"))
        arr.Add(reminderItem(420, "7 Hours Before"))
        arr.Add(reminderItem(480, "8 Hours Before"))
        arr.Add(reminderItem(540, "9 Hours Before"))
        arr.Add(reminderItem(600, "10 Hours Before"))
        arr.Add(reminderItem(660, "11 Hours Before"))
        arr.Add(reminderItem(720, "0.5 Days Before"))
        arr.Add(reminderItem(1080, "18 Hours Before"))
        arr.Add(reminderItem(1440, "1 Day Before"))
        arr.Add(reminderItem(2880, "2 Days Before"))
        arr.Add(reminderItem(4320, "3 Days Before"))
        arr.Add(reminderItem(5760, "4 Days Before"))
        arr.Add(reminderItem(7200, "5 Days Before"))
        arr.Add(reminderItem(8640, "6 Days Before"))
        arr.Add(reminderItem(10080, "1 Week Before"))
        arr.Add(reminderItem(20160, "2 Weeks Before"))
        Return arr.ToArray
    End Function
    Private Shared Function reminderItem(ByVal data As Integer, ByVal label As String) As ASObject
        Dim obj As New ASObject
        obj("data") = data
        obj("label") = label
        Return obj
    End Function

    ''' <summary>
    ''' Returns the label whose minutes equal reminderTime exactly; values not in the list, such as
    ''' 45, give "".
    ''' </summary>
    Public Shared Function getReminderLabel(ByVal reminderTime As Integer) As String
        Dim dd As Array = reminderDD()
        For Each item As ASObject In dd
            If item("data") = reminderTime Then Return item("label")
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Asks the rights procedure for this user and folder and returns 2 when CanEdit is 1, else 1
    ''' when CanView is 1, else 0, so edit outranks view.
    ''' </summary>
    Public Shared Function getCalendarRights(ByVal userKey As Int64, ByVal folderKey As Int64) As Integer
        Dim d As New DAL
        Dim u As New Utilities

        d.RemoveParameters()
        d.AddParameter("@CMFolderKey", folderKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@CanView", SqlDbType.TinyInt, ParameterDirection.Output)
        d.AddParameter("@CanEdit", SqlDbType.TinyInt, ParameterDirection.Output)
        d.AddParameter("@DefaultCalendarColor", SqlDbType.VarChar, ParameterDirection.Output, 50)
        d.AddParameter("@FolderIsPublic", SqlDbType.TinyInt, ParameterDirection.Output)
        d.ExecNonQuery("spCalendarManagerGetCalendarRights")

        If u.OverrideNull(d.GetParameterValue("@CanEdit"), 0) = 1 Then Return 2
        If u.OverrideNull(d.GetParameterValue("@CanView"), 0) = 1 Then Return 1
        Return 0
    End Function

End Class
