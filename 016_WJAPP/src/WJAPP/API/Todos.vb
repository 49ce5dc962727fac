Namespace WJAPP.API
''' <summary>
''' API endpoint for to-dos (the "todos" route). It loads a to-do by encrypted activity key, creates
''' and updates to-dos through the EDI Todos import, and deletes one when the server allows API
''' deletes.
''' </summary>
Public Class Todos : Inherits APIBase

    Sub New(ByVal path As String)
        Me.path = path
    End Sub

    Public Overrides Sub deleteHandler()
        ' A missing or unreadable AllowAPIDeletes setting converts to False, so the request is
        ' refused before the key is read.
        If Not u.convertBoolean(u.getAppSetting("AllowAPIDeletes"), False) Then
            responseInvalid()
            Return
        End If

        Dim todo As New WJAPP.Modules.Project.ToDo(True)
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Dim hTodo As New ASObject
        Try
            If u.OverrideBlank(request.QueryString("activityKey")).Length > 0 Then
                req.addParam("ActivityKey", Decrypt(request.QueryString("activityKey")))
                todo.delete(req)
                hTodo.Add("message", "To-do Deleted.")
                appendSuccess(hTodo)
            Else
                errors.Add("-504")
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500, 0)
        End Try
    End Sub

    Public Overrides Sub getHandler()
        Dim todo As New WJAPP.Modules.Project.ToDo(True)
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Try
            If u.OverrideBlank(request.QueryString("activityKey")).Length > 0 Then
                req.addParam("activityKey", Decrypt(request.QueryString("activityKey")))
                Dim resp As ASObject = todo.loadToDoEditModule(req)
                ' accessDenied is checked before the response, so denial wins over an empty or
                ' failed load.
                If todo.accessDenied Then
                    appendAccessDenied("todo")
                ElseIf resp Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(resp) OrElse Not resp.ContainsKey("data") Then
                    appendError("To-do not found.", "", 0, StatusCodes.NOT_FOUND)
                    APIBase.setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                Else
                    data.Add("todo", camelCaseASObject(resp("data")("todo")))
                End If
            Else
                errors.Add("-504")
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500, 0)
        End Try
    End Sub

    Public Overrides Sub postHandler()
        ' ActivityKey is the key field for the import; POST and PUT make the same call.
        importEntries(WJAPP.Framework.EDI.ImportType.Todos, "todo", "ActivityKey")
    End Sub

    Public Overrides Sub putHandler()
        importEntries(WJAPP.Framework.EDI.ImportType.Todos, "todo", "ActivityKey")
    End Sub
End Class
End Namespace
