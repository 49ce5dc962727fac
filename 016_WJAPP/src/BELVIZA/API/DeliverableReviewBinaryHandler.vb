' Serves the binary side of deliverable reviews for GET requests, either redirecting to a proof's
' content or streaming its thumbnail. A non-blank deliverableKey selects the current-deliverable
' path, which needs current authorization and a reviewRoundKey equal to the current round;
' otherwise the approval path needs an assigned approval row before the file is looked up. Both
' paths end with a file row, and a missing row becomes 404 before the action runs. Each failure
' goes through WriteError, which writes a small JSON body and completes the request.
Imports System.IO
Imports System.Web

Namespace WJAPP.API

	Public Class DeliverableReviewBinaryHandler

		''' <summary>
		''' Streams review thumbnails or redirects to proof content for GET requests.
		''' The media service enforces the applicable current or assigned
		''' approval authorization rule before any content is returned.
		''' </summary>
		Public Shared Sub Process(context As HttpContext, _
															action As String, _
															companyKey As Int64, _
															userKey As Int64)

			' The verb is upper-cased before comparing, so "get" is accepted; every other verb
			' gets a 405 JSON error.
			If context.Request.HttpMethod.ToUpperInvariant() <> "GET" Then

				WriteError(context, 405, "Only GET is supported.")
				Exit Sub

			End If

			Dim service As New Framework.Utility.DeliverableReviewMediaService(companyKey, userKey)
			Dim reviewFileKey As Int64
			Dim fileRow As DataRow

			' Only the presence of deliverableKey chooses the path; without it the approval keys
			' are read even if round keys are also sent.
			If Not String.IsNullOrWhiteSpace(context.Request.QueryString("deliverableKey")) Then

				Dim deliverableKey As Int64
				Dim reviewRoundKey As Int64

				' A failed decrypt or conversion of any key, including a missing reviewRoundKey,
				' falls into the Catch and yields the same single 400.
				Try

					deliverableKey = Convert.ToInt64(APIBase.Decrypt(context.Request.QueryString("deliverableKey")))
					reviewRoundKey = Convert.ToInt64(APIBase.Decrypt(context.Request.QueryString("reviewRoundKey")))
					reviewFileKey = Convert.ToInt64(APIBase.Decrypt(context.Request.QueryString("reviewFileKey")))
					' Throwing here reuses the Catch, so zero or negative keys get the same 400 as
					' unreadable ones.
					If deliverableKey <= 0 OrElse reviewRoundKey <= 0 OrElse reviewFileKey <= 0 Then
						Throw New FormatException()
					End If

				Catch

					WriteError(context, 400, "Valid deliverableKey, reviewRoundKey, and reviewFileKey values are required.")
					Exit Sub

				End Try

				Dim authResult As APIEntityDetailResult = service.GetCurrentAuthorization(deliverableKey)
				' Allowed continues; AccessDenied maps to 403, NotFound to 404, and any other
				' status to 500.
				Select Case authResult.Status
					Case APIEntityDetailStatus.AccessDenied
						WriteError(context, 403, "Access denied.")
						Exit Sub
					Case APIEntityDetailStatus.NotFound
						WriteError(context, 404, "The Deliverable was not found.")
						Exit Sub
					Case APIEntityDetailStatus.Allowed
						' Continue loading the requested current file.
					Case Else
						WriteError(context, 500, "Deliverable review could not be loaded.")
						Exit Sub
				End Select

				' A round key that is not the deliverable's current round gets 404, even though
				' the caller passed the authorization check.
				If service.GetCurrentRoundKey(deliverableKey) <> reviewRoundKey Then
					WriteError(context, 404, "Review file not found.")
					Exit Sub
				End If

				fileRow = service.GetAuthorizedCurrentFile(deliverableKey, reviewRoundKey, reviewFileKey)

			Else

				Dim approvalKey As Int64

				Try

					approvalKey = Convert.ToInt64(APIBase.Decrypt(context.Request.QueryString("approvalKey")))
					reviewFileKey = Convert.ToInt64(APIBase.Decrypt(context.Request.QueryString("reviewFileKey")))
					If approvalKey <= 0 OrElse reviewFileKey <= 0 Then Throw New FormatException()

				Catch

					WriteError(context, 400, "Valid approvalKey and reviewFileKey values are required.")
					Exit Sub

				End Try

				Dim approvalRow As DataRow = service.GetAssignedApproval(approvalKey)
				' The file lookup runs only when an approval row exists; otherwise fileRow stays
				' Nothing and becomes a 404 below.
				fileRow = If(approvalRow Is Nothing, Nothing, service.GetAuthorizedFile(approvalKey, reviewFileKey, approvalRow))

			End If

			If fileRow Is Nothing Then

				WriteError(context, 404, "Review file not found.")
				Exit Sub

			End If

			' The action is compared case-sensitively, so "Content" falls through to the
			' unsupported-route 404.
			If action = "content" Then

				Dim url As String = service.GetContentUrl(fileRow)
				If String.IsNullOrWhiteSpace(url) Then

					WriteError(context, 404, "Review content is unavailable.")
					Exit Sub

				End If

				' The redirect response is marked NoCache, and CompleteRequest skips the remaining
				' pipeline events after the 302 is set.
				context.Response.Clear()
				context.Response.StatusCode = 302
				context.Response.RedirectLocation = url
				context.Response.Cache.SetCacheability(HttpCacheability.NoCache)
				context.ApplicationInstance.CompleteRequest()

			ElseIf action = "thumbnail" Then

				Try

					Dim thumbnail As Framework.Utility.AttachmentThumbnail = service.GetThumbnail(fileRow)
					If thumbnail Is Nothing Then

						WriteError(context, 404, "Review thumbnail is unavailable.")
						Exit Sub

					End If

					context.Response.Clear()
					context.Response.StatusCode = 200
					context.Response.ContentType = thumbnail.ContentType
					' Thumbnails, unlike the redirect, may be cached privately for two days.
					context.Response.Cache.SetCacheability(HttpCacheability.Private)
					context.Response.Cache.SetMaxAge(TimeSpan.FromDays(2))
					context.Response.AddHeader("Content-Length", thumbnail.Bytes.Length.ToString())
					context.Response.BinaryWrite(thumbnail.Bytes)
					context.ApplicationInstance.CompleteRequest()

				Catch ex As Exception

					APIBase.writeToFileLog("Deliverable review thumbnail failed for file " & reviewFileKey & ": " & ex.Message)
					WriteError(context, 404, "Review thumbnail could not be generated.")

				End Try

			Else

				WriteError(context, 404, "Unsupported deliverable review route.")

			End If

		End Sub

		''' <summary>
		''' Writes {"status":N,"description":"..."} with the message escaped by
		''' JavaScriptStringEncode; WriteError(context, 404, "Review file not found.") yields
		''' {"status":404,"description":"Review file not found."}.
		''' </summary>
		Private Shared Sub WriteError(context As HttpContext,
																	statusCode As Integer,
																	message As String)

			context.Response.Clear()
			' The integer status is cast to APIBase.StatusCodes, so callers must pass codes that
			' the enum covers.
			APIBase.setupResponse(context, CType(statusCode, APIBase.StatusCodes), 0, "application/json")
			context.Response.ContentType = "application/json"
			context.Response.Write("{""status"":" & statusCode & ",""description"":""" & _
															 HttpUtility.JavaScriptStringEncode(message) & """}")
			context.ApplicationInstance.CompleteRequest()

		End Sub

	End Class

End Namespace
