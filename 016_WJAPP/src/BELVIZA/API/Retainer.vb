' Exposes retainers through APIBase's GET, POST, PUT and DELETE handlers. A GET with an encrypted
' retainerKey fetches one retainer through Billing.Retainer and returns it, camel-cased, under
' "retainer". POST is passed on to PUT, which checks the batch size and then runs each array item
' through the Retainer EDI importer, reporting a success or an error for each item. DELETE runs
' only when the AllowAPIDeletes setting is on, and removes one retainer by its decrypted key. Keys
' go out encrypted and are decrypted when they come in.
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules
Imports WJAPP.Controls
Imports WJAPP.Framework
Imports GALTEVIO.Framework
Imports MELVOTRO.Framework

Namespace WJAPP.API
    Public Class Retainer
        Inherits APIBase
        Public Sub New(ByVal path As String)
            Me.path = path
        End Sub
        ''' <summary>
        ''' A retainer is fetched only when the query string has a retainerKey that is non-blank
        ''' after OverrideBlank. With no query keys or a blank key, the method returns without
        ''' adding data or recording an error. Any exception becomes one "Unknown error" entry.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim ret As New ASObject
            Dim rt As New Billing.Retainer
            Dim retainerKey As Long = 0
            Dim req As RemoteObjectRequest = New RemoteObjectRequest(companyKey, userKey)
            Dim err As New ASObject

            Try
                If request.QueryString.HasKeys Then
                    If u.OverrideBlank(request.QueryString("retainerKey")).Length > 0 Then
                        ' The encrypted key is decrypted into a Long. clearParams runs first, so
                        ' this key is the only parameter on the request.
                        retainerKey = Decrypt(request.QueryString("retainerKey"))
                        req.clearParams()
                        req.addParam("retainerKey", retainerKey)

                        ret = rt.getRetainer(req)

                        ' When accessDenied is set on the Billing.Retainer instance, the fetched
                        ' result is dropped and replaced by a -905 error. The method returns
                        ' before anything is written to data.
                        If rt.accessDenied Then
                            ret.Clear()
                            ret.Add("error", responseErrors("-905", "retainer"))
                            appendError(ret)
                            Return
                        End If

                        ' Only the node at data/retainer is returned, with its keys camel-cased.
                        data.Add("retainer", Me.camelCaseASObject(ret.Item("data")("retainer")))
                    End If
                End If



            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            End Try
        End Sub
        ''' <summary>
        ''' Handles incoming POST requests by passing them on to the PUT handler.
        ''' </summary>
        Public Overrides Sub postHandler()
            putHandler()
        End Sub
        ''' <summary>
        ''' Handles incoming PUT requests. 
        ''' </summary>
        Public Overrides Sub putHandler()

            ' One Retainer importer serves the whole batch, and items are processed in array
            ' order. ProcessData gets False here, and because POST delegates to this method, POST
            ' and PUT behave the same.
            Dim retainerID As New EDI(EDI.ImportType.Retainer, companyKey, userKey)
            Dim ret As New ASObject
            Dim ri As New ASObject
            Dim r As New ASObject

            Dim i As Integer

            'too many records
            If parms("array").Length > 100 Then
                ' Up to 100 items are accepted. With 101 or more, the whole batch is refused with
                ' -900 and TOO_MANY_REQUESTS before any item is processed.
                ri.Clear()
                ri.Add("error", responseErrors("-900", "billingItems"))
                appendError(ri)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Return
            End If

            'no records
            If parms("array").Length = 0 Then
                ' An empty array gets -901 with BAD_REQUEST, and nothing is processed.
                ri.Clear()
                ri.Add("error", responseErrors("-901", "billingItems"))
                appendError(ri)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Return
            End If

            For Each Retainer As Object In parms("array")
                ' New objects for each item keep one item's key or error out of the next item's
                ' entry.
                ri = New ASObject
                ret = New ASObject
                r = New ASObject
                i = 0

                addRetainerFields(r, Retainer)
                ret = retainerID.ProcessData(r, False)


                ' When the importer reports a RetainerKey, it is attached in encrypted form to the
                ' item's entry, whether that entry ends as an error or a success.
                If ret.ContainsKey("RetainerKey") Then ri.Add("retainerKey", Encrypt(ret("RetainerKey")))
                If ret.ContainsKey("errors") Then
                    ' gridKey is set before the error is built, and only when the item carries a
                    ' non-blank gridKey. Otherwise gridKey keeps the value it already had.
                    If u.OverrideBlank(Retainer("gridKey")).Length > 0 Then gridKey = Retainer("gridKey")
                    ri.Add("error", responseErrors(ret, "retainter", StatusCodes.BAD_REQUEST))
                    appendError(ri)
                Else
                    ' On success, the data returned is the item exactly as the caller sent it.
                    ri.Add("data", Retainer)
                    appendSuccess(ri)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Handles incoming DELETE requests.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            ' convertBoolean is given False as its fallback, so deletes are refused unless
            ' AllowAPIDeletes is switched on.
            Dim config As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

            If Not config Then
                responseInvalid()
                Return
            End If

            Dim bil As New Billing.Retainer
            Dim req As New RemoteObjectRequest(companyKey, userKey)
            Dim ret As New ASObject


            Try
                If request.QueryString.HasKeys() Then
                    ' No query keys, a missing retainerKey, and an empty retainerKey all record
                    ' the same -504 code.
                    If request.QueryString("retainerKey") IsNot Nothing Then
                        If request.QueryString("retainerKey").Length > 0 Then
                            req.clearParams()
                            req.addParam("retainerKey", APIBase.Decrypt(request.QueryString("retainerKey")))

                            ' The success message is added once deleteData returns without
                            ' throwing. Its result is not checked.
                            bil.deleteData(req)

                            ret.Add("message", "Retainer Deleted.")
                            appendSuccess(ret)
                        Else
                            Me.errors.Add("-504")
                        End If
                    Else
                        Me.errors.Add("-504")
                    End If
                Else
                    Me.errors.Add("-504")
                End If
            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            Finally

            End Try
        End Sub
        ''' <summary>
        ''' Adds fields to the retainer data object.
        ''' </summary>
        Private Sub addRetainerFields(ByVal retainerData As ASObject, ByVal item As ASObject)
            retainerData("isImport") = Me.isImport

            ' Each addField call pairs an importer field name with the name used in the API
            ' payload. For example, ClientKey pairs with client and GLCompanyKey with glCompany.
            Me.addField(retainerData, item, "RetainerKey", "retainerKey")
            Me.addField(retainerData, item, "Active", "active")
            Me.addField(retainerData, item, "AmountPerPeriod", "amountPerPeriod")
            Me.addField(retainerData, item, "BillingManagerKey", "billingManager")
            Me.addField(retainerData, item, "ClassKey", "classKey")
            Me.addField(retainerData, item, "ClientKey", "client")
            Me.addField(retainerData, item, "ContactKey", "contact")
            Me.addField(retainerData, item, "CostPerPeriod", "costPerPeriod")
            Me.addField(retainerData, item, "CustomFieldKey", "customFieldKey")
            Me.addField(retainerData, item, "CurrencyID", "currencyID")
            Me.addField(retainerData, item, "Description", "description")
            Me.addField(retainerData, item, "Frequency", "frequency")
            Me.addField(retainerData, item, "GLCompanyKey", "glCompany")
            Me.addField(retainerData, item, "IncludeExpense", "includeExpense")
            Me.addField(retainerData, item, "InvoiceExpensesSeperate", "invoiceExpensesSeparate")
            Me.addField(retainerData, item, "IncludeLabor", "includeLabor")
            Me.addField(retainerData, item, "InvoiceApprovedBy", "invoiceApprovedBy")
            Me.addField(retainerData, item, "InvoiceTemplateKey", "invoiceTemplate")
            Me.addField(retainerData, item, "LastBillingDate", "lastBillingDate")
            Me.addField(retainerData, item, "LayoutKey", "layout")
            Me.addField(retainerData, item, "LineFormat", "lineFormat")
            Me.addField(retainerData, item, "NumberOfPeriods", "numberOfPeriods")
            Me.addField(retainerData, item, "OfficeKey", "office")
            Me.addField(retainerData, item, "SalesAccountKey", "salesAccount")
            Me.addField(retainerData, item, "StartDate", "startDate")
            Me.addField(retainerData, item, "Title", "title")
            Me.addField(retainerData, item, "UserKey", "userKey")


            ' Custom fields are added last, under the Retainer type with the CF_Retainer_ prefix.
            Me.addCustomFields("Retainer", "CF_Retainer_", retainerData, item)


        End Sub
    End Class

End Namespace
