Imports System.ComponentModel
Imports DDCssLib
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Drawing
Imports System.Windows.Forms

Namespace Reports.StandardReports
''' <summary>
''' Summary description for rptActivity.
''' </summary>
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptActivity
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Public WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents CFSubReport As GrapeCity.ActiveReports.SectionReportModel.SubReport
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents txtNotes As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
        End If
        MyBase.Dispose(disposing)
    End Sub

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptActivity))
        PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CFSubReport = New GrapeCity.ActiveReports.SectionReportModel.SubReport()
        Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        txtNotes = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        CType(TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(txtNotes, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        'PageHeader1
        '
        Me.PageHeader1.CanShrink = True
        Me.PageHeader1.Height = 0.0!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1, Me.TextBox2, Me.TextBox3, Me.TextBox4, Me.TextBox5, Me.TextBox6, Me.TextBox10, Me.TextBox11, Me.TextBox12, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.CFSubReport, Me.Line1, Me.txtNotes})
        Me.Detail1.Height = 0.859!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
        '
        'TextBox1
        '
        Me.TextBox1.Height = 0.17!
        Me.TextBox1.Left = 0.104!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Tag = "detail"
        Me.TextBox1.Text = "Subject"
        Me.TextBox1.Top = 0.125!
        Me.TextBox1.Width = 1.0!
        '
        'TextBox2
        '
        Me.TextBox2.Height = 0.17!
        Me.TextBox2.Left = 3.719!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Tag = "detail"
        Me.TextBox2.Text = "Activity Date"
        Me.TextBox2.Top = 0.475!
        Me.TextBox2.Width = 1.0!
        '
        'TextBox3
        '
        Me.TextBox3.Height = 0.17!
        Me.TextBox3.Left = 0.104!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Tag = "detail"
        Me.TextBox3.Text = "Assigned To"
        Me.TextBox3.Top = 0.295!
        Me.TextBox3.Width = 1.0!
        '
        'TextBox4
        '
        Me.TextBox4.Height = 0.17!
        Me.TextBox4.Left = 0.104!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Tag = "detail"
        Me.TextBox4.Text = "Originator"
        Me.TextBox4.Top = 0.475!
        Me.TextBox4.Width = 1.0!
        '
        'TextBox5
        '
        Me.TextBox5.Height = 0.17!
        Me.TextBox5.Left = 3.719!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Tag = "detail"
        Me.TextBox5.Text = "Project Number"
        Me.TextBox5.Top = 0.125!
        Me.TextBox5.Width = 1.0!
        '
        'TextBox6
        '
        Me.TextBox6.Height = 0.17!
        Me.TextBox6.Left = 3.719!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.Tag = "detail"
        Me.TextBox6.Text = "Task"
        Me.TextBox6.Top = 0.295!
        Me.TextBox6.Width = 1.0!
        '
        'TextBox10
        '
        Me.TextBox10.DataField = "Subject"
        Me.TextBox10.Height = 0.17!
        Me.TextBox10.Left = 1.156!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.TextBox10.Tag = "detail"
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 0.125!
        Me.TextBox10.Width = 2.42!
        '
        'TextBox11
        '
        Me.TextBox11.DataField = "ActivityDate"
        Me.TextBox11.Height = 0.17!
        Me.TextBox11.Left = 4.771!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.OutputFormat = resources.GetString("TextBox11.OutputFormat")
        Me.TextBox11.Style = "font-size: 8.25pt; white-space: nowrap; ddo-char-set: 0"
        Me.TextBox11.Tag = "detail"
        Me.TextBox11.Text = Nothing
        Me.TextBox11.Top = 0.475!
        Me.TextBox11.Width = 2.42!
        '
        'TextBox12
        '
        Me.TextBox12.DataField = "AssignedTo"
        Me.TextBox12.Height = 0.17!
        Me.TextBox12.Left = 1.156!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "font-size: 8.25pt; white-space: nowrap; ddo-char-set: 0"
        Me.TextBox12.Tag = "detail"
        Me.TextBox12.Text = Nothing
        Me.TextBox12.Top = 0.295!
        Me.TextBox12.Width = 2.42!
        '
        'TextBox13
        '
        Me.TextBox13.DataField = "Author"
        Me.TextBox13.Height = 0.17!
        Me.TextBox13.Left = 1.156!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "font-size: 8.25pt; white-space: nowrap; ddo-char-set: 0"
        Me.TextBox13.Tag = "detail"
        Me.TextBox13.Text = Nothing
        Me.TextBox13.Top = 0.475!
        Me.TextBox13.Width = 2.42!
        '
        'TextBox14
        '
        Me.TextBox14.DataField = "FullProjectName"
        Me.TextBox14.Height = 0.17!
        Me.TextBox14.Left = 4.771!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.TextBox14.Tag = "detail"
        Me.TextBox14.Text = Nothing
        Me.TextBox14.Top = 0.125!
        Me.TextBox14.Width = 2.66!
        '
        'TextBox15
        '
        Me.TextBox15.DataField = "FullTaskName"
        Me.TextBox15.Height = 0.17!
        Me.TextBox15.Left = 4.771!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.Style = "font-size: 8.25pt; ddo-char-set: 0"
        Me.TextBox15.Tag = "detail"
        Me.TextBox15.Text = Nothing
        Me.TextBox15.Top = 0.295!
        Me.TextBox15.Width = 2.66!
        '
        'CFSubReport
        '
        Me.CFSubReport.CloseBorder = False
        Me.CFSubReport.Height = 0.05200003!
        Me.CFSubReport.Left = 0.104!
        Me.CFSubReport.Name = "CFSubReport"
        Me.CFSubReport.Report = Nothing
        Me.CFSubReport.ReportName = "CFSubReport"
        Me.CFSubReport.Tag = "detail"
        Me.CFSubReport.Top = 0.665!
        Me.CFSubReport.Width = 7.323!
        '
        'Line1
        '
        Me.Line1.Height = 8.33869E-05!
        Me.Line1.Left = 0.052!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.737!
        Me.Line1.Width = 7.378917!
        Me.Line1.X1 = 0.052!
        Me.Line1.X2 = 7.430917!
        Me.Line1.Y1 = 0.737!
        Me.Line1.Y2 = 0.7370834!
        '
        'txtNotes
        '
        Me.txtNotes.CanShrink = True
        Me.txtNotes.DataField = "Notes"
        Me.txtNotes.Height = 0.08499999!
        Me.txtNotes.Left = 0.104!
        Me.txtNotes.Name = "txtNotes"
        Me.txtNotes.Style = "font-size: 8.25pt"
        Me.txtNotes.Tag = "detail"
        Me.txtNotes.Text = Nothing
        Me.txtNotes.Top = 0.774!
        Me.txtNotes.Width = 7.323!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.0!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0.0!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 0.04166675!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'rptActivity
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.489583!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; f" & _
            "ont-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: itali" & _
            "c", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(txtNotes, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub
End Class
End Namespace
