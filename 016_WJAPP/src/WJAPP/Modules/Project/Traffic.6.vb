' Assigns users or service units to tasks, reorders and clears assignment display order, and
' maintains assignment status lists and publish calendars for remote client calls. Each public
' method first calls initRequest and returns the existing response at once if that fails. It then
' reads its input from parms and fills parameters on d. Because d's parameter list is shared,
' RemoveParameters(False) comes before every procedure call. Results go into data or response and
' are returned through setResponse. The assignment methods then call scheduleUpdatedRTN per
' project or assignmentUpdatedRTN per task user.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.Modules.Project
Partial Public Class Traffic
	Inherits RemoteObjectHandler

	Public Function updateTaskUserAdd(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		' A positive value adds that user to each task. Zero or a negative value takes the else
		' branch inside the loop, where it is negated and sent as a service key.
		Dim toUserKey As Long = u.OverrideBlank(parms("ToUserKey"), 0, "")
		' Notifications are sent only when this is exactly 1.
		Dim sendEmail As Integer = u.OverrideBlank(parms("SendEmail"), 0, "")
		Dim tasks As Array = parms("tasks")
		' This is a comma-separated list that is used only after the loop, to find the projects to
		' notify and reschedule; it is separate from the tasks array.
		Dim taskKeys As String = parms("taskKeys")

		Dim uSession As New DBSession
		' This session of the logged-in user supplies the sender key, email and culture for
		' assignment notifications.
		uSession.Load("user", userKey, False)

		Dim fx As New Functions
		Dim keyMap As New ArrayList
		For Each item In tasks
			Dim map As New ASObject
			Dim taskKey As Long = item("TaskKey")
			map("OldTaskUserKey") = u.OverrideBlank(item("TaskUserKey"), 0, "")
			' The task row is read before the update so that its PercCompSeparate flag can decide
			' whether to roll up after the assignment change.
			Dim drTask As DataRow = fx.GetTaskRow(taskKey)
			Dim projectKey As Long = u.OverrideNull(item("ProjectKey"), 0)
			If toUserKey > 0 Then
				'add new user to task
				Dim drUser As DataRow = fx.GetUserRow(toUserKey)
				' First, Try to Add To Users Current Services List
				Dim serviceKey As Long = u.OverrideBlank(item("UserServiceKey"), 0, "")
				' If the item carries no service key, the added user's DefaultServiceKey is used.
				If serviceKey = 0 Then serviceKey = u.OverrideBlank(drUser("DefaultServiceKey"), 0, "")

				d.RemoveParameters(False)
				d.AddParameter("@TaskUserKey", 0, 0, 0)
				d.AddParameter("@TaskKey", taskKey, 0, 0)
				d.AddParameter("@UserKey", toUserKey, 0, 0)
				d.AddParameter("@ServiceKey", serviceKey, 0, 0)
				d.AddParameterDec("@Hours", u.OverrideNull(item("AddHours"), 0.0, 2))
				d.AddParameter("@PercComp", 0, 0, 0)
				d.AddParameter("@ActStart", DBNull.Value, 0, 0)
				d.AddParameter("@ActComplete", DBNull.Value, 0, 0)
				d.AddParameter("@ReviewedByTraffic", 0, 0, 0)
				d.AddParameter("@LoggedUserKey", userKey, 0, 0)
				d.ExecNonQuery("sptTaskUserUpdate")
				' NewTaskUserKey is added only on a positive return. Otherwise the map entry holds
				' just OldTaskUserKey, so the client can tell which rows got a new key.
				If d.ReturnValue > 0 Then map("NewTaskUserKey") = u.OverrideBlank(d.ReturnValue, 0, "")
			Else
				'change units for task/user
				d.RemoveParameters(False)
				d.AddParameter("@TaskUserKey", 0, 0, 0)
				d.AddParameter("@TaskKey", taskKey, 0, 0)
				d.AddParameter("@UserKey", DBNull.Value, 0, 0)
				' With a null user, the service key comes from negating toUserKey. For example,
				' toUserKey -5 gives @ServiceKey 5, and toUserKey 0 gives 0.
				d.AddParameter("@ServiceKey", toUserKey * -1, 0, 0)
				d.AddParameterDec("@Hours", u.OverrideNull(item("AddHours"), 0.0, 2))
				d.AddParameter("@PercComp", 0, 0, 0)
				d.AddParameter("@ActStart", DBNull.Value, 0, 0)
				d.AddParameter("@ActComplete", DBNull.Value, 0, 0)
				d.AddParameter("@ReviewedByTraffic", 0, 0, 0)
				d.AddParameter("@LoggedUserKey", userKey, 0, 0)
				d.ExecNonQuery("sptTaskUserUpdate")
				If d.ReturnValue > 0 Then
					If d.ReturnValue > 0 Then map("NewTaskUserKey") = u.OverrideBlank(d.ReturnValue, 0, "")
				End If
			End If
			keyMap.Add(map)
			'recalc percent comp
			If drTask("PercCompSeparate") = 1 Then
				d.RemoveParameters(False)
				d.AddParameter("@TaskKey", SqlDbType.Int, 16, taskKey, 0, 0)
				d.ExecNonQuery("sptTaskUserRollup")
			End If
		Next

		Dim key2 As New ASObject
		Dim safeKeys As New List(Of String)
		If taskKeys IsNot Nothing Then
			' Parts are trimmed and must parse as Long to enter the SQL text; others are dropped
			' without error. For example, "12, abc,7" gives IN (12,7).
			For Each part As String In taskKeys.Split(","c)
				Dim keyValue As Long
				If Long.TryParse(part.Trim(), keyValue) Then safeKeys.Add(keyValue.ToString())
			Next
		End If
		If safeKeys.Count > 0 Then
		Dim sql As String = "SELECT DISTINCT ProjectKey FROM tTask (NOLOCK) WHERE TaskKey IN (" & String.Join(",", safeKeys) & ") "
		d.RemoveParameters(False)
		Dim dv As DataView = d.ExecuteDataView(CommandType.Text, sql)
		For Each dr As DataRowView In dv
			Dim projectKey As Long = u.OverrideNull(dr("ProjectKey"), 0)
			' Project keys are used as string keys here, so each project is scheduled once below
			' however many of its tasks were listed.
			key2(projectKey.ToString) = True
			If sendEmail = 1 Then
				' One notification goes per project row, naming toUserKey as the assignee.
				Notifications.sendAssignmentNotification(projectKey, toUserKey, uSession.UserKey, u.OverrideBlank(uSession.UserEmail, ""), uSession.Culture, companyKey, Nothing, True, False)
			End If
		Next
		End If
		' If taskKeys is missing or nothing parses, key2 stays empty. Then no project is scheduled
		' and no email is sent.
		For Each item As DictionaryEntry In key2
			scheduleUpdatedRTN(u.OverrideBlank(item.Key, 0, ""))
		Next
		data("keyMap") = keyMap.ToArray
		Return setResponse()

	End Function
	Public Function deleteData(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim publishCalendarKey As Long = u.OverrideBlank(parms("PublishCalendarKey"), 0, "")
		' This call resolves to the private Long overload below, which the public ASObject version
		' wraps.
		deleteData(publishCalendarKey)
		Return setResponse()
	End Function
	Private Sub deleteData(publishCalendarKey As Long)
		d.RemoveParameters(False)
		d.AddParameter("@PublishCalendarKey", publishCalendarKey, 0, 0)
		d.ExecNonQuery("sptPublishCalendarDelete")
	End Sub

	Public Function deleteTaskUserStatus(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim taskUserStatusKey As Long = u.OverrideBlank(parms("TaskUserStatusKey"), 0, "")
		Dim newTaskUserStatusKey As Long = u.OverrideBlank(parms("NewTaskUserStatusKey"), 0, "")
		Dim Entity As String = u.OverrideBlank(parms("Entity"), "")
		Dim EntityKey As String = u.OverrideBlank(parms("EntityKey"), 0, "")
		d.RemoveParameters(False)
		d.AddParameter("@TaskUserStatusKey", taskUserStatusKey, 0, 0)
		' A zero NewTaskUserStatusKey goes through u.DBValue with 0 before reaching the procedure.
		d.AddParameter("@NewTaskUserStatusKey", u.DBValue(newTaskUserStatusKey, 0), 0, 0)
		d.AddParameter("@Entity", Entity, 0, 0)
		d.AddParameter("@EntityKey", EntityKey, 0, 0)
		d.ExecNonQuery("sptTaskUserStatusDelete")
		Return setResponse()
	End Function

	Public Function deleteTaskUserStatusGroup(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim Entity As String = u.OverrideBlank(parms("Entity"), "")
		Dim EntityKey As String = u.OverrideBlank(parms("EntityKey"), 0, "")
		d.RemoveParameters(False)
		d.AddParameter("@Entity", Entity, 0, 0)
		d.AddParameter("@EntityKey", EntityKey, 0, 0)
		d.ExecNonQuery("sptTaskUserStatusDeleteGroup")
		Return setResponse()
	End Function

	Public Function updateTaskUserStatus(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim keyMap As New ArrayList
		Dim item As ASObject = parms("taskUserStatus")
		Dim newKey As Long = 0

		d.RemoveParameters(False)
		d.AddParameter("@TaskUserStatusKey", u.OverrideBlank(item("TaskUserStatusKey"), 0, ""), 0, 0)
		d.AddParameter("@EntityKey", u.OverrideBlank(item("EntityKey"), 0, ""), 0, 0)
		d.AddParameter("@Entity", u.OverrideBlank(item("Entity"), ""), 0, 0)
		d.AddParameter("@StatusName", u.OverrideBlank(item("StatusName"), ""), 0, 0)
		d.AddParameter("@IsDefault", u.OverrideBlank(item("IsDefault"), 0, ""), 0, 0)
		d.AddParameter("@DisplayOrder", u.OverrideBlank(item("DisplayOrder"), 0, ""), 0, 0)
		d.AddParameter("@DefaultPercentComp", u.OverrideBlank(item("DefaultPercentComp"), 0, ""), 0, 0)
		d.AddParameter("@StatusColor", u.OverrideBlank(item("StatusColor"), ""), 0, 0)
		d.AddParameter("@UpdatedFromKey", u.OverrideBlank(item("UpdatedFromKey"), 0, ""), 0, 0)
		d.ExecNonQuery("sptTaskUserStatusUpdate")
		' Only -1 appends an error. Any other negative return ends with no error and no new key.
		If d.ReturnValue < 0 Then
			Select Case d.ReturnValue
				Case -1
					MyBase.appendError("-1", "row", "", "")
			End Select
			Return setResponse()
		Else
			newKey = d.ReturnValue
			data.Add("TaskUserStatusKey", newKey)
			data.Add("DisplayOrder", item("DisplayOrder"))
			' This pairs the client's original TaskUserStatusKey with the key returned, so a new
			' row can be matched to its client copy.
			keyMap.Add(createMapItem(u.OverrideBlank(item("TaskUserStatusKey")), newKey))
			' The key map is written to response directly, unlike the other values, which go into
			' data.
			response("keyMap") = keyMap.ToArray

			Return setResponse()
		End If

	End Function
	Public Function updateTaskUserStatusOrder(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		d.RemoveParameters(False)
		d.AddParameter("@EntityKey", parms("entityKey"), 0, 0)
		d.AddParameter("@Entity", parms("entity"), 0, 0)
		d.AddParameter("@InsertedTaskUserStatusKey", parms("dragKey"), 0, 0)
		d.AddParameter("@InsertedDisplayOrder", parms("displayOrder"), 0, 0)
		' The procedure's result table is returned under "list" as the renumbered order for the
		' entity.
		MyBase.addTable(d.ExecuteDataTable("sptTaskUserStatusUpdateDisplayOrder"), "list", "")
		Return setResponse()
	End Function


	Public Function updateTaskUserDisplayOrder(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim taskUser As Array = parms("taskUser")
		Dim taskUserKey As Long

		Dim percCompList As New ArrayList

		For Each item As ASObject In taskUser
			' Both the lowercase and capitalized field names are passed, the lowercase one first,
			' because clients may send either spelling. The same pairing is used for the display
			' order below.
			taskUserKey = u.OverrideBlank(item("taskUserKey"), u.OverrideBlank(item("TaskUserKey"), 0, ""), "")
			d.RemoveParameters(False)
			d.AddParameter("@TaskUserKey", u.DBValue(taskUserKey, 0), 0, 0)
			d.AddParameter("@DisplayOrder", u.DBValue(u.OverrideBlank(item("displayOrder"), u.OverrideBlank(item("TaskUserDisplayOrder"), 0, ""), ""), 0), 0, 0)
			d.AddParameter("@TaskUserStatusKey", u.DBValue(u.OverrideBlank(item("TaskUserStatusKey"), 0, ""), 0), 0, 0)
			d.AddParameter("@UserKey", u.DBValue(u.OverrideBlank(item("UserKey"), 0, ""), 0), 0, 0)
			d.ExecNonQuery("sptTaskUserUpdateDisplayOrder")
			Dim percCompMap As New ASObject
			percCompMap("TaskUserKey") = taskUserKey
			' The procedure's return value is reported to the client as that assignment's percent
			' complete.
			percCompMap("PercComp") = d.ReturnValue
			percCompList.Add(percCompMap)
			assignmentUpdatedRTN(taskUserKey)
		Next
		data("percCompList") = percCompList.ToArray
		Return setResponse()
	End Function

	Public Function clearTaskUserDisplayOrder(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim taskUser As Array = parms("taskUser")
		Dim taskUserKey As Long

		For Each item As ASObject In taskUser
			taskUserKey = u.OverrideBlank(item("taskUserKey"), u.OverrideBlank(item("TaskUserKey"), 0, ""), "")
			d.RemoveParameters(False)
			d.AddParameter("@TaskUserKey", u.DBValue(taskUserKey, 0), 0, 0)
			' The same procedure as the reorder is called, but with a null display order, and its
			' return value is not used.
			d.AddParameter("@DisplayOrder", DBNull.Value, 0, 0)
			d.AddParameter("@TaskUserStatusKey", u.DBValue(u.OverrideBlank(item("TaskUserStatusKey"), 0, ""), 0), 0, 0)
			d.AddParameter("@UserKey", u.DBValue(u.OverrideBlank(item("UserKey"), 0, ""), 0), 0, 0)
			d.ExecNonQuery("sptTaskUserUpdateDisplayOrder")
			assignmentUpdatedRTN(taskUserKey)
		Next
		Return setResponse()
	End Function

	Public Function updateTaskUserADescription(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim taskUser As ASObject = parms("taskUser")
		d.RemoveParameters(False)
		d.AddParameter("@TaskUserKey", u.DBValue(taskUser("TaskUserKey")), 0, 0)
		d.AddParameter("@ADescription", u.DBValue(taskUser("ADescription")), 0, 0)
		d.ExecNonQuery("sptTaskUserUpdateADescription")
		' The key is normalized again here for the update notice because the raw value was passed
		' to the procedure.
		assignmentUpdatedRTN(u.OverrideBlank(taskUser("TaskUserKey"), 0, ""))
		Return setResponse()
	End Function

	Public Function updateAssignmentStatus(request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response
		Dim taskUserKey As Long = u.OverrideBlank(parms("TaskUserKey"), 0, "")
		Dim taskUserStatusKey As Long = u.OverrideBlank(parms("TaskUserStatusKey"), 0, "")
		d.RemoveParameters(False)
		d.AddParameter("@TaskUserKey", taskUserKey, 0, 0)
		d.AddParameter("@TaskUserStatusKey", u.DBValue(taskUserStatusKey, 0), 0, 0)
		d.AddParameter("@UserKey", userKey, 0, 0)
		d.ExecNonQuery("sptTaskUserUpdateStatus")
		' The percent complete returned after the status change is sent back, as a status may
		' carry a default percent.
		data.Add("PercComp", d.ReturnValue)
		Return setResponse()
	End Function

End Class
End Namespace
