' Serves the print-items endpoint with the same verb-handler pattern used for other API resources,
' backed by the admin Item module. GET reads either one item or all items of type PrintItem for
' the company and returns the rows as lists. DELETE sends a single-row deletion to updateItem.
' POST and PUT map each submitted item into an EDI processor set for print-item imports and report
' per-item results. Incoming keys are decrypted, and returned keys are encrypted as printItemKey.
Imports Microsoft.VisualBasic
Imports System
Imports System.Collections
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Admin
Imports WJAPP.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.API

    Public Class PrintItems
        Inherits APIBase

        Public Sub New(ByVal path As String)
            Me.path = path

        End Sub


        ''' <summary>
        ''' Runs only when AllowAPIDeletes converts to True, with False as the fallback; otherwise
        ''' responseInvalid is called and nothing is deleted. A missing query string, a missing
        ''' printItemKey or an empty one each add -504.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            Dim allowDelete As Boolean = convertBoolean(GetAppSetting("AllowAPIDeletes"), False)
            If Not allowDelete Then
                responseInvalid()
                Exit Sub
            End If

            Dim items As New Item
            Dim ro As New RemoteObjectRequest(companyKey, userKey)
            Dim _data As New ASObject

            Try
                If request.QueryString.HasKeys Then
                    If Not request.QueryString("printItemKey") Is Nothing Then

                        If request.QueryString("printItemKey").Length > 0 Then
                            Dim dm As New DataManager
                            Dim deleteItem As New ArrayList
                            Dim __item As New ASObject
                            ' The decrypted key goes in under ItemKey, the same column the
                            ' processor returns for created items. The single-row deletedItems
                            ' array is what updateItem receives as lines.
                            __item("ItemKey") = Decrypt(request.QueryString("printItemKey"))
                            deleteItem.Add(__item)
                            dm.deletedItems = deleteItem.ToArray
                            ro.clearParams()
                            ro.addParam("lines", dm.toASObject)
                            items.updateItem(ro)
                            _data.Add("message", "Print Item Deleted.")
                            appendSuccess(_data)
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

        ''' <summary>
        ''' Both branches fill printItemtTable, so the row conversion below runs either way. If
        ''' printItemKey is present but empty, -504 is added and an empty printItems list is still
        ''' returned.
        ''' </summary>
        Public Overrides Sub getHandler()
            Dim ro As New RemoteObjectRequest(companyKey, userKey)

            Dim parts() As String = OverrideBlank(path).Split("/")
            Dim printItemKey As Long = 0

            Dim items As New Item
            Dim printItemtTable As New DataTable

            Try
                ' A single item is fetched only for a non-empty printItemKey. With no printItemKey
                ' in the query string, the list branch runs.
                If Not request.QueryString("printItemKey") Is Nothing Then
                    If Not request.QueryString("printItemKey") Is Nothing Then
                        If request.QueryString("printItemKey").Length > 0 Then

                            printItemKey = Decrypt(request.QueryString("printItemKey"))

                            ro.clearParams()
                            ' The single fetch passes only ItemKey to getData and takes its rows
                            ' from data.table.
                            ro.addParam("ItemKey", printItemKey)

                            Dim _dataObj As ASObject = items.getData(ro)
                            printItemtTable = _dataObj("data")("table")

                        Else
                            errors.Add("-504")
                        End If
                    End If
                Else
                    ' Doing a Get for all Print Items.
                    ro.clearParams()

                    ' The list is filtered to the PrintItem item type and the current company, and
                    ' its rows come from data.list rather than data.table.
                    ro.addParam("ItemType", Item.ItemType.PrintItem)
                    ro.addParam("CompanyKey", companyKey)


                    Dim _dataObj As ASObject = items.loadItems(ro)
                    printItemtTable = _dataObj("data")("list")
                End If

                ' An isZap value of 1 nests the row list inside a one-element ArrayList. Any other
                ' value stores the rows directly under printItems.
                If OverrideBlank(request.QueryString("isZap"), 0) = 1 Then
                    Dim arrayListTable As New ArrayList
                    arrayListTable.Add(getArrayListFromDataTable(printItemtTable))
                    data.Add("printItems", arrayListTable)
                Else
                    data.Add("printItems", getArrayListFromDataTable(printItemtTable))
                End If

            Catch ex As Exception
                appendError("Unknown error: " & ex.Message)
            Finally

            End Try
        End Sub

        ''' <summary>
        ''' Accepts between 1 and 100 items in parms.array. A batch of 101 gets -500 with
        ''' TOO_MANY_REQUESTS, and an empty batch gets -501 with BAD_REQUEST, both before any item
        ''' is processed. Each item then gets fresh d, response and newItem objects, so results from
        ''' one item never leak into the next.
        ''' </summary>
        Public Overrides Sub postHandler()
            Dim ediProcessor As New EDI(EDI.ImportType.PrintItems, companyKey, userKey)
            Dim d As New ASObject
            Dim newItem As New ASObject
            Dim response As New ASObject

            If parms("array").Length > 100 Then
                d.Clear()
                d.Add("error", responseErrors("-500", "printItems"))
                appendError(d)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                d.Clear()
                d.Add("error", responseErrors("-501", "printItems"))
                appendError(d)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                For Each sourceItem As Object In parms("array")
                    d = New ASObject
                    response = New ASObject
                    newItem = New ASObject

                    addPrintItemFields(newItem, sourceItem)
                    response = ediProcessor.ProcessData(newItem)

                    ' The key is encrypted whenever the processor returns ItemKey, but d is
                    ' appended only when the response has no errors entry.
                    If response.ContainsKey("ItemKey") Then
                        d.Add("printItemKey", Encrypt(response("ItemKey")))
                    End If

                    If response.ContainsKey("errors") Then
                        Dim e As New ASObject
                        ' Setting gridKey before responseErrors runs lets the error carry this
                        ' item's gridKey. An item without one keeps the gridKey left by an earlier
                        ' item.
                        If OverrideBlank(sourceItem("gridKey")).Length > 0 Then gridKey = sourceItem("gridKey")
                        e.Add("error", responseErrors(response, "printItems", StatusCodes.BAD_REQUEST))
                        appendError(e)
                    Else
                        d.Add("data", sourceItem)
                        appendSuccess(d)
                    End If
                Next
            End If
        End Sub


        ''' <summary>
        ''' Applies the same limits and per-item flow as postHandler; the only difference is the
        ''' True second argument to ProcessData.
        ''' </summary>
        Public Overrides Sub putHandler()
            Dim ediProcessor As New EDI(EDI.ImportType.PrintItems, companyKey, userKey)
            Dim d As New ASObject
            Dim newItem As New ASObject
            Dim response As New ASObject

            If parms("array").Length > 100 Then
                d.Clear()
                d.Add("error", responseErrors("-500", "printItems"))
                appendError(d)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
            ElseIf parms("array").Length = 0 Then
                d.Clear()
                d.Add("error", responseErrors("-501", "printItems"))
                appendError(d)
                setupResponse(context, StatusCodes.BAD_REQUEST)
            Else
                For Each sourceItem As Object In parms("array")
                    d = New ASObject
                    response = New ASObject
                    newItem = New ASObject


                    addPrintItemFields(newItem, sourceItem)
                    ' Processing is per item, so one failing update does not stop the rest of the
                    ' batch.
                    response = ediProcessor.ProcessData(newItem, True)


                    If response.ContainsKey("ItemKey") Then
                        d.Add("printItemKey", Encrypt(response("ItemKey")))
                    End If

                    If response.ContainsKey("errors") Then
                        Dim e As New ASObject
                        If OverrideBlank(sourceItem("gridKey")).Length > 0 Then gridKey = sourceItem("gridKey")
                        e.Add("error", responseErrors(response, "printItems", StatusCodes.BAD_REQUEST))
                        appendError(e)
                    Else
                        d.Add("data", sourceItem)
                        appendSuccess(d)
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' Maps camelCase request properties to PascalCase processor fields, and stamps the
        ''' isImport flag. Some source names differ from their targets, for example workType feeds
        ''' WorkTypeKey, and expenseAccount and salesAccount feed the account key fields.
        ''' </summary>
        Private Sub addPrintItemFields(ByVal dest As ASObject, ByVal src As Object)
            dest("isImport") = isImport
            addField(dest, src, "DepartmentKey", "departmentKey", False)
            addField(dest, src, "ItemID", "itemID", False)
            addField(dest, src, "ItemName", "itemName", False)
            addField(dest, src, "UnitRate", "unitRate", False)
            addField(dest, src, "Markup", "markup", False)
            addField(dest, src, "StandardDescription", "standardDescription", False)
            addField(dest, src, "WorkTypeKey", "workType", False)
            addField(dest, src, "ExpenseAccountKey", "expenseAccount", False)
            addField(dest, src, "SalesAccountKey", "salesAccount", False)
            addField(dest, src, "Taxable", "taxable", False)
            addField(dest, src, "Taxable2", "taxable2", False)
            addField(dest, src, "Active", "active", False)
            addField(dest, src, "AvalaraTaxCodeKey", "avalaraTaxCodeKey", False)
            ' ItemKey and ClassKey are the only fields passed True as the last argument of
            ' addField.
            addField(dest, src, "ItemKey", "itemKey", True)
            ' CompanyKey is always taken from the current companyKey and never from the request
            ' item.
            dest("CompanyKey") = companyKey
            addField(dest, src, "ItemType", "itemType", False)
            addField(dest, src, "UnitCost", "unitCost", False)
            addField(dest, src, "UnitDescription", "unitDescription", False)
            addField(dest, src, "ClassKey", "classKey", True)
            addField(dest, src, "QuantityOnHand", "quantityOnHand", False)
            addField(dest, src, "UseUnitRate", "useUnitRate", False)
            addField(dest, src, "CalcAsArea", "calcAsArea", False)
            addField(dest, src, "ConversionMultiplier", "conversionMultiplier", False)
            addField(dest, src, "MinAmount", "minAmount", False)
            addField(dest, src, "UseDescription", "useDescription", False)

        End Sub
    End Class
End Namespace
