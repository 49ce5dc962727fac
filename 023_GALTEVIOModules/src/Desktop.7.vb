' Sends task-update e-mails and returns a user's operational task list to a remote client.
' SendNotification runs two independent mailings for one task. First, company notification rules
' pick recipients for a summary from spNotifyTaskDetails. Then everyone on the task's assignment
' notify list gets a fuller summary from sptTaskGet. getOperationalMyTasks keeps one database
' connection open while it registers custom-field columns and loads the task list, then packs the
' table into the response.
Imports System.Web
Imports System.Math
Imports GALTEVIO.Framework
Imports GALTEVIO.Modules.Project
Imports GALTEVIO.Modules.Expense
Imports com.TheSilentGroup.Fluorine
Partial Public Class Desktop
	Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Update Single"

	''' <summary>
	''' Each mailing is built and sent only when its query returns rows and at least one recipient
	''' is added, so a call can send zero, one or two e-mails.
	''' </summary>
	Public Overloads Sub SendNotification(ByVal projectKey As Int64, ByVal taskKey As Int64, ByVal userEmail As String, ByVal userName As String, Optional ByVal companyKey As Int64 = Nothing)
		' An Int64 compared with Nothing is tested against 0, so passing 0 also falls back to the
		' instance's company key.
		If companyKey = Nothing Then companyKey = Me.companyKey
		Dim dt As DataTable
		Dim dr As DataRow
		Dim msg As String
		Dim smtp As New GALTEVIO.Framework.SMTP(companyKey)
		Dim strDate As String
		Dim cnt As New DBSession
		' The culture from the company's "style" session is used to format every localized date in
		' both messages.
		cnt.Load("style", companyKey)
		Dim culture As Integer = cnt.Culture
		db.RemoveParameters()
		db.AddParameter("@TaskKey", SqlDbType.Int, taskKey)
		Dim dr1 As DataRow = db.ExecuteDataRow("spNotifyTaskDetails")
		If db.Populated Then
			msg = "The following task was updated by " & userName & " on " & ToLocalDate(Now.ToShortDateString(), culture) & vbCrLf
			msg &= "Project              : " & dr1("ProjectNumber") & " - " & dr1("ProjectName") & vbCrLf
			If Len(OverrideNull(dr1("TaskID"), "")) > 0 Then
				msg &= "Task                 : " & OverrideNull(dr1("TaskID"), "") & " - " & dr1("TaskName") & vbCrLf
			Else
				msg &= "Task                 : " & dr1("TaskName") & vbCrLf
			End If
			strDate = OverrideNull(dr1("PlanStart"), "")
			strDate = ToLocalDate(strDate, culture)
			msg &= "Plan Start Date      : " & strDate & vbCrLf
			strDate = OverrideNull(dr1("PlanComplete"), "")
			strDate = ToLocalDate(strDate, culture)
			msg &= "Plan Complete Date   : " & strDate & vbCrLf
			strDate = OverrideNull(dr1("ActStart"), "")
			strDate = ToLocalDate(strDate, culture)
			msg &= "Actual Start Date    : " & strDate & vbCrLf
			strDate = OverrideNull(dr1("ActComplete"), "")
			strDate = ToLocalDate(strDate, culture)
			msg &= "Actual Complete Date : " & strDate & vbCrLf
			msg &= "% Complete           : " & OverrideNull(dr1("PercComp"), 0) & "%" & vbCrLf
			msg &= "Sent From: Desktop Update 1" & vbCrLf
			msg &= vbCrLf & OverrideNull(dr1("Comments")) & vbCrLf
			db.RemoveParameters()
			db.AddParameter("@NotificationID", SqlDbType.VarChar, 20, "TASKUPDATE")
			db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			db.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
			dt = db.ExecuteDataTable("sptNotificationIDCompanyList")
			If db.Populated Then
				For Each dr In dt.Rows
					' A row whose Value is null becomes 0, matches no case and adds no recipient.
					Select Case OverrideNull(dr("Value"), 0)
						Case 1 'Assigned to task
							If dr("AssignedToProject") = 1 Then
								smtp.AddTo(OverrideNull(dr("Email")), "")
							End If
						Case 2 'Account Manager
							' The different null defaults (-1 against 0) keep a row with no
							' UserKey from matching a task with no account manager.
							If OverrideNull(dr("UserKey"), -1) = OverrideNull(dr1("AccountManager"), 0) Then
								smtp.AddTo(OverrideNull(dr("Email")), "")
							End If
						Case 3
							' Both sides must match and the office key must be positive. For
							' example, OfficeKey 0 on both sides fails the second test and adds no
							' one. VB's And evaluates both operands.
							If OverrideNull(dr("OfficeKey"), -1) = OverrideNull(dr1("OfficeKey"), 0) And OverrideNull(dr("OfficeKey"), 0) > 0 Then
								smtp.AddTo(OverrideNull(dr("Email")), "")
							End If
					End Select
				Next
			End If
			' Mail goes out only if a rule above added someone. The sender shown is the updating
			' user's address.
			If smtp.Recipients.Count > 0 Then
				With smtp
					.Subject = "Task Update"
					.Body = msg
					.From = userEmail
					.SendMail()
				End With
			End If
		End If
		' This second phase runs whether or not the first query returned a row.
		db.RemoveParameters()
		db.AddParameter("@ProjectKey", projectKey)
		db.AddParameter("@TaskKey", taskKey)
		dt = db.ExecuteDataTable("sptTaskAssignmentGetNotifyList")
		If db.Populated Then
			' A fresh SMTP object keeps the first mailing's recipients out of this one.
			smtp = New GALTEVIO.Framework.SMTP(companyKey)
			db.RemoveParameters()
			db.AddParameter("@TaskKey", SqlDbType.Int, taskKey)
			dr1 = db.ExecuteDataRow("sptTaskGet")
			' With no task row there is nothing to describe, so the method ends without sending.
			If Not db.Populated Then Exit Sub
			msg = "The following task was updated by " & userName & " on " & ToLocalDate(Now.ToShortDateString(), culture) & vbCrLf
			msg &= "Project              : " & dr1("ProjectNumber") & " - " & dr1("ProjectName") & vbCrLf
			If Len(OverrideNull(dr1("TaskID"), "")) > 0 Then
				msg &= "Task                 : " & OverrideNull(dr1("TaskID"), "") & " - " & dr1("TaskName") & vbCrLf
			Else
				msg &= "Task                 : " & dr1("TaskName") & vbCrLf
			End If
			strDate = OverrideNull(dr1("PlanStart"), "")
			strDate = ToLocalDate(strDate, culture)
			msg &= "Plan Start Date      : " & strDate & vbCrLf
			strDate = OverrideNull(dr1("PlanComplete"), "")
			strDate = ToLocalDate(strDate, culture)
			msg &= "Plan Complete Date   : " & strDate & vbCrLf
			strDate = OverrideNull(dr1("DueBy"), "")
			msg &= "Due By               : " & strDate & vbCrLf
			strDate = OverrideNull(dr1("ActStart"), "")
			strDate = ToLocalDate(strDate, culture)
			msg &= "Actual Start Date    : " & strDate & vbCrLf
			strDate = OverrideNull(dr1("ActComplete"), "")
			strDate = ToLocalDate(strDate, culture)
			msg &= "Actual Complete Date : " & strDate & vbCrLf
			msg &= "% Complete           : " & OverrideNull(dr1("PercComp"), 0) & "%" & vbCrLf
			msg &= "Sent From: Desktop Update 2" & vbCrLf
			' The description block is added only when it is non-empty, unlike the comments, which
			' are always appended.
			If OverrideNull(dr1("Description")).Length > 0 Then
				msg &= vbCrLf & OverrideNull(dr1("Description")) & vbCrLf
			End If
			msg &= vbCrLf & OverrideNull(dr1("Comments")) & vbCrLf
			For Each dr In dt.Rows
				smtp.AddTo(OverrideNull(dr("Email")), "")
			Next
			If smtp.Recipients.Count > 0 Then
				With smtp
					.Subject = "Task Update"
					.Body = msg
					.From = userEmail
					.SendMail()
				End With
			End If
		End If
	End Sub

