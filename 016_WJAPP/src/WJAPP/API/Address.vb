' Exposes address records over HTTP: GET looks up one address by an encrypted key, POST and PUT
' run each item of a request array through an EDI address import, and DELETE removes an address
' when an app setting allows it. Each handler works on the request state held by the base class
' (companyKey, userKey, request, parms) and reports through appendError and appendSuccess. POST
' and PUT share one per-item loop shape and one field mapper, addAddressFields, and differ only in
' the flag passed to ProcessData. Keys leave the API through Encrypt and come back through
' Decrypt.
Imports com.LansaVio.API
Imports WJFramework.AgGrid
Imports WJFramework.Utils
Imports System.Dynamic
Imports WJFramework
Imports WJFramework.Framework
Imports WJFramework.Framework.Framework
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework

Namespace WJAPP.API
Public Class Address
    Inherits APIBase

    ''' <summary>
    ''' The base constructor runs first, then the route path is stored for the base class.
    ''' </summary>
    Public Sub New(path As String)
        MyBase.New()
        Me.path = path
    End Sub

    Public Overrides Sub getHandler()
        Dim results As New ASObject
        Dim objAddress As New Modules.CM.Address
        Dim AddressKey As Long = 0

        Dim rmo As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

        Dim itemData As New ASObject
        Try
            If request.QueryString.HasKeys Then
                ' A lookup happens only when a non-empty addressKey is present. With no query
                ' string, or with a blank key, nothing is added to data and no error is reported.
                If u.OverrideBlank(request.QueryString("addressKey")).Length > 0 Then
                    ' The client sends the encrypted form returned by POST or PUT, and it is
                    ' turned back into the numeric key here.
                    AddressKey = Decrypt(request.QueryString("addressKey"))
                    rmo.clearParams()
                    rmo.addParam("addressKey", AddressKey)
                    results = objAddress.getAddress(rmo)
                    ' On denied access the lookup results are discarded and replaced with error
                    ' -905. The handler returns before data gets an address entry.
                    If objAddress.accessDenied Then
                        results.Clear()
                        results.Add("error", responseErrors(-905, "billingGroup", 0))
                        appendError(results)
                        Exit Sub
                    End If
                    ' The address table nested at results("data")("address") is converted into a
                    ' list for the response.
                    data.Add("address", getArrayListFromDataTable(results("data")("address"), Nothing, Nothing))
                End If
            End If
        Catch ex As Exception
            ' Any exception, including a failed Decrypt, is reported as a 500 with its message.
            appendError("Unknown error: " & ex.Message, "", 500L, 0)
        End Try
    End Sub

    Public Overrides Sub postHandler()
        Dim ediImport As New EDI(EDI.ImportType.Address, companyKey, userKey)
        Dim getList As New ASObject
        Dim result As New ASObject
        Dim value As New ASObject

        'Get Parameters
        If parms("array").Length > 100 Then
            ' More than 100 items is refused with 429 before any item is processed, so exactly 100
            ' still passes.
            value.Clear()
            value.Add("error", responseErrors(-900, "billingItems", 0))
            appendError(value)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            Exit Sub
        ElseIf parms("array").Length = 0 Then 'check if no address info sent in request body
            ' An empty array is refused with 400.
            value.Clear()
            value.Add("error", responseErrors(-901, "billingItems", 0))
            appendError(value)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Exit Sub
        End If

        ' Items are handled independently, so one item's import errors do not stop the items after
        ' it. Each item gets its own success or error entry.
        For Each item In parms("array")
            ' Fresh objects for every item stop keys from one item leaking into the next item's
            ' response.
            value = New ASObject
            result = New ASObject
            getList = New ASObject

            addAddressFields(getList, item)

            ' POST passes False here, while PUT passes True.
            result = ediImport.ProcessData(getList, False)
            ' The encrypted key is attached whenever the import returns one, even if errors are
            ' also present.
            If result.ContainsKey("AddressKey") Then value.Add("addressKey", Encrypt(result("AddressKey")))
            If result.ContainsKey("errors") Then
                'Get GridKey if Sent
                If u.OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
                ' gridKey is taken from the item, when supplied, before the error entry is built.
                value.Add("error", responseErrors(result, "address", StatusCodes.BAD_REQUEST))
                appendError(value)
            Else
                ' A successful item is echoed back exactly as it was sent.
                value.Add("data", item)
                appendSuccess(value)
            End If
        Next
    End Sub

    Public Overrides Sub putHandler()
        Dim ediImport As New EDI(EDI.ImportType.Address, companyKey, userKey)
        Dim getList As New ASObject
        Dim result As New ASObject
        Dim value As New ASObject

        'Get Parameters
        If parms("array").Length > 100 Then
            value.Clear()
            value.Add("error", responseErrors(-900, "billingItems", 0))
            appendError(value)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
            Exit Sub
        ElseIf parms("array").Length = 0 Then 'check if no address info sent in request body
            value.Clear()
            value.Add("error", responseErrors(-901, "billingItems", 0))
            appendError(value)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
            Exit Sub
        End If

        For Each item In parms("array")
            value = New ASObject
            result = New ASObject
            getList = New ASObject

            addAddressFields(getList, item)

            ' Apart from True in this call, PUT follows the same steps as POST.
            result = ediImport.ProcessData(getList, True)
            If result.ContainsKey("AddressKey") Then value.Add("addressKey", Encrypt(result("AddressKey")))
            If result.ContainsKey("errors") Then
                'Get GridKey if Sent
                If u.OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
                value.Add("error", responseErrors(result, "address", StatusCodes.BAD_REQUEST))
                appendError(value)
            Else
                value.Add("data", item)
                appendSuccess(value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Copies request fields named in camelCase into the PascalCase names the import reads, and
    ''' also passes on the handler's isImport value.
    ''' </summary>
    Private Sub addAddressFields(dest As ASObject, src As Object)
        dest("isImport") = isImport

        addField(dest, src, "CompanyName", "companyName", False, Nothing)
        ' A missing or empty companyKey is set to an empty string directly instead of going
        ' through addField. Only a present value is passed with the True flag, which entityKey
        ' also uses.
        If u.OverrideNull(src("companyKey"), "") = "" Then
            dest("CompanyKey") = String.Empty
        Else
            addField(dest, src, "CompanyKey", "companyKey", True, Nothing)
        End If
        addField(dest, src, "VendorID", "vendorID", False, Nothing)
        addField(dest, src, "ClientID", "clientID", False, Nothing)
        addField(dest, src, "Entity", "entity", False, Nothing)
        addField(dest, src, "EnttityKey", "entityKey", True, Nothing)
        addField(dest, src, "AddressName", "addressName", False, Nothing)
        addField(dest, src, "Address1", "address1", False, Nothing)
        addField(dest, src, "Address2", "address2", False, Nothing)
        addField(dest, src, "Address3", "address3", False, Nothing)
        addField(dest, src, "City", "city", False, Nothing)
        addField(dest, src, "State", "state", False, Nothing)
        addField(dest, src, "PostalCode", "postalCode", False, Nothing)
        addField(dest, src, "Country", "country", False, Nothing)

    End Sub

    Public Overrides Sub deleteHandler()
        'Make sure delete option is set to true in config
        Dim btest As Boolean = CBool(u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False))
        ' Deletes are refused unless AllowAPIDeletes converts to true. A missing setting falls
        ' back to False.
        If btest = False Then
            responseInvalid()
            Exit Sub
        End If
        Dim objAddress As New Modules.CM.Address
        Dim rmo As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

        Dim itemData As New ASObject
        Try
            ' A missing query string, a missing addressKey and an empty addressKey each record
            ' error -504, and nothing is deleted.
            If Not request.QueryString.HasKeys Then
                errors.Add("-504")
            ElseIf request.QueryString("addressKey") Is Nothing Then
                errors.Add("-504")
            ElseIf request.QueryString("addressKey").Length = 0 Then
                errors.Add("-504")
            Else
                rmo.clearParams()
                rmo.addParam("addressKey", Decrypt(request.QueryString("addressKey")))
                ' The success message is appended once deleteData returns without throwing.
                objAddress.deleteData(rmo)
                itemData.Add("message", "Address Deleted.")
                appendSuccess(itemData)
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message, "", 500L, 0)
        Finally
        End Try
    End Sub
End Class
End Namespace
