' Shows the signed-in user's pending approval lists on a mobile page and approves or rejects the
' checked items in a single post. On every load GetData pulls all lists through one remote call
' into DataViews. On a postback ProcessApproval walks those same views and reads each row's
' checkbox from the form. For each checked row it runs the category's stored procedure, e-mail and
' log steps. GetData then runs again so the redisplayed lists reflect the changes. BindLists hides
' each section whose view is missing or empty and binds the rest, while the Format functions are
' called from the markup during binding to build edit links, comment links and quote totals.
Imports GALTEVIO.Framework
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework.Cwebasp

Namespace Mobile
Partial Class approvals
    Inherits GALTEVIO.Framework.Page

    ''' <summary>
    ''' Views filled by GetData, one per approval category; ProcessApproval iterates them to find
    ''' checked rows and BindLists binds them to the page lists.
    ''' </summary>
    Protected dvInvoice, dvPO, dvIO, dvBC, dvVoucher, dvTime, dvExpense As DataView
    ''' <summary>
    ''' Values read from the query string in Page_Load and passed back out with AddField under the
    ''' same keys; nothing else in this class changes them.
    ''' </summary>
    Protected miInvoice, miPO, miIO, miBC, miVoucher, miTime, miExpense As Short
    ''' <summary>
    ''' Row counts of each category's underlying table, set by BindLists only when that table has
    ''' rows, so an empty or missing category leaves its count at the default 0.
    ''' </summary>
    Protected mlInvoice, mlPO, mlIO, mlBC, mlVoucher, mlTime, mlExpense As Long
    Protected dvProjRequest, dvProjApproval As DataView
    Protected miProjRequest, miProjApproval As Short
    Protected mlProjRequest, mlProjApproval As Long
    Protected dvChangeOrder, dvQuoteReply As DataView
    Protected miChangeOrder, miQuoteReply As Short
    Protected mlChangeOrder, mlQuoteReply As Long
    Protected dvEstimate As DataView
    Protected miEstimate As Short
    Protected mlEstimate As Long
    ''' <summary>
    ''' Billing worksheet views: checked dvBWR rows are acted on only when approving, dvBWA rows on
    ''' both approve and reject. Neither has a query-string value kept for it.
    ''' </summary>
    Protected dvBWR, dvBWA As DataView
    Protected mlBWR, mlBWA As Long
    ''' <summary>
    ''' Meeting views; ProcessApproval turns their checked rows into attendee status updates and
    ''' calendar e-mails for the row's own UserKey.
    ''' </summary>
    Protected dvMM, dvOM As DataView
    Protected miMM, miOM As Short
    Protected mlMM, mlOM As Long
    ''' <summary>
    ''' Body text built by SendTimeReject and SendExpenseReportReject; each assigns it fresh before
    ''' appending, so no text carries from one e-mail to the next.
    ''' </summary>
    Dim msBody As String

    ''' <summary>
    ''' The order of steps matters: ProcessApproval matches form fields against the rows loaded by
    ''' the first GetData, and the second GetData must come after it so the bound lists show the new
    ''' state.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load


        ' Assigned ahead of InitPage so the setting is in place when the page is initialised.
        ClientVendorAllowed = True
        InitPage("", "")
        MobileHeader.s = s
        ' First load of the lists; on a postback these are the rows whose EntityKey checkboxes
        ' ProcessApproval looks for.
        GetData()
        ' Each two-letter query-string key belongs to one category. OverrideBlank gets 1 as its
        ' fallback, so a missing or blank key becomes 1 before CShort, while a non-numeric value
        ' makes CShort throw.
        miInvoice = CShort(u.OverrideBlank(Request.QueryString("IN"), 1, ""))
        miTime = CShort(u.OverrideBlank(Request.QueryString("TI"), 1, ""))
        miExpense = CShort(u.OverrideBlank(Request.QueryString("EX"), 1, ""))
        miProjApproval = CShort(u.OverrideBlank(Request.QueryString("PA"), 1, ""))
        miQuoteReply = CShort(u.OverrideBlank(Request.QueryString("QR"), 1, ""))
        miPO = CShort(u.OverrideBlank(Request.QueryString("PO"), 1, ""))
        miIO = CShort(u.OverrideBlank(Request.QueryString("IO"), 1, ""))
        miBC = CShort(u.OverrideBlank(Request.QueryString("BC"), 1, ""))
        miVoucher = CShort(u.OverrideBlank(Request.QueryString("VO"), 1, ""))
        miProjRequest = CShort(u.OverrideBlank(Request.QueryString("PR"), 1, ""))
        miEstimate = CShort(u.OverrideBlank(Request.QueryString("ES"), 1, ""))
        miChangeOrder = CShort(u.OverrideBlank(Request.QueryString("CO"), 1, ""))
        miMM = CShort(u.OverrideBlank(Request.QueryString("MM"), 1, ""))
        miOM = CShort(u.OverrideBlank(Request.QueryString("OM"), 1, ""))

        ' Only a postback can change data; a plain request just displays the lists.
        If IsPostBack Then
            ' The pressed button's caption is compared after trimming; any caption other than the
            ' two below falls through and nothing is changed, though the lists are still reloaded.
            GetButton("Save", "CommandButton")
            Select Case msCommandButton.Trim
                Case "Approve Selected"
                    ' 4 is the approve code and 3 the reject code; ProcessApproval maps them
                    ' further for categories that use other status numbers.
                    ProcessApproval(4)
                Case "Reject Selected"
                    ProcessApproval(3)
            End Select
            ' Reload after the action so processed rows drop out of or update in the lists about
            ' to be bound.
            GetData()
        End If


        BindLists()
        ' The views are released only after BindLists, because the lists read them during
        ' DataBind.
        dvInvoice.Dispose()
        dvPO.Dispose()
        dvIO.Dispose()
        dvBC.Dispose()
        dvTime.Dispose()
        dvExpense.Dispose()
        dvChangeOrder.Dispose()
        dvProjApproval.Dispose()
        dvVoucher.Dispose()
        dvProjRequest.Dispose()
        dvQuoteReply.Dispose()
        dvEstimate.Dispose()

        ' Pass each value back under the key it was read from, so the next request, including the
        ' postback, reads the same values in Page_Load.
        AddField("IN", miInvoice)
        AddField("PO", miPO)
        AddField("IO", miIO)
        AddField("BC", miBC)
        AddField("TI", miTime)
        AddField("EX", miExpense)
        AddField("CO", miChangeOrder)
        AddField("PA", miProjApproval)
        AddField("PR", miProjRequest)
        AddField("VO", miVoucher)
        AddField("QR", miQuoteReply)
        AddField("ES", miEstimate)
        AddField("MM", miMM)
        AddField("OM", miOM)
    End Sub

    ''' <summary>
    ''' One remote call returns all lists at once; each table is looked up by name under the "data"
    ''' entry and its DefaultView is kept. It runs once or twice per request, so the fields always
    ''' hold the latest server state before binding.
    ''' </summary>
    Private Sub GetData()

        ' The request carries the company and user keys from the session object s, so the lists
        ' belong to the signed-in user.
        Dim roReq As New GALTEVIO.Framework.RemoteObjectRequest(s.CompanyKey, s.UserKey)
        Dim o As New GALTEVIO.Modules.Approvals
        Dim oData As New com.TheSilentGroup.Fluorine.ASObject

        oData = o.getApprovalLists(roReq)
        ' Table names map to lists: tEstimateCO feeds the change-order list, tRequest the project
        ' requests, tApproval the project approvals, tBilling and tBillingApprove the two
        ' worksheet lists, and myMeeting and otherMeeting the two meeting lists.
        dvInvoice = oData("data")("tInvoice").DefaultView
        dvTime = oData("data")("tTimeSheet").DefaultView
        dvExpense = oData("data")("tExpenseEnvelope").DefaultView
        dvProjApproval = oData("data")("tApproval").DefaultView
        dvQuoteReply = oData("data")("tQuoteReply").DefaultView
        dvPO = oData("data")("tPurchaseOrderPO").DefaultView
        dvIO = oData("data")("tPurchaseOrderIO").DefaultView
        dvBC = oData("data")("tPurchaseOrderBC").DefaultView
        dvVoucher = oData("data")("tVoucher").DefaultView
        dvProjRequest = oData("data")("tRequest").DefaultView
        dvChangeOrder = oData("data")("tEstimateCO").DefaultView
        dvEstimate = oData("data")("tEstimate").DefaultView
        dvBWR = oData("data")("tBilling").DefaultView
        dvBWA = oData("data")("tBillingApprove").DefaultView
        dvMM = oData("data")("myMeeting").DefaultView
        dvOM = oData("data")("otherMeeting").DefaultView

    End Sub

    ''' <summary>
    ''' Each category follows one pattern. Its tr row is hidden when the view is Nothing or the
    ''' table has no rows. Otherwise the list gets the session and the view, and the table's row
    ''' count goes into the matching ml field. DataBind is called in both cases.
    ''' </summary>
    Private Sub BindLists()

        ' Lists take the page theme before binding; the same theme value builds the edit icon path
        ' in FormatEditLink.
        InvoiceList.Theme = mlTheme
        POList.Theme = mlTheme
        TimeList.Theme = mlTheme
        ExpenseList.Theme = mlTheme
        ProjRequestList.Theme = mlTheme
        ProjApprovalList.Theme = mlTheme
        ChangeOrderList.Theme = mlTheme
        QuoteReplyList.Theme = mlTheme
        EstimateList.Theme = mlTheme
        BWRList.Theme = mlTheme
        MMList.Theme = mlTheme
        OMList.Theme = mlTheme

        If dvEstimate Is Nothing Then
            trEstimate.Visible = False
        Else
            ' Counts come from the underlying table, not the view, so any row filter on the view
            ' affects neither visibility nor mlEstimate.
            If dvEstimate.Table.Rows.Count = 0 Then
                trEstimate.Visible = False
            Else
                trEstimate.Visible = True
                EstimateList.s = s
                EstimateList.DataSource = dvEstimate
                mlEstimate = dvEstimate.Table.Rows.Count
            End If
        End If
        ' Called whether or not a DataSource was set above, so a hidden list is still bound.
        EstimateList.DataBind()

        If dvBWR Is Nothing Then
            trBWR.Visible = False
        Else
            If dvBWR.Table.Rows.Count = 0 Then
                trBWR.Visible = False
            Else
                trBWR.Visible = True
                BWRList.s = s
                BWRList.DataSource = dvBWR
                mlBWR = dvBWR.Table.Rows.Count
            End If
        End If
        BWRList.DataBind()
        If dvBWA Is Nothing Then
            trBWA.Visible = False
        Else
            If dvBWA.Table.Rows.Count = 0 Then
                trBWA.Visible = False
            Else
                trBWA.Visible = True
                BWAList.s = s
                BWAList.DataSource = dvBWA
                mlBWA = dvBWA.Table.Rows.Count
            End If
        End If
        BWAList.DataBind()

        If dvInvoice Is Nothing Then
            trInvoice.Visible = False
        Else
            If dvInvoice.Table.Rows.Count = 0 Then
                trInvoice.Visible = False
            Else
                trInvoice.Visible = True
                InvoiceList.s = s
                InvoiceList.DataSource = dvInvoice
                mlInvoice = dvInvoice.Table.Rows.Count
            End If
        End If
        InvoiceList.DataBind()

        If dvVoucher Is Nothing Then
            trVoucher.Visible = False
        Else
            If dvVoucher.Table.Rows.Count = 0 Then
                trVoucher.Visible = False
            Else
                trVoucher.Visible = True
                VoucherList.s = s
                VoucherList.DataSource = dvVoucher
                mlVoucher = dvVoucher.Table.Rows.Count
            End If
        End If
        VoucherList.DataBind()

        If dvPO Is Nothing Then
            trPO.Visible = False
        Else
            If dvPO.Table.Rows.Count = 0 Then
                trPO.Visible = False
            Else
                trPO.Visible = True
                POList.s = s
                POList.DataSource = dvPO
                mlPO = dvPO.Table.Rows.Count
            End If
        End If
        POList.DataBind()

        If dvIO Is Nothing Then
            trIO.Visible = False
        Else
            If dvIO.Table.Rows.Count = 0 Then
                trIO.Visible = False
            Else
                trIO.Visible = True
                IOList.s = s
                IOList.DataSource = dvIO
                mlIO = dvIO.Table.Rows.Count
            End If
        End If
        IOList.DataBind()

        If dvBC Is Nothing Then
            trBC.Visible = False
        Else
            If dvBC.Table.Rows.Count = 0 Then
                trBC.Visible = False
            Else
                trBC.Visible = True
                BCList.s = s
                BCList.DataSource = dvBC
                mlBC = dvBC.Table.Rows.Count
            End If
        End If
        BCList.DataBind()

        If dvTime Is Nothing Then
            trTime.Visible = False
        Else
            If dvTime.Table.Rows.Count = 0 Then
                trTime.Visible = False
            Else
                trTime.Visible = True
                TimeList.s = s
                TimeList.DataSource = dvTime
                mlTime = dvTime.Table.Rows.Count
            End If
        End If
        TimeList.DataBind()

        If dvExpense Is Nothing Then
            trExpense.Visible = False
        Else
            If dvExpense.Table.Rows.Count = 0 Then
                trExpense.Visible = False
            Else
                trExpense.Visible = True
                ExpenseList.s = s
                ExpenseList.DataSource = dvExpense
                mlExpense = dvExpense.Table.Rows.Count
            End If
        End If
        ExpenseList.DataBind()

        If dvProjRequest Is Nothing Then
            trProjRequest.Visible = False
        Else
            If dvProjRequest.Table.Rows.Count = 0 Then
                trProjRequest.Visible = False
            Else
                trProjRequest.Visible = True
                ProjRequestList.s = s
                ProjRequestList.DataSource = dvProjRequest
                mlProjRequest = dvProjRequest.Table.Rows.Count
            End If
        End If
        ProjRequestList.DataBind()

        If dvProjApproval Is Nothing Then
            trProjApproval.Visible = False
        Else
            If dvProjApproval.Table.Rows.Count = 0 Then
                trProjApproval.Visible = False
            Else
                trProjApproval.Visible = True
                ProjApprovalList.s = s
                ProjApprovalList.DataSource = dvProjApproval
                mlProjApproval = dvProjApproval.Table.Rows.Count
            End If
        End If
        ProjApprovalList.DataBind()

        If dvChangeOrder Is Nothing Then
            trChangeOrder.Visible = False
        Else
            If dvChangeOrder.Table.Rows.Count = 0 Then
                trChangeOrder.Visible = False
            Else
                trChangeOrder.Visible = True
                ChangeOrderList.s = s
                ChangeOrderList.DataSource = dvChangeOrder
                mlChangeOrder = dvChangeOrder.Table.Rows.Count
            End If
        End If
        ChangeOrderList.DataBind()

        If dvQuoteReply Is Nothing Then
            trQuoteReply.Visible = False
        Else
            If dvQuoteReply.Table.Rows.Count = 0 Then
                trQuoteReply.Visible = False
            Else
                trQuoteReply.Visible = True
                QuoteReplyList.s = s
                QuoteReplyList.DataSource = dvQuoteReply
                mlQuoteReply = dvQuoteReply.Table.Rows.Count
            End If
        End If
        QuoteReplyList.DataBind()

        ' Meeting lists follow the same pattern; their rows supply the UserKey and EventStart
        ' values that FormatEditLink and ProcessApproval read.
        If dvMM Is Nothing Then
            trMM.Visible = False
        Else
            If dvMM.Table.Rows.Count = 0 Then
                trMM.Visible = False
            Else
                trMM.Visible = True
                MMList.s = s
                MMList.DataSource = dvMM
                mlMM = dvMM.Table.Rows.Count
            End If
        End If
        MMList.DataBind()


        If dvOM Is Nothing Then
            trOM.Visible = False
        Else
            If dvOM.Table.Rows.Count = 0 Then
                trOM.Visible = False
            Else
                trOM.Visible = True
                OMList.s = s
                OMList.DataSource = dvOM
                mlOM = dvOM.Table.Rows.Count
            End If
        End If
        OMList.DataBind()

    End Sub

    ''' <summary>
    ''' Applies one action, 4 approve or 3 reject, to every checked row across all categories, each
    ''' category in its own loop. The shared data object d is cleared with RemoveParameters before
    ''' each call so no parameter from the previous row leaks into the next. Where a return value is
    ''' checked, a failure only adds a message and the loop moves on to the next row, so one bad row
    ''' does not stop the rest.
    ''' </summary>
    Private Sub ProcessApproval(ByVal Status As Byte)

        Dim iStatus As Byte
        Dim sApproved As String
        Dim row As DataRowView
        Dim iAutoGenVoucherFromER As Short
        ' Company preference; a value of 1 turns on automatic voucher creation after an expense
        ' report is approved, and a blank value counts as 0.
        iAutoGenVoucherFromER = CShort(u.OverrideBlank(f.GetPreference(s.CompanyKey, "AutoGenVoucherFromER"), 0, ""))
        Dim o As New GALTEVIO.Modules.Approvals
        ' o carries the page session and is reused for estimate, project request and calendar
        ' e-mails in all the loops below.
        o.s = s

        'Estimates status 4-approved, 3-rejected, 2-open(unapprove)
        For Each row In dvEstimate

            ' Checkbox fields are named by prefix plus EntityKey, e.g. ESTIMATE_123 for the row
            ' with key 123. Unchecked boxes are not posted, so the fallback 0 makes DBBool false
            ' and the row is skipped.
            If u.DBBool(u.OverrideBlank(Request.Form("ESTIMATE_" & row("EntityKey")), 0, "")) Then
                d.RemoveParameters(False)
                d.AddParameter("@EstimateKey", row("EntityKey"), 0, 0)
                d.AddParameter("@Status", Status, 0, 0)
                d.AddParameter("@Comments", DBNull.Value, 0, 0)
                d.AddParameter("@ApprovedQty", 0, 0, 0)
                ' @Internal is 0 for a client or vendor login and 1 for any other login, so the
                ' procedure knows which side is acting.
                If s.ClientVendorLogin Then
                    d.AddParameter("@Internal", 0, 0, 0)
                Else
                    d.AddParameter("@Internal", 1, 0, 0)
                End If
                d.ExecNonQuery("sptEstimateChangeStatus")
                ' A non-negative return means the status changed; only then is the e-mail sent
                ' and, for an approval, an event logged against the project.
                If d.ReturnValue >= 0 Then
                    o.SendEstimateEmail(CLng(row("EntityKey")), Status)
                    If Status = 4 Then
                        ' The log text says the estimate was approved internally when the row's
                        ' InternalApprover is the current user, and by the client otherwise.
                        If row("InternalApprover") = s.UserKey Then
                            f.LogEvent(s, "Estimate", CLng(row("EntityKey")), "Estimate Approval", CLng(row("ProjectKey")), "Estimate " & row("Reference") & " was approved internally", CStr(row("ProjectNumber")), "", 0)
                        Else
                            f.LogEvent(s, "Estimate", CLng(row("EntityKey")), "Estimate Approval", CLng(row("ProjectKey")), "Estimate " & row("Reference") & " was approved by the client", CStr(row("ProjectNumber")), "", 0)
                        End If
                    End If
                Else
                    ' Negative codes become messages: -1 to -3 have specific text, and any other
                    ' negative value gets the general one.
                    Select Case d.ReturnValue
                        Case -1
                            AppendError("There is no approver for this estimate")
                        Case -2
                            AppendError("This estimate cannot be unapproved because it is on an approved campaign estimate")
                        Case -3
                            AppendError("There is already an approved estimate for this Project")
                        Case Else
                            AppendError("This status of this estimate cannot be changed")
                    End Select
                End If
            End If
        Next

        ' Worksheets in the first billing list are processed only on approve; a reject leaves them
        ' untouched.
        If Status = 4 Then
            'Billing Worksheets watch status 2-NeedsApproving, 4-ApprovedToBill
            For Each row In dvBWR

                If u.DBBool(u.OverrideBlank(Request.Form("BWR_" & row("EntityKey")), 0, "")) Then
                    d.RemoveParameters(False)
                    d.AddParameter("@BillingKey", row("EntityKey"), 0, 0)
                    d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
                    ' A user with the billingeditinvoice right moves the worksheet to 4, anyone
                    ' else to 2, following the status comment above.
                    d.AddParameter("@Status", IIf(s.Right("billingeditinvoice"), 4, 2), 0, 0)
                    d.ExecNonQuery("sptBillingChangeStatus")
                End If
            Next
        End If

        'Billing Worksheet Approved status 4-Approved, 3-rejected
        For Each row In dvBWA

            ' Status is passed straight through here, so a reject sends 3.
            If u.DBBool(u.OverrideBlank(Request.Form("BWA_" & row("EntityKey")), 0, "")) Then
                d.RemoveParameters(False)
                d.AddParameter("@BillingKey", row("EntityKey"), 0, 0)
                d.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
                d.AddParameter("@Status", Status, 0, 0)
                d.ExecNonQuery("sptBillingChangeStatus")
            End If
        Next

        'Invoices status: 4-approve,2-post,3-unapprove,reject
        For Each row In dvInvoice

            ' Invoices pass the action code unchanged; the return value is not checked, so a
            ' failed row gives no message.
            If u.DBBool(u.OverrideBlank(Request.Form("INVOICE_" & row("EntityKey")), 0, "")) Then
                d.RemoveParameters(False)
                d.AddParameter("@InvoiceKey", row("EntityKey"), 0, 0)
                d.AddParameter("@Status", Status, 0, 0)
                d.ExecNonQuery("sptInvoiceChangeStatus")
            End If
        Next

        'Vouchers status: 4-approve, 6-post, 7-paid, 3-unapprove, 5-reject
        For Each row In dvVoucher

            If u.DBBool(u.OverrideBlank(Request.Form("VOUCHER_" & row("EntityKey")), 0, "")) Then
                d.RemoveParameters(False)
                d.AddParameter("@VoucherKey", row("EntityKey"), 0, 0)
                d.AddParameter("@Status", Status, 0, 0)

                ' The approval date is today's date as a short date string, so its format follows
                ' the server's current culture.
                d.AddParameter("@ApprovedDate", Now.ToShortDateString, 0, 0)
                d.ExecNonQuery("sptVoucherUpdateStatus")
            End If
        Next

        ' Maps the action to the Action code used in the order e-mail page links (approve 4
        ' becomes 2, reject stays 3) and to the word used in the e-mail subject.
        Select Case Status
            Case 4
                iStatus = 2
                sApproved = "approved"
            Case 3
                iStatus = 3
                sApproved = "rejected"
        End Select

        'Purchase Orders  status: 4-approve, 1-Open, 3-unapprove, 1-reject
        For Each row In dvPO
            If u.DBBool(u.OverrideBlank(Request.Form("PO_" & row("EntityKey")), 0, "")) Then
                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderKey", row("EntityKey"), 0, 0)
                d.AddParameter("@Status", Status, 0, 0)
                d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
                d.AddParameter("@ApprovalComments", DBNull.Value, 0, 0)
                d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

                ' The creator is notified only when a creator key is present, it is someone other
                ' than the current user, and the row has an e-mail address. VB And does not
                ' short-circuit, so both sides are evaluated.
                If u.OverrideNull(row("CreatedByKey"), 0) > 0 And u.OverrideNull(row("CreatedByKey"), 0) <> s.UserKey Then
                    If u.OverrideNull(row("Email")).Length > 0 Then
                        Dim oSMTP As New GALTEVIO.Framework.SMTP(s, Nothing)
                        ' The body is rendered from email_po.aspx for this order with the Action
                        ' code from above; the mail goes out only if that body was obtained.
                        If oSMTP.GetBodyFromPage(s.CompanyKey, "purchasing", u.BuildLink("email_po.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=" & iStatus & "&PurchaseOrderKey=" & row("EntityKey"), False), False, True) Then
                            oSMTP.AddTo(row("Email"), "")
                            oSMTP.Subject = "Your Purchase Order has been " & sApproved
                            ' The sender is the current user's address, falling back to the system
                            ' address when the user has none.
                            oSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
                            oSMTP.SendMail("", "", 0)
                        End If
                    End If
                End If

            End If
        Next

        'Insertion Orders status: 4-approve, 2-open, 3-unapprove, reject
        For Each row In dvIO
            ' Insertion orders use the same procedure and notification rules as purchase orders,
            ' with the body taken from email_io.aspx under the media area.
            If u.DBBool(u.OverrideBlank(Request.Form("IO_" & row("EntityKey")), 0, "")) Then
                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderKey", row("EntityKey"), 0, 0)
                d.AddParameter("@Status", Status, 0, 0)
                d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
                d.AddParameter("@ApprovalComments", DBNull.Value, 0, 0)
                d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

                If u.OverrideNull(row("CreatedByKey"), 0) > 0 And u.OverrideNull(row("CreatedByKey"), 0) <> s.UserKey Then
                    If u.OverrideNull(row("Email")).Length > 0 Then
                        Dim oSMTP As New GALTEVIO.Framework.SMTP(s, Nothing)
                        If oSMTP.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_io.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=" & iStatus & "&PurchaseOrderKey=" & row("EntityKey"), False), False, True) Then
                            oSMTP.AddTo(row("Email"), "")
                            oSMTP.Subject = "Your Insertion Order has been " & sApproved
                            oSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
                            oSMTP.SendMail("", "", 0)
                        End If
                    End If
                End If

            End If
        Next

        'BroadcastOrders status: 4-approve, 1-open
        For Each row In dvBC
            ' Broadcast orders use the same procedure without @ApprovalComments and take their
            ' body from email_bc.aspx.
            If u.DBBool(u.OverrideBlank(Request.Form("BC_" & row("EntityKey")), 0, "")) Then
                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderKey", row("EntityKey"), 0, 0)
                d.AddParameter("@Status", Status, 0, 0)
                d.AddParameter("@ApprovedByKey", SqlDbType.Int, 16, s.UserKey, 0, 0)
                d.ExecNonQuery("sptPurchaseOrderUpdateStatus")

                If u.OverrideNull(row("CreatedByKey"), 0) > 0 And u.OverrideNull(row("CreatedByKey"), 0) <> s.UserKey Then
                    If u.OverrideNull(row("Email")).Length > 0 Then
                        Dim oSMTP As New GALTEVIO.Framework.SMTP(s, Nothing)
                        If oSMTP.GetBodyFromPage(s.CompanyKey, "media", u.BuildLink("email_bc.aspx", "UserKey=" & s.UserKey & "&CompanyKey=" & s.CompanyKey & "&Action=" & iStatus & "&PurchaseOrderKey=" & row("EntityKey"), False), False, True) Then
                            oSMTP.AddTo(row("Email"), "")
                            oSMTP.Subject = "Your Broadcast Order has been " & sApproved
                            oSMTP.From = u.OverrideBlank(s.UserEmail, s.SystemEmail("system@mailer.example"))
                            oSMTP.SendMail("", "", 0)
                        End If
                    End If
                End If

            End If
        Next

        'time sheet
        For Each row In dvTime
            If u.DBBool(u.OverrideBlank(Request.Form("TIME_" & row("EntityKey")), 0, "")) Then
                d.RemoveParameters(False)
                ' @Approver records the current user as the one who acted on the time sheet.
                d.AddParameter("@Approver", s.UserKey, 0, 0)
                d.AddParameter("@TimeSheetKey", row("EntityKey"), 0, 0)
                d.AddParameter("@Status", Status, 0, 0)
                d.ExecNonQuery("sptTimeSheetUpdateStatus")
                ' Only rejections notify the time sheet owner, and the e-mail is sent after the
                ' call whatever its return value.
                If Status = 3 Then 'send reject email
                    SendTimeReject(row)
                End If
            End If
        Next

        For Each row In dvExpense
            If u.DBBool(u.OverrideBlank(Request.Form("EXPENSE_" & row("EntityKey")), 0, "")) Then
                d.RemoveParameters(False)
                d.AddParameter("@ExpenseEnvelopeKey", row("EntityKey"), 0, 0)

                ' Expense reports use separate approve and unapprove procedures instead of a
                ' Status parameter, so the envelope key is the only parameter.
                If Status = 4 Then
                    d.ExecNonQuery("sptExpenseEnvelopeApprove")
                    ' -1 means the report lacks a start or end date; any other negative value gets
                    ' a general message. These go through u.ErrorAdd, while the voucher messages
                    ' below use AppendError.
                    If d.ReturnValue < 0 Then
                        If d.ReturnValue = -1 Then
                            u.ErrorAdd("You must have a Start Date and End Date to approve an Expense Report")
                        Else
                            u.ErrorAdd("Error approving Expense Report")
                        End If
                    Else
                        ' On success the owner is notified first, then vouchers are created if the
                        ' preference is on. Parameters are cleared and the key added again for the
                        ' second procedure.
                        SendExpenseReportApproval(row)
                        If iAutoGenVoucherFromER = 1 Then
                            d.RemoveParameters(False)
                            d.AddParameter("@ExpenseEnvelopeKey", row("EntityKey"), 0, 0)
                            d.AddParameter("@LoggedUserKey", s.UserKey, 0, 0)
                            ' Output parameter for the list of created voucher keys; this page
                            ' does not read it.
                            d.AddParameter("@VoucherKeyList", SqlDbType.VarChar, ParameterDirection.Output)
                            d.ExecNonQuery("sptExpenseEnvelopeCreateVoucher")
                            ' Each listed negative code maps to one message; a negative code not
                            ' listed produces no message.
                            If d.ReturnValue < 0 Then
                                Select Case d.ReturnValue
                                    Case -105
                                        AppendError("Cannot convert an Expense Report when attached to a Worksheet that has not been billed.")
                                    Case -101
                                        AppendError("A Company is required and some projects on the report do not have a GL Company or one is not specified for the person")
                                    Case -102
                                        AppendError("An Office is required and some project on the report do not have an office or one is not specified for the person")
                                    Case -103
                                        AppendError("A Department is required and one is not specified on either the item or the person.")
                                    Case -104
                                        AppendError("A Class is required and one is not specified on either the item or the person.")
                                    Case -1
                                        AppendError("Invalid Vendor")
                                    Case -2
                                        AppendError("No Name specified on the Expense Report")
                                    Case -3
                                        AppendError("Invalid AP Account")
                                    Case -4
                                        AppendError("At least one item specified has an invalid Expense Account")
                                    Case -5
                                        AppendError("The Invoice Number already exists")
                                    Case -6
                                        AppendError("An error occurred while creating the Vendor Invoice")
                                    Case -7
                                        AppendError("A GL Company is inactive")
                                    Case -8
                                        AppendError("An Office is inactive")
                                    Case -9
                                        AppendError("A GL Class is inactive")
                                    Case -10
                                        AppendError("The AP Account is inactive")
                                    Case -11
                                        AppendError("A Department is inactive")
                                    Case -12
                                        AppendError("An Expense Account is inactive")
                                    Case -13
                                        AppendError("The AP Account and the Expense Report have different currencies")
                                    Case -14
                                        AppendError("The expense report is not approved")
                                    Case -15
                                        AppendError("A project on the Expense Report is closed or does not accept expenses")
                                End Select
                            End If
                        End If
                    End If
                ElseIf Status = 3 Then 'unapprove
                    d.RemoveParameters(False)
                    d.AddParameter("@ExpenseEnvelopeKey", row("EntityKey"), 0, 0)
                    d.ExecNonQuery("sptExpenseEnvelopeUnapprove")
                    ' Rejecting calls the unapprove procedure and then sends the reject e-mail
                    ' whatever the procedure returned.
                    SendExpenseReportReject(row)
                End If

            End If
        Next

        For Each row In dvProjRequest
            If u.DBBool(u.OverrideBlank(Request.Form("REQUEST_" & row("EntityKey")), 0, "")) Then
                ' Project requests are updated through o with empty comments; the action code is
                ' passed as a byte unchanged.
                o.UpdateProjectRequestApproval(CLng(row("EntityKey")), CByte(Status), "", False, 0)
            End If
        Next

        For Each row In dvChangeOrder
            ' Change orders are estimate rows and go through the same procedure, e-mail, event log
            ' and error mapping as the estimate loop above.
            If u.DBBool(u.OverrideBlank(Request.Form("CO_" & row("EntityKey")), 0, "")) Then
                d.RemoveParameters(False)
                d.AddParameter("@EstimateKey", row("EntityKey"), 0, 0)
                d.AddParameter("@Status", Status, 0, 0)
                d.AddParameter("@Comments", DBNull.Value, 0, 0)
                d.AddParameter("@ApprovedQty", 0, 0, 0)
                If s.ClientVendorLogin Then
                    d.AddParameter("@Internal", 0, 0, 0)
                Else
                    d.AddParameter("@Internal", 1, 0, 0)
                End If
                d.ExecNonQuery("sptEstimateChangeStatus")
                If d.ReturnValue >= 0 Then
                    o.SendEstimateEmail(CLng(row("EntityKey")), Status)
                    If Status = 4 Then
                        If row("InternalApprover") = s.UserKey Then
                            f.LogEvent(s, "Estimate", CLng(row("EntityKey")), "Estimate Approval", CLng(row("ProjectKey")), "Estimate " & row("Reference") & " was approved internally", CStr(row("ProjectNumber")), "", 0)
                        Else
                            f.LogEvent(s, "Estimate", CLng(row("EntityKey")), "Estimate Approval", CLng(row("ProjectKey")), "Estimate " & row("Reference") & " was approved by the client", CStr(row("ProjectNumber")), "", 0)
                        End If
                    End If
                Else
                    Select Case d.ReturnValue
                        Case -1
                            AppendError("There is no approver for this estimate")
                        Case -2
                            AppendError("This estimate cannot be unapproved because it is on an approved campaign estimate")
                        Case -3
                            AppendError("There is already an approved estimate for this Project")
                        Case Else
                            AppendError("This status of this estimate cannot be changed")
                    End Select
                End If
            End If
        Next
        For Each row In dvMM

            If u.DBBool(u.OverrideBlank(Request.Form("MM_" & row("EntityKey")), 0, "")) Then

                d.RemoveParameters(False)
                d.AddParameter("@CalendarKey", row("EntityKey"), 0, 0)
                ' Each meeting row carries the attendee's UserKey, and that key, not the current
                ' user's, goes to both the procedure and the e-mail.
                d.AddParameter("@UserKey", row("UserKey"), 0, 0)
                d.AddParameter("@Comments", DBNull.Value, 0, 0)
                ' Attendee status is 2 when approving and 3 for any other action.
                If Status = 4 Then
                    d.AddParameter("@Status", 2, 0, 0)
                Else
                    d.AddParameter("@Status", 3, 0, 0)
                End If
                d.ExecNonQuery("sptCalendarUpdateAttendeeStatus")
                Dim oASO As New com.TheSilentGroup.Fluorine.ASObject
                ' The attendee's time zone index is handed to o before the calendar e-mail is
                ' built.
                oASO("attendeeTimezoneIndex") = s.TimeZoneIndex
                o.parms = oASO
                ' Approve sends a Will e-mail and reject a Delete e-mail.
                Select Case Status
                    Case 3
                        o.SendCalendarEmail(row("EntityKey"), "Delete", row("UserKey"), "")
                    Case 4
                        o.SendCalendarEmail(row("EntityKey"), "Will", row("UserKey"), "")
                    Case 0
                        o.SendCalendarEmail(row("EntityKey"), "NotSure", row("UserKey"), "")
                End Select
            End If

        Next
        ' Other meetings follow the same steps, with OverrideNull turning null keys into 0.
        ' o.parms is not assigned in this loop, so it holds whatever the loop above last set, if
        ' anything.
        For Each row In dvOM
            If u.DBBool(u.OverrideBlank(Request.Form("OM_" & row("EntityKey")), 0, "")) Then

                d.RemoveParameters(False)
                d.AddParameter("@CalendarKey", row("EntityKey"), 0, 0)
                d.AddParameter("@UserKey", row("UserKey"), 0, 0)
                d.AddParameter("@Comments", DBNull.Value, 0, 0)
                If Status = 4 Then
                    d.AddParameter("@Status", 2, 0, 0)
                Else
                    d.AddParameter("@Status", 3, 0, 0)
                End If
                d.ExecNonQuery("sptCalendarUpdateAttendeeStatus")
                Select Case Status
                    Case 3
                        o.SendCalendarEmail(u.OverrideNull(row("EntityKey"), 0), "Delete", u.OverrideNull(row("UserKey"), 0), "")
                    Case 4
                        o.SendCalendarEmail(u.OverrideNull(row("EntityKey"), 0), "Will", u.OverrideNull(row("UserKey"), 0), "")
                    Case 0
                        o.SendCalendarEmail(u.OverrideNull(row("EntityKey"), 0), "NotSure", u.OverrideNull(row("UserKey"), 0), "")
                End Select
            End If

        Next

    End Sub

    ''' <summary>
    ''' Sends a rejection notice to the row's Email; nothing is sent when the address is blank. CR
    ''' LF pairs in the comments become &lt;br&gt; so line breaks survive in the HTML body, e.g.
    ''' "late" CR LF "fix" becomes late&lt;br&gt;fix.
    ''' </summary>
    Private Sub SendTimeReject(ByVal row As DataRowView)

        Dim oSMTP As New GALTEVIO.Framework.SMTP(s, Nothing)


        If u.OverrideNull(row("Email")).Length > 0 Then
            msBody = "Your time sheet has been rejected.<br>"
            msBody &= "<b>Time Period:</b> " & u.OverrideNull(row("StartDate")) & " - " & u.OverrideNull(row("EndDate")) & "<br>"

            msBody &= "<b>Comments:</b> " & Replace(u.OverrideNull(row("ApprovalComments")), String.Concat(Chr(13), Chr(10)), "<br>")

            oSMTP.Subject = "Your time sheet has been rejected"
            oSMTP.AddTo(u.OverrideNull(row("Email")), "")
            ' The sender is the current user's address with no system fallback, unlike the order
            ' e-mails.
            oSMTP.From = s.UserEmail
            oSMTP.SetHTMLBody(msBody)
            oSMTP.SendIndividual = True
            oSMTP.SendMail("", "", 0)
            oSMTP = Nothing
        End If


    End Sub

    ''' <summary>
    ''' Same steps as SendTimeReject, but the report is identified by its Reference instead of a
    ''' date range.
    ''' </summary>
    Private Sub SendExpenseReportReject(ByVal row As DataRowView)

        Dim oSMTP As New GALTEVIO.Framework.SMTP(s, Nothing)


        If u.OverrideNull(row("Email")).Length > 0 Then
            msBody = "Your expense envelope has been rejected.<br>"
            msBody &= "<b>Expense Report:</b> " & u.OverrideNull(row("Reference")) & "<br>"

            msBody &= "<b>Comments:</b> " & Replace(u.OverrideNull(row("ApprovalComments")), String.Concat(Chr(13), Chr(10)), "<br>")

            oSMTP.Subject = "Your expense report has been rejected"
            oSMTP.AddTo(u.OverrideNull(row("Email")), "")
            oSMTP.From = s.UserEmail
            oSMTP.SetHTMLBody(msBody)
            oSMTP.SendIndividual = True
            oSMTP.SendMail("", "", 0)
            oSMTP = Nothing
        End If

    End Sub

    ''' <summary>
    ''' Sends up to two separate messages, one to the owner's Email and one to NotifyEmail, each
    ''' only when that address is present. The body is built in a local variable, so msBody is
    ''' untouched.
    ''' </summary>
    Private Sub SendExpenseReportApproval(ByVal row As DataRowView)

        Dim oSMTP As New GALTEVIO.Framework.SMTP(s, Nothing)
        Dim sBody As String

        If u.OverrideNull(row("Email")).Length > 0 Then
            sBody = "Your expense report has been approved.<br>"
            sBody = sBody & "<b>Expense Report:</b> " & u.OverrideNull(row("Reference")) & "<br>"

            sBody = sBody & "<b>Comments:</b> " & Replace(u.OverrideNull(row("ApprovalComments")), String.Concat(Chr(13), Chr(10)), "<br>")

            oSMTP.Subject = "Your expense report has been approved"
            oSMTP.AddTo(u.OverrideNull(row("Email")), "")
            oSMTP.From = s.UserEmail
            oSMTP.SetHTMLBody(sBody)
            oSMTP.SendIndividual = True
            oSMTP.SendMail("", "", 0)
            oSMTP = Nothing
        End If

        ' A fresh SMTP object so nothing from the first message, such as its recipient, carries
        ' into the second.
        oSMTP = New GALTEVIO.Framework.SMTP(s, Nothing)
        If u.OverrideNull(row("NotifyEmail")).Length > 0 Then
            sBody = "The foll0wing expense report has been approved.<br>"
            sBody = sBody & "<b>Expense Report:</b> " & u.OverrideNull(row("Reference")) & "<br>"

            sBody = sBody & "<b>Comments:</b> " & Replace(u.OverrideNull(row("ApprovalComments")), String.Concat(Chr(13), Chr(10)), "<br>")

            oSMTP.Subject = "An expense report has been approved"
            oSMTP.AddTo(u.OverrideNull(row("NotifyEmail")), "")
            oSMTP.From = s.UserEmail
            oSMTP.SetHTMLBody(sBody)
            oSMTP.SendIndividual = True
            oSMTP.SendMail("", "", 0)
            oSMTP = Nothing
        End If

    End Sub

    'Page Events
    Protected Function FormatEstimateCommentLink(ByVal row As System.Data.DataRowView) As String
        ' Client or vendor logins get the external comment editor and other logins the internal
        ' one; the link calls the page script EditComments with the row key.
        If s.ClientVendorLogin Then
            Return "<a href=""javascript:EditComments('EstimateExternal', " & row("EntityKey") & ");"">Comments</a>"
        Else
            Return "<a href=""javascript:EditComments('EstimateInternal', " & row("EntityKey") & ");"">Comments</a>"
        End If
    End Function

    ''' <summary>
    ''' Builds an edit icon link for one row by type. Each type requires its own right, except
    ''' Billing, which requires none. When no link is built, because the right is missing or the
    ''' type is unknown, a non-breaking space is returned so the cell still has content.
    ''' </summary>
    Protected Function FormatEditLink(ByVal row As DataRowView, ByVal sType As String) As String
        Dim sEditLink As String = ""

        Select Case sType
            Case "Estimate"
                If s.Right("prjeditestimate") Then
                    ' Estimate editing opens through launch.aspx on the PublicSiteAddress setting,
                    ' which is run through u.EndsWith with "/". The estimate key goes in as
                    ' actionkey and its ProjectKey as the init value.
                    sEditLink = u.BuildLink(u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "launch.aspx", "actionid=pmEstimateEdit&actionkey=" & u.OverrideNull(row("EntityKey"), 0) & "&initobjectparms=ProjectKey&initobjectvals=" & u.OverrideNull(row("ProjectKey"), 0), False)
                End If
            Case "Invoice"
                If s.Right("billingeditinvoice") Then
                    sEditLink = u.BuildLink("../billing/invoice_header.aspx", "InvoiceKey=" & u.OverrideNull(row("EntityKey"), 0), False)
                End If
            Case "PurchaseOrder"
                If s.Right("purch_editpo") Then
                    sEditLink = u.BuildLink("../purchasing/po_header.aspx", "PurchaseOrderKey=" & u.OverrideNull(row("EntityKey"), 0), False)
                End If
            Case "InsertionOrder"
                If s.Right("media_editio") Then
                    sEditLink = u.BuildLink("../media/io_header.aspx", "PurchaseOrderKey=" & u.OverrideNull(row("EntityKey"), 0), False)
                End If
            Case "BroadcastOrder"
                If s.Right("media_editbc") Then
                    sEditLink = u.BuildLink("../media/bc_header.aspx", "PurchaseOrderKey=" & u.OverrideNull(row("EntityKey"), 0), False)
                End If
            Case "VendorInvoice"
                If s.Right("purch_editvoucher") Then
                    sEditLink = u.BuildLink("../purchasing/voucher_header.aspx", "VoucherKey=" & u.OverrideNull(row("EntityKey"), 0), False)
                End If
            Case "ExpenseReceipt"
                If s.Right("billinguseexpenses") Then
                End If
            Case "Timesheet"
                If s.Right("billingusetimesheet") Then
                    sEditLink = u.BuildLink("singleentry.aspx", "LinkSource=2&TimeSheetKey=" & u.OverrideNull(row("EntityKey"), 0), False)
                End If
            Case "QuoteReply"
                If s.Right("quote_edit") Then
                    ' Quote replies need the row's QuoteKey and QuoteReplyKey columns rather than
                    ' EntityKey.
                    sEditLink = u.BuildLink("../purchasing/quote_replies.aspx", "QuoteKey=" & u.OverrideNull(row("QuoteKey"), 0) & "&QuoteReplyKey=" & u.OverrideNull(row("QuoteReplyKey"), 0), False)
                End If
            Case "ProjectRequest"
                If s.Right("pr_viewrequests") Then
                    sEditLink = u.BuildLink("../requests/request_detail.aspx", "RequestKey=" & u.OverrideNull(row("EntityKey"), 0), False)
                End If

            Case "DigitalArt"
                If s.Right("approveadd") Then
                    sEditLink = u.BuildLink("../projectreview/review_detail.aspx", "ApprovalKey=" & u.OverrideNull(row("EntityKey"), 0) & "&ProjectKey=" & u.OverrideNull(row("ProjectKey"), 0), False)
                End If

            Case "Meeting"
                If s.Right("approveadd") Then
                    ' Meeting links pass the attendee UserKey and the row's EventStart as Date to
                    ' the calendar approval page.
                    sEditLink = u.BuildLink("../mobile/calendar_approvals.aspx", "CalendarKey=" & u.OverrideNull(row("EntityKey"), 0) & "&UserKey=" & u.OverrideBlank(row("UserKey"), 0, "") & "&Date=" & u.OverrideBlank(row("EventStart")), False)
                End If
            Case "Billing"
                ' The target page depends on BillingMethod: 1 goes to worksheet_tm.aspx, 2 to
                ' worksheet_ff.aspx, and any other value to worksheet_detail.aspx, all with
                ' Source=3.
                Select Case row("BillingMethod")
                    Case 1
                        sEditLink = u.BuildLink("../billing/worksheet_tm.aspx", "Source=3&BillingKey=" & u.OverrideNull(row("EntityKey"), 0), False)
                    Case 2
                        sEditLink = u.BuildLink("../billing/worksheet_ff.aspx", "Source=3&BillingKey=" & u.OverrideNull(row("EntityKey"), 0), False)
                    Case Else
                        sEditLink = u.BuildLink("../billing/worksheet_detail.aspx", "Source=3&BillingKey=" & u.OverrideNull(row("EntityKey"), 0), False)
                End Select
        End Select

        If sEditLink.Length > 0 Then
            ' The link opens in a new window and shows the edit icon from the current theme's
            ' image folder.
            Return "<a href=""" & sEditLink & """  target=""_blank"" ><img src=""../images/" & mlTheme & "/icon_edit.gif"" border=""0"" align=absmiddle></a>"
        Else
            Return "&nbsp;"
        End If
    End Function

    ''' <summary>
    ''' Returns the formatted reply total for quote slot 1 to 6, or N/A when that slot's Quote
    ''' column is empty or null. Slot 1 reads ReplyTotal and the others ReplyTotal2 to ReplyTotal6.
    ''' Any other slot number falls out of the Select, and the function returns Nothing.
    ''' </summary>
    Protected Function FormatReplyTotal(ByVal iQuoteNumber As Integer, ByVal row As DataRowView) As String
        Select Case iQuoteNumber
            Case 1
                If Len(u.OverrideNull(row("Quote1"), "")) = 0 Then
                    Return "N/A"
                Else
                    ' A null total is treated as 0 and formatted in the session culture with two
                    ' decimals.
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal"), 0, 2), s.Culture, 2).ToString
                End If
            Case 2
                If Len(u.OverrideNull(row("Quote2"), "")) = 0 Then
                    Return "N/A"
                Else
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal2"), 0, 2), s.Culture, 2).ToString
                End If
            Case 3
                If Len(u.OverrideNull(row("Quote3"), "")) = 0 Then
                    Return "N/A"
                Else
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal3"), 0, 2), s.Culture, 2).ToString
                End If
            Case 4
                If Len(u.OverrideNull(row("Quote4"), "")) = 0 Then
                    Return "N/A"
                Else
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal4"), 0, 2), s.Culture, 2).ToString
                End If
            Case 5
                If Len(u.OverrideNull(row("Quote5"), "")) = 0 Then
                    Return "N/A"
                Else
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal5"), 0, 2), s.Culture, 2).ToString
                End If
            Case 6
                If Len(u.OverrideNull(row("Quote6"), "")) = 0 Then
                    Return "N/A"
                Else
                    Return u.FormatCurrency(u.OverrideNull(row("ReplyTotal6"), 0, 2), s.Culture, 2).ToString
                End If
        End Select
    End Function
End Class
End Namespace
