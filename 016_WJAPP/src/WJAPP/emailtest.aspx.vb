' Sends a test email built from form fields when the password box matches a fixed value and From,
' To and Subject are filled. Validation failures, send failures and exceptions are all reported
' through ShowResult instead of being thrown.
Imports GALTEVIO.Framework

Namespace WJAPP
Public Class emailtest
    Inherits System.Web.UI.Page

    Protected Sub btnSend_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim sFrom = txtFrom.Text.Trim()
        Dim sTo = txtTo.Text.Trim()
        Dim sSubject = txtSubject.Text.Trim()
        Dim sBody = txtBody.Text.Trim()

        If txtPassword.Text <> "CHANGE_ME_PASSWORD" Then
            ShowResult("Invalid password.", False)
            Exit Sub
        End If

        If sFrom.Length = 0 OrElse sTo.Length = 0 OrElse sSubject.Length = 0 Then
            ShowResult("From, To, and Subject are required.", False)
            Exit Sub
        End If

        Try

            Dim oMail As New GALTEVIO.Framework.SMTP(CLng(0))
            oMail.FromAddress = sFrom
            oMail.FromName = sFrom
            oMail.Subject = sSubject
            ' Encoding before replacing CRLF keeps typed text from becoming markup while keeping
            ' its line breaks as <br/>.
            oMail.SetHTMLBody("<html><body>" & Server.HtmlEncode(sBody).Replace(vbCrLf, "<br/>") & "</body></html>")
            oMail.AddTo(sTo, "")

            Dim bSuccess = oMail.SendMail("", "", CLng(0), False, CLng(0), False, False)

            If bSuccess Then
                ShowResult("Email sent successfully to " & Server.HtmlEncode(sTo) & ".", True)
            Else
                ' A false return from SendMail carries its reason in sLastError.
                Dim sError = oMail.sLastError
                ShowResult("Email failed to send. " & Server.HtmlEncode(sError), False)
            End If

        Catch ex As Exception
            ShowResult("Error: " & Server.HtmlEncode(ex.Message), False)
        End Try
    End Sub

    ''' <summary>
    ''' The message is put into the literal as-is, so callers HTML-encode any user values they
    ''' include.
    ''' </summary>
    Private Sub ShowResult(ByVal message As String, ByVal success As Boolean)
        pnlResult.Visible = True
        If success Then
            pnlResult.CssClass = "result result-success"
        Else
            pnlResult.CssClass = "result result-error"
        End If
        litResult.Text = message
    End Sub
End Class
End Namespace
