' Builds the task-completed email: loads the task in key through sptTaskGet, ends the response
' when none is found, and otherwise links to its project's dashboard.
Namespace WJAPP.EmailDesigns
Public Class assignment_notification_service
    Inherits EmailBase

    Protected projectLink As String = ""

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not initRequest(True) Then Call setResponseAccessDenied()
        emailHeading = "|36506|This task has been completed.|"

        d.RemoveParameters()
        d.AddParameter("@TaskKey", key)
        row = d.ExecuteASObject("sptTaskGet")

        If row Is Nothing Then
            Call responseEnd()
        Else
            projectLink = appLink("projects.dashboard.dash", row("ProjectKey"))
        End If
    End Sub

End Class
End Namespace
