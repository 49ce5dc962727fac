' Runs the media mass-billing page. On a postback it reads the filter form, checks each entered ID
' against the database, and on Search or Generate Invoices lists candidate media lines through
' spMassBillingGetMedia. Listing and billing keep one data connection open, so SQL Server
' temporary tables made by GetList and BillAll last between commands; each method drops its tables
' when done. Generate Invoices runs BillAll first. BillAll queues the checked lines through a
' per-line procedure, then calls spMassBillingBillMedia, and only after that does GetList refresh
' the grid. The protected dropdown builders read the same fields, so the form shows the user's
' choices again.
Namespace Billing
Public Class media_massbilling
    Inherits GALTEVIO.Framework.Page

    Protected miIO As Short = 0
    Protected mdteIOBeginDate As String
    Protected mdteIOEndDate As String
    Protected miBC As Short = 0
    Protected mdteBCBeginDate As String
    Protected mdteBCEndDate As String
    Protected miInvoice As Short = 0
    ''' <summary>
    ''' Holds the InvoiceDateOpt choice: 0 Invoice Date, 1 Posting Date, 2 Related Order Date, as in
    ''' InvoiceDateOptDD. It is restored from a session value on first load and saved back when
    ''' invoices are generated.
    ''' </summary>
    Protected miUseInvoicePostingDate As Short = 0
    Protected mdteInvoiceBeginDate As String
    Protected mdteInvoiceEndDate As String
    Protected msClientID As String
    ''' <summary>
    ''' Kept as a string, with "0" meaning no client. Checks against zero go through CDbl, and CLng
    ''' converts it for the campaign lookup.
    ''' </summary>
    Protected mlClientKey As String = CStr(0)
    Protected mlClientDivisionKey As Long
    Protected mlClientProductKey As Long
    Protected msCampaignID As String
    Protected mlCampaignKey As String = CStr(0)
    Protected msMarketID As String
    Protected mlMarketKey As String = CStr(0)
    Protected msPurchaseOrderNumber As String
    Protected msTaskID As String
    Protected mlPurchaseOrderKey As Long = 0
    Protected mlNewBillingStatusKey As Long
    ''' <summary>
    ''' Sort expression applied to the summary DataView; it round-trips through the hidden _sort
    ''' field.
    ''' </summary>
    Protected msSort As String = "CustomerID"
    Protected PageList As GALTEVIO.Framework.Controls.DataGrid
    Protected PageListDetail As GALTEVIO.Framework.Controls.DataGrid
    Protected miDefaultARLineFormat As Short = 0
    ''' <summary>
    ''' Value from InvoiceByDD: 0 Estimate, 1 Project, 2 Client, 3 Client Parent. BillAll translates
    ''' it to a different number before calling the billing procedure.
    ''' </summary>
    Protected miInvoiceBy As Short = 1
    Protected miRollup As Short = 0
    ''' <summary>
    ''' Set by GetList when the chosen temp table returns rows. While it is true, Page_Load skips
    ''' adding the invoice date, posting date, class, InvoiceBy and Rollup fields.
    ''' </summary>
    Protected mbHasList As Boolean
    Protected msInvoiceDate As String = Now.ToShortDateString
    Protected msPostingDate As String = Now.ToShortDateString
    ''' <summary>
    ''' A value of 1 shows and bills the summary grid (SumAdd). Any other value uses the detail grid
    ''' and its DetailAdd selection.
    ''' </summary>
    Protected miSelectionFormat As Short = 1
    Protected msClassID As String
    Protected mlClassKey As Long
    ''' <summary>
    ''' -1 is the All choice offered by OfficeDD and used as the fallback for both the GL company
    ''' and office filters.
    ''' </summary>
    Protected mlGLCompanyKey As Long = -1
    Protected mlOfficeKey As Long = -1
    Protected miOpenOrdersOnlyOnInvoices As Short = 0

    Protected msCompletedMsg As String = ""
    Protected msEstimateID As String = ""
    Protected mlMediaEstimateKey As Long = 0
    Protected msProjectNumber As String = ""
    Protected mlProjectKey As Long = 0
    ''' <summary>
    ''' The second grouping has two defaults. A first load keeps ProjectName, while a postback
    ''' without a GroupBy2 value falls back to no second grouping.
    ''' </summary>
    Protected msGroupBy As String = "CompanyName"
    Protected msGroupBy2 As String = "ProjectName"
    Protected miCreateAsApproved As Short = 0
    Protected mbShowWorksheet As Boolean = False
    Protected miOpenOrdersOnly As Short = 1
    Protected msParentClientID As String
    Protected mlParentClientKey As String = CStr(0)

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    Private Sub Page_Init(sender As System.Object, e As System.EventArgs) Handles MyBase.Init
        InitializeComponent()
    End Sub 'Page_Init

    ''' <summary>
    ''' On first load this sets default values. On a postback it reads and checks every filter and,
    ''' when generating, saves the invoice-by and date-option choices. It then bills and/or lists
    ''' only if no error was recorded. Tabs, the _sort field and the Search button are set up in
    ''' both cases.
    ''' </summary>
    Private Sub Page_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load

        UsingCalendar = True

        InitPage("billingeditinvoice", "")
        ' Lets the request run for 1200 seconds, the same 1200 that GetList and the billing
        ' methods use as their command timeout.
        Server.ScriptTimeout = 1200

        ' Without the PrintMedia lab, GetList removes the WorksheetID column from whichever grid
        ' it binds.
        mbShowWorksheet = HasLab("PrintMedia")

        If IsPostBack Then
            GetButton("Save", "CommandButton")

            ' Checkboxes become numeric flags through u.CheckBoxDBVal. Dates are turned into
            ' system-date strings here and checked further down.
            miIO = u.CheckBoxDBVal(Request.Form("IO"))
            mdteIOBeginDate = u.ToSystemDate(Request.Form("IOBeginDate"))
            mdteIOEndDate = u.ToSystemDate(Request.Form("IOEndDate"))
            miBC = u.CheckBoxDBVal(Request.Form("BC"))
            mdteBCBeginDate = u.ToSystemDate(Request.Form("BCBeginDate"))
            mdteBCEndDate = u.ToSystemDate(Request.Form("BCEndDate"))
            miInvoice = u.CheckBoxDBVal(Request.Form("Invoice"))
            miUseInvoicePostingDate = u.OverrideBlank(Request.Form("InvoiceDateOpt"), 0)

            mdteInvoiceBeginDate = u.ToSystemDate(Request.Form("InvoiceBeginDate"))
            mdteInvoiceEndDate = u.ToSystemDate(Request.Form("InvoiceEndDate"))

            miOpenOrdersOnlyOnInvoices = u.CheckBoxDBVal(Request.Form("OpenOrdersOnlyOnInvoices"))
            miOpenOrdersOnly = u.CheckBoxDBVal(Request.Form("OpenOrdersOnly"))

            msGroupBy = u.OverrideBlank(Request.Form("GroupBy"), "CompanyName")
            msGroupBy2 = u.OverrideBlank(Request.Form("GroupBy2"), "")

            miCreateAsApproved = u.CheckBoxDBVal(Request.Form("CreateAsApproved"))

            msClientID = u.OverrideBlank(Request.Form("ClientID"))
            ' A blank client ID leaves mlClientKey at "0". That later makes any entered campaign
            ' fail with the client error.
            If Len(msClientID) > 0 Then
                mlClientKey = f.ValidClient(s.CompanyKey, msClientID, 1)

                If CDbl(mlClientKey) = 0 Then
                    u.ErrorAdd("The " & s.LangS("Client") & " ID you selected is invalid")
                End If
            End If

            ' Optional lookup by a client's PARENT's ID
            msParentClientID = u.OverrideBlank(Request.Form("ParentClientID"))
            ' The parent client is checked on its own, separate from the client. Both keys are
            ' sent together as filters to the listing and summary procedures.
            If Len(msParentClientID) > 0 Then
                mlParentClientKey = f.ValidClient(s.CompanyKey, msParentClientID, 1)

                If CDbl(mlParentClientKey) = 0 Then
                    u.ErrorAdd("The Parent " & s.LangS("Client") & " ID you selected is invalid")
                End If
            End If

            ' Blank date bounds skip validation and are passed on through u.DBValue as they are.
            If mdteIOBeginDate.Length > 0 Then
                u.ValidateDate(mdteIOBeginDate, "The IO Begin Date is not a valid date")
            End If
            If mdteIOEndDate.Length > 0 Then
                u.ValidateDate(mdteIOEndDate, "The IO End Date is not a valid date")
            End If
            If mdteBCBeginDate.Length > 0 Then
                u.ValidateDate(mdteBCBeginDate, "The BC Begin Date is not a valid date")
            End If
            If mdteBCEndDate.Length > 0 Then
                u.ValidateDate(mdteBCEndDate, "The BC End Date is not a valid date")
            End If

            If mdteInvoiceBeginDate.Length > 0 Then
                u.ValidateDate(mdteInvoiceBeginDate, "The Invoice Begin Date is not a valid date")
            End If
            If mdteInvoiceEndDate.Length > 0 Then
                u.ValidateDate(mdteInvoiceEndDate, "The Invoice End Date is not a valid date")
            End If

            mlClientDivisionKey = u.OverrideBlank(Request.Form("ClientDivisionKey"), 0)
            mlClientProductKey = u.OverrideBlank(Request.Form("ClientProductKey"), 0)
            msCampaignID = u.OverrideBlank(Request.Form("CampaignID"))
            ' A campaign is looked up within one client, so a valid client key must come first.
            ' For example, a campaign ID with the client left blank records "You must specify a
            ' valid client" and does no lookup.
            If msCampaignID.Length > 0 Then
                If CDbl(mlClientKey) = 0 Then
                    u.ErrorAdd("You must specify a valid client for a campaign")
                Else
                    mlCampaignKey = f.ValidCampaign(s.CompanyKey, CLng(mlClientKey), msCampaignID, CShort(0))
                    If CDbl(mlCampaignKey) = 0 Then
                        u.ErrorAdd("The campaign ID specified is invalid")
                    End If
                End If
            End If

            msMarketID = u.OverrideBlank(Request.Form("MarketID"))
            If msMarketID.Length > 0 Then
                mlMarketKey = f.ValidMediaMarket(s.CompanyKey, msMarketID)
                If CDbl(mlMarketKey) = 0 Then
                    u.ErrorAdd("The Media Market ID specified is invalid")
                End If
            End If

            ' The estimate and project lookups use plain Long keys, so they compare against 0
            ' directly, unlike the string client, campaign and market keys.
            msEstimateID = u.OverrideBlank(Request.Form("EstimateID"))
            If msEstimateID.Length > 0 Then
                mlMediaEstimateKey = f.ValidMediaEstimate(s.CompanyKey, msEstimateID)
                If mlMediaEstimateKey = 0 Then
                    u.ErrorAdd("The Media Estimate ID specified is invalid")
                End If
            End If

            msProjectNumber = u.OverrideBlank(Request.Form("ProjectNumber"))
            If msProjectNumber.Length > 0 Then
                ' The project lookup also gets the current user key, so whether a project number
                ' is valid can depend on the user as well as the company.
                mlProjectKey = f.ValidProject(s.CompanyKey, msProjectNumber, s.UserKey, 0)

                If mlProjectKey = 0 Then
                    u.ErrorAdd("The Project Number specified is invalid")
                End If
            End If

            msPurchaseOrderNumber = u.OverrideBlank(Request.Form("PurchaseOrderNumber"))
            msTaskID = u.OverrideBlank(Request.Form("TaskID"))
            ' When the form leaves them out, SelectionFormat, InvoiceBy and Rollup fall back to 1,
            ' 1 and 0.
            miSelectionFormat = u.OverrideBlank(Request.Form("SelectionFormat"), 1)

            msSort = u.OverrideBlank(Request.Form("_sort"), "CustomerID")

            ' A fallback of -1 keeps the All meaning when these dropdowns post nothing.
            mlGLCompanyKey = u.OverrideBlank(Request.Form("GLCompanyKey"), -1)
            mlOfficeKey = u.OverrideBlank(Request.Form("OfficeKey"), -1)

            msInvoiceDate = u.ToSystemDate(Request.Form("InvoiceDate"))
            msPostingDate = u.ToSystemDate(Request.Form("PostingDate"))
            miInvoiceBy = u.OverrideBlank(Request.Form("InvoiceBy"), 1)
            miRollup = u.OverrideBlank(Request.Form("Rollup"), 0)
            msClassID = u.OverrideBlank(Request.Form("ClassID"))

            ' These two choices go into the session and are saved before any invoice fields are
            ' checked. So they still apply on the next first load even if this attempt fails
            ' checking.
            If msCommandButton = "Generate Invoices" Then
                s.SetValue("MassBillMediaInvoiceBy", miInvoiceBy)
                s.SetValue("MassBillMediaUseInvoicePostingDate", miUseInvoicePostingDate)
                s.Save()

                ' A date's format is checked only when Required passes, so a blank date gives one
                ' error, not two.
                If u.Required(msInvoiceDate, "An invoice date is required") Then
                    u.ValidateDate(msInvoiceDate, "The invoice date is not a valid date")
                End If
                If u.Required(msPostingDate, "A posting date is required") Then
                    u.ValidateDate(msPostingDate, "The posting date is not a valid date")
                End If

                ' A blank class means key 0 and is refused only when the company requires classes.
                ' An entered class that cannot be found is always an error.
                If Len(msClassID) > 0 Then
                    mlClassKey = f.ValidClassID(s.Session("LoggedCompanyKey"), msClassID)
                    If mlClassKey = 0 Then
                        u.ErrorAdd("You have selected an invalid class")
                    End If
                Else
                    mlClassKey = 0
                    If s.RequireClasses Then
                        u.ErrorAdd("A Class is required")
                    End If
                End If

            End If


            ' Any error recorded above stops both billing and listing, so the page just shows the
            ' form again with its messages.
            If u.ErrorCount = 0 Then
                ' Billing runs before the list refresh. GetList still runs after BillAll even if
                ' BillAll itself recorded errors, because the error count is not checked again.
                If msCommandButton = "Generate Invoices" Then
                    BillAll()
                End If

                If msCommandButton = "Generate Invoices" Or msCommandButton = "Search" Then
                    GetList()
                End If
            End If

        Else
            ' First-load defaults: all three end dates are today, IO and BC are checked, and the
            ' class comes from the session's default class ID.
            mdteIOEndDate = Today.ToShortDateString
            mdteBCEndDate = Today.ToShortDateString
            mdteInvoiceEndDate = Today.ToShortDateString
            miIO = 1
            miBC = 1
            msClassID = s.Session("GL_DefaultClassID")
            ' Restores the values saved at the last Generate Invoices, using 0 and 1 when none
            ' were saved.
            miUseInvoicePostingDate = CShort(s.Session("MassBillMediaUseInvoicePostingDate", 0))
            miInvoiceBy = CShort(s.Session("MassBillMediaInvoiceBy", 1))


        End If

        ' Media Billing is the selected tab, next to links to the production and retainer
        ' mass-billing pages.
        With ctlFormTabs
            .Theme = CShort(mlTheme)
            .AddCrumb("Mass Billing / Media Billing")
            .CCSection = Framework.Controls.CCSection.Billing
            .AddTab("Production Billing", "invoice_massbilling.aspx")
            .AddSelectedTab("Media Billing")
            .AddTab("Retainer Billing", "retainer_massbilling.aspx")
        End With

        AddField("_sort", msSort)

        ' These fields are added only when no list was produced in this request.
        If Not mbHasList Then
            AddField("InvoiceDate", u.ToLocalDate(msInvoiceDate, CLng(s.UserKey)))
            AddField("PostingDate", u.ToLocalDate(msPostingDate, CLng(s.UserKey)))
            AddField("ClassID", msClassID)


            AddField("InvoiceBy", CStr(miInvoiceBy))
            AddField("Rollup", CStr(miRollup))
        End If

        ctlFormButtons.AddButton(" Search ")

    End Sub 'Page_Load

    ''' <summary>
    ''' Makes a summary temp table and a detail temp table and runs spMassBillingGetMedia with every
    ''' filter. It then binds either the summary grid or the grouped detail grid from them and drops
    ''' both tables. It runs only after validation, so every key it sends is either checked or zero.
    ''' </summary>
    Private Function GetList()
        Dim sSQL As String
        Dim v As DataView
        Dim sTransListFilter As String = ""

        d.RemoveParameters(False)
        ' The connection stays open because # tables exist only within that database session. The
        ' procedure and the later selects must see the same tables.
        d.AutoCloseConnection = False

        ' Read back only for the Summary format, ordered by customer, project and estimate.
        sSQL = "create table #tMediaMassBilling ("
        sSQL = sSQL & "ClientKey int,"
        sSQL = sSQL & "CustomerID varchar(50),"
        sSQL = sSQL & "ProjectKey int null,"
        sSQL = sSQL & "ProjectName varchar(200) null,"
        sSQL = sSQL & "MediaEstimateKey	int null,"
        sSQL = sSQL & "EstimateName varchar(200) null,"
        sSQL = sSQL & "UnbilledAmount money null,"
        sSQL = sSQL & "SalesTaxAmount money null,"
        sSQL = sSQL & "DetailOrderDate datetime null,"
        sSQL = sSQL & "DetailOrderEndDate datetime null,"
        sSQL = sSQL & "OrderProgram varchar(150) null,"
        sSQL = sSQL & "Quantity decimal(24,4) null,"
        sSQL = sSQL & "TotalCost money null, "
        sSQL = sSQL & "AccountManager varchar(255) null,"
        sSQL = sSQL & "MediaWorksheetKey int null, "
        sSQL = sSQL & "MarketName varchar(200) null, "
        sSQL = sSQL & "WorksheetID varchar(50) null, "
        sSQL = sSQL & "WorksheetName varchar(1000) null, "
        sSQL = sSQL & "CurrencyID varchar(10) null "
        sSQL = sSQL & " ) "

        d.ExecNonQuery(CommandType.Text, sSQL, True)

        ' The detail table has every column the detail grid groups or sorts on, including
        ' TransactionMonthNumeric, which is used in ORDER BY in place of TransactionMonth.
        sSQL = "create table #tMediaMassBillingDetail ("

        sSQL = sSQL & "GLCompanyKey int null,"
        sSQL = sSQL & "OfficeKey int null,"
        sSQL = sSQL & "ClientKey int null,"
        sSQL = sSQL & "CustomerID varchar(50) null,"
        sSQL = sSQL & "Entity varchar(20) null,"
        sSQL = sSQL & "EntityKey int null,"
        sSQL = sSQL & "EntityDate datetime null,"
        sSQL = sSQL & "EntityNumber varchar(250) null,"
        sSQL = sSQL & "ProjectKey int null,"
        sSQL = sSQL & "ProjectName varchar(200) null,"
        sSQL = sSQL & "MediaEstimateKey	int null,"
        sSQL = sSQL & "EstimateName varchar(200) null,"
        sSQL = sSQL & "ClientDivisionKey int null,"
        sSQL = sSQL & "ClientProductKey int null,"
        sSQL = sSQL & "CampaignKey int null,"
        sSQL = sSQL & "MediaMarketKey int null,"
        sSQL = sSQL & "MarketName varchar(200) null,"
        sSQL = sSQL & "PurchaseOrderNumber varchar(30) null,"
        sSQL = sSQL & "TaskID varchar(60) null,"
        sSQL = sSQL & "DetailOrderDate datetime null,"
        sSQL = sSQL & "DetailOrderEndDate datetime null,"
        sSQL = sSQL & "MediaID varchar(50) null,"
        sSQL = sSQL & "OrderProgram varchar(150) null,"
        sSQL = sSQL & "OrderTime varchar(50) null,"
        sSQL = sSQL & "Quantity decimal (24,4) null,"
        sSQL = sSQL & "UnitCost money null,"
        sSQL = sSQL & "TotalCost money null,"
        sSQL = sSQL & "UnbilledAmount money null,"
        sSQL = sSQL & "SalesTaxAmount money null,"
        sSQL = sSQL & "LineNumber int null,"
        sSQL = sSQL & "CompanyMediaKey int null,"
        sSQL = sSQL & "VendorKey int null,"
        sSQL = sSQL & "StationName varchar(255) null,"
        sSQL = sSQL & "TransactionMonth	VARCHAR(20) NULL,"
        sSQL = sSQL & "TransactionMonthNumeric INT NULL,"
        sSQL = sSQL & "TransactionType      varchar(50) null,"
        sSQL = sSQL & "CompanyName         varchar(255) null,"
        sSQL = sSQL & "AccountManager      varchar(255) null,"
        sSQL = sSQL & "AdjustmentNumber    int null,"
        sSQL = sSQL & "LineAdjustment      varchar(50) null,"
        sSQL = sSQL & "InvoiceLineNumber   int null,"
        sSQL = sSQL & "InvoiceNumber       varchar(250) null,"
        sSQL = sSQL & "InvoiceDetails       varchar(250) null,"
        sSQL = sSQL & "MediaWorksheetKey int null, "
        sSQL = sSQL & "WorksheetID varchar(50) null, "
        sSQL = sSQL & "WorksheetName varchar(1000) null, "
        sSQL = sSQL & "CurrencyID varchar(10) null"

        sSQL = sSQL & ")"

        d.ExecNonQuery(CommandType.Text, sSQL, True)

        d.CommandTimeOut = 1200

        ' Key filters go through u.DBValue with 0 as its second argument. @GLCompanyKey and
        ' @OfficeKey are sent unchanged, so the All choice reaches the procedure as -1.
        d.AddParameter("@UserKey", s.UserKey, 0, 0)
        d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
        d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
        d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
        d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
        d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
        d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
        d.AddParameter("@Invoice", SqlDbType.TinyInt, 16, miInvoice, 0, 0)
        d.AddParameter("@UseInvoicePostingDate", SqlDbType.TinyInt, 16, miUseInvoicePostingDate, 0, 0)
        d.AddParameter("@InvoiceBeginDate", u.DBValue(mdteInvoiceBeginDate), 0, 0)
        d.AddParameter("@InvoiceEndDate", u.DBValue(mdteInvoiceEndDate), 0, 0)
        d.AddParameter("@ClientKey", u.DBValue(mlClientKey, 0), 0, 0)
        d.AddParameter("@ClientDivisionKey", u.DBValue(mlClientDivisionKey, 0), 0, 0)
        d.AddParameter("@ClientProductKey", u.DBValue(mlClientProductKey, 0), 0, 0)
        d.AddParameter("@CampaignKey", u.DBValue(mlCampaignKey, 0), 0, 0)
        d.AddParameter("@MediaMarketKey", u.DBValue(mlMarketKey, 0), 0, 0)
        d.AddParameter("@PurchaseOrderNumber", u.DBValue(msPurchaseOrderNumber), 0, 0)
        d.AddParameter("@TaskID", u.DBValue(msTaskID), 0, 0)
        d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)
        d.AddParameter("@OfficeKey", mlOfficeKey, 0, 0)
        d.AddParameter("@OpenOrdersOnlyOnInvoices", miOpenOrdersOnlyOnInvoices, 0, 0)

        d.AddParameter("@ProjectKey", u.DBValue(mlProjectKey, 0), 0, 0)

        d.AddParameter("@MediaEstimateKey", u.DBValue(mlMediaEstimateKey, 0), 0, 0)
        d.AddParameter("@OpenOrdersOnly", miOpenOrdersOnly, 0, 0)
        d.AddParameter("@ParentClientKey", u.DBValue(mlParentClientKey, 0), 0, 0)


        ' No result is read from this call; the selects below read the two temp tables instead.
        d.ExecNonQuery("spMassBillingGetMedia")

        Dim sGroupByOrderBy As String = ""

        Dim grp As New GALTEVIO.Framework.Controls.Group

        ' only known columns may be used in the order by clause
        If Not IsGroupByField(msGroupBy) Then
            msGroupBy = "CompanyName"
        End If
        If Not IsGroupByField(msGroupBy2) Then
            msGroupBy2 = ""
        End If

        ' For example, GroupBy StationName with GroupBy2 TransactionMonth gives "StationName,
        ' TransactionMonthNumeric", so months sort as numbers. A GroupBy2 equal to GroupBy is left
        ' out.
        sGroupByOrderBy = msGroupBy
        If msGroupBy2.Length > 0 And msGroupBy <> msGroupBy2 Then
            sGroupByOrderBy = sGroupByOrderBy & ", " & msGroupBy2
        End If
        sGroupByOrderBy = u.Replace(sGroupByOrderBy, "TransactionMonth", "TransactionMonthNumeric")

        ' Summary ignores the grouping choice and always orders by CustomerID, ProjectName,
        ' EstimateName, and only then applies the grid's msSort.
        If miSelectionFormat = 1 Then
            d.RemoveParameters(False)
            v = d.ExecuteDataView(CommandType.Text, "select * from #tMediaMassBilling order by CustomerID, ProjectName, EstimateName asc")

            If d.Populated Then
                mbHasList = True
            Else
                ' "No Data Found" is held back when this list is the refresh that follows invoice
                ' generation.
                If msCommandButton <> "Generate Invoices" Then
                    u.ErrorAdd("No Data Found")
                End If
            End If

            PageList.DataSource = v
            v.Sort = msSort
            PageList.s = s
            PageList.Theme = mlTheme
            If Not mbShowWorksheet Then
                PageList.RemoveItem("WorksheetID")
            End If
            PageList.DataBind()

        Else

            ' The group columns come first and the purchase order, line, adjustment and date
            ' columns follow. For example, "CompanyName" becomes "CompanyName
            ' ,PurchaseOrderNumber, LineNumber, AdjustmentNumber, DetailOrderDate".
            If sGroupByOrderBy.Length = 0 Then
                sGroupByOrderBy = "PurchaseOrderNumber, LineNumber, AdjustmentNumber, DetailOrderDate"
            Else
                sGroupByOrderBy = sGroupByOrderBy & " ,PurchaseOrderNumber, LineNumber, AdjustmentNumber, DetailOrderDate"
            End If

            sSQL = "select * from #tMediaMassBillingDetail order by " & sGroupByOrderBy
            d.RemoveParameters(False)
            v = d.ExecuteDataView(CommandType.Text, sSQL)

            If d.Populated Then
                mbHasList = True
            Else
                If msCommandButton <> "Generate Invoices" Then
                    u.ErrorAdd("No Data Found")
                End If
            End If

            ' Adds seven non-breaking spaces in front of the second-level group column in the
            ' loaded rows, so its values show indented. Only the in-memory rows change, not the
            ' temp table, and the padding is applied after the SQL ordering.
            If msGroupBy2.Length > 0 And msGroupBy <> msGroupBy2 Then
                ' columns to pad when grouped:
                For Each r As Object In v
                    Select Case msGroupBy2
                        Case "CompanyName"
                            r("CompanyName") = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & u.OverrideNull(r("CompanyName"))
                        Case "StationName"
                            r("StationName") = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & u.OverrideNull(r("StationName"))
                        Case "EstimateName"
                            r("EstimateName") = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & u.OverrideNull(r("EstimateName"))
                        Case "ProjectName"
                            r("ProjectName") = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & u.OverrideNull(r("ProjectName"))
                        Case "TransactionType"
                            r("TransactionType") = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & u.OverrideNull(r("TransactionType"))
                        Case "TransactionMonth"
                            r("TransactionMonth") = "&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;&nbsp;" & u.OverrideNull(r("TransactionMonth"))
                    End Select
                Next
            End If

            ' Each group is built with totals. The second-level group is assigned to
            ' PageListDetail.Group after the first one, and only when it differs from the first.
            If msGroupBy.Length > 0 Then
                grp = New GALTEVIO.Framework.Controls.Group
                grp.GroupByField = msGroupBy
                grp.ShowTotals = True
                PageListDetail.Group = grp
            End If
            If msGroupBy2.Length > 0 And msGroupBy <> msGroupBy2 Then
                grp = New GALTEVIO.Framework.Controls.Group
                grp.GroupByField = msGroupBy2
                grp.ShowTotals = True
                PageListDetail.Group = grp
            End If

            PageListDetail.DataSource = v
            PageListDetail.s = s
            PageListDetail.Theme = mlTheme
            If Not mbShowWorksheet Then
                PageListDetail.RemoveItem("WorksheetID")
            End If
            PageListDetail.DataBind()
        End If

        ' Drops both tables so their names are free again on this connection. BillAll makes its
        ' own #tMediaMassBillingDetail with different columns.
        d.ExecNonQuery(CommandType.Text, "drop table #tMediaMassBilling", True)
        d.ExecNonQuery(CommandType.Text, "drop table #tMediaMassBillingDetail", True)

    End Function

    ''' <summary>
    ''' Allowed list for values put into the ORDER BY text. The empty string is accepted so the No
    ''' Grouping option passes, and the length checks in GetList handle it.
    ''' </summary>
    Private Function IsGroupByField(sField As String) As Boolean
        Select Case sField
            Case "", "CompanyName", "StationName", "EstimateName", "ProjectName", "TransactionMonth", "TransactionType"
                Return True
        End Select
        Return False
    End Function

    ''' <summary>
    ''' Gathers the checked lines from SumAdd or DetailAdd and creates the work tables. It queues
    ''' each line through BillSummary or BillDetail, then runs spMassBillingBillMedia once with the
    ''' chosen grouping, dates, class, office and approval flag.
    ''' </summary>
    Private Sub BillAll()
        Dim sKeyVals As String

        If miSelectionFormat = 1 Then
            sKeyVals = u.OverrideBlank(Request.Form("SumAdd"), "")
        Else
            sKeyVals = u.OverrideBlank(Request.Form("DetailAdd"), "")
        End If

        ' Stops before any table is made, so nothing needs dropping on this path.
        If sKeyVals.Length = 0 Then
            u.ErrorAdd("Select at least one line to invoice")
            Exit Sub
        End If

        d.RemoveParameters(False)
        d.AutoCloseConnection = False

        Dim sSQL As String

        ' #tProcWIPKeys and this #tMediaMassBillingDetail must exist before the per-line
        ' procedures run. This table has only key, amount and currency columns, unlike the listing
        ' table of the same name.
        sSQL = "create table #tProcWIPKeys (ClientKey int null, ProjectKey int null, MediaEstimateKey int null, EntityType varchar(20) null, EntityKey varchar(50) null, Action int null)"

        d.ExecNonQuery(CommandType.Text, sSQL, True)

        sSQL = "create table #tMediaMassBillingDetail ("
        sSQL = sSQL & "GLCompanyKey int null,"
        sSQL = sSQL & "OfficeKey int null,"
        sSQL = sSQL & "ClientKey int null,"
        sSQL = sSQL & "ProjectKey int null,"
        sSQL = sSQL & "MediaEstimateKey int null,"
        sSQL = sSQL & "Entity varchar(20) null,"
        sSQL = sSQL & "EntityClass varchar(20) null,"
        sSQL = sSQL & "EntityKey int null,"
        sSQL = sSQL & "EntityDate datetime null,"
        sSQL = sSQL & "ClientDivisionKey int null,"
        sSQL = sSQL & "ClientProductKey int null,"
        sSQL = sSQL & "CampaignKey int null,"
        sSQL = sSQL & "MediaMarketKey int null,"
        sSQL = sSQL & "PurchaseOrderNumber varchar(30) null,"
        sSQL = sSQL & "TaskID varchar(30) null,"
        sSQL = sSQL & "ParentCompanyKey int null,"
        sSQL = sSQL & "UnbilledAmount money null,"
        sSQL = sSQL & "CurrencyID varchar(10) null,"
        sSQL = sSQL & "CurrencyKey int null"
        sSQL = sSQL & ")"

        d.ExecNonQuery(CommandType.Text, sSQL, True)


        If miSelectionFormat = 1 Then
            BillSummary(sKeyVals)
        Else
            BillDetail(sKeyVals)
        End If

        d.CommandTimeOut = 1200

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", s.UserKey, 0, 0)
        ' Translates the InvoiceByDD value into the number the procedure expects. For example,
        ' Estimate (0) is sent as 3 and Project (1) as 0. A value outside 0 to 3 adds no
        ' @InvoiceBy.
        Select Case miInvoiceBy
            Case 0
                d.AddParameter("@InvoiceBy", 3, 0, 0)
            Case 1
                d.AddParameter("@InvoiceBy", 0, 0, 0)
            Case 2
                d.AddParameter("@InvoiceBy", 1, 0, 0)
            Case 3
                d.AddParameter("@InvoiceBy", 2, 0, 0)
        End Select
        ' Translates the rollup dropdown value the same way. For example, Billing Item (4) is sent
        ' as 3 and Invoice (0) stays 0. Values outside 0 to 5 add no @Rollup.
        Select Case miRollup
            Case 0
                d.AddParameter("@Rollup", 0, 0, 0)
            Case 1
                d.AddParameter("@Rollup", 5, 0, 0)
            Case 2
                d.AddParameter("@Rollup", 4, 0, 0)
            Case 3
                d.AddParameter("@Rollup", 6, 0, 0)
            Case 4
                d.AddParameter("@Rollup", 3, 0, 0)
            Case 5
                d.AddParameter("@Rollup", 8, 0, 0)
        End Select
        d.AddParameter("@PercentOfActual", SqlDbType.Decimal, ParameterDirection.Input, 16, 1.0)
        ' The invoice and posting dates are the system-date strings already checked in Page_Load,
        ' sent as SmallDateTime.
        d.AddParameter("@InvoiceDate", SqlDbType.SmallDateTime, msInvoiceDate)
        d.AddParameter("@PostingDate", SqlDbType.SmallDateTime, msPostingDate)

        d.AddParameter("@DefaultClassKey", u.DBValue(mlClassKey, 0), 0, 0)

        ' The All choice (-1) or any other value that is not positive is sent as DBNull for the
        ' default office.
        If mlOfficeKey > 0 Then
            d.AddParameter("@DefaultOfficeKey", u.DBValue(mlOfficeKey, 0), 0, 0)
        Else
            d.AddParameter("@DefaultOfficeKey", System.DBNull.Value, 0, 0)
        End If
        d.AddParameter("@CreateAsApproved", miCreateAsApproved, 0, 0)

        d.ExecNonQuery("spMassBillingBillMedia")

        ' A negative return is shown with its code. A return of 2 is reported separately as a
        ' missing media estimate.
        If d.ReturnValue < 0 Then
            u.ErrorAdd("An invoice could not be created, error: " & d.ReturnValue)
        End If
        If d.ReturnValue = 2 Then
            u.ErrorAdd("Missing Media Estimate")
        End If

        ' Both tables are dropped even after a failed call, because the next GetList makes its own
        ' #tMediaMassBillingDetail on this connection.
        d.ExecNonQuery(CommandType.Text, "drop table #tProcWIPKeys", True)
        d.ExecNonQuery(CommandType.Text, "drop table #tMediaMassBillingDetail", True)

        ' Here the error count holds only billing errors, since BillAll runs only when checking
        ' left none. Any failure adds the summary message in place of the completion text.
        If u.ErrorCount > 0 Then
            u.ErrorAdd("There was a problem creating some of the invoices")
        Else
            msCompletedMsg = "( Invoices Generated )"
        End If
    End Sub

    ''' <summary>
    ''' Each comma-separated entry is ProjectKey|MediaEstimateKey|MediaWorksheetKey, and blank parts
    ''' are sent as DBNull. For example, "12||5" sends ProjectKey 12, no estimate and worksheet 5.
    ''' Every entry must have all three parts.
    ''' </summary>
    Private Sub BillSummary(sKeyVals As String)
        Dim sAdd() As String = Split(sKeyVals, ",")
        Dim sVals() As String
        Dim i As Long

        'Create Invoice
        For i = 0 To sAdd.Length - 1
            sVals = Split(sAdd(i), "|")
            d.CommandTimeOut = 1200
            ' Parameters are cleared on each pass so one entry's keys never carry into the next
            ' call. The same filters as GetList are then sent again.
            d.RemoveParameters(False)
            If Len(sVals(0)) > 0 Then
                d.AddParameter("@ProjectKey", u.DBValue(CLng(sVals(0))), 0, 0)
            Else
                d.AddParameter("@ProjectKey", System.DBNull.Value, 0, 0)
            End If
            If Len(sVals(1)) > 0 Then
                d.AddParameter("@MediaEstimateKey", u.DBValue(CLng(sVals(1))), 0, 0)
            Else
                d.AddParameter("@MediaEstimateKey", System.DBNull.Value, 0, 0)
            End If
            If Len(sVals(2)) > 0 Then
                d.AddParameter("@MediaWorksheetKey", u.DBValue(CLng(sVals(2))), 0, 0)
            Else
                d.AddParameter("@MediaWorksheetKey", System.DBNull.Value, 0, 0)
            End If

            d.AddParameter("@UserKey", s.UserKey, 0, 0)
            d.AddParameter("@IO", SqlDbType.TinyInt, 16, miIO, 0, 0)
            d.AddParameter("@IOBeginDate", u.DBValue(mdteIOBeginDate), 0, 0)
            d.AddParameter("@IOEndDate", u.DBValue(mdteIOEndDate), 0, 0)
            d.AddParameter("@BC", SqlDbType.TinyInt, 16, miBC, 0, 0)
            d.AddParameter("@BCBeginDate", u.DBValue(mdteBCBeginDate), 0, 0)
            d.AddParameter("@BCEndDate", u.DBValue(mdteBCEndDate), 0, 0)
            d.AddParameter("@Invoice", SqlDbType.TinyInt, 16, miInvoice, 0, 0)
            d.AddParameter("@UseInvoicePostingDate", SqlDbType.TinyInt, 16, miUseInvoicePostingDate, 0, 0)
            d.AddParameter("@InvoiceBeginDate", u.DBValue(mdteInvoiceBeginDate), 0, 0)
            d.AddParameter("@InvoiceEndDate", u.DBValue(mdteInvoiceEndDate), 0, 0)
            d.AddParameter("@ClientKey", u.DBValue(mlClientKey, 0), 0, 0)
            d.AddParameter("@ClientDivisionKey", u.DBValue(mlClientDivisionKey, 0), 0, 0)
            d.AddParameter("@ClientProductKey", u.DBValue(mlClientProductKey, 0), 0, 0)
            d.AddParameter("@CampaignKey", u.DBValue(mlCampaignKey, 0), 0, 0)
            d.AddParameter("@MediaMarketKey", u.DBValue(mlMarketKey, 0), 0, 0)
            d.AddParameter("@PurchaseOrderNumber", u.DBValue(msPurchaseOrderNumber), 0, 0)
            d.AddParameter("@TaskID", u.DBValue(msTaskID), 0, 0)
            d.AddParameter("@GLCompanyKey", mlGLCompanyKey, 0, 0)
            ' Unlike GetList, the office goes through u.DBValue with 0 here.
            d.AddParameter("@OfficeKey", u.DBValue(mlOfficeKey, 0), 0, 0)
            d.AddParameter("@ParentClientKey", u.DBValue(mlParentClientKey, 0), 0, 0)
            d.AddParameter("@OpenOrdersOnlyOnInvoices", miOpenOrdersOnlyOnInvoices, 0, 0)
            d.AddParameter("@OpenOrdersOnly", miOpenOrdersOnly, 0, 0)
            d.ExecNonQuery("spMassBillingBillMediaSummary")

            ' A failed entry adds an error, but the loop goes on with the rest, so some groups can
            ' be queued while others are not.
            If d.ReturnValue < 0 Then
                u.ErrorAdd("An invoice could not be created, error: " & d.ReturnValue)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Each comma-separated entry is Entity|EntityKey. Both parts are sent as strings through
    ''' u.DBValue with the open-orders flags, one procedure call per entry. Every entry must have
    ''' both parts.
    ''' </summary>
    Private Sub BillDetail(sKeyVals As String)
        Dim sAdd() As String = Split(sKeyVals, ",")
        Dim sVals() As String
        Dim i As Long


        'Create Invoice
        For i = 0 To sAdd.Length - 1
            sVals = Split(sAdd(i), "|")
            d.CommandTimeOut = 1200
            d.RemoveParameters(False)
            d.AddParameter("@UserKey", s.UserKey, 0, 0)
            d.AddParameter("@Entity", u.DBValue(sVals(0)), 0, 0)
            d.AddParameter("@EntityKey", u.DBValue(sVals(1)), 0, 0)
            d.AddParameter("@OpenOrdersOnlyOnInvoices", miOpenOrdersOnlyOnInvoices, 0, 0)
            d.AddParameter("@OpenOrdersOnly", miOpenOrdersOnly, 0, 0)
            d.ExecNonQuery("spMassBillingBillMediaDetail")

            ' As in BillSummary, a failure is recorded and the loop goes on with the remaining
            ' entries.
            If d.ReturnValue < 0 Then
                u.ErrorAdd("An invoice could not be created, error: " & d.ReturnValue)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Lists active divisions for the current client and selects mlClientDivisionKey. With no
    ''' client, the key sent is the "0" string held in mlClientKey.
    ''' </summary>
    Protected Function ClientDivisionDD() As String
        d.RemoveParameters(False)
        d.AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)
        d.AddParameter("@ClientDivisionKey", mlClientDivisionKey, 0, 0)
        Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientDivisionGetActiveList"), "DivisionName", "ClientDivisionKey", ""), CStr(mlClientDivisionKey))
    End Function

    ''' <summary>
    ''' With no division chosen it lists all of the client's products. Otherwise it uses the
    ''' division-filtered list. Either way mlClientProductKey is selected.
    ''' </summary>
    Protected Function ClientProductDD() As String
        d.RemoveParameters(False)
        d.AddParameter("@ClientKey", SqlDbType.Int, mlClientKey)
        If mlClientDivisionKey = 0 Then
            Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientProductGetList"), "ProductName", "ClientProductKey", ""), CStr(mlClientProductKey))
        Else
            d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(mlClientDivisionKey, 0))
            Return u.DDSetSelected(u.DDBuildDropDown(d.ExecuteDataView("sptClientProductGetDivisonList"), "ProductName", "ClientProductKey", ""), CStr(mlClientProductKey))
        End If

    End Function


    ''' <summary>
    ''' Only 1 means Summary in GetList and BillAll; 2, or anything else, means Detail.
    ''' </summary>
    Protected Function SelectionFormatDD() As String
        Dim sOptions As String = "<option value='1'>Summary</option>"
        sOptions = sOptions & "<option value='2'>Detail</option>"

        Return u.DDSetSelected(sOptions, CStr(miSelectionFormat))
    End Function
    ''' <summary>
    ''' The rollup options depend on the invoice-by choice. Estimate is left out when invoicing by
    ''' Estimate (0), Project is left out when invoicing by Project (1), and Client (3) is offered
    ''' only for Client Parent (3). miRollup is selected.
    ''' </summary>
    Protected Function ARLineFormatDD() As String
        Dim sOptions As String

        Select Case miInvoiceBy
            Case 0
                sOptions = "<option value='0'>Invoice</option>"
                sOptions = sOptions & "<option value='2'>Project</option>"
                sOptions = sOptions & "<option value='4'>Billing Item</option>"
                sOptions = sOptions & "<option value='5'>Billing Item and Item</option>"
            Case 1
                sOptions = "<option value='0'>Invoice</option>"
                sOptions = sOptions & "<option value='1'>Estimate</option>"
                sOptions = sOptions & "<option value='4'>Billing Item</option>"
                sOptions = sOptions & "<option value='5'>Billing Item and Item</option>"
            Case 2
                sOptions = "<option value='0'>Invoice</option>"
                sOptions = sOptions & "<option value='1'>Estimate</option>"
                sOptions = sOptions & "<option value='2'>Project</option>"
                sOptions = sOptions & "<option value='4'>Billing Item</option>"
                sOptions = sOptions & "<option value='5'>Billing Item and Item</option>"
            Case 3
                sOptions = "<option value='0'>Invoice</option>"
                sOptions = sOptions & "<option value='1'>Estimate</option>"
                sOptions = sOptions & "<option value='2'>Project</option>"
                sOptions = sOptions & "<option value='3'>Client</option>"
                sOptions = sOptions & "<option value='4'>Billing Item</option>"
                sOptions = sOptions & "<option value='5'>Billing Item and Item</option>"
        End Select

        Return u.DDSetSelected(sOptions, CStr(miRollup))
    End Function

    ''' <summary>
    ''' These values are the ones BillAll translates before calling spMassBillingBillMedia.
    ''' </summary>
    Protected Function InvoiceByDD() As String
        Dim sOptions As String
        sOptions = "<option value='0'>Estimate</option>"
        sOptions = sOptions & "<option value='1'>Project</option>"
        sOptions = sOptions & "<option value='2'>Client</option>"
        sOptions = sOptions & "<option value='3'>Client Parent</option>"

        Return u.DDSetSelected(sOptions, CStr(miInvoiceBy))
    End Function

    Protected Function InvoiceDateOptDD() As String
        Dim sOptions As String
        sOptions = "<option value='0'>Invoice Date</option>"
        sOptions = sOptions & "<option value='1'>Posting Date</option>"
        sOptions = sOptions & "<option value='2'>Related Order Date</option>"

        Return u.DDSetSelected(sOptions, CStr(miUseInvoicePostingDate))
    End Function

    ''' <summary>
    ''' Puts an All option with value -1 ahead of the office list and selects it when mlOfficeKey is
    ''' -1.
    ''' </summary>
    Protected Function OfficeDD() As String
        Dim sOptions As String = f.GetOfficeDD(s, 1, "No Offices", mlOfficeKey)

        If mlOfficeKey = -1 Then
            sOptions = "<option value='-1' Selected>All</option>" & sOptions
        Else
            sOptions = "<option value='-1'>All</option>" & sOptions
        End If

        Return sOptions
    End Function

    Protected Function GLCompanyDD() As String
        Return f.GetGLCompanyDD(s, 1, "No Companies", mlGLCompanyKey, True)
    End Function

    ''' <summary>
    ''' Turns a procedure return code into a suffix for an error message. Codes not listed,
    ''' including positive ones, give an empty string.
    ''' </summary>
    Protected Function GetErrorMessage(iErrNumber As Short) As String
        Dim sMsg As String = ""
        Select Case iErrNumber
            Case -101
                sMsg = ", some transactions are on a billing worksheet"
            Case -25
                sMsg = ", no client was found on the project"
            Case -100
                sMsg = ", some transactions have been billed"
            Case -1000
                sMsg = ", a company is required on the project "
            Case -1001
                sMsg = ", an office is required on the project"
            Case -5
                sMsg = ", the invoice record itself could not be created"
        End Select
        Return sMsg
    End Function

    ''' <summary>
    ''' Removes single and double quotes from the localized client label before putting it in the
    ''' option text. Every value here is one that IsGroupByField accepts.
    ''' </summary>
    Protected Function GroupByDD() As String
        Dim sOptions As String = s.LangS("Client")
        sOptions = u.Replace(sOptions, "'", "")
        sOptions = u.Replace(sOptions, Chr(34), "")
        sOptions = "<option value='CompanyName'>" & sOptions & " Name</option><option value='StationName'>Station Name</option><option value='EstimateName'>Estimate Name</option><option value='ProjectName'>Project Name</option><option value='TransactionMonth'>Month</option><option value='TransactionType'>Order Type</option>"

        Return u.DDSetSelected(sOptions, msGroupBy)
    End Function

    ''' <summary>
    ''' Same as GroupByDD plus a No Grouping option with an empty value, which GetList treats as no
    ''' second level.
    ''' </summary>
    Protected Function GroupBy2DD() As String
        Dim sOptions As String = s.LangS("Client")
        sOptions = u.Replace(sOptions, "'", "")
        sOptions = u.Replace(sOptions, Chr(34), "")
        sOptions = "<option value=''>No Grouping</option><option value='CompanyName'>" & sOptions & " Name</option><option value='StationName'>Station Name</option><option value='EstimateName'>Estimate Name</option><option value='ProjectName'>Project Name</option><option value='TransactionMonth'>Month</option><option value='TransactionType'>Order Type</option>"

        Return u.DDSetSelected(sOptions, msGroupBy2)
    End Function

End Class
End Namespace
