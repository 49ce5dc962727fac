' Serves remote requests about the companies that belong to the signed-in owner company. It lists
' and searches companies, and it counts or lists the records linked to one client or vendor. It
' loads and saves a company together with its accounting, card, address and custom-field data. It
' also handles bulk edits, deletion, import validation and address resolution. Each method that
' takes a request ASObject first calls initRequest, which fills the shared parms, data, response,
' db, userKey and companyKey state that the methods then read, and most then check hasRight and
' checkAccess before they query. Results go back in one of two ways: tables are added to data and
' setResponse is returned, or a count-only call returns a bare ASObject holding one count, and
' getAllCompanyCounts merges twelve of these. updateEDI saves the base record through updateData
' first and then uses the company key that call returns for the accounting, card, division,
' product, address and contact saves.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data.SqlClient
Imports WJ.framework.Handlers
Imports System.IO
Namespace WJAPP.Modules.CM
''' <summary>
''' Implementing IValidation lets the import pipeline call prepImport and validateData on this
''' handler. Everything else comes in as remote calls that carry an ASObject request.
''' </summary>
Public Class Company : Inherits RemoteObjectHandler : Implements IValidation
    ''' <summary>
    ''' Switches getList to the API search, which writes searchResults and addresses straight into
    ''' data instead of the three optional listing tables. Only the Boolean constructor sets it, so
    ''' a handler built with New() always takes the listing path.
    ''' </summary>
    Private _forAPI As Boolean = False
    Public Sub New()

    End Sub
#Region "Init Data"
    Public Sub New(forAPI As Boolean)
        _forAPI = forAPI
    End Sub
    ''' <summary>
    ''' Sends the rights and preferences the company module needs, once the user is known to hold
    ''' useCompanies. The first list passed to packageSetup holds right names and the second holds
    ''' preference names.
    ''' </summary>
    Public Function init(ByVal request As ASObject) As ASObject
        ' When initRequest fails, the response it already prepared goes back as is, and no right
        ' check runs.
        If Not initRequest(request, True) Then Return response
        'Verify user has access to module
        If Not hasRight("useCompanies", True) Then Return setResponseAccessDenied()
        ' While loaded("loaded") is True, the rights and preference package is not built again,
        ' and the reply carries only what setResponse adds.
        If Not loaded("loaded") Then
            packageSetup(data, , "viewOtherCompanies,foldersCompanies,useCompanies,addCompanies,deleteCompanies,mergeCompanies,editOtherCompanies,adminsetup_glcompanyaccess", _
                  "UseCompanyFolders,RestrictToGLCompany")
        End If
        Return setResponse()

    End Function
