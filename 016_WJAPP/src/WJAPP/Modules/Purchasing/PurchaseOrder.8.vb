' Server-side handlers for order records that a client calls with an ASObject request, plus the
' helpers they share. Most handlers follow one sequence: initRequest loads the request into parms,
' checkAccess guards the order key, the shared db helper has its parameters cleared before a
' stored procedure or inline SQL runs, results go into data or named tables, and setResponse
' builds the reply. The close, reopen, prebill and copy handlers change an order, write a LogEvent
' entry and then call POUpdatedRTN with the order key. The Support functions turn the integer
' order kind into a folder, an email page, a display label and a short entity code.
#Region " Imports "

Imports System.Data.SqlClient
Imports WJAPP.Shared
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

#End Region

Namespace WJAPP.Modules.Purchasing

    Partial Public Class PurchaseOrder
        Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

#Region " Methods "

#Region " Controls "

#Region " close "
        ''' <summary>
        ''' Closes the order named by header.PurchaseOrderKey through sptPurchaseOrderClose, which
        ''' also hands back a voucher key in an output parameter. The voucher key goes back to the
        ''' client as data.VoucherKey. The access check comes before any database work, so a denied
        ''' request returns with no side effects.
        ''' </summary>
        Public Function close(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            ' A missing or blank key becomes 0, and that 0 is what checkAccess receives.
            Dim purchaseOrderKey As Long = OverrideBlank(parms("header")("PurchaseOrderKey"), 0)
            If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()
            ' MarkBilled defaults to 1, so a close marks the order billed unless the client sends
            ' 0 explicitly.
            Dim markBilled As Integer = OverrideBlank(parms("MarkBilled"), 1)
            With db
                ' db is shared by every handler here, so each command starts by clearing the
                ' parameters left by the previous one.
                .RemoveParameters()
                .AddParameter("@PurchaseOrderKey", purchaseOrderKey)
                .AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                .AddParameter("@MarkBilled", SqlDbType.Int, 16, markBilled)
                ' Output-only parameter, read back after execution with GetParameterValue.
                .AddParameter("@VoucherKey", SqlDbType.Int, ParameterDirection.Output)
                .ExecNonQuery("sptPurchaseOrderClose")
            End With
            ' A null voucher from the procedure is reported as 0.
            data("VoucherKey") = OverrideNull(db.GetParameterValue("@VoucherKey"), 0)
            ' The number and kind in the log text come from the header the client sent, not from
            ' the database. For example, POKind 1 with number "1001" logs "Insertion Order 1001
            ' was closed".
            Dim piNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"), "")
            Dim piKind As Integer = OverrideBlank(parms("header")("POKind"), 0)
            LogEvent(companyKey, userKey, getOrderType(piKind), purchaseOrderKey, "Closed", 0, getOrderType(piKind) & " " & piNumber & " was closed", piNumber, "")

            ' Runs only after both the database change and the log entry have been issued.
            POUpdatedRTN(purchaseOrderKey)
            Return setResponse()
        End Function
#End Region

#Region " reopen "
        Public Function reopen(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim purchaseOrderKey As Long = OverrideBlank(parms("header")("PurchaseOrderKey"), 0)
            If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()
            If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()

            With db
                .RemoveParameters()
                .AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, purchaseOrderKey)
                .AddParameter("@Closed", 0)
                .AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                .ExecNonQuery("sptPurchaseOrderChangeClose")
            End With
            Dim piNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"), "")
            Dim piKind As Integer = OverrideBlank(parms("header")("POKind"), 0)
            ' The same label rule as close applies, with the action text "Reopened".
            LogEvent(companyKey, userKey, getOrderType(piKind), purchaseOrderKey, "Reopened", 0, getOrderType(piKind) & " " & piNumber & " was reopened", piNumber, "")

            POUpdatedRTN(purchaseOrderKey)
            Return setResponse()
        End Function
#End Region

#Region " prebill "
        ''' <summary>
        ''' Creates an invoice for the order through sptPurchaseOrderPrebill, but only when the
        ''' header shows Status 4, Billed 0 and BillingDetail 0 and the kind rules below find the
        ''' order billable. The procedure's return value is either a negative code, which is turned
        ''' into an error, or the new invoice key. data.InvoiceKey is set on every path that gets
        ''' past the access check, and it is 0 when no invoice was made.
        ''' </summary>
        Public Function prebill(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim purchaseOrderKey As Long = OverrideBlank(parms("header")("PurchaseOrderKey"), 0)
            ' Needs the extra "billingeditinvoice" right on top of ordinary access to the order.
            If Not checkAccess("tPurchaseOrder", purchaseOrderKey, "billingeditinvoice") Then Return setResponseAccessDenied()
            Dim preferenceRow As DataRow = GetPreferenceRow(companyKey)
            ' Each of these link preferences defaults to 1 when null. Value 1 makes insertion
            ' orders (IOClientLink) or broadcast orders (BCClientLink) need a project number to be
            ' billable; value 2 makes them need an estimate number.
            Dim IOClientLink As Long = OverrideNull(preferenceRow("IOClientLink"), 1)
            Dim BCClientLink As Long = OverrideNull(preferenceRow("BCClientLink"), 1)
            Dim billable As Boolean = False
            Dim purchaseOrderNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"), "")
            Dim POKind As Integer = OverrideBlank(parms("header")("POKind"), 0)
            Dim projectNumber As String = OverrideBlank(parms("header")("ProjectNumber"), "")
            Dim estimateNumber As String = OverrideBlank(parms("header")("EstimateID"), "")
            ' A blank preference gives 0, which skips the tax step after a successful prebill.
            Dim AvalaraEnabled As Long = OverrideBlank(GetPreference(companyKey, "AvalaraEnabled"), 0)
            ' Stays 0 unless the procedure returns a non-negative value.
            Dim invoiceKey As Long

            'Determine if the PO can be prebilled
            If POKind = 0 And projectNumber.Length > 0 Then
                billable = True
            End If
            ' The rules are independent and can only set billable to True, so any one match is
            ' enough. For example, POKind 1 with IOClientLink 2, an EstimateID and no project
            ' number is billable; with IOClientLink 1 it is not. Kind 4, or any kind other than 0
            ' to 2, never matches.
            If POKind = 1 And projectNumber.Length > 0 And IOClientLink = 1 Then
                billable = True
            End If
            If POKind = 1 And estimateNumber.Length > 0 And IOClientLink = 2 Then
                billable = True
            End If
            ' The broadcast rules mirror the insertion rules but use BCClientLink.
            If POKind = 2 And projectNumber.Length > 0 And BCClientLink = 1 Then
                billable = True
            End If
            If POKind = 2 And estimateNumber.Length > 0 And BCClientLink = 2 Then
                billable = True
            End If

            ' All four conditions must hold. Blank header values become 0, so a missing Status
            ' fails the test; a failed test appends -349 and makes no database call.
            If OverrideBlank(parms("header")("Status"), 0) = 4 And OverrideBlank(parms("header")("Billed"), 0) = 0 And OverrideBlank(parms("header")("BillingDetail"), 0) = 0 And billable = True Then

                With db
                    .RemoveParameters()
                    .AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
                    .AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                    .ExecNonQuery("sptPurchaseOrderPrebill")
                    ' The error codes are not a fixed offset from the return value: -10 maps to
                    ' "-353". Any unmapped negative value, say -5, yields "The system was not able
                    ' to create the invoice. -5".
                    If .ReturnValue < 0 Then
                        Select Case db.ReturnValue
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
                                appendError("The system was not able to create the invoice. " & db.ReturnValue)

                        End Select
                    Else
                        ' Any non-negative return, including 0, is treated as success and used as
                        ' the invoice key.
                        invoiceKey = db.ReturnValue

                        'Log The Prebill
                        LogEvent(companyKey, userKey, getOrderType(POKind), purchaseOrderKey, "Prebilled", 0, getOrderType(POKind) & " " & purchaseOrderNumber & " was prebilled", purchaseOrderNumber, "")
                        POUpdatedRTN(purchaseOrderKey)

                        ' AvalaraEnabled is a Long, so any nonzero value runs the tax step. A
                        ' fresh RemoteObjectRequest built from the incoming request carries
                        ' invoiceKey, newTransaction and deleteInvoice to
                        ' ClientInvoice.calculateTaxesAvalara, and nothing from that call is read
                        ' here.
                        If AvalaraEnabled Then
                            Dim rr As New RemoteObjectRequest(request)
                            Dim clientInvoice As New WJAPP.Modules.Billing.ClientInvoice
                            rr.addParam("invoiceKey", invoiceKey)
                            rr.addParam("newTransaction", True)
                            rr.addParam("deleteInvoice", True)
                            clientInvoice.calculateTaxesAvalara(rr)
                        End If

                    End If
                End With
            Else
                appendError("-349")
            End If

            ' Set on success and failure alike, so a rejected or failed prebill returns 0.
            data("InvoiceKey") = invoiceKey
            Return setResponse()

        End Function
#End Region

#Region " copyOrder "
        ''' <summary>
        ''' Copies an order through sptPurchaseOrderCopy into a target project, task, class and
        ''' vendor. The local PurchaseOrderKey holds the header CopyProjectKey value (the target
        ''' project), while the source order key is read straight from header.PurchaseOrderKey when
        ''' the parameter is added. There is no checkAccess call in this handler.
        ''' </summary>
        Public Function copyOrder(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim PurchaseOrderKey As Long = OverrideBlank(parms("header")("CopyProjectKey"), 0)
            Dim CopyTaskKey As Long = OverrideBlank(parms("header")("CopyTaskKey"), 0)
            Dim CopyClassKey As Long = OverrideBlank(parms("header")("CopyClassKey"), 0)
            ' No default is given here, unlike the other header reads.
            Dim oldPurchaseOrderNumber As String = OverrideBlank(parms("header")("PurchaseOrderNumber"))   'PurchaseOrderNumber of the source PurchaseOrder

            Dim vendorKey As Long = OverrideBlank(parms("header")("CopyVendorKey"), 0)

            With db
                .RemoveParameters()
                .AddParameter("@PurchaseOrderKey", SqlDbType.Int, 16, OverrideBlank(parms("header")("PurchaseOrderKey"), 0))
                .AddParameter("@CreatedByKey", SqlDbType.Int, 16, userKey)
                .AddParameter("@CopyProjectKey", SqlDbType.Int, 16, DBValue(PurchaseOrderKey))
                .AddParameter("@CopyTaskKey", SqlDbType.Int, 16, DBValue(CopyTaskKey))
                .AddParameter("@CopyClassKey", SqlDbType.Int, 16, DBValue(CopyClassKey))
                .AddParameter("@CopyVendorKey", SqlDbType.Int, 16, DBValue(vendorKey))
                ' The media key is always sent as 0.
                .AddParameter("@CopyCompanyMediaKey", 0)
                ' Pairs with GetIdentity below, which supplies the key of the newly inserted
                ' order.
                .AddIdentity()
                .ExecNonQuery("sptPurchaseOrderCopy")

                ' Return values are examined only when the command reported no errors; otherwise
                ' nothing is logged or refreshed.
                If .ErrorCount = 0 Then
                    If .ReturnValue < 0 Then

                        Select Case .ReturnValue

                            Case -1
                                appendError("-351") ' The attempt to duplicate the ${0} for project ${1} - ${2} failed because the target project has not been setup for purchasing.

                            Case -2
                                appendError("-352") ' There are no tasks for the target project at the ${0} level.

                            Case Else
                                ' Unmapped codes include the raw value, for example "There was a
                                ' problem copying the purchase order (-3)".
                                appendError("There was a problem copying the purchase order (" & .ReturnValue & ")")

                        End Select

                    Else

                        data("NewPurchaseOrderKey") = .GetIdentity
                        ' The new row is reloaded so the log can use the order number generated
                        ' for the copy; the source number comes from the client header.
                        Dim rowPurchaseOrder As DataRow = GetOrderRow(.GetIdentity)

                        ' The label is always "Purchase Order" whatever the kind. The sixth
                        ' argument is the CopyProjectKey value, and the vendor text is read from
                        ' top-level parms("VendorID") rather than the header.
                        LogEvent(companyKey, userKey, "Purchase Order", OverrideBlank(rowPurchaseOrder("PurchaseOrderKey"), 0), "Inserted", OverrideBlank(PurchaseOrderKey, 0), "Purchase Order " & OverrideBlank(rowPurchaseOrder("PurchaseOrderNumber")) & " copied from " & oldPurchaseOrderNumber, OverrideBlank(rowPurchaseOrder("PurchaseOrderNumber")), OverrideBlank(parms("VendorID"), ""))


                        POUpdatedRTN(OverrideBlank(rowPurchaseOrder("PurchaseOrderKey"), 0))
                    End If
                End If
            End With

            Return setResponse()
        End Function

#End Region

#End Region

#Region " Support "

#Region " getOrderFolder "
        ''' <summary>
        ''' Kinds 1 and 2 go to "media"; kind 0, kind 4 and any unknown kind go to "purchasing".
        ''' </summary>
        Function getOrderFolder(ByVal pOKind As Integer) As String
            Select Case pOKind
                Case 0
                    Return "purchasing"
                Case 1
                    Return "media"
                Case 2
                    Return "media"
                Case Else
                    Return "purchasing"
            End Select
        End Function
#End Region

#Region " getOrderPage "
        ''' <summary>
        ''' Kinds 0 to 2 each have their own page; kind 4 and unknown kinds fall back to the
        ''' purchase-order page.
        ''' </summary>
        Function getOrderPage(ByVal pOKind As Integer) As String
            Select Case pOKind
                Case 0
                    Return "email_po.aspx"
                Case 1
                    Return "email_io.aspx"
                Case 2
                    Return "email_bc.aspx"
                Case Else
                    Return "email_po.aspx"
            End Select
        End Function
#End Region

#Region " getOrderType "
        ''' <summary>
        ''' Supplies the label used in LogEvent text. Unknown kinds, such as 3, are labelled
        ''' "Purchase Order".
        ''' </summary>
        Function getOrderType(ByVal pOKind As Integer) As String
            Select Case pOKind
                Case 0
                    Return "Purchase Order"

                Case 1
                    Return "Insertion Order"


                Case 2
                    Return "Broadcast Order"

                Case 4
                    Return "Interactive Order"
                Case Else
                    Return "Purchase Order"

            End Select
        End Function
#End Region

#Region " getOrderSpecEntity "
        ''' <summary>
        ''' Short code for each kind; unknown kinds fall back to "PO".
        ''' </summary>
        Function getOrderSpecEntity(ByVal pOKind As Integer) As String
            Select Case pOKind
                Case 0
                    Return "PO"
                Case 1
                    Return "IO"
                Case 2
                    Return "BO"
                Case 4
                    Return "INT"
                Case Else
                    Return "PO"
            End Select
        End Function
#End Region

#End Region

#Region " getProject "
        ''' <summary>
        ''' Returns two tables for one project: "project" from sptProjectGetBasic and
        ''' "estimatedexpenses" from the helper below. dt is a class-level field overwritten here.
        ''' There is no checkAccess call on the project key.
        ''' </summary>
        Public Function getProject(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim projectKey As Long = OverrideBlank(parms("ProjectKey"), 0)

            With db
                .RemoveParameters()
                .AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
                ' @GetLockCompany is always 0 for this handler.
                .AddParameter("@GetLockCompany", SqlDbType.Int, 0)
                dt = .ExecuteDataTable("sptProjectGetBasic")
                Me.addTable(dt, "project")
            End With


            ' The helper clears db parameters itself, so calling it after the procedure is fine.
            addTable(getProjectEstimatedExpenses(projectKey), "estimatedexpenses")

            Return setResponse()

        End Function
#End Region

#Region " getProjectEstimatedExpense "
        ''' <summary>
        ''' Builds inline SQL for the expense lines of the project's approved estimates that are not
        ''' yet linked to an order detail, keeping only lines with no item or with an item of type
        ''' 0. The estimate's ApprovedQty picks which of six quantity/cost sets is returned. For
        ''' example, ApprovedQty 3 returns Quantity3, UnitCost3 and TotalCost3, while null or any
        ''' value outside 1 to 6 returns the base Quantity, UnitCost and TotalCost.
        ''' </summary>
        Private Function getProjectEstimatedExpenses(ByVal projectKey As Long) As DataTable
            With db
                .RemoveParameters()
                .AddParameter("@projectKey", projectKey)
                Dim sql As String = "select "
                sql &= "ete.EstimateTaskExpenseKey " & vbCrLf
                sql &= " ,ete.ShortDescription" & vbCrLf
                ' ItemName is returned only when it differs from the description, with nulls
                ' compared as empty strings. An item "Paper" on a line described "Paper" gives
                ' null; the same item on a line described "A4 Paper" gives "Paper".
                sql &= " ,case when i.ItemName is null then null" & vbCrLf
                sql &= "      else case when isnull(i.ItemName, '') <> isnull(ete.ShortDescription, '') then i.ItemName else null end" & vbCrLf
                sql &= " end as ItemName" & vbCrLf
                sql &= " ,case" & vbCrLf
                sql &= "	when e.ApprovedQty = 1 then ete.Quantity " & vbCrLf
                sql &= "	when e.ApprovedQty = 2 then ete.Quantity2 " & vbCrLf
                sql &= "	when e.ApprovedQty = 3 then ete.Quantity3 " & vbCrLf
                sql &= "	when e.ApprovedQty = 4 then ete.Quantity4 " & vbCrLf
                sql &= "	when e.ApprovedQty = 5 then ete.Quantity5 " & vbCrLf
                sql &= "	when e.ApprovedQty = 6 then ete.Quantity6 " & vbCrLf
                sql &= "	else ete.Quantity" & vbCrLf
                sql &= " end as Quantity" & vbCrLf
                sql &= " ,case" & vbCrLf
                sql &= "	when e.ApprovedQty = 1 then ete.UnitCost " & vbCrLf
                sql &= "	when e.ApprovedQty = 2 then ete.UnitCost2 " & vbCrLf
                sql &= "	when e.ApprovedQty = 3 then ete.UnitCost3 " & vbCrLf
                sql &= "	when e.ApprovedQty = 4 then ete.UnitCost4 " & vbCrLf
                sql &= "	when e.ApprovedQty = 5 then ete.UnitCost5 " & vbCrLf
                sql &= "	when e.ApprovedQty = 6 then ete.UnitCost6 " & vbCrLf
                sql &= "	else ete.UnitCost" & vbCrLf
                sql &= " end as UnitCost" & vbCrLf
                sql &= " ,case" & vbCrLf
                sql &= "	when e.ApprovedQty = 1 then ete.TotalCost " & vbCrLf
                sql &= "	when e.ApprovedQty = 2 then ete.TotalCost2 " & vbCrLf
                sql &= "	when e.ApprovedQty = 3 then ete.TotalCost3 " & vbCrLf
                sql &= "	when e.ApprovedQty = 4 then ete.TotalCost4 " & vbCrLf
                sql &= "	when e.ApprovedQty = 5 then ete.TotalCost5 " & vbCrLf
                sql &= "	when e.ApprovedQty = 6 then ete.TotalCost6 " & vbCrLf
                sql &= "	else ete.TotalCost" & vbCrLf
                sql &= " end as TotalCost" & vbCrLf
                sql &= " ,e.EstimateKey" & vbCrLf
                sql &= " ,t.TaskKey" & vbCrLf
                sql &= " ,t.TaskID + ' - ' + t.TaskName as TaskName" & vbCrLf
                sql &= " ,ete.VendorKey" & vbCrLf
                sql &= " from tEstimateTaskExpense ete (nolock)" & vbCrLf
                sql &= " inner join vEstimateApproved e (nolock) on ete.EstimateKey = e.EstimateKey " & vbCrLf
                ' With the is-null test further down, a line qualifies when it has no link row or
                ' its link row has no PurchaseOrderDetailKey.
                sql &= " left outer join tEstimateTaskExpenseOrder eteo (nolock) on ete.EstimateTaskExpenseKey = eteo.EstimateTaskExpenseKey " & vbCrLf
                sql &= " left outer join tItem i (nolock) on ete.ItemKey = i.ItemKey" & vbCrLf
                sql &= " left outer join tTask t (nolock) on ete.TaskKey = t.TaskKey" & vbCrLf
                ' The project key is bound as a parameter rather than concatenated into the text.
                sql &= " where e.ProjectKey = @projectKey"
                sql &= " and   e.Approved = 1" & vbCrLf
                sql &= " and   eteo.PurchaseOrderDetailKey is null " & vbCrLf
                ' isnull keeps lines with no item at all as well as items of type 0.
                sql &= " and isnull(i.ItemType, 0) = 0"
                ' Lines come back grouped by estimate number and in the estimate's display order.
                sql &= " order by e.EstimateNumber, ete.DisplayOrder "
                Return db.ExecuteDataTable(CommandType.Text, sql)
            End With
        End Function
#End Region

#Region " getAllApprovers "

        Public Function getAllApprovers(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim lPurchaseOrderKey As Long = OverrideBlank(parms("purchaseOrderKey"), 0)
            If Not checkAccess("tPurchaseOrder", lPurchaseOrderKey) Then Return setResponseAccessDenied()
            Dim userKey As Long = OverrideBlank(parms("approverKey"), 0)
            Dim orderAmount As Double = OverrideBlank(parms("orderAmount"), 0)
            Dim poKind As Integer = OverrideBlank(parms("poKind"), 0)

            With db
                .RemoveParameters()
                .AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                ' A blank amount becomes 0.
                .AddParameter("@OrderAmount", SqlDbType.Money, orderAmount)
                .AddParameter("@Type", poKind)
                .AddParameter("@UserKey", userKey)
                .AddParameter("@PurchaseOrderKey", lPurchaseOrderKey)
                .AddParameter("@GLCompanyKey", OverrideBlank(parms("glCompanyKey"), 0))
                Me.addTable(.ExecuteDataTable("sptPurchaseOrderGetApproverList"), "approvers")
            End With

            Return setResponse()
        End Function

        ''' <summary>
        ''' Overload for server-side callers: the amount is always 0 and the table is added to the
        ''' current response. It never calls initRequest or setResponse, so it relies on companyKey
        ''' and the response state the caller has already set up.
        ''' </summary>
        Public Sub getAllApprovers(ByVal approverKey As Long, ByVal poKind As Integer, ByVal purchaseOrderKey As Long, ByVal glCompanyKey As Long)

            Dim orderAmount As Double = 0

            With db
                .RemoveParameters()
                .AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                .AddParameter("@OrderAmount", SqlDbType.Money, orderAmount)
                .AddParameter("@Type", poKind)
                .AddParameter("@UserKey", approverKey)
                .AddParameter("@PurchaseOrderKey", purchaseOrderKey)
                .AddParameter("@GLCompanyKey", glCompanyKey)
                Me.addTable(.ExecuteDataTable("sptPurchaseOrderGetApproverList"), "approvers")
            End With
        End Sub

#End Region

#Region " resetApprover "
        ''' <summary>
        ''' ApproverSetting 2 stamps the current user as the approver. Any other setting assigns
        ''' Nothing, which is 0 for a Long, so the column is written as 0, not NULL.
        ''' </summary>
        Public Function resetApprover(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim purchaseOrderKey As Long = OverrideBlank(parms("PurchaseOrderKey"), 0)
            If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()
            Dim approverSetting As Long = OverrideBlank(parms("ApproverSetting"), 0)
            Dim approvedByKey As Long

            If approverSetting = 2 Then

                approvedByKey = userKey

            Else

                approvedByKey = Nothing

            End If

            With db

                .RemoveParameters()
                .AddParameter("@approvedByKey", approvedByKey)
                .AddParameter("@purchaseOrderKey", purchaseOrderKey)
                ' Only ApprovedByKey on the one order row is changed.
                Dim strSQL As String = "update tPurchaseOrder set ApprovedByKey = @approvedByKey where PurchaseOrderKey = @purchaseOrderKey"
                .ExecNonQuery(CommandType.Text, strSQL, True)

            End With

            Return Me.setResponse()

        End Function
#End Region

#Region " setApprover "
        ''' <summary>
        ''' Writes the approver key sent by the client onto the order, with a blank value written as
        ''' 0; the update is the same one resetApprover uses.
        ''' </summary>
        Public Function setApprover(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim purchaseOrderKey As Long = OverrideBlank(parms("PurchaseOrderKey"), 0)
            If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()
            Dim approvedByKey As Long = OverrideBlank(parms("ApprovedByKey"), 0)

            With db

                .RemoveParameters()
                .AddParameter("@approvedByKey", approvedByKey)
                .AddParameter("@purchaseOrderKey", purchaseOrderKey)
                Dim strSQL As String = "update tPurchaseOrder set ApprovedByKey = @approvedByKey where PurchaseOrderKey = @purchaseOrderKey"
                .ExecNonQuery(CommandType.Text, strSQL, True)

            End With

            Return Me.setResponse()

        End Function
#End Region

#Region "copyAddressFromClient"
        ''' <summary>
        ''' Builds up to four delivery lines from the client company of the given project and that
        ''' company's default address. A key of 0 or less skips the query and returns four empty
        ''' strings.
        ''' </summary>
        Public Function copyAddressFromClient(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            Dim lHeaderProjectKey As Long = OverrideBlank(parms("PurchaseOrder")("ProjectKey"), 0) 'the PO project or a selected estimate's project

            Dim strDeliverTo1 As String = ""
            Dim strDeliverTo2 As String = ""
            Dim strDeliverTo3 As String = ""
            Dim strDeliverTo4 As String = ""

            With db
                .RemoveParameters()
                .AddParameter("@lHeaderProjectKey", lHeaderProjectKey)
                If lHeaderProjectKey > 0 Then
                    'Get Client Name and Address based on DefaultAddressKey
                    Dim strejclientsql As String = "Select c.CompanyName, a.Address1, a.Address2, a.Address3, a.City, a.State, a.PostalCode from tCompany c (nolock) inner join tProject p (nolock) on p.ClientKey = c.CompanyKey "
                    strejclientsql &= " left outer join tAddress a (nolock) on c.DefaultAddressKey = a.AddressKey"
                    strejclientsql &= " Where p.ProjectKey = @lHeaderProjectKey"
                    Dim row As DataRow
                    row = .ExecuteDataRow(CommandType.Text, strejclientsql)
                    ' When no row is found, all four lines stay empty.
                    If .Populated Then
                        strDeliverTo1 = row("CompanyName")
                        strDeliverTo2 = OverrideNull(row("Address1"))
                        If Not IsDBNull(row("Address2")) Then
                            If Not IsDBNull(row("Address3")) Then
                                strDeliverTo3 = row("Address2") & ", " & row("Address3")
                            Else
                                strDeliverTo3 = row("Address2")
                            End If
                            strDeliverTo4 = OverrideNull(row("City")) & ", " & OverrideNull(row("State")) & " " & OverrideNull(row("PostalCode"))
                        Else
                            strDeliverTo3 = OverrideNull(row("City")) & ", " & OverrideNull(row("State")) & " " & OverrideNull(row("PostalCode"))
                        End If
                    End If
                End If
            End With

            'Always return data
            data("DeliverTo1") = strDeliverTo1
            data("DeliverTo2") = strDeliverTo2
            data("DeliverTo3") = strDeliverTo3
            data("DeliverTo4") = strDeliverTo4

            Return Me.setResponse()
        End Function
#End Region

#End Region

    End Class

End Namespace
