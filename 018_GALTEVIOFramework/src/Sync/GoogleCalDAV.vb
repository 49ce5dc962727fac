Namespace Sync

    ''' <summary>
    ''' Pushes meeting changes of a folder synced with Google Calendar to the folder owner's Google
    ''' calendar over CalDAV, signed in with the owner's Google token (GoogleToken).
    ''' </summary>
    Public Class GoogleCalDAV
        Inherits RemoteObjectHandler

        Public Const CALDAV_ROOT As String = "https://apidata.googleusercontent.com/caldav/v2/"

        ''' <summary>
        ''' The page Google sends the user back to after granting calendar access.
        ''' </summary>
        Public Shared Function getReturnURL() As String
            Dim u As New Utilities
            Return u.EndsWith(u.GetAppSetting("PublicSiteAddress"), "/") & "services/GoogleCalDAV.aspx"
        End Function

        ''' <summary>
        ''' The calendar folders that sync with Google over CalDAV: the user's own (data("personal"))
        ''' and the company's public ones (data("public")), with GoogleLastSync in UTC, and whether
        ''' the user holds a Google token (response("auth")).
        ''' </summary>
        Public Function getUserSetupData(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response
            Dim sql As String = "SELECT f.CMFolderKey, f.FolderName, f.GoogleUserID, s.GoogleLastSync FROM tCMFolder f (NOLOCK) " &
                "LEFT JOIN tSyncFolder s (NOLOCK) ON s.SyncFolderKey = f.GoogleSyncFolderKey " &
                "WHERE f.CompanyKey = @CompanyKey AND ISNULL(f.GoogleCalDAVEnabled, 0) = 1 AND ISNULL(f.IsPublic, 0) = @IsPublic " &
                "AND (@IsPublic = 1 OR f.UserKey = @UserKey) ORDER BY f.FolderName"
            For Each kind As String In {"personal", "public"}
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@IsPublic", If(kind = "public", 1, 0), 0, 0)
                data(kind) = d.ExecuteDataTable(CommandType.Text, sql)
            Next
            response("auth") = New GoogleToken(userKey).isAuthenticated
            Return setResponse()
        End Function

        ''' <summary>
        ''' Pushes the queued meeting changes out; the queue is drained by SyncManager.
        ''' </summary>
        Public Function processSync(ByVal request As ASObject) As ASObject
            Return New SyncManager().processSync(request)
        End Function

        ''' <summary>
        ''' Writes the meeting as an ICS resource named by its UID; False when there is no token or
        ''' the server refuses.
        ''' </summary>
        Public Function updateEvent(ByVal calendarKey As Long, ByVal folder As DataRow) As Boolean
            Dim ics As New ICS(New DAL, "")
            ics.BuildICS(calendarKey, "", 0)
            If Not ics.FileBuilt Then Return False
            Dim text As String = Encoding.UTF8.GetString(ics.ICSData)
            Dim uidMatch = RegularExpressions.Regex.Match(text, "^UID:(.+)$", RegularExpressions.RegexOptions.Multiline)
            If Not uidMatch.Success Then Return False
            Return send("PUT", eventURL(folder, uidMatch.Groups(1).Value.Trim()), folder, text)
        End Function

        ''' <summary>
        ''' Removes the event the attendee row names (GoogleUID, else OriginalUID).
        ''' </summary>
        Public Function deleteEvent(ByVal attendee As DataRowView, ByVal folder As DataRow) As Boolean
            Dim uid As String = u.OverrideBlank(attendee("GoogleUID"), u.OverrideBlank(attendee("OriginalUID")))
            If uid.Length = 0 Then Return False
            Return send("DELETE", eventURL(folder, uid), folder, Nothing)
        End Function

        Private Function eventURL(ByVal folder As DataRow, ByVal uid As String) As String
            Dim calendarID As String = "primary"
            If folder.Table.Columns.Contains("GoogleUserID") AndAlso u.OverrideNull(folder("GoogleUserID")).Length > 0 Then calendarID = u.OverrideNull(folder("GoogleUserID"))
            Return CALDAV_ROOT & Uri.EscapeDataString(calendarID) & "/events/" & Uri.EscapeDataString(uid) & ".ics"
        End Function

        Private Function send(ByVal method As String, ByVal url As String, ByVal folder As DataRow, ByVal body As String) As Boolean
            Dim token As New GoogleToken(u.OverrideNull(folder("UserKey"), 0L))
            If Not token.isAuthenticated Then Return False
            Try
                Dim request As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
                request.Method = method
                request.Headers("Authorization") = "Bearer " & token.authToken
                If body IsNot Nothing Then
                    Dim bytes As Byte() = Encoding.UTF8.GetBytes(body)
                    request.ContentType = "text/calendar; charset=utf-8"
                    request.ContentLength = bytes.Length
                    Using stream = request.GetRequestStream()
                        stream.Write(bytes, 0, bytes.Length)
                    End Using
                End If
                Using response As HttpWebResponse = CType(request.GetResponse(), HttpWebResponse)
                    Return CInt(response.StatusCode) < 300
                End Using
            Catch ex As WebException
                u.logError("GoogleCalDAV " & method & " " & url & ": " & ex.Message)
                Return False
            End Try
        End Function

    End Class

End Namespace
