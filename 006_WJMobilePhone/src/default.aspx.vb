' Login page for the phone interface. A GET renders the login screen unless a non-empty "a" cookie
' exists and no badAuth flag is set; in that case it forwards to common.aspx, carrying any QS
' value. A POST is handled as an AJAX call: only the login method is dispatched, and a response is
' sent whatever the method.
Imports System.Web
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO
Imports WJMobile.Common

Public Class _default
    Inherits GALTEVIO.Framework.MobilePage

    Public loadMenu As Boolean

    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Request.HttpMethod.ToUpper = "POST" Then
            initRequest(False)
            Select Case methodName.ToLower
                Case "login"
                    login()
            End Select

            sendResponse()
        Else
            renderUI = True

            ' badAuth is set by common.aspx when company setup is missing, and it suppresses this
            ' redirect so the two pages do not bounce back and forth.
            If Request.Cookies("a") IsNot Nothing And u.OverrideBlank(Request.QueryString("badAuth")).Length = 0 Then
                'Not getting logged out
                If u.OverrideBlank(Request.Cookies("a").Value).Trim.Length > 0 Then
                    If u.OverrideBlank(Request.QueryString("QS")).Length > 0 Then
                        Response.Redirect("common.aspx?QS=" + Request.QueryString("QS"))
                    Else
                        Response.Redirect("common.aspx")
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks the request as coming from the Phone application, optionally saves a new password
    ''' first, then logs in. If saving fails, the save response data is returned as is. Client
    ''' logins become error code 3 because this interface rejects them.
    ''' </summary>
    Private Sub login()
        Dim clogin As New GALTEVIO.Framework.CommonFunctions.Login(GALTEVIO.Modules.About.getVersion)
        Dim loginResponse As ASObject

        'Setting parameters into request
        oRequest("parameters")("Application") = "Phone"

        If u.OverrideBlank(parms("SaveNewPassword"), 0L, "") = 1 Then
            'Save new password and then login
            loginResponse = clogin.SavePassword(oRequest)
            If u.OverrideBlank(loginResponse("data")("ErrorCode"), 0L, "") = 0 Then
                ' After a successful save, the new password replaces the submitted one so the
                ' login uses it.
                oRequest("parameters")("Password") = oRequest("parameters")("NewPassword")
                loginResponse = clogin.login(oRequest)

                If loginResponse("data")("ClientLogin") = 1 Then 'clientLogin
                    loginResponse("data")("ErrorString") = "The phone interface does not support client logins currently"
                    loginResponse("data")("ErrorCode") = 3
                End If

            End If
        Else
            loginResponse = clogin.login(oRequest)

            If loginResponse("data")("ClientLogin") = 1 Then 'clientLogin
                loginResponse("data")("ErrorString") = "The phone interface does not support client logins currently"
                loginResponse("data")("ErrorCode") = 3
            End If
        End If

        oResponse("data") = loginResponse("data")
    End Sub

End Class
