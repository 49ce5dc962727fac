' Builds and runs the SQL for two company lookups: client for billable clients and company for
' companies in general, both limited to rows whose OwnerCompanyKey equals companyKey. Each method
' calls initRequest first and reads its options from parms. It then assembles one statement in the
' shared sql field by appending AND clauses, calls execQuery, and returns setResponse, so sql must
' be complete before execQuery runs. Both methods branch on restrictToGLCompany; when it is true,
' joins to the GL company access tables keep only companies linked to a GL company the user can
' reach. The search text comes from dbSafeUpperValue, matched exactly when validateInput is set
' and as a contained substring otherwise.
Imports com.TheSilentGroup.Fluorine

Namespace CommonFunctions
Partial Public Class Lookup
    Inherits RemoteObjectHandler

#Region "Find Company"

    ''' <summary>
    ''' Finds billable clients (BillableClient = 1). Returns key, name, ID, address, layout, primary
    ''' contact and GL company columns, plus ClientFullName built as CustomerID + ' - ' +
    ''' CompanyName.
    ''' </summary>
    Function client(request As ASObject) As ASObject
        ' When initRequest returns False, nothing is queried and the existing response goes back
        ' unchanged.
        If Not initRequest(request) Then Return response

        'sepecial parameter for this user
        Dim parentCompaniesOnly = u.OverrideBlank(parms("parentCompaniesOnly"), False)
        ' Client lookups default to active clients only, unlike company, which defaults activeOnly
        ' to False.
        Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), True)
        Dim includeUseOnly As Boolean = u.OverrideBlank(parms("includeUseOnly"), False)
        ' Zero, the default, means no parent filter. glCompanyKey works the same way but only
        ' filters in the two GL-restricted queries.
        Dim parentClientKey As Int64 = u.OverrideBlank(parms("parentClientKey"), 0)
        Dim glCompanyKey As Int64 = u.OverrideBlank(parms("glCompanyKey"), 0)
        ' Only the exact value "reports" selects the per-user GL query; any other value falls to
        ' the second GL-restricted query.
        Dim searchMode As String = u.OverrideBlank(parms("searchMode"), "reports") 'values = reports or invoicing
        Dim restrictSearchToLabelField As Boolean = u.OverrideBlank(parms("restrictSearchToLabelField"), False)
        ' Only the value "ID" makes a label-restricted search use CustomerID; the default "Name"
        ' and any other value search CompanyName.
        Dim setIDField As String = u.OverrideBlank(parms("setIDField"), "Name")

        'Sort Client Lookup By ID as well
        Dim sortById As Boolean = u.OverrideBlank(parms("sortById"), True)

        ' Three separate statements follow with largely repeated filter blocks, so a new filter
        ' has to be added to each branch to behave the same in all modes.
        If restrictToGLCompany() Then
            If searchMode = "reports" Then
                ' The joins on tUserGLCompanyAccess and tUser tie rows to GL companies this user
                ' can reach, and DISTINCT collapses the repeats these joins produce when a company
                ' is reachable through several GL companies. The GL company columns use the
                ' company's own GL company only when the user has access to it; otherwise they
                ' fall back to the GL company on the user's tUser row.
                sql = "SELECT distinct c.CompanyKey, c.CompanyName, c.CustomerID as ClientID, ParentCompany, " &
                    "    ISNULL(c.BillingAddressKey, c.DefaultAddressKey) as AddressKey, a.AddressName, " &
                    "    c.LayoutKey, l.LayoutName, uc.UserKey as PrimaryContactKey, uc.UserFullName as PrimaryContactName, " &
                    "    ISNULL(gl.GLCompanyKey, glu.GLCompanyKey) AS GLCompanyKey, ISNULL(gl.GLCompanyID, glu.GLCompanyID) AS GLCompanyID, ISNULL(gl.GLCompanyName, glu.GLCompanyName) AS GLCompanyName, c.CustomerID + ' - ' + c.CompanyName as ClientFullName " &
                    " FROM tCompany c (nolock)" _
                    & " INNER JOIN tGLCompanyAccess glca (nolock) on c.CompanyKey = glca.EntityKey AND glca.Entity = 'tCompany' " _
                    & " INNER JOIN tUserGLCompanyAccess uglca (nolock) on glca.GLCompanyKey = uglca.GLCompanyKey" _
                    & " INNER JOIN tUser u (nolock) ON uglca.UserKey = u.UserKey " _
                    & " LEFT JOIN tGLCompany gl (nolock) ON c.GLCompanyKey = gl.GLCompanyKey AND c.GLCompanyKey IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ") " _
                    & " LEFT JOIN tAddress a on ISNULL(c.BillingAddressKey, c.DefaultAddressKey) = a.AddressKey" _
                    & " LEFT JOIN vUserName uc on c.PrimaryContact = uc.UserKey" _
                    & " LEFT JOIN tGLCompany glu (nolock) ON u.GLCompanyKey = glu.GLCompanyKey " _
                    & " LEFT JOIN tLayout l on c.LayoutKey = l.LayoutKey" _
                    & " WHERE c.OwnerCompanyKey = " & companyKey _
                    & " AND c.BillableClient = 1" _
                    & " AND uglca.UserKey = " & userKey

                'populate glcompany
                If glCompanyKey > 0 Then
                    ' A positive key narrows results to companies linked to that one GL company
                    ' through tGLCompanyAccess.
                    sql &= " AND glca.GLCompanyKey = " & glCompanyKey
                End If

                'populate parentCompanySql
                If parentCompaniesOnly Then
                    sql &= " AND c.ParentCompany = 1"
                End If

                'populate active client
                If activeOnly Then
                    sql &= " AND c.ActiveClient = 1"
                End If

                'populate includeUseOnly
                If includeUseOnly Then
                    sql &= " AND ISNULL(c.DoNotUse, 0) = 0"
                End If

                'populate ParentClient
                If parentClientKey > 0 Then
                    ' Returns the parent together with its children: with parentClientKey 42, rows
                    ' where ParentCompanyKey = 42 or CompanyKey = 42 both match.
                    sql &= " and (c.ParentCompanyKey = " & parentClientKey & " OR c.CompanyKey = " & parentClientKey & ")"
                End If

                ' An exact match on the uppercased value is used when validating input; otherwise
                ' a contains search with % wildcards on both sides is used.
                If validateInput Then
                    If restrictSearchToLabelField Then
                        ' With restrictSearchToLabelField set, only one column is compared, chosen
                        ' by setIDField; with the default "Name" this becomes UPPER(c.CompanyName)
                        ' = value.
                        sql &= " AND UPPER(c." & IIf(setIDField = "ID", "CustomerID", "CompanyName") & ") = '" & dbSafeUpperValue & "'"
                    Else
                        sql &= " AND (UPPER(c.CustomerID) = '" & dbSafeUpperValue & "' OR UPPER(c.CompanyName) = '" & dbSafeUpperValue & "')"
                    End If
                Else
                    If restrictSearchToLabelField Then
                        ' For example, value ABC with setIDField "ID" yields UPPER(c.CustomerID)
                        ' LIKE '%ABC%', which matches an ID of XABCY.
                        sql &= " AND UPPER(c." & IIf(setIDField = "ID", "CustomerID", "CompanyName") & ") LIKE '%" & dbSafeUpperValue & "%'"
                    Else
                        sql &= " AND (UPPER(c.CustomerID) LIKE '%" & dbSafeUpperValue & "%' OR UPPER(c.CompanyName) LIKE '%" & dbSafeUpperValue & "%')"
                    End If
                End If

                'Sort Client Lookup By ID as well
                If sortById Then
                    ' CustomerID is the primary sort key, so ID order wins and CompanyName only
                    ' breaks ties.
                    sql &= " ORDER BY c.CustomerID, c.CompanyName"
                Else
                    sql &= " ORDER BY c.CompanyName"
                End If

                ' Runs the statement held in sql; setResponse at the end of the method builds the
                ' reply from it.
                execQuery()
            Else
                'fill sql
                sql = "SELECT distinct c.CompanyKey, c.CompanyName, c.CustomerID as ClientID, ParentCompany, " &
                    "    ISNULL(c.BillingAddressKey, c.DefaultAddressKey) as AddressKey, a.AddressName, " &
                    "    c.LayoutKey, l.LayoutName, u.UserKey as PrimaryContactKey, u.UserFullName as PrimaryContactName, " &
                    "    glc.GLCompanyKey, glc.GLCompanyID, glc.GLCompanyName, c.CustomerID + ' - ' + c.CompanyName as ClientFullName " _
                    & " FROM tCompany c (nolock)" _
                    & " INNER JOIN tGLCompanyAccess glca (nolock) on c.CompanyKey = glca.EntityKey AND glca.Entity = 'tCompany' " _
                    & " LEFT JOIN tGLCompany glc on c.GLCompanyKey = glc.GLCompanyKey" _
                    & " LEFT JOIN tAddress a on ISNULL(c.BillingAddressKey, c.DefaultAddressKey) = a.AddressKey" _
                    & " LEFT JOIN vUserName u on c.PrimaryContact = u.UserKey" _
                    & " LEFT JOIN tLayout l on c.LayoutKey = l.LayoutKey" _
                    & " WHERE c.OwnerCompanyKey = " & companyKey _
                    & " AND c.BillableClient = 1"

                'populate glcompany
                If glCompanyKey > 0 Then
                    ' In this branch any company with a tGLCompanyAccess row qualifies, with no
                    ' join on the user's own GL company access.
                    sql &= " AND glca.GLCompanyKey = " & glCompanyKey
                End If

                'populate parentCompanySql
                If parentCompaniesOnly Then
                    sql &= " AND c.ParentCompany = 1"
                End If

                'populate active client
                If activeOnly Then
                    sql &= " AND c.ActiveClient = 1"
                End If

                'populate includeUseOnly
                If includeUseOnly Then
                    sql &= " AND ISNULL(c.DoNotUse, 0) = 0"
                End If

                'populate ParentClient
                If parentClientKey > 0 Then
                    sql &= " and (c.ParentCompanyKey = " & parentClientKey & " OR c.CompanyKey = " & parentClientKey & ")"
                End If

                ' This branch ignores restrictSearchToLabelField and searches both CustomerID and
                ' CompanyName in every case.
                If validateInput Then
                    sql &= " AND (UPPER(c.CustomerID) = '" & dbSafeUpperValue & "' OR UPPER(c.CompanyName) = '" & dbSafeUpperValue & "')"
                Else
                    sql &= " AND (UPPER(c.CustomerID) LIKE '%" & dbSafeUpperValue & "%' OR UPPER(c.CompanyName) LIKE '%" & dbSafeUpperValue & "%')"
                End If

                'Sort Client Lookup By ID as well
                If sortById Then
                    sql &= " ORDER BY c.CustomerID, c.CompanyName"
                Else
                    sql &= " ORDER BY c.CompanyName"
                End If

                execQuery()
            End If
        Else
            'fill sql
            sql = "SELECT c.CompanyKey, c.CompanyName, c.CustomerID as ClientID, c.ParentCompany, " &
                    "    ISNULL(c.BillingAddressKey, c.DefaultAddressKey) as AddressKey, a.AddressName, " &
                    "    c.LayoutKey, l.LayoutName, u.UserKey as PrimaryContactKey, u.UserFullName as PrimaryContactName, " &
                    "    glc.GLCompanyKey, glc.GLCompanyID, glc.GLCompanyName, c.CustomerID + ' - ' + c.CompanyName as ClientFullName" _
                    & " FROM tCompany c (nolock)" _
                    & " LEFT JOIN tGLCompany glc on c.GLCompanyKey = glc.GLCompanyKey" _
                    & " LEFT JOIN tAddress a on ISNULL(c.BillingAddressKey, c.DefaultAddressKey) = a.AddressKey" _
                    & " LEFT JOIN vUserName u on c.PrimaryContact = u.UserKey" _
                    & " LEFT JOIN tLayout l on c.LayoutKey = l.LayoutKey" _
                    & " WHERE c.OwnerCompanyKey = " & companyKey _
                    & " AND c.BillableClient = 1"

            'populate parentCompanySql
            If parentCompaniesOnly Then
                ' Without GL restriction there are no access joins, so glCompanyKey is not applied
                ' and DISTINCT is not used.
                sql &= " AND c.ParentCompany = 1"
            End If

            'populate active client
            If activeOnly Then
                sql &= " AND c.ActiveClient = 1"
            End If

            'populate includeUseOnly
            If includeUseOnly Then
                sql &= " AND ISNULL(c.DoNotUse, 0) = 0"
            End If

            'populate ParentClient
            If parentClientKey > 0 Then
                sql &= " and (c.ParentCompanyKey = " & parentClientKey & " OR c.CompanyKey = " & parentClientKey & ")"
            End If

            If validateInput Then
                If restrictSearchToLabelField Then
                    sql &= " AND UPPER(c." & IIf(setIDField = "ID", "CustomerID", "CompanyName") & ") = '" & dbSafeUpperValue & "'"
                Else
                    sql &= " AND (UPPER(c.CustomerID) = '" & dbSafeUpperValue & "' OR UPPER(c.CompanyName) = '" & dbSafeUpperValue & "')"
                End If
            Else
                If restrictSearchToLabelField Then
                    sql &= " AND UPPER(c." & IIf(setIDField = "ID", "CustomerID", "CompanyName") & ") LIKE '%" & dbSafeUpperValue & "%'"
                Else
                    sql &= " AND (UPPER(c.CustomerID) LIKE '%" & dbSafeUpperValue & "%' OR UPPER(c.CompanyName) LIKE '%" & dbSafeUpperValue & "%')"
                End If
            End If

            'Sort Client Lookup By ID as well
            If sortById Then
                sql &= " ORDER BY c.CustomerID, c.CompanyName"
            Else
                sql &= " ORDER BY c.CompanyName"
            End If

            execQuery()
        End If

        ' Builds the returned object from the query executed in whichever branch ran.
        Return setResponse()
    End Function

    ''' <summary>
    ''' Finds companies of any kind, vendors included unless excludeVendors is set. Returns only
    ''' CompanyKey, CompanyName and a single ID column, applying ownership and folder rules on top
    ''' of the optional GL restriction.
    ''' </summary>
    Function company(request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' The request parameter alone is not enough: the flag holds only when the parameter is
        ' true and the user is an admin or holds the viewOtherCompanies right.
        Dim viewOtherCompaniesRight As Boolean = u.OverrideBlank(parms("viewOtherCompaniesRight"), False) AndAlso (permissions.Admin OrElse getRight("viewOtherCompanies"))
        Dim useCompanyFolders = u.OverrideBlank(parms("useCompanyFolders"), False)
        Dim companyFolders = u.OverrideBlank(parms("companyFolders"))
        Dim parentCompaniesOnly = u.OverrideBlank(parms("parentCompaniesOnly"), False)
        Dim parentCompanyKey = u.OverrideBlank(parms("parentCompanyKey"), 0)
        Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), False)
        Dim excludeVendors As Boolean = u.OverrideBlank(parms("excludeVendors"), False)
        Dim useCustomeridForVendors As Boolean = u.OverrideBlank(parms("useCustomeridForVendors"), False)

        ' Only numeric folder keys may go into the query
        If useCompanyFolders Then
            Dim folderKey As Long
            ' Keeps only entries that parse as Long before they are spliced into the IN list;
            ' folderKey only receives TryParse's output. For "12, x ,7" the result is "12,7". An
            ' empty string gives "", which later limits results to companies with no folder.
            companyFolders = String.Join(",", companyFolders.Split(","c).Select(Function(k) k.Trim()).Where(Function(k) Long.TryParse(k, folderKey)))
        End If

        ' The row returned for userKey supplies the ClientVendorLogin flag used in both branches.
        Dim dr As DataRow = f.GetUserRow(userKey)

        'restrict to glcompany

        If restrictToGLCompany() Then

            sql = "Select distinct c.CompanyKey, c.CompanyName, "


            If useCustomeridForVendors Then
                sql &= "CustomerID AS 'ID' "
            Else
                ' Vendors show their VendorID and all other companies show CustomerID;
                ' useCustomeridForVendors forces CustomerID for every row.
                sql &= "CASE WHEN c.Vendor = 1 THEN c.VendorID ELSE CustomerID END AS 'ID' "
            End If

            sql &= " from tCompany c (nolock) "

            'join glcompany access table
            sql &= " inner join tGLCompanyAccess glca (nolock) on c.CompanyKey = glca.EntityKey AND glca.Entity = 'tCompany' "

            ' DISTINCT above removes the repeats these two access joins create when a company is
            ' linked to several GL companies the user can access.
            sql &= " inner join tUserGLCompanyAccess uglca (nolock) on glca.GLCompanyKey = uglca.GLCompanyKey"

            sql &= " Where c.OwnerCompanyKey = " & companyKey

            sql &= " and uglca.UserKey = " & userKey

            ' A null or zero ClientVendorLogin marks a normal user; any other value marks a client
            ' vendor login.
            If u.OverrideNull(dr("ClientVendorLogin"), 0) = 0 Then
                'this is a normal user (where client vendor flag is not set for the user)
                If Not viewOtherCompaniesRight And parentCompanyKey = 0 Then
                    ' Without the right and without a parent filter, a normal user sees only
                    ' companies they own or that have no owner. Passing a parentCompanyKey removes
                    ' the ownership filter entirely.
                    sql &= " and (c.ContactOwnerKey = " & userKey & " OR c.ContactOwnerKey is null)"
                End If
            Else
                'client vendors can only see their own companies, regardless of viewOtherCompaniesRight setting
                If parentCompanyKey = 0 Then
                    ' Client vendor logins see only companies they own, with unowned ones
                    ' excluded, unless a parentCompanyKey is given.
                    sql &= " and c.ContactOwnerKey = " & userKey
                End If
            End If

            ' Check for user-folder and company-folder access, if enabled 
            If (useCompanyFolders) Then
                If (companyFolders.Length > 0) Then
                    ' Companies outside any folder stay visible regardless of the list; companies
                    ' in a folder appear only when their folder key is in the filtered list.
                    sql &= " and (c.CMFolderKey is null OR c.CMFolderKey in (" & companyFolders & "))"
                Else
                    sql &= " and c.CMFolderKey is null"
                End If
            End If

            If parentCompanyKey > 0 Then
                ' Matches the parent and its direct children; for example, parentCompanyKey 7
                ' returns CompanyKey 7 and rows with ParentCompanyKey 7.
                sql &= " and (c.ParentCompanyKey = " & parentCompanyKey & " OR c.CompanyKey = " & parentCompanyKey & ")"
            End If

            If parentCompaniesOnly Then
                sql &= " and c.ParentCompany = 1"
            End If

            If activeOnly Then
                ' Uses the Active column, whereas client filters on ActiveClient.
                sql &= " and c.Active = 1"
            End If

            If excludeVendors Then
                ' Drops pure vendors but keeps vendors that are also billable clients; a null
                ' Vendor counts as not a vendor.
                sql &= " and (ISNULL(c.Vendor, 0) = 0 or (ISNULL(c.BillableClient, 0) = 1))"
            End If

            If validateInput Then
                ' Exact-match mode adds no ORDER BY; only the contains search below sorts by name.
                sql &= " and UPPER(c.CompanyName) = '" & dbSafeUpperValue & "' "
            Else
                sql &= " and UPPER(c.CompanyName) like '%" & dbSafeUpperValue & "%' "
                sql &= " Order By c.CompanyName"
            End If

        Else

            ' Applies the same filters as the branch above without the access joins, so column
            ' names are unqualified and DISTINCT is not used.
            sql = "Select CompanyKey, CompanyName, "

            If useCustomeridForVendors Then
                sql &= "CustomerID AS 'ID' "
            Else
                sql &= "CASE WHEN c.Vendor = 1 THEN c.VendorID ELSE CustomerID END AS 'ID' "
            End If

            sql &= "from tCompany c (nolock) Where OwnerCompanyKey = " & companyKey

            If u.OverrideNull(dr("ClientVendorLogin"), 0) = 0 Then
                'this is a normal user (where client vendor flag is not set for the user)
                If Not viewOtherCompaniesRight And parentCompanyKey = 0 Then
                    sql &= " And (ContactOwnerKey = " & userKey & " Or ContactOwnerKey Is null)"
                End If
            Else
                'client vendors can only see their own companies, regardless of viewOtherCompaniesRight setting
                If parentCompanyKey = 0 Then
                    sql &= " And ContactOwnerKey = " & userKey
                End If
            End If

            ' Check for user-folder and company-folder access, if enabled 
            If (useCompanyFolders) Then
                If (companyFolders.Length > 0) Then
                    sql &= " And (CMFolderKey Is null Or CMFolderKey In (" & companyFolders & "))"
                Else
                    sql &= " And CMFolderKey Is null"
                End If
            End If

            If parentCompanyKey > 0 Then
                sql &= " And (ParentCompanyKey = " & parentCompanyKey & " Or CompanyKey = " & parentCompanyKey & ")"
            End If

            If parentCompaniesOnly Then
                sql &= " And ParentCompany = 1"
            End If

            If activeOnly Then
                sql &= " And Active = 1"
            End If

            If excludeVendors Then
                sql &= " And (ISNULL(Vendor, 0) = 0  Or (ISNULL(BillableClient, 0) = 1))"
            End If

            If validateInput Then
                sql &= " And UPPER(CompanyName) = '" & dbSafeUpperValue & "' "
            Else
                sql &= " and UPPER(CompanyName) like '%" & dbSafeUpperValue & "%' "
                sql &= " Order By CompanyName"
            End If

        End If

        ' A single execQuery serves both branches, so sql must be fully assembled by this point.
        execQuery()

        Return setResponse()
    End Function

#End Region

End Class

End Namespace
