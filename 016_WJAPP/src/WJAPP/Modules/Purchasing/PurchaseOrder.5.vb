' Serves three purchase order requests: deleting an order, returning its detail lines with custom
' fields and line taxes, and listing a project's approved estimated expenses. Each public method
' calls initRequest first and returns the prepared response when that fails, and deletion and
' detail retrieval then call checkAccess before reading data. Every stored procedure call clears
' the shared parameter list on d first, so no parameters from an earlier call are carried over.
' Deletion removes attachments, reads the order header for the log entry, runs the delete
' procedure, and logs and calls POUpdatedRTN only when that procedure returns a value that is not
' negative.
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Functions


Namespace WJAPP.Modules.Purchasing

    Partial Public Class PurchaseOrder
        Inherits RemoteObjectHandler
        Implements IValidation

#Region " Methods "
        Public Function deleteData(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then
                Return response
            Else
                'check access
                If Not checkAccess("tPurchaseOrder", u.OverrideBlank(parms("PurchaseOrderKey"), 0), "purch_deletepo") Then
                    Return setResponseAccessDenied()
                Else
                    'delete attachments
                    deleteAttachments(u.OverrideBlank(parms("PurchaseOrderKey"), 0))

                    'delete the data
                    Dim sAction As String = ""
                    ' These defaults stay in place when no header row is found, so the log message
                    ' falls back to the short form and the project number is 0.
                    Dim sPurchaseOrderNumber As String = ""
                    Dim sVendorID As String = ""
                    Dim sMsg As String = ""
                    Dim lPDNumber As Long = 0
                    d.removeParameters()
                    d.addParameter("@PurchaseOrderKey", u.OverrideBlank(parms("PurchaseOrderKey"), 0))
                    ' The header is read before the delete so that its number, vendor and project
                    ' are still available for the log entry afterwards.
                    dt = d.executeDataTable("sptPurchaseOrderGet")
                    If d.Populated = True Then
                        ' POKind is converted to an integer and passed to getOrderType, and the
                        ' result serves as both the event action and the message prefix.
                        sAction = getOrderType(CInt(u.OverrideBlank(dt.Rows(0)("POKind"), "")))
                        sPurchaseOrderNumber = u.OverrideBlank(dt.Rows(0)("PurchaseOrderNumber"), "")
                        sVendorID = u.OverrideBlank(dt.Rows(0)("VendorID"), "")
                        lPDNumber = u.OverrideBlank(dt.Rows(0)("ProjectKey"), 0)
                    End If

                    d.removeParameters()
                    d.addParameter("@PurchaseOrderKey", u.OverrideBlank(parms("PurchaseOrderKey"), 0))
                    d.execNonQuery("sptPurchaseOrderDelete")
                    ' A negative return value means the procedure refused the delete: -1 for lines
                    ' applied to vendor invoices and -2 for prebilled lines. Any other negative
                    ' value appends no error.
                    If d.ReturnValue < 0 Then
                        Select Case d.ReturnValue
                            Case -1
                                appendError("This Purchase Order cannot be deleted because lines have been applied To vendor invoices", "row")
                            Case -2
                                appendError("This Purchase Order cannot be deleted because lines have been prebilled", "row")
                        End Select
                    Else
                        'log event
                        sMsg = sAction & " was deleted"
                        ' With order number PO100, the message becomes the action label followed
                        ' by " PO100 was deleted".
                        If sPurchaseOrderNumber <> "" Then sMsg = sAction & " " & sPurchaseOrderNumber & " was deleted"
                        f.LogEvent(companyKey, userKey, sAction, u.OverrideBlank(parms("PurchaseOrderKey"), 0), "Deleted", lPDNumber, sMsg, sPurchaseOrderNumber, sVendorID, 0)
                        POUpdatedRTN(u.OverrideBlank(parms("PurchaseOrderKey"), 0), True)
                    End If
                    ' The same call ends both outcomes, so a refused delete is reported only
                    ' through the error appended above.
                    Return setResponse()
                End If
            End If
        End Function

        ''' <summary>
        ''' Lists the attachments stored against tPurchaseOrder for this key and deletes each one
        ''' through Functions. When the list is not populated, nothing is deleted.
        ''' </summary>
        Private Sub deleteAttachments(ByVal key As Long)
            Dim oFunctions As New Functions
            d.removeParameters()
            d.addParameter("@AssociatedEntity", "tPurchaseOrder")
            d.addParameter("@EntityKey", key)
            Dim dv As DataView = d.executeDataView("sptAttachmentGetEntityList")
            If d.Populated Then
                For Each row As Object In dv
                    ' A null AttachmentKey is passed as 0.
                    oFunctions.DeleteAttachment(u.OverrideNull(row("AttachmentKey"), 0), companyKey, userKey)
                Next
            End If
        End Sub

        Public Function getDetailData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            Else
                Dim key As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0)
                ' An empty permission name is passed, unlike the named delete permission in
                ' deleteData.
                If Not checkAccess("tPurchaseOrder", key, "") Then
                    Return setResponseAccessDenied()
                Else
                    d.removeParameters()
                    d.addParameter("@PurchaseOrderKey", key)
                    Dim dt As DataTable = d.executeDataTable("sptPurchaseOrderDetailGetList")

                    Dim lines As New ArrayList
                    ' A single CFManager is reused to load custom fields for every line.
                    Dim cfMgr As New CFManager
                    For Each row As DataRow In dt.Rows
                        Dim line As New ASObject
                        line = u.getASObjectFromDataRow(row)
                        ' Each line receives its custom field data from its own CustomFieldKey,
                        ' with 0 used when that key is null.
                        line("CF") = cfMgr.loadCF(0, u.OverrideNull(row("CustomFieldKey"), 0), False, userKey)
                        lines.Add(line)
                    Next
                    data("lines") = lines.ToArray

                    'get tax data
                    d.removeParameters()
                    d.addParameter("@PurchaseOrderKey", key)
                    ' Line taxes come back as a separate "linetaxes" table beside the "lines"
                    ' array rather than inside each line.
                    Dim dt2 As DataTable = d.executeDataTable("sptPurchaseOrderDetailTaxGetPOList")
                    addTable(dt2, "linetaxes")
                    Return setResponse()
                End If
            End If
        End Function

        Public Function getEstimatedExpenses(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            Else
                ' A missing project key becomes 0, and this method makes no checkAccess call
                ' before running the query.
                Dim projKey As Long = u.OverrideNull(parms("ProjectKey"), 0)

                d.removeParameters()
                d.addParameter("@projectKey", projKey)
                d.addParameter("@companyKey", companyKey)
                Dim dt As DataTable = d.executeDataTable("sptPurchaseOrderDetailGetApprovedEstList")
                addTable(dt, "estimatedExpenses")
                Return setResponse()
            End If
        End Function

#End Region

    End Class

End Namespace
