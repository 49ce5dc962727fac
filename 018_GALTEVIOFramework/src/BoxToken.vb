' Keeps the access and refresh token pair for one tWebDavServer row, loading it from the database
' and refreshing it when it is stale or missing. The key-only constructor runs loadToken. When the
' dates are missing or too old, that path calls getNewToken, which takes a database lock through a
' stored procedure, asks BoxWebDav for new tokens, saves them in readTokenResponse and saveToken,
' and then releases the lock. The other constructor saves a token response already in hand. The
' shared DAL `d` carries parameters and the return value from callLockSP to lockFlag.
Imports com.TheSilentGroup.Fluorine

Public Class BoxToken
    Private d As New DAL
    Private serverKey As Long
    Private u As New Utilities

    Private _accessToken As String = ""
    Private _refreshToken As String = ""
    Private _accessTokenDate As Date
    Private _refreshTokenDate As Date


#Region "Properties"

    Public ReadOnly Property accessToken()
        Get
            Return _accessToken
        End Get
    End Property
    Public ReadOnly Property refreshToken() As String
        Get
            Return _refreshToken
        End Get
    End Property
    Public ReadOnly Property accessTokenDate() As Date
        Get
            Return _accessTokenDate
        End Get
    End Property
    Public ReadOnly Property refreshTokenDate() As Date
        Get
            Return _refreshTokenDate
        End Get
    End Property

#End Region

    Sub New(serverKey As Long)
        Me.serverKey = serverKey
        loadToken()
    End Sub

    Sub New(serverKey As Long, tokenResp As ASObject)
        Me.serverKey = serverKey
        readTokenResponse(tokenResp)
    End Sub

    Private Sub readTokenResponse(tokenResp As ASObject)
        If tokenResp IsNot Nothing Then
            Me._accessToken = u.OverrideBlank(tokenResp.Item("access_token"))
            Me._refreshToken = u.OverrideBlank(tokenResp.Item("refresh_token"))
            saveToken()
        End If
    End Sub


    Private Sub saveToken()
        ' Nothing is written unless both tokens are non-empty, so a partial response leaves the
        ' row unchanged. The dates are not set by this UPDATE, so they are read back from the row
        ' afterwards.
        If _accessToken.Length > 0 And _refreshToken.Length > 0 Then
            Dim d As New DAL
            d.ExecNonQuery(CommandType.Text, "UPDATE tWebDavServer SET AuthToken = '" & Me._accessToken.Replace("'", "''") & "', RefreshToken = '" & Me._refreshToken.Replace("'", "''") & "' WHERE WebDavServerKey = " & Me.serverKey.ToString, True)
            Dim dataDate As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT AuthTokenDate, RefreshTokenDate FROM tWebDavServer (nolock) WHERE WebDavServerKey = " & Me.serverKey.ToString)
            If dataDate IsNot Nothing Then
                Me._accessTokenDate = dataDate.Item("AuthTokenDate")
                Me._refreshTokenDate = dataDate.Item("RefreshTokenDate")
            End If
        End If
    End Sub

    Private Sub loadToken()
        ' ServerDate comes from the database clock, so the age checks below compare it against the
        ' stored dates on the same clock.
        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, "SELECT AuthToken, RefreshToken, AuthTokenDate, RefreshTokenDate, GETUTCDATE() AS ServerDate FROM tWebDavServer (nolock) WHERE WebDavServerKey = " & Me.serverKey.ToString)

        If dr IsNot Nothing Then
            Me._accessToken = u.OverrideNull(dr.Item("AuthToken"))
            Me._refreshToken = u.OverrideNull(dr.Item("RefreshToken"))
            ' If either stored date is missing, the token's age cannot be judged, so a refresh is
            ' forced.
            If IsDBNull(dr.Item("AuthTokenDate")) Or IsDBNull(dr.Item("RefreshTokenDate")) Then
                getNewToken()
                Exit Sub
            Else
                Me._accessTokenDate = dr.Item("AuthTokenDate")
                Me._refreshTokenDate = dr.Item("RefreshTokenDate")
                Dim serverDate As Date = dr.Item("ServerDate")
                ' DateDiff counts boundaries crossed. An access date of 10:00 against a server
                ' time of 10:31 gives 31 minutes, which is over 30, so a refresh is triggered. A
                ' refresh date six days old also triggers one.
                If Me._accessToken.Length = 0 Or DateDiff(DateInterval.Minute, Me._accessTokenDate, serverDate) > 30 Or DateDiff(DateInterval.Day, Me._refreshTokenDate, serverDate) > 5 Then
                    getNewToken()
                    Exit Sub
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The refresh runs only after the lock is taken, and Finally releases the lock whether or not
    ''' the refresh succeeds.
    ''' </summary>
    Public Sub getNewToken()
        If lockFlag() Then
            Try
                Me.readTokenResponse(BoxWebDav.refreshAccessCode(Me._refreshToken))
            Catch ex As Exception
            Finally
                Me.unlockFlag()
            End Try
        End If
    End Sub

    Private sleepCounter As Int16 = 0
    Private Function lockFlag() As Boolean
        Me.callLockSP(True)
        ' ReturnValue is the result of the stored procedure that callLockSP just ran.
        If d.ReturnValue > 0 Then
            Me._refreshToken = u.OverrideNull(d.GetParameterValue("@RefreshToken"))
            Return True
        ElseIf d.ReturnValue = -1 Then
            Threading.Thread.Sleep(5 * 1000)
            sleepCounter += 1
            If sleepCounter > 10 Then
                Return False
            Else
                Me.loadToken()
            End If
        End If

        ' Any other outcome returns False, so getNewToken skips the refresh.
        Return False
    End Function

    Private Sub unlockFlag()
        Me.callLockSP(False)
    End Sub

    Private Sub callLockSP(setLock As Boolean)
        ' Parameters are cleared first because `d` is reused across calls.
        d.RemoveParameters()
        d.AddParameter("@WebDavServerKey", Me.serverKey)
        d.AddParameter("@RefreshingToken", u.DBBoolValue(setLock))
        ' This output parameter holds the stored refresh token, which lockFlag reads once the lock
        ' is taken.
        d.AddParameter("@RefreshToken", SqlDbType.VarChar, ParameterDirection.Output, 1000)
        d.ExecNonQuery("sptWebDavServerRefreshingToken")
    End Sub

End Class
