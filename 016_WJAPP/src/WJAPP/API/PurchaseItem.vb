' Serves the purchase item API through the shared Item admin module. The item type is limited to
' PurchaseItem wherever it is set: the list GET filters by it, and every POST or PUT body has it
' forced. GET passes a plain ItemID to ag.GetItem, passes a decrypted purchaseItemKey to
' Item.getData, or returns the full list when the query string is empty. DELETE is gated by an app
' setting. POST and PUT accept a batch of 1 to 100 elements, map each one through
' addPurchaseItemFields, and process it with EDI.ProcessData.
Imports GALTEVIO.Framework
Imports System.Web
Imports WJAPP.Framework
Imports nsoftware.IPWorksSSL
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules.Admin
Imports System.Collections.Generic

Namespace WJAPP.API
Public Class PurchaseItem
    Inherits APIBase

#Region "Variables"
    Private PURCHASE_ITEM_TYPE As Integer = 0
#End Region

#Region "Constructor"
    Sub New(path As String)
        MyBase.New()
        Me.path = path
    End Sub
#End Region

#Region "Request Handlers"

    ''' <summary>
    ''' Rejected through responseInvalid unless the AllowAPIDeletes setting converts to True, with
    ''' False as the default.
    ''' </summary>
    Public Overrides Sub deleteHandler()
        Dim deleteEnabled As Boolean = u.convertBoolean(u.GetAppSetting("AllowAPIDeletes"), False)
        If (Not deleteEnabled) Then
            responseInvalid()
            Exit Sub
        End If

        Dim items As New Item(-1)
        Dim req As New RemoteObjectRequest(companyKey, userKey)
        Dim o As New ASObject

        Try

            If (request.QueryString.HasKeys()) Then
                If (Not request.QueryString("purchaseItemKey") Is Nothing) Then
                    If (request.QueryString("purchaseItemKey").Length > 0) Then


                        Dim dm As New DataManager
                        Dim a As New ArrayList
                        Dim p As New ASObject

                        ' The purchaseItemKey query value maps to the ItemKey column; the delete
                        ' then goes through updateItem as a one-row deletedItems list.
                        p("ItemKey") = Decrypt(request.QueryString("purchaseItemKey"))
                        a.Add(p)
                        dm.deletedItems = a.ToArray

                        req.clearParams()


                        req.addParam("lines", dm.toASObject)


                        items.updateItem(req)

                        o.Add("message", "Purchase Item Deleted.")

                        appendSuccess(o)
                    Else
                        errors.Add("-504")
                    End If
                Else
                    errors.Add("-504")
                End If
            Else
                ' -504 is recorded for a missing query string, a missing purchaseItemKey, or an
                ' empty one.
                errors.Add("-504")
            End If

        Catch ex As Exception
            appendError("Unknown error: " + ex.Message, "", 500, 0)
        Finally

        End Try
    End Sub

    Public Overrides Sub getHandler()
        Try
            Dim o As New ASObject
            Dim req As New RemoteObjectRequest(companyKey, userKey)
            Dim items As New Item(-1)

            ' If the query string has keys but neither ItemID nor purchaseItemKey is non-empty,
            ' nothing is added to data and no list is loaded.
            If (request.QueryString.HasKeys()) Then

                If Not IsNothing(request.QueryString("ItemID")) Then
                    If request.QueryString("ItemID").Length > 0 Then
                        Dim itemID As String = request.QueryString("ItemID").ToString()

                        ' Unlike purchaseItemKey, ItemID is passed without decryption, and the
                        ' response is built from the whole DataTable that the returned row belongs
                        ' to.
                        Dim row As DataRow = ag.GetItem(companyKey, itemID)
                        data.Add("item", getArrayListFromDataTable(row.Table, Nothing, Nothing))
                    End If
                End If

                If Not IsNothing(request.QueryString("purchaseItemKey")) Then
                    If request.QueryString("purchaseItemKey").Length > 0 Then
                        Dim itemKey As Long = 0
                        itemKey = Decrypt(request.QueryString("purchaseItemKey"))

                        req.clearParams()
                        req.addParam("ItemKey", itemKey)

                        Dim itemData As ASObject = items.getData(req)

                        data.Add("item", getArrayListFromDataTable(itemData("data")("table"), Nothing, Nothing))

                    End If
                End If
            Else
                ' The list is only requested for the PurchaseItem type; the two key lookups above
                ' set no type filter.
                req.addParam("ItemType", Item.ItemType.PurchaseItem)

                o.Add("items", items.loadItems(req))
                data.Add("items", getArrayListFromDataTable(o("items")("data")("list"), Nothing, Nothing))
            End If

        Catch ex As Exception
            appendError("Unknown error: " + ex.Message, "", 500, 0)
        End Try
    End Sub

    Public Overrides Sub postHandler()
        Dim purchaseItem As New EDI(WJAPP.Framework.EDI.ImportType.PurchaseItems, companyKey, userKey)
        Dim item As New ASObject
        Dim ret As New ASObject
        Dim post As New ASObject
        ' ctr counts elements from 1 and goes up even when an element fails, so success keys are
        ' named by position in the batch.
        Dim ctr = 1
        ' The limits are as in project types, but with codes -900 for more than 100 elements and
        ' -901 for none.
        If (parms("array").Length > 100) Then
            item.Clear()
            item.Add("error", responseErrors(-900, "purchaseItems", 0))
            appendError(item)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
        ElseIf (parms("array").Length = 0) Then
            item.Clear()
            item.Add("error", responseErrors(-901, "purchaseItems", 0))
            appendError(item)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")

        Else
            For Each obj In parms("array")
                ' These objects are cleared and reused on every pass rather than created anew; ret
                ' is replaced by ProcessData's result in any case.
                item.Clear()
                ret.Clear()
                post.Clear()
                addPurchaseItemFields(post, obj)
                ret = purchaseItem.ProcessData(post, False)
                Dim itemKey As Integer = 0
                If (ret.ContainsKey("errors")) Then
                    If (OverrideBlank(obj("gridKey")).Length > 0) Then
                        gridKey = obj("gridKey")
                    End If
                    item.Add("error", responseErrors(ret, "purchaseItems", StatusCodes.BAD_REQUEST))
                    appendError(item)
                Else
                    ' The new key is read from the first keyMap entry, and OverrideBlank gives 0
                    ' when it is blank.
                    itemKey = OverrideBlank(ret("keyMap")(0).NewKey, 0, "")
                    ' Example: if the third element of the batch succeeds and gets key 57, the
                    ' entry is itemKey3 holding the encrypted 57.
                    item.Add("itemKey" & ctr.ToString(), Encrypt(itemKey))
                    item.Add("data", obj)
                    appendSuccess(item)
                End If
                ctr += 1
            Next
        End If
    End Sub

    ''' <summary>
    ''' Maps the request's camelCase fields onto PascalCase columns for the PurchaseItems import and
    ''' copies isImport.
    ''' </summary>
    Private Sub addPurchaseItemFields(purchaseItemData As ASObject, item As ASObject)
        purchaseItemData("isImport") = Me.isImport

        addField(purchaseItemData, item, "ItemID", "itemID", False, Nothing)
        addField(purchaseItemData, item, "ItemName", "itemName", False, Nothing)
        addField(purchaseItemData, item, "UnitCost", "unitCost", False, Nothing)
        addField(purchaseItemData, item, "UnitRate", "unitRate", False, Nothing)
        addField(purchaseItemData, item, "UseUnitRate", "useUnitRate", False, Nothing)
        addField(purchaseItemData, item, "Markup", "markup", False, Nothing)
        addField(purchaseItemData, item, "UnitDescription", "unitDescription", False, Nothing)
        addField(purchaseItemData, item, "StandardDescription", "standardDescription", False, Nothing)
        ' These four key columns are filled from name, number or ID fields in the request:
        ' departmentName, expenseAccountNumber, billingItemID and classID.
        addField(purchaseItemData, item, "DepartmentKey", "departmentName", False, Nothing)
        addField(purchaseItemData, item, "ExpenseAccountKey", "expenseAccountNumber", False, Nothing)
        addField(purchaseItemData, item, "SalesAccountKey", "salesAccountNumber", False, Nothing)
        addField(purchaseItemData, item, "WorkTypeKey", "billingItemID", False, Nothing)
        addField(purchaseItemData, item, "QuantityOnHand", "quantityOnHand", False, Nothing)
        addField(purchaseItemData, item, "Taxable", "taxable", False, Nothing)
        addField(purchaseItemData, item, "Taxable2", "taxable2", False, Nothing)
        addField(purchaseItemData, item, "Active", "active", False, Nothing)
        addField(purchaseItemData, item, "ClassKey", "classID", False, Nothing)
        addField(purchaseItemData, item, "AvalaraTaxCodeKey", "avalaraTaxCodeKey", False, Nothing)
        ' These two values are set after the mapped fields, so the request body cannot supply
        ' them: the type is always PurchaseItem, and GLCompanyKeys is always an empty string.
        purchaseItemData("ItemType") = WJAPP.Modules.Admin.Item.ItemType.PurchaseItem
        purchaseItemData("GLCompanyKeys") = ""

    End Sub

    ''' <summary>
    ''' Unlike postHandler, this handler creates new objects on every pass, passes True to
    ''' ProcessData, and returns no generated key, only the echoed element.
    ''' </summary>
    Public Overrides Sub putHandler()
        Dim purchaseItem As New EDI(WJAPP.Framework.EDI.ImportType.PurchaseItems, companyKey, userKey)
        Dim item As New ASObject
        Dim ret As New ASObject
        Dim post As New ASObject
        If (parms("array").Length > 100) Then
            item.Clear()
            item.Add("error", responseErrors(-900, "purchaseItems", 0))
            appendError(item)
            setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
        ElseIf (parms("array").Length = 0) Then
            item.Clear()
            item.Add("error", responseErrors(-901, "purchaseItems", 0))
            appendError(item)
            setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")

        Else
            For Each obj In parms("array")
                item = New ASObject
                ret = New ASObject
                post = New ASObject
                Dim itemKey As Integer = 0
                ' ItemKey is added only when the element carries a non-blank itemKey, and it is
                ' the only addField call that passes True; it is placed before the shared fields
                ' are mapped.
                If (OverrideBlank(obj("itemKey")).Length > 0) Then
                    addField(post, obj, "ItemKey", "itemKey", True, Nothing)
                End If
                addPurchaseItemFields(post, obj)
                ret = purchaseItem.ProcessData(post, True)
                If (ret.ContainsKey("errors")) Then
                    If (OverrideBlank(obj("gridKey")).Length > 0) Then
                        gridKey = obj("gridKey")
                    End If
                    item.Add("error", responseErrors(ret, "purchaseItems", StatusCodes.BAD_REQUEST))
                    appendError(item)
                Else
                    item.Add("data", obj)
                    appendSuccess(item)
                End If
            Next
        End If
    End Sub
#End Region

End Class
End Namespace
