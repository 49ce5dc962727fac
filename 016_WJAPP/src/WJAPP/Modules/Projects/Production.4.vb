' Serves project lists and project-related lookups to remote callers. Each public entry point
' starts with initRequest, reads values from parms, runs queries through the shared da object and
' puts results into data before returning the response. getProjects fills five session temporary
' key tables and builds a WHERE fragment (rs0) over one connection that is held open, then runs
' its list procedure on that same connection. The getFilterOptions overloads turn filter keys into
' display names. getProjectFeed returns one project's row plus a timeline converted to the user's
' time zone.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.DataUtils
Imports GALTEVIO.Framework.Util
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.DataAccess
Imports WJAPP.Util
Imports System.Data
Imports System.Data.SqlClient


Namespace WJAPP.Modules.Projects
    Partial Public Class Production
        Inherits RemoteObjectHandler

#Region "Retrieval"
        ''' <summary>
        ''' Order matters here: the caller's scope is decided first, then the temp tables are
        ''' created and filled, then rs0 is finished and passed on, and only then does the procedure
        ''' run.
        ''' </summary>
        Public Function getProjects(ByVal request As ASObject) As ASObject
            If (Not initRequest(request)) Then Return response

            Dim filter As ASObject = parms.Item("Filter")
            Dim columns As String = OverrideBlank(parms.Item("columns"))
            Dim hasCustomFields As Boolean = columns.IndexOf("CF_") > -1


            ' Starts restricted to assigned projects (1). Admins and holders of the prjAccessAny
            ' right drop to 0, but the OnlyProjectsOnTeam filter flag forces 1 again even for
            ' them.
            Dim onlyMyProjects As Integer = 1
            If (permissions.Admin) Then
                onlyMyProjects = 0
            Else
                If (getRight("prjAccessAny")) Then onlyMyProjects = 0
            End If
            If (OverrideBlank(filter.Item("OnlyProjectsOnTeam"), 0, "") = 1) Then onlyMyProjects = 1

            'get projects
            da.AutoCloseConnection = False
            Dim q0, q As String
            ' rs0 gathers conditions on tProject columns, always scoped to companyKey. q0 is
            ' reused to hold each temp-table insert batch in turn.
            Dim rs0 As String = " CompanyKey = " & companyKey
            da.RemoveParameters(False)
            ' # tables belong to the database session, so they stay available to the later
            ' statements and the procedure only because AutoCloseConnection was turned off above.
            da.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectType (ProjectTypeKey INT NULL)", True)
            da.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatus (ProjectStatusKey INT NULL)", True)
            da.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatus (ProjectBillingStatusKey INT NULL)", True)
            da.ExecNonQuery(CommandType.Text, "CREATE TABLE #Clients (ClientKey INT NULL)", True)
            da.ExecNonQuery(CommandType.Text, "CREATE TABLE #Offices (OfficeKey INT NULL)", True)


            ' A filter of exactly "0" leaves only a 0 row. A blank filter inserts every company
            ' type plus 0. A list inserts the listed types, adds a 0 row when an entry is exactly
            ' "0", and narrows rs0. For example, "3,0" gives rows 3 and 0 and adds "AND
            ' ProjectTypeKey in (3,0)".
            If (OverrideBlank(filter.Item("ProjectTypeKey")) = "0") Then
                q0 = " insert into #ProjectType (ProjectTypeKey) values(0) "
            Else
                q0 = "insert into #ProjectType (ProjectTypeKey) select ProjectTypeKey from tProjectType (nolock) where CompanyKey = " & companyKey
                If (OverrideBlank(filter.Item("ProjectTypeKey")).Length > 0) Then
                    q0 &= " and ProjectTypeKey in (" & keyListValue(filter.Item("ProjectTypeKey")) & ")"
                    ' Matching is on the raw split strings, so an entry padded with spaces, such
                    ' as " 0", does not count as zero.
                    For Each s As String In Split(filter.Item("ProjectTypeKey"), ",")
                        If (s = "0") Then
                            q0 &= " insert into #ProjectType (ProjectTypeKey) values(0) "
                            Exit For
                        End If
                    Next
                    rs0 &= " AND ProjectTypeKey in (" & keyListValue(filter.Item("ProjectTypeKey")) & ")"
                Else
                    q0 &= " insert into #ProjectType (ProjectTypeKey) values(0) "
                End If
            End If
            da.ExecNonQuery(CommandType.Text, q0, True)

            q0 = "insert into #ProjectStatus (ProjectStatusKey) Select ProjectStatusKey from tProjectStatus (nolock) where CompanyKey = " & companyKey
            ' With one value, a blank or negative value keeps only active statuses plus a 0 row
            ' and makes rs0 require Active = 1. A single non-negative key narrows both the table
            ' and rs0 to that key. Two or more keys always narrow both. A single non-numeric value
            ' makes CInt throw.
            If (Split(filter.Item("ProjectStatusKey"), ",").Length < 2) Then
                If (CInt(OverrideBlank(filter.Item("ProjectStatusKey"), "-1")) < 0) Then
                    q0 &= " And ISNULL(IsActive, 1) = 1 And ISNULL(Active, 1) = 1"
                    q0 &= " insert into #ProjectStatus (ProjectStatusKey) values(0) "
                    rs0 &= " AND Active = 1"
                Else
                    q0 &= " And ProjectStatusKey In (" & keyListValue(filter.Item("ProjectStatusKey")) & ")"
                    rs0 &= " AND ProjectStatusKey in (" & keyListValue(filter.Item("ProjectStatusKey")) & ")"
                End If
            Else
                q0 &= " And ProjectStatusKey In (" & keyListValue(filter.Item("ProjectStatusKey")) & ")"
                rs0 &= " AND ProjectStatusKey in (" & keyListValue(filter.Item("ProjectStatusKey")) & ")"
            End If
            da.ExecNonQuery(CommandType.Text, q0, True)

            q0 = "insert into #ProjectBillingStatus (ProjectBillingStatusKey) Select ProjectBillingStatusKey from tProjectBillingStatus (nolock) where CompanyKey = " & companyKey
            ' Same shape as the status filter, but a blank or negative single value inserts all
            ' billing statuses plus 0 and leaves rs0 unrestricted.
            If (Split(filter.Item("ProjectBillingStatusKey"), ",").Length < 2) Then
                If (CInt(OverrideBlank(filter.Item("ProjectBillingStatusKey"), "-1")) < 0) Then
                    q0 &= " insert into #ProjectBillingStatus (ProjectBillingStatusKey) values(0) "
                Else
                    q0 &= " And ProjectBillingStatusKey In (" & keyListValue(filter.Item("ProjectBillingStatusKey")) & ")"
                    rs0 &= " AND ProjectBillingStatusKey in (" & keyListValue(filter.Item("ProjectBillingStatusKey")) & ")"
                End If
            Else
                q0 &= " And ProjectBillingStatusKey In (" & keyListValue(filter.Item("ProjectBillingStatusKey")) & ")"
                rs0 &= " AND ProjectBillingStatusKey in (" & keyListValue(filter.Item("ProjectBillingStatusKey")) & ")"
            End If
            ' Runs after either branch. A filter of "0" therefore selects key 0 from the table,
            ' narrows rs0 to 0, and also appends the explicit 0 row. A filter of "-1" adds nothing
            ' here.
            For Each s As String In Split(filter.Item("ProjectBillingStatusKey"), ",")
                If (s = "0") Then
                    q0 &= " insert into #ProjectBillingStatus (ProjectBillingStatusKey) values(0) "
                    Exit For
                End If
            Next
            da.ExecNonQuery(CommandType.Text, q0, True)

            ' A blank value maps to 0 and adds no condition, so only a positive GL company key
            ' narrows the list.
            If (OverrideBlank(filter.Item("GLCompanyKey"), 0, "") > 0) Then rs0 &= " AND GLCompanyKey = " & keyListValue(filter.Item("GLCompanyKey"))

            ' Unless planning projects are included, only rows whose PlanningProject flag equals
            ' the request's isPlanningProject value (default False) are kept.
            If (OverrideBlank(filter.Item("IncludePlanningProjects"), 0, "") = 0) Then rs0 &= " AND ISNULL(PlanningProject, 0) = " & DBBoolValue(OverrideBlank(parms.Item("isPlanningProject"), False, ""))


            ' When the company preference is 1, rs0 keeps only GL companies the user has access
            ' rows for. The same value is also passed to the procedure.
            Dim restrictToGLCompany As Short = u.OverrideBlank(GetPreference(companyKey, "RestrictToGLCompany"), 0, "")

            If restrictToGLCompany = 1 Then

                rs0 &= " AND GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ")"

            End If


            ' The subquery refers to tProject.ProjectKey, so rs0 is only valid where it is
            ' evaluated against tProject rows.
            If (onlyMyProjects = 1) Then rs0 &= " AND ProjectKey in (SELECT ProjectKey FROM tAssignment (nolock) WHERE ProjectKey = tProject.ProjectKey AND UserKey = " & userKey & ")"
            Dim cfm As New GALTEVIO.Framework.CFManager
            ' The finished restriction goes to the custom-field manager together with the
            ' requested columns. rs0 as it stands after that call is echoed to the caller as
            ' cfrestrict.
            cfm.mergeSPCustomFields(da, companyKey, columns, "Project", "tProject", "General", rs0, "Project")
            data.Item("cfrestrict") = rs0

            ' Clients are companies owned by this company. A blank ClientKeys inserts all of them
            ' plus a 0 row; otherwise only the listed ones are inserted. Offices below follow the
            ' same rule.
            q0 = "insert into #Clients (ClientKey) Select CompanyKey from tCompany (nolock) where OwnerCompanyKey = " & companyKey
            If (OverrideBlank(filter.Item("ClientKeys")).Length > 0) Then
                q0 &= " And CompanyKey In (" & keyListValue(filter.Item("ClientKeys")) & ")"
            Else
                q0 &= " insert into #Clients (ClientKey) values(0) "
            End If
            da.ExecNonQuery(CommandType.Text, q0, True)

            q0 = "insert into #Offices (OfficeKey) Select OfficeKey from tOffice (nolock) where CompanyKey = " & companyKey
            If (OverrideBlank(filter.Item("OfficeKeys")).Length > 0) Then
                q0 &= " And OfficeKey In (" & keyListValue(filter.Item("OfficeKeys")) & ")"
            Else
                q0 &= " insert into #Offices (OfficeKey) values(0) "
            End If
            da.ExecNonQuery(CommandType.Text, q0, True)

            ' Clears parameters left from the batches above before binding the procedure's inputs.
            ' Blank filter values default to 80 for BudgetWarning, 1 for OnlyYourOpenAssignments
            ' and 0 for the flags.
            da.RemoveParameters(False)
            da.AddParameter("@CompanyKey", companyKey)
            da.AddParameter("@UserKey", userKey)
            da.AddParameter("@BudgetWarning", OverrideBlank(filter.Item("BudgetWarning"), 80, ""))
            da.AddParameter("@CheckAssignment", onlyMyProjects)
            da.AddParameter("@RestrictToGLCompany", restrictToGLCompany)
            da.AddParameter("@GLCompanyKey", DBValue(filter.Item("GLCompanyKey")))
            da.AddParameter("@OpenAssignmentsOnly", OverrideBlank(filter.Item("OpenAssignments"), 0, ""))
            da.AddParameter("@OnlyYourOpenAssignments", OverrideBlank(filter.Item("OnlyYourOpenAssignments"), 1, ""))
            da.AddParameter("@PlanningProject", DBBoolValue(OverrideBlank(parms.Item("isPlanningProject"), False, "")))
            da.AddParameter("@IncludePlanningProjects", OverrideBlank(filter.Item("IncludePlanningProjects"), 0, ""))
            da.AddParameter("@IAmAM", OverrideBlank(filter.Item("IAmAM"), 0, ""))
            da.AddParameter("@IAmPM", OverrideBlank(filter.Item("IAmPM"), 0, ""))
            da.AddParameter("@IAmBM", OverrideBlank(filter.Item("IAmBM"), 0, ""))

            ' Runs on the connection that still holds the temp tables. The result is returned as
            ' the "projects" table, and automatic closing is switched back on afterwards.
            dt = da.ExecuteDataTable("sptProjectTrackingGetListApp")
            Me.addTable(dt, "projects")

            da.AutoCloseConnection = True
            Return setResponse()
        End Function

        ''' <summary>
        ''' Keeps only digits, commas, minus signs and spaces, dropping every other character. For
        ''' example, "3, 12;x" becomes "3, 12". Nothing converts to an empty string, which yields an
        ''' empty result.
        ''' </summary>
        Private Shared Function keyListValue(ByVal value As Object) As String
            Dim result As New System.Text.StringBuilder()
            For Each c As Char In Convert.ToString(value)
                If (c >= "0"c AndAlso c <= "9"c) OrElse c = ","c OrElse c = "-"c OrElse c = " "c Then result.Append(c)
            Next
            Return result.ToString()
        End Function

        ''' <summary>
        ''' Returns the procedure's rows for the current user and company as the "recents" table.
        ''' </summary>
        Public Function getRecentProjects(ByVal request As ASObject) As ASObject
            If (Not initRequest(request)) Then Return response

            da.RemoveParameters(False)
            da.AddParameter("@UserKey", userKey)
            da.AddParameter("@CompanyKey", companyKey)
            dt = da.ExecuteDataTable("sptProjectGetRecentList")
            Me.addTable(dt, "recents")
            Return setResponse()

        End Function
        ''' <summary>
        ''' Status and billing keys arrive as comma lists, defaulting to "-1". The string overload
        ''' is called with an empty client list, so its client lookup is skipped on this path.
        ''' </summary>
        Public Function getFilterOptions(ByVal request As ASObject) As ASObject
            If (Not initRequest(request)) Then Return response
            Dim projectStatusKeys As String = OverrideBlank(parms.Item("projectStatusKey"), "-1")
            Dim projectBillingStatusKeys As String = OverrideBlank(parms.Item("projectBillingStatusKey"), "-1")
            Dim glCompanyKey As Integer = OverrideBlank(parms.Item("glCompanyKey"), -1, "")

            getFilterOptions(projectStatusKeys, projectBillingStatusKeys, glCompanyKey, "")
            Return setResponse()

        End Function
        ''' <summary>
        ''' Each key above 0 is resolved to a name. Any other value yields the fixed labels "All
        ''' Active" for status and "All" for billing status and GL company.
        ''' </summary>
        Private Sub getFilterOptions(ByVal projectStatusKey As Integer, ByVal projectBillingStatusKey As Integer, ByVal glCompanyKey As Integer)
            Dim projectStatusName As String = ""
            Dim projectBillingStatus As String = ""
            Dim glCompanyID As String = ""
            Dim glCompanyName As String = ""
            If projectStatusKey > 0 Then
                projectStatusName = GetProjectStatus(projectStatusKey, False)
            Else
                projectStatusName = "All Active"
            End If
            If projectBillingStatusKey > 0 Then
                projectBillingStatus = GetBillingStatusName(projectBillingStatusKey)
            Else
                projectBillingStatus = "All"
            End If
            If glCompanyKey > 0 Then
                Dim glrow As DataRow = GetGLCompanyRow(glCompanyKey)
                glCompanyID = glrow("GLCompanyID")
                glCompanyName = glrow("GLCompanyName")
            Else
                glCompanyID = "All"
                glCompanyName = "All"
            End If
            data("projectStatusKey") = projectStatusKey
            data("projectStatusName") = projectStatusName
            data("projectBillingStatusKey") = projectBillingStatusKey
            data("projectBillingStatus") = projectBillingStatus
            data("glCompanyKey") = glCompanyKey
            data("glCompanyID") = glCompanyID
            data("glCompanyName") = glCompanyName

        End Sub
        ''' <summary>
        ''' Each key list is scrubbed, and its trailing comma removed, before names are fetched.
        ''' Names are joined with "|", so rows named A and B give the label "A|B". Any query failure
        ''' leaves an empty label and a Nothing list. The default "-1" normally matches no rows and
        ''' so yields an empty label.
        ''' </summary>
        Private Sub getFilterOptions(ByVal projectStatusKeys As String, ByVal projectBillingStatusKeys As String, ByVal glCompanyKey As Integer, ByVal clientKeys As String)
            Dim glCompanyID As String = ""
            Dim glCompanyName As String = ""
            Dim projectStatusName_Label As String = ""
            Dim projectBillingStatus_Label As String = ""
            Dim clientName As String = ""

            projectStatusKeys = scrubFreeSQLParameter(projectStatusKeys)
            projectBillingStatusKeys = scrubFreeSQLParameter(projectBillingStatusKeys)
            clientKeys = scrubFreeSQLParameter(clientKeys)
            Dim projectStatusName As ArrayList
            Dim asProjectStatus As String = ""
            If OverrideBlank(projectStatusKeys).Length > 0 Then
                Try
                    projectStatusKeys = projectStatusKeys.TrimEnd(",")
                    da.RemoveParameters(False)
                    projectStatusName = da.ExecuteArrayList(CommandType.Text, "Select ProjectStatus from tProjectStatus where CompanyKey = " & companyKey & " And ProjectStatusKey In (" & projectStatusKeys & ")")
                    For Each d As Object In projectStatusName
                        projectStatusName_Label = projectStatusName_Label + asProjectStatus + d("ProjectStatus")
                        asProjectStatus = "|"
                    Next
                Catch ex As Exception
                    projectStatusName_Label = ""
                    projectStatusName = Nothing
                End Try
            Else
                projectStatusName_Label = ""
                projectStatusName = Nothing
            End If
            Dim projectBillingStatus As ArrayList
            Dim asProjectBillingStatus As String = ""
            If OverrideBlank(projectBillingStatusKeys).Length > 0 Then
                Try
                    projectBillingStatusKeys = projectBillingStatusKeys.TrimEnd(",")
                    da.RemoveParameters(False)
                    projectBillingStatus = da.ExecuteArrayList(CommandType.Text, "Select ProjectBillingStatus from tProjectBillingStatus where CompanyKey = " & companyKey & " And ProjectBillingStatusKey In (" & projectBillingStatusKeys & ")")
                    For Each r As Object In projectBillingStatus
                        projectBillingStatus_Label = projectBillingStatus_Label + asProjectBillingStatus + r("ProjectBillingStatus")
                        asProjectBillingStatus = "|"
                    Next
                Catch ex As Exception
                    projectBillingStatus_Label = ""
                    projectBillingStatus = Nothing
                End Try
            Else
                projectBillingStatus_Label = ""
                projectBillingStatus = Nothing
            End If
            Dim clientNames As ArrayList
            If OverrideBlank(clientKeys).Length > 0 Then
                Try
                    clientKeys = clientKeys.TrimEnd(",")
                    da.RemoveParameters(False)
                    clientNames = da.ExecuteArrayList(CommandType.Text, "Select CompanyName from tCompany (nolock) where OwnerCompanyKey = " & companyKey & " And CompanyKey In (" & clientKeys & ")")
                Catch ex As Exception
                    clientNames = Nothing
                End Try
            Else
                clientNames = Nothing
            End If
            ' A positive GL key that has no row is reset to -1 and reported as "All", the same as
            ' when no key is given.
            If glCompanyKey > 0 Then
                Dim glrow As DataRow = GetGLCompanyRow(glCompanyKey)
                If Not IsNothing(glrow) Then
                    glCompanyID = glrow("GLCompanyID")
                    glCompanyName = glrow("GLCompanyName")
                Else
                    glCompanyKey = -1
                    glCompanyID = "All"
                    glCompanyName = "All"
                End If
            Else
                glCompanyID = "All"
                glCompanyName = "All"
            End If
            ' The key strings returned are the scrubbed, trimmed versions, not the raw request
            ' values.
            data("projectStatusKey") = projectStatusKeys
            data("projectStatusName") = projectStatusName
            data("projectStatus_Label") = projectStatusName_Label
            data("projectBillingStatusKey") = projectBillingStatusKeys
            data("projectBillingStatus") = projectBillingStatus
            data("projectBillingStatus_Label") = projectBillingStatus_Label
            data("clientKeys") = clientKeys
            data("clientName") = clientNames
            data("glCompanyKey") = glCompanyKey
            data("glCompanyID") = glCompanyID
            data("glCompanyName") = glCompanyName

        End Sub
#End Region

#Region "Related Data"
        ''' <summary>
        ''' Loads the Project custom-field set for entity key 0 and the current user, and nests it
        ''' under "project". This method returns response directly instead of calling setResponse.
        ''' </summary>
        Public Function getMultipleProjectCustomFields(ByVal request As ASObject) As ASObject
            If (Not initRequest(request, True)) Then Return response

            Dim cf As New GALTEVIO.Framework.CFManager
            Dim cfSetKeyProj As Long = cf.getFieldSetKey("Project", companyKey)
            Dim d As New ASObject
            d("CF") = cf.loadCF(cfSetKeyProj, 0, , userKey)
            data.Add("project", d)
            Return response
        End Function

        Public Function getProjectFeed(ByVal request As ASObject) As ASObject
            If (Not initRequest(request)) Then Return response

            ' Missing keys become 0. Access to the project is checked before any data is loaded.
            Dim projectKey As Long = OverrideBlank(parms.Item("projectKey"), 0, "")
            Dim selectedUserKey As Long = OverrideBlank(parms.Item("selectedUserKey"), 0, "")

            If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

            ' Package setup data is added only when the caller reports it has not already loaded
            ' it.
            If Not loaded("loaded") Then packageSetup(data)

            Dim asoProject As ASObject = getASObjectFromDataRow(GetProjectRow(projectKey))
            ' The selection fields on the returned project data are always reset, whatever
            ' selectedUserKey was sent.
            asoProject("SelectedUserKey") = 0
            asoProject("SelectedName") = ""
            data.Add("projectData", asoProject)

            ' A missing or negative showTime falls back to the ShowTimeEntries value of the
            ' projectDashBoard group settings.
            Dim pShowTime As Long = OverrideBlank(parms.Item("showTime"), -1, "")
            Dim showTime As Short
            If pShowTime < 0 Then
                showTime = getGroupSettings("projectDashBoard").Item("projectDashBoard")("ShowTimeEntries")
            Else
                showTime = pShowTime
            End If
            da.RemoveParameters(False)
            da.AddParameter("@ProjectKey", projectKey)
            da.AddParameter("@UserKey", selectedUserKey)
            da.AddParameter("@ShowTimeEntries", showTime)
            da.AddParameter("@TaskKey", OverrideBlank(parms.Item("taskKey"), 0, ""))
            dt = da.ExecuteDataTable("sptProjectTimeLineGetApp")
            ' Activity rows are reshaped on the EntitySubject column before the table is turned
            ' into an array of objects.
            Util.ActivityToConversation(dt, "EntitySubject")
            Dim feed As Array = getArrayFromDataTable(dt)
            Dim r As New Rights(userKey, True)
            ' ActionDate is shifted to the user's time zone for every item except Time entries,
            ' which are left as returned.
            For Each a As ASObject In feed
                If OverrideBlank(a("Entity")) <> "Time" Then ObjectToLocalTime(a, "ActionDate", r.TimeZoneIndex)
            Next
            data("feed") = feed

            Return setResponse()
        End Function

#End Region


    End Class
End Namespace
