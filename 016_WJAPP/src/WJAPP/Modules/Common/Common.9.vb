' Turns a set of chosen orders into email recipients and then emails them. loadEmailOrder checks
' rights and per-order access, groups the orders not yet notified by their notification user into
' recipient rows, and flags rows that cannot be sent. emailOrders takes one such recipient object,
' extended with POKind, singleAttachment, Message and FromEmail. It renders the matching order
' report into attachment files, sends a branded email, and then sets NotificationSent so
' loadEmailOrder stops listing those order and user pairs. Recipient Status is 0 when sendable, 1
' when flagged, 100 when sent and 3 when sending failed. loadFeedback only prepares WebDAV data on
' the first load.
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Common
    Partial Public Class Common
        Inherits RemoteObjectHandler

        Public Function [loadEmailOrder](ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response
            If Not Me.loaded("loaded") Then Me.packageSetup(Me.data, "", "adminUserSettings", "UseGLCompany,UseClass", "", "")

            ' A blank POKind falls back to 1. Per the report choice in emailOrders, 0 is a
            ' purchase order, 1 an insertion order and 2 a broadcast order. Any other value
            ' matches no Case, so hasRight stays False and access is denied.
            Dim poKind As Byte = u.OverrideBlank(parms("POKind"), 1, "")
            Dim orderKeys As String = u.OverrideBlank(parms("orderKeys"))
            Dim keyArr As String() = orderKeys.Split(",")
            Dim hasRight As Boolean = False
            Dim result As New ArrayList
            Dim recipient As ASObject = Nothing
            Dim currentUserKey As Long = -1
            Dim sqlText As String
            Dim dr As DataRow
            Dim po As String
            Dim poKey As String
            Dim name As String
            Dim email As String
            Dim poUserKey As Long

            Select Case poKind
                Case 0
                    hasRight = Me.hasRight("purch_editpo", True)
                Case 1
                    hasRight = Me.hasRight("media_editio", True)
                Case 2
                    hasRight = Me.hasRight("media_editbc", True)
            End Select
            If Not hasRight Then Return setResponseAccessDenied()

            ' Every key must be numeric and pass checkAccess, and a single failing key denies the
            ' whole request.
            For Each key As String In keyArr
                If Not Me.checkAccess("tPurchaseOrder", CType(key, Long), "", True, False, False, "") Then
                    Return setResponseAccessDenied()
                End If
            Next

            ' The key list is rebuilt from parsed Long values, so only digits and commas reach the
            ' IN clause. For example, " 12, 7" becomes "12,7".
            orderKeys = String.Join(",", keyArr.Select(Function(k) CLng(k).ToString()))

            ' The LEFT JOINs keep orders that have no notification user, and their UserKey comes
            ' back as 0. Sorting by user name keeps each user's rows together, which the grouping
            ' loop needs because it only compares with the previous row. Status DESC places a
            ' user's approved orders before the unapproved ones.
            sqlText = "SELECT
	                po.PurchaseOrderNumber, po.PurchaseOrderKey, po.Status, u.UserKey, u.Email, u.UserName
                FROM
	                tPurchaseOrder po (nolock)
	                LEFT JOIN tPurchaseOrderUser pou (nolock) ON po.PurchaseOrderKey = pou.PurchaseOrderKey
	                LEFT JOIN vUserName u ON pou.UserKey = u.UserKey
                WHERE
                    ISNULL(pou.NotificationSent, 0) = 0 AND
	                po.PurchaseOrderKey IN (" & orderKeys & ")
                ORDER BY
	                u.UserName, po.Status DESC, po.PurchaseOrderKey"
            d.RemoveParameters(False)
            dt = d.ExecuteDataTable(CommandType.Text, sqlText)

            For Each dr In dt.Rows
                po = u.OverrideBlank(dr("PurchaseOrderNumber"))
                poKey = u.OverrideBlank(dr("PurchaseOrderKey"))
                poUserKey = u.OverrideBlank(dr("UserKey"), 0, "")
                email = u.OverrideBlank(dr("Email"))
                name = u.OverrideBlank(dr("UserName"))

                ' A new recipient row starts when the user changes or when the order's status is
                ' below 4, so every unapproved order gets a row of its own. For example, user A
                ' with orders 10 (status 4), 12 (status 4) and 11 (status 2) yields "10,12" and
                ' then a separate "11, Not approved" row.
                If u.OverrideBlank(dr("UserKey"), 0, "") <> currentUserKey Or u.OverrideBlank(dr("Status"), 0, "") < 4 Then
                    'add recipient to results
                    If Not recipient Is Nothing Then
                        result.Add(recipient)
                    End If
                    recipient = New ASObject

                    currentUserKey = poUserKey
                    ' These are set before the checks below. The error branches blank OrderKeys so
                    ' the row carries nothing to send, but its Orders text still lists the order
                    ' for display.
                    recipient("OrderKeys") = poKey
                    recipient("Orders") = po
                    If u.OverrideBlank(dr("Status"), 0, "") < 4 Then
                        recipient("Orders") = po & ", Not approved"
                        recipient("OrderKeys") = ""
                        recipient("Status") = 1
                        recipient("HasErrors") = 1
                    End If

                    ' A zero user key means the order had no tPurchaseOrderUser row, so there is
                    ' no one to email.
                    If poUserKey = 0 Then
                        name = "No recipient"
                        recipient("OrderKeys") = ""
                        recipient("Status") = 1
                        recipient("HasErrors") = 1
                    Else
                        If email.Length = 0 Then
                            name += ", No email"
                            recipient("OrderKeys") = ""
                            recipient("Status") = 1
                            recipient("HasErrors") = 1
                        Else
                            If Not recipient.ContainsKey("OrderKeys") Then
                                recipient("OrderKeys") = poKey
                                recipient("Orders") = po
                            End If
                        End If
                    End If
                    recipient("Name") = name
                    recipient("Email") = email
                    recipient("UserKey") = poUserKey
                Else
                    ' Rows for the same user are appended with separators. Keys 101 then 102 give
                    ' "101,102", and order numbers give "PO-1, PO-2". A separator is skipped while
                    ' the existing text is empty.
                    If Not recipient.ContainsKey("OrderKeys") Then
                        recipient("OrderKeys") = poKey
                        recipient("Orders") = po
                    Else
                        If recipient("OrderKeys").ToString.Length > 0 Then
                            recipient("OrderKeys") &= ","
                        End If
                        If recipient("Orders").ToString.Length > 0 Then
                            recipient("Orders") &= ", "
                        End If
                        recipient("OrderKeys") &= poKey
                        recipient("Orders") &= po
                    End If
                End If

                'default status to 0
                If Not recipient.ContainsKey("Status") Then
                    recipient("Status") = 0
                End If
            Next

            ' This adds the last row, which the loop never reaches. When the query returned no
            ' rows, recipient is still Nothing and the recipients list stays empty.
            If Not recipient Is Nothing Then
                result.Add(recipient)
            End If

            data.Add("recipients", result)

            Return setResponse()
        End Function

        Public Function [emailOrders](ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response

            ' This object has the shape of a loadEmailOrder recipient row: OrderKeys, Orders,
            ' Email, Name and UserKey.
            Dim recipient As ASObject = parms("email")
            Dim email As New EmailV2(companyKey, userKey)
            Dim poKind As Byte = recipient("POKind")
            ' When singleAttachment is blank it defaults to 1, which means a single combined
            ' report.
            Dim singleAttachment As Boolean = u.OverrideBlank(recipient("singleAttachment"), 1, "") = 1
            Dim report As Object = Nothing
            Dim ro As RemoteObjectRequest = New RemoteObjectRequest(request)
            Dim resp As ASObject
            Dim attachmentsList As New Hashtable
            Dim attachments As ArrayList = New ArrayList
            Dim sendToEmail As String = u.OverrideBlank(recipient("Email"))
            Dim sendToName As String = u.OverrideBlank(recipient("Name"))
            Dim sendToUserKey As Long = u.OverrideBlank(recipient("UserKey"))
            Dim aho As ASObject = New ASObject

            ' An unmatched POKind leaves report as Nothing. The late-bound report.run call then
            ' throws inside the Try, and the catch sets Status 3.
            Select Case poKind
                Case 2 'Media Broadcast Order
                    report = New GALTEVIO.Reports.StandardReports.MediaBroadcastOrder()
                Case 1 'Insertion Order
                    report = New GALTEVIO.Reports.StandardReports.MediaInsertionOrder()
                Case 0 'Purchase Order
                    report = New GALTEVIO.Reports.StandardReports.PurchasingPurchaseOrder()
            End Select

            Try
                ' Single mode runs the report once with the whole comma list and files the result
                ' under that list. Otherwise the report runs once per key. resp("fileName") is a
                ' file name under the report_files folder.
                If singleAttachment Then
                    'Single attachment containing all purchase orders
                    ro.clearParams()
                    ro.addParam("PurchaseOrderKeys", recipient("OrderKeys"))
                    ro.addParam("NotificationUserKey", sendToUserKey)
                    resp = report.run(ro)

                    attachmentsList.Add(recipient("OrderKeys"), resp("fileName"))
                Else
                    'Separate attachment for each order
                    For Each orderKey As String In u.OverrideBlank(recipient("OrderKeys")).Split(",")
                        ro.clearParams()
                        ro.addParam("PurchaseOrderKeys", orderKey)
                        ro.addParam("NotificationUserKey", sendToUserKey)
                        resp = report.run(ro)

                        attachmentsList.Add(orderKey, resp("fileName"))
                    Next
                End If

                aho("body") = recipient("Message")

                ' Existing attachments stored against each order are gathered for the email body.
                ' Each key is converted from text to Integer, so an empty OrderKeys throws here
                ' and ends in Status 3.
                For Each poKey As Integer In u.OverrideBlank(recipient("OrderKeys")).Split(",")
                    d.RemoveParameters(False)
                    d.AddParameter("@AssociatedEntity", "tPurchaseOrder", 0, 0)
                    d.AddParameter("@EntityKey", poKey, 0, 0)
                    attachments.AddRange(d.ExecuteArrayList("sptAttachmentGetEntityList").ToArray)
                Next

                aho("attachments") = attachments.ToArray

                ' Sending proceeds only when processEmailPage returns a positive value. Otherwise
                ' nothing changes Status and the recipient is returned as it came in.
                If email.processEmailPage(EmailV2.EmailType.PurchaseOrderBrandedEmail, 0, Nothing, False, aho) > 0 Then
                    If attachmentsList.Count > 0 Then
                        email.addTo(sendToEmail.Trim, sendToName.Trim)
                        email.from = recipient("FromEmail")
                        ' The localized "Orders:" prefix is followed by the recipient's order
                        ' list, for example "Orders: PO-1, PO-2".
                        email.subject = email.localizeSubject("|36822|Orders: |", EmailV2.EmailType.PurchaseOrderBrandedEmail) & recipient("Orders")
                        For Each attachmentEntry As DictionaryEntry In attachmentsList
                            ' The path is the mapped report_files folder with a trailing backslash
                            ' ensured, followed by the report file name.
                            email.addAttachment(u.EndsWith(u.MapPath("report_files"), "\") & attachmentEntry.Value)
                        Next

                        If email.sendMail("", "", 0, "", 0, True, True) Then
                            recipient("Status") = 100

                            'Update purchase order notifications for user
                            Dim sPurchaseOrderNumber As String

                            ' For each order, the number is looked up for the log text and
                            ' NotificationSent is set for this user only. That is the flag
                            ' loadEmailOrder's query filters on.
                            For Each key As Integer In u.OverrideBlank(recipient("OrderKeys")).Split(",")
                                d.RemoveParameters(False)
                                sPurchaseOrderNumber = u.OverrideBlank(d.ExecuteDataRow(System.Data.CommandType.Text, "SELECT PurchaseOrderNumber FROM tPurchaseOrder (nolock) WHERE PurchaseOrderKey = " & key.ToString)("PurchaseOrderNumber"))
                                d.RemoveParameters(False)
                                d.ExecNonQuery(System.Data.CommandType.Text, "UPDATE tPurchaseOrderUser SET NotificationSent = 1 WHERE UserKey = " & sendToUserKey.ToString & " AND PurchaseOrderKey = " & key.ToString, True)
                                f.LogEvent(userKey, "Purchase Order", key, "Email Sent", 0, "Order " & sPurchaseOrderNumber & " was emailed by " & userName & " to " & sendToEmail, "", "", 0)
                            Next
                        Else
                            ' The error codes are -1 for a failed send, -2 when there are no
                            ' report files and -3 for any exception. Each one sets Status 3.
                            Me.appendError(-1, "row", "", "")
                            recipient("Status") = 3
                        End If
                    Else
                        Me.appendError(-2, "row", "", "")
                        recipient("Status") = 3
                    End If
                End If
            Catch ex As Exception
                Me.appendError(-3, "row", "", "")
                recipient("Status") = 3
            End Try

            ' The recipient goes back with its updated Status, which the caller can use to show
            ' the outcome for each row.
            data.Add("recipient", recipient)

            Return setResponse()
        End Function

        Public Function [loadFeedback](ByVal request As ASObject) As ASObject
            If Not Me.initRequest(request, True, False) Then Return Me.response
            ' WebDAV settings are loaded into data only when the request is not yet marked loaded.
            If Not Me.loaded("loaded") Then WebDAVUtils.initWebdav(companyKey, userKey, data, 0)
            Return setResponse()
        End Function

    End Class

End Namespace
