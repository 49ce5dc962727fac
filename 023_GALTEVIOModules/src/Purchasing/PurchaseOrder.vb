' Serves the order screens of the client, one ASObject request in and one response out, for
' purchase, insertion, broadcast and interactive orders, told apart by POKind 0, 1, 2 and 4. The
' read endpoints run one or more procedures and attach each result table to the response under a
' fixed name. updateData saves an order in one transaction: first the header through
' updatePurchaseOrderHeader, then the lines through updateDM with updateItem and deleteItem, then
' taxes or a rollup, then recipients and specification links, rolling back when any step sets the
' error flag. The workflow endpoints (submit, approve, reject, unapprove, close, reopen, prebill,
' copy) each run one procedure, write an event through f.LogEvent and sometimes send mail. The
' small POKind mapping functions near the end pick the labels, mail folders, pages, specification
' entities and report classes. prepImport and validateData implement IValidation for the header
' rows and detail rows of an import.
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports
Imports com.TheSilentGroup.Fluorine

Namespace Purchasing
    Partial Public Class PurchaseOrder
        Inherits TransactionEntryBase

        Implements IValidation

        ''' <summary>
        ''' Shared by the constructors, updatePurchaseOrderHeader, deleteData and every workflow
        ''' method. Each of those calls s.Load("user", userKey) again before passing s to f.LogEvent
        ''' or to a new SMTP, so the user of the current request is the one loaded.
        ''' </summary>
        Protected s As New DBSession
        ''' <summary>
        ''' Target of the f.LogEvent, f.GetUserRow, f.GetPreferenceRow and Valid... calls in this
        ''' class. getMediaEstimate, getVendor and getVendorAddresses each declare a local f that
        ''' hides this field within those methods.
        ''' </summary>
        Protected f As New Functions

        Protected origPrinted As Integer = 0
        Protected origEmailed As Integer = 0
        Protected origRevision As Integer = 0

        ''' <summary>
        ''' Both labels are spliced into the messages of updatePurchaseOrderHeader and updateItem.
        ''' For example, return code -8 gives "This PO Number has already been used". A caller can
        ''' reword those messages through EntityName and EntityID.
        ''' </summary>
        Private _EntityName As String = "Purchase Order"
        Private _EntityID As String = "PO Number"

        ''' <summary>
        ''' Loads s with the inherited userKey as it stands at construction. The methods that log or
        ''' send mail reload s after initRequest, so they work with the user of the request.
        ''' </summary>
        Public Sub New()
            s.Load("user", userKey)
        End Sub

        ''' <summary>
        ''' Same as the parameterless constructor, but loads s for the user key passed in.
        ''' </summary>
        Public Sub New(UserKey As Long)
            s.Load("user", UserKey)
        End Sub

        ''' <summary>
        ''' Declared without an As clause, so the property is Object. Values are stored into the
        ''' String field through implicit conversion.
        ''' </summary>
        Public Property EntityName
            Get
                Return _EntityName
            End Get
            Set(value)
                _EntityName = value
            End Set
        End Property

        ''' <summary>
        ''' Object-typed, like EntityName. The value is used as the number label in the "already
        ''' been used" header messages.
        ''' </summary>
        Public Property EntityID
            Get
                Return _EntityID
            End Get
            Set(value)
                _EntityID = value
            End Set
        End Property

        ''' <summary>
        ''' Loads one order for the order form. The header ('table'), the recipients (second result
        ''' set) and 'lines' are always attached when d.Populated is set after sptPurchaseOrderGet.
        ''' Unless parms("linesOnly") is True, it also attaches the company and vendor addresses,
        ''' the revision reasons, the specification links, the header and detail custom field data,
        ''' and the per-line tax rows.
        ''' </summary>
        Public Overrides Function getData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' The key comes from parms with 0 as the fallback argument. It stays bound as
            ' @PurchaseOrderKey for the detail list call further down.
            Dim PurchaseOrderKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0)
            Dim approvedByKey As Long = 0
            Dim totalCost As Double = 0
            Dim poKind As Integer = 0
            Dim entity As String = "PO"

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
            Dim ds As DataSet = d.ExecuteDataset("sptPurchaseOrderGet")
            ' Everything below, including the lines and the lookup lists, is skipped when
            ' d.Populated is not set after the header call. In that case only what setResponse
            ' builds is returned.
            If d.Populated Then
                dt = ds.Tables(0)
                addTable(dt, "table")
                addTable(ds.Tables(1), "recipients")
                ' No RemoveParameters call comes between the header call and this one, so the
                ' detail list runs with the @PurchaseOrderKey parameter added for the header.
                Dim linesTable As DataTable = d.ExecuteDataTable("sptPurchaseOrderDetailGetList")
                addTable(linesTable, "lines")
                ' With no header row, poKind stays 0, and the specification lookup below then uses
                ' entity "PO".
                If dt.Rows.Count > 0 Then
                    approvedByKey = u.OverrideNull(dt.Rows(0).Item("ApprovedByKey"), 0)
                    totalCost = CDbl(u.OverrideNull(dt.Rows(0).Item("TotalCost"), 0, 2))
                    poKind = CInt(u.OverrideNull(dt.Rows(0).Item("POKind"), 0))
                End If

                ' Any value other than False runs the full load. linesOnly = True refreshes only
                ' the header, the recipients and the lines.
                If u.OverrideBlank(parms("linesOnly"), False) = False Then
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@Entity", DBNull.Value)
                    d.AddParameter("@EntityKey", DBNull.Value)
                    d.AddParameter("@Active", 1)
                    d.AddParameter("@AddressKey", DBNull.Value)
                    addTable(d.ExecuteDataTable("sptAddressGetList"), "addresses")

                    d.RemoveParameters()
                    ' The vendor's addresses come from the same procedure as the company's own
                    ' addresses, with the order's VendorKey bound as @CompanyKey. dt.Rows(0) is
                    ' read without the row-count check above, so the full load expects the header
                    ' call to have returned a row.
                    d.AddParameter("@CompanyKey", u.OverrideBlank(dt.Rows(0).Item("VendorKey"), 0))
                    d.AddParameter("@Entity", DBNull.Value)
                    d.AddParameter("@EntityKey", DBNull.Value)
                    d.AddParameter("@Active", 1)
                    d.AddParameter("@AddressKey", DBNull.Value)
                    addTable(d.ExecuteDataTable("sptAddressGetList"), "vendorAddresses")

                    ' Only active revision reasons of the current company are listed, under
                    ' 'revisionReasons'.
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@Active", 1)
                    addTable(d.ExecuteDataTable("sptMediaRevisionReasonGetList"), "revisionReasons")

                    ' The entity string must match the one updateSpecifications writes. Both sides
                    ' derive it with getOrderSpecEntity from the same POKind. For example, POKind
                    ' 2 gives "BO".
                    d.RemoveParameters()
                    d.AddParameter("@EntityKey", PurchaseOrderKey)
                    d.AddParameter("@Entity", getOrderSpecEntity(poKind))
                    addTable(d.ExecuteDataTable("sptSpecSheetLinkGetList"), "specifications")

                    ' The header custom fields are keyed by PurchaseOrderKey. The line custom
                    ' fields are keyed by PurchaseOrderDetailKey, with PurchaseOrderKey as the
                    ' parent column, so each value is matched to its line.
                    Dim cf As New GALTEVIO.Framework.CustomFields
                    Call cf.getData(data, "PO_Header", dt, "PurchaseOrderKey", , companyKey)
                    Call cf.getData(data, "PO_Detail", linesTable, "PurchaseOrderDetailKey", "PurchaseOrderKey", companyKey)

                    'POTax
                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
                    ' These are the per-line tax rows of the whole order. On every editor save,
                    ' updateTaxes deletes them and inserts them again.
                    Dim lineTaxes As DataTable = d.ExecuteDataTable("sptPurchaseOrderDetailTaxGetPOList")
                    addTable(lineTaxes, "linetaxes")
                    'END POTax
                End If

            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Returns the order's stored recipients as an Object array of DataRows. sendNotifications
        ''' uses it when the caller sends no list. It overwrites the shared dt field.
        ''' </summary>
        Private Function getRecipients(POKey As Long) As Array
            Dim results As New ArrayList

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", POKey)
            ' DataRows are indexed by column name just as ASObject entries are. That lets
            ' sendNotifications and updateRecipients read "UserKey", "Email" and
            ' "NotificationSent" from either kind of recipient.
            dt = d.ExecuteDataTable("sptPurchaseOrderUserGetList")

            For Each r As DataRow In dt.Rows
                results.Add(r)
            Next

            Return results.ToArray()
        End Function

        ''' <summary>
        ''' Lists approvers for an order by amount and kind. The current approver, the order key and
        ''' the GL company are passed along, each with 0 as the fallback argument. The result is
        ''' attached as 'approvers'.
        ''' </summary>
        Public Function getAllApprovers(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim approverKey As Long = u.OverrideBlank(parms("approverKey"), 0)
            Dim orderAmount As Double = u.OverrideBlank(parms("orderAmount"), 0)
            Dim poKind As Integer = u.OverrideBlank(parms("poKind"), 0)
            Dim purchaseOrderKey As Long = u.OverrideBlank(parms("purchaseOrderKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", System.Data.SqlDbType.Int, companyKey)
            d.AddParameter("@OrderAmount", System.Data.SqlDbType.Money, orderAmount)
            d.AddParameter("@Type", poKind)
            d.AddParameter("@UserKey", approverKey)
            d.AddParameter("@PurchaseOrderKey", purchaseOrderKey)
            d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("glCompanyKey"), 0))
            addTable(d.ExecuteDataTable("sptPurchaseOrderGetApproverList"), "approvers")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Lists the vouchers tied to the order under 'table'. The key has fallback 0.
        ''' </summary>
        Public Function getVendorInvoices(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", u.OverrideBlank(parms("PurchaseOrderKey"), 0))
            addTable(d.ExecuteDataTable("sptPurchaseOrderGetVoucherList"), "table")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Declared Overridable, so a derived class may replace it. It sends POKind along with the
        ''' order key.
        ''' </summary>
        Overridable Function getClientInvoices(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", u.OverrideBlank(parms("PurchaseOrderKey"), 0))
            d.AddParameter("@POKind", u.OverrideBlank(parms("POKind"), 0))
            addTable(d.ExecuteDataTable("sptPurchaseOrderGetInvoiceList"), "table")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Uses the same link list procedure as getData's 'specifications'. Here the caller
        ''' supplies the entity string directly instead of having it derived from POKind.
        ''' </summary>
        Public Function getLinkedSpecifications(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            d.RemoveParameters()
            d.AddParameter("@EntityKey", u.OverrideBlank(parms("PurchaseOrderKey"), 0))
            d.AddParameter("@Entity", u.OverrideBlank(parms("Entity")))
            addTable(d.ExecuteDataTable("sptSpecSheetLinkGetList"), "table")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Resolves a station ID and media kind to a company media row. It then lists that row's
        ''' contacts as 'recipients'. When no station matches, companyMediaKey stays 0 and the
        ''' contact list runs for key 0. The station table goes directly into
        ''' response("companyMedia") rather than through addTable.
        ''' </summary>
        Public Function getCompanyMedia(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim stationID As String = u.OverrideBlank(parms("stationID"))
            Dim mediaKind As Long = u.OverrideBlank(parms("mediaKind"), 0)
            Dim companyMediaKey As Long = 0

            d.RemoveParameters()
            d.AddParameter("@StationID", stationID)
            d.AddParameter("@MediaKind", mediaKind)
            d.AddParameter("@CompanyKey", companyKey)
            dt = d.ExecuteDataTable("sptCompanyMediaGetByStationID")
            response("companyMedia") = dt
            ' Only the first matching row supplies CompanyMediaKey.
            If d.Populated Then
                companyMediaKey = dt.Rows(0).Item("CompanyMediaKey")
            End If

            d.RemoveParameters()
            d.AddParameter("@CompanyMediaKey", companyMediaKey)
            addTable(d.ExecuteDataTable("sptCompanyMediaContactGetList"), "recipients")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Converts a typed estimate ID to a key with f.ValidMediaEstimate, reads that estimate,
        ''' and places the table directly in response("mediaEstimate").
        ''' </summary>
        Public Function getMediaEstimate(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim f As New Functions

            Dim mediaEstimateKey As Long = 0
            Dim mediaEstimateID As String = u.OverrideBlank(parms("mediaEstimateID"))

            mediaEstimateKey = f.ValidMediaEstimate(companyKey, mediaEstimateID)

            d.RemoveParameters()
            d.AddParameter("@MediaEstimateKey", mediaEstimateKey)
            dt = d.ExecuteDataTable("sptMediaEstimateGet")
            response("mediaEstimate") = dt

            Return setResponse()

        End Function

        ''' <summary>
        ''' Picks the custom field definition sets for the header and detail. A set key sent by the
        ''' caller wins. A missing set key is taken from the order type. Example: HeaderFieldSetKey
        ''' 0, DetailFieldSetKey 0 and POTypeKey 5 read type 5 for both sets. HeaderFieldSetKey 7
        ''' with DetailFieldSetKey 0 never reads the type, so the detail set stays 0.
        ''' </summary>
        Public Function getCustomFieldDefinitions(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim c As New GALTEVIO.Framework.CustomFields
            Dim headerFieldSetKey As Long = u.OverrideBlank(parms("HeaderFieldSetKey"), 0)
            Dim detailFieldSetKey As Long = u.OverrideBlank(parms("DetailFieldSetKey"), 0)
            Dim computedPoDetailFieldSetKey As Long = 0
            Dim poTypeKey As Long = u.OverrideBlank(parms("POTypeKey"), 0)

            ' The type is looked up only when no header set was sent and a positive type key was.
            ' As a result, the detail fallback from the type exists only in that case.
            If headerFieldSetKey = 0 And poTypeKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderTypeKey", poTypeKey)
                Dim dr As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
                If d.Populated Then
                    headerFieldSetKey = u.OverrideBlank(dr("HeaderFieldSetKey"), 0)
                    computedPoDetailFieldSetKey = u.OverrideBlank(dr("DetailFieldSetKey"), 0)
                End If
            End If

            ' An explicit detail set is kept. Otherwise the type's detail set is used, which is
            ' still 0 when the type was not read.
            If detailFieldSetKey = 0 Then
                detailFieldSetKey = computedPoDetailFieldSetKey
            End If

            Dim dtHeader As DataTable = c.getFieldDefinitions(companyKey, "PO_Header", headerFieldSetKey)
            Dim dtDetail As DataTable = c.getFieldDefinitions(companyKey, "PO_Detail", detailFieldSetKey)

            ' Both definition tables go into data under fixed names, next to the 'cf_..._data'
            ' convention the client reads.
            data("cf_PO_Header_data") = dtHeader
            data("cf_PO_Detail_data") = dtDetail

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the order type row as data("poType"). An unknown key yields whatever table the
        ''' procedure returns.
        ''' </summary>
        Public Function getPurchaseOrderType(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim poTypeKey As Long = u.OverrideBlank(parms("PurchaseOrderTypeKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderTypeKey", poTypeKey)
            dt = d.ExecuteDataTable("sptPurchaseOrderTypeGet")
            data("poType") = dt

            Return setResponse()
        End Function

        ''' <summary>
        ''' Resolves a vendor from vendorKey or vendorID, and the key wins when both are sent. An
        ''' error is appended when neither is sent or when the ID does not resolve, and then nothing
        ''' else is attached. On success the response carries 'companyRow', data("vendorContacts")
        ''' and 'vendorAddresses'.
        ''' </summary>
        Public Function getVendor(ByVal request As ASObject) As ASObject
            Dim localResponse As ASObject = Nothing

            If Not initRequest(request) Then Return response

            Dim vendorID As String = u.OverrideBlank(parms("vendorID"))
            Dim vendorKey As Long = u.OverrideBlank(parms("vendorKey"), 0)

            Dim f As New Functions

            If vendorKey = 0 And vendorID.Length = 0 Then
                appendError("A vendor id is required", "row", "", "")
            Else

                ' The ID is only resolved when no key was sent. A key sent by the caller is used
                ' as is, without a validity check.
                If vendorKey = 0 Then
                    vendorKey = f.ValidVendor(companyKey, vendorID, 1)
                End If

                If vendorKey = 0 Then
                    appendError("The vendor id is not valid", "row", "", "")
                Else
                    'geting the vendorContacts
                    Dim reqHash As New RemoteObjectRequest(companyKey, userKey)
                    ' The billing contacts come from the Lookup.contact endpoint, called with a
                    ' fresh RemoteObjectRequest for the same company and user. The parameter names
                    ' are passed exactly as written.
                    Dim lookup As New GALTEVIO.Framework.CommonFunctions.Lookup
                    reqHash.addParam("searchMode", "billingContacts")
                    reqHash.addParam("restictCompanyKey", vendorKey)
                    localResponse = lookup.contact(reqHash)
                End If
            End If

            ' errorsExist covers the earlier appendError calls and any error already present, so a
            ' failed vendor lookup returns only the error.
            If Not errorsExist Then
                response("companyRow") = f.GetCompanyRow(vendorKey)
                If Not localResponse Is Nothing Then
                    ' Only the 'table' entry of the lookup's data is copied into this response.
                    response("data")("vendorContacts") = localResponse("data")("table")
                End If
                ' Uses the same address query as getData's 'vendorAddresses', so the client can
                ' refresh the vendor address picker after picking a vendor.
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", vendorKey)
                d.AddParameter("@Entity", DBNull.Value)
                d.AddParameter("@EntityKey", DBNull.Value)
                d.AddParameter("@Active", 1)
                d.AddParameter("@AddressKey", DBNull.Value)
                Call addTable(d.ExecuteDataTable("sptAddressGetList"), "vendorAddresses")
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Active revision reasons for the company, with explicit Int and TinyInt types, attached
        ''' as 'table'.
        ''' </summary>
        Public Function getRevisionReasons(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", System.Data.SqlDbType.Int, companyKey)
            d.AddParameter("@Active", System.Data.SqlDbType.TinyInt, 1)
            dt = d.ExecuteDataTable("sptMediaRevisionReasonGetList")
            addTable(dt, "table")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns a type's DetailFieldSetKey, or 0 when no positive type key is given. When the
        ''' type is not found, Return Nothing in a Long function yields 0, so both misses read the
        ''' same as a type with no set.
        ''' </summary>
        Private Function getFieldSetKey(Optional ByVal PurchaseOrderTypeKey As Long = 0) As Long
            If PurchaseOrderTypeKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderTypeKey", System.Data.SqlDbType.Int, PurchaseOrderTypeKey)
                Dim dr As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
                If d.Populated Then
                    Return u.OverrideNull(dr.Item("DetailFieldSetKey"), 0)
                Else
                    Return Nothing
                End If
            Else
                Return 0
            End If
        End Function

        ''' <summary>
        ''' Returns the client company of a project as 'table'. It reads the project, then runs
        ''' sptCompanyGet for its ClientKey. A missing project or a ClientKey of 0 or null gives an
        ''' empty DataTable, so the 'table' entry is always present.
        ''' </summary>
        Public Function getProjectDefaults(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", u.OverrideBlank(parms("ProjectKey"), 0))
            dt = d.ExecuteDataTable("sptProjectGet")
            If d.Populated Then
                Dim r As DataRow = dt.Rows(0)
                ' dt is replaced before the client check, so the project row itself is never
                ' attached. r still holds it for reading ClientKey.
                dt = New DataTable
                If u.OverrideNull(r("ClientKey"), 0) > 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", r("ClientKey"))
                    dt = d.ExecuteDataTable("sptCompanyGet")
                End If
            Else
                dt = New DataTable
            End If

            addTable(dt, "table")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Attaches the basic project row under 'project'. A key of 0 is passed through.
        ''' </summary>
        Public Function getProject(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", System.Data.SqlDbType.Int, projectKey)
            dt = d.ExecuteDataTable("sptProjectGetBasic")
            addTable(dt, "project")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Same result as the success branch of getVendor, but the key is not validated. A
        ''' vendorKey of 0 is passed to GetCompanyRow and to the address list as is.
        ''' </summary>
        Public Function getVendorAddresses(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim f As New Functions

            Dim vendorKey As Long = u.OverrideBlank(parms("vendorKey"), 0)

            response("companyRow") = f.GetCompanyRow(vendorKey)

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", vendorKey)
            d.AddParameter("@Entity", DBNull.Value)
            d.AddParameter("@EntityKey", DBNull.Value)
            d.AddParameter("@Active", 1)
            d.AddParameter("@AddressKey", DBNull.Value)
            Call addTable(d.ExecuteDataTable("sptAddressGetList"), "vendorAddresses")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Saves an order and its lines. Steps: read the original Printed/Emailed/Revision, begin
        ''' the transaction, save the header, remap the parent key, optionally delete unbilled
        ''' lines, and save the lines. Then either rebuild the taxes (editor) or roll up amounts
        ''' (worksheet), replace the recipients and specification links, and auto-approve when
        ''' allowed. It then commits or rolls back. Custom fields are saved after the commit, and
        ''' budget warnings come last, even after a rollback.
        ''' </summary>
        Public Overrides Function updateData(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim PurchaseOrderKey As Long = -1
            Dim taxPOKey = 0
            Dim doApprove As Boolean = False
            Dim printed As Boolean = False
            Dim finalDeleteLines As Array
            Dim lines, header As ASObject
            Dim inserted As Array = New Object() {}
            Dim updated As Array = New Object() {}
            Dim deleted As Array
            Dim entity As String = ""
            Dim linetaxes As Array = New Object() {}
            Dim [error] As Boolean = False
            Dim recipients As Array = New Object() {}
            Dim specifications As Array = New Object() {}
            ' Set by worksheet callers. It makes updateItem use the worksheet procedure for
            ' existing and premium lines. It replaces the tax pass with a rollup and stops
            ' auto-approval.
            Dim fromMediaWorksheet As Boolean = u.OverrideBlank(parms("fromMediaWorksheet"), False)

            ' There are two request shapes. One sends 'lines'. The other must send 'items'
            ' together with an explicit 'entity' string for the specification links.
            If parms.ContainsKey("lines") Then
                lines = parms("lines")
            Else
                entity = parms("entity")
                lines = parms("items")
            End If

            ' Auto-approval applies only to a new order (key 0 or below) that arrives already
            ' marked Approved = 1. Existing orders go through approve(request) instead.
            If u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0) <= 0 And u.OverrideBlank(parms("header")("Approved"), 0) = 1 Then
                doApprove = True
            End If

            ' When no entity came with the request, it is derived from POKind, the same way
            ' getData does.
            If u.OverrideBlank(entity, "").Length = 0 Then
                entity = getOrderSpecEntity(u.OverrideBlank(parms("header")("POKind"), 0))
            End If

            header = parms("header")

            ' All three lists must be present in lines. inserted and updated are used again after
            ' the save, by the tax pass, the custom field key mapping and the budget warnings.
            inserted = lines("insertedItems")
            updated = lines("updatedItems")
            deleted = lines("deletedItems")

            ' A top-level list wins over one nested in the header. With neither, the empty array
            ' makes updateRecipients delete every stored recipient.
            If parms.ContainsKey("recipients") Then
                recipients = parms("recipients")
            ElseIf header.ContainsKey("recipients") Then
                recipients = header("recipients")
            End If

            ' Same precedence as for recipients. An empty array leaves the order with no
            ' specification links after updateSpecifications.
            If parms.ContainsKey("specifications") Then
                specifications = parms("specifications")
            ElseIf header.ContainsKey("specifications") Then
                specifications = header("specifications")
            End If

            'POTax
            If parms.ContainsKey("linetaxes") Then
                ' Without 'linetaxes', the tax pass still deletes every stored tax row and inserts
                ' none.
                linetaxes = parms("linetaxes")
            End If
            'END POTax

            If u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0) > 0 Then
                ' Runs only for an existing order. It runs before the transaction, so the fields
                ' hold the values as stored before this save changes them.
                Dim sqlTx As String = "select Printed, Emailed, Revision from tPurchaseOrder (nolock) where PurchaseOrderKey = @PurchaseOrderKey"
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
                Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sqlTx)
                If d.Populated Then
                    origPrinted = u.OverrideNull(dr.Item("Printed"), 0)
                    origEmailed = u.OverrideNull(dr.Item("Emailed"), 0)
                    origRevision = u.OverrideNull(dr.Item("Revision"), 0)
                End If
            End If

            ' The DataManager is built from the raw line lists and is then passed to setParentKey
            ' and updateDM.
            Dim dm As New DataManager(lines)

            ' Set before BeginTransaction. Every write from here to the commit or rollback runs
            ' between this point and the CloseConnection call below.
            d.AutoCloseConnection = False
            d.BeginTransaction()

            ' Returns the saved key, or a value of 0 or below with an error appended. Any value of
            ' 0 or below skips the lines and rolls back the whole save.
            PurchaseOrderKey = Me.updatePurchaseOrderHeader(parms("header"))
            ' Gives setParentKey the header key as the client sent it (0 or temporary) and the
            ' saved key. New lines are then saved against the real order.
            dm.setParentKey("PurchaseOrderKey", u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0), PurchaseOrderKey)

            If PurchaseOrderKey > 0 Then
                ' Deletes lines by number. Example: "3, 7,x,12" is split on commas, trimmed, and
                ' keeps only the pieces that parse as Long, giving "3,7,12". Lines with a nonzero
                ' InvoiceLineKey are kept. A failing DELETE only sets the error flag, which leads
                ' to a rollback.
                If u.OverrideBlank(parms("deleteUnbilledLines"), False) Then
                    Dim unbilledLineNumbers As String = u.OverrideBlank(parms("deleteUnbilledLineNumbers"))
                    Dim validLineNumbers As New List(Of String)
                    For Each lineNumberText As String In unbilledLineNumbers.Split(","c)
                        Dim lineNumberValue As Long
                        If Long.TryParse(lineNumberText.Trim(), lineNumberValue) Then validLineNumbers.Add(lineNumberValue.ToString())
                    Next
                    unbilledLineNumbers = String.Join(",", validLineNumbers)
                    If unbilledLineNumbers.Length > 0 Then
                        Try
                            d.RemoveParameters()
                            d.ExecNonQuery(CommandType.Text, "DELETE tPurchaseOrderDetail WHERE PurchaseOrderKey = " & PurchaseOrderKey & " AND ISNULL(InvoiceLineKey, 0) = 0 AND LineNumber IN (" & unbilledLineNumbers & ")", True)
                        Catch ex As Exception
                            [error] = True
                        End Try
                    End If
                End If
                ' updateItem handles both inserted and updated lines, and deleteItem handles
                ' deleted ones. The returned pairs (OldKey/NewKey) are stored as
                ' response("keyMap"). updateTaxes and the custom field loop then use them to turn
                ' temporary line keys into saved keys.
                finalDeleteLines = updateDM(dm, "Items", "PurchaseOrderDetailKey", AddressOf updateItem, AddressOf updateItem, AddressOf deleteItem, False)
                response("keyMap") = finalDeleteLines
                ' Any entry in response("errors") after the line pass fails the save, including
                ' one left by the header call.
                If response("errors") IsNot Nothing Then
                    [error] = True
                End If
            Else
                ' A header key of 0 or below means nothing after the header was written, so the
                ' transaction is rolled back.
                [error] = True
            End If

            ' The tax pass is for editor saves only. It relies on finalDeleteLines from the line
            ' pass, so it must stay after updateDM.
            If Not [error] And Not fromMediaWorksheet Then
                If updateTaxes(PurchaseOrderKey, finalDeleteLines, inserted, updated, deleted, linetaxes) = False Then
                    [error] = True
                End If
            End If

            ' Worksheet saves do not rebuild taxes. Instead they run the rollup procedure for the
            ' order with @UpdateDate 0.
            If Not [error] And fromMediaWorksheet Then
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
                d.AddParameter("@UpdateDate", 0)
                d.ExecNonQuery(CommandType.StoredProcedure, "sptPurchaseOrderRollupAmounts", True)
            End If

            ' Each call first deletes the order's links, then inserts the new ones. Running them
            ' inside the transaction lets a later failure undo both.
            If Not [error] Then Call updateRecipients(recipients, PurchaseOrderKey)
            If Not [error] Then Call updateSpecifications(specifications, entity, PurchaseOrderKey)

            ' Worksheet saves never auto-approve, even for a new order marked Approved.
            If Not fromMediaWorksheet Then
                If Not [error] And doApprove Then

                    ' Calls the Sub overload with the current user as approver. CreatedByKey is
                    ' not passed and stays 0, so no approval mail goes out, but the event is still
                    ' logged.
                    approve(PurchaseOrderKey, userKey, u.OverrideBlank(parms("header")("PurchaseOrderNumber")), CInt(u.OverrideBlank(parms("header")("POKind"), 0)))

                End If
            End If

            ' Commit or rollback depends on the single error flag collected above. Nothing that
            ' follows can undo the commit.
            If [error] Then
                d.RollbackTransaction()
            Else
                d.CommitTransaction()
                ' Custom fields are saved after the commit, and only when the matching data was
                ' sent. setNewEntityKey pairs the header key the client sent with the saved key.
                Dim cf As New GALTEVIO.Framework.CustomFields
                If parms("cfHeaderData") IsNot Nothing Then
                    Call cf.saveDataInit(d, parms("cfHeaderData"))
                    cf.setNewEntityKey(parms("header")("PurchaseOrderKey"), PurchaseOrderKey)
                    cf.saveData()
                    cf.saveDataComplete("PO_Header", "tPurchaseOrder", "PurchaseOrderKey", response)
                End If
                ' A new CustomFields instance is used for the detail data, so the header mappings
                ' do not carry over.
                If parms("cfDetailData") IsNot Nothing Then
                    cf = New GALTEVIO.Framework.CustomFields
                    Call cf.saveDataInit(d, parms("cfDetailData"))
                    ' For each inserted line, findKey looks up the saved key of its temporary key
                    ' in the key map, so the detail custom fields attach to the new rows. Updated
                    ' lines already carry real keys. With no inserted lines, the range 0 to -1 is
                    ' empty.
                    For i As Long = 0 To u.OverrideBlank(inserted.Length(), 0) - 1
                        Dim keyMapNewKey = findKey(finalDeleteLines, inserted(i)("PurchaseOrderDetailKey"))
                        cf.setNewEntityKey(inserted(i)("PurchaseOrderDetailKey"), keyMapNewKey)
                    Next
                    cf.saveData()
                    cf.saveDataComplete("PO_Detail", "tPurchaseOrderDetail", "PurchaseOrderDetailKey", response)
                End If
                ' response("key") is set here only after a commit. updatePurchaseOrderHeader
                ' already set it to the returned value, which may be a negative code.
                response("key") = PurchaseOrderKey
            End If

            ' Closes the connection kept open since BeginTransaction. getBudgetWarnings turns
            ' AutoCloseConnection off again and closes its own connection.
            d.CloseConnection()

            ' Runs whether the save committed or rolled back, using the line lists as sent. The
            ' result is added to data as 'BudgetWarning'.
            Dim budgetWarningDT As DataTable = getBudgetWarnings(updated, inserted)
            data.Add("BudgetWarning", budgetWarningDT)

            Return setResponse()
        End Function

        'POTax
        Private Function updateTaxes(poKey As Long, ByRef keyMap As Array, ByRef inserted As Array, ByRef updated As Array, ByRef deleted As Array, ByRef linetaxes As Array) As Boolean
            ' Rebuilds the order's taxes. It deletes every tax row of the order's lines, inserts
            ' one row per linetaxes entry, then writes the line's own three tax amounts onto each
            ' inserted and updated line. Any exception appends its message and returns False, and
            ' updateData then rolls back.
            Try
                ' Maps each temporary line key to its saved key. Example: a new line sent as -3
                ' and saved as 812 gives the entry -3 → 812, so its tax rows are stored against
                ' 812. Hashtable.Add throws on a repeated OldKey, and the Catch handles it.
                Dim keyMapHash As New Hashtable
                For Each o In keyMap
                    Dim newKey As Long = o.NewKey
                    Dim oldKey As Long = o.OldKey
                    keyMapHash.Add(oldKey, newKey)
                Next

                Dim linetax As Object
                Dim detailKey As Long
                Dim salesTaxKey As Long
                Dim salesTaxAmount As Double

                'delete existing tax lines
                Dim sql As String = "DELETE tPurchaseOrderDetailTax "
                ' DELETE ... FROM joins the tax table to the order's detail lines, so only tax
                ' rows whose line belongs to poKey are removed.
                sql &= "FROM tPurchaseOrderDetail pod (NOLOCK) "
                sql &= "WHERE tPurchaseOrderDetailTax.PurchaseOrderDetailKey = pod.PurchaseOrderDetailKey "
                sql &= "AND pod.PurchaseOrderKey = " & poKey

                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, sql, True)

                ' linetaxes entries may refer to new lines by their temporary negative keys. Those
                ' keys are translated through keyMapHash.
                For Each linetax In linetaxes
                    detailKey = u.OverrideBlank(linetax("PurchaseOrderDetailKey"), 0)
                    ' A negative key missing from the map returns Nothing from the Hashtable,
                    ' which becomes 0 in the Long.
                    If detailKey < 0 Then
                        detailKey = keyMapHash(detailKey)
                    End If
                    ' The tax key and amount come from the entry. The amount's fallback is 0.
                    salesTaxKey = u.OverrideBlank(linetax("SalesTaxKey"), 0)
                    salesTaxAmount = u.OverrideBlank(linetax("SalesTaxAmount"), 0, "", 2)
                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderDetailKey", detailKey)
                    d.AddParameter("@SalesTaxKey", salesTaxKey)
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, salesTaxAmount)
                    d.ExecNonQuery("sptPurchaseOrderDetailTaxInsert")
                Next

                ' New lines are translated the same way before their totals are written. Otherwise
                ' the update would target the temporary key.
                For Each line As Object In inserted
                    detailKey = u.OverrideBlank(line("PurchaseOrderDetailKey"), 0)
                    If detailKey < 0 Then
                        detailKey = keyMapHash(detailKey)
                    End If
                    ' The line's own SalesTaxAmount, SalesTax1Amount and SalesTax2Amount are sent.
                    ' They are not summed from the linetaxes rows.
                    salesTaxAmount = u.OverrideBlank(line("SalesTaxAmount"), 0, "", 2)
                    Dim salesTax1Amount As Double = u.OverrideBlank(line("SalesTax1Amount"), 0, "", 2)
                    Dim salesTax2Amount As Double = u.OverrideBlank(line("SalesTax2Amount"), 0, "", 2)
                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderDetailKey", detailKey)
                    d.AddParameter("@PurchaseOrderKey", poKey)
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, salesTaxAmount)
                    d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, salesTax1Amount)
                    d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, salesTax2Amount)
                    d.ExecNonQuery("sptPurchaseOrderDetailUpdateTaxes")
                Next
                ' Updated lines already hold saved keys, so their keys are used without mapping.
                For Each line As Object In updated
                    detailKey = u.OverrideBlank(line("PurchaseOrderDetailKey"), 0)
                    salesTaxAmount = u.OverrideBlank(line("SalesTaxAmount"), 0, "", 2)
                    Dim salesTax1Amount As Double = u.OverrideBlank(line("SalesTax1Amount"), 0, "", 2)
                    Dim salesTax2Amount As Double = u.OverrideBlank(line("SalesTax2Amount"), 0, "", 2)
                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderDetailKey", detailKey)
                    d.AddParameter("@PurchaseOrderKey", poKey)
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, salesTaxAmount)
                    d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, salesTax1Amount)
                    d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, salesTax2Amount)
                    d.ExecNonQuery("sptPurchaseOrderDetailUpdateTaxes")
                Next

                ' Reaching here means every delete, insert and update ran without throwing. Return
                ' codes from these procedures are not read.
                Return True
            Catch ex As Exception
                appendError(ex.Message)
                Return False
            End Try
        End Function
        'END POTax

        Private Function updatePurchaseOrderHeader(val As ASObject) As Long
            ' Saves the header through sptPurchaseOrderUpdate, whose value in d.ReturnValue is
            ' either the saved key or a negative code mapped below to a message. On success it
            ' logs an Insert or Update event and saves the vendor address block. An exception
            ' returns -9999 with the message appended.
            Dim newKey As Long
            Dim iStatus As Integer = u.OverrideBlank(val("Status"), 0)
            Dim entity As String = ""
            Dim eventType As Integer = 0
            Dim keyMap As New Hashtable

            ' Reloaded so the event below is logged for the user of this request.
            Call s.Load("user", userKey)

            Try
                d.RemoveParameters()
                ' The key is sent as the client has it. The event logic below treats exactly 0 as
                ' a new order.
                d.AddParameter("@PurchaseOrderKey", u.OverrideBlank(val("PurchaseOrderKey"), 0))
                d.AddParameter("@POKind", u.OverrideBlank(val("POKind"), 0))
                d.AddParameter("@PurchaseOrderTypeKey", u.OverrideBlank(val("PurchaseOrderTypeKey"), 0))
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@PurchaseOrderNumber", u.DBValue(val("PurchaseOrderNumber")))
                d.AddParameter("@VendorKey", u.OverrideBlank(val("VendorKey"), 0))
                d.AddParameter("@ProjectKey", u.OverrideBlank(val("ProjectKey"), 0))
                d.AddParameter("@TaskKey", u.OverrideBlank(val("TaskKey"), 0))
                d.AddParameter("@ItemKey", u.OverrideBlank(val("ItemKey"), 0))
                d.AddParameter("@ClassKey", u.OverrideBlank(val("ClassKey"), 0))
                d.AddParameter("@Contact", u.DBValue(val("Contact")))
                d.AddParameter("@PODate", u.DBValue(val("PODate")))
                d.AddParameter("@DueDate", u.DBValue(val("DueDate")))
                d.AddParameter("@OrderedBy", u.DBValue(val("OrderedBy")))
                d.AddParameter("@Printed", u.OverrideBlank(val("Printed"), 0))
                d.AddParameter("@PrintOption", u.OverrideBlank(val("PrintOption"), 1))
                d.AddParameter("@Downloaded", u.OverrideBlank(val("Downloaded"), 0))
                d.AddParameter("@CustomFieldKey", u.OverrideBlank(val("CustomFieldKey"), 0))
                d.AddParameter("@HeaderTextKey", u.OverrideBlank(val("HeaderTextKey"), 0))
                d.AddParameter("@FooterTextKey", u.OverrideBlank(val("FooterTextKey"), 0))
                d.AddParameter("@ApprovedByKey", u.DBValue(val("ApprovedByKey")))
                d.AddParameter("@CreatedByKey", u.DBValue(val("CreatedByKey")))
                d.AddParameter("@CompanyMediaKey", u.OverrideBlank(val("CompanyMediaKey"), 0))
                d.AddParameter("@MediaEstimateKey", u.OverrideBlank(val("MediaEstimateKey"), 0))
                d.AddParameter("@OrderDisplayMode", u.OverrideBlank(val("OrderDisplayMode"), 0))
                d.AddParameter("@BillAt", u.OverrideBlank(val("BillAt"), 0))
                d.AddParameter("@SalesTaxKey", u.OverrideBlank(val("SalesTaxKey"), 0))
                d.AddParameter("@SalesTax2Key", u.OverrideBlank(val("SalesTax2Key"), 0))
                d.AddParameter("@FlightStartDate", u.DBDateValue(val("FlightStartDate"), False))
                d.AddParameter("@FlightEndDate", u.DBDateValue(val("FlightEndDate"), False))
                d.AddParameter("@FlightInterval", u.OverrideBlank(val("FlightInterval"), 0))
                d.AddParameter("@PrintClientOnOrder", u.OverrideBlank(val("PrintClientOnOrder"), 0))
                d.AddParameter("@PrintTraffic", u.OverrideBlank(val("PrintTraffic"), 0))
                d.AddParameter("@GLCompanyKey", u.OverrideBlank(val("GLCompanyKey"), 0))
                d.AddParameter("@CompanyAddressKey", u.DBValue(val("CompanyAddressKey")))
                ' Always 1 here. The lines are saved afterwards, one at a time, through
                ' updateItem.
                d.AddParameter("@SkipLineValidation", 1)
                ' The current user is recorded as the last updater of the header.
                d.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, userKey)
                d.AddParameter("@Emailed", u.DBValue(u.OverrideBlank(val("Emailed"), 0), 0))
                d.AddParameter("@MediaWorksheetKey", u.DBValue(u.OverrideBlank(val("MediaWorksheetKey"), 0), 0))
                d.AddParameter("@InternalID", u.DBValue(u.OverrideBlank(val("InternalID"), 0), 0))
                d.AddParameter("@MediaPrintSpaceKey", u.DBValue(u.OverrideBlank(val("MediaPrintSpaceKey"), 0), 0))
                d.AddParameter("@MediaPrintPositionKey", u.DBValue(u.OverrideBlank(val("MediaPrintPositionKey"), 0), 0))
                d.AddParameter("@CompanyMediaPrintContractKey", u.DBValue(u.OverrideBlank(val("CompanyMediaPrintContractKey"), 0), 0))
                d.AddParameter("@MediaUnitTypeKey", u.DBValue(u.OverrideBlank(val("MediaUnitTypeKey"), 0), 0))
                d.AddParameter("@CompanyMediaRateCardKey", u.DBValue(u.OverrideBlank(val("CompanyMediaRateCardKey"), 0), 0))
                d.AddParameter("@MediaPrintSpaceID", u.DBValue(u.OverrideBlank(val("MediaPrintSpaceID"))))
                d.AddParameter("@MediaMarketKey", u.DBValue(u.OverrideBlank(val("MediaMarketKey"), 0), 0))
                d.AddParameter("@MediaPrintPositionID", u.DBValue(u.OverrideBlank(val("MediaPrintPositionID"))))
                d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(val("CurrencyID"), "")))
                d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(val("ExchangeRate"), 1.0, "", 6), 24, 7)
                d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(val("PCurrencyID"), "")))
                d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(val("PExchangeRate"), 1.0, "", 6), 24, 7)
                d.AddParameter("@PlacementTag", u.DBValue(u.OverrideBlank(val("PlacementTag"))))
                d.AddParameter("@Description", u.DBValue(u.OverrideBlank(val("Description"), "")))
                d.AddParameter("@MediaAffiliateKey", u.DBValue(u.OverrideBlank(val("MediaAffiliateKey"), 0)))
                d.AddParameter("@BillingBase", u.DBValue(u.OverrideBlank(val("BillingBase"), 0), 0))
                d.AddParameter("@BillingAdjPercent", u.DBValue(u.OverrideBlank(val("BillingAdjPercent"), 0, "", 2)))
                d.AddParameter("@BillingAdjBase", u.DBValue(u.OverrideBlank(val("BillingAdjBase"), 0), 0))
                d.AddParameter("@MediaCategoryKey", u.DBValue(u.OverrideBlank(val("MediaCategoryKey"), 0), 0))
                d.AddParameter("@MediaWorksheetDemoKey", u.DBValue(u.OverrideBlank(val("MediaWorksheetDemoKey"), 0), 0))

                ' The header, with all fields above, is written in one call, and the outcome is
                ' read from d.ReturnValue.
                d.ExecNonQuery("sptPurchaseOrderUpdate")
                newKey = d.ReturnValue
                response("key") = newKey

                ' Each code from -10 to -1 has a message. -8 and -4 share wording, and so do -9
                ' and -3. A value of 0 matches no case, so no message is appended, but updateData
                ' still rolls back because the key is not positive.
                If newKey <= 0 Then
                    Select Case newKey
                        Case -10
                            appendError("A buy line ID is already in use. Somebody else might be working on this worksheet. Reload your worksheet.")
                        Case -9
                            appendError("The Project Status on the selected project does not allow Expenses to be added")
                        Case -8
                            appendError("This " & _EntityID & " has already been used")
                        Case -7
                            appendError("The GL Company of the Media Estimate does not match the Order")
                        Case -6
                            appendError("Projects on lines belong to a different Company.")
                        Case -5
                            appendError("Some flight dates on the lines do not match the Order")
                        Case -4
                            appendError("This " & _EntityID & " has already been used")
                        Case -3
                            appendError("The Project Status on the selected project does not allow Expenses to be added")
                        Case -2
                            appendError("The " & _EntityName & " has been closed and can not be updated")
                        Case -1
                            appendError("Some line items of this " & _EntityName & " have been invoiced by the vendor")
                    End Select
                Else
                    'logging
                    keyMap.Add(1, "Update")
                    keyMap.Add(2, "Insert")
                    keyMap.Add(3, "updated")
                    keyMap.Add(4, "inserted")

                    ' eventType 1 means update and 2 means insert. keyMap(eventType) gives the
                    ' event type ("Update"/"Insert"), and keyMap(eventType + 2) gives the verb for
                    ' the text ("updated"/"inserted").
                    eventType = 1
                    ' Only a key of exactly 0 counts as new, so a header sent with a negative key
                    ' is logged as an update.
                    If u.OverrideBlank(val("PurchaseOrderKey"), 0) = 0 Then
                        eventType = 2
                    End If

                    ' Example: POKind 1 and a new order with no number give "Insertion Order was
                    ' inserted". With number A12, the line below gives "Insertion Order A12 was
                    ' inserted".
                    entity = getOrderType(u.OverrideBlank(val("POKind"), 0)) & " was " & keyMap(eventType + 2)

                    If u.OverrideBlank(val("PurchaseOrderNumber"), "") <> "" Then
                        entity = getOrderType(u.OverrideBlank(val("POKind"), 0)) & " " & val("PurchaseOrderNumber") & " was " & keyMap(eventType + 2)
                    End If

                    ' Logged with the saved key, the order number and the vendor ID, so the event
                    ' can be found by any of them.
                    f.LogEvent(s, getOrderType(u.OverrideBlank(val("POKind"), 0, "")), newKey, CStr(keyMap(eventType)), 0, entity, u.OverrideBlank(val("PurchaseOrderNumber")), u.OverrideBlank(val("VendorID"), ""))
                    ' The vendor address and delivery block is saved right after the header, using
                    ' the saved key, so a new order gets its address in the same call.
                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderKey", newKey)
                    d.AddParameter("@Address1", u.DBValue(val("Address1")))
                    d.AddParameter("@Address2", u.DBValue(val("Address2")))
                    d.AddParameter("@Address3", u.DBValue(val("Address3")))
                    d.AddParameter("@City", u.DBValue(val("City")))
                    d.AddParameter("@State", u.DBValue(val("State")))
                    d.AddParameter("@PostalCode", u.DBValue(val("PostalCode")))
                    d.AddParameter("@Country", u.DBValue(val("Country")))
                    d.AddParameter("@DeliveryInstructions", u.DBValue(val("DeliveryInstructions")))
                    d.AddParameter("@SpecialInstructions", u.DBValue(val("SpecialInstructions")))
                    d.AddParameter("@DeliverTo1", u.DBValue(val("DeliverTo1")))
                    d.AddParameter("@DeliverTo2", u.DBValue(val("DeliverTo2")))
                    d.AddParameter("@DeliverTo3", u.DBValue(val("DeliverTo3")))
                    d.AddParameter("@DeliverTo4", u.DBValue(val("DeliverTo4")))
                    d.AddParameter("@LastUpdateBy", SqlDbType.Int, 16, userKey)
                    d.ExecNonQuery("sptPurchaseOrderAddressUpdate")

                    ' Codes -1 and -2 have their own messages and others report the raw code.
                    ' newKey keeps its positive value either way.
                    If d.ReturnValue < 0 Then
                        Select Case d.ReturnValue
                            Case -1
                                appendError("Vendor Address information cannot be updated when the order is applied to a vendor invoice.")
                            Case -2
                                appendError("Vendor Address information cannot be updated when the order is closed.")
                            Case Else
                                appendError("Vendor Address information cannot be updated, error: " & d.ReturnValue)
                        End Select
                    End If
                End If
            Catch e As Exception
                ' -9999 sits outside the procedure's code range, so updateData treats it like any
                ' other failed header.
                newKey = -9999
                appendError(e.Message)
            End Try

            Return newKey
        End Function

        ''' <summary>
        ''' Saves one worksheet line outside updateData and its transaction. It sets
        ''' parms("fromMediaWorksheet") so updateItem takes the worksheet path for existing and
        ''' premium lines. On success it stamps the order's LastUpdateBy and DateUpdated.
        ''' origPrinted, origEmailed and origRevision keep whatever they hold, which is 0 for a
        ''' fresh instance.
        ''' </summary>
        Public Function updateLineOnlyFromMediaWorksheet(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim line As ASObject = parms("line")
            parms("fromMediaWorksheet") = True
            ' We do this because POViewLine (and SO) has functions to unset these values, mark them as 0
            ' that breaks the recalc stuff when the worsheet tries to update unit cost or total cost
            parms("origLine") = line

            ' The return is the line's saved key or a code of 0 or below. Only a positive key
            ' leads to the header stamp.
            Dim key As Long = updateItem(line)

            If key > 0 Then
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideBlank(line("PurchaseOrderKey"), 0))
                ' Only the audit columns are touched. The order's amounts are not rolled up here.
                d.ExecNonQuery(CommandType.Text, "UPDATE tPurchaseOrder SET LastUpdateBy = " & userKey.ToString() & ", DateUpdated = GETDATE() WHERE PurchaseOrderKey = @PurchaseOrderKey", True)
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves one line and returns the value from d.ReturnValue: the saved key, or a negative
        ''' code that is reported with the line's key. It is called by updateDM for inserts and
        ''' updates, and directly by updateLineOnlyFromMediaWorksheet. It reads parms and the orig*
        ''' fields, so it depends on the state of the current request.
        ''' </summary>
        Private Function updateItem(ByVal dataItem As ASObject) As Long
            Dim newKey As Long
            Try
                d.RemoveParameters()
                ' The line key is passed as the client has it, which may be a temporary negative
                ' key for a new line.
                d.AddParameter("@PurchaseOrderDetailKey", u.DBValue(dataItem("PurchaseOrderDetailKey")))
                d.AddParameter("@PurchaseOrderKey", u.DBValue(dataItem("PurchaseOrderKey")))
                d.AddParameter("@LineNumber", u.DBValue(dataItem("LineNumber"), 0))
                d.AddParameter("@AdjustmentNumber", u.OverrideBlank(dataItem("AdjustmentNumber"), 0))
                d.AddParameter("@ProjectKey", u.DBValue(dataItem("ProjectKey"), 0))
                d.AddParameter("@TaskKey", u.DBValue(dataItem("TaskKey"), 0))
                d.AddParameter("@ItemKey", u.DBValue(dataItem("ItemKey"), 0))
                d.AddParameter("@ClassKey", u.DBValue(dataItem("ClassKey"), 0))
                d.AddParameter("@ShortDescription", u.DBValue(dataItem("ShortDescription")))
                ' Quantities and rates are passed with 4 as the last argument, amounts such as
                ' TotalCost with 2.
                d.AddParameter("@Quantity", u.OverrideBlank(dataItem("Quantity"), 0, "", 4))
                d.AddParameter("@UnitCost", u.OverrideBlank(dataItem("UnitCost"), 0, "", 4))
                d.AddParameter("@UnitDescription", u.DBValue(dataItem("UnitDescription")))
                d.AddParameter("@TotalCost", u.OverrideBlank(dataItem("TotalCost"), 0, "", 2))
                d.AddParameter("@UnitRate", u.OverrideBlank(dataItem("UnitRate"), 0, "", 4))
                d.AddParameter("@Billable", u.OverrideBlank(dataItem("Billable"), 0))
                d.AddParameter("@Markup", u.DBValue(dataItem("Markup")))
                d.AddParameter("@BillableCost", u.OverrideBlank(dataItem("BillableCost"), 0, "", 4))
                d.AddParameter("@LongDescription", u.DBValue(dataItem("LongDescription")))
                d.AddParameter("@CustomFieldKey", u.DBValue(dataItem("CustomFieldKey")))
                d.AddParameter("@DetailOrderDate", u.DBValue(dataItem("DetailOrderDate")))
                d.AddParameter("@DetailOrderEndDate", u.DBValue(dataItem("DetailOrderEndDate")))
                d.AddParameter("@UserDate1", u.DBValue(dataItem("UserDate1")))
                d.AddParameter("@UserDate2", u.DBValue(dataItem("UserDate2")))
                d.AddParameter("@UserDate3", u.DBValue(dataItem("UserDate3")))
                d.AddParameter("@UserDate4", u.DBValue(dataItem("UserDate4")))
                d.AddParameter("@UserDate5", u.DBValue(dataItem("UserDate5")))
                d.AddParameter("@UserDate6", u.DBValue(dataItem("UserDate6")))
                d.AddParameter("@OrderDays", u.DBValue(dataItem("OrderDays")))
                d.AddParameter("@OrderTime", u.DBValue(dataItem("OrderTime")))
                d.AddParameter("@OrderLength", u.DBValue(dataItem("OrderLength")))
                d.AddParameter("@Taxable", u.OverrideBlank(dataItem("Taxable"), 0))
                d.AddParameter("@Taxable2", u.OverrideBlank(dataItem("Taxable2"), 0))
                d.AddParameter("@OfficeKey", u.DBValue(dataItem("OfficeKey"), 0))
                d.AddParameter("@DepartmentKey", u.DBValue(dataItem("DepartmentKey"), 0))
                d.AddParameter("@Quantity1", u.DBValue(u.OverrideBlank(dataItem("Quantity1"), 0, "", 2)))
                d.AddParameter("@Quantity2", u.DBValue(u.OverrideBlank(dataItem("Quantity2"), 0, "", 2)))
                d.AddParameter("@LineType", u.DBValue(dataItem("LineType")))
                d.AddParameter("@MediaPremiumKey", u.DBValue(dataItem("MediaPremiumKey"), 0))
                d.AddParameter("@PremiumAmountType", u.DBValue(dataItem("PremiumAmountType")))
                d.AddParameter("@PremiumPct", u.DBValue(u.OverrideBlank(dataItem("PremiumPct"), 0, "", 2)))
                d.AddParameter("@GrossAmount", u.OverrideBlank(dataItem("GrossAmount"), 0, "", 2))
                d.AddParameter("@Commission", u.DBValue(u.OverrideBlank(dataItem("Commission"), 0, "", 2)))
                d.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, u.DBValue(u.OverrideBlank(dataItem("PCurrencyID"), "")))
                d.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(dataItem("PExchangeRate"), 1.0, "", 6), 24, 7)
                d.AddParameter("@PTotalCost", SqlDbType.Money, 16, u.OverrideBlank(dataItem("PTotalCost"), 0, "", 2))
                d.AddParameter("@DetailVendorKey", u.DBValue(u.OverrideBlank(dataItem("DetailVendorKey"), 0, ""), 0))
                d.AddParameter("@Bucket", u.DBValue(u.OverrideBlank(dataItem("Bucket"), 0, ""), 0))
                d.AddParameter("@SalesTaxAmount", u.OverrideBlank(dataItem("SalesTaxAmount"), 0, "", 2))
                d.AddParameter("@SalesTax1Amount", u.OverrideBlank(dataItem("SalesTax1Amount"), 0, "", 2))
                d.AddParameter("@SalesTax2Amount", u.OverrideBlank(dataItem("SalesTax2Amount"), 0, "", 2))

                ' The worksheet procedure is used only when fromMediaWorksheet is set and the line
                ' either exists (key > 0) or is a premium line ('prem'). Example:
                ' fromMediaWorksheet True, key -2 and LineType 'order' go to
                ' sptPurchaseOrderDetailUpdate.
                If u.OverrideBlank(parms("fromMediaWorksheet"), False) And (u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0) > 0 Or u.OverrideBlank(dataItem("LineType"), "order") = "prem") Then
                    ' Without an original line, an empty ASObject is used, so every @Current...
                    ' parameter gets its fallback of 0 or blank.
                    Dim origLine As ASObject = parms("origLine")
                    If origLine Is Nothing Then
                        origLine = New ASObject()
                    End If
                    ' The original placement values are sent next to the new ones in dataItem, so
                    ' the procedure receives both the old and the new media print details.
                    d.AddParameter("@CurrentMediaPrintSpaceKey", u.OverrideBlank(origLine("MediaPrintSpaceKey"), 0))
                    d.AddParameter("@CurrentMediaPrintSpaceID", u.DBValue(u.OverrideBlank(origLine("MediaPrintSpaceID"))))
                    d.AddParameter("@CurrentMediaPrintPositionKey", u.OverrideBlank(origLine("MediaPrintPositionKey"), 0))
                    d.AddParameter("@CurrentMediaPrintPositionID", u.DBValue(u.OverrideBlank(origLine("MediaPrintPositionID"))))
                    d.AddParameter("@CurrentCompanyMediaPrintContractKey", u.OverrideBlank(origLine("CompanyMediaPrintContractKey"), 0))
                    d.AddParameter("@CommissionablePremium", u.OverrideBlank(dataItem("CommissionablePremium"), 0))
                    ' The bucket start date is taken from UserDate1 only for bucket-only saves.
                    ' Otherwise the parameter is not added at all.
                    If u.OverrideBlank(parms("bucketOnly"), False) Then
                        d.AddParameter("@BucketStartDate", dataItem("UserDate1"))
                    End If
                    ' Filled by updateData's read before the transaction. A direct worksheet line
                    ' save sends the values the fields already hold.
                    d.AddParameter("@OrigPrinted", origPrinted)
                    d.AddParameter("@OrigEmailed", origEmailed)
                    d.AddParameter("@OrigRevision", origRevision)
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@CurrentMediaUnitTypeKey", u.OverrideBlank(origLine("MediaUnitTypeKey"), 0))
                    d.AddParameter("@CancelBuy", u.OverrideBlank(dataItem("cancelBuy"), 0))
                    d.ExecNonQuery("sptPurchaseOrderDetailUpdateFromWorksheet")
                Else
                    d.ExecNonQuery("sptPurchaseOrderDetailUpdate")
                End If

                ' If an exception is thrown before this line, newKey keeps its default 0, which
                ' callers read as failure.
                newKey = d.ReturnValue

                ' Codes -1 to -5 append a message tagged "line" with the line's key. Other values
                ' pass through without a message.
                Select Case newKey
                    Case -1
                        appendError("This " & _EntityName & " line has been invoiced by the vendor and cannot be modified", "line", dataItem("PurchaseOrderDetailKey"))
                    Case -2
                        appendError("This " & _EntityName & " has been closed and can not be updated", "line", dataItem("PurchaseOrderDetailKey"))
                    Case -3
                        appendError("The Project Status on the selected project does not allow Expenses to be added", "line", dataItem("PurchaseOrderDetailKey"))
                    Case -4
                        appendError("This " & _EntityName & " line has been billed to the client and cannot be modified", "line", dataItem("PurchaseOrderDetailKey"))
                    Case -5
                        appendError("The GL Company on the Project on this line does not match the GL Company of the " & _EntityName, "line", dataItem("PurchaseOrderDetailKey"))
                End Select
            Catch e As Exception
                ' A space is appended after the exception message, and no line key is attached.
                appendError(e.Message & " ")
            End Try

            Return newKey
        End Function

        ''' <summary>
        ''' Replaces the recipient list. It deletes every link of the order, then inserts one row
        ''' per entry, keeping each NotificationSent flag with fallback 0. It runs inside
        ''' updateData's transaction, and also from sendNotifications outside any transaction.
        ''' </summary>
        Private Sub updateRecipients(recipients As Array, poKey As Long)
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", poKey)
            d.ExecNonQuery("sptPurchaseOrderUserLinkDelete")
            ' Entries may be ASObjects from the client or DataRows from getRecipients, since both
            ' are read by column name.
            For Each recipient In recipients
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, poKey)
                d.AddParameter("@UserKey", SqlDbType.Int, u.OverrideBlank(recipient("UserKey"), 0))
                d.AddParameter("@NotificationSent", SqlDbType.Bit, u.OverrideBlank(recipient("NotificationSent"), 0))
                d.ExecNonQuery("sptPurchaseOrderUserInsert")
            Next
        End Sub

        ''' <summary>
        ''' Replaces the specification links for this entity and key. Delete first, then insert each
        ''' SpecSheetKey. The entity must match the one getData reads with, or the links will not be
        ''' found again.
        ''' </summary>
        Private Sub updateSpecifications(specifications As Array, entity As String, poKey As Long)
            d.RemoveParameters()
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", poKey)
            d.ExecNonQuery("sptSpecSheetLinkDelete")
            For Each specification In specifications
                d.RemoveParameters()
                d.AddParameter("@SpecSheetKey", specification("SpecSheetKey"))
                d.AddParameter("@Entity", entity)
                d.AddParameter("@EntityKey", poKey)
                d.AddParameter("@CompanyKey", companyKey)
                ' An identity output is added to each insert call. Its value is not read here.
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptSpecSheetLinkInsert")
            Next
        End Sub

        ''' <summary>
        ''' Passes the address grid's inserted, updated and deleted lists to sales.Address.save. It
        ''' returns the key mapping for new addresses as 'newAddressKeys'. companyKey is passed as
        ''' both constructor arguments.
        ''' </summary>
        Public Function updateAddress(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim au As New GALTEVIO.Modules.sales.Address(companyKey, companyKey)
            au.save(parms("tAddress")("insertedItems"), parms("tAddress")("updatedItems"), parms("tAddress")("deletedItems"))
            data.Add("newAddressKeys", au.getNewKeysHash)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Deletes one line for updateDM. The detail key has fallback 0, and the user key is passed
        ''' along.
        ''' </summary>
        Public Sub deleteItem(ByVal dataItem As ASObject)
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", u.OverrideBlank(dataItem("PurchaseOrderDetailKey"), 0))
            d.AddParameter("@UserKey", userKey)
            d.ExecNonQuery("sptPurchaseOrderDetailDelete")

            ' Codes -3 to -1 become messages. Other negative values pass without one.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -3
                        appendError("You can not delete a purchase order line that has been prebilled")
                    Case -2
                        appendError("You can not modify a purchase order that has been closed")
                    Case -1
                        appendError("You can not modify a purchase order line that has a vendor invoice applied")
                End Select
            End If
        End Sub

        ''' <summary>
        ''' Reads the order first to capture its kind, number and vendor ID, then deletes it. Codes
        ''' -2 and -1 are reported and nothing is logged. Otherwise a 'Delete' event names the order
        ''' with the values read before the delete.
        ''' </summary>
        Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim eventType As String
            Dim entity As String

            ' Reloaded so the delete event is recorded for the user of this request.
            Call s.Load("user", userKey)

            Dim orderType As String = ""
            Dim orderNumber As String = ""
            Dim orderVendorID As String = ""

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", u.OverrideBlank(parms("PurchaseOrderKey"), 0))
            dt = d.ExecuteDataTable("sptPurchaseOrderGet")

            ' When no row is found, the order type stays "" and the event text reads " was
            ' deleted".
            If d.Populated Then
                orderType = Me.getOrderType(u.OverrideBlank(dt.Rows(0).Item("POKind"), ""))
                orderNumber = u.OverrideBlank(dt.Rows(0).Item("PurchaseOrderNumber"), "")
                orderVendorID = u.OverrideBlank(dt.Rows(0).Item("VendorID"), "")
            End If

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", u.OverrideBlank(parms("PurchaseOrderKey"), 0))
            d.ExecNonQuery("sptPurchaseOrderDelete")

            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -2
                        Call appendError("This Purchase Order cannot be deleted because lines have been prebilled")
                    Case -1
                        Call appendError("This Purchase Order cannot be deleted because lines have been applied to vendor invoices")
                End Select

            Else
                entity = orderType & " was deleted"
                eventType = "Delete"
                If orderNumber <> "" Then
                    entity = orderType & " " & orderNumber & " was deleted"
                End If
                ' Logged with the key from parms, since the row no longer exists after the delete.
                f.LogEvent(s, orderType, u.OverrideBlank(parms("PurchaseOrderKey"), 0), eventType, 0, entity, orderNumber, orderVendorID)
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Sets Status 2 and clears the approver and comments. It then mails everyone on the
        ''' approver list for the order's amount, kind and GL company. The status is changed whether
        ''' or not mail goes out. Mail is sent only when GetBodyFromPage returns True for the kind's
        ''' page with Action=1.
        ''' </summary>
        Function submitForApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Call s.Load("user", userKey)

            ' POKind picks the order label, the mail folder and the mail page through the mapping
            ' functions below.
            Dim iPOKind As Integer = CInt(u.OverrideBlank(parms("header")("POKind"), 0))
            Dim sOrderType As String = getOrderType(iPOKind)
            Dim sOrderFolder As String = getOrderFolder(iPOKind)
            Dim sOrderPage As String = getOrderPage(iPOKind)

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
            ' Status 2 is shown as "Sent for Approval" by StatusName.
            d.AddParameter("@Status", SqlDbType.SmallInt, 16, 2)
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value)
            d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
            d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

            ' The approver list is read again with the header's total, so it follows the amount as
            ' sent by the client.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@OrderAmount", SqlDbType.Money, u.OverrideBlank(parms("header")("TotalCost"), 0))
            d.AddParameter("@Type", u.OverrideBlank(parms("header")("POKind"), 0))
            d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("header")("GLCompanyKey"), 0))
            Dim dv As DataView = d.ExecuteDataView("sptPurchaseOrderGetApproverList")

            Dim smtp As New SMTP(s)
            ' When the header names an approver, the list is filtered to that user. Example:
            ' ApprovedByKey 42 gives RowFilter "UserKey = 42", so only that user is mailed.
            If u.OverrideBlank(parms("header")("ApprovedByKey"), 0) > 0 Then
                dv.RowFilter = "UserKey = " & u.OverrideBlank(parms("header")("ApprovedByKey"), 0)
            End If
            ' The mail body is built from the order page. The link carries the user, the company,
            ' Action=1 and the order key.
            If smtp.GetBodyFromPage(companyKey, sOrderFolder, u.BuildLink(sOrderPage, "UserKey=" & s.UserKey & "&CompanyKey=" & companyKey & "&Action=1&PurchaseOrderKey=" & parms("header")("PurchaseOrderKey")), True) Then
                For Each drv As DataRowView In dv
                    smtp.AddTo(u.OverrideNull(drv("Email")), u.OverrideNull(drv("UserName")))
                Next
                ' Kind 1 (Insertion Order) takes "An" in the subject, and every other kind takes
                ' "A".
                If iPOKind = 1 Then
                    smtp.Subject = "An " & sOrderType & " has been sent to you for review"
                Else
                    smtp.Subject = "A " & sOrderType & " has been sent to you for review"
                End If
                ' The sender is s.UserEmail, with s.SystemEmail(...) as the fallback argument.
                smtp.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@notifications.example"))
                smtp.SendMail()
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Submits one order by key, for example from a list view. It reads the stored order. Only
        ''' Status 1 (not sent) or 3 (rejected) is submitted, by building a header from the stored
        ''' key, kind, approver, total and GL company. Other statuses append an error naming the
        ''' current status.
        ''' </summary>
        Public Function massSubmitForApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' submit ends up as the same object as request, so removing and adding "parameters"
            ' changes the caller's request too. submitForApproval then runs initRequest on it.
            Dim submit As ASObject = New ASObject
            submit = request
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", u.OverrideBlank(parms("PurchaseOrderKey"), 0))
            dt = d.ExecuteDataTable("sptPurchaseOrderGet")
            ' Only a negative d.ReturnValue is treated as a failed read.
            If d.ReturnValue < 0 Then
                Call appendError("Database Error occurred during get of Purchase Order: " & u.OverrideBlank(parms("PurchaseOrderKey"), 0), "row", "", "")
            Else
                ' Status 1 and 3 are the states from which StatusName shows "Not Sent For
                ' Approval" and "Rejected".
                If dt.Rows(0).Item("Status") = 1 Or dt.Rows(0).Item("Status") = 3 Then
                    Dim head As New ASObject
                    head.Add("PurchaseOrderKey", u.OverrideBlank(parms("PurchaseOrderKey"), 0))
                    head.Add("POKind", u.OverrideBlank(dt.Rows(0).Item("POKind"), 0))
                    head.Add("ApprovedByKey", u.OverrideBlank(dt.Rows(0).Item("ApprovedByKey"), 0))
                    head.Add("TotalCost", u.OverrideBlank(dt.Rows(0).Item("TotalCost"), 0))
                    head.Add("glCompanyKey", u.OverrideBlank(dt.Rows(0).Item("glCompanyKey"), 0))
                    Dim linePass As New ASObject
                    linePass.Add("header", head)
                    submit.Remove("parameters")
                    submit.Add("parameters", linePass)
                    Call submitForApproval(submit)
                Else
                    ' The message includes the trimmed order number and the status text, for
                    ' example "with status of "Open Approved"".
                    Call appendError("Cannot Submit Purchase Order " & u.OverrideBlank(dt.Rows(0).Item("PurchaseOrderNumber").ToString.Trim, "") & " with status of """ & StatusName(CShort(u.OverrideBlank(dt.Rows(0).Item("Status"), 0)), CShort(u.OverrideBlank(dt.Rows(0).Item("Closed"), 0))) & """", "row", "", "")
                End If
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Maps Status and Closed to display text. 1, 2 and 3 map directly. 4 is split by Closed: 1
        ''' gives "Closed", and anything else gives "Open Approved". Any other status gives Nothing.
        ''' Example: Status 4 with Closed 0 gives "Open Approved".
        ''' </summary>
        Public Function StatusName(ByVal iStatus As Short, ByVal iClosed As Short) As String
            Select Case iStatus
                Case 1
                    Return "Not Sent For Approval"
                Case 2
                    Return "Sent for Approval"
                Case 3
                    Return "Rejected"
                Case 4
                    Select Case iClosed
                        Case 1
                            Return "Closed"
                        Case Else
                            Return "Open Approved"
                    End Select
                Case Else
                    Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Mails the order report to each recipient whose NotificationSent is 0 and who has an
        ''' email. Each attachment is a report built for that recipient's user key. The flag is then
        ''' set to 1, and the whole list is written back through updateRecipients so the flags
        ''' persist. The updated list is returned as response("recipients").
        ''' </summary>
        Function sendNotifications(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' A separate DBSession is loaded for mail. s is not used here.
            Dim dbs As New DBSession
            dbs.Load("user", userKey)

            Dim po As ASObject = parms("PurchaseOrder")
            Dim purchaseOrderKey As Long = po("PurchaseOrderKey")
            Dim purchaseOrderNumber As String = po("PurchaseOrderNumber")
            Dim orderKind As Integer = CInt(u.OverrideBlank(po("POKind"), 0))
            Dim recipients As Array
            ' When the caller sends no list, the stored recipients are read as DataRows. Setting
            ' NotificationSent on them changes only those rows until updateRecipients writes them
            ' back.
            If parms("Recipients") IsNot Nothing Then
                recipients = parms("Recipients")
            Else
                recipients = getRecipients(purchaseOrderKey)
            End If

            ' A recipient already flagged, or one without an email, is skipped but still written
            ' back unchanged.
            For Each recipient In recipients
                If u.OverrideBlank(recipient("NotificationSent"), 0) = 0 And u.OverrideBlank(recipient("Email")).ToString.Length > 0 Then
                    ' The report file is resolved under report_files of the current web request,
                    ' so this needs a live HttpContext.
                    Dim sReportFile As String = HttpContext.Current.Server.MapPath("report_files/" & getReportFile(request, purchaseOrderKey, recipient("UserKey"), orderKind))
                    Dim smtp As New SMTP(dbs)
                    ' The display name falls back to the email address.
                    smtp.AddTo(CStr(recipient("Email")), u.OverrideBlank(recipient("UserName"), recipient("Email")))
                    smtp.Subject = "Order: " & purchaseOrderNumber
                    smtp.From = u.OverrideBlank(dbs.Session("LoggedEmail"), dbs.SystemEmail("system@notifications.example"))
                    smtp.Body = "You have been sent order " & purchaseOrderNumber
                    smtp.AddAttachment(sReportFile)
                    smtp.SendMail()
                    recipient("NotificationSent") = 1
                End If
            Next
            ' Runs even when no mail was sent. It deletes and reinserts every recipient with its
            ' current flag.
            updateRecipients(recipients, purchaseOrderKey)
            response("recipients") = recipients
            Return setResponse()
        End Function

        ''' <summary>
        ''' Emails one order to order("Email") with the subject and body the caller supplies. The
        ''' attachment is a report built with isEmail 1 and the worksheet key. An empty address
        ''' sends nothing and returns no error. Any exception inside is appended as an error.
        ''' </summary>
        Function sendEmail(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim dbs As New DBSession
            dbs.Load("user", userKey)

            Dim order As ASObject = parms("PurchaseOrder")
            Dim purchaseOrderKey As Long = order("PurchaseOrderKey")
            Dim purchaseOrderNumber As String = order("PurchaseOrderNumber")
            Dim kind As Integer = CInt(u.OverrideBlank(order("POKind"), 0))
            Dim emailTo As String = order("Email")
            Dim attachmentFileCount As Integer = 1
            Dim ep As ASObject = parms("EmailProps")
            Dim emailSubject As String = u.OverrideBlank(ep("Subject"), "")
            Dim emailBody As String = u.OverrideBlank(ep("Body"), "")
            ' These keys go to the report (worksheet) and to the revision history (media order).
            ' Each has fallback 0.
            Dim mwk As Long = u.OverrideBlank(order("MediaWorkSheetKey"), 0)
            Dim mok As Long = u.OverrideBlank(order("MediaOrderKey"), 0)

            Try
                If emailTo.Length > 0 Then
                    ' The revision history entry is written before the report is built, so it
                    ' exists even if the mail step then fails.
                    If mok > 0 Then
                        logOrderChange(companyKey, userKey, mok, "Order Emailed")
                    End If

                    ' attachmentFileCount (1) is passed as the isEmail argument of getReportFile.
                    Dim sReportFile As String = HttpContext.Current.Server.MapPath("report_files/" & getReportFile(request, purchaseOrderKey, 0, kind, attachmentFileCount, mwk))
                    If sReportFile.Length > 0 Then
                        Dim smtp As New SMTP(dbs)
                        smtp.AddTo(emailTo, "")
                        smtp.Subject = emailSubject
                        smtp.From = u.OverrideBlank(dbs.Session("LoggedEmail"), dbs.SystemEmail("system@notifications.example"))
                        smtp.Body = emailBody
                        smtp.AddAttachment(sReportFile)
                        smtp.SendMail()
                    Else
                        appendError("Error creating the email file")
                    End If
                End If
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            Return setResponse()
        End Function

        ''' <summary>
        ''' Writes one revision-history row for a media order, with action as both the action and
        ''' the comment. Nothing is written for a key of 0 or below. Its companyKey and userKey
        ''' parameters hide the inherited members of the same names.
        ''' </summary>
        Private Sub logOrderChange(companyKey As Long, userKey As Long, mediaOrderKey As Long, action As String)
            Dim comments As String = ""
            If mediaOrderKey > 0 Then
                comments = action
                d.RemoveParameters()
                d.AddParameter("@Entity", "tMediaOrder")
                d.AddParameter("@EntityKey", mediaOrderKey)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@Action", action)
                d.AddParameter("@Comments", comments)
                d.AddParameter("@UserKey", userKey)
                d.ExecNonQuery("sptMediaBuyRevisionHistoryInsert")
            End If
        End Sub

        ''' <summary>
        ''' Sets Status 4 with the current user as approver and logs 'Approved'. It mails the
        ''' order's creator using the page with Action=2. No mail goes out when there is no creator,
        ''' when the creator is the approver, or when parms("NoApprovalNotification") is True.
        ''' </summary>
        Function approve(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim purchaseOrderKey As Long = u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0)
            Dim purchaseOrderNumber As String = u.OverrideBlank(parms("header")("PurchaseOrderNumber"), "")
            Dim orderKind As Integer = CInt(u.OverrideBlank(parms("header")("POKind"), 0))
            Dim sOrderType As String = getOrderType(orderKind)
            Dim sOrderFolder As String = getOrderFolder(orderKind)
            Dim sOrderPage As String = getOrderPage(orderKind)

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
            d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4)
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, userKey)
            d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
            ' d.ReturnValue after this call is not read. The event and mail follow whatever the
            ' procedure did.
            d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

            s.Load("user", userKey)

            f.LogEvent(s, sOrderType, purchaseOrderKey, "Approved", 0, sOrderType & " " & purchaseOrderNumber & " was approved", purchaseOrderNumber)

            ' And evaluates all three operands. Mail needs a positive creator key that differs
            ' from the current user, and the opt-out flag not set.
            If u.OverrideBlank(parms("header")("CreatedByKey"), 0) > 0 And u.OverrideBlank(parms("header")("CreatedByKey"), 0) <> userKey And Not u.OverrideBlank(parms("NoApprovalNotification"), False) Then
                Dim createdByRow As DataRow = f.GetUserRow(parms("header")("CreatedByKey"))
                If Not IsNothing(createdByRow) Then
                    If u.OverrideNull(createdByRow("Email")).Length > 0 Then
                        Dim smtp As New SMTP(s)
                        If smtp.GetBodyFromPage(s.CompanyKey, sOrderFolder, u.BuildLink(sOrderPage, "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & parms("header")("PurchaseOrderKey")), True) Then
                            smtp.AddTo(CStr(createdByRow("Email")))
                            smtp.Subject = "Your " & sOrderType & " has been approved"
                            smtp.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@notifications.example"))
                            smtp.SendMail()
                        End If
                    End If
                End If
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Same status change, event and mail as the request overload, for callers such as
        ''' updateData. noLogging skips the event, and a CreatedByKey of 0 skips the mail. The mail
        ''' link reads the key from parms("header"), so a request with a header must be loaded when
        ''' mail is sent.
        ''' </summary>
        Sub approve(PurchaseOrderKey As Long, ApprovedByKey As Long, purchaseOrderNumber As String, POKind As Integer, Optional NoApprovalNotification As Boolean = False, Optional CreatedByKey As Long = 0, Optional noLogging As Boolean = False)
            Dim sOrderType As String = getOrderType(POKind)
            Dim sOrderFolder As String = getOrderFolder(POKind)
            Dim sOrderPage As String = getOrderPage(POKind)

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, PurchaseOrderKey)
            d.AddParameter("@Status", SqlDbType.SmallInt, 16, 4)
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, ApprovedByKey)
            d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
            d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

            ' s is reloaded only when the event is logged. The mail below uses s as it stands.
            If noLogging = False Then
                s.Load("user", userKey)
                f.LogEvent(s, sOrderType, PurchaseOrderKey, "Approved", 0, sOrderType & " " & purchaseOrderNumber & " was approved", purchaseOrderNumber)
            End If

            ' Mail goes only to a creator other than the current user, never to the approver
            ' passed in.
            If CreatedByKey > 0 And CreatedByKey <> userKey And NoApprovalNotification = False Then
                Dim createdByRow As DataRow = f.GetUserRow(CreatedByKey)
                If Not IsNothing(createdByRow) Then
                    If u.OverrideNull(createdByRow("Email")).Length > 0 Then
                        Dim smtp As New SMTP(s)
                        ' The link uses Action=2, the same as the request overload.
                        If smtp.GetBodyFromPage(s.CompanyKey, sOrderFolder, u.BuildLink(sOrderPage, "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=2&PurchaseOrderKey=" & parms("header")("PurchaseOrderKey")), True) Then
                            smtp.AddTo(CStr(createdByRow("Email")))
                            smtp.Subject = "Your " & sOrderType & " has been approved"
                            smtp.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@notifications.example"))
                            smtp.SendMail()
                        End If
                    End If
                End If
            End If
        End Sub

        Function reject(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim PurchaseOrderKey As Long = u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0)
            Dim purchaseOrderNumber As String = u.OverrideBlank(parms("header")("PurchaseOrderNumber"), "")
            Dim orderKind As Integer = CInt(u.OverrideBlank(parms("header")("POKind"), 0))
            Dim sOrderType As String = getOrderType(orderKind)
            Dim sOrderFolder As String = getOrderFolder(orderKind)
            Dim sOrderPage As String = getOrderPage(orderKind)

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
            d.AddParameter("@Status", SqlDbType.SmallInt, 16, 3)
            ' The rejecting user is stored in the same approver column that approve uses.
            d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, userKey)
            d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
            d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

            s.Load("user", userKey)

            f.LogEvent(s, sOrderType, PurchaseOrderKey, "Rejected", 0, sOrderType & " " & purchaseOrderNumber & " was rejected", purchaseOrderNumber)

            ' Same creator check as approve, minus the NoApprovalNotification test.
            If u.OverrideBlank(parms("header")("CreatedByKey"), 0) > 0 And u.OverrideBlank(parms("header")("CreatedByKey"), 0) <> userKey Then
                Dim createdByRow As DataRow = f.GetUserRow(parms("header")("CreatedByKey"))
                If Not IsNothing(createdByRow) Then
                    If u.OverrideNull(createdByRow("Email")).Length > 0 Then
                        Dim smtp As New SMTP(s)
                        If smtp.GetBodyFromPage(s.CompanyKey, sOrderFolder, u.BuildLink(sOrderPage, "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=3&PurchaseOrderKey=" & parms("header")("PurchaseOrderKey")), True) Then
                            smtp.AddTo(CStr(createdByRow("Email")))
                            smtp.Subject = "Your " & sOrderType & " has been rejected"
                            smtp.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@notifications.example"))
                            smtp.SendMail()
                        End If
                    End If
                End If
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Moves an order back to Status 1 and clears the approver. This happens only when the
        ''' client reports AppliedCost and AmountBilled as 0. Otherwise the method returns without a
        ''' message. Codes -2 and -1 from the procedure report vendor invoices or prebilling. Other
        ''' results log 'Unapproved' with the vendor ID.
        ''' </summary>
        Function unapprove(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim purchaseOrderKey As Long = u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0)
            Dim purchaseOrderNumber As String = u.OverrideBlank(parms("header")("PurchaseOrderNumber"), "")
            Dim orderKind As Integer = CInt(u.OverrideBlank(parms("header")("POKind"), 0))
            Dim sOrderType As String = getOrderType(orderKind)
            Dim sOrderFolder As String = getOrderFolder(orderKind)
            Dim sOrderPage As String = getOrderPage(orderKind)

            ' The check uses the amounts sent by the client. The procedure's own codes below cover
            ' the stored state.
            If u.OverrideBlank(parms("header")("AppliedCost"), 0) = 0 And u.OverrideBlank(parms("header")("AmountBilled"), 0) = 0 Then
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.DBValue(parms("header")("PurchaseOrderKey")))
                d.AddParameter("@Status", SqlDbType.SmallInt, 16, 1)
                d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBNull.Value)
                d.AddParameter("@ApprovalComments", SqlDbType.VarChar, 300, DBNull.Value)
                d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -2
                            Call appendError("The order could not be unapproved because it has vendor invoices applied to it", "row", "", "")
                        Case -1
                            Call appendError("The order could not be unapproved because it has already been prebilled", "row", "", "")
                    End Select
                Else
                    s.Load("user", userKey)
                    f.LogEvent(s, sOrderType, purchaseOrderKey, "Unapproved", 0, sOrderType & " " & purchaseOrderNumber & " was unapproved", purchaseOrderNumber, parms("header")("VendorID"))
                End If
            End If
            Return setResponse()
        End Function

        Function close(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim iMarkBilled = CInt(u.OverrideBlank(parms("MarkBilled"), 1))
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            d.AddParameter("@MarkBilled", SqlDbType.Int, 16, iMarkBilled)
            ' Output parameter. It is read back with GetParameterValue after the call.
            d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptPurchaseOrderClose")
            data("VoucherKey") = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)
            Dim orderKey As Long = u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0)
            Dim orderNumber As String = u.OverrideBlank(parms("header")("PurchaseOrderNumber"), "")
            Dim orderKind As Integer = CInt(u.OverrideBlank(parms("header")("POKind"), 0))

            s.Load("user", userKey)
            f.LogEvent(s, getOrderType(orderKind), orderKey, "Closed", 0, getOrderType(orderKind) & " " & orderNumber & " was closed", orderNumber)

            Return setResponse()
        End Function

        Function reopen(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
            d.AddParameter("@Closed", 0)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            d.ExecNonQuery("sptPurchaseOrderChangeClose")

            Dim orderKey As Long = u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0)
            Dim orderNumber As String = u.OverrideBlank(parms("header")("PurchaseOrderNumber"), "")
            Dim orderKind As Integer = CInt(u.OverrideBlank(parms("header")("POKind"), 0))

            s.Load("user", userKey)
            f.LogEvent(s, getOrderType(orderKind), orderKey, "Reopened", 0, getOrderType(orderKind) & " " & orderNumber & " was reopened", orderNumber)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Prebills an approved order into a client invoice. It needs the billingeditinvoice right,
        ''' Status 4, Billed 0 and BillingDetail 0, plus a header that points at something billable
        ''' for its kind. A positive value from d.ReturnValue is the new invoice key, returned as
        ''' data("InvoiceKey"). Otherwise it is 0 and an error is appended.
        ''' </summary>
        Function prebill(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' The company preferences choose whether insertion and broadcast orders are billed
            ' through a project (1) or an estimate (2). A null preference counts as 1.
            Dim dr As DataRow = f.GetPreferenceRow(companyKey)
            Dim InsertionClientLink As Long = u.OverrideNull(dr("IOClientLink"), 1)
            Dim BroadcastClientLink As Long = u.OverrideNull(dr("BCClientLink"), 1)
            Dim validInvoiceProject As Boolean = False

            Dim purchaseOrderKey As Long = u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0)
            Dim purchaseOrderNumber As String = u.OverrideBlank(parms("header")("PurchaseOrderNumber"), "")
            Dim orderKind As Integer = CInt(u.OverrideBlank(parms("header")("POKind"), 0))
            Dim projectNumber As String = u.OverrideBlank(parms("header")("ProjectNumber"), "")
            Dim estimateID As String = u.OverrideBlank(parms("header")("EstimateID"), "")

            ' Kind 0 needs a project number. Kinds 1 and 2 need a project number when their link
            ' is 1, or an estimate when it is 2. Example: kind 2, BCClientLink 2 and EstimateID
            ' 'E5' with no project is valid. Any other kind never passes.
            If orderKind = 0 And projectNumber.Length > 0 Then
                validInvoiceProject = True
            End If
            If orderKind = 1 And projectNumber.Length > 0 And InsertionClientLink = 1 Then
                validInvoiceProject = True
            End If
            If orderKind = 1 And estimateID.Length > 0 And InsertionClientLink = 2 Then
                validInvoiceProject = True
            End If
            If orderKind = 2 And projectNumber.Length > 0 And BroadcastClientLink = 1 Then
                validInvoiceProject = True
            End If
            If orderKind = 2 And estimateID.Length > 0 And BroadcastClientLink = 2 Then
                validInvoiceProject = True
            End If
            ' Stays 0 unless the procedure returns a positive value.
            Dim invoiceKey As Long = 0

            s.Load("user", userKey)

            ' And evaluates every operand. A failure of any one of them gives the single message
            ' "Unable to prebill this order".
            If s.Right("billingeditinvoice") And
                u.OverrideBlank(parms("header")("Status"), 0) = 4 And
                u.OverrideBlank(parms("header")("Billed"), 0) = 0 And
                u.OverrideBlank(parms("header")("BillingDetail"), 0) = 0 And
                validInvoiceProject Then

                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                ' The header values checked above come from the client. The procedure's codes
                ' cover the stored order.
                d.ExecNonQuery("sptPurchaseOrderPrebill")

                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -1
                            appendError("All line items have either been billed or have vendor invoices applied", "row", "", "")
                        Case -2
                            appendError("There is no project number specified on the header of the order", "row", "", "")
                        Case -3
                            appendError("There is no " & s.LangS("Client") & " assigned to the selected project on the header of the order", "row", "", "")
                        Case -4
                            appendError("Some of the projects to be billed have been closed", "row", "", "")
                        Case -7
                            appendError("There is no estimate specified on the header of the order", "row", "", "")
                        Case -8
                            appendError("There is no " & s.LangS("Client") & " assigned to the selected estimate on the header of the order", "row", "", "")
                        Case Else
                            appendError("The system was not able to create the invoice. " & d.ReturnValue, "row", "", "")
                    End Select
                Else
                    ' The positive return is used directly as the invoice key.
                    invoiceKey = d.ReturnValue
                    f.LogEvent(s, getOrderType(orderKind), purchaseOrderKey, "Prebilled", 0, getOrderType(orderKind) & " " & purchaseOrderNumber & " was prebilled", purchaseOrderNumber)
                End If
            Else
                appendError("Unable to prebill this order", "row", "", "")
            End If

            data("InvoiceKey") = invoiceKey

            Return setResponse()
        End Function

        ''' <summary>
        ''' Prebills one line. It needs the right, Status 4 in parms and a positive detail key. On
        ''' success it rereads the line's order kind, number, line number, invoice number and billed
        ''' amount, logs 'Prebilled Line', and returns the invoice key, number and amount. On
        ''' failure these stay 0, "" and 0.
        ''' </summary>
        Function prebillLine(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim invoiceKey As Long = 0
            Dim invoiceNumber = ""
            Dim AmountBilled As Double

            s.Load("user", userKey)
            ' Status comes from parms itself, not from a header object.
            If s.Right("billingeditinvoice") And u.OverrideBlank(parms("Status"), 0) = 4 And u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0) > 0 Then
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, parms("PurchaseOrderDetailKey"))
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                d.ExecNonQuery("sptPurchaseOrderDetailPrebill")

                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -1
                            appendError("This line item either been billed or has vendor invoices applied", "row", "", "")
                        Case -2
                            appendError("There is no project number specified on the line", "row", "", "")
                        Case -3
                            appendError("There is no " & s.LangS("Client") & " assigned to the selected project on this line", "row", "", "")
                        Case -4
                            appendError("The project for this line item has been closed", "row", "", "")
                        Case Else
                            appendError("The system was not able to create the invoice. " & d.ReturnValue, "row", "", "")
                    End Select
                Else
                    ' Set before the reread, so the key is returned even if the lookup finds
                    ' nothing.
                    invoiceKey = d.ReturnValue

                    Dim sql As String
                    Dim orderKind As Integer
                    Dim lineNumber As Long
                    Dim PurchaseOrderKey As Long
                    Dim PurchaseOrderNumber As String

                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0))

                    sql = "select po.POKind "
                    sql &= " , po.PurchaseOrderKey "
                    sql &= " , po.PurchaseOrderNumber "
                    sql &= " , pod.LineNumber "
                    sql &= " , pod.AmountBilled "
                    sql &= " , i.InvoiceNumber "
                    sql &= " from tPurchaseOrder po (nolock) "
                    sql &= " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
                    ' Outer joins keep the row when the line has no invoice line or invoice, so
                    ' InvoiceNumber can be null and falls back to "".
                    sql &= " left outer join tInvoiceLine il (nolock) on pod.InvoiceLineKey = il.InvoiceLineKey "
                    sql &= " left outer join tInvoice i (nolock) on il.InvoiceKey = i.InvoiceKey "
                    sql &= " where pod.PurchaseOrderDetailKey = @PurchaseOrderDetailKey"

                    Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)

                    If d.Populated Then
                        orderKind = u.OverrideNull(dr.Item("POKind"), 0)
                        lineNumber = u.OverrideNull(dr.Item("LineNumber"), 0)
                        PurchaseOrderKey = u.OverrideNull(dr.Item("PurchaseOrderKey"), 0)
                        PurchaseOrderNumber = u.OverrideNull(dr.Item("PurchaseOrderNumber"), "")
                        invoiceNumber = u.OverrideNull(dr.Item("InvoiceNumber"), "")
                        AmountBilled = u.OverrideNull(dr.Item("AmountBilled"), 0, 2)
                    End If

                    ' With no row found, the event carries kind 0, key 0 and an empty number.
                    f.LogEvent(s, getOrderType(orderKind), PurchaseOrderKey, "Prebilled Line", 0, getOrderType(orderKind) & " " & PurchaseOrderNumber & " line " & lineNumber & " was prebilled", PurchaseOrderNumber)
                End If
            Else
                appendError("Unable to prebill this line", "row", "", "")
            End If

            ' Returned as flat values, so the client can update the line in place without
            ' reloading the order.
            data("InvoiceKey") = invoiceKey
            data("InvoiceNumber") = invoiceNumber
            data("AmountBilled") = AmountBilled

            Return setResponse()
        End Function

        Function closeLine(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim sql As String
            Dim orderClosed As Integer
            Dim lineNumber As Long
            Dim PurchaseOrderKey As Long
            Dim PurchaseOrderNumber As String
            Dim orderKind As Integer
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0))
            d.AddParameter("@Closed", 1)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
            ' No return value is read. The reread below runs whatever the outcome.
            d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")
            data("VoucherKey") = u.OverrideNull(d.GetParameterValue("@VoucherKey"), 0)

            ' Parameters are cleared, and the detail key is rebound for the plain SQL reread.
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0))

            sql = "select po.Closed "
            sql &= " , po.POKind "
            sql &= " , po.PurchaseOrderKey "
            sql &= " , po.PurchaseOrderNumber "
            sql &= " , pod.LineNumber "
            sql &= " from tPurchaseOrder po (nolock) "
            sql &= " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
            sql &= " where pod.PurchaseOrderDetailKey = @PurchaseOrderDetailKey"

            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)

            ' With no row, orderClosed stays 0, and the event names kind 0 with key 0.
            If d.Populated Then
                orderClosed = u.OverrideNull(dr.Item("Closed"), 0)
                orderKind = u.OverrideNull(dr.Item("POKind"), 0)
                lineNumber = u.OverrideNull(dr.Item("LineNumber"), 0)
                PurchaseOrderKey = u.OverrideNull(dr.Item("PurchaseOrderKey"), 0)
                PurchaseOrderNumber = u.OverrideNull(dr.Item("PurchaseOrderNumber"), "")
            End If

            s.Load("user", userKey)
            f.LogEvent(s, getOrderType(orderKind), PurchaseOrderKey, "Line Closed", 0, getOrderType(orderKind) & " " & PurchaseOrderNumber & " line " & lineNumber & " was closed.", PurchaseOrderNumber)

            data("POClosed") = orderClosed

            Return setResponse()
        End Function

        ''' <summary>
        ''' Mail template folder by kind: 1 and 2 give "media", while 0, 4 and any other value give
        ''' "purchasing".
        ''' </summary>
        Function getOrderFolder(ByVal pOKind As Integer) As String
            Select Case pOKind
                Case 0
                    Return "purchasing"
                Case 1
                    Return "media"
                Case 2
                    Return "media"
                Case Else
                    Return "purchasing"
            End Select
        End Function

        ''' <summary>
        ''' Mail page by kind, with Action values set by the callers. Kinds 0, 4 and any other value
        ''' use the purchase order page.
        ''' </summary>
        Function getOrderPage(ByVal pOKind As Integer) As String
            Select Case pOKind
                Case 0
                    Return "email_po.aspx"
                Case 1
                    Return "email_io.aspx"
                Case 2
                    Return "email_bc.aspx"
                Case Else
                    Return "email_po.aspx"
            End Select
        End Function

        ''' <summary>
        ''' Label used in events and mail subjects. Kind 4 has its own label, and unknown kinds read
        ''' as "Purchase Order".
        ''' </summary>
        Function getOrderType(ByVal pOKind As Integer) As String
            Select Case pOKind
                Case 0
                    Return "Purchase Order"
                Case 1
                    Return "Insertion Order"
                Case 2
                    Return "Broadcast Order"
                Case 4
                    Return "Interactive Order"
                Case Else
                    Return "Purchase Order"
            End Select
        End Function

        ''' <summary>
        ''' Entity string for the specification links. Reads and writes both call this function, so
        ''' changing a mapping hides the links already stored under the old string.
        ''' </summary>
        Function getOrderSpecEntity(ByVal pOKind As Integer) As String
            Select Case pOKind
                Case 0
                    Return "PO"
                Case 1
                    Return "IO"
                Case 2
                    Return "BO"
                Case 4
                    Return "INT"
                Case Else
                    Return "PO"
            End Select
        End Function

        Function reopenLine(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim sql As String
            Dim orderClosed As Integer
            Dim lineNumber As Long
            Dim PurchaseOrderKey As Long
            Dim PurchaseOrderNumber As String
            Dim orderKind As Integer
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0))
            d.AddParameter("@Closed", 0)
            d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            d.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
            ' Same procedure as closeLine, told apart only by @Closed.
            d.ExecNonQuery("sptPurchaseOrderDetailChangeClose")

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.OverrideBlank(parms("PurchaseOrderDetailKey"), 0))

            sql = "select po.Closed "
            sql &= " , po.POKind "
            sql &= " , po.PurchaseOrderKey "
            sql &= " , po.PurchaseOrderNumber "
            sql &= " , pod.LineNumber "
            sql &= " from tPurchaseOrder po (nolock) "
            sql &= " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
            sql &= " where pod.PurchaseOrderDetailKey = @PurchaseOrderDetailKey"

            Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)

            If d.Populated Then
                orderClosed = u.OverrideNull(dr.Item("Closed"), 0)
                orderKind = u.OverrideNull(dr.Item("POKind"), 0)
                lineNumber = u.OverrideNull(dr.Item("LineNumber"), 0)
                PurchaseOrderKey = u.OverrideNull(dr.Item("PurchaseOrderKey"), 0)
                PurchaseOrderNumber = u.OverrideNull(dr.Item("PurchaseOrderNumber"), "")
            End If

            s.Load("user", userKey)
            f.LogEvent(s, getOrderType(orderKind), PurchaseOrderKey, "Line Reopened", 0, getOrderType(orderKind) & " " & PurchaseOrderNumber & " line " & lineNumber & " was reopened.", PurchaseOrderNumber)

            ' The order-level Closed value after reopening this line.
            data("POClosed") = orderClosed

            Return setResponse()
        End Function

        Function copyOrder(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim projectKey As Long = u.OverrideBlank(parms("header")("CopyProjectKey"), 0)
            Dim taskKey As Long = u.OverrideBlank(parms("header")("CopyTaskKey"), 0)
            Dim classKey As Long = u.OverrideBlank(parms("header")("CopyClassKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, u.OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
            d.AddParameter("@CreatedByKey", SqlDbType.Int, 16, userKey)
            ' The copy keys have fallback 0, and u.DBValue receives 0 as its second argument.
            d.AddParameter("@CopyProjectKey", SqlDbType.Int, 16, u.DBValue(projectKey, 0))
            d.AddParameter("@CopyTaskKey", SqlDbType.Int, 16, u.DBValue(taskKey, 0))
            d.AddParameter("@CopyClassKey", SqlDbType.Int, 16, u.DBValue(classKey, 0))
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptPurchaseOrderCopy")

            ' Return codes are examined only when d.ErrorCount is 0. Otherwise the method returns
            ' without adding a message.
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -2
                            Call appendError("The Project Status on the project does not allow Expenses to be added", "row", "", "")
                        Case -1
                            Call appendError("This purchase order number has already been used", "row", "", "")
                        Case Else
                            Call appendError("There was a problem copying the purchase order (" & d.ReturnValue & ")", "row", "", "")
                    End Select
                Else
                    data("NewPurchaseOrderKey") = d.GetIdentity("@oIdentity")
                End If
            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Builds four delivery lines from the default address of the project's client. A project
        ''' key of 0, or no row, returns four empty strings.
        ''' </summary>
        Function copyAddressFromClient(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim projectKey As Long = u.OverrideBlank(parms("header")("ProjectKey"), 0)

            Dim deliverTo1 As String = ""
            Dim deliverTo2 As String = ""
            Dim deliverTo3 As String = ""
            Dim deliverTo4 As String = ""
            Dim sql As String

            If projectKey > 0 Then

                sql = "Select c.CompanyName, a.Address1, a.Address2, a.Address3, a.City, a.State, a.PostalCode from tCompany c (nolock) inner join tProject p (nolock) on p.ClientKey = c.CompanyKey "
                sql &= " left outer join tAddress a (nolock) on c.DefaultAddressKey = a.AddressKey"
                sql &= " Where p.ProjectKey = " & projectKey

                d.RemoveParameters()

                Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sql)
                If d.Populated Then
                    deliverTo1 = dr("CompanyName")
                    deliverTo2 = u.OverrideNull(dr("Address1"))
                    If Not IsDBNull(dr("Address2")) Then
                        If Not IsDBNull(dr("Address3")) Then
                            deliverTo3 = dr("Address2") & ", " & dr("Address3")
                        Else
                            deliverTo3 = dr("Address2")
                        End If
                        deliverTo4 = u.OverrideNull(dr("City")) & ", " & u.OverrideNull(dr("State")) & " " & u.OverrideNull(dr("PostalCode"))
                    Else
                        deliverTo3 = u.OverrideNull(dr("City")) & ", " & u.OverrideNull(dr("State")) & " " & u.OverrideNull(dr("PostalCode"))
                    End If
                End If
            End If

            data("DeliverTo1") = deliverTo1
            data("DeliverTo2") = deliverTo2
            data("DeliverTo3") = deliverTo3
            data("DeliverTo4") = deliverTo4

            Return setResponse()

        End Function

        ''' <summary>
        ''' Lists budget warnings for the projects, tasks and items on the saved lines. It fills a
        ''' temp table #items with one row per updated and inserted line, then runs
        ''' spProjectOverBudgetMultiple. Any exception inside the Try leaves the empty DataTable
        ''' created at the start.
        ''' </summary>
        Private Function getBudgetWarnings(ByVal updated As Array, ByVal inserted As Array) As DataTable
            Dim dt As New DataTable

            ' A #temp table lives only on the connection that created it. The connection stays
            ' open from the CREATE to the procedure call and is closed at the end.
            d.AutoCloseConnection = False

            ' Created outside the Try, so a failure here is not caught by this method.
            Dim sql As String = "create table #items(ProjectKey int null, TaskKey int null, ItemKey int null)"
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sql, True)

            Try
                Dim projectKey, taskKey, itemKey As Long
                ' Values of 0 are inserted as 0 when a line has no project, task or item.
                For i As Long = 0 To updated.Length() - 1
                    projectKey = u.OverrideBlank(updated(i)("ProjectKey"), 0)
                    taskKey = u.OverrideBlank(updated(i)("TaskKey"), 0)
                    itemKey = u.OverrideBlank(updated(i)("ItemKey"), 0)

                    sql = "insert #items ( ProjectKey, TaskKey, ItemKey) values ( "
                    sql &= projectKey & ", " & taskKey & ", " & itemKey & ") "

                    d.ExecNonQuery(CommandType.Text, sql, True)
                Next

                For i As Long = 0 To inserted.Length() - 1
                    projectKey = u.OverrideBlank(inserted(i)("ProjectKey"), 0)
                    taskKey = u.OverrideBlank(inserted(i)("TaskKey"), 0)
                    itemKey = u.OverrideBlank(inserted(i)("ItemKey"), 0)

                    sql = "insert #items ( ProjectKey, TaskKey, ItemKey) values ( "
                    sql &= projectKey & ", " & taskKey & ", " & itemKey & ") "

                    d.ExecNonQuery(CommandType.Text, sql, True)
                Next

                ' Runs on the same connection, after all the rows are inserted.
                dt = d.ExecuteDataTable(CommandType.StoredProcedure, "spProjectOverBudgetMultiple")

            Catch ex As Exception

            End Try

            ' Runs whether or not the Try succeeded.
            d.CloseConnection()

            Return dt

        End Function

        ''' <summary>
        ''' Picks the report class by kind: 0 purchase order, 1 insertion, 2 broadcast, others
        ''' purchase order. It builds new report parameters and runs the report with the request. It
        ''' returns the report response's "fileName", which callers resolve under report_files.
        ''' </summary>
        Private Function getReportFile(ByVal request As ASObject, ByVal key As String, Optional ByVal restrictUserKey As Long = 0, Optional ByVal poKind As Integer = 0, Optional ByVal isEmail As Long = 0, Optional ByVal mediaWorksheetKey As Long = 0) As String
            ' Declared without a type, so report.run is bound late, at run time.
            Dim report
            Select Case poKind
                Case 0
                    report = New GALTEVIO.Reports.StandardReports.PurchasingPurchaseOrder
                Case 1
                    report = New GALTEVIO.Reports.StandardReports.MediaInsertionOrder
                Case 2
                    report = New GALTEVIO.Reports.StandardReports.MediaBroadcastOrder
                Case Else
                    report = New GALTEVIO.Reports.StandardReports.PurchasingPurchaseOrder
            End Select

            ' This local parms hides the inherited parms inside this function.
            Dim parms As New ASObject

            parms("PurchaseOrderKeys") = key
            If restrictUserKey > 0 Then
                parms("RestrictUserKey") = restrictUserKey
            End If
            parms("IsEmail") = isEmail
            parms("MediaWorksheetKey") = mediaWorksheetKey

            ' The caller's request object is changed: its "parameters" entry is replaced before
            ' the report runs.
            request("parameters") = parms

            Dim response As ASObject = report.run(request)

            Return response("fileName")
        End Function

        ''' <summary>
        ''' Prepares one import row. Header rows reject an order number already in use and resolve
        ''' IDs to keys. Those keys are GL company, vendor, currency, type, project, class, footer
        ''' text, approver and taxes. The header pushes ExchangeRate, DefaultProjectKey,
        ''' HeaderGLCompanyKey and the tax keys onto every detail row. Detail rows use those values
        ''' to resolve their own keys and derive amounts. Returns True when the row has no errors.
        ''' </summary>
        Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
            Dim projectKey As Long = 0
            Dim glCompanyKey As Long = 0
            Dim vendorKey As Long = 0
            Dim restrictToGLCompany As Boolean = False
            Dim currencyID As String = ""
            Dim exchangeRate As Double = 0
            Dim projectCurrencyID As String = ""
            Dim projectRow As DataRow

            ' The With block gives access to the row's fields, the session settings and the error
            ' list of the validation object.
            With validation
                restrictToGLCompany = .s.RestrictToGLCompany
                If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.Header Then
                    ' A positive result from validPurchaseOrder means the number already exists
                    ' for this company.
                    If f.validPurchaseOrder(.companyKey, CStr(.getFieldValue("PurchaseOrderNumber", 0)), 0, -1) > 0 Then .addRowError("This Order Number has already been used")

                    ' When the session restricts users to GL companies, the GL company is checked
                    ' against the user, and the vendor is then checked within that GL company.
                    If restrictToGLCompany Then
                        glCompanyKey = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey, -1)
                    Else
                        glCompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"), -1)
                    End If
                    .setEntityKey("GLCompanyKey", glCompanyKey, False, "")

                    ' The vendor is restricted only when a GL company actually resolved to a
                    ' positive key.
                    If restrictToGLCompany And glCompanyKey > 0 Then
                        vendorKey = f.ValidVendorRestrict(.companyKey, .getFieldValue("VendorKey"), 0, -1, glCompanyKey, .userKey, "transactions")
                    Else
                        vendorKey = f.ValidVendor(.companyKey, .getFieldValue("VendorKey"), 0, -1)
                    End If
                    .setEntityKey("VendorKey", vendorKey, False, "")

                    ' Currency handling runs only for multi-currency sessions. Result -1 is an
                    ' error, -2 blanks CurrencyID and forces rate 1, and -3 is an error. An empty
                    ' currency also forces rate 1.
                    If .s.Session("MultiCurrency") = 1 Then
                        currencyID = UCase(.getFieldValue("CurrencyID"))
                        If currencyID.Length > 0 Then
                            Select Case f.validCurrency(.companyKey, currencyID)
                                Case -1
                                    .addRowError("Invalid currency")
                                Case -2
                                    .setFieldValue("CurrencyID", "")
                                    .setFieldValue("ExchangeRate", 1)
                                Case -3
                                    .addRowError("You must have a bank account for this currency")
                            End Select
                        Else
                            .setFieldValue("ExchangeRate", 1)
                        End If
                    End If

                    ' A rate of 0 or below becomes 1. The header rate is then copied to every
                    ' detail row for the line conversion.
                    If .getFieldValue("ExchangeRate", 1.0) <= 0 Then .setFieldValue("ExchangeRate", 1)
                    exchangeRate = .getFieldValue("ExchangeRate", 1.0, 6)
                    .setValueOnEveryDetailRow("ExchangeRate", exchangeRate)

                    .setEntityKey("PurchaseOrderTypeKey", f.validPurchaseOrderType(.companyKey, .getFieldValue("PurchaseOrderTypeKey"), -1), False, "")

                    ' The header project becomes the default for detail rows that have no
                    ' ProjectKey column. Its currency becomes the row's PCurrencyID.
                    projectKey = f.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .userKey, ProjectActiveStatus.Active, -1, 1, 0)
                    .setEntityKey("ProjectKey", projectKey, False, "")
                    .setValueOnEveryDetailRow("DefaultProjectKey", projectKey)
                    If projectKey > 0 Then
                        projectRow = f.GetProjectRow(projectKey)
                        projectCurrencyID = u.OverrideBlank(projectRow("CurrencyID"), "")
                        .setFieldValue("PCurrencyID", projectCurrencyID)
                    End If

                    .setEntityKey("ClassKey", f.ValidClassID(.companyKey, .getFieldValue("ClassKey"), -1), False, "")
                    .validLength("Contact", 200)
                    .validDate("PODate")
                    .validDate("DueDate")
                    .validLength("OrderedBy", 200)
                    .setEntityKey("FooterTextKey", f.validStandardText(.companyKey, .getFieldValue("FooterTextKey"), -1), False, "")
                    .setEntityKey("ApprovedByKey", f.validUser(.companyKey, .getFieldValue("ApprovedByKey"), UserType.All, -1, 0), False, "")

                    ' An order imported as approved must name an approver that resolved to a key
                    ' of at least 1.
                    If .validBoolean("Approved", False) Then
                        If .getFieldValue("Approved") Then
                            If .getFieldValue("ApprovedByKey", 0) < 1 Then .addRowError("You may not insert an approved order without a valid approver")
                        End If
                    End If

                    .setEntityKey("SalesTaxKey", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey"), -1), False, "")
                    .setEntityKey("SalesTax2Key", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key"), -1), False, "")

                    ' The detail rows cannot see header fields, so these values are copied onto
                    ' each one.
                    .setValueOnEveryDetailRow("HeaderGLCompanyKey", .getFieldValue("GLCompanyKey", 0))
                    .setValueOnEveryDetailRow("SalesTaxKey", .getFieldValue("SalesTaxKey", 0))
                    .setValueOnEveryDetailRow("SalesTax2Key", .getFieldValue("SalesTax2Key", 0))
                Else
                    ' The GL company comes from the value the header pushed, so header rows must
                    ' be prepared before their detail rows.
                    glCompanyKey = .getFieldValue("HeaderGLCompanyKey", 0)

                    ' Without a ProjectKey column, the header's default project is used, with -1
                    ' as the fallback argument.
                    If Not .columnExists("ProjectKey") Then
                        projectKey = .getFieldValue("DefaultProjectKey", -1)
                    Else
                        projectKey = f.ValidProject(.companyKey, .getFieldValue("ProjectKey"), .userKey, ProjectActiveStatus.Active, -1, 1, 0)
                    End If
                    .setEntityKey("ProjectKey", projectKey, False, "")
                    If projectKey > 0 Then
                        projectRow = f.GetProjectRow(projectKey)
                        projectCurrencyID = u.OverrideNull(projectRow("CurrencyID"), "")
                        .setFieldValue("PCurrencyID", projectCurrencyID)
                    End If

                    ' A project rate of 0 or below, or the lack of a project currency, sets
                    ' PExchangeRate to 1.
                    If .getFieldValue("PExchangeRate", 1.0) <= 0 Or .getFieldValue("PCurrencyID").Length = 0 Then .setFieldValue("PExchangeRate", 1)

                    ' A negative project key triggers the "valid Project Number" error. 0 skips
                    ' task validation, and a positive key validates the task within that project.
                    If .columnExists("TaskKey") Then
                        If projectKey < 0 Then
                            .addRowError("You may not specify a Task ID without providing a valid Project Number")
                        ElseIf projectKey > 0 Then
                            .setEntityKey("TaskKey", f.ValidTask(projectKey, .getFieldValue("TaskKey"), TaskRestriction.None, -1), False, "")
                        End If
                    End If

                    .setEntityKey("FieldSetKey", f.validPurchaseOrderLineType(.companyKey, .getFieldValue("FieldSetKey"), -2), False, "")

                    ' The office and item checks follow the same GL company restriction as the
                    ' header vendor.
                    If restrictToGLCompany And glCompanyKey > 0 Then
                        .setEntityKey("OfficeKey", f.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), -1, glCompanyKey, 0, "transactions"), False, "")
                    Else
                        .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey"), -1), False, "")
                    End If

                    .setEntityKey("DepartmentKey", f.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey"), -1), False, "")

                    If restrictToGLCompany And glCompanyKey > 0 Then
                        .setEntityKey("ItemKey", f.ValidItemRestrict(.companyKey, .getFieldValue("ItemKey"), GALTEVIO.Framework.ItemType.All, -1, glCompanyKey, 0, "transactions"), False, "")
                    Else
                        .setEntityKey("ItemKey", f.ValidItem(.companyKey, .getFieldValue("ItemKey"), GALTEVIO.Framework.ItemType.All, -1), False, "")
                    End If

                    .setEntityKey("ClassKey", f.ValidClassID(.companyKey, .getFieldValue("ClassKey"), -1), False, "")
                    .validBoolean("Taxable", False)
                    .validBoolean("Taxable2", False)
                    .validNumber("SalesTax1Amount", 0, False)
                    .validNumber("SalesTax2Amount", 0, False)
                    .validNumber("Quantity", 0, False)
                    .validLength("UnitDesc", 30)
                    .validBoolean("Billable", False)
                    .validNumber("GrossAmount", 0, False)
                    .validNumber("TotalCost", 0, False)

                    ' PTotalCost and BillableCost are the line's TotalCost and GrossAmount
                    ' converted with the order and project rates.
                    Dim projectTotalCost As Double = .convertLineAmount("TotalCost", "ExchangeRate", "PExchangeRate")
                    Dim projectGrossAmount As Double = .convertLineAmount("GrossAmount", "ExchangeRate", "PExchangeRate")
                    .setFieldValue("PTotalCost", projectTotalCost)
                    .setFieldValue("BillableCost", projectGrossAmount)

                    ' A tax amount column turns the matching Taxable flag on. It also requires the
                    ' header's matching sales tax key on the row.
                    If .columnExists("SalesTax1Amount") And .getFieldValue("Taxable", 0) = 0 Then .setFieldValue("Taxable", 1)
                    If .columnExists("SalesTax2Amount") And .getFieldValue("Taxable2", 0) = 0 Then .setFieldValue("Taxable2", 1)
                    If .columnExists("SalesTax1Amount") And .getFieldValue("SalesTaxKey", 0) = 0 Then .addRowError("You may not specify a sales tax amount without a valid Sales Tax ID")
                    If .columnExists("SalesTax2Amount") And .getFieldValue("SalesTax2Key", 0) = 0 Then .addRowError("You may not specify a sales tax 2 amount without a valid Sales Tax 2 ID")
                    ' When either component is positive, SalesTaxAmount is their sum. Example:
                    ' 3.50 and 1.25 give 4.75.
                    If .getFieldValue("SalesTax1Amount", 0.0) > 0 Or .getFieldValue("SalesTax2Amount", 0.0) > 0 Then .setFieldValue("SalesTaxAmount", .getFieldValue("SalesTax1Amount", 0.0) + .getFieldValue("SalesTax2Amount", 0.0))
                End If

                Return Not .rowErrorsExist
            End With
        End Function

        ''' <summary>
        ''' Checks the required fields of one import row. Header rows always need VendorKey, PODate
        ''' and OrderedBy, plus GL company and class when the session settings require them. Detail
        ''' rows need a task (only when a ProjectKey column exists), and an item, department, class
        ''' and office as the settings require. Returns True when the row has no errors.
        ''' </summary>
        Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
            Dim validationFunctions As New Functions

            With validation
                If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.Header Then
                    .required("VendorKey")
                    If .s.RequireGLCompanies Then .required("GLCompanyKey")
                    If .s.RequireClasses Then .required("ClassKey")
                    .required("PODate")
                    .required("OrderedBy")
                Else
                    ' The task is required only for rows that carry their own ProjectKey column.
                    ' Rows using the header's default project skip it.
                    If .s.RequireTasks And .columnExists("ProjectKey") Then .required("TaskKey")
                    If .s.RequireItems Then .required("ItemKey")
                    If .s.RequireDepartments Then .required("DepartmentKey")
                    If .s.RequireClasses Then .required("ClassKey")
                    If .s.RequireOffices Then .required("OfficeKey")
                End If

                Return Not .rowErrorsExist
            End With
        End Function
    End Class
End Namespace
