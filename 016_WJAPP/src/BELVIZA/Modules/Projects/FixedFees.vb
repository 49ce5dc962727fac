' Serves remote requests for fixed-fee project billing. It loads the billing screen, refreshes the
' billing schedule, existing invoices and unbilled transactions, and creates an invoice from the
' amounts the client sends back. The four read handlers call initRequest and then checkAccess on
' the project before querying; each handler fills the shared data object and ends with
' setResponse. Invoice creation stages the chosen lines in a session temp table, runs the
' invoicing procedure, logs the event and attaches extra transactions. When the AvalaraEnabled
' preference is on, it also computes sales tax through calculateTaxesAvalara. The InvoiceBy mode
' decides which staging rows, result tables and tax entity codes are used at each stage.
Imports WJAPP.Modules.[Shared]
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Projects
''' <summary>
''' Remote handler whose public functions take the client's request ASObject and return the
''' response, reading input from parms and using the inherited db helper.
''' </summary>
Public Class FixedFees
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Private Const kInvoiceByOnLine = "OneLine"
    Private Const kInvoiceByTask = "Task"
    Private Const kInvoiceByServiceItem = "Item/Service"
    Private Const kInvoiceByBillingItem = "BillingItem"

    ''' <summary>
    ''' Builds everything the fixed-fee billing screen needs for one project: settings, project
    ''' header, posting and class defaults, the InvoiceBy mode, amounts, estimates and lines,
    ''' billing schedule, existing invoices and the WIP transactions through a cutoff date.
    ''' </summary>
    Public Function loadBilling(ByVal request As ASObject) As ASObject

        ' A failed initRequest already holds its reply in response, so it is returned without
        ' touching the database.
        If Not initRequest(request, True, False) Then
            Return response
        End If

        ' These comma-separated lists name the user rights, company preferences and saved layout
        ' and option settings that packageSetup adds to data. Later steps read data init prefs, so
        ' this call must come first.
        Dim lstUserPrefixes As String = "adminUserSettings,billingeditinvoice,billingwriteofftran,billingtransfertran,billingunwriteofftran,billingedittran,adminviewcostrate"
        Dim lstPreferences As String = "UseClass,RequireClasses,DefaultClassKey,UseTasks,RequireTasks,UseDepartment,RequireDepartment,UseBillingTitles,FirstMonth"
        lstPreferences += ",AllowTransferDate,DefaultARLineFormat,TrackWIP,UndoWOAfterWIP,ShowServicesOnGrid,ReqServiceOnTime"
        Dim lstOtherPrefixes As String = "projectFFBillingMarkAsBilled,projectFFBillingBillAs"
        lstOtherPrefixes += ",prjbillTransactionsFFWidths"
        lstOtherPrefixes += ",prjbillTasksFFWidths,prjbillServicesFFWidths,prjbillItemsFFWidths,prjbillBillingItemsFFWidths"
        Dim lstClientPrefix As String = "projectFFBilling"
        packageSetup(data, lstOtherPrefixes, lstUserPrefixes, lstPreferences, lstClientPrefix)

        ' With InitialLoad = 1 the InvoiceBy mode is derived from the AR line format, and the
        ' transaction cutoff defaults to the last day of the previous month.
        Dim initialLoad As Long = OverrideBlank(parms.Item("InitialLoad"), 0)
        Dim projectKey As Long = OverrideBlank(parms.Item("ProjectKey"), 0)
        ' Access is checked before any project data is read; a denied project gets the
        ' access-denied reply and nothing is added to data.
        If checkAccess("tProject", projectKey) = False Then
            Return setResponseAccessDenied()
        End If

        ' Kept as sent unless this is an initial load, where the Select Case below replaces it.
        Dim sInvoiceBy As String = OverrideBlank(parms.Item("InvoiceBy"), kInvoiceByOnLine)

        Dim lEstimateKey As Long = OverrideBlank(parms.Item("EstimateKey"), 0)

        Dim search As ASObject = parms.Item("search")


        ' Today is moved to the first of the month and then back one day, giving the last day of
        ' the previous month. For example, any day in March gives the last day of February. The
        ' result is the default posting date and the initial-load cutoff.
        Dim dToday As DateTime = Today

        Dim ffProject As ASObject = getProjectInfo(projectKey)
        data.Add("project", ffProject)


        Dim month As Integer = dToday.Month
        Dim year As Integer = dToday.Year
        dToday = New DateTime(year, month, 1)
        dToday = dToday.AddDays(-1)

        Dim ffOptions As New ASObject
        ffOptions.Item("PostingDate") = dToday

        ' getProjectInfo returns -1 when the client company has no DefaultARLineFormat, so -1
        ' means use the company preference and any other value is the client's own format.
        If OverrideBlank(ffProject("DefaultARLineFormat"), -1) = -1 Then
            ffOptions.Item("Rollup") = OverrideBlank(data("init")("prefs")("DefaultARLineFormat"), 0)
        Else
            ffOptions.Item("Rollup") = OverrideBlank(ffProject("DefaultARLineFormat"), 0)
        End If
        Dim iRollup As Long = OverrideBlank(ffOptions("Rollup"), 0)
        ' A project without a class borrows the DefaultClassKey preference. Its ID and name are
        ' fetched only when that key is positive; otherwise ClassID and ClassName stay absent.
        If OverrideBlank(ffProject("ClassKey"), 0) = 0 Then
            ffOptions.Item("ClassKey") = OverrideBlank(data("init")("prefs")("DefaultClassKey"), 0)
            If ffOptions.Item("ClassKey") > 0 Then
                db.RemoveParameters()
                db.AddParameter("@ClassKey", OverrideBlank(ffOptions.Item("ClassKey"), 0))
                Dim drClass As DataRow = db.ExecuteDataRow("sptClassGet")
                ' ClassID and ClassName are set only when sptClassGet returned a row.
                If db.Populated Then
                    ffOptions.Item("ClassID") = OverrideNull(drClass.Item("ClassID"), "")
                    ffOptions.Item("ClassName") = OverrideNull(drClass.Item("ClassName"), "")
                End If

            End If

        Else
            ' With a project class, its key, ID and name all come from the joined tClass columns
            ' in getProjectInfo.
            ffOptions.Item("ClassKey") = OverrideBlank(ffProject("ClassKey"), 0)
            ffOptions.Item("ClassID") = OverrideBlank(ffProject("ClassID"), "")
            ffOptions.Item("ClassName") = OverrideBlank(ffProject("ClassName"), "")
        End If
        ffOptions.Item("GLCompanyKey") = OverrideBlank(ffProject("GLCompanyKey"), 0)
        data.Add("ffoptions", ffOptions)

        ' On initial load the rollup format picks the mode. 0 gives one line, 1 gives tasks, 2 and
        ' 14 give Item/Service, and 3, 8 and 9 give billing items. Any other value falls back to
        ' one line. For example, a client format of 8 opens the screen in BillingItem mode.
        If initialLoad = 1 Then
            Select Case iRollup
                Case 0
                    sInvoiceBy = kInvoiceByOnLine
                Case 1
                    sInvoiceBy = kInvoiceByTask
                Case 2, 14
                    sInvoiceBy = kInvoiceByServiceItem
                Case 3, 8, 9
                    sInvoiceBy = kInvoiceByBillingItem
                Case Else
                    sInvoiceBy = kInvoiceByOnLine
            End Select

        End If

        data.Add("InvoiceBy", sInvoiceBy)

        ' The result set's table order depends on the mode. Tables 0 to 2 are always amounts,
        ' estimates and lines. In Item/Service mode table 3 holds the item lines (lines2) and
        ' table 4 the invoices; in every other mode the invoices are table 3.
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", projectKey)
        db.AddParameter("@EstimateKey", lEstimateKey)
        db.AddParameter("@InvoiceBy", sInvoiceBy)
        Dim dsProjectInfo As DataSet = db.ExecuteDataset("spFixedFeesGetProjectDetails")
        data.Add("projectamounts", dsProjectInfo.Tables(0))
        data.Add("estimates", dsProjectInfo.Tables(1))
        data.Add("lines", dsProjectInfo.Tables(2))
        If sInvoiceBy = kInvoiceByServiceItem Then
            data.Add("lines2", dsProjectInfo.Tables(3))
        End If

        db.RemoveParameters()
        db.AddParameter("@ProjectKey", projectKey)
        ' The billing schedule is loaded with the same call that getBillingSchedule makes.
        Dim dtBillingSchedule As DataTable = db.ExecuteDataTable("sptBillingScheduleGetList")
        data.Add("billingSchedule", dtBillingSchedule)

        ' Picks the invoice table by the same mode-dependent index as getExistingInvoices;
        ' packageExistingInvoices then adds the formatted label column to it.
        Dim badt As DataTable
        If sInvoiceBy = kInvoiceByServiceItem Then
            badt = dsProjectInfo.Tables(4)
        Else
            badt = dsProjectInfo.Tables(3)
        End If
        packageExistingInvoices(badt, projectKey)

        ' The WIP worksheet query runs with no grouping, task or entity filter and with ShowAll =
        ' 1, so it returns all of the project's transactions up to @EndDate.
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", projectKey)
        db.AddParameter("@GroupBy", 0)
        db.AddParameter("@TabIndex", 0)
        db.AddParameter("@TaskKey", 0)
        db.AddParameter("@Entity", "")
        db.AddParameter("@EntityKey", 0)
        db.AddParameter("@ShowAll", 1)
        ' An initial load not started from mass billing uses the last day of the previous month
        ' computed above. Any other call must supply a ThroughDate that CDate can convert.
        If OverrideBlank(parms.Item("InitialLoad"), 0) = 1 And OverrideBlank(search.Item("FromMassBilling"), 0) = 0 Then
            db.AddParameter("@EndDate", FormatDateTime(dToday, DateFormat.ShortDate))
        Else
            db.AddParameter("@EndDate", FormatDateTime(CDate(parms.Item("ThroughDate")), DateFormat.ShortDate))
        End If

        Dim dtT As DataTable = db.ExecuteDataTable("spProcessWIPWorksheetGetTabDetails")
        data.Add("transactions", dtT)


        Return setResponse()

    End Function
    ''' <summary>
    ''' Returns just the project's billing schedule, after the same access check as loadBilling.
    ''' </summary>
    Public Function getBillingSchedule(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim projectKey As Long = OverrideBlank(parms.Item("ProjectKey"), 0)
        If checkAccess("tProject", projectKey) = False Then
            Return setResponseAccessDenied()
        End If

        db.RemoveParameters()
        db.AddParameter("@ProjectKey", projectKey)
        Dim dtBillingSchedule As DataTable = db.ExecuteDataTable("sptBillingScheduleGetList")
        data.Add("billingSchedule", dtBillingSchedule)

        Return setResponse()
    End Function
    ''' <summary>
    ''' Re-runs the project details procedure only to refresh the existing invoices, their open
    ''' amounts and the project amounts table.
    ''' </summary>
    Public Function getExistingInvoices(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim projectKey As Long = OverrideBlank(parms.Item("ProjectKey"), 0)
        If checkAccess("tProject", projectKey) = False Then
            Return setResponseAccessDenied()
        End If
        Dim lEstimateKey As Long = OverrideBlank(parms.Item("EstimateKey"), 0)
        ' The caller must send the same InvoiceBy used for loading, because the mode shifts which
        ' table index holds the invoices.
        Dim sInvoiceBy As String = OverrideBlank(parms.Item("InvoiceBy"), kInvoiceByOnLine)

        db.RemoveParameters()
        db.AddParameter("@ProjectKey", projectKey)
        db.AddParameter("@EstimateKey", lEstimateKey)
        db.AddParameter("@InvoiceBy", sInvoiceBy)
        Dim dsProjectInfo As DataSet = db.ExecuteDataset("spFixedFeesGetProjectDetails")
        Dim badt As DataTable
        If sInvoiceBy = kInvoiceByServiceItem Then
            badt = dsProjectInfo.Tables(4)
        Else
            badt = dsProjectInfo.Tables(3)
        End If
        packageExistingInvoices(badt, projectKey)
        data.Add("projectamounts", dsProjectInfo.Tables(0))

        Return setResponse()
    End Function
    ''' <summary>
    ''' Labels each invoice row for display and, for invoices carrying lines of this project,
    ''' computes the project's still-open share. The results go into data as invoices and, when at
    ''' least one invoice key exists, projectOpenAmt.
    ''' </summary>
    Private Sub packageExistingInvoices(ByVal dt As DataTable, ByVal projectKey As Long)
        Dim us As New GALTEVIO.Framework.DBSession
        Dim r As DataRowView
        Dim sIDChange As String = ""

        ' The label column is added to the table passed in, so the caller's DataTable is changed
        ' and the column must not already exist.
        dt.Columns.Add("InvoiceNumberDate", GetType(System.String))

        ' The user session is loaded only when there are rows, because its culture is needed only
        ' to format invoice dates.
        If dt.Rows.Count > 0 Then
            us.Load("user", userKey)
        End If
        Dim invoiceKeys As New ArrayList
        ' Each label reads, for example, "Invoice: 1042    Date: <short date>", with "  (Advance
        ' Bill)" appended when AdvanceBill is 1. Invoice keys are collected once each, even when
        ' an invoice appears on several rows.
        For Each r In dt.DefaultView
            sIDChange = "Invoice: "
            sIDChange += OverrideNull(r.Item("InvoiceNumber"), "")
            sIDChange += "    Date: "
            sIDChange += FormatDate(CObj(OverrideNull(r.Item("InvoiceDate"), "")), us.Culture)
            If OverrideNull(r.Item("AdvanceBill"), 0) = 1 Then
                sIDChange += "  (Advance Bill)"
            End If
            r.Item("InvoiceNumberDate") = sIDChange
            If Not invoiceKeys.Contains(r.Item("InvoiceKey")) Then
                invoiceKeys.Add(r.Item("InvoiceKey"))
            End If
        Next
        ' The distinct keys are joined into a comma list for the IN clause below. With no rows the
        ' list is empty, and the open-amount lookup and projectOpenAmt are skipped.
        Dim sInvoiceKeys As String = String.Join(",", invoiceKeys.ToArray)
        Dim invoiceOpenData As New ArrayList
        Dim openData As New ArrayList
        Dim sSQL As String
        If sInvoiceKeys.Length > 0 Then

            ' Returns one row per invoice and project pair that has lines with a non-zero project.
            ' OpenAmount is selected as a 0.0000 placeholder that is filled in below.
            sSQL = " SELECT il.InvoiceKey, il.ProjectKey, 0.0000 as OpenAmount"
            sSQL += " FROM tInvoiceLine il(nolock) "
            sSQL += " LEFT OUTER JOIN tInvoice i (NOLOCK) ON i.InvoiceKey = il.InvoiceKey"
            sSQL += " WHERE il.InvoiceKey in  (" & sInvoiceKeys & ")"
            sSQL += " AND isnull(il.ProjectKey,0) <> 0 "
            sSQL += " GROUP BY  il.InvoiceKey, il.ProjectKey"


            invoiceOpenData = db.ExecuteArrayList(CommandType.Text, sSQL)
            Dim openAmount As Decimal
            Dim projKey As Integer
            Dim adASAp As System.Array

            For Each row In invoiceOpenData

                projKey = OverrideBlank(row("ProjectKey"), 0)
                ' Only pairs for the requested project are priced; lines billed to other projects
                ' on the same invoice are ignored.
                If projKey = projectKey Then
                    db.RemoveParameters()
                    db.AddParameter("@CompanyKey", companyKey)
                    db.AddParameter("@ProjectKey", projKey)
                    db.AddParameter("@IncludeSalesTax", 0)

                    ' Fetches the project's unapplied-receipt snapshot, excluding sales tax, and
                    ' converts it to ASObjects so computed fields can be added to each entry.
                    adASAp = getArrayFromDataTable(db.ExecuteDataTable("spProjectSnapshotUnappliedDD"))
                    For Each ddasap As ASObject In adASAp
                        ddasap.Item("ProjectAmountApplied") = 0
                        ddasap.Item("OpenAmount") = 0.0
                        ' Receipts applied to the whole invoice are prorated to this project by
                        ' its share of the invoice total. For example, ProjectAmount 600 of
                        ' InvoiceTotalAmount 1000 with AmountApplied 500 gives 300 applied and 300
                        ' open. A zero invoice total skips the division and leaves the applied
                        ' amount at 0.
                        If OverrideBlank(ddasap("InvoiceTotalAmount"), 0.0, "", 2) <> 0 Then
                            ddasap.Item("ProjectAmountApplied") = (OverrideBlank(ddasap("ProjectAmount"), 0.0, "", 2) / OverrideBlank(ddasap("InvoiceTotalAmount"), 0.0, "", 2)) * OverrideBlank(ddasap("AmountApplied"), 0.0, "", 2)
                        End If
                        openAmount = OverrideBlank(ddasap("ProjectAmount") - ddasap("ProjectAmountApplied"), 0.0, "", 2)
                        ' The open amount is kept only for the snapshot entry of the same invoice,
                        ' and the row is appended to openData once for each such match.
                        If row("InvoiceKey") = ddasap("InvoiceKey") Then
                            row("OpenAmount") = openAmount
                            openData.Add(row)
                        End If
                    Next
                End If
            Next
            data.Add("projectOpenAmt", openData)
        End If

        ' Invoices are always returned, whether or not open amounts were computed.
        data.Add("invoices", dt)
    End Sub

    ''' <summary>
    ''' Reloads the WIP transactions through the ThroughDate the client picks, with the same fixed
    ''' filters as loadBilling. A blank ThroughDate means today.
    ''' </summary>
    Public Function getExtraTransactions(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim projectKey As Long = OverrideBlank(parms.Item("ProjectKey"), 0)
        If checkAccess("tProject", projectKey) = False Then
            Return setResponseAccessDenied()
        End If
        Dim throughDate As String = OverrideBlank(parms("ThroughDate"), Today)

        db.RemoveParameters()
        db.AddParameter("@ProjectKey", projectKey)
        db.AddParameter("@GroupBy", 0)
        db.AddParameter("@TabIndex", 0)
        db.AddParameter("@TaskKey", 0)
        db.AddParameter("@Entity", "")
        db.AddParameter("@EntityKey", 0)
        db.AddParameter("@ShowAll", 1)
        ' The through date is converted with CDate and sent as a short date string, so it must be
        ' a value CDate accepts.
        db.AddParameter("@EndDate", FormatDateTime(CDate(throughDate), DateFormat.ShortDate))

        dt = db.ExecuteDataTable("spProcessWIPWorksheetGetTabDetails")
        data.Add("transactions", dt)


        Return setResponse()


    End Function
    ''' <summary>
    ''' Reads one project's header row, with its client, class, GL company and currency, and
    ''' converts it to an ASObject for the client and for the default logic in loadBilling.
    ''' </summary>
    Private Function getProjectInfo(ByVal projectKey As Long) As ASObject
        db.RemoveParameters()
        Dim sSQL = "select p.ProjectKey, p.ClientKey, p.BillingMethod, ExpensesNotIncluded " & vbCrLf
        sSQL += " , p.ProjectNumber + ' - ' + p.ProjectName + ' \ ' + c.CompanyName as ProjectFullName " & vbCrLf
        ' BillingID and BillingKey are the lowest values among the project's tBilling rows with
        ' Status below 5, and null when there is none.
        sSQL += " , (select min (b.BillingID) from tBilling b (nolock) where b.ProjectKey = p.ProjectKey and b.Status < 5) as BillingID " & vbCrLf
        sSQL += " , (select min (b.BillingKey) from tBilling b (nolock) where b.ProjectKey = p.ProjectKey and b.Status < 5) as BillingKey " & vbCrLf
        sSQL += " , p.ClassKey, p.OfficeKey, p.GLCompanyKey "
        ' isnull turns a missing client line format into -1, which loadBilling treats as "use the
        ' company preference".
        sSQL += " ,isnull(c.DefaultARLineFormat, -1) as DefaultARLineFormat "
        sSQL += " ,p.ClassKey, cl.ClassID, cl.ClassName "
        sSQL += " ,p.Closed "
        ' Falls back to the company preference currency and its description when the project has
        ' no currency of its own.
        sSQL += " ,CASE WHEN p.CurrencyID Is null then pref.CurrencyID ELSE p.CurrencyID END AS CurrencyID " & vbCrLf
        sSQL += " ,CASE WHEN p.CurrencyID Is null then cur2.Description ELSE cur.Description END AS CurrencyDescription" & vbCrLf
        sSQL += " from tProject p (nolock) " & vbCrLf
        sSQL += " left outer join tCompany c (nolock) on p.ClientKey = c.CompanyKey " & vbCrLf
        sSQL += " left outer join tClass cl (nolock) on p.ClassKey = cl.ClassKey " & vbCrLf
        sSQL += " left outer join tPreference pref (nolock) On pref.CompanyKey =  p.CompanyKey " & vbCrLf
        sSQL += " left outer join tCurrency cur (nolock) On cur.CurrencyID =  p.CurrencyID " & vbCrLf
        sSQL += " left outer join tCurrency cur2 (nolock) On cur2.CurrencyID =  pref.CurrencyID " & vbCrLf
        ' projectKey is a Long, so only a number can be concatenated into the WHERE clause.
        sSQL += " where p.ProjectKey = " & projectKey
        Dim dr As DataRow = db.ExecuteDataRow(CommandType.Text, sSQL)
        Return getASObjectFromDataRow(dr)

    End Function
    ''' <summary>
    ''' Creates a fixed-fee invoice from the screen's parameters and lines. The steps are: validate
    ''' tax addresses, stage lines in #line, run spFixedFeesCreateProjectInvoice, log it, add extra
    ''' transactions, calculate tax, and mark transactions billed. Errors go through appendError,
    ''' and each later step checks errorsExist before running.
    ''' </summary>
    Public Function createInvoice(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim parameters As Object
        Dim lns As System.Array
        Dim lns2 As System.Array
        Dim tasks As System.Array
        Dim trans As System.Array
        Dim project As Object
        Dim clientAd As New ASObject
        Dim myCompAd As New ASObject
        Dim invoiceKey As Long = 0
        Dim NoExpenses As Integer = 0
        Dim bAdvanceInvoice As Integer = 0
        Dim lineCount As Integer
        Dim invoiceBy As String
        ' Read once; it governs the address checks here and the tax calculation after the invoice
        ' exists.
        Dim isAvalaraEnabled As Long = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0)

        parameters = parms.Item("parameters")
        lns = CType(parms.Item("lines"), System.Array)
        lns2 = CType(parms.Item("lines2"), System.Array)
        tasks = CType(parms.Item("tasks"), System.Array)
        trans = CType(parms.Item("transactions"), System.Array)
        project = parms.Item("project")
        Dim GLCompanyKey As Long = OverrideBlank(project("GLCompanyKey"), 0)
        Dim projectKey As Long = OverrideBlank(project("ProjectKey"), 0)
        ' With the tax service on, the GL company address and every billed client address must
        ' exist before anything is written. Split-billing clients are checked one by one;
        ' otherwise the project's own client is checked. Failures return -701 or -702.
        If isAvalaraEnabled = 1 Then
            myCompAd = GetCompanyAddress(GLCompanyKey, companyKey)
            If myCompAd Is Nothing OrElse myCompAd.Count = 0 Then
                appendError("-701")
                Return setResponse()
            End If
            db.RemoveParameters()
            db.AddParameter("@ProjectKey", projectKey)
            Dim dtClients As DataTable = db.ExecuteDataTable("sptProjectSplitBillingGetByProject")
            If db.Populated Then
                For Each r As DataRow In dtClients.Rows
                    clientAd = GetClientAddress(CLng(r("ClientKey")), 0)
                    If clientAd Is Nothing OrElse clientAd.Count = 0 Then
                        appendError("-702")
                        Return setResponse()
                    End If
                Next
            Else
                clientAd = GetClientAddress(CLng(project("ClientKey")), 0)
                If clientAd Is Nothing OrElse clientAd.Count = 0 Then
                    appendError("-702")
                    Return setResponse()
                End If
            End If
        End If
        ' A blank InvoiceBy means one-line billing. No #line rows are inserted in that mode, and
        ' the procedure builds the line itself.
        invoiceBy = OverrideBlank(parameters("InvoiceBy"), kInvoiceByOnLine)
        bAdvanceInvoice = OverrideBlank(parameters("AdvanceBill"), 0)
        NoExpenses = OverrideBlank(project("ExpensesNotIncluded"), 0)
        ' Keeping the connection open makes the #line temp table, which is scoped to the SQL
        ' session, live on through the inserts and the invoicing procedure until
        ' AutoCloseConnection is set back to True.
        db.AutoCloseConnection = False

        Dim sSQL As String = "CREATE TABLE #line ("
        sSQL += " Entity			    VARCHAR(50) NULL,"
        sSQL += "	EntityKey			INT NULL, " & vbCrLf
        sSQL += "	EntityName			VARCHAR(500) NULL, " & vbCrLf
        sSQL += "	BillAmt             MONEY NULL, " & vbCrLf
        sSQL += "	LineOrder           INT NULL, " & vbCrLf
        sSQL += "	Taxable             INT NULL, " & vbCrLf
        sSQL += "	Taxable2            INT NULL, " & vbCrLf
        sSQL += " WorkTypeKey         INT NULL, " & vbCrLf
        sSQL += " TaskKey             INT NULL, " & vbCrLf
        sSQL += " SummaryTaskKey      INT NULL, " & vbCrLf
        sSQL += " InvoiceLineKey      INT NULL, " & vbCrLf
        sSQL += " BudgetTaskType      INT NULL, " & vbCrLf
        sSQL += " Selected            INT NULL, " & vbCrLf
        sSQL += "	GPFlag              INT NULL " & vbCrLf
        sSQL += ")"

        db.RemoveParameters()
        ' A failure here is recorded, and the errorsExist checks then skip staging and invoice
        ' creation.
        Try
            db.ExecNonQuery(CommandType.Text, sSQL, True)
        Catch ex As Exception
            appendError(ex.Message)
        End Try

        ' Billing-item lines that pass filterProjectItems are staged as tWorkType rows keyed by
        ' WorkTypeKey. LineOrder counts only staged lines, so a skipped line leaves no gap; for
        ' example, three lines with the second filtered out get orders 1 and 2.
        If invoiceBy = kInvoiceByBillingItem And errorsExist = False Then
            lineCount = 1
            For Each Line As Object In lns
                If filterProjectItems(Line) Then
                    sSQL = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, Selected) "
                    sSQL += "Values ( 'tWorkType' "
                    sSQL += " , @EntityKey"
                    sSQL += " , @BillAmt"
                    sSQL += " , @LineOrder"
                    sSQL += " , @Selected"
                    sSQL += " ) "
                    db.RemoveParameters()
                    ' All values go in as SQL parameters. BillAmt is rounded to 2 places, and
                    ' Selected carries the client's tagged flag, 0 when blank.
                    db.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(Line("WorkTypeKey"), 0))
                    db.AddParameterDec("@BillAmt", OverrideBlank(Line("BillAmt"), 0.0, "", 2))
                    db.AddParameter("@LineOrder", SqlDbType.Int, 16, lineCount)
                    db.AddParameter("@Selected", SqlDbType.Int, 16, OverrideBlank(Line("tagged"), 0))
                    lineCount = lineCount + 1
                    Try
                        db.ExecNonQuery(CommandType.Text, sSQL, True)
                    Catch ex As Exception
                        appendError("An error occurred while saving billing items before creating the invoice.")
                    End Try
                End If
            Next
        End If

        ' Service and item mode stages services from lines as tService rows and then items from
        ' lines2 as tItem rows. lineCount is not reset between the loops, so items are numbered
        ' after the services.
        If invoiceBy = kInvoiceByServiceItem And errorsExist = False Then
            lineCount = 1
            For Each Line As Object In lns
                If filterProjectItems(Line) Then
                    sSQL = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, Selected) "
                    sSQL += "Values ( 'tService' "
                    sSQL += " , @EntityKey"
                    sSQL += " , @BillAmt"
                    sSQL += " , @LineOrder"
                    sSQL += " , @Selected"
                    sSQL += " ) "
                    db.RemoveParameters()
                    db.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(Line("ServiceKey"), 0))
                    db.AddParameterDec("@BillAmt", OverrideBlank(Line("BillAmt"), 0.0, "", 2))
                    db.AddParameter("@LineOrder", SqlDbType.Int, 16, lineCount)
                    db.AddParameter("@Selected", SqlDbType.Int, 16, OverrideBlank(Line("tagged"), 0))
                    lineCount = lineCount + 1
                    Try
                        db.ExecNonQuery(CommandType.Text, sSQL, True)
                    Catch ex As Exception
                        appendError("An error occurred while saving services before creating the invoice.")
                    End Try
                End If
            Next
            ' lines2 is required in this mode; it corresponds to the lines2 table that loadBilling
            ' sends only for Item/Service.
            For Each Line As Object In lns2
                If filterProjectItems(Line) Then
                    sSQL = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, Selected) "
                    sSQL += "Values ( 'tItem' "
                    sSQL += " , @EntityKey"
                    sSQL += " , @BillAmt"
                    sSQL += " , @LineOrder"
                    sSQL += " , @Selected"
                    sSQL += " ) "
                    db.RemoveParameters()
                    db.AddParameter("@EntityKey", SqlDbType.Int, 16, OverrideBlank(Line("ItemKey"), 0))
                    db.AddParameterDec("@BillAmt", OverrideBlank(Line("BillAmt"), 0.0, "", 2))
                    db.AddParameter("@LineOrder", SqlDbType.Int, 16, lineCount)
                    db.AddParameter("@Selected", SqlDbType.Int, 16, OverrideBlank(Line("tagged"), 0))
                    lineCount = lineCount + 1
                    Try
                        db.ExecNonQuery(CommandType.Text, sSQL, True)
                    Catch ex As Exception
                        appendError("An error occurred while saving items before creating the invoice.")
                    End Try
                End If
            Next
        End If

        ' Task mode stages every task without filterProjectItems. Entity and EntityKey are left
        ' null, and the task, summary task and budget task type are stored; a blank BudgetTaskType
        ' defaults to 1.
        If invoiceBy = kInvoiceByTask And errorsExist = False Then
            lineCount = 1
            For Each Line As Object In tasks
                sSQL = "INSERT #line ( Entity, EntityKey, BillAmt, LineOrder, Selected, TaskKey, SummaryTaskKey, BudgetTaskType) "
                sSQL += "Values ( null, null "
                sSQL += " , @BillAmt"
                sSQL += " , @LineOrder"
                sSQL += " , @Selected"
                sSQL += " , @TaskKey"
                sSQL += " , @SummaryTaskKey"
                sSQL += " , @BudgetTaskType"
                sSQL += " ) "
                db.RemoveParameters()
                db.AddParameterDec("@BillAmt", OverrideBlank(Line("BillAmt"), 0.0, "", 2))
                db.AddParameter("@LineOrder", SqlDbType.Int, 16, lineCount)
                db.AddParameter("@Selected", SqlDbType.Int, 16, OverrideBlank(Line("tagged"), 0))
                db.AddParameter("@TaskKey", SqlDbType.Int, 16, OverrideBlank(Line("TaskKey"), 0))
                db.AddParameter("@SummaryTaskKey", SqlDbType.Int, 16, OverrideBlank(Line("SummaryTaskKey"), 0))
                db.AddParameter("@BudgetTaskType", SqlDbType.Int, 16, OverrideBlank(Line("BudgetTaskType"), 1))
                lineCount = lineCount + 1
                Try
                    db.ExecNonQuery(CommandType.Text, sSQL, True)
                Catch ex As Exception
                    appendError("An error occurred while saving tasks before creating the invoice.")
                End Try
            Next
        End If
        ' The procedure reads #line on the same session. A positive return value is the new
        ' invoice key, and zero or less is an error code decoded below.
        If errorsExist = False Then
            db.RemoveParameters()
            db.AddParameter("@ProjectKey", SqlDbType.Int, 16, OverrideBlank(parameters("ProjectKey"), 0))
            db.AddParameter("@InvoiceBy", SqlDbType.VarChar, 20, invoiceBy)
            db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            db.AddParameterDec("@InvoiceAmount", OverrideBlank(parameters("TotalToBill"), 0.0, "", 2))
            db.AddParameter("@AdvanceBilling", SqlDbType.Int, 16, OverrideBlank(parameters("AdvanceBill"), 0))
            ' DBValue is given 0 as its second argument for the class, estimate and department
            ' keys, alongside the 0 default from OverrideBlank.
            db.AddParameter("@DefaultClassKey", SqlDbType.Int, 16, DBValue(OverrideBlank(parameters("ClassKey"), 0), 0))
            db.AddParameter("@EstimateKey", SqlDbType.Int, 16, DBValue(OverrideBlank(parameters("EstimateKey"), 0), 0))
            db.AddParameter("@DefaultDepartmentKey", SqlDbType.Int, 16, DBValue(OverrideBlank(parameters("DepartmentKey"), 0), 0))
            db.AddParameter("@AddProjectLine", SqlDbType.Int, 16, OverrideBlank(parameters("AddProjectLine"), 0))
            db.AddParameter("@AllowZeroLines", SqlDbType.Int, 16, OverrideBlank(parameters("AllowZeroLines"), 0))
            db.AddParameter("@GroupByBillingItem", SqlDbType.Int, 16, OverrideBlank(parameters("GroupByBillingItem"), 0))
            db.AddParameter("@AddTaskDetails", SqlDbType.Int, 16, OverrideBlank(parameters("AddTaskDetails"), 0))
            ' Blank invoice or posting dates default to today. @UpdateSchedule is always 1 from
            ' this screen.
            db.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, 16, OverrideBlank(ShortDate(parameters("InvoiceDate"), "MM/dd/yyyy"), Today))
            db.AddParameter("@PostingDate", SqlDbType.SmallDateTime, 16, OverrideBlank(ShortDate(parameters("PostingDate"), "MM/dd/yyyy"), Today))
            db.AddParameter("@UpdateSchedule", 1)
            Try
                db.ExecNonQuery("spFixedFeesCreateProjectInvoice")
                ' An error counted by the db helper takes precedence over the return value and
                ' gives a generic message.
                If db.ErrorCount = 0 Then
                    If db.ReturnValue <= 0 Then
                        ' Codes -1 to -3 are passed through as-is for the client to translate.
                        ' Other codes above -1000, including 0, get a generic message with the
                        ' number.
                        Select Case db.ReturnValue
                            Case -1
                                appendError("-1")
                            Case -2
                                appendError("-2")
                            Case -3
                                appendError("-3")
                            Case Else
                                If db.ReturnValue > -1000 Then
                                    appendError("The invoice could not be created, an unexpected error " & db.ReturnValue & " occurred.")
                                End If
                        End Select

                        ' The -1000 band is reduced by 1000. For example, -1001 becomes -1 and is
                        ' reported as "-1001"; any other value in the band is reported as "an
                        ' error n" with the reduced number.
                        If db.ReturnValue > -2000 And db.ReturnValue <= -1000 Then
                            Dim errInvoiceLine As Integer = db.ReturnValue + 1000
                            Select Case errInvoiceLine
                                Case -1
                                    appendError("-1001")
                                Case Else
                                    appendError("The invoice could not be created, an error " & errInvoiceLine & " occurred.")
                            End Select
                        End If
                        ' The -2000 band is reduced by 2000. For example, -2002 becomes -2 and is
                        ' sent as "-2002"; only -2001 to -2003 have codes of their own.
                        If db.ReturnValue > -3000 And db.ReturnValue <= -2000 Then
                            'invoice line error
                            Dim errInvoiceLine As Integer = db.ReturnValue + 2000
                            Select Case errInvoiceLine
                                Case -1
                                    appendError("-2001")
                                Case -2
                                    appendError("-2002")
                                Case -3
                                    appendError("-2003")
                                Case Else
                                    appendError("The invoice line could not be created, an error " & errInvoiceLine & " occurred.")
                            End Select
                        End If
                        ' Everything at -3000 or below is reduced by 3000, and only -3001, -3005
                        ' and -3006 keep their own codes.
                        If db.ReturnValue <= -3000 Then
                            'one line invoice error
                            Dim errInvoiceLine As Integer = db.ReturnValue + 3000
                            Select Case errInvoiceLine
                                Case -1
                                    appendError("-3001")
                                Case -5
                                    appendError("-3005")
                                Case -6
                                    appendError("-3006")

                                Case Else
                                    appendError("The one line invoice could not be created, an error " & errInvoiceLine & " occurred.")
                            End Select
                        End If

                    Else
                        invoiceKey = db.ReturnValue
                    End If
                Else
                    appendError("An unexpected error occurred while creating the invoice")
                End If
            Catch ex As Exception
                appendError("An unexpected error occurred while creating the invoice." & vbCrLf & ex.Message)
            End Try
        End If
        ' Closing the connection here ends the session, and #line with it.
        db.AutoCloseConnection = True

        Dim sInvoiceNumber As String = ""
        ' Logs the generation with a summary of the billed percentage and amount, using the
        ' invoice number and client ID from the saved invoice row.
        If errorsExist = False Then
            Dim be As New GALTEVIO.Framework.DBSession
            Dim emailComment As String = ""
            Dim sClientID As String = ""
            be.Load("user", userKey)
            Dim dr As DataRow = GetInvoiceRow(invoiceKey)
            sInvoiceNumber = OverrideNull(dr("InvoiceNumber"), "")
            sClientID = OverrideNull(dr("ClientID"), "")
            If sInvoiceNumber.Length > 0 Then
                emailComment = "Invoice " & sInvoiceNumber & " was generated through project billing."
            Else
                emailComment = "Invoice was generated through project billing."
            End If

            ' Yields, for example, " (25.00% of Remaining = 1,000.00)" when BillAs is 0 and "% of
            ' Total" otherwise. The numbers are formatted in the user's culture.
            emailComment += " (" & FormatNumber(OverrideBlank(parameters("BudgetPercentage"), 0), be.Culture, 2)
            If OverrideBlank(parameters("BillAs"), 0) = 0 Then
                emailComment += "% of Remaining = "
            Else
                emailComment += "% of Total = "
            End If
            emailComment += FormatNumber(OverrideBlank(parameters("TotalToBill"), 0), be.Culture, 2) & ")"

            LogEvent(userKey, "Client Invoice", invoiceKey, "Generated", OverrideNull(dr("ProjectKey"), 0), emailComment, sClientID)

        End If

        ' Kept open again so the #tProcWIPKeys temp table is visible to
        ' spFixedFeesTransactionsAddExtras.
        db.AutoCloseConnection = False

        ' Only projects flagged ExpensesNotIncluded, on a non-advance invoice, get tagged
        ' transactions attached as extras.
        If NoExpenses = 1 And bAdvanceInvoice = 0 And errorsExist = False Then
            sSQL = "create table #tProcWIPKeys ( "
            sSQL += "EntityType varchar(20) null "
            sSQL += ",EntityKey varchar(50) null "
            sSQL += ",Action int null "
            sSQL += ",InvoiceLineKey  int null"
            sSQL += ",WriteOff int null"
            sSQL += ",BillingID int null"

            sSQL += ",WIPPostingInKey int null"
            sSQL += ",WIPPostingOutKey int null"
            sSQL += ")"
            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, sSQL, True)
            Dim tag As Integer
            ' Only tagged transactions are staged. Type and TranKey are inlined as quoted strings
            ' with any single quote doubled, so a key like O'Hara is stored as O''Hara in the SQL
            ' text.
            For Each Line As Object In trans
                tag = OverrideBlank(Line("tagged"), 0)
                If tag = 1 Then
                    sSQL = "INSERT #tProcWIPKeys ( EntityType, EntityKey) "
                    sSQL += "Values ( "
                    sSQL += "'" & Replace(OverrideBlank(Line("Type"), ""), "'", "''") & "'"
                    sSQL += " , '" & Replace(OverrideBlank(Line("TranKey"), ""), "'", "''") & "'"
                    sSQL += " ) "
                    Try
                        db.ExecNonQuery(CommandType.Text, sSQL, True)
                    Catch ex As Exception
                        appendError("-4001")
                    End Try
                End If
            Next
            db.RemoveParameters()
            db.AddParameter("@InvoiceKey", invoiceKey)
            db.AddParameter("@ProjectKey", SqlDbType.Int, 16, OverrideBlank(parameters("ProjectKey"), 0))
            db.ExecNonQuery("spFixedFeesTransactionsAddExtras")
            ' A negative result from the extras procedure clears the returned key and number and
            ' reports -4001.
            If db.ReturnValue < 0 Then
                invoiceKey = 0
                sInvoiceNumber = ""
                appendError("-4001")
            End If

        End If
        db.AutoCloseConnection = True

        ' The key and number are returned even after errors; a failed creation reports key 0 and
        ' an empty number.
        response.Item("InvoiceKey") = invoiceKey
        response.Item("InvoiceNumber") = sInvoiceNumber
        Dim asInvoice As ASObject = getASObjectFromDataRow(GetInvoiceRow(invoiceKey))
        ' Tax runs only when a key was produced. Child invoices from split billing are taxed one
        ' by one against the parent's transaction lines; otherwise the invoice itself is taxed.
        If isAvalaraEnabled <> 0 AndAlso invoiceKey > 0 Then
            db.RemoveParameters()
            db.AddParameter("@InvoiceKey", asInvoice("InvoiceKey"))
            Dim dtInvoices As DataTable = db.ExecuteDataTable("sptInvoiceGetChildren")
            If dtInvoices.Rows.Count > 0 Then
                For Each r As DataRow In dtInvoices.Rows
                    asInvoice = getASObjectFromDataRow(GetInvoiceRow(CLng(r("InvoiceKey"))))
                    ' Advance bills carry no sales tax. Their tax records are deleted, the tax
                    ' amount is set to 0 and the totals are recalculated, without calling the tax
                    ' service.
                    If OverrideBlank(asInvoice("AdvanceBill"), 0) = 1 Then
                        db.RemoveParameters()
                        db.AddParameter("@InvoiceKey", r("InvoiceKey"))
                        db.ExecNonQuery("sptInvoiceTaxAvalaraDelete")
                        db.RemoveParameters()
                        db.AddParameter("@InvoiceKey", r("InvoiceKey"))
                        db.AddParameter("@SalesTaxAmount", 0)
                        db.ExecNonQuery("sptInvoiceUpdateTaxAvalara")
                        db.RemoveParameters()
                        db.AddParameter("@InvoiceKey", r("InvoiceKey"))
                        db.ExecNonQuery("sptInvoiceRecalcAmounts")
                    Else
                        ' The returned ASObject is not used; any tax failure reaches this method
                        ' only through appendError, which then blocks MarkAsBilled below.
                        Dim asTaxResp As ASObject = calculateTaxesAvalara(asInvoice, project, invoiceBy, NoExpenses, True)
                    End If
                Next
            Else
                If OverrideBlank(asInvoice("AdvanceBill"), 0) = 1 Then
                    db.RemoveParameters()
                    db.AddParameter("@InvoiceKey", asInvoice("InvoiceKey"))
                    db.ExecNonQuery("sptInvoiceTaxAvalaraDelete")
                    db.RemoveParameters()
                    db.AddParameter("@InvoiceKey", asInvoice("InvoiceKey"))
                    db.AddParameter("@SalesTaxAmount", 0)
                    db.ExecNonQuery("sptInvoiceUpdateTaxAvalara")
                    db.RemoveParameters()
                    db.AddParameter("@InvoiceKey", asInvoice("InvoiceKey"))
                    db.ExecNonQuery("sptInvoiceRecalcAmounts")
                Else
                    Dim asTaxResp As ASObject = calculateTaxesAvalara(asInvoice, project, invoiceBy, NoExpenses, False)
                End If
            End If
        End If
        ' Marking transactions billed through ThroughDate happens only on a clean run, when
        ' MarkAsBilled is set and the invoice is not an advance bill.
        If errorsExist = False Then
            If OverrideBlank(parameters("MarkAsBilled"), 0) > 0 And bAdvanceInvoice = 0 Then
                db.RemoveParameters()
                db.AddParameter("@ProjectKey", OverrideBlank(parameters("ProjectKey"), 0))
                db.AddParameter("@ThroughDate", SqlDbType.SmallDateTime, 16, parameters("ThroughDate"))
                db.AddParameter("@BilledDate", SqlDbType.SmallDateTime, 16, DBValue(parameters("InvoiceDate")))
                db.ExecNonQuery("spFixedFeesTransactionsMarkAsBilled")
            End If
        End If

        Return setResponse()

    End Function
    ''' <summary>
    ''' Sends one invoice's taxable lines to the tax service and stores the returned taxes per line
    ''' and per invoice, then recalculates the invoice. The address and line data it gathers are
    ''' written into data before the tax client is given response. Any missing tax code or sales tax
    ''' key deletes the invoice and returns early with an error.
    ''' </summary>
    Private Function calculateTaxesAvalara(ByVal invoice As ASObject, ByVal project As ASObject, ByVal sInvoiceBy As String, ByVal expensesNotIncluded As Integer, Optional ByVal splitBillInvoice As Boolean = False) As ASObject
        Dim aExpenseLinesData As New ArrayList
        Dim aLaborLinesData As New ArrayList
        Dim aManualLinesData As New ArrayList
        Dim iDEDLinesOIDs As New ArrayList

        Dim invoiceLineData As New Hashtable
        Dim invoiceKey As Integer = invoice("InvoiceKey")
        ' The invoice header, the from and to addresses, and the line arrays are stored in data
        ' under fixed keys before the tax client is called.
        data("invoiceHeader") = invoice
        Dim iGLCompanyKey As Integer = OverrideBlank(invoice("GLCompanyKey"), 0)
        ' If the invoice has no GL company but has a project, the project row is re-read to get
        ' the GL company for the seller address.
        If OverrideBlank(invoice("ProjectKey"), 0) > 0 And iGLCompanyKey = 0 Then
            project = getASObjectFromDataRow(GetProjectRow(OverrideBlank(invoice("ProjectKey"), 0)))
            iGLCompanyKey = OverrideBlank(project("GLCompanyKey"), 0)
        End If
        Dim fromAd As ASObject = GetCompanyAddress(iGLCompanyKey, companyKey)
        Dim toAd As ASObject

        ' The early returns hand back setResponse() and leave the invoice in place; only the
        ' tax-code and sales-tax-key failures below delete it.
        If fromAd Is Nothing OrElse fromAd.Count = 0 Then
            appendError("-701")
            Return setResponse()
        End If

        toAd = GetClientAddress(invoice("ClientKey"), 0)
        If toAd Is Nothing OrElse toAd.Count = 0 Then
            appendError("-702")
            Return setResponse()
        End If

        data("fromAddress") = fromAd
        data("toAddress") = toAd
        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", invoice("InvoiceKey"))
        db.AddParameter("@AllDetails", 1)
        db.AddParameter("@Platinum", 1)
        ' Table 1 of the detail result holds the invoice lines. Table 3 holds transaction lines,
        ' and for a split-bill child these are read from the parent invoice instead.
        Dim dsTaxes As DataSet = db.ExecuteDataset("sptInvoiceGetDetail")
        Dim atlines As System.Array = getArrayFromDataTable(dsTaxes.Tables(1))
        data("invoiceLines") = atlines
        Dim dttlines As System.Array
        If splitBillInvoice = True Then
            db.RemoveParameters()
            db.AddParameter("@InvoiceKey", invoice("ParentInvoiceKey"))
            db.AddParameter("@AllDetails", 1)
            db.AddParameter("@Platinum", 1)
            Dim dsParentInv As DataSet = db.ExecuteDataset("sptInvoiceGetDetail")
            dttlines = getArrayFromDataTable(dsParentInv.Tables(3))
        Else
            dttlines = getArrayFromDataTable(dsTaxes.Tables(3))
        End If


        ' Maps each invoice line key to its line, with TotalTaxes reset to 0 so the tax details
        ' below can be summed into it. Only the first row for a key is kept.
        For Each il As Object In atlines
            If Not invoiceLineData.Contains(il("InvoiceLineKey")) Then
                il("TotalTaxes") = 0
                invoiceLineData.Add(il("InvoiceLineKey"), il)
            End If
        Next

        '--------------------------- 1 line invoice----------------------------------
        If sInvoiceBy = kInvoiceByOnLine And errorsExist = False Then

            For Each line As Object In atlines
                ' A line qualifies when LineType is 2 and either expenses are included, or they
                ' are excluded and BillFrom is 1, since And binds tighter than Or. Missing
                ' LineType or BillFrom count as 1.
                If OverrideBlank(line("LineType"), 1) = 2 And (expensesNotIncluded = 1 And OverrideBlank(line("BillFrom"), 1) = 1 Or expensesNotIncluded = 0) Then
                    line("Entity") = "MN"
                    line("EntityKey") = OverrideBlank(line("EntityKey"), 0)
                    db.RemoveParameters()
                    db.AddParameter("@ClientKey", invoice("ClientKey"))
                    db.AddParameter("@ProjectKey", line("ProjectKey"))
                    db.AddParameter("@TaskKey", line("TaskKey"))
                    db.AddParameter("@Entity", "MN")
                    db.AddParameter("@EntityKey", line("EntityKey"))
                    ' Looks up the tax code through the hierarchy for this client, project, task
                    ' and entity. No row or a blank code deletes the invoice, with its action log
                    ' record, and reports -706.
                    Dim drAType As DataRow = db.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                    If drAType Is Nothing OrElse OverrideNull(drAType("AvalaraTaxCode")) = "" Then
                        db.RemoveParameters()
                        db.AddParameter("@InvoiceKey", invoiceKey)
                        db.AddParameter("@RemoveActionLogRecord", 1)
                        db.ExecNonQuery("sptInvoiceDelete")
                        appendError("-706")
                        Return setResponse()
                    End If
                    ' Ref1 and Ref2 record the level the code was found at, falling back to the
                    ' line's own entity and key.
                    line("Ref1") = OverrideBlank(drAType("Level"), line("Entity"))
                    line("Ref2") = OverrideBlank(drAType("LevelKey"), line("EntityKey"))
                    line("AvalaraTaxCode") = drAType("AvalaraTaxCode")
                    ' Key is the invoice line key and entity key joined by a pipe, for example
                    ' "57|12". When EntityKey is blank, InvoiceOrder is used in its place.
                    line("Key") = line("InvoiceLineKey") & "|" & OverrideBlank(line("EntityKey"), line("InvoiceOrder"))
                    line("AmountBilled") = line("TotalAmount")
                    line("Type") = "MN"
                    line("ItemID") = invoice("ProjectKey")
                    line("ItemName") = line("ProjectNumber")
                    If Not iDEDLinesOIDs.Contains(line("InvoiceLineKey")) Then
                        iDEDLinesOIDs.Add(line("InvoiceLineKey"))
                    End If
                    If OverrideBlank(invoice("ProjectKey"), 0) > 0 Then
                        line("TaxAddress") = GetProjectAddress(line("ProjectKey"))
                    End If
                    aManualLinesData.Add(line)
                End If
            Next
        End If

        '-------------POC------- BILLING ITEMS ----------------------------------
        If sInvoiceBy = kInvoiceByBillingItem And errorsExist = False Then

            For Each line As Object In atlines
                ' Billing-item lines use the entity code BI keyed by WorkTypeKey and are sent as
                ' manual lines, as in one-line mode.
                If OverrideBlank(line("LineType"), 1) = 2 And (expensesNotIncluded = 1 And OverrideBlank(line("BillFrom"), 1) = 1 Or expensesNotIncluded = 0) Then
                    line("Entity") = "BI"
                    line("EntityKey") = line("WorkTypeKey")
                    db.RemoveParameters()
                    db.AddParameter("@ClientKey", invoice("ClientKey"))
                    db.AddParameter("@ProjectKey", line("ProjectKey"))
                    db.AddParameter("@TaskKey", line("TaskKey"))
                    db.AddParameter("@Entity", "BI")
                    db.AddParameter("@EntityKey", line("WorkTypeKey"))
                    Dim drAType As DataRow = db.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                    If drAType Is Nothing OrElse OverrideNull(drAType("AvalaraTaxCode")) = "" Then
                        db.RemoveParameters()
                        db.AddParameter("@InvoiceKey", invoiceKey)
                        db.AddParameter("@RemoveActionLogRecord", 1)
                        db.ExecNonQuery("sptInvoiceDelete")
                        appendError("-706")
                        Return setResponse()
                    End If
                    line("Ref1") = OverrideBlank(drAType("Level"), line("Entity"))
                    line("Ref2") = OverrideBlank(drAType("LevelKey"), line("EntityKey"))
                    line("AvalaraTaxCode") = drAType("AvalaraTaxCode")
                    line("Key") = line("InvoiceLineKey") & "|" & OverrideBlank(line("EntityKey"), line("InvoiceOrder"))
                    line("AmountBilled") = line("TotalAmount")
                    line("Type") = "BI"
                    line("ItemID") = line("WorkTypeKey")
                    line("ItemName") = line("LineSubject")
                    If Not iDEDLinesOIDs.Contains(line("InvoiceLineKey")) Then
                        iDEDLinesOIDs.Add(line("InvoiceLineKey"))
                    End If
                    If OverrideBlank(invoice("ProjectKey"), 0) > 0 Then
                        line("TaxAddress") = GetProjectAddress(line("ProjectKey"))
                    End If
                    aManualLinesData.Add(line)
                End If
            Next
        End If

        '-------------POC------ TASKS ----------------------------
        If sInvoiceBy = kInvoiceByTask And errorsExist = False Then

            For Each line As Object In atlines
                ' Task lines use the entity code tTask keyed by TaskKey, and their item ID is the
                ' task key.
                If OverrideBlank(line("LineType"), 1) = 2 And (expensesNotIncluded = 1 And OverrideBlank(line("BillFrom"), 1) = 1 Or expensesNotIncluded = 0) Then
                    line("Entity") = "tTask"
                    line("EntityKey") = line("TaskKey")
                    db.RemoveParameters()
                    db.AddParameter("@ClientKey", invoice("ClientKey"))
                    db.AddParameter("@ProjectKey", line("ProjectKey"))
                    db.AddParameter("@TaskKey", line("TaskKey"))
                    db.AddParameter("@Entity", "tTask")
                    db.AddParameter("@EntityKey", line("TaskKey"))
                    Dim drAType As DataRow = db.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                    If drAType Is Nothing OrElse OverrideNull(drAType("AvalaraTaxCode")) = "" Then
                        db.RemoveParameters()
                        db.AddParameter("@InvoiceKey", invoiceKey)
                        db.AddParameter("@RemoveActionLogRecord", 1)
                        db.ExecNonQuery("sptInvoiceDelete")
                        appendError("-706")
                        Return setResponse()
                    End If
                    line("Ref1") = OverrideBlank(drAType("Level"), line("Entity"))
                    line("Ref2") = OverrideBlank(drAType("LevelKey"), line("EntityKey"))
                    line("AvalaraTaxCode") = drAType("AvalaraTaxCode")
                    line("Key") = line("InvoiceLineKey") & "|" & OverrideBlank(line("EntityKey"), line("InvoiceOrder"))
                    line("AmountBilled") = line("TotalAmount")
                    line("Type") = "tTask"
                    line("ItemID") = line("TaskKey")
                    line("ItemName") = line("LineSubject")
                    If Not iDEDLinesOIDs.Contains(line("InvoiceLineKey")) Then
                        iDEDLinesOIDs.Add(line("InvoiceLineKey"))
                    End If
                    If OverrideBlank(invoice("ProjectKey"), 0) > 0 Then
                        line("TaxAddress") = GetProjectAddress(line("ProjectKey"))
                    End If
                    aManualLinesData.Add(line)
                End If
            Next
        End If

        '--------------------------------- SERVICE ITEMS --------------------------------------
        If sInvoiceBy = kInvoiceByServiceItem And errorsExist = False Then

            For Each line As Object In atlines
                If OverrideBlank(line("LineType"), 1) = 2 And (expensesNotIncluded = 1 And OverrideBlank(line("BillFrom"), 1) = 1 Or expensesNotIncluded = 0) Then
                    ' In service and item mode the line's own entity decides the group. tItem
                    ' lines go to the expense array with BilledItem fields, tService lines go to
                    ' the labor array with BilledService fields, and lines with any other entity
                    ' are not sent.
                    If OverrideBlank(line("Entity")) = "tItem" Then
                        line("Entity") = line("Entity")
                        line("EntityKey") = line("EntityKey")
                        db.RemoveParameters()
                        db.AddParameter("@ClientKey", invoice("ClientKey"))
                        db.AddParameter("@ProjectKey", line("ProjectKey"))
                        db.AddParameter("@TaskKey", line("TaskKey"))
                        db.AddParameter("@Entity", line("Entity"))
                        db.AddParameter("@EntityKey", line("EntityKey"))
                        Dim drAType As DataRow = db.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                        If drAType Is Nothing OrElse OverrideNull(drAType("AvalaraTaxCode")) = "" Then
                            db.RemoveParameters()
                            db.AddParameter("@InvoiceKey", invoiceKey)
                            db.AddParameter("@RemoveActionLogRecord", 1)
                            db.ExecNonQuery("sptInvoiceDelete")
                            appendError("-706")
                            Return setResponse()
                        End If
                        line("Ref1") = OverrideBlank(drAType("Level"), line("Entity"))
                        line("Ref2") = OverrideBlank(drAType("LevelKey"), line("EntityKey"))
                        line("AvalaraTaxCode") = drAType("AvalaraTaxCode")
                        line("Key") = line("InvoiceLineKey") & "|" & line("EntityKey")

                        line("AmountBilled") = line("TotalAmount")
                        line("Type") = line("Entity")
                        line("BilledItem") = line("EntityKey")
                        line("BilledItemID") = line("EntityKey")
                        line("BilledItemName") = line("LineSubject")
                        If Not iDEDLinesOIDs.Contains(line("InvoiceLineKey")) Then
                            iDEDLinesOIDs.Add(line("InvoiceLineKey"))
                        End If
                        If OverrideBlank(invoice("ProjectKey"), 0) > 0 Then
                            line("TaxAddress") = GetProjectAddress(line("ProjectKey"))
                        End If
                        aExpenseLinesData.Add(line)
                    ElseIf line("Entity") = "tService" Then
                        line("Entity") = line("Entity")
                        line("EntityKey") = line("EntityKey")
                        db.RemoveParameters()
                        db.AddParameter("@ClientKey", invoice("ClientKey"))
                        db.AddParameter("@ProjectKey", line("ProjectKey"))
                        db.AddParameter("@TaskKey", line("TaskKey"))
                        db.AddParameter("@Entity", line("Entity"))
                        db.AddParameter("@EntityKey", line("EntityKey"))
                        Dim drAType As DataRow = db.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                        If drAType Is Nothing OrElse OverrideNull(drAType("AvalaraTaxCode")) = "" Then
                            db.RemoveParameters()
                            db.AddParameter("@InvoiceKey", invoiceKey)
                            db.AddParameter("@RemoveActionLogRecord", 1)
                            db.ExecNonQuery("sptInvoiceDelete")
                            appendError("-706")
                            Return setResponse()
                        End If
                        line("Ref1") = OverrideBlank(drAType("Level"), line("Entity"))
                        line("Ref2") = OverrideBlank(drAType("LevelKey"), line("EntityKey"))
                        line("AvalaraTaxCode") = drAType("AvalaraTaxCode")
                        ' For services the entity key is upper-cased in Key, so a key of "des"
                        ' gives, for example, "57|DES".
                        line("Key") = line("InvoiceLineKey") & "|" & line("EntityKey").ToString.ToUpper

                        line("BilledHours") = line("Quantity")
                        line("BilledAmount") = line("TotalAmount")
                        line("BilledService") = line("EntityKey")
                        line("BilledServiceCode") = line("EntityKey")
                        line("BilledServiceDescription") = line("LineSubject")
                        If Not iDEDLinesOIDs.Contains(line("InvoiceLineKey")) Then
                            iDEDLinesOIDs.Add(line("InvoiceLineKey"))
                        End If
                        If OverrideBlank(invoice("ProjectKey"), 0) > 0 Then
                            line("TaxAddress") = GetProjectAddress(line("ProjectKey"))
                        End If
                        aLaborLinesData.Add(line)
                    End If
                End If
            Next

        End If

        ' Transaction lines are sent as expenses only when the project bills expenses separately.
        ' Each uses its Type and BilledItem for the tax code lookup and its KeyFld in Key.
        If dttlines.Length > 0 And expensesNotIncluded = 1 Then
            For Each line As Object In dttlines
                line("Entity") = line("Type")
                line("EntityKey") = line("BilledItem")
                db.RemoveParameters()
                db.AddParameter("@ClientKey", line("ClientKey"))
                db.AddParameter("@ProjectKey", line("ProjectKey"))
                db.AddParameter("@TaskKey", line("TaskKey"))
                db.AddParameter("@Entity", line("Type"))
                db.AddParameter("@EntityKey", line("BilledItem"))
                Dim drAType As DataRow = db.ExecuteDataRow("sptAvalaraTaxCodeGetHierarchy")
                If drAType Is Nothing OrElse OverrideNull(drAType("AvalaraTaxCode")) = "" Then
                    db.RemoveParameters()
                    db.AddParameter("@InvoiceKey", invoiceKey)
                    db.AddParameter("@RemoveActionLogRecord", 1)
                    db.ExecNonQuery("sptInvoiceDelete")
                    appendError("-706")
                    Return setResponse()
                End If
                line("Ref1") = OverrideBlank(drAType("Level"), line("Type"))
                line("Ref2") = OverrideBlank(drAType("LevelKey"), line("BilledItem"))
                line("AvalaraTaxCode") = drAType("AvalaraTaxCode")
                line("Key") = line("InvoiceLineKey") & "|" & line("KeyFld")
                If OverrideBlank(line("ProjectKey"), 0) > 0 Then
                    line("TaxAddress") = GetProjectAddress(line("ProjectKey"))
                End If
                aExpenseLinesData.Add(line)
            Next
        End If

        data("expenses") = aExpenseLinesData.ToArray
        data("labor") = aLaborLinesData.ToArray
        data("manualLines") = aManualLinesData.ToArray
        ' The tax client is built for this company, user and GL company, and creates the sales tax
        ' transaction from response.
        Dim aClient As New GALTEVIO.Framework.AvalaraAvaTax(companyKey, userKey, iGLCompanyKey, False)
        Dim ok As New GALTEVIO.Framework.AvaTaxResponse(Nothing)
        ok = aClient.createSalesTaxTransactionDORLEMEX(response, "tInvoice", 0)
        db.RemoveParameters()
        db.AddParameter("@InvoiceKey", invoiceKey)
        ' Stored tax rows for the invoice are removed before any new ones are written. A failed
        ' response leaves them removed.
        db.ExecNonQuery("sptInvoiceTaxAvalaraDelete")

        If OverrideBlank(ok.errorMessage) = "" And ok.hasError = False Then
            For Each line As Object In ok.resp("lines")
                For Each tax As Object In line("details")
                    ' Rates come back as fractions and are stored as percentages, so 0.0625
                    ' becomes 6.25.
                    Dim taxRate As Decimal = tax("rate") * 100
                    ' itemCode and lineNumber must each hold two pipe-separated parts. The second
                    ' part of itemCode must convert to an Integer, and the first part of
                    ' lineNumber must be a key present in invoiceLineData.
                    Dim keyArray As System.Array = line("itemCode").Split("|")
                    Dim [type] As String = keyArray(0)
                    Dim itemId As Integer = keyArray(1)

                    Dim lineNumberArray As System.Array = line("lineNumber").Split("|")
                    Dim billInvoiceLineKey As Integer = lineNumberArray(0)
                    Dim keyFld As String = lineNumberArray(1)

                    '-------Insert into tInvoiceTaxAvalara-------
                    db.RemoveParameters()
                    db.AddParameter("@CompanyKey", companyKey)
                    db.AddParameter("@AvalaraTaxCode", line("taxCode"))
                    db.AddParameter("@TaxName", tax("taxName"))
                    db.AddParameter("@TaxRate", SqlDbType.Decimal, 16, taxRate, 24, 12)
                    db.AddParameter("@RegionID", SqlDbType.Int, OverrideBlank(tax("taxRegionId"), 0))
                    db.AddParameter("@Region", tax("region"))
                    db.AddParameter("@JurisTypeCode", tax("jurisType"))
                    db.AddParameter("@JurisType", tax("jurisdictionType"))
                    db.AddParameter("@JurisCode", tax("jurisCode"))
                    db.AddParameter("@JurisID", SqlDbType.BigInt, OverrideBlank(tax("jurisdictionId"), 0))
                    db.AddParameter("@JurisName", tax("jurisName"))
                    db.AddParameter("@RateRuleID", OverrideBlank(tax("rateRuleId")))
                    ' Finds or records the sales tax entry for this jurisdiction. No row or a
                    ' blank SalesTaxKey deletes the invoice and reports -705.
                    Dim STdr As DataRow = db.ExecuteDataRow("sptSalesTaxAvalaraGetUpdate")
                    If Not STdr Is Nothing Then
                        If OverrideNull(STdr("SalesTaxKey")) = "" Then
                            db.RemoveParameters()
                            db.AddParameter("@InvoiceKey", invoiceKey)
                            db.ExecNonQuery("sptInvoiceDelete")
                            appendError("-705")
                            Return setResponse()
                        End If
                    Else
                        db.RemoveParameters()
                        db.AddParameter("@InvoiceKey", invoiceKey)
                        db.ExecNonQuery("sptInvoiceDelete")
                        appendError("-705")
                        Return setResponse()
                    End If

                    Dim SalesTaxKey As Integer = STdr("SalesTaxKey")
                    db.RemoveParameters()
                    db.AddParameter("@InvoiceKey", invoiceKey)
                    db.AddParameter("@InvoiceLineKey", billInvoiceLineKey)
                    db.AddParameter("@KeyFld", keyFld)
                    db.AddParameter("@Entity", [type])
                    db.AddParameter("@EntityKey", itemId)
                    db.AddParameter("@CodeLevelEntity", OverrideBlank(line("ref1"), [type]))
                    db.AddParameter("@CodeLevelEntityKey", OverrideBlank(line("ref2"), itemId))
                    db.AddParameter("@AvalaraTaxCode", line("taxCode"))
                    db.AddParameter("@TaxName", tax("taxName"))
                    db.AddParameter("@TaxableAmount", SqlDbType.Money, 16, tax("taxableAmount"))
                    db.AddParameter("@TaxRate", SqlDbType.Decimal, 16, taxRate, 24, 12)
                    db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, tax("tax"))
                    db.AddParameter("@AvalaraTransactionID", ok.resp("id"))
                    db.AddParameter("@RegionID", SqlDbType.Int, tax("taxRegionId"))
                    db.AddParameter("@Region", tax("region"))
                    db.AddParameter("@JurisTypeCode", tax("jurisType"))
                    db.AddParameter("@JurisType", tax("jurisdictionType"))
                    db.AddParameter("@JurisCode", tax("jurisCode"))
                    db.AddParameter("@JurisID", SqlDbType.BigInt, tax("jurisdictionId"))
                    db.AddParameter("@JurisName", tax("jurisName"))
                    db.AddParameter("@SalesTaxKey", SalesTaxKey)
                    db.AddParameter("@TotalAmount", SqlDbType.Money, 16, line("lineAmount"))
                    ' The identity of the new invoice tax row links the line tax row inserted
                    ' below.
                    db.AddIdentity("@oIdentity")

                    db.ExecNonQuery("sptInvoiceTaxAvalaraInsert")
                    Dim invoiceTaxAvalaraKey As Integer = db.GetIdentity("@oIdentity")

                    ''''' Update the tInvoiceLine.TotalTaxes '''''
                    Dim invLineObj As ASObject = invoiceLineData(billInvoiceLineKey)
                    ' Sums each detail's tax into its invoice line, so a line with state and city
                    ' taxes of 5.00 and 1.25 ends with TotalTaxes 6.25.
                    invLineObj("TotalTaxes") += tax("tax")


                    '''' save to tInvoiceLineTaxAvalara '''
                    db.RemoveParameters()
                    db.AddParameter("@InvoiceLineKey", billInvoiceLineKey)
                    db.AddParameter("@SalesTaxKey", SalesTaxKey)
                    db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, tax("tax"))
                    db.AddParameter("@InvoiceTaxAvalaraKey", invoiceTaxAvalaraKey)
                    db.AddIdentity("@oIdentity")
                    db.ExecNonQuery("sptInvoiceLineTaxInsert")

                Next
            Next

            '------------- Save the Sales Tax total on the invoiceLines ------------------
            Dim invoiceLine As DictionaryEntry
            Dim invoiceLineObj As ASObject
            Dim invoiceLineKey As Integer
            ' Every invoice line is written back, including lines with no tax details, which get
            ' 0.
            For Each invoiceLine In invoiceLineData
                invoiceLineObj = invoiceLine.Value
                invoiceLineKey = invoiceLine.Key

                db.RemoveParameters()
                db.AddParameter("@InvoiceLineKey", invoiceLineKey)
                db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, invoiceLineObj("TotalTaxes"))
                db.ExecNonQuery("sptInvoiceLineUpdateTaxAvalara")
            Next

            '------------ save the total taxes onto the Invoice ------------------------------
            db.RemoveParameters()
            db.AddParameter("@InvoiceKey", invoiceKey)
            ' The invoice total comes from the service's totalTax, not from the line sums.
            db.AddParameter("@SalesTaxAmount", SqlDbType.Money, 16, ok.resp("totalTax"))
            db.ExecNonQuery("sptInvoiceUpdateTaxAvalara")
            ' Split-bill children are updated through the split-bill tax update and the summary
            ' procedure; other invoices get a plain recalculation.
            If splitBillInvoice Then
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", invoiceKey)
                db.ExecNonQuery("sptInvoiceTaxUpdateAvalaraSplitBill")

                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", invoiceKey)
                db.ExecNonQuery("sptInvoiceSummary")
            Else
                db.RemoveParameters()
                db.AddParameter("@InvoiceKey", invoiceKey)
                db.ExecNonQuery("sptInvoiceRecalcAmounts")
            End If

        End If

        Return response

    End Function
    ''' <summary>
    ''' Keeps a billing item, service or item line for staging only if any estimate, actual or
    ''' billed figure is non-zero. For example, a line with EstHours 0, EstTotal 0, ActTotal 0 and
    ''' Billed 150.00 passes.
    ''' </summary>
    Private Function filterProjectItems(ByVal item As Object) As Boolean
        Dim pass As Boolean = False
        Try
            'if any of these conditions are true do not filter out the records.
            If OverrideBlank(item("EstHours"), 0) <> 0 Then
                pass = True
            End If
            If OverrideBlank(item("EstTotal"), 0.0, "", 2) <> 0.0 Then
                pass = True
            End If
            If OverrideBlank(item("ActTotal"), 0.0, "", 2) <> 0.0 Then
                pass = True
            End If

            If OverrideBlank(item("Billed"), 0.0, "", 2) <> 0.0 Then
                pass = True
            End If
            If OverrideBlank(item("AllEstimatesAmountBilled"), 0.0, "", 2) <> 0.0 Then
                pass = True
            End If

        Catch e As Exception
            ' An exception, such as a missing field, is recorded as an error. The line is then
            ' kept or dropped by the checks done so far, and the recorded error stops invoice
            ' creation.
            appendError(e.Message)
        End Try
        Return pass

    End Function
    ''' <summary>
    ''' Runs the framework's project rollup for one project and returns an empty success reply.
    ''' </summary>
    Public Function ProjectRollup(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then
            Return response
        End If

        Dim fns As New GALTEVIO.Framework.Functions
        ' No project access check is made here, and a blank ProjectKey reaches the rollup as
        ' whatever OverrideBlank returns for it.
        Dim projectKey As Long = OverrideBlank(parms.Item("ProjectKey"))

        fns.ProjectRollup(0, projectKey)
        Return setResponse()

    End Function
End Class
End Namespace
