' Serves the contact screens: it loads a contact with its related lists and company details, saves
' a contact and its child collections, and finds and lists duplicate contacts for merging. Every
' request-based method first calls initRequest, which fills parms, userKey, companyKey and
' response, and the methods then read those members. getUser(Long) and getUserBasic take a key
' directly and never call initRequest, so companyKey must already hold the value set by an earlier
' request. The merge queries are built as SQL text, and IsFolderFilter, DetailFilter and the
' patterns in getDupes decide which client-sent fragments are let into that text.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports System.Web
Imports System.Web.HttpContext
Imports System.Math
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.IPWorks
Imports ABCUpload6
Imports nsoftware.InEBank

Namespace sales

Partial Public Class Contact : Inherits RemoteObjectHandler : Implements IValidation

    Public canDeleteContacts As Boolean
    Public canEditOtherContacts As Boolean

    ''' <summary>
    ''' A request carrying StaplegunAPI sets response, parms, userKey and companyKey here itself
    ''' instead of in the base. Only "updateMultiAdd" returns True. Any other value records an error
    ''' and returns False. Requests without that key always go to the base with ticket validation
    ''' forced on, whatever validateTicket was passed.
    ''' </summary>
    Public Overrides Function initRequest(ByVal request As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
        If request.ContainsKey("StaplegunAPI") Then
            response = New com.TheSilentGroup.Fluorine.ASObject
            parms = request
            userKey = CLng(request("userKey"))
            companyKey = CLng(request("companyKey"))
            Select Case request("StaplegunAPI")
                ' updateMultiAdd skips base validation only while the current handler is
                ' Services.Staplegun. Under any other handler it falls back to the base check.
                Case "updateMultiAdd"
                    'Do Not Validate - Handled Within Function
                    If Not TypeOf Current.Handler Is Services.Staplegun Then Return MyBase.initRequest(request, True, validateClientLogin)
                Case Else
                    appendError("Call to initRequest with an invalid function: " & request("StaplegunAPI"), request("method"))
                    Return False
            End Select
            Return True
        Else
            Return MyBase.initRequest(request, True, validateClientLogin)
        End If
    End Function

    'Convenience Overload:

    Public Function getUser(ByVal userKey As Long) As com.TheSilentGroup.Fluorine.ASObject

        ' result wraps data under "data", and the request overload copies just that entry into
        ' response.
        Dim result As New com.TheSilentGroup.Fluorine.ASObject
        Dim data As New com.TheSilentGroup.Fluorine.ASObject

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey)
        Dim ds As DataSet = d.ExecuteDataset("sptUserGetAllDetails")

        data.Add("ldapserver", u.GetAppSetting("ldapserver"))
        data.Add("contact", ds.Tables(0))

        ' A key of 0 or less gets only the contact table plus the company tables below, so tables
        ' 1 to 12 are read only for a positive key.
        If userKey > 0 Then

            data.Add("lastActivity", ds.Tables(1))
            data.Add("nextActivity", ds.Tables(2))
            data.Add("skills", ds.Tables(3))
            data.Add("specialties", ds.Tables(4))
            data.Add("notifications", ds.Tables(5))
            data.Add("preferences", ds.Tables(6))
            data.Add("services", ds.Tables(7))
            data.Add("marketingLists", ds.Tables(8))
            data.Add("addressListUser", ds.Tables(9))
            data.Add("levelHistory", ds.Tables(10))
            data.Add("glCompanies", ds.Tables(11))
            data.Add("tGLCompanyAccess", ds.Tables(12))

        End If

        ' Row 0 is read for any key, so an empty first table throws here. For example, UserKey 12
        ' and CompanyKey 3 give the encrypted text of "12|3".
        Dim row As DataRow = ds.Tables(0).Rows(0)
        data.Add("AuthToken", u.Encrypt(row("UserKey") & "|" & row("CompanyKey")))

        ' Custom Field Data
        Dim cf As New GALTEVIO.Framework.CustomFields
        cf.getData(data, "Contact", ds.Tables(0), "UserKey", "", companyKey, "CustomFieldKey")

        ' Get Company stuff
        d.AddParameter("@CompanyKey", DBNull.Value)
        ' No RemoveParameters call comes before this, so @UserKey from the first query is still
        ' added alongside the null @CompanyKey.
        ds = d.ExecuteDataset("sptUserGetCompanyDetails")
        data.Add("company", ds.Tables(0))
        data.Add("products", ds.Tables(1))
        data.Add("divisions", ds.Tables(2))
        data.Add("reportsto", ds.Tables(3))
        data.Add("addressListCompany", ds.Tables(4))

        ' Return to Staplegun:
        result("data") = data
        Return result

    End Function

    'NOT TO BE USED AFTER STAPLEGUN is fuller implemented - WHY??? CHEESE!

    Public Function getUser(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True) Then Return response
        Dim user As com.TheSilentGroup.Fluorine.ASObject

        ' A blank or missing userKey becomes 0, which yields the reduced set of tables described
        ' in getUser(Long).
        Dim userKey As Long = u.OverrideBlank(parms("userKey"), 0)
        user = getUser(userKey)

        response("data") = user("data")

        ' Return to Staplegun:
        MyBase.setEndTime()
        Return response
    End Function

    Public Function getUserBasic(ByVal userKey As Long) As com.TheSilentGroup.Fluorine.ASObject
        Dim result As New com.TheSilentGroup.Fluorine.ASObject
        Dim data As New com.TheSilentGroup.Fluorine.ASObject

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey)
        ' @AllDetails 0 asks for the short form, and only table 0 is used: the contact row and its
        ' custom fields, with none of the lists getUser adds.
        d.AddParameter("@AllDetails", 0)
        Dim ds As DataSet = d.ExecuteDataset("sptUserGetAllDetails")
        data.Add("contact", ds.Tables(0))

        ' Custom Field Data
        Dim cf As New GALTEVIO.Framework.CustomFields
        cf.getData(data, "Contact", ds.Tables(0), "UserKey", "", companyKey, "CustomFieldKey")

        result("data") = data
        Return result
    End Function

    Public Function getUserListing(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True) Then Return response
        Dim userKey As Long = u.OverrideBlank(parms("userKey"), 0)

        d.RemoveParameters(False)
        d.AddParameter("@UserKey", userKey)
        ' The seven tables go under fixed names, with the contact's own activity and level history
        ' first and the company's versions after.
        Dim ds As DataSet = d.ExecuteDataset("sptUserInfoGet")
        data.Add("contact", ds.Tables(0))
        data.Add("lastActivity", ds.Tables(1))
        data.Add("nextActivity", ds.Tables(2))
        data.Add("levelHistory", ds.Tables(3))
        data.Add("lastActivityCompany", ds.Tables(4))
        data.Add("nextActivityCompany", ds.Tables(5))
        data.Add("levelHistoryCompany", ds.Tables(6))

        MyBase.setEndTime()
        Return response
    End Function

    Public Function getCompanyDetails(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True) Then Return response
        Dim userKey As Long = u.OverrideBlank(parms("userKey"), 0)
        d.RemoveParameters(False)
        ' Blank keys become 0 before being turned into database values, so a request without keys
        ' still runs the procedure.
        d.AddParameter("@UserKey", u.DBValue(u.OverrideBlank(parms("userKey"), 0), 0))
        d.AddParameter("@CompanyKey", u.DBValue(u.OverrideBlank(parms("companyKey"), 0), 0))
        Dim ds As DataSet = d.ExecuteDataset("sptUserGetCompanyDetails")
        data.Add("ldapserver", u.GetAppSetting("ldapserver"))
        data.Add("company", ds.Tables(0))
        data.Add("products", ds.Tables(1))
        data.Add("divisions", ds.Tables(2))
        data.Add("reportsto", ds.Tables(3))
        data.Add("addressListCompany", ds.Tables(4))

        ' Custom Field Data
        Dim cf As New GALTEVIO.Framework.CustomFields

        MyBase.setEndTime()
        Return response
    End Function

    Public Function getHistory(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True) Then Return response
        Dim ContactKey As Long
        Dim Calendar As System.Data.DataTable

        d.RemoveParameters(False)
        ContactKey = parms("ContactKey")
        d.AddParameter("@ContactKey", parms("ContactKey"))
        d.AddParameter("@UserKey", parms("UserKey"))
        d.AddParameter("@ViewOthers", parms("ViewOthers"))
        ' Table 0 is returned as tActivity and table 1 as tCalendar. @ViewOthers is passed through
        ' from the request as sent.
        Dim ds As DataSet = d.ExecuteDataset("sptUserGetHistory")
        Calendar = ds.Tables(1)

        MyBase.addTable(ds.Tables(0), "tActivity", "")
        MyBase.addTable(ds.Tables(1), "tCalendar", "")
        MyBase.setEndTime()
        Return response
    End Function

    Public Function getDupes(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True) Then Return response
        Dim dbSession As New DBSession
        ' The session is loaded for the calling user so RestrictToGLCompany below reflects that
        ' user's settings.
        dbSession.Load("user", userKey)
        Dim sqlField As String = u.OverrideBlank(parms("sqlField"))
        Dim sqlDatePart As String = u.OverrideBlank(parms("sqlDatePart"))
        Dim folderKeys = u.OverrideBlank(parms("FolderKeys"))
        ' The date part is the aggregate of the date column, " max([User Date Updated]) as [User Date Updated],".
        If Not Regex.IsMatch(sqlDatePart, "^\s*((min|max)\s*\(\s*(\w+|\[[^\]]+\])\s*\)\s*(as\s+)?(\w+|\[[^\]]+\])\s*,)?\s*$", RegexOptions.IgnoreCase) OrElse Not IsFolderFilter(folderKeys) Then Return response

        ' Each result row is one combination of key-field values, with total giving how many of
        ' the company's contacts share it.
        Dim sql As String = "select 0 as selected, '' as status," & sqlDatePart & " count(*) as total," & parms("sqlField") & " from vListing_Contact (nolock) where OwnerCompanyKey = " & companyKey

        ' When restricted, only contacts sharing at least one GL company with the calling user are
        ' counted.
        If dbSession.RestrictToGLCompany Then
            sql += vbCrLf + " And UserKey in ( " + vbCrLf
            sql += " select distinct contact.EntityKey " & vbCrLf
            sql += " from            tGLCompanyAccess contact (nolock) " & vbCrLf
            sql += " inner join      tUserGLCompanyAccess me (nolock) on contact.GLCompanyKey = me.GLCompanyKey " & vbCrLf
            sql += " where           me.UserKey = " & CStr(userKey) & vbCrLf
            sql += " and             contact.Entity = 'tUser' " & vbCrLf
            sql += " ) " + vbCrLf
        End If

        ' With sqlField "[Email], Phone", the pieces are "[Email]" and " Phone". Each trimmed
        ' piece must be a bare word or bracketed name, or the method returns with no table. Each
        ' passing piece adds an "is not null" term, so contacts missing any key field are never
        ' grouped.
        Dim keyFields As String() = sqlField.Split(",")

        For Each s As String In keyFields
            If Not Regex.IsMatch(s.Trim(), "^(\w+|\[[^\]]+\])$") Then Return response
            sql &= " and " & s & " is not null "
        Next

        ' folderKeys has already passed IsFolderFilter, so it is either empty or begins with
        ' "and".
        sql += folderKeys

        ' For example, "[Email]" gives "group by [Email] having count(*) > 1", which keeps only
        ' values held by two or more contacts.
        sql += " group by " & sqlField & " having count(*) > 1"
        d.RemoveParameters(False)
        Dim dtable As System.Data.DataTable = d.ExecuteDataTable(CommandType.Text, sql)
        addTable(dtable, "table")
        Return response
    End Function


    Public Function getMergeDetailRows(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True) Then Return response
        Dim dbSession As New DBSession
        dbSession.Load("user", userKey)
        Dim folderKeys = u.OverrideBlank(parms("folderKeys"))
        Dim whereDetail As String = u.OverrideBlank(parms("sqlWhereDetail"))
        Dim orderBy As String = u.OverrideBlank(parms("sqlOrderBy"))
        If Not IsFolderFilter(folderKeys) Then Return response

        ' A sqlOrderBy of 1 lists the oldest update first. Any other value lists the newest first.
        If orderBy = 1 Then
            orderBy = " order by [User Date Updated] asc"
        Else
            orderBy = " order by [User Date Updated] desc"
        End If

        Dim sql As String = "select 0 as selected, '' as status, * from vListing_Contact (nolock)  where OwnerCompanyKey = " & companyKey
        sql += folderKeys

        If dbSession.RestrictToGLCompany Then
            sql += vbCrLf + " And UserKey in ( " + vbCrLf
            sql += " select distinct contact.EntityKey " & vbCrLf
            sql += " from            tGLCompanyAccess contact (nolock) " & vbCrLf
            sql += " inner join      tUserGLCompanyAccess me (nolock) on contact.GLCompanyKey = me.GLCompanyKey " & vbCrLf
            sql += " where           me.UserKey = " & CStr(userKey) & vbCrLf
            sql += " and             contact.Entity = 'tUser' " & vbCrLf
            sql += " ) " + vbCrLf
        End If

        ' RemoveParameters comes before DetailFilter, which adds the @DetailN parameters that the
        ' SQL text then refers to.
        d.RemoveParameters(False)
        whereDetail = DetailFilter(whereDetail, d)
        ' Nothing means the detail filter had a form DetailFilter does not accept, and the request
        ' returns without a table.
        If whereDetail Is Nothing Then Return response
        sql += whereDetail
        sql += orderBy

        Dim dtable As System.Data.DataTable = d.ExecuteDataTable(CommandType.Text, sql)

        addTable(dtable, "table")
        Return response
    End Function


    Public Function update(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, True) Then Return response
        Dim userKey As Long
        Dim cf As New GALTEVIO.Framework.CustomFields

        Try
            ' Child collections are saved only when updateContact returns a positive key. Each
            ' collection is taken from the top level of parms, or from inside contact when absent
            ' there.
            userKey = updateContact(parms("contact"))
            If userKey > 0 Then
                updateServices(IIf(parms("services") Is Nothing, parms("contact")("services"), parms("services")), userKey)
                updateSkills(IIf(parms("skills") Is Nothing, parms("contact")("skills"), parms("skills")), userKey)
                updateSpecialties(IIf(parms("specialties") Is Nothing, parms("contact")("specialties"), parms("specialties")), userKey)
                updateNotifications(IIf(parms("notifications") Is Nothing, parms("contact")("notifications"), parms("notifications")), userKey)
                updateMarketingLists(IIf(parms("marketingLists") Is Nothing, parms("contact")("marketingLists"), parms("marketingLists")), userKey)
                updatePreferences(IIf(parms("preferences") Is Nothing, parms("contact")("preferences"), parms("preferences")), userKey)
                updateAddresses(IIf(parms("addresses") Is Nothing, parms("contact")("addresses"), parms("addresses")), userKey)
                updateGLCompanies(IIf(parms("glCompanies") Is Nothing, parms("contact")("glCompanies"), parms("glCompanies")), userKey)

                If parms.ContainsKey("cfData") Then
                    If Not parms("cfData") Is Nothing Then
                        cf.saveDataInit(d, parms("cfData"))
                        ' The key the client sent in contact.UserKey is mapped to the key
                        ' updateContact returned, so custom fields sent with a new contact attach
                        ' to its saved key.
                        cf.setNewEntityKey(parms("contact")("UserKey"), userKey)
                        cf.saveData()
                        cf.saveDataComplete("Contact", "tUser", "UserKey", response)
                    End If
                End If

                If IIf(parms("tGLCompanyAccess") Is Nothing, parms("contact")("tGLCompanyAccess"), parms("tGLCompanyAccess")) IsNot Nothing Then
                    updateGLCompanyAccess(IIf(parms("tGLCompanyAccess") Is Nothing, parms("contact")("tGLCompanyAccess"), parms("tGLCompanyAccess")), "tUser", userKey)
                End If


            End If
        Catch ex As Exception
            ' Any failure stops the remaining saves and is reported as an error on the response,
            ' which is still returned normally.
            appendError(ex.Message, "row")
        End Try

        MyBase.setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' The folder filter the contact and lead merge screens send, " and (CMFolderKey in (1,2) or CMFolderKey is null)",
    ''' or none: the folder keys are whole numbers and no other SQL is taken.
    ''' </summary>
    Friend Shared Function IsFolderFilter(ByVal filter As String) As Boolean
        ' Each key is a whole number and may be negative. For example, " and CMFolderKey in (1,
        ' -2)" and " and (CMFolderKey in (5) or CMFolderKey is null)" pass.
        Const keys As String = "CMFolderKey\s+in\s*\(\s*-?\d+(\s*,\s*-?\d+)*\s*\)"
        ' The whole clause is optional, so an empty or Nothing filter passes, because appending ""
        ' turns Nothing into "". Anything after the clause fails the match.
        Return Regex.IsMatch(filter & "", "^\s*(and\s+" & keys & "|and\s*\(\s*" & keys & "(\s*or\s+CMFolderKey\s+is\s+null)?\s*\))?\s*$", RegexOptions.IgnoreCase)
    End Function

    ''' <summary>
    ''' The detail filter the contact and lead merge screens send, " and [Email] = 'a@b.com' and [Fax] is null",
    ''' with each value moved into a parameter of dal. Nothing when the filter has another form.
    ''' </summary>
    Friend Shared Function DetailFilter(ByVal filter As String, ByVal dal As DAL) As String
        ' Group 1 is the column name. Group 3 holds the quoted value with doubled quotes kept, and
        ' it only succeeds for the "=" form, not for "is null".
        Const term As String = "\s*and\s+(\w+|\[[^\]]+\])\s*(=\s*N?'((?:[^']|'')*)'|is\s+null)"
        ' Zero terms also match, so an empty filter returns "" rather than Nothing.
        If Not Regex.IsMatch(filter & "", "^(" & term & ")*\s*$", RegexOptions.IgnoreCase) Then Return Nothing
        Dim n As Integer = 0
        ' For example, " and [Note] = N'it''s' and [Fax] is null" becomes " and [Note] = @Detail1
        ' and [Fax] is null", with @Detail1 set to it's. The N prefix is dropped, and n numbers
        ' only the "=" terms, starting at 1.
        Return Regex.Replace(filter & "", term, Function(m As Match)
                                                   If Not m.Groups(3).Success Then Return " and " & m.Groups(1).Value & " is null"
                                                   n += 1
                                                   dal.AddParameter("@Detail" & n, m.Groups(3).Value.Replace("''", "'"))
                                                   Return " and " & m.Groups(1).Value & " = @Detail" & n
                                               End Function, RegexOptions.IgnoreCase)
    End Function

End Class

End Namespace
