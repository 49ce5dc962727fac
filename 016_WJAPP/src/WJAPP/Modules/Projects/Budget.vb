' Remote-callable functions load project budget analysis for a client, mostly by calling
' spRptProjectBudgetAnalysisOneProject with different @DetailGroupBy codes; other functions load
' drill-down detail rows or insert an actualized estimate. Each function first calls initRequest
' and returns response unchanged when it fails. loadBudget picks which tables to load from a
' section number, falling back to the session's saved section when -1 arrives. loadBudgetDD
' chooses between two detail procedures from options("DDType"). createActualizedEstimate turns the
' procedure's negative return codes into error text and returns response directly instead of
' through setResponse.
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Projects
    Public Class Budget
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        Function loadBudget(ByVal request As ASObject) As ASObject
            If MyBase.initRequest(request, True) = False Then
                Return response
            End If

            ' These comma-separated name lists go to packageSetup; loadBudgetDD passes its
            ' settings list separated by "|" instead.
            Dim sysSettings As String
            sysSettings = "adminUserSettings,adminviewcostrate"
            Dim sessionVariable As String
            sessionVariable = "UseBillingTitles,MultiCurrency"

            Dim requestVariable As String = "prjbudgetSectionSelected,prjbudgetShowLabor"
            Dim settings As String = "prjbudgetSettings"

            packageSetup(data, requestVariable, sysSettings, sessionVariable, settings)
            ' With OverrideBlank, ProjectKey defaults to 0 and Section to 1.
            Dim ProjectKey As Long = OverrideBlank(parms("ProjectKey"), 0)
            Dim section As Long = OverrideBlank(parms("Section"), 1)
            ' A Section of -1 means: use prjbudgetSectionSelected from data("init")("session").
            ' Any exception while reading that path resets section to 1. For example, -1 with a
            ' saved value of 4 loads the title tables.
            If section = -1 Then
                Try
                    section = OverrideBlank(data("init")("session")("prjbudgetSectionSelected"), 1)
                Catch ex As Exception

                    section = 1
                End Try

            End If
            ' The section actually used, after any fallback, is returned so the client can see
            ' which tables it received.
            data.Add("Section", section)

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", ProjectKey)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            ' The project row is fetched for every section, but only section 2 reads a field from
            ' it (LayoutKey).
            Dim dr As DataRow = d.ExecuteDataRow("sptProjectGet2")
            Dim project As ASObject = getASObjectFromDataRow(dr)

            data.Add("project", project)




            ' Sections map as follows: 3 gives tasks (group 1); 1 gives services (2) plus items
            ' (3); 4 gives titles (5) plus items; 2 gives the layout item rollup; 5 gives people
            ' (6) plus items. Any other value adds no budget table, and the response still carries
            ' project and Section.
            Select Case section
                Case 3
                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@ProjectKey", ProjectKey)
                    d.AddParameter("@DetailGroupBy", 1)
                    Dim budgetTask As DataTable = d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject")
                    data.Add("budgetTask", budgetTask)
                Case 1
                    'Services

                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@ProjectKey", ProjectKey)
                    d.AddParameter("@DetailGroupBy", 2)
                    Dim budgetService As DataTable = d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject")
                    data.Add("budgetService", budgetService)
                    ' Only @DetailGroupBy is dropped, so @CompanyKey and @ProjectKey stay for the
                    ' second run with group 3.
                    d.RemoveParameters("@DetailGroupBy")

                    d.AddParameter("@DetailGroupBy", 3)
                    Dim budgetItem As DataTable = d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject")
                    data.Add("budgetItem", budgetItem)

                Case 4
                    'Title

                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@ProjectKey", ProjectKey)
                    d.AddParameter("@DetailGroupBy", 5)
                    Dim budgetTitle As DataTable = d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject")
                    data.Add("budgetTitle", budgetTitle)
                    d.RemoveParameters("@DetailGroupBy")

                    d.AddParameter("@DetailGroupBy", 3)
                    Dim budgetItem As DataTable = d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject")
                    data.Add("budgetItem", budgetItem)
                Case 2
                    'Items

                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@Entity", "tProject")
                    d.AddParameter("@EntityKey", ProjectKey)
                    ' The layout comes from the project row fetched above and is 0 when that field
                    ' is blank.
                    d.AddParameter("@LayoutKey", OverrideBlank(project("LayoutKey"), 0))
                    Dim budgetItemProto As DataTable = d.ExecuteDataTable("sptLayoutProjectItemRollup")
                    data.Add("budgetItemProto", budgetItemProto)
                Case 5
                    'People

                    d.RemoveParameters()
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@ProjectKey", ProjectKey)
                    d.AddParameter("@DetailGroupBy", 6)
                    Dim budgetPerson As DataTable = d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject")
                    data.Add("budgetPerson", budgetPerson)
                    d.RemoveParameters("@DetailGroupBy")

                    d.AddParameter("@DetailGroupBy", 3)
                    Dim budgetItem As DataTable = d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject")
                    data.Add("budgetItem", budgetItem)
            End Select

            Return setResponse()
        End Function

        Function loadTaskDetails(ByVal request As ASObject) As ASObject
            If MyBase.initRequest(request, True) = False Then
                Return response
            End If

            Dim sysSettings As String
            sysSettings = "adminviewcostrate"
            Dim sessionVariable As String
            sessionVariable = ""

            Dim requestVariable As String = ""
            Dim settings As String = "prjbudgetSettings"

            packageSetup(data, requestVariable, sysSettings, sessionVariable, settings)
            Dim ProjectKey As Long = OverrideBlank(parms("ProjectKey"), 0)
            Dim TaskKey As Long = OverrideBlank(parms("TaskKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectKey", ProjectKey)
            d.AddParameter("@TaskKey", TaskKey)
            d.AddParameter("@DetailGroupBy", 4)
            Dim budgetTaskDetail As DataTable = d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject")
            data.Add("budgetTaskDetail", budgetTaskDetail)

            Return setResponse()
        End Function

        ''' <summary>
        ''' Runs the same task query as loadTaskDetails, but with no packageSetup call, so no
        ''' settings are added to data.
        ''' </summary>
        Function loadTaskDetailsDD(ByVal request As ASObject) As ASObject
            If MyBase.initRequest(request, True) = False Then
                Return response
            End If

            Dim ProjectKey As Long = OverrideBlank(parms("ProjectKey"), 0)
            Dim TaskKey As Long = OverrideBlank(parms("TaskKey"), 0)
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@ProjectKey", ProjectKey)
            d.AddParameter("@TaskKey", TaskKey)
            d.AddParameter("@DetailGroupBy", 4)
            Dim budgetTaskDetail As DataTable = d.ExecuteDataTable("spRptProjectBudgetAnalysisOneProject")
            data.Add("budgetTaskDetail", budgetTaskDetail)

            Return setResponse()
        End Function

        Function loadBudgetDD(ByVal request As ASObject) As ASObject
            If MyBase.initRequest(request, True) = False Then
                Return response
            End If

            Dim sysSettings As String
            sysSettings = "adminviewcostrate"
            Dim sessionVariable As String
            sessionVariable = "UseBillingTitles"

            Dim requestVariable As String = ""
            Dim settings As String = "prjbudgetSettings|prjbudgetInvoices|prjbudgetEstimates|prjbudgetGeneral|prjbudgetLabor|prjbudgetExpense|prjbudgetAdvanceBilledOpen|prjbudgetInsideCosts|prjbudgetOutsideCosts|prjbudgetOutsideCosts2"

            packageSetup(data, requestVariable, sysSettings, sessionVariable, settings)
            ' All inputs come from the nested options object rather than parms directly. When
            ' DDType is blank it becomes "", which takes the non-Estimates branch.
            Dim options As ASObject = parms("options")
            Dim DDType As String
            DDType = OverrideBlank(options("DDType"), "")

            ' The non-Estimates path also sends the StartDate/EndDate range; the Estimates path
            ' calls spRptProjectBudgetAnalysisDetailBudget without dates.
            If DDType <> "Estimates" Then
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ProjectKey", options("ProjectKey"))
                d.AddParameter("@GroupBy", options("GroupBy"))
                d.AddParameter("@TaskKey", options("TaskKey"))
                d.AddParameter("@Entity", DBValue(options("Entity")))
                d.AddParameter("@EntityKey", options("EntityKey"))
                d.AddParameter("@ParmStartDate", DBValue(options("StartDate")))
                d.AddParameter("@ParmEndDate", DBValue(options("EndDate")))
                d.AddParameter("@DataField", OverrideBlank(options("DataField"), ""))
                ' @GroupEntity and @GroupEntityKey are added only when GroupEntity is non-blank;
                ' GroupEntityKey goes through without DBValue.
                If OverrideBlank(options("GroupEntity"), "").Length() > 0 Then

                    d.AddParameter("@GroupEntity", options("GroupEntity"))
                    d.AddParameter("@GroupEntityKey", options("GroupEntityKey"))
                End If
                Dim details As DataTable = d.ExecuteDataTable("spRptProjectBudgetAnalysisDetail")
                data.Add("details", details)
            Else
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@ProjectKey", options("ProjectKey"))
                d.AddParameter("@GroupBy", options("GroupBy"))
                d.AddParameter("@TaskKey", options("TaskKey"))
                d.AddParameter("@Entity", DBValue(options("Entity")))
                d.AddParameter("@EntityKey", options("EntityKey"))
                d.AddParameter("@DataField", OverrideBlank(options("DataField"), ""))
                If OverrideBlank(options("GroupEntity"), "").Length() > 0 Then

                    d.AddParameter("@GroupEntity", options("GroupEntity"))
                    d.AddParameter("@GroupEntityKey", options("GroupEntityKey"))
                End If
                Dim details As DataTable = d.ExecuteDataTable("spRptProjectBudgetAnalysisDetailBudget")
                data.Add("details", details)
            End If


            Return setResponse()
        End Function


        Public Function createActualizedEstimate(ByVal request As ASObject) As ASObject

            If Me.initRequest(request, True) = False Then Return response

            Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0)

            d.RemoveParameters()
            d.AddParameter("@ProjectKey", projectKey)
            d.AddParameter("@UserKey", userKey)
            ' The estimate is dated with Me.Today.
            d.AddParameter("@EstimateDate", Me.Today)
            Try
                d.ExecNonQuery(CommandType.StoredProcedure, "sptEstimateInsertActualizedSelnorex", True)
                ' After the call, ReturnValue is read: -1 to -4 each add a specific error message.
                ' Any other value is stored as the new estimate key.
                Select Case d.ReturnValue
                    Case -1
                        MyBase.appendError("No estimate expense line could be generated ")
                    Case -2
                        MyBase.appendError("The estimate header could not be created")
                    Case -3
                        MyBase.appendError("An estimate expense line could not be created")
                    Case -4
                        MyBase.appendError("There is already a final actualized estimate for the project")
                End Select
                ' EstimateKey gets ReturnValue even when it is an error code. For example, a
                ' return of -4 gives EstimateKey -4 alongside the "already a final actualized
                ' estimate" message.
                response.Add("EstimateKey", d.ReturnValue)
            Catch ex As Exception
                MyBase.appendError(ex.Message)
                ' When the call throws, the exception message becomes the error and EstimateKey is
                ' set to 0.
                response.Add("EstimateKey", 0)
            End Try

            Return response

        End Function

    End Class
End Namespace
