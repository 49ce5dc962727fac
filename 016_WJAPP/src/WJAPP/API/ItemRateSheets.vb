' Exposes item rate sheets over an HTTP-style API built on APIBase, whose shared fields (request,
' parms, data, gridKey, companyKey, userKey) carry input and output between the handlers. GET
' decrypts a key from the query string, loads that sheet through the purchasing service and
' reshapes its header and lines for the response. POST and PUT take a batch of 1 to 100 sheets,
' map each through addRateSheetFields into the EDI import's field names, run the import in
' parent-child mode and report success or error per item. DELETE removes one sheet, but only when
' the AllowAPIDeletes setting is on.
Imports System.Web
Imports MELVOTRO.Framework.CommonObjects
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.API
Public Class ItemRateSheets
    Inherits APIBase

    Public Sub New(ByVal path As String)
        Me.path = path
    End Sub

    ''' <summary>
    ''' Acts only when the query string has a non-blank itemRateSheetKey; with no such key nothing
    ''' is added to data and no error is raised.
    ''' </summary>
    Overrides Sub getHandler()

        Dim itemRateSheetKey As Long = 0

        Dim svc As New MELVOTRO.Modules.Admin.Purchasing.ItemRateSheet
        Dim serviceRet As New ASObject
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Dim serviceData As New ASObject
        Dim url() = OverrideBlank(path).Split("/")

        Try
            If (request.QueryString.HasKeys()) Then
                If (OverrideBlank(request.QueryString.Item("itemRateSheetKey")).Length > 0) Then
                    itemRateSheetKey = Decrypt(request.QueryString.Item("itemRateSheetKey"))
                    req.clearParams()
                    req.addParam("ItemRateSheetKey", itemRateSheetKey)
                    serviceData = svc.loadItemRateSheetDetails(req)
                    ' The access check comes after the load, so on denial the loaded data is
                    ' discarded and only the -905 error is returned, with no itemRateSheet entry.
                    If (svc.accessDenied) Then
                        serviceData.Clear()
                        serviceData.Add("error", responseErrors("-905", "serviceRateSheet"))
                        appendError(serviceData)
                        Exit Sub
                    End If
                    data.Add("itemRateSheet", generateItemRateSheetResponse(serviceData.Item("data")))
                End If
            End If
        Catch ex As Exception
            ' Any exception, including one from Decrypt on a malformed key, is reported as this
            ' generic error.
            appendError("Unknown error: " & ex.Message, "")
        End Try

    End Sub

    ''' <summary>
    ''' Builds the response from the service's "header" and "lines" tables; if the header table has
    ''' no rows, an empty object is returned with no lines.
    ''' </summary>
    Private Function generateItemRateSheetResponse(ByVal data As ASObject) As ASObject
        Dim ret As New ASObject
        Dim itemRateSheets As New ArrayList
        Dim itemRateSheet As New ASObject
        Dim table As DataTable
        Dim row As Object

        table = data("header")
        For Each row In table.Rows
            ' The key is encrypted again so clients only ever see encrypted keys, matching what
            ' Decrypt expects on later calls.
            ret.Add("itemRateSheetKey", encrypt(row("ItemRateSheetKey")))
            ret.Add("rateSheetName", OverrideBlank(row("RateSheetName")))
            ret.Add("active", OverrideBlank(row("Active")))
            ret.Add("lastModified", OverrideBlank(row("LastModified")))
            ' Reusing the table variable does not disturb the loop, because its enumerator already
            ' holds the header rows.
            table = data("lines")
            ret.Add("lines", getArrayListFromDataTable(table))
        Next

        Return ret

    End Function

    Overrides Sub postHandler()
        Dim EDI As New MELVOTRO.Framework.CommonObjects.EDI(EDI.ImportType.ItemRateSX, companyKey, userKey)
        Dim data As New ASObject
        Dim serviceRet As New ASObject
        Dim ret As New ASObject
        Dim recordKey As Long = 0

        ' Batch size is checked before any import, so 101 items or an empty array rejects the
        ' whole request with 429 or 400 respectively.
        If (parms("array").Length > 100) Then
            ret.Clear()
            ret.Add("error", responseErrors("-900", "adminItemRateSheet"))
            appendError(ret)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf (parms("array").Length = 0) Then
            ret.Clear()
            ret.Add("error", responseErrors("-901", "adminItemRateSheet"))
            appendError(ret)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If
        For Each item As ASObject In parms("array")
            ' These objects are reused across items, so each is reset to keep one item's results
            ' or key from leaking into the next.
            ret.Clear()
            serviceRet.Clear()
            data.Clear()
            recordKey = 0
            addRateSheetFields(data, item)
            EDI.parentChildMode = True
            ' The only difference from putHandler's import call is this second argument, False
            ' here and True there.
            serviceRet = EDI.ProcessData(data, False)
            If (Not IsNothing(serviceRet.Item("data"))) Then
                ' A missing or blank key becomes 0, and only a positive key is returned,
                ' encrypted.
                recordKey = OverrideBlank(serviceRet.Item("data")("itemRateSheetKey"), 0L)
            End If
            If (recordKey > 0) Then
                ret.Add("itemRateSheetKey", encrypt(recordKey))
            End If
            If (serviceRet.ContainsKey("errors")) Then
                ret.Add("error", responseErrors(serviceRet, "adminServiceRateSheet", StatusCodes.BAD_REQUEST))
            Else
                ' On success the caller's original item is echoed back rather than the import's
                ' output.
                ret.Add("data", item)
            End If
            If (serviceRet.ContainsKey("errors")) Then
                ' gridKey lets the client tie an error to its row; it is a single field, so each
                ' later failing item that carries a gridKey overwrites it.
                If (OverrideBlank(item.Item("gridKey")).Length > 0) Then
                    gridKey = item.Item("gridKey")
                End If
                appendError(ret)
            Else
                appendSuccess(ret)
            End If
        Next

    End Sub
    ''' <summary>
    ''' Same batch flow as postHandler, except ProcessData receives True and errors are labelled
    ''' with "itemRateSheetKey".
    ''' </summary>
    Overrides Sub putHandler()
        Dim EDI As New MELVOTRO.Framework.CommonObjects.EDI(EDI.ImportType.ItemRateSX, companyKey, userKey)
        Dim data As New ASObject
        Dim serviceRet As New ASObject
        Dim ret As New ASObject
        Dim recordKey As Long = 0

        If (parms("array").Length > 100) Then
            ret.Clear()
            ret.Add("error", responseErrors("-900", "adminItemRateSheet"))
            appendError(ret)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf (parms("array").Length = 0) Then
            ret.Clear()
            ret.Add("error", responseErrors("-901", "adminItemRateSheet"))
            appendError(ret)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If
        For Each item As ASObject In parms("array")
            ret.Clear()
            serviceRet.Clear()
            data.Clear()
            recordKey = 0

            addRateSheetFields(data, item)
            EDI.parentChildMode = True
            serviceRet = EDI.ProcessData(data, True)
            If (Not IsNothing(serviceRet.Item("data"))) Then
                recordKey = OverrideBlank(serviceRet.Item("data")("itemRateSheetKey"), 0L)
            End If
            If (recordKey > 0) Then
                ret.Add("itemRateSheetKey", encrypt(recordKey))
            End If
            If (serviceRet.ContainsKey("errors")) Then
                ret.Add("error", responseErrors(serviceRet, "itemRateSheetKey", StatusCodes.BAD_REQUEST))
            Else
                ret.Add("data", item)
            End If
            If (serviceRet.ContainsKey("errors")) Then
                If (OverrideBlank(item.Item("gridKey")).Length > 0) Then
                    gridKey = item.Item("gridKey")
                End If
                appendError(ret)
            Else
                appendSuccess(ret)
            End If
        Next

    End Sub
    Overrides Sub deleteHandler()
        ' Deletes are refused unless the AllowAPIDeletes setting converts to True; the call falls
        ' back to False.
        Dim allowDelete As Boolean = convertBoolean(GetAppSetting("AllowAPIDeletes"), False)

        If (Not allowDelete) Then
            responseInvalid()
            Exit Sub
        End If

        Dim svc As New MELVOTRO.Modules.Admin.Purchasing.ItemRateSheet
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Dim data As New ASObject
        Dim serviceData As New ASObject
        Try
            If (request.QueryString.HasKeys()) Then
                ' The Nothing check must come before reading Length, which would otherwise fail on
                ' an absent key.
                If ((Not request.QueryString.Item("itemRateSheetKey") Is Nothing)) Then
                    If (request.QueryString.Item("itemRateSheetKey").Length > 0) Then
                        req.clearParams()
                        req.addParam("itemRateSheetKey", Decrypt(request.QueryString.Item("itemRateSheetKey")))
                        svc.deleteItemRateSheet(req)
                        If (svc.accessDenied) Then
                            serviceData.Clear()
                            serviceData.Add("error", responseErrors("-905", "serviceRateSheet"))
                            appendError(serviceData)
                            Exit Sub
                        End If
                        data.Add("message", "Item Rate Sheet Deleted.")
                        appendSuccess(data)
                        Exit Sub
                    End If
                End If
            End If
            ' Reached only when no usable key was supplied, since every successful or denied path
            ' exits earlier.
            errors.Add("-504")
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "")
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Copies the sheet fields and each detail line from the client's camelCase names into the
    ''' names the EDI import uses, writing into dest.
    ''' </summary>
    Private Sub addRateSheetFields(ByRef dest As ASObject, ByRef src As ASObject)

        ' Passes the base class's isImport flag through to the import on every item.
        dest("isImport") = isImport

        Dim lines As New ArrayList
        Dim arrow As New ASObject

        addField(dest, src, "RateSheetName", "rateSheetName")
        addField(dest, src, "Active", "active")

        Dim count As Integer

        If (src.ContainsKey("details")) Then
            count = 0
            For Each item As ASObject In src("details")
                ' The parent's importMap is copied onto each detail item before that item's fields
                ' are mapped.
                If (src.ContainsKey("importMap")) Then
                    item("importMap") = src("importMap")
                End If
                arrow = New ASObject
                ' count is decremented before use, so the first detail passes -1 to addField for
                ' its detail key, the second -2, and so on, giving each line a distinct negative
                ' value.
                count -= 1
                addField(arrow, item, "ItemRateSheetDetailKey", "itemRateSheetDetailKey", False, count)
                addField(arrow, item, "ChildGridKey", "childGridKey")
                addField(arrow, item, "ItemKey", "itemID")
                addField(arrow, item, "Markup", "markup")
                addField(arrow, item, "UnitRate", "unitRate")
                lines.Add(arrow)
            Next
            ' details is written only when the source had details, and as an array built from the
            ' mapped lines.
            dest.Add("details", lines.ToArray)
        End If

    End Sub


End Class
End Namespace
