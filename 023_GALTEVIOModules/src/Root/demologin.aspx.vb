' Serves the demo login page in two modes. On a GET it builds the msFlashVars string handed to the
' client from the remembered UserID cookie and the company key, color and logo position in the
' query string. When a user key is chosen, it also adds an encrypted authentication token and the
' user key, read from sptUserGetInfo. On a POST it passes the posted credentials to the framework
' Login object, saving a new password first when one is given, and then logs in. Success replaces
' msFlashVars with the returned token and user key; a nonzero error code sends the browser to the
' error return page.
Imports System.Web
Imports com.TheSilentGroup.Fluorine

Namespace Root

  Partial Public Class demologin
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

    protected miIsLogin as integer= 1
    Private Sub Page_Init(sender As Object, e As System.EventArgs) Handles MyBase.Init
      'CODEGEN: This method call is required by the Web Form Designer
      'Do not modify it using the code editor.
      InitializeComponent()
    End Sub

#Region " Web Form Designer Generated Code "
    'NOTE: The following procedure is required by the Web Form Designer
    'DO NOT MODIFY IT WITH THE CODE EDITOR
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    'NOTE: The following placeholder declaration is required by the Web Form Designer.
    'Do not delete or move it.
    Private designerPlaceholderDeclaration As System.Object
