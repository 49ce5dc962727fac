' Builds a project client schedule report from the task list sent in the request, as a table
' sorted by ProjectOrder. Optionally, each task also gets a text of its assigned users. run first
' fills two lookup views: task-to-user pairs and the user list. It does this before building the
' task rows, because getAssignedUsers reads those views and the initialsOnly flag while each row
' is built. It then looks up a team name, copies labels onto the report and runs it through the
' base class.
Imports fluorine = com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports

	Public Class ProjectClientSchedule
		Inherits GALTEVIO.Reports.Framework.StandardReportBase


		''' <summary>
		''' Holds one row per task and user pair. getAssignedUsers sets its RowFilter again for each
		''' task.
		''' </summary>
		Private dvAssignedUsers As DataView
		''' <summary>
		''' Lookup from UserKey to the user's initials and name. getAssignedUsers filters it once
		''' per pair.
		''' </summary>
		Private dvUserList As DataView
		''' <summary>
		''' Chooses whether getAssignedUsers returns Initials or UserName.
		''' </summary>
		Private initialsOnly As Boolean

		Public Overrides Function run(ByVal request As fluorine.ASObject) As fluorine.ASObject

			' If initialisation fails, the existing response is returned and no tables are built.
			If Not MyBase.initReport(request, False) Then
				Return Me.response
			End If

			Dim includePlanStartDate As Boolean = Helper.OverrideBlank(parms("includePlanStartDate"), False)

			MyBase.reportName = "ProjectClientSchedule"
			Me.rpt = New rptProjectClientSchedule
			Dim dtAssignedUsers As New DataTable
			With dtAssignedUsers
				.Columns.Add(New DataColumn("TaskKey", GetType(Long)))
				.Columns.Add(New DataColumn("UserKey", GetType(Long)))
			End With


			Dim dtUserList As New DataTable
			With dtUserList
				.Columns.Add(New DataColumn("UserKey", GetType(Long)))
				.Columns.Add(New DataColumn("Initials", GetType(String)))
				.Columns.Add(New DataColumn("UserName", GetType(String)))
			End With

			Dim row As DataRow

			Dim includeAssignedUsers As Boolean = Helper.OverrideBlank(parms("includeAssignedUsers"), False)
			Me.initialsOnly = Helper.OverrideBlank(parms("initialsOnly"), False)

			' When this is off, both tables stay empty, but their views are still assigned below.
			' So the fields are never left unset after run.
			If includeAssignedUsers Then
				Dim assignedUsers As Array = parms("assignedUsers")
				If Not assignedUsers Is Nothing Then
					For idxUser As Integer = 0 To assignedUsers.Length - 1
						Dim htUser As fluorine.ASObject = assignedUsers(idxUser)
						If Not htUser Is Nothing Then
							row = dtAssignedUsers.NewRow
							' Each non-null entry becomes one pair row. OverrideBlank is given 0
							' as the fallback for each key.
							row("TaskKey") = Helper.OverrideBlank(htUser("TaskKey"), 0, "")
							row("UserKey") = Helper.OverrideBlank(htUser("UserKey"), 0, "")
							dtAssignedUsers.Rows.Add(row)
						End If
					Next
				End If
				Dim userList As Array
				' Without a caller-supplied user list, the project's users are loaded through
				' spProjectLoadAssignedUsers, keyed by projectKey.
				If parms("userList") Is Nothing Then
					MyBase.d.RemoveParameters()
					MyBase.d.AddParameter("@ProjectKey", Helper.OverrideBlank(parms("projectKey"), 0, ""))
					userList = Helper.getArrayFromDataTable(MyBase.d.ExecuteDataTable("spProjectLoadAssignedUsers"))
				Else
					userList = parms("userList")
				End If
				If Not userList Is Nothing Then
					For idxUser As Integer = 0 To userList.Length - 1
						Dim htUser As fluorine.ASObject = userList(idxUser)
						If Not htUser Is Nothing Then
							row = dtUserList.NewRow
							row("UserKey") = Helper.OverrideBlank(htUser("UserKey"), 0, "")
							row("Initials") = Helper.OverrideBlank(htUser("Initials"))
							row("UserName") = Helper.OverrideBlank(htUser("UserName"))
							dtUserList.Rows.Add(row)
						End If
					Next
				End If
			End If
			Me.dvAssignedUsers = dtAssignedUsers.DefaultView
			Me.dvUserList = dtUserList.DefaultView

			Dim dt As New DataTable
			With dt
				.Columns.Add(New DataColumn("TaskKey", GetType(Long)))
				.Columns.Add(New DataColumn("TaskName", GetType(String)))
				.Columns.Add(New DataColumn("Description", GetType(String)))
				.Columns.Add(New DataColumn("AssignedUsers", GetType(String)))
				.Columns.Add(New DataColumn("PlanStart", GetType(DateTime)))
				.Columns.Add(New DataColumn("PlanComplete", GetType(DateTime)))
				.Columns.Add(New DataColumn("ProjectOrder", GetType(Long)))
				.Columns.Add(New DataColumn("DueBy", GetType(String)))
				.Columns.Add(New DataColumn("TaskType", GetType(Int16)))
			End With

			Dim tasks As Array = Me.parms("tasks")
			If Not tasks Is Nothing Then
				Dim ht As fluorine.ASObject
				For i As Integer = 0 To tasks.Length - 1
					ht = tasks(i)
					If Not ht Is Nothing Then
						row = dt.NewRow
						row("TaskKey") = Helper.OverrideBlank(ht("TaskKey"), 0, "")
						row("TaskName") = Helper.OverrideBlank(ht("TaskName"))
						row("Description") = Helper.OverrideBlank(ht("Description"))
						row("PlanStart") = Helper.DBDateValue(ht("PlanStart"), False)
						row("PlanComplete") = Helper.DBDateValue(ht("PlanComplete"), False)
						row("ProjectOrder") = Helper.OverrideBlank(ht("ProjectOrder"), 0, "")
						row("DueBy") = Helper.OverrideBlank(ht("DueBy"))
						row("TaskType") = Helper.OverrideBlank(ht("TaskType"), 0, "")

						If includeAssignedUsers Then
							' Worked example: task 7 has pairs (7,3) and (7,5). User 3 has
							' initials AB and user 5 has CD. With initialsOnly set, this column
							' becomes "AB,CD".
							row("AssignedUsers") = Me.getAssignedUsers(Helper.OverrideBlank(ht("TaskKey"), 0, ""))
						End If

						dt.Rows.Add(row)
					End If
				Next
			End If

			Dim teamKey As Long = Helper.OverrideBlank(Me.parms("teamKey"), 0, "")
			Dim teamName As String = ""
			' The team name is fetched only for a positive key. It stays empty when the key is not
			' positive or when the lookup returns no populated row.
			If teamKey > 0 Then
				Me.d.RemoveParameters()
				Me.d.AddParameter("@TeamKey", teamKey)
				Dim boilerTeam As DataRow = MyBase.d.ExecuteDataRow("sptTeamGet")
				If Me.d.Populated Then
					teamName = u.OverrideNull(boilerTeam("TeamName"))
				End If
			End If


			Me.dv = dt.DefaultView
			' The report binds to this sorted view, so rows print in ProjectOrder and not in
			' request order.
			Me.dv.Sort = "ProjectOrder"

			Me.rpt.DataSource = Me.dv

			Me.rpt.clientLabel = Helper.OverrideBlank(parms("clientLabel"), "Client")
			Me.rpt.clientFullName = Helper.OverrideBlank(parms("clientFullName"))
			Me.rpt.projectFullName = Helper.OverrideBlank(parms("projectFullName"))
			Me.rpt.includeAssignedUsers = includeAssignedUsers
			Me.rpt.includeDueComment = Helper.OverrideBlank(parms("includeDueComment"), False)
			Me.rpt.includePlanStartDate = includePlanStartDate
			Me.rpt.teamName = teamName


			' Base errors skip the report run, but the end time is still set and the response is
			' returned.
			If Not MyBase.errorsExist Then
				MyBase.runReport()
			End If

			Me.setEndTime()
			Return Me.response

		End Function

		Private Function getAssignedUsers(taskKey As Long) As String
			' Assigning RowFilter replaces the previous task's filter, so the view holds only this
			' task's pairs.
			Me.dvAssignedUsers.RowFilter = "TaskKey = " & taskKey
			If Me.dvAssignedUsers.Count > 0 Then
				Dim arrUsers As New ArrayList
				Dim userKey As Long
				For Each drv As DataRowView In Me.dvAssignedUsers
					userKey = Helper.OverrideNull(drv("UserKey"), 0)
					' A pair whose user is not in the list is skipped. When several list rows
					' share a UserKey, only the first is used.
					Me.dvUserList.RowFilter = "UserKey = " & userKey
					If Me.dvUserList.Count > 0 Then
						If Me.initialsOnly Then
							arrUsers.Add(Helper.OverrideNull(Me.dvUserList(0)("Initials")))
						Else
							arrUsers.Add(Helper.OverrideNull(Me.dvUserList(0)("UserName")))
						End If
					End If
				Next
				Dim allUsers As String()

				allUsers = arrUsers.ToArray(GetType(String))
				' Names are joined by a bare comma, in the view's row order. If pairs exist but
				' none match a user, the joined array is empty.
				Return Join(allUsers, ",")
			Else
				Return ""
			End If
		End Function
	End Class

End Namespace
