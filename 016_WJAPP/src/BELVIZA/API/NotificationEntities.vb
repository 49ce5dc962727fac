' Serves GET requests that resolve a notification to the record it refers to and return either an
' encrypted link to open that record or its approval detail. Both paths first run
' tryResolveNotificationEntity, which decrypts the notificationKey query value, loads the
' notification row and maps its type to a route and a detail entity name. That method also checks
' the user's rights before anything is returned. Results go into the shared data hashtable, and
' failures are written through appendError and setupResponse with a status code. POST, PUT and
' DELETE always answer method-not-allowed.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports GALTEVIO.Framework.BO
Imports WJAPP.Framework.API
Imports WJAPP.Framework.CommonObjects.BO
Imports WJAPP.Framework.WJAPI
Imports WJAPP.Framework.WJFramework
Imports WJAPP.FinancialObjects
Imports WJAPP.AdminObjects
Imports WJAPP.CRM
Imports WJAPP.Purchasing.BO
Imports GALTEVIO
Imports WJAPP.Projects.BO
Imports System.Web.HttpUtility
Imports WJAPP.Framework.CommonObjects

Namespace WJAPP.API

    Public Class NotificationEntities
        Inherits APIBase

        ' global vars
        Private path As String

        ''' <summary>
        ''' Keeps the request path so getSubRoute can later pick the fifth segment that chooses
        ''' between the link route and the detail route.
        ''' </summary>
        Public Sub New(path As String)
            Me.path = path
        End Sub

        ''' <summary>
        ''' The sub-route decides the work: "detail" delegates to getEntityDetail, an empty
        ''' sub-route builds the entity link, and anything else is a 404 before any notification is
        ''' loaded.
        ''' </summary>
        Public Overrides Sub getHandler()

            ' define local vars
            Dim notificationTypeNumber As Integer
            ' These locals are filled ByRef by tryResolveNotificationEntity; only route is used
            ' afterwards to build the link.
            Dim notificationType As String
            Dim entityKey As Long
            Dim routeKey As Long
            ' Holds the aid, key, label and optional io values produced by routeDefinition.
            Dim route As ASObject

            Select Case getSubRoute()

                ' Exit Sub stops the link code below from also running after the detail response
                ' is written.
                Case "detail"
                    getEntityDetail()
                    Exit Sub

                ' Falls out of the Select into the link-building code that follows.
                Case ""
                    ' get a link to the object

                Case Else
                    ' Unknown sub-routes are rejected here so no decryption or database call
                    ' happens for them.
                    appendError("Unsupported notification entity route.", "", 0L, StatusCodes.NOT_FOUND)
                    setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                    Exit Sub

            End Select

            ' get object
            Try : If Not tryResolveNotificationEntity(notificationType, notificationTypeNumber, entityKey, routeKey, route) Then Exit Sub

                ' define local vars
                Dim params As String

                ' define route parameters
                params = "aid=" & route("aid").ToString & "&k=" & route("key").ToString

                ' add in-window parameter if in ASObject
                If CType(route, Hashtable).ContainsKey("io") Then
                    ' Only task_assignment routes carry io, so for entityKey 42 and routeKey 7 the
                    ' parameters become aid=projects.schedule.edit2&k=7&io={"TaskKey":42}.
                    params &= "&io=" & route("io").ToString
                End If

                ' encrypt and build url
                Dim url As String = buildEntityLink(u.GetAppSetting("PublicSiteAddress"), request.Url, params)
                ' buildEntityLink returns Nothing when the PublicSiteAddress setting does not
                ' match the incoming HTTPS host and port, which is reported as a server error
                ' rather than a bad request.
                If url Is Nothing Then
                    appendError("Notification entity link is unavailable.", "", 0L, StatusCodes.INTERNAL_SERVER_ERROR)
                    setupResponse(context, StatusCodes.INTERNAL_SERVER_ERROR, 0, "application/json")
                    Exit Sub
                End If

                ' The response carries entityLink with label, such as "Open Estimate", and url.
                Dim entityLink As ASObject = New ASObject()
                entityLink("label") = route("label")
                entityLink("url") = url
                CType(data, Hashtable)("entityLink") = entityLink

            Catch ex As Exception : u.logError("Notification entity link failed: " & ex.ToString)
                ' Any exception from resolving or building the link is logged in full, while the
                ' client only gets a generic 500 message.
                appendError("Notification entity link is unavailable.", "", 0L, StatusCodes.INTERNAL_SERVER_ERROR)
                setupResponse(context, StatusCodes.INTERNAL_SERVER_ERROR, 0, "application/json")
            End Try

        End Sub

        ''' <summary>
        ''' Resolves the same notification as the link route, then loads the entity's detail through
        ''' APIEntityDetailService under the approval-detail field security surface.
        ''' </summary>
        Private Sub getEntityDetail()

            Try
                Dim notificationType As String
                Dim notificationTypeNumber As Integer
                Dim entityKey As Long
                Dim routeKey As Long
                ' The route is not used here, but the resolver still fails when no route exists,
                ' so detail is only served for types that also have a link route.
                Dim ignoreRoute As ASObject
                If Not tryResolveNotificationEntity(notificationType, notificationTypeNumber, entityKey, routeKey, ignoreRoute) Then Exit Sub

                Dim detailEntityName As String = detailEntity(notificationType, notificationTypeNumber)
                If detailEntityName.Length = 0 Then
                    appendError("Notification entity type is not supported.", "", 0L, StatusCodes.NOT_FOUND)
                    setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                    Exit Sub
                End If

                ' The service is scoped to the caller's company and user, so it can report
                ' AccessDenied on its own after the resolver's rights check.
                Dim detailService As New APIEntityDetailService(companyKey, userKey)
                Dim detailResult As APIEntityDetailResult = detailService.Load(detailEntityName, entityKey, APIFieldSecuritySurface.ApprovalDetail)

                ' Allowed fills data("entityDetail"); AccessDenied becomes 403; NotFound and
                ' Unsupported both become 404; any other status is thrown so the catch below
                ' reports a 500.
                Select Case detailResult.Status
                    Case APIEntityDetailStatus.Allowed
                        Dim entityDetail As ASObject = APIEntityDetailService.BuildApprovalEntityDetail(detailResult)
                        ' An empty result is turned into an exception so the client gets a 500
                        ' instead of a success with no detail.
                        If entityDetail Is Nothing Then Throw New InvalidOperationException("Canonical entity detail was empty.")
                        CType(data, Hashtable)("entityDetail") = entityDetail

                    Case APIEntityDetailStatus.AccessDenied
                        appendError("Notification entity access was denied.", "", 0L, StatusCodes.FORBIDDEN)
                        setupResponse(context, StatusCodes.FORBIDDEN, 0, "application/json")

                    Case APIEntityDetailStatus.NotFound, APIEntityDetailStatus.Unsupported
                        appendError("Notification entity was not found.", "", 0L, StatusCodes.NOT_FOUND)
                        setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")

                    Case Else
                        Throw New InvalidOperationException("Canonical entity detail failed.")
                End Select

            Catch ex As Exception : u.logError("Notification entity detail failed: " & ex.ToString)
                appendError("Notification entity detail is unavailable.", "", 0L, StatusCodes.INTERNAL_SERVER_ERROR)
                setupResponse(context, StatusCodes.INTERNAL_SERVER_ERROR, 0, "application/json")
            End Try

        End Sub

        ''' <summary>
        ''' Returns False only after an error response has already been written, so callers just
        ''' exit. Checks run in order: a bad key gives 400, a missing row 404, an unsupported type
        ''' 404, a missing entity 404 and missing rights 403.
        ''' </summary>
        Private Function tryResolveNotificationEntity(ByRef notificationType As String, ByRef notificationTypeNumber As Integer, ByRef entityKey As Long, ByRef routeKey As Long, ByRef route As ASObject) As Boolean

            Dim notificationKey As Long
            Try
                ' An empty value is treated as malformed and handled by the same catch as a
                ' decryption failure.
                Dim encNotificationKey As String = u.OverrideBlank(request.QueryString("notificationKey"))
                If encNotificationKey.Length = 0 Then Throw New FormatException
                ' Any failure while decrypting or converting to a number lands in the bare Catch
                ' and becomes a 400.
                notificationKey = Convert.ToInt64(Decrypt(encNotificationKey))
                ' The key must lie in 1 to Integer.MaxValue, so a decrypted 2147483648 is rejected
                ' even though it fits a Long.
                If notificationKey <= 0 OrElse notificationKey > Integer.MaxValue Then Throw New FormatException
            Catch
                appendError("notificationKey is invalid.", "", 0L, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
                Return False
            End Try

            ' Clears parameters left on the shared d object by earlier calls so the stored
            ' procedure receives only the three added below.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@APINotificationKey", notificationKey, 0, 0)

            ' The returned row supplies NotificationType, NotificationTypeNumber, EntityKey,
            ' RouteKey and EntityExists; no row means a 404.
            Dim notification As DataRow = d.ExecuteDataRow("spApiNotificationEntityGet")
            If notification Is Nothing Then
                appendError("Notification was not found.", "", 0L, StatusCodes.NOT_FOUND)
                setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                Return False
            End If

            ' Lower-casing lets the case-sensitive Select keys match, so type "PO" with number 5
            ' becomes "5|po".
            notificationType = u.OverrideBlank(notification("NotificationType")).ToLowerInvariant
            ' Missing numeric columns default to 0; a type number of 0 matches no mapping and ends
            ' as unsupported.
            notificationTypeNumber = CInt(u.OverrideBlank(notification("NotificationTypeNumber"), 0L, ""))
            entityKey = u.OverrideBlank(notification("EntityKey"), 0L, "")
            routeKey = u.OverrideBlank(notification("RouteKey"), 0L, "")
            ' route is Nothing when the number and name pair is unknown or the chosen key is not
            ' positive.
            route = routeDefinition(notificationType, notificationTypeNumber, entityKey, routeKey)
            ' The pair must be known to both routeDefinition and detailEntity, keeping the link
            ' and detail routes consistent.
            If route Is Nothing OrElse detailEntity(notificationType, notificationTypeNumber).Length = 0 Then
                appendError("Notification entity type is not supported.", "", 0L, StatusCodes.NOT_FOUND)
                setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                Return False
            End If

            ' The entity must be flagged with exactly 1; any other value, including a missing one
            ' that defaults to 0, counts as not found.
            If u.OverrideBlank(notification("EntityExists"), 0L, "") <> 1 Then
                appendError("Notification entity was not found.", "", 0L, StatusCodes.NOT_FOUND)
                setupResponse(context, StatusCodes.NOT_FOUND, 0, "application/json")
                Return False
            End If

            ' Rights are checked by type name and keys only, after existence, so a deleted entity
            ' reports 404 rather than 403.
            If Not hasEntityAccess(notificationType, entityKey, routeKey) Then
                appendError("Notification entity access was denied.", "", 0L, StatusCodes.FORBIDDEN)
                setupResponse(context, StatusCodes.FORBIDDEN, 0, "application/json")
                Return False
            End If

            Return True

        End Function

        ''' <summary>
        ''' Splits the path on "/" and returns index 4 lower-cased; "/x/y/z/Detail" splits into "",
        ''' "x", "y", "z", "Detail" and gives "detail", while fewer than five parts gives an empty
        ''' string, which selects the link route.
        ''' </summary>
        Private Function getSubRoute() As String

            Dim parts() As String = u.OverrideBlank(path).Split("/"c)
            If parts.Length > 4 Then Return parts(4).ToLowerInvariant
            Return String.Empty

        End Function

        ''' <summary>
        ''' Both the number and the name must match, so "6|po" maps to nothing. Types 12 and 16
        ''' share the submittedMeeting detail entity.
        ''' </summary>
        Private Shared Function detailEntity(notificationType As String, notificationTypeNumber As Integer) As String

            Select Case notificationTypeNumber.ToString & "|" & notificationType
                Case "1|estimate" : Return "tEstimate"
                Case "2|timesheet" : Return "tTimeSheet"
                Case "3|task_assignment" : Return "tTask"
                Case "4|expense" : Return "tExpenseEnvelope"
                Case "5|po" : Return "tPurchaseOrderPO"
                Case "6|io" : Return "tPurchaseOrderIO"
                Case "7|bo" : Return "tPurchaseOrderBC"
                Case "8|quote" : Return "tQuoteReply"
                Case "9|voucher" : Return "tVoucher"
                Case "10|credit_card" : Return "tVoucherCC"
                Case "11|invoice" : Return "tInvoice"
                Case "12|calendar", "16|meeting_approve" : Return "submittedMeeting"
                Case "13|deliverable_approve" : Return "tReviewDeliverable"
                Case "14|tracking" : Return "tForm"
                Case "15|journalentry" : Return "tJournalEntry"
                Case "17|conversation" : Return "tActivity"
                Case "18|project_request" : Return "tRequest"
                Case "19|revenue_forecast" : Return "tForecast"
                Case "20|billing_worksheet" : Return "tBilling"
            End Select

            Return String.Empty

        End Function

        Private Shared Function buildEntityLink(publicSite As String, requestUri As Uri, queryString As String) As String

            Dim publicSiteUri As Uri = Nothing
            If requestUri Is Nothing OrElse Not requestUri.Scheme = Uri.UriSchemeHttps OrElse
               Not requestUri.Port = 443 OrElse
               Not Uri.TryCreate(publicSite, UriKind.Absolute, publicSiteUri) OrElse
               Not publicSiteUri.Scheme = Uri.UriSchemeHttps OrElse
               Not publicSiteUri.Port = requestUri.Port OrElse
               Not publicSiteUri.Host.Equals(requestUri.Host, StringComparison.OrdinalIgnoreCase) OrElse
               Not publicSiteUri.AbsolutePath = "/" OrElse
               publicSiteUri.Query.Length > 0 OrElse
               publicSiteUri.Fragment.Length > 0 OrElse
               publicSiteUri.UserInfo.Length > 0 Then
                Return Nothing
            End If

            Dim linkUtilities As New GALTEVIO.Framework.Utilities
            ' Scheme, host and port come from the validated public site, and the path is the
            ' application virtual path without its trailing slash.
            Dim linkBuilder As New UriBuilder(publicSiteUri.Scheme, publicSiteUri.Host, publicSiteUri.Port, linkUtilities.AppVirtualPath().TrimEnd("/"c))
            ' The whole parameter string is encrypted and URL-encoded into a single QS value, so
            ' the aid and key are not readable in the link.
            linkBuilder.Query = "QS=" & UrlEncode(linkUtilities.Encrypt(queryString, True, False, False))
            Return linkBuilder.Uri.AbsoluteUri

        End Function

        ''' <summary>
        ''' Meeting types are checked through the calendar object; every other known type maps to a
        ''' rights area checked against the entity or route key, and unknown types are denied.
        ''' </summary>
        Private Function hasEntityAccess(notificationType As String, entityKey As Long, routeKey As Long) As Boolean

            If notificationType = "calendar" OrElse notificationType = "meeting_approve" Then
                Dim calendar As New WJAPP.Framework.CommonObjects.Calendar(userKey, companyKey, "NotificationEntities")
                ' A meeting that cannot be loaded is denied rather than reported as missing.
                Dim meeting As ASObject = calendar.getMeeting(entityKey, False, DateTime.MinValue, 0L)

                If meeting Is Nothing Then
                    Return False
                End If

                Return calendar.checkAccess(meeting, 1, "editLevel")
            End If

            Dim aid As String = ""
            ' Defaults to the entity key; quotes switch to routeKey, matching the key
            ' routeDefinition uses for them.
            Dim key As Long = entityKey
            Dim skipFields As String = ""

            Select Case notificationType
                Case "estimate" : aid = "tEstimate"
                Case "timesheet" : aid = "tTimesheet"
                Case "task_assignment" : aid = "tTask"
                Case "expense" : aid = "tExpenseEnvelope"
                ' The three order kinds share one rights area although they have separate detail
                ' entities.
                Case "po", "io", "bo" : aid = "tPurchaseOrder"
                Case "quote" : aid = "tQuote" : key = routeKey
                Case "voucher", "credit_card" : aid = "tVoucher"
                Case "invoice" : aid = "tInvoice"
                Case "deliverable_approve" : aid = "tReviewDeliverable"
                Case "tracking" : aid = "tForm" : skipFields = "formuse,formviewall,nonauthorformdelete,formdelete"
                Case "journalentry" : aid = "tJournalEntry"
                Case "conversation" : aid = "tActivity"
                Case "project_request" : aid = "tRequest"
                Case "revenue_forecast" : aid = "tForecast"
                Case "billing_worksheet" : aid = "tBilling"
                ' Types without a rights area are refused outright.
                Case Else : Return False
            End Select

            Dim checkAccess As New GALTEVIO.Framework.Rights(userKey, companyKey, True)
            Return checkAccess.checkAccess(companyKey, aid, key, skipFields, True, False, False, "")

        End Function

        ''' <summary>
        ''' Builds the aid, key and label used by the link. The key is routeKey for task_assignment
        ''' and quote and entityKey for all other types.
        ''' </summary>
        Private Shared Function routeDefinition(notificationType As String, notificationTypeNumber As Integer, entityKey As Long, routeKey As Long) As ASObject

            ' set local vars
            Dim aid As String = ""
            Dim entityName As String = ""
            Dim key As Long = entityKey
            Dim parameters As String = ""

            ' check notification type
            Select Case notificationTypeNumber.ToString & "|" & notificationType
                Case "1|estimate" : aid = "projects.estimates.edit" : entityName = "Estimate"
                Case "2|timesheet" : aid = "approvals.timesheets.edit" : entityName = "Time Sheet"
                ' Opens the route record and passes the task itself as JSON, so entityKey 42 with
                ' routeKey 7 gives key 7 and io {"TaskKey":42}.
                Case "3|task_assignment" : aid = "projects.schedule.edit2" : entityName = "Task" : key = routeKey : parameters = "{""TaskKey"":" & entityKey.ToString & "}"
                Case "4|expense" : aid = "user.expenses.edit" : entityName = "Expense Report"
                Case "5|po" : aid = "purchasing.purchaseorders.edit" : entityName = "Purchase Order"
                Case "6|io" : aid = "media.insertion.edit" : entityName = "Insertion Order"
                Case "7|bo" : aid = "media.broadcast.edit" : entityName = "Broadcast Order"
                Case "8|quote" : aid = "purchasing.requestforquote.edit" : entityName = "Quote" : key = routeKey
                Case "9|voucher" : aid = "purchasing.vouchers.edit" : entityName = "Vendor Invoice"
                Case "10|credit_card" : aid = "purchasing.creditcards.edit" : entityName = "Credit Card Charge"
                Case "11|invoice" : aid = "billing.invoices.edit" : entityName = "Client Invoice"
                Case "12|calendar" : aid = "user.meeting" : entityName = "Meeting"
                Case "13|deliverable_approve" : aid = "projects.deliverables.dash2" : entityName = "Deliverable"
                Case "14|tracking" : aid = "user.forms.edit" : entityName = "Tracking Form"
                Case "15|journalentry" : aid = "gl.journalentry.edit" : entityName = "Journal Entry"
                Case "16|meeting_approve" : aid = "user.meeting" : entityName = "Meeting"
                Case "17|conversation" : aid = "cm.activities.thread" : entityName = "Conversation"
                Case "18|project_request" : aid = "projects.request.edit" : entityName = "Project Request"
                Case "19|revenue_forecast" : aid = "gl.forecast.edit" : entityName = "Revenue Forecast"
                Case "20|billing_worksheet" : aid = "billing.worksheets.edit" : entityName = "Billing Worksheet"
                Case Else : Return Nothing
            End Select

            ' A non-positive key, such as a quote with routeKey 0, yields Nothing, which the
            ' resolver reports as an unsupported type.
            If key <= 0 Then Return Nothing

            ' define return object
            Dim returnObj As New ASObject

            ' set values
            returnObj("aid") = aid
            returnObj("key") = key
            ' Produces labels such as "Open Purchase Order" for type 5.
            returnObj("label") = "Open " & entityName

            ' add parameters if any
            If parameters.Length > 0 Then
                returnObj("io") = parameters
            End If

            ' return dictionary
            Return returnObj

        End Function

        ''' <summary>
        ''' Only GET is handled; this answer sets the status without adding an error message.
        ''' </summary>
        Public Overrides Sub postHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
        End Sub

        Public Overrides Sub putHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
        End Sub

        Public Overrides Sub deleteHandler()
            setupResponse(context, StatusCodes.METHOD_NOT_ALLOWED, 0, "application/json")
        End Sub

    End Class

End Namespace
