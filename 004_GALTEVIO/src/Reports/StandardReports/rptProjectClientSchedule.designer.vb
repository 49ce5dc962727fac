Option Strict Off
Option Explicit On

Namespace Reports.StandardReports
Partial Class rptProjectClientSchedule
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase

	Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing Then
		End If
		MyBase.Dispose(disposing)
	End Sub
	
	'NOTE: The following procedure is required by the ActiveReports Designer
	'It can be modified using the ActiveReports Designer.
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptProjectClientSchedule))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUsersHeading = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDueByHeading = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClientLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtClient = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProjectLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTeam = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTeamLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStartDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtTaskName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDueDateValue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUsers = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtDueBy = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStartDateValue = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUsersHeading, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDueByHeading, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProjectLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtProject, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTeam, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTeamLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTaskName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDueDateValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDueBy, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStartDateValue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTask, Me.txtDueDate, Me.txtUsersHeading, Me.txtDueByHeading, Me.txtClientLabel, Me.txtClient, Me.txtProjectLabel, Me.txtProject, Me.txtTeam, Me.txtTeamLabel, Me.txtStartDate})
        Me.PageHeader1.Height = 0.7708333!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'txtTask
        '
        Me.txtTask.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTask.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtTask.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTask.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtTask.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTask.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtTask.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTask.Height = 0.125!
        Me.txtTask.Left = 0!
        Me.txtTask.Name = "txtTask"
        Me.txtTask.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align:" &
    " middle; ddo-char-set: 1"
        Me.txtTask.Tag = "Heading"
        Me.txtTask.Text = "Task"
        Me.txtTask.Top = 0.625!
        Me.txtTask.Width = 2.75!
        '
        'txtDueDate
        '
        Me.txtDueDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtDueDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDueDate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtDueDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDueDate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtDueDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDueDate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtDueDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDueDate.Height = 0.125!
        Me.txtDueDate.Left = 3.5!
        Me.txtDueDate.Name = "txtDueDate"
        Me.txtDueDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtDueDate.Tag = "Heading"
        Me.txtDueDate.Text = "Due Date"
        Me.txtDueDate.Top = 0.625!
        Me.txtDueDate.Width = 0.75!
        '
        'txtUsersHeading
        '
        Me.txtUsersHeading.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUsersHeading.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUsersHeading.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUsersHeading.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUsersHeading.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUsersHeading.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUsersHeading.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUsersHeading.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUsersHeading.Height = 0.125!
        Me.txtUsersHeading.Left = 4.25!
        Me.txtUsersHeading.Name = "txtUsersHeading"
        Me.txtUsersHeading.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align:" &
    " middle; ddo-char-set: 1"
        Me.txtUsersHeading.Tag = "Heading"
        Me.txtUsersHeading.Text = "Assigned"
        Me.txtUsersHeading.Top = 0.625!
        Me.txtUsersHeading.Width = 1.625!
        '
        'txtDueByHeading
        '
        Me.txtDueByHeading.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtDueByHeading.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDueByHeading.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtDueByHeading.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDueByHeading.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtDueByHeading.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDueByHeading.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtDueByHeading.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDueByHeading.Height = 0.125!
        Me.txtDueByHeading.Left = 5.875!
        Me.txtDueByHeading.Name = "txtDueByHeading"
        Me.txtDueByHeading.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align:" &
    " middle; ddo-char-set: 1"
        Me.txtDueByHeading.Tag = "Heading"
        Me.txtDueByHeading.Text = "Comment"
        Me.txtDueByHeading.Top = 0.625!
        Me.txtDueByHeading.Width = 1.4375!
        '
        'txtClientLabel
        '
        Me.txtClientLabel.Height = 0.125!
        Me.txtClientLabel.Left = 0!
        Me.txtClientLabel.Name = "txtClientLabel"
        Me.txtClientLabel.Style = "color: Black; font-size: 8pt; font-weight: bold; text-align: left; vertical-align" &
    ": middle; ddo-char-set: 1"
        Me.txtClientLabel.Tag = "aboveheadingline"
        Me.txtClientLabel.Text = Nothing
        Me.txtClientLabel.Top = 0!
        Me.txtClientLabel.Width = 1!
        '
        'txtClient
        '
        Me.txtClient.Height = 0.125!
        Me.txtClient.Left = 1.0625!
        Me.txtClient.Name = "txtClient"
        Me.txtClient.Style = "color: Black; font-size: 8pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtClient.Tag = "aboveheadingline"
        Me.txtClient.Text = Nothing
        Me.txtClient.Top = 0!
        Me.txtClient.Width = 6.3125!
        '
        'txtProjectLabel
        '
        Me.txtProjectLabel.Height = 0.125!
        Me.txtProjectLabel.Left = 0!
        Me.txtProjectLabel.Name = "txtProjectLabel"
        Me.txtProjectLabel.Style = "color: Black; font-size: 8pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtProjectLabel.Tag = "aboveheadingline"
        Me.txtProjectLabel.Text = "Project:"
        Me.txtProjectLabel.Top = 0.1875!
        Me.txtProjectLabel.Width = 1!
        '
        'txtProject
        '
        Me.txtProject.Height = 0.125!
        Me.txtProject.Left = 1.0625!
        Me.txtProject.Name = "txtProject"
        Me.txtProject.Style = "color: Black; font-size: 8pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtProject.Tag = "aboveheadingline"
        Me.txtProject.Text = Nothing
        Me.txtProject.Top = 0.1875!
        Me.txtProject.Width = 6.3125!
        '
        'txtTeam
        '
        Me.txtTeam.Height = 0.125!
        Me.txtTeam.Left = 1.0625!
        Me.txtTeam.Name = "txtTeam"
        Me.txtTeam.Style = "color: Black; font-size: 8pt; font-weight: normal; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtTeam.Tag = "aboveheadingline"
        Me.txtTeam.Text = Nothing
        Me.txtTeam.Top = 0.375!
        Me.txtTeam.Width = 6.3125!
        '
        'txtTeamLabel
        '
        Me.txtTeamLabel.Height = 0.125!
        Me.txtTeamLabel.Left = 0!
        Me.txtTeamLabel.Name = "txtTeamLabel"
        Me.txtTeamLabel.Style = "color: Black; font-size: 8pt; font-weight: bold; text-align: left; vertical-align" &
    ": middle; ddo-char-set: 1"
        Me.txtTeamLabel.Tag = "aboveheadingline"
        Me.txtTeamLabel.Text = "Team:"
        Me.txtTeamLabel.Top = 0.375!
        Me.txtTeamLabel.Width = 1!
        '
        'txtStartDate
        '
        Me.txtStartDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtStartDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtStartDate.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtStartDate.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtStartDate.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtStartDate.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtStartDate.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtStartDate.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtStartDate.Height = 0.125!
        Me.txtStartDate.Left = 2.75!
        Me.txtStartDate.Name = "txtStartDate"
        Me.txtStartDate.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtStartDate.Tag = "Heading"
        Me.txtStartDate.Text = "Start Date"
        Me.txtStartDate.Top = 0.625!
        Me.txtStartDate.Width = 0.75!
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskName, Me.TextBox4, Me.txtDueDateValue, Me.txtUsers, Me.txtDueBy, Me.txtStartDateValue})
        Me.Detail1.Height = 0.3125!
        Me.Detail1.Name = "Detail1"
        '
        'txtTaskName
        '
        Me.txtTaskName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtTaskName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTaskName.DataField = "TaskName"
        Me.txtTaskName.Height = 0.125!
        Me.txtTaskName.Left = 0!
        Me.txtTaskName.Name = "txtTaskName"
        Me.txtTaskName.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtTaskName.Tag = "detail"
        Me.txtTaskName.Text = Nothing
        Me.txtTaskName.Top = 0!
        Me.txtTaskName.Width = 2.75!
        '
        'TextBox4
        '
        Me.TextBox4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.CanShrink = True
        Me.TextBox4.DataField = "Description"
        Me.TextBox4.Height = 0.125!
        Me.TextBox4.Left = 0.125!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox4.Tag = "detail"
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 0.15625!
        Me.TextBox4.Width = 3.3125!
        '
        'txtDueDateValue
        '
        Me.txtDueDateValue.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtDueDateValue.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDueDateValue.DataField = "PlanComplete"
        Me.txtDueDateValue.Height = 0.125!
        Me.txtDueDateValue.Left = 3.5!
        Me.txtDueDateValue.Name = "txtDueDateValue"
        Me.txtDueDateValue.OutputFormat = resources.GetString("txtDueDateValue.OutputFormat")
        Me.txtDueDateValue.Style = "font-size: 7pt; font-weight: normal; text-align: center; ddo-char-set: 1"
        Me.txtDueDateValue.Tag = "detail"
        Me.txtDueDateValue.Text = Nothing
        Me.txtDueDateValue.Top = 0!
        Me.txtDueDateValue.Width = 0.75!
        '
        'txtUsers
        '
        Me.txtUsers.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtUsers.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUsers.DataField = "AssignedUsers"
        Me.txtUsers.Height = 0.125!
        Me.txtUsers.Left = 4.25!
        Me.txtUsers.Name = "txtUsers"
        Me.txtUsers.Style = "font-size: 7pt; font-weight: normal; text-align: left; ddo-char-set: 1"
        Me.txtUsers.Tag = "detail"
        Me.txtUsers.Text = Nothing
        Me.txtUsers.Top = 0!
        Me.txtUsers.Width = 1.625!
        '
        'txtDueBy
        '
        Me.txtDueBy.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtDueBy.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDueBy.DataField = "DueBy"
        Me.txtDueBy.Height = 0.125!
        Me.txtDueBy.Left = 5.875!
        Me.txtDueBy.Name = "txtDueBy"
        Me.txtDueBy.Style = "font-size: 7pt; font-weight: normal; text-align: left; ddo-char-set: 1"
        Me.txtDueBy.Tag = "detail"
        Me.txtDueBy.Text = Nothing
        Me.txtDueBy.Top = 0!
        Me.txtDueBy.Width = 1.4375!
        '
        'txtStartDateValue
        '
        Me.txtStartDateValue.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtStartDateValue.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtStartDateValue.DataField = "PlanStart"
        Me.txtStartDateValue.Height = 0.125!
        Me.txtStartDateValue.Left = 2.75!
        Me.txtStartDateValue.Name = "txtStartDateValue"
        Me.txtStartDateValue.OutputFormat = resources.GetString("txtStartDateValue.OutputFormat")
        Me.txtStartDateValue.Style = "font-size: 7pt; font-weight: normal; text-align: center; ddo-char-set: 1"
        Me.txtStartDateValue.Tag = "detail"
        Me.txtStartDateValue.Text = Nothing
        Me.txtStartDateValue.Top = 0!
        Me.txtStartDateValue.Width = 0.75!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'rptProjectClientSchedule
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.479167!
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.PageFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font-si" &
            "ze: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDueDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUsersHeading, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDueByHeading, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClient, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProjectLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtProject, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTeam, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTeamLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTaskName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDueDateValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUsers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDueBy, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStartDateValue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
	Private WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	Private WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
	Private WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	Private WithEvents txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtDueDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtUsersHeading As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtDueByHeading As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtTaskName As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtDueDateValue As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtUsers As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtDueBy As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtClientLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtClient As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtProjectLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtTeam As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTeamLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtStartDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtStartDateValue As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
