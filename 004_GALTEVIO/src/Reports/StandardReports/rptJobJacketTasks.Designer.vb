Namespace Reports.StandardReports
Partial Public Class rptJobJacketTasks
     Inherits GALTEVIO.Reports.Framework.ActiveReportBase

     Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
     Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
     Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
     Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
     Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter

     Private lblTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private lblEstHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private lblPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private lblPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private lblAssignedTo As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private Field34 As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private txtPlanStart As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private txtPlanComplete As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private txtAssignedTo As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private txtTask As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox
     Private Sub InitializeComponent()
          Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptJobJacketTasks))
          Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
          Me.txtPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.txtPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.txtAssignedTo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.txtTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.txtEstHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
          Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
          Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
          Me.lblTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.lblEstHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.lblPlanStart = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.lblPlanComplete = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.lblAssignedTo = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.Field34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
          Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
          CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.txtTask, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.lblTask, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.lblPlanStart, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.lblPlanComplete, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.lblAssignedTo, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.Field34, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
          CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
          '
          'Detail
          '
          Me.Detail.ColumnSpacing = 0!
          Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPlanStart, Me.txtPlanComplete, Me.txtAssignedTo, Me.txtTask, Me.txtEstHrs, Me.txtStatus})
          Me.Detail.Height = 0.15625!
          Me.Detail.Name = "Detail"
          '
          'txtPlanStart
          '
          Me.txtPlanStart.Height = 0.125!
          Me.txtPlanStart.Left = 4.651!
          Me.txtPlanStart.Name = "txtPlanStart"
          Me.txtPlanStart.OutputFormat = resources.GetString("txtPlanStart.OutputFormat")
          Me.txtPlanStart.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
          Me.txtPlanStart.Text = Nothing
          Me.txtPlanStart.Top = 0!
          Me.txtPlanStart.Width = 0.88!
          '
          'txtPlanComplete
          '
          Me.txtPlanComplete.Height = 0.125!
          Me.txtPlanComplete.Left = 5.531!
          Me.txtPlanComplete.Name = "txtPlanComplete"
          Me.txtPlanComplete.OutputFormat = resources.GetString("txtPlanComplete.OutputFormat")
          Me.txtPlanComplete.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
          Me.txtPlanComplete.Text = Nothing
          Me.txtPlanComplete.Top = 0!
          Me.txtPlanComplete.Width = 0.88!
          '
          'txtAssignedTo
          '
          Me.txtAssignedTo.Height = 0.125!
          Me.txtAssignedTo.Left = 6.405!
          Me.txtAssignedTo.Name = "txtAssignedTo"
          Me.txtAssignedTo.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
          Me.txtAssignedTo.Text = Nothing
          Me.txtAssignedTo.Top = 0!
          Me.txtAssignedTo.Width = 0.97!
          '
          'txtTask
          '
          Me.txtTask.Height = 0.125!
          Me.txtTask.Left = 0.02083335!
          Me.txtTask.Name = "txtTask"
          Me.txtTask.OutputFormat = resources.GetString("txtTask.OutputFormat")
          Me.txtTask.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
          Me.txtTask.Text = "task"
          Me.txtTask.Top = 0!
          Me.txtTask.Width = 3.38!
          '
          'txtEstHrs
          '
          Me.txtEstHrs.DataField = "EstHours"
          Me.txtEstHrs.Height = 0.125!
          Me.txtEstHrs.Left = 3.951!
          Me.txtEstHrs.Name = "txtEstHrs"
          Me.txtEstHrs.OutputFormat = resources.GetString("txtEstHrs.OutputFormat")
          Me.txtEstHrs.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
          Me.txtEstHrs.Text = Nothing
          Me.txtEstHrs.Top = 0!
          Me.txtEstHrs.Width = 0.7!
          '
          'txtStatus
          '
          Me.txtStatus.DataField = "PercComp"
          Me.txtStatus.Height = 0.125!
          Me.txtStatus.Left = 3.401!
          Me.txtStatus.Name = "txtStatus"
          Me.txtStatus.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
          Me.txtStatus.Top = 0!
          Me.txtStatus.Width = 0.55!
          '
          'PageHeader
          '
          Me.PageHeader.Height = 0!
          Me.PageHeader.Name = "PageHeader"
          '
          'PageFooter
          '
          Me.PageFooter.Height = 0!
          Me.PageFooter.Name = "PageFooter"
          '
          'GroupHeader1
          '
          Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblTask, Me.lblEstHours, Me.lblPlanStart, Me.lblPlanComplete, Me.lblAssignedTo, Me.Field34, Me.TextBox1})
          Me.GroupHeader1.Height = 0.3645833!
          Me.GroupHeader1.Name = "GroupHeader1"
          '
          'lblTask
          '
          Me.lblTask.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
          Me.lblTask.Height = 0.15625!
          Me.lblTask.Left = 0.021!
          Me.lblTask.Name = "lblTask"
          Me.lblTask.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: left; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
          Me.lblTask.Text = "  Task"
          Me.lblTask.Top = 0.187!
          Me.lblTask.Width = 3.38!
          '
          'lblEstHours
          '
          Me.lblEstHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
          Me.lblEstHours.Height = 0.15625!
          Me.lblEstHours.Left = 3.951!
          Me.lblEstHours.Name = "lblEstHours"
          Me.lblEstHours.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
          Me.lblEstHours.Text = "Est Hours"
          Me.lblEstHours.Top = 0.187!
          Me.lblEstHours.Width = 0.7!
          '
          'lblPlanStart
          '
          Me.lblPlanStart.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
          Me.lblPlanStart.Height = 0.15625!
          Me.lblPlanStart.Left = 4.651!
          Me.lblPlanStart.Name = "lblPlanStart"
          Me.lblPlanStart.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
          Me.lblPlanStart.Text = "Start Date"
          Me.lblPlanStart.Top = 0.187!
          Me.lblPlanStart.Width = 0.88!
          '
          'lblPlanComplete
          '
          Me.lblPlanComplete.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
          Me.lblPlanComplete.Height = 0.15625!
          Me.lblPlanComplete.Left = 5.531!
          Me.lblPlanComplete.Name = "lblPlanComplete"
          Me.lblPlanComplete.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
          Me.lblPlanComplete.Text = "Due Date"
          Me.lblPlanComplete.Top = 0.187!
          Me.lblPlanComplete.Width = 0.88!
          '
          'lblAssignedTo
          '
          Me.lblAssignedTo.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
          Me.lblAssignedTo.Height = 0.15625!
          Me.lblAssignedTo.Left = 6.405!
          Me.lblAssignedTo.Name = "lblAssignedTo"
          Me.lblAssignedTo.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
          Me.lblAssignedTo.Text = "Assigned To"
          Me.lblAssignedTo.Top = 0.187!
          Me.lblAssignedTo.Width = 0.97!
          '
          'Field34
          '
          Me.Field34.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
          Me.Field34.DataField = "%"
          Me.Field34.Height = 0.15625!
          Me.Field34.Left = 3.401!
          Me.Field34.Name = "Field34"
          Me.Field34.Style = "background-color: rgb(255,255,255); font-size: 7pt; text-align: center; vertical-" &
    "align: middle; ddo-char-set: 1"
          Me.Field34.Text = "% Comp"
          Me.Field34.Top = 0.187!
          Me.Field34.Width = 0.55!
          '
          'TextBox1
          '
          Me.TextBox1.Height = 0.1875!
          Me.TextBox1.Left = 0.021!
          Me.TextBox1.Name = "TextBox1"
          Me.TextBox1.Style = "background-color: Black; color: White; font-size: 8pt; font-weight: bold; text-al" &
    "ign: center; vertical-align: middle; ddo-char-set: 1"
          Me.TextBox1.Text = "Schedule"
          Me.TextBox1.Top = 0!
          Me.TextBox1.Width = 7.354167!
          '
          'GroupFooter1
          '
          Me.GroupFooter1.Height = 0!
          Me.GroupFooter1.Name = "GroupFooter1"
          '
          'rptJobJacketTasks
          '
          Me.MasterReport = False
          Me.PageSettings.PaperHeight = 11.0!
          Me.PageSettings.PaperWidth = 8.5!
          Me.PrintWidth = 7.4375!
          Me.Sections.Add(Me.PageHeader)
          Me.Sections.Add(Me.GroupHeader1)
          Me.Sections.Add(Me.Detail)
          Me.Sections.Add(Me.GroupFooter1)
          Me.Sections.Add(Me.PageFooter)
          Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
          Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
          Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; " &
            "font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
          Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-" &
            "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
          CType(Me.txtPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.txtPlanComplete, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.txtAssignedTo, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.txtTask, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.txtEstHrs, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.lblTask, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.lblEstHours, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.lblPlanStart, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.lblPlanComplete, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.lblAssignedTo, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.Field34, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
          CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

     End Sub

End Class
End Namespace
