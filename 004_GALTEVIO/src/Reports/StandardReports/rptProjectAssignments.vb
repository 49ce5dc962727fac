' Builds an ActiveReports section report that prints one row per record under nested groups that
' break on ClientKey, ProjectKey, SummaryTaskKey and TaskKey, with column titles in the page
' header. The constructor creates the sections, then loads localized heading text. ReportStart
' sets the title and may hide the description footer for the whole run. Detail_Format runs for
' each row in data order: it uses mlTaskKey, carried over from the previous row, to blank repeated
' task names, and it writes the percentage text itself. Records must arrive sorted by these keys,
' since both the group breaks and the repeat check compare consecutive rows.
Imports WJFramework
Imports System.Data.SqlClient
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel


Namespace Reports.StandardReports
''' <summary>
''' Task list grouped by client, project and summary task, with description and comment footers
''' under each task.
''' </summary>
Public Class rptProjectAssignments
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	''' <summary>
	''' Read in ReportStart and every Detail_Format, so set it before the report runs.
	''' </summary>
	Public mbHideDescription As Boolean
	''' <summary>
	''' TaskKey of the previous detail row; starts at 0.
	''' </summary>
	Private mlTaskKey As Long

	''' <summary>
	''' The controls are created first, so the names used in the language list already exist when
	''' loadLanguage runs.
	''' </summary>
	Public Sub New()
		InitializeComponent()
		' Keys match control names in this report; entries with a stringKey carry the heading text
		' per language.
		loadLanguage("{'txtTaskIDName':{},'txtPercComp':{},'S_36029':{'text':'Project Tasks','DE':'Projektaufgaben','stringKey':36029,'ES':'Tareas del proyecto','FR':'Tâches de projet'},'Title3':{},'Field28':{'FR':'Affecté à','stringKey':34509,'text':'Assigned To','ES':'Asignado a','DE':'Zugeordnet zu'},'Title5':{},'TaskPlanComplete1':{},'TextBox10':{'FR':'Tâche','stringKey':34510,'text':'Task','ES':'Tarea','DE':'Aufgabe'},'SummaryTaskIDName1':{},'TaskPlanStart1':{},'Title2':{},'TextBox':{},'Field29':{'FR':'Commencer','stringKey':34511,'text':'Start','ES':'Empezar','DE':'Starten'},'txtProjectNumber':{},'txtAssignedTo':{},'Field35':{'FR':'Alloué','stringKey':34512,'text':'Allocated','ES':'Asignado','DE':'Zugeordnet'},'TextBox2':{},'TextBox1':{},'Field30':{'FR':'Complet','stringKey':34513,'text':'Complete','ES':'íntegro','DE':'vollständig'},'Field33':{'FR':'%','stringKey':34514,'text':'%','ES':'%','DE':'%'}}")
	End Sub

	''' <summary>
	''' ReportStart fires once, before any section is formatted, so whatever it decides here holds
	''' for every page.
	''' </summary>
	Private Sub rptProjectAssignments_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
		' The title uses the same string key, 36029, as the S_36029 entry.
		setLayout(Me, localize("|36029|Project Tasks|"), 1, "", 1, Nothing, "")
		' Hidden once for the whole run; Detail_Format then leaves this footer alone.
		If mbHideDescription Then
			Me.GroupFooter4.Visible = False
		End If
	End Sub

	''' <summary>
	''' Example: TaskKey values 12, 12, 15 show the name, hide it, then show it again, leaving
	''' mlTaskKey at 15.
	''' </summary>
	Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
		' Repeated rows of one task show the name only once. A null key reads as 0, which equals
		' the starting value, so such a first row also shows no name.
		If OverrideNull(Fields("TaskKey").Value, 0L) = mlTaskKey Then
			Me.txtTaskIDName.Visible = False
		Else
			Me.txtTaskIDName.Visible = True
			' The key changes only when the task changes, so it holds the key of the task whose
			' name last printed.
			mlTaskKey = OverrideNull(Fields("TaskKey").Value, 0L)
		End If

		' This box has no DataField, so this is its only source: 75 prints as "75%".
		Me.txtPercComp.Value = OverrideNull(Fields("PercComp").Value) & "%"

		' The description footer follows the task's last detail row, so that row's Description
		' decides whether it prints.
		If Not mbHideDescription Then
			' This runs for every row, but only the last row's result is in effect when
			' GroupFooter4 formats. For example, descriptions "x" then "" on one task leave the
			' footer hidden.
			If OverrideNull(Fields("Description").Value).Length > 0 Then
				Me.GroupFooter4.Visible = True
			Else
				Me.GroupFooter4.Visible = False
			End If
		End If
	End Sub

