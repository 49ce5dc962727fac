' Handlers for purchase-order records of the insertion-order kind. Each takes a Fluorine ASObject
' request and returns an ASObject response. Every public function first passes the request to
' initRequest and returns the existing response when that fails. It then reads values from parms,
' runs a stored procedure or text query, places rows or tables into data, and finishes with
' setResponse. Several handlers call checkAccess on a vendor company or on the order before any
' database work and return setResponseAccessDenied when it fails. Spec sheet links use the entity
' code "IO" in both the link and unlink handlers, and recipients added by linkRecipients start
' with NotificationSent 0 until setRecipientNotificationSent changes it.
Imports WJAPP.Modules.Purchasing.PurchaseOrder
Imports GALTEVIO.Framework
Imports System.Web

Namespace WJAPP.Modules.Media


	Partial Public Class InsertionOrder
		Inherits GALTEVIO.Framework.RemoteObjectHandler
        Implements GALTEVIO.Framework.IValidation

        ''' <summary>
        ''' Builds four delivery-address lines from the client company of the project given in
        ''' parms("PurchaseOrder")("ProjectKey"). When that key is not above zero, no query runs and
        ''' all four come back as empty strings.
        ''' </summary>
        Public Function copyAddressFromClient(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True) = False Then Return response


            Dim projKey As Long = u.OverrideBlank(parms("PurchaseOrder")("ProjectKey"), 0L)

            Dim DeliverTo1 As String = ""
            Dim DeliverTo2 As String = ""
            Dim DeliverTo3 As String = ""
            Dim DeliverTo4 As String = ""


            If projKey > 0 Then
                ' The inner join to tProject picks the project's client company. The left join to
                ' tAddress keeps the company name even when the company has no default address;
                ' the address columns are then DBNull.
                Dim query As String = "Select c.CompanyName, a.Address1, a.Address2, a.Address3, a.City, a.State, a.PostalCode from tCompany c (nolock) inner join tProject p (nolock) on p.ClientKey = c.CompanyKey "
                query = query & " left outer join tAddress a (nolock) on c.DefaultAddressKey = a.AddressKey"
                query = query & " Where p.ProjectKey = " & projKey

                d.RemoveParameters()

                Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, query)


                ' The lines are assigned only when d.Populated is True; otherwise all four keep
                ' their empty starting values.
                If d.Populated Then
                    DeliverTo1 = dr("CompanyName")

                    DeliverTo2 = u.OverrideNull(dr("Address1"))

                    ' The city line moves up when Address2 is null. With Address2 absent and City
                    ' C, State S, PostalCode P, DeliverTo3 becomes "C, S P" and DeliverTo4 stays
                    ' empty. Address3 is read only when Address2 is present.
                    If Not IsDBNull(dr("Address2")) Then
                        If Not IsDBNull(dr("Address3")) Then
                            ' With Address2 X and Address3 Y this gives "X, Y", and the city line
                            ' then goes to DeliverTo4.
                            DeliverTo3 = dr("Address2") & ", " & dr("Address3")
                        Else
                            DeliverTo3 = dr("Address2")
                        End If

                        DeliverTo4 = u.OverrideNull(dr("City")) & ", " & u.OverrideNull(dr("State")) & " " & u.OverrideNull(dr("PostalCode"))
                    Else
                        DeliverTo3 = u.OverrideNull(dr("City")) & ", " & u.OverrideNull(dr("State")) & " " & u.OverrideNull(dr("PostalCode"))
                    End If

                End If
            End If

            ' All four keys are written on every path past initRequest, so the client receives
            ' them even when the project key was zero or no row was found.
            data("DeliverTo1") = DeliverTo1
            data("DeliverTo2") = DeliverTo2
            data("DeliverTo3") = DeliverTo3
            data("DeliverTo4") = DeliverTo4

            Return setResponse()


        End Function


		''' <summary>
		''' Lists orders for one vendor through sptPurchaseOrderGetVendorListing, after the caller
		''' passes checkAccess on that vendor's tCompany row. Unlike getInsertionOrderVendorList, it
		''' passes no POKind.
		''' </summary>
		Public Function getPurchaseOrderVendorList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If initRequest(request, True) = False Then Return response

			Dim vKey As Long = u.OverrideBlank(parms("VendorKey"), 0L)

			If checkAccess("tCompany", vKey, "", True) = False Then Return setResponseAccessDenied()

			' packageSetup runs only when loaded("loaded") is False; otherwise this call adds no
			' package settings to data.
			If loaded("loaded") = False Then
                Dim category As String = ""
                Dim pageName As String = "adminUserSettings"
                Dim subCategory As String = ""
                Dim type As String = "connectionsPurchaseOrders"

                packageSetup(data, category, pageName, subCategory, type, "")
            End If

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("VendorKey", vKey)

			dt = d.ExecuteDataTable("sptPurchaseOrderGetVendorListing")

			addTable(dt, "purchaseOrders")

			Return setResponse()

		End Function

		''' <summary>
		''' Returns the accrual rows for one order from sptTransactionOrderAccrualGet, run as a
		''' stored procedure, under the key "orderAccrual".
		''' </summary>
		Public Function getOrderAccrual(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

			If initRequest(request, True) = False Then Return response

			Dim pKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0L)

			d.RemoveParameters()
			d.AddParameter("@PurchaseOrderKey", pKey)

			dt = d.ExecuteDataTable(System.Data.CommandType.StoredProcedure, "sptTransactionOrderAccrualGet")

			addTable(dt, "orderAccrual")

			Return setResponse()
		End Function

		''' <summary>
		''' Returns one tCompanyMedia row plus two contact names as a single ASObject under
		''' "companyMedia", not as a table.
		''' </summary>
		Public Function getCompanyMediaDefaults(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
			If initRequest(request, True) = False Then Return response

			Dim CompMedKey As Long = u.OverrideBlank(parms("CompanyMediaKey"), 0L)

			d.RemoveParameters()

			' PublicationContact comes from the user in the media row's VendorContactKey, and
			' PrimaryVendorContact from the vendor company's PrimaryContact user. Because tCompany
			' is inner joined, a media row whose vendor has no company row is not returned.
			Dim query As String = "select cm.*, u2.FirstName + ' ' + u2.LastName AS [PublicationContact] , u.FirstName + ' ' + u.LastName AS [PrimaryVendorContact] "
            query += " from tCompanyMedia cm (nolock) "
            query += " INNER JOIN tCompany c (nolock) ON cm.VendorKey = c.CompanyKey "
            ' The left joins keep the media row when a contact is missing. Under SQL Server's
            ' default null concatenation, the matching name column then comes back null.
            query += " left outer join tUser u (nolock) on c.PrimaryContact = u.UserKey "
            query += " left outer join tUser u2 (nolock) on cm.VendorContactKey = u2.UserKey "
            query += " where cm.CompanyMediaKey = " & CompMedKey

			Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, query)

            Dim companyMedia As com.TheSilentGroup.Fluorine.ASObject = u.getASObjectFromDataRow(dr)

			data.Add("companyMedia", companyMedia)

			setEndTime()
			Return setResponse()
		End Function

        ''' <summary>
        ''' Passes the order key and the CreditCard value from parms to
        ''' sptPurchaseOrderGetVoucherList and returns its rows under "ordervendorinvoices".
        ''' </summary>
        Public Function getOrderVendorInvoices(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If initRequest(request, True) = False Then Return response


            d.RemoveParameters()

            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, , u.OverrideBlank(parms("PurchaseOrderKey"), 0L))
            d.AddParameter("@CreditCard", SqlDbType.Int, , u.OverrideBlank(parms("CreditCard"), 0L))

            dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptPurchaseOrderGetVoucherList")

            addTable(dt, "ordervendorinvoices")

            Return setResponse()
        End Function


        ''' <summary>
        ''' Passes the order key and POKind from parms to sptPurchaseOrderGetInvoiceList and returns
        ''' its rows under "orderclientinvoices".
        ''' </summary>
        Public Function getOrderClientInvoices(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If initRequest(request, True) = False Then Return response


            d.RemoveParameters()

            d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, , u.OverrideBlank(parms("PurchaseOrderKey"), 0L))
            d.AddParameter("@POKind", SqlDbType.Int, , u.OverrideBlank(parms("POKind"), 0L))
            ' @BilledOnVendorInvoices is fixed at 1 rather than taken from the request, so every
            ' caller gets the same setting.
            d.AddParameter("@BilledOnVendorInvoices", SqlDbType.Int, 0, 1)

            dt = d.ExecuteDataTable(CommandType.StoredProcedure, "sptPurchaseOrderGetInvoiceList")

            addTable(dt, "orderclientinvoices")

            Return setResponse()
        End Function

        Public Function getInsertionOrderVendorList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True) = False Then Return response

            Dim vKey As Long = u.OverrideBlank(parms("VendorKey"), 0L)

            If checkAccess("tCompany", vKey, "", True) = False Then Return setResponseAccessDenied()

            If loaded("loaded") = False Then
                Dim category As String = ""
                Dim pageName As String = "adminUserSettings"
                Dim subCategory As String = ""
                Dim type As String = "connectionsInsertionOrders"

                packageSetup(data, category, pageName, subCategory, type, "")
            End If


            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@VendorKey", vKey)
            d.AddParameter("@POKind", 1L)

            dt = d.ExecuteDataTable("sptPurchaseOrderGetVendorListing")

            addTable(dt, "purchaseOrders")

            Return setResponse()

        End Function


        ''' <summary>
        ''' Forwards an order change to the shared PurchaseOrder.POUpdatedRTN with this module's
        ''' company, user and the InsertionOrder kind. On deletion it also sends a "deleted"
        ''' approval-status notification of type InsertionOrder for the same key.
        ''' </summary>
        Private Sub POUpdatedRTN(ByVal POKey As Long, Optional ByVal isDeleted As Boolean = False)

            Call WJAPP.Modules.Purchasing.PurchaseOrder.POUpdatedRTN(companyKey, userKey, POKey, WJAPP.Modules.Purchasing.PurchaseOrder.POKind.InsertionOrder, isDeleted)

            If isDeleted Then
                u.notificationApprovalStatusUpdate(companyKey, userKey, Utilities.NotificationType.InsertionOrder, POKey, "deleted", True)
            End If
        End Sub

        ''' <summary>
        ''' Adjusts an order detail line through sptPurchaseOrderDetailAdjust, which returns two new
        ''' keys: the revised line and its reversal. Each key above zero is reloaded through
        ''' sptPurchaseOrderDetailGetPlat and returned with its custom fields.
        ''' </summary>
        Public Function addRevision(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True) = False Then Return response


            Dim revision As com.TheSilentGroup.Fluorine.ASObject = parms("revision")
            Dim originalDetailKey As Long = u.OverrideBlank(revision("PurchaseOrderDetailKey"), 0L)
            Dim revisionKey As Long = u.OverrideBlank(revision("MediaRevisionReasonKey"), 0L)
            Dim qty As Double = u.OverrideBlank(revision("Quantity"), 0R, "", 2)
            Dim unitCost As Double = u.OverrideBlank(revision("UnitCost"), 0R, "", 2)
            Dim markup As Double = u.OverrideBlank(revision("Markup"), 0R, "", 4)
            Dim totalCost As Double = u.OverrideBlank(revision("TotalCost"), 0R, "", 2)
            Dim grossAmount As Double = u.OverrideBlank(revision("GrossAmount"), 0R, "", 2)
            Dim billableCost As Double = u.OverrideBlank(revision("BillableCost"), 0R, "", 2)

            Dim detailKey As Long = 0L
            Dim detailKeyReversal As Long = 0L

            d.RemoveParameters()
            d.AddParameter("@PurchaseOrderDetailKey", SqlDbType.Int, , u.DBValue(originalDetailKey))
            d.AddParameter("@MediaRevisionReasonKey", SqlDbType.Int, , revisionKey)
            d.AddParameter("@Quantity", SqlDbType.Decimal, , u.DBValue(qty))
            d.AddParameter("@UnitCost", SqlDbType.Money, , u.DBValue(unitCost))
            d.AddParameter("@Markup", SqlDbType.Decimal, , u.DBValue(markup))
            d.AddParameter("@TotalCost", SqlDbType.Money, , u.DBValue(totalCost))
            d.AddParameter("@BillableCost", SqlDbType.Money, , u.DBValue(billableCost))
            d.AddParameter("@GrossAmount", SqlDbType.Money, , u.DBValue(grossAmount))
            d.AddParameter("@SpotDate", SqlDbType.SmallDateTime, , DBNull.Value)
            ' Both new keys come back through output parameters. The names given here must match
            ' those later passed to d.GetIdentity, including "oIdentityReversal" without the @
            ' prefix.
            d.AddIdentity("@oIdentity")
            d.AddParameter("oIdentityReversal", SqlDbType.Int, ParameterDirection.Output)
            d.ExecNonQuery("sptPurchaseOrderDetailAdjust")

            ' Only return values -1, -2 and -3 add an error, as "-201", "-202" and "-203" on
            ' "row". Any other negative value adds no error, no detail data and no revised key.
            If d.ReturnValue < 0 Then
                If d.ReturnValue = -1 Then appendError("-201", "row")
                If d.ReturnValue = -2 Then appendError("-202", "row")
                If d.ReturnValue = -3 Then appendError("-203", "row")
            Else
                detailKey = d.GetIdentity("@oIdentity")
                detailKeyReversal = d.GetIdentity("oIdentityReversal")

                ' RevisedPurchaseOrderDetailKey holds the key of the line that was adjusted, not
                ' either new key, so the client can find the row being replaced.
                data("RevisedPurchaseOrderDetailKey") = originalDetailKey

                Dim CFO As New GALTEVIO.Framework.CFManager()

                ' A zero key leaves "purchaseDetail" unset, so the client must allow for it being
                ' absent.
                If detailKey > 0 Then

                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderDetailKey", detailKey)
                    Dim dr As DataRow = d.ExecuteDataRow("sptPurchaseOrderDetailGetPlat")

                    Dim detail As New com.TheSilentGroup.Fluorine.ASObject

                    detail = u.getASObjectFromDataRow(dr)
                    ' Custom fields are loaded with field set 0 and the row's CustomFieldKey, the
                    ' same way as for the reversal row below.
                    detail("CF") = CFO.loadCF(0, u.OverrideNull(detail("CustomFieldKey"), 0L), , Me.userKey)

                    data("purchaseDetail") = detail
                End If

                ' The reversal row is loaded exactly like the revised row and returned under
                ' "purchaseDetailReversal"; a zero key leaves that entry unset.
                If detailKeyReversal > 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderDetailKey", detailKeyReversal)
                    Dim dr As DataRow = d.ExecuteDataRow("sptPurchaseOrderDetailGetPlat")

                    Dim detail As New com.TheSilentGroup.Fluorine.ASObject

                    detail = u.getASObjectFromDataRow(dr)
                    detail("CF") = CFO.loadCF(0, u.OverrideNull(detail("CustomFieldKey"), 0L), , Me.userKey)

                    data("purchaseDetailReversal") = detail
                End If

            End If

            Return setResponse()

        End Function

        ''' <summary>
        ''' Loads one spec sheet by key through sptSpecSheetGet and returns it under "spec", with
        ''' its custom fields attached as "CF".
        ''' </summary>
        Public Function getSpecSheetDetail(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True) = False Then Return response

            Dim SpecSheetKey As Long = u.OverrideBlank(parms("specSheetKey"), 0L)

            d.RemoveParameters()
            d.AddParameter("@SpecSheetKey", SpecSheetKey)

            Dim dr As DataRow = d.ExecuteDataRow("sptSpecSheetGet")

            '** Custom Fields
            Dim CFO As New GALTEVIO.Framework.CFManager()

            Dim spec As New com.TheSilentGroup.Fluorine.ASObject

            spec = u.getASObjectFromDataRow(dr)
            ' Unlike addRevision, the field set comes from the row's FieldSetKey, converted with
            ' CType. The CustomFieldKey goes through u.OverrideNull with 0L.
            spec("CF") = CFO.loadCF(CType(dr("FieldSetKey"), Long), u.OverrideNull(dr("CustomFieldKey"), 0L), , Me.userKey)

            data("spec") = spec

            Return setResponse()

        End Function

        ''' <summary>
        ''' Lists spec sheets for whatever entity code and key the client sends.
        ''' </summary>
        Public Function getSpecList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If initRequest(request, True) = False Then Return response


            Dim entity As String = u.OverrideBlank(parms("entity"), "")
            Dim entityKey As Long = u.OverrideBlank(parms("entityKey"), 0L)

            d.RemoveParameters()
            d.AddParameter("@Entity", entity)
            d.AddParameter("@EntityKey", entityKey)

            dt = d.ExecuteDataTable("sptSpecSheetGetList")

            ' When d.Populated is False, no "specifications" table is added, so the client may
            ' receive no such key.
            If d.Populated Then addTable(dt, "specifications")

            setEndTime()
            Return setResponse()


        End Function


        ''' <summary>
        ''' Removes one spec sheet from an order under the entity code "IO", the same code
        ''' linkSpecSheets writes. The two must stay in step, or unlinking will miss the rows linked
        ''' there.
        ''' </summary>
        Public Function deleteSpecSheetLink(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True) = False Then Return response


            Dim poKey As Long = u.OverrideBlank(parms("purchaseOrderKey"), 0L)
            Dim ssKey As Long = u.OverrideBlank(parms("specSheetKey"), 0L)

            d.RemoveParameters()
            d.AddParameter("@Entity", "IO")
            d.AddParameter("@EntityKey", poKey)
            d.AddParameter("@SpecSheetKey", ssKey)
            d.ExecNonQuery("sptSpecSheetLinkDelete")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Links each spec sheet in a pipe-separated key list to the order under entity "IO". For
        ''' "5|9", the delete-and-insert pair runs twice, once for 5 and once for 9.
        ''' </summary>
        Public Function linkSpecSheets(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If initRequest(request, True) = False Then Return response


            Dim selectedKeys As String = u.OverrideBlank(parms("selectedKeys"), "")
            Dim poKey As Long = u.OverrideBlank(parms("purchaseOrderKey"), 0L)


            Dim arrayOfIDs() As String = Split(selectedKeys, "|") ' Notice this is a string
            Dim id As Long
            For Each e As String In arrayOfIDs


                id = u.OverrideBlank(e, 0L)

                ' Pieces whose value is not above zero are skipped, and no procedure runs for
                ' them.
                If id > 0 Then

                    ' sptSpecSheetLinkDelete runs for the same entity, order key and sheet before
                    ' the insert. Selecting an already linked sheet again therefore still goes
                    ' through one delete and one insert.
                    d.RemoveParameters()
                    d.AddParameter("@Entity", "IO")
                    d.AddParameter("@EntityKey", poKey)
                    d.AddParameter("@SpecSheetKey", id)
                    d.ExecNonQuery("sptSpecSheetLinkDelete")

                    d.RemoveParameters()
                    d.AddParameter("@SpecSheetKey", SqlDbType.Int, id)
                    d.AddParameter("@Entity", "IO")
                    d.AddParameter("@EntityKey", poKey)
                    d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                    d.AddIdentity("@oIdentity")
                    d.ExecNonQuery("sptSpecSheetLinkInsert")

                End If
            Next

            Return setResponse()


        End Function

        ''' <summary>
        ''' Fetches active billing contacts of one vendor, after checkAccess on that vendor. It
        ''' builds a fresh RemoteObjectRequest with this handler's company and user and calls the
        ''' shared Lookup.contact handler.
        ''' </summary>
        Public Function getContactList(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If initRequest(request, True) = False Then Return response

            Dim vKey As Long = u.OverrideBlank(parms("vendorKey"), 0L)

            If checkAccess("tCompany", vKey, "", True) = False Then Return setResponseAccessDenied()

            Dim rddRed As New GALTEVIO.Framework.RemoteObjectRequest(Me.companyKey, Me.userKey)

            Dim lookupobj As New GALTEVIO.Framework.CommonFunctions.Lookup
            rddRed.addParam("searchMode", "billingContacts")
            rddRed.addParam("restictCompanyKey", vKey)
            rddRed.addParam("activeOnly", True)
            Dim responsestring As com.TheSilentGroup.Fluorine.ASObject = lookupobj.contact(rddRed)
            ' Only the "table" entry of the lookup's data is copied, written straight into
            ' response("data") under "vendorContacts". When the lookup returns Nothing, that key
            ' is simply absent.
            If responsestring IsNot Nothing Then
                response("data")("vendorContacts") = responsestring("data")("table")
            End If

            setEndTime()
            Return setResponse()

        End Function

        ''' <summary>
        ''' Removes one user from an order's recipients in tPurchaseOrderUser, after checkAccess on
        ''' the tPurchaseOrder row.
        ''' </summary>
        Public Function deleteRecipient(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True) = False Then Return response

            Dim IOKey As Long = u.OverrideBlank(parms("purchaseOrderKey"), 0L)

            If checkAccess("tPurchaseOrder", IOKey, "", True) = False Then Return setResponseAccessDenied()

            Dim uKey As Long = u.OverrideBlank(parms("userKey"), 0L)

            Dim sql As String = "delete tPurchaseOrderUser where PurchaseOrderKey = " & IOKey & " and UserKey = " & uKey

            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sql, True)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Sets NotificationSent on one order and user row to the value from parms. linkRecipients
        ''' inserts rows with 0, so this is where the flag changes.
        ''' </summary>
        Public Function setRecipientNotificationSent(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If initRequest(request, True) = False Then Return response

            Dim IOKey As Long = u.OverrideBlank(parms("purchaseOrderKey"), 0L)
            Dim uKey As Long = u.OverrideBlank(parms("userKey"), 0L)
            Dim notifSent As Long = u.OverrideBlank(parms("notificationSent"), 0L)

            Dim sql As String = "update tPurchaseOrderUser set NotificationSent = " & notifSent & " where PurchaseOrderKey = " & IOKey & " and UserKey = " & uKey

            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sql, True)

            Return setResponse()

        End Function

        ''' <summary>
        ''' Adds each user in a pipe-separated key list as a recipient of the order, after
        ''' checkAccess on it. Pieces not above zero are skipped, and each added user starts with
        ''' NotificationSent 0.
        ''' </summary>
        Public Function linkRecipients(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If initRequest(request, True) = False Then Return response

            Dim IOKey As Long = u.OverrideBlank(parms("purchaseOrderKey"), 0L)

            If checkAccess("tPurchaseOrder", IOKey, "", True) = False Then Return setResponseAccessDenied()

            Dim selectedKeys As String = u.OverrideBlank(parms("selectedKeys"), "")

            Dim arrayOfIDs() As String = Split(selectedKeys, "|") ' Notice this is a string
            Dim id As Long
            For Each e As String In arrayOfIDs

                id = u.OverrideBlank(e, 0L)

                If id > 0 Then

                    d.RemoveParameters()
                    d.AddParameter("@PurchaseOrderKey", IOKey)
                    d.AddParameter("@UserKey", id)
                    d.AddParameter("@NotificationSent", 0L)

                    d.ExecNonQuery("sptPurchaseOrderUserInsert")

                End If
            Next

            Return setResponse()

        End Function

    End Class
End Namespace
