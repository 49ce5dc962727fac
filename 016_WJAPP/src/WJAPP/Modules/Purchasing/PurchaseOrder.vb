' Gathers everything an edit screen needs for one purchase order and returns it in a single
' response object. getData first sets up the request and checks that the caller may view the
' order. It then reads the user's spending limits and, when the order row exists, adds its header,
' custom fields, recipients, approvers, lines, addresses, specifications, line taxes and
' attachments. PO types, detail field sets and the requested lookup lists are added whether or not
' the order was found. Every query reuses the shared command object d, so its parameters are
' cleared before each new call.
Imports System.Web
Imports WJAPP.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework.LookupUtils

Namespace WJAPP.Modules.Purchasing

	Partial Public Class PurchaseOrder
		Inherits GALTEVIO.Framework.RemoteObjectHandler
		Implements GALTEVIO.Framework.IValidation

		Public Function getData(ByVal request As ASObject) As ASObject

			' When initRequest fails, the response it prepared is returned unchanged and nothing
			' else runs.
			If Not initRequest(request, True, False) Then Return response

			' A blank or missing key becomes 0, and that 0 is what checkAccess and every later
			' query receive.
			Dim purchaseOrderKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0L, "")
			If Not checkAccess("tPurchaseOrder", purchaseOrderKey, "purch_viewpo", True, False, False, "") Then Return setResponseAccessDenied()

			Dim includes As String = ""
			' These comma-separated task and setting names are only used by packageSetup, so they
			' take effect on the first load alone.
			Dim tasks As String = "purch_editpo,purch_deletepo,purch_editpo_approved,purch_viewpo,adminUserSettings,accteditanytime,billingeditinvoice,gl_currencyrates,prjeditspecs,prjeditestimate,useActivities"
			Dim settings As String = "MultiCurrency,CurrencyID,RequireGLCompany,RequireItems,RequireTasks,RequireClasses,RequireOffice,RequireOfficeOnHeaders,RequireDepartment,UseGLCompany,UseItems,UseTasks,UseClass,UseOffice,UseDepartment,Customizations,POApproverLowerLimit,UseApprovalComments,UseRejectComments,RequireApprovalComments,RequireRejectComments"

			' Package setup and WebDAV initialisation are skipped once the client sends the loaded
			' flag, so follow-up calls only refresh data.
			If Not loaded("loaded") Then
				packageSetup(data, includes, tasks, settings, "poEdit", "")
				' Check for webdav, since a lot depends on query string params
				GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data, 0L)
			End If

			' All three limits stay 0 when the user row is missing or a column is null.
			Dim poLimit As Double = 0, invoiceOrderLimit As Double = 0, billCreditLimit As Double = 0

			d.RemoveParameters(False)
			d.AddParameter("@userKey", userKey, 0, 0)
			Dim rowUser As DataRow = d.ExecuteDataRow(CommandType.Text, "select POLimit, IOLimit, BCLimit from tUser (nolock) where UserKey = @userKey")
			If d.Populated Then
				poLimit = u.OverrideNull(rowUser.Item("POLimit"), 0.0, 2)
				invoiceOrderLimit = u.OverrideNull(rowUser.Item("IOLimit"), 0.0, 2)
				billCreditLimit = u.OverrideNull(rowUser.Item("BCLimit"), 0.0, 2)
			End If

			Dim row As DataRow, ds As DataSet
			Dim approvedByKey As Long = 0, glCompanyKey As Long = 0
			Dim poKind As Integer = 0

			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
			ds = d.ExecuteDataset("sptPurchaseOrderGet")
			' With no order row, every order-specific entry is left out of data, but the type
			' lists, limits and lookup lists below are still returned.
			If d.Populated Then
				dt = ds.Tables(0)
				row = ds.Tables(0).Rows(0)
				Dim item As New ASObject
				item = u.getASObjectFromDataRow(row, False)
				data.Add("purchaseOrder", item)

				' Only kind 0 orders are served by this method. Any other kind is denied even
				' though the access check passed and the header was already added to data.
				If u.OverrideBlank(item.Item("POKind"), 0L, "") <> 0 Then
					Return setResponseAccessDenied()
				End If

				f.logAppHistory(companyKey, userKey, "Purchasing", "purchasing.purchaseorders.edit", purchaseOrderKey, u.OverrideBlank(item.Item("PurchaseOrderNumber"), ""), "", "i-purchasing", False, "")

				Dim CF As New GALTEVIO.Framework.CFManager
				' Custom fields come from the order's own field set when it has one, else from the
				' header field set of its PO type, else none are attached.
				If u.OverrideNull(data("purchaseOrder")("CustomFieldKey"), 0L) > 0 Then
					data("purchaseOrder")("CF") = CF.loadCF(0L, data("purchaseOrder")("CustomFieldKey"), False, userKey, "", False, 0L)
				ElseIf u.OverrideNull(item.Item("PurchaseOrderTypeKey"), 0L) > 0 Then
					d.RemoveParameters(False)
					d.AddParameter("@PurchaseOrderTypeKey", u.OverrideNull(item.Item("PurchaseOrderTypeKey"), 0L), 0, 0)
					row = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
					data("purchaseOrder")("CF") = CF.loadCF(u.OverrideNull(row.Item("HeaderFieldsetKey"), 0L), 0L, False, userKey, "", False, 0L)
				End If

				addTable(ds.Tables(1), "recipients", "")

				If dt.Rows.Count > 0 Then
					approvedByKey = u.OverrideNull(dt.Rows(0).Item("ApprovedByKey"), 0L)
					glCompanyKey = u.OverrideNull(dt.Rows(0).Item("GLCompanyKey"), 0L)
					poKind = u.OverrideNull(dt.Rows(0).Item("POKind"), 0L)
				End If

				' The approver lookup gets the first row's approver, kind and GL company, which
				' stay 0 if the table is empty.
				getAllApprovers(approvedByKey, poKind, purchaseOrderKey, glCompanyKey)

				' PO Lines
				d.RemoveParameters(False)
				d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
				Dim linesDt As DataTable = d.ExecuteDataTable("sptPurchaseOrderDetailGetList")

				Dim lines As New ArrayList
				For Each row In linesDt.Rows
					Dim ASO As New ASObject
					ASO = u.getASObjectFromDataRow(row, False)
					' Each line loads its own field set by its CustomFieldKey, and a null key is
					' passed as 0.
					ASO("CF") = CF.loadCF(0L, u.OverrideNull(row.Item("CustomFieldKey"), 0L), False, userKey, "", False, 0L)
					lines.Add(ASO)
				Next
				data("lines") = lines.ToArray

				' Get Default Company/Employee address information if we have a company key...
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@Entity", DBNull.Value, 0, 0)
				d.AddParameter("@EntityKey", DBNull.Value, 0, 0)
				d.AddParameter("@Active", 1L, 0, 0)
				d.AddParameter("@AddressKey", DBNull.Value, 0, 0)
				addTable(d.ExecuteDataTable("sptAddressGetList"), "addresses", "")

				' Now add vendor addresses
				d.RemoveParameters(False)
				' The same address procedure is reused with the order's vendor key in the company
				' slot, so vendor addresses are kept separate from the company's own.
				d.AddParameter("@CompanyKey", u.OverrideBlank(dt.Rows(0).Item("VendorKey"), 0L, ""), 0, 0)
				d.AddParameter("@Entity", DBNull.Value, 0, 0)
				d.AddParameter("@EntityKey", DBNull.Value, 0, 0)
				d.AddParameter("@Active", 1L, 0, 0)
				d.AddParameter("@AddressKey", DBNull.Value, 0, 0)
				addTable(d.ExecuteDataTable("sptAddressGetList"), "vendorAddresses", "")

				' Also get Revision History Reasons
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@Active", 1L, 0, 0)
				addTable(d.ExecuteDataTable("sptMediaRevisionReasonGetList"), "revisionReasons", "")

				' Also get any specifications linked to the purchase order
				d.RemoveParameters(False)
				d.AddParameter("@EntityKey", purchaseOrderKey, 0, 0)
				' The spec link entity name depends on the order kind, so the kind must be read
				' from the header first.
				d.AddParameter("@Entity", getOrderSpecEntity(poKind), 0, 0)
				addTable(d.ExecuteDataTable("sptSpecSheetLinkGetList"), "specifications", "")

				' Lines Tax Record
				d.RemoveParameters(False)
				d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
				Dim lineTaxesdt As DataTable = d.ExecuteDataTable("sptPurchaseOrderDetailTaxGetPOList")
				addTable(lineTaxesdt, "linetaxes", "")

				' Also get any Attachments linked to the item
				d.RemoveParameters(False)
				d.AddParameter("@AssociatedEntity", "tPurchaseOrder", 0, 0)
				d.AddParameter("@EntityKey", purchaseOrderKey, 0, 0)
				addTable(d.ExecuteDataTable("sptAttachmentGetEntityList"), "attachments", "")

			End If

			' PO Types List
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			addTable(d.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "poTypes", "")

			' Also get PO Detail Custom Field types
			d.RemoveParameters(False)
			d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
			d.AddParameter("@AssociatedEntity", "PO_Detail", 0, 0)
			d.AddParameter("@Active", 1L, 0, 0)
			addTable(d.ExecuteDataTable("spCF_tFieldSetGetList"), "poDetailTypes", "")

			' The limits are added even when the order was not found, using the defaults set
			' above.
			data.Add("POLimit", poLimit)
			data.Add("IOLimit", invoiceOrderLimit)
			data.Add("BCLimit", billCreditLimit)

			data.Add("lists", New ASObject)

			' The pipe-separated list parameter drives one spInitLoad call per name. For example,
			' "tCurrencyCompany|X" makes two calls, each passing its own CheckTime_ value.
			Dim lists As String() = parms("lists").ToString.Split("|"c)

			For i As Int32 = 0 To lists.Length - 1
				d.RemoveParameters(False)
				d.AddParameter("@List", lists(i), 0, 0)
				d.AddParameter("@CheckTime", u.DBValue(u.OverrideBlank(parms("CheckTime_" & lists(i)))), 0, 0)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@UserKey", userKey, 0, 0)
				' dt is reused here, so the order header table is no longer reachable through it
				' after this loop.
				dt = d.ExecuteDataTable("spInitLoad")
				' A list that returns no rows is left out of data("lists") entirely instead of
				' being sent empty.
				If d.Populated Then
					' Only the currency list is repackaged as a lookup keyed by CurrencyID with
					' Description text, while other lists are sent as raw tables.
					If lists(i) = "tCurrencyCompany" Then
						data("lists").Add(lists(i), packageLookupList(dt, "Description", "CurrencyID", "", "", "", False, False, 0L, "All", "", "", False, 0L, "Is Blank"))
					Else
						data("lists").Add(lists(i), dt)
					End If
				End If
			Next

			Return setResponse()

		End Function

	End Class

End Namespace
