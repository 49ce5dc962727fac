' Serves time entries and timesheets for the four HTTP verbs. Keys arrive encrypted and are
' decrypted before any backend call, and keys in responses are encrypted again. Get looks up a
' single entry by timeKey, else one timesheet by timesheetKey, else a filtered timesheet search.
' Post and put pass each row of a 1 to 100 row batch through addTimeItemFields and then
' EDI.ProcessData. Delete sends each timesheet's time keys to updateData. Results and failures are
' recorded one element at a time through appendSuccess or appendError, so a batch can partly
' succeed.
Option Explicit On
Imports WJAPP.Framework.Service
Imports WJAPP.Framework.CommonObjects
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.IO
Imports GALTEVIO.Framework.Extensions

Namespace WJAPP.API
    ''' <summary>
    ''' Inherits request state from APIBase, such as parms, request, context, companyKey, userKey
    ''' and the success and data collections, and fills those collections in from each handler.
    ''' </summary>
    Public Class Time
        Inherits APIBase

        ''' <summary>
        ''' Numeric timesheet states. getHandler turns status words from the query into these codes,
        ''' and generateTimeSheetResponse turns the same codes back into words.
        ''' </summary>
        Private Const STATUS_UNSUBMITTED As Short = 1
        Private Const STATUS_SUBMITTED As Short = 2
        Private Const STATUS_REJECTED As Short = 3
        Private Const STATUS_APPROVED As Short = 4

        ''' <summary>
        ''' Only stores the route path on the base class; each handler reads everything else from
        ''' the request state.
        ''' </summary>
        Sub New(path As String)
            Me.path = path
        End Sub

        ''' <summary>
        ''' Removes time lines from timesheets. Each array element names one timesheetKey and its
        ''' timeKeys, and all of that element's lines go to the backend in one updateData call.
        ''' </summary>
        Overrides Sub deleteHandler()

            Dim oResult As ASObject = New ASObject()
            Dim jsonError As ASObject = New ASObject()
            Dim newItem As ASObject = New ASObject()
            Dim timesheet As Framework.CommonObjects.Time = New Framework.CommonObjects.Time()
            Dim oParams As ASObject = New ASObject()
            Dim timeKeys As ArrayList = New ArrayList()

            ' A batch of more than 100 or of 0 elements is rejected as a whole with -910 or -911,
            ' and nothing is processed. Unlike post and put, this handler sets no HTTP status code
            ' here.
            If parms("array").Length > 100 Then
                jsonError.Clear()
                jsonError.Add("error", responseErrors("-910", "time", Nothing))
                appendError(jsonError)
            ElseIf parms("array").Length = 0 Then
                jsonError.Clear()
                jsonError.Add("error", responseErrors("-911", "time", Nothing))
                appendError(jsonError)
            Else
                For Each obj In parms("array")

                    ' timeKeys is shared across elements, so it is cleared to keep one element's
                    ' lines out of the next request. An element with two timeKeys produces two
                    ' pairs, and both pairs carry the same decrypted timesheetKey.
                    timeKeys.Clear()
                    For Each line In obj("timeKeys")
                        oParams = New ASObject()
                        oParams.Add("TimeSheetKey", Decrypt(obj("timesheetKey")))
                        oParams.Add("TimeKey", Decrypt(line))
                        timeKeys.Add(oParams)
                    Next

                    ' A fresh request per element keeps each updateData call limited to its own
                    ' timesheet and lines.
                    Dim request As GALTEVIO.Framework.RemoteObjectRequest = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                    request.clearParams()
                    request.addParam("userKey", userKey)
                    request.addParam("timesheetKey", Decrypt(obj("timesheetKey")))
                    request.addParamDM("lines", Nothing, Nothing, timeKeys.ToArray)
                    oResult = timesheet.updateData(request)

                    newItem = New ASObject()
                    ' The echoed TimeKey is encrypted from the element's "key" field, while
                    ' "timeKey" is copied unchanged from the input.
                    newItem.Add("TimeKey", u.Encrypt(obj("key"), True, False, False))

                    ' Access is judged per element, and the loop goes on after a denial. Some
                    ' timesheets in a batch can therefore be updated while others are reported as
                    ' errors.
                    If oResult("accessDenied") Then
                        newItem.Add("errors", "Access Denied - user does Not have the proper security rights")
                        newItem.Add("timeKey", obj("timeKey"))
                        appendError(newItem)
                    Else
                        newItem.Add("timeKey", obj("timeKey"))
                        success.Add(newItem)
                    End If

                Next
            End If
        End Sub

        Overrides Sub getHandler()
            '  Can request all timesheets with or without timeline entry(s), get one timesheet with all timeline entry(s), get one timeline entry only
            '  Can request all timesheets for all users(if userkey is not send), user, all approved timesheets, all rejected timesheets, all unsubmited timesheets, all submited timesheets
            '  Response: Can be array of timesheets or timeline entry(s) depend on answer
            '  Format: JSON

            Dim ds As New ASObject()
            Dim timesheetKey As Int64 = 0
            Dim timesheetUserKey As Int64 = 0

            Dim obj As Framework.CommonObjects.Time = New Framework.CommonObjects.Time()
            Dim result As ASObject = Nothing
            Dim resultLine As ASObject
            Dim remoteRequest As GALTEVIO.Framework.RemoteObjectRequest = New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            Dim timeData As ASObject = New ASObject()

            ' Every query value defaults to an empty string, so the branches below test for
            ' emptiness rather than for Nothing.
            Dim timesheetSearchKey As String = u.OverrideNull(request.QueryString("timesheetKey"), "")
            Dim timeSearchKey As String = u.OverrideNull(request.QueryString("timeKey"), "")
            ' Only the key name is lowercased, not the value. "approved" maps to 4, but
            ' "Approved", an empty value or any other word falls to Case Else and becomes 0.
            ' Because status is a String, the codes are stored as text, so "rejected" becomes "3".
            Dim status As String = u.OverrideNull(request.QueryString("status".ToLower), "")
            Dim searchUserKey As String = u.OverrideNull(request.QueryString("userKey"), "")
            Dim timeSheetStartDate As String = u.OverrideNull(request.QueryString("startdate".ToLower), "")
            Dim timeSheetEndDate As String = u.OverrideNull(request.QueryString("enddate".ToLower), "")

            ' Each flag defaults to 0 and is true for any nonzero number, so includeTime=1 turns
            ' it on.
            Dim includeService As Boolean = u.OverrideNull(request.QueryString("includeService".ToLower), 0L) <> 0L
            Dim includeTime As Boolean = u.OverrideNull(request.QueryString("includeTime".ToLower), 0L) <> 0L

            Select Case status
                Case "unsubmitted"
                    status = STATUS_UNSUBMITTED
                Case "submitted"
                    status = STATUS_SUBMITTED
                Case "rejected"
                    status = STATUS_REJECTED
                Case "approved"
                    status = STATUS_APPROVED
                Case Else
                    status = 0
            End Select

            Try

                ' With no query keys at all, none of the three lookups runs. result stays Nothing,
                ' and the response is left without timesheet or service data.
                If request.QueryString.HasKeys Then

                    ' timeKey takes priority over timesheetKey and the search filters. This branch
                    ' leaves result as Nothing, so only a timeEntry is returned, never a timesheet
                    ' or services.
                    If timeSearchKey <> String.Empty Then

                        Dim decTimeKey As String = Decrypt(timeSearchKey)
                        remoteRequest.clearParams()
                        remoteRequest.addParam("TimeKey", u.OverrideBlank(decTimeKey))
                        Dim timeResult As ASObject = obj.loadTime(remoteRequest)
                        ' accessDenied is read from obj after the call. Exit Sub inside the Try
                        ' skips all response building below.
                        If obj.accessDenied Then
                            ds.Clear()
                            ds.Add("error", responseErrors("-905", "time", Nothing))
                            appendError(ds)

                            Exit Sub
                        End If
                        ' An entry is added only when the backend returned one; a key that matches
                        ' nothing produces neither data nor an error.
                        If Not IsNothing(timeResult("data")("timeEntry")) Then
                            resultLine = timeResult("data")("timeEntry")
                            data.Add("timeEntry", generateTimeResponse(resultLine))
                        End If
                    ElseIf timesheetSearchKey <> String.Empty Then

                        ' The decrypted key is converted implicitly into an Int64.
                        timesheetKey = Decrypt(timesheetSearchKey)
                        remoteRequest.clearParams()
                        remoteRequest.addParam("timesheetKey", u.OverrideBlank(timesheetKey))

                        result = obj.getTimesheet(remoteRequest)
                        If obj.accessDenied Then
                            ds.Clear()
                            ds.Add("error", responseErrors("-905", "time", Nothing))
                            appendError(ds)

                            Exit Sub
                        End If

                    Else

                        ' When userKey is omitted, timesheetUserKey stays 0. The handler's own
                        ' comment says this requests timesheets for all users.
                        If searchUserKey <> "" Then
                            timesheetUserKey = Decrypt(searchUserKey)
                        End If

                        ' remoteRequest is still fresh in this branch, so the search parameters
                        ' need no clearParams first.
                        remoteRequest.addParam("TimesheetStatus", u.OverrideBlank(status))
                        remoteRequest.addParam("SearchUserKey", u.OverrideBlank(timesheetUserKey, 0L, ""))
                        remoteRequest.addParam("TimesheetStartDate", u.OverrideNull(timeSheetStartDate, ""))
                        remoteRequest.addParam("TimesheetEndDate", u.OverrideNull(timeSheetEndDate, ""))

                        result = obj.getTimesheets(remoteRequest)

                        'NO Timesheets loaded for this condition
                        If result("data").Count() <= 0 Then
                            ' An empty search reports -608, but result is not Nothing. The
                            ' response therefore also carries an empty timesheet list.
                            ds.Clear()
                            ds.Add("error", responseErrors("-608", "time", Nothing))
                            appendError(ds)
                        End If

                    End If
                End If

                ' result is set only by the timesheetKey and search branches. Timesheets are
                ' formatted here, with entries when includeTime is set.
                If Not IsNothing(result) Then
                    data.Add("timesheet", generateTimeSheetResponse(result, includeTime))
                End If

                ' Services come from the same result's tService table, so they are returned only
                ' alongside timesheets.
                If includeService AndAlso Not IsNothing(result) Then
                    Dim tServices As Object = result("data")("tService")
                    data.Add("service", getArrayListFromDataTable(tServices, Nothing, Nothing))
                End If

            Catch ex As Exception

                ' Any failure in the lookups or formatting is reported as a 500 carrying the
                ' exception message, not as a per-key error code.
                appendError("Unknown error: " & ex.Message, "", 500L, Nothing)

            End Try
        End Sub

        ''' <summary>
        ''' Creates time entries. Each row is mapped to EDI field names and processed on its own,
        ''' with false as ProcessData's second argument, whereas putHandler passes true.
        ''' </summary>
        Overrides Sub postHandler()

            Dim edi As Framework.EDI = New Framework.EDI(Framework.EDI.ImportType.Time, companyKey, userKey)
            Dim item As ASObject = New ASObject()
            Dim respItem As ASObject = New ASObject()
            Dim jsonError As ASObject = New ASObject()

            ' The same 1 to 100 limits as delete apply, but here an HTTP status is also set: 429
            ' for too many rows and 400 for none.
            If parms("array").Length > 100 Then
                jsonError.Clear()
                jsonError.Add("error", responseErrors("-910", "time", Nothing))
                appendError(jsonError)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            ElseIf parms("array").Length = 0 Then
                jsonError.Clear()
                jsonError.Add("error", responseErrors("-911", "time", Nothing))
                appendError(jsonError)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Else

                For Each row In parms("array")

                    ' New objects for each row keep one row's keys and errors out of the next
                    ' row's result.
                    jsonError = New ASObject()
                    respItem = New ASObject()
                    item = New ASObject()
                    Me.addTimeItemFields(item, row)
                    respItem = edi.ProcessData(item, False)

                    If respItem.ContainsKey("timeSheetKey") Then
                        ' Any timesheet or time key that EDI returns is encrypted before it
                        ' reaches the client, even when the row failed.
                        jsonError.Add("timeSheetKey", Encrypt(respItem.Item("timeSheetKey")))
                    End If

                    If respItem.ContainsKey("timeKey") Then
                        jsonError.Add("timeKey", Encrypt(respItem.Item("timeKey")))
                    End If

                    If respItem.ContainsKey("errors") Then
                        ' gridKey is set only when the row supplies a non-blank one, before
                        ' responseErrors runs. It is not reset for later rows in this loop.
                        If u.OverrideBlank(row("gridKey")).Length > 0 Then
                            gridKey = row("gridKey")
                        End If
                        jsonError.Add("error", responseErrors(respItem, "time", StatusCodes.BAD_REQUEST))
                        appendError(jsonError)
                    Else
                        ' On success the client's own row comes back, together with any encrypted
                        ' keys.
                        jsonError.Add("data", row)
                        appendSuccess(jsonError)
                    End If
                Next

            End If

        End Sub

        ''' <summary>
        ''' Updates time entries. It follows the same flow as postHandler, except that it adds the
        ''' row's timeKey and passes true to ProcessData.
        ''' </summary>
        Overrides Sub putHandler()

            Dim edi As Framework.EDI = New Framework.EDI(Framework.EDI.ImportType.Time, companyKey, userKey)
            Dim item As ASObject = New ASObject()
            Dim respItem As ASObject = New ASObject()
            Dim jsonError As ASObject = New ASObject()

            If parms("array").Length > 100 Then
                jsonError.Clear()
                jsonError.Add("error", responseErrors("-910", "time", Nothing))
                appendError(jsonError)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            ElseIf parms("array").Length = 0 Then
                jsonError.Clear()
                jsonError.Add("error", responseErrors("-911", "time", Nothing))
                appendError(jsonError)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Else

                For Each row In parms("array")

                    jsonError = New ASObject()
                    respItem = New ASObject()
                    item = New ASObject()

                    ' TimeKey is added only when the row supplies one, so a row without it reaches
                    ' ProcessData with no TimeKey field.
                    If u.OverrideBlank(row("timeKey"), String.Empty) <> String.Empty Then
                        addField(item, row, "TimeKey", "timeKey", True, Nothing)
                    End If
                    addTimeItemFields(item, row)
                    respItem = edi.ProcessData(item, True)

                    If respItem.ContainsKey("timeSheetKey") Then
                        jsonError.Add("timeSheetKey", Encrypt(respItem.Item("timeSheetKey")))
                    End If

                    If respItem.ContainsKey("timeKey") Then
                        jsonError.Add("timeKey", Encrypt(respItem.Item("timeKey")))
                    End If

                    If respItem.ContainsKey("errors") Then
                        If u.OverrideBlank(row("gridKey")).Length > 0 Then
                            gridKey = row("gridKey")
                        End If
                        jsonError.Add("error", responseErrors(respItem, "time", StatusCodes.BAD_REQUEST))
                        appendError(jsonError)
                    Else
                        jsonError.Add("data", row)
                        appendSuccess(jsonError)
                    End If
                Next

            End If

        End Sub

