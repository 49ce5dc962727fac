' Serves remote client requests for task assignments, to-dos, handoffs and labor budget figures of
' projects. Each public function reads the request with initRequest, checks access on a record
' key, clears and sets parameters on the shared DB object, runs a stored procedure, fills data and
' returns it through setResponse. The DB parameter list carries over between calls, so each query
' clears it before adding its own. To-do custom fields come from CFManager, using the company's
' "Activity" field set.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Clients
Imports System.Data.SqlClient

Namespace WJAPP.Modules.Projects

	Partial Public Class Production
		Inherits RemoteObjectHandler

#Region "Tasks"

	
		Public Function loadAssignmentDetail(ByVal request As ASObject) As ASObject
			' When initRequest fails, the response it already prepared is returned unchanged.
			If Not initRequest(request) Then Return response
			' A blank TaskUserKey becomes 0 before the access check.
			If Not checkAccess("tTaskUser", OverrideBlank(parms("TaskUserKey"), 0), "", True, False, False, "") Then Return setResponseAccessDenied()

			Dim bViewOtherToDos = getRight("prjViewOtherToDos")
			' Clears any parameters left by an earlier query on the shared DB object.
			DB.RemoveParameters()
			DB.AddParameter("@TaskUserKey", parms("TaskUserKey"))
			DB.AddParameter("@Type", parms("Type"))
			DB.AddParameter("@AllTasks", parms("AllTasks"))
			Dim ds As DataSet = DB.ExecuteDataset("sptTaskUserGetDetail")
			'todos
			If parms("Type") = 2 Then
				Dim todos As New ArrayList
				dt = ds.Tables(0)
				' Without prjViewOtherToDos, a row is dropped when the user is neither originator
				' nor assignee and the to-do is assigned to someone. Example: user 5, originator
				' 3, assignee 7 is removed. The same row with assignee 0 stays, so unassigned
				' to-dos remain visible.
				If Not bViewOtherToDos Then
					' Select() returns an array of the rows, so removing rows from dt.Rows inside
					' this loop does not disturb the enumeration.
					For Each drTodo As Object In dt.Select()
						If OverrideNull(drTodo("OriginatorUserKey"), 0) <> userKey And OverrideNull(drTodo("AssignedUserKey"), 0) <> userKey And OverrideNull(drTodo("AssignedUserKey"), 0) > 0 Then
							dt.Rows.Remove(drTodo)
						End If
					Next
				End If
				Dim cf As New CFManager
				Dim fieldSetKey As Int64 = cf.getFieldSetKey("Activity", companyKey)
				Dim customFieldKey As Int64 = 0
				' customFieldKey is still 0 here, so this custom field data is not tied to any
				' to-do row.
				data.Add("defaultCustomFieldData", cf.loadCF(fieldSetKey, customFieldKey, , userKey))
				Dim todo As ASObject
				If dt.Rows.Count > 0 Then
					For cnt As Integer = 0 To dt.Rows.Count - 1
						todo = getASObjectFromDataRow(dt.Rows(cnt))
						' The key is reset for every row, so a row without CustomFieldKey never
						' reuses the previous row's key.
						customFieldKey = OverrideNull(todo("CustomFieldKey"), 0)
						If customFieldKey > 0 Then
							todo("CF") = cf.loadCF(fieldSetKey, customFieldKey, , userKey)
						Else
					' A to-do without a custom field record gets an empty CF object with an empty
					' fields array, giving every to-do the same shape.
					todo("CF") = new ASObject()
					todo("CF")("fields")=(new System.Collections.ArrayList()).ToArray()
						End If
						todos.Add(todo)
					Next
				End If
				data("todos") = todos.ToArray
			End If
			'diary
			If parms("Type") = 3 Then
				' For Type 3 the procedure's first three tables are taken in the order diary,
				' diary attachments and task attachments. Types other than 2 and 3 add nothing to
				' data.
				data("diary") = ds.Tables(0)
				data("diaryAttachments") = ds.Tables(1)
				data("TaskAttachments") = ds.Tables(2)
			End If

			Return setResponse()
		End Function

		''' <summary>
		''' Unless detailsOnly is true, the to-do, its edit flag and its custom fields are returned.
		''' Attachments and email recipients are added in every case.
		''' </summary>
		Public Function loadToDoDetail(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			Dim activityKey As Int64 = OverrideBlank(parms("ActivityKey"), 0)
			Dim bDetailOnly As Boolean = OverrideBlank(parms("detailsOnly"), False)
			If Not checkAccess("tActivity", activityKey, "", True, False, False, "") Then Return setResponseAccessDenied()
			If Not bDetailOnly Then
				Dim todo As New ASObject
				' load support files 
				If Not loaded("loaded") Then
					packageSetup(data, , "prjDeleteToDos")
					GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
				End If
				'load todo data
				loadRights("prjEditToDos,prjEditOtherToDos")
				DB.RemoveParameters()
				DB.AddParameter("@ActivityKey", activityKey)
				DB.AddParameter("@LoggedUserKey", userKey)
				todo = DB.ExecuteASObject("sptActivityGetToDo")
				' Without prjEditToDos, edit is false. With prjEditOtherToDos, edit is true.
				' Otherwise edit is true only for the originator, the assignee or an unassigned
				' to-do; if none of these hold, data("edit") is left unset. Example: user 5,
				' originator 3, assignee 0 gives true.
				If Not hasRight("prjEditToDos") Then
					data("edit") = False
				Else
					If hasRight("prjEditOtherToDos") Then
						data("edit") = True
					Else
						If todo("OriginatorUserKey") = userKey Or todo("AssignedUserKey") = userKey Or todo("AssignedUserKey") = 0 Then data("edit") = True
					End If
				End If
				' load todo custom fields
      	Dim cf As New CFManager
				Dim fieldSetKey As Int64 = cf.getFieldSetKey("Activity", companyKey)
				todo("CF") = cf.loadCF(fieldSetKey, OverrideNull(todo("CustomFieldKey"), 0),,userKey)
				data.Add("todo", todo)
			End If
			' load attachments
			DB.RemoveParameters()
			DB.AddParameter("@ActivityKey", activityKey)
			' Runs even when detailsOnly is set. Table 0 holds attachments and table 1 holds email
			' recipients.
			Dim ds As DataSet = DB.ExecuteDataset("sptActivityGetToDoDetail")
			data("attachments") = ds.Tables(0)
			data("emailTo") = ds.Tables(1)
			Return setResponse()
		End Function

		''' <summary>
		''' Builds an unsaved to-do prefilled from a task or, failing that, a project.
		''' </summary>
		Public Function loadNewToDo(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			Dim projectKey As Int64 = OverrideBlank(parms("ProjectKey"), 0)
			Dim taskKey As Int64 = OverrideBlank(parms("TaskKey"), 0)
			Dim row As DataRow
			Dim todo As New ASObject
			' A task key takes precedence. Project fields are copied from the project row only
			' when the task key is 0.
			If checkAccess("tTask", taskKey, "", True, False, False, "") Then
				If taskKey > 0 Then
					row = GetTaskRow(taskKey)
					todo("ProjectKey") = row("ProjectKey")
					todo("ProjectNumber") = row("ProjectNumber")
					todo("ProjectName") = row("ProjectName")
					todo("TaskKey") = row("TaskKey")
					todo("TaskID") = row("TaskID")
					todo("TaskName") = row("TaskName")
				Else
					If projectKey > 0 Then
						row = GetProjectRow(projectKey)
						todo("ProjectKey") = row("ProjectKey")
						todo("ProjectNumber") = row("ProjectNumber")
						todo("ProjectName") = row("ProjectName")
					End If
				End If
				' load todo custom fields
 Dim cf As New CFManager
 Dim  fieldSetKey As Int64 = cf.getFieldSetKey("Activity", companyKey)
 todo("CF") = cf.loadCF(fieldSetKey, OverrideNull(todo("CustomFieldKey"), 0),,userKey)
 data("todo") = todo
Else
  ' Failing access only appends an error and still returns through setResponse.
  appendError("Access Denied - invalid key (error 1008", "row")
End If
   Return setResponse()
  End Function
  Public Function loadToDoComments(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			Dim activityKey As Int64 = OverrideBlank(parms("ActivityKey"), 0)
			If Not checkAccess("tActivity", activityKey, "", True, False, False, "") Then Return setResponseAccessDenied()
			DB.RemoveParameters()
			DB.AddParameter("@ActivityKey", activityKey)
			Dim dt As DataTable = DB.ExecuteDataTable("sptActivityGetToDoComments")
			' DateAdded is converted to the user's local time before the table is returned as
			' "comments".
			TableToLocalTime(dt, "DateAdded", 0, userKey)
			addTable(dt, "comments")
			Return setResponse()
		End Function

		Public Function loadHandoff(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			' The assignment arrives as a nested ASObject in the request parameters.
			Dim taskAssignment As ASObject = parms("taskAssignment")
			' Access is checked on the assignment's TaskUserKey and on its ProjectKey, from which
			' the project is loaded.
			If Not checkAccess("tTaskUser", OverrideBlank(taskAssignment("TaskUserKey"), 0), "", True, False, False, "") Then Return setResponseAccessDenied()
			If Not checkAccess("tProject", OverrideBlank(taskAssignment("ProjectKey"), 0), "", True, False, False, "") Then Return setResponseAccessDenied()
			' The table holding the project row is sent to the client as "project".
			Dim row As DataRow = GetProjectRow(OverrideBlank(taskAssignment("ProjectKey"), 0))
			addTable(row.Table, "project")
			If Not loaded("loaded") Then
				Dim uTypes As String = ""
				Dim uRights As String = "prjViewToDos,prjEditToDos"
				Dim uSettings As String = "UseToDo,UseTypeOnToDo,UseStatusOnToDo"
				Dim uFieldsets As String = ""
				Dim packageKey As Integer = 0
				' Loads the to-do rights and settings used when handing off an assignment, unless
				' the client already has them.
				packageSetup(data, uTypes, uRights, uSettings, uFieldsets)
			End If
			Return setResponse()
		End Function
#End Region

#Region "Labor"
		
		Public Function loadLarborBudget(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
      
			'define
			Dim BudgetHours As Double = 0
			Dim BudgetLabor As Double = 0
			
			'input parms
      Dim projectKey As Int64 = OverrideBlank(parms("ProjectKey"), 0)
      Dim taskKey As Int64 = OverrideBlank(parms("TaskKey"), 0)
			Dim serviceKey As Int64 = OverrideBlank(parms("ServiceKey"), 0)
			Dim titleKey As Int64 = OverrideBlank(parms("TitleKey"), 0)
			' A blank DDSource defaults to "Task".
			Dim DDSource As String = OverrideBlank(parms("DDSource"), "Task")

			If Not checkAccess("tProject", projectKey, "", True, False, False, "") Then Return setResponseAccessDenied()
			DB.RemoveParameters()
			DB.AddParameter("@DDSource", SqlDbType.VarChar, 50, DDSource)
			DB.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
			DB.AddParameter("@TaskKey", SqlDbType.Int, taskKey)
			DB.AddParameter("@ServiceKey", SqlDbType.Int, serviceKey)
			DB.AddParameter("@TitleKey", SqlDbType.Int, titleKey)
			' The budgets come back as output parameters rather than a result set. They are read
			' with GetParameterValue after ExecNonQuery.
			DB.AddParameter("@oBudgetHours", SqlDbType.Decimal, ParameterDirection.Output, 16, 0,24,4)
			DB.AddParameter("@oBudgetLabor", SqlDbType.Money, ParameterDirection.Output)
			DB.ExecNonQuery("spRptDDLaborBudget")

			' A null output becomes 0.
			BudgetHours = OverrideNull(DB.GetParameterValue("@oBudgetHours"), 0, 2)
			BudgetLabor = OverrideNull(DB.GetParameterValue("@oBudgetLabor"), 0, 2)
			data("BudgetHours") = BudgetHours
			data("BudgetLabor") = BudgetLabor
			
			Dim drProject As DataRow = GetProjectRow(projectKey)
			data("ProjectNumber") = drProject("ProjectNumber")
			data("ProjectName") = drProject("ProjectName")
			data("ProjectKey") = projectKey
			
			Dim drTask As DataRow = GetTaskRow(taskKey)
			data("TaskID") = drTask("TaskID")
			data("TaskName") = drTask("TaskName")
			data("TaskKey") = taskKey

			Return setResponse()

		End Function 

		''' <summary>
		''' Returns the spRptDDLabor rows for the project and task as "laborData".
		''' </summary>
		Public Function loadLaborData(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			Dim projectKey As Int64 = OverrideBlank(parms("ProjectKey"), 0)
      Dim taskKey As Int64 = OverrideBlank(parms("TaskKey"), 0)
			If Not checkAccess("tProject", projectKey, "", True, False, False, "") Then Return setResponseAccessDenied()
			DB.RemoveParameters()
			DB.AddParameter("@ProjectKey", projectKey)
			DB.AddParameter("@TaskKey", taskKey)
			' dt is the class member, not a local, just as in loadAssignmentDetail.
			dt = DB.ExecuteDataTable("spRptDDLabor")
			addTable(dt, "laborData")
			Return setResponse()
		End Function

#End Region
	End Class

End Namespace
