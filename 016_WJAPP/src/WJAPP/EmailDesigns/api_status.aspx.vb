' Checks access, then loads the single tApiLog row matching the request's apiLogKey into row for
' the email markup, binding the key as a parameter.
Namespace WJAPP.EmailDesigns
Public Class api_status
    Inherits EmailBase
    Protected req As String


    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not initRequest(True) Then setResponseAccessDenied()

        emailHeading = "|36895|TODO API ERROR|"
        Dim apiLogKey As String = u.OverrideBlank(io("apiLogKey"))

        ' Parameters from earlier calls on the shared d are cleared first so that only @apiLogKey
        ' is bound.
        d.RemoveParameters()
        d.AddParameter("@apiLogKey", apiLogKey)

        Dim sql As String = "SELECT * FROM tApiLog (NOLOCK) WHERE ApiLogKey = @apiLogKey"
        row = d.ExecuteASObject(CommandType.Text, sql)

    End Sub

End Class
End Namespace
