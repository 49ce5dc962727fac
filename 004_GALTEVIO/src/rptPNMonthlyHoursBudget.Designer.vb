<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class rptPNMonthlyHoursBudget
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox29 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox30 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox31 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox32 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox33 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox34 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox35 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox39 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Label1 As GrapeCity.ActiveReports.SectionReportModel.Label
    Public WithEvents txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox41 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox42 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox43 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox44 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox45 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMonth12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox60 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox61 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox62 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox63 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents Line1 As GrapeCity.ActiveReports.SectionReportModel.Line
    Private WithEvents TextBox64 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox65 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    Public Sub New()
        MyBase.New()
        InitializeComponent()
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.  
    'Do not modify it using the code editor.
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptPNMonthlyHoursBudget))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox28 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox29 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox30 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox35 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtConditions = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox43 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox45 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtMonth12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox60 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox61 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox62 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox63 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.TextBox64 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox65 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.txtPageNumber = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPageCount = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label18 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.Label19 = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.txtDatePrinted = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtGH1Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Month122 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month42 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month52 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month62 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month72 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month82 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month92 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month102 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month112 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ProjectTotal2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OOP2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month123 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Pieces2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox32 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox33 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox34 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtGH3Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Month11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month41 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month51 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month61 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month71 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month81 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month91 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month101 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month111 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Month121 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ProjectTotal1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OOP1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Pieces1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF3Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox41, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox43, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMonth12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox60, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox61, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox62, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox63, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox64, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox65, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGH1Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month122, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month42, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month52, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month62, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month72, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month82, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month92, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month102, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month112, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectTotal2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OOP2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month123, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pieces2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGH3Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month41, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month51, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month61, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month71, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month81, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month91, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month101, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month111, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Month121, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ProjectTotal1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OOP1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Pieces1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF3Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox3, Me.TextBox5, Me.TextBox8, Me.TextBox9, Me.TextBox10, Me.TextBox11, Me.TextBox12, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox16, Me.TextBox17, Me.TextBox18, Me.TextBox19, Me.TextBox20, Me.TextBox21, Me.TextBox22, Me.TextBox28, Me.TextBox2, Me.TextBox29, Me.TextBox30, Me.TextBox35, Me.TextBox39})
        Me.Detail.Height = 0.15625!
        Me.Detail.Name = "Detail"
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "Month1"
        Me.TextBox3.Height = 0.125!
        Me.TextBox3.Left = 5.268003!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.OutputFormat = resources.GetString("TextBox3.OutputFormat")
        Me.TextBox3.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0.0!
        Me.TextBox3.Width = 0.4375!
        '
        'TextBox5
        '
        Me.TextBox5.DataField = "Active"
        Me.TextBox5.Height = 0.125!
        Me.TextBox5.Left = 4.61!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
        Me.TextBox5.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 0.0!
        Me.TextBox5.Width = 0.6560001!
        '
        'TextBox8
        '
        Me.TextBox8.DataField = "ProjectName"
        Me.TextBox8.Height = 0.125!
        Me.TextBox8.Left = 0.75!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.OutputFormat = resources.GetString("TextBox8.OutputFormat")
        Me.TextBox8.Style = "font-size: 7pt; text-align: left; white-space: nowrap; ddo-char-set: 1"
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 0.0!
        Me.TextBox8.Width = 2.36!
        '
        'TextBox9
        '
        Me.TextBox9.DataField = "OOP"
        Me.TextBox9.Height = 0.125!
        Me.TextBox9.Left = 13.61902!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.OutputFormat = resources.GetString("TextBox9.OutputFormat")
        Me.TextBox9.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox9.Text = Nothing
        Me.TextBox9.Top = 0.0!
        Me.TextBox9.Width = 0.8!
        '
        'TextBox10
        '
        Me.TextBox10.DataField = "ProjectNumber"
        Me.TextBox10.Height = 0.125!
        Me.TextBox10.Left = 0.01041669!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.OutputFormat = resources.GetString("TextBox10.OutputFormat")
        Me.TextBox10.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox10.Text = Nothing
        Me.TextBox10.Top = 0.0!
        Me.TextBox10.Width = 0.75!
        '
        'TextBox11
        '
        Me.TextBox11.DataField = "ProjectTotal"
        Me.TextBox11.Height = 0.125!
        Me.TextBox11.Left = 10.51902!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.OutputFormat = resources.GetString("TextBox11.OutputFormat")
        Me.TextBox11.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox11.Text = Nothing
        Me.TextBox11.Top = 0.0!
        Me.TextBox11.Width = 0.625!
        '
        'TextBox12
        '
        Me.TextBox12.DataField = "Month12"
        Me.TextBox12.Height = 0.125!
        Me.TextBox12.Left = 10.08102!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.OutputFormat = resources.GetString("TextBox12.OutputFormat")
        Me.TextBox12.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox12.Text = Nothing
        Me.TextBox12.Top = 0.0!
        Me.TextBox12.Width = 0.4375!
        '
        'TextBox13
        '
        Me.TextBox13.DataField = "Month2"
        Me.TextBox13.Height = 0.125!
        Me.TextBox13.Left = 5.705003!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.OutputFormat = resources.GetString("TextBox13.OutputFormat")
        Me.TextBox13.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox13.Text = Nothing
        Me.TextBox13.Top = 0.0!
        Me.TextBox13.Width = 0.4375!
        '
        'TextBox14
        '
        Me.TextBox14.DataField = "Month3"
        Me.TextBox14.Height = 0.125!
        Me.TextBox14.Left = 6.143003!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.OutputFormat = resources.GetString("TextBox14.OutputFormat")
        Me.TextBox14.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox14.Text = Nothing
        Me.TextBox14.Top = 0.0!
        Me.TextBox14.Width = 0.4375!
        '
        'TextBox15
        '
        Me.TextBox15.DataField = "Month4"
        Me.TextBox15.Height = 0.125!
        Me.TextBox15.Left = 6.580003!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.OutputFormat = resources.GetString("TextBox15.OutputFormat")
        Me.TextBox15.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox15.Text = Nothing
        Me.TextBox15.Top = 0.0!
        Me.TextBox15.Width = 0.4375!
        '
        'TextBox16
        '
        Me.TextBox16.DataField = "Month5"
        Me.TextBox16.Height = 0.125!
        Me.TextBox16.Left = 7.018003!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.OutputFormat = resources.GetString("TextBox16.OutputFormat")
        Me.TextBox16.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox16.Text = Nothing
        Me.TextBox16.Top = 0.0!
        Me.TextBox16.Width = 0.4375!
        '
        'TextBox17
        '
        Me.TextBox17.DataField = "Month6"
        Me.TextBox17.Height = 0.125!
        Me.TextBox17.Left = 7.455003!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.OutputFormat = resources.GetString("TextBox17.OutputFormat")
        Me.TextBox17.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox17.Text = Nothing
        Me.TextBox17.Top = 0.0!
        Me.TextBox17.Width = 0.4375!
        '
        'TextBox18
        '
        Me.TextBox18.DataField = "Month7"
        Me.TextBox18.Height = 0.125!
        Me.TextBox18.Left = 7.893003!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.OutputFormat = resources.GetString("TextBox18.OutputFormat")
        Me.TextBox18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox18.Text = Nothing
        Me.TextBox18.Top = 0.0!
        Me.TextBox18.Width = 0.4375!
        '
        'TextBox19
        '
        Me.TextBox19.DataField = "Month11"
        Me.TextBox19.Height = 0.125!
        Me.TextBox19.Left = 9.643017!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.OutputFormat = resources.GetString("TextBox19.OutputFormat")
        Me.TextBox19.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox19.Text = Nothing
        Me.TextBox19.Top = 0.0!
        Me.TextBox19.Width = 0.4375!
        '
        'TextBox20
        '
        Me.TextBox20.DataField = "Month9"
        Me.TextBox20.Height = 0.125!
        Me.TextBox20.Left = 8.768017!
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.OutputFormat = resources.GetString("TextBox20.OutputFormat")
        Me.TextBox20.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox20.Text = Nothing
        Me.TextBox20.Top = 0.0!
        Me.TextBox20.Width = 0.4375!
        '
        'TextBox21
        '
        Me.TextBox21.DataField = "Month8"
        Me.TextBox21.Height = 0.125!
        Me.TextBox21.Left = 8.330009!
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.OutputFormat = resources.GetString("TextBox21.OutputFormat")
        Me.TextBox21.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox21.Text = Nothing
        Me.TextBox21.Top = 0.0!
        Me.TextBox21.Width = 0.4375!
        '
        'TextBox22
        '
        Me.TextBox22.DataField = "Month10"
        Me.TextBox22.Height = 0.125!
        Me.TextBox22.Left = 9.206017!
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.OutputFormat = resources.GetString("TextBox22.OutputFormat")
        Me.TextBox22.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox22.Text = Nothing
        Me.TextBox22.Top = 0.0!
        Me.TextBox22.Width = 0.4375!
        '
        'TextBox28
        '
        Me.TextBox28.DataField = "TotalGrossLabor"
        Me.TextBox28.Height = 0.125!
        Me.TextBox28.Left = 11.14402!
        Me.TextBox28.Name = "TextBox28"
        Me.TextBox28.OutputFormat = resources.GetString("TextBox28.OutputFormat")
        Me.TextBox28.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox28.Text = Nothing
        Me.TextBox28.Top = 0.0!
        Me.TextBox28.Width = 0.875!
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "EstLabor"
        Me.TextBox2.Height = 0.125!
        Me.TextBox2.Left = 12.01902!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.OutputFormat = resources.GetString("TextBox2.OutputFormat")
        Me.TextBox2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.0!
        Me.TextBox2.Width = 0.8!
        '
        'TextBox29
        '
        Me.TextBox29.DataField = "EstOOP"
        Me.TextBox29.Height = 0.125!
        Me.TextBox29.Left = 12.81902!
        Me.TextBox29.Name = "TextBox29"
        Me.TextBox29.OutputFormat = resources.GetString("TextBox29.OutputFormat")
        Me.TextBox29.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox29.Text = Nothing
        Me.TextBox29.Top = 0.0!
        Me.TextBox29.Width = 0.8!
        '
        'TextBox30
        '
        Me.TextBox30.DataField = "AdvanceBilledOpen"
        Me.TextBox30.Height = 0.125!
        Me.TextBox30.Left = 14.41902!
        Me.TextBox30.Name = "TextBox30"
        Me.TextBox30.OutputFormat = resources.GetString("TextBox30.OutputFormat")
        Me.TextBox30.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox30.Text = Nothing
        Me.TextBox30.Top = 0.0!
        Me.TextBox30.Width = 0.8!
        '
        'TextBox35
        '
        Me.TextBox35.DataField = "ClientProjectNumber"
        Me.TextBox35.Height = 0.125!
        Me.TextBox35.Left = 3.11!
        Me.TextBox35.Name = "TextBox35"
        Me.TextBox35.OutputFormat = resources.GetString("TextBox35.OutputFormat")
        Me.TextBox35.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox35.Text = Nothing
        Me.TextBox35.Top = 0.0!
        Me.TextBox35.Width = 0.7500001!
        '
        'TextBox39
        '
        Me.TextBox39.DataField = "ProjectTypeName"
        Me.TextBox39.Height = 0.125!
        Me.TextBox39.Left = 3.86!
        Me.TextBox39.Name = "TextBox39"
        Me.TextBox39.OutputFormat = resources.GetString("TextBox39.OutputFormat")
        Me.TextBox39.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox39.Text = Nothing
        Me.TextBox39.Top = 0.0!
        Me.TextBox39.Width = 0.75!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Name = "ReportFooter"
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Label1, Me.txtConditions, Me.TextBox41, Me.TextBox42, Me.TextBox43, Me.TextBox44, Me.TextBox45, Me.txtMonth1, Me.txtMonth2, Me.txtMonth3, Me.txtMonth4, Me.txtMonth5, Me.txtMonth6, Me.txtMonth7, Me.txtMonth8, Me.txtMonth9, Me.txtMonth10, Me.txtMonth11, Me.txtMonth12, Me.TextBox60, Me.TextBox61, Me.TextBox62, Me.TextBox63, Me.Line1, Me.TextBox64, Me.TextBox65})
        Me.PageHeader.Height = 0.7048611!
        Me.PageHeader.Name = "PageHeader"
        '
        'Label1
        '
        Me.Label1.Height = 0.25!
        Me.Label1.HyperLink = Nothing
        Me.Label1.Left = 0.005000114!
        Me.Label1.Name = "Label1"
        Me.Label1.Style = "font-size: 12pt; font-weight: bold"
        Me.Label1.Text = ""
        Me.Label1.Top = 0.0!
        Me.Label1.Width = 4.953!
        '
        'txtConditions
        '
        Me.txtConditions.CanShrink = True
        Me.txtConditions.Height = 0.25!
        Me.txtConditions.Left = 4.958!
        Me.txtConditions.Name = "txtConditions"
        Me.txtConditions.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtConditions.Text = Nothing
        Me.txtConditions.Top = 0.0!
        Me.txtConditions.Width = 10.266!
        '
        'TextBox41
        '
        Me.TextBox41.Height = 0.15625!
        Me.TextBox41.Left = 14.42402!
        Me.TextBox41.Name = "TextBox41"
        Me.TextBox41.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox41.Text = "ADV"
        Me.TextBox41.Top = 0.437!
        Me.TextBox41.Width = 0.8!
        '
        'TextBox42
        '
        Me.TextBox42.Height = 0.15625!
        Me.TextBox42.Left = 0.0154168!
        Me.TextBox42.Name = "TextBox42"
        Me.TextBox42.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox42.Text = "Project #"
        Me.TextBox42.Top = 0.4375!
        Me.TextBox42.Width = 0.75!
        '
        'TextBox43
        '
        Me.TextBox43.Height = 0.15625!
        Me.TextBox43.Left = 0.7550001!
        Me.TextBox43.Name = "TextBox43"
        Me.TextBox43.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox43.Text = "Project Name"
        Me.TextBox43.Top = 0.4375!
        Me.TextBox43.Width = 2.36!
        '
        'TextBox44
        '
        Me.TextBox44.Height = 0.15625!
        Me.TextBox44.Left = 11.14902!
        Me.TextBox44.Name = "TextBox44"
        Me.TextBox44.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox44.Text = "Total Time Cost"
        Me.TextBox44.Top = 0.437!
        Me.TextBox44.Width = 0.875!
        '
        'TextBox45
        '
        Me.TextBox45.Height = 0.15625!
        Me.TextBox45.Left = 4.615!
        Me.TextBox45.Name = "TextBox45"
        Me.TextBox45.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox45.Text = "Open/Close"
        Me.TextBox45.Top = 0.437!
        Me.TextBox45.Width = 0.65625!
        '
        'txtMonth1
        '
        Me.txtMonth1.Height = 0.15625!
        Me.txtMonth1.Left = 5.273003!
        Me.txtMonth1.Name = "txtMonth1"
        Me.txtMonth1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth1.Text = "Jan"
        Me.txtMonth1.Top = 0.437!
        Me.txtMonth1.Width = 0.4375!
        '
        'txtMonth2
        '
        Me.txtMonth2.Height = 0.15625!
        Me.txtMonth2.Left = 5.710003!
        Me.txtMonth2.Name = "txtMonth2"
        Me.txtMonth2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth2.Text = "Jan"
        Me.txtMonth2.Top = 0.437!
        Me.txtMonth2.Width = 0.4375!
        '
        'txtMonth3
        '
        Me.txtMonth3.Height = 0.15625!
        Me.txtMonth3.Left = 6.148003!
        Me.txtMonth3.Name = "txtMonth3"
        Me.txtMonth3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth3.Text = "Jan"
        Me.txtMonth3.Top = 0.437!
        Me.txtMonth3.Width = 0.4375!
        '
        'txtMonth4
        '
        Me.txtMonth4.Height = 0.15625!
        Me.txtMonth4.Left = 6.585003!
        Me.txtMonth4.Name = "txtMonth4"
        Me.txtMonth4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth4.Text = "Jan"
        Me.txtMonth4.Top = 0.437!
        Me.txtMonth4.Width = 0.4375!
        '
        'txtMonth5
        '
        Me.txtMonth5.Height = 0.15625!
        Me.txtMonth5.Left = 7.023!
        Me.txtMonth5.Name = "txtMonth5"
        Me.txtMonth5.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth5.Text = "Jan"
        Me.txtMonth5.Top = 0.437!
        Me.txtMonth5.Width = 0.4375!
        '
        'txtMonth6
        '
        Me.txtMonth6.Height = 0.15625!
        Me.txtMonth6.Left = 7.46!
        Me.txtMonth6.Name = "txtMonth6"
        Me.txtMonth6.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth6.Text = "Jan"
        Me.txtMonth6.Top = 0.437!
        Me.txtMonth6.Width = 0.4375!
        '
        'txtMonth7
        '
        Me.txtMonth7.Height = 0.15625!
        Me.txtMonth7.Left = 7.898!
        Me.txtMonth7.Name = "txtMonth7"
        Me.txtMonth7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth7.Text = "Jan"
        Me.txtMonth7.Top = 0.437!
        Me.txtMonth7.Width = 0.4375!
        '
        'txtMonth8
        '
        Me.txtMonth8.Height = 0.15625!
        Me.txtMonth8.Left = 8.336007!
        Me.txtMonth8.Name = "txtMonth8"
        Me.txtMonth8.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth8.Text = "Jan"
        Me.txtMonth8.Top = 0.437!
        Me.txtMonth8.Width = 0.4375!
        '
        'txtMonth9
        '
        Me.txtMonth9.Height = 0.15625!
        Me.txtMonth9.Left = 8.773014!
        Me.txtMonth9.Name = "txtMonth9"
        Me.txtMonth9.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth9.Text = "Jan"
        Me.txtMonth9.Top = 0.437!
        Me.txtMonth9.Width = 0.4375!
        '
        'txtMonth10
        '
        Me.txtMonth10.Height = 0.15625!
        Me.txtMonth10.Left = 9.211014!
        Me.txtMonth10.Name = "txtMonth10"
        Me.txtMonth10.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth10.Text = "Jan"
        Me.txtMonth10.Top = 0.437!
        Me.txtMonth10.Width = 0.4375!
        '
        'txtMonth11
        '
        Me.txtMonth11.Height = 0.15625!
        Me.txtMonth11.Left = 9.648014!
        Me.txtMonth11.Name = "txtMonth11"
        Me.txtMonth11.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth11.Text = "Jan"
        Me.txtMonth11.Top = 0.437!
        Me.txtMonth11.Width = 0.4375!
        '
        'txtMonth12
        '
        Me.txtMonth12.Height = 0.15625!
        Me.txtMonth12.Left = 10.08602!
        Me.txtMonth12.Name = "txtMonth12"
        Me.txtMonth12.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtMonth12.Text = "Jan"
        Me.txtMonth12.Top = 0.437!
        Me.txtMonth12.Width = 0.4375!
        '
        'TextBox60
        '
        Me.TextBox60.Height = 0.15625!
        Me.TextBox60.Left = 10.52402!
        Me.TextBox60.Name = "TextBox60"
        Me.TextBox60.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox60.Text = "Total Hrs"
        Me.TextBox60.Top = 0.437!
        Me.TextBox60.Width = 0.625!
        '
        'TextBox61
        '
        Me.TextBox61.Height = 0.15625!
        Me.TextBox61.Left = 13.62402!
        Me.TextBox61.Name = "TextBox61"
        Me.TextBox61.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox61.Text = "OOP"
        Me.TextBox61.Top = 0.437!
        Me.TextBox61.Width = 0.8!
        '
        'TextBox62
        '
        Me.TextBox62.Height = 0.15625!
        Me.TextBox62.Left = 12.82402!
        Me.TextBox62.Name = "TextBox62"
        Me.TextBox62.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox62.Text = "Est OOP"
        Me.TextBox62.Top = 0.437!
        Me.TextBox62.Width = 0.8!
        '
        'TextBox63
        '
        Me.TextBox63.Height = 0.15625!
        Me.TextBox63.Left = 12.02302!
        Me.TextBox63.Name = "TextBox63"
        Me.TextBox63.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox63.Text = "Est Time"
        Me.TextBox63.Top = 0.437!
        Me.TextBox63.Width = 0.8!
        '
        'Line1
        '
        Me.Line1.Height = 0.0!
        Me.Line1.Left = 0.005000114!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.625!
        Me.Line1.Width = 15.24!
        Me.Line1.X1 = 0.005000114!
        Me.Line1.X2 = 15.245!
        Me.Line1.Y1 = 0.625!
        Me.Line1.Y2 = 0.625!
        '
        'TextBox64
        '
        Me.TextBox64.Height = 0.15625!
        Me.TextBox64.Left = 3.115!
        Me.TextBox64.Name = "TextBox64"
        Me.TextBox64.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox64.Text = "Client Project #"
        Me.TextBox64.Top = 0.437!
        Me.TextBox64.Width = 0.75!
        '
        'TextBox65
        '
        Me.TextBox65.Height = 0.15625!
        Me.TextBox65.Left = 3.865!
        Me.TextBox65.Name = "TextBox65"
        Me.TextBox65.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox65.Text = "Project Type"
        Me.TextBox65.Top = 0.441!
        Me.TextBox65.Width = 0.75!
        '
        'PageFooter
        '
        Me.PageFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPageNumber, Me.txtPageCount, Me.Label18, Me.Label19, Me.txtDatePrinted})
        Me.PageFooter.Name = "PageFooter"
        '
        'txtPageNumber
        '
        Me.txtPageNumber.Height = 0.140625!
        Me.txtPageNumber.Left = 8.017!
        Me.txtPageNumber.Name = "txtPageNumber"
        Me.txtPageNumber.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtPageNumber.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
        Me.txtPageNumber.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageNumber.Text = "#"
        Me.txtPageNumber.Top = 0.062!
        Me.txtPageNumber.Width = 0.4375!
        '
        'txtPageCount
        '
        Me.txtPageCount.Height = 0.140625!
        Me.txtPageCount.Left = 8.893001!
        Me.txtPageCount.Name = "txtPageCount"
        Me.txtPageCount.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtPageCount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.PageCount
        Me.txtPageCount.Text = "m"
        Me.txtPageCount.Top = 0.063!
        Me.txtPageCount.Width = 0.4375!
        '
        'Label18
        '
        Me.Label18.Height = 0.140625!
        Me.Label18.HyperLink = Nothing
        Me.Label18.Left = 7.579!
        Me.Label18.Name = "Label18"
        Me.Label18.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Label18.Text = "Page:"
        Me.Label18.Top = 0.062!
        Me.Label18.Width = 0.4375!
        '
        'Label19
        '
        Me.Label19.Height = 0.140625!
        Me.Label19.HyperLink = Nothing
        Me.Label19.Left = 8.456!
        Me.Label19.Name = "Label19"
        Me.Label19.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.Label19.Text = "Of"
        Me.Label19.Top = 0.062!
        Me.Label19.Width = 0.4375!
        '
        'txtDatePrinted
        '
        Me.txtDatePrinted.Height = 0.125!
        Me.txtDatePrinted.Left = 11.268!
        Me.txtDatePrinted.Name = "txtDatePrinted"
        Me.txtDatePrinted.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtDatePrinted.Text = Nothing
        Me.txtDatePrinted.Top = 0.062!
        Me.txtDatePrinted.Width = 2.401!
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGH1Label})
        Me.GroupHeader1.DataField = "ClientName"
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtGH1Label
        '
        Me.txtGH1Label.DataField = "ClientName"
        Me.txtGH1Label.Height = 0.125!
        Me.txtGH1Label.Left = 0.0!
        Me.txtGH1Label.Name = "txtGH1Label"
        Me.txtGH1Label.OutputFormat = resources.GetString("txtGH1Label.OutputFormat")
        Me.txtGH1Label.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtGH1Label.Text = Nothing
        Me.txtGH1Label.Top = 0.04166667!
        Me.txtGH1Label.Width = 15.219!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Month122, Me.Month22, Me.Month32, Me.Month42, Me.Month52, Me.Month62, Me.Month72, Me.Month82, Me.Month92, Me.Month102, Me.Month112, Me.ProjectTotal2, Me.OOP2, Me.Month123, Me.Pieces2, Me.txtGF1Label, Me.TextBox32, Me.TextBox33, Me.TextBox34})
        Me.GroupFooter1.Height = 0.2291667!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'Month122
        '
        Me.Month122.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month122.DataField = "Month1"
        Me.Month122.Height = 0.125!
        Me.Month122.Left = 5.208!
        Me.Month122.Name = "Month122"
        Me.Month122.OutputFormat = resources.GetString("Month122.OutputFormat")
        Me.Month122.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month122.SummaryGroup = "GroupHeader1"
        Me.Month122.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month122.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month122.Text = Nothing
        Me.Month122.Top = 0.063!
        Me.Month122.Width = 0.4375!
        '
        'Month22
        '
        Me.Month22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month22.DataField = "Month2"
        Me.Month22.Height = 0.125!
        Me.Month22.Left = 5.644!
        Me.Month22.Name = "Month22"
        Me.Month22.OutputFormat = resources.GetString("Month22.OutputFormat")
        Me.Month22.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month22.SummaryGroup = "GroupHeader1"
        Me.Month22.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month22.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month22.Text = Nothing
        Me.Month22.Top = 0.062!
        Me.Month22.Width = 0.4375!
        '
        'Month32
        '
        Me.Month32.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month32.DataField = "Month3"
        Me.Month32.Height = 0.125!
        Me.Month32.Left = 6.083!
        Me.Month32.Name = "Month32"
        Me.Month32.OutputFormat = resources.GetString("Month32.OutputFormat")
        Me.Month32.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month32.SummaryGroup = "GroupHeader1"
        Me.Month32.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month32.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month32.Text = Nothing
        Me.Month32.Top = 0.062!
        Me.Month32.Width = 0.4375!
        '
        'Month42
        '
        Me.Month42.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month42.DataField = "Month4"
        Me.Month42.Height = 0.125!
        Me.Month42.Left = 6.52!
        Me.Month42.Name = "Month42"
        Me.Month42.OutputFormat = resources.GetString("Month42.OutputFormat")
        Me.Month42.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month42.SummaryGroup = "GroupHeader1"
        Me.Month42.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month42.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month42.Text = Nothing
        Me.Month42.Top = 0.062!
        Me.Month42.Width = 0.4375!
        '
        'Month52
        '
        Me.Month52.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month52.DataField = "Month5"
        Me.Month52.Height = 0.125!
        Me.Month52.Left = 6.958!
        Me.Month52.Name = "Month52"
        Me.Month52.OutputFormat = resources.GetString("Month52.OutputFormat")
        Me.Month52.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month52.SummaryGroup = "GroupHeader1"
        Me.Month52.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month52.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month52.Text = Nothing
        Me.Month52.Top = 0.063!
        Me.Month52.Width = 0.4375!
        '
        'Month62
        '
        Me.Month62.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month62.DataField = "Month6"
        Me.Month62.Height = 0.125!
        Me.Month62.Left = 7.395!
        Me.Month62.Name = "Month62"
        Me.Month62.OutputFormat = resources.GetString("Month62.OutputFormat")
        Me.Month62.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month62.SummaryGroup = "GroupHeader1"
        Me.Month62.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month62.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month62.Text = Nothing
        Me.Month62.Top = 0.062!
        Me.Month62.Width = 0.4375!
        '
        'Month72
        '
        Me.Month72.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month72.DataField = "Month7"
        Me.Month72.Height = 0.125!
        Me.Month72.Left = 7.833!
        Me.Month72.Name = "Month72"
        Me.Month72.OutputFormat = resources.GetString("Month72.OutputFormat")
        Me.Month72.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month72.SummaryGroup = "GroupHeader1"
        Me.Month72.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month72.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month72.Text = Nothing
        Me.Month72.Top = 0.062!
        Me.Month72.Width = 0.4375!
        '
        'Month82
        '
        Me.Month82.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month82.DataField = "Month8"
        Me.Month82.Height = 0.125!
        Me.Month82.Left = 8.270006!
        Me.Month82.Name = "Month82"
        Me.Month82.OutputFormat = resources.GetString("Month82.OutputFormat")
        Me.Month82.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month82.SummaryGroup = "GroupHeader1"
        Me.Month82.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month82.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month82.Text = Nothing
        Me.Month82.Top = 0.062!
        Me.Month82.Width = 0.4375!
        '
        'Month92
        '
        Me.Month92.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month92.DataField = "Month9"
        Me.Month92.Height = 0.125!
        Me.Month92.Left = 8.708015!
        Me.Month92.Name = "Month92"
        Me.Month92.OutputFormat = resources.GetString("Month92.OutputFormat")
        Me.Month92.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month92.SummaryGroup = "GroupHeader1"
        Me.Month92.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month92.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month92.Text = Nothing
        Me.Month92.Top = 0.063!
        Me.Month92.Width = 0.4375!
        '
        'Month102
        '
        Me.Month102.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month102.DataField = "Month10"
        Me.Month102.Height = 0.125!
        Me.Month102.Left = 9.146015!
        Me.Month102.Name = "Month102"
        Me.Month102.OutputFormat = resources.GetString("Month102.OutputFormat")
        Me.Month102.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month102.SummaryGroup = "GroupHeader1"
        Me.Month102.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month102.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month102.Text = Nothing
        Me.Month102.Top = 0.062!
        Me.Month102.Width = 0.4375!
        '
        'Month112
        '
        Me.Month112.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month112.DataField = "Month11"
        Me.Month112.Height = 0.125!
        Me.Month112.Left = 9.583015!
        Me.Month112.Name = "Month112"
        Me.Month112.OutputFormat = resources.GetString("Month112.OutputFormat")
        Me.Month112.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month112.SummaryGroup = "GroupHeader1"
        Me.Month112.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month112.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month112.Text = Nothing
        Me.Month112.Top = 0.062!
        Me.Month112.Width = 0.4375!
        '
        'ProjectTotal2
        '
        Me.ProjectTotal2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectTotal2.DataField = "ProjectTotal"
        Me.ProjectTotal2.Height = 0.125!
        Me.ProjectTotal2.Left = 10.45901!
        Me.ProjectTotal2.Name = "ProjectTotal2"
        Me.ProjectTotal2.OutputFormat = resources.GetString("ProjectTotal2.OutputFormat")
        Me.ProjectTotal2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.ProjectTotal2.SummaryGroup = "GroupHeader1"
        Me.ProjectTotal2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.ProjectTotal2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.ProjectTotal2.Text = Nothing
        Me.ProjectTotal2.Top = 0.062!
        Me.ProjectTotal2.Width = 0.625!
        '
        'OOP2
        '
        Me.OOP2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.OOP2.DataField = "OOP"
        Me.OOP2.Height = 0.125!
        Me.OOP2.Left = 13.55902!
        Me.OOP2.Name = "OOP2"
        Me.OOP2.OutputFormat = resources.GetString("OOP2.OutputFormat")
        Me.OOP2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.OOP2.SummaryGroup = "GroupHeader1"
        Me.OOP2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.OOP2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.OOP2.Text = Nothing
        Me.OOP2.Top = 0.062!
        Me.OOP2.Width = 0.8!
        '
        'Month123
        '
        Me.Month123.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month123.DataField = "Month12"
        Me.Month123.Height = 0.125!
        Me.Month123.Left = 10.02102!
        Me.Month123.Name = "Month123"
        Me.Month123.OutputFormat = resources.GetString("Month123.OutputFormat")
        Me.Month123.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month123.SummaryGroup = "GroupHeader1"
        Me.Month123.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month123.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month123.Text = Nothing
        Me.Month123.Top = 0.062!
        Me.Month123.Width = 0.4375!
        '
        'Pieces2
        '
        Me.Pieces2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Pieces2.DataField = "TotalGrossLabor"
        Me.Pieces2.Height = 0.125!
        Me.Pieces2.Left = 11.08302!
        Me.Pieces2.Name = "Pieces2"
        Me.Pieces2.OutputFormat = resources.GetString("Pieces2.OutputFormat")
        Me.Pieces2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Pieces2.SummaryGroup = "GroupHeader1"
        Me.Pieces2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Pieces2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Pieces2.Text = Nothing
        Me.Pieces2.Top = 0.062!
        Me.Pieces2.Width = 0.875!
        '
        'txtGF1Label
        '
        Me.txtGF1Label.DataField = "ClientName"
        Me.txtGF1Label.Height = 0.125!
        Me.txtGF1Label.Left = 0.0625!
        Me.txtGF1Label.Name = "txtGF1Label"
        Me.txtGF1Label.OutputFormat = resources.GetString("txtGF1Label.OutputFormat")
        Me.txtGF1Label.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtGF1Label.Text = Nothing
        Me.txtGF1Label.Top = 0.0625!
        Me.txtGF1Label.Width = 5.1455!
        '
        'TextBox32
        '
        Me.TextBox32.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox32.DataField = "EstLabor"
        Me.TextBox32.Height = 0.125!
        Me.TextBox32.Left = 11.95901!
        Me.TextBox32.Name = "TextBox32"
        Me.TextBox32.OutputFormat = resources.GetString("TextBox32.OutputFormat")
        Me.TextBox32.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox32.SummaryGroup = "GroupHeader1"
        Me.TextBox32.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox32.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox32.Text = Nothing
        Me.TextBox32.Top = 0.062!
        Me.TextBox32.Width = 0.8!
        '
        'TextBox33
        '
        Me.TextBox33.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox33.DataField = "EstOOP"
        Me.TextBox33.Height = 0.125!
        Me.TextBox33.Left = 12.75902!
        Me.TextBox33.Name = "TextBox33"
        Me.TextBox33.OutputFormat = resources.GetString("TextBox33.OutputFormat")
        Me.TextBox33.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox33.SummaryGroup = "GroupHeader1"
        Me.TextBox33.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox33.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox33.Text = Nothing
        Me.TextBox33.Top = 0.062!
        Me.TextBox33.Width = 0.8!
        '
        'TextBox34
        '
        Me.TextBox34.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox34.DataField = "AdvanceBilledOpen"
        Me.TextBox34.Height = 0.125!
        Me.TextBox34.Left = 14.35901!
        Me.TextBox34.Name = "TextBox34"
        Me.TextBox34.OutputFormat = resources.GetString("TextBox34.OutputFormat")
        Me.TextBox34.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox34.SummaryGroup = "GroupHeader1"
        Me.TextBox34.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox34.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox34.Text = Nothing
        Me.TextBox34.Top = 0.062!
        Me.TextBox34.Width = 0.8!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1})
        Me.GroupHeader2.DataField = "RetainerTitle"
        Me.GroupHeader2.Height = 0.1979167!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "RetainerTitle"
        Me.TextBox1.Height = 0.125!
        Me.TextBox1.Left = 0.0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
        Me.TextBox1.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.03125!
        Me.TextBox1.Width = 15.219!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Height = 0.0!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'GroupHeader3
        '
        Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGH3Label})
        Me.GroupHeader3.DataField = "ProductName"
        Me.GroupHeader3.Height = 0.21875!
        Me.GroupHeader3.Name = "GroupHeader3"
        '
        'txtGH3Label
        '
        Me.txtGH3Label.DataField = "ProductName"
        Me.txtGH3Label.Height = 0.125!
        Me.txtGH3Label.Left = 0.0!
        Me.txtGH3Label.Name = "txtGH3Label"
        Me.txtGH3Label.OutputFormat = resources.GetString("txtGH3Label.OutputFormat")
        Me.txtGH3Label.Style = "font-size: 7pt; font-weight: bold; text-align: left; ddo-char-set: 1"
        Me.txtGH3Label.Text = Nothing
        Me.txtGH3Label.Top = 0.04166667!
        Me.txtGH3Label.Width = 15.209!
        '
        'GroupFooter3
        '
        Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Month11, Me.Month21, Me.Month31, Me.Month41, Me.Month51, Me.Month61, Me.Month71, Me.Month81, Me.Month91, Me.Month101, Me.Month111, Me.Month121, Me.ProjectTotal1, Me.OOP1, Me.Pieces1, Me.txtGF3Label, Me.TextBox6, Me.TextBox7, Me.TextBox31})
        Me.GroupFooter3.Height = 0.2291667!
        Me.GroupFooter3.Name = "GroupFooter3"
        '
        'Month11
        '
        Me.Month11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month11.DataField = "Month1"
        Me.Month11.Height = 0.125!
        Me.Month11.Left = 5.256!
        Me.Month11.Name = "Month11"
        Me.Month11.OutputFormat = resources.GetString("Month11.OutputFormat")
        Me.Month11.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month11.SummaryGroup = "GroupHeader3"
        Me.Month11.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month11.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month11.Text = Nothing
        Me.Month11.Top = 0.062!
        Me.Month11.Width = 0.4375!
        '
        'Month21
        '
        Me.Month21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month21.DataField = "Month2"
        Me.Month21.Height = 0.125!
        Me.Month21.Left = 5.695!
        Me.Month21.Name = "Month21"
        Me.Month21.OutputFormat = resources.GetString("Month21.OutputFormat")
        Me.Month21.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month21.SummaryGroup = "GroupHeader3"
        Me.Month21.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month21.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month21.Text = Nothing
        Me.Month21.Top = 0.062!
        Me.Month21.Width = 0.4375!
        '
        'Month31
        '
        Me.Month31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month31.DataField = "Month3"
        Me.Month31.Height = 0.125!
        Me.Month31.Left = 6.133!
        Me.Month31.Name = "Month31"
        Me.Month31.OutputFormat = resources.GetString("Month31.OutputFormat")
        Me.Month31.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month31.SummaryGroup = "GroupHeader3"
        Me.Month31.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month31.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month31.Text = Nothing
        Me.Month31.Top = 0.062!
        Me.Month31.Width = 0.4375!
        '
        'Month41
        '
        Me.Month41.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month41.DataField = "Month4"
        Me.Month41.Height = 0.125!
        Me.Month41.Left = 6.57!
        Me.Month41.Name = "Month41"
        Me.Month41.OutputFormat = resources.GetString("Month41.OutputFormat")
        Me.Month41.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month41.SummaryGroup = "GroupHeader3"
        Me.Month41.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month41.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month41.Text = Nothing
        Me.Month41.Top = 0.062!
        Me.Month41.Width = 0.4375!
        '
        'Month51
        '
        Me.Month51.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month51.DataField = "Month5"
        Me.Month51.Height = 0.125!
        Me.Month51.Left = 7.008!
        Me.Month51.Name = "Month51"
        Me.Month51.OutputFormat = resources.GetString("Month51.OutputFormat")
        Me.Month51.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month51.SummaryGroup = "GroupHeader3"
        Me.Month51.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month51.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month51.Text = Nothing
        Me.Month51.Top = 0.062!
        Me.Month51.Width = 0.4375!
        '
        'Month61
        '
        Me.Month61.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month61.DataField = "Month6"
        Me.Month61.Height = 0.125!
        Me.Month61.Left = 7.445!
        Me.Month61.Name = "Month61"
        Me.Month61.OutputFormat = resources.GetString("Month61.OutputFormat")
        Me.Month61.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month61.SummaryGroup = "GroupHeader3"
        Me.Month61.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month61.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month61.Text = Nothing
        Me.Month61.Top = 0.062!
        Me.Month61.Width = 0.4375!
        '
        'Month71
        '
        Me.Month71.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month71.DataField = "Month7"
        Me.Month71.Height = 0.125!
        Me.Month71.Left = 7.883!
        Me.Month71.Name = "Month71"
        Me.Month71.OutputFormat = resources.GetString("Month71.OutputFormat")
        Me.Month71.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month71.SummaryGroup = "GroupHeader3"
        Me.Month71.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month71.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month71.Text = Nothing
        Me.Month71.Top = 0.062!
        Me.Month71.Width = 0.4375!
        '
        'Month81
        '
        Me.Month81.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month81.DataField = "Month8"
        Me.Month81.Height = 0.125!
        Me.Month81.Left = 8.320007!
        Me.Month81.Name = "Month81"
        Me.Month81.OutputFormat = resources.GetString("Month81.OutputFormat")
        Me.Month81.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month81.SummaryGroup = "GroupHeader3"
        Me.Month81.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month81.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month81.Text = Nothing
        Me.Month81.Top = 0.062!
        Me.Month81.Width = 0.4375!
        '
        'Month91
        '
        Me.Month91.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month91.DataField = "Month9"
        Me.Month91.Height = 0.125!
        Me.Month91.Left = 8.758017!
        Me.Month91.Name = "Month91"
        Me.Month91.OutputFormat = resources.GetString("Month91.OutputFormat")
        Me.Month91.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month91.SummaryGroup = "GroupHeader3"
        Me.Month91.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month91.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month91.Text = Nothing
        Me.Month91.Top = 0.062!
        Me.Month91.Width = 0.4375!
        '
        'Month101
        '
        Me.Month101.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month101.DataField = "Month10"
        Me.Month101.Height = 0.125!
        Me.Month101.Left = 9.196016!
        Me.Month101.Name = "Month101"
        Me.Month101.OutputFormat = resources.GetString("Month101.OutputFormat")
        Me.Month101.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month101.SummaryGroup = "GroupHeader3"
        Me.Month101.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month101.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month101.Text = Nothing
        Me.Month101.Top = 0.062!
        Me.Month101.Width = 0.4375!
        '
        'Month111
        '
        Me.Month111.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month111.DataField = "Month11"
        Me.Month111.Height = 0.125!
        Me.Month111.Left = 9.633017!
        Me.Month111.Name = "Month111"
        Me.Month111.OutputFormat = resources.GetString("Month111.OutputFormat")
        Me.Month111.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month111.SummaryGroup = "GroupHeader3"
        Me.Month111.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month111.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month111.Text = Nothing
        Me.Month111.Top = 0.062!
        Me.Month111.Width = 0.4375!
        '
        'Month121
        '
        Me.Month121.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Month121.DataField = "Month12"
        Me.Month121.Height = 0.125!
        Me.Month121.Left = 10.07102!
        Me.Month121.Name = "Month121"
        Me.Month121.OutputFormat = resources.GetString("Month121.OutputFormat")
        Me.Month121.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Month121.SummaryGroup = "GroupHeader3"
        Me.Month121.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Month121.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Month121.Text = Nothing
        Me.Month121.Top = 0.062!
        Me.Month121.Width = 0.4375!
        '
        'ProjectTotal1
        '
        Me.ProjectTotal1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.ProjectTotal1.DataField = "ProjectTotal"
        Me.ProjectTotal1.Height = 0.125!
        Me.ProjectTotal1.Left = 10.50802!
        Me.ProjectTotal1.Name = "ProjectTotal1"
        Me.ProjectTotal1.OutputFormat = resources.GetString("ProjectTotal1.OutputFormat")
        Me.ProjectTotal1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.ProjectTotal1.SummaryGroup = "GroupHeader3"
        Me.ProjectTotal1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.ProjectTotal1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.ProjectTotal1.Text = Nothing
        Me.ProjectTotal1.Top = 0.062!
        Me.ProjectTotal1.Width = 0.625!
        '
        'OOP1
        '
        Me.OOP1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.OOP1.DataField = "OOP"
        Me.OOP1.Height = 0.125!
        Me.OOP1.Left = 13.60902!
        Me.OOP1.Name = "OOP1"
        Me.OOP1.OutputFormat = resources.GetString("OOP1.OutputFormat")
        Me.OOP1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.OOP1.SummaryGroup = "GroupHeader3"
        Me.OOP1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.OOP1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.OOP1.Text = Nothing
        Me.OOP1.Top = 0.062!
        Me.OOP1.Width = 0.8!
        '
        'Pieces1
        '
        Me.Pieces1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Pieces1.DataField = "TotalGrossLabor"
        Me.Pieces1.Height = 0.125!
        Me.Pieces1.Left = 11.13402!
        Me.Pieces1.Name = "Pieces1"
        Me.Pieces1.OutputFormat = resources.GetString("Pieces1.OutputFormat")
        Me.Pieces1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.Pieces1.SummaryGroup = "GroupHeader3"
        Me.Pieces1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Pieces1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Pieces1.Text = Nothing
        Me.Pieces1.Top = 0.062!
        Me.Pieces1.Width = 0.875!
        '
        'txtGF3Label
        '
        Me.txtGF3Label.DataField = "ProductName"
        Me.txtGF3Label.Height = 0.125!
        Me.txtGF3Label.Left = 0.0625!
        Me.txtGF3Label.Name = "txtGF3Label"
        Me.txtGF3Label.OutputFormat = resources.GetString("txtGF3Label.OutputFormat")
        Me.txtGF3Label.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtGF3Label.Text = Nothing
        Me.txtGF3Label.Top = 0.0625!
        Me.txtGF3Label.Width = 5.1935!
        '
        'TextBox6
        '
        Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.DataField = "EstOOP"
        Me.TextBox6.Height = 0.125!
        Me.TextBox6.Left = 12.80902!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.OutputFormat = resources.GetString("TextBox6.OutputFormat")
        Me.TextBox6.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox6.SummaryGroup = "GroupHeader3"
        Me.TextBox6.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 0.062!
        Me.TextBox6.Width = 0.8!
        '
        'TextBox7
        '
        Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.DataField = "EstLabor"
        Me.TextBox7.Height = 0.125!
        Me.TextBox7.Left = 12.00902!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.OutputFormat = resources.GetString("TextBox7.OutputFormat")
        Me.TextBox7.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox7.SummaryGroup = "GroupHeader3"
        Me.TextBox7.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox7.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0.062!
        Me.TextBox7.Width = 0.8!
        '
        'TextBox31
        '
        Me.TextBox31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox31.DataField = "AdvanceBilledOpen"
        Me.TextBox31.Height = 0.125!
        Me.TextBox31.Left = 14.40902!
        Me.TextBox31.Name = "TextBox31"
        Me.TextBox31.OutputFormat = resources.GetString("TextBox31.OutputFormat")
        Me.TextBox31.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox31.SummaryGroup = "GroupHeader3"
        Me.TextBox31.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox31.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox31.Text = Nothing
        Me.TextBox31.Top = 0.062!
        Me.TextBox31.Width = 0.8!
        '
        'rptPNMonthlyHoursBudget
        '
        Me.MasterReport = False
        Me.PageSettings.DefaultPaperSize = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 14.0!
        Me.PageSettings.PaperKind = System.Drawing.Printing.PaperKind.Legal
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 15.25!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.GroupHeader3)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter3)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bo" &
            "ld; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fo" &
            "nt-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox28, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox29, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox30, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox35, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtConditions, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox41, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox43, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox45, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMonth12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox60, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox61, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox62, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox63, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox64, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox65, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageNumber, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPageCount, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtDatePrinted, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGH1Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month122, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month42, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month52, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month62, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month72, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month82, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month92, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month102, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month112, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectTotal2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OOP2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month123, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pieces2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox32, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox33, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox34, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGH3Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month41, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month51, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month61, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month71, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month81, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month91, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month101, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month111, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Month121, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ProjectTotal1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OOP1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Pieces1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF3Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Public WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private txtGH1Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGH3Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox28 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month21 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month31 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month41 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month51 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month61 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month71 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month81 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month91 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month101 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month111 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month121 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private ProjectTotal1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OOP1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Pieces1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF3Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month122 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month22 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month32 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month42 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month52 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month62 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month72 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month82 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month92 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month102 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month112 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private ProjectTotal2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OOP2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Month123 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Pieces2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
    Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
End Class
