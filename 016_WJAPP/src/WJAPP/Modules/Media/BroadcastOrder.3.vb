' Serves three client requests about one purchase order: its header data, its conversation count,
' and whether a purchase order number is already taken. Each handler starts with initRequest and
' returns the prepared response at once if that fails. Each then reads its inputs from parms,
' fills data, and returns through setResponse.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Media
Partial Public Class BroadcastOrder
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    Public Function getHeaderData(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        ' A blank key becomes 0.
        Dim purchaseOrderKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0)

        If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then
            Return setResponseAccessDenied()
        End If

        With d
            .RemoveParameters()
            .AddParameter("@PurchaseOrderKey", purchaseOrderKey)
            Dim ds As DataSet = .ExecuteDataset("sptPurchaseOrderGet")

            ' Rows(0) is read only when the procedure returned data, and only the first row is
            ' used.
            If .Populated() Then
                dt = ds.Tables(0)
                Dim row As DataRow = ds.Tables(0).Rows(0)

                Dim asoPurchaseOrder As ASObject = New ASObject
                asoPurchaseOrder = u.getASObjectFromDataRow(row)
                data.Add("purchaseOrder", asoPurchaseOrder)

                Dim cfm As New CFManager
                ' Custom fields are loaded only when CustomFieldKey is above zero. A null key
                ' counts as 0, so it is skipped.
                If u.OverrideNull(data("purchaseOrder")("CustomFieldKey"), 0) > 0 Then
                    data("purchaseOrder")("CF") = cfm.loadCF(0, data("purchaseOrder")("CustomFieldKey"), False, userKey)
                End If
            End If

            Return setResponse()

        End With

    End Function

    Public Function getConversationCount(ByVal request As ASObject) As ASObject

        If Not initRequest(request, True) Then Return response

        Dim purchaseOrderKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0)

        ' Access is denied only when the user holds neither right. Either one is enough.
        If Not checkAccess("tPurchaseOrder", purchaseOrderKey, "media_editbc") And Not checkAccess("tPurchaseOrder", purchaseOrderKey, "media_viewbo") Then
            Return setResponseAccessDenied()
        End If

        Dim activity As New WJAPP.Modules.CM.Activity
        dt = activity.getConversationsForEntity("tMediaBO", purchaseOrderKey)

        Dim dv As New DataView(dt)
        dv.RowFilter = "ParentActivityKey = 0 and ActivityEntity <> 'ToDo'"

        data.Add("conversationCount", dv.Count)

        Return setResponse()
    End Function
    Public Function checkDuplicatePONumber(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response

        Dim purchaseOrderKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0)
        Dim purchaseOrderNumber As String = u.OverrideBlank(parms("PurchaseOrderNumber"), "")
        Dim poKind As Integer = u.OverrideBlank(parms("POKind"), 0)

        With d
            .RemoveParameters()
            .AddParameter("@CompanyKey", companyKey)
            .AddParameter("@POKind", poKind)
            .AddParameter("@PurchaseOrderNumber", purchaseOrderNumber)
            .AddParameter("@PurchaseOrderKey", purchaseOrderKey)

            ' The order's own key is excluded, so re-saving an order with its unchanged number is
            ' not flagged. A new order, with key 0, is compared against every order of the same
            ' company and kind.
            Dim sql As String =
                "SELECT 1 AS Found " &
                "FROM tPurchaseOrder (NOLOCK) " &
                "WHERE CompanyKey = @CompanyKey AND POKind = @POKind " &
                "AND PurchaseOrderNumber = @PurchaseOrderNumber AND PurchaseOrderKey <> @PurchaseOrderKey"
            .ExecuteDataRow(CommandType.Text, sql)

            ' Any matching row makes this 1.
            data("isDuplicate") = If(.Populated, 1, 0)

            Return setResponse()
        End With

    End Function

End Class
End Namespace
