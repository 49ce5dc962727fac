' Sends a stored attachment to the browser as a download. The company comes either from an
' encrypted "a" query value or from the signed-in session through InitPage. A positive
' AttachmentKey is redirected to the company's WebDAV store when one is configured; otherwise the
' file is streamed in chunks from FileRoot\<company>\Attachments\<key>.<extension>. A zero or
' negative key is negated and treated as a digital-asset file version, and the request is
' redirected to the digital-asset download page.
Imports GALTEVIO.Framework

Namespace CommonPages
    Public Class attachment_download
    Inherits GALTEVIO.Framework.Page

        ''' <summary>
        ''' Full disk path of the attachment, built from FileRoot, the company key, the attachment
        ''' key and the extension of the stored FileName.
        ''' </summary>
        Private msFullPath As String
        Private mlAttachmentKey As Long
        Private mlUserKey As Long
        Private mlCompanyKey As Long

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
            Dim dr As DataRow
            ClientVendorAllowed = True
            ' With an "a" value InitPage is not called, and the company key is the second
            ' pipe-separated field of the decrypted text. For example, a decrypted "0|42" gives
            ' company 42, the same "0|" & key form the redirects below and the thumbnail page
            ' encrypt.
            If OverrideNull(QS("a", False)).Length > 0 Then
                mlCompanyKey = Decrypt(QS("a", False), True, False).Split("|")(1)
            Else
                InitPage()
                mlCompanyKey = s.CompanyKey
            End If
            If Len(OverrideBlank(QS("AttachmentKey", False))) > 0 Then
                mlAttachmentKey = QS("AttachmentKey", False)

                If mlAttachmentKey > 0 Then
                    ' Each Response.Redirect below ends the response, so the disk path after the
                    ' Select runs only for server types the Select does not match.
                    If f.usingWebDAV(mlCompanyKey) Then

                        Dim sOptions As GALTEVIO.Framework.WebDAVServerOptions = f.GetWebDAVServerOptions(mlCompanyKey, 0)

                        db.RemoveParameters(False)
                        db.AddParameter("@AttachmentKey", mlAttachmentKey, 0, 0)
                        Dim rAttachment As DataRow = db.ExecuteDataRow("sptAttachmentGet")
                        Dim path As String
                        Dim fileName As String
                        Dim fileID As String
                        If rAttachment IsNot Nothing Then
                            path = OverrideNull(rAttachment("Path"))
                            fileName = OverrideNull(rAttachment("FileName"))
                            fileID = OverrideNull(rAttachment("FileID"))
                        End If

                        Select Case sOptions.type
                            Case Framework.WebDAV.ServerType.WJWebDAV, Framework.WebDAV.ServerType.RACKSPACE
                                ' The URL is serverURL with a trailing slash, then "attachments/",
                                ' then the URL-path-encoded folder and file name, with the
                                ' encrypted company key passed in the same "a" form this page
                                ' accepts.
                                Response.Redirect(EndsWith(sOptions.serverURL, "/") & "attachments/" & Server.UrlPathEncode(EndsWith(path, "/") & fileName) & "?a=" & Encrypt("0|" & mlCompanyKey, True, False, False))
                            Case Framework.WebDAV.ServerType.BOX
                                Dim oBox As New GALTEVIO.Framework.BoxWebDav(s.UserKey, s.CompanyKey, Server, sOptions, Nothing)

                                Response.Redirect(oBox.getDownloadLink(fileID, False))
                            Case Framework.WebDAV.ServerType.DROPBOX
                                Response.Redirect(DropBoxWebDAV.downloadURL("attachments/" & Server.UrlPathEncode(EndsWith(path, "/") & fileName), sOptions))
                            ' Matches any server type from FTP100 upward, as well as AMAZON.
                            Case Is >= Framework.WebDAV.ServerType.FTP100, Framework.WebDAV.ServerType.AMAZON
                                Dim oAmazon As GALTEVIO.Framework.AmazonWebDAV = GALTEVIO.Framework.AmazonWebDAV.getAmazonWD(s.UserKey, s.CompanyKey, Server, sOptions, Nothing)

                                Response.Redirect(oAmazon.getDownloadLink("attachments/" & EndsWith(path, "/") & fileName, False))
                        End Select
                    End If
                    msFullPath = GetAppSetting("FileRoot")
                    If Not msFullPath.EndsWith("\") Then msFullPath &= "\"
                    msFullPath = msFullPath & mlCompanyKey & "\Attachments\"
                    db.RemoveParameters(False)
                    db.AddParameter("@AttachmentKey", mlAttachmentKey, 0, 0)
                    dr = db.ExecuteDataRow("sptAttachmentGet")

                    ' Nothing is streamed when no attachment row is found or the file does not
                    ' exist on disk.
                    If db.Populated Then

                        msFullPath = msFullPath & mlAttachmentKey & "." & FileExtension(dr("FileName"))

                        Dim fiFile As New System.IO.FileInfo(msFullPath)
                        Dim stStream As System.IO.FileStream
                        Dim lBytesInChunk As Long
                        Dim lCurrentIndex As Long
                        Dim lTotalFileLength As Long
                        Dim brBinary As System.IO.BinaryReader

                        If fiFile.Exists Then
                            stStream = New System.IO.FileStream(fiFile.FullName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                            Try
                            ' The chunk size comes from the DownloadChunkSize setting and defaults
                            ' to 1,024,000 bytes.
                            lBytesInChunk = OverrideBlank(GetAppSetting("DownloadChunkSize"), 1024000, "")
                            lTotalFileLength = stStream.Length
                            brBinary = New System.IO.BinaryReader(stStream)
                            Response.ClearContent()
                            Response.Buffer = True
                            Response.ContentType = "application/octet-stream"
                            Response.AddHeader("Content-Length", CStr(fiFile.Length))
                            Response.AddHeader("Content-Disposition", "attachment; filename=" & """" & dr("FileName") & """")

                            lCurrentIndex = 0

                            ' The last chunk is trimmed to what remains. A 2,500,000-byte file at
                            ' the default size goes out as 1,024,000, 1,024,000 and 452,000 bytes,
                            ' each flushed to the client as it is written.
                            While lCurrentIndex < lTotalFileLength
                                If lTotalFileLength < (lCurrentIndex + lBytesInChunk) Then
                                    lBytesInChunk = lTotalFileLength - lCurrentIndex
                                End If
                                Response.BinaryWrite(brBinary.ReadBytes(lBytesInChunk))
                                Response.Flush()
                                lCurrentIndex += lBytesInChunk
                            End While
                            ' The stream is closed and cleared before Response.End, which stops
                            ' the request by throwing. As a result, the Finally closes it only
                            ' when something failed mid-transfer.
                            stStream.Close()
                            stStream = Nothing
                            Response.Close()
                            Response.End()
                            Finally
                                If stStream IsNot Nothing Then stStream.Close()
                            End Try
                        End If

                    End If

                Else
                    'download old da file, created pre v8
                    Dim lFileVersionKey As Long = 0 - mlAttachmentKey
                    ' Negating gives the version key: AttachmentKey -15 becomes file version 15,
                    ' and 0 stays 0.
                    db.RemoveParameters(False)
                    db.AddParameter("@FileVersionKey", lFileVersionKey, 0, 0)
                    db.AddParameter("@UserKey", s.UserKey, 0, 0)

                    Dim rVersion As DataRow = db.ExecuteDataRow("sptDAFileVersionGet")
                    If rVersion IsNot Nothing Then
                        Dim lFileKey As Long
                        Dim oFile As New DigitalAssets.File(s)
                        lFileVersionKey = OverrideNull(rVersion("FileVersionKey"), 0)
                        lFileKey = OverrideNull(rVersion("FileKey"), 0)
                        oFile.GetFileVersion(lFileVersionKey, s.UserKey)
                        ' When the stored version is not the file's current one, the link names
                        ' that exact version; otherwise it names the file by FileKey.
                        If oFile.CurrentVersionKey <> lFileVersionKey Then
                            Response.Redirect(BuildLink("../da/file_download.aspx", "FileVersionKey=" & lFileVersionKey, False))
                        Else
                            Response.Redirect(BuildLink("../da/file_download.aspx", "FileKey=" & lFileKey, False))
                        End If
                    End If
                End If
            End If

        End Sub

    End Class
End Namespace
