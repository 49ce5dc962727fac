' Exposes admin Source records through the APIBase verb handlers. GET returns one source when an
' encrypted sourceKey is in the query, or the full list otherwise, converting the DataTable to an
' ArrayList. POST and PUT accept 1 to 100 items and map sourceName and active into an import
' record. Each record goes through the EDI importer, and an encrypted SourceKey is returned on
' success. DELETE runs only when AllowAPIDeletes is true and removes one source by sending it as a
' deleted row to updateSources.
Namespace WJAPP.API
    Public Class Sources
        Inherits APIBase
        Public Sub New(path As String)
            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()
            '  security check
            Dim allowAPIDeletes As Boolean = convertBoolean(GetAppSetting("AllowAPIDeletes"), False)
            ' Unless the setting converts to true, responseInvalid answers and no source is
            ' touched.
            If allowAPIDeletes = False Then
                responseInvalid()
            Else
                Dim objSource As New WJAPP.Modules.Admin.Source
                Dim objRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
                Dim reply As New com.TheSilentGroup.Fluorine.ASObject
                Try
                    If request.QueryString.HasKeys Then
                        If request.QueryString("sourceKey") IsNot Nothing Then
                            If request.QueryString("sourceKey").Length > 0 Then

                                ' updateSources takes a DataManager payload rather than a key. The
                                ' single decrypted key is wrapped as the only entry of
                                ' deletedItems and sent as the lines parameter.
                                Dim sources As New GALTEVIO.Framework.DataManager
                                Dim arr_sources As New ArrayList
                                Dim newRow As New com.TheSilentGroup.Fluorine.ASObject
                                ' Decrypt turns the client's encrypted sourceKey back into the
                                ' stored key.
                                newRow("SourceKey") = Decrypt(request.QueryString("sourceKey"))
                                arr_sources.Add(newRow)
                                sources.deletedItems = arr_sources.ToArray()

                                objRequest.clearParams()
                                objRequest.addParam("lines", sources.toASObject())
                                objSource.updateSources(objRequest)
                                reply.Add("message", "Source Deleted.")
                                appendSuccess(reply)
                                Return
                            End If
                        End If
                    End If
                    ' Reached when sourceKey is absent or empty.
                    errors.Add("-504")
                Catch ex As Exception
                    appendError("Unknown error: " & ex.Message, "", 500, Nothing)
                Finally

                End Try
            End If
        End Sub

        ''' <summary>
        ''' With a sourceKey query key, this returns one source by its encrypted sourceKey. Without
        ''' one, it returns the full list.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim objRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim pathParts As Array = OverrideBlank(path).Split("/"c)
            Dim sourceKey As Long = 0
            Dim objSource As New WJAPP.Modules.Admin.Source
            Dim dt As New DataTable

            Try
                ' When sourceKey is present but empty, -504 is recorded and dt stays the empty
                ' table created above, which is still added as source below.
                If request.QueryString("sourceKey") IsNot Nothing Then
                    If request.QueryString("sourceKey") IsNot Nothing Then
                        If request.QueryString("sourceKey").Length > 0 Then
                            sourceKey = Decrypt(request.QueryString("sourceKey"))
                            objRequest.clearParams()
                            objRequest.addParam("sourceKey", sourceKey)
                            Dim reply = objSource.getData(objRequest)
                            ' getData returns rows under data.table, while loadSources returns
                            ' them under data.list. Both are assigned to dt as a DataTable.
                            dt = reply("data")("table")
                        Else
                            errors.Add("-504")
                        End If
                    End If
                Else
                    objRequest.clearParams()
                    Dim reply = objSource.loadSources(objRequest)
                    dt = reply("data")("list")
                End If

                ' OverrideBlank maps a missing isZap to 0, so only isZap=1 selects the wrapped
                ' shape. For example, that gives [[{...},{...}]] instead of [{...},{...}].
                If OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                    Dim zapCol As New ArrayList
                    zapCol.Add(getArrayListFromDataTable(dt, Nothing, Nothing))
                    data.Add("source", zapCol)
                Else
                    data.Add("source", getArrayListFromDataTable(dt, Nothing, Nothing))
                End If


            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, "", 500, Nothing)
            Finally

            End Try
        End Sub

        'Source
        Public Overrides Sub postHandler()
            Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Sources, companyKey, userKey)
            Dim reply As New com.TheSilentGroup.Fluorine.ASObject
            Dim result As New com.TheSilentGroup.Fluorine.ASObject
            Dim response As New com.TheSilentGroup.Fluorine.ASObject

            ' At most 100 items per call. More than that gets -500 with 429, none gets -501 with
            ' 400, and in both cases no item is imported.
            If parms("array").Length > 100 Then
                reply.Clear()
                reply.Add("error", responseErrors("-500", "sources", Nothing))
                appendError(reply)
                WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
                Return
            ElseIf parms("array").Length = 0 Then
                reply.Clear()
                reply.Add("error", responseErrors("-501", "sources", Nothing))
                appendError(reply)
                WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                Return
            End If
            '  add
            For Each item In parms("array")
                reply = New com.TheSilentGroup.Fluorine.ASObject
                result = New com.TheSilentGroup.Fluorine.ASObject
                response = New com.TheSilentGroup.Fluorine.ASObject

                addSourceFields(response, item)
                result = edi.ProcessData(response, False)

                ' Errors use a new ASObject, so reply is not sent for a failed item. The item's
                ' gridKey is set first for responseErrors.
                If result.ContainsKey("errors") Then
                    Dim errorResponse As New com.TheSilentGroup.Fluorine.ASObject
                    If OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If
                    errorResponse.Add("error", responseErrors(result, "sources", WJAPP.API.APIBase.StatusCodes.BAD_REQUEST))
                    appendError(errorResponse)
                Else
                    ' The importer reports the key as SourceKey, and it is returned encrypted as
                    ' sourceKey.
                    If result.ContainsKey("SourceKey") Then
                        reply.Add("sourceKey", Encrypt(result("SourceKey")))
                    End If
                    reply.Add("data", item)
                    appendSuccess(reply)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Runs the same steps as postHandler, including the False argument to ProcessData.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.Sources, companyKey, userKey)
            Dim reply As New com.TheSilentGroup.Fluorine.ASObject
            Dim result As New com.TheSilentGroup.Fluorine.ASObject
            Dim response As New com.TheSilentGroup.Fluorine.ASObject

            If parms("array").Length > 100 Then
                reply.Clear()
                reply.Add("error", responseErrors("-500", "sources", Nothing))
                appendError(reply)
                WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
                Return
            ElseIf parms("array").Length = 0 Then
                reply.Clear()
                reply.Add("error", responseErrors("-501", "sources", Nothing))
                appendError(reply)
                WJAPP.API.APIBase.setupResponse(context, WJAPP.API.APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")
                Return
            End If
            '  add
            For Each item In parms("array")
                reply = New com.TheSilentGroup.Fluorine.ASObject
                result = New com.TheSilentGroup.Fluorine.ASObject
                response = New com.TheSilentGroup.Fluorine.ASObject

                addSourceFields(response, item)
                ' Each item's import result decides whether it gets an error entry or a success
                ' entry.
                result = edi.ProcessData(response, False)

                If result.ContainsKey("errors") Then
                    Dim errorResponse As New com.TheSilentGroup.Fluorine.ASObject
                    If OverrideBlank(item("gridKey")).Length > 0 Then
                        gridKey = item("gridKey")
                    End If
                    errorResponse.Add("error", responseErrors(result, "sources", WJAPP.API.APIBase.StatusCodes.BAD_REQUEST))
                    appendError(errorResponse)
                Else
                    If result.ContainsKey("SourceKey") Then
                        reply.Add("sourceKey", Encrypt(result("SourceKey")))
                    End If
                    reply.Add("data", item)
                    appendSuccess(reply)
                End If
            Next
        End Sub

        ''' <summary>
        ''' dest is the import record and src the raw request item. Only sourceName and active are
        ''' copied, along with the isImport flag.
        ''' </summary>
        Private Sub addSourceFields(ByVal dest As com.TheSilentGroup.Fluorine.ASObject, ByVal src As Object)
            dest("isImport") = isImport
            addField(dest, src, "SourceName", "sourceName", False, Nothing)
            addField(dest, src, "Active", "active", False, Nothing)
        End Sub
    End Class
End Namespace
