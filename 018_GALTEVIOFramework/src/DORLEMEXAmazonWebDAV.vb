' Routes file storage for one company to one of three fixed Amazon S3 buckets and confines every
' object to a per-server, per-company key prefix. The shared members map a numeric server type to
' a bucket name and build the bucket choice list. Instances take the bucket from the server
' options type and the access keys from class constants. Each overridden storage call passes its
' path through appendPrefix before handing it to AmazonWebDAV, so callers can pass either relative
' paths or paths that already carry the prefix. createPDFThumbnail downloads a PDF, renders its
' first page to PNG, shrinks it if needed and uploads it under the file's attachments folder.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports System.IO

Public Class DORLEMEXAmazonWebDAV
    Inherits AmazonWebDAV

    ''' <summary>
    ''' The three *_TYPE values (100, 101, 102) are matched against WebDAVServerOptions.type;
    ''' WebDAVUtils reports any type of 100 or more to the client as ServerType.AMAZON.
    ''' </summary>
    Public Const AMAZON_DEV_BUCKET_TYPE As Long = 100
    Public Const AMAZON_DEV_BUCKET_NAME As String = "evrebex-development"
    Public Const AMAZON_DEV_BUCKET_LABEL As String = "Evrebex S3 Dev"
    Public Const AMAZON_EAST_BUCKET_TYPE As Long = 101
    Public Const AMAZON_EAST_BUCKET_NAME As String = "evrebex-east"
    Public Const AMAZON_EAST_BUCKET_LABEL As String = "Evrebex S3 East"
    Public Const AMAZON_WEST_BUCKET_TYPE As Long = 102
    Public Const AMAZON_WEST_BUCKET_NAME As String = "evrebex-west"
    Public Const AMAZON_WEST_BUCKET_LABEL As String = "Evrebex S3 West"
    ''' <summary>
    ''' These two constants are the only source of credentials for this class, because
    ''' splitAccessKeys copies them into the base object.
    ''' </summary>
    Public Const ACCESS_KEY_ID As String = "YOUR_AWS_ACCESS_KEY_ID"
    Public Const SECRET_ACCESS_KEY As String = "YOUR_AWS_SECRET_ACCESS_KEY"

    Public Shared ReadOnly Property DORLEMEXBucketList As Array
        Get
            ' Keys are written unquoted (k for the type, l for the label), so WJsonSerializer must
            ' accept that relaxed form; east and west entries are added on every call.
            Dim bucketList As String = "[{k:" & AMAZON_EAST_BUCKET_TYPE & ", l:""" & AMAZON_EAST_BUCKET_LABEL & """}, {k:" & AMAZON_WEST_BUCKET_TYPE & ", l:""" & AMAZON_WEST_BUCKET_LABEL & """}"
            Dim util As New Utilities
            ' The development bucket is offered only when the InstallLocation app setting,
            ' upper-cased, equals DEVELOPMENT; e.g. "development" also matches.
            If util.GetAppSetting("InstallLocation").ToUpper = "DEVELOPMENT" Then
                bucketList = bucketList & ", {k:" & AMAZON_DEV_BUCKET_TYPE & ", l:""" & AMAZON_DEV_BUCKET_LABEL & """}"
            End If
            bucketList &= "]"
            Dim serializer As New Converters.WJsonSerializer
            Return serializer.DeserializeArray(bucketList)
        End Get
    End Property

    ''' <summary>
    ''' Read from app settings on every access, so a change to AmazonServerID alters pathPrefix for
    ''' all later calls.
    ''' </summary>
    Public Shared ReadOnly Property amazonServerID As String
        Get
            Dim util As New Utilities
            Return util.OverrideBlank(util.GetAppSetting("AmazonServerID"))
        End Get
    End Property

    ''' <summary>
    ''' Maps a server type to its bucket name, e.g. 101 gives AMAZON_EAST_BUCKET_NAME; any other
    ''' type yields an empty string.
    ''' </summary>
    Public Shared Function getDORLEMEXBucketName(ByVal type As Long) As String
        Select Case type
            Case AMAZON_DEV_BUCKET_TYPE
                Return AMAZON_DEV_BUCKET_NAME
            Case AMAZON_EAST_BUCKET_TYPE
                Return AMAZON_EAST_BUCKET_NAME
            Case AMAZON_WEST_BUCKET_TYPE
                Return AMAZON_WEST_BUCKET_NAME
        End Select
        Return ""
    End Function

    Public Sub New(ByVal userKey As Int64, ByVal companyKey As Int64, _
            ByRef server As HttpServerUtility, _
            ByVal serverOptions As WebDAVServerOptions, _
            Optional ByRef response As ASObject = Nothing)

        ' The base constructor runs first, then splitAccessKeys replaces whatever accessKey and
        ' secretAccessKey values the base left.
        MyBase.New(userKey, companyKey, server, serverOptions, response)
        splitAccessKeys()
    End Sub

    Public Sub New(ByVal userKey As Int64, ByVal companyKey As Int64, _
            ByRef server As HttpServerUtility, _
            ByRef response As ASObject, _
            ByVal projectKey As Int64, _
            ByVal serverOptions As WebDAVServerOptions, _
            Optional ByVal projectNumber As String = "", _
            Optional ByVal projectName As String = "", _
            Optional ByVal clientID As String = "", _
            Optional ByVal clientName As String = "", _
            Optional ByVal projectFilesArchived As Short = -1)

        ' initialize the webdav object and then all
        ' use of bucket specific stuff will need to see 
        ' if we have a evrebex bucket and then use that
        MyBase.New(userKey, companyKey, server, response, projectKey, serverOptions, projectNumber, projectName, clientID, clientName, projectFilesArchived)
        ' Same key override as the other constructor, so both ways of building the object end with
        ' the constant credentials.
        splitAccessKeys()
    End Sub

    Public Overrides ReadOnly Property URL As String
        Get
            If serverOptions IsNot Nothing Then
                Select Case serverOptions.type
                    Case AMAZON_DEV_BUCKET_TYPE, AMAZON_EAST_BUCKET_TYPE, AMAZON_WEST_BUCKET_TYPE
                        Return "s3.amazonaws.com"
                End Select
            End If
            Return MyBase.URL
        End Get
    End Property

    ''' <summary>
    ''' No remote check is made: the bucket name is chosen from serverOptions.type and True is
    ''' returned, so an unknown type leaves bucketName empty while still reporting success.
    ''' </summary>
    Protected Overrides Function authenticate() As Boolean
        MyBase.bucketName = getDORLEMEXBucketName(serverOptions.type)
        Return True
    End Function

    ''' <summary>
    ''' tokenIn is ignored; the keys come only from the class constants.
    ''' </summary>
    Public Overrides Sub splitAccessKeys(Optional tokenIn As String = "")
        MyBase.accessKey = ACCESS_KEY_ID
        MyBase.secretAccessKey = SECRET_ACCESS_KEY
    End Sub

    Public ReadOnly Property getAllSettings As String
        ' this is so we can pass back to the client for upload purposes from the client
        ' but since the keys are in here now we should encrypt this because if someone
        ' sniffs this traffic it could be easily read. 
        ' 160408 already encrypting because of company settings saved to db
        Get
            ' Pipe-delimited in the order encrypted keys, host, bucket, prefix; the client must
            ' split on "|" in that order.
            Return u.Encrypt(accessKey & MyBase.AUTH_TOKEN_DELIMITER & secretAccessKey, True) _
                & "|" & URL _
                & "|" & getDORLEMEXBucketName(serverOptions.type) _
                & "|" & pathPrefix
        End Get
    End Property

    ' path includes company key and namespace
    '   e.g.  'serverID/{companyKey}/files...'
    Public ReadOnly Property pathPrefix As String
        Get
            ' E.g. server ID "srv" and company key 42 give "srv/42/"; appendPrefix and setPath
            ' compare paths against this exact string.
            Return amazonServerID & "/" & companyKey & "/"
        End Get
    End Property

    ''' <summary>
    ''' Makes a storage key company-scoped: a path already starting with pathPrefix is returned
    ''' unchanged, which is what stops a second prefix on paths passed through twice. With prefix
    ''' "srv/42/", "/docs/a.pdf" becomes "srv/42/docs/a.pdf" and "/" becomes "srv/42/".
    ''' </summary>
    Private Function appendPrefix(path As String) As String
        ' if returned from a   getXXXPath    method for saving
        ' path in db then requests to get the path result in an object
        ' that already has the prefix
        If path.IndexOf(pathPrefix) = 0 Then
            Return path
        End If

        ' for getFullPath -- there are callers that need the bucket name even if it has a leading '/' -- which is equivalent to the root of the drive
        If path.IndexOf("/") = 0 Then
            ' strip any leading slashes
            If path.Length > 1 Then
                ' Only the first leading slash is removed, so "//a" becomes the prefix followed by
                ' "/a".
                path = path.Substring(1)
            Else
                path = ""
            End If
        End If

        ' An empty path yields the bare prefix, i.e. the company's root in the bucket.
        Return pathPrefix & path
    End Function

    ''' <summary>
    ''' Inserts the configured rootPath between the company prefix and the rest of the path; with an
    ''' empty rootPath the path is returned as given, without a prefix.
    ''' </summary>
    Public Overrides Function setPath(path As String) As String
        If rootPath.Length > 0 Then
            ' An already-prefixed path keeps its prefix, and the root folder is slotted in after
            ' it rather than in front of it.
            If path.IndexOf(pathPrefix) = 0 Then
                If path.Length > pathPrefix.Length Then
                    path = pathPrefix & u.EndsWith(rootPath, "/") & path.Substring(pathPrefix.Length)
                Else
                    ' A path equal to the bare prefix maps to the root folder itself.
                    path = pathPrefix & u.EndsWith(rootPath, "/")
                End If
            Else
                ' An unprefixed path has the root put in front before appendPrefix adds the
                ' company prefix, so a root starting with "/" has that slash stripped there.
                path = appendPrefix(u.EndsWith(rootPath, "/") & path)
            End If
        End If

        Return path
    End Function
    Public Overrides Function getDeliverablePath(reviewDeliverableKey As Long, reviewRoundKey As Long) As String
        ' The base deliverable path is returned already prefixed, so it can be stored and passed
        ' back to the other overrides unchanged.
        Return Me.appendPrefix(MyBase.getDeliverablePath(reviewDeliverableKey, reviewRoundKey))
    End Function

    Public Overrides Function uploadBytes(ByVal path As String, ByVal bytes() As Byte, ByVal contentType As String) As Boolean
        ' This and the following one-line overrides differ only in the base call; each prefixes
        ' the path so the object stays under the company's key space.
        Return MyBase.uploadBytes(Me.appendPrefix(path), bytes, contentType)
    End Function

    Public Overrides Function downloadBytes(ByVal path As String, ByVal rangeStart As Long, ByVal rangeEnd As Long) As Byte()
        Return MyBase.downloadBytes(Me.appendPrefix(path), rangeStart, rangeEnd)
    End Function

    Public Overrides Function headObject(path As String) As Long
        Return MyBase.headObject(Me.appendPrefix(path))
    End Function

    Public Overrides Function deleteObject(path As String) As Boolean
        Return MyBase.deleteObject(Me.appendPrefix(path))
    End Function

    Public Overrides Function generatePresignedPutUrl(path As String, contentType As String, expiryMinutes As Integer, Optional literalSlashesInPath As Boolean = False) As String
        Return MyBase.generatePresignedPutUrl(Me.appendPrefix(path), contentType, expiryMinutes, literalSlashesInPath)
    End Function

    Protected Overrides Function getFolder(path As String, Optional relativePath As Boolean = True) As WebDAVListItem
        Return MyBase.getFolder(Me.appendPrefix(path), relativePath)
    End Function

    Public Overrides Function createPDFThumbnail(entityKey As Integer, filePath As String, fileName As String) As ASObject
        ' Prefixed once here so that attachmentFolderSpec and the download path both start from
        ' the full key.
        filePath = Me.appendPrefix(filePath)

        ' Thumbnails are built in a local temp folder; FolderExists is called with True before
        ' anything is written there.
        Dim entityWorkingFolder As String = getTempFolderPath("pdf_thumbnails")
        u.FolderExists(entityWorkingFolder, True)

        If filePath.Length > 0 Then
            filePath = u.EndsWith(filePath, "/")
        End If

        Dim workingFolderParts As Array = entityWorkingFolder.Split("\")
        Dim pathRelativeToAttachments As String = "pdf_thumbnails/" & u.EndsWith(workingFolderParts(workingFolderParts.Length - 1), "\")
        ' The folder name joins the entity key with the current year, month, day, hour, minute,
        ' second and millisecond, unpadded, so calls a millisecond apart get different upload
        ' folders.
        Dim attachmentFolder As String = "tReviewDeliverable_" & entityKey & "_" & Now.Year.ToString & "_" & Now.Month.ToString & "_" & Now.Day.ToString & "_" & Now.Hour.ToString & "_" & Now.Minute & "_" & Now.Second & "_" & Now.Millisecond.ToString

        Dim data As New ASObject
        ' Set before the Try so that even the error path returns the folder name.
        data("attachmentFolder") = attachmentFolder
        Try
            With data
                Dim sourcePDFFilePath As String = u.EndsWith(entityWorkingFolder, "\") & fileName
                Dim thumbnailFileName As String = System.IO.Path.GetFileNameWithoutExtension(sourcePDFFilePath) & ".png"
                Dim resizedFileName As String = System.IO.Path.GetFileNameWithoutExtension(sourcePDFFilePath) & "_resized.png"
                Dim thumbnailFilePath As String = u.EndsWith(entityWorkingFolder, "\") & thumbnailFileName
                Dim resizedFilePath As String = u.EndsWith(entityWorkingFolder, "\") & resizedFileName
                Dim attachmentFolderSpec As String = u.EndsWith(filePath, "/") & u.EndsWith("attachments", "/") & attachmentFolder

                ' The thumbnail file is not deleted at the end, so a PNG left by an earlier call
                ' with the same file name in this working folder is reused without downloading
                ' again.
                If Not u.FileExists(thumbnailFilePath) Then
                    ' On download failure Nothing is returned, unlike the exception path, which
                    ' returns data.
                    If Not (Me.sourceFileDownload(Me.getFullPath(filePath & fileName, True), sourcePDFFilePath)) Then
                        appendError("Unable to get PDF thumbnail images")
                        Return Nothing
                    End If

                    If u.FileExists(sourcePDFFilePath) Then
                        Dim pdfConverter = New Aspose.Pdf.Facades.PdfConverter()
                        pdfConverter.BindPdf(sourcePDFFilePath)
                        pdfConverter.DoConvert()
                        ' Only the first page image is written, so the thumbnail shows page one.
                        If pdfConverter.HasNextImage() Then
                            pdfConverter.GetNextImage(thumbnailFilePath, System.Drawing.Imaging.ImageFormat.Png)
                        End If
                    End If
                End If

                If u.FileExists(thumbnailFilePath) Then

                    Dim byteCount As Integer
                    Dim info As FileInfo = New FileInfo(thumbnailFilePath)
                    byteCount = info.Length

                    Using bit As System.Drawing.Image = System.Drawing.Image.FromFile(thumbnailFilePath)
                    ' Images up to 400 pixels tall are kept as rendered. For taller ones
                    ' scaleFactor is 400 / height (800 gives 0.5), and both new dimensions are the
                    ' original ones multiplied by it.
                    If (bit.Height > 400) Then
                        Dim scaleFactor As Decimal = CType(400 / bit.Height, Decimal)
                        Dim newWidth As Integer = CType((bit.Height * scaleFactor), Integer)
                        Dim newHeight As Integer = CType((bit.Width * scaleFactor), Integer)

                        ' Create a new bitmap.
                        Using bmp As New System.Drawing.Bitmap(newHeight, newWidth)

                            ' Create a graphics object from the bitmap.
                            Using gr As Drawing.Graphics = Drawing.Graphics.FromImage(bmp)

                                ' Draw the image onto the bitmap.
                                gr.DrawImage(bit, 0, 0, newHeight, newWidth)
                                gr.Dispose()
                            End Using

                            Using ms As MemoryStream = New MemoryStream()
                                ' The scaled bitmap is saved to the _resized file and byteCount is
                                ' taken from it, so fileSize reports the size that will be
                                ' uploaded.
                                bmp.Save(resizedFilePath, System.Drawing.Imaging.ImageFormat.Png)
                                info = New FileInfo(resizedFilePath)
                                byteCount = info.Length

                                bit.Dispose()
                                bmp.Dispose()

                                ' The resized file takes over the original thumbnail name so the
                                ' upload below finds one fixed path.
                                File.Delete(thumbnailFilePath)
                                File.Move(resizedFilePath, thumbnailFilePath)
                            End Using
                        End Using
                    End If
                    End Using

                    ' fileSize and fileName are set only when a thumbnail exists; callers must
                    ' expect them to be missing.
                    .Item("fileSize") = byteCount
                    .Item("fileName") = thumbnailFileName
                End If

                ' The downloaded PDF is removed in both cases; the thumbnail stays.
                File.Delete(sourcePDFFilePath)

                ' The upload result is not checked; data is returned whether or not it succeeded.
                Me.reviewFileUpload(attachmentFolderSpec, thumbnailFilePath)

                Return data
            End With
        Catch ex As Exception
            ' Any exception while converting, resizing or uploading ends here, leaving data with
            ' attachmentFolder and any fields set before the failure.
            appendError("Unable to get PDF thumbnail images")
            Return data
        End Try
    End Function

    Public Overrides Function getDownloadLink(path As String, Optional forEmail As Boolean = False, Optional forProjectFiles As Boolean = False) As String
        Return MyBase.getDownloadLink(Me.appendPrefix(path), forEmail, forProjectFiles)
    End Function

    Public Overrides Function sourceFileDownload(sourceFileID As String, localFilePath As String) As Boolean
        Return MyBase.sourceFileDownload(Me.appendPrefix(sourceFileID), localFilePath)
    End Function

    Public Overrides Function newFolder(path As String, folderName As String, Optional relativePath As Boolean = True, Optional ignoreError As Boolean = False) As String
        Return MyBase.newFolder(Me.appendPrefix(path), folderName, relativePath, ignoreError)
    End Function

    Protected Overrides Function internalMoveCopy(mode As moveCopyMode, type As String, srcPath As String, newPath As String, Optional itemName As String = "", Optional overwrite As WebDAV.OverwriteOption = WebDAV.OverwriteOption.DO_NOT_OVERWRITE, Optional deep As Boolean = True, Optional relativePath As Boolean = True, Optional skipLogging As Boolean = False) As WebDAVBase.InternalMoveCopyResponse
        If type = "folder" Then
            ' Folders go to moveCopyFolder with the paths as received and without itemName or
            ' deep; only the file branch prefixes paths here.
            Return Me.moveCopyFolder(mode, srcPath, newPath, relativePath, False, skipLogging, overwrite)
        Else
            ' Both source and destination are prefixed, so a file can only move or copy within the
            ' company's key space.
            Return MyBase.internalMoveCopy(mode, type, Me.appendPrefix(srcPath), Me.appendPrefix(newPath), itemName, overwrite, deep, relativePath, skipLogging)
        End If
    End Function

    Public Overrides Function reviewFileUpload(roundFolderID As String, localFilePath As String) As Boolean
        Return MyBase.reviewFileUpload(Me.appendPrefix(roundFolderID), localFilePath)
    End Function

    Protected Overrides Function deleteItemFromAmazon(path As String, endingSlash As Boolean, Optional relativePath As Boolean = True) As Boolean
        Return MyBase.deleteItemFromAmazon(Me.appendPrefix(path), endingSlash, relativePath)
    End Function

End Class
