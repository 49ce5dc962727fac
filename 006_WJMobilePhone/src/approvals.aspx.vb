' Serves the mobile approvals screen, dispatching each request by method name to list pending
' approval counts, list the items in one section, approve or reject an item, or build a printable
' report for it. Page_Load reads the entity name and key from the request into fields that
' getReport, processApproval and getEntityRow then read. Approve and reject calls are passed
' through a shared parameter object, ro, to the approvals module, whose result or errors go back
' through sendResponse.
Option Strict Off
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine


Public Class approvals
	Inherits GALTEVIO.Framework.MobilePage

	Protected action As String
	Protected entity As String
	Protected key As Long

	''' <summary>
	''' When initRequest fails nothing else runs. loadSummaryList does not send a response itself,
	''' so its branch calls sendResponse afterwards; the other branches send their own. A method
	''' name not listed here gets no response from this handler.
	''' </summary>
	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		If initRequest(True) = False Then Return
		entity = u.OverrideBlank(parms("entity"))
		' A blank entityKey becomes 0, because 0 is passed as the fallback.
		key = u.OverrideBlank(parms("entityKey"), 0, "")
		Select Case methodName
			Case "loadSubList"
				loadSubList()
			Case "loadSummaryList"
				loadSummaryList()
				sendResponse()
			Case "updateSelected"
				updateSelected()
			Case "view"
				sendResponse()
			Case "getReport"
				getReport()
			Case "approve", "reject"
				processApproval()
		End Select
	End Sub

	Protected Sub getReport()
		Dim url As String = ""

		Dim dr As DataRow
		Dim layoutKey As Long = 0

		' Each entity type maps to one report class, and the resulting file location is returned
		' as fileName. For any entity not matched here, url keeps its initial value.
		Select Case entity
			Case "tEstimate", "tEstimateCO"
				dr = getEntityRow()
				If dr IsNot Nothing Then layoutKey = u.OverrideBlank(dr("LayoutKey"), 0, "")
				' The designer layout is used only when the company has the NewLayoutDesign lab
				' and the estimate has a saved LayoutKey above 0. For example, with the lab on but
				' LayoutKey 0, the standard ProjectEstimate report runs. The two report types take
				' different parameter names for the key.
				If f.hasLab(companyKey, "NewLayoutDesign") And layoutKey > 0 Then
					AddParam("estimateKey", key)
					AddParam("layoutKey", layoutKey)
					url = RunDORLEMEXReport(New GALTEVIO.Reports.DesignerReports.Estimate, True, Nothing)
				Else
					AddParam("EstimateKey", key)
					url = RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.ProjectEstimate, True, Nothing)
				End If

			Case "tPurchaseOrderPO"
				AddParam("PurchaseOrderKeys", key)
				url = RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.PurchasingPurchaseOrder, True, Nothing)

			Case "tPurchaseOrderIO"
				AddParam("PurchaseOrderKeys", key)
				url = RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.MediaInsertionOrder, True, Nothing)

			Case "tPurchaseOrderBC"
				AddParam("PurchaseOrderKeys", key)
				url = RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.MediaBroadcastOrder, True, Nothing)

			Case "tBilling", "tBillingApprove"
			Case "tInvoice"
				dr = getEntityRow()
				If dr IsNot Nothing Then layoutKey = u.OverrideBlank(dr("LayoutKey"), 0, "")
				' This uses the same rule as for estimates: the designer invoice needs both the
				' lab and a positive LayoutKey from the invoice header.
				If f.hasLab(companyKey, "NewLayoutDesign") And layoutKey > 0 Then
					AddParam("invoiceKey", key)
					AddParam("layoutKey", layoutKey)
					url = RunDORLEMEXReport(New GALTEVIO.Reports.DesignerReports.Invoice, True, Nothing)
				Else
					AddParam("InvoiceKeys", key)
					url = RunDORLEMEXReport(New GALTEVIO.Reports.StandardReports.BillingInvoice, True, Nothing)
				End If
		End Select
		oResponse("fileName") = url

		sendResponse()

	End Sub

	''' <summary>
	''' A single stored-procedure row holds one count per approval type. A section entry is added
	''' only when its count is above 0, in the fixed order below. For example, if TimeSheetCount is
	''' 3 and every other count is 0, the result is a single entry: Section "TimeSheet", count 3.
	''' The Section codes are the values that loadSubList and updateSelected later receive as the
	''' section parameter.
	''' </summary>
	Protected Function loadSummaryList() As Array
		d.RemoveParameters(False)
		d.AddParameter("@UserKey", userKey, 0, 0)
		Dim dr As DataRow = d.ExecuteDataRow("sptDashboardGetApprovalTranCount")
		Dim al As New ArrayList
		Dim ro As ASObject

		If dr("MyMeetingCount") > 0 Then
			ro = New ASObject
			ro("Section") = "MyMeeting"
			ro("SectionName") = "My Meeting Requests"
			ro("SectionCount") = dr("MyMeetingCount")
			al.Add(ro)
		End If

		If dr("OtherMeetingCount") > 0 Then
			ro = New ASObject
			ro("Section") = "OtherMeeting"
			ro("SectionName") = "Other People's Meetings"
			ro("SectionCount") = dr("OtherMeetingCount")
			al.Add(ro)
		End If

		If dr("ProjectApprovalCount") > 0 Then
			ro = New ASObject
			ro("Section") = "ArtReview"
			ro("SectionName") = "Art Reviews"
			ro("SectionCount") = dr("ProjectApprovalCount")
			al.Add(ro)
		End If

		If dr("ProjectRequestCount") > 0 Then
			ro = New ASObject
			ro("Section") = "ProjRequest"
			ro("SectionName") = "Project Requests"
			ro("SectionCount") = dr("ProjectRequestCount")
			al.Add(ro)
		End If

		If dr("TimeSheetCount") > 0 Then
			ro = New ASObject
			ro("Section") = "TimeSheet"
			ro("SectionName") = "Timesheets"
			ro("SectionCount") = dr("TimeSheetCount")
			al.Add(ro)
		End If

		If dr("ExpenseReportCount") > 0 Then
			ro = New ASObject
			ro("Section") = "ExpReport"
			ro("SectionName") = "Expense Reports"
			ro("SectionCount") = dr("ExpenseReportCount")
			al.Add(ro)
		End If

		If dr("ChangeOrderCount") > 0 Then
			ro = New ASObject
			ro("Section") = "CO"
			ro("SectionName") = "Change Orders"
			ro("SectionCount") = dr("ChangeOrderCount")
			al.Add(ro)
		End If

		If dr("EstimateCount") > 0 Then
			ro = New ASObject
			ro("Section") = "Est"
			ro("SectionName") = "Estimates"
			ro("SectionCount") = dr("EstimateCount")
			al.Add(ro)
		End If

		If dr("PurchaseOrderCount") > 0 Then
			ro = New ASObject
			ro("Section") = "PO"
			ro("SectionName") = "Purchase Orders"
			ro("SectionCount") = dr("PurchaseOrderCount")
			al.Add(ro)
		End If

		If dr("IOCount") > 0 Then
			ro = New ASObject
			ro("Section") = "IO"
			ro("SectionName") = "Insertion Orders"
			ro("SectionCount") = dr("IOCount")
			al.Add(ro)
		End If

		If dr("BCCount") > 0 Then
			ro = New ASObject
			ro("Section") = "BO"
			ro("SectionName") = "Broadcast Orders"
			ro("SectionCount") = dr("BCCount")
			al.Add(ro)
		End If

		If dr("VoucherCount") > 0 Then
			ro = New ASObject
			ro("Section") = "Voucher"
			ro("SectionName") = "Vendor Invoices"
			ro("SectionCount") = dr("VoucherCount")
			al.Add(ro)
		End If

		If dr("BillingCount") > 0 Then
			ro = New ASObject
			ro("Section") = "BWR"
			ro("SectionName") = "Billing Worksheets to Review"
			ro("SectionCount") = dr("BillingCount")
			al.Add(ro)
		End If

		If dr("AccountingBillingCount") > 0 Then
			ro = New ASObject
			ro("Section") = "BWA"
			ro("SectionName") = "Billing Worksheets to Approve"
			ro("SectionCount") = dr("AccountingBillingCount")
			al.Add(ro)
		End If

		If dr("InvoiceCount") > 0 Then
			ro = New ASObject
			ro("Section") = "Inv"
			ro("SectionName") = "Client Invoices"
			ro("SectionCount") = dr("InvoiceCount")
			al.Add(ro)
		End If
		' The list is stored in data for the response and also returned, so that loadUI can
		' serialize the same array.
		data("sections") = al.ToArray
		Return al.ToArray
	End Function

	Protected Function loadUI() As String
		Return SerializeArray(loadSummaryList)
	End Function

	Protected Sub loadSubList()
		d.RemoveParameters(False)
		d.AddParameter("@UserKey", userKey, 0, 0)
		d.AddParameter("@Section", parms("section"), 0, 0)
		Dim dt As DataTable = d.ExecuteDataTable("spApprovalGetMobileSubList")

		' Meeting times are rewritten in place to the user's time zone before the table is added
		' to the response. A blank TimeZoneIndex falls back to -1.
		Select Case parms("section")
			Case "MyMeeting", "OtherMeeting"
				'User Time
				Dim drU As DataRow = f.GetUserRow(userKey)
				Dim tzOffset As Long = u.OverrideBlank(drU("TimeZoneIndex"), -1, "")
				For Each dr As DataRow In dt.Rows
					dr("EventStart") = u.ToLocalTime(dr("EventStart"), tzOffset, -1, #1/1/1900#)
					dr("EventEnd") = u.ToLocalTime(dr("EventEnd"), tzOffset, -1, #1/1/1900#)
				Next
		End Select

		addTable(dt, "table", "", True)

		sendResponse()
	End Sub

	''' <summary>
	''' The section code is lowercased and mapped to the entity name that the approvals module
	''' expects. The local entity hides the page field of the same name. A section with no case
	''' here, such as "artreview", leaves entity empty, so nothing is processed and only the
	''' response is sent.
	''' </summary>
	Protected Sub updateSelected()
		Dim mApprovals As New GALTEVIO.Modules.Approvals
		Dim getFromDV As Boolean = False
		Dim entity As String = ""
		ro.clearParams()

		Select Case parms("section").ToString.ToLower
			Case "voucher"
				entity = "tVoucher"
			Case "timesheet"
				entity = "tTimeSheet"
			Case "mymeeting"
				entity = "myMeeting"
				ro.addParam("attendeeKey", userKey)
			' The attendee key for another person's meeting is not in the request. It is found by
			' reloading the OtherMeeting sub-list and filtering it on the posted EntityKey. If no
			' row matches, entity stays empty and the approval is skipped.
			Case "othermeeting"
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", userKey, 0, 0)
				d.AddParameter("@Section", "OtherMeeting", 0, 0)

				dv = d.ExecuteDataView("spApprovalGetMobileSubList")

				If d.Populated Then
					dv.RowFilter = "EntityKey=" & u.OverrideBlank(parms("EntityKey"), "0")

					If dv.Count > 0 Then
						entity = "otherMeeting"
						ro.addParam("attendeeKey", dv(0)("AttendeeKey"))
					End If
				End If
			Case "projrequest"
				entity = "tRequest"
			Case "expreport"
				entity = "tExpenseEnvelope"
			Case "est"
				entity = "tEstimate"
			Case "co"
				entity = "tEstimateCO"
			Case "po"
				' The matching PO row from the sub-list supplies the vendor email. The entity
				' finally sent is tPurchaseOrder, with a type label, as in the io and bo cases.
				d.RemoveParameters(False)
				d.AddParameter("@UserKey", userKey, 0, 0)
				d.AddParameter("@Section", "PO", 0, 0)

				dv = d.ExecuteDataView("spApprovalGetMobileSubList")

				If d.Populated Then
					dv.RowFilter = "EntityKey=" & u.OverrideBlank(parms("EntityKey"), "0")

					If dv.Count > 0 Then
						entity = "tPurchaseOrderPO"
						ro.addParam("email", dv(0)("Email"))
					End If
				End If
				entity = "tPurchaseOrder"
				ro.addParam("GetCreatedByKey", True)
				ro.addParam("type", "Purchase Orders")
			Case "io"
				entity = "tPurchaseOrder"
				ro.addParam("GetCreatedByKey", True)
				ro.addParam("type", "Insertion Orders")
			Case "bo"
				entity = "tPurchaseOrder"
				ro.addParam("GetCreatedByKey", True)
				ro.addParam("type", "Broadcast Orders")
			Case "bwr"
				entity = "tBilling"
			Case "bwa"
				entity = "tBillingApprove"
			Case "inv"
				entity = "tInvoice"
		End Select

		' The comments are read from the "Comments" parameter here, while processApproval reads
		' "approvalComments".
		If entity.Length > 0 Then
			ro.addParam("entity", entity)
			ro.addParam("entityKey", u.OverrideBlank(parms("EntityKey"), 0, ""))
			ro.addParam("action", parms("action"))
			ro.addParam("approvalComments", parms("Comments"))
			oResponse = mApprovals.processApproval(ro)
		End If
		sendResponse()
	End Sub

	Protected Sub processApproval()
		Dim mApprovals As New GALTEVIO.Modules.Approvals
		Dim comments As String = u.OverrideBlank(parms("approvalComments"))
		' Any method name other than "approve" maps to "Reject". Page_Load only routes "approve"
		' and "reject" here.
		Dim action As String = IIf(methodName = "approve", "Approve", "Reject")
		ro.clearParams()
		ro.addParam("entity", entity)
		ro.addParam("entityKey", key)
		ro.addParam("action", action)
		ro.addParam("approvalComments", comments)
		' Expense reports and purchase orders need extra notification fields. The client sends
		' these directly, unlike updateSelected, which looks them up.
		Select Case entity
			Case "tExpenseEnvelope"
				ro.addParam("reference", u.OverrideBlank(parms("reference")))
				ro.addParam("email", u.OverrideBlank(parms("email")))
				ro.addParam("notifyEmail", u.OverrideBlank(parms("notifyEmail")))

			Case "tPurchaseOrder"
				ro.addParam("email", u.OverrideBlank(parms("email")))
				ro.addParam("createdByKey", u.OverrideBlank(parms("CreatedByKey")))
		End Select

		Dim o As ASObject
		o = mApprovals.processApproval(ro)
		' Each error message returned by the module is copied into the page's error list. The
		' response is still sent, so the client receives both the errors and the result.
		If o("errors") IsNot Nothing Then
			For Each item As Object In o("errors").ToArray()
				appendError(item("message"), "", 0, "")
			Next
		End If
		sendResponse()

	End Sub

	''' <summary>
	''' The estimate or invoice is loaded through its module's getData, and the first row of the
	''' returned table is used. The result is Nothing when the entity is not an estimate, change
	''' order or invoice, or when the table has no rows. Callers check for Nothing before reading
	''' LayoutKey.
	''' </summary>
	Private Function getEntityRow() As DataRow
		Dim o As ASObject
		Dim dt As DataTable = Nothing
		Dim dr As DataRow = Nothing

		Select Case entity
			Case "tEstimate", "tEstimateCO"
				Dim mEstimates As New GALTEVIO.Modules.Project.Estimate()
				ro.clearParams()
				ro.addParam("EstimateKey", key)
				o = mEstimates.getData(ro)
				dt = o("data")("estimate")
			Case "tInvoice"
				Dim mInvoice As New GALTEVIO.Modules.Billing.ClientInvoice()
				ro.clearParams()
				ro.addParam("InvoiceKey", key)
				o = mInvoice.getData(ro)
				dt = o("data")("header")
		End Select

		If dt IsNot Nothing Then
			If dt.Rows.Count > 0 Then
				dr = dt.Rows(0)
			End If
		End If

		getEntityRow = dr

	End Function

End Class
