' Serves a project screen for a mobile client, where Page_Load dispatches one request, named by
' methodName, to a loader or saver. Loaders read rows through db, or through project, diary,
' schedule, to-do and review modules, into the shared data or oResponse object. They then either
' send it immediately or return it serialized, depending on sendJSON. Savers pass the whole
' oRequest to a module and send whatever that module returns. The db parameter list and the ro
' parameter object are shared between methods, so each call clears them before adding its own
' values.
Imports WJ.Common
Imports WJMobile.Common
Imports GALTEVIO.Framework
Imports WJMobile.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Web.HttpContext
Imports GALTEVIO.Modules.DA
Imports GALTEVIO.Framework.menuFunctions
Imports GALTEVIO.Modules.Project
Imports GALTEVIO.Reports.StandardReports
Imports System.Web.UI
Imports WJMobile.WJ.Modules.Project

Public Class projects
    Inherits GALTEVIO.Framework.MobilePage
    Protected action As String
    Protected projectList As String = ""
    Protected taskList As String = ""
    Protected estimateList As String = ""
    ''' <summary>
    ''' getSetup uses this as the list ID when it fetches the user's initial filter list.
    ''' </summary>
    Protected listID As String = "Project"
    Protected reportKey As Long
    Protected defaultSearch As String
    Protected mf As New WJMobile.Framework.Functions
    ''' <summary>
    ''' Filled by loadDiaryDetail for the page to read; that path sends no response.
    ''' </summary>
    Protected attachments As DataView
    ''' <summary>
    ''' Holds the edit-permission result from the schedule module so it stays available after
    ''' loadAddTask returns.
    ''' </summary>
    Protected securityCheck As New ASObject

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' initRequest decides whether this request is handled at all; a false result ends the load
        ' before the session is loaded or any method runs.
        If Not initRequest(True) Then
            Exit Sub
        End If

        loadSession()

        Select Case methodName
            ' Matched on purpose so that this name runs no loader; the page renders with its
            ' defaults.
            Case "searchPage"
            Case "loadOverview"
                getOverview(True)
            Case "loadSnapshot"
                loadSnapshot(True)
            Case "loadEstimates"
                loadEstimates(True)
            Case "printEstimate"
                printEstimate()
            Case "loadSchedule"
                loadSchedule(True)
            Case "loadDiary"
                loadDiary(True)
            Case "diaryAttachments"
                loadDiaryDetail()
            Case "loadEmailList"
                loadEmailList(True)
            Case "saveDiary"
                saveDiary()
            Case "loadAddTask"
                loadAddTask(True)
            Case "saveAddTask"
                saveAddTask()
            Case "loadToDo"
                loadToDo(True)
            Case "saveToDo"
                saveToDo()
            Case "saveReviewComment"
                saveReviewComment()
            Case "finalizeReview"
                finalizeReview()


        End Select

    End Sub

    ''' <summary>
    ''' Returns the user's saved initial list for listID as a serialized object, for the page to
    ''' embed rather than send.
    ''' </summary>
    Protected Function getSetup() As String

        Dim rf As New reportFilter

        Dim initList As ASObject
        initList = rf.getInitList(userKey, listID)

        Return SerializeASObject(initList)

    End Function

    ''' <summary>
    ''' Sends or returns basic project fields, edit permission and a diary entry count; a blank or
    ''' zero ProjectKey returns an empty string before any query runs.
    ''' </summary>
    Protected Function getOverview(Optional ByVal sendJSON As Boolean = False) As String

        Dim outputFields As New String("ProjectKey|ProjectNumber|ProjectName|CustomerID|" & _
                "ClientName|ProjectStatus|CompleteDate|AccountManagerName")

        If OverrideBlank(parms("ProjectKey"), 0, "") = 0 Then
            Return ""
        End If

        Dim overview As New ASObject
        db.RemoveParameters()
        db.AddParameter("@ProjectKey", OverrideBlank(parms("ProjectKey"), 0, ""))
        row = db.ExecuteDataRow("sptProjectGetBasic")
        Dim scheduleMod As New GALTEVIO.Modules.Project.Schedule()
        ' Edit permission comes from the schedule module and is stored beside the project fields
        ' in the response data.
        data("security") = scheduleMod.checkIfScheduleCanBeEdited(dt, Me.s)
        Dim diaryData As ASObject = getDiaryHistory(OverrideBlank(parms("ProjectKey"), 0, ""))
        If Not diaryData Is Nothing Then
            ' A diary result without an activities table makes the cast fail; the error is
            ' swallowed, so diaryCount is simply left unset.
            Try
                Dim oActivities As DataTable = diaryData("data")("activities")
                data("diaryCount") = oActivities.Rows.Count
            Catch
            End Try
        End If

        ' Only the pipe-separated outputFields are copied from the row into the "project" entry.
        addRow(row, "project", outputFields)
        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If

    End Function

    ''' <summary>
    ''' Builds project financial figures from the rollup procedure using snapshot options stored in
    ''' the session, each defaulting to 1 when unset.
    ''' </summary>
    Protected Function loadSnapshot(Optional ByVal sendJSON As Boolean = False) As String

        loadSession()
        db.RemoveParameters()
        db.AddParameter("ProjectKey", parms("ProjectKey"))
        db.AddParameter("IncludeUnapprovedTrans", Me.s.Session("IncludeUnapprovedTransactions", 1))
        db.AddParameter("IncludeSalesTaxes", Me.s.Session("snap_includesalestaxes", 1))
        db.AddParameter("AllocateBy", Me.s.Session("snap_allocateby", 1))

        row = db.ExecuteDataRow("spProjectSnapshotFromRollup")
        Dim snap As ASObject = getASObjectFromDataRow(row)

        ' Null hour values count as 0, and SafeDiv receives 0.0 as its fallback for the division.
        snap("ActualHoursP") = SafeDiv(OverrideNull(snap("BudgetHours"), 0.0, 2), OverrideNull(snap("ActualHours"), 0.0, 2), 0.0)
        ' Can go negative; for example, BudgetHours 40 and ActualHours 52.5 give -12.5.
        snap("BudgetHoursRemaining") = OverrideNull(snap("BudgetHours"), 0.0, 2) - OverrideNull(snap("ActualHours"), 0.0, 2)
        snap("AvgRate") = SafeDiv(OverrideNull(snap("BudgetLaborGross"), 0.0, 2), OverrideNull(snap("BudgetHours"), 0.0, 2), 0.0)

        data("snap") = snap

        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If


    End Function

    ''' <summary>
    ''' Lists a project's estimates, with totals and approval state, limited to outputFields.
    ''' </summary>
    Protected Function loadEstimates(Optional ByVal sendJSON As Boolean = False) As String

        Dim outputFields As New String("EstimateKey|EstimateFullName|EstimateNumber|LaborGross|ExpenseGross|" & _
            "ContingencyAmt|Taxes|Total|InternalApprovalStatus|ExternalApprovalStatus|" & _
            "InternalApproverName|ExternalApproverName")

        db.RemoveParameters()
        db.AddParameter("ProjectKey", parms("ProjectKey"))
        Dim oTable As DataTable = db.ExecuteDataTable("sptEstimateGetList")

        addTable(oTable, "estimates", outputFields, True)
        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If

    End Function

    ''' <summary>
    ''' Runs the estimate report for the given EstimateKey and sends back only the file name that
    ''' the report run produced.
    ''' </summary>
    Protected Sub printEstimate()

        Dim fileName As String = ""

        AddParam("EstimateKey", CStr(parms("EstimateKey")))

        fileName = RunDORLEMEXReport(New ProjectEstimate, True)

        oResponse("fileName") = fileName
        sendResponse()

    End Sub

    ''' <summary>
    ''' Builds a flat task list for the schedule, adding a readable assignee string to tasks of type
    ''' 2.
    ''' </summary>
    Protected Function loadSchedule(Optional ByVal sendJSON As Boolean = False) As String

        Dim outputFields As String
        outputFields = ""

        db.RemoveParameters()
        db.AddParameter("ProjectKey", parms("ProjectKey"))
        Dim dtTasks As DataTable = db.ExecuteDataTable("spProjectLoadTasks")
        ' This second query reuses the ProjectKey parameter set for the task query, because the
        ' parameters are not cleared between the two calls.
        Dim dvTaskUsers As DataView = db.ExecuteDataView("spProjectLoadTaskUsers")
        filterTableColumns(dtTasks, "TaskKey,TaskName,PlanComplete,ActualHours,AllocatedHours,ToDoCount," & _
                "PercComp,TaskLevel,ProjectOrder,TaskType")

        ' FindRows searches on the view's sort key, so this sort is needed for the lookup by
        ' TaskKey below.
        dvTaskUsers.Sort = "TaskKey"

        Dim drTask As DataRow
        Dim drUsers() As DataRowView

        Dim tasks As New ArrayList
        data("tasks") = tasks

        For Each drTask In dtTasks.Rows
            Dim set1 As New ASObject
            set1 = getASObjectFromDataRow(drTask)

            ' Scales the nesting level by 15; a blank level becomes 0, and level 2 becomes 30.
            set1("TaskLevel") = OverrideBlank(set1("TaskLevel"), 0, "") * 15

            If set1("TaskType") = 2 Then

                drUsers = dvTaskUsers.FindRows(set1("TaskKey"))
                Dim s As String = ""

                ' Each assignee shows as initials when it has a UserKey greater than 0, and
                ' otherwise as its service description. Non-zero hours are appended with two
                ' decimals in the session culture. For example, user AB with 4 hours and service
                ' Design with no hours give "AB (4.00), Design".
                For i As Long = 0 To drUsers.Length - 1
                    If i > 0 Then
                        s &= ", "
                    End If
                    If (OverrideNull(drUsers(i).Item("UserKey"), 0)) > 0 Then
                        s = s + drUsers(i).Item("Initials")
                    Else
                        s = s + drUsers(i).Item("ServiceDescription")
                    End If

                    If Not (OverrideNull(drUsers(i).Item("Hours"), 0.0, 2)) = 0 Then
                        s = s & " (" & FormatNumber(drUsers(i).Item("Hours"), Me.s.Culture, 2) & ")"
                    End If
                Next

                set1("Assigned") = s
            End If

            tasks.Add(set1)
        Next

        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If

    End Function

    ''' <summary>
    ''' Sends or returns the project's diary activities, with dates converted to the user's time
    ''' zone; section "new" returns an empty string without sending anything.
    ''' </summary>
    Protected Function loadDiary(Optional ByVal sendJSON As Boolean = False) As String

        If parms("section") = "new" Then
            Return ""
        End If

        oResponse = getDiaryHistory(OverrideBlank(parms("ProjectKey"), 0, ""))

        ' Meetings are dropped, so the client receives only activities.
        oResponse("data")("meetings") = Nothing

        ' Unlike the schedule list, this column list is pipe-separated.
        filterTableColumns(oResponse("data")("activities"), "EntityKey|RootActivityKey|DateUpdated|Subject|Notes|AttachmentCount|OriginatorUserName|" & _
                                "ParentActivityKey|LastReplyDate|ReplyCount")

        Dim oDT As DataTable = oResponse("data")("activities")

        ' Update the reply dates to take into account the timezone
        If Not oDT Is Nothing Then
            For Each r As DataRow In oDT.Rows
                Dim d As Date = r("DateUpdated")
                d = ToLocalTime(d, CInt(Me.s.TimeZoneIndex))

                ' Edits are made in place on the table that oResponse still references, so the
                ' converted dates are the ones that get serialized.
                r.BeginEdit()
                r("DateUpdated") = d
                r.EndEdit()
            Next
        End If

        ' Echoes the project key so the client can tie the list to its project.
        oResponse("data")("ProjectKey") = parms("ProjectKey")

        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If

    End Function

    ''' <summary>
    ''' Asks the diary module for history filtered to the tProject entity with this key, after
    ''' clearing any parameters that an earlier call left in ro.
    ''' </summary>
    Private Function getDiaryHistory(ByVal projectKey As Long) As ASObject

        Dim oDiary As New GALTEVIO.Modules.Project.Diary()

        ro.clearParams()
        ro.addParam("Entity", "tProject")
        ro.addParam("EntityKey", projectKey)
        Return oDiary.getDiaryHistory(ro)

    End Function

    Protected Sub loadDiaryDetail()

        'Attachments
        db.RemoveParameters()
        db.AddParameter("@AssociatedEntity", "tActivity")
        db.AddParameter("@EntityKey", parms("ActivityKey"))
        attachments = db.ExecuteDataView("sptAttachmentGetEntityList")

    End Sub

    ''' <summary>
    ''' The diary module builds the recipient list from the raw request, and its result replaces
    ''' oResponse entirely.
    ''' </summary>
    Protected Function loadEmailList(Optional ByVal sendJSON As Boolean = False) As String

        Dim oDiary As New GALTEVIO.Modules.Project.Diary()
        oResponse = oDiary.getEmailToList(oRequest)

        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If

    End Function

    ''' <summary>
    ''' Mode "new" creates a diary entry, and any other mode saves a reply. An email notification
    ''' follows only when the module returns an ActivityKey greater than 0.
    ''' </summary>
    Protected Sub saveDiary()

        Dim oDiary As New GALTEVIO.Modules.Project.Diary()

        If parms("mode") = "new" Then
            oResponse = oDiary.update(oRequest)
        Else
            oResponse = oDiary.updateReply(oRequest)
        End If

        If oResponse("ActivityKey") > 0 Then
            ' send the notification
            ro.addParam("ActivityKey", oResponse("ActivityKey"))
            ' Flags the notification as coming from the phone client.
            ro.addParam("FromPhone", "1")
            oDiary.sendDiaryEmailNotification(ro)
        End If

        sendResponse()
    End Sub

    ''' <summary>
    ''' Loads project data for the quick-add task form, along with whether the schedule may be
    ''' edited; a missing ProjectKey returns an empty string.
    ''' </summary>
    Protected Function loadAddTask(Optional ByVal sendJSON As Boolean = False) As String

        Dim outputFields As New String("")

        If OverrideBlank(parms("ProjectKey"), 0, "") = 0 Then
            Return ""
        End If

        Dim oSchedule As New GALTEVIO.Modules.Project.Schedule()
        oResponse = oSchedule.quickTaskProjectGet(oRequest)
        securityCheck = oSchedule.checkIfScheduleCanBeEdited(oResponse("data")("projects"), Me.s)
        oResponse("security") = securityCheck

        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If

    End Function

    ''' <summary>
    ''' Hands the whole request to the schedule module's quick add and sends its result.
    ''' </summary>
    Protected Sub saveAddTask()

        Dim outputFields As New String("")

        Dim oSchedule As New GALTEVIO.Modules.Project.Schedule()
        oResponse = oSchedule.quickTaskAdd(oRequest)
        sendResponse()

    End Sub

    ''' <summary>
    ''' With no ActivityKey, it returns a blank to-do, prefilled with the project's key, number and
    ''' name when ProjectKey is found. Otherwise it loads the existing activity with its assignment
    ''' and task fields.
    ''' </summary>
    Protected Function loadToDo(Optional ByVal sendJSON As Boolean = False) As String

        Dim activityKey As Long = OverrideBlank(parms("ActivityKey"), 0, "")
        Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0, "")

        If activityKey = 0 Then

            Dim defaulData As New ASObject

            If projectKey > 0 Then
                db.RemoveParameters()
                db.AddParameter("ProjectKey", projectKey)
                row = db.ExecuteDataRow("sptProjectGetDetail")
                ' If the project lookup returned no row, the new to-do stays empty rather than
                ' failing.
                If (db.Populated) Then
                    mapFieldsToObject(defaulData, row, "ProjectKey,ProjectNumber,ProjectName")
                End If
            End If

            data("todo") = defaulData

        Else

            db.RemoveParameters()
            db.AddParameter("ActivityKey", activityKey)
            addRow(db.ExecuteDataRow("sptActivityGet"), "todo", "ActivityKey,Subject,Notes,AssignedUserKey,AssignedUserName,ProjectKey,ProjectNumber,ProjectName,TaskKey,TaskName,TaskID")

        End If

        If sendJSON Then
            sendResponse()
            Return ""
        Else
            Return SerializeASObject(oResponse)
        End If

    End Function

    ''' <summary>
    ''' Saves a new or edited to-do through the module and sends the module's result.
    ''' </summary>
    Protected Sub saveToDo()

        Dim oToDo As New GALTEVIO.Modules.Project.ToDo()
        oResponse = oToDo.update(oRequest)
        If oResponse("ActivityKey") > 0 Then
            ro.addParam("ActivityKey", oResponse("ActivityKey"))
        End If

        sendResponse()

    End Sub

    ''' <summary>
    ''' Loads digital asset data for one approval and returns it serialized rather than sending it.
    ''' </summary>
    Protected Function getArtReview() As String

        Dim oDigitalAssets As New GALTEVIO.Modules.DA.DigitalAssets
        ro.clearParams()
        ro.addParam("ApprovalKey", OverrideBlank(parms("ApprovalKey")))
        Dim oLoad As ASObject = oDigitalAssets.getData(ro)
        Return SerializeASObject(oLoad)

    End Function

    ''' <summary>
    ''' Passes the comment request to the art review module and sends its result unchanged.
    ''' </summary>
    Protected Sub saveReviewComment()

        Dim oArtReview As New GALTEVIO.Modules.Project.ArtReview()

        oResponse = oArtReview.updateComment(oRequest)

        sendResponse()

    End Sub

    ''' <summary>
    ''' Passes the request to the art review module's finalize step and sends its result.
    ''' </summary>
    Protected Sub finalizeReview()

        Dim oArtReview As New GALTEVIO.Modules.Project.ArtReview()

        oResponse = oArtReview.finalizeReview(oRequest)

        sendResponse()

    End Sub

End Class
