' Streams a saved chargeback batch file to the browser as an attachment. Page_Load builds the file
' path from the FileRoot setting, the session's LoggedCompanyKey and the CBBatchKey query value.
' When that file exists, it sends the file in chunks and then ends the response. With no key or no
' file, the page carries on normally.
Namespace Billing
Public Class chargebackfile_download
    Inherits GALTEVIO.Framework.Page

    Private msFullPath As String
    Private mlCBBatchKey As Long

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ClientVendorAllowed = True
        InitPage()
        DualModeQS = True

        If Len(OverrideBlank(QS("CBBatchKey", False))) > 0 Then
            mlCBBatchKey = QS("CBBatchKey", False)
            msFullPath = GetAppSetting("FileRoot")
            ' A separator is added only when FileRoot lacks one, so the company folder never runs
            ' into the root name.
            If Not msFullPath.EndsWith("\") Then msFullPath &= "\"
            msFullPath &= s.Session("LoggedCompanyKey") & "\Chargebacks\"
            ' For company 7 and batch 42 the path ends in \7\Chargebacks\42\Chargebacks_42.DAT.
            msFullPath &= mlCBBatchKey & "\Chargebacks_" & mlCBBatchKey & ".DAT"

            Dim tFileInfo As New System.IO.FileInfo(msFullPath)
            If tFileInfo.Exists Then
                Dim tFileStream As System.IO.FileStream
                Dim lChunk As Long
                Dim lSize As Long
                Dim lBytesRead As Long
                Dim tBinary As System.IO.BinaryReader

                tFileStream = New System.IO.FileStream(tFileInfo.FullName, IO.FileMode.Open, IO.FileAccess.Read)
                Try
                ' Chunk size comes from the DownloadChunkSize setting, with 1024000 bytes passed
                ' to OverrideBlank as the fallback.
                lChunk = OverrideBlank(GetAppSetting("DownloadChunkSize"), 1024000L, "")
                lSize = tFileStream.Length
                tBinary = New System.IO.BinaryReader(tFileStream)
                Response.ClearContent()
                Response.Buffer = True
                Response.ContentType = "application/octet-stream"
                Response.AddHeader("Content-Length", tFileInfo.Length)
                Response.AddHeader("Content-Disposition", "attachment; filename=""Chargebacks_" & mlCBBatchKey & ".DAT""")

                lBytesRead = 0
                ' For a 2,500,000-byte file and 1,024,000-byte chunks, two full chunks are
                ' written. lChunk is then cut to 452,000, so the last read stops exactly at the
                ' end of the file and the loop exits.
                Do While lBytesRead < lSize
                    If lSize < (lBytesRead + lChunk) Then
                        lChunk = lSize - lBytesRead
                    End If
                    Response.BinaryWrite(tBinary.ReadBytes(lChunk))
                    Response.Flush()
                    lBytesRead += lChunk
                Loop

                Finally
                    If tBinary IsNot Nothing Then tBinary.Close()
                    tFileStream.Close()
                End Try
                tFileStream = Nothing

                ' Closing and ending the response here keeps the page's own output from being
                ' appended after the file bytes.
                Response.Close()
                Response.End()
            End If
        End If

    End Sub
End Class
End Namespace
