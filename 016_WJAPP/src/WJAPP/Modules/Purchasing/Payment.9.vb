' Handles purchasing requests that finish a payment run. One path marks a selected set of payments
' as exported to a bank file. The others add payments to, remove them from, and publish batches on
' a remote JSON VCard service. Each public entry point starts with initRequest, checks the
' selection and the user's edit rights, gathers problems through appendError and returns
' setResponse. The VCard methods share the base URL from getBaseURL and an AUTH header built from
' getVCardAuthToken; a ^COMPANY: part is added when a VCard company ID applies.
' addVCardBatchTransactions gets or creates a batch through getVCardBatch, and vCardPublishBatch
' later publishes every open batch for the company.
Imports System
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports nsoftware.IPWorksSSL
Imports AuthorizeNet
Imports System.Math
Imports GALTEVIO.Framework.Converters
Imports System.Data.SqlClient
Imports System.Reflection.Emit
Imports System.Security.Cryptography
Imports nsoftware.InEBank.Sftps
Imports GALTEVIO.Framework.SecureManager
Imports MELVOTRO.Infrastructure
Imports MELVOTRO.Enumerations
Imports MELVOTRO.CSIService
Imports System.Web.Script.Serialization
Imports MELVOTRO.Classes.PayeezyUtilities


