' Serves remote requests from an invoice editing screen: refreshing header fields when the project
' or contact changes, computing the bottom summary, and supplying project data to the lines area.
' Each request handler first calls initRequest and returns response unchanged if that fails. It
' then reads its inputs from parms, runs named stored procedures, clearing parameters before each
' call, adds the results to data and returns. The request form of loadBottomSummary delegates to
' an overload keyed by invoice, which builds and returns its own object.
Imports GALTEVIO.Framework
Imports WJAPP
Imports WJAPP.Tasks
Imports com.TheSilentGroup.Fluorine
Imports com.DorreVex.API
Imports com.DorreVex
Imports nsoftware.IPWorks

Namespace WJAPP.Modules.Billing

	Partial Public Class ClientInvoice
		Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Methods Section"

		''' <summary>
		''' Copies the project's company, office, class, managers, billing contact, layout,
		''' retainer, campaign and billing group fields into data. Every key is added even when the
		''' project is not found, with 0 or "" as the value, so the client always gets the same set
		''' of keys. SegmentName is always "" because segmentName is never assigned from the row.
		''' </summary>
		Public Function headerChangeProject(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0, "")
			Dim companyKey As Long
			Dim companyID As String = ""
			Dim companyName As String = ""
			Dim classKey As Long
			Dim classID As String = ""
			Dim className As String = ""
			Dim officeKey As Long
			Dim officeID As String = ""
			Dim officeName As String = ""
			Dim accountManagerKey As Long
			Dim accountManagerName As String = ""
			Dim billingManagerKey As Long
			Dim billingManagerName As String = ""
			Dim billingContactKey As Long
			Dim billingContactName As String = ""
			Dim layoutKey As Long
			Dim layoutName As String = ""
			Dim retainerKey As Long
			Dim retainerTitle As String = ""
			Dim campaignKey As Long
			Dim campaignID As String = ""
			Dim campaignName As String = ""
			Dim campaignSegmentKey As Long
			Dim segmentName As String = ""

			' Stays 0 unless the split-billing lookup returns results. It is sent to the client
			' and also decides whether splits is included.
			Dim parentInvoice As Integer
			Dim splitTable As DataTable = New DataTable
			Dim billingGroupKey As Long
			Dim oldBillingGroupCode As String = ""
			Dim billingGroupDescription As String = ""

			d.RemoveParameters()
			d.AddParameter("@ProjectKey", projectKey)
			Dim projectRow As DataRow = d.ExecuteDataRow("sptProjectGetBasic")
			If d.Populated Then
				companyKey = u.OverrideNull(projectRow("GLCompanyKey"), 0)
				companyID = u.OverrideNull(projectRow("GLCompanyID"), "")
				companyName = u.OverrideNull(projectRow("GLCompanyName"), "")
				officeKey = u.OverrideNull(projectRow("OfficeKey"), 0)
				officeID = u.OverrideNull(projectRow("OfficeID"), "")
				officeName = u.OverrideNull(projectRow("OfficeName"), "")
				classKey = u.OverrideNull(projectRow("ClassKey"), 0)
				classID = u.OverrideNull(projectRow("ClassID"), "")
				className = u.OverrideNull(projectRow("ClassName"), "")
				accountManagerKey = u.OverrideNull(projectRow("AccountManager"), 0)
				accountManagerName = u.OverrideNull(projectRow("AccountManagerName"), "")

				billingManagerKey = u.OverrideNull(projectRow("BillingManagerKey"), 0)
				billingManagerName = u.OverrideNull(projectRow("BillingManagerName"), "")

				billingContactKey = u.OverrideNull(projectRow("BillingContact"), 0)
				billingContactName = u.OverrideNull(projectRow("BillingContactName"), "")
				layoutKey = u.OverrideNull(projectRow("LayoutKey"), 0)
				layoutName = u.OverrideNull(projectRow("LayoutName"), "")
				retainerKey = u.OverrideNull(projectRow("RetainerKey"), 0)
				retainerTitle = u.OverrideNull(projectRow("RetainerName"), "")
				campaignKey = u.OverrideNull(projectRow("CampaignKey"), 0)
				campaignID = u.OverrideNull(projectRow("CampaignID"), "")
				campaignName = u.OverrideNull(projectRow("CampaignName"), "")
				campaignSegmentKey = u.OverrideNull(projectRow("CampaignSegmentKey"), 0)

				d.RemoveParameters()
				d.AddParameter("@ProjectKey", projectKey)
				' The split lookup runs only when the project itself was found. For example, a
				' project with two split rows gives ParentInvoice 1 and a splits table holding
				' both rows; a project without splits gives ParentInvoice 0 and no splits key.
				splitTable = d.ExecuteDataTable("sptProjectSplitBillingGetByProject")
				If d.Populated Then
					parentInvoice = 1
				End If

				' These billing group values come from the earlier projectRow, not from the split
				' query, so reading them after that query changes nothing.
				billingGroupKey = u.OverrideNull(projectRow("BillingGroupKey"), 0)
				oldBillingGroupCode = u.OverrideNull(projectRow("BillingGroup"), "")

				billingGroupDescription = u.OverrideNull(projectRow("BillingGroupName"), "")
			End If

			data.Add("GLCompanyKey", companyKey)
			data.Add("GLCompanyID", companyID)
			data.Add("GLCompanyName", companyName)
			data.Add("ClassKey", classKey)
			data.Add("ClassID", classID)
			data.Add("ClassName", className)
			data.Add("OfficeKey", officeKey)
			data.Add("OfficeID", officeID)
			data.Add("OfficeName", officeName)
			data.Add("AccountManager", accountManagerKey)
			data.Add("AccountManagerName", accountManagerName)
			data.Add("BillingManagerKey", billingManagerKey)
			data.Add("BillingManagerName", billingManagerName)
			data.Add("BillingContact", billingContactKey)
			data.Add("BillingContactName", billingContactName)
			data.Add("LayoutKey", layoutKey)
			data.Add("LayoutName", layoutName)
			data.Add("RetainerKey", retainerKey)
			data.Add("RetainerTitle", retainerTitle)
			data.Add("CampaignKey", campaignKey)
			data.Add("CampaignID", campaignID)
			data.Add("CampaignName", campaignName)
			data.Add("CampaignSegmentKey", campaignSegmentKey)
			data.Add("SegmentName", segmentName)
			data.Add("BillingGroupKey", billingGroupKey)
			data.Add("BillingGroupCode", oldBillingGroupCode)
			data.Add("BillingGroupDescription", billingGroupDescription)
			data.Add("ParentInvoice", parentInvoice)

			' The splits key is added only when ParentInvoice is 1, so the client must treat it as
			' optional.
			If parentInvoice = 1 Then
				data.Add("splits", splitTable)
			End If

			Return setResponse()
		End Function

		''' <summary>
		''' Returns the address dropdown list for the chosen primary contact within the client
		''' company. It also returns the client's stored billing address key, so the screen can
		''' refresh both together.
		''' </summary>
		Public Function headerChangeContact(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If
			Dim contactKey As Long = u.OverrideBlank(parms("PrimaryContactKey"), 0, "")
			Dim companyKey As Long = u.OverrideBlank(parms("ClientKey"), 0, "")
			d.RemoveParameters()
			' These parameter names carry no @ prefix, unlike the other procedure calls in this
			' file.
			d.AddParameter("AddressKey", 0)
			d.AddParameter("CompanyKey", companyKey)
			d.AddParameter("Entity", "tUser")
			d.AddParameter("EntityName", "Contact")
			d.AddParameter("EntityKey", contactKey)
			Dim addressDT As DataTable = d.ExecuteDataTable(CommandType.StoredProcedure, "sptAddressGetDDList")

			addTable(addressDT, "addresses")

			Dim billingAddressKey As Long = 0
			' isnull turns a company with no billing address into 0. For example, company 42 with
			' a null BillingAddressKey returns 0.
			Dim sql As String = "select isnull(BillingAddressKey,0) from tCompany (nolock) where CompanyKey = " & companyKey
			billingAddressKey = d.ExecScalar(CommandType.Text, sql)

			data.Add("ClientBillingAddressKey", billingAddressKey)
			Return setResponse()
		End Function

		''' <summary>
		''' Reads InvoiceKey and nests the overload's result under "summary". Unlike the other
		''' handlers, it returns response directly rather than calling setResponse().
		''' </summary>
		Public Function loadBottomSummary(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			Dim invoiceKey As Long = u.OverrideBlank(parms("InvoiceKey"), 0, "")

			data.Add("summary", loadBottomSummary(invoiceKey))
			Return response
		End Function

		''' <summary>
		''' Starts from the invoice's applied-amounts row and adds three unapplied totals to it. The
		''' local response hides the class-level one, so the request's own response is not touched
		''' here.
		''' </summary>
		Public Function loadBottomSummary(invoiceKey As Long) As ASObject
			Dim response As ASObject = New ASObject()
			Try
				Dim advBillAmount As Double = 0
				Dim creditAmount As Double = 0
				Dim prepaymentAmount As Double = 0
				' Set to False and never changed in this method, so the Else branch always runs
				' and the per-list summing below is not reached.
				Dim paiaIntegrated As Boolean = False
				d.RemoveParameters()
				d.AddParameter("@InvoiceKey", invoiceKey)
				Dim row As DataRow = d.ExecuteDataRow("sptInvoiceGetAppliedAmounts")

				response = u.getASObjectFromDataRow(row, False)
				' These values from the applied-amounts row feed only the list queries in the
				' integrated branch; salesTaxAmount is passed as the real invoice sales tax.
				Dim clientKey As Long = u.OverrideBlank(response("ClientKey"), 0, "")
				Dim companyKey As Long = u.OverrideBlank(response("GLCompanyKey"), 0, "")
				Dim currencyID As String = u.OverrideBlank(response("CurrencyID"), "")
				Dim creditType As Integer = u.OverrideBlank(response("CreditInvoice"), 0, "")
				Dim advBillType As Integer = u.OverrideBlank(response("AdvanceBill"), 0, "")
				Dim salesTaxAmount As Double = u.OverrideBlank(response("SalesTaxAmount"), 0.0, "", 2)

				'UnappliedAdvBillAmount UnappliedCreditAmount UnappliedPrepaymentAmount
				If paiaIntegrated Then

					d.RemoveParameters()
					d.AddParameter("@ClientKey", clientKey)
					d.AddParameter("@GLCompanyKey", companyKey)
					d.AddParameter("@RealInvoiceSalesTax", salesTaxAmount)
					d.AddParameter("@InvoiceKey", invoiceKey)
					d.AddParameter("@AdvanceBill", advBillType)
					d.AddParameter("@AppliedOnly", 0)
					d.AddParameter("@CurrencyID", currencyID)
					Dim resultView As DataView = d.ExecuteDataView("sptInvoiceAdvanceBillGetApplyListForClient")
					' Each of the three lists sums UnappliedAmount over rows whose Applied is 0
					' and then rounds the sum to 2 places. For example, unapplied rows of 100.00
					' and 25.50 plus an applied row of 40 give 125.50.
					For Each resultRV In resultView
						If u.OverrideNull(resultRV("Applied"), 0) = 0 Then
							advBillAmount += u.OverrideNull(resultRV("UnappliedAmount"), 0.0, 2)
						End If
					Next
					advBillAmount = u.Round(advBillAmount, 2)

					d.RemoveParameters()
					d.AddParameter("@ClientKey", clientKey)
					d.AddParameter("@GLCompanyKey", companyKey)
					d.AddParameter("@InvoiceKey", invoiceKey)
					' The credit list is filtered by the invoice's CreditInvoice value passed as
					' @Side, while the advance bill list above takes the AdvanceBill value.
					d.AddParameter("@Side", creditType)
					d.AddParameter("@Restrict", 0)
					d.AddParameter("@CurrencyID", currencyID)
					resultView = d.ExecuteDataView("sptInvoiceCreditGetApplyListForClient")
					For Each resultRV In resultView
						If u.OverrideNull(resultRV("Applied"), 0) = 0 Then
							creditAmount += u.OverrideNull(resultRV("UnappliedAmount"), 0.0, 2)
						End If
					Next
					creditAmount = u.Round(creditAmount, 2)

					d.RemoveParameters()
					d.AddParameter("@ClientKey", clientKey)
					' Prepayments are requested with GLCompanyKey 0 rather than the invoice's
					' company, unlike the advance bill and credit lists.
					d.AddParameter("@GLCompanyKey", 0)
					d.AddParameter("@InvoiceKey", invoiceKey)
					d.AddParameter("@CurrencyID", currencyID)
					resultView = d.ExecuteDataView("sptInvoiceGetPrepaymentsForClient")
					For Each resultRV In resultView
						If u.OverrideNull(resultRV("Applied"), 0) = 0 Then
							prepaymentAmount += u.OverrideNull(resultRV("UnappliedAmount"), 0.0, 2)
						End If
					Next
					prepaymentAmount = u.Round(prepaymentAmount, 2)

				Else
					d.RemoveParameters()
					d.AddParameter("@InvoiceKey", invoiceKey)
					' In the non-integrated path, all three totals come from one row returned by a
					' single procedure.
					Dim resultRow As DataRow = d.ExecuteDataRow("sptInvoiceGetUnappliedAmounts")
					advBillAmount = u.OverrideNull(resultRow("UnappliedAdvBillAmount"), 0.0, 2)
					creditAmount = u.OverrideNull(resultRow("UnappliedCreditAmount"), 0.0, 2)
					prepaymentAmount = u.OverrideNull(resultRow("UnappliedPrepaymentAmount"), 0.0, 2)
				End If

				' Adding these keys onto the applied-amounts object lets the client read applied
				' and unapplied figures from one summary.
				response("UnappliedAdvBillAmount") = advBillAmount
				response("UnappliedCreditAmount") = creditAmount
				response("UnappliedPrepaymentAmount") = prepaymentAmount

			Catch ex As Exception
				' Rethrows the original exception unchanged, keeping its stack trace for the
				' caller.
				Throw
			End Try

			Return response
		End Function

		''' <summary>
		''' Returns the project's basic row as a nested "header" object for the lines area. Nothing
		''' is added when the project is not found.
		''' </summary>
		Public Function linesChangeProject(request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then
				Return response
			End If

			Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0, "")
			d.RemoveParameters()
			d.AddParameter("@ProjectKey", projectKey)

			Dim row As DataRow = d.ExecuteDataRow("sptProjectGetBasic")
			If d.Populated Then
				Dim projectHeader As ASObject = New ASObject
				' Converts the whole row, so every column from sptProjectGetBasic reaches the
				' client, not just the fields headerChangeProject picks out.
				projectHeader = u.getASObjectFromDataRow(row, False)
				data.Add("header", projectHeader)
			End If

			Return setResponse()
		End Function

#End Region


	End Class

End Namespace
