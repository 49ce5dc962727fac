' Edits the ordered task ID list that the task summary page uses as its columns. The list is
' stored as a pipe-separated string under "TrafficTasks_Layout" in the report session and is
' loaded on every request. GET requests with Action Up, Down or Delete and a TaskID in the query
' string reorder or remove entries, and a Save postback appends the typed ID. Each change saves
' the string back through s2 and rebuilds mdvTaskIDs, which Page_Load binds to the grid last.
Namespace Project
Public Class traffic_projects_tasks_layout
	Inherits GALTEVIO.Framework.Page


#Region " Page Level Variables "

	'standard variables
	Protected mlAttributeKey As Long
	Protected msEntity As String
	Protected mlEntityKey As Long

	'fields
	Protected msAttributeName As String
	Protected mlDisplayOrder As Long
	Protected msEntityName As String

	''' <summary>
	''' The ID named by the query string action or typed into the entry box.
	''' </summary>
	Protected msTaskID As String
	Protected msTaskIDs As String
	''' <summary>
	''' One row per stored task ID, in list order; bound to PageList.
	''' </summary>
	Protected mdvTaskIDs As DataView
	Protected msAction As String
	Protected s2 As GALTEVIO.Framework.DBSession = New GALTEVIO.Framework.DBSession

#End Region

#Region " Web Form Designer Generated Code "

	'This call is required by the Web Form Designer.
	<System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

	End Sub

	'Placeholder declaration required by the Web Form Designer.
	Private designerPlaceholderDeclaration As System.Object

	Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
		'CODEGEN: This method call is required by the Web Form Designer
		'Do not modify it using the code editor.
		InitializeComponent()
	End Sub

#End Region

