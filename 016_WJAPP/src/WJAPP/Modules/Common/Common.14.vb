#Region " File Information "
'===============================================================================
' Class: Common
' Description: Common module to hold all the global re-usable functions
'===============================================================================
#End Region		'File Information

#Region " Imports "
Imports com.TheSilentGroup.Fluorine
Imports System.Collections
#End Region		'Imports
Imports Aspose.Pdf
Imports Aspose.Pdf.Text
Imports System.IO
Imports nsoftware.IPWorks
Imports Aspose.Pdf.Facades
Imports Aspose.Pdf.Devices
Imports System.Net.Mail
Imports System.Web
Imports Aspose.Cells
Imports nsoftware.IPWorksSSL
Imports System.Runtime.InteropServices
Imports WJAPP.Framework.CommonObjects
Imports GALTEVIO.Framework
Namespace WJAPP.Modules.Common
Partial Public Class Common
	Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " skipApprover() "
	Public Function skipApprover(ByVal request As ASObject) As ASObject
		Try
			If Not initRequest(request, True) Then Return response
			Dim dbs As New DBSession
			Dim requestData As ASObject = parms("Data")
			Dim skipUsers As Object = parms("SkipUsers")
			' Blank keys fall back to 0 and a blank entity falls back to "", so an unrecognised
			' entity still goes through the whole skip, and sApproval then defaults to
			' tReviewRound below.
			Dim entityKey As Long = u.OverrideBlank(requestData("EntityKey"), 0)
			Dim entity As String = u.OverrideBlank(requestData("Entity"), "")
			Dim approvalStepKey As Long = u.OverrideBlank(requestData("ApprovalStepKey"), 0)
			Dim arrApproval As New ArrayList
			Dim sApproval As String = ""
			Dim ProjectRequestEntity As Boolean = False
			Dim CompleteCurrentStep As Boolean = False
			Dim entitySubject As String = ""
			If entity = "tChange" Then
				sApproval = "tChange"
			ElseIf entity = "tReviewRound" Then
				sApproval = "tReviewRound"
			ElseIf entity = "ProjectRequest" Then
				sApproval = "ProjectRequest"
				Dim customerUserKey As Long = 192832
				customerUserKey = u.OverrideBlank(d.ExecScalar(CommandType.Text, "SELECT UserKey FROM tUser WHERE UserID = 'kapost'"), 0)
				' CompleteCurrentStep becomes True only for a project request, when the
				' customization is on and the caller's key equals the key returned by the lookup.
				' It is later passed to getSubject for both the send and the complete subjects.
				If hasCustomization("CynoDorPRSubject") And userKey = customerUserKey Then
					CompleteCurrentStep = True
				End If
			End If
			' Any entity other than the three names above is routed as a review round in the
			' notification calls.
			If sApproval.Length = 0 Then
				sApproval = "tReviewRound"
			End If
			Dim f As New Functions
			' dbs holds the calling user and is passed to the notification calls inside the loop,
			' so it has to be loaded before the loop starts.
			dbs.Load("user", userKey)
			Dim approvalProcess As New ApprovalProcessV2App
			' One approvalProcess instance serves every skipped user, so ApprovalMoveStatus and
			' CurrentStep after the loop come from the last Approve call.
			For Each skipUser As Object In skipUsers
				approvalProcess.Approve(requestData("EntityKey"), ApprovalProcessV2App.ActionType.SKIP, "", "", userKey, skipUser("AssignedUserKey"), "", 0, entity)
				' NOTSET means the skip did not move the process. That user only adds error -1019,
				' and the loop goes on with the next user.
				If approvalProcess.ApprovalMoveStatus <> ApprovalProcessV2App.MoveStatus.NOTSET Then
					'revisado
					Dim msSubject As String = ""
					Dim assignedUserName As String = f.GetUserName(skipUser("AssignedUserKey"))
					' The step's Subject and EntityFullName build the skip subject. For example,
					' entity tChange, Subject "Logo" and EntityFullName "Client A" give "YOU HAVE
					' BEEN SKIPPED: change request - Logo - Client A".
					Dim changeRR As DataRow = f.GetRoundStepDetail(approvalStepKey, entity)
					Dim strEntity As String = ""
					Select Case entity
						Case "tChange"
							strEntity = "change request"
						Case "tReviewRound"
							strEntity = "review round"
						Case "ProjectRequest"
							strEntity = "project request"
					End Select
					If entity = "tChange" Then
						strEntity = "change request"
					End If
					msSubject = "YOU HAVE BEEN SKIPPED: " & strEntity & " - " & changeRR("Subject") & " - " & changeRR("EntityFullName")
					' The skipped user is emailed before the next approvers. sendSkipNotification
					' only sends for tChange and ProjectRequest, so skipping on a review round
					' sends no skip email.
					sendSkipNotification(skipUser("AssignedUserKey"), entityKey, entity, msSubject, approvalStepKey)
					Select Case entity
						Case "tChange"
							msSubject = getSubject(entityKey, entity, "send", approvalProcess)
						Case "tReviewRound"
							msSubject = getSubject(entityKey, entity, "send", approvalProcess)
						Case "ProjectRequest"
							' Only project requests pass the extra 1 and CompleteCurrentStep. For
							' an unrecognised entity no case matches, and msSubject keeps the skip
							' subject.
							msSubject = getSubject(entityKey, entity, "send", approvalProcess, 1, CompleteCurrentStep)
					End Select
					' Next approvers are notified only when the request sets EnableRouting to 1; a
					' blank value counts as 0.
					If u.OverrideBlank(requestData("EnableRouting"), 0) = 1 Then
						callNotifyApprovers(approvalProcess, sApproval, requestData("EntityKey"), "send", dbs, changeRR("Subject"), msSubject, True)
					End If
					d.RemoveParameters()
					' Re-reads the current step so that response("completed") carries its
					' Completed flag after this skip. The flag is left unset when the lookup
					' returns no row.
					d.AddParameter("@ApprovalStepKey", approvalProcess.CurrentStep("ApprovalStepKey"))
					Dim approvalStepHash As DataRow = d.ExecuteDataRow("sptApprovalStepGet")
					If d.Populated Then response("completed") = u.OverrideBlank(approvalStepHash("Completed"), 0)
					' On completion the "complete" subject replaces the send subject and is sent
					' to the step's notify users.
					If approvalProcess.ApprovalMoveStatus = ApprovalProcessV2App.MoveStatus.COMPLETED Then
						'revisado
						Select Case entity
							Case "tChange"
								msSubject = getSubject(entityKey, entity, "complete", approvalProcess)
							Case "tReviewRound"
								msSubject = getSubject(entityKey, entity, "complete", approvalProcess)
							Case "ProjectRequest"
								msSubject = getSubject(entityKey, entity, "complete", approvalProcess, 0, CompleteCurrentStep)
						End Select
						approvalProcess.NotifyNotifyUsers(sApproval, entityKey, "complete", dbs, "", msSubject)
					End If
				Else
					appendError("-1019", "row")
				End If
			Next
			' Runs once after all skips and uses the status left by the last Approve.
			If approvalProcess.ApprovalMoveStatus = ApprovalProcessV2App.MoveStatus.REJECTED Then
				'revisado
				If approvalProcess.CurrentStep.Item("AllApprove") = 1 Then
					d.RemoveParameters()
					d.AddParameter("@ApprovalStepKey", approvalProcess.CurrentStep("ApprovalStepKey"))
					Dim dvStepUser As DataView = d.ExecuteDataView("sptApprovalStepUserGetList")
					If d.Populated Then
						dvStepUser.RowFilter = "CompletedUser = 0"
						If dvStepUser.Count = 0 Then
							updateEntityStatus(approvalProcess.CurrentStep.Item("Entity"), approvalProcess.CurrentStep.Item("EntityKey"), GALTEVIO.Framework.Common.ApprovalProcessV2.EntityStatus.TEMPLATE_APPROVAL_REJECTED)
						End If
					End If
				Else
					updateEntityStatus(approvalProcess.CurrentStep.Item("Entity"), approvalProcess.CurrentStep.Item("EntityKey"), GALTEVIO.Framework.Common.ApprovalProcessV2.EntityStatus.TEMPLATE_APPROVAL_REJECTED)
				End If
				' On rejection the client gets rejected=1 and no step data.
				data.Add("rejected", 1)
			Else
				Dim entityApprovalSteps As Array
				' The refreshed steps, with their approval users and notify users, are returned so
				' the client can redraw the approval path.
				entityApprovalSteps = getApprovalStepsData(requestData("EntityKey"), requestData("Entity"))
				data.Add("steps", entityApprovalSteps)
				If approvalProcess.ApprovalMoveStatus = ApprovalProcessV2App.MoveStatus.COMPLETED Then
					'revisado
					If Not ProjectRequestEntity Then
						ProjectRequestEntity = True
					End If
					' Only change requests and project requests are closed here, and review rounds
					' get no status update. Change requests are marked completed and their
					' attachments copied; project requests are set to status 4.
					Select Case sApproval
						Case "tChange"
							d.RemoveParameters()
							d.AddParameter("@ChangeKey", entityKey)
							d.AddParameter("@UserKey", userKey)
							d.ExecNonQuery("sptChangeMarkCompleted")
							copyEntityAttachments("tChange", entityKey)
						Case "ProjectRequest"
							d.RemoveParameters()
							d.AddParameter("@RequestKey", entityKey)
							d.AddParameter("@UserKey", userKey)
							d.AddParameter("@Status", 4)
							d.ExecNonQuery("sptRequestUpdateStatus")
					End Select
				End If
			End If
			data.Add("entityHasBeenCompleted", ProjectRequestEntity)
		Catch ex As Exception
			' An exception inside the loop stops the remaining skips. Whatever was already added
			' to data or response stays in the reply.
			appendError(ex.Message, "row")
		End Try
		'
		Return setResponse()
		'
	End Function
