' Sets up the email page: after the request check, it copies the body and extracted project number
' from the email data into fields, and builds a do-not-respond heading tagged with the company
' key.
Namespace WJAPP.EmailDesigns
Public Class TM_diary_error
    Inherits EmailBase
    Protected body As String
    Protected extractedProjectNumber As String
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' handle initial setup
        If Not initRequest() Then
            setResponseAccessDenied()
        End If
        body = u.OverrideBlank(emailData("body"))
        extractedProjectNumber = u.OverrideBlank(emailData("extractedProjectNumber"))
        ' build heading
        emailHeading = "Do not respond to this email. (" & companyKey & ")"
    End Sub
End Class
End Namespace
