' Exposes broadcast items over the REST-style API by overriding the APIBase verb handlers, which
' use the inherited request, companyKey and userKey and report through data, errors, appendSuccess
' and appendError. GET loads either one item by its encrypted key through Item.getData or the
' company's whole broadcast-item list through Item.loadItems. DELETE works only when the
' AllowAPIDeletes setting allows it: it wraps one decrypted key in a DataManager deletion list and
' passes that to Item.updateItem. POST and PUT take an array of 1 to 100 elements, map each one
' through addBroadcastItemFields into the EDI broadcast-item importer, and report success or
' failure per element.
Imports System.Web
Imports System.IO
Imports System.Data
Imports com.TheSilentGroup.Fluorine
Imports WJFramework
Imports WJAPP.Modules
Imports WJAPP.Framework

Namespace WJAPP.API
    Public Class BroadcastItems : Inherits APIBase

        Public Sub New(path As String)
            Me.path = path
        End Sub

        Public Overrides Sub deleteHandler()
            ' Deletes stay off unless the AllowAPIDeletes app setting converts to True, with False
            ' given as convertBoolean's fallback. A refused delete ends as an invalid response
            ' before any item or request object is built.
            Dim allowDelete As Boolean = CBool(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False))
            If Not allowDelete Then responseInvalid() : Exit Sub

            Dim itemObj As New Modules.Admin.Item
            Dim rmParms As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim envelope As New ASObject()

            Try
                ' The key must be both present and non-empty. Otherwise error -504 is recorded and
                ' nothing is deleted.
                If request.QueryString.HasKeys AndAlso Not request.QueryString("broadcastItemKey") Is Nothing AndAlso _
                    request.QueryString("broadcastItemKey").Length > 0 Then

                    Dim dm As New GALTEVIO.Framework.DataManager
                    Dim itemList As New ArrayList
                    Dim i As ASObject = New ASObject
                    ' Keys are handed to clients encrypted (see the Encrypt calls in postHandler
                    ' and putHandler), so the key is decrypted back to the stored ItemKey before
                    ' it goes into the deletion row.
                    i("ItemKey") = Decrypt(request.QueryString("broadcastItemKey"))
                    itemList.Add(i)

                    ' Deletion goes through the same update call as edits: a DataManager whose
                    ' deletedItems holds the single row, serialized by toASObject and passed to
                    ' updateItem under "lines".
                    dm.deletedItems = itemList.ToArray

                    rmParms.clearParams()
                    rmParms.addParam("lines", dm.toASObject)

                    'pass it back...
                    itemObj.updateItem(rmParms)

                    envelope.Add("message", "Broadcast Item Deleted.")
                    appendSuccess(envelope)
                Else
                    errors.Add("-504") 'key is missing
                End If
            Catch ex As Exception
                ' Any exception, including one from Decrypt or updateItem, becomes a 500 error
                ' carrying the exception message. No success entry is added in that case, because
                ' appendSuccess comes after updateItem.
                appendError("Unknown error: " & ex.Message & "", "", 500)
            Finally
            End Try
        End Sub

        Public Overrides Sub getHandler()
            'create a new remote object request
            Dim rmParms As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            Dim parms As Array = u.OverrideBlank(path).Split("/")

            Dim broadcastItemKey As Long = 0

            Dim oItem As New Modules.Admin.Item
            Dim dt As New DataTable

            Try
                ' Only broadcastItemKey switches to single-item mode, so "?isZap=1" on its own
                ' still yields the full list.
                If Not request.QueryString("broadcastItemKey") Is Nothing Then

                    ' An empty key records -504 and leaves dt as the empty table created above, so
                    ' the isZap step below still runs on it.
                    If Not request.QueryString("broadcastItemKey") Is Nothing AndAlso _
                        request.QueryString("broadcastItemKey").Length > 0 Then
                        'ok, we got it...

                        broadcastItemKey = Decrypt(request.QueryString("broadcastItemKey"))

                        rmParms.clearParams()
                        ' Single-item mode passes the decrypted key to getData and reads the
                        ' result's data.table. The list branch below reads data.list from
                        ' loadItems instead.
                        rmParms.addParam("ItemKey", broadcastItemKey)

                        Dim oItemData As ASObject = oItem.getData(rmParms)
                        dt = oItemData("data")("table")
                    Else
                        errors.Add("-504") 'key is missing
                    End If


                Else 'not request.queryString.HasKeys

                    rmParms.clearParams()
                    ' List mode filters by the BroadcastItem item type and the caller's own
                    ' companyKey.
                    rmParms.addParam("ItemType", Modules.Admin.Item.ItemType.BroadcastItem)
                    rmParms.addParam("CompanyKey", companyKey)
                    Dim oBroadcastItems As ASObject = oItem.loadItems(rmParms)

                    dt = oBroadcastItems("data")("list")

                End If

                ' isZap=1 nests the converted rows one level deeper. For example, three rows give
                ' broadcastItems = [[r1, r2, r3]] instead of [r1, r2, r3]. Any other value gives
                ' the flat array.
                If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                    Dim list As New ArrayList
                    list.Add(getArrayListFromDataTable(dt, Nothing, Nothing))

                    data.Add("broadcastItems", list)
                Else
                    data.Add("broadcastItems", getArrayListFromDataTable(dt, Nothing, Nothing))
                End If


            Catch ex As Exception
                ' Failures from Decrypt, the module calls or the table conversion become a 500
                ' error with the exception text.
                appendError("Unknown error: " & ex.Message & "", "", 500)
            Finally
            End Try
        End Sub

        ''' <summary>
        ''' Creates broadcast items in bulk. An array of 101 or more elements is refused as a whole
        ''' with -500 and status 429, and an empty array gets -501 and status 400. Arrays of 1 to
        ''' 100 elements are imported one element at a time, so one bad element does not stop the
        ''' rest.
        ''' </summary>
        Public Overrides Sub postHandler()
            Dim ediImport As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.BroadcastItems, companyKey, userKey)
            Dim row As ASObject = New ASObject
            Dim result As ASObject = New ASObject
            Dim list As ASObject = New ASObject
            If parms("array").Length > 100 Then
                row.Clear()
                row.Add("error", responseErrors("-500", "broadcastItems"))
                appendError(row)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
                Exit Sub
            ElseIf parms("array").Length = 0 Then
                row.Clear()
                row.Add("error", responseErrors("-501", "broadcastItems"))
                appendError(row)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Exit Sub
            End If

            For Each it As Object In parms("array")
                ' Fresh row, result and list objects for each element keep one element's fields
                ' out of the next element's import and response.
                row = New ASObject
                result = New ASObject
                list = New ASObject
                addBroadcastItemFields(list, it)
                ' The False passed here is the only difference from putHandler, which makes the
                ' same import call with True.
                result = ediImport.ProcessData(list, False)
                ' broadcastItemKey is added before the error check, but a row with errors is never
                ' appended. As a result, only successful elements report their encrypted key.
                If result.ContainsKey("ItemKey") Then
                    row.Add("broadcastItemKey", APIBase.Encrypt(result("ItemKey")))
                End If
                If result.ContainsKey("errors") Then
                    Dim preError As ASObject = New ASObject
                    ' gridKey is an inherited field and is set only when this element carries a
                    ' non-blank gridKey. A failing element without one keeps the value left by an
                    ' earlier failing element in the same request.
                    If u.OverrideBlank(it("gridKey")).Length > 0 Then
                        gridKey = it("gridKey")
                    End If
                    preError.Add("error", responseErrors(result, "broadcastItems", StatusCodes.BAD_REQUEST))
                    appendError(preError)
                    Continue For
                End If
                ' A successful element echoes the client's own input back under data, next to its
                ' encrypted key.
                row.Add("data", it)
                appendSuccess(row)
            Next
        End Sub

        ''' <summary>
        ''' Same flow as postHandler, with the same 1-to-100 element limits and per-element
        ''' reporting. The import is called with True instead of False.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim ediImport As New WJAPP.Framework.EDI(WJAPP.Framework.EDI.ImportType.BroadcastItems, companyKey, userKey)
            Dim row As ASObject = New ASObject
            Dim result As ASObject = New ASObject
            Dim list As ASObject = New ASObject
            If parms("array").Length > 100 Then
                row.Clear()
                row.Add("error", responseErrors("-500", "broadcastItems"))
                appendError(row)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
                Exit Sub
            ElseIf parms("array").Length = 0 Then
                row.Clear()
                row.Add("error", responseErrors("-501", "broadcastItems"))
                appendError(row)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Exit Sub
            End If

            For Each it As Object In parms("array")
                row = New ASObject
                result = New ASObject
                list = New ASObject
                addBroadcastItemFields(list, it)
                result = ediImport.ProcessData(list, True)
                If result.ContainsKey("ItemKey") Then
                    row.Add("broadcastItemKey", APIBase.Encrypt(result("ItemKey")))
                End If
                If result.ContainsKey("errors") Then
                    Dim preError As ASObject = New ASObject
                    If u.OverrideBlank(it("gridKey")).Length > 0 Then
                        gridKey = it("gridKey")
                    End If
                    preError.Add("error", responseErrors(result, "broadcastItems", StatusCodes.BAD_REQUEST))
                    appendError(preError)
                    Continue For
                End If
                row.Add("data", it)
                appendSuccess(row)
            Next
        End Sub

        ''' <summary>
        ''' Copies the fields the EDI importer reads from one client element into dest, pairing each
        ''' importer name with its source name (for example itemName to ItemName). The inherited
        ''' isImport value is set first.
        ''' </summary>
        Private Sub addBroadcastItemFields(dest As ASObject, src As Object)
            dest("isImport") = isImport

            addField(dest, src, "DepartmentKey", "department", False, Nothing)
            addField(dest, src, "ItemID", "itemID", False, Nothing)
            addField(dest, src, "ItemName", "itemName", False, Nothing)
            addField(dest, src, "Markup", "markup", False, Nothing)
            addField(dest, src, "StandardDescription", "standardDescription", False, Nothing)
            addField(dest, src, "WorkTypeKey", "workType", False, Nothing)
            addField(dest, src, "ExpenseAccountKey", "expenseAccount", False, Nothing)
            addField(dest, src, "SalesAccountKey", "salesAccount", False, Nothing)
            addField(dest, src, "Taxable", "taxable", False, Nothing)
            addField(dest, src, "Taxable2", "taxable2", False, Nothing)
            addField(dest, src, "Active", "active", False, Nothing)
            addField(dest, src, "UnitCost", "UnitCost", False, Nothing)
            addField(dest, src, "UnitRate", "unitRate", False, Nothing)
            addField(dest, src, "UseUnitRate", "useUnitRate", False, Nothing)
            addField(dest, src, "AvalaraTaxCodeKey", "avalaraTaxCodeKey", False, Nothing)

            ' ItemKey, CompanyKey and ClassKey are the only fields mapped with the flag set to
            ' True. Other key fields such as DepartmentKey and WorkTypeKey pass False.
            addField(dest, src, "ItemKey", "itemKey", True, Nothing)
            addField(dest, src, "CompanyKey", "companyKey", True, Nothing)

            addField(dest, src, "ItemType", "itemType", False, Nothing)
            addField(dest, src, "UnitDescription", "unitDescription", False, Nothing)
            addField(dest, src, "ClassKey", "classKey", True, Nothing)
            addField(dest, src, "QuantityOnHand", "quantityOnHand", False, Nothing)
            addField(dest, src, "CalcAsArea", "calcAsArea", False, Nothing)
            addField(dest, src, "ConversionMultiplier", "conversionMultiplier", False, Nothing)
            addField(dest, src, "MinAmount", "minAmount", False, Nothing)
            addField(dest, src, "UseDescription", "useDescription", False, Nothing)
        End Sub

    End Class
End Namespace
