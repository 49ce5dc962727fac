' Creates a new project from a request object sent by the client, in stages. It first resolves an
' optional source project whose tasks are copied. It then inserts the row through one of two
' stored procedures and carries data over from a lead, request or source project. Next it runs a
' full update with every detail field, and on success it applies follow-up work: rate settings,
' estimate contact, task date shifting, rescheduling, notification, logging, custom fields and
' user assignments. All database work goes through the inherited shared db object, so parameters
' are cleared before each command and only one command is built at a time. Early exits return the
' inherited response as built so far, while the normal end returns through setResponse.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Functions.Project
Imports GALTEVIO.Framework.Functions.Integration


Namespace Project


Partial Public Class ProjectSetup
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region " Add Project "

	''' <summary>
	''' Reads the project fields from parms("project") and other options from parms. It returns the
	''' response carrying projectKey, plus copyData, copyAttData or setClosed when those cases
	''' apply. Errors are recorded through appendError rather than thrown, except for database
	''' exceptions other than the row-size case.
	''' </summary>
	Public Function addNewProject(ByVal request As ASObject) As ASObject
		' Key of the project whose tasks are copied. It stays 0 when nothing is copied, and that 0
		' later skips the spec copy, the file copy data and the task date shift.
		Dim insertCopyTasksFromKey As Long
		Dim projectOfficeKey As Long
		' Stays Nothing unless a copy or template mode is chosen; Len(Nothing) is 0, so the source
		' lookup below is skipped in that case.
		Dim sCopyEstimateNum As String

		' Nothing below runs unless initRequest succeeds; parms, companyKey and userKey are only
		' read after this check.
		If Not initRequest(request, True, False) Then
			Return response
		End If

		Dim cf As New Framework.CustomFields
		Dim projectData As ASObject = parms("project")
		Dim projectKey As Long
		Dim projectNumber As String = ""
		Dim responseError As String = ""
		Dim bRequesterIsAssigned As Boolean = False
		Dim wjf As New GALTEVIO.Framework.Functions
		Dim copyTasksFrom As Short
		Dim requestKey As Long
		Dim leadKey As Long
		Dim oRow As DataRow

		' The copy mode is read with a default of 0 and decides which request field, if any, names
		' the source project.
		copyTasksFrom = Utilities.OverrideBlank(projectData("CopyTasksFrom"), 0, "")

		If copyTasksFrom = ProjectTasks.TaskCopySource.TaskNonCopy Then

		ElseIf copyTasksFrom = ProjectTasks.TaskCopySource.TaskCopyOrTitles Then
			sCopyEstimateNum = Utilities.OverrideBlank(projectData("CopyProjectNumber"))

		ElseIf copyTasksFrom = ProjectTasks.TaskCopySource.TaskTemplate Then
			' A template source is read from its own field, then recoded as TaskCopyOrTitles, so
			' the stored procedure receives the same CopyFrom value for a template as for a plain
			' copy.
			sCopyEstimateNum = Utilities.OverrideBlank(projectData("TemplateProjectNumber"))
			copyTasksFrom = ProjectTasks.TaskCopySource.TaskCopyOrTitles
		End If

		' Only a non-empty source number is validated; an empty one leaves insertCopyTasksFromKey
		' at 0 and no copy happens.
		If Len(sCopyEstimateNum) > 0 Then

			' The number is first looked up among projects of any active status. A result of 0
			' means no match, and only then is a second lookup run with the Template status and
			' different trailing arguments.
			insertCopyTasksFromKey = wjf.ValidProject(companyKey, sCopyEstimateNum, userKey, GALTEVIO.Framework.ProjectActiveStatus.All, 0, 0, 0)
			If insertCopyTasksFromKey = 0 Then
				'check for template
				insertCopyTasksFromKey = wjf.ValidProject(companyKey, sCopyEstimateNum, userKey, GALTEVIO.Framework.ProjectActiveStatus.Template, -1, 1, 0)
				' When both lookups return 0, the method stops before any insert, so no project
				' row is created for an unknown source number.
				If insertCopyTasksFromKey = 0 Then
					Me.appendError("The project number to copy is invalid", "row", "", "")
					Return response
				End If
			End If
		End If


		' The request key feeds both inserts and the update, and later triggers the request spec
		' copy, attachment copy data and requester assignment.
		requestKey = Utilities.OverrideBlank(projectData("RequestKey"), 0, "")
		' Only the exact value 1 turns this flag on; the flag is used later together with
		' requestKey to assign the requester user.
		If Utilities.OverrideBlank(projectData("AddRequesterToProject"), 0, "") = 1 Then bRequesterIsAssigned = True

		' For campaign segment conversions, the conversion key is overwritten with
		' CampaignSegmentKey. For example, ConvertEntityKey 12 with CampaignSegmentKey 40 sends 40
		' as @EntityKey. If CampaignSegmentKey is 0, the key becomes 0 and the plain insert branch
		' below is taken instead.
		If Utilities.OverrideBlank(projectData("ConvertEntity")) = "tCampaignSegment" Then
			If Utilities.OverrideBlank(projectData("ConvertEntityKey"), 0, "") = Utilities.OverrideBlank(projectData("CampaignSegmentKey"), 0, "") Then
			Else
				projectData("ConvertEntityKey") = Utilities.OverrideBlank(projectData("CampaignSegmentKey"), 0, "")
			End If
		End If

		' A conversion key of 0 means a plain new project through sptProjectCopy; any other value
		' goes through sptProjectCopyEntity with the source entity name and key.
		If Utilities.OverrideBlank(projectData("ConvertEntityKey"), 0, "") = 0 Then

			' The db object keeps parameters between commands, so each command starts by removing
			' the previous ones.
			db.RemoveParameters(False)
			db.AddParameter("@UserKey", SqlDbType.Int, userKey)
			db.AddParameter("@ProjectName", SqlDbType.VarChar, 100, Utilities.OverrideBlank(projectData("ProjectName")), 0, 0)
			db.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, Utilities.OverrideBlank(projectData("ProjectNumber")), 0, 0)
			db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			db.AddParameter("@ProjectStatusKey", SqlDbType.Int, Utilities.OverrideBlank(projectData("ProjectStatusKey"), 0, ""))
			db.AddParameter("@ProjectTypeKey", SqlDbType.Int, Utilities.OverrideBlank(projectData("ProjectTypeKey"), 0, ""))
			' Optional keys are wrapped in Utilities.DBValue with 0, while status, type and client
			' keys are passed as read.
			db.AddParameter("@ClientDivisionKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClientDivisionKey"), 0, ""), 0))
			db.AddParameter("@ClientProductKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClientProductKey"), 0, ""), 0))
			db.AddParameter("@OfficeKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("OfficeKey"), 0, ""), 0))
			db.AddParameter("@GLCompanyKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("GLCompanyKey"), 0, ""), 0))
			db.AddParameter("@ClassKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClassKey"), 0, ""), 0))
			db.AddParameter("@ClientKey", SqlDbType.Int, Utilities.OverrideBlank(projectData("ClientKey"), 0, ""))
			db.AddParameter("@RequestKey", SqlDbType.Int, Utilities.DBValue(requestKey, 0))
			' Receives 0 when no source project was resolved, alongside the normalized copy mode
			' in @CopyFrom.
			db.AddParameter("@CopyProjectKey", SqlDbType.Int, insertCopyTasksFromKey)
			db.AddParameter("@CopyEstimate", SqlDbType.Int, Utilities.OverrideBlank(projectData("CopyEstimate"), 0, ""))
			db.AddParameter("@CopyFrom", SqlDbType.Int, 16, copyTasksFrom, 0, 0)
			' The AccountManager value is sent as the estimate internal approver, while
			' @AccountManager itself is null here; the account manager is set by sptProjectUpdate
			' later.
			db.AddParameter("@EstimateInternalApprover", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("AccountManager"), 0, ""), 0))
			db.AddParameter("@AccountManager", SqlDbType.Int, DBNull.Value)
			db.AddParameter("@TeamKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("TeamKey"), 0, ""), 0))
			db.AddParameter("@LeadKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("LeadKey"), 0, ""), 0))
			db.AddParameter("@ProjectColor", SqlDbType.VarChar, 50, Utilities.OverrideBlank(projectData("ProjectColor")), 0, 0)
			db.AddParameter("@ModelYear", SqlDbType.VarChar, 10, Utilities.OverrideBlank(projectData("ModelYear")), 0, 0)

        db.AddParameter("@CampaignKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("CampaignKey"), 0, ""), 0))
        db.AddParameter("@DefaultRetainerKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("DefaultRetainerKey"), 0, ""), 0))
        ' Passes 1 as @IsLegacy through the overload that takes no SqlDbType.
        db.AddParameter("@IsLegacy", 1, 0, 0)
        ' Registers the output parameter that GetIdentity reads after either insert branch.
        db.AddIdentity("@oIdentity")

			' Negative return values are mapped to messages below; each case returns before the
			' identity is read, so the response then carries no projectKey.
			db.ExecNonQuery("sptProjectCopy")

			If db.ReturnValue < 0 Then
				Select Case db.ReturnValue
					Case -15
						Me.appendError("The client is not valid for the selected gl company", "row", "", "")
					Case -10
						Me.appendError("The project to copy from is missing some master tasks", "row", "", "")
					Case -2
						Me.appendError("This project number already exists on another project or as a campaign id", "row", "", "")
					Case -3
						Me.appendError("The client does not exist", "row", "", "")
					Case -5
						Me.appendError("You must specify an active retainer on the client record if their default billing method is retainer", "row", "", "")
					Case Else
						' Codes not listed above are still reported, with the raw return value in
						' the message.
						Me.appendError("An unexpected error occurred, error " & db.ReturnValue, "row", "", "")
                End Select
                Return response
            End If

		Else
			' Builds the same parameters as the plain insert, plus @Entity and @EntityKey, but
			' without @AccountManager and @DefaultRetainerKey.
			db.RemoveParameters(False)
			db.AddParameter("@UserKey", SqlDbType.Int, userKey)
			db.AddParameter("@ProjectName", SqlDbType.VarChar, 100, Utilities.OverrideBlank(projectData("ProjectName")), 0, 0)
			db.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, Utilities.OverrideBlank(projectData("ProjectNumber")), 0, 0)
			db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			db.AddParameter("@ProjectStatusKey", SqlDbType.Int, Utilities.OverrideBlank(projectData("ProjectStatusKey"), 0, ""))
			db.AddParameter("@ProjectTypeKey", SqlDbType.Int, Utilities.OverrideBlank(projectData("ProjectTypeKey"), 0, ""))
			db.AddParameter("@ClientDivisionKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClientDivisionKey"), 0, ""), 0))
			db.AddParameter("@ClientProductKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClientProductKey"), 0, ""), 0))
			db.AddParameter("@OfficeKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("OfficeKey"), 0, ""), 0))
			db.AddParameter("@GLCompanyKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("GLCompanyKey"), 0, ""), 0))
			db.AddParameter("@ClassKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClassKey"), 0, ""), 0))
			db.AddParameter("@ClientKey", SqlDbType.Int, Utilities.OverrideBlank(projectData("ClientKey"), 0, ""))
			db.AddParameter("@RequestKey", SqlDbType.Int, Utilities.DBValue(requestKey, 0))
			db.AddParameter("@CopyProjectKey", SqlDbType.Int, insertCopyTasksFromKey)
			db.AddParameter("@CopyEstimate", SqlDbType.Int, Utilities.OverrideBlank(projectData("CopyEstimate"), 0, ""))
			db.AddParameter("@CopyFrom", SqlDbType.Int, 16, copyTasksFrom, 0, 0)
			db.AddParameter("@EstimateInternalApprover", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("AccountManager"), 0, ""), 0))
			db.AddParameter("@TeamKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("TeamKey"), 0, ""), 0))
			db.AddParameter("@LeadKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("LeadKey"), 0, ""), 0))
			db.AddParameter("@Entity", SqlDbType.VarChar, 50, Utilities.OverrideBlank(projectData("ConvertEntity")), 0, 0)
			db.AddParameter("@EntityKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ConvertEntityKey"), 0, ""), 0))
            db.AddParameter("@ProjectColor", SqlDbType.VarChar, 50, Utilities.OverrideBlank(projectData("ProjectColor")), 0, 0)
			db.AddParameter("@ModelYear", SqlDbType.VarChar, 10, Utilities.OverrideBlank(projectData("ModelYear")), 0, 0)
			db.AddParameter("@CampaignKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("CampaignKey"), 0, ""), 0))
            db.AddParameter("@IsLegacy", 1, 0, 0)
            db.AddIdentity("@oIdentity")

			' Uses the same error codes as sptProjectCopy; only the -5 text differs slightly.
			db.ExecNonQuery("sptProjectCopyEntity")

			If db.ReturnValue < 0 Then
				Select Case db.ReturnValue
					Case -15
						Me.appendError("The client is not valid for the selected gl company", "row", "", "")
					Case -10
						Me.appendError("The project to copy from is missing some master tasks", "row", "", "")
					Case -2
						Me.appendError("This project number already exists on another project or as a campaign id", "row", "", "")
					Case -3
						Me.appendError("The client does not exist", "row", "", "")
					Case -5
						Me.appendError("You must specify a retainer on the client record if their default billing method is retainer", "row", "", "")
					Case Else
						Me.appendError("An unexpected error occurred, error " & db.ReturnValue, "row", "", "")
				End Select
				Return response
			End If

			' Only lead conversions write an event log entry here, recording the lead subject, the
			' new project name and the client company name.
			If Utilities.OverrideBlank(projectData("ConvertEntity")) = "tLead" Then
				wjf.LogEvent(userKey, "Opportunity", Utilities.OverrideBlank(projectData("ConvertEntityKey"), 0, ""), "Converted To Project", 0, "Opportunity Subject: " & Utilities.OverrideBlank(projectData("LeadSubject")) & " was converted to project name: " & Utilities.OverrideBlank(projectData("ProjectName")), wjf.GetCompanyName(Utilities.OverrideBlank(projectData("ClientKey"), 0, "")), "", 0)

			End If

		End If

    	' Both insert branches registered @oIdentity, so this reads the new project key whichever
    	' procedure ran.
    	projectKey = db.GetIdentity("@oIdentity")
    	response("projectKey") = projectKey

		'copy custom fields
		leadKey = Utilities.OverrideBlank(projectData("LeadKey"), 0, "")
		If leadKey > 0 Then
			copySpecs("Lead", leadKey, projectKey)

			' Copies the lead's work type custom rows to the new project by selecting them under
			' the tProject entity and the new key.
			Dim sSQL As String = "INSERT tWorkTypeCustom (Entity, EntityKey, WorkTypeKey, Subject, Description)" & _
				" SELECT 'tProject', " & projectKey & ", WorkTypeKey, Subject, Description" & _
				" FROM tWorkTypeCustom (nolock)" & _
				" WHERE Entity = 'tLead'" & _
				" AND EntityKey = " & leadKey
			db.RemoveParameters(False)
			db.ExecNonQuery(CommandType.Text, sSQL, True)

			' Moves all of the lead's activities onto the project as Diary entries. The link
			' insert below selects by the same LeadKey, so both statements cover the same activity
			' set.
			sSQL = "UPDATE tActivity SET ProjectKey = " & projectKey.ToString & ", ActivityEntity = 'Diary'" & _
					" WHERE LeadKey = " & leadKey.ToString
			db.RemoveParameters(False)
			db.ExecNonQuery(CommandType.Text, sSQL, True)

			sSQL = "INSERT tActivityLink (ActivityKey, Entity, EntityKey)" & _
				" SELECT ActivityKey, 'tProject', " & projectKey.ToString
			sSQL = sSQL & " FROM tActivity (NOLOCK)" & _
				" WHERE LeadKey = " & leadKey.ToString
			db.RemoveParameters(False)
			db.ExecNonQuery(CommandType.Text, sSQL, True)

		End If

		' Request specs are copied only for a positive request key.
		If requestKey > 0 Then
			copySpecs("ProjectRequest", requestKey, projectKey)
		End If

		' A flag value of 1 writes CustomFieldKey directly; sptProjectUpdate also receives the
		' same key later.
		If Utilities.OverrideBlank(projectData("UpdateCustomFieldKey"), 0, "") = 1 Then
			db.RemoveParameters(False)
			db.AddParameter("@CustomFieldKey", SqlDbType.Int, Utilities.OverrideBlank(projectData("CustomFieldKey"), 0, ""))
			db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
			db.ExecNonQuery(CommandType.Text, "Update tProject Set CustomFieldKey = @CustomFieldKey Where ProjectKey = @ProjectKey", True)
		End If

		' Source project specs are copied after the lead and request specs.
		If insertCopyTasksFromKey > 0 Then
			copySpecs("Project", insertCopyTasksFromKey, projectKey)
		End If

		' The project number and office are read back from the stored row. The update and the
		' event log then use that stored number rather than the requested one. If no row returns,
		' they stay "" and 0.
		oRow = wjf.GetProjectRow(projectKey)
		If Not oRow Is Nothing Then
			projectNumber = Utilities.OverrideNull(oRow("ProjectNumber")).Trim
			projectOfficeKey = Utilities.OverrideNull(oRow("OfficeKey"), 0)
		End If
		' The file copy is not done here; the source key, destination office and new key are
		' handed back in copyData for the caller to act on.
		If insertCopyTasksFromKey > 0 And Utilities.OverrideBlank(projectData("CopyFiles"), 0, "") = 1 Then
			Dim files As New ASObject()
			files("copyProjectKey") = insertCopyTasksFromKey
			files("destOfficeKey") = projectOfficeKey
			files("projectKey") = projectKey
			response("copyData") = files
		End If

		' Errors appended by the steps above stop the method here. The project row already exists
		' at this point, and the detail update is skipped.
		If errorsExist Then
			Return response
		End If

		' The full update sends every detail field for the new project, keyed by the identity read
		' above.
		db.RemoveParameters(False)
		db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
		db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
		db.AddParameter("@ProjectName", SqlDbType.VarChar, 100, Utilities.OverrideBlank(projectData("ProjectName")), 0, 0)
		' Uses the number read back from the stored row.
		db.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, projectNumber, 0, 0)
		db.AddParameter("@ProjectTypeKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ProjectTypeKey"), 0, ""), 0))
		db.AddParameter("@ClientDivisionKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClientDivisionKey"), 0, ""), 0))
		db.AddParameter("@ClientProductKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClientProductKey"), 0, ""), 0))
		db.AddParameter("@ClientKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClientKey"), 0, ""), 0))
		db.AddParameter("@CampaignKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("CampaignKey"), 0, ""), 0))
		db.AddParameter("@ClientProjectNumber", SqlDbType.VarChar, 200, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClientProjectNumber"))), 0, 0)
		db.AddParameter("@RequestKey", SqlDbType.Int, Utilities.DBValue(requestKey, 0))
		db.AddParameter("@BillingContact", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("BillingContact"), 0, ""), 0))
		db.AddParameter("@BillingManagerKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("BillingManagerKey"), 0, ""), 0))
		db.AddParameter("@CustomFieldKey", SqlDbType.Int, Utilities.OverrideBlank(projectData("CustomFieldKey"), 0, ""))
		db.AddParameter("@OfficeKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("OfficeKey"), 0, ""), 0))
		db.AddParameter("@GLCompanyKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("GLCompanyKey"), 0, ""), 0))
		db.AddParameter("@ClassKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClassKey"), 0, ""), 0))
		db.AddParameter("@AccountManager", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("AccountManager"), 0, ""), 0))
		db.AddParameter("@Closed", Utilities.OverrideBlank(projectData("Closed"), 0, ""), 0, 0)
		db.AddParameter("@ProjectStatusKey", SqlDbType.Int, Utilities.OverrideBlank(projectData("ProjectStatusKey"), 0, ""))
		db.AddParameter("@ProjectBillingStatusKey", SqlDbType.Int, 10, Utilities.DBValue(Utilities.OverrideBlank(projectData("ProjectBillingStatusKey"), 0, ""), 0), 0, 0)
		db.AddParameter("@StatusNotes", SqlDbType.VarChar, 100, Utilities.DBValue(Utilities.OverrideBlank(projectData("StatusNotes"))), 0, 0)
		db.AddParameter("@DetailedNotes", SqlDbType.VarChar, 4000, Utilities.DBValue(Utilities.OverrideBlank(projectData("DetailedNotes"))), 0, 0)
		db.AddParameter("@ClientNotes", SqlDbType.VarChar, 4000, Utilities.DBValue(Utilities.OverrideBlank(projectData("ClientNotes"))), 0, 0)
		db.AddParameter("@Description", SqlDbType.Text, Integer.MaxValue, Utilities.DBValue(Utilities.OverrideBlank(projectData("Description"))), 0, 0)
		db.AddParameter("@ImageFolderKey", SqlDbType.Int, Utilities.DBValue(Utilities.OverrideBlank(projectData("ImageFolderKey"), 0, ""), 0))
		db.AddParameter("@KeyPeople1", SqlDbType.Int, Utilities.OverrideBlank(projectData("KeyPeople1"), 0, ""))
		db.AddParameter("@KeyPeople2", SqlDbType.Int, Utilities.OverrideBlank(projectData("KeyPeople2"), 0, ""))
		db.AddParameter("@KeyPeople3", SqlDbType.Int, Utilities.OverrideBlank(projectData("KeyPeople3"), 0, ""))
		db.AddParameter("@KeyPeople4", SqlDbType.Int, Utilities.OverrideBlank(projectData("KeyPeople4"), 0, ""))
		db.AddParameter("@KeyPeople5", SqlDbType.Int, Utilities.OverrideBlank(projectData("KeyPeople5"), 0, ""))
		db.AddParameter("@KeyPeople6", SqlDbType.Int, Utilities.OverrideBlank(projectData("KeyPeople6"), 0, ""))
		db.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, Utilities.DBDateValue(Utilities.OverrideBlank(projectData("StartDate")), False), 0, 0)
		db.AddParameter("@CompleteDate", SqlDbType.SmallDateTime, 16, Utilities.DBDateValue(Utilities.OverrideBlank(projectData("CompleteDate")), False), 0, 0)
		' Workday flags default to 1 for Monday to Friday and 0 for Saturday and Sunday. A request
		' with only WorkSat 1 set therefore schedules six days.
		db.AddParameter("@WorkMon", SqlDbType.TinyInt, 16, Utilities.DBValue(Utilities.OverrideBlank(projectData("WorkMon"), 1, "")), 0, 0)
		db.AddParameter("@WorkTue", SqlDbType.TinyInt, 16, Utilities.DBValue(Utilities.OverrideBlank(projectData("WorkTue"), 1, "")), 0, 0)
		db.AddParameter("@WorkWed", SqlDbType.TinyInt, 16, Utilities.DBValue(Utilities.OverrideBlank(projectData("WorkWed"), 1, "")), 0, 0)
		db.AddParameter("@WorkThur", SqlDbType.TinyInt, 16, Utilities.DBValue(Utilities.OverrideBlank(projectData("WorkThur"), 1, "")), 0, 0)
		db.AddParameter("@WorkFri", SqlDbType.TinyInt, 16, Utilities.DBValue(Utilities.OverrideBlank(projectData("WorkFri"), 1, "")), 0, 0)
		db.AddParameter("@WorkSat", SqlDbType.TinyInt, 16, Utilities.DBValue(Utilities.OverrideBlank(projectData("WorkSat"), 0, "")), 0, 0)
		db.AddParameter("@WorkSun", SqlDbType.TinyInt, 16, Utilities.DBValue(Utilities.OverrideBlank(projectData("WorkSun"), 0, "")), 0, 0)
		' Schedule direction defaults to 1 when blank.
		db.AddParameter("@ScheduleDirection", SqlDbType.TinyInt, 16, Utilities.OverrideBlank(projectData("ScheduleDirection"), 1, ""), 0, 0)

		db.AddParameter("@FlightStartDate", SqlDbType.SmallDateTime, 16, Utilities.DBDateValue(Utilities.OverrideBlank(projectData("FlightStartDate")), False), 0, 0)
		db.AddParameter("@FlightEndDate", SqlDbType.SmallDateTime, 16, Utilities.DBDateValue(Utilities.OverrideBlank(projectData("FlightEndDate")), False), 0, 0)
		db.AddParameter("@FlightInterval", SqlDbType.TinyInt, 16, Utilities.DBValue(Utilities.OverrideBlank(projectData("FlightInterval"), 0, "")), 0, 0)

		db.AddParameter("@ProjectColor", SqlDbType.VarChar, 10, Utilities.OverrideBlank(projectData("ProjectColor")), 0, 0)
		db.AddParameter("@CampaignBudgetKey", Utilities.OverrideBlank(projectData("CampaignBudgetKey"), 0, ""), 0, 0)

		db.AddParameter("@TeamKey", Utilities.DBValue(Utilities.OverrideBlank(projectData("TeamKey"), 0, ""), 0), 0, 0)
		db.AddParameter("@LeadKey", Utilities.DBValue(Utilities.OverrideBlank(projectData("LeadKey"), 0, ""), 0), 0, 0)
		' AutoIDTask, NonBillable, Template and TimeRateSheetKey default to -1 when blank, not 0.
		db.AddParameter("@AutoIDTask", Utilities.OverrideBlank(projectData("AutoIDTask"), -1, ""), 0, 0)
		db.AddParameter("@SimpleSchedule", Utilities.OverrideBlank(projectData("SimpleSchedule"), 0, ""), 0, 0)
		db.AddParameter("@CampaignSegmentKey", Utilities.DBValue(Utilities.OverrideBlank(projectData("CampaignSegmentKey"), 0, ""), 0), 0, 0)
		db.AddParameter("@NonBillable", Utilities.OverrideBlank(projectData("NonBillable"), -1, ""), 0, 0)
		db.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, Utilities.DBValue(Utilities.OverrideBlank(projectData("BillingGroupKey"), 0, ""), 0), 0, 0)
		db.AddParameter("@ModelYear", SqlDbType.VarChar, 10, Utilities.OverrideBlank(projectData("ModelYear")), 0, 0)
		db.AddParameter("@Template", Utilities.OverrideBlank(projectData("Template"), -1, ""), 0, 0)

		db.AddParameter("@TimeRateSheetKey", Utilities.OverrideBlank(projectData("TimeRateSheetKey"), -1, ""), 0, 0)

		' Only the row-size error is turned into a user message, built with the client label from
		' parms. Any other exception is rethrown and ends the method.
		Try
			db.ExecNonQuery("sptProjectUpdate")
		Catch ex As Exception
			responseError = ex.Message
			If InStr(responseError, "Cannot create a row of size") > 0 Then
				responseError = "The information entered under the Status section is too large<br>"
				responseError = responseError & "Please reduce the text in Comments & Notes and or " & Utilities.OverrideBlank(parms("ClientLabel")) & " Status"
			Else
				Throw ex
			End If
		End Try

		' Runs on a negative return code or a captured row-size message. Both can be appended in
		' one call, and negative codes not listed add no code message.
		If db.ReturnValue < 0 Or Len(responseError) > 0 Then
			Dim ret As Long = db.ReturnValue
			Select Case ret
				Case -1
					Me.appendError("This project number already exists", "row", "", "")
				Case -2
					Me.appendError("You can not close a project unless it is set to an inactive production status", "row", "", "")
					' Codes -2 and -3 refuse closing, so the response also tells the caller to
					' reset the closed setting to 0.
					response("setClosed") = 0
				Case -3
					Me.appendError("You cannot close this project as it has unbilled transactions", "row", "", "")
					response("setClosed") = 0
				Case -4
					Me.appendError("GL transactions exist for that project and another client ", "row", "", "")
				Case -5
					Me.appendError("The company does not match the company on the retainer", "row", "", "")
				Case -6
					Me.appendError("The status you have selected has been removed from the system", "row", "", "")
				Case -7
					Me.appendError("The selected campaign is not for the project client, and the campaign is not set to Bill By Project", "row", "", "")
				Case -15
					Me.appendError("This project number already exists on a campaign id", "row", "", "")
			End Select
			If Len(responseError) > 0 Then Me.appendError(responseError, "row", "", "")
		Else

			'update tProject with title rate sheet and get from
			If Utilities.OverrideNull(parms("FromImportProcess"), 0) = 1 Then
				' Rate source and title rate sheet are written only for imports, after
				' sptProjectUpdate has succeeded.
				Dim sSQL As String = "UPDATE tProject set GetRateFrom = @GetRateFrom"
				sSQL = sSQL & ", TitleRateSheetKey = @TitleRateSheetKey"
				sSQL = sSQL & " WHERE ProjectKey = @ProjectKey"
				db.RemoveParameters(False)
				db.AddParameter("@GetRateFrom", SqlDbType.Int, Utilities.OverrideBlank(projectData("GetRateFrom"), 0, ""))
				db.AddParameter("@TitleRateSheetKey", SqlDbType.Int, Utilities.OverrideBlank(projectData("TitleRateSheetKey"), 0, ""))
				db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
				db.ExecNonQuery(CommandType.Text, sSQL, True)
				db.RemoveParameters(False)
			End If


			'set primary contact on estimate to the billing contact from the project
			db.ExecNonQuery(CommandType.Text, "UPDATE tEstimate SET PrimaryContactKey = BillingContact" & _
				" FROM tEstimate e (nolock)" & _
					" INNER JOIN tProject p (nolock) ON e.ProjectKey = p.ProjectKey" & _
				" WHERE p.ProjectKey = " & projectKey.ToString, True)

			'Check if the task were copied from another project and shift the dates of the tasks of the new project based on the PlanFlightStartDate and FlightStartDate of the projects
			If insertCopyTasksFromKey > 0 Then
				' Shifts the copied tasks' dates using the new and source project keys, only when
				' tasks were copied.
				db.RemoveParameters(False)
				db.AddParameter("@ProjectKey", projectKey, 0, 0)
				db.AddParameter("@CopyProjectKey", insertCopyTasksFromKey, 0, 0)
				db.ExecNonQuery("sptProjectCopyTasksShiftDates")
			End If

			' Rescheduling runs after the date shift, so it works from the shifted task dates.
			wjf.RescheduleProject(projectKey, Nothing, False, False)

			'notify users of add
			notifyUsersOfAdd(projectKey, Utilities.OverrideBlank(parms("clientLabel")), Utilities.OverrideBlank(parms("userName")), Utilities.OverrideBlank(parms("userEmail")))
			' The event log uses the company-keyed overload and records the number read back from
			' the row.
			wjf.LogEvent(companyKey, userKey, "Project", projectKey, "Project Added", projectKey, "", projectNumber, "", 0)

			' Custom field data is saved only when the request carries cfData. The order is init,
			' then setNewEntityKey with -1 and the new key, then saveData, then saveDataComplete
			' with the tProject names, response and CustomFieldKey column.
			If Not parms("cfData") Is Nothing Then
				cf.saveDataInit(db, parms("cfData"))
				cf.setNewEntityKey(-1, projectKey)
				cf.saveData()
				cf.saveDataComplete("Project", "tProject", "ProjectKey", response, "CustomFieldKey")
			End If
			'update billing contact in assignment
			If Utilities.OverrideBlank(projectData("AssignBillingContact"), 0, "") = 1 And Utilities.OverrideBlank(projectData("BillingContact"), 0, "") > 0 Then
				' The billing contact is assigned only when the flag is 1 and the contact key is
				' positive.
				db.RemoveParameters(False)
				db.AddParameter("@ProjectKey", projectKey, 0, 0)
				db.AddParameter("@UserKey", Utilities.OverrideBlank(projectData("BillingContact"), 0, ""), 0, 0)
				db.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
				db.ExecNonQuery("sptAssignmentInsert")
			End If


			' Set on the response in every successful update, even when empty. It gets projectKey
			' with requestKey and/or leadKey when those are positive.
			Dim copyAttData As New ASObject
			If requestKey > 0 Then
				copyAttData("projectKey") = projectKey
				copyAttData("requestKey") = requestKey
			End If
			' The requester is assigned only when a request exists and AddRequesterToProject was
			' 1.
			If requestKey > 0 And bRequesterIsAssigned Then
				db.RemoveParameters(False)
				db.AddParameter("@ProjectKey", projectKey, 0, 0)
				db.AddParameter("@UserKey", Utilities.OverrideBlank(projectData("RequesterKey"), 0, ""), 0, 0)
				db.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
				db.ExecNonQuery("sptAssignmentInsert")
			End If

			If leadKey > 0 Then
				copyAttData("projectKey") = projectKey
				copyAttData("leadKey") = leadKey
			End If
			response("copyAttData") = copyAttData

		End If

		' Runs after the success or error block, so the account manager and assigned users are
		' inserted even when sptProjectUpdate reported errors.
		If Utilities.OverrideBlank(projectData("AccountManager"), 0, "") > 0 Then
			db.RemoveParameters(False)
			db.AddParameter("@ProjectKey", projectKey, 0, 0)
			db.AddParameter("@UserKey", Utilities.OverrideBlank(projectData("AccountManager"), 0, ""), 0, 0)
			db.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
			db.ExecNonQuery("sptAssignmentInsert")
		End If

		' A missing assignedUsers list becomes an empty array, so the loop runs zero times.
		Dim aru As Array = IIf(parms("assignedUsers") Is Nothing, New Object() {}, parms("assignedUsers")) 'assigned resources
		For i As Integer = 0 To aru.Length - 1
			db.RemoveParameters(False)
			db.AddParameter("@ProjectKey", projectKey, 0, 0)
			' Each entry is indexed by UserKey, and a blank value defaults to 0.
			db.AddParameter("@UserKey", Utilities.OverrideBlank(aru(i)("UserKey"), 0, ""), 0, 0)
			db.AddParameter("@HourlyRate", SqlDbType.Money, DBNull.Value)
			db.ExecNonQuery("sptAssignmentInsert")
		Next

		' The normal end returns through setResponse, while the earlier exits return response
		' directly.
		Return setResponse()

	End Function


#End Region


End Class

End Namespace
