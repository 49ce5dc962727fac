' Checks access, then gives the markup the email data's body value as body, with blank values
' overridden.
Namespace WJAPP.EmailDesigns
Public Class ar_statements
    Inherits EmailBase

    Protected body As String

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not initRequest(True) Then setResponseAccessDenied()
        body = u.OverrideBlank(emailData("body"))

    End Sub

End Class
End Namespace
