' Server-side billing worksheet handlers that turn transfer error codes into readable messages,
' save worksheet settings, notify approvers and start mass changes. Handlers take a request
' object, pass it through initRequest and checkAccess, then call stored procedures through the
' shared db helper. Before each call, db.RemoveParameters clears the parameters left by the
' previous call. The settings save reads the stored worksheet row first, so Avalara and fixed-fee
' changes are detected against the values held before the update. After the update, an approver
' change triggers an in-app notification and an optional email built from the same worksheet row.
Imports nsoftware.InEBank
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.Listing
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules.Common
Imports System.Web
Imports System.Web.HttpContext
Imports System.IO.Compression
Imports WJAPP.Modules.Common.API
Imports Google.Dfa
Imports AuthorizeNet
Imports System.Runtime.CompilerServices

Namespace WJAPP.Modules.Billing
Partial Public Class Worksheet
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Builds one HTML message string from the rows of #tProcBillingKeys that carry a negative
    ''' ErrorNumber. That SQL Server temp table is session-scoped, so it must have been filled
    ''' earlier on the same db connection. Each failing row adds one message ending in "&lt;br&gt;".
    ''' The result is an empty string when no row failed.
    ''' </summary>
    Private Function FormatTransferErrors() As String
        Dim sReturn As String = ""
        Dim sSQL As String
        Dim dvErrors As DataView
        Dim drvError As DataRowView
        Dim sEntity As String
        Dim iError As Integer

        Try

            ' Only negative codes are errors, so rows with zero or positive codes are skipped here
            ' rather than in the loop.
            sSQL = "SELECT * FROM #tProcBillingKeys WHERE ErrorNumber < 0 "
            db.RemoveParameters()
            dvErrors = db.ExecuteDataView(CommandType.Text, sSQL)
            ' When the query returns no rows, the loop is skipped and the empty string is
            ' returned.
            If db.Populated Then
                For Each drvError In dvErrors

                    'Parse out the error
                    iError = OverrideNull(drvError.Item("ErrorNumber"), 0)
                    ' A null Entity becomes "", which sends the row to the general transaction
                    ' messages below.
                    sEntity = OverrideNull(drvError.Item("Entity"), "")

                    ' The same code can mean different things by entity: -7 reads "A transaction
                    ' has already been written off" here, but "A voucher detail has already been
                    ' written off" for tVoucherDetail.
                    If sEntity <> "tVoucherDetail" Then
                        Select Case iError
                            Case -1
                                sReturn = sReturn & "A labor transaction has already been written off" & "<br>"
                            Case -2
                                sReturn = sReturn & "A labor transaction has already been billed" & "<br>"
                            Case -10
                                sReturn = sReturn & "A labor transaction has already been marked as billed" & "<br>"
                            Case -3
                                sReturn = sReturn & "An expense receipt has already been written off" & "<br>"
                            Case -4
                                sReturn = sReturn & "An expense receipt has already been billed" & "<br>"
                            Case -11
                                sReturn = sReturn & "An expense receipt has already been marked as billed" & "<br>"
                            Case -5
                                sReturn = sReturn & "A miscellaneous cost has already been written off" & "<br>"
                            Case -6
                                sReturn = sReturn & "A miscellaneous cost has already been billed" & "<br>"
                            Case -12
                                sReturn = sReturn & "A miscellaneous cost has already been marked as billed" & "<br>"
                            Case -7
                                sReturn = sReturn & "A transaction has already been written off" & "<br>"
                            Case -8
                                sReturn = sReturn & "A transaction has already been billed" & "<br>"
                            Case -13
                                sReturn = sReturn & "A transaction has already been marked as billed" & "<br>"
                            Case -15
                                sReturn = sReturn & "A task is required when transferring transactions" & "<br>"
                            Case -100
                                sReturn = sReturn & "The new project does not accept labor" & "<br>"
                            Case -101
                                sReturn = sReturn & "The new project does not accept expenses" & "<br>"
                            Case -200 'same currency
                                sReturn = sReturn & "The new project has a different currency" & "<br>"
                            Case -2001
                                sReturn = sReturn & "The user does not have access to the GL Company of the selected project." & "<br>"
                            Case -2002
                                sReturn = sReturn & "The transfered transaction GL Company does not have access to the service" & "<br>"
                            Case -2003
                                sReturn = sReturn & "The transfered transaction GL Company does not have access to the office" & "<br>"
                            Case -2004
                                sReturn = sReturn & "The transfered transaction GL Company does not have access to the item" & "<br>"
                            Case -2005
                                sReturn = sReturn & "The transfered transaction GL Company does not have access to the gl account" & "<br>"
                            Case -2010
                                sReturn = sReturn & "There is no transfer to project" & "<br>"

                            ' Any code not listed, for example -99, still produces a line: "An
                            ' unexpected error occurred. Error -99".
                            Case Else
                                sReturn = sReturn & "An unexpected error occurred. Error " & CStr(iError) & "<br>"
                        End Select
                    End If

                    ' Voucher details have their own set of codes, covering unposting and
                    ' reposting (-1100 to -1206) and WIP adjustment (-1300). Codes -1 to -6 and
                    ' -100 have no voucher entry here and fall to the unexpected-error text.
                    If sEntity = "tVoucherDetail" Then
                        Select Case iError
                            Case -7
                                sReturn = sReturn & "A voucher detail has already been written off" & "<br>"
                            Case -8
                                sReturn = sReturn & "A voucher detail has already been billed" & "<br>"
                            Case -9
                                sReturn = sReturn & "A voucher detail is linked to a prebilled order" & "<br>"
                            Case -13
                                sReturn = sReturn & "A voucher detail has already been marked as billed" & "<br>"
                            Case -14
                                sReturn = sReturn & "A voucher detail has a prebilled PO" & "<br>"

                            Case -1100
                                sReturn = sReturn & "The voucher could not be unposted" & "<br>"
                            Case -1200
                                sReturn = sReturn & "The voucher could not be reposted" & "<br>"
                            Case -1201
                                sReturn = sReturn & "The voucher could not be reposted, because the accounts are invalid" & "<br>"
                            Case -1202
                                sReturn = sReturn & "The voucher could not be reposted, because the GL is not balanced" & "<br>"
                            Case -1203
                                sReturn = sReturn & "The voucher could not be reposted, because a GL company is missing" & "<br>"
                            Case -1204
                                sReturn = sReturn & "The voucher could not be reposted, because an office is missing" & "<br>"
                            Case -1205
                                sReturn = sReturn & "The voucher could not be reposted, because a department is missing" & "<br>"
                            Case -1206
                                sReturn = sReturn & "The voucher could not be reposted, because a class is missing" & "<br>"

                            Case -1300
                                sReturn = sReturn & "There was an error performing a WIP adjustment" & "<br>"
                            Case -101
                                sReturn = sReturn & "The new project does not accept expenses" & "<br>"
                            Case -200 'same currency
                                sReturn = sReturn & "The new project has a different currency" & "<br>"
                            Case -2001
                                sReturn = sReturn & "The user does not have access to the GL Company of the selected project." & "<br>"
                            Case -2002
                                sReturn = sReturn & "The transfered transaction GL Company does not have access to the service" & "<br>"
                            Case -2003
                                sReturn = sReturn & "The transfered transaction GL Company does not have access to the office" & "<br>"
                            Case -2004
                                sReturn = sReturn & "The transfered transaction GL Company does not have access to the item" & "<br>"
                            Case -2005
                                sReturn = sReturn & "The transfered transaction GL Company does not have access to the gl account" & "<br>"
                            ' For a voucher detail, code -2010 adds no text, because its Case has
                            ' no statement.
                            Case -2010
                            Case Else
                                sReturn = sReturn & "An unexpected error occurred. Error " & CStr(iError) & "<br>"
                        End Select
                    End If

                Next

            End If

        Catch ex As Exception
        End Try

        ' If the query or a row read throws, the empty Catch means the messages built before the
        ' failure are still returned.
        Return sReturn

    End Function

    ''' <summary>
    ''' Saves the worksheet settings sent by the client, after checking access to the tBilling
    ''' record. The stored row is read first, and three jobs compare against it: the Avalara dirty
    ''' flag, the settings update, and fixed-fee line regeneration. The response is built by
    ''' setResponse, and an access failure returns early.
    ''' </summary>
    Public Function updateWorksheetSettings(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        'get parameters
        Dim billingWorksheet As ASObject = parms("billingWorksheet")
        Dim tblWorksheet As DataTable
        ' AvalaraEnabled defaults to 0 when the preference is blank, so the disable-auto-calculate
        ' preference is read only for companies that enabled it.
        Dim avalaraEnabled As Long = OverrideBlank(ws.GetPreference(companyKey, "AvalaraEnabled"), 0)
        Dim avalaraAutoCalculateDisabled As Boolean = False
        Dim billingKey As Integer
        'add check access here 
        If Not checkAccess("tBilling", OverrideBlank(billingWorksheet("BillingKey"), 0)) Then
            Return setResponseAccessDenied()
        End If
        billingKey = OverrideBlank(billingWorksheet("BillingKey"), 0)
        db.RemoveParameters()
        db.AddParameter("@BillingKey", billingKey)
        ' This row is read before the settings update so that its AvalaraTaxCode, AddressKey and
        ' FixedFeeDisplay still hold the old values used in the comparisons below.
        tblWorksheet = db.ExecuteDataTable("sptBillingGet")
        If avalaraEnabled Then
            avalaraAutoCalculateDisabled = OverrideBlank(ws.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False)
        End If
        'checks if taxcode or address has changed in the current udpated worksheet
        If avalaraAutoCalculateDisabled Then
            ' With auto-calculation off, taxes are not recomputed automatically, so a changed tax
            ' code or billing address only marks the worksheet as Avalara-dirty. Blank values
            ' compare as "", so going from blank to a value counts as a change.
            If OverrideBlank(billingWorksheet("AvalaraTaxCode"), "") <> OverrideBlank(tblWorksheet.Rows(0).Item("AvalaraTaxCode"), "") Or OverrideBlank(billingWorksheet("AddressKey"), "") <> OverrideBlank(tblWorksheet.Rows(0).Item("AddressKey"), "") Then
                db.RemoveParameters()
                db.AddParameter("@BillingKey", billingKey)
                db.AddParameter("@AvalaraDirty", 1)
                db.ExecNonQuery("sptBillingUpdateAvalaraDirty")
            End If
        End If

        ' The settings are written here, between the Avalara check and the fixed-fee check. Both
        ' checks rely on tblWorksheet, which was read before this write.
        updateWorksheetSettings(billingWorksheet)

        ' Fixed-fee lines are rebuilt only for fixed-fee worksheets and only when the display mode
        ' has actually changed. Otherwise the existing lines stay as they are.
        If OverrideBlank(billingWorksheet("BillingMethod"), 0) = BillingMethodKey.FixedFee Then
            If tblWorksheet.Rows(0).Item("FixedFeeDisplay") <> billingWorksheet("FixedFeeDisplay") Then

                'delete all existing fixed fee entry in the BI
                'regenerate fixed fee lines based on the worksheet fixedFeeDisplay
                db.RemoveParameters()
                db.AddParameter("@BillingKey", billingKey)
                db.AddParameter("@Entity", DBNull.Value)
                ' A null Entity is passed with the worksheet key before the lines are regenerated,
                ' so the old lines are cleared first.
                db.ExecNonQuery("sptBillingFixedFeeDelete")

                Dim fixedFeeDisplay As Long = (OverrideBlank(billingWorksheet("FixedFeeDisplay"), 0))
                Dim oneLinePer As Integer
                ' Maps the worksheet display code to a generation grouping: 2 gives Client, 3
                ' gives Project and 4 gives BillingItem. Any other value, such as 0 or 1, gives
                ' None.
                Select Case fixedFeeDisplay
                    Case 2 ' one line per client
                        oneLinePer = Enums.OneLinePer.Client
                    Case 3 ' one line per project
                        oneLinePer = Enums.OneLinePer.Project
                    Case 4 ' one line per billing item
                        oneLinePer = Enums.OneLinePer.BillingItem
                    Case Else
                        oneLinePer = Enums.OneLinePer.None
                End Select

                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@BillingKey", OverrideBlank(billingWorksheet("BillingKey"), 0))
                db.AddParameter("@ClientKey", OverrideBlank(billingWorksheet("ClientKey"), 0))
                db.AddParameter("@ProjectKey", OverrideBlank(billingWorksheet("ProjectKey"), 0))
                ' The current server time is used as the through date for the regenerated
                ' fixed-fee amounts.
                db.AddParameter("@ThruDate", Date.Now)
                db.AddParameter("@OneLinePer", oneLinePer)
                db.ExecNonQuery("sptBillingFixedFeeGenerate")
            End If
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Writes every editable worksheet field through sptBillingUpdate, then reacts to an approver
    ''' change. The old approver is read before the update, because after the update the stored row
    ''' would already hold the new one.
    ''' </summary>
    Private Sub updateWorksheetSettings(ByRef billingWorksheet As ASObject, Optional ByVal override As Boolean = True)
        Dim mdrPref As ASObject = getASObjectFromDataRow(ws.GetPreferenceRow(companyKey), False)
        ' The SendBWSNotifyEmail company preference decides whether an approver change also sends
        ' an email; 1 means yes, and blank counts as 0.
        Dim sendEmail As Long = OverrideBlank(mdrPref("SendBWSNotifyEmail"), 0)

        Dim drGet As DataRow
        db.RemoveParameters()
        db.AddParameter("@BillingKey", OverrideBlank(billingWorksheet("BillingKey"), 0))
        drGet = db.ExecuteDataRow("sptBillingGet")
        ' The approver stored before this update; it is compared below with the incoming Approver
        ' to detect a change.
        Dim existingApproverKey As Long = drGet("Approver")

        db.RemoveParameters()
        db.AddParameter("@BillingKey", OverrideBlank(billingWorksheet("BillingKey"), 0))
        db.AddParameter("@ClassKey", DBValue(billingWorksheet("ClassKey"), 0))
        db.AddParameter("@InvoiceComment", DBValue(billingWorksheet("InvoiceComment")))
        db.AddParameter("@WorkSheetComment", DBValue(billingWorksheet("WorkSheetComment")))
        db.AddParameter("@SalesTaxKey", DBValue(billingWorksheet("SalesTaxKey"), 0))
        db.AddParameter("@SalesTax2Key", DBValue(billingWorksheet("SalesTax2Key"), 0))
        db.AddParameter("@TermsKey", DBValue(billingWorksheet("TermsKey")))
        db.AddParameter("@DefaultARLineFormat", DBValue(billingWorksheet("DefaultARLineFormat")))
        db.AddParameter("@DefaultSalesAccountKey", DBValue(billingWorksheet("DefaultSalesAccountKey"), 0))
        db.AddParameter("@AdvanceBill", OverrideBlank(billingWorksheet("AdvanceBill"), 0))
        ' The retainer amount goes through OverrideBlank with a default of 0.0 and the extra
        ' arguments "" and 2, unlike the other fields.
        db.AddParameter("@RetainerAmount", OverrideBlank(billingWorksheet("RetainerAmount"), 0.0, "", 2))
        db.AddParameter("@RetainerDescription", DBValue(billingWorksheet("RetainerDescription")))
        db.AddParameter("@Approver", OverrideBlank(billingWorksheet("Approver"), 0))
        db.AddParameter("@PrimaryContactKey", DBValue(billingWorksheet("PrimaryContactKey"), 0))
        db.AddParameter("@AddressKey", DBValue(billingWorksheet("AddressKey"), 0))
        db.AddParameter("@GLCompanyKey", DBValue(billingWorksheet("GLCompanyKey"), 0))
        db.AddParameter("@OfficeKey", DBValue(billingWorksheet("OfficeKey"), 0))
        db.AddParameter("@LayoutKey", DBValue(billingWorksheet("LayoutKey"), 0))
        db.AddParameter("@CurrencyID", DBValue(billingWorksheet("CurrencyID")))
        db.AddParameter("@FixedFeeDisplay", DBValue(billingWorksheet("FixedFeeDisplay"), 0))
        db.AddParameter("@FixedFeeCalcMethod", DBValue(billingWorksheet("FixedFeeCalcMethod"), -1))
        db.AddParameter("@FixedFeeGroupByBI", OverrideBlank(billingWorksheet("FixedFeeGroupByBI"), 0))
        db.AddParameter("@FixedFeeAddProjectLine", OverrideBlank(billingWorksheet("FixedFeeAddProjectLine"), 0))
        db.AddParameter("@AvalaraTaxCodeKey", DBValue(billingWorksheet("AvalaraTaxCodeKey")))
        db.ExecNonQuery("sptBillingUpdate")

        ' A negative return from the procedure is reported as an error code shifted by 300. For
        ' example, -1 becomes "-301" on the "row" error target, and no notification or email is
        ' sent.
        If db.ReturnValue < 0 Then
            appendError(CStr(db.ReturnValue - 300), "row")
        Else
            'If the approver changed resend the email notification
            Dim newApproverKey As Long = OverrideBlank(billingWorksheet("Approver"), 0)
            ' A status of 2 skips this branch, so at that status the pending review notification
            ' is neither cancelled nor reissued. Otherwise the old approver's review item is
            ' cancelled and the new approver is notified.
            If existingApproverKey <> newApproverKey AndAlso OverrideBlank(drGet("Status"), 0) <> 2 Then
                notificationApprovalStatusUpdate(companyKey, userKey, NotificationType.BillingWorksheet, OverrideBlank(billingWorksheet("BillingKey"), 0), "cancelled", False, "review")
                notifyWorksheetApprover(OverrideBlank(billingWorksheet("BillingKey"), 0))
            End If

            ' The email follows the same approver-change test but ignores status, so a worksheet
            ' at status 2 can still send it when the preference is on.
            If sendEmail = 1 And existingApproverKey <> newApproverKey Then
                Me.sendEmail(OverrideBlank(billingWorksheet("BillingKey"), 0))

            End If


        End If

    End Sub

    ''' <summary>
    ''' Raises an "approval available" notification for the worksheet's current responsible user. It
    ''' does nothing for a non-positive key or when the worksheet row is not found.
    ''' </summary>
    Private Sub notifyWorksheetApprover(ByVal billingKey As Long)

        If billingKey <= 0 Then Return

        'notify the new approver
        db.RemoveParameters()
        db.AddParameter("@BillingKey", billingKey)
        Dim dr As DataRow = db.ExecuteDataRow("sptBillingGet")

        If dr Is Nothing Then Return

        Dim reason As String = "review"
        Dim approverKey As Long = OverrideBlank(dr("Approver"), 0)
        ' At status 2 the reason switches to "approval" and the recipient becomes the project's
        ' billing manager. If the project or its manager is missing, the worksheet approver is
        ' kept; for example, a null BillingManagerKey leaves approverKey at the value of Approver.
        If Utilities.OverrideBlank(dr("Status"), 0) = 2 Then
            reason = "approval"
            Dim drProject As DataRow = ws.GetProjectRow(OverrideBlank(dr("ProjectKey"), 0))
            If Not drProject Is Nothing Then
                approverKey = OverrideBlank(drProject("BillingManagerKey"), approverKey)
            End If
        End If
        notificationApprovalAvailable(companyKey, userKey, NotificationType.BillingWorksheet, billingKey, approverKey, reason)

    End Sub

    ''' <summary>
    ''' Emails the worksheet's responsible user a link to review it, using the same recipient rule
    ''' as notifyWorksheetApprover. The worksheet row is read before the key check.
    ''' </summary>
    Public Sub sendEmail(ByVal billingKey As Long)
        Dim subject As String = ""
        db.RemoveParameters()
        db.AddParameter("@BillingKey", billingKey)

        Dim drBilling As DataRow = db.ExecuteDataRow("sptBillingGet")
        Dim drUser, drProject As DataRow
        Dim email As String
        Dim aData As New ASObject
        ' c and e refer to the same EmailV2 instance, created for the current company and user.
        Dim c As New EmailV2(companyKey, userKey)
        Dim ao As New ASObject
        Dim e As EmailV2 = c

        If billingKey > 0 Then

            ' The subject is built from two localized fragments placed around BillingID. The
            ' numbers inside the bars are resource ids used by localizeSubject.
            subject = e.localizeSubject("|45769|Billing worksheet |", EmailV2.EmailType.BillingWorksheet) & drBilling("BillingID") & e.localizeSubject("|45770| has been generated for your review|", EmailV2.EmailType.BillingWorksheet)
            ' aData carries the link target and keys for the email page, while ao supplies the
            ' display values used in its text.
            aData("aid") = "billing.worksheets.edit"  'App ID 370 billing.aspx        view/edit         

            ' At status 2 the email goes to the project's billing manager. The user lookup falls
            ' back to the worksheet approver when the manager key is null, but approverKey in
            ' aData falls back to 0 instead.
            If (drBilling("Status") = 2) Then
                drProject = ws.GetProjectRow(OverrideNull(drBilling("ProjectKey"), 0))
                aData("approverKey") = OverrideNull(drProject("BillingManagerKey"), 0)
                drUser = ws.GetUserRow(OverrideNull(drProject("BillingManagerKey"), OverrideNull(drBilling("Approver"), 0)))
                email = OverrideNull(drUser("Email"))
                ao("approverName") = drUser("UserFullName")
            Else
                ' In other statuses the recipient is the worksheet approver, and the name is taken
                ' straight from the worksheet row.
                drUser = ws.GetUserRow(CLng(drBilling("Approver")))
                email = OverrideNull(drUser("Email"))
                aData("approverKey") = OverrideNull(drBilling("Approver"), 0)
                ao("approverName") = drBilling("ApproverName")
            End If
            aData("projectKey") = OverrideNull(drBilling("ProjectKey"), 0)
            ao("projectFullName") = drBilling("ProjectNumber") & "-" & drBilling("ProjectName")
            ao("billingID") = drBilling("BillingID")
            ao("clientFullName") = drBilling("ClientID") & "-" & drBilling("ClientName")
            ao("billingMethodName") = drBilling("BillingMethodName")

            ' The mail is sent only when processEmailPage returns a positive value. The sender is
            ' the current user's email address.
            If e.processEmailPage(EmailV2.EmailType.BillingWorksheet, billingKey, aData, False, ao) > 0 Then
                e.addTo(email, "")
                e.from = userEmail
                e.subject = subject
                e.sendMail()
            End If

        End If

        e = Nothing

    End Sub

    ''' <summary>
    ''' Entry point for a mass change that uses MassChangeType.UseClient on the request parameters.
    ''' In DEBUG builds exceptions propagate to the caller. In release builds any exception becomes
    ''' a WJERR_UNEXPECTED error on the response, and a response is still returned.
    ''' </summary>
    Public Function commitMassChange(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response
#If DEBUG Then
        commitMassChange(parms, MassChangeType.UseClient)
#Else
        Try
            commitMassChange(parms, MassChangeType.UseClient)
        Catch ex As Exception
            response.setError(WJException.WJERR_UNEXPECTED, locale)
        End Try
#End If

        Return setResponse()
    End Function

    
End Class
End Namespace
