' Serves the login entry page: it builds msFlashVars, a quoted string of name=value settings
' joined by &, and the msFlexRoot path. A request other than POST gathers settings from cookies,
' query values and app settings, and may sign the user in through a Windows identity, a client
' certificate or a UserKey value; each match adds encrypted Authentication and UserKey entries. A
' POST runs the form login, first saving a new password when one is posted, and sends failures to
' a caller-supplied return page. Page_Load calls checkMobile first and the certificate helpers
' during sign-in, and it ends by choosing the Flex root and closing the msFlashVars text.
Option Strict Off
Option Explicit On

Imports System.Web
Imports System.Web.UI
Imports System.Web.Services
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports System.Security.Cryptography.X509Certificates
Imports System.Xml.XPath

Imports System.Text.RegularExpressions

Namespace Root
Partial Public Class _default
    Inherits GALTEVIO.Framework.Page


    Protected msLogoImage As String
    Protected mlRequestCompanyKey As Long
    Protected msRequestColor As String

    Protected msUserID As String
    Protected msPassword As String
    Protected msNewPassword As String
    Protected msConfirmPassword As String
    Protected mlUserKey As Long

    Protected msErrorReturnPage As String

    Protected msActionID As String
    Protected mlActionKey As Long

    Protected msErrStr As String = ""

    Private mbAdmin As Boolean
    Private mbClientLogin As Boolean
    Private mlSecurityGroupKey As Long
    Private mlIconHeight As Short
    Private mlIconPaddingRight As Short
    Private mlIconWidth As Short

    Protected mbLostSession As Boolean
    Protected mlErr As Short = 0
    Protected miIsLogin As Integer = 1

    ''' <summary>
    ''' Set when the browser platform is Unknown or starts with mac, the same cases that put
    ''' macSupport=1 into msFlashVars.
    ''' </summary>
    Protected mbIncludeMouseWheelSupport As Boolean = False

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Set at the end of Page_Load: CDNRoot plus the app version when UseCDN is set, otherwise the
    ''' relative flex/GALTEVIO path with the version as a v query value.
    ''' </summary>
    Protected msFlexRoot As String = ""
    Protected msRequestRoot As String = ""
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' msFlashVars opens with a double-quote character and the end of Page_Load closes it. The
        ' finished value is therefore a quoted literal, or with CDN a quoted literal followed by +
        ' getRootURL().
        msFlashVars = """"

        ' Unless the f query value is non-zero, iPhone, iPod and iPad browsers are sent to the
        ' phone page and nothing else on this page runs.
        If u.OverrideBlank(Request.QueryString("f"), 0, "") = 0 Then
            If checkMobile() Then
                Response.Redirect("phone")
                Response.End()
                Exit Sub
            End If
        End If

        Dim sPlatform As String = u.OverrideBlank(Request.Browser.Platform)
        Dim lUserKey As Long = 0

        ' Example: a platform of MacPPC gives mac from its first three letters, so macSupport=1 is
        ' added. Unknown is handled the same way, and the two tests can never both match.
        If sPlatform.Length > 0 Then
            If sPlatform = "Unknown" Then
                mbIncludeMouseWheelSupport = True
                msFlashVars &= "macSupport=1"
            End If

            If Left(sPlatform, 3).ToLower() = "mac" Then
                mbIncludeMouseWheelSupport = True
                msFlashVars &= "macSupport=1"
            End If

        End If

        ' If the value is still only the opening quote, neither platform test matched, so
        ' macSupport=0 is written; exactly one macSupport entry is therefore always present.
        If msFlashVars = """" Then
            msFlashVars &= "macSupport=0"

        End If


        ' Any method other than POST takes this branch, which only gathers settings and optional
        ' sign-in values; the POST branch below checks a submitted user ID and password.
        If UCase(Request.HttpMethod) <> "POST" Then
            Dim cookie As System.Web.HttpCookie = Request.Cookies("UserID")
            If Not cookie Is Nothing Then
                msUserID = cookie.Value

            End If
            ' The UserID cookie, when present, supplies the login ID. Query values pass through
            ' HttpUtility.UrlEncode before being appended, so an & or = inside one cannot start a
            ' new setting.
            msFlashVars &= "&loginUserID=" & HttpUtility.UrlEncode(msUserID) & "&RequestCompanyKey=" & HttpUtility.UrlEncode(CStr(u.OverrideBlank(QS("ck", False), 0, ""))) & "&RequestColor=" & HttpUtility.UrlEncode(CStr(u.OverrideBlank(QS("color", False), u.GetAppSetting("BackgroundColor"))))
            msFlashVars &= "&LogoPos=" & HttpUtility.UrlEncode(CStr(u.OverrideBlank(QS("logopos", False), u.OverrideBlank(u.GetAppSetting("LogoPosition"), 2, ""), "")))
            msFlashVars &= "&InitObjectParms=" & HttpUtility.UrlEncode(CStr(u.OverrideBlank(QS("initobjectparms", False))))
            msFlashVars &= "&InitObjectVals=" & HttpUtility.UrlEncode(CStr(u.OverrideBlank(QS("initobjectvals", False))))
            msFlashVars &= "&debug=" & HttpUtility.UrlEncode(CStr(u.OverrideBlank(QS("debug", False))))
            msFlashVars &= "&help=" & u.OverrideBlank(u.GetAppSetting("HelpLocation"))

            If u.OverrideBlank(u.GetAppSetting("showPWReminder"), 0, "") = 1 Then
                'show password reminder instead of change password when a user logs in
                msFlashVars &= "&showReminder=1"
            End If

            ' A non-empty QS query value enables the action parameters and the UserKey cookie. The
            ' cookie is decrypted into lUserKey, which the block further down uses to sign the
            ' user in.
            If u.OverrideBlank(Request.QueryString("QS")).Length > 0 Then
                msFlashVars &= "&ActionID=" & HttpUtility.UrlEncode(CStr(u.OverrideBlank(QS("actionid", False), ""))) & "&ActionKey=" & HttpUtility.UrlEncode(CStr(u.OverrideBlank(QS("actionkey", False), 0, "")))

                Dim oCookie As System.Web.HttpCookie = Request.Cookies("UserKey")
                If Not oCookie Is Nothing Then
                    lUserKey = u.OverrideBlank(u.Decrypt(oCookie.Value, True, False), 0, "")
                End If
            End If

            ' With any non-empty UseWindowsAuthentication setting, the Windows logon name is
            ' looked up by sptUserGetByID. On a match, Authentication is the encrypted text
            ' UserKey|company; for example, user 42 of company 7 gives 42|7, with the company
            ' taken from OwnerCompanyKey or CompanyKey.
            If Not u.GetAppSetting("UseWindowsAuthentication").Length = 0 Then
                Dim msUID As String = u.OverrideBlank(Request.LogonUserIdentity.Name)
                d.RemoveParameters(False)
                d.AddParameter("@UserID", msUID, 0, 0)
                Dim drUser As DataRow = d.ExecuteDataRow("sptUserGetByID")
                If d.Populated Then
                    msFlashVars &= "&Authentication=" & u.Encrypt(drUser("UserKey") & "|" & u.OverrideNull(drUser("OwnerCompanyKey"), drUser("CompanyKey")), True, False, False)
                    msFlashVars &= "&UserKey=" & u.Encrypt(drUser("UserKey"), True, False, False)
                End If
            End If

            ' Certificate sign-in tries three sources in turn, each only while msSystemID is still
            ' empty: the server-side client certificate subject, then a certificate parsed from
            ' the certificate header, then the clientDN header when a client certificate is
            ' present. Each attempt sits in its own Try, so a failure leaves msSystemID empty and
            ' moves on to the next source.
            If Not u.GetAppSetting("UseCertToAuthenticate").Length = 0 Then
                Dim msSystemID As String = ""
                Try
                    msSystemID = Request.ClientCertificate.Subject
                Catch ex As Exception
                End Try
                If msSystemID.Length = 0 Then
                    Try
                        Dim certTest As X509Certificate2 = getCertFromHTTPHeader(Request.Headers.Get("certificate"))
                        msSystemID = certTest.Subject
                    Catch ex As Exception
                    End Try
                End If
                If msSystemID.Length = 0 Then
                    Try
                        If Request.ClientCertificate.IsPresent Then msSystemID = Request.Headers.Get("clientDN")
                    Catch ex As Exception
                    End Try
                End If
                ' The subject text found is matched by sptUserGetBySystemID; here the company part
                ' of Authentication is always CompanyKey.
                If u.OverrideBlank(msSystemID).Length > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@SystemID", msSystemID, 0, 0)
                    Dim drUseridentity As DataRow = d.ExecuteDataRow("sptUserGetBySystemID")
                    If d.Populated Then
                        msFlashVars &= "&Authentication=" & u.Encrypt(drUseridentity("UserKey") & "|" & drUseridentity("CompanyKey"), True, False, False)
                        msFlashVars &= "&UserKey=" & u.Encrypt(drUseridentity("UserKey"), True, False, False)

                    End If
                End If

            End If

            If u.OverrideBlank(Request.QueryString("SDI"), 0, "") = 1 Then
                msFlashVars &= "&SDI=1"
            End If

            If u.OverrideBlank(Request.QueryString("prototype"), 0, "") = 1 Then
                msFlashVars &= "&enablePrototypes=1"
            End If

            ' Only in a development install, with QS set and no UserKey cookie value, can the
            ' UserKey query value supply lUserKey.
            If u.OverrideBlank(Request.QueryString("QS")).Length > 0 And lUserKey = 0 And u.GetAppSetting("InstallLocation").ToLower() = "development" Then
                lUserKey = u.OverrideBlank(QS("UserKey", False), 0, "")
            End If

            ' A positive lUserKey from either source calls LoadSettings for that key. When
            ' sptUserGetInfo returns a row, the user is signed in with LoggedCompanyKey as the
            ' company part.
            If lUserKey > 0 Then
                Dim oLogin As New GALTEVIO.Framework.CommonFunctions.Login(About.getVersion())

                oLogin.LoadSettings(lUserKey, False)

                d.RemoveParameters(False)
                d.AddParameter("@UserKey", lUserKey, 0, 0)
                Dim drLogin As DataRow = d.ExecuteDataRow("sptUserGetInfo")

                If Not drLogin Is Nothing Then
                    msFlashVars &= "&Authentication=" & u.Encrypt(drLogin("UserKey") & "|" & drLogin("LoggedCompanyKey"), True, False, False)
                    msFlashVars &= "&UserKey=" & u.Encrypt(drLogin("UserKey"), True, False, False)
                End If

            End If
        Else
            ' The POST branch hands the form fields to the Login object inside an ASObject under
            ' the parameters key, the request shape that both its login and SavePassword calls
            ' take.
            Dim oParameter As New ASObject
            Dim oRequest As New ASObject
            Dim msErrorReturnPage As String = ""

            oParameter("RequestCompanyKey") = u.OverrideBlank(Request.Form("CK"), 0, "")
            oParameter("UserID") = u.OverrideBlank(Request.Form("UserID"))
            oParameter("Password") = u.OverrideBlank(Request.Form("Password"))
            oParameter("NewPassword") = u.OverrideBlank(Request.Form("NewPassword"))
            oParameter("ConfirmPassword") = u.OverrideBlank(Request.Form("ConfirmPassword"))

            msErrorReturnPage = u.OverrideBlank(Request.Form("ErrorReturnPage"))
            oRequest("parameters") = oParameter

            If Len(msErrorReturnPage) > 0 Then
                If Left(msErrorReturnPage, 7).ToLower() <> "http://" And Left(msErrorReturnPage, 8).ToLower() <> "https://" Then
                    msErrorReturnPage = "http://" & msErrorReturnPage
                End If
                ' The error return page is a page of this site or of the site that posted the form; another host is not redirected to.
                msErrorReturnPage = u.ReturnPageOfSite(msErrorReturnPage, Request)
            End If

            Dim oLogin As New GALTEVIO.Framework.CommonFunctions.Login(About.getVersion())

            ' A posted new password is saved first. On ErrorCode 0, the request is rebuilt with
            ' only UserID and the new password as Password, so both the login here and the one
            ' below use it. A save error redirects to the return page with ?Error= and the code,
            ' and Response.Redirect ends the response. With no return page, the original
            ' parameters stay and the login below runs with them.
            If u.OverrideBlank(Request.Form("NewPassword")).Length > 0 Then

                Dim oResult As ASObject = oLogin.SavePassword(oRequest)
                If oResult("data")("ErrorCode") = 0 Then
                    oParameter = New ASObject
                    oParameter("UserID") = u.OverrideBlank(Request.Form("UserID"))
                    oParameter("Password") = u.OverrideBlank(Request.Form("NewPassword"))
                    oRequest("parameters") = oParameter
                    oResult = oLogin.login(oRequest)
                Else
                    If msErrorReturnPage.Length > 0 Then
                        Response.Redirect(msErrorReturnPage & "?Error=" & oResult("data")("ErrorCode"))
                    End If
                End If

            End If

            Dim oResp As ASObject = oLogin.login(oRequest)


            ' A positive ErrorCode is a failed login: it goes to the return page as ?Error=code
            ' when one was given, and otherwise msFlashVars simply gets no Authentication.
            If oResp("data")("ErrorCode") > 0 Then

                If msErrorReturnPage.Length > 0 Then
                    Response.Redirect(msErrorReturnPage & "?Error=" & oResp("data")("ErrorCode"))
                End If
            Else
                ' Authentication and UserKey are appended exactly as Login returned them, and
                ' color and logo position come from the posted form here rather than the query
                ' string.
                msFlashVars &= "&Authentication=" & oResp("data")("Authentication") & "&UserKey=" & oResp("data")("UserKey")
                msFlashVars &= "&RequestColor=" & HttpUtility.UrlEncode(CStr(u.OverrideBlank(Request.Form("color"), u.GetAppSetting("BackgroundColor"))))
                msFlashVars &= "&LogoPos=" & HttpUtility.UrlEncode(CStr(u.OverrideBlank(Request.Form("logopos"), u.OverrideBlank(u.GetAppSetting("LogoPosition"), 2, ""), "")))
            End If
        End If

        ' Example with UseCDN set: a CDNRoot of R/ and a version V give R/V/flex/GALTEVIO. Without
        ' UseCDN, the path is the relative flex/GALTEVIO?v=V and a plain closing quote ends
        ' msFlashVars.
        If u.GetAppSetting("UseCDN").Length > 0 Then
            Dim msCDNRoot As String = u.OverrideBlank(u.GetAppSetting("CDNRoot"), "https://cdn.example/static/")
            msFlexRoot = msCDNRoot & msAppVersion & "/flex/GALTEVIO"
            msFlashVars &= "&RequestRoot="" + getRootURL()"
        Else
            msFlexRoot = "flex/GALTEVIO?v=" & msAppVersion
            msFlashVars &= """"
        End If

    End Sub

    ''' <summary>
    ''' Returns True when the user agent contains iphone, ipod or ipad anywhere in any letter case;
    ''' for example, text containing iPad; CPU OS matches, while an empty user agent never does.
    ''' </summary>
    Private Function checkMobile() As Boolean

        Dim ua As String = u.OverrideBlank(Request.ServerVariables("HTTP_USER_AGENT"))
        Dim os As New System.Text.RegularExpressions.Regex("ip(hone|od|ad)", RegexOptions.IgnoreCase)

        If os.IsMatch(ua) Then
            Return True
        End If

        Return False

    End Function

#Region "Get Cert From HTTP header"

    ''' <summary>
    ''' Builds a certificate from header text that is either hex, optionally colon-separated, or
    ''' Base64. Example: 30:82:01 loses its colons to become 308201, holds only hex digits, and
    ''' becomes bytes 30 82 01, whose Base64 is MIIB. Base64 text made only of hex digits would be
    ''' read as hex. Malformed input throws, and the caller's Try absorbs it.
    ''' </summary>
    Private Function getCertFromHTTPHeader(ByVal inPKIClientCertStringFromHeader As String) As X509Certificate2

        Dim bCertStringConvertedStraightToPem As Boolean = True

        ' SG equipment apparently converts the backslash character to two backslashes, so we unescape the string
        inPKIClientCertStringFromHeader = inPKIClientCertStringFromHeader.Replace("\\\\", "")
        ' Together with the line before, runs of four and then two backslashes are deleted rather
        ' than halved, while a single backslash is left in place.
        inPKIClientCertStringFromHeader = inPKIClientCertStringFromHeader.Replace("\\", "")

        ' Remove any colon characters that might also be in the string.
        inPKIClientCertStringFromHeader = inPKIClientCertStringFromHeader.Replace(":", "")

        ' Any character that is not a hex digit means the string is already Base64
        If Regex.Match(inPKIClientCertStringFromHeader, "[^a-fA-F0-9]").Success Then

            ' Any non-hex character clears the flag, and the string is then decoded as Base64
            ' unchanged.
            bCertStringConvertedStraightToPem = False

        End If

        If (bCertStringConvertedStraightToPem) Then

            ' Ok, it's hex. Convert it to Base64
            inPKIClientCertStringFromHeader = ConvertHexStringToBase64(inPKIClientCertStringFromHeader)


        End If

        ' Let's make it a byte stream
        Dim bytes As Byte() = System.Convert.FromBase64String(inPKIClientCertStringFromHeader)

        ' The bytes are read as an encoded certificate; invalid text makes either the Base64
        ' decode above or this constructor throw.
        Return New X509Certificate2(bytes)
    End Function

    ''' <summary>
    ''' Turns each pair of hex digits into one byte and Base64-encodes the result; for example, 3082
    ''' gives the two bytes 0x30 and 0x82. The string should have an even length, because with an
    ''' odd count the last digit is never read.
    ''' </summary>
    Private Function ConvertHexStringToBase64(ByVal hexString As String) As String

        Dim ByteIndex As Long

        Dim ByteArray As Byte() = New Byte((hexString.Length / 2) - 1) {}

        For ByteIndex = 0 To hexString.Length - 2 Step 2

            ' ByteIndex steps through even positions, so ByteIndex / 2 is the exact byte slot:
            ' positions 0, 2 and 4 fill bytes 0, 1 and 2.
            ByteArray(ByteIndex / 2) = System.Convert.ToByte(System.Convert.ToInt32(hexString.Substring(ByteIndex, 2), 16))

        Next

        Return System.Convert.ToBase64String(ByteArray)

    End Function

#End Region

End Class
End Namespace
