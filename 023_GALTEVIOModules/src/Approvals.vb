' Serves approval work for a remote client. getApprovalLists gathers one user's pending items of
' many kinds into named response tables, and processApproval applies one approve or reject
' decision, dispatching on the entity name to billing, timesheet, expense, purchasing, estimate,
' calendar and project-request code. Each public entry first calls initRequest and returns
' response at once when that fails; results and errors then build up in the inherited response
' through addTable and appendError. The s field is loaded for the caller before the mail, logging
' and approval helpers read its user and company values. Custom request fields are created, filled
' and read back through a per-connection temp table in one fixed sequence.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Public Class Approvals
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Session for the calling user. getApprovalLists and processApproval each replace it with a
    ''' fresh DBSession loaded by userKey. The mail, logging and approval helpers below read
    ''' UserKey, UserEmail, CompanyKey and rights from it, so they assume one of those entry points
    ''' has already run in this instance.
    ''' </summary>
    Public s As DBSession
    ''' <summary>
    ''' Shared Functions instance used below for event logging, user-row lookups and project
    ''' rollups.
    ''' </summary>
    Dim f As New GALTEVIO.Framework.Functions

    ''' <summary>
    ''' Builds the approval inbox for the caller. One call to spApprovalGetList yields the tables
    ''' for every item kind, and each is attached to the response under a fixed name. The request
    ''' list is swapped for a custom-field version when the client asks for one.
    ''' </summary>
    Function getApprovalLists(ByVal request As ASObject) As ASObject
        ' A failed initRequest returns the response as it stands, before any database work.
        If Not initRequest(request) Then Return response

        ' *********************************************************************************
        ' Add Custom Field Parameters if necessary
        ' *********************************************************************************
        Dim sCustomFields As String = u.OverrideBlank(parms("RequestCustomFields"), "")
        Dim iCustomFields As Integer = u.OverrideBlank(parms("GetRequestCustomFields"), 0, "")

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey)
        ' The result set order is a contract with spApprovalGetList. Indexes 0 through 18 are
        ' mapped below by position, so adding or reordering a select in the procedure shifts every
        ' later table name.
        Dim ds As DataSet = d.ExecuteDataset("spApprovalGetList")
        ' Several names match the entity values processApproval dispatches on, such as tInvoice,
        ' tTimeSheet and tExpenseEnvelope. tReviewDeliverable, tQuoteReply and tForecast have no
        ' branch there, and the three purchase-order tables share the single tPurchaseOrder
        ' branch.
        addTable(ds.Tables(0), "tInvoice")
        addTable(ds.Tables(1), "tTimeSheet")
        addTable(ds.Tables(2), "tExpenseEnvelope")
        addTable(ds.Tables(3), "tApproval")
        ' The session is needed here only for its TimeZoneIndex, the fallback for deliverables
        ' whose row has none.
        Me.s = New DBSession
        Me.s.Load("user", userKey)
        Dim dblTimeZoneInclude As Long
        ' Converts each review deliverable's DueDate in place before that table is attached. It
        ' uses the row's own TimeZoneIndex when present and the user's otherwise; no other table
        ' is converted.
        For i As Integer = 0 To ds.Tables(4).Rows.Count - 1
            dblTimeZoneInclude = u.OverrideBlank(ds.Tables(4).Rows(i).Item("TimeZoneIndex"), Me.s.TimeZoneIndex, "")
            ds.Tables(4).Rows(i).Item("DueDate") = u.ToLocalTime(CDate(ds.Tables(4).Rows(i).Item("DueDate")), dblTimeZoneInclude, -1)
        Next
        addTable(ds.Tables(4), "tReviewDeliverable")
        addTable(ds.Tables(5), "tQuoteReply")
        addTable(ds.Tables(6), "tPurchaseOrderPO")
        addTable(ds.Tables(7), "tPurchaseOrderIO")
        addTable(ds.Tables(8), "tPurchaseOrderBC")
        addTable(ds.Tables(9), "tVoucher")
        Dim dt As DataTable = New DataTable
        ' Exactly one of tRequest and tRequestCF carries data; the other is attached as an empty
        ' DataTable so the client always receives both names. With GetRequestCustomFields at 0,
        ' table 10 is used and the custom-field queries are skipped entirely.
        If iCustomFields = 0 Then
            addTable(ds.Tables(10), "tRequest")
            addTable(dt, "tRequestCF")
        Else
            ' Table 10 from the procedure is ignored on this path, and the custom-field list runs
            ' its own queries.
            addTable(getApprovalCFRequestList(sCustomFields), "tRequestCF")
            addTable(dt, "tRequest")
        End If
        addTable(ds.Tables(11), "tEstimate")
        addTable(ds.Tables(12), "tEstimateCO")
        addTable(ds.Tables(13), "tBilling")
        addTable(ds.Tables(14), "tBillingApprove")
        ' My meetings and other meetings arrive as separate tables, matching the myMeeting and
        ' otherMeeting entity names that processApproval accepts.
        addTable(ds.Tables(15), "myMeeting")
        addTable(ds.Tables(16), "otherMeeting")
        addTable(ds.Tables(17), "tVoucherCC")
        addTable(ds.Tables(18), "tForecast")

        Return response
    End Function

    ''' <summary>
    ''' Remote entry that returns only the custom-field request list. Unlike getApprovalLists, it
    ''' reads the field names from the CustomFields parameter rather than RequestCustomFields.
    ''' </summary>
    Function getApprovalCFRequestList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' *********************************************************************************
        ' Add Custom Field Parameters if necessary
        ' *********************************************************************************
        Dim sCustomFields As String = u.OverrideBlank(parms("CustomFields"), "")
        Dim dt As DataTable = getApprovalCFRequestList(sCustomFields)
        addTable(dt, "tRequestCF")
        Return response
    End Function

    Private Function getApprovalCFRequestList(ByVal customFields As String) As DataTable
        ' A local # temp table lives only as long as its SQL Server session. The connection
        ' therefore has to stay open from the CREATE TABLE through the final select.
        d.AutoCloseConnection = False

        ' *********************************************************************************
        ' Add Custom Field Parameters if necessary
        ' *********************************************************************************
        Dim sSQL As String = "CREATE TABLE #cf (CustomFieldKey int null"
        Dim dvCustom As DataView
        Dim sFieldName As String
        Dim iDisplayType As Short

        ' First build columns where needed
        Dim aCustomFields() As String = customFields.Split("|")
        Dim htCF As New Hashtable
        For Each item As String In aCustomFields
            sFieldName = item
            ' Keeps only names longer than three characters, so a bare "CF_" never becomes a
            ' column, and skips duplicates so no column is added twice. For example,
            ' "CF_Cost|CF_Cost|CF_" leaves only CF_Cost.
            If sFieldName.Length > 3 And Not htCF.ContainsKey(sFieldName) Then
                htCF.Add(sFieldName, "")
            End If
        Next

        ' Look for what ever custom fields we want to show in this list
        d.RemoveParameters(False)
        d.AddParameter("@OwnerEntityKey", companyKey)
        d.AddParameter("@AssociatedEntity", "RequestDef")
        d.AddParameter("@Active", 1)
        ' Active field definitions for RequestDef owned by the company. Only those also named in
        ' the request become columns.
        dvCustom = d.ExecuteDataView("spCF_tFieldDefGetList")

        If d.Populated Then
            ' Loop thru the custom fields for the Request Def.
            ' For each one that is also in our custom fields list, 
            ' add a column as necessary for searching
            For Each drvCustom As DataRowView In dvCustom
                ' These entity columns require a corresponding column in the order report table
                ' builds the column to check against the requested custom fields
                sFieldName = "CF_" & u.OverrideNull(drvCustom("FieldName"))
                iDisplayType = u.OverrideNull(drvCustom("DisplayType"), 0)
                If htCF.ContainsKey(sFieldName) Then
                    ' Display types 1 and 2 become decimal columns and 3 becomes a datetime; every
                    ' other value becomes a varchar(8000).
                    Select Case iDisplayType
                        Case 1, 2
                            sSQL &= ", [" & sFieldName & "] decimal(24,4) null"
                        Case 3
                            sSQL &= ", [" & sFieldName & "] datetime null"
                        Case Else
                            sSQL &= ", [" & sFieldName & "] varchar(8000) null"
                    End Select
                End If
            Next
        End If
        ' When no requested field matches a definition, the statement holds only the key column:
        ' CREATE TABLE #cf (CustomFieldKey int null).
        sSQL &= ")"
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, sSQL)
        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@GetCustomFieldKeys", 1)
        ' This first call runs against the #cf table just created, and the second call below reads
        ' it back. No step in between may close the connection.
        d.ExecNonQuery("spApprovalGetCFRequests")

        d.RemoveParameters(False)
        ' Loops the original split array, not the de-duplicated set. A repeated name therefore
        ' repeats its UPDATE, which writes the same values again.
        For i As Integer = 0 To aCustomFields.Length - 1
            If u.OverrideBlank(aCustomFields(i)).Length > 0 Then
                sFieldName = aCustomFields(i)
                ' Drops the first three characters, turning CF_Cost into Cost, the FieldName
                ' matched in vCFValues. The column name is then rebuilt with the prefix.
                sFieldName = sFieldName.Substring(3)
                ' Custom fields
                sSQL = "UPDATE #cf SET [CF_" & sFieldName.Replace("]", "]]") & "] = FieldValue FROM vCFValues WHERE vCFValues.FieldName = '" & sFieldName.Replace("'", "''") & "' AND #cf.CustomFieldKey = vCFValues.CustomFieldKey AND LEN(ISNULL(vCFValues.FieldValue, '')) > 0"
                ' A requested field with no active definition has no #cf column, so its UPDATE
                ' fails. The exception is swallowed and the remaining fields are still processed.
                Try
                    d.ExecNonQuery(CommandType.Text, sSQL)
                Catch ex As Exception

                End Try
            End If
        Next

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@GetCustomFieldKeys", 0)
        ' The caller attaches this table as tRequestCF; it holds whatever the procedure selects
        ' with @GetCustomFieldKeys 0.
        Return d.ExecuteDataTable("spApprovalGetCFRequests")
    End Function

    ''' <summary>
    ''' Applies one approve or reject decision. The entity parameter picks the branch, and the
    ''' action parameter becomes Status 4 for "Approve" and 3 for anything else. Most branches
    ''' translate that status into their own object or procedure call. Errors go onto the response
    ''' with appendError, and the response is returned in every case.
    ''' </summary>
    Function processApproval(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim sType As String
        Dim fromRoot As Boolean
        Dim sEntity As String
        Dim sEntityKey As String
        Dim sReference As String
        Dim sAction As String
        Dim sApprovalComments As String
        Dim approveReasonKey As Long
        Dim lCreatedByKey As Long
        ' The session supplies the acting user's key, email and rights to the logging, mail and
        ' rights checks in the branches below.
        Me.s = New DBSession
        Me.s.Load("user", userKey)

        sType = u.OverrideBlank(parms("type"), "")
        fromRoot = u.OverrideBlank(parms("fromRoot"), False, "")
        sEntity = u.OverrideBlank(parms("entity"), "")
        ' Kept as a string even though it is a record key. Branches pass it on as given, except
        ' the purchase-order creator lookup, which converts it with CLng.
        sEntityKey = u.OverrideBlank(parms("entityKey"), "0")
        sReference = u.OverrideBlank(parms("reference"), "")
        sAction = u.OverrideBlank(parms("action"), "")
        sApprovalComments = u.OverrideBlank(parms("approvalComments"), "")
        ' Only the project-request branch uses this key, and UpdateProjectRequestApproval clears
        ' it unless the decision is a rejection.
        approveReasonKey = u.OverrideBlank(parms("requestRejectReasonKey"), 0, "")
        Dim Status As Integer
        ' Any action other than exactly "Approve" counts as a rejection here, including
        ' "Unapprove". The expense branch is the one place that reads the action text itself.
        If sAction = "Approve" Then
            Status = 4
        Else
            Status = 3
        End If

        Dim sEmail As String = ""
        Dim sEmailActionKey As String = ""
        Dim sMessage As String = ""
        Dim sPath As String = ""
        Dim sSubject As String = ""

        Select Case sEntity
            ' Invoice decisions go through the billing ClientInvoice object with a fresh request
            ' built from the company and user keys.
            Case "tInvoice"
                Dim invoice As New Billing.ClientInvoice
                Dim o As RemoteObjectRequest
                ' Comments are capped at 500 characters for invoices and at 300 for purchase
                ' orders, vouchers and billing worksheets. Left returns shorter strings unchanged.
                sApprovalComments = Left(sApprovalComments, 500)
                ' Status is only ever 4 or 3, so one of the two calls always runs; both receive
                ' the same key and comments.
                Select Case Status
                    Case 4
                        o = New RemoteObjectRequest(companyKey, userKey)
                        o.addParam("InvoiceKey", sEntityKey)
                        o.addParam("ApprovalComments", sApprovalComments)
                        invoice.approve(o)
                    Case 3
                        o = New RemoteObjectRequest(companyKey, userKey)
                        o.addParam("InvoiceKey", sEntityKey)
                        o.addParam("ApprovalComments", sApprovalComments)
                        invoice.reject(o)
                End Select
            Case "tTimeSheet"
                Dim timesheetObject As New Timesheet.Timesheet
                ' The copy keeps whatever else the original request carries. Its parameters are
                ' then cleared, so only the timesheet key, status, comments and approver go
                ' through.
                Dim request2 As New RemoteObjectRequest(request)
                request2.clearParams()
                request2.addParam("timesheetKey", sEntityKey)

                ' do the approval in the time period server object
                Dim message As ASObject
                ' Both paths differ only in the status value, 4 for approve and 3 otherwise,
                ' matching the Status computed above.
                If sAction = "Approve" Then
                    request2.addParam("status", 4)
                    request2.addParam("comments", sApprovalComments)
                    request2.addParam("ApproverKey", userKey)
                    message = timesheetObject.changeStatus(request2)
                Else
                    request2.addParam("status", 3)
                    request2.addParam("comments", sApprovalComments)
                    request2.addParam("ApproverKey", userKey)
                    message = timesheetObject.changeStatus(request2)
                End If

                ' changeStatus reports problems in an errors list. Each entry's message is added
                ' to the response with the "row" scope and a prefix that names the item kind.
                If message("errors") IsNot Nothing Then
                    For Each obj As ASObject In message("errors").toArray
                        appendError("Error approving Timesheet: " & u.OverrideBlank(obj("message")), "row")
                    Next
                End If
            Case "tExpenseEnvelope"
                Dim expenseEnvelope As New ExpenseReport.ExpenseReport
                ' Unlike the timesheet branch, this request is built new from the company and user
                ' keys, with the user key parameter from the client added below.
                Dim request2 As New RemoteObjectRequest(companyKey, userKey)
                Dim message As ASObject

                request2.addParam("ExpenseEnvelopeKey", sEntityKey)
                request2.addParam("EnvelopeNumber", sReference)
                request2.addParam("ApprovalComments", sApprovalComments)
                request2.addParam("UserKey", parms("userKey"))
                ' The raw action text decides the call, which makes this the only branch that
                ' supports "Unapprove". The errors list from whichever call ran is copied to the
                ' response below.
                Select Case sAction
                    Case "Approve"
                        message = expenseEnvelope.approve(request2)
                    Case "Reject"
                        message = expenseEnvelope.reject(request2)
                    Case "Unapprove"
                        message = expenseEnvelope.unapprove(request2)
                End Select

                ' Add support for Errors from rules
                '
                ' Loop thru the errors (if any) 
                '
                If message("errors") IsNot Nothing Then
                    For Each obj As ASObject In message("errors").toArray
                        appendError("Error approving Expense Report " & sReference & ": " & u.OverrideBlank(obj("message")), "row")
                    Next
                End If
            Case "tPurchaseOrder"
                ' The order kind comes from the type parameter. It picks the email page, email
                ' action key, subject start and event-log description, and an unrecognised type
                ' leaves these blank. The status update below still runs either way.
                sApprovalComments = Left(sApprovalComments, 300)
                Dim sNumberDesc As String = ""
                Dim sActionDesc As String = ""
                Dim bUpdateCreatedBy As Boolean = True
                Select Case sType
                    Case "Purchase Orders"
                        sPath = "email_po.aspx"
                        sEmailActionKey = "purchasing"
                        sSubject = "Your Purchase Order has been "
                        sNumberDesc = "Purchase Order"

                        ' changes to desc in event log for order approval
                        If sAction = "Approve" Then
                            ' The event-log text ends in a period when there are no comments. For
                            ' an order referenced as 1042, for example, it reads "Purchase Order
                            ' 1042 was approved."; with comments it ends with " with comments: "
                            ' and the comment text.
                            sActionDesc = "Approved"
                            sMessage = "Purchase Order " & sReference & " was approved"
                            If sApprovalComments.Length > 0 Then
                                sMessage &= " with comments: " & sApprovalComments
                            Else
                                sMessage &= "."
                            End If
                        Else
                            sActionDesc = "Rejected"
                            sMessage = "Purchase Order " & sReference & " was rejected"
                            If sApprovalComments.Length > 0 Then
                                sMessage &= " with comments: " & sApprovalComments
                            Else
                                sMessage &= "."
                            End If
                        End If
                    ' Follows the purchase-order message rules, with Insertion Order wording and
                    ' the media email action key.
                    Case "Insertion Orders"
                        sPath = "email_io.aspx"
                        sEmailActionKey = "media"
                        sSubject = "Your Insertion Order has been "
                        sNumberDesc = "Insertion Order"

                        ' changes to desc in event log for order approval
                        If sAction = "Approve" Then
                            sActionDesc = "Approved"
                            sMessage = "Insertion Order " & sReference & " was approved"
                            If sApprovalComments.Length > 0 Then
                                sMessage &= " with comments: " & sApprovalComments
                            Else
                                sMessage &= "."
                            End If
                        Else
                            sActionDesc = "Rejected"
                            sMessage = "Insertion Order " & sReference & " was rejected"
                            If sApprovalComments.Length > 0 Then
                                sMessage &= " with comments: " & sApprovalComments
                            Else
                                sMessage &= "."
                            End If
                        End If
                    ' Follows the same message rules for broadcast orders, which share the media
                    ' email key with insertion orders.
                    Case "Broadcast Orders"
                        sPath = "email_bc.aspx"
                        sEmailActionKey = "media"
                        sSubject = "Your Broadcast Order has been "
                        sNumberDesc = "Broadcast Order"

                        ' changes to desc in event log for order approval
                        If sAction = "Approve" Then
                            sActionDesc = "Approved"
                            sMessage = "Broadcast Order " & sReference & " was approved"
                            If sApprovalComments.Length > 0 Then
                                sMessage &= " with comments: " & sApprovalComments
                            Else
                                sMessage &= "."
                            End If
                        Else
                            sActionDesc = "Rejected"
                            sMessage = "Broadcast Order " & sReference & " was rejected"
                            If sApprovalComments.Length > 0 Then
                                sMessage &= " with comments: " & sApprovalComments
                            Else
                                sMessage &= "."
                            End If
                        End If
                End Select

                ' iAction is the Action value placed in the email link: 2 for approve and 3 for
                ' reject. It is separate from the Status 4 or 3 sent to the database.
                Dim iAction As Integer
                If sAction = "Approve" Then
                    iAction = 2
                    sSubject &= "approved"
                Else
                    iAction = 3
                    sSubject &= "rejected"
                End If

                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderKey", sEntityKey)
                d.AddParameter("@Status", Status)
                d.AddParameter("@ApprovalComments", sApprovalComments)
                d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, userKey)
                d.ExecNonQuery("sptPurchaseOrderUpdateStatus")
                ' A negative return value means the update was refused. Only -101, the over-limit
                ' case, produces a message, and any refusal skips both the event log and the
                ' email.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -101
                            Me.appendError("Error approving/rejecting order " & sReference & ".  The order is above your limit.", "row")
                    End Select
                Else
                    ' The event is logged before any mail is attempted, so an email failure does
                    ' not lose the log entry.
                    f.LogEvent(Me.s, sNumberDesc, sEntityKey, sActionDesc, 0, sMessage, sReference)

                    sEmail = u.OverrideBlank(parms("email"), "")
                    ' With GetCreatedByKey set, the creator is read from tPurchaseOrder rather
                    ' than taken from the createdByKey parameter. bUpdateCreatedBy becomes false
                    ' and is passed through to GetBodyFromPage.
                    If u.OverrideBlank(parms("GetCreatedByKey"), False, "") Then
                        bUpdateCreatedBy = False
                        d.RemoveParameters(False)
                        ' CLng makes the key numeric before it is joined into the query text, so a
                        ' non-numeric key raises an error here.
                        Dim r As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT CreatedByKey FROM tPurchaseOrder WHERE PurchaseOrderKey = " & CLng(sEntityKey).ToString)
                        If d.Populated Then
                            lCreatedByKey = u.OverrideBlank(r("CreatedByKey"), 0, "")
                        Else
                            lCreatedByKey = 0
                        End If
                    Else
                        lCreatedByKey = u.OverrideBlank(parms("createdByKey"), 0, "")
                    End If

                    ' When the type is a PurchaseOrder we need to build up a different Email from the other POs  
                    If lCreatedByKey > 0 And lCreatedByKey <> Me.s.UserKey Then
                        If sEmail.Length > 0 Then
                            Dim smtpPO As New SMTP(Me.s)
                            ' The body comes from the order's email page, with the user, company,
                            ' action and order key in the link. Mail is sent only when the body
                            ' was built.
                            If smtpPO.GetBodyFromPage(Me.s.CompanyKey, sEmailActionKey, u.BuildLink(sPath, "UserKey=" & userKey & "&CompanyKey=" & companyKey & _
                                                                                            "&Action=" & iAction & "&PurchaseOrderKey=" & sEntityKey), bUpdateCreatedBy) Then
                                smtpPO.AddTo(sEmail)
                                smtpPO.Subject = sSubject
                                smtpPO.From = u.OverrideBlank(Me.s.UserEmail, Me.s.SystemEmail("system@mailer.example"))
                                smtpPO.SendMail()
                            End If
                        End If
                    End If

                End If
            ' Vouchers follow the invoice pattern with a 300-character comment cap.
            Case "tVoucher"
                Dim voucher As New Purchasing.Voucher
                sApprovalComments = Left(sApprovalComments, 300)
                Dim o As RemoteObjectRequest
                Select Case Status
                    Case 4
                        o = New RemoteObjectRequest(companyKey, userKey)
                        o.addParam("VoucherKey", sEntityKey)
                        o.addParam("ApprovalComments", sApprovalComments)
                        voucher.approve(o)
                    Case 3
                        o = New RemoteObjectRequest(companyKey, userKey)
                        o.addParam("VoucherKey", sEntityKey)
                        o.addParam("ApprovalComments", sApprovalComments)
                        voucher.reject(o)
                End Select
            ' Credit-card vouchers follow the same pattern, and the key is still passed as
            ' VoucherKey.
            Case "tVoucherCC"
                Dim voucher As New Purchasing.CreditCard
                sApprovalComments = Left(sApprovalComments, 300)
                Dim o As RemoteObjectRequest
                Select Case Status
                    Case 4
                        o = New RemoteObjectRequest(companyKey, userKey)
                        o.addParam("VoucherKey", sEntityKey)
                        o.addParam("ApprovalComments", sApprovalComments)
                        voucher.approve(o)
                    Case 3
                        o = New RemoteObjectRequest(companyKey, userKey)
                        o.addParam("VoucherKey", sEntityKey)
                        o.addParam("ApprovalComments", sApprovalComments)
                        voucher.reject(o)
                End Select
            ' Both tabs share one branch, and the entity name records which tab the decision came
            ' from. The reference parameter carries the worksheet step number, which is used only
            ' in event-log text such as "Billing worksheet 7 was approved."
            Case "tBilling", "tBillingApprove"
                Dim worksheet As New Billing.Worksheet
                Dim request2 As New RemoteObjectRequest(companyKey, userKey)
                Dim billingStep As Long
                sApprovalComments = Left(sApprovalComments, 300)
                request2.addParam("BillingKey", sEntityKey)
                request2.addParam("ApprovalComments", sApprovalComments)
                billingStep = u.OverrideBlank(parms("reference"), 0, "")
                Select Case Status
                    Case 4
                        ' An outright approval needs the billingeditinvoice right, except on the
                        ' approve tab. Otherwise an approve from the review tab submits the
                        ' worksheet for approval and logs it as Reviewed.
                        If Me.s.Right("billingeditinvoice") Or sEntity = "tBillingApprove" Then
                            worksheet.approve(request2)
                            f.LogEvent(Me.s, "Billing Worksheet", sEntityKey, "Approved", 0, "Billing worksheet " & billingStep & " was approved.", "ID " & billingStep)
                        Else
                            worksheet.submitForApproval(request2)
                            f.LogEvent(Me.s, "Billing Worksheet", sEntityKey, "Reviewed", 0, "Billing worksheet " & billingStep & " was reviewed and submitted for approval.", "ID " & billingStep)
                        End If

                    ' A reject from the review tab changes nothing and logs nothing.
                    Case 3
                        ' only reject if on the approve tab
                        If sEntity = "tBillingApprove" Then
                            worksheet.reject(request2)
                            f.LogEvent(Me.s, "Billing Worksheet", sEntityKey, "Rejected", 0, "Billing worksheet " & billingStep & " was rejected.", "ID " & billingStep)
                        End If
                End Select

            ' Estimates and change orders share one path, where iAction 4 approves and 3 rejects.
            ' The estimate is read first, so its approver fields and project details are the
            ' values from before the change.
            Case "tEstimate", "tEstimateCO"
                Dim iAction As Short

                If parms("action") = "Approve" Then
                    iAction = 4
                Else
                    iAction = 3
                End If

                Dim bInternal As Boolean = True

                d.RemoveParameters(False)
                d.AddParameter("@EstimateKey", sEntityKey)
                Dim row As DataRow = d.ExecuteDataRow("sptEstimateGet")

                ' If it is the external approver dont treat them as the internal approver.
                If u.OverrideNull(row("ExternalApprover"), 0) = Me.s.UserKey Then
                    bInternal = False
                End If

                d.RemoveParameters(False)
                d.AddParameter("@EstimateKey", sEntityKey)
                d.AddParameter("@Status", iAction)
                d.AddParameter("@Comments", u.OverrideBlank(sApprovalComments, ""))
                ' de904 Add the passing of approved qty
                d.AddParameter("@ApprovedQty", 0)

                ' Send true since they can approve internally when external approver has been defined
                If bInternal Then
                    d.AddParameter("@Internal", 1)
                Else
                    d.AddParameter("@Internal", 0)
                End If

                d.ExecNonQuery("sptEstimateChangeStatus")
                ' Negative returns map to messages. -3 means another approved estimate exists on
                ' the project, -2 an approved campaign estimate blocks the change, and -1 means
                ' there is no approver; any other negative value gets a generic message. On
                ' failure no email is sent and nothing is logged.
                If d.ReturnValue < 0 Then
                    Select Case d.ReturnValue
                        Case -3
                            Me.appendError("There is already an approved estimate for this Project", "row")
                        Case -2
                            Me.appendError("This estimate cannot be unapproved because it is on an approved campaign estimate", "row")
                        Case -1
                            Me.appendError("There is no approver for this estimate", "row")
                        Case Else
                            Me.appendError("This status of this estimate cannot be changed", "row")
                    End Select
                Else

                    ' send notification message
                    SendEstimateEmail(sEntityKey, iAction)

                    ' The log text says "internally" when the caller is the internal approver in
                    ' the row read before the change, and "by the client" otherwise.
                    Select Case iAction
                        Case 4
                            If row("InternalApprover") = Me.s.UserKey Then
                                f.LogEvent(Me.s, "Estimate", sEntityKey, "Approved", u.OverrideNull(row("ProjectKey"), 0), "Estimate " & row("EstimateName") & " was approved internally", u.OverrideNull(row("ProjectNumber"), ""))
                            Else
                                f.LogEvent(Me.s, "Estimate", sEntityKey, "Approved", u.OverrideNull(row("ProjectKey"), 0), "Estimate " & row("EstimateName") & " was approved by the client", u.OverrideNull(row("ProjectNumber"), ""))
                            End If
                        Case 3
                            If row("InternalApprover") = Me.s.UserKey Then
                                f.LogEvent(Me.s, "Estimate", sEntityKey, "Rejected", u.OverrideNull(row("ProjectKey"), 0), "Estimate " & row("EstimateName") & " was rejected internally", u.OverrideNull(row("ProjectNumber"), ""))
                            Else
                                f.LogEvent(Me.s, "Estimate", sEntityKey, "Rejected", u.OverrideNull(row("ProjectKey"), 0), "Estimate " & row("EstimateName") & " was rejected by the client", u.OverrideNull(row("ProjectNumber"), ""))
                            End If
                    End Select

                End If

            ' The entity key is the calendar entry, and the attendeeKey parameter names whose
            ' response is recorded. Approve stores status 2 and anything else stores 3.
            Case "myMeeting", "otherMeeting"
                Dim iAction As Short
                If parms("action") = "Approve" Then
                    iAction = 2
                Else
                    iAction = 3
                End If
                d.RemoveParameters(False)
                d.AddParameter("@CalendarKey", sEntityKey)
                d.AddParameter("@UserKey", parms("attendeeKey"))
                d.AddParameter("@Comments", sApprovalComments)
                d.AddParameter("@Status", iAction)
                d.ExecNonQuery("sptCalendarUpdateAttendeeStatus")
                ' The email wording follows the status: 3 sends the decline text and 2 the
                ' acceptance text.
                Select Case iAction
                    Case 3
                        SendCalendarEmail(sEntityKey, "Delete", parms("attendeeKey"), sApprovalComments)
                    Case 2
                        SendCalendarEmail(sEntityKey, "Will", parms("attendeeKey"), sApprovalComments)
                    Case 0
                        SendCalendarEmail(sEntityKey, "NotSure", parms("attendeeKey"), sApprovalComments)
                End Select
            Case "tRequest"
                ' Status here is 4 or 3, which UpdateProjectRequestApproval maps to its own 1 or
                ' 2.
                UpdateProjectRequestApproval(sEntityKey, Status, sApprovalComments, fromRoot, approveReasonKey)
        End Select

        Return response
    End Function
    ''' <summary>
    ''' Rolls up time for every project that has time on the given timesheets. TimeSheets is an
    ''' array of objects, each with an EntityKey.
    ''' </summary>
    Function projectRollupOnTimeSheets(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim arr As Array = parms("TimeSheets")
        ' An empty array returns before any SQL, since an empty IN () list is not valid.
        If arr.Length = 0 Then Return response
        Dim obj As Object
        Dim timesheetKeylist As String = ""
        Dim lstProjectKeys As String = ""
        Dim dvProjects As DataView

        For Each obj In arr
            Dim timesheetKey As Long = 0
            ' A key that does not parse stays 0, so the list holds only numbers. For example, keys
            ' "12", "x" and "40" give "12, 0, 40".
            Long.TryParse(u.OverrideBlank(obj("EntityKey"), ""), timesheetKey)
            If timesheetKeylist.Length = 0 Then
                timesheetKeylist = timesheetKey.ToString
            Else
                timesheetKeylist = timesheetKeylist & ", " & timesheetKey.ToString
            End If
        Next

        ' Only parsed Long values reach this text. DISTINCT rolls each project up once, even when
        ' several of the timesheets share it.
        lstProjectKeys = "select distinct ProjectKey from tTime (nolock) where TimeSheetKey in (" & timesheetKeylist & ")"

        d.RemoveParameters(False)
        dvProjects = d.ExecuteDataView(CommandType.Text, lstProjectKeys)

        Dim dblProjectKey As Long
        For Each drvProject As DataRowView In dvProjects
            dblProjectKey = u.OverrideNull(drvProject("ProjectKey"), 0)
            ' One rollup of the Time transaction type runs per distinct project.
            f.ProjectRollup(companyKey, dblProjectKey.ToString, GALTEVIO.Framework.ProjectRollupTranType.Time)
        Next

        Return response
    End Function

    ''' <summary>
    ''' Records the caller's decision on a project request within the multi-step approval process.
    ''' It notifies the requester when the request is finally approved or as soon as it is rejected,
    ''' and stores the request's overall status. status takes the approval-list values, 4 approve
    ''' and 3 reject; any other value returns without change.
    ''' </summary>
    Sub UpdateProjectRequestApproval(ByVal requestKey As Long,
                                     ByVal status As Short,
                                     ByVal comments As String,
                                     Optional ByVal fromRoot As Boolean = False,
                                     Optional ByVal rejectReasonKey As Long = 0)
        Dim approve As New GALTEVIO.Modules.Common.ApprovalProcess
        Dim row As DataRow
        Dim approverKey, approverStepKey As Long
        Dim newStatus As Short

        ' The approval process uses 1 for approved and 2 for rejected, so 4 becomes 1 and 3
        ' becomes 2.
        If status = 4 Then
            ' Approved
            newStatus = 1
        ElseIf status = 3 Then
            ' Rejected
            newStatus = 2
        Else
            Exit Sub
        End If

        ' A reject reason is kept only for rejections, so an approval never stores one.
        If status <> 3 Then rejectReasonKey = 0

        ' Get the current step (should be the new step in this case
        If approve.GetCurrentStep("ProjectRequest", requestKey) Then
            row = approve.CurrentStep
        End If

        ' Find my approver row for the step
        Dim dv As DataView = approve.Users
        ' Without an approver list there is nothing to record, so the method ends before any
        ' logging or email.
        If dv Is Nothing Then Exit Sub
        ' Finds the caller's assignment on the current step. If the caller is not assigned,
        ' approverStepKey stays 0, and Approve receives that 0.
        dv.RowFilter = "AssignedUserKey = " & Me.s.UserKey
        If dv.Count > 0 Then
            Dim drv As DataRowView = dv(0)
            approverKey = u.OverrideNull(drv("ApprovalStepUserKey"), 0)
            approverStepKey = u.OverrideNull(drv("ApprovalStepKey"), 0)
        End If

        ' Setup approval properties
        ' Required properties and other overrides
        approve.ApprovalMessage = "You have been sent this project request to review and approve"
        ' These texts and the subject suffixes below are handed to the approval process before
        ' Approve runs.
        approve.NotifyMessage = "You have been sent this message to notify you of a project request"

        ' Pass the rootSystem flag
        approve.FromRoot = fromRoot

        ' Load the ProjectRequest so we can find out the requester's email
        ' and the RequestID, used in several places below
        Dim reqRow As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@RequestKey", requestKey)
        reqRow = d.ExecuteDataRow("sptRequestGet")

        ' A missing request ends the method here, after the approval settings are set but before
        ' any log entry or Approve call.
        If Not d.Populated Then Exit Sub
        Dim requestID As String = u.OverrideNull(reqRow("RequestID"), "")
        ' The display id joins RequestID and Subject with an underscore, so "R-100" and "Logo"
        ' give "R-100_Logo". With no subject it is just the RequestID.
        Dim fullReqID As String = requestID
        If u.OverrideNull(reqRow("Subject"), "") <> "" Then
            fullReqID &= "_" & u.OverrideNull(reqRow("Subject"))
        End If
        approve.ProjDisplayName = fullReqID

        ' adjust some defaults used in the calling form
        approve.SubjectSuffix = " for your review and approval"
        approve.SubjectNotifySuffix = "has been reviewed and approved"

        ' Tokens are replaced in the approve routine
        If newStatus = 1 Then
            ' The @@REQUESTNUMBER@@ token in the request's approve or reject subject becomes the
            ' display id. The event is logged before Approve runs, so it is recorded even if a
            ' later step fails.
            approve.CustomEmailSubject = u.OverrideBlank(reqRow("ApproveEmailSubject"), "").ToString.Replace("@@REQUESTNUMBER@@", fullReqID)
            f.LogEvent(Me.s, "Project Request", requestKey, "Approved", 0, "This project request was approved.", fullReqID)
        Else
            approve.CustomEmailSubject = u.OverrideBlank(reqRow("RejectEmailSubject"), "").ToString.Replace("@@REQUESTNUMBER@@", fullReqID)
            f.LogEvent(Me.s, "Project Request", requestKey, "Rejected", 0, "This project request was rejected.", fullReqID)
        End If

        ' ********************************************************************
        ' Really process the approval now
        ' ********************************************************************
        approve.Approve(approverStepKey,
                        Me.s.UserKey,
                        newStatus,
                        comments,
                        "Project Request",
                        Me.s)

        Dim mailer As New SMTP(Me.s)
        ' Check for complete approval state
        Dim bNotify As Boolean = u.ValidateEMail(reqRow("NotifyEmail"), "")
            If newStatus = 1 Then
                ' One step's approval does not finish the request. Only when ProcessComplete
                ' reports the whole process done is the requester emailed and the request set to
                ' status 4; otherwise the request keeps its current status.
                If approve.ProcessComplete("ProjectRequest", requestKey) Then
                    If bNotify AndAlso mailer.GetBodyFromPage(Me.s.CompanyKey, "requests", u.BuildLink("email_request.aspx", _
                                                        "CompanyKey=" & Me.s.CompanyKey & _
                                                        "&UserKey=" & Me.s.UserKey & "&RequestKey=" & requestKey), fromRoot) Then
                        ' Tokens for subject replaced in the Approve function above
                        mailer.AddTo(reqRow("NotifyEmail"))
                        ' Without a custom approve subject, the default names the request, e.g.
                        ' "Your project request (R-100_Logo) has been reviewed and approved".
                        mailer.Subject = u.OverrideBlank(reqRow("ApproveEmailSubject"), "Your project request (" & fullReqID & ") has been reviewed and approved").ToString.Replace("@@REQUESTNUMBER@@", fullReqID)
                        mailer.ReplaceText("[MESSAGE]", "Your request has been reviewed and approved")
                        mailer.From = u.OverrideBlank(Me.s.UserEmail, Me.s.SystemEmail("system@mailer.example"))
                        mailer.SendMail()
                    End If

                    ' Mark the Request as approved
                    d.RemoveParameters(False)
                    ' The request is marked approved even when no email body could be built.
                    d.AddParameter("@RequestKey", requestKey)
                    d.AddParameter("@UserKey", userKey)
                    d.AddParameter("@Status", 4)
                    d.ExecNonQuery("sptRequestUpdateStatus")
                End If
            Else
                ' A rejection ends the request at once, with no completeness check.
                Dim reason As String = ""
                Dim reqReason As String = ""
                If rejectReasonKey > 0 Then
                    d.RemoveParameters(False)
                    ' The reason name is looked up only for a positive key. The key is a Long, so
                    ' the query text holds only its digits.
                    reqReason = u.OverrideNull(d.ExecScalar(CommandType.Text, "select ReasonName from tRequestRejectReason (nolock) where RequestRejectReasonKey = " & rejectReasonKey), "")
                End If
                ' With comments "Too costly" and reason "Budget", this gives "Comments: Too
                ' costly", a line break, then "  Reason: Budget". The result replaces [MESSAGE] in
                ' the email.
                reason = "Comments: " & comments
                If reqReason.Length > 0 Then reason &= vbNewLine & "  Reason: " & reqReason

                ' Request rejected, notify requester
                If bNotify AndAlso mailer.GetBodyFromPage(Me.s.CompanyKey,
                                        "requests",
                                        u.BuildLink("email_request.aspx", _
                                                    "CompanyKey=" & Me.s.CompanyKey & _
                                                    "&UserKey=" & Me.s.UserKey & "&RequestKey=" & requestKey),
                                        fromRoot) Then
                    mailer.AddTo(reqRow("NotifyEmail"))
                    ' Tokens for subject replaced in the Approve function above
                    mailer.Subject = u.OverrideBlank(reqRow("RejectEmailSubject"), "Your project request (" & fullReqID & ") has been declined").ToString.Replace("@@REQUESTNUMBER@@", fullReqID)
                    mailer.ReplaceText("[MESSAGE]", reason)
                    mailer.From = u.OverrideBlank(Me.s.UserEmail, Me.s.SystemEmail("system@mailer.example"))
                    mailer.SendMail()
                ElseIf bNotify Then
                    ' With a valid notify address but no email body, the rejection still goes
                    ' ahead and the client gets a warning. With no valid address, nothing is
                    ' reported.
                    Me.appendError("The request rejected, but there was a problem creating the email to notify the requester", "row")
                End If
                ' Mark the Request as rejected
                d.RemoveParameters(False)
                ' The reject reason key is stored with status 3, so the request keeps why it was
                ' declined.
                d.AddParameter("@RequestKey", requestKey)
                d.AddParameter("@UserKey", userKey)
                d.AddParameter("@Status", 3)
                d.AddParameter("@RequestRejectReasonKey", u.DBValue(rejectReasonKey, 0))
                d.ExecNonQuery("sptRequestUpdateStatus")
            End If
        reqRow = Nothing
        approve = Nothing
    End Sub

    ''' <summary>
    ''' Sends an HTML rejection notice for a time period, and nothing when the address is empty.
    ''' Line breaks in the comments become &lt;br&gt; so multi-line comments keep their layout.
    ''' </summary>
    Private Sub SendTimeReject(ByVal email As String, ByVal startDate As String, ByVal endDate As String, ByVal approvalComments As String)
        Dim sMailMessage As String
        Dim mailer As New GALTEVIO.Framework.SMTP(s)
        sMailMessage = ""
        If email.Length > 0 Then
            sMailMessage = "Your time sheet has been rejected.<br>"
            sMailMessage &= "<b>Time Period:</b> " & u.FormatDate(startDate) & " - " & u.FormatDate(endDate) & "<br>"
            sMailMessage &= "<b>Comments:</b> " & Replace(approvalComments, vbNewLine, "<br>")

            With mailer
                .Subject = "Your time sheet has been rejected"
                .AddTo(email)
                .From = s.UserEmail
                .SetHTMLBody(sMailMessage)
                .SendIndividual = True
                .SendMail()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Sends up to two separate messages, one to the submitter and one to the notify address, each
    ''' only when its address is non-empty.
    ''' </summary>
    Private Sub SendExpenseReportApproval(ByVal reference As String, ByVal email As String, ByVal notifyEmail As String, ByVal approvalComments As String)
        Dim sMailMessage As String
        Dim mailer As New GALTEVIO.Framework.SMTP(Me.s)
        If email.Length > 0 Then
            ' Use the submit email
            sMailMessage = "Your expense report has been approved.<br>"
            sMailMessage &= "<b>Expense Report:</b> " & reference & "<br>"
            sMailMessage &= "<b>Comments:</b> " & Replace(approvalComments, vbNewLine, "<br>")

            With mailer
                .Subject = "Your expense report has been approved"
                .AddTo(email)
                .From = s.UserEmail
                .SetHTMLBody(sMailMessage)
                .SendIndividual = True
                .SendMail()
            End With
        End If
        ' executive notification
        mailer = New GALTEVIO.Framework.SMTP(Me.s)
        ' A fresh SMTP object means the submitter's address added above is not also a recipient of
        ' this second message.
        If notifyEmail.Length > 0 Then
            sMailMessage = "The following expense report has been approved.<br>"
            sMailMessage &= "<b>Expense Report:</b> " & reference & "<br>"
            sMailMessage &= "<b>Comments:</b> " & Replace(approvalComments, vbNewLine, "<br>")

            With mailer
                .Subject = "An expense report has been approved"
                .AddTo(notifyEmail)
                .From = s.UserEmail
                .SetHTMLBody(sMailMessage)
                .SendIndividual = True
                .SendMail()
            End With
        End If

    End Sub

    ''' <summary>
    ''' Sends a rejection notice to the submitter only, in the same HTML layout as the approval
    ''' notice.
    ''' </summary>
    Private Sub SendExpenseReportReject(ByVal reference As String, ByVal email As String, ByVal approvalComments As String)
        Dim mailer As New GALTEVIO.Framework.SMTP(Me.s)
        ' reject always goes to submitter
        If email.Length > 0 Then
            Dim message As String

            ' Use the submit email
            message = "Your expense envelope has been rejected.<br>"
            message &= "<b>Expense Report:</b> " & reference & "<br>"
            message &= "<b>Comments:</b> " & Replace(approvalComments, vbNewLine, "<br>")

            With mailer
                .Subject = "Your expense report has been rejected"
                .AddTo(email)
                .From = s.UserEmail
                .SetHTMLBody(message)
                .SendIndividual = True
                .SendMail()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Emails the calendar entry's contact about one attendee's response. The body is built with an
    ''' [!EVENTTIME!] placeholder, and the date text replaces it at send time once the time zone is
    ''' chosen.
    ''' </summary>
    Public Sub SendCalendarEmail(ByVal CalendarKey As Long, ByVal sType As String, ByVal attendeeKey As Long, ByVal sComments As String)
        Dim CalEventcontactName As String
        Dim CalEventPhoneEmailLine As String
        Dim mailer As New GALTEVIO.Framework.SMTP(s)
        Dim sMessage As String

        d.RemoveParameters(False)
        d.AddParameter("@CalendarKey", SqlDbType.Int, 16, CalendarKey)
        Dim rowCalendar As DataRow = d.ExecuteDataRow("sptCalendarGet")

        Dim sCalEventSubject As String = u.OverrideNull(rowCalendar("Subject"), "")
        Dim sCalEventLocation As String = u.OverrideNull(rowCalendar("Location"), "")
        Dim sCalEventDescription As String = u.OverrideNull(rowCalendar("Description"), "")
        Dim iCalEventAllDay As Integer = u.OverrideNull(rowCalendar("AllDayEvent"), 0)
        Dim CalEventcompanyName As String = u.OverrideNull(rowCalendar("CompanyName"), "")
        Dim CalEventOrganizerKey As Long = u.OverrideNull(rowCalendar("OrganizerKey"), 0)
        ' EventStart and EventEnd are assigned directly to DateTime, so both must hold values.
        Dim dateStart As DateTime = rowCalendar("EventStart")
        Dim dateEnd As DateTime = rowCalendar("EventEnd")

        Dim durationMinutes As Long = DateDiff(DateInterval.Minute, dateStart, dateEnd)
        Dim durationTimeSpan As TimeSpan = dateEnd.Subtract(dateStart)
        Dim durationDays As String
        Dim durationHours As String
        Dim durationMins As String
        Dim durationHourString As String
        Dim durationMinString As String

        ' Long spans take the multi-day branch, while shorter ones report the span's hours and
        ' minutes. For example, 90 minutes gives "1" and "30", and 65 minutes gives 5, padded to
        ' "05". A span from 09:00 one day to 11:00 the next is 1560 minutes, so durationDays
        ' becomes 2.
        If durationMinutes > 775 Then
            durationDays = DateDiff(DateInterval.Day, dateStart, dateEnd) + 1
            durationHours = "08"
            durationMins = ":00"
            durationHourString = "1"
            durationMinString = "00"
        Else
            durationDays = "1"
            durationHours = Format$(dateStart, "HH")
            durationMins = Format$(dateStart, "mm")
            ' TimeSpan.Hours ignores whole days, which matters only on the long branch, where
            ' fixed values are used instead.
            durationHourString = durationTimeSpan.Hours
            durationMinString = durationTimeSpan.Minutes
            If Len(durationMinString) = 1 Then durationMinString = "0" & durationMinString
        End If

        sMessage = "<body><style>body{FONT: 10pt Verdana, Geneva, Arial, Helvetica, sans-serif}</style>"

        Dim userRow As DataRow = f.GetUserRow(attendeeKey)
        ' The attendee's name starts the response sentence, e.g. the name followed by " has
        ' accepted your meeting invitation. ".
        Dim sUser As String = userRow("UserName")

        Select Case sType
            Case "Delete"
                sMessage &= sUser & " has declined your meeting invitation. "
                sMessage &= "<br>"
            Case "NotSure"
                sMessage &= sUser & " is not sure if they can attend this meeting. "
                sMessage &= "<br>"
            Case "Will"
                sMessage &= sUser & " has accepted your meeting invitation. "
                sMessage &= "<br>"
        End Select

        If u.OverrideBlank(sComments).Length > 0 Then
            ' Comments pass through ToHTML before insertion, while the event fields are inserted
            ' as stored.
            sMessage &= u.ToHTML(sComments, Nothing) & "<br><br>"
        End If

        sMessage &= "<b>Meeting Details</b><br>"

        ' Event Data
        sMessage &= "<b>Subject:</b>  " & sCalEventSubject & "<br>"

        If Len(sCalEventLocation) > 0 Then
            sMessage &= "<b>Location: </b> " & sCalEventLocation & "<br>"
        End If

        If Len(sCalEventDescription) > 0 Then
            sMessage &= "<b>Description: </b> " & sCalEventDescription & "<br>"
        End If
        ' The placeholder sits before the duration line and is replaced when the body is set
        ' below. A declined meeting gets no duration line.
        sMessage &= "[!EVENTTIME!]"
        If Not sType = "Delete" Then
            If iCalEventAllDay = 1 Then
                sMessage &= "<b>Duration: </b> All Day Event"
                sMessage &= "<br>"
            Else
                sMessage &= "<b>Duration: </b> " & durationHourString & " hours " & durationMinString & " minutes"
                sMessage &= "<br>"
            End If
        End If
        ' Company Data
        If Len(CalEventcompanyName) > 1 Then
            sMessage &= "<b>Contact Information:</b><br>"
            sMessage &= "Company: " & CalEventcompanyName & "<BR>"

            ' Contact Data
            If Len(CalEventcontactName) > 0 Then
                sMessage &= "Contact: " & CalEventcontactName & "<BR>"
            End If

            ' Phone Number and Email Address
            If Len(CalEventPhoneEmailLine) > 0 Then
                sMessage &= CalEventPhoneEmailLine
            End If
        End If
        sMessage &= "</body>"

        ' see if the attendee has a timezone, if not get the 
        ' organizer's timezone if no organizer timeZone 
        ' get the time zone from the the calendar record
        Dim eventtimeZone As Long = u.OverrideBlank(f.GetUserRow(attendeeKey)("TimeZoneIndex"), u.OverrideBlank(f.GetUserRow(CalEventOrganizerKey)("TimeZoneIndex"), u.OverrideNull(rowCalendar("TimeZoneIndex"), 35), ""), "")
        Dim sEmail As String = u.OverrideNull(rowCalendar("Email"))
        ' The email goes to the entry's Email field, and only when ValidateEMail accepts it.
        ' Otherwise nothing is sent and no error is raised.
        If u.ValidateEMail(sEmail) Then
            With mailer
                ' Specify sender's address
                .From = u.OverrideBlank(Me.s.UserEmail, Me.s.SystemEmail("system@mailer.example"))
                ' Add recipient address
                .Recipients.Clear()
                .AddTo(sEmail)
                ' All-day events show the date only, and timed events show date, time and zone
                ' name. The subject uses the date-and-time format in both cases.
                If iCalEventAllDay = 1 Then
                    .SetHTMLBody(Replace(sMessage, "[!EVENTTIME!]", "<b>Date: </b> " & Format(u.ToLocalTime(dateStart, eventtimeZone, u.OverrideNull(rowCalendar("TimeZoneIndex"), -1)), "dddddd, MMMM dd") & "<br>"))
                Else
                    .SetHTMLBody(Replace(sMessage, "[!EVENTTIME!]", "<b>Date/Time: </b> " & Format(u.ToLocalTime(dateStart, eventtimeZone, u.OverrideNull(rowCalendar("TimeZoneIndex"), -1)), "dddddd, MMMM dd h:mm tt") & " " & u.TimeZoneName(eventtimeZone) & "<br>"))
                End If
                ' Specify the subject
                .Subject = "Calendar Event Update: " & sCalEventSubject & " " & Format(u.ToLocalTime(dateStart, eventtimeZone, u.OverrideNull(rowCalendar("TimeZoneIndex"), -1)), "dddddd, MMMM dd h:mm tt") & " " & u.TimeZoneName(eventtimeZone)
                .SendMail()
            End With
        End If
    End Sub

    ''' <summary>
    ''' Sends the estimate emails that follow a status change, where lStatus is 1 unapprove, 2
    ''' submit, 3 reject or 4 approve. Who receives mail depends on whether the acting user is the
    ''' internal or external approver. After an approval that completes the estimate, the notify
    ''' list also gets a message.
    ''' </summary>
    Public Sub SendEstimateEmail(ByVal lEstimateKey As Long, ByVal lStatus As Short)
        Dim mailer As New SMTP(Me.s)
        Dim iChangeOrder As Integer
        Dim sBody As String
        Dim sSubject As String
        Dim sEstimateName As String
        Dim sProjectNumber As String
        Dim sProjectName As String
        Dim lEstimateKeyInternalApprover As Long
        Dim lEstimateKeyExteranlApprover As Long
        Dim lInternalStatus As Short
        Dim lExternalStatus As Short
        Dim dtDateAdded As String
        Dim sEstDescription As String
        ' Only its non-empty value matters. Passed as the sURL argument, it makes FormatBody add
        ' the online-approval link.
        Dim sEstimateNewStatus As String = "send"
        Dim lUserKey As Long
        Dim UserEmail As String
        Dim UserName As String
        Dim sEmailCreatedBy As String
        Dim sEmailInternalApprover As String
        Dim sEmailExternalApprover As String
        Dim sInternalComments As String
        Dim sExternalComments As String
        Dim dv As DataView

        lUserKey = Me.s.UserKey
        ' Used both as the sender and to recognise when a recipient would be the caller.
        UserEmail = u.OverrideBlank(Me.s.UserEmail, Me.s.SystemEmail("system@mailer.example"))
        UserName = Me.s.UserName

        ' Estimate Values
        Dim lEstimateKeyMain = lEstimateKey
        sBody = ""

        d.RemoveParameters(False)
        d.AddParameter("@EstimateKey", lEstimateKey)
        ' Reloaded here rather than passed in, so the statuses reflect the change the caller just
        ' saved.
        Dim row As DataRow = d.ExecuteDataRow("sptEstimateGet")
        iChangeOrder = u.OverrideNull(row("ChangeOrder"), 0)
        sEstimateName = u.OverrideNull(row("EstimateName"), "")
        sProjectName = u.OverrideNull(row("ProjectName"), "")
        sProjectNumber = u.OverrideNull(row("ProjectNumber"), "")
        sEstDescription = u.OverrideNull(row("EstDescription"), "")
        dtDateAdded = u.OverrideNull(row("DateAdded"), "")
        sInternalComments = u.OverrideNull(row("InternalComments"), "")
        sExternalComments = u.OverrideNull(row("ExternalComments"), "")
        lEstimateKeyInternalApprover = u.OverrideNull(row("InternalApprover"), 0)
        lEstimateKeyExteranlApprover = u.OverrideNull(row("ExternalApprover"), 0)
        lInternalStatus = u.OverrideNull(row("InternalStatus"), 0)
        lExternalStatus = u.OverrideNull(row("ExternalStatus"), 0)

        sEmailCreatedBy = u.OverrideNull(row("EnteredByEmail"), Me.s.UserEmail)
        sEmailInternalApprover = u.OverrideNull(row("InternalApproverEmail"), "")
        sEmailExternalApprover = u.OverrideNull(row("ExternalApproverEmail"), "")

        ' A submission goes to the internal approver unless that address is the caller's own.
        If lStatus = 2 Then 'send for approval
            If sEmailInternalApprover <> UserEmail Then
                sBody = FormatBody(lStatus, UserName, row, sEstimateNewStatus, sInternalComments, lEstimateKeyInternalApprover)
                sSubject = FormatGreeting(lStatus, iChangeOrder, UserName, " has been submitted for your approval ")
                'add project to subject line for clarity
                If u.OverrideBlank(sProjectNumber, "") <> "" And iChangeOrder <> 1 Then
                    sSubject &= " for project " & sProjectNumber
                End If

                With mailer
                    .AddTo(sEmailInternalApprover)
                    .From = UserEmail
                    .Subject = sSubject
                    .SetHTMLBody(sBody)
                    .SendMail()
                End With
            End If
        Else 'approve, reject, unapprove
            'notify creator as long as they aren't the approver themselves
            If lEstimateKeyInternalApprover = lUserKey Then
                If lStatus = 1 Then 'unapprove
                    If sEmailCreatedBy.Length > 0 And sEmailCreatedBy <> UserEmail Then 'submitter might not be a user
                        sBody = FormatBody(lStatus, UserName, row, "", sInternalComments)
                        sSubject = FormatGreeting(lStatus, iChangeOrder, UserName)
                        With mailer
                            .AddTo(sEmailCreatedBy)
                            .From = sEmailInternalApprover
                            .Subject = sSubject
                            .SetHTMLBody(sBody)
                            .SendMail()
                        End With
                    End If
                End If
                If lStatus = 3 Then 'reject
                    If sEmailCreatedBy.Length > 0 And sEmailCreatedBy <> UserEmail Then 'submitter might not be a user
                        sBody = FormatBody(lStatus, UserName, row, "", sInternalComments)
                        sSubject = FormatGreeting(lStatus, iChangeOrder, UserName)
                        With mailer
                            .AddTo(sEmailCreatedBy)
                            .From = sEmailInternalApprover
                            .Subject = sSubject
                            .SetHTMLBody(sBody)
                            .SendMail()
                        End With
                    End If
                End If
                If lStatus = 4 Then 'approve - may trigger external approver or internal notifications only
                    If lEstimateKeyExteranlApprover > 0 Then
                        'if it's going out for approval
                        If sEmailExternalApprover.Length > 0 Then
                            ' Built as a submission, status 2, with the external approver's key,
                            ' so the greeting reads as submitted for approval and the link carries
                            ' that approver's a= value.
                            sBody = FormatBody(2, UserName, row, sEstimateNewStatus, sInternalComments, lEstimateKeyExteranlApprover)
                            If iChangeOrder = 1 Then
                                sSubject = "Please approve this change order online"
                            Else
                                sSubject = "Please approve this estimate online"
                            End If
                            If u.OverrideBlank(sProjectNumber, "") <> "" And iChangeOrder <> 1 Then 'add project to subject line for clarity
                                sSubject &= " for project " & sProjectNumber
                            End If
                            With mailer
                                .AddTo(sEmailExternalApprover)
                                .From = sEmailInternalApprover
                                .Subject = sSubject
                                .SetHTMLBody(sBody)
                                .SendMail()
                            End With
                        End If
                    Else 'just notifications for internal approver
                        If sEmailCreatedBy.Length > 0 And sEmailCreatedBy <> UserEmail Then 'submitter might not be a user
                            sBody = FormatBody(lStatus, UserName, row, "", sInternalComments)
                            sSubject = FormatGreeting(lStatus, iChangeOrder, UserName)
                            With mailer
                                .AddTo(sEmailCreatedBy)
                                .From = sEmailInternalApprover
                                .Subject = sSubject
                                .SetHTMLBody(sBody)
                                .SendMail()
                            End With
                        End If
                    End If
                End If
            End If

            ' When the caller is the external approver, rejections and approvals go to the creator
            ' and the internal approver as individual messages with the external comments. This
            ' block is independent of the one above, so a caller set as both approvers triggers
            ' both.
            If lEstimateKeyExteranlApprover = Me.s.UserKey Then
                'just notifications for internal approver
                If lStatus = 3 Or lStatus = 4 Then
                    If sEmailCreatedBy.Length > 0 Or sEmailInternalApprover.Length > 0 Then 'submitter might not be a user
                        sBody = FormatBody(lStatus, UserName, row, "", sExternalComments)
                        sSubject = FormatGreeting(lStatus, iChangeOrder, UserName)
                        With mailer
                            If sEmailCreatedBy.Length > 0 Then .AddTo(sEmailCreatedBy)
                            If sEmailInternalApprover.Length > 0 Then .AddTo(sEmailInternalApprover)
                            .From = sEmailExternalApprover
                            .Subject = sSubject
                            .SetHTMLBody(sBody)
                            .SendIndividual = True
                            .SendMail()
                        End With
                    End If
                End If
            End If
        End If

        '-------------------------
        ' Notifications
        '-------------------------

        If lStatus = 4 And ((lEstimateKeyExteranlApprover > 0 And lExternalStatus = 4) Or (lEstimateKeyExteranlApprover = 0 And lInternalStatus = 4)) Then

            ' Internal notifications list
            d.RemoveParameters(False)
            ' Reached only by an approval that completes the estimate. That means the external
            ' approver's status is 4 when one exists, or the internal status is 4 when none does.
            ' An internal approval with an external approver still pending sends nothing here.
            d.AddParameter("@EstimateKey", SqlDbType.Int, lEstimateKey)
            dv = d.ExecuteDataView("sptEstimateNotifyGetList")

            ' The list is emailed only when it has rows. A fresh SMTP object keeps earlier
            ' recipients off, and every non-empty address on the list is added and sent
            ' individually.
            If dv.Count > 0 Then
                ' Construct the SMTP object
                mailer = New SMTP(Me.s)
                sBody = FormatBody(lStatus, UserName, row, "", sExternalComments)
                sSubject = FormatGreeting(lStatus, iChangeOrder, UserName)

                With mailer
                    For Each drv As DataRowView In dv
                        If u.OverrideNull(drv("Email"), "").Length > 0 Then
                            .AddTo(u.OverrideNull(drv("Email"), ""))
                        End If
                    Next

                    .From = UserEmail
                    .Subject = sSubject
                    .SetHTMLBody(sBody)
                    .SendIndividual = True
                    .SendMail()
                End With
            End If
            ' end notification list logic     

        End If
    End Sub


    ''' <summary>
    ''' Builds the one-line status sentence used for subjects and the body banner. A change order at
    ''' status 3 gives "This change order  has been rejected  by " plus the user name, with doubled
    ''' spaces from the fragments. An override replaces the status text, and a status outside 1 to 4
    ''' with no override leaves just "This estimate  by " and the name.
    ''' </summary>
    Private Function FormatGreeting(ByVal lStatus As Short, _
                                    ByVal iChangeOrder As Integer, _
                                    ByVal sUserName As String, _
                                    Optional ByVal sOverrideGreeting As String = "") As String
        Dim sBody As String

        If iChangeOrder = 1 Then
            sBody = "This change order "
        Else
            sBody = "This estimate "
        End If
        If sOverrideGreeting.Length = 0 Then
            Select Case lStatus
                Case 1
                    sBody &= " has been unapproved "
                Case 2
                    sBody &= " has been submitted for approval "
                Case 3
                    sBody &= " has been rejected "
                Case 4
                    sBody &= " has been approved "
            End Select
        Else
            sBody &= sOverrideGreeting
        End If
        sBody &= " by " & sUserName
        FormatGreeting = sBody
    End Function

    ''' <summary>
    ''' Builds the HTML email body. It has a greeting banner, labelled rows for client, campaign,
    ''' project and opportunity when present, then the estimate name, description and comments, and
    ''' an optional link to the mobile approval list. lStatus only feeds the greeting.
    ''' </summary>
    Private Function FormatBody(ByVal lStatus As Long, _
                                ByVal sByUserName As String, _
                                ByVal row As DataRow, _
                                ByVal sURL As String, _
                                ByVal sComments As String, _
                                Optional ByVal approverKey As Long = 0) As String

        Dim sEstOrChangeOrder As String
        Dim sBody As String

        ' A ChangeOrder value of exactly 1 is the only one treated as a change order, here and in
        ' FormatGreeting.
        If row("ChangeOrder") = 1 Then
            sEstOrChangeOrder = "Change Order"
        Else
            sEstOrChangeOrder = "Estimate"
        End If

        Dim sClientName As String = u.OverrideNull(row("ClientName"), "")

        ' Rewrote the CSS for the body, making it more consistent.  Also, 1 div/body
        sBody = "<html><head><STYLE>"
        sBody &= ".formbody { BACKGROUND: #3366cc; FONT: 10px Verdana, Geneva, Arial, Helvetica, sans-serif }"
        sBody &= ".formedit { BACKGROUND: #ffffff; FONT: 11px Geneva, Arial, Helvetica, sans-serif; TEXT-DECORATION: none }"
        sBody &= ".formlabel { BACKGROUND: #ffffff; FONT: 11px Geneva, Arial, Helvetica, sans-serif; PADDING-LEFT: 5px }"
        sBody &= ".listtopborder { BACKGROUND: #3366cc; COLOR: #ffffff; FONT: bold 11px Geneva, Arial, Helvetica, sans-serif; MARGIN: 0px; PADDING-LEFT: 5px }"
        sBody &= ".listheader { COLOR: #ff9933; FONT: bold 12px Geneva, Arial, Helvetica, sans-serif; TEXT-DECORATION: none }"
        sBody &= "</STYLE></head>"
        sBody &= "<body>"
        sBody &= "<table width='610' border='0' cellspacing='0' cellpadding='1'><tr><td width='10'>&nbsp;</td><td width='600' class='formbody'>"
        sBody &= "<table width='600' border='0' cellspacing='0' cellpadding='0'><tr>"
        sBody &= "<td colspan='2' class='listtopborder' height='20' align='center'><b>"
        sBody &= FormatGreeting(lStatus, row("ChangeOrder"), sByUserName)
        sBody &= "</b></td></tr>"
        sBody &= "<tr>"

        ' Client Name
        If sClientName.Length > 0 Then
            sBody &= "<td width='140' class='formlabel' height='20'><b>Client</b></td>"
            sBody &= "<td width='460' class='formlabel' height='20'><b>" & sClientName & "</b></td></tr><tr>"
        End If

        ' Campaign
        If u.OverrideBlank(row("CampaignKey"), 0) > 0 Then
            sBody &= "<td width='140' class='formlabel' height='20'><b>Campaign Name</b></td>"
            sBody &= "<td width='460' class='formlabel' height='20'><b>" & row("CampaignName") & "</b></td></tr><tr>"
        End If

        ' Project
        If u.OverrideBlank(row("ProjectKey"), 0) > 0 Then
            sBody &= "<td width='140' class='formlabel' height='20'><b>Project</b></td>"
            sBody &= "<td width='460' class='formlabel' height='20'><b>" & row("ProjectNumber") & ": " & row("ProjectName") & "</b></td></tr><tr>"
        End If

        ' Opportunity
        If u.OverrideBlank(row("LeadKey"), 0) > 0 Then
            sBody &= "<td width='140' class='formlabel' height='20'><b>Opportunity Name</b></td>"
            sBody &= "<td width='460' class='formlabel' height='20'><b>" & row("LeadSubject") & "</b></td></tr><tr>"
        End If

        ' Estimate Name
        sBody &= "<td class='formlabel' height='20'><b>" & sEstOrChangeOrder & "</b></td>"
        sBody &= "<td class='formlabel' height='20'><b>" & row("EstimateName") & "</b></td></tr><tr>"

        ' Description
        sBody &= "<td colspan='2' class='formlabel' height='20'>" & Replace(u.OverrideNull(row("EstDescription")), vbNewLine, "<br>") & "</td></tr>"

        If sComments.Length > 0 Then
            sBody &= "<tr><td colspan=2 class='formlabel'><hr></td></tr>"
            sBody &= "<td colspan='2' class='formlabel' height='20'>" & Replace(sComments, vbNewLine, "<br>") & "</td></tr>"
        End If
        sBody &= "</table></td></tr>"

        ' The link is added only when sURL is non-empty; its text is never used. With approverKey
        ' above 0, the link gets an a= value built from that approver and the company key, shown
        ' both as a clickable anchor and as plain text to copy.
        If sURL.Length > 0 Then
            If approverKey > 0 Then
                sBody &= "<tr><td colspan='2' nowrap><br />"
                sBody &= "<a href='" & u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & u.BuildLink("mobile/approvals.aspx", "actionid=mainApprovalList&actionkey=0", False) & "&a=" & u.getEncryptedAuthToken(approverKey, Me.s.CompanyKey) & "'>Click here to approve this " & sEstOrChangeOrder & " online</a>"
                sBody &= "</td></tr>"

                sBody &= "<tr><td colspan='2' nowrap><br />"
                sBody &= "Copy & paste this address into your browser if the above link does not work:<br />"
                sBody &= u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & u.BuildLink("mobile/approvals.aspx", "actionid=mainApprovalList&actionkey=0", False) & "&a=" & u.getEncryptedAuthToken(approverKey, Me.s.CompanyKey)
                sBody &= "</td></tr>"
            Else
                sBody &= "<tr><td colspan='2' nowrap><br />"
                sBody &= "<a href='" & u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & u.BuildLink("mobile/approvals.aspx", "actionid=mainApprovalList&actionkey=0", False) & "'>Click here to approve this " & sEstOrChangeOrder & " online</a>"
                sBody &= "</td></tr>"

                sBody &= "<tr><td colspan='2' nowrap><br />"
                sBody &= "Copy & paste this address into your browser if the above link does not work:<br />"
                sBody &= u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & u.BuildLink("mobile/approvals.aspx", "actionid=mainApprovalList&actionkey=0", False)
                sBody &= "</td></tr>"
            End If
        End If
        sBody &= "</table></body></html>"

        Return sBody
    End Function

End Class
