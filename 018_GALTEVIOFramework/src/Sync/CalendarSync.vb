' Connects external calendar sync clients to the application's calendar, activity, task and form
' data. It turns parsed iCalendar components into calendar-manager and activity saves, and turns
' stored events back into VCALENDAR text. One folder key encodes the data source: values above
' 3000000000 select forms, above 2000000000 task subscriptions, and above 1000000000 another
' user's activities. Negative values select calendar resources, and every other value is an
' ordinary calendar folder. Each instance reuses one RemoteObjectRequest and one data-access field
' in every method, resetting parameters before each call, so parameters from one call last only
' until the next. The application name given to the constructor switches attendee merging for
' CalDAV and skips sequence storage for Google.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.IPWorks
Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Text.RegularExpressions
Imports System.Web.HttpContext
Imports System.Configuration.ConfigurationManager
Imports System.Web.Mail
Imports System.Math
Imports System.Web
Imports Newtonsoft.Json
Imports System.Globalization

Namespace Sync
	''' <summary>
	''' The user, company, application and time zone are fixed at construction and read by every
	''' method; no method assigns these fields again.
	''' </summary>
	Public Class CalendarSync
		''' <summary>
		''' Reused by most methods, each of which clears its parameters before adding its own, so
		''' its contents belong only to the call that last filled them.
		''' </summary>
		Private ro As RemoteObjectRequest
		Private userKey As Long
		Private companyKey As Long
		Private application As String
		Private calMgr As CalendarManager
		''' <summary>
		''' Passed to every icsParserEventProperties constructor here; the value -3 also switches on
		''' one flag in every icsText call made by getICSTextIncludingChildren.
		''' </summary>
		Private timeZoneIndex As Integer
		Private d As New DAL
		Private u As New Utilities
		' Synced Event Edit Levels
		Public Const EVENT_EDIT_LEVEL_NONE As Integer = 0
		''' <summary>
		''' Compared against CalendarSyncEvent.editLevel; getICSTextIncludingChildren treats a level
		''' of 1 or more as enough to show an event seen through another folder.
		''' </summary>
		Public Const EVENT_EDIT_LEVEL_VIEW As Integer = 1
		Public Const EVENT_EDIT_LEVEL_EDIT As Integer = 2

		''' <summary>
		''' A blank application name throws before any field is set, because later methods branch on
		''' the name and pass it to the calendar manager. The time zone index defaults to 35.
		''' </summary>
		Sub New(userKey As Long, companyKey As Long, application As String, Optional timeZoneIndex As Integer = 35)
			If u.OverrideBlank(application).Length = 0 Then
				Throw New System.Exception("application variable not set for CalendarSync class")
			End If
			Me.userKey = userKey
			Me.companyKey = companyKey
			Me.application = application
			Me.timeZoneIndex = timeZoneIndex
			ro = New RemoteObjectRequest(companyKey, userKey)
			calMgr = New CalendarManager
		End Sub
		''' <summary>
		''' Routes on the folder key range and returns the rows for startDate to endDate, or Nothing
		''' when the chosen query reports no rows. Ranges are tested from the highest down, because
		''' a forms key such as 3000000007 is also above 2000000000. Subtracting the range base
		''' recovers the user key, so 2000000042 queries user 42. keysOnly and lastModified apply
		''' only to resource and regular folders, and subOpts only to the subscription range.
		''' </summary>
		Function getEvents(CMFolderKey As Long, startDate As Date, endDate As Date, Optional keysOnly As Boolean = False, Optional subOpts As SubcriptionTaskOpts = Nothing, Optional lastModified As Date = #1/1/1901#) As DataView
			Dim sSQL, sGroupBy As String
			sSQL = ""
			sGroupBy = ""
			' The forms range passes the recovered user key, not the instance user, to the stored
			' procedure.
			If CMFolderKey > 3000000000 Then
				d.RemoveParameters(False)
				' Forms
				d.AddParameter("@UserKey", CMFolderKey - 3000000000, 0, 0)
				d.AddParameter("@StartDate", u.DBDateValue(startDate, False), 0, 0)
				d.AddParameter("@EndDate", u.DBDateValue(endDate, False), 0, 0)
				getEvents = d.ExecuteDataView("spCalendarManagerGetForms")
				' Without rows the code falls through to the final Return Nothing.
				If d.Populated Then Return getEvents
			ElseIf CMFolderKey > 2000000000 Then
				' Subscription Calendars
				If subOpts Is Nothing Then
					' Without options, the stored procedure is asked for the user's tasks with
					' completed tasks excluded.
					d.RemoveParameters(False)
					d.AddParameter("@UserKey", CMFolderKey - 2000000000, 0, 0)
					d.AddParameter("@StartDate", u.DBDateValue(startDate, False), 0, 0)
					d.AddParameter("@EndDate", u.DBDateValue(endDate, False), 0, 0)
					d.AddParameter("@ExcludeCompletedTasks", 1, 0, 0)
					d.AddParameter("@PredecessorsComplete", 0, 0, 0)
					getEvents = d.ExecuteDataView("spCalendarManagerGetTasks")
				Else
					' TaskType 4 produces one row per project. It joins every task of the project
					' (alias tsk) to get the earliest planned start and latest planned completion,
					' while the date and user filters apply to the user's own tasks (alias t). The
					' GROUP BY waits in sGroupBy so the optional filters below can still be added
					' to the WHERE clause first.
					If subOpts.TaskType = 4 Then
						' Project Timeline Calendar
						sSQL = "SELECT	TaskKey = 0, ISNULL(p.ProjectNumber, '') + '-' + ISNULL(p.ProjectName, '') AS TaskName,"
						sSQL &= " MIN(tsk.PlanStart) AS EventStart, "
						sSQL &= " MAX(tsk.PlanComplete) AS EventEnd, "
						sSQL &= " p.ProjectKey, p.ProjectColor, ISNULL(p.ProjectNumber, '') + '-' + ISNULL(p.ProjectName, '') AS ProjectName, "
						sSQL &= " ISNULL(c.CustomerID, '') + '-' + ISNULL(c.CompanyName, '') AS Client, u.UserName, p.StatusNotes, p.DetailedNotes "
						sSQL &= " FROM	tTask t (nolock) INNER JOIN tTaskUser tu (nolock) ON t.TaskKey = tu.TaskKey "
						sSQL &= " INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey "
						sSQL &= " INNER JOIN tTask tsk (nolock) ON tsk.ProjectKey = t.ProjectKey "
						sSQL &= " LEFT JOIN tCompany c (nolock) ON p.ClientKey = c.CompanyKey "
						sSQL &= " INNER JOIN vUserName u (nolock) ON tu.UserKey = u.UserKey "
						sSQL &= " WHERE	t.PlanStart >= @StartDate"
						sSQL &= " AND	t.PlanComplete <= @EndDate"
						sSQL &= " AND	tu.UserKey = " & CMFolderKey - 2000000000
						' The OR 1 = 0 term is always false, so tasks at 100 percent complete are
						' always excluded.
						sSQL &= " AND	(ISNULL(t.PercComp, 0) <> 100 OR 1 = 0)"
						sGroupBy = " GROUP BY p.ProjectKey, p.ProjectColor, ISNULL(p.ProjectNumber, '') + '-' + ISNULL(p.ProjectName, ''),"
						sGroupBy &= " ISNULL(c.CustomerID, '') + '-' + ISNULL(c.CompanyName, ''), u.UserName, p.StatusNotes, p.DetailedNotes"
					Else
						' Project and Regular Tasks
						sSQL = "SELECT	t.TaskKey, ISNULL(p.ProjectNumber,'') + ':' + ISNULL(t.TaskID, '') + '-' + ISNULL(t.TaskName, '') AS TaskName, t.ShowOnCalendar,"
						' Tasks flagged ShowOnCalendar = 1 report their event times; all others
						' fall back to planned start and planned completion.
						sSQL &= "   Case t.ShowOnCalendar"
						sSQL &= "       WHEN 1 THEN t.EventStart"
						sSQL &= "       ELSE t.PlanStart"
						sSQL &= "   END AS EventStart,"
						sSQL &= "   Case t.ShowOnCalendar"
						sSQL &= "       WHEN 1 THEN t.EventEnd"
						sSQL &= "       ELSE t.PlanComplete"
						sSQL &= "   END AS EventEnd,"
						sSQL &= " p.ProjectKey,"
						sSQL &= " p.ProjectColor,"
						sSQL &= " ISNULL(p.ProjectNumber, '') + '-' + ISNULL(p.ProjectName, '') AS ProjectName,"
						sSQL &= " ISNULL(c.CustomerID, '') + '-' + ISNULL(c.CompanyName, '') AS Client,"
						sSQL &= " u.UserName,"
						sSQL &= " p.StatusNotes,"
						sSQL &= " p.DetailedNotes"

						sSQL &= " FROM	tTask t (nolock)"
						sSQL &= " INNER JOIN tTaskUser tu (nolock) ON t.TaskKey = tu.TaskKey"
						sSQL &= " INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey"
						sSQL &= " LEFT JOIN tCompany c (nolock) ON p.ClientKey = c.CompanyKey"
						sSQL &= " INNER JOIN vUserName u (nolock) ON tu.UserKey = u.UserKey"

						sSQL &= " WHERE	t.PlanStart >= @StartDate"
						sSQL &= " AND	t.PlanComplete <= @EndDate"
						sSQL &= " AND	tu.UserKey = " & CMFolderKey - 2000000000
						sSQL &= " AND	(ISNULL(t.PercComp, 0) <> 100 OR 1 = 0)"
					End If
					d.RemoveParameters(False)
					d.AddParameter("@StartDate", u.DBDateValue(startDate, False), 0, 0)
					d.AddParameter("@EndDate", u.DBDateValue(endDate, False), 0, 0)
					' TaskType 1 and 2 restrict rows to that task type, 3 keeps only tasks not
					' hidden from the client, and 4 or any other value adds no filter here.
					Select Case subOpts.TaskType
						Case 1
							sSQL &= " AND t.TaskType = 1"
						Case 2
							sSQL &= " AND t.TaskType = 2"
						Case 3
							sSQL &= " AND t.HideFromClient = 0"
					End Select
					' Project number and client ID filters are added only when non-empty, and both
					' are sent as parameters rather than joined into the text.
					If Len(subOpts.ProjectNumber) > 0 Then
						sSQL &= " AND p.ProjectNumber = @ProjectNumber"
						d.AddParameter("@ProjectNumber", subOpts.ProjectNumber, 0, 0)
					End If
					If Len(subOpts.ClientID) > 0 Then
						sSQL &= " AND c.CustomerID = @ClientID"
						d.AddParameter("@ClientID", subOpts.ClientID, 0, 0)
					End If
					' Appending the grouping last keeps it after every WHERE condition; sGroupBy
					' is empty except for TaskType 4.
					sSQL &= sGroupBy
					getEvents = d.ExecuteDataView(CommandType.Text, sSQL)
				End If
				If d.Populated Then Return getEvents
			ElseIf CMFolderKey > 1000000000 Then
				' Other User Activities
				d.RemoveParameters(False)
				' The viewed user goes in as @UserKey and the signed-in user as @LoggedUserKey,
				' with completed activities excluded.
				d.AddParameter("@UserKey", CMFolderKey - 1000000000, 0, 0)
				d.AddParameter("@LoggedUserKey", userKey, 0, 0)
				d.AddParameter("@StartDate", u.DBDateValue(startDate, False), 0, 0)
				d.AddParameter("@EndDate", u.DBDateValue(endDate, False), 0, 0)
				d.AddParameter("@ExcludeCompletedActivities", 1, 0, 0)
				getEvents = d.ExecuteDataView("spCalendarManagerGetActivities")
				If d.Populated Then Return getEvents
			ElseIf CMFolderKey < 0 Then
				' Calendar Resources
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", userKey, 0, 0)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				' Resource folders are negative keys, so -CMFolderKey turns -12 into resource 12.
				' @Resources = 1 selects the resource variant of the same procedure that regular
				' folders use.
				d.AddParameter("@CMFolderKey", -CMFolderKey, 0, 0)
				d.AddParameter("@StartDate", u.DBDateValue(startDate, False), 0, 0)
				d.AddParameter("@EndDate", u.DBDateValue(endDate, False), 0, 0)
				d.AddParameter("@KeysOnly", u.BoolToDB(keysOnly), 0, 0)
				d.AddParameter("@Resources", 1, 0, 0)
				' The 1/1/1901 default means no cutoff; only a different date sends @LastModified.
				If lastModified <> #1/1/1901# Then d.AddParameter("@LastModified", u.DBDateValue(lastModified, False), 0, 0)
				getEvents = d.ExecuteDataView("spCalendarManagerGetEvents")
				If d.Populated Then Return getEvents
			Else
				' Regular Calendar
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", userKey, 0, 0)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@CMFolderKey", CMFolderKey, 0, 0)
				d.AddParameter("@StartDate", u.DBDateValue(startDate, False), 0, 0)
				d.AddParameter("@EndDate", u.DBDateValue(endDate, False), 0, 0)
				d.AddParameter("@KeysOnly", u.BoolToDB(keysOnly), 0, 0)
				If lastModified <> #1/1/1901# Then d.AddParameter("@LastModified", u.DBDateValue(lastModified, False), 0, 0)
				getEvents = d.ExecuteDataView("spCalendarManagerGetEvents")
				If d.Populated Then Return getEvents
			End If
			' Callers receive Nothing rather than an empty view whenever the selected query
			' reported no rows.
			Return Nothing

		End Function
		''' <summary>
		''' Loads one calendar event by key in abbreviated form through the shared calMgr, wraps it
		''' as a calendar-type event for the current user and applies setUserFolderKey.
		''' </summary>
		Function getEvent(calendarKey As Long) As CalendarSyncEvent
			With ro
				.clearParams()
				.addParam("calendarKey", calendarKey)
				.addParam("userKey", userKey)
				.addParam("abbreviated", True)
			End With
			Dim iEvent As New CalendarSyncEvent(calMgr.getEvent(ro), userKey, CalendarSyncEvent.enEventType.calendar, Nothing)
			setUserFolderKey(iEvent)
			Return iEvent
		End Function
		''' <summary>
		''' Looks an event up by UID instead of key. CMFolderKey -1 and an empty application are
		''' sent as given, and parentOnly is converted to a database boolean first. The result goes
		''' through the same wrapping and folder adjustment as the key overload.
		''' </summary>
		Function getEvent(UID As String, Optional CMFolderKey As Long = -1, Optional parentOnly As Boolean = False, Optional application As String = "") As CalendarSyncEvent
			With ro
				.clearParams()
				.addParam("UID", UID)
				.addParam("CMFolderKey", CMFolderKey)
				.addParam("parentOnly", u.DBBoolValue(parentOnly))
				.addParam("userKey", userKey)
				.addParam("abbreviated", True)
				.addParam("application", application)
			End With
			Dim iEvent As New CalendarSyncEvent(calMgr.getEvent(ro), userKey, CalendarSyncEvent.enEventType.calendar, Nothing)
			setUserFolderKey(iEvent)
			Return iEvent

		End Function
		''' <summary>
		''' Only the first parsed component is used: its subject, start and end, together with the
		''' folder, are sent to the calendar manager to find a matching stored calendar key.
		''' </summary>
		Function getCalendarKeyFromSubjectDate(events As Array, folderKey As Long) As Long
			Dim iEvent As icsParserEventProperties = New icsParserEventProperties(events(0), icsParser.PARSER_COMPONENT.DDAY, timeZoneIndex, False, False)
			With ro
				.clearParams()
				.addParam("companyKey", companyKey)
				.addParam("userKey", userKey)
				.addParam("folderKey", folderKey)
				.addParam("eventSubject", iEvent.subject)
				.addParam("eventStart", iEvent.eventStart)
				.addParam("eventEnd", iEvent.eventEnd)
				.addParam("abbreviated", True)
			End With
			Return calMgr.getCalendarKeyFromSubjectDate(ro)
		End Function
		''' <summary>
		''' Finds the current user's attendee row for an event with the same subject, start and end
		''' in the component's user folder. The table is nested as response.data.table so it can go
		''' to the CalendarSyncEvent constructor in place of a calendar-manager response.
		''' </summary>
		Function getEventByParms(eventProp As icsParserEventProperties) As CalendarSyncEvent
			Dim sSQL As String
			Dim dt As DataTable
			sSQL = ""
			Dim data As New ASObject()
			Dim response As New ASObject()
			sSQL &= "SELECT * FROM tCalendar c (NOLOCK) INNER JOIN tCalendarAttendee ca (NOLOCK) ON c.CalendarKey = ca.CalendarKey "
			sSQL &= "WHERE c.Subject = @Subject "
			sSQL &= "AND c.EventStart = @EventStart "
			sSQL &= "AND c.EventEnd = @EventEnd "
			sSQL &= "AND ca.EntityKey = " & userKey & " "
			sSQL &= "AND ca.CMFolderKey = " & eventProp.userCMFolderKey.ToString()
			d.RemoveParameters(False)
			d.AddParameter("@Subject", eventProp.subject, 0, 0)
			' Start and end are sent as their string forms, so the match depends on how those
			' strings convert back to dates in the database.
			d.AddParameter("@EventStart", eventProp.eventStart.ToString, 0, 0)
			d.AddParameter("@EventEnd", eventProp.eventEnd.ToString, 0, 0)
			dt = d.ExecuteDataTable(CommandType.Text, sSQL)
			data.Add("table", dt)
			response.Add("data", data)

			Dim iEvent As New CalendarSyncEvent(response, userKey, CalendarSyncEvent.enEventType.calendar, Nothing)
			setUserFolderKey(iEvent)
			Return iEvent
		End Function
		''' <summary>
		''' For an event the user can edit but does not organize, copies the event's userCMFolderKey
		''' into UserFolderKey. Events the user organizes, or can only view, keep the value they
		''' were loaded with.
		''' </summary>
		Private Sub setUserFolderKey(ByRef syncEvent As CalendarSyncEvent)
			With syncEvent
				If .editLevel = EVENT_EDIT_LEVEL_EDIT Then
					With .eventData
						If u.OverrideBlank(.Item("OrganizerKey"), 0, "") <> userKey Then
							.Item("UserFolderKey") = syncEvent.userCMFolderKey
						End If
					End With
				End If
			End With
		End Sub
		''' <summary>
		''' Activities load through ActivityBase rather than the calendar manager and are wrapped
		''' with the activity event type; no folder adjustment is applied.
		''' </summary>
		Function getActivity(activityKey As Long) As CalendarSyncEvent
			With ro
				.clearParams()
				.addParam("ActivityKey", activityKey)
			End With
			Dim ab As New ActivityBase
			Return New CalendarSyncEvent(ab.getData(ro), userKey, CalendarSyncEvent.enEventType.activity, Nothing)
		End Function
		''' <summary>
		''' The form row is nested under data.form and wrapped as a forms-type event, the same
		''' pattern getTask uses with data.task.
		''' </summary>
		Function getForm(formKey As Long) As CalendarSyncEvent
			Dim dt As DataTable
			Dim data As New ASObject()
			Dim response As New ASObject()
			d.RemoveParameters(False)
			d.AddParameter("@FormKey", SqlDbType.Int, formKey)
			dt = d.ExecuteDataTable("sptFormGet")
			data.Add("form", dt)
			response.Add("data", data)
			Return New CalendarSyncEvent(response, userKey, CalendarSyncEvent.enEventType.forms, Nothing)
		End Function
		Function getTask(taskKey As Long) As CalendarSyncEvent
			Dim dt As DataTable
			Dim data As New ASObject()
			Dim response As New ASObject()
			d.RemoveParameters(False)
			d.AddParameter("@TaskKey", SqlDbType.Int, taskKey)
			dt = d.ExecuteDataTable("sptTaskGet")
			data.Add("task", dt)
			response.Add("data", data)
			Return New CalendarSyncEvent(response, userKey, CalendarSyncEvent.enEventType.tasks, Nothing)
		End Function
		Function getEventByUID(UID As String, Optional CMFolderKey As Long = -1, Optional parentOnly As Boolean = False, Optional application As String = "") As CalendarSyncEvent
			Return getEvent(UID, CMFolderKey, parentOnly, application)
		End Function
		''' <summary>
		''' The activity key is looked up once for the debug output and again for the actual load.
		''' </summary>
		Function getActivityByUID(UID As String) As CalendarSyncEvent
			Debug.WriteLine("*** ActivityKey:" & calMgr.getActivityKeyByUID(UID).ToString)
			Debug.WriteLine("*** UID:" & UID)
			Return getActivity(calMgr.getActivityKeyByUID(UID))
		End Function
		''' <summary>
		''' Produces VCALENDAR text for an event and, for calendar events, each stored child
		''' instance. The parent is written when its attendee status is above 0, when it is public,
		''' or when it is seen through another folder that is its actual folder with an edit level
		''' of at least 1. It is never written when the status is 3. That same decision becomes the
		''' includeChildren flag passed to every child.
		''' </summary>
		Function getICSTextIncludingChildren(parentEvent As CalendarSyncEvent, systemEmail As String, Optional beginTag As Boolean = True, Optional endTag As Boolean = True, Optional CMFolderKey As Long = -1, Optional RequestSource As String = "", Optional forceICSTimeZone As Boolean = False, Optional calendarFeed As Boolean = False, Optional startDate As Date = #12:00:00 AM#, Optional endDate As Date = #12:00:00 AM#, Optional includeDescription As Boolean = False) As String
			Dim iEvent As CalendarSyncEvent
			Dim includeChildren As Boolean = False
			Dim icsText As String = ""
			If (parentEvent.attendeeStatus > 0 Or parentEvent.isPublic Or (parentEvent.actualFolderKey <> parentEvent.userCMFolderKey And parentEvent.editLevel >= 1 And parentEvent.actualFolderKey = CMFolderKey)) And Not (parentEvent.attendeeStatus = 3) Then
				icsText &= parentEvent.icsText(d, systemEmail, beginTag, False, True, False, CMFolderKey, Nothing, RequestSource, forceICSTimeZone, calendarFeed, Not calendarFeed, Not calendarFeed, calendarFeed, IIf(timeZoneIndex = -3, True, False), includeDescription)
				includeChildren = True
			Else
				' When the parent is skipped its icsText cannot open the calendar, so the BEGIN
				' line is written here to keep the output well formed for any children that
				' follow.
				If beginTag Then
					icsText &= "BEGIN:VCALENDAR" & vbNewLine
				End If
			End If

			' Activities, tasks, forms and published items have no child lookup; their own text is
			' appended without begin or end tags.
			If parentEvent.eventType = CalendarSyncEvent.enEventType.activity Or parentEvent.eventType = CalendarSyncEvent.enEventType.tasks Or parentEvent.eventType = CalendarSyncEvent.enEventType.forms Or parentEvent.eventType = CalendarSyncEvent.enEventType.publish Then
				icsText &= parentEvent.icsText(d, systemEmail, False, False, False, calendarFeed, -1, Nothing, RequestSource, forceICSTimeZone, calendarFeed, Not calendarFeed, Not calendarFeed, calendarFeed, IIf(timeZoneIndex = -3, True, False), includeDescription)
			Else
				' Children are fetched by the parent's UID and key within the optional date
				' window; the row filter drops deleted rows and attendee status 3, matching the
				' parent's exclusion.
				Dim dvKeys As DataView = calMgr.getCalendarKeysByUIDAndParentKey(parentEvent.UID, parentEvent.calendarKey, CMFolderKey, startDate, endDate)
				If Not dvKeys Is Nothing Then
					dvKeys.RowFilter = "Deleted <> 1 AND AttendeeStatus <> 3"
					For Each p As DataRowView In dvKeys
						Dim iCalendarKey As Long = u.OverrideNull(p("CalendarKey"), 0)
						' Rows with a missing or zero key are skipped, and a child that fails to
						' load adds nothing.
						If iCalendarKey > 0 Then
							iEvent = getEvent(iCalendarKey)
							If iEvent.eventLoaded Then
								' The parent event is passed along, and includeChildren and its
								' negation go in as two flags, so each child's text differs
								' depending on whether the parent was written above.
								icsText &= iEvent.icsText(d, systemEmail, False, False, includeChildren, Not includeChildren, -1, parentEvent, RequestSource, forceICSTimeZone, calendarFeed, Not calendarFeed, Not calendarFeed, calendarFeed, IIf(timeZoneIndex = -3, True, False), includeDescription)
							End If
						End If
					Next
				End If
			End If

			' endTag does not depend on the parent decision, so the END line appears whenever it
			' is requested.
			If endTag Then
				icsText &= "END:VCALENDAR" & vbNewLine
			End If
			getICSTextIncludingChildren = icsText
		End Function
		''' <summary>
		''' Resolves a folder by name for the given user. The name activities, in any letter case,
		''' is not looked up: it maps to 1000000000 plus the user key, for example 1000000057 for
		''' user 57, which getEvents routes to the activities branch. Other names are looked up
		''' among tCalendar folders using the passed userKey, while getFolderRights checks the
		''' instance's user. folderLoaded is set only on success.
		''' </summary>
		Function getFolder(folderName As String, userKey As Long, ByRef s As DBSession) As CalendarSyncFolder
			getFolder = New CalendarSyncFolder
			If u.OverrideBlank(folderName).ToLower = "activities" Then
				With getFolder
					.CMFolderKey = 1000000000 + userKey
					getActivityFolderRights(getFolder, s)
					.folderColor = getFolderColor(.CMFolderKey, s)
					.folderName = folderName
					.folderLoaded = True
				End With
			Else
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@UserKey", userKey, 0, 0)
				d.AddParameter("@Entity", "tCalendar", 0, 0)
				d.AddParameter("@FolderName", folderName, 0, 0)
				With d.ExecuteDataView("sptCMFolderGetByName")
					If d.Populated Then
						With .Item(0)
							getFolder.CMFolderKey = u.OverrideNull(.Item("CMFolderKey"), 0)
							getFolderRights(getFolder)
							getFolder.folderColor = getFolderColor(getFolder.CMFolderKey, s)
							getFolder.folderLoaded = True
						End With
					End If
				End With
			End If
		End Function
		''' <summary>
		''' Positive keys load a calendar folder and its sharing rights. Zero and negative keys are
		''' treated as calendar resources with key -folderKey, and a found resource gets full view
		''' and edit rights without any rights query. folderLoaded is set only when a row is found.
		''' </summary>
		Function getFolder(folderKey As Long) As CalendarSyncFolder
			getFolder = New CalendarSyncFolder
			If folderKey > 0 Then
				d.RemoveParameters(False)
				d.AddParameter("@CMFolderKey", folderKey, 0, 0)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@FolderOnly", 1, 0, 0)
				With d.ExecuteDataRow("sptCMFolderGet")
					If d.Populated Then
						getFolder.CMFolderKey = u.OverrideNull(.Item("CMFolderKey"), 0)
						getFolder.folderName = u.OverrideNull(.Item("FolderName"))
						getFolderRights(getFolder)
						getFolder.folderLoaded = True
					End If
				End With
			Else
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@CalendarResourceKey", -folderKey, 0, 0)
				With d.ExecuteDataRow("sptCalendarResourceGet")
					If d.Populated Then
						getFolder.CMFolderKey = folderKey
						getFolder.folderName = u.OverrideNull(.Item("ResourceName"))
						getFolder.canView = True
						getFolder.canEdit = True
						getFolder.folderLoaded = True
					End If
				End With

			End If
		End Function
		''' <summary>
		''' Rights come back as output parameters; for CanView and CanEdit a value equal to 1 means
		''' yes and any other value means no.
		''' </summary>
		Private Sub getFolderRights(ByRef syncFolder As CalendarSyncFolder)
			' Fix rights to account for sharing
			d.RemoveParameters(False)
			d.AddParameter("@CMFolderKey", syncFolder.CMFolderKey, 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)
			d.AddParameter("@CanView", SqlDbType.TinyInt, ParameterDirection.Output)
			d.AddParameter("@CanEdit", SqlDbType.TinyInt, ParameterDirection.Output)
			d.AddParameter("@DefaultCalendarColor", SqlDbType.VarChar, ParameterDirection.Output, 50)
			d.AddParameter("@FolderIsPublic", SqlDbType.TinyInt, ParameterDirection.Output)
			d.ExecNonQuery("spCalendarManagerGetCalendarRights")
			syncFolder.canView = u.OverrideNull(d.GetParameterValue("@CanView"), 0) = 1
			syncFolder.canEdit = u.OverrideNull(d.GetParameterValue("@CanEdit"), 0) = 1
		End Sub
		''' <summary>
		''' Activity folder keys are 1000000000 plus the owner's key, so subtracting recovers the
		''' owner. The owner gets full rights. Anyone else needs the viewOtherActivities session
		''' right before rights are queried; without it, canView and canEdit keep the values the new
		''' folder started with.
		''' </summary>
		Private Sub getActivityFolderRights(ByRef syncFolder As CalendarSyncFolder, ByRef s As DBSession)
			Dim folderUserKey As Long = syncFolder.CMFolderKey - 1000000000
			If userKey = folderUserKey Then
				syncFolder.canView = True
				syncFolder.canEdit = True
			Else
				If s.Right("viewOtherActivities") Then
					d.RemoveParameters(False)
					d.AddParameter("@UserKey", userKey, 0, 0)
					d.AddParameter("@FolderUserKey", folderUserKey, 0, 0)
					d.AddParameter("@CanView", SqlDbType.TinyInt, ParameterDirection.Output)
					d.AddParameter("@CanEdit", SqlDbType.TinyInt, ParameterDirection.Output)
					d.ExecNonQuery("spCalendarManagerGetActivityFolderRights")
					syncFolder.canView = u.OverrideNull(d.GetParameterValue("@CanView"), 0) = 1
					syncFolder.canEdit = u.OverrideNull(d.GetParameterValue("@CanEdit"), 0) = 1
				End If
			End If
		End Sub
		''' <summary>
		''' Looks the folder up in the session's CalendarColors text, entries separated by | and
		''' each holding key*color. With 101*red|202* and folder 202, the second entry matches with
		''' an empty color, so the session default is returned; folder 101 returns red. No match, or
		''' no CalendarColors at all, also yields the default.
		''' </summary>
		Private Function getFolderColor(CMFolderKey As Long, ByRef s As DBSession) As String
			Dim cColors() As String
			Dim calendarColors() As String
			Dim calendarColorsText As String
			Dim foundColor As String
			Dim foundFolderKey As Long
			Dim defaultCalendarColor As String
			calendarColorsText = u.OverrideBlank(s.Session("CalendarColors"))
			defaultCalendarColor = u.OverrideBlank(s.Session("DefaultCalendarColor"))
			If calendarColorsText.Length = 0 Then
				Return defaultCalendarColor
			Else
				calendarColors = calendarColorsText.Split("|")
				foundColor = ""
				For i As Integer = 0 To calendarColors.Length - 1
					foundFolderKey = 0
					If u.OverrideBlank(calendarColors(i)).Length > 0 Then
						cColors = calendarColors(i).Split("*")
						' An entry that does not split into exactly two parts leaves
						' foundFolderKey at 0, so it cannot match any nonzero folder key.
						If cColors.Length = 2 Then
							foundFolderKey = cColors(0)
							foundColor = cColors(1)
						End If
					End If
					If foundFolderKey = CMFolderKey Then
						If u.OverrideBlank(foundColor).Length > 0 Then
							Return foundColor
						Else
							Return defaultCalendarColor
						End If
					End If
				Next
				Return defaultCalendarColor
			End If
		End Function
		''' <summary>
		''' -1 means the current user. The include flag is sent as a database boolean, and the
		''' result is the table named table in the calendar manager's list response.
		''' </summary>
		Function getAvailableFolders(Optional requestedUserKey As Long = -1, Optional includeOtherUserCalendars As Boolean = True) As DataTable
			Dim bIncludeOtherUserCalendars As Short = u.DBBoolValue(includeOtherUserCalendars)
			If requestedUserKey = -1 Then
				requestedUserKey = userKey
			End If
			With ro
				.clearParams()
				.addParam("includeOtherUserCalendars", u.BoolToDB(includeOtherUserCalendars))
				.addParam("entityKey", requestedUserKey)
			End With
			getAvailableFolders = RemoteObjectRequest.getDataTable(calMgr.getAvailableCalendarList(ro), "table")
		End Function
		''' <summary>
		''' Applies each parsed component to the existing event, then stores its exclusion dates.
		''' For every EXDATE with no stored child at that original start, the same component object
		''' becomes a deleted, non-recurring instance and is saved as a child of syncEvent. Always
		''' returns True, whatever updateEvent reports.
		''' </summary>
		Function updateEventFromICSParser(events As Array, ByRef syncEvent As CalendarSyncEvent, ByRef s As DBSession) As Boolean
			Dim iEvent As icsParserEventProperties
			For i As Integer = 0 To events.Length - 1
				iEvent = New icsParserEventProperties(events(i), icsParser.PARSER_COMPONENT.DDAY, timeZoneIndex, False, False)
				' Update the event - this handles the base event info
				updateEvent(iEvent, syncEvent, s, True)
				' Now check to see if there are any modified instances
				With iEvent
					If Not .exDateList Is Nothing Then
						If DirectCast(.exDateList, Array).Length > 0 Then
							Dim dr As DataRow
							Dim arr As Array = DirectCast(.exDateList, Array)
							For ii As Integer = 0 To arr.Length - 1
								dr = calMgr.getCalendarByParentOriginalStart(syncEvent.calendarKey, arr(ii))
								If dr Is Nothing Then
									' The duration is measured before the start moves: a component
									' from 09:00 to 10:30 gives 90 minutes, so an excluded 14:00
									' occurrence is stored as 14:00 to 15:30. Because the same
									' object is changed in place, later exclusion dates reuse that
									' 90-minute span.
									Dim diffMinutes As Long = DateDiff(DateInterval.Minute, .eventStart, .eventEnd)
									.recurring = 0
									.deleted = 1
									.originalStart = arr(ii)
									.eventStart = .originalStart
									.eventEnd = .eventStart.AddMinutes(diffMinutes)
									updateEvent(iEvent, syncEvent, s, True)
								End If
							Next
						End If
					End If
				End With
			Next
			Return True
		End Function
		''' <summary>
		''' Copies a parsed component onto the loaded event data and saves it, with its attendees,
		''' through the calendar manager. A component with an original start becomes a new child row
		''' (CalendarKey 0) under syncEvent's key; otherwise the existing row is updated. Returns
		''' False for Nothing properties or a response with errors, and True otherwise.
		''' </summary>
		Function updateEvent(ByRef eventProperties As icsParserEventProperties, ByRef syncEvent As CalendarSyncEvent, Optional ByRef s As DBSession = Nothing, Optional ByRef reSetSentFlags As Boolean = True) As Boolean
			Dim eventData As ASObject = syncEvent.eventData
			Dim alAttendees As ArrayList
			Dim bSendNotifataion As Boolean = False
			' The current actual folder is recorded as the original folder before anything else
			' changes.
			eventData.Item("OriginalCMFolderKey") = u.OverrideBlank(eventData.Item("ActualFolderKey"), 0, "")
			If Not eventProperties Is Nothing Then
				With eventProperties
					If Not .originalStart Is Nothing Then
						eventData.Item("CalendarKey") = 0
						eventData.Item("OriginalStart") = .originalStart
						eventData.Item("ParentKey") = syncEvent.calendarKey
						eventData.Item("Deleted") = .deleted
					Else
						eventData.Item("CalendarKey") = syncEvent.calendarKey
						eventData.Item("OriginalStart") = Nothing
						eventData.Item("ParentKey") = Nothing
					End If
					eventData.Item("Private") = .isPrivate
					' A changed start or end, compared with the loaded EventStart and EventEnd, is
					' what later resets the attendees' sent flags.
					If eventData.Item("EventStart") <> .eventStart Or eventData.Item("EventEnd") <> .eventEnd Then
						bSendNotifataion = True
					End If
					eventData.Item("DBEventStart") = .eventStart
					eventData.Item("DBEventEnd") = .eventEnd
					eventData.Item("AllDayEvent") = .allDay
					' Show-time-as values 3 and 4 force block-out on the schedule. When the value
					' is unchanged neither field is rewritten, so a stored block-out setting
					' survives.
					If u.OverrideBlank(eventData.Item("ShowTimeAs"), 0, "") <> .showTimeAs Then
						If .showTimeAs = 3 Or .showTimeAs = 4 Then
							.blockOutOnSchedule = 1
						End If
						eventData.Item("BlockOutOnSchedule") = .blockOutOnSchedule
						eventData.Item("ShowTimeAs") = .showTimeAs
					End If
					' Location and subject are cut to 100 characters and the description to 4000,
					' and the shortened values are also written back onto the component's
					' properties.
					If .location.Length > 100 Then
						.location = .location.Substring(0, 100)
					End If
					eventData.Item("Location") = .location
					If .subject.Length > 100 Then
						.subject = .subject.Substring(0, 100)
					End If
					eventData.Item("Subject") = .subject
					If .description.Length > 4000 Then
						.description = .description.Substring(0, 4000)
					End If
					eventData.Item("Description") = .description
					eventData.Item("ReminderAction") = .reminderAction
					eventData.Item("ReminderTime") = .reminderTime
					eventData.Item("Description") = .description
					eventData.Item("Recurring") = .recurring
					' Recurrence fields are written only for recurring components; otherwise
					' earlier values stay in eventData while Recurring takes the new value.
					If .recurring = 1 Then
						eventData.Item("Freq") = .freq
						eventData.Item("RecurringEndType") = .recurringEndType
						eventData.Item("RecurringEndDate") = .recurringEndDate
						eventData.Item("RecurringCount") = .recurringCount
						eventData.Item("Interval") = .interval
						eventData.Item("Su") = .su
						eventData.Item("Mo") = .mo
						eventData.Item("Tu") = .tu
						eventData.Item("We") = .we
						eventData.Item("Th") = .th
						eventData.Item("Fr") = .fr
						eventData.Item("Sa") = .sa
						eventData.Item("ByMonth") = .byMonth
						eventData.Item("ByMonthDay") = .byMonthDay
						eventData.Item("BySetPos") = .bySetPos
					End If
				End With
				' Attendees start as a copy of the stored list; only CalDAV merges the component's
				' attendee emails into it.
				alAttendees = New ArrayList(syncEvent.attendeesArray)
				If application = "CalDAV" Then
					updateAttendeesFromEventProperties(eventProperties, alAttendees)
				End If
				' Sent flags are reset only when the time changed and the caller allows it.
				If bSendNotifataion And reSetSentFlags Then
					clearAttendeeSentFlags(alAttendees)
				End If
				With ro
					.clearParams()
					.addParam("event", eventData)
					.addParam("eventDirty", True)
					.addParam("application", application)
					.addParam("sendNotifications", True)
					.addParam("attendees", alAttendees.ToArray)
					.addParam("UID", syncEvent.UID)
				End With
				Dim response As ASObject = calMgr.updateEvent(ro)
				If RemoteObjectRequest.responseErrorsExist(response) Then
					Return False
				Else
					' For Google the sequence is not written; for every other application the
					' component's sequence is stored against the calendar key the response
					' returns.
					If Not response Is Nothing Then
						If application = "Google" Then
						Else
							Dim calendarKey As Long
							calendarKey = u.OverrideBlank(response.Item("calendarKey"), 0, "")
							d.RemoveParameters(False)
							d.AddParameter("@CalendarKey", calendarKey, 0, 0)
							d.AddParameter("@Sequence", eventProperties.sequence, 0, 0)
							d.ExecNonQuery("sptCalendarUpdateSequence")
						End If
						If Not s Is Nothing Then
							' Email goes out through the calendar manager only when a session is
							' given and its SendNotifications value equals 0.
							If s.Session("SendNotifications", 2) = 0 Then
								calMgr.sendEmail(eventData, False, False, Nothing, False)
							End If
						End If
					End If
					Return True
				End If
			Else
				Return False
			End If
		End Function
		''' <summary>
		''' Builds event data for every component without saving it. insertEvent always returns True
		''' in that mode, so each component adds one entry. maxEvents 0 means no limit; with
		''' maxEvents 2 the list is returned right after the second entry.
		''' </summary>
		Function getMultipleEventsFromICSParser(parser As icsParser, CMFolderKey As Long, Optional maxEvents As Integer = 0) As Array
			Dim alList As New ArrayList
			Dim iEvent As icsParserEventProperties
			Dim data As ASObject
			Dim iCount As Integer = 0
			For Each e As Object In parser.events
				iEvent = New icsParserEventProperties(e, icsParser.PARSER_COMPONENT.DDAY, timeZoneIndex, False, False)
				data = New ASObject
				If insertEvent(iEvent, CMFolderKey, "", data, False) = True Then
					alList.Add(data)
					If maxEvents > 0 Then
						iCount += 1
						If iCount >= maxEvents Then
							Return alList.ToArray
						End If
					End If
				End If
			Next
			Return alList.ToArray

		End Function
		''' <summary>
		''' Only the first component is saved, under the caller's UID.
		''' </summary>
		Function insertEventFromICSParser(parser As icsParser, CMFolderKey As Long, UID As String) As Boolean
			Dim iEvent As icsParserEventProperties = New icsParserEventProperties(parser.events(0), icsParser.PARSER_COMPONENT.DDAY, timeZoneIndex, False, False)
			Return insertEvent(iEvent, CMFolderKey, UID, Nothing, True)
		End Function
		''' <summary>
		''' Builds calendar event data from a parsed component with the current user as organizer.
		''' When saveToDB is True it saves the data through a new CalendarManager and request
		''' instead of the shared ones, and on success writes the new calendar key back into
		''' eventProperties.applicationItemKey. With saveToDB False nothing is sent and the filled
		''' eventData is the only result, so passing Nothing in that mode discards it.
		''' </summary>
		Function insertEvent(ByRef eventProperties As icsParserEventProperties, CMFolderKey As Long, Optional UID As String = "", Optional eventData As ASObject = Nothing, Optional saveToDB As Boolean = True) As Boolean
			If eventData Is Nothing Then
				eventData = New ASObject
			End If
			Dim attendees As Array
			Dim alAttendees As New ArrayList
			Dim organizer As New ASObject
			organizer.Item("Entity") = "Organizer"
			organizer.Item("EntityKey") = userKey
			' The organizer's status is taken from the component's attendee status.
			organizer.Item("Status") = eventProperties.attendeeStatus
			alAttendees.Add(organizer)
			Select Case application
				Case "CalDAV"
					updateAttendeesFromEventProperties(eventProperties, alAttendees)
					attendees = alAttendees.ToArray
				Case Else
					attendees = alAttendees.ToArray
			End Select
			With eventProperties
				If Not .originalStart Is Nothing Then
					eventData.Item("CalendarKey") = 0
					eventData.Item("OriginalStart") = .originalStart
					eventData.Item("ParentKey") = .parentApplicationItemKey
					eventData.Item("Deleted") = .deleted
					'this is module key of the parent - so you can call getModuleItemKeyFromUID on parent event module key to get parent calendar key
				Else
					' Top-level events reuse the component's application item key, and
					' OriginalStart ends up equal to the event start because the later assignment
					' replaces the Nothing written here.
					eventData.Item("CalendarKey") = .applicationItemKey
					eventData.Item("OriginalStart") = Nothing
					eventData.Item("ParentKey") = Nothing
					eventData.Item("OriginalStart") = .eventStart
				End If
				eventData.Item("Private") = .isPrivate
				eventData.Item("CompanyKey") = companyKey
				eventData.Item("DBEventStart") = .eventStart
				eventData.Item("DBEventEnd") = .eventEnd
				eventData.Item("AllDayEvent") = .allDay
				eventData.Item("Location") = .location
				eventData.Item("Subject") = .subject
				eventData.Item("Description") = .description
				eventData.Item("ReminderAction") = .reminderAction
				eventData.Item("ReminderTime") = .reminderTime
				eventData.Item("Description") = .description
				eventData.Item("DateCreated") = .dateCreated
				eventData.Item("LastModified") = .lastModified
				eventData.Item("Recurring") = .recurring
				If .recurring = 1 Then
					eventData.Item("Freq") = .freq
					eventData.Item("RecurringEndType") = .recurringEndType
					eventData.Item("RecurringEndDate") = .recurringEndDate
					eventData.Item("RecurringCount") = .recurringCount
					eventData.Item("Interval") = .interval
					eventData.Item("Su") = .su
					eventData.Item("Mo") = .mo
					eventData.Item("Tu") = .tu
					eventData.Item("We") = .we
					eventData.Item("Th") = .th
					eventData.Item("Fr") = .fr
					eventData.Item("Sa") = .sa
					eventData.Item("ByMonth") = .byMonth
					eventData.Item("ByMonthDay") = .byMonthDay
					eventData.Item("BySetPos") = .bySetPos
				End If
				' As in updateEvent, show-time-as 3 or 4 forces block-out, but here it applies
				' unconditionally since there is no earlier value to compare.
				If .showTimeAs = 3 Or .showTimeAs = 4 Then
					.blockOutOnSchedule = 1
				End If
				eventData.Item("BlockOutOnSchedule") = .blockOutOnSchedule
				eventData.Item("ShowTimeAs") = .showTimeAs
				eventData.Item("OrganizerKey") = userKey
				eventData.Item("OriginalEnd") = .eventEnd
				eventData.Item("ActualFolderKey") = CMFolderKey
				' ActualFolderKey was set just above, so OriginalCMFolderKey equals CMFolderKey
				' here.
				eventData.Item("OriginalCMFolderKey") = u.OverrideBlank(eventData.Item("ActualFolderKey"), 0, "")
				' UserFolderKey is written only for a positive component folder key.
				If .userCMFolderKey > 0 Then eventData.Item("UserFolderKey") = .userCMFolderKey
			End With
			If saveToDB Then
				Dim calMgr As New CalendarManager
				Dim objRo As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
				Dim response As ASObject
				With objRo
					.clearParams()
					.addParam("event", eventData)
					.addParam("eventDirty", True)
					.addParam("application", application)
					.addParam("sendNotifications", True)
					.addParam("attendees", attendees)
					.addParam("UID", UID)
					' ignoreReminderTimeError is sent on this insert path only; updateEvent does
					' not send it.
					.addParam("ignoreReminderTimeError", True)
				End With
				response = calMgr.updateEvent(objRo)
				If RemoteObjectRequest.responseErrorsExist(response) Then
					Return False
				Else
					eventProperties.applicationItemKey = u.OverrideBlank(response.Item("calendarKey"), 0, "")
				End If
			End If
			Return True
		End Function
		''' <summary>
		''' Applies each component in order; updateActivity results are not checked, so this always
		''' returns True.
		''' </summary>
		Function updateActivityFromICSParser(events As Array, ByRef syncEvent As CalendarSyncEvent) As Boolean
			Dim iEvent As icsParserEventProperties
			For i As Integer = 0 To events.Length - 1
				iEvent = New icsParserEventProperties(events(i), icsParser.PARSER_COMPONENT.DDAY, timeZoneIndex, False, False)
				updateActivity(iEvent, syncEvent)
			Next
			Return True
		End Function
		''' <summary>
		''' Copies date, times, subject, notes and reminder from a component onto the loaded
		''' activity and saves it through ActivityBase. It then stores the sequence and links each
		''' attendee email that resolves to a user of this company. All-day components clear the
		''' times; timed ones pass start and end through u.ToLocalTime with the activity's own
		''' TimeZoneIndex. Returns False only on response errors, and Nothing properties still
		''' return True.
		''' </summary>
		Function updateActivity(ByRef eventProperties As icsParserEventProperties, ByRef syncEvent As CalendarSyncEvent) As Boolean
			Dim attendeesArray As Array
			Dim activity As ASObject = syncEvent.eventData
			If Not eventProperties Is Nothing Then
				With eventProperties
					If .allDay <> 0 Then
						activity.Item("ActivityDate") = .eventStart
						activity.Item("StartTime") = Nothing
						activity.Item("EndTime") = Nothing
					Else
						activity.Item("ActivityDate") = .eventStart
						activity.Item("StartTime") = u.ToLocalTime(.eventStart, u.OverrideBlank(activity.Item("TimeZoneIndex"), 0, ""), -1, #1/1/1900#, False)
						activity.Item("EndTime") = u.ToLocalTime(.eventEnd, u.OverrideBlank(activity.Item("TimeZoneIndex"), 0, ""), -1, #1/1/1900#, False)
					End If
					activity.Item("Subject") = .subject
					activity.Item("Notes") = .description
					activity.Item("ReminderMinutes") = .reminderTime
				End With
				With ro
					.clearParams()
					.addParam("activity", activity)
					.addParam("UID", syncEvent.UID)
				End With
				Dim response As ASObject = (New ActivityBase).update(ro)
				If RemoteObjectRequest.responseErrorsExist(response) Then
					Return False
				Else
					' The sequence is stored only when a response object came back.
					If Not response Is Nothing Then
						d.RemoveParameters(False)
						d.AddParameter("@ActivityKey", syncEvent.calendarKey, 0, 0)
						d.AddParameter("@Sequence", eventProperties.sequence, 0, 0)
						d.ExecNonQuery("sptActivityUpdateSequence")
					End If
					With eventProperties
						attendeesArray = .attendees
						If attendeesArray.Length > 0 Then
							Dim sEmail As String
							Dim dr As DataRow
							Dim userKey As Long
							' Each non-blank attendee value is looked up by email within the
							' company, and a found user with a positive key is linked to the
							' activity with the insert action; unknown emails are skipped. The
							' local userKey hides the field only inside this block.
							For i As Integer = 0 To attendeesArray.Length - 1
								sEmail = u.OverrideBlank(attendeesArray(i))
								If sEmail.Length > 0 Then
									d.RemoveParameters(False)
									d.AddParameter("@Email", sEmail, 0, 0)
									d.AddParameter("@CompanyKey", companyKey, 0, 0)
									dr = d.ExecuteDataRow("sptUserGetByEmail")
									If d.Populated Then
										userKey = u.OverrideNull(dr.Item("UserKey"), 0)
										If userKey > 0 Then
											d.RemoveParameters(False)
											d.AddParameter("@ActivityKey", syncEvent.calendarKey, 0, 0)
											d.AddParameter("@UserKey", userKey, 0, 0)
											d.AddParameter("@UserLeadKey", DBNull.Value, 0, 0)
											d.AddParameter("@Action", "insert", 0, 0)
											d.ExecNonQuery("sptActivityEmailUpdate")
										End If
									End If
								End If
							Next
						End If

					End With
				End If
			End If
			Return True

		End Function
		Function insertActivityFromICSParser(parser As icsParser, assignedUserKey As Long, UID As String) As Boolean
			Dim iEvent As icsParserEventProperties = New icsParserEventProperties(parser.events(0), icsParser.PARSER_COMPONENT.DDAY, timeZoneIndex, False, False)
			Return insertActivity(iEvent, assignedUserKey, UID)
		End Function
		''' <summary>
		''' Creates a new activity assigned to assignedUserKey and originated by the current user.
		''' Unlike updateActivity, the parsed start and end are stored without time-zone conversion.
		''' After attendee emails are linked, the UID is written to tActivity directly, with Nothing
		''' becoming an empty string, and the new key is returned in applicationItemKey.
		''' </summary>
		Function insertActivity(ByRef eventProperties As icsParserEventProperties, assignedUserKey As Long, Optional UID As String = "") As Boolean
			Dim attendeesArray As Array
			Dim activity As New ASObject
			Dim response As ASObject
			Dim activityKey As Long
			Dim sSQL As String
			With eventProperties
				If .allDay <> 0 Then
					activity.Item("ActivityDate") = .eventStart
					activity.Item("StartTime") = Nothing
					activity.Item("EndTime") = Nothing
				Else
					activity.Item("ActivityDate") = .eventStart
					activity.Item("StartTime") = .eventStart
					activity.Item("EndTime") = .eventEnd
				End If
				activity.Item("Subject") = .subject
				activity.Item("ReminderMinutes") = .reminderTime
				activity.Item("CompanyKey") = companyKey
				activity.Item("OriginatorUserKey") = userKey
				activity.Item("AssignedUserKey") = assignedUserKey
			End With
			With ro
				.clearParams()
				.addParam("activity", activity)
				.addParam("UID", UID)
			End With
			response = (New ActivityBase).update(ro)
			If RemoteObjectRequest.responseErrorsExist(response) Then
				Return False
			Else
				' The new activity key is read from the data part of the response; the attendee
				' links and the UID update both need it.
				activityKey = u.OverrideBlank(response.Item("data")("ActivityKey"), 0, "")
				With eventProperties
					attendeesArray = .attendees
					If attendeesArray.Length > 0 Then
						Dim sEmail As String
						Dim dr As DataRow
						Dim userKey As Long
						For i As Integer = 0 To attendeesArray.Length - 1
							sEmail = u.OverrideBlank(attendeesArray(i))
							If sEmail.Length > 0 Then
								d.RemoveParameters(False)
								d.AddParameter("@Email", sEmail, 0, 0)
								d.AddParameter("@CompanyKey", companyKey, 0, 0)
								dr = d.ExecuteDataRow("sptUserGetByEmail")
								If d.Populated Then
									userKey = u.OverrideNull(dr.Item("UserKey"), 0)
									If userKey > 0 Then
										d.RemoveParameters(False)
										d.AddParameter("@ActivityKey", activityKey, 0, 0)
										d.AddParameter("@UserKey", userKey, 0, 0)
										d.AddParameter("@UserLeadKey", DBNull.Value, 0, 0)
										d.AddParameter("@Action", "insert", 0, 0)
										d.ExecNonQuery("sptActivityEmailUpdate")
									End If
								End If
							End If
						Next
					End If
				End With
			End If

			' Reached only after a successful save, since the error branch has already returned
			' False.
			sSQL = "UPDATE tActivity SET UID = @UID WHERE ActivityKey = " & activityKey
			d.RemoveParameters(False)
			d.AddParameter("@UID", If(UID, ""), 0, 0)
			d.ExecNonQuery(CommandType.Text, sSQL, True)

			eventProperties.applicationItemKey = activityKey

			Return True

		End Function
		''' <summary>
		''' Deletes through the calendar manager unless the user only sees the event through another
		''' folder; in that case True is returned and no event is deleted. For a public event seen
		''' that way, the user's attendee row is moved to folder 0 so it leaves that folder. For a
		''' non-public one nothing changes. forceDelete skips this check.
		''' </summary>
		Function deleteEvent(ByRef syncEvent As CalendarSyncEvent, Optional deleteRecurring As Boolean = False, Optional forceDelete As Boolean = False) As Boolean
			' Check to see if this is a public event and the syncEvent.userCMFolderKey is not the same as the actualFolderKey
			' If that is the case, then we shouldn't be deleting the event since they are viewing this event from a user calendar
			' where they have permission, and this is a public event owned by the organizer
			If Not forceDelete Then
				If syncEvent.actualFolderKey <> syncEvent.userCMFolderKey Then
					If syncEvent.isPublic Then
						' Delete from the origination calendar folder
						d.RemoveParameters(False)
						' Assign event to originating CMFolderKey
						d.ExecNonQuery(CommandType.Text, "UPDATE tCalendarAttendee SET CMFolderKey = 0 WHERE CMFolderKey = " & syncEvent.userCMFolderKey.ToString & " AND CalendarKey = " & syncEvent.calendarKey.ToString & " AND EntityKey =" & userKey.ToString & " AND Entity = 'Attendee'", True)
					End If
					Return True
				Else
					' We want to continue deleting the event
				End If
			End If
			' A new CalendarManager performs the delete, while the shared request carries the key,
			' event data, application and deleteRecurring flag.
			Dim calMgr As New CalendarManager
			Dim response As ASObject
			With ro
				.clearParams()
				.addParam("calendarKey", syncEvent.calendarKey)
				.addParam("event", syncEvent.eventData)
				.addParam("application", application)
				.addParam("deleteRecurring", deleteRecurring)
			End With
			response = calMgr.deleteEvent(ro)
			If RemoteObjectRequest.responseErrorsExist(response) Then
				Return False
			Else
				Return True
			End If
		End Function
		''' <summary>
		''' The event's calendarKey is sent as the ActivityKey, and the result reflects only whether
		''' the response reports errors.
		''' </summary>
		Function deleteActivity(ByRef syncEvent As CalendarSyncEvent) As Boolean
			With ro
				.clearParams()
				.addParam("ActivityKey", syncEvent.calendarKey)
			End With
			Dim response As ASObject = (New ActivityBase).delete(ro)
			If RemoteObjectRequest.responseErrorsExist(response) Then
				deleteActivity = False
			Else
				deleteActivity = True

			End If
		End Function
		''' <summary>
		''' Merges the component's attendee emails into the stored attendee list. Each stored key
		''' starts in alEvents flagged 1 for the organizer and 0 for attendees, and each known email
		''' maps to its key in alEmails. Emails in the component flag their key 1, unknown emails
		''' that resolve to company users are added as accepted attendees, and stored attendees
		''' still flagged 0 are removed. Any exception is caught and ignored, leaving the list with
		''' whatever changes came before it.
		''' </summary>
		Private Sub updateAttendeesFromEventProperties(eventProperties As icsParserEventProperties, ByRef attendees As ArrayList)
			Try
				Dim alEvents As New Hashtable
				Dim alEmails As New Hashtable
				For Each e As ASObject In attendees
					Dim Entity As String = u.OverrideBlank(e.Item("Entity"))
					If Entity = "Organizer" Or Entity = "Attendee" Then
						Dim iEntityKey As Long = u.OverrideBlank(e.Item("EntityKey"), 0, "")
						' Only the first row for a key sets its flag, so a user listed as both
						' organizer and attendee keeps the flag of whichever row came first.
						If Not alEvents.Contains(iEntityKey.ToString) Then
							If Entity = "Organizer" Then
								alEvents.Add(iEntityKey.ToString, 1)
							Else
								alEvents.Add(iEntityKey.ToString, 0)
							End If
						End If

						Dim Email As String = u.OverrideBlank(e.Item("Email"))
						If Email.Length > 0 Then
							If Not alEmails.Contains(Email) Then
								alEmails.Add(Email, iEntityKey)
							End If
						End If
					End If
				Next
				Dim ia As Array = eventProperties.attendees
				Dim email_address As String
				For j As Integer = 0 To ia.Length - 1
					email_address = u.OverrideBlank(ia(j))
					If email_address.Length > 0 Then
						' A value containing MAILTO: in any letter case loses its first seven
						' characters, which strips a leading mailto: prefix. Hashtable keys
						' compare with exact case, so an email differing from a stored one only in
						' case counts as unknown.
						If email_address.ToUpper.IndexOf("MAILTO:") >= 0 Then
							email_address = email_address.Substring(7)
						End If
						If alEmails.Contains(email_address) Then
							alEvents.Item(alEmails.Item(email_address).ToString) = 1
						Else
							Dim foundUser As Boolean
							Dim dv As DataView
							Dim userKey As Long
							d.RemoveParameters(False)
							d.AddParameter("@Email", email_address, 0, 0)
							d.AddParameter("@CompanyKey", companyKey, 0, 0)
							dv = d.ExecuteDataView("sptUserGetByEmail")
							' Rows whose CompanyKey is this company are tried first, and rows
							' whose OwnerCompanyKey is this company only if the first filter added
							' nobody. Each filter uses only its first row, and a user already in
							' alEvents is never added twice.
							If d.Populated Then
								foundUser = False
								dv.RowFilter = "CompanyKey = " & companyKey.ToString
								If dv.Count > 0 Then
									userKey = u.OverrideNull(dv.Item(0).Item("UserKey"), 0)
									If userKey > 0 Then
										If Not alEvents.Contains(userKey.ToString) Then
											Dim e As ASObject = New ASObject
											e.Item("Entity") = "Attendee"
											e.Item("EntityKey") = userKey
											' Entities with no status are added as ACCEPTED
											e.Item("Status") = 1
											attendees.Add(e)
											alEvents.Add(userKey.ToString, 1)
											foundUser = True
										End If
									End If
								End If
								If Not foundUser Then
									dv.RowFilter = "OwnerCompanyKey = " & companyKey.ToString
									If dv.Count > 0 Then
										userKey = u.OverrideNull(dv.Item(0).Item("UserKey"), 0)
										If userKey > 0 Then
											If Not alEvents.Contains(userKey.ToString) Then
												Dim e As ASObject = New ASObject
												e.Item("Entity") = "Attendee"
												e.Item("EntityKey") = userKey
												' Entities with no status are added as ACCEPTED
												e.Item("Status") = 1
												attendees.Add(e)
												alEvents.Add(userKey.ToString, 1)
											End If
										End If
									End If
								End If

							End If
						End If

					End If
				Next

				' first remove any organizer or attendee who is in alEvents but is no longer in the ical invite
				' but was in attendees which was passed in
				' remove everything in attendees that is in alPerson but has a value of 0 - which are the records
				' from attendees which do NOT exist in the ics attendee list
				' these are people that were on the invite but have been removed from the invite
				Dim item As DictionaryEntry
				' Removals are collected first because removing from an ArrayList while a For Each
				' walks it throws. Organizers are never removed, since only Attendee entries are
				' checked.
				Dim table As New Hashtable
				Dim ee As String
				Dim keyValue As Long
				For Each e As ASObject In attendees
					ee = u.OverrideBlank(e.Item("Entity"))
					If ee = "Attendee" Then
						keyValue = u.OverrideBlank(e.Item("EntityKey"), 0, "")
						If alEvents.Contains(keyValue.ToString) Then
							If alEvents.Item(keyValue.ToString) = 0 Then
								table.Add(keyValue.ToString, e)
							End If
						End If
					End If
				Next
				For Each item In table
					attendees.Remove(item.Value)
				Next
			Catch ex As Exception

			End Try

		End Sub
		''' <summary>
		''' Prepares attendees for renewed notification: every non-organizer gets DisplaySent 0, and
		''' a status of 2 counts as 1.
		''' </summary>
		Private Sub clearAttendeeSentFlags(ByRef alAttendees As ArrayList)
			Dim attendee As ASObject
			For i As Int16 = 0 To alAttendees.Count - 1
				attendee = alAttendees(i)
				If u.OverrideBlank(attendee.Item("Entity")) <> "Organizer" Then
					If u.OverrideBlank(attendee.Item("Status"), 1, "") = 2 Then
						' Disregard the is maybe flag when detecting a change
						attendee.Item("Status") = 1
					End If
					attendee.Item("DisplaySent") = 0

				End If
				' This check runs for the organizer too, so any entry with status 3 is set back to
				' 1.
				If u.OverrideBlank(attendee.Item("Status"), 1, "") = 3 Then
					attendee.Item("Status") = 1
				End If
			Next
		End Sub
	End Class
End Namespace
