' Serves media market records over an HTTP-verb API, with one override per verb, and reports
' results through the base class's appendSuccess and appendError. GET returns one market, looked
' up by a decrypted query-string key, or every market, and writes the rows into the shared data
' collection. DELETE only works when an app setting allows it, and it passes the decrypted key to
' the admin module as a single deleted item. POST and PUT accept a batch of 1 to 100 items and run
' each one through an EDI import. Each item then gets its own success entry, holding the encrypted
' key, or its own error entry.
Imports WJAPP.Framework

Namespace WJAPP.API
Public Class MediaMarkets
    Inherits APIBase

    Public Sub New(ByVal path As String)
        Me.path = path
    End Sub
    'API/MediaMarkets/deleteHandler
    Public Overrides Sub deleteHandler()
        ' False is passed as the fallback, so deletes stay off unless the setting turns them on.
        Dim allowDeletes As Boolean = convertBoolean(GetAppSetting("AllowAPIDeletes"), False)
        If Not allowDeletes Then
            responseInvalid()
            Exit Sub
        End If

        Dim jobs As New Modules.Admin.MediaMarket
        Dim rObj As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim parms As New com.TheSilentGroup.Fluorine.ASObject
        Try
            If Me.request.QueryString.HasKeys Then
                If Not Me.request.QueryString("mediaMarketKey") Is Nothing Then
                    If Me.request.QueryString("mediaMarketKey").Length > 0 Then
                        Dim items As New GALTEVIO.Framework.DataManager
                        Dim deletes As New ArrayList()
                        Dim item As New com.TheSilentGroup.Fluorine.ASObject
                        ' The client only ever sees encrypted keys, so the key is decrypted before
                        ' it is wrapped as the one deleted line.
                        item.Item("MediaMarketKey") = Decrypt(Me.request.QueryString("mediaMarketKey"))
                        deletes.Add(item)
                        ' Only deletedItems is filled in here, and updateMediaMarkets receives it
                        ' under the "lines" parameter.
                        items.deletedItems = deletes.ToArray()
                        rObj.clearParams()
                        rObj.addParam("lines", items.toASObject)
                        jobs.updateMediaMarkets(rObj)
                        parms.Add("message", "Media Market Deleted.")
                        appendSuccess(parms)
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Else
                ' A request with no query string, no mediaMarketKey or an empty one records -504,
                ' and nothing is deleted.
                errors.Add("-504")
            End If
        Catch ex As Exception
            ' Any exception becomes a single error entry carrying its message, and the Finally
            ' block does nothing.
            appendError("Unknown error: " + ex.Message)
        Finally
        End Try
    End Sub

    'API/MediaMarkets/getHandler
    Public Overrides Sub getHandler()
        Dim rObj As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim parts() = OverrideBlank(path).Split("/")
        Dim mediaMarketKey As Long = 0
        Dim jobs As New Modules.Admin.MediaMarket
        Dim rs As New DataTable
        Try
            ' If the query string has keys but no mediaMarketKey, neither branch loads anything,
            ' so rs stays an empty DataTable and an empty list is returned.
            If Me.request.QueryString.HasKeys Then
                If Not Me.request.QueryString("mediaMarketKey") Is Nothing Then
                    If Me.request.QueryString("mediaMarketKey").Length > 0 Then
                        'return one media market
                        mediaMarketKey = Decrypt(Me.request.QueryString("mediaMarketKey"))
                        rObj.clearParams()
                        rObj.addParam("mediaMarketKey", mediaMarketKey)
                        Dim result As com.TheSilentGroup.Fluorine.ASObject = jobs.getData(rObj)
                        ' A single lookup reads the "table" entry, while the load-all branch below
                        ' reads "list".
                        rs = result("data")("table")
                    Else
                        errors.Add("-504")
                    End If
                End If
            Else
                'return all media markets
                rObj.clearParams()
                Dim result As com.TheSilentGroup.Fluorine.ASObject = jobs.loadMediaMarkets(rObj)
                rs = result("data")("list")
            End If

            ' When isZap is 1, the row list is wrapped in an outer list, so two rows come back as
            ' [[row1,row2]] rather than [row1,row2]. A missing isZap falls back to 0.
            If OverrideBlank(Me.request.QueryString("isZap"), 0, "") = 1 Then
                Dim zb As New ArrayList
                zb.Add(getArrayListFromDataTable(rs))
                data.Add("mediaMarket", zb)
            Else
                data.Add("mediaMarket", getArrayListFromDataTable(rs))
            End If
        Catch ex As Exception
            appendError("Unknown error: " + ex.Message)
        Finally
        End Try
    End Sub

    'API/MediaMarkets/postHandler
    Public Overrides Sub postHandler()
        Dim mediaMarketImport As New EDI(EDI.ImportType.MediaMarkets, companyKey, userKey)
        Dim res As New com.TheSilentGroup.Fluorine.ASObject
        Dim error_res As New com.TheSilentGroup.Fluorine.ASObject
        Dim fields As New com.TheSilentGroup.Fluorine.ASObject

        ' The whole batch is checked before any item is imported. For example, 101 items return
        ' -500 with TOO_MANY_REQUESTS, and an empty array returns -501 with BAD_REQUEST.
        If parms("array").Length > 100 Then
            res.Clear()
            res.Add("error", responseErrors("-500", "mediaMarkets"))
            appendError(res)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            res.Clear()
            res.Add("error", responseErrors("-501", "mediaMarkets"))
            appendError(res)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        ' New objects are made for each item, so keys from the previous item cannot leak into this
        ' one's response.
        For Each item In parms("array")
            res = New com.TheSilentGroup.Fluorine.ASObject
            error_res = New com.TheSilentGroup.Fluorine.ASObject
            fields = New com.TheSilentGroup.Fluorine.ASObject
            addMediaMarketsFields(fields, item)
            error_res = mediaMarketImport.ProcessData(fields)
            If error_res.ContainsKey("errors") Then
                Dim err_res As New com.TheSilentGroup.Fluorine.ASObject
                ' gridKey is only overwritten when the item supplies one; otherwise responseErrors
                ' sees whatever value gridKey already held.
                If OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
                err_res.Add("error", responseErrors(error_res, "mediaMarkets", StatusCodes.BAD_REQUEST))
                appendError(err_res)
            Else
                ' On success, ProcessData's result may carry MediaMarketKey, which is encrypted so
                ' it matches the form GET and DELETE accept.
                If error_res.ContainsKey("MediaMarketKey") Then res.Add("mediaMarketKey", Encrypt(error_res("MediaMarketKey")))
                res.Add("data", item)
                appendSuccess(res)
            End If
        Next
    End Sub

    'API/MediaMarkets/putHandler
    Public Overrides Sub putHandler()
        Dim mediaMarketImport As New EDI(EDI.ImportType.MediaMarkets, companyKey, userKey)
        Dim res As New com.TheSilentGroup.Fluorine.ASObject
        Dim error_res As New com.TheSilentGroup.Fluorine.ASObject
        Dim fields As New com.TheSilentGroup.Fluorine.ASObject

        If parms("array").Length > 100 Then
            res.Clear()
            res.Add("error", responseErrors("-500", "mediaMarkets"))
            appendError(res)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            res.Clear()
            res.Add("error", responseErrors("-501", "mediaMarkets"))
            appendError(res)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        For Each item In parms("array")
            res = New com.TheSilentGroup.Fluorine.ASObject
            error_res = New com.TheSilentGroup.Fluorine.ASObject
            fields = New com.TheSilentGroup.Fluorine.ASObject
            addMediaMarketsFields(fields, item)
            error_res = mediaMarketImport.ProcessData(fields)
            If error_res.ContainsKey("errors") Then
                Dim err_res As New com.TheSilentGroup.Fluorine.ASObject
                If OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
                err_res.Add("error", responseErrors(error_res, "mediaMarkets", StatusCodes.BAD_REQUEST))
                appendError(err_res)
            Else
                If error_res.ContainsKey("MediaMarketKey") Then res.Add("mediaMarketKey", Encrypt(error_res("MediaMarketKey")))
                res.Add("data", item)
                appendSuccess(res)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies the base isImport flag into the field set, then pairs each capitalized field name
    ''' with its camelCase request name, for ID, name and active.
    ''' </summary>
    Private Sub addMediaMarketsFields(ByVal dest As com.TheSilentGroup.Fluorine.ASObject, ByVal src As Object)
        dest.Item("isImport") = isImport
        addField(dest, src, "MarketID", "marketID", , Nothing)
        addField(dest, src, "MarketName", "marketName", , Nothing)
        addField(dest, src, "Active", "active", , Nothing)
    End Sub

End Class
End Namespace
