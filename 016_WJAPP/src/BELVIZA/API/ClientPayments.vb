' Handles delete, get, post and put requests for client payment receipts by overriding the APIBase
' handlers, and reports each outcome through appendError and appendSuccess. The batch handlers
' read parms("array"), reject it when it is empty or holds more than 100 items, and otherwise
' handle each item on its own, so an error reported for one item does not stop the rest. Post and
' put use addReceiptFields to turn each item into the field names of an EDI receipts import, and
' they return the new CheckKey encrypted. Delete and void decrypt the checkKey the caller sends,
' load the stored receipt, and hand it to the Receipts module. Get answers three query shapes: one
' receipt by checkKey, or a check listing for a client ID, optionally filtered by reference or
' invoice number.
Imports Microsoft.VisualBasic
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
    ''' <summary>
    ''' The companyKey and userKey read through Me are passed to every Receipts, EDI and listing
    ''' call below, so every lookup is limited to the caller's company.
    ''' </summary>
    Public Class ClientPayments : Inherits APIBase

        Public Sub New(ByVal path As String)
            ' putHandler later splits this path on "/" and checks its last segment to choose
            ' between an import and a void.
            Me.path = path
        End Sub
#Region "Delete"
        Public Overrides Sub deleteHandler()
            ' Deletes stay off unless the AllowAPIDeletes app setting converts to True; False is
            ' the fallback passed for a missing or unreadable value.
            Dim boolEnableAPIDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
            If Not boolEnableAPIDeletes Then
                responseInvalid() 'output 403 not authorized
                Exit Sub
            End If
            Dim objPayment As New WJAPP.Modules.Billing.Receipts
            Dim qs As New RemoteObjectRequest(Me.companyKey, Me.userKey)
            ' One result object is cleared and reused for each item. resultDeletes first holds the
            ' loaded receipt and then, when a header row exists, that row alone.
            Dim result As New ASObject, resultdelete As ASObject, resultDeletes As New ASObject
            Dim CheckKey As Int64
            'validate request - make sure the key exists and that the user has access
            If parms("array").Length > 100 Then
                ' A batch of more than 100 items is refused as a whole with 429, and none of its
                ' items is deleted.
                result.Clear()
                result.Add("error", responseErrors(-900, "billingpayments"))
                appendError(result)
                APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                ' An empty array gets 400 and no per-item results.
                result.Clear()
                result.Add("error", responseErrors(-901, "billingpayments"))
                appendError(result)
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Else
                For Each item In parms("array")
                    ' The checkKey arrives in the encrypted form that post and put return, and is
                    ' decrypted back to the numeric key.
                    CheckKey = APIBase.Decrypt(u.OverrideBlank(item("checkKey")))
                    ' qs is shared by the load and the delete, so its parameters are cleared
                    ' before each call to keep one call's values out of the next.
                    qs.clearParams()
                    qs.addParam("checkKey", CheckKey)
                    ' lists is passed as an empty string, the same way the single-record load in
                    ' getHandler passes it.
                    qs.addParam("lists", String.Empty)
                    resultDeletes = objPayment.loadReceiptEdit(qs)
                    ' The CheckHeader table from the load is used. When it has a row, that row
                    ' becomes a flat ASObject sent as receiptData. With no row, the whole load
                    ' result is sent instead, and the outcome is read from errorsExist and
                    ' accessDenied.
                    Dim receiptheader = CType(resultDeletes("data")("CheckHeader"), DataTable)
                    If receiptheader.Rows.Count > 0 Then
                        resultDeletes = u.getASObjectFromDataRow(receiptheader.Rows(0))
                    End If
                    result.Clear()
                    qs.clearParams()
                    ' deleteData takes the key under CheckKey, with a capital C, together with the
                    ' header data loaded above.
                    qs.addParam("CheckKey", CheckKey)
                    qs.addParam("receiptData", resultDeletes)
                    resultdelete = objPayment.deleteData(qs)


                    ' The encrypted key is echoed back exactly as it was sent, so the caller can
                    ' match each outcome to its request item.
                    result.Add("checkKey", item("checkKey"))
                    'validate returned results
                    If objPayment.errorsExist Then
                        ' Errors from deleteData are formatted with the "company" context and not
                        ' with "billingpayments".
                        result.Add("error", responseErrors(resultdelete, "company"))
                        appendError(result)
                    Else
                        ' Access denied is reported as a warning rather than an error, but it
                        ' still goes through appendError, so it never counts as a success.
                        If objPayment.accessDenied Then
                            result.Add("warning", "There was a problem deleting this key. Either you do not have access or the key does not exist")
                            appendError(result)
                        Else
                            appendSuccess(result)
                        End If
                    End If
                Next
            End If

        End Sub
