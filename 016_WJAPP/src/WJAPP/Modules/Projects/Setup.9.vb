' Applies partial edits to a project record and manages its billing schedule steps.
' updateProjectsGrid reads the stored project row first and compares its complete and start dates
' with the submitted values to decide whether to reschedule and what to audit. It then changes the
' status through a stored procedure and builds one UPDATE from only the fields whose Update flag
' is 1. After writing, it reloads the row so that change logging, automation events and status
' notifications see the new values next to the old row. copyBillingSchedule duplicates one
' schedule step when given a key and returns the refreshed schedule list whenever initRequest
' succeeds.
Imports com.TheSilentGroup.Fluorine
Imports System
Imports System.Web
Imports System.Data
Imports System.Data.SqlClient
Imports System.Collections
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Projects
Partial Public Class Setup : Inherits RemoteObjectHandler : Implements IValidation

	''' <summary>
	''' Returns -251 when a changed due date fails validProjectDate and -250 when a changed start
	''' date fails it; both checks return before anything is written. Otherwise it returns
	''' projectKey. cols is an optional comma-separated list that limits which status notifications
	''' fire, and it is also passed to logChanges.
	''' </summary>
	Private Function updateProjectsGrid(project As ASObject, Optional cols As String = "") As Long
		Dim projectKey As Integer = u.OverrideBlank(project("ProjectKey"), 0, "")
		Dim customerKey As Integer = u.OverrideBlank(project("CampaignKey"), 0, "")
		Dim sql As String = ""
		Dim set1Sql As String = ""
		Dim set2Sql As String = ""
		Dim changesDetected As Boolean = False   'This flag is set if any changes are made to the project row that are important enough to flag the project
		Dim isReschedule As Boolean = False
		Dim auditChangeDetected_Started As Boolean = False
		' The row is read before any write on purpose: it is the "before" state for the date
		' comparisons, the audit messages, logChanges and the status-change checks near the end.
		Dim prevRow As DataRow = f.GetProjectRow(projectKey)
		Dim prevProjectStatusKey = u.OverrideNull(prevRow("ProjectStatusKey"), 0)
		Dim auditMsg As String = ""
		' There are three cases: a stored date changed to a different date, a stored date blanked,
		' or no stored date but one submitted. Each sets isReschedule and changesDetected. The
		' comparison uses the submitted value even when UpdateProjectDueDate is not 1, so a
		' reschedule can run without CompleteDate being written.
		If Not IsDBNull(prevRow("CompleteDate")) Then
			If u.OverrideBlank(project("ProjectDueDate")).Length > 0 Then
				If CDate(u.OverrideBlank(prevRow("CompleteDate"))) <> CDate(u.OverrideBlank(project("ProjectDueDate"))) Then
					changesDetected = True
					isReschedule = True
					auditMsg = "Complete Date was changed from " & prevRow("CompleteDate") & " to " & u.FormatDate(u.OverrideBlank(project("ProjectDueDate")), culture, 0)
				End If
			Else
				isReschedule = True
				changesDetected = True
				auditMsg = "Complete Date '" & prevRow("CompleteDate") & "' was removed"	'was set to a NULL date
			End If
		Else
			If u.OverrideBlank(project("ProjectDueDate")).Length > 0 Then
				isReschedule = True
				changesDetected = True
				auditMsg = "Complete Date was updated to " & u.FormatDate(u.OverrideBlank(project("ProjectDueDate")), culture, 0)
			End If
		End If
		' Validation only applies when the date changed and is non-blank. Removing a date skips
		' it.
		If isReschedule And u.OverrideBlank(project("ProjectDueDate")).Length > 0 Then
			If Not validProjectDate(project, CDate(project("ProjectDueDate"))) Then Return -251	'due date must be same or later than start date
		End If

		Dim oldStartAuditMsg = ""
		If Not IsDBNull(prevRow("StartDate")) Then
			If u.OverrideBlank(project("ProjectStartDate")).Length > 0 Then
				If CDate(u.OverrideBlank(prevRow("StartDate"))) <> CDate(u.OverrideBlank(project("ProjectStartDate"))) Then
					changesDetected = True
					auditChangeDetected_Started = True
					oldStartAuditMsg = "Start Date was changed from " & prevRow("StartDate") & " to " & u.FormatDate(u.OverrideBlank(project("ProjectStartDate")), culture, 0)
				End If
			Else
				auditChangeDetected_Started = True
				changesDetected = True
				oldStartAuditMsg = "Start Date '" & prevRow("StartDate") & "' was removed"		'was set to a NULL date
			End If
		Else
			If u.OverrideBlank(project("ProjectStartDate")).Length > 0 Then
				auditChangeDetected_Started = True
				changesDetected = True
				oldStartAuditMsg = "Start Date was updated to " & u.FormatDate(u.OverrideBlank(project("ProjectStartDate")), culture, 0)
			End If
		End If
		If auditChangeDetected_Started And u.OverrideBlank(project("ProjectStartDate")).Length > 0 Then
			' The same check for the start date. This still happens before any database write, so
			' a rejected start date leaves the row untouched.
			If Not validProjectDate(project, CDate(project("ProjectStartDate"))) Then Return -250 'due date must be same or later than start date
		End If

		' The status goes through its own procedure rather than the generic UPDATE below. A
		' negative return is mapped to an error code, but processing continues and the other
		' fields are still saved.
		If u.OverrideBlank(project("UpdateProjectStatus"), 0, "") = 1 Then
			d.RemoveParameters(False)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@ProjectKey", projectKey)
			d.AddParameter("@ProjectStatusKey", project("ProjectStatusKey"))
			d.ExecNonQuery("sptProjectUpdateStatus")

			If d.ReturnValue < 0 Then
				Select Case d.ReturnValue
					Case -1
						'Update a row that does not longer exist
						appendError("-6", "row")
					Case -2
						'Invalid company key
						appendError("-16", "row")
					Case -3
						'User has insufficient rights to update this record
						appendError("-14", "row")
				End Select
			End If
		End If

		sql = ""
		' Clears parameters left from the status call so that only the parameters of the dynamic
		' SET clause are bound to the text command.
		d.RemoveParameters(False)

		' Each block follows the same pattern: when the Update flag is 1, bind a parameter and
		' append "Column = @param,". The trailing comma is absorbed by the DateUpdated assignment
		' added later. For example, with only UpdateOffice and UpdatePM set, the clause becomes
		' "OfficeKey = @officeKey,ProjectManager = @projectManagerKey, DateUpdated =
		' GETUTCDATE()".
		If u.OverrideBlank(project("UpdateProjectBillingStatus"), 0, "") = 1 Then
			d.AddParameter("projectBillingStatusKey", SqlDbType.Int, u.OverrideBlank(project("ProjectBillingStatusKey")))
			sql += "ProjectBillingStatusKey = @projectBillingStatusKey,"
		End If
		If u.OverrideBlank(project("UpdateOffice"), 0, "") = 1 Then
			d.AddParameter("officeKey", SqlDbType.Int, u.OverrideBlank(project("OfficeKey")))
			sql += "OfficeKey = @officeKey,"
		End If
		If u.OverrideBlank(project("UpdateProjectType"), 0, "") = 1 Then
			d.AddParameter("projectTypeKey", SqlDbType.Int, u.OverrideBlank(project("ProjectTypeKey")))
			sql += "ProjectTypeKey = @projectTypeKey,"
		End If
		If u.OverrideBlank(project("UpdateAM"), 0, "") = 1 Then
			' A key of 0 or blank is bound as DBNull, so the column is cleared rather than set to
			' 0. The PM, BM, planning project and campaign blocks do the same.
			d.AddParameter("accountManager", SqlDbType.Int, IIf(u.OverrideBlank(project("AccountManager"), 0, "") > 0, u.OverrideBlank(project("AccountManager")), DBNull.Value))
			sql += "AccountManager = @accountManager,"
		End If
		If u.OverrideBlank(project("UpdatePM"), 0, "") = 1 Then
			d.AddParameter("projectManagerKey", SqlDbType.Int, IIf(u.OverrideBlank(project("ProjectManagerKey"), 0, "") > 0, u.OverrideBlank(project("ProjectManagerKey")), DBNull.Value))
			sql += "ProjectManager = @projectManagerKey,"
		End If
		If u.OverrideBlank(project("UpdateBM"), 0, "") = 1 Then
			d.AddParameter("billingManagerKey", SqlDbType.Int, IIf(u.OverrideBlank(project("BillingManagerKey"), 0, "") > 0, u.OverrideBlank(project("BillingManagerKey")), DBNull.Value))
			sql += "BillingManagerKey = @billingManagerKey,"
		End If
		If u.OverrideBlank(project("UpdateKeyPeople1"), 0, "") = 1 Then
			d.AddParameter("keyPeople1", SqlDbType.Int, u.OverrideBlank(project("KeyPeople1")))
			sql += "KeyPeople1 = @keyPeople1,"
		End If
		If u.OverrideBlank(project("UpdateKeyPeople2"), 0, "") = 1 Then
			d.AddParameter("keyPeople2", SqlDbType.Int, u.OverrideBlank(project("KeyPeople2")))
			sql += "KeyPeople2 = @keyPeople2,"
		End If
		If u.OverrideBlank(project("UpdateKeyPeople3"), 0, "") = 1 Then
			d.AddParameter("keyPeople3", SqlDbType.Int, u.OverrideBlank(project("KeyPeople3")))
			sql += "KeyPeople3 = @keyPeople3,"
		End If
		If u.OverrideBlank(project("UpdateKeyPeople4"), 0, "") = 1 Then
			d.AddParameter("keyPeople4", SqlDbType.Int, u.OverrideBlank(project("KeyPeople4")))
			sql += "KeyPeople4 = @keyPeople4,"
		End If
		If u.OverrideBlank(project("UpdateKeyPeople5"), 0, "") = 1 Then
			d.AddParameter("keyPeople5", SqlDbType.Int, u.OverrideBlank(project("KeyPeople5")))
			sql += "KeyPeople5 = @keyPeople5,"
		End If
		If u.OverrideBlank(project("UpdateKeyPeople6"), 0, "") = 1 Then
			d.AddParameter("keyPeople6", SqlDbType.Int, u.OverrideBlank(project("KeyPeople6")))
			sql += "KeyPeople6 = @keyPeople6,"
		End If
		If u.OverrideBlank(project("UpdateStatusNotes"), 0, "") = 1 Then
			' Notes are bound as NVarChar with length 4000.
			d.AddParameter("statusNotes", SqlDbType.NVarChar, 4000, u.OverrideBlank(project("StatusNotes")))
			sql += "StatusNotes = @statusNotes,"
		End If
		If u.OverrideBlank(project("UpdateDetailNotes"), 0, "") = 1 Then
			d.AddParameter("detailedNotes", SqlDbType.NVarChar, 4000, u.OverrideBlank(project("DetailedNotes")))
			sql += "DetailedNotes = @detailedNotes,"
		End If
		If u.OverrideBlank(project("UpdateClientNotes"), 0, "") = 1 Then
			d.AddParameter("clientNotes", SqlDbType.NVarChar, 4000, u.OverrideBlank(project("ClientNotes")))
			sql += "ClientNotes = @clientNotes,"
		End If
		If u.OverrideBlank(project("UpdateClientProjectNumber"), 0, "") = 1 Then
			d.AddParameter("clientProjectNumber", SqlDbType.VarChar, 200, u.OverrideBlank(project("ClientProjectNumber")))
			sql += "ClientProjectNumber = @clientProjectNumber,"
		End If
		If u.OverrideBlank(project("UpdatePlanningProjectKey"), 0, "") = 1 Then
			d.AddParameter("planningProjectKey", SqlDbType.Int, IIf(u.OverrideBlank(project("PlanningProjectKey"), 0, "") > 0, u.OverrideBlank(project("PlanningProjectKey")), DBNull.Value))
			sql += "PlanningProjectKey = @planningProjectKey,"
		End If
		If u.OverrideBlank(project("UpdateProjectDueDate"), 0, "") = 1 Then
			' The submitted ProjectDueDate is stored in the CompleteDate column, which is the
			' column the earlier comparison reads from prevRow.
			d.AddParameter("projectDueDate", SqlDbType.SmallDateTime, u.OverrideBlank(project("ProjectDueDate")))
			sql += "CompleteDate = @projectDueDate,"
		End If
		If u.OverrideBlank(project("UpdateProjectStartDate"), 0, "") = 1 Then
			d.AddParameter("projectStartDate", SqlDbType.SmallDateTime, u.OverrideBlank(project("ProjectStartDate")))
			sql += "StartDate = @projectStartDate,"
		End If
		If u.OverrideBlank(project("UpdateCampaign"), 0, "") = 1 Then
			d.AddParameter("campaignKey", SqlDbType.Int, IIf(u.OverrideBlank(project("CampaignKey"), 0, "") > 0, u.OverrideBlank(project("CampaignKey")), DBNull.Value))
			sql += "CampaignKey = @campaignKey,"
		End If
		If u.OverrideBlank(project("UpdateProjectColor"), 0, "") = 1 Then
			' A blank colour becomes NULL. Non-blank values are bound as VarChar with length 10.
			d.AddParameter("projectColor", SqlDbType.VarChar, 10, IIf(u.OverrideBlank(project("ProjectColor")).Length > 0, u.OverrideBlank(project("ProjectColor")), DBNull.Value))
			sql += "ProjectColor = @projectColor,"
		End If
		' When no flag is set, no UPDATE runs and DateUpdated keeps its old value.
		If sql.Length > 0 Then
			set1Sql = "UPDATE p SET "
			set1Sql += sql & " DateUpdated = GETUTCDATE()"
			set1Sql += " FROM tProject p (nolock) WHERE ProjectKey = " & projectKey.ToString
			Try
				d.ExecNonQuery(CommandType.Text, set1Sql, True)

				'Create an event assignment if new PM assigned
				If u.OverrideBlank(project("UpdatePM"), 0, "") = 1 Then
					If u.OverrideBlank(project("ProjectManagerKey"), 0, "") > 0 Then
						d.RemoveParameters(False)
						d.AddParameter("@ProjectKey", projectKey)
						d.AddParameter("@UserKey", u.SQLValue(project("ProjectManagerKey"), False))
						d.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
						d.ExecNonQuery("sptAssignmentInsert")
					End If
				End If

				'Create an event assignment if new AM assigned
				If u.OverrideBlank(project("UpdateAM"), 0, "") = 1 Then
					If u.OverrideBlank(project("AccountManager"), 0, "") > 0 Then
						d.RemoveParameters(False)
						d.AddParameter("@ProjectKey", projectKey)
						d.AddParameter("@UserKey", u.SQLValue(project("AccountManager"), False))
						d.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
						d.ExecNonQuery("sptAssignmentInsert")
					End If
				End If

			Catch ex As Exception
				appendError("There was an error updating the project record.", "row")
			End Try

		End If
		Dim projectNumber As String = u.OverrideBlank(project("ProjectNumber"))
		Dim sendInvalidDatesEmailsTo As New ArrayList

		' Rescheduling happens after the write, so it sees the dates just saved. Any start or
		' complete date change triggers it.
		If changesDetected Then
			'Reschedule this date
			f.RescheduleProject(projectKey, userKey, automationList, False)
		End If
		' Old values are taken from prevRow. billingStatusKey is compared with the reloaded row
		' below to detect a billing status change.
		Dim accountManagerKey As Long = u.OverrideNull(prevRow("AccountManager"), 0)
		Dim billingManagerKey As Long = u.OverrideNull(prevRow("BillingManagerKey"), 0)
		Dim billingStatusKey As Long = u.OverrideNull(prevRow("ProjectBillingStatusKey"), 0)

		Dim detailedNotes As String = u.OverrideBlank(prevRow("DetailedNotes"))
		Dim clientNotes As String = u.OverrideBlank(prevRow("ClientNotes"))
		Dim statusNotes As String = u.OverrideBlank(prevRow("StatusNotes"))
		Dim clientProjectNumber As String = u.OverrideBlank(prevRow("ClientProjectNumber"))
		Dim officeKey As String = u.OverrideBlank(prevRow("OfficeKey"))
		
		'Log these changes
		Dim selectedEmailAddr As New ASObject()
		' Turns cols into a lookup set. For example, "productionDashProjectStatus" alone enables
		' only the status notification block.
		If cols.Length > 0 Then
			Dim colList() As String = cols.Split(New Char() {","})
			For Each colName As String In colList
				selectedEmailAddr(colName) = True
			Next
		End If

		'Update the project notifications (needs new values)
		project = u.getASObjectFromDataRow(f.GetProjectRow(projectKey), False)

		' logChanges receives the reloaded row and the old row. When it returns True, the schedule
		' is refreshed for this project.
		If logChanges(project, prevRow, cols) Then Schedule.scheduleUpdatedRTN(companyKey, userKey, projectKey)

		' An empty cols enables every notification. Otherwise the matching key must be present.
		If (cols.Length = 0) Or (selectedEmailAddr("productionDashProjectBillingStatus") IsNot Nothing) Then
			If billingStatusKey <> u.OverrideBlank(project("ProjectBillingStatusKey"), 0, "") Then
				addAutomationEvent("project", "billingStatus", projectKey, billingStatusKey, project("ProjectBillingStatusKey"))
				' The final True marks this as a billing status notification, unlike the plain
				' status call below.
				notifyProjectStatusUsers(projectKey, billingStatusKey, CType(project("ProjectBillingStatusKey"), Long), companyKey, userKey, userEmail, True)
			End If
		End If

		If (cols.Length = 0) Or (selectedEmailAddr("productionDashProjectStatus") IsNot Nothing) Then
			' prevProjectStatusKey was read before sptProjectUpdateStatus ran, so a successful
			' status change shows up here as a difference.
			If prevProjectStatusKey <> u.OverrideBlank(project("ProjectStatusKey"), 0, "") Then
				addAutomationEvent("project", "status", projectKey, prevProjectStatusKey, project("ProjectStatusKey"))

				notifyProjectStatusUsers(projectKey, prevProjectStatusKey, CType(project("ProjectStatusKey"), Long), companyKey, userKey, userEmail)
			End If
		End If

		'Audit changes
		If isReschedule Then
			' Audit entries use the messages built during the date comparisons. They are written
			' only when the matching date changed.
			f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Complete Date Changed", projectKey, auditMsg, projectNumber)
		End If
		If auditChangeDetected_Started Then
			f.LogEvent(companyKey, userKey, "Project", projectKey, "Project Start Date Changed", projectKey, oldStartAuditMsg, projectNumber)
		End If
		' A successful update returns the positive project key, which callers can tell apart from
		' the -250 and -251 codes.
		Return projectKey
	End Function

	''' <summary>
	''' A shared wrapper that creates its own Functions instance on each call, so it can be used
	''' without a handler instance. It passes every argument straight through.
	''' </summary>
	Public Shared Sub notifyProjectStatusUsers(projectKey As Long, oldStatusKey As Long, newStatusKey As Long, companyKey As Long, userKey As Long, userEmail As String, Optional billingStatusUpdated As Boolean = False)
		Dim f As New GALTEVIO.Framework.Functions
		f.notifyProjectStatusUsers(projectKey, oldStatusKey, newStatusKey, companyKey, userKey, userEmail, billingStatusUpdated)
	End Sub

	''' <summary>
	''' When billingScheduleKey is 0 or missing, no copy is made and the call just returns the
	''' project's current billing schedule list.
	''' </summary>
	Function copyBillingSchedule(request As ASObject) As ASObject
		If Not initRequest(request) Then Return response
		Dim billingScheduleKey As Long = u.OverrideBlank(parms("billingScheduleKey"), 0, "")
		Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0, "")
		Dim projectRow As DataRow = f.GetProjectRow(projectKey)
		' The project number is read only for the audit entry below.
		Dim projectNumber As String = projectRow("ProjectNumber")
		If billingScheduleKey > 0 Then
			d.RemoveParameters(False)
			d.AddParameter("@BillingScheduleKey", billingScheduleKey)
			Dim bsRow As DataRow = d.ExecuteDataRow("sptBillingScheduleCopy")
			' A negative return is reported as error -103, with the source key and the
			' "editproject" context. Otherwise the procedure's return value is sent back as the
			' new step's key.
			If d.ReturnValue < 0 Then
				appendError("-103", "row", CStr(billingScheduleKey), "editproject")
			Else
				response("key") = d.ReturnValue
			End If
			' The event is logged whenever a copy was attempted, whether or not the procedure
			' reported an error.
			f.LogEvent(companyKey, userKey, "Project", projectKey, "Copied Billing Schedule Step", projectKey, "Billing Schedule Added/Copied", projectNumber)
		End If
		' Parameters are cleared again so that only @ProjectKey is bound when the list is
		' refreshed after a copy.
		d.RemoveParameters(False)
		d.AddParameter("@ProjectKey", projectKey)
		addTable(d.ExecuteDataTable("sptBillingScheduleGetList"), "billingScheduleList")
		Return response
	End Function

End Class
End Namespace
