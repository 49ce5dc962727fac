' Emails an existing report file as an attachment for a remote request. send initialises the
' request, picks the report folder from application settings, validates the sender, normalises
' recipient lists and decodes an encrypted file reference, then confines the file name to that
' folder before sending through the SMTP helper. Validation failures add an error and return the
' response at once. Send failures are recorded but still lead on to the optional file deletion and
' the end-time stamp.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.Reports
Namespace Reports
Public Class EmailReport
    Inherits RemoteObjectHandler

    Public Function send(request As ASObject) As ASObject
        ' Returns without doing any work here if request initialisation fails.
        If Not MyBase.initRequest(request, True, False) Then Return response
        Dim pathToReports As String = ""
        If u.GetAppSetting("CommonFilePath").Length > 0 Then
            ' Saving locally only applies when CommonFilePath is set and SaveReportsLocal is blank
            ' or 0, and the file is then looked up under CommonFilePath. Otherwise it is looked up
            ' under the mapped report folder.
            If u.OverrideBlank(u.GetAppSetting("SaveReportsLocal"), 0L) = 0 Then
                pathToReports = u.GetAppSetting("CommonFilePath")
            Else
                pathToReports = u.MapPath("")
            End If
        Else
            pathToReports = u.MapPath("")
        End If

        Dim sFromAddr As String = u.OverrideBlank(parms("From"))
        ' A sender is required, and nothing is sent without one.
        If sFromAddr.Length = 0 Then
            appendError("Invalid From Address")
            Return response
        End If
        ' Any nonzero ForClientStatements value causes the attachment to be deleted after the send
        ' attempt.
        Dim deleteWhendone As Boolean = u.OverrideBlank(parms("ForClientStatements"), 0L) <> 0
        ' Commas become semicolons so that lists typed with either separator reach the SMTP
        ' helpers in one form; for example "a,b" becomes "a;b".
        Dim toAddr As String = u.Replace(u.OverrideBlank(parms("To")), ",", ";")
        Dim ccAddr As String = u.Replace(u.OverrideBlank(parms("Cc")), ",", ";")
        Dim bccAddr As String = u.Replace(u.OverrideBlank(parms("Bcc")), ",", ";")
        ' Defaults to individual sending when the parameter is blank.
        Dim sendInd As Boolean = u.OverrideBlank(parms("SendIndividualEmails"), True)
        Dim filespec As String = u.OverrideBlank(parms("FileName"))
        Dim Subject As String = u.OverrideBlank(parms("Subject"))
        Dim Body As String = u.OverrideBlank(parms("Body"))

        ' A name carrying a "QS=" token is an encrypted reference. The text after the token is
        ' decrypted, forward slashes become backslashes and the first 18 characters of the result
        ' are dropped, so the decrypted text must be at least that long.
        Dim i As Integer = filespec.IndexOf("QS=")
        If i >= 0 Then
            filespec = filespec.Substring(i + 3)
            filespec = u.Decrypt(filespec, True)
            filespec = u.Replace(filespec, "/", "\")
            filespec = filespec.Substring(18)
        End If
        ' Every name must resolve inside the report folder.
        filespec = ResolveInFolder(u.EndsWith(pathToReports, "\"), filespec)
        If filespec.Length = 0 Then
            appendError("Invalid File Name")
            Return response
        End If
        Try

            With New SMTP(companyKey)
                ' In individual mode the Cc and Bcc lists are also added as To recipients; only
                ' the other branch places them in Cc and Bcc.
                If sendInd Then
                    If toAddr.Length > 0 Then .AddMultipleTo(toAddr)
                    If ccAddr.Length > 0 Then .AddMultipleTo(ccAddr)
                    If bccAddr.Length > 0 Then .AddMultipleTo(bccAddr)
                    .SendIndividual = sendInd
                    .From = sFromAddr
                    .Subject = Subject
                    .Body = Body
                    .AddAttachment(filespec)
                    .SendMail()
                Else
                    If toAddr.Length > 0 Then .AddMultipleTo(toAddr)
                    If ccAddr.Length > 0 Then .AddMultipleCc(ccAddr)
                    If bccAddr.Length > 0 Then .AddMultipleBcc(bccAddr)
                    .SendIndividual = sendInd
                    .From = sFromAddr
                    .Subject = Subject
                    .Body = Body
                    .AddAttachment(filespec)
                    .SendMail()
                End If
            End With
        Catch ex As Exception
            appendError("An error occurred while sending the email")
        End Try

        ' Runs whether or not sending succeeded.
        If deleteWhendone Then IO.File.Delete(filespec)

        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Returns the absolute path of fileName inside baseFolder, or an empty string when it resolves
    ''' outside that folder, to the folder itself, or cannot be resolved. GetFullPath collapses ".."
    ''' first, so with base "C:\Reports" the name "a.pdf" gives "C:\Reports\a.pdf", while "..\x.pdf"
    ''' gives "C:\x.pdf" and is refused.
    ''' </summary>
    Private Shared Function ResolveInFolder(baseFolder As String, fileName As String) As String
        Try
            Dim baseFull As String = IO.Path.GetFullPath(baseFolder)
            ' The trailing separator keeps a sibling folder such as "C:\ReportsOld" from passing
            ' the prefix test for "C:\Reports".
            If Not baseFull.EndsWith("\") Then baseFull &= "\"
            Dim full As String = IO.Path.GetFullPath(baseFull & fileName)
            If full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase) AndAlso full.Length > baseFull.Length Then
                Return full
            End If
        Catch ex As Exception
        End Try
        Return ""
    End Function
End Class
End Namespace
