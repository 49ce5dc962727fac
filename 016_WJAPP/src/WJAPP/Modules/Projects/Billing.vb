' Serves the project billing worksheet. It loads a project's work-in-progress tabs, transactions,
' invoices and amounts, and it applies the chosen action to the selected transactions: bill, write
' off, mark as billed, hold, transfer, change transfer date, close orders or undo. Each request
' handler starts with initRequest, reads its input from parms, fills data and ends with
' setResponse. Batch actions share one path: getKeys copies the selection into # temp tables and
' runs spProcessWIPWorksheetGetTabKeys, then the handler reads #tProcWIPKeys on the same open
' connection, processes each key, mostly rolls up the projects and logs rows through
' logTransacations. Billing with Avalara enabled continues into calculateTaxesAvalara.
Imports System.Math
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Namespace WJAPP.Modules.Projects
''' <summary>
''' The only state kept between method calls is transactionCount, which getKeys sets and the
''' handlers that call it report. Everything else is read from parms and written to data within a
''' single request.
''' </summary>
Public Class Billing
    Inherits RemoteObjectHandler

#Region "Tab Constants"
    ''' <summary>
    ''' These are values of the TabIndex the client sends. loadBilling compares TabIndex with
    ''' kTabAll. The StatusTab literals 7 and 2 it filters on have the same values as
    ''' kTabTransferredAdj and kTabBilled.
    ''' </summary>
    Const kTabUnbilled As Integer = 0                '= Unbilled
    Const kTabUnapproved As Integer = 1          '= Unapproved
    Const kTabBilled As Integer = 2              '= Billed
    Const kTabMarkedAsBilled As Integer = 3      '= MarkAsBilled
    Const kTabWriteOff As Integer = 4            '= WriteOff
    Const kTabOnHold As Integer = 5              '= OnHold
    Const kTabTransferred As Integer = 6         '= Transferred
    Const kTabTransferredAdj As Integer = 7      '= Transferred to Adjustments
    Const kTabAll As Integer = 8               '= All Tab
#End Region

#Region "Billing Status"
    Const kBillingStatusUnapproved As String = "Unapproved"
    Const kBillingStatusBilled As String = "Billed"
    Const kBillingStatusUnbilled As String = "UnBilled"
    Const kBillingStatusWriteOff As String = "Writeoff"
