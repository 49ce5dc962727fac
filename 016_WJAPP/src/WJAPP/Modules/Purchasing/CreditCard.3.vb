' Two remote-callable handlers on the partial CreditCard class. One inserts a new credit card
' charge voucher; the other updates an existing voucher header. Both run initRequest and then
' checkAccess, and return early if either fails. updateDataForAddScreen reads the "header" object
' from parms and turns each field into a stored-procedure parameter, defaulting blank values. It
' runs sptVoucherInsertCC and reads the return value as either an error code or the new key. It
' then logs the insert, may email the approver, and calls projectRollup after resetting the shared
' htProjectKeys table. Both handlers put the resulting key in the response.
#Region "Imports"
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
#End Region

Namespace WJAPP.Modules.Purchasing
Partial Public Class CreditCard
    Inherits RemoteObjectHandler
    Implements IValidation

    ''' <summary>
    ''' Adds a charge from the "header" object and always returns the response with "key" set.
    ''' Failures are appended to the response as errors rather than thrown.
    ''' </summary>
    Public Function updateDataForAddScreen(ByVal request As ASObject) As ASObject
        ' Initialization must succeed before parms is read; on failure, the response it prepared
        ' is returned unchanged.
        If Not Me.initRequest(request, True, False) Then
            Return Me.response
        End If

        ' The user session is loaded only so LogEvent can record who inserted the charge.
        Dim uSess As New DBSession
        uSess.Load("user", Me.userKey, False)
        Dim voucher As ASObject
        voucher = parms("header")

        ' Access is checked with key 0 because no voucher exists yet.
        If Not Me.checkAccess("tVoucher", 0, "purch_usecreditcard", True, False, False, "") Then
            Return Me.setResponseAccessDenied()
        End If

        ' A blank or missing ProjectKey becomes 0, which leaves htProjectKeys empty.
        Dim v_ProjectKey As Long = u.OverrideBlank(voucher("ProjectKey"), 0L, "")

        Dim vKey As Long = 0
        Dim InvoiceNumber As String = ""

        ' htProjectKeys is class state, so it is cleared on every call before projectRollup runs;
        ' afterwards it holds at most this voucher's project.
        If htProjectKeys Is Nothing Then htProjectKeys = New Hashtable
        htProjectKeys.Clear()
        If v_ProjectKey > 0 Then
            If htProjectKeys.ContainsKey(v_ProjectKey) = False Then
                htProjectKeys.Add(v_ProjectKey, v_ProjectKey)
            End If
        End If

        Try
            ' Clears parameters left on the shared db object by earlier commands before the
            ' insert's list is built.
            Me.db.RemoveParameters(False)
            Me.db.AddParameter("@CompanyKey", Me.companyKey, 0, 0)
            ' Keys default to 0 when blank and pass through DBValue with 0L. BoughtByKey,
            ' BoughtFromKey, VoucherType and OpeningTransaction skip DBValue and are sent as the
            ' raw defaulted value.
            Me.db.AddParameter("@ClientKey", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("ClientKey"), 0L, ""), 0L), 0, 0)
            Me.db.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("GLCompanyKey"), 0L, ""), 0L), 0, 0)
            Me.db.AddParameter("@CreatedByKey", Me.userKey, 0, 0)
            Me.db.AddParameter("@APAccountKey", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("APAccountKey"), 0L, ""), 0L), 0, 0)
            Me.db.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 100, DBValue(OverrideBlank(voucher("InvoiceNumber"))), 0, 0)
            Me.db.AddParameter("@BoughtByKey", SqlDbType.Int, 16, OverrideBlank(voucher("BoughtByKey"), 0L, ""), 0, 0)
            Me.db.AddParameter("@BoughtFromKey", SqlDbType.Int, 16, OverrideBlank(voucher("BoughtFromKey"), 0L, ""), 0, 0)
            Me.db.AddParameter("@BoughtFrom", SqlDbType.VarChar, 250, OverrideBlank(voucher("BoughtFrom"), ""), 0, 0)
            Me.db.AddParameter("@Description", OverrideBlank(voucher("ShortDescription"), ""), 0, 0)
            Me.db.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, 16, DBDateValue(voucher("InvoiceDate"), True), 0, 0)
            Me.db.AddParameter("@VoucherType", SqlDbType.Int, 16, OverrideBlank(voucher("VoucherType"), 0L, ""), 0, 0)
            Me.db.AddParameter("@SalesTaxKey", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("SalesTaxKey"), 0L, "")), 0, 0)
            Me.db.AddParameter("@SalesTax2Key", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("SalesTax2Key"), 0L, "")), 0, 0)
            Me.db.AddParameter("@ItemKey", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("ItemKey"), 0L, ""), 0L), 0, 0)
            ' Quantities and money amounts default to 0.0 and are passed the extra argument 2.
            Me.db.AddParameter("@Quantity", SqlDbType.Decimal, 16, DBValue(OverrideBlank(voucher("Quantity"), 0.0#, "", 2)), 0, 0)
            Me.db.AddParameter("@UnitCost", SqlDbType.Money, 16, DBValue(OverrideBlank(voucher("UnitCost"), 0.0#, "", 2)), 0, 0)
            Me.db.AddParameter("@TotalCost", SqlDbType.Money, 16, DBValue(OverrideBlank(voucher("TotalCost"), 0.0#, "", 2)), 0, 0)
            Me.db.AddParameter("@Billable", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(voucher("Billable"), 0L, "")), 0, 0)
            Me.db.AddParameter("@Markup", SqlDbType.Decimal, 16, DBValue(OverrideBlank(voucher("Markup"), 0.0#, "", 2)), 0, 0)
            Me.db.AddParameter("@UnitRate", SqlDbType.Money, 16, DBValue(OverrideBlank(voucher("UnitRate"), 0.0#, "", 2)), 0, 0)
            Me.db.AddParameter("@BillableCost", SqlDbType.Money, 16, DBValue(OverrideBlank(voucher("BillableCost"), 0.0#, "", 2)), 0, 0)
            Me.db.AddParameter("@ShortDescription", SqlDbType.VarChar, 500, OverrideBlank(voucher("ShortDescription"), ""), 0, 0)
            Me.db.AddParameter("@ProjectKey", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("ProjectKey"), 0L, ""), 0L), 0, 0)
            Me.db.AddParameter("@TaskKey", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("TaskKey"), 0L, ""), 0L), 0, 0)
            Me.db.AddParameter("@ClassKey", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("ClassKey"), 0L, ""), 0L), 0, 0)
            Me.db.AddParameter("@OfficeKey", DBValue(OverrideBlank(voucher("OfficeKey"), 0L, ""), 0L), 0, 0)
            Me.db.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, OverrideBlank(voucher("OpeningTransaction"), 0L, ""), 0, 0)
            Me.db.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, DBDateValue(voucher("PostingDate"), True), 0, 0)
            Me.db.AddParameter("@DepartmentKey", DBValue(OverrideBlank(voucher("DepartmentKey"), 0L, ""), 0L), 0, 0)
            Me.db.AddParameter("@ExpenseAccountKey", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("ExpenseAccountKey"), 0L, ""), 0L), 0, 0)
            Me.db.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, DBValue(OverrideBlank(voucher("SalesTax1Amount"), 0.0#, "", 2)), 0, 0)
            Me.db.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, DBValue(OverrideBlank(voucher("SalesTax2Amount"), 0.0#, "", 2)), 0, 0)
            Me.db.AddParameter("@Taxable", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(voucher("Taxable"), 0L, "")), 0, 0)
            Me.db.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(voucher("Taxable2"), 0L, "")), 0, 0)
            Me.db.AddParameter("@Receipt", SqlDbType.TinyInt, 16, DBValue(OverrideBlank(voucher("Receipt"), 0L, "")), 0, 0)
            Me.db.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("ApprovedByKey"), 0L, ""), 0L), 0, 0)
            Me.db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(voucher("CurrencyID"), "")), 0, 0)
            ' Exchange rates default to 1.0 rather than 0, take 6 as the extra argument, and
            ' declare precision 24 and scale 7.
            Me.db.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(voucher("ExchangeRate"), 1.0#, "", 6), 24, 7)
            Me.db.AddParameter("@PCurrencyID", SqlDbType.VarChar, 10, DBValue(OverrideBlank(voucher("PCurrencyID"), "")), 0, 0)
            Me.db.AddParameter("@PExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(voucher("PExchangeRate"), 1.0#, "", 6), 24, 7)
            Me.db.AddParameter("@PTotalCost", SqlDbType.Money, 16, DBValue(OverrideBlank(voucher("PTotalCost"), 0.0#, "", 2)), 0, 0)
            Me.db.AddParameter("@Exclude1099", SqlDbType.Money, 16, DBValue(OverrideBlank(voucher("Exclude1099"), 0.0#, "", 2)), 0, 0)
            ' RecalcAmounts defaults to 1 when the client omits it.
            Me.db.AddParameter("@RecalcAmounts", SqlDbType.Int, 16, DBValue(OverrideBlank(voucher("RecalcAmounts"), 1.0#, "", 2)), 0, 0)
            ' GrossAmount falls back to BillableCost when it is blank or zero. For example,
            ' GrossAmount "" with BillableCost 120.50 sends 120.50, while GrossAmount 99 sends 99.
            If OverrideBlank(voucher("GrossAmount"), 0.0#, "", 2) = 0.0# Then
                Me.db.AddParameter("@GrossAmount", SqlDbType.Money, 16, DBValue(OverrideBlank(voucher("BillableCost"), 0.0#, "", 2)), 0, 0)
            Else
                Me.db.AddParameter("@GrossAmount", SqlDbType.Money, 16, DBValue(OverrideBlank(voucher("GrossAmount"), 0.0#, "", 2)), 0, 0)
            End If
            Me.db.AddParameter("@GLCExchangeRate", SqlDbType.Decimal, 16, OverrideBlank(voucher("GLCExchangeRate"), 1.0#, "", 6), 24, 7)

            ' The procedure's return value doubles as the result: a negative value is an error
            ' code, otherwise it is the new voucher key.
            Me.db.ExecNonQuery("sptVoucherInsertCC")

            ' Each listed code (-1, -1001 to -1005, -2001 to -2003) is appended as its own number
            ' string, and any other negative value gets a generic message. In all these cases vKey
            ' stays 0.
            If Me.db.ReturnValue < 0 Then
                If Me.db.ReturnValue = -1 Then
                    Me.appendError("-1", "row", "", "")
                ElseIf Me.db.ReturnValue = -1001 Then
                    Me.appendError("-1001", "row", "", "")
                ElseIf Me.db.ReturnValue = -1002 Then
                    Me.appendError("-1002", "row", "", "")
                ElseIf Me.db.ReturnValue = -1003 Then
                    Me.appendError("-1003", "row", "", "")
                ElseIf Me.db.ReturnValue = -1004 Then
                    Me.appendError("-1004", "row", "", "")
                ElseIf Me.db.ReturnValue = -1005 Then
                    Me.appendError("-1005", "row", "", "")
                ElseIf Me.db.ReturnValue = -2001 Then
                    Me.appendError("-2001", "row", "", "")
                ElseIf Me.db.ReturnValue = -2002 Then
                    Me.appendError("-2002", "row", "", "")
                ElseIf Me.db.ReturnValue = -2003 Then
                    Me.appendError("-2003", "row", "", "")
                Else
                    Me.appendError("An Error occurred While inserting the vendor invoice", "row", "", "")
                End If
            Else
                ' A return value of 0 also lands here, so an insert reporting 0 is logged and
                ' returns key 0.
                vKey = Me.db.ReturnValue

                ' The log entry uses the invoice number and VendorID as sent in the request, not
                ' as stored.
                f.LogEvent(uSess, "Credit Card Charge", vKey,
                    ACTION_INSERTED, 0, "Credit Card Charge " & OverrideBlank(voucher("InvoiceNumber")) & " was inserted",
                    OverrideBlank(voucher("InvoiceNumber")),
                    OverrideBlank(voucher("VendorID")), 0)

                Dim vRow As DataRow
                ' This local response shadows Me.response and only feeds processEmailPage, so
                ' "aid" and "approverKey" never reach the caller.
                Dim response As ASObject = New ASObject
                Dim emailer As EmailV2 = New EmailV2(companyKey, userKey)
                Dim mails As ASObject = New ASObject

                Dim s, invoice As String
                Dim optApprovalReq, appKey As Long
                Dim row, appRow As DataRow
                Me.db.RemoveParameters(False)
                Me.db.AddParameter("@VoucherKey", vKey, 0, 0)
                ' Re-reads the saved voucher so the invoice number and approver come from what was
                ' stored.
                row = Me.db.ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptVoucherGet")
                invoice = u.OverrideNull(row("InvoiceNumber"))
                appKey = u.OverrideNull(row("ApprovedByKey"), 0)

                Dim preferences As ASObject = u.getASObjectFromDataRow(f.GetPreferenceRow(companyKey), False)
                ' A blank SendCCApproverEmail preference becomes 0, which disables the approver
                ' email.
                optApprovalReq = u.OverrideBlank(preferences("SendCCApproverEmail"), 0, "")
                Me.db.RemoveParameters(False)
                Me.db.AddParameter("@VoucherKey", vKey, 0, 0)
                ' vRow supplies BoughtFrom and InvoiceNumber as merge fields for the email page.
                vRow = Me.db.ExecuteDataRow("sptVoucherGet")
                ' Email is sent only when an approver is set, the approver is not the user
                ' entering the charge, and the preference is 1. For example, appKey 42, userKey 7
                ' and preference 1 sends; userKey 42 does not. And evaluates all three conditions.
                If appKey > 0 And userKey <> appKey And optApprovalReq = 1 Then
                    With emailer
                        If optApprovalReq = 1 Then
                            response("aid") = "purchasing.creditcards.edit"
                            appRow = f.GetUserRow(appKey)
                            s = u.OverrideNull(appRow("Email"))
                            response("approverKey") = u.OverrideNull(appKey, 0)
                            mails("vendorName") = vRow("BoughtFrom")
                            mails("invoiceNumber") = vRow("InvoiceNumber")
                            ' Recipient, sender and subject are set, and the mail sent, only when
                            ' processEmailPage returns a positive value.
                            If .processEmailPage(EmailV2.EmailType.eAuthRequired, vKey,
                                response, False, mails) > 0 Then
                                .addTo(s, "")
                                .from = Me.userEmail
                                ' The subject is two localized pieces wrapped around the stored
                                ' invoice number.
                                .subject = .localizeSubject("|45911|Credit Card Charge |", EmailV2.EmailType.eAuthRequired) &
                                    invoice & .localizeSubject("|45912| has been generated for your review|", EmailV2.EmailType.eAuthRequired)
                                .sendMail("", "", 0, "", 0, True, True)
                            End If
                        End If

                    End With
                End If

            End If

            ' projectRollup runs after both the success path and the stored-procedure error path.
            ' An exception from it is appended like any other.
            projectRollup()
        Catch ex As Exception
            ' vKey keeps whatever value it had, so an exception raised after a successful insert
            ' still returns the new key alongside the error.
            Me.appendError(ex.Message, "row", "", "")
        End Try

        Me.response("key") = vKey

        Return Me.setResponse()
    End Function

    ''' <summary>
    ''' Updates a voucher header from the "voucher" object. Access is checked against its
    ''' VoucherKey, with blank becoming 0.
    ''' </summary>
    Public Function updateHeader(ByVal request As ASObject) As ASObject
        If Not Me.initRequest(request, True, False) Then
            Return Me.response
        End If

        Dim voucherData As ASObject = parms("voucher")

        If Not Me.checkAccess("tVoucher", OverrideBlank(voucherData("VoucherKey"), 0, ""),
         "purch_usecreditcard", True, False, False, "") Then
            Return Me.setResponseAccessDenied()
        End If

        ' The key returned by updateVoucherHeader is reported to the caller as it is.
        Dim vKey As Long = updateVoucherHeader(voucherData)

        Me.response("key") = vKey

        Return Me.setResponse()
    End Function

End Class

End Namespace