#End Region

#Region "Operational My Tasks"

	Public Function getOperationalMyTasks(ByVal request As ASObject) As ASObject
		' If initialization fails, the response it prepared is returned without touching the
		' database.
		If Not Me.initRequest(request, True) Then Return response
		' Keeping the connection open lets the custom-field setup and the task query share one
		' connection. It is restored after the Try block, even when an error was caught.
		db.AutoCloseConnection = False
		createCustomFields(OverrideBlank(parms("CustomFields")), "TaskAssignmentTypes", "tTask", "", "ProjectKey IN (SELECT ProjectKey FROM tProject (nolock) WHERE CompanyKey = " & companyKey & ")")
		createCustomFields(OverrideBlank(parms("CustomFields")), "Project", "tProject", "General")
		Try
			db.AddParameter("@UserKey", userKey)
			db.AddParameter("@PredecessorsComplete", parms("PredecessorsComplete"))
			db.AddParameter("@DateOption", parms("DateOption"))
			db.AddParameter("@ProjectTypeKey", parms("ProjectTypeKey"))
			db.AddParameter("@OpenToDoOnly", parms("OpenToDoOnly"))
			dt = db.ExecuteDataTable("sptTaskUserGetTaskList")
			addTable(dt, "table")
		Catch ex As Exception
			' Errors are added to the response instead of being thrown, so the client still
			' receives whatever setResponse builds.
			appendError(ex.Message)
		End Try
		db.AutoCloseConnection = True
		Return setResponse()
	End Function

#End Region

End Class
