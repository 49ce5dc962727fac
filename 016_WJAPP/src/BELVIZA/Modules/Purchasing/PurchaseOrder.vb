' Serves the purchase order screen; each public method runs initRequest, checks access, queries
' through d and fills data before setResponse packages the reply. getAddData builds an unsaved
' order whose defaults come from the user's limits, the company preference row and the default
' purchase order type. It also returns lookup lists, one default detail line and recent orders.
' getHeaderData loads a stored order and its custom fields. checkDuplicatePONumber tells whether
' another order already uses a number. d's parameters are cleared before each query so that each
' query sees only the parameters added for it.
Imports System.Collections.Generic

Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Constants
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpContext

Namespace WJAPP.Modules.Purchasing
	Partial Public Class PurchaseOrder
		Inherits RemoteObjectHandler
		Implements IValidation

		''' <summary>
		''' Needs the purch_editpo right. The order it returns is never saved here: it sets POKind
		''' 0, dates of today and the current user as creator, updater and approver, and it fills in
		''' any text, type and GL company defaults it finds.
		''' </summary>
		Public Function getAddData(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response

			' Access control
			If Not hasRight("purch_editpo", True) Then Return setResponseAccessDenied()

			Dim requiredRights As String = ""
			Dim requiredLimits As String = "purch_editpo,adminUserSettings,accteditanytime,billingeditinvoice,gl_currencyrates,prjeditspecs,addCompanies,cm_editacctinfo"
			Dim requiredPrefs As String = "MultiCurrency,CurrencyID,RequireGLCompany,RequireItems,RequireTasks,RequireClasses,RequireOffice,RequireDepartment"
			requiredPrefs &= ",UseGLCompany,UseItems,UseTasks,UseClass,UseOffice,UseDepartment,Customizations,POApproverLowerLimit"

			' The setup of rights, limits and preferences is packaged only while loaded("loaded")
			' is false.
			If Not loaded("loaded") Then
				packageSetup(data, requiredRights, requiredLimits, requiredPrefs, "", "")
			End If

			Dim orderedBy As String = ""
			d.RemoveParameters(False)

			Dim sql As String = "select POLimit, IOLimit, BCLimit, FirstName, LastName from tUser (nolock) where UserKey = " & userKey
			Dim userRow As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
			Dim poLimit As Double
			Dim ioLimit As Double
			Dim bcLimit As Double
			' With no user row, the three limits stay 0 and orderedBy stays empty.
			If d.Populated Then
				poLimit = u.OverrideNull(userRow("POLimit"), 0.0, 2)
				ioLimit = u.OverrideNull(userRow("IOLimit"), 0.0, 2)
				bcLimit = u.OverrideNull(userRow("BCLimit"), 0.0, 2)
				orderedBy = u.OverrideNull(userRow("FirstName"), "") & " " & u.OverrideNull(userRow("LastName"), "")
			End If

			Dim preferenceRow As DataRow = f.GetPreferenceRow(companyKey)

			' A blank recentPOKeys becomes "0" before it is passed to getRecentPOList.
			Dim recentpos As String = u.OverrideBlank(parms("recentPOKeys"), "0")

			Dim poObject As New ASObject()
			poObject("POKind") = 0

			If preferenceRow IsNot Nothing Then
				poObject("HeaderTextKey") = u.OverrideNull(preferenceRow("POHeaderStandardTextKey"), 0)
				poObject("FooterTextKey") = u.OverrideNull(preferenceRow("POFooterStandardTextKey"), 0)
				poObject("PurchaseOrderTypeKey") = u.OverrideNull(preferenceRow("DefaultPOType"), 0)
				' Both conditions must hold. For example, DefaultGLCompanyKey 7 with UseGLCompany
				' 0 leaves no GL company on the order.
				If u.OverrideNull(preferenceRow("DefaultGLCompanyKey"), 0) > 0 And u.OverrideNull(preferenceRow("UseGLCompany"), 0) = 1 Then
					poObject("GLCompanyKey") = u.OverrideNull(preferenceRow("DefaultGLCompanyKey"), 0)
					If u.OverrideNull(preferenceRow("DefaultGLCompanyKey"), 0) > 0 Then
						Dim glcrow As DataRow = f.GetGLCompanyRow(u.OverrideNull(preferenceRow("DefaultGLCompanyKey"), 0))
						If glcrow IsNot Nothing Then
							poObject("GLCompanyID") = u.OverrideNull(glcrow("GLCompanyID"), "")
							poObject("GLCompanyName") = u.OverrideNull(glcrow("GLCompanyName"), "")
						End If
					End If
				End If
			End If

			Dim headerFieldSetKey As Long = 0
			Dim detailFieldSetKey As Long = 0
			Dim purchaseOrderTypeName As String = ""
			Dim detailFieldSetName As String = ""

			Dim sqlquery As String = ""

			d.RemoveParameters(False)
			d.AddParameter("@purchaseOrderTypeKey", u.OverrideBlank(poObject("PurchaseOrderTypeKey")), 0, 0)
			' The type is looked up only for a positive key. Otherwise the key is forced to 0,
			' both field set keys stay 0 and no custom fields are loaded below.
			If u.OverrideBlank(poObject("PurchaseOrderTypeKey"), 0, "") > 0 Then
				sqlquery = "select pot.*, fs.FieldSetName from tPurchaseOrderType pot (nolock) left outer join tFieldSet fs (nolock) on pot.DetailFieldSetKey = fs.FieldSetKey "
				sqlquery &= " where pot.PurchaseOrderTypeKey  = @purchaseOrderTypeKey"
				Dim typerow As DataRow = d.ExecuteDataRow(CommandType.Text, sqlquery)
				If d.Populated Then
					headerFieldSetKey = u.OverrideNull(typerow("HeaderFieldSetKey"), 0)
					detailFieldSetKey = u.OverrideNull(typerow("DetailFieldSetKey"), 0)
					purchaseOrderTypeName = u.OverrideNull(typerow("PurchaseOrderTypeName"), "")
					detailFieldSetName = u.OverrideNull(typerow("FieldSetName"), "")
					' A positive text key on the type overrides the preference. With a preference
					' header key of 5, a type StandardHeaderTextKey of 12 gives 12, and a type
					' value of 0 keeps 5.
					poObject("HeaderTextKey") = IIf(u.OverrideNull(typerow("StandardHeaderTextKey"), 0) > 0, u.OverrideNull(typerow("StandardHeaderTextKey"), 0), u.OverrideBlank(poObject("HeaderTextKey"), 0, ""))
					poObject("FooterTextKey") = IIf(u.OverrideNull(typerow("StandardFooterTextKey"), 0) > 0, u.OverrideNull(typerow("StandardFooterTextKey"), 0), u.OverrideBlank(poObject("FooterTextKey"), 0, ""))
				End If
			Else
				poObject("PurchaseOrderTypeKey") = 0
			End If

			poObject("HeaderFieldSetKey") = headerFieldSetKey
			poObject("DetailFieldSetKey") = detailFieldSetKey
			poObject("PurchaseOrderTypeName") = purchaseOrderTypeName
			poObject("DetailFieldSetName") = detailFieldSetName

			poObject("PODate") = Today
			poObject("DueDate") = Today

			poObject("CreatedByKey") = userKey
			poObject("LastUpdateBy") = userKey
			poObject("OrderedBy") = orderedBy
			poObject("ApprovedByKey") = userKey

			poObject("BillAt") = 0
			poObject("SalesTaxKey") = 0
			poObject("SalesTax2Key") = 0
			poObject("CurrencyID") = ""
			poObject("ExchangeRate") = 1
			poObject("PCurrencyID") = ""
			poObject("PExchangeRate") = 1
			poObject("Quantity") = 1
			poObject("Taxable") = 0
			poObject("Taxable2") = 0
			poObject("LineNumber") = 1

			Dim cfmgr As New CFManager
			' Header and detail custom fields are loaded only for positive field set keys, through
			' the same CFManager that the default line uses.
			If headerFieldSetKey > 0 Then poObject("CF") = cfmgr.loadCF(headerFieldSetKey, 0, True, userKey, "", False, 0)
			If detailFieldSetKey > 0 Then poObject("CF_Detail") = cfmgr.loadCF(detailFieldSetKey, 0, True, userKey, "", False, 0)


			data.Add("purchaseOrder", poObject)

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@Active", 1, 0, 0)
			' Only the company's active purchase order types are returned, under the name poTypes.
			addTable(d.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "poTypes", "")

			d.RemoveParameters(False)
			d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
			d.AddParameter("@AssociatedEntity", "PO_Detail", 0, 0)
			d.AddParameter("@Active", 1, 0, 0)
			' Lists the company's active field sets associated with PO_Detail, for choosing the
			' detail form.
			addTable(d.ExecuteDataTable("spCF_tFieldSetGetList"), "poDetailTypes", "")


			data.Add("POLimit", poLimit)
			data.Add("IOLimit", ioLimit)
			data.Add("BCLimit", bcLimit)
			data.Add("lists", New ASObject)
			' lists is pipe-separated. For example, "tCurrencyCompany|tOffice" runs spInitLoad
			' twice, each run with its own CheckTime_<name> value. A list that returns no rows is
			' left out of data("lists").
			Dim lists As String() = parms("lists").ToString.Split("|"c)
			For i As Integer = 0 To lists.Length - 1
				Dim list As String = lists(i)
				d.RemoveParameters(False)
				d.AddParameter("@List", list, 0, 0)
				d.AddParameter("@CheckTime", u.DBValue(u.OverrideBlank(parms("CheckTime_" & lists(i)))), 0, 0)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@UserKey", userKey, 0, 0)
				dt = d.ExecuteDataTable("spInitLoad")
				If d.Populated Then
					' The currency list is reshaped into a lookup keyed by CurrencyID and shown by
					' Description, with an "All" entry and an "Is Blank" entry. Every other list
					' is returned as its raw table.
					If lists(i) = "tCurrencyCompany" Then
						data("lists").Add(lists(i), WJAPP.Framework.LookupUtils.packageLookupList(dt, "Description", "CurrencyID", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank"))
					Else
						data("lists").Add(lists(i), dt)
					End If
				End If
			Next

			' The order starts with exactly one line, which carries the detail field set name and,
			' when a detail field set exists, its custom fields.
			Dim lines As New ArrayList
			' detail line items are all on the same form but we put in ability to create multiple lines
			Dim defaultLine As New ASObject()
			defaultLine("FieldSetName") = detailFieldSetName
			If detailFieldSetKey > 0 Then defaultLine("CF") = cfmgr.loadCF(detailFieldSetKey, 0, True, userKey, "", False, 0)

			lines.Add(defaultLine)

			data("lines") = lines.ToArray

			data("recentpos") = getRecentPOList(recentpos)

			Return setResponse()
		End Function

		Public Function getHeaderData(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response
			' A missing key becomes 0 before the access check runs.
			Dim purchaseOrderKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
			If Not checkAccess("tPurchaseOrder", purchaseOrderKey, "", True, False, False, "") Then Return setResponseAccessDenied()

			d.RemoveParameters(False)
			d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
			Dim ds As DataSet = d.ExecuteDataset("sptPurchaseOrderGet")
			If d.Populated Then
				dt = ds.Tables(0)
				' Only the first row of the first table is used. If the procedure returns nothing,
				' no purchaseOrder entry is added.
				Dim row As DataRow = ds.Tables(0).Rows(0)
				Dim poObject As New ASObject
				poObject = u.getASObjectFromDataRow(row, False)
				data.Add("purchaseOrder", poObject)

				Dim cfmgr As New CFManager
				' Custom fields are loaded by the order's own CustomFieldKey with a field set key
				' of 0, unlike getAddData, which loads them by field set.
				If u.OverrideNull(data("purchaseOrder")("CustomFieldKey"), 0) > 0 Then
					data("purchaseOrder")("CF") = cfmgr.loadCF(0, data("purchaseOrder")("CustomFieldKey"), False, userKey, "", False, 0)
				End If
			End If

			Return setResponse()
		End Function

		Public Function checkDuplicatePONumber(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response

			' An unsaved order passes 0 as its key, so any stored order with the same number in
			' the same company and kind counts as a duplicate.
			Dim purchaseOrderKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
			Dim poNumber As String = u.OverrideBlank(parms("PurchaseOrderNumber"), "")
			Dim poKind As Integer = u.OverrideBlank(parms("POKind"), 0, "")
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@POKind", poKind, 0, 0)
			d.AddParameter("@PurchaseOrderNumber", poNumber, 0, 0)
			d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
			' if any different records, it exists already
			d.ExecuteDataRow(CommandType.Text, "SELECT 1 AS Found FROM tPurchaseOrder (NOLOCK) WHERE CompanyKey = @CompanyKey AND POKind = @POKind AND PurchaseOrderNumber = @PurchaseOrderNumber AND PurchaseOrderKey <> @PurchaseOrderKey")
			' Any returned row means another order has the number. For example, saving order 40 as
			' "1001" when only order 40 has that number gives 0, because the key filter excludes
			' it.
			data("isDuplicate") = If(d.Populated, 1, 0)

			Return setResponse()
		End Function

	End Class
End Namespace
