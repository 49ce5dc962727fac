' Wraps a response object with a status code so callers can check for authorization failures and
' errors without testing the raw number themselves.
Imports com.TheSilentGroup

Public Class BoxResponse
    Private _resp As Fluorine.ASObject
    Public Property resp() As Fluorine.ASObject
        Get
            ' When no object is stored, a new empty one is returned on each read, so callers never
            ' get Nothing, but changes to that object are not kept.
            If _resp IsNot Nothing Then
                Return _resp
            Else
                Return New Fluorine.ASObject
            End If
        End Get
        Set(ByVal value As Fluorine.ASObject)
            _resp = value
        End Set
    End Property

    Public statusCode As Integer = 0
    Public ReadOnly Property unauthorized() As Boolean
        Get
            Return (statusCode = 401)
        End Get
    End Property
    Public ReadOnly Property hasError() As Boolean
        Get
            ' A status of 0 also counts as an error: 200 gives False, 302 gives True, 0 gives
            ' True.
            Return (statusCode >= 300 Or statusCode = 0)
        End Get
    End Property

    Public Sub New(Optional resp As Fluorine.ASObject = Nothing, Optional statusCode As Integer = 200)
        _resp = resp
        Me.statusCode = statusCode
    End Sub

End Class
