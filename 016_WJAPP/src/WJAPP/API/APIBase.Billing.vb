' Serves REST-style requests for billing groups and translates between the API's camel-case JSON
' fields and the Pascal-case record fields. GET decrypts a key from the query string, loads the
' group through BillingGroup.getData, and maps it into a response that carries an encrypted key.
' DELETE runs only when the AllowAPIDeletes setting is on; it passes the decrypted key to
' BillingGroup.updateData as a deleted row. POST and PUT run the same code, sending each entry of
' a 1–100 item array through an EDI BillingGroups import and reporting each item as its own
' success or error. The handlers use members from APIBase such as request, parms, data, errors,
' gridKey and isImport.
Imports MELVOTRO.Framework.CommonObjects
Imports MELVOTRO.Modules.Admin
Imports MELVOTRO.Modules.Admin.Billing
Imports GALTEVIO.Framework
Imports MELVOTRO.Framework.GridDataMother

Imports System.IO
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.API
Public Class BillingGroupsX
	Inherits APIBase

	''' <summary>
	''' Stores the route path on the inherited path member.
	''' </summary>
	Sub New(path As String)
		Me.path = path
	End Sub

	''' <summary>
	''' Delete request.
	''' 
	''' </summary>
	''' <remarks>
	''' Example DELETE request
	''' DELETE /api/billingGroups/{key}
	''' </remarks>
    Public Overrides Sub deleteHandler()
        ' ConvertBoolean falls back to False, so a missing or unparseable setting blocks deletes
        ' before any data is touched.
        Dim allowAPIDeletes As Boolean = u.ConvertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
        If Not allowAPIDeletes Then
            responseInvalid()
            Exit Sub
        End If
        Dim billingGroupObject As New BillingGroup
        Dim parms As New RemoteObjectRequest(companyKey, userKey)
        Dim result As New ASObject

        Try

            ' Each of these checks records -504 when the query string has no keys, lacks
            ' billingGroupKey, or has it empty, and then nothing is deleted.
            If request.QueryString.HasKeys Then
                If request.QueryString("billingGroupKey") IsNot Nothing Then
                    If request.QueryString("billingGroupKey").Length > 0 Then
                        Dim dm As New DataManager
                        Dim deleteLines As New ArrayList
                        Dim rit As New ASObject
                        ' The client sends the key encrypted. The row holds only the decrypted
                        ' BillingGroupKey and is placed in deletedItems, not in an insert or
                        ' update list.
                        rit("BillingGroupKey") = Decrypt(request.QueryString("billingGroupKey"))
                        deleteLines.Add(rit)
                        dm.deletedItems = deleteLines.ToArray
                        ' The parameters are cleared so that "lines" is the only parameter
                        ' updateData receives.
                        parms.clearParams()
                        parms.addParam("lines", dm.toASObject)
                        billingGroupObject.updateData(parms)

                        result.Add("message", "Billing Group Deleted.")
                        appendSuccess(result)
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Else
                errors.Add("-504")
            End If

        Catch ex As Exception
            ' Any exception, including one from Decrypt on a malformed key, becomes a 500 error
            ' carrying the exception message.
            appendError("Unknown error: " & ex.Message, "", 500)
        Finally

        End Try

    End Sub


    ''' <summary>
    ''' Get request.
    ''' </summary>
    ''' <remarks>
    ''' Example GET request
    ''' GET /api/billingGroups/{key}
    ''' </remarks>
    Public Overrides Sub getHandler()
        Dim response As New ASObject
        Dim billingGroupObject As New BillingGroup
        Dim BillingGroupKey As Long = 0

        Dim parms As New RemoteObjectRequest(companyKey, userKey)
        Dim result As New ASObject

        Try
            ' With no query keys or a blank billingGroupKey, the handler adds neither data nor an
            ' error.
            If request.QueryString.HasKeys Then
                If u.OverrideBlank(request.QueryString("billingGroupKey")).Length > 0 Then
                    BillingGroupKey = Decrypt(request.QueryString("billingGroupKey"))

                    parms.clearParams()
                    parms.addParam("billingGroupKey", BillingGroupKey)
                    response = billingGroupObject.getData(parms)

                    ' accessDenied is read only after getData returns. The loaded response is
                    ' cleared and a -905 error is sent in place of the group.
                    If billingGroupObject.accessDenied Then
                        response.Clear()
                        response.Add("error", responseErrors(-905, "billingGroup"))
                        appendError(response)
                        Exit Sub
                    Else
                        ' Only the "data" part of the getData result is reshaped for the client.
                        data.Add("billingGroup", generateBillingGroupResponse(response("data")))

                    End If
                End If
            End If

        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500)
        Finally

        End Try


    End Sub

    Public Overrides Sub postHandler()
        Dim ediImport As New EDI(EDI.ImportType.BillingGroups, companyKey, userKey)
        Dim billingGroupData As New ASObject
        Dim result As New ASObject
        Dim response As New ASObject

        ' The array size is checked before any item is processed. For example, 101 items are all
        ' rejected with -900 and status 429, and an empty array gets -901 and status 400.
        If parms("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors(-900, "billingGroups"))
            appendError(response)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors(-901, "billingGroups"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        ' Fresh objects are made for every item, so fields from one record never leak into the
        ' next.
        For Each item In parms("array")

            response = New ASObject
            result = New ASObject
            billingGroupData = New ASObject

            Dim index As Integer = 0

            ' ItemKey is copied only when the client supplies one.
            If u.OverrideBlank(item("itemKey")).Length > 0 Then
                addField(billingGroupData, item, "ItemKey", "itemKey", True)
            End If
            addBillingGroupFields(billingGroupData, item)
            result = ediImport.ProcessData(billingGroupData)

            ' The new key is returned encrypted whenever ProcessData reports one, even if errors
            ' are also present.
            If result.ContainsKey("billingGroupKey") Then response.Add("billingGroupKey", Encrypt(result("billingGroupKey")))

            If result.ContainsKey("errors") Then
                ' gridKey is shared state. It is overwritten only by failing items that carry a
                ' gridKey, so an earlier value can remain when a later error is appended.
                If u.OverrideBlank(item("gridKey")).Length > 0 Then
                    gridKey = item("gridKey")
                End If

                response.Add("error", responseErrors(result, "adminBillingGroup", StatusCodes.BAD_REQUEST))
                appendError(response)
            Else
                ' On success the client's own item is echoed back, not the stored values.
                response.Add("data", item)
                appendSuccess(response)
            End If
        Next
    End Sub

    ''' <summary>
    ''' The body matches postHandler line for line, so this code gives POST and PUT the same
    ''' behaviour.
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim ediImport As New EDI(EDI.ImportType.BillingGroups, companyKey, userKey)
        Dim billingGroupData As New ASObject
        Dim result As New ASObject
        Dim response As New ASObject

        If parms("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors(-900, "billingGroups"))
            appendError(response)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors(-901, "billingGroups"))
            appendError(response)
            setupResponse(context, StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        For Each item In parms("array")

            response = New ASObject
            result = New ASObject
            billingGroupData = New ASObject

            Dim index As Integer = 0

            If u.OverrideBlank(item("itemKey")).Length > 0 Then
                addField(billingGroupData, item, "ItemKey", "itemKey", True)
            End If
            addBillingGroupFields(billingGroupData, item)
            result = ediImport.ProcessData(billingGroupData)

            If result.ContainsKey("billingGroupKey") Then response.Add("billingGroupKey", Encrypt(result("billingGroupKey")))

            If result.ContainsKey("errors") Then
                If u.OverrideBlank(item("gridKey")).Length > 0 Then
                    gridKey = item("gridKey")
                End If

                response.Add("error", responseErrors(result, "adminBillingGroup", StatusCodes.BAD_REQUEST))
                appendError(response)
            Else
                response.Add("data", item)
                appendSuccess(response)
            End If
        Next
    End Sub

    Private Sub addBillingGroupFields(ByVal billingGroupData As ASObject, ByVal item As ASObject)
        ' Every record carries the inherited isImport flag along with its fields.
        billingGroupData("isImport") = isImport

        ' Maps each camel-case request name to its record column. generateBillingGroupResponse
        ' applies the reverse mapping.
        addField(billingGroupData, item, "BillingGroupCode", "billingGroupCode")
        addField(billingGroupData, item, "Description", "description")
        addField(billingGroupData, item, "Active", "active")
        addField(billingGroupData, item, "GLCompanyKey", "glCompanyKey")
        addField(billingGroupData, item, "Comments", "comments")

    End Sub


    ''' <summary>
    ''' Reads the "billingGroup" entry from the getData payload and returns only the fields a client
    ''' may see.
    ''' </summary>
    Private Function generateBillingGroupResponse(ByVal data As ASObject) As ASObject
        Dim response As New ASObject
        Dim billingGroupData As ASObject = data("billingGroup")

        ' Only BillingGroupKey is encrypted. GLCompanyKey is returned as stored, passed through
        ' OverrideBlank like the text fields.
        response.Add("billingGroupKey", Encrypt(billingGroupData("BillingGroupKey")))
        response.Add("glCompanyKey", u.OverrideBlank(billingGroupData("GLCompanyKey")))
        response.Add("billingGroupCode", u.OverrideBlank(billingGroupData("BillingGroupCode")))
        response.Add("description", u.OverrideBlank(billingGroupData("Description")))
        response.Add("active", u.OverrideBlank(billingGroupData("Active")))
        response.Add("comments", u.OverrideBlank(billingGroupData("Comments")))


        Return response
    End Function

End Class

End Namespace
