' Exposes webhook subscriptions through REST-style handlers. GET lists a company's hooks, POST
' registers or updates them in batches, DELETE removes one, and PUT always answers with an error.
' Hook keys go out encrypted and are decrypted again before they reach the stored procedures.
' updateHook turns event names such as "task_add" into an entity and a one-letter action code, and
' getHookList maps them back, so the two tables must change together. Every database call shares
' the inherited d object and clears its parameters first, so its results are only valid until the
' next call.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports MELVOTRO


Namespace WJAPP.API
Public Class Hooks
    Inherits APIBase
    Sub New(companyKey As Long, userKey As Long)
        Me.companyKey = companyKey
        Me.userKey = userKey
    End Sub
    ''' <summary>
    ''' The path is kept for deleteHandler, which splits it on "/" and reads the last segment as a
    ''' possible hook identifier.
    ''' </summary>
    Sub New(path As String)
        Me.path = path
    End Sub
    Public Overrides Sub deleteHandler()
        ''----------------------------------------------------------------------
        '' delete a hook. tough using the zapier example of /api/hooks/123
        '' we'll just drop the last /<data> entry which in this case would be 123
        '' if it's an alphanumeric (well updated and stored in API security table in the dal's we will save it)
        '' then this is for use if we allow a delete in the future, alphanumeric, or if they didn't supply
        '' the number as part of their response (somewhere further up the chain of event) we won't remove //hooks to be sure
        '' just a misconfig that would call for an update if that's ever relevant
        ''----------------------------------------------------------------------
        Dim err As New ASObject
        ' For "/api/hooks/abc" the segments are "", "api", "hooks", "abc", so v(v.Length - 1) is
        ' "abc".
        Dim v As Array = u.OverrideBlank(path).Split("/"c)
        Dim success As New ASObject
        Dim apiHookKey As String
        Try
            ' If decryption throws, the request ends with an error here and the path is never
            ' examined.
            apiHookKey = Decrypt(u.OverrideBlank(request("apiHookKey")))
        Catch ex As Exception
            log("error:" & ex.Message & ", Stack Trace:" & ex.StackTrace, context.Request.HttpMethod, True)
            err.Clear()
            err.Add("error", "invalid apihookkey: " & ex.Message)
            appendError(err)
            Return
        End Try
        If apiHookKey.Length > 0 Then
            ' The raw encrypted request value is passed on, not apiHookKey, because deleteHook
            ' decrypts its argument itself. Passing the decrypted key would decrypt it twice.
            deleteHook(u.OverrideBlank(request("apiHookKey")))
            success.Add("apiHookKey", Encrypt(apiHookKey))
            appendSuccess(success)
        Else
            ' A plain number such as the 123 in "/api/hooks/123" is refused. Identifiers in the
            ' path are only accepted in encrypted form.
            If IsNumeric(v(v.Length - 1)) Then
                err.Clear()
                err.Add("error", "expecting an alphanumeric key")
                appendError(err)
            Else
                ' A path that ends in "hooks" (compared in lower case) carries no identifier at
                ' all, so there is nothing to delete.
                If v(v.Length - 1).ToString.ToLower = "hooks" Then
                    err.Clear()
                    err.Add("error", "missing hook key or hook identifier to delete")
                    appendError(err)
                Else
                    Try
                        ' The segment is decrypted only to check that it yields a number. The
                        ' still-encrypted segment is what goes to deleteHook and back to the
                        ' caller. A decryption failure is caught below and reported under its own
                        ' error key.
                        If IsNumeric(Decrypt(v(v.Length - 1))) Then
                            deleteHook(v(v.Length - 1))
                            success.Add("apiHookKey", v(v.Length - 1))
                            appendSuccess(success)
                        Else
                            err.Clear()
                            err.Add("error", responseErrors(CType("-600", Integer), "hooks", Nothing))
                            appendError(err)
                        End If
                    Catch ex As Exception
                        log("error:" & ex.Message & ", Stack Trace:" & ex.StackTrace, context.Request.HttpMethod, True)
                        err.Clear()
                        err.Add("legacy zapier error", "invalid legacy apihookkey: " & ex.Message)
                        appendError(err)
                    End Try
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' The hook list is placed in data under "hooks". Any exception becomes an error entry with
    ''' code 500 instead of escaping the handler.
    ''' </summary>
    Public Overrides Sub getHandler()
        Try
            Try
                data.Add("hooks", getHookList(MyBase.companyKey))
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, "", 500L, Nothing)
            End Try
        Finally
        End Try
    End Sub

    ''' <summary>
    ''' Runs sptApiHookGet for the company and builds one ASObject per row, translating the stored
    ''' Entity and Action columns back into the event names that updateHook accepts.
    ''' </summary>
    Public Function getHookList(companyKey As Long) As ArrayList

        d.RemoveParameters(False)
        d.AddParameter("CompanyKey", companyKey, 0, 0)
        Dim dt As DataTable = d.ExecuteDataTable("sptApiHookGet")
        Dim hooks As New ArrayList
        For Each rw In dt.Rows
            Dim hook As New ASObject
            ' The key is encrypted so clients only ever hold the form that updateHook and
            ' deleteHook decrypt.
            hook.Add("apiHookKey", Encrypt(rw("ApiHookKey")))
            hook.Add("target_url", rw("Url"))
            hook.Add("userToken", rw("UserToken"))
            hook.Add("active", rw("Active"))
            ' Entity is compared in lower case, so its case in the table does not matter. An
            ' entity with no matching case produces a hook with no "event" entry. For example,
            ' Entity "tTask" with Action "U" gives "task_" & "update" = "task_update", while
            ' entities like "tproject_status_update" ignore Action.
            Select Case u.OverrideBlank(rw("Entity")).ToLower
                Case "tactivity" : hook.Add("event", "activity_" & getAction(rw("Action")))
                Case "tcompany" : hook.Add("event", "company_" & getAction(rw("Action")))
                Case "tuser" : hook.Add("event", "contact_" & getAction(rw("Action")))
                Case "tlead" : hook.Add("event", "opportunity_" & getAction(rw("Action")))
                Case "tproject" : hook.Add("event", "project_" & getAction(rw("Action")))
                Case "tproject_status_update" : hook.Add("event", "project_status_update")
                Case "ttask" : hook.Add("event", "task_" & getAction(rw("Action")))
                Case "ttask_update" : hook.Add("event", "task_update")
                Case "ttask_complete" : hook.Add("event", "task_complete")
                Case "ttask_completedate" : hook.Add("event", "task_complete_date_" & getAction(rw("Action")))
                Case "ttask_status" : hook.Add("event", "task_status_" & getAction(rw("Action")))
                Case "ttaskuser" : hook.Add("event", "taskUser_" & getAction(rw("Action")))
                Case "trequest_reject" : hook.Add("event", "project_request_reject")
                Case "tuserlead" : hook.Add("event", "lead_" & getAction(rw("Action")))
                Case "ttodo" : hook.Add("event", "todo_" & getAction(rw("Action")))
                Case "tbrainlog" : hook.Add("event", "trainer_login")
                Case "tprojectteam" : hook.Add("event", "project_teams_" & getAction(rw("Action")))
                Case "tdiary" : hook.Add("event", "project_conversation_" & getAction(rw("Action")))
            End Select
            hooks.Add(hook)
        Next
        Return hooks
    End Function

    ''' <summary>
    ''' Reverses the I/U/D codes written by updateHook. Any other code returns an empty string, so
    ''' the event ends with a bare underscore, e.g. "task_".
    ''' </summary>
    Private Function getAction(val As String) As String
        Select Case val
            Case "I" : Return "add"
            Case "U" : Return "update"
            Case "D" : Return "delete"
            Case Else : Return ""
        End Select
    End Function
    ''' <summary>
    ''' Expects parms("array") to hold between 1 and 100 hooks. More than 100 gives error -700 and
    ''' none gives -701. Within a valid batch, each item is handled on its own: an item missing
    ''' target_url or event records a -600 error and is skipped, and the rest are still processed.
    ''' </summary>
    Public Overrides Sub postHandler()
        Dim resp As DAL
        Dim rs As New RemoteObjectRequest(companyKey, userKey)
        Dim errors As New ASObject
        If parms("array").Length > 100 Then
            errors.Clear()
            errors.Add("error", responseErrors(CType("-700", Integer), "hooks", Nothing))
            appendError(errors)
        ElseIf parms("array").Length = 0 Then
            errors.Clear()
            errors.Add("error", responseErrors(CType("-701", Integer), "hooks", Nothing))
            appendError(errors)
        Else
            For Each hook In parms("array")
                If u.OverrideBlank(hook("target_url")).Length = 0 Then
                    errors.Clear()
                    errors.Add("error", responseErrors(CType("-600", Integer), "hooks", Nothing))
                    appendError(errors)
                    Continue For
                End If
                If u.OverrideBlank(hook("event")).Length = 0 Then
                    errors.Clear()
                    errors.Add("error", responseErrors(CType("-600", Integer), "hooks", Nothing))
                    appendError(errors)
                    Continue For
                End If
                ' Nothing comes back for an unrecognised event; updateHook has already recorded
                ' that error and set the response status.
                resp = updateHook(hook)
                If resp Is Nothing Then Continue For
                ' A positive ReturnValue is taken as the hook's key. Otherwise the hook is
                ' reported as already existing, using the ApiHookKey output parameter, or 0 when
                ' that is null.
                If resp.ReturnValue > 0 Then
                    Dim sucess As New ASObject
                    sucess.Add("hookKey", Encrypt(resp.ReturnValue))
                    ' Results go into the inherited success collection, not the local object of
                    ' similar name.
                    success.Add(sucess)
                Else
                    Dim failed As New ASObject
                    failed.Add("hookKey", Encrypt(u.OverrideNull(resp.GetParameterValue("ApiHookKey"), 0L)))
                    failed.Add("message", "This hook already exists")
                    success.Add(failed)
                End If

            Next
        End If

    End Sub
    ''' <summary>
    ''' Maps item("event") to an entity and action, then inserts a new hook or updates an existing
    ''' one. It returns the shared d so the caller can read its results.
    ''' </summary>
    Public Function updateHook(item As Object) As DAL
        Dim ut As New GALTEVIO.Framework.Utilities
        Dim entity As String = ""
        Dim action As String = ""
        ' Matching is exact and case-sensitive, e.g. "taskUser_add" needs the capital U. An
        ' unknown event leaves both strings empty and falls to the error branch.
        Select Case ut.OverrideBlank(item("event"))
            Case "activity_add" : entity = "tActivity" : action = "I"
            Case "activity_update" : entity = "tActivity" : action = "U"
            Case "activity_delete" : entity = "tActivity" : action = "D"
            Case "company_add" : entity = "tCompany" : action = "I"
            Case "company_update" : entity = "tCompany" : action = "U"
            Case "company_delete" : entity = "tCompany" : action = "D"
            Case "contact_add" : entity = "tUser" : action = "I"
            Case "contact_update" : entity = "tUser" : action = "U"
            Case "contact_delete" : entity = "tUser" : action = "D"
            Case "lead_add" : entity = "tUserLead" : action = "I"
            Case "lead_update" : entity = "tUserLead" : action = "U"
            Case "opportunity_add" : entity = "tLead" : action = "I"
            Case "opportunity_update" : entity = "tLead" : action = "U"
            Case "opportunity_delete" : entity = "tLead" : action = "D"
            Case "project_add" : entity = "tProject" : action = "I"
            Case "project_request_reject" : entity = "tRequest_Reject" : action = "U"
            Case "project_status_update" : entity = "tProject_Status_Update" : action = "U"
            Case "project_update" : entity = "tProject" : action = "U"
            Case "project_delete" : entity = "tProject" : action = "D"
            Case "task_add" : entity = "tTask" : action = "I"
            Case "task_update" : entity = "tTask" : action = "U"
            Case "task_complete" : entity = "tTask_Complete" : action = "U"
            Case "task_complete_date_update" : entity = "tTask_CompleteDate" : action = "U"
            Case "task_status_update" : entity = "tTask_Status" : action = "U"
            Case "task_delete" : entity = "tTask" : action = "D"
            Case "taskUser_add" : entity = "tTaskUser" : action = "I"
            Case "taskUser_delete" : entity = "tTaskUser" : action = "D"
            Case "todo_add" : entity = "tTodo" : action = "I"
            Case "todo_update" : entity = "tTodo" : action = "U"
            Case "todo_delete" : entity = "tTodo" : action = "D"
            Case "trainer_login" : entity = "tBrainLog" : action = "I"
            Case "project_teams_add" : entity = "tProjectTeam" : action = "I"
            Case "project_teams_update" : entity = "tProjectTeam" : action = "U"
            Case "project_teams_delete" : entity = "tProjectTeam" : action = "D"
            Case "project_conversation_add" : entity = "tDiary" : action = "I"
            Case "project_conversation_update" : entity = "tDiary" : action = "U"
            Case "project_conversation_delete" : entity = "tDiary" : action = "D"
        End Select
        If action.Length > 0 And entity.Length > 0 Then
            ' A supplied apiHookKey that decrypts to a value above 0 selects an update of that
            ' hook. Otherwise a new hook is inserted.
            If ut.OverrideBlank(Decrypt(ut.OverrideBlank(item("apiHookKey"))), 0L, "") > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("ApiHookKey", Decrypt(item("apiHookKey")), 0, 0)
                d.AddParameter("UserKey", userKey, 0, 0)
                d.AddParameter("CompanyKey", companyKey, 0, 0)
                d.AddParameter("Url", item("target_url"), 0, 0)
                d.AddParameter("Entity", entity, 0, 0)
                d.AddParameter("Action", action, 0, 0)
                d.AddParameter("APIAccessToken", apiAccessToken, 0, 0)
                ' When the item has no userToken, the inherited userToken is stored instead.
                d.AddParameter("UserToken", ut.OverrideBlank(item("userToken"), userToken), 0, 0)
                ' Active is only sent on update; the insert call never passes it.
                d.AddParameter("Active", item("active"), 0, 0)
                d.ExecNonQuery("sptApiHookUpdate")
            Else
                d.RemoveParameters(False)
                d.AddParameter("UserKey", userKey, 0, 0)
                d.AddParameter("CompanyKey", companyKey, 0, 0)
                d.AddParameter("Url", item("target_url"), 0, 0)
                d.AddParameter("Entity", entity, 0, 0)
                d.AddParameter("Action", action, 0, 0)
                d.AddParameter("APIAccessToken", apiAccessToken, 0, 0)
                d.AddParameter("UserToken", ut.OverrideBlank(item("userToken"), userToken), 0, 0)
                ' This output parameter receives the inserted key. postHandler reads it when
                ' ReturnValue is not positive.
                d.AddParameter("ApiHookKey", SqlDbType.Int, ParameterDirection.Output)
                d.ExecNonQuery("sptApiHookInsert")
            End If
            Return d
        Else
            appendError("invalid event", "", 0L, Nothing)
            ' The whole response is marked 400 Bad Request, even when other items in the batch
            ' succeed.
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Takes the key in encrypted form and decrypts it before calling sptApiHookDelete, together
    ''' with the company key.
    ''' </summary>
    Public Function deleteHook(apiHookKey As String) As DAL
        apiHookKey = Decrypt(apiHookKey)
        d.RemoveParameters(False)
        d.AddParameter("CompanyKey", companyKey, 0, 0)
        d.AddParameter("ApiHookKey", apiHookKey, 0, 0)
        d.ExecNonQuery("sptApiHookDelete")
        Return d
    End Function

    ''' <summary>
    ''' PUT is not supported. It always answers with error -700, the same code used for an oversized
    ''' POST batch.
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim err As New ASObject
        err.Add("error", responseErrors(CType("-700", Integer), "hooks", Nothing))
        appendError(err)
    End Sub
End Class
End Namespace