#Region " ActiveReports Designer generated code "

	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
	Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	Private WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	''' <summary>
	''' GroupHeader4 and GroupHeader5 both break on TaskKey and have zero height, so their footers,
	''' GroupFooter4 and GroupFooter5, print once after each task's rows.
	''' </summary>
	Private WithEvents GroupHeader4 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	Private WithEvents GroupHeader5 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
	''' <summary>
	''' Prints the Comments field after each task and can shrink when there is little text.
	''' </summary>
	Private WithEvents GroupFooter5 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	''' <summary>
	''' Holds the Description box. Its Visible flag is set by ReportStart and Detail_Format, not by
	''' the designer.
	''' </summary>
	Private WithEvents GroupFooter4 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	Private WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
	''' <summary>
	''' Column titles repeated on each page. Each one has a matching stringKey entry in the
	''' constructor's language list.
	''' </summary>
	Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field29 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field30 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field33 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field35 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' Bound to CompanyName and shown in white on the black client header.
	''' </summary>
	Private txtProjectNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TaskPlanStart1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TaskPlanComplete1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' Bound to TaskIDName. Detail_Format switches its Visible flag for each row.
	''' </summary>
	Private txtTaskIDName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtAssignedTo As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Title2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Title3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private txtPercComp As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Title5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' Bound to Description and placed in GroupFooter4.
	''' </summary>
	Private SummaryTaskIDName1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Sub InitializeComponent()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectAssignments))
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.txtTaskIDName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtAssignedTo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Title2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Title3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPercComp = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Title5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtProjectNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TaskPlanStart1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.TaskPlanComplete1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.GroupHeader4 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.GroupFooter4 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.SummaryTaskIDName1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupHeader5 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.GroupFooter5 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.TextBox = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		CType(Me.txtTaskIDName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Title2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Title3, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPercComp, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Title5, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field29, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field30, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field33, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field35, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TaskPlanStart1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TaskPlanComplete1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.SummaryTaskIDName1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.TextBox, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		' 
		' Detail 
		' 
		Me.Detail.CanShrink = True
		Me.Detail.ColumnSpacing = 0F
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskIDName, Me.txtAssignedTo, Me.Title2, Me.Title3, Me.txtPercComp, Me.Title5})
		Me.Detail.Height = 0.1666667F
		Me.Detail.Name = "Detail"
		' 
		' txtTaskIDName 
		' 
		Me.txtTaskIDName.Border.BottomColor = System.Drawing.Color.Black
		Me.txtTaskIDName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtTaskIDName.Border.LeftColor = System.Drawing.Color.Black
		Me.txtTaskIDName.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtTaskIDName.Border.RightColor = System.Drawing.Color.Black
		Me.txtTaskIDName.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtTaskIDName.Border.TopColor = System.Drawing.Color.Black
		Me.txtTaskIDName.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtTaskIDName.DataField = "TaskIDName"
		Me.txtTaskIDName.Height = 0.1458333F
		Me.txtTaskIDName.Left = 0.3125F
		Me.txtTaskIDName.Name = "txtTaskIDName"
		Me.txtTaskIDName.OutputFormat = resources.GetString("txtTaskIDName.OutputFormat")
		Me.txtTaskIDName.Style = "ddo-char-set: 1; text-align: left; font-size: 7pt; vertical-align: bottom; "
		Me.txtTaskIDName.Tag = "detail"
		Me.txtTaskIDName.Text = Nothing
		Me.txtTaskIDName.Top = 0F
		Me.txtTaskIDName.Width = 3.3125F
		' 
		' txtAssignedTo 
		' 
		Me.txtAssignedTo.Border.BottomColor = System.Drawing.Color.Black
		Me.txtAssignedTo.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtAssignedTo.Border.LeftColor = System.Drawing.Color.Black
		Me.txtAssignedTo.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtAssignedTo.Border.RightColor = System.Drawing.Color.Black
		Me.txtAssignedTo.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtAssignedTo.Border.TopColor = System.Drawing.Color.Black
		Me.txtAssignedTo.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtAssignedTo.DataField = "Initials"
		Me.txtAssignedTo.Height = 0.1458333F
		Me.txtAssignedTo.Left = 3.625F
		Me.txtAssignedTo.Name = "txtAssignedTo"
		Me.txtAssignedTo.OutputFormat = resources.GetString("txtAssignedTo.OutputFormat")
		Me.txtAssignedTo.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align: bottom; "
		Me.txtAssignedTo.Tag = "detail"
		Me.txtAssignedTo.Text = Nothing
		Me.txtAssignedTo.Top = 0F
		Me.txtAssignedTo.Width = 1.104167F
		' 
		' Title2 
		' 
		Me.Title2.Border.BottomColor = System.Drawing.Color.Black
		Me.Title2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title2.Border.LeftColor = System.Drawing.Color.Black
		Me.Title2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title2.Border.RightColor = System.Drawing.Color.Black
		Me.Title2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title2.Border.TopColor = System.Drawing.Color.Black
		Me.Title2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title2.DataField = "TaskStart"
		Me.Title2.Height = 0.1458333F
		Me.Title2.Left = 4.719F
		Me.Title2.Name = "Title2"
		Me.Title2.OutputFormat = resources.GetString("Title2.OutputFormat")
		Me.Title2.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align: bottom; "
		Me.Title2.Tag = "detail"
		Me.Title2.Text = Nothing
		Me.Title2.Top = 0F
		Me.Title2.Width = 0.771F
		' 
		' Title3 
		' 
		Me.Title3.Border.BottomColor = System.Drawing.Color.Black
		Me.Title3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title3.Border.LeftColor = System.Drawing.Color.Black
		Me.Title3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title3.Border.RightColor = System.Drawing.Color.Black
		Me.Title3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title3.Border.TopColor = System.Drawing.Color.Black
		Me.Title3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title3.DataField = "TaskComplete"
		Me.Title3.Height = 0.1458333F
		Me.Title3.Left = 5.5F
		Me.Title3.Name = "Title3"
		Me.Title3.OutputFormat = resources.GetString("Title3.OutputFormat")
		Me.Title3.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align: bottom; "
		Me.Title3.Tag = "detail"
		Me.Title3.Text = Nothing
		Me.Title3.Top = 0F
		Me.Title3.Width = 0.823F
		' 
		' txtPercComp 
		' 
		Me.txtPercComp.Border.BottomColor = System.Drawing.Color.Black
		Me.txtPercComp.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtPercComp.Border.LeftColor = System.Drawing.Color.Black
		Me.txtPercComp.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtPercComp.Border.RightColor = System.Drawing.Color.Black
		Me.txtPercComp.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtPercComp.Border.TopColor = System.Drawing.Color.Black
		Me.txtPercComp.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtPercComp.Height = 0.146F
		Me.txtPercComp.Left = 6.333333F
		Me.txtPercComp.Name = "txtPercComp"
		Me.txtPercComp.OutputFormat = resources.GetString("txtPercComp.OutputFormat")
		Me.txtPercComp.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; vertical-align: bottom; "
		Me.txtPercComp.Tag = "detail"
		Me.txtPercComp.Text = Nothing
		Me.txtPercComp.Top = 0F
		Me.txtPercComp.Width = 0.354F
		' 
		' Title5 
		' 
		Me.Title5.Border.BottomColor = System.Drawing.Color.Black
		Me.Title5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title5.Border.LeftColor = System.Drawing.Color.Black
		Me.Title5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title5.Border.RightColor = System.Drawing.Color.Black
		Me.Title5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title5.Border.TopColor = System.Drawing.Color.Black
		Me.Title5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.Title5.DataField = "Hours"
		Me.Title5.Height = 0.146F
		Me.Title5.Left = 6.688001F
		Me.Title5.Name = "Title5"
		Me.Title5.OutputFormat = resources.GetString("Title5.OutputFormat")
		Me.Title5.Style = "ddo-char-set: 1; text-align: right; font-size: 7pt; vertical-align: bottom; "
		Me.Title5.Tag = "detail"
		Me.Title5.Text = Nothing
		Me.Title5.Top = 0F
		Me.Title5.Width = 0.813F
		' 
		' PageHeader 
		' 
		Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field28, Me.Field29, Me.Field30, Me.Field33, Me.Field35, Me.TextBox10})
		Me.PageHeader.Height = 0.2083333F
		Me.PageHeader.Name = "PageHeader"
		' 
		' Field28 
		' 
		Me.Field28.Border.BottomColor = System.Drawing.Color.Black
		Me.Field28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field28.Border.LeftColor = System.Drawing.Color.Black
		Me.Field28.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field28.Border.RightColor = System.Drawing.Color.Black
		Me.Field28.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field28.Border.TopColor = System.Drawing.Color.Black
		Me.Field28.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field28.Height = 0.15625F
		Me.Field28.Left = 3.625F
		Me.Field28.Name = "Field28"
		Me.Field28.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
	"ze: 7pt; font-family: Arial; vertical-align: middle; "
		Me.Field28.Tag = "heading"
		Me.Field28.Text = "Assigned To"
		Me.Field28.Top = 0F
		Me.Field28.Width = 1.083333F
		' 
		' Field29 
		' 
		Me.Field29.Border.BottomColor = System.Drawing.Color.Black
		Me.Field29.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field29.Border.LeftColor = System.Drawing.Color.Black
		Me.Field29.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field29.Border.RightColor = System.Drawing.Color.Black
		Me.Field29.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field29.Border.TopColor = System.Drawing.Color.Black
		Me.Field29.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field29.Height = 0.15625F
		Me.Field29.Left = 4.75F
		Me.Field29.Name = "Field29"
		Me.Field29.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
	"ze: 7pt; font-family: Arial; vertical-align: middle; "
		Me.Field29.Tag = "heading"
		Me.Field29.Text = "Start"
		Me.Field29.Top = 0F
		Me.Field29.Width = 0.7708333F
		' 
		' Field30 
		' 
		Me.Field30.Border.BottomColor = System.Drawing.Color.Black
		Me.Field30.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field30.Border.LeftColor = System.Drawing.Color.Black
		Me.Field30.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field30.Border.RightColor = System.Drawing.Color.Black
		Me.Field30.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field30.Border.TopColor = System.Drawing.Color.Black
		Me.Field30.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field30.Height = 0.15625F
		Me.Field30.Left = 5.5F
		Me.Field30.Name = "Field30"
		Me.Field30.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
	"ze: 7pt; font-family: Arial; vertical-align: middle; "
		Me.Field30.Tag = "heading"
		Me.Field30.Text = "Complete"
		Me.Field30.Top = 0F
		Me.Field30.Width = 0.8229167F
		' 
		' Field33 
		' 
		Me.Field33.Border.BottomColor = System.Drawing.Color.Black
		Me.Field33.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field33.Border.LeftColor = System.Drawing.Color.Black
		Me.Field33.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field33.Border.RightColor = System.Drawing.Color.Black
		Me.Field33.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field33.Border.TopColor = System.Drawing.Color.Black
		Me.Field33.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field33.Height = 0.15625F
		Me.Field33.Left = 6.3125F
		Me.Field33.Name = "Field33"
		Me.Field33.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
	"ze: 7pt; font-family: Arial; vertical-align: middle; "
		Me.Field33.Tag = "heading"
		Me.Field33.Text = "%"
		Me.Field33.Top = 0F
		Me.Field33.Width = 0.3541665F
		' 
		' Field35 
		' 
		Me.Field35.Border.BottomColor = System.Drawing.Color.Black
		Me.Field35.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field35.Border.LeftColor = System.Drawing.Color.Black
		Me.Field35.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field35.Border.RightColor = System.Drawing.Color.Black
		Me.Field35.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field35.Border.TopColor = System.Drawing.Color.Black
		Me.Field35.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field35.Height = 0.15625F
		Me.Field35.Left = 6.6875F
		Me.Field35.Name = "Field35"
		Me.Field35.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
	"ze: 7pt; font-family: Arial; vertical-align: middle; "
		Me.Field35.Tag = "heading"
		Me.Field35.Text = "Allocated"
		Me.Field35.Top = 0F
		Me.Field35.Width = 0.8125F
		' 
		' TextBox10 
		' 
		Me.TextBox10.Border.BottomColor = System.Drawing.Color.Black
		Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox10.Border.LeftColor = System.Drawing.Color.Black
		Me.TextBox10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox10.Border.RightColor = System.Drawing.Color.Black
		Me.TextBox10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox10.Border.TopColor = System.Drawing.Color.Black
		Me.TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.TextBox10.Height = 0.15625F
		Me.TextBox10.Left = 0F
		Me.TextBox10.Name = "TextBox10"
		Me.TextBox10.Style = "ddo-char-set: 1; text-align: center; background-color: rgb(255,255,255); font-si" &
	"ze: 7pt; font-family: Arial; vertical-align: middle; "
		Me.TextBox10.Tag = "heading"
		Me.TextBox10.Text = "Task"
		Me.TextBox10.Top = 0F
		Me.TextBox10.Width = 3.625F
		' 
		' PageFooter 
		' 
		Me.PageFooter.Height = 0F
		Me.PageFooter.Name = "PageFooter"
		' 
		' GroupHeader1 
		' 
		Me.GroupHeader1.BackColor = System.Drawing.Color.FromArgb(0, 0, 0)
		Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectNumber})
		Me.GroupHeader1.DataField = "ClientKey"
		Me.GroupHeader1.Height = 0.1666667F
		Me.GroupHeader1.Name = "GroupHeader1"
		' 
		' txtProjectNumber 
		' 
		Me.txtProjectNumber.Border.BottomColor = System.Drawing.Color.Black
		Me.txtProjectNumber.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtProjectNumber.Border.LeftColor = System.Drawing.Color.Black
		Me.txtProjectNumber.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtProjectNumber.Border.RightColor = System.Drawing.Color.Black
		Me.txtProjectNumber.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtProjectNumber.Border.TopColor = System.Drawing.Color.Black
		Me.txtProjectNumber.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.txtProjectNumber.DataField = "CompanyName"
		Me.txtProjectNumber.Height = 0.15625F
		Me.txtProjectNumber.Left = 0F
		Me.txtProjectNumber.Name = "txtProjectNumber"
		Me.txtProjectNumber.OutputFormat = resources.GetString("txtProjectNumber.OutputFormat")
		Me.txtProjectNumber.Style = "color: White; ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7" &
	"pt; "
		Me.txtProjectNumber.Text = Nothing
		Me.txtProjectNumber.Top = 0F
		Me.txtProjectNumber.Width = 3.104167F
		' 
		' GroupFooter1 
		' 
		Me.GroupFooter1.Height = 0F
		Me.GroupFooter1.Name = "GroupFooter1"
		Me.GroupFooter1.Visible = False
		' 
		' GroupHeader2 
		' 
		Me.GroupHeader2.BackColor = System.Drawing.Color.FromArgb(220, 220, 220)
		Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1, Me.TaskPlanStart1, Me.TaskPlanComplete1})
		Me.GroupHeader2.DataField = "ProjectKey"
		Me.GroupHeader2.Height = 0.1666667F
		Me.GroupHeader2.Name = "GroupHeader2"
		' 
		' TextBox1 
		' 
		Me.TextBox1.Border.BottomColor = System.Drawing.Color.Black
		Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox1.Border.LeftColor = System.Drawing.Color.Black
		Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox1.Border.RightColor = System.Drawing.Color.Black
		Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox1.Border.TopColor = System.Drawing.Color.Black
		Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox1.DataField = "ProjectNameNumber"
		Me.TextBox1.Height = 0.15625F
		Me.TextBox1.Left = 0.1041667F
		Me.TextBox1.Name = "TextBox1"
		Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
		Me.TextBox1.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; "
		Me.TextBox1.Text = Nothing
		Me.TextBox1.Top = 0F
		Me.TextBox1.Width = 3.104167F
		' 
		' TaskPlanStart1 
		' 
		Me.TaskPlanStart1.Border.BottomColor = System.Drawing.Color.Black
		Me.TaskPlanStart1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TaskPlanStart1.Border.LeftColor = System.Drawing.Color.Black
		Me.TaskPlanStart1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TaskPlanStart1.Border.RightColor = System.Drawing.Color.Black
		Me.TaskPlanStart1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TaskPlanStart1.Border.TopColor = System.Drawing.Color.Black
		Me.TaskPlanStart1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TaskPlanStart1.DataField = "ProjectStart"
		Me.TaskPlanStart1.Height = 0.15625F
		Me.TaskPlanStart1.Left = 3.708333F
		Me.TaskPlanStart1.Name = "TaskPlanStart1"
		Me.TaskPlanStart1.OutputFormat = resources.GetString("TaskPlanStart1.OutputFormat")
		Me.TaskPlanStart1.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
		Me.TaskPlanStart1.Text = Nothing
		Me.TaskPlanStart1.Top = 0F
		Me.TaskPlanStart1.Width = 0.5625F
		' 
		' TaskPlanComplete1 
		' 
		Me.TaskPlanComplete1.Border.BottomColor = System.Drawing.Color.Black
		Me.TaskPlanComplete1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TaskPlanComplete1.Border.LeftColor = System.Drawing.Color.Black
		Me.TaskPlanComplete1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TaskPlanComplete1.Border.RightColor = System.Drawing.Color.Black
		Me.TaskPlanComplete1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TaskPlanComplete1.Border.TopColor = System.Drawing.Color.Black
		Me.TaskPlanComplete1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TaskPlanComplete1.DataField = "ProjectComplete"
		Me.TaskPlanComplete1.Height = 0.15625F
		Me.TaskPlanComplete1.Left = 4.302083F
		Me.TaskPlanComplete1.Name = "TaskPlanComplete1"
		Me.TaskPlanComplete1.OutputFormat = resources.GetString("TaskPlanComplete1.OutputFormat")
		Me.TaskPlanComplete1.Style = "ddo-char-set: 1; text-align: center; font-size: 7pt; "
		Me.TaskPlanComplete1.Text = Nothing
		Me.TaskPlanComplete1.Top = 0F
		Me.TaskPlanComplete1.Width = 0.625F
		' 
		' GroupFooter2 
		' 
		Me.GroupFooter2.Height = 0F
		Me.GroupFooter2.Name = "GroupFooter2"
		Me.GroupFooter2.Visible = False
		' 
		' GroupHeader3 
		' 
		Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox2})
		Me.GroupHeader3.DataField = "SummaryTaskKey"
		Me.GroupHeader3.Height = 0.1666667F
		Me.GroupHeader3.Name = "GroupHeader3"
		' 
		' TextBox2 
		' 
		Me.TextBox2.Border.BottomColor = System.Drawing.Color.Black
		Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox2.Border.LeftColor = System.Drawing.Color.Black
		Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox2.Border.RightColor = System.Drawing.Color.Black
		Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox2.Border.TopColor = System.Drawing.Color.Black
		Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox2.DataField = "SummaryTaskIDName"
		Me.TextBox2.Height = 0.15625F
		Me.TextBox2.Left = 0.1458333F
		Me.TextBox2.Name = "TextBox2"
		Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
		Me.TextBox2.Style = "ddo-char-set: 1; text-align: left; font-weight: bold; font-size: 7pt; "
		Me.TextBox2.Text = Nothing
		Me.TextBox2.Top = 0F
		Me.TextBox2.Width = 3.114583F
		' 
		' GroupFooter3 
		' 
		Me.GroupFooter3.Height = 0F
		Me.GroupFooter3.Name = "GroupFooter3"
		Me.GroupFooter3.Visible = False
		' 
		' GroupHeader4 
		' 
		Me.GroupHeader4.DataField = "TaskKey"
		Me.GroupHeader4.Height = 0F
		Me.GroupHeader4.Name = "GroupHeader4"
		Me.GroupHeader4.Visible = False
		' 
		' GroupFooter4 
		' 
		Me.GroupFooter4.CanShrink = True
		Me.GroupFooter4.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.SummaryTaskIDName1})
		Me.GroupFooter4.Height = 0.1875F
		Me.GroupFooter4.Name = "GroupFooter4"
		' 
		' SummaryTaskIDName1 
		' 
		Me.SummaryTaskIDName1.Border.BottomColor = System.Drawing.Color.Black
		Me.SummaryTaskIDName1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.SummaryTaskIDName1.Border.LeftColor = System.Drawing.Color.Black
		Me.SummaryTaskIDName1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.SummaryTaskIDName1.Border.RightColor = System.Drawing.Color.Black
		Me.SummaryTaskIDName1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.SummaryTaskIDName1.Border.TopColor = System.Drawing.Color.Black
		Me.SummaryTaskIDName1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.SummaryTaskIDName1.CanShrink = True
		Me.SummaryTaskIDName1.DataField = "Description"
		Me.SummaryTaskIDName1.Height = 0.15625F
		Me.SummaryTaskIDName1.Left = 0.4375F
		Me.SummaryTaskIDName1.Name = "SummaryTaskIDName1"
		Me.SummaryTaskIDName1.OutputFormat = resources.GetString("SummaryTaskIDName1.OutputFormat")
		Me.SummaryTaskIDName1.Style = "ddo-char-set: 1; text-align: left; font-weight: normal; font-size: 7pt; "
		Me.SummaryTaskIDName1.Text = Nothing
		Me.SummaryTaskIDName1.Top = 0.03125F
		Me.SummaryTaskIDName1.Width = 7F
		' 
		' GroupHeader5 
		' 
		Me.GroupHeader5.DataField = "TaskKey"
		Me.GroupHeader5.Height = 0F
		Me.GroupHeader5.Name = "GroupHeader5"
		' 
		' GroupFooter5 
		' 
		Me.GroupFooter5.CanShrink = True
		Me.GroupFooter5.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox})
		Me.GroupFooter5.Height = 0.1875F
		Me.GroupFooter5.Name = "GroupFooter5"
		' 
		' TextBox 
		' 
		Me.TextBox.Border.BottomColor = System.Drawing.Color.Black
		Me.TextBox.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox.Border.LeftColor = System.Drawing.Color.Black
		Me.TextBox.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox.Border.RightColor = System.Drawing.Color.Black
		Me.TextBox.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox.Border.TopColor = System.Drawing.Color.Black
		Me.TextBox.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.None
		Me.TextBox.CanShrink = True
		Me.TextBox.DataField = "Comments"
		Me.TextBox.Height = 0.15625F
		Me.TextBox.Left = 0.4375F
		Me.TextBox.Name = "TextBox"
		Me.TextBox.OutputFormat = resources.GetString("TextBox.OutputFormat")
		Me.TextBox.Style = "ddo-char-set: 1; text-align: left; font-weight: normal; font-size: 7pt; "
		Me.TextBox.Text = Nothing
		Me.TextBox.Top = 0F
		Me.TextBox.Width = 7F
		' 
		' rptProjectAssignments 
		' 
		Me.MasterReport = False
		Me.PageSettings.Margins.Bottom = 0.5F
		Me.PageSettings.Margins.Left = 0.5F
		Me.PageSettings.Margins.Right = 0.5F
		Me.PageSettings.Margins.Top = 0.5F
		Me.PageSettings.PaperHeight = 11F
		Me.PageSettings.PaperWidth = 8.5F
		Me.PrintWidth = 7.520833F
		Me.Sections.Add(Me.PageHeader)
		Me.Sections.Add(Me.GroupHeader1)
		Me.Sections.Add(Me.GroupHeader2)
		Me.Sections.Add(Me.GroupHeader3)
		Me.Sections.Add(Me.GroupHeader4)
		Me.Sections.Add(Me.GroupHeader5)
		Me.Sections.Add(Me.Detail)
		Me.Sections.Add(Me.GroupFooter5)
		Me.Sections.Add(Me.GroupFooter4)
		Me.Sections.Add(Me.GroupFooter3)
		Me.Sections.Add(Me.GroupFooter2)
		Me.Sections.Add(Me.GroupFooter1)
		Me.Sections.Add(Me.PageFooter)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
	"ze: 16pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
	"font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" &
	"ze: 13pt; font-size-adjust: inherit; font-stretch: inherit; ", "Heading3", "Normal"))
		CType(Me.txtTaskIDName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Title2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Title3, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPercComp, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Title5, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field29, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field30, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field33, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field35, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtProjectNumber, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TaskPlanStart1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TaskPlanComplete1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.SummaryTaskIDName1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.TextBox, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

#End Region
End Class
End Namespace
