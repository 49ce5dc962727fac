' Server-side handlers on the PurchaseOrder class, each taking an ASObject request from a remote
' client and returning an ASObject response. Every public handler first calls initRequest and
' returns the bare response if it fails, then reads its inputs from parms. It clears and refills
' the parameter list of the shared data object d, runs inline SQL or a stored procedure, places
' results in data or as named tables, and ends with setResponse. The handlers cover delivery
' addresses, vendor PO listings, links from PO lines to estimate expenses, order accrual, spec
' sheet links, and PO recipients. sendNotifications relies on getRecipients for its recipient rows
' and on getReportFile for the emailed attachment.
Imports System.Data.SqlClient
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.CommonFunctions
Imports GALTEVIO.Framework.DateFunctions
Imports GALTEVIO.Framework.SearchFiltersV1
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Reporting
Imports System.Web.HttpContext
Imports GALTEVIO.Reports

Namespace WJAPP.Modules.Purchasing
Partial Public Class PurchaseOrder
    Inherits RemoteObjectHandler
    Implements IValidation

    ''' <summary>
    ''' Fills the four DeliverTo lines from the address of the project's billing contact. Example:
    ''' with Address2 and Address3 both set, DeliverTo3 is "Address2, Address3" and DeliverTo4 is
    ''' "City, State PostalCode". With Address2 null, the city line moves up to DeliverTo3,
    ''' DeliverTo4 stays empty, and Address3 is not used.
    ''' </summary>
    Function copyAddressFromContact(request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        ' ProjectKey comes from the nested PurchaseOrder object. A blank value becomes 0, and then
        ' no query runs and the DeliverTo fields are left as they were.
        Dim lProjectKey As Long = OverrideBlank(parms("PurchaseOrder")("ProjectKey"), 0, "")
        Dim companyName As String = ""
        Dim a1 As String = ""
        Dim a2 As String = ""
        Dim a3 As String = ""

        ' Parameters from any earlier call on the shared d must be cleared before adding this one.
        d.RemoveParameters(False)
        d.AddParameter("@lHeaderProjectKey", lProjectKey)
        Try
            If lProjectKey > 0 Then
                Dim sqlCmd As String = " Select u.FirstName  + ' ' + u.LastName as CompanyName, a.Address1, a.Address2, a.Address3, a.City, a.State, a.PostalCode"
                sqlCmd += " from tProject p (nolock)"
                sqlCmd += " inner join tUser u (nolock) on u.UserKey = p.BillingContact"
                sqlCmd += " inner join tAddress a (nolock) on a.AddressKey = u.AddressKey"
                sqlCmd += " where p.ProjectKey = @lHeaderProjectKey"
                Dim row As DataRow = d.ExecuteDataRow(CommandType.Text, sqlCmd)
                If d.Populated Then
                    companyName = row.Item("CompanyName")
                    a1 = OverrideNull(row.Item("Address1"))
                    If Not IsDBNull(row.Item("Address2")) Then
                        If Not IsDBNull(row.Item("Address3")) Then
                            a2 = row.Item("Address2") & ", " & row.Item("Address3")
                        Else
                            a2 = row.Item("Address2")
                        End If
                        a3 = OverrideNull(row.Item("City")) + ", " + OverrideNull(row.Item("State")) + " " + OverrideNull(row.Item("PostalCode"))
                    Else
                        a2 = OverrideNull(row.Item("City")) + ", " + OverrideNull(row.Item("State")) + " " + OverrideNull(row.Item("PostalCode"))
                    End If
                End If
                ' When no row is found, an error is appended, but the DeliverTo assignments below
                ' still run, so all four lines are set to empty strings.
                If row Is Nothing Then
                    '--- no contact found for project
                    appendError("No Personal Work Address Found", "copyAddressFromContact")
                End If

                data("DeliverTo1") = companyName
                data("DeliverTo2") = a1
                data("DeliverTo3") = a2
                data("DeliverTo4") = a3
            End If
        Catch ex As Exception
            ' Any exception, including one raised while reading the row, becomes an appended
            ' error, and a response is still returned.
            appendError(ex.Message, "row")
        End Try

        Return setResponse()

    End Function

    ''' <summary>
    ''' Lists purchase orders for one vendor company, but only after checkAccess on tCompany passes.
    ''' The result goes out as the purchaseOrders table.
    ''' </summary>
    Function getPurchaseOrderVendorList(request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim VendorKey As Long = OverrideBlank(parms("VendorKey"), 0, "")
        If Not checkAccess("tCompany", VendorKey) Then Return setResponseAccessDenied()

        ' Package setup runs only when the client's loaded flag is not set, so it is skipped on
        ' later refreshes of the same screen.
        If Not loaded("loaded") Then
            packageSetup(data, "", "adminUserSettings", "", "connectionsPurchaseOrders")
        End If

        '------------------------------------------------------------------------------------------------
        ' Purchase Order Listing: load PO table
        '------------------------------------------------------------------------------------------------
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        d.AddParameter("@VendorKey", VendorKey)
        dt = d.ExecuteDataTable("sptPurchaseOrderGetVendorListing")

        addTable(dt, "purchaseOrders")

        Return setResponse()

    End Function

    ''' <summary>
    ''' Removes every estimate-expense link for the given PO detail line. A negative ReturnValue
    ''' from d is reported as a failure.
    ''' </summary>
    Function unlinkEstimate(request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response
        Dim PurchaseOrderDetailKey As Long = OverrideBlank(parms("PurchaseOrderDetailKey"), 0, "")
        Try
            d.RemoveParameters(False)
            d.AddParameter("@purchaseOrderDetailKey", PurchaseOrderDetailKey)
            Dim sSQL As String = "DELETE FROM tEstimateTaskExpenseOrder WHERE PurchaseOrderDetailKey = @purchaseOrderDetailKey"
            d.ExecScalar(CommandType.Text, sSQL)
            If d.ReturnValue < 0 Then
                appendError("Error unlinking the estimate from the PO line", "row")
            End If
        Catch ex As Exception
            appendError(ex.Message + " ", "row")
        End Try
        Return setResponse()
    End Function

    ''' <summary>
    ''' The INSERT gives no column list, so the table's column order must be estimate task expense
    ''' key first, then PO detail key. No check for an existing pair is made here.
    ''' </summary>
    Function linkEstimate(request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response
        Dim PurchaseOrderDetailKey As Long = OverrideBlank(parms("PurchaseOrderDetailKey"), 0, "")
        Dim EstimateTaskExpenseKey As Long = OverrideBlank(parms("EstimateTaskExpenseKey"), 0, "")
        Try
            d.RemoveParameters(False)
            d.AddParameter("@purchaseOrderDetailKey", PurchaseOrderDetailKey)
            d.AddParameter("@estimateTaskExpenseKey", EstimateTaskExpenseKey)
            Dim sSQL As String = "INSERT INTO tEstimateTaskExpenseOrder VALUES (@estimateTaskExpenseKey, @purchaseOrderDetailKey)"
            d.ExecScalar(CommandType.Text, sSQL)
            If d.ReturnValue < 0 Then
                appendError("Error linking the estimate to the PO line", "row")
            End If
        Catch ex As Exception
            appendError(ex.Message + " ", "row")
        End Try
        Return setResponse()
    End Function

    ''' <summary>
    ''' Returns the accrual rows for one purchase order as the orderAccrual table.
    ''' </summary>
    Function getOrderAccrual(request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response
        Dim PurchaseOrderKey As Long = OverrideBlank(parms("PurchaseOrderKey"), 0, "")
        '---------------------------------------------------------------------------
        d.RemoveParameters(False)
        d.AddParameter("@PurchaseOrderKey", PurchaseOrderKey)
        Dim dt As DataTable = d.ExecuteDataTable(CommandType.StoredProcedure, "sptTransactionOrderAccrualGet")
        '-----------------------------------------------------------------------------
        addTable(dt, "orderAccrual")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Loads one spec sheet as an ASObject and attaches its custom field values under the CF key,
    ''' keyed by the row's FieldSetKey and CustomFieldKey.
    ''' </summary>
    Function getSpecSheetDetail(request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim SpecSheetKey As Long = OverrideBlank(parms("specSheetKey"), 0, "")
        d.RemoveParameters(False)
        d.AddParameter("@SpecSheetKey", SpecSheetKey)
        Dim dr As DataRow = d.ExecuteDataRow("sptSpecSheetGet")

        Dim cfm As New CFManager
        Dim cf As ArrayList = New ArrayList
        Dim cfo As New ASObject
        '-------------------------------------------------------------------------------------------------
        cfo = getASObjectFromDataRow(dr)
        ' A null CustomFieldKey is passed as 0.
        cfo.Item("CF") = cfm.loadCF(dr("FieldSetKey"), OverrideNull(dr("CustomFieldKey"), 0), , userKey)
        data("spec") = cfo

        Return setResponse()
    End Function

    ''' <summary>
    ''' Lists the spec sheets linked to any entity type and key. The specifications table is added
    ''' only when rows exist, so an empty result sends no table at all.
    ''' </summary>
    Function getSpecList(request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim Entity As String = OverrideBlank(parms("entity"), "")
        Dim EntityKey As Long = OverrideBlank(parms("entityKey"), 0, "")
        d.RemoveParameters(False)
        d.AddParameter("@Entity", Entity)
        d.AddParameter("@EntityKey", EntityKey)
        dt = d.ExecuteDataTable("sptSpecSheetGetList")
        If d.Populated Then
            addTable(dt, "specifications")
        End If

        setEndTime()

        Return setResponse()
    End Function

    ''' <summary>
    ''' The entity is fixed to "PO", so this removes only the link between this purchase order and
    ''' this spec sheet.
    ''' </summary>
    Function deleteSpecSheetLink(request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim lEntityKey As Long = OverrideBlank(parms("purchaseOrderKey"), 0, "")
        Dim lSpecSheetKey As Long = OverrideBlank(parms("specSheetKey"), 0, "")
        d.RemoveParameters(False)
        d.AddParameter("@Entity", "PO")
        d.AddParameter("@EntityKey", lEntityKey)
        d.AddParameter("@SpecSheetKey", lSpecSheetKey)
        d.ExecNonQuery("sptSpecSheetLinkDelete")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Links spec sheets to a purchase order from a pipe-separated key list. Example: "12||15"
    ''' splits into "12", "", and "15". The blank entry becomes 0 and is skipped, so sheets 12 and
    ''' 15 are linked.
    ''' </summary>
    Function linkSpecSheets(request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim sSelectedKeys As String = OverrideBlank(parms("selectedKeys"), "")
        Dim lPurchaseOrderKey As Long = OverrideBlank(parms("purchaseOrderKey"), 0, "")

        Dim aKeys() As String = Split(sSelectedKeys, "|")
        Dim aKey As Object
        For aKey = LBound(aKeys) To UBound(aKeys)
            Dim lFileKey As Long = OverrideBlank(aKeys(aKey), 0, "")
            If lFileKey > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@Entity", "PO")
                d.AddParameter("@EntityKey", lPurchaseOrderKey)
                d.AddParameter("@SpecSheetKey", lFileKey)
                ' Any existing link is deleted first, so selecting an already linked sheet again
                ' replaces its link instead of adding a second one.
                d.ExecNonQuery("sptSpecSheetLinkDelete")

                d.RemoveParameters(False)
                d.AddParameter("@SpecSheetKey", SqlDbType.Int, lFileKey)
                d.AddParameter("@Entity", "PO")
                d.AddParameter("@EntityKey", lPurchaseOrderKey)
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptSpecSheetLinkInsert")
            End If
        Next

        Return setResponse()

    End Function

    ''' <summary>
    ''' Delegates to Lookup.contact using a new request for the same company and user. The search is
    ''' limited to active billing contacts of the vendor company, and the lookup's table is copied
    ''' into response data as vendorContacts.
    ''' </summary>
    Function getContactList(ByVal request As ASObject) As ASObject

        If Not (initRequest(request)) Then Return response

        Dim vendorResponse As ASObject
        Dim vendorKey As Long = OverrideBlank(parms.Item("vendorKey"), 0, "")

        Dim rrequest As New RemoteObjectRequest(companyKey, userKey)
        Dim rLookup As New CommonFunctions.Lookup()
        rrequest.addParam("searchMode", "billingContacts")
        rrequest.addParam("restictCompanyKey", vendorKey)
        rrequest.addParam("activeOnly", True)

        vendorResponse = rLookup.contact(rrequest)
        If vendorResponse IsNot Nothing Then
            response("data")("vendorContacts") = vendorResponse("data")("table")
        End If
        setEndTime()
        Return setResponse()
    End Function
    ''' <summary>
    ''' Removes one recipient from a purchase order after checkAccess. The userKey parameter here
    ''' names the recipient, not the session's userKey field.
    ''' </summary>
    Function deleteRecipient(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim purchaseOrderKey As Long = OverrideBlank(parms.Item("purchaseOrderKey"), 0, "")
        If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()

        Dim localUserKey As Long = OverrideBlank(parms.Item("userKey"), 0, "")

        d.RemoveParameters(False)
        d.AddParameter("@purchaseOrderKey", purchaseOrderKey)
        d.AddParameter("@localUserKey", localUserKey)

        Dim sql As String = "delete tPurchaseOrderUser where PurchaseOrderKey = @purchaseOrderKey and UserKey = @localUserKey"
        d.ExecNonQuery(CommandType.Text, sql, True)

        Return setResponse()
    End Function
    ''' <summary>
    ''' Writes the given NotificationSent value for one purchase order and recipient pair, with a
    ''' blank value becoming 0.
    ''' </summary>
    Function setRecipientNotificationSent(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim purchaseOrderKey As Long = OverrideBlank(parms.Item("purchaseOrderKey"), 0, "")
        Dim localUserKey As Long = OverrideBlank(parms.Item("userKey"), 0, "")
        Dim notificationSent As Long = OverrideBlank(parms.Item("notificationSent"), 0, "")

        d.RemoveParameters(False)
        d.AddParameter("@notificationSent", notificationSent)
        d.AddParameter("@purchaseOrderKey", purchaseOrderKey)
        d.AddParameter("@localUserKey", localUserKey)
        Dim sql As String = "update tPurchaseOrderUser set NotificationSent = @notificationSent"
        sql += " where PurchaseOrderKey = @purchaseOrderKey and UserKey = @localUserKey"
        d.ExecNonQuery(CommandType.Text, sql, True)

        Return setResponse()
    End Function
    ''' <summary>
    ''' Adds each positive key from the pipe-separated list as a recipient with NotificationSent set
    ''' to 0. Unlike linkSpecSheets, no delete runs first.
    ''' </summary>
    Public Function linkRecipients(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim purchaseOrderKey As Long = OverrideBlank(parms.Item("purchaseOrderKey"), 0, "")
        If Not checkAccess("tPurchaseOrder", purchaseOrderKey) Then Return setResponseAccessDenied()

        Dim selectedKeys As String = OverrideBlank(parms.Item("selectedKeys"), "")

        Dim ids() As String = Split(selectedKeys, "|")
        Dim myId As Object

        For myId = LBound(ids) To UBound(ids)

            Dim lId As Long = OverrideBlank(ids(myId), 0, "")
            If lId > 0 Then

                d.RemoveParameters(False)
                d.AddParameter("@PurchaseOrderKey", purchaseOrderKey)
                d.AddParameter("@UserKey", lId)
                d.AddParameter("@NotificationSent", 0)
                d.ExecNonQuery("sptPurchaseOrderUserInsert")

            End If

        Next

        Return setResponse()

    End Function

    ''' <summary>
    ''' Emails the purchase order to every recipient whose NotificationSent is 0 and whose email is
    ''' not blank. It uses the client's Recipients array when given, otherwise the rows from
    ''' getRecipients. Each sent recipient is marked in its row and in tPurchaseOrderUser, so a
    ''' second call skips it.
    ''' </summary>
    Public Function sendNotifications(ByVal request As ASObject) As ASObject
        If Not (initRequest(request)) Then Return response

        Dim PO As ASObject = parms.Item("PurchaseOrder")
        Dim poKey As Long = CType(PO.Item("PurchaseOrderKey"), Long)
        Dim PONumber As String = CType(PO.Item("PurchaseOrderNumber"), String)
        ' Built for the sending user. Its email becomes the From address, with the SystemEmail
        ' preference used when that email is blank.
        Dim r As New Rights(userKey, True) 'NOTE: Must get sender's information
        Dim recipients As System.Array
        If parms.Item("Recipients") IsNot Nothing Then
            recipients = CType(parms.Item("Recipients"), System.Array)
        Else
            recipients = getRecipients(poKey)
        End If
        ' Each element is read as a DataRow, which is the type getRecipients returns.
        For Each recipient As System.Data.DataRow In recipients
            If (OverrideBlank(recipient("NotificationSent"), 0, "") = 0 And OverrideBlank(recipient("Email")).ToString.Length > 0) Then
                ' A report file limited to this recipient is generated before processEmailPage is
                ' checked. It is generated even when the mail is not sent.
                Dim sFileName As String = HttpContext.Current.Server.MapPath("report_files/" + getReportFile(request, poKey, recipient("UserKey")))

                Dim mail As New EmailV2(companyKey, userKey)

                With mail
                    Dim metadata As New ASObject()
                    metadata("poNumber") = PONumber
                    metadata("poDescription") = PO("Description")
                    ' Nothing is sent or marked unless processEmailPage returns a value above 0
                    ' for this PO and metadata.
                    If .processEmailPage(EmailV2.EmailType.PurchaseOrder, poKey, metadata) > 0 Then
                        .addTo(recipient("Email"), recipient("UserName"))
                        ' The localized subject prefix is followed by the PO number.
                        .subject = .localizeSubject("|36829|Order: |", EmailV2.EmailType.PurchaseOrder) & PONumber
                        .from = OverrideBlank(r.Email, OverrideBlank(r.Pref("SystemEmail")))
                        .addAttachment(sFileName)
                        .sendMail()
                        ' Setting the flag on the row lets the recipients array returned below
                        ' show which ones were just sent.
                        recipient("NotificationSent") = 1
                        d.RemoveParameters(False)
                        d.AddParameter("@PurchaseOrderKey", poKey)
                        d.AddParameter("@UserKey", recipient("UserKey"))
                        Dim sqlCmd As String = "update tPurchaseOrderUser set NotificationSent = 1 "
                        sqlCmd += " where PurchaseOrderKey = @PurchaseOrderKey and UserKey = @UserKey"
                        d.ExecNonQuery(CommandType.Text, sqlCmd, True)
                    End If
                End With
            End If
        Next
        ' The array is set directly on response rather than in data, so the client reads it at the
        ' top level.
        response.Item("recipients") = recipients
        Return setResponse()
    End Function

    ''' <summary>
    ''' Runs the recipient list procedure into the shared dt field and copies its rows into an array
    ''' of DataRow objects for sendNotifications.
    ''' </summary>
    Private Function getRecipients(ByVal POKey As Long) As System.Array
        Dim aRecipientList As New ArrayList
        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", POKey)
        dt = d.ExecuteDataTable("sptPurchaseOrderUserGetList")
        For Each r As DataRow In dt.Rows
            aRecipientList.Add(r)
        Next
        Return aRecipientList.ToArray
    End Function
    ''' <summary>
    ''' Replaces a purchase order's whole recipient list. All existing links are deleted, then each
    ''' EmailToList entry is inserted with its own UserKey and NotificationSent. An empty list
    ''' leaves the order with no recipients.
    ''' </summary>
    Public Function updateRecipients(ByVal req As ASObject) As ASObject
        If Not (initRequest(req)) Then Return response
        Dim emailTo As System.Array = parms.Item("EmailToList")
        Dim activityKey As Long = OverrideBlank(parms.Item("ActivityKey"), 0, "")

        d.RemoveParameters()
        ' ActivityKey from the client is used as the purchase order key for both the delete and
        ' the inserts.
        d.AddParameter("@PurchaseOrderKey", activityKey)
        d.ExecNonQuery("sptPurchaseOrderUserLinkDelete")

        If emailTo.Length > 0 Then
            Dim i As Long
            For i = 0 To emailTo.Length - 1
                Dim to_item As ASObject = emailTo(i)

                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, activityKey)
                d.AddParameter("@UserKey", SqlDbType.Int, OverrideBlank(to_item.Item("UserKey"), 0, ""))
                d.AddParameter("@NotificationSent", SqlDbType.Bit, OverrideBlank(to_item.Item("NotificationSent"), 0, ""))
                d.ExecNonQuery("sptPurchaseOrderUserInsert")

            Next
        End If
        Return setResponse()
    End Function
    ''' <summary>
    ''' Runs the standard purchase order report for the given key and returns the generated file
    ''' name. NotificationUserKey is set only when restrictUserKey is above 0, and IsEmail and
    ''' MediaWorksheetKey default to 0.
    ''' </summary>
    Private Function getReportFile(ByVal request As ASObject, ByVal key As String, Optional ByVal restrictUserKey As Long = 0, Optional ByVal isEmail As Long = 0, Optional ByVal mediaWorksheetKey As Long = 0) As String

        Dim invc As New StandardReports.PurchasingPurchaseOrder
        Dim params As New ASObject
        params("PurchaseOrderKeys") = key
        If restrictUserKey > 0 Then params("NotificationUserKey") = restrictUserKey
        params("IsEmail") = isEmail
        params("MediaWorksheetKey") = mediaWorksheetKey
        ' This overwrites the caller's request parameters, so in sendNotifications the same
        ' request object carries a fresh parameter set for each recipient's report.
        request("parameters") = params
        Dim invcResult As ASObject = invc.run(request)
        Return invcResult("fileName")
    End Function

End Class
End Namespace
