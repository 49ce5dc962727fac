' Saves a receipt header through sptCheckUpdate, then its invoice application lines and an
' optional sales line through sptCheckApplUpdate, all inside one transaction on the shared data
' object d. The header call returns the check key that every line call is tied to, and a
' non-positive result skips all line work. Line failures returned as negative codes are recorded
' with appendError rather than thrown, while exceptions roll back the transaction. Posting and the
' commit run only when errorsExist is false. The response carries the check key, the deposit key,
' the sales application key and a keyMap of failed invoice lines.
#Region " Imports "

Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

#End Region

Namespace WJAPP.Modules.Billing
Partial Public Class Receipts
    Inherits RemoteObjectHandler
    Implements IValidation

#Region " Public Methods "

    ''' <summary>
    ''' Expects parms to hold "receipt", "invoices" and "sales". The result comes from setResponse,
    ''' or from response or setResponseAccessDenied when setup or the access check fails before any
    ''' database work.
    ''' </summary>
    Public Function updateAddData(ByVal request As ASObject) As ASObject

        Dim depositKey As Long

        ' initRequest prepares parms and response; on failure that prepared response is returned
        ' unchanged.
        If Not initRequest(request, True, False) Then Return response

        ' Kept in a field because both line calls below read it. It is sent inverted as
        ' @NoOverApplyCheck, so True here asks the procedure to check over-application on each
        ' line. Blank becomes False.
        checkOverApplyOnEachLine = u.OverrideBlank(parms("checkOverApplyOnEachLine"), False, "")
        ' A blank CheckKey becomes 0, which is also what the log step below treats as a new
        ' receipt.
        Dim checkKey As Long = u.OverrideBlank(CType(parms("receipt"), ASObject)("CheckKey"), 0L, "")


        If Not checkAccess("tCheck", checkKey, "", True, False, False, "") Then Return setResponseAccessDenied()

        Dim checkData As ASObject = parms("receipt")
        Dim invoiceSet As Array = parms("invoices")
        Dim salesData As ASObject = parms("sales")

        Dim checkMasterUpdateResult As Long
        Dim postOnSave As Boolean = u.DBBool(checkData("PostOnSave"))
        ' Read before saving and handed to Post at the end.
        Dim referenceNumber As String = u.OverrideBlank(checkData("ReferenceNumber"))
        ' May be replaced below by the company row's CustomerID. VB names ignore case, so
        ' customerID is this same variable, and that value is what LogEvent and Post receive.
        Dim customerId As String = u.OverrideBlank(checkData("CustomerID"))

        Try
            Dim logMessage As String = ""

            Dim index As Integer = 0
            Dim actionMapping As New Hashtable()

            ' Keeps the connection open between calls so the header, the lines and the commit
            ' share one transaction. It is set back to True before returning.
            d.AutoCloseConnection = False
            d.BeginTransaction()
            ' Clears parameters left on d by any earlier command before the header call is built.
            d.RemoveParameters(False)
            d.AddParameter("@CheckKey", SqlDbType.Int, 16, u.OverrideBlank(checkData("CheckKey"), 0L, ""), 0, 0)
            ' Blank amounts fall back to 0.
            d.AddParameter("@CheckAmount", SqlDbType.Money, 16, u.OverrideBlank(checkData("CheckAmount"), 0.0, "", 2), 0, 0)
            d.AddParameter("@CheckDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(checkData("CheckDate"), True), 0, 0)
            d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, u.DBDateValue(checkData("PostingDate"), True), 0, 0)
            d.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, u.DBValue(checkData("ReferenceNumber")), 0, 0)
            d.AddParameter("@Description", u.DBValue(checkData("Description")), 0, 0)
            d.AddParameter("@CashAccountKey", SqlDbType.Int, 16, u.DBValue(checkData("CashAccountKey"), -1L), 0, 0)
            d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(checkData("ClassKey"), -1L), 0, 0)
            d.AddParameter("@PrepayAccountKey", SqlDbType.Int, 16, u.DBValue(checkData("PrepayAccountKey"), -1L), 0, 0)
            d.AddParameter("@DepositID", SqlDbType.VarChar, 50, u.DBValue(checkData("DepositID")), 0, 0)
            d.AddParameter("@CheckMethodKey", SqlDbType.Int, 16, u.DBValue(checkData("CheckMethodKey"), 0L), 0, 0)
            d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(checkData("GLCompanyKey"), 0L), 0, 0)
            d.AddParameter("@ClientKey", SqlDbType.Int, 16, u.DBValue(checkData("ClientKey"), 0L), 0, 0)
            d.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, u.OverrideBlank(checkData("OpeningTransaction"), 0L, ""), 0, 0)
            d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(checkData("CurrencyID")), 0, 0)
            ' Exchange rates fall back to 1 when blank and are sent as decimal with precision 24
            ' and scale 7.
            d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(checkData("ExchangeRate"), 1.0, "", 6), 24, 7)
            ' Creation time comes from this server's clock in UTC, not from the request.
            d.AddParameter("@CreatedDate", Now.ToUniversalTime, 0, 0)
            d.AddParameter("@CreatedByKey", userKey, 0, 0)
            d.AddParameter("@CashCurrencyID", SqlDbType.VarChar, 10, u.DBValue(checkData("CashCurrencyID")), 0, 0)
            d.AddParameter("@CashExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(checkData("CashExchangeRate"), 1.0, "", 6), 24, 7)
            d.AddParameter("@CashAmount", SqlDbType.Money, 16, u.OverrideBlank(checkData("CashAmount"), 0.0, "", 2), 0, 0)
            d.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(checkData("GLCExchangeRate"), 1.0, "", 6), 24, 7)
            d.AddParameter("@CashGLCExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(checkData("CashGLCExchangeRate"), 1.0, "", 6), 24, 7)
            d.AddParameter("@FeeAmount", SqlDbType.Money, 16, u.OverrideBlank(checkData("FeeAmount"), 0.0, "", 2), 0, 0)
            d.AddParameter("@FeeDepartmentKey", SqlDbType.Int, 16, u.DBValue(checkData("FeeDepartmentKey"), 0L), 0, 0)
            d.AddParameter("@FeeOfficeKey", SqlDbType.Int, 16, u.DBValue(checkData("FeeOfficeKey"), 0L), 0, 0)
            ' Output parameter read after the call; blank comes back as 0 in depositKey.
            d.AddParameter("@DepositKey", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptCheckUpdate")
            ' A positive return value is the saved check key used by every line below; a negative
            ' one is an error code.
            checkMasterUpdateResult = d.ReturnValue
            depositKey = u.OverrideBlank(d.GetParameterValue("@DepositKey"), 0L, "")

            ' Rolling back here leaves checkMasterUpdateResult negative, so the line section below
            ' is skipped.
            If checkMasterUpdateResult < 0 Then
                appendError(d.ReturnValue.ToString(), "row", "", "receiptheader")
                d.RollbackTransaction()
            Else
                ' Keys 1 and 2 hold the action names for LogEvent, and 3 and 4 hold the matching
                ' past-tense words, so index + 2 picks the word for the same action.
                actionMapping.Add(1, "Update")
                actionMapping.Add(2, "Insert")
                actionMapping.Add(3, "updated")
                actionMapping.Add(4, "inserted")

                index = 1
                ' Example: CheckKey 0 with ReferenceNumber R1 gives index 2, so the action is
                ' "Insert" and the message "Receipt R1 was inserted". Any other key gives "Update"
                ' and "updated".
                If u.OverrideBlank(checkData("CheckKey"), 0L, "") = 0 Then
                    index = 2
                End If
                logMessage = "Receipt was " & actionMapping(index + 2)
                If u.OverrideBlank(checkData("ReferenceNumber"), "") <> "" Then
                    logMessage = "Receipt " & checkData("ReferenceNumber") & " was " & actionMapping(index + 2)
                End If

                Dim companyRow As DataRow = f.GetCompanyRow(u.OverrideBlank(checkData("ClientKey"), 0L, ""))
                If Not IsNothing(companyRow) Then
                    customerID = u.OverrideNull(companyRow("CustomerID"), "")
                End If

                ' Logged against the key returned by sptCheckUpdate, so an insert is logged under
                ' its new key rather than 0.
                f.LogEvent(userKey, "Receipt", checkMasterUpdateResult, actionMapping(index), 0L, logMessage, u.OverrideBlank(checkData("ReferenceNumber"), ""), customerID, 0L)
            End If


        Catch e As Exception
            ' -9999 keeps the later > 0 test false, so no lines are saved after an exception here.
            checkMasterUpdateResult = -9999
            appendError(e.Message, "row", "", "")
            d.RollbackTransaction()

        End Try

        'We posted the CheckMaster record successfully, so let's do the lines
        'we know we are going to have 1 and only 1 sales line so we have to handle it differently
        If checkMasterUpdateResult > 0 Then

            ' Gives each line call up to 300 seconds.
            d.CommandTimeOut = 300

            ' Collects only the invoice lines whose procedure call returned an error code. The
            ' client receives it as keyMap.
            Dim keyMap As New ArrayList
            ' Set only when an exception rolled back the transaction; it stops the sales line from
            ' being attempted.
            Dim rolledBack As Boolean = False
            If invoiceSet.Length > 0 Then
                Dim itemMap As ASObject
                For i As Long = 0 To invoiceSet.Length - 1
                    Dim tData As ASObject = invoiceSet(i)

                    itemMap = New ASObject
                    itemMap.Add("OldKey", u.OverrideBlank(tData("InvoiceKey")))

                    'Invoice is just for reference.  The
                    'actual key of the browse row is the CheckLineKey
                    itemMap("OldKey") = u.OverrideBlank(tData("InvoiceKey"))

                    ' Starts at -9999 and is replaced by the procedure's return value.
                    Dim checkLineKey As Long = -9999
                    Try
                        d.RemoveParameters(False)
                        d.AddParameter("@CheckKey", SqlDbType.Int, 16, u.DBValue(checkMasterUpdateResult), 0, 0)
                        d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.DBValue(tData("InvoiceKey")), 0, 0)
                        d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, u.DBValue(tData("GLAccountKey"), 0L), 0, 0)
                        d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(tData("OfficeKey"), 0L), 0, 0)
                        d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(tData("DepartmentKey"), 0L), 0, 0)
                        d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(tData("ClassKey"), 0L), 0, 0)
                        d.AddParameter("@Description", u.DBValue(tData("Description")), 0, 0)
                        d.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(tData("Amount"), 0.0, "", 2), 0, 0)
                        d.AddParameter("@Prepay", SqlDbType.TinyInt, 1, u.OverrideBlank(tData("Prepay"), 0L, ""), 0, 0)
                        d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
                        ' Inverted flag: checkOverApplyOnEachLine True sends 0.
                        d.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, u.DBValue(Not checkOverApplyOnEachLine))
                        d.AddParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(tData("TargetGLCompanyKey"), 0L, ""), 0L), 0, 0)
                        d.AddParameter("@UpdatedByKey", userKey, 0, 0)
                        d.AddParameter("@UpdatedDate", Now.ToUniversalTime, 0, 0)
                        d.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, u.OverrideBlank(tData("GLCExchangeRate"), 1.0, "", 6), 24, 7)
                        d.ExecNonQuery("sptCheckApplUpdate")
                        checkLineKey = d.ReturnValue

                        ' A negative return only records the error. The loop goes on to the next
                        ' invoice and nothing is rolled back here.
                        If checkLineKey < 0 Then
                            ' Codes -1 to -7 pass through, tagged with the invoice key and the
                            ' "receiptlines" section; any other negative code is reported as -10.
                            Select Case checkLineKey
                                Case -1
                                    appendError("-1", "row", u.OverrideBlank(tData("InvoiceKey"), 0L, ""), "receiptlines")
                                Case -2
                                    appendError("-2", "row", u.OverrideBlank(tData("InvoiceKey"), 0L, ""), "receiptlines")
                                Case -3
                                    appendError("-3", "row", u.OverrideBlank(tData("InvoiceKey"), 0L, ""), "receiptlines")
                                Case -4
                                    appendError("-4", "row", u.OverrideBlank(tData("InvoiceKey"), 0L, ""), "receiptlines")
                                Case -5
                                    appendError("-5", "row", u.OverrideBlank(tData("InvoiceKey"), 0L, ""), "receiptlines")
                                Case -6
                                    appendError("-6", "row", u.OverrideBlank(tData("InvoiceKey"), 0L, ""), "receiptlines")
                                Case -7
                                    appendError("-7", "row", u.OverrideBlank(tData("InvoiceKey"), 0L, ""), "receiptlines")
                                Case Else
                                    appendError("-10", "row", u.OverrideBlank(tData("InvoiceKey"), 0L, ""), "receiptlines")
                            End Select
                            ' NewKey repeats the invoice key, so a failed line maps back to
                            ' itself.
                            itemMap.Add("NewKey", u.OverrideBlank(u.OverrideBlank(tData("InvoiceKey"), 0L, "")))
                            keyMap.Add(itemMap)

                        Else
                            ' Every successful invoice line goes through this step. The sales line
                            ' below does so only when its TargetGLCompanyKey is above 0.
                            setGLCExchangeRateOnTargetGLCompany(checkLineKey)

                        End If

                    Catch e As Exception
                        ' An exception rolls back the whole transaction, header included, and
                        ' stops the remaining lines.
                        appendError(e.Message & " ", "row", "", "")
                        d.RollbackTransaction()
                        rolledBack = True
                        Exit For
                    End Try
                Next
            End If
            ' Published even when empty.
            data.Item("keyMap") = keyMap.ToArray()

            'We need to add the Sales app as well
            'but only if there is something to apply
            If Not rolledBack AndAlso (u.OverrideBlank(salesData("GLAccountKey"), 0L, "") > 0) And (u.OverrideBlank(salesData("Amount"), 0.0, "", 2) <> 0) Then
                Dim checkApplyResult As Long = -9999
                Try
                    d.RemoveParameters(False)
                    d.AddParameter("@CheckKey", SqlDbType.Int, 16, u.DBValue(checkMasterUpdateResult), 0, 0)
                    ' Unlike the invoice lines, this call takes SalesClassKey and
                    ' SalesDescription. It sends no UpdatedByKey, UpdatedDate or GLCExchangeRate.
                    d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, u.DBValue(salesData("InvoiceKey")), 0, 0)
                    d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, u.DBValue(salesData("GLAccountKey"), 0L), 0, 0)
                    d.AddParameter("@OfficeKey", SqlDbType.Int, 16, u.DBValue(salesData("OfficeKey"), 0L), 0, 0)
                    d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, u.DBValue(salesData("DepartmentKey"), 0L), 0, 0)
                    d.AddParameter("@ClassKey", SqlDbType.Int, 16, u.DBValue(salesData("SalesClassKey"), 0L), 0, 0)
                    d.AddParameter("@Description", u.DBValue(salesData("SalesDescription")), 0, 0)
                    d.AddParameter("@Amount", SqlDbType.Money, 16, u.OverrideBlank(salesData("Amount"), 0.0, "", 2), 0, 0)
                    d.AddParameter("@Prepay", SqlDbType.TinyInt, 1, u.OverrideBlank(salesData("Prepay"), 0L, ""), 0, 0)
                    d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBNull.Value, 0, 0)
                    d.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, u.DBValue(Not checkOverApplyOnEachLine))
                    d.AddParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, u.DBValue(u.OverrideBlank(salesData("TargetGLCompanyKey"), 0L, ""), 0L), 0, 0)
                    d.ExecNonQuery("sptCheckApplUpdate")
                    checkApplyResult = d.ReturnValue

                    ' These errors carry no row key or section, unlike the invoice line errors.
                    If checkApplyResult < 0 Then
                        Select Case checkApplyResult
                            Case -1
                                appendError("-1", "row", "", "")
                            Case -2
                                appendError("-2", "row", "", "")
                            Case -3
                                appendError("-3", "row", "", "")
                            Case -4
                                appendError("-4", "row", "", "")
                            Case -5
                                appendError("-5", "row", "", "")
                            Case -6
                                appendError("-6", "row", "", "")
                            Case -7
                                appendError("-7", "row", "", "")
                            Case Else
                                appendError("-10", "row", "", "")
                        End Select

                    Else
                        If (u.OverrideBlank(salesData("TargetGLCompanyKey"), 0L, "") > 0) Then
                            setGLCExchangeRateOnTargetGLCompany(checkApplyResult)
                        End If

                    End If

                    ' Set even when the value is a negative error code.
                    response.Item("SalesCheckApplKey") = checkApplyResult

                Catch e As Exception
                    appendError(e.Message & " ", "row", "", "")
                    ' Rolls back everything but leaves rolledBack unchanged; no later step reads
                    ' that flag.
                    d.RollbackTransaction()
                End Try

            End If

        End If

        ' Post receives the saved check key and the header's GL company. It runs before the commit
        ' below, with the reference number read before the save.
        If Not errorsExist And postOnSave Then
            Dim postGLCompanyKey As Long = u.OverrideBlank(checkData("GLCompanyKey"), 0L, "")
            Post(checkMasterUpdateResult, postGLCompanyKey, referenceNumber, CustomerID)
        End If

        ' The commit happens only when errorsExist is false.
        If Not errorsExist Then
            d.CommitTransaction()
        End If

        d.AutoCloseConnection = True
        ' On failure this is a negative code from sptCheckUpdate or -9999 after an exception.
        ' DepositKey stays 0 when no deposit key came back.
        response.Item("CheckKey") = checkMasterUpdateResult
        response.Item("DepositKey") = depositKey
        Return setResponse()

    End Function

#End Region

End Class
End Namespace