#Region "Response"

        ''' <summary>
        ''' Builds the client view of timesheets. A column's DataType can be changed only while the
        ''' table is empty, so the schema is cloned and TimeSheetKey and Status are turned into
        ''' strings before the rows are loaded. This lets them hold encrypted keys and status words.
        ''' </summary>
        Private Function generateTimeSheetResponse(oTimesheet As ASObject, includeTime As Boolean) As Array

            Dim timeRequest As Framework.CommonObjects.Time = New Framework.CommonObjects.Time()
            Dim tTimeSheet As DataTable = New DataTable

            ' When there is no data, the new empty table goes to getArrayFromDataTable as it is.
            If oTimesheet("data").Count > 0 Then

                tTimeSheet = oTimesheet("data")("tTimeSheet").Clone
                tTimeSheet.Columns("TimeSheetKey").DataType = Type.GetType("System.String")
                tTimeSheet.Columns("Status").DataType = Type.GetType("System.String")
                tTimeSheet.Load(oTimesheet("data")("tTimeSheet").CreateDataReader())

                '   **  Add line  **
                If includeTime Then
                    Dim tTimeSheetEntries As DataTable = New DataTable
                    ' TimeEntries is an Object column that holds each timesheet's entry list.
                    ' Fetching entries costs one getTimesheetEntries call per timesheet, so 20
                    ' timesheets mean 20 extra calls.
                    tTimeSheet.Columns.Add("TimeEntries", Type.GetType("System.Object"))

                    For Each row As DataRow In tTimeSheet.Rows
                        ' This loop must run before the encryption loop below, because
                        ' getTimesheetEntries needs the plain TimeSheetKey.
                        tTimeSheetEntries = timeRequest.getTimesheetEntries(row("TimeSheetKey"))
                        row("TimeEntries") = getArrayListFromDataTable(tTimeSheetEntries, Nothing, Nothing)
                    Next

                    ' Only the listed columns are kept. TimeEntries is listed only on this branch,
                    ' because only here does that column exist.
                    u.filterTableColumns(tTimeSheet, "TimeSheetKey,TimeKey,StartDate,EndDate,Status,ApprovalComments,DateCreated,DateSubmitted,DateApproved,UserName,UserEmail,RateLevel,ApproverName,ApproverEmail,TimeEntries")
                Else
                    u.filterTableColumns(tTimeSheet, "TimeSheetKey,TimeKey,StartDate,EndDate,Status,ApprovalComments,DateCreated,DateSubmitted,DateApproved,UserName,UserEmail,RateLevel,ApproverName,ApproverEmail")
                End If

                ' Status now holds text such as "4", which is compared numerically with the Short
                ' constants and becomes "approved". A value outside 1 to 4 is left as its number.
                For i As Integer = 0 To tTimeSheet.Rows.Count - 1
                    'encrypted TimeSheet Key
                    tTimeSheet.Rows(i)("TimeSheetKey") = Encrypt(tTimeSheet.Rows(i)("TimeSheetKey"))

                    'setting the status
                    Select Case tTimeSheet.Rows(i)("Status")
                        Case STATUS_UNSUBMITTED
                            tTimeSheet.Rows(i)("Status") = "unsubmitted"
                        Case STATUS_SUBMITTED
                            tTimeSheet.Rows(i)("Status") = "submitted"
                        Case STATUS_REJECTED
                            tTimeSheet.Rows(i)("Status") = "rejected"
                        Case STATUS_APPROVED
                            tTimeSheet.Rows(i)("Status") = "approved"
                    End Select

                Next
            End If

            Return u.getArrayFromDataTable(tTimeSheet)

        End Function

        ''' <summary>
        ''' Copies a single entry's backend fields to camelCase response names. The project key goes
        ''' through setProjectResponseKey instead of being copied raw. No return type is declared,
        ''' so the function returns Object.
        ''' </summary>
        Private Function generateTimeResponse(oTimeEntry As ASObject)

            Dim aTimeEntry As ASObject = New ASObject

            oTimeEntry.GetEnumerator()

            aTimeEntry.Add("actualHours", oTimeEntry("ActualHours"))
            aTimeEntry.Add("actualRate", oTimeEntry("ActualRate"))
            aTimeEntry.Add("workDate", oTimeEntry("WorkDate"))
            aTimeEntry.Add("comments", oTimeEntry("Comments"))
            aTimeEntry.Add("projectNumber", oTimeEntry("ProjectNumber"))
            aTimeEntry.Add("projectName", oTimeEntry("ProjectName"))
            setProjectResponseKey(aTimeEntry, oTimeEntry("ProjectKey"))
            aTimeEntry.Add("taskID", oTimeEntry("TaskID"))
            aTimeEntry.Add("taskName", oTimeEntry("TaskName"))
            aTimeEntry.Add("serviceCode", oTimeEntry("ServiceCode"))
            aTimeEntry.Add("serviceDescription", oTimeEntry("ServiceDescription"))

            Return aTimeEntry

        End Function

