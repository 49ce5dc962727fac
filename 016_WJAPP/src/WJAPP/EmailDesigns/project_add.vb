' Fills a new-project email with the client label from the request, an added-by heading with the
' current user and date, the project row found by key converted into row, and a link to the
' project dashboard.
Namespace WJAPP.EmailDesigns
Public Class project_add
    Inherits EmailBase

    Protected clientLabel As String
    Protected projectLink As String = ""

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.initRequest Then setResponseAccessDenied()

        clientLabel = io.Item("clientLabel")
        emailHeading = "|37089|The following project was added by |" & userName & "|37090| on |" & Me.formatDate(Now(), EmailBase.DateFormat.ShortFormat)
        row = u.getASObjectFromDataRow((f.GetProjectRow(key)), False)

        projectLink = Me.appLink("projects.dashboard.dash", key, "", -1, 0, "", "")
    End Sub
End Class
End Namespace
