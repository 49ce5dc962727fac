' Handles edits to client invoices that arrive as ASObject requests: updating or removing labor
' and expense lines, converting a line, deleting a whole invoice, logging an update, and counting
' conversations. Every public method starts with initRequest, reads its inputs from parms, runs
' stored procedures or SQL through d, turns negative procedure return values into errors with
' appendError, and returns through setResponse. Line edits follow a fixed order: find the invoice
' the line belongs to, run the update procedure, clean up credits, log an activity event, then,
' when the company's AvalaraEnabled preference is nonzero, clear the line's stored tax and
' recalculate the invoice through calculateTaxesAvalara. The parameter list on d is shared between
' calls, so each call clears it with RemoveParameters before adding its own.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.Avalara
Imports Avalara.AvaTax.Adapter.TaxService
Imports GALTEVIO.Framework.CustomEnums.Billing.Entities
Imports GALTEVIO.Framework.Billing.TransactionLine


Namespace WJAPP.Modules.Billing
    Partial Public Class ClientInvoice
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

#Region "Constants"
#End Region


        ''' <summary>
        ''' Updates one labor line, or removes it when action is 0, then logs the change and
        ''' re-taxes the invoice if Avalara is enabled; the line is read back at the end and
        ''' returned under "line" for the grid.
        ''' </summary>
        Public Function updateLabor(ByVal request As ASObject) As ASObject
            ' When initRequest fails, the prepared response is returned at once and no database
            ' work runs.
            If Not initRequest(request, True, False) Then Return response

            ' Both keys fall back to 0 through OverrideBlank when the request leaves them blank.
            Dim invoiceKey As Int64 = u.OverrideBlank(parms("InvoiceKey"), 0, "")
            Dim invoiceLineKey As Int64 = u.OverrideBlank(parms("InvoiceLineKey"), 0, "")
            ' Stays empty when the lookup below finds no row; it is passed to LogEvent as the
            ' entity label either way.
            Dim invoiceNumber As String = ""

            Dim laborDetail As ASObject = parms("laborDetail")
            ' Only the value 0 is treated specially here (a delete log entry and removal of the
            ' Avalara transaction line); any other value is logged as an update.
            Dim action As Int64 = u.OverrideBlank(parms("action"))
            ' The time key is used twice: converted to a GUID for @TimeKey, and uppercased to
            ' build the Avalara transaction line code.
            Dim laborTimekey As String = laborDetail("TimeKey")

            Dim ActivityKey As Int64
            Dim lineInvoiceKey As Int64
            Dim ActivityDescription As String
            ' A nonzero company preference turns on the tax steps after a successful update.
            Dim AvalaraEnabled As Int64 = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")
            ' BilledAmount is the new value and OriginalAmtBilled the value before the edit; both
            ' are used only in the activity description text.
            Dim BilledAmount As Double = u.OverrideBlank(laborDetail("BilledAmount"), 0.0, "", 2)
            Dim OriginalAmtBilled As Double = u.OverrideBlank(parms("OriginalAmtBilled"), 0.0, "", 2)
            Dim key As String
            Dim InvoiceLineData As DataRow

            ' Earlier parameters must be cleared or they would be sent along with this query.
            d.RemoveParameters()
            d.AddParameter("@InvoiceLineKey", invoiceLineKey, 0, 0)
            ' Despite its name, key holds SQL text. The invoice key is read from the line itself,
            ' so the cleanup, logging and header fetch below use the invoice the line really
            ' belongs to.
            key = "select i.InvoiceKey, i.InvoiceNumber "
            key &= "from tInvoiceLine il (nolock) "
            key &= "inner Join tInvoice i (nolock) on i.InvoiceKey = il.InvoiceKey "
            key &= "where InvoiceLineKey = @InvoiceLineKey"

            InvoiceLineData = d.ExecuteDataRow(CommandType.Text, key)

            ' With no matching row, lineInvoiceKey stays 0 and invoiceNumber stays empty, and
            ' later steps run with those values.
            If d.Populated Then
                invoiceNumber = u.OverrideNull(InvoiceLineData("InvoiceNumber"), "")
                lineInvoiceKey = u.OverrideBlank(InvoiceLineData("InvoiceKey"), 0, "")
            End If


            d.RemoveParameters()
            ' The procedure receives the line, the time entry GUID, hours, rate, service, comment
            ' and the action code, and decides itself what each action means.
            d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, invoiceLineKey, 0, 0)
            d.AddParameter("@TimeKey", SqlDbType.UniqueIdentifier, u.cGUID(laborTimekey))
            d.AddParameterDec("@BilledHours", u.OverrideBlank(laborDetail("BilledHours"), 0.0, "", 4))
            d.AddParameter("@BilledRate", SqlDbType.Money, 16, u.OverrideBlank(laborDetail("BilledRate"), 0.0, "", 4), 0, 0)
            d.AddParameter("@BilledService", SqlDbType.Int, 16, u.OverrideBlank(laborDetail("BilledService")), 0, 0)
            d.AddParameter("@BilledComment", SqlDbType.VarChar, 2000, u.OverrideBlank(laborDetail("BillingComments")), 0, 0)
            d.AddParameter("@Action", SqlDbType.Int, 16, action, 0, 0)
            d.ExecNonQuery("sptInvoiceLineUpdateTime")

            ' Every branch, including Case Else, passes the return code itself with the context
            ' "invoiceUpdateLabor", so any negative value becomes an error carrying that code.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError(-1, "row", "", "invoiceUpdateLabor")
                        Exit Select
                    Case -2
                        appendError(-2, "row", "", "invoiceUpdateLabor")
                        Exit Select
                    Case -3
                        appendError(-3, "row", "", "invoiceUpdateLabor")
                        Exit Select
                    Case Else
                        appendError(d.ReturnValue, "row", "", "invoiceUpdateLabor")
                        Exit Select
                End Select
            End If

            ' Cleanup, logging and tax work run only after a successful update; the line reload
            ' near the end runs even when errors exist.
            If Not errorsExist Then

                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, lineInvoiceKey, 0, 0)
                ' Credits are tidied on the line's own invoice after the line changes, before
                ' anything is logged or taxed.
                d.ExecNonQuery(CommandType.StoredProcedure, "sptInvoiceCleanupCredits", True)

                ' Example: removing a line with BilledAmount 150.5 logs "A Labor Line with a
                ' Billed Amount of 150.5 was removed".
                If action = 0 Then

                    'Set the Activity Description
                    ActivityDescription = "A Labor Line with a Billed Amount of " & BilledAmount.ToString & " was removed"

                    f.LogEvent(companyKey, userKey, "Client Invoice", lineInvoiceKey, ACTION_DELETED, ActivityKey, ActivityDescription, invoiceNumber, "", 0)
                Else
                    'Set the Activity Description
                    ActivityDescription = "A Labor Line Billed Amount was changed from " & OriginalAmtBilled.ToString & " to " & BilledAmount.ToString

                    ' Example: OriginalAmtBilled 100 and BilledAmount 120 log "A Labor Line Billed
                    ' Amount was changed from 100 to 120".
                    f.LogEvent(companyKey, userKey, "Client Invoice", lineInvoiceKey, ACTION_UPDATED, ActivityKey, ActivityDescription, invoiceNumber, "", 0)
                End If

                'Avalaraincase
                'if we should calculate taxes (we have a company key) and the transaction failed then tell them, 
                'we failed to contact avalara right now and this amount is not accurate,
                'otherwise just return
                If AvalaraEnabled <> 0 Then
                    ' The invoice header is fetched by the line's invoice key and stored in
                    ' data("invoiceHeader"), so it is also part of the response; its GLCompanyKey
                    ' is passed to the AvaTax client.
                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", lineInvoiceKey, 0, 0)

                    Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")
                    data("invoiceHeader") = u.getASObjectFromDataRow(dr)

                    Dim avc As New GALTEVIO.Framework.AvalaraAvaTax(companyKey, userKey, u.OverrideBlank(data("invoiceHeader")("GLCompanyKey"), 0, ""))
                    Dim avr As New GALTEVIO.Framework.AvaTaxResponse()

                    d.RemoveParameters()
                    d.AddParameter("@InvoiceLineKey", invoiceLineKey, 0, 0)
                    d.ExecNonQuery("sptInvoiceTaxAvalaraDelete")

                    'remove the transaction line
                    If action = 0 Then avr = avc.deleteTransactionLines(invoiceLineKey & "|" + laborTimekey.ToUpper, data("invoiceHeader"))

                    ' A new request is built from the original one and given the invoice key from
                    ' the request parameters plus an adjustment reason of "Other", so Avalara
                    ' records the recalculation as an adjustment.
                    Dim raRequest As New GALTEVIO.Framework.RemoteObjectRequest(request)
                    raRequest.addParam("invoiceKey", invoiceKey)
                    raRequest.addParam("adjustmentReason", "Other")
                    raRequest.addParam("adjustmentDescription", "A transaction line was adjusted")

                    Dim avaraCalcResponse As ASObject = calculateTaxesAvalara(raRequest)

                    ' When recalculation reports errors, the method returns here, so the line is
                    ' not reloaded and "line" is absent from the response.
                    If avaraCalcResponse.ContainsKey("errors") Then Return setResponse()

                End If

            End If

            'grab the entire line from the database and return it to be reloaded
            'into the data grid
            d.RemoveParameters()
            ' Reloads the line's stored state so the grid shows what the database now holds; if
            ' the procedure returns no row, as can happen after a removal, nothing is added under
            ' "line".
            d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, invoiceLineKey, 0, 0)
            InvoiceLineData = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceLineGet")

            If d.Populated Then
                Dim line = New ASObject

                line = u.getASObjectFromDataRow(InvoiceLineData)
                data.Add("line", line)
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Same flow as updateLabor for expense lines, with four differences: the comment is cut to
        ''' 2000 characters, return code -4 has its own case, the Avalara line code uses the expense
        ''' KeyFld, and the line is not read back.
        ''' </summary>
        Public Function updateExpense(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim invoiceKey As Int64 = CLng(u.OverrideBlank(parms("InvoiceKey")))
            Dim invoiceLineKey As Int64 = CLng(u.OverrideBlank(parms("InvoiceLineKey")))

            Dim expenseDetail As ASObject = parms("expenseDetail")
            Dim action As Int64 = CLng(u.OverrideBlank(parms("action")))


            Dim lineInvoiceKey As Int64
            Dim ActivityDescription As String
            ' A nonzero preference enables the tax steps below.
            Dim AvalaraEnabled As Int64 = u.OverrideBlank(f.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

            Dim invoiceNumber As String = ""
            ' amountBilled feeds only the log text; @AmountBilled below reads the same field again
            ' from expenseDetail.
            Dim amountBilled As Double = u.OverrideBlank(expenseDetail("AmountBilled"), 0.0, "", 2)
            Dim OriginalAmtBilled As Double = u.OverrideBlank(parms("OriginalAmtBilled"), 0.0, "", 2)
            Dim key As String
            Dim InvoiceLineData As DataRow

            ' Finds the invoice number and the line's own invoice key, used for cleanup and
            ' logging; without a row they stay empty and 0.
            d.RemoveParameters()
            d.AddParameter("@InvoiceLineKey", invoiceLineKey, 0, 0)
            key = "select i.InvoiceKey, i.InvoiceNumber "
            key &= "from tInvoiceLine il (nolock) "
            key &= "inner Join tInvoice i (nolock) on i.InvoiceKey = il.InvoiceKey "
            key &= "where InvoiceLineKey = @InvoiceLineKey"

            InvoiceLineData = d.ExecuteDataRow(CommandType.Text, key)
            If d.Populated Then
                invoiceNumber = u.OverrideNull(InvoiceLineData("InvoiceNumber"), "")
                lineInvoiceKey = u.OverrideBlank(InvoiceLineData("InvoiceKey"), 0, "")
            End If


            Dim billingComments As String = u.OverrideBlank(expenseDetail("BillingComments"), "")
            ' Trims the comment to the 2000-character size of @BilledComment; a 2500-character
            ' comment sends only its first 2000 characters.
            billingComments = Left(billingComments, 2000)
            d.RemoveParameters()
            d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, invoiceLineKey, 0, 0)
            ' Type and KeyFld identify the source expense record; KeyFld also forms the Avalara
            ' transaction line code below.
            d.AddParameter("@Entity", u.OverrideBlank(expenseDetail("Type"), ""), 0, 0)
            d.AddParameter("@EntityKey", u.OverrideBlank(expenseDetail("KeyFld"), 0, ""), 0, 0)
            d.AddParameter("@BilledItem", u.OverrideBlank(expenseDetail("BilledItem"), 0, ""), 0, 0)
            d.AddParameter("@AmountBilled", u.OverrideBlank(expenseDetail("AmountBilled"), 0.0, "", 2), 0, 0)
            d.AddParameter("@BilledComment", SqlDbType.VarChar, 2000, billingComments, 0, 0)
            d.AddParameter("@Action", SqlDbType.Int, 16, action, 0, 0)
            d.ExecNonQuery("sptInvoiceLineUpdateExpenses")

            ' Codes -1 to -4 and every other negative value are reported with their own code under
            ' the context "invoiceUpdateExpenses".
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError(-1, "row", "", "invoiceUpdateExpenses")
                        Exit Select
                    Case -2
                        appendError(-2, "row", "", "invoiceUpdateExpenses")
                        Exit Select
                    Case -3
                        appendError(-3, "row", "", "invoiceUpdateExpenses")
                        Exit Select
                    Case -4
                        appendError(-4, "row", "", "invoiceUpdateExpenses")
                        Exit Select
                    Case Else
                        appendError(d.ReturnValue, "row", "", "invoiceUpdateExpenses")
                        Exit Select
                End Select
            End If

            ' Cleanup, logging and tax steps are skipped when the update produced errors.
            If Not errorsExist Then

                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, lineInvoiceKey, 0, 0)
                d.ExecNonQuery(CommandType.StoredProcedure, "sptInvoiceCleanupCredits", True)


                ' Example: removing a line with AmountBilled 80 logs "An Expense Line with a
                ' billed amount of 80 was removed".
                If action = 0 Then
                    'Set the Activity Description
                    ActivityDescription = "An Expense Line with a billed amount of " & amountBilled.ToString & " was removed"

                    f.LogEvent(companyKey, userKey, "Client Invoice", lineInvoiceKey, ACTION_DELETED, 0, ActivityDescription, invoiceNumber, "", 0)
                Else
                    'Set the Activity Description
                    ActivityDescription = "An Expense Line billed amount was changed from " & OriginalAmtBilled.ToString & " to " & amountBilled.ToString

                    f.LogEvent(companyKey, userKey, "Client Invoice", lineInvoiceKey, ACTION_UPDATED, 0, ActivityDescription, invoiceNumber, "", 0)
                End If

                'Avalaraincase
                'if we should calculate taxes (we have a company key) and the transaction failed then tell them, 
                'we failed to contact avalara right now and this amount is not accurate,
                'otherwise just return
                If AvalaraEnabled <> 0 Then

                    ' Here the invoice header is fetched with the invoice key from the request
                    ' parameters and stored under "invoiceHeader".
                    d.RemoveParameters()
                    d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)

                    Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")
                    data("invoiceHeader") = u.getASObjectFromDataRow(dr)

                    Dim avc As New GALTEVIO.Framework.AvalaraAvaTax(companyKey, userKey, u.OverrideBlank(data("invoiceHeader")("GLCompanyKey"), 0, ""))
                    Dim avr As New GALTEVIO.Framework.AvaTaxResponse()

                    d.RemoveParameters()
                    d.AddParameter("@InvoiceLineKey", invoiceLineKey, 0, 0)
                    ' Clears the line's stored tax; on a delete the transaction line
                    ' "invoiceLineKey|KeyFld" is then removed, e.g. "7001|42".
                    d.ExecNonQuery("sptInvoiceTaxAvalaraDelete")

                    'remove the transaction line
                    If action = 0 Then avr = avc.deleteTransactionLines(invoiceLineKey & "|" & u.OverrideBlank(expenseDetail("KeyFld"), 0, ""), data("invoiceHeader"))

                    Dim raRequest As New GALTEVIO.Framework.RemoteObjectRequest(request)
                    raRequest.addParam("invoiceKey", invoiceKey)
                    raRequest.addParam("adjustmentReason", "Other")
                    raRequest.addParam("adjustmentDescription", "A transaction line was adjusted")

                    Dim avaraCalcResponse As ASObject = calculateTaxesAvalara(raRequest)

                    ' Both this early return and the normal path end in setResponse, so any
                    ' recalculation errors reach the caller.
                    If avaraCalcResponse.ContainsKey("errors") Then Return setResponse()

                End If

            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Runs a single conversion procedure on one invoice line and reports its failure codes.
        ''' </summary>
        Public Function convertTMToFF(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim invoiceLineKey As Int64 = CLng(u.OverrideBlank(parms("invoiceLineKey")))

            d.RemoveParameters()
            d.AddParameter("@InvoiceLineKey", SqlDbType.Int, 16, invoiceLineKey, 0, 0)
            d.ExecNonQuery("sptInvoiceLineConvertTMToFF")

            ' Only -1, -2 and -3 add an error; a negative code outside that range returns with no
            ' error recorded.
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError(-1, "row", "", "")
                        Exit Select
                    Case -2
                        appendError(-2, "row", "", "")
                        Exit Select
                    Case -3
                        appendError(-3, "row", "", "")
                        Exit Select
                End Select
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Deletes a whole invoice after an access check and, when Avalara is enabled, a lock
        ''' check; after a successful delete it voids the Avalara transaction, logs the event and
        ''' sends notifications.
        ''' </summary>
        Public Function deleteData(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim WJFunctions As New GALTEVIO.Framework.Functions
            Dim invoice As ASObject = parms("invoice")
            Dim invoiceKey As Int64 = u.OverrideBlank(invoice("InvoiceKey"), 0, "")

            ' Without the "billingeditinvoice" right the method returns an access-denied response
            ' before anything is read or changed.
            If checkAccess("tInvoice", invoiceKey, "billingeditinvoice", True, False, False, "") = False Then Return setResponseAccessDenied()

            Dim invoiceNumber As String = ""
            Dim clientID As String = ""
            Dim totalAmount As Double = 0
            Dim projectKey As Int64

            Dim ActivityDescription As String = ""
            Dim AvalaraEnabled As Int64 = u.OverrideBlank(WJFunctions.GetPreference(companyKey, "AvalaraEnabled"), 0, "")
            ' The caller may send the lock state; if it is absent, it is looked up below.
            Dim avalaraLocked As Boolean = u.OverrideBlank(parms("avalaraLocked"), False, "")
            ' Starts from the client's invoice value and is replaced by the stored header value
            ' when Avalara is enabled.
            Dim GLCompanyKey As Integer = u.OverrideBlank(invoice("GLCompanyKey"), 0, "")

            If AvalaraEnabled <> 0 Then
                d.RemoveParameters()
                d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)

                Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")

                GLCompanyKey = u.OverrideBlank(dr("GLCompanyKey"), 0, "")
            End If

            If AvalaraEnabled <> 0 Then
                'get the transaction and see if its locked.
                If u.OverrideBlank(parms("avalaraLocked"), -99, "") = -99 Then
                    Dim transactionResponse As ASObject = getAvalaraTransactionByCode(invoiceKey)
                    If u.OverrideBlank(transactionResponse("error"), False, "") = False Then avalaraLocked = u.OverrideBlank(transactionResponse("locked"))
                End If

                ' A locked transaction stops the delete with error -707 before the invoice is
                ' touched.
                If avalaraLocked = True Then
                    appendError(-707, "row", "", "")
                    Return setResponse()
                End If
            End If

            ' These values are read from the client's invoice object before the delete so the log
            ' entry can still name the invoice.
            invoiceNumber = u.OverrideNull(invoice("InvoiceNumber"))
            clientID = u.OverrideNull(invoice("ClientID"))
            totalAmount = u.OverrideNull(invoice("InvoiceTotalAmount"), 0.0, 2)
            projectKey = u.OverrideNull(invoice("ProjectKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@InvoiceKey", invoiceKey, 0, 0)
            d.ExecNonQuery("sptInvoiceDelete")

            ' Return codes are inspected only when the procedure call itself recorded no errors.
            If d.ErrorCount = 0 Then
                ' Codes -1 to -11 each add their own error; any negative code skips the
                ' post-delete steps, and one below -11 adds no error at all.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -1
                            appendError(-1, "row", "", "")
                            Exit Select
                        Case -2
                            appendError(-2, "row", "", "")
                            Exit Select
                        Case -3
                            appendError(-3, "row", "", "")
                            Exit Select
                        Case -4
                            appendError(-4, "row", "", "")
                            Exit Select
                        Case -5
                            appendError(-5, "row", "", "")
                            Exit Select
                        Case -6
                            appendError(-6, "row", "", "")
                            Exit Select
                        Case -7
                            appendError(-7, "row", "", "")
                            Exit Select
                        Case -8
                            appendError(-8, "row", "", "")
                            Exit Select
                        Case -9
                            appendError(-9, "row", "", "")
                            Exit Select
                        Case -10
                            appendError(-10, "row", "", "")
                            Exit Select
                        Case -11
                            appendError(-11, "row", "", "")
                            Exit Select
                    End Select
                Else
                    ' The void runs only after the invoice is gone; a failed void becomes a
                    ' warning, so the delete still stands.
                    If AvalaraEnabled <> 0 Then
                        Dim ava As New GALTEVIO.Framework.AvalaraAvaTax(companyKey, userKey, GLCompanyKey, False)
                        Dim avaResp As New GALTEVIO.Framework.AvaTaxResponse()
                        avaResp = ava.voidTransaction(invoice)
                        If avaResp.hasError = True Then
                            Me.appendWarning(avaResp.errorDetailDescription, "", 0, "")
                        End If
                    End If

                    'Set the Activity Description
                    ActivityDescription = "Invoice " & invoiceNumber & " was deleted"
                    ' Example: invoice 1045 with total 250.75 logs "Invoice 1045 was deleted
                    ' (Total: 250.75)".
                    ActivityDescription &= " (Total: " & totalAmount & ")"

                    WJFunctions.LogEvent(companyKey, userKey, "Client Invoice", invoiceKey, ACTION_DELETED, projectKey, ActivityDescription, invoiceNumber, clientID, 0)

                    clientInvoiceUpdatedRTN(invoiceKey)

                    ' Marks the invoice's approval notifications as "deleted" after the delete has
                    ' been logged.
                    u.notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.Invoice, invoiceKey, "deleted", True)

                End If
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Writes an "updated" activity event for an invoice and calls clientInvoiceUpdatedRTN; it
        ''' changes no invoice data itself.
        ''' </summary>
        Public Function logUpdate(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim invoiceKey As Int64 = u.OverrideBlank(parms("InvoiceKey"), 0, "")
            Dim invoice As ASObject = parms("invoice")

            Dim invoiceNumber As String = ""
            Dim details As String = ""
            Dim clientID As String = ""
            Dim projectKey As Int64 = 0

            invoiceNumber = u.OverrideBlank(invoice("InvoiceNumber"), "")
            clientID = u.OverrideBlank(invoice("ClientID"), "")
            projectKey = u.OverrideBlank(invoice("ProjectKey"), 0, "")

            ' And evaluates both sides. Example: number "INV-100" with DateChanged False gives
            ' "Invoice INV-100 was updated"; an empty number or DateChanged True gives the generic
            ' text.
            If invoiceNumber.Length > 0 And invoice("DateChanged") = False Then
                details = "Invoice " & invoiceNumber & " was updated"
            Else
                details = "Invoice was updated"
            End If

            ' This LogEvent call passes no company key, unlike the calls in the other methods.
            f.LogEvent(userKey, "Client Invoice", invoiceKey, ACTION_UPDATED, projectKey, details, invoiceNumber, clientID, 0)

            clientInvoiceUpdatedRTN(invoiceKey)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns how many top-level conversations an invoice has, after checking that the user
        ''' can access it.
        ''' </summary>
        Public Function getConversationCount(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True, False) Then Return response

            Dim invoiceKey As Int64 = u.OverrideBlank(parms("InvoiceKey"), 0, "")

            If checkAccess("tInvoice", invoiceKey, "", True, False, False, "") = False Then Return setResponseAccessDenied()

            Dim WJfunctions As New WJAPP.Modules.CM.Activity
            ' The conversations are stored in the shared dt field and then filtered through a
            ' DataView.
            dt = WJfunctions.getConversationsForEntity("tInvoice", invoiceKey)

            Dim dv As DataView = New DataView(dt)
            dv.RowFilter = "ParentActivityKey = 0 and ActivityEntity <> 'ToDo'"

            data.Add("conversationCount", dv.Count)
            Return setResponse()
        End Function

    End Class
End Namespace
