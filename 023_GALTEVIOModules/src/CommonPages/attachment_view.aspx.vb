' Shows an attachment inline in the browser. The row from sptAttachmentGet supplies the original
' FileName, whose extension selects both the disk file
' FileRoot\<LoggedCompanyKey>\Attachments\<key>.<extension> and the MIME type. The whole file is
' read into memory and written with a single BinaryWrite. Nothing is sent when the key is absent,
' no row is found or the file does not exist.
Imports System.IO
Imports GALTEVIO.Framework

Namespace CommonPages
    Public Class attachment_view
    Inherits GALTEVIO.Framework.Page

        Private msFullPath As String
        Private mlAttachmentKey As Long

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
            Dim oFile As FileInfo
            Dim oStream As FileStream
            Dim byBytes As Byte()
            Dim lLength As Long

            ClientVendorAllowed = True
            InitPage()

            If Len(OverrideBlank(QS("AttachmentKey", False))) > 0 Then
                mlAttachmentKey = QS("AttachmentKey", False)
                msFullPath = GetAppSetting("FileRoot")

                If Not msFullPath.EndsWith("\") Then msFullPath = msFullPath & "\"
                msFullPath = msFullPath & s.Session("LoggedCompanyKey") & "\Attachments\"

                db.AddParameter("@AttachmentKey", mlAttachmentKey, 0, 0)

                Dim dr As DataRow
                dr = db.ExecuteDataRow("sptAttachmentGet")

                If db.Populated Then
                    msFullPath = msFullPath & mlAttachmentKey & "." & FileExtension(dr("FileName"))
                    oFile = New FileInfo(msFullPath)

                    If oFile.Exists Then
                        oStream = oFile.OpenRead()
                        ' The buffer is sized to the stream's length, so the whole file is held in
                        ' memory before it is sent.
                        ReDim byBytes(oStream.Length - 1)
                        lLength = oStream.Read(byBytes, 0, oStream.Length)
                        oStream.Close()

                        Response.ClearContent()
                        Response.Buffer = True
                        Response.ContentType = MimeType(FileExtension(dr("FileName")))
                        Response.AddHeader("Content-Length", CStr(oFile.Length))
                        ' "inline" asks the browser to display the file rather than save it,
                        ' unlike the "attachment" disposition used by the download page.
                        Response.AddHeader("Content-Disposition", "inline; filename=" & """" & dr("FileName") & """")
                        Response.BinaryWrite(byBytes)
                        Response.Flush()
                        ' Response.End stops processing after the flush, so no page markup follows
                        ' the file bytes.
                        Response.Close()
                        Response.End()
                    End If
                End If
            End If
        End Sub

    End Class
End Namespace
