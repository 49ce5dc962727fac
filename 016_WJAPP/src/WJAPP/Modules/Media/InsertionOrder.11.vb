' Remote-callable insertion order operations that keep the list of users linked to a purchase
' order, email each linked user who has not yet been notified a generated insertion order report,
' and save an EDI order with its lines before approving it when flagged. Each public method first
' calls initRequest and returns the current response if that fails. It then works through the
' shared parms, the shared data helper d and the shared dt. sendNotifications depends on the
' tPurchaseOrderUser link rows that updateRecipients rewrites, and on getReportFile for the
' attachment.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Modules.Media
Partial Public Class InsertionOrder
  Inherits GALTEVIO.Framework.RemoteObjectHandler
  Implements GALTEVIO.Framework.IValidation

  Function sendNotifications(ByVal request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then
      Return (response)
    End If

    Dim purchaseOrder As ASObject = CType(parms("PurchaseOrder"), ASObject)
    Dim purchaseOrderKey As Long = purchaseOrder("PurchaseOrderKey")
    Dim purchaseOrderNumber As String = purchaseOrder("PurchaseOrderNumber")

    ' Caller-supplied recipients take precedence over the stored link rows. Either way, each row
    ' must support the NotificationSent, Email and UserKey lookups used below.
    Dim Recipients As Array
    If parms("Recipients") IsNot Nothing Then
      Recipients = parms("Recipients")
    Else
      Recipients = getRecipients(purchaseOrderKey)
    End If
    Dim row As Object
    Dim filePath As String
    For Each row In Recipients
      ' A blank NotificationSent counts as 0, so users already notified and users with no email
      ' address are both skipped.
      If u.OverrideBlank(row("NotificationSent"), 0, "") = 0 And u.OverrideBlank(row("Email")).ToString.Length > 0 Then
        ' The report is built separately for each recipient and restricted to that user's key. The
        ' returned file name is resolved under the report_files folder on the server.
        filePath = Web.HttpContext.Current.Server.MapPath("report_files/" & Me.getReportFile(request, purchaseOrderKey, row("UserKey"), 0, 0))
        With New EmailV2(companyKey, userKey)
          Dim emailParms As New ASObject
          emailParms("poNumber") = purchaseOrderNumber
          emailParms("poDescription") = purchaseOrder("Description")
          ' Mail is sent only when processEmailPage returns a positive value. Otherwise the row
          ' stays unsent and will be tried again on the next call.
          If .processEmailPage(EmailV2.EmailType.MediaInsertionOrder, purchaseOrderKey, emailParms, False, Nothing) > 0 Then
            .addTo(row("Email"), u.OverrideBlank(row("UserName"), row("Email")))
            .subject = .localizeSubject("|36829|Order: |", EmailV2.EmailType.MediaInsertionOrder) & purchaseOrderNumber
            .from = userEmail
            .addAttachment(filePath)
            .sendMail("", "", 0, "", 0, True, True)
            ' The in-memory row, which goes back to the caller, and the database link row are both
            ' flagged, so a repeat call skips this user.
            row("NotificationSent") = 1
            ' Parameters left over from the previous data call must be cleared before binding new
            ' ones.
            d.RemoveParameters(False)
            d.AddParameter("@PurchaseOrderKey", purchaseOrderKey, 0, 0)
            d.AddParameter("@UserKey", row("UserKey"), 0, 0)
            Dim sql As String = "update tPurchaseOrderUser set NotificationSent = 1 "
            sql = sql & " where PurchaseOrderKey = @PurchaseOrderKey and UserKey = @UserKey"
            d.ExecNonQuery(CommandType.Text, sql, True)
          End If
        End With
      End If
    Next
    response("recipients") = Recipients
    Return setResponse()
  End Function
  ''' <summary>
  ''' Returns the stored link rows as a DataRow array. If the order has no users, the array is empty
  ''' and sendNotifications sends nothing.
  ''' </summary>
  Private Function getRecipients(POKey As Long) As Array
    Dim recipientList As New ArrayList
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", POKey, 0, 0)
    dt = d.ExecuteDataTable("sptPurchaseOrderUserGetList")
    For Each row As DataRow In dt.Rows
      recipientList.Add(row)
    Next
    Return recipientList.ToArray
  End Function

  ''' <summary>
  ''' Runs the same list procedure but returns the table to the client. A missing key becomes 0.
  ''' </summary>
  Function getRecipients(request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then
      Return (response)
    End If
    Dim insertionOrderKey As Long = u.OverrideBlank(parms("PurchaseOrderKey"), 0, "")
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", insertionOrderKey, 0, 0)
    dt = d.ExecuteDataTable("sptPurchaseOrderUserGetList")
    response("data")("recipients") = dt
    Return setResponse()
  End Function
  ''' <summary>
  ''' Replaces every link for the order: all existing links are deleted, then each user in
  ''' EmailToList is reinserted with its own NotificationSent flag. An empty list leaves the order
  ''' with no linked users.
  ''' </summary>
  Function updateRecipients(request As ASObject) As ASObject
    If initRequest(request, True, False) = False Then
      Return (response)
    End If
    Dim uList As Array = parms("EmailToList")
    ' The order key is read from the ActivityKey parameter.
    Dim insertionOrderKey As Long = u.OverrideBlank(parms("ActivityKey"), 0, "")
    d.RemoveParameters(False)
    d.AddParameter("@PurchaseOrderKey", insertionOrderKey, 0, 0)
    d.ExecNonQuery("sptPurchaseOrderUserLinkDelete")
    If uList.Length > 0 Then
      Dim intCount As Long = 0
      Do While intCount <= uList.Length - 1
        Dim user As ASObject = uList(intCount)
        d.RemoveParameters(False)
        d.AddParameter("@PurchaseOrderKey", SqlDbType.Int, insertionOrderKey)
        d.AddParameter("@UserKey", SqlDbType.Int, u.OverrideBlank(user("UserKey"), 0, ""))
        d.AddParameter("@NotificationSent", SqlDbType.Bit, u.OverrideBlank(user("NotificationSent"), 0, ""))
        d.ExecNonQuery("sptPurchaseOrderUserInsert")
        intCount += 1
      Loop
    Else
    End If

    Return setResponse()
  End Function

  ''' <summary>
  ''' When restrictUserKey is 0, no NotificationUserKey is set, so the report is not limited to one
  ''' user. The caller's request("parameters") is replaced with the report parameters.
  ''' </summary>
  Private Function getReportFile(request As ASObject, key As String, Optional restrictUserKey As Long = 0, Optional isEmail As Long = 0, Optional mediaWorksheetKey As Long = 0) As String
    Dim report As New GALTEVIO.Reports.StandardReports.MediaInsertionOrder
    Dim rParms As New ASObject
    rParms("PurchaseOrderKeys") = key
    If restrictUserKey > 0 Then
      rParms("NotificationUserKey") = restrictUserKey
    End If
    rParms("IsEmail") = isEmail
    rParms("MediaWorksheetKey") = mediaWorksheetKey
    request("parameters") = rParms
    Dim result As ASObject = report.run(request)
    Return result("fileName")
  End Function
  ''' <summary>
  ''' Saves the header through updateAddData, then saves each inserted line against the returned
  ''' key.
  ''' </summary>
  Function UpdateEDI(ByVal request As ASObject) As ASObject

    If initRequest(request, True, False) = False Then
      Return (response)
    End If

    Dim responseRequest As ASObject = updateAddData(request)
    Dim poKey As Long = u.OverrideBlank(responseRequest("key"), 0, "")
    If Not errorsExist Then
      Dim item As ASObject
      For Each item In request("parameters")("lines")("insertedItems")

        item("PurchaseOrderKey") = poKey

        request("parameters")("dataItem") = item
        ' Each line is saved with an empty tax list, and the shared request is reused, so dataItem
        ' is overwritten on every pass.
        request("parameters")("lineTaxes") = (New ArrayList).ToArray
        updateDetail(request)
      Next

    Else
      If IsNothing(responseRequest("errors")) = False Then
        response("errors") = responseRequest("errors")
      End If
    End If

    If errorsExist = False Then
      Dim po As ASObject = CType(parms("PurchaseOrder"), ASObject)
      ' Approval reloads the saved order to get its number and approver, and it runs only when
      ' exactly one row comes back.
      If po("Approved") Then
        'Get the Purchase order number after everything has been updated
        d.RemoveParameters(False)
        d.AddParameter("@PurchaseOrderKey", poKey, 0, 0)
        Dim ds As DataSet = d.ExecuteDataset("sptPurchaseOrderGet")
        If d.Populated Then

          dt = ds.Tables(0)

          request("parameters")("PurchaseOrderKey") = poKey
          If dt.Rows.Count = 1 Then
            request("parameters")("ApprovedByKey") = dt.Rows(0)("ApprovedByKey")
            request("parameters")("PurchaseOrderNumber") = dt.Rows(0)("PurchaseOrderNumber")

            approve(request)
          End If

        End If
      End If

    End If
    ' The key is returned even when errors occurred, in which case it may be 0.
    response("PurchaseOrderKey") = poKey
    Return response

  End Function
End Class
End Namespace
