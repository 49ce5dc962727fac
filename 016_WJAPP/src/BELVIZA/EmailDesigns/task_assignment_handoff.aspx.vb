' Prepares an email for a task assignment that is being handed off to another user. It loads the
' task user's name and user key, counts the open to-do items through a stored procedure, and
' phrases that count as text. The link and its wording depend on whether the task user is also the
' recipient.
Namespace WJAPP.EmailDesigns
Public Class task_assignment_handoff
	Inherits EmailBase

#Region "Variable Declarations"

	'This is a handoff to a different user.  The person who received the task is handing it off.


	Protected userFullName As String
	Private projectKey As Long
	Protected linkText As String
	Protected sendToKey As Long
	Protected taskUserKey As Long
	Protected toDoText As String
	Protected openToDos As Integer
	Protected openToDoRow As com.TheSilentGroup.Fluorine.ASObject

	Protected editLink As String

#End Region

#Region "Page Events"

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If Not initRequest() Then setResponseAccessDenied()

		emailHeading = "|37125|New Assignment Requested|"

		taskUserKey = u.OverrideBlank(io("taskUserKey"), 0, "")
		projectKey = u.OverrideBlank(io("projectKey"), 0, "")
		sendToKey = key

		row = u.getASObjectFromDataRow(f.GetTaskUser(taskUserKey))
		Dim fromKey As Long
		' When no task-user row is found, fromKey stays 0 and userFullName stays unset.
		If Not row Is Nothing Then
			userFullName = u.OverrideNull(row("UserFullName"))
			fromKey = u.OverrideNull(row("UserKey"), 0)
		End If

		d.RemoveParameters()
		d.AddParameter("@TaskUserKey", taskUserKey)
		openToDoRow = d.ExecuteASObject("sptTaskUserGetOpenToDos")
		If Not openToDoRow Is Nothing Then
			openToDos = u.OverrideBlank(openToDoRow("OpenToDos"), 0, "")
		End If

		' The count decides the wording: 0 gives no text, 1 the singular sentence, and 3 gives
		' "There are 3 open to do items left…".
		Select Case openToDos
			Case 1
				toDoText = "|37126|There is 1 open to do item left on this task and some additional resources are needed to follow up|"
			Case 0
				toDoText = ""
			Case Else
				toDoText = "|37127|There are |" & openToDos.ToString & "|37128| open to do items left on this task and some additional resources are needed to follow up|"
		End Select

		' If the task user's UserKey differs from the recipient's key, the link opens the project
		' schedule to update the task. If they match, it opens the assignment itself.
		If Not fromKey = sendToKey Then

			editLink = appLink("projects.schedule.edit2", projectKey, "", -1, 0, "", "")

			linkText = "|37129|Please click here to update this task|"

		Else

			editLink = appLink("projects.production.assignment", taskUserKey, "", -1, 0, "", "")

			linkText = "|37130|Please click here to view this assignment|"

		End If

	End Sub

#End Region

End Class
End Namespace
