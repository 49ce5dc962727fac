' On page load, fills two protected fields with the request host's first label and the application
' virtual path.
Option Explicit On

Imports System.Web
Imports System.Web.UI

Namespace WJAPP.Modules.SSO
Public Class SAMLMetadata
  Inherits AppPage

  Protected msPrefix As String
  Protected msAppPath As String

  Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Dim lsHost As String
    lsHost = Request.Url.Host
    ' A dotless host such as "localhost" is used whole, while "abc.example.org" yields "abc".
    If lsHost.IndexOf(".") < 0 Then
      msPrefix = lsHost
    Else
      msPrefix = lsHost.Substring(0, lsHost.IndexOf("."))
    End If

    msAppPath = u.AppVirtualPath
  End Sub

End Class
End Namespace
