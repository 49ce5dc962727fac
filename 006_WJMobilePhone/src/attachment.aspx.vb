' Sends a stored attachment file to the response, chosen by the AttachmentKey and Action query
' string values. Page_Load builds the disk path from the FileRoot setting, the company key and the
' attachment key, looks up the attachment record, and dispatches to one output routine when the
' file exists. The fields fullPath, attachmentKey, targetSize, attachmentFile and action are
' filled in Page_Load and read by those routines, so they only work after a successful lookup.
' Full view and download send the raw bytes, thumbnail sends a scaled JPEG or a placeholder GIF,
' and embed writes Flash markup that points back at this page.
Imports Microsoft.VisualBasic
Imports GALTEVIO.BSD
Imports GALTEVIO.Framework
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Drawing2D
Imports System.Net.Mail
Imports System.IO

Public Class attachment
    Inherits GALTEVIO.Framework.MobilePage

    ''' <summary>
    ''' Numbered from 1 because the Action query string value is converted straight into this enum:
    ''' 1 full view, 2 thumbnail, 3 download, 4 embed.
    ''' </summary>
    Public Enum AttachmentAction
        FullView = 1
        ThumbnailView
        Download
        Embed
    End Enum


    Dim fullPath As String
    Dim attachmentKey As Long
    ''' <summary>
    ''' Default thumbnail edge length in pixels, replaced by the TargetSize query value; it is also
    ''' the side of the placeholder square.
    ''' </summary>
    Dim targetSize As Long = 200
    Dim attachmentFile As FileInfo
    Dim action As AttachmentAction = AttachmentAction.FullView

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If initRequest(True) Then
            ' When Action is blank the field keeps its FullView default.
            If u.OverrideBlank(QS("Action", False)).Length > 0 Then action = QS("Action", False)
            ' A positive key reads an attachment record; a zero or blank key skips this branch,
            ' and a negative key is handled below only for downloads.
            If u.OverrideBlank(QS("AttachmentKey", False)).Length > 0 And u.OverrideBlank(QS("AttachmentKey", False), 0, "") > 0 Then
                attachmentKey = QS("AttachmentKey", False)
                If u.OverrideBlank(QS("TargetSize", False)).Length > 0 Then targetSize = QS("TargetSize", False)

                fullPath = u.GetAppSetting("FileRoot")
                ' Ensures exactly one separator before the company folder is appended.
                If Not fullPath.EndsWith("\") Then fullPath += "\"
                fullPath += companyKey.ToString & "\Attachments\"
                d.AddParameter("@AttachmentKey", attachmentKey, 0, 0)
                Dim row As DataRow = d.ExecuteDataRow("sptAttachmentGet")
                ' A zero Populated count means no record, so nothing is written to the response.
                If d.Populated <> 0 Then
                    ' Files are stored under the key plus the extension of the original name, so
                    ' key 42 with "report.pdf" becomes "42." followed by whatever FileExtension
                    ' returns for that name.
                    fullPath += attachmentKey & "." & u.FileExtension(row("FileName"))
                    attachmentFile = New FileInfo(fullPath)
                    ' A record whose file is missing from disk also produces no output.
                    If attachmentFile.Exists Then
                        Select Case action
                            Case AttachmentAction.FullView : displayFull()
                            Case AttachmentAction.ThumbnailView : displayThumbnail()
                            Case AttachmentAction.Download : downloadFile()
                            Case AttachmentAction.Embed : embedObject()
                        End Select
                    End If
                End If
            ElseIf action = AttachmentAction.Download And u.OverrideBlank(QS("AttachmentKey", False), 0, "") < 0 Then
                attachmentKey = QS("AttachmentKey", False) * -1
                ' Clears any earlier parameters before the version lookup.
                d.RemoveParameters(False)

                d.AddParameter("@FileVersionKey", attachmentKey, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                Dim row As DataRow = d.ExecuteDataRow("sptDAFileVersionGet")
                If d.Populated <> 0 Then
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the whole file into memory and returns it inline, with the content type taken from the
    ''' file's extension.
    ''' </summary>
    Private Sub displayFull()

        Dim sourceFileStream As FileStream
        Dim fileContentBytes As Byte()
        Dim bytesRead As Long
        Dim contentLength As Long
        Dim fileName As String

        sourceFileStream = attachmentFile.OpenRead
        ' The ReDim bound is the last index, so Length - 1 yields an array of exactly Length
        ' bytes.
        contentLength = CType(sourceFileStream.Length - 1, Long)
        ReDim fileContentBytes(contentLength)
        bytesRead = sourceFileStream.Read(fileContentBytes, 0, CType(sourceFileStream.Length, Integer))
        fileName = attachmentFile.Name
        sourceFileStream.Close()

        Response.ClearContent()
        Response.Buffer = True
        Response.ContentType = u.MimeType(u.FileExtension(fileName))
        Response.AddHeader("Content-Length", attachmentFile.Length)
        Response.AddHeader("Content-Disposition", "inline; filename=""" & fileName & """")
        Response.BinaryWrite(fileContentBytes)
        Response.Flush()
        ' Closing and ending the response stops the page from appending any further output after
        ' the file bytes.
        Response.Close()
        Response.End()
    End Sub

    Private Sub displayThumbnail()
        Dim sourceImage As Bitmap = Nothing
        Dim thumbnail As Image = Nothing
        Dim resizeRatio As Single
        Dim scaledThumbWidth As Integer
        Dim scaledThumbHeight As Integer
        Dim sourceWidth As Integer
        Dim sourceHeight As Integer

        ' Normalises the extension for matching, e.g. ".png" becomes "PNG".
        Select Case Replace(UCase(attachmentFile.Extension), ".", "")
            Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
                Try
                    sourceImage = New Bitmap(fullPath)

                    sourceWidth = sourceImage.Width
                    sourceHeight = sourceImage.Height

                    Dim maxSize As Integer = targetSize

                    ' Only images larger than targetSize are shrunk, keeping the aspect ratio:
                    ' 800x600 with 200 gives 200x150, 300x900 gives 67x200, and a square image
                    ' becomes 200x200.
                    If sourceWidth > maxSize Or sourceHeight > maxSize Then
                        If sourceWidth > sourceHeight Then
                            scaledThumbWidth = maxSize
                            scaledThumbHeight = CInt((sourceHeight * maxSize) / sourceWidth)
                        ElseIf sourceHeight > sourceWidth Then
                            scaledThumbWidth = CInt((sourceWidth * maxSize) / sourceHeight)
                            scaledThumbHeight = maxSize
                        Else
                            scaledThumbWidth = maxSize
                            scaledThumbHeight = maxSize
                        End If
                    Else
                        scaledThumbWidth = sourceWidth
                        scaledThumbHeight = sourceHeight
                    End If

                    ' No abort callback is passed, and the scaled image is encoded as JPEG below.
                    thumbnail = sourceImage.GetThumbnailImage(scaledThumbWidth, scaledThumbHeight, Nothing, Nothing)

                    Response.ContentType = "image/jpg"
                    thumbnail.Save(Response.OutputStream, ImageFormat.Jpeg)

                Catch
                Finally
                    ' Any failure loading or encoding the image is swallowed, leaving the response
                    ' without image data; these lines dispose whichever images were created.
                    If Not IsNothing(thumbnail) Then thumbnail.Dispose()
                    If Not IsNothing(sourceImage) Then sourceImage.Dispose()
                End Try
            Case Else
                ' Non-image files get a white square placeholder of targetSize pixels with the
                ' upper-cased extension drawn centred horizontally, 30 pixels from the top.
                Dim bitmap As Bitmap = New Bitmap(CInt(targetSize), CInt(targetSize), PixelFormat.Format16bppRgb555)
                Dim sf As StringFormat = New StringFormat
                Dim graphic As Graphics = Graphics.FromImage(bitmap)

                graphic.Clear(Color.White)
                graphic.SmoothingMode = SmoothingMode.AntiAlias
                sf.Alignment = StringAlignment.Center
                Dim drawFont As Font = New Font("arial black", 24, FontStyle.Italic)
                graphic.DrawString(u.FileExtension(attachmentFile.Name).ToUpper, drawFont, Brushes.Black, targetSize / 2, 30, sf)
                Response.ContentType = "image/gif"
                bitmap.Save(Response.OutputStream, ImageFormat.Gif)
                drawFont.Dispose()
                graphic.Dispose()
                sf.Dispose()
                bitmap.Dispose()
        End Select

    End Sub

    ''' <summary>
    ''' Streams the file as an attachment in chunks so it never has to be held in memory at once.
    ''' </summary>
    Private Sub downloadFile()
        Dim fs As New FileStream(attachmentFile.FullName, FileMode.Open, FileAccess.Read)
        Try
        ' Chunk size comes from the DownloadChunkSize setting, defaulting to 1024000 bytes.
        Dim chunkSize As Long = u.OverrideBlank(u.GetAppSetting("DownloadChunkSize"), 1024000, "")
        Dim dataToRead As Long
        Dim fileSize As Long
        Dim br As BinaryReader
        Dim fileName As String

        ' The download name is the stored name (key and extension), not the original file name.
        fileName = fullPath.Substring(fullPath.LastIndexOf("\") + 1)
        fileSize = fs.Length
        br = New BinaryReader(fs)

        Response.ClearContent()
        Response.Buffer = True
        Response.ContentType = "application/octet-stream"
        Response.AddHeader("Content-Length", attachmentFile.Length)
        Response.AddHeader("Content-Disposition", "attachment; filename=""" & fileName & """")

        dataToRead = 0

        While dataToRead < fileSize
            ' The last chunk is trimmed to what remains: a 2,500,000 byte file with 1,024,000 byte
            ' chunks is sent as 1,024,000, 1,024,000 and 452,000.
            If fileSize < (dataToRead + chunkSize) Then chunkSize = fileSize - dataToRead

            Response.BinaryWrite(br.ReadBytes(chunkSize))
            ' Flushing after each chunk sends it to the client before the next read.
            Response.Flush()
            dataToRead += chunkSize
        End While

        Finally
            ' The stream is closed even if writing fails partway.
            fs.Close()
        End Try
        fs = Nothing
        Response.Close()
        Response.End()
    End Sub

    ''' <summary>
    ''' Writes Flash object and embed markup sized from the Height and Width query values, which
    ''' default to "0" and are HTML-encoded.
    ''' </summary>
    Private Sub embedObject()

        Dim h As String = Server.HtmlEncode(u.OverrideBlank(QS("Height", False), "0"))
        Dim w As String = Server.HtmlEncode(u.OverrideBlank(QS("Width", False), "0"))

        Dim Tag As String = ""
        Tag &= "<object classid=""clsid:D27CDB6E-AE6D-11cf-96B8-444553540000"" codebase=""http://download.macromedia.com/pub/shockwave/cabs/flash/swflash.cab#version=6,0,40,0"" width=""" & w & """ height=""" & h & """>"
        ' The movie source calls this page again with Action=1, so the player loads the raw file
        ' through displayFull.
        Tag &= "<param name=""movie"" value=""attachment.aspx?AttachmentKey=" & attachmentKey.ToString() & "&Action=1"">"
        Tag &= "<param name=""quality"" value=""high""><param name=""bgcolor"" value=""#FFFFFF"">"
        Tag &= "<param name=""loop"" value=""false"" />"
        Tag &= "<param name=""menu"" value=""false"" />"
        Tag &= "<param name=""salign"" value=""middle"" />"
        Tag &= "<param name=""bgcolor"" value="""" />"
        Tag &= "<embed src=""attachment.aspx?AttachmentKey=" & attachmentKey.ToString() & "&Action=1"" quality=""high"" bgcolor=""#FFFFFF"" width=""" & w & """ height=""" & h & """ align="""" type=""application/x-shockwave-flash"" pluginspage=""http://www.macromedia.com/go/getflashplayer""></embed>"
        Tag &= "</object>"

        Response.Write(Tag)
    End Sub
End Class
