' Drives approval actions on review rounds and builds the per-step approval data shown for a
' round. updateApprovalStep reads the step flags from the request to choose approve or reject. It
' passes that action to the approval process object, then branches on the returned move status to
' send notifications, record deliverable events, refresh labels and complete or reject the round.
' unPauseHandler repositions a set of rounds and notifies their approvers again. getRoundStepsData
' turns the round's step, approver and notify-user tables into nested objects, with dates shifted
' to local time.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
	Partial Public Class Round
		Inherits GALTEVIO.Framework.TransactionEntryBase

#Region "Approvals"
		Private Function updateApprovalStep(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True) As ASObject
			Dim userSession As New GALTEVIO.Framework.DBSession
			Try
				' A failed initRequest returns the bare response; every later failure is caught
				' and appended as an error, so the caller still gets setResponse().
				If initRequest(request, validateTicket) = False Then Return response
				userSession.Load("user", userKey, False)

				Dim stepData As ASObject = parms("stepData")

				Dim reviewRoundKey As Long = stepData("EntityKey")
				Dim appp As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App
				Dim stat As GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType = GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Approve
				Dim doRej As Boolean = False
				' The preference falls back to 1 when blank, so individual approval emails are on
				' unless a company turns them off.
				Dim sendIndvApprEmail As Short = u.OverrideBlank(fw.GetPreference(companyKey, "SendIndividualApprovedEmails"), 1)

				' VALIDATE ACTIONS
				If u.OverrideBlank(stepData("EnableRouting"), 0) = 0 Then ' Not routing steps
					' Reject is chosen only when Rejected is 1. For non-routing steps, AllApprove
					' must also be 1; otherwise the action stays Approve.
					If u.OverrideBlank(stepData("AllApprove"), 0) = 1 Then
						If u.OverrideBlank(stepData("Rejected"), 0) = 1 Then stat = GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Reject
					End If
				Else ' Routing steps
					If u.OverrideBlank(stepData("AllApprove"), 0) = 1 Then
						If u.OverrideBlank(stepData("Rejected"), 0) = 1 Then stat = GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Reject
					Else ' OneApprove
						If u.OverrideBlank(stepData("Rejected"), 0) = 1 Then stat = GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Reject
					End If
				End If

				' //////////////////////////////////////////////////////////////////////////////////////////
				' ////    APPROVAL
				' //////////////////////////////////////////////////////////////////////////////////////////

				Dim approveStatus As GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus
				' The round row is read once, before the action. It supplies deliverable and
				' project fields for every event and label update below.
				Dim rev As DataRow = getReviewRound(reviewRoundKey)
				Dim subject As String
				If stat = GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Approve Then
					approveStatus = appp.Approve(reviewRoundKey, GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Approve, u.OverrideBlank(parms("Comments")), "", userKey, userKey, userSession.UserName, u.OverrideBlank(stepData("ApprovedWithChanges"), 0), "tReviewRound")

					' Complete marks the round finished, with Status 5 and today's date as an
					' eight-digit year-month-day string built with the invariant culture. It then
					' points the deliverable at this round and returns early, which skips the
					' label update and deliverable call at the end.
					If approveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.Complete Then ' APPROVAL COMPLETE
						subject = getSubject(reviewRoundKey, "complete", appp)
						appp.NotifyNotifyUsers("tReviewRound", reviewRoundKey, "complete", userSession, "", subject)

						' A negative ProjectKey is passed as 0 in the project argument and negated
						' into the last argument. For example, -42 sends 0 and 42, while 42 sends
						' 42 and 0. The same split is repeated for every event below.
						If u.OverrideBlank(rev("ProjectKey"), 0) < 0 Then
							fw.LogEvent(companyKey, userKey, "Deliverable", u.OverrideBlank(rev("ReviewDeliverableKey"), 0), "Round Completed", 0, subject, u.OverrideBlank(rev("ProjectNumber"), ""), "", u.OverrideBlank(rev("ProjectKey"), 0) * -1)
						Else
							fw.LogEvent(companyKey, userKey, "Deliverable", u.OverrideBlank(rev("ReviewDeliverableKey"), 0), "Round Completed", u.OverrideBlank(rev("ProjectKey"), 0), subject, u.OverrideBlank(rev("ProjectNumber"), ""), "", 0)
						End If

						frw.RemoveParameters()
						frw.ExecNonQuery(CommandType.Text, "Update tReviewRound Set Status = 5, CompletedDate = '" & Today.ToString("yyyyMMdd", System.Globalization.CultureInfo.InvariantCulture) & "' Where ReviewRoundKey = " & reviewRoundKey)
						frw.RemoveParameters()
						frw.ExecNonQuery(CommandType.Text, "Update tReviewDeliverable Set LastCompletedRoundKey = " & u.SQLKey(parms("ReviewRoundKey")) & " Where ReviewDeliverableKey = " & u.OverrideBlank(rev("ReviewDeliverableKey"), 0))

						Return setResponse()

					ElseIf approveStatus <> GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStep Then    ' NORMAL APPROVE
						subject = getSubject(reviewRoundKey, "approve", appp)
						appp.NotifyNotifyUsers("tReviewRound", reviewRoundKey, "approve", userSession, "", subject, False, approveStatus)

						If u.OverrideBlank(stepData("ApprovedWithChanges"), 0) = 1 Then
							' This subject replaces the one from getSubject, so only the
							' approved-with-changes event carries this wording.
							subject = "Round on " & rev("DeliverableName") & " for project " & rev("ProjectNumber") & " - " & rev("ProjectName") & " was (APPROVED CHANGES NEEDED)"

							If u.OverrideBlank(rev("ProjectKey"), 0) < 0 Then
								fw.LogEvent(companyKey, userKey, "Deliverable", u.OverrideBlank(rev("ReviewDeliverableKey"), 0), "Round Approved With Changes", 0, subject, u.OverrideBlank(rev("ProjectNumber"), ""), "", u.OverrideBlank(rev("ProjectKey"), 0) * -1)
							Else
								fw.LogEvent(companyKey, userKey, "Deliverable", u.OverrideBlank(rev("ReviewDeliverableKey"), 0), "Round Approved With Changes", u.OverrideBlank(rev("ProjectKey"), 0), subject, u.OverrideBlank(rev("ProjectNumber"), ""), "", 0)

							End If
						Else
							If u.OverrideBlank(rev("ProjectKey"), 0) < 0 Then
								fw.LogEvent(companyKey, userKey, "Deliverable", u.OverrideBlank(rev("ReviewDeliverableKey"), 0), "Round Approved", 0, subject, u.OverrideBlank(rev("ProjectNumber"), ""), "", u.OverrideBlank(rev("ProjectKey"), 0) * -1)
							Else
								fw.LogEvent(companyKey, userKey, "Deliverable", u.OverrideBlank(rev("ReviewDeliverableKey"), 0), "Round Approved", u.OverrideBlank(rev("ProjectKey"), 0), subject, u.OverrideBlank(rev("ProjectNumber"), ""), "", 0)

							End If
						End If
					End If

					If approveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStep Then
						subject = getSubject(reviewRoundKey, "newStep", appp)
						appp.NotifyNotifyUsers("tReviewRound", reviewRoundKey, "newStep", userSession, "", subject)

						If u.OverrideBlank(rev("ProjectKey"), 0) < 0 Then
							fw.LogEvent(companyKey, userKey, "Deliverable", u.OverrideBlank(rev("ReviewDeliverableKey"), 0), "Step Complete", 0, subject, u.OverrideBlank(rev("ProjectNumber"), ""), "", u.OverrideBlank(rev("ProjectKey"), 0) * -1)
						Else
							fw.LogEvent(companyKey, userKey, "Deliverable", u.OverrideBlank(rev("ReviewDeliverableKey"), 0), "Step Complete", u.OverrideBlank(rev("ProjectKey"), 0), subject, u.OverrideBlank(rev("ProjectNumber"), ""), "", 0)
						End If
						' GetCurrentStep runs before the label update and approver notice, so both
						' use the step the round has just moved to.
						subject = getSubject(reviewRoundKey, "send", appp)
						appp.GetCurrentStep(reviewRoundKey, "tReviewRound")
						updateLabel(rev("ReviewDeliverableKey"))
						callNotifyApprovers(appp, "tReviewRound", reviewRoundKey, "send", userSession, "", subject)

					End If

					' NonApprover skips the step-complete notice and event, but still re-sends to
					' the current step's approvers.
					If approveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NonApprover Then
						subject = getSubject(reviewRoundKey, "send", appp)
						appp.GetCurrentStep(reviewRoundKey, "tReviewRound")
						updateLabel(rev("ReviewDeliverableKey"))
						callNotifyApprovers(appp, "tReviewRound", reviewRoundKey, "send", userSession, "", subject)

					End If

					If approveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStepNotifyOnly Then    ' Individual Approval
						subject = getSubject(reviewRoundKey, "newStep", appp)
						appp.NotifyNotifyUsers("tReviewRound", reviewRoundKey, "newStep", userSession, "", subject)
					End If

					' Runs for every approve outcome except Complete, which has already returned.
					updateLabel(rev("ReviewDeliverableKey"))

					' When the current step routes and needs every approver, the stored procedure
					' marks that step completed before rejectExec runs.
					If approveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.SkipStep Then  'All routers active user approved
						If appp.CurrentStep("EnableRouting") = 1 And appp.CurrentStep("AllApprove") = 1 Then
							frw.RemoveParameters()
							frw.AddParameter("@ApprovalStepKey", appp.GetApprovalStepKey(reviewRoundKey, "tReviewRound"))
							frw.ExecNonQuery("sptApprovalStepMarkCompleted")
						End If

						If sendIndvApprEmail = 1 Then
							subject = getSubject(parms("ReviewRoundKey"), "complete", appp)
							appp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", userSession, "", subject)
						End If

						rejectExec()
					End If

				Else ' Reject

					' On reject, the subject is built first because Approve also receives it,
					' unlike the approve call above, which passes an empty string.
					subject = getSubject(reviewRoundKey, "reject", appp)
					approveStatus = appp.Approve(reviewRoundKey, GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Reject, u.OverrideBlank(parms("Comments")), subject, userKey, userKey, userSession.UserName, 0, "tReviewRound")
					appp.NotifyNotifyUsers("tReviewRound", reviewRoundKey, "reject", userSession, "", subject)

					' The follow-up notices and the Round Rejected event are written only when the
					' current step both routes and needs every approver.
					If appp.CurrentStep("EnableRouting") = 1 And appp.CurrentStep("AllApprove") = 1 Then
						If approveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStep Then
							subject = getSubject(reviewRoundKey, "newStep", appp)
							appp.NotifyNotifyUsers("tReviewRound", reviewRoundKey, "newStep", userSession, "", subject)

							subject = getSubject(reviewRoundKey, "send", appp)
							appp.GetCurrentStep(reviewRoundKey, "tReviewRound")
							updateLabel(rev("ReviewDeliverableKey"))
							callNotifyApprovers(appp, "tReviewRound", reviewRoundKey, "send", userSession, "", subject)

						End If

						If approveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NonApprover Then
							subject = getSubject(reviewRoundKey, "send", appp)
							appp.GetCurrentStep(reviewRoundKey, "tReviewRound")
							updateLabel(rev("ReviewDeliverableKey"))
							callNotifyApprovers(appp, "tReviewRound", reviewRoundKey, "send", userSession, "", subject)

						End If

						If approveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStepNotifyOnly Then
							subject = getSubject(reviewRoundKey, "newStep", appp)
							appp.NotifyNotifyUsers("tReviewRound", reviewRoundKey, "newStep", userSession, "", subject)
						End If

						If u.OverrideBlank(rev("ProjectKey"), 0) < 0 Then
							fw.LogEvent(companyKey, userKey, "Deliverable", u.OverrideBlank(rev("ReviewDeliverableKey"), 0), "Round Rejected", 0, subject, u.OverrideBlank(rev("ProjectNumber"), ""), "", u.OverrideBlank(rev("ProjectKey"), 0) * -1)
						Else
							fw.LogEvent(companyKey, userKey, "Deliverable", u.OverrideBlank(rev("ReviewDeliverableKey"), 0), "Round Rejected", u.OverrideBlank(rev("ProjectKey"), 0), subject, u.OverrideBlank(rev("ProjectNumber"), ""), "", 0)
						End If
					End If

					' When every approver is required, rejectExec runs only once no step user is
					' left with CompletedUser = 0. Without the all-approve flag, it runs at once.
					If appp.CurrentStep("AllApprove") = 1 Then  'All routers active user approved
						frw.RemoveParameters()
						frw.AddParameter("@ApprovalStepKey", appp.CurrentStep("ApprovalStepKey"))
						Dim dvAppUsers As DataView = frw.ExecuteDataView("sptApprovalStepUserGetList")
						If frw.Populated = True Then
							dvAppUsers.RowFilter = "CompletedUser = 0"
							If dvAppUsers.Count = 0 Then
								If sendIndvApprEmail = 1 Then
									subject = getSubject(parms("ReviewRoundKey"), "complete", appp)
									appp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", userSession, "", subject)
								End If

								rejectExec()
							End If
						End If
					Else
						If sendIndvApprEmail = 1 Then
							subject = getSubject(parms("ReviewRoundKey"), "complete", appp)
							appp.NotifyNotifyUsers("tReviewRound", parms("ReviewRoundKey"), "complete", userSession, "", subject)
						End If

						rejectExec()
					End If
				End If

				' ////////////////////////////////////////////END APPROVAL COMPLETE
				If rev IsNot Nothing Then
					' Runs after both the approve and the reject paths, except on Complete, which
					' returned earlier.
					deliverableUpdatedRTN(u.OverrideBlank(rev("ReviewDeliverableKey"), 0), False)
				End If
			Catch ex As Exception
				appendError(ex.Message & vbCrLf & u.Encrypt(ex.StackTrace, True, False), "row")
			End Try

			Return setResponse()
		End Function
		''' <summary>
		''' Handles a comma-separated list of round keys. setEntityPosition receives the whole list
		''' once, each round's deliverable label is refreshed, and then one approver notice goes out
		''' for all keys.
		''' </summary>
		Private Function unPauseHandler(ByVal request As ASObject, Optional ByVal validateTicket As Boolean = True) As ASObject
			' This local session is loaded for the current user and hides the class-level one
			' inside this method. It is passed to callNotifyApprovers as the sending session.
			Dim frw As New GALTEVIO.Framework.DBSession
			Try
				If initRequest(request, validateTicket) = False Then Return response
				frw.Load("user", userKey, False)

				Dim appp As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App
				appp.setEntityPosition(parms("keys"), userKey, "tReviewRound")

				' subject
				Dim subject As String
				' A non-empty subject in the request is used as given. Otherwise it is built from
				' ReviewRoundKey rather than from the key list.
				If u.OverrideBlank(parms("subject")).ToString.Length > 0 Then
					subject = parms("subject")
				Else
					subject = getSubject(parms("ReviewRoundKey"), "send", appp)
				End If
				' Each key is looked up by itself so that each round's own deliverable label gets
				' refreshed.
				Dim arr As Array = parms("keys").Split(",")
				For i As Integer = 0 To arr.Length - 1
					Dim rev As DataRow = getReviewRound(arr(i))

					updateLabel(rev("ReviewDeliverableKey"))
				Next
				' Notify
				callNotifyApprovers(appp, "tReviewRound", parms("keys"), "send", frw, parms("message"), subject, True)
			Catch ex As Exception
				appendError(ex.Message & vbCrLf & u.Encrypt(ex.StackTrace, True, False), "row")
			End Try
			Return setResponse()
		End Function
		''' <summary>
		''' Returns one object per approval step of the round. Each object holds the step's own
		''' fields plus ApprovalUsers and NotifyUsers arrays taken from the matching user rows.
		''' </summary>
		Private Function getRoundStepsData(ByVal reviewRoundKey As Long) As Array

			Dim retArr As New ArrayList
			Dim approvalStepKey As Integer
			frw.RemoveParameters()
			frw.AddParameter("@ReviewRoundKey", reviewRoundKey)
			' The procedure's result sets are read by position: table 1 holds the steps, table 2
			' the step approvers and table 3 the notify users.
			Dim ds As DataSet = frw.ExecuteDataset("sptReviewRoundGet")

			Dim dvApSteps As DataView = ds.Tables(1).DefaultView
			Dim dvApStepsUsers As DataView = ds.Tables(2).DefaultView
			Dim dvApStepsNotifUsers As DataView = ds.Tables(3).DefaultView

			' For each step, both user views are filtered to that step's key. For example, step 17
			' gives the filter "ApprovalStepKey = 17".
			For Each r As DataRow In dvApSteps.Table.Rows
				approvalStepKey = r("ApprovalStepKey")
				dvApStepsUsers.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString
				dvApStepsNotifUsers.RowFilter = "ApprovalStepKey = " & approvalStepKey.ToString

				' A step with no time zone takes the session's zone, and its due date is then
				' converted with that zone.
				r("TimeZoneIndex") = u.OverrideNull(r("TimeZoneIndex"), timeZoneIndex)
				If IsDate(u.OverrideNull(r("DueDate"))) = True Then
					r("DueDate") = u.ToLocalTime(r("DueDate"), r("TimeZoneIndex"))
				End If

				' Approver dates are converted with the session zone, not the step's zone. Edits
				' made through the row view write back to the table rows, so the copy made by
				' ToTable below carries them.
				For Each user As DataRowView In dvApStepsUsers
					If u.OverrideBlank(user("DueDate")).Length > 0 Then
						user("DueDate") = u.ToLocalTime(user("DueDate"), timeZoneIndex)
						user("OriginalDueDate") = u.ToLocalTime(user("DueDate"), timeZoneIndex)
					End If
					If u.OverrideBlank(user("DateCompleted")).Length > 0 Then
						user("DateCompleted") = u.ToLocalTime(user("DateCompleted"), timeZoneIndex)
					End If
					If u.OverrideBlank(user("NextReminder")).Length > 0 Then
						' OriginalNextReminder is set before NextReminder is overwritten, so both
						' start from the stored value.
						user("OriginalNextReminder") = u.ToLocalTime(user("NextReminder"), timeZoneIndex)
						user("NextReminder") = u.ToLocalTime(user("NextReminder"), timeZoneIndex)
					End If
				Next

				Dim stepData As New ASObject
				' The New instance is replaced here by the object built from the row, and the two
				' user arrays are added to it.
				stepData = getASObjectFromDataRow(r)
				stepData.Add("ApprovalUsers", getArrayFromDataTable(dvApStepsUsers.ToTable))
				stepData.Add("NotifyUsers", getArrayFromDataTable(dvApStepsNotifUsers.ToTable))

				retArr.Add(stepData)
			Next

			Return retArr.ToArray
		End Function
#End Region


	End Class

End Namespace
