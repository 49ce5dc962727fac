' Serves the approvals endpoint: GET lists pending and rejected approvals for the current user,
' returns one approval in detail, or breaks one Revenue Forecast row down by period and measure;
' POST approves, rejects or resubmits a pending item, or sends a rejected record back for
' approval. Every request follows the same path. normalizeApprovalType turns public names into
' internal entity codes, and validateApprovalIdentity decrypts the key. A pending or rejected row
' is then fetched through ApprovalAssignmentService with the company and user keys. A per-entity
' Select finally calls an existing module service through a RemoteObjectRequest. Responses are
' built from DataRows by buildApprovalResponse and BuildApprovalSummary, with keys re-encrypted
' and dates written as ISO strings. Action availability and comment rules come from one company
' comment-policy row, cached per instance and shared by the listing, which reports the policies,
' and the POST path, which enforces them.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Data
Imports System.Globalization
Imports System.Linq
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP
Imports WJAPP.Framework
Imports WJAPP.Framework.CommonObjects
Imports WJAPP.Modules.Media
Imports WJAPP.Modules.Projects

Namespace WJAPP.API

Public Class Approvals
    Inherits APIBase

    ''' <summary>
    ''' Company comment-policy row, loaded lazily by getCommentPolicyPreferences. It stays Nothing
    ''' when the query returns no row, and callers treat that as policy unavailable.
    ''' </summary>
    Private commentPolicyPreferences As DataRow
    ''' <summary>
    ''' Separate flag so that a Nothing result is cached too; without it, every shared-comment row
    ''' in a listing would query the policy again when the company has no policy row.
    ''' </summary>
    Private commentPolicyLoaded As Boolean
    ''' <summary>
    ''' Comment length limit. submitRejectedApproval refuses longer comments with 400, while
    ''' processApprovalAction cuts the comment to this many characters with Left instead.
    ''' </summary>
    Private Const approvalCommentMaximumLength As Integer = 300

    ''' <summary>
    ''' Internal entity codes the endpoint accepts. validateApprovalIdentity rejects any other type,
    ''' and addApprovalDataSet drops result tables whose resolved entity is not listed here. A new
    ''' approval type therefore has to be added here and also in normalizeApprovalType,
    ''' publicApprovalType and the dispatch Select blocks.
    ''' </summary>
    Private Shared ReadOnly supportedEntities() As String = {
        "tTimeSheet",
        "tExpenseEnvelope",
        "tEstimate",
        "tVoucher",
        "tInvoice",
        "tPurchaseOrderPO",
        "tPurchaseOrderIO",
        "tPurchaseOrderBC",
        "tVoucherCC",
        "tJournalEntry",
        "tReviewDeliverable",
        "tRequest",
        "submittedMeeting",
        "tForecast",
        "tBilling",
        "tBillingApprove"
    }

    Private Shared ReadOnly backupApprovalEntities() As String = {
        "tTimeSheet",
        "tExpenseEnvelope",
        "tVoucherCC",
        "submittedMeeting"
    }

    ''' <summary>
    ''' Entities whose rejected records can be sent back for approval. It gates the submit route in
    ''' submitRejectedApproval and decides whether a submit policy appears in
    ''' BuildActionPoliciesForContract. It has to stay in step with the cases in
    ''' executeRejectedSubmission and hasBusinessSubmitAccess, whose Case Else paths refuse anything
    ''' else.
    ''' </summary>
    Private Shared ReadOnly rejectedSubmissionEntities() As String = {
        "tTimeSheet",
        "tExpenseEnvelope",
        "tEstimate",
        "tVoucher",
        "tInvoice",
        "tPurchaseOrderPO",
        "tPurchaseOrderIO",
        "tPurchaseOrderBC",
        "tVoucherCC",
        "tJournalEntry"
    }

    ''' <summary>
    ''' Keeps the request path; getSubRoute reads the fifth slash-separated segment of it to pick
    ''' the operation.
    ''' </summary>
    Public Sub New(ByVal path As String)
        Me.path = path
    End Sub

    ''' <summary>
    ''' GET dispatch: no sub-route lists approvals, detail returns one item, and
    ''' revenueforecastbreakdown returns a forecast row breakdown; any other segment gets 404.
    ''' Matching is case-insensitive because getSubRoute lowercases the segment.
    ''' </summary>
    Public Overrides Sub getHandler()
        Dim subRoute As String = getSubRoute()
        If subRoute = "" Then
            getApprovals()
        ElseIf subRoute = "detail" Then
            getApprovalDetail()
        ElseIf subRoute = "revenueforecastbreakdown" Then
            getRevenueForecastBreakdown()
        Else
            appendError("Unsupported approval route.", "", 0, StatusCodes.NOT_FOUND)
            setupResponse(context, StatusCodes.NOT_FOUND)
        End If
    End Sub

    ''' <summary>
    ''' POST dispatch: action approves or rejects a pending item, and submit resends a rejected one.
    ''' A POST to the bare collection has no handler and also gets 404.
    ''' </summary>
    Public Overrides Sub postHandler()
        Dim subRoute As String = getSubRoute()
        If subRoute = "action" Then
            processApprovalAction()
        ElseIf subRoute = "submit" Then
            submitRejectedApproval()
        Else
            appendError("Unsupported approval route.", "", 0, StatusCodes.NOT_FOUND)
            setupResponse(context, StatusCodes.NOT_FOUND)
        End If
    End Sub

    ''' <summary>
    ''' Resends a rejected record for approval. Checks run cheapest first: body shape, membership in
    ''' rejectedSubmissionEntities, comment length and key decryption, then the database lookups, so
    ''' malformed input never reaches the rejected-row query or the rights checks. Unlike
    ''' processApprovalAction, the comment is trimmed and refused when over the limit rather than
    ''' truncated.
    ''' </summary>
    Private Sub submitRejectedApproval()
        Dim body = getSingleBodyItem()
        If body Is Nothing Then Return

        ' Aliases are normalized first; an unknown alias comes back unchanged and then fails the
        ' rejectedSubmissionEntities check with 400.
        Dim entity As String = normalizeApprovalType(u.OverrideBlank(body("approvalType")))
        Dim encryptedKey As String = u.OverrideBlank(body("approvalKey"))
        Dim comment As String = u.OverrideBlank(body("comment")).Trim()
        If Array.IndexOf(rejectedSubmissionEntities, entity) < 0 Then
            appendError("approvalType does not support rejected-record submission.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return
        End If
        If comment.Length > approvalCommentMaximumLength Then
            appendError("comment cannot exceed " & approvalCommentMaximumLength & " characters.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return
        End If

        Dim approvalKey As Int64
        ' validateApprovalIdentity has already written its own 400 response when it returns False,
        ' so this caller only returns.
        If Not validateApprovalIdentity(entity, encryptedKey, approvalKey) Then Return

        ' A Nothing row becomes 404, whether the record does not exist or is not in this user's
        ' rejected list.
        Dim approvalRow As DataRow = getRejectedRow(entity, approvalKey)
        If approvalRow Is Nothing Then
            appendError("The approval was not found or is no longer rejected for this user.", "", 0, StatusCodes.NOT_FOUND)
            setupResponse(context, StatusCodes.NOT_FOUND)
            Return
        End If
        ' Access is checked after the row lookup, so a key outside the user's rejected list
        ' reports 404 rather than 403. canSubmitRejectedRecord combines the field-security load
        ' with the business rights and turns exceptions into a denial.
        If Not canSubmitRejectedRecord(entity, approvalKey, approvalRow) Then
            appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
            setupResponse(context, StatusCodes.FORBIDDEN)
            Return
        End If

        ' The module call reports failure inside the returned object: an errors entry becomes 400
        ' carrying its message, and an accessDenied flag becomes 403.
        Dim result As ASObject = executeRejectedSubmission(entity, approvalKey, comment, approvalRow)
        If RemoteObjectRequest.responseErrorsExist(result) Then
            appendError(RemoteObjectRequest.getResponseErrorMessage(result), "", 0)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return
        End If
        If u.OverrideBlank(result("accessDenied"), False) Then
            appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
            setupResponse(context, StatusCodes.FORBIDDEN)
            Return
        End If

        ' The response echoes the caller's encrypted key as sent along with the public type name;
        ' comment is included only when it is non-empty after trimming.
        Dim response As New ASObject
        response("approvalType") = publicApprovalType(entity)
        response("approvalKey") = encryptedKey
        response("action") = "submit"
        If comment.Length > 0 Then response("comment") = comment
        success.Add(response)
    End Sub

    ''' <summary>
    ''' Maps a rejected record to the owning module's submit call, using the parameter names that
    ''' module expects. The DataRow is the one found by getRejectedRow; some cases pass the whole
    ''' row converted to an ASObject, with the key and comment fields overwritten. Types outside the
    ''' Select return an ASObject holding an errors array instead of throwing.
    ''' </summary>
    Private Function executeRejectedSubmission(ByVal entity As String,
                                               ByVal approvalKey As Int64,
                                               ByVal comment As String,
                                               ByVal row As DataRow) As ASObject
        Dim remoteRequest As New RemoteObjectRequest(companyKey, userKey)
        Select Case entity
            ' Timesheets reuse changeTimesheetStatus with status 2, action submit, the current
            ' user as ApproverKey and doProjectRollup 0. This is the same call shape
            ' executeSharedAction uses for approve and reject.
            Case "tTimeSheet"
                remoteRequest.addParam("timesheetKey", approvalKey)
                remoteRequest.addParam("comments", comment)
                remoteRequest.addParam("ApproverKey", userKey)
                remoteRequest.addParam("status", 2)
                remoteRequest.addParam("doProjectRollup", 0)
                remoteRequest.addParam("action", "submit")
                Return New WJAPP.Framework.CommonObjects.Time().changeTimesheetStatus(remoteRequest)
            ' The envelope row is sent whole with its key, number and comment overwritten;
            ' EnvelopeNumber is taken from the row's Reference column.
            Case "tExpenseEnvelope"
                Dim expense As ASObject = rowToASObject(row)
                expense("ExpenseEnvelopeKey") = approvalKey
                expense("EnvelopeNumber") = u.OverrideBlank(getColumnValue(row, "Reference"))
                expense("ApprovalComments") = comment
                remoteRequest.addParam("data", expense)
                Return New WJAPP.Modules.User.ExpenseReport().submitForApproval(remoteRequest)
            Case "tEstimate"
                remoteRequest.addParam("EstimateKey", approvalKey)
                remoteRequest.addParam("ApprovalComments", comment)
                remoteRequest.addParam("UserKey", userKey)
                Return New WJAPP.Modules.Projects.Estimate().submitForApproval(remoteRequest)
            Case "tVoucher"
                ' The voucher row goes under Voucher, and VoucherKey, ApprovalComments and UserKey
                ' are also added as separate parameters.
                Dim voucher As ASObject = rowToASObject(row)
                voucher("VoucherKey") = approvalKey
                remoteRequest.addParam("Voucher", voucher)
                remoteRequest.addParam("VoucherKey", approvalKey)
                remoteRequest.addParam("ApprovalComments", comment)
                remoteRequest.addParam("UserKey", userKey)
                Return New WJAPP.Modules.Purchasing.Voucher().submitForApproval(remoteRequest)
            Case "tInvoice"
                remoteRequest.addParam("InvoiceKey", approvalKey)
                remoteRequest.addParam("ApprovalComments", comment)
                remoteRequest.addParam("UserKey", userKey)
                Return New WJAPP.Modules.Billing.ClientInvoice().submitForApproval(remoteRequest)
            Case "tPurchaseOrderPO"
                remoteRequest.addParam("PurchaseOrderKey", approvalKey)
                remoteRequest.addParam("ApprovalComments", comment)
                remoteRequest.addParam("UserKey", userKey)
                Return New WJAPP.Modules.Purchasing.PurchaseOrder().submitForApproval(remoteRequest)
            ' Insertion and broadcast orders are not built from the approval row; the full header
            ' is reloaded by loadPurchaseOrderSubmissionHeader, and a missing header becomes an
            ' errors result. POKind is 1 for IO and 2 for BC, the same kind codes
            ' executeSharedAction uses.
            Case "tPurchaseOrderIO", "tPurchaseOrderBC"
                Dim purchaseOrder As ASObject = loadPurchaseOrderSubmissionHeader(approvalKey)
                If purchaseOrder Is Nothing Then
                    Dim missing As New ASObject
                    missing("errors") = New Object() {"The purchase order could not be loaded for submission."}
                    Return missing
                End If
                purchaseOrder("PurchaseOrderKey") = approvalKey
                purchaseOrder("PurchaseOrderNumber") = u.OverrideBlank(getColumnValue(row, "PurchaseOrderNumber"),
                                                                      u.OverrideBlank(getColumnValue(row, "Reference")))
                purchaseOrder("POKind") = If(entity = "tPurchaseOrderIO", 1, 2)
                remoteRequest.addParam("header", purchaseOrder)
                If entity = "tPurchaseOrderIO" Then
                    Return New InsertionOrder().submitForApproval(remoteRequest)
                End If
                Return New BroadcastOrder().submitForApproval(remoteRequest)
            Case "tVoucherCC"
                remoteRequest.addParam("VoucherKey", approvalKey)
                remoteRequest.addParam("ApprovalComments", comment)
                Return New WJAPP.Modules.Purchasing.CreditCard().submitForApproval(remoteRequest)
            Case "tJournalEntry"
                remoteRequest.addParam("JournalEntryKey", approvalKey)
                remoteRequest.addParam("ApprovalComments", comment)
                remoteRequest.addParam("UserKey", userKey)
                Return New WJAPP.Modules.GL.JournalEntry().submitForApproval(remoteRequest)
            Case Else
                Dim unsupported As New ASObject
                unsupported("errors") = New Object() {"Unsupported approval type."}
                Return unsupported
        End Select
    End Function

    ''' <summary>
    ''' PUT is not supported on this resource and answers 405 without adding an error message.
    ''' </summary>
    Public Overrides Sub putHandler()
        setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED)
    End Sub

    ''' <summary>
    ''' DELETE is handled the same way as PUT: 405 with no error text.
    ''' </summary>
    Public Overrides Sub deleteHandler()
        setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED)
    End Sub

    ''' <summary>
    ''' Returns the lowercased fifth segment of the path, or an empty string when there are fewer
    ''' segments. For a path shaped like /api/v1/approvals/detail, the split gives an empty first
    ''' element, then api, v1 and approvals, with detail at index 4. A trailing slash gives an empty
    ''' fifth segment, which routes like no sub-route.
    ''' </summary>
    Private Function getSubRoute() As String
        Dim segments() As String = u.OverrideBlank(path).Split("/"c)
        If segments.Length > 4 Then
            Return segments(4).ToLowerInvariant()
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Lists approvals for the current user. status defaults to all. Pending loads both backup-flag
    ''' lists, rejected loads the rejected list, and all of them feed one HashSet so that an item
    ''' appears once per status. An empty approvalType is passed through to the procedures, and each
    ''' result table's entity is then resolved from its own first row. An unrecognized type yields
    ''' an empty list rather than an error, because addApprovalDataSet filters by supportedEntities.
    ''' </summary>
    Private Sub getApprovals()
        Dim approvalType As String = normalizeApprovalType(u.OverrideBlank(request.QueryString("approvalType")))
        Dim status As String = normalizeApprovalStatus(u.OverrideBlank(request.QueryString("status")), "all")
        Dim approvals As New ArrayList
        Dim approvalKeys As New HashSet(Of String)

        ' normalizeApprovalStatus returns empty only for an unrecognized value, since a missing
        ' value takes the default all.
        If status.Length = 0 Then
            appendError("status must be pending, rejected, or all.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return
        End If

        If status = "pending" OrElse status = "all" Then
            ' billingWorksheet covers two stages, so both the review (tBilling) and the approval
            ' (tBillingApprove) lists are loaded, each with backup flag 0 only.
            If approvalType = "billingWorksheet" Then
                addApprovalDataSet(approvals, approvalKeys, loadPendingDataSet("tBilling", 0), "tBilling", "pending")
                addApprovalDataSet(approvals, approvalKeys, loadPendingDataSet("tBillingApprove", 0), "tBillingApprove", "pending")
            Else
                ' The same employee can be the direct approver and a backup on different rows.
                addApprovalDataSet(approvals, approvalKeys, loadPendingDataSet(approvalType, 0), approvalType, "pending")
                ' Loading flag 0 and then flag 1 gets both lists; approvalKeys drops the second
                ' copy of any item that appears in both.
                addApprovalDataSet(approvals, approvalKeys, loadPendingDataSet(approvalType, 1), approvalType, "pending")
            End If
        End If
        ' Rejected items are keyed with status rejected, so a record present in both the pending
        ' and rejected results is listed twice, once per status.
        If status = "rejected" OrElse status = "all" Then
            addApprovalDataSet(approvals, approvalKeys, loadRejectedDataSet(approvalType), approvalType, "rejected")
        End If
        ' count is the size of the deduplicated list, not the total number of rows returned.
        data("approvals") = approvals
        data("count") = approvals.Count
    End Sub

    ''' <summary>
    ''' Returns one approval with full fields and entity detail. Status defaults to pending, and all
    ''' is refused because the row must come from exactly one list. For billingWorksheet,
    ''' approvalStage review or approval picks tBilling or tBillingApprove; a missing or unknown
    ''' stage leaves an empty type, which validateApprovalIdentity rejects as unsupported.
    ''' </summary>
    Private Sub getApprovalDetail()
        Dim approvalType As String = normalizeApprovalType(u.OverrideBlank(request.QueryString("approvalType")))
        If approvalType = "billingWorksheet" Then
            approvalType = billingEntity(u.OverrideBlank(request.QueryString("approvalStage")))
        End If
        Dim status As String = normalizeApprovalStatus(u.OverrideBlank(request.QueryString("status")), "pending")
        Dim encryptedKey As String = u.OverrideBlank(request.QueryString("approvalKey"))
        Dim approvalKey As Int64
        If status.Length = 0 OrElse status = "all" Then
            appendError("status must be pending or rejected.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return
        End If
        If Not validateApprovalIdentity(approvalType, encryptedKey, approvalKey) Then Return

        ' The lookup is chosen by status, so a key that exists only in the other list gives 404.
        Dim approvalRow As DataRow = If(status = "pending",
                                        getPendingRow(approvalType, approvalKey),
                                        getRejectedRow(approvalType, approvalKey))
        If approvalRow Is Nothing Then
            appendError("The approval was not found for this user and status.", "", 0, StatusCodes.NOT_FOUND)
            setupResponse(context, StatusCodes.NOT_FOUND)
            Return
        End If
        data("approval") = buildApprovalResponse(approvalType, approvalRow, True, status)
    End Sub

    ''' <summary>
    ''' Breaks one Revenue Forecast row into its detail items for one period and measure. The steps
    ''' run in order: decrypt both keys, validate period and measure, and confirm the forecast is
    ''' pending for this user. Next, load the forecast through APIEntityDetailService with field
    ''' security and find the row whose decrypted forecastDetailKey matches. Detail items are
    ''' fetched from the Forecast module only when the row has a non-zero amount. The result is a
    ''' header with columns, the details trimmed to those columns, and rounded totals.
    ''' </summary>
    Private Sub getRevenueForecastBreakdown()
        Dim encryptedApprovalKey As String = u.OverrideBlank(request.QueryString("approvalKey")).Trim()
        Dim encryptedDetailKey As String = u.OverrideBlank(request.QueryString("forecastDetailKey")).Trim()
        Dim approvalKey As Int64
        Dim forecastDetailKey As Int64
        Dim period As String = normalizeRevenueForecastPeriod(u.OverrideBlank(request.QueryString("period")))
        Dim measure As String = normalizeRevenueForecastMeasure(u.OverrideBlank(request.QueryString("measure")))

        ' The forecast key goes through validateApprovalIdentity with a fixed tForecast type, so
        ' it reports approvalKey errors. The detail key uses validateEncryptedKey, which puts its
        ' own parameter name in the error text.
        If Not validateApprovalIdentity("tForecast", encryptedApprovalKey, approvalKey) Then Return
        If Not validateEncryptedKey("forecastDetailKey", encryptedDetailKey, forecastDetailKey) Then Return
        If period.Length = 0 Then
            appendError("period must be prior, month1 through month12, or nextYear. total is not supported.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return
        End If
        If measure.Length = 0 Then
            appendError("measure must be gross, net, or profit.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return
        End If
        ' Breakdowns are served only for forecasts found by getPendingRow for this user; this
        ' check runs before the heavier entity load.
        If getPendingRow("tForecast", approvalKey) Is Nothing Then
            appendError("The Revenue Forecast approval was not found or is no longer assigned to this user.", "", 0, StatusCodes.NOT_FOUND)
            setupResponse(context, StatusCodes.NOT_FOUND)
            Return
        End If

        ' Uses the ApprovalDetail surface, the same one buildEntityDetail uses. The Select maps
        ' AccessDenied to 403, Failed to 500, and any other non-Allowed status to 404.
        Dim detailResult As APIEntityDetailResult = New APIEntityDetailService(companyKey, userKey).Load("tForecast", approvalKey, APIFieldSecuritySurface.ApprovalDetail)
        Select Case detailResult.Status
            Case APIEntityDetailStatus.AccessDenied
                appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                setupResponse(context, StatusCodes.FORBIDDEN)
                Return
            Case APIEntityDetailStatus.Allowed
                ' Continue.
            Case APIEntityDetailStatus.Failed
                appendError("Revenue Forecast detail could not be loaded.", "", 0, StatusCodes.INTERNAL_SERVER_ERROR)
                setupResponse(context, StatusCodes.INTERNAL_SERVER_ERROR)
                Return
            Case Else
                appendError("The Revenue Forecast was not found.", "", 0, StatusCodes.NOT_FOUND)
                setupResponse(context, StatusCodes.NOT_FOUND)
                Return
        End Select

        ' The row is searched inside the loaded forecast record, so a detail key that belongs to a
        ' different forecast is not found and gives 404.
        Dim row As ASObject = findRevenueForecastRow(detailResult.Record, forecastDetailKey)
        If row Is Nothing Then
            appendError("forecastDetailKey was not found in the specified Revenue Forecast.", "", 0, StatusCodes.NOT_FOUND)
            setupResponse(context, StatusCodes.NOT_FOUND)
            Return
        End If

        Dim header As ASObject = buildRevenueForecastBreakdownHeader(detailResult.Record, row,
                                                                      encryptedApprovalKey,
                                                                      encryptedDetailKey, period,
                                                                      measure)
        ' Columns depend on the row's variant (estimate, invoice, opportunity or generic) and are
        ' also used to trim each detail item.
        Dim columns As ArrayList = revenueForecastBreakdownColumns(Convert.ToString(header("variant")))
        header("columns") = columns
        Dim rowDetailTotal As Decimal = objectDecimal(header("amount"))
        Dim rowHomeCurrencyTotal As Decimal = objectDecimal(header("homeCurrencyAmount"))
        Dim details As ArrayList = New ArrayList()
        ' When both the project-currency and the home-currency amounts for the period are zero,
        ' the remote call is skipped. details then stays empty, giving count 0 and zero totals.
        If rowDetailTotal <> 0D OrElse rowHomeCurrencyTotal <> 0D Then
            Dim remoteRequest As New RemoteObjectRequest(companyKey, userKey)
            remoteRequest.addParam("ForecastDetailKey", forecastDetailKey)
            ' Month is the period with its first letter capitalized, so month3 becomes Month3 and
            ' nextYear becomes NextYear. GrossAndOrNet is 0, 1 or 2 for gross, net or profit.
            remoteRequest.addParam("Month", databaseRevenueForecastPeriod(period))
            remoteRequest.addParam("GrossAndOrNet", revenueForecastMeasureValue(measure))
            Dim detailResponse As ASObject = New WJAPP.Modules.GL.Forecast().getDetailItemData(remoteRequest)
            ' A Nothing response, an errors entry or a missing data key all count as failure and
            ' produce 500.
            If detailResponse Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(detailResponse) OrElse Not CType(detailResponse, Hashtable).ContainsKey("data") Then
                appendError("Revenue Forecast breakdown could not be loaded.", "", 0, StatusCodes.INTERNAL_SERVER_ERROR)
                setupResponse(context, StatusCodes.INTERNAL_SERVER_ERROR)
                Return
            End If
            details = projectRevenueForecastDetails(TryCast(detailResponse("data"), ASObject), columns)
        End If
        ' Totals are summed from the projected items, not copied from the header amounts. They are
        ' rounded to two places away from zero, so 10.005 becomes 10.01 rather than the
        ' banker's-rounding 10.00.
        Dim detailTotal As Decimal = 0D
        Dim homeCurrencyTotal As Decimal = 0D
        For Each detail As ASObject In details
            detailTotal += objectDecimal(detail("total"))
            homeCurrencyTotal += objectDecimal(detail("homeCurrencyTotal"))
        Next
        Dim totals As ASObject = New ASObject()
        totals("detailTotal") = Math.Round(detailTotal, 2, MidpointRounding.AwayFromZero)
        totals("homeCurrencyTotal") = Math.Round(homeCurrencyTotal, 2, MidpointRounding.AwayFromZero)
        header("details") = details
        header("count") = details.Count
        header("totals") = totals
        data("revenueForecastBreakdown") = header
    End Sub

    ''' <summary>
    ''' Decrypts an opaque key into a positive Int64. It writes a 400 response and returns False
    ''' when the value is empty, cannot be decrypted or parsed, or is zero or negative.
    ''' parameterName only shapes the error text; key is meaningful only when True is returned.
    ''' </summary>
    Private Function validateEncryptedKey(ByVal parameterName As String,
                                          ByVal encryptedKey As String,
                                          ByRef key As Int64) As Boolean
        If encryptedKey.Length = 0 Then
            appendError(parameterName & " is required.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return False
        End If
        Try
            key = Convert.ToInt64(Decrypt(encryptedKey))
        Catch
            appendError(parameterName & " is invalid.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return False
        End Try
        If key <= 0 Then
            appendError(parameterName & " is invalid.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Accepts prior, month1 to month12 and nextYear in any case and returns the canonical
    ''' spelling: MONTH3 becomes month3 and NEXTYEAR becomes nextYear. Anything else, including
    ''' total and month13, returns an empty string, which the caller turns into 400. The exact
    ''' spelling matters because the period is used as a series key and, capitalized, as the Month
    ''' parameter.
    ''' </summary>
    Public Shared Function normalizeRevenueForecastPeriod(ByVal value As String) As String
        Dim normalized As String = value.Trim().ToLowerInvariant()
        Select Case normalized
            Case "prior" : Return "prior"
            Case "month1", "month2", "month3", "month4", "month5", "month6",
                 "month7", "month8", "month9", "month10", "month11", "month12"
                Return value.Trim().ToLowerInvariant()
            Case "nextyear" : Return "nextYear"
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Accepts gross, net or profit in any case and returns the value trimmed and lowercased;
    ''' titleCase later capitalizes it to build series names such as projectCurrencyNet.
    ''' </summary>
    Public Shared Function normalizeRevenueForecastMeasure(ByVal value As String) As String
        Dim normalized As String = value.Trim().ToLowerInvariant()
        If normalized = "gross" OrElse normalized = "net" OrElse normalized = "profit" Then
            Return value.Trim().ToLowerInvariant()
        End If
        Return String.Empty
    End Function

    ''' <summary>
    ''' Capitalizes only the first character, so prior becomes Prior and month12 becomes Month12. An
    ''' empty string would fail at period(0), so only validated periods may be passed.
    ''' </summary>
    Public Shared Function databaseRevenueForecastPeriod(ByVal period As String) As String
        Return Char.ToUpperInvariant(period(0)) & period.Substring(1)
    End Function

    ''' <summary>
    ''' Any unrecognized measure falls to 0, the same value as gross, so the measure has to be
    ''' validated before this call.
    ''' </summary>
    Public Shared Function revenueForecastMeasureValue(ByVal measure As String) As Integer
        Select Case measure
            Case "net" : Return 1
            Case "profit" : Return 2
            Case Else : Return 0
        End Select
    End Function

    ''' <summary>
    ''' Walks record.groups and then each group's rows, and returns the first row whose
    ''' forecastDetailKey decrypts to the requested key. Missing or wrongly typed levels are skipped
    ''' rather than raising an error. A row key that cannot be decrypted or parsed is ignored by the
    ''' empty Catch, so one bad row does not stop the search. Returns Nothing when no row matches.
    ''' </summary>
    Private Function findRevenueForecastRow(ByVal record As ASObject, ByVal forecastDetailKey As Int64) As ASObject
        If record Is Nothing OrElse Not CType(record, Hashtable).ContainsKey("groups") Then Return Nothing
        Dim groups As IList = TryCast(record("groups"), IList)
        If groups Is Nothing Then Return Nothing
        For Each groupValue As Object In groups
            Dim group As ASObject = TryCast(groupValue, ASObject)
            If group Is Nothing OrElse Not CType(group, Hashtable).ContainsKey("rows") Then Continue For
            Dim rows As IList = TryCast(group("rows"), IList)
            If rows Is Nothing Then Continue For
            For Each rowValue As Object In rows
                Dim row As ASObject = TryCast(rowValue, ASObject)
                If row Is Nothing OrElse Not CType(row, Hashtable).ContainsKey("forecastDetailKey") Then Continue For
                Try
                    If Convert.ToInt64(APIBase.Decrypt(Convert.ToString(row("forecastDetailKey")))) = forecastDetailKey Then Return row
                Catch
                End Try
            Next
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds the breakdown header from the forecast record and the matched row. The measure
    ''' chooses the series names and the period picks the entry: measure profit with period month3
    ''' reads values.projectCurrencyProfit(month3) and values.homeCurrencyProfit(month3).
    ''' objectValue tolerates Nothing at each step, so a missing series gives amount 0. currencyID
    ''' and exchangeRate are both null when the row's currencyID is blank.
    ''' </summary>
    Private Function buildRevenueForecastBreakdownHeader(ByVal record As ASObject, ByVal row As ASObject, ByVal encryptedApprovalKey As String, ByVal encryptedDetailKey As String, ByVal period As String, ByVal measure As String) As ASObject
        Dim response As New ASObject
        Dim header As ASObject = TryCast(objectValue(record, "header"), ASObject)
        Dim values As ASObject = TryCast(objectValue(row, "values"), ASObject)
        Dim projectSeries As ASObject = TryCast(objectValue(values, "projectCurrency" & titleCase(measure)), ASObject)
        Dim homeCurrencySeries As ASObject = TryCast(objectValue(values, "homeCurrency" & titleCase(measure)), ASObject)
        Dim rowCurrencyId As String = nullableObjectText(objectValue(row, "currencyID"))
        response("approvalKey") = encryptedApprovalKey
        response("forecastDetailKey") = encryptedDetailKey
        response("period") = period
        response("periodLabel") = revenueForecastPeriodLabel(header, period)
        response("measure") = measure
        response("variant") = revenueForecastVariant(row)
        response("forecastName") = nullableObjectText(objectValue(header, "forecastName"))
        response("entityName") = nullableObjectText(objectValue(row, "entityName"))
        response("probability") = objectInteger(objectValue(row, "probability"))
        response("currencyID") = If(String.IsNullOrWhiteSpace(rowCurrencyId), Nothing, rowCurrencyId)
        response("homeCurrencyID") = nullableObjectText(objectValue(record, "homeCurrencyID"))
        response("exchangeRate") = If(String.IsNullOrWhiteSpace(rowCurrencyId), Nothing, nullableObjectDecimal(objectValue(row, "exchangeRate")))
        response("amount") = seriesAmount(projectSeries, period)
        response("homeCurrencyAmount") = seriesAmount(homeCurrencySeries, period)
        Return response
    End Function

    ''' <summary>
    ''' Returns Nothing for a Nothing source or a missing key instead of throwing, which lets nested
    ''' lookups chain through absent levels.
    ''' </summary>
    Private Shared Function objectValue(ByVal source As ASObject, ByVal name As String) As Object
        If source Is Nothing OrElse Not CType(source, Hashtable).ContainsKey(name) Then Return Nothing
        Return source(name)
    End Function

    ''' <summary>
    ''' Uppercases the first character only, so gross becomes Gross; the value must be non-empty.
    ''' </summary>
    Private Shared Function titleCase(ByVal value As String) As String
        Return Char.ToUpperInvariant(value(0)) & value.Substring(1)
    End Function

    Private Shared Function seriesAmount(ByVal series As ASObject, ByVal period As String) As Decimal
        Return objectDecimal(objectValue(series, period))
    End Function

    ''' <summary>
    ''' Converts any value to Decimal through invariant-culture text with NumberStyles.Any. Nothing,
    ''' DBNull and unparsable text all give 0, because a failed TryParse leaves amount at zero.
    ''' </summary>
    Private Shared Function objectDecimal(ByVal value As Object) As Decimal
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0D
        Dim amount As Decimal
        Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, amount)
        Return amount
    End Function

    ''' <summary>
    ''' Like objectDecimal, but keeps absence visible: Nothing, DBNull or empty text give Nothing,
    ''' so the field shows null rather than 0.
    ''' </summary>
    Private Shared Function nullableObjectDecimal(ByVal value As Object) As Object
        If value Is Nothing OrElse Convert.IsDBNull(value) OrElse Convert.ToString(value).Length = 0 Then Return Nothing
        Return objectDecimal(value)
    End Function

    ''' <summary>
    ''' Parses through Decimal so that values such as 50.0 are accepted, then Convert.ToInt32 rounds
    ''' half to even: 2.5 gives 2 and 3.5 gives 4. Unparsable input gives 0, and a value outside the
    ''' Int32 range throws OverflowException.
    ''' </summary>
    Private Shared Function objectInteger(ByVal value As Object) As Integer
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return 0
        Dim amount As Decimal
        If Not Decimal.TryParse(Convert.ToString(value, CultureInfo.InvariantCulture), NumberStyles.Any, CultureInfo.InvariantCulture, amount) Then Return 0
        Return Convert.ToInt32(amount)
    End Function

    ''' <summary>
    ''' Nothing, DBNull or empty text give Nothing; any other value goes through objectInteger,
    ''' including its rounding.
    ''' </summary>
    Private Shared Function nullableInteger(ByVal value As Object) As Object
        If value Is Nothing OrElse Convert.IsDBNull(value) OrElse Convert.ToString(value).Length = 0 Then Return Nothing
        Return objectInteger(value)
    End Function

    ''' <summary>
    ''' Empty text is treated like a missing value and becomes Nothing, so blank fields serialize as
    ''' null.
    ''' </summary>
    Private Shared Function nullableObjectText(ByVal value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return Nothing
        Dim textValue As String = Convert.ToString(value, CultureInfo.InvariantCulture)
        Return If(textValue.Length = 0, Nothing, textValue)
    End Function

    ''' <summary>
    ''' Reads fromEstimate and entity from the forecast row, with missing values becoming 0 and
    ''' Nothing, and defers to the public overload.
    ''' </summary>
    Private Shared Function revenueForecastVariant(ByVal row As ASObject) As String
        Return revenueForecastVariant(objectInteger(objectValue(row, "fromEstimate")), nullableObjectText(objectValue(row, "entity")))
    End Function

    ''' <summary>
    ''' fromEstimate 1 takes priority over entity. Otherwise tInvoice maps to invoice, tLead to
    ''' opportunity, and anything else, including Nothing, to generic. For example, fromEstimate 0
    ''' with entity tLead gives opportunity.
    ''' </summary>
    Public Shared Function revenueForecastVariant(ByVal fromEstimate As Integer, ByVal entity As String) As String
        If fromEstimate = 1 Then Return "estimate"
        Select Case entity
            Case "tInvoice" : Return "invoice"
            Case "tLead" : Return "opportunity"
            Case Else : Return "generic"
        End Select
    End Function

    ''' <summary>
    ''' Column definitions per variant, in display order. Each id must match a key built in
    ''' projectRevenueForecastDetails, because detail items are trimmed to these ids. Every variant
    ''' includes total and homeCurrencyTotal, which getRevenueForecastBreakdown sums. The invoice
    ''' variant labels startDate as Posting Date while it still reads the StartDate column.
    ''' </summary>
    Public Shared Function revenueForecastBreakdownColumns(ByVal variantName As String) As ArrayList
        Dim result As New ArrayList
        Select Case variantName
            Case "estimate"
                addRevenueForecastBreakdownColumn(result, "startDate", "Start Date", "date")
                addRevenueForecastBreakdownColumn(result, "endDate", "End Date", "date")
                addRevenueForecastBreakdownColumn(result, "total", "Month Total", "currency")
                addRevenueForecastBreakdownColumn(result, "homeCurrencyTotal", "Month Total (HC)", "currency")
                addRevenueForecastBreakdownColumn(result, "account", "Account", "text")
                addRevenueForecastBreakdownColumn(result, "service", "Service", "text")
                addRevenueForecastBreakdownColumn(result, "item", "Item", "text")
                addRevenueForecastBreakdownColumn(result, "person", "Person", "text")
                addRevenueForecastBreakdownColumn(result, "office", "Office", "text")
                addRevenueForecastBreakdownColumn(result, "department", "Dept", "text")
                addRevenueForecastBreakdownColumn(result, "class", "Class", "text")
                addRevenueForecastBreakdownColumn(result, "task", "Task", "text")
                addRevenueForecastBreakdownColumn(result, "segment", "Segment", "text")
                addRevenueForecastBreakdownColumn(result, "estimate", "Estimate", "text")
                addRevenueForecastBreakdownColumn(result, "estimateNumber", "Estimate #", "text")
            Case "invoice"
                addRevenueForecastBreakdownColumn(result, "invoiceNumber", "Invoice #", "text")
                addRevenueForecastBreakdownColumn(result, "account", "Account", "text")
                addRevenueForecastBreakdownColumn(result, "startDate", "Posting Date", "date")
                addRevenueForecastBreakdownColumn(result, "total", "Total Amount", "currency")
                addRevenueForecastBreakdownColumn(result, "homeCurrencyTotal", "Total Amount (HC)", "currency")
                addRevenueForecastBreakdownColumn(result, "subject", "Subject", "text")
                addRevenueForecastBreakdownColumn(result, "project", "Project", "text")
                addRevenueForecastBreakdownColumn(result, "task", "Task", "text")
                addRevenueForecastBreakdownColumn(result, "service", "Service", "text")
                addRevenueForecastBreakdownColumn(result, "item", "Item", "text")
                addRevenueForecastBreakdownColumn(result, "person", "Person", "text")
                addRevenueForecastBreakdownColumn(result, "office", "Office", "text")
                addRevenueForecastBreakdownColumn(result, "department", "Dept", "text")
                addRevenueForecastBreakdownColumn(result, "class", "Class", "text")
                addRevenueForecastBreakdownColumn(result, "segment", "Segment", "text")
            Case "opportunity"
                addRevenueForecastBreakdownColumn(result, "account", "Account", "text")
                addRevenueForecastBreakdownColumn(result, "startDate", "Start Date", "date")
                addRevenueForecastBreakdownColumn(result, "endDate", "End Date", "date")
                addRevenueForecastBreakdownColumn(result, "total", "Total", "currency")
                addRevenueForecastBreakdownColumn(result, "homeCurrencyTotal", "Total (HC)", "currency")
                addRevenueForecastBreakdownColumn(result, "type", "Type", "text")
                addRevenueForecastBreakdownColumn(result, "office", "Office", "text")
                addRevenueForecastBreakdownColumn(result, "department", "Dept", "text")
                addRevenueForecastBreakdownColumn(result, "class", "Class", "text")
            Case Else
                addRevenueForecastBreakdownColumn(result, "account", "Account", "text")
                addRevenueForecastBreakdownColumn(result, "startDate", "Start Date", "date")
                addRevenueForecastBreakdownColumn(result, "months", "Months", "number")
                addRevenueForecastBreakdownColumn(result, "total", "Total Amount", "currency")
                addRevenueForecastBreakdownColumn(result, "homeCurrencyTotal", "Total Amount (HC)", "currency")
                addRevenueForecastBreakdownColumn(result, "service", "Service", "text")
                addRevenueForecastBreakdownColumn(result, "item", "Item", "text")
                addRevenueForecastBreakdownColumn(result, "office", "Office", "text")
                addRevenueForecastBreakdownColumn(result, "department", "Dept", "text")
                addRevenueForecastBreakdownColumn(result, "class", "Class", "text")
        End Select
        Return result
    End Function

    ''' <summary>
    ''' Appends one descriptor with id, label and a type of date, currency, text or number.
    ''' </summary>
    Private Shared Sub addRevenueForecastBreakdownColumn(ByVal columns As ArrayList, ByVal id As String, ByVal label As String, ByVal valueType As String)
        Dim column As New ASObject
        column("id") = id
        column("label") = label
        column("type") = valueType
        columns.Add(column)
    End Sub

    ''' <summary>
    ''' Turns a period into a display label. prior and nextYear have fixed labels. monthN is counted
    ''' from the forecast's startMonth and startYear: startMonth 11 with month3 adds two months,
    ''' giving January of the following year, formatted as full month name and year in the current
    ''' culture. If the start fields are out of range or the text after the five letters of month is
    ''' not a number, the raw period is returned.
    ''' </summary>
    Private Shared Function revenueForecastPeriodLabel(ByVal header As ASObject, ByVal period As String) As String
        If period = "prior" Then Return "Prior"
        If period = "nextYear" Then Return "Next 12"
        Dim startMonth As Integer = objectInteger(objectValue(header, "startMonth"))
        Dim startYear As Integer = objectInteger(objectValue(header, "startYear"))
        Dim offset As Integer
        If startMonth < 1 OrElse startMonth > 12 OrElse startYear <= 0 OrElse
           Not Integer.TryParse(period.Substring(5), offset) Then Return period
        Dim targetMonth As Date = New Date(startYear, startMonth, 1)
        targetMonth = targetMonth.AddMonths(offset - 1)
        Return targetMonth.ToString("MMMM yyyy", CultureInfo.CurrentCulture)
    End Function

    ''' <summary>
    ''' Turns each forecastDetailItem DataRow into a projection of every known field, then copies
    ''' only the keys named in columns, so each item carries exactly its variant's fields. A missing
    ''' source, a missing key or a payload that is not a DataTable gives an empty list. Column
    ''' entries without an id, or with an id not in the projection, are skipped.
    ''' </summary>
    Private Function projectRevenueForecastDetails(ByVal source As ASObject, ByVal columns As IList) As ArrayList
        Dim result As New ArrayList
        If source Is Nothing OrElse Not CType(source, Hashtable).ContainsKey("forecastDetailItem") Then Return result
        Dim table As DataTable = TryCast(source("forecastDetailItem"), DataTable)
        If table Is Nothing Then Return result
        For Each detailRow As DataRow In table.Rows
            Dim projection As New ASObject
            projection("startDate") = optionalUtcDate(getColumnValue(detailRow, "StartDate"))
            projection("endDate") = optionalUtcDate(getColumnValue(detailRow, "EndDate"))
            projection("months") = nullableInteger(getColumnValue(detailRow, "Months"))
            ' Amounts default to 0 when the column is missing or null, unlike the text fields,
            ' which become null.
            projection("total") = objectDecimal(getColumnValue(detailRow, "MonthTotalP", 0D))
            projection("homeCurrencyTotal") = objectDecimal(getColumnValue(detailRow, "HMonthTotalP", 0D))
            projection("account") = nullableObjectText(getColumnValue(detailRow, "AccountFullName"))
            projection("service") = nullableObjectText(getColumnValue(detailRow, "ServiceFullDescription"))
            projection("item") = nullableObjectText(getColumnValue(detailRow, "ItemFullName"))
            projection("person") = nullableObjectText(getColumnValue(detailRow, "UserName"))
            projection("office") = nullableObjectText(getColumnValue(detailRow, "OfficeFullName"))
            projection("department") = nullableObjectText(getColumnValue(detailRow, "DepartmentName"))
            projection("class") = nullableObjectText(getColumnValue(detailRow, "ClassFullName"))
            projection("task") = nullableObjectText(getColumnValue(detailRow, "TaskFullName"))
            projection("segment") = nullableObjectText(getColumnValue(detailRow, "SegmentName"))
            projection("estimate") = nullableObjectText(getColumnValue(detailRow, "EstimateName"))
            projection("estimateNumber") = nullableObjectText(getColumnValue(detailRow, "EstimateNumber"))
            projection("invoiceNumber") = nullableObjectText(getColumnValue(detailRow, "InvoiceNumber"))
            projection("subject") = nullableObjectText(getColumnValue(detailRow, "LineSubject"))
            projection("project") = nullableObjectText(getColumnValue(detailRow, "ProjectFullName"))
            projection("type") = nullableObjectText(getColumnValue(detailRow, "LeadEntity"))
            Dim projected As New ASObject
            For Each columnValue As Object In columns
                Dim column As ASObject = TryCast(columnValue, ASObject)
                If column Is Nothing OrElse Not CType(column, Hashtable).ContainsKey("id") Then Continue For
                Dim key As String = Convert.ToString(column("id"))
                If CType(projection, Hashtable).ContainsKey(key) Then projected(key) = projection(key)
            Next
            result.Add(projected)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Approves or rejects a pending item. The action is validated per type first: deliverable
    ''' reviews accept approve, approveWithChanges and resubmit, with reject treated as resubmit;
    ''' every other type accepts only approve or reject. Next come the key, the comment policy and
    ''' the pending-row check. An optional reject reason for project requests is then verified
    ''' against the company. Finally executeSharedAction runs the module call.
    ''' </summary>
    Private Sub processApprovalAction()
        Dim body = getSingleBodyItem()
        If body Is Nothing Then Return

        Dim approvalType As String = normalizeApprovalType(u.OverrideBlank(body("approvalType")))
        If approvalType = "billingWorksheet" Then
            approvalType = billingEntity(u.OverrideBlank(body("approvalStage")))
        End If
        Dim encryptedKey As String = u.OverrideBlank(body("approvalKey"))
        Dim action As String = u.OverrideBlank(body("action")).Trim().ToLowerInvariant()
        ' The comment is cut to the maximum length with Left rather than refused, and is not
        ' trimmed; validateCommentPolicy trims only for its required-comment check.
        Dim comment As String = Left(u.OverrideBlank(body("comment")), approvalCommentMaximumLength)
        ' Actions are compared lowercased; approvewithchanges is rewritten to approveWithChanges,
        ' the key that BuildActionPoliciesForContract and executeSharedAction use.
        If approvalType = "tReviewDeliverable" Then
            Select Case action
                Case "approve"
                Case "approvewithchanges"
                    action = "approveWithChanges"
                Case "resubmit", "reject"
                    action = "resubmit"
                Case Else
                    appendError("action must be approve, approveWithChanges, or resubmit.", "", 0, StatusCodes.BAD_REQUEST)
                    setupResponse(context, StatusCodes.BAD_REQUEST)
                    Return
            End Select
        Else
            If action <> "approve" AndAlso action <> "reject" Then
                appendError("action must be approve or reject.", "", 0, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Return
            End If
        End If

        Dim approvalKey As Int64
        If Not validateApprovalIdentity(approvalType, encryptedKey, approvalKey) Then Return
        ' The policy is checked before the pending-row query, so a disabled action, such as any
        ' tForecast action or a reject at the tBilling review stage, fails with 400 without
        ' touching the approval.
        If Not validateCommentPolicy(approvalType, action, comment) Then Return

        Dim approvalRow As DataRow = getPendingRow(approvalType, approvalKey)
        If approvalRow Is Nothing Then
            appendError("The approval was not found or is no longer assigned to this user.", "", 0, StatusCodes.NOT_FOUND)
            setupResponse(context, StatusCodes.NOT_FOUND)
            Return
        End If
        ' Optional reason key. An absent or blank value leaves 0, which skips both checks below; a
        ' value that will not decrypt to an Int64 gives 400.
        Dim requestRejectReasonKey As Int64 = 0
        If CType(body, Hashtable).ContainsKey("requestRejectReasonKey") AndAlso
           u.OverrideBlank(body("requestRejectReasonKey")).Length > 0 Then
            Try
                requestRejectReasonKey = Convert.ToInt64(Decrypt(u.OverrideBlank(body("requestRejectReasonKey"))))
            Catch
                appendError("requestRejectReasonKey is invalid.", "", 0, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Return
            End Try
        End If
        ' Reason keys are accepted only for tRequest; for other types a supplied key is refused
        ' rather than ignored.
        If requestRejectReasonKey > 0 AndAlso approvalType <> "tRequest" Then
            appendError("requestRejectReasonKey is only valid for projectRequest approvals.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return
        End If
        ' The reason must exist under the current company. When the query returns Nothing or
        ' DBNull, the request fails with 400.
        If requestRejectReasonKey > 0 Then
            d.RemoveParameters()
            d.AddParameter("@RequestRejectReasonKey", requestRejectReasonKey)
            d.AddParameter("@CompanyKey", companyKey)
            Dim validReasonKey As Object = d.ExecScalar(CommandType.Text,
                "SELECT TOP 1 RequestRejectReasonKey FROM tRequestRejectReason (NOLOCK)" &
                " WHERE RequestRejectReasonKey=@RequestRejectReasonKey AND CompanyKey=@CompanyKey")
            If validReasonKey Is Nothing OrElse Convert.IsDBNull(validReasonKey) Then
                appendError("requestRejectReasonKey was not found for this company.", "", 0, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Return
            End If
        End If

        ' Failures come back inside result: errors map to 400 and accessDenied maps to 403, as in
        ' submitRejectedApproval.
        Dim result As ASObject = executeSharedAction(approvalType, approvalKey, action, comment, approvalRow, requestRejectReasonKey)
        If RemoteObjectRequest.responseErrorsExist(result) Then
            appendError(RemoteObjectRequest.getResponseErrorMessage(result), "", 0)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return
        End If
        If u.OverrideBlank(result("accessDenied"), False) Then
            appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
            setupResponse(context, StatusCodes.FORBIDDEN)
            Return
        End If

        ' approvalStage is echoed for billing worksheets because publicApprovalType maps both
        ' billing entities to the same billingWorksheet name.
        Dim response As New ASObject
        response("approvalType") = publicApprovalType(approvalType)
        response("approvalKey") = encryptedKey
        If approvalType = "tBilling" OrElse approvalType = "tBillingApprove" Then
            response("approvalStage") = If(approvalType = "tBilling", "review", "approval")
        End If
        response("action") = action
        response("comment") = comment
        success.Add(response)
    End Sub

    ''' <summary>
    ''' Routes an approve or reject to the owning module using that module's parameter names.
    ''' statusValue, 4 for approve and 3 otherwise, is used only by the timesheet case; the other
    ''' cases pick an approve or reject method instead. Unknown types, and project requests that
    ''' cannot be loaded, return an ASObject with an errors array instead of throwing.
    ''' </summary>
    Private Function executeSharedAction(ByVal entity As String, ByVal approvalKey As Int64, ByVal action As String, ByVal comment As String, ByVal row As DataRow, Optional ByVal requestRejectReasonKey As Int64 = 0) As ASObject
        Dim remoteRequest As New RemoteObjectRequest(companyKey, userKey)
        Dim statusValue As Integer = If(action = "approve", 4, 3)

        Select Case entity
            Case "tTimeSheet"
                remoteRequest.addParam("timesheetKey", approvalKey)
                remoteRequest.addParam("comments", comment)
                remoteRequest.addParam("ApproverKey", userKey)
                remoteRequest.addParam("status", statusValue)
                remoteRequest.addParam("doProjectRollup", 0)
                Return New WJAPP.Framework.CommonObjects.Time().changeTimesheetStatus(remoteRequest)
            Case "tExpenseEnvelope"
                ' The envelope DataRow is forwarded whole, with key and comment overwritten, to
                ' approve or reject.
                Dim expense As ASObject = rowToASObject(row)
                expense("ExpenseEnvelopeKey") = approvalKey
                expense("ApprovalComments") = comment
                remoteRequest.addParam("data", expense)
                Dim report As New WJAPP.Modules.User.ExpenseReport()
                Return If(action = "approve", report.approve(remoteRequest), report.reject(remoteRequest))
            Case "tEstimate"
                remoteRequest.addParam("EstimateKey", approvalKey)
                remoteRequest.addParam("ApprovalComments", comment)
                remoteRequest.addParam("UserKey", userKey)
                Dim estimateService As New WJAPP.Modules.Projects.Estimate()
                Return If(action = "approve", estimateService.approve(remoteRequest), estimateService.reject(remoteRequest))
            Case "tVoucher"
                Dim voucher As ASObject = rowToASObject(row)
                voucher("VoucherKey") = approvalKey
                voucher("ApprovalComments") = comment
                voucher("Action") = action
                remoteRequest.addParam("Voucher", voucher)
                remoteRequest.addParam("VoucherKey", approvalKey)
                remoteRequest.addParam("ApprovalComments", comment)
                remoteRequest.addParam("UserKey", userKey)
                Dim v As New WJAPP.Modules.Purchasing.Voucher()
                Return If(action = "approve", v.approve(remoteRequest), v.reject(remoteRequest))
            Case "tInvoice"
                remoteRequest.addParam("InvoiceKey", approvalKey)
                remoteRequest.addParam("ApprovalComments", comment)
                remoteRequest.addParam("UserKey", userKey)
                Dim invoice As New WJAPP.Modules.Billing.ClientInvoice()
                Return If(action = "approve", invoice.approve(remoteRequest), invoice.reject(remoteRequest))
            ' All three order kinds share one parameter set. POKind 0, 1 or 2, for PO, IO or BC,
            ' selects the PurchaseOrder, InsertionOrder or BroadcastOrder module. CreatedByKey
            ' defaults to 0 when the row lacks it.
            Case "tPurchaseOrderPO", "tPurchaseOrderIO", "tPurchaseOrderBC"
                Dim kind As Integer = If(entity = "tPurchaseOrderPO", 0, If(entity = "tPurchaseOrderIO", 1, 2))
                remoteRequest.addParam("PurchaseOrderKey", approvalKey)
                remoteRequest.addParam("PurchaseOrderNumber", getColumnValue(row, "Reference"))
                remoteRequest.addParam("CreatedByKey", getColumnValue(row, "CreatedByKey", 0))
                remoteRequest.addParam("POKind", kind)
                remoteRequest.addParam("ApprovedByKey", userKey)
                remoteRequest.addParam("ApprovalComments", comment)
                remoteRequest.addParam("UserKey", userKey)
                If kind = 0 Then
                    Dim po As New WJAPP.Modules.Purchasing.PurchaseOrder()
                    Return If(action = "approve", po.approve(remoteRequest), po.reject(remoteRequest))
                ElseIf kind = 1 Then
                    Dim io As New WJAPP.Modules.Media.InsertionOrder()
                    Return If(action = "approve", io.approve(remoteRequest), io.reject(remoteRequest))
                Else
                    Dim bc As New WJAPP.Modules.Media.BroadcastOrder()
                    Return If(action = "approve", bc.approve(remoteRequest), bc.reject(remoteRequest))
                End If
            Case "tVoucherCC"
                remoteRequest.addParam("VoucherKey", approvalKey)
                remoteRequest.addParam("ApprovalComments", comment)
                Dim cc As New WJAPP.Modules.Purchasing.CreditCard()
                Return If(action = "approve", cc.approve(remoteRequest), cc.reject(remoteRequest))
            Case "tJournalEntry"
                ' Journal entries get a new ASObject holding only the key and comment, not the
                ' approval row.
                Dim entry As New ASObject
                entry("JournalEntryKey") = approvalKey
                entry("ApprovalComments") = comment
                remoteRequest.addParam("JournalEntry", entry)
                Dim je As New WJAPP.Modules.GL.JournalEntry()
                Return If(action = "approve", je.approve(remoteRequest), je.reject(remoteRequest))
            ' Billing worksheets have two stages. Rejecting at the review stage is refused here as
            ' well as by the action policy. Approve sends status 4 at the approval stage, and at
            ' review only when the user holds the billingeditinvoice right, otherwise 2. Reject
            ' sends 3. Project and campaign keys default to 0 when absent.
            Case "tBilling", "tBillingApprove"
                If entity = "tBilling" AndAlso action = "reject" Then
                    Dim rejection As New ASObject
                    rejection("errors") = New Object() {"Billing worksheets in review cannot be rejected."}
                    Return rejection
                End If
                remoteRequest.addParam("billingKey", approvalKey)
                remoteRequest.addParam("billingID", u.OverrideBlank(getColumnValue(row, "Reference")))
                remoteRequest.addParam("approvalComments", comment)
                remoteRequest.addParam("projectKey", u.OverrideBlank(getColumnValue(row, "ProjectKey", 0), 0L))
                remoteRequest.addParam("campaignKey", u.OverrideBlank(getColumnValue(row, "CampaignKey", 0), 0L))
                remoteRequest.addParam("userKey", userKey)
                If action = "reject" Then
                    remoteRequest.addParam("status", 3)
                Else
                    Dim canApproveInvoice As Boolean = entity = "tBillingApprove" OrElse (New GALTEVIO.Framework.Rights(userKey, companyKey, True)).hasRight("billingeditinvoice")
                    remoteRequest.addParam("status", If(canApproveInvoice, 4, 2))
                End If
                Dim worksheet As New WJAPP.Modules.Billing.Worksheet()
                Return worksheet.updateWorksheetStatus(remoteRequest)
            ' Deliverable reviews act on the round, with ReviewRoundKey taken from the row and 0
            ' when missing. approve and approveWithChanges share approveRound with WithChanges 0
            ' or 1, and resubmit goes to rejectRound.
            Case "tReviewDeliverable"
                remoteRequest.addParam("ReviewRoundKey", Convert.ToInt64(getColumnValue(row, "ReviewRoundKey", 0)))
                remoteRequest.addParam("Comments", comment)
                Dim reviewRound As New WJAPP.Modules.Projects.Round()
                Select Case action
                    Case "approve"
                        remoteRequest.addParam("WithChanges", 0)
                        Return reviewRound.approveRound(remoteRequest)
                    Case "approveWithChanges"
                        remoteRequest.addParam("WithChanges", 1)
                        Return reviewRound.approveRound(remoteRequest)
                    Case Else
                        Return reviewRound.rejectRound(remoteRequest)
                End Select
            ' The request record is reloaded and must carry the current company's key; a missing
            ' record or one from another company is reported as not found. The reject reason key
            ' is passed through, and is 0 when none was supplied.
            Case "tRequest"
                d.RemoveParameters()
                d.AddParameter("@RequestKey", approvalKey)
                Dim requestRow As DataRow = d.ExecuteDataRow("sptRequestGet")
                If requestRow Is Nothing OrElse Convert.ToInt64(getColumnValue(requestRow, "CompanyKey", 0)) <> companyKey Then
                    Dim missing As New ASObject
                    missing("errors") = New Object() {"The project request was not found."}
                    Return missing
                End If
                Dim requestData As ASObject = rowToASObject(requestRow)
                remoteRequest.addParam("requestData", requestData)
                remoteRequest.addParam("comments", comment)
                remoteRequest.addParam("assignedUserKey", userKey)
                remoteRequest.addParam("requestRejectReasonKey", requestRejectReasonKey)
                Dim requestProject As New WJAPP.Modules.Projects.Request()
                Return If(action = "approve",
                          requestProject.approveRequestV2(remoteRequest),
                          requestProject.rejectChangeV2(remoteRequest))
            ' Meetings are addressed by calendarKey, which receives the decrypted approval key.
            Case "submittedMeeting"
                remoteRequest.addParam("calendarKey", approvalKey)
                remoteRequest.addParam("approvalComments", comment)
                Dim meeting As New WJAPP.Modules.User.Today()
                Return If(action = "approve", meeting.approveMeeting(remoteRequest), meeting.rejectMeeting(remoteRequest))
            Case Else
                Dim unsupported As New ASObject
                unsupported("errors") = New Object() {"Unsupported approval type."}
                Return unsupported
        End Select
    End Function

    ''' <summary>
    ''' The body must hold an array of exactly one object. A missing array, an empty one or several
    ''' items give 400 and return Nothing, which callers take as already answered.
    ''' </summary>
    Private Function getSingleBodyItem() As ASObject
        If parms Is Nothing OrElse Not CType(parms, Hashtable).Contains("array") OrElse parms("array").Length <> 1 Then
            appendError("The request body must contain exactly one object.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return Nothing
        End If
        Return CType(parms("array")(0), ASObject)
    End Function

    ''' <summary>
    ''' Pending lists take the backup flag; getApprovals calls this once with 0 and once with 1.
    ''' </summary>
    Private Function loadPendingDataSet(ByVal entity As String,
                                        ByVal backupApprover As Integer) As DataSet
        Return loadApprovalDataSet("spAppApprovalGetList", entity, backupApprover)
    End Function

    ''' <summary>
    ''' Rejected lists take no backup flag, and submittedMeeting is sent to the procedure as
    ''' rejectedMeeting.
    ''' </summary>
    Private Function loadRejectedDataSet(ByVal entity As String) As DataSet
        Return loadApprovalDataSet("spAppApprovalGetRejectedList", rejectedEntity(entity))
    End Function

    Private Function loadApprovalDataSet(ByVal procedureName As String,
                                         ByVal entity As String,
                                         Optional ByVal backupApprover As Integer = -1) As DataSet
        d.AutoCloseConnection = False
        Try
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #tCustomFields1 (CustomFieldKey int null)", True)
            d.RemoveParameters()
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@Entity", u.DBValue(entity))
            If backupApprover >= 0 Then
                d.AddParameter("@BackupApprover", CLng(backupApprover))
            End If
            Return d.ExecuteDataset(procedureName)
        Finally
            d.AutoCloseConnection = True
        End Try
    End Function

    ''' <summary>
    ''' Appends response objects from every table of a result set. Empty tables and tables without
    ''' EntityKey are skipped, the entity is resolved per table, and unsupported entities are
    ''' dropped. A row is added only if entity:EntityKey:status is new to approvalKeys, for example
    ''' tTimeSheet:42:pending, so the direct and backup lists merge without duplicates.
    ''' </summary>
    Private Sub addApprovalDataSet(ByVal approvals As ArrayList,
                                   ByVal approvalKeys As HashSet(Of String),
                                   ByVal approvalData As DataSet,
                                   ByVal requestedEntity As String,
                                   ByVal status As String)
        If approvalData Is Nothing Then Return
        For Each table As DataTable In approvalData.Tables
            If table.Rows.Count = 0 OrElse Not table.Columns.Contains("EntityKey") Then Continue For
            Dim entity As String = approvalEntity(table, requestedEntity)
            If Array.IndexOf(supportedEntities, entity) < 0 Then Continue For
            For Each currentApproval As DataRow In table.Rows
                Dim uniqueApprovalKey As String =
                    entity & ":" & Convert.ToString(getColumnValue(currentApproval, "EntityKey")) & ":" & status
                If approvalKeys.Add(uniqueApprovalKey) Then
                    approvals.Add(buildApprovalResponse(entity, currentApproval, False, status))
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' An explicit requested type wins. Otherwise the first row's Entity and Type columns decide
    ''' for the whole table, case-insensitively. tPurchaseOrder splits by a Type containing
    ''' insertion or broadcast and defaults to PO. The spaced form tJournal Entry, rejectedMeeting
    ''' and projectRequest map to their internal codes, and anything else goes through
    ''' normalizeApprovalType.
    ''' </summary>
    Private Function approvalEntity(ByVal table As DataTable, ByVal requestedEntity As String) As String
        If requestedEntity.Length > 0 Then Return requestedEntity
        Dim entity As String = u.OverrideBlank(getColumnValue(table.Rows(0), "Entity"))
        Dim subType As String = u.OverrideBlank(getColumnValue(table.Rows(0), "Type")).ToLowerInvariant()
        Select Case entity.ToLowerInvariant()
            Case "tpurchaseorder"
                If subType.Contains("insertion") Then Return "tPurchaseOrderIO"
                If subType.Contains("broadcast") Then Return "tPurchaseOrderBC"
                Return "tPurchaseOrderPO"
            Case "tjournal entry"
                Return "tJournalEntry"
            Case "rejectedmeeting"
                Return "submittedMeeting"
            Case "projectrequest", "trequest"
                Return "tRequest"
            Case Else
                Return normalizeApprovalType(entity)
        End Select
    End Function

    Private Function rejectedEntity(ByVal entity As String) As String
        If entity = "submittedMeeting" Then Return "rejectedMeeting"
        Return entity
    End Function

    ''' <summary>
    ''' Both lookups construct ApprovalAssignmentService with the company and user keys; every
    ''' caller treats a Nothing row as not found for this user.
    ''' </summary>
    Private Function getPendingRow(ByVal entity As String,
                                   ByVal approvalKey As Int64) As DataRow
        Return New ApprovalAssignmentService(companyKey, userKey).GetPendingRow(entity, approvalKey)
    End Function

    Private Function getRejectedRow(ByVal entity As String,
                                    ByVal approvalKey As Int64) As DataRow
        Return New ApprovalAssignmentService(companyKey, userKey).GetRejectedRow(entity, approvalKey)
    End Function

    ''' <summary>
    ''' Checks, in order, that the type is in supportedEntities, that a key was given, that it
    ''' decrypts and parses to an Int64, and that it is positive. An empty type fails the first
    ''' check, which covers billingWorksheet without a valid stage. Each failure writes a 400 and
    ''' returns False; approvalKey is meaningful only when True is returned.
    ''' </summary>
    Private Function validateApprovalIdentity(ByVal entity As String,
                                              ByVal encryptedKey As String,
                                              ByRef approvalKey As Int64) As Boolean
        If entity.Length = 0 OrElse Array.IndexOf(supportedEntities, entity) < 0 Then
            appendError("Unsupported approvalType.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return False
        End If
        If encryptedKey.Length = 0 Then
            appendError("approvalKey is required.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return False
        End If
        Try
            approvalKey = Convert.ToInt64(Decrypt(encryptedKey))
        Catch
            appendError("approvalKey is invalid.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return False
        End Try
        If approvalKey <= 0 Then
            appendError("approvalKey is invalid.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Builds the shape shared by the listing and the detail endpoint. Most fields take the first
    ''' non-empty column from a fallback list, so that one builder serves every type; reference, for
    ''' example, tries Reference, then InvoiceNumber, then ForecastName. The key is re-encrypted
    ''' from EntityKey. includeDetails, set only by getApprovalDetail, adds the flat fields copy and
    ''' the entity detail.
    ''' </summary>
    Private Function buildApprovalResponse(ByVal entity As String,
                                           ByVal row As DataRow,
                                           ByVal includeDetails As Boolean,
                                           ByVal status As String) As ASObject
        Dim response As New ASObject
        response("approvalType") = publicApprovalType(entity)
        response("approvalKey") = Encrypt(Convert.ToString(getColumnValue(row, "EntityKey")))
        response("status") = status
        response("reference") = firstTextColumnValue(row, "Reference", "InvoiceNumber", "ForecastName")
        ' Client invoices also expose the resolved reference under invoiceNumber.
        If entity = "tInvoice" Then response("invoiceNumber") = response("reference")
        response("subject") = firstTextColumnValue(row, "Subject", "EntityFullName", "ProjectName", "Description", "ForecastName", "Reference", "InvoiceNumber")
        response("submittedBy") = firstTextColumnValue(row, "SubmittedBy", "UserName", "EmployeeName", "CreatedBy", "FirstName")
        response("submittedAt") = optionalUtcDate(firstColumnValue(row, "DateSubmitted", "DateSent", "DateAdded", "SubmitDate"))
        response("dueAt") = optionalUtcDate(firstColumnValue(row, "DueDate", "DateDue"))
        response("amount") = firstColumnValue(row, "Total", "TotalCost", "Amount", "GrossAmount", "EstimateTotal", "ToBill")
        ' A masked card number is produced only for tVoucherCC rows, and BuildApprovalSummary
        ' shows it only for rejected ones.
        response("summary") = BuildApprovalSummary(entity, row, status, maskedCreditCardNumber(entity, row))

        If entity = "tBilling" OrElse entity = "tBillingApprove" Then
            response("createdAt") = optionalUtcDate(getColumnValue(row, "DateCreated"))
            response("accountManager") = optionalText(getColumnValue(row, "AccountManager"))
        End If
        If entity = "tBilling" OrElse entity = "tBillingApprove" Then
            response("approvalStage") = If(entity = "tBilling", "review", "approval")
        End If
        ' Policies are computed per row. For rejected rows of submittable types this runs the full
        ' access check, so a listing of many rejected items performs one entity load and one
        ' rights check for each.
        Dim policies As ASObject = buildActionPolicies(entity, status, row)
        response("actions") = policies
        If includeDetails Then
            response("fields") = buildBasicApprovalFields(response)
            Dim detail As ASObject = buildEntityDetail(entity, Convert.ToInt64(getColumnValue(row, "EntityKey", 0)))
            ' entityDetail is left out, not set to null, when building it failed.
            If detail IsNot Nothing Then response("entityDetail") = detail
        End If
        Return response
    End Function

    ''' <summary>
    ''' Copies whichever of the listed keys exist, so createdAt and accountManager appear only for
    ''' billing worksheets.
    ''' </summary>
    Private Function buildBasicApprovalFields(ByVal approval As ASObject) As ASObject
        Dim fields As New ASObject
        Dim names() As String = {"approvalKey", "reference", "subject", "submittedBy", "submittedAt", "createdAt", "dueAt", "amount", "accountManager"}
        For Each name As String In names
            If CType(approval, Hashtable).ContainsKey(name) Then
                CType(fields, Hashtable)(name) = approval(name)
            End If
        Next
        Return fields
    End Function

    ''' <summary>
    ''' Exceptions from loading or serializing are logged with the type and key and turned into
    ''' Nothing, so a detail problem does not fail the whole approval response.
    ''' </summary>
    Private Function buildEntityDetail(ByVal entity As String,
                                       ByVal entityKey As Int64) As ASObject
        Try
            Dim service As New APIEntityDetailService(companyKey, userKey)
            Dim result As APIEntityDetailResult = service.Load(entity, entityKey, APIFieldSecuritySurface.ApprovalDetail)
            Return APIEntityDetailService.BuildApprovalEntityDetail(result)
        Catch ex As Exception
            u.logError("Approval entity-detail serialization failed for " & entity & " key " & entityKey & ": " & ex.ToString())
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Two gates: the field-security load must return Allowed, and then hasBusinessSubmitAccess
    ''' applies the per-type rights. Any exception is logged and counts as no permission.
    ''' </summary>
    Private Function canSubmitRejectedRecord(ByVal entity As String,
                                             ByVal entityKey As Int64,
                                             ByVal approvalRow As DataRow) As Boolean
        Try
            Dim detail As APIEntityDetailResult = New APIEntityDetailService(companyKey, userKey).Load(entity, entityKey, APIFieldSecuritySurface.ApprovalDetail)
            If detail.Status <> APIEntityDetailStatus.Allowed Then Return False
            Return hasBusinessSubmitAccess(entity, entityKey, approvalRow)
        Catch ex As Exception
            u.logError("Rejected approval submit capability failed for " & entity & " key " & entityKey & ": " & ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Per-type rights for resubmitting. Most types call checkAccess with their table name. The
    ''' three order kinds share tPurchaseOrder, and credit-card charges check tVoucher with
    ''' purch_usecreditcard. Expense envelopes also require that the envelope's UserKey is the
    ''' current user or that the user has billingeditanyone. Types outside the list return False.
    ''' </summary>
    Private Function hasBusinessSubmitAccess(ByVal entity As String,
                                             ByVal entityKey As Int64,
                                             ByVal approvalRow As DataRow) As Boolean
        Dim userRights As New Rights(userKey, companyKey, True)
        Select Case entity
            Case "tTimeSheet"
                Return userRights.checkAccess(companyKey, "tTimesheet", entityKey, "", True)
            Case "tExpenseEnvelope"
                If Not userRights.checkAccess(companyKey, "tExpenseEnvelope", entityKey, "", True) Then Return False
                Dim envelopeUserKey As Int64 = Convert.ToInt64(getColumnValue(approvalRow, "UserKey", 0))
                Return envelopeUserKey = userKey OrElse
                       userRights.hasRight("billingeditanyone")
            Case "tEstimate"
                Return userRights.checkAccess(companyKey, "tEstimate", entityKey, "", True)
            Case "tVoucher"
                Return userRights.checkAccess(companyKey, "tVoucher", entityKey, "", True)
            Case "tInvoice"
                Return userRights.checkAccess(companyKey, "tInvoice", entityKey, "", True)
            Case "tPurchaseOrderPO", "tPurchaseOrderIO", "tPurchaseOrderBC"
                Return userRights.checkAccess(companyKey, "tPurchaseOrder", entityKey, "", True)
            Case "tVoucherCC"
                Return userRights.checkAccess(companyKey, "tVoucher", entityKey, "purch_usecreditcard", True)
            Case "tJournalEntry"
                Return userRights.checkAccess(companyKey, "tJournalEntry", entityKey, "", True)
            Case Else
                Return False
        End Select
    End Function

    Private Function rowToASObject(ByVal row As DataRow) As ASObject
        Return u.getASObjectFromDataRow(row)
    End Function

    ''' <summary>
    ''' Reloads the full purchase order header by key and company for IO and BC submission. It
    ''' returns Nothing when no row comes back, which executeRejectedSubmission reports as an error.
    ''' </summary>
    Private Function loadPurchaseOrderSubmissionHeader(ByVal purchaseOrderKey As Int64) As ASObject
        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", purchaseOrderKey)
        d.AddParameter("@CompanyKey", companyKey)
        Dim purchaseOrder As DataRow = d.ExecuteDataRow("sptPurchaseOrderGet")
        If purchaseOrder Is Nothing Then Return Nothing
        Return rowToASObject(purchaseOrder)
    End Function

    ''' <summary>
    ''' Returns defaultValue when the row is Nothing, the column does not exist or the value is
    ''' DBNull, so optional columns can be read across differing result sets. For example,
    ''' getColumnValue(row, CreatedByKey, 0) gives 0 when the column is absent.
    ''' </summary>
    Private Shared Function getColumnValue(ByVal row As DataRow,
                                           ByVal columnName As String,
                                           Optional ByVal defaultValue As Object = Nothing) As Object
        If row IsNot Nothing AndAlso row.Table.Columns.Contains(columnName) AndAlso Not row.IsNull(columnName) Then
            Return row(columnName)
        End If
        Return defaultValue
    End Function

    ''' <summary>
    ''' Labels the value as UTC without converting it and formats it with the round-trip o pattern,
    ''' so the stored clock time is kept and a trailing Z is added. Nothing, DBNull and blank values
    ''' give Nothing; text that is not a date makes Convert.ToDateTime throw.
    ''' </summary>
    Private Function optionalUtcDate(ByVal value As Object) As Object
        If value Is Nothing OrElse Convert.IsDBNull(value) OrElse u.OverrideBlank(value).Length = 0 Then Return Nothing
        Return DateTime.SpecifyKind(Convert.ToDateTime(value), DateTimeKind.Utc).ToString("o", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Returns the first listed column that exists, is not DBNull and passes the u.OverrideBlank
    ''' non-empty test, or Nothing when none does. Argument order is the priority order.
    ''' </summary>
    Private Function firstColumnValue(ByVal row As DataRow,
                                      ByVal ParamArray columnNames() As String) As Object
        For Each columnName As String In columnNames
            Dim value As Object = getColumnValue(row, columnName)
            If value IsNot Nothing AndAlso u.OverrideBlank(value).Length > 0 Then Return value
        Next
        Return Nothing
    End Function

    Private Function firstTextColumnValue(ByVal row As DataRow,
                                          ByVal ParamArray columnNames() As String) As String
        Return optionalText(firstColumnValue(row, columnNames))
    End Function

    ''' <summary>
    ''' Empty strings stay empty strings; only Nothing and DBNull become Nothing.
    ''' </summary>
    Private Function optionalText(ByVal value As Object) As String
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return Nothing
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Only credit-card charges carry a number. The stored value goes through u.Decrypt and then
    ''' u.maskCCData with 4. Any exception is logged and yields Nothing, so the summary shows no
    ''' number instead of failing.
    ''' </summary>
    Private Function maskedCreditCardNumber(ByVal entity As String,
                                            ByVal row As DataRow) As String
        If entity <> "tVoucherCC" Then Return Nothing
        Dim encryptedCardNumber As String = optionalText(getColumnValue(row, "CreditCardNumber"))
        If String.IsNullOrWhiteSpace(encryptedCardNumber) Then Return Nothing
        Try
            Return u.maskCCData(u.Decrypt(encryptedCardNumber), 4)
        Catch ex As Exception
            u.logError("Approval credit-card masking failed: " & ex.ToString())
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds the per-type summary block. Each addSummary call writes its key even when the column
    ''' is missing, leaving null, so for a given type and status the key set is fixed apart from
    ''' projectKey. Some fields appear only for pending or only for rejected items, and the status
    ''' comparison ignores case. Unknown entities get an empty summary.
    ''' </summary>
    Public Shared Function BuildApprovalSummary(ByVal entity As String, ByVal row As DataRow, ByVal status As String, Optional ByVal maskedCardNumber As String = Nothing) As ASObject
        Dim summary As New ASObject
        Dim rejected As Boolean = String.Equals(status, "rejected", StringComparison.OrdinalIgnoreCase)
        Select Case entity
            Case "tTimeSheet"
                addSummaryText(summary, "name", row, "Reference")
                addSummaryDate(summary, "startDate", row, "StartDate")
                addSummaryDate(summary, "endDate", row, "EndDate")
                addSummaryValue(summary, "totalHours", row, "TotalHours")
                addSummaryValue(summary, "totalPauseHours", row, "TotalPauseHours")
                If Not rejected Then
                    addSummaryValue(summary, "totalBillableHours", row, "TotalBillableHours")
                    addSummaryValue(summary, "totalNonBillableHours", row, "TotalNonBillableHours")
                End If
                addStatusComment(summary, row, rejected)
            Case "tExpenseEnvelope"
                addSummaryText(summary, "name", row, "UserName")
                addSummaryText(summary, "email", row, "NotifyEmail", "Email")
                addSummaryText(summary, "number", row, "Reference")
                addSummaryDate(summary, "startDate", row, "StartDate")
                addSummaryDate(summary, "endDate", row, "EndDate")
                addSummaryValue(summary, "totalCost", row, "TotalCost")
                addStatusComment(summary, row, rejected)
            Case "tEstimate"
                addSummaryText(summary, "id", row, "Reference")
                addSummaryText(summary, "project", row, "ProjectFullName")
                addSummaryText(summary, "clientName", row, "ClientName")
                addSummaryText(summary, "type", row, "Type")
                addSummaryValue(summary, "total", row, "EstimateTotal")
                addStatusComment(summary, row, rejected)
            Case "tVoucher"
                addSummaryText(summary, "invoiceNumber", row, "Reference")
                addSummaryDate(summary, "invoiceDate", row, "InvoiceDate")
                If Not rejected Then addSummaryText(summary, "createdBy", row, "CreatedBy")
                addSummaryText(summary, "purchasedFrom", row, "VendorName")
                addSummaryValue(summary, "amount", row, "VoucherTotal")
                addSummaryText(summary, "description", row, "Description")
                addStatusComment(summary, row, rejected)
                addSummaryText(summary, "projectNumber", row, "ProjectNumber")
                If Not rejected Then addSummaryText(summary, "projectFullName", row, "ProjectFullName")
            Case "tInvoice"
                addSummaryText(summary, "invoiceNumber", row, "Reference")
                addSummaryDate(summary, "invoiceDate", row, "InvoiceDate")
                If Not rejected Then addSummaryText(summary, "createdBy", row, "CreatedBy")
                addSummaryText(summary, "client", row, "ClientName")
                addSummaryValue(summary, "amount", row, "InvoiceTotalAmount")
                addSummaryText(summary, "projectNumber", row, "ProjectNumber")
                addStatusComment(summary, row, rejected)
            Case "tPurchaseOrderPO"
                addSummaryText(summary, "poNumber", row, "Reference")
                addSummaryDate(summary, "poDate", row, "PODate")
                If rejected Then addSummaryText(summary, "client", row, "ClientName")
                addSummaryText(summary, "vendor", row, "VendorName")
                addSummaryValue(summary, "netAmount", row, "NetCost")
                addStatusComment(summary, row, rejected)
                If Not rejected Then
                    addSummaryText(summary, "projectFullName", row, "ProjectFullName")
                    addSummaryText(summary, "projectName", row, "ProjectName")
                    addSummaryText(summary, "projectNumber", row, "ProjectNumber")
                End If
            Case "tPurchaseOrderIO"
                addSummaryText(summary, "ioNumber", row, "Reference")
                addSummaryDate(summary, "ioDate", row, "PODate")
                If rejected Then
                    addSummaryText(summary, "client", row, "ClientName")
                    addSummaryText(summary, "createdBy", row, "CreatedBy")
                End If
                addSummaryText(summary, "vendor", row, "VendorName")
                addSummaryValue(summary, "netAmount", row, "NetCost")
                addStatusComment(summary, row, rejected)
            Case "tPurchaseOrderBC"
                If Not rejected Then
                    addSummaryText(summary, "boNumber", row, "Reference")
                End If
                addSummaryDate(summary, "boDate", row, "PODate")
                If rejected Then
                    addSummaryText(summary, "createdBy", row, "CreatedBy")
                    addSummaryText(summary, "client", row, "ClientName")
                End If
                addSummaryValue(summary, "netAmount", row, "NetCost")
                addStatusComment(summary, row, rejected)
            Case "tVoucherCC"
                addSummaryText(summary, "reference", row, "Reference")
                If Not rejected Then addSummaryText(summary, "description", row, "VoucherDescription")
                ' The masked card number appears only in rejected summaries; pending ones have no
                ' creditCardNumber key at all.
                If rejected Then summary("creditCardNumber") = maskedCardNumber
                addSummaryDate(summary, "chargeDate", row, "InvoiceDate")
                If Not rejected Then addSummaryDate(summary, "postingDate", row, "PostingDate")
                If rejected Then addSummaryText(summary, "createdBy", row, "CreatedBy")
                addSummaryText(summary, "vendor", row, "VendorName")
                addSummaryText(summary, "purchasedBy", row, "Purchaser")
                addSummaryText(summary, "purchasedFrom", row, "BoughtFrom")
                addSummaryValue(summary, "netAmount", row, "VoucherTotal")
                addStatusComment(summary, row, rejected)
            Case "tJournalEntry"
                addSummaryText(summary, "journalEntryNumber", row, "Reference")
                addSummaryDate(summary, "postingDate", row, "PostingDate")
                ' Journal entries emit both comment keys, with the one that does not apply to the
                ' status set to null.
                If rejected Then
                    summary("approvalComments") = Nothing
                    addSummaryText(summary, "rejectionComments", row, "ApprovalComments")
                Else
                    addSummaryText(summary, "approvalComments", row, "ApprovalComments")
                    summary("rejectionComments") = Nothing
                End If
                addSummaryText(summary, "approver", row, "ApproverName")
            Case "tRequest"
                addSummaryText(summary, "id", row, "Reference")
                addSummaryText(summary, "client", row, "CompanyName")
                addSummaryText(summary, "projectSubject", row, "Subject")
                If Not rejected Then
                    addSummaryText(summary, "requestedBy", row, "RequestedBy")
                    addSummaryDate(summary, "receivedAt", row, "DateActivated")
                    addSummaryDate(summary, "dueAt", row, "DueDate")
                End If
                addSummaryDate(summary, "projectDueDate", row, "ProjectDueDate")
                If Not rejected Then addSummaryText(summary, "assignedUser", row, "AssignedUser")
                addSummaryText(summary, "projectDescription", row, "ProjectDescription")
                If Not rejected Then addSummaryText(summary, "lastComment", row, "LastComments")
                If rejected Then
                    addSummaryText(summary, "campaignID", row, "CampaignID")
                    addSummaryText(summary, "campaignName", row, "CampaignName")
                End If
            Case "tReviewDeliverable"
                addSummaryText(summary, "project", row, "Project")
                addSummaryText(summary, "name", row, "DeliverableName")
                addSummaryText(summary, "round", row, "RoundName")
                addSummaryDate(summary, "dueAt", row, "DueDate")
            Case "submittedMeeting"
                addSummaryText(summary, "meeting", row, "Reference")
                addSummaryDate(summary, "eventStart", row, "EventStart")
                addSummaryDate(summary, "eventEnd", row, "EventEnd")
                addSummaryText(summary, "createdBy", row, "Attendee")
                addSummaryText(summary, "location", row, "Location")
            Case "tForecast"
                addSummaryText(summary, "name", row, "ForecastName")
                addSummaryText(summary, "starting", row, "Starting")
                addSummaryValue(summary, "total", row, "Total")
                addSummaryValue(summary, "itemCount", row, "ItemCount")
            Case "tBilling", "tBillingApprove"
                addSummaryText(summary, "id", row, "Reference")
                addSummaryText(summary, "clientID", row, "CustomerID")
                addSummaryText(summary, "clientName", row, "CompanyName")
                addSummaryDate(summary, "dueDate", row, "DueDate")
                addSummaryText(summary, "project", row, "ProjectFullName")
                addSummaryText(summary, "type", row, "MethodName")
                addSummaryValue(summary, "toBill", row, "ToBill")
                addSummaryValue(summary, "budget", row, "BudgetAmount")
                addSummaryValue(summary, "amountBilled", row, "AmountBilled")
                addSummaryText(summary, "approvalComments", row, "ApprovalComments")
                addSummaryText(summary, "worksheetComment", row, "WorkSheetComment")
        End Select
        ' projectKey is added only for summaries that already show a project field.
        addSummaryProjectKeyIfIdentified(summary, row)
        Return summary
    End Function

    ''' <summary>
    ''' Adds an encrypted projectKey when the summary has a project, projectNumber, projectName or
    ''' projectFullName key and the row has a positive ProjectKey. A missing, null, unparsable or
    ''' non-positive key adds nothing.
    ''' </summary>
    Private Shared Sub addSummaryProjectKeyIfIdentified(ByVal summary As ASObject, ByVal row As DataRow)
        Dim shouldInclude As Boolean = CType(summary, Hashtable).ContainsKey("project") OrElse
                                       CType(summary, Hashtable).ContainsKey("projectNumber") OrElse
                                       CType(summary, Hashtable).ContainsKey("projectName") OrElse
                                       CType(summary, Hashtable).ContainsKey("projectFullName")
        If Not shouldInclude OrElse Not row.Table.Columns.Contains("ProjectKey") OrElse row.IsNull("ProjectKey") Then Return

        Dim projectKey As Int64
        If Not Int64.TryParse(Convert.ToString(row("ProjectKey"), CultureInfo.InvariantCulture),
                             projectKey) OrElse projectKey <= 0 Then
            Return
        End If
        summary("projectKey") = Encrypt(projectKey.ToString(CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' The same ApprovalComments column is exposed as rejectionComments for rejected items and as
    ''' approvalComments for pending ones.
    ''' </summary>
    Private Shared Sub addStatusComment(ByVal summary As ASObject, ByVal row As DataRow, ByVal rejected As Boolean)
        addSummaryText(summary, If(rejected, "rejectionComments", "approvalComments"), row, "ApprovalComments")
    End Sub

    ''' <summary>
    ''' Stores the first non-null column as invariant-culture text, or null when none of the listed
    ''' columns has a value.
    ''' </summary>
    Private Shared Sub addSummaryText(ByVal summary As ASObject,
                                      ByVal fieldName As String,
                                      ByVal row As DataRow,
                                      ByVal ParamArray columnNames() As String)
        Dim value As Object = summaryColumnValue(row, columnNames)
        summary(fieldName) = If(value Is Nothing OrElse Convert.IsDBNull(value), Nothing, Convert.ToString(value, CultureInfo.InvariantCulture))
    End Sub

    ''' <summary>
    ''' Stores the raw column value, so numbers keep their type in the response rather than becoming
    ''' text.
    ''' </summary>
    Private Shared Sub addSummaryValue(ByVal summary As ASObject,
                                       ByVal fieldName As String,
                                       ByVal row As DataRow,
                                       ByVal ParamArray columnNames() As String)
        summary(fieldName) = summaryColumnValue(row, columnNames)
    End Sub

    ''' <summary>
    ''' Uses the same UTC labelling and o format as optionalUtcDate; empty text also gives null.
    ''' </summary>
    Private Shared Sub addSummaryDate(ByVal summary As ASObject,
                                      ByVal fieldName As String,
                                      ByVal row As DataRow,
                                      ByVal ParamArray columnNames() As String)
        Dim value As Object = summaryColumnValue(row, columnNames)
        If value Is Nothing OrElse Convert.IsDBNull(value) OrElse Convert.ToString(value).Length = 0 Then
            summary(fieldName) = Nothing
        Else
            summary(fieldName) = DateTime.SpecifyKind(Convert.ToDateTime(value), DateTimeKind.Utc).ToString("o", CultureInfo.InvariantCulture)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first existing non-null column; unlike firstColumnValue, it accepts empty
    ''' strings.
    ''' </summary>
    Private Shared Function summaryColumnValue(ByVal row As DataRow,
                                               ByVal ParamArray columnNames() As String) As Object
        For Each columnName As String In columnNames
            If row.Table.Columns.Contains(columnName) AndAlso Not row.IsNull(columnName) Then
                Return row(columnName)
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Maps public names and internal codes, trimmed and case-insensitively, to internal entity
    ''' codes; ExpenseReport and TEXPENSEENVELOPE both become tExpenseEnvelope. Empty and all become
    ''' empty. billingWorksheet stays a pseudo-type that callers split by stage. Unknown values come
    ''' back unchanged and untrimmed, and fail the later membership checks.
    ''' </summary>
    Private Function normalizeApprovalType(ByVal value As String) As String
        Select Case value.Trim().ToLowerInvariant()
            Case "", "all" : Return ""
            Case "timesheet", "ttimesheet" : Return "tTimeSheet"
            Case "expensereport", "texpenseenvelope" : Return "tExpenseEnvelope"
            Case "estimate", "testimate" : Return "tEstimate"
            Case "vendorinvoice", "voucher", "tvoucher" : Return "tVoucher"
            Case "clientinvoice", "invoice", "tinvoice" : Return "tInvoice"
            Case "purchaseorder", "tpurchaseorderpo" : Return "tPurchaseOrderPO"
            Case "insertionorder", "tpurchaseorderio" : Return "tPurchaseOrderIO"
            Case "broadcastorder", "tpurchaseorderbc" : Return "tPurchaseOrderBC"
            Case "creditcardcharge", "tvouchercc" : Return "tVoucherCC"
            Case "journalentry", "tjournalentry" : Return "tJournalEntry"
            Case "deliverablereview", "treviewdeliverable" : Return "tReviewDeliverable"
            Case "projectrequest", "projectrequests", "trequest" : Return "tRequest"
            Case "meetingapproval", "submittedmeeting" : Return "submittedMeeting"
            Case "revenueforecast", "forecast", "tforecast" : Return "tForecast"
            Case "billingworksheet" : Return "billingWorksheet"
            Case "billingworksheetreview", "tbilling" : Return "tBilling"
            Case "billingworksheetapproval", "tbillingapprove" : Return "tBillingApprove"
            Case Else : Return value
        End Select
    End Function

    ''' <summary>
    ''' Empty input takes defaultStatus. pending, rejected and all come back trimmed and lowercased,
    ''' so " Rejected " gives rejected. Anything else returns empty, which callers report as 400.
    ''' </summary>
    Private Function normalizeApprovalStatus(ByVal value As String, ByVal defaultStatus As String) As String
        Select Case value.Trim().ToLowerInvariant()
            Case ""
                Return defaultStatus
            Case "pending", "rejected", "all"
                Return value.Trim().ToLowerInvariant()
            Case Else
                Return ""
        End Select
    End Function

    ''' <summary>
    ''' Inverse of normalizeApprovalType, used in responses. Both billing stages map to
    ''' billingWorksheet, so responses add approvalStage to tell them apart; unknown codes pass
    ''' through unchanged.
    ''' </summary>
    Friend Shared Function publicApprovalType(ByVal entity As String) As String
        Select Case entity
            Case "tTimeSheet" : Return "timesheet"
            Case "tExpenseEnvelope" : Return "expenseReport"
            Case "tEstimate" : Return "estimate"
            Case "tVoucher" : Return "vendorInvoice"
            Case "tInvoice" : Return "clientInvoice"
            Case "tPurchaseOrderPO" : Return "purchaseOrder"
            Case "tPurchaseOrderIO" : Return "insertionOrder"
            Case "tPurchaseOrderBC" : Return "broadcastOrder"
            Case "tVoucherCC" : Return "creditCardCharge"
            Case "tJournalEntry" : Return "journalEntry"
            Case "tReviewDeliverable" : Return "deliverableReview"
            Case "tRequest" : Return "projectRequest"
            Case "submittedMeeting" : Return "meetingApproval"
            Case "tForecast" : Return "revenueForecast"
            Case "tBilling" : Return "billingWorksheet"
            Case "tBillingApprove" : Return "billingWorksheet"
            Case Else : Return entity
        End Select
    End Function

    ''' <summary>
    ''' review selects tBilling and approval selects tBillingApprove; anything else is empty and
    ''' later fails as an unsupported type.
    ''' </summary>
    Private Function billingEntity(ByVal stage As String) As String
        Select Case stage.Trim().ToLowerInvariant()
            Case "review" : Return "tBilling"
            Case "approval" : Return "tBillingApprove"
            Case Else : Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Types whose comment rules come from the company policy row. For the others, no preferences
    ''' are loaded, so buildActionPolicy allows a comment whenever the action is enabled but never
    ''' requires one.
    ''' </summary>
    Private Shared Function usesSharedCommentPolicy(ByVal entity As String) As Boolean
        Select Case entity
            Case "tTimeSheet", "tExpenseEnvelope", "tEstimate", "tVoucher",
                 "tInvoice", "tPurchaseOrderPO", "tPurchaseOrderIO",
                 "tPurchaseOrderBC", "tVoucherCC", "tBilling", "tBillingApprove"
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Gathers the inputs for BuildActionPoliciesForContract. The company policy row is loaded only
    ''' for shared-comment types. Submit capability is checked only for rejected items of a
    ''' submittable type that come with a row whose EntityKey is positive. When called without a
    ''' row, as validateCommentPolicy does, submit is never enabled.
    ''' </summary>
    Private Function buildActionPolicies(ByVal entity As String,
                                         ByVal status As String,
                                         Optional ByVal approvalRow As DataRow = Nothing) As ASObject
        Dim preferences As DataRow = Nothing
        Dim usesSharedComments As Boolean = usesSharedCommentPolicy(entity)
        If usesSharedComments Then preferences = getCommentPolicyPreferences()
        Dim canSubmitRejected As Boolean = False
        If status = "rejected" AndAlso Array.IndexOf(rejectedSubmissionEntities, entity) >= 0 Then
            Dim entityKey As Int64 = If(approvalRow Is Nothing, 0, Convert.ToInt64(getColumnValue(approvalRow, "EntityKey", 0)))
            canSubmitRejected = approvalRow IsNot Nothing AndAlso entityKey > 0 AndAlso
                                canSubmitRejectedRecord(entity, entityKey, approvalRow)
        End If
        Return BuildActionPoliciesForContract(entity, status, preferences, canSubmitRejected)
    End Function

    ''' <summary>
    ''' Deliverable reviews offer approve, approveWithChanges and resubmit, enabled while pending.
    ''' Forecasts list approve and reject, but both are always disabled. All other types offer
    ''' approve and reject, enabled only while pending, with reject also disabled at the tBilling
    ''' review stage. Rejected items of submittable types add a submit entry whose enabled flag is
    ''' the capability passed in.
    ''' </summary>
    Friend Shared Function BuildActionPoliciesForContract(ByVal entity As String,
                                                         ByVal status As String,
                                                         ByVal preferences As DataRow,
                                                         ByVal submitEnabled As Boolean) As ASObject
        Dim policies As New ASObject
        If entity = "tReviewDeliverable" Then
            policies("approve") = buildActionPolicy(status = "pending", Nothing, String.Empty, String.Empty)
            policies("approveWithChanges") = buildActionPolicy(status = "pending", Nothing, String.Empty, String.Empty)
            policies("resubmit") = buildActionPolicy(status = "pending", Nothing, String.Empty, String.Empty)
        ElseIf entity = "tForecast" Then
            policies("approve") = buildActionPolicy(False, Nothing, String.Empty, String.Empty)
            policies("reject") = buildActionPolicy(False, Nothing, String.Empty, String.Empty)
        Else
            If usesSharedCommentPolicy(entity) AndAlso preferences Is Nothing Then
                ' Fail closed for every shared-comment action if policy configuration is unavailable.
                policies("approve") = buildUnavailableActionPolicy()
                policies("reject") = buildUnavailableActionPolicy()
            Else
                policies("approve") = buildActionPolicy(status = "pending", preferences, "UseApprovalComments", "RequireApprovalComments")
                policies("reject") = buildActionPolicy(status = "pending" AndAlso entity <> "tBilling", preferences, "UseRejectComments", "RequireRejectComments")
            End If
            If status = "rejected" AndAlso Array.IndexOf(rejectedSubmissionEntities, entity) >= 0 Then policies("submit") = buildActionPolicy(submitEnabled, Nothing, String.Empty, String.Empty)
        End If
        Return policies
    End Function

    ''' <summary>
    ''' Runs spApiApprovalCommentPolicyGet once per instance; later calls return the cached result,
    ''' a cached Nothing included, without querying again.
    ''' </summary>
    Private Function getCommentPolicyPreferences() As DataRow
        If Not commentPolicyLoaded Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            commentPolicyPreferences = d.ExecuteDataRow("spApiApprovalCommentPolicyGet")
            commentPolicyLoaded = True
        End If
        Return commentPolicyPreferences
    End Function

    ''' <summary>
    ''' A comment is allowed when the action is enabled and either no preferences row is given or
    ''' the row's use or require column is 1. It is required only when allowed, a row exists and the
    ''' require column is 1. Use 0 with require 1 gives allowed and required; use 1 with require 0
    ''' gives allowed only; both 0 give neither. A disabled action allows nothing, and missing
    ''' columns read as 0.
    ''' </summary>
    Private Shared Function buildActionPolicy(ByVal enabled As Boolean,
                                              ByVal preferences As DataRow,
                                              ByVal useColumn As String,
                                              ByVal requireColumn As String) As ASObject
        Dim commentAllowed As Boolean = enabled AndAlso
            (preferences Is Nothing OrElse Convert.ToInt32(getColumnValue(preferences, useColumn, 0)) = 1 OrElse
             Convert.ToInt32(getColumnValue(preferences, requireColumn, 0)) = 1)
        Dim commentRequired As Boolean = commentAllowed AndAlso preferences IsNot Nothing AndAlso
                                        Convert.ToInt32(getColumnValue(preferences, requireColumn, 0)) = 1
        Dim policy As New ASObject
        policy("enabled") = enabled
        policy("commentAllowed") = commentAllowed
        policy("commentRequired") = commentRequired
        Return policy
    End Function

    ''' <summary>
    ''' Returned for every shared-comment action when no policy row exists; unavailableReason tells
    ''' clients why the action is disabled.
    ''' </summary>
    Private Shared Function buildUnavailableActionPolicy() As ASObject
        Dim policy As New ASObject
        policy("enabled") = False
        policy("commentAllowed") = False
        policy("commentRequired") = False
        policy("unavailableReason") = "commentPolicyUnavailable"
        Return policy
    End Function

    ''' <summary>
    ''' Enforces the same policies the listing reports, using the same builder. A missing policy row
    ''' for a shared-comment type is a 500, matching the commentPolicyUnavailable policy in
    ''' listings. Policies are built as pending with no row, so the lookup finds the approve, reject
    ''' or deliverable action that processApprovalAction has already normalized. A disabled action
    ''' gives 400, and so does a required comment that is blank after trimming.
    ''' </summary>
    Private Function validateCommentPolicy(ByVal entity As String,
                                           ByVal action As String,
                                           ByVal comment As String) As Boolean
        If usesSharedCommentPolicy(entity) AndAlso getCommentPolicyPreferences() Is Nothing Then
            appendError("Approval comment policy configuration is unavailable.", "", 0, StatusCodes.INTERNAL_SERVER_ERROR)
            setupResponse(context, StatusCodes.INTERNAL_SERVER_ERROR)
            Return False
        End If
        Dim policies As ASObject = buildActionPolicies(entity, "pending")
        Dim policy As ASObject = CType(policies(action), ASObject)
        If Not u.OverrideBlank(policy("enabled"), False) Then
            appendError("The requested approval action is not available.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return False
        End If
        If u.OverrideBlank(policy("commentRequired"), False) AndAlso comment.Trim().Length = 0 Then
            appendError("A comment is required to " & action & " this item.", "", 0, StatusCodes.BAD_REQUEST)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Lowercases only the first character, so ApprovalKey becomes approvalKey; an empty string is
    ''' returned as is.
    ''' </summary>
    Private Function toCamelCase(ByVal value As String) As String
        If value.Length = 0 Then Return value
        Return Char.ToLowerInvariant(value(0)) & value.Substring(1)
    End Function
End Class

End Namespace
