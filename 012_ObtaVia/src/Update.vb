' Downloads an update archive from a fixed path under the configured base URL and unpacks it into
' the web application's root folder. getUpdate reads the whole response into memory and opens it
' as a zip. It then checks that every entry resolves to a path inside that root, and extracts only
' if all of them do. Any failure is logged through writeMessage and returns False. The call needs
' a current HTTP context, since the destination folder is mapped from it.
Imports ITHit.WebDAV.Server
Imports System.IO
Imports Chilkat

Public Class Update
    Dim u As New Utilities

    ''' <summary>
    ''' Sends each message to the shared logger with no second argument, using Information level
    ''' unless the caller chooses another.
    ''' </summary>
    Private Sub writeMessage(ByVal message As String, Optional ByVal level As ITHit.WebDAV.Logger.LogLevel = ITHit.WebDAV.Logger.LogLevel.Information)
        Common.writeMessage(message, Nothing, level)
    End Sub
    Public Function getUpdate() As Boolean

        Try

            Dim url As String = u.EndsWith(Common.DORLEMEXUrl, "/") & "WebDAVUpdate/WebDAVUpdate.zip"
            writeMessage("Attempting to download update file at: " & url)
            Dim req As System.Net.WebRequest
            req = System.Net.WebRequest.Create(url)
            If Not req Is Nothing Then
                Dim memStream As MemoryStream
                memStream = New MemoryStream()
                Using resp As System.Net.WebResponse = req.GetResponse(), stream As System.IO.Stream = resp.GetResponseStream()

                Dim buffer(4096) As Byte
                Dim blockSize As Integer
                ' Copies the response block by block until Read returns zero, so the archive's
                ' full length is known before the byte array is sized.
                While True
                    blockSize = stream.Read(buffer, 0, 4096)
                    If blockSize > 0 Then
                        memStream.Write(buffer, 0, blockSize)
                    End If
                    If blockSize <= 0 Then Exit While
                End While
                End Using
                ' An empty download gives a zero-length array; the else branch below only logs, so
                ' the function falls through to return False.
                Dim byteArray(CInt(memStream.Length) - 1) As Byte
                If memStream.Length > 0 Then
                    memStream.Position = 0
                    memStream.Read(byteArray, 0, CInt(memStream.Length))

                    Dim destination As String = System.Web.HttpContext.Current.Server.MapPath("~")
                    writeMessage("About to apply the update to: " & destination)

                    Dim zip As Zip = New Zip
                    Dim glob As [Global] = New [Global]

                    glob.UnlockBundle("YOUR_CHILKAT_UNLOCK_CODE")
                    With zip
                        Try
                            If .OpenFromMemory(byteArray) Then
                                ' Every entry must land inside the application root before any file is written.
                                Dim root As String = Path.GetFullPath(destination).TrimEnd("\"c, Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
                                ' Each entry name has its backslashes turned into slashes and is
                                ' combined with root. An entry such as ..\web.config resolves
                                ' above root, fails the prefix test and rejects the whole archive
                                ' before anything is written. Because root ends in a separator, a
                                ' sibling folder such as C:\app2 does not match a root of C:\app\.
                                For i As Integer = 0 To .NumEntries - 1
                                    If Not Path.GetFullPath(Path.Combine(root, .GetEntryByIndex(i).FileName.Replace("\", "/"))).StartsWith(root, StringComparison.OrdinalIgnoreCase) Then
                                        writeMessage("The update holds a file outside the application root: " & .GetEntryByIndex(i).FileName)
                                        Return False
                                    End If
                                Next
                                ' The result is Extract's own success flag.
                                Return .Extract(destination)
                            Else
                                writeMessage("An error occurred white opening the zip")
                                Return False
                            End If
                        Catch ex As Exception
                            writeMessage("An error occurred white extracting the zip")
                            Return False
                        End Try
                    End With
                Else
                    writeMessage("Zip file was empty")
                End If

            End If
        Catch ex As Exception
            ' Covers failures in the request or the download itself, such as a URL that cannot be
            ' reached or a failed response.
            writeMessage("An error occurred while checking Evrebex for an update")
            Return False
        End Try
        Return False

    End Function

End Class
