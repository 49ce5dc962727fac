' Serves the conversations API, where conversations are diary activities, over the HTTP verbs. A
' GET picks a case from the last path segment: a filtered search, a recent list, or one record
' looked up by its encrypted conversationKey after an access check. POST and PUT send each item of
' the posted array through an EDI import in Conversations mode, with addDiaryFields mapping
' camelCase request names onto import field names. DELETE removes activities by decrypted key. The
' three write handlers share the same batch limits of 1 to 100 items. They report each processed
' item separately through appendSuccess or appendError, so a failing item does not stop the rest.
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules
Imports WJAPP.Framework

Namespace WJAPP.API


    Public Class Conversations
        Inherits APIBase
        ''' <summary>
        ''' Keeps the request path so getHandler can choose its case from the path's final segment.
        ''' </summary>
        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub

        Public Overrides Sub getHandler()
            Dim diaryKey As Long = 0
            ' The final segment is lowercased, so a path ending "/Search" still matches "search".
            ' Any other ending, including a bare collection path, falls through to the
            ' single-record lookup.
            Dim s As Array = u.OverrideBlank(path).Split("/")
            Select Case s(s.Length - 1).ToLower
                Case "search"

                    ' Search runs only when the query string carries keys; otherwise nothing is
                    ' added to data and the response carries no conversation list.
                    If request.QueryString.HasKeys = True Then
                        Dim startRow As Long = 0
                        Dim ao As New Modules.CM.Opportunity(True)
                        Dim r As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                        ' The remaining filters come straight from the query string; mode falls
                        ' back to "today" when it is absent or blank.
                        r.addParam("CurrentDate", u.OverrideBlank(request.QueryString("date"), Now, ""))

                        r.addParam("mode", u.OverrideBlank(request.QueryString("mode"), "today"))
                        r.addParam("dateUpdated", u.OverrideBlank(request.QueryString("dateUpdated")))
                        r.addParam("projectNumber", u.OverrideBlank(request.QueryString("projectNumber")))
                        Dim Result As ASObject = ao.loadActivities(r)
                        Dim diaryDT As DataTable = CType(Result("data")("activities"), DataTable)
                        Dim al As New ArrayList
                        ' QueryString lookups ignore key case, so this matches the projectNumber
                        ' value passed above. With a project number, the whole activity table is
                        ' converted generically and keeps its own column names. Without one, each
                        ' row is reduced to five fields with the key encrypted.
                        If u.OverrideBlank(request.QueryString("ProjectNumber")).Length > 0 Then
                            data.Add("conversation", getArrayListFromDataTable(diaryDT))
                        Else


                            For Each drDiary As Object In diaryDT.Rows
                                Dim item As New ASObject
                                item.Add("conversationKey", Encrypt(u.OverrideBlank(drDiary("ActivityKey"))))
                                item.Add("companyName", u.OverrideBlank(drDiary("CompanyName")))


                                ' A blank activity date is sent as an empty string instead of the
                                ' raw column value.
                                If u.OverrideBlank(drDiary("ActivityDate")).Length > 0 Then
                                    item.Add("activityDate", drDiary("ActivityDate"))
                                Else
                                    item.Add("activityDate", "")
                                End If
                                item.Add("subject", u.OverrideBlank(drDiary("Subject")))
                                item.Add("notes", u.OverrideBlank(drDiary("Notes")))

                                al.Add(item)
                            Next


                            data.Add("conversation", al)
                        End If
                    End If

                ' Lists recent diary activities. The fields map renames the ActivityKey column to
                ' conversationKey in each output row.
                Case "recent"
                    Dim ao As New Modules.Projects.Diary
                    Dim r As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                    r.addParam("ActivityEntity", "Diary")
                    Dim Result As ASObject = ao.getRecentConversations(r)
                    Dim drDiary As DataTable = CType(Result("data")("activities"), DataTable)
                    Dim al As New ArrayList
                    Dim fields As New ASObject
                    fields.Add("ActivityKey", "conversationKey")
                    al = getArrayListFromDataTable(drDiary, Nothing, fields)
                    data.Add("conversation", al)
                Case Else
                    Try

                        ' The lookup acts only when a non-empty conversationKey is supplied;
                        ' otherwise data is left unchanged and no error is raised.
                        If request.QueryString.HasKeys = True Then
                            If request.QueryString("conversationKey") IsNot Nothing Then
                                If request.QueryString("conversationKey").Length > 0 Then
                                    ' The decrypted key must pass the tActivity rights check
                                    ' before getDiary runs, because getDiary itself checks
                                    ' nothing. Any exception from decrypting, checking or loading
                                    ' is caught below and reported as a 500 carrying its message.
                                    diaryKey = Decrypt(request.QueryString("conversationKey"))
                                    Dim accessRights As New GALTEVIO.Framework.Rights(userKey, companyKey, True)
                                    If accessRights.checkAccess(companyKey, "tActivity", diaryKey, "", True, False, False, "") Then
                                        ' Replaces data wholesale with the wrapper that holds the
                                        ' single conversation.
                                        data = getDiary(diaryKey)
                                    Else
                                        appendError("Access denied", "", 403, 0)
                                    End If
                                End If
                            End If
                        Else
                        End If


                    Catch ex As Exception
                        appendError("Unknown error: " & ex.Message, "", 500, 0)
                    End Try
            End Select
        End Sub

        ''' <summary>
        ''' Loads one activity through the Activity module's edit loader and wraps its camel-cased
        ''' fields under "conversation". Both callers run the access check first.
        ''' </summary>
        Private Function getDiary(lDiaryKey As Object) As ASObject

            Dim item As New ASObject
            Dim r As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim ao As New Modules.CM.Activity

            r.clearParams()
            r.addParam("activityKey", lDiaryKey)
            Dim result As ASObject = ao.loadEditModule(r)
            Dim i As ASObject = result("data")("activity")
            item.Add("conversation", camelCaseASObject(i))

            Return item
        End Function

        ''' <summary>
        ''' Yields one of three results for an activity key: denied when the rights check fails, not
        ''' found when no usable record comes back, otherwise allowed with the camel-cased record.
        ''' </summary>
        Friend Function LoadAPIDetail(activityKey As Long) As APIEntityDetailResult

            ' Check that access is allowed on this conversation before returning the details to the requester
            Dim r As New GALTEVIO.Framework.Rights(userKey, companyKey, True)
            If Not r.checkAccess(companyKey, "tActivity", activityKey, "", True, False, False, "") Then
                Return APIEntityDetailResult.DeniedResult("conversations", activityKey)
            Else
                Dim rDiary As ASObject = getDiary(activityKey)
                ' getDiary always adds the "conversation" key, so in practice the inner test
                ' decides. A value that is not an ASObject, or one with no entries, counts as not
                ' found.
                If rDiary Is Nothing OrElse Not rDiary.ContainsKey("conversation") Then
                    Return APIEntityDetailResult.NotFoundResult("conversations", activityKey)
                Else
                    Dim drDiary As ASObject = TryCast(rDiary("conversation"), ASObject)
                    If drDiary Is Nothing OrElse drDiary.Count = 0 Then
                        Return APIEntityDetailResult.NotFoundResult("conversations", activityKey)
                    Else
                        Return APIEntityDetailResult.AllowedResult("conversations", activityKey, drDiary)
                    End If
                End If
            End If
        End Function

        ''' <summary>
        ''' Creates new conversations. Each array item needs a subject and is imported as a new
        ''' activity.
        ''' </summary>
        Public Overrides Sub postHandler()

            Me.log("Inside post handler", context.Request.HttpMethod, False)
            Dim e As New EDI(EDI.ImportType.Conversations, companyKey, userKey)
            Dim errorResponse As New ASObject
            Dim sendFields As New ASObject


            ' The whole batch is refused before any item is processed. For example, 101 items give
            ' code -500 with status 429, and an empty array gives -501 with status 400.
            If parms("array").Length > 100 Then
                errorResponse.Clear()
                errorResponse.Add("error", responseErrors("-500", "activity", 0))
                appendError(errorResponse)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")

            ElseIf (parms("array").Length = 0) Then
                errorResponse.Clear()
                errorResponse.Add("error", responseErrors("-501", "activity", 0))
                appendError(errorResponse)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Else
                For Each item In CType(parms("array"), ICollection)

                    ' An item without a subject gets error -502 and is skipped; later items still
                    ' run.
                    If u.OverrideBlank(item("subject")).Length = 0 Then

                        errorResponse.Clear()
                        errorResponse.Add("error", responseErrors("-502", "activity", 0))
                        appendError(errorResponse)
                        Continue For
                    End If

                    errorResponse.Clear()
                    sendFields.Clear()

                    ' Setting AddActivity to 1 marks the item as a new activity for the import.
                    ' The same flag decides insert or update in putHandler.
                    addField(sendFields, item, "AddActivity", "addActivity", False, 1)
                    addDiaryFields(sendFields, item)


                    ' The import result serves both outcomes. A positive ActivityKey means
                    ' success; OverrideBlank's 0L fallback makes a missing or blank key count as
                    ' failure.
                    errorResponse = e.ProcessData(sendFields, True)

                    If u.OverrideBlank(errorResponse("ActivityKey"), 0L, "") > 0 Then
                        Dim successResponse As New ASObject
                        ' On success the new key goes out encrypted, together with the item as it
                        ' was posted.
                        successResponse.Add("conversationKey", Encrypt(errorResponse("ActivityKey")))
                        successResponse.Add("data", item)
                        appendSuccess(successResponse)

                    Else
                        Dim errorResponse2 As New ASObject
                        ' Relies on the import returning at least one entry under "errors"
                        ' whenever no ActivityKey comes back. Only the first message is reported.
                        errorResponse2.Add("error", errorResponse("errors")(0)("message").ToString)
                        appendError(errorResponse2)
                    End If

                Next

            End If

        End Sub


        ''' <summary>
        ''' Upserts conversations. An item without a conversationKey is flagged AddActivity and
        ''' created; one with a key is passed to the import as an update. Unlike POST, no subject is
        ''' required here.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim e As New EDI(EDI.ImportType.Conversations, companyKey, userKey)
            Dim errorResponse As New ASObject
            Dim sendFields As New ASObject
            Dim successResponse As New ASObject
            Me.log("Inside put Handler", context.Request.HttpMethod, False)
            If parms("array").Length > 100 Then
                errorResponse.Clear()
                errorResponse.Add("error", responseErrors("-500", "activity", 0))
                appendError(errorResponse)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")

            ElseIf parms("array").Length = 0 Then
                errorResponse.Clear()
                errorResponse.Add("error", responseErrors("-501", "activity", 0))
                appendError(errorResponse)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")

            Else

                For Each item In CType(parms("array"), ICollection)
                    errorResponse.Clear()
                    sendFields.Clear()
                    successResponse = New ASObject
                    ' Len returns 0 for Nothing, so a missing key and an empty key both lead to
                    ' creation.
                    If Len(item("conversationKey")) = 0 Then
                        addField(sendFields, item, "AddActivity", "addActivity", False, 1)
                    End If
                    addField(sendFields, item, "ActivityKey", "conversationKey", True, Nothing)
                    addDiaryFields(sendFields, item)
                    errorResponse = e.ProcessData(sendFields, True)
                    ' Success here depends on whether an "errors" entry is present, not on a
                    ' positive key. An item can therefore report a conversationKey and an error
                    ' together.
                    If errorResponse.ContainsKey("ActivityKey") Then
                        successResponse.Add("conversationKey", Encrypt(errorResponse("ActivityKey")))
                    End If
                    If errorResponse.ContainsKey("errors") Then
                        ' Copies the item's gridKey into the handler-level gridKey before the
                        ' error is built. The value is not reset, so it carries over to later
                        ' items that bring none.
                        If u.OverrideBlank(item("gridKey")).Length > 0 Then
                            gridKey = CType(item("gridKey"), String)
                        End If
                        successResponse.Add("error", responseErrors(errorResponse, "company", StatusCodes.BAD_REQUEST))
                        appendError(successResponse)
                    Else
                        successResponse.Add("data", item)
                        appendSuccess(successResponse)
                    End If

                Next
            End If
        End Sub


        ''' <summary>
        ''' Deletes conversations one by one through the Activity module and reports each outcome
        ''' separately.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            Me.log("Inside delete handler", context.Request.HttpMethod, False)
            Dim a As New Modules.CM.Activity
            Dim r As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim errorResponse As New ASObject
            If parms("array").Length > 100 Then
                errorResponse.Clear()
                errorResponse.Add("error", responseErrors("-500", "activity", 0))
                appendError(errorResponse)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")

            ElseIf (parms("array").Length = 0) Then
                errorResponse.Clear()
                errorResponse.Add("error", responseErrors("-501", "activity", 0))
                appendError(errorResponse)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")

            Else

                ' The module's userKey is set once before the loop and serves every deletion in
                ' the batch.
                a.userKey = userKey
                For Each item In CType(parms("array"), ICollection)
                    ' A missing or blank conversationKey gets error -503 and the item is skipped.
                    If u.OverrideBlank(item("conversationKey")).Length() = 0 Then
                        errorResponse.Clear()
                        errorResponse.Add("error", responseErrors("-503", "activity", 0))
                        appendError(errorResponse)
                        Continue For
                    End If

                    If u.OverrideBlank(item("conversationKey")).Length > 0 Then
                        ' The encrypted key is decrypted to the numeric activity key. A successful
                        ' delete echoes it re-encrypted under "diaryKey" rather than
                        ' "conversationKey".
                        Dim diaryKey As Long = Decrypt(item("conversationKey"))
                        If a.deleteActivityByKey(diaryKey, userKey, companyKey) Then

                            Dim response As New ASObject
                            response.Add("diaryKey", Encrypt(diaryKey))
                            appendSuccess(response)
                        Else

                            Dim response As New ASObject
                            response.Add("error", "Conversation could not be deleted")
                            appendError(response)

                        End If
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' Copies request fields onto the import record shared by POST and PUT. Each addField call
        ''' pairs an import field name with the camelCase request name. Callers clear the record
        ''' before each item, so nothing carries over between items.
        ''' </summary>
        Private Sub addDiaryFields(activity As ASObject, item As ASObject)

            ' The indexer sets isImport whether or not the key already exists.
            activity("isImport") = isImport
            addField(activity, item, "ParentActivityKey", "parentConversationKey", True, Nothing)
            addField(activity, item, "RootActivityKey", "rootConversationKey", True, Nothing)
            addField(activity, item, "Private", "private", False, 0)
            addField(activity, item, "Subject", "subject", False, Nothing)

            addField(activity, item, "LinkedCompany", "linkedCompany", False, Nothing)
            addField(activity, item, "ContactCompanyKey", "contactCompanyKey", True, Nothing)
            addField(activity, item, "LinkedContact", "linkedContact", False, Nothing)
            addField(activity, item, "ContactKey", "contactKey", True, Nothing)

            addField(activity, item, "LinkedLead", "linkedLead", False, Nothing)
            addField(activity, item, "OpportunityKey", "opportunityKey", True, Nothing)
            addField(activity, item, "LinkedUserLead", "linkedUserLead", False, Nothing)
            addField(activity, item, "UserLeadKey", "leadKey", True, Nothing)

            ' ProjectKey, TaskKey and AssignedUserKey each have two addField calls: first the
            ' readable source (projectNumber, taskID, assignedUser), then the key source
            ' (projectKey, taskKey, assignedUserKey).
            addField(activity, item, "ProjectKey", "projectNumber", False, Nothing)
            addField(activity, item, "ProjectKey", "projectKey", True, Nothing)
            addField(activity, item, "TaskKey", "taskID", False, Nothing)
            addField(activity, item, "TaskKey", "taskKey", True, Nothing)

            addField(activity, item, "CMFolderKey", "cmFolderKey", True, Nothing)
            addField(activity, item, "StandardActivityKey", "standardActivityKey", True, Nothing)
            addField(activity, item, "ActivityTypeKey", "activityType", False, Nothing)

            addField(activity, item, "AssignedUserKey", "assignedUser", False, Nothing)
            addField(activity, item, "AssignedUserKey", "assignedUserKey", True, Nothing)
            addField(activity, item, "VisibleToClient", "visibleToClient", False, Nothing)

            addField(activity, item, "Outcome", "outcome", False, Nothing)
            addField(activity, item, "ActivityDate", "diaryDate", False, Nothing)

            addField(activity, item, "StartTime", "startTime", False, Nothing)
            addField(activity, item, "EndTime", "endTime", False, Nothing)

            addField(activity, item, "ReminderMinutes", "reminderMinutes", False, Nothing)
            addField(activity, item, "Completed", "completed", False, 0)
            addField(activity, item, "DateCompleted", "dateCompleted", False, Nothing)

            addField(activity, item, "Notes", "notes", False, Nothing)

            addField(activity, item, "GLCompanyKey", "glCompanyID", False, Nothing)

            addField(activity, item, "OverrideFromEmail", "overrideFromEmail", False, Nothing)
            ' The originator is always the calling user and is never taken from the request.
            ' Because the record is cleared before each item, this Add never meets an existing
            ' key.
            activity.Add("OriginatorUserKey", userKey)

            ' Adds the item's custom-field values for the Activity entity, using the
            ' "CF_Activity_" and "CF" prefixes given here.
            addCustomFields("Activity", "CF_Activity_", activity, item, "CF", "CustomFieldKey", 0L)

        End Sub


    End Class

End Namespace
