' Backs the deliverables screens of the projects module. Request handlers call initRequest first,
' then check rights or per-record access with getRight and checkAccess, run stored procedures, put
' results into data, and return setResponse. Reads cover the dashboard grid, detail view, defaults
' for new records, custom-field sets, time, tasks and the activity feed. Single-record writes go
' through updateData and updateDeliverable. Bulk grid edits build UPDATE statements whose key
' lists pass through safeKeyList first. Most edits to deliverable rows end with
' deliverableUpdatedRTN, which broadcasts a real-time notice, and task assignments can email the
' task's users through sendNotification; prepImport and validateData serve row-by-row import
' through IValidation.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.EmailV2

Namespace WJAPP.Modules.Projects

    ''' <summary>
    ''' Handlers share request state through companyKey, userKey, parms, data and response. These
    ''' are read only after initRequest has returned True. Each handler fills data, and setResponse
    ''' packages it for the client.
    ''' </summary>
    Public Class Deliverables
        Inherits TransactionEntryBase
        Implements IValidation

        ''' <summary>
        ''' Broadcasts the projects.deliverableUpdated real-time event with the deliverable key and
        ''' the deleted flag. It is Shared so it can be raised with explicit company and user keys
        ''' from outside a request instance. When the deliverable was deleted, it also marks the
        ''' deliverable's notifications with the status "deleted", so pending approval notices for
        ''' the removed record are updated along with the broadcast.
        ''' </summary>
        Public Shared Sub deliverableUpdatedRTN(companyKey As Long, loggedUserKey As Long, reviewDeliverableKey As Long, Optional ByVal isDeleted As Boolean = False)
            Dim u As New Utilities()
            Dim data As New ASObject()
            data("reviewDeliverableKey") = reviewDeliverableKey
            data("isDeleted") = isDeleted
            u.realTimeNotification(companyKey, loggedUserKey, "projects.deliverableUpdated", data)
            If isDeleted Then
                u.notificationApprovalStatusUpdate(companyKey, loggedUserKey, Utilities.NotificationType.deliverable, reviewDeliverableKey, "deleted", True)
            End If
        End Sub

        ''' <summary>
        ''' Instance overload used by every handler in this class. It fills in the current request's
        ''' companyKey and loggedUserKey, so callers pass only the deliverable key and, for deletes,
        ''' True.
        ''' </summary>
        Private Sub deliverableUpdatedRTN(reviewdeliverableKey As Long, Optional ByVal isDeleted As Boolean = False)
            deliverableUpdatedRTN(companyKey, loggedUserKey, reviewdeliverableKey, isDeleted)
        End Sub

        ''' <summary>
        ''' Reduces a client-sent comma list to numbers for the IN (...) clauses of the bulk UPDATE
        ''' statements. Each part is trimmed and kept only if Long.TryParse accepts it, and it is
        ''' written back from the parsed value. For example " 12, x,7 " becomes "12,7". Nothing, or
        ''' a list with no valid number, returns "0", so the generated IN clause always has at least
        ''' one item.
        ''' </summary>
        Private Function safeKeyList(ByVal keys As String) As String
            Dim list As New List(Of String)
            Dim value As Long
            If keys Is Nothing Then Return "0"
            For Each part As String In keys.Split(","c)
                If Long.TryParse(part.Trim(), value) Then list.Add(value.ToString())
            Next
            If list.Count = 0 Then Return "0"
            Return String.Join(",", list)
        End Function

        ''' <summary>
        ''' Loads a project's deliverable list, a small header, and the defaults for a new
        ''' deliverable. A negative ProjectKey stands for a campaign. For -5, access is checked on
        ''' tCampaign 5, and the list and defaults procedures still receive -5. The header's
        ''' ProjectKey is returned as CampaignKey * -1, that is -5 again, so the client keeps one
        ''' signed key space for projects and campaigns.
        ''' </summary>
        Public Overrides Function getData(ByVal request As ASObject) As ASObject
            Dim campaignProject As Boolean
            Dim projectKey As Long

            ' If initRequest fails, the response it already holds is returned without any further
            ' work.
            If Not initRequest(request, True, True) Then Return response
            projectKey = OverrideBlank(parms("ProjectKey"), 0)
            campaignProject = False
            If projectKey < 0 Then
                campaignProject = True
                If Not checkAccess("tCampaign", projectKey * -1) Then Return setResponseAccessDenied()
            Else
                If Not checkAccess("tProject", projectKey) Then Return setResponseAccessDenied()
            End If

            ' The rights and preferences package is added only when the request does not carry the
            ' loaded flag, so repeat calls from an open screen skip it.
            If Not loaded("loaded") Then
                packageSetup(data, , "approveview,approveadd,approvedelete", "UseToDoOnDeliverables,UseStatusOnDeliverables,RequireTaskOnDeliverables")
            End If
            db.RemoveParameters()
            db.AddParameter("@ProjectKey", projectKey)
            db.AddParameter("@UserKey", userKey)
            ' The list procedure receives the signed key unchanged, so campaign lists are selected
            ' by the negative value.
            addTable(db.ExecuteDataTable("sptReviewDeliverableGetList"), "deliverables")
            Dim dr As DataRow
            Dim obj As ASObject = New ASObject()
            If campaignProject Then
                ' Campaign fields are mapped onto the project field names (CampaignID as
                ' ProjectNumber, CompanyName as ClientName), so the client renders one header
                ' shape for both cases.
                dr = pm.GetCampaignRow(projectKey * -1)
                obj("ProjectKey") = dr("CampaignKey") * -1
                obj("ProjectNumber") = dr("CampaignID")
                obj("ProjectName") = dr("CampaignName")
                obj("ClientName") = dr("CompanyName")

                data("project") = obj
            Else
                dr = pm.GetProjectRow(projectKey)

                obj("ProjectKey") = dr("ProjectKey")
                obj("ProjectNumber") = dr("ProjectNumber")
                obj("ProjectName") = dr("ProjectName")
                obj("ClientName") = dr("ClientName")
                data("project") = obj
            End If

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ProjectKey", projectKey)
            ' Task and status keys from the request let the defaults procedure preset them for the
            ' new record. Blank values are sent as 0.
            db.AddParameter("@TaskKey", OverrideBlank(parms("taskKey"), 0))
            db.AddParameter("@StatusKey", OverrideBlank(parms("statusKey"), 0))

            ' The defaults come back as a single object, not a table, and the client reads them
            ' under deliverableDefaults.
            Dim r As ASObject = db.ExecuteASObject("sptReviewDeliverableGetDefaults")
            data("deliverableDefaults") = r

            Return setResponse()
        End Function
        ''' <summary>
        ''' Builds the deliverables board. It needs the approveview right, then loads the status and
        ''' type lists, WebDAV settings, the saved grid column sets, an optional project or campaign
        ''' header with client details, the Deliverable custom-field definitions with a blank value
        ''' set, and the user's time and approval defaults.
        ''' </summary>
        Public Function initDashboard(request As ASObject) As ASObject
            Dim row As DataRow
            If Not initRequest(request, True) Then Return response
            If Not getRight("approveview") Then Return setResponseAccessDenied()
            packageSetup(data, , "approveadd,adminsetup_globaloptionslists,adminUserSettings,prjEditOthersDiary,prjnotesedit,billingusetimesheet,prjTimeCompletedTask,timetotasksnocompletedpreds,timealltasks,prjViewToDos,prjEditToDos,prjEditOtherToDos,prjDeleteToDos,useActivities", "UseTypeOnDeliverables,UseStatusOnDeliverables,NotifyOnTaskChange,BlankOwnerOnTaskChange,RequireCommentsOnTime,ReqServiceOnTime,ShowServicesOnGrid,UseTimeOnDeliverables,UseToDoOnDeliverables,UseStatusOnToDo", "deliverablesBoard")
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            data.Add("deliverablestatus", db.ExecuteDataTable("sptDeliverableStatusGetList"))
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            data.Add("deliverableType", db.ExecuteDataTable("sptDeliverableTypeGetList"))
            WebDAVUtils.initWebdav(companyKey, userKey, data)

            ' Saved column layouts are looked up under the entity name grdDeliverablesCols, with
            ' the company as EntityKey, for this user.
            db.RemoveParameters()
            db.AddParameter("@Entity", "grdDeliverablesCols")
            db.AddParameter("@EntityKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            addTable(db.ExecuteDataTable("sptGridColSetGet"), "colSets")

            ' With a positive projectKey, the header gets the project's number and name plus its
            ' client. A project whose ClientKey is 0 or blank sends ClientKey 0 with empty
            ' ClientID and ClientName instead of looking up a company.
            If OverrideBlank(parms("projectKey"), 0) > 0 Then
                row = pm.GetProjectRow(OverrideBlank(parms("projectKey"), 0))
                If Not IsNothing(row) Then
                    If Not IsNothing(row) Then
                        data("ProjectNumber") = row("ProjectNumber")
                        data("ProjectName") = row("ProjectName")
                        If OverrideBlank(row("ClientKey"), 0) > 0 Then
                            Dim clientRow As DataRow = pm.GetCompanyRow(OverrideBlank(row("ClientKey"), 0))
                            data("ClientKey") = OverrideBlank(row("ClientKey"), 0)
                            data("ClientID") = OverrideBlank(clientRow("CustomerID"))
                            data("ClientName") = OverrideBlank(clientRow("CompanyName"))
                        Else
                            data("ClientKey") = OverrideBlank(row("ClientKey"), 0)
                            data("ClientID") = ""
                            data("ClientName") = ""
                        End If
                    End If
                End If
            End If
            ' With a campaignKey the header is filled from the campaign instead. When both keys
            ' are sent, ClientKey is overwritten by the campaign's client. The label here is
            ' ClientFullName: CustomerID "C01" with name "N" gives "C01-N", and a blank CustomerID
            ' gives just "N" and leaves ClientID unset.
            If OverrideBlank(parms("campaignKey"), 0) > 0 Then
                Dim campaignRow As DataRow = pm.GetCampaignRow(OverrideBlank(parms("campaignKey"), 0))
                If Not IsNothing(campaignRow) Then

                    If Not IsNothing(campaignRow) Then
                        data("CampaignID") = campaignRow("CampaignID")
                        data("CampaignName") = campaignRow("CampaignName")
                        If OverrideBlank(campaignRow("ClientKey"), 0) > 0 Then
                            Dim rowClient As DataRow = pm.GetCompanyRow(OverrideBlank(campaignRow("ClientKey"), 0))
                            data("ClientKey") = OverrideBlank(campaignRow("ClientKey"), 0)
                            If OverrideBlank(rowClient("CustomerID"), "") <> "" Then
                                data("ClientID") = rowClient("CustomerID")
                                data("ClientFullName") = rowClient("CustomerID") & "-" & rowClient("CompanyName")
                            Else
                                data("ClientFullName") = rowClient("CompanyName")
                            End If
                        Else
                            data("ClientKey") = OverrideBlank(campaignRow("ClientKey"), 0)
                            data("ClientID") = ""
                            data("ClientFullName") = ""
                        End If
                    End If
                End If
            End If
            ' Field definitions and the type map describe the Deliverable custom fields. The
            ' options.CF set is loaded for the company's default field set with CustomFieldKey 0,
            ' meaning no stored values, so the board can draw both custom-field columns and an
            ' empty form.
            Dim cf As New CFManager
            data("fieldList") = cf.loadFieldDefs("Deliverable", companyKey)
            data("fieldMap") = cf.loadFieldDefTypeMap("Deliverable", companyKey)
            Dim displayFields As New ArrayList()
            Dim fieldSetKey As Long = cf.getFieldSetKey("Deliverable", companyKey)
            data("defaultDeliverableFieldSetKey") = fieldSetKey
            Dim options As ASObject = New ASObject
            options("CF") = cf.loadCF(fieldSetKey, 0, False, userKey)
            data.Add("options", options)
            ' The current user's row supplies defaults for new time entries. RateLevel falls back
            ' to 1 when blank, and SecurityGroupKey and Administrator fall back to 0 when null.
            Dim dr As DataRow = Me.permissions.user
            data("defaultServiceKey") = dr("ServiceKey")
            data("defaultServiceName") = dr("ServiceDescription")
            data("rateLevel") = OverrideBlank(dr("RateLevel"), 1)
            data("securityGroupKey") = OverrideNull(dr("SecurityGroupKey"), 0)
            data("administrator") = OverrideNull(dr("Administrator"), 0)
            ' These lines index into data("init"), so they must run after the packageSetup call
            ' above has filled that section of data.
            data("init")("session")("RequireUserTimeDetails") = dr("RequireUserTimeDetails")
            ' A user who is their own TimeApprover gets canApprove set in the rights sent to the
            ' client. Otherwise the flag is left as packageSetup set it.
            If OverrideNull(dr("TimeApprover"), 0) = userKey Then
                data("init")("rights")("canApprove") = True
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns only a blank custom-field value set for the company's default Deliverable field
        ''' set, the same shape initDashboard puts under options.CF.
        ''' </summary>
        Public Function getDeliverableCF(request As ASObject) As ASObject
            Dim fieldSetKey As Long
            Dim cf As CFManager
            Dim displayFields As ArrayList
            If Not initRequest(request, True) Then Return response
            cf = New CFManager
            displayFields = New ArrayList()
            fieldSetKey = cf.getFieldSetKey("Deliverable", companyKey)
            Dim options As New ASObject()
            options("CF") = cf.loadCF(fieldSetKey, 0, False, userKey)
            data.Add("options", options)
            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns the dashboard grid rows for the search in parms. When loadReviewDeliverableKey
        ''' is nonzero, only that row is refreshed: the setup package and the task list are skipped,
        ''' and the key is echoed back in the response so the client can match the reply to the row.
        ''' </summary>
        Public Function loadDeliverables(ByVal request As ASObject) As ASObject
            Dim cs As Rights
            Dim search As ASObject
            Dim columns As String
            Dim CF As Boolean
            Dim loadReviewDeliverableKey As Long
            Dim cfmgr As CFManager
            Dim where As String
            Dim projectKey As Integer
            Dim row As DataRow
            Dim dt As DataTable


            If Not initRequest(request, True) Then Return response
            cs = New Rights(userKey)
            search = parms("search")
            columns = parms("columns")
            CF = (columns.IndexOf("CF_") > -1)
            loadReviewDeliverableKey = OverrideBlank(parms("loadReviewDeliverableKey"), 0)
            projectKey = OverrideBlank(search("ProjectKey"), 0)

            ' A project key that finds no project adds error -972, and one the user cannot access
            ' adds -975. In both cases projectKey drops to 0, so the grid query still runs with
            ' ProjectKey 0 instead of the call failing.
            If projectKey > 0 Then
                row = pm.GetProjectRow(projectKey)
                If Not row Is Nothing Then
                    If Not checkAccess("tProject", projectKey) Then
                        appendError(-975)
                        projectKey = 0
                    End If
                Else
                    appendError(-972)
                    projectKey = 0
                End If
            End If
            If loadReviewDeliverableKey = 0 Then
                packageSetup(data, , "adminsetup_globaloptionslists,adminUserSettings", "RequireCampaignProjectClientMatch,UseStatusOnDeliverables", "deliverablesBoard")
            End If
            ' AutoCloseConnection is switched off for the sequence of calls that follows and
            ' switched back on before the response is built.
            db.AutoCloseConnection = False
            cfmgr = New CFManager()

            where = " CompanyKey = " & companyKey
            If projectKey > 0 Then
                where &= " AND ProjectKey = " & projectKey
            Else
                where &= " AND ProjectKey in (Select Distinct ProjectKey from tProject (nolock) Where Active = 1 and CompanyKey = " & companyKey
            End If
            If OverrideBlank(search("CampaignKey"), 0) > 0 Then
                where &= " and ProjectKey in (Select Distinct ProjectKey from tProject (nolock) Where CampaignKey = " & SQLKey(search("CampaignKey")) & " and CompanyKey = " & companyKey
            End If
            If OverrideBlank(search("SearchClientKey"), 0) > 0 Then
                where &= " and ProjectKey in (Select Distinct ProjectKey from tProject (nolock) Where ClientKey = " & SQLKey(search("SearchClientKey")) & " and CompanyKey = " & companyKey
            End If
            cfmgr.mergeSPCustomFields(db, companyKey, columns, "Deliverable", "tReviewDeliverable", "Deliverable", , "Deliverables")

            ' A client filter of -1 is turned into 0 before it is passed as @ClientKey. Other
            ' values pass through DBValue with 0 as the fallback.
            If OverrideBlank(search("SearchClientKey"), 0) = -1 Then
                search("SearchClientKey") = 0
            End If
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ProjectKey", DBValue(projectKey, 0))
            db.AddParameter("@CampaignKey", DBValue(search("CampaignKey"), 0))
            db.AddParameter("@ClientKey", DBValue(search("SearchClientKey"), 0))
            ' The three search switches default to 0 when the client leaves them blank.
            db.AddParameter("@AllActiveProjects", OverrideBlank(search("AllActiveProjects"), 0))
            db.AddParameter("@HideCompletedTasks", OverrideBlank(search("HideCompletedTasks"), 0))
            db.AddParameter("@HideApprovedCompleted", OverrideBlank(search("HideApprovedCompleted"), 0))
            db.AddParameter("@ReviewDeliverableKey", DBValue(loadReviewDeliverableKey, 0))
            dt = db.ExecuteDataTable("sptReviewDeliverableGetDashboard")
            ' Preview URLs are added only when the user's deliverablesDash setting showSampleImage
            ' is 1. The setting is read through the AppSession cast to RemoteObjectHandler after
            ' getSettings has loaded it.
            Dim apprSession As New AppSession(userKey)
            apprSession.getSettings(userKey, "deliverablesDash")


            ' When previews are on, two string columns are added to the result, and each row with
            ' a FileName on a Box WebDAV server gets the same attachment URL in both. Rows without
            ' a file, or on a server that is not Box, keep those columns null.
            If Not dt Is Nothing And OverrideBlank(CType(apprSession, RemoteObjectHandler).data("showSampleImage"), 0) = 1 Then
                dt.Columns.Add("previewAlt", GetType(String))
                dt.Columns.Add("preview", GetType(String))
                Dim curOfficeKey As Integer = 0
                ' isBox starts at -1, which counts as True, so the first qualifying row always
                ' builds a WebDAV client, even when its OfficeKey is 0 and equals curOfficeKey. It
                ' is then set to 0, and later rows build a new client only when OfficeKey changes.
                ' For offices 3, 3, 5, clients are created for the first 3 and for the 5.
                Dim isBox As Integer = -1

                Dim davClient As WebDAV = Nothing
                Dim webdavServer As WebDAVServerOptions
                For Each row In dt.Rows
                    Dim officeKey As Long = OverrideNull(row("OfficeKey"), 0)
                    ' Server options are looked up for every row, because rows from different
                    ' offices can use different servers.
                    webdavServer = pm.GetWebDAVServerOptions(companyKey, officeKey)
                    If webdavServer.isBox And OverrideNull(row("FileName"), "") <> "" Then
                        If (officeKey <> curOfficeKey Or isBox) Then
                            davClient = New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, webdavServer.optionsString)
                            curOfficeKey = officeKey
                        End If
                        Dim url As String = davClient.getAttachmentURL(OverrideNull(row("Path")), OverrideNull(row("FileName")), OverrideNull(row("FileID")))
                        row.BeginEdit()
                        row("previewAlt") = url
                        row("preview") = url
                        row.EndEdit()
                        isBox = 0
                    End If
                Next
            End If
            data.Add("deliverables", dt)
            ' The project's task list, used for task columns, is sent only on a full load with a
            ' project filter. HideCompletedTasks is passed on as NotCompletedOnly.
            If loadReviewDeliverableKey = 0 And projectKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("@ProjectKey", projectKey)
                db.AddParameter("@NotCompletedOnly", OverrideBlank(search("HideCompletedTasks"), 0))
                data.Add("tasks", db.ExecuteDataTable("sptTaskGetTracking"))
            End If
            db.AutoCloseConnection = True
            response("loadReviewDeliverableKey") = loadReviewDeliverableKey
            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the task list for the project in EntityKey after checking access to that
        ''' project.
        ''' </summary>
        Public Function loadTasks(request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            If Not checkAccess("tProject", parms("EntityKey")) Then Return setResponseAccessDenied()
            db.RemoveParameters()
            db.AddParameter("@ProjectKey", SqlDbType.Int, parms("EntityKey"))
            addTable(db.ExecuteDataTable("sptTaskGetList"), "taskList")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Builds the detail view of one deliverable. The record comes from the first result table
        ''' and its attachments from the second. Review rounds with local send dates, default review
        ''' users, the status list, an optional setup package with time defaults, and the record's
        ''' custom fields follow. The visit is then written to app history.
        ''' </summary>
        Public Function getDeliverableDetail(request As ASObject) As ASObject
            Dim cs As Rights
            Dim reviewDeliverableKey As Long
            Dim ds As DataSet
            Dim deliverable As ASObject
            Dim s As AppSession
            Dim cfmgr As CFManager
            Dim ofckey As Long
            Dim projKey As Long
            Dim webdavSrv As WebDAVServerOptions
            Dim davClient As WebDAV


            If Not initRequest(request, True) Then Return response
            If Not checkAccess("tReviewDeliverable", parms("ReviewDeliverableKey")) Then Return setResponseAccessDenied()
            cs = New Rights(userKey)
            reviewDeliverableKey = OverrideBlank(parms("ReviewDeliverableKey"), 0)
            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
            ds = db.ExecuteDataset("sptReviewDeliverableGet")
            ' Reads the first row of the first table, so the procedure must return the record. The
            ' access check above ran on the same key.
            deliverable = getASObjectFromDataRow(ds.Tables(0).Rows(0), False)
            data("deliverable") = deliverable

            s = New AppSession(userKey)
            s.getSettings(userKey, "deliverablesDash")
            ' Uses the same showSampleImage rule as loadDeliverables. Here the server is chosen
            ' once from the deliverable's OfficeKey, so one WebDAV client serves every attachment
            ' row that has a FileName.
            If OverrideBlank(CType(s, RemoteObjectHandler).data("showSampleImage"), 0) = 1 Then
                ofckey = OverrideNull(deliverable("OfficeKey"), 0)
                projKey = OverrideNull(deliverable("ProjectKey"), 0)
                webdavSrv = pm.GetWebDAVServerOptions(companyKey, ofckey)
                If webdavSrv.isBox Then
                    davClient = New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, webdavSrv.optionsString)

                    ds.Tables(1).Columns.Add("previewAlt", GetType(String))
                    ds.Tables(1).Columns.Add("preview", GetType(String))
                    For Each row As DataRow In ds.Tables(1).Rows
                        If OverrideNull(row("FileName"), "") <> "" Then

                            Dim url As String = davClient.getAttachmentURL(OverrideNull(row("Path")), OverrideNull(row("FileName")), OverrideNull(row("FileID")))
                            row.BeginEdit()
                            row("previewAlt") = url
                            row("preview") = url
                            row.EndEdit()
                        End If
                    Next
                End If
            End If
            addTable(ds.Tables(1), "attachments")

            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
            Dim rounds As DataTable = db.ExecuteDataTable("sptReviewRoundGetList")
            ' DateSent values are converted to the user's time zone using the TimeZoneIndex held
            ' by Rights before the rounds table is added.
            TableToLocalTime(rounds, "DateSent", cs.TimeZoneIndex)
            addTable(rounds, "rounds")
            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)

            addTable(db.ExecuteDataTable("sptReviewDeliverableGetDefaultUsers"), "defaultUsers")

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            data.Add("deliverablestatus", db.ExecuteDataTable("sptDeliverableStatusGetList"))
            ' Only a first load gets the setup package, the user's RequireUserTimeDetails
            ' preference, time defaults (RateLevel falls back to 1), and WebDAV settings. Calls
            ' with loaded set skip all of them.
            If Not loaded("loaded") Then
                Dim cols As String = "DefaultIssueTypeKey,DefaultIssueTypeName,DefaultIssueStatusKey,DefaultIssueStatusName,DefaultIssueAssignedUserKey,DefaultIssueAssignedUserName"
                cols &= ",RequireCommentsOnTime,ReqServiceOnTime,ShowServicesOnGrid,UseTimeOnDeliverables"
                cols &= ",UseToDoOnDeliverables,UseStatusOnDeliverables,UseTypeOnDeliverables,UseStatusOnToDo,UseTypeOnToDo,prjviewspecs,RequireTaskOnDeliverables,NotifyOnTaskChange,BlankOwnerOnTaskChange"

                packageSetup(data, , "prjEditToDos,approveview,approveadd,approvedelete,billingusetimesheet,timealltasks,prjTimeCompletedTask,useActivities,prjviewspecs,adminUserSettings", cols, "deliverablesDash")
                data("init")("prefs")("RequireUserTimeDetails") = OverrideNull(permissions.user("RequireUserTimeDetails"), 0)
                Dim timeDefaults As New ASObject()
                timeDefaults("ServiceKey") = permissions.user("DefaultServiceKey")
                timeDefaults("ServiceDescription") = permissions.user("ServiceDescription")
                timeDefaults("ServiceCode") = permissions.user("ServiceCode")
                timeDefaults("RateLevel") = OverrideBlank(permissions.user("RateLevel"), 1)
                data("timeDefaults") = timeDefaults

                WebDAVUtils.initWebdav(companyKey, userKey, data)
            End If
            ' Custom-field resolution follows this order. A record with a CustomFieldKey loads its
            ' stored values. Otherwise a blank set is chosen: the type's field set when the
            ' deliverable has a type and that type has one, else the company's Deliverable set.
            ' For example, type 7 with field set key 0 falls back to the company set.
            cfmgr = New CFManager
            If OverrideNull(deliverable("CustomFieldKey"), 0) > 0 Then
                deliverable("CF") = cfmgr.loadCF(0, OverrideNull(deliverable("CustomFieldKey"), 0), False, userKey)
            Else
                Dim fieldSetKey As Long
                If OverrideNull(deliverable("DeliverableTypeKey"), 0) > 0 Then
                    fieldSetKey = cfmgr.getFieldSetKey("DeliverableType", deliverable("DeliverableTypeKey"))
                    If fieldSetKey = 0 Then
                        fieldSetKey = cfmgr.getFieldSetKey("Deliverable", companyKey)
                    End If
                Else
                    fieldSetKey = cfmgr.getFieldSetKey("Deliverable", companyKey)
                End If
                deliverable("CF") = cfmgr.loadCF(fieldSetKey, 0, False, userKey)
            End If
            ' Records the visit under projects.deliverables.dash2. A blank name is logged as "No
            ' Deliverable Name Entered".
            pm.logAppHistory(companyKey, userKey, "Deliverables", "projects.deliverables.dash2", reviewDeliverableKey, OverrideBlank(deliverable("DeliverableName"), "No Deliverable Name Entered"), "", "i-deliverables")
            Return setResponse()
        End Function
        ''' <summary>
        ''' Finds a deliverable by its DeliverableID within the company and attaches custom fields
        ''' from the company's Deliverable field set, filled from the record's CustomFieldKey (0
        ''' when null).
        ''' </summary>
        Public Function getDeliverableByID(request As ASObject) As ASObject
            Dim deliverableKey As Long
            Dim so As ASObject
            Dim cf As CFManager


            If Not initRequest(request, True) Then Return response
            deliverableKey = OverrideBlank(parms("DeliverableID"), 0)
            db.RemoveParameters()
            db.AddParameter("@DeliverableID", deliverableKey)
            db.AddParameter("@CompanyKey", companyKey)
            so = db.ExecuteASObject("sptReviewDeliverableGetByID")
            cf = New CFManager
            so("CF") = cf.loadCF(cf.getFieldSetKey("Deliverable", companyKey), OverrideNull(so("CustomFieldKey"), 0), False, userKey)
            data("deliverable") = so
            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns the time entries for DeliverableKey. The current user key is passed along with
        ''' it.
        ''' </summary>
        Public Function getTime(request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            db.RemoveParameters()
            db.AddParameter("@DeliverableKey", parms("DeliverableKey"))
            db.AddParameter("@UserKey", userKey)
            addTable(db.ExecuteDataTable("sptTimeGetListForDeliverable"), "time")
            Return setResponse()
        End Function
        ''' <summary>
        ''' A blank or zero status key returns at once without adding a table. This handler returns
        ''' response directly instead of going through setResponse, both on that early exit and at
        ''' the end.
        ''' </summary>
        Public Function getDeliverableStatus(request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            If OverrideBlank(parms("DeliverableStatusKey"), 0) = 0 Then Return response
            db.RemoveParameters()
            db.AddParameter("@DeliverableStatusKey", parms("DeliverableStatusKey"))
            addTable(db.ExecuteDataTable("sptDeliverableStatusGet"), "deliverableStatus")
            Return response
        End Function
        ''' <summary>
        ''' Returns only active deliverable types for the company.
        ''' </summary>
        Public Function loadTypes(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@Active", 1)
            addTable(db.ExecuteDataTable("sptDeliverableTypeGetList"), "types")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the current user's timers. The procedure receives only the user key, so nothing
        ''' in the request narrows the list.
        ''' </summary>
        Public Function loadTimers(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response

            Dim timerSearch As ASObject
            timerSearch = parms
            db.RemoveParameters()
            db.AddParameter("@UserKey", userKey)
            addTable(db.ExecuteDataTable("sptTimerGetList"), "table")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Moves one date of a deliverable, as sent by a calendar drag. item.Field names the date
        ''' column for the procedure, and EventStart is parsed with Date.Parse. Only the date part
        ''' is sent, formatted by ToShortDateString in the current culture's short pattern, so any
        ''' time of day in EventStart is dropped.
        ''' </summary>
        Public Function updateDate(request As ASObject) As ASObject
            Dim item As ASObject
            Dim field As String
            Dim dt As Date

            If Not initRequest(request, True) Then Return response
            item = parms("item")
            field = item("Field")
            If Not checkAccess("tReviewDeliverable", item("DeliverableKey")) Then Return setResponseAccessDenied()
            dt = Date.Parse(item("EventStart"))
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@DeliverableKey", item("DeliverableKey"))
            db.AddParameter("@Field", field)
            db.AddParameter("@Value", dt.ToShortDateString)
            db.ExecNonQuery("sptReviewDeliverableUpdateDate")
            deliverableUpdatedRTN(item("DeliverableKey"))
            Return setResponse()
        End Function
        ''' <summary>
        ''' Stores ImageField on the deliverable after an access check. Unlike the other writes,
        ''' this one raises no real-time notice.
        ''' </summary>
        Public Function saveImage(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            If Not checkAccess("tReviewDeliverable", parms("ReviewDeliverableKey")) Then Return setResponseAccessDenied()
            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", parms("ReviewDeliverableKey"))
            db.AddParameter("@ImageField", DBValue(parms("ImageField")))
            db.ExecNonQuery("sptReviewDeliverableImageSave")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Loads one deliverable for an edit form. The package is always added here, whatever the
        ''' loaded flag says. Custom fields use the company's Deliverable field set with the
        ''' record's CustomFieldKey.
        ''' </summary>
        Public Function loadSingleDeliverable(ByVal request As ASObject) As ASObject
            Dim cfMgr As CFManager
            Dim deliverable As ASObject

            If Not initRequest(request, True, True) Then Return response
            If Not checkAccess("tReviewDeliverable", parms("ReviewDeliverableKey")) Then Return setResponseAccessDenied()
            Dim cols As String = "approveadd,adminsetup_globaloptionslists,adminUserSettings,prjEditOthersDiary,prjnotesedit"
            Dim cfields As String = "UseTypeOnDeliverables,UseStatusOnDeliverables,NotifyOnTaskChange,BlankOwnerOnTaskChange"
            packageSetup(data, , cols, cfields)

            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", parms("ReviewDeliverableKey"))
            deliverable = db.ExecuteASObject("sptReviewDeliverableGet")
            cfMgr = New CFManager
            deliverable("CF") = cfMgr.loadCF(cfMgr.getFieldSetKey("Deliverable", companyKey), OverrideNull(deliverable("CustomFieldKey"), 0), False, userKey)
            data("deliverable") = deliverable
            Return setResponse()
        End Function
        ''' <summary>
        ''' Returns the defaults for a new deliverable, including its custom-field set.
        ''' </summary>
        Public Function loadDeliverableDefault(ByVal request As ASObject) As ASObject
            Dim deliverable As ASObject
            Dim cf As CFManager
            Dim deliverableTypeKey As Long
            Dim projectKey As Long

            If Not initRequest(request, True, True) Then Return response
            ' Access needs the approveadd right. The one exception is a client or vendor login
            ' creating a deliverable for a request, that is, with requestKey above 0.
            If Not getRight("approveadd") And Not (isClientVendorLogin And OverrideBlank(parms("requestKey"), 0) > 0) Then Return setResponseAccessDenied()
            packageSetup(data, , , "UseStatusOnDeliverables,UseTypeOnDeliverables,ReviewStepOptions,RequireTaskOnDeliverables")
            projectKey = OverrideBlank(parms("projectKey"), 0)
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@ProjectKey", projectKey)
            db.AddParameter("@TaskKey", OverrideBlank(parms("taskKey"), 0))
            db.AddParameter("@StatusKey", OverrideBlank(parms("statusKey"), 0))
            deliverable = db.ExecuteASObject("sptReviewDeliverableGetDefaults")
            cf = New CFManager
            deliverableTypeKey = OverrideBlank(parms("deliverableTypeKey"), 0)

            ' The field set comes from the requested type when one is given, with 1 passed as the
            ' third argument. A type without a field set (0) falls back to the company's
            ' Deliverable set. The chosen key stays on the defaults as FieldSetKey so the client
            ' can send it back.
            If deliverableTypeKey > 0 Then
                deliverable("FieldSetKey") = cf.getFieldSetKey("DeliverableType", deliverableTypeKey, 1)
                If OverrideBlank(deliverable("FieldSetKey"), 0) = 0 Then
                    deliverable("FieldSetKey") = cf.getFieldSetKey("Deliverable", companyKey)
                End If
            Else
                deliverable("FieldSetKey") = cf.getFieldSetKey("Deliverable", companyKey)
            End If
            deliverable("CF") = cf.loadCF(OverrideBlank(deliverable("FieldSetKey"), 0), 0, False, userKey)

            data("deliverable") = deliverable
            Return setResponse()
        End Function

        Public Function duplicate(request As ASObject) As ASObject
            Dim toProjectKey As Long


            If Not initRequest(request, True) Then Return response
            If Not checkAccess("tReviewDeliverable", parms("ReviewDeliverableKey")) Then Return setResponseAccessDenied()
            toProjectKey = OverrideBlank(parms("ToProjectKey"), 0)
            If toProjectKey > 0 Then
                If Not checkAccess("tProject", toProjectKey) Then Return setResponseAccessDenied()
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@UserKey", userKey)
                db.AddParameter("@ReviewDeliverableKey", parms("ReviewDeliverableKey"))
                db.AddParameter("@ToProjectKey", toProjectKey)
                db.ExecNonQuery("sptReviewDeliverableCopy")
            Else
                db.RemoveParameters()
                db.AddParameter("@CompanyKey", companyKey)
                db.AddParameter("@UserKey", userKey)
                db.AddParameter("@ReviewDeliverableKey", parms("ReviewDeliverableKey"))
                db.ExecNonQuery("sptReviewDeliverableCopy")
            End If
            ' The copy procedure's return value is handed back as ReviewDeliverableKey.
            data("ReviewDeliverableKey") = db.ReturnValue
            Return setResponse()
        End Function
        ''' <summary>
        ''' Creates or edits deliverables from the edit form. It checks rights and access,
        ''' optionally aligns Completed with the chosen status, picks the owner entity (project,
        ''' campaign or request), and hands each record to updateDeliverable. Any exception in this
        ''' sequence is caught and added as an error message, and the response is still built.
        ''' </summary>
        Public Overrides Function updateData(ByVal request As ASObject) As ASObject
            Dim item As ASObject
            Dim notifyUser As Boolean
            Dim updateStatus As Boolean
            Dim entityProjectKey As Long
            Dim requestKey As Long
            Dim projectRow As DataRow
            Dim deliverbleType As String
            Dim upDeliverableRow As ASObject
            Dim arrDeliverables As String()
            Dim key As Long

            If Not initRequest(request, True) Then Return response

            Try
                item = parms("deliverable")
                notifyUser = OverrideBlank(parms("notifiyUsers"), False)
                updateStatus = OverrideBlank(parms("updateStatus"), False)
                entityProjectKey = OverrideBlank(item("ProjectKey"), 0)
                requestKey = OverrideBlank(item("RequestKey"), 0)
                deliverbleType = "P"
                ' Same rule as loadDeliverableDefault: the approveadd right, or a client or vendor
                ' login working on a request (RequestKey above 0).
                If Not getRight("approveadd") And Not (isClientVendorLogin And requestKey > 0) Then Return setResponseAccessDenied()
                If OverrideBlank(item("ReviewDeliverableKey"), 0) > 0 Then
                    If Not checkAccess("tReviewDeliverable", item("ReviewDeliverableKey")) Then Return setResponseAccessDenied()
                End If
                ' With updateStatus set and a status chosen, Completed is overwritten with the
                ' status's IsCompleted flag (0 when blank), so the completion flag follows the
                ' status.
                If updateStatus Then
                    If OverrideBlank(item("DeliverableStatusKey"), 0) > 0 Then
                        db.RemoveParameters()
                        db.AddParameter("@DeliverableStatusKey", item("DeliverableStatusKey"))
                        upDeliverableRow = db.ExecuteASObject("sptDeliverableStatusGet")
                        item("Completed") = OverrideBlank(upDeliverableRow("IsCompleted"), 0)

                    End If
                End If
                ' The owner type decides the log events later. RequestKey 9 gives type "R" with
                ' the request row. Otherwise ProjectKey 12 gives "P" with the project row, and
                ' ProjectKey -4 gives "C" with campaign 4's row. A ProjectKey of 0 without a
                ' request takes the campaign branch with key 0.
                If requestKey = 0 Then
                    If entityProjectKey > 0 Then
                        If Not checkAccess("tProject", entityProjectKey) Then Return setResponseAccessDenied()
                        projectRow = pm.GetProjectRow(entityProjectKey)
                    Else
                        If Not checkAccess("tCampaign", entityProjectKey * -1) Then Return setResponseAccessDenied()
                        deliverbleType = "C"
                        projectRow = pm.GetCampaignRow(entityProjectKey * -1)
                    End If
                Else
                    deliverbleType = "R"
                    db.RemoveParameters()
                    db.AddParameter("@RequestKey", requestKey)
                    projectRow = db.ExecuteDataRow("sptRequestGet")

                End If
                ' A new record (ReviewDeliverableKey 0) accepts several names separated by line
                ' feeds and creates one deliverable per line with the same other fields, so "A" &
                ' vbLf & "B" creates two. data.key is set only when exactly one line was given. An
                ' edit updates one record and always returns its key.
                If OverrideBlank(item("ReviewDeliverableKey"), 0) = 0 Then
                    arrDeliverables = OverrideBlank(item("DeliverableName")).Split(vbLf)
                    For Each str As String In arrDeliverables
                        item("DeliverableName") = str
                        key = Me.updateDeliverable(item, deliverbleType, projectRow, entityProjectKey, notifyUser)
                    Next
                    If arrDeliverables.Length = 1 Then
                        data("key") = key
                    End If
                Else
                    data("key") = Me.updateDeliverable(item, deliverbleType, projectRow, entityProjectKey, notifyUser)
                End If
            Catch ex As Exception
                appendError(ex.Message)
            End Try
            Return setResponse()
        End Function
        ''' <summary>
        ''' Entry point for external callers. It runs updateData on the same request and, when
        ''' data.key is present, also copies it to a top-level DeliverableKey.
        ''' </summary>
        Public Function updateEDI(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            response = Me.updateData(request)
            ' The length test is on the key's text form, so any returned key, including -1 from
            ' failed custom-field validation, is copied.
            If OverrideNull(response("data")("key"), String.Empty).Length > 0 Then ' key of the item
                response.Add("DeliverableKey", response("data")("key"))
            End If
            Return response
        End Function
        ''' <summary>
        ''' Writes one deliverable and its side effects in a fixed order. First the custom fields
        ''' are validated, returning -1 with errors before anything is written. Then the update
        ''' procedure runs, and its return value is the record key. Custom fields are saved against
        ''' that key, then the added or updated event is logged, then any approval event. Finally
        ''' the task's users are emailed and the real-time notice is raised. It returns the key.
        ''' </summary>
        Private Function updateDeliverable(item As ASObject, deliverbleType As String, projectRow As DataRow, projectKey As Long, sendNotificaton As Boolean) As Long
            Dim cm As New CFManager()
            Dim key As Long
            If item("CF") IsNot Nothing Then
                If cm.validate(item("CF")) = False Then
                    response("apiErrors") = cm.errors
                    response("errors") = cm.errors.ToArray()
                    Return -1
                End If
            End If
            db.RemoveParameters()
            ' ReviewDeliverableKey 0 is the new-record case, the same test updateData and the
            ' logging below use to tell a create from an edit.
            db.AddParameter("@ReviewDeliverableKey", OverrideBlank(item("ReviewDeliverableKey"), 0))
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@ProjectKey", DBValue(projectKey, 0))
            db.AddParameter("@OwnerUserKey", DBValue(item("OwnerUserKey"), 0))
            db.AddParameter("@DeliverableName", DBValue(item("DeliverableName")))
            db.AddParameter("@Description", DBValue(item("Description")))
            db.AddParameter("@DueDate", DBValue(item("DueDate")))
            db.AddParameter("@Approved", OverrideBlank(item("Approved"), 0))
            db.AddParameter("@ApprovedDate", DBValue(item("ApprovedDate")))
            db.AddParameter("@DeliverableStatusKey", OverrideBlank(item("DeliverableStatusKey"), 0))
            db.AddParameter("@DeliverableTypeKey", OverrideBlank(item("DeliverableTypeKey"), 0))
            db.AddParameter("@TaskKey", DBValue(item("TaskKey"), 0))
            db.AddParameter("@RequestKey", DBValue(item("RequestKey"), 0))
            db.AddParameter("@Completed", OverrideBlank(item("Completed"), 0))
            db.ExecNonQuery("sptReviewDeliverableUpdate")
            key = db.ReturnValue
            ' Custom fields are saved only after the update, because they need the record key. The
            ' entity is DeliverableType when the deliverable has a type, otherwise Deliverable.
            If item("CF") IsNot Nothing Then
                If OverrideBlank(item("DeliverableTypeKey"), 0) > 0 Then
                    cm.save(item("CF"), "DeliverableType", key, userKey)
                Else
                    cm.save(item("CF"), "Deliverable", key, userKey)
                End If
            End If
            ' Log wording follows the owner type and whether the record is new. Campaign events
            ' pass project 0 and the positive campaign key as the last argument, request events
            ' use RequestID, and project events use ProjectNumber.
            If OverrideBlank(item("ReviewDeliverableKey"), 0) = 0 Then
                If deliverbleType = "C" Then
                    pm.LogEvent(companyKey, userKey, "Deliverable", key, "Campaign Deliverable Added", 0, "Deliverable " & item("DeliverableName") & " was added to the campaign", OverrideBlank(projectRow("CampaignID")), , projectKey * -1)
                ElseIf deliverbleType = "R" Then
                    pm.LogEvent(companyKey, userKey, "Deliverable", key, "Project Request Deliverable Added", 0, "Deliverable " & item("DeliverableName") & " was updated", OverrideBlank(projectRow("RequestID")))
                Else
                    pm.LogEvent(companyKey, userKey, "Deliverable", key, "Project Deliverable Added", projectKey, "Deliverable " & item("DeliverableName") & " was added to the project", OverrideBlank(projectRow("ProjectNumber"), ""))
                End If
            Else
                If deliverbleType = "C" Then
                    pm.LogEvent(companyKey, userKey, "Deliverable", key, "Campaign Deliverable Updated", 0, "Deliverable " & item("DeliverableName") & " was updated", OverrideBlank(projectRow("CampaignID")), , projectKey * -1)
                ElseIf deliverbleType = "R" Then
                    pm.LogEvent(companyKey, userKey, "Deliverable", key, "Project Request Deliverable Updated", 0, "Deliverable " & item("DeliverableName") & " was updated", OverrideBlank(projectRow("RequestID")))
                Else
                    pm.LogEvent(companyKey, userKey, "Deliverable", key, "Project Deliverable Updated", projectKey, "Deliverable " & item("DeliverableName") & " was updated", OverrideBlank(projectRow("ProjectNumber"), ""))
                End If
            End If
            ' When the client marks an approval change, Approved 1 logs "Deliverable Approved" and
            ' anything else logs "Deliverable UnApproved". Both read ProjectNumber from
            ' projectRow.
            If item("ApproveFlag") Then
                If OverrideBlank(item("Approved"), 0) = 1 Then
                    pm.LogEvent(companyKey, userKey, "Deliverable", key, "Deliverable Approved", projectKey, "Deliverable " & item("DeliverableName") & " - " & OverrideBlank(projectRow("ProjectNumber") & " was approved", ""))
                Else
                    pm.LogEvent(companyKey, userKey, "Deliverable", key, "Deliverable UnApproved", projectKey, "Deliverable " & item("DeliverableName") & " - " & OverrideBlank(projectRow("ProjectNumber") & " was unapproved", ""))
                End If
            End If

            ' Task users are emailed only when the caller asked for notices and a task is set.
            If sendNotificaton And OverrideBlank(item("TaskKey"), 0) > 0 Then
                Me.sendNotification(item("TaskKey"), key, OverrideBlank(item("DeliverableName")))
            End If

            If Not item Is Nothing Then
                deliverableUpdatedRTN(key)
            End If
            Return key
        End Function
        Public Function getFeed(request As ASObject) As ASObject
            Dim deliverableKey As Long
            Dim arrFeed As Array
            Dim timeZoneIndex As Long

            If Not initRequest(request, True) Then Return response

            deliverableKey = OverrideBlank(parms("key"), 0)
            db.RemoveParameters()
            db.AddParameter("@Entity", "Deliverable")
            db.AddParameter("@EntityKey", deliverableKey)
            db.AddParameter("@All", DBValue(parms("fullFeed"), 0))
            dt = db.ExecuteDataTable("sptActionLogGetDailyFeedForEntity")
            ActivityToConversation(dt)
            arrFeed = getArrayFromDataTable(dt)
            timeZoneIndex = Me.timeZoneIndex
            For Each obj As ASObject In arrFeed
                ObjectToLocalTime(obj, "ActionDate", timeZoneIndex)
            Next

            data("feed") = arrFeed
            Return setResponse()
        End Function
        ''' <summary>
        ''' Saves one row edited inline in the grid. It compares the stored record with the edit to
        ''' detect status and approval changes, writes the standard columns, optionally updates
        ''' custom-field columns, and returns flags the grid uses to refresh the row.
        ''' </summary>
        Public Function updateFromGrid(request As ASObject) As ASObject
            Dim item As ASObject
            Dim columns As String
            Dim notifyKey As Boolean
            Dim isCF As Boolean
            Dim isApprovedChange As Boolean
            Dim row As ASObject
            Dim entityProjectKey As Long
            Dim deliverableUpdated As Boolean
            Dim deliverableCompleted As Short


            If Not initRequest(request, True) Then Return response

            item = parms("item")
            columns = parms("columns")
            notifyKey = OverrideBlank(parms("sendNotify"), False)
            isCF = False
            isApprovedChange = False
            If columns.IndexOf("CF_") > -1 Then
                isCF = True
            End If
            ' Project access is checked only for positive project keys. Campaign rows carry
            ' negative keys and skip this check.
            entityProjectKey = OverrideBlank(item("ProjectKey"), 0)
            If entityProjectKey > 0 Then
                If Not checkAccess("tProject", item("ProjectKey")) Then Return setResponseAccessDenied()
            End If
            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", OverrideBlank(item("ReviewDeliverableKey"), 0))
            ' The stored record is read before the update, so its status and approval can be
            ' compared with the incoming values.
            row = db.ExecuteASObject("sptReviewDeliverableGet")
            deliverableUpdated = False
            deliverableCompleted = 0
            ' A status change forces Completed to the new status's IsCompleted. For example,
            ' stored status 2 changed to status 5, whose IsCompleted is 1, sets Completed 1 and
            ' returns updateCompleted True and isCompleted 1.
            If OverrideBlank(row("DeliverableStatusKey"), 0) <> OverrideBlank(item("DeliverableStatusKey"), 0) Then
                deliverableUpdated = True
                db.RemoveParameters()
                db.AddParameter("@DeliverableStatusKey", item("DeliverableStatusKey"))
                Dim deliverableRow As ASObject = db.ExecuteASObject("sptDeliverableStatusGet")
                deliverableCompleted = OverrideBlank(deliverableRow("IsCompleted"), 0)
                item("Completed") = deliverableCompleted
            End If
            ' The flag records only that Approved differs from the stored value. The log entry
            ' below uses the name and project number from the stored row.
            If OverrideBlank(row("Approved"), 0) <> OverrideBlank(item("Approved"), 0) Then isApprovedChange = True

            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", OverrideBlank(item("ReviewDeliverableKey"), 0))
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@ProjectKey", item("ProjectKey"))
            db.AddParameter("@OwnerUserKey", DBValue(item("OwnerUserKey"), 0))
            db.AddParameter("@DeliverableName", DBValue(item("DeliverableName")))
            db.AddParameter("@Description", DBValue(item("Description")))
            db.AddParameter("@DueDate", DBValue(item("DueDate")))
            db.AddParameter("@Approved", OverrideBlank(item("Approved"), 0))
            db.AddParameter("@ApprovedDate", DBValue(item("ApprovedDate")))
            db.AddParameter("@DeliverableStatusKey", OverrideBlank(item("DeliverableStatusKey"), 0))
            db.AddParameter("@TaskKey", DBValue(item("TaskKey"), 0))
            db.AddParameter("@Completed", OverrideBlank(item("Completed"), 0))

            db.ExecNonQuery("sptReviewDeliverableUpdate")
            ' When the row has a task, that task's data is returned so the grid can refresh its
            ' task columns.
            If OverrideBlank(item("TaskKey"), 0) > 0 Then
                Dim tk As ASObject = getASObjectFromDataRow(pm.GetTaskRow(OverrideBlank(item("TaskKey"), 0)))
                data("taskData") = tk
            End If

            If isApprovedChange Then
                pm.LogEvent(companyKey, userKey, "Deliverable", OverrideBlank(item("ReviewDeliverableKey"), 0), "Deliverable UnApproved", OverrideBlank(row("ProjectKey"), 0), "Deliverable " & row("DeliverableName") & " - " & OverrideBlank(row("ProjectNumber") & " was unapproved", ""))
            End If
            ' Runs only when a CF_ column was edited. The row's FieldSetKey is used, or the
            ' company's Deliverable set when it is 0. The stored values are loaded, then
            ' updateMergedCustomFields applies the grid's columns, and its result is returned as
            ' CustomFieldKey.
            If isCF Then
                Dim cm As New CFManager
                Dim fieldSetKey As Long
                fieldSetKey = OverrideNull(item("FieldSetKey"), 0)
                If fieldSetKey = 0 Then
                    fieldSetKey = cm.getFieldSetKey("Deliverable", companyKey)
                End If
                Dim CustomFieldKey As ASObject = cm.loadCF(fieldSetKey, OverrideNull(item("CustomFieldKey"), 0), False, userKey)
                data("CustomFieldKey") = cm.updateMergedCustomFields(CustomFieldKey, "Deliverable", item, userKey, columns, "Deliverables")
            End If
            ' Task users are emailed only when the client asked (sendNotify) and the row has a
            ' task.
            If notifyKey And OverrideBlank(item("TaskKey"), 0) > 0 Then
                sendNotification(item("TaskKey"), item("ReviewDeliverableKey"), OverrideBlank(item("DeliverableName")))
            End If

            If Not item Is Nothing Then
                deliverableUpdatedRTN(OverrideBlank(item("ReviewDeliverableKey"), 0))
            End If
            ' updateCompleted is True only when the status changed. isCompleted is that status's
            ' flag, otherwise 0.
            data("updateCompleted") = deliverableUpdated
            data("isCompleted") = deliverableCompleted
            data("isApproved") = OverrideBlank(item("Approved"), 0)
            Return setResponse()
        End Function
        ''' <summary>
        ''' Applies one bulk edit from the grid to many rows in up to four passes. Standard columns
        ''' are written for selectedKeys, the task for validTaskChangeKeys, unapproval for
        ''' validUpdateApprovedKeys, and per-row custom fields from updateCFRows. Each pass touches
        ''' only its own list, and the result flags tell the client which passes ran.
        ''' </summary>
        Public Function updateFromGridMultiple(ByVal request As ASObject) As ASObject
            Dim item As ASObject
            Dim columns As String
            Dim notifyKeys As Boolean
            Dim selectedKeys As String
            Dim options As ASObject
            Dim taskValidKeys As String
            Dim updateStandardValidKeys As String
            Dim isCF As Boolean
            Dim updateCFParsedData As Array
            Dim updateCFData As ArrayList
            Dim updatedStandards As Boolean
            Dim updatedTasks As Boolean
            Dim deliverableApproved As Boolean
            Dim deliverableUpdated As Boolean
            Dim updatedCFs As Boolean
            Dim deliverableCompleted As Short
            Dim notificationSent As Boolean


            If Not initRequest(request, True) Then Return response
            item = Nothing
            columns = parms("columns")
            notifyKeys = OverrideBlank(parms("sendNotify"), False)
            selectedKeys = parms("selectedKeys")
            options = parms("options")
            taskValidKeys = parms("validTaskChangeKeys")
            updateStandardValidKeys = parms("validUpdateApprovedKeys")
            Dim sql As String = ""
            isCF = False
            updateCFParsedData = parms("updateCFRows")
            updateCFData = New ArrayList
            updatedStandards = False
            updatedTasks = False
            deliverableApproved = False
            updatedCFs = False
            deliverableUpdated = False
            deliverableCompleted = 0
            If options("HasCF") Then
                isCF = True
            End If


            ' Each change flag appends one assignment to the SET list. The length check before
            ' each one puts commas only between items, so name plus due date gives
            ' "DeliverableName = ..., DueDate = ...".
            If options("changeName") Then
                If sql.Length > 0 Then sql &= ", "
                sql &= "DeliverableName = " & SQLValue(options("DeliverableName"))
            End If

            If options("changeDescription") Then
                If sql.Length > 0 Then sql &= ", "
                sql &= "Description = " & SQLValue(options("Description"))
            End If
            ' The new status's IsCompleted decides Completed. Without changeCompleted, Completed
            ' follows the status directly. With changeCompleted and a different requested value,
            ' options.Completed is replaced by the status's value before the block below writes
            ' it. For example, a status with IsCompleted 1 and a requested Completed 0 gives
            ' "Completed = 1".
            If options("changeStatus") Then
                If sql.Length > 0 Then sql &= ", "
                sql &= "DeliverableStatusKey = " & SQLValue(options("DeliverableStatusKey"))

                db.RemoveParameters()
                db.AddParameter("@DeliverableStatusKey", options("DeliverableStatusKey"))
                Dim deliverableRow As ASObject = db.ExecuteASObject("sptDeliverableStatusGet")
                deliverableCompleted = OverrideBlank(deliverableRow("IsCompleted"), 0)
                If OverrideBlank(options("changeCompleted"), 0) = 0 Then
                    deliverableUpdated = True
                    If sql.Length > 0 Then sql &= ", "
                    If deliverableCompleted = 1 Then
                        sql &= "Completed = " & "1"
                    Else
                        sql &= "Completed = " & "0"
                    End If
                Else
                    If OverrideBlank(options("Completed"), 0) <> deliverableCompleted Then
                        deliverableUpdated = True
                        options("Completed") = deliverableCompleted
                    End If
                End If
            End If
            If options("changeDueDate") Then
                If sql.Length > 0 Then sql &= ", "
                sql &= "DueDate = " & SQLValue(options("DueDate"))
            End If
            If options("changeOwner") Then
                If sql.Length > 0 Then sql &= ", "
                sql &= "OwnerKey = " & SQLValue(options("OwnerKey"))
            End If
            ' Writes the explicit completion value, which the status branch above may have already
            ' adjusted. When the status branch wrote Completed itself, changeCompleted was off, so
            ' the column never appears twice.
            If options("changeCompleted") Then
                If sql.Length > 0 Then sql &= ", "
                If OverrideBlank(options("Completed"), 0) = 1 Then
                    sql &= "Completed = " & "1"
                Else
                    sql &= "Completed = " & "0"
                End If
            End If

            notificationSent = False
            ' A single UPDATE covers all selected keys, then a real-time notice is sent per key.
            ' notificationSent stops the custom-field pass below from notifying the same rows
            ' again.
            If sql.Length > 0 Then
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, "Update tReviewDeliverable Set " & sql & " Where ReviewDeliverableKey in (" & safeKeyList(selectedKeys) & ")")
                updatedStandards = True
                For Each rowKey As String In selectedKeys.Split(",")
                    Me.deliverableUpdatedRTN(OverrideBlank(rowKey, 0))
                    notificationSent = True
                Next
            End If
            sql = ""

            ' The task is written in its own pass because it applies to validTaskChangeKeys, not
            ' selectedKeys. The new task's data is returned for the grid.
            If options("changeTask") Then
                If sql.Length > 0 Then sql &= ", "
                sql &= "TaskKey = " & SQLValue(options("TaskKey"))
                Dim tk As ASObject = getASObjectFromDataRow(pm.GetTaskRow(OverrideBlank(options("TaskKey"), 0)))
                data("taskData") = tk
            End If
            If sql.Length > 0 Then
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, "Update tReviewDeliverable Set " & sql & " Where ReviewDeliverableKey in (" & safeKeyList(taskValidKeys) & ")")
                updatedTasks = True
                ' For a real task with sendNotify on, each affected deliverable is read back so
                ' the email can carry its name.
                If notifyKeys And OverrideBlank(options("TaskKey"), 0) > 0 Then
                    For Each row As String In OverrideBlank(taskValidKeys, String.Empty).Split(",")
                        db.RemoveParameters()
                        db.AddParameter("@ReviewDeliverableKey", row)
                        Dim deliverableRow As ASObject = db.ExecuteASObject("sptReviewDeliverableGet")
                        sendNotification(options("TaskKey"), deliverableRow("ReviewDeliverableKey"), OverrideBlank(deliverableRow("DeliverableName")))
                    Next
                End If

            End If


            ' Clears Approved and ApprovedDate on the listed keys, then logs "Deliverable
            ' UnApproved" per key using each record's project and name read after the change.
            If updateStandardValidKeys.Length > 0 Then
                db.RemoveParameters()

                db.ExecNonQuery(CommandType.Text, "Update tReviewDeliverable Set  " & "Approved = 0" & ", ApprovedDate = null" & " Where ReviewDeliverableKey in (" & safeKeyList(updateStandardValidKeys) & ")")
                deliverableApproved = True

                For Each row As String In updateStandardValidKeys.Split(",")
                    db.RemoveParameters()
                    db.AddParameter("@ReviewDeliverableKey", row)
                    Dim deliverableRow As ASObject = db.ExecuteASObject("sptReviewDeliverableGet")
                    pm.LogEvent(companyKey, userKey, "Deliverable", CLng(row), "Deliverable UnApproved", OverrideBlank(deliverableRow("ProjectKey"), 0), "Deliverable " & deliverableRow("DeliverableName") & " - " & OverrideBlank(deliverableRow("ProjectNumber") & " was unapproved", ""))
                Next
            End If
            ' Updates custom fields row by row, using each row's field set or the company default.
            ' keyMap pairs each ReviewDeliverableKey with the CustomFieldKey returned, so the
            ' client can store it. Real-time notices are sent here only when the standard pass did
            ' not already send them.
            If isCF Then
                Dim cms As CFManager
                cms = New CFManager
                For Each item In updateCFParsedData
                    Dim fieldSetKey As Long
                    Dim CustomFieldKey As ASObject
                    Dim resCustomFieldKey As Long
                    fieldSetKey = OverrideNull(item("FieldSetKey"), 0)
                    If fieldSetKey = 0 Then
                        fieldSetKey = cms.getFieldSetKey("Deliverable", companyKey)
                    End If
                    CustomFieldKey = cms.loadCF(fieldSetKey, OverrideNull(item("CustomFieldKey"), 0), False, userKey)
                    resCustomFieldKey = cms.updateMergedCustomFields(CustomFieldKey, "Deliverable", item, userKey, columns, "Deliverables")
                    Dim keyMap As New ASObject()
                    keyMap("ReviewDeliverableKey") = item("ReviewDeliverableKey")
                    keyMap("CustomFieldKey") = resCustomFieldKey
                    updateCFData.Add(keyMap)
                    If Not notificationSent Then
                        Me.deliverableUpdatedRTN(OverrideBlank(item("ReviewDeliverableKey"), 0))
                    End If
                Next

                updatedCFs = True
            End If

            data("keyMap") = updateCFData.ToArray()
            data("updatedStandards") = updatedStandards
            data("updatedTasks") = updatedTasks
            data("updatedApproved") = deliverableApproved
            data("updatedCFs") = updatedCFs
            data("updateCompleted") = deliverableUpdated
            data("isCompleted") = deliverableCompleted
            Return setResponse()
        End Function
        ''' <summary>
        ''' Saves cards dragged between status columns on the board. Each card gets its new status
        ''' and StatusOrder. The task slots are passed as -1, the mirror of updateTaskFromCards,
        ''' which passes -1 in the status slots. changeOrder from the request applies to every card.
        ''' </summary>
        Public Function updateStatusFromCards(request As ASObject) As ASObject
            Dim row As ASObject
            Dim items As Array
            If Not initRequest(request, True) Then Return response
            items = parms("items")
            For Each row In items
                db.RemoveParameters()
                db.AddParameter("@ReviewDeliverableKey", OverrideBlank(row("ReviewDeliverableKey"), 0))
                db.AddParameter("@DeliverableStatusKey", OverrideBlank(row("DeliverableStatusKey"), 0))
                db.AddParameter("@TaskKey", -1)
                db.AddParameter("@StatusOrder", OverrideBlank(row("StatusOrder"), 1))
                db.AddParameter("@TaskOrder", -1)
                db.AddParameter("@ChangeOrder", OverrideBlank(parms("changeOrder"), 1))
                db.ExecNonQuery("sptReviewDeliverableUpdateStatus")
                ' A status change is logged only when the card's old and new status keys differ.
                ' The names in the message come from the card data the client sent.
                If OverrideBlank(row("OldStatusKey"), 0) <> OverrideBlank(row("DeliverableStatusKey"), 0) Then
                    pm.LogEvent(userKey, "Deliverable", row("ReviewDeliverableKey"), "Status Changed", 0, "Deliverable: " & OverrideBlank(row("DeliverableName")) & " status was changed to " & OverrideBlank(row("NewStatusName"), "") & " from " & OverrideBlank(row("StatusName")), OverrideBlank(row("DeliverableID")))
                End If
                deliverableUpdatedRTN(OverrideBlank(row("ReviewDeliverableKey"), 0))
            Next
            Return setResponse()
        End Function
        ''' <summary>
        ''' Saves cards dragged between task columns, with the new TaskKey and TaskOrder and -1 in
        ''' the status slots. SendNotify and ClearOwner count only when they equal 1.
        ''' </summary>
        Public Function updateTaskFromCards(request As ASObject) As ASObject
            Dim row As ASObject
            Dim items As Array
            Dim sendNotify As Boolean
            Dim clearOwner As Boolean

            If Not initRequest(request, True) Then Return response
            items = parms("items")
            For Each row In items
                sendNotify = False
                clearOwner = False
                If OverrideBlank(row("SendNotify"), 0) = 1 Then sendNotify = True
                If OverrideBlank(row("ClearOwner"), 0) = 1 Then clearOwner = True

                db.RemoveParameters()
                db.AddParameter("@ReviewDeliverableKey", OverrideBlank(row("ReviewDeliverableKey"), 0))
                db.AddParameter("@DeliverableStatusKey", -1)
                db.AddParameter("@TaskKey", (OverrideBlank(row("TaskKey"), 0)))
                db.AddParameter("@StatusOrder", -1)
                db.AddParameter("@TaskOrder", (OverrideBlank(row("TaskOrder"), 1)))
                db.AddParameter("@ChangeOrder", OverrideBlank(parms("changeOrder"), 1))
                db.ExecNonQuery("sptReviewDeliverableUpdateStatus")
                ' The side effects run only when the task really changed: the log entry, the email
                ' to the new task's users, and clearing OwnerKey. Email and owner clearing also
                ' need a new task above 0.
                If OverrideBlank(row("OldTaskKey"), 0) <> OverrideBlank(row("TaskKey"), 0) Then
                    pm.LogEvent(userKey, "Deliverable", row("ReviewDeliverableKey"), "Task Changed", 0, "Deliverable: " & OverrideBlank(row("DeliverableName")) & " task was changed to " & OverrideBlank(row("NewTaskName"), "") & " from " & OverrideBlank(row("TaskName")), OverrideBlank(row("DeliverableID")))
                    If sendNotify And OverrideBlank(row("TaskKey"), 0) > 0 Then
                        Me.sendNotification(row("TaskKey"), row("ReviewDeliverableKey"), OverrideBlank(row("DeliverableName")))
                    End If
                    If clearOwner And OverrideBlank(row("TaskKey"), 0) > 0 Then
                        db.RemoveParameters()
                        db.ExecNonQuery(CommandType.Text, "UPDATE tReviewDeliverable set OwnerKey = NULL where ReviewDeliverableKey =  " & OverrideBlank(row("ReviewDeliverableKey"), 0).ToString)

                    End If
                End If
                deliverableUpdatedRTN(OverrideBlank(row("ReviewDeliverableKey"), 0))
            Next
            Return setResponse()
        End Function
        ''' <summary>
        ''' Sets one deliverable's status from a single control. Only the key and the status are
        ''' passed to the status procedure. The log message is built from the names and ID the
        ''' client sent, and it is written only when the status key changed.
        ''' </summary>
        Public Function updateDeliverableStatus(request As ASObject) As ASObject
            Dim reviewDeliverableKey As Long
            Dim statusKey As Long
            Dim currentStatusKey As Long
            Dim newStatusName As String
            Dim currentStatusName As String
            Dim deliverableName As String
            Dim deliverableID As String

            If Not initRequest(request, True) Then Return response
            reviewDeliverableKey = OverrideBlank(parms("ReviewDeliverableKey"), 0)
            If Not checkAccess("tReviewDeliverable", reviewDeliverableKey) Then Return setResponseAccessDenied()
            statusKey = OverrideBlank(parms("DeliverableStatusKey"), 0)
            currentStatusKey = OverrideBlank(parms("CurrentDeliverableStatusKey"), 0)
            newStatusName = OverrideBlank(parms("NewStatusName"), "")
            currentStatusName = OverrideBlank(parms("CurrentStatusName"), "")
            deliverableName = OverrideBlank(parms("DeliverableName"), "")
            deliverableID = OverrideBlank(parms("DeliverableID"), "")

            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
            db.AddParameter("@DeliverableStatusKey", statusKey)
            db.ExecNonQuery("sptReviewDeliverableUpdateStatus")

            If currentStatusKey <> statusKey Then
                pm.LogEvent(userKey, "Deliverable", reviewDeliverableKey, "Status Changed", 0, "Deliverable: " & deliverableName & " status was changed to " & newStatusName & " from " & currentStatusName, deliverableID)
            End If
            deliverableUpdatedRTN(reviewDeliverableKey)
            Return setResponse()
        End Function
        ''' <summary>
        ''' Bulk edit from the multiple-edit dialog. Standard columns are written for all keys in
        ''' one UPDATE, and per-field custom values are written row by row. Unlike
        ''' updateFromGridMultiple, the status is looked up only when its key is above 0. A
        ''' completing status then overrides any explicit completion choice.
        ''' </summary>
        Public Function updateMultiple(ByVal request As ASObject) As ASObject
            Dim selectedKeys As String
            Dim options As ASObject
            Dim sql As String
            Dim rowKey As Long
            Dim notificationSent As Boolean
            Dim updateStatus As Boolean
            Dim deliverableCompleted As Short
            Dim deliverableRow As ASObject


            If Not initRequest(request, True) Then Return response

            selectedKeys = parms("keys")
            options = parms("options")
            sql = ""
            notificationSent = False
            updateStatus = False
            deliverableCompleted = 0

            If options("changeName") Then
                If sql.Length > 0 Then sql &= ", "
                sql &= "DeliverableName = " & SQLValue(options("DeliverableName"))
            End If
            If options("changeDescription") Then
                If sql.Length > 0 Then sql &= ", "
                sql &= "Description = " & SQLValue(options("Description"))
            End If
            If options("changeStatus") Then
                updateStatus = True
                If sql.Length > 0 Then sql &= ", "
                sql &= "DeliverableStatusKey = " & SQLValue(options("DeliverableStatusKey"))
            End If
            If options("changeDueDate") Then
                If sql.Length > 0 Then sql &= ", "
                sql &= "DueDate = " & SQLValue(options("DueDate"))
            End If
            If options("changeOwner") Then
                If sql.Length > 0 Then sql &= ", "
                sql &= "OwnerKey = " & SQLValue(options("OwnerKey"))
            End If

            If updateStatus Then
                If OverrideBlank(options("DeliverableStatusKey"), 0) > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("@DeliverableStatusKey", options("DeliverableStatusKey"))
                    deliverableRow = db.ExecuteASObject("sptDeliverableStatusGet")
                    deliverableCompleted = OverrideBlank(deliverableRow("IsCompleted"), 0)
                End If
            End If

            ' Status 5 with IsCompleted 1 always writes "Completed = 1", even if changeCompleted
            ' asked for 0. Only when the status is not a completing one does changeCompleted
            ' decide the value.
            If deliverableCompleted <> 0 Then
                If sql.Length > 0 Then sql &= ", "
                sql &= "Completed = 1"
            Else

                If options("changeCompleted") Then
                    If sql.Length > 0 Then sql &= ", "
                    If OverrideBlank(options("Completed"), 0) = 1 Then
                        sql &= "Completed = 1 "
                    Else
                        sql &= "Completed = 0 "
                    End If
                End If
            End If
            ' Real-time notices are sent per selected key after the UPDATE. notificationSent then
            ' stops the custom-field loop from repeating them.
            If sql.Length > 0 Then
                db.RemoveParameters()
                db.ExecNonQuery(CommandType.Text, "Update tReviewDeliverable Set " & sql & " Where ReviewDeliverableKey in (" & safeKeyList(selectedKeys) & ")")
                For Each key As String In selectedKeys.Split(",")
                    Me.deliverableUpdatedRTN(OverrideBlank(key, 0), False)
                    notificationSent = True
                Next
            End If
            ' Custom fields are written per key and per field definition, and only for fields
            ' whose change flag is 1. For FieldDefKey 42, the flag is options("change42") and the
            ' value is values("f42"). Each write goes to spCF_tFieldValueInsertUpdate with the
            ' tReviewDeliverable entity.
            If options.ContainsKey("CF") Then
                Dim cfFields As Object = options("CF")("fields")
                Dim cfValues As ASObject = options("CF")("values")
                Dim column As String = ""
                If cfFields.Length > 0 Then
                    Dim cValues As String() = selectedKeys.Split(",")
                    For k As Long = 0 To cValues.Length - 1
                        rowKey = cValues.GetValue(k)

                        For Each field As Object In cfFields
                            column = "change" & field("FieldDefKey").ToString()

                            If options(column) = 1 Then

                                db.RemoveParameters()
                                db.AddParameter("@Entity", "tReviewDeliverable")
                                db.AddParameter("@EntityKey", rowKey)
                                db.AddParameter("@FieldSetKey", field("FieldSetKey"))
                                db.AddParameter("@FieldDefKey", field("FieldDefKey"))
                                db.AddParameter("@FieldValue", DBValue(cfValues("f" & field("FieldDefKey"))))
                                db.AddParameter("@UserKey", userKey)
                                db.ExecNonQuery("spCF_tFieldValueInsertUpdate")

                            End If
                        Next
                        ' A row gets its notice here only when the standard UPDATE above did not
                        ' run.
                        If Not notificationSent Then
                            Me.deliverableUpdatedRTN(rowKey)

                        End If
                    Next
                End If
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' Saves a custom-field set for one deliverable after an access check. If validation fails,
        ''' nothing is saved and the validation errors are returned.
        ''' </summary>
        Public Function updateCF(ByVal request As ASObject) As ASObject
            Dim cm As CFManager
            Dim CustomFieldKey As ASObject
            Dim deliverableKey As Long


            If Not initRequest(request, True) Then Return response
            cm = New CFManager
            CustomFieldKey = parms("CF")
            deliverableKey = parms("deliverableKey")
            If Not checkAccess("tReviewDeliverable", deliverableKey) Then Return setResponseAccessDenied()

            If cm.validate(CustomFieldKey) Then
                cm.save(CustomFieldKey, "Deliverable", deliverableKey, userKey)
            Else
                response("errors") = cm.errors.ToArray()
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' Saves one journal entry detail line and returns the key given back by the procedure.
        ''' Memo is sent as VarChar 500, and the debit and credit amounts as Money, each 0 when
        ''' blank.
        ''' </summary>
        Private Function updateLine(ByVal item As ASObject) As Long
            db.RemoveParameters()
            db.AddParameter("@JournalEntryDetailKey", DBValue(item("JournalEntryDetailKey")))
            db.AddParameter("@JournalEntryKey", DBValue(item("JournalEntryKey")))
            db.AddParameter("@GLAccountKey", DBValue(item("GLAccountKey"), 0))
            db.AddParameter("@ClassKey", DBValue(item("ClassKey"), 0))
            db.AddParameter("@ClientKey", DBValue(item("ClientKey"), 0))
            db.AddParameter("@ProjectKey", DBValue(item("ProjectKey"), 0))
            db.AddParameter("@Memo", SqlDbType.VarChar, 500, DBValue(item("Memo")))
            db.AddParameter("@DebitAmount", SqlDbType.Money, 16, OverrideBlank(item("DebitAmount"), 0, "", 2))
            db.AddParameter("@CreditAmount", SqlDbType.Money, 16, OverrideBlank(item("CreditAmount"), 0, "", 2))
            db.AddParameter("@OfficeKey", DBValue(item("OfficeKey"), 0))
            db.AddParameter("@DepartmentKey", DBValue(item("DepartmentKey"), 0))
            db.ExecNonQuery("sptJournalEntryDetailUpdate")
            Return db.ReturnValue
        End Function
        ''' <summary>
        ''' Saves the review user list of one deliverable. Every entry is written against the
        ''' request's reviewDeliverableKey, with 0 defaults and DisplayOrder 1. The refreshed list
        ''' is returned. An empty array skips straight to the reload.
        ''' </summary>
        Public Function updateDeliverableUsers(request As ASObject) As ASObject
            Dim dbs As DBSession
            Dim userData As Array
            Dim reviewDeliverableKey As Long

            If Not initRequest(request, True) Then Return response
            dbs = New DBSession
            dbs.Load("user", userKey)
            userData = parms("userData")
            reviewDeliverableKey = OverrideBlank(parms("reviewDeliverableKey"), 0)

            If userData.Length > 0 Then
                For row As Integer = 0 To userData.Length - 1
                    db.RemoveParameters()
                    db.AddParameter("@ReviewDeliverableUserKey", OverrideBlank(userData(row)("ReviewDeliverableUserKey"), 0))
                    db.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
                    db.AddParameter("@UserKey", OverrideBlank(userData(row)("UserKey"), 0))
                    db.AddParameter("@Approver", OverrideBlank(userData(row)("Approver"), 0))
                    db.AddParameter("@Internal", OverrideBlank(userData(row)("Internal"), 0))
                    db.AddParameter("@DisplayOrder", OverrideBlank(userData(row)("DisplayOrder"), 1))
                    db.ExecNonQuery("sptReviewDeliverableUserUpdate")
                Next
            End If

            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
            addTable(db.ExecuteDataTable("sptReviewDeliverableGetDefaultUsers"), "defaultUsers")
            Return setResponse()
        End Function
        ''' <summary>
        ''' Saves review users after a reorder. Unlike updateDeliverableUsers, each entry carries
        ''' its own ReviewDeliverableKey, and no list is reloaded.
        ''' </summary>
        Public Function updateDeliverableUsersDisplayOrder(request As ASObject) As ASObject
            Dim userData As Array


            If Not initRequest(request, True) Then Return response
            userData = parms("userData")

            If userData.Length > 0 Then
                For row As Integer = 0 To userData.Length - 1
                    db.RemoveParameters()
                    db.AddParameter("@ReviewDeliverableUserKey", OverrideBlank(userData(row)("ReviewDeliverableUserKey"), 0))
                    db.AddParameter("@ReviewDeliverableKey", OverrideBlank(userData(row)("ReviewDeliverableKey"), 0))
                    db.AddParameter("@UserKey", OverrideBlank(userData(row)("UserKey"), 0))
                    db.AddParameter("@Approver", OverrideBlank(userData(row)("Approver"), 0))
                    db.AddParameter("@Internal", OverrideBlank(userData(row)("Internal"), 0))
                    db.AddParameter("@DisplayOrder", OverrideBlank(userData(row)("DisplayOrder"), 1))
                    db.ExecNonQuery("sptReviewDeliverableUserUpdate")
                Next
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' Deletes one deliverable. The owner key comes from the request: positive for a project,
        ''' negative for a campaign, 0 for none. On success the real-time delete notice is sent, the
        ''' removal is logged against the project or campaign, and the deliverable's WebDAV review
        ''' folder is cleared.
        ''' </summary>
        Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
            Dim f As Functions
            Dim dbs As DBSession
            Dim deliverableKey As Long
            Dim projectKey As Long
            Dim deliverableName As String
            If Not initRequest(request, True) Then Return response
            f = New Functions
            dbs = New DBSession
            dbs.Load("user", userKey)
            deliverableKey = parms("ReviewDeliverableKey")
            If Not checkAccess("tReviewDeliverable", deliverableKey) Then Return setResponseAccessDenied()
            projectKey = OverrideBlank(parms("ProjectKey"), 0)
            deliverableName = OverrideBlank(parms("DeliverableName"))

            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", deliverableKey)
            db.ExecNonQuery("sptReviewDeliverableDelete")
            Dim projectRow As DataRow
            If projectKey <> 0 Then
                If projectKey > 0 Then
                    projectRow = f.GetProjectRow(projectKey)
                Else
                    projectRow = f.GetCampaignRow(projectKey * -1)

                End If

                ' A return of -1 adds the error "-1". Other negative returns end quietly. Zero or
                ' above counts as deleted.
                Select Case db.ReturnValue
                    Case Is < 0

                        Select Case db.ReturnValue
                            Case -1
                                appendError("-1")

                            Case Else
                        End Select
                    Case Else
                        Me.deliverableUpdatedRTN(deliverableKey, True)
                        If projectKey > 0 Then
                            f.LogEvent(companyKey, userKey, "Deliverable", deliverableKey, "Project Deliverable Deleted", projectKey, "Deliverable " & deliverableName & " was removed from the project", OverrideBlank(projectRow("ProjectNumber"), ""), "", 0)
                        Else
                            f.LogEvent(companyKey, userKey, "Deliverable", deliverableKey, "Project Deliverable Deleted", 0, "Deliverable " & deliverableName & " was removed from the project", OverrideBlank(projectRow("CampaignID"), ""), "", projectKey * -1)

                        End If
                        Dim wd As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, "")
                        wd.clearReviewFolder(deliverableKey)
                End Select
            Else
                ' With no owner key, only the delete notice is sent, whatever the procedure
                ' returned, and there is no log entry and no folder clear.
                Me.deliverableUpdatedRTN(deliverableKey, True)
            End If
            Return setResponse()
        End Function
        ''' <summary>
        ''' Deletes a comma list of deliverables and reports each outcome in keyMap. The new key
        ''' equals the old one on success, -1 when the procedure returns -1, and 0 for other
        ''' negative returns. For example, 10,11 with 11 refused by -1 gives 10→10 and 11→-1.
        ''' </summary>
        Public Function deleteMultiple(request As ASObject) As ASObject
            Dim f As Functions
            Dim dbs As DBSession
            Dim deliverbleKeys As String
            Dim keyMap As ArrayList
            Dim deliverbleList As Array
            If Not initRequest(request, True) Then Return response
            f = New Functions
            dbs = New DBSession
            dbs.Load("user", userKey)
            deliverbleKeys = parms("delverableKeys")
            keyMap = New ArrayList
            deliverbleList = deliverbleKeys.Split(",")
            ' Access to every key is checked before anything is deleted, so one inaccessible key
            ' stops the whole request with no deletions.
            For Each rowKey As Object In deliverbleList
                If Not checkAccess("tReviewDeliverable", rowKey) Then Return setResponseAccessDenied()
            Next
            For Each rowKey As Object In deliverbleList
                Dim deliverableName As String
                Dim projectKey As Long
                Dim projectRow As DataRow
                Dim deliverableKey As Long = rowKey
                Dim obj As ASObject
                db.RemoveParameters()
                db.AddParameter("@ReviewDeliverableKey", deliverableKey)
                ' The record is read before the delete, because its project key and name are
                ' needed for the log afterwards.
                Dim row As ASObject = db.ExecuteASObject("sptReviewDeliverableGet")
                projectKey = OverrideBlank(row("ProjectKey"), 0)
                deliverableName = OverrideBlank(row("DeliverableName"))
                Dim newDeliverableKey As Long = 0
                db.RemoveParameters()
                db.AddParameter("@ReviewDeliverableKey", deliverableKey)
                db.ExecNonQuery("sptReviewDeliverableDelete")
                If projectKey <> 0 Then
                    If projectKey > 0 Then
                        projectRow = f.GetProjectRow(projectKey)
                    Else
                        projectRow = f.GetCampaignRow(projectKey * -1)

                    End If
                    Select Case db.ReturnValue
                        Case Is < 0

                            Select Case db.ReturnValue
                                Case -1
                                    newDeliverableKey = -1

                                Case Else
                            End Select
                        Case Else

                            newDeliverableKey = deliverableKey
                            If projectKey > 0 Then
                                f.LogEvent(companyKey, userKey, "Deliverable", deliverableKey, "Project Deliverable Deleted", projectKey, "Deliverable " & deliverableName & " was removed from the project", OverrideBlank(projectRow("ProjectNumber"), ""), "", 0)
                            Else
                                f.LogEvent(companyKey, userKey, "Deliverable", deliverableKey, "Project Deliverable Deleted", 0, "Deliverable " & deliverableName & " was removed from the project", OverrideBlank(projectRow("CampaignID"), ""), "", projectKey * -1)

                            End If
                            Dim wd As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, "")
                            wd.clearReviewFolder(deliverableKey)
                    End Select

                Else
                    ' Without an owner, success or the -1 refusal is taken straight from the
                    ' return value, and nothing is logged or cleared.
                    If db.ReturnValue = -1 Then newDeliverableKey = -1
                    If db.ReturnValue >= 0 Then newDeliverableKey = deliverableKey
                End If
                obj = New ASObject
                obj("OldReviewDeliverableKey") = deliverableKey
                obj("NewReviewDeliverableKey") = newDeliverableKey
                keyMap.Add(obj)
            Next
            data("keyMap") = keyMap.ToArray()
            Return setResponse()
        End Function
        ''' <summary>
        ''' Deletes one journal entry detail line. A return of -1 adds a user-facing error. Any
        ''' other return ends without a message.
        ''' </summary>
        Public Sub deleteLine(ByVal item As ASObject)
            db.RemoveParameters()
            db.AddParameter("@JournalEntryDetailKey", OverrideBlank(item("JournalEntryDetailKey"), 0))
            db.ExecNonQuery("sptJournalEntryDetailDelete")
            Select Case db.ReturnValue
                Case -1
                    appendError("This value can not be deleted")
                Case Else
            End Select
        End Sub

        ''' <summary>
        ''' Deletes the activity given by ActivityKey, using 0 when blank.
        ''' </summary>
        Public Function deleteIssue(request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response
            db.RemoveParameters()
            db.AddParameter("@ActivityKey", OverrideBlank(parms("ActivityKey"), 0))
            db.ExecNonQuery("sptActivityDelete")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Removes one review user, then returns the refreshed review user list for
        ''' reviewDeliverableKey.
        ''' </summary>
        Public Function deleteDeliverableUser(request As ASObject) As ASObject
            Dim reviewDeliverableKey As Long
            Dim reviewDeliverableUserKey As Long


            If Not initRequest(request, True) Then Return response
            reviewDeliverableKey = OverrideBlank(parms("reviewDeliverableKey"), 0)
            reviewDeliverableUserKey = OverrideBlank(parms("reviewDeliverableUserKey"), 0)
            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableUserKey", reviewDeliverableUserKey)
            db.ExecNonQuery("sptReviewDeliverableUserDelete")
            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
            addTable(db.ExecuteDataTable("sptReviewDeliverableGetDefaultUsers"), "defaultUsers")
            Return setResponse()
        End Function

        ''' <summary>
        ''' Returns the deliverable's to-do list after an access check. Completed and
        ''' IncludeCompleted are passed through with 0 as the default.
        ''' </summary>
        Public Function getToDoList(request As ASObject) As ASObject
            Dim reviewDeliverableKey As Long
            Dim todo As ASObject


            If Not initRequest(request, True) Then Return response
            reviewDeliverableKey = parms("ReviewDeliverableKey")
            todo = parms("todo")

            If Not checkAccess("tReviewDeliverable", reviewDeliverableKey) Then Return setResponseAccessDenied()
            db.RemoveParameters()
            db.AddParameter("@ReviewDeliverableKey", reviewDeliverableKey)
            db.AddParameter("@Completed", OverrideBlank(parms("Completed"), 0))
            db.AddParameter("@IncludeCompleted", OverrideBlank(parms("IncludeCompleted"), 0))
            addTable(db.ExecuteDataTable("sptReviewDeliverableGetToDoList"), "list")
            Return setResponse()
        End Function


        ''' <summary>
        ''' Emails every user on the task about the deliverable assignment. The sender is the
        ''' current user's email and full name. One EmailV2 instance is reused: it is cleared and
        ''' its attachments dropped for each recipient. The subject is the localized assignment
        ''' prefix followed by the deliverable name.
        ''' </summary>
        Private Sub sendNotification(ByVal taskKey As Long, ByVal deliverableKey As Long, ByVal msSubject As String)
            Dim data As New ASObject()
            data("TaskKey") = taskKey
            data("ReviewDeliverableKey") = deliverableKey

            Dim f As New Functions
            Dim email As New EmailV2(companyKey, userKey)
            Dim hUser As ASObject
            Dim strUserEmail As String

            Dim from As String = ""
            Dim fromName As String = ""

            Dim drUser As DataRow = f.GetUserRow(userKey)
            If drUser IsNot Nothing Then
                from = OverrideNull(drUser.Item("Email"))
                fromName = OverrideNull(drUser.Item("FirstName")) & " " & OverrideNull(drUser.Item("LastName"))
            End If
            db.RemoveParameters()
            db.AddParameter("@TaskKey", taskKey)
            ' Recipients come from the task's user list. Each one gets a separate message.
            Dim hashList As Array = getArrayFromDataTable(db.ExecuteDataTable("sptTaskUserGetListForTask"))

            For Each hUser In hashList
                With email
                    strUserEmail = OverrideNull(hUser("Email"))
                    ' Blank or malformed addresses are skipped without an error.
                    If ValidateEMail(strUserEmail, String.Empty) Then
                        .clearAll()
                        .dropAttachments()
                        .from = from
                        .fromName = fromName
                        .addTo(strUserEmail, OverrideNull(hUser("UserName")))
                        .subject = .localizeSubject("|36732|New Deliverable Assigment For |", EmailType.DeliverableAssigmnet) & OverrideBlank(msSubject)
                        ' The mail is sent only when processEmailPage returns a positive value for
                        ' the assignment page, built from the task and deliverable keys.
                        If .processEmailPage(EmailType.DeliverableAssigmnet, deliverableKey, data) > 0 Then
                            .sendMail()
                        End If
                    End If
                End With
            Next


        End Sub

        ''' <summary>
        ''' Checks and converts one import row before it is saved. Approved must be a boolean
        ''' (default False), dates must parse, DeliverableName is at most 100 characters and
        ''' Description at most 8000. Status, type, project, task and owner are resolved from their
        ''' IDs to keys. It returns True when the row has no errors.
        ''' </summary>
        Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
            With validation
                Dim projectKey As Long
                Dim statusKey As Long
                Dim deliverableType As Long
                Dim taskKey As Long
                Dim ownerKey As Long


                companyKey = .companyKey
                .validBoolean("Approved", False)
                .validDate("ApprovedDate")
                .validLength("DeliverableName", 100)
                statusKey = pm.validDeliverableStatus(companyKey, .getFieldValue("DeliverableStatus"))
                .setEntityKey("DeliverableStatusKey", statusKey, , "")
                ' A type that does not match leaves DeliverableTypeKey unset instead of raising an
                ' error.
                deliverableType = pm.validDeliverableType(companyKey, .getFieldValue("DeliverableType"))
                If deliverableType > 0 Then
                    .setFieldValue("DeliverableTypeKey", deliverableType)
                End If
                .validLength("Description", 8000)
                .validDate("DueDate")

                projectKey = pm.ValidProjectNumber(companyKey, .getFieldValue("ProjectNumber"))
                ' ProjectKey is set before the task lookup reads it back with getFieldValue, so
                ' this order must stay. The task is resolved only when the project number matched.
                .setEntityKey("ProjectKey", projectKey, , "ProjectNumber")
                If projectKey > 0 Then
                    taskKey = pm.ValidTaskID(OverrideBlank(.getFieldValue("ProjectKey"), 0), .getFieldValue("TaskID"))
                    .setFieldValue("TaskKey", taskKey)
                End If

                ' An OwnerID that does not match falls back to the importing user as owner.
                ownerKey = pm.validUserID(companyKey, .getFieldValue("OwnerID"))
                If ownerKey > 0 Then
                    .setFieldValue("OwnerUserKey", ownerKey)
                Else
                    .setEntityKey("OwnerUserKey", .userKey)
                End If

                Return Not .rowErrorsExist
            End With
        End Function

        ''' <summary>
        ''' Import validation requires only ProjectKey, which prepImport sets from the project
        ''' number.
        ''' </summary>
        Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
            With validation
                .required("ProjectKey")
                Return Not .rowErrorsExist

            End With
        End Function
    End Class
End Namespace
