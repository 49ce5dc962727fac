' Serves client requests for reminders, burn charts and GL transaction setup, and converts times
' to a user's time zone. loadMeetingReminders merges upcoming calendar events and activities with
' stored per-day reminder state, and reminderSetDisplayed and reminderDismissed write that state
' back under the same entity, key, user and date parts. getBurnChart checks access, loads a header
' row, then either returns queue status or rebuilds and returns the chart tables. Every public
' method first calls initRequest and returns response unchanged if it fails. dba keeps its
' parameter list between calls, so each call clears it before adding parameters.
Option Strict Off
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports com.TheSilentGroup.Fluorine
Imports com.TheSilentGroup.Fluorine.Data
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.TaskUserHour
Namespace WJAPP.Modules.Common
#Region "Common"
Partial Public Class Common
    Inherits RemoteObjectHandler

#Region "Reminders"

    ''' <summary>
    ''' Returns array of calendar events and tasks with alerts
    ''' </summary>
    ''' <returns>The active reminders.</returns>
    Private Function loadMeetingReminders() As Array
        ' Events run from yesterday through 15 days ahead, so reminders for items that started
        ' late yesterday still appear.
        Dim dtx As New Framework.CommonObjects.Calendar(userKey, companyKey, "WJApp")
        Dim eventArray As Array = dtx.getAllUserMeetings(Today.AddDays(-1), Today.AddDays(15), -1, True, TriState.False, "user", TriState.False, False, True, False, False, Nothing, False, Nothing)
        ' Used only to convert stored snooze times into the user's local time.
        Dim timeZoneIndex As Long = dtx.rights.TimeZoneIndex
        Dim activeReminders As ArrayList = New ArrayList
        dba.RemoveParameters()
        dba.AddParameter("@UserKey", userKey)
        ' Stored reminder state for this user, one row per entity occurrence date, grouped by
        ' entity key below.
        Dim reminderArray As Array = getArrayFromDataTable(dba.ExecuteDataTable("sptCalendarReminderGetForUser"))
        Dim reminders As ASObject = New ASObject
        Dim cal As ASObject = New ASObject
        Dim act As ASObject = New ASObject
        reminders("Calendar") = cal
        reminders("Activity") = act
        Dim key As String
        For Each reminder As ASObject In reminderArray
            ' The grouping key is EntityKey as a string, so lookups below must also pass their
            ' keys through ToString.
            key = OverrideBlank(reminder("EntityKey"), 0, "").ToString
            ' Any entity other than tCalendar is filed under activities.
            If reminder("Entity") = "tCalendar" Then
                If cal(key) Is Nothing Then cal(key) = New ArrayList
                DirectCast(cal(key), ArrayList).Add(reminder)
            Else
                If act(key) Is Nothing Then act(key) = New ArrayList
                DirectCast(act(key), ArrayList).Add(reminder)
            End If
        Next

        Dim rt As ASObject
        Dim s As ASObject
        Dim rb As Boolean
        Dim rdb As ASObject
        Dim reminderArrayForKey As ArrayList
        Dim minStart As Date = Now.AddMinutes(1)
        Dim reminderStart As Date
        ' uid increases for every event, including skipped ones, so the suffix is the event's
        ' position in eventArray; two occurrences of CalendarKey 42 at positions 3 and 7 get uids
        ' ending "_42_3" and "_42_7".
        Dim uid As Long = 0
        For Each Item As ASObject In eventArray
            rb = False : rdb = Nothing : rt = Item("data")
            reminderStart = CDate(OverrideBlank(rt("EventStart")))
            ' An event takes part only if ReminderTime or ReminderMinutes is positive; the rest
            ' are skipped but still advance uid.
            If OverrideBlank(rt("ReminderTime"), 0, "") > 0 Or OverrideBlank(rt("ReminderMinutes"), 0, "") > 0 Then 'reminder is set
                If Item("type") = "activity" Then
                    ' Activities are looked up by the data's ActivityKey and other events by the
                    ' item's CalendarKey; a key with no stored rows leaves reminderArrayForKey
                    ' Nothing, as the grouping loop also assumes.
                    reminderArrayForKey = act(OverrideBlank(rt("ActivityKey"), 0, "").ToString)
                Else
                    reminderArrayForKey = cal(OverrideBlank(Item("CalendarKey"), 0, "").ToString)
                End If
                If Not reminderArrayForKey Is Nothing Then
                    ' Matching uses only month, day and year, so an event starting 5 March 14:00
                    ' matches the row with EventMonth 3, EventDay 5 and that year; the first such
                    ' row wins.
                    For Each reminderDB As ASObject In reminderArrayForKey
                        If OverrideBlank(reminderDB("EventMonth"), 0, "") = reminderStart.Month And _
                        OverrideBlank(reminderDB("EventDay"), 0, "") = reminderStart.Day And _
                        OverrideBlank(reminderDB("EventYear"), 0, "") = reminderStart.Year Then
                            rdb = reminderDB
                            Exit For
                        End If
                    Next
                End If
                ' A matching row shows the reminder only when it is neither dismissed nor
                ' displayed; with no row, the reminder has never been acted on and is shown.
                If Not rdb Is Nothing Then
                    If OverrideBlank(rdb("Dismissed"), 0, "") = 0 And OverrideBlank(rdb("Displayed"), 0, "") = 0 Then
                        rb = True
                        If IsDate(rdb("SnoozeTime")) Then
                            rt("SnoozeTime") = Utils.ToLocalTime(CDate(rdb("SnoozeTime")), timeZoneIndex)
                        End If
                    End If
                Else
                    rb = True
                End If
                If rb = True Then
                    ' DBEventStart is compared with UTC now: a start of 10:00 UTC is still shown
                    ' at 10:45 (45 minutes) but dropped at 11:30 (90 minutes); future events give
                    ' a negative difference and are kept.
                    If Not DateDiff(DateInterval.Minute, CDate(rt("DBEventStart")), Now.ToUniversalTime) > 60 Then
                        If Item("type") = "activity" Then
                            s = New ASObject
                            s("entity") = Item("type")
                            s("key") = rt("ActivityKey")
                            s("uid") = Item("type") & "_" & rt("ActivityKey") & "_" & uid.ToString
                            ' start comes from the outer item, not the data, and the client sends
                            ' it back as "start" to reminderSetDisplayed and reminderDismissed.
                            s("start") = Item("EventStart")
                            s("data") = rt
                        Else
                            s = New ASObject
                            s("entity") = Item("type")
                            s("key") = Item("CalendarKey")
                            s("uid") = Item("type") & "_" & Item("CalendarKey") & "_" & uid.ToString
                            s("start") = Item("EventStart")
                            s("data") = rt
                        End If
                        activeReminders.Add(s)
                    End If
                End If
            End If
            uid += 1
        Next
        Return activeReminders.ToArray
    End Function

    ''' <summary>
    ''' Sets the reminder to displayed so it will not displayed again on login
    ''' </summary>
    ''' <returns>The set response.</returns>
    Public Function reminderSetDisplayed(ByVal request As ASObject) As ASObject
        ' If initRequest fails, nothing is written and response is returned as it is.
        If Not initRequest(request, True) Then Return response
        Dim rt As ASObject = parms("item")
        ' When start is not a date, nothing is stored, but a normal response is still returned.
        If IsDate(rt("start")) Then
            Dim EventDate As Date = CDate(rt("start"))
            dba.RemoveParameters()
            ' "event" maps to tCalendar and any other entity maps to tActivity, matching the split
            ' that loadMeetingReminders makes on tCalendar.
            dba.AddParameter("@Entity", IIf(OverrideBlank(rt("entity")) = "event", "tCalendar", "tActivity"))
            dba.AddParameter("@EntityKey", OverrideBlank(rt("key")))
            dba.AddParameter("@UserKey", userKey)
            ' These date parts must equal the occurrence's day for loadMeetingReminders to find
            ' the row again.
            dba.AddParameter("@EventMonth", EventDate.Month)
            dba.AddParameter("@EventDay", EventDate.Day)
            dba.AddParameter("@EventYear", EventDate.Year)
            dba.ExecNonQuery("sptCalendarReminderSetDisplayed")
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Sets the reminder to dismissed
    ''' </summary>
    ''' <returns>The set response.</returns>
    Public Function reminderDismissed(ByVal request As ASObject) As ASObject
        ' Same precondition and date handling as reminderSetDisplayed; only the procedure and its
        ' extra flags differ.
        If Not initRequest(request, True) Then Return response
        Dim rt As ASObject = parms("item")
        If IsDate(rt("start")) Then
            Dim EventDate As Date = CDate(rt("start"))
            dba.RemoveParameters()
            dba.AddParameter("@Entity", IIf(OverrideBlank(rt("entity")) = "event", "tCalendar", "tActivity"))
            dba.AddParameter("@EntityKey", OverrideBlank(rt("key")))
            dba.AddParameter("@UserKey", userKey)
            dba.AddParameter("@EventMonth", EventDate.Month)
            dba.AddParameter("@EventDay", EventDate.Day)
            dba.AddParameter("@EventYear", EventDate.Year)
            ' With Dismissed set to 1, loadMeetingReminders stops returning this occurrence.
            dba.AddParameter("@Dismissed", 1)
            dba.AddParameter("@Snooze", -1)
            dba.ExecNonQuery("sptCalendarReminderUpdate")
        End If
        Return setResponse()
    End Function
