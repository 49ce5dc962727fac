' Serves remote requests for insertion orders: closing, reopening, prebilling and copying an
' order, loading related project, media estimate and company media data, listing approvers, and
' setting the approver. Each method that takes an ASObject request first calls initRequest and
' returns the prepared response if that fails, then reads its inputs from parms, mostly from
' parms("header"). All database work goes through the shared dba object, whose parameter list is
' cleared with RemoveParameters before each call. Results are placed in data or in named tables
' via addTable. close, reopen, prebill and copyOrder also write a LogEvent entry and then call
' POUpdatedRTN with the affected order key.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Namespace WJAPP.Modules.Media
Partial Public Class InsertionOrder
    Inherits RemoteObjectHandler
    Implements IValidation
    ''' <summary>
    ''' Closes the order through sptPurchaseOrderClose and returns the voucher key the procedure
    ''' produces, then logs the change and calls POUpdatedRTN for the same key.
    ''' </summary>
    Public Function close(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' A blank key becomes 0, and checkAccess then decides on that value, so a missing key is
        ' not rejected before the access check.
        Dim purchaseOrderKey As Long = OverrideBlank(parms("header")("PurchaseOrderKey"), 0)

        If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()

        ' MarkBilled is read from the top level of parms, not from the header; a blank value sends
        ' 1 to the procedure.
        Dim MarkBilled As Integer = OverrideBlank(parms("MarkBilled"), 1)

        With dba
            ' Clears parameters left on the shared dba by an earlier call, so only the four below
            ' reach the procedure.
            .RemoveParameters()
            .AddParameter("@PurchaseOrderKey", purchaseOrderKey)
            .AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            .AddParameter("@MarkBilled", SqlDbType.Int, 16, MarkBilled)
            ' Output parameter filled by the procedure; its value is readable only after
            ' ExecNonQuery returns.
            .AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
            .ExecNonQuery("sptPurchaseOrderClose")

            ' A null output becomes 0, so the client receives 0 whenever no voucher key was
            ' returned.
            data("VoucherKey") = OverrideNull(.GetParameterValue("@VoucherKey"), 0)
        End With

        ' The order number comes from the request header, not the database, so the log text shows
        ' whatever the client sent.
        Dim PurchaseOrderNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"))
        Dim POKind As Integer = OverrideBlank(parms("header")("POKind"), 0)
        LogEvent(companyKey, userKey, "Insertion Order", purchaseOrderKey, "Closed", 0, "Insertion Order " & PurchaseOrderNumber & " was closed", PurchaseOrderNumber)

        POUpdatedRTN(purchaseOrderKey)

        Return setResponse()
    End Function
    Public Function reopen(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim purchaseOrderKey As Long = OverrideBlank(parms("header")("PurchaseOrderKey"), 0)

        If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()

        Dim PurchaseOrderNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"))
        Dim POKind As Integer = OverrideBlank(parms("header")("POKind"), 0)

        With dba
            .RemoveParameters()
            .AddParameter("@PurchaseOrderKey", purchaseOrderKey)
            .AddParameter("@Closed", 0)
            .AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
            .ExecNonQuery("sptPurchaseOrderChangeClose")
        End With

        LogEvent(companyKey, userKey, "Insertion Order", purchaseOrderKey, "Reopened", 0, "Insertion Order " & PurchaseOrderNumber & " was reopened", PurchaseOrderNumber)

        POUpdatedRTN(purchaseOrderKey)

        Return setResponse()
    End Function
    ''' <summary>
    ''' Prebills an order only when the caller has the billingeditinvoice right, the header has
    ''' Status 4, Billed 0 and BillingDetail 0, and ButtonViewable is True. A non-negative procedure
    ''' return value is the new invoice key, and negative values become error codes.
    ''' data("InvoiceKey") is set in every case that gets past the access check.
    ''' </summary>
    Public Function prebill(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim purchaseOrderKey As Long = OverrideBlank(parms("header")("PurchaseOrderKey"), 0)

        If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()

        Dim prefs As DataRow = GetPreferenceRow(companyKey)
        ' If the preference row has no value, both link settings default to 1.
        Dim IOClientLink As Long = OverrideNull(prefs("IOClientLink"), 1)
        Dim BCClientLink As Long = OverrideNull(prefs("BCClientLink"), 1)
        Dim ButtonViewable As Boolean = False
        Dim PurchaseOrderNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"))
        Dim POKind As Integer = OverrideBlank(parms("header")("POKind"), 0)
        Dim ProjectNumber As String = OverrideBlank(parms("header")("ProjectNumber"))
        Dim EstimateID As String = OverrideBlank(parms("header")("EstimateID"))
        Dim invoiceKey As Long
        ' Any non-zero value enables the tax step after a successful prebill.
        Dim AvalaraEnabled As Long = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0)

        ' POKind 0 needs only a project number. POKind 1 uses IOClientLink and POKind 2 uses
        ' BCClientLink: a link of 1 needs ProjectNumber and a link of 2 needs EstimateID. For
        ' example, POKind 1 with IOClientLink 2 and EstimateID "E1" is viewable even with no
        ' project number. Any other combination leaves ButtonViewable False.
        If POKind = 0 And ProjectNumber.Length > 0 Then ButtonViewable = True
        If POKind = 1 And ProjectNumber.Length > 0 And IOClientLink = 1 Then ButtonViewable = True
        If POKind = 1 And EstimateID.Length > 0 And IOClientLink = 2 Then ButtonViewable = True
        If POKind = 2 And ProjectNumber.Length > 0 And BCClientLink = 1 Then ButtonViewable = True
        If POKind = 2 And EstimateID.Length > 0 And BCClientLink = 2 Then ButtonViewable = True

        ' If any of the five conditions fails, only the single error -349 is appended, and
        ' invoiceKey keeps its default of 0.
        If hasRight("billingeditinvoice") And OverrideBlank(parms("header")("Status"), 0) = 4 And OverrideBlank(parms("header")("Billed"), 0) = 0 And OverrideBlank(parms("header")("BillingDetail"), 0) = 0 And ButtonViewable Then

            With dba
                .RemoveParameters()
                .AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
                .AddParameter("@UserKey", SqlDbType.Int, 16, userKey)

                .ExecNonQuery("sptPurchaseOrderPrebill")

                ' ReturnValue carries both outcomes: a negative value is a failure code and
                ' anything else is the invoice key. The listed codes map to message codes; any
                ' other negative value, such as -5, produces a text message that includes the raw
                ' number.
                If .ReturnValue < 0 Then
                    Select Case .ReturnValue
                        Case -10
                            appendError("-353", "row")
                        Case -8
                            appendError("-348", "row")
                        Case -7
                            appendError("-347", "row")
                        Case -4
                            appendError("-344", "row")
                        Case -3
                            appendError("-343", "row")
                        Case -2
                            appendError("-342", "row")
                        Case -1
                            appendError("-341", "row")
                        Case Else
                            appendError("The system was not able to create the invoice. " & .ReturnValue, "row")
                    End Select
                Else
                    invoiceKey = .ReturnValue

                    LogEvent(companyKey, userKey, "Insertion Order", purchaseOrderKey, "Prebilled", 0, "Insertion Order " & PurchaseOrderNumber & " was prebilled", PurchaseOrderNumber)

                    POUpdatedRTN(purchaseOrderKey)

                    ' Builds a new request from the incoming one with invoiceKey, newTransaction
                    ' and deleteInvoice added, and hands it to
                    ' ClientInvoice.calculateTaxesAvalara. This runs after the log entry and
                    ' POUpdatedRTN have already happened.
                    If AvalaraEnabled Then
                        Dim newRequest As New GALTEVIO.Framework.RemoteObjectRequest(request)
                        Dim clientInvoice As New WJAPP.Modules.Billing.ClientInvoice

                        newRequest.addParam("invoiceKey", invoiceKey)
                        newRequest.addParam("newTransaction", True)
                        newRequest.addParam("deleteInvoice", True)

                        clientInvoice.calculateTaxesAvalara(newRequest)
                    End If
                End If
            End With
        Else
            appendError("-349")
        End If

        ' invoiceKey is a Long left unassigned on every failure path, so the client receives 0
        ' when no invoice was created.
        data("InvoiceKey") = invoiceKey

        Return setResponse()
    End Function
    Public Function copyOrder(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim copyProjectKey As Long = OverrideBlank(parms("header")("CopyProjectKey"), 0)
        Dim copyTaskKey As Long = OverrideBlank(parms("header")("CopyTaskKey"), 0)
        Dim copyClassKey As Long = OverrideBlank(parms("header")("CopyClassKey"), 0)
        Dim copyMediaEstimateKey As Long = OverrideBlank(parms("header")("CopyMediaEstimateKey"), 0)
        ' This is the source order's number, used only in the log text.
        Dim copyPurchaseOrderNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"))
        Dim copyVendorKey As Long = OverrideBlank(parms("header")("CopyVendorKey"), 0)
        Dim copyCompanyMediaKey As Long = OverrideBlank(parms("header")("CopyCompanyMediaKey"), 0)

        With dba
            .RemoveParameters()
            .AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
            .AddParameter("@CreatedByKey", SqlDbType.Int, 16, userKey)
            .AddParameter("@CopyProjectKey", SqlDbType.Int, 16, DBValue(copyProjectKey, 0))
            .AddParameter("@CopyTaskKey", SqlDbType.Int, 16, DBValue(copyTaskKey, 0))
            .AddParameter("@CopyClassKey", SqlDbType.Int, 16, DBValue(copyClassKey, 0))
            .AddParameter("@CopyMediaEstimateKey", SqlDbType.Int, 16, DBValue(copyMediaEstimateKey, 0))
            .AddParameter("@CopyVendorKey", SqlDbType.Int, 16, DBValue(copyVendorKey, 0))
            .AddParameter("@CopyCompanyMediaKey", SqlDbType.Int, 16, DBValue(copyCompanyMediaKey, 0))
            .AddIdentity("@oIdentity")

            .ExecNonQuery("sptPurchaseOrderCopy")

            ' The return value is inspected only when dba reports no errors. -1 and -2 map to
            ' message codes, and any other negative value produces text that includes the number.
            If .ErrorCount = 0 Then
                If .ReturnValue < 0 Then
                    Select Case .ReturnValue
                        Case -1
                            appendError("-351", "row")
                        Case -2
                            appendError("-352", "row")
                        Case Else
                            appendError("There was a problem copying the purchase order (" & .ReturnValue & ")", "row")
                    End Select
                Else
                    data("NewPurchaseOrderKey") = .GetIdentity("@oIdentity")

                    Dim POrow As DataRow

                    ' Re-reads the new order, so the key and number used for logging and
                    ' POUpdatedRTN come from the stored row rather than from the request.
                    POrow = GetOrderRow(.GetIdentity("@oIdentity"))

                    ' The log entry records copyProjectKey and a VendorID taken from the top level
                    ' of parms.
                    LogEvent(companyKey, userKey, "Insertion Order", OverrideBlank(POrow("PurchaseOrderKey"), 0), "Inserted", OverrideBlank(copyProjectKey, 0), "Insertion Order " & OverrideBlank(POrow("PurchaseOrderNumber")) & " copied from " & copyPurchaseOrderNumber, OverrideBlank(POrow("PurchaseOrderNumber")), OverrideBlank(parms("VendorID"), ""))

                    POUpdatedRTN(OverrideBlank(POrow("PurchaseOrderKey"), 0))
                End If
            End If
        End With

        Return setResponse()
    End Function
    ''' <summary>
    ''' Returns the project from sptProjectGetBasic as table "project". For a positive key, it also
    ''' returns the project's highest MediaEstimateKey as table "mediaEstimate". For example, with
    ''' estimates 12 and 30 the row for 30 is returned; with none, max is null, isnull turns it into
    ''' 0, and no estimate table is added.
    ''' </summary>
    Public Function getProject(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0)

        With dba
            .RemoveParameters()
            .AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            .AddParameter("@GetLockCompany", SqlDbType.Int, 0)

            ' dt here is the class-level field, which is overwritten again below when an estimate
            ' is found.
            dt = .ExecuteDataTable("sptProjectGetBasic")

            addTable(dt, "project")
        End With

        Dim mediaEstimateKey As Long
        Dim query As String

        query = "select isnull(max(MediaEstimateKey),0) as MediaEstimateKey from tMediaEstimate (nolock) where ProjectKey = " & projectKey

        ' The project table has already been added even for key 0; only the estimate lookup is
        ' skipped.
        If projectKey > 0 Then
            With dba
                .RemoveParameters()
                mediaEstimateKey = .ExecScalar(CommandType.Text, query)
                If mediaEstimateKey > 0 Then
                    With dba
                        .RemoveParameters()
                        query = "select MediaEstimateKey, EstimateID, EstimateName from tMediaEstimate (nolock) where MediaEstimateKey = " & mediaEstimateKey
                        dt = .ExecuteDataTable(CommandType.Text, query)
                    End With

                    addTable(dt, "mediaEstimate")
                End If
            End With
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists approved estimate expense lines for a project that are not yet tied to an order
    ''' detail, ordered by estimate number and then display order. The quantity, unit cost and total
    ''' come from the column set chosen by ApprovedQty. For example, ApprovedQty 3 yields Quantity3,
    ''' UnitCost3 and TotalCost3, while a value outside 1 to 6, or null, falls back to the
    ''' unnumbered columns.
    ''' </summary>
    Private Function getProjectEstimatedExpenses(ByVal projectKey As Long) As DataTable
        Dim query As String

        query = "select "
        query = query & "ete.EstimateTaskExpenseKey " & vbCrLf
        query = query & " ,ete.ShortDescription" & vbCrLf
        ' ItemName is null when there is no item, or when the item name equals the short
        ' description, so it only carries a differing name.
        query = query & " ,case when i.ItemName is null then null" & vbCrLf
        query = query & "      else case when isnull(i.ItemName, '') <> isnull(ete.ShortDescription, '') then i.ItemName else null end" & vbCrLf
        query = query & " end as ItemName" & vbCrLf
        query = query & " ,case" & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 1 then ete.Quantity " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 2 then ete.Quantity2 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 3 then ete.Quantity3 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 4 then ete.Quantity4 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 5 then ete.Quantity5 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 6 then ete.Quantity6 " & vbCrLf
        query = query & vbTab & "else ete.Quantity" & vbCrLf
        query = query & " end as Quantity" & vbCrLf
        query = query & " ,case" & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 1 then ete.UnitCost " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 2 then ete.UnitCost2 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 3 then ete.UnitCost3 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 4 then ete.UnitCost4 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 5 then ete.UnitCost5 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 6 then ete.UnitCost6 " & vbCrLf
        query = query & vbTab & "else ete.UnitCost" & vbCrLf
        query = query & " end as UnitCost" & vbCrLf
        query = query & " ,case" & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 1 then ete.TotalCost " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 2 then ete.TotalCost2 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 3 then ete.TotalCost3 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 4 then ete.TotalCost4 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 5 then ete.TotalCost5 " & vbCrLf
        query = query & vbTab & "when e.ApprovedQty = 6 then ete.TotalCost6 " & vbCrLf
        query = query & vbTab & "else ete.TotalCost" & vbCrLf
        query = query & " end as TotalCost" & vbCrLf
        query = query & " from tEstimateTaskExpense ete (nolock)" & vbCrLf
        query = query & " inner join vEstimateApproved e (nolock) on ete.EstimateKey = e.EstimateKey " & vbCrLf
        ' Combined with the PurchaseOrderDetailKey null test below, this left join keeps lines
        ' with no matching eteo row, as well as lines whose eteo row has a null detail key.
        query = query & " left outer join tEstimateTaskExpenseOrder eteo (nolock) on ete.EstimateTaskExpenseKey = eteo.EstimateTaskExpenseKey " & vbCrLf
        query = query & " left outer join tItem i (nolock) on ete.ItemKey = i.ItemKey" & vbCrLf
        query = query & " where e.ProjectKey = " & projectKey & vbCrLf
        query = query & " and   e.Approved = 1" & vbCrLf
        query = query & " and   eteo.PurchaseOrderDetailKey is null " & vbCrLf
        ' Lines with no item pass this filter, because isnull turns a missing ItemType into 0.
        query = query & " and isnull(i.ItemType, 0) = 0"
        query = query & " order by e.EstimateNumber, ete.DisplayOrder "

        With dba
            .RemoveParameters()
            ' The result is stored in the class-level dt and also returned.
            dt = .ExecuteDataTable(CommandType.Text, query)
        End With

        Return dt
    End Function


    ''' <summary>
    ''' Returns the media estimate from sptMediaEstimateGet as table "mediaEstimate".
    ''' </summary>
    Public Function getMediaEstimate(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim mediaEstimateKey As Long = OverrideBlank(parms("MediaEstimateKey"), 0)

        With dba
            .RemoveParameters()
            .AddParameter("@MediaEstimateKey", SqlDbType.Int, mediaEstimateKey)

            dt = .ExecuteDataTable("sptMediaEstimateGet")

            addTable(dt, "mediaEstimate")
        End With

        Return setResponse()
    End Function
    ''' <summary>
    ''' Takes the first row from sptCompanyMediaGet, converts it with getASObjectFromDataRow, and
    ''' adds it to data under "vendor". When there are no rows, Nothing is passed to the converter.
    ''' </summary>
    Public Function getCompanyMedia(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim resp As New ASObject
        Dim companyMediaKey As Long = OverrideBlank(parms("CompanyMediaKey"), 0)

        With dba
            .RemoveParameters()
            .AddParameter("@CompanyMediaKey", companyMediaKey)

            ' This local dt hides the class-level dt used by the other methods.
            Dim dt As DataTable = .ExecuteDataTable("sptCompanyMediaGet")
            Dim vendor As DataRow = Nothing
            If dt.Rows.Count > 0 Then vendor = dt.Rows(0)

            resp = getASObjectFromDataRow(vendor)

            data.Add("vendor", resp)
        End With

        Return response
    End Function
    ''' <summary>
    ''' Lists approvers from sptPurchaseOrderGetApproverList for the company, order amount, order
    ''' kind, order and GL company, returned as table "approvers".
    ''' </summary>
    Public Function getAllApprovers(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim purchaseOrderKey As Long = OverrideBlank(parms("purchaseOrderKey"), 0)

        If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()

        Dim approverKey As Long = OverrideBlank(parms("approverKey"), 0)
        Dim orderAmount As Double = OverrideBlank(parms("orderAmount"), 0)
        Dim poKind As Integer = OverrideBlank(parms("poKind"), 0)

        With dba

            .RemoveParameters()
            .AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            .AddParameter("@OrderAmount", SqlDbType.Money, orderAmount)
            .AddParameter("@Type", poKind)
            ' @UserKey receives approverKey from the request, not the signed-in userKey.
            .AddParameter("@UserKey", approverKey)
            .AddParameter("@PurchaseOrderKey", purchaseOrderKey)
            .AddParameter("@GLCompanyKey", OverrideBlank(parms("glCompanyKey"), 0))

            addTable(.ExecuteDataTable("sptPurchaseOrderGetApproverList"), "approvers")

            Return setResponse()
        End With
    End Function
    ''' <summary>
    ''' Runs the same approver listing for in-process callers, with the order amount fixed at 0 and
    ''' glCompanyKey passed straight through. It neither initializes the request, checks access nor
    ''' calls setResponse, so the caller must do all three.
    ''' </summary>
    Public Sub getAllApprovers(ByVal approverKey As Long, ByVal poKind As Integer, ByVal purchaseOrderKey As Long, ByVal glCompanyKey As Long)
        'NO VALIDATION

        Dim orderAmount As Double = 0

        With dba

            .RemoveParameters()
            .AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            .AddParameter("@OrderAmount", SqlDbType.Money, orderAmount)
            .AddParameter("@Type", poKind)
            .AddParameter("@UserKey", approverKey)
            .AddParameter("@PurchaseOrderKey", purchaseOrderKey)
            .AddParameter("@GLCompanyKey", glCompanyKey)

            addTable(.ExecuteDataTable("sptPurchaseOrderGetApproverList"), "approvers")
        End With
    End Sub
    ''' <summary>
    ''' Writes ApprovedByKey on the order: an ApproverSetting of 2 stores the current userKey, and
    ''' any other value, including blank (0), stores 0.
    ''' </summary>
    Public Function resetApprover(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim purchaseOrderKey As Long = OverrideBlank(parms("PurchaseOrderKey"), 0)

        If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()

        Dim ApproverSetting As Long = OverrideBlank(parms("ApproverSetting"), 0)
        Dim ApprovedByKey As Long
        If ApproverSetting = 2 Then
            ApprovedByKey = userKey
        Else
            ApprovedByKey = 0
        End If


        Dim query As String = "update tPurchaseOrder set ApprovedByKey = " & ApprovedByKey & " where PurchaseOrderKey = " & purchaseOrderKey

        With dba
            .RemoveParameters()
            .ExecNonQuery(CommandType.Text, query, True)

            Return setResponse()
        End With

    End Function
    ''' <summary>
    ''' Stores the ApprovedByKey sent by the client on the order; a blank value stores 0.
    ''' </summary>
    Public Function setApprover(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim purchaseOrderKey As Long = OverrideBlank(parms("PurchaseOrderKey"), 0)

        If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()

        Dim ApprovedByKey As Long = OverrideBlank(parms("ApprovedByKey"), 0)

        Dim query As String = "update tPurchaseOrder set ApprovedByKey = " & ApprovedByKey & " where PurchaseOrderKey = " & purchaseOrderKey

        With dba
            .RemoveParameters()
            .ExecNonQuery(CommandType.Text, query, True)

            Return setResponse()
        End With

    End Function
End Class
End Namespace
