' Serves the approval screens of a remote-object client. loadModule lists the pending, rejected or
' unsubmitted items of one entity kind for the current user. The process and update functions take
' arrays of rows that the client marked with an Action, and pass each row to the module object
' that owns that entity kind. Every public function first calls initRequest and reads its inputs
' from parms; failures are reported through appendError, usually keyed by the row's key so the
' client can flag that row. Project requests and change requests go through approval-process
' objects that return how the route moved, and that result decides the mail subjects,
' notifications and status writes. The custom-field list builds a #cf temporary table and reads it
' back through stored procedures, so AutoCloseConnection is set to False before the table is
' created.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Imports WJAPP.Framework.CommonObjects
Imports WJAPP.Modules.Projects
Imports WJAPP.Modules.Billing
Imports WJAPP.Modules.Purchasing
Imports WJAPP.Modules.Common
Imports WJAPP.Modules.User.Today
Imports WJAPP.Modules.CM


Namespace WJAPP.Modules.Approvals
    ''' <summary>
    ''' Remote-object endpoint class. Each public function starts with initRequest, reads from parms
    ''' and writes into response or data, all taken from the RemoteObjectHandler base. Apart from
    ''' the constant below, no field is declared, so nothing carries from one call to the next
    ''' except what the base keeps.
    ''' </summary>
    Public Class Approvals
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' Per-row error text. processCCApproval, processMeetingApproval and the project request
        ''' functions use it when a row fails an access check or a module call reports accessDenied,
        ''' so the client sees one fixed message tied to that row's key.
        ''' </summary>
        Private Const accessDeniedError As String = "Access Denied: Insufficient Rights"

#Region "Module"

        ''' <summary>
        ''' Builds the approval list for one entity kind. Order matters: packageSetup first loads
        ''' rights, company settings and session grid settings into data. The request and change
        ''' cases then read their column lists from that session data to merge custom fields. Next a
        ''' stored procedure chosen by the Rejected and Unsubmitted flags returns the rows. A
        ''' per-entity pass converts times and masks card numbers before the table is stored in data
        ''' under the entity name.
        ''' </summary>
        Public Function loadModule(ByVal request As ASObject) As ASObject
            ' When initRequest reports failure, the function returns at once and no setup, query
            ' or data is added.
            If Not initRequest(request, True, True) Then Return response

            Dim entity As String = OverrideBlank(parms("Entity"))
            ' Blank or missing flags become 0, so only an explicit 1 for Rejected or Unsubmitted
            ' picks the rejected or unsubmitted list. Any other value falls through to the pending
            ' list at the query below.
            Dim rejected As Long = OverrideBlank(parms("Rejected"), 0, "")
            Dim unsubmitted As Long = OverrideBlank(parms("Unsubmitted"), 0, "")

            ' Read for every call but only passed on as @BackupApprover to spAppApprovalGetList,
            ' the pending-list procedure. The rejected and unsubmitted procedures get only user
            ' and entity.
            Dim BackupApprover As Long = OverrideBlank(parms("BackupApprover"), 0, "")

            ' Company setting names loaded by packageSetup for the entities that take approval and
            ' reject comments. Meeting, deliverable, change, form and request cases pass an empty
            ' list instead, so those screens get no such settings.
            Dim moduleList As String = "UseApprovalComments,UseRejectComments,RequireApprovalComments,RequireRejectComments,BCRequireStations,IORequirePublications"
            ' Rejected and pending lists share this Select. Each case gives packageSetup a
            ' comma-separated rights list and a pipe-separated list of session grid keys, for
            ' example "estimateApprovals|estimateRejections". An entity not named here gets no
            ' packageSetup, yet the list query below still runs for it.
            If unsubmitted = 0 Then
                Select Case entity
                    Case "tEstimate"
                        packageSetup(data, "", "adminUserSettings,prjeditestimate,prjviewestimate", moduleList, "estimateApprovals|estimateRejections")
                    Case "tInvoice"
                        packageSetup(data, "", "adminUserSettings,accteditanytime,billingeditinvoice", moduleList, "invoiceApprovals|invoiceRejections")
                    Case "tTimeSheet"
                        packageSetup(data, "", "adminUserSettings,billingviewalltime", moduleList, "timesheetApprovals|timesheetRejections")
                    Case "tPurchaseOrderBC"
                        packageSetup(data, "", "adminUserSettings", moduleList, "broadcastOrderApprovals|broadcastOrderRejections")
                    Case "tPurchaseOrderIO"
                        packageSetup(data, "", "adminUserSettings", moduleList, "insertionOrderApprovals|insertionOrderRejections")
                    Case "tPurchaseOrderPO"
                        packageSetup(data, "", "adminUserSettings,purch_editpo,purch_viewpo", moduleList, "purchaseOrderApprovals|purchaseOrderRejections")
                    Case "tExpenseEnvelope"
                        packageSetup(data, "", "adminUserSettings", moduleList, "expensesApprovals|expensesRejections")
                    Case "tBilling"
                        ' tBilling and tBillingApprove load the same rights and grid key. Only
                        ' tBilling also loads the comment settings in moduleList; tBillingApprove
                        ' passes an empty list.
                        packageSetup(data, "", "adminUserSettings,billingeditinvoice", moduleList, "billingWorksheetsApprovals")
                    Case "tBillingApprove"
                        packageSetup(data, "", "adminUserSettings,billingeditinvoice", "", "billingWorksheetsApprovals")
                    Case "tRequest"
                        ' tRequest loads both the approvals and rejections grid keys, but
                        ' tRequestOthers loads only projectRequestApprovals. Both must include
                        ' projectRequestApprovals, because the custom-field merge below reads its
                        ' grdProjectRequestCols entry for either entity.
                        packageSetup(data, "", "adminUserSettings", "", "projectRequestApprovals|projectRequestRejections")
                    Case "tRequestOthers"
                        packageSetup(data, "", "adminUserSettings", "", "projectRequestApprovals")
                    Case "tVoucher"
                        packageSetup(data, "", "adminUserSettings,purch_editvoucher", moduleList, "voucherApprovals|voucherRejections")
                    Case "tVoucherCC"
                        packageSetup(data, "", "adminUserSettings,purch_usecreditcard,purch_viewcreditcard", moduleList, "voucherCCApprovals|voucherCCRejections")
                    Case "tReviewDeliverable"
                        packageSetup(data, "", "adminUserSettings", "", "deliverableApprovals")
                    Case "myMeeting"
                        packageSetup(data, "", "adminUserSettings", "", "myMeetingApprovals")
                    Case "otherMeeting"
                        packageSetup(data, "", "adminUserSettings", "", "otherMeetingApprovals")
                    Case "submittedMeeting"
                        packageSetup(data, "", "adminUserSettings", "", "submittedMeetingApprovals")
                    ' Rejected and unsubmitted meetings reuse the submittedMeetingApprovals grid
                    ' settings; only the list data stored later differs by entity name.
                    Case "rejectedMeeting"
                        packageSetup(data, "", "adminUserSettings", "", "submittedMeetingApprovals")
                    Case "unsubmittedMeeting"
                        packageSetup(data, "", "adminUserSettings", "", "submittedMeetingApprovals")
                    Case "tChange"
                        packageSetup(data, "", "adminUserSettings", "", "changeRequestApprovals")
                    Case "tForm"
                        packageSetup(data, "", "adminUserSettings, formuse, formadd, formdelete, formviewall", "", "trackingFormsApprovals")
                    Case "tJournalEntry"
                        packageSetup(data, "", "adminUserSettings,gl_postjournalentry,gl_journalentry", moduleList, "jeApprovals|jeRejections")
                End Select
            Else
                ' some special cases
                If entity = "tTimeSheet" Then
                    ' With Unsubmitted set, only time sheets, unsubmitted meetings, project
                    ' requests and change requests get packageSetup. Every other entity goes
                    ' straight to spAppApprovalGetUnsubmittedList without rights or settings in
                    ' data.
                    packageSetup(data, "", "adminUserSettings,billingviewalltime", moduleList, "timesheetUnsubmitted")
                Else
                    If entity = "unsubmittedMeeting" Then
                        packageSetup(data, "", "adminUserSettings", "", "submittedMeetingApprovals")

                    ElseIf entity = "tRequest" Or entity = "tRequestOthers" Then
                        packageSetup(data, "", "adminUserSettings", "", "projectRequestApprovals")
                    ElseIf entity = "tChange" Then
                        packageSetup(data, "", "adminUserSettings", "", "changeRequestApprovals")
                    End If
                End If
            End If

            ' need custom fields for project request...
            Dim customFields As String = ""
            ' CFM is used only for the request and change entities. The Rights object supplies
            ' TimeZoneIndex for the local-time conversions after the query, so it is built for
            ' every entity.
            Dim CFM As New CFManager()
            Dim rights As New GALTEVIO.Framework.Rights(userKey, True)

            If entity = "tRequest" Or entity = "tRequestOthers" Then
                ' Grid column list that packageSetup put into data("init")("session"). If
                ' packageSetup had not run for this entity first, this chain of lookups would have
                ' nothing to read.
                customFields = CStr(data("init")("session")("projectRequestApprovals")("grdProjectRequestCols"))

                ' AutoCloseConnection stays False from here until it is set back to True just
                ' before setResponse, so the custom-field merge and the list query below run on
                ' the same open connection.
                d.AutoCloseConnection = False
                ' The Status filter follows the same priority as the list query: Rejected wins, so
                ' with both flags set to 1 the merge uses Status = 3. Unsubmitted alone gives
                ' Status = 1, and neither flag gives Status < 4.
                If rejected = 1 Then
                    CFM.mergeSPCustomFields(d, companyKey, customFields, "RequestDef", "tRequest", "", "CompanyKey = " & companyKey & " and Status = 3")
                ElseIf unsubmitted = 1 Then
                    CFM.mergeSPCustomFields(d, companyKey, customFields, "RequestDef", "tRequest", "", "CompanyKey = " & companyKey & " and Status = 1")
                Else
                    CFM.mergeSPCustomFields(d, companyKey, customFields, "RequestDef", "tRequest", "", "CompanyKey = " & companyKey & " and Status < 4")
                End If
            End If

            ' need custom fields for change request...
            If entity = "tChange" Then
                ' Same merge as for project requests, but against ChangeDef and tChange, with
                ' columns taken from the changeRequestApprovals grid settings.
                customFields = CStr(data("init")("session")("changeRequestApprovals")("grdChangeRequestCols"))

                d.AutoCloseConnection = False
                If rejected = 1 Then
                    CFM.mergeSPCustomFields(d, companyKey, customFields, "ChangeDef", "tChange", "", "CompanyKey = " & companyKey & " and Status = 3")
                ElseIf unsubmitted = 1 Then
                    CFM.mergeSPCustomFields(d, companyKey, customFields, "ChangeDef", "tChange", "", "CompanyKey = " & companyKey & " and Status = 1")
                Else
                    CFM.mergeSPCustomFields(d, companyKey, customFields, "ChangeDef", "tChange", "", "CompanyKey = " & companyKey & " and Status < 4")
                End If

            End If

            ' Clears any parameters left over from the custom-field merges before the list
            ' procedure is called.
            d.RemoveParameters()

            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@Entity", entity)
            ' Picks one of three procedures with the same priority as the merges. Example:
            ' Rejected = 1 and Unsubmitted = 1 gives spAppApprovalGetRejectedList. Only the
            ' pending list, with both flags 0, gets @BackupApprover.
            If rejected = 1 Then
                dt = d.ExecuteDataTable("spAppApprovalGetRejectedList")
            ElseIf unsubmitted = 1 Then
                dt = d.ExecuteDataTable("spAppApprovalGetUnsubmittedList")
            Else
                d.AddParameter("@BackupApprover", BackupApprover)
                dt = d.ExecuteDataTable("spAppApprovalGetList")
            End If


            ' Per-entity post-processing. Each branch ends by storing the table in data under the
            ' entity name, and Case Else stores it unchanged for every entity with no special
            ' handling.
            Select Case entity
                Case "tReviewDeliverable"
                    ' DueDate is converted to the user's time zone for every row. DateSent is
                    ' handled row by row below because older values must stay as stored.
                    TableToLocalTime(dt, "DueDate", rights.TimeZoneIndex)

                    For Each dr2 As DataRow In dt.Rows
                        ' Null DateSent cells are skipped. Values before the fixed cutoff are left
                        ' as stored, and only later values are converted with the user's
                        ' TimeZoneIndex, inside BeginEdit and EndEdit on that row.
                        If Not IsDBNull(dr2.Item("DateSent")) Then
                            Dim d2 As Date = CType(dr2.Item("DateSent"), Date)
                            If d2 < #4/1/2019# Then
                                'Nothing I'll leave it to what the original dates were
                            Else
                                dr2.BeginEdit()
                                dr2.Item("DateSent") = ToLocalTime(d2, CInt(rights.TimeZoneIndex))
                                dr2.EndEdit()
                            End If
                        End If
                    Next
                    data.Item("tReviewDeliverable") = dt

                Case "myMeeting"
                    ' Start and end of my and other meetings are converted with the user's zone,
                    ' given as a comma-separated column list.
                    TableToLocalTime(dt, "EventStart,EventEnd", rights.TimeZoneIndex)
                    data.Item("myMeeting") = dt

                Case "otherMeeting"
                    TableToLocalTime(dt, "EventStart,EventEnd", rights.TimeZoneIndex)
                    data.Item("otherMeeting") = dt

                Case "submittedMeeting"
                    ' Submitted and unsubmitted meetings pass two extra arguments, 0 and the
                    ' column name TimeZoneIndex, to TableToLocalTime. The other meeting lists do
                    ' not, so these two lists use a different conversion call.
                    TableToLocalTime(dt, "EventStart,EventEnd", rights.TimeZoneIndex, 0, "TimeZoneIndex")
                    data.Item("submittedMeeting") = dt

                Case "rejectedMeeting"
                    TableToLocalTime(dt, "EventStart,EventEnd", rights.TimeZoneIndex)
                    data.Item("rejectedMeeting") = dt

                Case "unsubmittedMeeting"
                    TableToLocalTime(dt, "EventStart,EventEnd", rights.TimeZoneIndex, 0, "TimeZoneIndex")
                    data.Item("unsubmittedMeeting") = dt

                Case "tRequest"

                    TableToLocalTime(dt, "DueDate,DateActivated", rights.TimeZoneIndex)
                    data.Item("tRequest") = dt
                    ' Field definitions are sent only when the grid column list names at least one
                    ' column with the CF_ prefix. A grid without custom columns gets no fieldList
                    ' entry.
                    If customFields.IndexOf("CF_") > -1 Then
                        data.Add("fieldList", CFM.loadFieldDefs("RequestDef", companyKey))
                    End If

                Case "tRequestOthers"

                    ' tRequestOthers is stored without the DueDate and DateActivated conversion
                    ' that tRequest gets, so those times reach the client as returned by the
                    ' procedure.
                    data.Item("tRequestOthers") = dt
                    If customFields.IndexOf("CF_") > -1 Then
                        data.Add("fieldList", CFM.loadFieldDefs("RequestDef", companyKey))
                    End If

                Case "tVoucherCC"
                    ' For every row with a nonblank CreditCardNumber, the stored value is
                    ' decrypted and passed to maskCCData with 4, and the result replaces the cell.
                    ' The list sent back therefore carries the masked value, not the stored one.
                    ' Blank numbers are left alone.
                    For Each order As Object In dt.Rows
                        If OverrideNull(order("CreditCardNumber")).Length > 0 Then
                            order("CreditCardNumber") = maskCCData(Decrypt(OverrideNull(order("CreditCardNumber")), True), 4)
                        End If
                    Next
                    data.Add(entity, dt)
                Case "tChange"

                    ' Change rows convert four date columns: the request due and activation dates
                    ' plus the change's own added and updated dates.
                    TableToLocalTime(dt, "DueDate,DateActivated,ChangeDateAdded,ChangeDateUpdated", rights.TimeZoneIndex)
                    data.Item("tChange") = dt

                    If customFields.IndexOf("CF_") > -1 Then
                        data.Add("fieldList", CFM.loadFieldDefs("ChangeDef", companyKey))
                    End If

                Case Else
                    data.Add(entity, dt)
            End Select

            ' Restores automatic connection closing after the last query of this call.
            d.AutoCloseConnection = True

            Return setResponse()
        End Function

#End Region

        ''' <summary>
        ''' Applies Approve, Reject, Unapprove or Submit to each time sheet row by calling
        ''' Time.changeTimesheetStatus with a numeric status. Project rollup is turned off per
        ''' sheet, and projectRollupOnTimeSheets does that work as a separate call. A failed row is
        ''' logged under its TimeSheetKey and the loop goes on to the next row.
        ''' </summary>
        Public Function processTimeSheetApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim timesheets As System.Array = CType(parms("TimeSheets"), System.Array)
            Dim timesheetKey As Long = 0
            Dim timesheetResponse As ASObject
            Dim time As New WJAPP.Framework.CommonObjects.Time()
            ' Unlike the other process functions, this request object is built from the incoming
            ' request rather than from companyKey and userKey. It is reused for every row after
            ' clearParams.
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(request)

            For Each timesheet As Object In timesheets
                ' Blank keys become 0, so a row without TimeSheetKey is still sent and any
                ' resulting error is keyed "0".
                timesheetKey = OverrideBlank(timesheet("TimeSheetKey"), 0, "")

                req.clearParams()

                req.addParam("timesheetKey", timesheetKey)
                req.addParam("comments", OverrideBlank(timesheet("ApprovalComments"), ""))
                req.addParam("ApproverKey", userKey)

                ' Actions are case-insensitive. approve sends status 4, reject 3, submit 2, and
                ' unapprove sends 1 plus action = "unapprove". Example: a row with Action "Reject"
                ' reaches changeTimesheetStatus with status 3. An unrecognised action adds no
                ' status.
                Select Case OverrideBlank(timesheet("Action"), "").ToLower
                    Case "approve"
                        req.addParam("status", 4)
                    Case "reject"
                        req.addParam("status", 3)
                    Case "unapprove"
                        req.addParam("status", 1)
                        req.addParam("action", "unapprove")
                    Case "submit"
                        req.addParam("status", 2)
                End Select

                ' Rollup stays off per sheet so that a batch does not roll up the same project
                ' once per time sheet.
                req.addParam("doProjectRollup", 0)

                timesheetResponse = time.changeTimesheetStatus(req)

                If responseErrorsExist(timesheetResponse) Then
                    appendError(getResponseErrorMessage(timesheetResponse), "row", CStr(timesheetKey), "time")
                End If
            Next

            Return response
        End Function

        ''' <summary>
        ''' Sends each expense envelope row to ExpenseReport as a small data object holding key,
        ''' reference, comments, owner and submitter. The approve, reject, unapprove or
        ''' submitForApproval method is chosen by the row's Action. Failures are recorded per row
        ''' under ExpenseEnvelopeKey.
        ''' </summary>
        Public Function processExpenseReportApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim expenses As System.Array = CType(parms("ExpenseEnvelopes"), System.Array)
            Dim expenseKey As Long = 0
            Dim expenseResponse As ASObject = Nothing
            Dim expenseReport As New WJAPP.Modules.User.ExpenseReport()
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            For Each expense As Object In expenses
                expenseKey = OverrideBlank(expense("ExpenseEnvelopeKey"), 0, "")

                ' A new ASObject for each row, so fields from one envelope are never sent with the
                ' next. The row's Reference is sent under the name EnvelopeNumber.
                Dim data As New ASObject
                data.item("ExpenseEnvelopeKey") = expenseKey
                data.item("EnvelopeNumber") = OverrideBlank(expense("Reference"))
                data.item("ApprovalComments") = OverrideBlank(expense("ApprovalComments"))
                data.item("UserKey") = OverrideBlank(expense("UserKey"), 0, "")
                data.item("SubmittedByKey") = OverrideBlank(expense("SubmittedByKey"), 0, "")

                req.clearParams()
                req.addParam("data", data)

                Select Case OverrideBlank(expense("Action"), "").ToLower
                    Case "approve"
                        expenseResponse = expenseReport.approve(req)
                    Case "reject"
                        expenseResponse = expenseReport.reject(req)
                    Case "unapprove"
                        expenseResponse = expenseReport.unapprove(req)
                    Case "submit"
                        expenseResponse = expenseReport.submitForApproval(req)
                End Select

                If responseErrorsExist(expenseResponse) Then
                    appendError(getResponseErrorMessage(expenseResponse), "row", CStr(expenseKey), "expenseReport")
                End If
            Next

            Return response

        End Function

        ''' <summary>
        ''' Updates billing worksheet status. Whether a row is approved outright or only moved
        ''' forward depends on the user's billingeditinvoice right and on which list the row came
        ''' from, given by its Entity value. Comments are cut to 300 characters and the row's
        ''' project and campaign keys go along.
        ''' </summary>
        Public Function processBillingWorksheetApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim worksheets As System.Array = CType(parms("Worksheets"), System.Array)
            Dim billingKey As Long = 0
            Dim entity As String = ""
            Dim worksheetResponse As ASObject = Nothing
            Dim billing As New WJAPP.Modules.Billing.Worksheet()
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            For Each worksheet As Object In worksheets
                billingKey = OverrideBlank(worksheet("EntityKey"), 0, "")
                entity = OverrideBlank(worksheet("Entity"), "")
                ' Reset for each row so a row that makes no call, such as a non-approve action on
                ' a tBilling row, is not judged by the previous row's response.
                worksheetResponse = Nothing

                req.addParam("billingKey", billingKey)
                req.addParam("billingID", OverrideBlank(worksheet("Reference")))

                ' Left cuts approval comments to at most 300 characters; shorter text passes
                ' unchanged. Estimates, vouchers, journal entries, invoices, orders and card
                ' charges use the same cut.
                req.addParam("approvalComments", Left(OverrideBlank(worksheet("ApprovalComments")), 300))

                req.addParam("projectKey", OverrideBlank(worksheet("ProjectKey"), 0, ""))
                req.addParam("campaignKey", OverrideBlank(worksheet("CampaignKey"), 0, ""))
                req.addParam("userKey", parms("userKey"))

                Select Case OverrideBlank(worksheet("Action")).ToLower
                    Case "approve"
                        ' Approve gives status 4 when the user holds billingeditinvoice or the row
                        ' came from the tBillingApprove list, and status 2 otherwise. Example: a
                        ' tBilling row approved by a user without the right is written with status
                        ' 2.
                        If permissions.hasRight("billingeditinvoice", True) Or entity = "tBillingApprove" Then
                            req.addParam("status", 4)
                            worksheetResponse = billing.updateWorksheetStatus(req)
                        Else
                            req.addParam("status", 2)
                            worksheetResponse = billing.updateWorksheetStatus(req)
                        End If
                    Case Else
                        ' Any action other than approve writes status 3, but only for
                        ' tBillingApprove rows. Other rows make no call for such actions and add
                        ' no error.
                        If entity = "tBillingApprove" Then
                            req.addParam("status", 3)
                            worksheetResponse = billing.updateWorksheetStatus(req)
                        End If
                End Select

                If responseErrorsExist(worksheetResponse) Then
                    appendError(getResponseErrorMessage(worksheetResponse), "row", CStr(billingKey), "billingWorksheet")
                End If
            Next

            Return response

        End Function

        ''' <summary>
        ''' Sends each estimate row to Estimate by Action, with cancel as a fifth choice. If any
        ''' row's response carries accessDenied = True, the whole call ends with
        ''' setResponseAccessDenied, and later rows are not processed.
        ''' </summary>
        Public Function processEstimateApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim estimates As System.Array = CType(parms("Estimates"), System.Array)
            Dim estimateKey As Long = 0
            Dim entity As String = ""
            Dim estimateResponse As ASObject = Nothing
            Dim projEstimate As New WJAPP.Modules.Projects.Estimate()
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            For Each estimate As Object In estimates
                estimateKey = OverrideBlank(estimate("EntityKey"), 0, "")
                entity = OverrideBlank(estimate("Entity"), "")

                req.addParam("EstimateKey", estimateKey)
                req.addParam("ApprovalComments", Left(OverrideBlank(estimate("ApprovalComments")), 300))
                req.addParam("UserKey", parms("userKey"))

                Select Case OverrideBlank(estimate("Action"), "").ToLower
                    Case "approve"
                        estimateResponse = projEstimate.approve(req)
                    Case "reject"
                        estimateResponse = projEstimate.reject(req)
                    Case "unapprove"
                        estimateResponse = projEstimate.unapprove(req)
                    Case "submit"
                        estimateResponse = projEstimate.submitForApproval(req)
                    Case "cancel"
                        estimateResponse = projEstimate.cancel(req)
                End Select

                ' Rows handled before the denied one have already been sent to Estimate; returning
                ' here does not undo them. Only the remaining rows are skipped.
                If estimateResponse("accessDenied") = True Then Return setResponseAccessDenied()

                If responseErrorsExist(estimateResponse) Then
                    appendError(getResponseErrorMessage(estimateResponse), "row", CStr(estimateKey), "estimate")
                End If
            Next

            Return response

        End Function

        ''' <summary>
        ''' Handles voucher rows. The whole row object is passed to Voucher as well as the key,
        ''' comments and user key, and the module method is chosen by Action.
        ''' </summary>
        Public Function processVoucherApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim vouchers As System.Array = CType(parms("Vouchers"), System.Array)
            Dim voucherKey As Long = 0
            Dim voucherResponse As ASObject = Nothing
            Dim prjVoucher As New WJAPP.Modules.Purchasing.Voucher()
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            For Each voucher As Object In vouchers
                ' VoucherKey wins when present; otherwise EntityKey is used; otherwise 0. Example:
                ' VoucherKey blank and EntityKey 812 gives 812. The key is then written back into
                ' the row so the row sent as "Voucher" carries it too.
                voucherKey = OverrideBlank(voucher("VoucherKey"), OverrideBlank(voucher("EntityKey"), 0, ""), "")
                voucher("VoucherKey") = voucherKey

                req.addParam("Voucher", voucher)
                req.addParam("VoucherKey", voucherKey)

                req.addParam("ApprovalComments", Left(OverrideBlank(voucher("ApprovalComments")), 300))
                req.addParam("UserKey", parms("userKey"))

                Select Case OverrideBlank(voucher("Action"), "").ToLower
                    Case "approve"
                        voucherResponse = prjVoucher.approve(req)
                    Case "reject"
                        voucherResponse = prjVoucher.reject(req)
                    Case "unapprove"
                        voucherResponse = prjVoucher.unapprove(req)
                    Case "submit"
                        voucherResponse = prjVoucher.submitForApproval(req)
                End Select

                If responseErrorsExist(voucherResponse) Then
                    appendError(getResponseErrorMessage(voucherResponse), "row", CStr(voucherKey), "voucher")
                End If
            Next

            Return response

        End Function

        ''' <summary>
        ''' Same pattern as vouchers, for journal entries. The key falls back from JournalEntryKey
        ''' to EntityKey and is written back into the row before the row is passed to JournalEntry.
        ''' </summary>
        Public Function processJEApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim JournalEntries As System.Array = CType(parms("JournalEntries"), System.Array)
            Dim JeKey As Long = 0
            Dim jeResponse As ASObject = Nothing
            Dim _JournalEntry As New WJAPP.Modules.GL.JournalEntry()
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            For Each JE As Object In JournalEntries
                ' A blank JournalEntryKey takes EntityKey, and 0 if both are blank. Writing it
                ' back keeps the row and the separate JournalEntryKey parameter in step.
                JeKey = OverrideBlank(JE("JournalEntryKey"), OverrideBlank(JE("EntityKey"), 0, ""), "")
                JE("JournalEntryKey") = JeKey

                req.addParam("JournalEntry", JE)
                req.addParam("JournalEntryKey", JeKey)

                req.addParam("ApprovalComments", Left(OverrideBlank(JE("ApprovalComments")), 300))
                req.addParam("UserKey", parms("userKey"))

                Select Case OverrideBlank(JE("Action"), "").ToLower
                    Case "approve"
                        jeResponse = _JournalEntry.approve(req)
                    Case "reject"
                        jeResponse = _JournalEntry.reject(req)
                    Case "unapprove"
                        jeResponse = _JournalEntry.unapprove(req)
                    Case "submit"
                        jeResponse = _JournalEntry.submitForApproval(req)
                End Select

                If responseErrorsExist(jeResponse) Then
                    appendError(getResponseErrorMessage(jeResponse), "row", CStr(JeKey), "journalEntry")
                End If
            Next

            Return response
        End Function

        ''' <summary>
        ''' Invoice rows go to ClientInvoice. Only approve, reject and submit are mapped here, so an
        ''' unapprove row makes no call.
        ''' </summary>
        Public Function processInvoiceApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim invoices As System.Array = CType(parms("Invoices"), System.Array)
            Dim invoiceKey As Long = 0
            Dim invoiceResponse As ASObject = Nothing
            Dim prjInvoice As New WJAPP.Modules.Billing.ClientInvoice()
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            For Each invoice As Object In invoices
                invoiceKey = OverrideBlank(invoice("InvoiceKey"), OverrideBlank(invoice("EntityKey"), 0, ""), "")

                req.addParam("InvoiceKey", invoiceKey)
                req.addParam("ApprovalComments", Left(OverrideBlank(invoice("ApprovalComments")), 300))
                req.addParam("UserKey", parms("userKey"))

                Select Case OverrideBlank(invoice("Action"), "").ToLower
                    Case "approve"
                        invoiceResponse = prjInvoice.approve(req)
                    Case "reject"
                        invoiceResponse = prjInvoice.reject(req)
                    Case "submit"
                        invoiceResponse = prjInvoice.submitForApproval(req)
                End Select

                If responseErrorsExist(invoiceResponse) Then
                    appendError(getResponseErrorMessage(invoiceResponse), "row", CStr(invoiceKey), "invoice")
                End If
            Next

            Return response

        End Function

        ''' <summary>
        ''' Purchase, insertion and broadcast orders share one screen. POKind comes once from parms,
        ''' not from each row, so every row in a batch goes to the same module. Each row carries its
        ''' number, creator, approver, comments and user key.
        ''' </summary>
        Public Function processPOApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim orders As System.Array = CType(parms("Orders"), System.Array)
            Dim orderKey As Long = 0
            ' Blank POKind becomes 0, which selects PurchaseOrder. 1 selects InsertionOrder and 2
            ' selects BroadcastOrder. Any other value matches no case, and no module call is made
            ' for any row.
            Dim POKind As Long = OverrideBlank(parms("POKind"), 0, "")
            Dim orderResponse As ASObject = Nothing
            Dim poOrder As New WJAPP.Modules.Purchasing.PurchaseOrder()
            Dim bCast As New WJAPP.Modules.Media.BroadcastOrder()
            Dim insert As New WJAPP.Modules.Media.InsertionOrder()
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            For Each order As Object In orders
                orderKey = OverrideBlank(order("PurchaseOrderKey"), OverrideBlank(order("EntityKey"), 0, ""), "")

                req.addParam("PurchaseOrderKey", orderKey)
                req.addParam("PurchaseOrderNumber", order("PurchaseOrderNumber"))
                req.addParam("CreatedByKey", order("CreatedByKey"))

                req.addParam("POKind", POKind)

                ' The approver sent is always the signed-in userKey, while UserKey below comes
                ' from the incoming parms.
                req.addParam("ApprovedByKey", userKey)

                req.addParam("ApprovalComments", Left(OverrideBlank(order("ApprovalComments")), 300))
                req.addParam("UserKey", parms("userKey"))

                Select Case POKind
                    Case 0
                        Select Case OverrideBlank(order("Action"), "").ToLower
                            Case "approve"
                                orderResponse = poOrder.approve(req)
                            Case "reject"
                                orderResponse = poOrder.reject(req)
                            Case "submit"
                                orderResponse = poOrder.submitForApproval(req)
                        End Select
                    Case 1
                        Select Case OverrideBlank(order("Action"), "").ToLower
                            Case "approve"
                                orderResponse = insert.approve(req)
                            Case "reject"
                                orderResponse = insert.reject(req)
                            Case "submit"
                                orderResponse = insert.submitForApproval(req)
                        End Select
                    Case 2
                        Select Case OverrideBlank(order("Action"), "").ToLower
                            Case "approve"
                                orderResponse = bCast.approve(req)
                            Case "reject"
                                orderResponse = bCast.reject(req)
                            Case "submit"
                                orderResponse = bCast.submitForApproval(req)
                        End Select
                End Select

                If responseErrorsExist(orderResponse) Then
                    appendError(getResponseErrorMessage(orderResponse), "row", CStr(orderKey), "invoice")
                End If
            Next

            Return response

        End Function

        ''' <summary>
        ''' Credit card charge rows (vouchers) go to CreditCard by Action. Unlike the other process
        ''' functions, no UserKey parameter is sent. A response without errors is still checked for
        ''' an accessDenied flag, and such rows get the fixed access-denied message.
        ''' </summary>
        Public Function processCCApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim charges As System.Array = CType(parms("Charges"), System.Array)
            Dim chargeKey As Long = 0
            Dim chargeResponse As ASObject = Nothing
            Dim ccHelper As New WJAPP.Modules.Purchasing.CreditCard()
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            For Each charge As Object In charges
                chargeKey = OverrideBlank(charge("VoucherKey"), OverrideBlank(charge("EntityKey"), 0, ""), "")

                req.addParam("VoucherKey", chargeKey)
                req.addParam("ApprovalComments", Left(OverrideBlank(charge("ApprovalComments")), 300))

                Select Case OverrideBlank(charge("Action"), "").ToLower
                    Case "approve"
                        chargeResponse = ccHelper.approve(req)
                    Case "reject"
                        chargeResponse = ccHelper.reject(req)
                    Case "submit"
                        chargeResponse = ccHelper.submitForApproval(req)
                End Select

                If responseErrorsExist(chargeResponse) Then

                    appendError(getResponseErrorMessage(chargeResponse), "row", CStr(chargeKey), "charges")

                Else

                    ' A blank or missing accessDenied value counts as False, so only an explicit
                    ' true flag adds the error.
                    If (OverrideBlank(chargeResponse.item("accessDenied"), False, "")) Then

                        appendError(accessDeniedError, "row", CStr(chargeKey), "charges")

                    End If

                End If
            Next

            Return response

        End Function

        ''' <summary>
        ''' Three meeting lists need three different calls, chosen by the Entity parameter.
        ''' Submitted meetings are approved or rejected through Today, unsubmitted ones are
        ''' submitted through Meeting, and every other entity updates the attendee's attendance
        ''' through Meeting. Each branch uses its own request object and clears it for each row.
        ''' </summary>
        Public Function processMeetingApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response


            Dim meetings As System.Array = CType(parms("Meetings"), System.Array)
            Dim entity As String = OverrideBlank(parms("Entity"))
            If entity = "submittedMeeting" Then
                Dim today As New WJAPP.Modules.User.Today()

                Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

                For Each m As ASObject In meetings
                    req.clearParams()
                    req.addParam("calendarKey", OverrideBlank(m("CalendarKey"), 0, ""))
                    req.addParam("approvalComments", OverrideBlank(m("ApprovalComments")))
                    ' This local response holds only one call's result. Errors still go into the
                    ' shared response through appendError, which setResponse returns at the end.
                    Dim response As ASObject
                    ' A row Status of 3 means reject; any other value means approve. A blank
                    ' Status becomes 2, which approves.
                    If OverrideBlank(m("Status"), 2, "") = 3 Then
                        response = today.rejectMeeting(req)
                    Else
                        response = today.approveMeeting(req)
                    End If
                    If GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(response) Then
                        ' Errors from the submitted and unsubmitted branches carry an empty row
                        ' key, so the client cannot tie them to a single meeting.
                        appendError(GALTEVIO.Framework.RemoteObjectRequest.getResponseErrorMessage(response), "row", "", "")
                    End If
                Next
            ElseIf entity = "unsubmittedMeeting" Then
                Dim meeting As New WJAPP.Modules.CM.Meeting()

                Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

                For Each m As ASObject In meetings
                    req.clearParams()
                    req.addParam("calendarKey", OverrideBlank(m("CalendarKey"), 0, ""))
                    Dim response As ASObject
                    response = meeting.submitForApproval(req)
                    If GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(response) Then
                        appendError(GALTEVIO.Framework.RemoteObjectRequest.getResponseErrorMessage(response), "row", "", "")
                    End If
                Next
            Else ' UnApproved

                Dim meetingObj As New WJAPP.Modules.CM.Meeting()

                Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

                For Each m As ASObject In meetings
                    req.clearParams()
                    req.addParam("CalendarKey", OverrideBlank(m("CalendarKey"), 0, ""))
                    req.addParam("Status", OverrideBlank(m("Status"), 0, ""))
                    req.addParam("Comments", OverrideBlank(m("ApprovalComments"), ""))
                    req.addParam("attendeeUserKey", OverrideBlank(m("UserKey"), 0, ""))
                    Dim response As ASObject
                    response = meetingObj.updateAttendance(req)
                    ' The key used to report errors is EntityKey when the row's Status is 3 and
                    ' MeetingKey otherwise. Example: Status 3 with EntityKey 77 reports row "77".
                    Dim rowKey As String = CStr(If(OverrideBlank(m("Status"), 0, "") = 3, m("EntityKey"), m("MeetingKey")))
                    If GALTEVIO.Framework.RemoteObjectRequest.responseErrorsExist(response) Then
                        appendError(GALTEVIO.Framework.RemoteObjectRequest.getResponseErrorMessage(response), "row", rowKey, "")
                    Else
                        If (OverrideBlank(response.item("accessDenied"), False, "")) Then appendError(accessDeniedError, "row", rowKey, "")
                    End If
                Next
            End If

            Return setResponse()
        End Function