#End Region

#Region "Burn Chart"

    ''' <summary>
    ''' Each entity gets its own access check and header, and pkname becomes the key parameter for
    ''' every spBurnChart call; for an entity not listed, pkname stays empty.
    ''' </summary>
    Public Function getBurnChart(ByVal request As ASObject) As ASObject
        Dim ds As DataSet
        If Not initRequest(request, True) Then Return response
        Dim entity As String = OverrideBlank(parms("entity"), "project").ToLower
        Dim entityKey As Long = OverrideBlank(parms("entityKey"), 0)
        Dim pkname As String = ""
        Dim forceRefresh As Boolean = OverrideBlank(parms("forceRefresh"), False)
        Select Case entity
            Case "project"
                If Not checkAccess("tProject", entityKey) Then Return setResponseAccessDenied()
                data("header") = getASObjectFromDataRow(lperDB.GetProjectRow(entityKey))
                pkname = "@ProjectKey"
            Case "retainer"
                If Not checkAccess("tRetainer", entityKey) Then Return setResponseAccessDenied()
                dba.RemoveParameters()
                dba.AddParameter("@RetainerKey", entityKey)
                data("header") = Utils.getASObjectFromDataRow(dba.ExecuteDataRow("sptRetainerGet"))
                pkname = "@RetainerKey"
            Case "campaign"
                If Not checkAccess("tCampaign", entityKey) Then Return setResponseAccessDenied()
                dba.RemoveParameters()
                dba.AddParameter("@CampaignKey", entityKey)
                dba.AddParameter("@UserKey", userKey)
                Dim rsCampaign As DataSet = dba.ExecuteDataset("sptCampaignGetDetail")
                data("header") = Utils.getASObjectFromDataRow(rsCampaign.Tables(0).Rows(0))
                dba.RemoveParameters()
                dba.AddParameter("@CampaignKey", entityKey)
                Dim rs As DataSet = dba.ExecuteDataset("sptCampaignGetDetail")
                ' The project list comes from the fourth table of a second sptCampaignGetDetail
                ' call, made without @UserKey.
                data("projectList") = WJAPP.Framework.LookupUtils.packageLookupList(rs.Tables(3), "DisplayName", "ProjectKey", , , , , , 0, "All", , , True, , "Campaign: " + OverrideBlank(data("header")("CampaignFullName")))
                pkname = "@CampaignKey"
        End Select
        Dim errorTryingToFixingIt As Boolean = False
        Try
            dba.RemoveParameters()
            dba.AddParameter(pkname, entityKey)
            If forceRefresh Then
                ' The first call passes RollupOption 5 when forced and 3 otherwise, and the shape
                ' of its result decides which path follows.
                dba.AddParameter("@RollupOption", 5)
            Else
                dba.AddParameter("@RollupOption", 3)
            End If
            ds = dba.ExecuteDataset("spBurnChart")
            ' A single table carries queue status. Any other table count sets the flag, which
            ' skips the refetch and uses this result as the chart. An exception leaves the flag
            ' False, so the refetch below runs.
            If ds.Tables.Count = 1 Then
                If ds.Tables(0).Rows.Count > 0 Then
                    'we are still processing the chart, tell the client to tell user chart is not ready
                    Dim row As ASObject = getASObjectFromDataRow(ds.Tables(0).Rows(0))
                    If Not row Is Nothing Then
                        ' A non-blank AddedToQueue means this call queued the chart; the client
                        ' gets the queue row with its times in local time, and no chart tables.
                        If OverrideBlank(row("AddedToQueue")).Length > 0 Then
                            'this was added to the queue when retrieving burn chart
                            If IsDate(row("AddedToQueue")) Then row("AddedToQueue") = toLocalTime(CDate(row("AddedToQueue")), timeZoneIndex)
                            If IsDate(row("ProcessTime")) Then row("ProcessTime") = toLocalTime(CDate(row("ProcessTime")), timeZoneIndex)
                            data("burnChartQueue") = row
                            Return setResponse()
                        Else
                            'was already in the processing queue
                            Dim TotalBuckets As Long = OverrideBlank(row("BucketCount"), 0)
                            ' Large charts stay queued: with 450 buckets the queue entry is
                            ' updated and its fresh row returned, while with 200 buckets
                            ' forceRefresh makes the code rebuild the chart below in the same
                            ' request.
                            If TotalBuckets > 300 Then
                                Dim qentity As String = OverrideBlank(row("Entity"))
                                Dim qentityKey As Long = OverrideBlank(row("EntityKey"), 0)
                                dba.RemoveParameters()
                                dba.AddParameter("@Entity", qentity)
                                dba.AddParameter("@EntityKey", qentityKey)
                                dba.AddParameter("@TotalBuckets", TotalBuckets)
                                dba.ExecNonQuery("sptBurnChartQueueUpdate")
                                row = getBurnChartQueue(qentity, qentityKey)
                                If IsDate(row("AddedToQueue")) Then row("AddedToQueue") = toLocalTime(CDate(row("AddedToQueue")), timeZoneIndex)
                                If IsDate(row("ProcessTime")) Then row("ProcessTime") = toLocalTime(CDate(row("ProcessTime")), timeZoneIndex)
                                data("burnChartQueue") = row
                                Return setResponse()
                            Else
                                forceRefresh = True
                            End If
                        End If
                    End If
                End If
            Else
                errorTryingToFixingIt = True
            End If
        Catch ex As Exception
        End Try
        If Not errorTryingToFixingIt Then
            ' A forced rebuild runs first with RollupOption 1; the next call passes only the key
            ' and reads the chart.
            If forceRefresh Then
                dba.RemoveParameters()
                dba.AddParameter(pkname, entityKey)
                dba.AddParameter("@RollupOption", 1)
                dba.ExecNonQuery("spBurnChart")
            End If
            dba.RemoveParameters()
            dba.AddParameter(pkname, entityKey)
            ds = dba.ExecuteDataset("spBurnChart")
        End If
        ' ReturnValue comes from whichever spBurnChart call ran last.
        If dba.ReturnValue = 2 Then data("burnChartEmpty") = True
        ' Four tables are expected; only the chart table's TimeStamp column is converted to local
        ' time.
        addTable(TableToLocalTime(ds.Tables(0), "TimeStamp", timeZoneIndex), "burnChart")
        addTable(ds.Tables(1), "overUnder")
        addTable(ds.Tables(2), "finalOverUnder")
        addTable(ds.Tables(3), "assignmentOverUnder")

        dba.RemoveParameters()
        dba.AddParameter(pkname, entityKey)
        ' Last access is recorded only when chart tables are returned; the queue paths return
        ' earlier.
        dba.ExecNonQuery("sptBurnChartUpdateLastAccess")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Reads a single queue row for the entity and key taken from the spBurnChart status row.
    ''' </summary>
    Private Function getBurnChartQueue(ByVal entity As String, ByVal entityKey As Long) As ASObject
        dba.RemoveParameters()
        dba.AddParameter("@Entity", entity)
        dba.AddParameter("@EntityKey", entityKey)
        Return dba.ExecuteASObject("sptBurnChartQueueGet")
    End Function


    ''' <summary>
    ''' Access is checked as in getBurnChart, but the detail procedure takes the table name; an
    ''' entity name not listed keeps tProject and gets no access check.
    ''' </summary>
    Function getBurnChartDetail(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim entity As String = OverrideBlank(parms("entity"), "project").ToLower
        Dim entityKey As Long = OverrideBlank(parms("entityKey"), 0)
        ' With Option Strict Off this converts implicitly, so a value that cannot become a date
        ' throws here.
        Dim bucketStart As Date = parms("bucketStart")

        'Entity mapping to database: This is used by some queries
        Dim entityDB As String = "tProject"

        Select Case entity
            Case "project"
                If Not checkAccess("tProject", entityKey) Then Return setResponseAccessDenied()

            Case "retainer"
                If Not checkAccess("tRetainer", entityKey) Then Return setResponseAccessDenied()
                entityDB = "tRetainer"

            Case "campaign"
                If Not checkAccess("tCampaign", entityKey) Then Return setResponseAccessDenied()
                entityDB = "tCampaign"
        End Select

        dba.RemoveParameters()
        dba.AddParameter("@Entity", entityDB)
        dba.AddParameter("@EntityKey", entityKey)
        dba.AddParameter("@BucketStart", bucketStart)
        Dim ds As DataSet = dba.ExecuteDataset("sptBurnChartDetailGet")

        ' If no DataSet comes back, no tables are added and a normal response is still returned.
        If Not ds Is Nothing Then
            addTable(ds.Tables(0), "prevWeeksTotal")
            addTable(ds.Tables(1), "project")
            addTable(ds.Tables(2), "actual")
            addTable(ds.Tables(3), "actualPlan")

            ' Response and response are the same member, since Visual Basic names are not
            ' case-sensitive; prevWeek marks buckets that start before this week's Monday.
            Response("thisMonday") = getPreviousMonday(Today)

            If bucketStart < Response("thisMonday") Then Response("prevWeek") = True
        End If

        Return setResponse()
    End Function

#End Region
#Region "TimeZone Converstion"
    ''' <summary>
    ''' The index-to-zone map is built once and cached in application state under "TimeZones"; when
    ''' indexes repeat, the first zone wins. This needs a current HttpContext. An unknown index
    ''' returns the input time unchanged.
    ''' </summary>
    Function toLocalTime(ByVal dteTime As Date, ByVal TimeZoneIndex As Integer) As Date
        Dim timeZoneList As Win32TimeZone()
        Dim TimeZoneMap As New Hashtable
        Dim tz As Win32TimeZone
        If System.Web.HttpContext.Current.Application("TimeZones") Is Nothing Then
            timeZoneList = TimeZones.GetTimeZones
            For Each tz In timeZoneList
                If Not TimeZoneMap.ContainsKey(tz.Index) Then TimeZoneMap.Add(tz.Index, tz)
            Next
            System.Web.HttpContext.Current.Application("TimeZones") = TimeZoneMap
        Else
            TimeZoneMap = System.Web.HttpContext.Current.Application("TimeZones")
        End If
        If TimeZoneMap.ContainsKey(TimeZoneIndex) Then
            tz = TimeZoneMap.Item(TimeZoneIndex)
        Else
            Return dteTime
        End If
        toLocalTime = tz.ToLocalTime(dteTime)
        tz = Nothing
    End Function

#End Region

    ''' <summary>
    ''' Settings are loaded only when loaded("loaded") is false. The local variable data hides the
    ''' member of the same name, so Me.data is passed as the target.
    ''' </summary>
    Function loadGLTransactions(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim packages As String = "adminUserSettings,billingpayments,gl_currencyrates"
        Dim data As String = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName,UseOffice,RequireOffice,UseGLCompany,RequireGLCompany,UseBillingTitles"
        data += ",RequireGLAccounts,UseMedia,DefaultSalesAccountKey,MultiCurrency,CurrencyID,UseHmrcVat"
        Dim params As String = ""
        Dim returnData As String = "glTransactionsDetail"
        Dim ownerTables As String = "tClass,tOffice,tDepartment,tGLCompany,tSalesTax"
        If Not loaded("loaded") Then
            packageSetup(Me.data, params, packages, data, returnData, ownerTables)
        End If
        Return setResponse()
    End Function



End Class
#End Region
End Namespace
