' Serves one file to a WebDAV engine: it streams the file's bytes, deletes, moves and copies it
' after path checks, and accepts chunked resumable uploads. For image files, the constructor may
' build a scaled JPEG thumbnail when the query string asks for a height or width. Building the
' thumbnail sets _contentLength, and ContentLength and WriteToStream both branch on that field, so
' a non-negative value means the thumbnail is sent instead of the file. Uploads enter through the
' four-argument SaveFromStream, which calls WriteContent to append each chunk to a per-user
' temporary file. Once the bytes received reach the expected total, SaveFromStream replaces the
' target file with that temporary file. BytesUploaded reports progress from the temporary file's
' length.
#Region " Imports "

Imports System.IO
Imports System.Net.Sockets
Imports System.Web
Imports System.Web.HttpException
Imports ITHit.WebDAV.Server
Imports ITHit.WebDAV.Server.ResumableUpload
Imports ITHit.WebDAV.Server.Response
Imports ITHit.WebDAV.Logger
Imports System.Security.Cryptography
Imports System.Collections
Imports ITHit.WebDAV.Server.Paging
Imports System.Linq
Imports System.Drawing
Imports System.Drawing.Imaging

#End Region

Public Class Resource
    Inherits HierarchyItem
    Implements IResource, IResumableUpload, IUploadProgress
