' Manages the users linked to a purchase order as notification recipients, emails them the order
' report, and saves EDI orders. Links are rows in tPurchaseOrderUser keyed by purchase order and
' user, each with a NotificationSent flag. linkRecipients and updateRecipients write these rows
' and getRecipients reads them. sendNotifications mails each unsent recipient a report built for
' that user and then sets the flag. Each public method first calls initRequest and returns the
' current response unchanged when it fails. UpdateEDI chains updateAddData, updateDetail for each
' line and, for approved orders, approve.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.CommonFunctions
Imports Google.Dfa.RE2
Imports WJAPI.LaborTimeAPI
Imports WJAPI.LaborTimeAPI.Exceptions

Namespace WJAPP.Modules.Media
Partial Public Class BroadcastOrder
    Inherits RemoteObjectHandler
    Implements IValidation

#Region "Public Methods"

#Region "PO Recipients"

    ''' <summary>
    ''' Returns the vendor company's active billing contacts by passing a billingContacts search to
    ''' Lookup.contact, restricted to that company.
    ''' </summary>
    Public Function getContactList(ByVal request As ASObject) As ASObject
        If Not initRequest(request, True) Then Return response
        ' A blank vendorKey becomes 0, which checkAccess then judges like any other key.
        Dim VendorKey As Long = u.OverrideBlank(parms("vendorKey"), 0, "")
        If Not checkAccess("tCompany", VendorKey) Then Return setResponseAccessDenied()
        Dim bc As ASObject
        Dim bcReq = New RemoteObjectRequest(companyKey, userKey)
        Dim lu = New Lookup
        bcReq.addParam("searchMode", "billingContacts")
        bcReq.addParam("restictCompanyKey", VendorKey)
        bcReq.addParam("activeOnly", True)
        bc = lu.contact(bcReq)
        ' When the lookup returns Nothing, vendorContacts is left unset and the call still
        ' succeeds.
        If bc IsNot Nothing Then response("data")("vendorContacts") = bc("data")("table")
        setEndTime()
        Return setResponse()
    End Function

    Public Function deleteRecipient(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim POKey As Long = u.OverrideBlank(parms("purchaseOrderKey"), 0, "")
        If Not checkAccess("tPurchaseOrder", POKey) Then Return setResponseAccessDenied()
        Dim recipientUserKey As Long = u.OverrideBlank(parms("userKey"), 0, "")
        Dim sqlStr As String
        ' A blank userKey becomes 0, so the delete only matches a link whose UserKey is 0.
        sqlStr = "delete tPurchaseOrderUser where PurchaseOrderKey = " & POKey & " and UserKey = " & recipientUserKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sqlStr)
        Return setResponse()
    End Function

    Public Function setRecipientNotificationSent(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim POKey As Long = u.OverrideBlank(parms("purchaseOrderKey"), 0, "")
        Dim recipientUserKey As Long = u.OverrideBlank(parms("userKey"), 0, "")
        Dim NotificationSent As Long = u.OverrideBlank(parms("notificationSent"), 0, "")
        Dim sqlStr As String
        ' The flag takes the value passed; an omitted notificationSent becomes 0, marking the
        ' recipient unsent so sendNotifications will mail them again.
        sqlStr = "update tPurchaseOrderUser set NotificationSent = " & NotificationSent & " where PurchaseOrderKey = " & POKey & " and UserKey = " & recipientUserKey
        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, sqlStr)
        Return setResponse()
    End Function

    Public Function linkRecipients(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim POKey As Long = u.OverrideBlank(parms("purchaseOrderKey"), 0, "")
        If Not checkAccess("tPurchaseOrder", POKey) Then Return setResponseAccessDenied()
        ' selectedKeys is pipe-separated; for example "12|0||34" inserts links for users 12 and
        ' 34, because blank and zero entries become 0 and are skipped.
        Dim selectedKeys As String = u.OverrideBlank(parms("selectedKeys"), "")
        Dim arr() As String = Split(selectedKeys, "|")
        Dim recipientUserKey As Long
        For k As Object = LBound(arr) To UBound(arr)
            recipientUserKey = u.OverrideBlank(arr(k), 0, "")
            If recipientUserKey > 0 Then
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", POKey)
                d.AddParameter("@UserKey", recipientUserKey)
                d.AddParameter("@NotificationSent", 0)
                ' Every new link starts with NotificationSent 0.
                d.ExecNonQuery("sptPurchaseOrderUserInsert")
            End If
        Next
        Return setResponse()
    End Function

    ''' <summary>
    ''' Mails the purchase order to each recipient whose NotificationSent is 0 and whose Email is
    ''' not blank. It then returns the recipient list with updated flags.
    ''' </summary>
    Public Function sendNotifications(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim purchaseOrder As ASObject = parms("PurchaseOrder")
        Dim POKey As Long = purchaseOrder("PurchaseOrderKey")
        Dim POS As String = purchaseOrder("PurchaseOrderNumber")
        Dim recipients As Array
        ' Recipients sent by the caller are used and updated in place. Otherwise the stored link
        ' rows are loaded as DataRows, which are indexed by the same column names.
        If parms("Recipients") IsNot Nothing Then
            recipients = parms("Recipients")
        Else
            recipients = getRecipients(POKey)
        End If
        Dim reportFileName As String
        Dim sqlStr As String
        For Each rcp As Object In recipients
            If u.OverrideBlank(rcp("NotificationSent"), 0, "") = 0 And u.OverrideBlank(rcp("Email")).ToString.Length > 0 Then
                ' A separate report is generated per recipient, restricted to that UserKey, and
                ' its file is resolved under report_files on the server.
                reportFileName = HttpContext.Current.Server.MapPath("report_files/" & getReportFile(request, POKey, rcp("UserKey")))

                Dim e As New EmailV2(companyKey, userKey)
                With e
                    Dim otherValues = New ASObject
                    otherValues("poNumber") = POS
                    otherValues("poDescription") = purchaseOrder("Description")
                    ' Mail is sent and the flag set only when processEmailPage returns a positive
                    ' value; otherwise the recipient stays unsent and a later call retries it.
                    If .processEmailPage(EmailV2.EmailType.PurchaseOrderNotification, POKey, otherValues) > 0 Then
                        .addTo(rcp("Email"), u.OverrideBlank(rcp("UserName"), rcp("Email")))
                        ' The subject is the localized prefix followed by the order number, for
                        ' example "Order: " & "PO-100".
                        .subject = .localizeSubject("|36829|Order: |", EmailV2.EmailType.PurchaseOrderNotification) & POS
                        .from = userEmail
                        .addAttachment(reportFileName)
                        .sendMail()

                        ' The in-memory flag is set too, so the recipients returned to the caller
                        ' match the database.
                        rcp("NotificationSent") = 1
                        d.RemoveParameters()
                        d.AddParameter("@PurchaseOrderKey", POKey)
                        d.AddParameter("@UserKey", rcp("UserKey"))
                        sqlStr = "update tPurchaseOrderUser set NotificationSent = 1 "
                        sqlStr &= " where PurchaseOrderKey = @PurchaseOrderKey and UserKey = @UserKey"
                        d.ExecNonQuery(CommandType.Text, sqlStr)
                    End If
                End With
            End If
        Next

        response("recipients") = recipients

        Return setResponse()
    End Function

    ''' <summary>
    ''' Collects each DataRow of the stored link list into an array, the shape sendNotifications
    ''' iterates when no Recipients are passed.
    ''' </summary>
    Private Function getRecipients(ByVal POKey As Long) As Array
        Dim retVal As System.Collections.ArrayList = New System.Collections.ArrayList

        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", POKey)
        ' dt is shared state of the class and is overwritten here.
        dt = d.ExecuteDataTable("sptPurchaseOrderUserGetList")

        For Each rw As DataRow In dt.Rows
            retVal.Add(rw)
        Next

        Return retVal.ToArray
    End Function

    Public Function getRecipients(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim POKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", POKey)
        dt = d.ExecuteDataTable("sptPurchaseOrderUserGetList")
        ' The whole link table is returned under data.recipients.
        response("data")("recipients") = dt

        Return setResponse()
    End Function

    ''' <summary>
    ''' Replaces an order's recipients: every existing link is deleted, then each entry of
    ''' EmailToList is reinserted with its own NotificationSent value. ActivityKey is used as the
    ''' purchase order key.
    ''' </summary>
    Public Function updateRecipients(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response
        Dim UpdateType As Array = parms("EmailToList")
        Dim ActivityKey As Long = u.OverrideBlank(parms("ActivityKey"), 0, "")

        d.RemoveParameters()
        d.AddParameter("@PurchaseOrderKey", ActivityKey)
        d.ExecNonQuery("sptPurchaseOrderUserLinkDelete")
        ' An empty EmailToList leaves the order with no recipients after the delete.
        If UpdateType.Length > 0 Then
            For n As Long = 0 To UpdateType.Length - 1
                Dim recipient As ASObject = UpdateType(n)
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, ActivityKey)
                d.AddParameter("@UserKey", SqlDbType.Int, u.OverrideBlank(recipient("UserKey"), 0, ""))
                d.AddParameter("@NotificationSent", SqlDbType.Bit, u.OverrideBlank(recipient("NotificationSent"), 0, ""))
                d.ExecNonQuery("sptPurchaseOrderUserInsert")
            Next
        Else
            'Nothing at this point
        End If
        Return setResponse()
    End Function

    ''' <summary>
    ''' Get the report file name for the purchase order
    ''' </summary>
    ''' <param name="key">Purchase Order Key</param>
    ''' <param name="isEmail">Will be used for email or attachment to an email</param>
    Private Function getReportFile(request As ASObject, key As String, Optional ByVal restrictUserKey As Long = 0, Optional ByVal isEmail As Long = 0, Optional ByVal mediaWorksheetKey As Long = 0) As String
        ' Runs the MediaBroadcastOrder report and returns the file name it produced.
        Dim report As GALTEVIO.Reports.StandardReports.MediaBroadcastOrder = New GALTEVIO.Reports.StandardReports.MediaBroadcastOrder()
        Dim pars As New ASObject
        pars("PurchaseOrderKeys") = key
        ' NotificationUserKey is omitted when restrictUserKey is 0, leaving the report
        ' unrestricted by user.
        If (restrictUserKey > 0) Then
            pars("NotificationUserKey") = restrictUserKey
        End If
        pars("IsEmail") = isEmail
        pars("MediaWorksheetKey") = mediaWorksheetKey
        ' This replaces request("parameters") with the report parameters, so a caller reading
        ' request parameters afterwards sees these values.
        request("parameters") = pars
        Dim resp As ASObject = report.run(request)
        Return resp("fileName")
    End Function

    Public Function UpdateEDI(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        ' The header is saved as a non-single-expense order whose estimated expenses are the
        ' inserted lines.
        request("parameters")("SingleExpense") = False
        request("parameters")("EstimatedExpenses") = parms("lines")("insertedItems")

        Dim addDataResp As ASObject = updateAddData(request)
        ' A missing key from updateAddData becomes 0.
        Dim POKey As Long = u.OverrideBlank(addDataResp("key"), 0, "")

        If errorsExist Then
            If Not IsNothing(addDataResp("errors")) Then
                response("errors") = addDataResp("errors")
            End If
        Else
            ' Each inserted line is stamped with the new order key and saved through updateDetail
            ' with an empty tax list.
            For Each lineDetail As ASObject In request("parameters")("lines")("insertedItems")
                lineDetail("PurchaseOrderKey") = POKey
                request("parameters")("dataItem") = lineDetail
                request("parameters")("lineTaxes") = New ArrayList().ToArray
                updateDetail(request)
            Next
        End If
        ' Checked again so approval is skipped when any earlier step reported errors.
        If Not errorsExist Then
            Dim PO As ASObject = parms("PurchaseOrder")
            If PO("Approved") Then
                d.RemoveParameters()
                d.AddParameter("@PurchaseOrderKey", POKey)
                ' The saved order is re-read to get ApprovedByKey and PurchaseOrderNumber, which
                ' approve needs along with the key.
                Dim resp As DataSet = d.ExecuteDataset("sptPurchaseOrderGet")
                If d.Populated Then
                    dt = resp.Tables(0)
                    request("parameters")("PurchaseOrderKey") = POKey
                    ' approve runs only when exactly one order row comes back.
                    If dt.Rows.Count = 1 Then
                        request("parameters")("ApprovedByKey") = dt.Rows(0)("ApprovedByKey")
                        request("parameters")("PurchaseOrderNumber") = dt.Rows(0)("PurchaseOrderNumber")

                        approve(request)
                    End If
                End If
            End If
        End If
        ' The key is returned even when errors exist, in which case it may be 0. The response goes
        ' back directly, without setResponse.
        response("PurchaseOrderKey") = POKey
        Return response
    End Function

#End Region

#End Region

End Class
End Namespace
