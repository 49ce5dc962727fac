' Completes the OAuth consent round trip for HMRC calls. The authorization code and the encrypted
' state arrive on the query string; the state is decrypted and used to build a
' GALTEVIO.Framework.HMRC object. The code is then exchanged for a token under the scope that the
' state carries. The method named in the state decides which encrypted query string the browser is
' redirected back with, and a request without a code gets no token exchange and no redirect.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Util

Namespace Services
Public Class HMRC
    Inherits GALTEVIO.Framework.MobilePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim authorizationCode As String = OverrideBlank(Request.Item("code"))
        Dim State As String = Decrypt(OverrideBlank(Request.Item("state")), True, False)
        Dim QS As String = ""

        ' Both the site address and the application path switch on the Development install
        ' location, so the redirect target differs between installs.
        Dim publicSiteAddr As String = IIf(GetAppSetting("InstallLocation") = "Development", GetAppSetting("PublicSiteAddress").Replace("/dorlemex1053", ""), GetAppSetting("PublicSiteAddress"))
        Dim wjPath As String = IIf(GetAppSetting("InstallLocation") = "Development", "/wjapp", "/platinum")

        If authorizationCode.Length > 0 Then
            Dim h As GALTEVIO.Framework.HMRC = New GALTEVIO.Framework.HMRC(State)

            h.getOAuthToken(h.State.Scope, authorizationCode)

            ' A method not listed here leaves QS empty, and the redirect still happens with an
            ' empty QS value.
            Select Case h.State.Method
                Case "HelloUser"
                    'We end up here after a successful consent request.
                    'Call back to GALTEVIO just to say things went well.
                    QS = Encrypt("aid=app-templates.example&k=1", True, False, False)
                Case "getVatObligations"
                    ' The state data is encrypted on its own and nested as io inside the outer
                    ' encrypted string, so it is encrypted twice; the VAT cases differ only in
                    ' their k value, 1 to 6.
                    QS = Encrypt("aid=gl.vat.mtd&k=1&io=" & Encrypt(h.State.Data, True, False, False), True, False, False)
                Case "getVatReturn"
                    QS = Encrypt("aid=gl.vat.mtd&k=2&io=" & Encrypt(h.State.Data, True, False, False), True, False, False)
                Case "getVatLiabilities"
                    QS = Encrypt("aid=gl.vat.mtd&k=3&io=" & Encrypt(h.State.Data, True, False, False), True, False, False)
                Case "getVatPayments"
                    QS = Encrypt("aid=gl.vat.mtd&k=4&io=" & Encrypt(h.State.Data, True, False, False), True, False, False)
                Case "submitVatReturn"
                    QS = Encrypt("aid=gl.vat.mtd&k=5&io=" & Encrypt(h.State.Data, True, False, False), True, False, False)
                Case "getFraudHeaderValidation"
                    QS = Encrypt("aid=gl.vat.mtd&k=6&io=" & Encrypt(h.State.Data, True, False, False), True, False, False)
            End Select
            Response.Redirect(publicSiteAddr & wjPath & "?QS=" & QS)

        End If
    End Sub

End Class
End Namespace
