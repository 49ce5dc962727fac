Namespace Reports.StandardReports
Partial Public Class rptTasks_ByUser
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter

    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource

    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTasks_ByUser))
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtTaskName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtEstHrs = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Field25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Comments1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.Comments2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtProjectName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtSummaryTask = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.lblHeadBlank = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label20 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label21 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label27 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.Label28 = New GrapeCity.ActiveReports.SectionReportModel.Label
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtAssignedName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        CType(Me.txtTaskName,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtEstHrs,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field20,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field21,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field22,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field24,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Field25,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Comments1,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Comments2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtProjectName,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtSummaryTask,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.lblHeadBlank,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label2,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label3,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label4,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label7,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label8,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label20,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label21,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label27,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.Label28,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me.txtAssignedName,System.ComponentModel.ISupportInitialize).BeginInit
        CType(Me,System.ComponentModel.ISupportInitialize).BeginInit
        '
        'Detail
        '
        Me.Detail.CanShrink = true
        Me.Detail.ColumnSpacing = 0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTaskName, Me.txtEstHrs, Me.Field20, Me.Field21, Me.Field22, Me.Field24, Me.Field25, Me.Comments1, Me.Comments2, Me.txtProjectName, Me.txtSummaryTask})
        Me.Detail.Height = 0.6126667!
        Me.Detail.Name = "Detail"
        '
        'txtTaskName
        '
        Me.txtTaskName.DataField = "TaskFullName"
        Me.txtTaskName.Height = 0.18!
        Me.txtTaskName.Left = 3.563!
        Me.txtTaskName.Name = "txtTaskName"
        Me.txtTaskName.OutputFormat = resources.GetString("txtTaskName.OutputFormat")
        Me.txtTaskName.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtTaskName.Tag = "detail"
        Me.txtTaskName.Text = Nothing
        Me.txtTaskName.Top = 0!
        Me.txtTaskName.Width = 2.729!
        '
        'txtEstHrs
        '
        Me.txtEstHrs.DataField = "ActStart"
        Me.txtEstHrs.Height = 0.18!
        Me.txtEstHrs.Left = 7.792!
        Me.txtEstHrs.Name = "txtEstHrs"
        Me.txtEstHrs.OutputFormat = resources.GetString("txtEstHrs.OutputFormat")
        Me.txtEstHrs.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtEstHrs.Tag = "detail"
        Me.txtEstHrs.Text = Nothing
        Me.txtEstHrs.Top = 0!
        Me.txtEstHrs.Width = 0.75!
        '
        'Field20
        '
        Me.Field20.DataField = "ActComplete"
        Me.Field20.Height = 0.18!
        Me.Field20.Left = 8.542001!
        Me.Field20.Name = "Field20"
        Me.Field20.OutputFormat = resources.GetString("Field20.OutputFormat")
        Me.Field20.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field20.Tag = "detail"
        Me.Field20.Text = Nothing
        Me.Field20.Top = 0!
        Me.Field20.Width = 0.75!
        '
        'Field21
        '
        Me.Field21.DataField = "PercComp"
        Me.Field21.Height = 0.18!
        Me.Field21.Left = 9.292001!
        Me.Field21.Name = "Field21"
        Me.Field21.OutputFormat = resources.GetString("Field21.OutputFormat")
        Me.Field21.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field21.Tag = "detail"
        Me.Field21.Text = Nothing
        Me.Field21.Top = 0!
        Me.Field21.Width = 0.72!
        '
        'Field22
        '
        Me.Field22.CanShrink = true
        Me.Field22.DataField = "Comments"
        Me.Field22.Height = 0.18!
        Me.Field22.Left = 3.563!
        Me.Field22.Name = "Field22"
        Me.Field22.OutputFormat = resources.GetString("Field22.OutputFormat")
        Me.Field22.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Field22.Tag = "detail"
        Me.Field22.Text = Nothing
        Me.Field22.Top = 0.18!
        Me.Field22.Width = 6.449!
        '
        'Field24
        '
        Me.Field24.DataField = "PlanStart"
        Me.Field24.Height = 0.18!
        Me.Field24.Left = 6.292!
        Me.Field24.Name = "Field24"
        Me.Field24.OutputFormat = resources.GetString("Field24.OutputFormat")
        Me.Field24.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field24.Tag = "detail"
        Me.Field24.Text = Nothing
        Me.Field24.Top = 0!
        Me.Field24.Width = 0.75!
        '
        'Field25
        '
        Me.Field25.DataField = "PlanComplete"
        Me.Field25.Height = 0.18!
        Me.Field25.Left = 7.042!
        Me.Field25.Name = "Field25"
        Me.Field25.OutputFormat = resources.GetString("Field25.OutputFormat")
        Me.Field25.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Field25.Tag = "detail"
        Me.Field25.Text = Nothing
        Me.Field25.Top = 0!
        Me.Field25.Width = 0.75!
        '
        'Comments1
        '
        Me.Comments1.DataField = "Comments"
        Me.Comments1.Height = 0.15625!
        Me.Comments1.Left = 10.5625!
        Me.Comments1.Name = "Comments1"
        Me.Comments1.OutputFormat = resources.GetString("Comments1.OutputFormat")
        Me.Comments1.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Comments1.Text = Nothing
        Me.Comments1.Top = 3.25!
        Me.Comments1.Visible = false
        Me.Comments1.Width = 2.5625!
        '
        'Comments2
        '
        Me.Comments2.CanShrink = true
        Me.Comments2.DataField = "WorkDescription"
        Me.Comments2.Height = 0.18!
        Me.Comments2.Left = 3.563!
        Me.Comments2.Name = "Comments2"
        Me.Comments2.OutputFormat = resources.GetString("Comments2.OutputFormat")
        Me.Comments2.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.Comments2.Tag = "detail"
        Me.Comments2.Text = Nothing
        Me.Comments2.Top = 0.36!
        Me.Comments2.Width = 6.449!
        '
        'txtProjectName
        '
        Me.txtProjectName.DataField = "ProjectFullName"
        Me.txtProjectName.Height = 0.18!
        Me.txtProjectName.Left = 0!
        Me.txtProjectName.Name = "txtProjectName"
        Me.txtProjectName.OutputFormat = resources.GetString("txtProjectName.OutputFormat")
        Me.txtProjectName.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtProjectName.Tag = "detail"
        Me.txtProjectName.Text = Nothing
        Me.txtProjectName.Top = 0!
        Me.txtProjectName.Width = 1.572917!
        '
        'txtSummaryTask
        '
        Me.txtSummaryTask.DataField = "SummaryTaskName"
        Me.txtSummaryTask.Height = 0.18!
        Me.txtSummaryTask.Left = 1.573!
        Me.txtSummaryTask.Name = "txtSummaryTask"
        Me.txtSummaryTask.OutputFormat = resources.GetString("txtSummaryTask.OutputFormat")
        Me.txtSummaryTask.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtSummaryTask.Tag = "detail"
        Me.txtSummaryTask.Text = Nothing
        Me.txtSummaryTask.Top = 0!
        Me.txtSummaryTask.Width = 1.99!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblHeadBlank, Me.Label2, Me.Label3, Me.Label4, Me.Label7, Me.Label8, Me.Label20, Me.Label21, Me.Label27, Me.Label28})
        Me.PageHeader.Height = 0.4375!
        Me.PageHeader.Name = "PageHeader"
        '
        'lblHeadBlank
        '
        Me.lblHeadBlank.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblHeadBlank.Height = 0.18!
        Me.lblHeadBlank.HyperLink = Nothing
        Me.lblHeadBlank.Left = 0!
        Me.lblHeadBlank.Name = "lblHeadBlank"
        Me.lblHeadBlank.Style = "color: Black; font-size: 7pt; font-weight: bold; vertical-align: middle; ddo-char" & _
            "-set: 1"
        Me.lblHeadBlank.Tag = "heading"
        Me.lblHeadBlank.Text = "Project"
        Me.lblHeadBlank.Top = 0.226!
        Me.lblHeadBlank.Width = 1.572917!
        '
        'Label2
        '
        Me.Label2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label2.Height = 0.18!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 7.792!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali"& _
            "gn: middle; ddo-char-set: 1"
        Me.Label2.Tag = "heading"
        Me.Label2.Text = "Start"
        Me.Label2.Top = 0.226!
        Me.Label2.Width = 0.75!
        '
        'Label3
        '
        Me.Label3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label3.Height = 0.18!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 8.542001!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali"& _
            "gn: middle; ddo-char-set: 1"
        Me.Label3.Tag = "heading"
        Me.Label3.Text = "Complete"
        Me.Label3.Top = 0.226!
        Me.Label3.Width = 0.75!
        '
        'Label4
        '
        Me.Label4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label4.Height = 0.18!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 9.292001!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali"& _
            "gn: middle; ddo-char-set: 1"
        Me.Label4.Tag = "heading"
        Me.Label4.Text = "% Comp"
        Me.Label4.Top = 0.226!
        Me.Label4.Width = 0.72!
        '
        'Label7
        '
        Me.Label7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label7.Height = 0.18!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 6.292!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali"& _
            "gn: middle; ddo-char-set: 1"
        Me.Label7.Tag = "heading"
        Me.Label7.Text = "Start"
        Me.Label7.Top = 0.226!
        Me.Label7.Width = 0.75!
        '
        'Label8
        '
        Me.Label8.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label8.Height = 0.18!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 7.042!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali"& _
            "gn: middle; ddo-char-set: 1"
        Me.Label8.Tag = "heading"
        Me.Label8.Text = "Due"
        Me.Label8.Top = 0.226!
        Me.Label8.Width = 0.75!
        '
        'Label20
        '
        Me.Label20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label20.Height = 0.18!
        Me.Label20.HyperLink = Nothing
        Me.Label20.Left = 6.292!
        Me.Label20.Name = "Label20"
        Me.Label20.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali"& _
            "gn: middle; ddo-char-set: 1"
        Me.Label20.Tag = "heading"
        Me.Label20.Text = "Plan"
        Me.Label20.Top = 0!
        Me.Label20.Width = 1.5!
        '
        'Label21
        '
        Me.Label21.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label21.Height = 0.18!
        Me.Label21.HyperLink = Nothing
        Me.Label21.Left = 7.792!
        Me.Label21.Name = "Label21"
        Me.Label21.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali"& _
            "gn: middle; ddo-char-set: 1"
        Me.Label21.Tag = "heading"
        Me.Label21.Text = "Actual"
        Me.Label21.Top = 0!
        Me.Label21.Width = 1.5!
        '
        'Label27
        '
        Me.Label27.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label27.Height = 0.18!
        Me.Label27.HyperLink = Nothing
        Me.Label27.Left = 1.573!
        Me.Label27.Name = "Label27"
        Me.Label27.Style = "color: Black; font-size: 7pt; font-weight: bold; vertical-align: middle; ddo-char"& _
            "-set: 1"
        Me.Label27.Tag = "heading"
        Me.Label27.Text = "Summary Task"
        Me.Label27.Top = 0.226!
        Me.Label27.Width = 1.99!
        '
        'Label28
        '
        Me.Label28.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Label28.Height = 0.18!
        Me.Label28.HyperLink = Nothing
        Me.Label28.Left = 3.563!
        Me.Label28.Name = "Label28"
        Me.Label28.Style = "color: Black; font-size: 7pt; font-weight: bold; vertical-align: middle; ddo-char"& _
            "-set: 1"
        Me.Label28.Tag = "heading"
        Me.Label28.Text = "Task"
        Me.Label28.Top = 0.226!
        Me.Label28.Width = 2.729!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.01041667!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.BackColor = System.Drawing.Color.FromArgb(CType(CType(220,Byte),Integer), CType(CType(220,Byte),Integer), CType(CType(220,Byte),Integer))
        Me.GroupHeader1.ColumnLayout = false
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtAssignedName})
        Me.GroupHeader1.DataField = "UserName"
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtAssignedName
        '
        Me.txtAssignedName.DataField = "UserName"
        Me.txtAssignedName.Height = 0.1875!
        Me.txtAssignedName.Left = 0!
        Me.txtAssignedName.Name = "txtAssignedName"
        Me.txtAssignedName.OutputFormat = resources.GetString("txtAssignedName.OutputFormat")
        Me.txtAssignedName.Style = "color: Black; font-size: 8pt; font-weight: bold; text-align: left; vertical-alig"& _
            "n: middle; ddo-char-set: 1"
        Me.txtAssignedName.Text = Nothing
        Me.txtAssignedName.Top = 0!
        Me.txtAssignedName.Width = 9.292001!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0!
        Me.GroupFooter1.Name = "GroupFooter1"
        Me.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
        '
        'rptTasks_ByUser
        '
        Me.MasterReport = false
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.992751!
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-"& _
                    "size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;"& _
                    " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-"& _
                    "size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtTaskName,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtEstHrs,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field20,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field21,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field22,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field24,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Field25,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Comments1,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Comments2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtProjectName,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtSummaryTask,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.lblHeadBlank,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label2,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label3,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label4,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label7,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label8,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label20,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label21,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label27,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.Label28,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me.txtAssignedName,System.ComponentModel.ISupportInitialize).EndInit
        CType(Me,System.ComponentModel.ISupportInitialize).EndInit

    End Sub

    Private lblHeadBlank As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label20 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label21 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label27 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Label28 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private txtAssignedName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtTaskName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtEstHrs As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field24 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Field25 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Comments1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Comments2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjectName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtSummaryTask As GrapeCity.ActiveReports.SectionReportModel.TextBox

End Class
End Namespace
