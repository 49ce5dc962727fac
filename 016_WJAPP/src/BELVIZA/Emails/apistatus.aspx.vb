' Loads one API log row by the apiLogKey query-string value and exposes its Request column as
' msRequest for the email page to render.
Namespace WJAPP.Emails
Public Class ApiStatus
    Inherits Framework.MobilePage

    Dim msEditLink As String
    Protected msResponse As String
    Protected msRequest As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        d.RemoveParameters()
        ' The key is bound as a parameter rather than concatenated into the SQL text.
        d.AddParameter("@apiLogKey", u.OverrideBlank(QS("apiLogKey")))

        Dim sSQL As String = "SELECT * FROM tApiLog (NOLOCK) WHERE ApiLogKey = @apiLogKey"

        Dim dr As DataRow = d.ExecuteDataRow(CommandType.Text, sSQL)

        msRequest = u.OverrideBlank(dr.Item("Request"))

    End Sub

End Class
End Namespace
