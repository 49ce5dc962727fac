Imports GALTEVIO.Instant
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class CalendarResources : Inherits APIBase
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
            'get calendar resource
            Dim bizObject As New MELVOTRO.Modules.Admin.CM.CalendarResource()
            Dim calendarResourceRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim response As New ASObject
            Dim rtArray As New ASObject
            Try
                ' A missing query string, a missing key and an empty key all give the same -504
                ' code.
                If request.QueryString.HasKeys() Then
                    If request.QueryString("calendarResourceKey") IsNot Nothing Then
                        'querystring key found, delete calendar resource
                        If request.QueryString("calendarResourceKey").Length > 0 Then
                            Dim dm As New GALTEVIO.Framework.DataManager
                            Dim DeletedList As New ArrayList()
                            Dim HT As New ASObject
                            ' The client sends the encrypted key, and it is decrypted here so the
                            ' delete row holds the stored key. A key that fails to decrypt ends up
                            ' in the Catch below as an unknown error.
                            HT("CalendarResourceKey") = Decrypt(request.QueryString("calendarResourceKey"))
                            DeletedList.Add(HT)
                            ' Deletion goes through the same update call as saves. The one row is
                            ' placed in deletedItems, so only the resource with that key is
                            ' removed.
                            dm.deletedItems = DeletedList.ToArray
                            calendarResourceRequest.clearParams()
                            calendarResourceRequest.addParam("lines", dm.toASObject)
                            bizObject.updateCalendarResources(calendarResourceRequest)
                            response.Add("message", "Calendar Resource Deleted.")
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
    ''' Returns one resource when calendarResourceKey is given, or every resource when the query
    ''' string is empty. Other query keys without calendarResourceKey load nothing, so an empty list
    ''' is returned.
    ''' </summary>
    Public Overrides Sub getHandler()
        Dim calendarResourceRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        'parse the url and look for params
        Dim urlParams As Array = OverrideBlank(path).Split("/")
        Dim calendarResourceKey As Long = 0
        'get calendar resource
        Dim bizObject As New MELVOTRO.Modules.Admin.CM.CalendarResource
        Dim calendarResourceTable As DataTable = New DataTable
        Try
            If request.QueryString("calendarResourceKey") IsNot Nothing Then
                If request.QueryString("calendarResourceKey") IsNot Nothing Then
                    'querystring key found, get calendar resource data
                    If request.QueryString("calendarResourceKey").Length > 0 Then
                        'set calendar resource key
                        calendarResourceKey = Decrypt(request.QueryString("calendarResourceKey"))
                        calendarResourceRequest.clearParams()
                        calendarResourceRequest.addParam("calendarResourceKey", calendarResourceKey)
                        Dim hsR2 As ASObject = bizObject.getData(calendarResourceRequest)
                        calendarResourceTable = hsR2.Item("data").Item("table")
                    Else
                        'key url param given but nothing specified
                        errors.Add("-504")
                    End If
                End If
            Else
                'no key param given
                'make a call to the biz object to load the calendar resources
                'companyKey, userKey are currently only set for login and apikey protected requests
                'can be set for custom requests if need be
                calendarResourceRequest.clearParams()
                Dim hsR2 As ASObject = bizObject.loadCalendarResources(calendarResourceRequest)
                calendarResourceTable = hsR2.Item("data").Item("list")
            End If

            ' isZap=1 wraps the rows in an extra outer list. A missing isZap counts as 0 and
            ' returns the plain row list.
            If OverrideBlank(request.QueryString("isZap"), 0) = 1 Then
                Dim list As New ArrayList
                list.Add(getArrayListFromDataTable(calendarResourceTable))
                data.Add("calendarResource", list)
            Else
                data.Add("calendarResource", getArrayListFromDataTable(calendarResourceTable))
            End If

        Catch ex As Exception
            appendError("Unknown error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Saves a batch of 1 to 100 resources through the import layer. The size check runs before any
    ''' item is processed, so an oversized or empty batch saves nothing.
    ''' </summary>
    Public Overrides Sub postHandler()
        'EDI import class to handle data validation and saves
        Dim bizObject As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.CalendarResources, companyKey, userKey)
        'client response for each object we need to update
        Dim response As New ASObject, results As New ASObject, data As New ASObject
        'checking for proper structure and data before making changes
        If parms("array").Length > 100 Then
            'more than 100 requests given
            response.Clear()
            response.Add("error", responseErrors("-500", "calendarResources"))
            appendError(response)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms("array").Length = 0 Then
            'no requests given
            response.Clear()
            response.Add("error", responseErrors("-501", "calendarResources"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else
            'data must be ok, try to do the work
            'loop through each
            For Each resource In parms("array")
                ' These three objects are rebuilt for each item so that fields and results from
                ' one item never carry into the next.
                response = New ASObject 'clear error/success for each loop
                results = New ASObject
                data = New ASObject
                addCalendarResourceFields(data, resource)
                'call to bizobj
                results = bizObject.ProcessData(data)
                'check results for errors in processing data
                If results.ContainsKey("errors") Then
                    'save error info
                    Dim dError As New ASObject
                    'if the biz obj returned a gridKey, use that for the response
                    If OverrideBlank(resource("gridKey")).Length > 0 Then gridKey = resource("gridKey")
                    dError.Add("error", responseErrors(results, "calendarResources", StatusCodes.BAD_REQUEST))
                    appendError(dError)
                Else
                    'successful update
                    If results.ContainsKey("CalendarResourceKey") Then
                        ' New keys are encrypted so the client gets back the same form it later
                        ' passes to get and delete.
                        response.Add("calendarResourceKey", Encrypt(results("CalendarResourceKey")))
                    End If
                    response.Add("data", resource)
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
        Dim bizObject As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.CalendarResources, companyKey, userKey)
        'client response for each object we need to update
        Dim response As New ASObject, results As New ASObject, data As New ASObject
        'checking for proper structure and data before making changes
        If parms("array").Length > 100 Then
            'more than 100 requests given
            response.Clear()
            response.Add("error", responseErrors("-500", "calendarResources"))
            appendError(response)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms("array").Length = 0 Then
            'no requests given
            response.Clear()
            response.Add("error", responseErrors("-501", "calendarResources"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
        Else
            'data must be ok, try to do the work
            'loop through each
            For Each resource In parms("array")
                response = New ASObject 'clear error/success for each loop
                results = New ASObject
                data = New ASObject
                addCalendarResourceFields(data, resource)
                'call to bizobj
                results = bizObject.ProcessData(data)
                'check results for errors in processing data
                If results.ContainsKey("errors") Then
                    'save error info
                    Dim dError As New ASObject
                    'if the biz obj returned a gridKey, use that for the response
                    If OverrideBlank(resource("gridKey")).Length > 0 Then gridKey = resource("gridKey")
                    dError.Add("error", responseErrors(results, "calendarResources", StatusCodes.BAD_REQUEST))
                    appendError(dError)
                Else
                    'successful update
                    If results.ContainsKey("CalendarResourceKey") Then
                        response.Add("calendarResourceKey", Encrypt(results("CalendarResourceKey")))
                    End If
                    response.Add("data", resource)
                    appendSuccess(response)
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Copies the client's camelCase field into the PascalCase name the import layer reads, and
    ''' fills dest in place. Only ResourceName is mapped, so other client fields are not passed on.
    ''' </summary>
    Private Sub addCalendarResourceFields(ByVal dest As ASObject, ByVal src As Object)
        'common fields
        dest.Item("isImport") = isImport
        'specific fields for calendar resource
        addField(dest, src, "ResourceName", "resourceName")
    End Sub
End Class
End Namespace
