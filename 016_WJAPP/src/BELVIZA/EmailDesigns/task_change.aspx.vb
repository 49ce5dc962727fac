' Prepares a task-updated email for the task whose key is the page key. It loads the task details
' through spNotifyTaskDetails, builds a link to the project dashboard, and, when the task has a
' summary task, loads that task's id and name. The heading names the updating user and today's
' date.
Namespace WJAPP.EmailDesigns
Public Class task_change
	Inherits EmailBase

#Region "Page Declarations"

	Protected summaryTask As com.TheSilentGroup.Fluorine.ASObject
	Protected projectLink As String = ""

#End Region

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then setResponseAccessDenied()

		d.RemoveParameters()
		d.AddParameter("@TaskKey", key)

		row = d.ExecuteASObject("spNotifyTaskDetails")

		Dim projectKey As Long = u.OverrideBlank(row("ProjectKey"), 0, "")

		projectLink = appLink("projects.dashboard.dash", projectKey, "", -1, 0, "", "")

		' CLng converts the value directly, with no blank fallback like the one used for
		' ProjectKey.
		Dim summaryTaskKey As Long = CLng(row("SummaryTaskKey"))

		' The summary task is looked up only for a positive key; otherwise summaryTask stays
		' Nothing.
		If summaryTaskKey > 0 Then
			Dim sqlSummaryTask As String
			d.RemoveParameters()
			d.AddParameter("@summaryTaskKey", summaryTaskKey)
			sqlSummaryTask = "Select TaskId,TaskName from tTask where TaskKey = @summaryTaskKey"
			summaryTask = d.ExecuteASObject(CommandType.Text, sqlSummaryTask)
		End If

		' The date shown is the server's current date in short format, not a time taken from the
		' task.
		emailHeading = "|37137|The following task was updated by |" & u.OverrideBlank(emailData("userName")) & "|37138| on |" & formatDate(Now(), DateFormat.ShortFormat)

		If row Is Nothing Then responseEnd()


	End Sub

#End Region

End Class
End Namespace
