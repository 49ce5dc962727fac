' Builds the startup lists that the web client loads, and maintains the per-company blockout-day
' cache. loadStandardLists splits the requested list names and sends each one either to a local
' builder (time zones, blockout days, timesheets, custom field sets) or to the generic spInitLoad
' procedure. Each result is stored in the shared data Hashtable under its list name.
' getBlockOutOnScheduleAll either reads a JSON cache from the database or, on certain
' development/QA databases, regenerates it. To regenerate, it expands calendar events into one row
' per day, per user or per office, then writes the cache back and clears the company's queue rows.
Imports System
Imports System.Collections
Imports System.Configuration.ConfigurationSettings
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Net.Mail
Imports startUp
Imports Google.GData.Calendar
Imports Google.GData.Extensions
Imports DDay.iCal
Imports EWSoftware.PDI.Data
Imports System.Security.Cryptography
Imports PreMailer.Net
Imports GALTEVIO.Framework.Converters

Namespace CommonFunctions
''' <summary>
''' Depends on state and helpers inherited from RemoteObjectHandler: parms, data, response, db,
''' companyKey and userKey. initRequest must succeed before any of them are used.
''' </summary>
Public Class ListManager
	Inherits RemoteObjectHandler

    ' Called when initially loading the web application
    Function loadStandardLists(ByVal request As ASObject) As ASObject

        ' When initRequest fails, the response it prepared is returned as-is and no list is
        ' loaded.
        If Not initRequest(request) Then
            return response
        End If


        Dim ix As Integer
        Dim dt As DataTable
        ' The "lists" parameter is a pipe-separated list of names. For example,
        ' "timeZones|preferences" becomes two entries that are handled in order. A name repeated
        ' in the list makes Hashtable.Add throw on its second occurrence.
        Dim lists() As String = CType(parms, Hashtable)("lists").ToString.Split("|"c)

        For ix = 0 To lists.Length - 1

            ' Time zones are wrapped in an object under "rows" so the client sees the same shape
            ' as a table-backed list.
            If lists(ix) = "timeZones" Then
                Dim a As New ASObject
                a.Add("rows", loadTimezones().ToArray)
                CType(data, Hashtable).Add(lists(ix), a)
            ElseIf lists(ix) = "companyBlockoutDays" Then
                ' Only the application label is passed, so the defaults apply: company-only, no
                ' all-day adjustment, and every office (officeKey 0).
                CType(data, Hashtable).Add(lists(ix), getBlockOutOnScheduleAll(, , , , , , "ListManager/loadStandardLists"))
            ElseIf lists(ix) = "timesheets" Then
                ' getTimeSheets and getCFFieldSets can return Nothing. The key is still added with
                ' a null value, unlike generic lists, which addData skips when they are empty.
                CType(data, Hashtable).Add(lists(ix), getTimeSheets)
            ElseIf lists(ix) = "cfFieldSets" Then
                CType(data, Hashtable).Add(lists(ix), getCFFieldSets)
            Else
                ' Parameters left over from the previous list must be cleared, because db is
                ' reused for every call in the loop.
                db.RemoveParameters()
                Dim listname As String = lists(ix)
                db.AddParameter("@List", listname)
                ' Each list can carry its own "CheckTime_<name>" parameter, for example
                ' "CheckTime_preferences". A missing or blank value becomes a database null
                ' through OverrideBlank and DBValue.
                db.AddParameter("@CheckTime", DBValue(OverrideBlank(CType(parms, Hashtable)("CheckTime_" + lists(ix)))))
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@UserKey", userKey)
                dt = db.ExecuteDataTable("spInitLoad")

                ' For the preferences list, the WebDAVServerOptions column of the first returned
                ' row is overwritten with the company's options string before the table is stored.
                If lists(ix) = "preferences" Then
                    If db.Populated Then
                        If dt.Rows.Count > 0 Then
                            Dim dr As DataRow = dt.Rows(0)

                            If Not dr Is Nothing Then
                                Dim oClassFunctions As New Functions
                                Dim options As WebDAVServerOptions = oClassFunctions.GetWebDAVServerOptions(companyKey)

                                ' BeginEdit/EndEdit wrap the change so the column is set in a
                                ' single row edit.
                                dr.BeginEdit()
                                dr.Item("WebDAVServerOptions") = options.optionsString()
                                dr.EndEdit()
                            End If
                        End If
                    End If
                End If

                addData(lists(ix), dt)
            End If
        Next

        ' Records the end time on the response only after every list has been processed.
        setEndTime()

        Return response

    End Function

    ''' <summary>
    ''' Adds the table only when the last database call returned rows. An empty list is left out of
    ''' data entirely rather than stored as an empty table.
    ''' </summary>
    Private Sub addData(ByVal listName As String, ByRef dt As DataTable)
        If db.Populated Then
            CType(data, Hashtable).Add(listName, dt)
        End If
    End Sub


    ''' <summary>
    ''' Produces one client object per Win32 time zone, sorted with Win32TimeZoneComparer. Each
    ''' object carries offsets in minutes, the daylight transition rules, and concrete transition
    ''' dates for 31 years around the current one.
    ''' </summary>
    Private Function loadTimezones() As ArrayList
        Dim timeZones As ArrayList = New ArrayList
        Dim listData As Win32TimeZone() = GALTEVIO.Framework.TimeZones.GetTimeZones()
        Array.Sort(listData, New Win32TimeZoneComparer())
        Dim daylight As DaylightTime

        For Each item As Win32TimeZone In listData
            Dim a As New ASObject
            ' Incorporating daylight saving time

            a.Add("timeZone", item.DisplayName)
            a.Add("index", item.Index)
            a.Add("standardAbbreviation", item.StandardAbbreviation)
            a.Add("standardName", item.StandardName)
            ' Offsets are sent as total minutes. For example, a five-hour offset west is sent as
            ' -300 when the TimeSpan is negative.
            a.Add("standardOffset", item.StandardOffset.TotalMinutes)
            a.Add("daylightAbbreviation", item.DaylightAbbreviation)
            a.Add("daylightName", item.DaylightName)
            a.Add("daylightOffset", item.DaylightOffset.TotalMinutes)
            a.Add("standardAlways", item.standardAlways)
            a.Add("displayName", item.DisplayName)

            ' Both transition objects are always created, but each is attached only when the zone
            ' defines that transition, so zones without daylight time have no daylightStart or
            ' daylightEnd key.
            Dim oDaylightStart As New ASObject
            If Not IsNothing(item.daylightTimeChangeStart) Then
                ' Months are shifted to zero-based for the client: a March transition (3) is sent
                ' as 2.
                oDaylightStart.Add("month", item.daylightTimeChangeStart.month - 1)
                oDaylightStart.Add("dayOfWeek", item.daylightTimeChangeStart.dayOfWeek)
                oDaylightStart.Add("dayOfWeekIndex", item.daylightTimeChangeStart.dayOfWeekIndex)
                ' The transition time of day minus the standard offset in hours. For example, a
                ' 2:00 transition with a standard offset of -5 hours gives 2 - (-5) = 7.
                oDaylightStart.Add("hours", item.daylightTimeChangeStart.timeOfDay.TotalHours - item.StandardOffset.TotalHours)

                a.Add("daylightStart", oDaylightStart)
            End If

            Dim oDaylightEnd As New ASObject
            If Not IsNothing(item.daylightTimeChangeEnd) Then
                oDaylightEnd.Add("month", item.daylightTimeChangeEnd.month - 1)
                oDaylightEnd.Add("dayOfWeek", item.daylightTimeChangeEnd.dayOfWeek)
                oDaylightEnd.Add("dayOfWeekIndex", item.daylightTimeChangeEnd.dayOfWeekIndex)
                ' The end transition subtracts the daylight offset rather than the standard one,
                ' because the clocks are on daylight time when it occurs.
                oDaylightEnd.Add("hours", item.daylightTimeChangeEnd.timeOfDay.TotalHours - item.DaylightOffset.TotalHours)

                a.Add("daylightEnd", oDaylightEnd)
            End If

            Dim yearList As New ASObject
            ' Covers ten years back through twenty years forward, which is 31 candidate years,
            ' each keyed by its year number. Years where GetDaylightChanges returns Nothing are
            ' left out.
            For checkYear As Integer = -10 To 20
                daylight = item.GetDaylightChanges(Now.AddYears(checkYear).Year)

                If Not IsNothing(daylight) Then
                    Dim timeChanges As New ASObject

                    ' Shifts the transition by the negated offset. With a standard offset of -300
                    ' minutes, AddMinutes(300) moves the start five hours later.
                    timeChanges.Add("startDate", daylight.Start.AddMinutes(item.StandardOffset.TotalMinutes * -1))
                    timeChanges.Add("endDate", daylight.End.AddMinutes(item.DaylightOffset.TotalMinutes * -1))

                    yearList.Add(Now.AddYears(checkYear).Year, timeChanges)
                End If
            Next

            a.Add("years", yearList)

            timeZones.Add(a)
        Next

        Return timeZones

    End Function

    ''' <summary>
    ''' Returns the company's custom field sets, or Nothing when the procedure returns no rows.
    ''' </summary>
    Private Function getCFFieldSets() As DataTable
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)

        dt = db.ExecuteDataTable("spCF_InitLoadFieldSets")

        If db.Populated() Then
            Return dt
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the company's blockout days as a BlockoutDays value. In the cache path, it sets
    ''' cacheStatus from the database and fills blockoutCache only when cached JSON is present. In
    ''' the regeneration path, it sets the status to Current and always returns the newly built
    ''' table.
    ''' </summary>
    Function getBlockOutOnScheduleAll(Optional ByVal companyOnly As Boolean = True,
                                      Optional ByVal adjustAllDay As Boolean = False,
                                      Optional ByVal eventData As Array = Nothing,
                                      Optional ByVal startDate As DateTime = #12:00:00 AM#,
                                      Optional ByVal endDate As DateTime = #12:00:00 AM#,
                                      Optional ByVal specialBlockout As Boolean = True,
                                      Optional ByVal application As String = "Not Specified",
                                      Optional ByVal officeKey As Long = 0) As BlockoutDays

        ' Both paths fill rows with this column layout. CalendarDate holds the yyyyMMdd text
        ' produced by getDayFormat.
        Dim blockoutCache As New DataTable
        Dim dr As DataRow
        With blockoutCache.Columns
            .Add("CalendarDate", Type.GetType("System.String"))
            .Add("UserKey", Type.GetType("System.Int64"))
            .Add("Subject", Type.GetType("System.String"))
            .Add("EventStart", Type.GetType("System.DateTime"))
            .Add("EventEnd", Type.GetType("System.DateTime"))
            .Add("TimeZoneIndex", Type.GetType("System.Int64"))
            .Add("AllDayEvent", Type.GetType("System.Int64"))
            .Add("CalendarKey", Type.GetType("System.Int64"))
            .Add("CompanyKey", Type.GetType("System.Int64"))
            .Add("OfficeKey", Type.GetType("System.Int64"))
            .Add("FolderKey", Type.GetType("System.Int64"))
            .Add("ProjectKey", Type.GetType("System.Int64"))
            .Add("ProjectTaskKey", Type.GetType("System.Int64"))
        End With

        Dim blockoutCacheData As New BlockoutDays()
        Dim database As String = ""

        ' If the connection's database name cannot be read, it stays empty. An empty name matches
        ' none of the listed databases, so the cache path is taken.
        Try
            database = db.Connection.Database
        Catch ex As Exception
        End Try

        ' Whole-company blockout days are standard calendar events on the CompanyBlockout calendar owned by the common user.
        ' Actual calendar events are generated from the simple event on the common calendar.

        Dim officeUsers As DataView

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        ' Office users are fetched on every call but only used by the regeneration branch.
        officeUsers = db.ExecuteDataView("sptCMFolderOfficeGetOfficeUsers")

        ' Regeneration happens only when the install location is development or qa and the
        ' database is one of the four named ones. Every other combination reads the stored cache.
        If (GetAppSetting("InstallLocation").ToLower <> "development" And GetAppSetting("InstallLocation").ToLower <> "qa") _
            Or (database <> "DORLEMEX105" And database <> "WJQA" And database <> "DORLEMEX1053" And database <> "LastRelease") Then
            ' get cached blockout days
            Try
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@CompanyOnly", DBBoolValue(companyOnly))
                db.AddParameter("@Application", application)
                dr = db.ExecuteDataRow("sptBlockoutCacheGet")
                ' The procedure's return value becomes the cache status. Rows are only read when
                ' that status is at least -1 and a row came back.
                blockoutCacheData.cacheStatus = CType(db.ReturnValue, BlockoutDays.BlockoutCacheStatus)

                If blockoutCacheData.cacheStatus >= -1 And Not dr Is Nothing Then
                    Dim od As String = OverrideNull(dr("BlockoutData"))
                    If od.Length > 0 Then
                        Dim s As New WJsonSerializer
                        Dim ob As Array = s.DeserializeArray(od)
                        If Not ob Is Nothing Then
                            ' The cache row's own time zone (35 when null) is the zone in which
                            ' the stored event times were written.
                            Dim defaultEventTimeZone As Long = OverrideNull(dr("TimeZoneIndex"), 35)

                            For Each ie As ASObject In ob
                                Dim blockoutTimeZone As Long = OverrideBlank(ie("TimeZoneIndex"), 35, "")
                                Dim EventStart As DateTime
                                Dim EventEnd As DateTime

                                ' Events in a different zone are converted through UTC from the
                                ' cache's zone into the event's own zone, so that EventStart and
                                ' EventEnd are local to the blockout.
                                If blockoutTimeZone = defaultEventTimeZone Then
                                    EventStart = ie("EventStart")
                                    EventEnd = ie("EventEnd")
                                Else
                                    EventStart = ToUTCTime(CType(ie("EventStart"), DateTime), defaultEventTimeZone)
                                    EventStart = ToLocalTime(EventStart, blockoutTimeZone)
                                    EventEnd = ToUTCTime(CType(ie("EventEnd"), DateTime), defaultEventTimeZone)
                                    EventEnd = ToLocalTime(EventEnd, blockoutTimeZone)
                                End If

                                Dim nUserKey As Long = OverrideBlank(ie("UserKey"), 0, "")
                                Dim nOfficeKey As Long = OverrideBlank(ie("OfficeKey"), 0, "")
                                Dim nProjectKey As Long = OverrideBlank(ie("ProjectKey"), 0, "")
                                Dim nProjectTaskKey As Long = OverrideBlank(ie("ProjectTaskKey"), 0, "")

                                ' VB's And binds tighter than Or. With officeKey 0, every entry is
                                ' kept. With a positive officeKey, only entries with UserKey 0 or
                                ' -1, or with a negative UserKey and a matching OfficeKey, are
                                ' kept. With a negative officeKey, nothing is kept.
                                If officeKey = 0 Or officeKey > 0 And nUserKey <= 0 Then
                                    If officeKey = 0 Or officeKey > 0 And (nUserKey = 0 Or nUserKey = -1 Or nOfficeKey = officeKey) Then
                                        dr = blockoutCache.NewRow
                                        dr("CalendarDate") = OverrideBlank(ie("CalendarDate"))
                                        dr("UserKey") = nUserKey
                                        dr("Subject") = OverrideBlank(ie("Subject"))
                                        dr("EventStart") = EventStart
                                        dr("EventEnd") = EventEnd
                                        dr("TimeZoneIndex") = blockoutTimeZone
                                        dr("AllDayEvent") = OverrideBlank(ie("AllDayEvent"), 0, "")
                                        dr("CalendarKey") = OverrideBlank(ie("CalendarKey"), 0, "")
                                        dr("ProjectKey") = OverrideBlank(ie("ProjectKey"), 0, "")
                                        dr("CompanyKey") = companyKey
                                        dr("OfficeKey") = nOfficeKey
                                        dr("ProjectKey") = nProjectKey
                                        dr("ProjectTaskKey") = nProjectTaskKey
                                        blockoutCache.Rows.Add(dr)
                                    End If
                                End If
                            Next

                            ' The table is attached only after every entry has been processed. If
                            ' an exception occurs first, blockoutCache stays unset.
                            blockoutCacheData.blockoutCache = blockoutCache
                        End If
                    End If
                End If
            Catch ex As Exception
                ' Any failure while reading or parsing the cache is reported through the status
                ' rather than thrown to the caller.
                blockoutCacheData.cacheStatus = BlockoutDays.BlockoutCacheStatus.ErrorOccurred
            End Try
            'End get cached blockout days
        Else
            Dim startTime As DateTime = Now.ToUniversalTime
            Dim newLog As New ASObject
            Dim oldLog As New ASObject
            Dim curFolder As String = ""

            ' Load up all users associated with offices with blockout days.  These shall be the only users whose calendars
            ' should be populated with blockout days
            If Not officeUsers Is Nothing Then
                ' Rows must arrive grouped by CMFolderKey. If a key reappears after a different
                ' key, its user list and office set are started again, losing the earlier entries.
                For Each row As DataRowView In officeUsers
                    Dim CMFolderKey As Long = OverrideNull(row.Item("CMFolderKey"), 0)

                    If CMFolderKey.ToString <> curFolder Then
                        curFolder = CMFolderKey.ToString
                        newLog(curFolder) = New ArrayList
                        oldLog(curFolder) = New ASObject
                    End If

                    ' newLog maps a folder key to the user keys linked to it, in order and
                    ' possibly repeated. oldLog maps a folder key to a set of office keys, stored
                    ' as keys with the value True, so each office is counted once.
                    newLog(curFolder).Add(OverrideNull(row.Item("UserKey"), 0))
                    oldLog(curFolder)(OverrideNull(row.Item("OfficeKey"), 0).ToString) = True
                Next
            End If

            ' The regeneration window always runs from two years and one month before today to two
            ' years after today, replacing any startDate and endDate passed in. The same window is
            ' saved with the cache.
            startDate = Today.AddYears(-2).AddMonths(-1)
            endDate = Today.AddYears(2)

            ' The current user is loaded to supply the time zone used for fetching events and
            ' stored with the cache.
            Dim blockoutUser As New DBSession()
            blockoutUser.Load("user", userKey, False)

            Dim cm As MobileCalendarManager

            ' Callers may pass eventData directly. Otherwise, every company calendar is gathered
            ' into display folders and their events are fetched for the window.
            If eventData Is Nothing Then
                cm = New MobileCalendarManager(companyKey, userKey, HttpContext.Current.Application, "ListManagerGetBlockoutDays", blockoutUser.TimeZoneIndex)

                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@CompanyOnly", DBBoolValue(companyOnly))

                Dim calendars As Array = getArrayFromDataTable(db.ExecuteDataTable("spCalendarManagerGetAllCompanyCalendars"))

                Dim folders As ArrayList = New ArrayList

                For Each c As ASObject In calendars
                    MobileCalendarManager.updateDisplayCalendar(folders, OverrideBlank(c("CMFolderKey"), 0, ""), True, c)
                Next

                eventData = cm.getEvents(folders.ToArray, startDate, endDate, , , , , , , , , specialBlockout)
            End If

            For Each item As ASObject In eventData
                ' Inside this loop the local userKey hides the class member of the same name.
                ' Events without a user are given -1.
                Dim userKey As Long = OverrideBlank(item("userKey"), 0, "")

                If userKey = 0 Then
                    userKey = -1
                End If

                '#3126
                Dim events As Array = CType(item("events"), Array)

                If Not events Is Nothing Then
                    For Each blockouts As ASObject In events
                        Dim blockout As ASObject = blockouts("data")

                        If Not blockout Is Nothing Then
                            Dim blockoutEventStart As DateTime = blockout("EventStart")
                            Dim blockoutEventEnd As DateTime = blockout("EventEnd")

                            Dim blockoutEventStartAdjust As DateTime = blockout("EventStart")
                            Dim blockoutEventEndAdjust As DateTime = blockout("EventEnd")
                            Dim subject As String = blockout("Subject")
                            ' dayCount is the number of calendar days the event touches, measured
                            ' by elapsed time. For example, 09:00 to 17:00 is 480 minutes, so
                            ' Floor(480/1440)+1 = 1. 09:00 to 08:00 two days later is 2820
                            ' minutes, giving 1+1 = 2.
                            Dim dayCount As Long = DateDiff(DateInterval.Minute, blockoutEventStartAdjust, blockoutEventEndAdjust)

                            dayCount = Math.Floor(dayCount / 1440) + 1

                            ' An end time at or before the start makes the count zero or negative,
                            ' so it is forced up to one day.
                            If Not dayCount > 0 Then
                                dayCount = 1
                            End If

                            If adjustAllDay Then
                                If OverrideBlank(blockout("AllDayEvent"), 0, "") = 1 Then
                                    ' The start may move forward a day and the end back a day,
                                    ' and dayCount is recomputed from the adjusted dates.
                                    If DateAndTime.Hour(blockout("EventStart")) > 12 Then
                                        blockoutEventStartAdjust = DateAdd(DateInterval.Day, 1, blockout("EventStart"))
                                    End If

                                    If DateAndTime.Hour(blockout("EventEnd")) < 12 Then
                                        blockoutEventEndAdjust = DateAdd(DateInterval.Day, -1, blockout("EventEnd"))
                                    End If

                                    dayCount = DateDiff(DateInterval.Day, blockoutEventStartAdjust, blockoutEventEndAdjust) + 1

                                    If Not dayCount > 0 Then
                                        dayCount = 1
                                    End If
                                End If
                            End If

                            ' Assigning the short date string drops the time of day, leaving
                            ' midnight. The end is then start plus dayCount-1 days, so the loop
                            ' below runs exactly dayCount times.
                            blockoutEventStartAdjust = blockoutEventStartAdjust.ToShortDateString
                            blockoutEventEndAdjust = DateAdd(DateInterval.Day, dayCount - 1, blockoutEventStartAdjust)
                            Dim taskKey As Long = 0

                            ' A positive ProjectTaskKey wins. Otherwise TaskKey is used,
                            ' defaulting to 0.
                            If OverrideBlank(blockout("ProjectTaskKey"), 0, "") > 0 Then
                                taskKey = OverrideBlank(blockout("ProjectTaskKey"), 0, "")
                            Else
                                taskKey = OverrideBlank(blockout("TaskKey"), 0, "")
                            End If

                            Dim iterationDate As DateTime = blockoutEventStartAdjust

                            ' Emits rows for each day, yet every row keeps the event's original,
                            ' unadjusted EventStart and EventEnd.
                            Do While iterationDate <= blockoutEventEndAdjust
                                Dim dayFormat As String = getDayFormat(iterationDate)

                                ' A folder with no linked office users gets one row per day for
                                ' the event's own user.
                                If newLog(item("folderKey").ToString) Is Nothing Then
                                    dr = blockoutCache.NewRow
                                    dr("CalendarDate") = dayFormat
                                    dr("UserKey") = userKey
                                    dr("Subject") = subject
                                    dr("EventStart") = blockoutEventStart
                                    dr("EventEnd") = blockoutEventEnd
                                    dr("TimeZoneIndex") = OverrideBlank(blockout("TimeZoneIndex"), 35, "")
                                    dr("AllDayEvent") = OverrideBlank(blockout("AllDayEvent"), 0, "")
                                    dr("CalendarKey") = OverrideBlank(blockout("CalendarKey"), 0, "")
                                    dr("CompanyKey") = companyKey
                                    dr("FolderKey") = OverrideBlank(item("folderKey"), 0, "")
                                    dr("ProjectKey") = OverrideBlank(blockout("ProjectKey"), 0, "")
                                    dr("ProjectTaskKey") = taskKey

                                    blockoutCache.Rows.Add(dr)
                                Else
                                    Dim itmDictionaryEntry As DictionaryEntry

                                    ' For a folder linked to offices, one row is written per
                                    ' office with UserKey -2, then one row per linked user.
                                    If oldLog(item("folderKey").ToString) IsNot Nothing Then
                                        For Each itmDictionaryEntry In oldLog(item("folderKey").ToString)
                                            dr = blockoutCache.NewRow
                                            dr("CalendarDate") = dayFormat
                                            dr("UserKey") = -2
                                            ' For blockout days loaded from the common calendar there are no specific users.  Assigning the basic Supervisor (-2).
                                            dr("Subject") = subject
                                            dr("EventStart") = blockoutEventStart
                                            dr("EventEnd") = blockoutEventEnd
                                            dr("TimeZoneIndex") = OverrideBlank(blockout("TimeZoneIndex"), 35, "")
                                            dr("AllDayEvent") = OverrideBlank(blockout("AllDayEvent"), 0, "")
                                            dr("CalendarKey") = OverrideBlank(blockout("CalendarKey"), 0, "")
                                            dr("CompanyKey") = companyKey
                                            dr("OfficeKey") = OverrideBlank(itmDictionaryEntry.Key, 0, "")
                                            dr("FolderKey") = OverrideBlank(item("folderKey"), 0, "")
                                            dr("ProjectKey") = OverrideBlank(blockout("ProjectKey"), 0, "")
                                            dr("ProjectTaskKey") = taskKey

                                            blockoutCache.Rows.Add(dr)
                                        Next
                                    End If

                                    ' OK.  So, if blockout is for a particular office or location, but not a folder workspace, then don't add this data to the folder.
                                    ' Only include office-generated blockout days for folder workspace.
                                    Dim addUsers As Array = CType(newLog(item("folderKey").ToString).ToArray, Array)

                                    For Each oItem As Long In addUsers
                                        dr = blockoutCache.NewRow
                                        dr("CalendarDate") = dayFormat
                                        dr("UserKey") = oItem
                                        dr("Subject") = subject
                                        dr("EventStart") = blockoutEventStart
                                        dr("EventEnd") = blockoutEventEnd
                                        dr("TimeZoneIndex") = OverrideBlank(blockout("TimeZoneIndex"), 35, "")
                                        dr("AllDayEvent") = OverrideBlank(blockout("AllDayEvent"), 0, "")
                                        dr("CalendarKey") = OverrideBlank(blockout("CalendarKey"), 0, "")
                                        dr("CompanyKey") = companyKey
                                        dr("FolderKey") = OverrideBlank(item("folderKey"), 0, "")
                                        dr("ProjectKey") = OverrideBlank(blockout("ProjectKey"), 0, "")
                                        dr("ProjectTaskKey") = taskKey

                                        blockoutCache.Rows.Add(dr)
                                    Next
                                End If

                                iterationDate = DateAdd(DateInterval.Day, 1, iterationDate)
                            Loop
                        End If
                    Next
                End If
            Next

            ' The new table is serialized and stored with its window and time zone, and a log row
            ' records the timing and event count. Errors here are swallowed, so the newly built
            ' data is still returned.
            Try
                Dim blockoutData As Array = getArrayFromDataTable(blockoutCache)

                If Not blockoutData Is Nothing Then
                    Dim s As New WJsonSerializer
                    Dim jsonString As String = s.SerializeArray(blockoutData)

                    ' The cache update is skipped when serialization yields an empty string, but
                    ' the log row is still written.
                    If jsonString.Length > 0 Then
                        db.RemoveParameters()
                        db.AddParameter("@CompanyKey", companyKey)
                        db.AddParameter("@CompanyOnly", DBBoolValue(companyOnly))
                        db.AddParameter("@BlockoutData", jsonString)
                        db.AddParameter("@MinDate", startDate)
                        db.AddParameter("@MaxDate", endDate)
                        db.AddParameter("@TimeZoneIndex", blockoutUser.TimeZoneIndex)
                        db.ExecNonQuery("sptBlockoutCacheUpdate")
                    End If

                    db.RemoveParameters()
                    db.AddParameter("@CompanyKey", companyKey)
                    db.AddParameter("@StartTime", startTime)
                    db.AddParameter("@EndTime", Now.ToUniversalTime)
                    db.AddParameter("@CompanyOnly", DBBoolValue(companyOnly))
                    db.AddParameter("@BlockoutStartDate", startDate)
                    db.AddParameter("@BlockoutEndDate", endDate)
                    db.AddParameter("@NumEvents", blockoutData.Length)
                    db.AddParameter("@MinorUpdateLog", "Blockout Days generated by Web (not TM) for Development or QA")
                    db.ExecNonQuery("sptBlockoutCacheLogUpdate")
                End If
            Catch ex As Exception
            End Try

            db.RemoveParameters()
            ' The company's queue rows are deleted after every regeneration, even if storing the
            ' cache failed.
            db.ExecNonQuery(CommandType.Text, "DELETE tBlockoutCacheQueue WHERE CompanyKey = " & companyKey.ToString, True)

            blockoutCacheData.cacheStatus = BlockoutDays.BlockoutCacheStatus.Current
            blockoutCacheData.blockoutCache = blockoutCache
        End If

        Return blockoutCacheData
    End Function

    ''' <summary>
    ''' Formats a date as year, then two-digit month, then two-digit day. For example, month 3 and
    ''' day 7 become "03" and "07", appended to the year.
    ''' </summary>
    Function getDayFormat(ByVal dte As DateTime) As String
        Dim dayFormat As String = ""
        Dim dayPart As String = ""
        dayFormat = dte.Year
        dayPart = dte.Month

        ' Len of the month or day text is 1 only for values 1 through 9, which then get a leading
        ' zero.
        If Len(dayPart) = 1 Then
            dayPart = "0" & dayPart
        End If

        dayFormat += dayPart
        dayPart = dte.Day

        If Len(dayPart) = 1 Then
            dayPart = "0" & dayPart
        End If

        dayFormat += dayPart

        Return dayFormat

    End Function

    ' Called when initially loading the web application
    Function getTimeSheets() As DataTable

        ' Prepares a #TimePeriods temporary table and then runs spLoadTimePeriods for the company
        ' and user. It returns the resulting table, or Nothing when no rows come back.
        Dim sql As String

        sql = "if exists (select * from sysobjects where name = '#TimePeriods') drop table #TimePeriods"
        db.RemoveParameters()
        ' Automatic closing is switched off before the temporary-table statements, because a SQL
        ' Server #-table exists only as long as the session that created it.
        db.AutoCloseConnection = False
        d.ExecNonQuery(CommandType.Text, sql, True)

        ' The table has BeginPeriod and EndPeriod dates and a 50-character AlreadyCreated text
        ' column, all nullable.
        sql = "create table #TimePeriods"
        sql = sql & " (BeginPeriod smalldatetime null,"
        sql = sql & " EndPeriod smalldatetime null,"
        sql = sql & " AlreadyCreated char(50) null)"
        d.ExecNonQuery(CommandType.Text, sql, True)

        ' Parameters are added after the text commands, relying on the RemoveParameters call made
        ' before the drop.
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        Dim dt As DataTable = db.ExecuteDataTable("spLoadTimePeriods")


        If db.Populated Then
            Return dt
        End If

        Return Nothing

    End Function
End Class
End Namespace