#Region " Methods "
    Private u As New Utilities
    ''' <summary>
    ''' A value of -1 means no thumbnail was built, so ContentLength falls back to the file's length
    ''' on disk.
    ''' </summary>
    Private _contentLength As Long = -1

    ''' <summary>
    ''' Set in the constructor by createThumbnail and kept until WriteToStream saves it to the
    ''' output and disposes it.
    ''' </summary>
    Private thumbnail As Image
    Private DORLEMEX As DORLEMEXInterface
    ''' <summary>
    ''' Empty until WriteContent sets it. When no temporary file is used (attachments or
    ''' noTempFile), it stays empty, chunks go straight into the target file, and SaveFromStream
    ''' skips the final rename.
    ''' </summary>
    Private tempUploadName As String = ""

    Public Sub New(ByVal file As FileInfo, ByVal engine As WDEngine)
        MyBase.New(file, engine)
        DORLEMEX = engine.DORLEMEX

        ' Drops the dot and upper-cases the extension before matching, so ".Jpg" becomes "JPG".
        Select Case file.Extension.Replace(".", "").ToUpper
            Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
                ' A thumbnail is built only when height or width in the query string is positive;
                ' with both missing or zero, the original image is served.
                Dim intThumbHeight As Integer = u.OverrideBlank(HttpContext.Current.Request.QueryString("height"), 0, "")
                Dim intThumbWidth As Integer = u.OverrideBlank(HttpContext.Current.Request.QueryString("width"), 0, "")
                If intThumbHeight > 0 Or intThumbWidth > 0 Then
                    Me.createThumbnail(intThumbHeight, intThumbWidth)
                End If
        End Select
    End Sub

#Region " IResource Members "

    Public ReadOnly Property ContentType() As String Implements IResource.ContentType
        Get
            ' An extension unknown to MimeType yields Nothing, which becomes the generic binary
            ' type.
            Dim strContentType As String = MimeType.GetMimeType(fileSystemInfo.Extension)

            If IsNothing(strContentType) Then
                strContentType = "application/octet-stream"
            End If

            Return strContentType
        End Get
    End Property

    Public ReadOnly Property ContentLength() As Long Implements IResource.ContentLength
        Get
            ' Once a thumbnail exists, the reported length is that of its JPEG encoding, matching
            ' what WriteToStream sends.
            If _contentLength < 0 Then
                Return CType(fileSystemInfo, FileInfo).Length
            Else
                Return _contentLength
            End If
        End Get
    End Property

    Public Function WriteToStream(ByVal output As Stream, ByVal startIndex As Long, ByVal count As Long) As WebDAVResponse Implements IResource.WriteToStream
        ' Lifts the script timeout so a long transfer to a slow client is not cut off mid-stream.
        HttpContext.Current.Server.ScriptTimeout = Integer.MaxValue
        Dim file As FileInfo = CType(fileSystemInfo, FileInfo)

        Dim buffer As Byte() = New Byte(bufSize - 1) {}
        Using stm As FileStream = file.Open(FileMode.Open, FileAccess.Read, FileShare.Read)
            ' The thumbnail branch ignores startIndex and count and always writes the whole JPEG.
            If _contentLength >= 0 Then
                thumbnail.Save(output, ImageFormat.Jpeg)
                If thumbnail IsNot Nothing Then
                    thumbnail.Dispose()
                End If
                Return New OkResponse()
            End If
            stm.Seek(startIndex, SeekOrigin.Begin)
            Dim actualBytesRead As Integer = -1
            Do Until actualBytesRead = 0
                Try
                    ' Reads no more than the buffer size or the bytes still requested. For
                    ' example, with 10 bytes left it reads 10; once count reaches 0 the read
                    ' returns 0 and the loop ends. It also ends at end of file.
                    actualBytesRead = stm.Read(buffer, 0, CInt(If(count > bufSize, bufSize, count)))

                    If actualBytesRead > 0 Then
                        output.Write(buffer, 0, actualBytesRead)
                    End If
                Catch ex As System.Web.HttpException
                    'Returns this error when the client connection times out
                    Return New OkResponse()
                Catch ex As System.Exception
                    ' Any other failure mid-transfer also returns OK, so a partly written body is
                    ' not reported as an error response.
                    Return New OkResponse()
                End Try

                count -= actualBytesRead
            Loop
        End Using
        Return New OkResponse()
    End Function
    ''' <summary>
    ''' Fills in a missing dimension from the image's aspect ratio. For an 800x600 image with width
    ''' 200, the ratio is 0.75 and height becomes 150.
    ''' </summary>
    Private Sub createThumbnail(ByVal height As Integer, ByVal width As Integer)
        Using thumbFile As Stream = (CType(fileSystemInfo, FileInfo)).Open(FileMode.Open, FileAccess.Read, FileShare.Read)
            Dim newImg As Bitmap = Nothing
            Try
                newImg = New Bitmap(thumbFile)
                If (height = 0 Or width = 0) And newImg.Width > 0 Then
                    Dim ratio As Double = newImg.Height / newImg.Width
                    If height = 0 Then
                        height = width * ratio
                    End If
                    If width = 0 Then
                        width = height / ratio
                    End If
                End If
                ' Shrinks any request larger than the source while keeping the requested
                ' proportions. For 1000x500 on an 800x600 image, scale is min(0.8, 1.2) = 0.8,
                ' giving 800x400.
                If width > newImg.Width Or height > newImg.Height Then
                    Dim scale As Double = Math.Min(newImg.Width / width, newImg.Height / height)
                    width = Math.Max(1, CInt(width * scale))
                    height = Math.Max(1, CInt(height * scale))
                End If
                thumbnail = newImg.GetThumbnailImage(width, height, Nothing, IntPtr.Zero)
                ' Encodes the thumbnail once only to measure its JPEG length for ContentLength;
                ' WriteToStream encodes it again when sending.
                Dim memStream As New MemoryStream()
                thumbnail.Save(memStream, ImageFormat.Jpeg)
                _contentLength = memStream.Length
                memStream = Nothing
            Catch
                'could not create the thumbnail image; server will have to return the original image
                Return
            Finally
                ' The source bitmap is disposed on every path, while the thumbnail itself stays
                ' alive for WriteToStream.
                If Not IsNothing(newImg) Then
                    newImg.Dispose()
                End If
            End Try
        End Using
    End Sub
    ''' <summary>
    ''' Uploads are served by the resumable four-argument overload below, so this overload only
    ''' throws.
    ''' </summary>
    Public Function SaveFromStream(ByVal content As Stream, ByVal contentType As String) As WebDAVResponse Implements IResource.SaveFromStream
        Throw New NotImplementedException("We implement IResumableUpload so this method should not be called.")
    End Function

    Public Overrides Function [Delete]() As WebDAVResponse
        ' Without the client's lock token the resource is reported as locked, before any path
        ' check or file change.
        If Not Me.ClientHasToken Then
            Return New LockedResponse()
        End If

        Dim fullPath As String = Me.fileSystemInfo.FullName

        writeMessage("Resource Delete fullPath: " & fullPath, LogLevel.Debug)

        ' Deletion rights are checked against the current full path before the file is removed.
        If Not Common.deleteIsAllowed(fullPath, DORLEMEX) Then
            writeMessage("Returning Not Allowed: Resource class Delete()", LogLevel.Debug)
            Return New NotAllowedResponse()
        End If

        fileSystemInfo.Delete()

        Return New NoContentResponse()
    End Function

    Public Overrides Function MoveTo(ByVal folder As IFolder, ByVal destName As String) As WebDAVResponse
        If Not Me.ClientHasToken Then
            Return New LockedResponse()
        End If

        ' The checks run in this order: lock token, destination folder exists, destination path
        ' allowed (lower-cased), then deletion allowed on the source, since moving removes the
        ' original.
        Dim dest_folder As Folder = CType(folder, Folder)
        If Not Directory.Exists(dest_folder.GetFullPath()) Then
            Return New ConflictResponse()
        End If

        Dim destination As String = System.IO.Path.Combine(dest_folder.GetFullPath(), destName)

        Dim fullPath As String = destination.ToLower
        writeMessage("Resource MoveTo fullPath: " & fullPath, LogLevel.Debug)

        If Not Common.pathIsAllowed(fullPath, DORLEMEX) Then
            writeMessage("Returning Not Allowed: Resource Class MoveTo()", LogLevel.Debug)
            Return New NotAllowedResponse()
        End If

        If Not Common.deleteIsAllowed(Me.fileSystemInfo.FullName, DORLEMEX) Then
            writeMessage("Returning Not Allowed: Resource Class MoveTo() source", LogLevel.Debug)
            Return New NotAllowedResponse()
        End If

        Try
            ' Moving to a new name answers Created; replacing an existing file deletes it first
            ' and answers No Content.
            If Not File.Exists(destination) Then
                File.Move(fileSystemInfo.FullName, destination)
                Return New CreatedResponse()
            Else
                File.Delete(destination)
                File.Move(fileSystemInfo.FullName, destination)
                Return New NoContentResponse()
            End If
        Catch ex As IOException
            ' Any IOException from the delete or move is logged and reported as a conflict.
            writeMessage(ex.ToString, LogLevel.Debug)
            Return New ConflictResponse()
        End Try
    End Function

    Public Overrides Function CopyTo(ByVal folder As IFolder, ByVal destName As String, ByVal deep As Boolean) As WebDAVResponse
        writeMessage("Begin Resource CopyTo", LogLevel.Debug)
        Dim dest_folder As Folder = CType(folder, Folder)
        ' A missing or non-existent destination folder is a conflict, checked before any path
        ' rights.
        If dest_folder Is Nothing OrElse Not Directory.Exists(dest_folder.GetFullPath()) Then
            writeMessage("Resource CopyTo return ConflictResponse", LogLevel.Debug)
            Return New ConflictResponse()
        End If
        Dim destination As String = System.IO.Path.Combine(dest_folder.GetFullPath(), destName)
        If Not Common.pathIsAllowed(destination.ToLower, DORLEMEX) Then
            writeMessage("Resource CopyTo return NotAllowedResponse", LogLevel.Debug)
            Return New NotAllowedResponse()
        End If

        Try
            ' The lock token is checked only on an existing destination file, using a Resource
            ' built for that path.
            If File.Exists(destination) Then
                Dim r As Resource = New Resource(New FileInfo(destination), Me.engine)
                If Not r.ClientHasToken Then
                    writeMessage("Resource CopyTo return LockedResponse", LogLevel.Debug)
                    Return New LockedResponse
                Else
                    File.Delete(destination)
                    File.Copy(fileSystemInfo.FullName, destination)
                    ' Removes the "Locks" alternate data stream on the new copy so it starts
                    ' without lock data. The same step follows each of the three copy branches.
                    Dim objNtfsInfo As NtfsStreamsEngine.AlternateDataStreamInfo = New NtfsStreamsEngine.AlternateDataStreamInfo(destination, "Locks")
                    objNtfsInfo.Delete()
                    writeMessage("Resource CopyTo return NoContentResponse", LogLevel.Debug)
                    Return New NoContentResponse
                End If

            ElseIf Directory.Exists(destination) Then
                ' Directory.Delete is not recursive, so a non-empty folder at the destination
                ' throws IOException and ends as a conflict.
                Directory.Delete(destination)
                File.Copy(fileSystemInfo.FullName, destination)
                Dim objNtfsInfo As NtfsStreamsEngine.AlternateDataStreamInfo = New NtfsStreamsEngine.AlternateDataStreamInfo(destination, "Locks")
                objNtfsInfo.Delete()
                writeMessage("Resource CopyTo return NoContentResponse", LogLevel.Debug)
                Return New NoContentResponse
            Else
                File.Copy(fileSystemInfo.FullName, destination)
                Dim objNtfsInfo As NtfsStreamsEngine.AlternateDataStreamInfo = New NtfsStreamsEngine.AlternateDataStreamInfo(destination, "Locks")
                objNtfsInfo.Delete()
                writeMessage("Resource CopyTo return CreatedResponse", LogLevel.Debug)
                Return New CreatedResponse
            End If

        Catch ex As IOException
            writeMessage(ex.ToString, LogLevel.Debug)
            writeMessage("Resource CopyTo return ConflictResponse", LogLevel.Debug)
            Return New ConflictResponse()
        End Try
    End Function

#End Region

#Region " IResumableUpload Members "
    'find out where the next stream is starting

    Public Function SaveFromStream(ByVal startIndex As Long, ByVal totalContentLength As Long, ByVal content As Stream, ByVal contentType As String) As WebDAVResponse Implements IResumableUpload.SaveFromStream
        ' Lifts the script timeout because a chunk may take a long time to arrive.
        HttpContext.Current.Server.ScriptTimeout = Integer.MaxValue

        If Not Me.ClientHasToken Then
            writeMessage("returning Locked response", LogLevel.Debug)
            Return New LockedResponse()
        End If
        Try
            Dim strFullPath As String = GetFullPath()
            ' Overwrite rights are checked only on the first chunk, when the hierarchy list shows
            ' an existing file at this path and the security item lacks updateFile.
            If startIndex = 0 Then
                Dim myList As Hashtable = engine.hierarchyList
                If myList.Contains(strFullPath) Then
                    Dim listItem As HierarchyListItem = myList(strFullPath)
                    If Not listItem Is Nothing AndAlso listItem.type = "file" AndAlso listItem.exists AndAlso Not DORLEMEX.sec.getSecurityForPath("", "~").updateFile Then
                        'Don't allow the file to be overwritten if they don't have the updateFile security right.
                        writeMessage("Returning Not Allowed: Resource class SaveFromStream() #1", LogLevel.Debug)
                        Return New NotAllowedResponse()
                    End If
                End If
            End If
            If Not Common.pathIsAllowed(strFullPath.ToLower, DORLEMEX) Then
                writeMessage("Returning Not Allowed: Resource Class SaveFromStream() #2", LogLevel.Debug)
                Return New NotAllowedResponse()
            End If

            Dim iRead As Long = WriteContent(content, contentType, totalContentLength, startIndex)
            writeMessage("read bytes: " + iRead.ToString, LogLevel.Debug)
            'compare number of bytes read to totalContentLength; as per the interface definition, this is the entire
            'content to this point.
            Dim currentBytes As Long = startIndex + iRead
            ' A non-zero actualContentLength from DORLEMEX overrides the client's total when
            ' deciding completion. Example: startIndex 0, 500 bytes read and a total of 1000 give
            ' currentBytes 500, so the temporary file is kept.
            Dim actualCL As Long = IIf(DORLEMEX.actualContentLength = 0, totalContentLength, DORLEMEX.actualContentLength)
            writeMessage("currentBytes: " + currentBytes.ToString + ". actualCL: " + actualCL.ToString, LogLevel.Debug)

            If currentBytes = actualCL Then
                ' rename temp file to actual file
                writeMessage("tempUploadName: " + tempUploadName, LogLevel.Debug)
                If tempUploadName.Length > 0 Then
                    Dim strFilePath As String = fileSystemInfo.FullName
                    writeMessage("actualFilePath: " + strFilePath, LogLevel.Debug)
                    If (tempUploadName <> strFilePath) Then
                        Try
                            writeMessage("Renaming temp file: " + tempUploadName + " to " + strFilePath, LogLevel.Debug)
                            ' Replaces the target with the finished temporary file, with no backup
                            ' file and with metadata errors ignored. Any failure is logged and
                            ' rethrown.
                            System.IO.File.Replace(tempUploadName, strFilePath, Nothing, True)
                        Catch ex As Exception
                            writeMessage("Error renaming temp file: " + tempUploadName + " to " + strFilePath + ". Message: " + ex.Message, LogLevel.Debug)
                            Throw
                        End Try
                        Try
                            writeMessage("Creating FileInfo object for " + strFilePath, LogLevel.Debug)
                            Dim objFileInfo As New FileInfo(strFilePath)
                            ' Points uploadedFile at the final path instead of the temporary file
                            ' WriteContent recorded.
                            engine.uploadedFile = objFileInfo
                        Catch ex As Exception
                            writeMessage("Error creating FileInfo object for " + strFilePath + ". Message: " + ex.Message, LogLevel.Debug)
                        End Try
                    End If
                End If
            ElseIf currentBytes < actualCL Then
                writeMessage("Keeping temp file for the next chunk: " + tempUploadName, LogLevel.Debug)
            End If

            ' Incompleteness is judged against the client's totalContentLength, not actualCL, so
            ' the client is told to resume.
            If currentBytes < totalContentLength Then
                writeMessage("returing Incomplete response", LogLevel.Debug)
                Return New ResumeIncompleteResponse()
            End If
            ' Zero bytes written, as for a restricted file type or an out-of-sync startIndex,
            ' answers No Content.
            If iRead > 0 Then
                writeMessage("returning OK response", LogLevel.Debug)
                Return New OkResponse()
            Else
                writeMessage("returning No Content response", LogLevel.Debug)
                Return New NoContentResponse()
            End If

        Catch ex As Exception
            writeMessage("Error in SaveFromStream. Message: " + ex.Message, LogLevel.Debug)
            Throw
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns OK without touching any file once the lock token is present.
    ''' </summary>
    Public Function CancelUpload() As WebDAVResponse Implements IResumableUpload.CancelUpload
        If Not Me.ClientHasToken Then
            Return New LockedResponse()
        End If
        Return New OkResponse()
    End Function
#End Region

#Region " IUploadProgress Members "
    ''' <summary>
    ''' Uses the target file's last write time in UTC; if the target does not exist yet, it returns
    ''' the default Date.
    ''' </summary>
    Public ReadOnly Property LastChunkSaved() As Date Implements IUploadProgress.LastChunkSaved
        Get
            If System.IO.File.Exists(fileSystemInfo.FullName) Then
                Return New System.IO.FileInfo(fileSystemInfo.FullName).LastWriteTimeUtc
            End If
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property BytesUploaded() As Long Implements IUploadProgress.BytesUploaded
        Get
            ' Reads the temporary upload file's length when one is in use, otherwise the target
            ' file's length, or the thumbnail length if one was built.
            Dim strTemp As String = getTempUploadName()
            ' The condition mirrors WriteContent's choice of whether a temporary file is used, so
            ' progress is read from the same file the chunks go to.
            If Not DORLEMEX.isAttachment AndAlso Not Common.noTempFile AndAlso System.IO.File.Exists(strTemp) Then
                Return New FileInfo(strTemp).Length
            End If
            Return Me.ContentLength
        End Get
    End Property

    Private Function getTempUploadName() As String
        ' The same name is produced here for both WriteContent and BytesUploaded, so they agree on
        ' which file holds the partial upload.
        Return fileSystemInfo.FullName & "_" & DORLEMEX.userKey.ToString & ".tmp"
    End Function

    Public ReadOnly Property TotalContentLength() As Long Implements IUploadProgress.TotalContentLength
        Get
            ' Read from a text alternate stream; if it is absent the total is reported as 0, and
            ' non-numeric text makes Long.Parse throw.
            Dim value As String = Me.GetAlternateStreamText("TotalContentLength")
            If value Is Nothing Then
                Return 0
            End If
            Return Long.Parse(value)
        End Get
    End Property
    Public Property CheckInOnFileComplete() As Boolean
        Get
            Dim value As String = GetAlternateStreamText("CheckinOnFileComplete")
            If value Is Nothing Then
                Return False
            End If
            Return Boolean.Parse(value)
        End Get
        Set(ByVal value As Boolean)
            ' Stored as the text "True" or "False" so the getter's Boolean.Parse can read it back.
            [RewriteStream]("CheckinOnFileComplete", value.ToString())
        End Set
    End Property

    ''' <summary>
    ''' Only this one resource is listed as an upload in progress.
    ''' </summary>
    Public ReadOnly Property UploadProgress() As IResumableUpload() Implements IUploadProgress.UploadProgress
        Get
            Dim resList As New List(Of IResumableUpload)()
            resList.Add(Me)
            Return resList.ToArray()
        End Get
    End Property
#End Region

#Region "Asynchronous Operations"
    Public Function WriteContent(ByVal content As Stream, ByVal contentType As String, ByVal totalLength As Long, ByVal startIndex As Long) As Long
        ' Returns only the bytes written during this call, not the running total; SaveFromStream
        ' adds startIndex.
        Dim iRead As Long = 0

        Dim strFullPath As String = fileSystemInfo.FullName
        Dim restrictedFiles As String = Common.restrictedFileTypes
        If Not DORLEMEX.isAttachment And Not Common.noTempFile Then
            ' For "C:\docs\a.txt" and user 42 the temp name is "C:\docs\a.txt_42.tmp".
            ' Adding the user keeps uploads from different users apart, and later chunks reuse the same file.
            tempUploadName = getTempUploadName()
            engine.tempUploadName = tempUploadName
            strFullPath = tempUploadName
        End If

        Dim file As New FileInfo(strFullPath)
        Dim fileExt As String = fileSystemInfo.Extension
        ' The restricted list is pipe-separated and each entry is compared with =, against the
        ' extension including its dot, such as ".exe".
        If restrictedFiles.Length > 0 Then
            Dim arrRestricted() As String = Split(restrictedFiles, "|")
            For Each s As String In arrRestricted
                If s = fileExt Then
                    ' Flags the upload error on the engine and returns 0 before any file is opened
                    ' or created.
                    engine.uploadError = True
                    Return 0
                End If
            Next
        End If

        engine.uploadedFile = file
        ' Records the client's total on the file being written; a negative total stores Nothing.
        HierarchyItem.RewriteStream(strFullPath, "TotalContentLength", If(totalLength >= 0, totalLength.ToString(), Nothing))

        ' OpenOrCreate lets later chunks reopen the same file; FileShare.Read lets progress
        ' readers see its length meanwhile.
        Using fs As FileStream = file.Open(FileMode.OpenOrCreate, FileAccess.Write, FileShare.Read)
            ' If the file holds 300 bytes but the chunk starts at 500, the method writes nothing
            ' and returns 0.
            If fs.Length < startIndex Then
                'we are out of sync with the client.  We don't have all of the data that it should have already uploaded.
                'so we should wait for the client to send the missing bytes.
                Return 0
            End If

            ' A chunk starting at 0 is a fresh upload, so any stale partial data is truncated
            ' first.
            If startIndex = 0 Then
                fs.SetLength(0)
            End If

            ' Seek in case append to the existing partial file is required.
            fs.Seek(startIndex, SeekOrigin.Begin)

            Dim buffer As Byte() = New Byte(bufSize - 1) {}
            Dim actualBytesRead As Integer = -1

            Do Until actualBytesRead = 0
                ' Copies until the request stream returns 0; flushing each buffer lets the file's
                ' length track progress for BytesUploaded.
                Dim actualLength As Integer = content.Read(buffer, 0, bufSize)
                actualBytesRead = actualLength
                If actualBytesRead > 0 Then
                    fs.Write(buffer, 0, actualBytesRead)
                    fs.Flush()
                    iRead += actualBytesRead
                End If
            Loop
        End Using
        Return iRead
    End Function
#End Region

#End Region
End Class
