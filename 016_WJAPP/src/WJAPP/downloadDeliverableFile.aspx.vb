' Sends a file from disk to the browser as a download, taking its path from the QS request value.
' A V2 ticket supplies the path in its Extra field. Any other value is decrypted into a
' pipe-separated string, and its path is used only if LegacyAllowed accepts the client and user
' IDs parsed from it. Once a path exists and the file is found, the page writes attachment
' headers, streams the bytes in chunks and ends the response.
Imports GALTEVIO.Framework

Namespace WJAPP
Public Class downloadDeliverableFile
    Inherits System.Web.UI.Page
    Private u As New GALTEVIO.Framework.Utilities

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sFilePath As String = ""
        Dim sQS As String = u.OverrideBlank(Request("QS"))
        If GALTEVIO.Framework.AuthTicket.IsV2(sQS) Then
            Dim oTicket As GALTEVIO.Framework.AuthTicket.Claims = Nothing
            If GALTEVIO.Framework.AuthTicket.TryParseV2(sQS, "webdav", oTicket) Then
                sFilePath = oTicket.Extra
            End If
        Else
            Dim sQSDecrypted As String = u.Decrypt(sQS, True, False)
            Dim aQS() As String = sQSDecrypted.Split("|")
            ' With fewer than three fields there is no path field, so the page returns without
            ' changing the response.
            If (aQS.Length < 3) Then Return
            Dim lClientID As Long
            Dim lUserID As Long
            Dim sLegacyFilePath As String
            ' Five fields put client, user and path at positions 1, 2 and 4. Any other count of
            ' three or more uses positions 0, 1 and 2.
            If (aQS.Length = 5) Then
                lClientID = CLng(u.OverrideBlank(aQS(1)))
                lUserID = CLng(u.OverrideBlank(aQS(2)))
                sLegacyFilePath = u.OverrideBlank(aQS(4))
            Else
                lClientID = CLng(u.OverrideBlank(aQS(0)))
                lUserID = CLng(u.OverrideBlank(aQS(1)))
                sLegacyFilePath = u.OverrideBlank(aQS(2))
            End If
            If GALTEVIO.Framework.AuthTicket.LegacyAllowed("v1-download", lClientID, lUserID) Then
                sFilePath = sLegacyFilePath
            End If
        End If
        ' An empty path, from a failed ticket parse or a refused legacy check, leaves the page to
        ' render normally.
        If (sFilePath.Length > 0) Then
            Dim sFileName As String = ""
            Dim iSlash As Integer = sFilePath.LastIndexOf("\")
            ' The name is the text after the last backslash, so "D:\a\b.pdf" gives "b.pdf". A path
            ' with no backslash is used whole.
            If ((iSlash >= 0) And (iSlash < sFilePath.Length)) Then
                sFileName = sFilePath.Substring(iSlash + 1)
            Else
                sFileName = sFilePath
            End If

            Dim oDownloadFile = New System.IO.FileInfo(sFilePath)

            If (oDownloadFile.Exists) Then

                Dim sFile As New System.IO.FileStream(oDownloadFile.FullName, System.IO.FileMode.Open, System.IO.FileAccess.Read)
                Try

                ' The chunk size comes from the DownloadChunkSize app setting and defaults to
                ' 1024000 bytes.
                Dim lChunkSize As Long = u.OverrideBlank(u.GetAppSetting("DownloadChunkSize"), CLng(1024000), "")
                Dim lStartPosition As Long
                Dim lRemainingBytes As Long = sFile.Length
                Dim oEFileMgmt As New System.IO.BinaryReader(sFile)
                Response.ClearContent()
                Response.Buffer = True
                Response.ContentType = "application/octet-stream"
                Response.AddHeader("Content-Length", CStr(oDownloadFile.Length))
                Response.AddHeader("Content-Disposition", "attachment; filename=""" & sFileName & """")
                lStartPosition = 0
                While (lStartPosition < lRemainingBytes)
                    ' The last chunk is cut to what remains. A 2,500,000-byte file is sent as
                    ' 1,024,000, 1,024,000, then 452,000 bytes.
                    If (lRemainingBytes < lStartPosition + lChunkSize) Then lChunkSize = lRemainingBytes - lStartPosition
                    Response.BinaryWrite(oEFileMgmt.ReadBytes(CInt(lChunkSize)))
                    Response.Flush()
                    lStartPosition = lStartPosition + lChunkSize
                End While
                sFile.Close()
                ' Clearing the reference keeps the Finally block from closing the stream a second
                ' time.
                sFile = Nothing
                Response.Close()
                Response.End()
                Finally
                    If (sFile IsNot Nothing) Then sFile.Close()
                End Try
            End If
        End If
    End Sub

End Class
End Namespace
