' Serves check and receipt requests for the billing screens: it loads a check with its applied
' lines, saves the header and its invoice and sales applications, and handles posting, unposting,
' voiding, deleting and credit card charging. Every public entry point first calls initRequest,
' returns response unchanged when that fails, and otherwise ends with setResponse(). Saving runs
' through updateData: updateCheckHeader produces the CheckKey, DataManager feeds each line to
' updateCheckAppl or deleteCheckAppl, OverApplyCheck tests the whole check, and Post optionally
' follows, all inside one transaction. Stored procedures report failures as negative return
' values, which each method turns into messages through appendError. prepImport and validateData
' carry out the import validation for header rows and detail rows.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.WJUtils
Imports com.TheSilentGroup.Fluorine

Namespace Billing
	Public Class Receipt
        Inherits TransactionEntryBase
        Implements IValidation

        Public checkOverApplyOnEachLine As Boolean = False

        ''' <summary>
        ''' Shared by getClientInfo, updateCheckHeader, updateCheckAppl and deleteData. Several
        ''' other methods declare a local Functions of the same name that hides this field.
        ''' </summary>
        Private f As New Functions

		''' <summary>
		''' Loads one check by CheckKey and expects four result tables in a fixed order: header,
		''' sales lines, invoice lines and prepayments. The header goes through setClientInfo before
		''' it is added, so the client receives the masked card column.
		''' </summary>
		Public Overrides Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If initRequest(request) = False Then Return response

			d.RemoveParameters()
			' A blank or missing CheckKey is sent as 0 rather than null.
			d.AddParameter("@CheckKey", OverrideBlank(parms("CheckKey"), 0L))

			Dim ds As DataSet = d.ExecuteDataset("sptCheckGetDetail")
			' setClientInfo adds a column to this table, so it has to run before addTable hands
			' the table to the response.
			dt = ds.Tables(0)
			setClientInfo(dt)
			addTable(dt, "CheckHeader")
			addTable(ds.Tables(1), "Sales")
			addTable(ds.Tables(2), "Invoices")
            addTable(ds.Tables(3), "Prepay")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the open invoices that can be applied to a check. A missing client, check or GL
        ''' company key is sent as 0, while CurrencyID is passed as given, limited to a 10-character
        ''' parameter.
        ''' </summary>
        Public Function getUnappliedInvoices(request As ASObject) As ASObject
            If (Not initRequest(request)) Then Return response

            d.RemoveParameters()
            d.AddParameter("@ClientKey", DBValue(parms("ClientKey"), 0L))
            d.AddParameter("@CheckKey", DBValue(parms("CheckKey"), 0L))
            d.AddParameter("@GLCompanyKey", DBValue(parms("GLCompanyKey"), 0L))
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(parms("CurrencyID")))

            dt = d.ExecuteDataTable("sptCheckGetUnappliedInvoice")
            addTable(dt, "UnappliedInvoices")
            Return setResponse()
        End Function


        ''' <summary>
        ''' The client can be named by key or by ID. A missing or zero clientKey is resolved from
        ''' clientID first, and that key is then looked up as a company.
        ''' </summary>
        Public Function getClientInfo(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request) = False Then Return response

            Dim ClientKey As Long = OverrideBlank(parms("clientKey"), 0L)
            If ClientKey = 0 Then
                ClientKey = f.ValidClient(companyKey, parms("clientID"))
            End If

            d.RemoveParameters()
            ' The client key is passed as @CompanyKey, and the resulting row carries its key in
            ' CompanyKey, which is why setClientInfo is told to read that field.
            d.AddParameter("@CompanyKey", ClientKey)
            dt = d.ExecuteDataTable("sptCompanyGet")

            setClientInfo(dt, "CompanyKey")
            addTable(dt, "ClientInfo")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Works only on the first row and does nothing when the table is empty. It always adds a
        ''' CCNumberDisplay column, so calling it twice on the same table fails because DataTable
        ''' rejects a duplicate column name. When the row has neither a cardholder name nor a card
        ''' number, name, address and card details are copied from the client's company row;
        ''' otherwise only the row's own card number is decrypted and masked.
        ''' </summary>
        Private Sub setClientInfo(ByRef CheckHeader As DataTable, Optional ByVal ClientKeyField As String = "ClientKey")
            If CheckHeader.Rows.Count = 0 Then Return
            Dim ch As DataRow = CheckHeader.Rows(0)
            Dim cRow As DataRow
            Dim cardNumber As String
            Dim CCDisplayValue As String = ""
            Dim f As New Functions

            Dim colCCNumberDisplay As New DataColumn("CCNumberDisplay", Type.GetType("System.String"))
            CheckHeader.Columns.Add(colCCNumberDisplay)

            'set client info data
            If ch.Item("CardHolderName").ToString.Length = 0 And ch.Item("CCNumber").ToString.Length = 0 Then

                ' ClientKeyField picks the column that holds the client key: ClientKey for a check
                ' header, CompanyKey for a company row.
                cRow = f.GetCompanyRow(ch(ClientKeyField))
                ' A null cardholder name on the client falls back to the company name.
                ch("CardHolderName") = OverrideNull(cRow("CardHolderName"), OverrideNull(cRow("CompanyName")))

                'some clients have storage locations others have just a mailing location
                If OverrideNull(cRow("BillingAddressKey"), 0L) > 0 Then
                    ' A positive BillingAddressKey selects the DB-prefixed address columns. A zero
                    ' or null key selects the D-prefixed ones.
                    ch("Address1") = OverrideNull(cRow("DBAddress1"))
                    ch("Address2") = OverrideNull(cRow("DBAddress2"))
                    ch("Address3") = OverrideNull(cRow("DBAddress3"))
                    ch("City") = OverrideNull(cRow("DBCity"))
                    ch("State") = OverrideNull(cRow("DBState"))
                    ch("PostalCode") = OverrideNull(cRow("DBPostalCode"))
                Else
                    ch("Address1") = OverrideNull(cRow("DAddress1"))
                    ch("Address2") = OverrideNull(cRow("DAddress2"))
                    ch("Address3") = OverrideNull(cRow("DAddress3"))
                    ch("City") = OverrideNull(cRow("DCity"))
                    ch("State") = OverrideNull(cRow("DState"))
                    ch("PostalCode") = OverrideNull(cRow("DPostalCode"))
                End If

                ' Masks every character except the last four. For example, "12345678" displays as
                ' "****5678". A value of four characters or fewer is shown whole, and an empty
                ' value gives an empty display.
                cardNumber = Decrypt(OverrideNull(cRow("CCNumber")))
                For i As Integer = 0 To cardNumber.Length - 1
                    If i < (cardNumber.Length - 4) Then
                        CCDisplayValue &= "*"
                    Else
                        CCDisplayValue &= cardNumber.Substring(i, 1)
                    End If
                Next
                ch("CCNumberDisplay") = CCDisplayValue
                ' The row's CCNumber is replaced by the decrypted value, so the table that is
                ' returned carries both the plain and the masked number.
                ch("CCNumber") = cardNumber
                ch("ExpMonth") = OverrideNull(cRow("ExpMonth"))
                ch("ExpYear") = OverrideNull(cRow("ExpYear"))
                ch("CVV") = OverrideNull(cRow("CVV"))
            Else
                ' Here the check already holds its own card details, so only the stored number is
                ' decrypted and masked, and the address fields are left untouched.
                cardNumber = Decrypt(OverrideNull(ch("CCNumber")))
                For i As Integer = 0 To cardNumber.Length - 1
                    If i < (cardNumber.Length - 4) Then
                        CCDisplayValue &= "*"
                    Else
                        CCDisplayValue &= cardNumber.Substring(i, 1)
                    End If
                Next
                ch("CCNumberDisplay") = CCDisplayValue
                ch("CCNumber") = cardNumber
            End If
        End Sub

        ''' <summary>
        ''' Accepts two request shapes. The first has "header" plus a combined "lines" change set,
        ''' which is split here into invoice and sales change sets. The second has "receipt",
        ''' "invoices" and "sales" already split. Only the first shape can request posting. All
        ''' database work runs in one transaction, which is committed only when the response holds
        ''' no errors.
        ''' </summary>
        Public Overrides Function updateData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request) = False Then Return response

            Dim dm As DataManager
            Dim checkKey As Long = -1
            Dim invoices As ASObject = parms("invoices")
            Dim sales As ASObject = parms("sales")
            Dim postReceipt As Boolean = False

            Try
                Dim data As ASObject
                If parms.ContainsKey("header") Then
                    Dim lines As ASObject = parms("lines")
                    Dim invoiceInserts As New ArrayList
                    Dim salesInserts As New ArrayList
                    Dim invoiceUpdates As New ArrayList
                    Dim salesUpdates As New ArrayList
                    Dim invoiceDeletes As New ArrayList
                    Dim salesDeletes As New ArrayList

                    data = parms("header")
                    invoices = New ASObject
                    sales = New ASObject

                    ' An inserted row with a positive InvoiceKey is an invoice application, and
                    ' one with only a positive GLAccountKey is a sales line. An inserted row with
                    ' neither is dropped. Updated and deleted rows use only the InvoiceKey test,
                    ' so anything without an invoice is treated as a sales row.
                    For Each row As ASObject In lines("insertedItems")
                        If OverrideBlank(row("InvoiceKey"), 0L) > 0 Then
                            invoiceInserts.Add(row)
                        ElseIf OverrideBlank(row("GLAccountKey"), 0L) > 0 Then
                            salesInserts.Add(row)
                        End If
                    Next

                    For Each row As ASObject In lines("updatedItems")
                        If OverrideBlank(row("InvoiceKey"), 0L) > 0 Then
                            invoiceUpdates.Add(row)
                        Else
                            salesUpdates.Add(row)
                        End If
                    Next

                    For Each row As ASObject In lines("deletedItems")
                        If OverrideBlank(row("InvoiceKey"), 0L) > 0 Then
                            invoiceDeletes.Add(row)
                        Else
                            salesDeletes.Add(row)
                        End If
                    Next

                    invoices("insertedItems") = invoiceInserts.ToArray
                    invoices("updatedItems") = invoiceUpdates.ToArray
                    invoices("deletedItems") = invoiceDeletes.ToArray

                    sales("insertedItems") = salesInserts.ToArray
                    sales("updatedItems") = salesUpdates.ToArray
                    sales("deletedItems") = salesDeletes.ToArray

                    ' Posted = 1 on the header asks for the receipt to be posted after it is
                    ' saved. Any other value only saves it.
                    If OverrideBlank(data("Posted"), 0L) = 1 Then
                        postReceipt = True
                    End If
                Else
                    data = parms("receipt")
                    invoices = parms("invoices")
                    sales = parms("sales")
                End If

                ' A missing value becomes False, which turns the per-line over-apply check off, as
                ' described at the field.
                checkOverApplyOnEachLine = OverrideBlank(parms("checkOverApplyOnEachLine"), False)

                ' AutoCloseConnection is cleared before BeginTransaction and set back to True on
                ' both the success and the exception paths.
                d.AutoCloseConnection = False
                d.BeginTransaction()

                ' The header is saved first because its key is needed for the lines. A negative
                ' result, or -9999 when an exception occurred, skips all line work. Any errors
                ' that were appended then lead to rollback below.
                checkKey = updateCheckHeader(data)
                data("CheckKey") = checkKey

                If checkKey > 0 Then
                    dm = New DataManager(invoices)
                    dm.setParentKey("CheckKey", 0L, checkKey)
                    ' The same updateCheckAppl handles both inserts and updates, and deletes go to
                    ' deleteCheckAppl. The key maps returned for new lines go back to the client
                    ' under separate names for invoices and sales. Invoice lines are always saved
                    ' before sales lines.
                    response("keyMapInvoices") = updateDM(dm, "invoices", "CheckApplKey", AddressOf updateCheckAppl, AddressOf updateCheckAppl, AddressOf deleteCheckAppl)

                    dm = New DataManager(sales)
                    dm.setParentKey("CheckKey", 0L, checkKey)
                    response("keyMapSales") = updateDM(dm, "sales", "CheckApplKey", AddressOf updateCheckAppl, AddressOf updateCheckAppl, AddressOf deleteCheckAppl)

                    ' Runs once after all lines are saved, so the check's total applied amount is
                    ' tested against its final set of lines.
                    OverApplyCheck(checkKey)
                End If

                ' Posting happens inside the still-open transaction, before the commit or rollback
                ' decision below.
                If errorsExist = False And postReceipt = True Then
                    Dim glCompanyKey As Long = OverrideBlank(data("GLCompanyKey"), 0L)
                    Post(checkKey, glCompanyKey)
                End If

                ' The new key is returned only when the transaction commits. On rollback the
                ' response carries no "key".
                If response.ContainsKey("errors") Then
                    d.RollbackTransaction()
                Else
                    response("key") = checkKey
                    d.CommitTransaction()
                End If

                d.AutoCloseConnection = True

            Catch e As Exception
                ' Any exception is reported as an error and undoes every change made in this call,
                ' including a post.
                appendError(e.Message)
                d.RollbackTransaction()
                d.AutoCloseConnection = True
            End Try

            Return setResponse()
        End Function

        ''' <summary>
        ''' Saves the header through sptCheckUpdate and returns that procedure's return value. That
        ''' value is the check key on success, a negative code from -1 to -9 on a known failure, or
        ''' -9999 when an exception occurred before it was read. A successful save is logged as an
        ''' insert when the incoming CheckKey was blank or 0, and as an update otherwise.
        ''' </summary>
        Private Function updateCheckHeader(ByVal val As ASObject) As Long
            Dim l As New DBSession
            l.Load("user", userKey)
            'btw have to use ID's cause users can type in names for cash accounts, client ids, and pay method id's, class ids
            Dim checkKey As Long = -9999
            Dim customerID As String = ""
            Dim actionTaken As String = ""
            Dim actionID As Integer = 0

            Dim actions As New Hashtable
            Try

                d.RemoveParameters()
                ' A blank CheckKey is sent as 0, which is also the test used further down to tell
                ' an insert from an update.
                d.AddParameter("@CheckKey", SqlDbType.Int, 16, OverrideBlank(val("CheckKey"), 0L))
                d.AddParameter("@CheckAmount", SqlDbType.Money, 16, OverrideBlank(val("CheckAmount"), 0.0, "", 2))
                d.AddParameter("@CheckDate", SqlDbType.SmallDateTime, 16, DBDateValue(val("CheckDate")))
                d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, DBDateValue(val("PostingDate")))
                d.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, DBValue(val("ReferenceNumber")))
                d.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(val("Description")))
                ' When blank, the cash account, class and prepay account keys default to -1,
                ' whereas the method, GL company and client keys default to 0.
                d.AddParameter("@CashAccountKey", SqlDbType.Int, 16, DBValue(val("CashAccountKey"), -1L))
                d.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(val("ClassKey"), -1L))
                d.AddParameter("@PrepayAccountKey", SqlDbType.Int, 16, DBValue(val("PrepayAccountKey"), -1L))
                d.AddParameter("@DepositID", SqlDbType.VarChar, 50, DBValue(val("DepositID")))
                d.AddParameter("@CheckMethodKey", SqlDbType.Int, 16, DBValue(val("CheckMethodKey"), 0L))
                d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBValue(val("GLCompanyKey"), 0L))
                d.AddParameter("@ClientKey", SqlDbType.Int, 16, DBValue(val("ClientKey"), 0L))
                d.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, OverrideBlank(val("OpeningTransaction"), 0L))
                d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(val("CurrencyID")))
                ' A blank exchange rate is sent as 1.0.
                d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(val("ExchangeRate"), 1.0, "", 6), 24, 7)
                d.ExecNonQuery("sptCheckUpdate")

                checkKey = d.ReturnValue
                If checkKey < 0 Then
                    Select Case d.ReturnValue
                        Case -1
                            appendError("You can not update a posted check")
                        Case -2
                            appendError("You can not change the check amount to less that the applied amount")
                        Case -3
                            appendError("A check with this reference number already exists")
                        Case -4
                            appendError("This deposit ID has been cleared and can not be added to")
                        Case -5
                            appendError("This check does not exist in the system anymore. ")
                        Case -6
                            appendError("The posting date cannot be before the posting date of the original check that was voided. ")
                        Case -7
                            appendError("The posting date cannot be after the posting date of the VOID check. ")
                        Case -8
                            appendError("The cash account and the check must have the same currency")
                        Case -9
                            appendError("The specified deposit has already been selected to be cleared")
                    End Select
                Else
                    ' Keys 1 and 2 hold the event verbs and keys 3 and 4 the matching past tense,
                    ' so actionID + 2 picks the wording. For example, a new check with reference
                    ' "R100" has actionID 2 and logs "Insert" with the text "Receipt R100 was
                    ' inserted".
                    actions.Add(1, "Update")
                    actions.Add(2, "Insert")
                    actions.Add(3, "updated")
                    actions.Add(4, "inserted")

                    actionID = 1
                    If OverrideBlank(val("CheckKey"), 0L) = 0 Then
                        actionID = 2
                    End If

                    actionTaken = "Receipt was " & actions(actionID + 2)
                    If Not OverrideBlank(val("ReferenceNumber"), "") = "" Then
                        actionTaken = "Receipt " & val("ReferenceNumber") & " was " & actions(actionID + 2)
                    End If

                    ' The customer ID is only used for the log entry. It stays empty when no
                    ' company row is found for the client.
                    Dim r As DataRow = f.GetCompanyRow(OverrideBlank(val("ClientKey"), 0L))
                    If Not IsNothing(r) Then
                        customerID = OverrideNull(r("CustomerID"), "")
                    End If

                    f.LogEvent(l, "Receipt", checkKey, actions(actionID), 0, actionTaken, OverrideBlank(val("ReferenceNumber"), ""), customerID)
                End If

            Catch e As Exception
                appendError(e.Message & " ")
            End Try

            Return checkKey
        End Function

        ''' <summary>
        ''' Saves one invoice or sales application line through sptCheckApplUpdate and returns that
        ''' procedure's return value, or -9999 if an exception occurred first. A line that carries
        ''' only an InvoiceNumber has its InvoiceKey resolved and written back into the row before
        ''' anything is sent.
        ''' </summary>
        Private Function updateCheckAppl(ByVal val As ASObject) As Long
            Dim invoiceKey As Long = -9999

            If OverrideBlank(val("InvoiceNumber"), "").Length > 0 And OverrideBlank(val("InvoiceKey"), 0L) = 0 Then
                val("InvoiceKey") = f.ValidInvoice(companyKey, OverrideBlank(val("InvoiceNumber")))
            End If

            ' Errors that belong to a line are attached to the "invoices" or "sales" grid under
            ' the line's CheckApplKey, so the client can mark the offending row.
            Dim errorTable As String = IIf(OverrideBlank(val("InvoiceKey"), 0L) > 0, "invoices", "sales")
            Try
                d.RemoveParameters()
                d.CommandTimeOut = 360
                ' New lines have no positive CheckApplKey, so for them the parameter is left out
                ' entirely.
                If OverrideBlank(val("CheckApplKey"), 0L) > 0 Then
                    d.AddParameter("@CheckApplKey", SqlDbType.Int, 16, DBValue(val("CheckApplKey")))
                End If
                d.AddParameter("@CheckKey", SqlDbType.Int, 16, DBValue(val("CheckKey")))
                d.AddParameter("@InvoiceKey", SqlDbType.Int, 16, DBValue(val("InvoiceKey")))
                d.AddParameter("@SalesAccountKey", SqlDbType.Int, 16, DBValue(val("GLAccountKey"), 0L))
                d.AddParameter("@OfficeKey", SqlDbType.Int, 16, DBValue(val("OfficeKey"), 0L))
                d.AddParameter("@DepartmentKey", SqlDbType.Int, 16, DBValue(val("DepartmentKey"), 0L))
                d.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(val("ClassKey"), 0L))
                d.AddParameter("@Description", SqlDbType.VarChar, 500, DBValue(val("Description")))
                d.AddParameter("@Amount", SqlDbType.Money, 16, OverrideBlank(val("Amount"), 0.0, "", 2))
                d.AddParameter("@Prepay", SqlDbType.TinyInt, 1, OverrideBlank(val("Prepay"), 0L))
                d.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBValue(val("SalesTaxKey"), 0L))
                ' This sends the negation of the field. The default False sends 1.
                d.AddParameter("@NoOverApplyCheck", SqlDbType.TinyInt, DBValue(Not checkOverApplyOnEachLine))
                d.AddParameter("@TargetGLCompanyKey", SqlDbType.Int, 16, DBValue(OverrideBlank(val("TargetGLCompanyKey"), 0L), 0L))
                d.ExecNonQuery("sptCheckApplUpdate")
                invoiceKey = d.ReturnValue
                ' Codes from -1 to -7 get specific messages. Code -2 concerns the check total and
                ' is reported without a table or row. Any other negative code gets a generic
                ' message attached to the line.
                If invoiceKey < 0 Then
                    Select Case d.ReturnValue
                        Case -1
                            appendError("You can not apply more than the total amount of the Invoice", errorTable, OverrideBlank(val("CheckApplKey"), OverrideBlank(val("CheckApplKey"))))
                        Case -2
                            appendError("You can not apply more than the total amount of the Check")
                        Case -3
                            appendError("This line does not have a valid GL Account", errorTable, OverrideBlank(val("CheckApplKey"), 0L))
                        Case -4
                            appendError("The Client on the Invoice does not match the Check", errorTable, OverrideBlank(val("CheckApplKey"), 0L))
                        Case -5
                            appendError("This Invoice is closed", errorTable, OverrideBlank(val("CheckApplKey"), 0L))
                        Case -6
                            appendError("The GL Company on the Invoice does not match the Check", errorTable, OverrideBlank(val("CheckApplKey"), 0L))
                        Case -7
                            appendError("The Currency on the Invoice does not match the Check", errorTable, OverrideBlank(val("CheckApplKey"), 0L))
                        Case Else
                            appendError("There was a problem saving", errorTable, OverrideBlank(val("CheckApplKey"), 0L))
                    End Select
                End If
            Catch e As Exception
                appendError(e.Message & " ")
            End Try

            Return invoiceKey
        End Function

        ''' <summary>
        ''' Saves the card and billing details entered for a check. The card number is encrypted
        ''' before it is stored, and the reference number is rebuilt from the card and the
        ''' authorization code.
        ''' </summary>
        Public Function updateCreditCardInfo(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim ch As ASObject = parms("CheckHeader")

            Try
                ' combine auth code and credit card number into reference number
                ' encrypt the credit card number before saving
                Dim ccNo As String = OverrideBlank(ch("CCNumber"))
                Dim refNo As String = String.Empty

                If ccNo.Length > 0 Then
                    ' For example, a card number ending in 5678 with auth code "A1B2" gives the
                    ' reference number "5678-A1B2". A number shorter than four characters is used
                    ' whole. With no card number at all, both the reference number and the stored
                    ' number are sent empty.
                    refNo = Right(ccNo, 4)
                    If OverrideBlank(ch("AuthCode")) <> "" Then
                        refNo &= "-" & ch("AuthCode")
                    End If
                    ccNo = Encrypt(ccNo)
                End If

                d.RemoveParameters()
                d.AddParameter("@CheckKey", SqlDbType.Int, 16, DBValue(ch("CheckKey")))
                d.AddParameter("@CardHolderName", SqlDbType.VarChar, 250, DBValue(ch("CardHolderName")))
                d.AddParameter("@Address1", SqlDbType.VarChar, 100, DBValue(ch("Address1")))
                d.AddParameter("@Address2", SqlDbType.VarChar, 100, DBValue(ch("Address2")))
                d.AddParameter("@Address3", SqlDbType.VarChar, 100, DBValue(ch("Address3")))
                d.AddParameter("@City", SqlDbType.VarChar, 100, DBValue(ch("City")))
                d.AddParameter("@State", SqlDbType.VarChar, 50, DBValue(ch("State")))
                d.AddParameter("@PostalCode", SqlDbType.VarChar, 20, DBValue(ch("PostalCode")))
                d.AddParameter("@CustomerContactKey", DBValue(ch("CustomerContactKey")))
                d.AddParameter("@Comment", SqlDbType.VarChar, 500, DBValue(ch("Comment")))
                d.AddParameter("@CCNumber", SqlDbType.VarChar, 200, DBValue(ccNo))
                d.AddParameter("@ExpMonth", SqlDbType.VarChar, 2, DBValue(ch("ExpMonth")))
                d.AddParameter("@ExpYear", SqlDbType.VarChar, 2, DBValue(ch("ExpYear")))
                ' The CVV is never taken from the request. This parameter is always null.
                d.AddParameter("@CVV", SqlDbType.VarChar, 10, DBNull.Value)
                d.AddParameter("@AuthCode", SqlDbType.VarChar, 100, DBValue(ch("AuthCode")))
                d.AddParameter("@ReferenceNumber", SqlDbType.VarChar, 100, DBValue(refNo))
                d.ExecNonQuery("sptCheckUpdateCC")

                ' Only -1 produces a message, which is attached under "row".
                Dim retVal As Long = d.ReturnValue
                If retVal < 0 Then
                    If retVal = -1 Then
                        appendError("This information could not be updated", "row")
                    End If
                End If

            Catch exc As Exception
                appendError(exc.Message & " ")
            End Try
            Return setResponse()
        End Function

        ''' <summary>
        ''' Return codes are examined only when no errors were recorded for the call. -2 means
        ''' removing the line would leave the check over-applied, and -1 is a general refusal.
        ''' </summary>
        Private Sub deleteCheckAppl(ByVal val As ASObject)
            d.RemoveParameters()
            d.AddParameter("@CheckApplKey", SqlDbType.Int, 16, val("CheckApplKey"))
            d.ExecNonQuery("sptCheckApplDelete")
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -2
                            appendError("This value can not be deleted as it would cause the applied amount to be greater than the check amount")
                        Case -1
                            appendError("This value could not be deleted")
                    End Select
                End If
            End If
        End Sub

        ''' <summary>
        ''' Reads the check's detail before deleting it, because once the delete succeeds that row
        ''' is the only source of the reference number and client ID for the log entry. A negative
        ''' return code is mapped to a message, and any code not listed falls to a generic one.
        ''' </summary>
        Public Overrides Function deleteData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request) = False Then Return response

            Dim ch As DataRow
            Dim api As String = ""
            Dim actionTaken As String = ""
            Dim l As New DBSession
            l.Load("user", userKey)

            d.RemoveParameters()
            d.AddParameter("@CheckKey", OverrideBlank(parms("CheckKey"), 0L))
            Dim ds As DataSet = d.ExecuteDataset("sptCheckGetDetail")

            d.RemoveParameters()
            d.AddParameter("@CheckKey", OverrideBlank(parms("CheckKey"), 0L))
            d.ExecNonQuery("sptCheckDelete")
            If d.ErrorCount = 0 Then
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -103
                            appendError("This value can not be deleted as it would cause the applied amount to be less than the check amount")
                        Case -102
                            appendError("This value can not be deleted as it would cause the applied amount to be greater than the check amount")
                        Case -4
                            appendError("You can not delete a posted check")
                        Case -3
                            appendError("You must first delete the voided check before deleting this check")
                        Case -2
                            appendError("You can not delete a check that has been cleared")
                        Case -1
                            appendError("You can not delete a check marked as Prepay")
                        Case Else
                            appendError("An unexpected error occurred")
                    End Select
                Else

                    ' The detail read above is used only after a successful delete.
                    ch = ds.Tables(0).Rows(0)

                    actionTaken = "Receipt was deleted"
                    If Not OverrideBlank(ch("ReferenceNumber"), "") = "" Then
                        actionTaken = "Receipt " & ch("ReferenceNumber") & " was deleted"
                    End If
                    f.LogEvent(l, "Receipt", OverrideBlank(parms("CheckKey"), 0L), "Delete", 0, actionTaken, OverrideBlank(ch("ReferenceNumber"), ""), OverrideBlank(ch("ClientID"), ""), 0)
                End If
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Header rows resolve the GL company, client, currency and the various account and method
        ''' keys. The resolved GL company is then written onto every detail row. Detail rows read
        ''' that GL company back, switch to a different target GL company when one is given, and
        ''' resolve office, invoice, GL account and the other line keys under it. The function
        ''' returns False when any row error was recorded.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            'before all other validation important to load keys from names and add any user defined records for the "prep" stage

            Dim f As New Functions
            Dim glcompanyKey As Long = 0
            Dim relatedGLCompanyKey As Long = 0
            Dim restrictToGLCompany As Boolean = False
            Dim clientKey As Long = 0
            Dim multiCurrency As Boolean = False
            Dim currencyID As String = ""

            With validation
                restrictToGLCompany = .s.RestrictToGLCompany
                ' Currency checks apply only when the session's MultiCurrency value is 1.
                If .s.Session("MultiCurrency") = 1 Then
                    multiCurrency = True
                End If

                If .fieldScope = Validation.ValidationFieldScope.fsHeader Then

                    'if not restrict to gl company then don't override value if blank
                    If restrictToGLCompany Then
                        ' With RestrictToGLCompany set, the GL company is validated against what
                        ' this user may access, and the client lookup below is then restricted to
                        ' that GL company as well.
                        glcompanyKey = f.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
                    Else
                        glcompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
                    End If

                    .setEntityKey("GLCompanyKey", glcompanyKey)

                    If restrictToGLCompany And glcompanyKey > 0 Then
                        clientKey = f.ValidClientRestrict(.companyKey, .getFieldValue("ClientKey"), 0, , glcompanyKey, .userKey, "transactions")
                    Else
                        clientKey = f.ValidClient(.companyKey, .getFieldValue("ClientKey"))
                    End If
                    .setEntityKey("ClientKey", clientKey)

                    If multiCurrency Then
                        currencyID = .getFieldValue("CurrencyID")
                        currencyID = UCase(currencyID)
                        If currencyID.Length > 0 Then
                            ' Result -1 and result -3 are row errors. Result -2 clears the
                            ' currency and sets the exchange rate to 1. Any other result keeps the
                            ' value as entered. A blank currency also forces the rate to 1.
                            Dim result As Long = f.validCurrency(.companyKey, currencyID)
                            Select Case result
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

                    ' A zero or negative rate is reset to 1, and a blank rate reads as 1.0, which
                    ' leaves it unchanged.
                    If .getFieldValue("ExchangeRate", 1.0) <= 0 Then
                        .setFieldValue("ExchangeRate", 1)
                    End If

                    .validNumber("CheckAmount")
                    .validDate("PostingDate")
                    .validLength("ReferenceNumber", 100)

                    .setEntityKey("CheckMethodKey", f.validCheckMethod(.companyKey, .getFieldValue("CheckMethodKey")))
                    .validDate("CheckDate")
                    .validLength("DepositID", 50)
                    .validBoolean("OpeningTransaction")

                    .setEntityKey("CashAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("CashAccountKey"), , , , .userKey, glcompanyKey))
                    .setEntityKey("PrepayAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("PrepayAccountKey"), , , , .userKey, glcompanyKey))
                    .validLength("Description", 500)
                    .setEntityKey("ClassKey", f.ValidClassID(.companyKey, .getFieldValue("ClassKey")))
                    .validBoolean("Posted")
                    ' This value is what the detail branch below reads as its own GLCompanyKey.
                    .setValueOnEveryDetailRow("GLCompanyKey", glcompanyKey)
                Else

                    glcompanyKey = .getFieldValue("GLCompanyKey", 0L)
                    relatedGLCompanyKey = f.ValidGLCompany(.companyKey, .getFieldValue("TargetGLCompanyKey"))

                    ' A target equal to the line's own GL company is stored as -1. For example,
                    ' with a header company of 3, a target of 3 becomes -1 and lookups stay under
                    ' 3, while a target of 5 is kept and lookups run under 5. A target that does
                    ' not resolve, giving 0, also leaves lookups under the line's own company.
                    If relatedGLCompanyKey = glcompanyKey Then
                        relatedGLCompanyKey = -1
                    End If

                    If relatedGLCompanyKey > 0 Then
                        glcompanyKey = relatedGLCompanyKey
                    End If
                    .setEntityKey("TargetGLCompanyKey", relatedGLCompanyKey)

                    If restrictToGLCompany And glcompanyKey > 0 Then
                        .setEntityKey("OfficeKey", f.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), , glcompanyKey, 0, "transactions"))
                    Else
                        .setEntityKey("OfficeKey", f.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
                    End If

                    Dim invoiceKey As Long = f.ValidInvoice(.companyKey, .getFieldValue("InvoiceKey"))
                    .setEntityKey("InvoiceKey", invoiceKey)

                    ' A line with no invoice is treated as a sales line. It needs a GLAccountKey
                    ' whenever the import has an Amount, Description or SalesTaxKey column, and
                    ' this depends on the columns existing, not on whether they hold values.
                    If invoiceKey = 0 Then
                        If .columnExists("Amount") Or .columnExists("Description") Or .columnExists("SalesTaxKey") Then
                            .required("GLAccountKey")
                        End If
                    End If

                    .setEntityKey("GLAccountKey", f.ValidGLAccount(.companyKey, .getFieldValue("GLAccountKey"), , , , .userKey, glcompanyKey))
                    .validNumber("Amount")
                    .validLength("Description", 500)
                    .setEntityKey("DepartmentKey", f.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey")))
                    .setEntityKey("ClassKey", f.ValidClassID(.companyKey, .getFieldValue("ClassKey")))
                    .setEntityKey("SalesTaxKey", f.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey")))
                End If

            End With
            ' Any row error recorded above makes the function return False.
            Return Not validation.rowErrorsExist
        End Function

        ''' <summary>
        ''' Runs after prepImport. For header rows, the client, posting date, reference number,
        ''' check amount and check date are always required. GL company, class, department and
        ''' office become required only when the matching session setting asks for them.
        ''' </summary>
        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                If .fieldScope = Validation.ValidationFieldScope.fsHeader Then
                    .required("ClientKey")
                    If .s.RequireGLCompanies Then
                        .required("GLCompanyKey")
                    End If
                    .required("PostingDate")
                    .required("ReferenceNumber")
                    .required("CheckAmount")
                    If .s.RequireClasses Then
                        .required("ClassKey")
                    End If
                    .required("CheckDate")
                Else
                    If .s.RequireDepartments Then
                        .required("DepartmentKey")
                    End If
                    If .s.RequireClasses Then
                        .required("ClassKey")
                    End If
                    If .s.RequireOffices Then
                        .required("OfficeKey")
                    End If
                End If
            End With
            Return Not validation.rowErrorsExist
        End Function

        ''' <summary>
        ''' Charges the card entered on a check. Processor settings and credentials come from the
        ''' company's preference row, and the card number is used exactly as it arrives in
        ''' CheckHeader. On a successful charge the authorization code is returned under response
        ''' data and saved on the check through sptCheckUpdateCCAuthCode.
        ''' </summary>
        Public Function processCreditCard(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim ch As ASObject = parms("CheckHeader")
            Dim f As New Functions
            Dim cp As DataRow = f.GetPreferenceRow(companyKey)
            Dim ccProcessor As Long = OverrideNull(cp("CCProcessor"), 0L)
            Dim ccPartner As String = OverrideNull(cp("CCPartnerID"))
            Dim ccLoginID As String = OverrideNull(cp("CCLoginID"))
            Dim ccPassword As String = OverrideNull(cp("CCPassword"))
            Dim ccAltUrl As String = OverrideNull(cp("CCAltURL"))
            Dim antranKey As String = OverrideNull(cp("ANTranKey"))
            Dim anHashSecret As String = OverrideNull(cp("ANHashSecret"))
            Dim credit As New ChargeMgr

            Dim cardNumber As String = OverrideBlank(ch("CCNumber"))
            Dim address As String
            Dim additionalAddress As String

            address = ch("Address1")
            additionalAddress = ch("Address2")
            ' Address2 and Address3 are added to Address1 through AppendText.
            address = AppendText(address, " ", OverrideBlank(ch("Address2")), "<br>", "")
            address = AppendText(address, " ", OverrideBlank(ch("Address3")), "<br>", "")

            Try
                With credit
                    .CCProcessor = ccProcessor
                    .CCPartner = ccPartner
                    .CCLoginID = ccLoginID
                    .CCPassword = ccPassword
                    .Address = ch("Address1")
                    .CardHolderName = ch("CardHolderName")
                    ' This assignment replaces the Address1 value set two lines above, so the
                    ' charge carries the combined address.
                    .Address = address
                    .City = ch("City")
                    .State = ch("State")
                    .PostalCode = ch("PostalCode")
                    .ReferenceNumber = ch("ReferenceNumber")
                    .ExpMonth = ch("ExpMonth")
                    .ExpYear = ch("ExpYear")
                    .ANTranKey = antranKey
                    .ANHashSecret = anHashSecret
                    .CustomerCountry = ch("BCountry")
                    .CustomerEmail = ch("Email")
                    .CustomerID = ch("ClientID")
                    .CustomerPhone = ch("Phone1")

                    .CCNumber = cardNumber
                    ' The amount charged is the check amount from the header.
                    .Amount = ch("CheckAmount")
                    .Comment = ch("Comment")


                    If .ProcessCharge() Then
                        'process returs the Forte Auth Code. but I don't think we want the ref number populated by the auth code since they are storing the CC in a reference number.
                        If .ErrorHTML.Length > 0 Then
                            appendError(.ErrorHTML)
                        Else
                            response("data")("AuthCode") = .AuthCode

                            d.RemoveParameters()
                            d.AddParameter("@CheckKey", ch("CheckKey"))
                            d.AddParameter("@AuthCode", .AuthCode)
                            d.ExecNonQuery("sptCheckUpdateCCAuthCode")
                        End If
                    Else
                        appendError(.ErrorHTML)
                    End If

                End With
            Catch e As Exception
                appendError(e.Message)
            End Try
            Return setResponse()
        End Function

        ''' <summary>
        ''' Checks, through sptCheckApplOverApplyCheck, the check's applied total as a whole once
        ''' its lines are saved. Any negative return produces a single message, and an exception is
        ''' reported as an error as well.
        ''' </summary>
        Private Sub OverApplyCheck(ByVal checkKey As Long)
            Try
                d.RemoveParameters()
                d.AddParameter("@CheckKey", SqlDbType.Int, 16, checkKey)
                d.ExecNonQuery("sptCheckApplOverApplyCheck")
                If d.ReturnValue < 0 Then
                    appendError("You can not apply more than the total amount of the check")
                End If
            Catch e As Exception
                appendError(e.Message & " ")
            End Try

        End Sub

        ''' <summary>
        ''' Saves the header from "receipt" first and then posts it only when no errors exist.
        ''' Unlike updateData, this path starts no transaction of its own.
        ''' </summary>
        Public Function Post(request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim receiptKey As Long = updateCheckHeader(parms("receipt"))
            Dim glcompanyKey As Long = OverrideBlank(parms("receipt")("GLCompanyKey"), 0L)
            Dim referenceNumber As String = OverrideBlank(parms("receipt")("ReferenceNumber"))
            Dim clientID As String = OverrideBlank(parms("receipt")("ClientID"))

            If Not errorsExist Then
                Post(receiptKey, glcompanyKey, referenceNumber, clientID)
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Posts through spGLPostCheck, but only when the user holds the gl_postreceipt right. The
        ''' closing date is used only to build the error message.
        ''' </summary>
        Public Sub Post(checkKey As Long, glcompanyKey As Long, Optional referenceNumber As String = "", Optional clientID As String = "")
            Dim f As New Functions
            Dim l As New DBSession
            l.Load("user", userKey)
            Dim glCloseDate As String
            ' When the session's MultiCompanyClosingDate is 1 and a GL company is given, that
            ' company's own close date is used. Otherwise the session-wide close date applies.
            If l.Session("MultiCompanyClosingDate") = 1 And glcompanyKey > 0 Then
                Dim row As DataRow = f.GetGLCompanyRow(glcompanyKey)
                glCloseDate = OverrideNull(row("GLCloseDate"), "")
            Else
                glCloseDate = l.Session("GL_GLClosedDate")
            End If
            Try
                If l.Right("gl_postreceipt") Then
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@CheckKey", checkKey)
                    d.ExecNonQuery("spGLPostCheck")
                    If d.ReturnValue < 0 Then
                        appendError(f.GetPostingErrorMessage("RECEIPT", CInt(d.ReturnValue), ToLocalDate(glCloseDate, l.Culture)))
                    Else
                        f.LogEvent(l, "Receipt", checkKey, "Posted", 0, "Receipt " & referenceNumber & " was posted.", referenceNumber, clientID)
                    End If
                Else
                    appendError("You do not have rights to post receipts")
                End If
            Catch ex As Exception
                appendError(ex.Message)
            End Try

        End Sub

        ''' <summary>
        ''' Unposts the check named in "receipt" through spGLUnPostCheck and logs the unpost when it
        ''' succeeds. The closing date is chosen the same way as in Post and appears only in the
        ''' message for code -1.
        ''' </summary>
        Public Function Unpost(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim f As New Functions
            Dim l As New DBSession
            l.Load("user", userKey)
            Dim checkKey As Long = parms("receipt")("CheckKey")
            Dim ref As String = OverrideBlank(parms("receipt")("ReferenceNumber"))
            Dim clientID As String = OverrideBlank(parms("receipt")("ClientID"))
            Dim glcompanyKey As Long = OverrideBlank(parms("receipt")("GLCompanyKey"), 0L)

            Dim glCloseDate As String
            If l.Session("MultiCompanyClosingDate") = 1 And glcompanyKey > 0 Then
                Dim row As DataRow = f.GetGLCompanyRow(glcompanyKey)
                glCloseDate = OverrideNull(row("GLCloseDate"), "")
            Else
                glCloseDate = l.Session("GL_GLClosedDate")
            End If

            d.RemoveParameters()
            d.AddParameter("@CheckKey", checkKey)
            d.AddParameter("@UserKey", userKey)
            d.ExecNonQuery("spGLUnPostCheck")

            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("You can not unpost a check prior to the closing date of " & ToLocalDate(glCloseDate, l.Culture))
                    Case -4
                        appendError("This check has been applied as a prepayment and can not be unposted")
                    Case -2
                        appendError("You can not apply more than the total amount of the check")
                    Case -3
                        appendError("The deposit this receipt is tied to has been posted.")
                End Select
            Else
                f.LogEvent(l, "Receipt", checkKey, "Unposted", 0, "Receipt " & ref & " was unposted", ref, clientID)
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' Voids the check through sptCheckVoid, dated with today's server date in short format.
        ''' The procedure's return value goes into the response data as VoidCheckKey before it is
        ''' checked, so a failure also reaches the client there as a negative number. A success is
        ''' logged against the original CheckKey.
        ''' </summary>
        Public Function Void(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim f As New Functions
            Dim l As New DBSession
            l.Load("user", userKey)
            Dim checkKey As Long = parms("receipt")("CheckKey")
            Dim ref As String = parms("receipt")("ReferenceNumber")
            Dim clientID As String = parms("receipt")("ClientID")
            Dim glcompanyKey As Long = OverrideBlank(parms("receipt")("GLCompanyKey"), 0L)
            Dim glCloseDate As String

            If l.Session("MultiCompanyClosingDate") = 1 And glcompanyKey > 0 Then
                Dim row As DataRow = f.GetGLCompanyRow(glcompanyKey)
                glCloseDate = OverrideNull(row("GLCloseDate"), "")
            Else
                glCloseDate = l.Session("GL_GLClosedDate")
            End If

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@CheckKey", checkKey)
            d.AddParameter("@VoidDate", Today.ToShortDateString)
            d.ExecNonQuery("sptCheckVoid")
            response("data")("VoidCheckKey") = d.ReturnValue
            If d.ReturnValue < 0 Then
                Select Case d.ReturnValue
                    Case -1
                        appendError("You can not unpost a check prior to the closing date of " & ToLocalDate(glCloseDate, l.Culture))
                    Case -2
                        appendError("A receipt with this reference number already exists for this client")
                    Case -3
                        appendError("You can not void a receipt that has been applied as a prepayment to an invoice")
                End Select
            Else
                f.LogEvent(l, "Receipt", checkKey, "Voided", 0, "Receipt " & ref & " was voided", ref, clientID)
            End If
            Return setResponse()
        End Function

    End Class

End Namespace
