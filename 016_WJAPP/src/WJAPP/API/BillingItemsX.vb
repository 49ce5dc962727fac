' Exposes billing items through an APIBase handler. GET looks up one item by an encrypted
' work-type key and reshapes it for the client. DELETE sends a one-row deletion list to the
' billing module. POST and PUT run a batch of up to 100 items through the EDI importer. Work-type
' keys arrive encrypted and are decrypted before use, and keys in responses are encrypted again.
' POST and PUT share addBillingItemFields to map request fields to importer columns, and each
' item's outcome is reported on its own through appendSuccess or appendError.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class BillingItemsX
    Inherits APIBase

    Sub New(ByVal path As String)
        Me.path = path
    End Sub

    Public Overrides Sub deleteHandler()
        ' Deletes are refused outright unless the converted AllowAPIDeletes setting is True,
        ' falling back to False, before any request data is read.
        Dim allowDelete As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
        If allowDelete = False Then
            responseInvalid()
            Exit Sub
        End If

        Dim processor As New MELVOTRO.Modules.Admin.Billing.BillingItem
        Dim remoteRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim ret As New ASObject
        Try
            If request.QueryString.HasKeys() Then
                ' A missing or empty workTypeKey records error code -504, the same code used when
                ' the query string has no keys at all.
                If request.QueryString("workTypeKey") Is Nothing OrElse request.QueryString("workTypeKey").Length <= 0 Then
                    errors.Add("-504")
                Else
                    Dim dm As New GALTEVIO.Framework.DataManager
                    Dim deletedItems As New ArrayList()
                    Dim hash As New ASObject()
                    ' The deletion travels the same route as an edit: a DataManager whose
                    ' deletedItems holds one row keyed by the decrypted WorkTypeKey, passed as
                    ' "lines" to updateBillingItems.
                    hash("WorkTypeKey") = Decrypt(request.QueryString("workTypeKey"))
                    deletedItems.Add(hash)

                    dm.deletedItems = deletedItems.ToArray()
                    ' Clearing first means the request carries only the "lines" parameter.
                    remoteRequest.clearParams()
                    remoteRequest.addParam("lines", dm.toASObject())
                    processor.updateBillingItems(DirectCast(remoteRequest, ASObject))
                    ret.Add("message", "Billing Item Deleted.")
                    appendSuccess(ret)
                End If
            Else
                errors.Add("-504")
            End If
        Catch ex As Exception
            ' Any exception, whether from decryption or from the billing module, becomes one
            ' generic error carrying the exception message.
            appendError("Unknown error: " & ex.Message)
        Finally

        End Try
    End Sub

    Public Overrides Sub getHandler()
        Dim result As New ASObject
        Dim processor As New MELVOTRO.Modules.Admin.Billing.BillingItem
        Dim workTypeKey As Long = 0
        Dim remoteRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
        Dim ret As New ASObject
        Try
            If request.QueryString.HasKeys() Then
                If u.OverrideBlank(request.QueryString("workTypeKey")).Length > 0 Then
                    ' The decrypted value is assigned to a Long, so a value that cannot convert
                    ' throws and is reported by the catch below.
                    workTypeKey = Decrypt(request.QueryString("workTypeKey"))
                    remoteRequest.clearParams()
                    remoteRequest.addParam("workTypeKey", workTypeKey)
                    result = processor.getData(remoteRequest)
                    ' accessDenied is read after getData returns. On denial the result is replaced
                    ' with a -905 error and the handler returns before anything is added to data.
                    If processor.accessDenied Then
                        result.Clear()
                        result.Add("error", responseErrors("-905", "billingItems"))
                        appendError(result)
                        Exit Sub
                    End If
                    ' getData's result is expected to hold a "data" object containing
                    ' "billingItem", which generateBillingItemResponse reshapes.
                    data.Add("billingItem", generateBillingItemResponse(result("data")))

                End If
            End If
        Catch ex As Exception
            appendError("Unknown error: " & ex.Message)
        End Try
    End Sub

    Public Overrides Sub postHandler()

        Dim processor As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.BillingItems, companyKey, userKey)
        Dim lines As New ASObject
        Dim result As New ASObject
        Dim response As New ASObject

        ' The whole batch is checked before any item is processed. For example, 101 items gives
        ' -900 with status 429 and nothing is imported, and an empty array gives -901 with status
        ' 400.
        If parms("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors("-900", "billingItems"))
            appendError(response)
            APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors("-901", "billingItems"))
            appendError(response)
            APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        Dim index As Integer
        ' Each item is mapped and imported on its own, so one failure does not stop the rest. A
        ' single response can mix successes and errors.
        For Each item In parms("array")
            response = New ASObject
            result = New ASObject
            lines = New ASObject
            index = 0

            addBillingItemFields(lines, DirectCast(item, ASObject))
            ' ProcessData gets False here and True in putHandler, which is the only difference
            ' between the two handlers apart from PUT's itemKey.
            result = processor.ProcessData(lines, False)

            ' The work-type key from the importer is encrypted and added even when the same item
            ' also reports errors.
            If result.ContainsKey("workTypeKey") Then response.Add("workTypeKey", Encrypt(result("workTypeKey")))

            If result.ContainsKey("errors") Then
                ' The item's gridKey is copied into the inherited gridKey field before the error
                ' for this item is built.
                If u.OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
                response.Add("error", responseErrors(result, "billingItems", APIBase.StatusCodes.BAD_REQUEST))
                appendError(response)
            Else
                ' On success the submitted item is echoed back as given, not re-read from storage.
                response.Add("data", item)
                appendSuccess(response)
            End If
        Next
    End Sub

    Public Overrides Sub putHandler()
        Dim processor As New MELVOTRO.Framework.CommonObjects.EDI(MELVOTRO.Framework.CommonObjects.EDI.ImportType.BillingItems, companyKey, userKey)
        Dim lines As New ASObject
        Dim result As New ASObject
        Dim response As New ASObject

        If parms("array").Length > 100 Then
            response.Clear()
            response.Add("error", responseErrors("-900", "billingItems"))
            appendError(response)
            APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS)
            Exit Sub
        ElseIf parms("array").Length = 0 Then
            response.Clear()
            response.Add("error", responseErrors("-901", "billingItems"))
            appendError(response)
            APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST)
            Exit Sub
        End If

        Dim index As Integer
        For Each item In parms("array")
            response = New ASObject
            result = New ASObject
            lines = New ASObject
            index = 0

            ' itemKey is mapped only when non-blank, and unlike the shared fields it is passed the
            ' extra True argument to addField.
            If u.OverrideBlank(item("itemKey")).Length > 0 Then addField(lines, DirectCast(item, ASObject), "ItemKey", "itemKey", True)
            addBillingItemFields(lines, DirectCast(item, ASObject))
            result = processor.ProcessData(lines, True)

            If result.ContainsKey("workTypeKey") Then response.Add("workTypeKey", Encrypt(result("workTypeKey")))

            If result.ContainsKey("errors") Then
                If u.OverrideBlank(item("gridKey")).Length > 0 Then gridKey = item("gridKey")
                response.Add("error", responseErrors(result, "billingItems", APIBase.StatusCodes.BAD_REQUEST))
                appendError(response)
            Else
                response.Add("data", item)
                appendSuccess(response)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Maps request names onto importer columns, not all of them alike: glAccountNumber becomes
    ''' GLAccountKey, departmentID becomes DepartmentKey and classID becomes ClassKey.
    ''' </summary>
    Private Sub addBillingItemFields(ByVal billingItemData As ASObject, ByVal item As ASObject)
        ' isImport is copied from the inherited field into every item's data.
        billingItemData("isImport") = isImport
        addField(billingItemData, item, "WorkTypeID", "workTypeID")
        addField(billingItemData, item, "WorkTypeName", "workTypeName")
        addField(billingItemData, item, "StandardPrice", "standardPrice")
        addField(billingItemData, item, "Description", "description")
        addField(billingItemData, item, "GLAccountKey", "glAccountNumber")
        addField(billingItemData, item, "DisplayOrder", "displayOrder")
        addField(billingItemData, item, "DepartmentKey", "departmentID")
        addField(billingItemData, item, "Taxable", "taxable")
        addField(billingItemData, item, "Taxable2", "taxable2")
        addField(billingItemData, item, "Active", "active")
        addField(billingItemData, item, "ClassKey", "classID")
        addField(billingItemData, item, "AvalaraTaxCodeKey", "avalaraTaxCodeKey")
    End Sub

    ''' <summary>
    ''' Builds the GET payload from data("billingItem"). WorkTypeKey is encrypted directly, while
    ''' GLAccountKey, ClassKey and DepartmentKey go through u.OverrideBlank and then Encrypt. The
    ''' remaining fields go through u.OverrideBlank only.
    ''' </summary>
    Private Function generateBillingItemResponse(ByVal data As ASObject) As ASObject
        Dim response As New ASObject
        Dim billingItem As ASObject = data("billingItem")
        response.Add("workTypeKey", Encrypt(billingItem("WorkTypeKey")))
        response.Add("workTypeID", u.OverrideBlank(billingItem("WorkTypeID")))
        response.Add("workTypeName", u.OverrideBlank(billingItem("WorkTypeName")))
        response.Add("description", u.OverrideBlank(billingItem("Description")))
        response.Add("standardPrice", u.OverrideBlank(billingItem("StandardPrice")))
        ' The output name glAccountKey differs from the glAccountNumber name that POST and PUT
        ' accept. Clients reading an item and writing it back must rename that field.
        response.Add("glAccountKey", Encrypt(u.OverrideBlank(billingItem("GLAccountKey"))))
        response.Add("classKey", Encrypt(u.OverrideBlank(billingItem("ClassKey"))))
        response.Add("active", u.OverrideBlank(billingItem("Active")))
        response.Add("taxable", u.OverrideBlank(billingItem("Taxable")))
        response.Add("taxable2", u.OverrideBlank(billingItem("Taxable2")))
        response.Add("departmentKey", Encrypt(u.OverrideBlank(billingItem("DepartmentKey"))))
        response.Add("accountNumber", u.OverrideBlank(billingItem("AccountNumber")))
        response.Add("classID", u.OverrideBlank(billingItem("ClassID")))
        response.Add("avalaraTaxCodeKey", u.OverrideBlank(billingItem("AvalaraTaxCodeKey")))

        Return response
    End Function
End Class
End Namespace