#End Region
#Region "get"
        ''' <summary>
        ''' The branches are tried in order, so checkKey wins over clientID. For example,
        ''' ?clientID=A&amp;invoiceNumber=7 takes the filtered listing, and ?clientID=A alone takes
        ''' the plain listing. A query with none of these keys adds nothing to data.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim qsReturn As New ASObject
            Dim checkKey As Int64 = 0
            Dim objPayment As New WJAPP.Modules.Billing.Receipts
            Dim qs As New RemoteObjectRequest(Me.companyKey, Me.userKey)
            Dim qsParams As New ASObject


            ' Any exception in any branch is turned into a 500 response whose message carries the
            ' exception text.
            Try
                'resolve any key values
                If request.QueryString.HasKeys() Then
                    'check for a CheckKey reference - returns a single record
                    If u.OverrideBlank(request.QueryString("checkKey")).Length > 0 Then
                        ' The checkKey value is decrypted into the numeric key that
                        ' loadReceiptEdit expects.
                        checkKey = APIBase.Decrypt(request.QueryString("checkKey"))

                        qs.clearParams()
                        qs.addParam("checkKey", checkKey)
                        qs.addParam("lists", String.Empty)
                        qsReturn = objPayment.loadReceiptEdit(qs)
                        ' When access is denied, error -905 is appended and the handler exits
                        ' before any receipt data is added.
                        If objPayment.accessDenied Then
                            qsReturn.Clear()
                            qsReturn.Add("error", responseErrors(-905, "billingpayments"))
                            appendError(qsReturn)
                            Exit Sub
                        End If

                        ' The data node of the load result holds the CheckHeader and Invoices
                        ' tables that generateReceiptResponse reads.
                        data.Add("receipts", generateReceiptResponse(qsReturn("data")))
                    ElseIf (u.OverrideBlank(request.QueryString("clientID")).Length > 0 And (u.OverrideBlank(request.QueryString("referenceNumber")).Length > 0 Or u.OverrideBlank(request.QueryString("invoiceNumber")).Length > 0)) Then

                        ' The public client ID is resolved to an internal CompanyKey by finding
                        ' the tCompany row that belongs to the caller's company and has that
                        ' CustomerID. The ID itself is passed as a parameter.
                        Dim sqlccTest As String = "SELECT * from tCompany (nolock) WHERE OwnerCompanyKey = " & companyKey & " AND CustomerID = @CustomerID"
                        d.RemoveParameters()
                        d.AddParameter("@CustomerID", u.OverrideBlank(request.QueryString("clientID")))

                        Dim drccTest As DataRow = d.ExecuteDataRow(CommandType.Text, sqlccTest)
                        ' An unknown client ID leaves clientKey at 0, and the listing procedure
                        ' still runs with that 0.
                        Dim clientKey As Int64 = 0
                        If Not IsNothing(drccTest) Then
                            clientKey = drccTest("CompanyKey")

                        End If
                        ' d is shared between the lookup and the procedure call, so the lookup's
                        ' @CustomerID parameter is removed first.
                        d.RemoveParameters()
                        d.AddParameter("CompanyKey", companyKey)
                        d.AddParameter("ClientKey", clientKey)
                        ' Both filters are always passed, and the one the caller left out is sent
                        ' in its OverrideBlank form.
                        d.AddParameter("ReferenceNumber", u.OverrideBlank(request.QueryString("referenceNumber")))
                        d.AddParameter("InvoiceNumber", u.OverrideBlank(request.QueryString("invoiceNumber")))

                        ' The returned rows are turned into an array and placed under "checks".
                        Dim dt As DataTable = d.ExecuteDataTable("sptCheckGetClientDetailListing")
                        data.Add("checks", getArrayListFromDataTable(dt))
                    ElseIf u.OverrideBlank(request.QueryString("clientID")).Length > 0 Then

                        ' This is the same client lookup as in the filtered branch above, used
                        ' here when neither a reference number nor an invoice number was given.
                        Dim sqlccTest As String = "SELECT * from tCompany (nolock) WHERE OwnerCompanyKey = " & companyKey & " AND CustomerID = @CustomerID"
                        d.RemoveParameters()
                        d.AddParameter("@CustomerID", u.OverrideBlank(request.QueryString("clientID")))

                        Dim drccTest As DataRow = d.ExecuteDataRow(CommandType.Text, sqlccTest)
                        Dim clientKey As Int64 = 0
                        If Not IsNothing(drccTest) Then
                            clientKey = drccTest("CompanyKey")

                        End If
                        d.RemoveParameters()
                        d.AddParameter("CompanyKey", companyKey)
                        ' Unlike the filtered detail listing, this listing also receives the
                        ' caller's UserKey.
                        d.AddParameter("UserKey", userKey)
                        d.AddParameter("ClientKey", clientKey)

                        Dim dt As DataTable = d.ExecuteDataTable("sptCheckGetClientListing")
                        data.Add("checks", getArrayListFromDataTable(dt))
                    End If
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, "", 500)
            End Try
        End Sub
