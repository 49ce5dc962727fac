' Serves lookup lists of client divisions, client products and items to remote requests, each
' method building a SQL Server SELECT as text from request parameters and the caller's company.
' Every method keeps the same order: initRequest must succeed first, or the already prepared
' response is returned with no query run. Then it reads its parameters, appends clauses to the
' shared sql string, calls execQuery and returns setResponse. Search text enters through value and
' dbSafeUpperValue and is compared against uppercased columns. Item lookups choose one of three
' statement shapes from restrictToGLCompany and searchMode.
Imports GALTEVIO.Framework.Common
Imports System.Web
Imports System.Data.SqlClient

Namespace CommonFunctions

    Partial Public Class Lookup
        Inherits RemoteObjectHandler

        ''' <summary>
        ''' Lists divisions for one client, or for the whole company when no client is given, with a
        ''' per-division product count and optional active and text filters.
        ''' </summary>
        Public Function clientDivision(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response
            ' A clientKey of 0 is the switch between a company-wide list and a single-client list
            ' below.
            Dim clientKey = u.OverrideBlank(parms("clientKey"), 0L, "")
            Dim activeOnly = u.OverrideBlank(parms("activeOnly"), False, "")
            Dim setIDField = u.OverrideBlank(parms("setIDField"), "Name")

            ' ProductCount is a correlated subquery run per division row, so a division with three
            ' tClientProduct rows returns 3, and one with none returns 0 rather than NULL.
            sql = "SELECT ClientDivisionKey, DivisionName, DivisionID, " & _
                         "(select Count(ClientProductKey) from tClientProduct cp (nolock)" & vbCrLf & _
                         "	                WHERE cp.ClientDivisionKey = tClientDivision.ClientDivisionKey)" & vbCrLf & _
                         "	                as ProductCount "
            sql &= "FROM tClientDivision (nolock) "
            ' WHERE

            If clientKey = 0 Then
                ' Only one scope column is used: CompanyKey when clientKey is 0, otherwise
                ' ClientKey alone, so the company is not checked when a client is given.
                sql &= "WHERE CompanyKey = " & companyKey
            Else
                sql &= "WHERE ClientKey = " & clientKey.ToString()
            End If

            ' Appended after the WHERE opened above, so it always follows a scope condition.
            If activeOnly Then
                sql &= " AND Active = 1"
            End If

            ' The gate here is the trimmed value, while the match uses dbSafeUpperValue;
            ' setIDField "Name" searches DivisionName and any other value searches DivisionID.
            If value.Trim().Length > 0 Then
                'search for criteria

                If setIDField = "Name" Then

                    sql &= " AND (UPPER(DivisionName) like '%" & dbSafeUpperValue & "%' "
                    sql &= " OR UPPER(DivisionName) like '%" & dbSafeUpperValue & "%') "
                Else
                    sql &= " AND (UPPER(DivisionID) like '%" & dbSafeUpperValue & "%' "
                    sql &= " OR UPPER(DivisionID) like '%" & dbSafeUpperValue & "%') "

                End If

            End If

            ' execQuery must come after the statement is complete, and setResponse after
            ' execQuery.
            execQuery()

            Return setResponse()
        End Function

        ''' <summary>
        ''' Lists products for a client or company, optionally narrowed to those available to one
        ''' division.
        ''' </summary>
        Public Function clientProduct(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response
            Dim clientKey = u.OverrideBlank(parms("clientKey"), 0L, "")
            Dim clientDivisionKey = u.OverrideBlank(parms("clientDivisionKey"), 0L, "")
            Dim activeOnly = u.OverrideBlank(parms("activeOnly"), False, "")

            sql = "SELECT ClientProductKey, ProductName "
            sql &= "FROM tClientProduct (nolock) "

            If clientKey = 0 Then
                sql &= "WHERE CompanyKey = " & companyKey
            Else
                sql &= "WHERE ClientKey = " & clientKey.ToString()
            End If

            ' Division filtering applies only when a client is given. With clientDivisionKey 0
            ' only products with no division (NULL or 0) are returned. With clientDivisionKey 5
            ' the result holds products with no division plus those of division 5.
            If clientKey > 0 Then
                If clientDivisionKey = 0 Then
                    sql &= " AND isnull(ClientDivisionKey, 0) = 0 "
                Else
                    sql &= " AND ( isnull(ClientDivisionKey,0) = 0 OR ClientDivisionKey = " & clientDivisionKey.ToString() & " ) "
                End If
            End If

            If activeOnly Then
                sql &= " AND Active = 1"
            End If

            ' Matches the text anywhere in ProductName; with blank or all-space value no name
            ' filter is added.
            If value.Trim().Length > 0 Then
                'search for criteria
                sql &= " AND (UPPER(ProductName) like '%" & dbSafeUpperValue & "%' "
                sql &= " OR UPPER(ProductName) like '%" & dbSafeUpperValue & "%') "
            End If

            execQuery()

            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns item rows with expense account, department, formatted name, type description and
        ''' the company's HideExpenseReportItems preference, filtered by type, activity, GL company
        ''' and search text.
        ''' </summary>
        Public Function item(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then
                Return response
            End If

            ' Only the exact string "reports" takes the report branch; any other searchMode takes
            ' the general restricted branch.
            Dim searchMode = u.OverrideBlank(parms("searchMode"), "reports")
            Dim activeOnly = u.OverrideBlank(parms("activeOnly"), False, "")
            Dim glCompanyKey = u.OverrideBlank(parms("glCompanyKey"), 0L, "")
            ' itemType codes as used below: the default -1 adds no type filter, -2 limits to types
            ' 1 and 2, and any value 0 or above must match ItemType exactly.
            Dim itemType = CInt(u.OverrideBlank(parms("itemType"), -1L, ""))
            ' Only a value of 1 hides type 3 items, and only in the two non-report statements; the
            ' report statement has no such filter.
            Dim hideExpenseReportItems = u.OverrideBlank(parms("hideExpenseReportItems"), 0L, "")

            sql = ""

            ' When GL company restriction is on, items are joined to tGLCompanyAccess rows for
            ' entity 'tItem'; otherwise no GL company access table is joined at all.
            If restrictToGLCompany() Then
                '-- get only items if the logged in user has access to the GL Company assigned to the Item
                If searchMode = "reports" Then

                    ' DISTINCT is used because an item with several access rows would otherwise
                    ' appear once per matching row.
                    sql &= "select distinct i.*, gla.AccountNumber AS ExpenseAccountNumber, gla.AccountName AS ExpenseAccountName, gla.GLAccountKey AS ExpenseAccountKey, " & vbCrLf

                    sql &= " CASE " & vbCrLf
                    ' FormattedName joins name and ID with a hyphen: ItemName "Paper" with ItemID
                    ' "P1" gives "Paper-P1", while a NULL or empty ItemID gives just "Paper".
                    sql &= " WHEN ISNULL(i.ItemID, '') <> '' THEN ISNULL(i.ItemName, '') + '-' + ISNULL(i.ItemID, '') " & vbCrLf
                    sql &= " ELSE ISNULL(i.ItemName, '')" & vbCrLf
                    sql &= " END AS FormattedName, " & vbCrLf

                    sql &= " i.ItemType, " & vbCrLf

                    sql &= " i.UseMarkup, " & vbCrLf
                    ' NULL ItemType is treated as 0, and 0 or any code other than 1 to 4 is
                    ' labelled 'Purchase'.
                    sql &= " CASE ISNULL(i.ItemType, 0) " & vbCrLf
                    sql &= " WHEN 1 THEN 'Print' " & vbCrLf
                    sql &= " WHEN 2 THEN 'Broadcast' " & vbCrLf
                    sql &= " WHEN 3 THEN 'Expense Report' " & vbCrLf
                    sql &= " WHEN 4 THEN 'Interactive' " & vbCrLf
                    sql &= " ELSE 'Purchase' " & vbCrLf
                    sql &= " END AS ItemTypeDesc " & vbCrLf
                    sql &= " ,d.DepartmentName " & vbCrLf
                    sql &= " ,p.HideExpenseReportItems " & vbCrLf
                    sql &= " from tItem i (nolock) " & vbCrLf
                    sql &= " inner join tGLCompanyAccess glca (nolock) on i.ItemKey = glca.EntityKey and glca.Entity = 'tItem' " & vbCrLf
                    ' Limits report items to GL companies the current userKey has access to.
                    sql &= " inner join tUserGLCompanyAccess uglca (nolock) on glca.GLCompanyKey = uglca.GLCompanyKey " & vbCrLf
                    sql &= " left outer join tGLAccount gla (nolock) on ISNULL(i.ExpenseAccountKey,0) = gla.GLAccountKey " & vbCrLf
                    sql &= " left outer join tDepartment d (nolock) on i.DepartmentKey = d.DepartmentKey " & vbCrLf
                    sql &= " left outer join tPreference p (nolock) on i.CompanyKey = p.CompanyKey " & vbCrLf
                    sql &= " Where i.CompanyKey = " & companyKey & vbCrLf
                    sql &= " and uglca.UserKey = " & userKey & vbCrLf

                    ' In report mode a glCompanyKey of 0 means any GL company the user can access.
                    If glCompanyKey > 0 Then
                        sql &= " and glca.GLCompanyKey = " & glCompanyKey & vbCrLf
                    End If

                    If activeOnly Then
                        sql &= " AND i.Active = 1" & vbCrLf
                    End If

                    ' Written as a negated comparison so that 0 is an exact filter too, while both
                    ' -1 and -2 skip it.
                    If Not itemType < 0 Then
                        sql &= " AND i.ItemType = " & itemType & vbCrLf
                    End If

                    If itemType = -2 Then  '' ''Both Print/Broadcast
                        sql &= " AND i.ItemType in (1,2) " & vbCrLf
                    End If

                    If dbSafeUpperValue.Length > 0 Then
                        ' With validateInput the text must equal the whole uppercased name or ID;
                        ' otherwise it may occur anywhere in either.
                        If validateInput Then
                            sql &= " AND (" & vbCrLf
                            sql &= "     UPPER(i.ItemName) = '" & dbSafeUpperValue & "' " & vbCrLf
                            sql &= " OR  UPPER(i.ItemID) = '" & dbSafeUpperValue & "' " & vbCrLf
                            sql &= "     )" & vbCrLf
                        Else
                            sql &= " AND ( " & vbCrLf
                            sql &= "      UPPER(i.ItemName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                            sql &= " OR   UPPER(i.ItemID) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                            sql &= "     )" & vbCrLf
                        End If
                    End If
                    ' Sorting by type first groups items by ItemType, then orders by ID and name
                    ' within each group.
                    sql &= " order by i.ItemType, i.ItemID, i.ItemName" & vbCrLf

                Else 'search for everything...most of the places

                    ' Same columns as the report statement, but without the per-user access join,
                    ' so any item linked to the given GL company qualifies.
                    sql &= "select distinct i.*, gla.AccountNumber AS ExpenseAccountNumber, gla.AccountName AS ExpenseAccountName, gla.GLAccountKey AS ExpenseAccountKey, " & vbCrLf

                    sql &= " CASE " & vbCrLf
                    sql &= " WHEN ISNULL(i.ItemID, '') <> '' THEN ISNULL(i.ItemName, '') + '-' + ISNULL(i.ItemID, '') " & vbCrLf
                    sql &= " ELSE ISNULL(i.ItemName, '')" & vbCrLf
                    sql &= " END AS FormattedName, " & vbCrLf

                    sql &= " i.ItemType, " & vbCrLf
                    sql &= " i.UseMarkup, " & vbCrLf

                    sql &= " CASE ISNULL(i.ItemType, 0) " & vbCrLf
                    sql &= " WHEN 1 THEN 'Print' " & vbCrLf
                    sql &= " WHEN 2 THEN 'Broadcast' " & vbCrLf
                    sql &= " WHEN 3 THEN 'Expense Report' " & vbCrLf
                    sql &= " WHEN 4 THEN 'Interactive' " & vbCrLf
                    sql &= " ELSE 'Purchase' " & vbCrLf
                    sql &= " END AS ItemTypeDesc " & vbCrLf

                    sql &= " ,d.DepartmentName " & vbCrLf
                    sql &= " ,p.HideExpenseReportItems " & vbCrLf
                    sql &= " from tItem i (nolock) " & vbCrLf
                    sql &= " inner join tGLCompanyAccess glca (nolock) on i.ItemKey = glca.EntityKey and glca.Entity = 'tItem' " & vbCrLf
                    sql &= " LEFT OUTER JOIN tGLAccount gla (nolock) on ISNULL(i.ExpenseAccountKey,0) = gla.GLAccountKey " & vbCrLf
                    sql &= " left outer join tDepartment d (nolock) on i.DepartmentKey = d.DepartmentKey " & vbCrLf
                    sql &= " left outer join tPreference p (nolock) on i.CompanyKey = p.CompanyKey " & vbCrLf
                    sql &= " Where i.CompanyKey = " & companyKey & vbCrLf

                    ' Unlike report mode, this filter is always added, so the default glCompanyKey
                    ' of 0 matches only access rows whose GLCompanyKey is 0.
                    sql &= " and glca.GLCompanyKey = " & glCompanyKey & vbCrLf
                    If activeOnly Then
                        sql &= " AND i.Active = 1" & vbCrLf
                    End If

                    If Not itemType < 0 Then
                        sql &= " AND i.ItemType = " & itemType & vbCrLf
                    End If

                    If itemType = -2 Then  '' ''Both Print/Broadcast
                        sql &= " AND i.ItemType in (1,2) " & vbCrLf
                    End If

                    ' Excludes type 3 items, which the CASE above labels 'Expense Report'.
                    If hideExpenseReportItems = 1 Then
                        sql &= " AND i.ItemType <> 3 " & vbCrLf
                    End If
                    If dbSafeUpperValue.Length > 0 Then
                        If validateInput Then
                            sql &= " AND (" & vbCrLf
                            sql &= "     UPPER(i.ItemName) = '" & dbSafeUpperValue & "' " & vbCrLf
                            sql &= " OR  UPPER(i.ItemID) = '" & dbSafeUpperValue & "' " & vbCrLf
                            sql &= "     )" & vbCrLf
                        Else
                            sql &= " AND ( " & vbCrLf
                            sql &= "      UPPER(i.ItemName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                            sql &= " OR   UPPER(i.ItemID) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                            sql &= "     )" & vbCrLf
                        End If
                    End If
                    sql &= " order by i.ItemType, i.ItemID, i.ItemName" & vbCrLf

                End If
            Else
                ' With no GL company restriction there is no access join that could repeat rows,
                ' so no DISTINCT is used.
                sql &= "select i.*, gla.AccountNumber AS ExpenseAccountNumber, gla.AccountName AS ExpenseAccountName, gla.GLAccountKey AS ExpenseAccountKey, " & vbCrLf

                sql &= " CASE " & vbCrLf
                sql &= " WHEN ISNULL(i.ItemID, '') <> '' THEN ISNULL(i.ItemName, '') + '-' + ISNULL(i.ItemID, '') " & vbCrLf
                sql &= " ELSE ISNULL(i.ItemName, '')" & vbCrLf
                sql &= " END AS FormattedName, " & vbCrLf

                sql &= " i.ItemType, " & vbCrLf
                sql &= " i.UseMarkup, " & vbCrLf

                sql &= " CASE ISNULL(i.ItemType, 0) " & vbCrLf
                sql &= " WHEN 1 THEN 'Print' " & vbCrLf
                sql &= " WHEN 2 THEN 'Broadcast' " & vbCrLf
                sql &= " WHEN 3 THEN 'Expense Report' " & vbCrLf
                sql &= " WHEN 4 THEN 'Interactive' " & vbCrLf
                sql &= " ELSE 'Purchase' " & vbCrLf
                sql &= " END AS ItemTypeDesc " & vbCrLf

                sql &= " ,d.DepartmentName " & vbCrLf
                sql &= " ,p.HideExpenseReportItems " & vbCrLf
                sql &= " from tItem i (nolock) " & vbCrLf
                sql &= " LEFT OUTER JOIN tGLAccount gla (nolock) on ISNULL(i.ExpenseAccountKey,0) = gla.GLAccountKey " & vbCrLf
                sql &= " left outer join tDepartment d (nolock) on i.DepartmentKey = d.DepartmentKey " & vbCrLf
                sql &= " left outer join tPreference p (nolock) on i.CompanyKey = p.CompanyKey " & vbCrLf
                sql &= " Where i.CompanyKey = " & companyKey & vbCrLf

                If activeOnly Then
                    sql &= " AND i.Active = 1" & vbCrLf
                End If

                If Not itemType < 0 Then
                    sql &= " AND i.ItemType = " & itemType & vbCrLf
                End If


                If itemType = -2 Then  '' ''Both Print/Broadcast
                    sql &= " AND i.ItemType in (1,2) " & vbCrLf
                End If

                ' Applied after the type filters, so with itemType 3 and this flag set the two
                ' conditions together return no rows.
                If hideExpenseReportItems = 1 Then
                    sql &= " AND i.ItemType <> 3 " & vbCrLf
                End If

                ' As in the restricted branches, this filter is added only when there is search text.
                If dbSafeUpperValue.Length > 0 Then
                If validateInput Then
                    sql &= " AND (" & vbCrLf
                    sql &= "     UPPER(i.ItemName) = '" & dbSafeUpperValue & "' " & vbCrLf
                    sql &= " OR  UPPER(i.ItemID) = '" & dbSafeUpperValue & "' " & vbCrLf
                    sql &= "     )" & vbCrLf
                Else
                    sql &= " AND ( " & vbCrLf
                    sql &= "      UPPER(i.ItemName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    sql &= " OR   UPPER(i.ItemID) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    sql &= "     )" & vbCrLf
                End If
                End If

                sql &= " order by i.ItemType, i.ItemID, i.ItemName" & vbCrLf
            End If

            ' Runs the statement built by whichever of the three branches was taken; each branch
            ' ends with the same ORDER BY.
            execQuery()

            Return setResponse()
        End Function

    End Class

End Namespace
