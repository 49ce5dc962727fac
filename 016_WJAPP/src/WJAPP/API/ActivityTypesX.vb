' Exposes activity types through the API: GET returns one type or the full list, POST and PUT send
' each submitted item through an EDI activity-type import, and DELETE removes one type by key.
' Keys arrive encrypted in the query string and are decrypted before use, and keys sent back are
' encrypted. Handlers report results through inherited members such as data, errors, appendSuccess
' and appendError rather than through return values. DELETE only runs when the AllowAPIDeletes app
' setting converts to true, with False as the default.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports MELVOTRO.Framework.CommonObjects
Namespace WJAPP.API
Public Class ActivityTypesX
    Inherits APIBase
    Public Sub New(path As String)
        Me.path = path
    End Sub

    Public Overrides Sub deleteHandler()
        ' Passing False as the default keeps deletes off unless the setting converts to true.
        Dim enableAPIDelete As Boolean = app.convertBoolean(app.GetAppSetting("AllowAPIDeletes"), False)

        If Not enableAPIDelete Then
            responseInvalid()
            Exit Sub
        End If
        Dim cls As New MELVOTRO.Modules.Admin.CM.ActivityType
        Dim ro As New RemoteObjectRequest(companyKey, userKey)

        Dim rpcData As New ASObject
        Dim rpcResponse As New ASObject

        Try
            Try
                If request.QueryString.HasKeys() Then
                    If request.QueryString("activityTypeKey") IsNot Nothing Then
                        If request.QueryString("activityTypeKey").Length > 0 Then
                            ' The delete goes through the bulk update routine. A DataManager holds
                            ' a single deletedItems entry with the decrypted key and is serialized
                            ' into the "lines" parameter of updateActivityTypes.
                            Dim dataManager As New DataManager
                            Dim deletedItems As New ArrayList
                            Dim delItem As New ASObject
                            delItem("ActivityTypeKey") = Decrypt(request.QueryString("activityTypeKey"))
                            deletedItems.Add(delItem)
                            dataManager.deletedItems = deletedItems.ToArray
                            ro.clearParams()
                            ro.addParam("lines", dataManager.toASObject)
                            cls.updateActivityTypes(ro)
                            rpcData.Add("message", "Activity Type Deleted.")
                            appendSuccess(rpcData)
                        Else
                            ' -504 is recorded when activityTypeKey is empty, when it is absent,
                            ' or when the query string has no keys at all. In each case the module
                            ' is never called.
                            errors.Add("-504")
                        End If
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Catch ex As Exception
                ' Any exception, including a failed decrypt, becomes a 500 error carrying the
                ' exception message. The success message is only added if updateActivityTypes
                ' returns without throwing.
                appendError("Unknown error: " & ex.Message, "", 500)
            End Try
        Finally

        End Try
    End Sub

    Public Overrides Sub getHandler()
        Dim ro As New RemoteObjectRequest(companyKey, userKey)
        Dim arrParams As Array = app.OverrideBlank(path).Split("/")
        Dim currentId As Int64 = 0
        Dim ts As New MELVOTRO.Modules.Admin.CM.ActivityType
        Dim rows As New DataTable

        Try
            Try
                ' If activityTypeKey is present, one type is looked up through getData and its
                ' "table" entry is used. Without it, every activity type is loaded through
                ' loadActivityTypes and its "list" entry is used.
                If request.QueryString("activityTypeKey") IsNot Nothing Then
                    If request.QueryString("activityTypeKey") IsNot Nothing Then
                        If request.QueryString("activityTypeKey").Length > 0 Then
                            currentId = Decrypt(request.QueryString("activityTypeKey"))
                            ro.clearParams()
                            ro.addParam("activityTypeKey", currentId)
                            Dim rpcData As ASObject = ts.getData(ro)
                            rows = rpcData("data")("table")
                        Else
                            ' An empty key records -504 but does not exit, so the isZap step below
                            ' still runs with rows left as the empty DataTable created above.
                            errors.Add("-504")
                        End If
                    End If
                Else
                    ro.clearParams()
                    Dim rpcData As ASObject = ts.loadActivityTypes(ro)
                    rows = rpcData("data")("list")
                End If
                ' When isZap equals 1, the row list is wrapped in a one-element outer list. For
                ' example, three rows become [[r1, r2, r3]] instead of [r1, r2, r3].
                If app.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
                    Dim arr As New ArrayList
                    arr.Add(getArrayListFromDataTable(rows))
                    data.Add("activityType", arr)
                Else
                    data.Add("activityType", getArrayListFromDataTable(rows))
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message, "", 500)
                Exit Sub
            End Try
        Finally

        End Try
    End Sub

    Public Overrides Sub postHandler()
        ' One EDI importer of the ActivityType import type is reused for every item in the
        ' request.
        Dim ediImport As New EDI(EDI.ImportType.ActivityType, companyKey, userKey)
        Dim response As New ASObject
        Dim responseItem As New ASObject
        Dim data As New ASObject

        ' Batches are capped at 100 items. 101 or more are rejected with -500 and an empty array
        ' with -501, both as HTTP 400, before anything is imported.
        If parms("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors("-500", "activityTypes"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        If parms("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors("-501", "activityTypes"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        ' Items are processed independently, so a failing item does not stop the rest. Each item
        ' produces its own error or success entry.
        For Each item In parms("array")
            response = New ASObject
            responseItem = New ASObject
            data = New ASObject
            addActivityTypeFields(data, item)
            responseItem = ediImport.ProcessData(data)
            If responseItem.ContainsKey("errors") Then
                Dim errResponseItem As New ASObject()
                'this is a special case because of how the codes are assigned based on the edi. I'd split on gridKey but this is positional
                If app.OverrideBlank(item("gridKey")).Length > 0 Then
                    ' gridKey is only overwritten when the item supplies a non-blank value, and it
                    ' is set before responseErrors builds the error for this item.
                    gridKey = item("gridKey")
                End If
                errResponseItem.Add("error", responseErrors(responseItem, "activityTypes", (StatusCodes.BAD_REQUEST)))
                appendError(errResponseItem)
            Else
                ' On success, the ActivityTypeKey returned by the import, if any, is encrypted and
                ' sent back together with the item exactly as submitted.
                If responseItem.ContainsKey("ActivityTypeKey") Then response.Add("activityTypeKey", Encrypt(responseItem("ActivityTypeKey")))
                response.Add("data", item)
                appendSuccess(response)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Runs the same per-item EDI path as postHandler, including the 100-item cap and the
    ''' empty-array check. This handler does nothing itself to tell an insert from an update.
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim ediImport As New EDI(EDI.ImportType.ActivityType, companyKey, userKey)
        Dim response As New ASObject
        Dim responseItem As New ASObject
        Dim data As New ASObject

        If parms("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors("-500", "activityTypes"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        If parms("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors("-501", "activityTypes"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        For Each item In parms("array")
            response = New ASObject
            responseItem = New ASObject
            data = New ASObject
            addActivityTypeFields(data, item)
            responseItem = ediImport.ProcessData(data)
            If responseItem.ContainsKey("errors") Then
                Dim errResponseItem As New ASObject()
                'this is a special case because of how the codes are assigned based on the edi. I'd split on gridKey but this is positional
                If app.OverrideBlank(item("gridKey")).Length > 0 Then
                    gridKey = item("gridKey")
                End If
                errResponseItem.Add("error", responseErrors(responseItem, "activityTypes", StatusCodes.BAD_REQUEST))
                appendError(errResponseItem)
            Else
                If responseItem.ContainsKey("ActivityTypeKey") Then response.Add("activityTypeKey", Encrypt(responseItem("ActivityTypeKey")))
                response.Add("data", item)
                appendSuccess(response)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only isImport and these four fields are forwarded to the import. Each camelCase request
    ''' property is paired with a PascalCase field name, and request properties not listed here are
    ''' not copied.
    ''' </summary>
    Private Sub addActivityTypeFields(dest As ASObject, src As Object)
        dest("isImport") = isImport
        addField(dest, src, "TypeName", "typeName")
        addField(dest, src, "TypeColor", "typeColor")
        addField(dest, src, "Active", "active")
        addField(dest, src, "AutoRollDate", "autoRollDate")
    End Sub

End Class
End Namespace
