' Exposes insertion orders through an HTTP API. GET returns one order by encrypted key or a list
' by search text. DELETE works only when an app setting allows it. POST and PUT accept batches of
' at most 100 entries, turn each into an EDI import record and report success or failure per
' entry. Single-order reads go through LoadAPIDetail, which classifies the outcome as allowed,
' denied or not found and builds either a legacy or a camel-cased record. Every handler reports
' through the inherited errors, data, gridKey and append/setup helpers rather than returning
' values.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Framework.Utility
Imports WJAPP.Modules.Media

Namespace WJAPP.API
Public Class InsertionOrders : Inherits APIBase

    Sub New(ByVal path As String)
        Me.path = path
    End Sub

    ''' <summary>
    ''' Deletes one order named by the purchaseOrderKey query parameter. Access denial is checked
    ''' before response errors, so a denied caller gets 403 even if the response also carries
    ''' errors.
    ''' </summary>
    Public Overrides Sub deleteHandler()

        ' A missing or unconvertible setting falls back to False, so deletes stay disabled unless
        ' AllowAPIDeletes is explicitly true.
        Dim allowDeletes As Boolean = u.convertBoolean(u.getAppSetting("AllowAPIDeletes"), False)

        If Not allowDeletes Then
            responseInvalid()
            Return
        End If

        Dim ad As New InsertionOrder
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Dim hIO As New ASObject

        Try
            ' Each of the three nested checks adds "-504" when it fails: no query string at all,
            ' no purchaseOrderKey parameter, or an empty one.
            If request.QueryString.HasKeys Then
                If request.QueryString("purchaseOrderKey") IsNot Nothing Then
                    If request.QueryString("purchaseOrderKey").Length > 0 Then

                        req.clearParams()
                        ' The client sends the key in encrypted form, the same form POST and PUT
                        ' hand back through Encrypt, so it is decrypted before use.
                        req.addParam("PurchaseOrderKey", Decrypt(request.QueryString("purchaseOrderKey")))
                        req.addParam("lists", "")
                        Dim resp As ASObject = ad.deleteData(req)

                        ' accessDenied is a flag set on the InsertionOrder instance by the call,
                        ' so it can only be read after deleteData has run.
                        If ad.accessDenied Then
                            appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                            APIBase.setupResponse(context, StatusCodes.FORBIDDEN, 0, "application/json")
                        ElseIf resp Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(resp) Then
                            appendError("Insertion order could not be deleted.", "", 0, StatusCodes.BAD_REQUEST)
                            APIBase.setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                        Else
                            hIO.Add("message", "Insertion Order Deleted.")

                            appendSuccess(hIO)
                        End If
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Else
                errors.Add("-504")
            End If

        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500, 0)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Reads orders in one of two modes. If purchaseOrderKey is present it takes precedence, and
    ''' searchFor is ignored even when both are supplied. Both modes put their result under the same
    ''' "purchaseOrder" key.
    ''' </summary>
    Public Overrides Sub getHandler()

        Dim io As New InsertionOrder
        ' This request object is only used by the search branch; the key branch builds its own
        ' inside LoadAPIDetail.
        Dim req As New RemoteObjectRequest(companyKey, userKey)

        Try
            If request.QueryString.HasKeys Then

                If request.QueryString("purchaseOrderKey") IsNot Nothing Then
                    If request.QueryString("purchaseOrderKey").Length > 0 Then
                        ' Passing True selects the legacy record shape, so GET returns the
                        ' original PascalCase field names rather than the camel-cased form.
                        Dim detailResult = LoadAPIDetail(Decrypt(request.QueryString("purchaseOrderKey")), True)
                        If detailResult.Status = APIEntityDetailStatus.Allowed Then
                            data.Add("purchaseOrder", detailResult.Record)
                        ElseIf detailResult.Status = APIEntityDetailStatus.AccessDenied Then
                            appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                            APIBase.setupResponse(context, StatusCodes.FORBIDDEN, 0, "application/json")
                        Else
                            appendError("Insertion order not found.", "", 0, StatusCodes.NOT_FOUND)
                            APIBase.setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                        End If

                    Else
                        ' A present but empty purchaseOrderKey ends here with "-504", even when a
                        ' usable searchFor is also supplied.
                        errors.Add("-504")
                    End If
                ElseIf IsNothing(request.QueryString("searchFor")) = False Then
                    If request.QueryString("searchFor").Length > 0 Then
                        req.clearParams()
                        req.addParam("searchText", request.QueryString("searchFor"))
                        Dim resp As ASObject = io.getList(req)
                        ' Assumes the list response has a data entry holding a "purchaseorders"
                        ' table; if that structure is missing, the exception is reported by the
                        ' catch below as an unknown error.
                        Dim ds As DataTable = resp.Item("data")("purchaseorders")

                        data.Add("purchaseOrder", getArrayListFromDataTable(ds, Nothing, Nothing))
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Else
                errors.Add("-504")
            End If

        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500, 0)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads one order and classifies the result. The checks run in order: access denied, then an
    ''' errored or dataless response, then a missing or non-ASObject purchaseOrder, then a shape
    ''' builder returning Nothing. Every failure after the access check is reported as not found.
    ''' Edit-detail fields and the conversation count are added only once a record exists.
    ''' </summary>
    Friend Function LoadAPIDetail(ByVal key As Long, Optional legacyShape As Boolean = False) As APIEntityDetailResult
        Dim io As New InsertionOrder
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        req.addParam("PurchaseOrderKey", key)
        req.addParam("lists", String.Empty)

        Dim resp As ASObject = io.getData(req)

        ' Checked before the response itself, so a denied load is never reported as not found.
        If io.accessDenied Then
            Return APIEntityDetailResult.DeniedResult("insertionorders", key)
        End If

        If resp Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(resp) OrElse Not resp.ContainsKey("data") Then
            Return APIEntityDetailResult.NotFoundResult("insertionorders", key)
        End If

        Dim respData As ASObject = TryCast(resp.Item("data"), ASObject)
        If respData Is Nothing OrElse Not respData.ContainsKey("purchaseOrder") OrElse Not TypeOf respData("purchaseOrder") Is ASObject Then
            Return APIEntityDetailResult.NotFoundResult("insertionorders", key)
        End If

        Dim io_info As ASObject
        If legacyShape Then
            io_info = generateLegacyIOResponse(respData)
        Else
            io_info = generateIOResponse(respData)
        End If
        If io_info Is Nothing Then
            Return APIEntityDetailResult.NotFoundResult("insertionorders", key)
        End If

        addOrderEditDetailFields(io_info, respData, 1)
        ' The conversation count is best-effort; a failure there leaves the record without the
        ' field instead of failing the load.
        addConversationCount(io_info, io, key)

        Return APIEntityDetailResult.AllowedResult("insertionorders", key, io_info)
    End Function

    ''' <summary>
    ''' Any exception from the count request is swallowed on purpose, so a failing count call never
    ''' blocks the order detail.
    ''' </summary>
    Private Sub addConversationCount(ByVal record As ASObject, ByVal insertionOrder As InsertionOrder, ByVal key As Long)

        Try
            Dim req As New RemoteObjectRequest(companyKey, userKey)
            req.clearParams()
            req.addParam("PurchaseOrderKey", key)
            addConversationCountField(record, insertionOrder.getConversationCount(req))
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Writes conversationCount only when it parses as a non-negative integer. For example, a value
    ''' of 7 or "7" becomes 7, while "-1", "abc", Nothing or an absent key leaves the record
    ''' untouched. ToString lets numeric and string values parse alike.
    ''' </summary>
    Private Sub addConversationCountField(ByVal record As ASObject, ByVal responseObject As ASObject)
        If record Is Nothing OrElse responseObject Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(responseObject) OrElse Not responseObject.ContainsKey("data") Then Return
        Dim respData As ASObject = TryCast(responseObject("data"), ASObject)
        If respData Is Nothing OrElse Not respData.ContainsKey("conversationCount") OrElse respData("conversationCount") Is Nothing Then Return
        Dim conversationCount As Integer
        If Integer.TryParse(respData("conversationCount").ToString(), conversationCount) AndAlso conversationCount >= 0 Then
            record("conversationCount") = conversationCount
        End If
    End Sub

    ''' <summary>
    ''' Processes a batch of orders. Over 100 entries returns 429 with "-900", and an empty array
    ''' returns 400 with "-901"; in both cases nothing is processed. Otherwise each entry is handled
    ''' on its own, so one request can mix successes and failures: 100 entries are processed, 101
    ''' are all rejected.
    ''' </summary>
    Public Overrides Sub postHandler()

        ' Does the incoming message contains any data to process?
        Dim ei As New EDI(EDI.ImportType.InsertionOrders, companyKey, userKey)
        Dim ediRecord As New ASObject
        Dim result As New ASObject
        Dim response As New ASObject
        Dim POKey As Long = 0
        If parms("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors("-900", "purchaseOrder", 0))
            appendError(response)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
        ElseIf parms("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors("-901", "purchaseOrder", 0))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
        Else
            For Each entry As ASObject In parms("array")
                ' The same three objects are reused for every entry, so they are reset at the top
                ' of each iteration to keep one entry's fields out of the next.
                response.Clear()
                result.Clear()
                ediRecord.Clear()
                POKey = 0

                addIOFields(ediRecord, entry)
                ' Parent-child mode is set on the EDI processor before every ProcessData call.
                ei.parentChildMode = True
                result = ei.ProcessData(ediRecord, False)
                ' A blank PurchaseOrderKey becomes 0, and only a positive key is encrypted into
                ' the response, so failed creates carry no key.
                POKey = u.OverrideBlank(result("PurchaseOrderKey"), 0, "")
                If POKey > 0 Then
                    response.Add("purchaseOrderKey", Encrypt(POKey))
                End If
                ' The presence of "errors" decides both the response content and whether it is
                ' appended as an error or a success; on success the submitted entry is echoed back
                ' as data.
                If result.ContainsKey("errors") Then
                    response.Add("error", responseErrors(result, "purchaseOrder", StatusCodes.BAD_REQUEST))
                Else
                    response.Add("data", entry)
                End If

                If result.ContainsKey("errors") Then
                    ' When the failing entry carries a gridKey, it is copied to the inherited
                    ' gridKey before the error is appended.
                    If u.OverrideBlank(entry("gridKey")).Length > 0 Then
                        gridKey = entry("gridKey")
                    End If
                    appendError(response)
                Else
                    appendSuccess(response)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Same batch rules and per-entry flow as postHandler, with one extra step. An entry whose
    ''' purchaseOrderNumber already exists for the company is rejected with "-902" and skipped
    ''' before EDI runs. An entry without a number skips that check and is processed normally.
    ''' </summary>
    Public Overrides Sub putHandler()

        ' Does the incoming message contains any data to process?
        Dim ei As New EDI(EDI.ImportType.InsertionOrders, companyKey, userKey)
        Dim ediRecord As New ASObject
        Dim result As New ASObject
        Dim response As New ASObject
        Dim POKey As Long = 0

        If parms("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors("-900", "purchaseOrder", 0))
            appendError(response)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
        ElseIf parms("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors("-901", "purchaseOrder", 0))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
        Else
            For Each entry As ASObject In parms("array")
                response.Clear()
                result.Clear()
                ediRecord.Clear()
                POKey = 0

                If u.OverrideBlank(entry("purchaseOrderNumber")).Length > 0 Then
                    If doesPONumberExist(entry("purchaseOrderNumber")) = True Then
                        response.Add("error", responseErrors("-902", "purchaseorder", 0))
                        If u.OverrideBlank(entry("gridKey")).Length > 0 Then
                            gridKey = entry("gridKey")
                        End If
                        appendError(response)
                        ' Skips EDI processing for this entry only; the rest of the batch
                        ' continues.
                        Continue For
                    End If
                End If

                addIOFields(ediRecord, entry)
                ei.parentChildMode = True
                result = ei.ProcessData(ediRecord, False)
                POKey = u.OverrideBlank(result("PurchaseOrderKey"), 0, "")
                If POKey > 0 Then
                    response.Add("purchaseOrderKey", Encrypt(POKey))
                End If
                If result.ContainsKey("errors") Then
                    response.Add("error", responseErrors(result, "purchaseorder", StatusCodes.BAD_REQUEST))
                Else
                    response.Add("data", entry)
                End If

                If result.ContainsKey("errors") Then
                    If u.OverrideBlank(entry("gridKey")).Length > 0 Then
                        gridKey = entry("gridKey")
                    End If
                    appendError(response)
                Else
                    appendSuccess(response)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Copies API field names from src into the EDI field names in dest, for example vendorID to
    ''' VendorKey and trafficInstructions to DeliveryInstructions. Custom fields and detail rows are
    ''' copied too. Both parameters are ByRef, but only dest's contents and the detail entries'
    ''' importMap are changed.
    ''' </summary>
    Private Sub addIOFields(ByRef dest As ASObject, ByRef src As ASObject)
        Dim al As New ArrayList
        Dim detailEntry As New ASObject
        Dim customFieldSetKey As Long = 0
        Dim templateCustomFieldSetKey As Long

        dest("isImport") = isImport

        addField(dest, src, "Active", "active", False, Nothing)
        addField(dest, src, "ApprovedByKey", "approvedBy", False, Nothing)
        addField(dest, src, "Approved", "approved", False, Nothing)
        addField(dest, src, "BudgetName", "budgetName", False, Nothing)
        addField(dest, src, "ClassKey", "classKey", False, Nothing)
        addField(dest, src, "CompanyMediaKey", "companyMediaID", False, Nothing)
        addField(dest, src, "CurrencyID", "currencyID", False, Nothing)
        addField(dest, src, "FieldSetKey", "fieldGroupID", False, Nothing)
        addField(dest, src, "PurchaseOrderNumber", "purchaseOrderNumber", False, Nothing)
        addField(dest, src, "PurchaseOrderTypeKey", "purchaseOrderType", False, Nothing)
        addField(dest, src, "VendorKey", "vendorID", False, Nothing)
        addField(dest, src, "ProjectKey", "projectNumber", False, Nothing)
        addField(dest, src, "Contact", "contact", False, Nothing)
        addField(dest, src, "PODate", "pODate", False, Nothing)
        addField(dest, src, "DueDate", "dueDate", False, Nothing)
        addField(dest, src, "ExchangeRate", "exchangeRate", False, Nothing)
        addField(dest, src, "OrderedBy", "orderedBy", False, Nothing)
        addField(dest, src, "HeaderTextKey", "headerTextID", False, Nothing)
        addField(dest, src, "FooterTextKey", "footerTextID", False, Nothing)
        addField(dest, src, "MediaEstimateKey", "mediaEstimateID", False, Nothing)
        addField(dest, src, "OrderDisplayMode", "orderDisplayMode", False, Nothing)
        addField(dest, src, "PrebillAt", "prebillAt", False, Nothing)
        addField(dest, src, "SalesTaxKey", "salesTaxID", False, Nothing)
        addField(dest, src, "SalesTax2Key", "salesTax2ID", False, Nothing)
        addField(dest, src, "GLCompanyKey", "glCompany", False, Nothing)
        addField(dest, src, "Description", "description", False, Nothing)
        addField(dest, src, "SpecialInstructions", "specialInstructions", False, Nothing)
        addField(dest, src, "DeliveryInstructions", "trafficInstructions", False, Nothing)

        ' customFieldSetKey stays 0 when no fieldGroupID is given; otherwise the set ID is
        ' validated for the company, with -1 passed as the last argument.
        If IsNothing(src("fieldGroupID")) = False Then customFieldSetKey = ag.validFieldSetID(companyKey, src("fieldGroupID"), -1)
        addCustomFields("PO_Header", "CF_PO_Header_", dest, src, "CF", "CustomFieldKey", customFieldSetKey)

        ' Add details
        If src.ContainsKey("details") Then
            Dim rc As Integer = 0
            For Each entry As ASObject In src("details")
                ' The header's importMap is copied onto each detail entry in src, so detail
                ' mapping sees the same map as the header.
                If src.ContainsKey("importMap") Then
                    entry("importMap") = src("importMap")
                End If
                detailEntry = New ASObject
                ' rc counts down per detail and is passed with True for LaborBudgetDetailKey: the
                ' first detail gets -1, the second -2, the third -3.
                rc = rc - 1
                addField(detailEntry, entry, "LaborBudgetDetailKey", "laborBudgetDetailKey", True, rc)
                addField(detailEntry, entry, "ProjectKey", "projectNumber", False, Nothing)
                addField(detailEntry, entry, "FieldSetKey", "fieldGroupID", False, Nothing)
                addField(detailEntry, entry, "Billable", "billable", False, Nothing)
                addField(detailEntry, entry, "ClassKey", "classKey", False, Nothing)
                addField(detailEntry, entry, "DepartmentKey", "departmentID", False, Nothing)
                addField(detailEntry, entry, "DetailOrderDate", "detailOrderStartDate", False, Nothing)
                addField(detailEntry, entry, "DetailOrderEndDate", "detailOrderEndDate", False, Nothing)
                addField(detailEntry, entry, "ItemKey", "itemID", False, Nothing)
                addField(detailEntry, entry, "TaskKey", "taskID", False, Nothing)
                addField(detailEntry, entry, "ShortDescription", "shortDescription", False, Nothing)
                addField(detailEntry, entry, "LongDescription", "longDescription", False, Nothing)
                addField(detailEntry, entry, "OfficeKey", "officeID", False, Nothing)
                addField(detailEntry, entry, "Quantity", "quantity", False, Nothing)
                addField(detailEntry, entry, "UnitCost", "unitCost", False, Nothing)
                addField(detailEntry, entry, "Markup", "markup", False, Nothing)
                addField(detailEntry, entry, "TotalCost", "totalCost", False, Nothing)
                addField(detailEntry, entry, "PExchangeRate", "pExchangeRate", False, Nothing)
                addField(detailEntry, entry, "GrossAmount", "grossAmount", False, Nothing)
                addField(detailEntry, entry, "SalesTax1Amount", "salesTax1Amount", False, Nothing)
                addField(detailEntry, entry, "SalesTax2Amount", "salesTax2Amount", False, Nothing)
                addField(detailEntry, entry, "UserDate1", "spaceClose", False, Nothing)
                addField(detailEntry, entry, "UserDate2", "materialsDue", False, Nothing)
                addField(detailEntry, entry, "UserDate3", "userDate3", False, Nothing)
                addField(detailEntry, entry, "UserDate4", "userDate4", False, Nothing)
                addField(detailEntry, entry, "UserDate5", "userDate5", False, Nothing)
                addField(detailEntry, entry, "UserDate6", "userDate6", False, Nothing)
                addField(detailEntry, entry, "UnitDescription", "unitDescription", False, Nothing)
                addField(detailEntry, entry, "ChildGridKey", "childGridKey", False, Nothing)

                ' Reset to 0 explicitly when a detail has no fieldGroupID, because the variable
                ' lives outside the loop and would otherwise keep the previous detail's key.
                If IsNothing(entry("fieldGroupID")) = False Then templateCustomFieldSetKey = ag.validFieldSetID(companyKey, entry("fieldGroupID"), -1) Else templateCustomFieldSetKey = 0
                addCustomFieldsForDetailRows("PO_Detail", "CF_PO_Detail_", detailEntry, entry, "CF", "CustomFieldKey", templateCustomFieldSetKey)

                al.Add(detailEntry)
            Next
            ' A "details" key with no entries still produces an empty array here.
            dest.Add("details", al.ToArray)
        End If

    End Sub

    ''' <summary>
    ''' Builds the legacy response by adding fields to the purchaseOrder ASObject and returning that
    ''' same object. The added keys are vendor fields, the project key, lines, SpecSheets,
    ''' NotifyItems and Attachments, all in PascalCase. Returns Nothing when purchaseOrder is
    ''' missing or not an ASObject.
    ''' </summary>
    Private Function generateLegacyIOResponse(PODetails As ASObject) As ASObject

        Dim response_info As ASObject

        If PODetails Is Nothing OrElse Not PODetails.ContainsKey("purchaseOrder") Then
            Return Nothing
        End If
        response_info = TryCast(PODetails("purchaseOrder"), ASObject)
        If response_info Is Nothing Then
            Return Nothing
        End If

        setVendorResponseFields(response_info, If(response_info.ContainsKey("VendorKey"), response_info("VendorKey"), Nothing), If(response_info.ContainsKey("VendorID"), response_info("VendorID"), Nothing), If(response_info.ContainsKey("CompanyName"), response_info("CompanyName"), Nothing), "")

        setProjectResponseKey(response_info, If(response_info.ContainsKey("ProjectKey"), response_info("ProjectKey"), Nothing))

        ' Defaults to an empty array so the legacy record always has a "lines" entry, even when
        ' the response has none.
        Dim lines As Object = If(PODetails.ContainsKey("lines"), PODetails("lines"), New Object() {})
        addProjectResponseKeys(lines)
        response_info("lines") = lines

        Dim specDataTable As DataTable = Nothing
        ' TryCast leaves the table Nothing when the entry is absent or not a DataTable; the
        ' summary helper receives Nothing in that case, and the recipients and attachments steps
        ' follow the same rule.
        If PODetails.ContainsKey("specifications") Then specDataTable = TryCast(PODetails("specifications"), DataTable)
        response_info("SpecSheets") = getSpecSheetSummaries(specDataTable)

        Dim recipientDataTable As DataTable = Nothing
        If PODetails.ContainsKey("recipients") Then recipientDataTable = TryCast(PODetails("recipients"), DataTable)
        response_info("NotifyItems") = getOrderNotifyItems(recipientDataTable)

        ' Let's get the attachment media response object
        Dim attachmentDataTable As DataTable = Nothing
        If PODetails.ContainsKey("attachments") Then attachmentDataTable = TryCast(PODetails("attachments"), DataTable)
        Dim amc As New AttachmentMediaService(companyKey, userKey)
        response_info("Attachments") = amc.BuildAttachmentList(attachmentDataTable)

        Return response_info
    End Function

    ''' <summary>
    ''' Builds the camel-cased response from purchaseOrder, adding camel-cased lines, specSheets,
    ''' notifyItems and attachments. Returns Nothing under the same conditions as the legacy
    ''' builder.
    ''' </summary>
    Private Function generateIOResponse(PODetails As ASObject) As ASObject
        If PODetails Is Nothing OrElse Not PODetails.ContainsKey("purchaseOrder") Then
            Return Nothing
        End If

        Dim response_info As ASObject = TryCast(PODetails("purchaseOrder"), ASObject)
        If response_info Is Nothing Then Return Nothing

        Dim canonicalResponse As ASObject = camelCaseASObject(response_info)
        normalizeCanonicalOrderKeys(canonicalResponse)

        ' Vendor values are read from the original PascalCase record, because the camel-cased copy
        ' no longer has keys named VendorKey, VendorID or CompanyName.
        setVendorResponseFields(canonicalResponse, If(response_info.ContainsKey("VendorKey"), response_info("VendorKey"), Nothing), If(response_info.ContainsKey("VendorID"), response_info("VendorID"), Nothing), If(response_info.ContainsKey("CompanyName"), response_info("CompanyName"), Nothing), "")

        Dim canonicalLines As New ArrayList()
        If PODetails.ContainsKey("lines") Then
            Dim lines = TryCast(PODetails("lines"), System.Collections.IEnumerable)
            If lines IsNot Nothing Then
                For Each line In lines
                    Dim lineObject = TryCast(line, ASObject)
                    ' Line items that are not ASObjects are skipped silently, and missing or
                    ' non-enumerable lines yield an empty list.
                    If lineObject Is Nothing Then Continue For
                    Dim canonicalLine = camelCaseASObject(lineObject)
                    normalizeCanonicalOrderKeys(canonicalLine)
                    canonicalLines.Add(canonicalLine)
                Next
            End If
        End If
        canonicalResponse("lines") = canonicalLines

        Dim specDataTable As DataTable = Nothing
        If PODetails.ContainsKey("specifications") Then specDataTable = TryCast(PODetails("specifications"), DataTable)
        canonicalResponse("specSheets") = getSpecSheetSummaries(specDataTable)

        Dim recipientDataTable As DataTable = Nothing
        If PODetails.ContainsKey("recipients") Then recipientDataTable = TryCast(PODetails("recipients"), DataTable)
        canonicalResponse("notifyItems") = getOrderNotifyItems(recipientDataTable)

        ' Let's get the attachment media response object
        Dim attachmentDataTable As DataTable = Nothing
        If PODetails.ContainsKey("attachments") Then attachmentDataTable = TryCast(PODetails("attachments"), DataTable)
        Dim amc As New AttachmentMediaService(companyKey, userKey)
        canonicalResponse("attachments") = amc.BuildAttachmentList(attachmentDataTable)

        Return canonicalResponse
    End Function

    ''' <summary>
    ''' Renames gLCompanyKey to glCompanyKey. For example, { gLCompanyKey: 5 } becomes {
    ''' glCompanyKey: 5 }. Records without that key, or Nothing, are left unchanged.
    ''' </summary>
    Private Shared Sub normalizeCanonicalOrderKeys(ByVal record As ASObject)
        If record Is Nothing OrElse Not record.ContainsKey("gLCompanyKey") Then Return

        record("glCompanyKey") = record("gLCompanyKey")
        record.Remove("gLCompanyKey")
    End Sub

    ''' <summary>
    ''' Checks whether a purchase order number already exists for the current company by running
    ''' sptPurchaseOrderGet on the shared data helper d. Returns True only when the helper reports
    ''' Populated and the first table has at least one row.
    ''' </summary>
    Private Function doesPONumberExist(poNumber) As Boolean

        doesPONumberExist = False

        ' Clears any parameters left on the shared helper by earlier calls so they are not sent
        ' with this procedure.
        d.RemoveParameters(False)
        d.AddParameter("@PurchaseOrderNumber", poNumber, 0, 0)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        Dim ds As DataSet = d.ExecuteDataset("sptPurchaseOrderGet")
        If d.Populated = True Then
            Dim dt As DataTable = ds.Tables.Item(0)
            If dt.Rows.Count > 0 Then
                doesPONumberExist = True
            End If
        End If

    End Function

End Class
End Namespace
