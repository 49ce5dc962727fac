' Serves mobile requests for activity records, picking a handler from methodName to load, default,
' save or complete an activity, find email recipients, load history or list a project team.
' Request values come from parms as ASObject data, go through stored procedures, SQL text or the
' sales Activity class, and return through sendResponse or as serialized text. Page_Load loads the
' preference row and folder flag before dispatch, because newData and getData read them. Each
' database call first clears the shared parameter list on d. A save writes the activity to get its
' key, then its email recipients and links, then runs updateLatestByKey.
Imports System.Exception
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.sales
Imports WJMobile.Common
Imports com.TheSilentGroup.Fluorine

''' <summary>
''' Page class whose handlers all share the request state from MobilePage (parms, data, oResponse,
''' d, u, f, s) and the preference fields set in Page_Load.
''' </summary>
Public Class activities
    Inherits GALTEVIO.Framework.MobilePage
    ''' <summary>
    ''' Key read in Page_Load from the query string, then the form, then 0; the handlers below read
    ''' ActivityKey from parms instead.
    ''' </summary>
    Protected mlActivityKey As Long
    'listID allows to format the results according to Fuze
    Protected listID As String = "Activity"
    ''' <summary>
    ''' True only when the company preference UseActivityFolders is 1; copied into every activity
    ''' object sent to the client.
    ''' </summary>
    Protected useActivityFolders As Boolean
    ''' <summary>
    ''' Company preference row set by loadPreferencesAndFolderFlag; newData reads its visibility and
    ''' default activity type columns.
    ''' </summary>
    Protected rPref As DataRow
    Protected mf As WJMobile.Framework.Functions = New WJMobile.Framework.Functions
    ''' <summary>
    ''' Every request goes through initRequest, key parsing, user load and preference load before
    ''' the methodName switch, so all handlers can rely on rPref and useActivityFolders.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim salesActivity As Activity = New Activity
        If Not initRequest(True) Then
            Exit Sub
        End If
        ' Query string wins over the form; a blank value in both becomes 0.
        mlActivityKey = u.OverrideBlank(u.OverrideBlank(Request.QueryString.Item("ActivityKey"), Request.Form("ActivityKey")), 0L, "")
        s.Load("user", userKey, False)
        loadPreferencesAndFolderFlag()
        Select Case methodName
            ' searchPage and viewDetail run no handler code here.
            Case "searchPage"
            Case "viewDetail"
            Case "new"
                newData()
            Case "getData"
                getData(True)
            Case "save"
                updateData()
            Case "searchAddEmail"
                searchAddEmail()
            Case "markCompleted"
                markCompleted()
            Case "loadHistory"
                Me.loadHistory(True)
            ' Lists users assigned to the given project, trimmed to UserKey and UserName; a
            ' missing ProjectKey is sent as 0.
            Case "loadProjectTeam"
                Me.d.RemoveParameters(False)
                Me.d.AddParameter("@ProjectKey", u.OverrideBlank(parms.Item("ProjectKey"), 0L, ""), 0, 0)
                dt = Me.d.ExecuteDataTable("sptProjectGetAssignedUsers")
                Me.filterTableColumns(dt, "UserKey|UserName")
                Me.addTable(dt, "table", "", True)
                Me.sendResponse()
        End Select
    End Sub
    ''' <summary>
    ''' Builds the client's list setup from reportFilter for the list named by listID and returns it
    ''' as serialized text.
    ''' </summary>
    Protected Function getSetup() As String
        Dim rpt As reportFilter = New reportFilter
        Dim oInit As ASObject

        oInit = rpt.getInitList(userKey, listID)
        Return SerializeASObject(oInit)
    End Function
    ''' <summary>
    ''' Loads an existing activity with its company, contact, opportunity and email rows; a key of 0
    ''' switches to newData so the client always gets a full activity shape.
    ''' </summary>
    Protected Function getData(Optional ByVal sendJSON As Boolean = False) As String
        Dim lActivityKey As Long
        Dim dtActivity As DataTable
        Dim dt As DataTable
        Dim ds As DataSet

        ' Unless JSON is asked for, only the editActivity and viewActivity methods get content;
        ' other callers get an empty string.
        If Not sendJSON And methodName <> "editActivity" And methodName <> "viewActivity" Then
            Return ""
        End If

        lActivityKey = u.OverrideBlank(parms.Item("ActivityKey"), 0L, "")
        If lActivityKey = 0 Then
            Return newData(sendJSON)
        End If
        Me.d.RemoveParameters(False)
        Me.d.AddParameter("@ActivityKey", lActivityKey, 0, 0)
        ' The detail procedure returns several result sets and only tables 0, 1, 2, 4 and 6 are
        ' read: activity, company, contact, opportunity and email recipients.
        ds = Me.d.ExecuteDataset("sptActivityGetViewDetail")
        dtActivity = ds.Tables(0)
        dt = ds.Tables(1)
        Dim dtContact As DataTable = ds.Tables(2)
        Dim dtLead As DataTable = ds.Tables(4)
        Dim dtEmails As DataTable = ds.Tables(6)

        Dim sCompanyName As String = ""
        Dim sContactName As String = ""
        Dim data As New ASObject
        ' Each table's first row becomes an ASObject; company, contact and opportunity columns are
        ' copied onto the activity object so the client gets one flat record.
        Dim oActivity As ASObject = Me.getASObjectFromDataRow(dtActivity)
        Dim oCompany As ASObject = Me.getASObjectFromDataRow(dt)
        Dim oContact As ASObject = Me.getASObjectFromDataRow(dtContact)
        Dim oLead As ASObject = Me.getASObjectFromDataRow(dtLead)

        oActivity.Item("UseActivityFolders") = useActivityFolders
        oActivity.Item("CompanyName") = oCompany.Item("CompanyName")
        oActivity.Item("Address1") = oCompany.Item("Address1")
        oActivity.Item("Address2") = oCompany.Item("Address2")
        oActivity.Item("Address3") = oCompany.Item("Address3")
        oActivity.Item("City") = oCompany.Item("City")
        oActivity.Item("State") = oCompany.Item("State")
        oActivity.Item("PostalCode") = oCompany.Item("PostalCode")
        ' Company and contact phone columns are renamed (Phone to CompanyPhone, Phone1 to
        ' ContactPhone) so they do not clash on the flat object.
        oActivity.Item("CompanyPhone") = oCompany.Item("Phone")
        oActivity.Item("CompanyWebSite") = oCompany.Item("WebSite")
        oActivity.Item("ContactName") = oContact.Item("ContactName")
        oActivity.Item("ContactPhone") = oContact.Item("Phone1")
        oActivity.Item("ContactCell") = oContact.Item("Cell")
        oActivity.Item("OpportunitySubject") = oLead.Item("Subject")

        data.Item("activity") = oActivity
        ' Recipients are sent as a table beside the activity, in the same emails slot that newData
        ' fills with an empty array.
        data.Item("emails") = dtEmails

        oResponse = New ASObject
        oResponse.Add("data", data)
        If sendJSON Then
            Me.sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If
    End Function
    ''' <summary>
    ''' Builds a default activity for a new record from optional keys in parms, looking up display
    ''' names for each key above 0 and giving blank names otherwise.
    ''' </summary>
    Protected Function newData(Optional ByVal sendJSON As Boolean = False) As String
        Dim lProjectKey As Long = u.OverrideBlank(parms.Item("ProjectKey"), 0L, "")
        Dim lTaskKey As Long = u.OverrideBlank(parms.Item("TaskKey"), 0L, "")
        Dim lContactCompanyKey As Long = u.OverrideBlank(parms.Item("ContactCompanyKey"), 0L, "")
        Dim lContactKey As Long = u.OverrideBlank(parms.Item("ContactKey"), 0L, "")
        Dim lLeadKey As Long = u.OverrideBlank(parms.Item("LeadKey"), 0L, "")
        Dim lUserLeadKey As Long = u.OverrideBlank(parms.Item("UserLeadKey"), 0L, "")
        Dim lAssignedUserKey As Long = u.OverrideBlank(parms.Item("AssignedUserKey"), 0L, "")
        Dim sActivityDate As String = u.OverrideBlank(parms.Item("ActivityDate"), "")
        ' This local data hides the page's data member; it becomes the activity object stored
        ' under Me.data at the end.
        Dim data As ASObject = New ASObject

        data.Item("ActivityKey") = 0
        data.Item("CompanyKey") = companyKey
        data.Item("ProjectKey") = lProjectKey
        data.Item("TaskKey") = lTaskKey
        data.Item("ContactCompanyKey") = lContactCompanyKey
        data.Item("ContactKey") = lContactKey
        data.Item("LeadKey") = lLeadKey
        data.Item("UserLeadKey") = lUserLeadKey
        data.Item("AssignedUserKey") = lAssignedUserKey

        Dim sSQL As String
        Dim rx As DataRow
        data.Item("ProjectNumber") = ""
        data.Item("ProjectName") = ""
        ' Each lookup fills its name fields only when Me.d.Populated reports a row; otherwise the
        ' blank defaults set just before stay.
        If lProjectKey > 0 Then
            rx = f.GetProjectRow(lProjectKey)
            If Me.d.Populated Then
                data.Item("ProjectNumber") = u.OverrideNull(rx.Item("ProjectNumber"), "")
                data.Item("ProjectName") = u.OverrideNull(rx.Item("ProjectName"), "")
            End If
        End If
        data.Item("TaskID") = ""
        data.Item("TaskName") = ""
        If lTaskKey > 0 Then
            rx = f.GetTaskRow(lTaskKey)
            If Me.d.Populated Then
                data.Item("TaskID") = u.OverrideNull(rx.Item("TaskID"), "")
                data.Item("TaskName") = u.OverrideNull(rx.Item("TaskName"), "")
            End If
        End If
        data.Item("CompanyName") = ""
        data.Item("CompanyAddress") = ""
        data.Item("CompanyPhone") = ""
        data.Item("CompanyWebSite") = ""
        If lContactCompanyKey > 0 Then
            rx = f.GetCompanyRow(lContactCompanyKey)
            If Me.d.Populated Then
                data.Item("CompanyName") = u.OverrideNull(rx.Item("CompanyName"), "")
                ' CompanyAddress stays blank even when the company row is found.
                data.Item("CompanyAddress") = ""
                data.Item("CompanyPhone") = u.OverrideNull(rx.Item("Phone"), "")
                data.Item("CompanyWebSite") = u.OverrideNull(rx.Item("WebSite"), "")
            End If
        End If
        data.Item("ContactName") = ""
        data.Item("ContactCell") = ""
        data.Item("ContactPhone") = ""
        If lContactKey > 0 Then
            ' Contacts are user records, so the contact name comes from the UserName column of the
            ' user row.
            rx = f.GetUserRow(lContactKey)
            If Me.d.Populated Then
                data.Item("ContactName") = u.OverrideNull(rx.Item("UserName"), "")
                data.Item("ContactCell") = u.OverrideNull(rx.Item("Cell"), "")
                data.Item("ContactPhone") = u.OverrideNull(rx.Item("Phone1"), "")
            End If
        End If
        data.Item("OpportunitySubject") = ""
        If lLeadKey > 0 Then
            sSQL = "select * from tLead (nolock) where LeadKey = " & lLeadKey
            Me.d.RemoveParameters(False)
            rx = Me.d.ExecuteDataRow(System.Data.CommandType.Text, sSQL)
            If Me.d.Populated Then
                data.Item("OpportunitySubject") = u.OverrideNull(rx.Item("Subject"), "")
            End If
        End If
        data.Item("UserLeadName") = ""
        If lUserLeadKey > 0 Then
            sSQL = "select * from tUserLead (nolock) where UserLeadKey = " & lUserLeadKey
            Me.d.RemoveParameters(False)
            rx = Me.d.ExecuteDataRow(System.Data.CommandType.Text, sSQL)
            If Me.d.Populated Then
                ' The person's name is first and last name joined by one space, with nulls as
                ' blanks.
                data.Item("UserLeadName") = u.OverrideNull(rx.Item("FirstName"), "") & " " & u.OverrideNull(rx.Item("LastName"), "")
            End If
        End If
        ' With no assigned user given, the activity is assigned to the current user, with a name
        ' built from the session's first and last name.
        If lAssignedUserKey > 0 Then
            rx = f.GetUserRow(lAssignedUserKey)
            If Me.d.Populated Then
                data.Item("AssignedUserName") = u.OverrideNull(rx.Item("UserName"), "")
            End If
        Else
            data.Item("AssignedUserKey") = userKey
            data.Item("AssignedUserName") = s.Session("LoggedFirstName") & " " & s.Session("LoggedLastName")
        End If
        ' A supplied date makes a scheduled, open activity; with none, the activity counts as done
        ' today. For example, ActivityDate "3/1" gives Completed 0 and that date, and a blank
        ' gives Completed 1 with ActivityDate and CompletedDate both Today.
        If sActivityDate.Length > 0 Then
            data.Item("ActivityDate") = DateTime.Parse(sActivityDate)
            data.Item("Completed") = 0
        Else
            data.Item("Completed") = 1
            data.Item("CompletedDate") = Today
            data.Item("ActivityDate") = Today
        End If
        data.Item("Subject") = ""
        data.Item("Notes") = ""
        data.Item("Priority") = "2-Medium"
        data.Item("UseActivityFolders") = useActivityFolders
        data.Item("OriginatorUserKey") = userKey
        data.Item("OriginatorUserName") = s.Session("LoggedFirstName") & " " & s.Session("LoggedLastName")
        data.Item("AllDayEvent") = 1
        data.Item("CMFolderKey") = 0
        data.Item("FolderName") = ""
        ' Client or vendor logins always make the activity visible to the client; staff get the
        ' company's EmailsVisibleToClient preference, 0 when null.
        If CBool(s.Session("ClientVendorLogin")) Then
            data.Item("VisibleToClient") = 1
        Else
            data.Item("VisibleToClient") = u.OverrideNull(rPref.Item("EmailsVisibleToClient"), 0L)
        End If
        ' The company's default activity type is preselected; its name is looked up only for a key
        ' above 0.
        Dim lActivityTypeKey As Long = u.OverrideNull(rPref.Item("DefaultActivityTypeKey"), 0L)
        data.Item("ActivityTypeKey") = lActivityTypeKey
        data.Item("ActivityTypeName") = ""
        If lActivityTypeKey > 0 Then
            sSQL = "select * from tActivityType (nolock) where ActivityTypeKey = " & lActivityTypeKey
            Me.d.RemoveParameters(False)
            rx = Me.d.ExecuteDataRow(System.Data.CommandType.Text, sSQL)
            If Me.d.Populated Then
                data.Item("ActivityTypeName") = u.OverrideNull(rx.Item("TypeName"), "")
            End If
        End If

        ' Reminder comes from the session's default; duration starts at 15 and the activity is
        ' flagged all day.
        data.Item("ReminderMinutes") = s.Session("DefaultReminderTime")
        data.Item("Duration") = 15
        Me.data.Item("activity") = data
        ' New activities start with an empty recipient array so the client sees the same emails
        ' slot as in getData.
        Me.data.Item("emails") = (New ArrayList).ToArray
        If sendJSON Then
            Me.sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If
    End Function
    ''' <summary>
    ''' Sets the activity completed with UTC completion and update times and the current user as
    ''' updater, then has the Activity class refresh its latest state by key.
    ''' </summary>
    Protected Sub markCompleted()
        Dim lActivityKey As Long = u.OverrideBlank(parms.Item("ActivityKey"), 0L, "")
        Dim sSQL As String
        If lActivityKey = 0 Then
            Me.sendResponse()
        End If
        sSQL = "update tActivity "
        sSQL &= " set Completed = 1 "
        sSQL &= " , DateCompleted = GETUTCDATE() "
        sSQL &= " , DateUpdated = GETUTCDATE() "
        sSQL &= " , UpdatedByKey = " & userKey
        sSQL &= " where ActivityKey = " & lActivityKey
        Me.d.RemoveParameters(False)
        Me.d.ExecNonQuery(System.Data.CommandType.Text, sSQL, False)
        Dim salesActivity As Activity = New Activity
        salesActivity.updateLatestByKey(lActivityKey)
        Me.sendResponse()
    End Sub
    ''' <summary>
    ''' Returns the lookup parameters for opportunity pickers, passing True for both options.
    ''' </summary>
    Protected Function opportunityParms() As String
        Return opportunityLookupParms(True, True)
    End Function
    ''' <summary>
    ''' Saves the posted activity through updateDataInternal and replies with just the resulting
    ''' ActivityKey, which is the new key after an insert.
    ''' </summary>
    Protected Sub updateData()
        Dim oActivity As ASObject = parms.Item("activity")
        Dim alEmails As Array = parms.Item("emails")
        Dim lActivityKey As Long

        lActivityKey = updateDataInternal()

        oResponse = New ASObject
        data = New ASObject
        data.Item("ActivityKey") = lActivityKey
        oResponse.Item("data") = data
        Me.sendResponse()
    End Sub
    ''' <summary>
    ''' Saves the activity row, syncs its email recipients, adds its links and refreshes its latest
    ''' state, in that order, because each later step needs the key that the save yields.
    ''' </summary>
    Private Function updateDataInternal() As Long
        Dim oActivity As ASObject = parms.Item("activity")
        Dim alEmails As Array = parms.Item("emails")
        Dim lActivityKey As Long
        'Update activity row
        lActivityKey = u.OverrideBlank(oActivity.Item("ActivityKey"), 0L, "")
        Dim rActivity As DataRow
        Dim oActivityContactCompany As Activity = New Activity
        Dim bInsert As Boolean = False
        ' Existing activity: the stored row is loaded, the posted fields are mapped over it so
        ' columns the client omits keep their stored values, and the full row goes to
        ' Activity.update through ro.
        If lActivityKey > 0 Then
            Me.d.RemoveParameters(False)
            Me.d.AddParameter("@ActivityKey", lActivityKey, 0, 0)
            rActivity = Me.d.ExecuteDataRow("sptActivityGet")
            If Me.d.Populated Then
                u.MapASToRow(rActivity, oActivity)
                Me.ro.clearParams()
                Me.ro.addParam("activity", rActivity)
                oActivityContactCompany.update(Me.oRequest)
            End If
        Else
            ' New activity: the posted object goes to Activity.update as is, and the new key is
            ' read back from its response and written onto the object so updateLinks sees it.
            Me.ro.clearParams()
            Me.ro.addParam("activity", oActivity)
            Dim oResponse As ASObject = oActivityContactCompany.update(Me.oRequest)
            lActivityKey = u.OverrideBlank(oResponse.Item("data")("ActivityKey"), 0L, "")
            oActivity.Item("ActivityKey") = lActivityKey
            bInsert = True
        End If
        'Process the emails
        'First build a Hashtable with the existing keys
        Dim htKeys As New Hashtable
        For x As Integer = 0 To alEmails.Length - 1
            Dim lTmpUserKey As Long = u.OverrideBlank(alEmails(x)("UserKey"), 0L, "")
            If Not htKeys.ContainsKey(lTmpUserKey) Then htKeys.Add(lTmpUserKey, lTmpUserKey)
        Next
        ' Only existing activities can have stored recipients, so removal is skipped for inserts.
        ' For example, stored users 5, 7 and 9 with posted 7, 9 and 12 delete user 5 here, and the
        ' loop below then sends inserts for 7, 9 and 12.
        If Not bInsert Then
            ' Only rows tied to a user are read; recipients stored with a null UserKey are never
            ' removed here.
            Dim sSQL As String = "select * from tActivityEmail (nolock) where UserKey is not null " &
             "and ActivityKey = " & lActivityKey
            Dim dv As DataView
            Dim rvX As DataRowView
            Dim lTmpUserKey As Long
            Me.d.RemoveParameters(False)
            dv = Me.d.ExecuteDataView(System.Data.CommandType.Text, sSQL)
            If Me.d.Populated Then
                For Each rvX In dv
                    lTmpUserKey = u.OverrideNull(rvX.Item("UserKey"), 0L)
                    If Not htKeys.ContainsKey(lTmpUserKey) Then
                        Me.d.RemoveParameters(False)
                        Me.d.AddParameter("@ActivityKey", lActivityKey, 0, 0)
                        Me.d.AddParameter("@UserKey", lTmpUserKey, 0, 0)
                        Me.d.AddParameter("@UserLeadKey", System.DBNull.Value, 0, 0)
                        Me.d.AddParameter("@Action", "delete", 0, 0)
                        Me.d.ExecNonQuery("sptActivityEmailUpdate")
                    End If
                Next
            End If
        End If
        ' An insert is sent for every posted entry, whether or not that user was already stored;
        ' the procedure receives each one.
        For x As Integer = 0 To alEmails.Length - 1
            Dim lTmpUserKey As Long = u.OverrideBlank(alEmails(x)("UserKey"), 0L, "")
            Me.d.RemoveParameters(False)
            Me.d.AddParameter("@ActivityKey", lActivityKey, 0, 0)
            Me.d.AddParameter("@UserKey", lTmpUserKey, 0, 0)
            Me.d.AddParameter("@UserLeadKey", System.DBNull.Value, 0, 0)
            Me.d.AddParameter("@Action", "insert", 0, 0)
            Me.d.ExecNonQuery("sptActivityEmailUpdate")
        Next
        updateLinks(oActivity)
        oActivityContactCompany.updateLatestByKey(lActivityKey)
        Return lActivityKey
    End Function
    ''' <summary>
    ''' Records a link from the activity to each related company, contact user, opportunity and
    ''' project whose key is above 0, naming the entity by its table. It runs on every save, so
    ''' edits send these inserts again.
    ''' </summary>
    Private Sub updateLinks(ByRef oActivity As ASObject)
        Dim lActivityKey As Long = u.OverrideBlank(oActivity.Item("ActivityKey"), 0L, "")
        Dim lContactCompanyKey As Long = u.OverrideBlank(oActivity.Item("ContactCompanyKey"), 0L, "")
        Dim lContactKey As Long = u.OverrideBlank(oActivity.Item("ContactKey"), 0L, "")
        Dim lLeadKey As Long = u.OverrideBlank(oActivity.Item("LeadKey"), 0L, "")
        Dim lProjectKey As Long = u.OverrideBlank(oActivity.Item("ProjectKey"), 0L, "")

        If lContactCompanyKey > 0 Then
            Me.d.RemoveParameters(False)
            Me.d.AddParameter("@ActivityKey", lActivityKey, 0, 0)
            Me.d.AddParameter("@Entity", "tCompany", 0, 0)
            Me.d.AddParameter("@EntityKey", lContactCompanyKey, 0, 0)
            Me.d.AddParameter("@Action", "insert", 0, 0)
            Me.d.ExecNonQuery(System.Data.CommandType.StoredProcedure, "sptActivityLinkUpdate", False)
        End If
        If lContactKey > 0 Then
            Me.d.RemoveParameters(False)
            Me.d.AddParameter("@ActivityKey", lActivityKey, 0, 0)
            Me.d.AddParameter("@Entity", "tUser", 0, 0)
            Me.d.AddParameter("@EntityKey", lContactKey, 0, 0)
            Me.d.AddParameter("@Action", "insert", 0, 0)
            Me.d.ExecNonQuery(System.Data.CommandType.StoredProcedure, "sptActivityLinkUpdate", False)
        End If
        If lLeadKey > 0 Then
            Me.d.RemoveParameters(False)
            Me.d.AddParameter("@ActivityKey", lActivityKey, 0, 0)
            Me.d.AddParameter("@Entity", "tLead", 0, 0)
            Me.d.AddParameter("@EntityKey", lLeadKey, 0, 0)
            Me.d.AddParameter("@Action", "insert", 0, 0)
            Me.d.ExecNonQuery(System.Data.CommandType.StoredProcedure, "sptActivityLinkUpdate", False)

        End If
        If lProjectKey > 0 Then
            Me.d.RemoveParameters(False)
            Me.d.AddParameter("@ActivityKey", lActivityKey, 0, 0)
            Me.d.AddParameter("@Entity", "tProject", 0, 0)
            Me.d.AddParameter("@EntityKey", lProjectKey, 0, 0)
            Me.d.AddParameter("@Action", "insert", 0, 0)
            Me.d.ExecNonQuery(System.Data.CommandType.StoredProcedure, "sptActivityLinkUpdate", False)

        End If
    End Sub
    ''' <summary>
    ''' Returns one page of active users with an email in the current company, leaving out users
    ''' already posted as recipients and optionally filtering by name.
    ''' </summary>
    Private Sub searchAddEmail()
        Dim alEmails As Array = parms.Item("emails")
        Dim sFromUI As String = UCase(u.OverrideBlank(parms.Item("searchFor"), ""))
        Dim lPage As Long = u.OverrideBlank(parms.Item("page"), 0L, "")
        ' The list starts with 0 so it is never empty: posted keys 3 and 8 give "(0,3,8)", and
        ' with no posted recipients it stays "(0)" and the exclusion clause is left off.
        Dim sExclUser As String = "(0"
        For x As Integer = 0 To alEmails.Length - 1
            sExclUser &= "," & u.OverrideBlank(alEmails(x)("UserKey"), 0L, "")
        Next
        sExclUser &= ")"
        Dim sSQL As String = "Select u.UserKey, u.UserName, u.Email, u.CompanyName from vUserName u (nolock)  " &
         " Where u.Active = 1 and isnull(u.OwnerCompanyKey, u.CompanyKey) = " & companyKey &
         " and u.Email is not null "
        If sFromUI.Length > 0 Then
            ' The search term is upper-cased with quotes doubled and matched anywhere within the
            ' upper-cased user name.
            sSQL &= " and UPPER(UserName) like '%" & Replace(sFromUI, "'", "''") & "%' "
        End If
        If sExclUser <> "(0)" Then
            sSQL &= " and u.UserKey not in " & sExclUser
        End If
        sSQL &= " Order By UserName "
        Me.d.RemoveParameters(False)
        Dim dt As DataTable = Me.d.ExecuteDataTable(System.Data.CommandType.Text, sSQL)
        ' Pages are zero-based, with the size taken from the mobilePageSize setting or 20 when
        ' blank. Page 2 of 45 rows spans rows 40 to 59, the end is cut to 44, and the reply has
        ' totalCount 45 and endCount 45.
        Dim lPageSize As Long = u.OverrideBlank(u.GetAppSetting("mobilePageSize"), 20L, "")
        Dim lRowStart As Long = lPage * lPageSize
        Dim lRowEnd As Long = lRowStart + lPageSize - 1
        Dim oa As New ArrayList
        Dim lTotalCount As Long = 0
        Dim lEndCount As Long = 0
        If lRowStart >= dt.Rows.Count Then
            Me.data.Item("table") = oa.ToArray
            Me.data.Item("totalCount") = lTotalCount
            Me.data.Item("endCount") = lEndCount
            Me.sendResponse()
        End If
        If lRowEnd >= dt.Rows.Count Then lRowEnd = dt.Rows.Count - 1
        lTotalCount = dt.Rows.Count
        lEndCount = lRowEnd + 1
        Dim oUser As ASObject
        For lRow As Long = lRowStart To lRowEnd
            oUser = New ASObject
            ' Each row becomes an ASObject keyed by column name, so the client gets UserKey,
            ' UserName, Email and CompanyName.
            For clumn As Integer = 0 To dt.Columns.Count - 1
                oUser.Item(dt.Columns(clumn).ColumnName) = dt.Rows(lRow).Item(clumn)
            Next
            oa.Add(oUser)
        Next
        Me.data.Item("table") = oa.ToArray
        Me.data.Item("totalCount") = lTotalCount
        Me.data.Item("endCount") = lEndCount
        Me.sendResponse()
    End Sub
    ''' <summary>
    ''' Reads the company preference row and sets the folder flag only if a row came back; otherwise
    ''' useActivityFolders keeps its earlier value, False by default.
    ''' </summary>
    Private Sub loadPreferencesAndFolderFlag()
        rPref = f.GetPreferenceRow((companyKey))
        If d.Populated Then
            If u.OverrideNull(rPref.Item("UseActivityFolders"), 0L) = 1 Then
                useActivityFolders = True
            Else
                useActivityFolders = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies only the first row's columns into an ASObject by column name; an empty table gives an
    ''' empty object.
    ''' </summary>
    Private Function tableToASObject(ByVal tbl As DataTable) As ASObject
        Dim result As ASObject = New ASObject
        Dim col As Short
        Dim r As DataRow

        If tbl.Rows.Count > 0 Then
            r = tbl.Rows(0)
            For col = 0 To CShort(tbl.Columns.Count - 1)
                result(tbl.Columns(col).ColumnName) = r(tbl.Columns(col).ColumnName)
            Next
        End If
        Return result
    End Function
    ''' <summary>
    ''' Formats the row's address fields with the shared report formatter, then swaps each CRLF for
    ''' an HTML line break.
    ''' </summary>
    Protected Function formatAddress(ByVal r As DataRow) As String
        Return Replace(Reports.Common.FormatAddress( _
            r.Item("Address1"), _
            r.Item("Address2"), _
            r.Item("Address3"), _
            r.Item("City"), _
            r.Item("State"), _
            r.Item("PostalCode"), _
            r.Item("Country")), vbCrLf, "<br>")
    End Function
    ''' <summary>
    ''' Gets history from the Activity class for the whole current request, then trims its
    ''' activities and meetings tables to the columns the mobile client shows before replying.
    ''' </summary>
    Protected Function loadHistory(Optional ByVal sendJSON As Boolean = False) As String
        Dim salesActivity As Activity = New Activity
        oResponse = salesActivity.getHistory(oRequest)
        filterTableColumns(oResponse.Item("data").Item("activities"), "EntityKey,Entity,SortDate,Subject,Notes,ParentActivityKey,RootActivityKey,Private,AssignedUserKey,OriginatorUserKey,ActivityDate,DateCompleted,AssignedUserName,ContactName,AttachmentCount,ProjectFullName")
        filterTableColumns(oResponse.Item("data").Item("meetings"), "EntityKey,Entity,SortDate,Organizer,ContactName,Subject,Location,Description")
        'return json
        If sendJSON Then
            Me.sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If
    End Function

End Class'activities
