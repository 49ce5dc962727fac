' Wraps an ASObject response and exposes its fields as typed read-only properties. The resp getter
' substitutes an empty object when nothing is stored, so properties read from an empty object
' instead of Nothing. The setter also rewrites the message for a login-required error code. The
' constructor skips that rewrite because it writes the field directly.
Imports System
Imports com.TheSilentGroup.Fluorine
Public Class PlaidResponse

    Private _resp As ASObject
    Private u As New Utilities

    Public Property resp() As ASObject
        Get
            ' A new empty ASObject is returned on each read while unset and is not stored, so
            ' items added to it are lost.
            If _resp IsNot Nothing Then
                Return _resp
            Else
                Return New ASObject
            End If
        End Get
        Set(ByVal value As ASObject)
            _resp = value


            ' Only this error code gets its message replaced; any other code, or none, leaves
            ' error_message unchanged.
            Dim a = _resp.Item("error_code")
            Select Case a
                Case "ITEM_LOGIN_REQUIRED"
                    _resp.Item("error_message") = "It appears your User Password/MFA has changed. Please Reconnect the account."
            End Select
        End Set
    End Property

    Public ReadOnly Property hasError As Boolean
        Get
            ' True when either the code or the message is non-empty after OverrideBlank, so a
            ' message without a code still counts as an error.
            Return IIf(u.OverrideBlank(resp.Item("error_code")).Length > 0 Or u.OverrideBlank(resp.Item("error_message")).Length > 0, True, False)
        End Get
    End Property

    Public ReadOnly Property errorMessage As String
        Get
            Return u.OverrideBlank(resp.Item("error_message"))
        End Get
    End Property

    Public ReadOnly Property token() As String
        Get
            Return u.OverrideBlank(resp.Item("public_token"))
        End Get
    End Property

    Public ReadOnly Property link_token() As String
        Get
            Return u.OverrideBlank(resp.Item("link_token"))
        End Get
    End Property


    Public ReadOnly Property item() As ASObject
        Get
            Return IIf(resp.Item("item") IsNot Nothing, resp.Item("item"), Nothing)
        End Get
    End Property

    Public ReadOnly Property transactions() As Array
        Get
            ' toArray is called late-bound on whatever object the transactions item holds.
            Return If(resp.Item("transactions") IsNot Nothing, resp.Item("transactions").toArray(), Nothing)
        End Get
    End Property

    Public ReadOnly Property requestID As String
        Get
            Return IIf(resp.Item("request_id") IsNot Nothing, resp.Item("request_id"), Nothing)
        End Get
    End Property

    Public ReadOnly Property accessToken As String
        Get
            Return IIf(resp.Item("access_token") IsNot Nothing, resp.Item("access_token"), Nothing)
        End Get
    End Property

    Public ReadOnly Property glAccountKey As Long
        Get
            ' IIf yields Nothing when the key is absent, which converts to 0 for this Long
            ' property.
            Return IIf(resp.Item("glAccountKey") IsNot Nothing, resp.Item("glAccountKey"), Nothing)
        End Get
    End Property
    ''' <summary>
    ''' Assigns the field directly, bypassing the resp setter, so the login-required message rewrite
    ''' does not apply to responses passed here.
    ''' </summary>
    Public Sub New(Optional resp As ASObject = Nothing)
        _resp = resp
    End Sub
End Class
