' Runs the project-based traffic report: a row per matching project holding the plan start, plan
' complete and task key of each task named in a layout setting loaded with the company key. It
' builds a SQL temp table whose task columns are numbered in layout order, inserts the filtered
' projects, fills each numbered column set from tTask, reads the result sorted by the group-by
' field, drops the table and binds the view and layout to the report. Every SQL statement swallows
' its own exceptions, so a failing step shows only as missing data.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
    '*****************************************************************************
    'Tables:tProject, tCompany, tProjectStatus, tProjectType, tUser, tCampaign
    'Purpose: For Project Based Traffic
    '*****************************************************************************

    Public Class TrafficProjectsTasks


        Inherits GALTEVIO.Reports.Framework.StandardReportBase
        Public Overrides Function run(ByVal request As ASObject) As ASObject

            Dim aspxCaller As Boolean = OverrideBlank(request("aspxCaller"), False)

            If Not initReport(request, aspxCaller) Then Return response
            reportName = "TrafficProjectsTasks"
            rpt = New GALTEVIO.Reports.StandardReports.rptTrafficProjectsTasks


            ' A value of 0 means no filter; only positive keys are applied, with ProjectStatusKey
            ' also accepting -1 and -2 below.
            Dim lClientKey As Long = OverrideBlank(parms("ClientKey"), 0)
            Dim lCampaignKey As Long = OverrideBlank(parms("CampaignKey"), 0)
            Dim lProjectStatusKey As Long = OverrideBlank(parms("ProjectStatusKey"), 0)
            Dim lProjectTypeKey As Long = OverrideBlank(parms("ProjectTypeKey"), 0)
            Dim lAccountManagerKey As Long = OverrideBlank(parms("AccountManagerKey"), 0)
            Dim sGroupBy As String = OverrideBlank(parms("GroupBy"), "")
            Dim iPlanDateOption As Integer = OverrideBlank(parms("PlanDateOption"), 0)
            Dim bOnlyIncomplete As Integer = OverrideBlank(parms("OnlyIncomplete"), 0)
            Dim bExcelFile As Boolean

            ' Export type 4 marks an Excel export; the flag is handed to the report.
            If OverrideBlank(parms("exportType"), 0) = 4 Then
                bExcelFile = True
            Else
                bExcelFile = False
            End If

            Dim tlLayout As New DBSession()

            Dim dtTaskLayout As New DataTable
            Dim drTaskLayout As DataRow
            Dim sUserSetting As String
            Dim sTaskLayout() As String
            Dim i As Integer
            Dim s As String

            Dim tlor As DataView

            Dim uLayout As New DBSession
            uLayout.Load("user", userKey)
            tlLayout.Load("report", companyKey)


            ' The task layout comes from the report session loaded with the company key; the user
            ' session supplies only the company name.
            sUserSetting = tlLayout.Session("TrafficTasks_Layout", "")

            With dtTaskLayout.Columns
                .Add("TaskID", Type.GetType("System.String"))
            End With

            ' The setting is a pipe-separated list of task IDs, each becoming one row in the order
            ' given; an empty setting leaves the temp table with project columns only.
            If sUserSetting.Length > 0 Then
                sTaskLayout = Split(sUserSetting, "|")
                For i = 0 To sTaskLayout.GetUpperBound(0)
                    s = sTaskLayout(i)
                    drTaskLayout = dtTaskLayout.NewRow
                    drTaskLayout.Item("TaskID") = s
                    dtTaskLayout.Rows.Add(drTaskLayout)
                Next
            End If

            tlor = dtTaskLayout.DefaultView

            Dim sSQLtable As String = "CREATE TABLE #tProjectTask(ProjectKey INT NULL, ProjectNumber VARCHAR(100) NULL, ProjectName VARCHAR(100) NULL "
            sSQLtable &= " , ClientName VARCHAR(200) NULL, ProjectStatusName VARCHAR(200) NULL, ProjectTypeName VARCHAR(100) NULL, AccountManagerName VARCHAR(200) NULL, CampaignID VARCHAR(50) NULL "

            ' Column sets are numbered 1 to tlor.Count; a setting of A|B adds PlanStart1,
            ' PlanComplete1, TaskKey1, PlanStart2, PlanComplete2 and TaskKey2.
            For i = 1 To tlor.Count
                sSQLtable &= " ,PlanStart" & i & " DATETIME NULL "
                sSQLtable &= " ,PlanComplete" & i & " DATETIME NULL "
                sSQLtable &= " ,TaskKey" & i & " INT NULL "
            Next
            sSQLtable &= ")"

            ' Keeping the connection open lets the #tProjectTask temp table, which SQL Server
            ' drops with its connection, persist across the separate statements below; auto-close
            ' is restored after the drop.
            d.AutoCloseConnection = False

            d.RemoveParameters()
            Try
                d.ExecNonQuery(CommandType.Text, sSQLtable)
            Catch
            End Try

            Try


                ' If the create failed because the table already existed on this connection, this
                ' clears its earlier rows.
                d.ExecNonQuery(CommandType.Text, "TRUNCATE TABLE #tProjectTask ")

            Catch

            End Try

            sSQLtable = " INSERT #tProjectTask (ProjectKey, ProjectNumber, ProjectName, ClientName, ProjectStatusName, ProjectTypeName, AccountManagerName, CampaignID) "

            sSQLtable &= " SELECT p.ProjectKey, p.ProjectNumber, p.ProjectName, cl.CompanyName, ps.ProjectStatus, pt.ProjectTypeName, ISNULL(u.FirstName, '')+' '+ISNULL(u.LastName, ''), cp.CampaignID  "
            sSQLtable &= " FROM tProject p (NOLOCK) "
            sSQLtable &= " LEFT OUTER JOIN tCompany cl (NOLOCK) ON p.ClientKey = cl.CompanyKey "
            sSQLtable &= " LEFT OUTER JOIN tProjectStatus ps (NOLOCK) ON p.ProjectStatusKey = ps.ProjectStatusKey "
            sSQLtable &= " LEFT OUTER JOIN tProjectType pt (NOLOCK) ON p.ProjectTypeKey = pt.ProjectTypeKey "
            sSQLtable &= " LEFT OUTER JOIN tUser u (NOLOCK) ON p.AccountManager = u.UserKey "
            sSQLtable &= " LEFT OUTER JOIN tCampaign cp (NOLOCK) ON p.CampaignKey = cp.CampaignKey "

            ' Each filter value is a Long, so it is appended as a number.
            sSQLtable &= " WHERE p.CompanyKey = " & companyKey

            If lClientKey > 0 Then
                sSQLtable &= " AND p.ClientKey = " & lClientKey
            End If

            If lCampaignKey > 0 Then
                ' Filtering on the joined campaign key drops projects with no campaign whenever a
                ' campaign is chosen.
                sSQLtable &= " AND cp.CampaignKey = " & lCampaignKey
            End If

            ' -1 keeps active projects, -2 inactive ones, a positive key one status, and 0 applies
            ' none.
            If lProjectStatusKey = -1 Then
                sSQLtable &= " AND p.Active = 1 "
            End If
            If lProjectStatusKey = -2 Then
                sSQLtable &= " AND p.Active = 0 "
            End If
            If lProjectStatusKey > 0 Then
                sSQLtable &= " AND p.ProjectStatusKey = " & lProjectStatusKey
            End If
            If lProjectTypeKey > 0 Then
                sSQLtable &= " AND p.ProjectTypeKey = " & lProjectTypeKey
            End If
            If lAccountManagerKey > 0 Then
                sSQLtable &= " AND p.AccountManager = " & lAccountManagerKey
            End If

            d.RemoveParameters()
            Try
                d.ExecNonQuery(CommandType.Text, sSQLtable)
            Catch

            End Try

            Dim t As Integer = 1
            Dim drTask As DataRowView

            ' t follows the unsorted view's row order, the order IDs were added, so the first task
            ' ID fills the columns numbered 1.
            For Each drTask In tlor

                sSQLtable = "UPDATE #tProjectTask "
                sSQLtable &= " SET #tProjectTask.PlanStart" & t & " = t.PlanStart "
                sSQLtable &= "     ,#tProjectTask.PlanComplete" & t & " = t.PlanComplete "
                sSQLtable &= "     ,#tProjectTask.TaskKey" & t & " = t.TaskKey "
                sSQLtable &= " FROM tTask t (NOLOCK) "
                sSQLtable &= " WHERE t.ProjectKey = #tProjectTask.ProjectKey "
                ' Single quotes in the task ID are doubled so it stays inside the SQL string
                ' literal.
                sSQLtable &= " AND t.TaskID ='" & OverrideNull(drTask("TaskID")).Replace("'", "''") & "' "
                ' With OnlyIncomplete set, tasks at 100 percent or more are not copied and their
                ' columns stay NULL; a NULL percentage counts as 0.
                If bOnlyIncomplete = 1 Then
                    sSQLtable &= " AND ISNULL(t.PercComp, 0) < 100"
                End If
                t += 1

                d.RemoveParameters()
                Try
                    d.ExecNonQuery(CommandType.Text, sSQLtable)
                Catch

                End Try

            Next

            sSQLtable = "SELECT * FROM #tProjectTask "

            d.RemoveParameters()
            Dim bPopulated As Boolean
            Try
                ' The group-by value is used as a column name ahead of project number, so projects
                ' come out grouped; with no group-by only project number sorts.
                dv = d.ExecuteDataView(CommandType.Text, sSQLtable)
                If sGroupBy.Length > 0 Then
                    dv.Sort = sGroupBy & ", ProjectNumber "
                Else
                    dv.Sort = "ProjectNumber "
                End If
                ' bPopulated stays False if the select threw, which leads to No Data Found below.
                bPopulated = d.Populated
            Catch

            End Try

            ' The temp table is dropped while the connection is still held open.
            sSQLtable = "DROP TABLE #tProjectTask "
            d.RemoveParameters()
            Try
                d.ExecNonQuery(CommandType.Text, sSQLtable)
            Catch

            End Try


            d.AutoCloseConnection = True

            If Not bPopulated Then
                appendError("No Data Found")
                Return response
            End If

            rpt.DataSource = dv
            rpt.GroupHeader1.DataField = sGroupBy
            rpt.txtHeader1.DataField = sGroupBy
            rpt.txtCompanyName.Text = uLayout.Session("LoggedCompanyName")

            ' The report receives the layout view in the same order as the numbered columns, with
            ' the plan date option.
            rpt.mdvTask = tlor
            rpt.miPlanDateOption = iPlanDateOption

            rpt.bExcelfile = bExcelFile

            If d.Populated Then
                rpt.conditions = conditions
                rpt.DataSource = dv
            Else
                appendError("No Data Found")
            End If

            If Not errorsExist Then
                runReport()
            End If

            setEndTime()

            Return response

        End Function

    End Class

End Namespace
