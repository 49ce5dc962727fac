' Serves a REST-style API for company offices: list or fetch offices, create and update them
' through the EDI Offices importer, and delete them through the Office admin module. Every write
' handler accepts between 1 and 100 entries in parms("array"). An empty or oversized batch is
' rejected as a whole, with no rows processed, and each accepted entry gets its own success or
' error response. addOfficeFields maps API field names onto importer column names for both POST
' and PUT.
Imports GALTEVIO.Framework.Web.HandlerMethods
Imports GALTEVIO.Framework
Imports WJAPP.Modules
Imports WJAPP.Framework
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.API
Public Class Offices
    Inherits APIBase

    Sub New(path As String)
        Me.path = path
    End Sub

    ''' <summary>
    ''' Deletes need the same AllowAPIDeletes setting as other resources, and the batch size is
    ''' checked before any row is touched.
    ''' </summary>
    Public Overrides Sub deleteHandler()
        Dim canDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
        If Not canDelete Then
            responseInvalid()
        Else
            Dim m As New WJAPP.Modules.Admin.Office
            Dim req As New RemoteObjectRequest(companyKey, userKey)
            Dim res As New ASObject
            Dim ret As ASObject

            ' For example, 101 entries return -900 with TOO_MANY_REQUESTS, while exactly 100 are
            ' processed. Deletes use codes -900 and -901, where POST and PUT use -500 and -501.
            If parms("array").Length > 100 Then
                res.Clear()
                res.Add("error", responseErrors("-900", "offices"))
                appendError(res)
                setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                res.Clear()
                res.Add("error", responseErrors("-901", "offices"))
                appendError(res)
                setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Else
                For Each obj In parms("array")
                    res = New ASObject

                    Dim dm As New DataManager
                    Dim ar As New ArrayList
                    Dim del As New ASObject
                    ' Each office is removed by a DataManager change set holding only its
                    ' decrypted OfficeKey, passed to updateOffice as "lines".
                    del("OfficeKey") = Decrypt(obj("officeKey"))
                    ar.Add(del)

                    dm.deletedItems = ar.ToArray
                    req.clearParams()
                    req.addParam("lines", dm.toASObject)
                    ret = m.updateOffice(req)

                    ' A Nothing result from updateOffice is reported as a success; only a result
                    ' that carries "errors" is reported as a failure.
                    If Not ret Is Nothing AndAlso ret.ContainsKey("errors") Then
                        Dim error2 As New ASObject
                        error2.Add("error", responseErrors(ret, "offices", APIBase.StatusCodes.BAD_REQUEST))
                        appendError(error2)
                    Else
                        res.Add("message", "Office successfully Deleted.")
                        appendSuccess(res)
                    End If

                Next
            End If
        End If
    End Sub

    ''' <summary>
    ''' With no officeKey, all of the company's offices are listed. With officeKey, one office is
    ''' returned.
    ''' </summary>
    Public Overrides Sub getHandler()

        Dim m As New WJAPP.Modules.Admin.Office
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Dim parts() = OverrideBlank(path).Split("/")
        Dim officeKey As Long = 0
        Dim tbl As New DataTable

        Try

            ' Only a request that carries the officeKey query key leads here.
            If Not request.QueryString("officeKey") Is Nothing Then
                ' An officeKey that is present but empty adds error -504 and leaves tbl as an
                ' empty table, so "office" is still added to the response.
                If Not request.QueryString("officeKey") Is Nothing Then
                    If request.QueryString("officeKey").Length > 0 Then
                        officeKey = Decrypt(request.QueryString("officeKey"))
                        req.clearParams()
                        req.addParam("OfficeKey", officeKey)
                        req.addParam("CompanyKey", companyKey)
                        Dim res As ASObject = m.getData(req)
                        tbl = res("data")("table")
                    Else
                        errors.Add("-504")
                    End If
                End If


            Else

                req.clearParams()
                req.addParam("CompanyKey", companyKey)
                Dim sRes As ASObject = m.loadOffices(req)
                ' Without an officeKey, every office of the company comes from loadOffices, under
                ' data, then list.
                tbl = sRes("data")("list")

            End If

            ' When isZap is 1, the row list is wrapped in a one-element ArrayList; otherwise the
            ' rows are returned directly. A missing isZap counts as 0.
            If OverrideBlank(request.QueryString("isZap"), 0) = 1 Then
                Dim arr As New ArrayList
                arr.Add(getArrayListFromDataTable(tbl))
                data.Add("office", arr)
            Else
                data.Add("office", getArrayListFromDataTable(tbl))
            End If

        Catch ex As Exception
            appendError("Unknown error: " & ex.Message)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Uses the same batch limits and per-row flow as putHandler. The only difference is that
    ''' ProcessData is called without its second argument.
    ''' </summary>
    Public Overrides Sub postHandler()

        Dim cra2 As New WJAPP.Framework.EDI(EDI.ImportType.Offices, Me.companyKey, Me.userKey)

        Dim res As New ASObject
        Dim ret As New ASObject
        Dim params2 As New ASObject

        If parms("array").Length > 100 Then
            res.Clear()
            res.Add("error", responseErrors("-500", "offices"))
            appendError(res)
            setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms("array").Length = 0 Then
            res.Clear()
            res.Add("error", responseErrors("-501", "offices"))
            appendError(res)
            setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
        Else
            For Each obj In parms("array")
                res = New ASObject
                ret = New ASObject
                params2 = New ASObject

                addOfficeFields(params2, obj)
                ret = cra2.ProcessData(params2)

                ' When the importer returns an OfficeKey, it is encrypted into res, but res is
                ' only sent if the row has no errors.
                If ret.ContainsKey("OfficeKey") Then
                    res.Add("officeKey", Encrypt(ret("OfficeKey")))
                End If

                If ret.ContainsKey("errors") Then
                    Dim error2 As New ASObject
                    ' Storing gridKey before responseErrors lets the error refer to the caller's
                    ' row.
                    If OverrideBlank(obj("gridKey")).Length > 0 Then
                        gridKey = obj("gridKey")
                    End If
                    error2.Add("error", responseErrors(ret, "offices", APIBase.StatusCodes.BAD_REQUEST))
                    appendError(error2)
                Else
                    res.Add("data", obj)
                    appendSuccess(res)
                End If

            Next
        End If

    End Sub

    ''' <summary>
    ''' Each row is sent to ProcessData with True as its second argument. Responses are reported per
    ''' row, as in postHandler.
    ''' </summary>
    Public Overrides Sub putHandler()

        Dim cra2 As New WJAPP.Framework.EDI(EDI.ImportType.Offices, Me.companyKey, Me.userKey)
        Dim res As New ASObject
        Dim ret As New ASObject
        Dim params2 As New ASObject

        If parms("array").Length > 100 Then
            res.Clear()
            res.Add("error", responseErrors("-500", "offices"))
            appendError(res)
            setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
        ElseIf parms("array").Length = 0 Then
            res.Clear()
            res.Add("error", responseErrors("-501", "offices"))
            appendError(res)
            setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
        Else
            For Each obj In parms("array")
                res = New ASObject
                ret = New ASObject
                params2 = New ASObject

                addOfficeFields(params2, obj)
                ret = cra2.ProcessData(params2, True)

                If ret.ContainsKey("OfficeKey") Then
                    res.Add("officeKey", Encrypt(ret("OfficeKey")))
                End If

                If ret.ContainsKey("errors") Then
                    Dim error2 As New ASObject
                    If OverrideBlank(obj("gridKey")).Length > 0 Then
                        gridKey = obj("gridKey")
                    End If
                    error2.Add("error", responseErrors(ret, "offices", APIBase.StatusCodes.BAD_REQUEST))
                    appendError(error2)
                Else
                    res.Add("data", obj)
                    appendSuccess(res)
                End If

            Next

        End If
    End Sub

    ''' <summary>
    ''' Sets isImport and copies the five office fields from API names such as officeID to importer
    ''' columns such as OfficeID.
    ''' </summary>
    Private Sub addOfficeFields(dest As ASObject, src As Object)
        dest("isImport") = isImport
        addField(dest, src, "OfficeID", "officeID")
        addField(dest, src, "OfficeName", "officeName")
        addField(dest, src, "ProjectNumPrefix", "projectNumPrefix")
        addField(dest, src, "NextProjectNum", "nextProjectNum")
        addField(dest, src, "Active", "active")
    End Sub

End Class
End Namespace
