' Web page whose load event hands each incoming request to a framework SyncML processor instead of
' handling it in the page.
Imports GALTEVIO.Modules
Imports System.Xml
Namespace Global.GALTEVIO
Public Class SyncML
    Inherits GALTEVIO.Framework.Page

    Private mlUserKey, mlCompanyKey As Long
    Private mlQS As String
    Private mlAuthStatus As Integer
    Private sKey As String
    Private xmlDoc As New XmlDocument
    Private xmlRoot As New XmlDocument
    Private xmlResponse As XmlElement
    Private debug As Boolean = True


    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim oSync As New GALTEVIO.Framework.Sync.SyncML
        ' A new processor is built on every load and gets the whole current HTTP context, not
        ' parsed input.
        oSync.processRequest(Context)

    End Sub


End Class
End Namespace
