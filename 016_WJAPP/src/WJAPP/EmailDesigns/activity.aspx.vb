' Builds the data for an activity notification email. Page_Load reads the request options from
' emailData, builds an unsubscribe link, then chooses a loader by activityType: getActivityData
' for "Activity", getIssueData for "Issue", and getDiaryData for any other type, such as diaries
' and to-dos. Each loader calls stored procedures through d. An @ActivityKey parameter stays in
' place across consecutive calls until RemoveParameters clears it. The loaders fill the protected
' fields: row, activityDetails, attachments, comment lists and the entity links. buildPOReport
' makes a purchase order report file for recipients who are clients or vendors.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.EmailDesigns
Partial Public Class activity
	Inherits EmailBase

	''' <summary>
	''' Copied from key in Page_Load; every loader queries with it and the unsubscribe token embeds
	''' it.
	''' </summary>
	Protected activityKey As Long
	Protected activityType As String
	Protected recipientIsClientVendor As Boolean = False
	Protected visibleToClient As Boolean = False
	Protected replyMessageVisible As Boolean = False
	Protected localTimeZoneIndex As Integer
	Protected assignToName As String = ""
	Protected userNames As String = ""
	Protected customSubject As String = ""
	Protected hasCustomSubject As Boolean = False
	''' <summary>
	''' Stays "replied" unless a diary thread holds a single row, in which case getDiaryData
	''' switches it to "posted".
	''' </summary>
	Protected postLabel As String = "replied"
	''' <summary>
	''' getDiaryData fills dtComments; getIssueData fills dvComments instead, so each path leaves
	''' the other empty.
	''' </summary>
	Protected dtComments As DataTable
	Protected dvComments As DataView
	''' <summary>
	''' These links start as "#" so an unset one still renders as an anchor; the invoice, voucher
	''' and order links below start empty and are set only when a positive key is found.
	''' </summary>
	Protected projectLink As String = "#"
	Protected threadLink As String = "#"
	Protected taskLink As String = "#"
	Protected deliverableLink As String = "#"
	Protected activityLinkMobile As String = "#'"
	Protected invoiceLink As String = ""
	Protected voucherLink As String = ""
	Protected orderLink As String = ""
	Protected unsubscribeLink As String = ""
	Protected invoiceNumber As String = ""
	Protected voucherNumber As String = ""
	Protected orderNumber As String = ""
	Protected notes As String = ""
	Protected dtAtt As DataTable
	''' <summary>
	''' activityDetails comes from the first row of table 0 of sptActivityGetDetail; projectDetails
	''' is set only by getDiaryData, from table 10.
	''' </summary>
	Protected activityDetails, projectDetails As ASObject
	Protected completed As Boolean
	Protected completionMsg As String = ""
	Protected emailRecipients As Array
	Protected userSignature As String = ""
	Protected activityLink As String = ""
	''' <summary>
	''' Set only by getIssueData, from the first issue history row.
	''' </summary>
	Protected mostRecentComment As ASObject
	Protected deliverableName As String = ""

	Protected PRID As String = ""
	Protected requestLink As String = ""
	Protected ebwsLink As String = ""
	Protected ebwsID As String = ""
	Protected currentUserKey As Long
	Protected currentCompanyKey As Long
	Protected todoNoteAtBottom As Boolean = False
	Protected emailPreviewVisible As Boolean = False
	''' <summary>
	''' Holds the detail dataset for the diary and activity paths; getIssueData declares a local of
	''' the same name instead.
	''' </summary>
	Private ds As DataSet

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		If Not initRequest(True) Then setResponseAccessDenied()
		activityKey = key
		' Each emailData value below falls back to the given default when blank; the time zone
		' falls back to the page's own timeZoneIndex.
		emailPreviewVisible = hasCustomization("emailPreview")
		activityType = u.OverrideBlank(emailData("activityType"))
		recipientIsClientVendor = u.OverrideBlank(emailData("toClientVendor"), False)
		replyMessageVisible = u.OverrideBlank(emailData("replyMessageVisible"), False)
		localTimeZoneIndex = u.OverrideBlank(emailData("timeZoneIndex"), timeZoneIndex)
		customSubject = Server.UrlDecode(u.OverrideBlank(emailData("customSubject")))
		currentUserKey = u.OverrideBlank(emailData("userKey"), 0)
		todoNoteAtBottom = u.OverrideBlank(emailData("todoNoteAtBottom"), False)
		hasCustomSubject = customSubject.Length > 0
		' A custom subject always hides the reply message, whatever emailData asked for.
		If hasCustomSubject Then replyMessageVisible = False
		userNames = u.OverrideBlank(emailData("userNames"))
		currentCompanyKey = u.OverrideBlank(emailData("companyKey"), 0)

		' Splitting an empty userNames yields one empty element, not an empty array.
		emailRecipients = userNames.Split(","c)
		' The token joins activity key, user key and 1 with pipes, e.g. activity 500 and user 7
		' give "500|7|1", which BuildLink wraps before appLinkFullPath makes it absolute.
		unsubscribeLink = appLinkFullPath(u.OverrideBlank(u.BuildLink("cm/activities/unsubscribe.aspx", activityKey & "|" & currentUserKey & "|" & 1)))
		' Exact, case-sensitive matches; any other value, including blank, goes to the diary
		' loader.
		If activityType <> "Activity" And activityType <> "Issue" Then
			getDiaryData()
		Else
			If activityType = "Activity" Then
				getActivityData()
			Else
				getIssueData()
			End If
		End If
	End Sub

	Protected Function getActivityType(ByVal rowActivity As ASObject) As String
		Dim activityType As Object = rowActivity("ActivityEntity")
		If activityType = "ToDo" Then
			Return "To Do"
		Else
			Return rowActivity("ActivityEntity")
		End If
	End Function

	''' <summary>
	''' Loads a diary or to-do thread, works out which thread row is the main one and which are
	''' comments, and builds links from the thread's campaign or project.
	''' </summary>
	Private Sub getDiaryData()
		'get activity details if "todo" get assign to user.
		d.RemoveParameters(False)
		d.AddParameter("@ActivityKey", activityKey)
		' The @ActivityKey parameter added above is not cleared, so the link list and detail calls
		' below also query the current activity.
		Dim dv As DataView = d.ExecuteDataView("sptActivityGetThread")
		Dim currencyID As String = f.GetPreference(companyKey, "CurrencyID")
		' deliverable link
		Dim dv1 As DataView = d.ExecuteDataView("sptActivityLinkGetList")
		Dim deliverableKey As Long
		' Filters keep only the first matching row: one deliverable and one request link at most.
		If d.Populated Then
			dv1.RowFilter = "Entity = 'tReviewDeliverable'"
			If dv1.Count > 0 Then
				deliverableKey = u.OverrideNull(dv1(0)("EntityKey"), 0)
				deliverableName = u.OverrideNull(dv1(0)("LinkDescription"))
			End If
			dv1.RowFilter = "Entity = 'tRequest'"
			If dv1.Count > 0 Then
				PRID = u.OverrideNull(dv1(0)("LinkDescription"))
			End If
		End If

		ds = d.ExecuteDataset("sptActivityGetDetail")
		If ds.Tables(0).Rows.Count > 0 Then
			activityDetails = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))
			' With TaskID "T1" and TaskName "Design" this gives "T1-Design"; a blank name gives
			' "T1-".
			If u.OverrideBlank(activityDetails("TaskID")).Length > 0 Then
				activityDetails("TaskFullName") = activityDetails("TaskID") & "-" & u.OverrideBlank(activityDetails("TaskName"))
			End If
			assignToName = u.OverrideBlank(activityDetails("AssignedUserName"))
			' Only a Completed value of 1 counts; blank falls back to 0 and so reads as not
			' completed.
			completed = u.OverrideBlank(activityDetails("Completed"), 0) = 1
			If activityType = "ToDo" And completed Then
				completionMsg = " (who has completed this To Do)"
			End If
		Else
			activityDetails = New ASObject
		End If
		' Table 10 carries the project and table 2 the attachments in the sptActivityGetDetail
		' result.
		If ds.Tables(10).Rows.Count > 0 Then
			projectDetails = u.getASObjectFromDataRow(ds.Tables(10).Rows(0))
		Else
			projectDetails = New ASObject
		End If
		dtAtt = ds.Tables(2)
		If dv.Count > 0 Then
			Dim campaignDetails As ASObject = New ASObject
			If activityType = "Diary" Then
				If dv.Count = 1 Then
					postLabel = "posted"
				End If
				' Links come from the first thread row, before the view is re-filtered.
				Dim row1 As DataRow = dv.ToTable.Rows(0)
				If u.OverrideNull(row1("CampaignKey"), 0) > 0 Then
					campaignDetails("campaignKey") = row1("CampaignKey")
					' A campaign key takes priority: project, task, invoice and voucher links are
					' then left unset.
					threadLink = appLink("campaigns.diary.thread", u.OverrideNull(row1("RootActivityKey"), 0), campaignDetails)
				ElseIf u.OverrideNull(row1("ProjectKey"), 0) > 0 Then
					projectLink = appLink("projects.dashboard.dash", u.OverrideNull(row1("ProjectKey"), 0))
					threadLink = appLink("projects.diary.thread", u.OverrideNull(row1("RootActivityKey"), 0))
					If deliverableKey > 0 Then
						deliverableLink = appLink("projects.deliverables.dash2", deliverableKey)
					End If
					If u.OverrideNull(row1("TaskKey"), 0) > 0 Then
						campaignDetails("TaskKey") = row1("TaskKey")
						taskLink = appLink("projects.schedule.edit2", u.OverrideNull(row1("ProjectKey"), 0), campaignDetails)
					End If
					If u.OverrideNull(row1("InvoiceKey"), 0) > 0 Then
						invoiceNumber = u.OverrideNull(row1("InvoiceNumber"), "Invoice")
						invoiceLink = appLink("billing.invoices.edit", u.OverrideNull(row1("InvoiceKey"), 0))
					End If
					If u.OverrideNull(row1("VoucherKey"), 0) > 0 Then
						voucherNumber = u.OverrideNull(row1("VendorInvoiceNumber"), "Vendor Invoice")
						voucherLink = appLink("purchasing.vouchers.edit", u.OverrideNull(row1("VoucherKey"), 0))
					End If
				Else
					threadLink = appLink("cm.activities.edit", activityKey)
				End If
				' The main row is the requested activity itself, not the first thread row used for
				' the links.
				dv.RowFilter = "ActivityKey = " & activityKey.ToString
				row1 = dv.ToTable.Rows(0)
				' Re-filters to the parent activity (ParentActivityKey falls back to -1 when
				' blank), so dtComments holds that parent row rather than the whole thread.
				dv.RowFilter = "ActivityKey = " & u.OverrideBlank(row1("ParentActivityKey"), -1, "").ToString
				dtComments = dv.ToTable
				If Not row1 Is Nothing Then
					row = u.getASObjectFromDataRow(row1) 'main activity row
				Else
					row = New ASObject
				End If
			Else
				' To-do path with the note at the bottom: the last thread row becomes the main row
				' and every other row becomes a comment.
				If todoNoteAtBottom Then
					Dim latestDiaryIndex As Integer = dv.Count
					latestDiaryIndex = latestDiaryIndex - 1
					' dv.Count is at least 1 inside this block, so the clamp only matters if that
					' guard changes.
					If latestDiaryIndex < 0 Then latestDiaryIndex = 0
					Dim latestRowActivity As DataRow = dv.ToTable.Rows(latestDiaryIndex)
					Dim latestActivityKey As Long = u.OverrideNull(latestRowActivity("ActivityKey"), 0)
					Dim rootActivityKey As Long = u.OverrideBlank(latestRowActivity("RootActivityKey"), 0)
					' When the latest row is a reply, it takes the root activity's date, and only
					' when that value is a valid date.
					If latestActivityKey <> rootActivityKey Then
						d.RemoveParameters(False)
						d.AddParameter("@ActivityKey", rootActivityKey)
						Dim rootActivity As ASObject = u.getASObjectFromDataRow(d.ExecuteDataRow("sptActivityGet"))
						If (Not rootActivity Is Nothing) Then
							If IsDate(rootActivity("ActivityDate")) Then
								latestRowActivity("ActivityDate") = rootActivity("ActivityDate")
							End If
						End If
					End If

					If u.OverrideNull(latestRowActivity("CampaignKey"), 0) > 0 Then
						campaignDetails("campaignKey") = latestRowActivity("CampaignKey")
						threadLink = appLink("campaigns.diary.thread", u.OverrideNull(latestRowActivity("RootActivityKey"), 0), campaignDetails)
					ElseIf u.OverrideNull(latestRowActivity("ProjectKey"), 0) > 0 Then
						projectLink = appLink("projects.dashboard.dash", u.OverrideNull(latestRowActivity("ProjectKey"), 0))
						' The to-do link points at the root activity, unlike the other to-do
						' branch, which uses the row's own key.
						threadLink = appLink("projects.todo.edit", u.OverrideNull(latestRowActivity("RootActivityKey"), 0))
						If deliverableKey > 0 Then
							deliverableLink = appLink("projects.deliverables.dash2", deliverableKey)
						End If
						If u.OverrideNull(latestRowActivity("TaskKey"), 0) > 0 Then
							campaignDetails("TaskKey") = latestRowActivity("TaskKey")
							taskLink = appLink("projects.schedule.edit2", u.OverrideNull(latestRowActivity("ProjectKey"), 0), campaignDetails)
						End If

						If u.OverrideNull(latestRowActivity("InvoiceKey"), 0) > 0 Then
							invoiceNumber = u.OverrideNull(latestRowActivity("InvoiceNumber"), "Invoice")
							invoiceLink = appLink("billing.invoices.edit", u.OverrideNull(latestRowActivity("InvoiceKey"), 0))
						End If
					Else
						threadLink = appLink("cm.activities.edit", activityKey)
					End If
					' With rows keyed 10, 11, 12 in that order, 12 becomes the main row and the
					' comments are 11 then 10.
					dv.RowFilter = "ActivityKey <> " & latestActivityKey
					dv.Sort = "ActivityKey DESC"
					dtComments = dv.ToTable
					If Not latestRowActivity Is Nothing Then
						row = u.getASObjectFromDataRow(latestRowActivity) 'latest diary activity row
					Else
						row = New ASObject
					End If
				Else
					' Default to-do path: the first thread row becomes the main row, and the
					' replies become the comments.
					If dv.Count = 1 Then
						postLabel = "posted"
					End If
					Dim row1 As DataRow = dv.ToTable.Rows(0)
					Dim activityKey2 As Long = u.OverrideNull(row1("ActivityKey"), 0)
					Dim rootActivityKey As Long = u.OverrideBlank(row1("RootActivityKey"), 0)
					' Unlike the bottom-note branch, the root date is copied without a date check,
					' blank when missing.
					If activityKey2 <> rootActivityKey Then
						d.RemoveParameters(False)
						d.AddParameter("@ActivityKey", rootActivityKey)
						Dim rootActivity As ASObject = u.getASObjectFromDataRow(d.ExecuteDataRow("sptActivityGet"))
						row1("ActivityDate") = u.OverrideBlank(rootActivity("ActivityDate"), "") 'We want to post the date of the latest diary
					End If
					If u.OverrideNull(row1("CampaignKey"), 0) > 0 Then
						campaignDetails("campaignKey") = row1("CampaignKey")
						threadLink = appLink("campaigns.diary.thread", u.OverrideNull(row1("RootActivityKey"), 0), campaignDetails)
					ElseIf u.OverrideNull(row1("ProjectKey"), 0) > 0 Then
						projectLink = appLink("projects.dashboard.dash", u.OverrideNull(row1("ProjectKey"), 0))
						threadLink = appLink("projects.todo.edit", u.OverrideNull(row1("ActivityKey"), 0))
						If deliverableKey > 0 Then
							deliverableLink = appLink("projects.deliverables.dash2", deliverableKey)
						End If
						If u.OverrideNull(row1("TaskKey"), 0) > 0 Then
							campaignDetails("TaskKey") = row1("TaskKey")
							taskLink = appLink("projects.schedule.edit2", u.OverrideNull(row1("ProjectKey"), 0), campaignDetails)
						End If
						If u.OverrideNull(row1("InvoiceKey"), 0) > 0 Then
							invoiceNumber = u.OverrideNull(row1("InvoiceNumber"), "Invoice")
							invoiceLink = appLink("billing.invoices.edit", u.OverrideNull(row1("InvoiceKey"), 0))
						End If
					Else
						threadLink = appLink("cm.activities.edit", activityKey)
					End If
					' Keeps only rows with a positive parent key, so a root row without a parent
					' is left out; newest key first.
					dv.RowFilter = "ParentActivityKey > 0"
					dv.Sort = "ActivityKey DESC"
					dtComments = dv.ToTable
					If Not row1 Is Nothing Then
						row = u.getASObjectFromDataRow(row1) 'latest diary activity row
					Else
						row = New ASObject
					End If
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Loads a single activity plus its root's invoice and voucher, then builds the invoice,
	''' voucher, worksheet, request and order links.
	''' </summary>
	Private Sub getActivityData()
		'get email preview data for activity
		d.RemoveParameters(False)
		d.AddParameter("@ActivityKey", activityKey)
		row = u.getASObjectFromDataRow(d.ExecuteDataRow("sptActivityGet"))
		' Same @ActivityKey as sptActivityGet above.
		ds = d.ExecuteDataset("sptActivityGetDetail")
		Dim rootActivityKey As Long
		If ds.Tables(0).Rows.Count > 0 Then
			activityDetails = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))
			rootActivityKey = u.OverrideBlank(row("RootActivityKey"), 0)
		Else
			activityDetails = New ASObject
			rootActivityKey = activityKey
		End If
		dtAtt = ds.Tables(2)
		' Runs before RemoveParameters below, so it still queries the current activity rather than
		' its root.
		Dim orderLinkData As ASObject = u.getASObjectFromDataRow(d.ExecuteDataRow("sptActivityGetOrderLinks"))
		' rootActivityKey equals activityKey when the detail set is empty, so that case skips this
		' branch.
		If activityKey <> rootActivityKey Then
			d.RemoveParameters(False)
			d.AddParameter("@ActivityKey", rootActivityKey)
			Dim rootActivity As ASObject = u.getASObjectFromDataRow(d.ExecuteDataRow("sptActivityGet"))
			' Invoice data is taken from the root activity and overwrites this activity's values.
			row("InvoiceKey") = u.OverrideBlank(rootActivity("InvoiceKey"), 0)
			row("InvoiceNumber") = u.OverrideBlank(rootActivity("InvoiceNumber"), "")

			' The detail query repeats with the root key still set, supplying the root's voucher
			' values.
			rootActivity = u.getASObjectFromDataRow(d.ExecuteDataRow("sptActivityGetDetail"))
			activityDetails("VoucherKey") = u.OverrideBlank(rootActivity("VoucherKey"), 0)
			activityDetails("VendorInvoiceNumber") = u.OverrideBlank(rootActivity("VendorInvoiceNumber"), "")
		End If
		notes = u.OverrideBlank(row("Notes"))
		' Blank counts as 0 before DBBool converts it.
		visibleToClient = u.DBBool(u.OverrideBlank(row("VisibleToClient"), 0))
		userSignature = u.OverrideBlank(row("Signature"))

		' Client or vendor recipients get the client dashboard link only when the activity is
		' visible to clients; everyone else gets the invoice editor.
		If u.OverrideNull(row("InvoiceKey"), 0) > 0 Then
			If recipientIsClientVendor And visibleToClient Then
				' Should change to actual customerKey.
				invoiceLink = appLink("client.dash", 0)
			Else
				invoiceLink = appLink("billing.invoices.edit", u.OverrideNull(row("InvoiceKey")))
			End If
			invoiceNumber = u.OverrideNull(row("InvoiceNumber"), "Invoice")
		End If
		' Each link below is built only for a positive key, and its label falls back to generic
		' text when the number or ID is null.
		If u.OverrideNull(activityDetails("VoucherKey"), 0) > 0 Then
			'double check the permission for employee on voucher
			voucherNumber = u.OverrideNull(activityDetails("VendorInvoiceNumber"), "Vendor Invoice")
			voucherLink = appLink("purchasing.vouchers.edit", u.OverrideNull(activityDetails("VoucherKey"), 0))
		End If
		If u.OverrideNull(activityDetails("BillingKey"), 0) > 0 Then
			ebwsID = u.OverrideNull(activityDetails("BillingID"), "Billing Worksheet ID")
			ebwsLink = appLink("billing.worksheets.edit", u.OverrideNull(activityDetails("BillingKey"), 0))
		End If
		If u.OverrideNull(activityDetails("RequestKey"), 0) > 0 Then
			requestLink = appLink("projects.request.edit", u.OverrideNull(activityDetails("RequestKey")))
			PRID = u.OverrideNull(activityDetails("RequestID"), "Request ID")
		End If
		' A client or vendor recipient gets a report file link, which is empty when buildPOReport
		' fails.
		If u.OverrideNull(orderLinkData("EntityKey"), 0) > 0 Then
			If recipientIsClientVendor Then
				'Send to the Vendor - they only see the report
				orderLink = buildPOReport(orderLinkData)
			Else
				' A null Entity is treated as a purchase order; any entity other than
				' tPurchaseOrder and tMediaBO goes to the insertion order editor.
				If u.OverrideNull(orderLinkData("Entity"), "tPurchaseOrder") = "tPurchaseOrder" Then
					orderLink = appLink("purchasing.purchaseorders.edit", u.OverrideNull(orderLinkData("EntityKey")))
				ElseIf u.OverrideNull(orderLinkData("Entity"), "tPurchaseOrder") = "tMediaBO" Then
					orderLink = appLink("media.broadcast.edit", u.OverrideNull(orderLinkData("EntityKey")))
				Else 'media IO
					orderLink = appLink("media.insertion.edit", u.OverrideNull(orderLinkData("EntityKey")))
				End If
			End If

			orderNumber = u.OverrideNull(orderLinkData("PurchaseOrderNumber"), "Order Number")
		End If
		activityLink = appLink("cm.activities.thread", activityKey)
		' activityType is replaced by the row's entity, "Diary" when null, so after this it no
		' longer reads "Activity".
		activityType = u.OverrideNull(row("ActivityEntity"), "Diary")
	End Sub

	''' <summary>
	''' Runs the order report matching the entity and returns an absolute link to the generated
	''' file, or an empty string.
	''' </summary>
	Private Function buildPOReport(ByVal orderLinkData As ASObject) As String
		Try
			Dim rptRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
			Dim report As GALTEVIO.Reports.Framework.StandardReportBase
			Dim rptResponse As ASObject
			Dim fileName As String = ""

			' Same entity choice as the order links in getActivityData: null means purchase order.
			If u.OverrideNull(orderLinkData("Entity"), "tPurchaseOrder") = "tPurchaseOrder" Then
				report = New GALTEVIO.Reports.StandardReports.PurchasingPurchaseOrder
			ElseIf u.OverrideNull(orderLinkData("Entity"), "tPurchaseOrder") = "tMediaBO" Then
				report = New GALTEVIO.Reports.StandardReports.MediaBroadcastOrder
			Else ' MediaIO
				report = New GALTEVIO.Reports.StandardReports.MediaInsertionOrder
			End If

			' Clears earlier parameters before passing the order key, the app flag and the EmailV2
			' option.
			rptRequest.clearParams()
			rptRequest.addParam("PurchaseOrderKeys", u.OverrideNull(orderLinkData("EntityKey")))
			rptRequest.addParam("isWJApp", 1)
			rptRequest("EmailV2") = True
			rptResponse = report.run(rptRequest)

			' fileName is read only when the response has no errors; a blank name also produces an
			' empty result.
			If Not responseErrorsExist(rptResponse) Then
				fileName = u.OverrideBlank(rptResponse("fileName"))
			End If

			If fileName.Length > 0 Then
				Return appLinkFullPath("report_files/" & fileName)
			Else
				Return ""
			End If

		Catch ex As Exception
			Return ""
		End Try
	End Function

	''' <summary>
	''' Loads an issue, its detail and its history, keeping the newest history entry apart from the
	''' rest.
	''' </summary>
	Private Sub getIssueData()
		d.RemoveParameters(False)
		d.AddParameter("@ActivityKey", activityKey)
		' Local dataset; the class field ds is left untouched on this path.
		Dim ds As DataSet = d.ExecuteDataset("sptActivityGetIssueDetail")
		row = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))
		activityLink = appLink("projects.deliverables.issues.edit", activityKey)
		ds = d.ExecuteDataset("sptActivityGetDetail")
		' activityDetails is set only when the detail query returns a row.
		If ds.Tables(0).Rows.Count > 0 Then
			activityDetails = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))
		End If
		dtAtt = ds.Tables(2)
		' Cleared and re-added so the history query gets exactly one @ActivityKey.
		d.RemoveParameters(False)
		d.AddParameter("@ActivityKey", activityKey)
		dt = d.ExecuteDataTable("sptActivityGetIssueHistory")
		If dt.Rows.Count > 0 Then
			' The first history row is taken as the most recent comment.
			mostRecentComment = u.getASObjectFromDataRow(dt.Rows(0))
		End If
		dvComments = New DataView(dt)
		If Not mostRecentComment Is Nothing Then
			' Removes the most recent entry from dvComments so it is not listed again among the
			' older ones; with no history the view stays unfiltered and empty.
			dvComments.RowFilter = "ActivityKey <> " & mostRecentComment("ActivityKey")
		End If
	End Sub

End Class
End Namespace
