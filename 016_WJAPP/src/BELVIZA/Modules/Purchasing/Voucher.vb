' Server-side request handlers for vendor invoices (vouchers). Each public function takes an
' ASObject request and returns the existing response unchanged when initRequest fails. Most then
' run checkAccess on the relevant voucher, project or vendor before doing any work. Read handlers
' run SQL text or stored procedures and attach the results to the shared response under fixed
' names. Write handlers pass the client's objects to updateVoucherHeader, insertLine, updateLine,
' updateTaxes and deleteLine, then log events and call voucherUpdatedRTN.
#Region " Imports "

Imports System.Data.SqlClient
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

#End Region

Namespace WJAPP.Modules.Purchasing

	Partial Public Class Voucher
		Inherits TransactionEntryBase
		Implements IValidation


#Region " Constants "
#End Region


#Region " Public Subroutines "


		''' <summary>
		''' Returns, as table "newlinetaxes", the company's active sales taxes that have no
		''' AvalaraRegionKey and are not already used on this voucher or line. The subqueries
		''' exclude the voucher's SalesTaxKey and SalesTax2Key and every tax already stored in
		''' tVoucherDetailTax for this detail line, ordered by name.
		''' </summary>
		Public Function getOtherTaxes(ByVal request As ASObject) As ASObject

			If Not (initRequest(request)) Then
				Return response
			End If

			Dim lineItem As ASObject = parms("dataItem")
			Dim detailKey As Long = u.OverrideBlank(lineItem("VoucherDetailKey"), CLng(0), "")
			Dim voucherKey As Long = u.OverrideBlank(lineItem("VoucherKey"), CLng(0), "")
			Dim query As String

			If checkAccess("tVoucher", voucherKey) = False Then
				Return setResponseAccessDenied()
			End If

			d.RemoveParameters()
			d.AddParameter("@companyKey", companyKey)
			d.AddParameter("@voucherKey", voucherKey)
			d.AddParameter("@voucherDetailKey", detailKey)

			' Each subquery wraps its column in isnull(...,0) because a null inside a NOT IN list
			' makes every comparison unknown. Without it, a voucher with no second tax would cause
			' the query to return no rows at all.
			query = "select * from tSalesTax (nolock) where CompanyKey = @companyKey and Active = 1 and AvalaraRegionKey IS NULL " & vbCrLf
			query &= "and SalesTaxKey not in (select isnull(SalesTaxKey,0) from tVoucher (nolock) where VoucherKey = @voucherKey )" & vbCrLf
			query &= "and SalesTaxKey not in (select isnull(SalesTax2Key,0) from tVoucher (nolock) where VoucherKey = @voucherKey )" & vbCrLf
			query &= "and SalesTaxKey not in (select isnull(SalesTaxKey,0) from tVoucherDetailTax (nolock) where VoucherDetailKey = @voucherDetailKey)" & vbCrLf
			query &= "order by SalesTaxName "
			addTable(d.ExecuteDataTable(CommandType.Text, query), "newlinetaxes")

			Return response

		End Function

		''' <summary>
		''' Loads one project after checking access to it. A Minimal parameter equal to 1 selects
		''' sptProjectGetMinimal, and any other value selects sptProjectGetBasic. Either result is
		''' added as table "project".
		''' </summary>
		Public Function getProject(ByVal request As ASObject) As ASObject

			If Not (initRequest(request)) Then
				Return response
			End If

			Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), CLng(0), "")

			If checkAccess("tProject", projectKey) = False Then
				Return setResponseAccessDenied()
			End If

			Dim withTasks As Long = u.OverrideBlank(parms("Minimal"), CLng(0), "")

			d.RemoveParameters()
			d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)

			If withTasks = 1 Then
				dt = d.ExecuteDataTable("sptProjectGetMinimal")
			Else
				dt = d.ExecuteDataTable("sptProjectGetBasic")
			End If

			addTable(dt, "project")

			Return setResponse()

		End Function

		''' <summary>
		''' Lists a vendor's invoices as table "vendorInvoice", filtered by invoice and posting date
		''' ranges and optionally by an open balance. The EntityKey parameter is matched against
		''' VendorKey. When countOnly is true, it returns a new ASObject holding only
		''' VendorInvoiceCount instead of the shared response.
		''' </summary>
		Public Function getVInvoicesListing(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject

			If Not (initRequest(request)) Then
				Return response
			End If

			Dim vendorInvoices As DataTable = New DataTable
			Dim salesCompany As Long = u.OverrideBlank(parms("EntityKey"), CLng(0), "")
			Dim invoiceStartDate As Date = u.OverrideBlank(parms("InvoiceStartDate"), #1/1/1900#, "")
			Dim invoiceEndDate As Date = u.OverrideBlank(parms("InvoiceEndDate"), #1/1/2079#, "")
			Dim postingStartDate As Date = u.OverrideBlank(parms("PostingStartDate"), #1/1/1900#, "")
			Dim postingEndDate As Date = u.OverrideBlank(parms("PostingEndDate"), #1/1/2079#, "")
			Dim checkOpenAP As Boolean = u.OverrideBlank(parms("CheckOpenAP"), False, "")

			Dim hideFieldsPreference As String
			Dim query As String

			If checkAccess("tCompany", salesCompany, "purch_viewvoucher") = False Then
				Return setResponseAccessDenied()
			End If

			hideFieldsPreference = "adminUserSettings"
			packageSetup(data, "", hideFieldsPreference, "", "connectionsVendorInvoices")

			'BUILD SEARCH BOX CRITERIA STRING
			query = ""
			' The count query and the full column list share the WHERE clause built below, so both
			' always apply the same filters.
			If countOnly = True Then
				query = "SELECT COUNT(VoucherKey) AS VendorInvoiceCount FROM vListing_Voucher (nolock) "
			Else

				' NOTE: If you add/remove/change a field on this query,
				' you must also change:
				'   a) ap_vendorinvoices.aspx (see function TransactionHistoryExport() to change Export functionality)
				'   b) connections.xml (to change the searchbox)

				'	If you change any field names on this list, be sure to
				'	change export functionality to match

				query = "SELECT VoucherKey, [Invoice Number] as Invoice_Number, [Invoice Status] as Invoice_Status "
				query &= ", [Invoice Amount] as Invoice_Amount "
				query &= ", [Invoice Amount Open] as Invoice_Amount_Open "
				' Home-currency amounts multiply by the exchange rate, treating a null rate as 1,
				' and round to 2 places. For example, an amount of 100.00 at rate 1.25 gives
				' 125.00, and 100.00 with no rate stays 100.00.
				query &= ", ROUND([Invoice Amount] * isnull([Exchange Rate], 1), 2) as Invoice_Amount_HC "
				query &= ", ROUND([Invoice Amount Open] * isnull([Exchange Rate], 1), 2) as Invoice_Amount_Open_HC "
				query &= ", Currency, [Exchange Rate] as Exchange_Rate "
				query &= ", [Invoice Date] AS Invoice_Date, [Posting Date] AS Posting_Date, [Invoice Due Date] AS Due_Date "
				query &= ", [Header Full Project Name ] as Project_Full_Name "
				query &= ", glc.GLCompanyName AS GL_Company "
				query &= ", [Station or Publication] AS Station_Publication_Name "
				query &= " FROM vListing_Voucher (nolock) "
				' A left join keeps vouchers that have no GL company, and GL_Company comes back
				' null for them.
				query &= " Left outer join tGLCompany glc( nolock) on  vListing_Voucher.GLCompanyKey = glc.GLCompanyKey "
			End If

			' When the company preference RestrictToGLCompany is 1, rows are limited to GL
			' companies listed for this user in tUserGLCompanyAccess. Because isnull maps a
			' missing GL company to 0, such vouchers appear only if the user has an access row for
			' key 0.
			If u.OverrideBlank(f.GetPreference(companyKey, "RestrictToGLCompany"), CLng(0), "") = 1 Then
				d.RemoveParameters()
				d.AddParameter("@salesCompany", salesCompany.ToString)
				d.AddParameter("@userKey", userKey.ToString)
				query &= "WHERE VendorKey = @salesCompany AND isnull(vListing_Voucher.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = @userKey) "

			Else
				d.RemoveParameters()
				d.AddParameter("@vendorKey", salesCompany.ToString)
				query &= "WHERE VendorKey = @vendorKey"
			End If

			query &= u.getSQLDateRange(invoiceStartDate, invoiceEndDate, "[Invoice Date]")
			query &= u.getSQLDateRange(postingStartDate, postingEndDate, "[Posting Date]")

			' The filter uses <> 0 rather than > 0, so credits with a negative open amount stay in
			' the list while fully settled invoices drop out.
			If checkOpenAP = True Then
				query &= " AND [Invoice Amount Open] <> 0"
			End If

			' ORDER BY is appended only for the list: ordering by [Invoice Number] in the
			' aggregate count query would be rejected by SQL Server. The count path also skips
			' setResponse and the "vendorInvoice" table.
			If countOnly = True Then
				Dim co As New ASObject
				co("VendorInvoiceCount") = d.ExecuteDataRow(CommandType.Text, query).Item("VendorInvoiceCount")
				Return co
			Else
				query += " ORDER BY [Invoice Number]"
				vendorInvoices = d.ExecuteDataTable(CommandType.Text, query)
				addTable(vendorInvoices, "vendorInvoice")
			End If

			Return Me.setResponse()

		End Function

		''' <summary>
		''' Returns the void record for a voucher, read through sptVoucherGetVoidByVoucherKey, as
		''' the data entry "VoidVoucherHeader".
		''' </summary>
		Public Function getVoidVoucher(ByVal request As ASObject) As ASObject

			If Not (initRequest(request)) Then
				Return response
			End If

			Dim voucherKey As Long = u.OverrideBlank(parms("VoucherKey"), CLng(0), "")

			If checkAccess("tVoucher", voucherKey) = False Then
				Return setResponseAccessDenied()
			End If

			d.RemoveParameters()
			d.AddParameter("@VoucherKey", voucherKey)

			data.Add("VoidVoucherHeader", d.ExecuteASObject("sptVoucherGetVoidByVoucherKey"))

			Return Me.setResponse()

		End Function

		''' <summary>
		''' Saves a voucher header and, after an insert, logs it, calls voucherUpdatedRTN and runs a
		''' voucher project rollup. When the header was inserted, has no purchase order number and
		''' has a nonzero TotalCost, one detail line is also added from the header object.
		''' </summary>
		Public Function updateAddData(ByVal request As ASObject) As ASObject

			If Not (initRequest(request)) Then
				Return response
			End If

			Dim voucher As ASObject = parms("voucher")
			Dim newVoucherKey As Long = updateVoucherHeader(voucher)

			' Add header, then insert a single detail line if one doesn't exist with amount against the
			' solitary expense code of Accounts Payable for the total amount of the header.
			If newVoucherKey > 0 And u.OverrideBlank(voucher("PurchaseOrderNumber"), "").Length = 0 _
				And u.OverrideBlank(voucher("TotalCost"), 0.0, "", 2) <> 0 Then

				' Puts the new key on the object passed to insertLine so that the added line
				' belongs to the header just created.
				voucher("VoucherKey") = newVoucherKey
				insertLine(voucher)

			End If

			' Log header insertion if inserted
			If newVoucherKey > 0 Then
				Dim strEntityName As String = u.OverrideBlank(voucher("InvoiceNumber"), "")
				Dim strDescription As String = u.OverrideBlank(voucher("VendorID"), "")
				Dim msg As String = "Vendor Invoice " & strEntityName & " was inserted"
				Dim projectKey As Long = u.OverrideBlank(voucher("ProjectKey"), CLng(0), "")
				' The logged entity name is the invoice number and the description is the vendor
				' ID. The same ProjectKey is passed to both the log and the rollup.
				f.LogEvent(userKey, "Vendor Invoice", newVoucherKey, ACTION_INSERTED, projectKey, msg, strEntityName, strDescription)
				voucherUpdatedRTN(newVoucherKey)
				f.ProjectRollup(companyKey, projectKey, ProjectRollupTranType.Voucher, 1, 1, 1, 1, 1, 0)
			End If

			' The client receives whatever key updateVoucherHeader returned, whether or not an
			' insert took place.
			response("key") = newVoucherKey

			Return Me.setResponse()

		End Function

		''' <summary>
		''' Saves an edited voucher header. When a currency is set on an existing voucher, it first
		''' runs the GL credit-log warning procedure with the new exchange rate. Afterwards it logs
		''' any set or changed invoice, posting and due dates against the original dates sent by the
		''' client.
		''' </summary>
		Public Function updateHeader(ByVal request As ASObject) As ASObject

			If Not (initRequest(request)) Then
				Return response
			End If
			' Starts at 1, so ExchangeRateOK reports 1 whenever the currency step is skipped.
			Dim returnCode As Integer = 1
			Dim voucher As ASObject = parms("voucher")
			Dim voucherKey As Long = u.OverrideBlank(voucher("VoucherKey"), CLng(0), "")

			If checkAccess("tVoucher", voucherKey, "purch_editvoucher") = False Then
				Return setResponseAccessDenied()
			End If

			Dim msg As String
			Dim originalInvoiceDate As Date = voucher("OrigInvoiceDate")
			Dim originalDueDate As Date = voucher("OrigDueDate")
			Dim originalPostingDate As Date = voucher("OrigPostingDate")

			' Currency needs to be re-valued first - if UI has detected a change in currency or exchange rate.
			If voucherKey > 0 And u.OverrideBlank(voucher("CurrencyID"), "").Length > 0 Then
				' Call function to update this voucher's exchange rate.  Return value should be 1 if it doesn't overlap
				' with posted GL period, 0 if it does.

				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@Entity", "VOUCHER")
				d.AddParameter("@EntityKey", voucherKey)
				d.AddParameter("@UserKey", userKey)
				' The exchange rate is sent as a decimal with precision 24 and scale 7. The client
				' value is rounded to 6 places before it is sent.
				d.AddParameter("@NewExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(voucher("ExchangeRate"), 1.0, "", 6), 24, 7)
				d.ExecNonQuery("spGLPostCreditLogWarning")
				' The header is saved below even when this returns 0; the client learns of the
				' result only through ExchangeRateOK.
				returnCode = d.ReturnValue
			End If

			voucherKey = updateVoucherHeader(voucher)
			response("key") = voucherKey
			response("ExchangeRateOK") = returnCode

			' An original date equal to DateTime's default value means the date had not been set
			' before, so a new value is logged as "updated to". Otherwise, a "changed from ... to"
			' entry is logged only when the local dates differ. The posting and due date blocks
			' below follow the same pattern.
			If originalInvoiceDate = "1/1/0001 12:00:00 AM" And u.OverrideBlank(u.ToLocalDate(voucher("InvoiceDate"), -1)).Length > 0 Then
				msg = "Invoice Date was updated to " & u.ToLocalDate(voucher("InvoiceDate"), -1)
				f.LogEvent(userKey, "Vendor Invoice", voucherKey, ACTION_UPDATED, voucher("ProjectKey"), msg,
				voucher("InvoiceNumber"), voucher("VendorID"))
			End If
			If Not (originalInvoiceDate = "1/1/0001 12:00:00 AM") And u.OverrideBlank(u.ToLocalDate(voucher("InvoiceDate"), -1)).Length > 0 Then
				If Not (DateTime.Equals(u.OverrideBlank(u.ToLocalDate(originalInvoiceDate, -1)), u.ToLocalDate(voucher("InvoiceDate"), -1))) Then
					msg = "Invoice Date changed from " & u.ToLocalDate(originalInvoiceDate, -1) & " to " & u.ToLocalDate(voucher("InvoiceDate"), -1)
					f.LogEvent(userKey, "Vendor Invoice", voucherKey, ACTION_UPDATED, voucher("ProjectKey"), msg,
					voucher("InvoiceNumber"), voucher("VendorID"))
				End If
			End If

			If originalPostingDate = "1/1/0001 12:00:00 AM" And u.OverrideBlank(u.ToLocalDate(voucher("PostingDate"), -1)).Length > 0 Then
				msg = "Posting Date was updated to " & u.ToLocalDate(voucher("PostingDate"), -1)
				f.LogEvent(userKey, "Vendor Invoice", voucherKey, ACTION_UPDATED, voucher("ProjectKey"), msg,
				voucher("InvoiceNumber"), voucher("VendorID"))
			End If
			If Not (originalPostingDate = "1/1/0001 12:00:00 AM") And u.OverrideBlank(u.ToLocalDate(voucher("PostingDate"), -1)).Length > 0 Then
				If Not (DateTime.Equals(u.OverrideBlank(u.ToLocalDate(originalPostingDate, -1)), u.ToLocalDate(voucher("PostingDate"), -1))) Then
					msg = "Posting Date changed from " & u.ToLocalDate(originalPostingDate, -1) & " to " & u.ToLocalDate(voucher("PostingDate"), -1)
					f.LogEvent(userKey, "Vendor Invoice", voucherKey, ACTION_UPDATED, voucher("ProjectKey"), msg,
					voucher("InvoiceNumber"), voucher("VendorID"))
				End If
			End If

			If originalDueDate = "1/1/0001 12:00:00 AM" And u.OverrideBlank(u.ToLocalDate(voucher("DueDate"), -1)).Length > 0 Then
				msg = "Due Date was updated to " & u.ToLocalDate(voucher("DueDate"), -1)
				f.LogEvent(userKey, "Vendor Invoice", voucherKey, ACTION_UPDATED, voucher("ProjectKey"), msg,
				voucher("InvoiceNumber"), voucher("VendorID"))
			End If
			If Not (originalDueDate = "1/1/0001 12:00:00 AM") And u.OverrideBlank(u.ToLocalDate(voucher("DueDate"), -1)).Length > 0 Then
				If Not (DateTime.Equals(u.OverrideBlank(u.ToLocalDate(originalDueDate, -1)), u.ToLocalDate(voucher("DueDate"), -1))) Then
					msg = "Due Date changed from " & u.ToLocalDate(originalDueDate, -1) & " to " & u.ToLocalDate(voucher("DueDate"), -1)
					f.LogEvent(userKey, "Vendor Invoice", voucherKey, ACTION_UPDATED, voucher("ProjectKey"), msg,
					voucher("InvoiceNumber"), voucher("VendorID"))
				End If
			End If
			' Runs after the header save and logging, even when no date changed.
			voucherUpdatedRTN(voucherKey)

			Return Me.setResponse()

		End Function

		''' <summary>
		''' Saves an existing detail line, then applies lineTaxes to the key the save returned. The
		''' keyMap pairs the client's VoucherDetailKey with the saved key so the client can match
		''' its row, and the same key is also returned as "key".
		''' </summary>
		Public Function updateDetail(ByVal request As ASObject) As ASObject

			If Not (initRequest(request)) Then
				Return response
			End If

			Dim lineItem As ASObject = parms("dataItem")
			Dim lineTaxes As Array = parms("lineTaxes")

			Dim detailKey As Long
			Dim parentKey As Long = u.OverrideBlank(lineItem("VoucherKey"), CLng(0), "")
			If checkAccess("tVoucher", parentKey, "purch_editvoucher") = False Then
				Return setResponseAccessDenied()
			End If

			' updateTaxes takes the key returned by updateLine rather than the client's value, so
			' the taxes attach to the line that was actually saved.
			detailKey = updateLine(lineItem)
			updateTaxes(detailKey, lineItem, lineTaxes)

			Dim mapList As New ArrayList
			mapList.Add(createMapItem(u.OverrideBlank(lineItem("VoucherDetailKey")), CStr(detailKey)))
			response("keyMap") = mapList.ToArray()

			response("key") = detailKey

			Return Me.setResponse()

		End Function

		''' <summary>
		''' Same flow as updateDetail, but creates the line through insertLine. The keyMap therefore
		''' maps the client's temporary VoucherDetailKey to the newly created key.
		''' </summary>
		Public Function insertDetail(ByVal request As ASObject) As ASObject

			If Not (initRequest(request)) Then
				Return response
			End If

			Dim lineItem As ASObject = parms("dataItem")
			Dim lineTaxes As Array = parms("lineTaxes")

			Dim detailKey As Long
			Dim parentKey As Long = u.OverrideBlank(lineItem("VoucherKey"), CLng(0), "")
			If checkAccess("tVoucher", parentKey, "purch_editvoucher") = False Then
				Return setResponseAccessDenied()
			End If

			detailKey = insertLine(lineItem)
			updateTaxes(detailKey, lineItem, lineTaxes)

			Dim mapList As New ArrayList
			mapList.Add(createMapItem(u.OverrideBlank(lineItem("VoucherDetailKey")), CStr(detailKey)))
			response("keyMap") = mapList.ToArray()

			response("key") = detailKey

			Return Me.setResponse()

		End Function

		''' <summary>
		''' Requires purch_editvoucher on the parent voucher named by VoucherKey, then removes the
		''' line given by VoucherDetailKey. Unlike the other write handlers, it sets no key in the
		''' response.
		''' </summary>
		Public Function deleteDetail(ByVal request As ASObject) As ASObject

			If Not (initRequest(request)) Then
				Return response
			End If

			Dim parentKey As Long = u.OverrideBlank(parms("VoucherKey"), CLng(0), "")
			If checkAccess("tVoucher", parentKey, "purch_editvoucher") = False Then
				Return setResponseAccessDenied()
			End If

			Dim detailKey As Long = u.OverrideBlank(parms("VoucherDetailKey"))
			deleteLine(detailKey)

			Return Me.setResponse()

		End Function

#End Region

	End Class

End Namespace
