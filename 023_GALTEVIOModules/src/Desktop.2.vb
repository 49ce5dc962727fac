' Serves three desktop widget requests: saving a time entry, fetching a remote feed and listing
' notes. Each public method starts with initRequest, uses the shared oData parameter list (cleared
' with RemoveParameters before each new set), records problems through appendError and returns the
' shared response. saveTimeWidget resolves a timesheet, validates project and task, saves the
' hours, and then handles follow-up work when the task was updated: rescheduling, notifications,
' event logs and project status. getFeed reads a URL through openFeed, which resolves every host,
' including each redirect target, and rejects any that isPublicAddress refuses.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

Partial Public Class Desktop
	Inherits Framework.RemoteObjectHandler

	Public Function saveTimeWidget(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim entry As com.TheSilentGroup.Fluorine.ASObject = CType(parms("entry"), com.TheSilentGroup.Fluorine.ASObject)
		' Starts from the client's TimeSheetKey (0 when blank); the date lookup below replaces it
		' only when there are hours or billing comments to save.
		Dim foundTimeSheetKey As Long = OverrideBlank(entry("TimeSheetKey"), CType(0, Long), "")
		Dim timeKey As String = OverrideBlank(entry("TimeKey"))

		'returnTimeInfo is used to indicate that the client wants both the timesheetkey and timekey returned in the response data()
		Dim returnTimeInfo As Integer = OverrideBlank(parms("returnTimeInfo"), CType(0, Long), "")

		Dim hours As Double = OverrideBlank(entry("ActualHours"), CType(0, Double), "", 3)

		' With 0 hours and blank comments the lookup is skipped, so the entry's own TimeSheetKey,
		' possibly 0, is what gets saved and returned.
		If hours <> 0 Or OverrideBlank(entry("BillingComments")) <> "" Then
			' oData keeps parameters between calls, so earlier ones are cleared before each
			' procedure gets its own set.
			oData.RemoveParameters(False)
			oData.AddParameter("@CompanyKey", companyKey, 0, 0)
			oData.AddParameter("@UserKey", OverrideBlank(entry("UserKey"), userKey, ""), 0, 0)
			Dim workDate As Object = DBDateValue(entry("WorkDate"), False)
			oData.AddParameter("@Date", workDate, 0, 0)
			oData.AddParameter("@TimeSheetKey", SqlDbType.Int, ParameterDirection.Output)
			oData.ExecNonQuery("sptTimeSheetGetByDate")
			' A negative return means the date is blocked by an existing submitted or approved
			' timesheet; this return and the one below skip setEndTime.
			If oData.ReturnValue < 0 Then
				Me.appendError("A submitted or approved timesheet already exists for this date and your time sheet options don't allow overlapping.", "row", "", "")
				Return response
			Else
				foundTimeSheetKey = OverrideNull(oData.GetParameterValue("@TimeSheetKey"), CType(0, Long))
				If foundTimeSheetKey = 0 Then
					Me.appendError("No timesheet could be created for this work date, please create a timesheet first", "row", "", "")
					Return response
				End If
			End If
		End If
		Dim projectKey As Long = OverrideBlank(entry("ProjectKey"), CType(0, Long), "")
		Dim budgetTaskKey As Long = OverrideBlank(entry("BudgetTaskKey"), CType(0, Long), "")
		Dim detailTaskKey As Long = OverrideBlank(entry("DetailTaskKey"), CType(0, Long), "")
		Dim oFunctions As New Functions
		If OverrideBlank(entry("ProjectNumber")).Length > 0 Then
			' A project number, when given, overrides the entry's ProjectKey; a result of 0
			' records an error but leaves 0 in projectKey, which the task check below then uses.
			projectKey = oFunctions.ValidProject(companyKey, CType(entry("ProjectNumber"), String), userKey, ProjectActiveStatus.Both, 0, 1, 0)
			If projectKey = 0 Then
				Me.appendError("Invalid Project", "row", "", "")
			End If
		End If
		If OverrideBlank(entry("BudgetTaskID")).Length > 0 Then
			budgetTaskKey = oFunctions.ValidTaskIDPercentComplete("tTime", 0, timeKey, projectKey, CType(entry("BudgetTaskID"), String), userKey, -1)
			If budgetTaskKey <= 0 Then
				Me.appendError("Invalid Task", "row", "", "")
			End If
		End If
		'ensure valid user id
		If budgetTaskKey > 0 And OverrideBlank(parms("restrictToUserAssigned"), False, "") Then
			Dim validUserTaskKey As Long = oFunctions.ValidUserTask(projectKey, CType(entry("BudgetTaskID"), String), userKey, -1)
			If validUserTaskKey <= 0 Then
				Me.appendError("Invalid Task", "row", "", "")
			End If
		End If
		' Validation errors accumulate instead of returning early, so one response reports every
		' invalid project and task check together.
		If Me.errorsExist Then
			setEndTime()
			Return response
		End If

		'get previous task data to see if percent complete (or status) changed
		Dim oPreviousTask As DataRow = Nothing
		Dim oPreviousTaskUser As DataRow = Nothing
		' The rows are read before the save so the old percent complete can appear in the log
		' message; without a detail task both stay Nothing and no percent event is logged.
		If detailTaskKey > 0 Then
			oPreviousTaskUser = oFunctions.GetTaskUser(OverrideBlank(entry("TaskUserKey"), CType(0, Long), ""))
			oPreviousTask = oFunctions.GetTaskRow(OverrideBlank(detailTaskKey, CType(0, Long), ""))
		End If

		oData.RemoveParameters(False)
		oData.AddParameter("@UserKey", OverrideBlank(entry("UserKey"), userKey, ""), 0, 0)
		Dim workDate2 As Object = DBDateValue(entry("WorkDate"), False)
		oData.AddParameter("@WorkDate", workDate2, 0, 0)
		oData.AddParameter("@TimeSheetKey", foundTimeSheetKey, 0, 0)
		' An empty TimeKey goes to the procedure as DBNull; the key it settles on comes back in
		' @UpdatedTimeKey.
		If timeKey.Length = 0 Then
			oData.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, DBNull.Value)
		Else
			oData.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, cGUID(timeKey))
		End If
		oData.AddParameter("@ProjectKey", DBValue(projectKey, CType(0, Long)), 0, 0)
		oData.AddParameter("@DetailTaskKey", DBValue(detailTaskKey, CType(0, Long)), 0, 0)
		oData.AddParameter("@BudgetTaskKey", DBValue(budgetTaskKey, CType(0, Long)), 0, 0)
		oData.AddParameterDec("@ActualHours", OverrideBlank(entry("ActualHours"), CType(0, Double), "", 3))
		oData.AddParameterDec("@PauseHours", OverrideBlank(entry("PauseHours"), CType(0, Double), "", 3))
		' RateLevel and Verified default to 1 and UpdateTask to 0 when the client leaves them
		' blank.
		oData.AddParameter("@RateLevel", OverrideBlank(entry("RateLevel"), CType(1, Long), ""), 0, 0)
		oData.AddParameter("@ServiceKey", DBValue(OverrideBlank(entry("ServiceKey"), CType(0, Long), ""), CType(0, Long)), 0, 0)
		oData.AddParameter("@BillingComments", OverrideBlank(entry("BillingComments")), 0, 0)
		oData.AddParameter("@StartTime", DBValue(entry("StartTime")), 0, 0)
		oData.AddParameter("@EndTime", DBValue(entry("EndTime")), 0, 0)
		oData.AddParameter("@ActStart", DBValue(entry("UserActStart")), 0, 0)
		oData.AddParameter("@ActComplete", DBValue(entry("UserActComplete")), 0, 0)
		oData.AddParameter("@PercComp", OverrideBlank(entry("UserPercComp"), CType(0, Long), ""), 0, 0)
		oData.AddParameter("@StatusComments", OverrideBlank(entry("StatusComments")), 0, 0)
		oData.AddParameter("@TaskUserKey", DBValue(OverrideBlank(entry("TaskUserKey"), CType(0, Long), ""), CType(0, Long)), 0, 0)
		oData.AddParameter("@Verified", OverrideBlank(entry("Verified"), CType(1, Long), ""), 0, 0)
		oData.AddParameter("@UpdateTask", OverrideBlank(entry("UpdateTask"), CType(0, Long), ""), 0, 0)
		oData.AddParameter("@TaskUpdated", SqlDbType.Int, ParameterDirection.Output)
		oData.AddParameter("@UpdatedTimeKey", SqlDbType.UniqueIdentifier, ParameterDirection.Output)
		oData.ExecNonQuery("sptTimeSaveTimeTracker")
		' Return codes map to messages: -200 to -202 mean time details are required, -10 today
		' outside the timesheet range, -12 before the GL close date, and any other negative is
		' reported as a rate problem with the code appended, e.g. "(-5)".
		If oData.ReturnValue < 0 Then
			Select Case oData.ReturnValue
				Case -200, -201, -202
					Me.appendError("If you require time details, you can not add hours through this interface", "row", "", "")
				Case -10
					Me.appendError("Cannot save hours, today's date is outside the range of the timesheet.", "row", "", "")
				Case -12
					Me.appendError("Cannot save hours, the work date is before the gl close date", "row", "", "")
				Case Else
					Me.appendError("Cannot save hours, the system was not able to correctly identify a rate, please check the project and services setup (" & oData.ReturnValue & ")", "row", "", "")
			End Select
		Else
			' timeKey now holds the saved record's key, which the response and the time record
			' reload below use.
			timeKey = OverrideNull(oData.GetParameterValue("@UpdatedTimeKey"))
			' Follow-up work runs only when the entry has a detail task and the procedure reported
			' @TaskUpdated = 1.
			If OverrideBlank(entry("DetailTaskKey"), CType(0, Long), "") > 0 And OverrideNull(oData.GetParameterValue("@TaskUpdated"), CType(0, Long)) = 1 Then
				'reschedule project when task percent changes
				oFunctions.RescheduleProject(OverrideBlank(entry("ProjectKey"), CType(0, Long), ""), Nothing, False, False)
				' The completion email needs both sendAssignmentEmail = 1 and a new percent
				' complete of exactly 100.
				If OverrideBlank(parms("sendAssignmentEmail"), CType(0, Long), "") = 1 Then
					If OverrideBlank(entry("UserPercComp"), 0L, "") = 100 Then
						Dim oMgr As New ScheduleMgr
						oFunctions.SendAssignmentNotificationComplete(OverrideBlank(entry("ProjectKey"), CType(0, Long), ""), OverrideBlank(entry("DetailTaskKey"), CType(0, Long), ""), "Task ready to begin work on", "This task is ready to begin work on.", userKey, OverrideBlank(parms("userEmail")), CType(OverrideBlank(parms("culture")), Integer), companyKey, oMgr, Nothing, False, 0, 0)
					End If
				End If
				' Called whenever the task was updated, regardless of the email flag.
				SendNotification(OverrideBlank(entry("ProjectKey"), CType(0, Long), ""), OverrideBlank(entry("DetailTaskKey"), CType(0, Long), ""), OverrideBlank(parms("userEmail")), OverrideBlank(parms("userName")), CType(0, Long))
				If Not oPreviousTask Is Nothing Then
					' With PercCompSeparate = 1 the old percent comes from the task-user row,
					' otherwise from the task row; either way 100 logs "Task Completed" and
					' anything else logs, e.g., "updated to 50 from 25".
					If oPreviousTask("PercCompSeparate") = 1 Then
						If OverrideBlank(entry("UserPercComp"), 0L, "") = 100 Then
							oFunctions.LogEvent(companyKey, userKey, "Project", OverrideBlank(projectKey, CType(0, Long), ""), "Task Completed", OverrideBlank(projectKey, CType(0, Long), ""), "Task " & entry("TaskID") & "-" & entry("TaskName") & " was marked completed", OverrideBlank(entry("ProjectNumber")), "", 0)
						Else
							oFunctions.LogEvent(companyKey, userKey, "Project", OverrideBlank(projectKey, CType(0, Long), ""), "Task Percent Updated", OverrideBlank(projectKey, CType(0, Long), ""), "Task " & entry("TaskID") & "-" & entry("TaskName") & " percent complete was updated to " & OverrideBlank(entry("UserPercComp"), 0L, "") & " from " & OverrideBlank(oPreviousTaskUser("PercComp"), 0L, ""), OverrideBlank(entry("ProjectNumber")), "", 0)
						End If
					Else
						'not using pull down spread from entry percent complete across all detail tasks in budget task
						'previously logged event in spSpreadDiscretePercentComplete, but that log event did not update properly when detailProjectKeys table <> null
						If OverrideBlank(entry("UserPercComp"), CType(0, Long), "") = 100 Then
							oFunctions.LogEvent(companyKey, userKey, "Project", OverrideBlank(projectKey, CType(0, Long), ""), "Task Completed", OverrideBlank(projectKey, CType(0, Long), ""), "Task " & entry("TaskID") & "-" & entry("TaskName") & " was marked completed", OverrideBlank(entry("ProjectNumber")), "", 0)
						Else
							oFunctions.LogEvent(companyKey, userKey, "Project", OverrideBlank(projectKey, CType(0, Long), ""), "Task Percent Updated", OverrideBlank(projectKey, CType(0, Long), ""), "Task " & entry("TaskID") & "-" & entry("TaskName") & " percent complete was updated to " & OverrideBlank(entry("UserPercComp"), CType(0, Long), "") & " from " & OverrideBlank(oPreviousTask("PercComp"), CType(0, Long), ""), OverrideBlank(entry("ProjectNumber")), "", 0)
						End If
					End If
				End If

				'set project in process status
				If OverrideBlank(entry("DetailTaskKey"), CType(0, Long), "") > 0 Then
					' The task is reread after the save so PercComp reflects the saved value; at
					' 100 with a TCProjectStatusKey set, the project moves to that status.
					Dim checkTaskStatuses As DataRow = oData.ExecuteDataRow(CommandType.Text, "Select * from tTask (nolock) Where TaskKey = " & OverrideBlank(entry("DetailTaskKey"), CType(0, Long), ""))
					If checkTaskStatuses("PercComp") = 100 Then
						If OverrideBlank(checkTaskStatuses("TCProjectStatusKey"), CType(0, Long), "") > 0 Then
							' The save's parameters are still loaded, so they are cleared before
							' the status update.
							oData.RemoveParameters(False)
							oData.AddParameter("@ProjectKey", OverrideBlank(projectKey, CType(0, Long), ""), 0, 0)
							oData.AddParameter("@ProjectStatusKey", OverrideBlank(checkTaskStatuses("TCProjectStatusKey"), CType(0, Long), ""), 0, 0)
							oData.ExecNonQuery("sptProjectUpdateStatus")
						End If
					End If
				End If
			End If
		End If

		' When the lookup was skipped, the TimeSheetKey returned is the client's own value.
		If returnTimeInfo = 1 Then
			data.Add("TimeSheetKey", foundTimeSheetKey)
			data.Add("TimeKey", timeKey)
		End If

		If OverrideBlank(parms("returnTimeRecordWithSaveComplete"), False, "") Then
			' A failed save of a new entry leaves timeKey empty, so no record is reloaded.
			If timeKey.Length > 0 Then
				oData.RemoveParameters(False)
				oData.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, cGUID(timeKey))
				Me.addTable(oData.ExecuteDataTable("sptTimeGet"), "time", "")
			End If
		End If
		' tempTimeKey is echoed as sent (0 when blank), with the user key the time was saved
		' under.
		CType(response, Hashtable)("tempTimeKey") = OverrideBlank(parms("tempTimeKey"), CType(0, Long), "")
		CType(response, Hashtable)("savedUserKey") = OverrideBlank(entry("UserKey"), userKey, "")

		setEndTime()

		Return response

	End Function

	''' <summary>
	''' Any exception, including a host refusal or redirect limit from openFeed, becomes two row
	''' errors: a generic one and the exception's message.
	''' </summary>
	Public Function getFeed(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		Try
			If Not initRequest(request, True, False) Then Return response
			Dim requestURL As String = CType(parms("url"), String)

			' Open request to URL and return response as text (XML)
			Dim oRequest As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(requestURL), System.Net.HttpWebRequest)
			oRequest.Method = "GET"

			' Only a feed on a public host is fetched; each redirect is checked before it is followed.
			Using oResponse As System.Net.WebResponse = openFeed(oRequest, 50)
			Dim oResponseStream As IO.Stream = oResponse.GetResponseStream()
			' The body is decoded as UTF-8 whatever charset the server declares.
			Dim readStream As New IO.StreamReader(oResponseStream, System.Text.Encoding.UTF8)

			Dim rSSXML As String = readStream.ReadToEnd()

			oResponseStream.Close()
			readStream.Close()

			oRequest = Nothing
			Dim netCredential As System.Net.NetworkCredential = Nothing

			oResponseStream = Nothing
			readStream = Nothing
			data.Add("tRSS", rSSXML)
			End Using
		Catch ex As Exception
			appendError("The system was not able to connect to the specified feed", "row", "", "")
			appendError(ex.Message, "row", "", "")
		End Try

		setEndTime()
		Return response

	End Function

	''' <summary>The feed's response, refused when the address or one it redirects to is not on a public host.</summary>
	Private Function openFeed(ByVal oRequest As System.Net.HttpWebRequest, ByVal redirects As Integer) As System.Net.WebResponse
		' Every address the host resolves to must pass isPublicAddress, otherwise the request is
		' refused before any connection is made.
		For Each address As System.Net.IPAddress In System.Net.Dns.GetHostAddresses(oRequest.RequestUri.DnsSafeHost)
			If Not isPublicAddress(address) Then Throw New System.Net.WebException("The feed address " & oRequest.RequestUri.Host & " is not on a public host")
		Next
		' Automatic redirects are off so each hop comes back here and its host is checked before
		' being followed.
		oRequest.AllowAutoRedirect = False
		Dim oResponse As System.Net.HttpWebResponse = CType(oRequest.GetResponse, System.Net.HttpWebResponse)
		Dim location As String = oResponse.Headers("Location")
		' Non-3xx responses, and 3xx without a Location, are returned as is; e.g. a 302 to "/rss"
		' builds a request for /rss on the same host, resolved against the current URI, and
		' rechecks it.
		If CInt(oResponse.StatusCode) < 300 OrElse CInt(oResponse.StatusCode) > 399 OrElse String.IsNullOrEmpty(location) Then Return oResponse
		oResponse.Close()
		' A redirect arriving when the count has reached 0 throws, so the chain is at most 50
		' hops.
		If redirects = 0 Then Throw New System.Net.WebException("Too many automatic redirections were attempted.")
		Dim oNext As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(New Uri(oRequest.RequestUri, location)), System.Net.HttpWebRequest)
		oNext.Method = "GET"
		Return openFeed(oNext, redirects - 1)
	End Function

	''' <summary>False for unspecified, loopback, private, shared, link-local and multicast addresses.</summary>
	Private Shared Function isPublicAddress(ByVal address As System.Net.IPAddress) As Boolean
		If address.IsIPv4MappedToIPv6 Then address = address.MapToIPv4()
		Dim b As Byte() = address.GetAddressBytes()
		If address.AddressFamily = System.Net.Sockets.AddressFamily.InterNetwork Then
			Return Not (b(0) = 0 OrElse b(0) = 10 OrElse b(0) = 127 OrElse b(0) >= 224 OrElse (b(0) = 169 AndAlso b(1) = 254) OrElse
				(b(0) = 172 AndAlso b(1) >= 16 AndAlso b(1) <= 31) OrElse (b(0) = 192 AndAlso b(1) = 168) OrElse (b(0) = 100 AndAlso b(1) >= 64 AndAlso b(1) <= 127))
		End If
		' The last test catches fc00::/7 unique-local addresses: for fd12:: the first byte 0xFD
		' masked with 0xFE gives 0xFC, so it is refused.
		Return Not (address.Equals(System.Net.IPAddress.IPv6Any) OrElse System.Net.IPAddress.IsLoopback(address) OrElse address.IsIPv6LinkLocal OrElse
			address.IsIPv6SiteLocal OrElse address.IsIPv6Multicast OrElse (b(0) And &HFE) = &HFC)
	End Function

	Public Function getNotes(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		If Not initRequest(request, True, False) Then Return response

		' No parameters are cleared between the two calls, so both procedures receive the same
		' Entity and EntityKey.
		oData.RemoveParameters(False)
		oData.AddParameter("@Entity", parms("Entity"), 0, 0)
		oData.AddParameter("@EntityKey", parms("EntityKey"), 0, 0)
		Me.addTable(oData.ExecuteDataTable("sptNoteGetWidgetList"), "notes", "")
		Me.addTable(oData.ExecuteDataTable("sptNoteGetWidgetLinks"), "links", "")

		setEndTime()
		Return response

	End Function

End Class