#End Region
#Region "post"
        Public Overrides Sub postHandler()
            log("Inside Post Handler", context.Request.HttpMethod)
            ' One receipts importer is created per request and used for every item in the batch.
            Dim objEDI As New Framework.EDI(Framework.EDI.ImportType.Receipts, Me.companyKey, Me.userKey)
            Dim result As New ASObject
            Dim importResult As New ASObject
            Dim objFields As New ASObject
            Dim checkKey As Int64 = 0
            If parms("array").Length > 100 Then
                result.Clear()
                result.Add("error", responseErrors(-900, "receiptheader"))
                appendError(result)
                APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                result.Clear()
                result.Add("error", responseErrors(-901, "receiptheader"))
                appendError(result)
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Else
                For Each item In parms("array")
                    ' A fresh result and field set are made for each item, so no values carry over
                    ' from one item to the next.
                    result = New ASObject
                    objFields = New ASObject
                    ' The item's fields are copied into the import's field names before
                    ' processing.
                    addReceiptFields(objFields, item)
                    objEDI.parentChildMode = True
                    ' ProcessData returns either an "errors" array or the key of the saved receipt
                    ' under "CheckKey".
                    importResult = objEDI.ProcessData(objFields, False)
                    If importResult.ContainsKey("errors") Then
                        ' gridKey is set only when the item supplies one, before the error is
                        ' appended.
                        If u.OverrideBlank(item("gridKey")).Length > 0 Then
                            gridKey = item("gridKey")
                        End If
                        ' The errorType of the first error picks the context for responseErrors.
                        ' When it is Nothing or empty, "receiptheader" is used; for example, a
                        ' first error whose errorType is "x" is formatted with context "x".
                        If IsNothing(importResult("errors")(0)("errorType")) Then

                            result.Add("error", responseErrors(importResult, "receiptheader"))
                        Else
                            If importResult("errors")(0)("errorType") <> String.Empty Then
                                result.Add("error", responseErrors(importResult, importResult("errors")(0)("errorType")))
                            Else
                                result.Add("error", responseErrors(importResult, "receiptheader"))
                            End If
                        End If
                        appendError(result)

                    Else
                        ' Only a positive key is returned, and it is returned encrypted. The
                        ' original item is echoed under "data" either way.
                        checkKey = CType(importResult("CheckKey"), Int64)
                        If checkKey > 0 Then result.Add("checkKey", APIBase.Encrypt(checkKey))
                        result.Add("data", item)
                        appendSuccess(result)

                    End If
                Next
            End If
        End Sub
