' Sends a report file as an email attachment for a remote request. It validates the request, picks
' the report folder from app settings, turns the FileName parameter into a full path and rejects
' any path outside that folder. It then hands the recipients, subject, body and attachment to
' SMTP. Errors are added to the response instead of being thrown, and client statement files are
' deleted once sending has been tried.
Option Explicit On

Imports System.IO
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Reports.Framework

    Public Class EmailReport
        Inherits RemoteObjectHandler

        Public Function send(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then
                Return response
            End If

            'PM.6.0.1: Read the CommonFilePath setting to see if reports are stored locally.

            Dim CommonFilePath As String = ""
            Dim SaveReportsLocal As Boolean = False

            ' PM.6.2.5: Running reports on demand using the WJScheduler service
            If u.GetAppSetting("CommonFilePath").Length > 0 Then
                ' When CommonFilePath is set and SaveReportsLocal is blank or 0, the file is
                ' combined with CommonFilePath through Path.Combine. For any other
                ' SaveReportsLocal value, or when CommonFilePath is absent, the mapped application
                ' root is used and joined by concatenation after u.EndsWith.
                Dim save_local As Long = u.OverrideBlank(u.GetAppSetting("SaveReportsLocal"), 0)
                If save_local = 0 Then
                    SaveReportsLocal = True
                    CommonFilePath = u.GetAppSetting("CommonFilePath")
                Else
                    CommonFilePath = u.MapPath("")
                End If
            Else
                CommonFilePath = u.MapPath("")
            End If

            'get email parms
            Dim Sender As String = u.OverrideBlank(parms("From"))
            ' Without a sender nothing is sent; the error is recorded and the response is
            ' returned.
            If Sender.Length = 0 Then
                appendError("Invalid From Address")
                Return response
            End If

            Dim ForClientStatements As Boolean = (u.OverrideBlank(parms("ForClientStatements"), 0) <> 0)
            ' Comma-separated recipient lists are converted to semicolon-separated ones.
            Dim ToAddress As String = u.Replace(u.OverrideBlank(parms("To")), ",", ";")
            Dim ccAddress As String = u.Replace(u.OverrideBlank(parms("Cc")), ",", ";")
            Dim bccAddress As String = u.Replace(u.OverrideBlank(parms("Bcc")), ",", ";")
            ' A blank SendIndividualEmails value means True.
            Dim SendIndividual As Boolean = u.OverrideBlank(parms("SendIndividualEmails"), True)
            Dim FileName As String = u.OverrideBlank(parms("FileName"))
            Dim Subject As String = u.OverrideBlank(parms("Subject"))
            Dim Body As String = u.OverrideBlank(parms("Body"))

            Dim i As Integer = FileName.IndexOf("QS=")
            ' For a FileName that holds a QS= value, the text after QS= is decrypted, forward
            ' slashes become backslashes, and the first 18 characters of the result are dropped.
            If i >= 0 Then
                ' this occurs when email started from Scheduler dialog
                ' the email process in RWS spawns a client dialog report interval window with a reportlink
                ' we weren't able to avoid this, as it involves so many reports.
                FileName = FileName.Substring(i + 3)
                FileName = u.Decrypt(FileName)
                FileName = u.Replace(FileName, "/", "\")
                FileName = FileName.Substring(18)
            End If

            If Not SaveReportsLocal Then
                FileName = u.EndsWith(CommonFilePath, "\") + FileName
            Else
                FileName = Path.Combine(CommonFilePath, FileName)
            End If
            ' Both paths are resolved in full first, so a name whose .. segments climb out of the
            ' report folder fails and no mail is sent.
            If Not IsWithinFolder(u.EndsWith(CommonFilePath, "\"), FileName) Then
                appendError("Invalid File Name")
                Return response
            End If
            Try

                Dim mailer As New SMTP(companyKey)
                With mailer

                    ' In individual mode all three lists are added as To recipients. Otherwise cc
                    ' and bcc addresses go to their own headers.
                    If SendIndividual Then

                        '#4362:  Indicate To: header correctly by sending single emails.
                        If ToAddress.Length > 0 Then .AddMultipleTo(ToAddress)
                        If ccAddress.Length > 0 Then .AddMultipleTo(ccAddress)
                        If bccAddress.Length > 0 Then .AddMultipleTo(bccAddress)
                        .SendIndividual = SendIndividual
                        .From = Sender
                        .Subject = Subject
                        .Body = Body
                        .AddAttachment(FileName)
                        .SendMail()

                    Else

                        'PM.6.2.6: Changed the BCC from "CC" to "BCC"
                        If ToAddress.Length > 0 Then .AddMultipleTo(ToAddress)
                        If ccAddress.Length > 0 Then .AddMultipleCc(ccAddress)
                        If bccAddress.Length > 0 Then .AddMultipleBcc(bccAddress)

                        .SendIndividual = SendIndividual
                        .From = Sender
                        .Subject = Subject
                        .Body = Body
                        .AddAttachment(FileName)
                        .SendMail()

                    End If

                End With
            Catch ex As Exception

                ' PM.6.2.5
                appendError("An error occurred while sending the email")
            End Try

            ' The file is deleted whether or not sending succeeded, because the Catch above only
            ' records the error.
            If ForClientStatements Then
                File.Delete(FileName)
            End If

            setEndTime()

            Return response
        End Function

        ''' <summary>
        ''' True only when filePath resolves to a location inside folder. The separator is appended
        ''' so that a folder named Reports does not prefix-match a sibling named ReportsOld. Case is
        ''' ignored, and any path that GetFullPath rejects gives False.
        ''' </summary>
        Private Function IsWithinFolder(ByVal folder As String, ByVal filePath As String) As Boolean
            Try
                Dim baseFull As String = Path.GetFullPath(folder)
                If Not baseFull.EndsWith(Path.DirectorySeparatorChar.ToString()) Then
                    baseFull &= Path.DirectorySeparatorChar
                End If
                Return Path.GetFullPath(filePath).StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

End Namespace
