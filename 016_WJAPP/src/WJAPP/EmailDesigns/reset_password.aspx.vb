' Prepares the password reset email by packing a ResetPassword flag and the request's Token into
' an ASObject. It then serializes that object, with a fixed date format pattern, into strIO for
' the markup.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.EmailDesigns
Public Class reset_password
    Inherits EmailBase

    Protected strIO As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not (initRequest(False)) Then setResponseAccessDenied() '<-- user has no access to these settings Or missing rights

        emailHeading = "|37094|You have requested to change your Evrebex Password|"

        Dim ioTemp As New ASObject()
        ioTemp("ResetPassword") = True
        ioTemp("Token") = u.OverrideBlank(io("Token"))

        Dim s As New GALTEVIO.Framework.Converters.WJsonSerializer()
        strIO = (s.SerializeASObject(ioTemp, "yyyy'-'MM'-'dd'T'HH':'mm':'ss"))
    End Sub

End Class
End Namespace