#Region "Request"

        ''' <summary>
        ''' Updates project request, implements the new approval process.
        ''' </summary>
        Public Function updateProjectRequestApproval(ByVal request As ASObject) As ASObject
            ' Older route for project requests built on ApprovalProcess. For each row it checks
            ' that the user is the assigned approver or that approver's backup. It then records
            ' approve or reject with comments, logs an event and mails the requester. It writes
            ' request status 4 or 3 only inside the branch where the request's NotifyEmail passes
            ' ValidateEMail.
            If Not initRequest(request) Then Return response

            Dim requests As System.Array = CType(parms("Requests"), System.Array)
            Dim requestKey As Long = 0

            Dim approvalProcess As New WJAPP.Modules.Common.ApprovalProcess()

            '---------------------------------
            ' retrieve the user's email for sending
            '---------------------------------
            Dim rights As New GALTEVIO.Framework.Rights(userKey, True)

            ' The loop variable reuses the name request, so inside the loop request is the row
            ' from Requests, not the incoming call.
            For Each request In requests

                requestKey = OverrideBlank(request("RequestKey"), OverrideBlank(request("EntityKey"), 0, ""), "")
                Dim rejectReasonKey As Long = OverrideBlank(request("RejectReasonKey"), 0, "")
                Dim comments As String = OverrideBlank(request("ApprovalComments"))
                Dim actFromRoot As Boolean = OverrideBlank(request("fromRoot"), False, "")
                Dim assignedUserKey As Long = OverrideBlank(request("AssignedUserKey"), 0, "")

                Dim isBackupApprover As Boolean = False
                ' GetCurrentStep loads the request's current step into approvalProcess. The Users
                ' view read below depends on this having run for the same request key.
                If approvalProcess.GetCurrentStep("ProjectRequest", requestKey) Then
                    Dim approvalStep As DataRow = approvalProcess.CurrentStep
                End If
                ' Are we acting as the backup approver?
                If Not assignedUserKey = userKey Then
                    isBackupApprover = True
                End If

                Dim rejectReason As String = ""
                If rejectReasonKey > 0 Then
                    d.RemoveParameters()
                    ' The reason name is looked up only for a positive key, and a null result
                    ' becomes an empty string. That empty string later drops the "Reason:" part of
                    ' the log and mail text.
                    rejectReason = OverrideNull(d.ExecScalar(CommandType.Text, "select ReasonName from tRequestRejectReason (nolock) where RequestRejectReasonKey = " & rejectReasonKey))
                End If

                ' Only allow assigned user or the backup approver
                Dim usersDV As DataView = approvalProcess.Users
                ' With no Users view the function returns at once, so later rows in the batch are
                ' not processed.
                If usersDV Is Nothing Then Return response
                ' Keeps only active step users whose assigned user is the row's AssignedUserKey
                ' and who are either the signed-in user or list them as BackupApprover. No match
                ' means access denied for this row, and the loop moves on to the next row.
                usersDV.RowFilter = "AssignedUserKey = " & assignedUserKey & " AND (AssignedUserKey = " & userKey & " OR BackupApprover = " & userKey & ") AND ActiveUser = 1"

                Dim stepUserKey As Long
                Dim stepKey As Long
                If usersDV.Count > 0 Then
                    Dim dRow As DataRowView = usersDV(0)
                    stepUserKey = OverrideNull(dRow.Item("ApprovalStepUserKey"), 0)
                    stepKey = OverrideNull(dRow.Item("ApprovalStepKey"), 0)
                Else
                    appendError(accessDeniedError, "row", CStr(requestKey), "request")
                    Continue For
                End If

                approvalProcess.ApprovalMessage = "You have been sent this project request to review and approve"
                approvalProcess.NotifyMessage = "You have been sent this message to notify you of a project request"
                approvalProcess.FromRoot = actFromRoot

                'update request
                d.RemoveParameters()
                d.AddParameter("@RequestKey", requestKey)
                Dim drRequest As DataRow = d.ExecuteDataRow("sptRequestGet")
                ' If sptRequestGet returns no row, the function returns and later rows in the
                ' batch are not processed.
                If Not d.Populated Then Return response
                Dim requestIDSubj As String = OverrideNull(drRequest.Item("RequestID"), "")
                ' The display name is RequestID, plus an underscore and the Subject when there is
                ' one. Example: RequestID "1042" and Subject "Brochure" give "1042_Brochure"; an
                ' empty Subject gives "1042".
                If OverrideNull(drRequest.Item("Subject"), "") <> "" Then requestIDSubj &= "_" & OverrideNull(drRequest.Item("Subject"))

                ' Send backup approver message
                If isBackupApprover Then
                    ' The backup note is appended after a line feed, so it reaches the approval
                    ' step, the logged message and the reject mail text as part of comments.
                    If OverrideBlank(request("Action"), "").ToLower = "approve" Then
                        comments &= vbLf & "Approved by " & GetUserName(userKey) & " as backup approver"
                    Else
                        comments &= vbLf & "Declined by " & GetUserName(userKey) & " as backup approver"
                    End If
                End If

                approvalProcess.ProjDisplayName = requestIDSubj
                approvalProcess.SubjectSuffix = " for your review and approval"
                approvalProcess.SubjectNotifySuffix = "has been reviewed and approved"
                Dim s As New GALTEVIO.Framework.DBSession()
                s.Load("user", userKey)
                Dim changeMsg As String = ""
                If OverrideBlank(request("Action"), "").ToLower = "approve" Then
                    ' The request's own subject template replaces @@REQUESTNUMBER@@ with the
                    ' display name. A blank template gives an empty CustomEmailSubject.
                    approvalProcess.CustomEmailSubject = OverrideBlank(drRequest.Item("ApproveEmailSubject"), "").ToString.Replace("@@REQUESTNUMBER@@", requestIDSubj)
                    approvalProcess.Approve(stepKey, assignedUserKey, WJAPP.Modules.Common.ApprovalProcess.ActionType.Approve, comments, "Project Request", s)
                    If isBackupApprover Then
                        ' Log text adds ". Comment: " only when comments are not empty. For a
                        ' backup, comments already hold the backup note added above, so that
                        ' branch always takes the comment form.
                        If comments.Length > 0 Then
                            changeMsg = "This project request was approved by backup approver " & GetUserName(userKey) & ". Comment: " & comments
                        Else
                            changeMsg = "This project request was approved by backup approver " & GetUserName(userKey) & "."
                        End If
                        LogEvent(companyKey, userKey, "Project Request", requestKey, "Approved", 0, changeMsg, requestIDSubj)
                    Else
                        If comments.Length > 0 Then
                            changeMsg = "This project request was approved. Comment: " & comments
                        Else
                            changeMsg = "This project request was approved."
                        End If
                        LogEvent(companyKey, userKey, "Project Request", requestKey, "Approved", 0, changeMsg, requestIDSubj)
                    End If
                Else
                    approvalProcess.CustomEmailSubject = OverrideBlank(drRequest.Item("RejectEmailSubject"), "").ToString.Replace("@@REQUESTNUMBER@@", requestIDSubj)
                    approvalProcess.Approve(stepKey, assignedUserKey, WJAPP.Modules.Common.ApprovalProcess.ActionType.Reject, comments, "Project Request", s)
                    If isBackupApprover Then
                        ' Rejection log text has four forms, built from whether a reason name and
                        ' comments exist. Example: reason "Budget" with no comments gives "This
                        ' project request was rejected. Reason: Budget."
                        If rejectReason.Length > 0 Then
                            If comments.Length > 0 Then
                                changeMsg = "This project request was rejected by backup approver " & GetUserName(userKey) & ". Reason: " & rejectReason & ". Comment: " & comments
                            Else
                                changeMsg = "This project request was rejected by backup approver " & GetUserName(userKey) & ". Reason: " & rejectReason & "."
                            End If
                        Else
                            If comments.Length > 0 Then
                                changeMsg = "This project request was rejected by backup approver " & GetUserName(userKey) & ". Comment: " & comments
                            Else
                                changeMsg = "This project request was rejected by backup approver " & GetUserName(userKey) & "."
                            End If
                        End If
                        LogEvent(companyKey, userKey, "Project Request", requestKey, "Rejected", 0, changeMsg, requestIDSubj)
                    Else
                        If rejectReason.Length > 0 Then
                            If comments.Length > 0 Then
                                changeMsg = "This project request was rejected. Reason: " & rejectReason & ". Comment: " & comments
                            Else
                                changeMsg = "This project request was rejected. Reason: " & rejectReason & "."
                            End If
                        Else
                            If comments.Length > 0 Then
                                changeMsg = "This project request was rejected. Comment: " & comments
                            Else
                                changeMsg = "This project request was rejected."
                            End If
                        End If
                        LogEvent(companyKey, userKey, "Project Request", requestKey, "Rejected", 0, changeMsg, requestIDSubj)
                    End If
                End If

                Dim emailObj As New GALTEVIO.Framework.EmailV2(companyKey, userKey)
                Dim emailHashtable As New ASObject
                ' Mail and status writes happen only when the request's NotifyEmail passes
                ' ValidateEMail. Without a valid address, this function writes no status change to
                ' the request.
                If ValidateEMail(drRequest.Item("NotifyEmail")) Then
                    If OverrideBlank(request("Action"), "").ToLower = "approve" Then
                        ' On approve, mail and the status-4 write happen only once ProcessComplete
                        ' reports the whole route done. An approval that leaves later steps open
                        ' changes nothing here.
                        If approvalProcess.ProcessComplete("ProjectRequest", requestKey) Then
                            Try
                                With emailObj
                                    .addTo(drRequest.Item("NotifyEmail"))
                                    If ValidateEMail(OverrideBlank(drRequest.Item("BackupApproverEmail"))) Then
                                        .addTo(drRequest.Item("BackupApproverEmail"))
                                    End If

                                    emailHashtable("message") = "Your request has been reviewed and approved"
                                    ' The message goes out only when processEmailPage returns a
                                    ' positive count. Any exception while building or sending it
                                    ' is caught and ignored, so the status update below still
                                    ' runs.
                                    Dim emailSent As Integer = .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.TargetedEmail, 0, Nothing, False, emailHashtable)
                                    If emailSent > 0 Then
                                        .subject = OverrideBlank(drRequest.Item("ApproveEmailSubject"), "Your project request (" & requestIDSubj & ") has been reviewed and approved").ToString.Replace("@@REQUESTNUMBER@@", requestIDSubj)
                                        .from = rights.Email
                                        .sendMail("approvals", "")
                                    End If
                                End With
                            Catch ex As Exception
                            End Try

                            d.RemoveParameters()
                            d.AddParameter("@RequestKey", requestKey)
                            d.AddParameter("@UserKey", userKey)
                            d.AddParameter("@Status", 4)
                            d.ExecNonQuery("sptRequestUpdateStatus")

                        End If
                    Else
                        ' The reject mail body always starts with "Comments: ". The reason follows
                        ' on a new line only when one was found.
                        Dim emailMessage As String = "Comments: " & comments
                        If rejectReason.Length > 0 Then emailMessage &= vbNewLine & "  Reason: " & rejectReason
                        emailHashtable("message") = emailMessage
                        With emailObj
                            Dim emailSent As Integer = .processEmailPage(GALTEVIO.Framework.EmailV2.EmailType.TargetedEmail, 0, Nothing, False, emailHashtable)
                            ' Here recipients are added after processEmailPage, while the approve
                            ' path adds them before it. A zero result appends an error but the
                            ' status-3 write below still happens.
                            If emailSent > 0 Then
                                .addTo(drRequest.Item("NotifyEmail"))
                                If ValidateEMail(OverrideBlank(drRequest.Item("BackupApproverEmail"))) Then
                                    .addTo(drRequest.Item("BackupApproverEmail"))
                                End If
                                .subject = OverrideBlank(drRequest.Item("RejectEmailSubject"), "Your project request (" & requestIDSubj & ") has been declined").ToString.Replace("@@REQUESTNUMBER@@", requestIDSubj)
                                .from = rights.Email
                                .sendMail("approvals", "")
                            Else
                                appendError("The request rejected, but there was a problem creating the email to notify the requester")
                            End If
                        End With

                        d.RemoveParameters()
                        d.AddParameter("@RequestKey", requestKey)
                        d.AddParameter("@UserKey", userKey) ' who is rejecting?
                        d.AddParameter("@Status", 3)
                        ' The reject reason key goes through DBValue with 0, so a key of 0 is
                        ' passed in whatever form DBValue gives for that value.
                        d.AddParameter("@RequestRejectReasonKey", DBValue(rejectReasonKey, 0))
                        d.ExecNonQuery("sptRequestUpdateStatus")

                    End If
                End If

            Next

            Return response
        End Function

        ''' <summary>
        ''' Updates project request, implements the new approval process.
        ''' </summary>
        Public Function updateProjectRequestApprovalV2Appove(ByVal request As ASObject) As ASObject
            ' Newer approve route built on ApprovalProcessV2App. Approve returns a MoveStatus, and
            ' that value selects which subject is built, who is notified and whether request
            ' status is written. Complete writes status 4 and skips to the next row. Rejected can
            ' mark the step complete and writes status 3. The other values only send
            ' notifications, because the route continues.
            If Not initRequest(request) Then Return response

            Dim requests As System.Array = CType(parms("Requests"), System.Array)
            Dim requestKey As Long = 0
            Dim entityCompleted As Boolean = False

            Dim s As New GALTEVIO.Framework.DBSession()
            s.Load("user", userKey)

            'requestdef
            Dim requestDefKey As Long = 0

            Dim backupuser As New ASObject
            Dim backupApproverDetails As New ASObject

            'current subject
            Dim ApproveEmailSubject As String = ""

            'backup approver email
            Dim BackupApproverEmail As String = ""
            Dim isBackupApprover As Boolean = False

            Dim rights As New GALTEVIO.Framework.Rights(userKey, True)

            Dim approvalProcess As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App()
            Dim req As New WJAPP.Modules.Projects.Request()



            For Each request In requests

                ' Per-row flags and subject are reset at the top of each pass so one row's state
                ' does not carry into the next.
                isBackupApprover = False
                ApproveEmailSubject = ""

                requestKey = OverrideBlank(request("RequestKey"), OverrideBlank(request("EntityKey"), 0, ""), "")
                requestDefKey = OverrideBlank(request("RequestDefKey"), 0, "")
                Dim rejectReasonKey As Long = OverrideBlank(request("RejectReasonKey"), 0, "")
                Dim comments As String = OverrideBlank(request("ApprovalComments"))
                Dim actFromRoot As Boolean = OverrideBlank(request("fromRoot"), False, "")
                Dim assignedUserKey As Long = OverrideBlank(request("AssignedUserKey"), 0, "")

                Dim moveStatus As GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus
                Dim rejectReason As String = ""

                ' Are we acting as the backup approver?

                If Not assignedUserKey = userKey Then
                    isBackupApprover = True
                End If

                If rejectReasonKey > 0 Then
                    d.RemoveParameters()
                    rejectReason = OverrideNull(d.ExecScalar(CommandType.Text, "select ReasonName from tRequestRejectReason (nolock) where RequestRejectReasonKey = " & rejectReasonKey))
                End If

                ' Loads the assigned user's record. Its BackupApprover field is the only user,
                ' besides the assigned one, allowed to act on the row.
                backupuser = getASObjectFromDataRow(GetUserRow(assignedUserKey))

                If OverrideNull(backupuser.item("BackupApprover"), 0) > 0 Then
                    backupApproverDetails = getASObjectFromDataRow(GetUserRow(OverrideNull(backupuser.item("BackupApprover"))))
                    BackupApproverEmail = OverrideBlank(backupApproverDetails.item("Email"))
                End If
                ' A backup action is refused unless the signed-in user is exactly the assigned
                ' user's BackupApprover. Example: assigned user 5 with BackupApprover 9 lets user
                ' 9 act, while user 12 gets access denied for this row.
                If isBackupApprover AndAlso OverrideNull(backupuser.item("BackupApprover"), 0) <> userKey Then
                    appendError(accessDeniedError, "row", CStr(requestKey), "request")
                    Continue For
                End If

                If isBackupApprover Then
                    comments &= vbLf & "Approved by " & GetUserName(userKey) & " as backup approver"
                End If

                ' Unlike the older route, RequestID and Subject come from the incoming row rather
                ' than from the database.
                Dim requestIDSubj As String = OverrideNull(request("RequestID"), "")
                If OverrideNull(request("Subject"), "") <> "" Then requestIDSubj &= "_" & OverrideNull(request("Subject"))

                ' The step is recorded against the assigned user even when a backup acts. The
                ' backup is shown in comments and in the log text, not in these user arguments.
                moveStatus = approvalProcess.Approve(requestKey, GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Approve, comments, "", assignedUserKey, assignedUserKey, GetUserName(assignedUserKey), , "ProjectRequest")

                Dim changeMsg As String = ""

                ' Because of the check above, the BackupApprover named here is the signed-in user.
                ' The log text therefore names the person who acted.
                If isBackupApprover Then
                    If comments.Length > 0 Then
                        changeMsg = "This project request was approved by backup approver " & GetUserName(backupuser.item("BackupApprover")) & ". Comment: " & comments
                    Else
                        changeMsg = "This project request was approved by backup approver " & GetUserName(backupuser.item("BackupApprover")) & "."
                    End If
                    LogEvent(companyKey, userKey, "Project Request", requestKey, "Approved", 0, changeMsg, requestIDSubj)
                Else
                    If comments.Length > 0 Then
                        changeMsg = "This project request was approved. Comment: " & comments
                    Else
                        changeMsg = "This project request was approved."
                    End If
                    LogEvent(companyKey, userKey, "Project Request", requestKey, "Approved", 0, changeMsg, requestIDSubj)
                End If

                ' Complete: notify users with the "complete" subject. If the row has
                ' SendConfirmation = 1 and a valid NotifyEmail, the requester is also sent a
                ' confirmation. Then status 4 is written with the assigned user as actor, and
                ' Continue For skips the routing branches below.
                If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.Complete Then
                    entityCompleted = True

                    ApproveEmailSubject = req.getSubjectV2(requestKey, "complete", approvalProcess, False)

                    approvalProcess.NotifyNotifyUsers("ProjectRequest", requestKey, "complete", s, comments, ApproveEmailSubject, False, moveStatus)

                    ' is send notify email to the entity owner selected? This is configured to the apporver route
                    If OverrideBlank(request("SendConfirmation"), 0, "") = 1 And ValidateEMail(request("NotifyEmail")) Then

                        Dim approvalStepKey As Long = approvalProcess.GetCurrentApprovalStepKey

                        req.NotifySendor(ApproveEmailSubject, request("NotifyEmail"), requestKey, 2, , comments, isBackupApprover, BackupApproverEmail)

                    End If

                    d.RemoveParameters()
                    d.AddParameter("@RequestKey", requestKey)
                    d.AddParameter("@UserKey", assignedUserKey)
                    d.AddParameter("@Status", 4)
                    d.ExecNonQuery("sptRequestUpdateStatus")

                    Continue For

                End If

                ' Every outcome except SentForAprovalNotComplete first sends the "approve"
                ' notification. For Rejected this means approve-style notices go out before the
                ' reject handling at the end.
                If Not moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.SentForAprovalNotComplete Then
                    ApproveEmailSubject = req.getSubjectV2(requestKey, "approve", approvalProcess, False)

                    approvalProcess.NotifyNotifyUsers("ProjectRequest", requestKey, "approve", s, comments, ApproveEmailSubject, False, moveStatus)
                End If

                ' The current step is finished and a new one starts: notify users with the
                ' "newStep" subject, build a "send" subject, reload the current step and ask the
                ' new step's approvers to act. The reload must come before callNotifyApprovers so
                ' that call reaches the new step's approvers.
                If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.SentForAprovalNotComplete Then

                    ApproveEmailSubject = req.getSubjectV2(requestKey, "newStep", approvalProcess, False)

                    approvalProcess.NotifyNotifyUsers("ProjectRequest", requestKey, "newStep", s, comments, ApproveEmailSubject)

                    'need new subject
                    ApproveEmailSubject = req.getSubjectV2(requestKey, "send", approvalProcess, False)

                    'get current step
                    approvalProcess.GetCurrentStep(requestKey, "ProjectRequest")

                    req.callNotifyApprovers(approvalProcess, "ProjectRequest", requestKey, "send", s, comments, ApproveEmailSubject)

                End If

                ' A pending next step needs only the approver request. The step is reloaded first
                ' so the notice goes to that step's users.
                If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStepPending Then

                    'need new subject
                    ApproveEmailSubject = req.getSubjectV2(requestKey, "send", approvalProcess, False)

                    'get current step
                    approvalProcess.GetCurrentStep(requestKey, "ProjectRequest")

                    req.callNotifyApprovers(approvalProcess, "ProjectRequest", requestKey, "send", s, comments, ApproveEmailSubject)

                End If

                ' Next sibling step: only the "newStep" notice goes out here; no approver request
                ' is sent from this branch.
                If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStepNextSibling Then

                    'and notify assisgned users
                    ApproveEmailSubject = req.getSubjectV2(requestKey, "newStep", approvalProcess, False)

                    approvalProcess.NotifyNotifyUsers("ProjectRequest", requestKey, "newStep", s, comments, ApproveEmailSubject)

                End If

                If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.Rejected Then

                    'mark step as complete
                    If CBool(approvalProcess.CurrentStep("EnableRouting") = 1 And OverrideNull(approvalProcess.CurrentStep("AllApprove"), 0) = 1) Then
                        'mark current step as approved
                        d.RemoveParameters()
                        d.AddParameter("@ApprovalStepKey", approvalProcess.GetApprovalStepKey(requestKey, "ProjectRequest"))
                        d.ExecNonQuery("sptApprovalStepMarkCompleted")
                    End If

                    d.RemoveParameters()
                    d.AddParameter("@RequestKey", requestKey)
                    d.AddParameter("@UserKey", assignedUserKey) ' who is rejecting?
                    d.AddParameter("@Status", 3)
                    d.AddParameter("@RequestRejectReasonKey", DBValue(rejectReasonKey, 0))
                    d.ExecNonQuery("sptRequestUpdateStatus")

                    ApproveEmailSubject = req.getSubjectV2(requestKey, "reject", approvalProcess, False)

                    ' The confirmation goes to the requester only when the row asks for it and
                    ' NotifyEmail validates. It carries the current step key, with 0 when blank.
                    If OverrideBlank(request("SendConfirmation"), 0, "") = 1 And ValidateEMail(request("NotifyEmail")) Then

                        Dim approvalStepKey As Long = approvalProcess.GetApprovalStepKey(requestKey, "ProjectRequest")

                        req.NotifySendor(ApproveEmailSubject, request("NotifyEmail"), requestKey, 2, OverrideBlank(approvalStepKey, 0, ""), comments, isBackupApprover, BackupApproverEmail)

                    End If
                End If

            Next

            Return response

        End Function

        ''' <summary>
        ''' Newer reject route. The reject subject is built before Approve and passed into it.
        ''' Rejection is logged and notified, and routing notices are sent when the step has routing
        ''' with AllApprove. The request is set to status 3 at once without AllApprove, or only once
        ''' no user on the step is left uncompleted.
        ''' </summary>
        Public Function updateProjectRequestApprovalV2Reject(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim requests As System.Array = CType(parms("Requests"), System.Array)
            Dim requestKey As Long = 0
            Dim entityCompleted As Boolean = False

            Dim s As New GALTEVIO.Framework.DBSession()

            s.Load("user", userKey)

            'requestdef
            Dim requestDefKey As Long = 0


            Dim backupuser As New ASObject
            Dim backupApproverDetails As New ASObject

            'current subject
            Dim ApproveEmailSubject As String = ""

            'backup approver email
            Dim BackupApproverEmail As String = ""

            Dim isBackupApprover As Boolean = False

            Dim rights As New GALTEVIO.Framework.Rights(userKey, True)

            Dim approvalProcess As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App()
            Dim req As New WJAPP.Modules.Projects.Request()

            For Each request In requests

                isBackupApprover = False
                ApproveEmailSubject = ""

                requestKey = OverrideBlank(request("RequestKey"), OverrideBlank(request("EntityKey"), 0, ""), "")
                requestDefKey = OverrideBlank(request("RequestDefKey"), 0, "")
                Dim rejectReasonKey As Long = OverrideBlank(request("RejectReasonKey"), 0, "")
                Dim comments As String = OverrideBlank(request("ApprovalComments"))
                Dim actFromRoot As Boolean = OverrideBlank(request("fromRoot"), False, "")
                Dim assignedUserKey As Long = OverrideBlank(request("AssignedUserKey"), 0, "")

                Dim moveStatus As GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus

                Dim rejectReason As String = ""

                ' Are we acting as the backup approver?

                If Not assignedUserKey = userKey Then
                    isBackupApprover = True
                End If

                If rejectReasonKey > 0 Then
                    d.RemoveParameters()
                    ' Here the reason key is passed as a parameter rather than joined into the SQL
                    ' text. A null result still becomes an empty reason.
                    d.AddParameter("@rejectReasonKey", SqlDbType.Int, CStr(rejectReasonKey))
                    rejectReason = OverrideNull(d.ExecScalar(CommandType.Text, "select ReasonName from tRequestRejectReason (nolock) where RequestRejectReasonKey = @rejectReasonKey"))
                End If


                backupuser = getASObjectFromDataRow(GetUserRow(assignedUserKey))

                If OverrideNull(backupuser.item("BackupApprover"), 0) > 0 Then
                    backupApproverDetails = getASObjectFromDataRow(GetUserRow(OverrideNull(backupuser.item("BackupApprover"))))
                    BackupApproverEmail = OverrideBlank(backupApproverDetails.item("Email"))
                End If
                ' Same backup rule as the approve route: only the assigned user's BackupApprover
                ' may act in place of the assigned user.
                If isBackupApprover AndAlso OverrideNull(backupuser.item("BackupApprover"), 0) <> userKey Then
                    appendError(accessDeniedError, "row", CStr(requestKey), "request")
                    Continue For
                End If


                If isBackupApprover Then
                    comments &= vbLf & "Declined by " & GetUserName(userKey) & " as backup approver"
                End If

                Dim requestIDSubj As String = OverrideNull(request("RequestID"), "")
                If OverrideNull(request("Subject"), "") <> "" Then requestIDSubj &= "_" & OverrideNull(request("Subject"))

                'set the subject
                ApproveEmailSubject = req.getSubjectV2(requestKey, "reject", approvalProcess, False)

                ' The reject subject built just above goes into Approve, and it is also the
                ' subject used for the reject notification below unless a routing branch replaces
                ' it.
                moveStatus = approvalProcess.Approve(requestKey, GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Reject, comments, ApproveEmailSubject, assignedUserKey, assignedUserKey, GetUserName(assignedUserKey), , "ProjectRequest")

                Dim changeMsg As String = ""

                If isBackupApprover Then

                    If rejectReason.Length > 0 Then
                        If comments.Length > 0 Then
                            changeMsg = "This project request was rejected by backup approver " & GetUserName(backupuser.item("BackupApprover")) & ". Reason: " & rejectReason & ". Comment: " & comments
                        Else
                            changeMsg = "This project request was rejected by backup approver " & GetUserName(backupuser.item("BackupApprover")) & ". Reason: " & rejectReason & "."
                        End If
                    Else
                        If comments.Length > 0 Then
                            changeMsg = "This project request was rejected by backup approver " & GetUserName(backupuser.item("BackupApprover")) & ". Comment: " & comments
                        Else
                            changeMsg = "This project request was rejected by backup approver " & GetUserName(backupuser.item("BackupApprover")) & "."
                        End If
                    End If
                    LogEvent(companyKey, userKey, "Project Request", requestKey, "Rejected", 0, changeMsg, requestIDSubj)
                Else
                    If rejectReason.Length > 0 Then
                        If comments.Length > 0 Then
                            changeMsg = "This project request was rejected. Reason: " & rejectReason & ". Comment: " & comments
                        Else
                            changeMsg = "This project request was rejected. Reason: " & rejectReason & "."
                        End If
                    Else
                        If comments.Length > 0 Then
                            changeMsg = "This project request was rejected. Comment: " & comments
                        Else
                            changeMsg = "This project request was rejected."
                        End If
                    End If
                    LogEvent(companyKey, userKey, "Project Request", requestKey, "Rejected", 0, changeMsg, requestIDSubj)
                End If

                ' Users on the notify list are told of the rejection before any routing branch,
                ' whatever MoveStatus came back.
                approvalProcess.NotifyNotifyUsers("ProjectRequest", requestKey, "reject", s, comments, ApproveEmailSubject)

                'mark step as complete
                If CBool(approvalProcess.CurrentStep("EnableRouting") = 1 And OverrideNull(approvalProcess.CurrentStep("AllApprove"), 0) = 1) Then

                    If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.SentForAprovalNotComplete Then
                        'need new subject
                        ApproveEmailSubject = req.getSubjectV2(requestKey, "newStep", approvalProcess, False)

                        approvalProcess.NotifyNotifyUsers("ProjectRequest", requestKey, "newStep", s, comments, ApproveEmailSubject)

                        'need new subject
                        ApproveEmailSubject = req.getSubjectV2(requestKey, "send", approvalProcess, False)

                        'get current step
                        approvalProcess.GetCurrentStep(requestKey, "ProjectRequest")

                        req.callNotifyApprovers(approvalProcess, "ProjectRequest", requestKey, "send", s, comments, ApproveEmailSubject)

                    End If

                    If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStepPending Then
                        'need new subject
                        ApproveEmailSubject = req.getSubjectV2(requestKey, "send", approvalProcess, False)

                        'get current step
                        approvalProcess.GetCurrentStep(requestKey, "ProjectRequest")

                        req.callNotifyApprovers(approvalProcess, "ProjectRequest", requestKey, "send", s, comments, ApproveEmailSubject)

                    End If

                    If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStepNextSibling Then
                        'and notify assisgned users

                        ApproveEmailSubject = req.getSubjectV2(requestKey, "newStep", approvalProcess, False)

                        approvalProcess.NotifyNotifyUsers("ProjectRequest", requestKey, "newStep", s, comments, ApproveEmailSubject)

                    End If

                End If

                ' if all approve is set, we need to confirm that everyone has rejected. if that is true, we rejected the entity
                If OverrideNull(approvalProcess.CurrentStep("AllApprove"), 0) = 1 Then
                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", approvalProcess.CurrentStep("ApprovalStepKey"))
                    'add step user keys
                    Dim approvalstepsUserDv As DataView = d.ExecuteDataView("sptApprovalStepUserGetList")

                    If d.Populated Then
                        approvalstepsUserDv.RowFilter = "CompletedUser = 0"

                        If approvalstepsUserDv.Count = 0 Then

                            d.RemoveParameters()
                            d.AddParameter("@RequestKey", requestKey)
                            d.AddParameter("@UserKey", assignedUserKey) ' who is rejecting?
                            d.AddParameter("@Status", 3)
                            d.AddParameter("@RequestRejectReasonKey", DBValue(rejectReasonKey, 0))
                            d.ExecNonQuery("sptRequestUpdateStatus")

                            If OverrideBlank(request("SendConfirmation"), 0, "") = 1 And ValidateEMail(request("NotifyEmail")) Then

                                Dim approvalStepKey As Long = approvalProcess.GetApprovalStepKey(requestKey, "ProjectRequest")

                                ' ApproveEmailSubject here is whatever the routing branches left.
                                ' That is the reject subject unless one of them replaced it with a
                                ' "newStep" or "send" subject.
                                req.NotifySendor(ApproveEmailSubject, request("NotifyEmail"), requestKey, 2, OverrideBlank(approvalStepKey, 0, ""), comments, isBackupApprover, BackupApproverEmail)

                            End If

                        End If

                    End If

                Else

                    ' Without AllApprove one rejection is enough: status 3 is written with the
                    ' reason key and the confirmation rule is applied right away.
                    d.RemoveParameters()
                    d.AddParameter("@RequestKey", requestKey)
                    d.AddParameter("@UserKey", assignedUserKey) ' who is rejecting?
                    d.AddParameter("@Status", 3)
                    d.AddParameter("@RequestRejectReasonKey", DBValue(rejectReasonKey, 0))
                    d.ExecNonQuery("sptRequestUpdateStatus")


                    If OverrideBlank(request("SendConfirmation"), 0, "") = 1 And ValidateEMail(request("NotifyEmail")) Then

                        Dim approvalStepKey As Long = approvalProcess.GetApprovalStepKey(requestKey, "ProjectRequest")

                        req.NotifySendor(ApproveEmailSubject, request("NotifyEmail"), requestKey, 2, OverrideBlank(approvalStepKey, 0, ""), comments, isBackupApprover, BackupApproverEmail)

                    End If

                End If
            Next

            Return response

        End Function


#End Region


#Region "Change"

        ''' <summary>
        ''' Approves or rejects change requests through ApprovalProcessV2App, with the signed-in
        ''' user and the session's UserName as actor. The MoveStatus from Approve decides notices
        ''' and status in the same pattern as the project request routes. A completed change is
        ''' marked done and has its attachments copied to the entity it belongs to.
        ''' </summary>
        Public Function updateChangeRequestApproval(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim changes As System.Array = CType(parms("Changes"), System.Array)
            Dim changeKey As Long = 0
            Dim s As New GALTEVIO.Framework.DBSession()

            ' The DBSession loaded for the signed-in user supplies UserName for Approve and is
            ' passed to every notification call.
            s.Load("user", userKey)

            Dim approvalProcess As New WJAPP.Framework.CommonObjects.ApprovalProcessV2App
            Dim change As New WJAPP.Modules.Projects.Change

            Dim moveStatus As GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus
            Dim actionStatus As GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType
            Dim ApproveEmailSubject As String = ""

            Dim entityCompleted As Boolean = False

            Dim comments As String = ""
            Dim assignedUserKey As Long = 0

            Dim rights As New GALTEVIO.Framework.Rights(userKey, True)
            Dim changeReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)


            For Each chn As Object In changes

                changeKey = OverrideBlank(chn("ChangeKey"), OverrideBlank(chn("EntityKey"), 0, ""), "")
                comments = OverrideBlank(chn("ApprovalComments"))
                assignedUserKey = OverrideBlank(chn("AssignedUserKey"), 0, "")

                ' The row's Action wins. A blank one falls back to an Action key on the incoming
                ' request object, and anything other than approve follows the reject path.
                If OverrideBlank(chn("Action"), OverrideBlank(request("Action"), "")).ToLower = "approve" Then
                    moveStatus = approvalProcess.Approve(changeKey, GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Approve, comments, "", userKey, userKey, s.UserName, , "tChange")

                    ' Complete: the notify list is told with an empty subject,
                    ' sptChangeMarkCompleted closes the change, and copyChangeAttachments gets the
                    ' change key with the row's Entity and EntityKey. Continue For then skips the
                    ' routing branches.
                    If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.Complete Then
                        'when updating the approval step set the current user to completed. This will move the step to the next sibling

                        entityCompleted = True

                        ApproveEmailSubject = change.getSubject(changeKey, "complete", approvalProcess)

                        approvalProcess.NotifyNotifyUsers("tChange", changeKey, "complete", s, comments, "")

                        d.RemoveParameters()
                        d.AddParameter("@ChangeKey", changeKey)
                        d.AddParameter("@UserKey", userKey)
                        d.ExecNonQuery("sptChangeMarkCompleted")
                        'update request
                        changeReq.clearParams()
                        changeReq.addParam("changeKey", changeKey)
                        changeReq.addParam("entity", chn("Entity"))
                        changeReq.addParam("entityKey", chn("EntityKey"))
                        change.copyChangeAttachments(changeReq)

                        Continue For
                    End If

                    'not complete notify current step apprivers
                    If Not moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.SentForAprovalNotComplete Then
                        ApproveEmailSubject = change.getSubject(changeKey, "approve", approvalProcess)

                        approvalProcess.NotifyNotifyUsers("tChange", changeKey, "approve", s, comments, ApproveEmailSubject, False, moveStatus)
                    End If

                    ' move complete, and there is a new step to notify
                    If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.SentForAprovalNotComplete Then

                        ApproveEmailSubject = change.getSubject(changeKey, "newStep", approvalProcess)

                        approvalProcess.NotifyNotifyUsers("tChange", changeKey, "newStep", s, comments, ApproveEmailSubject)

                        'need new subject
                        ApproveEmailSubject = change.getSubject(changeKey, "send", approvalProcess)

                        'get current step
                        approvalProcess.GetCurrentStep(changeKey, "tChange")

                        change.callNotifyApprovers(approvalProcess, "tChange", changeKey, "send", s, comments, ApproveEmailSubject)

                    End If

                    'new step, this is not complete or send for approval notify needs new subject
                    If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStepPending Then

                        ApproveEmailSubject = change.getSubject(changeKey, "send", approvalProcess)

                        'get current step
                        approvalProcess.GetCurrentStep(changeKey, "tChange")

                        change.callNotifyApprovers(approvalProcess, "tChange", changeKey, "send", s, comments, ApproveEmailSubject)

                    End If

                    'siblings
                    If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStepNextSibling Then
                        ApproveEmailSubject = change.getSubject(changeKey, "newStep", approvalProcess)

                        approvalProcess.NotifyNotifyUsers("tChange", changeKey, "newStep", s, comments, ApproveEmailSubject)

                    End If

                    'rejected //not using this here, could not happen
                    If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.Rejected Then

                        If CBool(approvalProcess.CurrentStep("EnableRouting") = 1 And OverrideNull(approvalProcess.CurrentStep("AllApprove"), 0) = 1) Then
                            'mark current step as approved
                            d.RemoveParameters()
                            d.AddParameter("@ApprovalStepKey", approvalProcess.GetApprovalStepKey(changeKey, "tChange"))
                            d.ExecNonQuery("sptApprovalStepMarkCompleted")
                        End If

                        changeReq.clearParams()
                        changeReq.addParam("changeKey", changeKey)
                        changeReq.addParam("status", 3)

                        change.updateChangeStatus(changeReq)

                    End If


                Else
                    ' Reject path: the subject is built before Approve and passed to it, and the
                    ' notify list is told right away.
                    ApproveEmailSubject = change.getSubject(changeKey, "reject", approvalProcess)

                    moveStatus = approvalProcess.Approve(changeKey, GALTEVIO.Framework.Common.ApprovalProcessV2.ActionType.Reject, comments, ApproveEmailSubject, userKey, userKey, s.UserName, , "tChange")

                    approvalProcess.NotifyNotifyUsers("tChange", changeKey, "reject", s, comments, ApproveEmailSubject)
                    ' Routing notices run only when the current step has both EnableRouting = 1
                    ' and AllApprove = 1, with the same three MoveStatus branches as on approve.
                    If CBool(approvalProcess.CurrentStep("EnableRouting") = 1 And OverrideNull(approvalProcess.CurrentStep("AllApprove"), 0) = 1) Then
                        If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.SentForAprovalNotComplete Then


                            ApproveEmailSubject = change.getSubject(changeKey, "newStep", approvalProcess)

                            approvalProcess.NotifyNotifyUsers("tChange", changeKey, "newStep", s, comments, ApproveEmailSubject)

                            'need new subject
                            ApproveEmailSubject = change.getSubject(changeKey, "send", approvalProcess)

                            'get current step
                            approvalProcess.GetCurrentStep(changeKey, "tChange")

                            change.callNotifyApprovers(approvalProcess, "tChange", changeKey, "send", s, comments, ApproveEmailSubject)

                        End If

                        If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStepPending Then
                            'need new subject
                            ApproveEmailSubject = change.getSubject(changeKey, "send", approvalProcess)

                            'get current step
                            approvalProcess.GetCurrentStep(changeKey, "tChange")

                            change.callNotifyApprovers(approvalProcess, "tChange", changeKey, "send", s, comments, ApproveEmailSubject)
                        End If

                        If moveStatus = GALTEVIO.Framework.Common.ApprovalProcessV2.MoveStatus.NewStepNextSibling Then
                            'and notify assisgned users
                            ApproveEmailSubject = change.getSubject(changeKey, "newStep", approvalProcess)

                            approvalProcess.NotifyNotifyUsers("tChange", changeKey, "newStep", s, comments, ApproveEmailSubject)

                        End If

                    End If

                    ' The status-3 request is prepared here. It is sent at once when the step
                    ' lacks AllApprove, and otherwise only once the step's user list shows nobody
                    ' with CompletedUser = 0.
                    changeReq.clearParams()
                    changeReq.addParam("changeKey", changeKey)
                    changeReq.addParam("status", 3)

                    If OverrideNull(approvalProcess.CurrentStep("AllApprove"), 0) = 1 Then
                        d.RemoveParameters()
                        d.AddParameter("@ApprovalStepKey", approvalProcess.CurrentStep("ApprovalStepKey"))
                        'add step user keys
                        Dim approvalstepsUserDv As DataView = d.ExecuteDataView("sptApprovalStepUserGetList")


                        If d.Populated Then
                            approvalstepsUserDv.RowFilter = "CompletedUser = 0"

                            If approvalstepsUserDv.Count = 0 Then

                                change.updateChangeStatus(changeReq)

                            End If

                        End If

                    Else

                        change.updateChangeStatus(changeReq)

                    End If


                End If

                entityCompleted = False

            Next

            Return response
        End Function

#End Region


        ''' <summary>
        ''' Saves free-text approval comments for one entity through
        ''' spApprovalCommentsUpdateDORLEMEX. Entity, EntityKey and Comments are cast straight from
        ''' parms, and EntityKey is passed as text. Any exception from the call is caught and
        ''' appended as an error with an empty row key instead of failing the request.
        ''' </summary>
        Public Function updateApprovalComments(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim comments As String = CType(parms("Comments"), String)
            Dim entity As String = CType(parms("Entity"), String)
            Dim entityKey As String = CType(parms("EntityKey"), String)

            Try
                d.RemoveParameters()
                d.AddParameter("@Entity", entity)
                d.AddParameter("@EntityKey", entityKey)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ApprovalComments", comments)

                d.ExecNonQuery("spApprovalCommentsUpdateDORLEMEX")
            Catch ex As Exception
                appendError(ex.Message, "row", "")
            End Try

            Return setResponse()
        End Function

        'This function will do the appropriate updates for the approval triggered emails
        Public Function updateData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim entity As String = OverrideBlank(parms("Entity"), "")
            ' A blank EntityKey becomes "0" and then the number 0, so no row matches the UPDATE.
            Dim entityKey As Long = CLng(OverrideBlank(parms("EntityKey"), "0"))
            Dim ApprovalComments As String = OverrideBlank(parms("ApprovalComments"), "")
            Dim sql As String = ""

            d.RemoveParameters()
            d.AddParameter("@approvalComments", ApprovalComments)
            d.AddParameter("@entityKey", entityKey)

            Select Case entity
                Case "tTimeSheet"
                    sql = "Update tTimeSheet Set ApprovalComments = @approvalComments " & _
                            "Where TimeSheetKey = @entityKey"
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Case "tExpenseEnvelope"
                    sql = "Update tExpenseEnvelope Set ApprovalComments = @approvalComments " & _
                            "Where ExpenseEnvelopeKey = @entityKey"
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Case "tPurchaseOrder"
                    sql = "Update tPurchaseOrder Set ApprovalComments = @approvalComments " & _
                        "Where PurchaseOrderKey = @entityKey"
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Case "tInvoice"
                    sql = "Update tInvoice Set ApprovalComments = @approvalComments " & _
                        "Where InvoiceKey = @entityKey"
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Case "tBilling"
                    sql = "Update tBilling Set ApprovalComments = @approvalComments " & _
                            "Where BillingKey = @entityKey"
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Case "tEstimate"
                    sql = "Update tEstimate Set InternalComments = @approvalComments " & _
                            "Where EstimateKey = @entityKey"
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Case "tVoucherCC"
                    sql = "Update tVoucher Set ApprovalComments = @approvalComments " & _
                            "Where VoucherKey = @entityKey"
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Case "tVoucher"
                    sql = "Update tVoucher Set ApprovalComments = @approvalComments " & _
                            "Where VoucherKey = @entityKey"
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Case "tJournalEntry"
                    sql = "Update tJournalEntry Set ApprovalComments = @approvalComments " & _
                            "Where JournalEntryKey = @entityKey"
                    d.ExecNonQuery(CommandType.Text, sql, True)

                Case "tRequest"

                    Dim req As New WJAPP.Modules.Common.ApprovalProcess()

                    ' GetCurrentStep must run first so the Users view reflects this request's
                    ' current step. With no view, the function returns without a key.
                    If req.GetCurrentStep("ProjectRequest", entityKey) Then
                        Dim approvalStep As DataRow = req.CurrentStep
                    End If

                    Dim dv As DataView = req.Users
                    If dv Is Nothing Then Return response

                    ' update approval comments
                    Dim approvalStepUserKey As Long

                    ' Finds the signed-in user's row on the current step and takes its
                    ' ApprovalStepKey. If the user has no row, the key stays 0 and the comments
                    ' update is still called with 0.
                    dv.RowFilter = "AssignedUserKey = " & userKey
                    If dv.Count > 0 Then
                        Dim row As DataRowView = dv.Item(0)
                        approvalStepUserKey = OverrideNull(row.Item("ApprovalStepKey"), 0)
                    End If

                    d.RemoveParameters()
                    d.AddParameter("@ApprovalStepKey", approvalStepUserKey)
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@Comments", ApprovalComments)

                    d.ExecNonQuery("sptApprovalStepUserUpdateComments")

            End Select

            response.Item("key") = entityKey

            Return response
        End Function

        ''' <summary>
        ''' Rolls up time on time sheets selected for approval here
        ''' </summary>
        Public Function projectRollupOnTimeSheets(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim timeSheets As System.Array = CType(parms("TimeSheets"), System.Array)
            If timeSheets.Length = 0 Then Return response

            ' The list starts with "0" so that each later key can be appended as ", key" without a
            ' leading comma.
            Dim timeSheetKeys As String = "0"
            Dim sql As String = ""

            For Each ts As Object In timeSheets
                ' A single sheet replaces the list with its TimeSheetKey, while several sheets
                ' append their EntityKey values. Example: one sheet with TimeSheetKey 55 gives
                ' "55"; three sheets with EntityKey 11, 12, 13 give "0, 11, 12, 13".
                If timeSheets.Length = 1 Then
                    timeSheetKeys = CStr(OverrideBlank(ts("TimeSheetKey"), 0, ""))
                Else
                    timeSheetKeys &= ", " & CStr(OverrideBlank(ts("EntityKey"), 0, ""))
                End If
            Next

            'Get the list of projects related to these timesheets
            d.RemoveParameters()
            sql = "select distinct ProjectKey from tTime (nolock) where TimeSheetKey in (" & timeSheetKeys & ")"
            ' Distinct project keys come from tTime rows on those sheets, so a project appearing
            ' on several sheets is rolled up only once.
            Dim projects As DataView = d.ExecuteDataView(CommandType.Text, sql)

            Dim projectKey As Long
            For Each proj As DataRowView In projects
                projectKey = OverrideNull(proj("ProjectKey"), 0)
                ' ProjectRollup is called for each project key, with a null key becoming 0, plus
                ' the Approved transaction type and the fixed arguments 0 and 1.
                f.ProjectRollup(companyKey, projectKey.ToString, GALTEVIO.Framework.ProjectRollupTranType.Approved, 0, 1)
            Next
            Return response
        End Function

        ''' <summary>
        ''' Implicit numbering gives NotSentForApproval 0, Cancelled 1, SentForApproval 2, Rejected
        ''' 3 and Approved 4. The 3 and 4 written through sptRequestUpdateStatus in the request
        ''' functions match Rejected and Approved.
        ''' </summary>
        Public Enum RequestStatus

            NotSentForApproval = 0
            Cancelled 'not used at this time
            SentForApproval
            Rejected
            Approved

        End Enum

        ''' <summary>
        ''' Returns custom-field values for the user's approval requests. The CustomFields parameter
        ''' is a pipe-separated list of CF_ column names, and the private overload does the work.
        ''' The result table is added to the response as tRequestCF.
        ''' </summary>
        Public Function getApprovalCFRequestList(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim customFields As String = OverrideBlank(parms("CustomFields"), "")

            dt = getApprovalCFRequestList(customFields)

            addTable(dt, "tRequestCF")

            Return response
        End Function

        ''' <summary>
        ''' Builds a #cf temporary table with one typed column per requested custom field that is
        ''' also an active RequestDef field. A stored procedure fills it with keys and then returns
        ''' the list. Each field's values are copied in between. Names requested but not defined get
        ''' no column, so they are skipped rather than failing the SQL.
        ''' </summary>
        Private Function getApprovalCFRequestList(ByVal customFields As String) As System.Data.DataTable
            Dim cf() As String = customFields.Split("|")
            Dim htCF As New Hashtable
            Dim createdCF As New Hashtable
            Dim thisCF As String
            Dim displayType As Short

            ' Left False so the #cf temporary table built below survives across the calls that
            ' follow. A SQL Server local temp table is dropped when its connection closes.
            d.AutoCloseConnection = False

            'setup temp table on DB
            Dim sql As String = "CREATE TABLE #cf (CustomFieldKey int null"

            For j As Integer = 0 To cf.Length - 1
                thisCF = cf(j)
                ' Entries of three characters or fewer, such as an empty piece from "a||b", are
                ' dropped, and a repeated name is kept once.
                If (thisCF.Length > 3) And (Not htCF.ContainsKey(thisCF)) Then
                    htCF.Add(thisCF, "")
                End If

            Next

            Dim dv As DataView

            d.RemoveParameters()
            d.AddParameter("@OwnerEntityKey", companyKey)
            d.AddParameter("@AssociatedEntity", "RequestDef")
            d.AddParameter("@Active", 1)
            ' Only active field definitions for RequestDef are read, so an inactive field named in
            ' the list gets no column.
            dv = d.ExecuteDataView("spCF_tFieldDefGetList")

            If d.Populated Then
                Dim cfDR As DataRowView
                For Each cfDR In dv
                    thisCF = "CF_" & OverrideNull(cfDR("FieldName"))
                    displayType = CType(OverrideNull(cfDR("DisplayType"), 0), Short)

                    ' Column type follows DisplayType: 1 or 2 give decimal(24,4), 3 gives
                    ' datetime, anything else varchar(8000). Example: "CF_Budget|CF_Due" with
                    ' Budget type 1 and Due type 3 gives CREATE TABLE #cf (CustomFieldKey int
                    ' null, [CF_Budget] decimal(24,4) null, [CF_Due] datetime null).
                    If htCF.ContainsKey(thisCF) Then
                        createdCF(thisCF) = ""
                        Select Case displayType
                            Case 1, 2   ' currency, number
                                sql &= ", [" & thisCF & "] decimal(24,4) null"
                            Case 3      ' date
                                sql &= ", [" & thisCF & "] datetime null"
                            Case Else   ' everything else
                                sql &= ", [" & thisCF & "] varchar(8000) null"
                        End Select
                    End If
                Next
            End If
            sql &= ")"

            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sql, True)

            'put custom fields keys from tRequest into temp table
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@GetCustomFieldKeys", 1)
            ' GetCustomFieldKeys = 1 marks this call as the one that fills #cf with keys. The same
            ' procedure is called again at the end with 0 to return the list.
            d.ExecNonQuery("spApprovalGetCFRequests")

            'get the values for each custom field for these requests
            d.RemoveParameters()
            For j As Integer = 0 To cf.Length - 1
                ' Only names that actually got a column are updated. Substring(3) strips the
                ' three-character prefix to get the FieldName used in vCFValues, while the column
                ' keeps its full CF_ name.
                If OverrideBlank(cf(j)).Length > 0 AndAlso createdCF.ContainsKey(cf(j)) Then
                    thisCF = cf(j)
                    thisCF = thisCF.Substring(3)  ' remove the "cf_" part on the cf name

                    ' The column name is placed in the SQL text and the field name goes in as
                    ' @FieldName. Only non-empty values are copied, so fields without a value stay
                    ' NULL.
                    sql = "UPDATE #cf SET [CF_" & thisCF & "] = FieldValue FROM vCFValues WHERE vCFValues.FieldName = @FieldName AND #cf.CustomFieldKey = vCFValues.CustomFieldKey AND LEN(ISNULL(vCFValues.FieldValue, '')) > 0"

                    ' A failed update for one field is caught and ignored, so the other fields are
                    ' still filled and the final list still returns.
                    Try
                        d.RemoveParameters()
                        d.AddParameter("@FieldName", thisCF)
                        d.ExecNonQuery(CommandType.Text, sql, True)
                    Catch ex As Exception

                    End Try

                End If


            Next

            'get the list into a datatable
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@GetCustomFieldKeys", 0)

            ' With GetCustomFieldKeys = 0 the procedure returns the result table, which is passed
            ' back as is; the caller adds it to the response.
            Dim results As DataTable = d.ExecuteDataTable("spApprovalGetCFRequests")

            'add table to response
            Return results
        End Function


    End Class

End Namespace
