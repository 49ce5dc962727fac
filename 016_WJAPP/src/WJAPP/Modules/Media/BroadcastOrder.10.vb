' Remote handlers for broadcast orders that the client calls with an ASObject and that reply with
' an ASObject. Every method first calls initRequest and, when it fails, returns response as it
' stands; otherwise it reads inputs from parms or parms("header"), runs stored procedures or text
' queries through the shared dba accessor, fills data or adds named tables, and returns
' setResponse. The dba accessor is reused from call to call, so RemoveParameters is called before
' each command to drop the previous command's parameters. Both prebill paths turn a negative
' procedure return value into an error code, or else take the value as the new invoice key. They
' then log the event, call POUpdatedRTN and, when the AvalaraEnabled preference is set, run
' calculateTaxesAvalara on that invoice.
Imports GALTEVIO.BusinessFramework
Imports GALTEVIO.DbAccess
Imports System.Data.SqlClient
Imports System.Data.SqlDbType
Imports WJAPP.Modules.Billing.Objects
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Modules.Media.Objects

Namespace WJAPP.Modules.Media
Partial Public Class BroadcastOrder
   Inherits RemoteObjectHandler
   Implements IValidation

#Region "Calculations"


   ''' <summary>
   ''' Prebills one order line into a client invoice, then reads the line back so the response
   ''' carries its invoice key, invoice line key, invoice number and billed amount.
   ''' </summary>
   Public Function prebillLine(ByVal request As ASObject) As ASObject

      If initRequest(request) Then

         Dim invoiceNumber As String = ""
         Dim purchaseOrderNumber As String = ""
         Dim invoiceKey As Long
         Dim invoiceLineKey As Long
         Dim lineNumber As Long
         Dim purchaseOrderKey As Long
         Dim amountBilled As Double
         Dim poKind As Integer
         ' A blank AvalaraEnabled preference becomes 0, so tax calculation only runs when the
         ' company has set it.
         Dim avalaraEnabled As Long = OverrideBlank(clsFramework.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

         ' The user needs the billingeditinvoice right, Status must be 4 and a positive detail key
         ' must be given; failing any of these gives "Unable to prebill this line". VB's And does
         ' not short-circuit, so all three parts are evaluated.
         If hasRight("billingeditinvoice") And OverrideBlank(parms("Status"), 0) = 4 And OverrideBlank(parms("PurchaseOrderDetailKey"), 0) > 0 Then

            dba.RemoveParameters()
            dba.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, parms("PurchaseOrderDetailKey"), 0, 0)
            dba.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)

            dba.ExecNonQuery("sptPurchaseOrderDetailPrebill")

            ' A negative return value is an error code mapped to a message code, for example -7
            ' becomes "-353". Values without a case, such as -5, are reported with the raw number
            ' appended.
            If dba.ReturnValue < 0 Then
               Select Case dba.ReturnValue
                  Case -1
                     appendError("-331")
                  Case -2
                     appendError("-332")
                  Case -3
                     appendError("-333")
                  Case -4
                     appendError("-334")
                  Case -7
                     appendError("-353")
                  Case Else
                     appendError("The system was not able to create the invoice. " & dba.ReturnValue)
               End Select
            Else

               ' A non-negative return value is the key of the invoice that was created.
               invoiceKey = dba.ReturnValue

               dba.RemoveParameters()

               ' The left joins let the row come back even when the line has no invoice line yet;
               ' InvoiceNumber is then null and becomes "".
               Dim q As String = "select po.POKind "
               q &= " , po.PurchaseOrderKey "
               q &= " , po.PurchaseOrderNumber "
               q &= " , pod.LineNumber "
               q &= " , pod.AmountBilled "
               q &= " , pod.InvoiceLineKey "
               q &= " , i.InvoiceNumber "
               q &= " from tPurchaseOrder po (nolock) "
               q &= " inner join tPurchaseOrderDetail pod (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey "
               q &= " left outer join tInvoiceLine il (nolock) on pod.InvoiceLineKey = il.InvoiceLineKey "
               q &= " left outer join tInvoice i (nolock) on il.InvoiceKey = i.InvoiceKey "
               q &= " where pod.PurchaseOrderDetailKey = " & OverrideBlank(parms("PurchaseOrderDetailKey"), 0)

               Dim dr As DataRow = dba.ExecuteDataRow(CommandType.Text, q)
               ' When no row is found, every field keeps its default (0 or ""), and the log entry
               ' below is still written with those values.
               If dba.Populated Then
                  poKind = CInt(OverrideNull(dr("POKind"), 0))
                  lineNumber = OverrideNull(dr("LineNumber"), 0)
                  invoiceLineKey = OverrideNull(dr("InvoiceLineKey"), 0)
                  purchaseOrderKey = OverrideNull(dr("PurchaseOrderKey"), 0)
                  purchaseOrderNumber = OverrideNull(dr("PurchaseOrderNumber"), "")
                  invoiceNumber = OverrideNull(dr("InvoiceNumber"), "")
                  amountBilled = OverrideNull(dr("AmountBilled"), 0.0, 2)
               End If

               LogEvent(companyKey, userKey, "Broadcast Order", purchaseOrderKey, "Prebilled Line", 0, "Broadcast Order " & purchaseOrderNumber & " line " & lineNumber & " was prebilled", purchaseOrderNumber)

               POUpdatedRTN(purchaseOrderKey)

               ' The Long preference is used as a Boolean, so any nonzero value turns on tax
               ' calculation.
               If avalaraEnabled Then
                  ' The incoming request is wrapped in a new RemoteObjectRequest carrying the new
                  ' invoice key and the newTransaction and deleteInvoice flags for the tax call.
                  Dim rr As New RemoteObjectRequest(request)
                  Dim co As New Billing.ClientInvoice
                  rr.addParam("invoiceKey", invoiceKey)
                  rr.addParam("newTransaction", True)
                  rr.addParam("deleteInvoice", True)
                  co.calculateTaxesAvalara(rr)
               End If
            End If
         Else
            appendError("Unable to prebill this line")
         End If

         ' These fields are set on the error paths as well, so a failed prebill returns zeros and
         ' empty strings next to the appended error.
         data("InvoiceKey") = invoiceKey
         data("InvoiceLineKey") = invoiceLineKey
         data("InvoiceNumber") = invoiceNumber
         data("AmountBilled") = amountBilled
         data("PurchaseOrderDetailKey") = OverrideBlank(parms("PurchaseOrderDetailKey"), 0)

         Return setResponse()

      End If

      Return response

   End Function

   ''' <summary>
   ''' Duplicates one order line with a stored procedure, then loads the new line with its custom
   ''' fields so the client can add it without reloading the order.
   ''' </summary>
   Public Function copyLine(ByVal request As ASObject) As ASObject

      If initRequest(request) Then

         Dim newPurchaseDetailKey As Long = 0

         dba.RemoveParameters()
         dba.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, parms("PurchaseOrderDetailKey"), 0, 0)
         dba.AddIdentity("@oIdentity")
         dba.ExecNonQuery("sptPurchaseOrderDetailCopyLine")
         ' The new detail key is read from the @oIdentity output that the copy procedure fills in.
         newPurchaseDetailKey = dba.GetIdentity("@oIdentity")

         dba.RemoveParameters()
         dba.AddParameter("@PurchaseOrderDetailKey", newPurchaseDetailKey, 0, 0)

         Dim drPurchaseDetail As DataRow = dba.ExecuteDataRow("sptPurchaseOrderDetailGetPlat")

         Dim cf As New CFManager
         Dim purchaseDetail As New ASObject

         purchaseDetail = getASObjectFromDataRow(drPurchaseDetail)
         ' Custom fields load from the copied row's CustomFieldKey; a null key is passed as 0.
         purchaseDetail("CF") = cf.loadCF(0, OverrideNull(purchaseDetail("CustomFieldKey"), 0), False, CInt(userKey))

         data("purchaseDetail") = purchaseDetail

         Return setResponse()

      End If

      Return response

   End Function

   ''' <summary>
   ''' Lists the vendor invoice (voucher) lines charged against one order line, returned as the
   ''' "linevendorinvoices" table.
   ''' </summary>
   Public Function getLineVendorInvoices(ByVal request As ASObject) As ASObject

      If initRequest(request) Then

         Dim purchaseOrderDetailKey As Long = OverrideBlank(parms("PurchaseOrderDetailKey"), 0)

         Dim q As String = "select v.VoucherKey, vd.VoucherDetailKey, v.InvoiceNumber, v.InvoiceDate, vd.TotalCost, vd.AmountBilled " & vbCrLf
         ' GrossAmount falls back to BillableCost when the voucher line has no gross amount of its
         ' own.
         q &= " , vd.Quantity, isnull(vd.GrossAmount, vd.BillableCost) as GrossAmount, vd.BillableCost " & vbCrLf
         q &= ", v.CreditCard " & vbCrLf
         q &= " from tVoucherDetail vd (nolock) " & vbCrLf
         q &= " inner join tVoucher v (nolock) on vd.VoucherKey = v.VoucherKey " & vbCrLf
         q &= " where vd.PurchaseOrderDetailKey = " & purchaseOrderDetailKey

         dba.RemoveParameters()
         dt = dba.ExecuteDataTable(CommandType.Text, q)

         addTable(dt, "linevendorinvoices")

         Return setResponse()

      End If

      Return response

   End Function

   ''' <summary>
   ''' Lists the vendor invoices for a whole order. A blank CreditCard value is sent as 0.
   ''' </summary>
   Public Function getOrderVendorInvoices(ByVal request As ASObject) As ASObject

      If initRequest(request) Then

         dba.RemoveParameters()
         dba.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, OverrideBlank(parms("PurchaseOrderKey"), 0), 0, 0)
         dba.AddParameter("@CreditCard", SqlDbType.Int, 16, OverrideBlank(parms("CreditCard"), 0), 0, 0)

         dt = dba.ExecuteDataTable(CommandType.StoredProcedure, "sptPurchaseOrderGetVoucherList")

         addTable(dt, "ordervendorinvoices")

         Return setResponse()

      End If

      Return response

   End Function

   ''' <summary>
   ''' Lists the client invoices for a whole order. BilledOnVendorInvoices is always sent as 1, and
   ''' the order kind is passed through with a default of 0.
   ''' </summary>
   Public Function getOrderClientInvoices(ByVal request As ASObject) As ASObject

      If initRequest(request) Then

         dba.RemoveParameters()
         dba.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, OverrideBlank(parms("PurchaseOrderKey"), 0), 0, 0)
         dba.AddParameter("@POKind", SqlDbType.Int, 16, OverrideBlank(parms("POKind"), 0), 0, 0)
         dba.AddParameter("@BilledOnVendorInvoices", SqlDbType.Int, 16, 1, 0, 0)

         dt = dba.ExecuteDataTable(CommandType.StoredProcedure, "sptPurchaseOrderGetInvoiceList")

         addTable(dt, "orderclientinvoices")

         Return setResponse()

      End If

      Return response

   End Function

   ''' <summary>
   ''' Closes an order, possibly creating a voucher, and returns that voucher's key. The order key
   ''' and number come from the header object, not from the top-level parms.
   ''' </summary>
   Public Function close(ByVal request As ASObject) As ASObject

      If initRequest(request) Then

         Dim purchaseOrderKey As Long = OverrideBlank(parms("header")("PurchaseOrderKey"), 0)

         ' The access check comes before any database work, so a denied user changes nothing.
         If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()

         ' A blank MarkBilled value defaults to 1.
         Dim markBilled As Integer = OverrideBlank(parms("MarkBilled"), 1)

         dba.RemoveParameters()
         dba.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
         dba.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
         dba.AddParameter("@MarkBilled", SqlDbType.Int, 16, markBilled, 0, 0)
         dba.AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
         dba.ExecNonQuery("sptPurchaseOrderClose")

         ' A null @VoucherKey output becomes 0 in the response.
         data("VoucherKey") = OverrideNull(dba.GetParameterValue("@VoucherKey"), 0)

         Dim purchaseOrderNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"), "")

         LogEvent(companyKey, userKey, "Broadcast Order", purchaseOrderKey, "Closed", 0, "Broadcast Order " & purchaseOrderNumber & " was closed", purchaseOrderNumber)

         POUpdatedRTN(purchaseOrderKey)

         Return setResponse()

      End If

      Return response

   End Function

   Public Function reopen(ByVal request As ASObject) As ASObject

      If initRequest(request) Then

         Dim purchaseOrderKey As Long = OverrideBlank(parms("header")("PurchaseOrderKey"), 0)

         If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()

         dba.RemoveParameters()
         dba.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, OverrideBlank(parms("header")("PurchaseOrderKey"), 0), 0, 0)
         dba.AddParameter("@Closed", 0L, 0, 0)
         dba.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
         dba.ExecNonQuery("sptPurchaseOrderChangeClose")

         Dim purchaseOrderNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"), "")
         LogEvent(companyKey, userKey, "Broadcast Order", purchaseOrderKey, "Reopened", 0, "Broadcast Order " & purchaseOrderNumber & " was reopened", purchaseOrderNumber)

         POUpdatedRTN(purchaseOrderKey)

         Return setResponse()

      End If

      Return response

   End Function

   ''' <summary>
   ''' Prebills a whole order into one client invoice, but only when the order is linked to a
   ''' project or to an estimate, as the company's link preferences require.
   ''' </summary>
   Public Function prebill(ByVal request As ASObject) As ASObject

      If initRequest(request) Then

         Dim drc As DataRow = clsFramework.GetPreferenceRow(companyKey)
         ' Null IOClientLink or BCClientLink preferences default to 1, which means a project link
         ' is needed.
         Dim ioClientLink As Long = OverrideNull(drc("IOClientLink"), 1)
         Dim bcClientLink As Long = OverrideNull(drc("BCClientLink"), 1)

         Dim ready As Boolean = False
         Dim purchaseOrderKey As Long = OverrideBlank(parms("header")("PurchaseOrderKey"), 0)
         Dim purchaseOrderNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"), "")
         Dim POKind As Integer = OverrideBlank(parms("header")("POKind"), 0)
         Dim projectNumber As String = OverrideBlank(parms("header")("ProjectNumber"), "")
         Dim estimateID As String = OverrideBlank(parms("header")("EstimateID"), "")
         Dim avalaraEnabled As Long = OverrideBlank(clsFramework.GetPreference(companyKey, "AvalaraEnabled"), 0, "")

         ' Kind 0 only needs a project number. Kinds 1 and 2 need a project number when their link
         ' preference is 1, or an estimate ID when it is 2. For example, POKind 1 with
         ' IOClientLink 2 and EstimateID "E1" is ready even with no project number. Any other kind
         ' is never ready.
         If (POKind = 0) And projectNumber.Length > 0 Then ready = True
         If (POKind = 1) And projectNumber.Length > 0 And ioClientLink = 1 Then ready = True
         If (POKind = 1) And estimateID.Length > 0 And ioClientLink = 2 Then ready = True
         If (POKind = 2) And projectNumber.Length > 0 And bcClientLink = 1 Then ready = True
         If (POKind = 2) And estimateID.Length > 0 And bcClientLink = 2 Then ready = True

         Dim invoiceKey As Long

         ' Status must be 4, the order must not be Billed or have BillingDetail, and it must be
         ' ready. Otherwise error "-349" is raised.
         If hasRight("billingeditinvoice") And OverrideBlank(parms("header")("Status"), 0) = 4 And OverrideBlank(parms("header")("Billed"), 0) = 0 And OverrideBlank(parms("header")("BillingDetail"), 0) = 0 And ready Then
            dba.RemoveParameters()
            dba.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, OverrideBlank(parms("header")("PurchaseOrderKey"), 0), 0, 0)
            dba.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)

            dba.ExecNonQuery("sptPurchaseOrderPrebill")

            ' This mapping differs from the line-level one: here -7 gives "-347" and -10 gives
            ' "-353".
            If dba.ReturnValue < 0 Then
               Select Case dba.ReturnValue
                  Case -1
                     appendError("-341")
                  Case -2
                     appendError("-342")
                  Case -3
                     appendError("-343")
                  Case -4
                     appendError("-344")
                  Case -7
                     appendError("-347")
                  Case -8
                     appendError("-348")
                  Case -10
                     appendError("-353")
                  Case Else
                     appendError("The system was not able to create the invoice. " & dba.ReturnValue)
               End Select
            Else

               invoiceKey = dba.ReturnValue

               LogEvent(companyKey, userKey, "Broadcast Order", purchaseOrderKey, "Prebilled", 0, "Broadcast Order " & purchaseOrderNumber & " was prebilled", purchaseOrderNumber)

               POUpdatedRTN(purchaseOrderKey)

               If avalaraEnabled Then
                  Dim rr As New RemoteObjectRequest(request)
                  Dim co As New Billing.ClientInvoice
                  rr.addParam("invoiceKey", invoiceKey)
                  rr.addParam("newTransaction", True)
                  rr.addParam("deleteInvoice", True)
                  co.calculateTaxesAvalara(rr)
               End If
            End If
         Else
            appendError("-349")
         End If

         ' InvoiceKey stays 0 when prebilling was refused or failed.
         data("InvoiceKey") = invoiceKey

         Return setResponse()

      End If

      Return response

   End Function

   ''' <summary>
   ''' Copies an order. The header may carry replacement project, task, class, vendor, media and
   ''' media estimate keys for the copy, and the response returns the new order's key.
   ''' </summary>
   Public Function copyOrder(ByVal request As ASObject) As ASObject

      If initRequest(request) Then

         Dim copyProjectKey As Long = OverrideBlank(parms("header")("CopyProjectKey"), 0)
         Dim copyTaskKey As Long = OverrideBlank(parms("header")("CopyTaskKey"), 0)
         Dim copyClassKey As Long = OverrideBlank(parms("header")("CopyClassKey"), 0)
         Dim copyVendorKey As Long = OverrideBlank(parms("header")("CopyVendorKey"), 0)
         Dim copyCompanyMediaKey As Long = OverrideBlank(parms("header")("CopyCompanyMediaKey"), 0)
         Dim copyMediaEstimateKey As Long = OverrideBlank(parms("header")("CopyMediaEstimateKey"), 0)
         ' This is the source order's number; it is used only in the log message.
         Dim copyPurchaseOrderNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"))

         dba.RemoveParameters()
         dba.AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, OverrideBlank(parms("header")("PurchaseOrderKey"), 0), 0, 0)
         dba.AddParameter("@CreatedByKey", SqlDbType.Int, 16, userKey, 0, 0)
         dba.AddParameter("@CopyProjectKey", SqlDbType.Int, 16, DBValue(copyProjectKey, 0), 0, 0)
         dba.AddParameter("@CopyTaskKey", SqlDbType.Int, 16, DBValue(copyTaskKey, 0), 0, 0)
         dba.AddParameter("@CopyClassKey", SqlDbType.Int, 16, DBValue(copyClassKey, 0), 0, 0)
         dba.AddParameter("@CopyMediaEstimateKey", SqlDbType.Int, 16, DBValue(copyMediaEstimateKey, 0), 0, 0)
         dba.AddParameter("@CopyVendorKey", SqlDbType.Int, 16, DBValue(copyVendorKey, 0), 0, 0)
         dba.AddParameter("@CopyCompanyMediaKey", SqlDbType.Int, 16, DBValue(copyCompanyMediaKey, 0), 0, 0)

         dba.AddIdentity("@oIdentity")

         dba.ExecNonQuery("sptPurchaseOrderCopy")

         ' Procedure return codes are checked only when the accessor itself recorded no error.
         ' When it did, nothing is appended here and setResponse is returned.
         If dba.ErrorCount = 0 Then
            If dba.ReturnValue < 0 Then
               Select Case dba.ReturnValue
                  Case -2
                     appendError("-352")
                  Case -1
                     appendError("-351")
                  Case Else
                     appendError("There was a problem copying the purchase order (" & dba.ReturnValue & ")")
               End Select
            Else

               data("NewPurchaseOrderKey") = dba.GetIdentity("@oIdentity")

               ' The new order is loaded by its identity key to get its generated number for the
               ' log entry and its key for POUpdatedRTN.
               Dim drPurchaseOrder As DataRow = clsFramework.GetOrderRow(dba.GetIdentity("@oIdentity"))
               LogEvent(companyKey, userKey, "Broadcast Order", OverrideBlank(drPurchaseOrder("PurchaseOrderKey"), 0), "Inserted", OverrideBlank(copyProjectKey, 0, ""), "Broadcast Order " & OverrideBlank(drPurchaseOrder("PurchaseOrderNumber")) & " copied from " & copyPurchaseOrderNumber, OverrideBlank(drPurchaseOrder("PurchaseOrderNumber")), OverrideBlank(parms("VendorID"), ""))
               POUpdatedRTN(OverrideBlank(drPurchaseOrder("PurchaseOrderKey"), 0, ""))

            End If
         End If

         Return setResponse()

      End If

      Return response

   End Function

   ''' <summary>
   ''' Returns the basic project row and, when the project has one, its media estimate with the
   ''' highest key.
   ''' </summary>
   Public Function getProject(ByVal request As ASObject) As ASObject

      If initRequest(request) Then

         Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0)

         dba.RemoveParameters()
         dba.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
         dt = dba.ExecuteDataTable("sptProjectGetBasic")

         addTable(dt, "project")

         ' isnull(max(...),0) makes the query return 0 when the project has no media estimates. In
         ' that case no "mediaEstimate" table is added.
         Dim q As String = "select isnull(max(MediaEstimateKey),0) as MediaEstimateKey from tMediaEstimate (nolock) where ProjectKey = " & projectKey
         Dim mediaEstimateKey As Long
         ' A project key of 0 or less skips the estimate lookup. The "project" table is still
         ' added from the earlier call.
         If projectKey > 0 Then
            dba.RemoveParameters()
            mediaEstimateKey = dba.ExecScalar(CommandType.Text, q)
            If mediaEstimateKey > 0 Then
               dba.RemoveParameters()
               q = "select MediaEstimateKey, EstimateID, EstimateName from tMediaEstimate (nolock) where MediaEstimateKey = " & mediaEstimateKey
               dt = dba.ExecuteDataTable(CommandType.Text, q)
               addTable(dt, "mediaEstimate")
            End If
         End If

         Return setResponse()

      End If

      Return response

   End Function

#End Region

End Class
End Namespace
