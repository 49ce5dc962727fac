' Serves the task route: GET reads one task by encrypted taskKey through LoadAPIDetail, DELETE
' removes a task from its project's schedule, and POST and PUT both hand the body to importEntries
' with the ProjectTasks import type. Each handler creates its own Schedule and RemoteObjectRequest
' from the inherited companyKey and userKey and reports through the inherited data, errors and
' error helpers; a request missing its key adds code -504.
Namespace WJAPP.API
''' <summary>
''' API endpoint for project schedule tasks (the "tasks" route). It loads a task by encrypted key,
''' creates and updates tasks through the EDI ProjectTasks import, and deletes a task from its
''' project's schedule when the server allows API deletes.
''' </summary>
Public Class Tasks : Inherits APIBase

    Sub New(ByVal path As String)
        Me.path = path
    End Sub

    Public Overrides Sub deleteHandler()
        If Not u.convertBoolean(u.getAppSetting("AllowAPIDeletes"), False) Then
            responseInvalid()
            Return
        End If

        Dim sched As New Schedule(True)
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Dim hTask As New ASObject
        Try
            ' Both taskKey and projectKey must be non-empty; each is decrypted and sent to
            ' Schedule.deleteData, so a task key alone deletes nothing.
            If u.OverrideBlank(request.QueryString("taskKey")).Length > 0 And u.OverrideBlank(request.QueryString("projectKey")).Length > 0 Then
                req.addParam("taskKey", Decrypt(request.QueryString("taskKey")))
                req.addParam("projectKey", Decrypt(request.QueryString("projectKey")))
                Dim resp As ASObject = sched.deleteData(req)
                ' accessDenied is read only after deleteData has run; when it is False, success is
                ' reported.
                If sched.accessDenied Then
                    appendAccessDenied("task")
                Else
                    hTask.Add("message", "Task Deleted.")
                    appendSuccess(hTask)
                End If
            Else
                errors.Add("-504")
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500, 0)
        End Try
    End Sub

    Public Overrides Sub getHandler()
        Try
            If u.OverrideBlank(request.QueryString("taskKey")).Length > 0 Then
                Dim detailResult = LoadAPIDetail(Decrypt(request.QueryString("taskKey")))
                If detailResult.Status = APIEntityDetailStatus.Allowed Then
                    data.Add("task", detailResult.Record)
                ElseIf detailResult.Status = APIEntityDetailStatus.AccessDenied Then
                    appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                    ' Setting the status on the response as well makes the client see 403 here and
                    ' 404 below.
                    APIBase.setupResponse(context, StatusCodes.FORBIDDEN, 0, "application/json")
                Else
                    appendError("Task not found.", "", 0, StatusCodes.NOT_FOUND)
                    APIBase.setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                End If
            Else
                errors.Add("-504")
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Loads one task with its assignments for the API (also for approvals through
    ''' APIEntityDetailService): denied, not-found or allowed with the task, keys camel-cased.
    ''' </summary>
    Friend Function LoadAPIDetail(ByVal key As Long) As APIEntityDetailResult
        Dim sched As New Schedule(True)
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        req.addParam("taskKey", key)
        Dim resp As ASObject = sched.getTask(req)
        ' Denial is tested before the response, so it wins over an empty or failed response.
        If sched.accessDenied Then Return APIEntityDetailResult.DeniedResult("tasks", key)
        ' The OrElse chain makes sure resp and its data entry exist before indexing; a task entry
        ' that is missing or not an ASObject means not found.
        If resp Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(resp) OrElse Not resp.ContainsKey("data") OrElse Not TypeOf resp("data")("task") Is ASObject Then
            Return APIEntityDetailResult.NotFoundResult("tasks", key)
        End If
        Return APIEntityDetailResult.AllowedResult("tasks", key, camelCaseASObject(resp("data")("task")))
    End Function

    Public Overrides Sub postHandler()
        ' POST and PUT make the same call; TaskKey is the key field handed to the import, and task
        ' the element name the GET response also uses.
        importEntries(WJAPP.Framework.EDI.ImportType.ProjectTasks, "task", "TaskKey")
    End Sub

    Public Overrides Sub putHandler()
        importEntries(WJAPP.Framework.EDI.ImportType.ProjectTasks, "task", "TaskKey")
    End Sub
End Class
End Namespace
