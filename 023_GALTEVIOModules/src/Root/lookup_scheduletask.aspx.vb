' Shows a project's task tree in a paged lookup list and lets the user pick one task, with a
' "(Top)" row optionally added at the root. Page_Load reads the opener's settings from the query
' string on the first request and from posted form fields on postbacks. It then calls GetList to
' load and bind the tree, and GetData to build the current task's display name. FindInvalidTasks
' and HideSubtasks fill mhHideSelectKeys, and FormatSelect checks that table for each row to
' decide whether to emit a Select link carrying the key and FormatNameReturn's text. AddField
' writes the settings back so the next postback can rebuild the same state.
Namespace Root
Public Class lookup_scheduletask
	Inherits GALTEVIO.Framework.Lookup

	Protected msFormName As String = "Form1"
	Protected msReturnControl As String
	Protected msReturnDisplayControl As String
	Protected msHideTopLabel As String
	Protected msShowBudgetTasks As String

	Protected mbPostOpener As Boolean = False
	Protected msPostActionField As String = ""
	Protected msPostActionValue As String = ""

	Private msSort As String = ""

	Protected msTaskLookupMode As String
	Protected miTaskType As Short
	Protected mlProjectKey As Long
	Protected msProjectNumber As String
	Protected mlTaskKey As Long
	Protected msTaskFullName As String = ""

	Protected mdv As DataView

	''' <summary>
	''' Task keys, held as strings, whose rows get no Select link. FindInvalidTasks creates it anew
	''' on each request whose tree has rows.
	''' </summary>
	Protected mhHideSelectKeys As Hashtable

	''' <summary>
	''' Codes compared against the TaskType column. Summary tasks are shown bold, are the ones
	''' HideSubtasks descends into, and are the type given to the "(Top)" row.
	''' </summary>
	Const kSUMMARY_TASK As Integer = 1
	Const kTRACKING_TASK As Integer = 2

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub
	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: The Web Form Designer requires this method call
		InitializeComponent()
	End Sub

