Imports GALTEVIO.Instant
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class CalendarTypes : Inherits APIBase
    Public Sub New(path As String)
        MyBase.New()
        Me.path = path
    End Sub

    ''' <summary>
    ''' Deletes run only when the AllowAPIDeletes app setting is on. Otherwise the request is
    ''' refused without reading the query string.
    ''' </summary>
    Public Overrides Sub deleteHandler()
        Dim allowDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

        If Not allowDeletes Then
            'return invalid status code
            responseInvalid()
        Else
            'get calendar type
            Dim bizObject As New MELVOTRO.Modules.Admin.CM.CalendarType()
            Dim calendarTypeRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim response As New ASObject
            Try
                ' A missing query string, a missing key and an empty key all give the same -504
                ' code.
                If request.QueryString.HasKeys() Then
                    If request.QueryString("calendarTypeKey") IsNot Nothing Then
                        'querystring key found, delete calendar type
                        If request.QueryString("calendarTypeKey").Length > 0 Then
                            Dim dm As New GALTEVIO.Framework.DataManager
                            Dim DeletedList As New ArrayList()
                            Dim HT As New ASObject
                            ' The encrypted key from the client is decrypted so the delete row
                            ' holds the stored key. A key that cannot be decrypted ends up in the
                            ' Catch below as an unknown error.
                            HT("CalendarTypeKey") = Decrypt(request.QueryString("calendarTypeKey"))
                            DeletedList.Add(HT)
                            dm.deletedItems = DeletedList.ToArray
                            calendarTypeRequest.clearParams()
                            calendarTypeRequest.addParam("lines", dm.toASObject)
                            ' The delete is sent through the update call. The single row sits in
                            ' deletedItems, so only the type with that key is removed.
                            bizObject.updateMeetingTypes(calendarTypeRequest)
                            response.Add("message", "Calendar Type Deleted.")
                            appendSuccess(response)
                        Else
                            'key url param given but nothing specified
                            errors.Add("-504")
                        End If
                    Else
                        'no key param given
                        errors.Add("-504")
                    End If
                Else
                    'no key param given
                    errors.Add("-504")
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Returns one type when calendarTypeKey is given, or all types when the query string is empty.
    ''' Other query keys without calendarTypeKey load nothing and give an empty list.
    ''' </summary>
    Public Overrides Sub getHandler()
        Dim calendarTypeRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        'parse the url and look for params
        Dim urlParams As Array = OverrideBlank(path).Split("/")

        Dim hsResponse As New ASObject
        Dim calendarTypeTable As DataTable = New DataTable
        Dim calendarTypeKey As Long = 0
        Dim bizObject As New MELVOTRO.Modules.Admin.CM.CalendarType
        ' This name is both the query parameter that is read and the parameter passed to getData,
        ' so renaming it changes both.
        Dim keyParamName As String = "calendarTypeKey"
        ' The same name labels error responses and the data entry, so clients look for it under
        ' this key.
        Dim calendarTypeName As String = "calendarType"
        Try
            If request.QueryString(keyParamName) IsNot Nothing Then
                If request.QueryString(keyParamName) IsNot Nothing Then
                    'querystring key found, get calendar type data
                    If request.QueryString(keyParamName).Length > 0 Then
                        'set calendar type key
                        calendarTypeKey = Decrypt(request.QueryString(keyParamName))
                        calendarTypeRequest.clearParams()
                        calendarTypeRequest.addParam(keyParamName, calendarTypeKey)
                        Dim hsR2 As ASObject = bizObject.getData(calendarTypeRequest)
                        ' A denied read returns -905 and leaves at once, before anything is added
                        ' to data. The client gets the error and no calendarType entry.
                        If hsR2.Item("accessDenied") Then
                            hsResponse.Clear()
                            hsResponse.Add("error", responseErrors("-905", calendarTypeName))
                            appendError(hsResponse)
                            Exit Sub
                        End If
                        calendarTypeTable = hsR2.Item("data").Item("table")
                    Else
                        'key url param given but nothing specified
                        errors.Add("-504")
                    End If
                End If
            Else
                'no key param given
                'make a call to the biz object to load the meeting types
                'companyKey, userKey are currently only set for login and apikey protected requests
                'can be set for custom requests if need be
                calendarTypeRequest.clearParams()
                Dim hsR2 As ASObject = bizObject.loadmeetingTypes(calendarTypeRequest)
                calendarTypeTable = hsR2.Item("data").Item("list")
            End If

            ' isZap=1 nests the rows inside one extra list. A missing isZap counts as 0.
            If OverrideBlank(request.QueryString("isZap"), 0) = 1 Then
                Dim list As New ArrayList
                list.Add(getArrayListFromDataTable(calendarTypeTable))
                data.Add(calendarTypeName, list)
            Else
                data.Add(calendarTypeName, getArrayListFromDataTable(calendarTypeTable))
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves a batch of 1 to 100 types through the import layer. The size check comes first, so an
    ''' oversized or empty batch saves nothing.
    ''' </summary>
    Public Overrides Sub postHandler()
        'EDI import class to handle data validation and saves
        Dim bizObject As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.CalendarTypes, companyKey, userKey)
        'client response for each object we need to update
        Dim response As New ASObject, results As New ASObject, data As New ASObject
        'checking for proper structure and data before making changes
        If parms("array").Length > 100 Then
            'more than 100 requests given
            response.Clear()
            response.Add("error", responseErrors("-500", "calendarType"))
            appendError(response)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms("array").Length = 0 Then
            'no requests given
            response.Clear()
            response.Add("error", responseErrors("-501", "calendarType"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else
            'data must be ok, try to do the work
            'loop through each
            For Each calendarType In parms("array")
                ' These objects are rebuilt per item so one item's fields and results never leak
                ' into the next.
                response = New ASObject 'clear error/success for each loop
                results = New ASObject
                data = New ASObject

                addCalendarTypeFields(data, calendarType)
                'call to bizobj
                results = bizObject.ProcessData(data)

                'check results for errors in processing data
                If results.ContainsKey("errors") Then
                    'save error info
                    Dim dError As New ASObject
                    'if the biz obj returned a gridKey, use that for the response
                    If OverrideBlank(calendarType("gridKey")).Length > 0 Then gridKey = calendarType("gridKey")
                    dError.Add("error", responseErrors(results, "calendarType", StatusCodes.BAD_REQUEST))
                    appendError(dError)
                Else
                    'successful update
                    If results.ContainsKey("CalendarTypeKey") Then
                        ' The returned key is encrypted to the same form clients use for get and
                        ' delete.
                        response.Add("calendarTypeKey", Encrypt(results("CalendarTypeKey")))
                    End If
                    response.Add("data", calendarType)
                    appendSuccess(response)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Same batch limits and per-item flow as postHandler, with the same import number.
    ''' </summary>
    Public Overrides Sub putHandler()
        'EDI import class to handle data validation and saves
        Dim bizObject As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.CalendarTypes, companyKey, userKey)
        'client response for each object we need to update
        Dim response As New ASObject, results As New ASObject, data As New ASObject
        'checking for proper structure and data before making changes
        If parms("array").Length > 100 Then
            'more than 100 requests given
            response.Clear()
            response.Add("error", responseErrors("-500", "calendarType"))
            appendError(response)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms("array").Length = 0 Then
            'no requests given
            response.Clear()
            response.Add("error", responseErrors("-501", "calendarType"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else
            'data must be ok, try to do the work
            'loop through each
            For Each calendarType In parms("array")
                response = New ASObject 'clear error/success for each loop
                results = New ASObject
                data = New ASObject

                addCalendarTypeFields(data, calendarType)
                'call to bizobj
                results = bizObject.ProcessData(data)

                'check results for errors in processing data
                If results.ContainsKey("errors") Then
                    'save error info
                    Dim dError As New ASObject
                    'if the biz obj returned a gridKey, use that for the response
                    If OverrideBlank(calendarType("gridKey")).Length > 0 Then gridKey = calendarType("gridKey")
                    dError.Add("error", responseErrors(results, "calendarType", StatusCodes.BAD_REQUEST))
                    appendError(dError)
                Else
                    'successful update
                    If results.ContainsKey("CalendarTypeKey") Then
                        response.Add("calendarTypeKey", Encrypt(results("CalendarTypeKey")))
                    End If
                    response.Add("data", calendarType)
                    appendSuccess(response)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps the three client fields in camelCase to the PascalCase names the import layer reads,
    ''' filling dest in place. Fields not listed here are not passed on.
    ''' </summary>
    Private Sub addCalendarTypeFields(ByVal dest As ASObject, ByVal src As Object)
        'common fields
        dest.Item("isImport") = isImport
        'specific fields for calendar type
        addField(dest, src, "TypeName", "typeName")
        addField(dest, src, "TypeColor", "typeColor")
        addField(dest, src, "DisplayOrder", "displayOrder")
    End Sub

End Class
End Namespace
