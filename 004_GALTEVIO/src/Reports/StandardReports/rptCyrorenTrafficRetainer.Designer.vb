Namespace Reports.StandardReports
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class rptCyrorenTrafficRetainer
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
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
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptCyrorenTrafficRetainer))
        Me.PageHeader1 = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label4 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label5 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label6 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label7 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label8 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Detail1 = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtClientProjNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtAcctMgr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCF_PM = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStartDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtCF_FP = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txt_DueDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtStatus = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursDay = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtHoursSpan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter1 = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ReportHeader1 = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter1 = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtTotalHoursDay = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalHoursSpan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtClientProjNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtAcctMgr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCF_PM, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtCF_FP, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txt_DueDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursDay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHoursSpan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalHoursDay, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalHoursSpan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'PageHeader1
        '
        Me.PageHeader1.CanShrink = True
        Me.PageHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.Label2, Me.Label3, Me.Label4, Me.Label5, Me.Label6, Me.Label7, Me.Label8})
        Me.PageHeader1.Height = 0.3083333!
        Me.PageHeader1.Name = "PageHeader1"
        '
        'Label1
        '
        Me.Label1.Height = 0.15!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.766!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 7.8pt; text-align: center; ddo-char-set: 0"
        Me.Label1.Text = "Account Manager"
        Me.Label1.Top = 0.117!
        Me.Label1.Width = 0.9580001!
        '
        'Label2
        '
        Me.Label2.Height = 0.15!
        Me.Label2.HyperLink = Nothing
        Me.Label2.Left = 1.724!
        Me.Label2.Name = "Label2"
        Me.Label2.Style = "font-size: 7.8pt; text-align: center; ddo-char-set: 0"
        Me.Label2.Text = "CF_VeraPM"
        Me.Label2.Top = 0.117!
        Me.Label2.Width = 0.7909999!
        '
        'Label3
        '
        Me.Label3.Height = 0.15!
        Me.Label3.HyperLink = Nothing
        Me.Label3.Left = 2.515!
        Me.Label3.Name = "Label3"
        Me.Label3.Style = "font-size: 7.8pt; text-align: center; ddo-char-set: 0"
        Me.Label3.Text = "Project Start Date"
        Me.Label3.Top = 0.117!
        Me.Label3.Width = 0.942!
        '
        'Label4
        '
        Me.Label4.Height = 0.15!
        Me.Label4.HyperLink = Nothing
        Me.Label4.Left = 3.457!
        Me.Label4.Name = "Label4"
        Me.Label4.Style = "font-size: 7.8pt; text-align: center; ddo-char-set: 0"
        Me.Label4.Text = "CF_FirstProof"
        Me.Label4.Top = 0.117!
        Me.Label4.Width = 0.942!
        '
        'Label5
        '
        Me.Label5.Height = 0.15!
        Me.Label5.HyperLink = Nothing
        Me.Label5.Left = 4.399!
        Me.Label5.Name = "Label5"
        Me.Label5.Style = "font-size: 7.8pt; text-align: center; ddo-char-set: 0"
        Me.Label5.Text = "Project Due Date"
        Me.Label5.Top = 0.117!
        Me.Label5.Width = 0.942!
        '
        'Label6
        '
        Me.Label6.Height = 0.15!
        Me.Label6.HyperLink = Nothing
        Me.Label6.Left = 5.341!
        Me.Label6.Name = "Label6"
        Me.Label6.Style = "font-size: 7.8pt; text-align: center; ddo-char-set: 0"
        Me.Label6.Text = "Project Status"
        Me.Label6.Top = 0.117!
        Me.Label6.Width = 0.8260003!
        '
        'Label7
        '
        Me.Label7.Height = 0.15!
        Me.Label7.HyperLink = Nothing
        Me.Label7.Left = 6.167!
        Me.Label7.Name = "Label7"
        Me.Label7.Style = "font-size: 7.8pt; text-align: center; ddo-char-set: 0"
        Me.Label7.Text = "Actual Hours"
        Me.Label7.Top = 0.117!
        Me.Label7.Width = 0.826!
        '
        'Label8
        '
        Me.Label8.Height = 0.267!
        Me.Label8.HyperLink = Nothing
        Me.Label8.Left = 6.993001!
        Me.Label8.Name = "Label8"
        Me.Label8.Style = "font-size: 7.8pt; text-align: center; ddo-char-set: 0"
        Me.Label8.Text = "Accumulative Hours"
        Me.Label8.Top = 0.0!
        Me.Label8.Width = 0.826!
        '
        'Detail1
        '
        Me.Detail1.ColumnSpacing = 0.0!
        Me.Detail1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtClientProjNbr, Me.txtAcctMgr, Me.txtCF_PM, Me.txtStartDate, Me.txtCF_FP, Me.txt_DueDate, Me.txtStatus, Me.txtHoursDay, Me.txtHoursSpan})
        Me.Detail1.Height = 0.4354167!
        Me.Detail1.KeepTogether = True
        Me.Detail1.Name = "Detail1"
        '
        'txtClientProjNbr
        '
        Me.txtClientProjNbr.DataField = "ClientProjectNumber"
        Me.txtClientProjNbr.Height = 0.15!
        Me.txtClientProjNbr.Left = 0.0!
        Me.txtClientProjNbr.Name = "txtClientProjNbr"
        Me.txtClientProjNbr.Style = "background-color: LightGrey; font-size: 7.8pt; vertical-align: middle; ddo-char-" & _
    "set: 0"
        Me.txtClientProjNbr.Text = Nothing
        Me.txtClientProjNbr.Top = 0.0!
        Me.txtClientProjNbr.Width = 7.819!
        '
        'txtAcctMgr
        '
        Me.txtAcctMgr.DataField = "AccountManager"
        Me.txtAcctMgr.Height = 0.15!
        Me.txtAcctMgr.Left = 0.7700001!
        Me.txtAcctMgr.Name = "txtAcctMgr"
        Me.txtAcctMgr.Style = "font-size: 7.8pt; vertical-align: middle; ddo-char-set: 0"
        Me.txtAcctMgr.Text = Nothing
        Me.txtAcctMgr.Top = 0.225!
        Me.txtAcctMgr.Width = 0.96!
        '
        'txtCF_PM
        '
        Me.txtCF_PM.DataField = "CF_VeraPM"
        Me.txtCF_PM.Height = 0.15!
        Me.txtCF_PM.Left = 1.73!
        Me.txtCF_PM.Name = "txtCF_PM"
        Me.txtCF_PM.Style = "font-size: 7.8pt; vertical-align: middle; ddo-char-set: 0"
        Me.txtCF_PM.Text = Nothing
        Me.txtCF_PM.Top = 0.225!
        Me.txtCF_PM.Width = 0.79!
        '
        'txtStartDate
        '
        Me.txtStartDate.DataField = "ProjectStartDate"
        Me.txtStartDate.Height = 0.15!
        Me.txtStartDate.Left = 2.521!
        Me.txtStartDate.Name = "txtStartDate"
        Me.txtStartDate.OutputFormat = resources.GetString("txtStartDate.OutputFormat")
        Me.txtStartDate.Style = "font-size: 7.8pt; text-align: center; vertical-align: middle; ddo-char-set: 0"
        Me.txtStartDate.Text = Nothing
        Me.txtStartDate.Top = 0.225!
        Me.txtStartDate.Width = 0.94!
        '
        'txtCF_FP
        '
        Me.txtCF_FP.DataField = "CF_FirstProof"
        Me.txtCF_FP.Height = 0.15!
        Me.txtCF_FP.Left = 3.461!
        Me.txtCF_FP.Name = "txtCF_FP"
        Me.txtCF_FP.OutputFormat = resources.GetString("txtCF_FP.OutputFormat")
        Me.txtCF_FP.Style = "font-size: 7.8pt; text-align: center; vertical-align: middle; ddo-char-set: 0"
        Me.txtCF_FP.Text = Nothing
        Me.txtCF_FP.Top = 0.225!
        Me.txtCF_FP.Width = 0.94!
        '
        'txt_DueDate
        '
        Me.txt_DueDate.DataField = "ProjectDueDate"
        Me.txt_DueDate.Height = 0.15!
        Me.txt_DueDate.Left = 4.401!
        Me.txt_DueDate.Name = "txt_DueDate"
        Me.txt_DueDate.OutputFormat = resources.GetString("txt_DueDate.OutputFormat")
        Me.txt_DueDate.Style = "font-size: 7.8pt; text-align: center; vertical-align: middle; ddo-char-set: 0"
        Me.txt_DueDate.Text = Nothing
        Me.txt_DueDate.Top = 0.225!
        Me.txt_DueDate.Width = 0.94!
        '
        'txtStatus
        '
        Me.txtStatus.DataField = "ProjectStatus"
        Me.txtStatus.Height = 0.15!
        Me.txtStatus.Left = 5.341!
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.Style = "font-size: 7.8pt; vertical-align: middle; ddo-char-set: 0"
        Me.txtStatus.Text = Nothing
        Me.txtStatus.Top = 0.225!
        Me.txtStatus.Width = 0.83!
        '
        'txtHoursDay
        '
        Me.txtHoursDay.DataField = "HoursWorkedDay"
        Me.txtHoursDay.Height = 0.15!
        Me.txtHoursDay.Left = 6.171!
        Me.txtHoursDay.Name = "txtHoursDay"
        Me.txtHoursDay.OutputFormat = resources.GetString("txtHoursDay.OutputFormat")
        Me.txtHoursDay.Style = "font-size: 7.8pt; text-align: right; vertical-align: middle; ddo-char-set: 0"
        Me.txtHoursDay.Text = Nothing
        Me.txtHoursDay.Top = 0.225!
        Me.txtHoursDay.Width = 0.83!
        '
        'txtHoursSpan
        '
        Me.txtHoursSpan.DataField = "HoursWorkedSpan"
        Me.txtHoursSpan.Height = 0.15!
        Me.txtHoursSpan.Left = 6.995!
        Me.txtHoursSpan.Name = "txtHoursSpan"
        Me.txtHoursSpan.OutputFormat = resources.GetString("txtHoursSpan.OutputFormat")
        Me.txtHoursSpan.Style = "font-size: 7.8pt; text-align: right; vertical-align: middle; ddo-char-set: 0"
        Me.txtHoursSpan.Text = Nothing
        Me.txtHoursSpan.Top = 0.225!
        Me.txtHoursSpan.Width = 0.83!
        '
        'PageFooter1
        '
        Me.PageFooter1.Height = 0.01666665!
        Me.PageFooter1.Name = "PageFooter1"
        '
        'ReportHeader1
        '
        Me.ReportHeader1.Height = 0.01666673!
        Me.ReportHeader1.Name = "ReportHeader1"
        '
        'ReportFooter1
        '
        Me.ReportFooter1.Height = 0.0!
        Me.ReportFooter1.Name = "ReportFooter1"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Height = 0.00833334!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtTotalHoursDay, Me.txtTotalHoursSpan, Me.Line1, Me.Line2, Me.Line3, Me.TextBox1, Me.TextBox2})
        Me.GroupFooter1.Height = 0.7086667!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtTotalHoursDay
        '
        Me.txtTotalHoursDay.DataField = "HoursWorkedDay"
        Me.txtTotalHoursDay.Height = 0.15!
        Me.txtTotalHoursDay.Left = 6.177001!
        Me.txtTotalHoursDay.Name = "txtTotalHoursDay"
        Me.txtTotalHoursDay.OutputFormat = resources.GetString("txtTotalHoursDay.OutputFormat")
        Me.txtTotalHoursDay.Style = "font-size: 7.8pt; text-align: right; vertical-align: bottom; ddo-char-set: 0"
        Me.txtTotalHoursDay.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTotalHoursDay.Text = Nothing
        Me.txtTotalHoursDay.Top = 0.1!
        Me.txtTotalHoursDay.Width = 0.83!
        '
        'txtTotalHoursSpan
        '
        Me.txtTotalHoursSpan.DataField = "HoursWorkedSpan"
        Me.txtTotalHoursSpan.Height = 0.15!
        Me.txtTotalHoursSpan.Left = 7.001!
        Me.txtTotalHoursSpan.Name = "txtTotalHoursSpan"
        Me.txtTotalHoursSpan.OutputFormat = resources.GetString("txtTotalHoursSpan.OutputFormat")
        Me.txtTotalHoursSpan.Style = "font-size: 7.8pt; text-align: right; vertical-align: bottom; ddo-char-set: 0"
        Me.txtTotalHoursSpan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTotalHoursSpan.Text = Nothing
        Me.txtTotalHoursSpan.Top = 0.1!
        Me.txtTotalHoursSpan.Width = 0.83!
        '
        'Line1
        '
        Me.Line1.Height = 0.003999986!
        Me.Line1.Left = 0.77!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.096!
        Me.Line1.Width = 7.065001!
        Me.Line1.X1 = 0.77!
        Me.Line1.X2 = 7.835001!
        Me.Line1.Y1 = 0.096!
        Me.Line1.Y2 = 0.09999999!
        '
        'Line2
        '
        Me.Line2.Height = 0.001000017!
        Me.Line2.Left = 0.766!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.359!
        Me.Line2.Width = 7.065!
        Me.Line2.X1 = 0.766!
        Me.Line2.X2 = 7.831!
        Me.Line2.Y1 = 0.36!
        Me.Line2.Y2 = 0.359!
        '
        'Line3
        '
        Me.Line3.Height = 0.002000004!
        Me.Line3.Left = 0.766!
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.306!
        Me.Line3.Width = 7.064!
        Me.Line3.X1 = 0.766!
        Me.Line3.X2 = 7.83!
        Me.Line3.Y1 = 0.306!
        Me.Line3.Y2 = 0.308!
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "HoursWorkedSpan"
        Me.TextBox1.Height = 0.15!
        Me.TextBox1.Left = 7.001!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
        Me.TextBox1.Style = "font-size: 7.8pt; text-align: right; vertical-align: bottom; ddo-char-set: 0"
        Me.TextBox1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.1!
        Me.TextBox1.Width = 0.83!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "HoursWorkedDay"
        Me.TextBox2.Height = 0.15!
        Me.TextBox2.Left = 6.177002!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "font-size: 7.8pt; text-align: right; vertical-align: bottom; ddo-char-set: 0"
        Me.TextBox2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.1!
        Me.TextBox2.Width = 0.83!
        '
        'rptCyrorenTrafficRetainer
        '
        Me.MasterReport = False
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.92675!
        Me.Sections.Add(Me.ReportHeader1)
        Me.Sections.Add(Me.PageHeader1)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail1)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter1)
        Me.Sections.Add(Me.ReportFooter1)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: norma" & _
                    "l; font-size: 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: ita" & _
                    "lic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtClientProjNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtAcctMgr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCF_PM, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtCF_FP, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txt_DueDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtStatus, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursDay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHoursSpan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalHoursDay, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalHoursSpan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Public WithEvents Detail1 As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents PageHeader1 As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents PageFooter1 As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Friend WithEvents ReportHeader1 As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Friend WithEvents ReportFooter1 As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label2 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label3 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label4 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label5 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label6 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label7 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents Label8 As GrapeCity.ActiveReports.SectionReportModel.Label
    Private WithEvents txtClientProjNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtAcctMgr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCF_PM As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtStartDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtCF_FP As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txt_DueDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtStatus As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtHoursDay As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtHoursSpan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents txtTotalHoursDay As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtTotalHoursSpan As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents Line2 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents Line3 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
End Class
End Namespace
