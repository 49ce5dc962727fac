' Handles retainer billing requests from a Fluorine remoting client. Each request handler first
' calls initRequest, then checks a right or access to the record, reads its inputs from parms,
' runs stored procedures or SQL through db, and returns what it found in data or in named tables
' through setResponse. On a screen's first load (loaded() false) a handler also calls packageSetup
' with the rights and preferences that screen needs. Every query shares the one db helper, so most
' calls begin with RemoveParameters, and a few steps keep parameters or the open connection from
' one call to the next. Imports use the IValidation pair: prepImport turns field text into keys,
' then validateData enforces the required columns.
Imports System.Data.SqlClient
Imports System.Linq
Imports System.Web
Imports com.TheSilentGroup
Imports WJAPP.Modules.Projects
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Billing
    ''' <summary>
    ''' Implements IValidation so the import code can call prepImport and validateData on the same
    ''' Validation object, which both receive ByRef.
    ''' </summary>
    Public Class Retainer
        Inherits RemoteObjectHandler
        Implements IValidation
        ''' <summary>
        ''' Returns u under the name o, which every method below uses for value defaults,
        ''' conversions and table helpers.
        ''' </summary>
        Private ReadOnly Property o As Utilities
            Get
                Return u
            End Get
        End Property
        ''' <summary>
        ''' Builds the retainer dashboard. Search results, favorites and recents can all come back
        ''' in one response, each filled by its own sptRetainerDash call through searchRetainers and
        ''' added as a separate named table.
        ''' </summary>
        Function loadDash(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim criteriaOptions As Fluorine.ASObject
            Dim searchText As String
            Dim getFavorites As Integer
            Dim getRecents As Integer

            ' Only the view right gates the dashboard; billingretainers and adminCreateProject are
            ' loaded into the package below but are not checked here.
            If Not hasRight("billingviewretainers") Then Return setResponseAccessDenied()

            ' Package setup runs only on the first load, so later calls from the same screen
            ' return just the requested tables.
            If Not loaded() Then
                Dim modules As String = ""
                Dim rights As String = "billingviewretainers,billingretainers,adminCreateProject"
                Dim pref As String = "RestrictToGLCompany,LayoutFromGLCompany"
                Dim events As String = ""

                packageSetup(data, modules, rights, pref, events)
            End If

            'apply search criteria
            criteriaOptions = parms("criteriaOptions")
            ' criteriaOptions must be present in parms. The two flags are read with fallback 0 and
            ' only the value 1 triggers a query, so getFavorites 2 returns no favorites table.
            searchText = o.OverrideBlank(criteriaOptions("searchText"))
            getFavorites = o.OverrideBlank(criteriaOptions("getFavorites"), 0, "")
            getRecents = o.OverrideBlank(criteriaOptions("getRecents"), 0, "")

            'Get Search Results
            If searchText.Length > 0 Then
                ' dt is overwritten by each search, so each result is handed to addTable right
                ' after it is fetched and before the next search replaces it.
                dt = searchRetainers(searchText)
                addTable(dt, "searchResults")
            End If

            'Favorites
            If getFavorites = 1 Then
                ' Passes the flag value, which is 1 here, as @IsFavorite with an empty search
                ' string.
                dt = searchRetainers("", getFavorites)
                addTable(dt, "favorites")
            End If

            'Recents
            If getRecents = 1 Then
                Dim dv As DataView

                ' Recents come from the same procedure with @IsRecent set. They are then sorted
                ' here by RecentSort descending, and ToTable builds a new table in that order
                ' because setting the view's sort alone leaves dt's rows as they were.
                dt = searchRetainers("", 0, getRecents)

                dv = dt.DefaultView
                dv.Sort = "RecentSort DESC"
                dt = dv.ToTable
                addTable(dt, "recents")

            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Runs sptRetainerDash for the current company and user. The search text goes through
        ''' DBValue and both flags default to 0, so one procedure serves search, favorites and
        ''' recents depending on which argument the caller sets. The result is also left in dt.
        ''' </summary>
        Private Function searchRetainers(SearchText As String, Optional IsFavorite As Integer = 0, Optional IsRecent As Integer = 0) As DataTable
            With db
                .RemoveParameters()
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@Search", o.DBValue(SearchText))
                .AddParameter("@UserKey", o.DBValue(userKey, 0))
                .AddParameter("@IsFavorite", o.DBValue(IsFavorite, 0))
                .AddParameter("@IsRecent", o.DBValue(IsRecent, 0))
                dt = .ExecuteDataTable("sptRetainerDash")
                Return dt

            End With
        End Function


        ''' <summary>
        ''' Prepares an empty new-retainer form: the Retainer custom field set is looked up for the
        ''' company and its fields are loaded with record key 0, since nothing has been saved yet.
        ''' </summary>
        Public Function loadNewRetainer(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not (initRequest(request)) Then Return response

            If Not hasRight("billingretainers") Then Return setResponseAccessDenied()

            Dim customFieldKey As Long
            Dim cf As CFManager

            ' The preference list covers the GL company, class, office, department, currency,
            ' default sales account, layout and tax settings the new-retainer form reads.
            If Not loaded() Then
                Dim mods As String = ""
                Dim rights As String = "billingviewretainers,billingretainers"
                Dim pref As String = "RestrictToGLCompany,RequireGLCompany,UseGLCompany,LayoutFromGLCompany,RequireClasses,UseClass,RequireOffice,UseOffice,MultiCurrency,DefaultSalesAccountKey,DefaultSalesAccountNumber,DefaultSalesAccountName,EnableInvoiceEstimateLayouts,RequireDepartment,UseDepartment,AvalaraEnabled"
                Dim events As String = ""
                packageSetup(data, mods, rights, pref, events)
            End If

            cf = New CFManager
            customFieldKey = cf.getFieldSetKey("Retainer", companyKey)
            data.Add("CF", cf.loadCF(customFieldKey, 0, True, userKey))

            Return setResponse()
        End Function
        ''' <summary>
        ''' Loads one retainer for editing. It gathers the retainer with its period snapshot, the
        ''' derived profit figures, its custom fields, counts of linked projects and invoices, the
        ''' service and item tables with counts of selected rows, and its attachments.
        ''' </summary>
        Function getRetainer(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            Dim customFieldKey As Long
            Dim startDate As String
            Dim endDate As String
            Dim retainerKey As Long
            Dim retainer As Fluorine.ASObject
            Dim cf As CFManager
            Dim services As DataTable
            Dim items As DataTable

            If Not initRequest(request) Then Return response
            retainerKey = o.OverrideBlank(parms("retainerKey"), 0)
            ' Access is checked against the specific retainer key read above; when the key is
            ' missing it falls back to 0.
            If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()

            If Not loaded() Then
                Dim modules As String = ""
                Dim rights As String = "billingviewretainers,billingretainers,prjnotes,prjEditOthersDiary,prjnotesedit,prjEditTeam,adminCreateProject,useActivities"
                Dim pref As String = "RestrictToGLCompany,RequireClasses,UseClass,RequireOffice,UseOffice,MultiCurrency,FirstMonth,RequireGLCompany,UseGLCompany,LayoutFromGLCompany,EnableInvoiceEstimateLayouts,UseDepartment,AvalaraEnabled"
                Dim events As String = ""
                packageSetup(data, modules, rights, pref, events)

            End If

            ' WebDAV setup runs on the first load and again whenever the client sends loadWebDav
            ' 1.
            If o.OverrideBlank(parms("loadWebDav"), 0) = 1 Or loaded() = False Then
                WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
            End If

            ' Missing date bounds fall back to a very wide range, so the snapshot covers the
            ' retainer's whole history unless the client narrows it.
            startDate = o.OverrideBlank(parms("startDate"), "1/1/1900")
            endDate = o.OverrideBlank(parms("endDate"), "1/1/2079")

            With db

                .RemoveParameters()
                .AddParameter("@RetainerKey", retainerKey)
                ' sptRetainerGet returns a single row, which becomes the base retainer object that
                ' the snapshot and calculations build on.
                retainer = o.getASObjectFromDataRow(.ExecuteDataRow("sptRetainerGet"))

                ' RemoveParameters is not called here, so @RetainerKey from the previous call
                ' stays in the collection and sptRetainerSnapshot receives it along with the two
                ' date bounds. Clearing the parameters first would drop the key.
                .AddParameter("ParmStartDate", startDate)
                .AddParameter("ParmEndDate", endDate)

                ' The snapshot row is merged with the retainer object, and the calculations below
                ' read its billed, labor, expense and extra amounts from retainer.
                o.mergeASObjects(o.getASObjectFromDataRow(.ExecuteDataRow("sptRetainerSnapshot")), retainer)
            End With

            ' Each figure falls back to 0 when blank. Example: billed 5000, labor gross 3000 and
            ' expense gross 500 give a variance of 1500.
            retainer("VarianceFromRetainer") = o.OverrideBlank(retainer("AmountBilledRetainer"), 0, "") - o.OverrideBlank(retainer("LaborGross"), 0, "") - o.OverrideBlank(retainer("ExpenseGross"), 0, "")
            ' Uses the same billed amount less net costs: 5000 billed, 400 net expense and 2500
            ' net labor give a retainer profit of 2100.
            retainer("RetainerProfit") = o.OverrideBlank(retainer("AmountBilledRetainer"), 0, "") - o.OverrideBlank(retainer("ExpenseNet"), 0, "") - o.OverrideBlank(retainer("LaborNet"), 0, "")
            ' Reads the RetainerProfit set just above; with ProfitFromExtra 300, the example's
            ' total profit becomes 2400.
            retainer("TotalProfit") = o.OverrideBlank(retainer("RetainerProfit"), 0, "") + o.OverrideBlank(retainer("ProfitFromExtra"), 0, "")
            ' Rewritten with fallback 0 so the client receives a number even when the snapshot has
            ' no value.
            retainer("RemainingPeriods") = o.OverrideBlank(retainer("RemainingPeriods"), 0, "")

            cf = New CFManager
            customFieldKey = cf.getFieldSetKey("Retainer", companyKey)
            ' Custom field values are loaded through the retainer's own CustomFieldKey, using 0
            ' when that column is null.
            retainer("CF") = cf.loadCF(customFieldKey, o.OverrideNull(retainer("CustomFieldKey"), 0), False, 0, userKey)

            data.Add("retainer", retainer)

            ' get favorite status
            data.Add("isFavorite", f.IsFavorite("billing.retainers", retainer("RetainerKey"), userKey))


            ' The counts reuse the private list queries, so these numbers match what getProjects
            ' and getInvoices return for the same key.
            data.Add("projectCount", getProjects(retainerKey).Rows.Count)
            data.Add("invoiceCount", getInvoices(retainerKey).Rows.Count)

            ' The service and item tables are fetched unfiltered, and the counts below keep only
            ' rows with selected = 1. For example, 8 services with 3 selected send all 8 rows but
            ' give serviceCount 3.
            services = getServices(retainerKey)
            items = getItems(retainerKey)
            addTable(services, "services")
            addTable(items, "items")
            data.Add("serviceCount", services.Select("selected = 1").Length)
            data.Add("itemCount", items.Select("selected = 1").Length)

            f.logAppHistory(companyKey, userKey, "Retainers", "billing.retainers.edit", retainerKey, retainer("Title"), "", "i-avatar", False, "")

            'get attachments
            If retainerKey > 0 Then
                ' Attachments are only fetched for a saved retainer; a key of 0 skips this query.
                db.RemoveParameters()
                db.AddParameter("@AssociatedEntity", "tRetainer")
                db.AddParameter("@EntityKey", retainerKey)
                data.Add("attachments", db.ExecuteDataTable("sptAttachmentGetEntityList"))
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Lists a client's retainers from vListing_Retainer, filtered by company, client and
        ''' active state, with every value passed as a parameter.
        ''' </summary>
        Public Function getRetainers(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            Dim clientKey As Long
            Dim sql As String
            Dim active As String
            Dim dt As DataTable

            If Not initRequest(request) Then Return response
            ' Called with key 0 and both retainer rights, since no single record is being opened.
            If Not checkAccess("tRetainer", 0, "billingviewretainers,billingretainers") Then Return setResponseAccessDenied()

            ' The listing compares Active with the text Yes or No, so the numeric parameter is
            ' mapped here. Any value other than 1, including a missing one, lists inactive
            ' retainers.
            If o.OverrideBlank(parms("Active"), 0) = 1 Then
                active = "Yes"
            Else
                active = "No"
            End If

            clientKey = o.OverrideBlank(parms("ClientKey"), 0)

            sql = "SELECT * FROM vListing_Retainer (nolock) " &
                "WHERE CompanyKey = @CompanyKey " &
                "AND ClientKey = @ClientKey " &
                "AND Active = @Active"

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@ClientKey", clientKey)
            db.AddParameter("@Active", active)
            dt = db.ExecuteDataTable(CommandType.Text, sql)
            ' Spaces are stripped from column names, so a column named Next Billing Date becomes
            ' NextBillingDate. This must happen before TableToLocalTime, which names the date
            ' columns without spaces.
            For Each c As DataColumn In dt.Columns
                c.ColumnName = c.ColumnName.Replace(" ", "")
            Next

            o.TableToLocalTime(dt, "StartDate,NextBillingDate,LastBillingDate,LastInvoiced", 0, userKey)

            addTable(dt, "retainers")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns either the number of projects linked to the retainer or the full list, using the
        ''' private overload in both cases.
        ''' </summary>
        Public Function getProjects(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim retainerKey As Long = o.OverrideBlank(parms("retainerKey"), 0)
            If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()

            ' countOnly falls back to False, so a request without it gets the table named
            ' projects.
            Dim countOnly As Boolean = o.OverrideBlank(parms("countOnly"), False)
            If countOnly Then
                data.Add("projectCount", getProjects(retainerKey).Rows.Count)
            Else
                addTable(getProjects(retainerKey), "projects")
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Runs sptRetainerGetProjectList for one retainer, returns the table and also leaves it in
        ''' dt.
        ''' </summary>
        Private Function getProjects(ByVal retainerKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@RetainerKey", retainerKey)
            dt = db.ExecuteDataTable("sptRetainerGetProjectList")
            Return dt
        End Function
        ''' <summary>
        ''' Returns either the invoice count or the invoice list for one retainer, in the same way
        ''' as getProjects.
        ''' </summary>
        Public Function getInvoices(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim retainerKey As Long = o.OverrideBlank(parms("retainerKey"), 0)
            If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()

            Dim countOnly As Boolean = o.OverrideBlank(parms("countOnly"), False)
            If countOnly Then
                data.Add("invoiceCount", getInvoices(retainerKey).Rows.Count)
            Else
                addTable(getInvoices(retainerKey), "invoices")
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Follows the same pattern as the project list, using sptRetainerGetInvoiceList.
        ''' </summary>
        Private Function getInvoices(ByVal retainerKey As Long) As DataTable
            db.RemoveParameters()
            db.AddParameter("@RetainerKey", retainerKey)
            dt = db.ExecuteDataTable("sptRetainerGetInvoiceList")
            Return dt
        End Function
        ''' <summary>
        ''' Returns a retainer's services, optionally filtered by their selected flag, or only a
        ''' count of them.
        ''' </summary>
        Public Function getServices(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim retainerKey As Long = o.OverrideBlank(parms("retainerKey"), 0)
            If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()

            ' selected is a TriState: UseDefault returns every service, True only selected ones
            ' and False only unselected ones. A missing parameter falls back to UseDefault.
            Dim selected As TriState = o.OverrideBlank(parms("selected"), TriState.UseDefault)
            Dim countOnly As Boolean = o.OverrideBlank(parms("countOnly"), False)
            If countOnly Then
                ' The count ignores the selected parameter and always counts selected services.
                data.Add("serviceCount", getServices(retainerKey, TriState.True).Rows.Count)
            Else
                addTable(getServices(retainerKey, selected), "services")
            End If

            Return setResponse()
        End Function
        Private Function getServices(retainerKey As Long, Optional selected As TriState = TriState.UseDefault) As DataTable
            Dim dv As DataView

            With db
                .RemoveParameters()
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@RetainerKey", retainerKey)
                .AddParameter("@Entity", "tService")
                dv = .ExecuteDataView("sptRetainerItemsGetListDORLEMEX")

                ' UseDefault matches neither case and leaves RowFilter empty, so every row is
                ' kept.
                Select Case selected
                    Case TriState.True
                        dv.RowFilter = "selected = 1"
                    Case TriState.False
                        dv.RowFilter = "selected = 0"
                End Select

                Return dv.ToTable()
            End With
        End Function
        ''' <summary>
        ''' Mirrors getServices for items; only the count key, the table name and the entity passed
        ''' to the procedure differ.
        ''' </summary>
        Public Function getItems(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim retainerKey As Long = o.OverrideBlank(parms("retainerKey"), 0)
            If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()

            Dim selected As TriState = o.OverrideBlank(parms("selected"), TriState.UseDefault)
            Dim countOnly As Boolean = o.OverrideBlank(parms("countOnly"), False)
            If countOnly Then
                data.Add("itemCount", getItems(retainerKey, TriState.True).Rows.Count)
            Else
                addTable(getItems(retainerKey, selected), "items")
            End If

            Return setResponse()
        End Function
        Private Function getItems(retainerKey As Long, Optional selected As TriState = TriState.UseDefault) As DataTable
            Dim dv As DataView

            With db
                .RemoveParameters()
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@RetainerKey", retainerKey)
                .AddParameter("@Entity", "tItem")
                dv = .ExecuteDataView("sptRetainerItemsGetListDORLEMEX")

                Select Case selected
                    Case TriState.True
                        dv.RowFilter = "selected = 1"
                    Case TriState.False
                        dv.RowFilter = "selected = 0"
                End Select

                Return dv.ToTable()
            End With
        End Function
        ''' <summary>
        ''' Builds one picklist of all the company's items and services. Each row is tagged with an
        ''' Entity name and EntityKey, the same pair that updateMultiple later reads from
        ''' itemsservices.
        ''' </summary>
        Function loadItemsServices(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim sql As String = ""
            Dim dt As DataTable

            sql = "select 'tItem' as Entity, ItemKey as EntityKey " & vbCrLf
            ' Item type 3 is labelled as an expense: an item named Travel with type 3 shows as
            ' Expense - Travel, and with any other type as Item - Travel. The label is cast to 250
            ' characters.
            sql &= ",CASE tItem.ItemType " & vbCrLf
            sql &= "    WHEN 3 THEN CAST('Expense - ' + tItem.ItemName AS VARCHAR(250)) " & vbCrLf
            sql &= "    ELSE CAST('Item - ' + tItem.ItemName AS VARCHAR(250)) " & vbCrLf
            sql &= "END AS EntityName " & vbCrLf
            sql &= ", Active " & vbCrLf
            sql &= " from tItem (nolock) where CompanyKey = " & companyKey & " " & vbCrLf
            ' union all keeps both halves without removing duplicate rows, so both selects must
            ' return the same four columns in the same order.
            sql &= " union all " & vbCrLf
            ' Service names join the code and the description, so code DES with description Design
            ' gives DES - Design.
            sql &= "Select 'tService' as Entity, ServiceKey as EntityKey, ServiceCode + ' - ' + Description as EntityName, Active " & vbCrLf
            sql &= " from tService (nolock) where CompanyKey = " & companyKey & " "

            db.RemoveParameters()
            dt = db.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "itemsservices")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns a client's billing defaults: sales account, currency, invoice template, layout
        ''' and office, each with its display fields.
        ''' </summary>
        Public Function getClientInfo(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            Dim clientKey As Long
            Dim sql As String

            If Not initRequest(request) Then Return response
            clientKey = o.OverrideBlank(parms("clientKey"), 0)
            If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

            sql = "select c.DefaultSalesAccountKey, gla.AccountNumber as DefaultSalesAccountNumber, gla.AccountName  as DefaultSalesAccountName " & vbCrLf
            sql &= ", c.CurrencyID, cur.Description as CurrencyDescription,c.InvoiceTemplateKey,TemplateName,c.LayoutKey,LayoutName " & vbCrLf
            sql &= ", c.OfficeKey, o.OfficeName, o.OfficeID " & vbCrLf
            sql &= " from tCompany c (nolock) " & vbCrLf
            ' Left joins keep the client row even when no account, template, layout, currency or
            ' office is set; the matching name columns then come back null.
            sql &= " left outer join tGLAccount gla (nolock) on c.DefaultSalesAccountKey = gla.GLAccountKey " & vbCrLf
            sql &= " left outer join tInvoiceTemplate it (nolock) on c.InvoiceTemplateKey = it.InvoiceTemplateKey " & vbCrLf
            sql &= " left outer join tLayout lo (nolock) on c.LayoutKey = lo.LayoutKey " & vbCrLf
            sql &= " left outer join tCurrency cur (nolock) on c.CurrencyID = cur.CurrencyID " & vbCrLf
            sql &= " left outer join tOffice o (nolock) on c.OfficeKey = o.OfficeKey " & vbCrLf
            sql &= " where c.CompanyKey = " & clientKey

            ' ExecuteASObject turns the result into a single object, stored under ClientInfo.
            data("ClientInfo") = db.ExecuteASObject(CommandType.Text, sql)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns the invoice template and layout set on a GL company, with their names, for the
        ''' GLCompanyKey given in parms; a missing key falls back to 0.
        ''' </summary>
        Public Function getGLCompanyInfo(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            Dim GLCompanyKey As Long
            Dim sql As String

            If Not initRequest(request) Then Return response
            GLCompanyKey = o.OverrideBlank(parms("GLCompanyKey"), 0)

            sql = "select glc.InvoiceTemplateKey, it.TemplateName,glc.LayoutKey, lo.LayoutName " & vbCrLf
            sql &= " from tGLCompany glc (nolock) " & vbCrLf
            sql &= " left outer join tInvoiceTemplate it (nolock) on glc.InvoiceTemplateKey = it.InvoiceTemplateKey " & vbCrLf
            sql &= " left outer join tLayout lo (nolock) on glc.LayoutKey = lo.LayoutKey " & vbCrLf
            sql &= " where glc.GLCompanyKey = " & GLCompanyKey

            data("GLCompanyInfo") = db.ExecuteASObject(CommandType.Text, sql)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Reports a retainer's estimate count and estimate key by reading its sptRetainerGet row.
        ''' </summary>
        Public Function getEstimateStatus(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            ' The retainer key is read into a variable named projectKey and is sent as
            ' @RetainerKey.
            Dim projectKey As Long = o.OverrideBlank(parms("RetainerKey"), 0)
            Dim estimateCount As Long = 0
            Dim estimateKey As Long = 0

            ' get estimate status
            With db
                Dim row As DataRow

                .RemoveParameters()
                .AddParameter("@RetainerKey", projectKey)
                row = .ExecuteDataRow(CommandType.StoredProcedure, "sptRetainerGet")

                ' When no row comes back both values stay 0; null columns are also turned into 0.
                If row IsNot Nothing Then
                    estimateCount = o.OverrideNull(row("EstimateCount"), 0)
                    estimateKey = o.OverrideNull(row("EstimateKey"), 0)
                End If

            End With

            data("EstimateCount") = estimateCount
            data("EstimateKey") = estimateKey

            Return setResponse()
        End Function
        ''' <summary>
        ''' Inserts or updates a retainer through sptRetainerUpdate, then saves its custom fields.
        ''' The procedure's return value is either a negative error code or the retainer key.
        ''' </summary>
        Function updateData(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim retainer As Fluorine.ASObject = parms("retainer")
            Dim retainerKey As Long
            Dim customFieldKey As Long

            retainerKey = o.OverrideBlank(retainer("RetainerKey"), 0)
            ' A positive key means an existing retainer and needs access to that record; a key of
            ' 0 means a new retainer and needs the billingretainers right instead.
            If retainerKey > 0 Then
                If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()
            Else
                If Not hasRight("billingretainers") Then Return setResponseAccessDenied()
            End If

            With db
                .RemoveParameters()
                .AddParameter("@RetainerKey", o.OverrideBlank(retainer("RetainerKey"), 0))
                .AddParameter("@UserKey", userKey)
                .AddParameter("@CompanyKey", companyKey)
                .AddParameter("@ClientKey", retainer("ClientKey"))
                .AddParameter("@Title", retainer("Title"))
                .AddParameter("@StartDate", retainer("StartDate"))
                .AddParameter("@Frequency", o.DBValue(o.OverrideBlank(retainer("Frequency"), 0), 0))
                ' The fallback for NumberOfPeriods is 1, not 0, so a retainer saved without a
                ' period count is sent with one period.
                .AddParameter("@NumberOfPeriods", o.OverrideBlank(retainer("NumberOfPeriods"), 1))
                .AddParameter("@AmountPerPeriod", o.OverrideBlank(retainer("AmountPerPeriod"), 0.0, "", 2))
                .AddParameter("@LastBillingDate", o.DBValue(retainer("LastBillingDate")))
                .AddParameter("@IncludeLabor", o.OverrideBlank(retainer("IncludeLabor"), 0, ""))
                .AddParameter("@IncludeExpense", o.OverrideBlank(retainer("IncludeExpense"), 0, ""))
                .AddParameter("@BillExpensesByItem", o.OverrideBlank(retainer("BillExpensesByItem"), 0, ""))
                .AddParameter("@CustomFieldKey", o.DBValue(o.OverrideBlank(retainer("CustomFieldKey"), 0, ""), 0))
                ' LineFormat falls back to 1 when blank.
                .AddParameter("@LineFormat", o.OverrideBlank(retainer("LineFormat"), 1))
                ' When no approver is sent, the current user is passed for InvoiceApprovedBy.
                .AddParameter("@InvoiceApprovedBy", o.OverrideBlank(retainer("InvoiceApprovedBy"), userKey))
                ' Active falls back to 1, so a retainer saved without the field is sent as active.
                .AddParameter("@Active", o.OverrideBlank(retainer("Active"), 1))
                .AddParameter("@InvoiceExpensesSeperate", o.OverrideBlank(retainer("InvoiceExpensesSeperate"), 0))
                .AddParameter("@SalesAccountKey", o.DBValue(o.OverrideBlank(retainer("SalesAccountKey"), 0, ""), 0))
                .AddParameter("@GLCompanyKey", o.DBValue(o.OverrideBlank(retainer("GLCompanyKey"), 0, ""), 0))
                .AddParameter("@OfficeKey", o.DBValue(o.OverrideBlank(retainer("OfficeKey"), 0, ""), 0))
                .AddParameter("@Description", o.DBValue(o.OverrideBlank(retainer("Description"))))
                .AddParameter("@ClassKey", o.DBValue(o.OverrideBlank(retainer("ClassKey"), 0, ""), 0))
                .AddParameter("@ContactKey", o.DBValue(o.OverrideBlank(retainer("ContactKey"), 0, ""), 0))
                .AddParameter("@BillingManagerKey", o.DBValue(o.OverrideBlank(retainer("BillingManagerKey"), 0, ""), 0))
                .AddParameter("@CurrencyID", o.DBValue(o.OverrideBlank(retainer("CurrencyID"))))
                .AddParameter("@CostPerPeriod", o.DBValue(o.OverrideBlank(retainer("CostPerPeriod"), 0.0, "", 2), 0))
                .AddParameter("@InvoiceTemplateKey", o.DBValue(o.OverrideBlank(retainer("InvoiceTemplateKey"), 0, ""), 0))
                .AddParameter("@LayoutKey", o.DBValue(o.OverrideBlank(retainer("LayoutKey"), 0, ""), 0))
                .AddParameter("@DepartmentKey", o.DBValue(o.OverrideBlank(retainer("DepartmentKey"), 0, ""), 0))
                .AddParameter("@AvalaraTaxCodeKey", o.DBValue(o.OverrideBlank(retainer("AvalaraTaxCodeKey"), 0, ""), 0))
                .ExecNonQuery("sptRetainerUpdate")

                ' A negative return value is passed to appendError, and the save stops before any
                ' custom field is touched.
                If .ReturnValue < 0 Then
                    appendError(.ReturnValue)
                    Return setResponse()
                End If

                ' The return value, which is the new or existing key, goes back to the client as
                ' RetainerKey.
                data.Add("RetainerKey", .ReturnValue)

                Try

                    Dim cf As New CFManager

                    ' Custom fields are saved only after they validate. Otherwise cf.errors is
                    ' written into response errors, while the retainer row saved above stays in
                    ' place.
                    If cf.validate(retainer("CF")) Then
                        ' The key passed to cf.save is the procedure's return value.
                        customFieldKey = o.OverrideNull(.ReturnValue, 0)
                        cf.save(retainer("CF"), "Retainer", customFieldKey, userKey)
                    Else
                        response("errors") = cf.errors.ToArray
                    End If


                Catch ex As Exception
                    ' Any exception while validating or saving custom fields is reported as error
                    ' -1; the retainer update itself has already run by then.
                    appendError("-1")
                End Try

            End With

            Return setResponse()
        End Function
        ''' <summary>
        ''' Applies the same changes to many retainers. Keys arrive as a comma-separated string; the
        ''' chosen fields are written in one UPDATE; and when requested, items and services are
        ''' changed through temp tables and sptRetainerItemsMassUpdate.
        ''' </summary>
        Function updateMultiple(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Try
                Dim options As Fluorine.ASObject = parms("options")
                Dim keys As String = parms("keys")
                Dim clients() As String = keys.Split(",")
                Dim updateSetClause As String = ""

                ' Every key is checked before anything is written, so one denied retainer ends the
                ' whole batch before any change is made.
                For Each key In clients
                    If Not checkAccess("tRetainer", key) Then Return setResponseAccessDenied()
                Next

                ' Each enabled option appends one assignment, with a comma before every clause
                ' after the first. For example, changeActive together with changeLayout gives
                ' Active = @Active, LayoutKey = @LayoutKey.
                If options("changeBillingManagerName") Then
                    If updateSetClause.Length > 0 Then updateSetClause &= ", "
                    updateSetClause &= "BillingManagerKey = @BillingManagerKey"
                End If

                If options("changeInvoiceApprovedByName") Then
                    If updateSetClause.Length > 0 Then updateSetClause &= ", "
                    updateSetClause &= "InvoiceApprovedBy = @InvoiceApprovedBy"
                End If

                If options("changeActive") Then
                    If updateSetClause.Length > 0 Then updateSetClause &= ", "
                    updateSetClause &= "Active = @Active"
                End If

                If options("changeSalesAccountName") Then
                    If updateSetClause.Length > 0 Then updateSetClause &= ", "
                    updateSetClause &= "SalesAccountKey = @SalesAccountKey"
                End If

                If options("changeDepartment") Then
                    If updateSetClause.Length > 0 Then updateSetClause &= ", "
                    updateSetClause &= "DepartmentKey = @DepartmentKey"
                End If

                If options("changeTemplate") Then
                    If updateSetClause.Length > 0 Then updateSetClause &= ", "
                    updateSetClause &= "InvoiceTemplateKey = @InvoiceTemplateKey"
                End If

                If options("changeLayout") Then
                    If updateSetClause.Length > 0 Then updateSetClause &= ", "
                    updateSetClause &= "LayoutKey = @LayoutKey"
                End If

                If options("changeAmountPerPeriod") Then
                    If updateSetClause.Length > 0 Then updateSetClause &= ", "
                    updateSetClause &= "AmountPerPeriod = @AmountPerPeriod"
                End If

                ' No UPDATE runs when no field option is set. Parameters are added under the same
                ' conditions as their clauses, so each placeholder in the SET text gets a value
                ' and no unused ones are sent.
                If updateSetClause.Length > 0 Then
                    db.RemoveParameters()
                    If options("changeBillingManagerName") Then db.AddParameter("@BillingManagerKey", o.DBValue(options("BillingManagerKey")))
                    If options("changeInvoiceApprovedByName") Then db.AddParameter("@InvoiceApprovedBy", o.DBValue(options("InvoiceApprovedBy")))
                    If options("changeActive") Then db.AddParameter("@Active", o.DBValue(options("Active")))
                    If options("changeSalesAccountName") Then db.AddParameter("@SalesAccountKey", o.DBValue(options("SalesAccountKey")))
                    If options("changeDepartment") Then db.AddParameter("@DepartmentKey", o.DBValue(options("DepartmentKey")))
                    If options("changeTemplate") Then db.AddParameter("@InvoiceTemplateKey", o.DBValue(options("InvoiceTemplateKey")))
                    If options("changeLayout") Then db.AddParameter("@LayoutKey", o.DBValue(options("LayoutKey")))
                    If options("changeAmountPerPeriod") Then db.AddParameter("@AmountPerPeriod", o.DBValue(options("AmountPerPeriod")))
                    ' Each key goes through CLng before it is joined, so keys 12, 15 become 12,15.
                    ' A key that is not a number throws, and the Catch below reports it.
                    Dim keyList As String = String.Join(",", clients.Select(Function(k) CLng(k).ToString()))
                    db.ExecNonQuery(CommandType.Text, "UPDATE tRetainer SET " & updateSetClause & " " & "WHERE RetainerKey IN (" & keyList & ")", True)
                End If

                ' Item and service changes run only when changeItemsServices is 1, independent of
                ' the field update above.
                If o.OverrideBlank(options("changeItemsServices"), 0) = 1 Then
                    Dim itemsservices As Array = parms("itemsservices")
                    Dim sql As String = ""
                    Dim entity As String
                    Dim entityKey As String

                    ' store selected IDs in temp table and load to simplify procedure calls
                    db.AutoCloseConnection = False
                    db.RemoveParameters()
                    ' The temp tables outlive this single call only because AutoCloseConnection
                    ' was set to False just above. SQL Server drops # tables when the session
                    ' ends, so closing the connection between calls would lose them.
                    sql = "create table #retainers (RetainerKey int null)"
                    db.ExecNonQuery(CommandType.Text, sql, True)
                    sql = "create table #items (Entity varchar(50) null, EntityKey int null)"
                    db.ExecNonQuery(CommandType.Text, sql, True)
                    ' One row is inserted per retainer key, each with its own parameter.
                    For Each key As String In clients
                        sql = "insert #retainers (RetainerKey) values (@RetainerKey)"
                        db.RemoveParameters()
                        db.AddParameter("@RetainerKey", CLng(key))
                        db.ExecNonQuery(CommandType.Text, sql, True)
                    Next
                    ' Each itemsservices entry supplies an Entity and an EntityKey; a blank
                    ' EntityKey makes CLng throw, which the Catch below reports.
                    For Each s As Object In itemsservices
                        entity = o.OverrideBlank(s("Entity"), "")
                        entityKey = o.OverrideBlank(s("EntityKey"), "")
                        sql = "insert #items (Entity, EntityKey) values (@Entity, @EntityKey)"
                        db.RemoveParameters()
                        db.AddParameter("@Entity", entity)
                        db.AddParameter("@EntityKey", CLng(entityKey))
                        db.ExecNonQuery(CommandType.Text, sql, True)
                    Next

                    ' First pass, with @IsService 1. @IsAdd falls back to 1 and @ActiveOnly to 0
                    ' when the options leave them out.
                    With db
                        .RemoveParameters()
                        .AddParameter("@CompanyKey", companyKey)
                        .AddParameter("@IsAdd", o.OverrideBlank(options("AddItemsServices"), 1, ""))
                        .AddParameter("@IsService", 1)
                        .AddParameter("@ActiveOnly", o.OverrideBlank(options("ActiveOnly"), 0, ""))
                        .ExecNonQuery(CommandType.StoredProcedure, "sptRetainerItemsMassUpdate", True)
                    End With

                    For Each s As Object In itemsservices
                        entity = o.OverrideBlank(s("Entity"), "")
                        entityKey = o.OverrideBlank(s("EntityKey"), "")

                        If entity = "tItem" Then
                            sql = "insert #items (Entity, EntityKey) values (@Entity, @EntityKey)"
                            db.RemoveParameters()
                            db.AddParameter("@Entity", entity)
                            db.AddParameter("@EntityKey", CLng(entityKey))
                            db.ExecNonQuery(CommandType.Text, sql, True)
                        End If
                    Next

                    ' Second pass, with @IsService 0 and otherwise the same options as the first
                    ' call.
                    With db
                        .RemoveParameters()
                        .AddParameter("@CompanyKey", companyKey)
                        .AddParameter("@IsAdd", o.OverrideBlank(options("AddItemsServices"), 1, ""))
                        .AddParameter("@IsService", 0)
                        .AddParameter("@ActiveOnly", o.OverrideBlank(options("ActiveOnly"), 0, ""))
                        .ExecNonQuery(CommandType.StoredProcedure, "sptRetainerItemsMassUpdate", True)
                    End With

                    ' Restores automatic connection closing once both procedure calls are done.
                    db.AutoCloseConnection = True

                End If

            Catch ex As Exception
                ' Any exception in the batch, including a non-numeric key, becomes an error
                ' message in the response.
                appendError(ex.Message)
            End Try

            Return setResponse()
        End Function
        ''' <summary>
        ''' Sets up the retainer connections screen. After the access check it loads the package,
        ''' with the connectionsRetainers event, on the first load only, and on every call it
        ''' returns the Retainer field definitions.
        ''' </summary>
        Function initRetainersConnections(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not (initRequest(request)) Then Return response
            If Not (initRequest(request)) Then Return response
            If Not checkAccess("tRetainer", 0, "billingviewretainers,billingretainers", True) Then Return setResponseAccessDenied()

            Dim cf As CFManager
            Dim modules As String
            Dim rights As String
            Dim pref As String
            Dim events As String

            If Not loaded() Then
                modules = ""
                rights = "billingviewretainers,billingretainers,prjnotes,prjEditOthersDiary,prjnotesedit,prjEditTeam,adminCreateProject"
                pref = "RestrictToGLCompany,RequireClasses,UseClass,RequireOffice,UseOffice,MultiCurrency,FirstMonth,RequireGLCompany,UseGLCompany,LayoutFromGLCompany,EnableInvoiceEstimateLayouts,UseDepartment,AvalaraEnabled"
                events = "connectionsRetainers"
                packageSetup(data, modules, rights, pref, events)
            End If

            cf = New CFManager
            ' The field list is added straight to the response's data object.
            response("data").Add("fieldList", cf.loadFieldDefs("Retainer", companyKey))

            Return setResponse()
        End Function
        ''' <summary>
        ''' Adds one or more items or services of a single entity type to a retainer, calling
        ''' sptRetainerItemsInsert once per key; an empty key array makes no calls.
        ''' </summary>
        Function insertRetainerItems(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim retainerKey As Long = o.OverrideBlank(parms("retainerKey"), 0)
            Dim entity As String
            Dim entityKeys As Array
            If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()

            entity = o.OverrideBlank(parms("entity"))
            entityKeys = parms("entityKeys")

            ' The loop variable's Long type converts each array element as it is read.
            For Each entityKey As Long In entityKeys
                With db
                    .RemoveParameters()
                    .AddParameter("@RetainerKey", retainerKey)
                    .AddParameter("@Entity", entity)
                    .AddParameter("@EntityKey", entityKey)
                    .ExecNonQuery("sptRetainerItemsInsert")
                End With
            Next

            Return setResponse()
        End Function
        ''' <summary>
        ''' Calls sptRetainerMarkLaborAsBilled for the retainer with the given PostingDate; a blank
        ''' date still goes through DBValue.
        ''' </summary>
        Function markTimeAsBilled(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim retainerKey As Long = o.OverrideBlank(parms("retainerKey"), 0)
            If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()

            db.RemoveParameters()
            db.AddParameter("@RetainerKey", retainerKey)
            db.AddParameter("@PostingDate", o.DBValue(o.OverrideBlank(parms("PostingDate"))))
            db.ExecNonQuery("sptRetainerMarkLaborAsBilled")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Deletes a retainer through sptRetainerDelete. A negative return value means the delete
        ''' was refused, and an error tied to the retainer's row key is added instead.
        ''' </summary>
        Function deleteData(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim retainerKey As Long = o.OverrideBlank(parms("retainerKey"), 0)
            If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()

            db.RemoveParameters()
            db.AddParameter("@RetainerKey", retainerKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@CompanyKey", companyKey)
            db.ExecNonQuery("sptRetainerDelete")
            ' On failure the method returns response directly rather than going through
            ' setResponse.
            If db.ReturnValue < 0 Then
                appendError("Error deleting this record. This retainer is linked to another process in the system.", "row", retainerKey)
            Else
                Return setResponse()
            End If

            Return response
        End Function
        ''' <summary>
        ''' Removes one or more items or services of a single entity type from a retainer, with one
        ''' sptRetainerItemsDelete call per key.
        ''' </summary>
        Function deleteRetainerItem(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim retainerKey As Long = o.OverrideBlank(parms("retainerKey"), 0)
            Dim entity As String
            Dim entityKeys As Array
            If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()

            entity = o.OverrideBlank(parms("entity"))
            entityKeys = parms("entityKeys")

            For Each entityKey As Long In entityKeys
                With db
                    .RemoveParameters()
                    .AddParameter("@RetainerKey", retainerKey)
                    .AddParameter("@Entity", entity)
                    .AddParameter("@EntityKey", entityKey)
                    .ExecNonQuery("sptRetainerItemsDelete")
                End With
            Next

            Return setResponse()
        End Function
        ''' <summary>
        ''' Creates a project for a retainer through Setup.addNewProject. It fills the project's
        ''' fields from the retainer, then from the client's defaults, and after the project exists
        ''' it inserts one task covering the project dates.
        ''' </summary>
        Function createProject(request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response
            Dim retainer As Fluorine.ASObject = parms("retainer")
            Dim retainerKey As Long = o.OverrideBlank(retainer("RetainerKey"), 0)
            Dim clientKey As Long = o.OverrideBlank(retainer("ClientKey"), 0)
            Dim projName As String = o.OverrideBlank(retainer("Title"), "")
            Dim retainerID As String = o.OverrideBlank(retainer("RetainerID"), "")
            Dim projectStatusKey As Long = o.OverrideBlank(retainer("ProjectStatusKey"), 0)
            Dim frequency As Int32 = o.OverrideBlank(retainer("Frequency"), 0)
            Dim numPeriods As Long = o.OverrideBlank(retainer("NumberOfPeriods"), 0)

            If Not checkAccess("tRetainer", retainerKey) Then Return setResponseAccessDenied()
            'Create Project
            'Change to default project status, not retainer status
            If projectStatusKey = 0 Then
                ' When the retainer gives no status, the first active project status from
                ' sptProjectStatusGetList is used; if that list is empty the key stays 0.
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@ActiveOnly", 1)
                Dim dv As DataView = db.ExecuteDataView(CommandType.StoredProcedure, "sptProjectStatusGetList")
                If db.Populated Then projectStatusKey = o.OverrideNull(dv(0)("ProjectStatusKey"), 0)
            End If

            Dim setup As New Setup
            Dim projectRequest As New RemoteObjectRequest(companyKey, userKey)
            Dim projectResponse As New Fluorine.ASObject
            Dim project As New Fluorine.ASObject
            Dim projectKey As Long
            Dim errorMessage As String

            'check length of project name and truncate
            If Len(projName) > 100 Then
                ' Project names are cut to their first 100 characters, so a 130-character title
                ' keeps only characters 1 to 100.
                projName = projName.Substring(0, 100)
            End If

            'Set task values to the same values as this retainer
            project("NonBillable") = 0
            project("CopyTasksFrom") = 0
            project("TemplateProjectNumber") = ""
            ' The project number is Ret- followed by the retainer ID, so RetainerID R100 gives
            ' Ret-R100.
            project("ProjectNumber") = "Ret-" & o.OverrideBlank(retainer("RetainerID"), "")
            project("ProjectNumberPrefix") = ""
            project("TaskID") = 1
            project("TaskName") = "Labor and Expenses"
            project("ProjectName") = projName
            project("ProjectStatusKey") = projectStatusKey
            project("RetainerKey") = retainerKey
            project("GLCompanyKey") = o.OverrideBlank(retainer("GLCompanyKey"), 0)
            project("CopyEstimate") = 0
            project("CopyFiles") = 0
            project("Retainer") = 1
            ' Retainer, BillingMethod and DoNotPostWIP are fixed values for every project created
            ' here, whatever the retainer holds.
            project("BillingMethod") = 3
            project("DoNotPostWIP") = 1
            project("ClientKey") = clientKey
            project("AccountManager") = o.OverrideBlank(retainer("BillingManagerKey"), 0)
            project("BillingContact") = o.OverrideBlank(retainer("ContactKey"), 0)
            project("BillingManagerKey") = o.OverrideBlank(retainer("BillingManagerKey"), 0)
            project("StartDate") = retainer("StartDate")
            ' CompleteDate is taken from the retainer when present; otherwise it is computed below
            ' from the period count and the frequency.
            project("CompleteDate") = retainer("CompleteDate")

            'Create Complete Date based on number of periods and the frequency selected for the retainer
            If project("CompleteDate") Is Nothing Then
                'Cap at 1000 periods
                If numPeriods >= 1000 Then
                    ' The period count is capped at 1000 before any frequency applies, so 1500
                    ' monthly periods add 1000 months.
                    numPeriods = 1000
                End If
                Select Case frequency
                    ' Frequency 1 adds one month per period, so 12 periods add 12 months to the
                    ' start date.
                    Case 1
                        'Add months to start date equal to number of periods
                        project("CompleteDate") = DateAdd(DateInterval.Month, numPeriods, project("StartDate"))
                    ' Frequency 2 adds three months per period, so 4 periods add 12 months.
                    Case 2
                        'Add months to start date equal to number of periods * 3
                        project("CompleteDate") = DateAdd(DateInterval.Month, (3 * numPeriods), project("StartDate"))
                    ' Frequency 3 adds one year per period and is capped again at 100, so 500
                    ' periods add 100 years.
                    Case 3
                        'Add years to start date equal to number of periods
                        'Cap at 100 periods
                        If numPeriods >= 100 Then
                            numPeriods = 100
                        End If
                        project("CompleteDate") = DateAdd(DateInterval.Year, numPeriods, project("StartDate"))
                End Select
                ' The computed value is passed through its string form to DateValue, which keeps
                ' only the date part.
                project("CompleteDate") = DateValue(project("CompleteDate").ToString)
            End If

            ' Office, class and currency are copied as sent, with no fallbacks; office can still
            ' be filled from the client below.
            project("OfficeKey") = retainer("OfficeKey")
            project("ClassKey") = retainer("ClassKey")
            project("CurrencyID") = retainer("CurrencyID")

            ' The working days are Monday to Friday; Saturday and Sunday are off.
            project("WorkMon") = 1
            project("WorkTue") = 1
            project("WorkWed") = 1
            project("WorkThur") = 1
            project("WorkFri") = 1
            project("WorkSat") = 0
            project("WorkSun") = 0

            project("ScheduleDirection") = 1
            project("SimpleSchedule") = 0
            project("FlightInterval") = 1
            project("ProjectTypeKey") = o.OverrideBlank(retainer("ProjectTypeKey"), 0)
            project("TeamKey") = o.OverrideBlank(retainer("TeamKey"), 0)
            project("AutoIDTask") = 1

            'Add Custom Fields
            Dim cf As New CFManager
            Dim customFieldKey As Long
            Dim customFieldSetKey As Long

            customFieldKey = 0
            ' Custom fields come from the Project field set with record key 0, since the project
            ' does not exist yet.
            customFieldSetKey = cf.getFieldSetKey("Project", companyKey)
            project("CF") = cf.loadCF(customFieldSetKey, customFieldKey, False, userKey)

            'First check client record. Must do here or client record default team, account manager, and billing contact won't show
            'up until after the page save and reload
            If clientKey > 0 Then
                ' Client defaults fill only fields that are still 0, so values taken from the
                ' retainer win. A retainer with a billing manager keeps it, while a missing team
                ' takes the client's DefaultTeamKey.
                Dim dr As DataRow
                dr = f.GetCompanyRow(clientKey)
                If dr IsNot Nothing Then
                    If o.OverrideBlank(project("TeamKey"), 0) = 0 Then project("TeamKey") = o.OverrideBlank(dr("DefaultTeamKey"), 0)
                    If o.OverrideBlank(project("AccountManager"), 0) = 0 Then project("AccountManager") = o.OverrideBlank(dr("AccountManagerKey"), 0)
                    If o.OverrideBlank(project("BillingContact"), 0) = 0 Then project("BillingContact") = o.OverrideBlank(dr("PrimaryContact"), 0)
                    If o.OverrideBlank(project("BillingManagerKey"), 0) = 0 Then project("BillingManagerKey") = o.OverrideBlank(dr("BillingManagerKey"), 0)
                    If o.OverrideBlank(project("OfficeKey"), 0) = 0 Then project("OfficeKey") = o.OverrideBlank(dr("OfficeKey"), 0)
                End If
            End If ' If ClientKey > 0 Then

            ' The project object is sent as the project parameter of a new request built for the
            ' same company and user.
            projectRequest.clearParams()
            projectRequest.addParam("project", project)
            projectResponse = setup.addNewProject(projectRequest)
            ' A missing projectKey in the response falls back to 0.
            projectKey = o.OverrideBlank(projectResponse("projectKey"), 0, "")
            data("projectKey") = projectKey
            errorMessage = getResponseErrorMessage(projectResponse)
            ' Any error text from addNewProject is passed on; the event log entry is written only
            ' when there is no error text.
            If errorMessage.Length > 0 Then
                appendError(errorMessage)
            Else
                f.LogEvent(companyKey, userKey, "retainer", retainerKey, "Created project from retainer", projectKey, "Advanced features enabled: " & "Project created from retainer " & retainerID, retainerID, "", 0)
            End If

            'Add Task Row
            If projectKey > 0 Then
                ' The task is inserted whenever a positive project key came back, whether or not
                ' error text was returned.
                createTask(projectKey, project)
            End If

            Return setResponse()
        End Function
        ''' <summary>
        ''' Inserts one task spanning the project's start and complete dates through sptTaskInsert,
        ''' with its planned duration calculated by ScheduleMgr for the new project.
        ''' </summary>
        Private Sub createTask(projectKey As Long, project As Fluorine.ASObject)
            'Description: Create single task
            'Assumption: Copy Project Settings Template Setup is not doing similar as it may not create a task at all.

            Dim planDurationActDate As Long
            Dim taskConstraint As Short = 1
            Dim constraintDate As DateTime = project("StartDate")
            Dim dayMgr As ScheduleMgr

            dayMgr = New ScheduleMgr
            With dayMgr
                ' The schedule manager loads the project's tasks before calculating the duration
                ' between the start and complete dates.
                .LoadTasksComplete(projectKey, 1)
                planDurationActDate = .moDayMgr.CalcDuration(project("StartDate"), project("CompleteDate"))
            End With

            db.RemoveParameters()
            db.AddParameter("@ProjectKey", SqlDbType.Int, 16, projectKey)
            db.AddParameter("@TaskID", project("TaskID"))
            db.AddParameter("@TaskName", project("TaskName"))
            db.AddParameter("@Description", "")
            ' The task has type 2, constraint 1 and the project start as its constraint date, with
            ' empty baseline and actual dates; the remaining options are fixed values.
            db.AddParameter("@TaskType", SqlDbType.SmallInt, 16, 2)
            db.AddParameter("@SummaryTaskKey", SqlDbType.Int, 16, 0) 'This is set to 0 when task is a parent task, otherwise it is set to Parent Task Key
            db.AddParameter("@HourlyRate", SqlDbType.Money, 16, 0) 'Dont need hourly rate on Summary Task
            db.AddParameterDec("@Markup", 0)
            db.AddParameterDec("@IOCommission", 0)
            db.AddParameterDec("@BCCommission", 0)
            db.AddParameter("@ShowDescOnEst", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@ServiceKey", SqlDbType.Int, 16, DBNull.Value) 'This is set to nothing when task is a parent task
            db.AddParameter("@Taxable", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@Taxable2", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@WorkTypeKey", SqlDbType.Int, 16, DBNull.Value) 'This is set to nothing when task is a parent task
            db.AddParameter("@BaseStart", SqlDbType.SmallDateTime, 16, DBNull.Value) 'This is set to nothing even if value has been selected, as task has not yet been created
            db.AddParameter("@BaseComplete", SqlDbType.SmallDateTime, 16, DBNull.Value) 'This is set to nothing even if value has been selected, as task has not yet been created
            db.AddParameter("@PlanStart", SqlDbType.SmallDateTime, 16, project("StartDate"))
            db.AddParameter("@PlanComplete", SqlDbType.SmallDateTime, 16, project("CompleteDate"))
            ' The calculated duration is sent as a SmallInt.
            db.AddParameter("@PlanDuration", SqlDbType.SmallInt, 16, planDurationActDate)
            db.AddParameter("@ActStart", SqlDbType.SmallDateTime, 16, DBNull.Value)
            db.AddParameter("@ActComplete", SqlDbType.SmallDateTime, 16, DBNull.Value)
            db.AddParameter("@PercComp", SqlDbType.Int, 16, 0) 'Set To 0 SUMMARYTASK Should Default To 0
            db.AddParameter("@TaskConstraint", SqlDbType.SmallInt, 16, taskConstraint)
            db.AddParameter("@Comments", SqlDbType.VarChar, 4000, DBNull.Value)
            db.AddParameter("@ScheduleTask", SqlDbType.TinyInt, 16, 1)
            db.AddParameter("@TrackBudget", SqlDbType.TinyInt, 16, 1)
            db.AddParameter("@HideFromClient", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@AllowAnyone", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@MasterTaskKey", SqlDbType.Int, 16, DBNull.Value)
            db.AddParameter("@ConstraintDate", SqlDbType.SmallDateTime, 16, constraintDate)
            db.AddParameter("@ConstraintDayOfTheWeek", SqlDbType.Int, 16, DBNull.Value)
            db.AddParameter("@WorkAnyDay", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@PercCompSeparate", SqlDbType.TinyInt, 16, 1)
            db.AddParameter("@ProjectOrder", SqlDbType.Int, 16, DBNull.Value)
            db.AddParameter("@DisplayOrder", SqlDbType.Int, 16, DBNull.Value)
            db.AddParameter("@TaskLevel", SqlDbType.Int, 16, DBNull.Value)
            db.AddParameter("@TaskAssignmentTypeKey", SqlDbType.Int, 16, DBNull.Value)
            db.AddParameter("@Priority", SqlDbType.SmallInt, 16, 1)
            db.AddParameter("@ShowOnCalendar", SqlDbType.TinyInt, 16, 0)
            db.AddParameter("@EventStart", SqlDbType.SmallDateTime, 16, DBNull.Value)
            db.AddParameter("@EventEnd", SqlDbType.SmallDateTime, 16, DBNull.Value)
            db.AddParameter("@TimeZoneIndex", SqlDbType.Int, 16, DBNull.Value)
            db.AddParameter("@DueBy", SqlDbType.VarChar, 200, DBNull.Value)
            db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            db.AddIdentity("@oIdentity")
            db.ExecNonQuery("sptTaskInsert")
        End Sub
        Function getConversations(request As Fluorine.ASObject) As Fluorine.ASObject
            If Not (initRequest(request)) Then Return response

            Dim user As DataRow

            Dim entityKey As Long = o.OverrideBlank(parms("EntityKey"), 0)
            Dim entity As String = o.OverrideBlank(parms("Entity"), "tRetainer")
            Dim includeActivities As Integer = o.OverrideBlank(parms("includeActivities"), 0, "")
            user = f.GetUserRow(userKey)

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Entity", entity)
            db.AddParameter("@EntityKey", entityKey)
            db.AddParameter("@StartDate", SqlDbType.SmallDateTime, DBNull.Value)
            db.AddParameter("@EndDate", SqlDbType.SmallDateTime, DBNull.Value)
            db.AddParameter("@VisibleToClient", SqlDbType.TinyInt, 0)
            db.AddParameter("@UserKey", DBNull.Value)
            db.AddParameter("@SubscribedUserKey", userKey)
            db.AddParameter("@ActivityKey", DBNull.Value)
            db.AddParameter("@RootOnly", 1)
            ' max falls back to False before SQLValueB converts it into the value sent as @Max.
            db.AddParameter("@Max", o.SQLValueB(o.OverrideBlank(parms("max"), False, "")))
            db.AddParameter("@ProjectDiary", 0)
            db.AddParameter("@IncludeActivities", includeActivities)

            Dim dt As DataTable = db.ExecuteDataTable("sptActivityGetDiary")
            ' Times are converted using the TimeZone column of the current user's row.
            o.TableToLocalTime(dt, "DateUpdated", user("TimeZone"), 0)

            addTable(dt, "diary")

            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns the five most recent vActionLog rows for a project, newest first, with
        ''' ActionDate converted to the user's time zone.
        ''' </summary>
        Function getFeed(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response

            Dim projectKey As Long = o.OverrideBlank(parms("projectKey"), 0)
            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
            Dim user As DataRow = f.GetUserRow(userKey)
            Dim sql As String = ""

            sql = "Select TOP 5 * "
            ' projectKey is a Long, so its text in the SQL is always a number.
            sql &= " From vActionLog (nolock) Where ProjectKey = " & projectKey.ToString() & " Order By ActionDate DESC"
            db.RemoveParameters()
            Dim dt As DataTable = db.ExecuteDataTable(CommandType.Text, sql)
            o.TableToLocalTime(dt, "ActionDate", user("TimeZone"), 0)

            addTable(dt, "feed")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Runs updateData on the same request, then returns through setResponse.
        ''' </summary>
        Function updateEDI(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If Not initRequest(request) Then Return response

            response = updateData(request)

            Return setResponse()
        End Function
        ''' <summary>
        ''' Resolves one import row's text fields into keys and stores each lookup's result with
        ''' setEntityKey. The row passes only when no row errors were recorded.
        ''' </summary>
        Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            Dim fun As New Functions
            Dim glCompanyKey As Long = 0
            Dim clientKey As Long = 0
            Dim restrict As Boolean = False

            With validation
                ' lookup GL Company
                restrict = o.convertBoolean(.rights.Pref("RestrictToGLCompany"), False)
                If restrict Then
                    glCompanyKey = fun.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
                Else
                    glCompanyKey = fun.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
                End If
                .setEntityKey("GLCompanyKey", glCompanyKey)

                ' lookup client
                If restrict And glCompanyKey > 0 Then
                    ' The restricted client lookup runs only when restriction is on and a GL
                    ' company resolved to a key above 0; otherwise the plain client lookup is
                    ' used.
                    clientKey = fun.ValidClientRestrict(.companyKey, .getFieldValue("ClientKey"), 0, -1, glCompanyKey, .userKey, "transactions")
                Else
                    clientKey = fun.ValidClient(.companyKey, .getFieldValue("ClientKey"))
                End If
                .setEntityKey("ClientKey", clientKey)

                ' lookup other fields
                .setEntityKey("Frequency", fun.validRetainerFrequency(.getFieldValue("Frequency")))
                ' Period count and amount are checked as numbers, with 0 passed as the second
                ' argument.
                .validNumber("NumberOfPeriods", 0)
                .validNumber("AmountPerPeriod", 0)
                .setEntityKey("SalesAccountKey", fun.ValidGLAccount(.companyKey, .getFieldValue("SalesAccountKey"), GLAccountType.All))
                .setEntityKey("InvoiceApprovedBy", fun.validUser(.companyKey, .getFieldValue("InvoiceApprovedBy"), UserType.All))
                ' The billing manager is looked up as a staff user and the contact as a client
                ' user, while the approver may be any user type.
                .setEntityKey("BillingManagerKey", fun.validUser(.companyKey, .getFieldValue("BillingManagerKey"), UserType.Staff, -1))
                .setEntityKey("ContactKey", fun.validUser(.companyKey, .getFieldValue("ContactKey"), UserType.Client, -1))
                .setEntityKey("InvoiceTemplateKey", fun.ValidInvoiceTemplate(.companyKey, .getFieldValue("InvoiceTemplateKey")))
                .setEntityKey("LayoutKey", fun.ValidLayout(.companyKey, .getFieldValue("LayoutKey"), "billing"))
                .setEntityKey("LineFormat", fun.validRetainerLineFormat(.getFieldValue("LineFormat")))
                .setEntityKey("OfficeKey", fun.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))

                ' set flags to 0
                .validBoolean("IncludeExpense", False)
                .validBoolean("InvoiceExpensesSeperate", False)
                .validBoolean("IncludeLabor", False)
                .validBoolean("BillExpensesByItem", False)

                ' The result is true only when none of the lookups or checks above logged a row
                ' error.
                Return Not .rowErrorsExist
            End With
        End Function
        ''' <summary>
        ''' Checks the required import columns: client, start date, period count, sales account and
        ''' title always, and GLCompanyKey only when v.s.RequireGLCompanies is true.
        ''' </summary>
        Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            Dim v As Validation = validation

            v.required("ClientKey")
            v.required("StartDate")
            v.required("NumberOfPeriods")
            v.required("SalesAccountKey")
            v.required("Title")
            If v.s.RequireGLCompanies Then
                v.required("GLCompanyKey")
            End If

            Return Not v.rowErrorsExist
        End Function
    End Class
End Namespace
