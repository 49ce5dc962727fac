' Serves the attachment API: AttachmentsX lists the attachments of one entity record on GET and
' records attachment metadata for a batch of items on POST, and it refuses PUT and DELETE.
' AttachmentBinaryHandler returns one attachment's content as a redirect or its thumbnail as image
' bytes. Both decrypt keys taken from the request and build an AttachmentMediaService from the
' caller's company and user keys, which they use for lookups and access checks. AttachmentsX
' refuses GET paths ending in /thumbnail or /content, the two actions that Process handles.
Imports System.IO
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.Framework
Imports WJAPP.Framework.Utility
Imports GALTEVIO.Framework

Namespace WJAPP.API
    Public Class AttachmentsX
        Inherits APIBase

        ''' <summary>
        ''' Keeps the request path so that getHandler can refuse the binary routes.
        ''' </summary>
        Public Sub New(path As String)
            MyBase.New()
            Me.path = path

        End Sub

        Public Overrides Sub getHandler()
            ' The suffix check ignores case, so a path ending in "/Content" is refused as well.
            If path.ToLowerInvariant.EndsWith("/thumbnail") OrElse path.ToLowerInvariant.EndsWith("/content") Then
                responseInvalid()
                Exit Sub
            End If

            ' A missing or blank entity parameter becomes an empty string here, and the check
            ' below rejects it together with "INVALID".
            Dim entity = AttachmentMediaService.NormalizeEntity(u.OverrideBlank(request.QueryString("entity"), String.Empty))
            Dim entityKey As Long
            ' Any exception from Decrypt or from the Int64 conversion ends the request with 400.
            ' The key is checked before the entity, so a request with both values bad reports only
            ' the key error.
            Try
                entityKey = Convert.ToInt64(Decrypt(request.QueryString("entityKey")))
            Catch
                appendError("A valid entityKey is required.", "", 0, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End Try

            If entity = "INVALID" OrElse entity.Length = 0 Then
                appendError("A supported entity is required.", "", 0, StatusCodes.BAD_REQUEST)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            Dim mediaService As New AttachmentMediaService(companyKey, userKey)
            If Not mediaService.CanAccessAttachments(entity, entityKey) Then
                appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                setupResponse(context, StatusCodes.FORBIDDEN)
                Exit Sub
            End If

            ' GetAttachments fetches the records and BuildAttachmentList shapes them. The count is
            ' taken from the built list, so it always matches the returned items.
            Dim attachments = mediaService.BuildAttachmentList(mediaService.GetAttachments(entity, entityKey))
            data("attachments") = attachments
            data("count") = attachments.Count
        End Sub

        ''' <summary>
        ''' Each item in the batch is checked on its own. A failed item adds an error entry and the
        ''' loop goes on to the next one, a saved item adds a success entry, and one response can
        ''' carry both kinds.
        ''' </summary>
        Public Overrides Sub postHandler()
            log("Inside post handler", context.Request.HttpMethod)

            Dim respData As New ASObject
            Dim errData As New ASObject

            ' The whole batch is rejected before any item is read if it holds more than 100 items
            ' (101 gives TOO_MANY_REQUESTS) or none at all (400).
            If parms("array").Length > 100 Then
                respData.Clear()
                respData.Add("error", responseErrors("-500", "attachments"))
                appendError(respData)
                setupResponse(context, StatusCodes.TOO_MANY_REQUESTS)
                Exit Sub
            ElseIf parms("array").Length = 0 Then
                respData.Clear()
                respData.Add("error", responseErrors("-501", "attachments"))
                appendError(respData)
                setupResponse(context, StatusCodes.BAD_REQUEST)
                Exit Sub
            End If

            Dim mediaService As New AttachmentMediaService(companyKey, userKey)
            ' Checks run in this order: entityKey present, fileName present, decrypted key
            ' positive, entity name known to validEntity, then access.
            For Each item In parms("array")
                If u.OverrideBlank(item("entityKey")).Length = 0 Then
                    errData.Clear()
                    errData.Add("error", responseErrors("-502", "attachments"))
                    errData.Add("data", item)
                    appendError(errData)
                ElseIf u.OverrideBlank(item("fileName")).Length = 0 Then
                    errData.Clear()
                    errData.Add("error", responseErrors("-503", "attachments"))
                    errData.Add("data", item)
                    appendError(errData)
                Else
                    Dim _entityKey As Long = u.OverrideBlank(Decrypt(item("entityKey")), 0, "")
                    ' A decrypted key of zero or below gets the same -502 code as a missing key.
                    If _entityKey <= 0 Then
                        errData.Clear()
                        errData.Add("error", responseErrors("-502", "attachments"))
                        errData.Add("data", item)
                        appendError(errData)
                        Continue For
                    End If

                    ' validEntity decides the stored entity name and the folder. NormalizeEntity
                    ' below is used only for the access check, so the two mappings can disagree
                    ' about the same input.
                    Dim _entity As String = validEntity(u.OverrideBlank(item("entity"), ""))
                    If _entity = "" Then
                        errData.Clear()
                        errData.Add("error", responseErrors("-504", "attachments"))
                        errData.Add("data", item)
                        appendError(errData)
                        Continue For
                    End If

                    If _entity = "INVALID" Then
                        errData.Clear()
                        errData.Add("error", responseErrors("-505", "attachments"))
                        errData.Add("data", item)
                        appendError(errData)
                        Continue For
                    End If

                    Dim mediaEntity As String = AttachmentMediaService.NormalizeEntity(u.OverrideBlank(item("entity"), String.Empty))
                    If mediaEntity <> "INVALID" AndAlso Not mediaService.CanAccessAttachments(mediaEntity, _entityKey) Then
                        ' The access error does not include the item, unlike the other per-item
                        ' errors.
                        appendError("Access denied.", "", 0, StatusCodes.FORBIDDEN)
                        Continue For
                    End If
                    Dim attachmentInfo As New ASObject
                    Dim successData As New ASObject

                    ' The company's WebDAV server options are needed to sanitize the file name.
                    ' The sanitized name is both saved and echoed back, so the client sees the
                    ' name that was actually stored.
                    Dim requestWebdav As ASObject = WebDAVUtils.initWebdav(companyKey, userKey, 0)
                    Dim _path As String = WebDAV.getAttachmentFolder(_entity, _entityKey)
                    Dim f As String = WebDAV.safeFileName(item("fileName"), New WebDAVServerOptions(requestWebdav("webDavServerOptions")))
                    attachmentInfo.Add("FileName", f)
                    attachmentInfo.Add("FileSize", u.OverrideBlank(item("fileSize")))
                    attachmentInfo.Add("Path", _path)
                    Dim attachments As New CommonObjects.Attachments()

                    ' The save parameters mirror attachmentInfo. Path is the entity's attachment
                    ' folder from getAttachmentFolder, not a location the client supplies.
                    Dim _rro As New RemoteObjectRequest(companyKey, userKey)
                    _rro.addParam("AssociatedEntity", _entity)
                    _rro.addParam("EntityKey", _entityKey)
                    _rro.addParam("Path", _path)
                    _rro.addParam("FileName", f)
                    _rro.addParam("FileSize", u.OverrideBlank(item("fileSize")))
                    attachments.saveAttachment(_rro)

                    successData.Add("data", attachmentInfo)
                    appendSuccess(successData)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Updating an attachment is not supported on this route.
        ''' </summary>
        Public Overrides Sub putHandler()
            responseInvalid()
        End Sub

        ''' <summary>
        ''' Deleting an attachment is not supported on this route.
        ''' </summary>
        Public Overrides Sub deleteHandler()
            responseInvalid()
        End Sub
        ''' <summary>
        ''' Removes spaces and lowercases the name, then accepts each name with or without a leading
        ''' "t". For example, "Project Note" becomes "projectnote" and maps to "ProjectNote", and
        ''' "Activity" maps to "tActivity". Some results keep the "t" prefix and others drop it.
        ''' Empty input returns "" and an unknown name returns "INVALID", and the caller reports
        ''' these with different codes (-504 and -505).
        ''' </summary>
        Private Function validEntity(entity As String) As String
            Dim result = ""
            If entity = "" Then Return result

            entity = entity.Replace(" ", "").ToLower
            Select Case entity

                Case "approvalitem", "tapprovalitem" : result = "ApprovalItem"
                Case "approvalitemreply", "tapprovalitemreply" : result = "ApprovalItemReply"
                Case "calendar", "tcalendar" : result = "Calendar"
                Case "expensereceipt", "texpensereceipt" : result = "ExpenseReceipt"
                Case "forms", "tforms" : result = "Forms"
                Case "lead", "tlead" : result = "Lead"
                Case "message", "tmessage" : result = "Message"
                Case "projectnote", "tprojectnote" : result = "ProjectNote"
                Case "projectrequest", "tprojectrequest" : result = "ProjectRequest"
                Case "quotereply", "tquotereply" : result = "QuoteReply"
                Case "quotes", "tquotes" : result = "Quotes"
                Case "activity", "tactivity" : result = "tActivity"
                Case "task", "ttask" : result = "Task"
                Case "taskassignment", "ttaskassignment" : result = "TaskAssignment"
                Case "ccentry", "tccentry" : result = "tCCEntry"
                Case "change", "tchange" : result = "tChange"
                Case "check", "tcheck" : result = "tCheck"
                Case "company", "tcompany" : result = "tCompany"
                Case "journalentry", "tjournalentry" : result = "tJournalEntry"
                Case "payment", "tpayment" : result = "tPayment"
                Case "purchaseorder", "tpurchaseorder" : result = "tPurchaseOrder"
                Case "reviewcomment", "treviewcomment" : result = "tReviewComment"
                Case "user", "tuser" : result = "tUser"
                Case "voucher", "tvoucher" : result = "tVoucher"
                Case "voucherdetail", "tvoucherdetail" : result = "tVoucherDetail"
                Case Else : result = "INVALID"

            End Select
            Return result
        End Function

    End Class
    ''' <summary>
    ''' Writes responses straight to the HttpContext through the shared Process method instead of
    ''' using the instance data and error pipeline.
    ''' </summary>
    Public Class AttachmentBinaryHandler
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Accepts only GET. The action must be exactly "content" or "thumbnail", compared with
        ''' matching case, and any other value falls through to 405.
        ''' </summary>
        Public Shared Sub Process(context As HttpContext, action As String, companyKey As Long, userKey As Long)
            If context.Request.HttpMethod.ToUpperInvariant <> "GET" Then
                WriteError(context, 405, "Only GET is supported.")
                Exit Sub
            End If

            Dim attachmentKey As Long
            Try
                ' Any failure to decrypt or convert the key gives 400 before any lookup is made.
                attachmentKey = Convert.ToInt64(APIBase.Decrypt(context.Request.QueryString("attachmentKey")))
            Catch
                WriteError(context, 400, "A valid attachmentKey is required.")
                Exit Sub
            End Try

            Dim mediaService As New AttachmentMediaService(companyKey, userKey)
            Dim attachment = mediaService.GetAttachment(attachmentKey)
            If attachment Is Nothing Then
                WriteError(context, 404, "Attachment not found.")
                Exit Sub
            End If

            ' Content is sent as a 302 redirect marked no-cache, so every request resolves the URL
            ' again instead of reusing a stored redirect.
            If action = "content" Then
                Dim contentUrl = mediaService.GetContentUrl(attachment)
                If String.IsNullOrWhiteSpace(contentUrl) Then
                    WriteError(context, 404, "Attachment content is unavailable.")
                    Exit Sub
                End If

                context.Response.Clear()
                context.Response.StatusCode = 302
                context.Response.RedirectLocation = contentUrl
                context.Response.Cache.SetCacheability(HttpCacheability.NoCache)
                ' CompleteRequest stops the rest of the ASP.NET pipeline, so nothing later writes
                ' to the response body.
                context.ApplicationInstance.CompleteRequest()
                Exit Sub
            End If

            If action = "thumbnail" Then
                ' Any exception while building the thumbnail is logged and reported as 404, not as
                ' a server error.
                Try
                    Dim thumbnail = mediaService.GetThumbnail(attachment)
                    If thumbnail Is Nothing Then
                        WriteError(context, 404, "Thumbnail is unavailable for this attachment.")
                        Exit Sub
                    End If

                    context.Response.Clear()
                    context.Response.StatusCode = 200
                    context.Response.ContentType = thumbnail.ContentType
                    ' The response may be cached privately for two days. Content-Length is set
                    ' from the byte array length before the bytes are written.
                    context.Response.Cache.SetCacheability(HttpCacheability.Private)
                    context.Response.Cache.SetMaxAge(TimeSpan.FromDays(2))
                    context.Response.AddHeader("Content-Length", thumbnail.Bytes.Length.ToString())
                    context.Response.BinaryWrite(thumbnail.Bytes)
                    context.ApplicationInstance.CompleteRequest()
                Catch ex As Exception
                    APIBase.writeToFileLog("Attachment thumbnail failed for key " & attachmentKey & ": " & ex.Message)
                    WriteError(context, 404, "Thumbnail could not be generated.")
                End Try
                Exit Sub
            End If

            WriteError(context, 405, "Unsupported attachment route.")
        End Sub

        ''' <summary>
        ''' Clears any partial output and sets the status through APIBase.setupResponse by casting
        ''' the integer to StatusCodes. It then sets the JSON content type after that call and
        ''' writes a body such as {"status":404,"description":"Attachment not found."}.
        ''' JavaScriptStringEncode escapes quotes in the message so the JSON stays well formed.
        ''' </summary>
        Private Shared Sub WriteError(context As HttpContext, statusCode As Integer, message As String)
            context.Response.Clear()
            APIBase.setupResponse(context, CType(statusCode, APIBase.StatusCodes))
            context.Response.ContentType = "application/json"
            context.Response.Write("{""status"":" & statusCode & ",""description"":""" & HttpUtility.JavaScriptStringEncode(message) & """}")
            context.ApplicationInstance.CompleteRequest()
        End Sub
    End Class
End Namespace
