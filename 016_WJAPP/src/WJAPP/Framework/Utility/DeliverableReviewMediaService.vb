' Builds the data behind deliverable reviews: the review header, its files, their comments, source
' URLs and thumbnails, in two modes. The assigned-approval mode is keyed by approval key and
' approval row; the read-only mode is keyed by deliverable key and round key. Every query goes
' through one shared DAL instance, clearing its parameters before adding its own. Row helpers at
' the end turn missing columns and nulls into Nothing, 0 or a default. Thumbnails are rendered
' from the file's content URL, with PDFs drawn by Aspose and images resized. They are cached on
' disk under a hashed name for two days.
Imports System.Globalization
Imports System.IO
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports Aspose.Pdf
Imports Aspose.Pdf.Devices
Imports com.TheSilentGroup.Fluorine
Imports WJAPP.API
Imports GALTEVIO.Framework

Namespace WJAPP.Framework.Utility

''' <summary>
''' Immutable pair of thumbnail bytes and the image content type detected for them, returned by
''' GetThumbnail.
''' </summary>
Public Class AttachmentThumbnail
    Public ReadOnly Bytes As Byte()
    Public ReadOnly ContentType As String

    Public Sub New(bytes As Byte(), contentType As String)
        Me.Bytes = bytes
        Me.ContentType = contentType
    End Sub
End Class

