Option Strict On
Option Explicit On
Imports MELVOTRO.u
Imports MELVOTRO.f
Imports WJAPP.API.APIBase


Namespace WJAPP
    Public Class launch
        Inherits AppPage

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            ' this code was taken from AuthCallback because we already decrypt the Key (link) parameter 
            '
            If (u.OverrideBlank(Request.QueryString("link")).Length > 0) Then

                Dim uparams As String = u.Decrypt(u.OverrideBlank(Request.QueryString("link")), True, False)
                Dim url As String = f.getUrl(uparams)
                Response.Redirect(url)

            Else

                ' this code was old code to encrypt and decrypt id fields in email links
                ' It's used to redirect to the default.aspx page from the launch.aspx
                ' page based on an ID that was previously encrypted and put into an 
                ' email (ProjectRequest).  
                '
                If (u.OverrideBlank(Request.QueryString("key")).Length < 1) Then
                    Response.StatusCode = 400
                    Response.Write("Requried field KEY missing")
                    Response.End()
                    Throw New HttpException(400, "Requried field Key missing")

                ElseIf (u.OverrideBlank(Request.QueryString("aid")).Length < 1) Then
                    Response.StatusCode = 400
                    Response.Write("Requried field aid missing")
                    Response.End()
                    Throw New Exception("Requried field AID missing")

                Else
                    Dim recordid As Long = CLng(API.APIBase.Decrypt(u.OverrideBlank(Request.QueryString("key"))))
                    Dim aid As String = u.OverrideBlank(Request.QueryString("aid"))
                    Response.Redirect("default.aspx?aid=" & aid & "&k=" & recordid)

                End If

            End If
        End Sub
    End Class
End Namespace
