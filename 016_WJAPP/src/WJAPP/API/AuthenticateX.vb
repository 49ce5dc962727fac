' Exchanges a user ID and password for that user's public token. Only POST does anything; GET, PUT
' and DELETE answer as invalid. The POST body must hold exactly one item, and blank credentials
' produce -902 or -903 errors that echo the item. Otherwise the login module checks the
' credentials, and the encrypted user key it returns is decrypted to load the user row. The token
' is returned only when that user belongs to the calling company and has a non-blank token.
Imports MELVOTRO.Modules.CM
Imports MELVOTRO.Framework
Imports MELVOTRO.Framework.Utils
Imports MELVOTRO.Modules.CM.Employee
Imports System.Web
Imports System.Web.HttpResponse
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.CommonFunctions
Imports com.TheSilentGroup.Fluorine


Namespace WJAPP.API
    Public Class AuthenticateX
        Inherits APIBase

        Protected f As New GALTEVIO.Framework.Functions

        Public Sub New(path As String)
            Me.path = path
        End Sub
        Public Overrides Sub getHandler()
            responseInvalid()
        End Sub

        ''' <summary>
        ''' Exactly one item is required. An empty batch or one with two or more items is answered
        ''' as invalid before any login is attempted.
        ''' </summary>
        Public Overrides Sub postHandler()

            Dim out As New ASObject
            Dim data As New ASObject
            If parms("array").Length > 1 Then
                responseInvalid()
                Exit Sub
            ElseIf parms("array").Length = 0 Then
                responseInvalid()
                Exit Sub
            Else
                For Each src In parms("array")
                    ' userId is checked before password, so an item missing both gets only the
                    ' -902 error.
                    If u.OverrideBlank(src("userId")).Length = 0 Then
                        data.Clear()
                        data.Add("error", responseErrors("-902", "contact"))
                        data.Add("data", src)
                        appendError(data)
                    ElseIf u.OverrideBlank(src("password")).Length = 0 Then
                        data.Clear()
                        data.Add("error", responseErrors("-903", "contact"))
                        data.Add("data", src)
                        appendError(data)
                    Else
                        Dim params As New ASObject
                        ' The login request is given an empty parameters object before UserID and
                        ' Password are added to it.
                        Dim ro As New RemoteObjectRequest(params)
                        ro.Add("parameters", New ASObject)
                        ro.addParam("UserID", src("userId"))
                        ro.addParam("Password", src("password"))

                        Dim cLogin As New Login
                        data = cLogin.login(ro)

                        ' An ErrorCode of 0 means the login succeeded. Any other code ends in the
                        ' same unauthorized response as the company and token checks below.
                        If data("data")("ErrorCode") = 0 Then
                            Dim userRow As DataRow = f.GetUserRow(u.Decrypt(data("data")("UserKey"), True))
                            ' Credentials that are valid for another company are refused, so a
                            ' login succeeds only for users of the company the request runs under.
                            If userRow("CompanyKey") <> companyKey Then
                                responseUnauthorized()
                            ElseIf u.OverrideBlank(userRow("PublicUserToken")).Length > 0 Then
                                Dim object1 As New ASObject
                                object1.Add("userToken", userRow("PublicUserToken"))
                                appendSuccess(object1)
                            Else
                                responseUnauthorized()
                            End If
                        Else
                            responseUnauthorized()
                        End If
                    End If
                Next
            End If
        End Sub

        Public Overrides Sub putHandler()
            responseInvalid()
        End Sub

        Public Overrides Sub deleteHandler()
            responseInvalid()
        End Sub

    End Class
End Namespace
