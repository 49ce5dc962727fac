' Saves edits to a client invoice header and keeps any linked Avalara AvaTax transaction in step.
' updateHeader reads the stored invoice row before writing, so it can compare old and new values.
' When Avalara is enabled, it checks the new number and address first, then runs a
' foreign-currency warning procedure and sptInvoiceUpdate through the shared db object. Negative
' return codes become user-facing errors. On success it logs date changes and sends Avalara tax
' adjustments. The response always carries ExchangeRateOK, taken from the warning procedure or
' left at 1.
Imports GALTEVIO.Framework
Imports Launch.Framework
Imports System.Linq
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Converters
Imports Launch.Framework.Converters
Imports ComponentSpace.SAML2

Namespace WJAPP.Modules.Billing
    Partial Public Class ClientInvoice
        Inherits RemoteObjectHandler
        Implements IValidation
        Public Function updateHeader(request As ASObject) As ASObject
            ' initRequest must succeed before parms is read. When it fails, the response it
            ' prepared is returned unchanged and nothing is written.
            If Not initRequest(request, True, False) Then Return response
            Dim header As ASObject = parms("header")
            ' A blank or missing InvoiceKey becomes 0, which also makes the currency warning block
            ' below skip.
            Dim invoiceKey As Long = OverrideBlank(header("InvoiceKey"), 0L, "")
            Dim headerComment As String = OverrideBlank(header("HeaderComment"), "")
            ' Stays 1 unless the currency warning procedure runs. It ends up in the response as
            ' ExchangeRateOK on every path that reaches the end.
            Dim newExchangeRate As Integer = 1
            Dim strEvent As String

            ' A missing preference becomes 0. Every Avalara step in this method, both before and
            ' after the save, depends on this flag being non-zero.
            Dim avalaraEnabled As Long = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0L, "")
            Dim invoiceRow As DataRow
            invoiceRow = GetInvoiceRow(invoiceKey)
            ' Snapshot of the stored invoice taken before sptInvoiceUpdate runs. The later Avalara
            ' comparisons of number, AdvanceBill, date and address need the pre-update values, so
            ' this must stay ahead of the update.
            Dim origInvoice As ASObject = getASObjectFromDataRow(invoiceRow, False)
            Dim jsonSerializer As WJsonSerializer = New WJsonSerializer()

            ' Requires billingeditinvoice rights on this invoice. Denial returns before any
            ' database write or Avalara call.
            If Not checkAccess("tInvoice", invoiceKey, "billingeditinvoice", True, False, False, "") Then Return setResponseAccessDenied()

            If avalaraEnabled <> 0 Then
                ' Only runs when the number changes on a normal (non-advance) invoice. It rejects
                ' the save before anything is written if Avalara already holds a transaction under
                ' the new number.
                If OverrideBlank(header("InvoiceNumber"), "") <> origInvoice("InvoiceNumber") And OverrideBlank(header("AdvanceBill"), 0L, "") = 0 Then
                    ' Built per GL company, so the lookup targets the Avalara account tied to the
                    ' invoice's GL company, or 0 when blank.
                    Dim avaTax = New AvalaraAvaTax(companyKey, userKey, OverrideBlank(header("GLCompanyKey"), 0L, ""), False)
                    Dim avTaxResponse As AvaTaxResponse = New AvaTaxResponse(Nothing)
                    avTaxResponse = avaTax.getTransactionByCode(OverrideBlank(header("InvoiceNumber")), invoiceKey)
                    If OverrideBlank(CType(avTaxResponse.resp, Hashtable)("code") = header("InvoiceNumber")) Then
                        appendError("This invoice number is already in use on the Avalara side and it must be unique.", "row", "", "")
                        Return setResponse()
                    End If

                End If

                ' Address changes are refused here only when the header's posted flag is true and
                ' Avalara is enabled. Without Avalara this check is skipped.
                If (OverrideBlank(header("AddressKey"), 0L, "") <> OverrideBlank(origInvoice("AddressKey"), 0L, "")) And OverrideBlank(header(ACTION_POSTED), False, "") Then
                    appendError("You can not change the address on a Posted invoice.", "row", "", "")
                    Return setResponse()
                End If
            End If

            ' These original dates come from the client's header, not from origInvoice. They are
            ' only used after a successful update, to decide which change events to log.
            Dim origInvoiceDate As Date = header("OrigInvoiceDate")
            Dim origDueDate As Date = header("OrigDueDate")
            Dim origPostingDate As Date = header("OrigPostingDate")

            ' The warning procedure runs only for an existing invoice with a currency set. Its
            ' return value replaces newExchangeRate and does not stop the update.
            If OverrideBlank(header("InvoiceKey"), 0L, "") > 0 And OverrideBlank(header("CurrencyID"), "").Length > 0 Then
                ' check for foreign currency warning
                db.RemoveParameters(False)
                db.AddParameter("@CompanyKey", companyKey, 0, 0)
                db.AddParameter("@Entity", "INVOICE", 0, 0)
                db.AddParameter("@EntityKey", OverrideBlank(header.Item("InvoiceKey"), 0L, ""), 0, 0)
                db.AddParameter("@UserKey", userKey, 0, 0)
                ' A blank exchange rate is sent as 1.0, the same default the update call uses
                ' below.
                db.AddParameter("@NewExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(header.Item("ExchangeRate"), 1.0, "", 6), 24, 7)
                db.ExecNonQuery("spGLPostCreditLogWarning")
                newExchangeRate = db.ReturnValue
            End If

            ' Clears the warning call's parameters first, because db is reused and
            ' sptInvoiceUpdate must receive only its own list.
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
            db.AddParameter("@InvoiceKey", SqlDbType.Int, 16, invoiceKey, 0, 0)
            db.AddParameter("@ContactName", SqlDbType.VarChar, 100, DBValue(OverrideBlank(header("ContactName"), "")), 0, 0)
            ' Key fields follow one pattern: blank becomes 0, then DBValue converts the value with
            ' 0 as its second argument.
            db.AddParameter("@PrimaryContactKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("PrimaryContactKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@AddressKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("AddressKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@AdvanceBill", SqlDbType.TinyInt, 16, OverrideBlank(header("AdvanceBill"), 0L, ""), 0, 0)
            db.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 35, DBValue(OverrideBlank(header("InvoiceNumber"), "")), 0, 0)
            ' Dates are passed through DBValue directly, with no OverrideBlank default.
            db.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, 16, DBValue(header("InvoiceDate")), 0, 0)
            db.AddParameter("@DueDate", SqlDbType.SmallDateTime, 16, DBValue(header("DueDate")), 0, 0)
            db.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, DBValue(header("PostingDate")), 0, 0)
            db.AddParameter("@TermsKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("TermsKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@ARAccountKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("ARAccountKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("ClassKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("ProjectKey"), 0L, ""), 0L), 0, 0)
            ' Money amounts default to 0.0 when blank.
            db.AddParameter("@WriteoffAmount", SqlDbType.Money, 16, OverrideBlank(header("WriteoffAmount"), 0.0, "", 2), 0, 0)
            db.AddParameter("@DiscountAmount", SqlDbType.Money, 16, OverrideBlank(header("DiscountAmount"), 0.0, "", 2), 0, 0)
            ' The comment uses the untyped AddParameter overload, unlike the typed fields around
            ' it.
            db.AddParameter("@HeaderComment", DBValue(headerComment), 0, 0)
            db.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("SalesTaxKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBValue(OverrideBlank(header("SalesTax2Key"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("ApprovedByKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@InvoiceTemplateKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("InvoiceTemplateKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@UserDefined1", SqlDbType.VarChar, 250, DBValue(OverrideBlank(header("UserDefined1"), "")), 0, 0)
            db.AddParameter("@UserDefined2", SqlDbType.VarChar, 250, DBValue(OverrideBlank(header("UserDefined2"), "")), 0, 0)
            db.AddParameter("@UserDefined3", SqlDbType.VarChar, 250, DBValue(OverrideBlank(header("UserDefined3"), "")), 0, 0)
            db.AddParameter("@UserDefined4", SqlDbType.VarChar, 250, DBValue(OverrideBlank(header("UserDefined4"), "")), 0, 0)
            db.AddParameter("@UserDefined5", SqlDbType.VarChar, 250, DBValue(OverrideBlank(header("UserDefined5"), "")), 0, 0)
            db.AddParameter("@UserDefined6", SqlDbType.VarChar, 250, DBValue(OverrideBlank(header("UserDefined6"), "")), 0, 0)
            db.AddParameter("@UserDefined7", SqlDbType.VarChar, 250, DBValue(OverrideBlank(header("UserDefined7"), "")), 0, 0)
            db.AddParameter("@UserDefined8", SqlDbType.VarChar, 250, DBValue(OverrideBlank(header("UserDefined8"), "")), 0, 0)
            db.AddParameter("@UserDefined9", SqlDbType.VarChar, 250, DBValue(OverrideBlank(header("UserDefined9"), "")), 0, 0)
            db.AddParameter("@UserDefined10", SqlDbType.VarChar, 250, DBValue(OverrideBlank(header("UserDefined10"), "")), 0, 0)
            db.AddParameter("@Downloaded", SqlDbType.TinyInt, 16, OverrideBlank(header("Downloaded"), 0L, ""), 0, 0)
            db.AddParameter("@Printed", SqlDbType.TinyInt, 16, OverrideBlank(header("Printed"), 0L, ""), 0, 0)
            db.AddParameter("@ParentInvoice", SqlDbType.TinyInt, 16, OverrideBlank(header("ParentInvoice"), 0L, ""), 0, 0)
            db.AddParameter("@Emailed", SqlDbType.TinyInt, 16, OverrideBlank(header("Emailed"), 0L, ""), 0, 0)
            db.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("GLCompanyKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("OfficeKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, OverrideBlank(header("OpeningTransaction"), 0L, ""), 0, 0)
            db.AddParameter("@LayoutKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("LayoutKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(header("CurrencyID"), "")), 0, 0)
            ' Sent with the same default as in the warning call, so both procedures see the same
            ' rate for a blank value.
            db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(header.Item("ExchangeRate"), 1.0, "", 6), 24, 7)
            db.AddParameter("@CampaignKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("CampaignKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("BillingGroupKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@AlternatePayerKey", SqlDbType.Int, 16, DBValue(OverrideBlank(header("AlternatePayerKey"), 0L, ""), 0L), 0, 0)
            db.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(header.Item("GLCExchangeRate"), 1.0, "", 6), 24, 7)
            db.AddParameter("@DeliveryDate", SqlDbType.SmallDateTime, 16, DBValue(header("DeliveryDate")), 0, 0)
            ' LiabilityAccountKey goes through DBValue alone, without the OverrideBlank default
            ' the other keys get.
            db.AddParameter("@LiabilityAccountKey", SqlDbType.Int, 16, DBValue(header("LiabilityAccountKey")), 0, 0)
            db.ExecNonQuery("sptInvoiceUpdate")

            ' The procedure's return value picks the outcome. Codes -1 to -12 each add a specific
            ' row error, and zero or positive counts as success.
            Select Case db.ReturnValue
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
                ' Any other negative code adds no message and skips logging and Avalara. The
                ' method still falls through to the final response.
                Case Is < 0
                Case Else

                    ' Each date flag drives three exclusive checks: removed (had a value, now
                    ' blank), set (was the default Date 1/1/0001, now filled) and changed (both
                    ' filled and different).
                    If header.Item("InvoiceDateChanged") Then
                        ' The original date compared to the default Date string means no original
                        ' value was sent. A blank formatted new date means the field was cleared.
                        If origInvoiceDate <> "1/1/0001 12:00:00 AM" And OverrideBlank(ToLocalDate(header("InvoiceDate"), -1)).Length = 0 Then
                            strEvent = "Invoice Date was removed"
                            LogEvent(userKey, "Client Invoice", invoiceKey, ACTION_UPDATED, header.Item("ProjectKey"), strEvent, header("InvoiceNumber"), header("ClientID"), 0L)
                        End If
                        If origInvoiceDate = "1/1/0001 12:00:00 AM" And OverrideBlank(ToLocalDate(header("InvoiceDate"), -1)).Length > 0 Then
                            strEvent = "Invoice Date was updated to " & ToLocalDate(header.Item("InvoiceDate"), -1)
                            LogEvent(userKey, "Client Invoice", invoiceKey, ACTION_UPDATED, header.Item("ProjectKey"), strEvent, header("InvoiceNumber"), header("ClientID"), 0L)
                        End If

                        If origInvoiceDate <> "1/1/0001 12:00:00 AM" And OverrideBlank(ToLocalDate(header("InvoiceDate"), -1)).Length > 0 Then
                            ' Both sides are reduced to local date strings and parsed back. Values
                            ' that format to the same local date therefore log nothing.
                            If Not Date.Equals(CDate(OverrideBlank(ToLocalDate(origInvoiceDate, -1))), CDate(ToLocalDate(header.Item("InvoiceDate"), -1))) Then
                                strEvent = "Invoice Date changed from " & ToLocalDate(origInvoiceDate, -1) & " to " & ToLocalDate(header.Item("InvoiceDate"), -1)
                                LogEvent(userKey, "Client Invoice", invoiceKey, ACTION_UPDATED, header.Item("ProjectKey"), strEvent, header("InvoiceNumber"), header("ClientID"), 0L)
                            End If
                        End If
                    End If

                    ' Same three-way logging as the invoice date, applied to the posting date.
                    If header.Item("PostingDateChanged") Then
                        If origPostingDate <> "1/1/0001 12:00:00 AM" And OverrideBlank(ToLocalDate(header("PostingDate"), -1)).Length = 0 Then
                            strEvent = "Posting Date was removed"
                            LogEvent(userKey, "Client Invoice", invoiceKey, ACTION_UPDATED, header.Item("ProjectKey"), strEvent, header("InvoiceNumber"), header("ClientID"), 0L)
                        End If
                        If origPostingDate = "1/1/0001 12:00:00 AM" And OverrideBlank(ToLocalDate(header("PostingDate"), -1)).Length > 0 Then
                            strEvent = "Posting Date was updated to " & ToLocalDate(header("PostingDate"), -1)
                            LogEvent(userKey, "Client Invoice", invoiceKey, ACTION_UPDATED, header.Item("ProjectKey"), strEvent, header("InvoiceNumber"), header("ClientID"), 0L)
                        End If

                        If origPostingDate <> "1/1/0001 12:00:00 AM" And OverrideBlank(ToLocalDate(header("PostingDate"), -1)).Length > 0 Then
                            If Not Date.Equals(CDate(OverrideBlank(ToLocalDate(origPostingDate, -1))), CDate(ToLocalDate(header.Item("PostingDate"), -1))) Then
                                strEvent = "Posting Date changed from " & ToLocalDate(origPostingDate, -1) & " to " & ToLocalDate(header.Item("PostingDate"), -1)
                                LogEvent(userKey, "Client Invoice", invoiceKey, ACTION_UPDATED, header.Item("ProjectKey"), strEvent, header("InvoiceNumber"), header("ClientID"), 0L)
                            End If
                        End If
                    End If
                    ' Same three-way logging, applied to the due date.
                    If header.Item("DueDateChanged") Then

                        If origDueDate <> "1/1/0001 12:00:00 AM" And OverrideBlank(ToLocalDate(header("DueDate"), -1)).Length = 0 Then
                            strEvent = "Due Date was removed"
                            LogEvent(userKey, "Client Invoice", invoiceKey, ACTION_UPDATED, header.Item("ProjectKey"), strEvent, header("InvoiceNumber"), header("ClientID"), 0L)
                        End If

                        If origDueDate = "1/1/0001 12:00:00 AM" And OverrideBlank(ToLocalDate(header("DueDate"), -1)).Length > 0 Then
                            strEvent = "Due Date was updated to " & ToLocalDate(header.Item("DueDate"), -1)
                            LogEvent(userKey, "Client Invoice", invoiceKey, ACTION_UPDATED, header.Item("ProjectKey"), strEvent, header("InvoiceNumber"), header("ClientID"), 0L)
                        End If

                        If origDueDate <> "1/1/0001 12:00:00 AM" And OverrideBlank(ToLocalDate(header("DueDate"), -1)).Length > 0 Then
                            If Not Date.Equals(CDate(OverrideBlank(ToLocalDate(origDueDate, -1))), CDate(ToLocalDate(header.Item("DueDate"), -1))) Then
                                strEvent = "Due Date changed from " & ToLocalDate(origDueDate, -1) & " to " & ToLocalDate(header.Item("DueDate"), -1)
                                LogEvent(userKey, "Client Invoice", invoiceKey, ACTION_UPDATED, header.Item("ProjectKey"), strEvent, header("InvoiceNumber"), header("ClientID"), 0L)
                            End If
                        End If

                    End If


                    ' Avalara sync happens only after a successful save. Errors returned here do
                    ' not undo the database update that has already run.
                    If avalaraEnabled <> 0 Then
                        ' Renames the AvaTax transaction from the old number to the new one. When
                        ' the old number is blank, the invoice key as text is used as the old
                        ' code.
                        If OverrideBlank(header("InvoiceNumber"), "") <> origInvoice("InvoiceNumber") And OverrideBlank(header("AdvanceBill"), 0L, "") = 0 Then
                            Dim avaTax1 = New AvalaraAvaTax(companyKey, userKey, OverrideBlank(header("GLCompanyKey"), 0L, ""), False)
                            Dim avTaxResponse1 As AvaTaxResponse = New AvaTaxResponse(Nothing)
                            avTaxResponse1 = avaTax1.changeTransactionCode(OverrideBlank(origInvoice("InvoiceNumber"), origInvoice("InvoiceKey").ToString), header("InvoiceNumber"))
                            ' Either an error message or the error flag aborts the rest of the
                            ' Avalara steps and returns that message.
                            If OverrideBlank(avTaxResponse1.errorMessage).Length > 0 Or avTaxResponse1.hasError Then
                                appendError(OverrideBlank(avTaxResponse1.errorMessage), "row", "", "")
                                Return setResponse()
                            End If
                        End If

                        ' Advance bill turned into a sales invoice. If AvaTax already has a
                        ' transaction under this number it is adjusted; otherwise a new
                        ' transaction is requested with deleteInvoice set.
                        If OverrideBlank(header("AdvanceBill"), 0L, "") = 0 And OverrideBlank(origInvoice("AdvanceBill"), 0L, "") = 1 Then
                            Dim avaTax2 = New AvalaraAvaTax(companyKey, userKey, OverrideBlank(header("GLCompanyKey"), 0L, ""), False)
                            Dim avTaxResponse2 As AvaTaxResponse = New AvaTaxResponse(Nothing)
                            avTaxResponse2 = avaTax2.getTransactionByCode(OverrideBlank(header("InvoiceNumber")), invoiceKey)
                            If OverrideBlank(CType(avTaxResponse2.resp, Hashtable)("code") = header("InvoiceNumber")) Then
                                ' Each Avalara call is built from the original request plus its
                                ' own parameters. calculateTaxesAvalara's result is not checked
                                ' here.
                                Dim req = New RemoteObjectRequest(request)
                                req.addParam("invoiceKey", OverrideBlank(header("InvoiceKey"), 0L, ""))
                                req.addParam("adjustmentReason", "Other")
                                req.addParam("adjustmentDescription", "The invoice was changed from an advance bill to a sales invoice.")
                                Me.calculateTaxesAvalara(req)
                                'convert from advance bill to sales invoice
                            Else
                                'change from advance bill to sales invoice
                                Dim req = New RemoteObjectRequest(request)
                                req.addParam("invoiceKey", OverrideBlank(header("InvoiceKey"), 0L, ""))
                                req.addParam("newTransaction", True)
                                req.addParam("deleteInvoice", True)
                                Me.calculateTaxesAvalara(req)
                                'convert from advance bill to sales invoice
                            End If
                        ElseIf OverrideBlank(header("AdvanceBill"), 0L, "") = 1 And OverrideBlank(origInvoice("AdvanceBill"), 0L, "") = 0 Then
                            'convert from sales invoice to advance bill
                            Dim req = New RemoteObjectRequest(request)
                            req.addParam("invoiceKey", OverrideBlank(header("InvoiceKey"), 0L, ""))
                            req.addParam("adjustmentReason", "Other")
                            req.addParam("adjustmentDescription", "The invoice was changed from a sales invoice to an advance bill.")
                            req.addParam("clearSalesInvoiceForAdvanceBill", True)
                            Me.calculateTaxesAvalara(req)
                        End If

                        ' Collects one sentence per changed field for the adjustment. If both the
                        ' date and the address change, the text is "The invoice date was changed.
                        ' The invoice address was changed. ".
                        Dim strAdjustmentDescription As String = ""
                        Dim bInvoiceAddressChanged As Boolean = False
                        Dim bInvoiceDateChanged As Boolean = False

                        ' Blank dates default to 1900-01-01 on both sides, so two blank dates
                        ' compare equal and do not trigger a call by themselves. Example: same
                        ' date with address 5 changed to 7 sends only the address sentence plus
                        ' invoiceAddressKey 7.
                        If Date.Compare(OverrideBlank(header("InvoiceDate"), "1900-01-01"), OverrideBlank(origInvoice("InvoiceDate"), "1900-01-01")) <> 0 Or OverrideBlank(header("AddressKey"), 0L, "") <> OverrideBlank(origInvoice("AddressKey"), 0L, "") Then

                            If Date.Compare(OverrideBlank(header("InvoiceDate"), "1900-01-01"), OverrideBlank(origInvoice("InvoiceDate"), "1900-01-01")) <> 0 Then bInvoiceDateChanged = True
                            If OverrideBlank(header("AddressKey"), 0L, "") <> OverrideBlank(origInvoice("AddressKey"), 0L, "") Then bInvoiceAddressChanged = True
                            'call method to update the address and invoice date for Avalara
                            Dim req = New RemoteObjectRequest(request)
                            req.addParam("invoiceKey", OverrideBlank(header("InvoiceKey"), 0L, ""))
                            If bInvoiceDateChanged Then
                                strAdjustmentDescription &= "The invoice date was changed. "
                            End If

                            If bInvoiceAddressChanged Then
                                ' The new address key is sent only when the address changed,
                                ' defaulting to -1 if blank. A date-only change sends no address
                                ' key.
                                req.addParam("invoiceAddressKey", OverrideBlank(header("AddressKey"), -1L, ""))
                                strAdjustmentDescription &= "The invoice address was changed. "
                            End If
                            req.addParam("adjustmentReason", "Other")
                            req.addParam("adjustmentDescription", strAdjustmentDescription)
                            Me.calculateTaxesAvalara(req)
                        End If

                    End If

            End Select

            ' Reported after success and after error codes alike, so the client always gets the
            ' currency warning result.
            response("ExchangeRateOK") = newExchangeRate
            Return setResponse()
        End Function


    End Class
End Namespace
