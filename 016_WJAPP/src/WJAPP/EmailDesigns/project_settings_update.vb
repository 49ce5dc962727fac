' Sets up an email about changed project settings: the list of changed values from emailData, a
' fixed heading, the project row found by key and a link to that project's dashboard.
Imports MELVOTRO
Namespace WJAPP.EmailDesigns
Public Class project_settings_update
    Inherits EmailBase

    Protected projectKey As Long
    Protected projectLink As String = ""
    Protected projectRow As DataRow
    Protected notifyChangedVals As Array
    Protected message As String = ""

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If Not Me.initRequest Then setResponseAccessDenied()

        projectKey = Me.key
        notifyChangedVals = emailData.Item("notifyChangedVals")

        emailHeading = "The project settings have been changed on the following project"
        projectRow = f.GetProjectRow(projectKey)
        projectLink = Me.appLink("projects.dashboard.dash", projectKey, "", -1, 0, "", "")
    End Sub
End Class
End Namespace