Public Class DeliverableReviewMediaService
    ''' <summary>
    ''' Longest edge in pixels for PDF renders. Also sent to clients as thumbnailSize and mixed into
    ''' the cache key, so changing it gives every file a new cache entry.
    ''' </summary>
    Public Const ThumbnailSize As Integer = 320
    ''' <summary>
    ''' A cached thumbnail is reused while its last write time is less than this many days old;
    ''' after that it is rendered again and overwritten.
    ''' </summary>
    Private Const CacheDays As Integer = 2
    ''' <summary>
    ''' First part of the cache key; changing it moves every thumbnail to a new cache file name.
    ''' </summary>
    Private Const ProcessorVersion As String = "1"

    Private ReadOnly companyKey As Long
    Private ReadOnly userKey As Long
    Private ReadOnly d As New DAL
    Private ReadOnly u As New Utilities
    Private ReadOnly f As New Functions

    Public Sub New(companyKey As Long, userKey As Long)
        Me.companyKey = companyKey
        Me.userKey = userKey
    End Sub

    ''' <summary>
    ''' Returns the caller's pending approval row for this review deliverable; other methods read
    ''' its ReviewRoundKey column.
    ''' </summary>
    Public Function GetAssignedApproval(approvalKey As Long) As DataRow
        Return New ApprovalAssignmentService(companyKey, userKey).GetPendingRow("tReviewDeliverable", approvalKey)
    End Function

    Public Function GetCurrentAuthorization(deliverableKey As Long) As APIEntityDetailResult
        Return New APIEntityDetailService(companyKey, userKey).Load("tReviewDeliverable", deliverableKey, APIFieldSecuritySurface.ApprovalDetail)
    End Function

    ''' <summary>
    ''' Reads the deliverable record and returns its LatestReviewRoundKey, or 0 when the row or
    ''' column is missing or null.
    ''' </summary>
    Public Function GetCurrentRoundKey(deliverableKey As Long) As Long
        d.RemoveParameters(False)
        d.AddParameter("@ReviewDeliverableKey", deliverableKey, 0, 0)

        Dim row As DataRow = d.ExecuteDataRow("sptReviewDeliverableGet")
        Return RowLong(row, "LatestReviewRoundKey")
    End Function

    ''' <summary>
    ''' Assigned-approval mode: the round comes from the approval row, and the key is later written
    ''' out as approvalKey.
    ''' </summary>
    Public Function BuildReview(approvalKey As Long, approvalRow As DataRow) As ASObject
        Dim reviewData As DataSet = GetReviewData(approvalKey, approvalRow)

        Return BuildReviewResult(approvalKey, RowLong(approvalRow, "ReviewRoundKey"), reviewData, False)
    End Function

    ''' <summary>
    ''' Read-only mode: the caller supplies both keys, and the result carries reviewDeliverableKey,
    ''' readOnly and reviewStatus instead of comment actions.
    ''' </summary>
    Public Function BuildCurrentReview(deliverableKey As Long, reviewRoundKey As Long) As ASObject
        Dim reviewData As DataSet = GetCurrentReviewData(deliverableKey, reviewRoundKey)

        Return BuildReviewResult(deliverableKey, reviewRoundKey, reviewData, True)
    End Function

    ''' <summary>
    ''' Expects table 0 to hold the review header row and table 1 the file rows. It returns Nothing
    ''' when either table is absent or the header is empty. In non-read-only calls, deliverableKey
    ''' actually holds the approval key.
    ''' </summary>
    Private Function BuildReviewResult(deliverableKey As Long, reviewRoundKey As Long, reviewData As DataSet, isReadOnly As Boolean) As ASObject
        If reviewData Is Nothing OrElse reviewData.Tables.Count < 2 OrElse reviewData.Tables(0).Rows.Count = 0 Then Return Nothing

        Dim reviewRow As DataRow = reviewData.Tables(0).Rows(0)
        Dim review As New ASObject
        If isReadOnly Then
            review("reviewDeliverableKey") = APIBase.Encrypt(deliverableKey.ToString())
            review("readOnly") = True
            review("reviewStatus") = RowValue(reviewRow, "reviewStatus")
        Else
            review("approvalKey") = APIBase.Encrypt(deliverableKey.ToString())
        End If
        review("reviewRoundKey") = APIBase.Encrypt(RowLong(reviewRow, "reviewRoundKey").ToString())
        review("deliverableName") = RowText(reviewRow, "deliverableName")
        review("roundName") = RowText(reviewRow, "roundName")
        review("projectNumber") = RowText(reviewRow, "projectNumber")
        review("projectName") = RowText(reviewRow, "projectName")
        review("instructions") = RowText(reviewRow, "instructions")
        review("ownerName") = RowText(reviewRow, "ownerName")
        review("sentAt") = OptionalUtcDate(RowValue(reviewRow, "sentAt"))
        review("dueAt") = OptionalUtcDate(RowValue(reviewRow, "dueAt"))
        ' Comment actions are only sent in approval mode, enabled from the header's canComment
        ' flag.
        If Not isReadOnly Then review("actions") = BuildCommentActions(RowBoolean(reviewRow, "canComment"))

        Dim files As New ArrayList
        Dim commentCount As Integer = 0
        Dim markedFileCount As Integer = 0
        For Each fileRow As DataRow In reviewData.Tables(1).Rows
            Dim file As ASObject = BuildFile(deliverableKey, reviewRoundKey, fileRow, isReadOnly)
            files.Add(file)
            ' Totals are summed from the built file objects, so a null per-file count adds 0. For
            ' example, files with markup counts 0, 3 and 1 give markedFileCount 2.
            commentCount += Convert.ToInt32(u.OverrideNull(file("commentCount"), 0L))
            If Convert.ToInt32(u.OverrideNull(file("markupCount"), 0L)) > 0 Then markedFileCount += 1
        Next
        review("files") = files

        Dim counts As New ASObject
        counts("fileCount") = files.Count
        counts("commentCount") = commentCount
        counts("markedFileCount") = markedFileCount
        review("counts") = counts

        Return review
    End Function

    ''' <summary>
    ''' Only enabled varies between calls. The other settings are fixed: comments required, 5000
    ''' characters at most, no attachments or markup.
    ''' </summary>
    Public Shared Function BuildCommentActions(commentEnabled As Boolean) As ASObject
        Dim commentSettings As New ASObject
        commentSettings("enabled") = commentEnabled
        commentSettings("commentRequired") = True
        commentSettings("maximumLength") = 5000
        commentSettings("attachmentsAllowed") = False
        commentSettings("markupAllowed") = False

        Dim actions As New ASObject
        actions("comment") = commentSettings
        Return actions
    End Function

    ''' <summary>
    ''' Returns the review header row from the same dataset that BuildReview uses, or Nothing when
    ''' there is no round or no header row.
    ''' </summary>
    Public Function GetCommentContext(approvalKey As Long, approvalRow As DataRow) As DataRow
        Dim reviewData As DataSet = GetReviewData(approvalKey, approvalRow)
        If reviewData Is Nothing OrElse reviewData.Tables.Count = 0 OrElse reviewData.Tables(0).Rows.Count = 0 Then Return Nothing

        Return reviewData.Tables(0).Rows(0)
    End Function

    ''' <summary>
    ''' Looks up the approval row when none is passed and uses its round. It returns Nothing when
    ''' there is no approval or the round key is not positive. Otherwise the procedure decides
    ''' whether this user may see the file.
    ''' </summary>
    Public Function GetAuthorizedFile(approvalKey As Long, reviewFileKey As Long, Optional approvalRow As DataRow = Nothing) As DataRow
        If approvalRow Is Nothing Then approvalRow = GetAssignedApproval(approvalKey)
        If approvalRow Is Nothing Then Return Nothing

        Dim reviewRoundKey As Long = RowLong(approvalRow, "ReviewRoundKey")
        If reviewRoundKey <= 0 Then Return Nothing

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@ReviewDeliverableKey", approvalKey, 0, 0)
        d.AddParameter("@ReviewRoundKey", reviewRoundKey, 0, 0)
        d.AddParameter("@ReviewRoundFileKey", reviewFileKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)

        Return d.ExecuteDataRow("spApiDeliverableReviewFileGet")
    End Function

    ''' <summary>
    ''' Read-only counterpart of GetAuthorizedFile, trusting the caller's round key instead of an
    ''' approval row.
    ''' </summary>
    Public Function GetAuthorizedCurrentFile(deliverableKey As Long, reviewRoundKey As Long, reviewFileKey As Long) As DataRow
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@ReviewDeliverableKey", deliverableKey, 0, 0)
        d.AddParameter("@ReviewRoundKey", reviewRoundKey, 0, 0)
        d.AddParameter("@ReviewRoundFileKey", reviewFileKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)

        Return d.ExecuteDataRow("spApiDeliverableCurrentReviewFileGet")
    End Function

    Public Function BuildComments(approvalKey As Long, reviewFileKey As Long, approvalRow As DataRow) As ArrayList
        Dim reviewRoundKey As Long = RowLong(approvalRow, "ReviewRoundKey")
        If reviewRoundKey <= 0 Then Return Nothing

        Return BuildCommentsFromProcedure("spApiDeliverableReviewCommentGet", approvalKey, reviewRoundKey, reviewFileKey)
    End Function

    Public Function BuildCurrentComments(deliverableKey As Long, reviewRoundKey As Long, reviewFileKey As Long) As ArrayList
        If reviewRoundKey <= 0 Then Return Nothing

        Return BuildCommentsFromProcedure("spApiDeliverableCurrentReviewCommentGet", deliverableKey, reviewRoundKey, reviewFileKey)
    End Function

    ''' <summary>
    ''' Table 0 holds the comment rows and table 1 the attachment rows; fewer than two tables yields
    ''' Nothing. The company preference decides whether internal comments are included.
    ''' </summary>
    Private Function BuildCommentsFromProcedure(procedureName As String, deliverableKey As Long, reviewRoundKey As Long, reviewFileKey As Long) As ArrayList
        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@ReviewDeliverableKey", deliverableKey, 0, 0)
        d.AddParameter("@ReviewRoundKey", reviewRoundKey, 0, 0)
        d.AddParameter("@ReviewRoundFileKey", reviewFileKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@AllowClientToViewAllComments", CLng(AllowClientToViewAllComments()), 0, 0)

        Dim commentData As DataSet = d.ExecuteDataset(procedureName)
        If commentData Is Nothing OrElse commentData.Tables.Count < 2 Then Return Nothing

        ' Attachments are grouped by ownerKey first, so each comment takes its list in one lookup.
        ' Comments without attachments get an empty list, not Nothing.
        Dim attachmentsByComment As New Dictionary(Of Long, ArrayList)
        Dim attachmentService As New AttachmentMediaService(companyKey, userKey)
        For Each attachmentRow As DataRow In commentData.Tables(1).Rows
            Dim commentKey As Long = RowLong(attachmentRow, "ownerKey")
            If Not attachmentsByComment.ContainsKey(commentKey) Then attachmentsByComment(commentKey) = New ArrayList
            attachmentsByComment(commentKey).Add(attachmentService.BuildAttachment(attachmentRow))
        Next

        Dim comments As New ArrayList
        For Each commentRow As DataRow In commentData.Tables(0).Rows
            Dim commentKey As Long = RowLong(commentRow, "reviewCommentKey")
            Dim parentCommentKey As Long = RowLong(commentRow, "parentCommentKey")
            Dim comment As New ASObject
            comment("commentKey") = APIBase.Encrypt(commentKey.ToString())
            ' A parent key of 0 or less, or one equal to the comment's own key, is treated as a
            ' top-level comment.
            comment("parentCommentKey") = If(parentCommentKey > 0 AndAlso parentCommentKey <> commentKey, APIBase.Encrypt(parentCommentKey.ToString()), Nothing)
            comment("authorName") = RowText(commentRow, "userName")
            comment("dateAdded") = OptionalUtcDate(RowValue(commentRow, "dateAdded"))
            comment("comment") = RowText(commentRow, "comment")
            ' position becomes a page number of at least 1. Null gives 1, 2.6 gives 3, 0 gives 1,
            ' and 2.5 gives 2 because Math.Round uses banker's rounding on decimals.
            comment("pageNumber") = Math.Max(1, Convert.ToInt32(Math.Round(RowDecimal(commentRow, "position", 1D))))
            comment("status") = RowValue(commentRow, "reviewCommentStatus")
            comment("attachments") = If(attachmentsByComment.ContainsKey(commentKey), attachmentsByComment(commentKey), New ArrayList)
            comment("markup") = DeliverableReviewMarkupNormalizer.Normalize(RowText(commentRow, "markupData"))
            comments.Add(comment)
        Next

        Return comments
    End Function

    ''' <summary>
    ''' Returns an empty string for missing rows, link-type files and types the viewer cannot show.
    ''' Needs a live HttpContext for the server object.
    ''' </summary>
    Public Function GetContentUrl(fileRow As DataRow) As String
        If fileRow Is Nothing OrElse RowBoolean(fileRow, "isURL") Then Return String.Empty

        Dim type As String = ViewerType(RowText(fileRow, "filePath"))
        If type = "unsupported" Then Return String.Empty

        Dim officeKey As Long = RowLong(fileRow, "officeKey")
        Dim projectKey As Long = RowLong(fileRow, "projectKey")
        Dim serverOptions As WebDAVServerOptions = f.GetWebDAVServerOptions(companyKey, officeKey)
        Dim webdav As New WebDAV(userKey, companyKey, HttpContext.Current.Server, Nothing, projectKey, serverOptions.optionsString, 0L)
        Dim metadata As ASObject = DeserializeMetadata(RowText(fileRow, "metadata"))
        ' First asks WebDAV for a direct URL to the round file. Only when that comes back blank
        ' does it fall back to a storage-specific download below.
        Dim url As String = webdav.getReviewRoundFileURL(RowLong(fileRow, "reviewDeliverableKey"), RowLong(fileRow, "reviewRoundKey"), RowText(fileRow, "filePath"), True, True, metadata)
        If Not String.IsNullOrWhiteSpace(url) Then Return url

        ' Box and Amazon storage are handled by copying the file to this server and returning that
        ' location; other server types give no URL.
        Select Case serverOptions.type
            Case WebDAV.ServerType.Box
                Return New BoxWebDav(
                    userKey,
                    companyKey,
                    HttpContext.Current.Server,
                    serverOptions,
                    Nothing).downloadFileToOurServer(
                        RowLong(fileRow, "reviewDeliverableKey"),
                        RowLong(fileRow, "reviewRoundKey"),
                        RowText(fileRow, "filePath"),
                        True)
            ' Every server type numbered at or above AmazonOne goes through the Amazon path as
            ' well.
            Case WebDAV.ServerType.Amazon, Is >= WebDAV.ServerType.AmazonOne
                Dim amazon As AmazonWebDAV = AmazonWebDAV.getAmazonWD(
                    userKey,
                    companyKey,
                    HttpContext.Current.Server,
                    serverOptions,
                    Nothing)
                Return amazon.downloadFileToOurServer(
                    RowLong(fileRow, "reviewDeliverableKey"),
                    RowLong(fileRow, "reviewRoundKey"),
                    RowText(fileRow, "filePath"),
                    True)
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Password-protected and unsupported files get no thumbnail. A cache entry younger than
    ''' CacheDays is returned without fetching the source.
    ''' </summary>
    Public Function GetThumbnail(fileRow As DataRow) As AttachmentThumbnail
        If fileRow Is Nothing OrElse RowBoolean(fileRow, "passwordProtected") Then Return Nothing

        Dim type As String = ViewerType(RowText(fileRow, "filePath"))
        If type = "unsupported" Then Return Nothing

        Dim cachePath As String = GetCachePath(fileRow)
        If File.Exists(cachePath) AndAlso File.GetLastWriteTimeUtc(cachePath).AddDays(CacheDays) > DateTime.UtcNow Then
            Return New AttachmentThumbnail(File.ReadAllBytes(cachePath), AttachmentMediaService.DetectImageContentType(cachePath))
        End If

        Dim sourceUrl As String = GetContentUrl(fileRow)
        ' An empty content URL, such as for a link-type file, ends the attempt with Nothing.
        If String.IsNullOrWhiteSpace(sourceUrl) Then Return Nothing

        Dim sourceBytes As Byte() = AttachmentMediaService.DownloadBytes(sourceUrl)
        ' PDFs are rendered from their first page; everything else reaching here is an image and
        ' is resized by the attachment service.
        Dim thumbnailBytes As Byte() = If(type = "pdf", RenderPdf(sourceBytes), AttachmentMediaService.ResizeImage(sourceBytes))
        If thumbnailBytes Is Nothing OrElse thumbnailBytes.Length = 0 Then Return Nothing

        Dim cacheDirectory As String = Path.GetDirectoryName(cachePath)
        Directory.CreateDirectory(cacheDirectory)
        ' The thumbnail is written to a uniquely named temp file first, so a partly written file
        ' never sits at the cache path.
        Dim tempPath As String = cachePath & "." & Guid.NewGuid().ToString("N") & ".tmp"
        File.WriteAllBytes(tempPath, thumbnailBytes)
        Try
            Try
                If File.Exists(cachePath) Then File.Delete(cachePath)
                File.Move(tempPath, cachePath)
            Catch ex As IOException
                ' If the move fails but the cache file now exists, the error is ignored and this
                ' call's bytes are still returned. Without a cache file the error is rethrown.
                If Not File.Exists(cachePath) Then Throw
            End Try
        Finally
            ' Removes the temp file whenever the move did not consume it, on success or failure.
            If File.Exists(tempPath) Then File.Delete(tempPath)
        End Try

        Return New AttachmentThumbnail(thumbnailBytes, AttachmentMediaService.DetectImageContentType(thumbnailBytes))
    End Function

    ''' <summary>
    ''' The image check runs first; only a .pdf extension, in any case, gives "pdf". Any other name
    ''' is "unsupported".
    ''' </summary>
    Public Shared Function ViewerType(fileName As String) As String
        If AttachmentMediaService.IsImageFile(fileName) Then Return "image"
        If String.Equals(Path.GetExtension(fileName), ".pdf", StringComparison.OrdinalIgnoreCase) Then Return "pdf"
        Return "unsupported"
    End Function

    Private Function BuildFile(deliverableKey As Long, reviewRoundKey As Long, row As DataRow, isReadOnly As Boolean) As ASObject
        Dim reviewFileKey As Long = RowLong(row, "reviewRoundFileKey")
        Dim name As String = Path.GetFileName(RowText(row, "filePath"))
        ' Link-type files are always "unsupported", so they get no thumbnail or content URL.
        Dim type As String = If(RowBoolean(row, "isURL"), "unsupported", ViewerType(name))
        Dim passwordProtected As Boolean = RowBoolean(row, "passwordProtected")

        Dim file As New ASObject
        file("reviewFileKey") = APIBase.Encrypt(reviewFileKey.ToString())
        file("fileName") = name
        file("contentType") = MimeMapping.GetMimeMapping(name)
        file("viewerType") = type
        file("displayOrder") = RowValue(row, "displayOrder")
        file("pageCount") = RowValue(row, "pageCount")
        file("passwordProtected") = passwordProtected
        file("commentCount") = RowValue(row, "commentCount")
        file("markupCount") = RowValue(row, "markupCount")
        file("hasMarkup") = RowLong(row, "markupCount") > 0
        ' Thumbnails need a viewable, unprotected file. Content URLs need only a viewable type, so
        ' protected PDFs still get one. Comments URLs are always present.
        file("thumbnailSize") = If(type <> "unsupported" AndAlso Not passwordProtected, ThumbnailSize, 0)
        file("thumbnailUrl") = If(type <> "unsupported" AndAlso Not passwordProtected, ApiUrl("thumbnail", deliverableKey, reviewRoundKey, reviewFileKey, isReadOnly), Nothing)
        file("contentUrl") = If(type <> "unsupported", ApiUrl("content", deliverableKey, reviewRoundKey, reviewFileKey, isReadOnly), Nothing)
        file("commentsUrl") = ApiUrl("comments", deliverableKey, reviewRoundKey, reviewFileKey, isReadOnly)

        Return file
    End Function

    ''' <summary>
    ''' Builds an absolute URL from the request's scheme and host, the application path and the
    ''' deliverablereviews action. The query carries encrypted keys: deliverableKey and
    ''' reviewRoundKey in read-only mode, approvalKey otherwise, with reviewFileKey always last.
    ''' </summary>
    Private Function ApiUrl(action As String, deliverableKey As Long, reviewRoundKey As Long, reviewFileKey As Long, isReadOnly As Boolean) As String
        Dim request As HttpRequest = HttpContext.Current.Request
        Dim appPath As String = Convert.ToString(request.ApplicationPath)
        ' An application path of "/" or blank adds nothing; one like "/app/" becomes "/app", so no
        ' double slash appears.
        Dim prefixPath As String = If(String.IsNullOrWhiteSpace(appPath) OrElse appPath = "/", String.Empty, appPath.TrimEnd("/"c))
        Dim apiPath As String = prefixPath & "/api/beta1/deliverablereviews/" & action
        Dim query As String
        If isReadOnly Then
            query = "?deliverableKey=" & HttpUtility.UrlEncode(APIBase.Encrypt(deliverableKey.ToString())) & "&reviewRoundKey=" & HttpUtility.UrlEncode(APIBase.Encrypt(reviewRoundKey.ToString()))
        Else
            query = "?approvalKey=" & HttpUtility.UrlEncode(APIBase.Encrypt(deliverableKey.ToString()))
        End If
        Return request.Url.GetLeftPart(UriPartial.Authority) & apiPath & query & "&reviewFileKey=" & HttpUtility.UrlEncode(APIBase.Encrypt(reviewFileKey.ToString()))
    End Function

    Private Function GetCachePath(row As DataRow) As String
        ' The key joins version, company, file key, path, file ID and size with "|". Any change to
        ' the stored file's path or ID therefore gives a different cache name.
        Dim cacheKey As String = String.Join("|", New String() {
            ProcessorVersion,
            companyKey.ToString(),
            RowLong(row, "reviewRoundFileKey").ToString(),
            RowText(row, "filePath"),
            RowText(row, "fileID"),
            ThumbnailSize.ToString()
        })
        Dim hash As String
        Using sha As SHA256 = SHA256.Create()
            ' The SHA-256 digest becomes 64 lowercase hex characters with the dashes removed,
            ' making the key safe to use as a file name.
            hash = BitConverter.ToString(sha.ComputeHash(Encoding.UTF8.GetBytes(cacheKey))).Replace("-", String.Empty).ToLowerInvariant()
        End Using

        ' Cache files live under FileRoot, in a per-company _apiReviewThumbnailCache folder, each
        ' named by its hash plus ".img".
        Return Path.Combine(u.EndsWith(u.GetAppSetting("FileRoot"), "\"), companyKey.ToString(), "_apiReviewThumbnailCache", hash & ".img")
    End Function

    ''' <summary>
    ''' Writes the bytes to a private temp folder because the PDF document and PNG device work with
    ''' file paths. The folder is always removed afterwards, and failures during removal are
    ''' ignored.
    ''' </summary>
    Private Shared Function RenderPdf(source As Byte()) As Byte()
        Dim tempPath As String = Path.Combine(Path.GetTempPath(), "dorlemex-review-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(tempPath)
        Dim sourcePath As String = Path.Combine(tempPath, "source.pdf")
        Dim thumbnailPath As String = Path.Combine(tempPath, "thumbnail.png")
        Try
            File.WriteAllBytes(sourcePath, source)
            Using pdf As New Document(sourcePath)
            ' A PDF with no pages yields Nothing, which GetThumbnail treats as no thumbnail.
            If pdf.Pages.Count = 0 Then Return Nothing

            Dim sourceWidth As Double = pdf.Pages(1).Rect.Width
            Dim sourceHeight As Double = pdf.Pages(1).Rect.Height
            ' Scales only downward so the longer edge fits ThumbnailSize. A 612 by 792 page gives
            ' a scale of about 0.404, so 247 by 320. A 200 by 100 page stays at scale 1.
            Dim scale As Double = Math.Min(1.0R, Math.Min(ThumbnailSize / sourceWidth, ThumbnailSize / sourceHeight))
            ' Rounding can give zero for extremely thin pages, so each dimension is held to at
            ' least 1 pixel.
            Dim width As Integer = Math.Max(1, CInt(Math.Round(sourceWidth * scale)))
            Dim height As Integer = Math.Max(1, CInt(Math.Round(sourceHeight * scale)))
            Dim device As New PngDevice(width, height, New Resolution(150))
            device.RenderingOptions.UseFontHinting = True
            device.Process(pdf.Pages(1), thumbnailPath)
            Return File.ReadAllBytes(thumbnailPath)
            End Using
        Finally
            Try
                If Directory.Exists(tempPath) Then Directory.Delete(tempPath, True)
            Catch
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Blank or unparseable metadata gives an empty object, so a bad value never stops URL
    ''' building.
    ''' </summary>
    Private Function DeserializeMetadata(value As String) As ASObject
        If String.IsNullOrWhiteSpace(value) Then Return New ASObject
        Try
            Return New Converters.WJsonSerializer().DeserializeObject(value)
        Catch
            Return New ASObject
        End Try
    End Function

    ''' <summary>
    ''' The company preference is converted to an integer, with a blank setting mapped to 0, and
    ''' passed to the review and comment procedures as a flag.
    ''' </summary>
    Private Function AllowClientToViewAllComments() As Integer
        Return Convert.ToInt32(u.OverrideBlank(f.GetPreference(companyKey, "ClientSeeInternalComments"), 0L, ""))
    End Function

    Private Function GetReviewData(approvalKey As Long, approvalRow As DataRow) As DataSet
        Dim reviewRoundKey As Long = RowLong(approvalRow, "ReviewRoundKey")
        ' RowLong already returns 0 for a null row, so a missing approval row and a missing round
        ' both end here with Nothing.
        If approvalRow Is Nothing OrElse reviewRoundKey <= 0 Then Return Nothing

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@ReviewDeliverableKey", approvalKey, 0, 0)
        d.AddParameter("@ReviewRoundKey", reviewRoundKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@AllowClientToViewAllComments", CLng(AllowClientToViewAllComments()), 0, 0)

        Return d.ExecuteDataset("spApiDeliverableReviewGet")
    End Function

    Private Function GetCurrentReviewData(deliverableKey As Long, reviewRoundKey As Long) As DataSet
        If reviewRoundKey <= 0 Then Return Nothing

        d.RemoveParameters(False)
        d.AddParameter("@CompanyKey", companyKey, 0, 0)
        d.AddParameter("@ReviewDeliverableKey", deliverableKey, 0, 0)
        d.AddParameter("@ReviewRoundKey", reviewRoundKey, 0, 0)
        d.AddParameter("@UserKey", userKey, 0, 0)
        d.AddParameter("@AllowClientToViewAllComments", CLng(AllowClientToViewAllComments()), 0, 0)

        Return d.ExecuteDataset("spApiDeliverableCurrentReviewGet")
    End Function

    ''' <summary>
    ''' Missing columns and DBNull both come back as Nothing, so every helper below tolerates
    ''' datasets without optional columns.
    ''' </summary>
    Private Shared Function RowValue(row As DataRow, name As String) As Object
        If row Is Nothing OrElse Not row.Table.Columns.Contains(name) OrElse row.IsNull(name) Then Return Nothing

        Return row(name)
    End Function

    Private Shared Function RowText(row As DataRow, name As String) As String
        Return Convert.ToString(RowValue(row, name), CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Missing or null values give 0, which the callers use as the "no key" value.
    ''' </summary>
    Private Shared Function RowLong(row As DataRow, name As String) As Long
        Dim value As Object = RowValue(row, name)
        If value Is Nothing Then Return 0

        Return Convert.ToInt64(value, CultureInfo.InvariantCulture)
    End Function

    Private Shared Function RowDecimal(row As DataRow, name As String, defaultValue As Decimal) As Decimal
        Dim value As Object = RowValue(row, name)
        If value Is Nothing Then Return defaultValue

        Return Convert.ToDecimal(value, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Any nonzero numeric value counts as True; missing or null counts as False.
    ''' </summary>
    Private Shared Function RowBoolean(row As DataRow, name As String) As Boolean
        Return RowLong(row, name) <> 0L
    End Function

    ''' <summary>
    ''' Marks the stored value as UTC without shifting it, then writes ISO 8601 round-trip text
    ''' ending in "Z". Null gives Nothing.
    ''' </summary>
    Private Shared Function OptionalUtcDate(value As Object) As Object
        If value Is Nothing OrElse Convert.IsDBNull(value) Then Return Nothing

        Return DateTime.SpecifyKind(Convert.ToDateTime(value, CultureInfo.InvariantCulture), DateTimeKind.Utc).ToString("o", CultureInfo.InvariantCulture)
    End Function
End Class

End Namespace
