' Exposes journal entries as an API: GET reads one entry by encrypted key or runs a search, POST
' creates entries through the EDI import, PUT either creates an entry or switches an existing one
' between posted and unposted, and DELETE removes entries by key. The batch handlers read their
' items from parms("array"), reject a batch that is empty or has more than 100 items, and then
' handle each item separately, reporting a success or an error per item through appendSuccess and
' appendError. addJournalEntryFields maps incoming camelCase fields to the PascalCase names the
' import uses. generateJournalEntryResponse maps stored records back to camelCase with journal
' entry keys encrypted. Keys sent in by callers are decrypted before use.
Imports WJAPP
Imports WJAPP.Framework
Imports WJAPP.Modules.GL
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.API
''' <summary>
''' API resource for journal entries; each HTTP verb is handled by one of the overridden handler
''' methods, and the two private mappers convert between request, storage and response shapes.
''' </summary>
Public Class JournalEntries
    Inherits APIBase

    ''' <summary>
    ''' The stored path is what getHandler splits to choose between a search and a single-entry
    ''' read.
    ''' </summary>
    Public Sub New(path As String)
        Me.path = path
    End Sub

    'Delete method isn't typical here, normally we'd expect to use unPost
    Public Overrides Sub deleteHandler()
        ' A single JournalEntry instance serves the whole batch, so its errorsExist and
        ' accessDenied flags are read right after each deleteData call, before the next item runs.
        Dim je As New JournalEntry(companyKey, userKey)
        Dim prms As New ASObject
        Dim requestData As New ASObject
        Dim response As New ASObject
        ' requestData holds a reference to prms, so clearing and refilling prms on each pass
        ' changes what deleteData reads without rebuilding requestData.
        requestData.Add("parameters", prms)
        Dim data As ASObject
        ' Batch guard: more than 100 items gets the -900 error and an empty batch gets -901, and
        ' in both cases nothing is deleted; unlike POST and PUT, no HTTP status is set here.
        If parms("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors(-900, "journalEntry", 0))
            Me.appendError(response)
        ElseIf parms("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors(-901, "journalEntry", 0))
            Me.appendError(response)
        Else
            ' Each item is deleted on its own, so one failure does not stop the rest and every
            ' item gets its own success or error entry.
            For Each entry As Object In parms("array")
                response.Clear()
                prms.Clear()
                ' The caller's key is encrypted; OverrideBlank turns a missing key into a blank
                ' value before Decrypt runs.
                prms.Add("JournalEntryKey", Decrypt(OverrideBlank(entry("journalEntryKey"))))
                data = je.deleteData(requestData)
                ' The key is echoed exactly as the caller sent it, still encrypted, so the caller
                ' can match each outcome to its request item.
                response.Add("journalEntryKey", entry("journalEntryKey"))
                ' Three outcomes in this order: a validation error built from the returned data,
                ' then a denied or missing key reported as a warning, and otherwise success.
                If je.errorsExist = True Then
                    response.Add("error", Me.responseErrors(data, "journalEntryKey", StatusCodes.BAD_REQUEST))
                    Me.appendError(response)
                ElseIf je.accessDenied Then
                    response.Add("warning", "There was a problem deleting this key. Either you do not have access or the key does not exist")
                    Me.appendError(response)
                Else
                    Me.appendSuccess(response)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Dispatches on the last path segment: "search" returns a list of matches, and anything else
    ''' reads a single entry named by the journalEntryKey query value.
    ''' </summary>
    Public Overrides Sub getHandler()
        Dim journalEntryKey As Long = 0
        Dim glEntry As JournalEntry = New JournalEntry(companyKey, userKey)
        Dim prms As New ASObject
        Dim requestData As New ASObject
        Dim result As New ASObject
        ' Example: a path of "api/JournalEntries/Search" splits into segments whose last one,
        ' lowered, is "search"; a path ending in "/" leaves an empty last segment and falls to
        ' Case Else.
        Dim pathParts As Array = OverrideBlank(path).Split("/"c)
        requestData.Add("parameters", prms)
        Select Case pathParts(pathParts.Length - 1).ToLower
            Case "search"
                'We'll return an array of 1 or more
                If request.QueryString.HasKeys = True Then
                    result = glEntry.getData(requestData)
                    ' getData's result is expected to carry a DataTable under data/journalEntries;
                    ' each row is turned into an ASObject and passed through the same response
                    ' mapper used for single reads.
                    Dim JournalEntryArray As DataTable = CType(result("data")("journalEntries"), DataTable)
                    Dim payload As New ArrayList
                    ' When access is denied, the handler returns before anything is added to data,
                    ' so no partial list goes out.
                    If glEntry.accessDenied Then
                        Me.appendAccessDenied("journalEntry")
                        Return
                    Else
                        For Each item As DataRow In JournalEntryArray.Rows
                            payload.Add(generateJournalEntryResponse(getASObjectFromDataRow(item, False)))
                        Next
                    End If
                    ' data here is the inherited response payload, not a local variable; search
                    ' results go under "journalEntry" as an array.
                    data.Add("journalEntry", payload)
                Else
                    result.Add("error", Me.responseErrors(-909, "journalEntries", 0))
                    Me.appendError(result)
                End If

            Case Else
                ' Any exception in the single-entry path, such as a key that does not decrypt to a
                ' number and fails CLng, is reported as an unknown error instead of propagating.
                Try
                    If request.QueryString.HasKeys = True Then
                        ' Without a non-blank journalEntryKey query value this branch adds
                        ' nothing, so the response carries no record and no error.
                        If (OverrideBlank(request.QueryString("journalEntryKey"))).Length > 0 Then
                            journalEntryKey = CLng(Decrypt(request.QueryString("journalEntryKey")))
                            Dim detail As APIEntityDetailResult = LoadAPIDetail(journalEntryKey)
                            ' LoadAPIDetail returns one of three statuses; anything other than
                            ' Allowed or AccessDenied is treated as not found and answered with a
                            ' 404.
                            If detail.Status = APIEntityDetailStatus.Allowed Then
                                data.Add("journalEntry", detail.Record)
                            ElseIf detail.Status = APIEntityDetailStatus.AccessDenied Then
                                Me.appendAccessDenied("journalEntry")
                            Else
                                Me.appendError("Journal entry not found.", "", 0, StatusCodes.NOT_FOUND)
                                setupResponse(Me.context, StatusCodes.NOT_FOUND, 0, "application/json")
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Me.appendError("Unknown error: " & ex.Message, "", 500, 0)
                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Loads one entry by its decrypted key and wraps the outcome in an APIEntityDetailResult, so
    ''' getHandler and other callers in the assembly share the same allowed, denied and not-found
    ''' rules.
    ''' </summary>
    Friend Function LoadAPIDetail(key As Long) As APIEntityDetailResult
        Dim glEntry As JournalEntry = New JournalEntry(companyKey, userKey)
        Dim prms As New ASObject
        ' The parameters name the entry by key, and "lists" is passed as an empty string alongside
        ' it.
        prms("JournalEntryKey") = key
        prms("lists") = String.Empty
        Dim requestData As New ASObject
        requestData("parameters") = prms
        Dim result As ASObject = glEntry.getData(requestData)
        ' Access denial is checked before the result's contents, so a denied key reports denied
        ' even when the result also holds errors.
        If glEntry.accessDenied Then
            Return APIEntityDetailResult.DeniedResult("journalentries", key)
        End If
        ' A missing result, a result with errors, or one without a "data" entry is reported as not
        ' found.
        If result Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(result) OrElse Not result.ContainsKey("data") Then
            Return APIEntityDetailResult.NotFoundResult("journalentries", key)
        End If
        Dim item As ASObject = CType(result("data"), ASObject)
        ' The "data" object is mapped to the public shape before it is wrapped, so callers receive
        ' camelCase fields and an encrypted key.
        Return APIEntityDetailResult.AllowedResult("journalentries", key, generateJournalEntryResponse(item))
    End Function

    'Note: call this only a maximum of 100 entries at a time.  That is, call it once for every maximum of 100 entries you want to process.
    'Imports or posts the journal entries passed in as the parameters array.
    Public Overrides Sub postHandler()
        ' One EDI importer is created for the whole batch and reused for each item.
        Dim ediImport As New EDI(EDI.ImportType.JournalEntries, companyKey, userKey)
        Dim parameters As New ASObject
        Dim result As New ASObject
        Dim response As New ASObject
        Dim journalEntryKey As Long = 0
        ' Same batch limits as DELETE, but POST also sets the status: 429 when there are more than
        ' 100 items and 400 when there are none.
        If parms("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors(-900, "journalEntry", 0))
            Me.appendError(response)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
        ElseIf parms("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors(-901, "journalEntry", 0))
            Me.appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
        Else
            ' Each item is an ASObject; the working objects are cleared at the top of each pass so
            ' nothing carries over from the previous item.
            For Each entry As ASObject In parms("array")
                response.Clear()
                result.Clear()
                parameters.Clear()
                journalEntryKey = 0
                ' A POST item that supplies a journalEntryKey is rejected with -5 and never
                ' imported, since POST only creates entries and existing ones go through PUT.
                If OverrideBlank(entry("journalEntryKey")).Length > 0 Then
                    'We're done here, the user didn't need to specify a key. If they did, then they should use PUT instead.
                    response.Add("error", responseErrors(-5, "journalEntry", 0))
                    Me.appendError(response)
                Else
                    addJournalEntryFields(parameters, entry)
                    ' Parent-child mode is set before ProcessData on each pass.
                    ediImport.parentChildMode = True
                    result = ediImport.ProcessData(parameters, False)
                    ' A missing JournalEntryKey becomes -1, which fails the greater-than-zero test
                    ' below, so no key is added to the response.
                    If result("JournalEntryKey") Is Nothing Then
                        journalEntryKey = -1
                    Else
                        journalEntryKey = OverrideBlank(result("JournalEntryKey"), CLng(0), "")
                    End If
                    ' Only a positive new key is returned, and it is encrypted.
                    If journalEntryKey > 0 Then response.Add("journalEntryKey", Encrypt(journalEntryKey))
                    ' An import that reports errors gets an error entry built from the result;
                    ' otherwise the caller's own item is echoed back as "data".
                    If result.ContainsKey("errors") Then
                        response.Add("error", responseErrors(result, "journalEntry", StatusCodes.BAD_REQUEST))
                    Else
                        response.Add("data", entry)
                    End If
                    ' This second check on "errors" decides whether the item is logged as an
                    ' error, after also setting gridKey when the item supplied one, or as a
                    ' success.
                    If result.ContainsKey("errors") Then
                        'Keeping the following for backwards compatibility.
                        If OverrideBlank(entry("gridKey")).Length > 0 Then Me.gridKey = entry("gridKey")
                        Me.appendError(response)
                    Else
                        Me.appendSuccess(response)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' PUT resolves each item to an existing entry, by encrypted key or by journal number, and
    ''' toggles its posted state; items that resolve to no entry are created through the EDI import,
    ''' as in POST.
    ''' </summary>
    Public Overrides Sub putHandler()

        Dim parameters As New ASObject
        Dim result As New ASObject
        Dim partialresult As New ASObject
        Dim journalEntryKey As Long = 0
        Dim postIt As Boolean
        Dim isPosted As Boolean
        Dim drresult As DataRow
        Dim JournalNumber As String

        ' This JournalEntry instance is shared by every item that needs post or unpost.
        Dim glEntry As JournalEntry = New JournalEntry(companyKey, userKey)

        ' Same limits and statuses as POST: 429 when there are more than 100 items and 400 for an
        ' empty batch.
        If parms("array").Length > 100 Then
            partialresult.Clear()
            partialresult.Add("error", responseErrors(-900, "journalEntry", 0))
            Me.appendError(partialresult)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
        ElseIf parms("array").Length = 0 Then
            partialresult.Clear()
            partialresult.Add("error", responseErrors(-901, "journalEntry", 0))
            Me.appendError(partialresult)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
        Else
            For Each entry As ASObject In parms("array")
                partialresult.Clear()
                result.Clear()
                parameters.Clear()
                journalEntryKey = 0

                isPosted = False
                ' JournalNumber is read up front because it is the fallback way to find an
                ' existing entry when no key is given.
                JournalNumber = OverrideBlank(entry("journalNumber"), "")

                'Wish I could run EDI.new().FillLookupKeys but using parameters requires valid keys.
                Dim postedText As String = OverrideBlank(entry("posted"), OverrideBlank(entry("Posted"), "")).ToString.Trim.ToLower
                ' The wanted state comes from "posted", or from "Posted" if that is blank, trimmed
                ' and lowered. Example: " TRUE " becomes "true" and postIt is True; "yes" or a
                ' blank value gives False.
                postIt = postedText = "true" OrElse postedText = "1" 'This will determine if we're posting it during import.
                ' An explicit key takes priority over the journal number, and a key that will not
                ' decrypt or convert fails only this item, with -2, through Continue For.
                If OverrideBlank(entry("journalEntryKey")).Length > 0 Then
                    Try
                        journalEntryKey = CLng(Decrypt(entry("journalEntryKey")))
                    Catch ex As Exception
                        partialresult.Add("error", responseErrors(-2, "journalEntry", 0))
                        'Keeping the following for backwards compatibility.
                        If OverrideBlank(entry("gridKey")).Length > 0 Then Me.gridKey = entry("gridKey")
                        Me.appendError(partialresult)
                        Continue For
                    End Try
                ElseIf JournalNumber.Length > 0 Then
                    ' Lookup by journal number; a result of zero or less sends the item down the
                    ' create path below.
                    journalEntryKey = Jevent.validJournalEntry(companyKey, JournalNumber, -1)
                End If
                ' A positive key means the entry is expected to exist, so its current row is read
                ' to compare posted states.
                If journalEntryKey > 0 Then
                    'Then we need to post or un-post a pre-existing entry.
                    db.RemoveParameters(False)
                    ' Parameters are cleared before the key is added, so nothing left from an
                    ' earlier item reaches the stored procedure.
                    db.AddParameter("@JournalEntryKey", journalEntryKey, 0, 0)
                    drresult = db.ExecuteDataRow("sptJournalEntryGet")
                    ' A key that resolves to no row gets the -2 error, the same as a key that will
                    ' not decrypt.
                    If db.Populated = False OrElse drresult Is Nothing Then
                        partialresult.Add("error", responseErrors(-2, "journalEntry", 0))
                        'Keeping the following for backwards compatibility.
                        If OverrideBlank(entry("gridKey")).Length > 0 Then Me.gridKey = entry("gridKey")
                        Me.appendError(partialresult)
                    Else
                        partialresult.Add("journalEntryKey", Encrypt(journalEntryKey))
                        ' The stored Posted value is turned into a Boolean, and a null counts as
                        ' not posted.
                        isPosted = CBool(convertBoolean(OverrideNull(drresult("Posted"), False), False))
                        ' Asking for the state the entry is already in is an error: -6 when it is
                        ' already posted, -7 when it is already unposted. Only a real change goes
                        ' on to post or unpost.
                        If postIt = isPosted Then
                            If isPosted Then
                                partialresult.Add("error", responseErrors(-6, "journalEntry", 0))
                                'Keeping the following for backwards compatibility.
                                If OverrideBlank(entry("gridKey")).Length > 0 Then Me.gridKey = entry("gridKey")
                                Me.appendError(partialresult)
                            Else
                                partialresult.Add("error", responseErrors(-7, "journalEntry", 0))
                                'Keeping the following for backwards compatibility.
                                If OverrideBlank(entry("gridKey")).Length > 0 Then Me.gridKey = entry("gridKey")
                                Me.appendError(partialresult)
                            End If
                        Else
                            'We are trying to change status
                            Dim headerData As New ASObject
                            ' The header sent to post or unpost uses the key plus JournalNumber
                            ' and GLCompanyKey from the stored row, not from the caller's item.
                            headerData.Add("JournalEntryKey", journalEntryKey)
                            headerData.Add("JournalNumber", OverrideNull(drresult("JournalNumber"), ""))
                            headerData.Add("GLCompanyKey", OverrideNull(drresult("GLCompanyKey"), CLng(0)))
                            Dim requestData As New ASObject
                            requestData.Add("parameters", headerData)
                            Dim je As ASObject
                            ' Example: a stored row with Posted false and a request with posted
                            ' "1" calls post; a stored row with Posted true and a request with
                            ' posted "0" calls unpost.
                            If postIt Then
                                je = glEntry.post(requestData)
                            Else
                                je = glEntry.unpost(requestData)
                            End If
                            If je.ContainsKey("errors") Then
                                partialresult.Add("error", responseErrors(je, "journalEntry", StatusCodes.BAD_REQUEST))
                                'Keeping the following for backwards compatibility.
                                If OverrideBlank(entry("gridKey")).Length > 0 Then Me.gridKey = entry("gridKey")
                                Me.appendError(partialresult)
                            Else
                                Me.appendSuccess(partialresult)
                            End If
                        End If
                    End If
                Else
                    'We're creating a new entry via EDI.
                    Dim ediImport As New EDI(EDI.ImportType.JournalEntries, companyKey, userKey)
                    ' Creation mirrors postHandler, but a new EDI importer is built for each item
                    ' here instead of one per batch.
                    addJournalEntryFields(parameters, entry)
                    ediImport.parentChildMode = True
                    result = ediImport.ProcessData(parameters, False)
                    journalEntryKey = 0
                    ' The key starts at zero and stays there when the import returns none, so no
                    ' journalEntryKey is added to the response.
                    If Not result("JournalEntryKey") Is Nothing Then
                        journalEntryKey = OverrideBlank(result("JournalEntryKey"), CLng(0), "")
                    End If
                    If journalEntryKey > 0 Then partialresult.Add("journalEntryKey", Encrypt(journalEntryKey))

                    If result.ContainsKey("errors") Then
                        partialresult.Add("error", responseErrors(result, "journalEntry", StatusCodes.BAD_REQUEST))
                        'Keeping the following for backwards compatibility.
                        If OverrideBlank(entry("gridKey")).Length > 0 Then Me.gridKey = entry("gridKey")
                        Me.appendError(partialresult)
                    Else
                        partialresult.Add("data", entry)
                        Me.appendSuccess(partialresult)
                    End If
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Builds the import's parameter object from one API item: header fields are copied under their
    ''' PascalCase names, then each detail becomes a line in the "details" array, keeping the
    ''' caller's order.
    ''' </summary>
    Private Sub addJournalEntryFields(ByRef dest As ASObject, ByRef src As ASObject)
        'used to create a journal entry data object for posting to the edi to save/create/edit a journal entry.
        dest("isImport") = Me.isImport
        Dim lines As New ArrayList
        Dim line As New ASObject
        ' The key fields, journalEntryKey here and glCompanyKey and journalEntryDetailKey below,
        ' are the calls passed True.
        addField(dest, src, "JournalEntryKey", "journalEntryKey", True, Nothing)
        addField(dest, src, "EntryDate", "entryDate", False, Nothing)
        addField(dest, src, "PostingDate", "postingDate", False, Nothing)
        addField(dest, src, "JournalNumber", "journalNumber", False, Nothing)
        addField(dest, src, "Posted", "posted", False, Nothing)
        addField(dest, src, "Description", "description", False, Nothing)
        addField(dest, src, "AutoReverse", "autoReverse", False, Nothing)
        addField(dest, src, "ExchangeRate", "exchangeRate", False, 1) 'documented that this is optional. Default is 1
        addField(dest, src, "ExcludeCashBasis", "excludeCashBasis", False, Nothing)
        addField(dest, src, "ExcludeAccrualBasis", "excludeAccrualBasis", False, Nothing)
        addField(dest, src, "IntercompanyAccountSource", "intercompanyAccountSource", False, Nothing)
        addField(dest, src, "CreatedDate", "createdDate", False, Nothing)
        addField(dest, src, "PostedByName", "postedBy", False, Nothing)
        addField(dest, src, "PostCreatedDate", "postCreatedDate", False, Nothing)
        addField(dest, src, "CurrencyID", "currencyID", False, Nothing)
        addField(dest, src, "ExchangeRate", "exchangeRate", False, Nothing)
        addField(dest, src, "UserName", "userName", False, Nothing)
        addField(dest, src, "PostedByName", "postedByName", False, Nothing)
        addField(dest, src, "ReversedJournalNumber", "reversedJournalNumber", False, Nothing)
        addField(dest, src, "ReversingJournalNumber", "reversingJournalNumber", False, Nothing)
        addField(dest, src, "Cleared", "cleared", False, Nothing)
        ' Both glCompanyID and glCompanyKey are read into the GLCompanyKey destination, so a
        ' caller may send either name.
        addField(dest, src, "GLCompanyKey", "glCompanyID", False, Nothing)
        addField(dest, src, "GLCompanyKey", "glCompanyKey", True, Nothing)
        addField(dest, src, "GLCompanyName", "glCompanyName", False, Nothing)
        addField(dest, src, "LineCount", "lineCount", False, Nothing)
        addField(dest, src, "RateHistory", "rateHistory", False, Nothing)
        addField(dest, src, "GLCExchangeRate", "glcExchangeRate", False, 1) 'documented that this is optional. Default is 1

        ' Without a "details" collection, the parameters carry only the header.
        If src.ContainsKey("details") Then
            'add details in the correct order
            Dim i As Integer = 0
            For Each entry As ASObject In src("details")
                ' An item-level importMap is copied onto every detail before mapping, so each line
                ' is imported with the same map as the header.
                If src.ContainsKey("importMap") Then
                    entry("importMap") = src("importMap")
                End If
                line = New ASObject
                ' The counter is decremented before use, so the first line gets -1, the second -2
                ' and so on. This gives each line a distinct negative value in the key slot for
                ' callers that send no journalEntryDetailKey.
                i -= 1
                addField(line, entry, "JournalEntryDetailKey", "journalEntryDetailKey", True, i)
                addField(line, entry, "Memo", "memo", False, Nothing)
                addField(line, entry, "DebitAmount", "debitAmount", False, Nothing)
                addField(line, entry, "CreditAmount", "creditAmount", False, Nothing)
                ' On lines, the caller's field is "exchangeRateLine", which keeps it apart from
                ' the header's "exchangeRate".
                addField(line, entry, "ExchangeRate", "exchangeRateLine", False, Nothing)
                ' The caller's accountNumber is mapped into the GLAccountKey slot.
                addField(line, entry, "GLAccountKey", "accountNumber", False, Nothing)
                addField(line, entry, "AccountName", "accountName", False, Nothing)
                addField(line, entry, "AccountType", "accountType", False, Nothing)
                addField(line, entry, "CurrencyID", "currencyID", False, Nothing)
                addField(line, entry, "ClassKey", "classKey", False, Nothing)
                addField(line, entry, "ClassID", "classID", False, Nothing)
                addField(line, entry, "ClassName", "className", False, Nothing)
                addField(line, entry, "ClientKey", "clientKey", False, Nothing)
                addField(line, entry, "ClientName", "clientName", False, Nothing)
                addField(line, entry, "ClientID", "clientID", False, Nothing)
                addField(line, entry, "ProjectKey", "projectKey", False, Nothing)
                addField(line, entry, "ProjectNumber", "projectNumber", False, Nothing)
                addField(line, entry, "ProjectName", "projectName", False, Nothing)
                addField(line, entry, "OfficeKey", "officeKey", False, Nothing)
                addField(line, entry, "OfficeID", "officeID", False, Nothing)
                addField(line, entry, "OfficeName", "officeName", False, Nothing)
                addField(line, entry, "DepartmentKey", "departmentKey", False, Nothing)
                addField(line, entry, "DepartmentName", "departmentName", False, Nothing)
                addField(line, entry, "TargetGLCompanyKey", "targetGLCompanyKey", False, Nothing)
                addField(line, entry, "TargetGLCompanyID", "targetGLCompanyID", False, Nothing)
                addField(line, entry, "TargetGLCompanyName", "targetGLCompanyName", False, Nothing)
                addField(line, entry, "ChildGridKey", "childGridKey", False, Nothing)
                lines.Add(line)
            Next
            ' The lines are added as a plain array, in the same order as the caller's details.
            dest.Add("details", lines.ToArray)
        End If
    End Sub

    ''' <summary>
    ''' Maps a stored entry to the public response: the "header" ASObject becomes top-level
    ''' camelCase fields, and each row of the "lines" DataTable becomes one object in the "lines"
    ''' list.
    ''' </summary>
    Private Function generateJournalEntryResponse(JournalEntry As ASObject) As ASObject
        Dim data As New ASObject
        Dim lines As New ArrayList
        Dim line As New ASObject
        ' The input must hold "header" as an ASObject and "lines" as a DataTable; both casts fail
        ' on any other shape.
        Dim header As ASObject = CType(JournalEntry("header"), ASObject)
        ' The entry key is encrypted on the way out, matching the encrypted keys that the handlers
        ' accept on the way in.
        data.Add("journalEntryKey", Encrypt(header("JournalEntryKey")))
        data.Add("entryDate", OverrideBlank(header("EntryDate")))
        data.Add("postingDate", OverrideBlank(header("PostingDate")))
        ' enteredBy and userName both come from UserName, so responses carry the same value under
        ' both names.
        data.Add("enteredBy", OverrideBlank(header("UserName")))
        data.Add("journalNumber", OverrideBlank(header("JournalNumber")))
        data.Add("posted", OverrideBlank(header("Posted")))
        data.Add("description", OverrideBlank(header("Description")))
        data.Add("autoReverse", OverrideBlank(header("AutoReverse")))
        data.Add("excludeCashBasis", OverrideBlank(header("ExcludeCashBasis")))
        data.Add("excludeAccrualBasis", OverrideBlank(header("ExcludeAccrualBasis")))
        data.Add("intercompanyAccountSource", OverrideBlank(header("IntercompanyAccountSource")))
        data.Add("createdDate", OverrideBlank(header("CreatedDate")))
        data.Add("postedBy", OverrideBlank(header("PostedByName"))) 'This is the correct field.
        data.Add("postCreatedDate", OverrideBlank(header("PostCreatedDate")))
        data.Add("currencyID", OverrideBlank(header("CurrencyID")))
        data.Add("exchangeRate", OverrideBlank(header("ExchangeRate")))
        data.Add("userName", OverrideBlank(header("UserName")))
        data.Add("postedByName", OverrideBlank(header("PostedByName")))
        data.Add("reversedJournalNumber", OverrideBlank(header("ReversedJournalNumber")))
        data.Add("reversingJournalNumber", OverrideBlank(header("ReversingJournalNumber")))
        data.Add("cleared", OverrideBlank(header("Cleared")))
        ' The company is exposed by GLCompanyID and GLCompanyName; no GLCompanyKey is added to the
        ' response.
        data.Add("glCompanyID", OverrideBlank(header("GLCompanyID")))
        data.Add("glCompanyName", OverrideBlank(header("GLCompanyName")))
        data.Add("lineCount", OverrideBlank(header("LineCount")))
        data.Add("rateHistory", OverrideBlank(header("RateHistory")))
        ' Each detail row is mapped on its own. The response uses IDs and names for class, client,
        ' office and department, and only the project key is handled, through
        ' setProjectResponseKey.
        Dim dt As DataTable = CType(JournalEntry("lines"), DataTable)
        For Each dr As DataRow In dt.Rows
            line = New ASObject
            ' Detail keys are encrypted the same way as the entry key.
            line.Add("journalEntryDetailKey", Encrypt(dr("JournalEntryDetailKey")))
            line.Add("memo", OverrideBlank(dr("Memo")))
            line.Add("debitAmount", OverrideBlank(dr("DebitAmount")))
            line.Add("creditAmount", OverrideBlank(dr("CreditAmount")))
            line.Add("exchangeRate", OverrideBlank(dr("ExchangeRate")))
            line.Add("accountNumber", OverrideBlank(dr("AccountNumber")))
            line.Add("accountName", OverrideBlank(dr("AccountName")))
            line.Add("accountType", OverrideBlank(dr("AccountType")))
            line.Add("currencyID", OverrideBlank(dr("CurrencyID")))
            line.Add("classID", OverrideBlank(dr("ClassID")))
            line.Add("className", OverrideBlank(dr("ClassName")))
            line.Add("clientName", OverrideBlank(dr("ClientName")))
            line.Add("clientID", OverrideBlank(dr("ClientID")))
            line.Add("projectNumber", OverrideBlank(dr("ProjectNumber")))
            line.Add("projectName", OverrideBlank(dr("ProjectName")))
            Me.setProjectResponseKey(line, dr("ProjectKey")) ' Add projectKey when appropriate.
            line.Add("officeID", OverrideBlank(dr("OfficeID")))
            line.Add("officeName", OverrideBlank(dr("OfficeName")))
            line.Add("departmentName", OverrideBlank(dr("DepartmentName")))
            line.Add("targetGLCompanyID", OverrideBlank(dr("TargetGLCompanyID")))
            line.Add("targetGLCompanyName", OverrideBlank(dr("TargetGLCompanyName")))
            line.Add("glcExchangeRate", OverrideBlank(dr("GLCExchangeRate")))

            lines.Add(line)
        Next
        ' The lines go out as an ArrayList in the DataTable's row order.
        data.Add("lines", lines)
        Return data
    End Function

End Class
End Namespace
