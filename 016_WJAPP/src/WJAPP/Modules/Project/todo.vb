Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports MELVOTRO
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Project
''' <summary>
''' Implementing IValidation lets an import run prepImport on each incoming row; the remaining
''' public functions take and return ASObject request and response objects.
''' </summary>
Public Class ToDo
	Inherits CM.Activity
	Implements GALTEVIO.Framework.IValidation

	''' <summary>
	''' Set only by the constructors and read only by loadToDos, where True returns just the
	''' activity table from spApiActivityGetToDoDashboard instead of the three-table board result.
	''' The parameterless constructor leaves it False.
	''' </summary>
	Private _forAPI As Boolean = False
	Sub New()
		MyBase.New()
		_forAPI = False
	End Sub

	''' <summary>
	''' forAPI has no declared type, so whatever the caller passes is converted to Boolean when it
	''' is stored in _forAPI.
	''' </summary>
	Sub New(ByVal forAPI)
		_forAPI = forAPI
	End Sub
	Public Shared Sub toDoUpdatedRTN(ByVal companyKey As Long, ByVal loggedUserKey As Long, ByVal activityKey As Long, ByVal projectKey As Long)
		Dim u As New GALTEVIO.Framework.Utilities
		Dim o As New ASObject
		o("activityKey") = activityKey
		o("projectKey") = projectKey

		u.realTimeNotification(companyKey, loggedUserKey, "toDoUpdated", o)

	End Sub
	''' <summary>
	''' Builds the first page of the to-do dashboard: rights and preferences for the client, the
	''' task or project the page was opened from, the status and type lists, the user's saved grid
	''' column sets and the Activity custom field definitions.
	''' </summary>
	Function initDashboard(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Dim strRights As String = "prjEditToDos,prjViewToDos,prjEditOtherToDos,prjViewOtherToDos,adminsetup_globaloptionslists,adminUserSettings,prjDeleteToDos"
		Dim strPrefs As String = "UseStatusOnToDo,RequireTaskOnTodo,UseTypeOnToDo"

		packageSetup(data, , strRights, strPrefs, "toDoBoard|myToDoBoard", "")


		Dim taskKey As Long = u.OverrideBlank(parms("TaskKey"), 0)
		Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)
		Dim dr As DataRow
		data("SearchText") = ""
		'If they pass a taskKey, then load the project number while building the page
		If taskKey > 0 Then
			' A task key takes priority over a project key. Project and client come from the task
			' row, and the ProjectKey parameter is then not read at all. Example: TaskKey 12 with
			' ProjectKey 30 fills the page from task 12's own project.
			dr = f.GetTaskRow(taskKey)
			If dr IsNot Nothing Then
				data("TaskKey") = taskKey
				data("TaskID") = u.OverrideNull(dr("TaskID"))
				data("TaskName") = u.OverrideNull(dr("TaskName"))
				data("ProjectKey") = dr("ProjectKey")
				data("ProjectNumber") = u.OverrideNull(dr("ProjectNumber"))
				data("ProjectName") = u.OverrideNull(dr("ProjectName"))
				data("ClientKey") = u.OverrideNull(dr("ClientKey"))
				data("ClientID") = u.OverrideNull(dr("CustomerID"))
				data("ClientName") = u.OverrideNull(dr("CompanyName"))
			End If
		ElseIf projectKey > 0 Then
			' Only reached with no positive task key. A key that returns no row leaves the context
			' fields unset, so the page opens with only SearchText set.
			dr = f.GetProjectRow(projectKey)
			If dr IsNot Nothing Then
				data("ProjectKey") = projectKey
				data("ProjectNumber") = u.OverrideNull(dr("ProjectNumber"))
				data("ProjectName") = u.OverrideNull(dr("ProjectName"))
				data("ClientKey") = u.OverrideNull(dr("ClientKey"))
				data("ClientID") = u.OverrideNull(dr("CustomerID"))
				data("ClientName") = u.OverrideNull(dr("CompanyName"))

			End If
		End If

		'Load the activity status for list of activites
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Entity", "ToDo")
		addTable(d.ExecuteDataTable(CommandType.StoredProcedure, "sptActivityStatusGetList"), "activityStatus")

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Entity", DBNull.Value)
		addTable(d.ExecuteDataTable(CommandType.StoredProcedure, "sptActivityTypeGetList"), "typeList")

		d.RemoveParameters()
		' Column sets are stored under the entity name "grdToDoCols", with the company key as
		' @EntityKey and the current user, and are sent to the client as colSets.
		d.AddParameter("@Entity", "grdToDoCols")
		d.AddParameter("@EntityKey", companyKey)
		d.AddParameter("@UserKey", userKey)
		addTable(d.ExecuteDataTable("sptGridColSetGet"), "colSets")


		Dim cfm As New GALTEVIO.Framework.CFManager
		data("fieldList") = cfm.loadFieldDefs("Activity", companyKey)
		data("fieldMap") = cfm.loadFieldDefTypeMap("Activity", companyKey)


		Dim fieldArray As New ArrayList
		' The company's Activity field set key; loadCF is called with custom field key 0 for it,
		' as getToDoDefaults also does, and the result goes out as options.CF.
		Dim fieldSetKey As Long = cfm.getFieldSetKey("Activity", companyKey)


		Dim o As New ASObject
		o("CF") = cfm.loadCF(fieldSetKey, 0, False, userKey)
		data.Add("options", o)
		Return setResponse()
	End Function

	''' <summary>
	''' Earlier board load driven by flat request parameters. A positive ProjectKey must pass
	''' checkAccess on tProject before anything else runs, otherwise access is denied.
	''' </summary>
	Function loadToDos(ByVal request As ASObject) As ASObject

		If initRequest(request) = False Then Return response

		Dim rights As New Rights(userKey)
		'if the project key is passed in check that they have access 
		If u.OverrideBlank(parms("ProjectKey"), 0) > 0 AndAlso _
		 checkAccess("tProject", u.OverrideBlank(parms("ProjectKey"), 0)) = False Then Return setResponseAccessDenied()


		Dim strRights As String = ""
		Dim strPrefs As String = "RequireTaskOnTodo"

		'-----------------------------------------
		packageSetup(data, , strRights, strPrefs, "toDoBoard")
		'-----------------------------------------
		Dim searchText As String = u.OverrideBlank(parms("SearchText"))

		d.RemoveParameters()

		d.AddParameter("@CompanyKey", companyKey)
		' SearchText, ProjectKey, TaskKey and AssignedUserKey are read straight from parms; absent
		' keys are sent as 0.
		d.AddParameter("@Search", u.DBValue(searchText))
		d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0))
		d.AddParameter("@TaskKey", u.OverrideBlank(parms("TaskKey"), 0))
		d.AddParameter("@AssignedUserKey", u.OverrideBlank(parms("AssignedUserKey"), 0))
		d.AddParameter("@UserKey", userKey)

		' The board result is three tables in fixed order: statuses (0), activities (1) and the
		' project (2). Rows(0) of table 2 is read directly, so the procedure must return at least
		' one project row for this branch to succeed.
		If _forAPI = False Then
			Dim ds As DataSet = d.ExecuteDataset("sptActivityGetToDoDashboard")

			data.Add("activitystatus", ds.Tables(0))
			data.Add("activities", ds.Tables(1))

			data.Add("project", u.getASObjectFromDataRow(ds.Tables(2).Rows(0)))

		Else
			data.Add("activities", d.ExecuteDataTable("spApiActivityGetToDoDashboard"))
		End If

		Return setResponse()
	End Function

	Function loadToDos2(ByVal request As ASObject) As ASObject

		Dim projectKeyFromProjectBoard As Long

		If initRequest(request) = False Then Return response

		Dim rights As New Rights(userKey)
		If parms("toDoUpdatedData") IsNot Nothing Then projectKeyFromProjectBoard = u.OverrideBlank(parms("toDoUpdatedData")("projectKey"), 0)
		'if the project key is passed in check that they have access 
		If u.OverrideBlank(parms("ProjectKey"), 0) > 0 Then
			' With a project filter, project access decides; without one the query spans every
			' project, so the general prjViewToDos right is required instead.
			If checkAccess("tProject", u.OverrideBlank(parms("ProjectKey"), 0)) = False Then Return setResponseAccessDenied()
		Else
			If checkAccess("", 0, "prjViewToDos") = False Then Return setResponseAccessDenied()
		End If

		Dim strRights As String = ""
		Dim strPrefs As String = "RequireTaskOnTodo"

		'-----------------------------------------
		packageSetup(data, , strRights, strPrefs, "toDoBoard")
		'-----------------------------------------

		Dim search As ASObject = parms("search")
		Dim searchText As String = u.OverrideBlank(search("SearchText")).Trim
		Dim columns As String = parms("columns")
		Dim useCF As Boolean = columns.IndexOf("CF_") > -1

		' Narrows a reload triggered by a real-time message. Example: message for project 40 and
		' board filtered on 40, a normal reload; board filtered on 55, returns at once with an
		' empty result; board unfiltered, search.ProjectKey becomes 40 so only that project's
		' to-dos come back.
		If projectKeyFromProjectBoard > 0 Then
			If u.OverrideBlank(search("ProjectKey"), 0) > 0 Then
				If search("ProjectKey") <> projectKeyFromProjectBoard Then Return setResponse()
			Else
				search("ProjectKey") = projectKeyFromProjectBoard
			End If
		End If

		' Stays False across mergeSPCustomFields and sptActivityGetToDoDashboard2 so both run on
		' one open connection; it is set back to True once the activities are added.
		d.AutoCloseConnection = False

		Dim cfm As New GALTEVIO.Framework.CFManager

		Dim strWhere As String = " CompanyKey = " & companyKey & " AND ActivityEntity = 'ToDo' And a.ParentActivityKey = 0"
		If u.OverrideBlank(search("ProjectKey"), 0) > 0 Then
			strWhere &= " AND ProjectKey = " & search("ProjectKey")
		Else
			strWhere &= " and ProjectKey in (Select Distinct ProjectKey from tProject Where Active = 1 and CompanyKey = " & companyKey
		End If

		If u.OverrideBlank(search("AssignedUserKey"), 0) > 0 Then
			strWhere &= " AND AssignedUserKey = " & u.OverrideBlank(search("AssignedUserKey"), 0)
		End If

		If u.OverrideBlank(search("TaskKey"), 0) > 0 Then
			strWhere &= " AND TaskKey = " & u.OverrideBlank(search("TaskKey"), 0)
		End If

		If u.OverrideBlank(search("ActivityTypeKey"), 0) > 0 Then
			strWhere &= " AND ActivityTypeKey = " & u.OverrideBlank(search("ActivityTypeKey"), 0)
		End If


		' Merges the requested CF_ columns for the Activity entity before the parameter list below
		' is built.
		cfm.mergeSPCustomFields(d, companyKey, columns, "Activity", "tActivity", "Activity", , "Activity")


		d.RemoveParameters()

		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Search", u.DBValue(searchText))
		d.AddParameter("@ProjectKey", u.OverrideBlank(search("ProjectKey"), 0))
		d.AddParameter("@TaskKey", u.OverrideBlank(search("TaskKey"), 0))
		d.AddParameter("@AssignedUserKey", u.OverrideBlank(search("AssignedUserKey"), 0))
		d.AddParameter("@DepartmentKey", u.OverrideBlank(search("DepartmentKey"), 0))
		d.AddParameter("@TeamKey", u.OverrideBlank(search("TeamKey"), 0))
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@ClientKey", u.OverrideBlank(search("ClientKey"), 0))
		d.AddParameter("@ActiveProjectsOnly", u.OverrideBlank(search("ActiveProjectsOnly"), 0))
		d.AddParameter("@OpenTasksOnly", u.OverrideBlank(search("OpenTasksOnly"), 0))
		d.AddParameter("@OpenToDosOnly", u.OverrideBlank(search("OpenToDosOnly"), 0))
		' @IncludeUnassigned passes 1 as its fallback where every other filter passes 0.
		d.AddParameter("@IncludeUnassigned", u.OverrideBlank(search("IncludeUnassigned"), 1))
		d.AddParameter("@ActivityTypeKey", u.OverrideBlank(search("ActivityTypeKey"), 0))
		d.AddParameter("@OriginatedByUserKey", u.OverrideBlank(search("OriginatedByUserKey"), 0))
		d.AddParameter("@CreatedByUserKey", u.OverrideBlank(search("CreatedByUserKey"), 0))

		dt = d.ExecuteDataTable("sptActivityGetToDoDashboard2")

		Dim dv As New DataView(dt)

		' Without prjViewOtherToDos the user sees only rows assigned to them or unassigned ones.
		' Example: userKey 7 gives the DataView filter "AssignedUserKey = 7 Or
		' ISNULL(AssignedUserKey, 0) = 0"; the filtered view is copied with ToTable before
		' sending.
		If hasRight("prjViewOtherToDos") = False Then
			dv.RowFilter = "AssignedUserKey = " & userKey & " Or ISNULL(AssignedUserKey, 0) = 0"
		End If
		data.Add("activities", dv.ToTable)

		d.AutoCloseConnection = True

		If projectKeyFromProjectBoard = 0 Then
			d.RemoveParameters()
			d.AddParameter("@ProjectKey", u.OverrideBlank(search("ProjectKey"), 0))
			data.Add("project", d.ExecuteDataTable("sptProjectGetByKeyForToDoBoard"))
		End If

		Return setResponse()
	End Function


	''' <summary>
	''' Returns the current user's timers from sptTimerGetList as "table"; there is no rights check
	''' beyond initRequest.
	''' </summary>
	Function loadTimers(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		d.RemoveParameters()
		d.AddParameter("@UserKey", userKey)

		addTable(d.ExecuteDataTable("sptTimerGetList"), "table")

		Return setResponse()
	End Function


	''' <summary>
	''' Edits the text of a comment (reply) on a to-do. The stored reply row supplies both the
	''' author key used in the permission check and the old text written to the log, so it is read
	''' before sptActivityUpdateReply runs.
	''' </summary>
	Function updateToDoReply(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Dim objToDo As ASObject = parms("todo")
		Dim drReply As DataRow = Nothing
		If u.OverrideBlank(objToDo("ProjectKey"), 0) > 0 Then
			If checkAccess("tProject", objToDo("ProjectKey")) = False Then Return setResponseAccessDenied()
		End If
		Dim fun As New GALTEVIO.Framework.DBSession
		fun.Load("user", userKey)


		Dim activityKey As Long = u.OverrideBlank(objToDo("ActivityKey"), 0)
		Dim projectKey As Long = u.OverrideBlank(objToDo("ProjectKey"), 0)

		If activityKey > 0 Then
			d.RemoveParameters()
			d.AddParameter("@ActivityKey", activityKey)
			drReply = d.ExecuteDataRow("sptActivityGet")

		End If


		' Only an admin or the user recorded in AddedByKey may change the comment; everyone else
		' gets access denied.
		If Not f.UserIsAdmin(userKey) And userKey <> drReply("AddedByKey") Then Return setResponseAccessDenied()

		d.RemoveParameters()
		d.AddParameter("@ActivityKey", activityKey)
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@Notes", u.DBValue(objToDo("Notes")))

		d.ExecNonQuery("sptActivityUpdateReply")

		' Logs both old and new text. Example: notes "ok" replacing "draft" gives: To Do Comment
		' was changed To "ok" from "draft". The project key comes from the request, not from the
		' stored row.
		f.LogEvent(userKey, "Activity", activityKey, "To Do Comment Changed", projectKey, "To Do Comment was changed To """ & u.OverrideBlank(objToDo("Notes"), "") & """ from """ & u.OverrideBlank(drReply("Notes"), "None") & """", u.OverrideBlank(objToDo("ActivityID")), "", 0)

		toDoUpdatedRTN(companyKey, userKey, activityKey, projectKey)
		Return setResponse()

	End Function

	''' <summary>
	''' Deletes a comment on a to-do with the same admin-or-author rule as updateToDoReply. The
	''' stored row is read first so its notes can still be logged after sptActivityDeleteToDoReply
	''' has run; attachments under tActivity are removed afterwards and the board is notified with
	''' the request's project key.
	''' </summary>
	Function deleteToDoReply(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Dim objToDo As ASObject = parms("todo")
		Dim drReply As DataRow = Nothing
		If u.OverrideBlank(objToDo("ProjectKey"), 0) > 0 Then
			If checkAccess("tProject", objToDo("ProjectKey")) = False Then Return setResponseAccessDenied()
		End If
		Dim fun As New GALTEVIO.Framework.DBSession
		fun.Load("user", userKey)


		Dim activityKey As Long = u.OverrideBlank(objToDo("ActivityKey"), 0)

		If activityKey > 0 Then
			d.RemoveParameters()
			d.AddParameter("@ActivityKey", activityKey)
			drReply = d.ExecuteDataRow("sptActivityGet")

		End If


		If Not f.UserIsAdmin(userKey) And userKey <> drReply("AddedByKey") Then Return setResponseAccessDenied()
		d.RemoveParameters()
		d.AddParameter("@ActivityKey", activityKey)

		d.ExecNonQuery("sptActivityDeleteToDoReply")

		f.LogEvent(userKey, "Activity", activityKey, "To Do Comment Deleted", objToDo("ProjectKey"), "To Do comment deleted """ & drReply("Notes") & """", "", "", 0)
		f.DeleteAttachments("tActivity", activityKey, companyKey, userKey)

		toDoUpdatedRTN(companyKey, userKey, activityKey, objToDo("ProjectKey"))


		Return setResponse()

	End Function


	''' <summary>
	''' Sets a to-do's status. The row is read before and after sptActivityUpdateStatus so the log
	''' uses the status names stored in the database rather than names sent by the client.
	''' </summary>
	Function updateToDoStatus(ByVal request As ASObject) As ASObject

		If initRequest(request) = False Then Return response

		Dim fun As New GALTEVIO.Framework.DBSession
		fun.Load("user", userKey)

		Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0)
		Dim activityStatusKey As Long = u.OverrideBlank(parms("ActivityStatusKey"), 0)
		Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)

		Dim drActivityOld As DataRow = Nothing
		Dim drActivityNew As DataRow = Nothing

		' Requires prjEditToDos and canEditToDo for the key; this check runs before any row is
		' read.
		If hasRight("prjEditToDos") = False OrElse Not canEditToDo(activityKey) Then Return setResponseAccessDenied()

		If activityKey > 0 Then
			d.RemoveParameters()
			d.AddParameter("@ActivityKey", activityKey)
			drActivityOld = d.ExecuteDataRow("sptActivityGet")
		End If

		d.RemoveParameters()
		d.AddParameter("@ActivityKey", activityKey)
		d.AddParameter("@ActivityStatusKey", activityStatusKey)
		d.AddParameter("@UserKey", userKey)
		d.ExecNonQuery("sptActivityUpdateStatus")

		If activityKey > 0 Then
			d.RemoveParameters()
			d.AddParameter("@ActivityKey", activityKey)
			drActivityNew = d.ExecuteDataRow("sptActivityGet")
		End If


		' Example: changing "Open" to "Done" logs "Status was changed To Done from Open" under the
		' activity ID from the re-read row.
		f.LogEvent(userKey, "Activity", activityKey, "Status Changed", projectKey, "Status was changed To " & u.OverrideBlank(drActivityNew("StatusName"), "") & " from " & u.OverrideBlank(drActivityOld("StatusName"), "None"), u.OverrideBlank(drActivityNew("ActivityID")), "", 0)

		toDoUpdatedRTN(companyKey, userKey, activityKey, projectKey)

		Return setResponse()

	End Function

	''' <summary>
	''' Applies one set of grid edits to many to-dos. selectedKeys receive the common field changes,
	''' validUpdateProjectKeys the project change and validTaskChangeKeys the task change; each list
	''' passes through cleanKeyList first. Each options flag turns on one part, and data reports
	''' which parts ran plus any new custom field keys.
	''' </summary>
	Function updateFromGridMultiple(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Dim columns As String = parms("columns")
		Dim selectedKeys As String = cleanKeyList(parms("selectedKeys"))
		Dim options As ASObject = parms("options")
		Dim validUpdateProjectKeys As String = cleanKeyList(parms("validUpdateProjectKeys"))
		Dim validTaskChangeKeys As String = cleanKeyList(parms("validTaskChangeKeys"))

		Dim cfFields As String = ""
		Dim hasCustomFields As Boolean = False



		Dim uCustomFields As Array = parms("updateCFRows")

		Dim keyMapList As New ArrayList

		Dim updateCommon As Boolean = False
		Dim updateTasks As Boolean = False
		Dim updateProjects As Boolean = False
		Dim updateCustomFields As Boolean = False
		Dim sendNotification As Boolean = u.OverrideBlank(parms("sendNotification"), False)
		Dim removeTasks As Boolean = u.OverrideBlank(parms("removeTasks"), False)
		Dim logStatusChange As Boolean = False
		Dim setToDoCompleted As Boolean = False
		Dim markedCompleted As Boolean = False

		If hasRight("prjEditToDos") = False Then Return setResponseAccessDenied()
		If options("changeProject") AndAlso u.OverrideBlank(options("ProjectKey"), 0) > 0 AndAlso checkAccess("tProject", options("ProjectKey")) = False Then Return setResponseAccessDenied()
		' Every key from all three lists is checked with canEditToDo before anything is written;
		' one failure denies the whole request. Joining empty lists leaves empty parts, for
		' example "4,5,,", which the Length test skips.
		For Each activityKey As String In (selectedKeys & "," & validUpdateProjectKeys & "," & validTaskChangeKeys).Split(","c)
			If activityKey.Length > 0 AndAlso Not canEditToDo(CLng(activityKey)) Then Return setResponseAccessDenied()
		Next

		If options("HasCF") Then
			hasCustomFields = True
		End If

		' cfFields gathers "column = value" pairs; each block adds ", " only when text is already
		' there, so changing description and due date gives "Notes = ..., ActivityDate = ...".
		If options("changeDescription") Then
			If cfFields.Length > 0 Then cfFields &= ", "
			cfFields &= "Notes = " & u.SQLValue(options("Notes"))
		End If

		If options("changeStatus") Then
			logStatusChange = True
			If cfFields.Length > 0 Then cfFields &= ", "
			Dim activityStatusKey As Long = u.OverrideBlank(options("ActivityStatusKey"), 0)
			' A status flagged IsCompleted also sets Completed = 1 when the Completed option is
			' not being changed. Example: choosing a completed status alone marks the rows
			' completed and returns setToDoCompleted True; if changeCompleted is also set, the
			' Completed block below decides instead.
			Dim drActivityStatus As DataRow = f.GetActivityStatusRow(activityStatusKey)
			'check if the status selected is a completed status and the options for change completed is not true
			If u.OverrideBlank(drActivityStatus("IsCompleted"), 0) = 1 And u.OverrideBlank(options("changeCompleted"), 0) = 0 Then
				setToDoCompleted = True
				markedCompleted = True
				cfFields &= "ActivityStatusKey = " & u.SQLValue(options("ActivityStatusKey")) & ", Completed = 1 "
			Else
				cfFields &= "ActivityStatusKey = " & u.SQLValue(options("ActivityStatusKey"))
			End If
		End If

		If options("changeDueDate") Then
			If cfFields.Length > 0 Then cfFields &= ", "
			cfFields &= "ActivityDate = " & u.SQLValue(options("ActivityDate"))
		End If


		If options("changeAssignedTo") Then
			If cfFields.Length > 0 Then cfFields &= ", "
			cfFields &= "AssignedUserKey = " & u.SQLValue(options("AssignedUserKey"))
		End If


		If options("changeActivityType") Then
			If cfFields.Length > 0 Then cfFields &= ", "
			cfFields &= "ActivityTypeKey = " & u.SQLValue(options("ActivityTypeKey"))
		End If

		If options("changeCompleted") Then
			If cfFields.Length > 0 Then cfFields &= ", "
			' markedCompleted also turns on here, which chooses the "completed" notification
			' below; Completed = 0 leaves it as it was.
			If u.OverrideBlank(options("Completed"), 0) = 1 Then
				If markedCompleted = False Then markedCompleted = True
				cfFields &= "Completed = 1"
			Else
				cfFields &= "Completed = 0"
			End If

		End If


		If cfFields.Length > 0 Then
			d.RemoveParameters()

			' One UPDATE covers all selected rows, and updatedStandards reports that it ran.
			d.ExecNonQuery(CommandType.Text, "Update tActivity Set " & cfFields & " Where ActivityKey In (" & selectedKeys & ")", True)
			updateCommon = True

			If sendNotification Then
				Dim am As New Framework.CommonObjects.ActivityCore
				am.userKey = userKey
				am.companyKey = companyKey
				Dim aKeys As Array = selectedKeys.Split(",")

				' Each selected key gets its own notification: "completed" when either path marked
				' the rows complete, otherwise "updated". The changeAssignedTo option is passed as
				' changeAssigned, which switches the subject prefix to "Assignment on To Do".
				For Each activityKey As Long In aKeys
					If markedCompleted Then
						sendEmailNotification(activityKey, "completed", , Nothing, False, , u.OverrideBlank(options("changeAssignedTo"), False))
					Else
						sendEmailNotification(activityKey, "updated", , Nothing, False, , u.OverrideBlank(options("changeAssignedTo"), False))
					End If
				Next
			End If

			'log status changes
			If logStatusChange Then
				Dim msg As String = ""
				Dim drActivity As DataRow
				Dim aKeys As Array = selectedKeys.Split(",")
				For Each activityKey As Long In aKeys
					drActivity = f.GetActivityRow(activityKey)
					If u.OverrideBlank(drActivity("ActivityStatusKey"), 0) > 0 Then
						msg = "Status was changed To " & u.OverrideBlank(drActivity("StatusName"), "") & " from a multiple To Do update."
					Else
						msg = "Status was removed because Of a multiple To Do status update."

					End If
					f.LogEvent(userKey, "Activity", activityKey, "Status Change", u.OverrideBlank(drActivity("ProjectKey"), 0), msg, u.OverrideBlank(drActivity("ActivityID")), "", 0)
					toDoUpdatedRTN(companyKey, userKey, activityKey, u.OverrideBlank(drActivity("ProjectKey"), 0))
				Next
			End If
		End If

		data("setToDoCompleted") = setToDoCompleted

		'***************** TASK OR PROJECT CHANGE ********************************************************
		Dim taskProjectSQL As String = ""

		'Select response based on what they selected 
		If options("changeProject") Then

			If taskProjectSQL.Length > 0 Then taskProjectSQL &= ", "
			'when we switch projects we should now remove the task.  
			If u.OverrideBlank(options("changeTask"), 0) = 0 And removeTasks Then
				taskProjectSQL = "ProjectKey = " & u.SQLValue(options("ProjectKey")) & ", TaskKey = null "
				data("removedTasks") = True
			Else
				taskProjectSQL = "ProjectKey = " & u.SQLValue(options("ProjectKey"))
				data("removedTasks") = False
			End If
			Dim projectData As ASObject = u.getASObjectFromDataRow(f.GetProjectRow(u.OverrideBlank(options("ProjectKey"), 0)))
			data("projectData") = projectData
		End If

		If taskProjectSQL.Length > 0 Then
			d.RemoveParameters()

			' Applies only to the keys the client listed in validUpdateProjectKeys, not to every
			' selected key.
			d.ExecNonQuery(CommandType.Text, "Update tActivity Set " & taskProjectSQL & " Where ActivityKey In (" & validUpdateProjectKeys & ")", True)
			updateProjects = True
		End If

		Dim taskSQL As String = ""
		If options("changeTask") Then

			If taskSQL.Length > 0 Then taskSQL &= ", "
			' The chosen task's row is sent back as taskData, and the update below touches only
			' validTaskChangeKeys.
			taskSQL &= "TaskKey = " & u.SQLValue(options("TaskKey"))
			Dim taskData As ASObject = u.getASObjectFromDataRow(f.GetTaskRow(u.OverrideBlank(options("TaskKey"), 0)))
			data("taskData") = taskData
		End If

		If taskSQL.Length > 0 Then
			d.RemoveParameters()

			d.ExecNonQuery(CommandType.Text, "Update tActivity Set " & taskSQL & " Where ActivityKey In (" & validTaskChangeKeys & ")", True)
			updateTasks = True
		End If


		'CF updates
		If hasCustomFields Then
			Dim cfm As New GALTEVIO.Framework.CFManager
			' Each entry of updateCFRows names its ActivityKey, FieldSetKey and CustomFieldKey. A
			' FieldSetKey of 0 falls back to the company's Activity field set. The key returned by
			' updateMergedCustomFields is paired with the activity in keyMap.
			For Each uCustomField As ASObject In uCustomFields
				Dim useFieldSetKey As Long = u.OverrideNull(uCustomField("FieldSetKey"), 0)
				If useFieldSetKey = 0 Then
					useFieldSetKey = cfm.getFieldSetKey("Activity", companyKey)
				End If

				Dim existingCF As ASObject = cfm.loadCF(useFieldSetKey, u.OverrideNull(uCustomField("CustomFieldKey"), 0), False, userKey)
				Dim customFieldKey As Long = cfm.updateMergedCustomFields(existingCF, "Activity", uCustomField, userKey, columns, "Activity")

				Dim objKeyMap As New ASObject
				objKeyMap("ActivityKey") = uCustomField("ActivityKey")
				objKeyMap("CustomFieldKey") = customFieldKey
				keyMapList.Add(objKeyMap)
			Next
			updateCustomFields = True
		End If
		data("keyMap") = keyMapList.ToArray
		data("updatedStandards") = updateCommon
		data("updatedTasks") = updateTasks
		data("updatedProjects") = updateProjects
		data("updatedCFs") = updateCustomFields

		Return setResponse()
	End Function

	''' <summary>
	''' Rebuilds a comma key list from only the parts that parse as Long, trimming each part.
	''' Example: " 12, x,7," becomes "12,7"; Nothing or an empty string gives "". The result is what
	''' the multi-update SQL in updateFromGridMultiple uses.
	''' </summary>
	Private Shared Function cleanKeyList(ByVal keys As String) As String
		Dim keyList As New List(Of String)
		Dim key As Long
		For Each part As String In If(keys, "").Split(","c)
			If Long.TryParse(part.Trim, key) Then keyList.Add(key.ToString)
		Next
		Return String.Join(",", keyList)
	End Function

	''' <summary>
	''' Applies one options object to several to-dos by building a request per to-do and calling
	''' updateToDoDetails for it, so each one gets that method's access checks, logging and
	''' notifications.
	''' </summary>
	Function updateMultiple(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Try

			Dim todos As Array = parms("todo")
			Dim options As ASObject = parms("options")
			Dim keys As Array = parms("keys").ToString.Split(",")

			Dim rro As New RemoteObjectRequest(companyKey, userKey)
			Dim response As ASObject = Nothing


			For i As Integer = 0 To keys.Length - 1
				Dim key As Object = keys(i)
				For projLoop As Integer = 0 To todos.Length - 1
					If todos(projLoop)("ActivityKey") <> key Then Continue For
					rro.clearParams()
					rro("parameters")("todo") = todos(projLoop)
					If u.OverrideBlank(options("changeProject"), False) Then
						rro("parameters")("todo")("ProjectKey") = u.OverrideBlank(options("ProjectKey"))
						rro("parameters")("todo")("TaskKey") = u.OverrideBlank(options("TaskKey"))
					End If

					If u.OverrideBlank(options("changeDueDate"), False) Then rro("parameters")("todo")("ActivityDate") = u.OverrideBlank(options("ActivityDate"))

					' The current status name is taken before any override, so updateToDoDetails
					' can log the change as old to new.
					rro("parameters")("currentToDoStatusName") = rro("parameters")("todo")("StatusName")
					rro("parameters")("todoStatusChanged") = u.OverrideBlank(options("changeStatus"), False)
					If u.OverrideBlank(options("changeStatus"), False) Then
						rro("parameters")("todo")("StatusName") = u.OverrideBlank(options("StatusName"), "")
						rro("parameters")("todo")("ActivityStatusKey") = u.OverrideBlank(options("ActivityStatusKey"), "")
					End If
					' updateToDoDetails reports AssignedToName as NewAssignedName, so it is seeded
					' from AssignedUserName and replaced only when the assignee changes.
					rro("parameters")("todo")("AssignedToName") = rro("parameters")("todo")("AssignedUserName")
					rro("parameters")("assignedUserChange") = u.OverrideBlank(options("changeAssignedTo"), False)
					If u.OverrideBlank(options("changeAssignedTo"), False) Then
						rro("parameters")("todo")("AssignedUserKey") = u.OverrideBlank(options("AssignedUserKey"))
						rro("parameters")("todo")("AssignedToName") = u.OverrideBlank(options("AssignedUserName"))
					End If

					If u.OverrideBlank(options("changeActivityType"), False) Then rro("parameters")("todo")("ActivityTypeKey") = u.OverrideBlank(options("ActivityTypeKey"))

					If u.OverrideBlank(options("changeCompleted"), False) Then rro("parameters")("todo")("Completed") = u.OverrideBlank(options("Completed"))

					rro("parameters")("sendNotification") = u.OverrideBlank(options("SendNotification"), False)

					' response holds only the result of the last call; earlier results are
					' replaced.
					response = updateToDoDetails(rro)
					Debug.Print("Stop")

				Next


			Next

		Catch ex As Exception
			' An exception stops the remaining keys and is added as a row error; to-dos already
			' processed stay saved.
			appendError(ex.Message, "row")
		End Try


		setEndTime()
		Return response
	End Function

	''' <summary>The to-do is the company's, its activity and project pass checkAccess, and another user's needs prjEditOtherToDos.</summary>
	Private Function canEditToDo(ByVal activityKey As Long) As Boolean
		Dim drActivity As DataRow = f.GetActivityRow(activityKey)
		If drActivity Is Nothing OrElse u.OverrideNull(drActivity("CompanyKey"), 0) <> companyKey OrElse checkAccess("tActivity", activityKey) = False Then Return False
		If u.OverrideNull(drActivity("ProjectKey"), 0) > 0 AndAlso checkAccess("tProject", drActivity("ProjectKey")) = False Then Return False
		' Example: a to-do assigned to user 9 and originated by user 4 can be edited by 9, by 4,
		' or by anyone holding prjEditOtherToDos; an unassigned one (key 0) by anyone who passed
		' the checks above.
		Dim assignedUserKey As Long = u.OverrideNull(drActivity("AssignedUserKey"), 0)
		Return assignedUserKey = 0 OrElse assignedUserKey = userKey OrElse u.OverrideNull(drActivity("OriginatorUserKey"), 0) = userKey OrElse hasRight("prjEditOtherToDos")
	End Function

	Function updateMultipleToDoReassign(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Dim assignAddedUser As Boolean = False
		Dim todos As ASObject = parms("todos")
		Dim options As ASObject = parms("options")
		Dim viewUpdate As Boolean = u.OverrideBlank(parms("viewUpdate"), False)
		Dim sendNotification As Boolean = False
		Dim emailList As Array = parms("emailList")

		Dim oActivity As New ASObject

		Dim assignedUserKey As Long
		Dim activityStatusKey As Long

		If hasRight("prjEditToDos") = False Then Return setResponseAccessDenied()
		If options("changeProject") AndAlso u.OverrideBlank(options("ProjectKey"), 0) > 0 AndAlso checkAccess("tProject", options("ProjectKey")) = False Then Return setResponseAccessDenied()
		If Not canEditToDo(u.OverrideBlank(todos("ActivityKey"), 0)) Then Return setResponseAccessDenied()

		If options("changeStatus") Then activityStatusKey = u.OverrideBlank(options("ActivityStatusKey"), 0)


		If options("changeAssignedTo") Then
			assignedUserKey = u.OverrideBlank(options("AssignedUserKey"), 0)
			assignAddedUser = True
		End If


		' The stored activity row, not the client object, is the base for the update, so only the
		' fields set below change.
		oActivity = getASObjectFromDataRow(f.GetActivityRow(todos("ActivityKey")))

		If options("changeCompleted") Then
			' Completed is compared as the strings "1" and "0"; "1" also stamps today's date as
			' DateCompleted and "0" clears it.
			If options("Completed") = "1" Then
				oActivity("Completed") = 1
				oActivity("DateCompleted") = Now.ToShortDateString
			End If
			If options("Completed") = "0" Then
				oActivity("Completed") = 0
				oActivity("DateCompleted") = DBNull.Value
			End If
		End If

		If options("changeProject") Then
			' The project changes only when both a project and a task key are given; a project
			' alone is ignored.
			If u.OverrideBlank(options("ProjectKey"), 0) > 0 And u.OverrideBlank(options("TaskKey"), 0) > 0 Then
				oActivity("ProjectKey") = options("ProjectKey")
				oActivity("TaskKey") = options("TaskKey")
			End If
		End If

		If options("SendNotification") Then
			sendNotification = True
		Else
			sendNotification = False
		End If

		' assignAddedUser goes in as replaceOldUser, so a reassignment also swaps the subscriber
		' entry from the old assigned user to the new one.
		updateMultiToDos(oActivity, sendNotification, assignedUserKey, activityStatusKey, assignAddedUser, emailList)
		Return response

	End Function

	Function updateEDI(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response


		Dim a As New MELVOTRO.Modules.CM.Address

		Dim rre As New RemoteObjectRequest(companyKey, userKey)

		rre.clearParams()
		rre.addParam("todo", parms("todo"))
		rre.addParam("fromClient", False)

		If IsNothing(parms("todo")("emailList")) = False Then
			rre.addParam("emailList", parms("todo")("emailList"))
		End If


		If u.OverrideBlank(parms("todo")("ActivityKey"), 0) = 0 Then
			response = addToDo(rre)
		Else
			response = updateToDoDetails(rre)
		End If

		Return response


	End Function
	''' <summary>
	''' Older save path for an activity with task-completion handling. Here fun is a Functions
	''' instance and f is a local DBSession that hides the class member of the same name within this
	''' method.
	''' </summary>
	Public Overrides Function update(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Dim fun As New GALTEVIO.Framework.Functions
		Dim f As New GALTEVIO.Framework.DBSession
		f.Load("user", userKey)

		Dim scheduleMode As Boolean = u.OverrideBlank(parms("scheduleMode"), False)
		Dim a As ASObject = parms("activity")

		Dim taskCompleted As Integer = u.OverrideBlank(a("TaskCompleted"), 0)

		Dim markedCompleted As Integer = u.OverrideBlank(a("MarkedCompleted"), 0)

		Dim projectKey As Long = u.OverrideBlank(a("ProjectKey"), 0)
		Dim taskKey As Long = u.OverrideBlank(a("TaskKey"), 0)

		Dim currentAssignedUserKey As Long = u.OverrideBlank(a("AssignedUserKey"), 0)

		Dim adding As Boolean = False
		Dim projectNumber As String = ""

		' An ActivityKey of 0 means a new to-do; adding decides whether an "Added" event is logged
		' after the save.
		If u.OverrideBlank(a("ActivityKey"), 0) = 0 Then
			adding = True
		End If


		If projectKey > 0 Then projectNumber = fun.GetProjectNumber(projectKey)

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@ActivityKey", u.OverrideBlank(a("ActivityKey"), 0))
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@ProjectKey", u.DBValue(projectKey, 0))
		d.AddParameter("@TaskKey", u.DBValue(taskKey, 0))
		d.AddParameter("@AssignedUserKey", u.DBValue(currentAssignedUserKey, 0))
		d.AddParameter("@Subject", u.DBValue(u.OverrideBlank(a("Subject"))))
		d.AddParameter("@Notes", u.DBValue(u.OverrideBlank(a("Notes"))))


		d.AddParameter("@ActivityDate", u.DBDateValue(a("ActivityDate"), False))
		d.AddParameter("@Completed", u.OverrideBlank(a("Completed"), 0))
		d.AddParameter("@TaskCompleted", taskCompleted)
		d.AddParameter("@RootActivityKey", u.OverrideBlank(a("RootActivityKey"), 0))
		d.AddParameter("@ActivityTypeKey", u.OverrideBlank(a("ActivityTypeKey"), 0))
		d.AddParameter("@VisibleToClient", u.OverrideBlank(a("VisibleToClient"), 0))

		d.ExecNonQuery("sptActivityUpdateToDo")
		' The procedure's return value is used as the activity key for logging, the real-time
		' message and response.ActivityKey.
		Dim newActivityKey As Long = d.ReturnValue

		If adding = True Then
			If taskKey > 0 Then
				fun.LogEvent(userKey, "Activity", newActivityKey, "ToDo Added", projectKey, "To Do added Subject """ & u.OverrideBlank(a("Subject")) & """", projectNumber, "", 0)
			Else
				fun.LogEvent(userKey, "Activity", newActivityKey, "Project ToDo Added", projectKey, "To Do added Subject """ & u.OverrideBlank(a("Subject")) & """", projectNumber, "", 0)
			End If

		End If

		If markedCompleted = 1 Then
			If taskKey > 0 Then
				fun.LogEvent(userKey, "Activity", newActivityKey, "ToDo Completed", projectKey, "To Do Completed Subject """ & u.OverrideBlank(a("Subject")) & """", projectNumber, "", 0)
			Else
				fun.LogEvent(userKey, "Activity", newActivityKey, "Project ToDo Completed", projectKey, "Project To Do Completed Subject """ & u.OverrideBlank(a("Subject")) & """", projectNumber, "", 0)
			End If
		End If

		toDoUpdatedRTN(companyKey, userKey, newActivityKey, projectKey)

		response("ActivityKey") = newActivityKey

		If taskKey > 0 Then
			' A completed task reschedules the project and sends task change notifications.
			' Otherwise, outside schedule mode, an assignee not yet on the task is added through
			' sptTaskUserUpdate with 0 hours and the project is rescheduled. Example: task 5
			' assigned to user 9 with no tTaskUser row for 9 gets one.
			If taskCompleted <> 0 Then
				fun.RescheduleProject(projectKey, userKey, automationList)
				Dim s As New Projects.Schedule
				s.sendTaskChangeNotifications(taskKey, automationList, companyKey, userKey)
			Else
				If scheduleMode = False And currentAssignedUserKey > 0 Then
					Dim dr As DataRow
					dr = d.ExecuteDataRow(CommandType.Text, "Select * FROM tTaskUser (nolock) WHERE TaskKey = " & taskKey & " And UserKey = " & currentAssignedUserKey)
					If dr Is Nothing Then
						d.RemoveParameters()
						d.AddParameter("TaskUserKey", 0)
						d.AddParameter("UserKey", currentAssignedUserKey)
						d.AddParameter("TaskKey", taskKey)
						d.AddParameter("ServiceKey", DBNull.Value)
						d.AddParameter("Hours", 0)
						d.AddParameter("PercComp", 0)
						d.AddParameter("ActStart", DBNull.Value)
						d.AddParameter("ActComplete", DBNull.Value)
						d.AddParameter("ReviewedByTraffic", 0)
						d.AddParameter("LoggedUserKey", userKey)
						d.ExecNonQuery("sptTaskUserUpdate")
						fun.RescheduleProject(projectKey, userKey, automationList)
					End If
				End If
			End If
		End If

		Dim emailTo As Array = parms("emailTo")

		' #UserKeys is a session temp table, so the connection is kept open until
		' sptActivityEmailUpdateFromToDo has run over it. Inside the loop the local userKey hides
		' the class field and holds each recipient.
		If emailTo IsNot Nothing Then
			d.AutoCloseConnection = False

			Dim sqlUserKeys As String = "CREATE TABLE #UserKeys (UserKey int NULL)"
			d.RemoveParameters()

			d.ExecNonQuery(CommandType.Text, sqlUserKeys, True)
			If emailTo.Length > 0 Then
				Dim oEmailTo As ASObject
				Dim userKey As Long
				For i As Integer = 0 To emailTo.Length - 1
					oEmailTo = emailTo(i)
					userKey = u.OverrideBlank(oEmailTo("UserKey"), 0)
					If userKey > 0 Then
						sqlUserKeys = "INSERT #UserKeys (UserKey) VALUES (" & userKey & ")"
						d.ExecNonQuery(CommandType.Text, sqlUserKeys, True)

					End If
				Next
			End If

			d.RemoveParameters()
			d.AddParameter("@ActivityKey", newActivityKey)

			d.ExecNonQuery("sptActivityEmailUpdateFromToDo")

			d.AutoCloseConnection = True
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Deletes a to-do after rights checks. The log entry and real-time message are sent before the
	''' row goes; links are read first so updateLatestByLinks can run once the activity is deleted.
	''' </summary>
	Public Overrides Function delete(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Dim fun As New GALTEVIO.Framework.Functions
		Dim f As New GALTEVIO.Framework.DBSession
		f.Load("user", userKey)


		' canDeleteActivities is set from the user right prjDeleteToDos; without it the response
		' carries deleted False and nothing else happens.
		canDeleteActivities = fun.GetUserRight(userKey, "prjDeleteToDos")

		If canDeleteActivities = True Then
			Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0)
			Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)
			Dim taskKey As Long = u.OverrideBlank(parms("TaskKey"), 0)

			Dim projectNumber As String = Nothing
			Dim todoSubject As String = Nothing

			If activityKey > 0 Then
				Dim drActivity As DataRow = fun.GetActivityRow(activityKey)
				If drActivity Is Nothing Then
					Return setResponse()
				End If

				todoSubject = u.OverrideNull(drActivity("Subject"))

				' On the originator's, assignee's or an unassigned to-do only prjDeleteToDos is
				' needed (error "-600" without it); on anyone else's prjEditOtherToDos is needed
				' as well (error "-601"). A missing row ends the call with no data.
				If u.OverrideBlank(drActivity("OriginatorUserKey"), -1) = userKey Or u.OverrideBlank(drActivity("AssignedUserKey"), -1) = userKey Or u.OverrideBlank(drActivity("AssignedUserKey"), -1) = 0 Then
					If hasRight("prjDeleteToDos") = False Then
						appendError("-600", "row")
						Return setResponse()
					End If
				Else
					If hasRight("prjDeleteToDos") = False Or hasRight("prjEditOtherToDos") = False Then
						appendError("-601", "row")
						Return setResponse()
					End If
				End If


			End If

			If projectKey > 0 Then
				projectNumber = fun.GetProjectNumber(projectKey)
			End If

			If taskKey > 0 Then
				fun.LogEvent(userKey, "Activity", activityKey, "Deleted ToDo", projectKey, "To Do deleted Subject """ & todoSubject & """", projectNumber, "", 0)
			Else
				fun.LogEvent(userKey, "Activity", activityKey, "Deleted Project ToDo", projectKey, "Project To Do deleted Subject """ & todoSubject & """", projectNumber, "", 0)
			End If

			toDoUpdatedRTN(companyKey, userKey, activityKey, projectKey)


			d.RemoveParameters()
			d.AddParameter("@ActivityKey", activityKey)
			Dim links As DataTable = d.ExecuteDataTable("sptActivityGetLinks")

			d.RemoveParameters()
			d.AddParameter("@ActivityKey", activityKey)

			d.ExecNonQuery("sptActivityDelete")
			fun.DeleteAttachments("tActivity", activityKey, companyKey, userKey)
			updateLatestByLinks(links)
			data.Add("deleted", True)

		Else
			data.Add("deleted", False)
		End If

		setEndTime()
		Return response
	End Function

	''' <summary>
	''' Copies a to-do with sptActivityToDoCopy after checking prjEditToDos, that the row belongs to
	''' the company and, when it has a project, project access.
	''' </summary>
	Public Function duplicate(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0)

		If hasRight("prjEditToDos") = False Then Return setResponseAccessDenied()

		Dim drActivity As DataRow = f.GetActivityRow(activityKey)
		If drActivity Is Nothing OrElse u.OverrideBlank(drActivity("CompanyKey"), 0) <> companyKey Then Return setResponseAccessDenied()


		Dim projectKey As Long = u.OverrideBlank(drActivity("ProjectKey"), 0)
		If projectKey > 0 Then
			If checkAccess("tProject", projectKey) = False Then Return setResponseAccessDenied()
		End If

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@ActivityKey", activityKey)
		d.ExecNonQuery("sptActivityToDoCopy")

		' A return value of 0 or less means no copy was made and is reported as error -1;
		' otherwise the new key is returned and announced with the source's project key.
		If d.ReturnValue <= 0 Then
			appendError(-1, "row")
			Return setResponse()
		Else
			data("ActivityKey") = d.ReturnValue
			toDoUpdatedRTN(companyKey, userKey, d.ReturnValue, projectKey)
		End If


		Return setResponse()
	End Function

	''' <summary>
	''' Supplies defaults for a new to-do form: default type and status, the current user's company
	''' fields, the task, project or deliverable context, subscribers and an empty custom field set.
	''' </summary>
	Public Function getToDoDefaults(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		packageSetup(data, , , "DefaultToDoTypeKey,DefaultToDoTypeName,DefaultToDoStatusKey,DefaultToDoStatusName,UseStatusOnToDo,RequireTaskOnTodo,UseTypeOnToDo,UseToDoOnDeliverables,DefaultActivityTypeKey,DefaultActivityTypeName")


		Dim defaultActivityStatusKey As Long = u.OverrideBlank(data("init")("prefs")("DefaultToDoStatusKey"), 0)
		Dim defaultActivityTypeKey As Long = u.OverrideBlank(data("init")("prefs")("DefaultToDoTypeKey"), 0)
		Dim defaultActivityTypeKey2 As Long = u.OverrideBlank(data("init")("prefs")("DefaultActivityTypeKey"), 0)
		Dim useStatus As Long = u.OverrideBlank(data("init")("prefs")("UseStatusOnToDo"), 0)
		Dim reviewDeliverableKey As Long = u.OverrideBlank(parms("ReviewDeliverableKey"), 0)
		Dim taskKey As Long = u.OverrideBlank(parms("TaskKey"), 0)
		Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)

		Dim hasAssigned As Boolean = False

		Dim userRow As DataRow = f.GetUserRow(userKey)
		Dim ou As New ASObject
		ou("CompanyKey") = userRow("CompanyKey")
		ou("GLCompanyKey") = userRow("GLCompanyKey")
		ou("GLCompanyID") = userRow("GLCompanyID")
		ou("GLCompanyName") = userRow("GLCompanyName")

		data.Add("currentUser", ou)

		' Type fallback order is DefaultToDoTypeKey, then DefaultActivityTypeKey, then none.
		' Example: 0 and 7 give type 7 with its TypeName; 0 and 0 give key 0 and an empty name.
		If defaultActivityTypeKey = 0 Then
			If defaultActivityTypeKey2 = 0 Then
				data("DefaultToDoTypeKey") = 0
				data("DefaultToDoTypeName") = ""
			Else
				data("DefaultToDoTypeKey") = defaultActivityTypeKey2
				data("DefaultToDoTypeName") = f.GetActivityTypeRow(defaultActivityTypeKey2)("TypeName")
			End If
		Else
			data("DefaultToDoTypeKey") = defaultActivityTypeKey
			data("DefaultToDoTypeName") = f.GetActivityTypeRow(defaultActivityTypeKey)("TypeName")
		End If

		' With statuses on, Completed follows the default status row; ActivityStatusKey and
		' ActivityStatusName are echoed from the request, not taken from the preference.
		If useStatus = 1 Then
			If defaultActivityStatusKey > 0 Then
				Dim activityStatusRow As DataRow = f.GetActivityStatusRow(defaultActivityStatusKey)
				data("Completed") = u.OverrideBlank(activityStatusRow("Completed"), 0)
			Else
				data("Completed") = 0
			End If
			data("ActivityStatusKey") = u.OverrideBlank(parms("ActivityStatusKey"))
			data("ActivityStatusName") = u.OverrideBlank(parms("ActivityStatusName"))
		Else
			data("Completed") = 0

		End If


		' Context priority is deliverable, then task, then project. Deliverable and task contexts
		' also report HasAssigned, True when sptTaskUserGetListForTask returns any row.
		If reviewDeliverableKey > 0 Then
			Dim dr As DataRow
			d.RemoveParameters()
			d.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
			dr = d.ExecuteDataRow("sptReviewDeliverableGet")
			If dr IsNot Nothing Then
				data("ReviewDeliverableKey") = reviewDeliverableKey
				data("DeliverableName") = u.OverrideNull(dr("DeliverableName"))
				data("ProjectKey") = u.OverrideNull(dr("ProjectKey"), 0)
				data("ProjectNumber") = u.OverrideNull(dr("ProjectNumber"))
				data("ProjectName") = u.OverrideNull(dr("ProjectName"))
				If u.OverrideNull(dr("TaskKey"), 0) > 0 Then
					data("TaskKey") = u.OverrideNull(dr("TaskKey"), 0)
					data("TaskID") = u.OverrideNull(dr("TaskID"))
					data("TaskName") = u.OverrideNull(dr("TaskName"))

					d.RemoveParameters()
					d.AddParameter("@TaskKey", data("TaskKey"))
					Dim taskUserList As Array = getArrayFromDataTable(d.ExecuteDataTable("sptTaskUserGetListForTask"))

					If taskUserList.Length > 0 Then hasAssigned = True
					data("HasAssigned") = hasAssigned

				End If
			End If
		ElseIf taskKey > 0 Then
			Dim dr As DataRow
			dr = f.GetTaskRow(taskKey)
			If dr IsNot Nothing Then
				data("TaskKey") = taskKey
				data("TaskID") = u.OverrideNull(dr("TaskID"))
				data("TaskName") = u.OverrideNull(dr("TaskName"))
				data("ProjectKey") = dr("ProjectKey")
				data("ProjectNumber") = u.OverrideNull(dr("ProjectNumber"))
				data("ProjectName") = u.OverrideNull(dr("ProjectName"))
				data("ClientKey") = u.OverrideNull(dr("ClientKey"), 0)
				d.RemoveParameters()
				d.AddParameter("@TaskKey", taskKey)
				Dim taskUserList As Array = getArrayFromDataTable(d.ExecuteDataTable("sptTaskUserGetListForTask"))

				If taskUserList.Length > 0 Then hasAssigned = True
				data("HasAssigned") = hasAssigned
			End If
		ElseIf projectKey > 0 Then
			Dim dr As DataRow
			dr = f.GetProjectRow(projectKey)
			If dr IsNot Nothing Then
				data("ProjectKey") = projectKey
				data("ProjectNumber") = u.OverrideNull(dr("ProjectNumber"))
				data("ProjectName") = u.OverrideNull(dr("ProjectName"))
			End If
		End If


		' Subscribers are looked up with the ProjectKey request parameter, not a project found
		' through a deliverable or task above.
		d.RemoveParameters()
		d.AddParameter("@ProjectKey", projectKey)
		d.AddParameter("@Type", "todo")
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@ActiveOnly", 1)
		addTable(d.ExecuteDataTable("sptActivityGetSubscribers"), "emails")


		Dim cfm As New GALTEVIO.Framework.CFManager
		Dim fieldSetKey As Long = cfm.getFieldSetKey("Activity", companyKey)


		' The custom field set for a new to-do rides on the currentUser object.
		data("currentUser")("CF") = cfm.loadCF(fieldSetKey, 0, False, userKey)


		' WebDAV setup runs only on a first load, as in the other form loaders.
		If loaded("loaded") = False Then
			GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Returns the active to-do subscribers for the project named by the lower-case "projectKey"
	''' parameter.
	''' </summary>
	Function getTodoSubscribers(ByVal request As ASObject)

		If initRequest(request) = False Then Return response
		d.RemoveParameters()
		d.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0))
		d.AddParameter("@Type", "todo")
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@ActiveOnly", 1)
		addTable(d.ExecuteDataTable("sptActivityGetSubscribers"), "emails")
		Return setResponse()
	End Function


	'' **************************  ADD NEW TOO *****************************************

	Function addToDo(ByVal request As ASObject) As ASObject
		' Creates one or many to-dos. Modes: fromClient builds the subscriber list from the task's
		' users; multiAdd repeats the add per entry of addToProjects; oneToDoPerLine turns each
		' line of Notes2 into its own to-do. Saving goes through updateMultiToDos and an optional
		' user goes onto the task via assignToTask.
		If initRequest(request, , True) = False Then Return response

		Dim addToProjects As Array = parms("addToProjects")
		Dim multiAdd As Boolean = u.OverrideBlank(parms("multiAdd"), False)
		Dim oneToDoPerLine As Boolean = u.OverrideBlank(parms("oneToDoPerLine"), False)
		Dim todo As ASObject = parms("todo")
		Dim assignedData As ASObject = parms("assignedData")
		Dim taskKey As Long = u.OverrideBlank(todo("TaskKey"), 0)
		Dim projectKey As Long = u.OverrideBlank(todo("ProjectKey"), 0)
		Dim notes As String = u.OverrideBlank(todo("Notes"))
		Dim assignAddedUser As Boolean = False
		Dim unassignedUserKey As Long = 0
		Dim unassignedServiceKey As Long = 0

		Dim fromClient As Boolean = u.OverrideBlank(parms("fromClient"), False)
		Dim updateData As Boolean = True
		Dim sendNotifications As Boolean = u.OverrideBlank(parms("sendNotifications"), True)
		Dim activityKey As Long

		Dim updatedEmailList As Array

		If fromClient = True Then

			' A client request without a project returns an empty result, and one without a task
			' returns an error. Custom fields are not saved on this path.
			If projectKey = 0 Then Return setResponse()
			If taskKey = 0 Then appendError("A Task Must be specified", "row") : Return setResponse()
			updateData = False

			Dim alAddToProjects As New ArrayList
			Dim oAdd As ASObject
			Dim hasAccountManager As Boolean = True
			Dim dr As DataRow

			dr = f.GetProjectRow(projectKey)
			d.RemoveParameters()
			Dim dtAssigned As DataTable
			dtAssigned = d.ExecuteDataTable(CommandType.Text, "Select UserKey FROM tTaskUser (nolock) WHERE TaskKey = " & taskKey & " And UserKey > 0")
			If dtAssigned IsNot Nothing Then
				For Each drAssigned As DataRow In dtAssigned.Rows
					oAdd = New ASObject
					oAdd("UserKey") = u.OverrideNull(drAssigned("UserKey"), 0)
					' Subscribers are the task's users plus the project's account manager unless
					' already among them. Example: task users 5 and 9 with manager 9 gives 5, 9;
					' with manager 12 gives 5, 9, 12.
					If u.OverrideBlank(dr("AccountManager"), 0) = u.OverrideNull(drAssigned("UserKey"), 0) Then
						If hasAccountManager Then hasAccountManager = False
					End If
					alAddToProjects.Add(oAdd)
				Next
			End If

			If hasAccountManager = True Then
				If u.OverrideNull(dr("AccountManager"), 0) > 0 Then
					oAdd = New ASObject
					oAdd("UserKey") = u.OverrideNull(dr("AccountManager"), 0)
					alAddToProjects.Add(oAdd)
				End If

			End If

			updatedEmailList = alAddToProjects.ToArray

		Else

			updatedEmailList = parms("emailList")

		End If

		' AddSelected 1 asks to put NewAssignedUserKey or NewServiceKey on the task after the
		' to-do is created.
		If IsNothing(assignedData) = False Then
			If u.OverrideBlank(assignedData("AddSelected"), 0) = 1 Then
				assignAddedUser = True
				unassignedUserKey = u.OverrideBlank(assignedData("NewAssignedUserKey"), 0)
				unassignedServiceKey = u.OverrideBlank(assignedData("NewServiceKey"), 0)
			End If
		End If


		If multiAdd = False Then

			' Putting a user on a task needs both a project and a task; otherwise the request is
			' dropped quietly and UnassignedAdded reports False.
			If assignAddedUser Then
				If projectKey = 0 Then
					assignAddedUser = False
				Else
					If taskKey = 0 Then
						assignAddedUser = False
					End If
				End If
			End If

			If projectKey > 0 Then
				If checkAccess("tProject", todo("ProjectKey")) = False Then Return setResponseAccessDenied()
			End If
			If u.OverrideBlank(todo("ReviewDeliverableKey"), 0) > 0 Then
				If checkAccess("tReviewDeliverable", todo("ReviewDeliverableKey")) = False Then Return setResponseAccessDenied()
			End If

			' Each non-empty trimmed line of Notes2, split on line feed and cut to 2000
			' characters, becomes one to-do with that line as Subject and empty Notes. Example:
			' "Call\n\nEmail" makes two to-dos. The task assignment runs once after all lines.
			If oneToDoPerLine = True Then
				notes = u.OverrideBlank(todo("Notes2"))
				Dim notesArray As String() = notes.Split(vbLf)
				Dim s As String
				For i As Int16 = 0 To notesArray.Length - 1
					s = u.OverrideBlank(notesArray(i)).Trim
					If s.Length > 0 Then
						If s.Length > 2000 Then
							s = s.Substring(0, 2000)
						End If
						todo("Subject") = s
						todo("Notes") = ""
						updateMultiToDos(todo, sendNotifications, 0, 0, False, updatedEmailList)
					End If
				Next

				data("UnassignedAdded") = assignAddedUser
				If assignAddedUser Then
					If unassignedUserKey > 0 Or unassignedServiceKey > 0 Then
						If u.OverrideBlank(assignedData("NotifyHandoffEmail"), 0) = 1 Then
							assignToTask(unassignedUserKey, unassignedServiceKey, taskKey, projectKey, True)
						Else
							assignToTask(unassignedUserKey, unassignedServiceKey, taskKey, projectKey, False)
						End If
					End If

				End If

			Else
				activityKey = updateMultiToDos(todo, sendNotifications, 0, 0, False, updatedEmailList)
				data("ActivityKey") = activityKey
				data("UnassignedAdded") = assignAddedUser

				If assignAddedUser Then
					If unassignedUserKey > 0 OrElse unassignedServiceKey > 0 Then
						If u.OverrideBlank(assignedData("NotifyHandoffEmail"), 0) = 1 Then
							assignToTask(unassignedUserKey, unassignedServiceKey, taskKey, projectKey, True)
						Else
							assignToTask(unassignedUserKey, unassignedServiceKey, taskKey, projectKey, False)
						End If
					End If
				End If
			End If



		Else
			' UnassignedAdded reports whether any project's entry put a user on a task.
			Dim assignAdded As Boolean = False
			For i As Integer = 0 To addToProjects.Length - 1
				Dim a As ASObject = addToProjects(i)
				projectKey = u.OverrideBlank(a("ProjectKey"), 0)
				taskKey = u.OverrideBlank(a("TaskKey"), 0)
				' The per-project AskToAssignUser flag replaces AddSelected here, while the user
				' and service come from assignedData shared by all projects.
				If u.OverrideBlank(a("AskToAssignUser"), 0) = 1 Then
					assignAddedUser = True
				Else
					assignAddedUser = False
				End If
				If assignAddedUser Then
					If projectKey = 0 Then
						assignAddedUser = False
					Else
						If taskKey = 0 Then
							assignAddedUser = False
						End If
					End If

				End If

				If projectKey > 0 Then
					' A project or deliverable failing checkAccess is skipped rather than denying
					' the whole request.
					If checkAccess("tProject", a("ProjectKey")) = False Then Continue For

				End If
				If u.OverrideBlank(a("ReviewDeliverableKey"), 0) > 0 Then
					If checkAccess("tReviewDeliverable", a("ReviewDeliverableKey")) = False Then Continue For
				End If

				If oneToDoPerLine = True Then
					notes = u.OverrideBlank(todo("Notes2"))
					Dim notesArray As String() = notes.Split(vbLf)
					Dim s As String
					For n As Int16 = 0 To notesArray.Length - 1
						' Unlike the single-project path, lines are not trimmed here, so a line
						' holding only spaces still creates a to-do.
						s = u.OverrideBlank(notesArray(n))
						If s.Length > 0 Then
							If s.Length > 2000 Then
								s = s.Substring(0, 2000)
							End If
							todo("ProjectKey") = projectKey
							todo("TaskKey") = taskKey
							todo("ReviewDeliverableKey") = 0
							todo("Subject") = s
							todo("Notes") = ""
							updateMultiToDos(todo, sendNotifications, 0, 0, False, updatedEmailList)
						End If
					Next
					If assignAddedUser Then
						If unassignedUserKey > 0 Or unassignedServiceKey > 0 Then
							If assignAdded = False Then assignAdded = True
							If u.OverrideBlank(assignedData("NotifyHandoffEmail"), 0) = 1 Then
								assignToTask(unassignedUserKey, unassignedServiceKey, taskKey, projectKey, True)
							Else
								assignToTask(unassignedUserKey, unassignedServiceKey, taskKey, projectKey, False)
							End If
						End If
					End If

				Else
					todo("ProjectKey") = projectKey
					todo("TaskKey") = taskKey
					todo("ReviewDeliverableKey") = 0
					updateMultiToDos(todo, sendNotifications, 0, 0, False, updatedEmailList)
					If assignAddedUser Then
						If unassignedUserKey > 0 OrElse unassignedServiceKey > 0 Then
							If assignAdded = False Then assignAdded = True
							If u.OverrideBlank(assignedData("NotifyHandoffEmail"), 0) = 1 Then
								assignToTask(unassignedUserKey, unassignedServiceKey, taskKey, projectKey, True)
							Else
								assignToTask(unassignedUserKey, unassignedServiceKey, taskKey, projectKey, False)
							End If
						End If
					End If
				End If

			Next
			data("UnassignedAdded") = assignAdded
		End If
		If updateData Then
			Dim cfm As New GALTEVIO.Framework.CFManager
			If cfm.validate(todo("CF")) Then cfm.save(todo("CF"), "Activity", activityKey, userKey)
		End If
		Return setResponse()
	End Function

	''' <summary>
	''' Saves an edited to-do with custom fields and an optional new comment. Mail is sent when the
	''' to-do is newly completed, saved or commented on; an assignee change first swaps the
	''' subscriber entry.
	''' </summary>
	Function updateToDo(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		Dim a As ASObject = parms("todo")
		Dim shouldUpdateToDo As Boolean = u.OverrideBlank(parms("updateToDo"), False)
		Dim todoStatusChanged As Boolean = u.OverrideBlank(parms("todoStatusChanged"), False)
		Dim changeAssigned As Boolean = u.OverrideBlank(parms("changeAssigned"), False)
		Dim currentToDoStatus As String = u.OverrideBlank(parms("currentToDoStatusName"), "")
		Dim activityKey As Long = u.OverrideBlank(a("ActivityKey"), 0)
		Dim sendNotification As Boolean = False
		Dim drActivity As DataRow = Nothing
		Dim markedCompleted As Boolean = False
		Dim comment As Boolean = False


		Dim fun As New GALTEVIO.Framework.DBSession
		fun.Load("user", userKey)
		If u.OverrideBlank(a("ProjectKey"), 0) > 0 Then
			If checkAccess("tProject", a("ProjectKey"), , , , True) = False Then Return setResponseAccessDenied()
		End If

		If u.OverrideBlank(a("ReviewDeliverableKey"), 0) > 0 Then
			If checkAccess("tReviewDeliverable", a("ReviewDeliverableKey")) = False Then Return setResponseAccessDenied()
		End If

		drActivity = f.GetActivityRow(activityKey)

		' Newly completed means the stored row had Completed 0 and the request has 1; that picks
		' the "completed" notification.
		If u.OverrideBlank(drActivity("Completed"), 0) = 0 And u.OverrideBlank(a("Completed"), 0) = 1 Then
			markedCompleted = True
			If sendNotification = False Then sendNotification = True
		End If

		If shouldUpdateToDo Then
			Dim cfm As New GALTEVIO.Framework.CFManager

			' The to-do is saved only when its custom fields validate; otherwise the first
			' validator message, or a generic one, becomes a row error and the steps below are
			' skipped.
			If cfm.validate(a("CF")) = True Then

				' ******************* UPDATE TO DO ********************************
				d.RemoveParameters()

				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@ActivityKey", activityKey)
				d.AddParameter("@UserKey", userKey)
				d.AddParameter("@ProjectKey", u.DBValue(u.OverrideBlank(a("ProjectKey"), 0), 0))
				d.AddParameter("@TaskKey", u.DBValue(u.OverrideBlank(a("TaskKey"), 0), 0))
				d.AddParameter("@AssignedUserKey", u.DBValue(a("AssignedUserKey"), 0))
				d.AddParameter("@Subject", u.DBValue(a("Subject")))
				d.AddParameter("@Notes", u.DBValue(a("Notes")))
				' A value that IsDate rejects is replaced by today's short date string.
				d.AddParameter("@ActivityDate", IIf(IsDate(a("ActivityDate")), a("ActivityDate"), Today.ToShortDateString))
				d.AddParameter("@Completed", u.OverrideBlank(a("Completed"), 0))
				'We already know that the item is or is not a taskcompliance item.  
				d.AddParameter("@TaskCompleted", 0)
				d.AddParameter("@RootActivityKey", 0)
				d.AddParameter("@ActivityTypeKey", u.DBValue(a("ActivityTypeKey"), 0))
				d.AddParameter("@VisibleToClient", u.DBValue(a("VisibleToClient"), 0))
				d.AddParameter("@ActivityStatusKey", u.DBValue(a("ActivityStatusKey"), 0))
				d.AddParameter("@ReviewDeliverableKey", u.DBValue(a("ReviewDeliverableKey"), 0))

				d.ExecNonQuery("sptActivityUpdateToDo")

				data("ActivityKey") = d.ReturnValue

				If todoStatusChanged Then
					Dim msg As String = ""
					If u.OverrideBlank(a("ActivityStatusKey"), 0) > 0 Then
						' Example: new status "Done" with current "Open" logs "Status was changed
						' To Done from Open"; clearing the status logs "Status was removed it was
						' Open".
						msg = "Status was changed To " & u.OverrideBlank(a("StatusName") + " from " + u.OverrideBlank(currentToDoStatus, "None"), "None")
					Else
						msg = "Status was removed it was " & currentToDoStatus
					End If
					f.LogEvent(userKey, "Activity", activityKey, "Status Change", a("ProjectKey"), msg, u.OverrideBlank(a("ActivityID")), "", 0)
				End If
				toDoUpdatedRTN(companyKey, userKey, activityKey, a("ProjectKey"))

				If sendNotification = False Then sendNotification = True

				cfm.save(a("CF"), "Activity", activityKey, userKey)

			Else

				If Not IsNothing(cfm.errors(0)("message")) Then
					appendError(cfm.errors(0)("message"), "row")
				Else
					appendError("|0|Custom Field Error|", "row")
				End If
			End If
		End If

		If errorsExist = False Then
			' A non-empty Comment becomes a reply through sptActivityReply, and its key is
			' returned as ActivityReplyKey.
			If u.OverrideBlank(a("Comment"), "").Length > 0 Then
				comment = True
				d.RemoveParameters()
				d.AddParameter("@ParentActivityKey", activityKey)
				d.AddParameter("@UserKey", userKey)
				d.AddParameter("@Notes", u.DBValue(a("Comment")))
				d.ExecNonQuery("sptActivityReply")
				data("ActivityReplyKey") = d.ReturnValue
				If sendNotification = False Then sendNotification = True
			End If

			If changeAssigned Then
				' The old assignee comes from the row read before the save and the new one from a
				' fresh read, so the delete and insert of sptActivityEmailUpdate move the
				' subscription between them.
				Dim drNewActivity As DataRow = f.GetActivityRow(activityKey)
				d.RemoveParameters()
				d.AddParameter("@ActivityKey", activityKey)
				d.AddParameter("@UserKey", u.DBValue(drActivity("AssignedUserKey")))
				d.AddParameter("@UserLeadKey", DBNull.Value)
				d.AddParameter("@Action", "delete")
				d.AddParameter("@OriginalUser", 0)
				d.ExecNonQuery("sptActivityEmailUpdate")

				d.RemoveParameters()
				d.AddParameter("@ActivityKey", activityKey)
				d.AddParameter("@UserKey", u.DBValue(drNewActivity("AssignedUserKey")))
				d.AddParameter("@UserLeadKey", DBNull.Value)
				d.AddParameter("@Action", "insert")
				d.AddParameter("@OriginalUser", 0)
				d.ExecNonQuery("sptActivityEmailUpdate")

			End If

			If sendNotification = True Then
				If markedCompleted = True Then
					sendEmailNotification(activityKey, "completed",,, False,, changeAssigned,, comment)
				Else
					sendEmailNotification(activityKey, "updated",,, False,, changeAssigned,, comment)
				End If
			End If
		End If

		Return setResponse()
	End Function

	''' <summary>
	''' Changes status from a board card; the log text uses NewStatusName and StatusName exactly as
	''' the client sends them.
	''' </summary>
	Function updateFromCards(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		Dim a As ASObject = parms("item")
		If hasRight("prjEditToDos") = False OrElse Not canEditToDo(u.OverrideBlank(a("ActivityKey"), 0)) Then Return setResponseAccessDenied()

		d.RemoveParameters()
		d.AddParameter("@ActivityKey", a("ActivityKey"))
		d.AddParameter("@ActivityStatusKey", a("ActivityStatusKey"))
		d.AddParameter("@UserKey", userKey)
		d.ExecNonQuery("sptActivityUpdateStatus")
		f.LogEvent(userKey, "Activity", u.OverrideBlank(a("ActivityKey"), 0), "Status Changed", a("ProjectKey"), "Status was changed To " + u.OverrideBlank(a("NewStatusName"), "") + " from " + u.OverrideBlank(a("StatusName"), "None"), u.OverrideBlank(a("ActivityID")), "", 0)

		toDoUpdatedRTN(companyKey, userKey, u.OverrideBlank(a("ActivityKey"), 0), a("ProjectKey"))

		Return setResponse()
	End Function

	''' <summary>
	''' Saves one grid row, new or existing. Custom field columns are merged when the column list
	''' has a "CF_" entry, for example "Subject,CF_Budget".
	''' </summary>
	Function updateFromGrid(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Dim a As ASObject = parms("item")
		Dim columns As String = parms("columns")
		Dim useCF As Boolean = False


		Dim activityKey As Long = u.OverrideBlank(a("ActivityKey"), 0)
		Dim projectKey As Long = u.OverrideBlank(a("ProjectKey"), 0)
		If projectKey > 0 Then
			If checkAccess("tProject", projectKey) = False Then Return setResponseAccessDenied()
		End If

		If hasRight("prjEditToDos") = False Then Return setResponseAccessDenied()



		If columns.IndexOf("CF_") > -1 Then
			useCF = True
		End If


		Dim newActivityKey As Long
		If activityKey > 0 Then
			'added account team member protection 
			Dim drActivity As DataRow = f.GetActivityRow(activityKey)
			If drActivity Is Nothing Then Return setResponseAccessDenied()
			Dim oldAssignedUserKey As Long = u.OverrideBlank(drActivity("AssignedUserKey"), 0)
			Dim oldAddedByKey As Long = u.OverrideBlank(drActivity("OriginatorUserKey"), 0)
			' An existing to-do assigned to someone other than the caller, and not originated by
			' the caller, also needs prjEditOtherToDos.
			If oldAssignedUserKey <> 0 And oldAssignedUserKey <> userKey And oldAddedByKey <> userKey Then
				If hasRight("prjEditOtherToDos") = False Then Return setResponseAccessDenied()
			End If
		End If

		d.RemoveParameters()

		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@ActivityKey", u.DBValue(u.OverrideBlank(a("ActivityKey"), 0), 0))
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@ProjectKey", u.DBValue(u.OverrideBlank(a("ProjectKey"), 0), 0))
		d.AddParameter("@TaskKey", u.DBValue(u.OverrideBlank(a("TaskKey"), 0), 0))
		d.AddParameter("@AssignedUserKey", u.DBValue(a("AssignedUserKey"), 0))
		d.AddParameter("@Subject", u.DBValue(a("Subject")))
		d.AddParameter("@Notes", u.DBValue(a("Notes")))
		d.AddParameter("@ActivityDate", u.DBDateValue(a("ActivityDate"), False))
		d.AddParameter("@Completed", u.OverrideBlank(a("Completed"), 0))
		'We already know that the item is or is not a taskcompliance item.  
		d.AddParameter("@TaskCompleted", 0)
		d.AddParameter("@RootActivityKey", 0)
		d.AddParameter("@ActivityTypeKey", u.DBValue(a("ActivityTypeKey"), 0))
		d.AddParameter("@VisibleToClient", 0)
		d.AddParameter("@ActivityStatusKey", u.DBValue(a("ActivityStatusKey"), 0))
		d.AddParameter("@ReviewDeliverableKey", u.DBValue(a("ReviewDeliverableKey"), 0))

		d.ExecNonQuery("sptActivityUpdateToDo")

		newActivityKey = d.ReturnValue

		If newActivityKey <= 0 Then newActivityKey = activityKey
		data("ActivityKey") = newActivityKey
		If activityKey <= 0 AndAlso newActivityKey > 0 Then
			Dim km As New GALTEVIO.Framework.KeyMap
			km.addKey("todos", activityKey, newActivityKey)
			data("keyMap") = km.getList
		End If

		If useCF Then
			Dim cfm As New GALTEVIO.Framework.CFManager

			Dim fieldSetKey As Long = cfm.getFieldSetKey("Activity", companyKey)
			Dim existingCF As ASObject = cfm.loadCF(fieldSetKey, u.OverrideNull(a("CustomFieldKey"), 0), False, userKey)
			data("CustomFieldKey") = cfm.updateMergedCustomFields(existingCF, "Activity", a, userKey, columns, "Activity")
		End If

		toDoUpdatedRTN(companyKey, userKey, newActivityKey, projectKey)

		Return setResponse()

	End Function

	Function updateCustomFields(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Dim activityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0)
		Dim o As ASObject = parms("CF")

		If activityKey <= 0 OrElse o Is Nothing Then Return setResponseAccessDenied()

		If checkAccess("tActivity", activityKey) = False Then Return setResponseAccessDenied()

		Dim drActivity As DataRow = f.GetActivityRow(activityKey)
		If drActivity Is Nothing OrElse u.OverrideNull(drActivity("CompanyKey"), 0) <> companyKey OrElse u.OverrideNull(drActivity("ActivityEntity"), "") <> "ToDo" Then Return setResponseAccessDenied()

		Dim projectKey As Long = u.OverrideNull(drActivity("ProjectKey"), 0)
		If projectKey > 0 Then
			If checkAccess("tProject", projectKey) = False Then Return setResponseAccessDenied()
		End If

		If hasRight("prjEditToDos") = False Then Return setResponseAccessDenied()

		Dim assignedUserKey As Long = u.OverrideNull(drActivity("AssignedUserKey"), 0)
		Dim originatorUserKey As Long = u.OverrideNull(drActivity("OriginatorUserKey"), 0)
		If assignedUserKey <> 0 And assignedUserKey <> userKey And originatorUserKey <> userKey Then
			If hasRight("prjEditOtherToDos") = False Then Return setResponseAccessDenied()
		End If


		Dim cfm As New GALTEVIO.Framework.CFManager

		' On a failed validation nothing is saved; the first validator message or a generic
		' "|0|Custom Field Error|" is returned as a row error.
		If cfm.validate(o) = False Then
			If Not IsNothing(cfm.errors(0)("message")) Then
				appendError(cfm.errors(0)("message"), "row")
			Else
				appendError("|0|Custom Field Error|", "row")
			End If
			Return setResponse()
		End If

		cfm.save(o, "Activity", activityKey, userKey)
		toDoUpdatedRTN(companyKey, userKey, activityKey, projectKey)

		Return setResponse()
	End Function

	''' <summary>
	''' Saves a to-do from the edit dialog, for new or existing rows. Flags in parms mark a status
	''' change, an assignee change and whether to notify; the response returns the saved key and, on
	''' reassignment, the old and new assignee details.
	''' </summary>
	Function updateToDoDetails(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		Dim a As ASObject = parms("todo")
		Dim changeAssigned As Boolean = u.OverrideBlank(parms("assignedUserChange"), False)
		Dim todoStatusChanged As Boolean = u.OverrideBlank(parms("todoStatusChanged"), False)
		Dim sendNotification As Boolean = u.OverrideBlank(parms("SendNotification"), False)
		Dim currentToDoStatus As String = u.OverrideBlank(parms("currentToDoStatusName"), "")
		Dim activityKey As Long = u.OverrideBlank(a("ActivityKey"), 0)

		Dim newActivityKey As Long
		Dim drActivity As DataRow = Nothing
		Dim markedCompleted As Boolean = False
		If u.OverrideBlank(a("ProjectKey"), 0) > 0 Then
			If checkAccess("tProject", a("ProjectKey")) = False Then Return setResponseAccessDenied()
		End If

		If u.OverrideBlank(a("ReviewDeliverableKey"), 0) > 0 Then
			If checkAccess("tReviewDeliverable", a("ReviewDeliverableKey")) = False Then Return setResponseAccessDenied()
		End If

		' Only an existing to-do is read; marking it complete turns on the notification even when
		' SendNotification was not asked for.
		If activityKey > 0 Then
			drActivity = f.GetActivityRow(activityKey)
			If u.OverrideBlank(drActivity("Completed"), 0) = 0 And u.OverrideBlank(a("Completed"), 0) = 1 Then
				markedCompleted = True
				If sendNotification = False Then sendNotification = True
			End If
		End If


		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@ActivityKey", activityKey)
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@ProjectKey", u.DBValue(u.OverrideBlank(a("ProjectKey"), 0), 0))
		d.AddParameter("@TaskKey", u.DBValue(u.OverrideBlank(a("TaskKey"), 0), 0))
		d.AddParameter("@AssignedUserKey", u.DBValue(a("AssignedUserKey")))
		d.AddParameter("@Subject", u.DBValue(a("Subject")))
		d.AddParameter("@Notes", u.DBValue(a("Notes")))
		' A blank ActivityDate becomes today's short date string.
		d.AddParameter("@ActivityDate", u.OverrideBlank(a("ActivityDate"), Today.ToShortDateString))
		d.AddParameter("@Completed", u.OverrideBlank(a("Completed"), 0))
		'We already know that the item is or is not a taskcompliance item.  
		d.AddParameter("@TaskCompleted", 0)
		d.AddParameter("@RootActivityKey", 0)
		d.AddParameter("@ActivityTypeKey", u.DBValue(a("ActivityTypeKey"), 0))
		d.AddParameter("@VisibleToClient", u.OverrideBlank(a("VisibleToClient"), 0))
		d.AddParameter("@ActivityStatusKey", u.DBValue(a("ActivityStatusKey"), 0))
		d.AddParameter("@ReviewDeliverableKey", u.DBValue(a("ReviewDeliverableKey"), 0))

		d.ExecNonQuery("sptActivityUpdateToDo")


		newActivityKey = d.ReturnValue

		data("ActivityKey") = newActivityKey
		data("ChangedAssigned") = changeAssigned

		If todoStatusChanged Then
			Dim msg As String = ""
			If u.OverrideBlank(a("ActivityStatusKey"), 0) > 0 Then
				msg = "Status was changed To " & u.OverrideBlank(a("StatusName") + " from " + u.OverrideBlank(currentToDoStatus, "None"), "None")
			Else
				msg = "Status was removed it was " & currentToDoStatus
			End If
			f.LogEvent(userKey, "Activity", newActivityKey, "Status Change", a("ProjectKey"), msg, u.OverrideBlank(a("ActivityID")), "", 0)
			toDoUpdatedRTN(companyKey, userKey, newActivityKey, a("ProjectKey"))
		End If

		' The subscription moves from the assignee in the stored row to the one in the request.
		' NewAssignedEmail is added only when the new assignee's user row exists.
		If changeAssigned Then
			d.RemoveParameters()
			d.AddParameter("@ActivityKey", newActivityKey)
			d.AddParameter("@UserKey", u.DBValue(drActivity("AssignedUserKey"), 0))
			d.AddParameter("@UserLeadKey", DBNull.Value)
			d.AddParameter("@Action", "delete")
			d.AddParameter("@OriginalUser", 0)
			d.ExecNonQuery("sptActivityEmailUpdate")

			d.RemoveParameters()
			d.AddParameter("@ActivityKey", newActivityKey)
			d.AddParameter("@UserKey", u.DBValue(a("AssignedUserKey"), 0))
			d.AddParameter("@UserLeadKey", DBNull.Value)
			d.AddParameter("@Action", "insert")
			d.AddParameter("@OriginalUser", 0)
			d.ExecNonQuery("sptActivityEmailUpdate")

			data("OldAssignedKey") = u.OverrideBlank(drActivity("AssignedUserKey"), 0, "")
			data("NewAssignedKey") = u.OverrideBlank(a("AssignedUserKey"), 0, "")
			data("NewAssignedName") = u.OverrideBlank(a("AssignedToName"), "")

			If u.OverrideBlank(a("AssignedUserKey"), 0) > 0 Then
				Dim dr As DataRow = f.GetUserRow(u.OverrideBlank(a("AssignedUserKey"), 0))
				If dr IsNot Nothing Then data("NewAssignedEmail") = u.OverrideBlank(dr("Email"), "")
			End If

		End If

		If sendNotification = True Then
			If markedCompleted = True Then
				' activityKey = 0 passes newToDo, so a new to-do's subject ends "has been added"
				' unless a comment or reassignment takes precedence.
				sendEmailNotification(newActivityKey, "completed",,, False,, changeAssigned, activityKey = 0)
			Else
				sendEmailNotification(newActivityKey, "updated",,, False,, changeAssigned, activityKey = 0)
			End If
		End If

		toDoUpdatedRTN(companyKey, userKey, newActivityKey, a("ProjectKey"))
		Return setResponse()
	End Function
	''' <summary>
	''' Chooses the mail subject and hands the send to ActivityCore. Precedence: a comment gives
	''' "Comment added on To Do"; otherwise a reassignment gives "Assignment on To Do ... has been
	''' updated"; otherwise "To Do" ends "has been added" for a new one, "has been completed" for
	''' action "completed", else "has been updated".
	''' </summary>
	Private Sub sendEmailNotification(ByVal activityKey As Long, ByVal action As String, Optional ByVal customSubject As String = "", Optional ByRef dtEmailTo As DataTable = Nothing, Optional ByVal sendAsEmail As Boolean = False, Optional ByVal overrideFromEmail As String = "", Optional ByVal changeAssigned As Boolean = False, Optional ByVal newToDo As Boolean = False, Optional ByVal commentAdded As Boolean = False)
		Dim emailSubjectPrefix As String = ""
		Dim emailSubjectSuffix As String = ""

		If commentAdded Then
			emailSubjectPrefix = "Comment added on To Do"

		Else
			If changeAssigned = True Then
				emailSubjectPrefix = "Assignment on To Do"
				emailSubjectSuffix = "has been updated"
			Else
				emailSubjectPrefix = "To Do"
				If newToDo Then
					emailSubjectSuffix = "has been added"
				Else
					If action = "completed" Then
						emailSubjectSuffix = "has been completed"
					Else
						emailSubjectSuffix = "has been updated"
					End If
				End If
			End If
		End If
		Dim oData As New ASObject
		oData("emailSubjectPrefix") = emailSubjectPrefix
		oData("emailSubjectSuffix") = emailSubjectSuffix
		Dim am As New Framework.CommonObjects.ActivityCore
		am.userKey = userKey
		am.companyKey = companyKey
		' Only the exact text "completed" is sent as a completion; every other action, such as
		' "Updated" or the added-item message, goes out as "updated".
		If action = "completed" Then
			am.sendEmailNotification(activityKey, "completed", ,, , , oData)
		Else
			am.sendEmailNotification(activityKey, "updated", , , , ,oData)

		End If
	End Sub

	Private Sub updateToDoNotifications(ByVal activityKey As Long, ByVal emailTo As Array, Optional ByVal sendNotifications As Boolean = True)
		If emailTo IsNot Nothing And u.OverrideBlank(emailTo).Length > 0 Then
			' The temp table lives only for its connection session, so the connection is kept open
			' until the procedure has read it. Inside the loop the local userKey hides the class
			' field and holds each recipient.
			d.AutoCloseConnection = False

			Dim sqlUserKeys As String = "CREATE TABLE #UserKeys (UserKey int NULL)"
			Dim sqlInsertEmail As String = ""

			d.RemoveParameters()

			d.ExecNonQuery(CommandType.Text, sqlUserKeys, True)

			Dim emailData As ASObject
			Dim userKey As Long

			For i As Integer = 0 To emailTo.Length - 1
				emailData = emailTo(i)
				userKey = u.OverrideBlank(emailData("UserKey"), 0)
				If userKey > 0 Then
					sqlUserKeys = "INSERT #UserKeys (UserKey) VALUES (" & userKey & ")"
					d.ExecNonQuery(CommandType.Text, sqlUserKeys, True)

					sqlInsertEmail = "Insert tActivityEmail (ActivityKey,UserKey) values(" & activityKey & "," & userKey & ")"
					d.ExecNonQuery(CommandType.Text, sqlInsertEmail, True)
				End If
			Next
			d.RemoveParameters()
			d.AddParameter("@ActivityKey", activityKey)
			d.AddParameter("@SubscriberListFromUI", 1)

			d.ExecNonQuery("sptActivityEmailUpdateFromToDo")

			d.AutoCloseConnection = True

			If sendNotifications = True Then
				Dim notificationMsg As String = "A To Do item has been added"
				Dim dt As New DataTable
				Dim dr As DataRow
				dt.Columns.Add("UserKey", GetType(Long))
				dt.Columns.Add("UserLeadKey", GetType(Long))
				dt.Columns.Add("UserName", GetType(String))
				dt.Columns.Add("Email", GetType(String))
				dt.Columns.Add("ClientVendorLogin", GetType(Integer))
				dt.Columns.Add("TimeZoneIndex", GetType(Long))
				dt.Columns.Add("Editable ", GetType(Integer))
				' Only users whose row has Active = 1 are put in the recipient table, which is
				' passed on as dtEmailTo.
				For Each eu As Object In emailTo
					dr = f.GetUserRow(eu("UserKey"))
					'build the data table
					If u.OverrideBlank(dr("Active")) = 1 Then
						dt.Rows.Add(dr("UserKey"), 0, dr("UserName"), dr("Email"), dr("ClientVendorLogin"), dr("TimeZoneIndex"), 1)
					End If
				Next
				sendEmailNotification(activityKey, notificationMsg, , dt)
			End If
		End If
	End Sub

	''' <summary>
	''' Puts a user or service on a task with no hours, optionally sends an assignment notice, then
	''' runs sptTaskUserRollup when the task's PercCompSeparate is 1 and sptTaskUserRolldown
	''' otherwise. The task row is read first because both that flag and the project key for the
	''' schedule message come from it.
	''' </summary>
	Private Sub assignToTask(ByVal unassignedUserKey As Long, ByVal unassignedServiceKey As Long, ByVal unassignedTaskKey As Long, ByVal unassignedProjectKey As Long, ByVal sendNotifications As Boolean)
		Dim dr As DataRow = f.GetTaskRow(unassignedTaskKey)

		d.RemoveParameters()
		d.AddParameter("@TaskUserKey", 0)
		d.AddParameter("@UserKey", u.DBValue(u.OverrideBlank(unassignedUserKey, 0)))
		d.AddParameter("@TaskKey", unassignedTaskKey)
		d.AddParameter("@ServiceKey", u.DBValue(u.OverrideBlank(unassignedServiceKey, 0)))
		d.AddParameter("@Hours", 0.0)
		d.AddParameter("@PercComp", 0)
		d.AddParameter("@ActStart", DBNull.Value)
		d.AddParameter("@ActComplete", DBNull.Value)
		d.AddParameter("@ReviewedByTraffic", 0)
		d.AddParameter("@LoggedUserKey", userKey)
		d.ExecNonQuery("sptTaskUserUpdate")
		If sendNotifications Then
			CommonObjects.Notifications.sendAssignmentNotification(unassignedProjectKey, unassignedUserKey, userKey, userEmail, culture, companyKey, , True)
		End If

		If u.OverrideBlank(dr("PercCompSeparate"), 0) = 1 Then
			d.RemoveParameters()
			d.AddParameter("TaskKey", unassignedTaskKey)

			d.ExecNonQuery("sptTaskUserRollup")
		Else
			d.RemoveParameters()
			d.AddParameter("TaskKey", unassignedTaskKey)
			d.ExecNonQuery("sptTaskUserRolldown")

		End If

		' Announces the schedule change for the task's own project rather than the project key
		' passed in.
		WJAPP.Modules.Projects.Schedule.scheduleUpdatedRTN(companyKey, userKey, u.OverrideNull(dr("ProjectKey"), 0))


	End Sub


	''' <summary>
	''' Shared add-or-update helper and the source of a new to-do's key. ActivityKey 0 adds, logs,
	''' sets subscribers and notifies watchers. Otherwise the stored date is kept, a status change
	''' is logged, a reassignment swaps subscribers and mail may be sent. newToUserKey and
	''' newStatusKey, when positive, replace the object's own values.
	''' </summary>
	Private Function updateMultiToDos(ByVal activity As ASObject, Optional ByVal sendNotifications As Boolean = False, Optional ByVal newToUserKey As Long = 0, Optional ByVal newStatusKey As Long = 0, Optional ByVal replaceOldUser As Boolean = False, Optional ByVal emailTo As Array = Nothing) As Long
		Dim activityKey As Long = u.OverrideBlank(activity("ActivityKey"), 0)
		Dim newActivityKey As Long
		Dim drActivity As DataRow = Nothing
		Dim taskKey As Long = u.OverrideBlank(activity("TaskKey"), 0)
		Dim projectKey As Long = u.OverrideBlank(activity("ProjectKey"), 0)
		Dim newAssignedUserKey As Long = u.OverrideBlank(activity("AssignedUserKey"), 0)
		Dim newActivityStatusKey As Long = u.OverrideBlank(activity("ActivityStatusKey"), 0)
		Dim newReviewDeliverableKey As Long = u.OverrideBlank(activity("ReviewDeliverableKey"), 0)
		Dim newCompleted As Long = u.OverrideBlank(activity("Completed"), 0)
		Dim changeAssignedUser As Boolean = False
		Dim changeStatus As Boolean = False
		Dim projectNumber As String = ""
		Dim activityDate As String


		' For an existing to-do the stored ActivityDate wins over the one in the object; new ones
		' fall back to today.
		If activityKey > 0 Then
			drActivity = f.GetActivityRow(activityKey)
			activityDate = u.OverrideBlank(drActivity("ActivityDate"), Today.ToShortDateString)
		Else
			activityDate = u.OverrideBlank(activity("ActivityDate"), Today.ToShortDateString)
		End If

		If projectKey > 0 Then projectNumber = f.GetProjectNumber(projectKey)

		If newToUserKey > 0 Then
			changeAssignedUser = True
			newAssignedUserKey = newToUserKey
		End If

		If newStatusKey > 0 Then
			changeStatus = True
			newActivityStatusKey = newStatusKey
		End If

		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@ActivityKey", activityKey)
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@ProjectKey", u.DBValue(projectKey, 0))
		d.AddParameter("@TaskKey", u.DBValue(taskKey, 0))
		d.AddParameter("@AssignedUserKey", u.DBValue(newAssignedUserKey, 0))
		d.AddParameter("@Subject", u.DBValue(activity("Subject")))
		d.AddParameter("@Notes", u.DBValue(activity("Notes")))
		d.AddParameter("@ActivityDate", activityDate)
		d.AddParameter("@Completed", newCompleted)
		d.AddParameter("@TaskCompleted", 0)
		d.AddParameter("@RootActivityKey", 0)
		d.AddParameter("@ActivityTypeKey", u.DBValue(activity("ActivityTypeKey"), 0))
		d.AddParameter("@VisibleToClient", u.OverrideBlank(activity("VisibleToClient"), 0))
		d.AddParameter("@ActivityStatusKey", u.DBValue(newActivityStatusKey, 0))
		d.AddParameter("@ReviewDeliverableKey", u.DBValue(newReviewDeliverableKey, 0))
		d.AddParameter("@SubscriberListFromUI", 1)

		d.ExecNonQuery("sptActivityUpdateToDo")


		newActivityKey = d.ReturnValue

		' An "Added" event is logged only for to-dos with a project; subscribers and the real-time
		' message are handled for every new one.
		If activityKey <= 0 Then
			If projectKey > 0 Then

				If taskKey > 0 Then
					f.LogEvent(userKey, "Activity", newActivityKey, "ToDo Added", projectKey, "To Do added Subject """ & u.OverrideBlank(activity("Subject")) & """", projectNumber, "", 0)
				Else
					f.LogEvent(userKey, "Activity", newActivityKey, "Project ToDo Added", projectKey, "To Do added Subject """ & u.OverrideBlank(activity("Subject")) & """", projectNumber, "", 0)
				End If
			End If
			'update the email distribution list
			updateToDoNotifications(newActivityKey, emailTo, sendNotifications)

			toDoUpdatedRTN(companyKey, userKey, newActivityKey, projectKey)
		Else
			'send notification emails
			'log status changes
			Dim drNewActivity As DataRow = f.GetActivityRow(newActivityKey)

			If changeStatus Then
				Dim msg As String = ""
				If u.OverrideBlank(newActivityStatusKey, 0) > 0 Then
					' The new status name comes from the row re-read after the save, the old one
					' from the row read before it.
					msg = "Status was changed To " & u.OverrideBlank(drNewActivity("StatusName") + " from " + u.OverrideBlank(drActivity("StatusName"), "None"), "None")
				Else
					msg = "Status was removed it was " & u.OverrideBlank(drActivity("StatusName"), "None")

				End If
				f.LogEvent(userKey, "Activity", newActivityKey, "Status Change", projectKey, msg, u.OverrideBlank(drNewActivity("ActivityID")), "", 0)
				toDoUpdatedRTN(companyKey, userKey, newActivityKey, projectKey)
			End If

			If replaceOldUser Then
				'Delete old record and add new back in
				d.RemoveParameters()
				d.AddParameter("@ActivityKey", newActivityKey)
				d.AddParameter("@UserKey", u.DBValue(drActivity("AssignedUserKey")))
				d.AddParameter("@UserLeadKey", DBNull.Value)
				d.AddParameter("@Action", "delete")
				d.AddParameter("@OriginalUser", 0)
				d.ExecNonQuery("sptActivityEmailUpdate")

				d.RemoveParameters()
				d.AddParameter("@ActivityKey", newActivityKey)
				d.AddParameter("@UserKey", u.DBValue(drNewActivity("AssignedUserKey")))
				d.AddParameter("@UserLeadKey", DBNull.Value)
				d.AddParameter("@Action", "insert")
				d.AddParameter("@OriginalUser", 0)
				d.ExecNonQuery("sptActivityEmailUpdate")
			End If

			' "Updated" is passed, so the mail goes out as an update, with replaceOldUser choosing
			' the assignment subject.
			If sendNotifications Then
				sendEmailNotification(newActivityKey, "Updated",,, False,, replaceOldUser)
			End If

		End If


		Return newActivityKey
	End Function

	''' <summary>
	''' Sends an update mail for the key in updatedActivityKey; no rights are checked beyond
	''' initRequest.
	''' </summary>
	Function sendNotifications(ByVal request As ASObject) As ASObject
		If initRequest(request, , True) = False Then Return response
		Dim newActivityKey As Long = parms("updatedActivityKey")
		sendEmailNotification(newActivityKey, "Updated")

		Return setResponse()
	End Function

	''' <summary>
	''' Loads one to-do for the edit form: rights and preferences on a first load, the detail row
	''' with its custom fields, subscribers, attachments and the status list. allowDelete uses the
	''' same rule as delete.
	''' </summary>
	Function loadToDoEditModule(ByVal request As ASObject) As ASObject
		If initRequest(request, , True) = False Then Return response

		Dim activityKey As Long = u.OverrideBlank(parms("activityKey"), 0)

		If activityKey > 0 And checkAccess("tActivity", activityKey) = False Then Return setResponseAccessDenied()
		Dim packageRights As String = "prjedittasks,prjEditOtherToDos,prjEditToDos,approveview,billingusetimesheet"

		If loaded("loaded") = False Then
			packageSetup(data, , packageRights, "UseStatusOnToDo,RequireTaskOnTodo,UseToDoOnDeliverables,UseTypeOnToDo,RequireActivityType")
		End If

		d.RemoveParameters()
		d.AddParameter("@ActivityKey", parms("activityKey"))
		Dim ds As DataSet = d.ExecuteDataset("sptActivityGetToDoDetailPlat")

		Dim o As ASObject = u.getASObjectFromDataRow(ds.Tables(0))
		' Delete is allowed on one's own or an unassigned to-do with prjDeleteToDos, and on anyone
		' else's only with both prjDeleteToDos and prjEditOtherToDos.
		If u.OverrideBlank(o("OriginatorUserKey"), -1) = userKey Or u.OverrideBlank(o("AssignedUserKey"), -1) = userKey Or u.OverrideBlank(o("AssignedUserKey"), -1) = 0 Then
			If hasRight("prjDeleteToDos") = True Then
				data.Add("allowDelete", True)
			Else
				data.Add("allowDelete", False)
			End If

		Else
			If hasRight("prjDeleteToDos") = True And hasRight("prjEditOtherToDos") = True Then
				data.Add("allowDelete", True)
			Else
				data.Add("allowDelete", False)
			End If

		End If

		' DateAdded and, when a review comment is linked, its date are converted to the user's
		' time zone index before sending.
		Dim timeZoneIndex As Long = f.GetTimeZoneIndex(userKey)
		o("DateAdded") = u.ToLocalTime(o("DateAdded"), timeZoneIndex)

		If u.OverrideBlank(o("ReviewCommentKey"), 0) > 0 Then

			o("ReviewCommentDateAdded") = u.ToLocalTime(o("ReviewCommentDateAdded"), timeZoneIndex)
		End If

		Dim cfm As New GALTEVIO.Framework.CFManager
		Dim fieldSetKey As Long = cfm.getFieldSetKey("Activity", companyKey)
		o("CF") = cfm.loadCF(fieldSetKey, u.OverrideNull(o("CustomFieldKey"), 0), False, userKey)

		data.Add("todo", o)
		' Tables 1 and 2 of sptActivityGetToDoDetailPlat are sent as email and attachments.
		addTable(ds.Tables(1), "email")
		addTable(ds.Tables(2), "attachments")

		If loaded("loaded") = False Then
			GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
		End If

		'Load the activity status for list of activites
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@Entity", "ToDo")
		addTable(d.ExecuteDataTable(CommandType.StoredProcedure, "sptActivityStatusGetList"), "activityStatus")

		Return setResponse()
	End Function

	''' <summary>
	''' Returns a to-do's history with DateUpdated in the user's local time, and its attachments
	''' with a 140-size thumbnail URL added to each row.
	''' </summary>
	Function getToDoHistory(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response

		Dim activityKey As Long = u.OverrideBlank(parms("activityKey"), -1)

		d.RemoveParameters()
		d.AddParameter("@ActivityKey", activityKey)
		Dim ds As DataSet = d.ExecuteDataset("sptActivityGetToDoHistory")

		Dim dtHistory As DataTable = ds.Tables(0)
		u.TableToLocalTime(dtHistory, "DateUpdated", , userKey)
		addTable(dtHistory, "todoHistory")

		Dim dtAttachments As DataTable = Nothing
		Dim dtTemp As DataTable = ds.Tables(1)

		' The attachment table is cloned from the first row's table and gains a ThumbnailPath
		' column; with no attachment rows dtAttachments stays Nothing when it is added.
		For Each dr In dtTemp.Rows
			If dtAttachments Is Nothing Then
				dtAttachments = dtTemp.Clone
				dtAttachments.Columns.Add("ThumbnailPath", Type.GetType("System.String"))
			End If
			dtAttachments.ImportRow(dr)
			dtAttachments.Rows(dtAttachments.Rows.Count - 1)("ThumbnailPath") = GALTEVIO.Framework.WebDAVUtils.getThumbnailURL("attachments/" & dr("Path"), dr("FileName"), "140", userKey, companyKey)
		Next

		addTable(dtAttachments, "attachments")

		Return setResponse()
	End Function

	''' <summary>
	''' Tells the client whether a task has any users on it, after checking access to that task.
	''' </summary>
	Function getTaskHasAssigned(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		Dim TaskKey As Long = u.OverrideBlank(parms("taskKey"), 0)
		If checkAccess("tTask", TaskKey) = False Then Return setResponseAccessDenied()
		Dim HasAssigned As Boolean = False

		'set has assigned to true or false
		d.RemoveParameters()
		d.AddParameter("@TaskKey", TaskKey)
		Dim taskUserList As Array = getArrayFromDataTable(d.ExecuteDataTable("sptTaskUserGetListForTask"))

		If taskUserList.Length > 0 Then HasAssigned = True
		data("HasAssigned") = HasAssigned

		Return setResponse()
	End Function

	''' <summary>
	''' Sets the Completed value through sptActivityUpdateClosed after the edit rights check.
	''' ActivityKey is converted with CLng, so a missing or non-numeric value raises an error before
	''' any check.
	''' </summary>
	Function changeStatus(ByVal request As ASObject) As ASObject
		If initRequest(request) = False Then Return response
		Dim activityKey As Long = CLng(parms("ActivityKey"))
		Dim activity As ASObject = parms("todo")
		If hasRight("prjEditToDos") = False OrElse Not canEditToDo(activityKey) Then Return setResponseAccessDenied()
		d.RemoveParameters()
		d.AddParameter("@ActivityKey", parms("ActivityKey"))
		d.AddParameter("@Completed", u.OverrideBlank(parms("Completed"), 0))
		d.ExecNonQuery("sptActivityUpdateClosed")

		Return setResponse()
	End Function

	''' <summary>
	''' Resolves the text fields of one import row to keys. Each value that does not resolve adds a
	''' row error, and the row passes only when it has none.
	''' </summary>
	Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
		Dim f As New GALTEVIO.Framework.Functions
		Dim projectKey As Long = 0
		Dim taskKey As Long = 0
		Dim assignedUserKey As Long = 0
		Dim statusKey As Long = 0
		Dim typeKey As Long = 0
		Dim notify As Long = 0

		With validation

			projectKey = f.ValidProject(.companyKey, .getFieldValue("ProjectNumber"), .userKey)

			' A found project sets ProjectKey; otherwise the unresolved value is stored under
			' ProjectNumber.
			If projectKey > 0 Then
				.setEntityKey("ProjectKey", projectKey)
			Else
				.setEntityKey("ProjectNumber", projectKey)
			End If

			assignedUserKey = f.validUser(.companyKey, .getFieldValue("AssignedUserID"))
			If assignedUserKey > 0 Then .setEntityKey("AssignedUserKey", assignedUserKey)
			If assignedUserKey = 0 And u.OverrideBlank(.getFieldValue("AssignedUserID"), "").Length > 0 Then .addRowError("The value '" & .getFieldValue("AssignedUserID") & "' in field AssignedUserID is not valid")

			.setEntityKey("CompanyKey", .s.CompanyKey)

			' TaskID is looked up within the ProjectKey field value; with no positive project, or
			' no matching task, the row fails on TaskID.
			If .columnExists("TaskID") Then
				If u.OverrideBlank(.getFieldValue("ProjectKey"), 0) > 0 Then
					taskKey = f.ValidTaskID(.getFieldValue("ProjectKey"), .getFieldValue("TaskID"))
				End If

				If taskKey > 0 Then
					.setEntityKey("TaskKey", taskKey)
				Else
					.addRowError("The value '" & .getFieldValue("TaskID") & "' in field TaskID is not valid")
				End If
			End If
			.setEntityKey("DeliverableKey", f.ValidDeliverableName(.s.CompanyKey, .getFieldValue("DeliverableName")))

			If .columnExists("TodoStatus") Then
				statusKey = f.ValidActivityStatusName(.s.CompanyKey, "ToDo", .getFieldValue("TodoStatus"))

				If statusKey > 0 Then
					.setFieldValue("ActivityStatus", .getFieldValue("TodoStatus"))
					.setEntityKey("ActivityStatusKey", statusKey)
				Else
					.addRowError("The value '" & .getFieldValue("TodoStatus") & "' in field Status is not valid")
				End If
			End If


			If .columnExists("TodoType") Then
				typeKey = f.ValidActivityTypeName(.s.CompanyKey, .getFieldValue("TodoType"))

				If typeKey > 0 Then
					.setFieldValue("ActivityType", .getFieldValue("TodoType"))
					.setEntityKey("ActivityTypeKey", typeKey)
				Else
					.addRowError("The value '" & .getFieldValue("ActivityType") & "' in field Type is not valid")
				End If
			End If


			.validDate("ActivityDate")
			.validBoolean("Completed", False)
			Dim alNotifyList As New ArrayList
			Dim validUserKey As Long
			If .columnExists("NotifyEmails") Then
				' NotifyEmails is split on ";" and each entry must resolve to a user. Entries are
				' added to emailList only while the row has no errors, so after any error,
				' including an earlier field's, later entries are left out.
				Dim s() As String = .getFieldValue("NotifyEmails").Split(";")
				For Each s1 In s
					validUserKey = f.validUser(.companyKey, s1)

					If validUserKey = 0 Then .addRowError("The value '" & s1 & "' in field notifyEmails is not valid")

					If .rowErrorsExist = False Then
						Dim oEmail As New ASObject
						oEmail.Add("UserKey", validUserKey)
						oEmail.Add("Email", s1)
						alNotifyList.Add(oEmail)
					End If
				Next
				.setFieldValue("emailList", alNotifyList.ToArray)
			End If
			Return Not .rowErrorsExist
		End With
	End Function

	Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean
		Dim pref As DataRow = f.GetPreferenceRow(validation.getFieldValue("CompanyKey"))
		With validation
			.required("Subject")

			If u.OverrideBlank(pref("UseStatusOnToDo"), 0) = 1 Then
				.required("TodoStatus")
			End If
			If u.OverrideBlank(pref("RequireTaskOnToDo"), 0) = 1 Then
				.required("TaskKey")
			End If
			Return Not .rowErrorsExist
		End With
	End Function

	''' <summary>
	''' Loads a reply's detail for display, with rights and WebDAV setup on a first load. Tables 0,
	''' 1, 2 and 4 of sptActivityGetDiaryDetail become activity, attachments, emailTo and files.
	''' </summary>
	Function getReplyDetails(ByVal request As ASObject) As ASObject
		If initRequest(request, , True) = False Then Return response

		If loaded("loaded") = False Then
			packageSetup(data, , "prjnotes,prjnotesedit,prjEditOthersDiary,deleteActivities,RequireActivityType")
			GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
		End If

		'--------------------------------------------------
		Dim rootActivityKey As Long = 0
		d.RemoveParameters()
		d.AddParameter("@ActivityKey", u.OverrideBlank(parms("ActivityKey"), 0))
		d.AddParameter("@ProjectKey", DBNull.Value)
		d.AddParameter("@UserKey", userKey)

		Dim ds As DataSet = d.ExecuteDataset("sptActivityGetDiaryDetail")
		Dim dr As DataRow
		If Not ds Is Nothing Then
			Try
				'get the rootActivityKey so we know who the assigned user is (The user that added the to do)
				If ds.Tables(0).Rows.Count > 0 Then
					dr = ds.Tables(0).Rows(0)
					rootActivityKey = (u.OverrideNull(dr("RootActivityKey"), 0))
				End If
			Catch ex As Exception

			End Try

			' Row 0 is read directly, so the first table must hold a row when a dataset is
			' returned.
			data("activity") = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))
			addTable(ds.Tables(1), "attachments")
			addTable(ds.Tables(2), "emailTo")
			addTable(ds.Tables(4), "files")
		End If

		Return setResponse()
	End Function

End Class

End Namespace
