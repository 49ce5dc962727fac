''' <summary>
''' Wraps a Fluorine ASObject response and exposes its error_code, token and item entries as typed
''' properties; the resp getter returns a fresh empty ASObject when nothing is stored, so the
''' readers below never get Nothing for the object itself.
''' </summary>
Public Class StrataResponse
    Private _resp As com.TheSilentGroup.Fluorine.ASObject
    Private u As New Utilities

    Public Property resp As com.TheSilentGroup.Fluorine.ASObject
        Get
            If _resp IsNot Nothing Then
                Return _resp
            Else
                Return New com.TheSilentGroup.Fluorine.ASObject
            End If
        End Get
        Set(value As com.TheSilentGroup.Fluorine.ASObject)
            _resp = value

            ' Setting resp with errorMessage ITEM_LOGIN_REQUIRED writes a reconnect message into
            ' error_code, which makes hasError True and errorMessage return that text.
            Select Case value.Item("errorMessage")
                Case "ITEM_LOGIN_REQUIRED"
                    _resp.Item("error_code") = "It appears your User Password/MFA has changed. Please Reconnect the account."
            End Select
        End Set
    End Property
    Public ReadOnly Property hasError As Boolean
        Get
            ' True whenever the OverrideBlank result for error_code has any characters.
            Return IIf(u.OverrideBlank(resp.Item("error_code")).Length > 0, True, False)
        End Get
    End Property
    Public ReadOnly Property errorMessage As String
        Get
            Return u.OverrideBlank(resp.Item("error_code"))
        End Get
    End Property
    Public ReadOnly Property token As String
        Get
            Return u.OverrideBlank(resp.Item("token"))
        End Get
    End Property
    Public ReadOnly Property item As com.TheSilentGroup.Fluorine.ASObject
        Get
            Return IIf(resp.Item("item") IsNot Nothing, resp.Item("item"), Nothing)
        End Get
    End Property

    Sub New(Optional ByVal resp As com.TheSilentGroup.Fluorine.ASObject = Nothing)
        Me._resp = resp
    End Sub
End Class
