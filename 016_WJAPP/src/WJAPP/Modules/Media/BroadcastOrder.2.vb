' Serves the data for a broadcast order editor in two forms. getData loads an existing order of
' kind 2 with its lines, approvers, addresses, taxes and attachments. getAddData builds an unsaved
' default order from the user and company preferences. Both functions follow the same order:
' initRequest, a rights check, packageSetup once unless loaded("loaded") is set, the user's
' POLimit/IOLimit/BCLimit, and then the lookup lists named in parms("lists"). Every result is
' added to data, and setResponse returns it.
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Companies
Imports WJAPI.EbtAPI
Imports System.Data
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.Modules.Media
    Partial Public Class BroadcastOrder
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Returns the full editor payload for one purchase order, or an access-denied response if
        ''' the rights check or the kind check fails.
        ''' </summary>
        Public Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request) Then Return response
            ' A blank or missing PurchaseOrderKey becomes 0, so the access checks and stored
            ' procedures below get key 0 rather than failing on a missing value.
            Dim PurchaseOrderKey As Long = OverrideBlank(parms("PurchaseOrderKey"), 0, "")

            ' The request is denied only when all three checks fail, so media_editbc, media_viewbo
            ' or media_editbc_approved alone is enough. For example, a view-only user passes the
            ' first check as False, the second as True and the third as False, and is let through.
            ' Because And is not short-circuiting, all three checks always run.
            If Not checkAccess("tPurchaseOrder", PurchaseOrderKey, "media_editbc", True, False, False, "") And Not checkAccess("tPurchaseOrder", PurchaseOrderKey, "media_viewbo", True, False, False, "") And Not checkAccess("tPurchaseOrder", PurchaseOrderKey, "media_editbc_approved", True, False, False, "") Then Return setResponseAccessDenied()

            Dim cList As String = ""
            Dim nList As String = "media_editbc,media_editbc_approved,adminUserSettings,billingeditinvoice,gl_currencyrates,prjeditspecs,media_viewbo,useActivities"
            Dim ParmList As String = "MultiCurrency,CurrencyID,RequireGLCompany,RequireItems,RequireTasks,RequireClasses,RequireOffice,RequireOfficeOnHeaders,RequireDepartment,UseGLCompany,UseItems,UseTasks,UseClass,UseOffice,UseDepartment,UseApprovalComments,UseRejectComments,RequireApprovalComments,RequireRejectComments,Customizations,BCRequireStations"

            ' Broadcast-specific settings are appended to the shared setting names before they go
            ' to packageSetup with the "bcEdit" tag.
            ParmList += ",BCClientLink,BCAllowChangesAfterClientInvoice,BCShowAdjustmentsAsSingleLine"

            If Not loaded("loaded") Then

                packageSetup(data, cList, nList, ParmList, "bcEdit")


                ' setup webdav for upload/download functionality
                WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
            End If

            d.RemoveParameters()
            ' The three spending limits come from the current user's row. If the row is not found,
            ' d.Populated is false and each Double keeps its default of 0.
            Dim userRow As DataRow = d.ExecuteDataRow(CommandType.Text, "select POLimit, IOLimit, BCLimit from tUser (nolock) where UserKey = " & userKey)

            Dim POLimit As Double
            Dim IOLimit As Double
            Dim BCLimit As Double

            If d.Populated Then
                POLimit = OverrideNull(userRow("POLimit"), 0, 2)
                IOLimit = OverrideNull(userRow("IOLimit"), 0, 2)
                BCLimit = OverrideNull(userRow("BCLimit"), 0, 2)
            End If
            ' These start at 0 so that getAllApprovers gets zeros for any header value that is
            ' null.
            Dim ApprovedByKey As Long = 0
            Dim GLCompanyKey As Long = 0
            Dim poKind As Integer = 0


            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
            ' The result set must hold the order header in table 0 and the recipients in table 1.
            ' Both are read only when d.Populated is true.
            Dim ds As DataSet = d.ExecuteDataset("sptPurchaseOrderGet")

            If d.Populated Then
                dt = ds.Tables(0)
                Dim row As DataRow = ds.Tables(0).Rows(0)
                Dim po As New ASObject
                po = getASObjectFromDataRow(row)
                data.Add("purchaseOrder", po)
                ' Only broadcast orders (POKind 2) are served here. An order of any other kind,
                ' for example POKind 1, is denied even after the rights check passed, and the
                ' history entry below is never written.
                If OverrideBlank(po("POKind"), 0, "") <> 2 Then Return setResponseAccessDenied()
                f.logAppHistory(companyKey, userKey, "Media", "media.broadcast.edit", PurchaseOrderKey, OverrideBlank(po("PurchaseOrderNumber"), ""), "", "i-media", False, "")

                Dim cf As New CFManager()
                ' Header custom fields are loaded only when the order has a CustomFieldKey greater
                ' than 0. A null key counts as 0 and leaves "CF" unset.
                If OverrideNull(data("purchaseOrder")("CustomFieldKey"), 0) > 0 Then
                    data("purchaseOrder")("CF") = cf.loadCF(0, data("purchaseOrder")("CustomFieldKey"), , userKey)
                End If

                addTable(ds.Tables(1), "recipients")


                ' The approver, GL company and kind are taken from the same header row. They feed
                ' getAllApprovers, which needs them to build the approver data.
                If dt.Rows.Count > 0 Then
                    ApprovedByKey = OverrideNull(dt.Rows(0)("ApprovedByKey"), 0)
                    GLCompanyKey = OverrideNull(dt.Rows(0)("GLCompanyKey"), 0)
                    poKind = OverrideNull(dt.Rows(0)("POKind"), 0)

                End If
                getAllApprovers(ApprovedByKey, poKind, PurchaseOrderKey, GLCompanyKey)

                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
                Dim lineTable As DataTable = d.ExecuteDataTable("sptPurchaseOrderDetailGetList")
                Dim aList As New ArrayList
                ' Each detail line becomes an ASObject, and its custom fields are loaded with the
                ' line's own CustomFieldKey. A null key is passed as 0.
                For Each lineRow As DataRow In lineTable.Rows
                    Dim item As New ASObject
                    item = getASObjectFromDataRow(lineRow)
                    item("CF") = cf.loadCF(0, OverrideNull(lineRow("CustomFieldKey"), 0), , userKey)

                    aList.Add(item)
                Next

                ' The lines are sent as an array rather than as a table. This keeps each line's
                ' nested "CF" object, which a flat DataTable could not hold.
                data("lines") = aList.ToArray()

                ' Get addresses owned by the agency
                d.RemoveParameters()
                ' Agency addresses use the company key with a null entity and entity key, and only
                ' active rows are returned.
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@Entity", DBNull.Value)
                d.AddParameter("@EntityKey", DBNull.Value)
                d.AddParameter("@Active", 1)
                d.AddParameter("@AddressKey", DBNull.Value)

                addTable(d.ExecuteDataTable("sptAddressGetList"), "addresses")

                ' Get addresses owned by the Vendor
                d.RemoveParameters()
                ' Vendor addresses use the same procedure, but the order's VendorKey is passed as
                ' the company key. A blank vendor becomes 0.
                d.AddParameter("@CompanyKey", OverrideBlank(dt.Rows(0)("VendorKey"), 0, ""))
                d.AddParameter("@Entity", DBNull.Value)
                d.AddParameter("@EntityKey", DBNull.Value)
                d.AddParameter("@Active", 1)
                d.AddParameter("@AddressKey", DBNull.Value)

                addTable(d.ExecuteDataTable("sptAddressGetList"), "vendorAddresses")

                d.RemoveParameters()
                ' The order's CompanyMediaKey selects a single media record, which is returned as
                ' an ASObject instead of a table.
                d.AddParameter("@CompanyMediaKey", OverrideBlank(dt.Rows(0)("CompanyMediaKey"), 0, ""))
                data("companyMedia") = d.ExecuteASObject("sptCompanyMediaGet")

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@Active", 1)
                addTable(d.ExecuteDataTable("sptMediaRevisionReasonGetList"), "revisionReasons")

                d.RemoveParameters()
                d.AddParameter("@EntityKey", PurchaseOrderKey)
                d.AddParameter("@Entity", "BO")
                ' Specification links are found by the order key under the entity code "BO", not
                ' under "tPurchaseOrder" as with the attachments below.
                addTable(d.ExecuteDataTable("sptSpecSheetLinkGetList"), "specifications")

                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
                ' Line-level taxes for the whole order come back in one table, separate from the
                ' lines array. The client has to match them to lines itself.
                Dim taxes As DataTable = d.ExecuteDataTable("sptPurchaseOrderDetailTaxGetPOList")
                addTable(taxes, "linetaxes")

                d.RemoveParameters()
                d.AddParameter("@AssociatedEntity", "tPurchaseOrder")
                d.AddParameter("@EntityKey", PurchaseOrderKey)
                addTable(d.ExecuteDataTable("sptAttachmentGetEntityList"), "attachments")
            End If

            ' Everything from here on runs even when the order was not found, so an unknown key
            ' still returns the order types, field sets and date labels.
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

            ' The limits are always added. When the user row was missing they are 0.
            data.Add("POLimit", POLimit)
            data.Add("IOLimit", IOLimit)
            data.Add("BCLimit", BCLimit)
            data.Add("lists", New ASObject)

            ' parms("lists") holds pipe-separated table names. For example,
            ' "tCurrencyCompany|tOffice" makes two spInitLoad calls.
            Dim lists() As String = parms("lists").ToString.Split("|")
            For x As Integer = 0 To lists.Length - 1
                Dim ListName As String = lists(x)
                d.RemoveParameters()
                d.AddParameter("@List", ListName)
                ' Each list takes its own timestamp from parms("CheckTime_<name>"). A blank
                ' timestamp is turned into a database value by DBValue, so no CheckTime is sent as
                ' a blank string.
                d.AddParameter("@CheckTime", DBValue(OverrideBlank(parms("CheckTime_" & lists(x)))))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserKey", userKey)
                dt = d.ExecuteDataTable("spInitLoad")
                ' A list is added only when spInitLoad returns rows. An empty result leaves that
                ' name out of data("lists").
                If d.Populated Then
                    ' The currency list is repackaged as a lookup with Description as the label
                    ' and CurrencyID as the value. Every other list is sent as the raw table.
                    If lists(x) = "tCurrencyCompany" Then
                        data("lists").Add(lists(x), WJAPP.Framework.LookupUtils.packageLookupList(dt, "Description", "CurrencyID"))
                    Else
                        data("lists").Add(lists(x), dt)
                    End If

                End If
            Next

            Return setResponse()

        End Function

        ''' <summary>
        ''' Builds a new, unsaved broadcast order from the preferences and needs the media_editbc
        ''' right alone. Unlike getData, it runs no record-level access check.
        ''' </summary>
        Public Function getAddData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request) Then Return response
            If Not hasRight("media_editbc") Then Return setResponseAccessDenied()
            Dim cList As String = ""
            Dim nList As String = "media_editbc,adminUserSettings,billingeditinvoice,gl_currencyrates,prjeditspecs"
            Dim ParmList As String = "MultiCurrency,CurrencyID,RequireGLCompany,RequireItems,RequireTasks,RequireClasses,RequireOffice,RequireDepartment"
            ParmList += ",UseGLCompany,UseItems,UseTasks,UseClass,UseOffice,UseDepartment,BCClientLink,BCPrintClientOnOrder,POApproverLowerLimit,BCRequireStations"

            If Not loaded("loaded") Then
                ' Setup runs here without the "bcEdit" tag that getData passes. It uses a smaller
                ' set of rights and settings that includes the approver lower limit.
                packageSetup(data, cList, nList, ParmList)
            End If

            Dim FirstName As String = ""

            d.RemoveParameters()
            Dim userRow As DataRow = d.ExecuteDataRow(CommandType.Text, "select POLimit, IOLimit, BCLimit, FirstName, LastName from tUser (nolock) where UserKey = " & userKey)

            Dim POLimit As Double
            Dim IOLimit As Double
            Dim BCLimit As Double

            If d.Populated Then
                POLimit = OverrideNull(userRow("POLimit"), 0, 2)
                IOLimit = OverrideNull(userRow("IOLimit"), 0, 2)
                BCLimit = OverrideNull(userRow("BCLimit"), 0, 2)
                ' The user's full name is built as "First Last" for OrderedBy. If both parts are
                ' null the result is a single space.
                FirstName = OverrideNull(userRow("FirstName"), "") & " " & OverrideNull(userRow("LastName"), "")
            End If

            Dim drPref As DataRow = GetPreferenceRow(companyKey)
            Dim sql As String = ""
            ' The defaults are kind 2, display mode 1 and the current user as approver. When a
            ' preference row exists, its values replace them.
            Dim po As New ASObject
            po("POKind") = 2
            po("OrderDisplayMode") = 1
            po("ApprovedByKey") = userKey
            If drPref IsNot Nothing Then
                po("PurchaseOrderTypeKey") = OverrideNull(drPref("DefaultBCPOType"), 0)
                po("HeaderTextKey") = OverrideNull(drPref("BOHeaderStandardTextKey"), 0)
                po("FooterTextKey") = OverrideNull(drPref("BOFooterStandardTextKey"), 0)
                po("OrderDisplayMode") = OverrideNull(drPref("BCOrderDisplayMode"), 1)
                ' A null BCApprover preference falls back to the current user. An unset preference
                ' therefore never leaves the order without an approver.
                po("ApprovedByKey") = OverrideNull(drPref("BCApprover"), userKey)

                ' A default GL company is filled in only when the preference key is above 0 and
                ' UseGLCompany equals 1. Its ID and name are added only if GetGLCompanyRow finds
                ' the row.
                If OverrideNull(drPref("DefaultGLCompanyKey"), 0) > 0 And OverrideNull(drPref("UseGLCompany"), 0) = 1 Then
                    po("GLCompanyKey") = OverrideNull(drPref("DefaultGLCompanyKey"), 0)
                    If OverrideNull(drPref("DefaultGLCompanyKey"), 0) > 0 Then
                        Dim glRow As DataRow = GetGLCompanyRow(OverrideNull(drPref("DefaultGLCompanyKey"), 0))
                        If glRow IsNot Nothing Then
                            po("GLCompanyID") = OverrideNull(glRow("GLCompanyID"), "")
                            po("GLCompanyName") = OverrideNull(glRow("GLCompanyName"), "")
                        End If
                    End If
                End If
            End If

            Dim headerFieldset As Long
            Dim detailFieldset As Long
            Dim poTypeName As String = ""
            Dim dfsName As String = ""
            ' A positive type key loads the order type with a left join to its detail field set.
            ' The field set name is therefore empty when the type has no detail field set.
            If OverrideBlank(po("PurchaseOrderTypeKey"), 0, "") > 0 Then
                sql = "select pot.*, fs.FieldSetName from tPurchaseOrderType pot (nolock) left outer join tFieldSet fs (nolock) on pot.DetailFieldSetKey = fs.FieldSetKey "
                sql &= " where pot.PurchaseOrderTypeKey  = " & SQLKey(po("PurchaseOrderTypeKey"))
                Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
                If d.Populated Then
                    headerFieldset = OverrideNull(row("HeaderFieldSetKey"), 0)
                    detailFieldset = OverrideNull(row("DetailFieldSetKey"), 0)
                    poTypeName = OverrideNull(row("PurchaseOrderTypeName"), "")
                    dfsName = OverrideNull(row("FieldSetName"), "")
                    ' A standard header or footer text on the order type wins when its key is
                    ' above 0. Otherwise the preference value is kept. For example, type 0 with
                    ' preference 12 gives 12, and type 7 with preference 12 gives 7.
                    po("HeaderTextKey") = IIf(OverrideNull(row("StandardHeaderTextKey"), 0) > 0, OverrideNull(row("StandardHeaderTextKey"), 0), OverrideBlank(po("HeaderTextKey"), 0, ""))
                    po("FooterTextKey") = IIf(OverrideNull(row("StandardFooterTextKey"), 0) > 0, OverrideNull(row("StandardFooterTextKey"), 0), OverrideBlank(po("FooterTextKey"), 0, ""))


                End If
            Else
                ' A null or blank type key is normalised to 0, so the client always receives a
                ' number.
                po("PurchaseOrderTypeKey") = 0
            End If
            ' The field set keys and names are always set. They stay 0 or empty when there is no
            ' type or no matching type row.
            po("HeaderFieldSetKey") = headerFieldset
            po("DetailFieldSetKey") = detailFieldset
            po("PurchaseOrderTypeName") = poTypeName
            po("DetailFieldSetName") = dfsName

            ' Both the order date and the due date start as today's date.
            po("PODate") = Today
            po("DueDate") = Today
            po("CreatedByKey") = userKey
            po("LastUpdateBy") = userKey
            po("OrderedBy") = FirstName

            po("SalesTaxKey") = 0
            po("SalesTax2Key") = 0

            ' An empty currency ID with exchange rate 1 is the starting currency for both currency
            ' pairs.
            po("CurrencyID") = ""
            po("ExchangeRate") = 1
            po("PCurrencyID") = ""
            po("PExchangeRate") = 1
            po("FlightInterval") = 2
            po("BillAt") = 0
            po("PrintOption") = 1

            Dim cf As New CFManager()
            ' Blank header custom fields are loaded only when the order type defines a header
            ' field set.
            If headerFieldset > 0 Then po("CF") = cf.loadCF(headerFieldset, 0, True, userKey)

            data.Add("purchaseOrder", po)


            'sourced tables
            'Get the Purchase Order Types
            d.RemoveParameters()
            ' Only the order types and detail field sets are loaded here. The addresses, approvers
            ' and date labels that getData returns are not part of this response.
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@Active", 1)
            addTable(d.ExecuteDataTable("sptPurchaseOrderTypeGetList"), "poTypes")

            'Get all Detail Field Sets available
            d.RemoveParameters()
            d.AddParameter("@OwnerEntityKey", companyKey)
            d.AddParameter("@AssociatedEntity", "PO_Detail")
            d.AddParameter("@Active", 1)
            addTable(d.ExecuteDataTable("spCF_tFieldSetGetList"), "poDetailTypes")


            ' The limits are always added and are 0 when the user row was not found.
            data.Add("POLimit", POLimit)
            data.Add("IOLimit", IOLimit)
            data.Add("BCLimit", BCLimit)
            data.Add("lists", New ASObject)

            ' The lists are loaded exactly as in getData: one spInitLoad call per pipe-separated
            ' name. The currency list becomes a lookup, and empty results are skipped.
            Dim lists() As String = parms("lists").ToString.Split("|")
            For x As Integer = 0 To lists.Length - 1
                Dim ListName As String = lists(x)
                d.RemoveParameters()
                d.AddParameter("@List", ListName)
                d.AddParameter("@CheckTime", DBValue(OverrideBlank(parms("CheckTime_" & lists(x)))))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserKey", userKey)
                dt = d.ExecuteDataTable("spInitLoad")
                If d.Populated Then
                    If lists(x) = "tCurrencyCompany" Then
                        data("lists").Add(lists(x), WJAPP.Framework.LookupUtils.packageLookupList(dt, "Description", "CurrencyID"))
                    Else
                        data("lists").Add(lists(x), dt)
                    End If

                End If
            Next

            Return setResponse()

        End Function

    End Class

End Namespace
