' Header user control holding a render flag, set by common.aspx, and a utilities instance.
Imports System.Web

Partial Public Class header
    Inherits System.Web.UI.UserControl
    Public renderHeader As Boolean = False
    Protected u As New GALTEVIO.Framework.Utilities()
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
