' Prepares an email announcing files uploaded to a project, reading everything but the project key
' from emailData. Page_Load copies the review flag, project number, recipients, file list,
' comments and description, rewrites each file url, adds a dashboard link when the key is
' positive, and picks a singular or plural heading.
Namespace WJAPP.EmailDesigns
Public Class file_upload
    Inherits EmailBase

    Protected projectNumber As String
    Protected comments As String
    Protected description As String
    Protected projectLink As String = String.Empty
    Protected canAddReview
    Protected arrEmailToList As Array
    Protected arrUploadedFiles As Array

    Protected projectKey As Int64

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        If Not Me.initRequest Then setResponseAccessDenied()

        canAddReview = u.OverrideBlank(emailData.Item("canAddReview"), False, "")
        projectNumber = u.OverrideBlank(emailData.Item("projectNumber"), "")
        arrEmailToList = emailData("emailToList")
        arrUploadedFiles = emailData("files")
        comments = u.OverrideBlank(emailData.Item("comments"), "")
        description = u.OverrideBlank(emailData.Item("description"), "")

        projectKey = key


        ' Each double quote in a non-empty url becomes %22, its percent-encoded form, so the url
        ' cannot end a double-quoted value it is placed in.
        For index = 0 To arrUploadedFiles.GetUpperBound(0) Step 1
            If u.OverrideBlank(arrUploadedFiles(index)("url"), "") <> "" Then
                arrUploadedFiles(index)("url") = arrUploadedFiles(index)("url").ToString().Replace("""", "%22")
            End If
        Next

        If u.OverrideNull(projectKey, 0) > 0 Then
            projectLink = Me.appLink("projects.dashboard.dash", projectKey, "", -1, 0, "", "")
        End If

        ' Exactly one file gives the singular heading; zero or several give the plural one.
        If arrUploadedFiles.Length = 1 Then
            emailHeading = "A File has been Uploaded"
        Else
            emailHeading = "Files have been Uploaded"
        End If


    End Sub
End Class
End Namespace
