' Serves the client's billing-worksheet screens: each public load or get function takes an
' ASObject request and returns an ASObject response. Each one runs initRequest, checks rights or
' row access, calls packageSetup only when the client has not flagged the package as loaded, then
' fills the shared data, db and dt state through addTable and data.Add before setResponse sends it
' back. db parameters are cleared before nearly every query so values from one call never reach
' the next. The private getData reads one worksheet and picks the extra sections to load from its
' BillingMethod. billingUpdatedRTN pushes real-time change notices for worksheets and invoices.
Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing
Partial Public Class Worksheet
    Inherits GALTEVIO.Framework.RemoteObjectHandler

    ''' <summary>
    ''' Passes the current request's companyKey and userKey to the shared overload, so handler code
    ''' only needs the entity key.
    ''' </summary>
    Private Sub billingUpdatedRTN(ByVal entityKey As Long, Optional ByVal entity As RTNUpdateEntity = RTNUpdateEntity.Worksheet, Optional ByVal isDeleted As Boolean = False)
        billingUpdatedRTN(companyKey, userKey, entityKey, entity, isDeleted)
    End Sub
    ''' <summary>
    ''' Shared so it can be called without a handler instance. It sends entityKey and isDeleted
    ''' under a channel name picked from entity: for example, Invoice with key 42 sends
    ''' "billing.invoice" with {entityKey: 42, isDeleted: False}. Any other enum value leaves the
    ''' name empty, and the call is still made.
    ''' </summary>
    Public Shared Sub billingUpdatedRTN(ByVal companyKey As Long, ByVal loggedUserKey As Long, ByVal entityKey As Long, Optional ByVal entity As RTNUpdateEntity = RTNUpdateEntity.Worksheet, Optional ByVal isDeleted As Boolean = False)
        Dim utils As New GALTEVIO.Framework.Utilities
        Dim data As New ASObject
        data("entityKey") = entityKey
        data("isDeleted") = isDeleted
        Dim rtnEntity As String = ""
        Select Case entity
            Case RTNUpdateEntity.Worksheet
                rtnEntity = "billing.worksheet"
            Case RTNUpdateEntity.Invoice
                rtnEntity = "billing.invoice"
        End Select

        utils.realTimeNotification(companyKey, loggedUserKey, rtnEntity, data)
    End Sub

    ''' <summary>
    ''' A blank billingKey becomes 0 before the tBilling row-access check. After the check, the
    ''' private getData fills the worksheet sections.
    ''' </summary>
    Public Function loadModule(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim billingKey As Long = u.OverrideBlank(parms("billingKey"), 0)
        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        ' The third argument is a comma-separated list of rights and the fourth a list of company
        ' preferences; the fifth names the screen package being set up.
        If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice,billingviewinvoice,billingdeleteworksheet,billingaddtran,billingwriteofftran,billingtransfertran,useActivities", "UseClass,RequireClasses,AllowTransferDate,MultiCurrency,CurrencyID,UseApprovalComments,RequireApprovalComments,RequireWriteOffReason,ARInvoiceToPostingDate,TrackOvertime,AvalaraEnabled,DefaultARApprover", "editBillingWorksheet")

        getData(billingKey)
        Return setResponse()
    End Function
    Public Function loadPrint(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not loaded("loaded") Then packageSetup(data, , , , "printBillingWorksheet")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Checks only the billingviewinvoice right, not access to a single row. It runs one
    ''' company-wide base query four times, split by BillingMethod 0 to 3 into four tables, each
    ''' ordered by BillingID.
    ''' </summary>
    Public Function loadDash(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not hasRight("billingviewinvoice") Then Return setResponseAccessDenied()
        If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice,billingviewinvoice,billingdeleteworksheet,billingaddtran", "UseClass,RequireClasses")
        ' The inner join to tCompany keeps only worksheets whose client exists; the left join
        ' keeps worksheets with no project.
        Dim sSQL As String = "SELECT *, p.ProjectNumber + ' - ' + p.ProjectName AS ProjectFullName, c.CustomerID + ' - ' + c.CompanyName AS ClientFullName FROM tBilling b (nolock) INNER JOIN tCompany c (nolock) ON b.ClientKey = c.CompanyKey LEFT JOIN tProject p (nolock) ON b.ProjectKey = p.ProjectKey WHERE  b.CompanyKey = " & companyKey.ToString
        ' No parameters are needed here, but stale ones from an earlier call must not be sent
        ' along with these text commands.
        db.RemoveParameters()
        addTable(db.ExecuteDataTable(CommandType.Text, sSQL & " AND b.BillingMethod = 0 ORDER BY BillingID"), "billingWorksheetsMaster")
        addTable(db.ExecuteDataTable(CommandType.Text, sSQL & " AND b.BillingMethod = 1 ORDER BY BillingID"), "billingWorksheetsTM")
        addTable(db.ExecuteDataTable(CommandType.Text, sSQL & " AND b.BillingMethod = 2 ORDER BY BillingID"), "billingWorksheetsFF")
        addTable(db.ExecuteDataTable(CommandType.Text, sSQL & " AND b.BillingMethod = 3 ORDER BY BillingID"), "billingWorksheetsRetainer")
        Return setResponse()

    End Function
    ''' <summary>
    ''' Gathers the lookups the worksheet settings form needs: payment terms, reviewers, addresses,
    ''' line formats, and the advance-billing and default sales GL accounts.
    ''' </summary>
    Public Function loadWorksheetSettings(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice,billingviewinvoice", "UseClass,RequireClasses,MultiCurrency,CurrencyID,EnableInvoiceEstimateLayouts,AvalaraEnabled")
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        addTable(db.ExecuteDataTable("spPaymentTermsGetByCompany"), "terms")
        ' Blank approver and GL company keys become 0, and the RestrictToGLCompany preference
        ' defaults to False.
        addTable(getReviewers(u.OverrideBlank(parms("approverKey"), 0L), u.OverrideBlank(parms("glCompanyKey"), 0L), u.OverrideBlank(permissions.Pref("RestrictToGLCompany"), False)), "reviewers")
        addTable(getAddressList(u.OverrideBlank(parms("addressKey"), 0L), u.OverrideBlank(parms("clientKey"), 0L), u.OverrideBlank(parms("primaryContactKey"), 0L)), "addressList")
        data.Add("lineFormats", getLineFormat)

        Dim advBillAccountNumber As String = ""
        Dim advBillAccountName As String = ""
        Dim salesAccountNumber As String = ""
        Dim salesAccountName As String = ""
        ' These defaults are what the client receives when a lookup below finds no row.
        Dim advBillAccountKey As Long = 0
        Dim salesAccountKey As Long = 0

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        ' AdvBillAccountKey comes from the company preference row. The account number and name are
        ' fetched only when that key is above 0.
        Dim row As DataRow = db.ExecuteDataRow("sptPreferenceGet")
        If db.Populated Then
            advBillAccountKey = u.OverrideNull(row("AdvBillAccountKey"), 0L)
        End If
        If advBillAccountKey > 0 Then
            db.RemoveParameters()
            db.AddParameter("@GLAccountKey", advBillAccountKey)
            row = db.ExecuteDataRow("sptGLAccountGet")
            If db.Populated Then
                advBillAccountNumber = u.OverrideNull(row("AccountNumber"), "")
                advBillAccountName = u.OverrideNull(row("AccountName"), "")
            End If
        End If

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        ' A missing clientKey is sent as 0, so the procedure gets the company default without a
        ' client.
        db.AddParameter("@ClientKey", u.OverrideBlank(parms("clientKey"), 0L))
        row = db.ExecuteDataRow("spGetDfltSalesGLAcctRow")
        If db.Populated Then
            salesAccountKey = u.OverrideNull(row("GLAccountKey"), 0L)
            salesAccountNumber = u.OverrideNull(row("AccountNumber"), "")
            salesAccountName = u.OverrideNull(row("AccountName"), "")
        End If

        ' All six values are always added, empty or 0 when not found, so the client can read them
        ' without checking whether they exist.
        data.Add("advBillAccountKey", advBillAccountKey)
        data.Add("advBillAccountNumber", advBillAccountNumber)
        data.Add("advBillAccountName", advBillAccountName)
        data.Add("salesAccountKey", salesAccountKey)
        data.Add("salesAccountNumber", salesAccountNumber)
        data.Add("salesAccountName", salesAccountName)


        Return setResponse()
    End Function
    ''' <summary>
    ''' Returns labor and, in most display modes, expense budget summaries for a project or campaign
    ''' worksheet.
    ''' </summary>
    Public Function loadBudgetSummary(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim ProjectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0L)
        Dim BillingKey As Long = u.OverrideBlank(parms("BillingKey"), 0L)
        Dim CampaignKey As Long = u.OverrideBlank(parms("CampaignKey"), 0L)

        Dim session As New DBSession
        If Not checkAccess("tBilling", BillingKey) Then Return setResponseAccessDenied()

        If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice,billingviewinvoice", "UseClass,RequireClasses")
        ' The user's session must be loaded before its ApprovedBudget_Mode value can be read; that
        ' value defaults to 1.
        session.Load("user", userKey)

        Dim DisplayMode As Integer = u.OverrideBlank(session.Session("ApprovedBudget_Mode", 1L))

        ' A worksheet with only a campaign forces mode 0. For example, ProjectKey 0 and
        ' CampaignKey 7 give mode 0, so the expenses table is also added.
        If (ProjectKey = 0 And CampaignKey > 0) Then
            DisplayMode = 0
        End If

        data.Add("UseBillingTitles", u.OverrideBlank(permissions.Pref("UseBillingTitles"), False))
        data.Add("DisplayMode", DisplayMode)
        addTable(getLaborData(DisplayMode, ProjectKey, BillingKey, 0, CampaignKey), "labor")
        ' Mode 1 returns labor only.
        If DisplayMode <> 1 Then
            addTable(getBudgetSummaryExpenses(ProjectKey, BillingKey, CampaignKey), "expenses")
        End If

        Return setResponse()
    End Function
    ''' <summary>
    ''' Builds the transaction grid for a worksheet, with Avalara tax amounts filled in when needed,
    ''' plus labor, totals and write-off reasons.
    ''' </summary>
    Public Function loadTransactionDetail(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim billing As ASObject = CType(parms("billingWorksheet"), ASObject)
        Dim options As ASObject = CType(parms("transactionOptions"), ASObject)
        Dim billingKey As Long = u.OverrideBlank(billing("BillingKey"), 0L)
        Dim LaborDisplayKey As Integer = u.OverrideBlank(options("LaborDisplayKey"), 0L)
        Dim ProjectKey As Long = u.OverrideBlank(billing("ProjectKey"), 0L)
        ' The defaults are -1 for LaborStatusKey and LaborKey and 4 for GroupByKey, so an empty
        ' options object groups by TaskID.
        Dim LaborStatusKey As Integer = u.OverrideBlank(options("LaborStatusKey"), -1L)
        Dim LaborDisplayDesc As String = u.OverrideBlank(options("LaborDisplayDesc"), "Task")
        Dim LaborKey As Long = u.OverrideBlank(options("LaborKey"), -1L)
        Dim GroupByKey As Integer = u.OverrideBlank(options("GroupByKey"), 4L)
        Dim groupBy As String = ""

        ' The Avalara preference is read as a number, and any nonzero value counts as enabled. The
        ' auto-calculate flag is read only in that case and otherwise stays False.
        Dim avaEnabled As Long = u.OverrideBlank(prefs.GetPreference(companyKey, "AvalaraEnabled"), 0L, "")
        Dim avaDisableAutoCalc As Boolean = False
        If avaEnabled <> 0 Then
            avaDisableAutoCalc = u.OverrideBlank(prefs.GetPreference(companyKey, "AvalaraDisableAutoCalculate"), False, "")
        End If


        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice,billingviewinvoice,adminviewcostrate,billingedittran,adminUserSettings,prjAccessAny,billingtransfertran,billingtransfertrannonbillable,billingwriteofftran", "UseClass,RequireClasses,UseBillingTitles,AllowTransferDate,RequireWriteOffReason,RequireTasks,TrackOvertime", "billingTransactions")

        ' Maps the numeric GroupByKey to a column name. Values outside 1 to 6 leave groupBy empty.
        Select Case GroupByKey
            Case 1
                groupBy = "Description"
            Case 2
                groupBy = "TransactionDate"
            Case 3
                groupBy = "ItemName"
            Case 4
                groupBy = "TaskID"
            Case 5
                groupBy = "TypeName"
            Case 6
                groupBy = "Title"

        End Select
        ' dt is the shared table field. It holds the transactions until they are added below, and
        ' is then reused for write-off reasons.
        dt = getTransactionDetailData(billingKey, LaborStatusKey, LaborDisplayDesc, LaborKey, groupBy, "TransactionDate")

        If avaEnabled <> 0 Then
            ' For an advance-bill worksheet (AdvanceBill = 1), all three sales tax amounts on
            ' every row are set to 0 and no tax service call is made.
            If (u.OverrideBlank(billing("AdvanceBill"), 0L, "") = 1) Then
                For Each dr As DataRow In dt.Rows
                    dr("SalesTaxAmount") = 0
                    dr("SalesTax1Amount") = 0
                    dr("SalesTax2Amount") = 0
                Next
            Else
                ' Otherwise taxes are requested from Avalara using the worksheet's from and to
                ' addresses, unless automatic calculation is turned off, in which case the stored
                ' amounts stay.
                If Not avaDisableAutoCalc Then
                    Dim responseAddresses As ASObject
                    Dim fromAddress, toAddress As ASObject
                    Dim resp As AvaTaxResponse
                    responseAddresses = getAvalaraAddresses(billingKey)
                    fromAddress = CType(responseAddresses.Item("FromAddress"), ASObject)
                    toAddress = CType(responseAddresses.Item("ToAddress"), ASObject)
                    resp = getAvalaraTaxes(billingKey, fromAddress, toAddress, dt)
                    ' If the response has no "lines" entry, the table is left as it was.
                    If resp.resp.ContainsKey("lines") Then
                        For Each dr As DataRow In dt.Rows
                            ' Rows are matched to tax lines by an itemCode of Type and TranKey
                            ' joined with "|": a row with Type T and TranKey 15 matches itemCode
                            ' "T|15". Only SalesTaxAmount is replaced, the first matching line
                            ' wins, and rows with no match keep their value.
                            Dim connectKey As String = dr("Type") & "|" & dr("TranKey")
                            For i As Integer = 0 To resp.resp("lines").Length - 1
                                Dim line As ASObject = resp.resp("lines")(i)
                                If line("itemCode") = connectKey Then
                                    dr("SalesTaxAmount") = u.OverrideBlank(line("tax"), 0R, "", 2)
                                    Exit For
                                End If
                            Next
                        Next
                    End If
                End If
            End If
        End If

        addTable(dt, "transactions")

        ' LaborDisplayKey is passed in the same position where loadBudgetSummary passes its
        ' DisplayMode.
        addTable(getLaborData(LaborDisplayKey, ProjectKey, billingKey, 0, 0), "labor")
        addWorksheetTotals(billingKey)

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        dt = db.ExecuteDataTable("sptWriteOffReasonGetActiveList")
        addTable(dt, "writeOffReasons")

        Return setResponse()
    End Function
    ''' <summary>
    ''' Access is checked against the project with the billingaddtran right, not against a
    ''' worksheet. A tranStatus above 255 makes CByte throw an OverflowException.
    ''' </summary>
    Public Function loadAddTransactions(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0L)
        Dim tranStatus As Byte = CByte(u.OverrideBlank(parms("tranStatus"), 0L))
        Dim endDate As String = u.OverrideBlank(parms("endDate"), "")
        If Not checkAccess("tProject", projectKey, "billingaddtran") Then Return setResponseAccessDenied()

        If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice,billingviewinvoice,billingaddtran", "UseClass,RequireClasses")
        addTable(getAddTransactionsData(projectKey, 0, tranStatus, endDate), "transactions")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Loads only the mass-change package and the company's active write-off reasons.
    ''' </summary>
    Public Function loadMassChange(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice,billingviewinvoice", "UseClass,RequireClasses,RequireWriteOffReason")
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        dt = db.ExecuteDataTable("sptWriteOffReasonGetActiveList")
        addTable(dt, "writeOffReasons")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Only runs package setup for the project invoices screen; no data is loaded.
    ''' </summary>
    Public Function loadProjectInvoices(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Only runs package setup for the project worksheets screen; no data is loaded.
    ''' </summary>
    Public Function loadProjectWorksheets(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Reads the keys from the worksheet object the client sends, not from the database.
    ''' FixedFeeDisplay or Status values above 255 make CByte throw an OverflowException.
    ''' </summary>
    Public Function loadFixedFee(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim billing As ASObject = parms("billingWorksheet")
        Dim billingKey As Long = u.OverrideBlank(billing("BillingKey"), 0L)
        Dim ProjectKey As Long = u.OverrideBlank(billing("ProjectKey"), 0L)
        Dim CampaignKey As Long = u.OverrideBlank(billing("CampaignKey"), 0L)
        Dim estimateKey As Long = u.OverrideBlank(billing("EstimateKey"), 0L)
        Dim fixedFeeDisplay As Byte = CByte(u.OverrideBlank(billing("FixedFeeDisplay"), 0L))
        Dim status As Byte = CByte(u.OverrideBlank(billing("Status"), 0L))

        If Not checkAccess("tBilling", u.OverrideBlank(billing("BillingKey"), 0L)) Then Return setResponseAccessDenied()

        If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice,billingviewinvoice,billingdeleteworksheet,billingaddtran", "UseClass,RequireClasses")
        ' estimateData is added before getDataFF, which adds the fixed-fee sections for the same
        ' keys.
        data.Add("estimateData", getEstimateData(ProjectKey, estimateKey, billingKey, CampaignKey))
        getDataFF(ProjectKey, estimateKey, billingKey, CampaignKey, fixedFeeDisplay, status)
        Return setResponse()
    End Function
    ''' <summary>
    ''' The reviewer list is built for the current user, with no GL company and no restriction.
    ''' </summary>
    Public Function loadNewBillingWorksheet(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        If Not loaded("loaded") Then packageSetup(data, , "billingeditinvoice,billingviewinvoice,billingdeleteworksheet,billingaddtran", "UseClass,RequireClasses,UseOffice,RequireOffice,UseBillingTitles,UseGLCompany,RestrictToGLCompany,RequireGLCompany,MultiCurrency,CurrencyID,EnableInvoiceEstimateLayouts", "addBillingWorksheet")
        addTable(getReviewers(userKey, 0, False), "reviewers")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Refreshes a worksheet without package setup, with the same access check as loadModule.
    ''' </summary>
    Public Function getData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim billingKey As Long = u.OverrideBlank(parms("billingKey"), 0L)
        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        getData(billingKey)
        Return setResponse()
    End Function
    ''' <summary>
    ''' Loads one worksheet by key, logs an app-history entry, then adds sections that depend on its
    ''' parent or child role and its BillingMethod.
    ''' </summary>
    Private Sub getData(ByVal billingKey As Long)
        db.RemoveParameters()
        db.AddParameter("@BillingKey", billingKey)
        Dim row As DataRow = db.ExecuteDataRow("sptBillingGet")
        If db.Populated Then
            ' A worksheet is a parent when ParentWorksheet is nonzero and a child when
            ' ParentWorksheetKey is above 0, so these are two separate tests.
            Dim parentWorksheet As Boolean = (u.OverrideBlank(row("ParentWorksheet"), 0L, "") <> 0)
            Dim childWorksheet As Boolean = (u.OverrideBlank(row("ParentWorksheetKey"), 0L, "") > 0)
            Dim billingId As String = u.OverrideBlank(row("BillingID"))
            Dim status As Byte = CByte(u.OverrideBlank(row("Status"), 0L, ""))
            Dim billingMethod As Integer = u.OverrideBlank(row("BillingMethod"), 0L, "")
            Dim projectKey As Long = u.OverrideBlank(row("ProjectKey"), 0L, "")
            Dim estimateKey As Long = u.OverrideBlank(row("EstimateKey"), 0L, "")
            Dim clientName As String = u.OverrideBlank(row("ClientName"))
            Dim DefaultARLineFormat As Integer = u.OverrideBlank(row("DefaultARLineFormat"), 0L, "")
            Dim FixedFeeDisplay As Byte = CByte(u.OverrideBlank(row("FixedFeeDisplay"), 0L, ""))
            Dim CampaignKey As Long = u.OverrideBlank(row("CampaignKey"), 0L, "")
            prefs.logAppHistory(companyKey, userKey, "Billing Worksheets", "billing.worksheets.edit", billingKey, "Worksheet " & billingId, clientName, "i-billing", False)

            data.Add("billingWorksheet", u.getASObjectFromDataRow(row))
            ' Read once here and passed to setUnappliedInvoices in both branches below.
            Dim unappliedAdvanceOption As Long = getUnappliedAdvanceOption()

            ' Both branches set unapplied invoices; only a parent also adds its child worksheets,
            ' sorted by DisplayOrder.
            If parentWorksheet Then
                db.RemoveParameters()
                db.AddParameter("@BillingKey", billingKey)
                Dim childWorksheets As DataView = db.ExecuteDataView("sptBillingGetList")
                childWorksheets.Sort = "DisplayOrder"
                addTable(childWorksheets.ToTable, "childWorksheets")
                setUnappliedInvoices(billingKey, status, unappliedAdvanceOption)
            Else
                setUnappliedInvoices(billingKey, status, unappliedAdvanceOption)
            End If
            Dim transDiclabel As String = ""
            ' The comments name the methods: 0 master, 1 time and expenses, 2 fixed fee, 3
            ' retainer. Retainer and unknown methods add nothing beyond the worksheet row.
            Select Case billingMethod
                Case 0 'master
                    setInvoiceData(billingKey, projectKey, childWorksheet, CampaignKey)
                    setChildWorksheets(billingKey)
                Case 1 ' time and expenses
                    setOtherWorksheetData(billingKey)
                    setInvoiceData(billingKey, projectKey, childWorksheet, CampaignKey)
                    If childWorksheet Then setChildInvoice(billingKey)
                    ' Scans every line format; the last one whose key equals DefaultARLineFormat
                    ' gives the label. If none match, an empty label is sent.
                    For Each d As ASObject In getLineFormat()
                        If d("LineFormatKey") = DefaultARLineFormat Then
                            transDiclabel = d("LineFormatDesc")
                        End If
                    Next
                    data.Add("LineFormatDesc", transDiclabel)

                Case 2 'fixed fee
                    setOtherWorksheetData(billingKey)
                    setInvoiceData(billingKey, projectKey, childWorksheet, CampaignKey)
                    If childWorksheet Then setChildInvoice(billingKey)
                Case 3 ' retainer
            End Select
        Else
            ' No worksheet row for the key: an error is added and no sections are loaded.
            appendError("-1", "row")
        End If
    End Sub
    ''' <summary>
    ''' Same keys as loadFixedFee, but without package setup, and it can first clear the worksheet's
    ''' saved fixed-fee rows.
    ''' </summary>
    Public Function getDataFF(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim billing As ASObject = parms("billingWorksheet")
        Dim billingKey As Long = u.OverrideBlank(billing("BillingKey"), 0L)
        Dim ProjectKey As Long = u.OverrideBlank(billing("ProjectKey"), 0L)
        Dim CampaignKey As Long = u.OverrideBlank(billing("CampaignKey"), 0L)
        Dim estimateKey As Long = u.OverrideBlank(billing("EstimateKey"), 0L)
        Dim fixedFeeDisplay As Byte = CByte(u.OverrideBlank(billing("FixedFeeDisplay"), 0L))
        Dim status As Byte = CByte(u.OverrideBlank(billing("Status"), 0L))
        Dim clearCurrent As Boolean = u.OverrideBlank(parms("clearCurrent"), False)

        If Not checkAccess("tBilling", billingKey) Then Return setResponseAccessDenied()

        ' The delete runs only after the access check passes and only when clearCurrent is True.
        ' The estimate data and fixed-fee sections are then rebuilt from scratch.
        If clearCurrent Then
            Dim sql As String = "DELETE FROM tBillingFixedFee WHERE BillingKey = " & billingKey
            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, sql, True)
        End If
        data.Add("estimateData", getEstimateData(ProjectKey, estimateKey, billingKey, CampaignKey))
        getDataFF(ProjectKey, estimateKey, billingKey, CampaignKey, fixedFeeDisplay, status)
        Return setResponse()
    End Function
End Class
End Namespace
