Imports System.Web
Partial Public Class footer
    Inherits System.Web.UI.UserControl
    ''' <summary>
    ''' Set true by common.aspx on the main UI path.
    ''' </summary>
    Public renderHeader As Boolean

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