#Region " Page Event Handlers "

	Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		InitPage()
		SetFocus("TaskID")

		s2.Load("report", s.CompanyKey)
		msTaskIDs = s2.Session("TrafficTasks_Layout")
		GetDataView()

		' Query string actions run only on GET; afterwards msTaskID is cleared so the entry box
		' starts empty.
		If Not IsPostBack Then

			msTaskID = u.OverrideBlank(QS("TaskID"), "")
			msAction = QS("Action")

			Select Case msAction
				Case "Up"
					MoveUp()
				Case "Down"
					MoveDown()
				Case "Delete"
					Delete()
			End Select

			ClearForm()

		Else

			ReadForm()

			Select Case msCommandButton
				Case "Save"
					Insert()
				Case "Cancel"
					' Cancel only empties the entry box; nothing is saved.
					msTaskID = ""
			End Select

		End If

		With ctlFormTabs
			.Theme = CType(mlTheme, Short)
			.CCSection = Framework.Controls.CCSection.Project
			.AddCrumb("Traffic")
			.AddCrumb("Project Status")
			.AddCrumb("Edit Field Layout")
		End With

		With ctlFormButtons
			.AddStandardButtons(True)
			.StatusMsg = msStatus
		End With

		PageList.Theme = mlTheme
		PageList.DataSource = mdvTaskIDs
		PageList.DataBind()

		AddField("Entity", msEntity)
		AddField("EntityKey", CStr(mlEntityKey))
		AddField("AttributeKey", CStr(mlAttributeKey))

	End Sub

	''' <summary>
	''' Splits msTaskIDs on "|" into a one-column table and replaces any earlier view, since Insert
	''' calls this again after changing the list.
	''' </summary>
	Private Sub GetDataView()
		' Load the task key array so they can be added to the project/task temp table below
		Dim iIdx As Integer
		Dim asTaskID() As String

		Dim dtProject As DataTable = New DataTable
		Dim drNew As DataRow

		With dtProject.Columns
			.Add("TaskID", System.Type.GetType("System.String"))
		End With

		If msTaskIDs.Length > 0 Then
			asTaskID = Split(msTaskIDs, "|")
			For iIdx = 0 To asTaskID.GetUpperBound(0)
				drNew = dtProject.NewRow
				drNew.Item("TaskID") = asTaskID(iIdx)
				dtProject.Rows.Add(drNew)
			Next iIdx
		End If

		If Not mdvTaskIDs Is Nothing Then
			mdvTaskIDs.Dispose()
			mdvTaskIDs = Nothing
		End If
		mdvTaskIDs = dtProject.DefaultView

	End Sub

	''' <summary>
	''' Moves msTaskID one place earlier, saves the repacked string and rebuilds the view from the
	''' reordered array. An ID not in the list leaves the order unchanged, but the list is still
	''' saved.
	''' </summary>
	Private Sub MoveUp()

		Dim iIdx As Integer
		Dim asTaskID() As String = New String() {}

		Dim dtProject As DataTable = New DataTable
		Dim drNew As DataRow

		With dtProject.Columns
			.Add("TaskID", System.Type.GetType("System.String"))
		End With

		If msTaskIDs.Length > 0 Then
			asTaskID = Split(msTaskIDs, "|")
			MoveInArray(asTaskID, msTaskID, True)
			For iIdx = 0 To asTaskID.GetUpperBound(0)
				drNew = dtProject.NewRow
				drNew.Item("TaskID") = asTaskID(iIdx)
				dtProject.Rows.Add(drNew)
			Next iIdx
		End If

		If Not mdvTaskIDs Is Nothing Then
			mdvTaskIDs.Dispose()
			mdvTaskIDs = Nothing
		End If
		msTaskIDs = PackArrayToString(asTaskID)
		s2.SetValue("TrafficTasks_Layout", msTaskIDs)
		s2.Save()
		mdvTaskIDs = dtProject.DefaultView

	End Sub

	''' <summary>
	''' Same as MoveUp but one place later.
	''' </summary>
	Private Sub MoveDown()

		Dim iIdx As Integer
		Dim asTaskID() As String = New String() {}

		Dim dtProject As DataTable = New DataTable
		Dim drNew As DataRow

		With dtProject.Columns
			.Add("TaskID", System.Type.GetType("System.String"))
		End With

		If msTaskIDs.Length > 0 Then
			asTaskID = Split(msTaskIDs, "|")
			MoveInArray(asTaskID, msTaskID, False)
			For iIdx = 0 To asTaskID.GetUpperBound(0)
				drNew = dtProject.NewRow
				drNew.Item("TaskID") = asTaskID(iIdx)
				dtProject.Rows.Add(drNew)
			Next iIdx
		End If

		If Not mdvTaskIDs Is Nothing Then
			mdvTaskIDs.Dispose()
			mdvTaskIDs = Nothing
		End If
		msTaskIDs = PackArrayToString(asTaskID)
		s2.SetValue("TrafficTasks_Layout", msTaskIDs)
		s2.Save()
		mdvTaskIDs = dtProject.DefaultView

	End Sub

	''' <summary>
	''' Rebuilds the string without every entry exactly equal to msTaskID, so repeated IDs are all
	''' removed, then saves it and the matching view together.
	''' </summary>
	Private Sub Delete()

		Dim iIdx As Integer
		Dim asTaskID() As String
		Dim sTaskIDs As String = ""

		Dim dtProject As DataTable = New DataTable
		Dim drNew As DataRow

		With dtProject.Columns
			.Add("TaskID", System.Type.GetType("System.String"))
		End With

		If msTaskIDs.Length > 0 Then
			asTaskID = Split(msTaskIDs, "|")
			For iIdx = 0 To asTaskID.GetUpperBound(0)
				If asTaskID(iIdx) <> msTaskID Then 'if it's not the one we're deleting
					If sTaskIDs.Length = 0 Then
						sTaskIDs = asTaskID(iIdx)
					Else
						sTaskIDs = sTaskIDs & "|" & asTaskID(iIdx)
					End If
					drNew = dtProject.NewRow
					drNew.Item("TaskID") = asTaskID(iIdx)
					dtProject.Rows.Add(drNew)
				End If
			Next iIdx
		End If

		If Not mdvTaskIDs Is Nothing Then
			mdvTaskIDs.Dispose()
			mdvTaskIDs = Nothing
		End If
		s2.SetValue("TrafficTasks_Layout", sTaskIDs)
		s2.Save()
		mdvTaskIDs = dtProject.DefaultView

	End Sub

	''' <summary>
	''' Acts on the first match only, swapping it with its neighbour. Moving the first entry up or
	''' the last down changes nothing. Example: {"A","B","C"} with "C" and bUp True becomes
	''' {"A","C","B"}.
	''' </summary>
	Private Sub MoveInArray(ByRef asTaskID() As String, ByVal sTaskID As String, ByVal bUp As Boolean)

		Dim iIdx As Integer
		Dim sTemp As String

		If bUp Then
			For iIdx = 0 To asTaskID.GetUpperBound(0)
				If asTaskID(iIdx) = sTaskID Then
					If iIdx > 0 Then 'it's not the first one
						sTemp = asTaskID(iIdx - 1)
						asTaskID(iIdx - 1) = sTaskID
						asTaskID(iIdx) = sTemp
					End If
					Exit For
				End If
			Next iIdx
		Else
			For iIdx = 0 To asTaskID.GetUpperBound(0)
				If asTaskID(iIdx) = sTaskID Then
					If iIdx < asTaskID.GetUpperBound(0) Then 'it's not the last one
						sTemp = asTaskID(iIdx + 1)
						asTaskID(iIdx + 1) = sTaskID
						asTaskID(iIdx) = sTemp
					End If
					Exit For
				End If
			Next iIdx
		End If

	End Sub

	''' <summary>
	''' Joins with "|", and an empty array gives "". An empty first entry is dropped because the
	''' next entry replaces it without a separator.
	''' </summary>
	Private Function PackArrayToString(ByRef asTaskID() As String) As String

		Dim iIdx As Integer
		Dim sTaskIDs As String = ""

		For iIdx = 0 To asTaskID.GetUpperBound(0)
			If sTaskIDs.Length = 0 Then
				sTaskIDs = asTaskID(iIdx)
			Else
				sTaskIDs = sTaskIDs & "|" & asTaskID(iIdx)
			End If

		Next iIdx

		Return sTaskIDs

	End Function

	Private Sub ClearForm()
		msTaskID = Nothing
	End Sub

	Private Sub ReadForm()
		GetButton("Save")
		mbAddMode = u.OverrideBlank(Request.Form("AddMode"), False)
		msTaskID = u.OverrideBlank(Request.Form("TaskID"), "")
	End Sub

	Private Function ValidateForm() As Boolean
		u.Required(msTaskID, "A Task ID is required")
		If u.ErrorCount > 0 Then
			Return False
		End If
		Return True
	End Function

	''' <summary>
	''' Appends the typed ID to the end unless it is already listed, then saves, rebuilds the view
	''' and clears the box. A repeated ID adds an error instead.
	''' </summary>
	Private Sub Insert()

		If ValidateForm() Then

			'is it already in the list?
			Dim dv As DataView
			' The filter runs on a copy, because filtering the table's own default view would also
			' filter mdvTaskIDs, which the grid binds.
			dv = mdvTaskIDs.Table.Copy.DefaultView
			dv.RowFilter = "TaskID = '" & Replace(msTaskID, "'", "''") & "'"
			If dv.Count = 0 Then
				If msTaskIDs.Length = 0 Then
					msTaskIDs = msTaskID
				Else
					msTaskIDs = msTaskIDs & "|" & msTaskID
				End If
				s2.SetValue("TrafficTasks_Layout", msTaskIDs)
				s2.Save()
				GetDataView()
				ClearForm()
			Else
				u.ErrorAdd("This task ID has already been selected")
			End If

		End If

	End Sub

#End Region


End Class
End Namespace
