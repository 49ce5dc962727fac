' Serves remote project requests: validating a project number, rolling up projects, loading one
' screen section of project data, listing projects tied to a user, and creating an actualized
' estimate. Every method starts with initRequest and returns the response untouched when that
' fails. Results go back as tables or values added to data or the response. Parameters are removed
' before each new parameter set so values from an earlier call are not carried into the next
' procedure. load checks the project key first, then uses the section parameter to choose which
' procedures to run.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Functions

Public Class ProjectManager
    Inherits RemoteObjectHandler
    Function validateNumber(ByVal request As ASObject) As ASObject
        If MyBase.initRequest(request, True, False) = False Then Return response
        Dim prjKey As Long
        Dim dt As DataTable
        ' Defaults to 0 when blank, so by default only the key comes back.
        Dim intReturnRow As Short = OverrideBlank(parms("returnRow"), 0)
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@ProjectNumber", DBValue(parms("projectNumber")))
        d.AddParameter("@ReturnRow", intReturnRow)
        ' A returnRow of 1 returns the matching project row as a table. Any other value runs the
        ' same procedure as a non-query and adds its return value as projectKey.
        If intReturnRow = 1 Then
            MyBase.addTable(d.ExecuteDataTable("spProjectLoadValidateNumber"))
        Else
            d.ExecNonQuery("spProjectLoadValidateNumber")
            data.Add("projectKey", d.ReturnValue)
        End If


        MyBase.setEndTime()
        Return response
    End Function
    Function rollupProjects(ByVal request As ASObject) As ASObject
        If MyBase.initRequest(request, True, False) = False Then Return response
        Dim project As New Framework.Functions()
        ' The rollup runs only when this key list has characters. The response carries no rollup
        ' result either way.
        Dim strProjectKeys As String = parms("projectKeys")
        ' tranType defaults to -1 and the four flags below default to 1 when blank. All are passed
        ' in order to ProjectRollup after a leading 0.
        Dim intTransType As Integer = OverrideBlank(parms("tranType"), -1)
        Dim intBaseRollup As Integer = OverrideBlank(parms("baseRollup"), 1)
        Dim intaAproved As Integer = OverrideBlank(parms("appproved"), 1)
        Dim intUnbilled As Integer = OverrideBlank(parms("unbilled"), 1)
        Dim intwriteoff As Integer = OverrideBlank(parms("writeOff"), 1)
        If strProjectKeys.Length > 0 Then
            project.ProjectRollup(0, strProjectKeys, intTransType, intBaseRollup, intaAproved, intUnbilled, intwriteoff)
        End If
        Return MyBase.setResponse()
    End Function
    Function load(ByVal request As ASObject) As ASObject
        Dim ProjectKey, prjKey As Long
        Dim dt, dtTasks, dtDetail As DataTable
        Dim status As String
        Dim customFields As New Framework.CustomFields()
        Dim f As New Framework.Functions
        If MyBase.initRequest(request, True, False) = False Then Return response
        ProjectKey = OverrideBlank(parms("projectKey"), 0)
        Dim reportMode As Integer = OverrideBlank(parms("reportMode"), 0)
        Dim dateRange As Integer = OverrideBlank(parms("dateRange"), 0)
        Dim startDate As String = OverrideBlank(parms("startDate"), "")
        Dim endDate As String = OverrideBlank(parms("endDate"), "")
        ' ValidProject is given an empty project number and the requested key. A zero result for a
        ' positive key marks the request invalid and stops before any section is loaded.
        prjKey = f.ValidProject(companyKey, "", userKey, ProjectActiveStatus.None, -1, 0, ProjectKey)
        If ProjectKey > 0 And prjKey = 0 Then
            response("Valid") = 0
            Return response
        Else
            response("Valid") = 1
        End If
        ' A blank or zero key also ends with Valid = 0. For example, a blank projectKey gives
        ' ProjectKey 0, so the test above fails, Valid is set to 1 and then reset to 0 here.
        If ProjectKey = 0 Then
            response("Valid") = 0
            Return response
        End If

        d.RemoveParameters()

        ' This single parameter serves every procedure in the dash, setup, schedule, estimates and
        ' misccost sections. The budget sections clear it and build their own set.
        d.AddParameter("@ProjectKey", ProjectKey)

        ' A missing or unmatched section adds no tables but still returns Valid = 1.
        Select Case parms("section")
            Case "dash"
                dt = d.ExecuteDataTable("spProjectLoadProject")
                data.Add("project", dt)
                data.Add("projectUsers", d.ExecuteDataTable("spProjectLoadAssignedUsers"))
                data.Add("userServices", d.ExecuteDataTable("spProjectLoadUserServices"))
                data.Add("creativeBrief", d.ExecuteDataTable("spProjectLoadProjectCreativeBrief"))
                data.Add("creativeBriefDefaults", d.ExecuteDataTable("sptProjectCreativeBriefGetDefaults"))
                data.Add("specsheets", d.ExecuteDataTable("spProjectLoadProjectSpecSheets"))
                ' This project table is fetched to supply the ProjectKey rows for the custom field
                ' values written into response data.
                dt = d.ExecuteDataTable("spProjectLoadProject")
                customFields.getData(response("data"), "project", dt, "ProjectKey", "", companyKey)

            Case "setup"
                data.Add("client", d.ExecuteDataTable("spProjectLoadClient"))
                data.Add("clientContacts", d.ExecuteDataTable("spProjectLoadClientContacts"))
                data.Add("billingSchedule", d.ExecuteDataTable("spProjectLoadBillingSchedule"))
                data.Add("splitBilling", d.ExecuteDataTable("spProjectLoadSplitBilling"))
                data.Add("billingItems", d.ExecuteDataTable("spProjectLoadBillingItems"))
                dt = d.ExecuteDataTable("spProjectLoadProject")
                customFields.getData(response("data"), "project", dt, "ProjectKey", "", companyKey)

            Case "schedule"
                dtTasks = d.ExecuteDataTable("spProjectLoadTasks")
                data.Add("tasks", dtTasks)
                data.Add("predecessors", d.ExecuteDataTable("spProjectLoadTaskPredecessors"))
                data.Add("taskUsers", d.ExecuteDataTable("spProjectLoadTaskUsers"))
                data.Add("deliverables", d.ExecuteDataTable("spProjectLoadDeliverables"))
                MyBase.addTable(d.ExecuteDataTable("spProjectLoadAttachments"), "attachments")
                ' Task custom fields use the task table added above, keyed by TaskKey and grouped
                ' by TaskAssignmentTypeKey.
                customFields.getData(response("data"), "tasks", dtTasks, "TaskKey", "TaskAssignmentTypeKey")

            Case "estimates"
                ' The approved count comes from the procedure's return value, not from a result
                ' set.
                d.ExecNonQuery("spProjectLoadBudgetApprovedCount")
                data.Add("approvedCount", d.ReturnValue)
                data.Add("estimates", d.ExecuteDataTable("sptEstimateGetList"))

            Case "budgetTask"
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ProjectKey", ProjectKey)
                ' @DetailGroupBy picks the grouping of the same report procedure: 1 here for
                ' tasks, 2 and 3 in budgetItem, and 5 and 3 in budgetTitle.
                d.AddParameter("@DetailGroupBy", 1)
                ' Dates are sent only when reportMode is 1 and dateRange is nonzero. Otherwise the
                ' procedure receives no start or end date.
                If reportMode = 1 And dateRange <> 0 Then
                    d.AddParameter("@ParmStartDate", SqlDbType.DateTime, 16, DBValue(startDate))
                    d.AddParameter("@ParmEndDate", SqlDbType.DateTime, 16, DBValue(endDate))
                End If
                data.Add("budgetTask", d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject"))

            Case "budgetItem"
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ProjectKey", ProjectKey)
                d.AddParameter("@DetailGroupBy", 2)
                If reportMode = 1 And dateRange <> 0 Then
                    d.AddParameter("@ParmStartDate", SqlDbType.DateTime, 16, DBValue(startDate))
                    d.AddParameter("@ParmEndDate", SqlDbType.DateTime, 16, DBValue(endDate))
                End If
                data.Add("budgetService", d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject"))
                ' Only @DetailGroupBy is replaced, so the company, project and optional date
                ' parameters carry over to the second query.
                d.RemoveParameters("@DetailGroupBy")
                d.AddParameter("@DetailGroupBy", 3)
                data.Add("budgetItem", d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject"))
            Case "budgetTitle"
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ProjectKey", ProjectKey)
                d.AddParameter("@DetailGroupBy", 5)
                If reportMode = 1 And dateRange <> 0 Then
                    d.AddParameter("@ParmStartDate", SqlDbType.DateTime, 16, DBValue(startDate))
                    d.AddParameter("@ParmEndDate", SqlDbType.DateTime, 16, DBValue(endDate))
                End If
                data.Add("budgetTitle", d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject"))
                ' As in budgetItem, the other parameters are kept and only the grouping changes to
                ' 3 for the item breakdown.
                d.RemoveParameters("@DetailGroupBy")
                d.AddParameter("@DetailGroupBy", 3)
                data.Add("budgetItem", d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject"))
            Case "budgetItemProto"
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                ' The rollup is addressed by entity name and key rather than by @ProjectKey alone.
                d.AddParameter("@Entity", "tProject")
                d.AddParameter("@EntityKey", ProjectKey)
                d.AddParameter("LayoutKey", 0) 'default items
                data.Add("budgetItemProto", d.ExecuteDataTable("sptLayoutProjectItemRollup"))
            Case "misccost"
                data.Add("misccost", d.ExecuteDataTable("sptMiscCostGetList"))
        End Select
        MyBase.setEndTime()
        Return MyBase.setResponse
    End Function
    Function getOppsForAProject(ByVal request As ASObject) As ASObject
        If MyBase.initRequest(request, True, False) = False Then Return response

        Dim strSQL As String = ""
        Dim dt As DataTable
        Dim lngUserKey As Long = OverrideBlank(parms("UserKey"), 0)

        strSQL = "select v.* from vListing_Project v (nolock)"

        ' Without prjAccessAny, the listing is limited through this join and the filter below to
        ' projects assigned to the calling user.
        If parms("prjAccessAny") = False Then
            strSQL = strSQL & " inner join tAssignment a (nolock) on v.ProjectKey = a.ProjectKey"
        End If
        strSQL = strSQL & " Where "

        If parms("prjAccessAny") = False Then
            strSQL = strSQL & " a.UserKey = " & userKey & " AND "
        End If

        ' Matches projects where the request's UserKey is billing contact or is assigned. For
        ' example, a caller key of 5 and a UserKey of 9 without prjAccessAny give "a.UserKey = 5
        ' AND ( v.BillingContact = 9 OR v.ProjectKey in (... UserKey = 9) )".
        strSQL = strSQL & " ( v.BillingContact = " & lngUserKey & " OR v.ProjectKey in (Select ProjectKey from tAssignment (nolock) Where UserKey =  " & lngUserKey & ")  )"

        d.RemoveParameters()
        ' The built string is run as a plain text command. Parameters were removed just before it,
        ' so none from an earlier call go with it.
        dt = d.ExecuteDataTable(CommandType.Text, strSQL)
        MyBase.addTable(dt)
        Return response
    End Function
    Function createActualizedEstimate(ByVal request As ASObject) As ASObject

        If MyBase.initRequest(request, True, False) = False Then Return response

        Dim ProjectKey As Long = OverrideBlank(parms("ProjectKey"), 0)

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", ProjectKey)
        d.AddParameter("@UserKey", userKey)
        ' Today supplies the current date with no time part.
        d.AddParameter("@EstimateDate", Today)
        Try
            d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateInsertActualizedSelnorex", True)

            ' Return values -1 to -4 each add a row error. The same value is still added as
            ' EstimateKey below, so callers also receive the negative code.
            Select Case d.ReturnValue
                Case -4
                    MyBase.appendError("There is already a final actualized estimate for the project", "row")
                Case -1
                    MyBase.appendError("No estimate expense line could be generated ", "row")
                Case -2
                    MyBase.appendError("The estimate header could not be created", "row")
                Case -3
                    MyBase.appendError("An estimate expense line could not be created", "row")
            End Select
            response.Add("EstimateKey", d.ReturnValue)

        Catch ex As Exception

            MyBase.appendError(ex.Message, "row")
            ' When an exception occurs, the caller gets EstimateKey 0 together with the exception
            ' message.
            response.Add("EstimateKey", 0)

        End Try

        Return response

    End Function
End Class
