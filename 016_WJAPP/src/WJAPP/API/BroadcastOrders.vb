' Serves the broadcast-order route: GET reads one order by encrypted purchaseOrderKey or lists
' searchFor matches, DELETE removes one, and POST and PUT both pass the body to importEntries.
' Single reads go through LoadAPIDetail, whose allowed, denied or not-found result getHandler maps
' to data, 403 or 404. Each handler builds its own BroadcastOrder and RemoteObjectRequest from the
' inherited companyKey and userKey and reports through the inherited data, errors and error
' helpers.
Namespace WJAPP.API
''' <summary>
''' API endpoint for broadcast orders (the "broadcastorders" route). It handles lookup by encrypted
''' key or text search, batch create and update through the EDI BroadcastOrder import, and deletion
''' gated by a server setting.
''' </summary>
Public Class BroadcastOrders : Inherits APIBase

    Sub New(ByVal path As String)
        Me.path = path
    End Sub

    Public Overrides Sub deleteHandler()
        ' A missing or unreadable AllowAPIDeletes setting converts to False, so deletes are
        ' refused before any key is read.
        If Not u.convertBoolean(u.getAppSetting("AllowAPIDeletes"), False) Then
            responseInvalid()
            Return
        End If

        Dim bo As New BroadcastOrder(True)
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Dim hBO As New ASObject
        Try
            If u.OverrideBlank(request.QueryString("purchaseOrderKey")).Length > 0 Then
                req.addParam("PurchaseOrderKey", Decrypt(request.QueryString("purchaseOrderKey")))
                req.addParam("lists", "")
                bo.deleteData(req)
                hBO.Add("message", "Broadcast Order Deleted.")
                appendSuccess(hBO)
            Else
                ' Without a purchaseOrderKey nothing is deleted and code -504 goes to errors.
                errors.Add("-504")
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500, 0)
        End Try
    End Sub

    Public Overrides Sub getHandler()
        Dim bo As New BroadcastOrder(True)
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Try
            If u.OverrideBlank(request.QueryString("purchaseOrderKey")).Length > 0 Then
                Dim detailResult = LoadAPIDetail(Decrypt(request.QueryString("purchaseOrderKey")), True)
                If detailResult.Status = APIEntityDetailStatus.Allowed Then
                    data.Add("purchaseOrder", detailResult.Record)
                ElseIf detailResult.Status = APIEntityDetailStatus.AccessDenied Then
                    appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                    ' The status is set on the response too, so the client gets 403 here and 404
                    ' below, not only an error entry.
                    APIBase.setupResponse(context, StatusCodes.FORBIDDEN, 0, "application/json")
                Else
                    appendError("Broadcast order not found.", "", 0, StatusCodes.NOT_FOUND)
                    APIBase.setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                End If
            ElseIf u.OverrideBlank(request.QueryString("searchFor")).Length > 0 Then
                req.addParam("searchText", request.QueryString("searchFor"))
                Dim resp As ASObject = bo.getList(req)
                ' Search results are the purchaseorders table of the list response turned into
                ' rows, under the same purchaseOrder key a single read uses.
                data.Add("purchaseOrder", getArrayListFromDataTable(resp.Item("data")("purchaseorders"), Nothing, Nothing))
            Else
                errors.Add("-504")
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Loads one order for the API (also for approvals through APIEntityDetailService): denied,
    ''' not-found or allowed with the order. legacyShape keeps the stored PascalCase keys, otherwise
    ''' keys are camel-cased.
    ''' </summary>
    Friend Function LoadAPIDetail(ByVal key As Long, Optional legacyShape As Boolean = False) As APIEntityDetailResult
        Dim bo As New BroadcastOrder(True)
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        req.addParam("PurchaseOrderKey", key)
        req.addParam("lists", String.Empty)
        Dim resp As ASObject = bo.getData(req)
        ' Access is checked first, so a denied user gets the denied result even when the response
        ' is also empty or in error.
        If bo.accessDenied Then Return APIEntityDetailResult.DeniedResult("broadcastorders", key)
        ' OrElse stops at the first failing test, so resp and its data entry exist before they are
        ' indexed; a missing or non-ASObject purchaseOrder counts as not found.
        If resp Is Nothing OrElse RemoteObjectRequest.responseErrorsExist(resp) OrElse Not resp.ContainsKey("data") OrElse Not TypeOf resp("data")("purchaseOrder") Is ASObject Then
            Return APIEntityDetailResult.NotFoundResult("broadcastorders", key)
        End If
        Dim order As ASObject = resp("data")("purchaseOrder")
        Return APIEntityDetailResult.AllowedResult("broadcastorders", key, If(legacyShape, order, camelCaseASObject(order)))
    End Function

    Public Overrides Sub postHandler()
        importEntries(WJAPP.Framework.EDI.ImportType.BroadcastOrder, "purchaseOrder", "PurchaseOrderKey", True)
    End Sub

    Public Overrides Sub putHandler()
        importEntries(WJAPP.Framework.EDI.ImportType.BroadcastOrder, "purchaseOrder", "PurchaseOrderKey", True)
    End Sub

End Class
End Namespace
