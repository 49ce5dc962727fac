' Serves one of two requests for company attachments. With Download=1 in the query string it looks
' up an attachment row by key and streams the stored file back inline; otherwise it takes the
' first uploaded file, records it with sptAttachmentInsert and saves it to disk. Both paths share
' one folder: FileRoot, then the company key, then Attachments. Each stored file is named by its
' attachment key plus the original extension, so the identity returned by the insert is what a
' later download uses to find the file. An error replies with its message; a normal finish writes
' "complete".
Imports System.IO
Imports WebSupergoo.ABCUpload6

Namespace Services
Partial Public Class attachments
    Inherits GALTEVIO.Framework.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim oUploader As New Upload
        Dim oFile As UploadedFile
        Dim oFileInfo As System.IO.FileInfo
        Dim oFileStream As System.IO.FileStream
        Dim byBuffer() As Byte
        Dim lBytesRead As Long
        Dim iAttachmentKey As Long
        ClientVendorAllowed = True
        InitPage()
        Dim lCompanyKey As Long = s.CompanyKey
        Dim sFileRoot As String = GetAppSetting("FileRoot")
        ' The separator is added only when missing, so a FileRoot of "D:\Files" or "D:\Files\"
        ' both give "D:\Files\42\Attachments\" for company key 42.
        If Not sFileRoot.EndsWith("\") Then
            sFileRoot &= "\"
        End If
        sFileRoot &= lCompanyKey & "\Attachments\"

        Try
            If OverrideBlank(Request.QueryString("Download"), 0, "") = 1 Then
                iAttachmentKey = OverrideBlank(Request.QueryString("AttachmentKey"), 0, "")
                ' A missing or zero key stops the download before any database call.
                If iAttachmentKey = 0 Then
                    Response.Write("Invalid File")
                    Exit Sub
                End If

                moData.RemoveParameters(False)
                moData.AddParameter("@AttachmentKey", iAttachmentKey, 0, 0)
                Dim oRow As DataRow = moData.ExecuteDataRow("sptAttachmentGet")
                If moData.Populated Then
                    ' The file on disk is named by the key, not by the user's file name. The
                    ' FileName column only supplies the extension here and the suggested name in
                    ' the header below.
                    sFileRoot = sFileRoot & iAttachmentKey & "." & FileExtension(oRow("FileName"))
                    oFileInfo = New FileInfo(sFileRoot)

                    ' If the row exists but the file does not, nothing is streamed and the request
                    ' ends with "complete".
                    If oFileInfo.Exists Then
                        oFileStream = oFileInfo.OpenRead
                        ' The buffer holds exactly Length bytes: a 1,000-byte file gives ReDim
                        ' byBuffer(999), indices 0 to 999. The Integer conversion throws
                        ' OverflowException for a file longer than Integer.MaxValue bytes.
                        ReDim byBuffer(CType(oFileStream.Length - 1, Integer))
                        lBytesRead = oFileStream.Read(byBuffer, 0, CType(oFileStream.Length, Integer))
                        oFileStream.Close()
                        Response.ClearContent()
                        Response.Buffer = True
                        Response.ContentType = MimeType(FileExtension(oRow("FileName")))
                        Response.AddHeader("Content-Length", oFileInfo.Length)
                        Response.AddHeader("Content-Disposition", "inline; filename=""" & oRow("FileName") & """")
                        Response.BinaryWrite(byBuffer)
                        Response.Flush()
                        Response.Close()
                        Response.End()
                    End If
                End If
            Else
                'Use the first file we find;
                oFile = oUploader.Files(0)

                Dim sAssociatedEntity As String = OverrideBlank(Request.Form("Entity"))
                Dim lEntityKey As Long = OverrideBlank(Request.Form("EntityKey"), 0, "")
                Dim sFileName As String = oFile.WinSafeFileName
                Dim lAddedBy As Long = OverrideBlank(Request.Form("UserKey"), 0, "")
                Dim sComments As String = OverrideBlank(Request.Form("FileComments"), "")

                ' Both an entity name and a positive entity key are required. Otherwise no row or
                ' file is written and the reply is still "complete".
                If sAssociatedEntity.Length > 0 And lEntityKey > 0 Then
                    moData.RemoveParameters(False)
                    d.AddParameter("@CompanyKey", s.CompanyKey, 0, 0)
                    moData.AddParameter("@AssociatedEntity", sAssociatedEntity, 0, 0)
                    moData.AddParameter("@EntityKey", lEntityKey, 0, 0)
                    moData.AddParameter("@AddedBy", lAddedBy, 0, 0)
                    moData.AddParameter("@FileName", sFileName, 0, 0)
                    moData.AddParameter("@Comments", sComments, 0, 0)
                    moData.AddIdentity("@oIdentity")
                    moData.ExecNonQuery("sptAttachmentInsert")
                    ' The identity must be read before saving because it becomes the stored file
                    ' name.
                    iAttachmentKey = moData.GetIdentity("@oIdentity")

                    If FolderExists(sFileRoot, True) Then
                        sFileRoot = sFileRoot & iAttachmentKey & "." & FileExtension(oFile.WinSafeFileName)
                        ' MacBinary uploads go through SaveSFM and all others through SaveAs, to
                        ' the same key-based path.
                        If oFile.MacBinary Then
                            oFile.SaveSFM(sFileRoot)
                        Else
                            oFile.SaveAs(sFileRoot)
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            writemsg(ex.Message)
        End Try

        Response.Write("complete")

    End Sub

    ''' <summary>
    ''' Ending the response here keeps the "complete" marker from being written after an error
    ''' message.
    ''' </summary>
    Private Sub writemsg(ByVal message As String)
        Response.Write(message)
        Response.End()
    End Sub

End Class
End Namespace
