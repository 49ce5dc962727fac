' Answers REST calls for deliverable reviews: GET returns a review or its comments, POST adds a
' comment, and PUT and DELETE answer 405. The sub-route is the fifth slash-separated segment of
' the stored path. Each GET has two modes, as in the binary handler: a deliverableKey query
' selects the current-deliverable path (authorization, then a match with the current round), and
' otherwise an approvalKey selects the assigned-approval path. Results go into the inherited data
' or success collections. The validation helpers record their own appendError and setupResponse
' before returning False or Nothing, so callers only exit.
Imports System.Collections
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API

	Public Class DeliverableReviews
		Inherits APIBase

		''' <summary>
		''' The path is kept for GetSubRoute, which every handler consults.
		''' </summary>
		Public Sub New(path As String)
			Me.path = path
		End Sub

		Public Overrides Sub getHandler()
			' An empty sub-route returns the review itself; GetSubRoute lowercases the segment, so
			' "Comments" also matches.
			Select Case GetSubRoute()
				Case ""
					GetReview()
				Case "comments"
					GetComments()
				Case Else
					' An unknown sub-route records an error message and sets 404.
					appendError("Unsupported deliverable review route.", "", 0L, StatusCodes.NOT_FOUND)
					setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
			End Select
		End Sub

		Public Overrides Sub postHandler()
			If GetSubRoute() = "comments" Then
				AddComment()
			Else
				appendError("Unsupported deliverable review route.", "", 0L, StatusCodes.NOT_FOUND)
				setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
			End If
		End Sub

		Public Overrides Sub putHandler()
			' PUT gets only a 405 status, with no appendError message.
			setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
		End Sub

		Public Overrides Sub deleteHandler()
			setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
		End Sub

		''' <summary>
		''' Returns one current workflow-step deliverable review, or one specific
		''' assigned approval review when approvalKey remains supplied.
		''' </summary>
		''' <remarks>
		''' Good output example:
		''' {
		'''   "status": 200,
		'''   "data": {
		'''     "review": {
		'''       "deliverableKey": "j9mZQH1Ir6s=",
		'''       "reviewRoundKey": "dgYP4cOhxfE=",
		'''       "files": [
		'''         {
		'''           "reviewRoundFileKey": "N9Xh1aye5wE=",
		'''           "deliverableFileKey": "7Fb8APqHhfI=",
		'''           "fileName": "Invitation Front.pdf",
		'''           "fileSize": "219823",
		'''           "fileExtension": ".pdf",
		'''           "isURL": 0,
		'''           "viewerType": "pdf",
		'''           "contentType": "application/pdf",
		'''           "pageCount": 1,
		'''           "thumbnailUrl": "/api/deliverableReviews/thumbnail?deliverableKey=j9mZQH1Ir6s%3d&reviewRoundKey=dgYP4cOhxfE%3d&reviewFileKey=N9Xh1aye5wE%3d",
		'''           "contentUrl": "/api/deliverableReviews/content?deliverableKey=j9mZQH1Ir6s%3d&reviewRoundKey=dgYP4cOhxfE%3d&reviewFileKey=N9Xh1aye5wE%3d",
		'''           "deliverableStep": {
		'''             "DeliverableStepKey": "IEeSTfnIBO8=",
		'''             "ApprovalStepKey": "8EYKDi3HaxQ=",
		'''             "Name": "UAT FRONT",
		'''             "StepNumber": 2,
		'''             "TeamOK": 0
		'''           },
		'''           "canComment": 1
		'''         }
		'''       ],
		'''       "approvals": [
		'''         {
		'''           "approvalKey": "zYZdSTnqk+E=",
		'''           "approvalStepKey": "8EYKDi3HaxQ=",
		'''           "stepName": "UAT FRONT",
		'''           "stepNumber": 2,
		'''           "teamOK": 0,
		'''           "approvalType": 0,
		'''           "startDate": "2026-04-23T06:37:34Z",
		'''           "endDate": "2026-04-23T06:37:34Z",
		'''           "approvalDate": "2025-11-03T19:23:42Z",
		'''           "oldApprovalRoundKey": "mrzhYMpncg0=",
		'''           "canApprove": 0
		'''         }
		'''       ],
		'''       "canComment": 1,
		'''       "canApprove": 0
		'''     }
		'''   },
		'''   "description": "Success",
		'''   "total": 1
		''' }
		'''
		''' Bad output examples:
		''' {
		'''   "status": 400,
		'''   "description": "status must be pending."
		''' }
		'''
		''' {
		'''   "status": 401,
		'''   "description": "Authentication required."
		''' }
		'''
		''' {
		'''   "status": 404,
		'''   "description": "The deliverable review was not found or is no longer assigned to this user."
		''' }
		''' </remarks>
		Private Sub GetReview()

			' A non-blank deliverableKey chooses the current-deliverable path; the approvalKey and
			' status checks below then never run.
			If u.OverrideBlank(request.QueryString("deliverableKey")).Length > 0 Then

				GetCurrentReview()

			Else

				Dim approvalKey As Int64
				' On False, ReadEncryptedQueryKey has already written the 400 response.
				If Not ReadEncryptedQueryKey("approvalKey", approvalKey) Then Exit Sub

				' The value is lowercased before comparing, so any casing of "pending" passes and
				' every other value gets 400.
				Dim status As String = u.OverrideBlank(request.QueryString("status"), "pending").ToLowerInvariant()
				If status <> "pending" Then

					appendError("status must be pending.", "", 0L, StatusCodes.BAD_REQUEST)
					setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
					Exit Sub

				End If

				Dim service As New Framework.Utility.DeliverableReviewMediaService(companyKey, userKey)
				' A missing approval row and a review that BuildReview cannot build both get the
				' same shared not-found message.
				Dim approvalRow As DataRow = service.GetAssignedApproval(approvalKey)
				If approvalRow Is Nothing Then

					NotFound()

				Else

					Dim review As ASObject = service.BuildReview(approvalKey, approvalRow)
					If review Is Nothing Then

						NotFound()

					Else

						data("review") = review

					End If

				End If

			End If

		End Sub

		''' <summary>
		''' Returns comments for one review round or assigned approval.
		''' </summary>
		''' <remarks>
		''' Good output example:
		''' {
		'''   "status": 200,
		'''   "data": {
		'''     "comments": [
		'''       {
		'''         "commentKey": "BkM1zsbST30=",
		'''         "parentCommentKey": "",
		'''         "approvalStepKey": "9ze9e22T1JU=",
		'''         "teamOK": 0,
		'''         "userKey": "1LXVuHdU2Ow=",
		'''         "userName": "",
		'''         "comment": "Yo Yo Yo",
		'''         "date": "2026-04-23T06:22:00Z",
		'''         "canEdit": 1,
		'''         "canDelete": 1,
		'''         "canReply": 1,
		'''         "reviewFileKey": "97B83Ssvn6k=",
		'''         "pageNumber": 1,
		'''         "viewPort": "[]",
		'''         "url": ""
		'''       }
		'''     ],
		'''     "count": 2
		'''   },
		'''   "description": "Success",
		'''   "total": 2
		''' }
		'''
		''' Bad output examples:
		''' {
		'''   "status": 401,
		'''   "description": "Authentication required."
		''' }
		'''
		''' {
		'''   "status": 404,
		'''   "description": "The deliverable review was not found or is no longer assigned to this user."
		''' }
		''' </remarks>
		Private Sub GetComments()

			' Same switch as GetReview: a non-blank deliverableKey sends the call to the
			' current-round comments.
			If u.OverrideBlank(request.QueryString("deliverableKey")).Length > 0 Then

				GetCurrentComments()
				Exit Sub

			End If

			Dim approvalKey As Int64
			Dim reviewFileKey As Int64
			' OrElse stops at the first bad key, so only that key's 400 is reported.
			If Not ReadEncryptedQueryKey("approvalKey", approvalKey) OrElse _
				 Not ReadEncryptedQueryKey("reviewFileKey", reviewFileKey) Then Exit Sub

			Dim service As New Framework.Utility.DeliverableReviewMediaService(companyKey, userKey)
			Dim approvalRow As DataRow = service.GetAssignedApproval(approvalKey)
			' The file must be authorized for this approval before any comments are built; a
			' missing approval or file gives 404.
			If approvalRow Is Nothing OrElse service.GetAuthorizedFile(approvalKey, reviewFileKey, approvalRow) Is Nothing Then

				NotFound()
				Exit Sub

			End If

			Dim comments As ArrayList = service.BuildComments(approvalKey, reviewFileKey, approvalRow)
			If comments Is Nothing Then

				NotFound()

			Else

				data("comments") = comments
				' count is the length of the returned list.
				data("count") = comments.Count

			End If

		End Sub

		''' <summary>
		''' Needs all three keys, passes them through RequireCurrentDeliverable, then demands the
		''' current round and an authorized file in it; any miss, or a Nothing comment list, gives
		''' CurrentNotFound.
		''' </summary>
		Private Sub GetCurrentComments()

			Dim deliverableKey As Int64
			Dim reviewRoundKey As Int64
			Dim reviewFileKey As Int64
			If Not ReadEncryptedQueryKey("deliverableKey", deliverableKey) OrElse _
				Not ReadEncryptedQueryKey("reviewRoundKey", reviewRoundKey) OrElse _
				Not ReadEncryptedQueryKey("reviewFileKey", reviewFileKey) Then

				Exit Sub

			End If

			Dim service As New Framework.Utility.DeliverableReviewMediaService(companyKey, userKey)
			If Not RequireCurrentDeliverable(service, deliverableKey) Then Exit Sub

			' Keys for an older round get 404 rather than that round's comments.
			If service.GetCurrentRoundKey(deliverableKey) <> reviewRoundKey OrElse _
				service.GetAuthorizedCurrentFile(deliverableKey, reviewRoundKey, reviewFileKey) Is Nothing Then

				CurrentNotFound()
				Exit Sub

			End If

			Dim comments As ArrayList = service.BuildCurrentComments(deliverableKey, reviewRoundKey, reviewFileKey)
			If comments Is Nothing Then

				CurrentNotFound()

			Else

				data("comments") = comments
				data("count") = comments.Count

			End If

		End Sub

		''' <summary>
		''' Loads the current round's review; a deliverable with no current round (key of zero or
		''' below) answers successfully with a null review instead of an error.
		''' </summary>
		Private Sub GetCurrentReview()

			Dim deliverableKey As Int64
			If Not ReadEncryptedQueryKey("deliverableKey", deliverableKey) Then Exit Sub

			Dim service As New Framework.Utility.DeliverableReviewMediaService(companyKey, userKey)
			If Not RequireCurrentDeliverable(service, deliverableKey) Then Exit Sub

			Dim reviewRoundKey As Int64 = service.GetCurrentRoundKey(deliverableKey)
			If reviewRoundKey <= 0 Then

				data("review") = Nothing

			Else

				Dim review As ASObject = service.BuildCurrentReview(deliverableKey, reviewRoundKey)
				If review Is Nothing Then

					CurrentNotFound()

				Else

					data("review") = review

				End If

			End If

		End Sub

		''' <summary>
		''' Adds one new top-level comment or reply to one visible review proof.
		''' </summary>
		''' <remarks>
		''' Good output example:
		''' {
		'''   "status": 200,
		'''   "data": [
		'''     {
		'''       "approvalKey": "zYZdSTnqk+E=",
		'''       "reviewFileKey": "97B83Ssvn6k=",
		'''       "pageNumber": 1,
		'''       "comment": "New Page"
		'''     }
		'''   ],
		'''   "description": "Success",
		'''   "total": 1
		''' }
		'''
		''' Bad output examples:
		''' {
		'''   "status": 400,
		'''   "description": "comment is required and cannot exceed 5000 characters."
		''' }
		'''
		''' {
		'''   "status": 400,
		'''   "description": "Attachments and markup cannot be added through this endpoint."
		''' }
		'''
		''' {
		'''   "status": 400,
		'''   "description": "Comments are no longer available for this review."
		''' }
		'''
		''' {
		'''   "status": 404,
		'''   "description": "The deliverable review was not found or is no longer assigned to this user."
		''' }
		''' </remarks>
		Private Sub AddComment()
			' GetSingleBodyItem has already written a 400 when the body does not hold exactly one
			' object.
			Dim item As ASObject = GetSingleBodyItem()
			If item Is Nothing Then Exit Sub

			' Only the presence of these keys is checked, so even a null value is rejected, and
			' this runs before any key is decoded.
			For Each deferred As String In {"attachments", "attachment", "markup", "markupData", "files"}
				If item.ContainsKey(deferred) Then
					appendError("Attachments and markup cannot be added through this endpoint.", "", 0L, StatusCodes.BAD_REQUEST)
					setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
					Exit Sub
				End If
			Next

			Dim approvalKey As Int64
			Dim reviewFileKey As Int64
			If Not ReadEncryptedBodyKey(item, "approvalKey", approvalKey) OrElse _
				 Not ReadEncryptedBodyKey(item, "reviewFileKey", reviewFileKey) Then

				Exit Sub

			End If

			' The comment is trimmed first, so a whitespace-only comment counts as empty, and the
			' 5000 limit applies to the trimmed text.
			Dim comment As String = u.OverrideBlank(item("comment")).Trim()
			If comment.Length = 0 OrElse comment.Length > 5000 Then

				appendError("comment is required and cannot exceed 5000 characters.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub

			End If

			Dim pageNumber As Integer = Convert.ToInt32(u.OverrideBlank(item("pageNumber"), 1L, ""))
			' Page numbers below 1 are rejected before any database work.
			If pageNumber < 1 Then

				appendError("pageNumber must be at least 1.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub

			End If

			Dim service As New Framework.Utility.DeliverableReviewMediaService(companyKey, userKey)
			Dim approvalRow As DataRow = service.GetAssignedApproval(approvalKey)
			Dim fileRow As DataRow = If(approvalRow Is Nothing, Nothing, service.GetAuthorizedFile(approvalKey, reviewFileKey, approvalRow))
			If approvalRow Is Nothing OrElse fileRow Is Nothing Then

				NotFound()
				Exit Sub

			End If

			' The viewer type is derived from the stored filePath; "unsupported" types and URL
			' proofs (isURL = 1) cannot take comments.
			Dim viewerType As String = Framework.Utility.DeliverableReviewMediaService.ViewerType(Convert.ToString(fileRow("filePath")))
			If viewerType = "unsupported" OrElse Convert.ToInt32(u.OverrideBlank(fileRow("isURL"), 0L, "")) = 1 Then

				appendError("Comments are not supported for this proof type.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub

			End If

			Dim pageCount As Integer = Convert.ToInt32(u.OverrideBlank(fileRow("pageCount"), 0L, ""))
			' Images accept only page 1; PDFs are bounded only when pageCount is positive. With
			' pageCount 3, page 4 gets 400; with pageCount 0, page 9 passes.
			If (viewerType = "image" AndAlso pageNumber <> 1) OrElse _
				 (viewerType = "pdf" AndAlso pageCount > 0 AndAlso pageNumber > pageCount) Then

				appendError("pageNumber is outside the proof file.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub

			End If

			' The comment context must exist with canComment equal to 1, and it also supplies the
			' round key, step key and round name stored below.
			Dim commentContext As DataRow = service.GetCommentContext(approvalKey, approvalRow)
			If commentContext Is Nothing OrElse Convert.ToInt32(u.OverrideBlank(commentContext("canComment"), 0L, "")) <> 1 Then

				appendError("Comments are no longer available for this review.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub

			End If

			' -1 stays as the parent key for a top-level comment.
			Dim parentCommentKey As Int64 = -1
			If item.ContainsKey("parentCommentKey") AndAlso u.OverrideBlank(item("parentCommentKey")).Length > 0 Then

				Try

					' A parentCommentKey that fails to decrypt or convert gets 400.
					parentCommentKey = Convert.ToInt64(Decrypt(u.OverrideBlank(item("parentCommentKey"))))

				Catch

					appendError("parentCommentKey is invalid.", "", 0L, StatusCodes.BAD_REQUEST)
					setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
					Exit Sub

				End Try

				' The parent must appear in this approval and file's comment list, so a reply
				' cannot target a comment on another file; otherwise 404.
				Dim comments As ArrayList = service.BuildComments(approvalKey, reviewFileKey, approvalRow)
				If Not ContainsComment(comments, parentCommentKey) Then

					NotFound()
					Exit Sub

				End If

			End If

			Dim comObj As New ASObject
			comObj("ReviewCommentKey") = -1
			comObj("ReviewRoundKey") = Convert.ToInt64(commentContext("reviewRoundKey"))
			comObj("ApprovalStepKey") = Convert.ToInt64(commentContext("approvalStepKey"))
			comObj("ParentCommentKey") = parentCommentKey
			comObj("UserKey") = userKey
			comObj("UserName") = ag.GetUserName(userKey)
			comObj("Comment") = comment
			' Page is fixed at 1 while the requested page number travels in Position.
			comObj("Page") = 1
			comObj("Position") = pageNumber
			comObj("ReviewRoundFileKey") = reviewFileKey
			' Markup and URL stay empty, matching the earlier rejection of markup and attachment
			' fields.
			comObj("MarkupData") = String.Empty
			comObj("URL") = String.Empty
			comObj("ReviewCommentStatus") = 0
			comObj("RoundName") = Convert.ToString(commentContext("roundName"))

			Dim rr As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			rr.addParam("comment", comObj)
			' An empty list is passed for email recipients.
			rr.addParam("sendEmailsToList", New Object() {})

			Dim roundAPI As New WJAPP.Modules.Projects.Round
			Dim response As ASObject = roundAPI.saveComment(rr)
			' Save errors are returned as 400 with the message that saveComment reported.
			If GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(response) Then

				appendError(GALTEVIO.Framework.RemoteObjectRequest.getResponseErrorMessage(response), "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Exit Sub

			End If

			Dim result As New ASObject
			' Keys are re-encrypted so the response uses the same form as the request.
			result("approvalKey") = Encrypt(approvalKey.ToString)
			result("reviewFileKey") = Encrypt(reviewFileKey.ToString)
			result("pageNumber") = pageNumber
			result("comment") = comment

			Dim savedComment As ASObject = TryCast(response("data"), ASObject)
			' commentKey is added only when the save response's data holds a ReviewCommentKey;
			' otherwise the result has no commentKey.
			If savedComment IsNot Nothing AndAlso savedComment.ContainsKey("ReviewCommentKey") Then

				result("commentKey") = Encrypt(Convert.ToString(savedComment("ReviewCommentKey")))

			End If

			success.Add(result)

		End Sub

		Private Function GetSubRoute() As String

			Dim parts() As String = u.OverrideBlank(path).Split("/"c)
			' Index 4 is the fifth segment, and a leading slash counts as an empty first segment;
			' "a/b/c/d/Comments" yields "comments", while paths with fewer segments yield "".
			If parts.Length > 4 Then Return parts(4).ToLowerInvariant()
			Return String.Empty

		End Function

		Private Function GetSingleBodyItem() As ASObject

			' The body must hold an "array" entry with exactly one element, which is then cast to
			' ASObject.
			If parms Is Nothing OrElse Not parms.Contains("array") OrElse parms("array").Length <> 1 Then

				appendError("The request body must contain exactly one object.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Return Nothing

			End If

			Return CType(parms("array")(0), ASObject)

		End Function

		''' <summary>
		''' Fails in three ways, each writing a 400 that names the parameter: blank, not decryptable
		''' to a number, or not positive. value is meaningful only when True is returned; an
		''' approvalKey that decrypts to "0" gives "approvalKey is invalid."
		''' </summary>
		Private Function ReadEncryptedQueryKey(name As String, ByRef value As Int64) As Boolean

			Dim encryptedValue As String = u.OverrideBlank(request.QueryString(name))
			If encryptedValue.Length = 0 Then

				appendError(name & " is required.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Return False

			End If

			Try

				value = Convert.ToInt64(Decrypt(encryptedValue))

			Catch

				appendError(name & " is invalid.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Return False

			End Try

			If value <= 0 Then

				appendError(name & " is invalid.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Return False

			End If

			Return True

		End Function

		''' <summary>
		''' Same three checks as ReadEncryptedQueryKey, but on a body field, and a key absent from
		''' the item also counts as "is required."
		''' </summary>
		Private Function ReadEncryptedBodyKey(item As ASObject, name As String, ByRef value As Int64) As Boolean

			If Not item.ContainsKey(name) OrElse u.OverrideBlank(item(name)).Length = 0 Then

				appendError(name & " is required.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Return False

			End If

			Try

				value = Convert.ToInt64(Decrypt(u.OverrideBlank(item(name))))

			Catch

				appendError(name & " is invalid.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Return False

			End Try

			If value <= 0 Then

				appendError(name & " is invalid.", "", 0L, StatusCodes.BAD_REQUEST)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
				Return False

			End If

			Return True

		End Function

		''' <summary>
		''' Matches by decrypting each listed commentKey and skipping entries that fail; a Nothing
		''' list returns False.
		''' </summary>
		Private Function ContainsComment(comments As ArrayList, commentKey As Int64) As Boolean

			If comments Is Nothing Then Return False
			For Each comment As ASObject In comments
				Try
					If Convert.ToInt64(Decrypt(Convert.ToString(comment("commentKey")))) = commentKey Then Return True
				Catch
					' Ignore invalid encrypted keys.
				End Try
			Next
			Return False

		End Function

		''' <summary>
		''' Shared 404 for the approval path, where a missing approval, file or review all look the
		''' same to the caller.
		''' </summary>
		Private Sub NotFound()

			appendError("The deliverable review was not found or is no longer assigned to this user.", "", 0L, StatusCodes.NOT_FOUND)
			setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")

		End Sub

		''' <summary>
		''' Only Allowed returns True. Denied maps to 403, NotFound to 404 and any other status to
		''' 500, the same mapping the binary handler uses.
		''' </summary>
		Private Function RequireCurrentDeliverable(service As Framework.Utility.DeliverableReviewMediaService, deliverableKey As Int64) As Boolean

			Dim result As APIEntityDetailResult = service.GetCurrentAuthorization(deliverableKey)
			Select Case result.Status
				Case APIEntityDetailStatus.Allowed
					Return True
				Case APIEntityDetailStatus.AccessDenied
					appendError("Access denied.", "", 0L, StatusCodes.FORBIDDEN)
					setupResponse(context, StatusCodes.FORBIDDEN, 0, "application/json")
				Case APIEntityDetailStatus.NotFound
					appendError("The Deliverable was not found.", "", 0L, StatusCodes.NOT_FOUND)
					setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
				Case Else
					appendError("Deliverable review could not be loaded.", "", 0L, StatusCodes.INTERNAL_SERVER_ERROR)
					setupResponse(context, StatusCodes.INTERNAL_SERVER_ERROR, 0, "application/json")
			End Select
			Return False

		End Function

		''' <summary>
		''' 404 for the current-deliverable path, used for a stale round, an unauthorized file, or a
		''' review or comment list that could not be built.
		''' </summary>
		Private Sub CurrentNotFound()

			appendError("The current Deliverable review, round, or file was not found.", "", 0L, StatusCodes.NOT_FOUND)
			setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")

		End Sub

	End Class

End Namespace
