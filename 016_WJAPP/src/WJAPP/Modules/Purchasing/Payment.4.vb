' Saves vendor payments for remote requests and returns lists for payment reports and positive pay
' layouts. A payment header is saved first through the sptPaymentUpdate stored procedure, because
' its returned PaymentKey is stamped on every invoice, credit card charge and expense line saved
' after it. After each detail line is saved, its GL company exchange rate is set. The handlers
' share the db, parms, data and response state that initRequest prepares and setResponse returns.
' Each command clears db parameters first so that parameters from an earlier call are not sent
' again, and failures are collected with appendError rather than thrown.
Imports System.Web.HttpContext
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Framework.Utils
Imports DaB = GALTEVIO.Framework.Dab
Imports WJAPP.Framework.LookupUtils
Imports WJAPIMain
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.LogUtils
Imports WJAPP.Framework.COMMON
Imports WJAPP.Framework.COMMON.Constants
Imports WJAPP.Framework.CONSTANTS
Imports WJAPP.Framework.CommonObjects
Imports WJAPP.Modules
Imports WJRpt
Imports comp = GALTEVIO.Framework.Company
Imports WJAPP.Framework.MultiCurrencyUtils
Namespace WJAPP.Modules.Purchasing
Partial Public Class Payment : Inherits RemoteObjectHandler : Implements IValidation 

    ''' <summary>
    ''' Returns the selected payments with their vendor names, newest key first. It does not call
    ''' initRequest, so it relies on companyKey and db already being set on the instance.
    ''' </summary>
    Public Function getPaymentRptList(ByVal recentPaymentKeys As String) As DataTable
        Dim sql As String = "Select p.PaymentKey, p.CheckNumber, p.PaymentAmount " & vbCrLf
        sql += " ,c.CompanyName, p.Memo " & vbCrLf
        sql += " from tPayment p (nolock) " & vbCrLf
        sql += " inner join tCompany c (nolock) On p.VendorKey = c.CompanyKey " & vbCrLf
        ' u.KeyList turns the incoming key string into the IN list. The CompanyKey filter means a
        ' key belonging to another company returns no row.
        sql += " where p.PaymentKey In (" & u.KeyList(recentPaymentKeys) & ") AND p.CompanyKey = " & companyKey & vbCrLf
        sql += " order by p.PaymentKey desc "
        ' The query is plain text with no parameters, so any parameters left from an earlier
        ' command must be cleared before it runs.
        db.RemoveParameters()
        Return db.ExecuteDataTable(CommandType.Text, sql)
    End Function

    ''' <summary>
    ''' Calls sptFlatFileGetList with Type 1 for the current company and packages the rows into a
    ''' lookup list, with LayoutName as the label and FlatFileKey as the value.
    ''' </summary>
    Public Function getPositivePayLayouts(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@Type", 1)
        dt = db.ExecuteDataTable("sptFlatFileGetList")
        data.Add("PositivePayLayouts", LookupUtils.packageLookupList(dt, "LayoutName", "FlatFileKey", "", "", "", False, False, 0, "All"))
        Return setResponse()
    End Function

    ''' <summary>
    ''' Saves the header and then all three kinds of detail line in one request. It returns
    ''' old-to-new key maps so the client can match its rows, and it can post the payment and return
    ''' the cash transaction key.
    ''' </summary>
    Function addPaymentData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim payment As ASObject = CType(parms("payment"), ASObject)
        Dim invoices As Array = CType(parms("invoices"), Array)
        Dim ccCharges As Array = CType(parms("ccCharges"), Array)
        Dim expenses As Array = CType(parms("expenses"), Array)
       
        ' These values are read before anything is saved because post needs them at the end.
        Dim glcKey As Long = u.OverrideBlank(payment("GLCompanyKey"), 0, "")
        Dim postOnSave As Boolean = u.DBBool(payment("PostOnSave"))
        Dim checkNumber = u.OverrideBlank(payment("CheckNumber"))
        Dim vendorID As String = u.OverrideBlank(payment("VendorID"))
        Dim paymentDetailKey As Long = 0
        Dim paymentKey As Long = u.OverrideBlank(payment("PaymentKey"), 0, "")
        ' The access check runs only for an existing payment. A blank or zero key means a new
        ' payment and skips the check.
        If paymentKey > 0 Then
            If Not checkAccess("tPayment", paymentKey, "purch_editpayment") Then
                Return setResponseAccessDenied()
            End If
        End If
        ' The result is the saved payment's key on success. It is negative when the procedure
        ' returned an error code, and -9999 when an exception was caught, so detail lines are
        ' saved only when it is above zero.
        paymentKey = updatePaymentHeader(payment)
        response("PaymentKey") = paymentKey

        If paymentKey > 0 Then
            If invoices IsNot Nothing AndAlso invoices.Length > 0 Then
                ' Each map entry pairs the client's PaymentDetailKey with the saved key. For
                ' example, a new line with a blank key saved as 512 gives OldKey blank and NewKey
                ' 512, and a blank save result becomes NewKey 0.
                Dim keyMap As New ArrayList
                For idx As Integer = 0 To invoices.Length - 1
                    Dim invoice As ASObject = invoices(idx)
                    Dim ko As New ASObject
                    ko.Add("OldKey", u.OverrideBlank(invoice("PaymentDetailKey")))
                    ' Stamping the header key on each line attaches the lines of a newly inserted
                    ' payment to it.
                    invoice("PaymentKey") = u.OverrideBlank(paymentKey, 0L, "")
                    paymentDetailKey = u.OverrideBlank(updatePaymentDetail(invoice), 0, "")
                    ko.Add("NewKey", paymentDetailKey)
                    keyMap.Add(ko)
                    If paymentDetailKey > 0 Then
                        setGLCExchangeRateOnTargetGLCompany(paymentDetailKey)
                    End If
                Next
                data("keyInvMap") = keyMap.ToArray
            End If
            If ccCharges IsNot Nothing AndAlso ccCharges.Length > 0 Then
                Dim keyMap As New ArrayList
                For idx As Integer = 0 To ccCharges.Length - 1
                    Dim ccCharge As ASObject = ccCharges(idx)
                    Dim ko As New ASObject
                    ko.Add("OldKey", u.OverrideBlank(ccCharge("PaymentDetailKey")))
                    ccCharge("PaymentKey") = u.OverrideBlank(paymentKey, 0L, "")
                    paymentDetailKey = u.OverrideBlank(updatePaymentDetail(ccCharge), 0, "")
                    ko.Add("NewKey", paymentDetailKey)
                    keyMap.Add(ko)
                    If paymentDetailKey > 0 Then
                        setGLCExchangeRateOnTargetGLCompany(paymentDetailKey)
                    End If
                Next
                data("keyCCCMap") = keyMap.ToArray
            End If
            ' Expense lines are always inserted here, unlike updatePaymentLines, which can also
            ' update them.
            If expenses IsNot Nothing AndAlso expenses.Length > 0 Then
                Dim keyMap As New ArrayList
                For idx As Integer = 0 To expenses.Length - 1
                    Dim expense As ASObject = expenses(idx)
                    Dim ko As New ASObject
                    ko.Add("OldKey", u.OverrideBlank(expense("PaymentDetailKey")))
                    expense("PaymentKey") = u.OverrideBlank(paymentKey, 0L, "")
                    paymentDetailKey = u.OverrideBlank(insertExpenseDetail(expense), 0, "")
                    ko.Add("NewKey", paymentDetailKey)
                    keyMap.Add(ko)
                    If paymentDetailKey > 0 Then
                        setGLCExchangeRateOnTargetGLCompany(paymentDetailKey)
                    End If
                Next
                data("keyExpMap") = keyMap.ToArray
            End If
        End If


        response("PaymentKey") = paymentKey
        ' Posting happens only if the client asked for it and no header or line save appended an
        ' error.
        If Not errorsExist And postOnSave Then
            post(paymentKey, glcKey, checkNumber, vendorID)
            db.RemoveParameters()
            Dim cashAccountKey As Long = CLng(payment("CashAccountKey"))
            Dim dr As DataRow
            Dim transKey As Long

            ' Finds the credit-side PAYMENT transaction on the payment's cash account. ISNULL maps
            ' a null GLCompanyKey to 0, so a glcKey of 0 matches rows without a GL company.
            dr = db.ExecuteDataRow(CommandType.Text, "SELECT * FROM tTransaction (nolock)
                        WHERE PostSide = 'C' AND Entity = 'PAYMENT' AND GLAccountKey = " & cashAccountKey.ToString & "
                        AND EntityKey = " & paymentKey.ToString & " AND ISNULL(GLCompanyKey, 0) = " & glcKey.ToString)
            ' When no matching row exists, transKey keeps its default of 0, and 0 is returned to
            ' the client.
            If db.Populated Then
                transKey = dr("TransactionKey")
            End If

            data.Add("TransactionKey", transKey)
        End If
        Return setResponse()
    End Function
    ''' <summary>
    ''' Sets GLCExchangeRate on one payment detail row so that amounts posted to its target GL
    ''' company use the right rate. Keys of zero or below are ignored.
    ''' </summary>
    Private Sub setGLCExchangeRateOnTargetGLCompany(ByVal paymentDetailKey As Long)
        If paymentDetailKey <= 0 Then Exit Sub

        Dim currencyID As String
        Dim GLCCurrencyID As String
        Dim GLCompanyKey As Long, targetGLCompanyKey As Long
        Dim targetGLCCurrencyID As String
        Dim exRate As Double, glcExRate As Double
        Dim asOfDate As Date

        Dim sql As String = "select p.GLCompanyKey, p.CurrencyID, p.GLCCurrencyID, p.GLCExchangeRate, p.PaymentDate " & vbCrLf
        sql += ",pd.TargetGLCompanyKey, glc.CurrencyID as TargetGLCCurrencyID" & vbCrLf
        sql += "from tPaymentDetail pd (nolock)" & vbCrLf
        sql += "inner join tPayment p (nolock) on pd.PaymentKey = p.PaymentKey " & vbCrLf
        sql += "inner join tGLCompany glc (nolock) on pd.TargetGLCompanyKey = glc.GLCompanyKey " & vbCrLf
        sql += "inner join tPreference pref (nolock) on p.CompanyKey = pref.CompanyKey " & vbCrLf
        ' The join on tPreference with MultiCurrency = 1 returns no row for single-currency
        ' companies. The inner join on tGLCompany does the same for a detail row without a target
        ' GL company. In either case nothing is updated.
        sql += "where pd.PaymentDetailKey = " & paymentDetailKey & " and pref.MultiCurrency = 1"

        Try
            db.RemoveParameters()
            Dim dr As DataRow = db.ExecuteDataRow(CommandType.Text, sql)
            If db.Populated Then
                currencyID = u.OverrideNull(dr("CurrencyID"), "")
                GLCCurrencyID = u.OverrideNull(dr("GLCCurrencyID"), "")
                targetGLCCurrencyID = u.OverrideNull(dr("TargetGLCCurrencyID"), "")
                GLCompanyKey = u.OverrideNull(dr("GLCompanyKey"), 0)
                targetGLCompanyKey = u.OverrideNull(dr("TargetGLCompanyKey"), 0)

                ' A null header rate becomes 1, and a zero or negative rate is also forced to 1.
                glcExRate = u.OverrideNull(dr("GLCExchangeRate"), 1.0#, 2)
                If glcExRate <= 0.0# Then glcExRate = 1.0#

                ' The payment date is the as-of date for the rate lookup, and the current time is
                ' used when the date is null.
                asOfDate = u.OverrideNull(dr("PaymentDate"), Now)

                ' When the target and header GL companies are the same and the target has no
                ' currency, the header's rate is copied. For example, a header rate of 1.25 gives
                ' the detail 1.25. Otherwise the rate from the payment currency to the target
                ' currency on the payment date is fetched.
                If GLCompanyKey = targetGLCompanyKey And targetGLCCurrencyID = "" Then 'when target GLC is the same as original GLC, target GLC would automatically inherit the original GLC rate
                    exRate = glcExRate
                Else
                    Dim oCurrencyRates As New CurrencyRates

                    Dim request As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                    request.clearParams()
                    request.addParam("CurrencyID", currencyID)
                    request.addParam("GLCompanyKey", targetGLCompanyKey)
                    request.addParam("AsOfDate", asOfDate)
                    request.addParam("ToCurrencyID", targetGLCCurrencyID)
                    ' This local response belongs to the CurrencyRates call and is separate from
                    ' the handler's own response.
                    Dim response As ASObject = oCurrencyRates.getRateToCurrency(request)

                    ' A missing ExchangeRate in the rate service's data falls back to 1.
                    exRate = u.OverrideBlank(response("data")("ExchangeRate"), 1.0#, "", 6)
                End If
                If exRate <= 0.0# Then exRate = 1.0#

                ' InvariantCulture keeps a dot as the decimal separator, so the SQL literal is
                ' read as 1.2345 and not 1,2345 under cultures that write a comma.
                Dim sqlUpdate As String = "update tPaymentDetail set GLCExchangeRate = " & exRate.ToString(System.Globalization.CultureInfo.InvariantCulture) & " where PaymentDetailKey = " & paymentDetailKey
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, sqlUpdate, True)
            End If
        Catch ex As Exception
            ' The error is recorded but not rethrown, so the calling loop goes on to the next
            ' line.
            appendError(ex.Message & " ", "row")
        End Try
    End Sub
   
    ''' <summary>
    ''' Saves only the payment header and returns the resulting key in both data and the response.
    ''' </summary>
    Public Function updatePaymentData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim payment As ASObject = CType(parms("payment"), ASObject)
        Dim paymentKey As Long = u.OverrideBlank(payment("PaymentKey"), 0, "")
        If paymentKey > 0 Then
            If Not checkAccess("tPayment", paymentKey, "purch_editpayment") Then
                Return setResponseAccessDenied()
            End If
        End If
        Dim pk As Long = 0
        pk = updatePaymentHeader(payment)
        data.Add("PaymentKey", pk)
        response("PaymentKey") = pk

        Return setResponse()
    End Function

    ''' <summary>
    ''' Maps the client fields onto sptPaymentUpdate parameters, with blanks replaced by defaults.
    ''' It returns the procedure's return value: the payment key when the value is not negative, or
    ''' a negative code when it is. The value is -9999 when an exception is caught before that
    ''' return value is read.
    ''' </summary>
    Private Function updatePaymentHeader(ByVal val As ASObject) As Long
        Dim retval As Long = -9999
        Dim eventMessage As String = String.Empty
        Dim s As New DBSession
        Dim eventAction As Integer = 0
        Dim eventMap As New Hashtable

        ' The user session is loaded so that the event log entry can be written against this user.
        s.Load("user", userKey)

        Try
            db.RemoveParameters()
            db.AddParameter("@PaymentKey", SqlDbType.Int, , u.OverrideBlank(val("PaymentKey"), 0, ""))
            db.AddParameter("@CompanyKey", SqlDbType.Int, , companyKey)
            db.AddParameter("@CashAccountKey", SqlDbType.Int, , u.OverrideBlank(val("CashAccountKey"), 0, ""))
            db.AddParameter("@ClassKey", SqlDbType.Int, , u.DBValue(val("ClassKey"), 0))
            db.AddParameter("@UnappliedPaymentAccountKey", SqlDbType.Int, , u.DBValue(val("UnappliedPaymentAccountKey"), 0))
            db.AddParameter("@PaymentDate", SqlDbType.SmallDateTime, , u.DBDateValue(val("PaymentDate"), True))
            db.AddParameter("@PostingDate", SqlDbType.SmallDateTime, , u.DBDateValue(val("PostingDate"), True))
            db.AddParameter("@CheckNumber", SqlDbType.VarChar, 50, u.DBValue(val("CheckNumber")))
            db.AddParameter("@PaymentAmount", SqlDbType.Money, , u.OverrideBlank(val("PaymentAmount"), 0.0#, ""))
            db.AddParameter("@VendorKey", SqlDbType.Int, , u.OverrideBlank(val("VendorKey"), 0, ""))
            db.AddParameter("@PayToName", u.OverrideBlank(val("PayToName"), ""))
            db.AddParameter("@PayToAddress1", SqlDbType.VarChar, 300, u.OverrideBlank(val("PayToAddress1"), ""))
            db.AddParameter("@PayToAddress2", SqlDbType.VarChar, 300, u.OverrideBlank(val("PayToAddress2"), ""))
            db.AddParameter("@PayToAddress3", SqlDbType.VarChar, 300, u.OverrideBlank(val("PayToAddress3"), ""))
            db.AddParameter("@PayToAddress4", SqlDbType.VarChar, 300, u.OverrideBlank(val("PayToAddress4"), ""))
            db.AddParameter("@PayToAddress5", SqlDbType.VarChar, 300, u.OverrideBlank(val("PayToAddress5"), ""))
            db.AddParameter("@Memo", u.OverrideBlank(val("Memo"), ""))
            db.AddParameter("@GLCompanyKey", SqlDbType.Int, , u.OverrideBlank(val("GLCompanyKey"), 0, ""))
            db.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, , u.OverrideBlank(val("OpeningTransaction"), 0, ""))
            db.AddParameter("@NoOverApplyCheck", 1) ' so that overApplied payments may be saved on the field detail
            db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(val("CurrencyID")))
            db.AddParameter("@ExchangeRate", SqlDbType.Decimal, , u.OverrideBlank(val("ExchangeRate"), 1.0#, "", 6), 24, 7)
            db.AddParameter("@CashCurrencyID", SqlDbType.VarChar, 10, u.DBValue(val("CashCurrencyID")))
            db.AddParameter("@CashExchangeRate", SqlDbType.Decimal, , u.OverrideBlank(val("CashExchangeRate"), 1.0#, "", 6), 24, 7)
            db.AddParameter("@CashAmount", SqlDbType.Money, , u.OverrideBlank(val("CashAmount"), 0.0#, ""))
            db.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, , u.OverrideBlank(val("GLCExchangeRate"), 1.0#, "", 6), 24, 7)
            db.AddParameter("@CashGLCExchangeRate", SqlDbType.Decimal, , u.OverrideBlank(val("CashGLCExchangeRate"), 1.0#, "", 6), 24, 7)
            ' Every payment saved through this path is stored as the Checking payment type.
            db.AddParameter("@PaymentType", SqlDbType.Int, 0, Payment.PaymentType.Checking)
            ' The created date is stored in UTC.
            db.AddParameter("@CreatedDate", Now.ToUniversalTime)
            db.AddParameter("@CreatedByKey", SqlDbType.Int, , userKey)
            db.ExecNonQuery("sptPaymentUpdate")
            retval = db.ReturnValue

            ' Codes -1, -3 and -4 each append an error for the header. Other negative values are
            ' returned without an appended error.
            If retval < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError("-1", "row", "", "paymentheader")
                    Case -3
                        appendError("-3", "row", "", "paymentheader")
                    Case -4
                        appendError("-4", "row", "", "paymentheader")
                End Select
            Else
                ' Keys 1 and 2 hold the logged action names, and keys 3 and 4 hold their
                ' past-tense words, so eventAction + 2 picks the matching word. For example, a new
                ' payment with check 1001 has action 2 "Insert" and is logged as "Payment 1001 was
                ' inserted".
                eventMap.Add(1, "Update")
                eventMap.Add(2, "Insert")
                eventMap.Add(3, "updated")
                eventMap.Add(4, "inserted")
                eventAction = 1
                If u.OverrideBlank(val("PaymentKey"), 0, "") = 0 Then
                    eventAction = 2
                End If
                eventMessage = "Payment was " & eventMap(eventAction + 2)
                If u.OverrideBlank(val("CheckNumber"), "") <> "" Then
                    eventMessage = "Payment " & val("CheckNumber") & " was " & eventMap(eventAction + 2)
                End If
                evt.LogEvent(s, "Payment", retval, eventMap(eventAction), 0, _
                 eventMessage, u.OverrideBlank(val("CheckNumber"), ""), u.OverrideBlank(val("VendorID"), ""))
                paymentUpdatedRTN(val("PaymentKey"))
            End If
        Catch ex As Exception
            ' If the exception occurs before the return value is read, retval stays -9999, and
            ' callers treat that as a failed save.
            appendError(ex.Message & " ", "row")
        End Try

        Return retval
    End Function

    ''' <summary>
    ''' Saves a batch of lines for one payment. The flags choose the method: expenseLines with
    ''' expenseLineInsert inserts expense lines, expenseLines alone updates them, and otherwise
    ''' updatePaymentDetail is used. Unlike addPaymentData, it does not stamp PaymentKey on the
    ''' lines, so each line must already carry one.
    ''' </summary>
    Public Function updatePaymentLines(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim paymentKey As Long = u.OverrideBlank(parms("PaymentKey"), 0, "")
        If paymentKey > 0 Then
            If Not checkAccess("tPayment", paymentKey, "purch_editpayment") Then
                Return setResponseAccessDenied()
            End If
        End If
        Dim lines As Array = CType(parms("addLines"), Array)
        Dim expenseLines As Boolean = u.OverrideBlank(parms("expenseLines"), False, "")
        Dim expenseLineInsert As Boolean = u.OverrideBlank(parms("expenseLineInsert"), False, "")
        Dim addInvoiceSave As Long = u.OverrideBlank(parms("addInvoiceSave"), 0, "")

        Dim paymentDetailKey As Long = 0
        Dim keyMap As New ArrayList
        If lines IsNot Nothing AndAlso lines.Length > 0 Then
            For index As Long = 0 To lines.Length - 1
                Dim line As ASObject = CType(lines(index), ASObject)
                Dim ko As New ASObject
                ko.Add("OldKey", u.OverrideBlank(line("PaymentDetailKey")))
                ko("OldKey") = u.OverrideBlank(line("PaymentDetailKey"))
                If expenseLines Then
                    If expenseLineInsert Then
                        paymentDetailKey = u.OverrideBlank(insertExpenseDetail(line), 0, "")
                        ko.Add("NewKey", paymentDetailKey)
                    Else
                        paymentDetailKey = u.OverrideBlank(updateExpenseDetail(line), 0, "")
                        ko.Add("NewKey", paymentDetailKey)
                    End If
                Else
                    paymentDetailKey = u.OverrideBlank(updatePaymentDetail(line), 0, "")
                    ko.Add("NewKey", paymentDetailKey)
                End If
                keyMap.Add(ko)

                ' Exchange rates are set only when addInvoiceSave is 1. A line whose save gave 0
                ' is skipped inside setGLCExchangeRateOnTargetGLCompany.
                If addInvoiceSave = 1 Then
                    setGLCExchangeRateOnTargetGLCompany(paymentDetailKey)
                End If
            Next
        End If
        ' The key map is always returned, and it is an empty array when no lines were sent.
        data("keyMap") = keyMap.ToArray
        Return setResponse()
    End Function

End Class
End Namespace