#End Region
#Region "Listing/Search"
    ''' <summary>
    ''' Returns company search results for the listing screen or for the API, depending on _forAPI.
    ''' The criteria may arrive nested under criteriaOptions or flat in parms. A missing
    ''' criteriaOptions falls back to parms itself, so both request shapes are read the same way.
    ''' </summary>
    Public Function getList(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        'Verify user has access to module
        If Not hasRight("useCompanies", True) Then Return setResponseAccessDenied()
        Dim criteriaOptions As ASObject = parms.Item("criteriaOptions")
        If criteriaOptions Is Nothing Then criteriaOptions = parms
        Dim SearchText As String = OverrideBlank(criteriaOptions.Item("searchText"))
        ' Each flag switches on one table. For example, getSearch = 1, getFavorites = 1 and
        ' getRecents = 0 yield the tables searchResults and favorites, and no recents table.
        Dim getSearch As Integer = OverrideBlank(criteriaOptions.Item("getSearch"), 0, "")
        Dim getFavorites As Integer = OverrideBlank(criteriaOptions.Item("getFavorites"), 0, "")
        Dim getRecents As Integer = OverrideBlank(criteriaOptions.Item("getRecents"), 0, "")
        ' The API branch passes the whole parms as options, so dateUpdated, getRecents and
        ' recentCount are read from the top level of the request even when the search criteria
        ' were nested.
        If _forAPI Then
            searchCompaniesAPI(SearchText, userKey, parms)
        Else
            If getSearch = 1 Then addTable(searchCompanies(SearchText, userKey, 0, 0), "searchResults", "")
            ' Favorites and recents pass an empty search text, so the typed search never narrows
            ' them. The last two arguments select the favorite or recent mode of
            ' sptCompanyListingGet.
            If getFavorites = 1 Then addTable(searchCompanies("", userKey, 1, 0), "favorites", "")
            If getRecents = 1 Then addTable(searchCompanies("", userKey, 0, 1), "recents", "")
        End If
        Return setResponse()
    End Function

    Public Function getContactsListing(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim CompanyCompanyKey As Long = companyKey
        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        If Not countOnly Then countOnly = OverrideBlank(parms.Item("countOnly"), False, "")
        Dim isAdmin As Boolean = UserIsAdmin(userKey)
        Dim restrictGLCompany As Boolean = restrictToGLCompany(userKey)

        'Verify user has access to module/row
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

        ' db and its parameter list are shared by every query in the handler. Clearing them first
        ' stops parameters left by an earlier call from being sent to this procedure.
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        ' Search, favorite and recent filters go in as DBNull, so the procedure lists every
        ' contact of @ClientKey that the viewOtherContacts bit allows.
        db.AddParameter("@Search", DBNull.Value)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@ViewOtherContacts", hasRight("viewOtherContacts", True))
        db.AddParameter("@IsFavorite", DBNull.Value)
        db.AddParameter("@IsRecent", DBNull.Value)
        db.AddParameter("@ClientKey", clientKey)
        dt = db.ExecuteDataTable("sptUserContactListing")

        ' The parameters are cleared again after the call, so that the next query on the shared db
        ' starts empty.
        db.RemoveParameters()
        If Not countOnly Then
            addTable(dt, "contacts")
            Return setResponse()
        End If
        ' The count comes from the rows already fetched, so a count-only call still runs the full
        ' listing procedure. The object holds just ContactCount and skips setResponse, so that the
        ' caller can merge it.
        Dim responseObj As New ASObject
        responseObj("ContactCount") = dt.Rows.Count
        Return responseObj
    End Function

    ''' <summary>
    ''' Lists the owner company's contacts that belong to no company (CompanyKey IS NULL). The
    ''' requested companyKey serves only for the row access check and does not filter the contacts.
    ''' </summary>
    Public Function getNoCompanyContactsListing(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim CompanyCompanyKey As Long = companyKey
        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        Dim isAdmin As Boolean = UserIsAdmin(userKey)
        Dim restrictGLCompany As Boolean = restrictToGLCompany(userKey)

        'Verify user has access to module/row
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

        ' The SQL text is built in parts joined by vbCrLf. The And and Order By clauses added
        ' later have no leading space and rely on that line break to stay apart from the text
        ' before them.
        Dim sql As String = String.Empty
        sql = "SELECT UserKey, [Contact Full Name] as Contact_Full_Name, [Contact Phone 1] as Contact_Phone_1, [Contact Email] as Contact_Email, [Is Primary Contact] as Is_Primary_Contact "
        ' A CanEdit column is added only for a non-admin who is restricted to GL companies. It is
        ' 1 when the contact has a tGLCompanyAccess row for entity tUser whose GL company also
        ' appears in the user's tUserGLCompanyAccess. For example, if the user may use GL company
        ' 5 and contact 42 has an access row for GL company 5, contact 42 gets CanEdit 1. Admins
        ' and unrestricted users receive no CanEdit column at all.
        If restrictGLCompany And Not isAdmin Then
            sql &= vbCrLf & " ,CASE When UserKey IN (SELECT glca.EntityKey"
            sql &= vbCrLf & " FROM tUserGLCompanyAccess uglca (nolock) INNER JOIN tGLCompanyAccess glca (nolock) ON uglca.GLCompanyKey = glca.GLCompanyKey AND"
            sql &= vbCrLf & " glca.Entity        = 'tUser'"
            sql &= vbCrLf & " WHERE uglca.UserKey = " & userKey.ToString()
            sql &= vbCrLf & " AND glca.CompanyKey = " & CompanyCompanyKey.ToString() & " ) then 1"
            sql &= vbCrLf & " else 0 end as [CanEdit]"
        End If
        sql &= vbCrLf & "FROM vListing_Contact (nolock) WHERE OwnerCompanyKey = " & CompanyCompanyKey.ToString() & " AND CompanyKey IS NULL"
        ' A non-admin who lacks viewOtherContacts sees only the contacts whose ContactOwnerKey is
        ' their own user key.
        If Not isAdmin And Not hasRight("viewOtherContacts", True) Then
            sql &= vbCrLf & "And ContactOwnerKey = " & userKey.ToString()
        End If
        db.RemoveParameters()
        ' The sort uses the alias Contact_Full_Name, which is defined in the select list. SQL
        ' Server accepts a select alias in ORDER BY.
        sql &= vbCrLf & "Order By [Contact_Full_Name]"
        dt = db.ExecuteDataTable(CommandType.Text, sql)

        addTable(dt, "noCompanyContacts")
        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists or counts the opportunities linked to the requested client through getOpportunities.
    ''' The count is the number of rows returned by sptLeadGetConnections.
    ''' </summary>
    Public Function getOpportunitiesListing(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim isAdmin As Boolean = UserIsAdmin(userKey)
        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)

        'Verify user has access to module/row		
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

        Dim sql As String = ""
        dt = getOpportunities(clientKey, "company")

        db.RemoveParameters()
        If Not countOnly Then
            addTable(dt, "opportunities")
            Return setResponse()
        End If
        Dim responseObj As New ASObject
        responseObj("OpportunityCount") = dt.Rows.Count
        Return responseObj
    End Function

    ''' <summary>
    ''' Fetches the opportunities connected to one record. The entity string tells
    ''' sptLeadGetConnections what kind of record entityKey names, and it defaults to "company". The
    ''' result is also left in the shared dt field.
    ''' </summary>
    Private Function getOpportunities(ByVal entityKey As Long, Optional ByVal entity As String = "company") As DataTable
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@EntityKey", entityKey)
        db.AddParameter("@Entity", entity)

        dt = db.ExecuteDataTable("sptLeadGetConnections")

        Return dt
    End Function

    ''' <summary>
    ''' Lists or counts forms for the requested client that are visible to this user, with
    ''' AccessUserKey matched to the session user. The count path selects only COUNT(FormKey), so
    ''' ExecuteDataRow returns one row and FormCount is read from it.
    ''' </summary>
    Public Function getFormsListing(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim isAdmin As Boolean = UserIsAdmin(userKey)
        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)

        'Verify user has access to module/row
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

        Dim sql As String = ""
        If countOnly Then
            sql = "SELECT COUNT(FormKey) AS FormCount "
        Else
            sql = "SELECT FormKey, [Form Name] as Form_Name, [Form Number] as Form_Number, [Author Name] as Author_Name, [Form Subject] as Form_Subject, [Assigned To] as Assigned_To, [Form Due Date] as Form_Due_Date "
        End If
        sql &= vbCrLf & "FROM vListing_Forms (nolock) WHERE AccessUserKey = " & userKey.ToString() & " AND ClientCompanyKey = " & clientKey.ToString()

        ' Without admin status or the formviewall right, only forms whose AssignedUserKey is the
        ' current user are included, in both the count and the listing.
        If Not isAdmin And Not hasRight("formviewall", True) Then
            sql &= vbCrLf & "And [AssignedUserKey] = " & userKey.ToString()
        End If
        db.RemoveParameters()
        If countOnly Then
            Dim responseObj As New ASObject
            responseObj("FormCount") = db.ExecuteDataRow(CommandType.Text, sql)("FormCount")
            Return responseObj
        End If

        dt = db.ExecuteDataTable(CommandType.Text, sql)
        ' Form_Due_Date is passed through TableToLocalTime for this user after the load, and
        ' before the table is added to the reply.
        TableToLocalTime(dt, "Form_Due_Date", , userKey)
        addTable(dt, "forms")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Lists or counts projects whose ClientKey is the requested company. The prjAccessAny right is
    ''' treated like admin status for this query only, so that user skips the assignment join.
    ''' active defaults to 1. Any other value, for example 0 or 2, selects projects with Active = 0.
    ''' </summary>
    Public Function getProjectsListing(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim isAdmin As Boolean = UserIsAdmin(userKey)
        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        Dim active As Integer = OverrideBlank(parms.Item("active"), 1, "")
        If Not isAdmin Then
            If hasRight("prjAccessAny", True) Then isAdmin = True
        End If
        'Verify user has access to module/row
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

        Dim sql As String = ""
        If countOnly Then
            sql = "SELECT COUNT(p.ProjectKey) AS ProjectCount "
        Else
            sql = "SELECT p.ProjectKey, p.ProjectNumber, p.ProjectName, ps.ProjectStatus, pbs.ProjectBillingStatus, pt.ProjectTypeName, p.CreatedDate "
        End If
        sql &= vbCrLf & "From tProject p (nolock)"
        sql &= vbCrLf & "inner join tProjectStatus ps (nolock) on p.ProjectStatusKey = ps.ProjectStatusKey "
        sql &= vbCrLf & "left outer join tProjectBillingStatus pbs (nolock) on p.ProjectBillingStatusKey = pbs.ProjectBillingStatusKey "
        sql &= vbCrLf & "left outer join tProjectType pt (nolock) on p.ProjectTypeKey = pt.ProjectTypeKey"
        ' A non-admin sees only projects where they have a tAssignment row. The join and its
        ' a.UserKey condition are added together under the same test.
        If Not isAdmin Then
            sql &= vbCrLf & "inner join tAssignment a (nolock) on p.ProjectKey = a.ProjectKey"
        End If
        If Not isAdmin Then
            sql &= vbCrLf & "WHERE p.ClientKey = " & clientKey.ToString() & " And a.UserKey = " & userKey.ToString()
        Else
            sql &= vbCrLf & "WHERE p.ClientKey = " & clientKey.ToString()
        End If
        ' When the owner company's RestrictToGLCompany preference is 1, a project is kept only if
        ' its GL company is in the user's tUserGLCompanyAccess rows. A NULL key counts as 0 here.
        ' For example, a project with no GL company is kept only when the user has an access row
        ' with GLCompanyKey 0.
        If OverrideBlank(GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
            sql &= vbCrLf & "AND isnull(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString() & ")"
        End If
        If active = 1 Then
            sql &= vbCrLf & "AND p.Active = 1"
        Else
            sql &= vbCrLf & "AND p.Active = 0"
        End If
        db.RemoveParameters()
        If countOnly Then
            Dim responseObj As New ASObject
            responseObj("ProjectCount") = db.ExecuteDataRow(CommandType.Text, sql)("ProjectCount")
            Return responseObj
        End If
        ' The sort is appended only after the count branch has returned. The count query
        ' aggregates without GROUP BY and could not be ordered by p.CreatedDate.
        sql &= vbCrLf & " Order By p.CreatedDate DESC, p.ProjectNumber"
        dt = db.ExecuteDataTable(CommandType.Text, sql)
        addTable(dt, "projects")
        Return setResponse()
    End Function
    ''' <summary>
    ''' This public overload takes a request and checks row access, then calls the private Long
    ''' overload of the same name. VB picks between the two by argument type. The count is the row
    ''' count of the campaign listing.
    ''' </summary>
    Public Function getCampaigns(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        'Verify user has access to module/row		
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
        dt = getCampaigns(clientKey)
        If countOnly Then
            Dim responseObj As New ASObject
            responseObj("CampaignCount") = dt.Rows.Count
            Return responseObj
        End If
        addTable(dt, "campaigns")
        Return setResponse()
    End Function
    Private Function getCampaigns(ByVal clientKey As Long, Optional ByVal active As Integer = 1) As DataTable
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@ClientKey", clientKey)
        db.AddParameter("@Active", active)
        dt = db.ExecuteDataTable("sptCampaignGetClientListing")
        Return dt
    End Function
    ''' <summary>
    ''' The request overload checks row access, then uses the private Long overload to fetch the
    ''' rows. It returns RetainerCount or adds a retainers table, following the same pattern as the
    ''' other listings.
    ''' </summary>
    Public Function getRetainers(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        'Verify user has access to module/row		
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
        dt = getRetainers(clientKey)
        If countOnly Then
            Dim responseObj As New ASObject
            responseObj("RetainerCount") = dt.Rows.Count
            Return responseObj
        End If
        addTable(dt, "retainers")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Lists the requested client's retainers through sptRetainerGetList. The procedure receives no
    ''' user key.
    ''' </summary>
    Private Function getRetainers(ByVal clientKey As Long) As DataTable
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@ClientKey", clientKey)
        dt = db.ExecuteDataTable("sptRetainerGetList")
        Return dt
    End Function

    Public Function getProjectRequestsListing(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response
        'Verify user has access to module			
        If Not hasRight("pr_viewrequests", True) Then Return setResponseAccessDenied()
        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@Status", 0)
        db.AddParameter("@ClientKey", clientKey)
        db.AddParameter("@RequestDefKey", 0)

        Dim responseObj As New ASObject
        responseObj("ProjectRequestCount") = db.ExecuteDataTable("sptRequestGetList").Rows.Count
        Return responseObj
    End Function

    ''' <summary>
    ''' Lists or counts estimates for the requested client after the row access check. The rows come
    ''' from getEstimates, and the count is their number.
    ''' </summary>
    Public Function getEstimatesListing(ByVal request As ASObject, Optional ByVal countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim isAdmin As Boolean = UserIsAdmin(userKey)
        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        If Not isAdmin Then
            If hasRight("prjAccessAny", True) Then isAdmin = True
        End If
        'Verify user has access to module/row		
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()
        dt = getEstimates(clientKey)
        If countOnly Then
            Dim responseObj As New ASObject
            responseObj("EstimateCount") = dt.Rows.Count
            Return responseObj
        End If
        addTable(dt, "estimates")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Runs sptEstimateGetClientListing for the owner company, the current user and the client, and
    ''' leaves the result in the shared dt field too.
    ''' </summary>
    Private Function getEstimates(ByVal clientKey As Long) As DataTable
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@ClientKey", clientKey)
        dt = db.ExecuteDataTable("sptEstimateGetClientListing")
        Return dt
    End Function
    ''' <summary>
    ''' Lists or counts the client's invoices from vListing_Invoice. The invoice-date and
    ''' posting-date bounds default to very wide limits, so a request without dates still covers
    ''' every invoice. Each pair is appended through getSQLDateRange on its own bracketed column.
    ''' </summary>
    Public Function getInvoicesListing(request As ASObject, Optional countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        Dim invoiceStartDate As DateTime = OverrideBlank(parms.Item("InvoiceStartDate"), #1900-01-01#)
        Dim invoiceEndDate As DateTime = OverrideBlank(parms.Item("InvoiceEndDate"), #1/1/2079#)
        Dim postingStartDate As DateTime = OverrideBlank(parms.Item("PostingStartDate"), #1900-01-01#)
        Dim postingEndDate As DateTime = OverrideBlank(parms.Item("PostingEndDate"), #1/1/2079#)
        Dim checkOpenAR As Boolean = OverrideBlank(parms.Item("CheckOpenAR"), False, "")

        'Verify user has access to module/row		
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

        Dim sql As String = ""

        ' Both the count and the listing SELECT already include the FROM clause, so the WHERE text
        ' below can be appended to either without change.
        If countOnly Then
            sql = "SELECT COUNT(InvoiceKey) AS InvoiceCount FROM vListing_Invoice (nolock) "
        Else
            sql = "SELECT InvoiceKey, [Invoice Number] as Invoice_Number, [Invoice Date] as Invoice_Date, [Posting Date] as Posting_Date, [Project Full Name] as Project_Full_Name, [Amount Total] as Amount_Total, [Amount Open] as Amount_Open FROM vListing_Invoice (nolock) "
        End If

        ' Under the RestrictToGLCompany preference, only invoices whose GL company (NULL taken as
        ' 0) the user can access are counted or listed. This is the same filter the project
        ' listing uses.
        If OverrideBlank(GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
            sql &= "WHERE ClientKey = " + clientKey.ToString + " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString() & ") "
        Else
            sql &= "WHERE ClientKey = " + clientKey.ToString
        End If

        sql &= getSQLDateRange(invoiceStartDate, invoiceEndDate, "[Invoice Date]")
        sql &= getSQLDateRange(postingStartDate, postingEndDate, "[Posting Date]")
        ' When CheckOpenAR is set, any non-zero open amount is kept, negative ones included. For
        ' example, an invoice with Amount Open -50 stays, and one with 0 drops out.
        If checkOpenAR Then sql &= " AND [Amount Open] <> 0"
        db.RemoveParameters()
        If countOnly Then
            Dim responseObj As New ASObject
            responseObj("InvoiceCount") = db.ExecuteDataRow(CommandType.Text, sql)("InvoiceCount")
            Return responseObj
        End If

        ' The ORDER BY is added only after the count branch has returned, because an aggregate
        ' count query cannot carry it.
        sql += " ORDER BY [Invoice Number]"

        dt = db.ExecuteDataTable(CommandType.Text, sql)
        ' Both date columns are converted for the user after the load, under the aliases set in
        ' the SELECT.
        TableToLocalTime(dt, "Invoice_Date,Posting_Date", , userKey)
        addTable(dt, "invoices")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Lists or counts the client's receipts from vListing_Receipts. Optional bounds apply to Date
    ''' Received and to Posting Date, and rows are sorted by Date Received. The count is returned
    ''' under CheckCount, the name getAllCompanyCounts merges.
    ''' </summary>
    Public Function getReceiptsListing(request As ASObject, Optional countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        Dim recivedStartDate As DateTime = OverrideBlank(parms.Item("ReceivedStartDate"), #1900-01-01#)
        Dim receivedEndDate As DateTime = OverrideBlank(parms.Item("ReceivedEndDate"), #1/1/2079#)
        Dim postingStartDate As DateTime = OverrideBlank(parms.Item("PostingStartDate"), #1900-01-01#)
        Dim postingEndDate As DateTime = OverrideBlank(parms.Item("PostingEndDate"), #1/1/2079#)
        'Verify user has access to module/row		
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

        Dim sql As String = ""

        If countOnly Then
            sql = "SELECT COUNT(CheckKey) AS CheckCount FROM vListing_Receipts (nolock) "
        Else
            sql = "SELECT CheckKey, [Reference Number] as Reference_Number, [Payment Method] as Payment_Method, [Check Amount] as Check_Amount, [Posting Date] as Posting_Date, [Date Received] as Date_Received,  [Payment Description] as Payment_Description FROM vListing_Receipts (nolock) "
        End If

        ' Receipts use the same GL company restriction as invoices when the owner company's
        ' preference is 1.
        If OverrideBlank(GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
            sql &= "WHERE ClientKey = " + clientKey.ToString + " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString() & ") "
        Else
            sql &= "WHERE ClientKey = " + clientKey.ToString
        End If

        sql &= getSQLDateRange(recivedStartDate, receivedEndDate, "[Date Received]")
        sql &= getSQLDateRange(postingStartDate, postingEndDate, "[Posting Date]")
        db.RemoveParameters()

        If countOnly Then
            Dim responseObj As New ASObject
            responseObj("CheckCount") = db.ExecuteDataRow(CommandType.Text, sql)("CheckCount")
            Return responseObj
        End If
        sql += " ORDER BY [Date Received]"

        dt = db.ExecuteDataTable(CommandType.Text, sql)
        TableToLocalTime(dt, "Posting_Date,Date_Received", , userKey)
        addTable(dt, "checks")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Lists or counts the invoices in which the requested company acts as vendor: the filter is on
    ''' VendorKey, not ClientKey. Open-amount filtering follows CheckOpenAP. Unlike the client
    ''' invoice listing, no local-time conversion is applied to these rows.
    ''' </summary>
    Public Function getVInvoicesListing(request As ASObject, Optional countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        Dim invoiceStartDate As DateTime = OverrideBlank(parms.Item("InvoiceStartDate"), #1900-01-01#)
        Dim invoiceEndDate As DateTime = OverrideBlank(parms.Item("InvoiceEndDate"), #1/1/2079#)
        Dim postingStartDate As DateTime = OverrideBlank(parms.Item("PostingStartDate"), #1900-01-01#)
        Dim postingEndDate As DateTime = OverrideBlank(parms.Item("PostingEndDate"), #1/1/2079#)
        Dim checkOpenAP As Boolean = OverrideBlank(parms.Item("CheckOpenAP"), False, "")

        'Verify user has access to module/row		
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

        Dim sql As String = ""

        If countOnly Then
            sql = "SELECT COUNT(VoucherKey) AS VendorInvoiceCount FROM vListing_Voucher (nolock) "
        Else
            sql = "SELECT VoucherKey, [Invoice Number] as Invoice_Number, [Invoice Amount] as Invoice_Amount, [Invoice Amount Open] as Invoice_Amount_Open, [Invoice Status] as Invoice_Status FROM vListing_Voucher (nolock) "
        End If

        If OverrideBlank(GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
            sql &= "WHERE VendorKey = " + clientKey.ToString + " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString() & ") "
        Else
            sql &= "WHERE VendorKey = " + clientKey.ToString
        End If

        sql &= getSQLDateRange(invoiceStartDate, invoiceEndDate, "[Invoice Date]")
        sql &= getSQLDateRange(postingStartDate, postingEndDate, "[Posting Date]")
        ' When CheckOpenAP is set, only rows whose Invoice Amount Open is not zero are kept,
        ' credits included.
        If checkOpenAP Then sql &= " AND [Invoice Amount Open] <> 0"
        db.RemoveParameters()
        If countOnly Then
            Dim responseObj As New ASObject
            responseObj("VendorInvoiceCount") = db.ExecuteDataRow(CommandType.Text, sql)("VendorInvoiceCount")
            Return responseObj
        End If

        sql += " ORDER BY [Invoice Number]"

        dt = db.ExecuteDataTable(CommandType.Text, sql)
        addTable(dt, "vendorInvoice")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Lists or counts payments made to the requested company as vendor from vListing_Payment. One
    ''' optional range applies to Check Date, and rows are sorted by check number.
    ''' </summary>
    Public Function getPaymentsListing(request As ASObject, Optional countOnly As Boolean = False) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        Dim checkStartDate As DateTime = OverrideBlank(parms.Item("CheckStartDate"), #1900-01-01#)
        Dim checkEndDate As DateTime = OverrideBlank(parms.Item("CheckEndDate"), #1/1/2079#)

        'Verify user has access to module/row		
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

        Dim sql As String = ""

        If countOnly Then
            sql = "SELECT COUNT(PaymentKey) AS PaymentCount FROM vListing_Payment (nolock) "
        Else
            sql = "SELECT PaymentKey, [Check Number] as Check_Number, [Check Date] as Check_Date, [Check Amount] as Check_Amount, Posted, [Check Memo] as Check_Memo FROM vListing_Payment (nolock) "
        End If

        If OverrideBlank(GetPreference(companyKey, "RestrictToGLCompany"), 0, "") = 1 Then
            sql &= "WHERE VendorKey = " + clientKey.ToString + " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString() & ") "
        Else
            sql &= "WHERE VendorKey = " + clientKey.ToString
        End If

        ' Only the Check Date range applies here, and Check_Date is converted to local time after
        ' the load.
        sql &= getSQLDateRange(checkStartDate, checkEndDate, "[Check Date]")
        db.RemoveParameters()
        If countOnly Then
            Dim responseObj As New ASObject
            responseObj("PaymentCount") = db.ExecuteDataRow(CommandType.Text, sql)("PaymentCount")
            Return responseObj
        End If
        sql += " ORDER BY [Check Number]"

        dt = db.ExecuteDataTable(CommandType.Text, sql)
        TableToLocalTime(dt, "Check_Date", , userKey)
        addTable(dt, "payments")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Returns the addresses stored for one company, sorted by AddressName.
    ''' </summary>
    Public Function getAddressList(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim clientKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        Dim addressKey As Long = OverrideBlank(parms.Item("addressKey"), 0)
        'Verify user has access to module/row		
        If Not checkAccess("tCompany", clientKey) Then Return setResponseAccessDenied()

        Dim sql As String = "SELECT * FROM tAddress (nolock) "
        sql &= "WHERE  CompanyKey = " + clientKey.ToString
        ' Only rows with a NULL Entity are returned. CompanyKey > 0 means that a request without
        ' companyKey, which defaults to 0, gets an empty table rather than rows keyed 0.
        sql &= " and Entity IS NULL and CompanyKey > 0"
        sql &= " ORDER BY AddressName"
        db.RemoveParameters()
        dt = db.ExecuteDataTable(CommandType.Text, sql)
        addTable(dt, "AddressList")
        Return setResponse()
    End Function
    ''' <summary>
    ''' Sends the GL company lookup list that initLoadTable builds for this user and owner company,
    ''' under the name glcompanyList.
    ''' </summary>
    Public Function getGLCompanyListing(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        addTable(WJAPP.Framework.LookupUtils.initLoadTable("tGLCompany", userKey, companyKey), "glcompanyList")
        Return setResponse()
    End Function
#End Region
#Region "Update Data"

    ''' <summary>
    ''' Loads one company for the edit screen. The steps run in this order: module right, row
    ''' access, the right and preference package on first load, the address-validation flag, and
    ''' sptCompanyGetAllDetails. The masked and decrypted account fields and the custom fields are
    ''' then added to the reply. The method returns response directly rather than calling
    ''' setResponse.
    ''' </summary>
    Public Function getCompany(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim companyCompanyKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        Dim companyName As String = OverrideBlank(GetCompanyName(companyCompanyKey))
        Dim populateDetail As Byte = 10
        Dim hideProjectItems As Integer = 0
        Dim hideTaskItems As Integer = 0
        Dim pullAll As Boolean = OverrideBlank(parms.Item("pullAll"), False, "")
        'Verify user has access to module
        If Not hasRight("useCompanies", True) Then
            Return setResponseAccessDenied()
        End If
        'Verify user has access to row
        If Not checkAccess("tCompany", companyCompanyKey) Then
            Return setResponseAccessDenied()
        End If
        If Not loaded("loaded") Then
            ' The right and preference lists name everything the edit screen's tabs check, from
            ' contacts and billing to bank information and media. Like init, they are sent only
            ' while loaded("loaded") is False.
            packageSetup(data, , "viewOtherCompanies,foldersCompanies,useCompanies,addCompanies,deleteCompanies,editOtherCompanies," &
                    "adminsetup_glcompanyaccess,editOtherContacts,addContacts,moveFoldersContacts,useContacts,addOpp,useOpp,viewOtherOpp,formuse," &
                    "prjeditestimate,prjviewestimate,purch_editvoucher,purch_editpayment,billingviewinvoice,billingpayments,billingviewretainers,billingretainers," &
                    "adminUserSettings,prjViewCampaign,cm_editacctinfo,cm_viewclientlist,cm_viewvendorlist,prjInfo,viewCompanyCustomFields,useActivities," &
                    "purch_viewbankinfo,purch_editbankinfo,viewEINNumber,editEINNumber,purch_viewpo,purch_viewvoucher,media_editio," &
                    "adminsetup_media,media_viewpubs,media_viewstations",
                    "UseCompanyFolders,RestrictToGLCompany,ShowICTSetup,MultiCurrency,UseWWP,ShowProjectManager,Customizations,UseBillingTitles,UseGLCompany," &
                    "RequireGLCompany,RequireOffice,ProjectNumStyle,AvalaraEnabled,EnableInvoiceEstimateLayouts,ACHLoginID,UseMedia")
        End If
        Dim userSession As New DBSession
        userSession.LoadUser(userKey)
        ' VB turns the Boolean into an Integer here (True = -1) before the bitwise Or. A
        ' customization with pref 0 gives -1 <> 0, which is True. No customization with pref 1
        ' gives 1 <> 0, which is also True. Only False with pref 0 leaves addressValidation out of
        ' data.
        If (userSession.HasCustomization("azaddressvalidation") Or OverrideNull(userSession.Pref("AvalaraEnabled"), 0)) <> 0 Then
            data.Add("addressValidation", True)
        End If
        'Get and send company details
        db.RemoveParameters()
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@CompanyKey", companyCompanyKey)
        db.AddParameter("@AllDetails", 1)

        ' The procedure returns a DataSet, of which this method reads table 0 (the company row), 1
        ' (addresses), 2 (contacts), 7 (GL company access) and 8 (attachments). Table 0 needs at
        ' least one row, because Rows(0) is read directly.
        Dim ds As DataSet = db.ExecuteDataSet("sptCompanyGetAllDetails")
        Dim dt As DataTable = ds.Tables(0)
        TableToLocalTime(dt, "LastModified,DateConverted,DateAdded,DateUpdated", , userKey)
        Dim row As DataRow = dt.Rows(0)
        data.Add("addressListCompany", ds.Tables(1))
        data.Add("companyContacts", ds.Tables(2))
        data.Add("tGLCompanyAccess", ds.Tables(7))
        data.Add("attachments", ds.Tables(8))

        ' Client/Vendor defaults
        If Not loaded("loaded") Then
            GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        ' Custom fields come from the owner company's "Company" field set. The row's
        ' CustomFieldKey selects the stored values, and 0 is used when it is NULL.
        With row
            ' Custom field sets
            Dim cfm As New CFManager
            Dim fieldList As New ArrayList
            Dim fieldSetKey As Long = cfm.getFieldSetKey("Company", companyKey)
            Dim result As New ASObject
            result = getASObjectFromDataRow(row, pullAll)
            Dim viewBankInfo As Boolean = hasRight("purch_viewbankinfo", True)
            ' Bank numbers are decrypted only for users with purch_viewbankinfo, and everyone else
            ' receives empty strings. updateEDI relies on these blanks to keep the stored values.
            result("BankAccountNumber") = If(viewBankInfo, Decrypt(OverrideBlank(result("BankAccountNumber"), ""), True), "")
            result("BankRoutingNumber") = If(viewBankInfo, Decrypt(OverrideBlank(result("BankRoutingNumber"), ""), True), "")
            result("CF") = cfm.loadCF(fieldSetKey, OverrideNull(.Item("CustomFieldKey"), 0), , userKey)

            ' The card number of a billable client is masked to its last four characters. For
            ' example, a decrypted "1234567890123456" becomes "**** **** **** 3456". A value of
            ' four characters or fewer is sent decrypted as is. updateEDI recognises the asterisk
            ' when that masked value comes back.
            If OverrideBlank(result.Item("BillableClient"), 0, "") = 1 Then
                Dim ccNumber As String = OverrideBlank(result("CCNumber"), "")
                If ccNumber.Length > 0 Then
                    Dim decryptCCNumber As String = Decrypt(ccNumber, True)
                    If (decryptCCNumber.Length > 4) Then
                        result.Item("CCNumber") = "**** **** **** " & decryptCCNumber.Substring(decryptCCNumber.Length - 4)
                    Else
                        result.Item("CCNumber") = decryptCCNumber
                    End If
                End If
                ' For a billable client, the ACH routing and account numbers are sent decrypted in
                ' full. The client's selected services are added as their own table.
                result.Item("ACHRoutingNumber") = Decrypt(OverrideBlank(result("ACHRoutingNumber"), ""), True)
                result.Item("ACHAccountNumber") = Decrypt(OverrideBlank(result("ACHAccountNumber"), ""), True)
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyCompanyKey)
                data.Add("selectedServices", db.ExecuteDataTable("sptClientServicesGet"))
            End If
            ' For a vendor or active vendor, the flags UsePAIN, UseACH and UseABA say whether any
            ' active GL account of the owner company has that feature enabled. @CompanyKey is the
            ' owner company here, not the viewed one. For example, three ACH-enabled active
            ' accounts give UseACH = 1, and none gives 0.
            If OverrideBlank(result.Item("Vendor"), 0, "") = 1 Or OverrideBlank(result.Item("ActiveVendor"), 0, "") = 1 Then
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                Dim dr As DataRow = db.ExecuteDataRow(
                    CommandType.Text,
                    "SELECT COUNT(CASE WHEN PAINEnabled = 1 THEN 1 END) AS UsePAIN, COUNT(CASE WHEN ACHEnabled = 1 THEN 1 END) AS UseACH, COUNT(CASE WHEN ABAEnabled = 1 THEN 1 END) AS UseABA " &
                    "FROM tGLAccount (nolock) " &
                    "WHERE Active = 1 AND CompanyKey = @CompanyKey")
                If dr IsNot Nothing Then
                    result.Item("UsePAIN") = IIf(OverrideBlank(dr.Item("UsePAIN"), 0, "") = 0, 0, 1)
                    result.Item("UseACH") = IIf(OverrideBlank(dr.Item("UseACH"), 0, "") = 0, 0, 1)
                    result.Item("UseABA") = IIf(OverrideBlank(dr.Item("UseABA"), 0, "") = 0, 0, 1)
                End If
            End If

            data.Add("company", result)

            ' usage history
            logAppHistory(companyKey, userKey, "Companies", "cm.companies.edit", companyCompanyKey, companyName, , "i-companies")
        End With
        Return response
    End Function

    ''' <summary>
    ''' Gathers all twelve record counts for one company by calling each listing method with
    ''' countOnly True and the same request. Each call runs initRequest and its own access check
    ''' again. The returned single-key objects (ContactCount, OpportunityCount, FormCount,
    ''' ProjectCount, CampaignCount, ProjectRequestCount, EstimateCount, InvoiceCount, CheckCount,
    ''' VendorInvoiceCount, PaymentCount, RetainerCount) are merged and sent as data "counts".
    ''' </summary>
    Public Function getAllCompanyCounts(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim companyCompanyKey As Long = OverrideBlank(parms.Item("companyKey"), 0)

        If Not checkAccess("tCompany", companyCompanyKey) Then _
            Return setResponseAccessDenied()

        ' Company Counts

        Dim result As New ASObject

        mergeASObjects(getContactsListing(request, True), result)
        mergeASObjects(getOpportunitiesListing(request, True), result)
        mergeASObjects(getFormsListing(request, True), result)
        ' The project count uses the request's active value, which defaults to 1, so it counts
        ' active projects unless the request says otherwise. The invoice, receipt and payment
        ' counts likewise honour any date fields in the request.
        mergeASObjects(getProjectsListing(request, True), result)
        mergeASObjects(getCampaigns(request, True), result)
        mergeASObjects(getProjectRequestsListing(request, True), result)
        mergeASObjects(getEstimatesListing(request, True), result)
        mergeASObjects(getInvoicesListing(request, True), result)
        mergeASObjects(getReceiptsListing(request, True), result)
        mergeASObjects(getVInvoicesListing(request, True), result)
        mergeASObjects(getPaymentsListing(request, True), result)
        mergeASObjects(getRetainers(request, True), result)

        data.Add("counts", result)

        Return response

    End Function

    ''' <summary>
    ''' Builds sales totals for a client. Row access also requires the cm_viewclientlist right. The
    ''' three totals are summed in one pass over sptInvoiceGetClientListing, and the year is the
    ''' server's current calendar year.
    ''' </summary>
    Public Function getClientHistory(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim companyCompanyKey As Long = OverrideBlank(parms.Item("companyKey"), 0)

        If Not checkAccess("tCompany", companyCompanyKey, "cm_viewclientlist") Then _
            Return setResponseAccessDenied()

        Dim totalSales As Double = 0, thisYearSales As Double = 0, unpaidBalance As Double = 0, curYear As Integer = Date.Now.Year
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@ClientKey", companyCompanyKey)

        ' TotalSales leaves out advance-bill rows, while UnPaidBalance and YearSales include them.
        ' For example, take a current-year row with AdvanceBill 0, total 100 and open 20, plus a
        ' last-year row with AdvanceBill 1, total 50 and open 50. They give TotalSales 100,
        ' UnPaidBalance 70 and YearSales 100.
        For Each dr As DataRow In db.ExecuteDataTable("sptInvoiceGetClientListing").Rows
            If dr.Item("AdvanceBill") = 0 Then
                totalSales += OverrideNull(dr.Item("AmountTotal"), 0, 2)
            End If
            unpaidBalance += OverrideNull(dr.Item("AmountOpen"), 0, 2)
            If IsDate(dr.Item("InvoiceDate")) AndAlso CDate(dr.Item("InvoiceDate")).Year = curYear Then thisYearSales += OverrideNull(dr.Item("AmountTotal"), 0, 2)
        Next

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@FromDate", Today)
        db.AddParameter("@GLCompanyKey", 0)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@ClientKey", companyCompanyKey)
        ' The period metrics row becomes the base object, and a new one is used when the procedure
        ' returns nothing. The four computed totals therefore always reach data "history".
        Dim result As ASObject = getASObjectFromDataRow(db.ExecuteDataTable("spDBMetricCollectionPeriodDetail"))
        If result Is Nothing Then result = New ASObject
        result.Item("Year") = curYear
        result.Item("TotalSales") = totalSales
        result.Item("YearSales") = thisYearSales
        result.Item("UnPaidBalance") = unpaidBalance
        data.Add("history", result)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Builds purchase totals for a vendor, which also requires the cm_viewvendorlist right. The
    ''' unpaid balance sums AmountDueHC over sptVoucherOpen. Total and current-year purchases sum
    ''' VoucherTotalHC over the vendor listing, with the year taken from InvoiceDate.
    ''' </summary>
    Public Function getVendorHistory(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim companyCompanyKey As Long = OverrideBlank(parms.Item("companyKey"), 0)

        If Not checkAccess("tCompany", companyCompanyKey, "cm_viewvendorlist") Then _
            Return setResponseAccessDenied()

        Dim totalPurchases As Double = 0, thisYearPurchases As Double = 0, unpaidBalance As Double = 0, curYear As Integer = Date.Now.Year
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@VendorKey", companyCompanyKey)

        For Each dr As DataRow In db.ExecuteDataTable("sptVoucherOpen").Rows
            unpaidBalance += OverrideNull(dr.Item("AmountDueHC"), 0, 2)
        Next

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@VendorKey", companyCompanyKey)

        For Each dr As DataRow In db.ExecuteDataTable("sptVoucherGetVendorListing").Rows
            totalPurchases += OverrideNull(dr.Item("VoucherTotalHC"), 0, 2)
            If IsDate(dr.Item("InvoiceDate")) AndAlso CDate(dr.Item("InvoiceDate")).Year = curYear Then thisYearPurchases += OverrideNull(dr.Item("VoucherTotalHC"), 0, 2)
        Next

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@FromDate", Today)
        db.AddParameter("@GLCompanyKey", 0)
        db.AddParameter("@UserKey", userKey)
        db.AddParameter("@VendorKey", companyCompanyKey)
        ' As with clients, the payment-period metrics row is the base object, and the computed
        ' totals are written over it.
        Dim result As ASObject = getASObjectFromDataRow(db.ExecuteDataTable("spDBMetricPaymentPeriodDetail"))
        If result Is Nothing Then result = New ASObject
        result.Item("Year") = curYear
        result.Item("TotalPurchases") = totalPurchases
        result.Item("YearPurchases") = thisYearPurchases
        result.Item("UnpaidBalance") = unpaidBalance
        data.Add("history", result)

        Return setResponse()

    End Function

    Private Sub searchCompaniesAPI(ByVal SearchText As String, ByVal searchUserKey As Long, Optional ByVal options As ASObject = Nothing)
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", DBValue(searchUserKey, 0))
        db.AddParameter("@Search", DBValue(SearchText))
        If OverrideBlank(options.Item("dateUpdated")).Length > 0 Then
            Dim symbol = options.Item("dateUpdated").substring(0, 1)
            If symbol = ">" Then
                db.AddParameter("@DateUpdated", DBValue(options.Item("dateUpdated")).replace(">", ""))
                db.AddParameter("@Operation", 3)
            ElseIf symbol = "<" Then
                db.AddParameter("@DateUpdated", DBValue(options.Item("dateUpdated")).replace("<", ""))
                db.AddParameter("@Operation", 2)
            Else
                db.AddParameter("@DateUpdated", DBValue(options.Item("dateUpdated")))
                db.AddParameter("@Operation", 1)
            End If
        End If

        ' The presence check reads options, but the values come from parms. These are the same
        ' object when called from getList. recentCount defaults to 1.
        If OverrideBlank(options.Item("getRecents")).Length > 0 Then
            Dim getRecents As Integer = OverrideBlank(parms.Item("getRecents"), 0, "")
            db.AddParameter("@GetRecent", getRecents)
            db.AddParameter("@RecentCount", OverrideBlank(parms.Item("recentCount"), 1, ""))
        End If
        ' Table 0 of the result holds the companies and table 1 their addresses. Both go into data
        ' under fixed names.
        Dim ds As DataSet = db.ExecuteDataset("spApiCompanyListingGet")
        data.Add("searchResults", ds.Tables(0))
        data.Add("addresses", ds.Tables(1))
    End Sub

    ''' <summary>
    ''' Runs the listing procedure for the screen search. GetFavorite and GetRecent are passed as 0
    ''' or 1 and pick the favorites or recents mode, and the result is also kept in the shared dt
    ''' field.
    ''' </summary>
    Private Function searchCompanies(ByVal SearchText As String, ByVal searchUserKey As Long, ByVal GetFavorite As Integer, ByVal GetRecent As Integer) As DataTable
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", companyKey)
        db.AddParameter("@UserKey", DBValue(searchUserKey, 0))
        db.AddParameter("@Search", DBValue(SearchText))
        db.AddParameter("@GetFavorite", GetFavorite)
        db.AddParameter("@GetRecent", GetRecent)

        dt = db.ExecuteDataTable("sptCompanyListingGet")
        Return dt
    End Function

    ''' <summary>
    ''' Returns the activity diary ("conversation") for a company. The user's saved companySettings
    ''' supply six hide flags, which are applied to the diary through applyDiaryFilter. Attachments
    ''' are split off into one shared table, and paging and unread information are added.
    ''' </summary>
    Public Function loadConversations(request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim as_ As New AppSession
        Dim result As ASObject = as_.getSettings(userKey, "companySettings")
        Dim hideActivities As Integer = OverrideBlank(result.Item("companySettings")("hideActivities"), 0, "")
        Dim hideOpenActivities As Integer = OverrideBlank(result.Item("companySettings")("hideOpenActivities"), 0, "")
        Dim hideClosedActivities As Integer = OverrideBlank(result.Item("companySettings")("hideClosedActivities"), 0, "")
        Dim hideMeetings As Integer = OverrideBlank(result.Item("companySettings")("hideMeetings"), 0, "")
        Dim hideProjectItems As Integer = OverrideBlank(result.Item("companySettings")("hideProjectItems"), 0, "")
        Dim hideTaskItems As Integer = OverrideBlank(result.Item("companySettings")("hideTaskItems"), 0, "")

        ' conversationMax is declared as Byte, so a value above 255 fails when it is converted. A
        ' value of 0 means the page size of 10 is used when deciding conversationHasMore.
        Dim conversationMax As Byte = OverrideBlank(parms.Item("conversationMax"), 0, "")
        Dim conversationHasMore As Integer = 0
        Dim unread As Integer = 0

        Dim companyCompanyKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        Dim firstLoad As Boolean = OverrideBlank(parms.Item("firstLoad"), False, "")
        Dim isSearch As Boolean = False
        ' isSearch looks at the top-level searchText, whereas the search text given to getDiary is
        ' read from parms options, which must therefore be present in the request.
        If OverrideBlank(parms.Item("searchText")).Length > 0 Then isSearch = True
        Dim assignedUserKey As Long = OverrideBlank(parms.Item("assignedUserKey"), 0, "")

        Dim diary As ArrayList = WJAPP.Framework.CommonObjects.ActivityCore.getDiary(companyKey, userKey, "tCompany", companyCompanyKey, unread, conversationMax, conversationHasMore, OverrideBlank(parms.Item("options")("searchText")), OverrideBlank(parms.Item("StartDate")), OverrideBlank(parms.Item("EndDate")))
        diary = WJAPP.Framework.CommonObjects.ActivityCore.applyDiaryFilter(diary, userKey, hideActivities, hideOpenActivities, hideClosedActivities, hideMeetings,
            hideProjectItems, hideTaskItems, 0)

        ' Attachments from every diary item are gathered into one table, cloned from the schema of
        ' the first item that has attachment rows. Each item's Attachments entry is then removed,
        ' so the rows travel once, in the attachments table. When no item has rows, the table
        ' stays Nothing.
        Dim attachments As DataTable = Nothing
        For Each item As Object In diary
            If item("Attachments") IsNot Nothing Then
                Dim dt As DataTable = CType(item("Attachments"), DataTable)
                For Each row As Object In dt.Rows
                    If attachments Is Nothing Then attachments = dt.Clone
                    attachments.ImportRow(row)
                Next
                item.Remove("Attachments")
            End If
        Next
        data.Add("conversation", diary.ToArray)

        ' conversationHasMore is True only when the count passed back exceeds the page size. With
        ' conversationMax 0 and a count of 12, 12 > 10 gives True. A count of exactly 10 gives
        ' False.
        If conversationHasMore > 0 Then
            If conversationHasMore > If(conversationMax > 0, conversationMax, 10) Then
                data.Add("conversationHasMore", True)
            Else
                data.Add("conversationHasMore", False)
            End If
        Else
            data.Add("conversationHasMore", False)
        End If
        data.Add("unreadCount", unread)
        data.Add("firstLoad", firstLoad)
        data.Add("isSearch", isSearch)

        addTable(attachments, "attachments")
        Return setResponse()

    End Function

    ''' <summary>
    ''' Inserts or updates the base company record from companyData. A CompanyKey of 0 means insert,
    ''' and the key sptCompanyUpdate returns is placed in response CompanyKey. After that come the
    ''' optional WebDAV folder rename, the custom-field save and logging, status-change logging, and
    ''' the GL access replacement. updateEDI calls this method first and reads that key.
    ''' </summary>
    Public Function updateData(ByVal request As ASObject) As ASObject
        Dim companyKeyNew As Long
        If Not initRequest(request, True) Then Return response
        ' first Client
        Dim companyData As ASObject = parms.Item("companyData")
        Dim editCompanyKey As Long = OverrideNull(companyData.Item("CompanyKey"), 0)
        Dim updateGLAccess As Boolean = OverrideBlank(companyData.Item("updateGLAccess"), False, "")
        Dim glcompanies As ArrayList = New ArrayList
        Dim folderChanged As Boolean = False
        'Verify user has access to row
        Dim row As DataRow
        Dim originalClientState As Short
        Dim BillableClient As Short = CType(OverrideNull(companyData.Item("BillableClient"), _
            IIf(OverrideBlank(companyData.Item("CustomerID"), 0, "") = 0, 0, 1)), Short)
        Dim CustomerID As String = OverrideBlank(companyData.Item("CustomerID"))
        Dim CompanyName As String = OverrideBlank(companyData.Item("CompanyName"))
        ' For an existing company, the stored Active value is kept so that a change of status can
        ' be logged after the save.
        If editCompanyKey > 0 Then
            row = GetCompanyRow(editCompanyKey)
            originalClientState = OverrideBlank(row("Active"), 0, "")
        End If
        If editCompanyKey > 0 And Not checkAccess("tCompany", editCompanyKey) Then Return setResponseAccessDenied()
        Dim vID As String = ""
        Dim cname As String = ""
        Dim vvalue As String = ""
        Dim vCname As String = ""
        ' When WebDAV is in use and the request is not removing duplicates, the stored CustomerID
        ' and CompanyName are compared with the submitted ones. Any difference sets folderChanged,
        ' and the stored WebDAV names, which default to the stored ID and name, become the old
        ' folder names for the rename. For example, a stored CustomerID "C1" with "C2" submitted
        ' triggers the rename.
        If usingWebDAV(companyKey) And OverrideNull(parms.Item("RemovingDupes"), 0) = 0 Then
            Dim compData As DataRow = GetCompanyRow(OverrideNull(companyData.Item("CompanyKey"), 0))
            If compData IsNot Nothing Then
                vID = OverrideNull(compData.Item("CustomerID"))
                cname = OverrideNull(compData.Item("CompanyName"))
                vvalue = OverrideNull(compData.Item("WebDavClientID"), vID)
                vCname = OverrideNull(compData.Item("WebDavCompanyName"), cname)

                If vID <> CustomerID Or cname <> CompanyName Then
                    folderChanged = True
                End If
            End If
            Dim sco As WebDAVServerOptions = GetWebDAVServerOptions(companyKey)
            If errorsExist Then appendError(-1, "row")
        End If
        Try
            Dim cm As New CFManager
            ' Custom-field validation gates the whole save. When it fails, cm.errors goes back as
            ' response errors, companyKeyNew stays 0, and the GL access update is therefore
            ' skipped as well.
            If cm.validate(companyData.Item("CF"), OverrideBlank(companyData.Item("skip_cf_validation"), False, "")) Then

                db.RemoveParameters()
                db.AddParameter("@CompanyKey", SqlDbType.Int, 16, editCompanyKey)
                db.AddParameter("@CompanyName", DBValue(companyData.Item("CompanyName")))
                db.AddParameter("@SourceKey", SqlDbType.Int, 16, DBValue(companyData.Item("SourceKey"), 0))
                db.AddParameter("@CompanyTypeKey", SqlDbType.Int, 16, DBValue(companyData.Item("CompanyTypeKey"), 0))
                db.AddParameter("@PrimaryContact", SqlDbType.Int, 16, DBValue(companyData.Item("PrimaryContact"), 0))
                db.AddParameter("@OwnerCompanyKey", SqlDbType.Int, 16, companyKey)
                db.AddParameter("@Phone", SqlDbType.VarChar, 50, DBValue(companyData.Item("Phone")))
                db.AddParameter("@Fax", SqlDbType.VarChar, 50, DBValue(companyData.Item("Fax")))
                db.AddParameter("@WebSite", SqlDbType.VarChar, 100, DBValue(companyData.Item("WebSite")))
                db.AddParameter("@Active", SqlDbType.TinyInt, 16, OverrideNull(companyData.Item("Active"), 1))
                db.AddParameter("@CMFolderKey", SqlDbType.Int, 16, DBValue(companyData.Item("CMFolderKey"), 0))
                db.AddParameter("@ContactOwnerKey", SqlDbType.Int, 16, DBValue(companyData.Item("ContactOwnerKey"), 0))
                db.AddParameter("@AccountManagerKey", SqlDbType.Int, 16, DBValue(companyData.Item("AccountManagerKey"), 0))
                db.AddParameter("@SalesPersonKey", SqlDbType.Int, 16, DBValue(companyData.Item("SalesPersonKey"), 0))
                ' The size of the Comments parameter is the length of the submitted text.
                db.AddParameter("@Comments", SqlDbType.Text, Len(OverrideNull(companyData.Item("Comments"))), DBValue(companyData.Item("Comments")))
                db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                db.AddParameter("@DateConverted", SqlDbType.SmallDateTime, DBValue(companyData.Item("DateConverted")))
                db.AddParameter("@TwitterID", SqlDbType.VarChar, 50, OverrideBlank(companyData.Item("TwitterID")))
                db.AddParameter("@CurrencyID", DBValue(companyData.Item("CurrencyID")))
                db.AddParameter("@ProjectManagerKey", SqlDbType.Int, 16, DBValue(companyData.Item("ProjectManagerKey"), 0))
                db.ExecNonQuery("sptCompanyUpdate")
                ' ReturnValue of sptCompanyUpdate is the key of the new or updated company.
                ' Everything later in this method and in updateEDI uses it.
                companyKeyNew = db.ReturnValue
                response.Add("CompanyKey", companyKeyNew)

                ' The Created event and the history entry are written only when the incoming
                ' CompanyKey was blank or 0.
                If OverrideBlank(companyData.Item("CompanyKey"), 0, "") = 0 Then
                    LogEvent(companyKey, userKey, "Company", companyKeyNew, "Created", , "Company " & companyData.Item("CompanyName") & " was added", GetUserName(userKey), )

                    'add usage history
                    logAppHistory(companyKey, userKey, "Companies", "cm.companies.edit", companyKeyNew, companyData.Item("CompanyName"), , "i-companies")
                End If
                ' The new folder names default to the submitted CustomerID and CompanyName. When
                ' sptCompanyWebDavSafeFolders returns a row, its WebDavClientID and
                ' WebDavCompanyName are used instead. The draraLixClientFolder customization is
                ' passed to that procedure as a bit.
                If folderChanged Then
                    'Note that the check for an existing keyValue (GetWebDAVServKeyValue) 
                    'Does not work if webDavServerSafeFolders is changed. There is not a unique key to check
                    Dim DefaultclientID As String = CustomerID
                    Dim Defaultcname As String = CompanyName
                    db.RemoveParameters()
                    db.AddParameter("@CompanyKey", companyKeyNew)
                    db.AddParameter("@DraraLixCustomization", DBBoolValue(hasCustomization("draraLixClientFolder")))
                    Dim dr As DataRow = db.ExecuteDataRow("sptCompanyWebDavSafeFolders")
                    If dr IsNot Nothing Then
                        DefaultclientID = OverrideNull(dr.Item("WebDavClientID"))
                        Defaultcname = OverrideNull(dr.Item("WebDavCompanyName"))
                    End If
                    Try
                        Dim webDavClient As New WebDAV(userKey, companyKey, System.Web.HttpContext.Current.Server)
                        ' clientChanged receives the old ID, the new ID, the old name and the new
                        ' name, in that order.
                        webDavClient.clientChanged(vvalue, DefaultclientID, vCname, Defaultcname)
                    Catch ex As Exception

                    End Try
                End If
                ' After the custom fields are saved, each value CFManager reports as changed is
                ' logged as a "CF_Field Updated" event for the company.
                If Not IsNothing(companyData.Item("CF")) Then
                    Dim changedValuesText As String = String.Empty
                    cm.save(companyData.Item("CF"), "Company", companyKeyNew, userKey)
                    For Each fieldSet As String In cm.ChangedValues
                        changedValuesText = "Custom Field " + fieldSet
                        LogEvent(companyKey, userKey, "Company", companyKeyNew, "CF_Field Updated", , changedValuesText, GetCompanyName(companyKeyNew))
                        addChangeValue(glcompanies, "Company", GetUserName(userKey), changedValuesText)
                    Next
                End If
                ' Status events are logged only when an existing company's Active value changes;
                ' an absent Active is taken as 1. Deactivation also logs separate client and
                ' vendor events when the stored ActiveClient or ActiveVendor was 1 or NULL.
                If editCompanyKey > 0 Then
                    'log status changes
                    If originalClientState <> OverrideNull(companyData.Item("Active"), 1) Then
                        If OverrideNull(companyData.Item("Active"), 1) = 1 Then
                            LogEvent(companyKey, userKey, "Company", companyKeyNew, "Updated", , "Company " & companyData.Item("CompanyName") & " was made active", GetUserName(userKey), )
                        Else
                            LogEvent(companyKey, userKey, "Company", companyKeyNew, "Updated", , "Company " & companyData.Item("CompanyName") & " was made not active", GetUserName(userKey), )
                            If row IsNot Nothing Then
                                If OverrideNull(row.Item("ActiveClient"), 1) = 1 Then LogEvent(companyKey, userKey, "Client", companyKeyNew, "Updated", , "Client " & companyData.Item("CompanyName") & " was made not an active client", GetUserName(userKey), )
                                If OverrideNull(row.Item("ActiveVendor"), 1) = 1 Then LogEvent(companyKey, userKey, "Vendor", companyKeyNew, "Updated", , "Vendor " & companyData.Item("CompanyName") & " was made not an active vendor", GetUserName(userKey), )
                            End If
                        End If
                    End If
                End If
            Else
                response("errors") = cm.errors.ToArray
            End If
            ' GL company access is replaced only when updateGLAccess is set and a company key
            ' exists. glAccessdata is an array of objects that each carry GLCompanyKey, as
            ' prepImport builds it.
            If updateGLAccess And companyKeyNew > 0 Then updateGLCompanyAccess(companyData.Item("glAccessdata"), "tCompany", companyKeyNew)
        Catch obe As Exception
            ' Any exception during the save produces the single row error "-100" rather than the
            ' exception text.
            appendError("-100", "row")
        End Try
        Return setResponse()
    End Function

    ''' <summary>
    ''' Appends one change entry, with column name, author and message, to the list it is given.
    ''' </summary>
    Public Sub addChangeValue(ByVal arr As ArrayList, ByVal columnName As String, ByVal modifiedBy As String, ByVal message As String)
        Dim item As New ASObject
        item("columnName") = columnName
        item("modifiedBy") = modifiedBy
        item("message") = message
        arr.Add(item)
    End Sub

    ''' <summary>
    ''' Moves each contact in contactList to the requested company. The UPDATE changes a contact
    ''' only when it belongs to the owner company (OwnerCompanyKey, or CompanyKey when that is NULL)
    ''' and the target company is also owned by it. Otherwise no row changes and no error is raised.
    ''' contactList must be present in parms.
    ''' </summary>
    Public Function updateCompanyContacts(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim companyCompanyKey As Long = OverrideBlank(parms.Item("companyKey"), 0)
        Dim contactList As Array = parms.Item("contactList")

        If Not checkAccess("tCompany", companyCompanyKey) Then _
            Return setResponseAccessDenied()

        If contactList.Length > 0 Then
            For i As Long = 0 To contactList.Length - 1
                Dim contact As ASObject = contactList(i)
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@ContactCompanyKey", companyCompanyKey)
                db.AddParameter("@UserKey", SQLKey(contact.Item("UserKey")))
                db.ExecNonQuery(CommandType.Text, "UPDATE tUser SET CompanyKey = @ContactCompanyKey WHERE UserKey = @UserKey AND " _
                        & "ISNULL(OwnerCompanyKey, CompanyKey) = @CompanyKey AND EXISTS (SELECT 1 FROM tCompany (nolock) WHERE " _
                        & "CompanyKey = @ContactCompanyKey AND OwnerCompanyKey = @CompanyKey)", True)
            Next
        End If
        Return setResponse()

    End Function

    ''' <summary>
    ''' Saves a company with its accounting, card and relationship data. The steps run in a set
    ''' order. New primary and billing contacts are created first. The stored Active value is read,
    ''' and updateData saves the base record and returns the key. Then come the accounting info, the
    ''' divisions, the products, the address and the card. Finally any new contacts are saved again
    ''' with that key.
    ''' </summary>
    Public Function updateEDI(request As ASObject) As ASObject
        Dim ActiveVendor As Long
        Dim ActiveClient As Long
        Dim originalActiveClientCode As Long
        If Not initRequest(request, True) Then Return response

        Dim companyData As ASObject = parms.Item("companyData")

        Dim clientCompanyKey As Long
        Dim format As String
        Dim pcontact As New Contact
        Dim primaryContact As New ASObject
        Dim billingEmailContact As New ASObject
        Dim out As ASObject

        Dim GLCompanykey As Long = 0

        'if a new primary contact has been entered...add it then set the primary contact
        db.RemoveParameters()
        ' New contacts are created before the company save, so that their keys can go into
        ' PrimaryContact and BillingEmailContact. Their CompanyKey is set only in the final step,
        ' once the company key is known.
        If companyData.Item("AddNewPrimaryContact") = 1 Then
            Dim rro As New RemoteObjectRequest(companyKey, userKey)
            Dim cm As New CFManager
            primaryContact.Item("FirstName") = companyData.Item("PrimaryContactFirstName")
            primaryContact.Item("LastName") = companyData.Item("PrimaryContactLastName")
            primaryContact.Item("Email") = companyData.Item("PrimaryContactEmail")
            primaryContact.Item("OwnerCompanyKey") = companyKey
            primaryContact.Item("skip_cf_validation") = True

            ' Add custom fields
            Dim fieldSetKey As Long = cm.getFieldSetKey("Contact", companyKey)
            primaryContact.Item("CF") = cm.loadCF(fieldSetKey, , True, userKey)

            rro.addParam("contactData", primaryContact)
            out = pcontact.updateData(rro)
            ' The new contact's key is read from the data object in the response of
            ' Contact.updateData.
            companyData.Item("PrimaryContact") = out.Item("data")("UserKey")
            primaryContact.Item("UserKey") = out.Item("data")("UserKey")
        End If

        If companyData.Item("AddNewBillingContact") = 1 Then
            Dim rro As New RemoteObjectRequest(companyKey, userKey)
            Dim cm As New CFManager
            billingEmailContact.Item("FirstName") = companyData.Item("BillingContactFirstName")
            billingEmailContact.Item("LastName") = companyData.Item("BillingContactLastName")
            billingEmailContact.Item("Email") = companyData.Item("BillingContactEmail")
            billingEmailContact.Item("OwnerCompanyKey") = companyKey
            billingEmailContact.Item("skip_cf_validation") = True

            ' Add custom fields
            Dim fieldSetKey As Long = cm.getFieldSetKey("Contact", companyKey)
            billingEmailContact.Item("CF") = cm.loadCF(fieldSetKey, , True, userKey)

            rro.addParam("contactData", billingEmailContact)
            out = pcontact.updateData(rro)
            companyData.Item("BillingEmailContact") = out.Item("data")("UserKey")
            billingEmailContact.Item("UserKey") = out.Item("data")("UserKey")
            ' When no primary contact was set, the new billing contact also becomes the primary
            ' contact.
            If OverrideBlank(companyData.Item("PrimaryContact"), 0, "") = 0 Then companyData.Item("PrimaryContact") = out.Item("data")("UserKey")
        End If
        ' The stored Active value is read before updateData overwrites it, so the comparison below
        ' can tell whether the company is being switched off.
        If companyData.Item("CompanyKey") IsNot Nothing Then
            db.RemoveParameters()
            db.AddParameter("companyKey", companyData.Item("CompanyKey"))
            format = "Select Active"
            format &= " from tCompany (nolock)"
            format &= " where CompanyKey = @companyKey"
            originalActiveClientCode = db.ExecScalar(CommandType.Text, format)
        End If
        ' updateData reads the same request. Its response replaces this handler's response, and
        ' its CompanyKey is the key used from here on, including for a newly inserted company.
        response = updateData(request)
        clientCompanyKey = response.Item("CompanyKey")

        If Not errorsExist Then


            ' When Active changes to 0, ActiveClient and ActiveVendor are both forced to 0.
            ' Otherwise they come from companyData. For example, a stored Active of 1 with Active
            ' 0 and ActiveClient 1 submitted sends ActiveClient 0. If Active is absent, both
            ' remain at their initial 0.
            If companyData.Item("Active") IsNot Nothing Then
                If companyData.Item("Active") <> originalActiveClientCode And companyData.Item("Active") = 0 Then
                    ActiveClient = 0
                    ActiveVendor = 0
                Else
                    ActiveClient = companyData.Item("ActiveClient")
                    ActiveVendor = companyData.Item("ActiveVendor")
                End If
            End If

            ' The owner company's preferences supply the defaults for terms percent, days and net
            ' and for the payment terms key when companyData leaves these null.
            Dim preferenceRow As ASObject = getASObjectFromDataRow(GetPreferenceRow(companyKey), False)
            Dim creditCardNumber As String
            ' The stored bank numbers are loaded only for users without purch_viewbankinfo,
            ' because only their blanks need to be replaced.
            Dim storedBankRow As DataRow = If(hasRight("purch_viewbankinfo", True), Nothing, GetCompanyRow(clientCompanyKey))
            Try
                Dim billableClient As Short = CType(OverrideNull(companyData.Item("BillableClient"), _
                    IIf(OverrideBlank(companyData.Item("CustomerID"), 0, "") = 0, 0, 1)), Short)
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", clientCompanyKey)
                db.AddParameter("@OwnerCompanyKey", companyKey)
                db.AddParameter("@ParentCompanyKey", DBValue(companyData.Item("ParentCompanyKey"), 0))
                db.AddParameter("@ParentCompanyDivisionKey", DBValue(companyData.Item("ParentCompanyDivisionKey"), 0))

                db.AddParameter("@ParentCompany", OverrideNull(companyData.Item("ParentCompany"), 0))
                db.AddParameter("@CustomerID", DBValue(companyData.Item("CustomerID")))
                db.AddParameter("@BillableClient", billableClient)
                db.AddParameter("@VendorID", DBValue(companyData.Item("VendorID")))
                ' When Vendor is null, it is 1 whenever VendorID is not blank and 0 otherwise.
                db.AddParameter("@Vendor", OverrideNull(companyData.Item("Vendor"), IIf(OverrideBlank(companyData.Item("VendorID"), "") = "", 0, 1)))
                db.AddParameter("@DefaultSalesAccountKey", DBValue(companyData.Item("DefaultSalesAccountKey"), 0))
                db.AddParameter("@DefaultExpenseAccountKey", DBValue(companyData.Item("DefaultExpenseAccountKey"), 0))
                db.AddParameter("@DefaultAPAccountKey", DBValue(companyData.Item("DefaultAPAccountKey"), 0))
                db.AddParameter("@GetRateFrom", OverrideNull(companyData.Item("GetRateFrom"), 1))
                db.AddParameter("@TimeRateSheetKey", DBValue(companyData.Item("TimeRateSheetKey"), 0))
                db.AddParameter("@HourlyRate", OverrideNull(companyData.Item("HourlyRate"), 0, 4))
                db.AddParameter("@GetMarkupFrom", OverrideNull(companyData.Item("GetMarkupFrom"), 1))
                db.AddParameter("@ItemRateSheetKey", DBValue(companyData.Item("ItemRateSheetKey"), 0))
                db.AddParameter("@ItemMarkup", OverrideNull(companyData.Item("ItemMarkup"), 0, 4))
                db.AddParameter("@IOCommission", OverrideNull(companyData.Item("IOCommission"), 0, 4))
                db.AddParameter("@BCCommission", OverrideNull(companyData.Item("BCCommission"), 0, 4))
                db.AddParameter("@DefaultTeamKey", DBValue(companyData.Item("DefaultTeamKey"), 0))
                db.AddParameter("@Type1099", DBValue(OverrideBlank(companyData.Item("Type1099"), 0, ""), 0))
                db.AddParameter("@Box1099", DBValue(companyData.Item("Box1099")))
                db.AddParameter("@FATCAFilingRequirement", OverrideNull(companyData.Item("FATCAFilingRequirement"), 0))
                ' A masked EIN is not saved over the real one. When EINNumberUpdated is 0, or the
                ' value starts with "******" (for example "******1234"), EINNumberHidden is sent
                ' instead.
                If OverrideNull(companyData.Item("EINNumberUpdated"), 1) = 1 And (Not OverrideBlank(companyData.Item("EINNumber")).StartsWith("******")) Then
                    db.AddParameter("@EINNumber", DBValue(companyData.Item("EINNumber")))
                Else
                    db.AddParameter("@EINNumber", DBValue(companyData.Item("EINNumberHidden")))
                End If
                db.AddParameter("@NextProjectNum", OverrideNull(companyData.Item("NextProjectNum"), 1))
                db.AddParameter("@NextCampaignNum", OverrideNull(companyData.Item("NextCampaignNum"), 1))
                db.AddParameter("@SalesTaxKey", DBValue(companyData.Item("SalesTaxKey"), 0))
                db.AddParameter("@SalesTax2Key", DBValue(companyData.Item("SalesTax2Key"), 0))
                db.AddParameter("@VendorSalesTaxKey", DBValue(companyData.Item("VendorSalesTaxKey"), 0))
                db.AddParameter("@VendorSalesTax2Key", DBValue(companyData.Item("VendorSalesTax2Key"), 0))
                db.AddParameter("@TermsPercent", OverrideNull(companyData.Item("TermsPercent"), OverrideBlank(preferenceRow.Item("TermsPercent"), 0, "", 2), 3))
                db.AddParameter("@TermsDays", OverrideNull(companyData.Item("TermsDays"), OverrideBlank(preferenceRow.Item("TermsDays"), 0)))
                db.AddParameter("@TermsNet", OverrideNull(companyData.Item("TermsNet"), OverrideBlank(preferenceRow.Item("TermsNet"), 0)))
                db.AddParameter("@InvoiceTemplateKey", DBValue(companyData.Item("InvoiceTemplateKey"), 0))
                db.AddParameter("@EstimateTemplateKey", DBValue(companyData.Item("EstimateTemplateKey"), 0))
                db.AddParameter("@EstimateLaborTaxable", DBValue(companyData.Item("EstimateLaborTaxable"), -1))

                db.AddParameter("@ClientDownloaded", OverrideNull(companyData.Item("ClientDownloaded"), 0))
                db.AddParameter("@VendorDownloaded", OverrideNull(companyData.Item("VendorDownloaded"), 0))

                db.AddParameter("@IOBillAt", OverrideNull(companyData.Item("IOBillAt"), 0))
                db.AddParameter("@BCBillAt", OverrideNull(companyData.Item("BCBillAt"), 0))
                db.AddParameter("@PaymentTermsKey", OverrideNull(companyData.Item("PaymentTermsKey"), OverrideBlank(preferenceRow.Item("PaymentTermsKey"), 0, "")))
                db.AddParameter("@DefaultARLineFormat", DBValue(OverrideNull(companyData.Item("DefaultARLineFormat"), -1), -1))
                db.AddParameter("@DefaultFFLineFormat", OverrideBlank(companyData.Item("DefaultFFLineFormat"), 0, ""))
                db.AddParameter("@DefaultMemo", DBValue(companyData.Item("DefaultMemo")))
                db.AddParameter("@DefaultRetainerKey", DBValue(companyData.Item("DefaultRetainerKey"), 0))
                db.AddParameter("@DefaultBillingMethod", OverrideNull(companyData.Item("DefaultBillingMethod"), 1))
                db.AddParameter("@OneInvoicePer", OverrideBlank(companyData.Item("OneInvoicePer"), 0, ""))
                db.AddParameter("@DefaultExpensesNotIncluded", OverrideNull(companyData.Item("DefaultExpensesNotIncluded"), 0))
                db.AddParameter("@OnHold", OverrideNull(companyData.Item("OnHold"), 0))
                db.AddParameter("@Overhead", OverrideNull(companyData.Item("Overhead"), 0))
                db.AddParameter("@OverheadVendor", OverrideNull(companyData.Item("OverheadVendor"), 0))
                db.AddParameter("@GLCompanyKey", DBValue(companyData.Item("GLCompanyKey"), 0))
                db.AddParameter("@OfficeKey", DBValue(companyData.Item("OfficeKey"), 0))

                db.AddParameter("@DBA", DBValue(companyData.Item("DBA")))
                db.AddParameter("@LayoutKey", DBValue(companyData.Item("LayoutKey"), 0))
                db.AddParameter("@CCPayeeName", DBValue(companyData.Item("CCPayeeName")))
                db.AddParameter("@DefaultAPApproverKey", DBValue(companyData.Item("DefaultAPApproverKey"), 0))
                db.AddParameter("@BillingName", DBValue(companyData.Item("BillingName")))

                db.AddParameter("@CCAccepted", OverrideNull(companyData.Item("CCAccepted"), 0))
                db.AddParameter("@AlternatePayerKey", DBValue(companyData.Item("AlternatePayerKey"), 0))
                db.AddParameter("@UseDBAForPayment", OverrideNull(companyData.Item("UseDBAForPayment"), 0))
                db.AddParameter("@OnePaymentPerVoucher", OverrideNull(companyData.Item("OnePaymentPerVoucher"), 0))
                db.AddParameter("@BillingManagerKey", DBValue(companyData.Item("BillingManagerKey"), 0))
                db.AddParameter("@BillingBase", OverrideBlank(companyData.Item("BillingBase"), 0, ""))
                db.AddParameter("@BillingAdjPercent", OverrideBlank(companyData.Item("BillingAdjPercent"), 0, "", 2))
                db.AddParameter("@BillingAdjBase", OverrideBlank(companyData.Item("BillingAdjBase"), 0, ""))
                db.AddParameter("@CurrencyID", DBValue(companyData.Item("CurrencyID")))

                db.AddParameter("@BillingAddressKey", DBValue(OverrideBlank(companyData.Item("BillingAddressKey"), 0, ""), 0))
                db.AddParameter("@BillingEmailContact", DBValue(companyData.Item("BillingEmailContact"), 0))
                db.AddParameter("@TitleRateSheetKey", DBValue(companyData.Item("TitleRateSheetKey"), 0))
                db.AddParameter("@EmailCCToAddress", DBValue(companyData.Item("EmailCCToAddress")))
                db.AddParameter("@EmailACHToAddress", DBValue(companyData.Item("EmailACHToAddress")))
                db.AddParameter("@CCAccountKey", DBValue(companyData.Item("CCAccountKey"), 0))
                db.AddParameter("@LockLaborRate", OverrideNull(companyData.Item("LockLaborRate"), 0))
                db.AddParameter("@LockMarkupFrom ", OverrideNull(companyData.Item("LockMarkupFrom"), 0))
                db.AddParameter("@VCardAccepted", OverrideNull(companyData.Item("VCardAccepted"), 0))
                db.AddParameter("@DefaultARAccountKey", DBValue(companyData.Item("DefaultARAccountKey"), 0))
                db.AddParameter("@ActiveClient", ActiveClient)
                db.AddParameter("@ActiveVendor", ActiveVendor)


                Dim bankAccountNumber As String = OverrideBlank(companyData.Item("BankAccountNumber"), "")
                Dim bankRoutingNumber As String = OverrideBlank(companyData.Item("BankRoutingNumber"), "")
                ' Only non-empty bank numbers are encrypted, so an empty value stays empty until
                ' the stored-row fallback below.
                If bankRoutingNumber.Length > 0 Then bankRoutingNumber = Encrypt(bankRoutingNumber, True)
                If bankAccountNumber.Length > 0 Then bankAccountNumber = Encrypt(bankAccountNumber, True)
                ' getCompany sends the bank numbers blank to a user without purch_viewbankinfo: a blank from such a user keeps the stored ones.
                If storedBankRow IsNot Nothing AndAlso bankRoutingNumber.Length = 0 Then bankRoutingNumber = OverrideNull(storedBankRow("BankRoutingNumber"))
                If storedBankRow IsNot Nothing AndAlso bankAccountNumber.Length = 0 Then bankAccountNumber = OverrideNull(storedBankRow("BankAccountNumber"))
                db.AddParameter("@BankAccountNumber", bankAccountNumber)
                db.AddParameter("@BankRoutingNumber", bankRoutingNumber)
                db.AddParameter("@BankAccountName", DBValue(companyData.Item("BankAccountName")))
                db.AddParameter("@BankAccountTypeKey", DBValue(companyData.Item("BankAccountTypeKey")))

                ' The ACH numbers are always taken from what was submitted and encrypted when
                ' non-empty. There is no stored-value fallback for them.
                Dim achRoutingNumber As String = OverrideBlank(companyData.Item("ACHRoutingNumber"), "")
                Dim achAccountNumber As String = OverrideBlank(companyData.Item("ACHAccountNumber"), "")
                If achRoutingNumber.Length > 0 Then achRoutingNumber = Encrypt(achRoutingNumber, True)
                If achAccountNumber.Length > 0 Then achAccountNumber = Encrypt(achAccountNumber, True)

                db.AddParameter("@ACHAccountType", OverrideBlank(companyData.Item("ACHAccountType"), String.Empty))
                db.AddParameter("@ACHNameOnAccount", OverrideBlank(companyData.Item("ACHNameOnAccount"), String.Empty))
                db.AddParameter("@ACHRoutingNumber", achRoutingNumber)
                db.AddParameter("@ACHAccountNumber", achAccountNumber)

                db.AddParameter("@AllTrackBudgetTasksOnInvoice ", OverrideNull(companyData.Item("AllTrackBudgetTasksOnInvoice"), 0))
                db.AddParameter("@ProjectColor", DBValue(companyData.Item("ProjectColor")))
                db.AddParameter("@IncludeRetainerOnClientWorksheet", OverrideBlank(companyData.Item("IncludeRetainerOnClientWorksheet"), 0, ""))

                db.AddParameter("@ACHEnabled", OverrideBlank(companyData.Item("ACHEnabled"), 0, ""))
                db.AddParameter("@ACHReceipts", OverrideBlank(companyData.Item("ACHReceipts"), 0, ""))
                db.AddParameter("@CCReceipts", OverrideBlank(companyData.Item("CCReceipts"), 0, ""))

                db.AddParameter("@PaymentAddressKey", DBValue(companyData.Item("PaymentAddressKey")))

                db.ExecNonQuery("sptCompanyUpdateAccountingInfo")
                ' A negative return names a duplicate: -1 for the client ID and -2 for the vendor
                ' ID. Any other negative value adds no error here.
                If db.ReturnValue < 0 Then
                    Select Case db.ReturnValue
                        Case -1
                            appendError("This client ID already exists. Please choose a different Client ID.", "row")
                        Case -2
                            appendError("This Vendor ID already exists. Please choose a different Vendor ID.", "row")
                    End Select

                End If


            Catch sqle As SqlException
                appendError(sqle.Message, "row")
                Debug.WriteLine(sqle.Message)
            End Try
            ' update Division Tab 

            If Not IsNothing(companyData.Item("tClientDivision")) Then
                Dim DivejectCommunications As New WJAPP.Modules.Billing.Client
                Dim objectParams As New RemoteObjectRequest(companyKey, userKey)
                objectParams.addParam("clientKey", clientCompanyKey)
                companyData.Item("tClientDivision")("deletedItems") = New ASObject
                companyData.Item("tClientDivision")("updatedItems") = New ASObject

                objectParams.addParam("items", companyData.Item("tClientDivision"))
                DivejectCommunications.updateClientDivisions(objectParams)
            End If
            ' update the Product

            If Not IsNothing(companyData.Item("tClientProduct")) Then
                Dim divejectCommunications As New WJAPP.Modules.Billing.Client
                Dim objectParams As New RemoteObjectRequest(companyKey, userKey)
                objectParams.addParam("clientKey", clientCompanyKey)
                Dim listOfItemsICT As New ASObject
                listOfItemsICT.Add("deletedItems", New ASObject)
                listOfItemsICT.Add("updatedItems", New ASObject)
                listOfItemsICT.Add("insertedItems", companyData.Item("tClientProduct"))
                objectParams.addParam("items", listOfItemsICT)
                divejectCommunications.updateClientProducts(objectParams)
            End If


            ' The address comes from top-level parms companyAddress. Its CompanyKey and EntityKey
            ' are set to the saved company, so that a newly inserted company also gets its
            ' address.
            If parms.ContainsKey("companyAddress") Then
                Dim addressHandler As New Address
                Dim objectParams As New RemoteObjectRequest(companyKey, userKey)
                If companyData.ContainsKey("AddressKey") Then
                    parms.Item("companyAddress")("AddressKey") = companyData.Item("AddressKey")
                End If
                objectParams.Item("parameters") = parms.Item("companyAddress")
                objectParams.Item("parameters")("CompanyKey") = clientCompanyKey
                objectParams.Item("parameters")("EntityKey") = clientCompanyKey
                addressHandler.updateData(objectParams)

            End If
            ' AccountUpdate reports db.ReturnValue as it stands after the accounting, division,
            ' product and address steps.
            response.Add("AccountUpdate", db.ReturnValue)
            ' A card number containing "*" is the masked value getCompany sent, and it is passed
            ' on as "*" alone. Any other non-empty value is encrypted, and an empty value stays
            ' empty.
            creditCardNumber = OverrideBlank(companyData.Item("CCNumber"))
            If creditCardNumber.Length > 0 Then
                If creditCardNumber.IndexOf("*") >= 0 Then
                    creditCardNumber = "*"
                Else
                    creditCardNumber = Encrypt(creditCardNumber, True)
                End If
            End If

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", clientCompanyKey)
            db.AddParameter("@CardHolderName", SqlDbType.VarChar, 250, DBValue(companyData.Item("CardHolderName")))
            db.AddParameter("@CCNumber", SqlDbType.VarChar, 200, DBValue(creditCardNumber))
            db.AddParameter("@ExpMonth", SqlDbType.VarChar, 2, DBValue(companyData.Item("ExpMonth")))
            db.AddParameter("@ExpYear", SqlDbType.VarChar, 2, DBValue(companyData.Item("ExpYear")))
            db.AddParameter("@CVV", SqlDbType.VarChar, 10, DBValue(companyData.Item("CVV")))
            db.ExecNonQuery("sptCompanyUpdateCC")
            response.Add("CreditCardUpdate", db.ReturnValue)
            ' The contacts created at the start are saved again, now carrying the company key,
            ' which links them to the company.
            If companyData.Item("AddNewPrimaryContact") = 1 Then
                Dim rro As New RemoteObjectRequest(companyKey, userKey)
                primaryContact.Item("CompanyKey") = clientCompanyKey
                rro.addParam("contactData", primaryContact)
                out = pcontact.updateData(rro)

            End If

            If companyData.Item("AddNewBillingContact") = 1 Then
                Dim rro As New RemoteObjectRequest(companyKey, userKey)
                billingEmailContact.Item("CompanyKey") = clientCompanyKey
                rro.addParam("contactData", billingEmailContact)
                out = pcontact.updateData(rro)
            End If

        End If
        Return response
    End Function
    ''' <summary>
    ''' Replaces all GL company access rows for one entity. Every existing row for the owner
    ''' company, entity name and key is deleted, and one row is then inserted per array element. An
    ''' empty array leaves the entity with no access rows. A null GLCompanyKey in an element inserts
    ''' 0.
    ''' </summary>
    Private Sub updateGLCompanyAccess(ByVal glcompanies As Array, ByVal entity As String, ByVal entityKey As Long)
        Dim GLCompanykey As Long
        Dim sql As String = ""
        sql = "delete tGLCompanyAccess where CompanyKey = " & companyKey
        sql &= " and Entity = '" & entity & "' "
        sql &= " and EntityKey = " & entityKey
        db.RemoveParameters()
        db.ExecNonQuery(CommandType.Text, sql, True)
        For i As Long = 0 To glcompanies.Length - 1
            Dim glcompany As ASObject = glcompanies(i)
            GLCompanykey = OverrideNull(glcompany.Item("GLCompanyKey"), 0)
            db.RemoveParameters()
            db.AddParameter("@Entity", entity)
            db.AddParameter("@EntityKey", entityKey)
            db.AddParameter("@GLCompanyKey", GLCompanykey)
            db.ExecNonQuery(CommandType.StoredProcedure, "sptGLCompanyAccessInsert", True)
        Next
    End Sub
#End Region

#Region "Delete Data"

    ''' <summary>
    ''' Deletes the company named by parms deletedCompanyKey. A key of 0 or less returns the
    ''' response unchanged. A user without deleteCompanies gets no error, and nothing is deleted.
    ''' </summary>
    Public Function deleteCompany(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim companyCompanyKey As Long = OverrideBlank(parms.Item("deletedCompanyKey"), 0, "")
        If Not companyCompanyKey > 0 Then Return response
        'Verify user has access to module		
        If hasRight("deleteCompanies", True) Then
            'Verify user has access to row
            If Not checkAccess("tCompany", companyCompanyKey) Then Return setResponseAccessDenied()
            deleteCompanyByKey(companyCompanyKey)
        End If

        Return response
    End Function

    ''' <summary>
    ''' This request form reads CompanyKey from parms, checks row access and delegates to the Long
    ''' overload. It returns False on any denial.
    ''' </summary>
    Public Function deleteCompanyByKey(ByVal request As ASObject) As Boolean
        If Not initRequest(request, True) Then Return False
        Dim DeleteCompanyKey As Long = OverrideBlank(parms.Item("CompanyKey"), 0, "")
        If Not checkAccess("tCompany", DeleteCompanyKey) Then Return False
        Return deleteCompanyByKey(DeleteCompanyKey)
    End Function

    ''' <summary>
    ''' Deletes in two passes. The first call to sptCompanyDelete passes DeleteRestrictOnly = 1. Its
    ''' -13 result still allows the deletion, and other negatives stop it: from -1 to -15 they are
    ''' reported as the bare code, and lower ones as an unexpected error. Contacts, opportunities
    ''' and activities are then removed, and the second call passes 0. A failure there reports the
    ''' code minus 100, so -5 becomes "-105".
    ''' </summary>
    Public Function deleteCompanyByKey(ByVal DeleteCompanyKey As Long) As Boolean
        If Not hasRight("deleteCompanies", True) Then Return False
        Dim row As DataRow = GetCompanyRow(DeleteCompanyKey)
        Dim name As String = GetCompanyName(DeleteCompanyKey)
        Dim ownerKey As Long
        Dim userName As String = ""

        If row IsNot Nothing Then
            ownerKey = OverrideNull(row.Item("ContactOwnerKey"), 0)
            If ownerKey > 0 Then userName = GetUserName(ownerKey)
            ' Without editOtherCompanies, only the company's ContactOwnerKey user may delete it. A
            ' company with no stored row skips this ownership check.
            If Not hasRight("editOtherCompanies", True) Then
                'check ownerKey against login user
                If ownerKey <> userKey Then Return False
            End If
        End If

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", DeleteCompanyKey)
        db.AddParameter("@DeleteRestrictOnly", 1)
        db.ExecNonQuery("sptCompanyDelete")

        If db.ErrorCount = 0 Then
            If db.ReturnValue < 0 Then
                If db.ReturnValue <> -13 Then 'if there are associated contacts...try to delete them 
                    If db.ReturnValue >= -15 Then
                        appendError(db.ReturnValue.ToString, "row", , "company")
                    Else
                        appendError(db.ReturnValue & ": " & "An unexpected error occurred when deleting the Company", "row")
                    End If
                    Return False
                End If
            End If
        End If

        'delete the contacts for the company...
        Dim contactHandler As New Contact
        ' These handlers are created directly rather than through a request, so the owner company
        ' and user keys are copied onto them by hand before their delete methods run.
        contactHandler.companyKey = companyKey
        contactHandler.userKey = userKey
        Dim opportunityHandler As New Opportunity
        opportunityHandler.companyKey = companyKey
        opportunityHandler.userKey = userKey
        Dim responses As New Activity
        CType(responses, RemoteObjectHandler).companyKey = companyKey
        CType(responses, RemoteObjectHandler).userKey = userKey

        Try
            contactHandler.deleteAllContactsForACompany(DeleteCompanyKey)
        Catch ex As Exception

        End Try
        Try
            opportunityHandler.deleteAllForACompany(DeleteCompanyKey)
        Catch ex As Exception

        End Try
        Try
            responses.deleteAllForAnEntity("tCompany", DeleteCompanyKey)
        Catch ex As Exception

        End Try

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", DeleteCompanyKey)
        db.AddParameter("@DeleteRestrictOnly", 0)
        db.ExecNonQuery("sptCompanyDelete")

        If db.ErrorCount = 0 Then
            If db.ReturnValue < 0 Then
                ' Codes from -1 to -15, and -20, are shifted by -100 so they can be told apart
                ' from the codes of the first pass. For example, -20 becomes "-120".
                If db.ReturnValue >= -15 Or db.ReturnValue = -20 Then
                    appendError((db.ReturnValue - 100).ToString, "row", , "company")
                Else
                    appendError(db.ReturnValue & ": " & "An unexpected error occurred when deleting the Company", "row")
                End If
                Return False
            Else
                LogEvent(companyKey, userKey, "Company", DeleteCompanyKey, "Deleted", , "Company " & name & " was deleted", , )
                'Also delete the logo if there is one...
                deleteLogoByKey(DeleteCompanyKey, False)
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Deletes every file in the logo folder named "company" plus the key with any extension. Key
    ''' 42, for example, removes both company42.png and company42.jpg. When updateCompany is True,
    ''' the CustomLogo column of that company is also cleared. deleteCompanyByKey passes False.
    ''' </summary>
    Public Sub deleteLogoByKey(ByVal salesCompanyKey As Long, ByVal updateCompany As Boolean)
        Dim physicalPath As String = ""
        physicalPath = LogoPath("", "")
        Try
            Dim fileList() As String = Directory.GetFiles(physicalPath, "company" & salesCompanyKey & ".*")
            For Each fileName As String In fileList
                System.IO.File.Delete(fileName)
            Next
            If updateCompany Then
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, "Update tCompany SET CustomLogo = NULL WHERE CompanyKey = " & salesCompanyKey, True)
            End If
        Catch ex As Exception

        End Try

    End Sub


#End Region
#Region "Update Multiple"
    ''' <summary>
    ''' Sends the owner company's company custom-field definitions, loaded without a record key, so
    ''' that a bulk-edit form can be built from them.
    ''' </summary>
    Public Function getMultipleCompanyCustomFields(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim cfm As New CFManager
        Dim fieldList As New ArrayList
        Dim fieldSetKey As Long = cfm.getFieldSetKey("Company", companyKey)
        Dim result As New ASObject
        result.Item("CF") = cfm.loadCF(fieldSetKey, , , userKey)
        data.Add("company", result)

        Return response
    End Function
    ''' <summary>
    ''' Applies the same field changes to several companies at once. keys is a comma-separated list.
    ''' Each item goes through CLng, so a non-numeric key raises an error that ends up as a row
    ''' error. The list is then rebuilt from the converted numbers before it is used in SQL.
    ''' </summary>
    Public Function updateMultiple(ByVal request As ASObject) As ASObject
        Dim separtor As Array
        Dim format As String
        Dim options As ASObject
        Dim keys As String
        Dim CMFolderKey As Long
        Dim dv As DataView
        Dim changeCompanyOwner As Boolean
        Dim whereCompany As String
        If Not initRequest(request, True) Then Return response

        Try
            options = parms.Item("options")
            keys = parms.Item("keys")
            CMFolderKey = OverrideBlank(options.Item("CMFolderKey"), 0, "")

            separtor = keys.Split(",")
            Dim keyList As New List(Of String)
            For Each selectedKey As Object In separtor
                keyList.Add(CLng(selectedKey).ToString())
            Next
            keys = String.Join(",", keyList)
            For Each selectedKey As Object In separtor
                If Not checkAccess("tCompany", selectedKey) Then Return setResponseAccessDenied()
            Next

            format = "Select CompanyKey, ContactOwnerKey, CMFolderKey, CustomFieldKey from tCompany Where CompanyKey in (" & keys & ")"
            dv = db.ExecuteDataView(CommandType.Text, format)
            ' Without editOtherCompanies, the whole batch is refused with "-200" when any selected
            ' company has another owner. For example, with keys "3,7" where 7 belongs to someone
            ' else, nothing is changed.
            If Not hasRight("editOtherCompanies", True) Then
                dv.RowFilter = "ContactOwnerKey <> " & userKey
                If dv.Count > 0 Then
                    appendError("-200", "row")
                    Return response
                End If
            End If
            'If user owned folder is changing, make sure there are no private user folders
            changeCompanyOwner = False
            ' The target folder is looked up in the user's folder list, with a "No Folder" entry
            ' for key 0 placed in front. A target with a UserKey greater than 0 is a private
            ' folder. Without moveFoldersContacts, moving into it is refused with "-201" when any
            ' selected company now sits in a folder with no UserKey.
            If CType(options.Item("changeCompanyFolder"), Boolean) Then
                Dim folderDP As ArrayList
                Dim noFolder As ASObject = Nothing
                folderDP = New ArrayList(getArrayFromDataTable(WJAPP.Framework.LookupUtils.initLoadTable(
                        "tCMFolderCompany", userKey, companyKey), False))
                noFolder = New ASObject
                noFolder.Item("FolderName") = "No Folder"
                noFolder.Item("CMFolderKey") = 0
                noFolder.Item("Entity") = "tCompany"
                noFolder.Item("FolderType") = "Public"
                noFolder.Item("CanView") = 1
                noFolder.Item("CanAdd") = 1
                folderDP.Insert(0, noFolder)
                Dim prev As ASObject = Nothing
                For Each folder As ASObject In folderDP
                    If folder.Item("CMFolderKey") = CMFolderKey Then
                        prev = folder
                        Exit For
                    End If
                Next

                If Not IsNothing(prev) Then
                    If prev("UserKey") > 0 Then changeCompanyOwner = True
                    ' user owned folder is changing
                    If Not hasRight("moveFoldersContacts", True) Then
                        If OverrideNull(prev.Item("UserKey"), 0) > 0 Then
                            db.RemoveParameters()
                            dv = db.ExecuteDataView(CommandType.Text, "Select CMFolderKey from tCMFolder (nolock) Where ISNULL(UserKey, 0) = 0 and CMFolderKey in " &
                                    "(Select CMFolderKey from tCompany (nolock) Where CompanyKey in (" & keys & "))")
                            If db.Populated Then
                                appendError("-201", "row")
                                Return response
                            End If
                        End If
                    End If
                End If
            End If

            ' Despite its name, whereCompany collects the SET list of the UPDATE. Each chosen
            ' change is joined with ", ". For example, owner and type changes give
            ' "ContactOwnerKey = 12, CompanyTypeKey = 4".
            whereCompany = ""

            If CType(options.Item("changeCompanyOwner"), Boolean) Then
                ' When the target is a private folder, the owner becomes the current user whatever
                ' ContactOwnerKey was sent, so that the owner matches the folder holder.
                If changeCompanyOwner Then 'if user is using their own folder 
                    whereCompany &= "ContactOwnerKey = " & userKey 'then set CompanyContact the same as the folder holder to avoid orphan record
                Else
                    whereCompany &= "ContactOwnerKey = " & SQLValue(options.Item("ContactOwnerKey"), False)
                End If
            End If

            If CType(options.Item("changeAccountManager"), Boolean) Then
                If whereCompany.Length > 0 Then whereCompany = whereCompany & ", "

                ' When AccountManagerKey is Nothing, the value of AccountMangerKey is used
                ' instead.
                whereCompany &= "AccountManagerKey = " & SQLValue(If(options.Item("AccountManagerKey"), options.Item("AccountMangerKey")), False)
            End If
            If CType(options.Item("changeProjectManager"), Boolean) Then
                If whereCompany.Length > 0 Then whereCompany = whereCompany & ", "

                whereCompany &= "ProjectManagerKey = " & SQLValue(options.Item("ProjectManagerKey"), False)

            End If
            If CType(options.Item("changeCompanySalesPerson"), Boolean) Then
                If whereCompany.Length > 0 Then whereCompany = whereCompany & ", "

                whereCompany &= "SalesPersonKey = " & SQLValue(options.Item("SalesPersonKey"), False)
            End If
            If CType(options.Item("changeCompanyFolder"), Boolean) Then
                If whereCompany.Length > 0 Then whereCompany = whereCompany & ", "

                whereCompany &= "CMFolderKey = " & SQLValue(CMFolderKey, 0)
            End If
            If CType(options.Item("changeCompanyType"), Boolean) Then
                If whereCompany.Length > 0 Then whereCompany = whereCompany & ", "

                whereCompany &= "CompanyTypeKey = " & SQLValue(options.Item("CompanyTypeKey"), False)
            End If
            If CType(options.Item("changeCompanySource"), Boolean) Then
                If whereCompany.Length > 0 Then whereCompany = whereCompany & ", "

                whereCompany &= "SourceKey = " & SQLValue(options.Item("SourceKey"), False)
            End If

            If CType(options.Item("changeCompanyActive"), Boolean) Then
                If whereCompany.Length > 0 Then whereCompany = whereCompany & ", "
                ' Deactivating also clears ActiveClient and ActiveVendor, while activating sets
                ' only Active back to 1.
                If options.Item("CompanyActive") = 0 Then
                    whereCompany &= "ActiveClient = 0, ActiveVendor = 0, Active = 0 "
                Else
                    whereCompany &= "Active = 1 "
                End If
            End If

            If CType(options.Item(""), Boolean) Then
                If whereCompany.Length > 0 Then whereCompany = whereCompany & ", "

                whereCompany = whereCompany & " = " & SQLValue(options.Item(""), False)
            End If
            If CType(options.Item(""), Boolean) Then
                If whereCompany.Length > 0 Then whereCompany = whereCompany & ", "

                whereCompany = whereCompany & " = " & SQLValue(options.Item(""), False)
            End If

            ' The UPDATE runs only when at least one change was chosen.
            If whereCompany.Length > 0 Then
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, "Update tCompany Set " & whereCompany & " Where CompanyKey in (" & keys & ")", True)
            End If
            ' GL company access is added per selected company through sptGLCompanyAccessInsert.
            ' Existing rows are not deleted first, unlike in updateGLCompanyAccess.
            If CType(options.Item("changeGLCompanyAccess"), Boolean) Then
                If OverrideBlank(options.Item("GLCompanyKey"), 0, "") > 0 Then
                    For Each selectedKey As Object In separtor
                        db.RemoveParameters()
                        db.AddParameter("@Entity", "tCompany")
                        db.AddParameter("@EntityKey", CLng(selectedKey))
                        db.AddParameter("@GLCompanyKey", options.Item("GLCompanyKey"))
                        db.ExecNonQuery(CommandType.StoredProcedure, "sptGLCompanyAccessInsert", True)
                    Next
                End If
            End If
        Catch ex As Exception
            appendError(ex.Message, "row")
        End Try
        setEndTime()
        Return response

    End Function
#End Region
#Region "Custom Fields Update"
    ''' <summary>
    ''' Bulk-edits custom fields. For every selected company, each field whose change flag (change
    ''' plus FieldDefKey) equals 1 is saved alone in a one-field bundle, and each reported change is
    ''' logged. For example, keys "5,6" with change10 = 1 and change11 = 0 give two saves, field 10
    ''' on company 5 and on company 6.
    ''' </summary>
    Public Function updateCompanyCustomFields(ByVal request As ASObject) As ASObject
        Dim options As ASObject
        Dim keys As String
        Dim editCompanyKey As Long
        Dim separtor As String()
        Dim CF As Object
        Dim fieldChangeName As String
        If Not initRequest(request, True) Then Return response

        If Not hasRight("useCompanies", True) Then Return setResponseAccessDenied()
        options = parms.Item("options")
        keys = parms.Item("keys")
        CF = options.Item("CF")("fields")
        ' When the field list is empty, nothing is checked or saved, and the reply is still
        ' returned through setResponse.
        If CF.Length > 0 Then
            separtor = keys.Split(",")
            For Each selectedKey As String In separtor
                If Not checkAccess("tCompany", CLng(selectedKey)) Then Return setResponseAccessDenied()
            Next
            fieldChangeName = ""
            ' Each key string is converted to the Long editCompanyKey as the loop assigns it.
            For Each editCompanyKey In separtor
                For Each field As Object In CF
                    fieldChangeName = "change" & field("FieldDefKey").ToString()
                    If options.Item(fieldChangeName) = 1 Then
                        Dim changeCF As New CFManager
                        Dim values As New ASObject
                        Dim newValues As New ASObject
                        Dim newFields(0) As ASObject
                        newValues.Item("f" & field("FieldDefKey").ToString()) = options.Item("CF")("values")("f" & field("FieldDefKey").ToString())
                        newFields(0) = field
                        values.Item("values") = newValues
                        values.Item("fields") = newFields
                        values.Item("fieldSetKey") = options.Item("CF")("fieldSetKey")
                        changeCF.save(values, "Company", editCompanyKey, userKey)
                        For Each fieldSet As String In changeCF.ChangedValues
                            LogEvent(companyKey, userKey, "Company", editCompanyKey, "CF_Field Updated", , "Custom Field " & fieldSet, GetCompanyName(editCompanyKey))
                        Next
                    End If
                Next

            Next

        End If
        Return setResponse()
    End Function


#End Region
#Region "Merge"
    ''' <summary>
    ''' Fills the gaps in toContact with values from fromContact. A key is copied only when the
    ''' target holds DBNull there. For example, a DBNull Phone takes the source value, while an
    ''' empty-string Phone is kept. The address keys and CustomFieldKey are never copied.
    ''' </summary>
    Public Sub mergeCompany(ByRef fromContact As ASObject, ByRef toContact As ASObject)
        Dim entry As DictionaryEntry
        For Each entry In fromContact
            Select Case entry.Key
                Case "DefaultAddressKey", "BillingAddressKey", "PaymentAddressKey"
                    'ignore this...some day set it correctly
                Case "CustomFieldKey"
                    'ignore this...need to fix this.
                Case Else
                    If IsDBNull(toContact(entry.Key)) Then toContact(entry.Key) = fromContact(entry.Key)
            End Select
        Next
    End Sub
#End Region
#Region "Import Validation"
    ''' <summary>
    ''' Prepares one import row for the save. Text values are resolved to keys through Functions,
    ''' lengths and formats are checked, and flags are set for updateEDI: AddNewPrimaryContact,
    ''' AddNewBillingContact, glAccessdata and updateGLAccess, tClientDivision and tClientProduct.
    ''' The result is True when the row has no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
        Dim Functions As New GALTEVIO.Framework.Functions
        Dim EstimateLaborTaxable As Long = 0
        Dim GetRateFrom As Long = 0
        Dim GetMarkupFrom As Long = 0

        Dim PrimaryContactKey As Long = 0
        Dim BillingEmailContactKey As Long = 0
        Dim AccountManagerKey As Long = 0
        Dim ContactOwnerKey As Long = 0
        Dim validateChartAccess As Boolean = False
        Dim fullName As String
        Dim row As DataRow = Nothing

        Dim tmpSV As Hashtable = New Hashtable

        With validation
            'gl company access
            validateChartAccess = .rights.RestrictToGLCompany
            ' When the user's rights restrict them to GL companies, the GL company is resolved
            ' only among the ones the user can access.
            If validateChartAccess Then
                .setEntityKey("GLCompanyKey", Functions.ValidGLCompanyRestrict(.companyKey, validation.getFieldValue("GLCompanyKey"), .userKey))
            Else
                .setEntityKey("GLCompanyKey", Functions.ValidGLCompany(.companyKey, validation.getFieldValue("GLCompanyKey")))
            End If
            Dim GLCompanyKey As Long = .getFieldValue("GLCompanyKey", 0)

            .validLength("CompanyName", 200)
            .validLength("PrimaryContact", 100)
            ' The primary contact is matched first by the PrimaryContact text and then by first
            ' name plus " " plus last name. For example, blank PrimaryContact with first name
            ' "Ann" and last name "Lee" finds an existing contact of that name. With no match, any
            ' given name or email sets AddNewPrimaryContact to 1. With nothing given, the flag is
            ' 0 and a PrimaryContact text is cleared to key 0.
            PrimaryContactKey = Functions.validUser(.companyKey, validation.getFieldValue("PrimaryContact"), UserType.Contact)
            If PrimaryContactKey = 0 Then
                fullName = .getFieldValue("PrimaryContactFirstName") & " " & .getFieldValue("PrimaryContactLastName")
                PrimaryContactKey = Functions.validUser(.companyKey, fullName, UserType.Contact)
            End If

            If PrimaryContactKey > 0 Then
                .setEntityKey("PrimaryContact", PrimaryContactKey)
            Else
                .validLength("PrimaryContactFirstName", 50)
                .validLength("PrimaryContactLastName", 50)
                .validLength("PrimaryContactEmail", 100)
                .validEmail("PrimaryContactEmail")
                If .getFieldValue("PrimaryContactFirstName").Length > 0 Or
                    .getFieldValue("PrimaryContactLastName").Length > 0 Or
                    .getFieldValue("PrimaryContactEmail").Length > 0 Then
                    .setFieldValue("AddNewPrimaryContact", 1)

                Else
                    .setFieldValue("AddNewPrimaryContact", 0)
                    If .getFieldValue("PrimaryContact").Length > 0 Then .setEntityKey("PrimaryContact", 0)
                End If
            End If

            ' The billing contact is matched by name only. When no contact is found and a name or
            ' email is given, a new one is flagged, and BillingName is set to the combined name.
            fullName = .getFieldValue("BillingContactFirstName") & " " & .getFieldValue("BillingContactLastName")
            BillingEmailContactKey = Functions.validUser(.companyKey, fullName, UserType.Contact)

            If BillingEmailContactKey > 0 Then
                .setEntityKey("BillingEmailContact", BillingEmailContactKey)
            Else
                .validLength("BillingContactFirstName", 50)
                .validLength("BillingContactLastName", 50)
                .validLength("BillingContactEmail", 100)
                .validEmail("BillingContactEmail")
                If .getFieldValue("BillingContactFirstName").Length > 0 Or
                    .getFieldValue("BillingContactLastName").Length > 0 Or
                    .getFieldValue("BillingContactEmail").Length > 0 Then
                    .setFieldValue("AddNewBillingContact", 1)
                    .setFieldValue("BillingName", fullName)
                Else
                    .setFieldValue("AddNewBillingContact", 0)
                    If .getFieldValue("BillingEmailContact").Length > 0 Then
                        .setEntityKey("BillingEmailContact", Functions.validUser(.companyKey, .getFieldValue("BillingEmailContact"), UserType.Contact))
                    End If
                End If
            End If

            .validLength("SourceKey", 200)
            .setEntityKey("SourceKey", Functions.validCompanySource(.companyKey, .getFieldValue("SourceKey")))

            .validLength("CompanyTypeKey", 50)
            .setEntityKey("CompanyTypeKey", Functions.validCompanyType(.companyKey, .getFieldValue("CompanyTypeKey")))

            .validLength("Phone", 50)
            .validLength("Fax", 50)
            .validLength("Website", 100)
            .validLength("Address1", 100)
            .validLength("Address2", 100)
            .validLength("Address3", 100)
            .validLength("City", 100)
            .validLength("State", 50)
            .validLength("PostalCode", 20)
            .validLength("Country", 50)
            .setEntityKey("AccountManagerKey", Functions.validUser(.companyKey, .getFieldValue("AccountManagerKey"), UserType.User))
            AccountManagerKey = .getFieldValue("AccountManagerKey", 0)
            .setEntityKey("ContactOwnerKey", Functions.validUser(.companyKey, .getFieldValue("ContactOwnerKey"), UserType.User))
            ContactOwnerKey = .getFieldValue("ContactOwnerKey", 0)
            .setEntityKey("BillingManagerKey", Functions.validUser(.companyKey, .getFieldValue("BillingManagerKey"), UserType.User))
            .setEntityKey("ProjectManagerKey", Functions.validUser(.companyKey, .getFieldValue("ProjectManagerKey"), UserType.User))
            ' When no owner resolves, the account manager becomes the owner, and failing that the
            ' importing user. This means the folder check below usually finds an owner.
            If Not ContactOwnerKey > 0 Then
                If AccountManagerKey > 0 Then
                    .setEntityKey("ContactOwnerKey", AccountManagerKey)
                Else
                    .setEntityKey("ContactOwnerKey", .userKey)
                End If
            End If
            ' A folder is resolved against the owner's access, so a folder given without any owner
            ' key is a row error.
            If .getFieldValue("CMFolderKey").Length > 0 Then
                If Not .getFieldValue("ContactOwnerKey", 0) > 0 Then
                    .addRowError("Company Owner is required to determine folder access")
                Else
                    .setFolderEntityKey("CMFolderKey", Functions.validFolderAdd(.getFieldValue("ContactOwnerKey"), .getFieldValue("CMFolderKey"), "tCompany"), "company")
                End If
            End If
            .setEntityKey("SalesPersonKey", Functions.validUser(.companyKey, .getFieldValue("SalesPersonKey"), UserType.User))
            .validBoolean("Active", True)

            .validDate("DateConverted")
            .validLength("CustomerID", 75)
            .validBoolean("BillableClient", False)
            ' A CustomerID implies a billable client, and validBoolean then runs again on the
            ' updated value.
            If .getFieldValue("CustomerID").Length > 0 And .getFieldValue("BillableClient", 0) = 0 Then .setFieldValue("BillableClient", 1)
            .validBoolean("BillableClient", False)
            .validBoolean("Overhead", False)

            .validBoolean("ParentCompany", False)
            ' A parent company with the same name as the company is refused. Otherwise the
            ' parent's name is resolved to its key.
            If Not OverrideBlank(.getFieldValue("CompanyName"), "") = "" And .getFieldValue("CompanyName") = .getFieldValue("ParentCompanyKey") Then
                .addRowError("The parent company cannot be the same as the exiting company")
            Else
                .setEntityKey("ParentCompanyKey", Functions.validCompanyName(.companyKey, .getFieldValue("ParentCompanyKey"), , 0))
            End If

            .validBoolean("ClientDownloaded", False)
            .validNumber("NextProjectNum", 0, False)
            .validNumber("NextCampaignNum", 0, False)

            .setEntityKey("SalesTaxKey", Functions.ValidSalesTax(.companyKey, .getFieldValue("SalesTaxKey")))
            .setEntityKey("SalesTax2Key", Functions.ValidSalesTax(.companyKey, .getFieldValue("SalesTax2Key")))
            .setEntityKey("VendorSalesTaxKey", Functions.ValidSalesTax(.companyKey, .getFieldValue("VendorSalesTaxKey")))
            .setEntityKey("VendorSalesTax2Key", Functions.ValidSalesTax(.companyKey, .getFieldValue("VendorSalesTax2Key")))

            .setEntityKey("DefaultSalesAccountKey", Functions.ValidGLAccount(.companyKey, .getFieldValue("DefaultSalesAccountKey"), GLAccountType.All, , , .userKey))
            .setEntityKey("DefaultARAccountKey", Functions.ValidGLAccount(.companyKey, .getFieldValue("DefaultARAccountKey"), GLAccountType.All, , , .userKey))

            EstimateLaborTaxable = Functions.ValidEstimateLaborTaxable(.getFieldValue("EstimateLaborTaxable"))
            .setEntityKey("EstimateLaborTaxable", EstimateLaborTaxable)
            .setEntityKey("InvoiceTemplateKey", Functions.ValidInvoiceTemplate(.companyKey, .getFieldValue("InvoiceTemplateKey")))
            .setEntityKey("LayoutKey", Functions.ValidLayout(.companyKey, .getFieldValue("LayoutKey"), "billing"))

            .setListEntityKey("DefaultBillingMethod", Functions.validBillingMethod(.getFieldValue("DefaultBillingMethod")))
            .validBoolean("DefaultExpensesNotIncluded", False)

            ' The retainer is resolved only when DefaultBillingMethod resolves to 3, and it is
            ' checked against this company's own key.
            If .getFieldValue("DefaultBillingMethod", 0) = 3 Then
                .setEntityKey("DefaultRetainerKey", Functions.ValidRetainer(.companyKey, .getFieldValue("CompanyKey", 0), .getFieldValue("DefaultRetainerKey")))
            End If
            .setListEntityKey("OneInvoicePer", Functions.validOneInvoicePer(.getFieldValue("OneInvoicePer")))
            ' The line format is checked against OneInvoicePer, with -1 when absent. OneInvoicePer
            ' must therefore be resolved first, and it is.
            .setListEntityKey("DefaultARLineFormat", Functions.validOneLinePer(CInt(.getFieldValue("OneInvoicePer", -1)), .getFieldValue("DefaultARLineFormat"), .companyKey))
            .setListEntityKey("DefaultFFLineFormat", Functions.validFFLineFormat(.getFieldValue("DefaultFFLineFormat")))
            .setEntityKey("PaymentTermsKey", Functions.ValidPaymentTerms(.companyKey, .getFieldValue("PaymentTermsKey")))

            .setEntityKey("BillingBase", Functions.ValidBillingBase(.companyKey, .getFieldValue("BillingBase")))
            .validNumber("BillingAdjPercent", 0, False)
            .setEntityKey("BillingAdjBase", Functions.ValidBillingBaseAdjBase(.companyKey, .getFieldValue("BillingAdjBase")))

            .setEntityKey("EstimateTemplateKey", Functions.ValidEstimateTemplate(.companyKey, .getFieldValue("EstimateTemplateKey")))

            .validLength("CardHolderName", 250)
            .validLength("CCNumber", 200)
            .validLength("ExpMonth", 2)
            .validLength("ExpYear", 2)
            .validLength("CVV", 10)

            .setEntityKey("DefaultTeamKey", Functions.ValidTeamName(.companyKey, .getFieldValue("DefaultTeamKey")))

            ' A negative result for the rate source falls back to the owner company's preference,
            ' or -1. The preference row is kept so that the markup source can reuse it without a
            ' second read.
            GetRateFrom = Functions.validRateFrom(.getFieldValue("GetRateFrom"))
            If GetRateFrom < 0 Then
                row = Functions.GetPreferenceRow(.companyKey)
                GetRateFrom = OverrideBlank(row.Item("GetRateFrom"), -1, "")

            End If
            .setEntityKey("GetRateFrom", GetRateFrom)

            .validNumber("HourlyRate", 0, False)

            .setEntityKey("TimeRateSheetKey", Functions.ValidServiceRateSheet(.companyKey, .getFieldValue("TimeRateSheetKey")))
            .setEntityKey("TitleRateSheetKey", Functions.ValidTitleRateSheet(.companyKey, .getFieldValue("TitleRateSheetKey")))

            GetMarkupFrom = Functions.validMarkupFrom(.getFieldValue("GetMarkupFrom"))
            If GetMarkupFrom < 0 Then
                If row Is Nothing Then row = Functions.GetPreferenceRow(.companyKey)
                GetMarkupFrom = OverrideBlank(row.Item("GetMarkupFrom"), -1, "")
            End If
            .setEntityKey("GetMarkupFrom", GetMarkupFrom)

            .validBoolean("LockLaborRate", False)
            .validBoolean("LockMarkupFrom", False)

            .validNumber("ItemMarkup", 0, False)
            .validNumber("IOCommission", 0, False)
            .validNumber("BCCommission", 0, False)
            .setEntityKey("ItemRateSheetKey", Functions.ValidItemRateSheet(.companyKey, .getFieldValue("ItemRateSheetKey")))
            .setListEntityKey("IOBillAt", Functions.validBillAtType(.getFieldValue("IOBillAt")))
            .setListEntityKey("BCBillAt", Functions.validBillAtType(.getFieldValue("BCBillAt")))

            .setEntityKey("OfficeKey", Functions.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
            .validLength("VendorID", 50)
            ' A VendorID with a blank Vendor column marks the row as a vendor before Vendor is
            ' validated as a Boolean.
            If .getFieldValue("VendorID").Length > 0 And .getFieldValue("Vendor").Length = 0 Then
                .setFieldValue("Vendor", 1)
            End If
            .validBoolean("Vendor", False)
            .validBoolean("OverheadVendor", False)

            .validBoolean("OnHold", False)
            .validBoolean("VendorDownloaded", False)
            .validBoolean("ACHEnabled", False)

            .validNumber("TermsPercent", 0, False)
            .validNumber("TermsDays", 0, False)
            .validNumber("TermsNet", 0, False)

            .setEntityKey("DefaultExpenseAccountKey", Functions.ValidGLAccount(.companyKey, .getFieldValue("DefaultExpenseAccountKey"), GLAccountType.All, , , .userKey))
            .setEntityKey("DefaultAPAccountKey", Functions.ValidGLAccount(.companyKey, .getFieldValue("DefaultAPAccountKey"), GLAccountType.All, , , .userKey))
            .setEntityKey("Type1099", Functions.valid1099Form(.getFieldValue("Type1099")), True)
            If .getFieldValue("Box1099").Length > 0 Then
                If Not Functions.valid1099Box(.getFieldValue("Box1099"), .getFieldValue("Type1099")) Then
                    .addRowError("The value '" & .getFieldValue("Box1099") & "' in field 1099 Box is not valid")
                End If
            End If
            .validLength("EINNumber", 100)
            .validLength("DefaultMemo", 500)
            .setEntityKey("DefaultAPApproverKey", Functions.validUser(.companyKey, .getFieldValue("DefaultAPApproverKey"), UserType.User))
            .setEntityKey("CCAccountKey", Functions.ValidGLAccount(.companyKey, .getFieldValue("CCAccountKey"), GLAccountType.CreditCard))

            .validBoolean("VCardAccepted", False)
            .validBoolean("CCReceipts", False)
            .validBoolean("ACHReceipts", False)
            ' A new company has no named addresses yet. Any payment or billing address text other
            ' than "Main Address" or blank is therefore reset to 0. An existing company resolves
            ' the name among its own addresses.
            If .getFieldValue("CompanyKey", 0) = 0 Then
                If .getFieldValue("PaymentAddressKey") <> "Main Address" And
                    .getFieldValue("PaymentAddressKey") <> "" Then .setEntityKey("PaymentAddressKey", 0)
            Else
                .setEntityKey("PaymentAddressKey", Functions.ValidAddressName(.getFieldValue("CompanyKey", 0), .getFieldValue("PaymentAddressKey")))
            End If

            If .getFieldValue("CompanyKey", 0) = 0 Then
                If .getFieldValue("BillingAddressKey") <> "Main Address" And
                    .getFieldValue("BillingAddressKey") <> "" Then .setEntityKey("BillingAddressKey", 0)
            Else
                .setEntityKey("BillingAddressKey", Functions.ValidAddressName(.getFieldValue("CompanyKey", 0), .getFieldValue("BillingAddressKey")))
            End If
            .validBoolean("CCAccepted", False)
            .validLength("DBA", 200)
            .validBoolean("UseDBAForPayment", False)
            .validBoolean("OnePaymentPerVoucher", False)
            .validEmail("EmailCCToAddress")
            .validEmail("EmailACHToAddress")
            .validLength("BankAccountName", 500)
            .validLength("BankAccountNumber", 500)
            .validLength("BankRoutingNumber", 100)
            .setEntityKey("BankAccountTypeKey", Functions.validBankAccountType(.getFieldValue("BankAccountTypeKey")))
            ' ACHAccountType accepts three values. "business checking" with a space is accepted as
            ' another spelling of businessChecking.
            .addStaticValue(tmpSV, "checking", "checking")
            .addStaticValue(tmpSV, "savings", "savings")
            .addStaticValue(tmpSV, "businessChecking", "businessChecking")
            .addStaticValue(tmpSV, "business checking", "businessChecking")
            .validStaticValue("ACHAccountType", tmpSV)
            .validLength("ACHNameOnAccount", 50)
            .validLength("ACHRoutingNumber", 31)
            .validLength("ACHAccountNumber", 31)
            .validHexColor("ProjectColor")

            ' GL Companies is a semicolon list. Each valid name adds a selected entry, 0 adds a
            ' row error, and other results are skipped. glAccessdata is rewritten on each pass
            ' with the growing list, so "East;West" with both valid ends with two entries and
            ' updateGLAccess True.
            If .columnExists("GLCompanies") Then
                Dim glcompanies As New ArrayList()
                Dim glcompanyList() As String = .getFieldValue("GLCompanies").Split(";")
                Dim companyAccess As ASObject
                For Each glcompany In glcompanyList
                    companyAccess = New ASObject
                    GLCompanyKey = Functions.ValidGLCompany(.companyKey, glcompany)
                    If GLCompanyKey > 0 Then
                        companyAccess.Item("GLCompanyKey") = GLCompanyKey
                        companyAccess.Item("Selected") = 1
                        glcompanies.Add(companyAccess)
                    ElseIf GLCompanyKey = 0 Then
                        .addRowError("The value '" & glcompany & "' in field GL Companies is not a valid GL Company")
                    End If
                    .setFieldValue("glAccessdata", glcompanies.ToArray)
                    .setFieldValue("updateGLAccess", True)
                Next
            End If
            ' Divisions become insert items with temporary negative keys, counting down. For
            ' example, "North;South" gives -1 North and -2 South, so each new item has its own
            ' key.
            If .columnExists("Divisions") Then
                Dim results As New ASObject
                Dim DivisionsList As New ArrayList()
                Dim Divisioncounter As Integer = -1
                Dim DivisionsArray() As String = .getFieldValue("Divisions").Split(";")
                Dim DivisionsAccess As ASObject
                For Each Divisions In DivisionsArray
                    DivisionsAccess = New ASObject
                    DivisionsAccess.Item("ClientDivisionKey") = Divisioncounter
                    DivisionsAccess.Item("Active") = 1
                    DivisionsAccess.Item("DivisionName") = Divisions
                    DivisionsList.Add(DivisionsAccess)
                    Divisioncounter -= 1
                Next
                results.Add("insertedItems", DivisionsList.ToArray)
                .setFieldValue("tClientDivision", results)
            End If

            ' Every product is sent as an insert with the same temporary key of -1.
            If .columnExists("Products") Then
                Dim ProductList As New List(Of ASObject)
                Dim ProductsArray() As String = .getFieldValue("Products").Split(";")
                Dim productAccess As ASObject
                For Each Products In ProductsArray
                    productAccess = New ASObject
                    productAccess.Item("ClientProductKey") = -1
                    productAccess.Item("Active") = 1
                    productAccess.Item("ProductName") = Products
                    ProductList.Add(productAccess)
                Next
                .setFieldValue("tClientProduct", ProductList)
            End If

            ' With MultiCurrency on, the currency code is upper-cased before it is checked. For
            ' example, "eur" is checked as "EUR". A blank code is not checked.
            If .rights.Pref("MultiCurrency") = True Then
                Dim currencyID As String = ""
                currencyID = UCase(.getFieldValue("CurrencyID"))
                If currencyID.Length > 0 Then
                    Dim currencyValidateValue As Long = Functions.validCurrency(.companyKey, currencyID)
                    Select Case currencyValidateValue
                        Case -1
                            .addRowError("Invalid currency")
                        Case -2 'currency allowed but not setup
                            .setFieldValue("CurrencyID", "")
                        Case -3 'check for non existent bank account
                            .addRowError("You must have a bank account for this currency")
                    End Select
                End If
            End If

        End With

        Return Not validation.rowErrorsExist
    End Function
    ''' <summary>
    ''' Checks the required fields on the values prepImport has settled. CompanyName is always
    ''' required, CustomerID is required for a billable client and VendorID for a vendor. A
    ''' CustomerID that made prepImport set BillableClient therefore meets its own requirement.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements IValidation.validateData
        With validation
            .required("CompanyName")
            If OverrideBlank(.getFieldValue("BillableClient"), 0, "") = 1 Then
                .required("CustomerID")
            End If
            If OverrideBlank(.getFieldValue("Vendor"), 0, "") = 1 Then
                .required("VendorID")
            End If
        End With
        Return Not validation.rowErrorsExist
    End Function
#End Region

#Region "Address Validation"
    ''' <summary>
    ''' Sends the company address to the tax service's address resolver. The field names are mapped
    ''' to the lower-case keys it expects. An error goes back as its message and detail joined with
    ''' " - ". Otherwise the first validated address is returned, and neither key is set when no
    ''' validated addresses come back.
    ''' </summary>
    Public Function validateAddress(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        Dim cpAddress As ASObject = parms.Item("companyAddress")
        Dim newAddress As ASObject = New ASObject()
        newAddress("address1") = cpAddress("Address1")
        newAddress("address2") = cpAddress("Address2")
        newAddress("address3") = cpAddress("Address3")
        newAddress("city") = cpAddress("City")
        newAddress("state") = cpAddress("State")
        newAddress("postalCode") = cpAddress("PostalCode")
        newAddress("country") = cpAddress("Country")
        Dim userSession As New GALTEVIO.Framework.DBSession
        userSession.LoadUser(Me.userKey)
        Dim avlClient As New GALTEVIO.Framework.AvalaraAvaTax(companyKey, userKey)
        Dim addrResponse As New GALTEVIO.Framework.AvaTaxResponse(Nothing)
        addrResponse = avlClient.resolveAddress(newAddress)
        If addrResponse.hasError Then
            data("error") = addrResponse.errorMessage & " - " & addrResponse.errorDetailDescription
            Return setResponse()
        End If
        If addrResponse.resp.Item("validatedAddresses") IsNot Nothing Then
            data("validatedAddress") = addrResponse.resp.Item("validatedAddresses")(0)
        End If
        Return setResponse()

    End Function
#End Region
End Class
End Namespace
