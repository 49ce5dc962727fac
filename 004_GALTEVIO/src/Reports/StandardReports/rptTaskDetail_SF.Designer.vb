Namespace Reports.StandardReports
Partial Public Class rptTaskDetail_SF
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
	Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
	Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
	Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
	Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field34 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblEstHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private lblActHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field43 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field44 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field45 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtActHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtAssignedTo As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtComments As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTaskDetail_SF))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtEstHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAssignedTo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtComments = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblEstHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblActHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field45 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblPlanComplete, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field43, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field45, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtEstHrs, Me.txtActHours, Me.txtPerc, Me.txtPlanStart, Me.txtPlanComplete, Me.txtAssignedTo, Me.txtTask, Me.txtStatus, Me.txtComments})
        Me.Detail.Height = 0.15625!
        Me.Detail.Name = "Detail"
        '
        'txtEstHrs
        '
        Me.txtEstHrs.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtEstHrs.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtEstHrs.DataField = "EstHours"
        Me.txtEstHrs.Height = 0.125!
        Me.txtEstHrs.Left = 4.625!
        Me.txtEstHrs.Name = "txtEstHrs"
        Me.txtEstHrs.OutputFormat = resources.GetString("txtEstHrs.OutputFormat")
        Me.txtEstHrs.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtEstHrs.Tag = "detail"
        Me.txtEstHrs.Text = Nothing
        Me.txtEstHrs.Top = 0.03125!
        Me.txtEstHrs.Width = 0.59!
        '
        'txtActHours
        '
        Me.txtActHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtActHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActHours.DataField = "ActHours"
        Me.txtActHours.Height = 0.125!
        Me.txtActHours.Left = 5.22!
        Me.txtActHours.Name = "txtActHours"
        Me.txtActHours.OutputFormat = resources.GetString("txtActHours.OutputFormat")
        Me.txtActHours.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtActHours.Tag = "detail"
        Me.txtActHours.Text = Nothing
        Me.txtActHours.Top = 0.03125!
        Me.txtActHours.Width = 0.5!
        '
        'txtPerc
        '
        Me.txtPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPerc.DataField = "PercComp"
        Me.txtPerc.Height = 0.125!
        Me.txtPerc.Left = 5.72!
        Me.txtPerc.Name = "txtPerc"
        Me.txtPerc.OutputFormat = resources.GetString("txtPerc.OutputFormat")
        Me.txtPerc.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtPerc.Tag = "detail"
        Me.txtPerc.Text = Nothing
        Me.txtPerc.Top = 0.03125!
        Me.txtPerc.Width = 0.5!
        '
        'txtPlanStart
        '
        Me.txtPlanStart.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPlanStart.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanStart.Height = 0.125!
        Me.txtPlanStart.Left = 3.25!
        Me.txtPlanStart.Name = "txtPlanStart"
        Me.txtPlanStart.OutputFormat = resources.GetString("txtPlanStart.OutputFormat")
        Me.txtPlanStart.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPlanStart.Tag = "detail"
        Me.txtPlanStart.Text = Nothing
        Me.txtPlanStart.Top = 0.03125!
        Me.txtPlanStart.Width = 0.6875!
        '
        'txtPlanComplete
        '
        Me.txtPlanComplete.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPlanComplete.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanComplete.Height = 0.125!
        Me.txtPlanComplete.Left = 3.9375!
        Me.txtPlanComplete.Name = "txtPlanComplete"
        Me.txtPlanComplete.OutputFormat = resources.GetString("txtPlanComplete.OutputFormat")
        Me.txtPlanComplete.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPlanComplete.Tag = "detail"
        Me.txtPlanComplete.Text = Nothing
        Me.txtPlanComplete.Top = 0.03125!
        Me.txtPlanComplete.Width = 0.69!
        '
        'txtAssignedTo
        '
        Me.txtAssignedTo.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtAssignedTo.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtAssignedTo.Height = 0.125!
        Me.txtAssignedTo.Left = 6.22!
        Me.txtAssignedTo.Name = "txtAssignedTo"
        Me.txtAssignedTo.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtAssignedTo.Tag = "detail"
        Me.txtAssignedTo.Text = Nothing
        Me.txtAssignedTo.Top = 0.03125!
        Me.txtAssignedTo.Width = 1.09375!
        '
        'txtTask
        '
        Me.txtTask.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTask.DataField = " "
        Me.txtTask.Height = 0.125!
        Me.txtTask.Left = 0.03125!
        Me.txtTask.Name = "txtTask"
        Me.txtTask.OutputFormat = resources.GetString("txtTask.OutputFormat")
        Me.txtTask.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtTask.Tag = "detail"
        Me.txtTask.Text = "task"
        Me.txtTask.Top = 0.03125!
        Me.txtTask.Width = 2.75!
        '
        'txtStatus
        '
        Me.txtStatus.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtStatus.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtStatus.Height = 0.125!
        Me.txtStatus.Left = 2.78!
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtStatus.Tag = "detail"
        Me.txtStatus.Text = Nothing
        Me.txtStatus.Top = 0.03125!
        Me.txtStatus.Width = 0.47!
        '
        'txtComments
        '
        Me.txtComments.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtComments.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtComments.DataField = "Comments"
        Me.txtComments.Height = 0.125!
        Me.txtComments.Left = 7.31!
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtComments.Tag = "detail"
        Me.txtComments.Text = Nothing
        Me.txtComments.Top = 0.03125!
        Me.txtComments.Width = 2.08!
        '
        'PageHeader
        '
        Me.PageHeader.Height = 0.0!
        Me.PageHeader.Name = "PageHeader"
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.Field34, Me.lblEstHours, Me.lblPlanStart, Me.lblPlanComplete, Me.lblActHours, Me.Field43, Me.Field44, Me.Field45})
        Me.GroupHeader1.Height = 0.1979167!
        Me.GroupHeader1.Name = "GroupHeader1"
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
        Me.lblTask.Left = 0.03125!
        Me.lblTask.Name = "lblTask"
        Me.lblTask.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.lblTask.Text = "Task"
        Me.lblTask.Top = 0.03125!
        Me.lblTask.Width = 2.75!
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
        Me.Field34.Left = 2.78125!
        Me.Field34.Name = "Field34"
        Me.Field34.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.Field34.Text = "Status"
        Me.Field34.Top = 0.03125!
        Me.Field34.Width = 0.46875!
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
        Me.lblEstHours.Left = 4.63!
        Me.lblEstHours.Name = "lblEstHours"
        Me.lblEstHours.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.lblEstHours.Text = "Est Hours"
        Me.lblEstHours.Top = 0.03125!
        Me.lblEstHours.Width = 0.59!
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
        Me.lblPlanStart.Left = 3.25!
        Me.lblPlanStart.Name = "lblPlanStart"
        Me.lblPlanStart.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.lblPlanStart.Text = "Start"
        Me.lblPlanStart.Top = 0.03125!
        Me.lblPlanStart.Width = 0.69!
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
        Me.lblPlanComplete.Left = 3.94!
        Me.lblPlanComplete.Name = "lblPlanComplete"
        Me.lblPlanComplete.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.lblPlanComplete.Text = "Due"
        Me.lblPlanComplete.Top = 0.03125!
        Me.lblPlanComplete.Width = 0.6875!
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
        Me.lblActHours.Left = 5.22!
        Me.lblActHours.Name = "lblActHours"
        Me.lblActHours.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.lblActHours.Text = "Act Hrs"
        Me.lblActHours.Top = 0.03125!
        Me.lblActHours.Width = 0.5!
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
        Me.Field43.Left = 5.72!
        Me.Field43.Name = "Field43"
        Me.Field43.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.Field43.Text = "% Comp"
        Me.Field43.Top = 0.03125!
        Me.Field43.Width = 0.5!
        '
        'Field44
        '
        Me.Field44.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field44.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field44.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field44.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field44.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field44.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field44.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field44.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field44.Height = 0.15625!
        Me.Field44.Left = 6.22!
        Me.Field44.Name = "Field44"
        Me.Field44.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.Field44.Text = "Assigned To"
        Me.Field44.Top = 0.03125!
        Me.Field44.Width = 1.09375!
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
        Me.Field45.Left = 7.31!
        Me.Field45.Name = "Field45"
        Me.Field45.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
        Me.Field45.Text = "Comments"
        Me.Field45.Top = 0.03125!
        Me.Field45.Width = 2.1!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line1})
        Me.GroupFooter1.Height = 0.0625!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'Line1
        '
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 0.03125!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.03125!
        Me.Line1.Width = 9.34375!
        Me.Line1.X1 = 0.03125!
        Me.Line1.X2 = 9.375!
        Me.Line1.Y1 = 0.03125!
        Me.Line1.Y2 = 0.03125!
        '
        'rptTaskDetail_SF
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
        Me.PrintWidth = 9.416667!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtComments, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblPlanComplete, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field43, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field45, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
End Class
End Namespace
