' Saves receipts (tCheck rows) and the lines that apply them to invoices or sales (tCheckAppl
' rows) through stored procedures, and checks for duplicate receipt reference numbers. The public
' entry points each call initRequest first and return the existing response if it fails; after
' that they read parms, companyKey and userKey, and put results into data. Header saves go through
' updateReceiptHeader, and line saves go through updateCheckAppl in a loop that builds an
' old-to-new key map. Each command clears the shared DBParms parameters before binding its own.
' Failures are added to the response with appendError instead of being thrown, so one bad row does
' not stop the rest.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework

Namespace WJAPP.Modules.Billing

    Partial Public Class Receipts
        Inherits RemoteObjectHandler
        Implements IValidation

        ''' <summary>
        ''' Recomputes the GL company exchange rate of one saved check application and writes it
        ''' back to tCheckAppl. It reads the rate from the check itself or asks CurrencyRates for a
        ''' rate into the target GL company's currency.
        ''' </summary>
        Private Sub setGLCExchangeRateOnTargetGLCompany(checkApplKey As Long)
            ' Zero or negative keys are ignored, so lines whose save returned an error code (for
            ' example -9999) never reach the query.
            If checkApplKey <= 0 Then Exit Sub
            Dim sql As String
            Dim currencyID, GLCCurrencyID, TargetGLCCurrencyID As String
            Dim GLCompanyKey, TargetGLCompanyKey As Long
            Dim currencyKey As String
            Dim exchangeRate, GLCExchangeRate, fractionDigits As Double
            Dim exchangeRateDate As DateTime

            sql = "select c.GLCompanyKey, c.CurrencyID, c.GLCCurrencyID, c.GLCExchangeRate, c.CheckDate " & vbCrLf
            sql += ",ca.TargetGLCompanyKey, glc.CurrencyID as TargetGLCCurrencyID" & vbCrLf
            sql += "from tCheckAppl ca (nolock)" & vbCrLf
            sql += "inner join tCheck c (nolock) on ca.CheckKey = c.CheckKey " & vbCrLf
            sql += "inner join tGLCompany glc (nolock) on ca.TargetGLCompanyKey = glc.GLCompanyKey " & vbCrLf
            sql += "inner join tPreference pref (nolock) on c.CompanyKey = pref.CompanyKey " & vbCrLf
            ' The MultiCurrency = 1 filter makes the query return no row for companies without
            ' multi-currency; Populated is then false and nothing is updated.
            sql += "where ca.CheckApplKey = " & checkApplKey & " and pref.MultiCurrency = 1"
            Try
                DBParms.RemoveParameters()
                Dim dr As DataRow = DBParms.ExecuteDataRow(CommandType.Text, sql)
                If DBParms.Populated Then
                    currencyID = OverrideNull(dr("CurrencyID"), "")
                    GLCCurrencyID = OverrideNull(dr("GLCCurrencyID"), "")
                    TargetGLCCurrencyID = OverrideNull(dr("TargetGLCCurrencyID"), "")
                    GLCompanyKey = OverrideNull(dr("GLCompanyKey"), 0L)
                    TargetGLCompanyKey = OverrideNull(dr("TargetGLCompanyKey"), 0L)
                    ' A null rate falls back to 1, and the next line also replaces zero or
                    ' negative stored rates with 1.
                    GLCExchangeRate = OverrideNull(dr("GLCExchangeRate"), 1, 2)
                    If GLCExchangeRate <= 0 Then GLCExchangeRate = 1
                    ' The check date is the as-of date for the rate lookup; a null date falls back
                    ' to the current time.
                    exchangeRateDate = OverrideNull(dr("CheckDate"), Now)
                    ' A line that stays in the check's own GL company with no target currency
                    ' reuses the check's rate; for example GLCompanyKey 5, TargetGLCompanyKey 5
                    ' and a blank target currency copy GLCExchangeRate unchanged. Any other case
                    ' asks for a rate from the check currency to the target currency.
                    If GLCompanyKey = TargetGLCompanyKey And TargetGLCCurrencyID = "" Then
                        exchangeRate = GLCExchangeRate
                    Else
                        Dim rate As WJAPP.Framework.CommonObjects.CurrencyRates = New WJAPP.Framework.CommonObjects.CurrencyRates
                        Dim rateRequest As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
                        rateRequest.clearParams()
                        rateRequest.addParam("CurrencyID", currencyID)
                        rateRequest.addParam("GLCompanyKey", TargetGLCompanyKey)
                        rateRequest.addParam("AsOfDate", exchangeRateDate)
                        rateRequest.addParam("ToCurrencyID", TargetGLCCurrencyID)
                        Dim rateResponse As ASObject = rate.getRateToCurrency(rateRequest)
                        ' A blank ExchangeRate in the lookup response falls back to 1.
                        exchangeRate = OverrideBlank(rateResponse("data")("ExchangeRate"), 1, "", 6)
                    End If
                    ' This guards both branches, so the value written to tCheckAppl is never zero
                    ' or negative.
                    If exchangeRate <= 0 Then exchangeRate = 1
                    ' The invariant culture keeps a period as the decimal separator on any server
                    ' locale; for example 1.25 is written as "1.25" and not "1,25", which would
                    ' break the SQL.
                    sql = "update tCheckAppl set GLCExchangeRate = " & exchangeRate.ToString(System.Globalization.CultureInfo.InvariantCulture) & " where CheckApplKey = " & checkApplKey
                    DBParms.RemoveParameters()
                    DBParms.ExecNonQuery(CommandType.Text, sql, True)
                End If
            Catch ex As Exception
                ' The error is recorded but not rethrown, so the caller's line loop goes on.
                appendError(ex.Message & " ", "row")
            End Try
        End Sub

        ''' <summary>
        ''' Reports whether a receipt with the given reference number already exists for the client.
        ''' It puts receiptItem = 1 into data when one is found and 0 otherwise.
        ''' </summary>
        Public Function validateReceipt(ByVal request As ASObject) As ASObject
            If (initRequest(request, True) = False) Then Return response
            Dim receiptItem As ASObject = parms("receipt")
            Dim clientKey As Long = OverrideBlank(parms("clientKey"), 0, "")
            Dim referenceNumber As String = OverrideBlank(parms("referenceNumber"))

            Dim sql As String = " SELECT 1"
            sql += " FROM tCheck ck (NOLOCK) " & vbCrLf
            ' The subquery only matches clients whose OwnerCompanyKey is the caller's company, so
            ' receipts of other companies are never counted. The reference number is bound as a
            ' parameter, while the numeric keys are concatenated.
            sql += "  WHERE ClientKey = " & clientKey & " AND ClientKey IN (SELECT CompanyKey FROM tCompany (nolock) WHERE OwnerCompanyKey = " & companyKey & ")" & vbCrLf
            sql += "  AND ReferenceNumber = @ReferenceNumber"
            DBParms.RemoveParameters()
            DBParms.AddParameter("@ReferenceNumber", referenceNumber)
            dt = DBParms.ExecuteDataTable(CommandType.Text, sql)
            Dim retVal As New ASObject
            If dt.Rows.Count > 0 Then
                data.Add("receiptItem", 1)
            Else
                data.Add("receiptItem", 0)
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Checks access to the receipt's CheckKey and saves the receipt header. The key returned
        ''' by updateReceiptHeader goes back as CheckKey.
        ''' </summary>
        Public Function updateReceiptData(ByVal request As ASObject) As ASObject
            If (initRequest(request, True) = False) Then Return response
            Dim receiptItem As ASObject = parms("receipt")
            ' for now do not set parm with company id as it is the student/client/customer
            If (checkAccess("tCheck", receiptItem("CheckKey"), "") = False) Then
                Return setResponseAccessDenied()
            End If
            Dim result As Long = 0
            Dim invoiceList As System.Array = parms("invoiceLines") ' invoice application data
            Dim salesList As System.Array = parms("salesLines") ' sales application data
            result = updateReceiptHeader(receiptItem)
            ' A negative CheckKey here means the save failed and the error has already been added
            ' to the response.
            data.Add("CheckKey", result)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Binds every header field to sptCheckUpdate and returns the procedure's return value,
        ''' which is the check key on success and negative on failure. It returns -9999 if an
        ''' exception happens before that value is read. Only successful saves write an event to the
        ''' log.
        ''' </summary>
        Private Function updateReceiptHeader(ByVal val As ASObject) As Long
            Dim result As Long = -9999
            Dim appName As String = ""
            Dim actionDesc As String = ""
            Dim action As Integer = 0
            Dim actionDescList As New Hashtable

            Try
                DBParms.RemoveParameters()
                ' A blank CheckKey becomes 0, and the action logic below treats 0 as an insert.
                DBParms.AddParameter("@CheckKey", SqlDbType.Int, 16, OverrideBlank(val("CheckKey"), 0L, ""))
                ' Blank money amounts default to 0, and blank exchange rates below default to 1.
                DBParms.AddParameter("@CheckAmount", SqlDbType.Money, 16, OverrideBlank(val("CheckAmount"), 0, "", 2))
                DBParms.AddParameter("@CheckDate", SqlDbType.SmallDateTime, 16, DBC.DBDateValue(val("CheckDate"), True))
                DBParms.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, DBC.DBDateValue(val("PostingDate"), True))
                DBParms.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, DBC.DBValue(val("ReferenceNumber")))
                DBParms.AddParameter("@Description", DBC.DBValue(val("Description")))
                DBParms.AddParameter("@CashAccountKey", SqlDbType.Int, 16, DBC.DBValue(val("CashAccountKey"), -1L))
                DBParms.AddParameter("@ClassKey", SqlDbType.Int, 16, DBC.DBValue(val("ClassKey"), -1L))
                DBParms.AddParameter("@PrepayAccountKey", SqlDbType.Int, 16, DBC.DBValue(val("PrepayAccountKey"), -1L))
                DBParms.AddParameter("@DepositID", SqlDbType.VarChar, 50, DBC.DBValue(val("DepositID")))
                DBParms.AddParameter("@CheckMethodKey", SqlDbType.Int, 16, DBC.DBValue(val("CheckMethodKey"), 0L))
                DBParms.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBC.DBValue(val("GLCompanyKey"), 0L))
                DBParms.AddParameter("@ClientKey", SqlDbType.Int, 16, DBC.DBValue(val("ClientKey"), 0L))
                DBParms.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, OverrideBlank(val("OpeningTransaction"), 0, ""))
                DBParms.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBC.DBValue(val("CurrencyID")))
                ' Exchange rates are bound as decimals with precision 24 and scale 7.
                DBParms.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(val("ExchangeRate"), 1, "", 6), 24, 7)
                DBParms.AddParameter("@UpdatedByKey", userKey)
                ' The update timestamp is stored in UTC.
                DBParms.AddParameter("@UpdatedDate", Now.ToUniversalTime)
                DBParms.AddParameter("@CashCurrencyID", SqlDbType.VarChar, 10, DBC.DBValue(val("CashCurrencyID")))
                DBParms.AddParameter("@CashExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(val("CashExchangeRate"), 1, "", 6), 24, 7)
                DBParms.AddParameter("@CashAmount", SqlDbType.Money, 16, OverrideBlank(val("CashAmount"), 0, "", 2))
                DBParms.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(val("GLCExchangeRate"), 1, "", 6), 24, 7)
                DBParms.AddParameter("@CashGLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(val("CashGLCExchangeRate"), 1, "", 6), 24, 7)
                DBParms.AddParameter("@FeeAmount", SqlDbType.Money, 16, OverrideBlank(val("FeeAmount"), 0, "", 2))
                DBParms.AddParameter("@FeeDepartmentKey", SqlDbType.Int, 16, DBC.DBValue(val("FeeDepartmentKey"), 0L))
                DBParms.AddParameter("@FeeOfficeKey", SqlDbType.Int, 16, DBC.DBValue(val("FeeOfficeKey"), 0L))
                DBParms.ExecNonQuery("sptCheckUpdate")

                ' A negative return value is reported as its own text and returned at once, so the
                ' event log is skipped.
                result = DBParms.ReturnValue
                If result < 0 Then
                    appendError(DBParms.ReturnValue.ToString, "row")
                    Return result
                End If
                ' Keys 1 and 2 hold the verb for the log action and keys 3 and 4 the past tense,
                ' reached as action + 2. For example, CheckKey 0 gives action 2, logged as
                ' "Insert" with "Receipt R100 was inserted" when the reference number is R100.
                actionDescList.Add(1, "Update")
                actionDescList.Add(2, "Insert")
                actionDescList.Add(3, "updated")
                actionDescList.Add(4, "inserted")
                action = 1
                If OverrideBlank(val("CheckKey"), 0L, "") = 0 Then action = 2
                actionDesc = "Receipt was " & actionDescList.Item(action + 2)
                If OverrideBlank(val("ReferenceNumber"), "") <> "" Then actionDesc = "Receipt " & val("ReferenceNumber") & " was " & actionDescList.Item(action + 2)
                ' The client's CustomerID is used as the name in the log entry; it stays blank
                ' when no client row is found.
                Dim clientDR As DataRow = GetCompanyRow(OverrideBlank(val("ClientKey"), 0L, ""))
                If Not IsNothing(clientDR) Then appName = OverrideNull(clientDR("CustomerID"), "")
                LogEvent(userKey, "Receipt", result, actionDescList.Item(action), 0, actionDesc, OverrideBlank(val("ReferenceNumber"), ""), appName)
            Catch ex As Exception
                appendError(ex.Message & " ", "row")
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Saves each line in addLines and returns keyMap, which pairs each line's incoming
        ''' CheckApplKey (OldKey) with the key returned by the save (NewKey). Failed lines still get
        ''' an entry, with a negative NewKey. When addInvoiceSave is 1, each saved line's GL company
        ''' exchange rate is then recomputed.
        ''' </summary>
        Public Function updateReceiptLines(ByVal request As ASObject) As ASObject
            If (initRequest(request, True) = False) Then Return response
            Dim i, r As Long ' index or counter
            Dim list As System.Array = parms("addLines") ' collection of value objects to add
            Dim keyMap As ArrayList
            Dim keyMapVO As ASObject
            Dim newCheckApplKey As Long
            Dim addInvoiceSave As Long = OverrideBlank(parms("addInvoiceSave"), 0L, "")

            keyMap = New ArrayList
            If list.Length > 0 Then
                For i = 0 To list.Length - 1
                    Dim val As ASObject = list(i)
                    keyMapVO = New ASObject
                    keyMapVO.Add("OldKey", OverrideBlank(val("CheckApplKey")))
                    keyMapVO("OldKey") = OverrideBlank(val("CheckApplKey"))
                    newCheckApplKey = OverrideBlank(updateCheckAppl(val))
                    keyMapVO.Add("NewKey", newCheckApplKey)
                    keyMap.Add(keyMapVO)
                    ' The rate update runs after the line's save because it reads the stored
                    ' tCheckAppl row by its new key.
                    If addInvoiceSave = 1 Then setGLCExchangeRateOnTargetGLCompany(newCheckApplKey)
                Next
            End If
            ' keyMap is returned even when no lines were sent, as an empty array.
            data("keyMap") = keyMap.ToArray
            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves one check application line through sptCheckApplUpdate and returns the procedure's
        ''' return value, or -9999 if an exception is raised before it is read.
        ''' </summary>
        Private Function updateCheckAppl(ByVal val As ASObject) As Long
            Dim result As Long = -9999
            Dim entryType As String

            If OverrideBlank(val("InvoiceNumber"), "").Length > 0 And OverrideBlank(val("InvoiceKey"), 0L, "") = 0 Then
                ' this is an invoice debit memo if the passed invoice exists
                val("InvoiceKey") = f.ValidInvoice(companyKey, OverrideBlank(val("InvoiceNumber")))
            End If
            ' A line with a positive InvoiceKey counts as an invoice application; any other line
            ' counts as a sales application.
            entryType = IIf(OverrideBlank(val("InvoiceKey"), 0L, "") > 0, "invoices", "sales")
            Try
                ' The command timeout is raised to 300 seconds for this procedure.
                DBParms.CommandTimeOut = 300
                DBParms.RemoveParameters()
                ' CheckApplKey is bound only when it is positive; new lines leave that parameter
                ' out.
                If OverrideBlank(val("CheckApplKey"), 0L, "") > 0 Then
                    DBParms.AddParameter("@CheckApplKey", SqlDbType.Int, 16, DBC.DBValue(val("CheckApplKey")))
                End If
                DBParms.AddParameter("@CheckKey", SqlDbType.Int, 16, DBC.DBValue(val("CheckKey")))
                DBParms.AddParameter("@InvoiceKey", SqlDbType.Int, 16, DBC.DBValue(val("InvoiceKey")))
                ' The line's GLAccountKey is passed to the procedure as the sales account.
                DBParms.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, DBC.DBValue(val("GLAccountKey"), 0L))
                DBParms.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBC.DBValue(val("OfficeKey"), 0L))
                DBParms.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBC.DBValue(val("DepartmentKey"), 0L))
                DBParms.AddParameter("@ClassKey", SqlDbType.Int, 16, DBC.DBValue(val("ClassKey"), 0L))
                DBParms.AddParameter("@Description", DBC.DBValue(val("Description")))
                DBParms.AddParameter("@Amount", SqlDbType.Money, 16, OverrideBlank(val("Amount"), 0, "", 2))
                DBParms.AddParameter("@Prepay", SqlDbType.TinyInt, 1, OverrideBlank(val("Prepay"), 0, ""))
                DBParms.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBC.DBValue(val("SalesTaxKey"), 0L))
                ' The flag is inverted, so when checkOverApplyOnEachLine is true the procedure is
                ' told not to skip the over-apply check.
                DBParms.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, DBC.DBValue(Not checkOverApplyOnEachLine))
                DBParms.AddParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, DBC.DBValue(OverrideBlank(val("TargetGLCompanyKey"), 0L, ""), 0L))
                DBParms.AddParameter("@UpdatedByKey", userKey)
                DBParms.AddParameter("@UpdatedDate", Now.ToUniversalTime)
                DBParms.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(val("GLCExchangeRate"), 1, "", 6), 24, 7)

                DBParms.ExecNonQuery("sptCheckApplUpdate")
                ' Return codes -1 to -7 are reported as they are, tagged with the line's incoming
                ' CheckApplKey and the receiptlines group. Any other negative code is reported as
                ' -10.
                result = DBParms.ReturnValue
                If result < 0 Then
                    Select Case result
                        Case -7
                            appendError("-7", "row", OverrideBlank(val("CheckApplKey"), 0L, ""), "receiptlines")
                        Case -6
                            appendError("-6", "row", OverrideBlank(val("CheckApplKey"), 0L, ""), "receiptlines")
                        Case -5
                            appendError("-5", "row", OverrideBlank(val("CheckApplKey"), 0L, ""), "receiptlines")
                        Case -4
                            appendError("-4", "row", OverrideBlank(val("CheckApplKey"), 0L, ""), "receiptlines")
                        Case -3
                            appendError("-3", "row", OverrideBlank(val("CheckApplKey"), 0L, ""), "receiptlines")
                        Case -2
                            appendError("-2", "row", OverrideBlank(val("CheckApplKey"), 0L, ""), "receiptlines")
                        Case -1
                            appendError("-1", "row", OverrideBlank(val("CheckApplKey"), 0L, ""), "receiptlines")
                        Case Else
                            appendError("-10", "row", OverrideBlank(val("CheckApplKey"), 0L, ""), "receiptlines")
                    End Select
                End If
            Catch ex As Exception
                ' An exception leaves result at -9999, so the caller records a negative NewKey for
                ' this line.
                appendError(ex.Message & " ", "row")
            End Try
            Return result
        End Function

    End Class
End Namespace
