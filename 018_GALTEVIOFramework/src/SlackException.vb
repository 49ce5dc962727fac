' An exception that carries a Slack reply object in status, set by the constructor or assigned
' later.
Imports com.TheSilentGroup.Fluorine

Public Class SlackException
    Inherits Exception

    Public Property status As ASObject

    Public Sub New()

    End Sub

    Public Sub New(ByVal value As ASObject)
        status = value
    End Sub

End Class
