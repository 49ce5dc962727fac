' After initialization, copies the body and attachments from emailData into protected fields, with
' no database access.
Imports Core = MELVOTRO.MELVOTRO

Namespace WJAPP.EmailDesigns
Public Class common_send_email
    Inherits WJAPP.EmailBase

    Protected body As String
    Protected attachments As Array

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not initRequest(True) Then
            setResponseAccessDenied()
        End If

        body = emailData("body")
        attachments = emailData("attachments")
    End Sub

End Class
End Namespace
