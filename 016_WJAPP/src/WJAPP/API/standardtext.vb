' Exposes standard text records over the API by extending APIBase with GET, POST, PUT and DELETE
' handlers. Reads and deletes go straight to the purchasing StandardText module through a
' RemoteObjectRequest scoped to companyKey and userKey. For those, the record key arrives
' encrypted in the query string and is decrypted before use. Writes take a batch in
' parms("array"), map each item's camelCase fields onto import field names in
' addStandardTextFields, and hand the item to the EDI importer one at a time. Outcomes are
' recorded through the inherited errors, data and appendSuccess/appendError members rather than
' returned.
Imports WJAPP.API
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API

    Public Class StandardText
        Inherits APIBase

        ''' <summary>
        ''' Initializes a new instance of the <see cref="StandardText"/> class.
        ''' </summary>
        ''' <param name="path">The path.</param>
        Sub New(path As String)
            Me.path = path
        End Sub

        ''' <summary>
        ''' Deletes the handler.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            ' convertBoolean is given False as its default, so unless the AllowAPIDeletes setting
            ' reads as true the request gets responseInvalid and no key is even looked at.
            Dim canDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
            If Not canDelete Then
                responseInvalid()
                Exit Sub
            End If

            Dim pc As New MELVOTRO.Modules.Admin.Purchasing.StandardText
            Dim r As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim response As New ASObject
            Try
                ' The three nested checks (any query keys, a standardTextKey entry, a non-empty
                ' value) each end in the same -504 error, so a missing key and an empty key are
                ' reported identically.
                If request.QueryString.HasKeys Then
                    If Not IsNothing(request.QueryString("standardTextKey")) Then
                        If request.QueryString("standardTextKey").Length > 0 Then
                            'delete import data
                            r.clearParams()
                            ' The key is expected in the encrypted form that postHandler returns,
                            ' and is decrypted before being passed as StandardTextKey.
                            r.addParam("StandardTextKey", Decrypt(request.QueryString("standardTextKey")))
                            pc.deleteText(r)

                            response.Add("message", "Standard Text Deleted.")
                            appendSuccess(response)
                        Else
                            errors.Add("-504") 'standardEncryptedKey
                        End If
                    Else
                        errors.Add("-504") 'standardEncryptedKey
                    End If
                Else
                    errors.Add("-504") 'standardEncryptedKey
                End If
            Catch ex As Exception
                ' Exceptions from decryption or deleteText become an error entry carrying the
                ' exception message instead of leaving the handler.
                appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Gets the handler.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim req As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim args As Array = u.OverrideBlank(path).Split("/")
            Dim dt As New DataTable
            Dim standardTextKey As Long = 0

            Dim pc As New MELVOTRO.Modules.Admin.Purchasing.StandardText
            Dim ikey As String = "standardTextKey"
            Dim pn As String = "standardText"
            Try
                ' Only a standardTextKey skips the load-all branch; isZap alone still loads all.
                If Not IsNothing(request.QueryString(ikey)) Then
                    'retrieve one standard text
                    If Not IsNothing(request.QueryString(ikey)) Then
                        If request.QueryString(ikey).Length > 0 Then
                            standardTextKey = Decrypt(request.QueryString(ikey))
                            req.clearParams()
                            req.addParam(ikey, standardTextKey)
                            Dim pdr As ASObject = pc.getData(req)
                            ' A single record comes back under data.table, while the load-all
                            ' branch reads data.list; either way dt ends up holding the rows to
                            ' convert.
                            dt = pdr("data")("table")
                        Else
                            ' With an empty key dt stays the empty table created above, so the
                            ' response carries the -504 error and also an empty standardText list.
                            errors.Add("-504")
                            'key is required field.
                        End If
                    End If
                Else
                    'retrieve all standard texts
                    req.clearParams()
                    Dim pdr As ASObject = pc.loadText(req)
                    dt = pdr("data")("list")
                End If
                'if there is isZap value make sure only one object is return
                'replace with a grid that has 1 object
                If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                    Dim onlyOne As New ArrayList
                    onlyOne.Add(getArrayListFromDataTable(dt))
                    data.Add(pn, onlyOne)
                Else
                    data.Add(pn, getArrayListFromDataTable(dt))
                End If

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Posts the handler.
        ''' </summary>
        Public Overrides Sub postHandler()
            ' Each item goes through a StandardText import, so validation and key assignment
            ' happen in EDI.ProcessData, not in this class.
            Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.StandardText, companyKey, userKey)
            Dim result As New ASObject
            Dim temp As New ASObject
            ' This local data shadows the inherited response data; it only carries fields to EDI,
            ' and results reach the caller through appendSuccess and appendError.
            Dim data As New ASObject
            ' Batches are capped at 100 items (answered with 429) and must not be empty (answered
            ' with 400); in both cases nothing is imported.
            If parms("array").Length > 100 Then
                result.Clear()
                result.Add("error", responseErrors("-500", "standardText"))
                appendError(result)

                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                result.Clear()
                result.Add("error", responseErrors("-501", "standardText"))
                appendError(result)

                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else

                ' Items are handled independently: a failing item records an error and the loop
                ' moves on, so one request can return a mix of successes and errors.
                For Each s As Object In parms("array")
                    result = New ASObject
                    temp = New ASObject
                    data = New ASObject

                    addStandardTextFields(data, s)

                    temp = edi.ProcessData(data)

                    If temp.ContainsKey("errors") Then
                        Dim resp As New ASObject
                        'add grid key if passed in
                        If u.OverrideBlank(s("gridKey")).Length > 0 Then
                            ' gridKey is a class-level value that is assigned here but never
                            ' cleared, so a later failing item without a gridKey keeps the
                            ' previous item's value.
                            gridKey = s("gridKey")
                        End If
                        resp.Add("error", responseErrors(temp, "standardText", StatusCodes.BAD_REQUEST))
                        appendError(resp)
                    Else
                        ' The new key is returned encrypted, the form getHandler and deleteHandler
                        ' decrypt from standardTextKey, and the submitted item is echoed back as
                        ' data.
                        If temp.ContainsKey("StandardTextKey") Then result.Add("standardTextKey", Encrypt(temp("StandardTextKey")))
                        result.Add("data", s)
                        appendSuccess(result)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Puts the handler.
        ''' </summary>
        Public Overrides Sub putHandler()
            ' Follows postHandler step for step with the same StandardText import; nothing in this
            ' method tells an update apart from a create.
            Dim edi As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.StandardText, companyKey, userKey)
            Dim result As New ASObject
            Dim temp As New ASObject
            Dim data As New ASObject
            If parms("array").Length > 100 Then
                result.Clear()
                result.Add("error", responseErrors("-500", "standardText"))
                appendError(result)

                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                result.Clear()
                result.Add("error", responseErrors("-501", "standardText"))
                appendError(result)

                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else

                For Each s As Object In parms("array")
                    result = New ASObject
                    temp = New ASObject
                    data = New ASObject

                    addStandardTextFields(data, s)

                    temp = edi.ProcessData(data)

                    If temp.ContainsKey("errors") Then
                        Dim resp As New ASObject
                        'add grid key if passed in
                        If u.OverrideBlank(s("gridKey")).Length > 0 Then
                            gridKey = s("gridKey")
                        End If
                        resp.Add("error", responseErrors(temp, "standardText", StatusCodes.BAD_REQUEST))
                        appendError(resp)
                    Else
                        If temp.ContainsKey("StandardTextKey") Then result.Add("standardTextKey", Encrypt(temp("StandardTextKey")))
                        result.Add("data", s)
                        appendSuccess(result)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Adds the standard text fields.
        ''' </summary>
        ''' <param name="dest">The dest.</param>
        ''' <param name="src">The source.</param>
        Private Sub addStandardTextFields(dest As ASObject, src As Object)
            ' isImport is set first, then each addField names the import field and the request key
            ' it is read from, e.g. the import's TextName comes from the item's textName.
            dest("isImport") = isImport
            addField(dest, src, "Type", "type")
            addField(dest, src, "TextName", "textName")
            addField(dest, src, "StandardText", "standardText")
            addField(dest, src, "Active", "active")
        End Sub

    End Class

End Namespace
