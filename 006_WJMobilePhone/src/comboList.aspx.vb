' Supplies the option lists for the mobile client's dropdowns. Page_Load picks a branch by
' methodName and builds that list's rows from a stored procedure, a SQL query, or a Lookup or
' TaskLookup call. Most branches pass the rows to packageLookup or useInitLoad with a label
' column, a value column and cboSettings, and every branch that writes a result puts it in
' data("list") before sendResponse. The contact, company and opportunity branches first call
' loadPreferenceFolderFlags, which sets the folder flags from the company's preferences, and then
' getFolders for the allowed folder keys. The tasks branch hands its table to setupTaskList, which
' writes data("list") itself.
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports GALTEVIO
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules
Imports System.Data.SqlClient
Imports System.Web.UI
Imports GALTEVIO.DataManager
Imports GALTEVIO.SessionManager

Public Class comboList
    Inherits GALTEVIO.Framework.MobilePage
#Region "Declarations"
    Protected list As String
    Protected contactList As String
    ''' <summary>
    ''' Read at the start of Page_Load from the CompanyKey form field or query-string value.
    ''' </summary>
    Protected mlClientKey As Long
    Public mlUserKey As Long
    ''' <summary>
    ''' Set by loadPreferenceFolderFlags. When d.Populated is false they are not touched, so they
    ''' keep their Boolean default of False.
    ''' </summary>
    Protected useCompanyFolders As Boolean
    Protected useContactFolders As Boolean
    Protected useOppFolders As Boolean
    Protected useLeadFolders As Boolean
    Protected useActivityFolders As Boolean
#End Region

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' If initRequest(True) returns False, the page stops here and never reaches sendResponse.
        If Not (initRequest(True)) Then
            Exit Sub
        End If
        Dim dt As DataTable
        Dim parmUserKey As Long

        mlClientKey = u.OverrideBlank(u.OverrideBlank(Request.Form("CompanyKey"), Request.QueryString("CompanyKey")), 0, "")
        ' The services, projects and tasks branches use parmUserKey, which is built from the
        ' client's UserKey parameter and the session userKey. The contact, company and opportunity
        ' branches load rights for userKey instead.
        parmUserKey = u.OverrideBlank(parms("UserKey"), userKey, "")
        ' cboSettings is built only when it is Nothing, from the all, allText, allValue and
        ' isEmpty parameters, and is then shared by every packageLookup and useInitLoad call
        ' below.
        If cboSettings Is Nothing Then
            cboSettings = New ComboSettings(CType(parms("all"), Boolean), CStr(parms("allText")), CType(parms("allValue"), Long), CType(parms("isEmpty"), Boolean))
        End If

        ' Each case fills data("list"). A methodName that matches no case leaves it unset, and
        ' sendResponse still runs.
        Select Case methodName
            Case "services"
                s.Load("user", parmUserKey, False)
                d.RemoveParameters()
                ' A user with the timeallservices right gets the full tService list; any other
                ' user gets the tUserService list for parmUserKey.
                If s.Right("timeallservices") Then
                    d.AddParameter("@List", "tService")
                Else
                    d.AddParameter("@List", "tUserService")
                End If
                d.AddParameter("@CheckTime", DBNull.Value)
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@UserKey", parmUserKey)
                dt = d.ExecuteDataTable("spInitLoad")
                data("list") = packageLookup(dt, "Description", "ServiceKey", cboSettings, "", "Active")
            Case "contacts"
                s.Load("user", userKey, False)
                loadPreferenceFolderFlags()
                'Administrators always have rights. If not administrator, get user rights
                If s.Session("LoggedAdministrator") = 1 Then
                    parms("viewOtherContactsRight") = True
                Else
                    parms("viewOtherContactsRight") = s.Right("viewOtherContacts")
                End If
                ' The folder flag and, when it is on, the comma-separated folder keys from
                ' getFolders are handed to the contact lookup through parms.
                parms("useContactFolders") = useContactFolders
                If useContactFolders Then
                    parms("folders") = getFolders("tCMFolderContact")
                End If

                parms("activeOnly") = u.OverrideBlank(parms("activeOnly"), False, "")
                parms("requireCompany") = u.OverrideBlank(parms("requireCompany"), False, "")
                parms("fullUsersOnly") = u.OverrideBlank(parms("fullUsersOnly"), False, "")
                Dim comp As New GALTEVIO.Framework.CommonFunctions.Lookup
                ' validateInput is set on oRequest just before comp.contact reads it.
                oRequest("validateInput") = True

                ' The client's entityKey becomes the company restriction passed to the contact
                ' lookup.
                parms("restictCompanyKey") = u.OverrideBlank(parms("entityKey"), 0, "")

                Dim resp As ASObject = comp.contact(oRequest)
                dt = resp("data")("table")
                ' Phone1 is carried as an extra column beside the UserFullName label and the
                ' UserKey value.
                data("list") = packageLookup(dt, "UserFullName", "UserKey", cboSettings, "Phone1")
            Case "companies"
                s.Load("user", userKey, False)
                loadPreferenceFolderFlags()
                'Administrators always have rights. If not administrator, get user rights
                If s.Session("LoggedAdministrator") = 1 Then
                    parms("viewOtherCompaniesRight") = True
                Else
                    parms("viewOtherCompaniesRight") = s.Right("viewOtherCompanies")
                End If
                parms("useCompanyFolders") = useCompanyFolders
                ' Company folders go in parms("companyFolders"), while the contact and opportunity
                ' branches use parms("folders").
                If useCompanyFolders Then
                    parms("companyFolders") = getFolders("tCMFolderCompany")
                End If

                parms("activeOnly") = True

                parms("activeOnly") = u.OverrideBlank(parms("activeOnly"), False, "")
                parms("parentCompaniesOnly") = u.OverrideBlank(parms("parentCompaniesOnly"), False, "")
                Dim comp As New GALTEVIO.Framework.CommonFunctions.Lookup
                Dim resp As ASObject = comp.company(oRequest)
                dt = resp("data")("table")
                data("list") = packageLookup(dt, "CompanyName", "CompanyKey", cboSettings)
            Case "companyType"
                ' Each simple list uses the same useInitLoad call: label column, value column, the
                ' list name, and cboSettings.
                data("list") = useInitLoad("CompanyTypeName", "CompanyTypeKey", "tCompanyType", cboSettings)
            Case "source"
                data("list") = useInitLoad("SourceName", "SourceKey", "tSource", cboSettings)
            Case "user"
                data("list") = useInitLoad("FormattedName", "UserKey", "tUser", cboSettings)
            Case "companyFolder"
                data("list") = useInitLoad("FolderName", "CMFolderKey", "tCMFolderCompany", cboSettings)
            Case "contactFolder"
                data("list") = useInitLoad("FolderName", "CMFolderKey", "tCMFolderContact", cboSettings)
            Case "leadFolder"
                data("list") = useInitLoad("FolderName", "CMFolderKey", "tCMFolderLead", cboSettings)
            Case "opportunityFolder"
                data("list") = useInitLoad("FolderName", "CMFolderKey", "tCMFolderOpportunity", cboSettings)
            Case "opportunityOutcome"
                data("list") = useInitLoad("OutCome", "LeadOutComeKey", "tLeadOutcome", cboSettings)
            Case "activityFolder"
                data("list") = useInitLoad("FolderName", "CMFolderKey", "tCMFolderActivity", cboSettings)

            Case "projects"
                Dim pRO As New GALTEVIO.Framework.CommonFunctions.Lookup
                s.Load("user", parmUserKey, False)
                ' The user's prjAccessAny and prjChargeAny rights and restrictToAssigned = True
                ' travel inside oRequest's parameters to the project lookup.
                oRequest("parameters")("prjAccessAny") = s.Right("prjAccessAny")
                oRequest("parameters")("prjChargeAny") = s.Right("prjChargeAny")
                oRequest("parameters")("restrictToAssigned") = True
                ' Extra columns are named in one string separated by "|", here ProjectNumber and
                ' ProjectName.
                data("list") = packageLookup(RemoteObjectRequest.getDataTable(pRO.project(oRequest), "table"), "ProjectFullName", "ProjectKey", cboSettings, "ProjectNumber|ProjectName")

            Case "tasks"
                s.Load("user", parmUserKey, False)
                ' The task tree lookup receives the client's parentKey as ProjectNumber, with
                ' UsingProjectKey = True, the chosen user, and an empty Entity with EntityKey 0.
                ro.clearParams()
                ro.addParam("ProjectNumber", u.OverrideBlank(parms("parentKey"), 0, ""))
                ro.addParam("UsingProjectKey", True)
                ro.addParam("UserKey", parmUserKey)
                ro.addParam("Entity", "")
                ro.addParam("EntityKey", 0)
                Dim tRO As New GALTEVIO.Modules.TaskLookup
                dt = RemoteObjectRequest.getDataTable(tRO.taskTreeLookup(ro), "table")
                ' setupTaskList writes data("list") itself, so this case does not assign it.
                setupTaskList(dt)
            Case "leadStage"
                data("list") = useInitLoad("LeadStageName", "LeadStageKey", "tLeadStage", cboSettings, "DefaultProbability")


            Case "leadStatusActive"
                d.RemoveParameters()
                ' Only rows with Active=1 for the current company are read, sorted by
                ' DisplayOrder. The leadStatus case below goes through useInitLoad instead.
                dt = d.ExecuteDataTable(CommandType.Text, "SELECT * FROM tLeadStatus (nolock) WHERE Active=1 and CompanyKey = " & companyKey & " Order By DisplayOrder")
                data("list") = packageLookup(dt, "LeadStatusName", "LeadStatusKey", cboSettings)
            Case "leadStatus"
                data("list") = useInitLoad("LeadStatusName", "LeadStatusKey", "tLeadStatus", cboSettings)
            Case "opportunities"
                s.Load("user", userKey, False)
                loadPreferenceFolderFlags()
                'Administrators always have rights. If not administrator, get user rights
                If s.Session("LoggedAdministrator") = 1 Then
                    parms("viewOtherOppRight") = True
                Else
                    parms("viewOtherOppRight") = s.Right("viewOtherOpp")
                End If
                parms("useOppFolders") = useOppFolders
                If useOppFolders Then
                    parms("folders") = getFolders("tCMFolderOpportunity")
                End If
                parms("restrictCompanyKey") = u.OverrideBlank(parms("entityKey"), 0, "")
                parms("requireCompany") = u.OverrideBlank(parms("requireCompany"), False, "")
                parms("activeOnly") = u.OverrideBlank(parms("activeOnly"), False, "")
                Dim oppRO As New GALTEVIO.Framework.CommonFunctions.Lookup
                data("list") = packageLookup(RemoteObjectRequest.getDataTable(oppRO.opportunity(oRequest), "table"), "Subject", "LeadKey", cboSettings)

            Case "activityTypes"
                data("list") = useInitLoad("TypeName", "ActivityTypeKey", "tActivityType", cboSettings)
            Case "priority"
                ' removed from database
                Dim aryData As New ArrayList
                Dim aryItem As ASObject
                aryItem = New ASObject
                aryItem("label") = "High"
                aryItem("data") = 1
                aryData.Add(aryItem)
                aryItem = New ASObject
                aryItem("label") = "Medium"
                aryItem("data") = 2
                aryData.Add(aryItem)
                aryItem = New ASObject
                aryItem("label") = "Low"
                aryItem("data") = 3
                aryData.Add(aryItem)
                data("list") = aryData.ToArray
            Case "projectTeam"
                d.RemoveParameters()
                d.AddParameter("ProjectKey", u.OverrideBlank(parms("parentKey"), 0, ""))
                ' The parentKey goes to spProjectLoadAssignedUsers as ProjectKey. Like projectType
                ' below, this call passes no cboSettings to packageLookup.
                data("list") = packageLookup(d.ExecuteDataTable("spProjectLoadAssignedUsers"), "UserName", "UserKey")
            Case "reminderTime"
                ' The reminder options come prebuilt from MobileCalendarManager.reminderDD, not
                ' from a query.
                data("list") = GALTEVIO.Framework.MobileCalendarManager.reminderDD
            Case "meetingType"
                data("list") = useInitLoad("TypeName", "CalendarTypeKey", "tCalendarType", cboSettings)
            Case "projectType"
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                data("list") = packageLookup(d.ExecuteDataTable("sptProjectTypeGetList"), "ProjectTypeName", "ProjectTypeKey")
            Case "expenseReceipt"
                Dim receiptRO As New GALTEVIO.Framework.CommonFunctions.Lookup
                ' The item lookup is run in transactions mode, for active receipt items only.
                ' UnitCost, UnitRate and Markup are carried as extra columns after ItemName.
                oRequest("parameters")("searchMode") = "transactions"
                oRequest("parameters")("activeOnly") = TriState.True
                oRequest("parameters")("itemType") = GALTEVIO.Modules.itemType.receiptItem
                data("list") = packageLookup(RemoteObjectRequest.getDataTable(receiptRO.item(oRequest), "table"), "ItemID", "ItemKey", cboSettings, "ItemName|UnitCost|UnitRate|Markup")
            Case "vendors"
                Dim vendRO As New GALTEVIO.Framework.CommonFunctions.Lookup
                ' Vendors are labelled by VendorID, and their value is the CompanyKey column.
                data("list") = packageLookup(RemoteObjectRequest.getDataTable(vendRO.vendor(oRequest), "table"), "VendorID", "CompanyKey", cboSettings)
        End Select
        ' send the response
        sendResponse()
    End Sub
    ''' <summary>
    ''' Runs spInitLoad for the given folder list and joins the CMFolderKey values into a string:
    ''' rows 4, 7 and 9 give "4,7,9". A companyKey or userKey of -1 means the page's own key. The
    ''' result is an empty string when d.Populated is false or no row passes the filter.
    ''' </summary>
    Function getFolders(ByVal list As String, Optional ByVal companyKey As Long = -1, Optional ByVal userKey As Long = -1) As String
        Dim folderList As String = ""

        If companyKey = -1 Then companyKey = Me.companyKey
        If userKey = -1 Then userKey = Me.userKey

        d.RemoveParameters()
        d.AddParameter("@List", list)
        d.AddParameter("@CheckTime", DBNull.Value)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        Dim dv As DataView = d.ExecuteDataView(CommandType.StoredProcedure, "spInitLoad")
        If d.Populated Then
            ' A logged administrator gets every folder row; any other user keeps only rows whose
            ' CanView is 1.
            If s.Session("LoggedAdministrator") = 1 Then
                'do nothing
            Else
                dv.RowFilter = "CanView=1"
            End If
            For Each drv As DataRowView In dv
                ' Only the first key is written without a comma, so the string never starts with a
                ' separator.
                If folderList.Length = 0 Then
                    folderList = u.OverrideNull(drv("CMFolderKey"), 0)
                Else
                    folderList = folderList + "," + u.OverrideNull(drv("CMFolderKey"), 0)
                End If
            Next
        End If

        Return folderList
    End Function

    ''' <summary>
    ''' Reads the company's tPreference row and sets each folder flag to True only when its
    ''' Use*Folders column is 1; any other value sets it False.
    ''' </summary>
    Private Sub loadPreferenceFolderFlags()
        Dim drPref As DataRow
        d.RemoveParameters()
        'Get preference
        drPref = d.ExecuteDataRow(CommandType.Text, "select * from tPreference (nolock) where CompanyKey =" & companyKey)
        If d.Populated Then
            If u.OverrideNull(drPref("UseCompanyFolders"), 0) = 1 Then
                useCompanyFolders = True
            Else
                useCompanyFolders = False
            End If
            If u.OverrideNull(drPref("UseContactFolders"), 0) = 1 Then
                useContactFolders = True
            Else
                useContactFolders = False
            End If
            If u.OverrideNull(drPref("UseOppFolders"), 0) = 1 Then
                useOppFolders = True
            Else
                useOppFolders = False
            End If
            If u.OverrideNull(drPref("UseActivityFolders"), 0) = 1 Then
                useActivityFolders = True
            Else
                useActivityFolders = False
            End If
            If u.OverrideNull(drPref("UseLeadFolders"), 0) = 1 Then
                useLeadFolders = True
            Else
                useLeadFolders = False
            End If
        End If
    End Sub


    Private Sub setupTaskList(ByRef dt As DataTable)
        Dim dvTasks As New DataView(dt)
        Dim drv As DataRowView
        ' The task restriction defaults to TaskRestriction.all, which marks every row that matches
        ' the search text as selectable.
        Dim iRestrict As TaskRestriction = u.OverrideBlank(parms("taskRestriction"), TaskRestriction.all, "")
        Dim bAssignedToUsersOnly As Boolean = u.OverrideBlank(parms("restrictToUserAssigned"), False, "")
        Dim bHideCompletedTasks As Boolean = False
        Dim source As String = u.OverrideBlank(parms("source"))

        ' For time entry or expense entry, completed tasks are hidden unless the user has
        ' prjTimeCompletedTask or prjExpenseCompletedTask. For any other source they stay visible.
        If source = "time" Then
            bHideCompletedTasks = Not s.Right("prjTimeCompletedTask")
        End If
        If source = "expense" Then
            bHideCompletedTasks = Not s.Right("prjExpenseCompletedTask")
        End If

        dvTasks.RowFilter = ""

        Dim iTaskKey As Long
        Dim bFound As Boolean = False
        ' Matching is case-insensitive because both the search text and the task fields are
        ' upper-cased. With search text "DES", TaskName "Design" matches by substring, and empty
        ' search text matches every row.
        Dim searchText As String = u.OverrideBlank(parms("value")).ToUpper
        Dim selectedtasks As New Hashtable

        For Each drv In dvTasks
            bFound = False
            iTaskKey = u.OverrideNull(drv("TaskKey"), 0)

            If searchText.Length = 0 Or _
                u.OverrideNull(drv("TaskID")).ToUpper.IndexOf(searchText) >= 0 Or _
                u.OverrideNull(drv("TaskName")).ToUpper.IndexOf(searchText) >= 0 Then

                ' Only restrictTask applies the extra tests. The task must track budget, and
                ' unless assignment is not required or the user has TimeAllTasks, it must be
                ' assigned to the user or allow anyone.
                If iRestrict = TaskRestriction.restrictTask Then
                    'only consider a task valid for a search if it's track budget is turned on
                    If u.OverrideNull(drv("TrackBudget"), 0) = 1 Then
                        If bAssignedToUsersOnly = False Or s.Right("TimeAllTasks") Then ' user is allowed to see all task's
                            bFound = True
                        Else ' only return the tasks user is assigned to
                            If (u.OverrideNull(drv("UserAssigned"), 0) = 1) Or (u.OverrideNull(drv("AllowAnyone"), 0) = 1) Then
                                bFound = True
                            End If
                        End If
                    End If
                    ' The completion test runs after the budget and assignment tests and overrides
                    ' them, so a task at PercComp 100 is dropped even if it passed them.
                    If bHideCompletedTasks = True And u.OverrideNull(drv("PercComp"), 0) = 100 Then
                        bFound = False
                    End If
                Else
                    bFound = True
                End If
            End If

            If bFound = True Then
                ' Task keys are stored as strings, so a repeated TaskKey is added only once. The
                ' lookup in the marking loop must use the same string form.
                If Not selectedtasks.Contains(iTaskKey.ToString) Then
                    selectedtasks.Add(iTaskKey.ToString, iTaskKey)
                End If
            End If

        Next
        ' changes for painting the dd item according to the task level
        Dim selectedarray As Array = GALTEVIO.Framework.RemoteObjectRequest.getArrayFromDataTable(dt)
        For Each aso As ASObject In selectedarray
            aso("TaskIDName") = u.OverrideBlank(aso("TaskID")) & "-" & u.OverrideBlank(aso("TaskName"))
            ' Each tree level indents the item by 15: a TaskLevel of 2 gives a TaskLevelWidth of
            ' 30.
            aso("TaskLevelWidth") = u.OverrideBlank(aso("TaskLevel"), 0, "") * 15
            If selectedtasks.Contains(u.OverrideBlank(aso("TaskKey"), 0, "").ToString) Then
                aso("Selectable") = 1
            End If
        Next
        ' TaskIDName, built as TaskID, "-" and TaskName, is the label. The width, Selectable flag
        ' and TaskType go to the client as extra columns for drawing the item.
        data("list") = packageLookup(selectedarray, "TaskIDName", "TaskKey", cboSettings, "TaskLevelWidth|Selectable|TaskType")
    End Sub
End Class
