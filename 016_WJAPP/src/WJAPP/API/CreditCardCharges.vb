' Serves credit-card charge vouchers over the API. GET and DELETE take an encrypted voucherKey
' from the query string, decrypt it and hand it to the purchasing CreditCard module; GET goes
' through LoadAPIDetail, which sorts the module's reply into allowed, denied or not found and
' reshapes allowed data with generateCCChargeResponse. POST and PUT run the same loop over an
' array of 1 to 100 charges: addCreditCardChargesFields maps each charge from API names to import
' field names, one EDI importer processes it, and each charge is reported on its own as a success
' or an error. Results and status codes are collected through the inherited appendSuccess,
' appendError and setupResponse helpers.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
    Public Class CreditCardCharges
        Inherits APIBase

        ''' <summary>
        ''' Home currency code that addCreditCardChargesFields compares with a charge's currencyID;
        ''' a match, like an empty currencyID, forces the header ExchangeRate to 1.
        ''' </summary>
        Private msHomeCurrencyID As String = ""

        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub
        ''' <summary>
        ''' Deletes one voucher identified by the encrypted voucherKey query value. The
        ''' AllowAPIDeletes setting must convert to True, and a missing or unconvertible setting
        ''' counts as False.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            ' Delete credit-card charge details
            Dim allowDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

            ' When deletes are off, responseInvalid is sent and the method returns before any
            ' module or request object does work.
            If Not allowDeletes Then
                responseInvalid()
                Exit Sub
            End If

            Dim ccCharges As WJAPP.Modules.Purchasing.CreditCard = New WJAPP.Modules.Purchasing.CreditCard()
            Dim rq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim response As ASObject = New ASObject

            Try
                ' A missing query string, a missing voucherKey or an empty voucherKey each add
                ' error code "-504". No status code is set on this path.
                If request.QueryString.HasKeys Then
                    If request.QueryString("voucherKey") IsNot Nothing Then
                        If request.QueryString("voucherKey").Length > 0 Then
                            rq.clearParams()
                            ' Decrypt turns the client-facing key back into the internal voucher
                            ' key. POST and PUT return keys through Encrypt, so clients send back
                            ' the value they were given.
                            rq.addParam("VoucherKey", Decrypt(request.QueryString("voucherKey")))

                            response = ccCharges.deleteData(rq)
                            ' accessDenied is tested before response errors, so a denied delete
                            ' answers 403 even if the response also carries errors.
                            If ccCharges.accessDenied Then
                                appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                                setupResponse(context, StatusCodes.FORBIDDEN)
                            ElseIf response IsNot Nothing AndAlso GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(response) Then
                                Dim errorHier As ASObject = New ASObject
                                errorHier.Add("error", responseErrors(response, "creditCardCharges", StatusCodes.BAD_REQUEST))
                                appendError(errorHier)
                                setupResponse(context, StatusCodes.BAD_REQUEST)
                            Else
                                ' On success the module's own response object is returned with a
                                ' confirmation message added to it.
                                response.Add("message", "Credit Card Charges Deleted.")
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
                ' Any exception thrown during decryption, the module call or response building
                ' ends up here as one error entry carrying the exception text. No status code is
                ' set here.
                appendError("Unknown error: " & ex.Message)
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' Fetches one voucher by its encrypted voucherKey. The query-string checks match
        ''' deleteHandler, and the lookup and the access check are done by LoadAPIDetail.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim ccCharges As WJAPP.Modules.Purchasing.CreditCard = New WJAPP.Modules.Purchasing.CreditCard()
            Dim rq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            Try
                If request.QueryString.HasKeys Then
                    If request.QueryString("voucherKey") IsNot Nothing Then
                        If request.QueryString("voucherKey").Length > 0 Then
                            Dim result As APIEntityDetailResult = LoadAPIDetail(Decrypt(request.QueryString("voucherKey")))
                            ' The three result states map to the record under "creditCardCharges",
                            ' a 403 or a 404.
                            If result.Status = APIEntityDetailStatus.Allowed Then
                                data.Add("creditCardCharges", result.Record)
                            ElseIf result.Status = APIEntityDetailStatus.AccessDenied Then
                                appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                                setupResponse(context, StatusCodes.FORBIDDEN)
                            Else
                                appendError("Credit-card charge not found.", "", 0, StatusCodes.NOT_FOUND)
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
        ''' Looks up a voucher by its plain internal key and returns a tagged result instead of
        ''' writing the response, so a caller decides how to report it. Each call builds its own
        ''' module instance and request object.
        ''' </summary>
        Friend Function LoadAPIDetail(ByVal key As Long) As APIEntityDetailResult
            Dim ccCharges As WJAPP.Modules.Purchasing.CreditCard = New WJAPP.Modules.Purchasing.CreditCard()
            Dim rq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            rq.addParam("VoucherKey", key)

            Dim response As ASObject = ccCharges.getData(rq)
            ' The order of checks matters. Denial wins first. A null response, a response with
            ' errors, or one without "data" all become NotFound. For example, a module error on a
            ' valid key is reported to getHandler as a 404, not a 400.
            If ccCharges.accessDenied Then
                Return APIEntityDetailResult.DeniedResult("creditcardcharges", key)
            ElseIf response Is Nothing OrElse
                    GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(response) OrElse
                    Not response.ContainsKey("data") Then
                Return APIEntityDetailResult.NotFoundResult("creditcardcharges", key)
            Else
                ' The "data" object must hold "header", "lines" and "vouchers", because
                ' generateCCChargeResponse reads all three.
                Dim chargeDetails As ASObject = response("data")
                Return APIEntityDetailResult.AllowedResult( _
                    "creditcardcharges", key, generateCCChargeResponse(chargeDetails))
            End If
        End Function

        ''' <summary>
        ''' Adds charges in bulk. One EDI importer, set up for credit-card charges under the
        ''' caller's company and user keys, is reused for every element of parms("array").
        ''' </summary>
        Public Overrides Sub postHandler()
            Dim credentials As WJAPP.Framework.EDI = New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.CreditCardCharges, companyKey, userKey)
            Dim procParams As ASObject = New ASObject
            Dim response As ASObject = New ASObject
            Dim responseHier As ASObject = New ASObject
            Dim voucherKey As Long = 0

            ' Size is checked before anything is processed. For example, 101 elements give "-900"
            ' and an empty array gives "-901", both with status 400 and no charge imported.
            If parms("array").Length > 100 Then
                responseHier.Clear()
                responseHier.Add("error", responseErrors("-900", "creditCardCharges")) ' -900 Array cannot be longer than 100 entries.
                appendError(responseHier)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub

            ElseIf parms("array").Length = 0 Then
                responseHier.Clear()
                responseHier.Add("error", responseErrors("-901", "creditCardCharges")) ' -901 No data found in the array.
                appendError(responseHier)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            ' Each charge is handled on its own, so one failing charge does not stop the rest. The
            ' shared objects are cleared at the top of each pass.
            For Each charge As ASObject In parms("array")
                responseHier.Clear()
                response.Clear()
                procParams.Clear()

                voucherKey = 0
                addCreditCardChargesFields(procParams, charge)

                ' parentChildMode is set on every pass, just before ProcessData, so the importer
                ' receives the header together with its nested "details" lines.
                credentials.parentChildMode = True
                response = credentials.ProcessData(procParams, False)

                ' Return the VoucherKey.
                voucherKey = u.OverrideBlank(response("VoucherKey"), 0L)
                ' OverrideBlank turns a blank VoucherKey into 0, so a voucherKey is returned,
                ' encrypted, only for a positive key. A charge that failed before getting a key
                ' reports just its error.
                If voucherKey > 0 Then responseHier.Add("voucherKey", Encrypt(CStr(voucherKey)))
                If response.ContainsKey("errors") Then
                    ' Import errors are labelled "creditCardAdd" and marked 400 inside the entry.
                    ' The overall status is not changed here.
                    responseHier.Add("error", responseErrors(response, "creditCardAdd", StatusCodes.BAD_REQUEST))
                Else
                    ' On success the submitted charge object itself is echoed back as "data", not
                    ' a reloaded record.
                    responseHier.Add("data", charge)
                End If

                ' Append results to the main response data.
                If response.ContainsKey("errors") Then
                    ' On failure a non-blank gridKey from the charge is copied into the inherited
                    ' gridKey. When several charges fail, the last one's gridKey remains.
                    If u.OverrideBlank(charge("gridKey")).Length > 0 Then gridKey = charge("gridKey")
                    appendError(responseHier)
                Else
                    appendSuccess(responseHier)
                End If
            Next

        End Sub

        ''' <summary>
        ''' Same body as postHandler, using the same importer type, limits and reporting. Nothing in
        ''' this method tells an update apart from an add.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim credentials As WJAPP.Framework.EDI = New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.CreditCardCharges, companyKey, userKey)
            Dim procParams As ASObject = New ASObject
            Dim response As ASObject = New ASObject
            Dim responseHier As ASObject = New ASObject
            Dim voucherKey As Long = 0

            If parms("array").Length > 100 Then
                responseHier.Clear()
                responseHier.Add("error", responseErrors("-900", "creditCardCharges")) ' -900 Array cannot be longer than 100 entries.
                appendError(responseHier)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub

            ElseIf parms("array").Length = 0 Then
                responseHier.Clear()
                responseHier.Add("error", responseErrors("-901", "creditCardCharges")) ' -901 No data found in the array.
                appendError(responseHier)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            For Each charge As ASObject In parms("array")
                responseHier.Clear()
                response.Clear()
                procParams.Clear()

                voucherKey = 0
                addCreditCardChargesFields(procParams, charge)

                credentials.parentChildMode = True
                response = credentials.ProcessData(procParams, False)

                ' Return the VoucherKey.
                voucherKey = u.OverrideBlank(response("VoucherKey"), 0L)
                If voucherKey > 0 Then responseHier.Add("voucherKey", Encrypt(CStr(voucherKey)))
                If response.ContainsKey("errors") Then
                    responseHier.Add("error", responseErrors(response, "creditCardAdd", StatusCodes.BAD_REQUEST))
                Else
                    responseHier.Add("data", charge)
                End If

                ' Append results to the main response data.
                If response.ContainsKey("errors") Then
                    If u.OverrideBlank(charge("gridKey")).Length > 0 Then gridKey = charge("gridKey")
                    appendError(responseHier)
                Else
                    appendSuccess(responseHier)
                End If
            Next
        End Sub


        ''' <summary>
        ''' Copies one API charge into the import's field layout, header first, then one object per
        ''' detail line. Where a destination name appears twice, the ID or number form is mapped
        ''' first and the key form follows with the extra True argument. Both target the same
        ''' destination key, so their order matters.
        ''' </summary>
        Private Sub addCreditCardChargesFields(ByRef dest As ASObject, ByRef src As ASObject)
            ' The inherited isImport flag is passed through with every charge.
            dest("isImport") = isImport

            Dim procCCChargesDetails As ArrayList = New ArrayList
            Dim procCCChargesDetail As ASObject = New ASObject

            addField(dest, src, "ApprovedByKey", "approvedBy")
            addField(dest, src, "Approved", "approved")
            addField(dest, src, "CompanyKey", "companyKey")
            addField(dest, src, "Comment", "comment")
            addField(dest, src, "GLCompanyKey", "glCompanyID")
            addField(dest, src, "GLCompanyKey", "glCompanyKey", True)
            addField(dest, src, "CreatedByKey", "createdByKey")
            addField(dest, src, "Description", "description")
            addField(dest, src, "APAccountKey", "aPAccountNumber")
            addField(dest, src, "APAccountKey", "aPAccountKey", True)
            addField(dest, src, "InvoiceNumber", "invoiceNumber")
            addField(dest, src, "BoughtByKey", "boughtBy")
            addField(dest, src, "BoughtFromKey", "boughtFromKey")
            addField(dest, src, "BoughtFromID", "boughtFromID")
            addField(dest, src, "Exclude1099", "exclude1099")
            addField(dest, src, "InvoiceDate", "invoiceDate")
            addField(dest, src, "OpeningTransaction", "openingTransaction")
            addField(dest, src, "VoucherType", "voucherType")
            addField(dest, src, "BillableCost", "billableCost")
            addField(dest, src, "PostingDate", "postingDate")
            addField(dest, src, "ProjectKey", "projectNumber")
            addField(dest, src, "ProjectKey", "projectKey", True)
            addField(dest, src, "ClassKey", "classID")
            addField(dest, src, "ClassKey", "classKey", True)
            addField(dest, src, "OfficeKey", "officeID")
            addField(dest, src, "OfficeKey", "officeKey", True)
            addField(dest, src, "SalesTaxKey", "salesTaxID")
            addField(dest, src, "SalesTax2Key", "salesTax2ID")
            addField(dest, src, "SalesTax1Amount", "salesTax1Amount")
            addField(dest, src, "SalesTax2Amount", "salesTax2Amount")
            addField(dest, src, "Receipt", "receipt")
            addField(dest, src, "PostMe", "postMe")
            addField(dest, src, "CurrencyID", "currencyID")
            addField(dest, src, "ExchangeRate", "exchangeRate")
            addField(dest, src, "PCurrencyID", "pCurrencyID")
            addField(dest, src, "PExchangeRate", "projectExchangeRate")
            addField(dest, src, "PTotalCost", "pTotalCost")
            addField(dest, src, "RecalcAmounts", "recalcAmounts")

            ' The currency rule reads currencyID and invoiceExchangeRate, not the exchangeRate
            ' field mapped above. Whatever that rule settles on replaces the mapped ExchangeRate.
            Dim currID As String = GetFieldValueString(src, "currencyID")
            Dim exchRate As Double = GetFieldValueNumeric(src, "invoiceExchangeRate", 6)
            Dim invoiceAmount As Double = 0
            Dim homeAmount As Double = 0

            ' All detail mapping and the currency rule sit inside this check. A charge without
            ' "details" keeps the ExchangeRate mapped from exchangeRate and gets no "details"
            ' entry.
            If src.ContainsKey("details") Then
                ' pseudoKey is decremented before each line is used, so lines get -1, -2, -3 and
                ' so on. These negative placeholder keys are distinct per line and cannot collide
                ' with positive stored keys.
                Dim pseudoKey As Integer = 0
                For Each detail As ASObject In src("details")
                    ' Set the import map.
                    If src.ContainsKey("importMap") Then detail("importMap") = src("importMap")

                    procCCChargesDetail = New ASObject
                    pseudoKey -= 1

                    ' The last argument is the default used when the line has no
                    ' vendorDetailDetailKey. For example, the third line without one gets
                    ' VendorPaymentDetailKey -3.
                    addField(procCCChargesDetail, detail, "VendorPaymentDetailKey", "vendorDetailDetailKey", False, pseudoKey)
                    addField(procCCChargesDetail, detail, "BillableCost", "amountToBill")
                    addField(procCCChargesDetail, detail, "ClientKey", "clientID")
                    addField(procCCChargesDetail, detail, "ClientKey", "clientKey", True)
                    addField(procCCChargesDetail, detail, "GLAccountKey", "glAccountID")
                    addField(procCCChargesDetail, detail, "GLAccountKey", "glAccountKey", True)
                    addField(procCCChargesDetail, detail, "VoucherNumber", "voucherInvoiceNumber")
                    ' A line's VoucherKey comes only from its voucherKey. There is no ID form to
                    ' map first.
                    addField(procCCChargesDetail, detail, "VoucherKey", "voucherKey", True)
                    addField(procCCChargesDetail, detail, "OfficeKey", "officeID")
                    addField(procCCChargesDetail, detail, "OfficeKey", "officeKey", True)
                    addField(procCCChargesDetail, detail, "DepartmentKey", "departmentID")
                    addField(procCCChargesDetail, detail, "DepartmentKey", "departmentKey", True)
                    addField(procCCChargesDetail, detail, "ProjectKey", "projectNumber")
                    addField(procCCChargesDetail, detail, "ProjectKey", "projectKey", True)
                    addField(procCCChargesDetail, detail, "SalesTaxKey", "salesTaxID")
                    addField(procCCChargesDetail, detail, "SalesTaxKey", "salesTaxKey", True)
                    addField(procCCChargesDetail, detail, "Taxable", "taxable")
                    addField(procCCChargesDetail, detail, "Taxable2", "taxable2")
                    addField(procCCChargesDetail, detail, "TargetGLCompanyKey", "targetGLCompanyID")
                    addField(procCCChargesDetail, detail, "TargetGLCompanyKey", "targetGLCompanyKey", True)
                    addField(procCCChargesDetail, detail, "TaskKey", "taskID")
                    addField(procCCChargesDetail, detail, "TaskKey", "taskKey", True)
                    addField(procCCChargesDetail, detail, "ClassKey", "classID")
                    addField(procCCChargesDetail, detail, "ClassKey", "classKey", True)
                    addField(procCCChargesDetail, detail, "Billable", "billable")
                    addField(procCCChargesDetail, detail, "Description", "description")
                    addField(procCCChargesDetail, detail, "ExpenseAccountKey", "expenseAccountNumber")
                    addField(procCCChargesDetail, detail, "ItemKey", "itemID")
                    addField(procCCChargesDetail, detail, "Quantity", "quantity")
                    addField(procCCChargesDetail, detail, "DiscAmount", "discAmount")
                    addField(procCCChargesDetail, detail, "Exclude1099", "exclude1099")
                    addField(procCCChargesDetail, detail, "GrossAmount", "grossAmount")
                    addField(procCCChargesDetail, detail, "Markup", "markup")
                    addField(procCCChargesDetail, detail, "MarkupFromProject", "markupFromProject")
                    addField(procCCChargesDetail, detail, "Quantity", "quantity")
                    addField(procCCChargesDetail, detail, "ShortDescription", "shortDescription")
                    addField(procCCChargesDetail, detail, "TargetGLCompanyKey", "targetGLCompanyID")
                    addField(procCCChargesDetail, detail, "TotalCost", "totalCost")
                    addField(procCCChargesDetail, detail, "PTotalCost", "pTotalCost")
                    addField(procCCChargesDetail, detail, "PCurrencyID", "pCurrencyLineID")
                    addField(procCCChargesDetail, detail, "PExchangeRate", "pExchangeRateLine")
                    addField(procCCChargesDetail, detail, "UnitCost", "unitCost")
                    addField(procCCChargesDetail, detail, "UnitDescription", "unitDescription")
                    addField(procCCChargesDetail, detail, "UnitRate", "unitRate")
                    addField(procCCChargesDetail, detail, "VendorKey", "vendorID")
                    addField(procCCChargesDetail, detail, "ChildGridKey", "childGridKey")

                    ' A new ASObject is created for each detail, so every entry in the list is a
                    ' separate line object.
                    procCCChargesDetails.Add(procCCChargesDetail)
                Next

                ' The lines are passed to the importer as an Object array under "details".
                dest.Add("details", procCCChargesDetails.ToArray)
                ' An empty currencyID, or one equal to msHomeCurrencyID, means home currency, so
                ' the rate is pinned to 1 whatever the client sent. For example, currencyID ""
                ' with invoiceExchangeRate 1.25 still stores 1.
                If currID.Length = 0 Or currID = msHomeCurrencyID Then
                    dest("ExchangeRate") = 1
                Else
                    ' A rate is derived from amounts only for a foreign currency with a zero rate
                    ' and two non-zero amounts, rounded to 6 places. For example, home 110 over
                    ' invoice 100 gives 1.1.
                    If currID.Length > 0 And exchRate = 0 And invoiceAmount <> 0 And homeAmount <> 0 Then
                        exchRate = u.Round(homeAmount / invoiceAmount, 6)
                        dest("ExchangeRate") = exchRate
                    Else
                        ' Otherwise invoiceExchangeRate is copied into ExchangeRate, with 1 used
                        ' when it is absent.
                        addField(dest, src, "ExchangeRate", "invoiceExchangeRate", False, 1) ' Default to the home-currency value.
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds the GET payload. The header row, camel-cased, becomes the top-level object. The
        ''' vendor and bought-from vendor fields are set through setVendorResponseFields, the second
        ''' with the "boughtFrom" prefix. The "lines" and "vouchers" tables are converted into
        ''' lists.
        ''' </summary>
        Private Function generateCCChargeResponse(ByVal ccChargeDetails As ASObject) As ASObject
            Dim response As ASObject = New ASObject
            Dim hdr As ASObject = ccChargeDetails("header")

            response = camelCaseASObject(hdr)

            setVendorResponseFields(response, hdr("VendorKey"), hdr("VendorID"), hdr("VendorName"))
            setVendorResponseFields(response, hdr("BoughtFromKey"), hdr("BoughtFromVendorID"), hdr("BoughtFromCompanyName"), "boughtFrom")

            response.Add("lines", getArrayListFromDataTable(ccChargeDetails("lines")))
            response.Add("vouchers", getArrayListFromDataTable(ccChargeDetails("vouchers")))

            Return response
        End Function

    End Class
End Namespace