#End Region

    ''' <summary>
    ''' Holds the number of selected rows that getKeys last copied into a temp table. Each getKeys
    ''' loop resets it to 0 before counting, so three selected rows give 3. Handlers that call
    ''' getKeys return it as TransactionTotal.
    ''' </summary>
    Private transactionCount As Long

    '		Billing.loadBilling
    '***************************
    Function loadBilling(ByVal request As ASObject) As ASObject

        ' Builds everything the billing screen needs for one project in a single response: rights,
        ' preferences and the saved session entry through packageSetup, the grouping choices, the
        ' project header, the tab summary, the transaction grid, default time-and-materials
        ' options, write-off reasons, estimate amounts and unbilled totals. If checkAccess fails,
        ' it returns the access-denied response before any project data is read.
        If Not initRequest(request) Then Return response

        Dim mlProjectKey As Long
        ' A blank or missing ProjectKey becomes 0 and still has to pass checkAccess like any other
        ' key.
        mlProjectKey = Utilities.OverrideBlank(parms("ProjectKey"), 0)


        If Not checkAccess("tProject", mlProjectKey) Then
            Return setResponseAccessDenied()
        End If
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '-- User settings are passed in because each new release requires 
        '-- personal user settings to be added to this object 
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        ' Add the settings (Options) that are needed.

        Dim lsRightsToGet As String = "adminUserSettings,billingeditinvoice,billingwriteofftran,billingtransfertran,billingunwriteofftran,billingedittran,adminviewcostrate,prjViewTranAdjusted,billingenterlabornet,prjAccessAny"

        ' The names in these lists are read back below through data("init")("prefs"),
        ' data("init")("rights") and data("init")("session"). Any name used further down must stay
        ' in these lists.
        Dim lsPrefsToGet As String = "UseClass,RequireClasses,DefaultClassKey,UseTasks,RequireTasks,UseBillingTitles,FirstMonth,TrackOvertime"
        lsPrefsToGet += ",AllowTransferDate,DefaultARLineFormat,TrackWIP,UndoWOAfterWIP,ShowServicesOnGrid,ReqServiceOnTime,MultiCurrency,EnableInvoiceEstimateLayouts,RequireWriteOffReason"

        Dim lsSessionsToGet As String = "prjbillTransactions"

        ' The data("init") lookups further down read what this call puts into data, so it must run
        ' before them.
        packageSetup(data, "", lsRightsToGet, lsPrefsToGet, lsSessionsToGet)

        '' Get Right
        db.RemoveParameters()
        ' sptRightAssignedGet reports the billingenterlabornet right through its return value.
        ' That value is sent unchanged as data("billingenterlabornet").
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@RightID", "billingenterlabornet")
        db.ExecNonQuery(CommandType.StoredProcedure, "sptRightAssignedGet")
        Dim lnRightBillingEnterLaborNet As Long = db.ReturnValue
        data.Add("billingenterlabornet", lnRightBillingEnterLaborNet)


        ' GroupBy, GroupBy2 and PostedOnly fall back to 0 when blank, and ViewSelected starts at
        ' 1.
        Dim lnGroupBy As Long = Utilities.OverrideBlank(parms("GroupBy"), 0)
        Dim lnGroupBy2 As Long = Utilities.OverrideBlank(parms("GroupBy2"), 0)
        Dim lnPostedOnly As Long = Utilities.OverrideBlank(parms("PostedOnly"), 0)
        Dim lnViewSelected As Long = 1

        ' A GroupBy of -1 means the grouping, view and posted-only choices come from the
        ' prjbillTransactions session entry instead of the request. If any exception occurs while
        ' walking that nested path, all four values go back to the defaults 0, 0, 1 and 0.
        If lnGroupBy = -1 Then
            Try
                lnGroupBy = Utilities.OverrideBlank(data("init")("session")("prjbillTransactions")("GroupBy"), 0)
                lnGroupBy2 = Utilities.OverrideBlank(data("init")("session")("prjbillTransactions")("GroupBy2"), 0)
                lnViewSelected = Utilities.OverrideBlank(data("init")("session")("prjbillTransactions")("ViewSelected"), 1)
                lnPostedOnly = Utilities.OverrideBlank(data("init")("session")("prjbillTransactions")("PostedOnly"), 0)
            Catch ex As Exception
                lnGroupBy = 0
                lnGroupBy2 = 0
                lnViewSelected = 1
                lnPostedOnly = 0
            End Try
        End If

        ' The effective settings are sent back, including values restored from the session, so the
        ' client knows the grouping actually used.
        data.Add("GroupBy", lnGroupBy)
        data.Add("GroupBy2", lnGroupBy2)
        data.Add("ViewSelected", lnViewSelected)
        data.Add("PostedOnly", lnPostedOnly)

        '' Get project's information   
        Dim lProject As ASObject = getProjectInfo(mlProjectKey)
        ' The project row is also read below for Opportunity, DefaultARLineFormat, ClassKey,
        ' ClassID, ClassName and GLCompanyKey.
        data.Add("project", lProject)

        db.RemoveParameters()
        ' The tab summary receives GroupBy after any session override. StartDate, EndDate and
        ' TabIndex come straight from the request, and both dates pass through Utilities.DBValue.
        db.AddParameter("@ProjectKey", Utilities.OverrideBlank(parms("ProjectKey"), 0))
        db.AddParameter("@GroupBy", lnGroupBy)
        db.AddParameter("@StartDate", Utilities.DBValue(Utilities.OverrideBlank(parms("StartDate"), "")))
        db.AddParameter("@EndDate", Utilities.DBValue(Utilities.OverrideBlank(parms("EndDate"), "")))
        db.AddParameter("@TabIndex", Utilities.OverrideBlank(parms("TabIndex"), 0))


        Dim dt = db.ExecuteDataTable("spProcessWIPWorksheetGetTab")
        data.Add("billingdata", dt)

        '' Get transactions
        db.AddParameter("@TaskKey", 0)
        ' RemoveParameters is not called before this block. spProcessWIPWorksheetGetTabDetails
        ' therefore receives the project, grouping, date and tab parameters set above together
        ' with these task, entity, show-all and posted-only parameters.
        db.AddParameter("@Entity", "")
        db.AddParameter("@EntityKey", 0)
        db.AddParameter("@ShowAll", 1)
        db.AddParameter("@PostedOnly", lnPostedOnly)

        dt = db.ExecuteDataTable("spProcessWIPWorksheetGetTabDetails")

        ' On the All tab the detail rows are filtered in memory. A StatusTab of 7 is hidden from
        ' users without prjViewTranAdjusted, and a StatusTab of 2 is hidden when the project's
        ' Opportunity flag is 1. A null StatusTab becomes -1 and the row is always kept.
        If Utilities.OverrideBlank(parms("TabIndex"), 0) = kTabAll Then
            Dim blnRightToAdjustments As Boolean = Utilities.OverrideBlank(data("init")("rights")("prjViewTranAdjusted"), False)
            Dim blnProjectHasOpportunity As Boolean = Utilities.OverrideBlank(lProject("Opportunity"), 0) = 1
            ' The loop walks from the last row to the first so RemoveAt never shifts a row that is
            ' still to be visited. With 5 rows, removing index 3 leaves indexes 0 to 2 where they
            ' were.
            For i As Integer = dt.Rows.Count - 1 To 0 Step -1
                Dim lnStatusTab As Integer = Utilities.OverrideBlank(dt.Rows(i)("StatusTab"), -1)
                If (lnStatusTab = 7 AndAlso Not blnRightToAdjustments) OrElse
                    (lnStatusTab = 2 AndAlso blnProjectHasOpportunity) Then

                    dt.Rows.RemoveAt(i)
                End If
            Next
        End If

        ' The table is stored here, before the cost masking below. The same DataTable object is
        ' the one in data, so the masking still reaches the response.
        data.Add("transactions", dt)

        ' Without the adminviewcostrate right, every LABOR row's TotalCost and TotalCostNet are
        ' overwritten with BillableCost. A labor row with cost 40.00 and billable 95.00 therefore
        ' goes out showing 95.00 in all three columns. Non-labor rows keep their actual costs.
        If Utilities.OverrideBlank(data("init")("rights")("adminviewcostrate"), False) = False Then
            ' Blank out cost rate for Labor that they shouldn't be able to see
            For Each dr As DataRow In dt.Rows
                If dr("Type") = "LABOR" Then
                    dr("TotalCost") = dr("BillableCost")
                    dr("TotalCostNet") = dr("BillableCost")
                End If
            Next
        End If

        ' These are the defaults for billing and transfers: both dates set to today, 100 percent,
        ' and a rollup format and class taken from the project when it has them, otherwise from
        ' company preferences.
        Dim lTMOptions As ASObject = New ASObject
        lTMOptions("PostingDate") = Today()
        lTMOptions("TransferDate") = Today()
        lTMOptions("BillPercent") = 100
        ' getProjectInfo turns a client with no DefaultARLineFormat, or a project with no client,
        ' into -1. Here -1 means the DefaultARLineFormat preference is used instead.
        If Utilities.OverrideBlank(lProject("DefaultARLineFormat"), -1) = -1 Then
            lTMOptions("Rollup") = Utilities.OverrideBlank(data("init")("prefs")("DefaultARLineFormat"), 0)
        Else
            lTMOptions("Rollup") = Utilities.OverrideBlank(lProject("DefaultARLineFormat"), 0)
        End If
        ' A project without a class uses the DefaultClassKey preference. The class ID and name are
        ' then read through sptClassGet and stay unset if no row is found. When the preference is
        ' 0, only ClassKey is sent.
        If Utilities.OverrideBlank(lProject("ClassKey"), 0) = 0 Then
            lTMOptions("ClassKey") = Utilities.OverrideBlank(data("init")("prefs")("DefaultClassKey"), 0)
            If lTMOptions("ClassKey") > 0 Then
                db.RemoveParameters()
                db.AddParameter("@ClassKey", Utilities.OverrideBlank(lTMOptions("ClassKey"), 0))
                Dim dr As DataRow = db.ExecuteDataRow("sptClassGet")
                If db.Populated Then
                    lTMOptions("ClassID") = Utilities.OverrideNull(dr("ClassID"), "")
                    lTMOptions("ClassName") = Utilities.OverrideNull(dr("ClassName"), "")
                End If
            End If
        Else
            lTMOptions("ClassKey") = Utilities.OverrideBlank(lProject("ClassKey"), 0)
            lTMOptions("ClassID") = Utilities.OverrideBlank(lProject("ClassID"), "")
            lTMOptions("ClassName") = Utilities.OverrideBlank(lProject("ClassName"), "")
        End If
        lTMOptions("GLCompanyKey") = Utilities.OverrideBlank(lProject("GLCompanyKey"), 0)
        data.Add("tmoptions", lTMOptions)

        ' Get the list of write off reason codes.
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        ' These are the company's active write-off reasons for the client to choose from. The
        ' chosen WriteOffReasonKey reaches spProcessWIPWorksheet through processWorkSheet.
        dt = db.ExecuteDataTable(CommandType.StoredProcedure, "sptWriteOffReasonGetActiveList")
        data.Add("writeoffreasons", dt)


        'Get all project's amounts. 
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", mlProjectKey)
        db.AddParameter("@EstimateKey", 0)

        ' EstimateKey 0 is passed, so no single estimate is named. loadExistingInvoices makes the
        ' same call for its projectamounts.
        dt = db.ExecuteDataTable(CommandType.StoredProcedure, "sptProjectGetEstimateDataForFF")
        data.Add("projectamounts", dt)

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@ProjectKey", mlProjectKey)

        ' The unbilled totals are scoped by both the company and the project.
        dt = db.ExecuteDataTable(CommandType.StoredProcedure, "sptProjectBillingGetUnbilledTotals")
        data.Add("unbilledtotals", dt)

        Return setResponse()

    End Function
    '		Billing.refreshSummary
    '****************************
    Function refreshSummary(ByVal request As ASObject) As ASObject

        ' Re-runs only loadBilling's tab summary query with the same five parameters and returns
        ' it as data("summary") instead of "billingdata". GroupBy is used as sent; a value of -1
        ' is not resolved from the session here.
        If Not initRequest(request) Then Return response

        Dim mlProjectKey As Long
        Dim dt As DataTable

        mlProjectKey = Utilities.OverrideBlank(parms("ProjectKey"), 0)
        If Not checkAccess("tProject", mlProjectKey) Then
            Return setResponseAccessDenied()
        End If

        ' This block sends the same parameter set that loadBilling sends for
        ' spProcessWIPWorksheetGetTab.
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", Utilities.OverrideBlank(parms("ProjectKey"), 0))
        db.AddParameter("@GroupBy", Utilities.OverrideBlank(parms("GroupBy"), 0))
        db.AddParameter("@StartDate", Utilities.DBValue(Utilities.OverrideBlank(parms("StartDate"), "")))
        db.AddParameter("@EndDate", Utilities.DBValue(Utilities.OverrideBlank(parms("EndDate"), "")))
        db.AddParameter("@TabIndex", Utilities.OverrideBlank(parms("TabIndex"), 0))

        dt = db.ExecuteDataTable("spProcessWIPWorksheetGetTab")
        data.Add("summary", dt)

        Return setResponse()

    End Function

    '		Billing.loadTransactions
    '***************************
    Function loadTransactions(ByVal request As ASObject) As ASObject

        ' Returns only the settings package, with no transaction rows and no checkAccess call. Its
        ' lists are shorter than loadBilling's: for example, the prjViewTranAdjusted right and the
        ' TrackOvertime, MultiCurrency and RequireWriteOffReason preferences are not requested.
        If Not initRequest(request) Then Return response

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '-- User settings are passed in because each new release requires 
        '-- personal user settings to be added to this object 
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Add the settings (Options) that are needed.
        Dim lsRightsToGet As String = "adminUserSettings,billingeditinvoice,billingwriteofftran,billingtransfertran,billingunwriteofftran,billingedittran,adminviewcostrate"

        Dim lsPrefsToGet As String = "UseClass,RequireClasses,DefaultClassKey,UseTasks,RequireTasks,UseBillingTitles,FirstMonth"
        lsPrefsToGet += ",AllowTransferDate,DefaultARLineFormat,TrackWIP,UndoWOAfterWIP,ShowServicesOnGrid,ReqServiceOnTime"

        Dim lsSessionsToGet As String = "prjbillTransactions"

        ' Only the entries named in the three lists above end up in data("init") for this
        ' response.
        packageSetup(data, "", lsRightsToGet, lsPrefsToGet, lsSessionsToGet)

        Return setResponse()

    End Function
    '		Billing.refreshTransactions
    '****************************
    Function refreshTransactions(ByVal request As ASObject) As ASObject

        ' Re-reads the transaction grid for one tab using the tab and filter parameters that
        ' loadBilling passes to spProcessWIPWorksheetGetTabDetails. The rows come back as the
        ' procedure produces them; the All-tab filtering and the labor cost masking happen only in
        ' loadBilling.
        If Not initRequest(request) Then Return response

        Dim mlProjectKey As Long

        mlProjectKey = Utilities.OverrideBlank(parms("ProjectKey"), 0)
        If Not checkAccess("tProject", mlProjectKey) Then
            Return setResponseAccessDenied()
        End If
        ' The first five parameters match the summary query, and the next four are the detail
        ' filters; they all go to one procedure call.
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", Utilities.OverrideBlank(parms("ProjectKey"), 0))
        db.AddParameter("@GroupBy", Utilities.OverrideBlank(parms("GroupBy"), 0))
        db.AddParameter("@StartDate", Utilities.DBValue(Utilities.OverrideBlank(parms("StartDate"), "")))
        db.AddParameter("@EndDate", Utilities.DBValue(Utilities.OverrideBlank(parms("EndDate"), "")))
        db.AddParameter("@TabIndex", Utilities.OverrideBlank(parms("TabIndex"), 0))

        db.AddParameter("@TaskKey", 0)
        db.AddParameter("@Entity", "")
        db.AddParameter("@EntityKey", 0)
        db.AddParameter("@ShowAll", 1)

        dt = db.ExecuteDataTable("spProcessWIPWorksheetGetTabDetails")
        data.Add("transactions", dt)

        Return setResponse()

    End Function
    '		Billing.loadExistingInvoices
    '**************************************
    Function loadExistingInvoices(ByVal request As ASObject) As ASObject

        ' Lists the project's invoices, each with a display label. For each invoice-and-project
        ' pair on those invoices that belongs to this project, it works out how much of the
        ' project's share is still open. Results come back as invoices, projectOpenAmt and
        ' projectamounts.
        If Not initRequest(request) Then Return response

        Dim lProjectKey As Long = Utilities.OverrideBlank(parms("ProjectKey"), 0)
        If Not checkAccess("tProject", lProjectKey) Then
            Return setResponseAccessDenied()
        End If

        ' The user's session is loaded here only for its Culture, which formats the invoice dates
        ' in the label.
        Dim session As New DBSession()
        session.Load("user", userKey)

        Dim sArrInvoiceKey As New ArrayList
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", Utilities.OverrideBlank(parms("ProjectKey"), 0))
        dt = db.ExecuteDataTable("sptInvoiceGetProjectList")
        ' This added column holds a label of the form "Invoice: " plus the number, "    Date: "
        ' plus the date formatted in the user's culture, and "  (Advance Bill)" when AdvanceBill
        ' is 1.
        dt.Columns.Add("InvoiceNumberDate", GetType(System.String))
        ' Iterating DefaultView yields DataRowView items. Writing through them updates the
        ' underlying rows of dt, which is the table returned as invoices.
        For Each dr In dt.DefaultView
            Dim sInvoiceNumberDate As String = "Invoice: "
            sInvoiceNumberDate += Utilities.OverrideNull(dr("InvoiceNumber"), "")
            sInvoiceNumberDate += "    Date: "
            sInvoiceNumberDate += Utilities.FormatDate(Utilities.OverrideNull(dr("InvoiceDate"), ""), session.Culture)
            If Utilities.OverrideNull(dr("AdvanceBill"), 0) = 1 Then
                sInvoiceNumberDate += "  (Advance Bill)"
            End If
            dr("InvoiceNumberDate") = sInvoiceNumberDate
            ' Each InvoiceKey is collected once. Rows for invoices 12, 12 and 15 give a list of 12
            ' and 15, which joins to "12,15" for the IN clause below.
            If sArrInvoiceKey.Contains(dr("InvoiceKey")) = False Then
                sArrInvoiceKey.Add(dr("InvoiceKey"))
            End If

        Next

        Dim sCommaInvoiceKeys As String = String.Join(",", sArrInvoiceKey.ToArray)

        Dim arrPprojectsInvoices As New ArrayList
        Dim arrPprojectsWithOpenAmt As New ArrayList

        ' With no invoices the joined string is empty, so the query and the open-amount work are
        ' skipped and projectOpenAmt is absent from the response.
        If sCommaInvoiceKeys.Length > 0 Then
            Dim sql As String
            ' The query groups invoice lines by invoice and project, so each pair appears once
            ' with an OpenAmount of 0 that is filled in below. Lines with a null or 0 ProjectKey
            ' are left out.
            sql = " SELECT il.InvoiceKey, il.ProjectKey, 0.0000 as OpenAmount"
            sql = sql & " FROM tInvoiceLine il(nolock) "
            sql += " LEFT OUTER JOIN tInvoice i (NOLOCK) ON i.InvoiceKey = il.InvoiceKey"
            sql += " WHERE il.InvoiceKey in  (" & sCommaInvoiceKeys & ")"
            sql += " AND isnull(il.ProjectKey,0) <> 0 "
            sql += " GROUP BY  il.InvoiceKey, il.ProjectKey"

            arrPprojectsInvoices = db.ExecuteArrayList(CommandType.Text, sql)
            ' Check if any project has been invoiced before in earlier lines.
            For Each drPI In arrPprojectsInvoices
                ' Only pairs for the requested project are evaluated. Pairs for other projects on
                ' the same invoices are never added to arrPprojectsWithOpenAmt, so they are not
                ' sent.
                Dim InProjectKey As Integer = Utilities.OverrideBlank(drPI("ProjectKey"), 0)
                If InProjectKey = lProjectKey Then
                    db.RemoveParameters()

                    db.AddParameter("@CompanyKey", companyKey)
                    db.AddParameter("@ProjectKey", InProjectKey)
                    db.AddParameter("@IncludeSalesTax", 0)
                    ' spProjectSnapshotUnappliedDD is run for the project without sales tax. Its
                    ' rows are converted to ASObjects so that computed fields can be added to
                    ' them.
                    Dim unappliedDetails As Array = Utilities.getArrayFromDataTable(db.ExecuteDataTable("spProjectSnapshotUnappliedDD"))
                    For Each DetailLine As ASObject In unappliedDetails
                        DetailLine("ProjectAmountApplied") = 0
                        DetailLine("OpenAmount") = 0.0000
                        ' When the invoice total is nonzero, the project's share of the payment is
                        ' prorated as ProjectAmount / InvoiceTotalAmount × AmountApplied. A
                        ' project amount of 400 on a 1000 invoice with 500 applied gives 200
                        ' applied and an open amount of 200. A zero total skips the division, so
                        ' the whole project amount counts as open.
                        If Utilities.OverrideBlank(DetailLine("InvoiceTotalAmount"), 0.0#, "", 2) <> 0.0# Then
                            DetailLine("ProjectAmountApplied") = (Utilities.OverrideBlank(DetailLine("ProjectAmount"), 0.0#, "", 2) / Utilities.OverrideBlank(DetailLine("InvoiceTotalAmount"), 0.0#, "", 2)) * Utilities.OverrideBlank(DetailLine("AmountApplied"), 0.0#, "", 2)
                        End If
                        Dim dblProjectOpenAmt As Decimal = Utilities.OverrideBlank(DetailLine("ProjectAmount") - DetailLine("ProjectAmountApplied"), 0.0#, "", 2)
                        ' Only a detail row for the same invoice writes the pair's OpenAmount and
                        ' adds the pair to the result.
                        If drPI("InvoiceKey") = DetailLine("InvoiceKey") Then
                            drPI("OpenAmount") = dblProjectOpenAmt
                            arrPprojectsWithOpenAmt.Add(drPI)
                        End If
                    Next
                End If
            Next
            data.Add("projectOpenAmt", arrPprojectsWithOpenAmt)
        End If

        data.Add("invoices", dt)

        '' Get project's amounts. 
        '''''''''''''''''''''''''''''''''''''''''''''''''''
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", lProjectKey)
        db.AddParameter("@EstimateKey", 0)
        ' This is the same estimate-amounts call loadBilling makes, with EstimateKey 0.
        data.Add("projectamounts", db.ExecuteDataTable(CommandType.StoredProcedure, "sptProjectGetEstimateDataForFF"))

        Return setResponse()

    End Function

    ''' <summary>
    ''' Reads one project's header into an ASObject: number, name, client, class, office, GL
    ''' company, closed and opportunity flags, and the effective currency. Left joins keep the
    ''' project row even when the client, class or currency rows are missing. In that case
    ''' ClientName becomes '', but ProjectFullName is null, because under SQL Server's default
    ''' setting concatenating a null CompanyName yields null.
    ''' </summary>
    Private Function getProjectInfo(ByVal projectKey As Long) As ASObject
        Dim lProject As ASObject
        Dim sql As String

        db.RemoveParameters()
        sql = "select p.ProjectKey, p.ClientKey, p.BillingMethod " & vbCrLf
        sql = sql & ", p.ProjectNumber, p.ProjectName, ISNULL(c.CompanyName,'') as ClientName " & vbCrLf
        sql = sql & " , p.ProjectNumber + ' - ' + p.ProjectName + ' \ ' + c.CompanyName as ProjectFullName " & vbCrLf
        ' The two subqueries are computed separately over tBilling rows with Status below 5.
        ' BillingID and BillingKey are each a minimum and need not come from the same billing row.
        sql = sql & " , (select min (b.BillingID) from tBilling b (nolock) where b.ProjectKey = p.ProjectKey and b.Status < 5) as BillingID " & vbCrLf
        sql = sql & " , (select min (b.BillingKey) from tBilling b (nolock) where b.ProjectKey = p.ProjectKey and b.Status < 5) as BillingKey " & vbCrLf
        sql = sql & " , p.ClassKey, p.OfficeKey, p.GLCompanyKey "
        ' A value of -1 marks a client with no DefaultARLineFormat, or no client at all.
        ' loadBilling then uses the company preference instead.
        sql = sql & " ,isnull(c.DefaultARLineFormat, -1) as DefaultARLineFormat "
        sql = sql & " ,p.ClassKey, cl.ClassID, cl.ClassName "
        sql = sql & " ,p.Closed "
        ' A project without its own CurrencyID falls back to the company preference's CurrencyID.
        ' The description comes from cur for the project's currency or from cur2 for the
        ' preference's currency.
        sql = sql & " ,CASE WHEN p.CurrencyID Is null then pref.CurrencyID ELSE p.CurrencyID END AS CurrencyID " & vbCrLf
        sql = sql & " ,CASE WHEN p.CurrencyID Is null then cur2.Description ELSE cur.Description END AS CurrencyDescription" & vbCrLf
        sql = sql & " ,p.Opportunity "
        sql = sql & " from tProject p (nolock) " & vbCrLf
        sql = sql & " left outer join tCompany c (nolock) On p.ClientKey = c.CompanyKey " & vbCrLf
        sql = sql & " left outer join tClass cl (nolock) On p.ClassKey = cl.ClassKey " & vbCrLf
        sql = sql & " left outer join tPreference pref (nolock) On pref.CompanyKey =  p.CompanyKey " & vbCrLf
        sql = sql & " left outer join tCurrency cur (nolock) On cur.CurrencyID =  p.CurrencyID " & vbCrLf
        sql = sql & " left outer join tCurrency cur2 (nolock) On cur2.CurrencyID =  pref.CurrencyID " & vbCrLf
        sql = sql & " where p.ProjectKey = " & projectKey

        Dim dr As DataRow = db.ExecuteDataRow(CommandType.Text, sql)
        ' The row is converted so that callers can index its fields by column name.
        lProject = Utilities.getASObjectFromDataRow(dr)

        Return lProject

    End Function

    '		Billing.processWorkSheet
    '***************************
    Function processWorkSheet(ByVal request As ASObject) As ASObject

        ' Runs the main worksheet action on the selected transactions through a single
        ' spProcessWIPWorksheet call. The steps must run in this order: tax addresses are
        ' validated before anything changes, the bill percent is worked out, getKeys fills the
        ' temp tables on a connection kept open, the procedure runs, any new invoice is adjusted,
        ' taxed and logged, and other actions are logged per transaction. The response carries
        ' InvoiceKey, OpenOrder, Summary, TotalProcessed and TransactionTotal.
        If Not initRequest(request) Then Return response

        Dim lProject As Object = parms("Project")
        Dim lProjectKey As Long = Utilities.OverrideBlank(lProject("ProjectKey"), 0)

        If Not checkAccess("tProject", lProjectKey) Then
            Return setResponseAccessDenied()
        End If

        Dim mvSelected As Array = parms("Selected")
        Dim mbSummary As Boolean = Utilities.OverrideBlank(parms("Summary"), False)
        Dim msAction As String = Utilities.OverrideBlank(parms("Action"), "")
        Dim mlTabIndex As Integer = Utilities.OverrideBlank(parms("TabIndex"), 0)

        Dim options As Object = parms("Options")

        Dim lsSQL As String = ""
        Dim msTranType As String = ""
        Dim mlAction As Integer
        Dim mlRollup As Integer
        Dim mlKey As Long
        Dim msEntity As String
        Dim mlWriteOffReasonKey As Long = 0
        Dim mdPercent As Double
        Dim mdBillAmount As Double
        Dim mdSelectedTotal As Double
        Dim mlLaborAtNet As Integer
        Dim mdPostingDate As DateTime
        Dim mlOrdersOnly As Integer
        Dim mlClassKey As Long
        Dim mlClassKeyProject As Long
        Dim mlGLCompanyKey As Long
        Dim mlOfficeKey As Long
        Dim blnLogTransaction As Boolean
        Dim mlTransactionCount As Long
        Dim lnInvoiceKey As Long
        Dim lWriteOffTransferCount As Integer

        'Tax
        Dim invoiceAddress As ASObject = New ASObject()
        Dim clientAddress As ASObject = New ASObject()
        ' AvalaraEnabled is read as a number. Only a value of 1 turns on both the address checks
        ' below and the tax step after billing.
        Dim avaTaxEnabled As Long = Utilities.OverrideBlank(SEP.GetPreference(companyKey, "AvalaraEnabled"), 0)

        blnLogTransaction = True

        lnInvoiceKey = 0

        ' convertAction ignores case, so "Bill" and "bill" both give 1. The later msAction tests
        ' for "bill" and "hold" compare exactly and only match lower case.
        mlAction = convertAction(msAction)
        mlRollup = Utilities.OverrideBlank(options("Rollup"), 0)

        mlWriteOffReasonKey = Utilities.OverrideBlank(options("WriteOffReasonKey"), 0)

        ' mdPercent starts at 100, so every action other than a gross labor bill passes 100
        ' percent, sent as 1.
        mdPercent = 100
        mdBillAmount = Utilities.OverrideBlank(options("BillAmount"), 0.0#, "", 2)
        mdSelectedTotal = Utilities.OverrideBlank(options("SelectedTotal"), 0.0#, "", 2)
        mlLaborAtNet = Utilities.OverrideBlank(options("LaborAtNet"), 0)
        ' When PostingDate is missing, the current date and time is used.
        mdPostingDate = Utilities.OverrideBlank(options("PostingDate"), Now(), "")
        mlClassKey = Utilities.OverrideBlank(options("ClassKey"), 0)
        mlClassKeyProject = Utilities.OverrideBlank(lProject("ClassKey"), 0)
        mlGLCompanyKey = Utilities.OverrideBlank(lProject("GLCompanyKey"), 0)
        mlOfficeKey = Utilities.OverrideBlank(lProject("OfficeKey"), 0)

        'Tax
        If avaTaxEnabled = 1 Then
            ' Tax needs a seller address for the project's GL company. If there is none, -701 is
            ' returned before any transaction is changed.
            invoiceAddress = SEP.GetCompanyAddress(mlGLCompanyKey, companyKey)

            If invoiceAddress Is Nothing OrElse invoiceAddress.Count() = 0 Then
                appendError("-701", "row")
                Return setResponse()
            End If

            'Get split bill client address
            db.RemoveParameters()
            ' For a split-billed project, every client returned by
            ' sptProjectSplitBillingGetByProject must have an address, and the first one missing
            ' stops the call with -702. Without split billing, only the project's own client is
            ' checked. Addresses are fetched again after billing, so this block only validates.
            db.AddParameter("@ProjectKey", lProjectKey)
            Dim splitBillDT As DataTable = db.ExecuteDataTable("sptProjectSplitBillingGetByProject")

            If db.Populated Then
                For Each dr In splitBillDT.Rows
                    clientAddress = SEP.GetClientAddress(dr("ClientKey"))
                    If clientAddress Is Nothing OrElse clientAddress.Count() = 0 Then
                        appendError("-702", "row")
                        Return setResponse()
                    End If
                Next
            Else
                clientAddress = SEP.GetClientAddress(lProject("ClientKey"))
                If clientAddress Is Nothing OrElse clientAddress.Count() = 0 Then
                    appendError("-702", "row")
                    Return setResponse()
                End If
            End If

        End If

        'TM and Billings call the billing after WIP based on their billing methods.
        'PR always does W&P.
        If msAction = "bill" Then
            ' Only a labor-at-gross bill uses a partial percent. With LaborAtNet = 1 the percent
            ' stays 100, and the new invoice is passed to sptInvoiceLaborAtNet afterwards.
            If mlLaborAtNet = 0 Then 'labor
                ' calcBillPercent expresses BillAmount as a percent of SelectedTotal. Billing 250
                ' of a 1000 selection gives 25, which is sent to the procedure as 0.25.
                mdPercent = calcBillPercent(mdBillAmount, mdSelectedTotal)
                If mdPercent = 100 Then
                    mdBillAmount = mdSelectedTotal 'set amount to unrounded billamount from process wip, not divided by percent.
                End If
            Else
                mdPercent = 100
            End If
        End If

        ' The connection must stay open from here on. getKeys creates local # temp tables, and SQL
        ' Server drops those when the connection that created them closes. The select below and
        ' spProcessWIPWorksheet would otherwise not find #tProcWIPKeys. Both the success path and
        ' the exception path set AutoCloseConnection back to True.
        db.AutoCloseConnection = False

        Try
            ' getKeys returns the return value of spProcessWIPWorksheetGetTabKeys, which is sent
            ' to the client as OpenOrder.
            lWriteOffTransferCount = getKeys()

            ' Get count of records to be processed. 
            db.RemoveParameters()
            ' The rows of #tProcWIPKeys are counted here only to report TotalProcessed.
            ' spProcessWIPWorksheet gets no key list as a parameter; the temp table on this
            ' connection is what ties it to the selection.
            lsSQL = "Select * from #tProcWIPKeys "
            Dim dvOpenOrders As DataView = db.ExecuteDataView(CommandType.Text, lsSQL)

            Dim lProcessedCount As Long = 0
            If db.Populated Then
                For Each drOrder In dvOpenOrders
                    lProcessedCount = lProcessedCount + 1
                Next
            End If

            ' ProcessKey is the project key and InvoiceBy is fixed at 0. DefaultUIClassKey is the
            ' class chosen by the user, while InvoiceByClassKey is the project's own class.
            db.RemoveParameters()
            db.AddParameter("@ProcessKey", lProjectKey)
            db.AddParameter("@InvoiceBy", 0)
            db.AddParameter("@Rollup", mlRollup)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@WriteOffReasonKey", mlWriteOffReasonKey)
            ' The percent is sent as a fraction with precision 15 and scale 8, so 25 percent
            ' becomes 0.25 and 100 percent becomes 1.
            db.AddParameter("@PercentOfActual", SqlDbType.Decimal, ParameterDirection.Input, 16, mdPercent / 100, 15, 8)
            db.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, Utilities.DBValue(mdPostingDate))
            db.AddParameter("@DefaultUIClassKey", Utilities.DBValue(mlClassKey, 0))
            db.AddParameter("@InvoiceByClassKey", Utilities.DBValue(mlClassKeyProject, 0))
            db.AddParameter("@GLCompanyKey", Utilities.DBValue(mlGLCompanyKey, 0))
            db.AddParameter("@OfficeKey", Utilities.DBValue(mlOfficeKey, 0))
            db.AddParameter("@WriteOffComment", Utilities.DBValue(Utilities.OverrideBlank(options("WriteOffComment"), "")))

            db.ExecNonQuery("spProcessWIPWorksheet")

            ' A negative return value is a failure and turns off logging. Most codes are mapped by
            ' an offset (-102 becomes -1102, -30 becomes -1030). Any other negative value produces
            ' a text message that includes it.
            If db.ReturnValue < 0 Then
                blnLogTransaction = False
                Select Case db.ReturnValue
                    Case -102
                        appendError("-1102", "row")
                    Case -101
                        appendError("-1101", "row")
                    Case -100
                        appendError("-1100", "row")
                    Case -30
                        appendError("-1030", "row")
                    Case -25
                        Dim session As New DBSession()
                        session.Load("user", userKey)
                        appendError("-1025", "row")
                    Case Else
                        appendError("An invoice could Not be created " & db.ReturnValue, "row")
                End Select

            Else
                ' A return value above 1 is the key of the invoice just created. A value of 0 or 1
                ' leaves lnInvoiceKey at 0, so none of the invoice follow-up runs.
                If db.ReturnValue > 1 Then
                    lnInvoiceKey = db.ReturnValue
                    ' And is used, not AndAlso, so both conditions are always evaluated. With
                    ' labor at net, sptInvoiceLaborAtNet runs on the new invoice with
                    ' PercentOfActual 1 and a null CostRate.
                    If mlLaborAtNet = 1 And msAction = "bill" Then
                        db.RemoveParameters()
                        db.AddParameter("@InvoiceKey", lnInvoiceKey)
                        db.AddParameter("@PercentOfActual", 1)
                        db.AddParameter("@CostRate", DBNull.Value)
                        db.ExecNonQuery("sptInvoiceLaborAtNet")
                    End If
                End If

            End If

            ' The temp tables are no longer needed past this point, so automatic closing is turned
            ' back on before the follow-up procedures.
            db.AutoCloseConnection = True

            ' A partial bill, where the percent is not 100, passes the typed BillAmount to
            ' sptInvoiceSetAmount. In the 250-of-1000 case, 250 is sent for the new invoice.
            If msAction = "bill" And lnInvoiceKey > 0 Then
                If mdPercent <> 100 Then

                    db.RemoveParameters()
                    db.AddParameter("@InvoiceKey", lnInvoiceKey)
                    db.AddParameter("@BillAmount", mdBillAmount)
                    db.ExecNonQuery("sptInvoiceSetAmount")

                End If
            End If

            ' A hold leaves the project rollup untouched. Every other action, including one the
            ' procedure rejected without an exception, runs ProjectRollup.
            If msAction = "hold" Then
                'Leave the rollup alone and don't update WIP amount.
            Else
                Call ProjectRollup(lProjectKey)
            End If

            data.Add("TotalProcessed", lProcessedCount)
            data.Add("TransactionTotal", transactionCount)

        Catch ex As Exception
            ' Any exception in the try block is reported as a row error, turns off transaction
            ' logging and turns automatic closing back on.
            appendError(ex.Message, "row")
            blnLogTransaction = False
            db.AutoCloseConnection = True
        End Try

        ' These three keys are added even after an error, so the client always receives
        ' InvoiceKey, OpenOrder and Summary.
        data.Add("InvoiceKey", lnInvoiceKey)
        data.Add("OpenOrder", lWriteOffTransferCount)
        data.Add("Summary", mbSummary)

        ' The invoice follow-up runs only when a bill created an invoice. Every other case,
        ' including a bill that created none, goes to the per-transaction log in the Else branch.
        If msAction = "bill" And lnInvoiceKey > 0 Then
            db.RemoveParameters()
            db.AddParameter("@InvoiceKey", lnInvoiceKey)
            Dim drInvoice As DataRow = db.ExecuteDataRow(CommandType.StoredProcedure, "sptInvoiceGet")

            Dim sInvoiceNumber As String = ""
            Dim sLogComments As String = ""
            Dim sClientID As String = ""
            Dim DecTotalInvoiceCalculatedTax As Decimal = 0

            ' The new invoice row is returned as invoiceHeader. For a split bill, each child
            ' header replaces it in turn, so the last child's header is what the client receives.
            data("invoiceHeader") = Utilities.getASObjectFromDataRow(drInvoice, False)

            'get client address
            If avaTaxEnabled = 1 And Utilities.OverrideBlank(data("invoiceHeader")("AdvanceBill"), 0) = 0 Then
                ' Tax runs only when Avalara is on and the invoice is not an advance bill.
                ' sptInvoiceGetChildren decides the path: if child invoices exist, each child is
                ' taxed on its own with its client's address and the parent key; otherwise the
                ' single invoice is taxed.
                Dim invoiceHeader As ASObject = Utilities.getASObjectFromDataRow(SEP.GetInvoiceRow(lnInvoiceKey))
                'get child invoices
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", lnInvoiceKey)
                Dim dt As DataTable = db.ExecuteDataTable("sptInvoiceGetChildren")

                If (dt.Rows.Count > 0) Then

                    'calc header tax if exist child
                    For Each dr In dt.Rows
                        invoiceHeader = Utilities.getASObjectFromDataRow(SEP.GetInvoiceRow(dr("InvoiceKey")))
                        'Update AvaTaxDataHeader
                        data("invoiceHeader") = invoiceHeader

                        clientAddress = SEP.GetClientAddress(invoiceHeader("ClientKey"))
                        calculateTaxesAvalara(invoiceHeader, parms("Project"), invoiceAddress, clientAddress, mlGLCompanyKey, True, lnInvoiceKey)

                    Next
                Else
                    clientAddress = SEP.GetClientAddress(invoiceHeader("ClientKey"))
                    ' errorsExist is sampled before the tax call so that only errors added by
                    ' calculateTaxesAvalara count. Each such error comes after that method has
                    ' deleted the invoice. In that case InvoiceKey is reset to 0 both locally and
                    ' in the response, and the Generated log entry below is skipped.
                    Dim blnTaxErrorsBefore As Boolean = errorsExist()
                    calculateTaxesAvalara(invoiceHeader, parms("Project"), invoiceAddress, clientAddress, mlGLCompanyKey)
                    If Not blnTaxErrorsBefore AndAlso errorsExist() Then
                        lnInvoiceKey = 0
                        data("InvoiceKey") = lnInvoiceKey
                    End If
                End If
            End If

            ' The Generated event is logged against the invoice with its number and client ID. If
            ' the invoice has no number, the message leaves it out.
            If db.Populated And lnInvoiceKey > 0 Then
                sInvoiceNumber = Utilities.OverrideNull(drInvoice("InvoiceNumber"), "")
                sClientID = Utilities.OverrideNull(drInvoice("ClientID"), "")
                If sInvoiceNumber.Length > 0 Then
                    sLogComments = "Invoice " & sInvoiceNumber & " was generated through project billing (TM)."
                Else
                    sLogComments = "Invoice was generated through project billing (TM)."
                End If
                Dim session As New DBSession()
                session.Load("user", userKey)
                SEP.LogEvent(session, "Client Invoice", lnInvoiceKey, "Generated", lProjectKey, sLogComments, sInvoiceNumber, sClientID)
            End If
        Else
            ' Per-transaction logging runs only when spProcessWIPWorksheet returned no failure and
            ' nothing threw.
            If blnLogTransaction Then
                logTransacations()
            End If
        End If

        Return setResponse()

    End Function

    ''' <summary>
    ''' Sends one invoice's taxable lines to AvaTax and stores the result. It reads the invoice
    ''' detail, gives each expense and labor row a tax code and a composite key, calls the service,
    ''' deletes the invoice's existing Avalara tax, then inserts tax rows per jurisdiction and per
    ''' line and updates the line and invoice totals. A missing tax code or sales-tax key deletes
    ''' the invoice, appends -706 or -705 and returns early.
    ''' </summary>
    Private Function calculateTaxesAvalara(invoice As ASObject, project As ASObject, fromAddress As ASObject, toAddress As ASObject, lGLCompanyKey As Integer, Optional splitBillInvoice As Boolean = False, Optional parentInvoiceKey As Integer = 0) As ASObject
        Dim invoiceKey As Integer = invoice("InvoiceKey")
        ' The addresses, invoiceLines, expenses and labor are all stored in data before
        ' createSalesTaxTransactionDORLEMEX is called; that call receives response rather than
        ' these values directly.
        data("fromAddress") = fromAddress
        data("toAddress") = toAddress

        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", invoiceKey)
        db.AddParameter("@AllDetails", 1)
        db.AddParameter("@Platinum", 1)
        ' With AllDetails and Platinum set, sptInvoiceGetDetail returns several tables. Table 1 is
        ' read as invoice lines, table 2 as labor and table 3 as expenses.
        Dim dsInv As DataSet = db.ExecuteDataset("sptInvoiceGetDetail")
        Dim splitBillPercent As Decimal
        If splitBillInvoice Then
            splitBillPercent = invoice.item("PercentageSplit") / 100
        Else
            splitBillPercent = 1
        End If
        Dim invoiceLines As Array = Utilities.getArrayFromDataTable(dsInv.Tables(1))
        data("invoiceLines") = invoiceLines

        Dim expenses As Array
        Dim labor As Array
        Dim drLine As DataRow
        Dim taxLine As DataRow
        Dim tr
        Dim avaTax As GALTEVIO.Framework.AvalaraAvaTax
        Dim avaTaxResponse As GALTEVIO.Framework.AvaTaxResponse

        ' A split-bill child takes its labor and expense rows from the parent invoice's detail.
        ' Its invoice lines still come from its own detail in dsInv.
        If splitBillInvoice Then
            db.RemoveParameters()
            db.AddParameter("@InvoiceKey", invoice.item("ParentInvoiceKey"))
            db.AddParameter("@AllDetails", 1)
            db.AddParameter("@Platinum", 1)
            Dim dsParInv As DataSet = db.ExecuteDataset("sptInvoiceGetDetail")
            expenses = Utilities.getArrayFromDataTable(dsParInv.Tables(3))
            labor = Utilities.getArrayFromDataTable(dsParInv.Tables(2))
        Else
            expenses = Utilities.getArrayFromDataTable(dsInv.Tables(3))
            labor = Utilities.getArrayFromDataTable(dsInv.Tables(2))
        End If

        ' This Hashtable is keyed by InvoiceLineKey and holds one line object per key, with
        ' TotalTaxes starting at 0. Detail taxes are summed into it and written per line after all
        ' details are stored. When a line key repeats, the first object is kept.
        Dim linesAggregateTaxes = New Hashtable()
        ' aggregate taxes by line
        For Each ln In invoiceLines
            If linesAggregateTaxes.Contains(ln("InvoiceLineKey")) = False Then
                ln("TotalTaxes") = 0
                linesAggregateTaxes.Add(ln("InvoiceLineKey"), ln)
            End If
        Next

        'expenses
        For Each expense In expenses
            ' Entity and EntityKey are copied from Type and BilledItem, which are also the entity
            ' inputs to the tax code lookup below.
            expense.item("Entity") = expense.item("Type")
            expense.item("EntityKey") = expense.item("BilledItem")

            db.RemoveParameters()
            db.AddParameter("@ClientKey", expense.item("ClientKey"))
            db.AddParameter("@ProjectKey", expense.item("ProjectKey"))
            db.AddParameter("@TaskKey", expense.item("TaskKey"))
            db.AddParameter("@Entity", expense.item("Type"))
            db.AddParameter("@EntityKey", expense.item("BilledItem"))

            ' sptAvalaraTaxCodeGetHierarchy receives the client, project, task and item. Its Level
            ' and LevelKey go into Ref1 and Ref2, falling back to the item's own type and key when
            ' blank.
            Dim avaTaxCodeDefault As DataRow = db.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")

            ' An expense without a tax code stops the whole invoice: the invoice is deleted and
            ' -706 is returned before anything is sent to the service.
            If avaTaxCodeDefault Is Nothing OrElse Utilities.OverrideNull(avaTaxCodeDefault("AvalaraTaxCode")) = "" Then
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", invoiceKey)
                db.ExecNonQuery("sptInvoiceDelete")
                appendError("-706", "row")
                Return setResponse()
            End If

            ' for reporting
            expense("Ref1") = Utilities.OverrideBlank(avaTaxCodeDefault("Level"), expense("Type"))
            expense("Ref2") = Utilities.OverrideBlank(avaTaxCodeDefault("LevelKey"), expense("BilledItem"))

            expense("AvalaraTaxCode") = avaTaxCodeDefault("AvalaraTaxCode")
            ' The key joins InvoiceLineKey and KeyFld with a bar, such as "501|7". The lineNumber
            ' of each tax result is split on the same bar further down to get the line key and
            ' KeyFld back.
            expense.Item("Key") = expense.Item("InvoiceLineKey") & "|" & expense.Item("KeyFld")
            ' Only rows with a project get a TaxAddress, which is the project's address.
            If Utilities.OverrideBlank(expense.Item("ProjectKey"), 0, "") > 0 Then
                expense.Item("TaxAddress") = SEP.GetProjectAddress(expense.Item("ProjectKey"))
            End If

            ' when it's split bill, after the parent invoice has been split, it's necessary to replace the client key on child expenses
            If splitBillInvoice Then
                ' After a split, the child invoice's client replaces the parent's client on every
                ' expense taken from the parent.
                expense.Item("ClientKey") = invoice.item("ClientKey")
            End If
        Next

        data("expenses") = expenses

        Dim lineNumber = 1
        'labor
        For Each timeItem In labor
            ' Labor always looks up its tax code as the billed service, under the entity tService,
            ' and without a client key.
            timeItem.Item("Entity") = "tService"
            timeItem.Item("EntityKey") = timeItem.Item("BilledService")

            db.RemoveParameters()
            db.AddParameter("@ProjectKey", timeItem.Item("ProjectKey"))
            db.AddParameter("@TaskKey", timeItem.Item("TaskKey"))
            db.AddParameter("@Entity", "tService")
            db.AddParameter("@EntityKey", timeItem.Item("BilledService"))

            Dim avaTaxCodeDefault As DataRow = db.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")

            If avaTaxCodeDefault Is Nothing OrElse Utilities.OverrideNull(avaTaxCodeDefault("AvalaraTaxCode")) = "" Then
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", invoiceKey)
                db.ExecNonQuery("sptInvoiceDelete")
                appendError("-706", "row")
                Return setResponse()
            End If

            ' for reporting
            timeItem("Ref1") = Utilities.OverrideBlank(avaTaxCodeDefault("Level"), "tService")
            timeItem("Ref2") = Utilities.OverrideBlank(avaTaxCodeDefault("LevelKey"), timeItem("BilledService"))

            timeItem("AvalaraTaxCode") = avaTaxCodeDefault("AvalaraTaxCode")
            timeItem.Item("Key") = timeItem.Item("InvoiceLineKey") & "|" & timeItem.Item("TimeKey").ToString.ToUpper
            If Utilities.OverrideBlank(timeItem.Item("ProjectKey"), 0, "") > 0 Then
                timeItem.Item("TaxAddress") = SEP.GetProjectAddress(timeItem.Item("ProjectKey"))
            End If

            ' when it's split bill, after the parent invoice has been split, it's necessary to replace the client key on child expenses
            If splitBillInvoice Then
                timeItem("ClientKey") = invoice("ClientKey")
            End If

            ' lineNumber counts the labor rows starting from 1; nothing below reads it.
            lineNumber = lineNumber + 1
        Next

        data("labor") = labor

        ' AvaTax is set up for the company, the user and the GL company passed in. Its result
        ' replaces the empty AvaTaxResponse created on the next line.
        avaTax = New GALTEVIO.Framework.AvalaraAvaTax(companyKey, userKey, lGLCompanyKey)
        avaTaxResponse = New GALTEVIO.Framework.AvaTaxResponse(Nothing)

        'tax calculations for invoice header and lines.
        avaTaxResponse = avaTax.createSalesTaxTransactionDORLEMEX(response, "tInvoice")

        'delete the tax on detail if exists
        db.RemoveParameters()
        ' Existing Avalara tax rows are deleted before new ones are inserted, so running tax again
        ' on the same invoice does not double them. The delete runs even when the service reported
        ' an error, in which case nothing is inserted afterwards.
        db.AddParameter("@InvoiceKey", invoiceKey)
        db.ExecNonQuery("sptInvoiceTaxAvalaraDelete")

        ' Results are stored only when the response has no error message and hasError is False.
        If Utilities.OverrideBlank(avaTaxResponse.errorMessage) = "" And avaTaxResponse.hasError = False Then
            'deal with avalara and insert invoicetaxas and update amounts
            For Each taxItem In avaTaxResponse.resp("lines")
                For Each detailtax In taxItem("details")
                    ' The service gives the rate as a fraction, and it is stored as a percent:
                    ' 0.0625 becomes 6.25, kept at precision 24 and scale 12.
                    Dim taxRate As Decimal = detailtax("rate") * 100

                    ' itemCode is split on the bar into the entity type and an integer entity key.
                    ' lineNumber is split into the invoice line key and KeyFld.
                    Dim keys As Array = taxItem("itemCode").Split("|")
                    Dim type As String = keys(0)
                    Dim entityKey As Integer = keys(1)
                    Dim lineKeys As Array = taxItem("lineNumber").Split("|")
                    Dim invoiceLineKey As Integer = lineKeys(0)
                    Dim keyFld As String = lineKeys(1)

                    db.RemoveParameters()
                    db.AddParameter("@CompanyKey", companyKey)
                    db.AddParameter("@AvalaraTaxCode", taxItem("taxCode"))
                    db.AddParameter("@TaxName", detailtax("taxName"))
                    db.AddParameter("@TaxRate", SqlDbType.Decimal, 16, taxRate, 24, 12)
                    db.AddParameter("@RegionID", SqlDbType.Int, Utilities.OverrideBlank(detailtax.Item("taxRegionId"), 0, ""))
                    db.AddParameter("@Region", detailtax.Item("region"))
                    db.AddParameter("@JurisTypeCode", detailtax.Item("jurisType"))
                    db.AddParameter("@JurisType", detailtax.Item("jurisdictionType"))
                    db.AddParameter("@JurisCode", detailtax.Item("jurisCode"))
                    db.AddParameter("@JurisID", SqlDbType.BigInt, Utilities.OverrideBlank(detailtax.Item("jurisdictionId"), 0, ""))
                    db.AddParameter("@JurisName", detailtax.Item("jurisName"))
                    db.AddParameter("@RateRuleID", Utilities.OverrideBlank(detailtax.Item("rateRuleId")))


                    ' sptSalesTaxAvalaraGetUpdate gets the tax code, tax name, rate and
                    ' jurisdiction. The row it returns must hold a SalesTaxKey. A missing row, or
                    ' an empty key, deletes the invoice and returns -705.
                    taxLine = db.ExecuteDataRow("sptSalesTaxAvalaraGetUpdate")
                    If taxLine IsNot Nothing Then
                        If Utilities.OverrideNull(taxLine("SalesTaxKey")) = "" Then
                            'if salestaxkey is empty this tax can't be inserted, so we abort the tax calculation and delete the invoice.
                            db.RemoveParameters()
                            db.AddParameter("@InvoiceKey", invoiceKey)
                            db.ExecNonQuery("sptInvoiceDelete")
                            appendError("-705", "row")
                            Return setResponse()
                        End If
                    Else
                        db.RemoveParameters()
                        db.AddParameter("@InvoiceKey", invoiceKey)
                        db.ExecNonQuery("sptInvoiceDelete")
                        appendError("-705", "row")
                        Return setResponse()
                    End If

                    ' aggregate taxes
                    Dim salesTaxKey As Integer = taxLine("SalesTaxKey")

                    ' One tInvoiceTaxAvalara row is written for each tax detail. It records the
                    ' jurisdiction, the taxable amount, the rate, the tax and the service
                    ' transaction id. CodeLevelEntity and CodeLevelEntityKey fall back to the
                    ' entity type and key when ref1 and ref2 are blank.
                    db.RemoveParameters()
                    db.AddParameter("@InvoiceKey", invoiceKey)
                    db.AddParameter("@InvoiceLineKey", invoiceLineKey)
                    db.AddParameter("@KeyFld", keyFld)
                    db.AddParameter("@Entity", type)
                    db.AddParameter("@EntityKey", entityKey)
                    db.AddParameter("@CodeLevelEntity", Utilities.OverrideBlank(taxItem("ref1"), type))
                    db.AddParameter("@CodeLevelEntityKey", Utilities.OverrideBlank(taxItem("ref2"), entityKey))
                    db.AddParameter("@AvalaraTaxCode", taxItem("taxCode"))
                    db.AddParameter("@TaxName", detailtax("taxName"))
                    db.AddParameter("@TaxableAmount", SqlDbType.Money, 16, detailtax("taxableAmount"))
                    db.AddParameter("@TaxRate", SqlDbType.Decimal, 16, taxRate, 24, 12)
                    db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, detailtax("tax"))
                    db.AddParameter("@AvalaraTransactionID", avaTaxResponse.resp("id"))
                    db.AddParameter("@RegionID", SqlDbType.Int, detailtax.Item("taxRegionId"))
                    db.AddParameter("@Region", detailtax.Item("region"))
                    db.AddParameter("@JurisTypeCode", detailtax.Item("jurisType"))
                    db.AddParameter("@JurisType", detailtax.Item("jurisdictionType"))
                    db.AddParameter("@JurisCode", detailtax.Item("jurisCode"))
                    db.AddParameter("@JurisID", SqlDbType.BigInt, detailtax.Item("jurisdictionId"))
                    db.AddParameter("@JurisName", detailtax.Item("jurisName"))
                    db.AddParameter("@SalesTaxKey", salesTaxKey)
                    db.AddParameter("@TotalAmount", SqlDbType.Money, 16, taxItem("lineAmount"))

                    db.AddIdentity("@oIdentity")
                    db.ExecNonQuery("sptInvoiceTaxAvalaraInsert")
                    ' The identity of the row just inserted links the line tax inserted next to
                    ' this detail.
                    Dim InvoiceTaxAvalaraKey As Integer = db.GetIdentity("@oIdentity")
                    ' insert invoice line tax (one tax by tax detail and line).
                    Dim InvoiceLine As ASObject = linesAggregateTaxes(invoiceLineKey)
                    ' Each detail's tax is added to the line's running total. A line taxed 3.00 by
                    ' the state and 0.50 by the county ends at 3.50.
                    InvoiceLine("TotalTaxes") += detailtax("tax")
                    db.RemoveParameters()
                    db.AddParameter("@InvoiceLineKey", invoiceLineKey)
                    db.AddParameter("@SalesTaxKey", salesTaxKey)
                    db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, detailtax("tax"))
                    db.AddParameter("@InvoiceTaxAvalaraKey", InvoiceTaxAvalaraKey)
                    db.AddIdentity("@oIdentity")
                    db.ExecNonQuery("sptInvoiceLineTaxInsert")
                Next
            Next

            ' update invoicelines
            For Each lineItem As DictionaryEntry In linesAggregateTaxes
                ' Every line collected earlier gets its summed tax written, and a line that
                ' received no tax is written as 0.
                Dim aggregatedLine As ASObject = lineItem.Value
                Dim aggregatedLineKey As Integer = lineItem.Key
                db.RemoveParameters()
                db.AddParameter("@InvoiceLineKey", aggregatedLineKey)
                db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, aggregatedLine("TotalTaxes"))
                db.ExecNonQuery("sptInvoiceLineUpdateTaxAvalara")
            Next

            'update tInvoice and tInvoiceTotal
            db.RemoveParameters()
            db.AddParameter("@InvoiceKey", invoiceKey)
            ' The invoice tax is the service's totalTax, not a sum of the line totals.
            db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, avaTaxResponse.resp("totalTax"))
            db.ExecNonQuery("sptInvoiceUpdateTaxAvalara")

            'deals with tax amount split bill
            If (splitBillInvoice) Then
                ' A split-bill child has its tax adjusted by sptInvoiceTaxUpdateAvalaraSplitBill
                ' and is then summarized by sptInvoiceSummary. A single invoice has its amounts
                ' recalculated by sptInvoiceRecalcAmounts instead.
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", invoiceKey)
                db.ExecNonQuery("sptInvoiceTaxUpdateAvalaraSplitBill")

                'invoice summary
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", invoiceKey)
                db.ExecNonQuery("sptInvoiceSummary")
            Else
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", invoiceKey)
                db.ExecNonQuery("sptInvoiceRecalcAmounts")
            End If

        End If

        ' processWorkSheet ignores this return value and checks errorsExist instead.
        Return response

    End Function


    ''' <summary>
    ''' Writes one activity log entry per selected row, stating the action and attached to the
    ''' document the transaction belongs to: time sheet, misc cost, expense report, vendor invoice
    ''' or purchase order. TranType and TranKey narrow the logging to one row.
    ''' processWorkSheetTransfer passes them for each transferred key; the other callers pass
    ''' nothing, so every selected row is logged.
    ''' </summary>
    Private Sub logTransacations(Optional ByVal TranType As String = "", Optional ByVal TranKey As String = "")
        Dim lWIPRowCount As Integer
        Dim lsSQL As String
        Dim drRow As ASObject
        Dim lsToTask As String
        Dim lsComments As String
        Dim llToProjectKey As Long

        Dim mvSelected As Array = parms("Selected")
        Dim mvProject As ASObject = parms("Project")
        Dim msAction As String = Utilities.OverrideBlank(parms("Action"), "")
        Dim options As Object = parms("Options")
        Dim lProjectKey As Long = Utilities.OverrideBlank(mvProject("ProjectKey"), 0)
        Dim lsTranTypeLabel As String
        Dim lsLogProject As String
        Dim lsLogTranType As String
        Dim lnLogTranKey As Long

        For Each drRow In mvSelected

            lsComments = String.Empty
            lsToTask = String.Empty
            lsTranTypeLabel = String.Empty

            ' lsLogProject is rebuilt for each row before a LABOR row appends its TimeKey, so one
            ' row's key never carries over to the next.
            lsLogProject = "Project Number:" & Utilities.OverrideBlank(mvProject("ProjectNumber"), String.Empty)

            ' LCase makes the match ignore case. An action not listed here leaves the label and
            ' comments empty, and the row is still logged.
            Select Case LCase(msAction)

                Case "writeoff"         '= WriteOff
                    lsTranTypeLabel = "Write Off"
                    lsComments = "Written Off by " & SEP.GetUserName(userKey) & " for " & Utilities.DBValue(Utilities.OverrideBlank(options("WriteOffComment"), ""))
                Case "undowriteoff"
                    lsTranTypeLabel = "Undo Write Off"
                    lsComments = "Undo Write Off by " & SEP.GetUserName(userKey)

                Case "bill"             '= Billing
                    lsTranTypeLabel = "Process Bill"
                    lsComments = "Processed Bill by " & SEP.GetUserName(userKey)
                Case "markasbilled"    '= Mark as Billed
                    lsTranTypeLabel = "Mark as Billed"
                    lsComments = "Mark as Billed by " & SEP.GetUserName(userKey)
                Case "undomarkedasbilled"
                    lsTranTypeLabel = "Undo Mark as Billed"
                    lsComments = "Undo Mark as Billed by " & SEP.GetUserName(userKey)
                Case "hold"        '= Place on hold
                    lsTranTypeLabel = "Mark as On Hold"
                    lsComments = "Mark on Hold by " & SEP.GetUserName(userKey)
                Case "undoonhold"
                    lsTranTypeLabel = "Undo Hold"
                    lsComments = "Undo on Hold by " & SEP.GetUserName(userKey)
                Case "transfer"    '= Transfer Costs
                    lsTranTypeLabel = "Transfer Costs"
                    ' A non-labor transfer describes the destination project, the optional task ID
                    ' and the transfer comment. A labor transfer takes its text from the time
                    ' entries instead.
                    If drRow("Entity") <> "LABOR" Then
                        lsComments = "Transferred to Project " & options("ToProjectNumber")
                        If Utilities.OverrideBlank(options("ToTaskID"), "") <> "" Then
                            lsComments = lsComments & " TaskID " & options("ToTaskID")
                        End If
                        lsComments = lsComments & " by " & SEP.GetUserName(userKey)
                        If options("TransferComment") <> "" Then
                            lsComments = lsComments & " comments: " & options("TransferComment")
                        End If
                    End If
                    'for labor pass the transfertokey
                    If drRow("Entity") = "LABOR" Then
                        db.RemoveParameters()
                        ' TranKey is the source time key. Its TransferComment becomes the
                        ' source-side comment, and its TransferToKey leads to the time entry on
                        ' the destination project.
                        db.AddParameter("TimeKey", TranKey)
                        Dim drLabor As DataRow = db.ExecuteDataRow("sptTimeGetDetails")
                        lsComments = drLabor("TransferComment")
                        If options("TransferComment") <> "" Then
                            lsComments = lsComments & ". Comments: " & options("TransferComment")
                        End If

                        db.RemoveParameters()
                        db.AddParameter("TimeKey", drLabor("TransferToKey"))
                        drLabor = db.ExecuteDataRow("sptTimeGetDetails")
                        ' llToProjectKey and lsToTask describe the destination entry. A non-empty
                        ' lsToTask adds a second log entry on that project further down.
                        llToProjectKey = drLabor("ProjectKey")
                        lsToTask = drLabor("TransferComment")
                        If options("TransferComment") <> "" Then
                            lsToTask = lsToTask & ". Comments: " & options("TransferComment")
                        End If
                    End If
                Case "transferdate"    '= Transfer date changing
                    lsTranTypeLabel = "Transfer Date"
                    ' When TransferDate is absent, the current date and time is shown.
                    lsComments = "Transfer date changed to " & Utilities.OverrideBlank(options("TransferDate"), Now(), "") & " by " & SEP.GetUserName(userKey)
                Case "taskchange"
                    lsTranTypeLabel = "Task Change"
                    lsComments = "Transferred Task on Project " & options("ToProjectNumber")
                    If Utilities.OverrideBlank(options("ToTaskID"), "") <> "" Then
                        lsComments = lsComments & " TaskID " & options("ToTaskID")
                    End If
                    lsComments = lsComments & " by " & SEP.GetUserName(userKey)

            End Select

            ' These are reset for each row, so an entity type not listed below logs with an empty
            ' type and key 0 instead of the previous row's values.
            lsLogTranType = String.Empty
            lnLogTranKey = 0

            'get the tran info
            Select Case drRow("Entity")

                ' Labor is logged against its time sheet, which is found through sptTimeGet.
                Case "LABOR"
                    lsLogProject += " TimeKey:" & drRow("EntityKey").ToString

                    db.RemoveParameters()
                    db.AddParameter("@TimeKey", drRow("EntityKey"))
                    Dim drTime As DataRow = db.ExecuteDataRow("sptTimeGet")
                    lnLogTranKey = Utilities.OverrideNull(drTime("TimeSheetKey"), 0)
                    lsLogTranType = "Time Sheet"

                Case "MISCCOST"
                    lsLogTranType = "Misc Cost"
                    ' A misc cost is logged against itself.
                    lnLogTranKey = Utilities.OverrideNull(drRow("EntityKey"), 0)

                Case "EXPRPT"
                    db.RemoveParameters()
                    db.AddParameter("@ExpenseReceiptKey", drRow("EntityKey"))
                    Dim drMiscCost As DataRow = db.ExecuteDataRow("sptExpenseReceiptGet")
                    ' An expense receipt is logged against its envelope. A vendor invoice detail
                    ' is logged against its voucher, and an order detail against its purchase
                    ' order.
                    lnLogTranKey = Utilities.OverrideNull(drMiscCost("ExpenseEnvelopeKey"), 0)
                    lsLogTranType = "Expense Report"

                Case "VOUCHER"
                    db.RemoveParameters()
                    db.AddParameter("@VoucherDetailKey", drRow("EntityKey"))
                    Dim drVoucherDetail As DataRow = db.ExecuteDataRow("sptVoucherDetailGet")
                    lnLogTranKey = Utilities.OverrideNull(drVoucherDetail("VoucherKey"), 0)
                    lsLogTranType = "Vendor Invoice"

                Case "ORDER"
                    db.RemoveParameters()
                    db.AddParameter("@PurchaseOrderDetailKey", drRow("EntityKey"))
                    Dim drOrderDetail As DataRow = db.ExecuteDataRow("sptPurchaseOrderDetailGet")
                    lnLogTranKey = Utilities.OverrideNull(drOrderDetail("PurchaseOrderKey"), 0)
                    lsLogTranType = "Purchase Order"

            End Select
            ' With both filters empty, every row is logged. Keys are compared as strings, and
            ' types must match exactly, such as LABOR with LABOR.
            If (drRow("EntityKey").ToString = TranKey Or TranKey = "") And (drRow("Entity").ToString = TranType Or TranType = "") Then
                SEP.LogEvent(userKey, lsLogTranType, lnLogTranKey, lsTranTypeLabel, lProjectKey, lsComments, lsLogProject)
                If lsToTask <> "" Then
                    SEP.LogEvent(userKey, lsLogTranType, lnLogTranKey, lsTranTypeLabel, llToProjectKey, lsToTask, lsLogProject)
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Prepares the selection for the stored procedures. It creates #tProcWIPKeys, #tProcWIPSummary
    ''' and #tProcWIPTransaction, and copies each selected row into the transaction table, or into
    ''' the summary table with its TaskKey in summary mode. It then runs
    ''' spProcessWIPWorksheetGetTabKeys with the filters, tab, action and OrdersOnly. Callers read
    ''' #tProcWIPKeys afterwards, so AutoCloseConnection must stay False across this call and their
    ''' reads. The procedure's return value is returned.
    ''' </summary>
    Function getKeys(Optional ByVal OrdersOnly As Integer = 0) As Integer

        Dim mvProject As Object = parms("Project")
        Dim mvSelected As Array = parms("Selected")
        Dim lRow As Object
        Dim msAction As String = Utilities.OverrideBlank(parms("Action"), "")
        Dim mbSummary As Boolean = Utilities.OverrideBlank(parms("Summary"), False)
        Dim mlTabIndex As Integer = Utilities.OverrideBlank(parms("TabIndex"), 0)

        Dim options As Object = parms("Options")

        Dim mlProjectKey As Long = Utilities.OverrideBlank(mvProject("ProjectKey"), 0)
        Dim lsSQL As String = ""
        Dim lsEntity As String = ""
        Dim lsEntityKey As String = ""
        Dim mlTaskKey As Long
        Dim mlAction As Integer = convertAction(msAction)

        'Create a temp table to store the transactions to process
        lsSQL = "create table #tProcWIPKeys ( "
        ' EntityKey is varchar(50) because time keys are not numeric; changeTransferDate sends
        ' them as UIDEntityKey. All other keys are stored as text too.
        lsSQL += "ProjectKey int null "
        lsSQL += ",EntityType varchar(20) null "
        lsSQL += ",EntityKey varchar(50) null "
        lsSQL += ",Action int null "
        lsSQL += ",InvoiceLineKey  int null"
        lsSQL += ",BillingID int null"

        lsSQL += ",WIPPostingInKey int null"
        lsSQL += ",WIPPostingOutKey int null"
        lsSQL += ")"
        db.RemoveParameters()
        db.ExecNonQuery(CommandType.Text, lsSQL, True)

        lsSQL = "create table #tProcWIPSummary ( "
        lsSQL += " TaskKey int null "
        lsSQL += ",Entity varchar(20) null "
        lsSQL += ",EntityKey varchar(50) null "
        lsSQL += ")"
        db.RemoveParameters()
        db.ExecNonQuery(CommandType.Text, lsSQL, True)

        lsSQL = "create table #tProcWIPTransaction ( "
        lsSQL += "Entity varchar(20) null "
        lsSQL += ",EntityKey varchar(50) null "
        lsSQL += ")"
        db.RemoveParameters()
        db.ExecNonQuery(CommandType.Text, lsSQL, True)

        ' Only one of the two loops runs, chosen by the Summary flag. Each loop resets
        ' transactionCount to 0 before counting.
        If mbSummary = False Then

            transactionCount = 0
            For Each lRow In mvSelected

                lsEntity = Utilities.OverrideBlank(lRow("Entity"), "")
                lsEntityKey = Utilities.OverrideBlank(lRow("EntityKey"), "")
                transactionCount = transactionCount + 1
                lsSQL = "insert #tProcWIPTransaction (Entity, EntityKey) " _
                  & "values (@Entity, @EntityKey)"
                db.RemoveParameters()
                db.AddParameter("@Entity", lsEntity)
                db.AddParameter("@EntityKey", lsEntityKey)
                ' Entity and EntityKey are passed as parameters, with one insert per selected row.
                db.ExecNonQuery(CommandType.Text, lsSQL, True)

            Next

        End If


        If mbSummary = True Then

            transactionCount = 0
            For Each lRow In mvSelected

                lsEntity = Utilities.OverrideBlank(lRow("Entity"), "")
                lsEntityKey = Utilities.OverrideBlank(lRow("EntityKey"), "")
                mlTaskKey = Utilities.OverrideBlank(lRow("TaskKey"), 0)
                transactionCount = transactionCount + 1
                lsSQL = "insert #tProcWIPSummary (TaskKey, Entity, EntityKey) values ("
                ' TaskKey goes into the SQL text as a number that defaults to 0 through
                ' OverrideBlank. Entity and EntityKey stay as parameters.
                lsSQL = lsSQL & mlTaskKey & ", @Entity, @EntityKey)"
                db.RemoveParameters()
                db.AddParameter("@Entity", lsEntity)
                db.AddParameter("@EntityKey", lsEntityKey)
                db.ExecNonQuery(CommandType.Text, lsSQL, True)
            Next
        End If

        db.RemoveParameters()
        db.AddParameter("@ProjectKey", mlProjectKey)
        ' These filters are read from Options, not from the top-level parms that loadBilling
        ' reads. The client must therefore send GroupBy, StartDate and EndDate inside Options.
        db.AddParameter("@GroupBy", Utilities.OverrideBlank(options("GroupBy"), 0))
        db.AddParameter("@StartDate", Utilities.DBValue(Utilities.OverrideBlank(options("StartDate"), "")))
        db.AddParameter("@EndDate", Utilities.DBValue(Utilities.OverrideBlank(options("EndDate"), "")))
        db.AddParameter("@TabIndex", mlTabIndex)

        db.AddParameter("@Action", mlAction)

        ' OrdersOnly is 1 only when closeOrders calls this method; every other caller uses the
        ' default of 0.
        db.AddParameter("@OrdersOnly", OrdersOnly)

        db.ExecNonQuery("spProcessWIPWorksheetGetTabKeys")

        Return db.ReturnValue

    End Function

    ''' <summary>
    ''' Returns billAmount as a percent of selectedToBill, or 100 when the ratio cannot be used:
    ''' when the selection is zero or the two amounts have opposite signs. Examples: 250 of 1000
    ''' gives 25, -50 of -200 gives 25, 50 of -200 gives 100, and anything against 0 gives 100. A
    ''' bill larger than the selection, such as 1500 of 1000, gives 150.
    ''' </summary>
    Private Function calcBillPercent(ByVal billAmount As Double, ByVal selectedToBill As Double) As Double

        Dim doProcessTran As Boolean = True
        If selectedToBill = 0 Then
            doProcessTran = False
        End If

        If selectedToBill > 0 And billAmount < 0 Then
            doProcessTran = False
        End If

        If selectedToBill < 0 And billAmount > 0 Then
            doProcessTran = False
        End If

        If Not doProcessTran Then
            calcBillPercent = 100
        Else
            ' This line runs only when selectedToBill is nonzero and both amounts have the same
            ' sign or billAmount is zero.
            calcBillPercent = (billAmount * 100) / selectedToBill
        End If

    End Function

    '		Billing.undoMarkOnHold
    '********************************
    Function undoMarkOnHold(ByVal request As ASObject) As ASObject

        ' Takes the selected rows off hold. getKeys resolves the selection into #tProcWIPKeys, and
        ' spProcessWIPUndoMarkOnHold runs once per key with the entity type converted to its WIP
        ' code. Unlike the other undo handlers, this one does not roll up the project afterwards.
        If Not initRequest(request) Then Return response


        Dim lProject As Object = parms("Project")
        Dim lProjectKey As Long = Utilities.OverrideBlank(lProject("ProjectKey"), 0)

        If Not checkAccess("tProject", lProjectKey) Then
            Return setResponseAccessDenied()
        End If

        Dim mvSelected As Array = parms("Selected")
        Dim msAction As String = Utilities.OverrideBlank(parms("Action"), "")
        Dim mbSummary As Boolean = Utilities.OverrideBlank(parms("Summary"), False)
        Dim mlTabIndex As Integer = Utilities.OverrideBlank(parms("TabIndex"), 0)

        Dim options As Object = parms("Options")

        Dim lsSQL As String = ""
        Dim lsEntity As String = ""
        Dim lsEntityKey As String = ""
        Dim mlAction As Integer
        Dim doProcessTran As Boolean


        mlAction = convertAction(msAction)

        'Set this flag in case of an error so we don't log anything. Currently the sp doesn't error.
        doProcessTran = True
        ' Automatic closing is turned off so the temp tables from getKeys still exist for the
        ' select. It is set back to True after the try block whether or not an error occurred.
        db.AutoCloseConnection = False

        Try
            getKeys()

            db.RemoveParameters()
            lsSQL = "select * from #tProcWIPKeys "
            Dim dvOpenOrders As DataView = db.ExecuteDataView(CommandType.Text, lsSQL)
            Dim lProcessedCount As Long = 0
            ' With no keys, nothing is processed, TotalProcessed is 0 and no log entries are
            ' written.
            If db.Populated Then
                For Each drOrder In dvOpenOrders
                    lProcessedCount = lProcessedCount + 1
                    lsEntity = Utilities.OverrideBlank(drOrder.Item("EntityType"), "")
                    lsEntityKey = Utilities.OverrideBlank(drOrder.Item("EntityKey"), "")
                    ' The temp table stores names such as Time and Expense, and the procedure
                    ' receives codes such as LABOR and EXPRPT. A type that convertWIPType does not
                    ' know becomes an empty WOType.
                    lsEntity = convertWIPType(lsEntity)

                    db.RemoveParameters()
                    db.AddParameter("@EntityKey", lsEntityKey)
                    db.AddParameter("@WOType", lsEntity)
                    db.ExecNonQuery("spProcessWIPUndoMarkOnHold")

                Next
            Else
                doProcessTran = False
            End If
            data.Add("TotalProcessed", lProcessedCount)
            data.Add("TransactionTotal", transactionCount)

            If doProcessTran Then
                logTransacations()
            End If

        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try
        db.AutoCloseConnection = True

        Return setResponse()

    End Function

    '		Billing.undoMarkBilled
    '********************************
    Function undoMarkBilled(ByVal request As ASObject) As ASObject

        ' Reverses mark-as-billed on the selected rows, calling spProcessWIPUndoMarkBilled once
        ' per key in #tProcWIPKeys. It then logs the rows and rolls up the project; the rollup
        ' runs even after an error.
        If Not initRequest(request) Then Return response

        Dim lProject As Object = parms("Project")
        Dim lProjectKey As Long = Utilities.OverrideBlank(lProject("ProjectKey"), 0)

        If Not checkAccess("tProject", lProjectKey) Then
            Return setResponseAccessDenied()
        End If


        Dim mvSelected As Array = parms("Selected")
        Dim msAction As String = Utilities.OverrideBlank(parms("Action"), "")
        Dim mbSummary As Boolean = Utilities.OverrideBlank(parms("Summary"), False)
        Dim mlTabIndex As Integer = Utilities.OverrideBlank(parms("TabIndex"), 0)

        Dim options As Object = parms("Options")

        Dim lsSQL As String = ""
        Dim lsEntity As String = ""
        Dim lsEntityKey As String = ""
        Dim mlAction As Integer
        Dim doProcessTran As Boolean

        mlAction = convertAction(msAction)

        'Set this flag in case of an error so we don't log anything. Currently the sp doesn't error.
        doProcessTran = True
        db.AutoCloseConnection = False

        Try
            getKeys()

            db.RemoveParameters()
            lsSQL = "select * from #tProcWIPKeys "
            Dim dvOpenOrders As DataView = db.ExecuteDataView(CommandType.Text, lsSQL)
            Dim lProcessedCount As Long = 0
            If db.Populated Then
                For Each drOrder In dvOpenOrders
                    lProcessedCount = lProcessedCount + 1
                    lsEntity = Utilities.OverrideBlank(drOrder.Item("EntityType"), "")
                    lsEntityKey = Utilities.OverrideBlank(drOrder.Item("EntityKey"), "")
                    lsEntity = convertWIPType(lsEntity)

                    db.RemoveParameters()
                    db.AddParameter("@EntityKey", lsEntityKey)
                    db.AddParameter("@WOType", lsEntity)
                    db.ExecNonQuery("spProcessWIPUndoMarkBilled")
                    ' A return of -2 is reported as -200 only when exactly one row was selected.
                    ' With several rows no error is added for such keys, and the remaining keys
                    ' are still processed.
                    If db.ReturnValue = -2 And mvSelected.Length = 1 Then
                        appendError("-200", "row")
                    End If

                Next
            Else
                doProcessTran = False
            End If

            data.Add("TotalProcessed", lProcessedCount)
            data.Add("TransactionTotal", transactionCount)

            If doProcessTran Then
                logTransacations()
            End If

        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try
        db.AutoCloseConnection = True

        ProjectRollup(lProjectKey)

        Return setResponse()

    End Function


    ''' <summary>
    ''' Reverses write-offs and transfers on the selected rows through
    ''' spProcessWIPUndoWriteOffTransfer, skipping purchase order rows. It then logs the rows and
    ''' rolls up the project.
    ''' </summary>
    Function undoWriteOff(ByVal request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        Dim lProject As Object = parms("Project")
        Dim lProjectKey As Long = Utilities.OverrideBlank(lProject("ProjectKey"), 0)

        If Not checkAccess("tProject", lProjectKey) Then
            Return setResponseAccessDenied()
        End If

        Dim mvSelected As Array = parms("Selected")
        Dim msAction As String = Utilities.OverrideBlank(parms("Action"), "")
        Dim mbSummary As Boolean = Utilities.OverrideBlank(parms("Summary"), False)
        Dim mlTabIndex As Integer = Utilities.OverrideBlank(parms("TabIndex"), 0)

        Dim options As Object = parms("Options")

        Dim lsSQL As String = ""
        Dim lsEntity As String = ""
        Dim lsEntityKey As String = ""
        Dim mlAction As Integer
        Dim doProcessTran As Boolean

        mlAction = convertAction(msAction)

        'Set this flag in case of an error so we don't log anything. Currently the sp doesn't error.
        doProcessTran = True
        db.AutoCloseConnection = False

        Try
            getKeys()

            db.RemoveParameters()
            lsSQL = "select * from #tProcWIPKeys "
            Dim dvOpenOrders As DataView = db.ExecuteDataView(CommandType.Text, lsSQL)
            Dim lProcessedCount As Long = 0
            If db.Populated Then
                For Each drOrder In dvOpenOrders
                    lProcessedCount = lProcessedCount + 1
                    lsEntity = Utilities.OverrideBlank(drOrder.Item("EntityType"), "")
                    lsEntityKey = Utilities.OverrideBlank(drOrder.Item("EntityKey"), "")

                    lsEntity = convertWIPType(lsEntity)

                    ' Order rows are counted in TotalProcessed, but no undo is run for them.
                    If lsEntity <> "ORDER" Then

                        db.RemoveParameters()
                        db.AddParameter("@EntityKey", lsEntityKey)
                        db.AddParameter("@WOType", lsEntity)
                        db.AddParameter("@CompanyKey", companyKey)
                        ' When UsePostingDateForTransfer = 1, PostingDate from the top-level
                        ' request, not from Options, becomes the transfer date; otherwise null is
                        ' passed.
                        If Utilities.OverrideBlank(parms("UsePostingDateForTransfer"), 0) = 1 Then
                            db.AddParameter("@TransferDate", parms("PostingDate"))
                        Else
                            db.AddParameter("@TransferDate", DBNull.Value)
                        End If
                        db.AddParameter("@UserKey", userKey)
                        db.ExecNonQuery("spProcessWIPUndoWriteOffTransfer")
                        ' As in undoMarkBilled, a -2 result becomes -200 only for a single
                        ' selected row.
                        If db.ReturnValue = -2 And mvSelected.Length = 1 Then
                            appendError("-200", "row")
                        End If

                    End If

                Next
            Else
                doProcessTran = False
            End If

            data.Add("TotalProcessed", lProcessedCount)
            data.Add("TransactionTotal", transactionCount)

            If doProcessTran Then
                logTransacations()
            End If

        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try
        db.AutoCloseConnection = True

        ProjectRollup(lProjectKey)

        Return setResponse()

    End Function

    '		Billing.taskChange
    '***************************
    Function taskChange(ByVal request As ASObject) As ASObject

        ' Moves a time entry to another task. validateTaskChange checks the new task, then
        ' updateLabor writes the change, the project is rolled up and the selection is logged. If
        ' validation fails, its errors are returned and nothing is changed.
        If Not initRequest(request) Then Return response

        Dim lProject As Object = parms("Project")
        Dim lProjectKey As Long = Utilities.OverrideBlank(lProject("ProjectKey"), 0)

        If Not checkAccess("tProject", lProjectKey) Then
            Return setResponseAccessDenied()
        End If

        Dim mbOrdersOnly As Boolean
        Dim mlTimeEntryKey As String
        Dim mlTimeEntrySplitKey As String
        Dim lsSQL As String
        Dim mlExpenseEntryKey As String

        ' TimeEntryRow carries the time entry with its new TaskID. updateLabor reads the same row
        ' from parms again.
        Dim lWhiteRow As Object = parms("TimeEntryRow")
        Dim lsToTaskID As String = Utilities.OverrideBlank(lWhiteRow("TaskID"))

        Dim logTransaction As Boolean = True

        Try

            If validateTaskChange(lWhiteRow, lProjectKey, lsToTaskID) Then
                ' updateLabor receives the same request, so it runs initRequest again along with
                ' its own tTime and tProject access checks.
                updateLabor(request)
                ' When accessDenied is set after updateLabor, the rollup and logging are skipped.
                If accessDenied Then Return setResponse()
                ProjectRollup(lProjectKey)

                If logTransaction Then
                    logTransacations()
                End If

            End If

        Catch ex As Exception
            appendError(ex.Message, "row")
            db.AutoCloseConnection = True
        End Try

        Return setResponse()

    End Function

    '		Billing.processWorkSheetTransfer
    '****************************************
    Function processWorkSheetTransfer(ByVal request As ASObject) As ASObject

        ' Transfers the selected costs to another project and an optional task, calling
        ' spProcessTranTransfers once per key. The destination project is validated first, and any
        ' error returns before the connection is held open. Then come getKeys, task validation,
        ' the transfers with per-row logging, and finally the transfer fix, rollups and
        ' transfer-info updates on both projects.
        If Not initRequest(request) Then Return response

        Dim lProject As Object = parms("Project")
        Dim lProjectKey As Long = Utilities.OverrideBlank(lProject("ProjectKey"), 0)

        If Not checkAccess("tProject", lProjectKey) Then
            Return setResponseAccessDenied()
        End If

        Dim mvSelected As Array = parms("Selected")
        Dim mbSummary As Boolean = Utilities.OverrideBlank(parms("Summary"), False)
        Dim msAction As String = Utilities.OverrideBlank(parms("Action"), "")
        Dim mlTabIndex As Integer = Utilities.OverrideBlank(parms("TabIndex"), 0)

        Dim options As Object = parms("Options")

        Dim lsSQL As String = ""
        Dim mlAction As Integer = convertAction(msAction)
        Dim msEntity As String = ""
        Dim msEntityKey As String = ""
        ' TransferDate from Options becomes the transfer date and defaults to the current date and
        ' time.
        Dim mdPostingDate As DateTime = Utilities.OverrideBlank(options("TransferDate"), Now())
        Dim mlClassKey As Long = Utilities.OverrideBlank(lProject("ClassKey"), 0)
        Dim mlGLCompanyKey As Long = Utilities.OverrideBlank(lProject("GLCompanyKey"), 0)
        Dim mlOfficeKey As Long = Utilities.OverrideBlank(lProject("OfficeKey"), 0)
        Dim msToProjectNumber As String = Utilities.OverrideBlank(options("ToProjectNumber"), "")
        Dim msToTaskID As String = Utilities.OverrideBlank(options("ToTaskID"), "")
        Dim mlToProjectKey As Long = Utilities.OverrideBlank(options("ToProjectKey"), 0)
        Dim mlToTaskKey As Long = Utilities.OverrideBlank(options("ToTaskKey"), 0)

        Dim blnDoTransfers As Boolean = True

        Dim vf As Functions = New Functions()

        If msToProjectNumber.Length = 0 Then
            appendError("-10000", "row")
        Else

            ' ValidProject is given the entered project number and the incoming ToProjectKey. It
            ' returns the destination key to use; a result of 0 becomes -10001 and -1 becomes
            ' -10002.
            mlToProjectKey = vf.ValidProject(companyKey, msToProjectNumber, userKey, ProjectActiveStatus.both, -1, DBWarehouseError.NoError, mlToProjectKey)

            If mlToProjectKey = 0 Then
                appendError("-10001", "row")
            End If

            If mlToProjectKey = -1 Then
                appendError("-10002", "row")
            End If

        End If

        ' The call stops here, before any temp table is created, when the destination is missing
        ' or cannot be used.
        If errorsExist() Then
            Return setResponse()
        End If

        db.AutoCloseConnection = False
        Try

            getKeys()

            db.RemoveParameters()
            lsSQL = "select * from #tProcWIPKeys "
            Dim dvOpenOrders As DataView = db.ExecuteDataView(CommandType.Text, lsSQL)
            Dim lTransferCount As Long = 0
            If db.Populated Then

                ' Task validation runs only when keys exist. If it fails, no key is transferred,
                ' but the completion steps below still run with a count of 0.
                If validateTasksForTransfer(dvOpenOrders, mlToProjectKey, msToTaskID) Then

                    Dim userSession As DBSession = New DBSession()
                    userSession.Load("user", userKey)

                    For Each drOrder In dvOpenOrders

                        lTransferCount = lTransferCount + 1

                        msEntity = Utilities.OverrideBlank(drOrder.Item("EntityType"), "")
                        msEntityKey = Utilities.OverrideBlank(drOrder.Item("EntityKey"), "")

                        ' The entity type is converted to the WIP code, such as LABOR or EXPRPT,
                        ' that spProcessTranTransfers receives. The row filter in logTransacations
                        ' compares against this same text.
                        msEntity = convertWIPType(msEntity)

                        db.RemoveParameters()
                        db.AddParameter("@UserKey", SqlDbType.Int, 16, userSession.UserKey)
                        db.AddParameter("@ToProjectKey", mlToProjectKey)
                        db.AddParameter("@ToTaskKey", Utilities.DBValue(mlToTaskKey, 0))
                        db.AddParameter("@TranType", msEntity)
                        db.AddParameter("@TranKey", msEntityKey)
                        db.AddParameter("@TransferDate", SqlDbType.SmallDateTime, 16, Utilities.DBValue(mdPostingDate))
                        db.ExecNonQuery("spProcessTranTransfers")

                        ' A negative result is mapped to a client code, mostly by an offset (-1000
                        ' becomes -11000, -15 becomes -10015). Codes -2001 to -2010 pass through
                        ' unchanged, and unknown values become -11000. The loop then moves on to
                        ' the next key.
                        If db.ReturnValue < 0 Then
                            blnDoTransfers = False
                            Select Case db.ReturnValue
                                Case -1000
                                    appendError("-11000", "row")
                                Case -999
                                    appendError("-10999", "row")
                                Case -200
                                    appendError("-10200", "row")
                                Case -101
                                    appendError("-10101", "row")
                                Case -100
                                    appendError("-10100", "row")
                                Case -95
                                    appendError("-10095", "row")
                                Case -90
                                    appendError("-10090", "row")
                                Case -15
                                    appendError("-10015", "row")
                                Case -13
                                    appendError("-10013", "row")
                                Case -10
                                    appendError("-10010", "row")
                                Case -9
                                    appendError("-10009", "row")
                                Case -8
                                    appendError("-10008", "row")
                                Case -7
                                    appendError("-10007", "row")
                                Case -1300
                                    appendError("-11300", "row")
                                Case -2010
                                    appendError("-2010", "row")
                                Case -2005
                                    appendError("-2005", "row")
                                Case -2004
                                    appendError("-2004", "row")
                                Case -2003
                                    appendError("-2003", "row")
                                Case -2002
                                    appendError("-2002", "row")
                                Case -2001
                                    appendError("-2001", "row")
                                Case Else
                                    appendError("-11000", "row")
                            End Select
                        Else
                            ' A success sets blnDoTransfers back to True, so the completion steps
                            ' below follow the outcome of the last key processed. Each successful
                            ' key is logged immediately with its own entity and key.
                            blnDoTransfers = True
                            logTransacations(msEntity, msEntityKey)
                        End If

                    Next
                End If

                If blnDoTransfers Then
                    data.Add("TotalProcessed", lTransferCount)
                    data.Add("TransactionTotal", transactionCount)

                    ' The temp tables are no longer read once the loop has ended.
                    db.AutoCloseConnection = True

                    If lProjectKey > 0 Then
                        db.RemoveParameters()
                        db.AddParameter("@ProjectKey", lProjectKey)
                        db.ExecNonQuery(CommandType.StoredProcedure, "spProcessTranTransferFix", True)
                    End If

                    ' Both projects are rolled up, then sptProjectRollupUpdateTransferInfo runs
                    ' for the destination and then the source.
                    ProjectRollup(lProjectKey)
                    ProjectRollup(mlToProjectKey)

                    db.RemoveParameters()
                    db.AddParameter("@ProjectKey", mlToProjectKey)
                    db.ExecNonQuery(CommandType.StoredProcedure, "sptProjectRollupUpdateTransferInfo", True)

                    db.RemoveParameters()
                    db.AddParameter("@ProjectKey", lProjectKey)
                    db.ExecNonQuery(CommandType.StoredProcedure, "sptProjectRollupUpdateTransferInfo", True)

                End If
            End If ' End if db.Populated
        Catch ex As Exception
            appendError(ex.Message, "row")
            db.AutoCloseConnection = True
        End Try
        db.AutoCloseConnection = True
        Return setResponse()

    End Function

    '		Billing.changeTransferDate
    '********************************
    Function changeTransferDate(ByVal request As ASObject) As ASObject

        ' Sets a new transfer date on each selected transaction through
        ' spProcessTranTransferChangeDate, then logs the selection. Neither project is rolled up.
        If Not initRequest(request) Then Return response

        Dim lProject As Object = parms("Project")
        Dim lProjectKey As Long = Utilities.OverrideBlank(lProject("ProjectKey"), 0)

        If Not checkAccess("tProject", lProjectKey) Then
            Return setResponseAccessDenied()
        End If

        Dim mvSelected As Array = parms("Selected")
        Dim msAction As String = Utilities.OverrideBlank(parms("Action"), "")
        Dim mbSummary As Boolean = Utilities.OverrideBlank(parms("Summary"), False)
        Dim mlTabIndex As Integer = Utilities.OverrideBlank(parms("TabIndex"), 0)

        Dim options As Object = parms("Options")

        Dim lsSQL As String = ""
        Dim mlAction As Integer
        Dim msEntity As String = ""
        Dim msEntityKey As String = ""
        ' When TransferDate is absent from Options, the current date and time is used.
        Dim mdTransferDate As DateTime = Utilities.OverrideBlank(options("TransferDate"), Now())
        Dim doTransfers As Boolean

        mlAction = convertAction(msAction)

        'Set this flag in case of an error so we don't log anything. 
        doTransfers = True
        db.AutoCloseConnection = False

        Try
            getKeys()

            db.RemoveParameters()
            lsSQL = "select * from #tProcWIPKeys "
            Dim dvOpenOrders As DataView = db.ExecuteDataView(CommandType.Text, lsSQL)
            Dim lTransferCount As Long = 0
            If db.Populated Then
                For Each drOrder In dvOpenOrders

                    lTransferCount = lTransferCount + 1
                    msEntity = Utilities.OverrideBlank(drOrder.Item("EntityType"), "")
                    msEntityKey = Utilities.OverrideBlank(drOrder.Item("EntityKey"), "")

                    ' The temp table's type name, such as Time or MiscExpense, becomes a table
                    ' name such as tTime or tMiscCost, which the procedure receives as @Entity.
                    msEntity = convertTypeToTableName(msEntity)

                    db.RemoveParameters()
                    db.AddParameter("@Entity", msEntity)
                    ' Time keys are not numeric, so they go in @UIDEntityKey with @EntityKey set
                    ' to null. Other keys are converted with CLng, so "123" becomes 123, and sent
                    ' in @EntityKey.
                    If msEntity = "tTime" Then
                        db.AddParameter("@EntityKey", DBNull.Value)
                        db.AddParameter("@UIDEntityKey", msEntityKey)
                    Else
                        db.AddParameter("@EntityKey", CLng(msEntityKey))
                        db.AddParameter("@UIDEntityKey", DBNull.Value)
                    End If
                    db.AddParameter("@NewDate", SqlDbType.SmallDateTime, 16, Utilities.DBValue(mdTransferDate))
                    db.ExecNonQuery("spProcessTranTransferChangeDate")

                Next
            Else
                doTransfers = False
            End If

            data.Add("TotalProcessed", lTransferCount)
            data.Add("TransactionTotal", transactionCount)

            If doTransfers Then
                logTransacations()
            End If

        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        db.AutoCloseConnection = True
        Return setResponse()

    End Function

    '		Billing.closeOrders
    '********************************
    Function closeOrders(ByVal request As ASObject) As ASObject

        ' Closes the purchase order lines in the selection. getKeys(1) asks for order keys only,
        ' and closeOrder closes and logs each resulting key. No rollup or transaction log follows.
        If Not initRequest(request) Then Return response

        Dim lProject As Object = parms("Project")
        Dim lProjectKey As Long = Utilities.OverrideBlank(lProject("ProjectKey"), 0)

        If Not checkAccess("tProject", lProjectKey) Then
            Return setResponseAccessDenied()
        End If

        Dim mvSelected As Array = parms("Selected")
        Dim mbSummary As Boolean = Utilities.OverrideBlank(parms("Summary"), False)
        Dim msAction As String = Utilities.OverrideBlank(parms("Action"), "")
        Dim mlTabIndex As Integer = Utilities.OverrideBlank(parms("TabIndex"), 0)

        Dim options As Object = parms("Options")

        Dim lsSQL As String = ""
        Dim mlPurchaseOrderDetailKey As Long
        Dim dvKeys As DataView
        Dim drRow As DataRowView
        Dim mlAction As Integer
        Dim msEntity As String = ""
        Dim msEntityKey As String = ""

        mlAction = convertAction(msAction)

        db.AutoCloseConnection = False

        Try

            getKeys(1)

            lsSQL = "select * from #tProcWIPKeys"
            db.RemoveParameters()
            dvKeys = db.ExecuteDataView(CommandType.Text, lsSQL)

            ' Automatic closing is turned back on once the keys have been read, because closeOrder
            ' does not use the temp tables.
            db.AutoCloseConnection = True

            Dim lfFunction As New Functions
            Dim mSession As New DBSession
            mSession.Load("user", userKey)

            For Each drRow In dvKeys
                mlPurchaseOrderDetailKey = Utilities.OverrideNull(drRow("EntityKey"), 0)
                ' One Functions instance and one loaded user session are created above and shared
                ' by every closeOrder call.
                closeOrder(lfFunction, mSession, mlPurchaseOrderDetailKey)
            Next

        Catch ex As Exception
            appendError(ex.Message, "row")
            db.AutoCloseConnection = True
        End Try

        Return setResponse()

    End Function
    ''' <summary>
    ''' Closes one purchase order line. The line is looked up only among open lines, so a missing or
    ''' already closed line returns with no change. Otherwise sptPurchaseOrderDetailChangeClose
    ''' closes it and a Line Closed event is logged on the purchase order.
    ''' </summary>
    Private Sub closeOrder(ByRef f As Functions, ByRef s As DBSession, ByVal purchaseOrderDetailKey As Long)
        Dim mlPurchaseOrderKey As Long
        Dim msPurchaseOrderNumber As String = ""
        Dim mlPurchaseOrderLineNumber As Integer
        Dim lsSQL As String = ""

        lsSQL = "select po.PurchaseOrderKey, po.PurchaseOrderNumber, pod.LineNumber from tPurchaseOrder po (nolock) "
        lsSQL += "inner join tPurchaseOrderDetail pod (nolock) on po.PurchaseOrderKey = pod.PurchaseOrderKey "
        lsSQL += " where pod.Closed = 0 and pod.PurchaseOrderDetailKey = " & purchaseOrderDetailKey
        db.RemoveParameters()
        Dim drPOD As DataRow = db.ExecuteDataRow(CommandType.Text, lsSQL)
        If db.Populated Then
            mlPurchaseOrderKey = Utilities.OverrideNull(drPOD("PurchaseOrderKey"), 0)
            mlPurchaseOrderLineNumber = Utilities.OverrideNull(drPOD("LineNumber"), 0)
            msPurchaseOrderNumber = Utilities.OverrideNull(drPOD("PurchaseOrderNumber"), "")
        Else
            Exit Sub
        End If

        ' UserKey comes from the session passed in, not from userKey.
        db.RemoveParameters()
        db.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, purchaseOrderDetailKey)
        db.AddParameter("@Closed", 1)
        db.AddParameter("@UserKey", SqlDbType.Int, 16, s.UserKey)
        db.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
        db.ExecNonQuery("sptPurchaseOrderDetailChangeClose")

        If mlPurchaseOrderKey > 0 Then
            f.LogEvent(s, "Purchase Order", mlPurchaseOrderKey, "Line Closed",
                0, "Purchase Order " & msPurchaseOrderNumber & " line " & CStr(mlPurchaseOrderLineNumber) & " was closed on the project screen.",
                msPurchaseOrderNumber)
        End If
    End Sub

    '		Billing.updateTransaction
    '*****************************************
    Function updateTransaction(ByVal request As ASObject) As ASObject

        ' Saves edits to one grid transaction. Labor goes through the time procedures, using the
        ' transfer variant when the entry has been posted to WIP (WIPPostingInKey > 0). Other
        ' types have their billable amount changed through spProcessWIPEditUpdate, followed by a
        ' project rollup. Only the non-labor branch calls ProjectRollup here.
        If Not initRequest(request) Then Return response

        Dim lTransaction As Object = parms("transaction")
        Dim msEntity As String = Utilities.OverrideBlank(lTransaction("Type"), "")
        Dim msEntityKey As String = Utilities.OverrideBlank(lTransaction("TranKey"), "")
        ' BillableCost is rounded to 2 places and used only for non-labor rows.
        Dim botherTotalCost As Double = Utilities.OverrideBlank(lTransaction("BillableCost"), 0.0#, "", 2)
        Dim botherActualCost As String = ""
        Dim mlNetChanged As Long = Utilities.OverrideBlank(lTransaction("NetChanged"), 0)
        Dim mdCostRate As Double = Utilities.OverrideBlank(lTransaction("CostRate"), 0.0#, "", 2)

        Dim newTimeKey As String

        If Not checkAccess("tProject", Utilities.OverrideBlank(lTransaction("ProjectKey"), 0)) Then
            Return setResponseAccessDenied()
        End If
        ' Labor also needs access to the time entry itself, which is checked by its key.
        If msEntity = "LABOR" AndAlso Not checkAccess("tTime", 0, "", , , , msEntityKey) Then
            Return setResponseAccessDenied()
        End If

        If msEntity = "LABOR" Then
            If Utilities.OverrideBlank(lTransaction("WIPPostingInKey")) > 0 Then
                'Change rate on time to new rate written down by transfer.
                'update cost rate
                If mlNetChanged = 1 Then
                    ' When NetChanged = 1, the cost rate is saved through sptTimeUpdateCost before
                    ' the service and rate update that follows.
                    db.RemoveParameters()
                    db.AddParameter("@TimeKey", msEntityKey)
                    db.AddParameter("@CostRate", mdCostRate)
                    db.ExecNonQuery(CommandType.StoredProcedure, "sptTimeUpdateCost", True)
                End If

                ' Posted time is changed through sptTimeUpdateTransfer with service, rate level,
                ' rate, transfer date and comments. RateLevel defaults to 1 and the rate keeps 4
                ' decimal places. Results -3, -2 and -1 map to -303, -302 and -301.
                db.RemoveParameters()
                db.AddParameter("@TimeKey", msEntityKey)
                db.AddParameter("@ServiceKey", Utilities.DBValue(Utilities.OverrideBlank(lTransaction("ItemKey"), 0, ""), 0))
                db.AddParameter("@RateLevel", Utilities.OverrideBlank(lTransaction("RateLevel"), 1, ""))
                db.AddParameter("@ActualRate", Utilities.OverrideBlank(lTransaction("UnitRate"), 0.0#, "", 4))
                db.AddParameter("@TransferDate", lTransaction("TransferDate"))
                db.AddParameter("@Comments", lTransaction("Comments"))
                db.ExecNonQuery(CommandType.StoredProcedure, "sptTimeUpdateTransfer", True)
                If db.ReturnValue < 0 Then
                    Select Case db.ReturnValue
                        Case -3
                            appendError("-303", "row")
                        Case -2
                            appendError("-302", "row")
                        Case -1
                            appendError("-301", "row")
                    End Select
                End If

                ' After the transfer update, the entry's TransferToKey is read and sent as
                ' newTimeKey so the client can follow the entry it now points to. A null key is
                ' sent as an empty string.
                Dim lsWhereClause As String = "select TransferToKey from tTime (nolock) where TimeKey = @TimeKey"
                db.RemoveParameters()
                db.AddParameter("@TimeKey", msEntityKey)

                Dim drTime As DataRow = db.ExecuteDataRow(CommandType.Text, lsWhereClause)
                If db.Populated Then
                    newTimeKey = Utilities.OverrideNull(drTime("TransferToKey"), "")
                    data.Add("newTimeKey", newTimeKey)
                End If

            Else
                'update cost rate
                If mlNetChanged = 1 Then
                    db.RemoveParameters()
                    db.AddParameter("@TimeKey", msEntityKey)
                    db.AddParameter("@CostRate", mdCostRate)
                    db.ExecNonQuery(CommandType.StoredProcedure, "sptTimeUpdateCost", True)
                End If

                ' Unposted time is updated in mode 2 with project, task, service, rate level, rate
                ' and comments. Only a result of -1 is mapped, to -201.
                db.RemoveParameters()
                db.AddParameter("@TimeKey", msEntityKey)
                db.AddParameter("@ProjectKey", lTransaction("ProjectKey"))
                db.AddParameter("@TaskKey", Utilities.DBValue(Utilities.OverrideBlank(lTransaction("TaskKey"), 0, ""), 0))
                db.AddParameter("@ServiceKey", Utilities.DBValue(Utilities.OverrideBlank(lTransaction("ItemKey"), 0, ""), 0))
                db.AddParameter("@RateLevel", Utilities.OverrideBlank(lTransaction("RateLevel"), 1, ""))
                db.AddParameter("@ActualRate", Utilities.OverrideBlank(lTransaction("UnitRate"), 0.0#, "", 4))
                db.AddParameter("@Mode", 2)
                db.AddParameter("@Comments", lTransaction("Comments"))
                db.ExecNonQuery(CommandType.StoredProcedure, "sptTimeUpdate", True)
                If db.ReturnValue < 0 Then
                    Select Case db.ReturnValue
                        Case -1
                            appendError("-201", "row")
                    End Select
                End If

            End If
        Else
            ' Non-labor rows are changed only in their billable amount, using the type and key
            ' from the grid.
            db.RemoveParameters()
            db.AddParameter("@EntityType", msEntity)
            db.AddParameter("@EntityKey", msEntityKey)
            db.AddParameter("@BillableCost", botherTotalCost)
            db.ExecNonQuery(CommandType.StoredProcedure, "spProcessWIPEditUpdate", True)

            ProjectRollup(lTransaction("ProjectKey"))
        End If

        Return setResponse()

    End Function

    '		Billing.updateTimeService
    '*****************************************
    Function updateTimeService(ByVal request As ASObject) As ASObject

        ' Changes the service on several time entries to one ServiceKey, checking tTime access for
        ' each entry. A denied entry ends the call at that point, and the entries before it in the
        ' array have already been changed.
        If Not initRequest(request) Then Return response
        Dim lTransactions As Array = parms("Transactions")
        Dim strUIDTranKey As String = ""


        ' A blank ServiceKey becomes 0 and is still sent as the new service.
        Dim lServiceKey As Long = Utilities.OverrideBlank(parms("ServiceKey"), 0, "")
        For Each row In lTransactions
            strUIDTranKey = Utilities.OverrideNull(row("UIDTranKey"), "")
            If Not checkAccess("tTime", 0, "", , , , strUIDTranKey) Then
                Return setResponseAccessDenied()
            End If

            db.RemoveParameters()
            db.AddParameter("@TimeKey", strUIDTranKey)
            db.AddParameter("@NewServiceKey", lServiceKey)
            db.ExecNonQuery(CommandType.StoredProcedure, "sptTimeUpdateServiceDWA", True)
        Next
        Return setResponse()

    End Function

    '		updateLabor
    '*****************************************
    Function updateLabor(ByVal request As ASObject) As ASObject
        ' Updates one time entry's project, task, service and rate from TimeEntryRow in mode 2,
        ' after checking access to both the entry and its project. It serves requests directly and
        ' is also called by taskChange.
        If Not initRequest(request) Then Return response

        Dim lTimeEntry As Object = parms("TimeEntryRow")
        If Not checkAccess("tTime", 0, "", , , , Utilities.OverrideBlank(lTimeEntry("TranKey"), "")) Then
            Return setResponseAccessDenied()
        End If
        If Not checkAccess("tProject", Utilities.OverrideBlank(lTimeEntry("ProjectKey"), 0)) Then
            Return setResponseAccessDenied()
        End If
        ' TaskKey and ServiceKey of 0 pass through DBValue with 0, and RateLevel defaults to 1.
        ' Only a result of -1 is mapped, to -201.
        db.RemoveParameters()
        db.AddParameter("@TimeKey", Utilities.OverrideBlank(lTimeEntry("TranKey"), ""))
        db.AddParameter("@ProjectKey", lTimeEntry("ProjectKey"))
        db.AddParameter("@TaskKey", Utilities.DBValue(Utilities.OverrideBlank(lTimeEntry("TaskKey"), 0, ""), 0))
        db.AddParameter("@ServiceKey", Utilities.DBValue(Utilities.OverrideBlank(lTimeEntry("ItemKey"), 0, ""), 0))
        db.AddParameter("@RateLevel", Utilities.OverrideBlank(lTimeEntry("RateLevel"), 1, ""))
        db.AddParameter("@ActualRate", Utilities.OverrideBlank(lTimeEntry("UnitRate"), 0.0#, "", 4))
        db.AddParameter("@Mode", 2)
        db.AddParameter("@Comments", lTimeEntry("Comments"))
        db.ExecNonQuery(CommandType.StoredProcedure, "sptTimeUpdate", True)
        If db.ReturnValue < 0 Then
            Select Case db.ReturnValue
                Case -1
                    appendError("-201", "row")
            End Select
        End If

        Return setResponse()
    End Function

    '		Billing.splitTimeEntry
    '*****************************************
    Function splitTimeEntry(ByVal request As ASObject) As ASObject

        ' Splits the given Hours off a time entry, with SplitOnly = 1 and no write-off reason.
        ' Posted time (WIPPostingInKey > 0) uses spProcessWIPLaborPartialWriteOffTransfer and
        ' unposted time uses spProcessWIPLaborPartialWriteOff, each with its own mapping of
        ' negative results. Only the tTime access check is made.
        If Not initRequest(request) Then Return response

        Dim lTransaction As Object = parms("transaction")

        If Not checkAccess("tTime", 0, "", , , , Utilities.OverrideBlank(lTransaction("TimeKey"), "")) Then
            Return setResponseAccessDenied()
        End If

        If Utilities.OverrideBlank(lTransaction("WIPPostingInKey")) > 0 Then
            db.RemoveParameters()
            db.AddParameter("@TimeKey", Utilities.OverrideBlank(lTransaction("TimeKey"), ""))
            ' Hours are rounded to 3 decimal places. Overtime is passed through and defaults to 0.
            db.AddParameter("@WriteOffHours", Utilities.OverrideBlank(lTransaction("Hours"), 0.0#, "", 3))
            db.AddParameter("@WriteOffReasonKey", 0)
            db.AddParameter("@PostingDate", lTransaction("TransferDate"))
            db.AddParameter("@SplitOnly", 1)
            db.AddParameter("@Overtime", Utilities.OverrideBlank(lTransaction("Overtime"), 0))

            ' Results -2 to -6 map to -402 to -406, and -7 maps to -603.
            db.ExecNonQuery(CommandType.StoredProcedure, "spProcessWIPLaborPartialWriteOffTransfer", True)
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -2
                        appendError("-402", "row")
                    Case -3
                        appendError("-403", "row")
                    Case -4
                        appendError("-404", "row")
                    Case -5
                        appendError("-405", "row")
                    Case -6
                        appendError("-406", "row")
                    Case -7
                        appendError("-603", "row")
                End Select
            End If
        Else
            db.RemoveParameters()
            db.AddParameter("@TimeKey", Utilities.OverrideBlank(lTransaction("TimeKey"), ""))
            db.AddParameter("@WriteOffHours", Utilities.OverrideBlank(lTransaction("Hours"), 0.0#, "", 3))
            db.AddParameter("@WriteOffReasonKey", 0)
            db.AddParameter("@PostingDate", lTransaction("TransferDate"))
            db.AddParameter("@SplitOnly", 1)
            db.AddParameter("@Overtime", Utilities.OverrideBlank(lTransaction("Overtime"), 0))

            ' Results -1 to -3 map to -601 to -603.
            db.ExecNonQuery(CommandType.StoredProcedure, "spProcessWIPLaborPartialWriteOff", True)
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError("-601", "row")
                    Case -2
                        appendError("-602", "row")
                    Case -3
                        appendError("-603", "row")
                End Select
            End If
        End If

        Return setResponse()

    End Function

    '		Billing.getNewRate
    '***************************
    Function getNewRate(ByVal request As ASObject) As ASObject

        ' Prices a time entry under new settings without saving anything. The entry's user is read
        ' from tTime, sptTimeGetRate returns the hourly rate for that user, project, task, service
        ' and rate level, and the total is hours × rate rounded to cents.
        If Not initRequest(request) Then Return response

        Dim lTime As Object = parms("time")

        Dim msMiscCostKey As String
        Dim mlHours As Double = Utilities.OverrideBlank(lTime("Hours"), 0.0#, "", 3)
        Dim mlTranKey As String = Utilities.OverrideBlank(lTime("TranKey"), "")
        Dim mlEmployeeKey As Long
        db.RemoveParameters()
        Dim lsSQL As String = "Select UserKey from tTime (nolock) where TimeKey = @TimeKey"
        db.AddParameter("@TimeKey", mlTranKey)
        ' The UserKey of the time entry, not the caller's userKey, is what the rate lookup below
        ' receives.
        mlEmployeeKey = db.ExecScalar(CommandType.Text, lsSQL)
        db.RemoveParameters()

        db.AddParameter("@UserKey", mlEmployeeKey)
        db.AddParameter("@ProjectKey", lTime("ProjectKey"))
        db.AddParameter("@TaskKey", Utilities.DBValue(Utilities.OverrideBlank(lTime("TaskKey"), 0, ""), 0))
        db.AddParameter("@ServiceKey", Utilities.DBValue(Utilities.OverrideBlank(lTime("ItemKey"), 0, ""), 0))
        db.AddParameter("@RateLevel", lTime("RateLevel"))
        db.AddParameter("@oHourlyRate", SqlDbType.Money, ParameterDirection.Output)

        db.ExecNonQuery("sptTimeGetRate")
        ' The output rate keeps 4 decimal places and becomes 0 when null.
        Dim mdRate As Double = Utilities.OverrideNull(db.GetParameterValue("@oHourlyRate"), 0.0#, 4)
        ' Math.Round defaults to banker's rounding. 7.5 hours at 120.00 gives 900.00. 2.333 hours
        ' at 85.50 gives 199.4715, which rounds to 199.47. An exact half cent rounds to the even
        ' cent.
        Dim mdTotalCost As Double = Math.Round(mlHours * mdRate, 2)

        data.Add("Rate", mdRate)
        data.Add("Total", mdTotalCost)

        Return setResponse()

    End Function

    '		Billing.splitExpense
    '*****************************************
    Function splitExpense(ByVal request As ASObject) As ASObject

        ' Splits a transaction into the given total and billable parts through
        ' spProcessWIPSplitExpense, dated with TransferDate and recorded for the current user.
        ' Errors come back as message text, not codes.
        If Not initRequest(request) Then Return response

        Dim lTransaction As Object = parms("transaction")

        If Not checkAccess("tProject", Utilities.OverrideBlank(lTransaction("ProjectKey"), 0)) Then
            Return setResponseAccessDenied()
        End If

        Try
            db.RemoveParameters()
            db.AddParameter("@Entity", Utilities.OverrideBlank(lTransaction("Type"), ""))
            ' EntityKey is numeric here and defaults to 0. Both amounts are rounded to 2 places.
            db.AddParameter("@EntityKey", Utilities.OverrideBlank(lTransaction("TranKey"), 0, ""))
            db.AddParameter("@SplitTotalCost", Utilities.OverrideBlank(lTransaction("TotalCost"), 0.0#, "", 2))
            db.AddParameter("@SplitBillableCost", Utilities.OverrideBlank(lTransaction("BillableCost"), 0.0#, "", 2))
            db.AddParameter("@PostingDate", lTransaction("TransferDate"))
            db.AddParameter("@UserKey", userKey)
            db.ExecNonQuery(CommandType.StoredProcedure, "spProcessWIPSplitExpense", True)
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -2
                        appendError("Unexpected error during expense split", "row")
                    Case -1
                        appendError("Error performing an adjustment/transfer after WIP posting during expense split", "row")
                    Case Else
                        appendError("Unexpected error " & db.ReturnValue & " during expense split", "row")
                End Select
            End If

        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try

        Return setResponse()

    End Function
    ''' <summary>
    ''' Maps WIP codes (LABOR, EXPRPT, MISCCOST, VOUCHER, ORDER) to type names, ignoring case.
    ''' Anything else gives an empty string. This is the reverse of convertWIPType.
    ''' </summary>
    Function convertProjectCostsType(ByVal type As String) As String

        Dim result As String = ""
        Select Case UCase(type)
            Case "LABOR"     '= Labor
                result = "Time"
            Case "EXPRPT"     '= Expense
                result = "Expense"
            Case "MISCCOST"     '= MiscExpense
                result = "MiscExpense"
            Case "VOUCHER"     '= Voucher
                result = "Voucher"
            Case "ORDER"     '= Order
                result = "Order"
        End Select
        Return result

    End Function

    ''' <summary>
    ''' Maps the type names read from #tProcWIPKeys (Time, Expense, MiscExpense, Voucher, Order) to
    ''' WIP codes. The match is case-sensitive, so "time" gives an empty string.
    ''' </summary>
    Function convertWIPType(ByVal type As String) As String

        Dim result As String = ""
        Select Case type
            Case "Time"
                result = "LABOR"
            Case "Expense"
                result = "EXPRPT"
            Case "MiscExpense"
                result = "MISCCOST"
            Case "Voucher"
                result = "VOUCHER"
            Case "Order"
                result = "ORDER"
        End Select
        Return result

    End Function
    ''' <summary>
    ''' Gives the table name for either naming form, ignoring case: Time and LABOR give tTime,
    ''' Expense and EXPRPT give tExpenseReceipt, and MiscExpense and MISCCOST give tMiscCost.
    ''' VOUCHER and ORDER cover both forms because those forms differ only in case. Unknown types
    ''' give an empty string.
    ''' </summary>
    Function convertTypeToTableName(ByVal type As String) As String

        Dim result As String = ""
        Select Case UCase(type)
            Case "TIME"
                result = "tTime"
            Case "EXPENSE"
                result = "tExpenseReceipt"
            Case "MISCEXPENSE"
                result = "tMiscCost"
            Case "VOUCHER"
                result = "tVoucherDetail"
            Case "ORDER"
                result = "tPurchaseOrderDetail"
            Case "LABOR"      'Adjustment
                result = "tTime"
            Case "EXPRPT"      'Adjustment
                result = "tExpenseReceipt"
            Case "MISCCOST"      'Adjustment
                result = "tMiscCost"
        End Select
        Return result

    End Function

    ''' <summary>
    ''' Turns an action name into the number passed to spProcessWIPWorksheetGetTabKeys, ignoring
    ''' case: writeoff 0, bill 1, markasbilled 2, hold 3, undoonhold 4, transfer 5,
    ''' undomarkedasbilled 6, undowriteoff 7, transferdate 8.
    ''' </summary>
    Function convertAction(ByVal action As String) As Integer

        Dim result As String = ""
        Select Case LCase(action)

            Case "writeoff"         '= WriteOff
                result = CStr(0)
            Case "bill"             '= Billing
                result = CStr(1)
            Case "markasbilled"    '= Mark as Billed
                result = CStr(2)
            Case "hold"        '= Place on hold
                result = CStr(3)
            Case "undoonhold"
                result = CStr(4)
            Case "transfer"    '= Transfer Costs
                result = CStr(5)
            Case "undomarkedasbilled"
                result = CStr(6)
            Case "undowriteoff"
                result = CStr(7)
            Case "transferdate"    '= Transfer date changing
                result = CStr(8)
        End Select

        Return CInt(result)

    End Function

    ''' <summary>
    ''' Runs Functions.ProjectRollup for one project with ProjectRollupTranType.All and a fixed set
    ''' of flags, creating a new Functions instance on each call.
    ''' </summary>
    Private Sub ProjectRollup(ByVal projectKey As Long)
        Dim vf As New Functions

        vf.ProjectRollup(0, projectKey, ProjectRollupTranType.All, 1, 1, 1, 1, 1, 0)

    End Sub

    ''' <summary>
    ''' Checks that the destination task suits the transfer before any cost moves. It notes whether
    ''' the keys hold time, other costs or both. It requires a task ID when time is present or the
    ''' session requires tasks, and validates that task for the matching entity set. Without the
    ''' completed-task right, it also checks each time entry. It returns False as soon as errors
    ''' exist, and True for an empty key set.
    ''' </summary>
    Private Function validateTasksForTransfer(ByRef dvKeys As DataView, ByVal mlToProjectKey As Long, ByVal msToTaskID As String) As Boolean

        Dim mbTime As Boolean
        Dim mbMisc As Boolean
        Dim msEntity As String = ""
        Dim msEntityKey As String = ""
        Dim msRightsEntity As String = ""
        Dim ret As Long
        Dim blnTimeCanHaveCompletedTask As Boolean
        Dim blnExpenseCanHaveCompletedTask As Boolean
        Dim vf As Functions = New Functions()
        Dim s As DBSession = New DBSession

        ' An empty key list passes at once, without loading the session.
        If dvKeys.Count = 0 Then
            Return True
        End If

        s.Load("user", userKey)


        'figure out which tran types we have. Validate tasks should inform user if none exist.
        For Each rowa In dvKeys
            ' Any type other than Time counts as a non-time cost.
            msEntity = Utilities.OverrideNull(rowa.Item("EntityType"), "")
            msEntityKey = Utilities.OverrideNull(rowa.Item("EntityKey"), "")

            If msEntity = "Time" Then
                mbTime = True
            Else
                mbMisc = True
            End If

        Next

        ' Or is used, so a time row alone is enough to require a task. A missing task ID adds
        ' -100.
        If mbTime = True Or s.RequireTasks = True Then
            If Len(msToTaskID) = 0 Then    'Check Task.
                appendError("-100", "row")
            End If
        End If
        'Make sure all required fields were entered.
        If errorsExist() Then
            Return False
        End If

        ' ValidTaskIDPercentComplete is passed All for a mix, tMiscCost for non-time costs only
        ' and tTime for time only. Non-positive results map -3, -2 and -1 to -103, -102 and -101,
        ' and 0 or any other value to -101.
        If Len(msToTaskID) > 0 Then
            If mbMisc = True And mbTime = True Then
                msRightsEntity = "All"
            ElseIf mbMisc = True Then
                msRightsEntity = "tMiscCost"
            ElseIf mbTime = True Then
                msRightsEntity = "tTime"
            End If
            ret = vf.ValidTaskIDPercentComplete(msRightsEntity,
                                                0,
                                                "",
                                                mlToProjectKey,
                                                msToTaskID,
                                                userKey)
            If ret <= 0 Then
                Select Case ret
                    Case -3
                        appendError("-103", "row")
                    Case -2
                        appendError("-102", "row")
                    Case -1
                        appendError("-101", "row")
                    Case Else
                        appendError("-101", "row")
                End Select
                ret = 0
            End If
        End If
        'Make sure Task is valid and not 100%
        If errorsExist() Then
            Return False
        End If
        blnTimeCanHaveCompletedTask = s.Right("prjTimeCompletedTask")
        blnExpenseCanHaveCompletedTask = s.Right("prjExpenseCompletedTask")

        ' Without the prjTimeCompletedTask right, each time row is checked against the destination
        ' task under its own key, and a -3 result adds the completed-task message.
        If blnTimeCanHaveCompletedTask = False And mbTime = True Then
            For Each rowa In dvKeys
                msEntity = Utilities.OverrideNull(rowa.Item("EntityType"), "")
                msEntityKey = Utilities.OverrideNull(rowa.Item("EntityKey"), "")
                If msEntity = "Time" Then
                    ret = vf.ValidTaskIDPercentComplete("tTime",
                                              0,
                                              msEntityKey,
                                              mlToProjectKey,
                                              msToTaskID,
                                              userKey)
                    If ret = -3 Then
                        appendError("A task is 100% complete and you do not have the right to modify labor on completed tasks.", "row")
                    End If
                    'Make sure Task is valid and not 100%
                    If errorsExist() Then
                        Return False
                    End If
                End If
            Next
        End If

        If errorsExist() Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Validates a task change for one time entry by calling ValidTaskIDPercentComplete for tTime
    ''' with the entry's key, the project key and the new task ID. A result of -1 adds -101, any
    ''' other negative adds the completed-task message, and zero or positive passes. It returns
    ''' False whenever errors exist, including errors added before this call.
    ''' </summary>
    Private Function validateTaskChange(ByRef row As Object, ByVal mlToProjectKey As Long, ByVal msToTaskID As String) As Boolean

        Dim lRetVal As Long
        Dim vf As Functions = New Functions()
        Dim s As DBSession = New DBSession
        s.Load("user", userKey)

        ' row is the TimeEntryRow from the request and must carry EntityKey. taskChange passes the
        ' key of the project being worked on as the project to check against.
        Dim msEntityKey = Utilities.OverrideNull(row("EntityKey"), "")

        lRetVal = vf.ValidTaskIDPercentComplete("tTime", 0, msEntityKey, mlToProjectKey, msToTaskID, userKey)

        If lRetVal = -1 Then
            appendError("-101", "row")
        ElseIf lRetVal < 0 Then
            appendError("The task is 100% complete and you do not have the right to charge labor or expense to completed tasks.", "row")
        End If

        'Make sure Task is valid and not 100%
        If errorsExist() Then
            Return False
        End If

        Return True

    End Function


End Class
End Namespace