#End Region

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		'Put user code to initialize the page here

		InitPage()

		InitLookup()  'All Lookups must include this call
		msStyle = "styles.aspx?CK=" & s.CompanyKey

		msSort = u.OverrideBlank(Request.Form("_sort"))

		If Not IsPostBack Then
			'Load up user entered values from URL query string
			msFormName = u.OverrideBlank(Request.QueryString("Form"), "Form1")
			msReturnControl = u.OverrideBlank(Request.QueryString("RC"))
			msReturnDisplayControl = u.OverrideBlank(Request.QueryString("RCD"))
			' Lowercased so the case-sensitive "1"/"t"/"true"/"y"/"yes" checks in GetList and
			' FindInvalidTasks match any casing. The lowered value is saved by AddField and read
			' back unchanged on postback.
			msHideTopLabel = u.OverrideBlank(Request.QueryString("HTL"), "").ToLower
			msShowBudgetTasks = u.OverrideBlank(Request.QueryString("SBT"), "").ToLower
			' ProjectOrder keeps the tree in project order and puts the added "(Top)" row, whose
			' ProjectOrder is -1, ahead of any row ordered 0 or above.
			msSort = "ProjectOrder"

			msPostActionField = u.OverrideBlank(Request.QueryString("PAF"), "PostAction")
			msPostActionValue = u.OverrideBlank(Request.QueryString("PA"))

			msTaskLookupMode = u.OverrideBlank(Request.QueryString("Mode")).ToLower
			miTaskType = u.OverrideBlank(Request.QueryString("TaskType"), 0, "")
			mlProjectKey = u.OverrideBlank(Request.QueryString("ProjectKey"), 0, "")
			mlTaskKey = u.OverrideBlank(Request.QueryString("TaskKey"), 0, "")
			msProjectNumber = u.OverrideBlank(Request.QueryString("ProjectNumber"))
			' With no key given, the project number is resolved for the logged-in company and user
			' among active projects. If that still yields 0, an error is recorded but the list is
			' loaded with key 0 anyway.
			If mlProjectKey = 0 Then
				mlProjectKey = f.ValidProject(s.Session("LoggedCompanyKey", 0), msProjectNumber, s.Session("LoggedUserKey", 0), Framework.ProjectActiveStatus.Active, 0, 0, 0)
				If mlProjectKey = 0 Then u.ErrorAdd("The project number was not found")
			End If

			' PostOpener is derived from whether a PA value was given, not passed on its own.
			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If

			GetList()
		Else
			msSort = u.OverrideBlank(Request.Form("_sort"))
			msFormName = u.OverrideBlank(Request.Form("FormName"))
			msReturnControl = u.OverrideBlank(Request.Form("ReturnControl"))
			msReturnDisplayControl = u.OverrideBlank(Request.Form("ReturnDisplayControl"))
			msHideTopLabel = u.OverrideBlank(Request.Form("HideTopLabel"), "")
			msShowBudgetTasks = u.OverrideBlank(Request.Form("ShowBudgetTasks"), "")
			mbPostOpener = u.OverrideBlank(Request.Form("PostOpener"), "False")
			msPostActionField = u.OverrideBlank(Request.Form("PostActionField"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
			msTaskLookupMode = u.OverrideBlank(Request.Form("TaskLookupMode"))
			msPostActionValue = u.OverrideBlank(Request.Form("PostActionValue"))
			miTaskType = u.OverrideBlank(Request.Form("TaskType"), 0, "")
			mlProjectKey = u.OverrideBlank(Request.Form("ProjectKey"), 0, "")
			mlTaskKey = u.OverrideBlank(Request.Form("TaskKey"), 0, "")
			msTaskFullName = u.OverrideBlank(Request.QueryString("TaskFullName"), "")

			' Recomputed from the posted action value, so this replaces the PostOpener field read
			' above.
			If Len(msPostActionValue) > 0 Then
				mbPostOpener = True
			Else
				mbPostOpener = False
			End If

			GetList()
		End If

		' Runs after GetList on both paths and looks up the task given by mlTaskKey to name it.
		GetData()

		'Save opener values
		AddField("FormName", msFormName)
		AddField("ReturnControl", msReturnControl)
		AddField("ReturnDisplayControl", msReturnDisplayControl)
		AddField("HideTopLabel", msHideTopLabel)
		AddField("ShowBudgetTasks", msShowBudgetTasks)
		AddField("PostOpener", mbPostOpener.ToString)
		AddField("PostActionField", msPostActionField)
		AddField("PostActionValue", msPostActionValue)

		AddField("TaskLookupMode", msTaskLookupMode)

		AddField("_sort", msSort)
		AddField("ProjectKey", mlProjectKey)
		AddField("TaskKey", mlTaskKey)
		AddField("TaskType", miTaskType)

	End Sub

	Private Sub GetData()
		Dim dr As DataRow

		d.RemoveParameters(False)
		d.AddParameter("@TaskKey", mlTaskKey, 0, 0)
		dr = d.ExecuteDataRow("sptTaskGet")

		' Builds "ID - Name" when the task has a TaskID and just the name otherwise. For example,
		' TaskID "2.1" and TaskName "Design" give "2.1 - Design". When no row comes back,
		' msTaskFullName keeps its earlier value.
		If d.Populated Then
			If Len(u.OverrideNull(dr("TaskID"), "")) > 0 Then
				msTaskFullName = u.OverrideNull(dr("TaskID"), "") & " - " & u.OverrideNull(dr("TaskName"), "")
			Else
				msTaskFullName = u.OverrideNull(dr("TaskName"), "")
			End If
		End If
	End Sub

	Private Sub GetList()

		d.RemoveParameters(False)
		d.AddParameter("@ProjectKey", mlProjectKey, 0, 0)
		mdv = d.ExecuteDataView("sptTaskGetTree")
		' Clears any filter, then sorts by the posted column, or by ProjectOrder on the first
		' request.
		mdv.RowFilter = ""
		mdv.Sort = msSort

		If mdv.Count > 0 Then

			'Add "Top" task
			If msHideTopLabel <> "1" And msHideTopLabel <> "t" And msHideTopLabel <> "true" And msHideTopLabel <> "y" And msHideTopLabel <> "yes" Then
				Dim newRow As DataRowView

				newRow = mdv.AddNew
				newRow.BeginEdit()
				newRow("TaskID") = ""
				newRow("TaskName") = "(Top)"
				newRow("TaskKey") = 0
				newRow("SummaryTaskKey") = 0
				newRow("TaskLevel") = 0
				newRow("TaskType") = kSUMMARY_TASK
				newRow("ProjectOrder") = -1
				newRow.EndEdit()
			End If

			' Runs after the Top row is added, so that row is checked by the same rules.
			FindInvalidTasks()

		End If

		PageList.s = s
		PageList.Theme = mlTheme
		' Paging and binding happen even for an empty tree, leaving the record count at 0.
		SetPaging(PageList, mdv)
		DataBind()

		mlRecordCount = PageList.RecordCount

	End Sub

	Private Sub FindInvalidTasks()
		mhHideSelectKeys = New Hashtable

		' Unless budget tasks are requested, every row whose ScheduleTask is not 1 (null counts as
		' 0) loses its Select link.
		If msShowBudgetTasks <> "1" And msShowBudgetTasks <> "t" _
		 And msShowBudgetTasks <> "true" And msShowBudgetTasks <> "y" _
		 And msShowBudgetTasks <> "yes" Then

			For Each mdr As DataRowView In mdv
				If u.OverrideNull(mdr.Item("ScheduleTask"), 0) = 1 Then
					Continue For
				End If

				Dim lsTaskKey As String = Convert.ToString(mdr.Item("TaskKey"))
				If Not mhHideSelectKeys.ContainsKey(lsTaskKey) Then mhHideSelectKeys.Add(lsTaskKey, "")
			Next
		End If

		' A TaskType from the opener leaves only that type selectable. For example, TaskType 2
		' removes the link from every summary row, including "(Top)".
		If miTaskType > 0 Then

			For Each mdr As DataRowView In mdv
				If u.OverrideNull(mdr.Item("TaskType"), 0) = miTaskType Then
					Continue For
				End If

				Dim lsTaskKey As String = Convert.ToString(mdr.Item("TaskKey"))
				If Not mhHideSelectKeys.ContainsKey(lsTaskKey) Then mhHideSelectKeys.Add(lsTaskKey, "")
			Next
		End If

		' The current task is never selectable. When TaskKey is 0 this adds key "0", which also
		' removes the link from the "(Top)" row.
		If Not mhHideSelectKeys.ContainsKey(mlTaskKey.ToString) Then mhHideSelectKeys.Add(mlTaskKey.ToString, "")

		If mlTaskKey > 0 Then
			HideSubtasks(mlTaskKey.ToString)
		End If

	End Sub

	Protected Sub HideSubtasks(ByVal SummaryTaskKey As String)
		' This function hides all subtasks of the task key given as the parameter.
		' If any tasks are found that are summary tasks, call this function recursively.
		Dim srcDV As DataView = mdv.Table.Copy.DefaultView
		srcDV.RowFilter = "SummaryTaskKey = " & SummaryTaskKey
		Dim newLsTaskKey As String

		For Each mdr As DataRowView In srcDV
			newLsTaskKey = Convert.ToString(mdr.Item("TaskKey"))

			If Not mhHideSelectKeys.ContainsKey(newLsTaskKey) Then
				mhHideSelectKeys.Add(newLsTaskKey, "")
			End If

			' Recursing through summary children covers the whole subtree. If task 10 has summary
			' child 11, which has child 12, both 11 and 12 are added; keys already present are
			' skipped.
			If mdr.Item("TaskType") = kSUMMARY_TASK Then
				HideSubtasks(newLsTaskKey)
			End If
		Next

	End Sub

	Protected Function FormatSelect(ByVal row As DataRowView) As String

		Dim lsTaskKey As String = Convert.ToString(row.Item("TaskKey"))
		If mhHideSelectKeys.ContainsKey(lsTaskKey) Then
			FormatSelect = "&nbsp;"
			Exit Function
		End If

		' The display text comes JS-escaped from FormatNameReturn so it can sit inside the
		' single-quoted script argument.
		FormatSelect = "<" & "a class='listbody' href=""javascript:Select('" & row("TaskKey") & "','" & FormatNameReturn(row) & "');"">Select</a>"

	End Function

	Protected Function FormatName(ByVal row As DataRowView) As String

		' Indents 20 pixels per level with a 1-pixel-high spacer, so TaskLevel 3 gives width 60.
		' The markup ends by closing the table cell.
		Dim lsHTML As String = "<nobr><img height=1 src=""images/blank.gif"" width=" & 20 * u.OverrideNull(row("TaskLevel"), 0) & ">"
		If u.OverrideNull(row("TaskType"), 0) = kSUMMARY_TASK Then
			lsHTML = lsHTML & "<b>"
		End If
		lsHTML = lsHTML & Server.HtmlEncode(Convert.ToString(u.OverrideNull(row("TaskName"))))
		If u.OverrideNull(row("TaskType"), 0) = kSUMMARY_TASK Then
			lsHTML = lsHTML & "</b>"
		End If
		lsHTML = lsHTML & "</nobr></td>"

		FormatName = lsHTML

	End Function

	Protected Function FormatNameReturn(ByVal row As DataRowView) As String

		' Same "ID - Name" rule as GetData, but escaped with JSSafe for use inside the javascript
		' link.
		If Len(u.OverrideNull(row("TaskID"), "")) > 0 Then
			Return u.JSSafe(u.OverrideNull(row("TaskID"), "") & " - " & u.OverrideNull(row("TaskName"), ""), False)
		Else
			Return u.JSSafe(u.OverrideNull(row("TaskName"), ""), False)
		End If

	End Function

End Class
End Namespace
