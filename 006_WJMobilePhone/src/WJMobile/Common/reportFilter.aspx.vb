' Serves a mobile client's saved-search and list-filter requests: Page_Load sends each request to
' a handler by method name, and each handler calls stored procedures through DB, puts results into
' data and ends with sendResponse. getViewName, getHiddenFields, getSearchInFields, getQueryFields
' and getDefaultSort map a list ID such as "PROJECT" to a view and its column lists.
' searchInternal builds one SELECT against that view. Its WHERE part joins three pieces:
' getRestrictWhereClause applies rights, GL company and folder rules, the free text search adds
' LIKE clauses, and sFormatCondition adds the saved conditions. loadDataTypes must run for the
' same view before validValues or sFormatCondition, because both read the shared dataTypes table
' it fills. The SELECT returns only one page of rows.
Imports WJMobile.Phone
Imports com.TheSilentGroup.Fluorine

Namespace Global.WJMobile.Common
Public Class reportFilter
    Inherits GALTEVIO.Framework.MobilePage

    ''' <summary>
    ''' Maps each column name of the current view to the integer value of its System.TypeCode.
    ''' loadDataTypes replaces it on each call, and validValues, sFormatCondition and searchInternal
    ''' read it afterwards.
    ''' </summary>
    Private dataTypes As Hashtable
    ' Constants

    Private Const crgFixSpaces As String = """"
    Private Const crgFixSpaces1 As String = "["
    Private Const crgFixSpaces2 As String = "]"
    Private Const crgDateFormat As String = "yyyy-MM-dd"
    Const crgTimeFormat As String = "hh:mm:ss.nnn"
    Private Const crgDateTimeFormat As String = "yyyy-mm-dd hh:mm:ss.nnn"
    Const crgMonthToDateCondition As String = " BETWEEN  (CONVERT (CHAR(4), DATEPART(yy, GETDATE())) + '-' + CONVERT (CHAR(2), DATEPART(mm, GETDATE())) + '-01') AND GETDATE()"
    Const crgYearToDateCondition As String = " BETWEEN  (CONVERT (CHAR(4), DATEPART(yy, GETDATE())) + '-01-01') AND GETDATE()"
    ''' <summary>
    ''' These date conditions are instance fields, so they are evaluated once when the page object
    ''' is constructed. They use the server culture's short date format, and each is appended
    ''' directly after a bracketed field name.
    ''' </summary>
    Private crgTodayCondition As String = " = '" + Now.ToShortDateString + "'"
    Private crgOnOrAfterToday As String = " >= '" + Now.ToShortDateString + "'"
    ''' <summary>
    ''' "On or before today" compares with less than tomorrow, so rows stamped with any time during
    ''' today still match.
    ''' </summary>
    Private crgOnOrBeforeToday As String = " < '" + Now.AddDays(1).ToShortDateString + "'"
    ''' <summary>
    ''' Adding 8 days with a strict less than keeps the whole seventh day from today; the two-week
    ''' condition below uses 15 for the same reason.
    ''' </summary>
    Private crgOnOrBefore1WeekFromToday As String = " < '" + Now.AddDays(8).ToShortDateString + "'"
    Private crgOnOrBefore2WeekFromToday As String = " < '" + Now.AddDays(15).ToShortDateString + "'"
    Private crgYesterdayCondition As String = " = '" + Now.AddDays(-1).ToShortDateString + "'"

    ' CONVERT (CHAR(10), tTimeSheet.StartDate, 111) = CONVERT (CHAR(10), '2000-2-15' , 111): Does not work with MS Access databases, so resort to something similar to this for now.
    Private Const crgConvertDate1 As String = "CONVERT(CHAR(10), "
    Private Const crgConvertDate2 As String = ", 111)"
    ''' <summary>
    ''' Dispatches on methodName. "loadUI" matches but calls nothing here, and any other name falls
    ''' through the Select without a handler.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not (initRequest(True)) Then returnFailure()

        Select Case methodName
            Case "getList"
                getList()
            Case "loadUI"
            Case "loadData"
                loadData()
            Case "updateData"
                updateData()
            Case "delete"
                deleteData()
            Case "search"
                search()
        End Select
    End Sub
    ''' <summary>
    ''' Returns a comma-separated list of CMFolderKey values that getRestrictWhereClause uses inside
    ''' "CMFolderKey in (...)". The list starts with "0" so the IN list is never empty. For example,
    ''' visible folders 5 and 9 produce "0,5,9", and no visible folders produce "0".
    ''' </summary>
    Private Function getFolders(ByVal listID As String, ByVal lUserKey As Long, ByVal lCompanyKey As Long) As String
        Dim ret As String = "0"
        Dim dv As DataView

        Dim row As DataRowView
        Dim folder As String = ""

        ' List IDs not named here leave folder as an empty string, which is still passed to
        ' spInitLoad.
        Select Case UCase(listID)
            Case "COMPANY", "CLIENT", "VENDOR"
                folder = "tCMFolderCompany"
            Case "CONTACT"
                folder = "tCMFolderContact"
            Case "ACTIVITY"
                folder = "tCMFolderActivity"
            Case "LEAD"
                folder = "tCMFolderLead"
            Case "OPP", "OPPORTUNITY"
                folder = "tCMFolderOpportunity"
        End Select

        DB.RemoveParameters(False)
        DB.AddParameter("@List", folder, 0, 0)
        DB.AddParameter("@CheckTime", DBNull.Value, 0, 0)
        DB.AddParameter("@CompanyKey", lCompanyKey, 0, 0)
        DB.AddParameter("@UserKey", lUserKey, 0, 0)

        dv = DB.ExecuteDataView(CommandType.StoredProcedure, "spInitLoad")
        ' The CanView filter applies only when the session is not flagged as administrator, so
        ' administrators get every folder the procedure returns.
        If DB.Populated Then
            If Sess.Session("LoggedAdministrator", 0) <> 1 Then
                dv.RowFilter = "CanView=1"
            End If
            For Each row In dv
                ret = ret & "," & Utils.OverrideNull(row("CMFolderKey"), 0)
            Next
        End If

        Return ret
    End Function
    ''' <summary>
    ''' Returns the view that a list ID is queried from. Unknown IDs return an empty string, and
    ''' buildSource returns an empty field list for it. "OPPORTUNITY" reads from the lead view.
    ''' </summary>
    Function getViewName(ByVal listID As String) As String
        Dim ViewName As String = ""
        Select Case UCase(listID)
            Case "COMPANY", "CLIENT", "VENDOR"
                ViewName = "vListing_Company"
            Case "PROJECT"
                ViewName = "vListing_Project"
            Case "CONTACT"
                ViewName = "vListing_Contact"
            Case "OPPORTUNITY"
                ViewName = "vListing_Lead"
            Case "ACTIVITY"
                ViewName = "vListing_Activity"
            Case "TIMESHEET"
                ViewName = "vListing_TimeSheet"
            Case "PROJECTREQUEST"
                ViewName = "vListing_Request"
            Case "MYTASKS"
                ViewName = "vMobile_MyTasks"
            Case "EXPENSEREPORT"
                ViewName = "vListing_ExpenseReport"

        End Select
        Return ViewName
    End Function
    ''' <summary>
    ''' Returns the view column used for ORDER BY when a search has no saved sort. The names contain
    ''' spaces, so callers pass them through bracketName.
    ''' </summary>
    Function getDefaultSort(ByVal listID As String) As String
        Dim ret As String = ""
        Select Case UCase(listID)
            Case "COMPANY", "CLIENT", "VENDOR"
                ret = "Company Name"
            Case "PROJECT"
                ret = "Project Number"
            Case "CONTACT"
                ret = "Contact Full Name"
            Case "OPPORTUNITY"
                ret = "Opportunity Name"
            Case "ACTIVITY"
                ret = "Activity Subject"
            Case "PROJECTREQUEST"
                ret = "Request ID"
            Case "TIMESHEET"
                ret = "Start Date"
            Case "MYTASKS"
                ret = "Project Full Name"
            Case "EXPENSEREPORT"
                ret = "Full Name"
        End Select
        Return ret
    End Function
    ''' <summary>
    ''' Returns the columns that buildSource leaves out of the field list sent to the client.
    ''' Matching is on whole comma-separated names. COMPANY differs from CLIENT and VENDOR only by
    ''' also hiding ASC_Selected.
    ''' </summary>
    Function getHiddenFields(ByVal listID As String) As String
        Dim ret As String = ""
        Select Case UCase(listID)
            Case "COMPANY"
                ret = "CompanyKey,CustomFieldKey,OwnerCompanyKey,Vendor,BillableClient,ContactOwnerKey,CMFolderKey,ContactCompanyKey,PrimaryContact,CompanyName,ContactName,ASC_Selected"
            Case "CLIENT", "VENDOR"
                ret = "CompanyKey,CustomFieldKey,OwnerCompanyKey,Vendor,BillableClient,ContactOwnerKey,CMFolderKey,ContactCompanyKey,PrimaryContact,CompanyName,ContactName"
            Case "PROJECT"
                ret = "CompanyKey,ProjectKey,ClientKey,BillingContact,ProjectNumber,ProjectName,CustomFieldKey,CustomFieldKey2,ProjectTaskStatus,ProjectColor,StartDate,CompleteDate"
            Case "CONTACT"
                ret = "CompanyKey,OwnerCompanyKey,UserKey,CustomFieldKey,CompanyCustomFieldKey,CMFolderKey,FolderUserKey,ContactOwnerKey,FirstName,LastName,LinkedCompanyName"
            Case "OPPORTUNITY"
                ret = "CompanyKey,LeadKey,CMFolderKey,CustomFieldKey,LeadKey,ContactCompanyKey,ContactKey,AccountManagerKey,ContactName,CompanyName"
            Case "ACTIVITY"
                ret = "CompanyKey,ActivityKey,AssignedUserKey,OriginatorUserKey,ContactCompanyKey,ContactKey,CustomFieldKey,CustomFieldKey2,CustomFieldKey3,CMFolderKey,LeadKey,ProjectKey"
            Case "TIMESHEET"
                ret = "CompanyKey,TimeSheetKey,UserKey"
            Case "PROJECTREQUEST"
                ret = "CompanyKey,RequestKey,ClientKey,CustomFieldKey"
            Case "MYTASKS"
                ret = "TaskUserKey,UserKey,ProjectKey"
            Case "EXPENSEREPORT"
                ret = "CompanyKey,UserKey,ExpenseEnvelopeKey"

        End Select
        Return ret
    End Function
    ''' <summary>
    ''' Returns the default columns for free text search. An entry written as "Start|End" is a date
    ''' range: searchInternal matches the typed date when it falls between those two columns, and
    ''' does not use a LIKE match for that entry.
    ''' </summary>
    Function getSearchInFields(ByVal listID As String) As String
        Dim ret As String = ""
        Select Case UCase(listID)

            Case "COMPANY"
                ret = "Company Name,Client ID,Vendor ID"
            Case "CLIENT"
                ret = "Company Name,Client ID"
            Case "VENDOR"
                ret = "Company Name,Vendor ID"
            Case "PROJECT"
                ret = "Project Number,Project Name,Client ID and Name"
            Case "CONTACT"
                ret = "Contact Full Name,Contact Company Name"
            Case "OPPORTUNITY"
                ret = "Opportunity Name,Company Name,Status,Stage Name"
            Case "ACTIVITY"
                ret = "Activity Subject"
            Case "PROJECTREQUEST"
                ret = "Project Name,Project Description,Client Project Number,Client ID and Name"
            Case "TIMESHEET"
                ret = "Name,Start Date|End Date"
            Case "MYTASKS"
                ret = "Project Full Name,Task Full Name"
            Case "EXPENSEREPORT"
                ret = "Full Name,StartDate|EndDate,Envelope Number"
        End Select

        Return ret
    End Function

    ''' <summary>
    ''' Returns the default select list for search results. searchInternal aliases each column to
    ''' its name without spaces, so "Project Number" comes back as "ProjectNumber", and the first
    ''' column is the row key.
    ''' </summary>
    Function getQueryFields(ByVal listID As String) As String
        Dim ret As String = ""
        Select Case UCase(listID)
            Case "COMPANY", "CLIENT", "VENDOR"
                ret = "CompanyKey,Company Name"
            Case "PROJECT"
                ret = "ProjectKey,Project Number,Project Name,Client ID,Client Name"
            Case "CONTACT"
                ret = "UserKey,Contact Full Name,Contact Company Name,Contact Phone 1,Contact Cell,Contact Email"
            Case "OPPORTUNITY"
                ret = "LeadKey,Opportunity Name,Company Name"
            Case "ACTIVITY"
                ret = "ActivityKey,Activity Subject,Activity Type,Full Name,Phone 1,Cell Phone,Company Name,Activity Date"
            Case "TIMESHEET"
                ret = "TimeSheetKey,Name,Start Date,End Date,Total Hours,Approval Status"
            Case "PROJECTREQUEST"
                ret = "RequestKey,Project Name,Client Project Number,Client ID,Client Name,Request ID,Requested By"
            Case "MYTASKS"
                ret = "TaskUserKey,Project Full Name,Client Name,Task Name,Summary Task Name,Assigned Role,Open To Do Items,Task Plan Completion Date,Days To Complete"
            Case "EXPENSEREPORT"
                ret = "ExpenseEnvelopeKey,Full Name,Start Date,End Date,Approval Status,Expense Total"
        End Select

        Return ret
    End Function


    ''' <summary>
    ''' Builds the access filter for a list. It starts with the company key. A user without the
    ''' list's view-all right is limited to their own records. A user with the right may instead be
    ''' limited by GL company access. Folder keys are added last when the session enables folders
    ''' for that entity. Unknown list IDs return an empty string, so no access filter is applied.
    ''' </summary>
    Function getRestrictWhereClause(ByVal listID As String, ByVal lCompanyKey As Long, ByVal lUserKey As Long) As String

        Dim ret As String = ""
        Dim folders As String = ""

        ' Loads the session before any Sess property or right below is read.
        loadSession()
        Select Case UCase(listID)
            Case "COMPANY"
                ret = "OwnerCompanyKey = " & lCompanyKey
                If Not Sess.Right("viewOtherCompanies") Then
                    ret = ret & " AND ContactOwnerKey = " & lUserKey
                Else
                    ' GL company restriction is applied only on the view-all branch; restricted
                    ' users are already filtered to their own records.
                    If Sess.RestrictToGLCompany Then ret &= getRestrictGLCompanyWhereClause(lUserKey, lCompanyKey, False, "tCompany")
                End If
                If Sess.UseCompanyFolders Then
                    folders = getFolders(listID, lUserKey, lCompanyKey)
                    ' Example: with folders "0,5,9" the clause gains " and CMFolderKey in (0,5,9)
                    ' ".
                    ret = ret & " and CMFolderKey in (" & folders & ") "
                End If
            Case "CLIENT"
                ret = "BillableClient = 1 AND OwnerCompanyKey = " & lCompanyKey
                If Not Sess.Right("viewOtherCompanies") Then
                    ret = ret & " AND ContactOwnerKey = " & lUserKey
                Else
                    If Sess.RestrictToGLCompany Then ret &= getRestrictGLCompanyWhereClause(lUserKey, lCompanyKey, False, "tCompany")
                End If
                If Sess.UseCompanyFolders Then
                    folders = getFolders(listID, lUserKey, lCompanyKey)
                    ret = ret & " and CMFolderKey in (" & folders & ") "
                End If
            Case "VENDOR"
                ret = "Vendor = 1 AND OwnerCompanyKey = " & lCompanyKey
                If Not Sess.Right("viewOtherCompanies") Then
                    ret = ret & " AND ContactOwnerKey = " & lUserKey
                Else
                    If Sess.RestrictToGLCompany Then ret &= getRestrictGLCompanyWhereClause(lUserKey, lCompanyKey, False, "tCompany")
                End If
                If Sess.UseCompanyFolders Then
                    folders = getFolders(listID, lUserKey, lCompanyKey)
                    ret = ret & " and CMFolderKey in (" & folders & ") "
                End If
            Case "PROJECT"
                ret = "CompanyKey = " & lCompanyKey
                If Not Sess.Right("prjAccessAny") Then
                    ' Without prjAccessAny, projects are limited to those with a tAssignment row
                    ' for this user.
                    ret = ret & " and ProjectKey in (Select ProjectKey from tAssignment (nolock) where UserKey = " & lUserKey & ") "
                Else
                    If Sess.RestrictToGLCompany Then ret &= getRestrictGLCompanyWhereClause(lUserKey, lCompanyKey)
                End If
            Case "CONTACT"
                ret = "OwnerCompanyKey = " & lCompanyKey
                If Not Sess.Right("viewOtherContacts") Then
                    ret = ret & " and ContactOwnerKey = " & lUserKey
                Else
                    If Sess.RestrictToGLCompany Then ret &= getRestrictGLCompanyWhereClause(lUserKey, lCompanyKey, False, "tUser")
                End If
                If Sess.UseContactFolders Then
                    folders = getFolders(listID, lUserKey, lCompanyKey)
                    ret = ret & " and CMFolderKey in (" & folders & ") "
                End If
            Case "OPPORTUNITY"
                ret = "CompanyKey = " & lCompanyKey
                If Not Sess.Right("viewOtherOpp") Then
                    ret = ret & " and AccountManagerKey = " & lUserKey
                Else
                    If Sess.RestrictToGLCompany Then ret &= getRestrictGLCompanyWhereClause(lUserKey, lCompanyKey)
                End If
                If Sess.UseOppFolders Then
                    folders = getFolders(listID, lUserKey, lCompanyKey)
                    ret = ret & " and CMFolderKey in (" & folders & ") "
                End If
            Case "ACTIVITY"
                ret = "CompanyKey = " & lCompanyKey
                If Not Sess.Right("viewOtherActivities") Then
                    ret = ret & " and (AssignedUserKey = " & lUserKey & " or OriginatorUserKey = " & lUserKey & ") "
                Else
                    ' Activities pass True, so rows with no GL company still show to users who
                    ' have the view-all right.
                    If Sess.RestrictToGLCompany Then ret &= getRestrictGLCompanyWhereClause(lUserKey, lCompanyKey, True)
                End If
                ' This private-activity filter is added on both branches, so a private activity
                ' appears only to its assigned or originating user.
                ret = ret & " AND (ISNULL(Private, 0) = 0 OR (Private = 1 AND (AssignedUserKey = " & lUserKey & " OR OriginatorUserKey = " & lUserKey & "))) "
                If Sess.UseActivityFolders Then
                    folders = getFolders(listID, lUserKey, lCompanyKey)
                    ret = ret & " and CMFolderKey in (" & folders & ") "
                End If
            Case "TIMESHEET"
                ret = "CompanyKey = " & lCompanyKey
                If Not Sess.Right("billingviewalltime") Then
                    ret = ret & " AND UserKey = " & lUserKey
                Else
                    If Sess.RestrictToGLCompany Then ret &= getRestrictGLCompanyWhereClause(lUserKey, lCompanyKey)
                End If
            Case "EXPENSEREPORT"
                ret = "CompanyKey = " & lCompanyKey
                If Not Sess.Right("billingviewallexpense") Then
                    ret = ret & " AND UserKey = " & lUserKey
                Else
                    If Sess.RestrictToGLCompany Then ret &= getRestrictGLCompanyWhereClause(lUserKey, lCompanyKey)
                End If
            ' PROJECTREQUEST and MYTASKS have no rights branch; MYTASKS is always limited to the
            ' current user.
            Case "PROJECTREQUEST"
                ret = "CompanyKey = " & lCompanyKey
            Case "MYTASKS"
                ret = "CompanyKey = " & lCompanyKey & " AND UserKey = " & lUserKey

        End Select
        Return ret
    End Function

    ''' <summary>Gets restrict where clause for GLCompany.
    ''' </summary>
    ''' <param name="userKey">The user key.</param>
    ''' <param name="companyKey">The company key.</param>
    ''' <param name="allowNullGLCompany">if set to <c>true</c> [allow null GL Company].</param>
    ''' <param name="GLCompanyAccessEntity">Format is 'tUser' for tUser.GLCompanyKey - leave out for GLCompanyKey field on parent table.</param>
    ''' <returns>System.String.</returns>
    Protected Function getRestrictGLCompanyWhereClause(ByVal userKey As Long, ByVal companyKey As Long, Optional ByVal allowNullGLCompany As Boolean = False, Optional ByVal GLCompanyAccessEntity As String = "") As String
        Dim retVal As String = ""
        Dim strEntityKeyName As String = ""
        ' With an entity name, the filter checks the entity's own key against tGLCompanyAccess and
        ' does not use a GLCompanyKey column on the view.
        If GLCompanyAccessEntity.Length > 0 Then

            ' Drops the first character and appends "Key". For example, "tCompany" becomes
            ' "CompanyKey" and "tUser" becomes "UserKey"; the entity name must therefore have a
            ' one-character prefix.
            strEntityKeyName = GLCompanyAccessEntity.Substring(1, GLCompanyAccessEntity.Length - 1)
            strEntityKeyName &= "Key"

            ' Each form returns a clause that starts with " AND ", so it can only be appended to a
            ' non-empty clause, as getRestrictWhereClause does.
            retVal = " AND ( " & vbCrLf
            retVal &= strEntityKeyName & " IN (" & vbCrLf
            retVal &= " SELECT glca.EntityKey " & vbCrLf
            retVal &= " FROM tUserGLCompanyAccess uglca (nolock) " & vbCrLf
            retVal &= " INNER JOIN tGLCompanyAccess glca (nolock) " & vbCrLf
            retVal &= " ON uglca.GLCompanyKey = glca.GLCompanyKey AND glca.Entity = '" & GLCompanyAccessEntity & "' " & vbCrLf
            retVal &= " WHERE uglca.UserKey = " & userKey & vbCrLf
            retVal &= " AND glca.CompanyKey = " & companyKey & vbCrLf
            retVal &= " )) " & vbCrLf
            Return retVal
        End If

        ' Without an entity name, the view's own GLCompanyKey must be one the user has access to.
        ' allowNullGLCompany also admits rows that have no GL company.
        If allowNullGLCompany Then
            retVal = " AND (GLCompanyKey IS NULL OR GLCompanyKey IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ")) " & vbCrLf
        Else
            retVal = " AND (GLCompanyKey IN (SELECT GLCompanyKey FROM tUserGLCompanyAccess (nolock) WHERE UserKey = " & userKey & ")) " & vbCrLf
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Reads the search key and list ID from the query string and returns the serialized result
    ''' directly, unlike loadData, which fills data and sends it. An empty string is returned when
    ''' the key finds no search, or when there is no key and no list ID.
    ''' </summary>
    Protected Function loadUI() As String
        Dim mobileSearchKey As Long = Utils.OverrideBlank(Request.QueryString("Key"), 0, "")
        Dim listID As String = Utils.OverrideBlank(Request.QueryString("ListID"))
        Dim ret As New ASObject

        ret("listID") = listID

        If mobileSearchKey > 0 Then
            DB.RemoveParameters(False)
            DB.AddParameter("@MobileSearchKey", mobileSearchKey, 0, 0)
            ' Table 0 of sptMobileSearchGetDetails is the search header and table 1, when present,
            ' holds its conditions; searchInternal and loadData read the same layout.
            Dim ds As DataSet = DB.ExecuteDataset("sptMobileSearchGetDetails")
            If DB.Populated Then
                ret("header") = ds.Tables(0)
                If ds.Tables.Count > 1 Then
                    ret("conditions") = ds.Tables(1)
                End If
                If listID.Length > 0 Then
                    ret("fields") = buildSource(listID)
                End If
                Return SerializeASObject(ret)
            End If
        Else
            If listID.Length > 0 Then
                ret("fields") = buildSource(listID)
                Return SerializeASObject(ret)
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Returns the stored header and conditions of a saved search together with the field list of
    ''' its view. When a search key is given, the list ID stored with the search replaces the one
    ''' the client sent, so the fields always match that search's view.
    ''' </summary>
    Protected Function loadData() As String
        Dim mobileSearchKey As Long = Utils.OverrideBlank(parms("SearchKey"), 0, "")
        Dim listID As String = Utils.OverrideBlank(parms("ListID"))
        data("listID") = listID
        If mobileSearchKey > 0 Then
            DB.RemoveParameters(False)
            DB.AddParameter("@MobileSearchKey", mobileSearchKey, 0, 0)
            Dim ds As DataSet = DB.ExecuteDataset("sptMobileSearchGetDetails")
            If DB.Populated Then
                Dim dv As DataView = ds.Tables(0).Copy.DefaultView
                ' dv(0) assumes that DB.Populated means table 0 has at least one row.
                listID = Utils.OverrideNull(dv(0)("ListID"), "")
                addTable(ds.Tables(0), "header", "", True)
                If ds.Tables.Count > 1 Then
                    addTable(ds.Tables(1), "conditions", "", True)
                End If
                If listID.Length > 0 Then
                    data("fields") = buildSource(listID)
                End If
            End If
            sendResponse()
        Else
            If listID.Length > 0 Then
                data("fields") = buildSource(listID)
            End If
            sendResponse()
        End If
        Return ""
    End Function

    ' THIS IS USED FROM WITHIN THE TRAPEZE APPLICATION - ADD ANYTHING HERE CAREFULLY.
    Private Sub updateData()
        Dim search As ASObject = parms("search")
        Dim conditions As ASObject = parms("conditions")
        Dim ret As Long
        Dim listID As String = Utils.OverrideBlank(search("ListID"))
        Dim isDefaultSearch As Boolean = False
        Dim listKeys As ASObject

        ' Keys below 1000 count as default searches, and a missing key reads as 0, which also
        ' counts as default. Conditions of a default search are saved with condition key 0 and do
        ' not use the keys the client sent.
        If Utils.OverrideBlank(search("MobileSearchKey"), 0, "") < 1000 Then
            isDefaultSearch = True
        End If
        Try
            DB.RemoveParameters(False)
            DB.AddParameter("@MobileSearchKey", Utils.OverrideBlank(search("MobileSearchKey"), 0, ""), 0, 0)
            DB.AddParameter("@CompanyKey", companyKey, 0, 0)
            DB.AddParameter("@ListID", listID, 0, 0)
            DB.AddParameter("@UserKey", userKey, 0, 0)
            DB.AddParameter("@SearchName", Utils.OverrideBlank(search("SearchName")), 0, 0)
            DB.AddParameter("@SortField", Utils.DBValue(search("SortField")), 0, 0)
            DB.AddParameter("@SortDirection", Utils.OverrideBlank(search("SortDirection"), "ASC"), 0, 0)
            DB.AddParameter("@GroupField", Utils.DBValue(search("GroupField")), 0, 0)

            DB.ExecNonQuery("sptMobileSearchUpdate")
            ' The procedure's return value is taken as the saved search key. If the call throws,
            ' ret stays 0 and only the error is sent back.
            ret = DB.ReturnValue
            data("Key") = ret
        Catch ex As Exception
            appendError(ex.Message, "", 0, "")
        End Try


        If ret > 0 Then
            If conditions Is Nothing Then
                sendResponse()
            Else
                Dim deleted() As Object = conditions("deleted")
                If Not deleted Is Nothing Then
                    For Each condDeleted As Object In deleted
                        ' Entries with no positive key are skipped, since there is no stored
                        ' condition to delete.
                        If Utils.OverrideBlank(condDeleted("MobileSearchConditionKey"), 0, "") > 0 Then
                            DB.RemoveParameters(False)
                            DB.AddParameter("@MobileSearchConditionKey", Utils.OverrideBlank(condDeleted("MobileSearchConditionKey"), 0, ""), 0, 0)
                            DB.ExecNonQuery("sptMobileSearchConditionDelete")
                        End If
                    Next
                End If


                Dim conds() As Object = conditions("list")
                listKeys = New ASObject
                If Not conds Is Nothing Then
                    Dim viewName As String = getViewName(listID)

                    Dim fieldName, value1, value2 As String
                    ' Loads column types for the list's view, because validValues reads them to
                    ' reject values that would fail once placed in SQL.
                    loadDataTypes(viewName)
                    For Each cond As Object In conds
                        fieldName = Utils.OverrideBlank(cond("FieldName"), "")
                        value1 = Utils.OverrideBlank(cond("Value1"), "")
                        value2 = Utils.OverrideBlank(cond("Value2"), "")
                        ' Invalid conditions are not saved. Each one adds an error naming its
                        ' field, and the remaining conditions are still processed.
                        If validValues(fieldName, value1, value2, Utils.OverrideBlank(cond("Condition"), "")) Then
                            Try
                                DB.RemoveParameters(False)
                                If isDefaultSearch Then
                                    DB.AddParameter("@MobileSearchConditionKey", 0, 0, 0)
                                Else
                                    DB.AddParameter("@MobileSearchConditionKey", Utils.OverrideBlank(cond("MobileSearchConditionKey"), 0, ""), 0, 0)
                                End If

                                DB.AddParameter("@MobileSearchKey", ret, 0, 0)
                                DB.AddParameter("@FieldName", Utils.DBValue(cond("FieldName")), 0, 0)
                                DB.AddParameter("@Condition", Utils.DBValue(cond("Condition")), 0, 0)
                                DB.AddParameter("@Value1", Utils.DBValue(cond("Value1")), 0, 0)
                                DB.AddParameter("@Value2", Utils.DBValue(cond("Value2")), 0, 0)
                                DB.ExecNonQuery("sptMobileSearchConditionUpdate")
                            Catch ex As Exception
                                appendError(ex.Message, "", 0, "")
                            End Try
                            ' The client's own condition key (empty for new ones) indexes the
                            ' result, so the client can match each saved row back to its local
                            ' entry.
                            Dim key As String = Utils.OverrideBlank(cond("MobileSearchConditionKey"))
                            listKeys(key) = DB.ReturnValue.ToString
                        Else
                            appendError("Filter Condition " & fieldName & " had invalid value(s) and was not saved.", "", 0, "")
                        End If
                    Next
                    data("listKeys") = listKeys
                End If
                sendResponse()
            End If
        Else
            sendResponse()
        End If
    End Sub

    ''' <summary>
    ''' Deletes a saved search. The user key is passed with the search key, so the procedure can
    ''' limit the delete to that user's searches.
    ''' </summary>
    Private Sub deleteData()
        DB.RemoveParameters(False)
        DB.AddParameter("@MobileSearchKey", Utils.OverrideBlank(parms("MobileSearchKey"), 0, ""), 0, 0)
        DB.AddParameter("@UserKey", userKey, 0, 0)
        DB.ExecNonQuery("sptMobileSearchDelete")
        sendResponse()
    End Sub

    ''' <summary>
    ''' Returns the view's visible columns as objects with "data" (the column name) and "type" (the
    ''' .NET type name, such as "String" or "DateTime"). Hidden fields are left out, and an unknown
    ''' list ID gives an empty array.
    ''' </summary>
    Private Function buildSource(ByVal ListID As String) As Array
        Dim ViewName As String = ""
        Dim hiddenFields As String = ""
        Dim ret As New ArrayList

        ViewName = getViewName(ListID)

        hiddenFields = getHiddenFields(ListID)

        If ViewName.Length = 0 Then
            Return ret.ToArray
        End If

        DB.RemoveParameters(False)

        ' The predicate 1 = 2 returns no rows but still gives the view's column names and types.
        Dim dt As DataTable = DB.ExecuteDataTable(CommandType.Text, "Select * from " & ViewName & " (nolock) Where 1 = 2")
        Dim item As ASObject
        ' Commas on both sides make the match whole-name only. ",CompanyKey," is not found inside
        ' ",ContactCompanyKey,", so a hidden CompanyKey does not also hide ContactCompanyKey.
        Dim lookFor As String = "," & hiddenFields & ","

        For intCol As Int16 = 0 To dt.Columns.Count - 1
            If lookFor.IndexOf("," & dt.Columns(intCol).ColumnName & ",") = -1 Then
                item = New ASObject
                item("data") = dt.Columns(intCol).ColumnName
                item("type") = dt.Columns(intCol).DataType.Name
                ret.Add(item)
            End If
        Next

        Return ret.ToArray
    End Function

    ''' <summary>
    ''' Returns the user's saved searches for the requested list as the "standard" table of the
    ''' response.
    ''' </summary>
    Private Sub getList()
        DB.RemoveParameters(False)
        DB.AddParameter("@UserKey", userKey, 0, 0)
        DB.AddParameter("@ListID", Utils.DBValue(parms("ListID")), 0, 0)
        Dim ds As DataSet = DB.ExecuteDataset("sptMobileSearchGetList")
        addTable(ds.Tables(0), "standard", "", True)
        sendResponse()
    End Sub

    ''' <summary>
    ''' Runs the same query as getList but returns the table in an ASObject and does not send a
    ''' response.
    ''' </summary>
    Function getInitList(ByVal lUserKey As Long, ByVal listID As String) As ASObject
        'Returns the initial searches for the company
        DB.RemoveParameters(False)
        DB.AddParameter("@UserKey", lUserKey, 0, 0)
        DB.AddParameter("@ListID", listID, 0, 0)
        Dim ds As DataSet = DB.ExecuteDataset("sptMobileSearchGetList")
        Dim ret As New ASObject
        ret("standard") = ds.Tables(0)
        Return ret
    End Function

    ''' <summary>
    ''' Handles a search request. A saved search's stored list ID replaces the client's list ID.
    ''' Client-supplied search and select columns replace the list defaults when given. The page of
    ''' rows and the counts are sent back even when the search throws; in that case the counts stay
    ''' 0.
    ''' </summary>
    Private Sub search()

        Dim savedSearch As Long = Utils.OverrideBlank(parms("savedSearch"), 0, "")
        Dim listID As String = Utils.OverrideBlank(parms("listID"), "")
        Dim searchText As String = Utils.OverrideBlank(parms("searchText"), "")
        Dim page As Long = Utils.OverrideBlank(parms("page"), 0, "")
        If savedSearch > 0 Then
            DB.RemoveParameters(False)
            DB.AddParameter("@MobileSearchKey", savedSearch, 0, 0)
            Dim dsSaved As DataSet = DB.ExecuteDataset("sptMobileSearchGetDetails")
            ' Rows(0) assumes that DB.Populated means at least one header row.
            If DB.Populated Then listID = Utils.OverrideNull(dsSaved.Tables(0).Rows(0)("ListID"), "")
        End If
        Dim restrictWhereClause As String = getRestrictWhereClause(listID, companyKey, userKey)
        Dim searchInFields As String = Utils.OverrideBlank(parms("searchInFields"), "")
        Dim queryFields As String = Utils.OverrideBlank(parms("queryFields"), "")
        If searchInFields = "" Then
            searchInFields = getSearchInFields(listID)
        End If
        If queryFields = "" Then
            queryFields = getQueryFields(listID)
        End If

        Dim totalCount, endCount As Long
        Dim groupField As String = ""
        Dim groupFieldDataType As String = ""

        Try

            ' Records the saved search as the user's default for this list before running it; a
            ' key of 0 skips this.
            updateDefaultSearch(companyKey, userKey, listID, savedSearch)
            Dim Table As Array = searchInternal(savedSearch, listID, restrictWhereClause, searchText, searchInFields, queryFields, page, totalCount, endCount, groupField, groupFieldDataType)
            data("table") = Table
        Catch ex As Exception
            appendError(ex.Message, "", 0, "")
        End Try

        data("totalCount") = totalCount
        data("endCount") = endCount
        data("groupField") = groupField
        data("groupFieldDataType") = groupFieldDataType

        sendResponse()
    End Sub

    ''' <summary>
    ''' Builds and runs the SELECT for one page of results. totalCount, endCount, groupField and
    ''' groupFieldDataType are returned through ByRef. A saved search supplies the conditions, group
    ''' field and sort, and a missing or unfound search falls back to the list's default sort. The
    ''' full result is fetched, and only the requested page is copied into ASObjects.
    ''' </summary>
    Public Function searchInternal(ByVal mobileSearchKey As Long, ByVal listID As String, ByVal restrictWhereClause As String, _
                                   ByVal searchText As String, ByVal searchInFields As String, ByVal queryFields As String, _
                                   ByVal page As Long, ByRef totalCount As Long, ByRef endCount As Long, ByRef groupField As String, ByRef groupFieldDataType As String) As Array

        Dim SQL As String = ""
        Dim retClause As String = ""
        Dim viewName As String = ""
        Dim searchCriteria As String = ""
        Dim userSearchClause As String = ""
        Dim finalClause As String = ""
        Dim sGroupBy As String = ""
        Dim sSortByField As String = ""
        Dim sSortByDirection As String = "ASC"
        Dim displayFieldsArray As Array
        Dim vCond As String

        Dim arrSort As New ArrayList
        Dim vReturn As Object
        Dim itemCount As Integer

        Dim conditions As New DataTable
        groupField = ""
        ' The group data type defaults to "S" (string) when there is no group field.
        groupFieldDataType = "S"

        If mobileSearchKey > 0 Then
            DB.RemoveParameters(False)
            DB.AddParameter("@MobileSearchKey", mobileSearchKey, 0, 0)
            Dim ds As DataSet = DB.ExecuteDataset("sptMobileSearchGetDetails")
            If DB.Populated Then
                Dim dv As DataView = ds.Tables(0).Copy.DefaultView
                If ds.Tables.Count > 1 Then
                    conditions = ds.Tables(1)
                End If
                listID = Utils.OverrideNull(dv(0)("ListID"), "")
                groupField = Utils.OverrideNull(dv(0)("GroupField"), "")
                sSortByField = Utils.OverrideNull(dv(0)("SortField"), "")
                sSortByDirection = Utils.OverrideNull(dv(0)("SortDirection"), "ASC")

                ' The stored value "none", in any case, means no grouping or no sort.
                If groupField.ToLower = "none" Then groupField = ""
                If sSortByField.ToLower = "none" Then sSortByField = ""

                ' Group field first, then the sort field, with one entry when both are the same
                ' column.
                If groupField.Length > 0 Then
                    If sSortByField.Length > 0 Then
                        If groupField <> sSortByField Then
                            arrSort.Add(groupField)
                            arrSort.Add(sSortByField)
                        Else
                            arrSort.Add(groupField)
                        End If
                    Else
                        sSortByField = getDefaultSort(listID)
                        If groupField <> sSortByField Then
                            arrSort.Add(groupField)
                            arrSort.Add(sSortByField)
                        Else
                            arrSort.Add(groupField)
                        End If
                    End If
                Else
                    If sSortByField.Length = 0 Then
                        sSortByField = getDefaultSort(listID)
                        arrSort.Add(sSortByField)
                    End If
                End If
            Else
                ' A key whose details are not found is treated as no saved search, so the default
                ' sort below applies.
                mobileSearchKey = 0
            End If
        End If

        If mobileSearchKey = 0 Then
            sSortByField = getDefaultSort(listID)
            arrSort.Add(sSortByField)
        End If
        viewName = getViewName(listID)

        loadDataTypes(viewName)

        If groupField.Length > 0 Then
            Dim iDataType As Integer
            ' The group field's TypeCode is looked up in the view's types. A value not found there
            ' falls back to 4 (Char), which gsGetFieldType reports as "S".
            iDataType = Utils.OverrideBlank(dataTypes(groupField), 4, "")
            groupFieldDataType = gsGetFieldType(iDataType, True)        'True returns it in the short format
        End If

        displayFieldsArray = queryFields.Split(",")

        retClause = ""
        If groupField.Length > 0 Then
            If retClause.Length = 0 Then
                ' The group column is selected first under the alias GroupField, so each result
                ' row carries it under a fixed name.
                retClause = bracketName(groupField) & " As GroupField "
            Else
                retClause = retClause & ", " & bracketName(groupField) & " As GroupField "
            End If
        End If
        For itemCount = 0 To displayFieldsArray.Length - 1
            If retClause.Length = 0 Then
                ' Each display column is aliased to its name with spaces removed. For example,
                ' "Client Name" becomes [Client Name] As [ClientName], and those aliases become
                ' the keys of each returned row.
                retClause = bracketName(displayFieldsArray(itemCount).ToString) & " As " & bracketName(Utils.Replace(displayFieldsArray(itemCount).ToString, " ", ""))
            Else
                retClause &= ", " & bracketName(displayFieldsArray(itemCount).ToString) & " As " & bracketName(Utils.Replace(displayFieldsArray(itemCount).ToString, " ", ""))
            End If
        Next


        ' Builds the ORDER BY list, despite the variable name. The group column sorts in SQL's
        ' default ascending order and the sort column follows with its direction. For example,
        ' group "Company Name" with sort "Activity Date" DESC gives "[Company Name], [Activity
        ' Date] DESC".
        sGroupBy = ""
        If groupField.Length > 0 Then
            sGroupBy = bracketName(groupField)
        End If
        If sSortByField.Length > 0 Then
            If sGroupBy.Length > 0 Then
                sGroupBy &= ", "
            End If
            Dim sortDirection As String = "ASC"
            ' Any direction other than "DESC", in any case or with spaces around it, becomes ASC.
            If sSortByDirection IsNot Nothing AndAlso sSortByDirection.Trim.ToUpper = "DESC" Then sortDirection = "DESC"
            sGroupBy = sGroupBy & bracketName(sSortByField) & " " & sortDirection
        End If

        userSearchClause = ""
        If searchText.Length > 0 Then
            ' The text is passed through DBSafe and upper-cased, and each column is wrapped in
            ' UPPER, so the LIKE match ignores case.
            searchText = Utils.DBSafe(searchText)
            searchText = UCase(searchText)
            'Now get the fields to search in...
            Dim arrSearchIn As Array

            arrSearchIn = searchInFields.Split(",")
            For itemCount = 0 To arrSearchIn.Length - 1
                ' IndexOf greater than 0 means the pipe is inside the entry and not its first
                ' character, so "Start Date|End Date" is treated as a date range.
                If arrSearchIn(itemCount).ToString.IndexOf("|") > 0 Then
                    Dim dateRange As String()
                    Dim dateConvert As String
                    dateRange = arrSearchIn(itemCount).ToString.Split("|")
                    ' The typed text is converted using the session culture. If it does not parse
                    ' as a date, this range entry adds nothing, and the other search columns still
                    ' apply.
                    dateConvert = Utils.ToSystemDate(searchText, "", Sess.Culture)
                    If IsDate(dateConvert) Then
                        If userSearchClause.Length > 0 Then userSearchClause &= " OR "
                        userSearchClause &= "(" & bracketName(dateRange(0)) & " <= '" & dateConvert & "' AND " & bracketName(dateRange(1)) & " >= '" & dateConvert & "')" & vbCrLf
                    End If
                Else
                    ' Search columns are combined with OR, so a row matches when any one of them
                    ' contains the text.
                    If userSearchClause.Length > 0 Then userSearchClause &= " OR "
                    userSearchClause = userSearchClause & "UPPER(" & bracketName(arrSearchIn(itemCount).ToString) & ") like '%" & searchText & "%' " & vbCrLf
                End If
            Next
        End If

        'User specified Search Fields
        searchCriteria = ""
        If conditions.Rows.Count > 0 Then
            Dim row As DataRow
            For Each row In conditions.Rows
                ' sFormatCondition returns an empty string for unknown fields or invalid values,
                ' and those conditions are dropped without error.
                vCond = sFormatCondition(row)
                If vCond.Length > 0 Then
                    If searchCriteria.Length = 0 Then
                        searchCriteria = vCond & vbCrLf
                    Else
                        searchCriteria &= "and " & vCond & vbCrLf
                    End If
                End If

            Next
        End If

        ' The three parts are ANDed. The access filter and the text search are each wrapped in
        ' parentheses so that their inner ORs stay grouped. Example: "(CompanyKey = 1) and ([Name]
        ' like ... OR ...) and [Status] = 'Open'".
        finalClause = ""
        If restrictWhereClause.Length > 0 Then
            finalClause = "(" & restrictWhereClause & ")" & vbCrLf
        End If
        If userSearchClause.Length > 0 Then
            If finalClause.Length = 0 Then
                finalClause = "(" & userSearchClause & ")" & vbCrLf
            Else
                finalClause = finalClause & "and  (" & userSearchClause & ")" & vbCrLf
            End If
        End If
        If searchCriteria.Length > 0 Then
            If finalClause.Length = 0 Then
                finalClause = searchCriteria & vbCrLf
            Else
                finalClause = finalClause & "and  " & searchCriteria & vbCrLf
            End If
        End If

        SQL = "select " & retClause & vbCrLf
        SQL = SQL & " from " & viewName & vbCrLf
        If finalClause.Length > 0 Then
            SQL = SQL & " where " & finalClause & vbCrLf
        End If
        If sGroupBy.Length > 0 Then
            SQL = SQL & " order by " & sGroupBy & vbCrLf
        End If
        Dim tablePageSize As Long, fromRecord As Long, toRecord As Long
        Dim retAO As New ArrayList

        ' The page size comes from the mobilePageSize app setting, defaulting to 20. Pages are
        ' zero-based: page 2 covers rows 40 to 59.
        tablePageSize = Utils.OverrideBlank(Utils.GetAppSetting("mobilePageSize"), 20, "")
        fromRecord = page * tablePageSize

        toRecord = fromRecord + tablePageSize - 1

        totalCount = 0
        endCount = 0

        DB.RemoveParameters(False)
        Dim dt As DataTable = DB.ExecuteDataTable(CommandType.Text, SQL)
        ' A page that starts past the last row returns an empty array with both counts left at 0.
        If fromRecord >= dt.Rows.Count Then

            Return retAO.ToArray
        End If
        ' Example: with 45 rows and page 2, toRecord is cut from 59 to 44, so totalCount is 45 and
        ' endCount is 45.
        If toRecord >= dt.Rows.Count Then
            toRecord = dt.Rows.Count - 1
        End If
        totalCount = dt.Rows.Count
        endCount = toRecord + 1
        Dim r As ASObject
        Dim i As Long
        Dim c As Integer

        For i = fromRecord To toRecord
            r = New ASObject
            For c = 0 To dt.Columns.Count - 1
                r(dt.Columns(c).ColumnName) = dt.Rows(i).Item(c)
            Next
            retAO.Add(r)
        Next

        Return retAO.ToArray
    End Function

    ''' <summary>
    ''' Wraps a column name in square brackets and doubles any closing bracket inside it, so "a]b"
    ''' becomes "[a]]b]". Nothing becomes "[]".
    ''' </summary>
    Private Function bracketName(ByVal name As String) As String
        If name Is Nothing Then name = ""
        Return "[" & name.Replace("]", "]]") & "]"
    End Function

    ''' <summary>
    ''' Replaces dataTypes with the column types of the given view. It must run before validValues
    ''' or sFormatCondition, because a column missing from the table makes both of them reject the
    ''' condition.
    ''' </summary>
    Private Sub loadDataTypes(ByVal viewName As String)

        dataTypes = New Hashtable

        DB.RemoveParameters(False)

        ' Create a datatable and loop through the schema for the viewname, and fill a second hashtable of fields and dbtypes
        ' which we can refer to when creating conditions

        Dim value As String
        Dim dt As DataTable = DB.ExecuteDataTable(CommandType.Text, "Select * from " & viewName & " (nolock) Where 1 = 2")

        Dim dbType As Integer

        For col As Int16 = 0 To dt.Columns.Count - 1
            value = dt.Columns(col).ColumnName
            ' The stored value is the integer System.TypeCode of the column's .NET type;
            ' gsGetFieldType groups these values.
            dbType = Type.GetTypeCode(dt.Columns(col).DataType)
            dataTypes.Add(value, dbType)
        Next
    End Sub

    ''' <summary>
    ''' Stores the given saved search as the user's default for the list. A key of 0 does nothing,
    ''' so plain unsaved searches leave the stored default unchanged.
    ''' </summary>
    Sub updateDefaultSearch(ByVal lCompanyKey As Long, ByVal lUserKey As Long, ByVal listID As String, ByVal mobileSearchKey As Long)
        If mobileSearchKey = 0 Then Exit Sub
        DB.RemoveParameters(False)
        DB.AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey, 0, 0)
        DB.AddParameter("@UserKey", SqlDbType.Int, 16, lUserKey, 0, 0)
        DB.AddParameter("@ListID", SqlDbType.VarChar, 100, listID, 0, 0)
        DB.AddParameter("@MobileSearchKey", SqlDbType.Int, 16, mobileSearchKey, 0, 0)
        DB.ExecNonQuery(CommandType.StoredProcedure, "sptMobileSearchUpdateDefaultSearch", False)
    End Sub

    Function validValues(ByVal fieldName As String, ByVal value1 As String, ByVal value2 As String, Optional ByVal condition As String = "") As Boolean
        ' the purpose of this function is to catch conditions that would throw an error later. 
        ' For example, a number field searched with text
        ' or a date field searched with text
        If dataTypes(fieldName) Is Nothing Then Return False
        ' A type that reads as blank falls back to 4 (Char), which gsGetFieldType treats as
        ' alphanumeric.
        Dim dbType As Integer = Utils.OverrideBlank(dataTypes(fieldName), 4, "")
        Dim iFieldType As String = gsGetFieldType(dbType)
        ' For "Any Of", each pipe-separated value is checked alone with an empty condition. For
        ' example, "1|x" on a numeric field fails on "x".
        If condition = "Any Of" Then
            For Each v As String In Split(value1, "|")
                If Not validValues(fieldName, v, "") Then Return False
            Next
            Return True
        End If

        Select Case iFieldType
            Case "Numeric"
                ' An empty first value is allowed on a numeric field only for conditions matching
                ' "is*blank", which covers both "is blank" and "is not blank"; other empty numeric
                ' values fail.
                If Not IsNumeric(value1) AndAlso Not (value1.Length = 0 AndAlso LCase(condition) Like "is*blank") Then Return False
                If value2.Length > 0 Then
                    If Not IsNumeric(value2) Then Return False
                End If
            Case "Date"
                ' Empty date values pass, because date conditions such as "today" or "last week"
                ' carry no value.
                If value1.Length > 0 Then
                    If Not IsDate(value1) Then Return False
                End If
                If value2.Length > 0 Then
                    If Not IsDate(value2) Then Return False
                End If

            Case Else
                ' Nothing to check for alphanumeric fields
        End Select
        Return True
    End Function


    ''' <summary>
    ''' Turns one stored condition row into a SQL predicate of the form "[Field] operator value". It
    ''' returns an empty string when the field is not in dataTypes, when validValues rejects the
    ''' values, or when the condition name is not recognised. Example: "contains" with "Ruby's" on a
    ''' text field gives "[Company Name] LIKE '%Ruby''s%'".
    ''' </summary>
    Private Function sFormatCondition(ByVal row As DataRow) As String

        'Given a specific condition - format it and return (or raise exception)
        Dim fieldName As String
        Dim condition As String
        Dim value1 As String
        Dim value2 As String
        Dim formattedCondition As String = ""
        Dim dbType As Integer

        fieldName = Utils.OverrideNull(row("FieldName"), "")
        condition = Utils.OverrideNull(row("Condition"), "")
        value1 = Utils.OverrideNull(row("Value1"), "")
        value2 = Utils.OverrideNull(row("Value2"), "")

        If dataTypes(fieldName) Is Nothing Then Return ""
        If Not validValues(fieldName, value1, value2, condition) Then Return ""
        dbType = Utils.OverrideBlank(dataTypes(fieldName), 4, "")

        Dim iDataType As Integer
        iDataType = dbType
        Dim iFieldType As String = gsGetFieldType(iDataType)

        'Add single quotes to strings and date fields.
        'In case of date fields, convert other date formats to yyyy-mm-dd format
        Dim sTempOutput As String

        ' This check is case-sensitive, while the operator Select below lower-cases the condition.
        ' SplitAnyOf builds the IN list, and the second value is cleared.
        If condition = "Any Of" Then
            value1 = SplitAnyOf(value1, iDataType)
            value2 = ""
        Else
            Select Case iFieldType
                Case "Alphanumeric"
                    value1 = sAddSingleQuotes(value1, condition)
                    If value2 <> "" Then
                        value2 = sAddSingleQuotes(value2, condition)
                    End If

                Case "Date"

                    If value1 <> "" Then
                        ' Date values are reparsed and rewritten as short date strings in the
                        ' current culture, then quoted.
                        sTempOutput = sConvertDateTimeToDB(value1, iDataType)
                        value1 = sAddSingleQuotes(sTempOutput, condition)
                    End If
                    If value2 <> "" Then
                        sTempOutput = sConvertDateTimeToDB(value2, iDataType)
                        value2 = sAddSingleQuotes(sTempOutput, condition)
                    End If

                Case Else
                    'Nothing to add...numeric
            End Select
        End If

        ' Operators that end in "today", the to-date ranges and "last week" ignore the entered
        ' values and use the date fields or sBuildLastWeekCondition.
        Select Case condition.ToLower
            Case "equal to"
                formattedCondition = " = " & value1
            Case "not equal to"
                formattedCondition = " != " & value1
            Case "between"
                formattedCondition = " BETWEEN " & value1 & " AND " & value2
            Case "not between"
                formattedCondition = " NOT BETWEEN " & value1 & " AND " & value2
            Case "greater than"
                formattedCondition = " > " & value1
            Case "less than"
                formattedCondition = " < " & value1
            Case "greater than or equal to"
                formattedCondition = " >= " & value1
            Case "less than or equal to"
                formattedCondition = " <= " & value1
            Case "begins with"
                formattedCondition = " LIKE '" & value1 & "%'"
            Case "does not begin with"
                formattedCondition = " NOT LIKE '" & value1 & "%'"
            Case "ends with"
                formattedCondition = " LIKE '%" & value1 & "'"
            Case "does not endwith", "does not end with"
                formattedCondition = " NOT LIKE '%" & value1 & "'"
            Case "contains"
                formattedCondition = " LIKE '%" & value1 & "%'"
            Case "does not contain"
                formattedCondition = " NOT LIKE '%" & value1 & "%'"
            Case "is after"
                formattedCondition = " > " & value1
            Case "is before"
                formattedCondition = " < " & value1
            Case "is on or after"
                formattedCondition = " >= " & value1
            Case "is on or before"
                formattedCondition = " <= " & value1
            Case "is on or after today"
                formattedCondition = crgOnOrAfterToday
            Case "is on or before today"
                formattedCondition = crgOnOrBeforeToday
            Case "is on or before a week from today"
                formattedCondition = crgOnOrBefore1WeekFromToday
            Case "is on or before 2 weeks from today"
                formattedCondition = crgOnOrBefore2WeekFromToday
            Case "month to date"
                formattedCondition = crgMonthToDateCondition
            Case "year to date"
                formattedCondition = crgYearToDateCondition
            Case "today"
                formattedCondition = crgTodayCondition
            Case "yesterday"
                formattedCondition = crgYesterdayCondition
            Case "last week"
                formattedCondition = sBuildLastWeekCondition()
            Case "is blank"
                formattedCondition = " IS NULL "
            Case "is not blank"
                formattedCondition = " IS NOT NULL "
            Case "any of"
                formattedCondition = " IN (" & value1 & ")"
            Case "equal to my name"
                ' Compares the field with the session user name, with single quotes doubled.
                formattedCondition = " = '" & Utils.OverrideBlank(Replace(Sess.UserName, "'", "''")) & "'"
            Case Else ' nothing
        End Select
        ' Only a recognised operator gets the bracketed field name; otherwise the empty string
        ' tells searchInternal to skip the row.
        If formattedCondition.Length > 0 Then
            Return "[" & fieldName & "]" & formattedCondition
        End If
        Return formattedCondition
    End Function

    ''' <summary>
    ''' Doubles single quotes, including HTML-encoded ones, so the value can sit inside a SQL string
    ''' literal. It adds enclosing quotes except for the LIKE conditions, because sFormatCondition
    ''' writes the quotes and % wildcards around those values itself.
    ''' </summary>
    Private Function sAddSingleQuotes(ByVal sParameter As String, ByVal sConditionType As String) As String
        Dim sTempParameter As String

        'Replace text single quotes with double single quotes, so when SQL concatenates it, you get one single quote e.g. Ruby's Cafe becomes Ruby''s Cafe
        sTempParameter = Utils.Replace(sParameter, "'", "''")
        'Replace single quote HTML-encoded characters with double single double quotes. These occur in legacy values
        sTempParameter = Utils.Replace(sTempParameter, "&apos;", "''")
        ' Only the exact lower-case and upper-case spellings are replaced; mixed-case forms are
        ' left as they are.
        sTempParameter = Utils.Replace(sTempParameter, "&APOS;", "''")

        Select Case LCase(sConditionType)
            Case "begins with", "does not begin with"   'SQL LIKE
            Case "ends with", "does not end with", "does not endwith"       'SQL LIKE
            Case "contains", "does not contain"         'SQL LIKE
            Case Else
                sTempParameter = "'" & sTempParameter & "'"
        End Select

        Return sTempParameter

    End Function

    ''' <summary>
    ''' Groups a System.TypeCode value: 16 (DateTime) is a date, 6 to 15 (Byte through Decimal) are
    ''' numeric, and every other code counts as alphanumeric. The short form returns "D", "N" or "S"
    ''' for the client's group field type.
    ''' </summary>
    Private Function gsGetFieldType(ByVal iDataType As Integer, Optional ByVal bMakeItShort As Boolean = False) As String

        Dim sTempFieldType As String

        If bMakeItShort = True Then
            Select Case iDataType
                Case 16 'Date
                    sTempFieldType = "D"
                Case 6, 7, 8, 9, 10, 11, 12, 13, 14, 15 'Numeric
                    sTempFieldType = "N"
                Case Else 'Alphanumeric
                    sTempFieldType = "S"
            End Select
        Else
            Select Case iDataType
                Case 16 'Date
                    sTempFieldType = "Date"
                Case 6, 7, 8, 9, 10, 11, 12, 13, 14, 15 'Numeric
                    sTempFieldType = "Numeric"
                Case Else 'Alphanumeric
                    sTempFieldType = "Alphanumeric"
            End Select
        End If

        Return sTempFieldType
    End Function

    ''' <summary>
    ''' Returns an empty string for Nothing or text that does not parse as a date. Otherwise it
    ''' returns the date part as a short date string in the current culture, dropping any time.
    ''' iDataType is not read.
    ''' </summary>
    Private Function sConvertDateTimeToDB(ByRef sDateTime As String, ByRef iDataType As Short) As String
        Dim dtToConvert As Date
        Dim sConvertedValue As String

        If (sDateTime Is Nothing) Then
            Return ""
        End If

        If Not IsDate(sDateTime) Then
            Return ""
        End If

        dtToConvert = sDateTime
        sConvertedValue = dtToConvert.ToShortDateString

        Return sConvertedValue
    End Function

    ''' <summary>
    ''' DayOfWeek counts from Sunday as 0, so the range runs from the Sunday before last to the most
    ''' recent Sunday, both inclusive. Example: on a Wednesday (3) the start is 10 days back and the
    ''' end is 3 days back.
    ''' </summary>
    Private Function sBuildLastWeekCondition() As String
        Dim dtStartDate As DateTime
        Dim dtEndDate As DateTime
        Dim sCondition As String

        dtStartDate = Today.AddDays(-1 * (7 + Today.DayOfWeek))
        dtEndDate = Today.AddDays(-1 * Today.DayOfWeek)

        ' Dates are written as yyyy-MM-dd literals and are not in the culture's short date format.
        sCondition = " BETWEEN '" & Format(dtStartDate, crgDateFormat) & "' AND '" & Format(dtEndDate, crgDateFormat) & "'"

        Return sCondition
    End Function

    ''' <summary>
    ''' Turns a pipe-separated list into the contents of an SQL IN list. Text values are quoted with
    ''' inner quotes doubled, so "A|B's" gives "'A','B''s'". Dates are quoted through
    ''' sAddSingleQuotes and are not reformatted. Numbers stay bare, so "1|2|3" gives "1,2,3".
    ''' </summary>
    Private Function SplitAnyOf(ByVal sParameter As String, ByVal iDataType As Integer) As String
        Dim strArray() As String
        Dim sTempIndividualParameter As String
        Dim sAnswer As String
        Dim sFieldType As String

        sFieldType = gsGetFieldType(iDataType)

        strArray = Split(sParameter, "|")
        sAnswer = ""

        If sFieldType = "Alphanumeric" Then
            For Each sTempIndividualParameter In strArray
                sAnswer = sAnswer & "'" & Replace(sTempIndividualParameter, "'", "''") & "',"
            Next
            ' Removes the trailing comma left by the loop; since Split always returns at least one
            ' piece, the string is never empty here.
            sAnswer = sAnswer.Substring(0, sAnswer.Length - 1)
        Else
            For Each sTempIndividualParameter In strArray
                If sFieldType = "Date" Then
                    sAnswer = sAnswer & sAddSingleQuotes(sTempIndividualParameter, "any of") & ","
                Else
                    sAnswer = sAnswer & sTempIndividualParameter & ","
                End If
            Next
            sAnswer = sAnswer.Substring(0, sAnswer.Length - 1)

        End If

        Return sAnswer
    End Function


End Class
End Namespace
