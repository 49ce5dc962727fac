' Serves a REST-style voucher (vendor invoice) endpoint. GET returns one voucher as a camelCase
' record with vendor, line, summary and conversation-count fields, and DELETE removes one when app
' settings allow it. POST and PUT accept a batch of up to 100 vouchers; each item is mapped from
' API field names to import column names and sent through an EDI voucher import with parent-child
' mode on, and the import's key map is written back into the echoed item. POST and PUT first read
' the company's preference row, which sets the two shared fields that choose the fusion-marketing
' mapping and the home currency, and that mapping depends on this order. Voucher keys are
' encrypted both in requests and in responses, and a failing item adds its own error while the
' loop moves on to the next item.
Imports System.Web

Imports WJAPP.Modules
Imports WJAPP.Framework
Imports WJAPP.Modules.Purchasing
Imports WJAPP.[Shared]
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Imports System.Web.Script.Serialization

Imports System.IO

Namespace WJAPP.API
''' <summary>
''' Overrides the verb handlers of APIBase; request, context, parms, errors, data, gridKey, isImport
''' and the d, u and ag helpers all come from that base.
''' </summary>
Public Class Vouchers
    Inherits APIBase

    'Private variable for homecurrencyID used for fusion marketing.
    Dim msHomeCurrencyID As String = ""
    ''' <summary>
    ''' Both fields are filled from the tPreference row at the start of postHandler and putHandler
    ''' and read by addVoucherFieldsFusion, so they must be loaded before any item is mapped.
    ''' </summary>
    Dim miFusionMarketing As Integer = 0
    ''' <summary>
    ''' Stores the request path on the base class's path member.
    ''' </summary>
    Sub New(ByVal path As String)
        Me.path = path
    End Sub

    ''' <summary>
    ''' Deletes one voucher named by the encrypted voucherKey query value. Deletes are refused
    ''' outright unless the AllowAPIDeletes app setting converts to True, with False passed to
    ''' convertBoolean as the fallback.
    ''' </summary>
    Public Overrides Sub deleteHandler()
        'Deletes the specified voucher
        Dim allowDeletes As Boolean = CBool(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False))
        ' With deletes disabled, responseInvalid answers the request and no voucher lookup or
        ' module call is made.
        If allowDeletes = False Then
            responseInvalid()
        Else
            Dim voucher As New WJAPP.Modules.Purchasing.Voucher
            Dim request As New RemoteObjectRequest(companyKey, userKey)
            Dim response As New ASObject
            Dim data As New ASObject

            Try

                ' No query keys, no voucherKey, and an empty voucherKey all end in the same -504
                ' code added to errors, with no explicit status set on those paths.
                If Me.request.QueryString.HasKeys() Then
                    If Me.request.QueryString("voucherKey") IsNot Nothing Then
                        If Me.request.QueryString("voucherKey").Length > 0 Then
                            ' The key arrives in the encrypted form that postHandler and
                            ' putHandler return, and is decrypted to the Int64 VoucherKey the
                            ' module expects.
                            Dim voucherKey As Int64 = APIBase.Decrypt(Me.request.QueryString("voucherKey"))
                            request.clearParams()
                            request.addParam("VoucherKey", voucherKey)
                            Dim deleteResponse As ASObject = voucher.deleteData(request)
                            ' accessDenied is read from the module after deleteData and is tested
                            ' first, so a denied delete reports 403 even when the response also
                            ' has errors; a Nothing response or one with errors becomes 400.
                            If voucher.accessDenied Then
                                appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                                setupResponse(context, StatusCodes.FORBIDDEN)
                            ElseIf deleteResponse Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(deleteResponse) Then
                                appendError("Voucher not deleted.", "", 0, StatusCodes.BAD_REQUEST)
                                setupResponse(context, StatusCodes.BAD_REQUEST)
                            Else
                                response.Add("message", "Voucher Deleted.")

                                appendSuccess(response)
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
                ' Any exception is reported with its message; no status code is set on this path.
                appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns one voucher under the VendorInvoice key of the shared data object by calling
    ''' LoadAPIDetail. The detail status becomes the record, a 403 or a 404, and the query checks
    ''' mirror deleteHandler, ending in -504.
    ''' </summary>
    Public Overrides Sub getHandler()
        'Gets the specified voucher
        Dim voucher As New WJAPP.Modules.Purchasing.Voucher
        Dim request As New RemoteObjectRequest(companyKey, userKey)

        Try
            If Me.request.QueryString.HasKeys() Then
                If Me.request.QueryString("voucherKey") IsNot Nothing Then
                    If Me.request.QueryString("voucherKey").Length > 0 Then
                        ' The decrypted key goes straight to LoadAPIDetail, which returns a status
                        ' together with the shaped record.
                        Dim detailResult As APIEntityDetailResult = LoadAPIDetail(APIBase.Decrypt(Me.request.QueryString("voucherKey")))
                        If detailResult.Status = APIEntityDetailStatus.Allowed Then
                            data.Add("VendorInvoice", detailResult.Record)
                        ElseIf detailResult.Status = APIEntityDetailStatus.AccessDenied Then
                            appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                            setupResponse(context, StatusCodes.FORBIDDEN)
                        Else
                            appendError("Vendor invoice not found.", "", 0, StatusCodes.NOT_FOUND)
                            setupResponse(context, StatusCodes.NOT_FOUND)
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
            appendError("Unknown error: " & ex.Message)
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Loads and shapes one voucher by its decrypted key. Access denial is tested before the
    ''' response, so a denied read always yields DeniedResult; a Nothing response, one with errors,
    ''' or one without a data entry yields NotFoundResult. Otherwise the raw data is reshaped by
    ''' generateVoucherResponse, the conversation count is added, and the record is wrapped in
    ''' AllowedResult tagged "vouchers".
    ''' </summary>
    Friend Function LoadAPIDetail(key As Int64) As APIEntityDetailResult
        Dim voucher As New WJAPP.Modules.Purchasing.Voucher
        Dim request As New RemoteObjectRequest(companyKey, userKey)

        request.addParam("VoucherKey", key)

        Dim response As ASObject = voucher.getData(request)
        If voucher.accessDenied Then
            Return APIEntityDetailResult.DeniedResult("vouchers", key)
        ElseIf response Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(response) OrElse Not response.ContainsKey("data") Then
            Return APIEntityDetailResult.NotFoundResult("vouchers", key)
        End If

        Dim voucherAll As ASObject = response("data")
        Dim responseVoucher As ASObject = generateVoucherResponse(voucherAll)
        ' Runs after shaping so the count lands on the camelCase record; a failure here never
        ' blocks the result.
        addConversationCount(responseVoucher, voucher, key)

        Return APIEntityDetailResult.AllowedResult("vouchers", key, responseVoucher)
    End Function

    ''' <summary>
    ''' Fetches the conversation count with a fresh request that carries only VoucherKey. Any
    ''' exception is swallowed, which leaves the record without a conversationCount field instead of
    ''' failing the whole detail load.
    ''' </summary>
    Private Sub addConversationCount(record As ASObject, voucher As WJAPP.Modules.Purchasing.Voucher, key As Int64)
        Try
            Dim request As New RemoteObjectRequest(companyKey, userKey)
            request.clearParams()
            request.addParam("VoucherKey", key)
            addConversationCountField(record, voucher.getConversationCount(request))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds conversationCount only when the response has no errors and holds an ASObject data entry
    ''' with a non-null value that parses as an Integer of zero or more. For example, "3" sets 3,
    ''' while "-1", "2.5" or "abc" leave the record untouched.
    ''' </summary>
    Private Sub addConversationCountField(record As ASObject, responseObject As ASObject)
        If responseObject Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(responseObject) OrElse Not responseObject.ContainsKey("data") Then Exit Sub

        Dim data As ASObject = TryCast(responseObject("data"), ASObject)
        If data Is Nothing OrElse Not hasNumericValue(data, "conversationCount") Then Exit Sub

        Dim conversationCount As Integer = 0

        If Integer.TryParse(data("conversationCount").ToString, conversationCount) Then
            If conversationCount < 0 Then Exit Sub

            record("conversationCount") = conversationCount
        End If
    End Sub

    ''' <summary>
    ''' Builds a charge response by adding the lines array to the header. The new ASObject is
    ''' replaced at once, so the object returned is the header taken from ccChargeDetails, and that
    ''' header is the one that gains the lines entry.
    ''' </summary>
    Private Function generateCCChargeResponse(ccChargeDetails As ASObject) As ASObject
        Dim responseVoucher As New ASObject()

        responseVoucher = ccChargeDetails("header")
        responseVoucher.Add("lines", ccChargeDetails("lines"))

        Return responseVoucher
    End Function

    ''' <summary>
    ''' Turns the raw getData payload into the API shape. The voucher header is camelCased, the
    ''' vendor and bought-from vendor fields are set, every line is camelCased into a new list, and
    ''' summary totals are added. voucherAll must hold voucher and lines entries, and lines must be
    ''' an Object array.
    ''' </summary>
    Private Function generateVoucherResponse(voucherAll As ASObject) As ASObject
        Dim responseVoucher As New ASObject()
        Dim voucher As ASObject = voucherAll("voucher")
        responseVoucher = camelCaseASObject(voucher)

        ' The empty prefix writes the main vendor fields, and the boughtFrom prefix writes the
        ' bought-from vendor fields from their own source columns.
        setVendorResponseFields(responseVoucher, voucher("VendorKey"), voucher("VendorID"), voucher("VendorName"), "")
        setVendorResponseFields(responseVoucher, voucher("BoughtFromKey"), voucher("BoughtFromVendorID"), voucher("BoughtFromCompanyName"), "boughtFrom")

        Dim lines As Object() = voucherAll("lines")
        Dim responseLines As New ArrayList

        For i As Integer = 0 To lines.Length - 1
            Dim line As ASObject = TryCast(lines(i), ASObject)
            line = camelCaseASObject(line)
            responseLines.Add(line)
        Next
        responseVoucher.Add("lines", responseLines)

        ' Summary fields read the original PascalCase names from voucherAll, not the camelCased
        ' copy, so they are given the raw record and lines.
        addVoucherSummaryFields(responseVoucher, voucherAll, lines)

        Return responseVoucher
    End Function

    ''' <summary>
    ''' Adds derived totals to the response record, and each tax-based field is written only when
    ''' all of its inputs are present. For VoucherTotal 110 and SalesTaxAmount 10,
    ''' voucherTotalNoTaxes is 100; with SalesTax1Amount 6 and SalesTax2Amount 3,
    ''' otherSalesTaxAmount is 10 - 6 - 3 = 1. Both are rounded to 2 places.
    ''' </summary>
    Private Sub addVoucherSummaryFields(voucher As ASObject, voucherAll As ASObject, lines As Object())
        Dim record As ASObject = voucherAll("voucher")

        If hasNumericValue(record, "VoucherTotal") AndAlso hasNumericValue(record, "SalesTaxAmount") Then
            voucher("voucherTotalNoTaxes") = u.Round(Convert.ToDouble(record("VoucherTotal")) - Convert.ToDouble(record("SalesTaxAmount")), 2)
        End If
        If hasNumericValue(record, "SalesTaxAmount") AndAlso hasNumericValue(record, "SalesTax1Amount") AndAlso hasNumericValue(record, "SalesTax2Amount") Then
            voucher("otherSalesTaxAmount") = u.Round(Convert.ToDouble(record("SalesTaxAmount")) - Convert.ToDouble(record("SalesTax1Amount")) - Convert.ToDouble(record("SalesTax2Amount")), 2)
        End If

        Dim totalGross As Double = 0
        Dim billableCost As Double = 0

        ' Line sums skip entries that are not ASObjects and skip any missing value, so lines with
        ' GrossAmount 50 and 25 plus one line without it give a totalGross of 75.
        For Each lineObject As Object In lines
            Dim line As ASObject = TryCast(lineObject, ASObject)
            If line Is Nothing Then Continue For
            If hasNumericValue(line, "GrossAmount") Then
                totalGross += (Convert.ToDouble(line("GrossAmount")))
            End If
            If hasNumericValue(line, "BillableCost") Then
                billableCost += (Convert.ToDouble(line("BillableCost")))
            End If
        Next

        ' Both totals are always written, as 0 when there are no usable lines.
        voucher("totalGross") = totalGross
        voucher("billableCost") = billableCost

        ' The summary block is optional; without it, the prepayment, credit and payment fields are
        ' simply absent from the response.
        If voucherAll.ContainsKey("summary") = False Then Exit Sub
        Dim summary As ASObject = TryCast(voucherAll("summary"), ASObject)
        If summary Is Nothing Then Exit Sub

        copySummaryField(voucher, summary, "PrepaymentAmount", "prepaymentAmount")
        copySummaryField(voucher, summary, "UnappliedPrepaymentAmount", "unappliedPrepaymentAmount")
        copySummaryField(voucher, summary, "CreditAmount", "creditAmount")
        copySummaryField(voucher, summary, "UnappliedCreditAmount", "unappliedCreditAmount")
        copySummaryField(voucher, summary, "ToPayAmount", "toPayAmount")
        copySummaryField(voucher, summary, "PaymentAmount", "paymentAmount")
    End Sub

    ''' <summary>
    ''' Copies the value unchanged under its camelCase name, and leaves dest untouched when the
    ''' source field is missing, Nothing or DBNull.
    ''' </summary>
    Private Sub copySummaryField(dest As ASObject, source As ASObject, sourceField As String, destField As String)
        If hasNumericValue(source, sourceField) Then
            dest(destField) = source(sourceField)
        End If
    End Sub

    ''' <summary>
    ''' Despite the name, this only checks that the field exists and is neither Nothing nor DBNull;
    ''' it does not test that the value is a number, so callers convert the value themselves.
    ''' </summary>
    Private Function hasNumericValue(source As ASObject, fieldName As String) As Boolean
        Return source.ContainsKey(fieldName) AndAlso
            source(fieldName) IsNot Nothing AndAlso
            source(fieldName) IsNot DBNull.Value
    End Function

    ''' <summary>
    ''' Creates vouchers from the JSON array in parms. The whole batch is rejected before any import
    ''' when it has more than 100 items (429) or none (400), so a batch of 101 adds nothing.
    ''' Otherwise each item is validated, mapped, imported and answered on its own, so one bad item
    ''' does not stop the rest.
    ''' </summary>
    Public Overrides Sub postHandler()
        ' some logging for the post request
        log("Inside post handler", context.Request.HttpMethod)

        ' One EDI voucher importer is reused for every item in the batch.
        Dim imp As New EDI(EDI.ImportType.Vouchers, companyKey, userKey)
        Dim success As New ASObject
        Dim recordOutput As New ASObject
        Dim data As New ASObject
        Dim voucherKey As Int64 = 0
        Dim headerCustomFieldSetKey As Int64 = 0

        If parms("array").Length > 100 Then
            success.Clear()
            success.Add("error", responseErrors("-900", "voucher"))
            appendError(success)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms("array").Length = 0 Then
            success.Clear()
            success.Add("error", responseErrors("-901", "voucher"))
            appendError(success)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else
            Dim customization As String = ""
            ' The company's preference row decides the mapping for the whole batch. Customizations
            ' is lowercased before the check, so any casing of fusionmarketing switches to
            ' addVoucherFieldsFusion. CurrencyID becomes the home currency that the fusion mapping
            ' compares with line and header currencies. With no row, both fields keep their
            ' current values.
            Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, "select * from tPreference (nolock) where CompanyKey = " & companyKey)
            If d.Populated = True Then
                customization = u.OverrideNull(row("Customizations"), "")
                customization = customization.ToLower
                If customization.Contains("fusionmarketing") Then
                    miFusionMarketing = 1
                End If
                msHomeCurrencyID = u.OverrideNull(row("CurrencyID"), "")
            End If
            ' Per-item state is recreated on each pass, so values from a previous item never reach
            ' the next item's response.
            For Each item As Object In parms("array")
                success = New ASObject
                recordOutput = New ASObject()
                data = New ASObject()
                voucherKey = 0

                ' invoiceNumber is required on POST only; a blank value adds the -902 error for
                ' this item.
                If u.OverrideBlank(item("invoiceNumber")).Length = 0 Then
                    success.Add("error", responseErrors("-902", "voucher"))
                    appendError(success)

                    ' once our error block is complete, we need to continue to the next item, to check other SODs
                    ' if we don't process the other items this will keep the loop going.
                    Continue For

                End If


                ' AddVoucher is mapped with a default of 1 on POST only; putHandler does not map
                ' it.
                addField(data, item, "AddVoucher", "addVoucher", False, 1)

                If miFusionMarketing = 1 Then
                    addVoucherFieldsFusion(data, item)
                Else
                    addVoucherFields(data, item)
                End If

                'Needed to add these two lines to get the CF fields. Need to pass the keymap back to set detailKeys
                imp.parentChildMode = True
                recordOutput = imp.ProcessData(data, True)

                ' When the import reports errors, the item's gridKey, if it has one, is copied
                ' into the shared gridKey before responseErrors builds the 400 error under the
                ' voucherAdd label.
                If recordOutput.ContainsKey("errors") Then

                    If u.OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If

                    success.Add("error", responseErrors(recordOutput, "voucherAdd", StatusCodes.BAD_REQUEST))
                    appendError(success)
                Else
                    ' The new key is returned encrypted only when it is positive. The import's
                    ' keyMap is then applied to the item through setDetailKeys, and the item
                    ' itself is echoed back as data.
                    voucherKey = recordOutput("VoucherKey")
                    If voucherKey > 0 Then
                        success.Add("voucherKey", APIBase.Encrypt(voucherKey))
                    End If
                    setDetailKeys(item, recordOutput("keyMap"), "voucherDetailKey")
                    success.Add("data", item)

                    appendSuccess(success)
                End If
            Next

        End If

    End Sub

    ''' <summary>
    ''' Fusion-marketing variant of addVoucherFields. It marks the header and every line with fusion
    ''' = 1, also maps pTotalCost and hcTotalCost on lines, and never maps commission. It works out
    ''' project and invoice exchange rates from cost totals when none is given, reading
    ''' msHomeCurrencyID, so the preference row must be loaded first.
    ''' </summary>
    Private Sub addVoucherFieldsFusion(dest As ASObject, src As ASObject)
        Dim headerCustomFieldSetKey, detailCustomFieldSetKey As Int64
        headerCustomFieldSetKey = 0
        detailCustomFieldSetKey = 0
        dest("isImport") = isImport
        dest("fusion") = 1
        Dim detailsList As New ArrayList
        Dim detailData As New ASObject()

        addField(dest, src, "VoucherKey", "voucherKey", True)
        addField(dest, src, "VendorKey", "vendorID", False)
        addField(dest, src, "Approved", "approved", False)
        addField(dest, src, "InvoiceDate", "invoiceDate", False)
        addField(dest, src, "PostingDate", "postingDate", False)
        addField(dest, src, "InvoiceNumber", "invoiceNumber", False)
        addField(dest, src, "DateReceived", "dateReceived", False)
        addField(dest, src, "TermsDays", "termsDays", False)
        addField(dest, src, "TermsNet", "termsNet", False)
        addField(dest, src, "TermsPercent", "termsPercent", False)
        addField(dest, src, "DueDate", "dueDate", False)
        addField(dest, src, "Description", "description", False)
        addField(dest, src, "ApprovedByKey", "approvedByName", False)
        addField(dest, src, "APAccountKey", "apAccountNumber", False)
        addField(dest, src, "APAccountKey", "apAccountKey", True)
        addField(dest, src, "ClassKey", "classID", False)
        addField(dest, src, "ProjectKey", "projectNumber", False)
        addField(dest, src, "SalesTaxKey", "salesTaxID", False)
        addField(dest, src, "SalesTax2Key", "salesTax2ID", False)
        addField(dest, src, "GLCompanyKey", "glCompanyID", False)
        addField(dest, src, "OfficeKey", "officeID", False)
        addField(dest, src, "OpeningTransaction", "openingTransaction", False, 0)
        addField(dest, src, "VoucherType", "overhead", False, 0)
        addField(dest, src, "CurrencyID", "currencyID", False)
        addField(dest, src, "PCurrencyID", "pCurrencyID", False)
        addField(dest, src, "PExchangeRate", "projectExchangeRate", False, 1)
        addField(dest, src, "Posted", "posted", False)
        addField(dest, src, "GLCExchangeRate", "glcExchangeRate", False, 1)
        addField(dest, src, "PurchaseOrderTypeKey", "voucherType", False)

        ' These are read from the source up front because the header exchange rate can only be
        ' decided after the detail loop has summed the line costs.
        Dim currencyID As String = GetFieldValueString(src, "currencyID")
        Dim exchangeRate As Double = GetFieldValueNumeric(src, "invoiceExchangeRate", 6)

        'Variables used for fusion calcs
        Dim pCurrencyID As String
        Dim pExchangeRate, totalCost, pTotalCost, hcTotalCost As Double
        Dim mTotalCost, mHCCurrencyTotalCost As Double
        mTotalCost = 0.0
        mHCCurrencyTotalCost = 0.0
        'End fusion variables

        If Not IsNothing(src("voucherType")) Then
            headerCustomFieldSetKey = getHeaderFieldSetKey(src("voucherType"))
            addCustomFields(cfEntity:="PO_Header", cfPrefix:="CF_PO_Header_", dest:=dest, src:=src, cfKeyLabel:="CF", entityCFFieldName:="CustomFieldKey", fieldSetKey:=headerCustomFieldSetKey)
        End If
        'Added this so we can also update voucher detail custom fields
        If src.ContainsKey("details") Then
            ' Starts at 0 and drops by one per line, so lines without a voucherDetailKey get the
            ' distinct fallback keys -1, -2, -3 and so on, in order.
            Dim count As Integer = 0
            For Each p As ASObject In src("details")
                ' The parent's importMap is pushed down onto each detail row before mapping.
                If src.ContainsKey("importMap") Then
                    p("importMap") = src("importMap")
                End If
                detailData = New ASObject()
                count -= 1
                addField(detailData, p, "VoucherDetailKey", "voucherDetailKey", True, count)
                addField(detailData, p, "ItemKey", "itemID", False)
                addField(detailData, p, "ShortDescription", "description", False)

                ' A blank description falls back to the descriptionLine field.
                If u.OverrideBlank(detailData("ShortDescription"), "") = "" Then
                    addField(detailData, p, "ShortDescription", "descriptionLine", False)
                End If
                addField(detailData, p, "ExpenseAccountKey", "expenseAccountNumber", False)
                addField(detailData, p, "PurchaseOrderKey", "purchaseOrderNumber", False)
                addField(detailData, p, "PurchaseOrderLineNumber", "purchaseOrderLineNumber", False)
                addField(detailData, p, "LastVoucher", "lastVoucher", False)
                addField(detailData, p, "WriteOff", "writeOff", False)
                addField(detailData, p, "DateBilled", "dateBilled", False)
                addField(detailData, p, "AmountBilled", "amountBilled", False)
                addField(detailData, p, "ClientKey", "clientID", False)
                addField(detailData, p, "ProjectKey", "projectNumber", False)
                addField(detailData, p, "TaskKey", "taskID", False)
                addField(detailData, p, "ClassKey", "classID", False)
                addField(detailData, p, "OfficeKey", "officeID", False)
                addField(detailData, p, "DepartmentKey", "department", False)
                addField(detailData, p, "TargetGLCompanyKey", "targetGLCompanyKey", False)
                addField(detailData, p, "Quantity", "quantity", False)
                addField(detailData, p, "Unit Description", "unitDescription", False)
                addField(detailData, p, "UnitCost", "unitCost", False)
                addField(detailData, p, "TotalCost", "totalCost", False)
                addField(detailData, p, "PTotalCost", "pTotalCost", False)
                addField(detailData, p, "HCTotalCost", "hcTotalCost", False)
                addField(detailData, p, "Markup", "markup", False)
                addField(detailData, p, "UnitRate", "unitRate", False)

                addField(detailData, p, "GrossAmount", "grossAmount", False)
                addField(detailData, p, "BillableCost", "amountToBill", False)

                addField(detailData, p, "Billable", "billable", False)
                addField(detailData, p, "Taxable", "taxable", False)

                addField(detailData, p, "Taxable2", "taxable2", False)
                addField(detailData, p, "SalesTax1Amount", "salesTax1Amount", False)
                addField(detailData, p, "SalesTax2Amount", "salesTax2Amount", False)
                addField(detailData, p, "PCurrencyID", "pCurrencyID", False)
                detailData("fusion") = 1
                pCurrencyID = GetFieldValueString(p, "pCurrencyID")
                pExchangeRate = GetFieldValueNumeric(p, "pExchangeRate", 6)

                totalCost = GetFieldValueNumeric(p, "totalCost", 2)
                pTotalCost = GetFieldValueNumeric(p, "pTotalCost", 2)
                hcTotalCost = GetFieldValueNumeric(p, "hcTotalCost", 2)

                ' Running totals of line cost, in transaction currency and in home currency, feed
                ' the header exchange rate after the loop.
                mTotalCost += totalCost
                mHCCurrencyTotalCost += hcTotalCost

                ' Line project rate: 1 when the project currency is empty or equals the home
                ' currency. Otherwise, with no rate given and both costs non-zero, it is
                ' hcTotalCost / pTotalCost to 6 places, e.g. 120 / 100 = 1.2; failing that, the
                ' supplied pExchangeRate is mapped with 1 as the default.
                If pCurrencyID.Length = 0 Or pCurrencyID = msHomeCurrencyID Then
                    detailData("PExchangeRate") = 1
                Else
                    If pCurrencyID.Length > 0 And pExchangeRate = 0 And pTotalCost <> 0 And hcTotalCost <> 0 Then
                        pExchangeRate = u.Round(hcTotalCost / pTotalCost, 6)
                        detailData("PExchangeRate") = pExchangeRate
                    Else
                        addField(detailData, p, "PExchangeRate", "pExchangeRate", False, 1)
                    End If
                End If

                addField(detailData, p, "Close", "close", False)
                addField(detailData, p, "PurchaseOrderAdjustmentNumber", "purchaseOrderAdjustmentNumber", False)
                addField(detailData, p, "StartDate", "startDate", False)
                addField(detailData, p, "EndDate", "endDate", False)
                addField(detailData, p, "ChildGridKey", "childGridKey", False)

                ' Detail custom fields are added only when the line names a fieldGroupID, which is
                ' resolved to a field set key through ag.validFieldSetID.
                If Not IsNothing(p("fieldGroupID")) Then
                    detailCustomFieldSetKey = ag.validFieldSetID(companyKey, p("fieldGroupID"), -1)
                    addCustomFieldsForDetailRows(cfEntity:="PO_Detail", cfPrefix:="CF_PO_Detail_", dest:=detailData, src:=p, cfKeyLabel:="CF", entityCFFieldName:="CustomFieldKey", fieldSetKey:=detailCustomFieldSetKey)
                End If

                detailsList.Add(detailData)
            Next
        End If
        ' The details array is always added, and it is empty when the item has no details.
        dest.Add("details", detailsList.ToArray)

        ' The header rate follows the same rule using the summed totals. An empty or home
        ' currencyID gives 1; with no invoiceExchangeRate and non-zero sums, a home total of 550
        ' over 500 gives 1.1; otherwise the supplied invoiceExchangeRate is mapped with 1 as the
        ' default.
        If currencyID.Length = 0 Or currencyID = msHomeCurrencyID Then
            dest("ExchangeRate") = 1
        Else
            If currencyID.Length > 0 And exchangeRate = 0 And mTotalCost <> 0 And mHCCurrencyTotalCost <> 0 Then
                exchangeRate = u.Round(mHCCurrencyTotalCost / mTotalCost, 6)
                dest("ExchangeRate") = exchangeRate
            Else
                addField(dest, src, "ExchangeRate", "invoiceExchangeRate", False, 1)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Standard mapping from an API item to import data, used by POST and PUT when fusion marketing
    ''' is off. Header fields are mapped with invoiceExchangeRate taken as given (default 1), then
    ''' header custom fields are added, then each detail line with the same negative key numbering
    ''' and description fallback as the fusion variant.
    ''' </summary>
    Private Sub addVoucherFields(dest As ASObject, src As ASObject)
        Dim headerCustomFieldSetKey, detailCustomFieldSetKey As Int64
        headerCustomFieldSetKey = 0
        detailCustomFieldSetKey = 0
        dest("isImport") = isImport
        Dim detailsList As New ArrayList
        Dim detailData As New ASObject()

        addField(dest, src, "VoucherKey", "voucherKey", True)
        addField(dest, src, "VendorKey", "vendorID", False)
        addField(dest, src, "Approved", "approved", False)
        addField(dest, src, "InvoiceDate", "invoiceDate", False)
        addField(dest, src, "PostingDate", "postingDate", False)
        addField(dest, src, "InvoiceNumber", "invoiceNumber", False)
        addField(dest, src, "DateReceived", "dateReceived", False)
        addField(dest, src, "TermsDays", "termsDays", False)
        addField(dest, src, "TermsNet", "termsNet", False)
        addField(dest, src, "TermsPercent", "termsPercent", False)
        addField(dest, src, "DueDate", "dueDate", False)
        addField(dest, src, "Description", "description", False)
        addField(dest, src, "ApprovedByKey", "approvedByName", False)
        addField(dest, src, "APAccountKey", "apAccountNumber", False)
        addField(dest, src, "APAccountKey", "apAccountKey", True)
        addField(dest, src, "ClassKey", "classID", False)
        addField(dest, src, "ProjectKey", "projectNumber", False)
        addField(dest, src, "SalesTaxKey", "salesTaxID", False)
        addField(dest, src, "SalesTax2Key", "salesTax2ID", False)
        addField(dest, src, "GLCompanyKey", "glCompanyID", False)
        addField(dest, src, "OfficeKey", "officeID", False)
        addField(dest, src, "OpeningTransaction", "openingTransaction", False, 0)
        addField(dest, src, "VoucherType", "overhead", False, 0)
        addField(dest, src, "CurrencyID", "currencyID", False)
        addField(dest, src, "PCurrencyID", "pCurrencyID", False)
        addField(dest, src, "ExchangeRate", "invoiceExchangeRate", False, 1)
        addField(dest, src, "PExchangeRate", "projectExchangeRate", False, 1)
        addField(dest, src, "Posted", "posted", False)
        addField(dest, src, "GLCExchangeRate", "glcExchangeRate", False, 1)
        addField(dest, src, "PurchaseOrderTypeKey", "voucherType", False)

        If Not IsNothing(src("voucherType")) Then
            headerCustomFieldSetKey = getHeaderFieldSetKey(src("voucherType"))
            addCustomFields(cfEntity:="PO_Header", cfPrefix:="CF_PO_Header_", dest:=dest, src:=src, cfKeyLabel:="CF", entityCFFieldName:="CustomFieldKey", fieldSetKey:=headerCustomFieldSetKey)
        End If
        'Added this so we can also update voucher detail custom fields
        If src.ContainsKey("details") Then
            Dim count As Integer = 0
            For Each p As ASObject In src("details")
                If src.ContainsKey("importMap") Then
                    p("importMap") = src("importMap")
                End If
                detailData = New ASObject()
                count -= 1
                addField(detailData, p, "VoucherDetailKey", "voucherDetailKey", True, count)
                addField(detailData, p, "ItemKey", "itemID", False)
                addField(detailData, p, "ShortDescription", "description", False)

                If u.OverrideBlank(detailData("ShortDescription"), "") = "" Then
                    addField(detailData, p, "ShortDescription", "descriptionLine", False)
                End If
                addField(detailData, p, "ExpenseAccountKey", "expenseAccountNumber", False)
                addField(detailData, p, "PurchaseOrderKey", "purchaseOrderNumber", False)
                addField(detailData, p, "PurchaseOrderLineNumber", "purchaseOrderLineNumber", False)
                addField(detailData, p, "LastVoucher", "lastVoucher", False)
                addField(detailData, p, "WriteOff", "writeOff", False)
                addField(detailData, p, "DateBilled", "dateBilled", False)
                addField(detailData, p, "AmountBilled", "amountBilled", False)
                addField(detailData, p, "ClientKey", "clientID", False)
                addField(detailData, p, "ProjectKey", "projectNumber", False)
                addField(detailData, p, "TaskKey", "taskID", False)
                addField(detailData, p, "ClassKey", "classID", False)
                addField(detailData, p, "OfficeKey", "officeID", False)
                addField(detailData, p, "DepartmentKey", "department", False)
                addField(detailData, p, "TargetGLCompanyKey", "targetGLCompanyKey", False)
                addField(detailData, p, "Quantity", "quantity", False)
                addField(detailData, p, "Unit Description", "unitDescription", False)
                addField(detailData, p, "UnitCost", "unitCost", False)
                addField(detailData, p, "TotalCost", "totalCost", False)
                addField(detailData, p, "Markup", "markup", False)
                addField(detailData, p, "UnitRate", "unitRate", False)

                addField(detailData, p, "GrossAmount", "grossAmount", False)
                addField(detailData, p, "BillableCost", "amountToBill", False)

                addField(detailData, p, "Billable", "billable", False)
                addField(detailData, p, "Taxable", "taxable", False)

                addField(detailData, p, "Taxable2", "taxable2", False)
                addField(detailData, p, "SalesTax1Amount", "salesTax1Amount", False)
                addField(detailData, p, "SalesTax2Amount", "salesTax2Amount", False)
                addField(detailData, p, "PCurrencyID", "pCurrencyID", False)
                addField(detailData, p, "PExchangeRate", "pExchangeRate", False)

                addField(detailData, p, "Close", "close", False)
                addField(detailData, p, "PurchaseOrderAdjustmentNumber", "purchaseOrderAdjustmentNumber", False)
                addField(detailData, p, "StartDate", "startDate", False)
                addField(detailData, p, "EndDate", "endDate", False)
                addField(detailData, p, "ChildGridKey", "childGridKey", False)

                ' The commission field is only mapped on POST requests, so
                ' PUT requests that edit existing lines do not change it.
                If u.OverrideBlank(Me.request.RequestType).ToUpper() = "POST" Then
                    addField(detailData, p, "Commission", "commission", False)
                End If

                If Not IsNothing(p("fieldGroupID")) Then
                    detailCustomFieldSetKey = ag.validFieldSetID(companyKey, p("fieldGroupID"), -1)
                    addCustomFieldsForDetailRows(cfEntity:="PO_Detail", cfPrefix:="CF_PO_Detail_", dest:=detailData, src:=p, cfKeyLabel:="CF", entityCFFieldName:="CustomFieldKey", fieldSetKey:=detailCustomFieldSetKey)
                End If

                detailsList.Add(detailData)
            Next
        End If
        ' As in the fusion variant, details is always added, even when it is empty.
        dest.Add("details", detailsList.ToArray)

    End Sub

    ''' <summary>
    ''' Updates vouchers from the same JSON array shape as postHandler, with the same 100-item and
    ''' empty-batch limits enforced by early exits. Unlike postHandler, it neither requires
    ''' invoiceNumber nor maps AddVoucher, and addVoucherFields leaves commission unmapped because
    ''' the request is not a POST.
    ''' </summary>
    Public Overrides Sub putHandler()
        ' some logging for the put request
        log("Inside put Handler", context.Request.HttpMethod)

        Dim imp As New EDI(EDI.ImportType.Vouchers, companyKey, userKey)
        Dim success As New ASObject
        Dim recordOutput As New ASObject
        Dim data As New ASObject
        Dim voucherKey As Int64 = 0
        Dim headerCustomFieldSetKey As Int64 = 0

        If parms("array").Length > 100 Then
            success.Clear()
            success.Add("error", responseErrors("-900", "voucher"))
            appendError(success)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        End If

        If parms("array").Length = 0 Then
            success.Clear()
            success.Add("error", responseErrors("-901", "voucher"))
            appendError(success)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        ' This is the same preference read as in postHandler, and it must run before the loop
        ' because the fusion mapping reads msHomeCurrencyID.
        Dim customization As String = ""
        Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, "select * from tPreference (nolock) where CompanyKey = " & companyKey)
        If d.Populated = True Then
            customization = u.OverrideNull(row("Customizations"), "")
            customization = customization.ToLower
            If customization.Contains("fusionmarketing") Then
                miFusionMarketing = 1
            End If
            msHomeCurrencyID = u.OverrideNull(row("CurrencyID"), "")
        End If

        For Each item As Object In parms("array")
            success = New ASObject()
            recordOutput = New ASObject
            data = New ASObject
            voucherKey = 0

            'The following 'if' code is so the API can convert modifications made on the UI to API fields only for fusion marketing.
            If miFusionMarketing = 1 Then
                addVoucherFieldsFusion(data, item)
            Else
                addVoucherFields(data, item)
            End If

            imp.parentChildMode = True
            recordOutput = imp.ProcessData(data, True)
            ' Error and success handling match postHandler: gridKey is carried into the error, and
            ' a positive VoucherKey is returned encrypted, with the detail keys written back into
            ' the echoed item.
            If recordOutput.ContainsKey("errors") Then
                If u.OverrideBlank(item("gridKey")).Length > 0 Then
                    gridKey = item("gridKey")
                End If
                success.Add("error", responseErrors(recordOutput, "voucherAdd", StatusCodes.BAD_REQUEST))
                appendError(success)
            Else
                voucherKey = recordOutput("VoucherKey")
                If voucherKey > 0 Then
                    success.Add("voucherKey", APIBase.Encrypt(voucherKey))
                End If

                setDetailKeys(item, recordOutput("keyMap"), "voucherDetailKey")
                success.Add("data", item)
                appendSuccess(success)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Resolves a purchase order type name to its header custom field set key. The name becomes a
    ''' type key through ag.validPurchaseOrderType, the parameters left on the shared d helper are
    ''' cleared, and sptPurchaseOrderTypeGet is run; with no row or a null HeaderFieldSetKey, the
    ''' result is 0.
    ''' </summary>
    Private Function getHeaderFieldSetKey(POTypeName As String) As Int64
        Dim headerCFK As Int64 = 0

        Dim voucherTypeKey As Int64 = ag.validPurchaseOrderType(companyKey, POTypeName, -1)
        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderTypeKey", voucherTypeKey)
        Dim Row As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
        If d.Populated = True Then
            headerCFK = u.OverrideNull(Row("HeaderFieldSetKey"), 0)
        End If

        Return headerCFK

    End Function
End Class
End Namespace
