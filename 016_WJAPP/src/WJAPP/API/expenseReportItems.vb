' Serves the expense report item endpoint: each handler reads the request through state inherited
' from APIBase and reports through its shared errors, data, appendSuccess and appendError members.
' GET returns one item looked up by its decrypted key, or every expense-type item of the company
' when no key is given. POST and PUT take a batch of up to 100 items, map each element into import
' fields and pass it to the EDI importer. The two handlers differ only in the flag given to
' ProcessData. DELETE works only when an app setting allows it, and sends the item to the admin
' Item module as a deleted line.
Imports System.Web
Imports WJAPP.Framework
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API
Public Class ExpenseReportItems

    Inherits APIBase

    ''' <summary>
    ''' Stores the routed path in the inherited path field; getHandler splits it on "/".
    ''' </summary>
    Public Sub New(ByVal path As String)
        Me.path = path
    End Sub

    Public Overrides Sub deleteHandler()
        ' False is passed as the fallback, so deletes stay refused unless AllowAPIDeletes converts
        ' to true.
        Dim allowDeletes As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)

        If Not allowDeletes Then
            responseInvalid()
            Exit Sub
        End If

        Dim adminItem As New WJAPP.Modules.Admin.Item
        Dim remoteObject As New RemoteObjectRequest(companyKey, userKey)
        Dim result As New ASObject

        Try
            ' Three checks guard the key: the query string has keys, the key is present, and it is
            ' non-empty. Each failing level adds the same "-504" code to errors rather than
            ' calling appendError.
            If request.QueryString.HasKeys Then

                If request.QueryString("expenseReportItemKey") IsNot Nothing Then

                    If request.QueryString("expenseReportItemKey").Length > 0 Then

                        Dim di As New DataManager
                        Dim arrDeleted As New ArrayList
                        Dim objDeleted As New ASObject

                        ' The client holds only the encrypted key, so it is decrypted here and
                        ' wrapped as the single element of the deleted-items list.
                        objDeleted("ItemKey") = Decrypt(request.QueryString("expenseReportItemKey"))
                        arrDeleted.Add(objDeleted)

                        ' The deletion travels as the "lines" parameter of updateItem, carried in
                        ' DataManager's deletedItems, instead of going through a dedicated delete
                        ' call.
                        di.deletedItems = arrDeleted.ToArray

                        remoteObject.clearParams()
                        remoteObject.addParam("lines", di.toASObject)

                        adminItem.updateItem(remoteObject)

                        result.Add("message", "Expense Report Item Deleted.")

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

            ' Any exception inside the block is reported as a 500 carrying the exception message.
            appendError("Unknown error: " & ex.Message, "", 500, Nothing)

        End Try

    End Sub

    Public Overrides Sub getHandler()

        Dim remoteObject As New RemoteObjectRequest(companyKey, userKey)
        Dim arrPath As Array = u.OverrideBlank(path).Split("/")
        Dim itemKey As Long = 0
        Dim admin As New WJAPP.Modules.Admin.Item
        Dim dt As New DataTable

        Try

            ' Without expenseReportItemKey, such as with isZap alone, the full list is loaded.
            If request.QueryString("expenseReportItemKey") IsNot Nothing Then

                If request.QueryString("expenseReportItemKey") IsNot Nothing Then

                    ' An empty key adds "-504" but leaves dt as the new empty table, which is
                    ' still converted and added to data below.
                    If request.QueryString("expenseReportItemKey").Length > 0 Then

                        itemKey = Decrypt(request.QueryString("expenseReportItemKey"))

                        remoteObject.clearParams()
                        remoteObject.addParam("ItemKey", itemKey)

                        Dim resp As ASObject
                        resp = admin.getData(remoteObject)

                        ' A single-item lookup returns its rows under data.table, while loadItems
                        ' below returns them under data.list.
                        dt = resp("data")("table")

                    Else

                        errors.Add("-504")

                    End If

                End If

            Else

                remoteObject.clearParams()

                ' The list is limited to ExpenseItem-type items of the caller's company.
                remoteObject.addParam("ItemType", WJAPP.Modules.Admin.Item.ItemType.ExpenseItem)
                remoteObject.addParam("CompanyKey", companyKey)

                Dim resp As ASObject
                resp = admin.loadItems(remoteObject)

                dt = resp("data")("list")

            End If

            ' With isZap=1 the converted rows are wrapped in an outer list, so the client gets
            ' [[row, row]] rather than [row, row]. A missing or blank isZap is treated as 0 and
            ' gives the flat form.
            If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then

                Dim arrItems As New ArrayList
                arrItems.Add(getArrayListFromDataTable(dt, Nothing, Nothing))

                data.Add("expenseReportItems", arrItems)

            Else

                data.Add("expenseReportItems", getArrayListFromDataTable(dt, Nothing, Nothing))

            End If

        Catch ex As Exception

            appendError("Unknown error: " & ex.Message, "", 500, Nothing)

        End Try

    End Sub

    ''' <summary>
    ''' The batch must hold 1 to 100 elements. With 101 elements the response is "-500" with
    ''' TOO_MANY_REQUESTS; with 0 it is "-501" with BAD_REQUEST. In either case no element is
    ''' processed.
    ''' </summary>
    Public Overrides Sub postHandler()

        Dim edi As New EDI(EDI.ImportType.ExpenseReportItems, companyKey, userKey)
        Dim result As New ASObject
        Dim data As New ASObject
        Dim presubmit As New ASObject

        If parms("array").Length > 100 Then

            result.Clear()
            result.Add("error", responseErrors("-500", "expenseReportItems", Nothing))
            appendError(result)
            APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")

        ElseIf parms("array").Length = 0 Then

            result.Clear()
            result.Add("error", responseErrors("-501", "expenseReportItems", Nothing))
            appendError(result)
            APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")

        Else

            For Each expenseReportItem As Object In parms("array")

                ' Fresh objects on each pass keep one item's key or errors out of the next item's
                ' response.
                result = New ASObject
                data = New ASObject
                presubmit = New ASObject

                addExpenseReportItemFields(presubmit, expenseReportItem)

                ' PUT makes the same call with True; everything else in the loop is shared.
                data = edi.ProcessData(presubmit, False)

                ' result is appended only on success, so the encrypted key reaches the client only
                ' when no errors came back.
                If data.ContainsKey("ItemKey") Then
                    result.Add("expenseReportItemKey", Encrypt(data("ItemKey")))
                End If

                If data.ContainsKey("errors") Then    'There was an error

                    Dim errs As New ASObject

                    ' Copying the element's gridKey into the shared field before appendError lets
                    ' the client match the error to its own row.
                    If u.OverrideBlank(expenseReportItem("gridKey")).Length > 0 Then
                        gridKey = expenseReportItem("gridKey")
                    End If

                    ' Only the first error's errorType picks the error category; when it is
                    ' absent, "expenseReportItems" is used.
                    If IsNothing(data("errors")(0)("errorType")) Then
                        errs.Add("error", responseErrors(data, "expenseReportItems", APIBase.StatusCodes.BAD_REQUEST))
                    Else
                        errs.Add("error", responseErrors(data, data("errors")(0)("errorType"), APIBase.StatusCodes.BAD_REQUEST))
                    End If

                    appendError(errs)

                Else
                    ' Success echoes the submitted element as it was sent, not the stored values.
                    result.Add("data", expenseReportItem)
                    appendSuccess(result)
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Mirrors postHandler line for line apart from the ProcessData flag, so changes to one should
    ''' be made to both.
    ''' </summary>
    Public Overrides Sub putHandler()

        Dim edi As New EDI(EDI.ImportType.ExpenseReportItems, companyKey, userKey)
        Dim result As New ASObject
        Dim data As New ASObject
        Dim presubmit As New ASObject

        If parms("array").Length > 100 Then

            result.Clear()
            result.Add("error", responseErrors("-500", "expenseReportItems", Nothing))
            appendError(result)
            APIBase.setupResponse(context, APIBase.StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")

        ElseIf parms("array").Length = 0 Then

            result.Clear()
            result.Add("error", responseErrors("-501", "expenseReportItems", Nothing))
            appendError(result)
            APIBase.setupResponse(context, APIBase.StatusCodes.BAD_REQUEST, 0, "application/json")

        Else

            For Each expenseReportItem As Object In parms("array")

                result = New ASObject
                data = New ASObject
                presubmit = New ASObject

                addExpenseReportItemFields(presubmit, expenseReportItem)

                data = edi.ProcessData(presubmit, True)

                If data.ContainsKey("ItemKey") Then
                    result.Add("expenseReportItemKey", Encrypt(data("ItemKey")))
                End If

                If data.ContainsKey("errors") Then    'There was an error

                    Dim errs As New ASObject

                    If u.OverrideBlank(expenseReportItem("gridKey")).Length > 0 Then
                        gridKey = expenseReportItem("gridKey")
                    End If

                    If IsNothing(data("errors")(0)("errorType")) Then
                        errs.Add("error", responseErrors(data, "expenseReportItems", APIBase.StatusCodes.BAD_REQUEST))
                    Else
                        errs.Add("error", responseErrors(data, data("errors")(0)("errorType"), APIBase.StatusCodes.BAD_REQUEST))
                    End If

                    appendError(errs)

                Else
                    result.Add("data", expenseReportItem)
                    appendSuccess(result)
                End If

            Next

        End If

    End Sub

    ''' <summary>
    ''' Copies camelCase request fields into the PascalCase names the EDI importer expects. ItemKey
    ''' and ClassKey pass True as the fourth addField argument, where every other field passes
    ''' False.
    ''' </summary>
    Private Sub addExpenseReportItemFields(dest As ASObject, src As Object)
        ' isImport comes from inherited state, not from the request element.
        dest("isImport") = isImport

        addField(dest, src, "ItemID", "itemID", False, Nothing)
        addField(dest, src, "ItemName", "itemName", False, Nothing)
        addField(dest, src, "UnitCost", "unitCost", False, Nothing)
        addField(dest, src, "Markup", "markup", False, Nothing)
        addField(dest, src, "UnitRate", "unitRate", False, Nothing)
        addField(dest, src, "UseUnitRate", "useUnitRate", False, Nothing)
        addField(dest, src, "StandardDescription", "standardDescription", False, Nothing)
        addField(dest, src, "UseDescription", "useDescription", False, Nothing)
        addField(dest, src, "WorkTypeKey", "workTypeKey", False, Nothing)
        addField(dest, src, "DepartmentKey", "departmentKey", False, Nothing)
        addField(dest, src, "ExpenseAccountKey", "expenseAccountKey", False, Nothing)
        addField(dest, src, "SalesAccountKey", "salesAccountKey", False, Nothing)
        addField(dest, src, "Taxable", "taxable", False, Nothing)
        addField(dest, src, "Taxable2", "taxable2", False, Nothing)
        addField(dest, src, "Active", "active", False, Nothing)
        addField(dest, src, "AvalaraTaxCodeKey", "avalaraTaxCodeKey", False, Nothing)
        addField(dest, src, "ItemKey", "itemKey", True, Nothing)

        ' CompanyKey is always set from the caller's company and never taken from the request
        ' body.
        dest("CompanyKey") = companyKey
        addField(dest, src, "ItemType", "itemType", False, Nothing)
        addField(dest, src, "UnitDescription", "unitDescription", False, Nothing)
        addField(dest, src, "ClassKey", "classKey", True, Nothing)
        addField(dest, src, "QuantityOnHand", "quantityOnHand", False, Nothing)
        addField(dest, src, "CalcAsArea", "calcAsArea", False, Nothing)
        addField(dest, src, "ConversionMultiplier", "conversionMultiplier", False, Nothing)
        addField(dest, src, "MinAmount", "minAmount", False, Nothing)

    End Sub

End Class
End Namespace