#End Region		'skipApprover

#Region " updateApproverDueDate() "
	''' <summary>
	''' Sets or clears one approver's due date on one step. A blank DueDate writes NULL. Otherwise
	''' the date is read in the caller's time zone, which is index 35 when none is given, then
	''' converted to UTC and written as text. The response echoes approvalStepKey so the client can
	''' match the reply.
	''' </summary>
	Public Function updateApproverDueDate(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True) Then Return response
		Dim sql As String = ""
		Dim approvalStepKey As Long = u.OverrideBlank(parms("approvalStepKey"), 0)
		Dim timeZoneInd As Long = u.OverrideBlank(parms("timeZoneIndex"), 35)
		Dim userData As New ASObject
		userData = parms("userData")
		Dim strDueDate As String = ""
		Dim strDate As String = u.OverrideBlank(userData("DueDate"))
		If strDate.Length = 0 Then
			sql = "Update tApprovalStepUser Set  DueDate = NULL  Where ApprovalStepKey = " & u.DBValue(approvalStepKey).ToString() + " And AssignedUserKey = " & u.SQLKey(userData("AssignedUserKey"))
		Else
			' CType parses the string with the current culture. An unparseable date throws, and
			' because this method has no Try, the exception leaves the method without an error
			' response.
			strDueDate = u.ToUTCTime(CType(strDate, Date), timeZoneInd).ToString()
			sql = "Update tApprovalStepUser Set  DueDate = '" + strDueDate + "' Where ApprovalStepKey = " & u.DBValue(approvalStepKey).ToString() + " And AssignedUserKey = " & u.SQLKey(userData("AssignedUserKey"))
		End If
		d.ExecNonQuery(CommandType.Text, sql, True)
		response("approvalStepKey") = approvalStepKey
		Return setResponse()
	End Function
