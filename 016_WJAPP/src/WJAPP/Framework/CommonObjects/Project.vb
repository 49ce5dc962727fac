' Answers remote requests for project data as ASObject maps of DataTables. The request overload of
' load unpacks the parameters, checks the project against the company and user through
' ValidProject, and sets a Valid flag. Only after that does it hand the section name to the typed
' load overload, which picks one private loader. Each loader starts by clearing the parameters on
' the shared data helper d before running its stored procedures. getProjectList runs on its own,
' filling session temp tables on one open connection and then running a list procedure, while
' processDashData flattens the dash project table into per-row maps for API callers.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Framework.CommonObjects
    Public Class Project
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' Entry point for a request object. When initRequest fails, the untouched response is
        ''' returned at once. Missing parameters default to 0 or empty text through OverrideBlank.
        ''' </summary>
        Public Overloads Function load(ByVal request As ASObject) As ASObject
            Dim fn As New GALTEVIO.Framework.Functions
            Dim projectKey As Long
            Dim validProjectKey As Long
            Dim reportMode As Integer
            Dim dateRange As Integer
            Dim startDate As String
            Dim endDate As String
            Dim API As String

            If initRequest(request) Then
                projectKey = u.OverrideBlank(parms("projectKey"), 0)
                reportMode = u.OverrideBlank(parms("reportMode"), 0)
                dateRange = u.OverrideBlank(parms("dateRange"), 0)
                startDate = u.OverrideBlank(parms("startDate"), "")
                endDate = u.OverrideBlank(parms("endDate"), "")
                API = u.OverrideBlank(parms("api"), False)

                ' ValidProject is asked about the requested key for this company and user; a zero
                ' result for a positive key is treated as no access.
                validProjectKey = fn.ValidProject(companyKey, "", userKey,,,, projectKey)
                If (projectKey > 0 And validProjectKey = 0) Then
                    response("Valid") = 0
                Else
                    response("Valid") = 1
                End If

                ' Key 0 returns Valid = 0 with no data. A positive key with a zero validation
                ' result returns the Valid = 0 set above, also without loading; for example, key
                ' 42 with ValidProject returning 0 stops here. Other keys load the section, assign
                ' it to data and return through setResponse.
                If projectKey = 0 Then
                    response("Valid") = 0
                    Return response
                ElseIf projectKey > 0 And validProjectKey = 0 Then
                    Return response
                Else
                    ' The section name comes straight from parms and is matched case-insensitively
                    ' in the other overload; the API value only decides the shape of the dash
                    ' result.
                    data = load(parms("section"), projectKey, reportMode, startDate, endDate, dateRange, API)
                    Return setResponse()
                End If
            End If

            Return response
        End Function

        ''' <summary>
        ''' Dispatches by lowercased section name. An unrecognised name matches no case and returns
        ''' an empty ASObject rather than an error. reportMode, the dates and dateRange reach only
        ''' the three budget analysis loaders, and API reaches only loadDash.
        ''' </summary>
        Public Overloads Function load(ByVal sSection As String, ByVal lProjectKey As Long, Optional reportMode As Short = 0, Optional ByVal startDate As String = "", Optional ByVal endDate As String = "", Optional ByVal dateRange As Short = 0, Optional API As Boolean = False) As ASObject
            Dim result As New ASObject

            Select Case sSection.ToLower
                Case "dash" : result = loadDash(lProjectKey, API)
                Case "setup" : result = loadSetup(lProjectKey)
                Case "schedule" : result = loadSchedule(lProjectKey)
                Case "estimates" : result = loadEstimates(lProjectKey)
                Case "budgettask" : result = loadBudgetTask(lProjectKey, reportMode, startDate, endDate, dateRange)
                Case "budgetitem" : result = loadBudgetItem(lProjectKey, reportMode, startDate, endDate, dateRange)
                Case "budgettitle" : result = loadBudgetTitle(lProjectKey, reportMode, startDate, endDate, dateRange)
                Case "budgetitemproto" : result = loadBudgetItemProto(lProjectKey)
                Case "misccost" : result = loadMiscCost(lProjectKey)
                Case "specsheets" : result = loadSpecSheets(lProjectKey)
            End Select

            Return result
        End Function

        Private Function loadDash(ByVal lProjectKey As Long, API As Boolean) As ASObject
            Dim out As New ASObject
            Dim dtProject As DataTable


            ' Both branches read the project row with the same @ProjectKey. The non-API branch
            ' reuses that parameter for five more procedures because the parameter list is not
            ' cleared between calls. The API branch returns only the flattened project rows from
            ' processDashData, without users, services, brief or spec sheets.
            Try
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", lProjectKey)
                dtProject = d.ExecuteDataTable("spProjectLoadProject")

                If API = True Then
                    out.Add("project", processDashData(dtProject).ToArray)
                Else
                    out.Add("project", dtProject)
                    out.Add("projectUsers", d.ExecuteDataTable("spProjectLoadAssignedUsers"))
                    out.Add("userServices", d.ExecuteDataTable("spProjectLoadUserServices"))
                    out.Add("creativeBrief", d.ExecuteDataTable("spProjectLoadProjectCreativeBrief"))
                    out.Add("creativeBriefDefaults", d.ExecuteDataTable("sptProjectCreativeBriefGetDefaults"))
                    out.Add("specsheets", d.ExecuteDataTable("spProjectLoadProjectSpecSheets"))
                End If

            Catch ex As Exception
                ' Any failure is recorded through appendError, and the keys already added to out
                ' are still returned, so a caller can get a partial result alongside the error;
                ' every loader below follows the same pattern.
                appendError("Unknown error: " & ex.Message, entity:="row")
            End Try

            Return out
        End Function

        Private Function loadSetup(ByVal lProjectKey As Long) As ASObject
            Dim out As New ASObject


            Try
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", lProjectKey)

                out.Add("client", d.ExecuteDataTable("spProjectLoadClient"))
                out.Add("clientContacts", d.ExecuteDataTable("spProjectLoadClientContacts"))
                out.Add("billingSchedule", d.ExecuteDataTable("spProjectLoadBillingSchedule"))
                out.Add("splitBilling", d.ExecuteDataTable("spProjectLoadSplitBilling"))
                out.Add("billingItems", d.ExecuteDataTable("spProjectLoadBillingItems"))

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, entity:="row")
            End Try

            Return out
        End Function
        Private Function loadSchedule(ByVal lProjectKey As Long) As ASObject
            Dim out As New ASObject
            Dim dtProject As DataTable


            Try
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", lProjectKey)

                dtProject = d.ExecuteDataTable("spProjectLoadTasks")

                out.Add("tasks", dtProject)
                out.Add("predecessors", d.ExecuteDataTable("spProjectLoadTaskPredecessors"))
                out.Add("taskUsers", d.ExecuteDataTable("spProjectLoadTaskUsers"))
                out.Add("attachments", d.ExecuteDataTable("spProjectLoadAttachments"))

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, entity:="row")
            End Try

            Return out
        End Function
        Private Function loadEstimates(ByVal lProjectKey As Long) As ASObject
            Dim out As New ASObject


            Try
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", lProjectKey)

                ' The approved count is the stored procedure's return value, not a result set, so
                ' it is read from d.ReturnValue right after ExecNonQuery and before another
                ' procedure runs on d.
                d.ExecNonQuery("spProjectLoadBudgetApprovedCount")
                out.Add("approvedCount", d.ReturnValue)
                out.Add("estimate", d.ExecuteDataTable("sptEstimateGetList"))

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, entity:="row")
            End Try

            Return out
        End Function
        Private Function loadBudgetTask(ByVal lProjectKey As Long, reportMode As Integer, startDate As String, endDate As String, dateRange As Integer) As ASObject
            Dim out As New ASObject


            Try
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ProjectKey", lProjectKey)
                d.AddParameter("@DetailGroupBy", 1)
                ' Date limits are sent only when reportMode is 1 and dateRange is nonzero. For
                ' example, reportMode 1 with dateRange 0 sends no dates even if startDate and
                ' endDate were given. The text dates go through u.DBValue before being bound as
                ' DateTime.
                If reportMode = 1 And dateRange <> 0 Then
                    d.AddParameter("@ParmStartDate", SqlDbType.DateTime, 16, u.DBValue(startDate))
                    d.AddParameter("@ParmEndDate", SqlDbType.DateTime, 16, u.DBValue(endDate))
                End If
                out.Add("budgetTask", d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject"))

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, entity:="row")
            End Try

            Return out
        End Function
        Private Function loadBudgetItem(ByVal lProjectKey As Long, reportMode As Integer, startDate As String, endDate As String, dateRange As Integer) As ASObject
            Dim out As New ASObject


            Try
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ProjectKey", lProjectKey)
                d.AddParameter("@DetailGroupBy", 2)
                If reportMode = 1 And dateRange <> 0 Then
                    d.AddParameter("@ParmStartDate", SqlDbType.DateTime, 16, u.DBValue(startDate))
                    d.AddParameter("@ParmEndDate", SqlDbType.DateTime, 16, u.DBValue(endDate))
                End If
                out.Add("budgetService", d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject"))

                ' Only @DetailGroupBy is swapped, so the second run keeps the company, project and
                ' any date parameters of the first, and the two tables cover the same range.
                d.RemoveParameters("@DetailGroupBy")
                d.AddParameter("@DetailGroupBy", 3)
                out.Add("budgetItem", d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject"))

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, entity:="row")
            End Try

            Return out
        End Function

        Private Function loadBudgetTitle(ByVal lProjectKey As Long, reportMode As Integer, startDate As String, endDate As String, dateRange As Integer) As ASObject
            Dim out As New ASObject


            Try
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ProjectKey", lProjectKey)
                d.AddParameter("@DetailGroupBy", 5)
                If reportMode = 1 And dateRange <> 0 Then
                    d.AddParameter("@ParmStartDate", SqlDbType.DateTime, 16, u.DBValue(startDate))
                    d.AddParameter("@ParmEndDate", SqlDbType.DateTime, 16, u.DBValue(endDate))
                End If
                out.Add("budgetTitle", d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject"))

                ' As in loadBudgetItem, the item breakdown (group 3) is returned next to the title
                ' breakdown (group 5) with identical filters.
                d.RemoveParameters("@DetailGroupBy")
                d.AddParameter("@DetailGroupBy", 3)
                out.Add("budgetItem", d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject"))

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, entity:="row")
            End Try

            Return out
        End Function

        ''' <summary>
        ''' The rollup procedure is addressed by entity name tProject with the project key as
        ''' EntityKey and LayoutKey 0, and the company key is sent as well.
        ''' </summary>
        Private Function loadBudgetItemProto(ByVal lProjectKey As Long) As ASObject
            Dim out As New ASObject


            Try
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@Entity", "tProject")
                d.AddParameter("@EntityKey", lProjectKey)
                d.AddParameter("LayoutKey", 0)
                out.Add("budgetItemProto", d.ExecuteDataTable("sptLayoutProjectItemRollup"))

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, entity:="row")
            End Try

            Return out
        End Function
        ''' <summary>
        ''' Returns a single list of miscellaneous costs for the project under the key misccost.
        ''' </summary>
        Private Function loadMiscCost(ByVal lProjectKey As Long) As ASObject
            Dim out As New ASObject


            Try
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", lProjectKey)

                out.Add("misccost", d.ExecuteDataTable("sptMiscCostGetList"))

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, entity:="row")
            End Try

            Return out
        End Function

        ''' <summary>
        ''' Returns only the spec sheets table, from the same procedure loadDash uses for its
        ''' specsheets key.
        ''' </summary>
        Private Function loadSpecSheets(ByVal lProjectKey As Long) As ASObject
            Dim out As New ASObject
            Dim [rem] As New RemoteObjectRequest(companyKey, userKey)
            Dim tmp As New ASObject

            Try
                d.RemoveParameters()
                d.AddParameter("@ProjectKey", lProjectKey)

                out.Add("specsheets", d.ExecuteDataTable("spProjectLoadProjectSpecSheets"))

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, entity:="row")
            End Try

            Return out
        End Function

        ''' <summary>
        ''' Builds the project list shown to a user. Keys arrive as strings and are converted with
        ''' CLng where they are embedded in SQL text, so a non-numeric key raises, is caught, and
        ''' leaves dt as Nothing.
        ''' </summary>
        Public Function getProjectList(UserKey As String, CompanyKey As String, Optional OnlyYourOpenAssignments As Integer = 1) As DataTable
            Dim dt As DataTable = Nothing
            Dim whereclause As String
            Dim CheckAssignment As Integer = 1
            Dim rights As New GALTEVIO.Framework.Rights(u.OverrideBlank(UserKey, 0, ""), True)
            Dim RestrictToGLCompany As Short

            Try
                ' CheckAssignment stays 1 unless the user is admin or holds prjAccessAny. At 1,
                ' the list is limited to projects with a tAssignment row for this user.
                If rights.Admin Then
                    CheckAssignment = 0
                Else
                    If rights.getRight("prjAccessAny") Then
                        CheckAssignment = 0
                    End If
                End If

                ' SQL Server temp tables live only for the session that created them. The
                ' connection is therefore kept open from the first CREATE TABLE until the list
                ' procedure has run, so every command shares that session and the tables stay
                ' visible.
                d.AutoCloseConnection = False
                Dim cr As New GALTEVIO.Framework.CFManager
                Dim sSQL As String = ""

                d.RemoveParameters()
                'Get all project types for the company
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectType (ProjectTypeKey INT NULL)", True)
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatus (ProjectStatusKey INT NULL)", True)
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatus (ProjectBillingStatusKey INT NULL)", True)
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #Clients (ClientKey INT NULL)", True)
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #Offices (OfficeKey INT NULL)", True)

                ' Each filter table receives a 0 row in addition to the company's own keys, so 0
                ' is always among the accepted values.
                d.ExecNonQuery(CommandType.Text, "insert into #ProjectType (ProjectTypeKey) values(0) ", True)
                d.ExecNonQuery(CommandType.Text, "insert into #ProjectType (ProjectTypeKey) select ProjectTypeKey from tProjectType (nolock) where CompanyKey = " & CLng(CompanyKey), True)

                d.ExecNonQuery(CommandType.Text, "insert into #ProjectStatus (ProjectStatusKey) values(0) ", True)
                ' Only statuses whose IsActive and Active are 1 or NULL are added, since ISNULL
                ' turns a NULL into 1.
                d.ExecNonQuery(CommandType.Text, "insert into #ProjectStatus (ProjectStatusKey) select ProjectStatusKey from tProjectStatus (nolock) where CompanyKey = " & CLng(CompanyKey) & " and ISNULL(IsActive, 1) = 1 and ISNULL(Active, 1) = 1", True)

                d.ExecNonQuery(CommandType.Text, "insert into #ProjectBillingStatus (ProjectBillingStatusKey) values(0) ", True)
                d.ExecNonQuery(CommandType.Text, "insert into #ProjectBillingStatus (ProjectBillingStatusKey) select ProjectBillingStatusKey from tProjectBillingStatus (nolock) where CompanyKey = " & CLng(CompanyKey), True)

                ' The base filter is this company's active, non-planning projects, with a NULL
                ' PlanningProject counted as 0.
                whereclause = " CompanyKey = " & CLng(CompanyKey) & " and ISNULL(PlanningProject, 0) = 0 AND Active = 1"
                If CheckAssignment = 1 Then
                    whereclause &= " AND ProjectKey in (SELECT ProjectKey FROM tAssignment (nolock) WHERE ProjectKey = tProject.ProjectKey AND UserKey = " & CLng(UserKey) & ")"
                End If

                ' RestrictToGLCompany comes from the company preference, with blank treated as 0.
                ' At 1, only projects in GL companies listed in tUserGLCompanyAccess for the user
                ' pass, and the same flag is also passed to the procedure.
                RestrictToGLCompany = u.OverrideBlank(f.GetPreference(CLng(CompanyKey), "RestrictToGLCompany"), 0, "")
                If RestrictToGLCompany = 1 Then
                    whereclause &= " AND GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & CLng(UserKey) & ")"
                End If

                ' whereclause and sSQL are handed to mergeSPCustomFields together with the shared
                ' d after the filters above are complete, so the assignment and GL conditions are
                ' part of what it receives.
                cr.mergeSPCustomFields(d, CompanyKey, sSQL, "Project", "tProject", "General", whereclause, "Project")

                d.ExecNonQuery(CommandType.Text, "insert into #Clients (ClientKey) Select CompanyKey from tCompany (nolock) where OwnerCompanyKey = " & CLng(CompanyKey), True)
                d.ExecNonQuery(CommandType.Text, "insert into #Clients (ClientKey) values(0) ", True)

                d.ExecNonQuery(CommandType.Text, "insert into #Offices (OfficeKey) Select OfficeKey from tOffice (nolock) where CompanyKey = " & CLng(CompanyKey), True)
                d.ExecNonQuery(CommandType.Text, "insert into #Offices (OfficeKey) values(0) ", True)

                ' RemoveParameters runs again before the procedure, so no parameter left on d by
                ' earlier steps reaches it.
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", CompanyKey)
                d.AddParameter("@UserKey", UserKey)
                d.AddParameter("@BudgetWarning", 0)
                d.AddParameter("@CheckAssignment", CheckAssignment)
                d.AddParameter("@RestrictToGLCompany", RestrictToGLCompany)
                ' BudgetWarning is always sent as 0. OnlyYourOpenAssignments defaults to 1, both
                ' as the optional argument and through OverrideBlank.
                d.AddParameter("@OnlyYourOpenAssignments", u.OverrideBlank(OnlyYourOpenAssignments, 1, ""))
                dt = d.ExecuteDataTable("sptProjectTrackingGetListApp")

                d.AutoCloseConnection = True
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, entity:="row")
            Finally
            End Try

            Return dt
        End Function

        ''' <summary>
        ''' Turns the dash project table into a list of ASObject maps, one per row, keeping only the
        ''' listed columns; any other column falls to Case Else and is dropped. Returns Nothing both
        ''' for a missing table and for a table with no rows, and only the empty-table case records
        ''' the -5 error.
        ''' </summary>
        Private Function processDashData(ByVal dtIn As DataTable) As ArrayList
            Dim result As ArrayList = Nothing

            If Not dtIn Is Nothing Then
                If dtIn.Rows.Count > 0 Then
                    result = New ArrayList

                    For Each r As DataRow In dtIn.Rows
                        Dim aso As New ASObject

                        For Each c In dtIn.Columns
                            Select Case c.ColumnName
                                Case "ProjectKey"
                                    ' ProjectKey is encrypted before leaving the server, with NULL
                                    ' first replaced by 0.
                                    aso.Add(c.ToString, u.Encrypt(u.OverrideNull(r.Item(c), 0)))
                                Case "ProjectName"
                                    aso.Add(c.ToString, u.OverrideNull(r.Item(c)))
                                Case "ProjectNumber"
                                    aso.Add(c.ToString, u.OverrideNull(r.Item(c)))
                                Case "ClientID"
                                    aso.Add(c.ToString, u.OverrideNull(r.Item(c)))
                                Case "ClientName"
                                    aso.Add(c.ToString, u.OverrideNull(r.Item(c)))
                                Case "CampaignID"
                                    aso.Add(c.ToString, u.OverrideNull(r.Item(c)))
                                Case "CampaignName"
                                    aso.Add(c.ToString, u.OverrideNull(r.Item(c)))
                                Case "ProjectStatusKey"
                                    ' The status key is replaced by a looked-up value stored as
                                    ' ProjectStatus, so the output name differs from the source
                                    ' column; a NULL key becomes 0 before the lookup.
                                    aso.Add("ProjectStatus", f.GetProjectStatus(u.OverrideNull(r.Item(c), 0)))
                                Case "StartDate"
                                    ' StartDate is passed through u.FormatDate after NULL
                                    ' substitution.
                                    aso.Add(c.ToString, u.FormatDate(u.OverrideNull(r.Item(c))))
                                Case "ProjectTypeKey"
                                    ' Like the status, the type key is swapped for a value stored
                                    ' under ProjectTypeName.
                                    aso.Add("ProjectTypeName", f.GetProjectTypeName(u.OverrideNull(r.Item(c), 0)))
                                Case "AccountManagerUserName"
                                    aso.Add(c.ToString, u.OverrideNull(r.Item(c)))
                                Case "OfficeName"
                                    aso.Add(c.ToString, u.OverrideNull(r.Item(c)))
                                Case "BillingContact"
                                    ' BillingContact keeps its column name but holds the looked-up
                                    ' user name rather than the key.
                                    aso.Add(c.ToString, f.GetUserName(u.OverrideNull(r.Item(c), 0)))
                                Case "Description"
                                    aso.Add(c.ToString, u.OverrideNull(r.Item(c)))
                                Case Else
                            End Select
                        Next
                        result.Add(aso)
                    Next
                Else
                    appendError("-5", entity:="row")
                End If
            End If

            Return result
        End Function

        ''' <summary>
        ''' Parameterless constructor with no setup of its own.
        ''' </summary>
        Public Sub New()

        End Sub
    End Class
End Namespace
