' Serves a read-only API endpoint that returns a single notification as a structured payload. A
' GET request decrypts the notificationKey query value and loads the row with
' sptAPINotificationGet for the current company. buildNotification then shapes that row into an
' ASObject with encrypted keys, a UTC timestamp, approval routing and display text. Approval
' routing asks spAppApprovalGetList which entities the notification's user can approve and caches
' the answer per user and entity table for the life of the instance. Display text comes from
' buildGrowlText, which reads entity-specific details and then lets a notification action, or
' failing that an approval status, replace the title and body. POST, PUT and DELETE are refused.
Imports System.Web
Imports STG
Imports WJAPP.Framework
Imports System.Data.SqlClient
Imports System.IO
Imports namespacedeclarations = WJAPP.Global
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework.Common
Imports WJAPP.Framework.Companies

Namespace WJAPP.API
Public Class Notifications
	Inherits APIBase

	''' <summary>
	''' Cache filled by getApprovalRouteKeys, keyed by "userKey|approvalEntity" (for example
	''' "42|tTimeSheet"). Each inner dictionary maps an entity key to itself, so a lookup is really
	''' a membership test. Entries never expire while the instance lives.
	''' </summary>
	Private ReadOnly approvalRouteKeys As New Dictionary(Of String, Dictionary(Of Long, Long))

	Sub New(path As String)
		Me.path = path
	End Sub

	Public Overrides Sub getHandler()
		Dim notificationKeyString As String = u.OverrideBlank(request.QueryString("notificationKey"))
		Dim apiNotificationKey As Long

		' Any exception from decryption or the Int64 conversion, such as non-numeric or overlong
		' text, produces a 400 and stops before any lookup, so data gets no "notification" entry.
		Try
			apiNotificationKey = Convert.ToInt64(Decrypt(notificationKeyString))
		Catch ex As Exception
			appendError("notificationKey is invalid.", "", 0, StatusCodes.BAD_REQUEST)
			APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
			Exit Sub
		End Try

		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", companyKey, 0, 0)
		d.AddParameter("@APINotificationKey", apiNotificationKey, 0, 0)

		' The lookup passes the current companyKey together with the decrypted key, and a missing
		' row is answered with a 404.
		Dim row As DataRow = d.ExecuteDataRow("sptAPINotificationGet")
		If row Is Nothing Then
			appendError("Notification was not found.", "", 0, APIBase.StatusCodes.NOT_FOUND)
			APIBase.setupResponse(context, APIBase.StatusCodes.NOT_FOUND, 0, "application/json")
			Exit Sub
		End If

		data("notification") = buildNotification(row)
	End Sub

	''' <summary>
	''' Builds the outgoing payload from one notification row. APINotificationKey, UserKey,
	''' EntityKey, NotificationTypeNumber, DateAdded, LoggedUserKey and IsDeleted are read without a
	''' column check. ApprovalStage and NotificationAction are optional and are checked for both
	''' presence and DBNull first.
	''' </summary>
	Protected Function buildNotification(row As DataRow) As ASObject
		Dim notification As New ASObject
		Dim notificationKey As Long = Convert.ToInt64(row("APINotificationKey"))
		Dim userKey As Long = Convert.ToInt64(row("UserKey"))
		Dim entityKey As Long = Convert.ToInt64(row("EntityKey"))
		Dim notificationType As String = u.OverrideBlank(row("NotificationType"))
		Dim status As String = ""
		Dim notificationStage As String = ""
		Dim notificationAction As String = ""
		' Stage and action are lower-cased because getApprovalEntity and buildGrowlText compare
		' them against lowercase literals such as "review", "approval" and "resubmitted". Each is
		' emitted only when non-empty.
		If row.Table.Columns.Contains("ApprovalStage") AndAlso Convert.IsDBNull(row("ApprovalStage")) = False Then
			notificationStage = u.OverrideBlank(row("ApprovalStage")).ToLowerInvariant
			If notificationStage.Length > 0 Then notification("approvalStage") = notificationStage
		End If
		If row.Table.Columns.Contains("NotificationAction") AndAlso Convert.IsDBNull(row("NotificationAction")) = False Then
			notificationAction = u.OverrideBlank(row("NotificationAction")).ToLowerInvariant
			If notificationAction.Length > 0 Then notification("notificationAction") = notificationAction
		End If

		notification("event") = "api_notification"
		notification("version") = 1
		' Every key leaves the API encrypted, the same form getHandler expects when a
		' notificationKey comes back in.
		notification("notificationKey") = Encrypt(notificationKey.ToString)
		notification("companyKey") = Encrypt(companyKey.ToString)
		notification("userKey") = Encrypt(userKey.ToString)
		notification("type") = notificationType
		notification("typeNumber") = Convert.ToInt32(row("NotificationTypeNumber"))
		notification("entityKey") = Encrypt(entityKey.ToString)

		' Status stays "" when ApprovalStatus is DBNull. Both the routing log check and the status
		' overrides in buildGrowlText then treat the notification as having no status.
		If Convert.IsDBNull(row("ApprovalStatus")) = False Then
			status = u.OverrideBlank(row("ApprovalStatus")).ToLowerInvariant
		End If

		' Has to run after status and stage are resolved, because routing depends on the stage for
		' billing worksheets and logs misses only for pending status.
		addApprovalRouting(notification, notificationType, entityKey, userKey, notificationKey, status, notificationStage)

		' DateAdded is marked as UTC without any conversion, then written with seven fractional
		' digits and a literal Z suffix in the invariant culture.
		Dim dateAdded As DateTime = DateTime.SpecifyKind(Convert.ToDateTime(row("DateAdded")), DateTimeKind.Utc)
		notification("dateAdded") = dateAdded.ToString("yyyy-MM-dd'T'HH:mm:ss.fffffff'Z'", System.Globalization.CultureInfo.InvariantCulture)
		If status.Length > 0 Then
			notification("status") = status
		End If
		' isDeleted is true only when the stored value equals 1. Any other number gives false.
		notification("isDeleted") = u.OverrideBlank(row("IsDeleted"), 0L, "") = 1L

		' LoggedUserKey is passed along because the timesheet text names that user as the sender.
		Dim growlTextData As ASObject = buildGrowlText(notificationType, entityKey, Convert.ToInt64(row("LoggedUserKey")), userKey, notificationStage, status, notificationAction)
		notification("title") = growlTextData("title")
		notification("body") = growlTextData("body")
		notification("messageLabels") = growlTextData("messageLabels")

		Return notification
	End Function

	''' <summary>
	''' Adds approvalType and approvalKey only when all four conditions hold: the type maps to an
	''' approval entity, the public approval type is non-empty, the entity key is positive, and the
	''' key appears in the user's routing set. Because the routing dictionary maps keys to
	''' themselves, approvalKey always equals the entity key.
	''' </summary>
	Private Sub addApprovalRouting(notification As ASObject, notificationType As String, notificationEntityKey As Long, notificationUserKey As Long, notificationKey As Long, approvalStatus As String, Optional approvalStage As String = "")
		Dim approvalEntity As String = getApprovalEntity(notificationType, approvalStage)
		' This call runs before the guard below, so it also runs when approvalEntity is empty.
		Dim approvalType As String = Approvals.publicApprovalType(approvalEntity)
		Dim approvalKey As Long

		If approvalEntity.Length = 0 OrElse approvalType.Length = 0 OrElse notificationEntityKey <= 0 Then Exit Sub

		Dim approvalRoutingKeys As Dictionary(Of Long, Long) = getApprovalRouteKeys(notificationUserKey, approvalEntity)
		' A miss leaves the notification without approval fields. Only a "pending" status writes a
		' debug entry, and every other status skips silently.
		If approvalRoutingKeys.TryGetValue(notificationEntityKey, approvalKey) = False Then
			If approvalStatus.ToLowerInvariant = "pending" Then
				u.logDebug("[API NOTIFICATION] pending approval routing not found. CompanyKey=" & companyKey & "; APINotificationKey=" & notificationKey & "; UserKey=" & notificationUserKey & "; NotificationType=" & notificationType & "; EntityKey=" & notificationEntityKey)
			End If
			Exit Sub
		End If

		notification("approvalType") = approvalType
		notification("approvalKey") = Encrypt(approvalKey.ToString)
	End Sub

	''' <summary>
	''' Merges two passes of spAppApprovalGetList into one set of entity keys: BackupApprover 0
	''' first, then 1. A key returned by both passes is simply written twice with the same value.
	''' Later calls for the same user and entity return the cached set without touching the
	''' database.
	''' </summary>
	Private Function getApprovalRouteKeys(notificationUserKey As Long, approvalEntity As String) As Dictionary(Of Long, Long)
		Dim cacheKey As String = notificationUserKey.ToString & "|" & approvalEntity

		If approvalRouteKeys.ContainsKey(cacheKey) Then
			Return approvalRouteKeys(cacheKey)
		End If

		Dim approvalKeys As New Dictionary(Of Long, Long)

		For backupApprover As Integer = 0 To 1
			' The local temp table #tCustomFields1 exists only within its SQL Server session, so
			' it must be created on the same connection that then runs spAppApprovalGetList.
			' AutoCloseConnection is held False across both calls, and the Finally block resets it
			' to True even when a call throws.
			d.AutoCloseConnection = False
			Try
				d.RemoveParameters(False)
				d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tCustomFields1 (CustomFieldKey int null)", True)

				d.RemoveParameters(False)
				d.AddParameter("@UserKey", notificationUserKey, 0, 0)
				d.AddParameter("@Entity", approvalEntity, 0, 0)
				d.AddParameter("@BackupApprover", CLng(backupApprover), 0, 0)

				Dim ds As DataSet = d.ExecuteDataset("spAppApprovalGetList")
				' Every returned table is scanned. Tables without an EntityKey column are skipped,
				' and keys of zero or below are ignored.
				For Each dt As DataTable In ds.Tables
					If dt.Columns.Contains("EntityKey") = False Then Continue For

					For Each dr As DataRow In dt.Rows
						Dim entityKey As Long = u.OverrideBlank(dr("EntityKey"), 0L, "")

						If entityKey > 0 Then
							approvalKeys(entityKey) = entityKey
						End If
					Next
				Next
			Finally
				d.AutoCloseConnection = True
			End Try
		Next

		' An empty set is cached as well, so a user with nothing to approve is not queried again
		' for that entity.
		approvalRouteKeys(cacheKey) = approvalKeys

		Return approvalKeys
	End Function

	''' <summary>
	''' Maps an API notification type to the approval entity name used for routing.
	''' billing_worksheet depends on the lowercase stage: "review" gives tBilling, "approval" gives
	''' tBillingApprove, and anything else gives "". Unlisted types such as calendar,
	''' task_assignment, quote and tracking also return "", which makes addApprovalRouting exit
	''' early.
	''' </summary>
	Private Function getApprovalEntity(notificationType As String, Optional approvalStage As String = "") As String
		Select Case notificationType
			Case "timesheet"
				Return "tTimeSheet"
			Case "expense"
				Return "tExpenseEnvelope"
			Case "estimate"
				Return "tEstimate"
			Case "voucher"
				Return "tVoucher"
			Case "invoice"
				Return "tInvoice"
			Case "po"
				Return "tPurchaseOrderPO"
			Case "io"
				Return "tPurchaseOrderIO"
			Case "bo"
				Return "tPurchaseOrderBC"
			Case "credit_card"
				Return "tVoucherCC"
			Case "journalentry"
				Return "tJournalEntry"
			Case "deliverable_approve"
				Return "tReviewDeliverable"
			Case "meeting_approve"
				Return "submittedMeeting"
			Case "project_request"
				Return "tRequest"
			Case "revenue_forecast"
				Return "tForecast"
			Case "billing_worksheet"
				If approvalStage = "review" Then
					Return "tBilling"
				ElseIf approvalStage = "approval" Then
					Return "tBillingApprove"
				Else
					Return ""
				End If
			Case Else
				Return ""
		End Select
	End Function

	''' <summary>
	''' The resource is read-only, so POST, PUT and DELETE all answer 405 with no body data.
	''' </summary>
	Public Overrides Sub postHandler()
		APIBase.setupResponse(context, APIBase.StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
	End Sub

	Public Overrides Sub putHandler()
		APIBase.setupResponse(context, APIBase.StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
	End Sub

	Public Overrides Sub deleteHandler()
		APIBase.setupResponse(context, APIBase.StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
	End Sub

	''' <summary>
	''' Works in three steps. First, per-entity text and labels are built, with the first label
	''' being the item's identifier. Second, a recognised notificationAction replaces title and
	''' body. Third, approvalStatus replaces them only when there is no action. Example: entity "po"
	''' with status "approved", no action and a PO number found gives the title "Purchase Order
	''' Approved" and a body of the number plus " has received final approval."
	''' </summary>
	Protected Function buildGrowlText(entity As String, entityKey As Long, loggedUserKey As Long, notificationUserKey As Long, Optional approvalStage As String = "", Optional approvalStatus As String = "", Optional notificationAction As String = "") As ASObject
		Dim growlList As New ArrayList
		Dim title As String = ""
		Dim growlText As String = ""
		Dim approvalCallToAction As String = vbLf & "Click here to approve."
		Dim notificationNoun As String
		Dim notificationSubject As String
		Dim notificationData As New ASObject

		Select Case entity
			Case "test"
				title = "Test Notification"
				growlText = "This is a test notification"
			Case "estimate"
				Dim estimateRow As DataRow = ag.GetEstimateRow(entityKey)

				If estimateRow IsNot Nothing Then
					' When the estimate row is missing, the label list stays empty, so the body
					' below stays "" while the title is still set.
					growlList.Add("(" & u.OverrideNull(estimateRow("EstimateNumber")) & ") " & u.OverrideNull(estimateRow("EstimateName")))
				End If

				title = "Estimate to Approve"
				If growlList.Count > 0 Then
					growlText = "Estimate " & growlList(0) & " has been submitted for your approval." & approvalCallToAction
				End If
			Case "timesheet"
				' The timesheet case always adds exactly one label, the logged user's name, so
				' growlList(0) is safe here.
				growlList.Add(ag.GetUserName(loggedUserKey))
				title = "Time Sheet to Approve"
				growlText = "A time sheet from " & growlList(0) & " has been submitted for your approval." & approvalCallToAction
			Case "task_assignment"
				Dim taskRow As DataRow = ag.GetTaskRow(entityKey)

				If taskRow IsNot Nothing Then
					growlList.Add(u.OverrideNull(taskRow("TaskID")) & " - " & u.OverrideNull(taskRow("TaskName")))
					growlList.Add(u.OverrideNull(taskRow("Project")))
				End If

				title = "Task Assignment"
				' Both the task label and the project label are needed, so the body is written
				' only when the task row was found.
				If growlList.Count > 1 Then
					growlText = "You have a new assignment on task " & growlList(0) & " on project " & growlList(1)
				End If
			Case "expense"
				d.RemoveParameters(False)
				d.AddParameter("@ExpenseEnvelopeKey", entityKey, 0, 0)

				Dim expenseRow As DataRow = d.ExecuteDataRow("sptExpenseEnvelopeGet")

				If expenseRow IsNot Nothing Then
					growlList.Add(u.OverrideNull(expenseRow("EnvelopeNumber")))
					growlList.Add(u.OverrideNull(expenseRow("UserName")))
				End If

				title = "Expense Report to Approve"

				If growlList.Count > 1 Then
					growlText = "Expense Report " & growlList(0) & " from " & growlList(1) & " has been submitted for your approval." & approvalCallToAction
				End If
			Case "po", "io", "bo"
				d.RemoveParameters(False)
				d.AddParameter("@PurchaseOrderKey", entityKey, 0, 0)

				Dim poRow As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
				Dim poText As String

				If poRow IsNot Nothing Then
					growlList.Add(u.OverrideNull(poRow("PurchaseOrderNumber")))
				End If

				' This case covers only po, io and bo, so any value other than po or io here is
				' bo.
				poText = If(entity = "po", "Purchase Order", If(entity = "io", "Insertion Order", "Broadcast Order"))
				title = poText & " to Approve"

				If growlList.Count > 0 Then
					growlText = poText & " " & growlList(0) & " has been submitted for your approval." & approvalCallToAction
				End If
			Case "voucher", "credit_card"
				d.RemoveParameters(False)
				d.AddParameter("@VoucherKey", entityKey, 0, 0)

				Dim voucherRow As DataRow = d.ExecuteDataRow("sptVoucherGet")
				Dim voucherText As String

				If voucherRow IsNot Nothing Then
					growlList.Add(u.OverrideBlank(voucherRow("InvoiceNumber")))
				End If

				voucherText = If(entity = "voucher", "Vendor Invoice", "Credit Card Charge")
				title = voucherText & " to Approve"

				If growlList.Count > 0 Then
					growlText = voucherText & " " & growlList(0) & " has been submitted for your approval." & approvalCallToAction
				End If
			Case "invoice"
				Dim invoiceRow As DataRow = ag.GetInvoiceRow(entityKey)

				If invoiceRow IsNot Nothing Then
					growlList.Add(u.OverrideBlank(invoiceRow("InvoiceNumber")))
				End If

				title = "Client Invoice to Approve"

				If growlList.Count > 0 Then
					growlText = "Client Invoice " & growlList(0) & " has been submitted for your approval." & approvalCallToAction
				End If
			Case "journalentry"
				d.RemoveParameters(False)
				d.AddParameter("@JournalEntryKey", entityKey, 0, 0)

				Dim journalRow As DataRow = d.ExecuteDataRow("sptJournalEntryGet")

				If journalRow IsNot Nothing Then
					growlList.Add(u.OverrideBlank(journalRow("JournalNumber")))
				End If

				title = "Journal Entry to Approve"

				If growlList.Count > 0 Then
					growlText = "Journal Entry " & growlList(0) & " has been submitted for your approval." & approvalCallToAction
				End If
			Case "quote"
				title = "Request for Quote"
				growlText = "You have received a response to your request for quote." & vbLf & "Click here to view your quote"
			Case "calendar", "meeting_approve"
				' The calendar is opened for the notification's recipient, not the logged user.
				Dim userCalendar As New WJAPP.Framework.CommonObjects.Calendar(notificationUserKey, companyKey, "APINotification")
				Dim meetingData As ASObject = userCalendar.getMeeting(entityKey, False, Nothing, 0L)

				If CObj(meetingData) IsNot Nothing Then
					growlList.Add(u.OverrideBlank(meetingData("Subject")))
				End If

				If entity = "calendar" Then
					title = "You have been invited to a meeting"

					If growlList.Count > 0 Then
						growlText = growlList(0) & vbLf & "Click here to accept or decline."
					End If
				Else
					' A missing meeting is treated as status 0. Only statuses 2, 3 and 4 set any
					' text, and every other value leaves both title and body empty unless an
					' override below applies.
					Select Case CInt(If(CObj(meetingData) Is Nothing, 0L, u.OverrideBlank(meetingData("Status"), 0L, "")))
						Case 2
							title = "Meeting to Approve"

							If growlList.Count > 0 Then
								growlText = "Meeting " & growlList(0) & " has been submitted for your approval." & approvalCallToAction
							End If
						Case 3
							title = "Meeting Rejected"

							If growlList.Count > 0 Then
								growlText = "Meeting " & growlList(0) & " has been rejected."
							End If
						Case 4
							title = "Meeting Approved"

							If growlList.Count > 0 Then
								growlText = "Meeting " & growlList(0) & " has been approved."
							End If
					End Select
				End If
			Case "deliverable_approve"
				title = "Deliverable to Review"
				growlText = "You have a deliverable to approve." & approvalCallToAction
			Case "project_request"
				Dim requestRow As DataRow = ag.GetProjectRequestRow(entityKey)

				If requestRow IsNot Nothing Then
					Dim tempReqID As String = u.OverrideBlank(requestRow("RequestID"))
					Dim tempReqName As String = u.OverrideBlank(requestRow("Subject"))

					' The subject is appended as " - Subject" only when it is non-empty. Otherwise
					' the label is the bare request ID.
					If tempReqName.Length > 0 Then tempReqID += " - " & tempReqName
					growlList.Add(tempReqID)
				End If

				title = "Project Request to Approve"
				If growlList.Count > 0 Then
					growlText = "Project Request " & growlList(0) & " has been submitted for your approval." & approvalCallToAction
				End If
			Case "revenue_forecast"
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@ForecastKey", entityKey, 0, 0)

				' The inline query is parameterised and filtered by companyKey, so a forecast from
				' another company yields no label.
				Dim forecastRow As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT ForecastName FROM tForecast (NOLOCK) WHERE CompanyKey=@CompanyKey AND ForecastKey=@ForecastKey")
				If forecastRow IsNot Nothing Then growlList.Add(u.OverrideBlank(forecastRow("ForecastName")))

				title = "Revenue Forecast to Review"
				If growlList.Count > 0 Then
					growlText = growlList(0) & " has been submitted for your review." & approvalCallToAction
				End If
			Case "billing_worksheet"
				d.RemoveParameters(False)
				d.AddParameter("@BillingKey", entityKey, 0, 0)

				Dim billingRow As DataRow = d.ExecuteDataRow("sptBillingGet")
				If billingRow IsNot Nothing Then growlList.Add(u.OverrideBlank(billingRow("BillingID")))

				' The stage arrives lower-cased from buildNotification. Any stage other than
				' review or approval gets the generic attention wording.
				Select Case approvalStage
					Case "review"
						title = "Billing Worksheet to Review"
						If growlList.Count > 0 Then
							growlText = "Billing Worksheet " & growlList(0) & " is ready for your review." & approvalCallToAction
						End If
					Case "approval"
						title = "Billing Worksheet to Approve"
						If growlList.Count > 0 Then
							growlText = "Billing Worksheet " & growlList(0) & " has been submitted for your approval." & approvalCallToAction
						End If
					Case Else
						title = "Billing Worksheet Requires Attention"
						If growlList.Count > 0 Then
							growlText = "Billing Worksheet " & growlList(0) & " requires your attention." & approvalCallToAction
						End If
				End Select
			Case "tracking"
				d.RemoveParameters(False)
				d.AddParameter("@FormKey", entityKey, 0, 0)

				Dim trackingRow As DataRow = d.ExecuteDataRow("sptFormGet")

				If trackingRow IsNot Nothing Then
					growlList.Add(u.OverrideNull(trackingRow("Subject")))
				End If

				title = "Tracking Form Assignment"

				If growlList.Count > 0 Then
					growlText = "Tracking Form " & growlList(0) & " has been assigned to you or updated." & vbLf & "Click here to view your tracking forms."
				End If
			Case Else
				' An unknown entity gets a generic title and an empty body, unless an action or
				' status override below replaces them.
				title = "Evrebex Notification"
		End Select

		notificationNoun = Me.notificationNoun(entity)
		' The subject is the first label, or the noun when no label was found. For example, a
		' rejected estimate whose row is missing reads "Estimate was rejected or returned for
		' changes."
		notificationSubject = If(growlList.Count > 0, growlList(0).ToString(), notificationNoun)

		' An action replaces both title and body whatever the entity was. "changed" and
		' "changes_requested" use fixed meeting and deliverable titles, even for other entities.
		' An unrecognised action changes nothing here, yet it still blocks the status overrides
		' below.
		Select Case notificationAction
			Case "resubmitted"
				title = notificationNoun & " Resubmitted"
				growlText = notificationSubject & " has been resubmitted for your approval." & approvalCallToAction
			Case "reassigned", "escalated"
				title = notificationNoun & " Assigned to You"
				growlText = notificationSubject & " has been reassigned or escalated to you for approval." & approvalCallToAction
			Case "changed"
				title = "Meeting Changed"
				growlText = notificationSubject & " has been changed. Click here to review the updated meeting."
			Case "cancelled"
				title = If(entity = "calendar", "Meeting Cancelled", notificationNoun & " Cancelled")
				growlText = notificationSubject & " has been cancelled or withdrawn."
			Case "changes_requested"
				title = "Deliverable Changes Requested"
				growlText = notificationSubject & " requires changes. Click here to review the feedback."
			Case "approved"
				title = notificationNoun & " Approved"
				growlText = notificationSubject & " has received final approval."
			Case "rejected"
				title = notificationNoun & " Rejected"
				growlText = notificationSubject & " was rejected or returned for changes."
		End Select

		' Status overrides apply only when there is no action at all. Values such as "pending"
		' keep the entity-specific text.
		If notificationAction.Length = 0 Then
			Select Case approvalStatus
				Case "approved"
					title = notificationNoun & " Approved"
					growlText = notificationSubject & " has received final approval."
				Case "rejected"
					title = notificationNoun & " Rejected"
					growlText = notificationSubject & " was rejected or returned for changes."
				Case "cancelled", "deleted"
					title = notificationNoun & " Cancelled"
					growlText = notificationSubject & " has been cancelled or withdrawn."
			End Select
		End If

		notificationData("title") = title
		notificationData("body") = growlText
		' messageLabels carries the collected labels in order and may be an empty array when no
		' lookup found a row.
		notificationData("messageLabels") = growlList.ToArray()

		Return notificationData
	End Function

	''' <summary>
	''' Gives the display noun used by the action and status overrides. Unlisted entities, including
	''' test, task_assignment, quote and tracking, fall back to "Approval".
	''' </summary>
	Private Function notificationNoun(entity As String) As String
		Select Case entity
			Case "estimate"
				Return "Estimate"
			Case "timesheet"
				Return "Time Sheet"
			Case "expense"
				Return "Expense Report"
			Case "po"
				Return "Purchase Order"
			Case "io"
				Return "Insertion Order"
			Case "bo"
				Return "Broadcast Order"
			Case "voucher"
				Return "Vendor Invoice"
			Case "credit_card"
				Return "Credit Card Charge"
			Case "invoice"
				Return "Client Invoice"
			Case "journalentry"
				Return "Journal Entry"
			Case "calendar", "meeting_approve"
				Return "Meeting"
			Case "deliverable_approve"
				Return "Deliverable"
			Case "project_request"
				Return "Project Request"
			Case "revenue_forecast"
				Return "Revenue Forecast"
			Case "billing_worksheet"
				Return "Billing Worksheet"
			Case Else
				Return "Approval"
		End Select
	End Function
End Class
End Namespace
