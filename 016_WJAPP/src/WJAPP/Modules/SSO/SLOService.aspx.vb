Option Explicit On

Imports System.Web
Imports System.Web.UI

Namespace WJAPP.Modules.SSO
Public Class SLOService
  Inherits AppPage

  Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim blnSuccess As Boolean
    Dim lsRequestId As String = Nothing
    Dim lsReasonCode As String = Nothing
    Dim lsStatusMessage As String = Nothing

    u.logDebug("[SAML] ReceiveSLO")
    ComponentSpace.SAML2.SAMLServiceProvider.ReceiveSLO(Request, _
      blnSuccess, lsRequestId, lsReasonCode, lsStatusMessage)

    If blnSuccess Then
      'Handle clean up here
      'Expire the auth cookie and any session variables
      Response.SetCookie(New HttpCookie("a", Nothing))
      Response.SetCookie(New HttpCookie("sso", Nothing))
      Response.SetCookie(New HttpCookie("sessionID", Nothing))

      'Handle the response by sending it to the identity provider.
      'It is acceptable to create an HTML page in the ReceiveSLO
      'request to send the SLO response. This keeps the ReceiveSLO
      'and SendSLO processing together.
      u.logDebug("[SAML] ReceiveSLO - successful logout")
      ComponentSpace.SAML2.SAMLServiceProvider.SendSLO(Response, Nothing)
    Else
      u.logDebug("[SAML] ReceiveSLO - redirecting to default.aspx")
      Response.Redirect("../default.aspx")
    End If
  End Sub

End Class
End Namespace
