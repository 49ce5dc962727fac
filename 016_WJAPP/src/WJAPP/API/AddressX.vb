' Serves address records through the API: GET reads one address by an encrypted key, POST and PUT
' send a batch of submitted addresses through an address EDI import, and DELETE removes one
' address when the app setting allows it. Keys are encrypted in both directions. They are
' decrypted from the query string before a lookup or delete, and encrypted again when an import
' returns a new key. POST and PUT share the same batch-size checks and the same per-item flow.
' addAddressFields maps request names onto import field names, ProcessData runs the import, and
' each item gets its own success or error entry.
Imports MELVOTRO.Modules.CM
Imports MELVOTRO.Framework
Imports MELVOTRO.Framework.Utils
Imports MELVOTRO.Modules.CM.Employee
Imports System.Web
Imports System.Web.HttpResponse
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
    Public Class AddressX
        Inherits APIBase
        ''' <summary>
        ''' Keeps the route path given by the caller in the inherited path field.
        ''' </summary>
        Public Sub New(path As String)
            Me.path = path
        End Sub
        ''' <summary>
        ''' Looks up one address only when the query string carries a non-blank addressKey. With no
        ''' query string or a blank key, nothing is added to the response and no error is reported.
        ''' Any exception, including one thrown while decrypting the key, is reported as an "Unknown
        ''' error" message.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim out As New ASObject
            Dim cAddress As New Modules.CM.Address
            Dim addressKey As Long = 0
            Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim params As New ASObject
            Try
                If request.QueryString.HasKeys Then
                    If u.OverrideBlank(request.QueryString("addressKey")).Length > 0 Then
                        ' The key arrives in the encrypted form that the POST and PUT handlers
                        ' return, and is decrypted to the numeric key before the lookup.
                        addressKey = Decrypt(request.QueryString("addressKey"))
                        ' Clears the request parameters first, so the lookup sees only addressKey.
                        ro.clearParams()
                        ro.addParam("addressKey", addressKey)
                        out = cAddress.getAddress(ro)
                        ' The module's accessDenied flag is read after the call. On denial, the
                        ' fetched result is discarded and replaced with a single -905 error entry,
                        ' and no address data is added.
                        If cAddress.accessDenied Then
                            out.Clear()
                            out.Add("error", responseErrors("-905", "billingGroup"))
                            appendError(out)
                            Exit Sub
                        Else
                            ' The address table found under data/address in the result is
                            ' converted to a list of rows before it goes into the response.
                            data.Add("address", getArrayListFromDataTable(out("data")("address")))
                        End If
                    End If
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            End Try
        End Sub

        ''' <summary>
        ''' Rejects the whole batch with 429 when it holds more than 100 items, and with 400 when it
        ''' is empty. Otherwise each item is imported on its own, so one failure does not stop the
        ''' rest. For example, a batch of 3 whose second item fails yields a success entry, then an
        ''' error entry, then a success entry.
        ''' </summary>
        Public Overrides Sub postHandler()
            Dim edi As New Framework.EDI(Framework.EDI.ImportType.Address, companyKey, userKey)
            Dim result As New ASObject
            Dim object1 As New ASObject
            Dim out As New ASObject
            If parms("array").Length > 100 Then
                out.Clear()
                out.Add("error", responseErrors("-900", "billingItems"))
                appendError(out)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                out.Clear()
                out.Add("error", responseErrors("-901", "billingItems"))
                appendError(out)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                For Each src In parms("array")
                    ' Fresh objects for every item keep one item's fields or errors out of the
                    ' next item's entry.
                    out = New ASObject
                    result = New ASObject
                    object1 = New ASObject
                    addAddressFields(object1, src)
                    result = edi.ProcessData(object1)
                    ' The new key is encrypted and added before errors are checked, so an error
                    ' entry can still carry an addressKey.
                    If result.ContainsKey("AddressKey") Then
                        out.Add("addressKey", Encrypt(result("AddressKey")))
                    End If
                    If result.ContainsKey("errors") Then
                        ' The item's gridKey is copied to the inherited gridKey before the error
                        ' is built and appended.
                        If u.OverrideBlank(src("gridKey")).Length > 0 Then
                            gridKey = src("gridKey")
                        End If
                        out.Add("error", responseErrors(result, "address", StatusCodes.BAD_REQUEST))
                        appendError(out)
                    Else
                        ' On success, the entry echoes the submitted item itself, not the stored
                        ' record.
                        out.Add("data", src)
                        appendSuccess(out)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Runs the same size checks and per-item flow as postHandler. The only difference is the
        ''' True passed as the second argument to ProcessData.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim edi As New Framework.EDI(Framework.EDI.ImportType.Address, companyKey, userKey)
            Dim result As New ASObject
            Dim object1 As New ASObject
            Dim out As New ASObject
            If parms("array").Length > 100 Then
                out.Clear()
                out.Add("error", responseErrors("-900", "billingItems"))
                appendError(out)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                out.Clear()
                out.Add("error", responseErrors("-901", "billingItems"))
                appendError(out)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                For Each src In parms("array")
                    out = New ASObject
                    result = New ASObject
                    object1 = New ASObject
                    addAddressFields(object1, src)
                    result = edi.ProcessData(object1, True)
                    If result.ContainsKey("AddressKey") Then
                        out.Add("addressKey", Encrypt(result("AddressKey")))
                    End If
                    If result.ContainsKey("errors") Then
                        If u.OverrideBlank(src("gridKey")).Length > 0 Then
                            gridKey = src("gridKey")
                        End If
                        out.Add("error", responseErrors(result, "address", StatusCodes.BAD_REQUEST))
                        appendError(out)
                    Else
                        out.Add("data", src)
                        appendSuccess(out)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Builds the import record for one submitted item, mapping camelCase request names to the
        ''' import's PascalCase field names. isImport is copied from the inherited value first. The
        ''' companyKey branch writes an empty CompanyKey directly instead of calling addField.
        ''' CompanyKey and EnttityKey are the only fields passed to addField with the extra True
        ''' argument.
        ''' </summary>
        Private Sub addAddressFields(dest As ASObject, src As Object)
            dest("isImport") = isImport
            addField(dest, src, "CompanyName", "companyName")
            If u.OverrideNull(src("companyKey"), "") = "" Then
                dest("CompanyKey") = String.Empty
            Else
                addField(dest, src, "CompanyKey", "companyKey", True)
            End If
            addField(dest, src, "VendorID", "vendorID")
            addField(dest, src, "ClientID", "clientID")
            addField(dest, src, "Entity", "entity")
            addField(dest, src, "EnttityKey", "entityKey", True)
            addField(dest, src, "AddressName", "addressName")
            addField(dest, src, "Address1", "address1")
            addField(dest, src, "Address2", "address2")
            addField(dest, src, "Address3", "address3")
            addField(dest, src, "City", "city")
            addField(dest, src, "State", "state")
            addField(dest, src, "PostalCode", "postalCode")
            addField(dest, src, "Country", "country")
        End Sub
        ''' <summary>
        ''' Unless the AllowAPIDeletes setting converts to true, the request is answered as invalid
        ''' and nothing is deleted. A missing query string, a missing addressKey or an empty
        ''' addressKey each add the -504 code to errors instead of deleting.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            Dim allowApiDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
            If Not allowApiDeletes Then
                responseInvalid()
                Exit Sub
            End If

            Dim cAddress As New Modules.CM.Address
            Dim ro As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
            Dim params As New ASObject
            Try
                If request.QueryString.HasKeys Then
                    If request.QueryString("addressKey") IsNot Nothing Then
                        If request.QueryString("addressKey").Length > 0 Then
                            ro.clearParams()
                            ro.addParam("addressKey", Decrypt(request.QueryString("addressKey")))
                            ' The success message is appended only after deleteData returns
                            ' without throwing. If it throws, the catch reports the exception
                            ' message and no success entry is added.
                            cAddress.deleteData(ro)
                            params.Add("message", "Address Deleted.")
                            appendSuccess(params)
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
                appendError("Unknown error: " & ex.Message)
            Finally
            End Try
        End Sub
    End Class
End Namespace
