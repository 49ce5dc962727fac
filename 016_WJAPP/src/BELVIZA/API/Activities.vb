' Exposes CRUD-style HTTP handlers for activity records, one method per verb, built on the base
' class's shared request state (parms, request, data, errors, companyKey, userKey) and response
' helpers. Batch verbs (POST, PUT, DELETE) read a list from parms("array"), reject it whole when
' it is empty or holds more than 100 entries, and otherwise report a success or error per item
' through appendSuccess and appendError. POST and PUT map each item onto import column names in
' addActivityFields and hand it to an EDI activities import, while DELETE calls the activity
' module directly. GET routes on the last path segment to a search list, a recent list or a single
' record shaped by generateActivityResponse.
Namespace WJAPP.API
''' <summary>
''' Handler for the activities endpoint; the base class is expected to dispatch each HTTP verb to
''' the matching overridden handler.
''' </summary>
Public Class Activities
    Inherits APIBase
   
    ''' <summary>
    ''' The stored path is what getHandler splits to pick between search, recent and single-record
    ''' lookups.
    ''' </summary>
    Public Sub New(ByVal path As String) 
        Me.path = path
    End Sub

    ''' <summary>
    ''' Deletes each listed activity independently, so one bad or undeletable item adds an error
    ''' entry without stopping the rest of the batch.
    ''' </summary>
    Public Overrides Sub deleteHandler()
        log("Inside delete handler", context.Request.HttpMethod, False)
        Dim cm As New modules.CM.Activity
        Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim err As New com.TheSilentGroup.fluorine.ASObject
        ' The same three-way size check opens every batch handler: more than 100 items answers 429
        ' with code -500, zero items answers 400 with -501, and only 1 to 100 items are processed.
        If parms("array").Length > 100 Then
            err.Clear()
            err.Add("error", responseErrors("-500", "activity", Nothing))
            appendError(err)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
        ElseIf parms("array").Length = 0 Then
            err.Clear()
            err.Add("error", responseErrors("-501", "activity", Nothing))
            appendError(err)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
        Else
            ' Set once before the loop because every delete in the batch runs as the same caller.
            cm.userKey = userKey
            For Each item In parms("array")
                ' Items without an activityKey get error -503 and are skipped rather than failing
                ' the whole request.
                If u.OverrideBlank(item("activityKey")).length = 0
                    err.clear
                    err.add("error", responseErrors("-503", "activity", Nothing))
                    appendError(err)
                    Continue For
                End If
                Dim activityKey As Long

                If u.OverrideBlank(item("activityKey")).length > 0
                    ' Incoming keys are in encrypted form and are turned back into the numeric key
                    ' before the module call.
                    activityKey = Decrypt(item("activityKey"))
                End If

                ' The delete is scoped by both userKey and companyKey, and its Boolean result
                ' alone decides between the success entry and the fixed failure message.
                If cm.deleteActivityByKey(activityKey, userKey, companyKey) Then
                    Dim deleted As New com.TheSilentGroup.fluorine.ASObject
                    ' The success entry echoes the key re-encrypted, so the client sees the same
                    ' form of key it sent.
                    deleted.Add("activityKey",Encrypt(activityKey))
                    appendSuccess(deleted)

                Else
                    Dim err1 As New com.TheSilentGroup.fluorine.ASObject
                    err1.Add("error", "Activity could not be deleted")
                    appendError(err1)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Routes on the last path segment, compared case-insensitively: "activities/Search" ends in
    ''' "search", "x/recent" ends in "recent", and anything else, including an empty path (Split
    ''' yields one empty segment), loads a single activity.
    ''' </summary>
    Public Overrides Sub getHandler()
        Dim paths() As String = u.OverrideBlank(path).Split("/")
        ' Select Case True runs the first case whose condition is true, so the order of the cases
        ' sets the routing priority.
        Select Case True
            Case paths(paths.Length - 1).ToLower = "search"
                ' A search request with no query string at all adds nothing to data and reports no
                ' error.
                If request.QueryString.HasKeys Then

                    Dim activityID As Long = 0
                    Dim o As New modules.CM.Opportunity(True)
                    Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                    ' Defaults keep the search usable with partial parameters: a missing date
                    ' falls back to the current time and a missing mode to "today".
                    req.addParam("CurrentDate", u.OverrideBlank(request.QueryString("date"), Now, ""))
                    req.addParam("mode", u.OverrideBlank(request.QueryString("mode"), "today"))
                    req.addParam("dateUpdated", u.OverrideBlank(request.QueryString("dateUpdated")))

                    Dim res As com.TheSilentGroup.fluorine.asobject = o.loadActivities(req)
                    Dim dt As DataTable = res("data")("activities")
                    Dim activities As New ArrayList

                    ' Search results use a short five-field shape (encrypted key, company name,
                    ' date, subject, notes) rather than the full record built by
                    ' generateActivityResponse.
                    For Each row In dt.Rows
                        Dim act As New com.TheSilentGroup.fluorine.ASObject
                        act.Add("activityKey", Encrypt(u.OverrideBlank(row("ActivityKey"))))
                        act.Add("companyName", u.OverrideBlank(row("CompanyName")))
                        ' A blank ActivityDate is sent as an empty string so the field is always
                        ' present in each row.
                        If u.OverrideBlank((row("ActivityDate"))).length > 0
                            act.Add("activityDate", row("ActivityDate"))
                        Else
                            act.Add("activityDate", "")
                        End If
                        act.Add("subject", u.OverrideBlank(row("Subject")))
                        act.Add("notes", u.OverrideBlank(row("Notes")))
                        activities.Add(act)
                    Next
                    data.Add("activity", activities)
                End If

            ' Recent activities take no query parameters and produce the same row shape as search,
            ' so the two loops must be changed together.
            Case paths(paths.Length - 1).ToLower = "recent"
                Dim o As New modules.CM.Opportunity(True)
                Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                Dim res As com.TheSilentGroup.fluorine.asobject = o.getRecentActivities(req)
                Dim dt As DataTable = res("data")("activities")
                Dim activities As New ArrayList

                For Each row In dt.Rows
                    Dim act As New com.TheSilentGroup.fluorine.ASObject
                    act.Add("activityKey", Encrypt(u.OverrideBlank(row("ActivityKey"))))
                    act.Add("companyName", u.OverrideBlank(row("CompanyName")))
                    If u.OverrideBlank((row("ActivityDate"))).length > 0
                        act.Add("activityDate", row("ActivityDate"))
                    Else
                        act.Add("activityDate", "")
                    End If
                    act.Add("subject", u.OverrideBlank(row("Subject")))
                    act.Add("notes", u.OverrideBlank(row("Notes")))
                    activities.Add(act)
                Next
                data.Add("activity", activities)
            CASE ELSE
                ' Single-record lookup: it needs a non-empty activityKey query value, and a
                ' missing query string, a missing key or an empty key each add error -504.
                Dim activityKey as Long = 0
                dim activity As New modules.CM.Activity
                dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                try
                    if request.QueryString.HasKeys Then
                        if request.QueryString("activityKey") IsNot Nothing Then
                            if request.QueryString("activityKey").length > 0
                                activityKey = Decrypt(request.QueryString("activityKey"))
                                ' Parameters are cleared so the request carries only the decrypted
                                ' activityKey into loadEditModule.
                                req.clearParams()
                                req.addParam("activityKey",activityKey)
                                Dim res As com.TheSilentGroup.fluorine.ASObject = activity.loadEditModule(req)
                                Dim result As com.TheSilentGroup.fluorine.ASObject = res("data")("activity")
                                ' With isZap equal to 1 the record is wrapped in a one-element
                                ' list; any other value, including a missing isZap, returns the
                                ' bare object.
                                If u.OverrideBlank(request.QueryString("isZap"), 0L, "") = 1 Then
                                    dim cntr as New ArrayList
                                    cntr.Add(generateActivityResponse(result))
                                    data.add("activity", cntr)
                                else
                                    data.Add("activity", generateActivityResponse(result))
                                end if
                            else

                                errors.Add("-504")
                            End If
                            
                        else
                            errors.Add("-504")
                        end if
                    else
                        errors.Add("-504")
                    end if
                Catch ex As Exception
                    appendError("Unknown error: " & ex.Message, "", 500, Nothing)
                Finally

                End try
                
        End Select
    End Sub

    ''' <summary>
    ''' Builds the full client view of one loaded activity: fixed fields are copied under camelCase
    ''' names, every key-valued field is encrypted, and custom fields are then flattened to
    ''' top-level properties.
    ''' </summary>
    Private Function generateActivityResponse(act As com.TheSilentGroup.Fluorine.asobject) As com.TheSilentGroup.Fluorine.asobject
        Dim result As New com.TheSilentGroup.Fluorine.ASObject
        result.add("activityKey", Encrypt(act("ActivityKey")))
        result.add("companyKey", Encrypt(act("CompanyKey")))
        result.add("uid", act("UID"))
        result.add("sortDate", act("SortDate"))
        ' The client name updatedBy is read from the source key UpdateBy, and updatedByKey below
        ' from UpdateByKey.
        result.add("updatedBy", act("UpdateBy"))
        result.add("dateAdded", act("DateAdded"))
        result.add("dateUpdated", act("DateUpdated"))
        result.add("sequence", act("Sequence"))
        result.add("companyName", act("CompanyName"))
        result.add("reminderMinutes", act("ReminderMinutes"))
        result.add("activityEntity", act("ActivityEntity"))
        result.add("replyCount", act("ReplyCount"))
        result.add("addedByKey", Encrypt(act("AddedByKey")))
        result.add("private", act("Private"))
        result.add("activityDate", act("ActivityDate"))
        result.add("rootActivityKey", Encrypt(act("RootActivityKey")))
        result.add("companyCount", act("CompanyCount"))
        result.add("glCompanyName", act("GLCompanyName"))
        result.add("contactCount", act("ContactCount"))
        result.add("contactName", act("ContactName"))
        result.add("companyPhone", act("CompanyPhone"))
        result.add("addedBy", act("AddedBy"))
        result.add("completed", act("Completed"))
        result.add("activityCount", act("ActivityCount"))
        result.add("subject", act("Subject"))
        result.add("outcome", act("Outcome"))
        result.add("originatorUserName", act("OriginatorUserName"))
        result.add("parentActivityKey", Encrypt(act("ParentActivityKey")))
        result.add("originatorUserKey", Encrypt(act("OriginatorUserKey")))
        result.add("contactCompanyKey", Encrypt(act("ContactCompanyKey")))
        result.add("assignedUserName", act("AssignedUserName"))
        result.add("glCompanyKey", Encrypt(act("GLCompanyKey")))
        result.add("companyOwnerKey", Encrypt(act("CompanyOwnerKey")))
        result.add("updatedByKey", Encrypt(act("UpdateByKey")))
        result.add("projectCount", act("ProjectCount"))
        result.add("projectNumber", act("ProjectNumber"))
        result.add("opportunityCount", act("OpportunityCount"))
        result.add("opportunitySubject", act("OpportunitySubject"))
        result.add("taskID", act("TaskID"))
        result.add("timeZoneIndex", act("TimeZoneIndex"))
        result.add("glCompanyID", act("GLCompanyID"))
        result.add("notes", act("Notes"))
        result.add("assignedUserKey", Encrypt(act("AssignedUserKey")))
        result.add("priority", act("Priority"))
        result.add("startTime", act("StartTime"))
        result.add("endTime", act("EndTime"))
        result.add("userLeadName", act("UserLeadName"))
        ' The raw custom-field object is passed through under "cf" as well as being flattened by
        ' the loop below.
        result.add("cf", act("CF"))

        ' Only the entry whose key is "cf" in any letter case is expanded; it must hold a "fields"
        ' list of definitions and a "values" lookup.
        For Each entry As DictionaryEntry In act
            If entry.Key.toLower = "cf" Then
                For Each field In entry.Value("fields")
                    ' Definitions without a QualifiedFieldName are skipped; for the others, a
                    ' field with FieldDefKey 12 takes its value from values("f12") and is stored
                    ' under its QualifiedFieldName.
                    If u.OverrideBlank(field("QualifiedFieldName")).length > 0 Then
                        result.add(field("QualifiedFieldName"), u.OverrideBlank(entry.Value("values")("f" & field("FieldDefKey"))))
                    End If
                Next
            End If
        Next

        Return result
    End Function

    ''' <summary>
    ''' Creates activities: each item must carry a subject, and it is then mapped to import columns
    ''' and passed to the EDI activities import one item at a time.
    ''' </summary>
    Public Overrides Sub postHandler()
        log("Inside post handler", context.Request.HttpMethod, False)
        ' One import instance serves the whole batch and is scoped to the caller's company and
        ' user.
        dim EDI As New wjapp.framework.EDI(Framework.EDI.ImportType.Activities, companyKey,userKey)
        Dim err As New com.TheSilentGroup.fluorine.ASObject
        Dim item As New com.TheSilentGroup.fluorine.ASObject

        If parms("array").Length > 100 Then
            err.Clear()
            err.Add("error", responseErrors("-500", "activity", Nothing))
            appendError(err)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
        ElseIf parms("array").Length = 0 Then
            err.Clear()
            err.Add("error", responseErrors("-501", "activity", Nothing))
            appendError(err)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
        Else
            For Each itm In parms("array")
                ' Items with a blank subject get error -502 and never reach the import.
                If u.OverrideBlank(itm("subject")).length = 0 Then
                    Dim skipped As New com.TheSilentGroup.fluorine.ASObject
                    skipped.add("error", responseErrors("-502", "activity", Nothing))
                    appendError(skipped)
                    Continue For
                End If

                err.clear
                ' item is reused across iterations, so it is cleared before each item's fields are
                ' added.
                item.clear
                ' AddActivity with default 1 marks the record as a new activity for the import.
                addField(item, itm, "AddActivity", "addActivity", False, 1)
                addActivityFields(item,itm)

                ' err is replaced here by the import's result object, which carries activityKey on
                ' success or an errors list on failure.
                err = EDI.ProcessData(item, True)
                ' A positive activityKey is the only success signal; a missing or zero key falls
                ' to the error branch.
                If u.OverrideBlank(err("activityKey"), 0L, "") > 0
                    Dim success As New com.TheSilentGroup.fluorine.ASObject
                    success.add("activityKey", Encrypt(err("activityKey")))
                    ' The success entry returns the client's original item alongside the new
                    ' encrypted key.
                    success.add("data", itm)
                    appendSuccess(success)
                Else
                    Dim e As New com.TheSilentGroup.fluorine.ASObject
                    ' Only the first error message from the import is reported, and the code
                    ' expects an errors list to be present whenever no key came back.
                    e.add("error", err("errors")(0)("message").ToString)
                    appendError(e)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps the client's camelCase fields onto the import's column names; the calls whose fourth
    ''' argument is True are the key-valued fields.
    ''' </summary>
    private Sub addActivityFields(activity As com.TheSilentGroup.fluorine.ASObject, item As com.TheSilentGroup.fluorine.ASObject)
        activity("isImport") = isImport
        addField(activity, item, "ParentActivityKey", "parentActivityKey", True, Nothing)
        addField(activity, item, "RootActivityKey", "rootActivityKey", True, Nothing)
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
        ' ProjectKey, TaskKey and AssignedUserKey each get two calls, the readable form first and
        ' the key form second, both writing the same column, so the order of each pair should be
        ' kept.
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
        addField(activity, item, "ActivityDate", "activityDate", False, Nothing)
        addField(activity, item, "StartTime", "startTime", False, Nothing)
        addField(activity, item, "EndTime", "endTime", False, Nothing)
        addField(activity, item, "ReminderMinutes", "reminderMinutes", False, Nothing)
        addField(activity, item, "Completed", "completed", False, 0)
        addField(activity, item, "DateCompleted", "dateCompleted", False, Nothing)
        addField(activity, item, "Notes", "notes", False, Nothing)
        addField(activity, item, "GLCompanyKey", "glCompanyKey", True, Nothing)
        ' The originator is always the calling user, whatever the item contains.
        activity.add("OriginatorUserKey", userKey)
        ' Custom-field validation is switched off for these imports; the custom fields still come
        ' from the item through the CF_Activity_ prefix.
        activity("skip_cf_validation") = True
        addCustomFields("Activity", "CF_Activity_", activity, item, "CF_Activity", "CustomFieldKey", 0)

    End Sub

    ''' <summary>
    ''' Updates activities and also creates them: an item without an activityKey gets AddActivity
    ''' set to 1 and goes through the same import as POST.
    ''' </summary>
    Public Overrides Sub putHandler()
        dim EDI As New wjapp.framework.EDI(Framework.EDI.ImportType.Activities, companyKey,userKey)
        Dim err As New com.TheSilentGroup.fluorine.ASObject
        Dim item As New com.TheSilentGroup.fluorine.ASObject
        Dim res As New com.TheSilentGroup.fluorine.ASObject
        log("Inside put Handler", context.Request.HttpMethod, False)
        If parms("array").Length > 100 Then
            err.Clear()
            err.Add("error", responseErrors("-500", "activity", Nothing))
            appendError(err)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
        ElseIf parms("array").Length = 0 Then
            err.Clear()
            err.Add("error", responseErrors("-501", "activity", Nothing))
            appendError(err)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
        Else
            For Each itm In parms("array")
                err.clear
                item.clear
                ' Each item gets a fresh result object, so keys and errors from one item do not
                ' appear on another.
                res = New com.TheSilentGroup.fluorine.ASObject
                ' Len of a missing value is 0, so an absent key and an empty key both take the
                ' create path.
                If Len(itm("activityKey")) = 0
                    addField(item, itm, "AddActivity", "addActivity", False, 1)
                End If
                addField(item, itm, "ActivityKey", "activityKey", True, Nothing)
                addActivityFields(item,itm)

                err = EDI.ProcessData(item, True)

                ' The returned key is echoed whenever the import supplies one, including on the
                ' error branch.
                If err.ContainsKey("activityKey") Then res.add("activityKey",Encrypt(err("activityKey")))

                If err.ContainsKey("errors")
                    If u.OverrideBlank(itm("gridKey")).length > 0
                        ' The item's gridKey is stored in the shared gridKey field before
                        ' responseErrors runs, so it is in place while that item's error is built.
                        gridKey = itm("gridKey")
                    End If
                    res.add("error", responseErrors(err,"company",StatusCodes.BAD_REQUEST))
                    appendError(res)
                Else
                    ' A successful update echoes the client's original item, not the stored
                    ' record.
                    res.add("data", itm)
                    appendSuccess(res)
                End If
            Next
        End If

    End Sub
    
End Class
End Namespace
