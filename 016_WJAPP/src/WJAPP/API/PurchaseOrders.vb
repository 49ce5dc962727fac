' Exposes purchase orders over the API: a GET by encrypted key or by text search, a DELETE by key
' that runs only when an app setting permits it, and POST/PUT batches that feed up to 100 orders
' each through the EDI importer. Each handler reads either the HTTP query string or the parsed
' parms payload and reports results through the inherited errors, data, appendSuccess and
' appendError members. A GET by key goes through LoadAPIDetail, which fetches the order, checks
' access, reshapes it with generatePOResponse, and then adds edit fields and a conversation count.
' Before ProcessData is called, each written item is mapped through addPOFields into the
' importer's field names.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class PurchaseOrders
  Inherits APIBase

  ''' <summary>
  ''' Overload new to provide file path value
  ''' </summary>
  Public Sub New(path As String)
    Me.path = path
  End Sub

  ''' <summary>
  ''' Deletes one purchase order named by the encrypted purchaseOrderKey query value. A missing or
  ''' empty key adds error -504, and any exception is reported as an unknown error rather than
  ''' rethrown.
  ''' </summary>
  Public Overrides Sub deleteHandler()
    ' Deletes stay off unless the AllowAPIDeletes setting converts to True; False is the fallback
    ' passed to convertBoolean, and a refusal is sent through responseInvalid.
    Dim deletesAllowed As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

    If Not deletesAllowed Then
      responseInvalid()
    Else
      Dim purchaseOrder As New Modules.Media.BroadcastOrder
      ' This local request is the remote-object call payload and shadows the HTTP request field,
      ' which is why the query string is read through Me.request.
      Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
      Dim result As New ASObject

      Try
        If Me.request.QueryString.HasKeys() Then
          If Me.request.QueryString("purchaseOrderKey") IsNot Nothing Then
            If Me.request.QueryString("purchaseOrderKey").Length > 0 Then
              request.clearParams()
              ' The key arrives encrypted and is decrypted before it reaches
              ' Modules.Media.BroadcastOrder.deleteData, along with an empty lists parameter.
              request.addParam("PurchaseOrderKey", Decrypt(Me.request.QueryString("purchaseOrderKey")))
              request.addParam("lists", "")
              purchaseOrder.deleteData(request)
              result.Add("message", "Purchase Order Deleted.")
              appendSuccess(result)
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
        appendError("Unknown error: " & ex.Message)
      Finally

      End Try
    End If
  End Sub

  ''' <summary>
  ''' Serves either one order or a search list. Because purchaseOrderKey takes precedence, searchFor
  ''' is read only when the key parameter is absent altogether; any other query shape, or an empty
  ''' value, yields error -504.
  ''' </summary>
  Public Overrides Sub getHandler()
    Dim orders As New Modules.Purchasing.PurchaseOrder
    Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)


    Try
      If Me.request.QueryString.HasKeys() Then
        If Me.request.QueryString("purchaseOrderKey") IsNot Nothing Then
          If Me.request.QueryString("purchaseOrderKey").Length > 0 Then
            ' If the decrypted key is not numeric, CLng throws and the catch reports an unknown
            ' error instead of a not-found response.
            Dim detailResult As APIEntityDetailResult = LoadAPIDetail(CLng(Decrypt(Me.request.QueryString("purchaseOrderKey"))))
            ' An Allowed status returns the reshaped record under purchaseOrder. AccessDenied maps
            ' to 403, and every other status maps to 404, each with its own message.
            If detailResult.Status = APIEntityDetailStatus.Allowed Then
              data.Add("purchaseOrder", detailResult.Record)
            ElseIf detailResult.Status = APIEntityDetailStatus.AccessDenied Then
              appendError("Access denied.", , , StatusCodes.FORBIDDEN)
              setupResponse(context, StatusCodes.FORBIDDEN)
            Else
              appendError("Purchase order not found.", , , StatusCodes.NOT_FOUND)
              setupResponse(context, StatusCodes.NOT_FOUND)
            End If
          Else
            errors.Add("-504")
          End If
        ElseIf Not IsNothing(Me.request.QueryString("searchFor")) Then
          If Me.request.QueryString("searchFor").Length > 0 Then
            request.clearParams()
            request.addParam("searchText", Me.request.QueryString("searchFor"))

            ' The search passes only searchText. The DataTable found at data.purchaseorders is
            ' flattened to an array under the same purchaseOrder key that single records use.
            Dim result As ASObject = orders.getList(request)
            Dim dt As DataTable = result("data")("purchaseorders")

            data.Add("purchaseOrder", getArrayListFromDataTable(dt))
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
      appendError("Unknown error: " & ex.Message)
    Finally

    End Try

  End Sub

  ''' <summary>
  ''' Get a purchase order by ID for this company.
  ''' API Detail format version.
  ''' </summary>
  Friend Function LoadAPIDetail(ByVal key As Long) As APIEntityDetailResult
    Dim purchaseOrders As New Modules.Purchasing.PurchaseOrder
    Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

    Dim result As com.TheSilentGroup.Fluorine.ASObject

    request.addParam("PurchaseOrderKey", key)
    request.addParam("lists", String.Empty)

    result = purchaseOrders.getData(request)
    ' Access denial is checked before the result content, so a denied request is reported as
    ' denied whatever came back. A null result, response errors or a missing data entry all count
    ' as not found.
    If purchaseOrders.accessDenied Then
      Return APIEntityDetailResult.DeniedResult("purchaseorders", key)
    ElseIf result Is Nothing OrElse GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(result) OrElse Not result.ContainsKey("data") Then
      Return APIEntityDetailResult.NotFoundResult("purchaseorders", key)
    End If

    ' The data entry must be an ASObject that holds a purchaseOrder ASObject; anything else is
    ' treated as not found rather than raising a cast error.
    Dim dataObject As ASObject = TryCast(result("data"), ASObject)
    If dataObject Is Nothing OrElse Not dataObject.ContainsKey("purchaseOrder") OrElse Not TypeOf dataObject("purchaseOrder") Is ASObject Then
      Return APIEntityDetailResult.NotFoundResult("purchaseorders", key)
    End If

    Dim detailRecord As ASObject = generatePOResponse(dataObject)
    If detailRecord Is Nothing Then
      Return APIEntityDetailResult.NotFoundResult("purchaseorders", key)
    End If

    ' The extra fields are added only after generatePOResponse has produced a record, and the
    ' conversation count reuses the module instance that loaded the order.
    addOrderEditDetailFields(detailRecord, dataObject)
    addConversationCount(detailRecord, purchaseOrders, key)

    Return APIEntityDetailResult.AllowedResult("purchaseorders", key, detailRecord)
  End Function

  ''' <summary>
  ''' Adds conversationCount to the record when the module can supply it. Every exception is
  ''' swallowed, so a failed count never stops the detail response.
  ''' </summary>
  Private Sub addConversationCount(ByVal record As ASObject, ByVal purchaseOrder As Modules.Purchasing.PurchaseOrder, ByVal key As Long)
    Try
      Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

      request.clearParams()
      request.addParam("PurchaseOrderKey", key)
      addConversationCountField(record, purchaseOrder.getConversationCount(request))

    Catch ex As Exception

    Finally

    End Try
  End Sub

  ''' <summary>
  ''' Writes the count only when the response has no errors, carries a data ASObject with a non-null
  ''' conversationCount, and that value parses to a non-negative integer. For example, "3" sets 3,
  ''' while "-1" or "abc" leaves the field absent.
  ''' </summary>
  Private Sub addConversationCountField(ByVal record As ASObject, ByVal responseObject As ASObject)
    Dim intConversationCount As Integer

    If record Is Nothing OrElse responseObject Is Nothing OrElse GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(responseObject) OrElse Not responseObject.ContainsKey("data") Then
      Return
    Else
      Dim result As ASObject = TryCast(responseObject("data"), ASObject)
      If result Is Nothing OrElse Not result.ContainsKey("conversationCount") OrElse result("conversationCount") Is Nothing Then
        Return
      ElseIf Integer.TryParse(result("conversationCount").ToString, intConversationCount) AndAlso intConversationCount >= 0 Then
        record("conversationCount") = intConversationCount
      End If
    End If
  End Sub

  ''' <summary>
  ''' Creates orders from parms("array") through the EDI importer in parent-child mode. An empty
  ''' batch is rejected with -901 and 400, and a batch over 100 items is rejected with -900 and 429;
  ''' a batch of 100 is processed, while 101 is refused whole.
  ''' </summary>
  Public Overrides Sub postHandler()

    Dim edi As New WJAPP.Framework.EDI(Framework.EDI.ImportType.PurchaseOrders, companyKey, userKey)
    Dim dict As New ASObject
    Dim resp As New ASObject
    Dim result As New ASObject
    Dim poKey As Long = 0

    If parms("array").Length > 100 Then
      result.Clear()
      result.Add("error", responseErrors("-900", "purchaseorder"))
      appendError(result)
      setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
    ElseIf parms("array").Length = 0 Then
      result.Clear()
      result.Add("error", responseErrors("-901", "purchaseorder"))
      appendError(result)
      setupResponse(context, StatusCodes.BAD_REQUEST)
    Else
      ' Each item is handled on its own: the shared dict, resp and result objects are cleared
      ' first, and one item's errors do not stop the items after it.
      For Each itm As ASObject In parms("array")
        result.Clear()
        resp.Clear()
        dict.Clear()
        poKey = 0
        addPOFields(dict, itm)
        edi.parentChildMode = True
        resp = edi.ProcessData(dict)
        ' A positive PurchaseOrderKey from the importer is encrypted into the item's result, and
        ' this happens whether or not the response also carries errors.
        poKey = u.OverrideBlank(resp("PurchaseOrderKey"), 0L)
        If poKey > 0 Then
          result.Add("purchaseOrderKey", Encrypt(poKey))
        End If
        ' On errors, the result carries the formatted errors with status 400, and a non-empty
        ' gridKey from the item is stored in the inherited gridKey field before appendError runs.
        ' Otherwise the submitted item is echoed back as data.
        If resp.ContainsKey("errors") Then
          result.Add("error", responseErrors(resp, "purchaseorder", StatusCodes.BAD_REQUEST))
        Else
          result.Add("data", itm)
        End If
        If resp.ContainsKey("errors") Then
          If u.OverrideBlank(itm("gridKey")).Length > 0 Then gridKey = itm("gridKey")
          appendError(result)
        Else
          appendSuccess(result)
        End If
      Next
    End If

  End Sub

  ''' <summary>
  ''' Uses the same batch limits and per-item EDI flow as postHandler. Whether an item updates or
  ''' creates an order is decided by ProcessData and the mapped fields.
  ''' </summary>
  Public Overrides Sub putHandler()
    Dim edi As New WJAPP.Framework.EDI(Framework.EDI.ImportType.PurchaseOrders, companyKey, userKey)
    Dim dict As New ASObject
    Dim resp As New ASObject
    Dim result As New ASObject
    Dim poKey As Long = 0

    If parms("array").Length > 100 Then
      result.Clear()
      result.Add("error", responseErrors("-900", "purchaseorder"))
      appendError(result)
      setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
    ElseIf parms("array").Length = 0 Then
      result.Clear()
      result.Add("error", responseErrors("-901", "purchaseorder"))
      appendError(result)
      setupResponse(context, StatusCodes.BAD_REQUEST)
    Else
      For Each itm As ASObject In parms("array")
        result.Clear()
        resp.Clear()
        dict.Clear()
        poKey = 0
        addPOFields(dict, itm)
        edi.parentChildMode = True
        resp = edi.ProcessData(dict)
        poKey = u.OverrideBlank(resp("PurchaseOrderKey"), 0L)
        If poKey > 0 Then
          result.Add("purchaseOrderKey", Encrypt(poKey))
        End If
        If resp.ContainsKey("errors") Then
          result.Add("error", responseErrors(resp, "purchaseorder", StatusCodes.BAD_REQUEST))
        Else
          result.Add("data", itm)
        End If
        If resp.ContainsKey("errors") Then
          If u.OverrideBlank(itm("gridKey")).Length > 0 Then gridKey = itm("gridKey")
          appendError(result)
        Else
          appendSuccess(result)
        End If
      Next
    End If
  End Sub
  ''' <summary>
  ''' Copies each API field (the camelCase second name) from src into the importer's key (the first
  ''' name) on dest. It also sets the isImport flag, adds header custom fields and, when src has
  ''' details, builds an array of line objects.
  ''' </summary>
  Private Sub addPOFields(ByRef dest As ASObject, ByRef src As ASObject)
    dest("isImport") = isImport
    Dim details As New ArrayList
    Dim detail As New ASObject
    Dim productLineFieldGroupKey As Long = 0
    Dim lineCustomFieldGroupKey As Long = 0

    addField(dest, src, "BudgetName", "budgetName")
    addField(dest, src, "Active", "active")
    addField(dest, src, "ApprovedByKey", "approvedBy")
    addField(dest, src, "Approved", "approved")
    addField(dest, src, "CurrencyID", "currencyID")
    addField(dest, src, "Description", "description")
    addField(dest, src, "ExchangeRate", "exchangeRate")
    addField(dest, src, "FieldSetKey", "fieldGroupID")
    addField(dest, src, "GLCompanyKey", "glCompanyID")
    addField(dest, src, "PurchaseOrderNumber", "purchaseOrderNumber")
    addField(dest, src, "VendorKey", "vendorID")
    addField(dest, src, "PurchaseOrderTypeKey", "purchaseOrderType")
    addField(dest, src, "ProjectKey", "projectNumber")
    addField(dest, src, "Contact", "contact")
    addField(dest, src, "PODate", "pODate")
    addField(dest, src, "DueDate", "dueDate")
    addField(dest, src, "OrderedBy", "orderedBy")
    addField(dest, src, "HeaderTextKey", "headerTextID")
    addField(dest, src, "FooterTextKey", "footerTextID")
    addField(dest, src, "SalesTaxKey", "salesTaxID")
    addField(dest, src, "SalesTax2Key", "salesTax2ID")
    addField(dest, src, "SpecialInstructions", "specialInstructions")
    addField(dest, src, "DeliveryInstructions", "trafficInstructions")
    addField(dest, src, "ClassKey", "classID")
    addField(dest, src, "ClassKey", "classKey", True)

    ' The header custom-field group is whatever ag.validFieldSetID returns for fieldGroupID, and
    ' it stays 0 when src has no fieldGroupID.
    If Not IsNothing(src("fieldGroupID")) Then productLineFieldGroupKey = ag.validFieldSetID(companyKey, src("fieldGroupID"))

        addCustomFields("PO_Header", "CF_PO_Header_", dest, src, "CF", "CustomFieldKey", productLineFieldGroupKey)

    If src.ContainsKey("details") Then
      Dim lineNum As Integer = 0

      For Each itm As ASObject In src("details")
        ' The header's importMap is copied onto every line, so line-level mapping sees the same
        ' map as the header.
        If src.ContainsKey("importMap") Then itm("importMap") = src("importMap")

        detail = New ASObject
        ' lineNum counts down from -1, so the first line passes -1 to the LaborBudgetDetailKey
        ' mapping, the second passes -2, and so on.
        lineNum -= 1

        addField(detail, itm, "LaborBudgetDetailKey", "laborBudgetDetailKey", True, lineNum)
        addField(detail, itm, "FieldSetKey", "fieldGroupID")
        addField(detail, itm, "OfficeKey", "officeID")
        addField(detail, itm, "OfficeKey", "officeKey")
        addField(detail, itm, "DepartmentKey", "departmentID")
        addField(detail, itm, "ItemKey", "itemID")
        addField(detail, itm, "TaskKey", "taskID")
        addField(detail, itm, "ShortDescription", "shortDescription")
        addField(detail, itm, "LongDescription", "longDescription")
        addField(detail, itm, "Quantity", "quantity")
        addField(detail, itm, "UnitCost", "unitCost")
        addField(detail, itm, "Markup", "markup")
        addField(detail, itm, "PExchangeRate", "pExchangeRate")
        addField(detail, itm, "ProjectKey", "projectNumber")
        addField(detail, itm, "UnitDescription", "unitDescription")
        addField(detail, itm, "Billable", "billable")
        addField(detail, itm, "TotalCost", "totalCost")
        addField(detail, itm, "GrossAmount", "grossAmount")
        addField(detail, itm, "SalesTax1Amount", "salesTax1Amount")
        addField(detail, itm, "SalesTax2Amount", "salesTax2Amount")
        addField(detail, itm, "UnitCost", "unitCost")
        addField(detail, itm, "UnitRate", "unitRate")
        addField(detail, itm, "ClassKey", "classID")
        addField(detail, itm, "ClassKey", "classKey", True)
        addField(detail, itm, "ChildGridKey", "childGridKey")

        ' lineCustomFieldGroupKey is declared outside the loop and never reset. A line without
        ' fieldGroupID therefore reuses the key resolved for an earlier line, or 0 if no line had
        ' one.
        If Not IsNothing(itm("fieldGroupID")) Then lineCustomFieldGroupKey = ag.validFieldSetID(companyKey, itm("fieldGroupID"))

                addCustomFieldsForDetailRows("PO_Detail", "CF_PO_Detail_", detail, itm, "CF", "CustomFieldKey", lineCustomFieldGroupKey)

        details.Add(detail)
      Next

      ' Lines are stored as an array under details only when src has a details entry; otherwise
      ' dest gets no details key.
      dest.Add("details", details.ToArray)
    End If
  End Sub

  ''' <summary>
  ''' Builds the API shape of a loaded order: the header is camel-cased, vendor fields are set, and
  ''' lines, spec sheets, recipients and attachments are attached. Returns Nothing when the
  ''' purchaseOrder entry is missing or is not an ASObject.
  ''' </summary>
  Private Function generatePOResponse(ByVal PODetails As ASObject) As ASObject
        Dim response As ASObject
        Dim responseData As ASObject
        Dim responseLines As ArrayList
        Dim specSheets As DataTable
        Dim notifyItems As DataTable
        Dim attachments As DataTable

        If PODetails Is Nothing OrElse PODetails.ContainsKey("purchaseOrder") = False Then Return Nothing

        response = TryCast(PODetails("purchaseOrder"), ASObject)
        If response Is Nothing Then Return Nothing

        responseData = camelCaseASObject(response)

        ' Each of VendorKey, VendorID and CompanyName is passed as Nothing when the header lacks
        ' that key.
        setVendorResponseFields(responseData, If(response.ContainsKey("VendorKey"), response("VendorKey"), Nothing), If(response.ContainsKey("VendorID"), response("VendorID"), Nothing), If(response.ContainsKey("CompanyName"), response("CompanyName"), Nothing))

        responseLines = New ArrayList

        If PODetails.ContainsKey("lines") Then
            Dim colLines As IEnumerable = TryCast(PODetails("lines"), IEnumerable)
            If colLines IsNot Nothing Then
                ' Only ASObject entries are kept. A missing or non-enumerable lines value leaves
                ' an empty list, so the response always includes lines.
                For Each objLine In colLines
                    Dim poData As ASObject = TryCast(objLine, ASObject)
                    If poData IsNot Nothing Then
                        responseLines.Add(camelCaseASObject(poData))
                    End If
                Next
            End If
        End If
        responseData("lines") = responseLines

        specSheets = Nothing
        ' When an entry is missing or is not a DataTable, Nothing is passed to the builder for
        ' that section, and that builder decides what the section then contains.
        If PODetails.ContainsKey("specifications") Then specSheets = TryCast(PODetails("specifications"), DataTable)
        responseData("specSheets") = getSpecSheetSummaries(specSheets)

        notifyItems = Nothing
        If PODetails.ContainsKey("recipients") Then notifyItems = TryCast(PODetails("recipients"), DataTable)
        responseData("notifyItems") = getOrderNotifyItems(notifyItems)

        attachments = Nothing
        If PODetails.ContainsKey("attachments") Then attachments = TryCast(PODetails("attachments"), DataTable)
        Dim attachmentService As New Framework.Utility.AttachmentMediaService(companyKey, userKey)
        responseData("attachments") = attachmentService.BuildAttachmentList(attachments)
        Return responseData
    End Function

End Class
End Namespace
