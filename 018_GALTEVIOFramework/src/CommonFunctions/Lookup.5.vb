' Builds and runs a person lookup for a remote client. A single request handler reads optional
' flags and keys from the request parameters, picks one of several query shapes by searchMode, and
' appends filter clauses to the shared sql string. Most branches combine the caller's companyKey,
' the search text in dbSafeUpperValue and optional GL company limits. The search is an exact match
' when validateInput is set and a substring LIKE otherwise. Calls must run in a fixed order:
' initRequest first, then the sql is composed, then execQuery and setResponse are called, and that
' result is returned.
Imports System.Web.Services

Imports GALTEVIO.Framework.ClientCommon
Imports com.TheSilentGroup.Fluorine
Imports com.TheSilentGroup.Fluorine.FluorineFx
Imports com.TheSilentGroup.Fluorine.FluorineFx.Context
Imports System.Data.SqlClient

Namespace CommonFunctions
    Partial Public Class Lookup
        Inherits RemoteObjectHandler

#Region " declarations "


#End Region

#Region " Lookup "

#Region "contact"        
        ''' <summary>
        ''' Returns the list of user or contacts matching search condition.
        ''' modes are:
        ''' allUsers - returns the usernames belong to loggged in user's company
        '''
        '''paramters are:
        '''value - the user input based on which resultset is returned
        '''validateInput - boolean to control if the input value is matched exactly or as part of the name
        ''' activeOnly - bool flag to denote if only active users are to be picked
        ''' </summary>
        ''' <param name="request"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function contact(ByVal request As ASObject) As ASObject

            ' Everything below reads parms and other shared state, so the request is initialised
            ' first. On a False result the current response is returned at once and no query text
            ' is built.
            If initRequest(request) = False Then Return response

            ' searchMode chooses the Case branch below, with "contacts" passed as the fallback. A
            ' mode that matches no Case assigns nothing to sql before execQuery runs.
            Dim searchMode As String = u.OverrideBlank(parms("searchMode"), "contacts")

            ' useContactFolders turns on the CMFolderKey filter in the allUsers, contacts and
            ' companyContactsandStaff branches. folders supplies the comma-separated folder keys
            ' used in that filter.
            Dim useContactFolders As Boolean = u.OverrideBlank(parms("useContactFolders"), False, "")
            Dim folders As String = u.OverrideBlank(parms("folders"))

            ' The folder keys are placed directly inside an SQL IN list, so each entry is reparsed
            ' as a Long and only numeric entries are kept. For example " 12, abc,7" becomes
            ' "12,7". If nothing parses, folders becomes an empty string and the branches fall
            ' back to matching only contacts with no folder.
            If Not String.IsNullOrEmpty(folders) Then
                Dim folderKeys As New List(Of String)
                For Each folderKey As String In folders.Split(","c)
                    Dim parsedKey As Long
                    ' Writing parsedKey back with ToString normalises each key, so " 007 " is
                    ' emitted as "7".
                    If Long.TryParse(folderKey.Trim(), parsedKey) Then folderKeys.Add(parsedKey.ToString())
                Next
                ' Rejoining with commas and no spaces gives the exact text spliced between the
                ' brackets of "CMFolderKey in (...)".
                folders = String.Join(",", folderKeys)
            End If

            ' The request can only ask to see other owners' contacts; the flag takes effect only
            ' for Admin or ClientLogin users or holders of the viewOtherContacts right. AndAlso
            ' skips the rights check when the request does not ask. When the result is False, the
            ' contact branches add an OwnerKey = userKey clause so that only the caller's own
            ' contacts are returned.
            Dim viewOtherContactsRight As Boolean = u.OverrideBlank(parms("viewOtherContactsRight"), False, "") AndAlso (permissions.Admin OrElse permissions.ClientLogin OrElse getRight("viewOtherContacts"))
            Dim requireCompany As Boolean = u.OverrideBlank(parms("requireCompany"), False, "")
            ' restictCompanyKey narrows the contacts, billingContacts and companyContactsandStaff
            ' branches to one company. In the contacts branch, 0 means no company clause is added,
            ' but billingContacts and companyContactsandStaff splice the value in whatever it is.
            Dim restictCompanyKey As Long = u.OverrideBlank(parms("restictCompanyKey"), 0L, "")
            Dim activeOnly As Boolean = u.OverrideBlank(parms("activeOnly"), False, "")
            Dim fullUsersOnly As Boolean = u.OverrideBlank(parms("fullUsersOnly"), False, "")

            ' Each key feeds only certain branches. projectKey is used by usersAndTeam and
            ' projectTeam, taskKey by taskUserOnly, glAccountKey by ccUsers, and serviceKey by the
            ' users modes when filterService is set.
            Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0L, "")
            Dim taskKey As Long = u.OverrideBlank(parms("taskKey"), 0L, "")
            Dim glAccountKey As Long = u.OverrideBlank(parms("glAccountKey"), 0L, "")
            Dim serviceKey As Long = u.OverrideBlank(parms("serviceKey"), 0L, "")
            Dim filterService As Boolean = u.OverrideBlank(parms("filterService"), False, "")

            ' When filterService is set but serviceKey is 0, currentUserKey selects users who
            ' share at least one tUserService service with that user.
            Dim currentUserKey As Long = u.OverrideBlank(parms("currentUserKey"), 0L, "")
            Dim entityKey As Long = u.OverrideBlank(parms("entityKey"), 0L, "")

            ' securityRights is a pipe-separated list of right names. In the users and staff
            ' branches each element adds its own AND clause; names with no matching Case add
            ' nothing.
            Dim securityRights As Array = Split(u.OverrideBlank(parms("securityRights"), ""), "|", -1, CompareMethod.Text)
            Dim includeParentCompany As Boolean = u.OverrideBlank(parms("includeParentCompany"), False, "")
            Dim includeSiblingCompanies As Boolean = u.OverrideBlank(parms("includeSiblingCompanies"), False, "")
            Dim includeOnlyWithUserID As Boolean = u.OverrideBlank(parms("includeOnlyWithUserID"), True, "")
            Dim includeDefaultService As Boolean = u.OverrideBlank(parms("includeDefaultService"), False, "")
            Dim includeEmployees As Boolean = u.OverrideBlank(parms("includeEmployees"), False, "")
            Dim prjAccessAny As Boolean = u.OverrideBlank(parms("prjAccessAny"), False, "")
            Dim applySecurityLevel As Boolean = u.OverrideBlank(parms("applySecurityLevel"), False, "")
            Dim onlyApprovalUsers As Boolean = u.OverrideBlank(parms("onlyApprovalUsers"), False, "")

            ' entityKey serves as a fallback for currentUserKey. With entityKey 42 and
            ' currentUserKey 0, the service-sharing filters below use 42; an explicit
            ' currentUserKey always wins.
            If entityKey > 0 And currentUserKey = 0 Then currentUserKey = entityKey

            Select Case searchMode
                Case "allUsers"
                    'allUsers displays these users from vUserName type view that are from my company, or whose company I own
                    'these are user records from users, contact, and time tables
                    'because users from other companies are not people my company can use in projects, assignments, bills to etc
                    sql = "Select * from vUserName (nolock) Where (OwnerCompanyKey = " & companyKey & vbCrLf
                    ' allUsers keeps rows owned by the caller's company or belonging to it. The
                    ' closing bracket here makes every later AND apply to both alternatives.
                    sql &= " OR CompanyKey = " & companyKey & ")" & vbCrLf

                    ' Contacts without a folder always pass this filter. With a folder list, rows
                    ' in the listed folders also pass; with an empty list, only folderless rows
                    ' remain.
                    If useContactFolders = True Then
                        If folders.Length > 0 Then
                            sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folders & "))" & vbCrLf
                        Else
                            sql &= " AND CMFolderKey is null" & vbCrLf
                        End If
                    End If

                    ' Without the right to view other contacts, the caller sees only rows they
                    ' own.
                    If viewOtherContactsRight = False Then
                        sql &= " AND OwnerKey = " & userKey & vbCrLf
                    End If

                    ' The search text is compared with upper-cased UserName, CompanyName and
                    ' Email, so a row matches on any one of the three. validateInput needs a
                    ' whole-value match, while the else branch wraps the text in % so a match
                    ' anywhere counts.
                    If validateInput Then
                        sql &= " AND (UPPER(UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                        sql &= "  OR  UPPER(CompanyName) = '" & dbSafeUpperValue & "' " & vbCrLf
                        sql &= "  OR  UPPER(Email) = '" & dbSafeUpperValue & "') " & vbCrLf
                    Else
                        sql &= " AND (UPPER(UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                        sql &= "  OR  UPPER(CompanyName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                        sql &= "  OR  UPPER(Email) like '%" & dbSafeUpperValue & "%') " & vbCrLf
                    End If
                    ' ISNULL turns a null name into length 0, so rows whose UserName is null,
                    ' empty or one character long are dropped.
                    sql &= " AND LEN(ISNULL(UserName, '')) > 1" & vbCrLf

                    If activeOnly Then
                        sql &= " AND Active = 1" & vbCrLf
                    End If
                    ' With GL company restriction on, a row is kept only if its tGLCompanyAccess
                    ' entries (Entity 'tUser') share a GL company with one listed for the caller
                    ' in tUserGLCompanyAccess.
                    If restrictToGLCompany() Then
                        sql &= " And UserKey in ( " & vbCrLf
                        sql &= " select distinct contact.EntityKey " & vbCrLf
                        sql &= " from            tGLCompanyAccess contact (nolock) " & vbCrLf
                        sql &= " inner join      tUserGLCompanyAccess me (nolock) on contact.GLCompanyKey = me.GLCompanyKey " & vbCrLf
                        sql &= " where           me.UserKey = " & userKey & vbCrLf
                        sql &= " and             contact.Entity = 'tUser' " & vbCrLf
                        sql &= " ) " & vbCrLf
                    End If

                    sql &= " Order By UserName" & vbCrLf

                Case "currentlyAssignedUsers"
                    ' The derived table collects each distinct UserKey with an assignment on any
                    ' project of the caller's company, then joins back to vUserName for the
                    ' display columns.
                    sql = "select u.* " & vbCrLf
                    sql &= "from (select distinct a.UserKey " & vbCrLf
                    sql &= " from tAssignment a (nolock) inner join tProject p (nolock) on a.ProjectKey = p.ProjectKey " & vbCrLf
                    sql &= "where  p.CompanyKey = " & companyKey & vbCrLf
                    ' This GL filter applies to the project's GL company, not the user's. A
                    ' project with a null GL company counts as 0 and passes only if the caller has
                    ' an access row for GLCompanyKey 0.
                    If restrictToGLCompany() Then
                        sql &= "and isnull(p.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")" & vbCrLf
                    End If

                    sql &= ") as assigned " & vbCrLf
                    sql &= " inner join vUserName u (nolock) on assigned.UserKey = u.UserKey " & vbCrLf
                    sql &= " where LEN(ISNULL(u.UserName, '')) > 1 " & vbCrLf
                    If validateInput Then
                        ' Unlike allUsers, this branch searches only UserName, not company name or
                        ' email.
                        sql &= "   AND UPPER(u.UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                    Else
                        sql &= "   AND UPPER(u.UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    End If

                    If activeOnly Then
                        sql &= "   AND u.Active = 1" & vbCrLf
                    End If

                    sql &= "   order by u.UserName " & vbCrLf

                Case "contacts"
                    ' Both keys stay 0 unless their include flag is set. A 0 parentCompanyKey
                    ' later turns off the parent-company alternative.
                    Dim parentCompanyKey As Long = 0
                    Dim selfAndParent As Long = 0
                    If includeParentCompany Then
                        ' The company row for restictCompanyKey supplies ParentCompanyKey. When no
                        ' row comes back, parentCompanyKey stays 0.
                        Dim drC As DataRow = f.GetCompanyRow(restictCompanyKey)
                        If Not drC Is Nothing Then
                            parentCompanyKey = u.OverrideNull(drC("ParentCompanyKey"), 0L)
                        End If
                    End If
                    If includeSiblingCompanies = True Then
                        ' selfAndParent is compared against ParentCompanyKey below, so with this
                        ' flag the rows of companies whose parent is restictCompanyKey are also
                        ' admitted.
                        selfAndParent = restictCompanyKey
                    End If

                    sql = "Select * from vUserName (nolock) Where"
                    ' With includeEmployees, the query opens "(CompanyKey = companyKey Or (" and
                    ' every clause up to the matching "))" becomes the second alternative. Rows of
                    ' the caller's own company therefore bypass the folder, owner, search and
                    ' company clauses appended in between.
                    If includeEmployees = True Then
                        sql &= " (CompanyKey = " & companyKey & " Or (" & vbCrLf
                    End If
                    ' Without includeEmployees, this owner-company test is the first condition,
                    ' and the folder, owner, search and company clauses that follow apply to every
                    ' row.
                    sql &= " OwnerCompanyKey = " & companyKey & vbCrLf

                    If useContactFolders = True Then
                        If folders.Length > 0 Then
                            sql &= " And (CMFolderKey Is null Or CMFolderKey in (" & folders & "))" & vbCrLf
                        Else
                            sql &= " And CMFolderKey Is null" & vbCrLf
                        End If
                    End If

                    If viewOtherContactsRight = False Then
                        sql &= " And OwnerKey = " & userKey & vbCrLf
                    End If

                    If validateInput Then
                        sql &= " And (UPPER(UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                        sql &= "  OR  UPPER(CompanyName) = '" & dbSafeUpperValue & "' " & vbCrLf
                        sql &= "  OR  UPPER(Email) = '" & dbSafeUpperValue & "') " & vbCrLf
                    Else
                        sql &= " AND (UPPER(UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                        sql &= "  OR  UPPER(CompanyName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                        sql &= "  OR  UPPER(Email) like '%" & dbSafeUpperValue & "%') " & vbCrLf
                    End If
                    sql &= " AND LEN(ISNULL(UserName, '')) > 1" & vbCrLf
                    ' Worked example: with restictCompanyKey 10, its parent 5, and both include
                    ' flags set, the clause is "AND (CompanyKey = 10 OR ParentCompanyKey = 10 OR
                    ' CompanyKey = 5)". With restictCompanyKey 0 and no parent found, neither path
                    ' adds a company clause.
                    If requireCompany Then
                        ' The And operator evaluates both sides, but both are plain comparisons,
                        ' so there is no side effect to avoid.
                        If parentCompanyKey > 0 And includeParentCompany Then
                            If includeSiblingCompanies Then
                                sql &= "AND (CompanyKey = " & restictCompanyKey & " OR ParentCompanyKey = " & selfAndParent & _
                                        " OR CompanyKey = " & parentCompanyKey & ")" & vbCrLf
                            Else
                                sql &= "AND (CompanyKey = " & restictCompanyKey & " OR CompanyKey = " & parentCompanyKey & ")" & vbCrLf
                            End If
                        Else
                            If includeSiblingCompanies Then
                                If restictCompanyKey > 0 Then
                                    sql &= "AND (CompanyKey = " & restictCompanyKey & " OR ParentCompanyKey = " & selfAndParent & ")" & vbCrLf
                                End If
                            Else
                                If restictCompanyKey > 0 Then
                                    sql &= " AND CompanyKey = " & restictCompanyKey & vbCrLf
                                End If
                            End If
                        End If
                    Else
                        ' Without requireCompany, every company clause is guarded by
                        ' restictCompanyKey > 0, so a missing key leaves results spanning all
                        ' owned companies.
                        If restictCompanyKey > 0 Then
                            If parentCompanyKey > 0 And includeParentCompany Then
                                If includeSiblingCompanies Then
                                    sql &= "AND (CompanyKey = " & restictCompanyKey & " OR ParentCompanyKey = " & selfAndParent & _
                                           " OR CompanyKey = " & parentCompanyKey & ")" & vbCrLf
                                Else
                                    sql &= "AND (CompanyKey = " & restictCompanyKey & " OR CompanyKey = " & parentCompanyKey & ")" & vbCrLf
                                End If
                            Else
                                If includeSiblingCompanies Then
                                    sql &= "AND (CompanyKey = " & restictCompanyKey & " OR ParentCompanyKey = " & selfAndParent & ")" & vbCrLf
                                Else
                                    sql &= " AND CompanyKey = " & restictCompanyKey & vbCrLf
                                End If
                            End If
                        End If
                    End If

                    ' These closing brackets pair with the text opened under includeEmployees
                    ' above. The two blocks must stay in step, or the query becomes unbalanced.
                    If includeEmployees = True Then
                        sql &= "))" & vbCrLf
                    End If

                    ' This clause sits after the closing brackets, so it applies to employees as
                    ' well as contacts.
                    If activeOnly Then
                        sql &= " AND Active = 1" & vbCrLf
                    End If

                    If restrictToGLCompany() Then
                        sql &= " And UserKey in ( " & vbCrLf
                        sql &= " select distinct contact.EntityKey " & vbCrLf
                        sql &= " from            tGLCompanyAccess contact (nolock) " & vbCrLf
                        sql &= " inner join      tUserGLCompanyAccess me (nolock) on contact.GLCompanyKey = me.GLCompanyKey " & vbCrLf
                        sql &= " where           me.UserKey = " & userKey & vbCrLf
                        sql &= " and             contact.Entity = 'tUser' " & vbCrLf
                        sql &= " ) " & vbCrLf
                    End If

                    ' app 2902 (ORDER Ticket 205089)
                    If onlyApprovalUsers = True Then
                        ' Keeps users whose TimeApprover or BackupApprover is the caller, plus the
                        ' caller's own row.
                        sql &= " AND (UserKey IN (SELECT UserKey FROM tUser WHERE TimeApprover = " & userKey.ToString() & " OR BackupApprover = " & userKey.ToString() & ") OR UserKey = " & userKey.ToString() & ")"
                    End If

                    sql &= " Order By UserName" & vbCrLf

                ' Both modes share the base query. fullUsersOnly widens it from the caller's
                ' company to also include owned records with ClientVendorLogin = 0.
                ' includeDefaultService joins tUser and tService to add ServiceKey and
                ' Description, and the left join keeps users who have no default service.
                Case "users", "usersAndTeam"
                    If fullUsersOnly = True Then
                        If includeDefaultService = True Then
                            ' The service filter is chosen in order: a positive serviceKey keeps
                            ' users holding that service, otherwise a positive currentUserKey
                            ' keeps users sharing any of that user's services, otherwise no
                            ' service filter is added.
                            If filterService = True Then
                                If serviceKey > 0 Then
                                    sql = "Select v.*, u.DefaultServiceKey as ServiceKey, s.Description from vUserName v (nolock)" & _
                                        " inner join tUser u (nolock) on v.UserKey = u.UserKey" & _
                                        " left join tService s (nolock) on u.DefaultServiceKey = s.ServiceKey" & _
                                        " Where (v.CompanyKey = " & companyKey & " Or ( v.OwnerCompanyKey = " & companyKey & "  AND v.ClientVendorLogin = 0)) " & vbCrLf

                                    ' The UserID and UserName checks appear in every variant, so
                                    ' contact-only records without a login are always excluded
                                    ' from these modes.
                                    sql &= " And v.UserID is not null" & vbCrLf     ' only full users
                                    sql &= " And v.UserName is not null" & vbCrLf   ' this is a problem because of contacts
                                    sql &= " And v.UserKey in ( select UserKey from tUserService (nolock) where ServiceKey = " & serviceKey & ") " & vbCrLf
                                Else
                                    If currentUserKey > 0 Then
                                        sql = "Select v.*, u.DefaultServiceKey as ServiceKey, s.Description from vUserName v (nolock)" & _
                                            " inner join tUser u (nolock) on v.UserKey = u.UserKey" & _
                                            " left join tService s (nolock) on u.DefaultServiceKey = s.ServiceKey" & _
                                            " Where (v.CompanyKey = " & companyKey & " Or ( v.OwnerCompanyKey = " & companyKey & "  AND v.ClientVendorLogin = 0)) " & vbCrLf

                                        sql &= " And v.UserID is not null" & vbCrLf     ' only full users
                                        sql &= " And v.UserName is not null" & vbCrLf   ' this is a problem because of contacts
                                        sql &= " And v.UserKey in ( select distinct(UserKey) from tUserService (nolock) where ServiceKey in ( select ServiceKey from tUserService (nolock) where  UserKey = " & currentUserKey & ")) " & vbCrLf
                                    Else
                                        sql = "Select v.*, u.DefaultServiceKey as ServiceKey, s.Description from vUserName v (nolock)" & _
                                            " inner join tUser u (nolock) on v.UserKey = u.UserKey" & _
                                            " left join tService s (nolock) on u.DefaultServiceKey = s.ServiceKey" & _
                                            " Where (v.CompanyKey = " & companyKey & " Or ( v.OwnerCompanyKey = " & companyKey & "  AND v.ClientVendorLogin = 0)) " & vbCrLf

                                        sql &= " And v.UserID is not null" & vbCrLf     ' only full users
                                        sql &= " And v.UserName is not null" & vbCrLf   ' this is a problem because of contacts
                                    End If

                                End If
                            Else
                                sql = "Select v.*, u.DefaultServiceKey as ServiceKey, s.Description from vUserName v (nolock)" & _
                                        " inner join tUser u (nolock) on v.UserKey = u.UserKey" & _
                                        " left join tService s (nolock) on u.DefaultServiceKey = s.ServiceKey" & _
                                        " Where (v.CompanyKey = " & companyKey & " Or ( v.OwnerCompanyKey = " & companyKey & "  AND v.ClientVendorLogin = 0)) " & vbCrLf

                                sql &= " And v.UserID is not null" & vbCrLf     ' only full users
                                sql &= " And v.UserName is not null" & vbCrLf   ' this is a problem because of contacts
                            End If

                        Else
                            If filterService = True Then
                                If serviceKey > 0 Then
                                    sql = "Select * from vUserName v (nolock)" & _
                                        " Where (v.CompanyKey = " & companyKey & " Or ( v.OwnerCompanyKey = " & companyKey & "  AND v.ClientVendorLogin = 0)) " & vbCrLf

                                    sql &= " And v.UserID is not null" & vbCrLf     ' only full users
                                    sql &= " And v.UserName is not null" & vbCrLf   ' this is a problem because of contacts
                                    sql &= " And v.UserKey in ( select UserKey from tUserService (nolock) where ServiceKey = " & serviceKey & ") " & vbCrLf
                                Else
                                    If currentUserKey > 0 Then
                                        sql = "Select * from vUserName v (nolock)" & _
                                            " Where (v.CompanyKey = " & companyKey & " Or ( v.OwnerCompanyKey = " & companyKey & "  AND v.ClientVendorLogin = 0)) " & vbCrLf

                                        sql &= " And v.UserID is not null" & vbCrLf     ' only full users
                                        sql &= " And v.UserName is not null" & vbCrLf   ' this is a problem because of contacts
                                        sql &= " And v.UserKey in ( select distinct(UserKey) from tUserService (nolock) where ServiceKey in ( select ServiceKey from tUserService (nolock) where  UserKey = " & currentUserKey & ")) " & vbCrLf
                                    Else
                                        sql = "Select * from vUserName v (nolock)" & _
                                        " Where (v.CompanyKey = " & companyKey & " Or ( v.OwnerCompanyKey = " & companyKey & "  AND v.ClientVendorLogin = 0)) " & vbCrLf

                                        sql &= " And v.UserID is not null" & vbCrLf     ' only full users
                                        sql &= " And v.UserName is not null" & vbCrLf   ' this is a problem because of contacts
                                    End If
                                End If
                            Else
                                sql = "Select * from vUserName v (nolock)" & _
                                    " Where (v.CompanyKey = " & companyKey & " Or ( v.OwnerCompanyKey = " & companyKey & "  AND v.ClientVendorLogin = 0)) " & vbCrLf

                                sql &= " And v.UserID is not null" & vbCrLf     ' only full users
                                sql &= " And v.UserName is not null" & vbCrLf   ' this is a problem because of contacts
                            End If
                        End If
                    Else
                        ' Without fullUsersOnly, only users whose own CompanyKey is the caller's
                        ' company qualify, and filterService is ignored for this first query.
                        If includeDefaultService = True Then
                            sql = "Select v.*, u.DefaultServiceKey as ServiceKey, s.Description from vUserName v (nolock)" & _
                                    " inner join tUser u (nolock) on v.UserKey = u.UserKey" & _
                                    " left join tService s (nolock) on u.DefaultServiceKey = s.ServiceKey" & _
                                    " Where v.CompanyKey = " & companyKey & vbCrLf

                            sql &= " And v.UserID is not null" & vbCrLf     ' only full users
                            sql &= " And v.UserName is not null" & vbCrLf   ' this is a problem because of contacts
                        Else
                            sql = "Select * from vUserName v (nolock)" & _
                                " WHERE v.CompanyKey = " & companyKey & vbCrLf

                            sql &= " And v.UserID is not null" & vbCrLf     ' only full users
                            sql &= " And v.UserName is not null" & vbCrLf   ' this is a problem because of contacts
                        End If
                    End If

                    ' Users with a null GLCompanyKey count as 0 and pass only if the caller has
                    ' access to GL company 0.
                    If restrictToGLCompany() Then
                        sql &= " AND isnull(v.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey =" & userKey & ") " & vbCrLf
                    End If

                    ' Here the search clause is added only when there is search text, so an empty
                    ' value returns all users that match the other filters.
                    If dbSafeUpperValue.Length > 0 Then
                        If validateInput Then
                            sql &= " And UPPER(v.UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                        Else
                            sql &= " AND UPPER(v.UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                        End If
                        sql &= " AND LEN(ISNULL(v.UserName, '')) > 1" & vbCrLf
                    End If
                    If activeOnly Then
                        sql &= " AND v.Active = 1" & vbCrLf
                    End If

                    ' This approval clause narrows the first SELECT. The clause appended near the
                    ' end covers the UNION half when there is one.
                    If onlyApprovalUsers = True Then
                        sql &= " AND (v.UserKey IN (SELECT UserKey FROM tUser WHERE TimeApprover = " & userKey.ToString() & " OR BackupApprover = " & userKey.ToString() & ") OR v.UserKey = " & userKey.ToString() & ")" & vbCrLf
                    End If

                    ' usersAndTeam with a project adds a UNION of active users assigned to that
                    ' project, optionally limited by the same service rules. The column list
                    ' mirrors the first SELECT through the includeDefaultService check so both
                    ' halves return the same shape. UNION also removes rows that appear in both
                    ' halves.
                    If searchMode = "usersAndTeam" And projectKey > 0 Then
                        If filterService = True Then
                            If serviceKey > 0 Then
                                sql &= "UNION Select v.*" & IIf(includeDefaultService, ", u.DefaultServiceKey as ServiceKey, s.Description", "").ToString() & " from vUserName v (nolock) "
                                sql &= "inner join tUser u (nolock) on v.UserKey = u.UserKey "
                                sql &= "left join tService s (nolock) on u.DefaultServiceKey = s.ServiceKey "
                                ' This half checks the company only through the assignment's
                                ' project key. It applies no GL, activeOnly or UserID checks
                                ' beyond the tUser Active = 1 join condition.
                                sql &= " Where v.UserKey in (select distinct a.UserKey from tAssignment a (nolock) inner join tUser u (nolock) on a.UserKey = u.UserKey where u.Active = 1 and a.ProjectKey = " & projectKey & " and a.UserKey in (select UserKey from tUserService (nolock) where ServiceKey = " & serviceKey & ")) "
                            Else
                                If currentUserKey > 0 Then
                                    sql &= "UNION Select v.*" & IIf(includeDefaultService, ", u.DefaultServiceKey as ServiceKey, s.Description", "").ToString() & " from vUserName v (nolock) "
                                    sql &= "inner join tUser u (nolock) on v.UserKey = u.UserKey "
                                    sql &= "left join tService s (nolock) on u.DefaultServiceKey = s.ServiceKey "
                                    sql &= " Where v.UserKey in (select distinct a.UserKey from tAssignment a (nolock) inner join tUser u (nolock) on a.UserKey = u.UserKey where u.Active = 1 and a.ProjectKey = " & projectKey & " and a.UserKey in (select distinct(UserKey) from tUserService (nolock) where ServiceKey in ( select ServiceKey from tUserService (nolock) where  UserKey = " & currentUserKey & "))) "
                                Else
                                    sql &= "UNION Select v.*" & IIf(includeDefaultService, ", u.DefaultServiceKey as ServiceKey, s.Description", "").ToString() & " from vUserName v (nolock) "
                                    sql &= "inner join tUser u (nolock) on v.UserKey = u.UserKey "
                                    sql &= "left join tService s (nolock) on u.DefaultServiceKey = s.ServiceKey "
                                    sql &= " Where v.UserKey in (select distinct a.UserKey from tAssignment a (nolock) inner join tUser u (nolock) on a.UserKey = u.UserKey where u.Active = 1 and a.ProjectKey = " & projectKey & ") "
                                End If
                            End If
                        Else
                            sql &= "UNION Select v.*" & IIf(includeDefaultService, ", u.DefaultServiceKey as ServiceKey, s.Description", "").ToString() & " from vUserName v (nolock) "
                            sql &= "inner join tUser u (nolock) on v.UserKey = u.UserKey "
                            sql &= "left join tService s (nolock) on u.DefaultServiceKey = s.ServiceKey "
                            sql &= " Where v.UserKey in (select distinct a.UserKey from tAssignment a (nolock) inner join tUser u (nolock) on a.UserKey = u.UserKey where u.Active = 1 and a.ProjectKey = " & projectKey & ") "
                        End If

                        ' Appended after the UNION text, these search clauses narrow only the
                        ' project-team SELECT; the first half got its own copy above.
                        If dbSafeUpperValue.Length > 0 Then
                            If validateInput Then
                                sql &= " And UPPER(v.UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                            Else
                                sql &= " AND UPPER(v.UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                            End If
                            sql &= " AND LEN(ISNULL(v.UserName, '')) > 1" & vbCrLf
                        End If
                    End If

                    ' These clauses are appended after any UNION, so they narrow only the SELECT
                    ' that ends the string. Each keeps users whose security group has the named
                    ' right assigned in tRightAssigned.
                    For Each Perm As String In securityRights
                        Select Case Perm
                            Case "gl_postjournalentry"
                                'we want only those users in the security group that has the journal entry right
                                sql &= " AND v.UserKey IN (SELECT UserKey "
                                sql &= "FROM tUser (NOLOCK) "
                                sql &= "WHERE SecurityGroupKey IN (SELECT EntityKey "
                                sql &= "FROM tRightAssigned (NOLOCK) "
                                sql &= "WHERE EntityType = 'Security Group' AND RightKey = 940449))"
                        End Select
                    Next

                    ' app 2902 (ORDER Ticket 205089)
                    If onlyApprovalUsers = True And searchMode = "usersAndTeam" And projectKey > 0 Then
                        ' Without this second copy, the UNION half would return project members
                        ' who are neither approved by nor equal to the caller.
                        sql &= " AND (v.UserKey IN (SELECT UserKey FROM tUser WHERE TimeApprover = " & userKey.ToString() & " OR BackupApprover = " & userKey.ToString() & ") OR v.UserKey = " & userKey.ToString() & ")"
                    End If

                    sql &= " Order By v.UserName"

                Case "staff"
                    ' staff returns only users whose own CompanyKey is the caller's company; owned
                    ' contacts are never included.
                    sql = "Select * from vUserName (nolock) Where CompanyKey = " & companyKey & vbCrLf
                    If validateInput Then
                        sql &= " AND UPPER(UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                    Else
                        sql &= " AND UPPER(UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    End If
                    sql &= " AND LEN(ISNULL(UserName, '')) > 1" & vbCrLf
                    If activeOnly Then
                        sql &= " AND Active = 1" & vbCrLf
                    End If

                    If restrictToGLCompany() Then
                        sql &= " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey =" & userKey & ") " & vbCrLf
                    End If

                    ' Keeps users whose security level is at or below the caller's, with nulls
                    ' counted as 0. A caller at level 3 sees levels 0 to 3. If the caller has no
                    ' vUserName row, the subquery yields null and the comparison matches nothing.
                    If applySecurityLevel Then
                        sql &= " AND ISNULL(SecurityLevel,0) <= (SELECT ISNULL(SecurityLevel,0) FROM vUserName WHERE UserKey = " & userKey & ") " & vbCrLf
                    End If

                    ' Each listed right adds a separate AND, so listing both purchasing rights
                    ' keeps only users whose group holds both.
                    For Each Perm As String In securityRights
                        Select Case Perm
                            Case "purch_approvecreditcardcharge"
                                sql &= " AND UserKey IN (SELECT UserKey "
                                sql &= "FROM tUser (NOLOCK) "
                                sql &= "WHERE SecurityGroupKey IN (SELECT EntityKey "
                                sql &= "FROM tRightAssigned (NOLOCK) "
                                sql &= "WHERE EntityType = 'Security Group' AND RightKey = 60403))"
                            Case "purch_approvevoucher"
                                sql &= " AND UserKey IN (SELECT UserKey "
                                sql &= "FROM tUser (NOLOCK) "
                                sql &= "WHERE SecurityGroupKey IN (SELECT EntityKey "
                                sql &= "FROM tRightAssigned (NOLOCK) "
                                sql &= "WHERE EntityType = 'Security Group' AND RightKey = 60305))"
                        End Select
                    Next

                    sql &= " Order By UserName"

                Case "projectTeam"
                    ' The LEFT JOIN keeps the caller's company users whether or not they are
                    ' assigned. Owned contacts, however, need an assignment row on projectKey,
                    ' which the AssignmentKey test checks.
                    sql = "Select u.* " & vbCrLf
                    sql &= " FROM vUserName u (nolock)" & vbCrLf
                    sql &= " LEFT JOIN tAssignment a ON u.UserKey = a.UserKey AND a.ProjectKey = " & projectKey & vbCrLf
                    sql &= " WHERE (u.CompanyKey = " & companyKey & vbCrLf
                    sql &= " OR (a.AssignmentKey IS NOT NULL AND u.OwnerCompanyKey = " & companyKey & "))" & vbCrLf

                    If validateInput Then
                        sql &= " AND UPPER(UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                    Else
                        sql &= " AND UPPER(UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    End If
                    sql &= " AND LEN(ISNULL(UserName, '')) > 1" & vbCrLf
                    If activeOnly Then
                        sql &= " AND Active = 1" & vbCrLf
                    End If
                    sql &= " Order By UserName"

                Case "billingContacts"
                    ' The inner join to tCompany drops users whose CompanyKey has no company row,
                    ' and it supplies c.ParentCompanyKey for the family test below.
                    sql = "Select u.* from vUserName u (nolock) " & vbCrLf
                    sql &= " inner join tCompany c (nolock) on u.CompanyKey = c.CompanyKey " & vbCrLf
                    ' The bracket opened here is closed in both branches. With includeEmployees,
                    ' the caller's own company users are admitted beside owned contacts.
                    sql &= " Where (u.OwnerCompanyKey = " & companyKey
                    If includeEmployees = True Then
                        sql &= " or u.CompanyKey = " & companyKey & ")" & vbCrLf
                    Else
                        sql &= ")" & vbCrLf
                    End If

                    If validateInput Then
                        sql &= " AND UPPER(UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                    Else
                        sql &= " AND UPPER(UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    End If
                    sql &= " AND LEN(ISNULL(UserName, '')) > 1" & vbCrLf

                    ' This limits results to one company family. Take restictCompanyKey 10 with
                    ' parent 5: the top key is 5, so company 10, companies whose parent is 5, and
                    ' company 5 itself all match. A company with no parent uses its own key as the
                    ' top, which admits itself and its children.
                    sql &= " AND " & vbCrLf
                    sql &= " ( "
                    sql &= "  u.CompanyKey = " & restictCompanyKey & vbCrLf
                    sql &= "   OR c.ParentCompanyKey = (Select ISNULL(ParentCompanyKey, CompanyKey) from tCompany (NOLOCK) Where CompanyKey = " & restictCompanyKey & ") " & vbCrLf
                    sql &= "   OR c.CompanyKey = (Select ISNULL(ParentCompanyKey, CompanyKey) from tCompany (NOLOCK) Where CompanyKey = " & restictCompanyKey & ") " & vbCrLf
                    ' Repeating the employee test inside this bracket stops the family restriction
                    ' from excluding the caller's own staff.
                    If includeEmployees = True Then
                        sql &= " or u.CompanyKey = " & companyKey & vbCrLf
                    End If

                    sql &= " ) " & vbCrLf

                    If activeOnly Then
                        sql &= " AND u.Active = 1" & vbCrLf
                    End If
                    If restrictToGLCompany() Then
                        sql &= " And UserKey in ( " & vbCrLf
                        sql &= " select distinct contact.EntityKey " & vbCrLf
                        sql &= " from            tGLCompanyAccess contact (nolock) " & vbCrLf
                        sql &= " inner join      tUserGLCompanyAccess me (nolock) on contact.GLCompanyKey = me.GLCompanyKey " & vbCrLf
                        sql &= " where           me.UserKey = " & userKey & vbCrLf
                        sql &= " and             contact.Entity = 'tUser' " & vbCrLf
                        sql &= " ) " & vbCrLf
                    End If

                    sql &= " Order By UserName"

                Case "companyContactsandStaff"
                    ' Keeps three groups: users of the caller's company; owned records with a
                    ' login that are not client or vendor logins; and owned contacts of
                    ' restictCompanyKey.
                    sql = "Select * from vUserName (nolock) Where ( "
                    sql &= " CompanyKey = " & companyKey
                    sql &= " Or (OwnerCompanyKey = " & companyKey & " And ClientVendorLogin = 0 and UserID is not null)"
                    sql &= " Or (OwnerCompanyKey = " & companyKey & " And CompanyKey = " & restictCompanyKey & ")"
                    sql &= " )" & vbCrLf
                    If useContactFolders = True Then
                        If folders.Length > 0 Then
                            sql &= " AND (CMFolderKey is null OR CMFolderKey in (" & folders & "))" & vbCrLf
                        Else
                            sql &= " AND CMFolderKey is null" & vbCrLf
                        End If
                    End If

                    ' Rows with no owner company always pass. Owned rows must belong to the caller
                    ' unless the caller may view other contacts.
                    If viewOtherContactsRight = False Then
                        sql &= " AND (OwnerCompanyKey is null OR (OwnerCompanyKey is not null and OwnerKey = " & userKey & ")) " & vbCrLf
                    End If

                    If validateInput Then
                        sql &= " AND UPPER(UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                    Else
                        sql &= " AND UPPER(UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    End If
                    sql &= " AND LEN(ISNULL(UserName, '')) > 1" & vbCrLf

                    If activeOnly Then
                        sql &= " AND Active = 1" & vbCrLf
                    End If
                    If fullUsersOnly Then
                        sql &= " AND ClientVendorLogin = 0" & vbCrLf
                    End If
                    ' A row passes the GL check in either of two ways: its own GLCompanyKey is
                    ' accessible to the caller, or its tGLCompanyAccess entries share a GL company
                    ' with the caller.
                    If restrictToGLCompany() Then
                        sql &= " AND (" & vbCrLf

                        sql &= "        ( " & vbCrLf
                        sql &= "       isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey =" & userKey & ") " & vbCrLf
                        sql &= "        ) " & vbCrLf
                        sql &= "     OR " & vbCrLf
                        sql &= "        ( " & vbCrLf
                        sql &= "        UserKey in ( " & vbCrLf
                        sql &= "           select distinct contact.EntityKey " & vbCrLf
                        sql &= "           from            tGLCompanyAccess contact (nolock) " & vbCrLf
                        sql &= "           inner join      tUserGLCompanyAccess me (nolock) on contact.GLCompanyKey = me.GLCompanyKey " & vbCrLf
                        sql &= "           where           me.UserKey = " & userKey & vbCrLf
                        sql &= "           and             contact.Entity = 'tUser' " & vbCrLf
                        sql &= "           ) " & vbCrLf
                        sql &= "        ) " & vbCrLf
                        sql &= "    ) " & vbCrLf
                    End If

                    sql &= " Order By UserName"

                Case "ccUsers"
                    ' ccUsers lists users linked through tGLAccountUser to glAccountKey, and the
                    ' account must belong to the caller's company. No search text is applied in
                    ' this branch.
                    sql = "Select u.* " & vbCrLf
                    sql &= " From vUserName u (nolock) " & vbCrLf
                    sql &= " Inner  Join tGLAccountUser glau (nolock)on glau.UserKey = u.UserKey " & vbCrLf
                    sql &= " Inner  Join tGLAccount gla (nolock) on glau.GLAccountKey = gla.GLAccountKey " & vbCrLf
                    sql &= " where  gla.GLAccountKey = " & glAccountKey & " AND gla.CompanyKey = " & companyKey & vbCrLf
                    If activeOnly Then
                        sql &= " AND u.Active = 1" & vbCrLf
                    End If
                    sql &= " Order By u.UserName"


                Case "contractors"
                    ' ISNULL uses the owner company for owned contacts and the user's own company
                    ' otherwise, so both kinds belonging to the caller's company pass.
                    sql = "Select * from vUserName (nolock) Where ISNULL(OwnerCompanyKey, CompanyKey) = " & companyKey & vbCrLf
                    If validateInput Then
                        sql &= " AND UPPER(UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                    Else
                        sql &= " AND UPPER(UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    End If
                    sql &= " AND Contractor = 1" & vbCrLf
                    If restrictToGLCompany() Then
                        sql &= " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey =" & userKey & ") " & vbCrLf
                    End If
                    sql &= " Order By UserName"

                Case "taskUsers"
                    ' The query runs as two statements. The first stores each distinct UserKey
                    ' holding a task on an open project of the company in the temp table
                    ' #tmpUserKey, with GROUP BY removing repeats. The second joins those keys to
                    ' vUserName.
                    sql = "SELECT tu.UserKey " & vbCrLf
                    sql &= " INTO #tmpUserKey " & vbCrLf
                    sql &= "  FROM tProject p (nolock) INNER JOIN tTask t (nolock) ON t.ProjectKey = p.ProjectKey " & vbCrLf
                    sql &= "                           INNER JOIN tTaskUser tu (nolock) ON tu.TaskKey = t.TaskKey " & vbCrLf
                    sql &= " WHERE p.CompanyKey = " & companyKey & vbCrLf
                    sql &= "   And p.Closed = 0  " & vbCrLf
                    sql &= "   And tu.UserKey Is Not null " & vbCrLf
                    sql &= " GROUP BY tu.UserKey " & vbCrLf
                    sql &= vbCrLf
                    sql &= "SELECT u.* " & vbCrLf
                    sql &= "  FROM #tmpUserKey tmp INNER JOIN vUserName u on (u.UserKey = tmp.UserKey) " & vbCrLf
                    sql &= " WHERE LEN(ISNULL(u.UserName, '')) > 1 " & vbCrLf

                    If activeOnly Then
                        sql &= " AND u.Active = 1" & vbCrLf
                    End If
                    ' Unlike most branches, this search clause depends on the raw value field, and
                    ' it is skipped when that check yields an empty string.
                    If u.OverrideBlank(value) <> "" Then
                        If validateInput Then
                            sql &= " AND UPPER(u.UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                        Else
                            sql &= " AND UPPER(u.UserName) LIKE '%" & dbSafeUpperValue & "%' " & vbCrLf
                        End If
                    End If

                    If restrictToGLCompany() Then
                        sql &= " AND ISNULL(u.GLCompanyKey, 0) IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ") " & vbCrLf
                    End If

                    sql &= "ORDER BY u.UserName"

                    d.AutoCloseConnection = True


                Case "taskUserOnly"
                    ' Returns active users assigned to taskKey, provided the task's project
                    ' belongs to the caller's company. DISTINCT folds repeated tTaskUser rows, and
                    ' the constant Editable column is 1 on every row.
                    sql = "SELECT DISTINCT u.*, 1 AS Editable"
                    sql &= " FROM vUserName u (nolock) "
                    sql &= " INNER JOIN tTaskUser tu (nolock) ON u.UserKey = tu.UserKey"
                    sql &= " WHERE u.Active = 1 AND tu.TaskKey = " & taskKey.ToString()
                    sql &= " AND tu.TaskKey IN (SELECT t.TaskKey FROM tTask t (nolock) INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey WHERE p.CompanyKey = " & companyKey & ")"
                    If validateInput Then
                        sql &= " AND UPPER(UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                    Else
                        sql &= " AND UPPER(UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    End If
                    sql &= "ORDER BY UserName"

                Case "supervisor"
                    ' Supervisors are matched by the same ownership rule as contractors, with a
                    ' null Supervisor flag counted as 0. activeOnly applies here, unlike in the
                    ' contractors branch.
                    sql = "Select * from vUserName (nolock) Where ISNULL(OwnerCompanyKey, CompanyKey) = " & companyKey & vbCrLf
                    sql &= " AND ISNULL(Supervisor, 0) =  1" & vbCrLf
                    If activeOnly Then
                        sql &= " AND Active = 1" & vbCrLf
                    End If
                    If validateInput Then
                        sql &= " AND UPPER(UserName) = '" & dbSafeUpperValue & "' " & vbCrLf
                    Else
                        sql &= " AND UPPER(UserName) like '%" & dbSafeUpperValue & "%' " & vbCrLf
                    End If
                    If restrictToGLCompany() Then
                        sql &= " AND isnull(GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey =" & userKey & ") " & vbCrLf
                    End If
                    sql &= " Order By UserName"

            End Select

            ' The finished text stays in the shared sql field. execQuery must run before
            ' setResponse, and setResponse's result is what the caller receives.
            execQuery()
            Return setResponse()

        End Function

#End Region

#End Region

    End Class
End Namespace
