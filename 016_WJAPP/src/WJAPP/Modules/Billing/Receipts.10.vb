' Saves a receipt (a check header with its invoice application lines) and checks import rows for
' receipts. updateEDI merges inserted and updated lines and issues deletions. It then totals line
' amounts per invoice and compares each total against that invoice's loaded summary, saving the
' receipt and its applications only when no error was appended. prepImport and validateData run
' per import row, branching on whether the row is a check header or a cash application line. The
' header branch copies its GL company onto every detail row, where the detail branch reads it
' back.
Imports GALTEVIO.Data
Imports GALTEVIO.Util
Imports GALTEVIO.IO
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPI.Base
Imports WJAPI.Crypto
Imports System.xml

Namespace WJAPP.Modules.Billing

    Partial Public Class Receipts
        Inherits RemoteObjectHandler
        Implements IValidation

#Region "Receipt"

#Region "Custom Methods"

        Public Function updateEDI(request As ASObject) As ASObject
            ' When initRequest fails, the handler's current response is returned untouched and
            ' nothing below runs.
            If Not initRequest(request, True, False) Then Return response
            Dim sDM As New DataManager
            Dim lstLineItems As New List(Of ASObject)
            Dim checkReq As New RemoteObjectRequest(companyKey, userKey)
            ' "lines" may be absent; every use of linesParms and of sortedDetails' contents
            ' depends on that Nothing check.
            Dim checkParms As ASObject = DirectCast(parms("receipt"), ASObject), linesParms As ASObject = DirectCast(parms("lines"), ASObject)
            Dim sortedDetails As New List(Of ASObject)


            If Not IsNothing(linesParms) Then

                If linesParms("insertedItems").Length > 0 Then
                    For i As Short = 0 To linesParms("insertedItems").Length - 1
                        ' Inserted lines are stamped with the header's CheckKey only when it is a
                        ' positive number, so a blank or missing key (treated as 0 by
                        ' OverrideBlank) leaves new lines unattached.
                        If u.OverrideBlank(checkParms("CheckKey"), 0L, "") > 0 Then
                            linesParms("insertedItems")(i)("CheckKey") = checkParms("CheckKey")
                        End If
                        sortedDetails.Add(linesParms("insertedItems")(i))
                    Next
                End If

                If linesParms("updatedItems").Length > 0 Then
                    For i As Short = 0 To linesParms("updatedItems").Length - 1
                        sortedDetails.Add(linesParms("updatedItems")(i))
                    Next
                End If
                ' Deletions go through deleteReceiptLines here, before the amount checks below, so
                ' they are issued even if those checks later append errors.
                If linesParms("deletedItems").Length > 0 Then
                    checkReq.clearParams()
                    checkReq.addParam("deleteLines", linesParms("deletedItems"))
                    deleteReceiptLines(checkReq)
                End If

            End If

            Dim listInvoice As New ASObject
            Dim invoiceGroups As New ASObject
            ' Groups lines by InvoiceKey and sums their amounts. For example, lines of 100 and 50
            ' on invoice 42 give amount 150. IUD is overwritten by each line, so the last line
            ' seen decides it: "U" if that line has a positive CheckApplKey, else "I".
            For Each invoice As ASObject In sortedDetails
                invoiceGroups = New ASObject
                If IsNothing(listInvoice(invoice("InvoiceKey"))) Then
                    invoiceGroups("amount") = Decimal.Parse(invoice("Amount").ToString)
                    If u.OverrideBlank(invoice("CheckApplKey"), 0L, "") > 0 Then
                        invoiceGroups("IUD") = "U"
                    Else
                        invoiceGroups("IUD") = "I"
                    End If
                    listInvoice.Add(invoice("InvoiceKey"), invoiceGroups)
                Else
                    invoiceGroups = listInvoice(invoice("InvoiceKey"))
                    invoiceGroups("amount") += Decimal.Parse(invoice("Amount").ToString)
                    If u.OverrideBlank(invoice("CheckApplKey"), 0L, "") > 0 Then
                        invoiceGroups("IUD") = "U"
                    Else
                        invoiceGroups("IUD") = "I"
                    End If
                    listInvoice(invoice("InvoiceKey")) = invoiceGroups
                End If
            Next

            Dim objLibrary As New ClientInvoice
            Dim summaryResp As ASObject
            Dim openAmount As Decimal
            Dim origiAmount As Decimal
            For Each invoice As DictionaryEntry In listInvoice
                ' Invoice keys that are null or 0 are skipped, so their groups get no
                ' CheckApplAmount and no limit check.
                If Not u.OverrideNull(invoice.Key, 0L) = 0 Then
                    ' The summary supplies three amounts. CheckApplAmount is stored on the group
                    ' for the ordering decision further down. OpenAmount is the limit for new
                    ' applications, and InvoiceTotalAmount is the limit for updated ones.
                    summaryResp = objLibrary.loadBottomSummary(invoice.Key)
                    openAmount = summaryResp("CheckApplAmount")
                    invoiceGroups = listInvoice(invoice.Key)
                    invoiceGroups("CheckApplAmount") = openAmount
                    origiAmount = invoiceGroups("amount")

                    If invoiceGroups("IUD") = "I" Then
                        ' Example: a group of 150 marked "I" against an OpenAmount of 120 appends
                        ' a row error of type "receiptlines".
                        If origiAmount > summaryResp("OpenAmount") Then
                            appendError("-1", "row", "", "receiptlines")
                        End If
                    Else
                        If origiAmount > summaryResp("InvoiceTotalAmount") Then
                            appendError("-1", "row", "", "receiptlines")
                        End If
                    End If
                End If
            Next

            ' Saving proceeds only while errorsExist is false.
            If Not errorsExist Then
                checkReq.clearParams()
                checkReq.addParam("checkOverApplyOnEachLine", True)
                checkReq("parameters")("receipt") = checkParms
                If Not IsNothing(linesParms) Then
                    checkReq("parameters")("invoices") = sortedDetails.ToArray()
                Else
                    ' Without lines the save still receives an empty invoices array rather than a
                    ' missing entry.
                    checkReq("parameters")("invoices") = New ArrayList().ToArray()
                End If

                ' The sales entry is the toASObject result of a DataManager created at the top and
                ' not otherwise populated here.
                checkReq("parameters")("sales") = sDM.toASObject
                ' A blank or non-positive CheckKey means a new receipt, saved through
                ' updateAddData. The update path below handles existing receipts.
                If u.OverrideBlank(checkParms("CheckKey"), 0L, "") <= 0 Then
                    response = updateAddData(checkReq)
                Else
                    Dim cashAppliedAmount As New Decimal
                    ' Only the first line with an InvoiceKey decides the save order. If no line
                    ' has one, cashAppliedAmount stays 0 and openAmount keeps the value left by
                    ' the summary loop.
                    For Each invoice As ASObject In sortedDetails
                        If Not IsNothing(invoice("InvoiceKey")) Then
                            invoiceGroups = listInvoice(invoice("InvoiceKey"))
                            cashAppliedAmount = invoiceGroups("amount")
                            openAmount = u.OverrideNull(invoiceGroups("CheckApplAmount"), 0D)
                            Exit For
                        End If
                    Next

                    ' Example: if the amount already applied is 100 and the new total is 150, the
                    ' receipt is updated first and applications follow only without errors. If
                    ' already applied is 200 against 150, applications are updated before the
                    ' receipt.
                    If openAmount <= cashAppliedAmount Then
                        response = updateReceiptData(checkReq)
                        If Not response.Contains("errors") Then
                            For Each invoice As ASObject In sortedDetails
                                updateCheckAppl(invoice)
                            Next
                        End If
                    Else
                        ' This checks the response as it stands before updateReceiptData runs on
                        ' this path.
                        If Not response.Contains("errors") Then
                            For Each invoice As ASObject In sortedDetails
                                updateCheckAppl(invoice)
                            Next
                        End If
                        response = updateReceiptData(checkReq)
                    End If
                End If

                ' Line errors are reshaped for the client. The invoices sent are returned as
                ' details, and error i is attached to detail i by position, copying its
                ' ChildGridKey. This pairing assumes there are no more errors than details.
                If response.Contains("errors") Then
                    If u.OverrideNull(response("errors")(0)("errorType"), "") = "receiptlines" Then
                        response("details") = checkReq("parameters")("invoices")
                        For i As Integer = 0 To response("errors").Count - 1
                            Dim errorRow As ASObject = DirectCast(response("errors")(i), ASObject)
                            errorRow("ChildGridKey") = response("details")(i)("ChildGridKey")
                            Dim errors As New ArrayList
                            errors.Add(errorRow)
                            response("details")(i)("errors") = errors
                        Next
                        ' The original error list is replaced by one summary error. Because this
                        ' branch is entered only for "receiptlines", the summary's errorType is
                        ' "receiptlines".
                        Dim errorList As New ArrayList, errObject As New ASObject
                        errObject("message") = "not imported"
                        errObject("entity") = "receipt"
                        errObject("rowIndex") = 0
                        errObject("errorType") = u.OverrideNull(response("errors")(0)("errorType"), "receiptheader")
                        errorList.Add(errObject)
                        response("errors") = errorList

                    End If
                End If
            End If

            Return response

        End Function


        ''' <summary>
        ''' Resolves and normalises one import row in place, returning True when the row has no
        ''' errors. Lookups are narrowed to the user's GL company when the RestrictToGLCompany
        ''' preference is set.
        ''' </summary>
        Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            Dim funcLibrary As New Functions
            Dim glCompanyKey As Long = 0
            Dim targetGLCompanyKey As Long = 0
            Dim restrictByGLCompany As Boolean = False
            Dim clientKey As Long = 0
            Dim multiCurrency As Boolean = False
            Dim checkCurrencyID As String = ""

            With validation
                restrictByGLCompany = u.convertBoolean(.rights.Pref("RestrictToGLCompany"), False)
                If u.convertBoolean(.rights.Pref("MultiCurrency"), False) Then
                    multiCurrency = True
                End If

                ' Header rows resolve the GL company first because the client, cash and prepay
                ' account lookups are scoped by it.
                If .fieldScope = Validation.ValidationFieldScope.CheckHeader Then

                    'Validate check header fields
                    If restrictByGLCompany Then
                        glCompanyKey = funcLibrary.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey, -1)
                    Else
                        glCompanyKey = funcLibrary.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"), -1)
                    End If

                    .setEntityKey("GLCompanyKey", glCompanyKey, False, "")

                    ' Client lookup is restricted only when the preference is on and a positive GL
                    ' company was resolved.
                    If restrictByGLCompany And glCompanyKey > 0 Then
                        clientKey = funcLibrary.ValidClientRestrict(.companyKey, .getFieldValue("ClientKey"), 0, -1, glCompanyKey, .userKey, "transactions")
                    Else
                        clientKey = funcLibrary.ValidClient(.companyKey, .getFieldValue("ClientKey"), 0, -1)
                    End If

                    .setEntityKey("ClientKey", clientKey, False, "")
                    If multiCurrency Then
                        checkCurrencyID = .getFieldValue("CurrencyID")
                        checkCurrencyID = UCase(checkCurrencyID)
                        If checkCurrencyID.Length > 0 Then
                            ' validCurrency results handled here are: -1 invalid currency, -2
                            ' currency cleared with rate forced to 1, and -3 no bank account for
                            ' the currency. Any other result leaves the fields as entered.
                            Select Case funcLibrary.validCurrency(.companyKey, checkCurrencyID)
                                Case -1
                                    .addRowError("Invalid currency")
                                Case -2
                                    .setFieldValue("CurrencyID", "")
                                    .setFieldValue("ExchangeRate", 1)

                                Case -3
                                    .addRowError("You must have a bank account for this currency")
                            End Select
                        Else
                            .setFieldValue("ExchangeRate", 1)
                        End If
                    End If

                    ' A missing rate reads as 1.0, and a zero or negative rate is reset to 1, so
                    ' later amount conversions never use a non-positive rate.
                    If .getFieldValue("ExchangeRate", 1.0) <= 0 Then
                        .setFieldValue("ExchangeRate", 1)
                    End If

                    .validNumber("CheckAmount", 0, False)
                    .validDate("PostingDate")
                    .validLength("ReferenceNumber", 100)

                    .setEntityKey("CheckMethodKey", funcLibrary.validCheckMethod(.companyKey, .getFieldValue("CheckMethodKey"), -1), False, "")
                    .validDate("CheckDate")
                    .validLength("DepositID", 50)
                    .validBoolean("OpeningTransaction", False)

                    .setEntityKey("CashAccountKey", funcLibrary.ValidGLAccount(.companyKey, .getFieldValue("CashAccountKey"), , False, -1, .userKey, glCompanyKey), False, "")

                    .setEntityKey("PrepayAccountKey", funcLibrary.ValidGLAccount(.companyKey, .getFieldValue("PrepayAccountKey"), , False, -1, .userKey, glCompanyKey), False, "")

                    .validLength("Description", 500)
                    .setEntityKey("ClassKey", funcLibrary.ValidClassID(.companyKey, .getFieldValue("ClassKey"), -1), False, "")
                    .validBoolean("PostOnSave", False)
                    ' The detail branch reads GLCompanyKey from its own row, so this copy is how
                    ' each line inherits the header's company.
                    .setValueOnEveryDetailRow("GLCompanyKey", glCompanyKey)

                Else

                    'Validate cash application fields
                    glCompanyKey = .getFieldValue("GLCompanyKey", 0L)
                    targetGLCompanyKey = funcLibrary.ValidGLCompany(.companyKey, .getFieldValue("TargetGLCompanyKey"), -1)

                    ' A target equal to the line's own GL company is turned into -1 so it is not
                    ' recorded as a cross-company target.
                    If targetGLCompanyKey = glCompanyKey Then
                        targetGLCompanyKey = -1
                    End If

                    ' A positive target replaces the GL company used for the office and GL account
                    ' lookups that follow.
                    If targetGLCompanyKey > 0 Then glCompanyKey = targetGLCompanyKey
                    .setEntityKey("TargetGLCompanyKey", targetGLCompanyKey, False, "")

                    If restrictByGLCompany And glCompanyKey > 0 Then

                        .setEntityKey("OfficeKey", funcLibrary.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), -1, glCompanyKey, 0, "transactions"), False, "")
                    Else
                        .setEntityKey("OfficeKey", funcLibrary.ValidOffice(.companyKey, .getFieldValue("OfficeKey"), -1), False, "")
                    End If

                    Dim invoiceKey As Long = funcLibrary.ValidInvoice(.companyKey, .getFieldValue("InvoiceKey"), -1)
                    .setEntityKey("InvoiceKey", invoiceKey, False, "")

                    ' A line with no resolved invoice that carries amount, description or tax
                    ' columns must name a GL account to post against.
                    If invoiceKey = 0 Then
                        If .columnExists("Amount") Or .columnExists("Description") Or .columnExists("SalesTaxKey") Then .required("GLAccountKey")
                    End If
                    .setEntityKey("GLAccountKey", funcLibrary.ValidGLAccount(.companyKey, .getFieldValue("GLAccountKey"), , False, -1, .userKey, glCompanyKey), False, "")
                    .validNumber("Amount", 0, False)
                    Dim curreAmount As New Decimal
                    ' A parsable amount is stored back as a Decimal. Otherwise a row error quoting
                    ' the raw value is added alongside validNumber's own check.
                    If Decimal.TryParse(.getFieldValue("Amount"), curreAmount) Then
                        .setFieldValue("Amount", Decimal.Parse(.getFieldValue("Amount").ToString))
                    Else
                        .addRowError("The value '" & .getFieldValue("Amount") & "' in field Amount is not a valid number")
                    End If
                    .validLength("Description", 500)
                    .setEntityKey("DepartmentKey", funcLibrary.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey"), -1), False, "")
                    .setEntityKey("ClassKey", funcLibrary.ValidClassID(.companyKey, .getFieldValue("ClassKey"), -1), False, "")
                    .setEntityKey("SalesTaxKey", funcLibrary.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey"), -1), False, "")
                End If
                ' Row errors added by any validator above make the row fail.
                Return Not .rowErrorsExist
            End With
        End Function

        ''' <summary>
        ''' Enforces required fields after prepImport has resolved keys. Header rows always need
        ''' client, reference number, amount and check date. The GL company, class, department and
        ''' office requirements come from company preferences.
        ''' </summary>
        Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                If .fieldScope = Validation.ValidationFieldScope.CheckHeader Then
                    .required("ClientKey")

                    If u.convertBoolean(.rights.Pref("RequireGLCompany"), False) Then
                        .required("GLCompanyKey")
                    End If
                    .required("ReferenceNumber")
                    .required("CheckAmount")

                    If u.convertBoolean(.rights.Pref("RequireClasses"), False) Then
                        .required("ClassKey")
                    End If
                    .required("CheckDate")
                Else

                    If u.convertBoolean(.rights.Pref("RequireDepartment"), False) Then .required("DepartmentKey")
                    If u.convertBoolean(.rights.Pref("RequireClasses"), False) Then .required("ClassKey")
                    If u.convertBoolean(.rights.Pref("RequireOffice"), False) Then .required("OfficeKey")

                End If
                Return Not .rowErrorsExist
            End With
        End Function

#End Region

#End Region

    End Class

End Namespace
