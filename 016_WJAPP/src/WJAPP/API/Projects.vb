' Serves the project endpoints of the API on top of APIBase: GET returns one project, a filtered
' list or the full list; POST creates projects in batches; PUT creates or updates them; DELETE
' removes one. Read requests go from the query string through projectGet and projectDetails, which
' build up the inherited data object section by section. Write requests pass each array item
' through validateData, then copy defaults from a project or request, then addProjectFields, and
' finally hand it to the EDI importer. Results and failures go out through appendSuccess,
' appendError and addError, using the inherited state such as myEvent, isImport and gridKey.
Imports System.Web
Imports com.WJApp.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Utilities

Namespace WJAPP.API
Public Class Projects : Inherits APIBase
    ''' <summary>
    ''' Shared Functions instance. It does the project-number lookups (ValidProjectNumber), reads
    ''' company preferences (GetPreference) and writes the POST handler's log entries (LogEvent).
    ''' </summary>
    Protected f As New GALTEVIO.Framework.Functions
    Private _rights As GALTEVIO.Framework.Rights
    ''' <summary>
    ''' Built on first use and then cached in _rights, so this instance loads the company
    ''' preferences only once. validateData reads its Culture to parse the incoming date strings.
    ''' </summary>
    Private ReadOnly Property rights() As GALTEVIO.Framework.Rights
        Get
            If IsNothing(_rights) Then
                _rights = New GALTEVIO.Framework.Rights(userKey, companyKey, True)
                _rights.loadPreferences(companyKey, "")
            End If
            Return _rights
        End Get
    End Property

    ''' <summary>
    ''' Keeps the route on the inherited path member. The handlers in this class choose their
    ''' behaviour from the query string only.
    ''' </summary>
    Public Sub New(path As String)
        '/Projects/1234567
        '/Projects?searchFor=xxxx&searchField=[ProjectNumber|ProjectName|ClientName|CampaignName|Description]
        MyBase.New()
        Me.path = path
    End Sub

    ''' <summary>
    ''' Picks one branch by query key, in this priority: id, then key, then projectkey, then a
    ''' search. A request with no query string returns the full list. Results are written into the
    ''' inherited data object. Problems become negative codes through addError, and an exception
    ''' becomes a single Unknown error entry.
    ''' </summary>
    Public Overrides Sub getHandler()
        Dim oPrj As New WJAPP.Framework.CommonObjects.Project
        Dim oData As DataTable
        Dim oDataRows() As DataRow
        Dim myItem As ASObject = Nothing
        Dim oClient As ASObject = Nothing
        Dim aList As ArrayList = Nothing
        Dim lProjectKey As Long = 0
        Dim sProjectKey As String = String.Empty
        Dim sSearchFor As String = String.Empty
        Dim sSearchField As String = String.Empty
        Dim haveError As Boolean = False

        'check for valid querystring id
        Try
            ' HasKeys is true when any named key is present. An unrelated key such as ?foo=1
            ' therefore falls through to the search branch and gets both -9 and -10.
            If request.QueryString.HasKeys Then
                If request.QueryString("id") IsNot Nothing Then
                    If request.QueryString("id").Length > 0 Then
                        ' id carries a project number, not a key. The string overload of
                        ' projectGet resolves the number and writes the numeric key back into
                        ' lProjectKey by reference, so projectDetails can use it.
                        sProjectKey = request.QueryString("id").ToString
                        data = projectGet(sProjectKey, lProjectKey)
                        'get the specific project
                        projectDetails(lProjectKey)
                    Else
                        addError("-1", "projects")
                    End If 'id.length > 0
                Else
                    If request.QueryString("key") IsNot Nothing Then
                        If request.QueryString("key").Length > 0 Then
                            'this is the encrypted id
                            lProjectKey = Decrypt(request.QueryString("key"))
                            ' Passing Nothing makes projectGet create a new result and load the
                            ' project setup. When access is denied it returns Nothing, and the
                            ' check below then skips the optional sections.
                            data = projectGet(lProjectKey, Nothing)
                            If data IsNot Nothing Then
                                projectDetails(lProjectKey)
                            End If
                        Else
                            addError("-2", "projects")
                        End If 'key.length > 0
                    ElseIf request.QueryString("projectkey") IsNot Nothing Then
                        If request.QueryString("projectkey").Length > 0 Then
                            lProjectKey = Decrypt(request.QueryString("projectkey"))
                            ' This value becomes the prefix that projectDetails extends, for
                            ' example getProjectByProjectKey followed by includeTeam.
                            myEvent = "getProjectByProjectKey"
                            data = projectGet(lProjectKey, Nothing)
                            projectDetails(lProjectKey)
                        Else
                            addError("-2", "projects")
                        End If 'key.length > 0
                    Else

                        'come back and get a project from the ProjectNumber
                        ' /projects?searchFor=XXXXXX&searchField=ProjectNumber
                        If Not request.QueryString("searchFor") Is Nothing Then
                            If request.QueryString("searchFor").Length > 0 Then
                                sSearchFor = HttpUtility.UrlDecode(request.QueryString("searchFor"))
                            Else
                                ' haveError accumulates across both parameters. Problems with
                                ' searchFor and with searchField are both reported in one response
                                ' before the search is skipped.
                                haveError = True
                                addError("-3", "projects")
                            End If
                        Else
                            haveError = True
                            addError("-9", "projects")
                        End If

                        If Not request.QueryString("searchField") Is Nothing Then
                            If request.QueryString("searchField").Length > 0 Then
                                sSearchField = request.QueryString("searchField")
                                ' Only these six names get through. The empty Case arms accept the
                                ' value as sent, and anything else sets -30. This list decides
                                ' which names can reach the filter expression built below, where
                                ' sSearchField is used as the column name.
                                Select Case sSearchField.ToLower
                                    Case "projectnumber"
                                    Case "projectname"
                                    Case "clientname"
                                    Case "companyname"
                                    Case "campaignname"
                                    Case "description"
                                    Case Else
                                        haveError = True
                                        addError("-30", "projects")
                                End Select
                            Else
                                haveError = True
                                addError("-3", "projects")
                            End If
                        Else
                            haveError = True
                            addError("-10", "projects")
                        End If 'id.length > 0

                        If haveError = False Then
                            ' Filtering happens in memory: every project returned for this user
                            ' and company is loaded, then narrowed with DataTable.Select.
                            oData = oPrj.getProjectList(userKey, companyKey, 0)
                            If oData IsNot Nothing Then
                                If oData.Rows.Count > 0 Then
                                    aList = New ArrayList
                                    ' Doubling single quotes keeps the search text inside the
                                    ' string literal of the DataTable.Select expression. For
                                    ' example, O'Brien becomes 'O''Brien'. LIKE wildcards such as
                                    ' * or % in the search text are enclosed in brackets, so they
                                    ' match as plain characters.
                                    sSearchFor = sSearchFor.Replace("'", "''").Replace("*", "[*]").Replace("%", "[%]")
                                    ' Example: searchFor=web with searchField=ProjectName gives
                                    ' the criteria (ProjectName like '%web%'), which matches any
                                    ' name containing web anywhere.
                                    Dim sCriteria As String = "(" & sSearchField & " like '%" & sSearchFor & "%')"
                                    ' The empty sort string keeps the table's row order, and only
                                    ' current rows are considered. When no row matches, the loop
                                    ' does not run and an empty project array is still added.
                                    oDataRows = oData.Select(sCriteria, "", DataViewRowState.CurrentRows)
                                    For i = 0 To oDataRows.Length - 1
                                        myItem = New ASObject
                                        oClient = New ASObject
                                        ' Keys leave the API encrypted. OverrideNull puts 0 in
                                        ' place of a null ProjectKey before encryption. Search
                                        ' results carry only key, number, name and description, a
                                        ' smaller shape than the unfiltered list below.
                                        myItem.Add("ProjectKey", Encrypt(u.OverrideNull(oDataRows(i)("ProjectKey"), 0).ToString))
                                        myItem.Add("ProjectNumber", u.OverrideNull(oDataRows(i)("ProjectNumber").ToString.Trim))
                                        myItem.Add("ProjectName", u.OverrideNull(oDataRows(i)("ProjectName").ToString.Trim))
                                        myItem.Add("Description", u.OverrideNull(oDataRows(i)("Description").ToString.Trim))
                                        aList.Add(myItem)
                                    Next
                                    data.Add("project", aList.ToArray)
                                Else
                                    addError("-5", "projects")
                                End If 'oData.Rows.Count > 0
                            Else
                                addError("-6", "projects")
                            End If 'oData IsNot Nothing
                        End If
                    End If
                End If 'id
            Else
                ' Without any query string the whole list for this user and company is returned,
                ' with status, billing, client and type details for each project.
                oData = oPrj.getProjectList(userKey, companyKey, 0)
                If oData IsNot Nothing Then
                    If oData.Rows.Count > 0 Then
                        aList = New ArrayList
                        Dim dr As DataRow
                        For Each dr In oData.Rows
                            myItem = New ASObject
                            oClient = New ASObject
                            myItem.Add("ProjectKey", Encrypt(u.OverrideNull(dr("ProjectKey"), 0).ToString))
                            myItem.Add("ProjectNumber", u.OverrideNull(dr("ProjectNumber").ToString.Trim))
                            myItem.Add("ProjectName", u.OverrideNull(dr("ProjectName").ToString.Trim))
                            myItem.Add("Description", u.OverrideNull(dr("Description").ToString.Trim))
                            myItem.Add("StatusNotes", u.OverrideNull(dr("StatusNotes").ToString.Trim))
                            myItem.Add("ProjectStatusID", u.OverrideNull(dr("ProjectStatusID").ToString.Trim))
                            ' Status and billing status keys are encrypted the same way as the
                            ' project key. The matching ID and name columns are returned as plain
                            ' text.
                            myItem.Add("ProjectStatusKey", Encrypt(u.OverrideNull(dr("ProjectStatusKey").ToString.Trim)))
                            myItem.Add("ProjectStatus", u.OverrideNull(dr("ProjectStatus").ToString.Trim))
                            myItem.Add("ProjectColor", u.OverrideNull(dr("ProjectColor").ToString.Trim))
                            myItem.Add("ProjectBillingStatus", u.OverrideNull(dr("ProjectBillingStatus").ToString.Trim))
                            myItem.Add("ProjectBillingStatusID", u.OverrideNull(dr("ProjectBillingStatusID").ToString.Trim))
                            myItem.Add("ProjectBillingStatusKey", Encrypt(u.OverrideNull(dr("ProjectBillingStatusKey").ToString.Trim)))
                            ' The ClientName output field is read from the CompanyName column, and
                            ' ProjectType comes from ProjectTypeName.
                            myItem.Add("ClientName", u.OverrideNull(dr("CompanyName").ToString.Trim))
                            myItem.Add("ProjectType", u.OverrideNull(dr("ProjectTypeName").ToString.Trim))
                            aList.Add(myItem)
                        Next
                        data.Add("project", aList.ToArray)
                    Else
                        ' -5 is reported when the table exists but has no rows. -6 below is
                        ' reported when the list call returns Nothing.
                        addError("-5", "projects")
                    End If 'oData.Rows.Count > 0
                Else
                    addError("-6", "projects")
                End If 'oData IsNot Nothing
            End If
        Catch ex As Exception
            ' An exception in any branch above becomes one Unknown error entry carrying its
            ' message. Anything already placed in data stays there.
            appendError("Unknown error: " & ex.Message)
        Finally
            'nothing to do
        End Try
    End Sub

    ''' <summary>
    ''' Adds optional sections to data for a project that is already loaded. Each section calls
    ''' projectGet with data by reference, so data is already non-Nothing and only that section is
    ''' appended. Each section also adds a suffix to myEvent. Example:
    ''' includeTeam=true&amp;includeTodos=true appends includeTeam and then includeTodos, in that
    ''' order.
    ''' </summary>
    Private Sub projectDetails(ByVal lProjectKey As Long)
        'handle the options for this GET
        Dim bAll As Boolean = False
        'IF all parameter is true, get everything
        If request.QueryString("all") IsNot Nothing Then
            ' Flags match only the text true, compared without case, so values such as 1 or yes
            ' are ignored. all=true loads nine sections but not split billing.
            If request.QueryString("all").ToLower = "true" Then
                data = projectGet(lProjectKey, data, "team")
                data = projectGet(lProjectKey, data, "diary")
                data = projectGet(lProjectKey, data, "todos")
                data = projectGet(lProjectKey, data, "tasks")
                data = projectGet(lProjectKey, data, "miscCosts")
                data = projectGet(lProjectKey, data, "estimates")
                data = projectGet(lProjectKey, data, "estimatedata")
                data = projectGet(lProjectKey, data, "specsheets")
                data = projectGet(lProjectKey, data, "specsheetdata")
                ' With all, myEvent gets the single suffix all instead of one suffix per section.
                myEvent = myEvent & "all"
                bAll = True
            End If
        End If

        'team info
        If request.QueryString("includeTeam") IsNot Nothing Then
            ' bAll stops a section that was requested both by all and by its own flag from being
            ' loaded a second time. The same guard repeats for every section below except split
            ' billing.
            If Not bAll AndAlso request.QueryString("includeTeam").ToLower = "true" Then
                data = projectGet(lProjectKey, data, "team")
                myEvent = myEvent & "includeTeam"
            End If
        End If

        'diary info
        If request.QueryString("includeDiary") IsNot Nothing Then
            If Not bAll AndAlso request.QueryString("includeDiary").ToLower = "true" Then
                data = projectGet(lProjectKey, data, "diary")
                myEvent = myEvent & "includeDiary"
            End If
        End If

        'to dos
        If request.QueryString("includeTodos") IsNot Nothing Then
            If Not bAll AndAlso request.QueryString("includeTodos").ToLower = "true" Then
                data = projectGet(lProjectKey, data, "todos")
                myEvent = myEvent & "includeTodos"
            End If
        End If

        'tasks
        If request.QueryString("includeTasks") IsNot Nothing Then
            If Not bAll AndAlso request.QueryString("includeTasks").ToLower = "true" Then
                data = projectGet(lProjectKey, data, "tasks")
                myEvent = myEvent & "includeTasks"
            End If
        End If

        'misc costs
        If request.QueryString("includeMiscCosts") IsNot Nothing Then
            If Not bAll AndAlso request.QueryString("includeMiscCosts").ToLower = "true" Then
                data = projectGet(lProjectKey, data, "miscCosts")
                myEvent = myEvent & "includeMiscCosts"
            End If
        End If

        'estimates
        If request.QueryString("includeEstimates") IsNot Nothing Then
            If Not bAll AndAlso request.QueryString("includeEstimates").ToLower = "true" Then
                data = projectGet(lProjectKey, data, "estimates")
                myEvent = myEvent & "includeEstimates"
            End If
        End If

        'estimate data
        If request.QueryString("includeEstimateData") IsNot Nothing Then
            If Not bAll AndAlso request.QueryString("includeEstimateData").ToLower = "true" Then
                data = projectGet(lProjectKey, data, "estimatedata")
                myEvent = myEvent & "includeEstimateData"
            End If
        End If

        'spec sheets
        If request.QueryString("includeSpecSheets") IsNot Nothing Then
            If Not bAll AndAlso request.QueryString("includeSpecSheets").ToLower = "true" Then
                data = projectGet(lProjectKey, data, "specsheets")
                myEvent = myEvent & "includeSpecSheets"
            End If
        End If

        'spec sheets data
        If request.QueryString("includeSpecSheetData") IsNot Nothing Then
            If Not bAll AndAlso request.QueryString("includeSpecSheetData").ToLower = "true" Then
                data = projectGet(lProjectKey, data, "specsheetdata")
                myEvent = myEvent & "includeSpecSheetData"
            End If
        End If

        'split billing
        If request.QueryString("includeSplitBilling") IsNot Nothing Then
            ' Split billing is not part of all, so it has no bAll check and is loaded only by its
            ' own flag.
            If request.QueryString("includeSplitBilling").ToLower = "true" Then
                data = projectGet(lProjectKey, data, "splitbilling")
                myEvent = myEvent & "includeSplitBilling"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Resolves a project number to its key and returns the key through prjKey by reference. On
    ''' success it delegates to the Long overload for the setup data. When no key above 0 is found,
    ''' it appends -972, sets a 404 response and returns an empty ASObject.
    ''' </summary>
    Private Function projectGet(ByVal sProjectNbr As String, ByRef prjKey As Long) As ASObject
        ' for a single project by project number
        Dim lProjectKey As Long
        Dim oData As New ASObject
        Dim oError As New ASObject

        Try
            lProjectKey = f.ValidProjectNumber(companyKey, sProjectNbr, 0, 0)
            prjKey = lProjectKey
            If lProjectKey > 0 Then
                oData = projectGet(lProjectKey)
            Else
                oError.Clear()
                oError.Add("error", responseErrors("-972", "projects"))
                appendError(oError)
                setupResponse(context, StatusCodes.NOT_FOUND)
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message)
        Finally
        End Try
        ' oData starts as a new ASObject, so this overload returns an object rather than Nothing,
        ' even after a failure or an exception.
        Return oData
    End Function

    ''' <summary>
    ''' Checks access to tProject for this key, then builds or extends oData. When oData is Nothing
    ''' it is created and filled with the project setup. options then picks one extra section; it is
    ''' compared in lower case, so miscCosts matches misccosts. Every call repeats the access check.
    ''' A denial adds a 401 error and leaves oData as it was, so a Nothing argument comes back as
    ''' Nothing.
    ''' </summary>
    Private Function projectGet(ByVal lProjectKey As Long, Optional ByRef oData As ASObject = Nothing, Optional ByVal options As String = "") As ASObject
        Dim oPrj As New WJAPP.Framework.CommonObjects.Project
        Dim oProjModule As New WJAPP.Modules.Projects.Setup(True, "")
        Dim projectTeam As New ASObject
        Dim pTeam As ArrayList
        Dim oDashboard As New WJAPP.Modules.Projects.Dashboard(True)
        Dim projDiary As ASObject
        Dim diary As ArrayList
        Dim oSchedule As New WJAPP.Modules.Projects.Schedule(True)
        Dim projSchedule As ASObject
        Dim tasks As ArrayList
        Dim oProduction As New WJAPP.Modules.Projects.Production
        Dim oTodo As New WJAPP.Modules.Project.ToDo(True)
        Dim todoList As ASObject
        Dim todos As ArrayList
        Dim omiscCosts As New WJAPP.Modules.Projects.MiscCosts(True)
        Dim projMiscCosts As ASObject
        Dim miscCosts As ArrayList
        Dim oEstimate As New WJAPP.Modules.Projects.Estimate(True)
        Dim estimates As ASObject
        Dim list As ArrayList
        Dim oRights As New GALTEVIO.Framework.Rights(userKey, True)
        Dim oRoRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

        Try
            If oRights.checkAccess(companyKey, "tProject", lProjectKey) Then
                If oData Is Nothing Then
                    oData = New ASObject
                    'This replaces getProject event
                    ' gets only the setup info for the project
                    oRoRequest.clearParams()
                    oRoRequest.addParam("projectKey", lProjectKey)
                    Dim projectData As New ASObject
                    projectData = oProjModule.loadEditModule(oRoRequest)
                    ' The setup module nests the project under data and project. That object is
                    ' turned into an ArrayList under the project key.
                    oData.Add("project", getArrayListFromASObject(projectData("data")("project")))
                End If

                ' An empty options string matches no Case, so a plain call returns only the setup.
                Select Case options.ToLower
                    Case "all"
                        'get the setup, schedule, estimates and misc costs for a project
                        Dim projectSetup As ASObject = oPrj.load("setup", lProjectKey)
                        oData.Add("setup", oPrj.load("setup", lProjectKey))
                        oData.Add("schedule", oPrj.load("schedule", lProjectKey))
                        oData.Add("estimates", oPrj.load("estimates", lProjectKey))
                        oData.Add("misccosts", oPrj.load("misccost", lProjectKey))

                    Case "team"
                        'this replaces getTeamData event
                        oRoRequest.clearParams()
                        oRoRequest.addParam("projectKey", lProjectKey)
                        projectTeam = oProjModule.getTeamData(oRoRequest)
                        ' The team section is the projectAssignedUsers table from the setup
                        ' module, converted to a list.
                        pTeam = getArrayListFromDataTable(projectTeam("data")("projectAssignedUsers"))
                        oData.Add("team", pTeam)
                    Case "diary"
                        'this replaces getConversations in the Modules.Projects.Deflex
                        oRoRequest.clearParams()
                        oRoRequest.addParam("EntityKey", lProjectKey)
                        oRoRequest.addParam("Entity", "tProject")
                        ' rootOnly defaults to true and maximum to false when they are missing or
                        ' blank. BoolToDB converts each value before it is passed as a parameter.
                        oRoRequest.addParam("rootOnly", u.BoolToDB(u.OverrideBlank(request.QueryString("rootOnly"), True).ToString))
                        oRoRequest.addParam("max", u.BoolToDB(u.OverrideBlank(request.QueryString("maximum"), False).ToString))

                        ' Diary entries come from the dashboard conversations, filtered to this
                        ' project through the Entity and EntityKey parameters.
                        projDiary = oDashboard.getConversations(oRoRequest)
                        diary = getArrayListFromDataTable(projDiary("data")("diary"))
                        oData.Add("diary", diary)
                    Case "todos"
                        'get the project todos
                        oRoRequest.clearParams()
                        oRoRequest.addParam("ProjectKey", lProjectKey)
                        todoList = oTodo.loadToDos(oRoRequest)
                        todos = getArrayListFromDataTable(todoList("data")("activities"))
                        oData.Add("todos", todos)
                    Case "tasks"
                        oRoRequest.clearParams()
                        oRoRequest.addParam("projectKey", lProjectKey)
                        projSchedule = oSchedule.getSchedule(oRoRequest)
                        ' Tasks are taken from the whole schedule result through
                        ' getTasksFromASObject, not from a named table inside it.
                        tasks = oSchedule.getTasksFromASObject(projSchedule)
                        oData.Add("tasks", tasks)
                    Case "misccosts"
                        'get the misc costs for the project
                        oRoRequest.clearParams()
                        oRoRequest.addParam("ProjectKey", lProjectKey)
                        projMiscCosts = omiscCosts.getData(oRoRequest)
                        miscCosts = getArrayListFromDataTable(projMiscCosts("data")("miscCosts"))
                        oData.Add("miscCosts", miscCosts)
                    Case "estimates"
                        oRoRequest.clearParams()
                        oRoRequest.addParam("ProjectKey", lProjectKey)
                        estimates = oEstimate.loadEstimates(oRoRequest)
                        ' loadEstimates reports its own accessDenied flag even after the project
                        ' check has passed. In that case -969 is appended and no estimates key is
                        ' added.
                        If u.OverrideBlank(estimates("accessDenied"), False) Then
                            Dim errorsAD As New ASObject
                            errorsAD.Clear()
                            errorsAD.Add("error", responseErrors("-969", "projects"))
                            appendError(errorsAD)
                        Else
                            list = getArrayListFromDataTable(estimates("data")("list"))
                            oData.Add("estimates", list)
                        End If
                    Case "estimatedata"
                        'get the project estimate data
                        oRoRequest.clearParams()
                        ' Estimate data comes from a reporting view through getEstimateData, not
                        ' through a module call.
                        Dim oTable As DataTable = getEstimateData(lProjectKey)
                        oData.Add("estimateData", getArrayListFromDataTable(oTable))

                    Case "specsheets"
                        Dim projectSpecs As ASObject = oPrj.load("specsheets", lProjectKey)
                        Dim dt As DataTable = projectSpecs("specsheets")
                        Dim aAllSpecs As New List(Of ASObject)

                        ' Each spec sheet row becomes an ASObject and gets its fsid from getFSID.
                        ' When the row's CustomFieldKey is above 0, the custom field definitions
                        ' for its FieldSetKey are loaded and attached as fields. Rows without a
                        ' custom field key carry no fields entry.
                        For Each dr As DataRow In dt.Rows
                            Dim specData As ASObject = u.getASObjectFromDataRow(dr, False)
                            Dim sFSID As String = getFSID(CLng(dr("SpecSheetKey")))
                            specData.Add("fsid", sFSID)
                            If u.OverrideBlank(dr("CustomFieldKey"), 0) > 0 Then
                                Dim oCF As New GALTEVIO.Framework.CFManager
                                Dim oCFData As ASObject = oCF.loadCF(CLng(dr("FieldSetKey")), u.OverrideNull(dr("CustomFieldKey"), 0), False, userKey)
                                specData.Add("fields", oCFData("fields"))
                            End If
                            aAllSpecs.Add(specData)
                        Next
                        oData.Add("specsheets", aAllSpecs)
                    Case "specsheetdata"
                        'get the project spec sheet data
                        oRoRequest.clearParams()
                        Dim oTable As DataTable = getProjectSpectSheetData(lProjectKey)
                        oData.Add("specsheetData", getArrayListFromDataTable(oTable))

                    Case "splitbilling"
                        'get the project split billing
                        Dim oTable As DataTable = getProjectSplitBillingData(lProjectKey)
                        oData.Add("splitbilling", getArrayListFromDataTable(oTable))

                End Select
            Else
                ' A denied project gets this 401 error and none of the sections above.
                appendError("Access to Project denied", "", 401)
            End If
        Catch ex As Exception
            ' On an exception oData is returned as it stands, which may be partly filled or still
            ' Nothing.
            appendError("Unknown error: " & ex.Message)
        End Try
        Return oData
    End Function

    ''' <summary>
    ''' Creates projects from the array in parms, accepting 1 to 100 items. Each item is validated,
    ''' gets the default custom fields, may copy defaults from another project and from a request,
    ''' is mapped to column names, and goes to an EDI import of type Projects. Each item produces
    ''' its own success or error entry, and a failed item does not stop the rest.
    ''' </summary>
    Public Overrides Sub postHandler()
        ' One importer instance is reused for every item in the batch.
        Dim oImport As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Projects, companyKey, userKey)
        Dim oProjModule As New WJAPP.Modules.Projects.Setup()
        Dim aData As New ASObject
        Dim oData As New ASObject
        Dim oRoRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim lCopyFromRequestKey As Long
        Dim oRequest As ASObject

        'check number of items sent
        If parms!array.Length > 100 Then
            oData.Clear()
            oData.Add("error", responseErrors("-900", "projects"))
            appendError(oData)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        End If

        If parms!array.Length = 0 Then
            oData.Clear()
            oData.Add("error", responseErrors("-901", "projects"))
            appendError(oData)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        'process each item in the array
        For Each item In parms!array
            ' aData and oData are shared across iterations and cleared here, so fields from the
            ' previous item do not carry over.
            oData.Clear()
            aData.Clear()
            lCopyFromRequestKey = 0
            ' validateData also rewrites the item in place (dates, scheduling defaults,
            ' opportunity). An item that fails is reported with 400 and skipped.
            If Not validateData(item) Then
                appendError("Invalid startDate or completeDate", "", Nothing, StatusCodes.BAD_REQUEST)
                Continue For
            End If

            Dim cf As New GALTEVIO.Framework.CFManager
            Dim fsKey As Long
            ' Custom fields start from the company's Project field set with record key 0. A copied
            ' project may replace them and a request may fill them below.
            fsKey = cf.getFieldSetKey("Project", companyKey)
            aData("CF") = cf.loadCF(fsKey, 0, False, userKey)

            'handle copyFrom, if blank => Template
            If u.OverrideBlank(item("copyFrom"), 2) = 0 Then  'All
                If u.OverrideBlank(item("copyProjectNumber"), "") <> "" Then
                    Dim lProjectKey As Long
                    Dim oProjectTemplate As New ASObject
                    lProjectKey = f.ValidProjectNumber(companyKey, item("copyProjectNumber"), -1)
                    If lProjectKey > 0 Then
                        oRoRequest.clearParams()
                        oRoRequest.addParam("ProjectKey", lProjectKey)
                        oProjectTemplate = oProjModule.getCopyProjectDefaults(oRoRequest)
                        ' getCopyProjectDefaults nests the project under data and project. An
                        ' empty result is ignored by the check below.
                        oProjectTemplate = oProjectTemplate("data")("project")

                        If oProjectTemplate IsNot Nothing AndAlso oProjectTemplate.Count > 0 Then
                            '----------------------------------
                            'copy the defaults from the project
                            '----------------------------------
                            item("projectType") = u.OverrideBlank(oProjectTemplate("ProjectTypeName"))
                            ' The template description is skipped for items tied to a request or a
                            ' conversion. Otherwise it would fill description first, and the
                            ' request's ProjectDescription, which only fills a blank description,
                            ' could never apply.
                            If u.OverrideBlank(item.Item("requestID"), "") = "" And u.OverrideBlank(item.Item("convertEntityKey"), 0) = 0 Then
                                item("description") = u.OverrideBlank(oProjectTemplate.Item("Description"))
                            End If
                            item("scheduleDirection") = u.OverrideBlank(oProjectTemplate.Item("ScheduleDirection"), 1)
                            item("flightInterval") = u.OverrideBlank(oProjectTemplate.Item("FlightInterval"), 1)
                            ' When ScheduleDirection is 2 and no completeDate was sent,
                            ' completeDate becomes today. Defaults set here come after
                            ' validateData, so they are not moved off weekends.
                            If u.OverrideBlank(item.Item("completeDate")).Length = 0 And u.OverrideBlank(oProjectTemplate.Item("ScheduleDirection"), 1) = 2 Then
                                item("completeDate") = Today
                            End If
                            item("workMon") = u.OverrideBlank(oProjectTemplate.Item("WorkMon"), 1)
                            item("workTue") = u.OverrideBlank(oProjectTemplate.Item("WorkTue"), 1)
                            item("workWed") = u.OverrideBlank(oProjectTemplate.Item("WorkWed"), 1)
                            item("workThur") = u.OverrideBlank(oProjectTemplate.Item("WorkThur"), 1)
                            item("workFri") = u.OverrideBlank(oProjectTemplate.Item("WorkFri"), 1)
                            item("workSat") = u.OverrideBlank(oProjectTemplate.Item("WorkSat"), 0)
                            item("workSun") = u.OverrideBlank(oProjectTemplate.Item("WorkSun"), 0)
                            ' The fallback order is the template value, then the company
                            ' preference DefaultAutoIDTask, then 0. simpleSchedule below follows
                            ' the same order with DefaultSimpleSchedule.
                            item("autoIDTask") = u.OverrideBlank(oProjectTemplate.Item("AutoIDTask"), u.OverrideBlank(f.GetPreference(companyKey, "DefaultAutoIDTask"), 0))
                            item("simpleSchedule") = u.OverrideBlank(oProjectTemplate.Item("SimpleSchedule"), u.OverrideBlank(f.GetPreference(companyKey, "DefaultSimpleSchedule"), 0))
                            ' Whenever a template is found, copyFiles is forced to 1. After a
                            ' successful import, copyProjectFiles receives the copyData that the
                            ' import returned.
                            item("copyFiles") = 1
                            ' The template's custom fields replace the field set loaded above, so
                            ' request values mapped later land on the template's fields.
                            aData.Item("CF") = oProjectTemplate.Item("CF")
                        End If
                    Else
                        ' -971 means the copy source number was not found. -970 below means
                        ' copyFrom was 0 but no copyProjectNumber was sent. The item is still
                        ' processed after either error.
                        addError("-971", "projects")
                    End If
                Else
                    addError("-970", "projects")
                End If
            ElseIf u.OverrideBlank(item("copyFrom"), 2) = 2 Then  'Template
                If u.OverrideBlank(item("copyProjectNumber"), "") <> "" Then
                    Dim lProjectKey As Long
                    Dim oProjectTemplate As New ASObject
                    lProjectKey = f.ValidProjectNumber(companyKey, item("copyProjectNumber"), -1)
                    If lProjectKey > 0 Then
                        oRoRequest.clearParams()
                        oRoRequest.addParam("ProjectKey", lProjectKey)
                        oProjectTemplate = oProjModule.getCopyProjectDefaults(oRoRequest)
                        oProjectTemplate = oProjectTemplate("data")("project")

                        If oProjectTemplate IsNot Nothing AndAlso oProjectTemplate.Count > 0 Then
                            '----------------------------------
                            'copy the defaults from the project
                            '----------------------------------
                            If u.OverrideBlank(item("projectType"), "") = "" And u.OverrideBlank(oProjectTemplate.Item("ProjectTypeName")).Length > 0 Then
                                item("projectType") = u.OverrideBlank(oProjectTemplate.Item("ProjectTypeName"))
                            End If
                            If u.OverrideBlank(item.Item("requestID"), "") = "" And u.OverrideBlank(item.Item("convertEntityKey"), 0) = 0 Then
                                item("description") = u.OverrideBlank(oProjectTemplate.Item("Description"))
                            End If
                            item("scheduleDirection") = u.OverrideBlank(oProjectTemplate.Item("ScheduleDirection"), 1)
                            item("flightInterval") = u.OverrideBlank(oProjectTemplate.Item("FlightInterval"), 1)
                            ' Direction 1 defaults startDate to today and keeps completeDate blank
                            ' when none was sent. Direction 2 without a completeDate defaults
                            ' completeDate to today. Direction 2 with a completeDate leaves both
                            ' dates as sent.
                            If u.OverrideBlank(oProjectTemplate.Item("ScheduleDirection"), 1) = 1 Then
                                item("startDate") = u.OverrideBlank(item.Item("startDate"), Today)
                                item("completeDate") = u.OverrideBlank(item.Item("completeDate"), "")
                            ElseIf u.OverrideBlank(item.Item("completeDate")).Length = 0 And u.OverrideBlank(oProjectTemplate.Item("ScheduleDirection"), 1) = 2 Then
                                item("startDate") = u.OverrideBlank(item.Item("startDate"), "")
                                item("completeDate") = u.OverrideBlank(item.Item("completeDate"), Today)
                            End If
                            item("workMon") = u.OverrideBlank(oProjectTemplate.Item("WorkMon"), 1)
                            item("workTue") = u.OverrideBlank(oProjectTemplate.Item("WorkTue"), 1)
                            item("workWed") = u.OverrideBlank(oProjectTemplate.Item("WorkWed"), 1)
                            item("workThur") = u.OverrideBlank(oProjectTemplate.Item("WorkThur"), 1)
                            item("workFri") = u.OverrideBlank(oProjectTemplate.Item("WorkFri"), 1)
                            item("workSat") = u.OverrideBlank(oProjectTemplate.Item("WorkSat"), 0)
                            item("workSun") = u.OverrideBlank(oProjectTemplate.Item("WorkSun"), 0)
                            item("autoIDTask") = u.OverrideBlank(oProjectTemplate.Item("AutoIDTask"), u.OverrideBlank(f.GetPreference(companyKey, "DefaultAutoIDTask"), 0))
                            item("simpleSchedule") = u.OverrideBlank(oProjectTemplate.Item("SimpleSchedule"), u.OverrideBlank(f.GetPreference(companyKey, "DefaultSimpleSchedule"), 0))
                            item("copyFiles") = 1
                            aData.Item("CF") = oProjectTemplate.Item("CF")
                        End If
                    End If
                End If
            End If
            ' Request defaults are copied only when both requestID and client are present.
            If u.OverrideBlank(item("requestID"), "") <> "" Then
                'request key is named RequestID in the TajectRequest
                If u.OverrideBlank(item("client"), "") <> "" Then
                    'client is entered
                    d.RemoveParameters(False)
                    d.AddParameter("@CompanyKey", companyKey)
                    d.AddParameter("@RequestID", item("requestID"))
                    ' The lookup is scoped by company key. A request that is not found yields an
                    ' ASObject with no entries, so the Count check skips all copying.
                    oRequest = u.getASObjectFromDataRow(d.ExecuteDataRow("sptRequestGetByID"), False)
                    If oRequest.Count > 0 Then
                        ' RequestKey is kept for the custom field copy below. Each following field
                        ' is filled from the request only when the item left it blank.
                        lCopyFromRequestKey = u.OverrideNull(oRequest("RequestKey"), 0)
                        If u.OverrideBlank(item("projectName"), "") = "" Then
                            item("projectName") = oRequest("Subject")
                        End If
                        If u.OverrideBlank(item("clientProjectNumber"), "") = "" Then
                            item("clientProjectNumber") = oRequest("ClientProjectNumber")
                        End If
                        If u.OverrideBlank(item("description"), "") = "" Then
                            item("description") = oRequest("ProjectDescription")
                        End If
                        If u.OverrideBlank(item("completeDate"), "") = "" Then
                            ' The request's DueDate fills a blank completeDate. It is not
                            ' weekend-adjusted, because validateData has already run.
                            item("completeDate") = oRequest("DueDate")
                        End If
                        ' billingContact is overwritten with RequestedBy whenever the request has
                        ' a RequestedByKey, even if the caller sent one.
                        If u.OverrideBlank(oRequest("RequestedByKey"), "") <> "" Then
                            item("billingContact") = oRequest("RequestedBy")
                        End If
                    End If
                    ' Runs only when a request was found and a custom field set is loaded.
                    If lCopyFromRequestKey > 0 And Not aData.Item("CF") Is Nothing Then
                        '---------------------------------------
                        'copy the custom field defaults copyCF
                        '---------------------------------------
                        oRoRequest.clearParams()
                        oRoRequest.addParam("RequestKey", lCopyFromRequestKey)
                        Dim oCopyRequest As ASObject = oProjModule.getRequestCFInfo(oRoRequest)
                        ' The request's custom fields sit under data, projectRequest and CF.
                        aData.Item("CF_Request") = oCopyRequest("data")("projectRequest")("CF")
                        If Not aData.Item("CF_Request") Is Nothing Then
                            Dim lFieldNumber As Long = 0
                            If aData.Item("CF_Request")("fields").Length > 0 IsNot Nothing And aData.Item("CF").Count > 0 Then
                                For j As Integer = 0 To aData.Item("CF_Request")("fields").Length - 1
                                    ' MapTo names the project field definition a request field
                                    ' feeds. Example: MapTo 12 writes the value into values("f12")
                                    ' and into the fields entry whose FieldDefKey is 12. A MapTo
                                    ' of 0 or a null FieldValue is skipped.
                                    lFieldNumber = aData.Item("CF_Request")("fields")(j)("MapTo")

                                    Dim sFieldName As String = "f" & lFieldNumber.ToString
                                    If lFieldNumber > 0 And aData.Item("CF_Request")("fields")(j)("FieldValue") IsNot Nothing Then
                                        If aData.Item("CF")("values") IsNot Nothing Then
                                            aData.Item("CF")("values")(sFieldName) = aData.Item("CF_Request")("fields")(j)("FieldValue")
                                        End If
                                        'now set the value into the CF array
                                        For k As Integer = 0 To aData.Item("CF")("fields").Length - 1
                                            If aData.Item("CF")("fields")(k)("FieldDefKey") = lFieldNumber Then
                                                aData.Item("CF")("fields")(k)("FieldValue") = aData.Item("CF_Request")("fields")(j)("FieldValue")
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        End If
                    End If
                End If
            End If
            ' The caller's fields are added next to the CF data that was assembled above.
            addProjectFields(aData, item)
            ' The import result either contains errors, possibly with accessDenied, or carries
            ' ProjectKey, ProjectNumber and copyData for the new project.
            oData = oImport.ProcessData(aData)
            If oData.Contains("errors") Then
                Dim errorsAD As New ASObject
                ' Access denied gives -508 and a 401 response. Other failures first copy the
                ' item's gridKey into the inherited gridKey, then build a 400 error from the
                ' import result.
                If oData("accessDenied") Then
                    errorsAD.Add("error", responseErrors("-508", "projects"))
                    setupResponse(context, StatusCodes.UNAUTHORIZED)
                Else
                    If u.OverrideBlank(item.Item("gridKey")).Length > 0 Then gridKey = item.Item("gridKey")
                    errorsAD.Add("error", responseErrors(oData, "projects", StatusCodes.BAD_REQUEST))
                End If
                appendError(errorsAD)
            Else
                oRoRequest.clearParams()
                oRoRequest.addParam("copyData", oData("copyData"))
                Try
                    ' File copy failures are only written to the event log and are not returned to
                    ' the caller. The project still counts as created.
                    Dim oCopyResponse As ASObject = oProjModule.copyProjectFiles(oRoRequest)
                    If oCopyResponse.Contains("errors") Then
                        Dim errorMsg As String = oCopyResponse.Item("errors")("message").ToString
                        f.LogEvent(userKey, "DORLEMEX-Private", 0, "error copyProjectFiles errors message: " & errorMsg)
                    End If
                Catch ex As Exception
                    f.LogEvent(userKey, "DORLEMEX-Private", 0, "error with copyProjectFiles: " & ex.Message)
                    f.LogEvent(userKey, "DORLEMEX-Private", 0, "Call Stack: " & ex.StackTrace, 0, ex.StackTrace)
                End Try

                Dim successData As New ASObject
                ' The key is taken from ProjectKey, then projectKey, then 0, and is encrypted
                ' before it is returned.
                successData.Add("projectKey", Encrypt(u.OverrideBlank(oData("ProjectKey"), u.OverrideBlank(oData("projectKey"), 0), "")))
                ' The number falls back from ProjectNumber to projectNumber in the result, then to
                ' the number the item sent.
                successData.Add("projectNumber", u.OverrideBlank(oData("ProjectNumber"), u.OverrideBlank(oData("projectNumber"), (u.OverrideBlank(item.Item("projectNumber"))))))
                ' The success entry echoes the item, including the defaults filled in above.
                successData.Add("data", item)
                successData.Add("status", WJAPP.API.APIBase.StatusCodes.OK)
                appendSuccess(successData)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates or updates projects in batches, with the same size limits as POST. An item with
    ''' projectKey is an update. Without one, a projectNumber lookup decides between update and
    ''' create. Only new projects get the default custom fields and the copy and request defaults.
    ''' The import is run with ProcessData(aData, True).
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim oImport As WJAPP.Framework.EDI
        Dim oProjModule As New WJAPP.Modules.Projects.Setup()
        Dim aData As New ASObject
        Dim oData As New ASObject
        Dim oRoRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim lCopyFromRequestKey As Long
        Dim oRequest As ASObject

        'check number of items sent
        If parms!array.Length > 100 Then
            oData.Clear()
            oData.Add("error", responseErrors("-900", "projects"))
            appendError(oData)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        End If

        If parms!array.Length = 0 Then
            oData.Clear()
            oData.Add("error", responseErrors("-901", "projects"))
            appendError(oData)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        'process each item in the array
        For Each item In parms!array
            oData.Clear()
            aData.Clear()
            lCopyFromRequestKey = 0
            If Not validateData(item) Then
                appendError("Invalid startDate or completeDate", "", Nothing, StatusCodes.BAD_REQUEST)
                Continue For
            End If

            ' isImport is inherited and is read again only while it is false, so once an item sets
            ' it to true it stays true for the rest of the batch. Example: items marked False,
            ' True, False are handled as imports from the second item on.
            Dim isImportString As String = u.OverrideNull(item.Item("isImport"), "False")
            If isImport = False Then
                'do this once in case there is an import in the lot
                isImport = u.convertBoolean(isImportString)
            End If


            If u.OverrideBlank(item.Item("projectKey"), "") = "" Then

                If u.OverrideBlank(item.Item("projectNumber"), "") <> "" Then
                    'check if this projectNumber already exists.
                    '-1 = case insensitive search
                    'notice arg order is different for projects....
                    item.Item("projectKey") = f.ValidProjectNumber(companyKey, item.Item("projectNumber"), -1, 0)
                    If item.Item("projectKey") > 0 Then
                        'if it does exist, set the projectKey to use that rec
                        addField(aData, item, "ProjectKey", "projectKey")
                    Else
                        ' Outside an import, an unknown projectNumber gives -7 and the item is
                        ' skipped. During an import, the item goes on as a new project. An item
                        ' with neither a key nor a number is also treated as new.
                        If Not isImport Then
                            Dim errorData As New ASObject
                            errorData.Clear()
                            errorData.Add("error", responseErrors("-7", "projects"))
                            errorData.Add("data", item)
                            appendError(errorData)
                            Continue For
                        End If
                    End If
                End If
            Else
                ' A projectKey sent by the caller is added with the extra True argument, unlike
                ' the key found by number above.
                addField(aData, item, "ProjectKey", "projectKey", True)
            End If

            ' Imports always use the Projects import type. Otherwise a blank projectKey selects
            ' Projects and any other value selects ProjectUpdate.
            If isImport Then
                oImport = New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Projects, companyKey, userKey)
            Else
                If u.OverrideBlank(item.Item("projectKey"), "") = "" Then
                    oImport = New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Projects, companyKey, userKey)
                Else
                    oImport = New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.ProjectUpdate, companyKey, userKey)
                End If
            End If

            ' A key of 0 is treated as new, the same as a blank key. This covers a number lookup
            ' that stored a key of 0 in projectKey.
            If u.OverrideBlank(item.Item("projectKey"), "") = "" Or u.OverrideBlank(item.Item("projectKey"), "") = "0" Then
                Dim cf As New GALTEVIO.Framework.CFManager
                Dim fsKey As Long
                fsKey = cf.getFieldSetKey("Project", companyKey)
                aData("CF") = cf.loadCF(fsKey, 0, False, userKey)
                'handle copyFrom if blank => All
                If u.OverrideBlank(item.Item("copyFrom"), 0) = 0 Then  'All
                    If u.OverrideBlank(item.Item("copyProjectNumber"), "") <> "" Then
                        Dim lProjectKey As Long
                        Dim oProjectTemplate As New ASObject
                        lProjectKey = f.ValidProjectNumber(companyKey, item.Item("copyProjectNumber"), -1)
                        If lProjectKey > 0 Then
                            oRoRequest.clearParams()
                            oRoRequest.addParam("ProjectKey", lProjectKey)
                            oProjectTemplate = oProjModule.getCopyProjectDefaults(oRoRequest)
                            oProjectTemplate = oProjectTemplate("data")("project")
                            If oProjectTemplate IsNot Nothing AndAlso oProjectTemplate.Count > 0 Then
                                '----------------------------------
                                'copy the defaults from the project
                                '----------------------------------
                                item("projectType") = u.OverrideBlank(oProjectTemplate.Item("ProjectTypeName"))
                                If u.OverrideBlank(item.Item("requestID"), "") = "" And u.OverrideBlank(item.Item("convertEntityKey"), 0) = 0 Then
                                    item("description") = u.OverrideBlank(oProjectTemplate.Item("Description"))
                                End If
                                item("scheduleDirection") = u.OverrideBlank(oProjectTemplate.Item("ScheduleDirection"), 1)
                                item("flightInterval") = u.OverrideBlank(oProjectTemplate.Item("FlightInterval"), 1)
                                If u.OverrideBlank(item.Item("completeDate")).Length = 0 And u.OverrideBlank(oProjectTemplate.Item("ScheduleDirection"), 1) = 2 Then
                                    item("completeDate") = Today
                                End If
                                item("workMon") = u.OverrideBlank(oProjectTemplate.Item("WorkMon"), 1)
                                item("workTue") = u.OverrideBlank(oProjectTemplate.Item("WorkTue"), 1)
                                item("workWed") = u.OverrideBlank(oProjectTemplate.Item("WorkWed"), 1)
                                item("workThur") = u.OverrideBlank(oProjectTemplate.Item("WorkThur"), 1)
                                item("workFri") = u.OverrideBlank(oProjectTemplate.Item("WorkFri"), 1)
                                item("workSat") = u.OverrideBlank(oProjectTemplate.Item("WorkSat"), 0)
                                item("workSun") = u.OverrideBlank(oProjectTemplate.Item("WorkSun"), 0)
                                item("autoIDTask") = u.OverrideBlank(oProjectTemplate.Item("AutoIDTask"), u.OverrideBlank(f.GetPreference(companyKey, "DefaultAutoIDTask"), 0))
                                item("simpleSchedule") = u.OverrideBlank(oProjectTemplate.Item("SimpleSchedule"), u.OverrideBlank(f.GetPreference(companyKey, "DefaultSimpleSchedule"), 0))
                                item("copyFiles") = 1
                                aData.Item("CF") = oProjectTemplate.Item("CF")
                            End If
                        Else
                            addError("-971", "projects")
                        End If
                    End If
                End If
                If u.OverrideBlank(item.Item("requestID"), "") <> "" Then
                    'request key is named RequestID in the TajectRequest
                    If u.OverrideBlank(item("client"), "") <> "" Then
                        'client is entered
                        d.RemoveParameters(False)
                        d.AddParameter("@CompanyKey", companyKey)
                        d.AddParameter("@RequestID", item("requestID"))
                        oRequest = u.getASObjectFromDataRow(d.ExecuteDataRow("sptRequestGetByID"), False)
                        If oRequest.Count > 0 Then
                            lCopyFromRequestKey = u.OverrideNull(oRequest("RequestKey"), 0)
                            If u.OverrideBlank(item("projectName"), "") = "" Then
                                item("projectName") = oRequest("Subject")
                            End If
                            If u.OverrideBlank(item("clientProjectNumber"), "") = "" Then
                                item("clientProjectNumber") = oRequest("ClientProjectNumber")
                            End If
                            If u.OverrideBlank(item("description"), "") = "" Then
                                item("description") = oRequest("ProjectDescription")
                            End If
                            If u.OverrideBlank(item("completeDate"), "") = "" Then
                                item("completeDate") = oRequest("DueDate")
                            End If
                            If u.OverrideBlank(oRequest("RequestedByKey"), "") <> "" Then
                                item("billingContact") = oRequest("RequestedBy")
                            End If
                        End If
                        If lCopyFromRequestKey > 0 And Not aData.Item("CF") Is Nothing Then
                            '---------------------------------------
                            'copy the custom field defaults copyCF
                            '---------------------------------------
                            oRoRequest.clearParams()
                            oRoRequest.addParam("RequestKey", lCopyFromRequestKey)
                            Dim oCopyRequest As ASObject = oProjModule.getRequestCFInfo(oRoRequest)
                            aData.Item("CF_Request") = oCopyRequest("data")("projectRequest")("CF")
                            If Not aData.Item("CF_Request") Is Nothing Then
                                Dim lFieldNumber As Long = 0
                                If aData.Item("CF_Request")("fields").Length > 0 IsNot Nothing And aData.Item("CF").Count > 0 Then
                                    For j As Integer = 0 To aData.Item("CF_Request")("fields").Length - 1
                                        lFieldNumber = aData.Item("CF_Request")("fields")(j)("MapTo")

                                        Dim sFieldName As String = "f" & lFieldNumber.ToString
                                        If lFieldNumber > 0 And aData.Item("CF_Request")("fields")(j)("FieldValue") IsNot Nothing Then
                                            If aData.Item("CF")("values") IsNot Nothing Then
                                                aData.Item("CF")("values")(sFieldName) = aData.Item("CF_Request")("fields")(j)("FieldValue")
                                            End If
                                            'now set the value into the CF array
                                            For k As Integer = 0 To aData.Item("CF")("fields").Length - 1
                                                If aData.Item("CF")("fields")(k)("FieldDefKey") = lFieldNumber Then
                                                    aData.Item("CF")("fields")(k)("FieldValue") = aData.Item("CF_Request")("fields")(j)("FieldValue")
                                                End If
                                            Next
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            addProjectFields(aData, item)
            oData = oImport.ProcessData(aData, True)
            If oData.Contains("errors") Then
                Dim errorsAD As New ASObject
                If oData("accessDenied") Then
                    errorsAD.Add("error", responseErrors("-508", "projects"))
                    setupResponse(context, StatusCodes.UNAUTHORIZED)
                Else
                    If u.OverrideBlank(item.Item("gridKey")).Length > 0 Then gridKey = item.Item("gridKey")
                    ' PUT builds errors with the editproject context. Every failure, including
                    ' access denied, carries the item and a status of 400.
                    errorsAD.Add("error", responseErrors(oData, "editproject", StatusCodes.BAD_REQUEST))
                End If
                errorsAD.Add("data", item)
                errorsAD.Add("status", WJAPP.API.APIBase.StatusCodes.BAD_REQUEST)
                appendError(errorsAD)
            Else
                oRoRequest.clearParams()
                oRoRequest.addParam("copyData", oData("copyData"))
                ' copyProjectFiles is called directly here; its result is not checked and it has
                ' no surrounding Try.
                oProjModule.copyProjectFiles(oRoRequest)
                Dim successData As New ASObject
                successData.Add("projectKey", Encrypt(u.OverrideBlank(oData("ProjectKey"), u.OverrideBlank(oData("projectKey"), 0), "")))
                successData.Add("projectNumber", u.OverrideBlank(oData("ProjectNumber"), u.OverrideBlank(oData("projectNumber"), (u.OverrideBlank(item.Item("projectNumber"))))))
                successData.Add("data", item)
                successData.Add("status", WJAPP.API.APIBase.StatusCodes.OK)
                appendSuccess(successData)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Deletes only when the AllowAPIDeletes application setting converts to true; otherwise
    ''' responseInvalid is sent and nothing is removed. The projectKey must be encrypted. A missing
    ''' or empty projectKey, or no query string at all, adds -504.
    ''' </summary>
    Public Overrides Sub deleteHandler()
        If u.convertBoolean(u.GetAppSetting("AllowAPIDeletes")) = False Then
            responseInvalid()
            Exit Sub
        End If
        Dim oDashBoardModule As New WJAPP.Modules.Projects.Dashboard()
        Dim roRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim oData As New ASObject

        Try
            If request.QueryString.HasKeys Then
                If request.QueryString("projectKey") IsNot Nothing Then
                    If request.QueryString("projectKey").Length > 0 Then
                        roRequest.clearParams()
                        ' The encrypted projectKey is decrypted before it is passed to the
                        ' dashboard module's delete call.
                        roRequest.addParam("projectKey", Decrypt(request.QueryString("projectKey")))
                        oDashBoardModule.delete(roRequest)
                        oData.Add("message", "Insertion Order Deleted.")
                        appendSuccess(oData)
                    Else
                        errors.Add("-504") '=File/Folder Not Found
                    End If
                Else
                    errors.Add("-504") '=File/Folder Not Found
                End If
            Else
                errors.Add("-504") '=File/Folder Not Found
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message)
        Finally
            'nothing toDo
        End Try
    End Sub

    ''' <summary>
    ''' Returns False only when startDate or completeDate is present and fails ValidateDate.
    ''' Otherwise it rewrites the item in place and returns True. Dates are parsed with the caller's
    ''' culture, moved off non-working weekend days, converted to UTC and formatted as ISO dates.
    ''' New items without autoIDTask or simpleSchedule take the company preferences, and an
    ''' opportunity of "0" becomes blank.
    ''' </summary>
    Private Function validateData(ByVal item As ASObject) As Boolean
        ' Both preferences are read and converted to Boolean on every call, whether or not they
        ' are used.
        Dim useAutoIDTask As Boolean = u.OverrideBlank(f.GetPreference(companyKey, "DefaultAutoIDTask"), 0)
        Dim useSimpleSchedule As Boolean = u.OverrideBlank(f.GetPreference(companyKey, "DefaultSimpleSchedule"), 0)

        If item.Item("startDate") IsNot Nothing AndAlso Not u.ValidateDate(item.Item("startDate")) Then
            Return False
        End If
        If item.Item("completeDate") IsNot Nothing AndAlso Not u.ValidateDate(item.Item("completeDate")) Then
            Return False
        End If

        'ok, if I have startDate, check to see if it's a weekend and workSat or workSun are false
        If u.OverrideBlank(item.Item("startDate")).Length > 0 Then
            'have to convert the date string to a DateTime so we can use DayOfWeek
            item.Item("startDate") = u.FormatISODate(ValidateStartCompleteDate(u.ToSystemDate(item.Item("startDate"), "", rights.Culture), item).ToUniversalTime, True)
        End If
        If u.OverrideBlank(item.Item("completeDate")).Length > 0 Then
            ' completeDate gets the same treatment as startDate. Both use the item's own workSat
            ' and workSun values at this point, before any template values are copied in.
            item.Item("completeDate") = u.FormatISODate(ValidateStartCompleteDate(u.ToSystemDate(item.Item("completeDate"), "", rights.Culture), item).ToUniversalTime, True)
        End If

        ' -1 marks an absent value. Defaults apply only to new items (no projectKey), so updates
        ' keep the values already stored.
        If u.OverrideBlank(item.Item("autoIDTask"), -1) = -1 And u.OverrideBlank(item.Item("projectKey"), "") = "" Then
            item.Item("autoIDTask") = useAutoIDTask
        End If
        If u.OverrideBlank(item.Item("simpleSchedule"), -1) = -1 And u.OverrideBlank(item.Item("projectKey"), "") = "" Then
            item.Item("simpleSchedule") = useSimpleSchedule
        End If

        If u.OverrideBlank(item.Item("opportunity"), "") <> "" Then
            'set 0 to "" for opportunity
            If item.Item("opportunity") = "0" Then
                item.Item("opportunity") = ""
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' Moves a weekend date to the following Monday unless the item marks that day as worked.
    ''' Example: a Saturday with workSat 0 moves forward 2 days to Monday, while workSat 1 leaves it
    ''' unchanged. A Sunday with workSun 0 moves forward 1 day. Weekdays and the time of day are not
    ''' changed.
    ''' </summary>
    Private Function ValidateStartCompleteDate(ByVal validDate As DateTime, ByVal item As ASObject) As DateTime
        'ok, if it's a weekend, move forward to Monday
        If validDate.DayOfWeek = DayOfWeek.Saturday And u.OverrideBlank(item.Item("workSat"), 0) = 0 Then
            validDate = validDate.AddDays(2)
        ElseIf validDate.DayOfWeek = DayOfWeek.Sunday And u.OverrideBlank(item.Item("workSun"), 0) = 0 Then
            validDate = validDate.AddDays(1)
        End If
        Return validDate
    End Function

    ''' <summary>
    ''' Maps the item's API field names to the column names the import expects. Some column names
    ''' are filled from two API names, such as ClientKey, DetailedNotes and LeadKey. It also records
    ''' the batch's isImport flag, the caller as OriginatorUserKey, the custom fields and any staff
    ''' rates.
    ''' </summary>
    Private Sub addProjectFields(ByVal projectData As ASObject, ByVal item As ASObject)
        Dim staffRates As New ArrayList
        Dim t As New ASObject
        projectData("isImport") = isImport

        addField(projectData, item, "AccountManager", "accountManager")
        addField(projectData, item, "AnyoneChargeTime", "anyoneChargeTime")
        addField(projectData, item, "AssignBillingContact", "assignBillingContact")
        addField(projectData, item, "AutoIDTask", "autoIDTask")
        addField(projectData, item, "AvalaraTaxCodeKey", "avalaraTaxCode")
        addField(projectData, item, "BillingContact", "billingContact")
        addField(projectData, item, "BillingGroupKey", "billingGroupCode")
        addField(projectData, item, "BillingManagerKey", "billingManager")
        addField(projectData, item, "BillingMethod", "billingMethod")
        addField(projectData, item, "CampaignKey", "campaignID")
        addField(projectData, item, "CampaignSegmentKey", "campaignSegment")
        addField(projectData, item, "ClassKey", "classKey")
        addField(projectData, item, "ClientDivisionKey", "clientDivision")
        addField(projectData, item, "ClientProductKey", "clientProduct")
        addField(projectData, item, "ClientProductKey", "productName") 'same as clientProduct
        addField(projectData, item, "ClientKey", "client")
        addField(projectData, item, "ClientKey", "clientKey", True)
        addField(projectData, item, "ClientNotes", "clientNotes")
        addField(projectData, item, "ClientProjectNumber", "clientProjectNumber")
        addField(projectData, item, "Closed", "closed")
        addField(projectData, item, "CompleteDate", "completeDate")
        addField(projectData, item, "CopyEstimate", "copyEstimate")
        addField(projectData, item, "CopyFiles", "copyFiles")
        addField(projectData, item, "CopyTasksFrom", "copyFrom")
        addField(projectData, item, "CopyProjectNumber", "copyProjectNumber")
        addField(projectData, item, "CurrencyID", "currencyID")
        addField(projectData, item, "Description", "description")
        addField(projectData, item, "DetailedNotes", "detailedNotes")
        addField(projectData, item, "DetailedNotes", "nextSteps") 'same as detailedNotes
        addField(projectData, item, "DetailNotes", "detailNotes")
        addField(projectData, item, "DoNotPostWIP", "doNotPostWIP") 'IsImport only
        addField(projectData, item, "ExpensesNotIncluded", "expensesNotIncluded")
        addField(projectData, item, "FlightEndDate", "flightEndDate")
        addField(projectData, item, "FlightInterval", "flightInterval")
        addField(projectData, item, "FlightStartDate", "flightStartDate")
        addField(projectData, item, "ForecastForceToFF", "forecastAsFixedFee")
        addField(projectData, item, "GetMarkupFrom", "getMarkupFrom")
        addField(projectData, item, "GetRateFrom", "getRateFrom")
        addField(projectData, item, "GLCompanyKey", "glCompanyName")
        addField(projectData, item, "HourlyRate", "hourlyRate")
        addField(projectData, item, "ItemRateSheetKey", "itemRateSheet")
        addField(projectData, item, "KeyPeople1", "keyPeople1")
        addField(projectData, item, "KeyPeople2", "keyPeople2")
        addField(projectData, item, "KeyPeople3", "keyPeople3")
        addField(projectData, item, "KeyPeople4", "keyPeople4")
        addField(projectData, item, "KeyPeople5", "keyPeople5")
        addField(projectData, item, "KeyPeople6", "keyPeople6")
        addField(projectData, item, "LayoutKey", "invoiceLayout")
        addField(projectData, item, "LeadKey", "opportunityID")
        addField(projectData, item, "LeadKey", "lead")
        addField(projectData, item, "ModelYear", "modelYear")
        addField(projectData, item, "NonBillable", "nonBillable")
        addField(projectData, item, "OfficeKey", "office")
        addField(projectData, item, "Opportunity", "opportunity")
        addField(projectData, item, "ProjectBillingStatusKey", "projectBillingStatus")
        addField(projectData, item, "ProjectColor", "projectColor")
        addField(projectData, item, "ProjectName", "projectName")
        addField(projectData, item, "ProjectNumber", "projectNumber")
        addField(projectData, item, "ProjectManager", "projectManager")
        addField(projectData, item, "ProjectStatusKey", "projectStatus")
        addField(projectData, item, "ProjectTypeKey", "projectType")
        addField(projectData, item, "Template", "template")
        addField(projectData, item, "TemplateProjectNumber", "templateProjectNumber")
        addField(projectData, item, "TimeRateSheetKey", "rateSheet")
        ' A single rateSheet value feeds both TimeRateSheetKey and TitleRateSheetKey.
        addField(projectData, item, "TitleRateSheetKey", "rateSheet")
        addField(projectData, item, "RequestKey", "requestID")
        addField(projectData, item, "RetainerKey", "retainerTitle")
        addField(projectData, item, "ScheduleDirection", "scheduleDirection")
        addField(projectData, item, "SimpleSchedule", "simpleSchedule")
        addField(projectData, item, "SplitBilling", "splitBilling")
        ' StartDate is added only when either spelling holds a value, so a blank start date is
        ' never passed to the import.
        If u.OverrideBlank(item.Item("StartDate")).Length > 0 Or u.OverrideBlank(item.Item("startDate")).Length > 0 Then
            addField(projectData, item, "StartDate", "startDate")
        End If
        addField(projectData, item, "StatusNotes", "statusNotes")
        addField(projectData, item, "TeamKey", "team")
        addField(projectData, item, "WorkMon", "workMon")
        addField(projectData, item, "WorkTue", "workTue")
        addField(projectData, item, "WorkWed", "workWed")
        addField(projectData, item, "WorkThur", "workThur")
        addField(projectData, item, "WorkFri", "workFri")
        addField(projectData, item, "WorkSat", "workSat")
        addField(projectData, item, "WorkSun", "workSun")

        'the originator key is always my userKey
        projectData.Add("OriginatorUserKey", userKey)

        'custom fields
        addCustomFields("Project", "CF_General_", projectData, item, "CF")

        ' Each staffRates entry must be an ASObject. UserName is taken from campaignSegmentKey
        ' using the extra True argument, and HourlyRate from rate. The collected entries are added
        ' as an array.
        If item.ContainsKey("staffRates") Then
            If Not IsNothing(item("staffRates")) Then
                For Each staffRate As ASObject In item("staffRates")
                    t = New ASObject
                    addField(t, staffRate, "UserName", "campaignSegmentKey", True)
                    addField(t, staffRate, "HourlyRate", "rate")
                    staffRates.Add(t)
                Next
                projectData.Add("staffRates", staffRates.ToArray)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Returns every column of the estimate reporting view for one project. projectKey is a Long,
    ''' so the text appended to the query holds only digits and an optional minus sign.
    ''' </summary>
    Private Function getEstimateData(projectKey As Long) As DataTable
        Dim sSQL As String = "SELECT * from vReport_Estimate WHERE ProjectKey = " & projectKey.ToString
        Return d.ExecuteDataTable(CommandType.Text, sSQL)
    End Function

    ''' <summary>
    ''' Returns every column of the project spec sheet reporting view for one project, built the
    ''' same way as getEstimateData.
    ''' </summary>
    Private Function getProjectSpectSheetData(projectKey As Long) As DataTable
        Dim sSQL As String = "SELECT * from vReport_Spec_Project WHERE ProjectKey = " & projectKey.ToString
        Return d.ExecuteDataTable(CommandType.Text, sSQL)
    End Function

    Private Function getProjectSplitBillingData(projectKey As Long) As DataTable
        d.RemoveParameters(False)
        d.AddParameter("@ProjectKey", projectKey)
        Return d.ExecuteDataTable("sptProjectSplitBillingGetByProject")
    End Function

End Class

End Namespace