#End Region

    Private Sub Page_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
      'Put user code to initialize the page here
      Dim lasData As ASObject
      Dim lastrParameters As ASObject
      Dim lastrLogin As ASObject
      Dim lsErrorReturnPage as String
      ' Cleared first so that a POST whose save or login fails leaves the client with no flash
      ' variables at all.
      msFlashVars = ""

      If UCase(Request.HTTPMethod) <> "POST" Then

        Dim cookie As HttpCookie
        cookie = Request.Cookies.Get("UserID")
        If Not cookie Is Nothing Then
          msUserID = cookie.value
        End If

        msFlashVars = "loginUserID=" + msUserID + "&RequestCompanyKey=" & u.OverrideBlank(QS("ck", False), 0, "") & "&RequestColor=" & u.OverrideBlank(QS("color", False), "")
        msFlashVars &= "&LogoPos=" & u.OverrideBlank(QS("logopos", False), 2, "")

        If u.OverrideBlank(Request.QueryString("QS")).Length > 0 Then
          msFlashVars &= "&ActionID=" & u.OverrideBlank(QS("actionid", False), "")
          msFlashVars &= "&ActionKey=" & u.OverrideBlank(QS("actionkey", False), 0, "")
        End If
        If u.OverrideBlank(Request.QueryString("SDI"), 0, "") = 1 Then
          msFlashVars &= "&SDI=1"
        End If

        'When 0, User will never be logged in from demologin.aspx
        Dim lKey As Long = 0
        ' The DemoSite app setting selects a fixed user key; without it lKey stays 0 unless the
        ' query string below supplies one.
        If u.GetAppSetting("DemoSite") = "1" Then lKey = 280
        'User will be allowed to log in for 15 min window only.
        If u.OverrideBlank(Request.QueryString("QS")).Length > 0 Then
          ' Unless forever is nonzero, the Date value counts only while its ticks are greater than
          ' those of the current time less 15 minutes in UTC. A Date stamped 10:00 UTC passes at
          ' 10:14, since 9:59 is older, and fails at 10:16, which leaves lKey at its previous
          ' value.
          If u.OverrideBlank(QS("forever", False), 0, "") = 0 Then
            Dim lDate As Long = u.OverrideBlank(QS("Date", False), 0, "")
            Dim dt As Date
            dt = Now.AddMinutes(-15).ToUniversalTime()
            Dim lCompareDate As Long = dt.Ticks
            If lDate > lCompareDate Then
              lKey = u.OverrideBlank(QS("UserKey", False), 0, "")
            End If
          Else
            lKey = u.OverrideBlank(QS("UserKey", False), 0, "")
          End If
        End If
        ' A positive key loads that user's settings. The row from sptUserGetInfo then supplies the
        ' UserKey and LoggedCompanyKey that feed the encrypted token; if no row comes back, no
        ' token is added.
        If lKey > 0 Then
          Dim lLogin As New GALTEVIO.Framework.CommonFunctions.Login(About.getVersion)
          lLogin.LoadSettings(lKey)
          d.RemoveParameters()
          d.AddParameter("@UserKey", lKey)
          Dim lrow As DataRow = d.ExecuteDataRow("sptUserGetInfo")
          If Not lrow Is Nothing Then
            msFlashVars &= "&Authentication=" & u.getEncryptedAuthToken(lrow("UserKey"), lrow("LoggedCompanyKey"), 5)
            msFlashVars &= "&UserKey=" & u.Encrypt(lrow("UserKey"))
          End If
        End If
      Else
        lastrParameters = New ASObject
        lastrLogin = New ASObject

        ' All posted fields go into one parameters object nested under "parameters", which is the
        ' shape handed to both SavePassword and login.
        lastrParameters("RequestCompanyKey") = u.OverrideBlank(Request.Form("CK"), 0, "")
        lastrParameters("UserID") = u.OverrideBlank(Request.Form("UserID"))
        lastrParameters("Password") = u.OverrideBlank(Request.Form("Password"))
        lastrParameters("NewPassword") = u.OverrideBlank(Request.Form("NewPassword"))
        lastrParameters("ConfirmPassword") = u.OverrideBlank(Request.Form("ConfirmPassword"))
        lsErrorReturnPage = u.OverrideBlank(Request.Form("ErrorReturnPage"))
        lastrLogin("parameters") = lastrParameters

        If Len(lsErrorReturnPage) > 0 Then
          If Left(lsErrorReturnPage, 7).ToLower <> "http://" And Left(lsErrorReturnPage, 8).ToLower <> "https://" Then
            lsErrorReturnPage = "http://" & lsErrorReturnPage
          End If
          ' The error return page is a page of this site or of the site that posted the form; another host is not redirected to.
          lsErrorReturnPage = u.ReturnPageOfSite(lsErrorReturnPage, Request)
        End If

        Dim lLogin As New GALTEVIO.Framework.CommonFunctions.Login(About.getVersion)

        If u.OverrideBlank(Request.Form("NewPassword")).Length > 0 Then

          lasData = lLogin.SavePassword(lastrLogin)

          If lasData("data")("ErrorCode") = 0 Then

            ' A fresh parameters object holding only UserID and the new password replaces the one
            ' used for the save, so the login does not see the old password fields.
            lastrParameters = New ASObject
            lastrParameters("UserID") = u.OverrideBlank(Request.Form("UserID"))
            lastrParameters("Password") = u.OverrideBlank(Request.Form("NewPassword"))
            lastrLogin("parameters") = lastrParameters

            lasData = lLogin.login(lastrLogin)

            If lasData("data")("ErrorCode") = 0 Then
              msFlashVars = "Authentication=" & lasData("data")("Authentication") & "&UserKey=" & lasData("data")("UserKey")
            End If

          Else

            If lsErrorReturnPage.Length > 0 Then
              Response.Redirect(lsErrorReturnPage & "?Error=" & lasData("data")("ErrorCode"))
            End If

          End If

        Else

          lasData = lLogin.login(lastrLogin)

          ' Any error code above zero counts as a failed login. When a return page is set,
          ' Response.Redirect ends the request here with the code appended as the Error value;
          ' otherwise msFlashVars stays empty.
          If lasData("data")("ErrorCode") > 0 Then

            If lsErrorReturnPage.Length > 0 Then
              Response.Redirect(lsErrorReturnPage & "?Error=" & lasData("data")("ErrorCode"))
            End If


          Else
            msFlashVars = "Authentication=" & lasData("data")("Authentication") & "&UserKey=" & lasData("data")("UserKey")
          End If


        End If

      End If


    End Sub

  End Class

End Namespace
