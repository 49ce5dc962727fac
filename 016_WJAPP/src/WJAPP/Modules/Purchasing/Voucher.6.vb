' Handles the vendor invoice (voucher) requests: deleting a voucher with its attachments, saving a
' header and its lines in one transaction, loading custom field sets, submitting for approval, and
' approving, which may pass the voucher on to a super approver. Each public method starts with
' initRequest, reads its input from parms, records problems through appendError, and ends with
' setResponse. Later steps check errorsExist, so a failure stops the work that follows it. In
' updateData the steps run in a fixed order: header, lines, taxes, commit, then approval and
' posting, rollup and exchange-rate refresh outside the transaction. approve can call setApprover
' and submitForApproval on the same request object.
Imports com.TheSilentGroup

Namespace WJAPP.Modules.Purchasing

    Partial Public Class Voucher
        Inherits GALTEVIO.Framework.TransactionEntryBase
        Implements GALTEVIO.Framework.IValidation

#Region "Private variables"

#End Region
        ''' <summary>
        ''' Reads the invoice number, total, vendor, project and void link before sptVoucherDelete
        ''' runs, because the log text and the void event below need those values. If sptVoucherGet
        ''' finds no row, the request ends through setResponse without adding an error.
        ''' </summary>
        Public Overrides Function deleteData(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim lVoucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")

            If Not checkAccess("tVoucher", lVoucherKey, "", True, False, False, "") Then Return setResponseAccessDenied()

            Dim ln As New GALTEVIO.Framework.Functions

            Dim sInvoiceNumber As String = ""
            Dim sVendorID As String = ""

            Dim dVoucherTotal As Double = 0
            Dim sLogComments As String = ""
            Dim lProjectKey As Long
            Dim lVoidVoucherKey As Long = 0

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)
            Dim dr As DataRow = d.ExecuteDataRow("sptVoucherGet")

            If dr Is Nothing Then Return setResponse()

            sInvoiceNumber = u.OverrideNull(dr.Item("InvoiceNumber"))
            dVoucherTotal = u.OverrideNull(dr.Item("VoucherTotal"), 0, 2)
            sVendorID = u.OverrideNull(dr.Item("VendorID"))
            lProjectKey = u.OverrideNull(dr.Item("ProjectKey"), 0)
            ' VoidVoucherKey links this voucher to another voucher. After a successful delete, a
            ' void event is logged against that linked voucher.
            lVoidVoucherKey = u.OverrideBlank(dr.Item("VoidVoucherKey"), 0, "")

            d.CommandTimeOut = 300
            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)

            d.ExecNonQuery("sptVoucherDelete")
            Dim lStatus As Long = d.ReturnValue

            ' Return codes -1, -2 and -3 each go to appendError with the code itself as the
            ' message, so the caller gets the number and not a sentence. Any other negative code
            ' adds no error, and the steps in the Else branch are skipped.
            If lStatus < 0 Then
                Select Case lStatus
                    Case -1
                        appendError("-1", "row", "", "")
                    Case -2
                        appendError("-2", "row", "", "")
                    Case -3
                        appendError("-3", "row", "", "")
                End Select

            Else
                ' Attachments, logging, voucherUpdatedRTN and the notification update run only
                ' when the delete returned zero or more.
                deleteAttachments(lVoucherKey)
                ' log the voucher deletion
                sLogComments = "Vendor Invoice " & sInvoiceNumber & " was deleted"
                ' For example, invoice A12 with total 150.5 gives "Vendor Invoice A12 was deleted
                ' (Total:  150.5)", with two spaces after the colon.
                sLogComments = sLogComments & " (Total: " & " " & dVoucherTotal & ")"

                ln.LogEvent(userKey, "Vendor Invoice", lVoucherKey, ACTION_DELETED, lProjectKey, sLogComments, sInvoiceNumber, sVendorID, 0)
                ' Logs an extra event only when a linked voucher exists and is a different
                ' voucher. A VoidVoucherKey of 0, or one equal to lVoucherKey, logs nothing more.
                If lVoidVoucherKey > 0 And lVoucherKey <> lVoidVoucherKey Then
                    sLogComments = "Vendor Invoice " & sInvoiceNumber & " was voided"
                    sLogComments = sLogComments & " (Total: " & " " & dVoucherTotal & ")"
                    ln.LogEvent(userKey, "Vendor Invoice", lVoidVoucherKey, ACTION_VOIDED, lProjectKey, sLogComments, sInvoiceNumber, sVendorID, 0)
                End If
                voucherUpdatedRTN(lVoucherKey)
                u.notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.PurchasingInvoice, lVoucherKey, "deleted", True)
            End If

            Return setResponse()
        End Function

        ''' <summary>
        ''' Gets the voucher's attachments from sptVoucherGetAttachments and passes each
        ''' AttachmentKey to DeleteAttachment with the company and user. When d.Populated is false,
        ''' the loop is skipped.
        ''' </summary>
        Private Sub deleteAttachments(ByVal voucherKey As Long)

            Dim lAttachmentKey As Long
            Dim ln As New GALTEVIO.Framework.Functions

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", voucherKey, 0, 0)
            Dim ds As DataView = d.ExecuteDataView("sptVoucherGetAttachments")
            If d.Populated Then
                For Each ds0 As Object In ds
                    lAttachmentKey = u.OverrideNull(ds0("AttachmentKey"), 0)
                    ln.DeleteAttachment(lAttachmentKey, companyKey, userKey)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Saves the header and then the lines inside one transaction. Any header failure, line
        ''' error or exception rolls the transaction back. After the commit, a new voucher may be
        ''' approved and posted, and then the project rollup, exchange-rate refresh and event log
        ''' run outside the transaction.
        ''' </summary>
        Public Overrides Function updateData(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            If Not hasRight("purch_editvoucher", True) Then Return setResponseAccessDenied()

            Dim data As Fluorine.ASObject = parms("Voucher")
            Dim lineData As Fluorine.ASObject = parms("lines")

            Dim isNewVoucher As Boolean = u.OverrideBlank(data("AddVoucher"), False, "")

            Dim bApproveVoucher As Boolean = u.OverrideBlank(data(ACTION_POSTED), False, "")
            Dim bPostVoucher As Boolean = u.OverrideBlank(data(ACTION_APPROVED), False, "")

            ' A missing or non-positive VoucherKey forces the new-voucher path even when
            ' AddVoucher is false. For a new voucher, both rollback paths reset the key to 0, so
            ' the caller is never given a key for rows that were undone.
            If u.OverrideBlank(data("VoucherKey"), 0, "") <= 0 Then isNewVoucher = True
            bImport = True
            response("validationPassed") = 1
            d.BeginTransaction()
            ' Cleared by both rollback paths, so that the commit further down is skipped once a
            ' rollback has happened.
            Dim voucherTransactionBeganOK As Boolean = True

            Dim lVoucherKey As Long
            Dim lastExchangeRate As Integer

            Try
                ' Lines are processed only when the header save returned a positive key and no
                ' error was recorded. Otherwise headerFailed is set for the caller.
                lVoucherKey = updateVoucherHeader(data)
                If Not errorsExist And lVoucherKey > 0 Then
                    Dim dmVoucherLine As New GALTEVIO.Framework.DataManager(lineData)
                    ' Gives every line the header's key as its VoucherKey parent, so lines of a
                    ' new voucher attach to the key that was just created. updateLine serves two
                    ' of the updateDM callbacks and deleteLine the third. The key map is returned
                    ' to the caller.
                    dmVoucherLine.setParentKey("VoucherKey", 0, lVoucherKey)
                    response("keyMap") = updateDM(dmVoucherLine, "Lines", "VoucherDetailKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine, True)
                Else
                    response("headerFailed") = 1
                End If

                If errorsExist Or lVoucherKey <= 0 Then
                    d.RollbackTransaction()
                    voucherTransactionBeganOK = False
                    If isNewVoucher Then lVoucherKey = 0
                    If response("errors").count > 0 Then
                        ' Only the first error's type is checked, but when it is
                        ' voucherUpdateDetail every error is wrapped. Each error becomes a details
                        ' entry whose ChildGridKey is its rowIndex and which holds that error,
                        ' with entity set to its errorType. The errors list is then replaced by
                        ' one "not imported" error. For example, failures on rows 3 and 5 give two
                        ' details entries keyed 3 and 5.
                        If u.OverrideNull(response("errors")(0)("errorType"), "") = "voucherUpdateDetail" Then
                            Dim lines As ArrayList = New ArrayList
                            For iLoop1 As Integer = 0 To response("errors").Count - 1
                                Dim parentLine As Fluorine.ASObject = New Fluorine.ASObject
                                Dim details As ArrayList = New ArrayList
                                Dim line As Fluorine.ASObject = response("errors")(iLoop1)
                                line("ChildGridKey") = response("errors")(iLoop1)("rowIndex")
                                line("entity") = response("errors")(iLoop1)("errorType")
                                details.Add(line)
                                parentLine.Add("errors", details)
                                parentLine("ChildGridKey") = response("errors")(iLoop1)("rowIndex")
                                lines.Add(parentLine)
                            Next
                            response("details") = lines.ToArray
                            response("errors") = New ArrayList
                            appendError("not imported", "voucher", 0, "")
                        End If
                    End If
                End If

                ' Still inside the transaction, sptVoucherDetailUpdateTaxes runs with a detail key
                ' of 0, zero tax amounts and RollupToHeader 1 for the saved voucher.
                If Not errorsExist And lVoucherKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@VoucherDetailKey", SqlDbType.Int, 16, 0, 0, 0)
                    d.AddParameter("@VoucherKey", SqlDbType.Int, 16, lVoucherKey, 0, 0)
                    d.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, 0, 0, 0)
                    d.AddParameter("@SalesTax1Amount", SqlDbType.Money, 16, 0, 0, 0)
                    d.AddParameter("@SalesTax2Amount", SqlDbType.Money, 16, 0, 0, 0)
                    d.AddParameter("@RollupToHeader", SqlDbType.Int, 16, 1, 0, 0)
                    d.ExecNonQuery("sptVoucherDetailUpdateTaxes")

                End If
            Catch ex As Exception
                ' An exception also rolls back, clears the key of a new voucher and records the
                ' message, so the commit below is skipped.
                d.RollbackTransaction()
                voucherTransactionBeganOK = False
                If isNewVoucher Then lVoucherKey = 0
                appendError(ex.Message, "row", "", "")
            End Try

            ' Commits only when neither rollback path ran.
            If voucherTransactionBeganOK Then d.CommitTransaction()

            response("VoucherKey") = lVoucherKey

            ' Runs only for new vouchers and only after the commit. A failure here adds an error
            ' but the saved voucher stays. bApproveVoucher leads to approve and then post;
            ' bPostVoucher leads to approve only.
            If Not errorsExist And isNewVoucher Then
                Try
                    If bApproveVoucher Then
                        approve(lVoucherKey)
                        Dim sVendorID As String = u.OverrideBlank(data("VendorID"), "")
                        post(lVoucherKey, u.OverrideBlank(data("InvoiceNumber")), u.OverrideBlank(data("GLCompanyKey"), 0, ""), sVendorID)

                    ElseIf bPostVoucher Then
                        approve(lVoucherKey)
                    End If
                Catch ex As Exception
                    appendError(ex.Message, "row", "", "")
                End Try

            End If

            Try
                ' Everything in this block runs after the commit, so an exception here reports an
                ' error while the saved voucher remains.
                If Not errorsExist And lVoucherKey > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@Entity", SqlDbType.VarChar, 50, "tVoucher", 0, 0)
                    d.AddParameter("@EntityKey", SqlDbType.Int, 16, lVoucherKey, 0, 0)
                    d.AddParameter("@RecalcAll", SqlDbType.Int, 16, 0, 0, 0)
                    d.AddParameter("@ApprovedOnly", SqlDbType.Int, 16, 0, 0, 0)
                    d.ExecNonQuery("sptProjectRollupUpdateEntity")

                    If lVoucherKey > 0 Then
                        d.RemoveParameters(False)
                        d.AddParameter("@voucherKey", lVoucherKey, 0, 0)
                        Dim sql1 As String = "select SalesTaxKey, SalesTax2Key, ExchangeRate from tVoucher (nolock) where VoucherKey = @voucherKey"
                        Dim currExRow As DataRow = d.ExecuteDataRow(CommandType.Text, sql1)
                        ' Compares the caller's ExchangeRate with the stored rate at 7 decimal
                        ' places. lastExchangeRate is used as a flag: 1 means they differ. For
                        ' example, 1.2500000 against 1.2500001 sets the flag, which starts
                        ' spCurrencyRefreshExchangeRateOnLines and then
                        ' orderCalcAmountoBillOnApplied.
                        If u.OverrideBlank(data("ExchangeRate"), 0.0, "", 7) <> u.OverrideNull(currExRow("ExchangeRate"), 0.0, 7) Then
                            lastExchangeRate = 1
                        End If
                    End If
                    If lastExchangeRate = 1 Then
                        d.RemoveParameters(False)
                        d.AddParameter("@Entity", "tVoucher", 0, 0)
                        d.AddParameter("@EntityKey", lVoucherKey, 0, 0)
                        d.ExecNonQuery("spCurrencyRefreshExchangeRateOnLines")
                        orderCalcAmountoBillOnApplied(lVoucherKey)
                    End If

                    Dim sInvoiceNumber As String = u.OverrideBlank(data("InvoiceNumber"), "")
                    Dim sVendorID As String = u.OverrideBlank(data("VendorID"), "")
                    Dim sLogComments As String
                    If isNewVoucher Then
                        sLogComments = "Invoice " & sInvoiceNumber & " was inserted "
                    Else
                        sLogComments = "Invoice " & sInvoiceNumber & " was updated "
                    End If

                    Dim lProjectKey As Long = u.OverrideBlank(data("ProjectKey"), 0, "")
                    f.LogEvent(userKey, "Vendor Invoice", lVoucherKey, ACTION_INSERTED, lProjectKey, sLogComments, sInvoiceNumber, sVendorID, 0)
                    voucherUpdatedRTN(lVoucherKey)
                End If
            Catch ex As Exception
                appendError(ex.Message, "row", "", "")
            End Try

            Return setResponse()

        End Function

        ''' <summary>
        ''' Looks up the purchase order type to get its header and detail field set keys and the
        ''' detail set name, then loads both field sets into data. A key of 0 or less, or a type
        ''' that is not found, leaves both keys at 0 and the name empty, and loadCF is still called
        ''' with those zeros.
        ''' </summary>
        Public Function getPOTypeCF(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim lPurchaseOrderTypeKey As Long = u.OverrideBlank(parms("purchaseOrderTypeKey"), 0, "")

            Dim lVoucherFieldset As Long
            Dim lVoucherDetailFieldset As Long

            Dim detailFieldSetName As String = ""

            If lPurchaseOrderTypeKey > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderTypeKey", lPurchaseOrderTypeKey, 0, 0)
                Dim dr As DataRow = d.ExecuteDataRow("sptPurchaseOrderTypeGet")
                If d.Populated Then
                    lVoucherFieldset = u.OverrideNull(dr("HeaderFieldSetKey"), 0)
                    lVoucherDetailFieldset = u.OverrideNull(dr("DetailFieldSetKey"), 0)
                    detailFieldSetName = u.OverrideNull(dr("DetailFieldSetName"), "")
                End If

            End If
            'used to load up custom fields based on POTypeKey selected which will affect the voucher
            Dim cf2 As New GALTEVIO.Framework.CFManager

            ' Passes True as the third loadCF argument, the same value getLineTypeCF uses when
            ' requiredOnly is 1.
            data("CF") = cf2.loadCF(lVoucherFieldset, 0, True, CInt(userKey), "", False, 0)
            data("CF_Detail") = cf2.loadCF(lVoucherDetailFieldset, 0, True, CInt(userKey), "", False, 0)
            data("HeaderFieldSetKey") = lVoucherFieldset
            data("DetailFieldSetKey") = lVoucherDetailFieldset

            data("DetailFieldSetName") = detailFieldSetName

            Return setResponse()
        End Function

        ''' <summary>
        ''' Loads the custom fields of one field set. A requiredOnly of 1 passes True as loadCF's
        ''' third argument, and any other value passes False.
        ''' </summary>
        Public Function getLineTypeCF(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim lFieldsetKey As Long = u.OverrideBlank(parms("fieldsetKey"), 0, "")
            Dim requiredOnly As Long = u.OverrideBlank(parms("requiredOnly"), 0, "")

            Dim cf2 As New GALTEVIO.Framework.CFManager
            If requiredOnly = 1 Then
                data("CF") = cf2.loadCF(lFieldsetKey, 0, True, CInt(userKey), "", False, 0)
            Else
                data("CF") = cf2.loadCF(lFieldsetKey, 0, False, CInt(userKey), "", False, 0)
            End If


            Return setResponse()
        End Function

        ''' <summary>
        ''' Sets the voucher to status 2 through sptVoucherUpdateStatus, with a null ApprovedDate
        ''' and the caller as submitter. It then logs the event, calls voucherUpdatedRTN, may email
        ''' the approver, and updates notifications. approve also calls it, with a request whose
        ''' parameters it has filled in.
        ''' </summary>
        Public Function submitForApproval(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim lVoucherKey As Long = u.OverrideBlank(parms("VoucherKey"), 0, "")

            If Not checkAccess("tVoucher", lVoucherKey, "", True, False, False, "") Then Return setResponseAccessDenied()
            'send email
            'also make a Log Event
            'also insert into Notifications

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", lVoucherKey, 0, 0)

            ' The approver is the voucher's ApprovedByKey. When no row is found, approvedByKey
            ' stays 0 and GetUserRow is asked for user 0.
            Dim dr As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")
            Dim approvedByKey As Long = 0
            Dim projectKey As Long
            Dim sVendorID As String = ""
            Dim sInvoiceNumber As String = ""

            If Not IsNothing(dr) Then
                approvedByKey = u.OverrideNull(dr.Item("ApprovedByKey"), 0)
                projectKey = u.OverrideBlank(dr.Item("ProjectKey"), 0, "")
                sVendorID = u.OverrideBlank(dr.Item("VendorID"))
                sInvoiceNumber = u.OverrideBlank(dr.Item("InvoiceNumber"))
            End If
            Dim _drUser As DataRow = f.GetUserRow(approvedByKey)

            Dim approverEmail As String = ""
            If Not IsNothing(_drUser) Then
                approverEmail = u.OverrideNull(_drUser.Item("Email"), "")
            End If


            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", SqlDbType.Int, lVoucherKey)
            d.AddParameter("@Status", SqlDbType.SmallInt, 2) 'submitted
            d.AddParameter("@ApprovedDate", DBNull.Value, 0, 0)
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)
            d.AddParameter("@ApprovalComments", u.OverrideBlank(parms("ApprovalComments"), ""), 0, 0)
            d.AddParameter("@SubmittedByKey", SqlDbType.Int, userKey)
            d.ExecNonQuery("sptVoucherUpdateStatus")
            Dim lResult As Long = d.ReturnValue


            ' Only -1 and -2 stop the method before the log. Any other return value carries on as
            ' success.
            Select Case lResult
                Case -1
                    ' Voucher is posted
                    appendError("The invoice is posted", "row", "", "")
                    Return setResponse()
                Case -2
                    ' Voucher is overapplied
                    appendError("The invoice is overapplied", "row", "", "")
                    Return setResponse()
            End Select

            f.LogEvent(companyKey, userKey, "Vendor Invoice", lVoucherKey, ACTION_SUBMITTED, projectKey, "Vendor Invoice " & sInvoiceNumber & " was submitted for approval", sInvoiceNumber, sVendorID, 0)

            voucherUpdatedRTN(lVoucherKey)

            Dim statusCode As Integer
            statusCode = 2 'submitted

            'send email to approver


            If u.OverrideBlank(f.GetPreference(companyKey, "VendorInvoiceApproverNotification"), 0, "") = 1 Then

                Dim email As GALTEVIO.Framework.EmailV2
                email = New GALTEVIO.Framework.EmailV2(companyKey, userKey)
                Dim emailData As New Fluorine.ASObject

                If approverEmail.Length > 0 Then
                    If approverEmail <> userEmail Then
                        With email
                            emailData("action") = 1
                            If .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.VendorInvoiceApproval, lVoucherKey, emailData, False, Nothing) > 0 Then
                                ' The invoice number and a closing parenthesis are added after the
                                ' localized subject, so invoice A12 ends the subject with "A12)".
                                .subject = .localizeSubject("|36875|A vendor invoice has been sent to you for your approval (|", GALTEVIO.Framework.EmailV2.EmailType.VendorInvoiceApproval) & sInvoiceNumber & ")"
                                .addTo(u.OverrideNull(approverEmail), "")
                                .from = userEmail

                                .sendMail("approvals", "", 0, "", 0, True, True)
                            End If
                        End With
                    End If
                End If

            End If
            ' The notification count and API notification go to approvedByKey whether or not an
            ' email was sent.
            u.notificationCountUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.PurchasingInvoice, lVoucherKey, approvedByKey, True, False)
            u.publishAPINotification(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.PurchasingInvoice, lVoucherKey, approvedByKey)

            ' data returns status 2 and an empty ApprovalComments to the caller.
            data.Add("status", statusCode)

            'clear comments
            data.Add("ApprovalComments", "")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Approves a voucher using three company preferences: super approver key, minimum level
        ''' and maximum amount, with 999999999.99 when no maximum is set. A total over the maximum
        ''' is rejected. A total over the minimum, with a super approver other than the current
        ''' user, is sent on to that approver at status 2. Any other voucher is set straight to
        ''' status 4.
        ''' </summary>
        Public Function approve(ByVal request As Fluorine.ASObject) As Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim dataVoucher As Fluorine.ASObject = parms("Voucher")

            Dim vouckerKey As Long = u.OverrideBlank(dataVoucher("VoucherKey"), 0, "")

            ' A non-positive key is refused even when checkAccess passes.
            If Not checkAccess("tVoucher", vouckerKey, "", True, False, False, "") Or vouckerKey <= 0 Then Return setResponseAccessDenied()

            Dim approvalComments As String = u.OverrideBlank(dataVoucher("ApprovalComments"), "")

            Dim invoiceNumber As String = ""
            Dim vendorID As String = ""
            Dim projectKey As Long
            Dim logComments As String = ""
            Dim statusCode As Integer

            Dim _approver As Long = u.OverrideBlank(f.GetPreference(companyKey, "VoucherSuperApproverKey"), 0, "")
            Dim _minAmount As Decimal = u.OverrideBlank(f.GetPreference(companyKey, "VoucherSuperMinLevel"), 0.0, "", 2)
            Dim _maxAmount As Decimal = u.OverrideBlank(f.GetPreference(companyKey, "VoucherMaxAmount"), 999999999.99, "", 2)

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", vouckerKey, 0, 0)
            Dim drDetail As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptVoucherGet")

            ' With a maximum of 5000, a total of 6200.00 adds the error and stops. A maximum of 0
            ' or less turns this check off.
            If u.OverrideBlank(_maxAmount, 0.0, "", 2) > 0 And u.OverrideBlank(drDetail("VoucherTotal"), 0.0, "", 2) > u.OverrideBlank(_maxAmount, 999999999L, "") Then
                'already checking in sptVoucherUpdateStatus
                appendError("The invoice is over the maximum amount allowed", "row", "", "")
                Return setResponse()
            End If

            ' For example, with super approver 17, current user 9 and minimum 1000, a total of
            ' 2500 takes the super approver path. A total of 800, or a current user of 17, falls
            ' through to direct approval.
            If u.OverrideBlank(_approver, 0, "") > 0 And Not u.OverrideBlank(_approver, 0, "") = userKey Then
                If u.OverrideBlank(drDetail("VoucherTotal"), 0.0, "", 2) > _minAmount Then
                    'check if approver (somewhat redundant)
                    d.RemoveParameters(False)
                    d.AddParameter("@UserKey", _approver, 0, 0)
                    d.AddParameter("@RightID", "purch_approvevoucher", 0, 0)
                    d.ExecNonQuery("sptUserGetRight")
                    ' A return value of 0 from sptUserGetRight means the super approver lacks
                    ' purch_approvevoucher, and the voucher is left unchanged.
                    If d.ReturnValue = 0 Then
                        'no right
                        appendError("The super approver does not the right to approve vouchers", "row", "", "")
                        Return setResponse()
                    End If

                    ' The caller's request object itself is changed. submitForApproval runs
                    ' initRequest again on this same request and reads VoucherKey from its
                    ' parameters.
                    request("parameters")("VoucherKey") = vouckerKey 'setVoucherApprover needs a voucherkey in parameters
                    request("parameters")("ApprovedByKey") = _approver 'setting the voucher approver
                    setApprover(request)
                    If errorsExist Then Return setResponse()

                    'dont approve the voucher yet, but submit it for approval
                    statusCode = 2
                    If Not IsNothing(drDetail) Then
                        invoiceNumber = u.OverrideNull(drDetail("InvoiceNumber"), "")
                        vendorID = u.OverrideNull(drDetail("VendorID"), "")
                        projectKey = u.OverrideNull(drDetail("ProjectKey"), 0)
                    End If
                    If approvalComments.Length > 0 Then
                        logComments = "Vendor invoice " & invoiceNumber & " was approved with comments: " & approvalComments
                    Else
                        logComments = "Vendor invoice " & invoiceNumber & " was approved."
                    End If
                    ' An ACTION_APPROVED event is logged under the current user before submission,
                    ' even though the voucher's status becomes 2 and not 4.
                    f.LogEvent(userKey, "Vendor Invoice", vouckerKey, ACTION_APPROVED, projectKey, logComments, invoiceNumber, vendorID, 0)

                    ' The returned object is not used. Success is judged by errorsExist, and
                    ' submitForApproval has already put status 2 into data.
                    Dim submitResp As Fluorine.ASObject = submitForApproval(request)

                    Dim superApproverName As String = f.GetUserName(_approver)
                    If errorsExist Then Return setResponse()
                    data.Add("successComments", "|0|The voucher has been approved|")
                    data.Add("approvedByName", superApproverName)
                    data.Add("approvedByKey", _approver) 'pass so the UI gets the right name
                    Return setResponse()
                End If
            End If

            d.RemoveParameters(False)
            d.AddParameter("@VoucherKey", SqlDbType.Int, vouckerKey)
            d.AddParameter("@Status", SqlDbType.SmallInt, 4) 'approved
            ' ApprovedDate is today's date as a short date string, formatted by the server's
            ' culture.
            d.AddParameter("@ApprovedDate", Now.ToShortDateString, 0, 0)
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)
            d.AddParameter("@ApprovalComments", approvalComments, 0, 0)
            d.ExecNonQuery("sptVoucherUpdateStatus")

            Dim lResult As Long = d.ReturnValue

            Select Case lResult
                Case -1
                    ' Voucher is posted
                    appendError("The invoice is posted", "row", "", "")
                    Return setResponse()
                Case -2
                    ' Voucher is overapplied
                    appendError("The invoice is overapplied", "row", "", "")
                    Return setResponse()
            End Select


            ' Status 4 is returned in data as the approved state. The submitted path returns 2.
            statusCode = 4

            If Not IsNothing(drDetail) Then

                invoiceNumber = u.OverrideNull(drDetail("InvoiceNumber"), "")
                vendorID = u.OverrideNull(drDetail("VendorID"), "")
                projectKey = u.OverrideNull(drDetail("ProjectKey"), 0)

            End If

            If approvalComments.Length > 0 Then
                logComments = "Vendor invoice " & invoiceNumber & " was approved with comments: " & approvalComments
            Else
                logComments = "Vendor invoice " & invoiceNumber & " was approved."
            End If
            f.LogEvent(userKey, "Vendor Invoice", vouckerKey, ACTION_APPROVED, projectKey, logComments, invoiceNumber, vendorID, 0)

            voucherUpdatedRTN(vouckerKey)

            data.Add("status", statusCode)
            'clear comments
            data.Add("ApprovalComments", "")
            data.Add("successComments", "|0|The voucher has been approved|")

            ' The approval notification is sent only when no error has been recorded up to this
            ' point.
            If Not errorsExist Then u.notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.PurchasingInvoice, vouckerKey, "approved", False)
            Return setResponse()
        End Function

    End Class
End Namespace
