' Serves estimate records through four handlers that override APIBase's delete, get, post and put
' methods. GET decrypts the estimateKey query value and loads the record through LoadAPIDetail.
' generateEstimateResponse then turns the estimate header and its DataTables into one nested
' camelCase object, with keys encrypted. POST and PUT take a batch of 1 to 100 items from
' parms("array"). For each item, addEstimateFields maps the request fields to import field names,
' and the EDI import in parent-child mode processes the entry, with success or error reported per
' item. DELETE is refused unless an app setting allows it, and it reads the estimate first so the
' delete call gets the loaded record.
Imports System.Linq
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO

Namespace WJAPP.API

    ''' <summary>
    ''' The handlers report results by appending to data, errors and the response helpers, which the
    ''' class uses without declaring, rather than by returning values.
    ''' </summary>
    Public Class Estimates : Inherits APIBase

        ''' <summary>
        ''' The base constructor runs first, then the path argument is stored in the path member;
        ''' nothing else in this class reads it.
        ''' </summary>
        Public Sub New(ByVal path As String)
            MyBase.New()

            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()
            ' Deletes are refused unless the AllowAPIDeletes setting converts to True. With the
            ' setting off, the request is answered as invalid before any estimate is loaded.
            Dim allowDelete As Boolean = CBool(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False))
            If Not allowDelete Then
                responseInvalid()
                Exit Sub
            End If

            Dim estimateBO As New WJAPP.Modules.Projects.Estimate(True)
            Dim rrco As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim result As New ASObject
            Dim rr As New ASObject

            Try

                ' Each of the three missing-key cases (no query keys, no estimateKey, or an empty
                ' estimateKey) adds the same error code and deletes nothing.
                If request.QueryString.HasKeys Then

                    If request.QueryString("estimateKey") IsNot Nothing Then
                        If request.QueryString("estimateKey").Length > 0 Then
                            ' The key arrives encrypted, the same form generateEstimateResponse
                            ' emits. A value that does not decrypt to a number throws, and the
                            ' Catch below reports it as an unknown error.
                            Dim estimateKey As Long = CLng(Decrypt(request.QueryString("estimateKey")))
                            Dim rr1 As New ASObject
                            Dim result1 As New ASObject

                            'Let's get the Estimate key, then delete.
                            rrco.clearParams()
                            rrco.addParam("EstimateKey", estimateKey)
                            rrco.addParam("lists", String.Empty)
                            ' The estimate is read first because deleteData is given the loaded
                            ' "estimate" record. If getData returns no "data" entry, the indexing
                            ' on the next steps throws and falls into the Catch.
                            result1 = estimateBO.getData(rrco)
                            ' Parameters are cleared so the "lists" parameter used for the read is
                            ' not sent with the delete.
                            rrco.clearParams()
                            rrco.addParam("EstimateKey", Decrypt(request.QueryString("estimateKey")))
                            rrco.addParam("estimate", result1("data")("estimate"))
                            estimateBO.deleteData(rrco)

                            ' The success message is appended only when deleteData returns without
                            ' throwing.
                            result.Add("message", "Estimate Deleted.")
                            appendSuccess(result)
                        Else
                            'key is an empty string.
                            errors.Add("-504")
                        End If
                    Else
                        'Missing Key
                        errors.Add("-504")
                    End If
                Else
                    'key is missing all together
                    errors.Add("-504")
                End If

            Catch ex As Exception
                ' Every exception in the handler ends here as a single error text built from the
                ' exception message.
                appendError([String].Concat("Unknown error: ", ex.Message))
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' When the query string has no keys or estimateKey is blank, the handler adds nothing to
        ''' data or errors and simply returns.
        ''' </summary>
        Public Overrides Sub getHandler()

            Dim result As New ASObject
            Dim estimateBO As New WJAPP.Modules.Projects.Estimate(True)
            Dim estimateKey As Long = 0
            Dim getResponse As APIEntityDetailResult
            Dim rrco As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim rr As New ASObject
            Try
                If request.QueryString.HasKeys Then
                    If u.OverrideBlank(request.QueryString("estimateKey")).Length > 0 Then
                        estimateKey = CLng(Decrypt(request.QueryString("estimateKey")))

                        ' LoadAPIDetail returns one of three statuses. Allowed puts the built
                        ' record under "estimate", AccessDenied reports denial, and any other
                        ' status is answered as not found.
                        getResponse = LoadAPIDetail(estimateKey)
                        If getResponse.Status = APIEntityDetailStatus.Allowed Then
                            data.Add("estimate", getResponse.Record)
                        ElseIf getResponse.Status = APIEntityDetailStatus.AccessDenied Then
                            appendAccessDenied("estimate")
                        Else
                            ' Only the not-found branch sets the HTTP status code here; the
                            ' access-denied branch leaves that to appendAccessDenied.
                            appendError("Estimate not found.", "", 0, StatusCodes.NOT_FOUND)
                            setupResponse(context, StatusCodes.NOT_FOUND)
                        End If

                        ' Exit Sub inside the Try still passes through the empty Finally block.
                        Exit Sub

                    End If
                End If
            Catch ex As Exception
                appendError([String].Concat("Unknown error: ", ex.Message))
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' Friend, so other code in the same assembly can load an estimate's API shape. It returns
        ''' a status plus a record instead of writing to the response, which keeps it separate from
        ''' getHandler's reporting.
        ''' </summary>
        Friend Function LoadAPIDetail(key As Long) As APIEntityDetailResult
            Dim estimateBO As New WJAPP.Modules.Projects.Estimate(True)
            Dim rrco As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            rrco.addParam("EstimateKey", key)
            rrco.addParam("lists", String.Empty)
            Dim result As ASObject = estimateBO.getData(rrco)
            ' Access denial is checked before the result itself, so a denied read reports denial
            ' even if the result is also empty or carries errors.
            If estimateBO.accessDenied Then Return APIEntityDetailResult.DeniedResult("estimates", key)
            ' A Nothing result, a result with errors, or one without a "data" entry all produce
            ' the same not-found status.
            If result Is Nothing OrElse GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(result) OrElse Not result.ContainsKey("data") Then Return APIEntityDetailResult.NotFoundResult("estimates", key)
            Dim qr As ASObject = result("data")
            Return APIEntityDetailResult.AllowedResult("estimates", key, generateEstimateResponse(qr))
        End Function


        ''' <summary>
        ''' The batch size decides the path. More than 100 items answers 429 and an empty array
        ''' answers 400, with nothing imported in either case. Otherwise every item is imported on
        ''' its own, so a failing item does not stop later ones.
        ''' </summary>
        Public Overrides Sub postHandler()
            Dim appImportBO As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.ProjectEstimates,
                                                       companyKey,
                                                       userKey)
            Dim entry As New ASObject
            Dim importResponse As New ASObject
            Dim response As New ASObject
            If parms("array").Length > 100 Then
                'exceeded the quantity limit
                response.Clear()
                response.Add("error", responseErrors("-900", "glAccountUpdate"))
                appendError(response)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                'no data
                response.Clear()
                response.Add("error", responseErrors("-901", "glAccountUpdate"))
                appendError(response)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                ' Set once before the loop, because each entry built below is an estimate header
                ' that may carry a "details" array of child rows.
                appImportBO.parentChildMode = True
                For Each arrayItem As Object In parms("array")
                    response.Clear()
                    importResponse.Clear()
                    ' entry must be emptied for each item because addEstimateFields adds "details"
                    ' with Add, and ASObject's Add throws when the key already exists from the
                    ' previous item.
                    entry.Clear()

                    addEstimateFields(entry, arrayItem)

                    ' A missing estimateKey is written back onto the request item as 0 and mapped
                    ' to EstimateKey. The zero therefore reaches the import and also appears in
                    ' the echoed data on success.
                    If arrayItem("estimateKey") Is Nothing Then
                        arrayItem("estimateKey") = 0
                        addField(entry, arrayItem, "EstimateKey", "estimateKey")
                    End If
                    ' Two keys of the import's reply are checked. "key" becomes an encrypted
                    ' EstimateKey in the response, and "errors" turns this item's report into an
                    ' error.
                    importResponse = appImportBO.ProcessData(entry)
                    'see if the call returned a key. If so, it was added
                    If importResponse.ContainsKey("key") Then
                        'add or update the response key field
                        response.Add("EstimateKey", Encrypt(importResponse("key")))
                    End If

                    'See if there are errors in the response. If there are, report them, otherwise
                    If importResponse.ContainsKey("errors") Then
                        ' gridKey is set before responseErrors is called, and only when the item
                        ' supplies a non-blank gridKey. Otherwise the value left by an earlier
                        ' item stays in place.
                        If u.OverrideBlank(arrayItem("gridKey")).Length > 0 Then
                            gridKey = CStr(arrayItem("gridKey"))
                        End If
                        response.Add("error", responseErrors(importResponse, "estimateUpdate", StatusCodes.BAD_REQUEST))
                        appendError(response)
                    Else
                        ' On success the request item itself is echoed back, not the saved record;
                        ' a newly assigned key is reported only through EstimateKey.
                        response.Add("data", arrayItem)
                        appendSuccess(response)
                    End If

                Next

            End If
        End Sub

        ''' <summary>
        ''' Runs the same steps as postHandler. Nothing here passes the HTTP verb to the import, so
        ''' POST and PUT send identical entries for identical input.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim appImportBO As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.ProjectEstimates,
                                                       companyKey,
                                                       userKey)
            Dim entry As New ASObject
            Dim importResponse As New ASObject
            Dim response As New ASObject
            ' The same limits as POST apply: more than 100 items gives 429 and zero items gives
            ' 400.
            If parms("array").Length > 100 Then
                'exceeded the quantity limit
                response.Clear()
                response.Add("error", responseErrors("-900", "glAccountUpdate"))
                appendError(response)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                'no data
                response.Clear()
                response.Add("error", responseErrors("-901", "glAccountUpdate"))
                appendError(response)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                appImportBO.parentChildMode = True
                For Each arrayItem As Object In parms("array")
                    response.Clear()
                    importResponse.Clear()
                    entry.Clear()

                    addEstimateFields(entry, arrayItem)

                    ' As in POST, a missing estimateKey becomes 0 on both the item and the entry.
                    If arrayItem("estimateKey") Is Nothing Then
                        arrayItem("estimateKey") = 0
                        addField(entry, arrayItem, "EstimateKey", "estimateKey")
                    End If
                    ' Each item is imported separately, so earlier items in the batch stay
                    ' processed even when a later one reports errors.
                    importResponse = appImportBO.ProcessData(entry)
                    'see if the call returned a key. If so, it was added
                    If importResponse.ContainsKey("key") Then
                        'add or update the response key field
                        response.Add("EstimateKey", Encrypt(importResponse("key")))
                    End If

                    'See if there are errors in the response. If there are, report them, otherwise
                    If importResponse.ContainsKey("errors") Then
                        If u.OverrideBlank(arrayItem("gridKey")).Length > 0 Then
                            gridKey = CStr(arrayItem("gridKey"))
                        End If
                        response.Add("error", responseErrors(importResponse, "estimateUpdate", StatusCodes.BAD_REQUEST))
                        appendError(response)
                    Else
                        response.Add("data", arrayItem)
                        appendSuccess(response)
                    End If

                Next

            End If
        End Sub


        ''' <summary>
        ''' Builds the API record from the "estimate" header plus the DataTables "estimateService",
        ''' "estimateTaskLaborSummary", "estimateTaskLaborSummary2", "task" and
        ''' "estimateTaskExpense". These five are indexed directly and must be present, while
        ''' "address" and "estimateNotify" are checked with ContainsKey first. Every key field
        ''' leaves encrypted.
        ''' </summary>
        Private Function generateEstimateResponse(Estimate As ASObject) As ASObject
            Dim result As New ASObject
            Dim kr As New ASObject
            Dim e01 As ASObject = Estimate("estimate")


            ' The key is encrypted so the client receives the same form that getHandler and
            ' deleteHandler decrypt.
            result.Add("estimateKey", (Encrypt(e01("EstimateKey"))))
            result.Add("estimateName", u.OverrideBlank(e01("EstimateName")))
            result.Add("estimateNumber", u.OverrideBlank(e01("EstimateNumber")))
            result.Add("estType", u.OverrideBlank(e01("EstType")))
            ' The raw EstType stays in estType, and its text label is added beside it. For
            ' example, EstType 3 gives "By Task And Person".
            result.Add("estTypeDescription", getEstimateTypeDescription(e01("EstType")))
            result.Add("revision", u.OverrideBlank(e01("Revision")))
            result.Add("changeOrder", u.OverrideBlank(e01("ChangeOrder")))
            result.Add("contactName", u.OverrideBlank(e01("PrimaryContactName")))
            ' nullableValue returns Nothing for a header field that is missing or DBNull, so the
            ' output carries a null instead of throwing or passing DBNull on.
            result.Add("primaryContactEmail", nullableValue(e01, "PrimaryContactEmail"))
            result.Add("projectNumber", u.OverrideBlank(e01("ProjectNumber")))
            setProjectResponseKey(result, e01("ProjectKey"))
            result.Add("estimateDate", u.OverrideBlank(e01("EstimateDate")))
            result.Add("deliveryDate", nullableValue(e01, "DeliveryDate"))
            result.Add("dateAdded", nullableValue(e01, "DateAdded"))
            result.Add("dateUpdated", nullableValue(e01, "DateUpdated"))
            result.Add("dateCreated", nullableValue(e01, "DateCreated"))
            result.Add("estDescription", u.OverrideBlank(e01("EstDescription")))
            ' TemplateName is emitted twice, under estTemplateName and estimateTemplateName, and
            ' each key uses a different helper.
            result.Add("estTemplateName", u.OverrideBlank(e01("TemplateName")))
            result.Add("estimateTemplateName", nullableValue(e01, "TemplateName"))
            result.Add("layoutName", nullableValue(e01, "LayoutName"))
            result.Add("purchaseOrderTypeName", nullableValue(e01, "PurchaseOrderTypeName"))
            result.Add("userDefined1", u.OverrideBlank(e01("UserDefined1")))
            result.Add("userDefined2", u.OverrideBlank(e01("UserDefined2")))
            result.Add("userDefined3", u.OverrideBlank(e01("UserDefined3")))
            result.Add("userDefined4", u.OverrideBlank(e01("UserDefined4")))
            result.Add("userDefined5", u.OverrideBlank(e01("UserDefined5")))
            result.Add("userDefined6", u.OverrideBlank(e01("UserDefined6")))
            result.Add("userDefined7", u.OverrideBlank(e01("UserDefined7")))
            result.Add("userDefined8", u.OverrideBlank(e01("UserDefined8")))
            result.Add("userDefined9", u.OverrideBlank(e01("UserDefined9")))
            result.Add("userDefined10", u.OverrideBlank(e01("UserDefined10")))
            result.Add("salesTaxID", u.OverrideBlank(e01("SalesTaxID")))
            result.Add("salesTax2ID", u.OverrideBlank(e01("SalesTax2ID")))
            result.Add("salesTaxName", nullableValue(e01, "SalesTaxName"))
            result.Add("salesTaxRate", nullableValue(e01, "TaxRate"))
            result.Add("salesTaxAmount", nullableValue(e01, "SalesTaxAmount"))
            result.Add("salesTax2Name", nullableValue(e01, "SalesTax2Name"))
            result.Add("salesTax2Rate", nullableValue(e01, "Tax2Rate"))
            result.Add("salesTax2Amount", nullableValue(e01, "SalesTax2Amount"))
            result.Add("enteredByName", nullableValue(e01, "EnteredByName"))
            result.Add("enteredByEmail", nullableValue(e01, "EnteredByEmail"))
            result.Add("internalApproverName", u.OverrideBlank(e01("InternalApproverName")))
            result.Add("internalApproverEmail", nullableValue(e01, "InternalApproverEmail"))
            result.Add("internalApproval", u.OverrideBlank(e01("InternalApproval")))
            result.Add("internalStatus", nullableValue(e01, "InternalStatus"))
            result.Add("internalApprovalStatus", nullableValue(e01, "InternalApprovalStatus"))
            result.Add("internalComments", nullableValue(e01, "InternalComments"))
            result.Add("internalSubmitComments", nullableValue(e01, "InternalSubmitComments"))
            result.Add("internalDueDate", u.OverrideBlank(e01("InternalDueDate")))
            result.Add("externalApproverName", nullableValue(e01, "ExternalApproverName"))
            result.Add("externalApproverEmail", nullableValue(e01, "ExternalApproverEmail"))
            result.Add("externalApproval", nullableValue(e01, "ExternalApproval"))
            result.Add("externalStatus", nullableValue(e01, "ExternalStatus"))
            result.Add("externalApprovalStatus", nullableValue(e01, "ExternalApprovalStatus"))
            result.Add("externalComments", nullableValue(e01, "ExternalComments"))
            result.Add("externalDueDate", nullableValue(e01, "ExternalDueDate"))
            result.Add("hours", nullableValue(e01, "Hours"))
            ' LaborGross appears under both laborGross and totalLabor; ExpenseGross is likewise
            ' repeated as grossExpenses two lines below.
            result.Add("laborGross", nullableValue(e01, "LaborGross"))
            result.Add("totalLabor", nullableValue(e01, "LaborGross"))
            result.Add("laborNet", nullableValue(e01, "LaborNet"))
            result.Add("expenseGross", nullableValue(e01, "ExpenseGross"))
            result.Add("grossExpenses", nullableValue(e01, "ExpenseGross"))
            result.Add("expenseNet", nullableValue(e01, "ExpenseNet"))
            result.Add("expenseTotal", nullableValue(e01, "ExpenseTotal"))
            result.Add("contingency", nullableValue(e01, "Contingency"))
            result.Add("contingencyTotal", nullableValue(e01, "ContingencyTotal"))
            result.Add("estimateTotal", nullableValue(e01, "EstimateTotal"))
            result.Add("taxableTotal", nullableValue(e01, "TaxableTotal"))
            result.Add("totalWithTax", nullableValue(e01, "TotalWithTax"))
            ' The result is null only when both fields are missing; a single missing field counts
            ' as 0. For example, EstimateTotal 1000 with no ContingencyTotal gives 1000.
            result.Add("totalWithContingency", addNullableDecimals(e01, "EstimateTotal", "ContingencyTotal"))
            ' For example, TotalWithTax 1080 and ContingencyTotal 50 give a grandTotal of 1130.
            result.Add("grandTotal", addNullableDecimals(e01, "TotalWithTax", "ContingencyTotal"))
            result.Add("currencyID", nullableValue(e01, "CurrencyID"))
            result.Add("laborTaxable", nullableValue(e01, "LaborTaxable"))
            result.Add("laborTaxableDescription", getLaborTaxableDescription(e01("LaborTaxable")))
            result.Add("includeInForecast", nullableValue(e01, "IncludeInForecast"))
            result.Add("multipleQty", nullableValue(e01, "MultipleQty"))
            result.Add("approvedQty", nullableValue(e01, "ApprovedQty"))
            result.Add("useRateLevel", nullableValue(e01, "UseRateLevel"))

            ' Copies header columns Expense1 through Expense6 to expense1 through expense6, each
            ' null when missing.
            For expenseIndex As Integer = 1 To 6
                result.Add("expense" & CStr(expenseIndex), nullableValue(e01, "Expense" & CStr(expenseIndex)))
            Next

            ' Billing address and notification fields are added before the child tables, so those
            ' keys always exist even when the tables are empty.
            addBillingAddressFields(result, e01, Estimate)
            addNotificationFields(result, Estimate)

            Dim eservices As New ArrayList
            Dim dt1 As DataTable = Estimate("estimateService")
            Dim service As ASObject
            For Each dr As DataRow In dt1.Rows
                service = New ASObject
                ' Only the two keys are encrypted. The other service columns are copied as stored,
                ' so a DBNull in them passes through unchanged, unlike the nullableValue fields.
                service.Add("estimateKey", Encrypt(dr("EstimateKey")))
                service.Add("serviceKey", Encrypt(dr("ServiceKey")))
                service.Add("rate", dr("Rate"))
                service.Add("serviceCode", dr("ServiceCode"))
                service.Add("description", dr("Description"))
                eservices.Add(service)
            Next
            result.Add("estimateService", eservices)

            Dim eTaskLaborSummary As New ArrayList
            ' The two labor summary tables share one shape (description, hours, laborGross) and
            ' are emitted as separate lists.
            Dim dt2 As DataTable = Estimate("estimateTaskLaborSummary")
            Dim ets As ASObject
            For Each dr As DataRow In dt2.Rows
                ets = New ASObject
                ets.Add("description", dr("Description"))
                ets.Add("hours", dr("Hours"))
                ets.Add("laborGross", dr("LaborGross"))
                eTaskLaborSummary.Add(ets)
            Next
            result.Add("estimateTaskLaborSummary", eTaskLaborSummary)

            Dim eTaskLaborSummary2 As New ArrayList
            Dim dt2a As DataTable = Estimate("estimateTaskLaborSummary2")
            Dim ets2 As ASObject
            For Each dr As DataRow In dt2a.Rows
                ets2 = New ASObject
                ets2.Add("description", dr("Description"))
                ets2.Add("hours", dr("Hours"))
                ets2.Add("laborGross", dr("LaborGross"))
                eTaskLaborSummary2.Add(ets2)
            Next
            result.Add("estimateTaskLaborSummary2", eTaskLaborSummary2)

            Dim task_list As New ArrayList
            Dim t2 As New ASObject
            Dim dt3 As DataTable = Estimate("task")
            ' ApprovedQty chooses which ExpenseGross1 to ExpenseGross6 column supplies each task's
            ' expense figure. For example, 3 reads ExpenseGross3, while 0 or 9 fall back to
            ' ExpenseGross1.
            Dim expenseColumnNumber As Integer = Convert.ToInt32(u.OverrideBlank(e01("ApprovedQty"), 1))
            If expenseColumnNumber < 1 OrElse expenseColumnNumber > 6 Then
                expenseColumnNumber = 1
            End If
            Dim expenseGross As Decimal
            For Each dr As DataRow In dt3.Rows
                t2 = New ASObject
                ' TaskName, Hours and Gross are read by direct indexing and must exist as columns.
                ' The nullableValue fields below tolerate missing columns.
                t2.Add("taskName", dr("TaskName"))
                t2.Add("hours", dr("Hours"))
                t2.Add("gross", dr("Gross"))
                t2.Add("taskID", nullableValue(dr, "TaskID"))
                t2.Add("taskLevel", nullableValue(dr, "TaskLevel"))
                t2.Add("displayOrder", nullableValue(dr, "ProjectOrder"))
                t2.Add("description", nullableValue(dr, "Description"))
                t2.Add("laborGross", nullableValue(dr, "Gross"))
                ' decimalValue gives 0 for a missing or null column, so totalGross is always a
                ' number. For example, Gross 500 plus ExpenseGross2 120 gives 620, and a null
                ' Gross with 120 gives 120.
                expenseGross = decimalValue(dr, "ExpenseGross" & CStr(expenseColumnNumber))
                t2.Add("expenseGross", expenseGross)
                t2.Add("totalGross", Decimal.Add(decimalValue(dr, "Gross"), expenseGross))
                t2.Add("taxable", nullableValue(dr, "Taxable"))
                t2.Add("taxable2", nullableValue(dr, "Taxable2"))
                t2.Add("showDescription", nullableValue(dr, "ShowDescOnEst"))
                task_list.Add(t2)
            Next
            result.Add("task", task_list)

            Dim expense_list As New ArrayList
            Dim e2 As New ASObject
            Dim dt4 As DataTable = Estimate("estimateTaskExpense")
            ' The directly indexed columns, TaskName through LongDescription, must exist in the
            ' expense table; the fields read through nullableValue may be absent.
            For Each dr2 As DataRow In dt4.Rows
                e2 = New ASObject
                e2.Add("taskName", dr2("TaskName"))
                e2.Add("item", dr2("ItemName"))
                setVendorResponseFields(e2, dr2("VendorKey"), dr2("VendorID"), dr2("VendorName"))
                e2.Add("quantity", dr2("Quantity"))
                e2.Add("unitCost", dr2("UnitCost"))
                e2.Add("net", dr2("TotalCost"))
                e2.Add("markup", dr2("Markup"))
                e2.Add("gross", dr2("BillableCost"))
                e2.Add("longDescription", dr2("LongDescription"))
                'new fields
                e2.Add("taskID", nullableValue(dr2, "TaskID"))
                e2.Add("taskDisplayOrder", nullableValue(dr2, "ProjectOrder"))
                e2.Add("displayOrder", nullableValue(dr2, "DisplayOrder"))
                e2.Add("itemID", nullableValue(dr2, "ItemID"))
                e2.Add("itemName", nullableValue(dr2, "ItemName"))
                e2.Add("vendorCurrencyID", nullableValue(dr2, "VendorCurrencyID"))
                e2.Add("shortDescription", nullableValue(dr2, "ShortDescription"))
                e2.Add("comments", nullableValue(dr2, "Comments"))
                e2.Add("unitDescription", nullableValue(dr2, "UnitDescription"))
                e2.Add("unitRate", nullableValue(dr2, "UnitRate"))
                e2.Add("billable", nullableValue(dr2, "Billable"))
                e2.Add("taxable", nullableValue(dr2, "Taxable"))
                e2.Add("taxable2", nullableValue(dr2, "Taxable2"))
                e2.Add("approvedQuantity", nullableValue(dr2, "ApprovedQuantity"))
                e2.Add("approvedGross", nullableValue(dr2, "ApprovedBillableCost"))
                expense_list.Add(e2)
            Next
            result.Add("estimateTaskExpense", expense_list)

            Return result
        End Function

        ''' <summary>
        ''' A Nothing source, a missing key and DBNull all return Nothing, so callers never see
        ''' DBNull from the header.
        ''' </summary>
        Private Shared Function nullableValue(source As ASObject, fieldName As String) As Object
            If source Is Nothing OrElse Not source.ContainsKey(fieldName) Then Return Nothing
            Dim value As Object = source(fieldName)
            Return If(value Is Nothing OrElse Convert.IsDBNull(value), Nothing, value)
        End Function

        Private Shared Function nullableValue(row As DataRow, fieldName As String) As Object
            ' The column is looked up in the row's table first, because the DataRow indexer throws
            ' for an unknown column name.
            If row Is Nothing OrElse Not row.Table.Columns.Contains(fieldName) Then Return Nothing
            Dim value As Object = row(fieldName)
            Return If(value Is Nothing OrElse Convert.IsDBNull(value), Nothing, value)
        End Function

        ''' <summary>
        ''' A missing or null column yields 0D. Any other value goes through Convert.ToDecimal,
        ''' which throws for non-numeric text.
        ''' </summary>
        Private Shared Function decimalValue(row As DataRow, fieldName As String) As Decimal
            Dim value As Object = nullableValue(row, fieldName)
            Return If(value Is Nothing, 0D, Convert.ToDecimal(value))
        End Function

        ''' <summary>
        ''' Returns Nothing only when both fields are missing or null; otherwise each absent side
        ''' counts as 0D. For example, Nothing plus 50 gives 50.
        ''' </summary>
        Private Shared Function addNullableDecimals(source As ASObject, firstField As String, secondField As String) As Object
            Dim first As Object = nullableValue(source, firstField)
            Dim second As Object = nullableValue(source, secondField)
            If first Is Nothing AndAlso second Is Nothing Then Return Nothing
            Return Convert.ToDecimal(If(first, 0D)) + Convert.ToDecimal(If(second, 0D))
        End Function

        ''' <summary>
        ''' Codes 1 to 8 map to labels. Null, DBNull or any other number gives Nothing, and a
        ''' non-numeric value makes Convert.ToInt32 throw.
        ''' </summary>
        Private Shared Function getEstimateTypeDescription(value As Object) As String
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return Nothing
            Select Case Convert.ToInt32(value)
                Case 1 : Return "By Task Only"
                Case 2 : Return "By Task And Service"
                Case 3 : Return "By Task And Person"
                Case 4 : Return "By Service Only"
                Case 5 : Return "By Segment and Service"
                Case 6 : Return "By Project Only"
                Case 7 : Return "By Title Only"
                Case 8 : Return "By Segment and Title"
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Codes 0 to 4 map to labels, so 0 gives "Not Taxable" rather than Nothing. Null, DBNull
        ''' or any other number gives Nothing.
        ''' </summary>
        Private Shared Function getLaborTaxableDescription(value As Object) As String
            If value Is Nothing OrElse Convert.IsDBNull(value) Then Return Nothing
            Select Case Convert.ToInt32(value)
                Case 0 : Return "Not Taxable"
                Case 1 : Return "Taxable By Task"
                Case 2 : Return "Taxable By Project"
                Case 3 : Return "Taxable By Service"
                Case 4 : Return "Taxable By Title"
                Case Else : Return Nothing
            End Select
        End Function

        ''' <summary>
        ''' Both keys are added up front so the response always has them. An AddressKey that is
        ''' missing or not above 0 leaves the name "Default from Company" and the address Nothing.
        ''' Otherwise the first matching row in "address" replaces both, and with no match both stay
        ''' Nothing.
        ''' </summary>
        Private Shared Sub addBillingAddressFields(destination As ASObject, estimateHeader As ASObject, source As ASObject)
            Dim addressKey As Long = Convert.ToInt64(If(nullableValue(estimateHeader, "AddressKey"), 0L))
            destination.Add("billingAddressName", If(addressKey > 0, Nothing, "Default from Company"))
            destination.Add("billingAddress", Nothing)
            If addressKey <= 0 OrElse Not source.ContainsKey("address") Then Return

            Dim addresses As DataTable = TryCast(source("address"), DataTable)
            If addresses Is Nothing Then Return

            For Each dr As DataRow In addresses.Rows
                ' Rows without an AddressKey count as 0 and never match here, because addressKey
                ' is above 0 on this path.
                If Convert.ToInt64(If(nullableValue(dr, "AddressKey"), 0L)) <> addressKey Then Continue For
                Dim record As New ASObject
                record.Add("name", nullableValue(dr, "AddressName"))
                record.Add("displayName", nullableValue(dr, "DDAddressName"))
                record.Add("address1", nullableValue(dr, "Address1"))
                record.Add("address2", nullableValue(dr, "Address2"))
                record.Add("address3", nullableValue(dr, "Address3"))
                record.Add("city", nullableValue(dr, "City"))
                record.Add("state", nullableValue(dr, "State"))
                record.Add("postalCode", nullableValue(dr, "PostalCode"))
                record.Add("country", nullableValue(dr, "Country"))
                destination("billingAddressName") = nullableValue(dr, "DDAddressName")
                destination("billingAddress") = record
                ' Only the first row whose key matches is used.
                Exit For
            Next
        End Sub

        ''' <summary>
        ''' notificationCount counts every row, including rows with no UserName, but the summary
        ''' lists only non-null names. For example, rows X, null and Y give a count of 3 and the
        ''' summary "X, Y".
        ''' </summary>
        Private Shared Sub addNotificationFields(destination As ASObject, source As ASObject)
            Dim notifications As New ArrayList
            Dim names As New ArrayList
            Dim rows As DataTable = If(source.ContainsKey("estimateNotify"), TryCast(source("estimateNotify"), DataTable), Nothing)
            If rows IsNot Nothing Then
                For Each dr As DataRow In rows.Rows
                    Dim notification As New ASObject
                    Dim userName As Object = nullableValue(dr, "UserName")
                    notification.Add("name", userName)
                    notifications.Add(notification)
                    If userName IsNot Nothing Then names.Add(Convert.ToString(userName))
                Next
            End If
            destination.Add("notificationCount", notifications.Count)
            destination.Add("notificationRecipients", notifications)
            ' The ArrayList is converted to a typed String array so String.Join joins the names
            ' themselves. An empty name list gives the fixed "No one will be notified" text.
            destination.Add("notificationSummary", If(names.Count = 0, "No one will be notified", String.Join(", ", CType(names.ToArray(GetType(String)), String()))))
        End Sub

        ''' <summary>
        ''' Each addField call pairs an import field name with the request's camelCase name. Several
        ''' pairs differ in meaning, for example contactName with PrimaryContactKey,
        ''' estimateTemplateName with EstimateTemplateKey, approvalDate with InternalApproval and
        ''' salesTaxID with SalesTaxKey.
        ''' </summary>
        Private Sub addEstimateFields(ByVal dest As ASObject, ByVal src As ASObject)

            ' The class's isImport value is stamped on every header entry built here.
            dest("isImport") = isImport
            Dim entries As New ArrayList
            Dim entry As New ASObject

            addField(dest, src, "EstimateNumber", "estimateNumber")
            addField(dest, src, "EstimateName", "estimateName")
            addField(dest, src, "Approved", "approved")
            addField(dest, src, "InternalApproval", "approvalDate")
            addField(dest, src, "EstType", "estType")
            addField(dest, src, "Revision", "revision")
            addField(dest, src, "ChangeOrder", "changeOrder")
            addField(dest, src, "PrimaryContactKey", "contactName")
            addField(dest, src, "ProjectKey", "projectKey")
            addField(dest, src, "EstimateTemplateKey", "estimateTemplateName")
            addField(dest, src, "EstimateDate", "estimateDate")
            addField(dest, src, "EstDescription", "estDescription")
            addField(dest, src, "UserDefined1", "userDefined1")
            addField(dest, src, "UserDefined2", "userDefined2")
            addField(dest, src, "UserDefined3", "userDefined3")
            addField(dest, src, "UserDefined4", "userDefined4")
            addField(dest, src, "UserDefined5", "userDefined5")
            addField(dest, src, "UserDefined6", "userDefined6")
            addField(dest, src, "UserDefined7", "userDefined7")
            addField(dest, src, "UserDefined8", "userDefined8")
            addField(dest, src, "UserDefined9", "userDefined9")
            addField(dest, src, "UserDefined10", "userDefined10")
            addField(dest, src, "SalesTaxKey", "salesTaxID")
            addField(dest, src, "SalesTax2Key", "salesTax2ID")
            addField(dest, src, "InternalApprover", "internalApprover")
            addField(dest, src, "InternalComments", "internalComments")
            addField(dest, src, "InternalDueDate", "internalDueDate")
            addField(dest, src, "LayoutKey", "layoutKey")
            addField(dest, src, "LaborTaxable", "laborTaxable")
            addField(dest, src, "Contingency", "contingency")
            addField(dest, src, "PurchaseOrderTypeKey", "purchaseOrderType")


            ' "details" is optional, and without it no "details" key is added to dest. Each
            ' element must be an ASObject, or the For Each cast throws.
            If src.ContainsKey("details") Then
                Dim ct As Integer = 0
                For Each detail As ASObject In src("details")
                    ' A parent importMap is copied onto every detail, so child rows are mapped
                    ' with the same map as the header.
                    If (src.ContainsKey("importMap")) Then
                        detail("importMap") = src("importMap")
                    End If
                    entry = New ASObject
                    ' ct counts down from 0 before use, so the first, second and third details
                    ' pass -1, -2 and -3 with their EstimateKey mapping. Every detail in one call
                    ' therefore gets a distinct negative number.
                    ct -= 1
                    addField(entry, detail, "EstimateKey", "estimateKey", True, ct)
                    addField(entry, detail, "LineType", "lineType")
                    addField(entry, detail, "TaskKey", "taskID")
                    addField(entry, detail, "ServiceKey", "serviceCode")
                    addField(entry, detail, "UserKey", "userKey")
                    addField(entry, detail, "Hours", "hours")
                    addField(entry, detail, "LaborNet", "laborNet")
                    addField(entry, detail, "LaborGross", "laborGross")
                    addField(entry, detail, "LaborRateNet", "laborRateNet")
                    addField(entry, detail, "LaborRateGross", "laborRateGross")
                    addField(entry, detail, "Comments", "longDescription")
                    addField(entry, detail, "Markup", "markup")
                    addField(entry, detail, "ExpenseNet", "expenseNet")
                    addField(entry, detail, "ExpenseGross", "expenseGross")
                    addField(entry, detail, "ItemKey", "itemKey")
                    addField(entry, detail, "VendorKey", "vendorKey")
                    addField(entry, detail, "Billable", "billable")
                    addField(entry, detail, "Taxable", "taxable")
                    addField(entry, detail, "Taxable2", "taxable2")
                    addField(entry, detail, "Quantity", "quantity")
                    addField(entry, detail, "Description", "description")
                    addField(entry, detail, "UnitCost", "unitCost")
                    addField(entry, detail, "UnitRate", "unitRate")
                    addField(entry, detail, "UnitDescription", "unitDescription")
                    addField(entry, detail, "DisplayOrder", "displayOrder")
                    addField(entry, detail, "ChildGridKey", "childGridKey")
                    entries.Add(entry)
                Next
                ' The collected rows are added as an array with Add, which is why the caller
                ' clears dest before reusing it for the next item.
                dest.Add("details", entries.ToArray)
            End If

        End Sub


    End Class


End Namespace
