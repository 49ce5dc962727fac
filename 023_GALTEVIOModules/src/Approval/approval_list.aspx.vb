' Builds an approvals page that loads the signed-in user's pending items of many kinds, shows each
' kind in its own grid, and on a GO postback approves or rejects the rows whose per-row form
' fields are posted as true. Page_Load sets the order. GetData fills one DataView per kind from
' stored procedures. ApproveItems or RejectItems then walk those same views and call
' status-changing procedures. GetData runs again, and BindLists shows or hides each grid by its
' row count. Some kinds of orders, time sheets and expense reports also send notification emails.
' The Format functions return HTML fragments: edit links gated by s.Right, estimate comment links
' and quote reply totals.
Imports System
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

Namespace Approval
	Public Class approval_list
		Inherits GALTEVIO.Framework.Page

		''' <summary>
		''' Each kind of item gets the same four-part group of fields. There is a DataGrid, the
		''' DataView from GetData that feeds it, and the HtmlTable whose Visible flag BindLists
		''' sets. Last come an mi Short read from the query string and an ml Long that BindLists
		''' sets to the row count.
		''' </summary>
		Protected InvoiceList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvInvoice As DataView
		Protected trInvoice As System.Web.UI.HtmlControls.HtmlTable
		''' <summary>
		''' miInvoice comes from the "IN" query-string key and is written back through AddField at
		''' the end of Page_Load. mlInvoice is assigned only when the invoice list has rows.
		''' </summary>
		Protected miInvoice As Short, mlInvoice As Long

		Protected POList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvPO As DataView
		Protected trPO As System.Web.UI.HtmlControls.HtmlTable
		Protected miPO As Short, mlPO As Long

		Protected IOList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvIO As DataView
		Protected trIO As System.Web.UI.HtmlControls.HtmlTable
		Protected miIO As Short, mlIO As Long

		Protected BCList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvBC As DataView
		Protected trBC As System.Web.UI.HtmlControls.HtmlTable
		Protected miBC As Short, mlBC As Long

		Protected VoucherList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvVoucher As DataView
		Protected trVoucher As System.Web.UI.HtmlControls.HtmlTable
		Protected miVoucher As Short, mlVoucher As Long

		Protected TimeList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvTime As DataView
		Protected trTime As System.Web.UI.HtmlControls.HtmlTable
		Protected miTime As Short, mlTime As Long

		Protected ExpenseList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvExpense As DataView
		Protected trExpense As System.Web.UI.HtmlControls.HtmlTable
		Protected miExpense As Short, mlExpense As Long

		Protected ProjRequestList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvProjRequest As DataView
		Protected trProjRequest As System.Web.UI.HtmlControls.HtmlTable
		Protected miProjRequest As Short, mlProjRequest As Long

		Protected ProjApprovalList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvProjApproval As DataView
		Protected trProjApproval As System.Web.UI.HtmlControls.HtmlTable
		Protected miProjApproval As Short, mlProjApproval As Long

		Protected ChangeOrderList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvChangeOrder As DataView
		Protected trChangeOrder As System.Web.UI.HtmlControls.HtmlTable
		Protected miChangeOrder As Short, mlChangeOrder As Long

		Protected QuoteReplyList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvQuoteReply As DataView
		Protected trQuoteReply As System.Web.UI.HtmlControls.HtmlTable
		Protected miQuoteReply As Short, mlQuoteReply As Long

		Protected EstimateList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvEstimate As DataView
		Protected trEstimate As System.Web.UI.HtmlControls.HtmlTable
		Protected miEstimate As Short, mlEstimate As Long
		
		Protected BWRList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvBWR As DataView
		Protected trBWR As System.Web.UI.HtmlControls.HtmlTable
		Protected mlBWR As Long

		Protected BWAList As GALTEVIO.Framework.Controls.DataGrid
		Protected dvBWA As DataView
		Protected trBWA As System.Web.UI.HtmlControls.HtmlTable
		Protected mlBWA As Long

		''' <summary>
		''' Read from the posted "FormAction" field on a GO postback. A value of 1 runs
		''' ApproveItems, 2 runs RejectItems, and any other value changes nothing.
		''' </summary>
		Dim miFormAction As Short
		''' <summary>
		''' Page-level buffer for the HTML mail body. SendTimeReject and SendExpenseReportReject
		''' each overwrite it completely before sending, while SendExpenseReportApproval uses its
		''' own local string instead.
		''' </summary>
		Dim msBody As String
		
		Private Sub Page_Init(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Init
			'
			'CODEGEN: This method call is required by the Web Form Designer
			'Do not modify it using the code editor.
			'
			InitializeComponent()
		End Sub
		

		''' <summary>
		''' The order matters here. Data is loaded first so the approve and reject loops see the
		''' rows the lists hold now. After an action the data is reloaded, then bound, then the
		''' views are disposed, and last the query-string values are passed to AddField.
		''' </summary>
		Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
			'Put user code to initialize the page here

			ClientVendorAllowed = True
			InitPage("", "")

			' Loading before the postback check is needed because ApproveItems and RejectItems
			' loop over these views. A posted field for an item that is no longer in its list is
			' never looked at.
			GetData()

			If IsPostBack Then

				GetButton("Save", "CommandButton")

				' The button is added below with the padded label "  GO  ", so the value matches
				' Case "GO" only after Trim. Any other button, such as Cancel, takes no action and
				' the page just rebinds.
				Select Case msCommandButton.Trim
					Case "GO"
						miFormAction = u.OverrideBlank(Request.Form("FormAction"), 1, "")
						' The query-string values are read the same way in both branches, so
						' AddField at the end of Page_Load always has them whether or not this is
						' a postback.
						miInvoice = u.OverrideBlank(Request.QueryString("IN"), 1, "")
						miPO = u.OverrideBlank(Request.QueryString("PO"), 1, "")
						miIO = u.OverrideBlank(Request.QueryString("IO"), 1, "")
						miBC = u.OverrideBlank(Request.QueryString("BC"), 1, "")
						miTime = u.OverrideBlank(Request.QueryString("TI"), 1, "")
						miExpense = u.OverrideBlank(Request.QueryString("EX"), 1, "")
						miChangeOrder = u.OverrideBlank(Request.QueryString("CO"), 1, "")
						miProjApproval = u.OverrideBlank(Request.QueryString("PA"), 1, "")
						miProjRequest = u.OverrideBlank(Request.QueryString("PR"), 1, "")
						miVoucher = u.OverrideBlank(Request.QueryString("VO"), 1, "")
						miQuoteReply = u.OverrideBlank(Request.QueryString("QR"), 1, "")
						miEstimate = u.OverrideBlank(Request.QueryString("ES"), 1, "")

						' After a change the lists are fetched again. Without this second GetData,
						' BindLists would still show approved or rejected items from the first
						' load.
						Select Case miFormAction
							Case 1
								ApproveItems()
								GetData()
							Case 2
								RejectItems()
								GetData()
						End Select

				End Select

			Else

				miInvoice = u.OverrideBlank(Request.QueryString("IN"), 1, "")
				miPO = u.OverrideBlank(Request.QueryString("PO"), 1, "")
				miIO = u.OverrideBlank(Request.QueryString("IO"), 1, "")
				miBC = u.OverrideBlank(Request.QueryString("BC"), 1, "")
				miTime = u.OverrideBlank(Request.QueryString("TI"), 1, "")
				miExpense = u.OverrideBlank(Request.QueryString("EX"), 1, "")
				miChangeOrder = u.OverrideBlank(Request.QueryString("CO"), 1, "")
				miProjApproval = u.OverrideBlank(Request.QueryString("PA"), 1, "")
				miProjRequest = u.OverrideBlank(Request.QueryString("PR"), 1, "")
				miVoucher = u.OverrideBlank(Request.QueryString("VO"), 1, "")
				miQuoteReply = u.OverrideBlank(Request.QueryString("QR"), 1, "")
				miEstimate = u.OverrideBlank(Request.QueryString("ES"), 1, "")

			End If

			' Runs in every request, after any approve or reject and its reload, so visibility and
			' row counts reflect the final data.
			BindLists()

			With ctlFormButtons
				.AddButton("Cancel")
				' The surrounding spaces are part of the label. The GO branch in Page_Load trims
				' msCommandButton to match it.
				.AddButton("  GO  ")
			End With

			With ctlFormTabs
				.Theme = mlTheme
				' Client and vendor logins get the Client section of the tabs and everyone else
				' gets Staff. FormatEstimateCommentLink splits on the same flag.
				If s.ClientVendorLogin Then
					.CCSection = GALTEVIO.Framework.Controls.CCSection.Client
				Else
					.CCSection = GALTEVIO.Framework.Controls.CCSection.Staff
				End If
				.AddCrumb("Approvals", "")
			End With

			' The views are disposed only after BindLists has called DataBind on every grid, so
			' the grids already hold their rendered data.
			dvInvoice.Dispose()
			dvPO.Dispose()
			dvIO.Dispose()
			dvBC.Dispose()
			dvTime.Dispose()
			dvExpense.Dispose()
			dvChangeOrder.Dispose()
			dvProjApproval.Dispose()
			dvVoucher.Dispose()
			dvProjRequest.Dispose()
			dvQuoteReply.Dispose()
			dvEstimate.Dispose()

			AddField("IN", miInvoice)
			AddField("PO", miPO)
			AddField("IO", miIO)
			AddField("BC", miBC)
			AddField("TI", miTime)
			AddField("EX", miExpense)
			AddField("CO", miChangeOrder)
			AddField("PA", miProjApproval)
			AddField("PR", miProjRequest)
			AddField("VO", miVoucher)
			AddField("QR", miQuoteReply)
			AddField("ES", miEstimate)

		End Sub

		''' <summary>
		''' Loads every approval list for s.UserKey, one DataView per kind. Each group of parameters
		''' is cleared with RemoveParameters(False) before its procedure runs, so nothing carries
		''' over from the group before.
		''' </summary>
		Private Sub GetData()

			d.RemoveParameters(False)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			' Five procedures run in a row after the single @UserKey parameter is added, with no
			' RemoveParameters between them. Each of these five calls therefore sees only
			' @UserKey.
			dvInvoice = d.ExecuteDataView("sptInvoiceGetApprovalList")

			dvTime = d.ExecuteDataView("spGetTimeSheetForApproval")
			dvExpense = d.ExecuteDataView("spGetEnvelopesForApproval")
			dvProjApproval = d.ExecuteDataView("sptApprovalGetUserList")
			dvQuoteReply = d.ExecuteDataView("sptQuoteReplyGetApprovalList")

			d.RemoveParameters(False)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			d.AddParameter("@Type", 0, 0, 0)
			' One procedure serves three lists, told apart by @Type: 0 fills dvPO, 1 fills dvIO
			' and 2 fills dvBC. The matching approve loops use the same PurchaseOrderKey column
			' with different form prefixes.
			dvPO = d.ExecuteDataView("sptPurchaseOrderGetApprovalList")

			d.RemoveParameters(False)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			d.AddParameter("@Type", 1, 0, 0)
			dvIO = d.ExecuteDataView("sptPurchaseOrderGetApprovalList")

			d.RemoveParameters(False)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			d.AddParameter("@Type", 2, 0, 0)
			dvBC = d.ExecuteDataView("sptPurchaseOrderGetApprovalList")

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			dvVoucher = d.ExecuteDataView("sptVoucherGetApprovalList")

			d.RemoveParameters(False)
			' Project requests come from a general review-list procedure chosen by @Entity
			' "ProjectRequest", with @ActiveOnly set to 1.
			d.AddParameter("@Entity", "ProjectRequest", 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			d.AddParameter("@ActiveOnly", 1, 0, 0)
			dvProjRequest = d.ExecuteDataView("sptApprovalStepUserGetReviewList")

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			d.AddParameter("@ChangeOrder", 1, 0, 0)
			' Change orders and estimates share sptEstimateGetApprovalList. @ChangeOrder 1 fills
			' dvChangeOrder here and 0 fills dvEstimate in the next block.
			dvChangeOrder = d.ExecuteDataView("sptEstimateGetApprovalList")

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			d.AddParameter("@ChangeOrder", 0, 0, 0)
			dvEstimate = d.ExecuteDataView("sptEstimateGetApprovalList")

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			d.AddParameter("@SubmittedForApproval", 0, 0, 0)
			' Two billing lists differ only in @SubmittedForApproval: 0 goes to dvBWR and 1 goes
			' to dvBWA.
			dvBWR = d.ExecuteDataView("sptBillingGetApprovalList")

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
			d.AddParameter("@UserKey", s.UserKey, 0, 0)
			d.AddParameter("@SubmittedForApproval", 1, 0, 0)
			dvBWA = d.ExecuteDataView("sptBillingGetApprovalList")

		End Sub

		''' <summary>
		''' Applies the page theme and then, for each list, shows its table row only when the view
		''' exists and has rows. If the row is shown, the grid gets s, the view as DataSource, and
		''' the count in its ml field. DataBind is called in every case. For example, with three PO
		''' rows trPO is shown and mlPO becomes 3. The count is Table.Rows.Count, the row count of
		''' the underlying DataTable rather than the view's filtered count.
		''' </summary>
		Private Sub BindLists()

			InvoiceList.Theme = mlTheme
			POList.Theme = mlTheme
			TimeList.Theme = mlTheme
			ExpenseList.Theme = mlTheme
			ProjRequestList.Theme = mlTheme
			ProjApprovalList.Theme = mlTheme
			ChangeOrderList.Theme = mlTheme
			QuoteReplyList.Theme = mlTheme
			EstimateList.Theme = mlTheme
			BWRList.Theme = mlTheme
			
			' A view left as Nothing and a view with zero rows are treated the same: the table row
			' is hidden and the ml field keeps its earlier value.
			If dvEstimate Is Nothing Then
				trEstimate.Visible = False
			Else
				If dvEstimate.Table.Rows.Count = 0 Then
					trEstimate.Visible = False
				Else
					trEstimate.Visible = True
					EstimateList.s = s
					EstimateList.DataSource = dvEstimate
					mlEstimate = dvEstimate.Table.Rows.Count
				End If
			End If
			EstimateList.DataBind()
			
			If dvBWR Is Nothing Then
				trBWR.Visible = False
			Else
				If dvBWR.Table.Rows.Count = 0 Then
					trBWR.Visible = False
				Else
					trBWR.Visible = True
					BWRList.s = s
					BWRList.DataSource = dvBWR
					mlBWR = dvBWR.Table.Rows.Count
				End If
			End If
			BWRList.DataBind()
			
			If dvBWA Is Nothing Then
				trBWA.Visible = False
			Else
				If dvBWA.Table.Rows.Count = 0 Then
					trBWA.Visible = False
				Else
					trBWA.Visible = True
					BWAList.s = s
					BWAList.DataSource = dvBWA
					mlBWA = dvBWA.Table.Rows.Count
				End If
			End If
			BWAList.DataBind()

			If dvInvoice Is Nothing Then
				trInvoice.Visible = False
			Else
				If dvInvoice.Table.Rows.Count = 0 Then
					trInvoice.Visible = False
				Else
					trInvoice.Visible = True
					InvoiceList.s = s
					InvoiceList.DataSource = dvInvoice
					mlInvoice = dvInvoice.Table.Rows.Count
				End If
			End If
			InvoiceList.DataBind()

			If dvVoucher Is Nothing Then
				trVoucher.Visible = False
			Else
				If dvVoucher.Table.Rows.Count = 0 Then
					trVoucher.Visible = False
				Else
					trVoucher.Visible = True
					VoucherList.s = s
					VoucherList.DataSource = dvVoucher
					mlVoucher = dvVoucher.Table.Rows.Count
				End If
			End If
			VoucherList.DataBind()

			If dvPO Is Nothing Then
				trPO.Visible = False
			Else
				If dvPO.Table.Rows.Count = 0 Then
					trPO.Visible = False
				Else
					trPO.Visible = True
					POList.s = s
					POList.DataSource = dvPO
					mlPO = dvPO.Table.Rows.Count
				End If
			End If
			POList.DataBind()

			If dvIO Is Nothing Then
				trIO.Visible = False
			Else
				If dvIO.Table.Rows.Count = 0 Then
					trIO.Visible = False
				Else
					trIO.Visible = True
					IOList.s = s
					IOList.DataSource = dvIO
					mlIO = dvIO.Table.Rows.Count
				End If
			End If
			IOList.DataBind()

			If dvBC Is Nothing Then
				trBC.Visible = False
			Else
				If dvBC.Table.Rows.Count = 0 Then
					trBC.Visible = False
				Else
					trBC.Visible = True
					BCList.s = s
					BCList.DataSource = dvBC
					mlBC = dvBC.Table.Rows.Count
				End If
			End If
			BCList.DataBind()

			If dvTime Is Nothing Then
				trTime.Visible = False
			Else
				If dvTime.Table.Rows.Count = 0 Then
					trTime.Visible = False
				Else
					trTime.Visible = True
					TimeList.s = s
					TimeList.DataSource = dvTime
					mlTime = dvTime.Table.Rows.Count
				End If
			End If
			TimeList.DataBind()

			If dvExpense Is Nothing Then
				trExpense.Visible = False
			Else
				If dvExpense.Table.Rows.Count = 0 Then
					trExpense.Visible = False
				Else
					trExpense.Visible = True
					ExpenseList.s = s
					ExpenseList.DataSource = dvExpense
					mlExpense = dvExpense.Table.Rows.Count
				End If
			End If
			ExpenseList.DataBind()

			If dvProjRequest Is Nothing Then
				trProjRequest.Visible = False
			Else
				If dvProjRequest.Table.Rows.Count = 0 Then
					trProjRequest.Visible = False
				Else
					trProjRequest.Visible = True
					ProjRequestList.s = s
					ProjRequestList.DataSource = dvProjRequest
					mlProjRequest = dvProjRequest.Table.Rows.Count
				End If
			End If
			ProjRequestList.DataBind()

			If dvProjApproval Is Nothing Then
				trProjApproval.Visible = False
			Else
				If dvProjApproval.Table.Rows.Count = 0 Then
					trProjApproval.Visible = False
				Else
					trProjApproval.Visible = True
					ProjApprovalList.s = s
					ProjApprovalList.DataSource = dvProjApproval
					mlProjApproval = dvProjApproval.Table.Rows.Count
				End If
			End If
			ProjApprovalList.DataBind()

			If dvChangeOrder Is Nothing Then
				trChangeOrder.Visible = False
			Else
				If dvChangeOrder.Table.Rows.Count = 0 Then
					trChangeOrder.Visible = False
				Else
					trChangeOrder.Visible = True
					ChangeOrderList.s = s
					ChangeOrderList.DataSource = dvChangeOrder
					mlChangeOrder = dvChangeOrder.Table.Rows.Count
				End If
			End If
			ChangeOrderList.DataBind()

			If dvQuoteReply Is Nothing Then
				trQuoteReply.Visible = False
			Else
				If dvQuoteReply.Table.Rows.Count = 0 Then
					trQuoteReply.Visible = False
				Else
					trQuoteReply.Visible = True
					QuoteReplyList.s = s
					QuoteReplyList.DataSource = dvQuoteReply
					mlQuoteReply = dvQuoteReply.Table.Rows.Count
				End If
			End If
			QuoteReplyList.DataBind()

		End Sub

		Private Sub ApproveItems()

			' The company preference is read once, before the loops. Only the value 1 turns on
			' automatic voucher creation from an approved expense report.
			Dim iAutoGenVoucher As Short = u.OverrideBlank(f.GetPreference(s.CompanyKey, "AutoGenVoucherFromER"), 0, "")

			Dim drv As DataRowView

			For Each drv In dvInvoice
				If u.DBBool(u.OverrideBlank(Request.Form("INVOICE_" & drv("InvoiceKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@InvoiceKey", drv("InvoiceKey"), 0, 0)
					d.AddParameter("@Status", 4, 0, 0)

					d.ExecNonQuery("sptInvoiceChangeStatus")

				End If
			Next

			' Only dvBWR rows are handled here, read from fields named "BW_" plus BillingKey. The
			' approving user is passed as @UserKey.
			For Each drv In dvBWR
				If u.DBBool(u.OverrideBlank(Request.Form("BW_" & drv("BillingKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@BillingKey", drv("BillingKey"), 0, 0)
					d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
					d.AddParameter("@Status", 2, 0, 0)

					d.ExecNonQuery("sptBillingChangeStatus")

				End If
			Next

			' Purchase orders are approved with the current user as @ApprovedByKey and a DBNull
			' @ApprovalComments, and then the creator may be emailed.
			For Each drv In dvPO
				If u.DBBool(u.OverrideBlank(Request.Form("PO_" & drv("PurchaseOrderKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@PurchaseOrderKey", drv("PurchaseOrderKey"), 0, 0)
					d.AddParameter("@Status", 4, 0, 0)
					d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
					d.AddParameter("@ApprovalComments", System.DBNull.Value, 0, 0)

					d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

					' Mail goes out only when the creator key is above 0 and is not the approving
					' user, so nobody is emailed about their own order. There must also be a
					' non-empty Email in the row.
					If u.OverrideNull(drv("CreatedByKey"), 0) > 0 And u.OverrideNull(drv("CreatedByKey"), 0) <> s.UserKey Then
						If u.OverrideNull(drv("Email")).Length > 0 Then
							Dim pe As New GALTEVIO.Framework.SMTP(s, Nothing)

							' The body comes from the "purchasing" email page with Action=2 for
							' approval (rejection uses 3). If GetBodyFromPage returns False,
							' nothing is sent.
							If pe.GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & drv("PurchaseOrderKey"), False), False, True) Then

								pe.AddTo(drv("Email"), "")
								pe.Subject = "Your Purchase Order has been approved"
								' The sender is s.UserEmail passed through u.OverrideBlank, with
								' the SystemEmail value as the other argument.
								pe.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
								pe.SendMail("", "", 0)

							End If

						End If
					End If

				End If
			Next

			' Insertion orders follow the purchase-order steps, but with the "IO_" field prefix,
			' the "media" category and the email_io.aspx page.
			For Each drv In dvIO
				If u.DBBool(u.OverrideBlank(Request.Form("IO_" & drv("PurchaseOrderKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@PurchaseOrderKey", drv("PurchaseOrderKey"), 0, 0)
					d.AddParameter("@Status", 4, 0, 0)
					d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
					d.AddParameter("@ApprovalComments", System.DBNull.Value, 0, 0)

					d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

					If u.OverrideNull(drv("CreatedByKey"), 0) > 0 And u.OverrideNull(drv("CreatedByKey"), 0) <> s.UserKey Then
						If u.OverrideNull(drv("Email")).Length > 0 Then
							Dim pe As New GALTEVIO.Framework.SMTP(s, Nothing)

							If pe.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_io.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & drv("PurchaseOrderKey"), False), False, True) Then

								pe.AddTo(drv("Email"), "")
								pe.Subject = "Your Insertion Order has been approved"
								pe.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
								pe.SendMail("", "", 0)

							End If

						End If
					End If

				End If
			Next

			' Broadcast orders follow the same steps with the "BC_" prefix, the "media" category
			' and the email_bc.aspx page.
			For Each drv In dvBC
				If u.DBBool(u.OverrideBlank(Request.Form("BC_" & drv("PurchaseOrderKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@PurchaseOrderKey", drv("PurchaseOrderKey"), 0, 0)
					d.AddParameter("@Status", 4, 0, 0)
					d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
					d.AddParameter("@ApprovalComments", System.DBNull.Value, 0, 0)

					d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

					If u.OverrideNull(drv("CreatedByKey"), 0) > 0 And u.OverrideNull(drv("CreatedByKey"), 0) <> s.UserKey Then
						If u.OverrideNull(drv("Email")).Length > 0 Then
							Dim pe As New GALTEVIO.Framework.SMTP(s, Nothing)

							If pe.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_bc.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & drv("PurchaseOrderKey"), False), False, True) Then

								pe.AddTo(drv("Email"), "")
								pe.Subject = "Your Broadcast Order has been approved"
								pe.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
								pe.SendMail("", "", 0)

							End If

						End If
					End If

				End If
			Next

			' @ApprovedDate is today's date as a short date string, formatted by the server's
			' current culture. RejectItems sends the same value alongside status 3.
			For Each drv In dvVoucher
				If u.DBBool(u.OverrideBlank(Request.Form("VOUCHER_" & drv("VoucherKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@VoucherKey", drv("VoucherKey"), 0, 0)
					d.AddParameter("@Status", 4, 0, 0)
					d.AddParameter("@ApprovedDate", Now.ToShortDateString, 0, 0)
					d.ExecNonQuery("sptVoucherUpdateStatus")

				End If
			Next

			' Time sheets pass the current user as @Approver. No email is sent on approval, unlike
			' rejection.
			For Each drv In dvTime
				If u.DBBool(u.OverrideBlank(Request.Form("TIME_" & drv("TimeSheetKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@Approver", s.UserKey, 0, 0)
					d.AddParameter("@TimeSheetKey", drv("TimeSheetKey"), 0, 0)
					d.AddParameter("@Status", 4, 0, 0)

					d.ExecNonQuery("sptTimeSheetUpdateStatus")

				End If
			Next

			' Here the result of the procedure decides what happens next, so ReturnValue is
			' checked before any email or voucher step.
			For Each drv In dvExpense
				If u.DBBool(u.OverrideBlank(Request.Form("EXPENSE_" & drv("ExpenseEnvelopeKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@ExpenseEnvelopeKey", drv("ExpenseEnvelopeKey"), 0, 0)
					d.ExecNonQuery("sptExpenseEnvelopeApprove")

					' A return of -1 gets the start and end date message. Any other negative value
					' gets the general error. Zero or above counts as success.
					If d.ReturnValue < 0 Then

						If d.ReturnValue = -1 Then
							u.ErrorAdd("You must have a Start Date and End Date to approve an Expense Report")
						Else
							u.ErrorAdd("Error approving Expense Report")
						End If

					Else

						' The approval emails are sent before the voucher attempt, so they go out
						' even if voucher creation then fails.
						SendExpenseReportApproval(drv)

						If iAutoGenVoucher = 1 Then
							d.RemoveParameters(False)
							d.AddParameter("@ExpenseEnvelopeKey", drv("ExpenseEnvelopeKey"), 0, 0)
							d.AddParameter("@LoggedUserKey", s.UserKey, 0, 0)
							d.AddParameter("@VoucherKeyList", SqlDbType.VarChar, ParameterDirection.Output)
							d.ExecNonQuery("sptExpenseEnvelopeCreateVoucher")

							If d.ReturnValue < 0 Then

								' Each known negative code from voucher creation maps to one
								' message. For example, -5 adds "The Invoice Number already
								' exists". A negative code not listed adds no message at all.
								Select Case d.ReturnValue

									Case -14
										AppendError("The expense report is not approved")

									Case -1
										AppendError("Invalid Vendor")

									Case -2
										AppendError("No Name specified on the Expense Report")

									Case -3
										AppendError("Invalid AP Account")

									Case -4
										AppendError("At least one item specified has an invalid Expense Account")

									Case -5
										AppendError("The Invoice Number already exists")

									Case -6
										AppendError("An error occurred while creating the Vendor Invoice")

									Case -7
										AppendError("A GL Company is inactive")

									Case -8
										AppendError("An Office is inactive")

									Case -9
										AppendError("A GL Class is inactive")

									Case -10
										AppendError("The AP Account is inactive")

									Case -11
										AppendError("A Department is inactive")

									Case -12
										AppendError("An Expense Account is inactive")

									Case -13
										AppendError("The AP Account and the Expense Report have different currencies")

									Case -15
										AppendError("A project on the Expense Report is closed or does not accept expenses")

									Case -101
										AppendError("A Company is required and some projects on the report do not have a GL Company or one is not specified for the person")

									Case -102
										AppendError("An Office is required and some project on the report do not have an office or one is not specified for the person")

									Case -103
										AppendError("A Department is required and one is not specified on either the item or the person.")

									Case -104
										AppendError("A Class is required and one is not specified on either the item or the person.")

									Case -105
										AppendError("Cannot convert an Expense Report when attached to a Worksheet that has not been billed.")
								End Select

							End If
						End If

					End If
				End If
			Next

		End Sub

		Private Sub RejectItems()

			Dim drv As DataRowView

			For Each drv In dvInvoice
				If u.DBBool(u.OverrideBlank(Request.Form("INVOICE_" & drv("InvoiceKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@InvoiceKey", drv("InvoiceKey"), 0, 0)
					d.AddParameter("@Status", 3, 0, 0)

					d.ExecNonQuery("sptInvoiceChangeStatus")

				End If
			Next

			For Each drv In dvPO
				' Unlike approval, no @ApprovalComments parameter is added here. The reject email
				' uses Action=3 on the same email_po.aspx page.
				If u.DBBool(u.OverrideBlank(Request.Form("PO_" & drv("PurchaseOrderKey")), 0, "")) Then
					d.RemoveParameters(False)
					d.AddParameter("@PurchaseOrderKey", drv("PurchaseOrderKey"), 0, 0)
					d.AddParameter("@Status", 3, 0, 0)
					d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)

					d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

					If u.OverrideNull(drv("CreatedByKey"), 0) > 0 And u.OverrideNull(drv("CreatedByKey"), 0) <> s.UserKey Then
						If u.OverrideNull(drv("Email")).Length > 0 Then
							Dim pe As New GALTEVIO.Framework.SMTP(s, Nothing)

							If pe.GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=3&PurchaseOrderKey=" & drv("PurchaseOrderKey"), False), False, True) Then

								pe.AddTo(drv("Email"), "")
								pe.Subject = "Your Purchase Order has been rejected"
								pe.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
								pe.SendMail("", "", 0)

							End If

						End If
					End If
				End If
			Next

			For Each drv In dvIO
				If u.DBBool(u.OverrideBlank(Request.Form("IO_" & drv("PurchaseOrderKey")), 0, "")) Then
					d.RemoveParameters(False)
					d.AddParameter("@PurchaseOrderKey", drv("PurchaseOrderKey"), 0, 0)
					d.AddParameter("@Status", 3, 0, 0)
					d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)

					d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

					If u.OverrideNull(drv("CreatedByKey"), 0) > 0 And u.OverrideNull(drv("CreatedByKey"), 0) <> s.UserKey Then
						If u.OverrideNull(drv("Email")).Length > 0 Then
							Dim pe As New GALTEVIO.Framework.SMTP(s, Nothing)

							If pe.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_io.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=3&PurchaseOrderKey=" & drv("PurchaseOrderKey"), False), False, True) Then

								pe.AddTo(drv("Email"), "")
								pe.Subject = "Your Insertion Order has been rejected"
								pe.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
								pe.SendMail("", "", 0)

							End If

						End If
					End If
				End If
			Next

			For Each drv In dvBC
				If u.DBBool(u.OverrideBlank(Request.Form("BC_" & drv("PurchaseOrderKey")), 0, "")) Then
					d.RemoveParameters(False)
					d.AddParameter("@PurchaseOrderKey", drv("PurchaseOrderKey"), 0, 0)
					d.AddParameter("@Status", 3, 0, 0)
					d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)

					d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

					If u.OverrideNull(drv("CreatedByKey"), 0) > 0 And u.OverrideNull(drv("CreatedByKey"), 0) <> s.UserKey Then
						If u.OverrideNull(drv("Email")).Length > 0 Then
							Dim pe As New GALTEVIO.Framework.SMTP(s, Nothing)

							If pe.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_bc.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=3&PurchaseOrderKey=" & drv("PurchaseOrderKey"), False), False, True) Then

								pe.AddTo(drv("Email"), "")
								pe.Subject = "Your Broadcast Order has been rejected"
								pe.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mail.example"))
								pe.SendMail("", "", 0)

							End If

						End If
					End If
				End If
			Next


			For Each drv In dvVoucher
				If u.DBBool(u.OverrideBlank(Request.Form("VOUCHER_" & drv("VoucherKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@VoucherKey", drv("VoucherKey"), 0, 0)
					d.AddParameter("@Status", 3, 0, 0)
					d.AddParameter("@ApprovedDate", Now.ToShortDateString, 0, 0)

					d.ExecNonQuery("sptVoucherUpdateStatus")

				End If
			Next

			For Each drv In dvTime
				If u.DBBool(u.OverrideBlank(Request.Form("TIME_" & drv("TimeSheetKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@Approver", s.UserKey, 0, 0)
					d.AddParameter("@TimeSheetKey", drv("TimeSheetKey"), 0, 0)
					d.AddParameter("@Status", 3, 0, 0)

					d.ExecNonQuery("sptTimeSheetUpdateStatus")

					' The rejection email is sent right after each time sheet's status update,
					' using that sheet's row from the list.
					SendTimeReject(drv)

				End If
			Next

			For Each drv In dvExpense
				If u.DBBool(u.OverrideBlank(Request.Form("EXPENSE_" & drv("ExpenseEnvelopeKey")), 0, "")) Then

					d.RemoveParameters(False)
					d.AddParameter("@ExpenseEnvelopeKey", drv("ExpenseEnvelopeKey"), 0, 0)

					' The rejection email follows this call directly, without any ReturnValue
					' check.
					d.ExecNonQuery("sptExpenseEnvelopeUnapprove")

					SendExpenseReportReject(drv)

				End If
			Next


		End Sub

		''' <summary>
		''' Sends a plain HTML rejection notice to the row's Email, but only if it is non-empty. The
		''' SMTP object is created either way. The sender is s.UserEmail as it stands, with no
		''' fallback address.
		''' </summary>
		Private Sub SendTimeReject(ByVal row As DataRowView)

			Dim mail As New GALTEVIO.Framework.SMTP(s, Nothing)

			If u.OverrideNull(row("Email")).Length > 0 Then

				msBody = "Your time sheet has been rejected.<br>"
				' StartDate and EndDate are joined as text, so their display comes from how those
				' values turn into strings.
				msBody &= "<b>Time Period:</b> " & u.OverrideNull(row("StartDate")) & " - " & u.OverrideNull(row("EndDate")) & "<br>"
				' Line breaks in the comments become HTML breaks so they survive the HTML body.
				' For example, "Late" CRLF "Revise" becomes "Late<br>Revise".
				msBody &= "<b>Comments:</b> " & Replace(u.OverrideNull(row("ApprovalComments")), vbCrLf, "<br>")

				With mail
					.Subject = "Your time sheet has been rejected"
					.AddTo(u.OverrideNull(row("Email")), "")
					.From = s.UserEmail
					.SetHTMLBody(msBody)
					.SendIndividual = True
					.SendMail("", "", 0)
				End With

			End If

		End Sub

		''' <summary>
		''' Same pattern as SendTimeReject, but it names the envelope by EnvelopeNumber instead of a
		''' date range.
		''' </summary>
		Private Sub SendExpenseReportReject(ByVal row As DataRowView)

			Dim mail As New GALTEVIO.Framework.SMTP(s, Nothing)

			If u.OverrideNull(row("Email")).Length > 0 Then

				msBody = "Your expense envelope has been rejected.<br>"
				msBody &= "<b>Expense Report:</b> " & u.OverrideNull(row("EnvelopeNumber")) & "<br>"
				msBody &= "<b>Comments:</b> " & Replace(u.OverrideNull(row("ApprovalComments")), vbCrLf, "<br>")

				With mail
					.Subject = "Your expense report has been rejected"
					.AddTo(u.OverrideNull(row("Email")), "")
					.From = s.UserEmail
					.SetHTMLBody(msBody)
					.SendIndividual = True
					.SendMail("", "", 0)
				End With

			End If

		End Sub

		''' <summary>
		''' Can send two separate messages from one row. The first goes to the report's Email and
		''' the second to NotifyEmail, and each is skipped when its address is empty.
		''' </summary>
		Private Sub SendExpenseReportApproval(ByVal row As DataRowView)

			Dim sbody As String
			Dim mail As New GALTEVIO.Framework.SMTP(s, Nothing)

			If u.OverrideNull(row("Email")).Length > 0 Then

				sbody = "Your expense report has been approved.<br>"
				sbody &= "<b>Expense Report:</b> " & u.OverrideNull(row("EnvelopeNumber")) & "<br>"
				sbody &= "<b>Comments:</b> " & Replace(u.OverrideNull(row("ApprovalComments")), vbCrLf, "<br>")

				With mail
					.Subject = "Your expense report has been approved"
					.AddTo(u.OverrideNull(row("Email")), "")
					.From = s.UserEmail
					.SetHTMLBody(sbody)
					.SendIndividual = True
					.SendMail("", "", 0)
				End With

			End If

			' A new SMTP object is built for the second message rather than reusing the first one,
			' which was already addressed to the owner.
			mail = New GALTEVIO.Framework.SMTP(s, Nothing)

			If u.OverrideNull(row("NotifyEmail")).Length > 0 Then

				sbody = "The following expense report has been approved.<br>"
				sbody &= "<b>Expense Report:</b> " & u.OverrideNull(row("EnvelopeNumber")) & "<br>"
				sbody &= "<b>Comments:</b> " & Replace(u.OverrideNull(row("ApprovalComments")), vbCrLf, "<br>")

				With mail
					.Subject = "An expense report has been approved"
					.AddTo(u.OverrideNull(row("NotifyEmail")), "")
					.From = s.UserEmail
					.SetHTMLBody(sbody)
					.SendIndividual = True
					.SendMail("", "", 0)
				End With

			End If

		End Sub

		''' <summary>
		''' Returns a link whose script call names 'EstimateExternal' for client and vendor logins
		''' and 'EstimateInternal' otherwise. For example, EstimateKey 12 on a staff login gives
		''' EditComments('EstimateInternal', 12).
		''' </summary>
		Protected Function FormatEstimateCommentLink(ByVal row As DataRowView) As String

			If s.ClientVendorLogin Then
				Return "<a href=""javascript:EditComments('EstimateExternal', " & row("EstimateKey") & ");"">Comments</a>"
			Else
				Return "<a href=""javascript:EditComments('EstimateInternal', " & row("EstimateKey") & ");"">Comments</a>"
			End If
		End Function

		''' <summary>
		''' Picks a target page by sType and builds the URL only when the user holds the s.Right
		''' named for that type. Billing is the exception, with no right check. The link opens in a
		''' "_new" window, and the icon path uses mlTheme.
		''' </summary>
		Protected Function FormatEditLink(ByVal row As DataRowView, ByVal sType As String) As String

			Dim sLink As String = ""

			Select Case sType

				Case "Estimate"
					If s.Right("prjeditestimate") Then sLink = u.BuildLink("../projectestimate/estimate_detail.aspx", "ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0) & "&EstimateKey=" & u.OverrideNull(row("EstimateKey"), 0), False)

				Case "Invoice"
					If s.Right("billingeditinvoice") Then sLink = u.BuildLink("../billing/invoice_header.aspx", "InvoiceKey=" & u.OverrideNull(row("InvoiceKey"), 0), False)

				Case "PurchaseOrder"
					If s.Right("purch_editpo") Then sLink = u.BuildLink("../purchasing/po_header.aspx", "PurchaseOrderKey=" & u.OverrideNull(row("PurchaseOrderKey"), 0), False)

				Case "InsertionOrder"
					If s.Right("media_editio") Then sLink = u.BuildLink("../media/io_header.aspx", "PurchaseOrderKey=" & u.OverrideNull(row("PurchaseOrderKey"), 0), False)

				Case "BroadcastOrder"
					If s.Right("media_editbc") Then sLink = u.BuildLink("../media/bc_header.aspx", "PurchaseOrderKey=" & u.OverrideNull(row("PurchaseOrderKey"), 0), False)

				Case "VendorInvoice"
					If s.Right("purch_editvoucher") Then sLink = u.BuildLink("../purchasing/voucher_header.aspx", "VoucherKey=" & u.OverrideNull(row("VoucherKey"), 0), False)

				Case "ExpenseReceipt"
					If s.Right("billinguseexpenses") Then sLink = u.BuildLink("../expensereport/flash_expensereport.aspx", "LinkSource=2&ExpenseEnvelopeKey=" & u.OverrideNull(row("ExpenseEnvelopeKey"), 0), False)

				Case "Timesheet"
					If s.Right("billingusetimesheet") Then sLink = u.BuildLink("../time/singleentry.aspx", "LinkSource=2&TimeSheetKey=" & u.OverrideNull(row("TimeSheetKey"), 0), False)

				Case "QuoteReply"
					If s.Right("quote_edit") Then sLink = u.BuildLink("../purchasing/quote_replies.aspx", "QuoteKey=" & u.OverrideNull(row("QuoteKey"), 0) & "&QuoteReplyKey=" & u.OverrideNull(row("QuoteReplyKey"), 0), False)

				Case "ProjectRequest"
					If s.Right("pr_viewrequests") Then sLink = u.BuildLink("../requests/request_detail.aspx", "RequestKey=" & u.OverrideNull(row("RequestKey"), 0), False)
					
				Case "DigitalArt"
					If s.Right("approveadd") Then sLink = u.BuildLink("../projectreview/review_detail.aspx", "ApprovalKey=" & u.OverrideNull(row("ApprovalKey"), 0) & "&ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0), False)

				Case "Billing"
					' The worksheet page depends on BillingMethod: 1 opens worksheet_tm.aspx, 2
					' opens worksheet_ff.aspx, and any other value opens worksheet_detail.aspx.
					' All three pass Source=3.
					Select Case row("BillingMethod")
						Case 1
							sLink = u.BuildLink("../billing/worksheet_tm.aspx", "Source=3&BillingKey=" & u.OverrideNull(row("BillingKey"), 0), False)
						Case 2
							sLink = u.BuildLink("../billing/worksheet_ff.aspx", "Source=3&BillingKey=" & u.OverrideNull(row("BillingKey"), 0), False)
						Case Else
							sLink = u.BuildLink("../billing/worksheet_detail.aspx", "Source=3&BillingKey=" & u.OverrideNull(row("BillingKey"), 0), False)
					End Select

			End Select

			' The cell gets &nbsp; instead of staying empty when there is no right or the type is
			' unknown.
			If sLink.Length > 0 Then
				Return "<a href=""" & sLink & """ target=""_new"" ><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=""0"" align=absmiddle></a>"
			Else
				Return "&nbsp;"
			End If

		End Function

		''' <summary>
		''' Maps quote numbers 1 to 6 to a QuoteN column and a total column. Quote 1 uses ReplyTotal
		''' and quote 3 uses ReplyTotal3. Any other number reaches End Function without a Return, so
		''' the function returns Nothing.
		''' </summary>
		Protected Function FormatReplyTotal(ByVal iQuoteNumber As Integer, ByVal row As DataRowView) As String

			Select Case iQuoteNumber
				Case 1
					' An empty Quote1 shows "N/A" instead of a total, so a missing reply is never
					' shown as a formatted zero.
					If Len(u.OverrideNull(row("Quote1"), "")) = 0 Then
						Return "N/A"
					Else
						' The total is formatted with s.Culture and 2 decimal places.
						Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal"), 0.0, 2), s.Culture, 2).ToString()
					End If
				Case 2
					If Len(u.OverrideNull(row("Quote2"), "")) = 0 Then
						Return "N/A"
					Else
						Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal2"), 0.0, 2), s.Culture, 2).ToString()
					End If
				Case 3
					If Len(u.OverrideNull(row("Quote3"), "")) = 0 Then
						Return "N/A"
					Else
						Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal3"), 0.0, 2), s.Culture, 2).ToString()
					End If
				Case 4
					If Len(u.OverrideNull(row("Quote4"), "")) = 0 Then
						Return "N/A"
					Else
						Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal4"), 0.0, 2), s.Culture, 2).ToString()
					End If
				Case 5
					If Len(u.OverrideNull(row("Quote5"), "")) = 0 Then
						Return "N/A"
					Else
						Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal5"), 0.0, 2), s.Culture, 2).ToString()
					End If
				Case 6
					If Len(u.OverrideNull(row("Quote6"), "")) = 0 Then
						Return "N/A"
					Else
						Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal6"), 0.0, 2), s.Culture, 2).ToString()
					End If
			End Select

		End Function

		#Region " Web Form Designer Generated Code "

		'This call is required by the Web Form Designer.
		<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
		End Sub

		'NOTE: The following placeholder declaration is required by the Web Form Designer.
		'Do not delete or move it.
		Private designerPlaceholderDeclaration As System.Object

		#End Region

	End Class

End Namespace
