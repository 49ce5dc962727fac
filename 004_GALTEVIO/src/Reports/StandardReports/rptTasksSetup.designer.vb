Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.ComponentModel
Imports System.Drawing

Namespace Reports.StandardReports
Partial Public Class rptTasksSetup
	Inherits Framework.ActiveReportBase

	'ActiveReports Designer will NOT modify the contents of this method.
	Private Sub InitializeComponent()
		Dim OleDBDataSource1 As New GrapeCity.ActiveReports.Data.OleDBDataSource
		Dim resources As ComponentResourceManager = New ComponentResourceManager(GetType(rptTasksSetup))
		Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
		Me.txtEstHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtActHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtActStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtActComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtPredecessor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtDuration = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
		Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblEstHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblActual = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblActHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblActStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblActComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field45 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.lblDuration = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
		Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
		Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field27 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Field28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtProjectStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtStatusNotes = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
		Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
		Me.txtProjectDuration = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtProjectPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
		Me.txtEstHoursTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		Me.txtActHoursTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
		CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtActHours, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPerc, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtTask, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtActStart, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtActComplete, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtPredecessor, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtDuration, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field34, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblPlanComplete, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblPlan, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblActual, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblActHours, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblActStart, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblActComplete, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field43, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field45, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.lblDuration, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field27, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.Field28, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtProjectStatus, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtStatusNotes, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtProjectDuration, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtProjectPerc, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtEstHoursTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me.txtActHoursTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
		CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
		'
		'Detail
		'
		Me.Detail.CanShrink = True
		Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtEstHrs, Me.txtActHours, Me.txtPerc, Me.txtPlanStart, Me.txtPlanComplete, Me.txtTask, Me.txtActStart, Me.txtActComplete, Me.txtPredecessor, Me.txtStatus, Me.txtComments, Me.txtDuration})
		Me.Detail.Height = 1.954167!
		Me.Detail.Name = "Detail"
		'
		'txtEstHrs
		'
		Me.txtEstHrs.DataField = "EstHours"
		Me.txtEstHrs.Height = 0.16!
		Me.txtEstHrs.Left = 3.576!
		Me.txtEstHrs.Name = "txtEstHrs"
		Me.txtEstHrs.OutputFormat = resources.GetString("txtEstHrs.OutputFormat")
		Me.txtEstHrs.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap" & _
					"-mode: nowrap"
		Me.txtEstHrs.Tag = "detail"
		Me.txtEstHrs.Text = Nothing
		Me.txtEstHrs.Top = 0.031!
		Me.txtEstHrs.Width = 0.6779997!
		'
		'txtActHours
		'
		Me.txtActHours.DataField = "ActHours"
		Me.txtActHours.Height = 0.16!
		Me.txtActHours.Left = 6.385!
		Me.txtActHours.Name = "txtActHours"
		Me.txtActHours.OutputFormat = resources.GetString("txtActHours.OutputFormat")
		Me.txtActHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtActHours.Tag = "detail"
		Me.txtActHours.Text = Nothing
		Me.txtActHours.Top = 0.031!
		Me.txtActHours.Width = 0.4500002!
		'
		'txtPerc
		'
		Me.txtPerc.DataField = "PercComp"
		Me.txtPerc.Height = 0.16!
		Me.txtPerc.Left = 8.555!
		Me.txtPerc.Name = "txtPerc"
		Me.txtPerc.OutputFormat = resources.GetString("txtPerc.OutputFormat")
		Me.txtPerc.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtPerc.Tag = "detail"
		Me.txtPerc.Text = Nothing
		Me.txtPerc.Top = 0.031!
		Me.txtPerc.Width = 0.6110002!
		'
		'txtPlanStart
		'
		Me.txtPlanStart.Height = 0.16!
		Me.txtPlanStart.Left = 4.645!
		Me.txtPlanStart.Name = "txtPlanStart"
		Me.txtPlanStart.OutputFormat = resources.GetString("txtPlanStart.OutputFormat")
		Me.txtPlanStart.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap" & _
					"-mode: nowrap"
		Me.txtPlanStart.Tag = "detail"
		Me.txtPlanStart.Text = Nothing
		Me.txtPlanStart.Top = 0.031!
		Me.txtPlanStart.Width = 0.87!
		'
		'txtPlanComplete
		'
		Me.txtPlanComplete.Height = 0.16!
		Me.txtPlanComplete.Left = 5.515!
		Me.txtPlanComplete.Name = "txtPlanComplete"
		Me.txtPlanComplete.OutputFormat = resources.GetString("txtPlanComplete.OutputFormat")
		Me.txtPlanComplete.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap" & _
					"-mode: nowrap"
		Me.txtPlanComplete.Tag = "detail"
		Me.txtPlanComplete.Text = Nothing
		Me.txtPlanComplete.Top = 0.031!
		Me.txtPlanComplete.Width = 0.8700001!
		'
		'txtTask
		'
		Me.txtTask.Height = 0.156!
		Me.txtTask.Left = 0.002999991!
		Me.txtTask.Name = "txtTask"
		Me.txtTask.OutputFormat = resources.GetString("txtTask.OutputFormat")
		Me.txtTask.Style = "font-size: 7pt; text-align: left; white-space: nowrap; ddo-char-set: 1; ddo-wrap-m" & _
					"ode: nowrap"
		Me.txtTask.Tag = "detail"
		Me.txtTask.Text = "task"
		Me.txtTask.Top = 0.031!
		Me.txtTask.Width = 3.02!
		'
		'txtActStart
		'
		Me.txtActStart.Height = 0.16!
		Me.txtActStart.Left = 6.835001!
		Me.txtActStart.Name = "txtActStart"
		Me.txtActStart.OutputFormat = resources.GetString("txtActStart.OutputFormat")
		Me.txtActStart.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtActStart.Tag = "detail"
		Me.txtActStart.Text = Nothing
		Me.txtActStart.Top = 0.031!
		Me.txtActStart.Width = 0.86!
		'
		'txtActComplete
		'
		Me.txtActComplete.Height = 0.16!
		Me.txtActComplete.Left = 7.695!
		Me.txtActComplete.Name = "txtActComplete"
		Me.txtActComplete.OutputFormat = resources.GetString("txtActComplete.OutputFormat")
		Me.txtActComplete.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtActComplete.Tag = "detail"
		Me.txtActComplete.Text = Nothing
		Me.txtActComplete.Top = 0.031!
		Me.txtActComplete.Width = 0.86!
		'
		'txtPredecessor
		'
		Me.txtPredecessor.Height = 0.16!
		Me.txtPredecessor.Left = 9.175!
		Me.txtPredecessor.Name = "txtPredecessor"
		Me.txtPredecessor.Style = "font-size: 7pt; text-align: center; white-space: nowrap; ddo-char-set: 1; ddo-wra" & _
					"p-mode: nowrap"
		Me.txtPredecessor.Tag = "detail"
		Me.txtPredecessor.Text = Nothing
		Me.txtPredecessor.Top = 0.031!
		Me.txtPredecessor.Width = 0.825!
		'
		'txtStatus
		'
		Me.txtStatus.Height = 0.16!
		Me.txtStatus.Left = 3.023!
		Me.txtStatus.Name = "txtStatus"
		Me.txtStatus.Style = "font-size: 7pt; text-align: center; white-space: nowrap; ddo-char-set: 1; ddo-wra" & _
					"p-mode: nowrap"
		Me.txtStatus.Tag = "detail"
		Me.txtStatus.Text = Nothing
		Me.txtStatus.Top = 0.031!
		Me.txtStatus.Width = 0.553!
		'
		'txtComments
		'
		Me.txtComments.CanShrink = True
		Me.txtComments.DataField = "Comments"
		Me.txtComments.Height = 0.0625!
		Me.txtComments.Left = 0!
		Me.txtComments.Name = "txtComments"
		Me.txtComments.OutputFormat = resources.GetString("txtComments.OutputFormat")
		Me.txtComments.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
		Me.txtComments.Tag = "detail"
		Me.txtComments.Text = "task"
		Me.txtComments.Top = 0.191!
		Me.txtComments.Width = 10.0!
		'
		'txtDuration
		'
		Me.txtDuration.DataField = "PlanDuration"
		Me.txtDuration.Height = 0.16!
		Me.txtDuration.Left = 4.254!
		Me.txtDuration.Name = "txtDuration"
		Me.txtDuration.OutputFormat = resources.GetString("txtDuration.OutputFormat")
		Me.txtDuration.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1; ddo-wrap" & _
					"-mode: nowrap"
		Me.txtDuration.Tag = "detail"
		Me.txtDuration.Text = Nothing
		Me.txtDuration.Top = 0.031!
		Me.txtDuration.Width = 0.3910003!
		'
		'PageHeader
		'
		Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtConditions, Me.lblTask, Me.Field34, Me.lblEstHours, Me.lblPlanStart, Me.lblPlanComplete, Me.lblPlan, Me.lblActual, Me.lblActHours, Me.lblActStart, Me.lblActComplete, Me.Field43, Me.Field45, Me.lblDuration})
		Me.PageHeader.Height = 0.6666667!
		Me.PageHeader.Name = "PageHeader"
		'
		'txtConditions
		'
		Me.txtConditions.CanShrink = True
		Me.txtConditions.Height = 0.21875!
		Me.txtConditions.Left = 5.515!
		Me.txtConditions.Name = "txtConditions"
		Me.txtConditions.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
		Me.txtConditions.Tag = "aboveHeadingLine"
		Me.txtConditions.Text = Nothing
		Me.txtConditions.Top = 0.05!
		Me.txtConditions.Width = 4.4845!
		'
		'lblTask
		'
		Me.lblTask.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblTask.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblTask.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblTask.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblTask.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblTask.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblTask.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblTask.Height = 0.15625!
		Me.lblTask.Left = 0!
		Me.lblTask.Name = "lblTask"
		Me.lblTask.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; ddo-char-set: 1"
		Me.lblTask.Tag = "heading"
		Me.lblTask.Text = "Task"
		Me.lblTask.Top = 0.5!
		Me.lblTask.Width = 3.023!
		'
		'Field34
		'
		Me.Field34.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field34.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field34.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field34.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field34.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field34.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field34.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field34.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field34.Height = 0.15625!
		Me.Field34.Left = 3.023!
		Me.Field34.Name = "Field34"
		Me.Field34.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; ddo-char-set: 1"
		Me.Field34.Tag = "heading"
		Me.Field34.Text = "Status"
		Me.Field34.Top = 0.5!
		Me.Field34.Width = 0.553!
		'
		'lblEstHours
		'
		Me.lblEstHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblEstHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblEstHours.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblEstHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblEstHours.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblEstHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblEstHours.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblEstHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblEstHours.Height = 0.15625!
		Me.lblEstHours.Left = 3.576!
		Me.lblEstHours.Name = "lblEstHours"
		Me.lblEstHours.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
		Me.lblEstHours.Tag = "heading"
		Me.lblEstHours.Text = "Est Hours"
		Me.lblEstHours.Top = 0.5!
		Me.lblEstHours.Width = 0.6779997!
		'
		'lblPlanStart
		'
		Me.lblPlanStart.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlanStart.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlanStart.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlanStart.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlanStart.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlanStart.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlanStart.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlanStart.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlanStart.Height = 0.15625!
		Me.lblPlanStart.Left = 4.645!
		Me.lblPlanStart.Name = "lblPlanStart"
		Me.lblPlanStart.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; ddo-char-set: 1"
		Me.lblPlanStart.Tag = "heading"
		Me.lblPlanStart.Text = "Start"
		Me.lblPlanStart.Top = 0.5!
		Me.lblPlanStart.Width = 0.87!
		'
		'lblPlanComplete
		'
		Me.lblPlanComplete.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlanComplete.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlanComplete.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlanComplete.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlanComplete.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlanComplete.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlanComplete.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlanComplete.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlanComplete.Height = 0.15625!
		Me.lblPlanComplete.Left = 5.515!
		Me.lblPlanComplete.Name = "lblPlanComplete"
		Me.lblPlanComplete.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; ddo-char-set: 1"
		Me.lblPlanComplete.Tag = "heading"
		Me.lblPlanComplete.Text = "Due"
		Me.lblPlanComplete.Top = 0.5!
		Me.lblPlanComplete.Width = 0.87!
		'
		'lblPlan
		'
		Me.lblPlan.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlan.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlan.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlan.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlan.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlan.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblPlan.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblPlan.Height = 0.15625!
		Me.lblPlan.Left = 3.023!
		Me.lblPlan.Name = "lblPlan"
		Me.lblPlan.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; ddo-char-set: 1"
		Me.lblPlan.Tag = "heading"
		Me.lblPlan.Text = "Plan"
		Me.lblPlan.Top = 0.344!
		Me.lblPlan.Width = 3.362!
		'
		'lblActual
		'
		Me.lblActual.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActual.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActual.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActual.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActual.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActual.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActual.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActual.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActual.Height = 0.15625!
		Me.lblActual.Left = 6.385!
		Me.lblActual.Name = "lblActual"
		Me.lblActual.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; ddo-char-set: 1"
		Me.lblActual.Tag = "heading"
		Me.lblActual.Text = "Actual"
		Me.lblActual.Top = 0.344!
		Me.lblActual.Width = 3.615!
		'
		'lblActHours
		'
		Me.lblActHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActHours.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActHours.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActHours.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActHours.Height = 0.15625!
		Me.lblActHours.Left = 6.385!
		Me.lblActHours.Name = "lblActHours"
		Me.lblActHours.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
		Me.lblActHours.Tag = "heading"
		Me.lblActHours.Text = "Act Hrs"
		Me.lblActHours.Top = 0.5!
		Me.lblActHours.Width = 0.4500002!
		'
		'lblActStart
		'
		Me.lblActStart.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActStart.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActStart.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActStart.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActStart.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActStart.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActStart.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActStart.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActStart.Height = 0.15625!
		Me.lblActStart.Left = 6.835001!
		Me.lblActStart.Name = "lblActStart"
		Me.lblActStart.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; ddo-char-set: 1"
		Me.lblActStart.Tag = "heading"
		Me.lblActStart.Text = "Start"
		Me.lblActStart.Top = 0.5!
		Me.lblActStart.Width = 0.86!
		'
		'lblActComplete
		'
		Me.lblActComplete.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActComplete.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActComplete.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActComplete.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActComplete.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActComplete.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActComplete.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblActComplete.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblActComplete.Height = 0.15625!
		Me.lblActComplete.Left = 7.695!
		Me.lblActComplete.Name = "lblActComplete"
		Me.lblActComplete.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; ddo-char-set: 1"
		Me.lblActComplete.Tag = "heading"
		Me.lblActComplete.Text = "Due"
		Me.lblActComplete.Top = 0.5!
		Me.lblActComplete.Width = 0.86!
		'
		'Field43
		'
		Me.Field43.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field43.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field43.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field43.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field43.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field43.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field43.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field43.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field43.Height = 0.15625!
		Me.Field43.Left = 8.555!
		Me.Field43.Name = "Field43"
		Me.Field43.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
		Me.Field43.Tag = "heading"
		Me.Field43.Text = "% Comp"
		Me.Field43.Top = 0.5!
		Me.Field43.Width = 0.6110002!
		'
		'Field45
		'
		Me.Field45.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field45.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field45.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field45.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field45.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field45.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field45.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.Field45.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.Field45.Height = 0.15625!
		Me.Field45.Left = 9.166!
		Me.Field45.Name = "Field45"
		Me.Field45.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
		Me.Field45.Tag = "heading"
		Me.Field45.Text = "Predecessor"
		Me.Field45.Top = 0.5!
		Me.Field45.Width = 0.8339999!
		'
		'lblDuration
		'
		Me.lblDuration.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblDuration.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblDuration.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblDuration.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblDuration.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblDuration.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblDuration.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.lblDuration.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
		Me.lblDuration.Height = 0.15625!
		Me.lblDuration.Left = 4.254!
		Me.lblDuration.Name = "lblDuration"
		Me.lblDuration.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-al" & _
					"ign: middle; white-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
		Me.lblDuration.Tag = "heading"
		Me.lblDuration.Text = "Days"
		Me.lblDuration.Top = 0.5!
		Me.lblDuration.Width = 0.3910003!
		'
		'PageFooter
		'
		Me.PageFooter.Height = 0.3958333!
		Me.PageFooter.Name = "PageFooter"
		'
		'GroupHeader1
		'
		Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
		Me.GroupHeader1.Height = 0.15625!
		Me.GroupHeader1.Name = "GroupHeader1"
		Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
		'
		'txtHeader1
		'
		Me.txtHeader1.Height = 0.15625!
		Me.txtHeader1.Left = 0!
		Me.txtHeader1.Name = "txtHeader1"
		Me.txtHeader1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align" & _
					": middle; ddo-char-set: 1"
		Me.txtHeader1.Text = Nothing
		Me.txtHeader1.Top = 0!
		Me.txtHeader1.Width = 7.695!
		'
		'GroupFooter1
		'
		Me.GroupFooter1.Height = 0!
		Me.GroupFooter1.Name = "GroupFooter1"
		'
		'GroupHeader2
		'
		Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
		Me.GroupHeader2.Height = 0.1451389!
		Me.GroupHeader2.Name = "GroupHeader2"
		Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
		'
		'txtHeader2
		'
		Me.txtHeader2.Height = 0.15625!
		Me.txtHeader2.Left = 0!
		Me.txtHeader2.Name = "txtHeader2"
		Me.txtHeader2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: left; vertical-align" & _
					": middle; ddo-char-set: 1"
		Me.txtHeader2.Text = Nothing
		Me.txtHeader2.Top = 0!
		Me.txtHeader2.Width = 7.695!
		'
		'GroupFooter2
		'
		Me.GroupFooter2.Height = 0!
		Me.GroupFooter2.Name = "GroupFooter2"
		'
		'GroupHeader3
		'
		Me.GroupHeader3.CanShrink = True
		Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectName, Me.Field27, Me.Field28, Me.txtProjectStatus, Me.txtStatusNotes, Me.Line1, Me.Line2, Me.txtProjectDuration, Me.txtProjectPerc})
		Me.GroupHeader3.DataField = "ProjectNumber"
		Me.GroupHeader3.Height = 0.46875!
		Me.GroupHeader3.Name = "GroupHeader3"
		Me.GroupHeader3.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
		'
		'txtProjectName
		'
		Me.txtProjectName.Height = 0.18!
		Me.txtProjectName.Left = 0!
		Me.txtProjectName.Name = "txtProjectName"
		Me.txtProjectName.OutputFormat = resources.GetString("txtProjectName.OutputFormat")
		Me.txtProjectName.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; white" & _
					"-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
		Me.txtProjectName.Text = Nothing
		Me.txtProjectName.Top = 0.0625!
		Me.txtProjectName.Width = 4.254!
		'
		'Field27
		'
		Me.Field27.DataField = "ProjectStartDate"
		Me.Field27.Height = 0.1770833!
		Me.Field27.Left = 4.645!
		Me.Field27.Name = "Field27"
		Me.Field27.OutputFormat = resources.GetString("Field27.OutputFormat")
		Me.Field27.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; white" & _
					"-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
		Me.Field27.Text = "start"
		Me.Field27.Top = 0.06500001!
		Me.Field27.Width = 0.87!
		'
		'Field28
		'
		Me.Field28.DataField = "ProjectCompleteDate"
		Me.Field28.Height = 0.1770833!
		Me.Field28.Left = 5.515!
		Me.Field28.Name = "Field28"
		Me.Field28.OutputFormat = resources.GetString("Field28.OutputFormat")
		Me.Field28.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; white" & _
					"-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
		Me.Field28.Text = "complete"
		Me.Field28.Top = 0.06500001!
		Me.Field28.Width = 0.87!
		'
		'txtProjectStatus
		'
		Me.txtProjectStatus.DataField = "ProjectStatus"
		Me.txtProjectStatus.Height = 0.15625!
		Me.txtProjectStatus.Left = 0!
		Me.txtProjectStatus.Name = "txtProjectStatus"
		Me.txtProjectStatus.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" & _
					"char-set: 1"
		Me.txtProjectStatus.Text = "status"
		Me.txtProjectStatus.Top = 0.28125!
		Me.txtProjectStatus.Width = 4.254!
		'
		'txtStatusNotes
		'
		Me.txtStatusNotes.DataField = "StatusNotes"
		Me.txtStatusNotes.Height = 0.15625!
		Me.txtStatusNotes.Left = 4.254!
		Me.txtStatusNotes.Name = "txtStatusNotes"
		Me.txtStatusNotes.OutputFormat = resources.GetString("txtStatusNotes.OutputFormat")
		Me.txtStatusNotes.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; ddo" & _
					"-char-set: 1"
		Me.txtStatusNotes.Text = "stat note"
		Me.txtStatusNotes.Top = 0.28125!
		Me.txtStatusNotes.Width = 5.746!
		'
		'Line1
		'
		Me.Line1.Height = 0!
		Me.Line1.Left = 0.002999999!
		Me.Line1.LineWeight = 4.0!
		Me.Line1.Name = "Line1"
		Me.Line1.Top = 0.031!
		Me.Line1.Width = 9.996254!
		Me.Line1.X1 = 0.002999999!
		Me.Line1.X2 = 9.999254!
		Me.Line1.Y1 = 0.031!
		Me.Line1.Y2 = 0.031!
		'
		'Line2
		'
		Me.Line2.Height = 0!
		Me.Line2.Left = 0.125!
		Me.Line2.LineWeight = 1.0!
		Me.Line2.Name = "Line2"
		Me.Line2.Top = 0.46875!
		Me.Line2.Width = 9.84375!
		Me.Line2.X1 = 0.125!
		Me.Line2.X2 = 9.96875!
		Me.Line2.Y1 = 0.46875!
		Me.Line2.Y2 = 0.46875!
		'
		'txtProjectDuration
		'
		Me.txtProjectDuration.DataField = "ProjectDuration"
		Me.txtProjectDuration.Height = 0.1770833!
		Me.txtProjectDuration.Left = 4.254!
		Me.txtProjectDuration.Name = "txtProjectDuration"
		Me.txtProjectDuration.OutputFormat = resources.GetString("txtProjectDuration.OutputFormat")
		Me.txtProjectDuration.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; whi" & _
					"te-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
		Me.txtProjectDuration.Text = "Days"
		Me.txtProjectDuration.Top = 0.06500001!
		Me.txtProjectDuration.Width = 0.3910003!
		'
		'txtProjectPerc
		'
		Me.txtProjectPerc.DataField = "ProjectPercComp"
		Me.txtProjectPerc.Height = 0.1770833!
		Me.txtProjectPerc.Left = 8.555!
		Me.txtProjectPerc.Name = "txtProjectPerc"
		Me.txtProjectPerc.OutputFormat = resources.GetString("txtProjectPerc.OutputFormat")
		Me.txtProjectPerc.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; whit" & _
					"e-space: nowrap; ddo-char-set: 1; ddo-wrap-mode: nowrap"
		Me.txtProjectPerc.Text = "% Comp"
		Me.txtProjectPerc.Top = 0.06500001!
		Me.txtProjectPerc.Width = 0.6110002!
		'
		'GroupFooter3
		'
		Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtEstHoursTotal1, Me.txtActHoursTotal1})
		Me.GroupFooter3.Height = 0.1875!
		Me.GroupFooter3.Name = "GroupFooter3"
		'
		'txtEstHoursTotal1
		'
		Me.txtEstHoursTotal1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.txtEstHoursTotal1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
		Me.txtEstHoursTotal1.DataField = "EstHours"
		Me.txtEstHoursTotal1.Height = 0.125!
		Me.txtEstHoursTotal1.Left = 3.576!
		Me.txtEstHoursTotal1.Name = "txtEstHoursTotal1"
		Me.txtEstHoursTotal1.OutputFormat = resources.GetString("txtEstHoursTotal1.OutputFormat")
		Me.txtEstHoursTotal1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtEstHoursTotal1.SummaryGroup = "GroupHeader3"
		Me.txtEstHoursTotal1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtEstHoursTotal1.Text = Nothing
		Me.txtEstHoursTotal1.Top = 0.031!
		Me.txtEstHoursTotal1.Width = 0.6779997!
		'
		'txtActHoursTotal1
		'
		Me.txtActHoursTotal1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
		Me.txtActHoursTotal1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.ThickSolid
		Me.txtActHoursTotal1.DataField = "ActHours"
		Me.txtActHoursTotal1.Height = 0.125!
		Me.txtActHoursTotal1.Left = 6.385!
		Me.txtActHoursTotal1.Name = "txtActHoursTotal1"
		Me.txtActHoursTotal1.OutputFormat = resources.GetString("txtActHoursTotal1.OutputFormat")
		Me.txtActHoursTotal1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
		Me.txtActHoursTotal1.SummaryGroup = "GroupHeader3"
		Me.txtActHoursTotal1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
		Me.txtActHoursTotal1.Text = Nothing
		Me.txtActHoursTotal1.Top = 0.031!
		Me.txtActHoursTotal1.Width = 0.4500002!
		'
		'rptTasksSetup
		'
		Me.MasterReport = False
		OleDBDataSource1.ConnectionString = ""
		OleDBDataSource1.SQL = ""
		Me.DataSource = OleDBDataSource1
		Me.PageSettings.Margins.Bottom = 0.5!
		Me.PageSettings.Margins.Left = 0.5!
		Me.PageSettings.Margins.Right = 0.5!
		Me.PageSettings.Margins.Top = 0.5!
		Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
		Me.PageSettings.PaperHeight = 11.0!
		Me.PageSettings.PaperWidth = 8.5!
		Me.PrintWidth = 10.0275!
		Me.Sections.Add(Me.PageHeader)
		Me.Sections.Add(Me.GroupHeader1)
		Me.Sections.Add(Me.GroupHeader2)
		Me.Sections.Add(Me.GroupHeader3)
		Me.Sections.Add(Me.Detail)
		Me.Sections.Add(Me.GroupFooter3)
		Me.Sections.Add(Me.GroupFooter2)
		Me.Sections.Add(Me.GroupFooter1)
		Me.Sections.Add(Me.PageFooter)
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-si" & _
						"ze: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" & _
						"ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-siz" & _
						"e: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
		Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
		CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtActHours, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPerc, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtTask, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtActStart, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtActComplete, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtPredecessor, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtDuration, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field34, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblPlanComplete, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblPlan, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblActual, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblActHours, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblActStart, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblActComplete, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field43, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field45, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.lblDuration, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtProjectName, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field27, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.Field28, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtProjectStatus, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtStatusNotes, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtProjectDuration, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtProjectPerc, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtEstHoursTotal1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me.txtActHoursTotal1, System.ComponentModel.ISupportInitialize).EndInit()
		CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

	End Sub

	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Public WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
	Public WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
	Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field34 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblEstHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblActHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblActStart As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblActComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field43 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field45 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field27 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field28 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtProjectStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtStatusNotes As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
	Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line
	Private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtActHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtActStart As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtActComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPredecessor As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private lblDuration As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtDuration As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtProjectDuration As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtProjectPercComp As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtEstHoursTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtActHoursTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtProjectPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
