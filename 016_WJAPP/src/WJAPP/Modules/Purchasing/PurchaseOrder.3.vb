Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules.VM
Imports WJAPP.Modules.Framework

Namespace WJAPP.Modules.Purchasing
Partial Public Class PurchaseOrder
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation


#Region "NEW FUNCTIONALITY"

    ''' <summary>
    ''' Gets the count of conversations associated with a specific purchase order.
    ''' </summary>
    ''' <param name="request">Contains the PurchaseOrderKey</param>
    ''' <returns>Response containing the count of conversations associated with the Purchase Order</returns>
    Public Function getConversationCount(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        ' Get the parameters
        Dim purchaseOrderKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0L)

        ' Check access
        If Not checkAccess("tPurchaseOrder", purchaseOrderKey, "purch_editpo") And Not checkAccess("tPurchaseOrder", purchaseOrderKey, "purch_viewpo") Then Return setResponseAccessDenied()

        ' Perform the work
        Dim am As New WJAPP.Modules.CM.Activity
        dt = am.getConversationsForEntity("tPurchaseOrder", purchaseOrderKey)

        Dim dv As New DataView(dt)
        dv.RowFilter = "ParentActivityKey = 0 and ActivityEntity <> 'ToDo'"

        ' Add the data to the payload
        data.Add("conversationCount", dv.Count)

        Return setResponse()

    End Function

    ''' <summary>
    ''' Logs an update of a purchase order and runs the follow-up for the updated order.
    ''' </summary>
    ''' <param name="request">Contains the PurchaseOrderKey and the purchaseOrder data</param>
    ''' <returns></returns>
    Public Function logUpdate(request As ASObject) As ASObject

        If Not initRequest(request) Then Return response

        'Get parameters
        Dim purchaseOrderKey = u.OverrideBlank(parms("PurchaseOrderKey"), 0L)
        Dim purchaseOrderData = DirectCast(parms("purchaseOrder"), ASObject)

        Dim la As New GALTEVIO.Framework.Functions

        Dim invnum As String = u.OverrideBlank(purchaseOrderData("InvoiceNumber"), "")
        Dim strvendorid As String = u.OverrideBlank(purchaseOrderData("VendorID"), "")

        Dim logDescription As String = ""
        logDescription = getOrderType(u.OverrideBlank(purchaseOrderData("POKind"), 0L)) & " was updated"

        If u.OverrideBlank(purchaseOrderData("PurchaseOrderNumber"), "") <> "" Then
            logDescription = getOrderType(u.OverrideBlank(purchaseOrderData("POKind"), 0L)) & " " & purchaseOrderData("PurchaseOrderNumber") & " was updated"
        End If
        la.LogEvent(userKey, getOrderType(u.OverrideBlank(purchaseOrderData("POKind"), 0L)), purchaseOrderKey, "Updated", u.OverrideBlank(purchaseOrderData("ProjectKey"), 0L), logDescription, u.OverrideBlank(purchaseOrderData("PurchaseOrderNumber")), u.OverrideBlank(purchaseOrderData("VendorID"), ""), 0L)

        POUpdatedRTN(purchaseOrderKey, False)

        Return setResponse()

    End Function


#End Region

End Class
End Namespace
