' Serves client-portal remote requests whose arguments and results are Fluorine ASObjects. Each
' public function first calls initRequest, which fills the inherited request state: db, data,
' parms, userKey, clientCompanyKey and response. It then clears db parameters, adds its own
' parameters, runs a stored procedure, puts the results into data and returns setResponse. Several
' functions share spClientDashboardLoad and pick its result tables by position, so those positions
' must stay in step with the procedure.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Client
Public Class Client
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    ''' <summary>
    ''' Returns the inherited f, so loadList can reach GetCompanyRow through co.
    ''' </summary>
    Private ReadOnly Property co As GALTEVIO.Framework.Functions
        Get
            Return f
        End Get
    End Property

    ''' <summary>
    ''' Passes True for validateClientLogin whatever the caller gives, so every function here,
    ''' including those passing False, requires a client login.
    ''' </summary>
    Public Overrides Function initRequest(ByVal request As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
        Return MyBase.initRequest(request, validateTicket, True)
    End Function

    Function loadDashboard(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        permissions = Nothing

        ' The right names go in as one comma-separated string, not as an array.
        packageSetup(
            data,
            "",
            "pr_addrequests,pr_viewrequests,client_prview,client_pradd,client_prdelete,client_predit,client_editprojectspecs,client_praddnewspec,client_schedule,client_notes,adminUserSettings,client_prjAccessAny,client_calendar,client_projectdescription,client_editconversations",
            "ClientPortalShowProjectRequests", "clientPortal"
        )

        GALTEVIO.Framework.WebDAVUtils.initWebdav(companyKey, userKey, data)
        ' When settingsOnly is set, the reply holds only the packaged setup and WebDAV data. A
        ' blank value falls back to False, so the dashboard query then runs.
        If OverrideBlank(parms("settingsOnly"), False) Then Return setResponse()

        Dim userRights As New GALTEVIO.Framework.Rights(userKey)
        db.RemoveParameters()
        db.AddParameter("@ClientKey", SqlDbType.Int, clientCompanyKey)
        db.AddParameter("@UserKey", SqlDbType.Int, userKey)
        ' Active is fixed at 1 and ShowAllForClient at 0 here, while getProjects takes both from
        ' the request.
        db.AddParameter("@Active", 1L, 0, 0) 'changed for look back period in parent co
        db.AddParameter("@ShowAllForClient", 0L, 0, 0) 'JOB-19-044
        db.AddParameter("@UserName", SqlDbType.VarChar, userRights.FullName)
        ' Tables are read by index: 0 client row, 1 projects, 2 tasks, 3 deliverables, 4
        ' estimates, 5 requests, 6 quote replies.
        Dim ds As DataSet = db.ExecuteDataset("spClientDashboardLoad")
        ' The client key is left out of data when the first table is empty.
        If (ds.Tables(0).Rows.Count > 0) Then
            data.Add("client", getASObjectFromDataRow(ds.Tables(0).Rows(0)))
        End If

        data.Add("projects", ds.Tables(1))
        data.Add("tasks", ds.Tables(2))

        ' Deliverables become ASObjects so each DueDate can be rewritten in place with that row's
        ' TimeZoneIndex, while the other tables are sent as DataTables.
        Dim a As Array = getArrayFromDataTable(ds.Tables(3))
        For Each uao As ASObject In a
            uao("DueDate") = ToLocalTime(uao("DueDate"), uao("TimeZoneIndex"))
        Next
        data.Add("deliverables", a)
        data.Add("estimates", ds.Tables(4))
        data.Add("requests", ds.Tables(5))
        data.Add("quoteReplys", ds.Tables(6))
        Return setResponse()

    End Function 'loadDashboard

    Public Function loadTasks(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        db.RemoveParameters()
        db.AddParameter("@UserKey", userKey)
        ' predecessorsComplete is passed as given, with no default, while a blank DateOption
        ' becomes 6.
        db.AddParameter("@PredecessorsComplete", parms("predecessorsComplete"))
        db.AddParameter("@DateOption", OverrideBlank(parms("DateOption"), 6)) 'Overdue' Default
        addTable(db.ExecuteDataTable("sptTaskUserGetClientOpenList"), "tasks")
        Return setResponse()
    End Function

    Function loadList(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True, False) Then Return response
        ' Setup is packaged only when loaded("loaded") is false, so repeat loads skip it.
        If Not loaded("loaded") Then packageSetup(data, "", "adminUserSettings", "", "clientRequestList")
        Dim userRights As New GALTEVIO.Framework.Rights(userKey)
        ' This local companyKey hides the inherited one and comes from the user's own record.
        Dim companyKey As Long = userRights.userASObject("CompanyKey")
        ' Example: a parent company with key 42 gives IsParentCompany True and ParentCompanyKey
        ' 42. A child whose row holds ParentCompanyKey 42 gives False and 42. A user with no
        ' company gives False and 0.
        If companyKey > 0 Then
            Dim row As DataRow = co.GetCompanyRow(companyKey)
            If OverrideBlank(row.Item("ParentCompany"), 0) = 1 Then
                data.Add("IsParentCompany", True)
                data.Add("ParentCompanyKey", companyKey)
            Else
                If OverrideBlank(row.Item("ParentCompanyKey"), 0) > 0 Then
                    data.Add("ParentCompanyKey", row.Item("ParentCompanyKey"))
                Else
                    data.Add("ParentCompanyKey", 0)
                End If
                data.Add("IsParentCompany", False)
            End If
        Else
            data.Add("IsParentCompany", False)
            data.Add("ParentCompanyKey", 0)
        End If
        Return setResponse()
    End Function

    ':Request
    Public Function getList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim userRights As New GALTEVIO.Framework.Rights(userKey)
        Dim grdListCols As String = ""
        Dim cm As New GALTEVIO.Framework.CFManager()

        packageSetup(data, "", "adminUserSettings", "", "clientRequestList")


        ' Reads the grid column list that packageSetup just placed under the clientRequestList
        ' session settings.
        grdListCols = data("init")("session")("clientRequestList")("grdListCols")

        ' The connection stays open across the custom-field merge, the query and loadFieldDefs. It
        ' is closed again only after they finish.
        db.AutoCloseConnection = False ' can't close until fields are popul
        'JOB-18-065 : this was clobbering the CF_ columns `grdListCols
        cm.mergeSPCustomFields(db, companyKey, grdListCols, "RequestDef", "tRequest", "", "CompanyKey = " & companyKey)

        ' can't close since we need to read CF_ columns. 
        db.RemoveParameters()
        db.AddParameter("@ClientKey", SqlDbType.Int, clientCompanyKey)
        db.AddParameter("@UserKey", SqlDbType.Int, userKey)
        db.AddParameter("@UserName", SqlDbType.VarChar, userRights.FullName)
        ' A blank Status becomes 1, and a blank selectedClientKey becomes 0.
        db.AddParameter("@Status", OverrideBlank(parms("Status"), 1))
        db.AddParameter("@FilterCompanyKey", OverrideBlank(parms("selectedClientKey"), 0))

        ' dt is an inherited field, and Item overwrites any existing list entry rather than adding
        ' a second one.
        dt = db.ExecuteDataTable("spClientDashboardLoadRequests")
        data.Item("list") = dt

        ' Field definitions are loaded only when at least one grid column name contains CF_.
        If grdListCols.IndexOf("CF_") > -1 Then data.Add("fieldList", cm.loadFieldDefs("RequestDef", companyKey))
        db.AutoCloseConnection = True


        Return setResponse()

    End Function

    ':AutoCreate					: WebDAB_Simple; Result.Data=project table
    Public Shadows Function getProjects(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response


        Dim userRights As New GALTEVIO.Framework.Rights(userKey)
        db.RemoveParameters()
        db.AddParameter("@ClientKey", SqlDbType.Int, clientCompanyKey)
        db.AddParameter("@UserKey", SqlDbType.Int, userKey)
        ' Active comes straight from the request with no default.
        db.AddParameter("@Active", parms("Active"))
        db.AddParameter("@ShowAllForClient", OverrideBlank(parms("showAllForClient"), 0)) 'JOB-19-044
        db.AddParameter("@UserName", SqlDbType.VarChar, userRights.FullName)
        Dim ds As DataSet = db.ExecuteDataset("spClientDashboardLoad")
        ' Only the project and task tables are returned, although the same procedure as the
        ' dashboard runs.
        data.Add("projects", ds.Tables(1))
        data.Add("tasks", ds.Tables(2))

        Return setResponse()

    End Function 'getProjects

    Public Shadows Function getDeliverables(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response


        Dim userRights As New GALTEVIO.Framework.Rights(userKey)
        db.RemoveParameters()
        db.AddParameter("@ClientKey", SqlDbType.Int, clientCompanyKey)
        db.AddParameter("@UserKey", SqlDbType.Int, userKey)
        db.AddParameter("@UserName", SqlDbType.VarChar, userRights.FullName)
        Dim ds As DataSet = db.ExecuteDataset("spClientDashboardLoad")
        ' Unlike loadDashboard, DueDate values here are sent without time-zone conversion.
        data.Add("deliverables", ds.Tables(3))

        Return setResponse()

    End Function 'getDeliverables

    'getRequests
    Public Shadows Function getRequests(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim userRights As New GALTEVIO.Framework.Rights(userKey)
        db.RemoveParameters()
        db.AddParameter("@ClientKey", SqlDbType.Int, clientCompanyKey)
        db.AddParameter("@UserKey", SqlDbType.Int, userKey)
        ' RequestOnly is set and a single DataTable is taken instead of a DataSet.
        db.AddParameter("@RequestOnly", 1L)
        db.AddParameter("@UserName", SqlDbType.VarChar, userRights.FullName)
        Dim requestTable As DataTable = db.ExecuteDataTable("spClientDashboardLoad")

        addTable(requestTable, "table")
        Return setResponse()

    End Function 'getRequests

    'getQuotes
    Public Shadows Function getQuotes(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim userRights As New GALTEVIO.Framework.Rights(userKey)
        db.RemoveParameters()
        db.AddParameter("@UserKey", SqlDbType.Int, userKey)
        ' The approval list is filtered only by user, with no client key.
        Dim quoteTable As DataTable = db.ExecuteDataTable("sptQuoteReplyGetApprovalList")

        addTable(quoteTable, "table")
        Return setResponse()

    End Function 'getQuotes


End Class
End Namespace
