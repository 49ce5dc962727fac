' Builds a task assignment handoff email. It loads the task-user record by TaskUserKey, counts
' that record's open to-do items to choose a follow-up sentence, and picks a link. Page_Load must
' call GetData before comparing keys, because the assigned user, project and task keys are filled
' there. When the recipient differs from the assigned user, the link opens the project schedule
' editor at the task; otherwise it opens the assignment view.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Common
Namespace WJAPP.Emails
    Public Class TaskAssignmentHandoff
        Inherits Framework.MobilePage

        Protected msProjectNumber As String
        Protected msProjectName As String
        Protected msTaskID As String
        Protected msTaskName As String
        Protected msSummaryTaskName As String
        Protected msUserFullName As String
        Protected msService As String
        Protected msToDoText As String
        Protected msComments As String
        Protected sQS As String
        Protected msLinkText As String
        Protected msHref As String

        Dim mlTaskUserKey As Long
        Dim mlUserKey As Long
        Dim mlTaskKey As Long
        Dim mlSendToKey As Long
        Dim mlProjectKey As Long
        Dim mlOpenToDos As Integer

        Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

            mlTaskUserKey = u.OverrideBlank(QS("TaskUserKey"), 0)
            ' The query's UserKey is the recipient, while mlUserKey later holds the user assigned
            ' on the record.
            mlSendToKey = u.OverrideBlank(QS("UserKey"), 0)
            GetData()

            ' A missing query UserKey and a null record UserKey both become 0; they match, so the
            ' assignment link is chosen.
            If mlUserKey <> mlSendToKey Then
                ' io is URL-encoded "{TaskKey:n}": project 12 and task 34 give
                ' "&k=12&io=%7BTaskKey%3A34%7D".
                sQS = u.GetAppSetting("PublicSiteAddress") & "/platinum/?aid=projects.schedule.edit2&k=" & mlProjectKey & "&io=%7BTaskKey%3A" & mlTaskKey & "%7D"
                msLinkText = "<a href='" & sQS & "'>Please click here to update this task</a>"

            Else
                sQS = u.GetAppSetting("PublicSiteAddress") & "/platinum/?aid=projects.production.assignment&k=" & mlTaskUserKey
                msLinkText = "<a href='" & sQS & "'>Please click here to view this assignment</a>"
            End If

        End Sub


        Private Sub GetData()

            Dim drTask As dataRow = bi.GetTaskUser(mlTaskUserKey)

            mlProjectKey = u.OverrideNull(drTask.Item("ProjectKey"))
            msProjectNumber = u.OverrideNull(drTask.Item("ProjectNumber"))
            msProjectName = u.OverrideNull(drTask.Item("ProjectName"))
            mlTaskKey = u.OverrideNull(drTask.Item("TaskKey"))
            msTaskID = u.OverrideNull(drTask.Item("TaskID"))
            msTaskName = u.OverrideNull(drTask.Item("TaskName"))
            mlUserKey = u.OverrideNull(drTask.Item("UserKey"), 0)
            msSummaryTaskName = u.OverrideNull(drTask.Item("SummaryTaskName"))
            msUserFullName = u.OverrideNull(drTask.Item("USerFullName"))
            msService = u.OverrideNull(drTask.Item("Service"))
            msComments = u.OverrideBlank(drTask.Item("Comments"))

            d.RemoveParameters()
            d.AddParameter("@TaskUserKey", mlTaskUserKey)
            ' drTask is reused to hold the single row of the open to-do count.
            drTask = d.ExecuteDataRow("sptTaskUserGetOpenToDos")
            mlOpenToDos = drTask.Item("OpenToDos")

            ' A count of 1 reads in the singular and 0 gives no text. Any other value takes the
            ' plural form, so 3 gives "There are 3 open to do items left...".
            Select Case mlOpenToDos
                Case 1
                    msToDoText = "There is 1 open to do item left on this task and some additional resources are needed to follow up"
                Case 0
                    msToDoText = ""
                Case Else
                    msToDoText = "There are " & mlOpenToDos.ToString & " open to do items left on this task and some additional resources are needed to follow up"
            End Select


        End Sub

    End Class

End Namespace
