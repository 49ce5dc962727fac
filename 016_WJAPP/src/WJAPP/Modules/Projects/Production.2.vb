' Serves a project's production screens over remote calls: a conversation thread with its replies,
' attachments and rendered email bodies, and lists of deliverables, tasks, team, brief, assignment
' lookups, basic project data, a completed assignment and a file count. Each handler starts with
' initRequest, which fills the shared parms, and then an access check on the project or
' assignment. The handler then clears the shared data-access object d with RemoveParameters, adds
' parameters and runs a stored procedure. Results go into the shared data, directly or through
' addTable, and setResponse builds the reply. Because d keeps its parameters between calls, a
' second procedure run without clearing reuses the earlier ones, as loadTeam does.
Imports System.IO
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework
Imports MELVOTRO.Framework

Namespace WJAPP.Modules.Projects
Partial Public Class Production
	Inherits RemoteObjectHandler

#Region "Conversations"
	''' <summary>
	''' Builds the conversation for one activity. The project comes from the activity's row, or from
	''' LinkedProjectKey when that row has no ProjectKey, and is then access-checked. The reply gets
	''' the prompt and favorite for the activity and, outside the API path, every diary row that is
	''' included, each enriched with recipients, EML data and attachments.
	''' </summary>
	Function loadThread(ByVal request As ASObject) As ASObject
		' When initialization fails, response already holds the reply and is returned unchanged.
		If initRequest(request, True, True) = False Then Return response

		' Missing or blank parameters become 0, so an absent ActivityKey queries activity 0.
		Dim activityKey As Long = OverrideBlank(parms("ActivityKey"), 0)
		Dim linkedProjectKey As Long = OverrideBlank(parms("LinkedProjectKey"), 0)	' LinkedProjectKey used for referencing activities from main Project view

		d.RemoveParameters()
		d.AddParameter("@ActivityKey", activityKey)
		Dim dr As DataRow = d.ExecuteDataRow("sptActivityGet")
		' A null ProjectKey yields 0, which triggers the LinkedProjectKey fallback on the next
		' line.
		Dim projectKey As Long = OverrideNull(dr("ProjectKey"), 0)
		If projectKey = 0 Then projectKey = linkedProjectKey

		Dim restrictString As String = String.Empty
		Dim pr As DataRow = f.GetProjectRow(projectKey)
		' Stays empty unless the project row exists, has a positive ClientKey and that company row
		' is found.
		Dim clientName As String = ""
		If pr Is Nothing = False Then
			If OverrideBlank(pr("ClientKey"), 0) > 0 Then
				Dim dr4 As DataRow = f.GetCompanyRow(OverrideBlank(pr("ClientKey"), 0))
				If dr4 Is Nothing = False Then clientName = OverrideNull(dr4("CompanyName"))
			End If
		End If
		' Logins that are not client or vendor logins must also hold the prjnotes right; client
		' and vendor logins are checked with an empty restriction.
		If isClientVendorLogin = False Then restrictString = "prjnotes"

		'---------------------------------------------------------
		If checkAccess("tProject", projectKey, restrictString) = False Then Return setResponseAccessDenied()
		'---------------------------------------------------------
		If loaded("loaded") = False Then packageSetup(data, , "prjnotesedit,prjEditOthersDiary,deleteActivities,adminUserSettings", "UseDraftsWithConversations,ShowOriginalPostLast", "projectConversations", "tPromptUsage")

		'get any active prompts for editing
		d.RemoveParameters()
		' The prompt is keyed by company plus the entity name "Activity" and the activity key; the
		' row becomes the "prompt" object.
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Entity", "Activity")
		d.AddParameter("@EntityKey", activityKey)
		data.Add("prompt", u.getASObjectFromDataRow(d.ExecuteDataRow("sptPromptGet"), False))

		'Activity Favorites		
		d.RemoveParameters()
		' The favorite row is per user, so the same activity can show different favorite states to
		' different users.
		d.AddParameter("@ActivityKey", activityKey)
		d.AddParameter("@UserKey", userKey)
		Dim af As DataRow = d.ExecuteDataRow("sptActivityGetFavorite")
		data.Add("activityFavorite", u.getASObjectFromDataRow(af, False))

		' check if webDAV parameter is passed, loading webDAV can be expensive
		If OverrideBlank(parms("loadWebDav"), 0) = 1 Or loaded("loaded") = False Then WebDAVUtils.initWebdav(companyKey, userKey, data)

		' Collects the non-EML attachments of every included activity from both loops into one
		' flat list.
		Dim attachments As New ArrayList
		' Used here only for TimeZoneIndex when dates are converted to the user's local time.
		Dim r As New Rights(userKey, True)

		'because of WebDAV being integrated into the database, attachments needs to be fetch from the webserver
		Dim webDAVServerOptions As ASObject = WebDAVUtils.initWebdav(companyKey, userKey)

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Entity", "tProject")
		d.AddParameter("@EntityKey", projectKey)
		d.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBNull.Value)
		d.AddParameter("@EndDate", SqlDbType.SmallDateTime, DBNull.Value)
		d.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
		d.AddParameter("@UserKey", DBNull.Value)
		d.AddParameter("@SubscribedUserKey", userKey)
		d.AddParameter("@ActivityKey", activityKey)
		d.AddParameter("@IncludeActivities", 1)
		' When _forAPI is true, the raw table from spApiActivityGetDiary is returned with the same
		' parameters, skipping all enrichment and EML rendering.
		If _forAPI = False Then

			Dim ds As DataSet = d.ExecuteDataset("sptActivityGetDiary")

			Dim appDesktop As New WJAPP.Framework.Desktop

			Dim thread As New ArrayList
			' The extra columns must exist before the loops assign them on each row.
			ds.Tables(0).Columns.Add("EmailRecipients", GetType(String))  'added to prevent email recipients from going to the tooltip
			ds.Tables(0).Columns.Add("EMLAttachmentURL", GetType(String))
			ds.Tables(0).Columns.Add("EMLPath", GetType(String))
			ds.Tables(0).Columns.Add("EMLFileName", GetType(String))
			ds.Tables(0).Columns.Add("CurrentReplyList", GetType(String))  'add to avoid extra local varable to fix tooltip in replies after original posts has been updated
			For Each dr1 As DataRow In ds.Tables(0).Rows
				' Decides ordering. With ShowOriginalPostLast at 0, this loop takes only the
				' requested activity and the second loop takes the rest. For activity 10 with
				' replies 11 and 12, the thread is then [10, 11, 12]. With the preference at 1,
				' this loop takes every row in diary order and the second loop takes none.
				If dr1("ActivityKey") = activityKey Or OverrideBlank(f.GetPreference(companyKey, "ShowOriginalPostLast"), 0) = 1 Then

					Dim ao1 As New ASObject
					' Adjusts DateUpdated and LastReplyDate in the row itself before it is
					' converted for the client.
					RowToLocalTime(dr1, "DateUpdated,LastReplyDate", r.TimeZoneIndex)
					d.RemoveParameters()
					d.AddParameter("ActivityKey", dr1("ActivityKey"))
					Dim ds3 As DataSet = d.ExecuteDataset("sptActivityGetDetail")  'added recipients to card tooltip
					' Table 1 of the detail set holds recipients; table 2, read further down,
					' holds the activity's attachments.
					Dim dt1 As New datatable : dt1 = ds3.Tables(1)  'table with emails of users sent at time of original post
					Dim strNames As String = Diary.getUserNames(dt1)

					'The following used for getting the latest eml file (necessary for iMacros reports but should not be included in actual use)
					Dim EMLAttachmentKey As Long = OverrideNull(dr1("EMLAttachmentKey"), 0)
					Dim EMLAttachmentURL As String = ""
					Dim EMLPath As String = ""
					Dim EMLFileName As String = ""
					' An EML URL is fetched only for a positive EMLAttachmentKey. If the
					' attachment row is missing, the URL stays empty and the rendering pass later
					' skips this entry.
					If EMLAttachmentKey > 0 Then
						d.RemoveParameters()
						d.AddParameterDec("@AttachmentKey", EMLAttachmentKey)
						Dim dr10 As DataRow = d.ExecuteDataRow("sptAttachmentGet")
						If dr10 Is Nothing = False Then
							EMLPath = OverrideNull(dr10("Path"))
							EMLFileName = OverrideNull(dr10("FileName"))
							Dim ror As New RemoteObjectRequest(companyKey, userKey)
							ror.clearParams()
							ror.addParam("webDAVServerOptions", webDAVServerOptions)
							ror.addParam("Path", EMLPath)
							ror.addParam("FileName", EMLFileName)
							ror.addParam("FileID", OverrideNull(dr10("FileID")))
							Dim fbappw As New FileBrowser
							Dim dpw As ASObject = fbappw.getAttachmentURL(ror)
							EMLAttachmentURL = OverrideBlank(dpw("attachmentURL"))
						End If
					End If
					' Backfills OriginalEmailsSent with the current recipients only when it is
					' empty and a notification was sent.
					If OverrideBlank(dr1("OriginalEmailsSent"), "").Length = 0 And OverrideBlank(dr1("SendNotification"), 0) = 1 Then
						dr1("OriginalEmailsSent") = strNames
					End If
					dr1.BeginEdit()
					dr1("EmailRecipients") = strNames  'filled when originalemailsSent is merged with TO
					dr1("EMLAttachmentURL") = EMLAttachmentURL
					dr1("EMLPath") = EMLPath
					dr1("EMLFileName") = EMLFileName
					' Only top-level posts (ParentActivityKey 0) carry CurrentReplyList; replies
					' get an empty string.
					If dr1("ParentActivityKey") = 0 Then
						dr1("CurrentReplyList") = strNames  'always fill with current email list:  reflects either original onthefly emails (if original posts not updated) and will use the TO content if original posts were updated
					Else
						dr1("CurrentReplyList") = ""
					End If
					dr1.EndEdit()

					' Loading the thread marks each unread included activity as read for this user
					' as a side effect.
					If OverrideNull(dr1("IsRead"), 0) = 0 Then
						appDesktop.markRead("tActivity", dr1("ActivityKey"), userKey)
					End If

					For Each dr2 As DataRow In ds3.Tables(2).Rows
						Dim ao As ASObject = getASObjectFromDataRow(dr2, False)
						' Attachments whose Path contains "_EML_" are left out, so stored email
						' files do not appear in the attachment list.
						If OverrideBlank(ao("Path")).IndexOf("_EML_") < 0 Then
							attachments.Add(ao)
						End If
					Next

					' Converted after the edits so that the added columns travel with the row.
					ao1 = u.getASObjectFromDataRow(dr1, False)
					thread.Add(ao1)

				End If
			Next

			'show responses after original post
			For Each dr1 As DataRow In ds.Tables(0).Rows
				' The body mirrors the first loop exactly; any change to per-row enrichment must
				' be made in both loops.
				If dr1("ActivityKey") <> activityKey And OverrideBlank(f.GetPreference(companyKey, "ShowOriginalPostLast"), 0) = 0 Then

					Dim ao1 As New ASObject
					RowToLocalTime(dr1, "DateUpdated,LastReplyDate", r.TimeZoneIndex)
					d.RemoveParameters()
					d.AddParameter("ActivityKey", dr1("ActivityKey"))
					Dim ds3 As DataSet = d.ExecuteDataset("sptActivityGetDetail")  'added recipients to card tooltip
					Dim dt1 As New datatable : dt1 = ds3.Tables(1)  'table with emails of users sent at time of original post
					Dim strNames As String = Diary.getUserNames(dt1)

					'The following used for getting the latest eml file (necessary for iMacros reports but should not be included in actual use)
					Dim EMLAttachmentKey As Long = OverrideNull(dr1("EMLAttachmentKey"), 0)
					Dim EMLAttachmentURL As String = ""
					Dim EMLPath As String = ""
					Dim EMLFileName As String = ""
					If EMLAttachmentKey > 0 Then
						d.RemoveParameters()
						d.AddParameterDec("@AttachmentKey", EMLAttachmentKey)
						Dim dr10 As DataRow = d.ExecuteDataRow("sptAttachmentGet")
						If dr10 Is Nothing = False Then
							EMLPath = OverrideNull(dr10("Path"))
							EMLFileName = OverrideNull(dr10("FileName"))
							Dim ror As New RemoteObjectRequest(companyKey, userKey)
							ror.clearParams()
							ror.addParam("webDAVServerOptions", webDAVServerOptions)
							ror.addParam("Path", EMLPath)
							ror.addParam("FileName", EMLFileName)
							ror.addParam("FileID", OverrideNull(dr10("FileID")))
							Dim fbappw As New FileBrowser
							Dim dpw As ASObject = fbappw.getAttachmentURL(ror)
							EMLAttachmentURL = OverrideBlank(dpw("attachmentURL"))
						End If
					End If
					If OverrideBlank(dr1("OriginalEmailsSent"), "").Length = 0 And OverrideBlank(dr1("SendNotification"), 0) = 1 Then
						dr1("OriginalEmailsSent") = strNames
					End If
					dr1.BeginEdit()
					dr1("EmailRecipients") = strNames  'filled when originalemailsSent is merged with TO
					dr1("EMLAttachmentURL") = EMLAttachmentURL
					dr1("EMLPath") = EMLPath
					dr1("EMLFileName") = EMLFileName
					If dr1("ParentActivityKey") = 0 Then
						dr1("CurrentReplyList") = strNames  'always fill with current email list:  reflects either original onthefly emails (if original posts not updated) and will use the TO content if original posts were updated
					Else
						dr1("CurrentReplyList") = ""
					End If
					dr1.EndEdit()

					If OverrideNull(dr1("IsRead"), 0) = 0 Then
						appDesktop.markRead("tActivity", dr1("ActivityKey"), userKey)
					End If

					For Each dr2 As DataRow In ds3.Tables(2).Rows
						Dim ao As ASObject = getASObjectFromDataRow(dr2, False)
						If OverrideBlank(ao("Path")).IndexOf("_EML_") < 0 Then
							attachments.Add(ao)
						End If
					Next

					ao1 = u.getASObjectFromDataRow(dr1, False)
					thread.Add(ao1)

				End If
			Next

			'-- eml standardized to accommodate changes for WebDAV, Attachment location and use of Chilkat software
			For Each ao1 As ASObject In thread
				' Each entry with an EML URL is downloaded into report_files, loaded with Chilkat
				' and unpacked to HTML, and the HTML is stored as emlHTML. Any exception is
				' swallowed, so a failure only leaves that entry without emlHTML.
				If OverrideBlank(ao1("EMLAttachmentURL")).Length > 0 Then
					Try
						Dim webClient As New Net.WebClient()
						Dim strPath As String = OverrideBlank(ao1("EMLPath"))
						' Joins the mapped report_files folder and the attachment path, each
						' forced to end in a backslash. A path of "a\b" gives
						' "<mapped>\report_files\a\b\".
						Dim tempPath As String = EndsWith(Web.HttpContext.Current.Server.MapPath("report_files"), "\") & EndsWith(strPath, "\")
						FolderExists(tempPath, True)
						Dim strFileName As String = OverrideBlank(ao1("EMLFileName"))
						webClient.DownloadFile(ao1("EMLAttachmentURL"), EndsWith(tempPath, "\") & strFileName)
						Dim emlChilkat As New Chilkat.Email
						Dim oneEmail As Boolean = emlChilkat.LoadEml(EndsWith(tempPath, "\") & strFileName)
						If oneEmail = True Then
							' The HTML file is named after the activity, so activity 42 unpacks to
							' "42.html" with images in an "_images" folder beside it.
							Dim strNewPath As String = OverrideBlank(ao1("ActivityKey"), 0).ToString & ".html"
							oneEmail = emlChilkat.UnpackHtml(tempPath, strNewPath, "_images")
							If oneEmail = True Then
								Try
									Dim strHTML As String = ReadFile(EndsWith(tempPath, "\") & strNewPath)
									If strHTML.Length > 0 Then
										' Every occurrence of "_images" in the HTML becomes a web
										' path. A strPath of "a/b" yields
										' "report_files/a/b/_images".
										strHTML = strHTML.Replace("_images", "report_files/" & EndsWith(strPath, "/_images"))
										ao1("emlHTML") = strHTML
									End If
								Catch ex As Exception
								End Try
							End If
						End If
					Catch ex As Exception
					End Try
				End If
			Next

			data.Add("attachments", attachments)

			data.Add("thread", thread.ToArray)
			data.Add("clientName", clientName)
			Dim cf As New CFManager
			' Custom fields come from the first diary row only; they are loaded only when that row
			' has a positive CustomFieldKey.
			If ds.Tables(0).Rows.Count > 0 Then
				Dim drOne As DataRow = ds.Tables(0).Rows(0)
				If OverrideNull(drOne("CustomFieldKey"), 0) > 0 Then
					data("CF") = cf.loadCF(cf.getFieldSetKey("Activity", companyKey, 0), drOne("CustomFieldKey"), False, userKey)
				End If
			End If

		Else
			data.Add("thread", d.ExecuteDataTable("spApiActivityGetDiary"))
		End If

		Return setResponse()
	End Function
#End Region

#Region "Deliverables"
	''' <summary>
	''' Returns the project's deliverables that are not completed, optionally narrowed by TaskKey,
	''' where 0 means no task filter.
	''' </summary>
	Function loadDeliverables(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		If checkAccess("tProject", parms("EntityKey")) = False Then Return setResponseAccessDenied()

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", parms("EntityKey"))
		d.AddParameter("@TaskKey", OverrideBlank(parms("TaskKey"), 0))
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@NonCompletedOnly", 1)
		addTable(d.ExecuteDataTable("sptReviewDeliverableGetList"), "deliverables")

		Return setResponse()
	End Function

#End Region

#Region "Tasks"
	Function loadTasks(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		If checkAccess("tProject", parms("EntityKey")) = False Then Return setResponseAccessDenied()

		d.RemoveParameters()
		' EntityKey is passed typed as Int, unlike most keys here, which are passed untyped.
		d.AddParameter("@ProjectKey", SqlDbType.Int, parms("EntityKey"))
		addTable(d.ExecuteDataTable("sptTaskGetList"), "taskList")

		Return setResponse()
	End Function
#End Region

#Region "Team"
	''' <summary>
	''' Returns the project's key people, team members and client contacts.
	''' </summary>
	Function loadTeam(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		If checkAccess("tProject", parms("ProjectKey")) = False Then Return setResponseAccessDenied()
		d.RemoveParameters()
		d.AddParameter("@ProjectKey", OverrideBlank(parms("ProjectKey"), 0))
		data("project") = d.ExecuteASObject("sptProjectGetKeyPeople")

		' Runs without RemoveParameters, so it reuses the @ProjectKey added above. Table 0 is the
		' team and table 1 the clients.
		Dim ds As DataSet = d.ExecuteDataset("sptProjectGetTeam")
		addTable(ds.Tables(0), "team")
		addTable(ds.Tables(1), "clients")

		Return setResponse()
	End Function


#End Region

#Region "Brief"
	''' <summary>
	''' Returns the project's creative brief as the "project" object after the access check.
	''' </summary>
	Function loadBrief(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		If checkAccess("tProject", parms("ProjectKey")) = False Then Return setResponseAccessDenied()

		d.RemoveParameters()
		d.AddParameter("@ProjectKey", OverrideBlank(parms("ProjectKey"), 0))
		data("project") = d.ExecuteASObject("sptProjectCreativeBriefGet")

		Return setResponse()
	End Function
#End Region

#Region "Project Assignment"

	''' <summary>
	''' Builds two lookup lists for the assignment screen: the current user's task statuses and the
	''' company's task priorities.
	''' </summary>
	Function loadAssignmentStatuses(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		' user statuses
		d.RemoveParameters()
		' The user is passed both as the entity and as the requesting user; ReturnAll 0 is passed
		' to the defaults procedure.
		d.AddParameter("@EntityKey", userKey)
		d.AddParameter("@Entity", "user")
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@ReturnAll", 0)
		Dim dt As DataTable = d.ExecuteDataTable("sptTaskUserStatusLoadDefaults")
		data("taskUserStatus") = LookupUtils.packageLookupList(dt, "StatusName", "TaskUserStatusKey", "", "", "", False)

		'Priority
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		dt = d.ExecuteDataTable("sptTaskPriorityGetList")
		' Unlike the status list, priorities pass IsDefault and Active column names to the lookup
		' packager.
		data("taskPriority") = LookupUtils.packageLookupList(dt, "PriorityName", "TaskPriorityKey", "", "IsDefault", "Active", False)

		Return setResponse()

	End Function

	''' <summary>
	''' Returns the basic project row. When d reports no data, an error is appended but the row is
	''' still added and the response built.
	''' </summary>
	Function getProjectData(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		If checkAccess("tProject", parms("ProjectKey")) = False Then Return setResponseAccessDenied()
		d.RemoveParameters()

		d.AddParameter("@ProjectKey", parms("ProjectKey"))
		Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGetBasic")
		If d.Populated = False Then appendError("There was an error retrieving project data", "row")
		data.Add("projectRow", dr)

		Return setResponse()
	End Function

	'###  open an assignment from production board that has been completed already
	Function loadAssignment(ByVal request As ASObject) As ASObject
		' Opens a completed assignment from the production board after checking access on the
		' TaskUser record.
		If Me.initRequest(request) = False Then Return Me.response
		If Me.checkAccess("tTaskUser", OverrideBlank(parms("TaskUserKey"), 0)) = False Then Return Me.setResponseAccessDenied()

		'get Activity types
		If loaded("loaded") = False Then
			packageSetup(data, , "prjViewToDos,prjEditToDos,prjDeleteToDos,prjviewspecs,prjMiscExpense,fileAccess,adminUserSettings,prjviewtasks,prjInfo,prjEditOtherToDos,prjnotes,prjnotesedit,prjEditOthersDiary,deleteActivities,approveview,prjedittasks,prjUnlockLocked,billingusetimesheet", "UseToDo,UseTypeOnToDo,UseStatusOnToDo,UseStatusOnDeliverables,ShowInactiveInCriteria", "productionAssignment|myTasks|deliverablesBoard")
			WebDAVUtils.initWebdav(companyKey, userKey, data)
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@Active", 1)
			' Only active activity types are counted, and only on the first load.
			Dim totaltcount As Integer = d.ExecuteDataTable("sptActivityTypeGetList").Rows.Count
			data("activityTypeCount") = totaltcount
		End If

		d.RemoveParameters()
		d.AddParameter("@TaskUserKey", parms("TaskUserKey"))
		d.AddParameter("@Type", 1)
		Dim dtTaskUser As DataTable = d.ExecuteDataTable("sptTaskUserGetDetail")
		' Assumes the detail query returns at least one row for the TaskUserKey.
		Dim drTaskUser As DataRow = dtTaskUser.Rows(0)
		' The assignment's project and task keys are added to parms before getTaskUsers(request)
		' is called at the end.
		parms.Add("Entity", "tProject")
		parms.Add("EntityKey", drTaskUser("ProjectKey"))
		parms.Add("TaskKey", drTaskUser("TaskKey"))
		' Records this opening in the app history with the project number and task name, tagged
		' "i-completed".
		f.logAppHistory(companyKey, userKey, "Assignments", "projects.production.assignment", parms("TaskUserKey"), drTaskUser("ProjectNumber"), drTaskUser("DetailTaskName"), "i-completed")
		addTable(dtTaskUser, "table")

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		Dim dtDeliverableStatus As DataTable = d.ExecuteDataTable("sptDeliverableStatusGetList")
		addTable(dtDeliverableStatus, "deliverableStatusList")

		getTaskUsers(request)
		Return Me.setResponse()
	End Function

#End Region

#Region "Files"
	''' <summary>
	''' Delegates the count to Files for the given ProjectKey, which becomes 0 when absent.
	''' </summary>
	Function getFileCount(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		Dim fh As New Files
		Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0)
		data("fileCount") = fh.getFileCount(request, projectKey)
		Return setResponse()
	End Function
#End Region

End Class
End Namespace
