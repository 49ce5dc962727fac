' Exposes receipts (checks) as a batch web API, with one handler each for GET, POST, PUT and
' DELETE. Every handler except GET reads its items from parms("array"), rejects an empty batch or
' one over 100 items, and reports each item separately through appendSuccess or appendError, so
' one failing item does not stop the rest. Keys cross the API boundary encrypted: incoming
' checkKey values are passed through Decrypt to get a Long, and outgoing receipt and client keys
' are passed through Encrypt. POST and PUT both build an import object with addReceiptFields and
' hand it to the EDI receipts importer. GET reads either through Billing.Receipts or by direct
' queries, and a PUT whose path ends in "void" is routed to voidPayments.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.API
Public Class Receipts
    Inherits APIBase

    ''' <summary>
    ''' Stores the request path on the base class; putHandler later splits it to check whether the
    ''' last segment is "void".
    ''' </summary>
    Sub New(ByVal path As String)
        MyBase.path = path
    End Sub

    ''' <summary>
    ''' Each item is first loaded in edit form so that its header row can be passed to deleteData
    ''' along with the key. One result entry is appended per item.
    ''' </summary>
    Public Overrides Sub deleteHandler()

        ' The call is given False as the fallback value for this setting, so a DELETE is turned
        ' away unless AllowAPIDeletes is configured to a true value.
        Dim allowDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

        If Not allowDeletes Then
            ' When deletes are disabled, the handler answers as an invalid request and returns
            ' before any item is read.
            responseInvalid()
            Exit Sub
        End If

        Dim bcO As New WJAPP.Modules.Billing.Receipts
        Dim rmp As GALTEVIO.Framework.RemoteObjectRequest
        Dim modelP As New com.TheSilentGroup.Fluorine.ASObject
        Dim deleteP As com.TheSilentGroup.Fluorine.ASObject
        Dim i As Long

        Dim receiptData As New com.TheSilentGroup.Fluorine.ASObject

        ' A single request object is reused for every load and delete. clearParams runs before
        ' each call so that each call sees only the values added for the current item.
        rmp = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

        ' A batch of 101 items is refused with code -900 and TOO_MANY_REQUESTS, while 100 items
        ' are accepted. An empty batch gets -901 and BAD_REQUEST. In both cases nothing is
        ' deleted.
        If parms("array").Length > 100 Then
            modelP.Clear()
            modelP.Add("error", responseErrors(-900, "billingpayments"))
            appendError(modelP)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            modelP.Clear()
            modelP.Add("error", responseErrors(-901, "billingpayments"))
            appendError(modelP)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        For Each a As Object In parms("array")

            ' The client sends back the encrypted key that GET or POST returned as receiptKey; it
            ' is decrypted here into the numeric CheckKey.
            i = Decrypt(u.OverrideBlank(a("checkKey")))

            rmp.clearParams()
            rmp.addParam("checkKey", i)
            rmp.addParam("lists", String.Empty)
            ' The load is done only to obtain the CheckHeader table. The lists parameter is passed
            ' as an empty string.
            receiptData = bcO.loadReceiptEdit(rmp)
            Dim headerData As DataTable = receiptData("data")("CheckHeader")

            ' If the header table has no rows, receiptData stays as the full load result rather
            ' than a single header row. The delete still runs, and its outcome is then judged by
            ' errorsExist and accessDenied.
            If headerData.Rows.Count > 0 Then
                receiptData = u.getASObjectFromDataRow(headerData.Rows(0), False)
            End If

            modelP.Clear()

            rmp.clearParams()
            rmp.addParam("CheckKey", i)
            rmp.addParam("receiptData", receiptData)
            deleteP = bcO.deleteData(rmp)

            ' The companyKey is echoed as the client sent it, so the caller can match this entry
            ' to the item it sent.
            modelP.Add("companyKey", a("companyKey"))

            ' errorsExist is tested before accessDenied, so an item with both flags set is
            ' reported as an error. An item with neither flag set counts as a success.
            If bcO.errorsExist Then
                modelP.Add("error", responseErrors(deleteP, "company", StatusCodes.BAD_REQUEST))
                appendError(modelP)
            ElseIf bcO.accessDenied Then
                modelP.Add("warning", "There was a problem deleting this key. Either you do not have access or the key does not exist")
                appendError(modelP)
            Else
                appendSuccess(modelP)
            End If
        Next

    End Sub

    ''' <summary>
    ''' The response shape depends on the query string. A receiptKey parameter returns one full
    ''' receipt, two exact filter combinations go to stored procedures, and any other filter set
    ''' goes to a query built here. The renames map is used only by the listing branches.
    ''' </summary>
    Public Overrides Sub getHandler()

        Dim resp As New com.TheSilentGroup.Fluorine.ASObject
        Dim bc As New WJAPP.Modules.Billing.Receipts
        Dim receiptKey As Long = 0
        Dim rm As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim receiptData As New com.TheSilentGroup.Fluorine.ASObject
        Dim renames As New com.TheSilentGroup.Fluorine.ASObject

        '<displayKey, dbFieldKey>
        renames.Add("CheckKey", "ReceiptKey")

        Try
            ' With no query string at all, nothing is added to data and no error is appended.
            If request.QueryString.HasKeys Then
                ' Began first param as receiptKey. Otherwise additional params indicate filters.
                ' Cannot mix and match.
                If u.OverrideBlank(request.QueryString("receiptKey")).Length > 0 Then
                    ' When receiptKey is present it takes precedence, and every other filter in
                    ' the query string is ignored.
                    receiptKey = Decrypt(request.QueryString("receiptKey"))
                    rm.clearParams()
                    rm.addParam("checkKey", receiptKey)
                    rm.addParam("lists", String.Empty)
                    resp = bc.loadReceiptEdit(rm)

                    ' If access is denied, the loaded result is cleared and replaced with error
                    ' -905, and the handler returns without adding receipts.
                    If bc.accessDenied Then
                        resp.Clear()
                        resp.Add("error", responseErrors(-905, "billingpayments"))
                        appendError(resp)
                        Exit Sub
                    Else
                        data.Add("receipts", generateReceiptResponse(resp("data")))
                    End If
                Else
                    ' Find any filter criteria
                    Dim strClientID As String = u.OverrideBlank(request.QueryString("clientID"), String.Empty)
                    Dim strDepositID As String = u.OverrideBlank(request.QueryString("depositID"), String.Empty)
                    Dim strReferenceNumber As String = u.OverrideBlank(request.QueryString("referenceNumber"), String.Empty)
                    Dim strReceiptDate As String = u.OverrideBlank(request.QueryString("receiptDate"), String.Empty)
                    Dim strInvoiceNumber As String = u.OverrideBlank(request.QueryString("invoiceNumber"), String.Empty)

                    ' This branch is taken only for the exact combination of clientID,
                    ' referenceNumber and invoiceNumber with no depositID or receiptDate. For
                    ' example, clientID=C1&referenceNumber=R9&invoiceNumber=1001 lands here, but
                    ' adding receiptDate sends the request to the query-built branch.
                    If strClientID.Length > 0 And strReferenceNumber.Length > 0 And strInvoiceNumber.Length > 0 And strDepositID.Length = 0 And strReceiptDate.Length = 0 Then
                        ' The client's CustomerID is resolved to its CompanyKey, limited to
                        ' clients owned by the caller's company. CustomerID itself is bound as a
                        ' parameter.
                        Dim clientSQL As String = "SELECT * from tCompany (nolock) WHERE OwnerCompanyKey = " & companyKey & " AND CustomerID = @CustomerID"
                        d.RemoveParameters()
                        d.AddParameter("@CustomerID", u.OverrideBlank(request.QueryString("clientID")))
                        Dim clientDR As DataRow = d.ExecuteDataRow(CommandType.Text, clientSQL)
                        Dim _clientKey As Long = 0
                        ' When no client matches, the key stays 0 and is still passed to the
                        ' procedure.
                        If Not IsNothing(clientDR) Then
                            _clientKey = clientDR("CompanyKey")
                        End If

                        d.RemoveParameters()
                        d.AddParameter("CompanyKey", companyKey)
                        d.AddParameter("ClientKey", _clientKey)
                        d.AddParameter("ReferenceNumber", u.OverrideBlank(request.QueryString("referenceNumber")))
                        d.AddParameter("InvoiceNumber", u.OverrideBlank(request.QueryString("invoiceNumber")))

                        Dim _dt As DataTable = d.ExecuteDataTable("sptCheckGetClientDetailListing")
                        data.Add("receipts", getArrayListFromDataTable(_dt, Nothing, renames))

                    ElseIf strClientID.Length > 0 And strReferenceNumber.Length = 0 And strInvoiceNumber.Length = 0 And strDepositID.Length = 0 And strReceiptDate.Length = 0 Then
                        'If Reciept# is only clientid 7152
                        Dim clientSQL As String = "SELECT * from tCompany (nolock) WHERE OwnerCompanyKey = " & companyKey & " AND CustomerID = @CustomerID"
                        d.RemoveParameters()
                        d.AddParameter("@CustomerID", u.OverrideBlank(request.QueryString("clientID")))
                        Dim clientDR As DataRow = d.ExecuteDataRow(CommandType.Text, clientSQL)
                        Dim _clientKey As Long = 0
                        If Not IsNothing(clientDR) Then
                            _clientKey = clientDR("CompanyKey")
                        End If

                        ' Unlike the detail listing, this procedure also receives the caller's
                        ' UserKey. It receives no reference or invoice filters, since this branch
                        ' is taken only when clientID is the sole filter.
                        d.RemoveParameters()
                        d.AddParameter("CompanyKey", companyKey)
                        d.AddParameter("UserKey", userKey)
                        d.AddParameter("ClientKey", _clientKey)

                        Dim _dt As DataTable = d.ExecuteDataTable("sptCheckGetClientListing")
                        data.Add("receipts", getArrayListFromDataTable(_dt, Nothing, renames))
                    Else
                        ' This branch covers every other mix of filters, including none of them,
                        ' so a bare depositID or clientID with receiptDate ends up here. Rows come
                        ' from tCheckAppl, so a check applied to three invoices yields three rows.
                        ' Because the join to tDeposit is an inner join, only checks with a
                        ' matching deposit are returned.
                        Dim sql As String = "SELECT "
                        sql &= vbTab & "i.InvoiceKey "
                        sql &= ",i.InvoiceNumber "
                        sql &= ",c.ReferenceNumber "
                        sql &= ",c.CheckKey "
                        sql &= ",c.ClientKey "
                        sql &= ",c.CompanyKey "
                        sql &= ",c.CheckDate as ReceiptDate "
                        sql &= ",d.DepositID "
                        sql &= ",co.CompanyName "
                        sql &= " ,co.CustomerID "
                        sql &= " from "
                        sql &= " tCheckAppl ca(NOLOCK) "
                        sql &= " INNER Join tCheck c (NOLOCK) ON c.CheckKey = ca.CheckKey"
                        sql &= " Left Join tInvoice i (NOLOCK) ON ca.InvoiceKey = i.InvoiceKey"
                        sql &= " Left Join tCompany co (NOLOCK) on c.ClientKey = co.CompanyKey"
                        sql &= " Join tDeposit d (NOLOCK) on c.DepositKey = d.DepositKey"
                        sql &= " WHERE c.CompanyKey = " & companyKey.ToString & " "

                        ' Each filter appends its SQL condition and its matching parameter
                        ' together, keeping the two in step. For example, depositID=D1 alone
                        ' produces the condition "c.CompanyKey = n AND d.DepositID = @DepositID"
                        ' with one parameter.
                        d.RemoveParameters()
                        If strClientID.Length > 0 Then
                            sql &= " AND co.CustomerID = @ClientID "
                            d.AddParameter("@ClientID", strClientID)
                        End If
                        If strDepositID.Length > 0 Then
                            sql &= " AND d.DepositID = @DepositID "
                            d.AddParameter("@DepositID", strDepositID)
                        End If
                        If strReferenceNumber.Length > 0 Then
                            sql &= " AND c.ReferenceNumber =  @ReferenceNumber "
                            d.AddParameter("@ReferenceNumber", strReferenceNumber)
                        End If
                        ' The receipt date is bound as the raw query-string text and compared for
                        ' equality with CheckDate.
                        If strReceiptDate.Length > 0 Then
                            sql &= " AND c.CheckDate = @ReceiptDate "
                            d.AddParameter("@ReceiptDate", strReceiptDate)
                        End If
                        If strInvoiceNumber.Length > 0 Then
                            sql &= " AND i.InvoiceNumber = @InvoiceNumber "
                            d.AddParameter("@InvoiceNumber", strInvoiceNumber)
                        End If

                        Dim _dt As DataTable = d.ExecuteDataTable(CommandType.Text, sql)
                        data.Add("receipts", getArrayListFromDataTable(_dt, Nothing, renames))
                    End If
                End If
            End If
        Catch ex As Exception
            ' Any exception in the handler becomes a single error entry carrying the exception
            ' message.
            appendError("Unknown error: " & ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' The handler creates receipts through the EDI importer, one item at a time. It applies the
    ''' same batch limits as DELETE, using the resource name "receiptheader".
    ''' </summary>
    Public Overrides Sub postHandler()

        log("Inside Post Handler", context.Request.HttpMethod, False)

        Dim recImport As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Receipts, companyKey, userKey)
        Dim modelP As New com.TheSilentGroup.Fluorine.ASObject
        Dim dataP As New com.TheSilentGroup.Fluorine.ASObject
        Dim response As New com.TheSilentGroup.Fluorine.ASObject()
        Dim key As Long = 0

        If parms("array").Length > 100 Then
            modelP.Clear()
            modelP.Add("error", responseErrors(-900, "receiptheader"))
            appendError(modelP)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            modelP.Clear()
            modelP.Add("error", responseErrors(-901, "receiptheader"))
            appendError(modelP)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        For Each r As Object In parms("array")

            ' Fresh objects are created for each item so that fields from one receipt cannot leak
            ' into the next.
            modelP = New com.TheSilentGroup.Fluorine.ASObject
            dataP = New com.TheSilentGroup.Fluorine.ASObject

            addReceiptFields(dataP, r)
            ' The importer is told to treat the header as parent and its detail rows as
            ' "invoices". addReceiptFields puts those detail rows under the "details" key.
            recImport.parentChildMode = True
            recImport.DetailObjectName = "invoices"
            ' POST passes False as the second argument to ProcessData, whereas PUT passes True for
            ' the same data.
            response = recImport.ProcessData(dataP, False)

            ' The item's gridKey, when present, is copied to the base gridKey before the error is
            ' built, letting the caller tie the error to its own row.
            If response.ContainsKey("errors") Then
                If u.OverrideBlank(r("gridKey")).Length > 0 Then
                    gridKey = r("gridKey")
                End If
                ' The first error's errorType selects the resource name passed to responseErrors.
                ' When errorType is Nothing or empty, "receiptheader" is used instead; an
                ' errorType of "invoice" would be passed through as is.
                If IsNothing(response("errors")(0)("errorType")) Then
                    modelP.Add("error", responseErrors(response, "receiptheader", StatusCodes.BAD_REQUEST))
                ElseIf response("errors")(0)("errorType") <> String.Empty Then
                    modelP.Add("error", responseErrors(response, response("errors")(0)("errorType"), StatusCodes.BAD_REQUEST))
                Else
                    modelP.Add("error", responseErrors(response, "receiptheader", StatusCodes.BAD_REQUEST))
                End If
                appendError(modelP)
            Else
                ' Only a positive CheckKey is encrypted and returned as receiptKey. The submitted
                ' item is echoed back as data either way.
                key = response("CheckKey")
                If key > 0 Then
                    modelP.Add("receiptKey", Encrypt(key))
                End If
                modelP.Add("data", r)
                appendSuccess(modelP)
            End If
        Next

    End Sub

    ''' <summary>
    ''' PUT updates receipts through the same importer as POST, or voids them when the path ends in
    ''' "void".
    ''' </summary>
    Public Overrides Sub putHandler()

        log("Inside put Handler", context.Request.HttpMethod, False)
        Dim recImport As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Receipts, companyKey, userKey)
        Dim modelP As New com.TheSilentGroup.Fluorine.ASObject
        Dim dataP As New com.TheSilentGroup.Fluorine.ASObject
        Dim response As New com.TheSilentGroup.Fluorine.ASObject()
        Dim key As Long = 0

        If parms("array").Length > 100 Then
            modelP.Clear()
            modelP.Add("error", responseErrors(-900, "receiptheader"))
            appendError(modelP)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            modelP.Clear()
            modelP.Add("error", responseErrors(-901, "receiptheader"))
            appendError(modelP)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        ' Only the last path segment is compared, ignoring case, so a path ending in /Void takes
        ' the void route. A trailing slash makes the last segment empty, so such a path goes to
        ' the update route.
        Dim lastparam As [Array] = u.OverrideBlank(path).Split("/"c)
        If lastparam(lastparam.Length - 1).ToString.ToLower = "void" Then
            ' The whole batch is handed to voidPayments, which reports each item itself. Its
            ' return value is not used here.
            voidPayments(parms)
        Else
            For Each r As Object In parms("array")

                modelP = New com.TheSilentGroup.Fluorine.ASObject
                dataP = New com.TheSilentGroup.Fluorine.ASObject

                addReceiptFields(dataP, r)

                recImport.parentChildMode = True
                recImport.DetailObjectName = "invoices"
                response = recImport.ProcessData(dataP, True)

                If response.ContainsKey("errors") Then
                    ' Errors are built in a separate object, and modelP for that item is left
                    ' unused.
                    Dim modelE As New com.TheSilentGroup.Fluorine.ASObject
                    If u.OverrideBlank(r("gridKey")).Length > 0 Then
                        gridKey = r("gridKey")
                    End If
                    If IsNothing(response("errors")(0)("errorType")) Then
                        modelE.Add("error", responseErrors(response, "receiptheader", StatusCodes.BAD_REQUEST))
                    ElseIf response("errors")(0)("errorType") <> String.Empty Then
                        modelE.Add("error", responseErrors(response, response("errors")(0)("errorType"), StatusCodes.BAD_REQUEST))
                    Else
                        modelE.Add("error", responseErrors(response, "receiptheader", StatusCodes.BAD_REQUEST))
                    End If
                    appendError(modelE)
                Else
                    key = response("CheckKey")
                    If key > 0 Then
                        modelP.Add("receiptKey", Encrypt(key))
                    End If
                    modelP.Add("data", r)
                    appendSuccess(modelP)
                End If
            Next
        End If
    End Sub

    ' fields - names of the fields expected from client
    ' dbFields - names of columns to map data to
    ' displayKeys - flags that translate the field to a key fieldname (lookup it up)
    Private Sub addReceiptFields(ByVal dest As com.TheSilentGroup.Fluorine.ASObject, ByVal src As com.TheSilentGroup.Fluorine.ASObject)

        ' Each database column can be filled from two client fields: a readable form, flagged
        ' False, and a key form, flagged True. For example, ClientKey can come from clientID or
        ' from clientKey. isImport is copied onto the destination object first.
        dest("isImport") = isImport
        Dim dets As New ArrayList
        Dim det As New com.TheSilentGroup.Fluorine.ASObject

        ' name key
        addField(dest, src, "CheckKey", "checkKey", True, Nothing)

        addField(dest, src, "ClientKey", "clientID", False, Nothing)
        addField(dest, src, "ClientKey", "clientKey", True, Nothing)
        addField(dest, src, "GLCompanyKey", "glCompany", False, Nothing)
        addField(dest, src, "GLCompanyKey", "glCompanyKey", True, Nothing)
        addField(dest, src, "CheckAmount", "checkAmount", False, Nothing)
        addField(dest, src, "ReferenceNumber", "referenceNumber", False, Nothing)
        addField(dest, src, "CheckMethodKey", "paymentMethod", False, Nothing)
        addField(dest, src, "CheckMethodKey", "paymentMethodKey", True, Nothing)
        addField(dest, src, "PostingDate", "postingDate", False, Nothing)
        addField(dest, src, "CheckDate", "checkDate", False, Nothing)
        addField(dest, src, "DepositID", "depositID", False, Nothing)
        addField(dest, src, "OpeningTransaction", "openingTransaction", False, Nothing)

        addField(dest, src, "CashAccountKey", "cashAccountNumber", False, Nothing)
        addField(dest, src, "CashAccountKey", "cashAccountKey", True, Nothing)
        addField(dest, src, "PrepayAccountKey", "prepayAccountNumber", False, Nothing)
        addField(dest, src, "PrepayAccountKey", "prepayAccountKey", True, Nothing)
        addField(dest, src, "Description", "description", False, Nothing)
        addField(dest, src, "PostOnSave", "posted", False, Nothing)

        addField(dest, src, "CurrencyID", "currencyID", False, Nothing)
        addField(dest, src, "ExchangeRate", "exchangeRate", False, Nothing)
        addField(dest, src, "ClassKey", "classKey", False, Nothing)
        ' GLCExchangeRate is the only field given a default, 1; every other field passes Nothing.
        addField(dest, src, "GLCExchangeRate", "glcExchangeRate", False, 1)

        ' One-To-Many
        If src.ContainsKey("details") Then
            Dim kid As Integer = 0
            If Not src("details") Is Nothing Then

                For Each t As com.TheSilentGroup.Fluorine.ASObject In src("details")
                    ' The header's importMap is written into each detail object from the client,
                    ' so the caller's detail objects are modified as well.
                    If src.ContainsKey("importMap") Then
                        t("importMap") = src("importMap")
                    End If
                    det = New com.TheSilentGroup.Fluorine.ASObject
                    kid -= 1
                    addField(det, t, "CheckApplKey", "checkApplKey", True, Nothing)
                    addField(det, t, "ClassKey", "classKey", False, Nothing)
                    addField(det, t, "InvoiceKey", "invoiceNumber", False, Nothing)
                    addField(det, t, "InvoiceKey", "invoiceKey", True, Nothing)
                    addField(det, t, "GLAccountKey", "glAccount", False, Nothing)
                    addField(det, t, "GLAccountKey", "glAccountKey", False, Nothing)
                    addField(det, t, "Description", "description", False, Nothing)
                    addField(det, t, "SalesTaxKey", "salesTaxID", False, Nothing)
                    addField(det, t, "SalesTaxKey", "salesTaxKey", True, Nothing)
                    addField(det, t, "DepartmentKey", "department", False, Nothing)
                    addField(det, t, "DepartmentKey", "departmentKey", True, Nothing)
                    addField(det, t, "Amount", "amount", False, Nothing)
                    addField(det, t, "OfficeKey", "office", False, Nothing)
                    addField(det, t, "OfficeKey", "officeKey", True, Nothing)
                    addField(det, t, "TargetGLCompanyKey", "targetGLCompany", False, Nothing)
                    addField(det, t, "TargetGLCompanyKey", "targetGLCompanyKey", True, Nothing)

                    ' An action of "delete" or "d", in any letter case, marks the detail row with
                    ' deleteItem = 1. Any other action value adds nothing.
                    If u.OverrideBlank(t("action"), "").ToLower = "delete" Or u.OverrideBlank(t("action"), "").ToLower = "d" Then
                        det("deleteItem") = 1
                    End If

                    addField(det, t, "ChildGridKey", "childGridKey", False, Nothing)

                    ' Add each one back to array
                    dets.Add(det)

                Next
                ' The collected detail objects are stored as an Object array.
                dest.Add("details", dets.ToArray)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Turns the result of loadReceiptEdit into the API's camelCase receipt object. Header columns
    ''' come from the CheckHeader table, and the applied invoices come from the Invoices entry.
    ''' </summary>
    Private Function generateReceiptResponse(ByVal ReceiptInfo As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        Dim modelD As New com.TheSilentGroup.Fluorine.ASObject
        Dim invoicesAL As New ArrayList
        Dim modelI As New com.TheSilentGroup.Fluorine.ASObject
        Dim headerDT As DataTable = ReceiptInfo("CheckHeader")

        For Each r As DataRow In headerDT.Rows

            ' Keys are encrypted on the way out, matching the Decrypt calls the handlers apply to
            ' keys coming in.
            modelD.Add("receiptKey", Encrypt(r("CheckKey")))
            modelD.Add("clientKey", Encrypt(r("ClientKey")))
            ' Amounts are float data type in DB
            modelD.Add("checkAmount", u.OverrideBlank(r("CheckAmount"), 0.0R, "", 2))
            modelD.Add("checkDate", u.OverrideBlank(r("CheckDate")))
            modelD.Add("postingDate", u.OverrideBlank(r("PostingDate")))
            modelD.Add("referenceNumber", u.OverrideBlank(r("ReferenceNumber")))
            modelD.Add("posted", u.OverrideBlank(r("Posted")))
            modelD.Add("description", u.OverrideBlank(r("Description")))
            modelD.Add("downloaded", u.OverrideBlank(r("Downloaded")))
            modelD.Add("cardHolderName", u.OverrideBlank(r("CardHolderName")))
            ' From here on, most columns are copied without OverrideBlank, so a database NULL
            ' reaches the response as DBNull.Value rather than an empty string.
            modelD.Add("address1", r("Address1"))
            modelD.Add("address2", r("Address2"))
            modelD.Add("address3", r("Address3"))
            modelD.Add("city", r("City"))
            modelD.Add("state", r("State"))
            modelD.Add("postalCode", r("PostalCode"))
            modelD.Add("comment", r("Comment"))
            ' The stored card number is decrypted and then passed through maskCCData, rather than
            ' returned as stored.
            modelD.Add("cCNumber", u.maskCCData(u.Decrypt(u.OverrideBlank(r("CCNumber")), True)))
            modelD.Add("expMonth", r("ExpMonth"))
            modelD.Add("expYear", r("ExpYear"))
            ' CVV is always returned as an empty string, whatever is stored.
            modelD.Add("cVV", String.Empty)
            modelD.Add("authCode", r("AuthCode"))
            modelD.Add("openingTransaction", r("OpeningTransaction"))
            modelD.Add("currencyID", r("CurrencyID"))
            modelD.Add("clientID", r("ClientID"))
            modelD.Add("customerID", r("CustomerID"))
            modelD.Add("companyName", r("CompanyName"))
            modelD.Add("defaultSalesAccountKey", r("DefaultSalesAccountKey"))
            modelD.Add("defaultSalesNumber", r("DefaultSalesNumber"))
            modelD.Add("defaultSalesName", r("DefaultSalesName"))
            modelD.Add("cashAccountNumber", r("CashAccountNumber"))
            modelD.Add("cashAccountName", r("CashAccountName"))
            modelD.Add("prepayAccountNumber", r("PrepayAccountNumber"))
            modelD.Add("prepayAccountName", r("PrepayAccountName"))
            modelD.Add("classID", r("ClassID"))
            modelD.Add("className", r("ClassName"))
            modelD.Add("depositID", r("DepositID"))
            modelD.Add("cCProcessor", r("CCProcessor"))
            modelD.Add("phone1", r("Phone1"))
            modelD.Add("email", r("Email"))
            modelD.Add("bCountry", r("BCountry"))
            modelD.Add("cleared", r("Cleared"))
            modelD.Add("gLCompanyID", r("GLCompanyID"))
            modelD.Add("gLCompanyName", r("GLCompanyName"))
            modelD.Add("parentRecurringTranKey", r("ParentRecurringTranKey"))
            modelD.Add("rateHistory", r("RateHistory"))
            modelD.Add("checkMethod", r("CheckMethod"))

        Next

        ' The Invoices rows are returned with their keys converted to camelCase.
        modelD.Add("invoices", camelCaseArayListOfASObjects(ReceiptInfo("Invoices")))

        Return modelD

    End Function

    ''' <summary>
    ''' Voids each receipt in the batch. For each item it decrypts the key, reads the check's
    ''' reference number and client ID, and passes all three to Billing.Receipts.Void.
    ''' </summary>
    Private Function voidPayments(ByVal parms As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

        Dim recO As New WJAPP.Modules.Billing.Receipts
        Dim rmp As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim iKey As Long
        Dim voidP As com.TheSilentGroup.Fluorine.ASObject
        Dim modelP As New com.TheSilentGroup.Fluorine.ASObject

        For Each p As Object In parms("array")

            iKey = Decrypt(u.OverrideBlank(p("checkKey")))

            d.RemoveParameters()
            d.AddParameter("@CheckKey", iKey)
            ' Only the first row of the first table returned by sptCheckGetDetail is used.
            Dim _ds As DataSet = d.ExecuteDataset("sptCheckGetDetail")
            Dim _dt = _ds.Tables(0)
            ' A key with no detail row gets a warning and is skipped, so Void is never called for
            ' it.
            If _dt.Rows.Count = 0 Then
                modelP = New com.TheSilentGroup.Fluorine.ASObject
                modelP.Add("warning", "There was a problem voiding this key. Either you do not have access or the key does not exist")
                appendError(modelP)
                Continue For
            End If
            Dim _dr = _dt.Rows(0)

            Dim referenceNumber As String = u.OverrideBlank(_dr("ReferenceNumber"), String.Empty)
            Dim clientID As String = u.OverrideBlank(_dr("ClientID"), String.Empty)

            ' The void request carries the key together with the check's own ReferenceNumber and
            ' ClientID, read from the row just loaded. Blank values become empty strings.
            Dim eParams = New com.TheSilentGroup.Fluorine.ASObject
            eParams.Add("CheckKey", iKey)
            eParams.Add("ReferenceNumber", referenceNumber)
            eParams.Add("ClientID", clientID)

            rmp.clearParams()
            rmp.addParam("receipt", eParams)
            voidP = recO.Void(rmp)

            modelP = New com.TheSilentGroup.Fluorine.ASObject

            ' As in deleteHandler, errors take precedence over access denial, and an item with
            ' neither is reported as a success.
            If recO.errorsExist Then
                modelP.Add("error", responseErrors(voidP, "Check", StatusCodes.BAD_REQUEST))
                appendError(modelP)
            ElseIf recO.accessDenied Then
                modelP.Add("warning", "There was a problem voiding this key. Either you do not have access or the key does not exist")
                appendError(modelP)
            Else
                appendSuccess(modelP)
            End If
        Next

        ' The returned object is the last item's result only; the full set of results is reported
        ' through appendSuccess and appendError.
        Return modelP

    End Function

End Class
End Namespace
