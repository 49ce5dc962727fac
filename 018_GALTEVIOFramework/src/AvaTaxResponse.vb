''' <summary>
''' Wraps a keyed response object and reads its "error" entry as a flag, a code, a message and
''' joined detail text. Every property reads through resp, which hands back a fresh empty object
''' while none is set, so an unset response reads as having no error.
''' </summary>
Public Class AvaTaxResponse

    Private _resp As com.TheSilentGroup.Fluorine.ASObject
    Private u As New Utilities

    Public Property resp() As com.TheSilentGroup.Fluorine.ASObject
        Get
            ' The empty object is not stored, so anything written to it is lost.
            If _resp IsNot Nothing Then Return _resp Else Return New com.TheSilentGroup.Fluorine.ASObject
        End Get
        Set(ByVal value As com.TheSilentGroup.Fluorine.ASObject)
            _resp = value
        End Set
    End Property

    Public ReadOnly Property hasError() As Boolean
        Get
            'check if resp has the error key
            Return IIf(resp("error") IsNot Nothing, True, False)
        End Get
    End Property

    Public ReadOnly Property errorCode() As String
        Get
            'check if resp has the error key
            If resp("error") IsNot Nothing AndAlso u.OverrideBlank(resp("error")("code")).Length > 0 Then Return resp("error")("code")
            Return ""
        End Get
    End Property
    Public ReadOnly Property errorMessage() As String
        Get
            'check if resp has the error key
            If resp("error") IsNot Nothing AndAlso u.OverrideBlank(resp("error")("message")).Length > 0 Then Return resp("error")("message")
            Return ""
        End Get
    End Property
    Public ReadOnly Property errorDetailDescription() As String
        Get
            Dim d As String = ""

            If resp("error") IsNot Nothing AndAlso resp("error")("details") IsNot Nothing AndAlso resp("error")("details").Length > 0 Then
                For Each detail As com.TheSilentGroup.Fluorine.ASObject In resp("error")("details")
                    ' Two details "A" and "B" give "A B ", which keeps a trailing space.
                    d += detail("description") + " "

                Next
                Return d
            ElseIf resp("error") IsNot Nothing Then
                Return "Avalara general error."

            End If
            Return ""
        End Get
    End Property


    Public Sub New(Optional ByVal resp As com.TheSilentGroup.Fluorine.ASObject = Nothing)
        _resp = resp
    End Sub
End Class
