' Serves two general-ledger screens over Flash remoting: one lists transactions from a
' missing-transactions report procedure, the other lists open items and posts a single selected
' item. Each handler starts with initRequest and runs packageSetup only on the first load of its
' module. It then clears and refills the parameters on the shared DAL behind f, runs a stored
' procedure and returns the result through setResponse. Posting in PostTransactions.postData
' checks access per entity, calls the entity's posting procedure and turns a failing return code
' into a localized error message. On success it logs an event, and it sends a real-time
' notification only when the request produced no errors.
Imports GALTEVIO.Framework

Imports System.Web

Imports com.TheSilentGroup.Fluorine
Imports WJAPP.SharedAppFunctions

Namespace WJAPP.Modules.GL
Public Class MissingTransactions
    Inherits RemoteObjectHandler
    ''' <summary>
    ''' Exposes the inherited d as a read-only DAL; parameters added through f stay on that object
    ''' until RemoveParameters clears them, so each query below starts by clearing.
    ''' </summary>
    Private Shadows ReadOnly Property f As DAL
        Get
            Return d
        End Get
    End Property


    Public Function loadModule(ByVal request As ASObject) As ASObject

        ' A False result means response already holds the outcome, so it is returned before any
        ' database work.
        If Not MyBase.initRequest(request, True) Then Return response

        ' initiate local variables
        '=============================================================================
        Dim companyID As String = ""
        Dim eventQuery As String = "adminUserSettings"
        Dim preferenceList As String = "UseGLCompany,CompanyKey"
        '=============================================================================

        If Not MyBase.loaded("loaded") Then
            '-------------------------------------------------------------'
            ' Package the default data package with the GET
            '-------------------------------------------------------------'
            packageSetup(data, companyID, eventQuery, preferenceList, "missingTransactions", "")

        End If

        ' The search object supplies StartDate, EndDate and GLCompanyKey; each filter decides
        ' below which value reaches the procedure.
        Dim search As ASObject = parms.Item("search")

        f.RemoveParameters(False)
        f.AddParameter("@CompanyKey", companyKey)

        ' A blank date is sent as DBNull.Value, so the procedure always receives both date
        ' parameters, as SQL NULL when no date was given.
        If OverrideBlank(search("StartDate")).Length > 0 Then
            f.AddParameter("@StartDate", search("StartDate"))
        Else
            f.AddParameter("@StartDate", DBNull.Value)
        End If

        If OverrideBlank(search("EndDate")).Length > 0 Then
            f.AddParameter("@EndDate", search("EndDate"))
        Else
            f.AddParameter("@EndDate", DBNull.Value)
        End If
        ' The raw search value is forwarded when OverrideBlank yields zero or more; otherwise -1
        ' is sent. For example, a result of 5 forwards the search value, and a result of -3 sends
        ' -1.
        If OverrideBlank(search("GLCompanyKey"), 0L, "") >= 0 Then
            f.AddParameter("@GLCompanyKey", search("GLCompanyKey"))
        Else
            f.AddParameter("@GLCompanyKey", -1L)
        End If

        f.AddParameter("@UserKey", userKey)

        ' The procedure result is added to the response under the name "transactions", which
        ' setResponse then returns.
        MyBase.addTable(f.ExecuteDataTable("spRptGLMissingTransactions"), "transactions")

        Return setResponse()
    End Function


End Class


