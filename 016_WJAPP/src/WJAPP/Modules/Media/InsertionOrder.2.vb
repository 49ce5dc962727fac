' Three remote request handlers for purchase orders follow the same order of calls: initRequest,
' read keys from parms, query through the shared data helper d, fill the shared data object, then
' return setResponse. getHeaderData returns one purchase order row and its custom fields.
' getConversationCount counts the order's top-level conversations. checkDuplicatePONumber reports
' whether an order number is already in use.
Imports System.Data.SqlClient
Imports System.Math
Imports GALTEVIO.Framework

Imports System.Web
Imports GALTEVIO.Framework.Data

Imports WJAPP.Modules.CM.Email

Imports WJAPP.Modules.Admin.Calendar
Imports WJAPP.Modules.CM

Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules.Admin
Imports WJAPP.Modules.Finance
Imports WJAPP.Modules.Journal
Imports GALTEVIO.Framework.Filing.FileUtils
Imports GALTEVIO.Framework.Module.CUSTOM

Imports System.Data
Imports Aspose
Namespace WJAPP.Modules.Media
    Partial Public Class InsertionOrder
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements IValidation

        Public Function getHeaderData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            'Load the Insertion Order
            Dim lKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0)

            'Check access rights
            If Not MyBase.checkAccess("tPurchaseOrder", lKey) Then Return MyBase.setResponseAccessDenied()
            ' Clearing parameters first keeps values left on d by an earlier query out of this
            ' stored procedure call.
            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderKey", lKey)
            Dim ds As DataSet = d.ExecuteDataset("sptPurchaseOrderGet")
            If d.Populated Then
                dt = ds.Tables(0)

                ' Only the first row of the first table is sent back, under the key purchaseOrder.
                Dim row As DataRow = ds.Tables(0).Rows(0)
                Dim itemData As New ASObject
                itemData = u.getASObjectFromDataRow(row)
                data.Add("purchaseOrder", itemData)

                'Retrieve Custom Fields
                Dim cfm As CFManager = New CFManager
                ' Custom fields load only when the row has a positive CustomFieldKey; a null key
                ' counts as 0 and is skipped.
                If u.OverrideNull(data("purchaseOrder")("CustomFieldKey"), 0) > 0 Then
                    data("purchaseOrder")("CF") = cfm.loadCF(0, CType(data("purchaseOrder")("CustomFieldKey"), Long), False, CInt(userKey))
                End If

            End If
            Return setResponse()
        End Function


        Public Function getConversationCount(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim lKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0)

            ' Access is refused only when the user has neither the edit right nor the view right,
            ' so either one is enough.
            If Not MyBase.checkAccess("tPurchaseOrder", lKey, "media_editio") And Not MyBase.checkAccess("tPurchaseOrder", lKey, "media_viewio") Then Return MyBase.setResponseAccessDenied()
            Dim cmActivity As CM.Activity = New CM.Activity
            dt = cmActivity.getConversationsForEntity("tMediaIO", lKey)
            Dim dv As DataView = New DataView(dt)
            dv.RowFilter = "ParentActivityKey = 0 and ActivityEntity <> 'ToDo'"
            data.Add("conversationCount", dv.Count)
            Return setResponse()
        End Function

        Public Function checkDuplicatePONumber(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' This holds the order's own key, which the query excludes so that an order being
            ' edited never matches itself; a blank key becomes 0.
            Dim lPONumber As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0)
            Dim sPurchaseOrderNumber As String = u.OverrideBlank(parms("PurchaseOrderNumber"), "")
            Dim iPOKind As Integer = CInt(u.OverrideBlank(parms("POKind"), 0))

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@POKind", CLng(iPOKind))
            d.AddParameter("@PurchaseOrderNumber", CObj(sPurchaseOrderNumber))
            d.AddParameter("@PurchaseOrderKey", lPONumber)

            d.ExecuteDataRow(CommandType.Text, "SELECT 1 AS Found FROM tPurchaseOrder (NOLOCK) WHERE CompanyKey = @CompanyKey AND POKind = @POKind AND PurchaseOrderNumber = @PurchaseOrderNumber AND PurchaseOrderKey <> @PurchaseOrderKey")

            ' Any returned row means another order in the same company and kind already uses this
            ' number. For example, number 1001 saved on key 7 and checked from key 9 gives 1.
            data("isDuplicate") = If(d.Populated, 1, 0)

            Return setResponse()
        End Function

    End Class
End Namespace
