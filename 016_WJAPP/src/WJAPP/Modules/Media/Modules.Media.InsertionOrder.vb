' Two remote-callable handlers on this partial class feed a client editor for insertion orders,
' which are purchase orders whose POKind is 1. getData loads an existing order by PurchaseOrderKey
' and collects its header, recipients, lines with custom fields, addresses, media, revision
' reasons, specifications, line taxes and attachments. getAddData builds an unsaved order object
' from company preferences and the default order type. Both call initRequest first and return its
' response when it fails, clear d's parameters before every query, and fill the shared data
' object. Both finish with the same pipe-separated lookup list loop before setResponse packages
' data.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Media

	Partial Public Class InsertionOrder
		Inherits RemoteObjectHandler
		Implements IValidation

		''' <summary>
		''' Returns the access-denied response unless the user holds at least one of the edit, view
		''' or edit-approved rights on this order. Orders of any kind other than 1 are also refused.
		''' </summary>
		Public Function getData(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True) Then
				Return response
			End If

			' A blank or missing PurchaseOrderKey becomes 0, and that 0 is what the access checks
			' and the stored procedures receive.
			Dim poKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")

			'check access rights
			If Not checkAccess("tPurchaseOrder", poKey, "media_editio") And Not checkAccess("tPurchaseOrder", poKey, "media_viewio") And Not checkAccess("tPurchaseOrder", poKey, "media_editio_approved") Then
				' The rights are joined with And, not AndAlso, so all three checkAccess calls run.
				' Denial happens only when every one of them fails.
				Return setResponseAccessDenied()
			End If

			Dim userPermissions = ""

			Dim clientSecurity = "media_editio,media_editio_approved,adminUserSettings,billingeditinvoice,gl_currencyrates,prjeditspecs,media_viewio,useActivities"
			Dim companyPreferences As String = "MultiCurrency,CurrencyID,RequireGLCompany,RequireItems,RequireTasks,RequireClasses,RequireOffice,RequireOfficeOnHeaders,RequireDepartment," _
					& "UseGLCompany,UseItems,UseTasks,UseClass,UseOffice,UseDepartment,UseApprovalComments,UseRejectComments," _
					& "RequireApprovalComments,RequireRejectComments,Customizations,IORequirePublications"
			companyPreferences &= ",IOClientLink,IOAllowChangesAfterClientInvoice,IOShowAdjustmentsAsSingleLine"
			' Package setup and WebDAV initialisation run only when loaded("loaded") is false, so
			' follow-up calls skip them. The "ioEdit" argument is passed here but not in
			' getAddData.
			If Not loaded("loaded") Then

				packageSetup(data, userPermissions, clientSecurity, companyPreferences, "ioEdit")

				WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
			End If

			d.RemoveParameters()
			Dim userDR As DataRow = d.ExecuteDataRow(CommandType.Text, "select POLimit, IOLimit, BCLimit from tUser (nolock) where UserKey = " & userKey)
			Dim poLimit As Double
			Dim ioLimit As Double
			Dim bcLimit As Double

			If d.Populated Then
				' If no user row comes back, the three spending limits stay at 0 and are still
				' added to data further down.
				poLimit = u.OverrideNull(userDR("POLimit"), 0, 2)
				ioLimit = u.OverrideNull(userDR("IOLimit"), 0, 2)
				bcLimit = u.OverrideNull(userDR("BCLimit"), 0, 2)
			End If

			Dim approvedByKey As Long = 0
			Dim GLCompanyKey As Long = 0
			Dim pokind As Integer = 0

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", poKey)
			' The result holds the order header in Tables(0) and the recipients in Tables(1).
			' Everything inside the If block depends on this call returning data.
			Dim ds As DataSet = d.ExecuteDataset("sptPurchaseOrderGet")

			If d.Populated Then

				' dt keeps the header table so later steps can read VendorKey and CompanyMediaKey
				' from its first row. dt is overwritten again in the lookup list loop.
				dt = ds.Tables(0)

				Dim masterDR As DataRow = ds.Tables(0).Rows(0)
				Dim purchaseOrder As New ASObject()
				purchaseOrder = u.getASObjectFromDataRow(masterDR)

				data.Add("purchaseOrder", purchaseOrder)

				' A blank POKind counts as 0 and is refused. The header is already in data by this
				' point, but the denied response is returned in place of setResponse.
				If u.OverrideBlank(purchaseOrder("POKind"), 0) <> 1 Then
					Return setResponseAccessDenied()
				End If

				' The history entry is written only for orders that pass the kind check, tagged
				' with the order number or "" when blank.
				f.logAppHistory(companyKey, userKey, "Media", "media.insertion.edit", poKey, u.OverrideBlank(purchaseOrder("PurchaseOrderNumber"), ""), "", "i-media", False, "")

				Dim cf As New CFManager()

				' Header custom fields load only when CustomFieldKey is positive. Line custom
				' fields below load for every row, with a null key passed as 0.
				If u.OverrideNull(data("purchaseOrder")("CustomFieldKey"), 0) > 0 Then
					data("purchaseOrder")("CF") = cf.loadCF(0, data("purchaseOrder")("CustomFieldKey"), 0, userKey)
				End If

				addTable(ds.Tables(1), "recipients")

				If dt.Rows.Count > 0 Then

					' These three values default to 0 when the header table has no rows. They are
					' handed on to getAllApprovers together with the order key.
					approvedByKey = u.OverrideNull(dt.Rows(0)("ApprovedByKey"), 0)
					GLCompanyKey = u.OverrideNull(dt.Rows(0)("GLCompanyKey"), 0)
					pokind = u.OverrideNull(dt.Rows(0)("POKind"), 0)

				End If

				getAllApprovers(approvedByKey, pokind, poKey, GLCompanyKey)

				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderKey", poKey)
				Dim lineDT As DataTable = d.ExecuteDataTable("sptPurchaseOrderDetailGetList")

				Dim lineAL As New ArrayList

				' Each detail row becomes its own ASObject carrying a "CF" entry. For example,
				' three detail rows give a three-element "lines" array.
				For Each dr As DataRow In lineDT.Rows
					Dim lineAS As New ASObject
					lineAS = u.getASObjectFromDataRow(dr)
					lineAS("CF") = cf.loadCF(0, u.OverrideNull(dr("CustomFieldKey"), 0), 0, userKey)
					lineAL.Add(lineAS)
				Next

				data("lines") = lineAL.ToArray

				' Reload the addresses
				d.RemoveParameters()
				' Active addresses for the user's company. The vendor query below reuses the same
				' procedure, passing the order's VendorKey as @CompanyKey, with blank sent as 0.
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@Entity", DBNull.Value)
				d.AddParameter("@EntityKey", DBNull.Value)
				d.AddParameter("@Active", 1)
				d.AddParameter("@AddressKey", DBNull.Value)
				addTable(d.ExecuteDataTable("sptAddressGetList"), "addresses")

				' Reload the vendor addresses
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", u.OverrideBlank(dt.Rows(0)("VendorKey"), 0, ""))
				d.AddParameter("@Entity", DBNull.Value)
				d.AddParameter("@EntityKey", DBNull.Value)
				d.AddParameter("@Active", 1)
				d.AddParameter("@AddressKey", DBNull.Value)
				addTable(d.ExecuteDataTable("sptAddressGetList"), "vendorAddresses")

				' get the companyMedia
				d.RemoveParameters()
				' A blank CompanyMediaKey is sent as 0.
				d.AddParameter("@CompanyMediaKey", u.OverrideBlank(dt.Rows(0)("CompanyMediaKey"), 0, ""))
				data("companyMedia") = d.ExecuteASObject("sptCompanyMediaGet")

				' get the revisions
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@Active", 1)
				addTable(d.ExecuteDataTable("sptMediaRevisionReasonGetList"), "revisionReasons")

				' get the specifications
				d.RemoveParameters()
				d.AddParameter("@EntityKey", poKey)
				' Specification sheets are linked under the entity name "IO" and the order key.
				d.AddParameter("@Entity", "IO")
				addTable(d.ExecuteDataTable("sptSpecSheetLinkGetList"), "specifications")

				'Load Line Taxes
				d.RemoveParameters()
				d.AddParameter("@PurchaseOrderKey", poKey)
				Dim lineTaxes As DataTable = d.ExecuteDataTable("sptPurchaseOrderDetailTaxGetPOList")
				addTable(lineTaxes, "linetaxes")

				d.RemoveParameters()
				d.AddParameter("@AssociatedEntity", "tPurchaseOrder")
				d.AddParameter("@EntityKey", poKey)
				addTable(d.ExecuteDataTable("sptAttachmentGetEntityList"), "attachments")

			End If

			' These lookups run whether or not the order was found, so the editor still gets order
			' types, detail field sets and date labels.
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@Active", 1)
			addTable(d.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "poTypes")

			d.RemoveParameters()
			d.AddParameter("@OwnerEntityKey", companyKey)
			d.AddParameter("@AssociatedEntity", "PO_Detail")
			d.AddParameter("@Active", 1)
			addTable(d.ExecuteDataTable("spCF_tFieldSetGetList"), "poDetailTypes")

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			addTable(d.ExecuteDataTable("sptStringCompanyGetList"), "mediaDateLabels")

			data.Add("POLimit", poLimit)
			data.Add("IOLimit", ioLimit)
			data.Add("BCLimit", bcLimit)
			data.Add("lists", New ASObject)

			Dim lists(-1) As String
			' The client names the lists it needs, joined by "|". For
			' "tCurrencyCompany|tGLCompany" the loop runs twice, each time sending that list's
			' CheckTime_<name> value, or a DB value for blank, to spInitLoad.
			lists = parms("lists").ToString.Split("|")
			For i As Integer = 0 To lists.Length - 1

				Dim list As String = lists(i)

				d.RemoveParameters()
				d.AddParameter("@List", list)
				d.AddParameter("@CheckTime", u.DBValue(u.OverrideBlank(parms("CheckTime_" & lists(i)))))
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@UserKey", userKey)
				dt = d.ExecuteDataTable("spInitLoad")

				' A list is added only when spInitLoad returns data. The currency list is reshaped
				' into a lookup list with Description as label and CurrencyID as value, while
				' other lists go out as raw tables.
				If d.Populated Then
					If list = "tCurrencyCompany" Then
						data("lists").Add(list, WJAPP.Framework.LookupUtils.packageLookupList(dt, "Description", "CurrencyID", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank"))
					Else
						data("lists").Add(list, dt)
					End If
				End If
			Next
			Return setResponse()
		End Function

		''' <summary>
		''' Builds defaults for an order that does not exist yet. Only the media_editio right is
		''' checked, and no order key is read.
		''' </summary>
		Public Function getAddData(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True) Then
				Return response
			End If

			If Not hasRight("media_editio") Then
				Return setResponseAccessDenied()
			End If

			Dim userPermissions As String = ""

			Dim clientSecurity As String = "media_editio,adminUserSettings,billingeditinvoice,gl_currencyrates,prjeditspecs"
			Dim companyPreferences As String = "MultiCurrency,CurrencyID,RequireGLCompany,RequireItems,RequireTasks,RequireClasses,RequireOffice,RequireDepartment," _
					& "UseGLCompany,UseItems,UseTasks,UseClass,UseOffice,UseDepartment,IOClientLink,IOPrintClientOnOrder,POApproverLowerLimit,IORequirePublications"
			' Unlike getData, this setup passes no "ioEdit" argument and does not initialise
			' WebDAV.
			If Not loaded("loaded") Then
				packageSetup(data, userPermissions, clientSecurity, companyPreferences)
			End If

			Dim orderedBy As String = ""

			d.RemoveParameters()
			Dim userDR As DataRow = d.ExecuteDataRow(CommandType.Text, "select POLimit, IOLimit, BCLimit, FirstName, LastName from tUser (nolock) where UserKey = " & userKey)
			Dim poLimit As Double
			Dim ioLimit As Double
			Dim bcLimit As Double

			If d.Populated Then
				poLimit = u.OverrideNull(userDR("POLimit"), 0, 2)
				ioLimit = u.OverrideNull(userDR("IOLimit"), 0, 2)
				bcLimit = u.OverrideNull(userDR("BCLimit"), 0, 2)
				' OrderedBy is "FirstName LastName", with a null part replaced by "". A user with
				' neither name gives a single space.
				orderedBy = u.OverrideNull(userDR("FirstName"), "") & " " & u.OverrideNull(userDR("LastName"), "")
			End If

			Dim poPreferences As DataRow = f.GetPreferenceRow(companyKey)
			Dim sql As String = ""

			Dim purchaseOrder As New ASObject()
			' These defaults apply when no preference row exists. When one does, the preference
			' values below overwrite them, and a null IOApprover falls back to the current user.
			purchaseOrder("POKind") = 1
			purchaseOrder("OrderDisplayMode") = 1
			purchaseOrder("ApprovedByKey") = userKey

			If poPreferences IsNot Nothing Then
				purchaseOrder("PurchaseOrderTypeKey") = u.OverrideNull(poPreferences("DefaultPrintPOType"), 0)
				purchaseOrder("HeaderTextKey") = u.OverrideNull(poPreferences("IOHeaderStandardTextKey"), 0)
				purchaseOrder("FooterTextKey") = u.OverrideNull(poPreferences("IOFooterStandardTextKey"), 0)
				purchaseOrder("OrderDisplayMode") = u.OverrideNull(poPreferences("IOOrderDisplayMode"), 1)
				purchaseOrder("ApprovedByKey") = u.OverrideNull(poPreferences("IOApprover"), userKey)

				' A default GL company is set only when its key is positive and UseGLCompany is 1.
				' Its ID and name are then looked up so the client can display them.
				If u.OverrideNull(poPreferences("DefaultGLCompanyKey"), 0) > 0 And u.OverrideNull(poPreferences("UseGLCompany"), 0) = 1 Then

					purchaseOrder("GLCompanyKey") = u.OverrideNull(poPreferences("DefaultGLCompanyKey"), 0)

					If u.OverrideNull(poPreferences("DefaultGLCompanyKey"), 0) > 0 Then
						Dim glDR As DataRow = f.GetGLCompanyRow(u.OverrideNull(poPreferences("DefaultGLCompanyKey"), 0))

						If glDR IsNot Nothing Then
							purchaseOrder("GLCompanyID") = u.OverrideNull(glDR("GLCompanyID"), "")
							purchaseOrder("GLCompanyName") = u.OverrideNull(glDR("GLCompanyName"), "")
						End If
					End If

				End If
			End If

			Dim headerFieldSetKey As Long
			Dim detailFieldSetKey As Long
			Dim fieldSetName As String = ""
			Dim detailFieldSetName As String = ""

			' The default order type decides the header and detail field sets. When the type has
			' no row, the keys stay 0 and the names stay "".
			If u.OverrideBlank(purchaseOrder("PurchaseOrderTypeKey"), 0) > 0 Then

				sql = "select pot.*, fs.FieldSetName from tPurchaseOrderType pot (nolock) left outer join tFieldSet fs (nolock) on pot.DetailFieldSetKey = fs.FieldSetKey "
				sql &= " where pot.PurchaseOrderTypeKey  = " & u.SQLKey(purchaseOrder("PurchaseOrderTypeKey"))

				Dim masterDR As DataRow = d.ExecuteDataRow(CommandType.Text, sql)

				If d.Populated Then
					headerFieldSetKey = u.OverrideNull(masterDR("HeaderFieldSetKey"), 0)
					detailFieldSetKey = u.OverrideNull(masterDR("DetailFieldSetKey"), 0)
					fieldSetName = u.OverrideNull(masterDR("PurchaseOrderTypeName"), "")
					detailFieldSetName = u.OverrideNull(masterDR("FieldSetName"), "")

					' The type's standard text wins when positive, otherwise the preference value
					' is kept. For example, StandardHeaderTextKey 0 with IOHeaderStandardTextKey
					' 12 gives HeaderTextKey 12.
					purchaseOrder("HeaderTextKey") = IIf((u.OverrideNull(masterDR("StandardHeaderTextKey"), 0) > 0), u.OverrideNull(masterDR("StandardHeaderTextKey"), 0), (u.OverrideBlank(purchaseOrder("HeaderTextKey"), 0, "")))
					purchaseOrder("FooterTextKey") = IIf((u.OverrideNull(masterDR("StandardFooterTextKey"), 0) > 0), u.OverrideNull(masterDR("StandardFooterTextKey"), 0), (u.OverrideBlank(purchaseOrder("FooterTextKey"), 0, "")))

				End If

			Else
				' No default type, or a type key of 0 or less, stores 0 explicitly so the client
				' always receives the field.
				purchaseOrder("PurchaseOrderTypeKey") = 0
			End If

			purchaseOrder("HeaderFieldSetKey") = headerFieldSetKey
			purchaseOrder("DetailFieldSetKey") = detailFieldSetKey
			purchaseOrder("PurchaseOrderTypeName") = fieldSetName
			purchaseOrder("DetailFieldSetName") = detailFieldSetName
			' New orders start dated and due today, in the default currency at an exchange rate of
			' 1 for both currency pairs.
			purchaseOrder("PODate") = Today
			purchaseOrder("DueDate") = Today
			purchaseOrder("CreatedByKey") = userKey
			purchaseOrder("LastUpdateBy") = userKey
			purchaseOrder("OrderedBy") = orderedBy
			purchaseOrder("SalesTaxKey") = 0
			purchaseOrder("SalesTax2Key") = 0
			purchaseOrder("CurrencyID") = ""
			purchaseOrder("ExchangeRate") = 1
			purchaseOrder("PCurrencyID") = ""
			purchaseOrder("PExchangeRate") = 1
			purchaseOrder("BillAt") = 0
			purchaseOrder("PrintOption") = 1

			Dim cf As New CFManager()

			' Header custom fields load from the type's field set definition, not from a saved
			' custom field key as in getData, and only when that field set key is positive.
			If headerFieldSetKey > 0 Then
				purchaseOrder("CF") = cf.loadCF(headerFieldSetKey, 0, 1, userKey)
			End If

			data.Add("purchaseOrder", purchaseOrder)

			' Same order type and detail field set lookups as getData, but mediaDateLabels are not
			' loaded here.
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@Active", 1)
			addTable(d.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "poTypes")

			d.RemoveParameters()
			d.AddParameter("@OwnerEntityKey", companyKey)
			d.AddParameter("@AssociatedEntity", "PO_Detail")
			d.AddParameter("@Active", 1)
			addTable(d.ExecuteDataTable("spCF_tFieldSetGetList"), "poDetailTypes")

			data.Add("POLimit", poLimit)
			data.Add("IOLimit", ioLimit)
			data.Add("BCLimit", bcLimit)

			data.Add("lists", New ASObject)

			' Same pipe-separated lookup list loop as getData, with the same special handling for
			' the currency list.
			Dim lists(-1) As String
			lists = parms("lists").ToString.Split("|")
			For i As Integer = 0 To lists.Length - 1

				Dim list As String = lists(i)

				d.RemoveParameters()
				d.AddParameter("@List", list)
				d.AddParameter("@CheckTime", u.DBValue(u.OverrideBlank(parms("CheckTime_" & lists(i)))))
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@UserKey", userKey)
				dt = d.ExecuteDataTable("spInitLoad")

				If d.Populated Then
					If list = "tCurrencyCompany" Then
						data("lists").Add(list, WJAPP.Framework.LookupUtils.packageLookupList(dt, "Description", "CurrencyID", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank"))
					Else
						data("lists").Add(list, dt)
					End If
				End If

			Next
			Return setResponse()

		End Function

	End Class

End Namespace