#End Region		'updateApproverDueDate

#Region " sendSkipNotification() "
	''' <summary>
	''' Emails a skipped approver, but only when the user row holds a valid address and
	''' processEmailPage returns a positive value; the sender is the caller's address. Change
	''' requests use the last-step-user template with the change subject and step key as
	''' replacements. Project requests use the approval-user template, fall back to "Project Request
	''' Review" when msSubject is blank, and pass "approvals" to sendMail. Any other entity sends
	''' nothing.
	''' </summary>
	Private Sub sendSkipNotification(ByVal assignedUserKey As Long, ByVal entityKey As Long, ByVal entity As String, ByVal msSubject As String, ByVal approvalStepKey As Long)
		'revisado
		Dim sbody As String = ""
		Dim userRow As DataRow
		userRow = f.GetUserRow(assignedUserKey)
		Select Case entity
			Case "tChange"
				Dim changeRequestRow As DataRow
				changeRequestRow = f.GetChangeRequestRow(entityKey)
				Dim strSubject As String = u.OverrideBlank(changeRequestRow("Subject"), "")
				If u.ValidateEMail(u.OverrideNull(userRow("Email"))) Then
					Dim email As New EmailV2(companyKey, assignedUserKey)
					Dim replace As New ASObject
					replace("action") = 0
					replace("approvalStepKey") = approvalStepKey
					replace("changeRequestSubject") = strSubject
					With email
						If .processEmailPage(EmailV2.EmailType.CHANGE_UPDATE_STATUS_LAST_APPROVALSTEP_USER, entityKey, Nothing, False, replace) > 0 Then
							.subject = msSubject
							.from = u.OverrideBlank(userEmail)
							.addTo(u.OverrideNull(userRow("Email")))
							.sendMail()
						End If
					End With
				End If
			Case "ProjectRequest"
				If u.ValidateEMail(u.OverrideNull(userRow("Email"))) Then
					Dim email As New EmailV2(companyKey, assignedUserKey)
					Dim replace As New ASObject
					replace("action") = 0
					Dim emailTokens As New ASObject
					emailTokens("CompanyKey") = companyKey
					emailTokens("UserKey") = assignedUserKey
					emailTokens("message") = ""
					emailTokens("action") = 0
					With email
						' Here replace goes in the third argument and the tokens go in the fifth,
						' whereas the change-request branch passes its replacements in the fifth.
						If .processEmailPage(EmailV2.EmailType.APPROVAL_USER, entityKey, replace, False, emailTokens) > 0 Then
							.subject = u.OverrideBlank(msSubject, "Project Request Review")
							.from = u.OverrideBlank(userEmail)
							.addTo(u.OverrideNull(userRow("Email")))
							.sendMail("approvals")
						End If
					End With
				End If
		End Select
	End Sub
