' Serves a client's requests for one project: its dashboard and tasks, its to-dos, its estimate
' list, and the spec sheets linked to an estimate. Each public method calls initRequest first and
' returns the existing response if that fails. It then checks access on the key read from parms,
' fills data from stored procedures run through d, and returns setResponse(). Setup through
' packageSetup runs only while loaded("loaded") is false.
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Client
Public Class Project
    Inherits RemoteObjectHandler

    ''' <summary>
    ''' Whatever the caller passes, validateClientLogin is sent to the base as True. So the explicit
    ''' False in getSpecSheets still reaches MyBase as True.
    ''' </summary>
    Public Overrides Function initRequest(ByVal request As com.TheSilentGroup.Fluorine.ASObject, Optional ByVal validateTicket As Boolean = True, Optional ByVal validateClientLogin As Boolean = False) As Boolean
        Return MyBase.initRequest(request, validateTicket, True)
    End Function
    Protected Overrides ReadOnly Property actionRightID() As String
        '*******************************************************
        'Override property if the intrinsic actionRightID is not defined in ApplicationRights table.
        Get
            Return ""
        End Get
    End Property

    Public Function loadDashboard(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        ' The "adminUserSettings,client_crview,client_projectdescription" list passed here differs
        ' from the settings list loadToDos passes in a later position.
        If Not loaded("loaded") Then
            packageSetup(data, "", "adminUserSettings,client_crview,client_projectdescription", "", "clientPortal")
            '**********************************************************************************************
            'packageSetup accepts a view path as an intrinsic parameter. When logging in as a client, pass "clientPortal" in as the intrinsic parameter
            WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        ' A blank projectKey falls back to 0L and is refused here, before checkAccess or any
        ' procedure call runs.
        Dim projectKey As Long = u.OverrideBlank(parms("projectKey"), 0L)
        If projectKey = 0 Then Return setResponseAccessDenied()
        If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()

        ' Parameters are removed before each procedure so that none added for an earlier call on d
        ' go with this one.
        d.RemoveParameters()
        d.AddParameter("@ProjectKey", projectKey)
        Dim ds As DataSet = d.ExecuteDataset("sptProjectGetClient")

        ' Rows(0) raises an exception if sptProjectGetClient returns no row in its first table.
        ' Tasks are read from the second table.
        data("project") = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))
        data("tasks") = ds.Tables(1)

        Return setResponse()
    End Function
    Public Function loadToDos(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        ' Unlike loadDashboard, there is no separate zero check, so a blank key reaches
        ' checkAccess as 0.
        If Not checkAccess("tProject", u.OverrideBlank(parms("projectKey"), 0L)) Then Return setResponseAccessDenied()

        If Not loaded("loaded") Then
            packageSetup(data, , , "UseTypeOnToDo,UseStatusOnToDo,DefaultActivityTypeKey,DefaultActivityTypeName", "clientPortal")
            '**********************************************************************************************
            'packageSetup accepts a view path as an intrinsic parameter. When logging in as a client, pass "clientPortal" in as the intrinsic parameter
            WebDAVUtils.initWebdav(companyKey, userKey, data)
        End If

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0L))
        Dim ds As DataSet = d.ExecuteDataset("sptProjectGetClient")
        ' The same project row as in loadDashboard is fetched again so the to-do view has the
        ' project details.
        data("project") = u.getASObjectFromDataRow(ds.Tables(0).Rows(0))

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", u.OverrideBlank(parms("projectKey"), 0L))
        d.AddParameter("@UserKey", userKey)
        ' When openStatus is blank it falls back to 0, and is then passed through DBValue.
        d.AddParameter("@OpenStatus", u.DBValue(u.OverrideBlank(parms("openStatus"), 0L)))
        addTable(d.ExecuteDataTable("sptProjectGetToDos"), "todos")

        Return setResponse()
    End Function

    Public Function loadEstimates(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, , True) Then Return response

        ' This method reads the key as "ProjectKey" with a capital P, while loadDashboard and
        ' loadToDos read "projectKey".
        If Not checkAccess("tProject", u.OverrideBlank(parms("ProjectKey"), 0L)) Then Return setResponseAccessDenied()

        Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0L)

        If Not loaded("loaded") Then
            ' This method uses the "estimateList" view path instead of "clientPortal". userKey is
            ' put into data only on this setup pass.
            packageSetup(data, , "prjeditestimate,adminUserSettings", "EnableInvoiceEstimateLayouts", "estimateList")
            data("userKey") = userKey
        End If

        data("project") = f.GetProjectSummary(projectKey)

        d.RemoveParameters()
        d.AddParameter("@ProjectKey", projectKey)
        d.AddParameter("@UserKey", userKey)
        addTable(d.ExecuteDataTable("sptEstimateGetList"), "list")

        Return setResponse()
    End Function

    Public Function getSpecSheets(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request, , False) Then Return response

        Dim entityKey As Long = u.OverrideBlank(parms("EntityKey"), 0L)
        ' The entity type "tEstimate" is used both for the access check and as @Entity below, so
        ' only that estimate's spec-sheet links are returned.
        If Not checkAccess("tEstimate", entityKey) Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@EntityKey", entityKey)
        d.AddParameter("@Entity", "tEstimate")
        addTable(d.ExecuteDataTable("sptSpecSheetLinkGetList"), "specs")

        Return setResponse()
    End Function

End Class
End Namespace
