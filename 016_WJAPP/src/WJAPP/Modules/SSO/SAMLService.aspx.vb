Option Explicit On

Imports System.Web
Imports System.Web.UI

Namespace WJAPP.Modules.SSO
Public Class SAMLService
  Inherits AppPage

  Protected msMsg As String

  Private userID As String
  Private partnerID As String
  Private attributes As IDictionary(Of String, String) = Nothing

  Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim lsRelayState As String = ""
    Dim lsSSOPrefix As String
    Dim lsSSOURLPrefix As String
    Dim ldrPreference As DataRow
    Dim ldrUser As DataRow

    u.logDebug("[SAML] Before - SAMLServiceProvider.ReceiveSSO")
    Try
      'Receive the single sign-on request or response at the ACS URL.
      'Make sure this page requires anonymous access so the ACS URL is accessible.
      ComponentSpace.SAML2.SAMLServiceProvider.ReceiveSSO(Request, _
          True, partnerID, userID, attributes, lsRelayState)

      u.logDebug("[SAML] After - SAMLServiceProvider.ReceiveSSO")
      u.logDebug("[SAML] UserID '" + userID + "'")
    Catch ex As Exception
      u.logDebug("[SAML] EXCEPTION SAMLServiceProvider.ReceiveSSO")
      u.logDebug(ex.Message)
      msMsg = "Invalid login information"
      'Ensure any existing auth token is removed when anything but successful login.
      Response.SetCookie(New HttpCookie("a", Nothing))
      Return
    End Try

    'can use the relaystate to return users back to where they were
    Dim relayUri As Uri = Nothing
    If IsNothing(lsRelayState) OrElse Not Uri.TryCreate(lsRelayState, UriKind.Absolute, relayUri) _
        OrElse Not String.Equals(relayUri.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase) Then
      'Use the origin Url as the relaystate
      Dim originalUrl As String = Request.Url.GetLeftPart(UriPartial.Path)
      u.logDebug("[SAML] originalUrl '" & originalUrl & "'")

      'otherwise, we redirect users to the default page
      If originalUrl.Contains("/sso/SAMLService.aspx") Then
        lsRelayState = originalUrl.Replace("/sso/SAMLService.aspx", "/default.aspx")
      Else
        lsRelayState = originalUrl & "/default.aspx"
      End If
    End If
    u.logDebug("[SAML] targetUrl '" & lsRelayState & "'")

    lsSSOURLPrefix = Request.Url.Host
    lsSSOPrefix = If(lsSSOURLPrefix.IndexOf(".") > -1, lsSSOURLPrefix.Substring(0, lsSSOURLPrefix.IndexOf(".")), lsSSOURLPrefix)
    u.logDebug("[SAML] url '" & lsSSOURLPrefix & "'")
    u.logDebug("[SAML] @SSOURLPrefix '" & lsSSOPrefix & "'")
    d.RemoveParameters(False)
    d.AddParameter("@SSOURLPrefix", u.scrubFreeSQLParameter(lsSSOPrefix, False), 0, 0)
    ldrPreference = d.ExecuteDataRow("sptPreferenceSSOSettings")

    If d.ReturnValue < 0 Then
      'FAILED TO FIND SSO PREFERENCES
      u.logDebug("Unable to find SSO Prefix.  Redirecting to ../default.aspx")
      Response.Redirect("../default.aspx")
    End If

    u.logDebug("[SAML] SOO Preference Settings")
    u.logDebug("[SAML] FirstName = '" & u.OverrideBlank(ldrPreference("LDAPFirstNameAttr")) & "'")
    u.logDebug("[SAML] LastName = '" & u.OverrideBlank(ldrPreference("LDAPLastNameAttr")) & "'")
    u.logDebug("[SAML] Email = '" & u.OverrideBlank(ldrPreference("LDAPEmailAttr")) & "'")
    u.logDebug("[SAML] Phone = '" & u.OverrideBlank(ldrPreference("LDAPPhoneAttr")) & "'")
    u.logDebug("[SAML] Country = '" & u.OverrideBlank(ldrPreference("LDAPCountryAttr")) & "'")
    u.logDebug("[SAML] SecurityGroupName = '" & u.OverrideBlank(ldrPreference("LDAPSecurityGroupAttr")) & "'")
    u.logDebug("[SAML] CompanyName = '" & u.OverrideBlank(ldrPreference("LDAPClientAttr")) & "'")
    u.logDebug("[SAML] SAML Attributes")
    If attributes Is Nothing Then
      u.logDebug("[SAML] Attributes NOT provided")
    End If

    d.RemoveParameters(False)

    d.AddParameter("@UserID", userID, 0, 0)
    d.AddParameter("@CompanyKey", ldrPreference.Item("CompanyKey"), 0, 0)
    d.AddParameter("@FirstName", u.DBValue(getAttributeValue(ldrPreference.Item("LDAPFirstNameAttr"))), 0, 0)
    d.AddParameter("@LastName", u.DBValue(getAttributeValue(ldrPreference.Item("LDAPLastNameAttr"))), 0, 0)
    d.AddParameter("@Email", u.DBValue(getAttributeValue(ldrPreference.Item("LDAPEmailAttr"))), 0, 0)
    d.AddParameter("@Phone", u.DBValue(getAttributeValue(ldrPreference.Item("LDAPPhoneAttr"))), 0, 0)
    d.AddParameter("@Country", u.DBValue(getAttributeValue(ldrPreference.Item("LDAPCountryAttr"))), 0, 0)
    d.AddParameter("@SecurityGroupName", u.DBValue(getAttributeValue(ldrPreference.Item("LDAPSecurityGroupAttr"))), 0, 0)
    d.AddParameter("@CompanyName", u.DBValue(getAttributeValue(ldrPreference.Item("LDAPClientAttr"))), 0, 0)
    ldrUser = d.ExecuteDataRow("sptUserGetBySSO")

    If d.ReturnValue > 0 Then
      u.logDebug("[SAML] Valid Login")
      Dim lsAuth As String = u.getEncryptedAuthToken(ldrUser.Item("UserKey"), u.OverrideNull(ldrUser.Item("OwnerCompanyKey"), ldrUser.Item("CompanyKey")), 5, "", "session")

      ' Because relay state is the original URL, there have posibly already been Request parameters within that URL.
      ' Blindly adding a new auth token as a parameter will result in more than 1. To combat this, we toss the original
      ' parameters from the relay state if there was more than one present, and simply add back in our necessary 
      ' token, which is now the only parameter.
      ' Luckily, if there is only one param token in the URI, we should be able to try this approach first.

      Try
        Dim callbackUriBuilder As New UriBuilder(lsRelayState)
        Dim paramNameCollection As Specialized.NameValueCollection = Web.HttpUtility.ParseQueryString(callbackUriBuilder.Query)
        Dim existingAToken As String = paramNameCollection("a")

        u.logDebug("[SAML] Existing 'a' token: '" & If(u.OverrideBlank(existingAToken).Length > 0, "present", "None") & "'")
        paramNameCollection("a") = lsAuth
        callbackUriBuilder.Query = paramNameCollection.ToString()
        u.logDebug("[SAML] Response.Redirect: '" & callbackUriBuilder.Uri.GetLeftPart(UriPartial.Path) & "'")
        Response.Redirect(callbackUriBuilder.ToString(), False)

      Catch ex As Exception
        u.logDebug("[SAML] Exception in UriBuilder: " & ex.Message)
        u.logDebug("[SAML] Falling back to string manipulation")

        'the authtoken is missing - we need to append to the relaystate
        If lsRelayState.IndexOf("a=") < 0 Then
          If lsRelayState.IndexOf("?") > -1 Then
            Response.Redirect(lsRelayState & "&a=" & lsAuth, False)
          Else
            Response.Redirect(lsRelayState & "?a=" & lsAuth, False)
          End If
        Else
          Response.Redirect(lsRelayState, False)
        End If
      End Try

    Else
      Select Case d.ReturnValue
        Case -3
          'MISSIN SSO SECURITY GROUP IN DB
          'IF SSORedirectURL IS PRESENT, USE IT
          'OTHERWISE DISPLAY ERROR MESSAGE
          If u.OverrideBlank(ldrPreference("SSORedirectURL")).Length > 0 Then
            Response.Redirect(ldrPreference("SSORedirectURL"), False)
          Else
            msMsg = "Invalid login information"
            u.logDebug("[SAML] Invalid login information - 001")
          End If

        Case -2
          msMsg = "Missing LDAP attributes: " & ldrPreference("LDAPFirstNameAttr") & " or " & ldrPreference("LDAPLastNameAttr")

        Case -1
          msMsg = "Missing default SSO Security Group"

      End Select

      'Ensure any existing auth token is removed when anything but successful login.
      Response.SetCookie(New HttpCookie("a", Nothing))
    End If

  End Sub

  Private Function getAttributeValue(ByVal field As String) As Object
    If u.OverrideBlank(field).Length = 0 Then Return DBNull.Value
    Dim lsReturn As String = ""
    If Not attributes Is Nothing And u.OverrideBlank(field).Length > 0 Then
      Try
        lsReturn = attributes(field)
        u.logDebug("[SAML] '" & field & "' =  '" & lsReturn & "'")
      Catch ex As Exception
        u.logDebug("[SAML] '" & field & " value is missing")
      End Try
    End If
    Return lsReturn
  End Function

End Class
End Namespace
