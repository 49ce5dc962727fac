' Carries a project number, task type and client ID as plain settable properties.
Namespace Sync

    Public Class SubcriptionTaskOpts
        Public Property ProjectNumber As String = ""
        Public Property TaskType As Integer = 0
        Public Property ClientID As String = ""

    End Class
End Namespace
