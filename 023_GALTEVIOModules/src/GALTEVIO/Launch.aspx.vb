' Prepares the launch page by building a mobile redirect target that carries over the incoming
' query string, and by assembling msFlashVars from request parameters. A non-empty link parameter
' overrides all of this and redirects to the URL that f.getUrl builds from the value u.Decrypt
' returns. Otherwise msFlashVars is filled either from QS and the values QS(...) returns, or from
' the plain query parameters.
Imports GALTEVIO.Modules
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

Namespace Global.GALTEVIO
Public Class launch
    Inherits GALTEVIO.Framework.Page

    Protected mobileLocation As String
    Protected mbIncludeMouseWheelSupport As Boolean = False
    Protected msUserID As String

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Only the text after the last '?' is kept. For "/launch.aspx?id=5", vals is
        ' {"/launch.aspx", "id=5"} and mobileLocation becomes "mobile/content_portal.aspx?id=5".
        ' With no '?' it stays bare.
        Dim vals() As String = Request.RawUrl.Split("?"c)
        mobileLocation = "mobile/content_portal.aspx"
        If vals.Length > 1 Then
            mobileLocation += "?" & vals(vals.Length - 1)
        End If

        msFlashVars = ""
        If u.OverrideBlank(Request.QueryString("link")).Length > 0 Then
            Dim link As String = u.Decrypt(u.OverrideBlank(Request.QueryString("link")), True, False)
            Dim url As String = f.getUrl(link)
            Response.Redirect(url)
        Else
            If u.OverrideBlank(Request.QueryString("QS")).Length > 0 Then
                msFlashVars += "QS=" & Request.QueryString("QS")
                msFlashVars += "&ActionID=" & u.OverrideBlank(QS("actionid", False), "")
                msFlashVars += "&ActionKey=" & u.OverrideBlank(QS("actionkey", False), 0L, "")
                msFlashVars += "&InitObjectParms=" & u.OverrideBlank(QS("initobjectparms", False))
                msFlashVars += "&InitObjectVals=" & u.OverrideBlank(QS("initobjectvals", False))
            Else
                ' Without QS, any query parameter at all leads here, and the string then starts
                ' with "&ActionID=" rather than with a QS pair. With no parameters, msFlashVars
                ' stays empty.
                If Request.QueryString.Count > 0 Then
                    msFlashVars += "&ActionID=" & u.OverrideBlank(Request.QueryString("actionid"), "")
                    msFlashVars += "&ActionKey=" & u.OverrideBlank(Request.QueryString("actionkey"), 0L, "")
                    msFlashVars += "&InitObjectParms=" & u.OverrideBlank(Request.QueryString("initobjectparms"))
                    msFlashVars += "&InitObjectVals=" & u.OverrideBlank(Request.QueryString("initobjectvals"))
                End If
            End If
        End If
    End Sub

End Class
End Namespace