#End Region
#Region "put"
        ''' <summary>
        ''' Put works like post, except that a path ending in "void" voids the listed receipts
        ''' instead of importing them.
        ''' </summary>
        Public Overrides Sub putHandler()
            log("Inside put Handler", context.Request.HttpMethod)
            Dim objEDI As New Framework.EDI(Framework.EDI.ImportType.Receipts, Me.companyKey, Me.userKey)
            Dim result As New ASObject
            Dim importResult As New ASObject
            Dim objFields As New ASObject
            Dim checkKey As Int64 = 0
            If parms("array").Length > 100 Then
                result.Clear()
                result.Add("error", responseErrors(-900, "receiptheader"))
                appendError(result)
                APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                result.Clear()
                result.Add("error", responseErrors(-901, "receiptheader"))
                appendError(result)
                APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Else
                ' For example, a path of "api/clientpayments/Void" ends in "Void", which matches
                ' after lowercasing and goes to voidPayments. A path with a trailing slash ends in
                ' an empty segment and falls through to the import.
                Dim urlSplits() As String = u.OverrideBlank(path).Split("/")
                If urlSplits(urlSplits.Length - 1).ToString.ToLower = "void" Then
                    ' voidPayments appends its own outcome for each item, so its returned object
                    ' is not needed here.
                    voidPayments(parms)
                Else

                    For Each item In parms("array")
                        result = New ASObject
                        objFields = New ASObject
                        addReceiptFields(objFields, item)
                        objEDI.parentChildMode = True
                        importResult = objEDI.ProcessData(objFields, False)
                        If importResult.ContainsKey("errors") Then
                            ' The error for an import item is built in its own object, separate
                            ' from the result object used for successes.
                            Dim resultError As New ASObject
                            If u.OverrideBlank(item("gridKey")).Length > 0 Then
                                gridKey = item("gridKey")
                            End If
                            ' The context is chosen from the first error's errorType in the same
                            ' way as in postHandler.
                            If IsNothing(importResult("errors")(0)("errorType")) Then
                                resultError.Add("error", responseErrors(importResult, "receiptheader"))
                            Else
                                If importResult("errors")(0)("errorType") <> String.Empty Then
                                    resultError.Add("error", responseErrors(importResult, importResult("errors")(0)("errorType")))
                                Else
                                    resultError.Add("error", responseErrors(importResult, "receiptheader"))
                                End If
                            End If

                            appendError(resultError)
                        Else
                            ' On success, the saved key is returned encrypted when it is positive,
                            ' together with the submitted item.
                            checkKey = CType(importResult("CheckKey"), Int64)
                            If checkKey > 0 Then result.Add("checkKey", APIBase.Encrypt(checkKey))
                            result.Add("data", item)
                            appendSuccess(result)

                        End If
                    Next
                End If
            End If

        End Sub
