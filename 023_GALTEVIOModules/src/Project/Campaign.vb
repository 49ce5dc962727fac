' Serves campaign screens: it loads a campaign with its segments, billing items, linked projects
' and project templates, saves the campaign and its segments, and links, creates, copies and
' deletes the projects under it. Every public handler calls initRequest first and returns response
' at once if that fails. Handlers then queue tables with addTable or messages with appendError,
' and most end with setResponse. Saving runs in a fixed order: updateData calls sptCampaignUpdate,
' then saves segments through updateSegmentsAndBillingItems, then points projects at the segment
' keys that call returns. Copying calls sptCampaignCopy and then copyProjects, which relies on the
' user and currency fields that copy sets first.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace Project
    ''' <summary>
    ''' Each handler takes an ASObject request and reads its inputs from parms once initRequest has
    ''' succeeded. Missing values are defaulted with OverrideBlank or OverrideNull. Failures are
    ''' reported through appendError with the "row" or "segment" entity instead of being thrown.
    ''' </summary>
    Public Class Campaign
        Inherits TransactionEntryBase
        ''' <summary>
        ''' Written only by copy from the UserName parameter and read by copyProject as the userName
        ''' passed to addNewProject, so it holds a value only while a copy request is running.
        ''' </summary>
        Private mUserName As String
        ''' <summary>
        ''' Set together with mUserName in copy and passed on by copyProject as userEmail to
        ''' addNewProject.
        ''' </summary>
        Private mUserEmail As String
        ''' <summary>
        ''' Set by copy from the MultiCurrency parameter. copyProject writes CurrencyID onto a
        ''' copied project only when this is 1 and a currency ID was given.
        ''' </summary>
        Private miMultiCurrency As Short = 0

        ''' <summary>
        ''' With a CampaignKey above zero it loads an existing campaign. Otherwise it returns the
        ''' lists a new campaign form needs. Either way the "campaign" custom field collection is
        ''' added, so the client always has field definitions to save.
        ''' </summary>
        Public Overrides Function getData(ByVal request As ASObject) As ASObject
            Dim ds As DataSet

            If Not initRequest(request) Then Return response
            Dim cf As New Framework.CustomFields

            ' A missing or null CampaignKey goes through OverrideNull as 0 and so takes the
            ' new-campaign branch.
            If OverrideNull(parms("CampaignKey"), 0) > 0 Then
                db.RemoveParameters()
                db.AddParameter("@CampaignKey", parms("CampaignKey"))
                ' sptCampaignGetDetail returns at least five result sets, and their position
                ' decides the table names used below. Tables(0) is the campaign row and also feeds
                ' the custom field lookup by CampaignKey.
                ds = db.ExecuteDataset("sptCampaignGetDetail")
                addTable(ds.Tables(0), "campaign")
                addTable(ds.Tables(1), "segments")
                addTable(ds.Tables(2), "billingItems")
                addTable(ds.Tables(3), "projects")
                addTable(ds.Tables(4), "projectTemplates")
                ' Custom field values are read from the campaign row in Tables(0), keyed by its
                ' CampaignKey column.
                cf.getData(data, "campaign", ds.Tables(0), "CampaignKey", , companyKey)
            Else
                db.RemoveParameters()
                ' A CampaignKey of 0 asks sptWorkTypeCustomGetCampaignList for the billing item
                ' list with no saved campaign values behind it.
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@CampaignKey", 0)
                addTable(db.ExecuteDataTable("sptWorkTypeCustomGetCampaignList"), "billingItems")

                ' ProjectFullName joins number and name with " - ". In SQL Server a null
                ' ProjectNumber makes the whole "ProjectNumber + ' - '" null, and isnull turns
                ' that into ''. For example, number T01 with name Launch gives "T01 - Launch", and
                ' no number with Launch gives just "Launch".
                Dim sql As String = "select ProjectKey, ProjectNumber, ProjectName, isnull(ProjectNumber + ' - ', '') + isnull(ProjectName, '') as ProjectFullName "
                sql &= " from tProject (nolock) where CompanyKey = " & companyKey
                ' Only template projects of the current company are listed, sorted by the same
                ' full-name expression that is returned.
                sql &= " and Template = 1 order by isnull(ProjectNumber + ' - ', '') + isnull(ProjectName, '') "

                db.RemoveParameters()
                dt = db.ExecuteDataTable(CommandType.Text, sql)
                addTable(dt, "projectTemplates")

                ' make sure that we return custom field collections so that they can be saved, as they do not have underlying data
                cf.getData(data, "campaign", New DataTable, "CampaignKey", , companyKey)
            End If

            ' The key branch and the new branch both add "billingItems" and "projectTemplates".
            ' Only the key branch adds "campaign", "segments" and "projects".
            Return setResponse
        End Function

        ''' <summary>
        ''' Returns budget rollups for a saved campaign. With no CampaignKey above zero nothing is
        ''' added and the response comes back with no tables.
        ''' </summary>
        Public Function getBudgetData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            If OverrideNull(parms("CampaignKey"), 0) > 0 Then
                db.RemoveParameters()
                db.AddParameter("@CampaignKey", parms("CampaignKey"))

                ' Both rollup procedures run with the same single @CampaignKey parameter, so the
                ' parameter list is built once for the two calls.
                addTable(db.ExecuteDataTable("sptLayoutProjectRollup"), "projects")
                addTable(db.ExecuteDataTable("sptLayoutSegmentRollup"), "segments")
            End If

            Return setResponse
        End Function

        ''' <summary>
        ''' Returns a budget rollup for one entity. Entity must be non-empty. EntityKey and
        ''' LayoutKey default to 0 when blank.
        ''' </summary>
        Public Function getBudgetDetail(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' ByTitle selects the rollup: 1 uses the title rollup, and any other value, including
            ' the default 0, uses the item rollup. Both land in the same "table" slot, so the
            ' client reads one shape of response.
            Dim byTitle As Long = OverrideBlank(parms("ByTitle"), 0)
            If OverrideNull(parms("Entity")).Length > 0 Then
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@Entity", parms("Entity"))
                db.AddParameter("@EntityKey", OverrideBlank(parms("EntityKey"), 0))
                db.AddParameter("@LayoutKey", OverrideBlank(parms("LayoutKey"), 0))
                If byTitle = 1 Then
                    addTable(db.ExecuteDataTable("sptLayoutProjectTitleRollup"), "table")
                Else
                    addTable(db.ExecuteDataTable("sptLayoutProjectItemRollup"), "table")
                End If
            End If

            Return setResponse
        End Function

        ''' <summary>
        ''' Loads the projects of a campaign for scheduling and, unless IncludeTasks is sent as
        ''' something other than 1, their tasks, predecessors and users too.
        ''' </summary>
        Public Function getScheduleData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' IncludeTasks defaults to 1 when blank, so callers get the full schedule unless they
            ' opt out.
            Dim includeTasks As Integer = CInt(OverrideBlank(parms("IncludeTasks"), 1))
            If OverrideNull(parms("CampaignKey"), 0) > 0 Then
                db.RemoveParameters()
                db.AddParameter("@CampaignKey", parms("CampaignKey"))
                db.AddParameter("@IncludeTasks", includeTasks)
                ' ProjectKey is optional and passed through DBValue, so a blank value still gives
                ' sptCampaignGetProjectList a parameter to bind.
                db.AddParameter("@ProjectKey", DBValue(parms("ProjectKey")))
                Dim ds As DataSet = db.ExecuteDataset("sptCampaignGetProjectList")
                addTable(ds.Tables(0), "projects")
                ' Tables(1) to Tables(3) are read only when tasks were requested. With
                ' IncludeTasks 0 the procedure is expected to return just the project table, as
                ' getCurrentLinkProjects also assumes.
                If includeTasks = 1 Then
                    addTable(ds.Tables(1), "tasks")
                    addTable(ds.Tables(2), "predecessors")
                    addTable(ds.Tables(3), "users")
                End If

            End If

            Return setResponse
        End Function

        ''' <summary>
        ''' Saves name, description, account manager and status for one project edited from the
        ''' campaign grid, and notifies users when the status changes.
        ''' </summary>
        Public Function updateProject(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim project As ASObject = parms("project")
            Dim key As Long = OverrideBlank(project("ProjectKey"), 0)
            ' Set to 1 when the stored status differs from the submitted one. It is worked out
            ' before the update, because after the save the stored row would already hold the new
            ' value.
            Dim statusChanged As Integer = 0

            Dim f As New Framework.Functions
            Dim dbSession As New Framework.DBSession
            dbSession.Load("user", userKey)

            ' A blank or zero ProjectStatusKey is rejected before any database work, so the
            ' project row is never read or written in that case.
            If OverrideBlank(project("ProjectStatusKey"), 0) = 0 Then
                appendError("A Project Status code is required", "row")
                Return setResponse
            End If

            ' The row is read before sptProjectUpdateFromCampaign runs, so row("ProjectStatusKey")
            ' still holds the status from before this save.
            Dim row As DataRow = f.GetProjectRow(key)
            If row("ProjectStatusKey") <> project("ProjectStatusKey") Then statusChanged = 1

            db.RemoveParameters()
            db.AddParameter("@ProjectKey", OverrideBlank(project("ProjectKey"), 0))
            db.AddParameter("@ProjectName", SqlDbType.VarChar, 100, OverrideBlank(project("ProjectName"), ""))
            ' The Description parameter is sized to the length of the submitted text, so an empty
            ' description gives a size of 0.
            db.AddParameter("@Description", SqlDbType.Text, Len(OverrideBlank(project("Description"), "")), OverrideBlank(project("Description"), ""))
            db.AddParameter("@AccountManager", OverrideBlank(project("AccountManager"), 0))
            db.AddParameter("@ProjectStatusKey", OverrideBlank(project("ProjectStatusKey"), 0))
            db.ExecNonQuery(CommandType.StoredProcedure, "sptProjectUpdateFromCampaign", True)

            ' A negative return value means the procedure refused the change. Values -1 to -3 get
            ' specific messages. Any other negative value adds no error, and no notification is
            ' sent in that case either.
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -3
                        appendError("You cannot set a closed project to an inactive production status that still allows Time or Expenses", "row")
                    Case -2
                        appendError("You cannot set a closed project to an active production status", "row")
                    Case -1
                        appendError("The status you have selected has been removed from the system", "row")
                End Select

            Else
                ' Notification happens only after a successful save that changed the status. It
                ' uses the user and company from the session loaded for userKey, and passes the
                ' status read from the row before the update.
                If statusChanged = 1 Then
                    Dim setup As New ProjectSetup
                    setup.userKey = dbSession.UserKey
                    setup.companyKey = dbSession.CompanyKey
                    setup.notifyUsers(key, row("ProjectStatusKey"), dbSession.UserName, dbSession.UserEmail)
                End If
            End If

            Return setResponse
        End Function

        ''' <summary>
        ''' Returns the default layout for a client and, when setClientDefaults is true, that
        ''' client's company details.
        ''' </summary>
        Public Function getDefaultLayout(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim clientKey As Long = OverrideBlank(parms("ClientKey"), 0)
            ' This local userKey comes from the request parameters and hides the inherited userKey
            ' for the rest of the method. The client details below are therefore fetched for the
            ' user named in the request.
            Dim userKey As Long = OverrideBlank(parms("UserKey"), 0)

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            ' ClientKey is passed through DBValue with 0 as the default, the form used across this
            ' class for optional keys.
            db.AddParameter("@ClientKey", DBValue(clientKey, 0))
            addTable(db.ExecuteDataTable("sptLayoutGetDefault"), "table")

            If OverrideBlank(parms("setClientDefaults"), False) Then
                db.RemoveParameters()
                db.AddParameter("@UserKey", userKey)
                ' sptCompanyGetAllDetails takes the client as its @CompanyKey, because here the
                ' company being described is the client, not the current company.
                db.AddParameter("@CompanyKey", clientKey)
                db.AddParameter("AllDetails", 0)
                addTable(db.ExecuteDataTable("sptCompanyGetAllDetails"), "client")
            End If

            Return setResponse
        End Function

        ''' <summary>
        ''' Lists the estimates of one campaign. A blank CampaignKey is sent as 0.
        ''' </summary>
        Public Function getEstimates(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            db.RemoveParameters()
            db.AddParameter("@CampaignKey", OverrideBlank(parms("CampaignKey"), 0))
            addTable(db.ExecuteDataTable("sptEstimateGetCampaignList"), "table")

            Return setResponse
        End Function

        ''' <summary>
        ''' Builds a search over the current company's non-template projects that are not yet in any
        ''' campaign, for the "link projects" picker. Client, currency, GL company and access
        ''' filters are added from the request.
        ''' </summary>
        Public Function getAvailableLinkProjects(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' The search text is upper-cased here and compared with UPPER of project number,
            ' project name and client name. Description is compared as stored, with no UPPER.
            Dim searchText As String = OverrideBlank(parms("searchText")).ToUpper()
            Dim billBy As Short = OverrideBlank(parms("billBy"), 0)
            Dim clientKey As Long = OverrideBlank(parms("clientKey"), 0)
            Dim glCompanyKey As Long = OverrideBlank(parms("glCompanyKey"), 0)
            Dim clientsMatch As Boolean = OverrideBlank(parms("clientsMatch"), False)
            Dim multiCurrency As Short = OverrideBlank(parms("multiCurrency"), 0)
            Dim currencyID As String = OverrideBlank(parms("currencyID"), "")
            Dim sql As String = "SELECT p.ProjectKey, p.ProjectNumber + ' ' + p.ProjectName as ProjectNumberName, c.CompanyName"
            sql &= " FROM tProject p (nolock)"
            sql &= " LEFT JOIN tCompany c (nolock) on p.ClientKey = c.CompanyKey"
            sql &= " WHERE p.CompanyKey = " & companyKey
            If OverrideBlank(parms("activeOnly"), False) Then sql &= " AND p.Active = 1"
            sql &= " AND ISNULL(p.Template, 0) = 0"
            sql &= " AND ISNULL(p.CampaignKey, 0) = 0"
            ' clientsMatch takes precedence: projects must belong to exactly this client.
            ' Otherwise, when billBy is 2, projects of the client or of any company whose
            ' ParentCompanyKey is the client also qualify. For any other billBy value there is no
            ' client filter.
            If clientsMatch Then
                sql &= " AND p.ClientKey = " & clientKey
            Else
                If billBy = 2 Then
                    sql &= " AND (p.ClientKey = " & clientKey & " OR c.ParentCompanyKey = " & clientKey & ")"
                End If
            End If
            ' With multi-currency on, an empty currencyID limits the list to projects with no
            ' currency. A non-empty one limits it to that exact currency through @CurrencyID,
            ' which is bound further down under the same condition.
            If multiCurrency = 1 Then
                If currencyID.Length = 0 Then
                    sql &= " AND p.CurrencyID is null "
                Else
                    sql &= " AND p.CurrencyID = @CurrencyID "
                End If
            End If

            Dim excludeKeys As String = OverrideBlank(parms("excludeProjectKeys"))
            If excludeKeys IsNot Nothing Then
                ' Only digits, commas and spaces are kept from the comma-separated key list before
                ' it goes into the NOT IN clause. For example, "12, 34a" becomes "12, 34".
                excludeKeys = New String(excludeKeys.Where(Function(ch) (ch >= "0"c AndAlso ch <= "9"c) OrElse ch = ","c OrElse ch = " "c).ToArray())
            End If
            sql &= " AND p.ProjectKey NOT IN (" & excludeKeys & ")"
            ' @SearchText is wrapped in '%' on both sides, so an empty search matches any row
            ' whose compared columns are not null.
            sql &= " AND (UPPER(p.ProjectNumber) like '%' + @SearchText + '%' "
            sql &= " OR UPPER(p.ProjectName) like '%' + @SearchText + '%' "
            sql &= " OR UPPER(c.CompanyName) like '%' + @SearchText + '%' "
            sql &= " OR p.Description like '%' + @SearchText + '%' )"

            ' A project's GL company must equal glCompanyKey, with a null GL company counted as 0,
            ' or be a target mapped from glCompanyKey in tGLCompanyMap.
            sql &= vbCrLf & " AND (ISNULL(p.GLCompanyKey, 0) = " & glCompanyKey
            sql &= "  OR "
            sql &= " ( p.GLCompanyKey in (Select TargetGLCompanyKey from tGLCompanyMap (nolock) Where SourceGLCompanyKey = " & glCompanyKey & "))"
            sql &= " ) "


            Dim functions As New Framework.Functions
            Dim restrictGLCompany As Boolean = functions.restrictToGLCompany(userKey)

            ' When restrictToGLCompany returns true for the current user, the list is further cut
            ' to GL companies listed for that user in tUserGLCompanyAccess.
            If restrictGLCompany Then
                sql &= vbCrLf & " AND ( p.GLCompanyKey in (Select GLCompanyKey from tUserGLCompanyAccess (nolock) Where UserKey = " & userKey & "))"
            End If

            sql &= vbCrLf & " Order By c.CompanyName, p.ProjectNumber"
            db.RemoveParameters()
            db.AddParameter("@SearchText", searchText)
            ' @CurrencyID is added under the same condition that put it into the SQL text, so the
            ' statement and its parameters always match.
            If multiCurrency = 1 AndAlso currencyID.Length > 0 Then db.AddParameter("@CurrencyID", currencyID)
            addTable(db.ExecuteDataTable(CommandType.Text, sql), "table")

            Return setResponse
        End Function

        ''' <summary>
        ''' Returns the projects already linked to a campaign, without tasks, and the company's
        ''' project templates, built with the same template query as getData.
        ''' </summary>
        Public Function getCurrentLinkProjects(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim campaignKey As Long = OverrideBlank(parms("campaignKey"), 0)
            Dim dt As DataTable

            db.RemoveParameters()
            db.AddParameter("@CampaignKey", campaignKey)
            db.AddParameter("@IncludeTasks", 0)
            ' With @IncludeTasks set to 0, ExecuteDataTable is used to take only the project list
            ' from sptCampaignGetProjectList.
            dt = db.ExecuteDataTable(CommandType.StoredProcedure, "sptCampaignGetProjectList")
            addTable(dt, "projects")

            Dim sql As String = "select ProjectKey, ProjectNumber, ProjectName, isnull(ProjectNumber + ' - ', '') + isnull(ProjectName, '') as ProjectFullName "
            sql &= " from tProject (nolock) where CompanyKey = " & companyKey
            sql &= " and Template = 1 order by isnull(ProjectNumber + ' - ', '') + isnull(ProjectName, '') "

            db.RemoveParameters()
            dt = db.ExecuteDataTable(CommandType.Text, sql)
            addTable(dt, "projectTemplates")

            Return setResponse
        End Function

        ''' <summary>
        ''' Saves the campaign header, its custom fields and either its flat project order or its
        ''' segments, billing items and segmented project order, then reloads the campaign detail.
        ''' </summary>
        Public Overrides Function updateData(ByVal request As ASObject) As ASObject
            Dim ds As DataSet

            If Not initRequest(request) Then Return response

            Dim campaign As ASObject = parms("campaign")
            ' MultipleSegments picks the save path further down: 0 keeps projects directly under
            ' the campaign, and any other value goes through segments.
            Dim multipleSegments As Integer = OverrideBlank(campaign("MultipleSegments"), 0)
            ' campaignKey starts from the key already in the response. It is always reassigned
            ' after the save, once the real key is known.
            Dim campaignKey As Long = CLng(response("key"))
            Dim projs As Array
            Dim obj As ASObject


            db.RemoveParameters()
            ' A blank CampaignKey is sent as 0, which is how a new campaign reaches
            ' sptCampaignUpdate.
            db.AddParameter("@CampaignKey", SqlDbType.Int, 16, OverrideBlank(campaign("CampaignKey"), 0))
            db.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            db.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)

            db.AddParameter("@CampaignID", SqlDbType.VarChar, 50, DBValue(campaign("CampaignID")))
            db.AddParameter("@CampaignName", SqlDbType.VarChar, 200, DBValue(campaign("CampaignName")))
            db.AddParameter("@ClientKey", SqlDbType.Int, 16, DBValue(campaign("ClientKey"), 0))

            db.AddParameter("@Description", SqlDbType.Text, Integer.MaxValue, DBValue(campaign("Description")))
            db.AddParameter("@Objective", SqlDbType.Text, Integer.MaxValue, DBValue(campaign("Objective")))

            db.AddParameter("@StartDate", SqlDbType.SmallDateTime, 16, DBValue(campaign("StartDate")))
            db.AddParameter("@EndDate", SqlDbType.SmallDateTime, 16, DBValue(campaign("EndDate")))
            db.AddParameter("@AEKey", SqlDbType.Int, 16, DBValue(campaign("AEKey")))

            db.AddParameter("@Active", SqlDbType.TinyInt, 16, OverrideBlank(campaign("Active"), 0))
            db.AddParameter("@CustomFieldKey", SqlDbType.Int, 16, DBValue(campaign("CustomFieldKey")))
            db.AddParameter("@GetActualsBy", DBValue(campaign("GetActualsBy")))
            db.AddParameter("@LayoutKey", SqlDbType.Int, 16, DBValue(campaign("LayoutKey"), 0))
            db.AddParameter("@MultipleSegments", SqlDbType.Int, 16, multipleSegments)

            ' BillBy defaults to 1 when blank. Optional keys such as ClientKey, LayoutKey and
            ' ClientDivisionKey use DBValue with 0 as their blank value.
            db.AddParameter("@BillBy", OverrideBlank(campaign("BillBy"), 1))
            db.AddParameter("@OneLinePer", DBValue(campaign("OneLinePer")))

            db.AddParameter("@ContactKey", SqlDbType.Int, 16, DBValue(campaign("ContactKey")))
            db.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, DBValue(campaign("GLCompanyKey")))

            db.AddParameter("@ClientDivisionKey", SqlDbType.Int, 16, DBValue(campaign("ClientDivisionKey"), 0))
            db.AddParameter("@ClientProductKey", SqlDbType.Int, 16, DBValue(campaign("ClientProductKey"), 0))

            ' NextProjectNum is passed with 1 as its DBValue default.
            db.AddParameter("@NextProjectNum", SqlDbType.Int, 16, DBValue(campaign("NextProjectNum"), 1))

            db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(campaign("CurrencyID")))


            db.ExecNonQuery("sptCampaignUpdate")

            ' A negative return is mapped to a message: -1 to -7 are specific, and any other
            ' negative value is reported with its number. A return of zero or more is taken as the
            ' saved campaign's key and stored in response("key").
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError("There was a problem getting the campaign ID", "row")
                    Case -2
                        appendError("A campaign already exists with this ID", "row")
                    Case -3
                        appendError("The company on the campaign does not match the companies on the projects or a GL company mapping is missing.", "row")
                    Case -4
                        appendError("The currency on the campaign does not match the currency on the projects.", "row")
                    Case -5
                        appendError("The currency on the campaign cannot be changed when there are estimates.", "row")
                    Case -6
                        appendError("You cannot 'Bill By' Campaign when there is a client on a linked project that does not match the client on the campaign.", "row")
                    Case -7
                        appendError("A project number already exists with this campaign ID.", "row")
                    Case Else
                        appendError("Error " & db.ReturnValue & " occurred when saving the campaign", "row")

                End Select

            Else
                response("key") = db.ReturnValue
            End If

            ' An existing campaign keeps its own key. A new one takes the key just stored in
            ' response("key"). For example, a new campaign saved as 57 gives campaignKey 57. After
            ' a failed save of a new campaign, this branch reads the error code still held in
            ' response("key").
            If OverrideBlank(campaign("CampaignKey"), 0) > 0 Then
                campaignKey = OverrideBlank(campaign("CampaignKey"), 0)
            Else
                campaignKey = OverrideBlank(response("key"), 0)
            End If

            ' Custom fields, projects and segments are saved only if the header save added no
            ' error, but the detail reload at the end runs either way.
            If Not errorsExist Then
                Dim cf As New Framework.CustomFields
                ' save custom field data 
                If Not parms("cfHeaderData") Is Nothing Then
                    cf.saveDataInit(db, parms("cfHeaderData"))
                    ' setNewEntityKey receives both the key sent in (0 for a new campaign) and the
                    ' final campaignKey, so the custom field rows are tied to the campaign just
                    ' saved.
                    cf.setNewEntityKey(OverrideBlank(campaign("CampaignKey"), 0), campaignKey)
                    cf.saveData()
                    cf.saveDataComplete("Campaign", "tCampaign", "CampaignKey", response, "CustomFieldKey")
                End If

                ' In the flat layout each submitted project is tied to the campaign with no
                ' segment and its CampaignOrder. The list is then read back and passed to
                ' resetDisplayOrder on CampaignOrder.
                If multipleSegments = 0 Then
                    projs = parms("projects")
                    If Not projs Is Nothing Then
                        For i As Integer = 0 To projs.Length - 1
                            obj = projs(i)
                            ' campaignKey is a Long, so it is written into the statement as a
                            ' number. CampaignOrder and ProjectKey are bound as parameters on each
                            ' pass.
                            Dim sql As String = "UPDATE tProject" &
                        " SET CampaignKey = " & campaignKey.ToString() &
                        ", CampaignSegmentKey = NULL" &
                        ", CampaignOrder = @CampaignOrder" &
                        " WHERE ProjectKey = @ProjectKey"
                            db.RemoveParameters()
                            db.AddParameter("@CampaignOrder", OverrideBlank(obj("CampaignOrder"), 0))
                            db.AddParameter("@ProjectKey", OverrideBlank(obj("ProjectKey"), 0))
                            db.ExecNonQuery(CommandType.Text, sql, True)
                        Next
                        db.RemoveParameters()
                        db.AddParameter("@CampaignKey", campaignKey)
                        db.AddParameter("@IncludeTasks", 0)
                        Dim projectView As DataView = db.ExecuteDataView("sptCampaignGetProjectList")
                        resetDisplayOrder(projectView, "tProject", "ProjectKey", "CampaignOrder")
                    End If
                Else
                    'campaign has segments, so update and delete the segments and their projects.
                    Dim segmentsToInsert As New ArrayList
                    Dim segmentsToUpdate As New ArrayList
                    Dim segmentsToDelete As New ArrayList

                    ' segKeys starts as "0", so the NOT IN list below is never empty. It then
                    ' collects every submitted positive segment key, for example "0, 12, 15".
                    Dim segKeys As String = "0"
                    Dim projKey As Long
                    Dim sql, parentPrimaryKey As String

                    projs = parms("segments")
                    If Not projs Is Nothing Then
                        For i As Integer = 0 To projs.Length - 1
                            obj = projs(i)
                            If Not obj Is Nothing Then
                                If OverrideBlank(obj("Entity")) = "tCampaignSegment" Then
                                    projKey = OverrideBlank(obj("EntityKey"), 0)
                                    ' The grid's EntityKey, EntityName and the campaign key are
                                    ' copied into the field names that updateLine reads.
                                    obj("CampaignSegmentKey") = projKey
                                    obj("CampaignKey") = campaignKey
                                    obj("SegmentName") = OverrideBlank(obj("EntityName"))

                                    ' Keys below -1 mark segments not yet saved, and positive keys
                                    ' mark saved ones. Keys -1 and 0 are not segments to save and
                                    ' are skipped.
                                    If projKey < -1 Then
                                        segmentsToInsert.Add(obj)
                                    Else
                                        If projKey > 0 Then
                                            obj("CampaignSegmentKey") = projKey
                                            segmentsToUpdate.Add(obj)
                                            segKeys &= ", " & projKey.ToString()
                                        End If
                                    End If
                                End If
                            End If
                        Next

                        ' Any saved segment of this campaign whose key was not submitted is loaded
                        ' and queued for deletion. Sending the segment list without one segment
                        ' therefore deletes that segment.
                        sql = "SELECT * FROM tCampaignSegment (nolock)" &
                    " WHERE CampaignKey = " & campaignKey.ToString() &
                    " AND CampaignSegmentKey NOT IN (" & segKeys & ")"
                        db.RemoveParameters()
                        Dim dt2 As DataTable = db.ExecuteDataTable(CommandType.Text, sql)
                        If db.Populated Then
                            Dim projArr As Array = getArrayFromDataTable(dt2)
                            For i As Integer = 0 To projArr.Length - 1
                                segmentsToDelete.Add(projArr(i))
                            Next
                        End If
                    End If

                    Dim segments As New ASObject()
                    segments("insertedItems") = segmentsToInsert.ToArray()
                    segments("updatedItems") = segmentsToUpdate.ToArray()
                    segments("deletedItems") = segmentsToDelete.ToArray()

                    ' The insert, update and delete lists are saved together with the billing
                    ' items. The returned key map pairs temporary segment keys with the keys
                    ' assigned on insert, and it is also returned to the client as keyMap.
                    response("keyMap") = updateSegmentsAndBillingItems(segments, parms("billingItems"), OverrideBlank(campaign("CampaignKey"), 0), "CampaignKey", campaignKey)

                    Dim m As New Framework.KeyMap(response("keyMap"))

                    ' The loop bound is -1 when no segments array was sent, so the loop does not
                    ' run and projs is never indexed while Nothing.
                    For i As Integer = 0 To If(projs Is Nothing, -1, projs.Length - 1)
                        obj = projs(i)
                        If Not obj Is Nothing Then
                            If OverrideBlank(obj("Entity")) = "tProject" Then
                                ' ParentKey gives a project's segment: -1 means no segment, so the
                                ' column is set to NULL. A positive key is used as is. Any other
                                ' value, such as -5 for a segment added in this save, is resolved
                                ' through findKey on the KeyMap built from response keyMap.
                                projKey = OverrideBlank(obj("ParentKey"), 0)
                                If projKey = -1 Then
                                    parentPrimaryKey = "NULL"
                                Else
                                    If projKey > 0 Then
                                        parentPrimaryKey = projKey.ToString()
                                    Else
                                        parentPrimaryKey = m.findKey(projKey).ToString()
                                    End If
                                End If

                                sql = "UPDATE tProject" &
                            " SET CampaignKey = " & campaignKey.ToString() &
                            ", CampaignSegmentKey = " & parentPrimaryKey &
                            ", CampaignOrder = @CampaignOrder" &
                            " WHERE ProjectKey = @ProjectKey"
                                db.RemoveParameters()
                                db.AddParameter("@CampaignOrder", OverrideBlank(obj("CampaignOrder"), 0))
                                ' In segment rows the project's key is carried in EntityKey, not
                                ' ProjectKey as in the flat layout.
                                db.AddParameter("@ProjectKey", OverrideBlank(obj("EntityKey"), 0))
                                db.ExecNonQuery(CommandType.Text, sql, True)
                            End If
                        End If
                    Next
                End If
            End If

            db.RemoveParameters()
            db.AddParameter("@CampaignKey", campaignKey)
            ds = db.ExecuteDataset("sptCampaignGetDetail")
            addTable(ds.Tables(0), "campaign")
            ' The old "segments" table is removed first because updateSegmentsAndBillingItems may
            ' already have added one after a segment error. Adding a second table under the same
            ' name would clash.
            If data.Contains("segments") Then data.Remove("segments")
            addTable(ds.Tables(1), "segments")
            addTable(ds.Tables(2), "billingItems")
            ' Only the first four result sets are reloaded here. Unlike getData, the project
            ' templates are not returned again after a save.
            addTable(ds.Tables(3), "projects")


            Return setResponse
        End Function

        ''' <summary>
        ''' Saves segments through a DataManager and then writes each billing item against its
        ''' segment or the campaign. It returns the key map array produced by updateDM. billingItems
        ''' must not be Nothing, because its Length is read without a check.
        ''' </summary>
        Public Function updateSegmentsAndBillingItems(ByVal segments As ASObject, ByVal billingItems As Array, ByVal itemKey As Long, ByVal parentPrimaryKeyField As String, ByVal responseKey As Long) As Array
            ' The default to the key map shows that we don't care about it, so just the updated data is returned from updateDM as a new array
            Dim dm As New Framework.DataManager(segments)

            ' itemKey 0 means the parent campaign was new in this request, so the segments' parent
            ' key field is set to responseKey through setParentKey before saving.
            If itemKey = 0 Then dm.setParentKey(parentPrimaryKeyField, 0, responseKey)
            ' updateLine is passed for both the insert and the update callback, and deleteLine for
            ' deletes. Errors from those callbacks are recorded against the "segment" entity.
            Dim response As Array = updateDM(dm, "Segments", "CampaignSegmentKey", AddressOf updateLine, AddressOf updateLine, AddressOf deleteLine)
            ' When any segment failed, the saved segment list is read twice: once to pass to
            ' resetDisplayOrder on tCampaignSegment, and again to return it as the "segments"
            ' table.
            If errorsExistForEntity("segment") Then
                db.RemoveParameters()
                db.AddParameter("@" & parentPrimaryKeyField, responseKey)
                resetDisplayOrder(db.ExecuteDataView("sptCampaignSegmentGetList"), "tCampaignSegment", "CampaignSegmentKey")
                addTable(db.ExecuteDataTable("sptCampaignSegmentGetList"), "segments")
            End If

            Dim segKeyMap As New Framework.KeyMap(response)

            Dim item As Object
            Dim linkedKey As Long
            Dim i As Long
            For i = 0 To billingItems.Length - 1
                item = billingItems(i)
                ' A billing item's EntityKey picks its owner. A negative key is a new segment
                ' mapped through findKey on the KeyMap built from the result. Zero means the
                ' campaign itself, so responseKey is used. A positive key is used as is.
                linkedKey = OverrideBlank(item("EntityKey"), 0)
                If linkedKey < 0 Then
                    linkedKey = segKeyMap.findKey(linkedKey)
                ElseIf linkedKey = 0 Then
                    linkedKey = responseKey
                End If
                ' An item is written only if its resolved key is above zero, so an item whose
                ' temporary key does not resolve to a positive key is skipped without an error.
                If linkedKey > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("@Entity", OverrideBlank(item("Entity")))
                    db.AddParameter("@EntityKey", linkedKey)
                    db.AddParameter("@WorkTypeKey", OverrideBlank(item("WorkTypeKey"), 0))
                    db.AddParameter("@Subject", OverrideBlank(item("Subject")))
                    db.AddParameter("@Description", OverrideBlank(item("Description")))

                    db.ExecNonQuery("sptWorkTypeCustomUpdate")
                End If
            Next

            Return response
        End Function

        ''' <summary>
        ''' Used for both new and changed segments. It returns the procedure's return value so
        ''' updateDM can use it as the segment's result. New segments reach this call with their
        ''' negative temporary key in CampaignSegmentKey.
        ''' </summary>
        Private Function updateLine(item As ASObject) As Long
            db.RemoveParameters()
            db.AddParameter("@CampaignSegmentKey", OverrideBlank(item("CampaignSegmentKey"), 0))
            db.AddParameter("@CampaignKey", DBValue(OverrideBlank(item("CampaignKey"), 0), 0))
            db.AddParameter("@SegmentName", DBValue(item("SegmentName")))
            db.AddParameter("@SegmentDescription", DBValue(item("SegmentDescription")))
            db.AddParameter("@DisplayOrder", OverrideBlank(item("DisplayOrder"), 0))
            ' Plan dates go through DBDateValue, while the other optional values use DBValue.
            db.AddParameter("@PlanStart", DBDateValue(item("PlanStart")))
            db.AddParameter("@PlanComplete", DBDateValue(item("PlanComplete")))
            db.AddParameter("@ProjectTypeKey", DBValue(OverrideBlank(item("ProjectTypeKey"), 0), 0))
            db.AddParameter("@LeadKey", DBValue(OverrideBlank(item("LeadKey"), 0), 0))
            db.ExecNonQuery("sptCampaignSegmentUpdate")
            Return db.ReturnValue
        End Function

        ''' <summary>
        ''' Links each listed project to a campaign, and to a segment when one is given, one
        ''' sptProjectLinkToCampaign call per project. projectList must be present, because its
        ''' Length is read without a check.
        ''' </summary>
        Public Function linkToProjects(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim projs As Array = parms("projectList")
            Dim campaignKey As Long = OverrideBlank(parms("campaignKey"), 0)
            Dim campaignSegmentKey As Long = OverrideBlank(parms("campaignSegmentKey"), 0)

            For i As Integer = 0 To projs.Length - 1
                db.RemoveParameters()
                db.AddParameter("@ProjectKey", OverrideBlank(projs(i)("ProjectKey"), 0))
                db.AddParameter("@CampaignKey", campaignKey)
                db.AddParameter("@CampaignSegmentKey", DBValue(campaignSegmentKey, 0))
                db.ExecNonQuery("sptProjectLinkToCampaign")
            Next

            Return setResponse
        End Function

        ''' <summary>
        ''' Creates a real project from a template inside a saved campaign. It copies the template
        ''' with sptProjectCopy, then sets billing contact, task numbering and currency, links the
        ''' result to the campaign, notifies, logs, reschedules and copies custom fields and spec
        ''' sheets.
        ''' </summary>
        Public Function convertProjectTemplateToProject(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim projKey As Long = OverrideBlank(parms("copyProjectKey"), 0)
            Dim clientKey As Long = OverrideBlank(parms("clientKey"), 0)
            Dim campaignKey As Long = OverrideBlank(parms("campaignKey"), 0)
            Dim campaignSegmentKey As Long = OverrideBlank(parms("campaignSegmentKey"), 0)
            Dim leadKey As Long = OverrideBlank(parms("leadKey"), 0)
            Dim glCompanyKey As Long = OverrideBlank(parms("glCompanyKey"), 0)
            Dim classKey As Long = OverrideBlank(parms("ClientDivisionKey"), 0)
            Dim clientProductKey As Long = OverrideBlank(parms("ClientProductKey"), 0)
            Dim defaultAutoIDTask As Long = OverrideBlank(parms("DefaultAutoIDTask"), 0)
            Dim contactKey As Long = OverrideBlank(parms("ContactKey"), 0)

            ' The campaign must already be saved, because the new project is linked to it by key.
            If campaignKey <= 0 Then
                appendError("You must first save the campaign", "row")
                Return setResponse
            End If

            ' A negative segment key is a segment not yet saved, so it is replaced with 0 and the
            ' project is linked to the campaign only.
            If campaignSegmentKey < 0 Then campaignSegmentKey = 0

            Dim rowFields, statusFields As String
            Dim row As DataRow
            Dim dbSession As New Framework.DBSession
            Dim newProjKey As Long
            Dim newProjectNumber As String = "", newProjectName As String = "", newProjectFullName As String = ""
            Dim currencyID As String = ""
            Dim officeKey As Long = 0
            Dim destOfficeKey As Long = 0

            Dim dv As DataView

            db.RemoveParameters()
            db.AddParameter("@ProjectKey", projKey)
            row = db.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGet")
            If Not db.Populated() Then
                appendError("The project template could not be found", "row")
                Return setResponse
            End If

            ' Name, status, type and colour are taken from the template. The status may still be
            ' replaced below by the company's first status.
            Dim copyProjectName As String = OverrideNull(row("ProjectName"), "")
            Dim projectStatusKey As Long = OverrideNull(row("ProjectStatusKey"), 0)
            Dim projectTypeKey As Long = OverrideNull(row("ProjectTypeKey"), 0)
            Dim projectColor As String = OverrideNull(row("ProjectColor"), "")

            db.RemoveParameters()
            db.AddParameter("@CampaignKey", campaignKey)
            row = db.ExecuteDataRow(CommandType.StoredProcedure, "sptCampaignGet")
            If db.Populated Then
                ' Currency and client office come from the campaign. If the campaign row is not
                ' found, both stay empty or 0 and the copy goes on without them.
                currencyID = OverrideNull(row("CurrencyID"), "")
                officeKey = OverrideNull(row("ClientOfficeKey"), 0)
            End If

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", clientKey)
            row = db.ExecuteDataRow(CommandType.StoredProcedure, "sptCompanyGet")
            If Not db.Populated Then
                appendError("The client could not be found", "row")
                Return setResponse
            End If
            ' The client row must exist and supplies the default team for the new project.
            Dim defaultTeamKey As Long = OverrideNull(row("DefaultTeamKey"), 0)

            ' Default to the first status of the company
            statusFields = "select ProjectStatusKey from tProjectStatus (nolock)"
            statusFields &= " where CompanyKey = " & companyKey
            statusFields &= " order by DisplayOrder"

            db.RemoveParameters()
            dv = db.ExecuteDataView(CommandType.Text, statusFields)
            If db.Populated() Then
                Dim status As Long = OverrideNull(dv(0)("ProjectStatusKey"), 0)
                If status > 0 Then projectStatusKey = status
            End If
            db.RemoveParameters()
            db.AddParameter("@UserKey", SqlDbType.Int, userKey)
            db.AddParameter("@ProjectName", SqlDbType.VarChar, 100, copyProjectName)
            ' @ProjectNumber is sent as DBNull, so the new project's number is not supplied by
            ' this method. The number returned later is read back after the copy.
            db.AddParameter("@ProjectNumber", SqlDbType.VarChar, 50, DBNull.Value)

            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            db.AddParameter("@ProjectStatusKey", SqlDbType.Int, projectStatusKey)
            db.AddParameter("@ProjectTypeKey", SqlDbType.Int, projectTypeKey)
            db.AddParameter("@ClientDivisionKey", SqlDbType.Int, DBValue(classKey, 0))
            db.AddParameter("@ClientProductKey", SqlDbType.Int, DBValue(clientProductKey, 0))
            db.AddParameter("@OfficeKey", SqlDbType.Int, DBValue(officeKey, 0))
            db.AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(glCompanyKey, 0))

            db.AddParameter("@ClassKey", SqlDbType.Int, DBNull.Value)
            db.AddParameter("@ClientKey", SqlDbType.Int, clientKey)
            db.AddParameter("@RequestKey", SqlDbType.Int, DBNull.Value)
            db.AddParameter("@CopyProjectKey", SqlDbType.Int, projKey)
            db.AddParameter("@CopyEstimate", SqlDbType.Int, 1)  ' Estimates will already have been copied
            db.AddParameter("@CopyFrom", SqlDbType.Int, 16, 0)
            db.AddParameter("@EstimateInternalApprover", SqlDbType.Int, DBNull.Value)
            db.AddParameter("@AccountManager", SqlDbType.Int, DBNull.Value)
            db.AddParameter("@TeamKey", SqlDbType.Int, defaultTeamKey)
            db.AddParameter("@LeadKey", SqlDbType.Int, DBValue(leadKey, 0))
            db.AddParameter("@ProjectColor", SqlDbType.VarChar, 50, projectColor)
            db.AddParameter("@ModelYear", SqlDbType.VarChar, 10, DBNull.Value)
            db.AddParameter("@CampaignKey", SqlDbType.Int, campaignKey)
            db.AddParameter("@DefaultRetainerKey", SqlDbType.Int, DBNull.Value)
            db.AddParameter("@IsLegacy", 1)

            ' AddIdentity is called before sptProjectCopy so that GetIdentity can give the new
            ' project's key after a successful call.
            db.AddIdentity()
            db.ExecNonQuery("sptProjectCopy")

            ' Return the key of project if success
            If db.ReturnValue >= 0 Then
                newProjKey = db.GetIdentity
                ' AutoIDTask and BillingContact are set from the request. CurrencyID is added to
                ' the update only when the campaign has a currency, and it is then bound as a
                ' parameter.
                rowFields = "Update tProject SET AutoIDTask = " & defaultAutoIDTask
                rowFields &= " , BillingContact = " & contactKey
                If currencyID.Length > 0 Then rowFields &= " , CurrencyID = @CurrencyID"

                rowFields &= " Where ProjectKey = " & newProjKey
                db.RemoveParameters()
                If currencyID.Length > 0 Then db.AddParameter("@CurrencyID", currencyID)
                db.ExecNonQuery(CommandType.Text, rowFields, True)


                db.RemoveParameters()
                db.AddParameter("@ProjectKey", newProjKey)
                db.AddParameter("@CampaignKey", campaignKey)
                db.AddParameter("@CampaignSegmentKey", DBValue(campaignSegmentKey, 0))
                ' A separate link call attaches the new project to the campaign and, when a saved
                ' segment was given, to that segment.
                db.ExecNonQuery("sptProjectLinkToCampaign")

                ' Get the number so it can be returned
                db.RemoveParameters()
                db.AddParameter("@ProjectKey", newProjKey)
                row = db.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGet")
                If db.Populated Then
                    newProjectNumber = OverrideNull(row("ProjectNumber"), "")
                    newProjectName = OverrideNull(row("ProjectName"), "")
                    ' NewProjectFullName is always "number - name". For example, P100 and Banner
                    ' give "P100 - Banner", and with no number it is " - Banner".
                    newProjectFullName = OverrideNull(row("ProjectNumber"), "") & " - " & OverrideNull(row("ProjectName"), "")
                End If

                ' The client label, user name and e-mail for the notice come from the request
                ' parameters, not from the session loaded on the next line.
                notifyUsersOfAdd(newProjKey, OverrideBlank(parms("clientLabel")), OverrideBlank(parms("userName")), OverrideBlank(parms("userEmail")))
                Dim f As New Framework.Functions
                dbSession.Load("tUser", userKey)
                f.LogEvent(companyKey, userKey, "Project", newProjKey, "Added", newProjKey, "", newProjectNumber)
                ' RescheduleProject receives the session loaded for the current user.
                f.RescheduleProject(newProjKey, dbSession)

                ' Copy custom fields
                db.RemoveParameters()
                ' The template row is read again to get its CustomFieldKey and OfficeKey. The
                ' OfficeKey becomes destOfficeKey for the spec sheet copy data.
                db.AddParameter("@ProjectKey", projKey)
                row = db.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGet")
                If db.Populated Then
                    Dim customFieldKey As Long = OverrideNull(row("CustomFieldKey"), 0)
                    destOfficeKey = OverrideNull(row("OfficeKey"), 0)
                    If customFieldKey > 0 Then
                        db.RemoveParameters()
                        db.AddParameter("@CustomFieldKey", SqlDbType.Int, customFieldKey)
                        db.AddParameter("@CopyFieldValues", SqlDbType.Int, 1)
                        ' spCF_CopyFieldSet copies the template's field set and its values. The
                        ' new set key comes back in the @ObjectFieldSetKey output and is written
                        ' to the new project only when above zero.
                        db.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, ParameterDirection.Output)
                        db.ExecNonQuery(CommandType.StoredProcedure, "spCF_CopyFieldSet", True)

                        Dim newfieldsetKey As Long = OverrideNull(db.GetParameterValue("@ObjectFieldSetKey"), 0)
                        If newfieldsetKey > 0 Then
                            rowFields = "update tProject set CustomFieldKey = " & newfieldsetKey & " where ProjectKey = " & newProjKey
                            db.RemoveParameters()
                            db.ExecNonQuery(CommandType.Text, rowFields, True)
                        End If

                    End If
                End If

                ' Copy Spec Sheets
                If projKey > 0 Then
                    ' copyData has the same fields as each entry copyProjects builds
                    ' (copyProjectKey, projectKey, destOfficeKey), so the client can handle a
                    ' single conversion and a campaign copy the same way.
                    Dim projData As New ASObject
                    projData("copyProjectKey") = projKey
                    projData("destOfficeKey") = destOfficeKey
                    projData("projectKey") = newProjKey
                    response("copyData") = projData
                    copySpecs("Project", projKey, newProjKey)
                End If
                ' Make new project key available to callers
                data.Add("NewProjectKey", newProjKey)
                data.Add("NewProjectNumber", newProjectNumber)
                data.Add("NewProjectName", newProjectName)
                data.Add("NewProjectFullName", newProjectFullName)
            Else
                ' Failure codes -10, -2, -3 and -5 get specific messages. Any other code is
                ' reported with its number. This path returns response directly instead of
                ' setResponse.
                Select Case db.ReturnValue
                    Case -10
                        appendError("The project to copy from is missing some master tasks", "row")
                    Case -2
                        appendError("This project number already exists on another project or as a campaign id", "row")
                    Case -3
                        appendError("The client does not exist", "row")
                    Case -5
                        appendError("You must specify a retainer on the client record if their default billing method is retainer", "row")
                    Case Else
                        appendError("An unexpected error occurred, error " & db.ReturnValue, "row")

                End Select

                Return response
            End If

            Return setResponse
        End Function

        ''' <summary>
        ''' Copies every spec sheet of an entity onto a project. Each sheet's custom field set is
        ''' copied first, and a sheet is inserted only when its source had a custom field key above
        ''' zero.
        ''' </summary>
        Private Function copySpecs(ByVal entity As String, ByVal entityKey As Long, ByVal projectKey As Long)
            db.RemoveParameters()
            db.AddParameter("@Entity", SqlDbType.VarChar, 50, entity)
            db.AddParameter("@EntityKey", SqlDbType.Int, entityKey)

            Dim dv As DataView = db.ExecuteDataView("sptSpecSheetGetList")
            If db.Populated Then
                For Each dr As DataRowView In dv
                    Dim customFieldKey As Long = dr("CustomFieldKey")
                    ' copyCustomFields returns 0 for a key of 0 or below and when the copy throws.
                    ' The guard on the next line tests the source key, so a sheet whose field copy
                    ' threw is still inserted, with custom field key 0.
                    Dim newCustomFieldKey As Long = copyCustomFields(customFieldKey, entity)
                    If customFieldKey > 0 Then
                        db.RemoveParameters()
                        ' The destination entity is always "Project", whatever entity the sheets
                        ' were read from.
                        db.AddParameter("@Entity", SqlDbType.VarChar, 50, "Project")
                        db.AddParameter("@EntityKey", SqlDbType.Int, projectKey)
                        db.AddParameter("@FieldSetKey", SqlDbType.Int, dr("FieldSetKey"))
                        db.AddParameter("@CustomFieldKey", SqlDbType.Int, newCustomFieldKey)
                        db.AddParameter("@Subject", SqlDbType.VarChar, 200, dr("Subject"))
                        ' The Description parameter is sized to the source text's length, with a
                        ' null description counted through OverrideNull.
                        db.AddParameter("@Description", SqlDbType.Text, Len(OverrideNull(dr("Description"))), dr("Description"))
                        db.AddParameter("@UserKey", SqlDbType.Int, userKey)
                        db.AddIdentity()
                        db.ExecNonQuery("sptSpecSheetInsert")
                    End If

                Next
            End If

        End Function

        ''' <summary>
        ''' Returns the key of a copy of a custom field set, or 0 when there is nothing to copy or
        ''' the copy fails. Problems become warnings, not errors, so the caller's save goes on.
        ''' </summary>
        Function copyCustomFields(ByVal customFieldKey As Long, ByVal entity As String) As Long
            Dim cf As New Framework.Controls.CustomFields

            Dim newCustomFieldKey As Long
            Dim errorHTML As String
            Dim dbSession As New Framework.DBSession

            dbSession.Load("user", userKey)


            If customFieldKey > 0 Then
                Try
                    ' The copy runs under a session loaded for the current user.
                    cf.Session = dbSession
                    newCustomFieldKey = cf.Copy(customFieldKey)
                    ' Any error text that Copy reports through ErrorGetHTML is added as a warning.
                    ' A thrown exception is caught, sets the result to 0 and adds its message as a
                    ' warning.
                    errorHTML = cf.ErrorGetHTML
                    If Len(errorHTML) > 0 Then appendWarning(errorHTML)
                Catch ex As Exception
                    newCustomFieldKey = 0
                    appendWarning(ex.Message)
                End Try
            Else
                newCustomFieldKey = 0
            End If

            Return newCustomFieldKey
        End Function

        ''' <summary>
        ''' Copies a campaign under a new client, ID and name through sptCampaignCopy. When asked,
        ''' it then copies the source campaign's projects into it. The new key and the list of
        ''' copied projects are returned in data.
        ''' </summary>
        Public Function copy(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim copyCampaignKey As Long = OverrideBlank(parms("CopyCampaignKey"), 0)
            Dim clientKey As Long = OverrideBlank(parms("ClientKey"), 0)
            Dim glCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), 0)
            Dim campaignID As String = OverrideBlank(parms("CampaignID"), "")
            Dim campaignName As String = OverrideBlank(parms("CampaignName"), "")
            Dim copyProjectsFlag As Integer = OverrideBlank(parms("CopyProjects"), 0)
            Dim copyEstimates As Integer = OverrideBlank(parms("CopyEstimates"), 0)
            Dim clientDivisionKey As Long = OverrideBlank(parms("ClientDivisionKey"), 0)
            Dim currencyID As String = OverrideBlank(parms("CurrencyID"), "")
            ' These three fields must be set here, before copyProjects runs, because copyProject
            ' reads them to build each new project.
            mUserName = OverrideBlank(parms("UserName"), "")
            mUserEmail = OverrideBlank(parms("UserEmail"), "")
            miMultiCurrency = OverrideBlank(parms("MultiCurrency"), 0)


            Dim campaignKey As Long = 0

            ' A CopyCampaignKey of zero or below is rejected before anything is written.
            If copyCampaignKey <= 0 Then
                appendError("You must select a campaign to copy", "row")
                Return setResponse
            End If

            db.RemoveParameters()
            db.AddParameter("@CopyCampaignKey", SqlDbType.Int, copyCampaignKey)
            db.AddParameter("@UserKey", SqlDbType.Int, userKey)
            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            db.AddParameter("@ClientKey", SqlDbType.Int, clientKey)
            db.AddParameter("@CampaignName", SqlDbType.VarChar, 200, campaignName)
            db.AddParameter("@CampaignID", SqlDbType.VarChar, 50, campaignID)
            db.AddParameter("@GLCompanyKey", SqlDbType.Int, glCompanyKey)
            db.AddParameter("@ClientDivisionKey", SqlDbType.Int, clientDivisionKey)
            db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, DBValue(currencyID))
            db.AddParameter("@CopyEstimates", SqlDbType.Int, copyEstimates)

            db.ExecNonQuery("sptCampaignCopy")

            ' Only a positive return value is accepted as the new campaign key. Zero and negatives
            ' end the request with an error and return response directly.
            If db.ReturnValue > 0 Then
                campaignKey = db.ReturnValue
            Else
                Select Case db.ReturnValue
                    Case -1
                        appendError("There was a problem getting the campaign ID", "row")
                    Case -2
                        appendError("A campaign already exists with this ID", "row")
                    Case -3
                        appendError("The company on the campaign does not match the companies on the projects or a GL company mapping is missing.", "row")
                    Case Else
                        appendError("An unexpected error occurred, error " & db.ReturnValue, "row")
                End Select

                Return response
            End If

            If Not errorsExist Then

                ' updates from now are relative to the new campaignKey
                Dim projects As New ArrayList
                ' Copying projects is wrapped so that an exception becomes a row error. The new
                ' campaign still stays saved and its key is still returned.
                Try
                    If copyProjectsFlag = 1 Then
                        projects = copyProjects(copyCampaignKey, campaignKey, glCompanyKey, currencyID, clientKey, clientDivisionKey, copyEstimates)
                    End If
                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try
                ' "projects" is always added, empty when CopyProjects is not 1.
                data.Add("projects", projects)
                data.Add("CampaignKey", campaignKey)
            End If

            Return setResponse
        End Function

        ''' <summary>
        ''' Copies every project of the source campaign in CampaignOrder, one copyProject call each.
        ''' It returns one entry per source project pairing its key, number, name and office with
        ''' the new project key.
        ''' </summary>
        Private Function copyProjects(ByVal copyCampaignKey As Long, ByVal newCampaignKey As Long, ByVal glCompanyKey As Long, ByVal currencyID As String, ByVal clientKey As Long, ByVal clientDivisionKey As Long, ByVal copyEstimates As Integer) As ArrayList
            Dim projArray As New ArrayList
            Dim copyProjData As ASObject
            Dim fields As String = ""
            Dim projKey, contactKey, accountManagerKey As Long

            ' Get client primary contact

            Dim f As New Framework.Functions
            ' The client's primary contact and account manager become the billing contact and
            ' account manager of every copied project. Both stay 0 when the client row is not
            ' found.
            Dim clientRow As DataRow = f.GetCompanyRow(clientKey)
            If Not clientRow Is Nothing Then
                contactKey = OverrideNull(clientRow("PrimaryContact"), 0)
                accountManagerKey = OverrideNull(clientRow("AccountManagerKey"), 0)
            End If

            ' Update campaign segment key
            ' Must link to a campaign segment in the new campaign
            ' so when the copied project is created that is part
            ' of the campaign 

            fields = "select cs_new.CampaignSegmentKey as NewCampaignSegmentKey " & vbCrLf
            fields &= ", p.* " & vbCrLf
            fields &= " from   tProject p (nolock) " & vbCrLf
            fields &= " left join tCampaignSegment cs_old (nolock) on p.CampaignSegmentKey = cs_old.CampaignSegmentKey " & vbCrLf
            ' The new segments must already exist, which holds because sptCampaignCopy ran before
            ' this method.
            fields &= " left join tCampaignSegment cs_new (nolock) on cs_new.CampaignKey = " & newCampaignKey & vbCrLf
            fields &= "    " & vbTab & "and isnull(cs_new.SegmentName, '') = isnull(cs_old.SegmentName, '') " & vbCrLf
            fields &= "        and isnull(cs_new.DisplayOrder, 0) = isnull(cs_old.DisplayOrder, 0) " & vbCrLf
            fields &= "        and isnull(cs_new.ProjectTypeKey, 0) = isnull(cs_old.ProjectTypeKey, 0) " & vbCrLf
            fields &= " where  p.CampaignKey = " & copyCampaignKey & vbCrLf
            fields &= " order by p.CampaignOrder "

            db.RemoveParameters()
            Dim dv As DataView = db.ExecuteDataView(CommandType.Text, fields)
            For Each drv In dv
                ' Copy each project
                projKey = 0
                ' A failed copy adds the exception message as a row error and leaves projKey at 0.
                ' The entry is still added, so callers can see which source projects did not copy.
                Try

                    projKey = copyProject(drv, newCampaignKey, glCompanyKey, currencyID, clientKey, clientDivisionKey, copyEstimates, contactKey, accountManagerKey)

                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try
                ' Add returned new projectKey
                copyProjData = New ASObject

                copyProjData("copyProjectKey") = OverrideNull(drv("ProjectKey"), 0)
                copyProjData("projectKey") = projKey
                copyProjData("destOfficeKey") = OverrideNull(drv("OfficeKey"), 0)
                copyProjData("copyProjectNumber") = OverrideNull(drv("ProjectNumber"), "")
                copyProjData("copyProjectName") = OverrideNull(drv("ProjectName"), "")
                projArray.Add(copyProjData)
            Next
            Return projArray
        End Function

        ''' <summary>
        ''' Builds the field set for addNewProject from the source row and the new campaign's
        ''' client, GL company, division and currency. After creating the project it sets the
        ''' currency, links it to the matched segment and copies its custom fields. Returns the new
        ''' key, or 0 if addNewProject gave none.
        ''' </summary>
        Private Function copyProject(ByVal r As DataRowView, ByVal newCampaignKey As Long, ByVal glCompanyKey As Long, _
                ByVal currencyID As String, ByVal clientKey As Long, ByVal clientDivisionKey As Long, ByVal copyEstimates As Integer, ByVal contactKey As Long, ByVal accountManagerKey As Long) As Long
            Dim newProjKey As Long
            Dim setup As New ProjectSetup
            Dim req As New Framework.RemoteObjectRequest(companyKey, userKey)
            Dim response As New ASObject
            Dim project As New ASObject
            Dim fields As String = ""

            ' The project is created as new, not converted: no task source, no convert entity, and
            ' an empty ProjectNumber. The source number is passed separately as CopyProjectNumber.
            project("CopyTasksFrom") = 0
            project("ConvertEntity") = ""
            project("ConvertEntityKey") = 0
            project("CopyProjectNumber") = OverrideNull(r("ProjectNumber"), "")
            project("ProjectName") = OverrideNull(r("ProjectName"), "")
            project("ProjectNumber") = ""
            project("ProjectStatusKey") = OverrideNull(r("ProjectStatusKey"), 0)
            project("ProjectTypeKey") = OverrideNull(r("ProjectTypeKey"), 0)
            ' Client, division, GL company, billing contact and account manager come from the new
            ' campaign's values. Product, lead and request are reset to 0.
            project("ClientDivisionKey") = clientDivisionKey
            project("ClientProductKey") = 0
            project("OfficeKey") = OverrideNull(r("OfficeKey"), 0)
            project("GLCompanyKey") = glCompanyKey
            project("ClassKey") = OverrideNull(r("ClassKey"), 0)

            project("ClientKey") = clientKey
            project("RequestKey") = 0
            project("CopyEstimate") = copyEstimates
            project("TeamKey") = OverrideNull(r("TeamKey"), 0)
            project("LeadKey") = 0
            project("ProjectColor") = OverrideNull(r("ProjectColor"), "")
            project("ModelYear") = OverrideNull(r("ModelYear"), "")
            project("CampaignKey") = newCampaignKey        ' Assign campaign link to this copied template
            project("AutoIDTask") = OverrideNull(r("AutoIDTask"), 0)
            project("ProjectBillingStatusKey") = OverrideNull(r("ProjectBillingStatusKey"), 0)
            project("StatusNotes") = OverrideNull(r("StatusNotes"), "")
            project("DetailedNotes") = OverrideNull(r("DetailedNotes"), "")
            project("Description") = OverrideNull(r("Description"), "")
            project("ImageFolderKey") = OverrideNull(r("ImageFolderKey"), 0)
            project("KeyPeople1") = OverrideNull(r("KeyPeople1"), 0)
            project("KeyPeople2") = OverrideNull(r("KeyPeople2"), 0)
            project("KeyPeople3") = OverrideNull(r("KeyPeople3"), 0)
            project("KeyPeople4") = OverrideNull(r("KeyPeople4"), 0)
            project("KeyPeople5") = OverrideNull(r("KeyPeople5"), 0)
            project("KeyPeople6") = OverrideNull(r("KeyPeople6"), 0)
            project("WorkMon") = OverrideNull(r("WorkMon"), 0)
            project("WorkTue") = OverrideNull(r("WorkTue"), 0)
            project("WorkWed") = OverrideNull(r("WorkWed"), 0)
            project("WorkThur") = OverrideNull(r("WorkThur"), 0)
            project("WorkFri") = OverrideNull(r("WorkFri"), 0)
            project("WorkSat") = OverrideNull(r("WorkSat"), 0)
            project("WorkSun") = OverrideNull(r("WorkSun"), 0)
            ' The copy is scheduled forward from today with ScheduleDirection 1, whatever dates
            ' the source project had.
            project("ScheduleDirection") = 1
            project("StartDate") = Today
            project("SimpleSchedule") = OverrideNull(r("SimpleSchedule"), 0)
            project("NonBillable") = OverrideNull(r("NonBillable"), 0)
            project("BillingGroupKey") = OverrideNull(r("BillingGroupKey"), 0)
            project("AccountManager") = accountManagerKey
            project("BillingContact") = contactKey

            req.clearParams()
            req.addParam("project", project)
            ' The client label is always the literal "Client". User name and e-mail come from the
            ' fields set in copy.
            req.addParam("clientLabel", "Client")
            req.addParam("userName", mUserName)
            req.addParam("userEmail", mUserEmail)

            ' addNewProject receives a request built for the current company and user. The new key
            ' is read from its "projectKey" entry, and a missing entry gives 0.
            response = setup.addNewProject(req)
            newProjKey = OverrideBlank(response("projectKey"), 0)

            'Add currencyID to Project if there is one
            If miMultiCurrency = 1 And currencyID.Length > 0 Then
                db.RemoveParameters()
                db.AddParameter("@CurrencyID", currencyID)
                fields = "update tProject set CurrencyID = @CurrencyID where ProjectKey = " & newProjKey
                db.ExecNonQuery(CommandType.Text, fields, True)
            End If

            Dim newCampaignSegmentKey As Long = OverrideNull(r("NewCampaignSegmentKey"), 0)
            ' The project is linked to the matched segment only when a match was found. Otherwise
            ' it keeps just the campaign link set through CampaignKey at creation.
            If newCampaignSegmentKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@ProjectKey", newProjKey)
                db.AddParameter("@CampaignKey", newCampaignKey)
                db.AddParameter("@CampaignSegmentKey", newCampaignSegmentKey)
                db.ExecNonQuery("sptProjectLinkToCampaign")
            End If

            'Copy Custom Fields
            Dim customFieldKey As Long = OverrideNull(r("CustomFieldKey"), 0)
            If customFieldKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@CustomFieldKey", SqlDbType.Int, customFieldKey)
                db.AddParameter("@CopyFieldValues", SqlDbType.Int, 1)
                ' As in convertProjectTemplateToProject, the copied field set key comes back in
                ' the output parameter and is written to the project only when above zero.
                db.AddParameter("@ObjectFieldSetKey", SqlDbType.Int, ParameterDirection.Output)

                db.ExecNonQuery(CommandType.StoredProcedure, "spCF_CopyFieldSet", True)

                Dim newFieldSetKey As Long = OverrideNull(db.GetParameterValue("@ObjectFieldSetKey"), 0)
                If newFieldSetKey > 0 Then
                    fields = "update tProject set CustomFieldKey = " & newFieldSetKey & " where ProjectKey = " & newProjKey
                    db.RemoveParameters()
                    db.ExecNonQuery(CommandType.Text, fields, True)
                End If
            End If

            Return newProjKey
        End Function

        ''' <summary>
        ''' E-mails the users listed for the NEWPROJECT notification of this company and project.
        ''' The body describes the project read from its current row. Nothing is sent when the list
        ''' is empty.
        ''' </summary>
        Private Sub notifyUsersOfAdd(ByVal projectKey As Long, ByVal clientLabel As String, ByVal userName As String, ByVal userEmail As String)
            Dim dbSession As New Framework.DBSession
            Dim dv As DataView
            Dim drv As DataRowView
            Dim functions As New Framework.Functions
            Dim row As DataRow = functions.GetProjectRow(projectKey)

            dbSession.Load("user", userKey)

            db.RemoveParameters()
            db.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "NEWPROJECT")
            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            dv = db.ExecuteDataView("sptNotificationIDCompanyList")
            If db.Populated Then
                Dim smtp As New Framework.SMTP(companyKey)
                Dim body As String
                ' The date is shown in the culture of the current user's session. Optional lines
                ' for client, due date and description are added only when the value is non-empty.
                ' For example, an empty ClientName adds no client line.
                body = "The following project was added by " & userName & " on " & ToLocalDate(Now.ToShortDateString, dbSession.Culture) & vbCrLf
                body = body & "Project  : " & Trim(row("ProjectNumber")) & " - " & Trim(row("ProjectName")) & vbCrLf
                If OverrideNull(row("ClientName")).Length > 0 Then body = body & clientLabel & "   : " & OverrideNull(row("ClientName")) & vbCrLf
                body = body & "Status   : " & row("ProjectStatus") & vbCrLf
                If OverrideNull(row("CompleteDate")).Length > 0 Then body = body & "Due Date : " & ToLocalDate(row("CompleteDate"), dbSession.Culture) & vbCrLf
                If OverrideNull(row("Description")).Length > 0 Then body = body & "Project Description   : " & row("Description") & vbCrLf

                With smtp
                    .Subject = "A new project was added"
                    .Body = body
                    ' The sender is the e-mail passed in by the caller, not one read from the
                    ' session.
                    .From = userEmail

                    For Each drv In dv
                        ' Each listed address is checked with ValidateEMail, and only passing
                        ' addresses are added as recipients.
                        If ValidateEMail(OverrideNull(drv("Email")), "") Then .AddTo(drv("Email"))
                    Next

                    .SendMail("newItems")
                End With
            End If
        End Sub

        ''' <summary>
        ''' Deletes a campaign through sptCampaignDelete. When the delete is blocked, it explains
        ''' why with a row error and adds one segment error per linked project or media estimate.
        ''' </summary>
        Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            db.RemoveParameters()
            db.AddParameter("@CampaignKey", OverrideBlank(parms("CampaignKey"), 0))
            db.ExecNonQuery("sptCampaignDelete")

            ' -1 and -3 mean projects block the delete, and -2 and -4 mean media estimates do. The
            ' follow-up queries below are grouped the same way.
            If db.ReturnValue < 0 Then
                Select Case db.ReturnValue
                    Case -1
                        appendError("The campaign cannot be deleted because it is linked to projects", "row")
                    Case -2
                        appendError("The campaign cannot be deleted because the campaign is linked to media estimates", "row")
                    Case -3
                        appendError("The campaign cannot be deleted because some of its segments are linked to projects", "row")
                    Case -4
                        appendError("The campaign cannot be deleted because some of its segments are linked to media estimates", "row")
                End Select

                ' Obtain additional info if there is segment detail error
                If db.ReturnValue = -1 Or db.ReturnValue = -3 Then
                    ' Only projects reached through the campaign's segments are listed, each with
                    ' its CampaignSegmentKey so the error can be shown on that segment. Projects
                    ' linked to the campaign with no segment add no line here.
                    Dim sql As String = "SELECT p.CampaignSegmentKey, ISNULL(p.ProjectNumber, '') + '-' + ISNULL(p.ProjectName, '') AS ProjectNumberName FROM tProject p (nolock) " &
                                                                         "INNER JOIN tCampaignSegment cs (nolock) ON p.CampaignSegmentKey = cs.CampaignSegmentKey " &
                                                                         "INNER JOIN tCampaign c (nolock) ON cs.CampaignKey = c.CampaignKey" &
                                                                         " WHERE c.CampaignKey = " & OverrideBlank(parms("CampaignKey"), 0)
                    db.RemoveParameters()
                    Dim dv As DataView = db.ExecuteDataView(CommandType.Text, sql)
                    If db.Populated Then
                        For Each drv As DataRowView In dv
                            ' The text is "number-name" with nulls shown as empty. For example,
                            ' P100 and Banner give "P100-Banner".
                            appendError("This segment is linked to project " & OverrideNull(drv("ProjectNumberName")), "segment", OverrideNull(drv("CampaignSegmentKey"), 0))
                        Next
                    End If
                End If

                ' Obtain additional info if there is segment detail error
                If db.ReturnValue = -2 Or db.ReturnValue = -4 Then
                    ' Same pattern as the project query, but for media estimates, shown as
                    ' "EstimateID-EstimateName" against their segment.
                    Dim sql As String = "SELECT me.CampaignSegmentKey, ISNULL(me.EstimateID, '') + '-' + ISNULL(me.EstimateName, '') AS EstimateIDName FROM tMediaEstimate me (nolock) " &
                                                                "INNER JOIN tCampaignSegment cs (nolock) ON me.CampaignSegmentKey = cs.CampaignSegmentKey " &
                                                                "INNER JOIN tCampaign c (nolock) ON cs.CampaignKey = c.CampaignKey" &
                                                                " WHERE c.CampaignKey = " & OverrideBlank(parms("CampaignKey"), 0)
                    db.RemoveParameters()
                    Dim dv As DataView = db.ExecuteDataView(CommandType.Text, sql)
                    If db.Populated Then
                        For Each drv As DataRowView In dv
                            appendError("This segment is linked to media estimate " & OverrideNull(drv("EstimateIDName")), "segment", OverrideNull(drv("CampaignSegmentKey"), 0))
                        Next
                    End If
                End If
            End If

            Return setResponse
        End Function

        ''' <summary>
        ''' Delete callback for updateSegmentsAndBillingItems. Return values -1 to -3 are reported
        ''' against the segment's key, so the client can mark the row that could not be removed. Any
        ''' other return value adds no error.
        ''' </summary>
        Public Sub deleteLine(ByVal item As ASObject)
            db.RemoveParameters()
            db.AddParameter("@CampaignSegmentKey", OverrideBlank(item("CampaignSegmentKey"), 0))
            db.ExecNonQuery("sptCampaignSegmentDelete")
            Select Case db.ReturnValue
                Case -3
                    appendError("This segment has estimates assigned to it and cannot be deleted", "segment", OverrideBlank(item("CampaignSegmentKey"), 0))
                Case -2
                    appendError("This segment has media estimates assigned to it and cannot be deleted", "segment", OverrideBlank(item("CampaignSegmentKey"), 0))
                Case -1
                    appendError("This segment has projects assigned to it and cannot be deleted", "segment", OverrideBlank(item("CampaignSegmentKey"), 0))
            End Select
        End Sub
    End Class

End Namespace