Public Class PostTransactions
    Inherits RemoteObjectHandler
    ''' <summary>
    ''' Same read-only DAL accessor as in MissingTransactions; loadModule and postData both reuse
    ''' it, so each clears parameters before adding its own.
    ''' </summary>
    Private Shadows ReadOnly Property f As DAL
        Get
            Return d
        End Get
    End Property


    Public Function loadModule(ByVal request As ASObject) As ASObject

        If Not MyBase.initRequest(request, True) Then Return response

        ' Holding any one of the six posting rights is enough to open the module. Because Or is
        ' used rather than OrElse, all six hasRight calls run.
        If Not (MyBase.hasRight("gl_postvoucher", True) Or MyBase.hasRight("gl_postpayment", True) Or MyBase.hasRight("gl_postclientinvoice", True) Or MyBase.hasRight("gl_postreceipt", True) Or MyBase.hasRight("gl_postjournalentry", True) Or MyBase.hasRight("gl_postcreditcard", True)) Then Return MyBase.setResponseAccessDenied()

        ' initiate local variables
        '=============================================================================
        Dim companyID As String = ""
        ' Besides adminUserSettings, the event query names the same six posting rights that the
        ' check above accepts.
        Dim eventQuery As String = "adminUserSettings,gl_postvoucher,gl_postpayment,gl_postclientinvoice,gl_postreceipt,gl_postjournalentry,gl_postcreditcard"
        Dim preferenceList As String = "UseGLCompany,CompanyKey"
        '=============================================================================

        If Not MyBase.loaded("loaded") Then
            '-------------------------------------------------------------'
            ' Package the default data package with the GET
            '-------------------------------------------------------------'
            packageSetup(data, companyID, eventQuery, preferenceList, "postTransactions", "")

        End If

        Dim search As ASObject = parms.Item("search")

        f.RemoveParameters(False)
        ' ListEnum and CountOnly are fixed constants for this listing; only the filters below vary
        ' per request.
        f.AddParameter("@ListEnum", 1L)
        f.AddParameter("@CompanyKey", companyKey)
        f.AddParameter("@UserKey", userKey)
        f.AddParameter("@CountOnly", 0L)

        ' Unlike MissingTransactions, a blank filter is left out here rather than sent as NULL, so
        ' the procedure gets no value for that parameter.
        If OverrideBlank(search("StartDate")).Length > 0 Then
            f.AddParameter("@StartDate", search("StartDate"))
        End If

        If OverrideBlank(search("EndDate")).Length > 0 Then
            f.AddParameter("@EndDate", search("EndDate"))
        End If
        ' GLCompanyKey and CreatedByKey use the same test: the raw value is passed when
        ' OverrideBlank yields zero or more, and nothing is passed otherwise.
        If OverrideBlank(search("GLCompanyKey"), 0L, "") >= 0 Then
            f.AddParameter("@GLCompanyKey", search("GLCompanyKey"))
        End If
        If OverrideBlank(search("CreatedByKey"), 0L, "") >= 0 Then
            f.AddParameter("@CreatedByKey", search("CreatedByKey"))
        End If

        MyBase.addTable(f.ExecuteDataTable("spTodayGLOpenItems"), "transactions")

        Return setResponse()
    End Function


    ''' <summary>
    ''' Posts one selected item per call. The Entity text picks the branch, and EntityKey identifies
    ''' the row to post.
    ''' </summary>
    Public Function postData(request As ASObject) As ASObject

        If Not MyBase.initRequest(request, True) Then Return response


        Dim fn As New Functions
        Dim pRow As DataRow
        Dim sLocalErrorString As String
        Dim iCulture As Long

        Dim pLocalCompanyKey As Long = Me.companyKey
        Dim selected As ASObject = parms.Item("Selected")
        Dim sEntity As String = OverrideBlank(selected("Entity"))
        ' Both keys go through OverrideBlank with a 0 default before use; lGLCompanyKey only
        ' decides which closing date is shown in error messages.
        Dim lEntityKey As Long = OverrideBlank(selected.Item("EntityKey"), 0L, "")
        Dim lGLCompanyKey As Long = OverrideBlank(selected.Item("GLCompanyKey"), 0L, "")

        Dim sClosingDate As String
        ' This preference is read outside the Try block, so an exception here is not caught by the
        ' Catch below.
        Dim lAvalaraEnabled As Long = OverrideBlank(fn.GetPreference(companyKey, "AvalaraEnabled"), 0L)

        Try
            ' get the company defined closing date
            pRow = fn.GetPreferenceRow(Me.companyKey)
            ' Culture is read before pRow may be replaced by the GL company row, and it defaults
            ' to 1033 when null. ToLocalDate uses it to format the closing date inside error
            ' messages.
            iCulture = OverrideNull(pRow("Culture"), 1033L)
            ' The GL company's GLCloseDate is used only when MultiCompanyClosingDate is 1 and a
            ' key above 0 was selected. For example, a preference of 1 with a key of 0 falls back
            ' to the company-wide GLClosedDate.
            If OverrideNull(pRow("MultiCompanyClosingDate"), 0L) = 1 And lGLCompanyKey > 0 Then
                pRow = fn.GetGLCompanyRow(lGLCompanyKey)
                sClosingDate = OverrideNull(pRow("GLCloseDate"), "")
            Else
                sClosingDate = OverrideNull(pRow("GLClosedDate"), "")
            End If

            ' An Entity value that matches no case posts nothing and appends no error, so the
            ' success branch after the Select still runs.
            Select Case sEntity
                Case "Vendor Invoices"

                    ' checkAccess takes the table, key and right for this entity. A denial returns
                    ' at once and skips posting, logging and notification.
                    If Not MyBase.checkAccess("tVoucher", lEntityKey, "gl_postvoucher") Then Return setResponseAccessDenied()

                    f.RemoveParameters(False)
                    f.AddParameter("@CompanyKey", pLocalCompanyKey)
                    f.AddParameter("@VoucherKey", lEntityKey)
                    f.AddParameter("@UserKey", userKey)
                    f.ExecNonQuery("spGLPostVoucher")
                    ' A return value below 1 counts as a failed post. It is passed with the
                    ' "VOUCHER" type and the formatted closing date to GetPostingErrorMessage, and
                    ' appendError files the result against this entity and key.
                    If f.ReturnValue < 1 Then
                        sLocalErrorString = fn.GetPostingErrorMessage("VOUCHER", f.ReturnValue, ToLocalDate(sClosingDate, iCulture))
                        MyBase.appendError("Vendor Invoice: " + OverrideNull(selected("Reference")) + " Vendor ID: " + OverrideNull(selected("Company")) + " " + sLocalErrorString, sEntity, lEntityKey)
                    Else
                        ' The company shown in the log falls back from Company to CompanyID when
                        ' Company is null.
                        fn.LogEvent(userKey, "Vendor Invoice", lEntityKey, "Posted", 0, "Vendor Invoice " + OverrideNull(selected("Reference")) + " was posted", OverrideNull(selected("Reference")), OverrideNull(selected("Company"), OverrideNull(selected("CompanyID"))), 0)
                    End If

                ' Credit card charges run through the same spGLPostVoucher and "VOUCHER" messages
                ' as vendor invoices; only the access table, the right and the wording differ.
                Case "Credit Card Charges"

                    If Not MyBase.checkAccess("vPayment", lEntityKey, "gl_postcreditcard") Then Return setResponseAccessDenied()

                    f.RemoveParameters(False)
                    f.AddParameter("@CompanyKey", pLocalCompanyKey)
                    f.AddParameter("@VoucherKey", lEntityKey)
                    f.AddParameter("@UserKey", userKey)
                    f.ExecNonQuery("spGLPostVoucher")
                    If f.ReturnValue < 1 Then
                        sLocalErrorString = fn.GetPostingErrorMessage("VOUCHER", f.ReturnValue, ToLocalDate(sClosingDate, iCulture))
                        MyBase.appendError("Credit Card Charge: " + OverrideNull(selected("Reference")) + " Vendor ID: " + OverrideNull(selected("Company")) + " " + sLocalErrorString, sEntity, lEntityKey)
                    Else
                        fn.LogEvent(userKey, "Credit Card Charge", lEntityKey, "Posted", 0, "Credit Card Charge " + OverrideNull(selected("Reference")) + " was posted", OverrideNull(selected("Reference")), OverrideNull(selected("Company"), OverrideNull(selected("CompanyID"))), 0)
                    End If

                Case "Journal Entries"

                    If Not MyBase.checkAccess("tJournalEntry", lEntityKey, "gl_postjournalentry") Then Return setResponseAccessDenied()

                    f.RemoveParameters(False)
                    f.AddParameter("@CompanyKey", pLocalCompanyKey)
                    f.AddParameter("@JournalEntryKey", lEntityKey)
                    f.AddParameter("@UserKey", userKey)
                    f.ExecNonQuery("spGLPostJournalEntry")
                    If f.ReturnValue < 1 Then
                        sLocalErrorString = fn.GetPostingErrorMessage("GENJRNL", f.ReturnValue, ToLocalDate(sClosingDate, iCulture))
                        MyBase.appendError("Journal Entry: " + OverrideNull(selected("Reference")) + " " + sLocalErrorString, sEntity, lEntityKey)
                    Else
                        ' After a successful post, parameters are cleared before the text command
                        ' runs, which stamps PostCreatedDate in UTC and PostedByKey on the journal
                        ' entry.
                        f.RemoveParameters(False)
                        Dim sPost As String = "Update tJournalEntry set PostCreatedDate = GETUTCDATE(), PostedByKey = " + userKey.ToString + " where JournalEntryKey = " + lEntityKey.ToString
                        f.ExecNonQuery(CommandType.Text, sPost, True)
                        fn.LogEvent(userKey, "Journal Entry", lEntityKey, "Posted", 0, "Journal Entry " + OverrideNull(selected("Reference")) + " was posted", OverrideNull(selected("Reference")), OverrideNull(selected("Company"), OverrideNull(selected("CompanyID"))), 0)
                    End If

                Case "Receipts"

                    If Not MyBase.checkAccess("tCheck", lEntityKey, "gl_postreceipt") Then Return setResponseAccessDenied()

                    f.RemoveParameters(False)
                    f.AddParameter("@CompanyKey", pLocalCompanyKey)
                    f.AddParameter("@CheckKey", lEntityKey)
                    f.AddParameter("@UserKey", userKey)
                    f.ExecNonQuery("spGLPostCheck")
                    If f.ReturnValue < 1 Then
                        sLocalErrorString = fn.GetPostingErrorMessage("RECEIPT", f.ReturnValue, ToLocalDate(sClosingDate, iCulture))
                        MyBase.appendError("Client Receipt: " + OverrideNull(selected("Reference")) + " Client ID: " + OverrideNull(selected("Company")) + " " + sLocalErrorString, sEntity, lEntityKey)
                    Else
                        fn.LogEvent(userKey, "Receipt", lEntityKey, "Posted", 0, "Receipt " + OverrideNull(selected("Reference")) + " was posted", OverrideNull(selected("Reference")), OverrideNull(selected("Company"), OverrideNull(selected("CompanyID"))), 0)
                    End If

                Case "Client Invoices"

                    If Not MyBase.checkAccess("tInvoice", lEntityKey, "gl_postclientinvoice") Then Return setResponseAccessDenied()

                    f.RemoveParameters(False)
                    f.AddParameter("@CompanyKey", pLocalCompanyKey)
                    f.AddParameter("@InvoiceKey", lEntityKey)
                    f.AddParameter("@UserKey", userKey)
                    f.ExecNonQuery("spGLPostInvoice")
                    If f.ReturnValue < 1 Then
                        sLocalErrorString = fn.GetPostingErrorMessage("INVOICE", f.ReturnValue, ToLocalDate(sClosingDate, iCulture))
                        MyBase.appendError("Client Invoice: " + OverrideNull(selected("Reference")) + "  Client ID: " + OverrideNull(selected("Company")) + " " + sLocalErrorString, sEntity, lEntityKey)
                    Else
                        fn.LogEvent(userKey, "Client Invoice", lEntityKey, "Posted", 0, "Client Invoice " + OverrideNull(selected("Reference")) + " was posted", OverrideNull(selected("Reference")), OverrideNull(selected("Company"), OverrideNull(selected("CompanyID"))), 0)
                        ' A nonzero AvalaraEnabled preference commits the invoice's tax
                        ' transaction right after a successful post; posting failures never reach
                        ' this step.
                        If lAvalaraEnabled <> 0 Then
                            'script to commitTransaction instantly once posted , avalara
                            f.RemoveParameters(False)
                            f.AddParameter("@InvoiceKey", lEntityKey)
                            ' The invoice is reloaded with sptInvoiceGet and turned into an
                            ' ASObject so that AdvanceBill, GLCompanyKey and the rest of the row
                            ' reach commitTransaction.
                            Dim row As DataRow = f.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")
                            Dim InvoiceData As ASObject = getASObjectFromDataRow(row, False)
                            ' Invoices whose AdvanceBill is nonzero are skipped, so only
                            ' non-advance bills are committed.
                            If OverrideBlank(InvoiceData("AdvanceBill"), 0L) = 0 Then
                                Dim [lib] As New AvalaraAvaTax(companyKey, userKey, OverrideBlank(InvoiceData("GLCompanyKey"), 0L), False)
                                Dim avtaxresponse As New AvaTaxResponse(Nothing)
                                avtaxresponse = [lib].commitTransaction(InvoiceData)
                            End If
                        End If
                    End If

                Case "Payments"

                    If Not MyBase.checkAccess("tPayment", lEntityKey, "gl_postpayment") Then Return setResponseAccessDenied()

                    f.RemoveParameters(False)
                    f.AddParameter("@CompanyKey", pLocalCompanyKey)
                    f.AddParameter("@PaymentKey", lEntityKey)
                    f.AddParameter("@UserKey", userKey)
                    f.ExecNonQuery("spGLPostPayment")
                    If f.ReturnValue < 1 Then
                        sLocalErrorString = fn.GetPostingErrorMessage("PAYMENT", f.ReturnValue, ToLocalDate(sClosingDate, iCulture))
                        MyBase.appendError("Vendor Payment: " + OverrideNull(selected("Reference")) + " Vendor ID: " + OverrideNull(selected("Company")) + " " + sLocalErrorString, sEntity, lEntityKey)
                    Else
                        fn.LogEvent(userKey, "Payment", lEntityKey, "Posted", 0, "Payment " + OverrideNull(selected("Reference")) + " was posted", OverrideNull(selected("Reference")), OverrideNull(selected("Company"), OverrideNull(selected("CompanyID"))), 0)
                    End If

            End Select
            ' Only when this request appended no error is the entity echoed in the response and
            ' the notification sent.
            If Not MyBase.errorsExist Then
                response("Entity") = sEntity
                response("EntityKey") = lEntityKey

                Dim oData As New ASObject
                oData("Entity") = sEntity
                oData("EntityKey") = lEntityKey
                ' The notification is raised under the event name "postedTransactions" with the
                ' entity name and key as its payload.
                realTimeNotification(Me.companyKey, Me.loggedUserKey, "postedTransactions", oData)
            End If
        Catch ex As Exception
            ' Any exception, whether from a posting procedure, the text update or the tax commit,
            ' becomes an error entry for this entity. If it happens before the notification, no
            ' notification is sent.
            MyBase.appendError(ex.Message, sEntity, lEntityKey)
        End Try

        ' setResponse builds the reply, which carries any appended errors as well as the echoed
        ' entity on success.
        Return setResponse()
    End Function


End Class

End Namespace
