' Saves a client invoice header and its lines from a remote request, taking an insert path when
' the incoming InvoiceKey is 0 and an update path when it is positive. Before anything is written
' it checks the tax integration's addresses and duplicates, rejects invoices already flagged as
' posted, and on updates logs credit warnings. Every database step runs through the shared DM
' object, whose connection is held open from the start so the #KeyMap temp table read near the end
' is still visible, and is set back to auto-close on each exit. After the save it returns a line
' key map, can set the approved status and date, and when asked hands the invoice to post, whose
' errors then replace the response.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Billing
Partial Public Class ClientInvoice
    Inherits RemoteObjectHandler 'ALWAYS inherit from this
    Implements IValidation

    ''' <summary>
    ''' Returns the shared response object, or the response from post when that call reported
    ''' errors; callers read errors, keyMap and, on inserts, the new InvoiceKey from it.
    ''' </summary>
    Public Function updateEDI(ByVal request As ASObject) As ASObject
        ' When initRequest fails, the response it prepared is returned as is; nothing has changed
        ' the connection state yet, so no reset is needed on this exit.
        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim invoice As Object
        Dim lines As Array
        Dim invoiceKey As Long
        Dim errStr As String = ""
        Dim SQL As String
        ' Stays 0 on the update path; only the insert branch reads the identity into it, and its
        ' value later decides whether the response and invoiceKey take the new key.
        Dim oIdentifier As Long
        Dim msg As String = ""
        ' Set only when the save procedure returns 1; it gates the event log entry and
        ' clientInvoiceUpdatedRTN.
        Dim WasPosted As Boolean = False
        Dim lngNewInvoiceKey As Long = 0
        ' Keys 1 and 2 hold the action constants passed to LogEvent, keys 3 and 4 the matching
        ' words for the message, so index intAction + 2 picks the word for intAction.
        Dim strACTIONS As New Collections.Hashtable

        invoice = parms("Invoice")
        ' A key of 0 selects the insert branch below and any positive key selects the update
        ' branch; the same value also decides whether the credit log warning runs and whether the
        ' posted check applies.
        invoiceKey = OverrideBlank(invoice("InvoiceKey"), 0, "")
        ' Read once here and checked against 1 after the save to decide whether the approval
        ' status change runs.
        Dim onApprovedAction As Integer = OverrideBlank(invoice(ACTION_APPROVED), 0, "")

        ' From here on every return must set AutoCloseConnection back to True, as each early exit
        ' below does; otherwise the connection stays open after this call.
        DM.AutoCloseConnection = False

        ' The tables created here must exist before updateDataFillTables stages lines on the
        ' insert path and before the #KeyMap query at the end.
        If Not updateDataCreateTables() Then
            DM.AutoCloseConnection = True 'Why do this, you wonder?  Anybody who wants to use the DM needs it to be an auto-close database.  It set itself false above (all the time), whether it needed to or not.  From then on, whenever anybody does ANYTHING, if there's an error, the price is high.  Once we're out of this code, set it back to true.
            Return response
        End If

        ' The same flag drives both the checks just below and the tax recalculation after each
        ' save, so both paths stay consistent with one preference read.
        Dim IntegrateWithAvalara = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0, "")
        If IntegrateWithAvalara Then
            Dim GLCompanyKey As Integer = OverrideBlank(invoice("GLCompanyKey"), 0, "")
            ' When the invoice has a project but no GLCompanyKey, the project's GLCompanyKey is
            ' used instead; for example ProjectKey 55 with GLCompanyKey 0 looks up project 55's
            ' company. This value is only used for the address lookup and the tax token; the saved
            ' @GLCompanyKey still comes from the invoice itself.
            If OverrideBlank(invoice("ProjectKey"), 0, "") > 0 And GLCompanyKey = 0 Then
                Dim projectResponse = getASObjectFromDataRow(GetProjectRow(OverrideBlank(invoice("ProjectKey"), 0, "")), False)
                GLCompanyKey = OverrideBlank(projectResponse("GLCompanyKey"), 0, "")

            End If
            ' The company address for that GL company must exist; a null or empty result appends
            ' -701 and stops before any write.
            Dim companyAddressResponse As ASObject = GetCompanyAddress(GLCompanyKey, companyKey)
            If companyAddressResponse Is Nothing OrElse companyAddressResponse.Count = 0 Then
                appendError("-701", "row", invoiceKey, "addinvoice")
                DM.AutoCloseConnection = True
                Return response
            End If
            ' The client must have an address as well; a missing one appends -702 and stops.
            Dim clientAddressResponse As ASObject = GetClientAddress(invoice("ClientKey"), 0)
            If clientAddressResponse Is Nothing OrElse clientAddressResponse.Count = 0 Then
                appendError("-702", "row", invoiceKey, "addinvoice")
                DM.AutoCloseConnection = True
                Return response
            End If
            ' Only new invoices are checked against the tax service, looking the transaction up by
            ' invoice number, or by the key text "0" when the number is blank.
            If invoiceKey = 0 Then
                Dim avalaraToken As New AvalaraAvaTax(companyKey, userKey, GLCompanyKey, False)
                Dim avalaraResponse As New AvaTaxResponse(Nothing)
                avalaraResponse = avalaraToken.getTransactionByCode(OverrideBlank(invoice("InvoiceNumber"), invoiceKey.ToString), invoiceKey)
                ' A transaction whose code equals the invoice number appends -707 and aborts, so a
                ' new invoice is not saved over an existing remote transaction.
                If OverrideBlank(avalaraResponse.resp.Item("code") = OverrideBlank(invoice("InvoiceNumber"), invoiceKey.ToString)) Then
                    appendError("-707", "row", invoiceKey, "addinvoice")
                    DM.AutoCloseConnection = True
                    Return response
                End If
            End If

        End If
        ' An existing invoice whose request carries the posted flag set to 1 is refused with -905
        ' before the credit log or the header update runs.
        If invoiceKey > 0 And OverrideBlank(invoice(ACTION_POSTED), 0, "") = 1 Then
            appendError("-905", "row", invoiceKey, "addinvoice")
            DM.AutoCloseConnection = True
            Return response
        End If
        If invoiceKey > 0 Then 'We only want to do this on an update.
            'Here I loop through all transactions for the invoice (AR and TT) and add credit log entries for any that occured as a result of an override of hours, expenses and/or BL with NO ADJUSTMENTS.  Other entries WITH ADJUSTMENTS are logged in the sp for the override transaction.
            DM.RemoveParameters(False)
            ' Runs ahead of the header update and with the exchange rate the request is about to
            ' save, so the procedure sees the stored transactions before sptInvoiceUpdate changes
            ' them.
            DM.AddParameter("@CompanyKey", companyKey)
            DM.AddParameter("@Entity", "INVOICE")
            DM.AddParameter("@EntityKey", invoiceKey)
            DM.AddParameter("@UserKey", userKey)
            DM.AddParameter("@NewExchangeRate", SqlDbType.Decimal, , OverrideBlank(invoice("ExchangeRate"), 1.0, "", 6), 24, 7)
            DM.ExecNonQuery("spGLPostCreditLogWarning")
        End If
        ' The client's PaymentTermsKey is used only by the insert branch as the fallback for a
        ' blank TermsKey; for example blank TermsKey with client terms 3 saves 3. The update
        ' branch falls back to 0 instead.
        Dim company As DataRow = GetCompanyRow(invoice("ClientKey"))
        Dim paymentTerms As Long = 0
        If Not IsNothing(company) Then
            paymentTerms = OverrideBlank(company("PaymentTermsKey"), 0, "")
        End If

        If invoiceKey = 0 Then 'This is an insert.

            'lines
            If Not parms("lines") Is Nothing Then
                ' Inserted and updated lines are both staged through updateDataFillTables before
                ' the header is saved; a failure in either call returns before sptInvoiceSave
                ' runs.
                If Not parms("lines")("insertedItems") Is Nothing Then
                    lines = parms("lines")("insertedItems")
                    If Not updateDataFillTables(lines) Then
                        DM.AutoCloseConnection = True
                        Return response
                    End If
                End If
            End If

            'lines
            If Not parms("lines") Is Nothing Then
                If Not parms("lines")("updatedItems") Is Nothing Then
                    lines = parms("lines")("updatedItems")
                    If Not updateDataFillTables(lines) Then
                        DM.AutoCloseConnection = True
                        Return response
                    End If
                End If
            End If

            'Save
            DM.RemoveParameters(False)
            ' On this path @InvoiceKey is always 0; the new key comes back through the @oIdentity
            ' output added below.
            DM.AddParameter("@CompanyKey", SqlDbType.Int, , companyKey)
            DM.AddParameter("@InvoiceKey", SqlDbType.Int, , invoiceKey)
            DM.AddParameter("@InvoiceStatus", SqlDbType.SmallInt, , DBValue(OverrideBlank(invoice("InvoiceStatus"), 1, "")))
            DM.AddParameter("@ClientKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("ClientKey"), 0, "")))
            DM.AddParameter("@ContactName", SqlDbType.VarChar, 100, DBValue(OverrideBlank(invoice("ContactName"), "")))
            DM.AddParameter("@PrimaryContactKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("PrimaryContactKey"), 0, "")))
            DM.AddParameter("@AddressKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("AddressKey"), 0, ""), 0))
            DM.AddParameter("@AdvanceBill", SqlDbType.TinyInt, , OverrideBlank(invoice("AdvanceBill"), 0, ""))
            DM.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 35, DBValue(OverrideBlank(invoice("InvoiceNumber"), "")))
            ' Insert dates go through DBDateValue while the update branch passes dates through
            ' DBValue, so the two paths may convert a blank date differently.
            DM.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, , DBDateValue(invoice("InvoiceDate"), True))
            DM.AddParameter("@DueDate", SqlDbType.SmallDateTime, , DBDateValue(invoice("DueDate"), True))
            DM.AddParameter("@PostingDate", SqlDbType.SmallDateTime, , DBDateValue(invoice("PostingDate"), True))
            ' Falls back to the client's payment terms found above when the request has no
            ' TermsKey.
            DM.AddParameter("@TermsKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("TermsKey"), paymentTerms, "")))
            DM.AddParameter("@ARAccountKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("ARAccountKey"), 0, "")))
            DM.AddParameter("@ClassKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("ClassKey"), 0, ""), 0))
            DM.AddParameter("@ProjectKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("ProjectKey"), 0, ""), 0))
            DM.AddParameter("@RetainerAmount", SqlDbType.Money, , DBValue(OverrideBlank(invoice("RetainerAmount"), 0.0, "", 2)))
            DM.AddParameter("@WriteoffAmount", SqlDbType.Money, , DBValue(OverrideBlank(invoice("WriteoffAmount"), 0.0, "", 2)))
            DM.AddParameter("@DiscountAmount", SqlDbType.Money, , DBValue(OverrideBlank(invoice("DiscountAmount"), 0.0, "", 2)))
            DM.AddParameter("@SalesTaxAmount", SqlDbType.Money, , DBValue(OverrideBlank(invoice("SalesTaxAmount"), 0.0, "", 2)))
            DM.AddParameter("@SalesTax1Amount", SqlDbType.Money, , DBValue(OverrideBlank(invoice("SalesTax1Amount"), 0.0, "", 2)))
            DM.AddParameter("@SalesTax2Amount", SqlDbType.Money, , DBValue(OverrideBlank(invoice("SalesTax2Amount"), 0.0, "", 2)))
            DM.AddParameter("@TotalNonTaxAmount", SqlDbType.Money, , DBValue(OverrideBlank(invoice("TotalNonTaxAmount"), 0.0, "", 2)))
            DM.AddParameter("@InvoiceTotalAmount", SqlDbType.Money, , DBValue(OverrideBlank(invoice("InvoiceTotalAmount"), 0.0, "", 2)))
            DM.AddParameter("@AmountReceived", SqlDbType.Money, , DBValue(OverrideBlank(invoice("AmountReceived"), 0.0, "", 2)))
            DM.AddParameter("@HeaderComment", DBValue(OverrideBlank(invoice("HeaderComment"), "")))
            DM.AddParameter("@SalesTaxKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("SalesTaxKey"), 0, "")))
            DM.AddParameter("@SalesTax2Key", SqlDbType.Int, , DBValue(OverrideBlank(invoice("SalesTax2Key"), 0, "")))
            DM.AddParameter("@ApprovedByKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("ApprovedByKey"), 0, "")))
            DM.AddParameter("@InvoiceTemplateKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("InvoiceTemplateKey"), 0, ""), 0))
            DM.AddParameter("@UserDefined1", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined1"), "")))
            DM.AddParameter("@UserDefined2", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined2"), "")))
            DM.AddParameter("@UserDefined3", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined3"), "")))
            DM.AddParameter("@UserDefined4", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined4"), "")))
            DM.AddParameter("@UserDefined5", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined5"), "")))
            DM.AddParameter("@UserDefined6", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined6"), "")))
            DM.AddParameter("@UserDefined7", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined7"), "")))
            DM.AddParameter("@UserDefined8", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined8"), "")))
            DM.AddParameter("@UserDefined9", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined9"), "")))
            DM.AddParameter("@UserDefined10", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined10"), "")))
            DM.AddParameter("@Downloaded", SqlDbType.TinyInt, , OverrideBlank(invoice("Downloaded"), 0, ""))
            DM.AddParameter("@Printed", SqlDbType.TinyInt, , OverrideBlank(invoice("Printed"), 0, ""))
            DM.AddParameter("@ParentInvoice", SqlDbType.TinyInt, , OverrideBlank(invoice("ParentInvoice"), 0, ""))
            DM.AddParameter("@Emailed", SqlDbType.TinyInt, , OverrideBlank(invoice("Emailed"), 0, ""))
            DM.AddParameter("@GLCompanyKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("GLCompanyKey"), 0, ""), 0))
            DM.AddParameter("@OfficeKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("OfficeKey"), 0, ""), 0))
            DM.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, , OverrideBlank(invoice("OpeningTransaction"), 0, ""))
            DM.AddParameter("@LayoutKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("LayoutKey"), 0, ""), 0))
            DM.AddParameter("@CampaignKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("CampaignKey"), 0, ""), 0))
            DM.AddParameter("@TransactionsUpdated", SqlDbType.TinyInt, , OverrideBlank(invoice("TransactionsUpdated"), 0, ""))
            DM.AddParameter("@AlternatePayerKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("AlternatePayerKey"), 0, ""), 0))
            DM.AddParameter("@BillingGroupKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("BillingGroupKey"), 0, ""), 0))
            DM.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(invoice("CurrencyID"), "")))
            DM.AddParameter("@ExchangeRate", SqlDbType.Decimal, , OverrideBlank(invoice("ExchangeRate"), 1.0, "", 6), 24, 7)
            ' Only inserts send @CreatedByKey; the update procedure gets no user key at all.
            DM.AddParameter("@CreatedByKey", SqlDbType.Int, , userKey)
            DM.AddParameter("@DeliveryDate", SqlDbType.SmallDateTime, , DBDateValue(invoice("DeliveryDate"), True))
            ' Read back by GetIdentity after the save to give the caller the new InvoiceKey.
            DM.AddIdentity("@oIdentity")
            ' Any exception from the save or the follow-up logging, rollup or tax call becomes one
            ' appended error with the exception text, and the method returns with the connection
            ' reset.
            Try
                DM.ExecNonQuery("sptInvoiceSave")
                ' When DM recorded errors, none of the steps below run and the method goes on to
                ' the key map with no identity read.
                If DM.ErrorCount = 0 Then
                    ' A return of 1 marks the invoice as posted; each listed negative value maps
                    ' to an error code 7 lower, for example -1 gives "-8" and -26 gives "-33", and
                    ' any value with no case of its own gives "-34". Appending an error here does
                    ' not stop the logging, rollup and tax steps that follow.
                    Select Case DM.ReturnValue
                        Case 1
                            WasPosted = True
                        Case -1
                            appendError("-8", "row", invoiceKey, "addinvoice")
                        Case -2
                            appendError("-9", "row", invoiceKey, "addinvoice")
                        Case -3
                            appendError("-10", "row", invoiceKey, "addinvoice")
                        Case -4
                            appendError("-11", "row", invoiceKey, "addinvoice")
                        Case -5
                            appendError("-12", "row", invoiceKey, "addinvoice")
                        Case -6
                            appendError("-13", "row", invoiceKey, "addinvoice")
                        Case -7
                            appendError("-14", "row", invoiceKey, "addinvoice")
                        Case -8
                            appendError("-15", "row", invoiceKey, "addinvoice")
                        Case -9
                            appendError("-16", "row", invoiceKey, "addinvoice")
                        Case -10
                            appendError("-17", "row", invoiceKey, "addinvoice")
                        Case -11
                            appendError("-18", "row", invoiceKey, "addinvoice")
                        Case -12
                            appendError("-19", "row", invoiceKey, "addinvoice")
                        Case -13
                            appendError("-20", "row", invoiceKey, "addinvoice")
                        Case -14
                            appendError("-21", "row", invoiceKey, "addinvoice")
                        Case -15
                            appendError("-22", "row", invoiceKey, "addinvoice")
                        Case -16
                            appendError("-23", "row", invoiceKey, "addinvoice")
                        Case -17
                            appendError("-24", "row", invoiceKey, "addinvoice")
                        Case -19
                            appendError("-26", "row", invoiceKey, "addinvoice")
                        Case -20
                            appendError("-27", "row", invoiceKey, "addinvoice")
                        Case -21
                            appendError("-28", "row", invoiceKey, "addinvoice")
                        Case -22
                            appendError("-29", "row", invoiceKey, "addinvoice")
                        Case -23
                            appendError("-30", "row", invoiceKey, "addinvoice")
                        Case -24
                            appendError("-31", "row", invoiceKey, "addinvoice")
                        Case -25
                            appendError("-32", "row", invoiceKey, "addinvoice")
                        Case -26
                            appendError("-33", "row", invoiceKey, "addinvoice")
                        Case Else
                            appendError("-34", "row", invoiceKey, "addinvoice")
                    End Select
                    strACTIONS.Add(1, ACTION_UPDATED)
                    strACTIONS.Add(2, ACTION_INSERTED)
                    strACTIONS.Add(3, "updated")
                    strACTIONS.Add(4, "inserted")
                    Dim intAction As Integer = 1
                    Dim returnKey As Long = invoiceKey
                    ' invoiceKey is 0 on this path, so intAction becomes 2 and the new key read
                    ' from @oIdentity is used for logging, rollup and the response.
                    If invoiceKey <= 0 Then
                        intAction = 2
                        oIdentifier = DM.GetIdentity("@oIdentity")
                        returnKey = oIdentifier
                    End If
                    ' Produces, for example, "Invoice was inserted" for a blank number, or
                    ' "Invoice 100 was inserted" when InvoiceNumber is 100.
                    msg = "Invoice was " & strACTIONS(intAction + 2)
                    If OverrideBlank(invoice("InvoiceNumber"), "") <> "" Then
                        msg = "Invoice " & invoice("InvoiceNumber") & " was " & strACTIONS(intAction + 2)
                    End If
                    ' The event log entry and clientInvoiceUpdatedRTN happen only when the save
                    ' procedure returned 1.
                    If WasPosted Then
                        LogEvent(companyKey, userKey, "Client Invoice", returnKey, strACTIONS(intAction), 0, msg, OverrideBlank(invoice("InvoiceNumber"), ""), OverrideBlank(invoice("ClientID"), ""), 0)
                        clientInvoiceUpdatedRTN(returnKey)
                    End If
                    ' Runs for every save that DM reported without errors, whatever the return
                    ' value.
                    projectRollup(returnKey)
                    If IntegrateWithAvalara Then
                        ' The tax request copies the original request and adds the new key with
                        ' the newTransaction and deleteInvoice flags before calculateTaxesAvalara
                        ' is called.
                        Dim avalaraRequest As New RemoteObjectRequest(request)
                        avalaraRequest.addParam("invoiceKey", oIdentifier)
                        avalaraRequest.addParam("newTransaction", True)
                        avalaraRequest.addParam("deleteInvoice", True)
                        calculateTaxesAvalara(avalaraRequest)

                    End If
                End If
            Catch ex As Exception
                ' The exception message is appended to a fixed sentence, so the caller sees both
                ' the context and the underlying cause.
                errStr = "The invoice could not be updated, an unexpected error occurred while saving the invoice."
                errStr &= " " & ex.Message
                appendError(errStr, "row", "", "")
                DM.AutoCloseConnection = True
                Return response
            End Try
        Else 'This is an update.

            'Save
            DM.RemoveParameters(False)
            ' The update sends a smaller set than the insert: no status, client, retainer, tax or
            ' total amounts, received amount or creator key, and no identity output.
            DM.AddParameter("@CompanyKey", SqlDbType.Int, , companyKey)
            DM.AddParameter("@InvoiceKey", SqlDbType.Int, , invoiceKey)
            DM.AddParameter("@ContactName", SqlDbType.VarChar, 100, DBValue(OverrideBlank(invoice("ContactName"), "")))
            DM.AddParameter("@PrimaryContactKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("PrimaryContactKey"), 0, ""), 0))
            DM.AddParameter("@AddressKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("AddressKey"), 0, ""), 0))
            DM.AddParameter("@AdvanceBill", SqlDbType.TinyInt, , OverrideBlank(invoice("AdvanceBill"), 0, ""))
            DM.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 35, DBValue(OverrideBlank(invoice("InvoiceNumber"), "")))
            DM.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, , DBValue(invoice("InvoiceDate")))
            DM.AddParameter("@DueDate", SqlDbType.SmallDateTime, , DBValue(invoice("DueDate")))
            DM.AddParameter("@PostingDate", SqlDbType.SmallDateTime, , DBValue(invoice("PostingDate")))
            DM.AddParameter("@TermsKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("TermsKey"), 0, ""), 0))
            DM.AddParameter("@ARAccountKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("ARAccountKey"), 0, ""), 0))
            DM.AddParameter("@ClassKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("ClassKey"), 0, ""), 0))
            DM.AddParameter("@ProjectKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("ProjectKey"), 0, ""), 0))
            ' These two amounts are passed without DBValue, unlike the insert branch.
            DM.AddParameter("@WriteoffAmount", SqlDbType.Money, , OverrideBlank(invoice("WriteoffAmount"), 0.0, "", 2))
            DM.AddParameter("@DiscountAmount", SqlDbType.Money, , OverrideBlank(invoice("DiscountAmount"), 0.0, "", 2))
            DM.AddParameter("@HeaderComment", DBValue(OverrideBlank(invoice("HeaderComment"), "")))
            DM.AddParameter("@SalesTaxKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("SalesTaxKey"), 0, ""), 0))
            DM.AddParameter("@SalesTax2Key", SqlDbType.Int, , DBValue(OverrideBlank(invoice("SalesTax2Key"), 0, ""), 0))
            DM.AddParameter("@ApprovedByKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("ApprovedByKey"), 0, ""), 0))
            DM.AddParameter("@InvoiceTemplateKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("InvoiceTemplateKey"), 0, ""), 0))
            DM.AddParameter("@UserDefined1", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined1"), "")))
            DM.AddParameter("@UserDefined2", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined2"), "")))
            DM.AddParameter("@UserDefined3", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined3"), "")))
            DM.AddParameter("@UserDefined4", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined4"), "")))
            DM.AddParameter("@UserDefined5", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined5"), "")))
            DM.AddParameter("@UserDefined6", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined6"), "")))
            DM.AddParameter("@UserDefined7", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined7"), "")))
            DM.AddParameter("@UserDefined8", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined8"), "")))
            DM.AddParameter("@UserDefined9", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined9"), "")))
            DM.AddParameter("@UserDefined10", SqlDbType.VarChar, 250, DBValue(OverrideBlank(invoice("UserDefined10"), "")))
            DM.AddParameter("@Downloaded", SqlDbType.TinyInt, , OverrideBlank(invoice("Downloaded"), 0, ""))
            DM.AddParameter("@Printed", SqlDbType.TinyInt, , OverrideBlank(invoice("Printed"), 0, ""))
            DM.AddParameter("@ParentInvoice", SqlDbType.TinyInt, , OverrideBlank(invoice("ParentInvoice"), 0, ""))
            DM.AddParameter("@Emailed", SqlDbType.TinyInt, , OverrideBlank(invoice("Emailed"), 0, ""))
            DM.AddParameter("@GLCompanyKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("GLCompanyKey"), 0, ""), 0))
            DM.AddParameter("@OfficeKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("OfficeKey"), 0, ""), 0))
            DM.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, , OverrideBlank(invoice("OpeningTransaction"), 0, ""))
            DM.AddParameter("@LayoutKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("LayoutKey"), 0, ""), 0))
            DM.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(invoice("CurrencyID"), "")))
            DM.AddParameter("@ExchangeRate", SqlDbType.Decimal, , OverrideBlank(invoice("ExchangeRate"), 1.0, "", 6), 24, 7)
            DM.AddParameter("@CampaignKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("CampaignKey"), 0, ""), 0))
            DM.AddParameter("@BillingGroupKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("BillingGroupKey"), 0, ""), 0))
            DM.AddParameter("@AlternatePayerKey", SqlDbType.Int, , DBValue(OverrideBlank(invoice("AlternatePayerKey"), 0, ""), 0))
            DM.AddParameter("@DeliveryDate", SqlDbType.SmallDateTime, , DBValue(invoice("DeliveryDate")))
            DM.ExecNonQuery("sptInvoiceUpdate")

            ' Each known negative return value appends a readable message; a negative value with
            ' no case appends nothing, so errorsExist stays as it was and the update continues.
            If DM.ReturnValue < 0 Then
                Select Case DM.ReturnValue
                    Case -1
                        appendError("Invoice number already exists", "row", "", "")
                    Case -2
                        appendError("This advance billing has already been applied to other invoices and can not be converted to a normal invoice.", "row", "", "")
                    Case -3
                        appendError("This parent invoice has existing child invoices. You must first delete the child invoices.", "row", "", "")
                    Case -4
                        appendError("You can not make a recurring invoice into a parent invoice.", "row", "", "")
                    Case -5
                        appendError("You can not make an invoice with advance billings applied a parent invoice.", "row", "", "")
                    Case -6
                        appendError("You can not make an invoice with credits applied a parent invoice.", "row", "", "")
                    Case -7
                        appendError("You can not make an invoice with receipts applied a parent invoice.", "row", "", "")
                    Case -8
                        appendError("You can not convert a normal invoice to an advance billing if it has other advance billings applied to it.", "row", "", "")
                    Case -9
                        appendError("The company on the project does not match the company on the invoice.", "row", "", "")
                    Case -10
                        appendError("You cannot convert this invoice to an advance billing if it has some time and material lines.", "row", "", "")
                    Case -11
                        appendError("The posting date is invalid", "row", "", "")

                    Case -12
                        appendError("The invoice is posted", "row", "", "")
                    Case Else
                End Select
            End If
            ' Errors from the update stop the method before any line is touched, so lines are
            ' never saved against a header the procedure refused.
            If errorsExist Then
                DM.AutoCloseConnection = True
                Return response
            End If

            'lines
            Dim newLineResponse As New ASObject
            If Not parms("lines") Is Nothing Then
                If Not parms("lines")("insertedItems") Is Nothing Then
                    lines = parms("lines")("insertedItems")
                    ' Unlike the insert path, each inserted line is given the header's InvoiceKey
                    ' and saved one at a time through insertLine with its own request copy.
                    For Each line As ASObject In lines
                        line.Add("InvoiceKey", invoiceKey)
                        Dim lineRequest As New RemoteObjectRequest(request)
                        lineRequest.addParam("line", line)
                        newLineResponse = insertLine(lineRequest)
                    Next
                End If
            End If

            'lines
            If Not parms("lines") Is Nothing Then
                If Not parms("lines")("updatedItems") Is Nothing Then
                    lines = parms("lines")("updatedItems")
                    ' Updated lines go through the same insertLine call but keep whatever
                    ' InvoiceKey they already carry.
                    For Each line As ASObject In lines
                        Dim lineRequest As New RemoteObjectRequest(request)
                        lineRequest.addParam("line", line)
                        newLineResponse = insertLine(lineRequest)
                    Next
                End If
            End If

            strACTIONS.Add(1, ACTION_UPDATED)
            strACTIONS.Add(2, ACTION_INSERTED)
            strACTIONS.Add(3, "updated")
            strACTIONS.Add(4, "inserted")
            ' invoiceKey is positive on this path, so intAction stays 1, the message reads
            ' "updated" and oIdentifier stays 0.
            Dim intAction As Integer = 1
            Dim returnKey As Long = invoiceKey
            If invoiceKey <= 0 Then
                intAction = 2
                oIdentifier = DM.GetIdentity("@oIdentity")
                returnKey = oIdentifier
            End If
            msg = "Invoice was " & strACTIONS(intAction + 2)
            If OverrideBlank(invoice("InvoiceNumber"), "") <> "" Then
                msg = "Invoice " & invoice("InvoiceNumber") & " was " & strACTIONS(intAction + 2)
            End If
            ' Only the insert branch sets WasPosted, so on this path the event log and
            ' clientInvoiceUpdatedRTN are reached only if that changes.
            If WasPosted Then
                LogEvent(companyKey, userKey, "Client Invoice", returnKey, strACTIONS(intAction), 0, msg, OverrideBlank(invoice("InvoiceNumber"), ""), OverrideBlank(invoice("ClientID"), ""), 0)
                clientInvoiceUpdatedRTN(returnKey)
            End If
            projectRollup(returnKey)
            ' The tax call for an update passes the existing key with an adjustment reason and
            ' description instead of the new-transaction flags.
            If IntegrateWithAvalara Then
                Dim avalaraRequest As New RemoteObjectRequest(request)
                avalaraRequest.addParam("invoiceKey", returnKey)
                avalaraRequest.addParam("adjustmentReason", "Other")
                avalaraRequest.addParam("adjustmentDescription", "The invoice was updated")
                calculateTaxesAvalara(avalaraRequest)

            End If
        End If

        Dim keyMap As New KeyMap
        ' #KeyMap rows for invoice lines pair each old line key with its saved key, letting the
        ' caller match its rows to the database; this query must run while the connection is still
        ' open.
        SQL = "select * from #KeyMap where Entity = 'tInvoiceLine' "
        DM.RemoveParameters(False)
        Dim results As Collections.ArrayList = DM.ExecuteArrayList(CommandType.Text, SQL)
        ' The key map query is the last step that needs the temp tables, so the connection goes
        ' back to auto-close right after it.
        DM.AutoCloseConnection = True
        For Each row As Object In results
            keyMap.addKey(row("Entity"), row("OldKey"), row("NewKey"))
        Next
        ' Always set, even when the save failed, in which case it holds whatever rows #KeyMap
        ' contains.
        response("keyMap") = keyMap.getList()
        ' Only an insert sets oIdentifier, so only then does the response carry InvoiceKey and
        ' invoiceKey switch to the new key used by the status change and post below.
        If oIdentifier > 0 Then
            response("InvoiceKey") = oIdentifier
            invoiceKey = oIdentifier
        End If

        'Change status
        If onApprovedAction = 1 Then
            DM.RemoveParameters(False)
            DM.AddParameter("@InvoiceKey", SqlDbType.Int, , invoiceKey)
            DM.AddParameter("@Status", SqlDbType.Int, 0, 4)
            ' The comment is cut to 500 characters to fit the parameter size given here.
            DM.AddParameter("@ApprovalComments", SqlDbType.VarChar, 500, Left(OverrideBlank(invoice("ApprovalComment")), 500))
            DM.ExecNonQuery(CommandType.StoredProcedure, "sptInvoiceChangeStatus", True)
            ' An approval date from the request overrides the stored one only when it is not
            ' blank; only its date part is saved, so a value with a time of day loses the time.
            If OverrideBlank(invoice("ApprovalDate"), "").Length > 0 Then
                Dim appDate As Date = OverrideBlank(invoice("ApprovalDate"), "")
                SQL = "update tInvoice set ApprovedDate = @ApprovedDate where InvoiceKey = @InvoiceKey"
                DM.RemoveParameters(False)
                DM.AddParameter("@ApprovedDate", SqlDbType.DateTime, , appDate.Date)
                DM.AddParameter("@InvoiceKey", SqlDbType.Int, , invoiceKey)
                DM.ExecNonQuery(CommandType.Text, SQL, True)
            End If
        End If

        ' Keeps the current response so it can be restored when posting is skipped or post reports
        ' no errors.
        Dim Response2 As ASObject = response
        Dim postResponse As New ASObject
        ' Posting happens only when the posted flag converts to True and no error has been
        ' appended so far.
        If CBool(convertBoolean(invoice(ACTION_POSTED), False)) Then
            If Not errorsExist Then
                'We need to load the invoiceKey into the request for later calls below.
                request("parameters")("InvoiceKey") = invoiceKey
                ' A new invoice sent with key 0 gets its new key written into the header, so post
                ' receives the same key as the request parameters.
                If OverrideBlank(invoice("InvoiceKey"), 0, "") = 0 Then
                    invoice("InvoiceKey") = invoiceKey
                End If
                request("parameters")("header") = invoice
                postResponse = post(request)
            End If
        End If

        ' When posting was skipped, postResponse is an empty object with no errors entry, so the
        ' saved response, including keyMap, is returned.
        If Not IsNothing(postResponse("errors")) Then
            response = postResponse
        Else
            response = Response2
        End If


        Return response

    End Function

End Class
End Namespace
