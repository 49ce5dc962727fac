' Serves the broadcast-order screens of the client, each request handler following the same
' pattern: it calls initRequest and returns the prepared response early if that fails, reads
' values from parms, often checks access to the purchase order or vendor record, then runs a
' stored procedure or inline SQL through the shared db helper. Results go back either as named
' tables through addTable or as entries in data, and setResponse builds the reply. The db
' parameter list and the dt field are shared by every query, so each call clears parameters before
' adding its own. The handlers cover approvers, delivery addresses, vendor order listings, media
' defaults, detail revisions and links between spec sheets and a broadcast order.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Shared
Imports GALTEVIO.Framework.Utilities
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Modules.Managers
Imports WJAPP.Modules.Items
Imports WJAPP.Modules.Purchasing
Imports WJAPP.Modules.Accounting
Imports WJAPP.Modules.Projects
Imports WJAPP.Modules.Common
Imports WJAPP.Modules.Assets
Imports WJAPP.Modules.Estimating
Imports WJAPI.Media

Namespace WJAPP.Modules.Media
    Partial Public Class BroadcastOrder
        Inherits RemoteObjectHandler
        Implements IValidation


#Region "changeOrders"

        'get estimated expenses of the project that are not ordered yet
        Private Function getProjectEstimatedExpenses(projectKey As Int64) As DataTable

            ' Returns estimate expense lines of approved estimates on the project that have not
            ' yet been put on an order, using the approved quantity option to pick which set of
            ' figures to report. The result is also left in the shared dt field.
            Dim sql As String = "select "
            sql &= "ete.EstimateTaskExpenseKey " & vbCrLf
            sql &= " ,ete.ShortDescription" & vbCrLf
            ' ItemName is returned only when the line has an item whose name differs from the
            ' short description, so the client does not show the same text twice; otherwise it is
            ' null.
            sql &= " ,case when i.ItemName is null then null" & vbCrLf
            sql &= "      else case when isnull(i.ItemName, '') <> isnull(ete.ShortDescription, '') then i.ItemName else null end" & vbCrLf
            sql &= " end as ItemName" & vbCrLf

            ' ApprovedQty selects one of six quantity, unit cost and total cost column sets, for
            ' example ApprovedQty = 3 returns Quantity3, UnitCost3 and TotalCost3, while a null or
            ' out-of-range value falls back to the unsuffixed columns.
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

            sql &= " from tEstimateTaskExpense ete (nolock)" & vbCrLf
            sql &= " inner join vEstimateApproved e (nolock) on ete.EstimateKey = e.EstimateKey " & vbCrLf
            ' The left join to the expense-order table combined with the null
            ' PurchaseOrderDetailKey test below keeps only expenses that no purchase order detail
            ' has claimed yet.
            sql &= " left outer join tEstimateTaskExpenseOrder eteo (nolock) on ete.EstimateTaskExpenseKey = eteo.EstimateTaskExpenseKey " & vbCrLf
            sql &= " left outer join tItem i (nolock) on ete.ItemKey = i.ItemKey" & vbCrLf

            sql &= " where e.ProjectKey = " & projectKey & vbCrLf
            sql &= " and   e.Approved = 1" & vbCrLf
            sql &= " and   eteo.PurchaseOrderDetailKey is null " & vbCrLf
            ' Lines with no item, or with an item whose ItemType is 0, pass this filter; items of
            ' any other type are excluded.
            sql &= " and isnull(i.ItemType, 0) = 0"
            sql &= " order by e.EstimateNumber, ete.DisplayOrder "

            db.RemoveParameters()
            ' The project key is concatenated into the text, so no parameters are needed and the
            ' list is cleared only to drop values left by an earlier call.
            dt = db.ExecuteDataTable(CommandType.Text, sql)
            Return dt

        End Function
        'get mediaEstimate data
        ''' <summary>
        ''' Retrieve mediaEstimate data based on MediaEstimateKey criteria
        ''' </summary>
        ''' <param name="request"></param>
        Public Function getMediaEstimate(ByVal request As ASObject) As ASObject
            If Not initRequest(request, , False) Then
                Return response
            End If

            ' A missing MediaEstimateKey becomes 0 and is still sent to the procedure, which then
            ' decides what an unknown key returns.
            Dim MediaEstimateKey As Int64 = u.OverrideBlank(parms("MediaEstimateKey"), 0, "")
            db.RemoveParameters()
            db.AddParameter("@MediaEstimateKey", System.Data.SqlDbType.Int, MediaEstimateKey)
            dt = db.ExecuteDataTable("sptMediaEstimateGet")
            addTable(dt, "mediaEstimate")

            Return setResponse()

        End Function

        ''' <summary>
        ''' Client wants the ability to assign any user to the broadcast order where previously, 
        ''' they could only assign users who had office assigned.  The consensus is to allow 
        ''' the ability to assign any user to the order that is assigned the broadcast order division
        ''' </summary>
        ''' <param name="request"></param>
        Public Function getAllApprovers(ByVal request As ASObject) As ASObject

            If Not initRequest(request, , False) Then
                Return response
            End If

            Dim PurchaseOrderKey As Int64 = u.OverrideBlank(parms("purchaseOrderKey"), 0, "")
            ' The caller must have access to the purchase order before the approver list is
            ' returned; a key of 0 is still passed to checkAccess.
            If Not checkAccess("tPurchaseOrder", PurchaseOrderKey) Then
                Return setResponseAccessDenied()
            End If

            Dim approverKey As Int64 = u.OverrideBlank(parms("approverKey"), 0, "")
            ' The order amount is sent as a money parameter so the procedure can weigh approvers
            ' against the order total; poKind tells it which kind of order the list is for.
            Dim orderAmount As Double = u.OverrideBlank(parms("orderAmount"), 0, "")
            Dim poKind As Int32 = u.OverrideBlank(parms("poKind"), 0, "")
            db.RemoveParameters()
            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            db.AddParameter("@OrderAmount", SqlDbType.Money, orderAmount)
            db.AddParameter("@Type", poKind)
            db.AddParameter("@UserKey", approverKey)
            db.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
            ' The GL company key is read straight from parms and defaults to 0 when blank.
            db.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("glCompanyKey"), 0, ""))

            ' The approver rows are returned to the client under the table name approvers.
            addTable(db.ExecuteDataTable("sptPurchaseOrderGetApproverList"), "approvers")

            Return setResponse()

        End Function
        ''' <summary>
        ''' Adds the same approvers table from within another handler, with the order amount fixed
        ''' at 0. It calls neither initRequest nor checkAccess, so it uses the companyKey and
        ''' response already set up by the calling request.
        ''' </summary>
        Public Sub getAllApprovers(approverKey As Int64, poKind As Int32, purchaseOrderKey As Int64, glCompanyKey As Int64)
            Dim orderAmount As Double = 0.0

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            db.AddParameter("@OrderAmount", SqlDbType.Money, orderAmount)
            db.AddParameter("@Type", poKind)
            db.AddParameter("@UserKey", approverKey)
            db.AddParameter("@PurchaseOrderKey", purchaseOrderKey)
            db.AddParameter("@GLCompanyKey", glCompanyKey)

            addTable(db.ExecuteDataTable("sptPurchaseOrderGetApproverList"), "approvers")

        End Sub
        Public Function resetApprover(ByVal request As ASObject) As ASObject

            If Not initRequest(request, , False) Then
                Return response
            End If

            Dim purchaseOrderKey As Int64 = u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
            If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then
                Return setResponseAccessDenied()
            End If
            ' ApproverSetting chooses the new ApprovedByKey: 1 assigns Nothing, which for an Int64
            ' is 0, and 2 assigns the current user; any other value leaves approverKey at its
            ' default of 0.
            Dim approver As Int64 = u.OverrideBlank(parms("ApproverSetting"), 0, "")
            Dim approverKey As Int64
            Select Case approver
                Case 1
                    approverKey = Nothing
                Case 2
                    approverKey = Me.userKey
            End Select

            ' The update is built as plain text from two Int64 values, so both keys reach the
            ' statement as numbers.
            Dim sql As String = "update tPurchaseOrder set ApprovedByKey = " & approverKey & " where PurchaseOrderKey = " & purchaseOrderKey
            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, sql)

            Return setResponse()

        End Function

        Public Function setApprover(ByVal request As ASObject) As ASObject

            If Not initRequest(request, , False) Then
                Return response
            End If

            Dim purchaseOrderKey As Int64 = u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
            If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then
                Return setResponseAccessDenied()
            End If
            ' The approver key comes straight from the client; when it is blank, 0 is written to
            ' ApprovedByKey.
            Dim approverKey As Int64 = u.OverrideBlank(parms("ApprovedByKey"), 0, "")

            Dim sql As String = "update tPurchaseOrder set ApprovedByKey = " & approverKey & " where PurchaseOrderKey = " & purchaseOrderKey
            db.RemoveParameters()
            db.ExecNonQuery(CommandType.Text, sql)


            Return setResponse()
        End Function

        Public Function copyAddressFromClient(ByVal request As ASObject) As ASObject
            If Not initRequest(request, , False) Then
                Return response
            End If

            ' The project key is read from the nested PurchaseOrder object, not from a top-level
            ' parameter.
            Dim projectKey As Int64 = u.OverrideBlank(parms("PurchaseOrder")("ProjectKey"), 0, "")

            Dim DeliverTo1 As String = ""
            Dim DeliverTo2 As String = ""
            Dim DeliverTo3 As String = ""
            Dim DeliverTo4 As String = ""

            ' With no project the four delivery lines stay empty strings, so the client receives
            ' blanks for every line.
            If projectKey > 0 Then
                Dim sql As String = "Select c.CompanyName, a.Address1, a.Address2, a.Address3, a.City, a.State, a.PostalCode from tCompany c (nolock) inner join tProject p (nolock) on p.ClientKey = c.CompanyKey "
                sql &= " left outer join tAddress a (nolock) on c.DefaultAddressKey = a.AddressKey"
                sql &= " Where p.ProjectKey = " & projectKey

                db.RemoveParameters()
                Dim cRow As DataRow = db.ExecuteDataRow(CommandType.Text, sql)
                ' Only a populated row changes the lines; a project without a client company row
                ' leaves all four empty.
                If db.Populated Then
                    DeliverTo1 = cRow.Item("CompanyName")
                    DeliverTo2 = u.OverrideNull(cRow.Item("Address1"))
                    If Not IsDBNull(cRow.Item("Address2")) Then
                        If Not IsDBNull(cRow.Item("Address3")) Then
                            DeliverTo3 = cRow.Item("Address2") & ", " & cRow.Item("Address3")
                        Else
                            DeliverTo3 = cRow.Item("Address2")
                        End If
                        DeliverTo4 = u.OverrideNull(cRow.Item("City")) & ", " & u.OverrideNull(cRow.Item("State")) & " " & u.OverrideNull(cRow.Item("PostalCode"))
                    Else
                        DeliverTo3 = u.OverrideNull(cRow.Item("City")) & ", " & u.OverrideNull(cRow.Item("State")) & " " & u.OverrideNull(cRow.Item("PostalCode"))
                    End If
                End If
            End If

            ' All four keys are always written, so a client bound to them is overwritten even when
            ' nothing was found.
            data("DeliverTo1") = DeliverTo1
            data("DeliverTo2") = DeliverTo2
            data("DeliverTo3") = DeliverTo3
            data("DeliverTo4") = DeliverTo4

            Return setResponse()

        End Function

        Public Function getPurchaseOrderVendorList(ByVal request As ASObject) As ASObject
            If Not initRequest(request, , False) Then
                Return response
            End If

            Dim VendorKey As Int64 = u.OverrideBlank(parms("VendorKey"), 0, "")
            If Not checkAccess("tCompany", VendorKey) Then
                Return setResponseAccessDenied()
            End If

            ' The package setup data is added only on the first load, when the client has not yet
            ' flagged itself as loaded.
            If Not loaded("loaded") Then
                packageSetup(data, , "adminUserSettings", , "connectionsPurchaseOrders")
            End If

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("VendorKey", VendorKey)

            ' Uses the same listing procedure as getBroadcastOrderVendorList but passes no order
            ' kind, and returns the rows under the same purchaseOrders table name.
            dt = db.ExecuteDataTable("sptPurchaseOrderGetVendorListing")
            addTable(dt, "purchaseOrders")


            Return setResponse()
        End Function
        Public Function getOrderAccrual(ByVal request As ASObject) As ASObject
            If Not initRequest(request, , False) Then
                Return response
            End If

            Dim PurchaseOrderKey As Int64 = u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
            db.RemoveParameters()
            db.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
            ' The command type is given explicitly here; the other procedure calls in this class
            ' rely on the helper's default.
            dt = db.ExecuteDataTable(CommandType.StoredProcedure, "sptTransactionOrderAccrualGet")
            addTable(dt, "orderAccrual")

            Return setResponse()


        End Function
        ''' <summary>
        ''' Retrieve Company Media default information assigned to current client for this Vendor
        ''' </summary>
        ''' <param name="request"></param>
        Public Function getCompanyMediaDefaults(ByVal request As ASObject) As ASObject
            If Not initRequest(request, , False) Then
                Return response
            End If

            Dim CompanyMediaKey As Int64 = u.OverrideBlank(parms("CompanyMediaKey"), 0, "")


            db.RemoveParameters()

            ' MediaContact comes from the vendor contact set on the media record, while
            ' PrimaryVendorContact comes from the vendor company's primary contact; both are built
            ' by joining first and last name in SQL.
            Dim sql As String = "select cm.*, i.ItemID, i.ItemName, u2.FirstName + ' ' + u2.LastName AS [MediaContact] , u.FirstName + ' ' + u.LastName AS [PrimaryVendorContact] "
            sql &= " from tCompanyMedia cm (nolock) "
            sql &= " INNER JOIN tCompany c (nolock) ON cm.VendorKey = c.CompanyKey "
            sql &= " left outer join tItem i (nolock) on cm.ItemKey = i.ItemKey "
            sql &= " left outer join tUser u (nolock) on c.PrimaryContact = u.UserKey "
            sql &= " left outer join tUser u2 (nolock) on cm.VendorContactKey = u2.UserKey "
            sql &= " where cm.CompanyMediaKey = " & CompanyMediaKey

            ' A single row is expected for the key, and it is converted whole into an ASObject so
            ' every column of tCompanyMedia reaches the client.
            Dim dRow As DataRow = db.ExecuteDataRow(CommandType.Text, sql)

            Dim companyMediaObj As ASObject = u.getASObjectFromDataRow(dRow)

            data.Add("companyMedia", companyMediaObj)

            setEndTime()

            Return setResponse()

        End Function

        ''' <summary>
        ''' Provide Media Vendors and Broadcast Order Purchase Orders to the user
        ''' </summary>
        ''' <param name="request"></param>
        Public Function getBroadcastOrderVendorList(ByVal request As ASObject) As ASObject
            If Not initRequest(request, , False) Then
                Return response
            End If

            Dim VendorKey As Int64 = u.OverrideBlank(parms("VendorKey"), 0, "")
            If Not checkAccess("tCompany", VendorKey) Then
                Return setResponseAccessDenied()
            End If

            If Not loaded("loaded") Then
                packageSetup(data, , "adminUserSettings", , "connectionsBroadcastOrders")
            End If

            db.RemoveParameters()
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)
            db.AddParameter("@VendorKey", VendorKey)
            ' Restricting the listing to the broadcast order kind is what separates this handler
            ' from getPurchaseOrderVendorList.
            db.AddParameter("@POKind", PurchaseOrder.POKind.BroadcastOrder)

            dt = db.ExecuteDataTable("sptPurchaseOrderGetVendorListing")
            addTable(dt, "purchaseOrders")


            Return setResponse()
        End Function

        ''' <summary>
        ''' Delegates the order-updated routine to PurchaseOrder with the broadcast order kind
        ''' fixed, so callers pass only the order key and whether it was deleted.
        ''' </summary>
        Private Sub POUpdatedRTN(ByVal POKey As Int64, Optional ByVal isDeleted As Boolean = False)
            PurchaseOrder.POUpdatedRTN(companyKey, userKey, POKey, PurchaseOrder.POKind.BroadcastOrder, isDeleted)

            ' A delete also triggers an approval-status notification with status "deleted";
            ' updates send none from here.
            If isDeleted Then
                u.notificationApprovalStatusUpdate(companyKey, userKey, GALTEVIO.Framework.Utilities.NotificationType.BroadcastOrder, POKey, "deleted")
            End If

        End Sub
        Public Function addRevision(ByVal request As ASObject) As ASObject

            If Not initRequest(request, , False) Then
                Return response
            End If

            ' Every revision value is read from the nested revision object, not from top-level
            ' parameters.
            Dim revision As ASObject = parms("revision")

            Dim PurchaseOrderDetailKey As Int64 = u.OverrideBlank(revision("PurchaseOrderDetailKey"), 0, "")
            Dim MediaRevisionReasonKey As Int64 = u.OverrideBlank(revision("MediaRevisionReasonKey"), 0, "")
            ' Quantity, unit cost and markup are read with a precision argument of 4, while the
            ' three money totals below use 2.
            Dim Quantity As Double = u.OverrideBlank(revision("Quantity"), 0, "", 4)
            Dim UnitCost As Double = u.OverrideBlank(revision("UnitCost"), 0, "", 4)
            Dim Markup As Double = u.OverrideBlank(revision("Markup"), 0, "", 4)
            Dim TotalCost As Double = u.OverrideBlank(revision("TotalCost"), 0, "", 2)
            Dim GrossAmount As Double = u.OverrideBlank(revision("GrossAmount"), 0, "", 2)
            Dim BillableCost As Double = u.OverrideBlank(revision("BillableCost"), 0, "", 2)

            Dim PODkey As Int64 = 0
            Dim PODkeyReversal As Int64 = 0


            db.RemoveParameters()
            ' Each value passes through DBValue before being bound; the reason key is bound as it
            ' was read.
            db.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, 16, u.DBValue(PurchaseOrderDetailKey))
            db.AddParameter("@MediaRevisionReasonKey", SqlDbType.Int, 16, MediaRevisionReasonKey)
            db.AddParameter("@Quantity", SqlDbType.Decimal, 16, u.DBValue(Quantity))
            db.AddParameter("@UnitCost", SqlDbType.Money, 16, u.DBValue(UnitCost))
            db.AddParameter("@Markup", SqlDbType.Decimal, 16, u.DBValue(Markup))
            db.AddParameter("@TotalCost", SqlDbType.Money, 16, u.DBValue(TotalCost))
            db.AddParameter("@BillableCost", SqlDbType.Money, 16, u.DBValue(BillableCost))
            db.AddParameter("@GrossAmount", SqlDbType.Money, 16, u.DBValue(GrossAmount))
            ' The spot date is passed unconverted from the client's DetailOrderDate field.
            db.AddParameter("@SpotDate", SqlDbType.SmallDateTime, 16, revision("DetailOrderDate"))
            ' Besides the identity of the new detail, the procedure returns a second identity for
            ' the reversal detail through this output parameter.
            db.AddIdentity()
            db.AddParameter("oIdentityReversal", SqlDbType.Int, ParameterDirection.Output)
            db.ExecNonQuery("sptPurchaseOrderDetailAdjust")

            ' A negative return value means the adjustment was refused. Codes -1 to -3 map to
            ' errors -201 to -203 on the row; any other negative value returns no error and no
            ' detail data.
            If db.ReturnValue < 0 Then
                If db.ReturnValue = -1 Then
                    appendError("-201", "row", "", "")
                ElseIf db.ReturnValue = -2 Then
                    appendError("-202", "row", "", "")
                ElseIf db.ReturnValue = -3 Then
                    appendError("-203", "row", "", "")
                End If
            Else
                ' Both identities are read only after success; either may be 0, and each is then
                ' skipped below.
                PODkey = db.GetIdentity
                PODkeyReversal = db.GetIdentity("oIdentityReversal")
                ' The key of the detail that was revised is echoed back so the client can locate
                ' the line it replaced.
                data("RevisedPurchaseOrderDetailKey") = PurchaseOrderDetailKey

                ' One CFManager instance loads custom fields for both the new detail and its
                ' reversal.
                Dim cf As New CFManager
                ' The new detail is reloaded from the database so the client receives its stored
                ' values, including its custom fields, instead of what it sent.
                If PODkey > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("@PurchaseOrderDetailKey", PODkey)
                    Dim podRow As DataRow = db.ExecuteDataRow("sptPurchaseOrderDetailGetPlat")
                    Dim purchaseDetail As New ASObject
                    purchaseDetail = u.getASObjectFromDataRow(podRow)
                    purchaseDetail("CF") = cf.loadCF(0, u.OverrideNull(purchaseDetail("CustomFieldKey"), 0), , userKey)
                    data("purchaseDetail") = purchaseDetail
                End If

                ' The reversal detail is reloaded the same way and returned separately under
                ' purchaseDetailReversal.
                If PODkeyReversal > 0 Then
                    db.RemoveParameters()
                    db.AddParameter("@PurchaseOrderDetailKey", PODkeyReversal)
                    Dim podRow As DataRow = db.ExecuteDataRow("sptPurchaseOrderDetailGetPlat")
                    Dim purchaseDetailReversal As New ASObject
                    purchaseDetailReversal = u.getASObjectFromDataRow(podRow)
                    purchaseDetailReversal("CF") = cf.loadCF(0, u.OverrideNull(purchaseDetailReversal("CustomFieldKey"), 0), , userKey)
                    data("purchaseDetailReversal") = purchaseDetailReversal
                End If


            End If

            Return setResponse()
        End Function

#End Region
#Region "specSheetMethods"
        Public Function getSpecSheetDetail(ByVal request As ASObject) As ASObject

            If Not initRequest(request, , False) Then
                Return response
            End If
            Dim specSheetKey As Int64 = u.OverrideBlank(parms("specSheetKey"), 0, "")


            db.RemoveParameters()
            db.AddParameter("@SpecSheetKey", specSheetKey)
            ' Reads one spec sheet row; the custom fields below depend on its FieldSetKey and
            ' CustomFieldKey columns.
            Dim dRow As DataRow = db.ExecuteDataRow("sptSpecSheetGet")

            Dim cf As New CFManager
            Dim cfArr As New ArrayList
            Dim line As New ASObject
            line = u.getASObjectFromDataRow(dRow)
            ' Custom fields are loaded from the sheet's field set, with a null CustomFieldKey
            ' treated as 0.
            line("CF") = cf.loadCF(dRow("FieldSetKey"), u.OverrideNull(dRow("CustomFieldKey"), 0), , userKey, , False)

            data("spec") = line

            Return setResponse()

        End Function
        Public Function getSpecList(ByVal request As ASObject) As ASObject
            If Not initRequest(request, , False) Then
                Return response
            End If

            Dim entity As String = u.OverrideBlank(parms("entity"), "")
            Dim entityKey As Int64 = u.OverrideBlank(parms("entityKey"), 0, "")


            db.RemoveParameters()
            db.AddParameter("@Entity", entity)
            db.AddParameter("@EntityKey", entityKey)
            dt = db.ExecuteDataTable("sptSpecSheetGetList")

            ' The specifications table is added only when rows came back, so an empty result sends
            ' no such table to the client.
            If db.Populated Then
                addTable(dt, "specifications")
            End If

            setEndTime()

            Return setResponse()

        End Function
        Public Function deleteSpecSheetLink(ByVal request As ASObject) As ASObject

            If Not initRequest(request, , False) Then
                Return response
            End If

            ' access control
            Dim purchaseOrderKey As Int64 = u.OverrideBlank(parms("purchaseOrderKey"), 0, "")
            If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then
                Return setResponseAccessDenied()
            End If

            ' The link removed is the one between this broadcast order, entity "BO", and the given
            ' spec sheet; the order itself is access-checked above.
            Dim specSheetKey As Int64 = u.OverrideBlank(parms("specSheetKey"), 0, "")

            db.RemoveParameters()
            db.AddParameter("@Entity", "BO")
            db.AddParameter("@EntityKey", purchaseOrderKey)
            db.AddParameter("@SpecSheetKey", specSheetKey)
            db.ExecNonQuery("sptSpecSheetLinkDelete")

            Return setResponse()

        End Function
        Public Function linkSpecSheets(ByVal request As ASObject) As ASObject

            If Not initRequest(request, , False) Then
                Return response
            End If

            Dim selectedKeys As String = u.OverrideBlank(parms("selectedKeys"), "")
            Dim purchaseOrderKey As Int64 = u.OverrideBlank(parms("purchaseOrderKey"), 0, "")

            ' selectedKeys is a pipe-separated list; for example "12|0||45" yields four entries,
            ' of which only 12 and 45 are linked because blanks become 0 and are skipped.
            Dim keyArr As String() = Split(selectedKeys, "|")
            Dim key As Int64

            For i = LBound(keyArr) To UBound(keyArr)

                key = u.OverrideBlank(keyArr(i), 0, "")

                If key > 0 Then
                    ' Any existing link for the same sheet and order is deleted first, so
                    ' selecting a sheet that is already linked does not add a second link.
                    db.RemoveParameters()
                    db.AddParameter("@Entity", "BO")
                    db.AddParameter("@EntityKey", purchaseOrderKey)
                    db.AddParameter("@SpecSheetKey", key)
                    db.ExecNonQuery("sptSpecSheetLinkDelete")

                    ' The insert runs after the delete, and the identity is requested, but its
                    ' value is not read or returned here.
                    db.RemoveParameters()
                    db.AddParameter("@SpecSheetKey", SqlDbType.Int, key)
                    db.AddParameter("@Entity", "BO")
                    db.AddParameter("@EntityKey", purchaseOrderKey)
                    db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                    db.AddIdentity()
                    db.ExecNonQuery("sptSpecSheetLinkInsert")
                End If

            Next

            Return setResponse()

        End Function

#End Region

    End Class
End Namespace