Namespace WJAPP.Modules.Purchasing
Partial Public Class Payment
    Inherits RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region "Confirm Batch Download"
    ''' <summary>
    ''' Copies each chosen payment's temporary check number into CheckNumber and sets its payment
    ''' type. It can also post each payment to the GL and logs one event per payment. It expects
    ''' PaymentKeys and an Options object in parms.
    ''' </summary>
    Public Function confirmDownload(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response

        Dim keyList As String = u.KeyList(parms("PaymentKeys"))

        ' A KeyList result of "NULL" is treated as an empty selection.
        If keyList = "NULL" Then
            appendError("No payments have been selected", "row", "", "")
            Return setResponse()
        End If

        ' Every comma-separated key must parse as a Long before the list is placed in the IN
        ' clause. The first bad key ends the request, so no update runs on a partly valid list.
        For Each keyText As String In keyList.Split(",")
            Dim keyValue As Long
            If Not Long.TryParse(keyText, keyValue) Then
                appendError("Invalid payment selection", "row", "", "")
                Return setResponse()
            End If
        Next

        If Not canEditPayments(keyList) Then
            Return setResponseAccessDenied()
        End If

        Dim pKeyArray() As String = keyList.Split(",")
        Dim options As ASObject = parms("Options")
        ' PaymentType defaults to 1 and PostPayment to 0 when blank. postPay is later tested as a
        ' Boolean, so any nonzero value posts.
        Dim payType As Integer = u.OverrideBlank(options("PaymentType"), 1, "")
        Dim postPay As Integer = u.OverrideBlank(options("PostPayment"), 0, "")

        ' The default statement leaves PaymentDate unchanged. The ACH and ABA branches replace it
        ' with a statement that also sets PaymentDate to payDate.
        Dim sql As String = "UPDATE tPayment SET CheckNumber = CheckNumberTemp, PaymentType = " & payType.ToString & " WHERE PaymentKey IN (" & keyList & ")" & " AND CompanyKey = " & companyKey

        Dim payment As DataRow

        Dim achPrefix As String = "ACH "
        ' Always the day after today: a run on the 10th stamps the 11th.
        Dim payDate As DateTime = DateAdd(DateInterval.Day, 1, Today)

        ' The flags are checked in the order UseACH, UsePAIN, UseABA, and the first one equal to 1
        ' wins. PAIN keeps the default statement and only changes the log prefix. With no flag
        ' set, the prefix stays "ACH " and the date is not changed.
        If options("UseACH") = 1 Then
            achPrefix = "ACH "
            sql = "UPDATE tPayment SET CheckNumber = CheckNumberTemp, PaymentDate = '" & u.getSQLDate(payDate, False) & "', PaymentType = " & payType.ToString & " WHERE PaymentKey IN (" & keyList & ")" & " AND CompanyKey = " & companyKey
        ElseIf options("UsePAIN") = 1 Then
            achPrefix = "PAIN.001 "
        ElseIf options("UseABA") = 1 Then
            sql = "UPDATE tPayment SET CheckNumber = CheckNumberTemp, PaymentDate = '" & u.getSQLDate(payDate, False) & "', PaymentType = " & payType.ToString & " WHERE PaymentKey In (" & keyList & ")" & " AND CompanyKey = " & companyKey
            achPrefix = "ABA "
        End If

        ' The bulk update runs first, so sptPaymentGet below reads the newly copied CheckNumber
        ' for the log entry. An exception stops the loop at the failing key. Payments handled
        ' before it keep their update and posting, and the message is returned in the response.
        Try
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)
            For Each pKey As String In pKeyArray
                ' Posting happens per payment and before the payment row is read for logging.
                If postPay Then
                    d.RemoveParameters(False)
                    d.AddParameter("@CompanyKey", companyKey, 0, 0)
                    d.AddParameter("@PaymentKey", pKey, 0, 0)
                    d.AddParameter("@UserKey", userKey, 0, 0)
                    d.ExecNonQuery("spGLPostPayment")
                End If

                d.RemoveParameters(False)
                d.AddParameter("@PaymentKey", pKey, 0, 0)
                payment = d.ExecuteDataRow("sptPaymentGet")
                ' With ABA and posting on, the event type is "ABA Payment" and the text is "ABA
                ' file created For Payment And payment posted".
                f.LogEvent(companyKey, userKey, "Payment", CLng(pKey), achPrefix & "Payment", 0, achPrefix & "file created For Payment" & IIf(postPay, " And payment posted", ""), payment("CheckNumber"), payment("VendorID"), 0)
            Next

        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try

        Return setResponse()

    End Function

#End Region

#Region "VCard"
    ''' <summary>
    ''' Returns the VCard companies from the service. Each entry carries both short k/l keys and
    ''' VCardCompanyID/VCardCompanyName, all taken from the service's id and name fields. A failure
    ''' is logged and whatever was collected is returned, so the caller can get an empty array
    ''' instead of an error.
    ''' </summary>
    Public Function getVCardCompanies() As Array

        Dim url = getBaseURL() & "companies"
        Dim contentType = "application/json"
        Dim authHeader = "AUTH:" + getVCardAuthToken()
        Dim response As New ASObject
        Dim companies As New ArrayList
        'This check is done to handle the failure returned from CSI if the SSL negotiation fails #32034
        Dim checkCSIFailure As Boolean = True

        Try

            response = jsonSer.DeserializeObject(CStr(HTTPService.Send(url, "", HTTPService.HTTPMethod.HTTP_GET, contentType, authHeader, False, "", "", False, True, True, True, checkCSIFailure, "")))

            ' The service reply is expected to hold the company list under the key "array".
            For Each obj As Object In response("array")
                Dim vcardCompany As New ASObject

                vcardCompany.Add("k", obj("id"))
                vcardCompany.Add("l", obj("name"))

                vcardCompany.Add("VCardCompanyID", obj("id"))
                vcardCompany.Add("VCardCompanyName", obj("name"))
                companies.Add(vcardCompany)
            Next

        Catch e As Exception
            f.LogEvent(userKey, "VCard", 0, "GetVCardCompanies", 0, e.Message, "", "", 0)
        End Try

        Return companies.ToArray()
    End Function
    ''' <summary>
    ''' Assigns the next check number to one payment and posts its VCard rows as transactions to an
    ''' open batch. It then records the batch and company on tPayment and advances the GL account's
    ''' next check number.
    ''' </summary>
    Public Function addVCardBatchTransactions(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return Me.response

        Dim paymentKey As Long = u.OverrideBlank(parms("PaymentKey"), 0, "")
        Dim nextCheckNumber As Long = u.OverrideBlank(parms("NextCheckNumber"), 0, "")
        Dim glAccountKey As Long = u.OverrideBlank(parms("GLAccountKey"), 0, "")
        Dim glCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0, "")
        Dim vCardCompanyID As String = CStr(parms("VCardCompanyID"))
        Dim vCardCompanyName As String = CStr(parms("VCardCompanyName"))

        If paymentKey = 0 Then
            appendError("No payment keys selected", "row", "", "")
            Return setResponse()
        End If

        If Not canEditPayments(paymentKey.ToString) Then
            Return setResponseAccessDenied()
        End If

        Dim vCardBatchID As Long = 0

        Dim authToken = getVCardAuthToken()
        If authToken.Length = 0 Then
            Return setResponse()
        End If

        Dim url = getBaseURL() + "batches/"
        Dim contentType = "application/json"
        Dim headerString = ""
        Dim splitHeader As Boolean = False
        ' With no company ID, the header carries only AUTH. Otherwise it is
        ' "AUTH:token^COMPANY:id" with splitHeader True, the same form used by the remove and
        ' publish methods.
        If vCardCompanyID Is Nothing Then
            headerString = "AUTH:" + authToken
            splitHeader = False
        Else
            headerString = "AUTH:" + authToken + "^COMPANY:" + vCardCompanyID
            splitHeader = True
        End If

        Dim payments As New ArrayList
        Dim response As New ASObject

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
        d.AddParameter("@PaymentKey", SqlDbType.Int, 16, paymentKey, 0, 0)
        ' @CheckNumber is input/output: it goes in as the requested number and is read back after
        ' the call. A negative value means the number is already taken.
        d.AddParameter("@CheckNumber", SqlDbType.BigInt, ParameterDirection.InputOutput, 64, nextCheckNumber)
        d.ExecNonQuery("sptPaymentTempAssignNextNumber")

        If u.OverrideNull(d.Parameters("@CheckNumber").Value, 0) < 0 Then
            appendError("The check number " & nextCheckNumber & " already exists. Please select a New starting number.", "row", "", "")
            Return setResponse()
        Else
            ' The number just assigned is used up, so the stored next number moves on: a start of
            ' 1001 becomes 1002.
            nextCheckNumber = nextCheckNumber + 1
        End If

        d.RemoveParameters(False)
        d.AddParameter("@PaymentKey", paymentKey, 0, 0)
        payments = d.ExecuteArrayList(CommandType.StoredProcedure, "sptPaymentVCardGet")
        If d.Populated Then

            For Each payment As ASObject In payments
                ' The batch is resolved once, from the first row, and reused for the rest.
                ' getVCardBatch returns -1 when creation fails, which ends the request before any
                ' transaction is posted.
                If vCardBatchID = 0 Then
                    vCardBatchID = getVCardBatch(payment, vCardCompanyID, headerString, splitHeader)
                End If

                If vCardBatchID < 0 Then
                    appendError("Unable to create the transaction batch", "row", "", "")
                    Return setResponse()
                End If

                ' The row becomes the transaction body, so its batchId is dropped and enabled is
                ' forced True before serializing.
                payment.Remove("batchId")
                payment.Item("enabled") = True

                Try
                    u.logDebug("VCard - Calling CSI:")
                    u.logDebug(url & vCardBatchID.ToString & "/transactions")
                    u.logDebug(jsonSer.SerializeASObject(payment, timeFormat))

                    response = jsonSer.DeserializeObject(CStr(HTTPService.Send(url & vCardBatchID & "/transactions", jsonSer.SerializeASObject(payment, timeFormat), HTTPService.HTTPMethod.HTTP_POST, contentType, headerString, splitHeader, "", "", False, True, True, True, True, "")))

                    ' Runs only after the POST returns, so tPayment is tied to the batch only when
                    ' the service accepted the transaction. CheckNumberTemp is promoted to
                    ' CheckNumber at the same time.
                    Dim sql = "UPDATE tPayment SET VCardBatchID = " & vCardBatchID & ", CheckNumber = CheckNumberTemp, VCardCompanyID = @VCardCompanyID, VCardCompanyName = @VCardCompanyName WHERE PaymentKey = " & paymentKey

                    d.RemoveParameters(False)
                    d.AddParameter("@VCardCompanyID", IIf(vCardCompanyID Is Nothing, "", vCardCompanyID), 0, 0)
                    ' The company name is stored only when an ID was sent; a name without an ID is
                    ' stored as empty.
                    d.AddParameter("@VCardCompanyName", IIf(vCardCompanyID Is Nothing, "", If(vCardCompanyName, "")), 0, 0)
                    d.ExecNonQuery(CommandType.Text, sql, True)

                    u.logDebug("Added payment to VCard BatchID " & vCardBatchID.ToString)
                    f.LogEvent(userKey, "VCard", paymentKey, "Added", 0, "Added payment to VCard BatchID " & vCardBatchID.ToString, "", "", 0)

                Catch ex As Exception
                    u.logDebug(ex.Message)
                    u.logDebug("PaymentKey: " & paymentKey.ToString)
                    appendError(ex.Message, "check", paymentKey, "")
                    ' The first failure ends the loop. The GL account's next number is still
                    ' advanced below, because the check number was already assigned.
                    Exit For
                End Try

            Next
        End If

        ' GL company filtering applies only when RestrictToGLCompany is 1. The new number is also
        ' returned to the client as NextCheckNumber.
        If nextCheckNumber > 0 Then
            d.RemoveParameters(False)
            d.AddParameter("@GLAccountKey", glAccountKey, 0, 0)
            If u.OverrideBlank(parms("RestrictToGLCompany"), 0, "") = 1 Then
                d.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
            End If
            d.AddParameter("@NextCheckNumber", nextCheckNumber, 0, 0)
            d.ExecNonQuery("sptGLAccountUpdateNextCheck")
            data.Add("NextCheckNumber", nextCheckNumber)
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Undoes addVCardBatchTransactions for one payment. It disables the matching remote
    ''' transactions and clears its check and VCard columns. When nothing failed, it returns the
    ''' refreshed print list.
    ''' </summary>
    Public Function removeVCardBatchTransactions(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return Me.response

        Dim paymentKey As Long = u.OverrideBlank(parms("PaymentKey"), 0, "")
        Dim batchId As Long
        Dim authString As String
        Dim url As String
        Dim conType As String
        Dim seperateheader As Boolean

        Dim authToken = getVCardAuthToken()
        If authToken.Length = 0 Then
            Return setResponse()
        End If

        If paymentKey = 0 Then
            appendError("No payment keys selected", "row", "", "")
            Return setResponse()
        End If

        If Not canEditPayments(paymentKey.ToString) Then
            Return setResponseAccessDenied()
        End If

        url = getBaseURL() + "batches/"
        conType = "application/json"
        Dim payments As New ArrayList
        Dim response As New ASObject

        Try
            d.RemoveParameters(False)
            d.AddParameter("@PaymentKey", paymentKey, 0, 0)
            payments = d.ExecuteArrayList(CommandType.StoredProcedure, "sptPaymentVCardGet")
            If d.Populated Then

                For Each payment As ASObject In payments
                    batchId = CType(payment("batchID"), Long)

                    ' The header follows the company ID stored on the payment when it was added,
                    ' not a value from the request.
                    If u.OverrideNull(payment("VCardCompanyID")).Length = 0 Then
                        authString = "AUTH:" + authToken
                        seperateheader = False
                    Else
                        authString = "AUTH:" + authToken + "^COMPANY:" + CStr(payment("VCardCompanyID"))
                        seperateheader = True
                    End If

                    ' ---- Http Delete not available in IPWorks --------
                    response = jsonSer.DeserializeObject(CStr(HTTPService.Send(url & batchId & "/transactions", "", HTTPService.HTTPMethod.HTTP_GET, conType, authString, seperateheader, "", "", False, True, True, True, True, "")))

                    ' Transactions are matched on checkNumber. Each match is sent back by PUT with
                    ' enabled False instead of being deleted, and every match is disabled, not
                    ' just the first.
                    For Each obj As Object In response("array")
                        If payment("checkNumber") = obj("checkNumber") Then
                            obj("enabled") = False
                            HTTPService.Send(url & batchId & "/transactions/" & obj("id"), jsonSer.SerializeASObject(obj, timeFormat), HTTPService.HTTPMethod.HTTP_PUT, conType, authString, seperateheader, "", "", False, True, True, True, True, "")
                        End If
                    Next

                    d.RemoveParameters(False)
                    ' The columns are cleared even when no remote transaction matched.
                    Dim sql = "UPDATE tPayment SET CheckNumber = NULL, NextCheckNumber = NULL, CheckNumberTemp = NULL, VCardBatchID = NULL, VCardCompanyID = NULL, VCardCompanyName = NULL WHERE PaymentKey = " & paymentKey
                    d.ExecNonQuery(CommandType.Text, sql, True)

                    f.LogEvent(userKey, "VCard", paymentKey, "Removed", 0, "Removed payment from VCard BatchID " & batchId.ToString, "", "", 0)

                Next

            End If
        Catch ex As Exception
            appendError(ex.Message, "row", "", "")
        End Try

        ' The print list for the cash account and GL company is reloaded only when no error was
        ' appended.
        If Not errorsExist Then
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@CashAccountKey", u.OverrideBlank(parms("GLAccountKey"), 0, ""), 0, 0)
            d.AddParameter("@GLCompanyKey", u.DBValue(parms("GLCompanyKey"), 0), 0, 0)
            addTable(d.ExecuteDataTable("sptPaymentGetPrintList"), "payments", "")
        End If

        Return setResponse()


    End Function

    ''' <summary>
    ''' Publishes every open batch listed by sptPaymentGetOpenBatchIDList for the company. It then
    ''' marks the payments in each batch as published VCard payments.
    ''' </summary>
    Public Function vCardPublishBatch(request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return Me.response
        Dim batchId As Long
        Dim authToken = getVCardAuthToken()
        Dim authString As String
        Dim url As String
        Dim conType As String
        Dim seperateheader As Boolean

        If authToken.Length = 0 Then
            Return setResponse()
        End If

        url = getBaseURL() + "batches/"
        conType = "application/json"
        Dim response As New ASObject
        Dim batches As New ArrayList

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        batches = d.ExecuteArrayList(CommandType.StoredProcedure, "sptPaymentGetOpenBatchIDList")

        If d.Populated Then
            ' A populated but empty list is reported as invalid batch IDs.
            If batches.Count = 0 Then
                appendError("Invalid Batch ID(s). Unable to publish batch.", "row", "", "")
                Return setResponse()
            End If


            For Each batch As ASObject In batches
                batchId = u.OverrideNull(batch("VCardBatchID"), 0)

                If u.OverrideNull(batch("VCardCompanyID")).Length = 0 Then
                    authString = "AUTH:" + authToken
                    seperateheader = False
                Else
                    authString = "AUTH:" + authToken + "^COMPANY:" + CStr(batch("VCardCompanyID"))
                    seperateheader = True
                End If

                Try

                    response = jsonSer.DeserializeObject(CStr(HTTPService.Send(url & batchId & "/publish", "", HTTPService.HTTPMethod.HTTP_POST, conType, authString, seperateheader, "", "", False, True, True, True, True, "")))

                    ' Errors inside a normal reply are reported, but the batch is still marked
                    ' published below.
                    If response.ContainsKey("errors") Then
                        appendError(response("errors")(0)("message"), "row", "", "")
                    End If

                Catch ex As Exception

                    ' A message containing "500" ends the request at once. Batches handled earlier
                    ' stay marked published and later ones are not sent.
                    If ex.Message.Contains("500") Then
                        appendError(ex.Message, "row", "", "")
                        u.logDebug(" ---------------  CSI(VCard)  ---------------")
                        u.logDebug(ex.Message)
                        f.LogEvent(userKey, "VCard", 0, "Error", 0, ex.Message, "", "", 0)
                        Return setResponse()
                    End If

                    appendError("Batch sent, however there were errors. Please review the Batch Information from the GlobalVCard dashboard", "row", "", "")

                    ' Otherwise the message is read as JSON. If it has an errors list, the generic
                    ' warning stands and the batch is still marked published. If not, the raw
                    ' message is reported and the request ends.
                    Dim tempErrObj As ASObject = jsonSer.DeserializeObject(ex.Message)
                    If tempErrObj.ContainsKey("errors") Then
                        u.logDebug(" ---------------  CSI(VCard)  ---------------")
                        u.logDebug(tempErrObj("errors")(0)("message"))
                        f.LogEvent(userKey, "VCard", 0, "Error", 0, tempErrObj("errors")(0)("message"), "", "", 0)
                    Else
                        appendError(ex.Message, "row", "", "")
                        u.logDebug(" ---------------  CSI(VCard)  ---------------")
                        u.logDebug(ex.Message)
                        f.LogEvent(userKey, "VCard", 0, "Error", 0, ex.Message, "", "", 0)
                        Return setResponse()
                    End If

                End Try

                d.RemoveParameters(False)
                ' Every payment carrying this batch ID is flagged published and given the VCard
                ' payment type.
                d.ExecNonQuery(CommandType.Text, "UPDATE tPayment SET VCardPublished = 1, PaymentType = " & CStr(PaymentType.VCard) & " WHERE VCardBatchID = " & batchId, True)

                f.LogEvent(userKey, "VCard", 0, "Publish", 0, "Published VCard BatchID " & batchId.ToString, "", "", 0)

            Next

        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Returns the batch ID already on the payment row when it is nonzero. Otherwise it reuses an
    ''' open batch reported by sptPaymentGetOpenBatchID for the company, GL company and, if given,
    ''' VCard company. Failing that, it creates a new batch on the service. The result is -1 when
    ''' creation fails.
    ''' </summary>
    Private Function getVCardBatch(payment As ASObject, vCardCompanyID As String, headerString As String, splitHeader As Boolean) As Long

        Dim url = getBaseURL() & "batches/"
        Dim contentType = "application/json"
        Dim response As New ASObject
        Dim batchId As Long = payment("batchID")

        If batchId = 0 Then

            Dim syspref As DataRow = f.GetPreferenceRow(companyKey)

            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@GLCompanyKey", payment("GLCompanyKey"), 0, 0)

            If Not vCardCompanyID Is Nothing Then
                d.AddParameter("@VCardCompanyID", vCardCompanyID, 0, 0)
            End If

            d.ExecNonQuery("sptPaymentGetOpenBatchID")
            ' The stored procedure's return value is the open batch ID, and 0 means none exists.
            batchId = d.ReturnValue

            If batchId = 0 Then
                Try
                    response = jsonSer.DeserializeObject(CStr(HTTPService.Send(url, "", HTTPService.HTTPMethod.HTTP_POST, contentType, headerString, splitHeader, "", "", False, True, True, True, True, "")))

                    batchId = response("id")

                    Dim obj As New ASObject

                    ' A new batch is immediately updated to IN_PROCESS with the customer ID from
                    ' company preferences. "PLACEHOLDER" is used when that preference is null.
                    obj.Add("status", "IN_PROCESS")
                    obj.Add("customerId", u.OverrideNull(syspref("VCardCustomerID"), "PLACEHOLDER"))

                    HTTPService.Send(url + batchId.ToString(), jsonSer.SerializeASObject(obj, timeFormat), HTTPService.HTTPMethod.HTTP_PUT, contentType, headerString, splitHeader, "", "", False, True, True, True, True, "")

                    f.LogEvent(userKey, "VCard", 0, "Create", 0, "Created VCard BatchID " & batchId.ToString, "", "", 0)


                    Return batchId
                Catch e As Exception
                    ' Any failure of the create POST or the follow-up PUT returns -1, which the
                    ' caller reports as "Unable to create the transaction batch".
                    Return -1
                End Try
            End If
        End If

        Return batchId

    End Function

#End Region


End Class
End Namespace