#End Region		'sendSkipNotification

#Region "updateEntityStatus()"
	''' <summary>
	''' Writes the status through the entity's own stored procedure and records the caller's
	''' userKey. tChange and ProjectRequest are handled; any other entity, such as a review round,
	''' is left unchanged.
	''' </summary>
	Private Sub updateEntityStatus(ByVal entity As String, ByVal entityKey As Long, ByVal status As Integer)
		'revisado
		If entity = "tChange" Then
			d.RemoveParameters()
			d.AddParameter("@ChangeKey", entityKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@Status", status)
			d.ExecNonQuery("sptChangeUpdateStatus")
		End If
		If entity = "ProjectRequest" Then
			d.RemoveParameters()
			d.AddParameter("@RequestKey", entityKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@Status", status)
			d.ExecNonQuery("sptRequestUpdateStatus")
		End If
	End Sub
#End Region		'updateEntityStatus

#Region " getApprovalStepsData() "
	''' <summary>
	''' Builds one ASObject per approval step from tables 1 to 3 of sptApprovalStepEntityGet, which
	''' hold the steps, approval users and notify users; table 0 is not read. A step's due date is
	''' shown in the step's own time zone, falling back to the caller's. Approval users' due dates
	''' and reminders always use the caller's zone.
	''' </summary>
	Private Function getApprovalStepsData(ByVal entityKey As Long, ByRef entity As String) As Array
		Dim arrApprovalSteps As New ArrayList
		d.RemoveParameters()
		d.AddParameter("@EntityKey", entityKey)
		d.AddParameter("@Entity", entity)
		Dim ds As DataSet = d.ExecuteDataset("sptApprovalStepEntityGet")
		Dim dvApprovalStep As DataView = ds.Tables(1).DefaultView
		Dim dvApprovalUser As DataView = ds.Tables(2).DefaultView
		Dim dvNotifyUser As DataView = ds.Tables(3).DefaultView
		For Each drApprovalStep As DataRow In dvApprovalStep.Table.Rows
			Dim intApprovalStepKey As Integer = CInt(drApprovalStep("ApprovalStepKey"))
			' Narrows the approval users to this step. For example, step 42 gives "ApprovalStepKey
			' = 42", and the filter is reset on each pass.
			Dim rowFilter As String = "ApprovalStepKey = " & intApprovalStepKey.ToString()
			dvApprovalUser.RowFilter = rowFilter
			' The fallback zone is written back into the row, so the returned step carries the
			' zone that was used for its due date.
			drApprovalStep("TimeZoneIndex") = u.OverrideNull(drApprovalStep("TimeZoneIndex"), timeZoneIndex)
			If IsDate(u.OverrideNull(drApprovalStep("DueDate"))) Then
				drApprovalStep("DueDate") = u.ToLocalTime(drApprovalStep("DueDate"), drApprovalStep("TimeZoneIndex"))
			End If
			Dim drApprovalUserDataView As DataRowView
			For Each drApprovalUserDataView In dvApprovalUser
				If u.OverrideBlank(drApprovalUserDataView("DueDate")).Length > 0 Then
					' Both columns receive the same local value, converted from the same stored
					' UTC time.
					drApprovalUserDataView("OriginalDueDate") = u.ToLocalTime(drApprovalUserDataView("DueDate"), timeZoneIndex)	' Used when updating Approver Due Dates
					drApprovalUserDataView("DueDate") = u.ToLocalTime(drApprovalUserDataView("DueDate"), timeZoneIndex)
				End If
				If u.OverrideBlank(drApprovalUserDataView("NextReminder")).Length > 0 Then
					drApprovalUserDataView("OriginalNextReminder") = u.ToLocalTime(drApprovalUserDataView("NextReminder"), timeZoneIndex)
					drApprovalUserDataView("NextReminder") = u.ToLocalTime(drApprovalUserDataView("NextReminder"), timeZoneIndex)	' Used when updating Approver Due Dates
				End If
			Next
			Dim asoApprovalStep As New ASObject
			asoApprovalStep = getASObjectFromDataRow(drApprovalStep)
			asoApprovalStep.Add("ApprovalUsers", getArrayFromDataTable(dvApprovalUser.ToTable()))
			' Notify users are not filtered, so every step carries the entity's full notify-user
			' list.
			asoApprovalStep.Add("NotifyUsers", getArrayFromDataTable(dvNotifyUser.ToTable()))
			arrApprovalSteps.Add(asoApprovalStep)
		Next
		' Steps are returned in the order the dataset returns them.
		getApprovalStepsData = arrApprovalSteps.ToArray
	End Function
#End Region		'getApprovalStepsData

End Class
End Namespace
