' Lays out and fills a task schedule report in portrait or landscape, with an indented row per
' task and a summary row per project. The constructor loads localized captions, ReportStart moves
' or hides columns once from the public flags, and Detail_Format sets each row's text, indentation
' and column visibility. Group header 3 reloads the project's predecessor list into vPred, which
' GetPredecessorIDs then filters for each detail row under that header. The page header and footer
' set and clear a flag that group header 3 reads to choose where the project name comes from. The
' public flags are read in ReportStart and Detail_Format, and vTaskAssignments is read only when
' ShowTaskUserHours and bShowTaskAssignments are both True.
Imports System.Drawing

Namespace Reports.StandardReports
Public Class rptTasksSetup

	''' <summary>
	''' In landscape this hides the estimated and actual hours columns and widens the date columns
	''' into their space; portrait hides those columns whatever its value.
	''' </summary>
	Public bHideHours As Boolean
	''' <summary>
	''' Changes the task column caption and, together with ShowTaskUserHours, appends each
	''' assignee's initials and hours to rows that are not project rows.
	''' </summary>
	Public bShowTaskAssignments As Boolean
	''' <summary>
	''' Chooses the source of assignee text in FormatTask: lookups in vTaskAssignments when True,
	''' the row's AssignedNames field when False.
	''' </summary>
	Public ShowTaskUserHours As Boolean
	Public bPortraitOrientation As Boolean
	''' <summary>
	''' Needs TaskKey, Initials and AssignedHours columns; its RowFilter is overwritten on every
	''' lookup, so it holds no filter between rows.
	''' </summary>
	Public vTaskAssignments As DataView
	''' <summary>
	''' Holds only the current project's predecessor rows, replaced each time group header 3
	''' formats.
	''' </summary>
	Dim vPred As DataView
	''' <summary>
	''' The project label from the latest detail row, for use by group header 3 when mbOnPageBreak
	''' is set.
	''' </summary>
	Private msProjectName As String = ""
	''' <summary>
	''' Set by the page footer and cleared by the page header and by group header 3.
	''' </summary>
	Private mbOnPageBreak As Boolean = False

	Public Sub New()
		MyBase.New()

		'This call is required by the ActiveReports Designer.
		InitializeComponent()

		' The JSON maps each control name, and each S_ key used by localize, to a string key with
		' per-language captions; empty objects are controls whose text comes from data.
		loadLanguage("{'txtPlanStart':{},'Field43':{'FR':'% Comp','stringKey':34740,'text':'% Comp','ES':'% Comp','DE':'% Comp'},'txtProjectName':{},'txtProjectDuration':{'FR':'Jours','stringKey':34741,'text':'Days','ES':'Días','DE':'Tage'},'S_36084':{'text':'GREEN','DE':'Grün','stringKey':36084,'ES':'Verde','FR':'Vert'},'txtTask':{'FR':'Tâche','stringKey':34742,'text':'task','ES':'Tarea','DE':'Aufgabe'},'lblActual':{'FR':'Réelle','stringKey':34743,'text':'Actual','ES':'Real','DE':'Aktuell'},'lblPlanComplete':{'FR':'Due','stringKey':34744,'text':'Due','ES':'pendiente','DE':'es ist an der Zeit'},'txtProjectPerc':{'text':'% Comp','stringKey':34740},'lblPlanStart':{'FR':'Commencer','stringKey':34745,'text':'Start','ES':'Empezar','DE':'Starten'},'lblEstHours':{'FR':'Heures Est','stringKey':34746,'text':'Est Hours','ES':'Est Horas','DE':'Est Hours'},'txtProjectPercComp':{},'txtConditions':{},'S_36086':{'text':'RED','DE':'Rot','stringKey':36086,'ES':'Rojo','FR':'Rouge'},'txtActHoursTotal1':{},'txtStatusNotes':{'FR':'Note stat','stringKey':34747,'text':'stat note','ES':'nota de estadística','DE':'Statistik-Hinweis'},'txtDuration':{},'lblActComplete':{'text':'Due','stringKey':34744},'lblPlan':{'FR':'Plan','stringKey':34748,'text':'Plan','ES':'Plan','DE':'Plan'},'txtPlanComplete':{},'txtPredecessor':{},'txtActStart':{},'lblActHours':{'FR':'Loi Hrs','stringKey':34749,'text':'Act Hrs','ES':'Act Hrs','DE':'Act Hrs'},'lblActStart':{'text':'Start','stringKey':34745},'lblTask':{'FR':'Tâche','stringKey':34750,'text':'Task','ES':'Tarea','DE':'Aufgabe'},'txtEstHrs':{},'txtPerc':{},'txtActHours':{},'txtHeader1':{},'S_36087':{'text':'Not Assigned','DE':'Nicht zugewiesen','stringKey':36087,'ES':'No asignado','FR':'Non assigné'},'Field28':{'FR':'Complet','stringKey':34751,'text':'complete','ES':'íntegro','DE':'vollständig'},'S_36083':{'text':'Project Schedule Setup','DE':'Projektzeitplan-Einrichtung','stringKey':36083,'ES':'Configuración de la programación del proyecto','FR':'Configuration de la planification du projet'},'txtEstHoursTotal1':{},'txtProjectStatus':{'FR':'Statut','stringKey':34752,'text':'status','ES':'Estado','DE':'Status'},'Field27':{'FR':'Commencer','stringKey':34753,'text':'start','ES':'Empezar','DE':'Starten'},'txtActComplete':{},'S_36085':{'text':'YELLOW','DE':'Gelb','stringKey':36085,'ES':'Amarillo','FR':'Jaune'},'lblDuration':{'text':'Days','stringKey':34741},'txtComments':{'text':'task','stringKey':34742},'txtHeader2':{},'S_36082':{'text':'Task / Assignments','DE':'Aufgabe / Zuordnungen','stringKey':36082,'ES':'Tarea / Asignaciones','FR':'Tâche / Affectations'},'txtStatus':{},'Field45':{'FR':'Prédécesseur','stringKey':34754,'text':'Predecessor','ES':'Predecesor','DE':'Vorgänger'},'Field34':{'FR':'Statut','stringKey':34755,'text':'Status','ES':'Estado','DE':'Status'}}")

	End Sub

	''' <summary>
	''' Runs once before any section formats, so position and visibility set here hold for every row
	''' unless Detail_Format changes them. Portrait narrows the print width to 6.7 and drops the
	''' hours columns and their captions.
	''' </summary>
	Private Sub rptTasks_Setup_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
		If bPortraitOrientation Then
			PrintWidth = 6.7F
			PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
			txtEstHoursTotal1.Visible = False
			txtActHoursTotal1.Visible = False
			lblEstHours.Visible = False
			lblActHours.Visible = False
			lblPlan.Visible = False
			lblActual.Visible = False
			' Keeps the conditions box 0.2 inside the narrowed right edge; a box 1.5 wide sits at
			' Left 5.0.
			txtConditions.Left = PrintWidth - txtConditions.Width - 0.2
			' Status and notes each take half of 6.7, that is 3.35, with notes starting where
			' status ends.
			txtProjectStatus.Width = PrintWidth / 2
			txtStatusNotes.Width = PrintWidth / 2
			txtStatusNotes.Left = txtProjectStatus.Left + txtProjectStatus.Width
			txtComments.Width = PrintWidth - 0.2
		Else 'landscape
			' Half of each hidden hours label's width goes to each of the two date columns after
			' it; if lblEstHours is 0.8 wide, plan start and plan due each grow by 0.4, and
			' Duration moves into the estimated hours slot.
			If bHideHours Then
				lblEstHours.Visible = False
				lblDuration.Left = lblEstHours.Left
				' Each Left is taken from the label before it after that label has moved or
				' widened, so these lines must keep this order.
				lblPlanStart.Left = lblDuration.Left + lblDuration.Width
				lblPlanStart.Width = lblPlanStart.Width + lblEstHours.Width / 2
				lblPlanComplete.Left = lblPlanStart.Left + lblPlanStart.Width
				lblPlanComplete.Width = lblPlanComplete.Width + lblEstHours.Width / 2
				lblActHours.Visible = False
				lblActStart.Left = lblActHours.Left
				lblActStart.Width = lblActStart.Width + lblActHours.Width / 2
				lblActComplete.Left = lblActStart.Left + lblActStart.Width
				lblActComplete.Width = lblActComplete.Width + lblActHours.Width / 2
				txtEstHrs.Visible = False
				' The text boxes copy the labels' new positions and widths so each value stays
				' under its caption.
				txtDuration.Left = lblEstHours.Left
				txtPlanStart.Left = lblPlanStart.Left
				txtPlanStart.Width = lblPlanStart.Width
				txtPlanComplete.Left = lblPlanComplete.Left
				txtPlanComplete.Width = lblPlanComplete.Width
				txtActHours.Visible = False
				txtActStart.Left = lblActStart.Left
				txtActStart.Width = lblActStart.Width
				txtActComplete.Left = lblActComplete.Left
				txtActComplete.Width = lblActComplete.Width
				txtEstHoursTotal1.Visible = False
				txtActHoursTotal1.Visible = False
			End If
		End If
		If bShowTaskAssignments Then
			lblTask.Text = localize("|36082|Task / Assignments|")
		End If
		setLayout(Me, localize("|36083|Project Schedule Setup|"), 1, "", 1, Nothing, "")
	End Sub

	''' <summary>
	''' Control properties carry over from one row to the next, so every branch sets each column's
	''' visibility itself. Project rows are those with TaskType 1.
	''' </summary>
	Private Sub Detail_Format(sender As Object, e As System.EventArgs) Handles Detail.Format
		Dim Status As Object
		Status = Fields("TaskStatus").Value
		txtTask.Text = FormatTask(m.OverrideNull(Fields("TaskKey").Value, 0))
		' Indents 0.25 per task level and shrinks the width by the same amount plus 0.3, so the
		' right edge stays fixed; level 3 with a task label 4 wide gives Left 0.75 and Width 2.95.
		txtTask.Left = m.OverrideNull(Fields("TaskLevel").Value, 0) * 0.25
		txtTask.Width = lblTask.Width - m.OverrideNull(Fields("TaskLevel").Value, 0) * 0.25 - 0.3

		If bPortraitOrientation Then
			If Fields("TaskType").Value = 1 Then 'project
				txtTask.Font = New Font(txtTask.Font, FontStyle.Bold)
				txtStatus.Visible = False
				txtEstHrs.Visible = False
				txtPlanStart.Visible = True
				txtPlanComplete.Visible = True
				txtActHours.Visible = False
				txtActComplete.Visible = False
				txtActStart.Visible = False
				txtPerc.Visible = False
				txtComments.Visible = False
				txtPredecessor.Visible = False
				txtPlanStart.Text = FormatDayDate(Fields("PlanStart").Value)
				txtPlanComplete.Text = FormatDayDate(Fields("PlanComplete").Value)
				txtActStart.Text = FormatDayDate(Fields("ActStart").Value)
				txtActComplete.Text = FormatDayDate(Fields("ActComplete").Value)
				' Rows with ScheduleTask 0 hide the dates that were just filled.
				If Fields("ScheduleTask").Value = 0 Then
					txtPlanStart.Visible = False
					txtPlanComplete.Visible = False
					txtActComplete.Visible = False
					txtActStart.Visible = False
					txtPerc.Visible = False
				End If
			Else
				txtTask.Font = New Font(txtTask.Font, FontStyle.Regular)
				txtStatus.Visible = True
				txtEstHrs.Visible = False
				txtPlanStart.Visible = True
				txtPlanComplete.Visible = True
				txtActHours.Visible = False
				txtActComplete.Visible = False
				txtActStart.Visible = False
				txtPerc.Visible = False
				txtComments.Visible = True
				txtPredecessor.Visible = False
				' Status 1 is green, 2 is yellow, and any other value is shown as red.
				If Status = 1 Then
					txtStatus.Text = localize("|36084|GREEN|")
				ElseIf Status = 2 Then
					txtStatus.Text = localize("|36085|YELLOW|")
				Else
					txtStatus.Text = localize("|36086|RED|")
				End If
				txtPredecessor.Text = GetPredecessorIDs(Fields("TaskKey").Value)
				txtPlanStart.Text = FormatDayDate(Fields("PlanStart").Value)
				txtPlanComplete.Text = FormatDayDate(Fields("PlanComplete").Value)
				txtActStart.Text = FormatDayDate(Fields("ActStart").Value)
				txtActComplete.Text = FormatDayDate(Fields("ActComplete").Value)

				' Comments indent with the task and end 0.2 inside the print width. For example,
				' level 2 gives Left 0.5 and Width 6.0.
				txtComments.Left = Fields("TaskLevel").Value * 0.25
				txtComments.Width = PrintWidth - 0.2 - Fields("TaskLevel").Value * 0.25

				If Fields("ScheduleTask").Value = 0 Then
					txtPlanStart.Visible = False
					txtPlanComplete.Visible = False
					txtActComplete.Visible = False
					txtActStart.Visible = False
					txtPerc.Visible = False
					txtStatus.Visible = False
				End If
			End If
		Else
			' In landscape the project row shows its hours only when TrackBudget is 1; a null
			' counts as 0.
			If Fields("TaskType").Value = 1 Then
				txtTask.Font = New Font(txtTask.Font, FontStyle.Bold)
				txtStatus.Visible = False
				If m.OverrideNull(Fields("TrackBudget").Value, 0) = 1 Then
					txtEstHrs.Visible = True
				Else
					txtEstHrs.Visible = False
				End If
				txtPlanStart.Visible = True
				txtPlanComplete.Visible = True
				If m.OverrideNull(Fields("TrackBudget").Value, 0) = 1 Then
					txtActHours.Visible = True
				Else
					txtActHours.Visible = False
				End If
				txtActComplete.Visible = True
				txtActStart.Visible = True
				txtPerc.Visible = True
				txtComments.Visible = False
				txtPredecessor.Visible = False
				txtPlanStart.Text = FormatDayDate(Fields("PlanStart").Value)
				txtPlanComplete.Text = FormatDayDate(Fields("PlanComplete").Value)
				txtActStart.Text = FormatDayDate(Fields("ActStart").Value)
				txtActComplete.Text = FormatDayDate(Fields("ActComplete").Value)
				If Fields("ScheduleTask").Value = 0 Then
					txtPlanStart.Visible = False
					txtPlanComplete.Visible = False
					txtActComplete.Visible = False
					txtActStart.Visible = False
					txtPerc.Visible = False
				End If
			Else
				txtTask.Font = New Font(txtTask.Font, FontStyle.Regular)
				txtStatus.Visible = True
				' Follows bHideHours so the row matches the columns ReportStart removed.
				txtEstHrs.Visible = Not bHideHours
				txtPlanStart.Visible = True
				txtPlanComplete.Visible = True
				txtActHours.Visible = Not bHideHours
				txtActComplete.Visible = True
				txtActStart.Visible = True
				txtPerc.Visible = True
				txtComments.Visible = True
				txtPredecessor.Visible = True
				If Status = 1 Then
					txtStatus.Text = localize("|36084|GREEN|")
				ElseIf Status = 2 Then
					txtStatus.Text = localize("|36085|YELLOW|")
				Else
					txtStatus.Text = localize("|36086|RED|")
				End If
				txtPredecessor.Text = GetPredecessorIDs(Fields("TaskKey").Value)
				txtPlanStart.Text = FormatDayDate(Fields("PlanStart").Value)
				txtPlanComplete.Text = FormatDayDate(Fields("PlanComplete").Value)
				txtActStart.Text = FormatDayDate(Fields("ActStart").Value)
				txtActComplete.Text = FormatDayDate(Fields("ActComplete").Value)

				' In landscape the comments end at 9.875 whatever the level; level 2 gives Left
				' 0.5 and Width 9.375.
				txtComments.Left = Fields("TaskLevel").Value * 0.25
				txtComments.Width = 9.875 - Fields("TaskLevel").Value * 0.25

				If Fields("ScheduleTask").Value = 0 Then
					txtPlanStart.Visible = False
					txtPlanComplete.Visible = False
					txtActComplete.Visible = False
					txtActStart.Visible = False
					txtPerc.Visible = False
					txtStatus.Visible = False
				End If
			End If
		End If
		' Stored after every row so that group header 3 can use it when mbOnPageBreak is set.
		msProjectName = Fields("ProjectNumber").Value.ToString.Trim & " - " & Fields("ProjectName").Value.ToString.Trim
	End Sub

	''' <summary>
	''' Returns the task's full name (empty when null) followed by assignee text when there is any.
	''' For example, "Design" becomes "Design" plus a space and "JD (4 hrs)" when that text comes
	''' back.
	''' </summary>
	Private Function FormatTask(ByVal lTaskKey As Long) As String
		'shows assigned names

		Dim sAssignedInitials As String = ""

		If ShowTaskUserHours Then
			' Project rows never get per-assignment text.
			If bShowTaskAssignments And Fields("TaskType").Value <> 1 Then
				sAssignedInitials = GetAssignedInitials(lTaskKey)
			End If
			If Len(sAssignedInitials) > 0 Then
				Return m.OverrideNull(Fields("TaskFullName").Value, "") & " " & sAssignedInitials
			Else
				Return m.OverrideNull(Fields("TaskFullName").Value, "")
			End If
		Else
			'before we show resource names make sure they are assigned to the task 
			'in this section "AssignedNames" shows instead of "display names" in the grid
			If Len(m.OverrideNull(Fields("AssignedNames").Value, "")) > 0 Then
				Return m.OverrideNull(Fields("TaskFullName").Value, "") & " " & m.OverrideNull(Fields("AssignedNames").Value, "")
			Else
				Return m.OverrideNull(Fields("TaskFullName").Value, "")
			End If
		End If

	End Function


	''' <summary>
	''' Shows the value of whichever field txtHeader1 is bound to; a null value reads "Not
	''' Assigned", and an empty DataField leaves the text untouched.
	''' </summary>
	Private Sub GroupHeader1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader1.Format
		If Len(txtHeader1.DataField) > 0 Then
			If IsDBNull(Fields(txtHeader1.DataField).Value) Then
				txtHeader1.Text = localize("|36087|Not Assigned|")
			Else
				txtHeader1.Text = Fields(txtHeader1.DataField).Value
			End If
		End If
	End Sub


	''' <summary>
	''' Same rule as GroupHeader1_Format, for the field bound to txtHeader2.
	''' </summary>
	Private Sub GroupHeader2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader2.Format
		If Len(txtHeader2.DataField) > 0 Then
			If IsDBNull(Fields(txtHeader2.DataField).Value) Then
				txtHeader2.Text = localize("|36087|Not Assigned|")
			Else
				txtHeader2.Text = Fields(txtHeader2.DataField).Value
			End If
		End If
	End Sub

	''' <summary>
	''' Any exception is swallowed, so later steps are skipped and the report keeps running.
	''' </summary>
	Private Sub GroupHeader3_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupHeader3.Format
		Try
			If mbOnPageBreak Then
				txtProjectName.Text = msProjectName
			Else
				txtProjectName.Text = Fields("ProjectNumber").Value.ToString.Trim & " - " & Fields("ProjectName").Value.ToString.Trim
			End If
			Field27.Text = FormatDayDate(Fields("ProjectStartDate").Value)
			Field28.Text = FormatDayDate(Fields("ProjectCompleteDate").Value)
			' Cleared after use so that later headers read their own fields until the next page
			' footer sets it again.
			mbOnPageBreak = False

			' Must run before the detail rows of this project, because GetPredecessorIDs filters
			' the view loaded here.
			GetPredecessors(Fields("ProjectKey").Value)
		Catch
		End Try
	End Sub

	''' <summary>
	''' Joins the task's predecessor order numbers with commas, adding any nonzero lag in
	''' parentheses, then drops the trailing comma. Rows (3, lag 0) and (5, lag 2) give "3,5(2)",
	''' and no rows give "".
	''' </summary>
	Private Function GetPredecessorIDs(ByVal lTaskKey As Long) As String
		Dim sPred As String = ""
		vPred.RowFilter = "TaskKey = " & lTaskKey
		For Each drvPred As DataRowView In vPred

			sPred = sPred & m.OverrideNull(drvPred.Item("PredecessorProjectOrder"), "")

			If drvPred.Item("Lag") <> 0 Then
				sPred = sPred & "(" & drvPred.Item("Lag") & ")"
			End If

			sPred = sPred & ","


		Next
		If Len(sPred) > 0 Then
			Return (Left(sPred, Len(sPred) - 1))
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Builds "initials (hours hrs)" for each assignment, separated by ", ", and cuts the last two
	''' characters to remove the final separator. Zero or blank hours show initials only, and
	''' exactly 1 hour uses "hr" instead of "hrs".
	''' </summary>
	Private Function GetAssignedInitials(ByVal lTaskKey As Long) As String

		Dim sTeammate As String = ""
		vTaskAssignments.RowFilter = "TaskKey = " & lTaskKey
		For Each drvAsgn As DataRowView In vTaskAssignments
			sTeammate = sTeammate & drvAsgn.Item("Initials")
			If m.OverrideBlank(drvAsgn.Item("AssignedHours"), 0, "") > 0 Then
				sTeammate = sTeammate & " (" & m.OverrideBlank(drvAsgn.Item("AssignedHours"), 0.0, "", 2) & " hr" &
				 IIf(m.OverrideBlank(drvAsgn.Item("AssignedHours"), 0.0, "", 2) = 1, ")", "s)")
			End If
			sTeammate = sTeammate & ", "
		Next
		If Len(sTeammate) > 0 Then
			Return (Left(sTeammate, Len(sTeammate) - 2))
		Else
			Return ""
		End If
	End Function

	''' <summary>
	''' Replaces vPred with the stored procedure's predecessor rows for one project key.
	''' </summary>
	Private Sub GetPredecessors(ByVal lProjectKey As Long)
		Dim da As New GALTEVIO.Framework.DAL
		da.AddParameter("@ProjectKey", lProjectKey, 0, 0)
		vPred = da.ExecuteDataView("sptTaskGetProjectPredecessorList")
	End Sub

	''' <summary>
	''' Clears the flag at the top of each page.
	''' </summary>
	Private Sub PageHeader_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageHeader.Format
		mbOnPageBreak = False
	End Sub

	''' <summary>
	''' Sets the flag at the end of each page.
	''' </summary>
	Private Sub PageFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles PageFooter.Format
		mbOnPageBreak = True
	End Sub

	''' <summary>
	''' Formats a present value as weekday abbreviation, day without leading zero, hyphen and month
	''' abbreviation, using the current culture's names; a missing value gives "".
	''' </summary>
	Public Function FormatDayDate(ByVal dte As Object) As String
		If m.ValueExists(dte) Then
			Return Format(dte, "ddd d-MMM")
		Else
			Return ""
		End If
	End Function

End Class
End Namespace
