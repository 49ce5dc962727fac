Namespace Reports.StandardReports
<Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptProjectSummaryScoreboardDetail
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    'NOTE: The following procedure is required by the Active Reports Designer
    'It can be modified using the Active Reports Designer.
    'Do not modify it using the code editor.
    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptProjectSummaryScoreboardDetail))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtItemLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.lblItem = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblLaborNet = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblLaborGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtGroupLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtItemLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblItem, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLaborNet, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblLaborGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGroupLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.CanShrink = True
        Me.PageHeader1.Height = 0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtItemLabel, Me.txtActualHours, Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.TextBox6, Me.TextBox8, Me.TextBox10})
        Me.Detail1.Height = 0.2!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
        '
        'txtItemLabel
        '
        Me.txtItemLabel.DataField = "Project"
        Me.txtItemLabel.Height = 0.1875!
        Me.txtItemLabel.Left = 0!
        Me.txtItemLabel.Name = "txtItemLabel"
        Me.txtItemLabel.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.txtItemLabel.Tag = "detail"
        Me.txtItemLabel.Text = Nothing
        Me.txtItemLabel.Top = 0!
        Me.txtItemLabel.Width = 2.641!
        '
        'txtActualHours
        '
        Me.txtActualHours.DataField = "Duration"
        Me.txtActualHours.Height = 0.1875!
        Me.txtActualHours.Left = 2.641!
        Me.txtActualHours.Name = "txtActualHours"
        Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
        Me.txtActualHours.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.txtActualHours.Tag = "detail"
        Me.txtActualHours.Text = Nothing
        Me.txtActualHours.Top = 0!
        Me.txtActualHours.Width = 0.52!
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "BudgetHours"
        Me.TextBox3.Height = 0.1875!
        Me.TextBox3.Left = 3.461!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.OutputFormat = resources.GetString("TextBox3.OutputFormat")
        Me.TextBox3.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox3.Tag = "detail"
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0!
        Me.TextBox3.Width = 0.8200001!
        '
        'TextBox4
        '
        Me.TextBox4.DataField = "ActualHours"
        Me.TextBox4.Height = 0.1875!
        Me.TextBox4.Left = 4.281!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.OutputFormat = resources.GetString("TextBox4.OutputFormat")
        Me.TextBox4.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox4.Tag = "detail"
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 0!
        Me.TextBox4.Width = 0.8200001!
        '
        'TextBox5
        '
        Me.TextBox5.DataField = "BudgetDollars"
        Me.TextBox5.Height = 0.1875!
        Me.TextBox5.Left = 5.101!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
        Me.TextBox5.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox5.Tag = "detail"
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 0!
        Me.TextBox5.Width = 0.8200001!
        '
        'TextBox6
        '
        Me.TextBox6.DataField = "ActualDollars"
        Me.TextBox6.Height = 0.1875!
        Me.TextBox6.Left = 5.931!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.OutputFormat = resources.GetString("TextBox6.OutputFormat")
        Me.TextBox6.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox6.Tag = "detail"
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 0!
        Me.TextBox6.Width = 0.8200001!
        '
        'TextBox8
        '
        Me.TextBox8.Height = 0.1875!
        Me.TextBox8.Left = 3.19!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.OutputFormat = resources.GetString("TextBox8.OutputFormat")
        Me.TextBox8.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
        Me.TextBox8.Tag = "detail"
        Me.TextBox8.Text = "days"
        Me.TextBox8.Top = 0!
        Me.TextBox8.Width = 0.2710001!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.lblItem, Me.lblActualHours, Me.lblLaborNet, Me.lblLaborGross, Me.TextBox1, Me.TextBox2, Me.TextBox7, Me.TextBox9})
        Me.ReportHeader1.Height = 0.6458334!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'lblItem
        '
        Me.lblItem.Height = 0.1875!
        Me.lblItem.Left = 0!
        Me.lblItem.Name = "lblItem"
        Me.lblItem.Style = "font-size: 8pt; font-weight: bold"
        Me.lblItem.Text = "Project"
        Me.lblItem.Top = 0.41!
        Me.lblItem.Width = 2.641!
        '
        'lblActualHours
        '
        Me.lblActualHours.Height = 0.19!
        Me.lblActualHours.Left = 4.281!
        Me.lblActualHours.Name = "lblActualHours"
        Me.lblActualHours.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.lblActualHours.Text = "Actual Hours"
        Me.lblActualHours.Top = 0.41!
        Me.lblActualHours.Width = 0.8200001!
        '
        'lblLaborNet
        '
        Me.lblLaborNet.Height = 0.19!
        Me.lblLaborNet.Left = 5.101!
        Me.lblLaborNet.Name = "lblLaborNet"
        Me.lblLaborNet.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.lblLaborNet.Text = "Budget Dollars"
        Me.lblLaborNet.Top = 0.41!
        Me.lblLaborNet.Width = 0.8200001!
        '
        'lblLaborGross
        '
        Me.lblLaborGross.Height = 0.19!
        Me.lblLaborGross.Left = 5.921!
        Me.lblLaborGross.Name = "lblLaborGross"
        Me.lblLaborGross.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.lblLaborGross.Text = "Actual Dollars"
        Me.lblLaborGross.Top = 0.41!
        Me.lblLaborGross.Width = 0.83!
        '
        'TextBox1
        '
        Me.TextBox1.Height = 0.19!
        Me.TextBox1.Left = 3.461!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.TextBox1.Text = "Budget Hours"
        Me.TextBox1.Top = 0.41!
        Me.TextBox1.Width = 0.8200001!
        '
        'TextBox2
        '
        Me.TextBox2.Height = 0.19!
        Me.TextBox2.Left = 2.641!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.TextBox2.Text = "Duration"
        Me.TextBox2.Top = 0.41!
        Me.TextBox2.Width = 0.8200001!
        '
        'TextBox7
        '
        Me.TextBox7.Height = 0.1875!
        Me.TextBox7.Left = 0!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.Style = "font-size: 10pt; font-weight: bold"
        Me.TextBox7.Text = "Completed Project Details"
        Me.TextBox7.Top = 0.123!
        Me.TextBox7.Width = 3.047!
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 0!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGroupLabel})
        Me.GroupHeader1.Height = 0.15625!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtGroupLabel
        '
        Me.txtGroupLabel.Height = 0.1875!
        Me.txtGroupLabel.Left = 0!
        Me.txtGroupLabel.Name = "txtGroupLabel"
        Me.txtGroupLabel.Style = "font-size: 8pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtGroupLabel.Tag = "heading"
        Me.txtGroupLabel.Text = Nothing
        Me.txtGroupLabel.Top = 0!
        Me.txtGroupLabel.Width = 7.4!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Height = 0!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'TextBox9
        '
        Me.TextBox9.Height = 0.19!
        Me.TextBox9.Left = 6.751!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.TextBox9.Text = "On Time"
        Me.TextBox9.Top = 0.407!
        Me.TextBox9.Width = 0.4780002!
        '
        'TextBox10
        '
        Me.TextBox10.DataField = "CompletedOnTime"
        Me.TextBox10.Height = 0.1875!
        Me.TextBox10.Left = 6.751!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.OutputFormat = resources.GetString("TextBox10.OutputFormat")
        Me.TextBox10.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
        Me.TextBox10.Tag = "detail"
        Me.TextBox10.Top = 0!
        Me.TextBox10.Width = 0.4780003!
        '
        'rptProjectSummaryScoreboardDetail
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.229167!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: norma" &
                    "l; font-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" &
                    "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtItemLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblItem, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLaborNet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblLaborGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGroupLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Public WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents txtGroupLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents lblItem As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblLaborNet As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents lblLaborGross As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtItemLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
