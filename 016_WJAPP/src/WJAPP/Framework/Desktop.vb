Namespace WJAPP.Framework
    ''' <summary>
    ''' Session checks the host page (Default.aspx) and the site-admin auto login run before the
    ''' client loads: is the user still active, and the log of an admin handoff login.
    ''' </summary>
    Public Class Desktop
        Private u As New Utilities
        Private f As New Functions

        ''' <summary>
        ''' ErrorCode 1111 (as appPage's checkUserActive) when the user is unknown, inactive or must
        ''' change the password; else the user's theme, client/vendor login flag and request token.
        ''' </summary>
        Public Function checkUserActive(ByVal userKey As Long, ByVal companyKey As Long, ByVal adminLogin As Boolean, ByVal ssoLogin As Boolean) As ASObject
            Dim result As New ASObject
            result("ErrorCode") = 0
            Dim dr As DataRow = f.GetUserRow(userKey)
            If dr Is Nothing OrElse u.OverrideNull(dr("Active"), 0) = 0 OrElse u.OverrideNull(dr("ForcePwdChangeOnNextLogin"), 0) <> 0 Then
                result("ErrorCode") = 1111
                result("ErrorString") = "User Account Not Active"
                Return result
            End If
            result("theme") = userValue(dr, "Theme")
            result("clientVendorLogin") = userValue(dr, "ClientVendorLogin")
            result("RequestToken") = userValue(dr, "RequestToken")
            Return result
        End Function

        ''' <summary>Records that a site admin (bum) logged in as a customer's user for an issue.</summary>
        Public Sub BrainLog(ByVal userKey As Long, ByVal companyKey As Long, ByVal issueKey As String, ByVal loginName As String, ByVal brainUser As String, ByVal description As String)
            Dim d As New DAL
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@IssueKey", issueKey)
            d.AddParameter("@LoginName", loginName)
            d.AddParameter("@BrainUser", brainUser)
            d.AddParameter("@Description", description)
            d.ExecNonQuery(CommandType.Text, "insert tBrainLog (UserKey, CompanyKey, IssueKey, LoginName, BrainUser, Description, LogDate) values (@UserKey, @CompanyKey, @IssueKey, @LoginName, @BrainUser, @Description, getutcdate())")
        End Sub

        ''' <summary>Marks an entity (e.g. an activity) read for the user, as the favourites list does.</summary>
        Public Function markRead(ByVal entity As String, ByVal entityKey As String, ByVal userKey As Long) As Long
            Return New AppFavorite().markRead(entity, entityKey, userKey)
        End Function

        ''' <summary>
        ''' The time-zone list for the pickers: data("TimeZones")("rows"), one row per zone in Windows order.
        ''' </summary>
        Public Function loadTimeZones(ByVal request As ASObject) As ASObject
            Dim zones As Win32TimeZone() = TimeZones.GetTimeZones()
            Array.Sort(zones, New Win32TimeZoneComparer())
            Dim rows As New ArrayList
            For Each zone As Win32TimeZone In zones
                rows.Add(New ASObject From {{"timeZone", zone.DisplayName}, {"index", zone.Index}, {"standardName", zone.StandardName},
                                            {"standardOffset", zone.StandardOffset.TotalMinutes}, {"displayName", zone.DisplayName}})
            Next
            Dim data As New ASObject
            data("TimeZones") = New ASObject From {{"rows", rows.ToArray}}
            Return New ASObject From {{"data", data}}
        End Function

        ''' <summary>The user's notification settings (the rights group "notifications") go into data("notifications").</summary>
        Public Shared Sub loadNotificationSettings(ByVal rights As Rights, ByVal data As ASObject)
            Dim settings As ASObject = rights.getGroupSettings("notifications")
            data("notifications") = If(settings IsNot Nothing AndAlso settings("notifications") IsNot Nothing, settings("notifications"), New ASObject)
        End Sub

        Private Function userValue(ByVal dr As DataRow, ByVal column As String) As String
            If Not dr.Table.Columns.Contains(column) Then Return ""
            Return u.OverrideBlank(dr(column))
        End Function
    End Class
End Namespace
