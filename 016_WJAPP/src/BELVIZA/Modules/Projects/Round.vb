' Handles remote requests on a deliverable's review rounds: notifying newly added approvers,
' canceling a round, building a link to its comments view and routing an approval decision. Each
' public entry point calls initRequest first, reads its inputs from parms and returns setResponse.
' Errors caught in the Try blocks are appended to the response rather than rethrown. Cancellation
' runs in order: it writes the status through updateRound, optionally emails, cancels the approval
' process, logs an event and refreshes the deliverable. All database work goes through the shared
' inherited db object.
Imports GALTEVIO.Framework.Common
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
	Partial Public Class Round
		Inherits GALTEVIO.Framework.TransactionEntryBase

		' Round status cancelRound writes; the other pieces write 1 not sent, 2 sent, 3 changes needed and 5 complete.
		Public Enum Status
			Canceled = 4
		End Enum

#Region " Methods "
		''' <summary>
		''' Sends the notification first, then reloads each added approver's step-user row so the
		''' caller gets records with dates converted to its time zone.
		''' </summary>
		Public Function addMoreApproversNotify(ByVal request As ASObject) As ASObject
			Try
				If Not initRequest(request) Then Return response

				Dim oApproval As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App, _
				oUtilities As New GALTEVIO.Framework.Functions

				Dim dbSession As New GALTEVIO.Framework.DBSession

				' Loads the current user into the session handed to the notification call.
				dbSession.Load("user", userKey)


				Dim addUsers As Array = parms("addUsers")
				' A blank key becomes 0 and is passed on as the string "0".
				Dim reviewRoundKey As String = OverrideBlank(parms("reviewRoundKey"), 0).ToString
				Dim approvalStepKey As Long = OverrideBlank(parms("approvalStepKey"), 0)

				oApproval.NotifyListOfApprovers(addUsers, "tReviewRound", _
									reviewRoundKey, "send", dbSession, parms("message"), parms("subject"), True, approvalStepKey)

				Dim updatedApprovers As New ArrayList

				For Each approver As ASObject In addUsers
					' Parameters are cleared on each pass so each lookup carries only this
					' approver's step and user keys.
					db.RemoveParameters()

					db.AddParameter("@ApprovalStepKey", approver("ApprovalStepKey"))

					db.AddParameter("@UserKey", approver("AssignedUserKey"))

					' Set to 1 so the step-user row is returned whether or not it is active.
					db.AddParameter("@IgnoreActiveState", 1L)

					Dim dRow As DataRow = db.ExecuteDataRow("sptApprovalStepUserGet")

					Dim aso As ASObject = getASObjectFromDataRow(dRow)

					aso("TimeZoneIndex") = timeZoneIndex
					' OldKey and NewKey both start as the current assignee, so the record shows no
					' reassignment yet.
					aso("OldKey") = aso("AssignedUserKey")
					aso("NewKey") = aso("AssignedUserKey")

					If IsDate(OverrideNull(aso("DueDate"))) Then
						' The Original copy and the editable field both hold the converted local
						' time.
						aso("OriginalDueDate") = ToLocalTime(aso("DueDate"), timeZoneIndex)
						aso("DueDate") = ToLocalTime(aso("DueDate"), timeZoneIndex)
					End If

					' NextReminder is tested only for being non-blank, unlike DueDate, which must
					' parse as a date.
					If OverrideBlank(aso("NextReminder")).Length > 0 Then
						aso("OriginalNextReminder") = ToLocalTime(aso("NextReminder"), timeZoneIndex)
						aso("NextReminder") = ToLocalTime(aso("NextReminder"), timeZoneIndex)
					End If

					updatedApprovers.Add(aso)
				Next

				response("updatedApprovers") = updatedApprovers.ToArray

				Return setResponse()

			Catch ex As Exception
				appendError(ex.Message)
			End Try

			Return setResponse()
		End Function
		Public Function cancelRound(ByVal request As ASObject) As ASObject
			Try
				If Not initRequest(request) Then Return response

				Dim oApproval As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App, _
				oUtilities As New GALTEVIO.Framework.Functions,
				dbSession As GALTEVIO.Framework.DBSession = Nothing

				Dim roundData As ASObject = parms("Data")

				roundData("Status") = Status.Canceled
				updateRound(roundData)

				' A blank SendEmail counts as False, so no mail goes out unless it is requested.
				If OverrideBlank(parms("SendEmail"), False) Then
					' The session is created only when mail is sent; at this point it is always
					' still Nothing.
					If dbSession Is Nothing Then dbSession = New GALTEVIO.Framework.DBSession
					dbSession.Load("user", userKey)
					oApproval.NotifyNotifyUsers("tReviewRound", roundData("ReviewRoundKey"),
												"cancel", dbSession,
												parms("Description"),
												OverrideBlank(parms("Subject")), True)
					callNotifyApprovers(oApproval, "tReviewRound", roundData("ReviewRoundKey"), "cancel", dbSession, parms("Description"),
											OverrideBlank(parms("Subject")), True)
				End If

				' The approval process is canceled whether or not mail was sent.
				oApproval.Cancel("tReviewRound", roundData("ReviewRoundKey"))

				' A negative ProjectKey is logged with 0 as the project and its negation as the
				' last argument; for example, -42 logs 0 and 42. Otherwise, the key is logged as
				' given and the last argument is 0.
				If OverrideBlank(roundData("ProjectKey"), 0L) < 0 Then
					oUtilities.LogEvent(companyKey, userKey, "Deliverable", _
										OverrideBlank(roundData("ReviewDeliverableKey"), 0L),
										"Deliverable Round Canceled",
										 0,
										  OverrideBlank(roundData("RoundName")) & " was canceled on Deliverable " & roundData("DeliverableName"),
										  OverrideBlank(roundData("ProjectNumber"), ""),
										  "",
										  OverrideBlank(roundData("ProjectKey"), 0L) * -1)
				Else
					oUtilities.LogEvent(companyKey, userKey, "Deliverable", _
										OverrideBlank(roundData("ReviewDeliverableKey"), 0L),
										"Deliverable Round Canceled",
										 OverrideBlank(roundData("ProjectKey"), 0L),
											OverrideBlank(roundData("RoundName")) & " was canceled on Deliverable " & roundData("DeliverableName"),
										  OverrideBlank(roundData("ProjectNumber"), ""),
										  "",
										  0)
				End If

				If roundData IsNot Nothing Then
					' Refreshes the round's deliverable after the change; a blank key becomes 0.
					deliverableUpdatedRTN(OverrideBlank(roundData("ReviewDeliverableKey"), 0L), False)
				End If

				Return setResponse()

			Catch ex As Exception
				appendError(ex.Message)
			End Try

			Return setResponse()
		End Function

		Public Function viewComments(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Dim dataRow As ASObject = parms("Data")


			' Builds the query string with the view id and the round key, for example "&k=17", and
			' encrypts it before appending it to the app URL.
			Dim args As String = Encrypt("aid=projects.deliverables.rounds.review" + _
			"&k=" & dataRow("ReviewRoundKey"), True, False, False)

			response.Add("url", AppUrl() + "/default.aspx?QS=" & args)

			Return setResponse()
		End Function

		''' <summary>
		''' Writes a round through sptReviewRoundUpdate. The name is sent only when ChangeName is 1,
		''' and DBNull otherwise. A blank status defaults to 1. The procedure's return value is
		''' stored in response("key") and also returned.
		''' </summary>
		Private Function updateRound(ByVal item As Object) As Long
			db.AddParameter("@ReviewRoundKey", SqlDbType.Int, 16, OverrideBlank(item("ReviewRoundKey"), 0L))
			db.AddParameter("@ReviewDeliverableKey", SqlDbType.Int, 16, OverrideBlank(item("ReviewDeliverableKey"), 0L))
			If OverrideBlank(item("ChangeName"), 0L) = 1 Then
				db.AddParameter("@RoundName", DBValue(item("RoundName")))
			Else
				db.AddParameter("@RoundName", DBNull.Value)

			End If
			db.AddParameter("@Status", SqlDbType.Int, 16, OverrideBlank(item("Status"), 1))
			db.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(item("TaskKey")))
			db.AddParameter("@CompleteTaskWhenDone", SqlDbType.TinyInt, 4, DBValue(item("CompleteTaskWhenDone")))
			db.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, DBValue(item("DueDate")))
			db.AddParameter("@WorkflowType", SqlDbType.TinyInt, 4, DBValue(item("WorkflowType")))
			db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)

			db.ExecNonQuery("sptReviewRoundUpdate")

			response("key") = db.ReturnValue

			Return db.ReturnValue
		End Function

		Private Sub updateLabel(ByVal deliverableKey As String)
			db.RemoveParameters()

			db.AddParameter("@ReviewDeliverableKey", OverrideBlank(deliverableKey, 0L))

			' Asks the database to resequence the rounds of the given deliverable.
			db.ExecNonQuery("sptReviewRoundUpdateSequence")
		End Sub
		''' <summary>
		''' Maps Action to approveRound or rejectRound using a new request carrying ReviewRoundKey;
		''' any other action does nothing but still returns setResponse.
		''' </summary>
		Public Function makeDecision(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Try
				Dim action As String = parms("Action")
				Dim ror As New GALTEVIO.Framework.RemoteObjectRequest(request)

				ror.addParam("ReviewRoundKey", parms("ReviewRoundKey"))


				Select Case action

					Case "Approved"
						Dim roundApproval As ASObject = approveRound(ror)
						Exit Select

					Case "Resubmit"
						Dim status As ASObject = rejectRound(ror)
						Exit Select
					Case "ApprovedWithComments"
						' WithChanges=1 marks this approval as carrying comments, and it shares
						' the approveRound path with a plain approval.
						ror.addParam("WithChanges", 1)
						Dim roundApprovedWithComments As ASObject = approveRound(ror)
						Exit Select

				End Select

			Catch ex As Exception
				appendError(ex.Message)
			End Try

			Return setResponse()

		End Function
#End Region

	End Class
End Namespace
