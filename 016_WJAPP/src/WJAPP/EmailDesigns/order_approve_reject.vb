' Prepares an email telling that a purchase, insertion or broadcast order was approved or
' rejected. Page_Load picks wording from the action request value, reads the order for its totals,
' kind and orderer, then loads its detail lines, a link and labels chosen by kind, and the
' attachments stored against the order.
Namespace WJAPP.EmailDesigns
Public Class order_approve_reject
    Inherits EmailBase

    Protected dtPODetails As DataTable
    Protected dtAtt As DataTable
    Protected purchaseOrderKey As Long
    Protected POLink As String
    Protected totalGross As Double
    Protected totalNet As Double
    Protected statusLabel As String
    Protected commentLabel As String
    Protected potypeLabel As String
    Protected orderType As String
    Protected orderedBy As String

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.initRequest Then setResponseAccessDenied()

        Dim sMessage As String = ""
        ' Action 1 means approved and 2 rejected; any other value leaves the message and both
        ' labels empty.
        Dim nAction As Short = u.OverrideNull(io.Item("action"), 1)
        Select Case nAction
            Case 1
                sMessage = "|36561|approved|"
                statusLabel = "|36562|Approved By|"
                commentLabel = "|36563|Approval Comments|"
            Case 2
                sMessage = "|36564|rejected|"
                statusLabel = "|36565|Rejected By|"
                commentLabel = "|36566|Reject Comments|"
        End Select

        purchaseOrderKey = Me.key
        Dim nPOKind As Long

        d.RemoveParameters(False)
        d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)

        row = d.ExecuteASObject("sptPurchaseOrderGet")

        If Not row Is Nothing Then

            totalGross = u.OverrideNull(row("GrossAmount"), 0, 2)
            totalNet = u.OverrideNull(row("TotalCost"), 0, 2)
            ' nPOKind keeps its default 0 when the order is not found, so the purchase order link
            ' and labels are used.
            nPOKind = u.OverrideNull(row("POKind"), 0)
            orderedBy = u.OverrideBlank(row("OrderedBy"), "")

        End If

        d.RemoveParameters(False)
        d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
        dtPODetails = d.ExecuteDataTable("sptPurchaseOrderDetailGetList")

        ' Kind 0 maps to a purchase order (PO), 1 to an insertion order (IO) and 2 to a broadcast
        ' order (BO), each with its own edit page; other kinds leave POLink and both labels unset,
        ' so the heading has no order type.
        Select Case nPOKind
            Case 0
                POLink = Me.appLink("purchasing.purchaseorders.edit", purchaseOrderKey, "", -1, 0, "", "")
                potypeLabel = "PO"
                orderType = "Purchase"
            Case 1
                POLink = Me.appLink("media.insertion.edit", purchaseOrderKey, "", -1, 0, "", "")
                potypeLabel = "IO"
                orderType = "Insertion"
            Case 2
                POLink = Me.appLink("media.broadcast.edit", purchaseOrderKey, "", -1, 0, "", "")
                potypeLabel = "BO"
                orderType = "Broadcast"
        End Select

        emailHeading = "|36567|The |" & orderType & "|36568| Order has been |" & sMessage
        d.RemoveParameters(False)
        d.AddParameter("@AssociatedEntity", "tPurchaseOrder", 0, 0)
        d.AddParameter("@EntityKey", purchaseOrderKey, 0, 0)
        dtAtt = d.ExecuteDataTable("sptAttachmentGetEntityList")

    End Sub
End Class
End Namespace
