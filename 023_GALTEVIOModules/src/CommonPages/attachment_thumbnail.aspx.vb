' Returns a small image for an attachment. After InitPage the company always comes from the
' session, and the attachment row is read with sptAttachmentGet. For a WebDAV company the browser
' is redirected to the stored file with height and width set to mlSize. Otherwise a file on disk
' with a known image extension is scaled by KnownImage, and any other existing file gets a
' placeholder from UnknownImage showing its extension. A missing row or file produces no image.
Imports System.Drawing
Imports GALTEVIO.Framework

Namespace CommonPages
    Partial Public Class attachment_thumbnail
    Inherits GALTEVIO.Framework.Page

        Private msFullPath As String
        Private mlAttachmentKey As Long
        ''' <summary>
        ''' Edge length in pixels of the square the thumbnail must fit in, also sent as the WebDAV
        ''' height and width.
        ''' </summary>
        Private mlSize As Long = 200
        Private oFile As System.IO.FileInfo
#Region " Web Form Designer Generated Code "

        'This call is required by the Web Form Designer.
        <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

        End Sub

        Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
            'CODEGEN: This method call is required by the Web Form Designer
            'Do not modify it using the code editor.
            InitializeComponent()
        End Sub

#End Region

        Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Dim lCompanyKey As Long = OverrideBlank(QS("CompanyKey", False), 0, "")

            ClientVendorAllowed = True

            InitPage()
            ' The company key read from the query string above is replaced here by the session's
            ' company.
            lCompanyKey = s.CompanyKey

            If Len(OverrideBlank(QS("AttachmentKey", False))) > 0 Then
                mlAttachmentKey = QS("AttachmentKey", False)
                msFullPath = GetAppSetting("FileRoot")

                If Not msFullPath.EndsWith("\") Then msFullPath &= "\"
                msFullPath &= lCompanyKey & "\Attachments\"

                db.AddParameter("@AttachmentKey", mlAttachmentKey, 0, 0)

                Dim dr As DataRow
                dr = db.ExecuteDataRow("sptAttachmentGet")

                If db.Populated Then
                    If f.usingWebDAV(lCompanyKey) Then
                        Dim sOptions As GALTEVIO.Framework.WebDAVServerOptions = f.GetWebDAVServerOptions(lCompanyKey, 0)
                        Dim path As String
                        Dim fileName As String
                        Dim fileID As String
                        path = OverrideNull(dr("Path"))
                        fileName = OverrideNull(dr("FileName"))
                        fileID = OverrideNull(dr("FileID"))
                        ' EscapeDataString encodes "/" as %2F; putting it back keeps folder
                        ' separators as real path segments in the URL.
                        Response.Redirect(EndsWith(sOptions.serverURL, "/") & "attachments/" & Uri.EscapeDataString(EndsWith(path, "/") & fileName).Replace("%2F", "/") & "?a=" & Encrypt("0|" & lCompanyKey, True, False, False) & "&height=" & mlSize.ToString & "&width=" & mlSize.ToString)
                    Else
                        msFullPath &= mlAttachmentKey & "." & FileExtension(dr("FileName"))
                        oFile = New System.IO.FileInfo(msFullPath)

                        If oFile.Exists Then
                            ' The extension is compared in upper case without its dot, so
                            ' "photo.Jpg" matches "JPG".
                            Select Case Replace(UCase(oFile.Extension), ".", "")
                                Case "JPG", "JPEG", "BMP", "EMF", "EXIF", "GIF", "ICO", "PNG", "TIFF", "WMF"
                                    KnownImage()
                                Case Else
                                    UnknownImage(oFile.Name)
                            End Select
                        End If
                    End If
                End If
            End If
        End Sub

        ''' <summary>A thumbnail of the image file (msFullPath): scaled down to fit mlSize by mlSize, keeping its proportions.</summary>
        Private Sub KnownImage()
            Using oImage As Image = Image.FromFile(msFullPath)
                ' The scale is capped at 1, so small images are never enlarged. An 800 by 400
                ' image gives min(0.25, 0.5) = 0.25 and a 200 by 100 thumbnail, while 100 by 50
                ' stays as is. Math.Max keeps each side at least one pixel.
                Dim dScale As Double = Math.Min(1.0, Math.Min(mlSize / oImage.Width, mlSize / oImage.Height))
                Using oThumb As New Bitmap(oImage, Math.Max(1, CInt(oImage.Width * dScale)), Math.Max(1, CInt(oImage.Height * dScale)))
                    Response.ContentType = "image/jpeg"
                    oThumb.Save(Response.OutputStream, Imaging.ImageFormat.Jpeg)
                End Using
            End Using
        End Sub

        ''' <summary>
        ''' Draws the upper-cased extension of sName in black on a white square of mlSize pixels,
        ''' centred horizontally at x = mlSize / 2 and 30 pixels down, and sends it as a GIF.
        ''' </summary>
        Private Sub UnknownImage(ByVal sName As String)
            Dim oBitmap As Bitmap = New Bitmap(mlSize, mlSize, Imaging.PixelFormat.Format16bppRgb555)
            Dim oStringFormat As New StringFormat
            Dim oGraphics As Graphics = Graphics.FromImage(oBitmap)

            oGraphics.Clear(Color.White)
            oGraphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            oStringFormat.Alignment = StringAlignment.Center
            Using oFont As New Font("arial black", 24, FontStyle.Italic)
                oGraphics.DrawString(FileExtension(sName).ToUpper, oFont, Brushes.Black, mlSize / 2, 30, oStringFormat)
            End Using
            oGraphics.Dispose()
            oStringFormat.Dispose()
            Response.ContentType = "image/gif"
            oBitmap.Save(Response.OutputStream, Imaging.ImageFormat.Gif)
            oBitmap.Dispose()
        End Sub

    End Class
End Namespace