#End Region
#Region "private"
        ''' <summary>
        ''' Maps the camelCase names used by the API onto the column names of the receipts import.
        ''' Most import fields are fed twice, first from a readable ID name and then from a key
        ''' name, with True passed on the second call. What that flag changes is decided by
        ''' addField.
        ''' </summary>
        Private Sub addReceiptFields(ByVal dest As ASObject, ByVal src As ASObject)
            ' isImport is copied from the instance onto every header built here.
            dest("isImport") = Me.isImport
            Dim detailArray As New ArrayList
            Dim objDetail As New ASObject
            addField(dest, src, "ClientKey", "clientID")
            addField(dest, src, "ClientKey", "clientKey", True)
            addField(dest, src, "GLCompanyKey", "glCompany")
            addField(dest, src, "GLCompanyKey", "glCompanyKey", True)
            addField(dest, src, "CheckAmount", "checkAmount")
            addField(dest, src, "ReferenceNumber", "referenceNumber")
            addField(dest, src, "CheckMethodKey", "paymentMethod")
            addField(dest, src, "CheckMethodKey", "paymentMethodKey", True)
            addField(dest, src, "PostingDate", "postingDate")
            addField(dest, src, "CheckDate", "checkDate")
            addField(dest, src, "DepositID", "depositID")
            addField(dest, src, "OpeningTransaction", "openingTransaction")
            addField(dest, src, "CashAccountKey", "cashAccountNumber")
            addField(dest, src, "CashAccountKey", "cashAccountKey", True)
            addField(dest, src, "PrepayAccountKey", "prepayAccountNumber")
            addField(dest, src, "PrepayAccountKey", "prepayAccountKey", True)
            addField(dest, src, "Description", "description")
            addField(dest, src, "PostOnSave", "posted")
            addField(dest, src, "CurrencyID", "currencyID")
            addField(dest, src, "ExchangeRate", "exchangeRate")
            addField(dest, src, "ClassKey", "classID")
            ' Details are added only when the "details" key exists and its value is not Nothing.
            ' Otherwise the header goes to the import with no "details" entry.
            If src.ContainsKey("details") Then
                Dim detailCount As Integer = 0
                If Not (src("details") Is Nothing) Then
                    For Each detail As ASObject In src("details")
                        ' The parent's importMap is copied onto each detail before its fields are
                        ' mapped, so detail mapping sees the same map as the header.
                        If src.ContainsKey("importMap") Then
                            detail("importMap") = src("importMap")
                        End If
                        objDetail = New ASObject
                        detailCount -= 1
                        addField(objDetail, detail, "InvoiceKey", "invoiceNumber")
                        addField(objDetail, detail, "InvoiceKey", "invoiceKey", True)
                        addField(objDetail, detail, "GLAccountKey", "glAccount")
                        addField(objDetail, detail, "GLAccountKey", "glAccountKey", True)
                        addField(objDetail, detail, "Description", "description")
                        addField(objDetail, detail, "SalesTaxKey", "salesTaxID")
                        addField(objDetail, detail, "SalesTaxKey", "salesTaxKey", True)
                        addField(objDetail, detail, "DepartmentKey", "department")
                        addField(objDetail, detail, "DepartmentKey", "departmentKey", True)
                        addField(objDetail, detail, "Amount", "amount")
                        addField(objDetail, detail, "OfficeKey", "office")
                        addField(objDetail, detail, "OfficeKey", "officeKey", True)
                        addField(objDetail, detail, "TargetGLCompanyKey", "targetGLCompany")
                        addField(objDetail, detail, "TargetGLCompanyKey", "targetGLCompanyKey", True)
                        ' ChildGridKey is carried through so that each detail line keeps the
                        ' caller's own identifier.
                        addField(objDetail, detail, "ChildGridKey", "childGridKey")

                        detailArray.Add(objDetail)
                    Next
                    ' The details are stored as a plain array, in the order they were received.
                    dest.Add("details", detailArray.ToArray())
                End If
            End If

        End Sub
        ''' <summary>
        ''' Flattens the CheckHeader rows into a single ASObject, encrypts the two keys, and
        ''' attaches the Invoices table unchanged under "invoices".
        ''' </summary>
        Private Function generateReceiptResponse(ByVal ReceiptInfo As ASObject) As ASObject
            Dim result As New ASObject
            Dim resultArray As New ArrayList
            Dim invoices As New ASObject
            Dim CheckHeaderTable As DataTable

            CheckHeaderTable = CType(ReceiptInfo("CheckHeader"), DataTable)
            For Each row As DataRow In CheckHeaderTable.Rows
                ' The keys are converted to strings before encryption, so callers get values in
                ' the same encrypted form that delete and void accept.
                result.Add("CheckKey", APIBase.Encrypt(CType(row("CheckKey"), String)))
                result.Add("ClientKey", APIBase.Encrypt(CType(row("ClientKey"), String)))
                result.Add("CheckAmount", u.OverrideBlank(row("CheckAmount"), 0.0, "", 2))
                result.Add("CheckDate", u.OverrideBlank(row("CheckDate")))
                result.Add("PostingDate", u.OverrideBlank(row("PostingDate")))
                result.Add("ReferenceNumber", u.OverrideBlank(row("ReferenceNumber")))
                result.Add("Posted", u.OverrideBlank(row("Posted")))
                result.Add("Description", u.OverrideBlank(row("Description")))
                result.Add("Downloaded", u.OverrideBlank(row("Downloaded")))
                result.Add("CardHolderName", u.OverrideBlank(row("CardHolderName")))
                result.Add("Address1", row("Address1"))
                result.Add("Address2", row("Address2"))
                result.Add("Address3", row("Address3"))
                result.Add("City", row("City"))
                result.Add("State", row("State"))
                result.Add("PostalCode", row("PostalCode"))
                result.Add("Comment", row("Comment"))
                ' The stored card number is decrypted and then masked, so the full number never
                ' goes into the response.
                result.Add("CCNumber", u.maskCCData(u.Decrypt(u.OverrideBlank(row("CCNumber")), True)))
                result.Add("ExpMonth", row("ExpMonth"))
                result.Add("ExpYear", row("ExpYear"))
                ' CVV is always returned as an empty string, whatever is stored.
                result.Add("CVV", String.Empty)
                result.Add("AuthCode", row("AuthCode"))
                result.Add("OpeningTransaction", row("OpeningTransaction"))
                result.Add("CurrencyID", row("CurrencyID"))
                result.Add("ClientID", row("ClientID"))
                result.Add("CustomerID", row("CustomerID"))
                result.Add("CompanyName", row("CompanyName"))
                result.Add("DefaultSalesAccountKey", row("DefaultSalesAccountKey"))
                result.Add("DefaultSalesNumber", row("DefaultSalesNumber"))
                result.Add("DefaultSalesName", row("DefaultSalesName"))
                result.Add("CashAccountNumber", row("CashAccountNumber"))
                result.Add("CashAccountName", row("CashAccountName"))
                result.Add("PrepayAccountNumber", row("PrepayAccountNumber"))
                result.Add("PrepayAccountName", row("PrepayAccountName"))
                result.Add("ClassID", row("ClassID"))
                result.Add("ClassName", row("ClassName"))
                result.Add("DepositID", row("DepositID"))
                result.Add("CCProcessor", row("CCProcessor"))
                result.Add("Phone1", row("Phone1"))
                result.Add("Email", row("Email"))
                result.Add("BCountry", row("BCountry"))
                result.Add("Cleared", row("Cleared"))
                result.Add("GLCompanyID", row("GLCompanyID"))
                result.Add("GLCompanyName", row("GLCompanyName"))
                result.Add("ParentRecurringTranKey", row("ParentRecurringTranKey"))
                result.Add("RateHistory", row("RateHistory"))
                result.Add("CheckMethod", row("CheckMethod"))
            Next
            ' Invoices is added once, after the header loop, straight from the load result.
            result.Add("invoices", ReceiptInfo("Invoices"))
            Return result
        End Function
        ''' <summary>
        ''' Voids each item in the batch. The stored ReferenceNumber and ClientID are read from
        ''' sptCheckGetDetail and passed with the key to Void. A checkKey with no detail row is
        ''' reported as a warning for that item and the rest of the batch continues.
        ''' </summary>
        Private Function voidPayments(parms As ASObject) As ASObject
            ' Implementation for voiding payments
            Dim objReceipt As New WJAPP.Modules.Billing.Receipts
            ' qs is reused for each Void call, and its parameters are cleared before each one.
            Dim qs As New RemoteObjectRequest(Me.companyKey, Me.userKey)
            Dim result As New ASObject
            Dim CheckKey As Int64
            For Each item In parms("array")
                result = New ASObject
                ' A blank checkKey passes through OverrideBlank before it is decrypted.
                CheckKey = APIBase.Decrypt(u.OverrideBlank(item("checkKey")))
                ' d is shared with other queries, so its parameters are removed before @CheckKey
                ' is added.
                d.RemoveParameters()
                d.AddParameter("@CheckKey", CheckKey)
                ' Only the first table of the dataset is read.
                Dim ds As DataSet = d.ExecuteDataset("sptCheckGetDetail")
                Dim dt As DataTable = ds.Tables(0)
                If dt.Rows.Count = 0 Then
                    result.Add("warning", "There was a problem voiding this key. Either you do not have access or the key does not exist")
                    appendError(result)
                    Continue For
                End If
                Dim dr As DataRow = dt.Rows(0)
                Dim referencenumber As String = u.OverrideBlank(dr("ReferenceNumber"), String.Empty)
                Dim ClientId As String = u.OverrideBlank(dr("ClientID"), String.Empty)
                Dim receipt As New ASObject

                ' Void receives the decrypted numeric key, not the encrypted one the caller sent.
                receipt.Add("CheckKey", CheckKey)
                receipt.Add("ReferenceNumber", referencenumber)
                receipt.Add("ClientID", ClientId)
                qs.clearParams()
                qs.addParam("receipt", receipt)
                Dim resultdelete As ASObject = objReceipt.Void(qs)
                ' Errors are formatted with the "Check" context. Access denied is reported as a
                ' warning, in the same way as in deleteHandler.
                If objReceipt.errorsExist Then
                    result.Add("error", responseErrors(resultdelete, "Check"))
                    appendError(result)
                Else
                    If objReceipt.accessDenied Then
                        result.Add("warning", "There was a problem voiding this key. Either you do not have access or the key does not exist")
                        appendError(result)
                    Else
                        appendSuccess(result)
                    End If
                End If
            Next
            ' Only the last item's result object is returned; the outcome of each item has already
            ' been appended.
            Return result
        End Function

#End Region
    End Class
End Namespace
