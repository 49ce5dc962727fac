' Handles remote requests for art review approvals. It can save one reply's status and comments,
' or finalize a whole review. Both methods first check the request with initRequest, then work
' through the shared data object d and the request values in parms, and finish with setEndTime
' before returning response. finalizeReview checks the current user's visible replies and sets the
' approval's status. It then emails the update list, using project details looked up by
' ApprovalKey.
Imports Microsoft.VisualBasic
Imports System
Imports System.IO.Compression 
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports System.Math
Imports ABCUpload6
Imports System.Drawing.Imaging
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.MarketingTools 
Imports GALTEVIO
Imports GALTEVIO.Framework.SecurityToken
Imports Google.Dfa


Namespace Project
Public Class ArtReview
	Inherits RemoteObjectHandler
	
	' *****************************************************************************************************
	' * Method: updateComment
	' * Abstract: Updates the comment for a specific type of review.
	' *****************************************************************************************************
	Public Function updateComment(ByVal request As ASObject) As ASObject
		' When initRequest fails, response goes back as it is and no stored procedure runs.
		If Not initRequest(request, True, False) Then
			Return response
		Else
			' d is shared, so parameters from an earlier call are cleared before new ones are
			' added.
			d.RemoveParameters(False)
			d.AddParameter("@ApprovalItemReplyKey", SqlDbType.Int, parms("ApprovalItemReplyKey"))
			' A blank Status is stored as 0.
			d.AddParameter("@Status", SqlDbType.SmallInt, u.OverrideBlank(parms("Status"), 0, ""))
			' The declared Text size comes from the same overridden value that is sent, so the
			' size matches the text.
			d.AddParameter("@Comments", SqlDbType.Text, u.OverrideBlank(parms("Comments")).Length, u.OverrideBlank(parms("Comments")), 0, 0)
			d.ExecNonQuery("sptApprovalItemReplyUpdate")

			setEndTime()
			Return response
		End If
	End Function
	

	' *****************************************************************************************************
	' * Method: finalizeReview
	' * Abstract: Finalizes the review and notifies the users on the update list.
	' * What can happen: Failures if user does not exist
	' *****************************************************************************************************
	Public Function finalizeReview(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then
			Return response
		Else
			Dim dvEmails As DataView
			Dim drv As DataRowView
			Dim drProject As DataRow
			Dim mailer As SMTP

			Dim ProjectNumber As String = ""
			Dim ProjectName As String = ""
			Dim projectentry As String = ""
			Dim body As String = ""
			' A blank ApprovalKey becomes 0.
			Dim ApprovalKey As Long = u.OverrideBlank(parms("ApprovalKey"), 0, "")
			Dim s As New DBSession
			Dim status As Integer
			Dim allstatus As Boolean
			Dim replyResult As Boolean
			Dim onehold As Boolean = False
			Dim dvReply As DataView
			Dim renotifyreviewers As Short = 0

			' The loaded session supplies UserKey, CompanyKey and the email addresses used for the
			' queries and the mail below.
			s.Load("user", userKey, False)

			allstatus = False
			d.RemoveParameters(False)
			d.AddParameter("@ApprovalKey", ApprovalKey, 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			dvReply = d.ExecuteDataView("sptApprovalGetReply")
			' Only visible replies count toward the checks below.
			dvReply.RowFilter = "Visible = 1"
			' When the query returns nothing, allstatus stays False, so the "must select" error is
			' appended and nothing is finalized.
			If d.Populated Then
				allstatus = True
				For Each drv In dvReply
					status = CInt(u.OverrideNull(drv("ReplyStatus"), 0))

					replyResult = True
					' Statuses 2 and 3 need a comment. For example, status 3 with empty Comments
					' appends an error, while status 1 with no comment passes.
					If status = 2 Or status = 3 Then '(-1	No Response	0;1	Approved	1;2	Approved with Changes	1;3	Rejected	-1;4	On Hold)'						
						If (u.OverrideNull(drv("Comments"))).Length = 0 Then
							replyResult = False
							appendError("An item was found without a comment which is required for the approval status you selected.", "row", "", "")
						End If
					End If

					' Any reply still at status 0 makes allstatus False and blocks finalization.
					If status = 0 Then
						replyResult = False
						allstatus = False
					End If

					' A single status 4 reply sets onehold, which changes the update subject and
					' skips the reviewer notification block.
					If status = 4 Then
						onehold = True
					End If
				Next
			End If
		

			If Not allstatus Then
				appendError("You must select an approval status for each item", "row", "", "")
			End If

			' errorsExist also covers the missing-comment errors above, so one reply without a
			' needed comment stops the status update and all mail.
			If allstatus And Not errorsExist Then

				d.RemoveParameters(False)
				d.AddParameter("@ApprovalKey", SqlDbType.Int, ApprovalKey)
				' When no approval row is found, ProjectName and ProjectNumber stay empty in the
				' subjects.
				drProject = d.ExecuteDataRow("sptApprovalGet")
				If d.Populated Then
					ProjectName = u.OverrideBlank(drProject("ProjectName"))
					ProjectNumber = u.OverrideBlank(drProject("ProjectNumber"))
				End If

				' Finalize the review
				d.RemoveParameters(False)
				d.AddParameter("@ApprovalKey", SqlDbType.Int, ApprovalKey)
				d.AddParameter("@UserKey", SqlDbType.Int, s.UserKey)
				d.ExecNonQuery("sptApprovalUpdateStatus")

				' Send notification of review's completion to all approval users with Send Update set to >0

				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", SqlDbType.Int, s.CompanyKey)
				d.AddParameter("@ApprovalKey", SqlDbType.Int, ApprovalKey)
				dvEmails = d.ExecuteDataView("sptApprovalUpdateListGetList")
				' Only update-list rows with SendUpdateTo above 0 and a non-null Email get mail.
				dvEmails.RowFilter = "SendUpdateTo > 0 And Email IS NOT NULL "
				If dvEmails.Count > 0 Then
					mailer = New SMTP(s, Nothing)
					' Mail is sent only if the body page loads. Its link asks for comments to be
					' shown and passes Action=3.
					If mailer.GetBodyFromPage(s.CompanyKey, "projectreview", u.BuildLink("email_review.aspx", "ShowComments=1&UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&ApprovalKey=" & ApprovalKey & "&Action=3", False), False, True) Then
						For Each drv In dvEmails
							mailer.AddTo(u.OverrideNull(drv("Email")), "")
						Next

						If onehold Then
							mailer.Subject = "One or more review items have been rejected for " & ProjectNumber & " - " & ProjectName
						Else
							mailer.Subject = "A Review has been completed for " & ProjectNumber & " - " & ProjectName
						End If

						' The sender is the user's email, or the system address when that is
						' blank.
						mailer.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
						mailer.SendMail("", "", 0)
					End If
				End If

				' Send notification of review to all on the review list if no item is on hold
				If Not (onehold) Then
					' A new mailer is made so that recipients added for the update-list mail are
					' not reused.
					mailer = New SMTP(s, Nothing)
					If renotifyreviewers = 2 Then
						d.RemoveParameters(False)
						d.AddParameter("@ApprovalKey", SqlDbType.Int, ApprovalKey)
						Dim dv As DataView

						dv = d.ExecuteDataView("sptApprovalGetEmails")

						If d.Populated Then
							If mailer.GetBodyFromPage(s.CompanyKey, "projectreview", u.BuildLink("email_review.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&ApprovalKey=" & ApprovalKey & "&Action=1", False), False, True) Then
								For Each drv In dv
									mailer.AddTo(u.OverrideNull(drv("Email")), u.OverrideNull(drv("FirstName")) & " " & u.OverrideNull(drv("LastName")))
								Next

								mailer.From = u.OverrideBlank(s.SystemEmail("system@mailer.example"))
								mailer.Subject = "For Your Review - " & ProjectNumber & " - " & ProjectName
								mailer.SendMail("", "", 0)
							End If
						End If
					End If
				End If
			End If

			' setEndTime runs even when validation errors were appended, so response always
			' carries an end time.
			setEndTime()

			Return response
		End If
	End Function
	
	
End Class
End Namespace
