' Builds the project-added email: the heading names the current user and today's short-format
' date, row holds the project in key, and clientLabel comes from io, blank when absent.
Namespace WJAPP.EmailDesigns
Public Class campaign_project_add
    Inherits EmailBase

    Protected clientLabel As String

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not initRequest(True) Then Call setResponseAccessDenied()

        clientLabel = u.OverrideBlank(io("clientLabel"), "")
        emailHeading = "|36916|The following project was added by |" & userName & "|36917| on |" & formatDate(Now.ToShortDateString(), DateFormat.ShortFormat)
        row = u.getASObjectFromDataRow(f.GetProjectRow(key))

    End Sub

End Class
End Namespace