#End Region

#Region "Helper"

        ''' <summary>
        ''' Translates client JSON names into the field names EDI expects, for both post and put.
        ''' isImport is copied from the handler state.
        ''' </summary>
        Private Sub addTimeItemFields(ByVal timeItemData As ASObject, item As ASObject)
            'Used during post/put operations to map the JSON object into the proper field name so it can be used by the EDI
            timeItemData.Item("isImport") = isImport

            ' UserKey can come from userID or from timesheetUserKey, and TaskKey from taskID or
            ' from taskKey. The second source of each pair is added with the flag set to True, as
            ' apiBypassCode is.
            addField(timeItemData, item, "UserKey", "userID", False, Nothing)
            addField(timeItemData, item, "UserKey", "timesheetUserKey", True, Nothing)
            addField(timeItemData, item, "ActualHours", "hours", False, Nothing)
            addField(timeItemData, item, "ProjectKey", "projectNumber", False, Nothing)
            addField(timeItemData, item, "TaskKey", "taskID", False, Nothing)
            addField(timeItemData, item, "TaskKey", "taskKey", True, Nothing)
            addField(timeItemData, item, "ServiceKey", "serviceCode", False, Nothing)
            addField(timeItemData, item, "WorkDate", "workDate", False, Nothing)
            addField(timeItemData, item, "Comments", "comments", False, Nothing)
            addField(timeItemData, item, "StartTime", "startTime", False, Nothing)
            addField(timeItemData, item, "EndTime", "endTime", False, Nothing)
            addField(timeItemData, item, "PauseHours", "hoursPaused", False, Nothing)
            addField(timeItemData, item, "APIBypassCode", "apiBypassCode", True, Nothing)
            addField(timeItemData, item, "Overtime", "overtime", False, Nothing)
        End Sub
#End Region

    End Class
End Namespace
