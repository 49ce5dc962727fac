Option Strict Off
Option Explicit On
Namespace Reports.StandardReports
Partial Public Class rptWIPAnalysisProjects
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    'NOTE: The following procedure is required by the ActiveReports Designer
    'It can be modified using the ActiveReports Designer.
    'Do not modify it using the code editor.
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Private TextBox36 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox37 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox38 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox39 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox40 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private TextBox44 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtProjectFullName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledProductionExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledMediaExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtUnbilledOtherExpesnses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtG2UnbilledTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtG2UnbilledOtherExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtG2UnbilledMediaExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtG2UnbilledProductionExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtG2UnilledLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtG1UnbilledTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtG1UnbilledOtherExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtG1UnbilledMediaExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtG1UnbilledProductionExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtG1UnilledLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGTUnbilledTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGTUnbilledOtherExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGTUnbilledMediaExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGTUnbilledProductionExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private txtGTUnilledLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF2Label As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF1Label As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Label As GrapeCity.ActiveReports.SectionReportModel.Label
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptWIPAnalysisProjects))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtProjectFullName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledProductionExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledMediaExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledOtherExpesnses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtGTUnbilledTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGTUnbilledOtherExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGTUnbilledMediaExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGTUnbilledProductionExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGTUnilledLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Label = New GrapeCity.ActiveReports.SectionReportModel.Label()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.TextBox36 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox37 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox38 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox39 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox40 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox44 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtG1UnbilledTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtG1UnbilledOtherExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtG1UnbilledMediaExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtG1UnbilledProductionExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtG1UnilledLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtG2UnbilledTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtG2UnbilledOtherExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtG2UnbilledMediaExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtG2UnbilledProductionExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtG2UnilledLabor = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtProjectFullName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledProductionExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledMediaExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledOtherExpesnses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGTUnbilledTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGTUnbilledOtherExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGTUnbilledMediaExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGTUnbilledProductionExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGTUnilledLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox37, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox38, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox39, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtG1UnbilledTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtG1UnbilledOtherExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtG1UnbilledMediaExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtG1UnbilledProductionExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtG1UnilledLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtG2UnbilledTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtG2UnbilledOtherExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtG2UnbilledMediaExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtG2UnbilledProductionExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtG2UnilledLabor, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtProjectFullName, Me.txtUnbilledLabor, Me.txtUnbilledTotal, Me.txtUnbilledProductionExpenses, Me.txtUnbilledMediaExpenses, Me.txtUnbilledOtherExpesnses})
        Me.Detail.Height = 0.1763889!
        Me.Detail.Name = "Detail"
        '
        'txtProjectFullName
        '
        Me.txtProjectFullName.DataField = "ProjectFullName"
        Me.txtProjectFullName.Height = 0.1875!
        Me.txtProjectFullName.Left = 0.0!
        Me.txtProjectFullName.Name = "txtProjectFullName"
        Me.txtProjectFullName.OutputFormat = resources.GetString("txtProjectFullName.OutputFormat")
        Me.txtProjectFullName.Style = "text-align: left"
        Me.txtProjectFullName.Text = Nothing
        Me.txtProjectFullName.Top = 0.0!
        Me.txtProjectFullName.Width = 3.4375!
        '
        'txtUnbilledLabor
        '
        Me.txtUnbilledLabor.DataField = "UnbilledLabor"
        Me.txtUnbilledLabor.Height = 0.1875!
        Me.txtUnbilledLabor.Left = 3.4375!
        Me.txtUnbilledLabor.Name = "txtUnbilledLabor"
        Me.txtUnbilledLabor.OutputFormat = resources.GetString("txtUnbilledLabor.OutputFormat")
        Me.txtUnbilledLabor.Style = "text-align: right"
        Me.txtUnbilledLabor.Tag = "Detail"
        Me.txtUnbilledLabor.Text = Nothing
        Me.txtUnbilledLabor.Top = 0.0!
        Me.txtUnbilledLabor.Width = 1.0!
        '
        'txtUnbilledTotal
        '
        Me.txtUnbilledTotal.DataField = "UnbilledTotal"
        Me.txtUnbilledTotal.Height = 0.1875!
        Me.txtUnbilledTotal.Left = 7.4375!
        Me.txtUnbilledTotal.Name = "txtUnbilledTotal"
        Me.txtUnbilledTotal.OutputFormat = resources.GetString("txtUnbilledTotal.OutputFormat")
        Me.txtUnbilledTotal.Style = "text-align: right"
        Me.txtUnbilledTotal.Tag = "Detail"
        Me.txtUnbilledTotal.Text = Nothing
        Me.txtUnbilledTotal.Top = 0.0!
        Me.txtUnbilledTotal.Width = 1.0!
        '
        'txtUnbilledProductionExpenses
        '
        Me.txtUnbilledProductionExpenses.DataField = "UnbilledProductionExpenses"
        Me.txtUnbilledProductionExpenses.Height = 0.1875!
        Me.txtUnbilledProductionExpenses.Left = 4.4375!
        Me.txtUnbilledProductionExpenses.Name = "txtUnbilledProductionExpenses"
        Me.txtUnbilledProductionExpenses.OutputFormat = resources.GetString("txtUnbilledProductionExpenses.OutputFormat")
        Me.txtUnbilledProductionExpenses.Style = "text-align: right"
        Me.txtUnbilledProductionExpenses.Tag = "Detail"
        Me.txtUnbilledProductionExpenses.Text = Nothing
        Me.txtUnbilledProductionExpenses.Top = 0.0!
        Me.txtUnbilledProductionExpenses.Width = 1.0!
        '
        'txtUnbilledMediaExpenses
        '
        Me.txtUnbilledMediaExpenses.DataField = "UnbilledMediaExpenses"
        Me.txtUnbilledMediaExpenses.Height = 0.1875!
        Me.txtUnbilledMediaExpenses.Left = 5.4375!
        Me.txtUnbilledMediaExpenses.Name = "txtUnbilledMediaExpenses"
        Me.txtUnbilledMediaExpenses.OutputFormat = resources.GetString("txtUnbilledMediaExpenses.OutputFormat")
        Me.txtUnbilledMediaExpenses.Style = "text-align: right"
        Me.txtUnbilledMediaExpenses.Tag = "Detail"
        Me.txtUnbilledMediaExpenses.Text = Nothing
        Me.txtUnbilledMediaExpenses.Top = 0.0!
        Me.txtUnbilledMediaExpenses.Width = 1.0!
        '
        'txtUnbilledOtherExpesnses
        '
        Me.txtUnbilledOtherExpesnses.DataField = "UnbilledOtherExpenses"
        Me.txtUnbilledOtherExpesnses.Height = 0.1875!
        Me.txtUnbilledOtherExpesnses.Left = 6.4375!
        Me.txtUnbilledOtherExpesnses.Name = "txtUnbilledOtherExpesnses"
        Me.txtUnbilledOtherExpesnses.OutputFormat = resources.GetString("txtUnbilledOtherExpesnses.OutputFormat")
        Me.txtUnbilledOtherExpesnses.Style = "text-align: right"
        Me.txtUnbilledOtherExpesnses.Tag = "Detail"
        Me.txtUnbilledOtherExpesnses.Text = Nothing
        Me.txtUnbilledOtherExpesnses.Top = 0.0!
        Me.txtUnbilledOtherExpesnses.Width = 1.0!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGTUnbilledTotal, Me.txtGTUnbilledOtherExpenses, Me.txtGTUnbilledMediaExpenses, Me.txtGTUnbilledProductionExpenses, Me.txtGTUnilledLabor, Me.Label})
        Me.ReportFooter.Height = 0.25!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'txtGTUnbilledTotal
        '
        Me.txtGTUnbilledTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGTUnbilledTotal.DataField = "UnbilledTotal"
        Me.txtGTUnbilledTotal.Height = 0.1875!
        Me.txtGTUnbilledTotal.Left = 7.4375!
        Me.txtGTUnbilledTotal.Name = "txtGTUnbilledTotal"
        Me.txtGTUnbilledTotal.OutputFormat = resources.GetString("txtGTUnbilledTotal.OutputFormat")
        Me.txtGTUnbilledTotal.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtGTUnbilledTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGTUnbilledTotal.Text = Nothing
        Me.txtGTUnbilledTotal.Top = 0.0!
        Me.txtGTUnbilledTotal.Width = 1.0!
        '
        'txtGTUnbilledOtherExpenses
        '
        Me.txtGTUnbilledOtherExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGTUnbilledOtherExpenses.DataField = "UnbilledOtherExpenses"
        Me.txtGTUnbilledOtherExpenses.Height = 0.1875!
        Me.txtGTUnbilledOtherExpenses.Left = 6.4375!
        Me.txtGTUnbilledOtherExpenses.Name = "txtGTUnbilledOtherExpenses"
        Me.txtGTUnbilledOtherExpenses.OutputFormat = resources.GetString("txtGTUnbilledOtherExpenses.OutputFormat")
        Me.txtGTUnbilledOtherExpenses.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtGTUnbilledOtherExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGTUnbilledOtherExpenses.Text = Nothing
        Me.txtGTUnbilledOtherExpenses.Top = 0.0!
        Me.txtGTUnbilledOtherExpenses.Width = 1.0!
        '
        'txtGTUnbilledMediaExpenses
        '
        Me.txtGTUnbilledMediaExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGTUnbilledMediaExpenses.DataField = "UnbilledMediaExpenses"
        Me.txtGTUnbilledMediaExpenses.Height = 0.1875!
        Me.txtGTUnbilledMediaExpenses.Left = 5.4375!
        Me.txtGTUnbilledMediaExpenses.Name = "txtGTUnbilledMediaExpenses"
        Me.txtGTUnbilledMediaExpenses.OutputFormat = resources.GetString("txtGTUnbilledMediaExpenses.OutputFormat")
        Me.txtGTUnbilledMediaExpenses.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtGTUnbilledMediaExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGTUnbilledMediaExpenses.Text = Nothing
        Me.txtGTUnbilledMediaExpenses.Top = 0.0!
        Me.txtGTUnbilledMediaExpenses.Width = 1.0!
        '
        'txtGTUnbilledProductionExpenses
        '
        Me.txtGTUnbilledProductionExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGTUnbilledProductionExpenses.DataField = "UnbilledProductionExpenses"
        Me.txtGTUnbilledProductionExpenses.Height = 0.1875!
        Me.txtGTUnbilledProductionExpenses.Left = 4.4375!
        Me.txtGTUnbilledProductionExpenses.Name = "txtGTUnbilledProductionExpenses"
        Me.txtGTUnbilledProductionExpenses.OutputFormat = resources.GetString("txtGTUnbilledProductionExpenses.OutputFormat")
        Me.txtGTUnbilledProductionExpenses.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtGTUnbilledProductionExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGTUnbilledProductionExpenses.Text = Nothing
        Me.txtGTUnbilledProductionExpenses.Top = 0.0!
        Me.txtGTUnbilledProductionExpenses.Width = 1.0!
        '
        'txtGTUnilledLabor
        '
        Me.txtGTUnilledLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGTUnilledLabor.DataField = "UnbilledLabor"
        Me.txtGTUnilledLabor.Height = 0.1875!
        Me.txtGTUnilledLabor.Left = 3.4375!
        Me.txtGTUnilledLabor.Name = "txtGTUnilledLabor"
        Me.txtGTUnilledLabor.OutputFormat = resources.GetString("txtGTUnilledLabor.OutputFormat")
        Me.txtGTUnilledLabor.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtGTUnilledLabor.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtGTUnilledLabor.Text = Nothing
        Me.txtGTUnilledLabor.Top = 0.0!
        Me.txtGTUnilledLabor.Width = 1.0!
        '
        'Label
        '
        Me.Label.Height = 0.1875!
        Me.Label.HyperLink = Nothing
        Me.Label.Left = 2.4375!
        Me.Label.Name = "Label"
        Me.Label.Style = "font-weight: bold; text-align: right"
        Me.Label.Text = "Grand Total"
        Me.Label.Top = 0.0!
        Me.Label.Width = 1.0!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox36, Me.TextBox37, Me.TextBox38, Me.TextBox39, Me.TextBox40, Me.TextBox44})
        Me.PageHeader.Height = 0.1875!
        Me.PageHeader.Name = "PageHeader"
        '
        'TextBox36
        '
        Me.TextBox36.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox36.Height = 0.1875!
        Me.TextBox36.Left = 0.0!
        Me.TextBox36.Name = "TextBox36"
        Me.TextBox36.Style = "background-color: White; text-align: center"
        Me.TextBox36.Tag = "Heading"
        Me.TextBox36.Text = "Project"
        Me.TextBox36.Top = 0.0!
        Me.TextBox36.Width = 3.4375!
        '
        'TextBox37
        '
        Me.TextBox37.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox37.Height = 0.1875!
        Me.TextBox37.Left = 3.4375!
        Me.TextBox37.Name = "TextBox37"
        Me.TextBox37.Style = "background-color: White; text-align: center"
        Me.TextBox37.Tag = "Heading"
        Me.TextBox37.Text = "Labor"
        Me.TextBox37.Top = 0.0!
        Me.TextBox37.Width = 1.0!
        '
        'TextBox38
        '
        Me.TextBox38.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox38.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox38.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox38.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox38.Height = 0.1875!
        Me.TextBox38.Left = 4.4375!
        Me.TextBox38.Name = "TextBox38"
        Me.TextBox38.Style = "background-color: White; text-align: center"
        Me.TextBox38.Tag = "Heading"
        Me.TextBox38.Text = "Production"
        Me.TextBox38.Top = 0.0!
        Me.TextBox38.Width = 1.0!
        '
        'TextBox39
        '
        Me.TextBox39.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox39.Height = 0.1875!
        Me.TextBox39.Left = 5.4375!
        Me.TextBox39.Name = "TextBox39"
        Me.TextBox39.Style = "background-color: White; text-align: center"
        Me.TextBox39.Tag = "Heading"
        Me.TextBox39.Text = "Media"
        Me.TextBox39.Top = 0.0!
        Me.TextBox39.Width = 1.0!
        '
        'TextBox40
        '
        Me.TextBox40.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox40.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox40.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox40.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox40.Height = 0.1875!
        Me.TextBox40.Left = 6.4375!
        Me.TextBox40.Name = "TextBox40"
        Me.TextBox40.Style = "background-color: White; text-align: center"
        Me.TextBox40.Tag = "Heading"
        Me.TextBox40.Text = "Other"
        Me.TextBox40.Top = 0.0!
        Me.TextBox40.Width = 1.0!
        '
        'TextBox44
        '
        Me.TextBox44.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox44.Height = 0.1875!
        Me.TextBox44.Left = 7.4375!
        Me.TextBox44.Name = "TextBox44"
        Me.TextBox44.Style = "background-color: White; text-align: center"
        Me.TextBox44.Tag = "Heading"
        Me.TextBox44.Text = "Total"
        Me.TextBox44.Top = 0.0!
        Me.TextBox44.Width = 1.0!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.DataField = "TransactionKey"
        Me.GroupHeader1.Height = 0.2!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtHeader1
        '
        Me.txtHeader1.Height = 0.1875!
        Me.txtHeader1.Left = 0.0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-weight: bold"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0.0!
        Me.txtHeader1.Width = 8.4375!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtG1UnbilledTotal, Me.txtG1UnbilledOtherExpenses, Me.txtG1UnbilledMediaExpenses, Me.txtG1UnbilledProductionExpenses, Me.txtG1UnilledLabor, Me.txtGF1Label})
        Me.GroupFooter1.Height = 0.2076389!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtG1UnbilledTotal
        '
        Me.txtG1UnbilledTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtG1UnbilledTotal.DataField = "UnbilledTotal"
        Me.txtG1UnbilledTotal.Height = 0.1875!
        Me.txtG1UnbilledTotal.Left = 7.4375!
        Me.txtG1UnbilledTotal.Name = "txtG1UnbilledTotal"
        Me.txtG1UnbilledTotal.OutputFormat = resources.GetString("txtG1UnbilledTotal.OutputFormat")
        Me.txtG1UnbilledTotal.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtG1UnbilledTotal.SummaryGroup = "GroupHeader1"
        Me.txtG1UnbilledTotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtG1UnbilledTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtG1UnbilledTotal.Text = Nothing
        Me.txtG1UnbilledTotal.Top = 0.0!
        Me.txtG1UnbilledTotal.Width = 1.0!
        '
        'txtG1UnbilledOtherExpenses
        '
        Me.txtG1UnbilledOtherExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtG1UnbilledOtherExpenses.DataField = "UnbilledOtherExpenses"
        Me.txtG1UnbilledOtherExpenses.Height = 0.1875!
        Me.txtG1UnbilledOtherExpenses.Left = 6.4375!
        Me.txtG1UnbilledOtherExpenses.Name = "txtG1UnbilledOtherExpenses"
        Me.txtG1UnbilledOtherExpenses.OutputFormat = resources.GetString("txtG1UnbilledOtherExpenses.OutputFormat")
        Me.txtG1UnbilledOtherExpenses.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtG1UnbilledOtherExpenses.SummaryGroup = "GroupHeader1"
        Me.txtG1UnbilledOtherExpenses.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtG1UnbilledOtherExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtG1UnbilledOtherExpenses.Text = Nothing
        Me.txtG1UnbilledOtherExpenses.Top = 0.0!
        Me.txtG1UnbilledOtherExpenses.Width = 1.0!
        '
        'txtG1UnbilledMediaExpenses
        '
        Me.txtG1UnbilledMediaExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtG1UnbilledMediaExpenses.DataField = "UnbilledMediaExpenses"
        Me.txtG1UnbilledMediaExpenses.Height = 0.1875!
        Me.txtG1UnbilledMediaExpenses.Left = 5.4375!
        Me.txtG1UnbilledMediaExpenses.Name = "txtG1UnbilledMediaExpenses"
        Me.txtG1UnbilledMediaExpenses.OutputFormat = resources.GetString("txtG1UnbilledMediaExpenses.OutputFormat")
        Me.txtG1UnbilledMediaExpenses.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtG1UnbilledMediaExpenses.SummaryGroup = "GroupHeader1"
        Me.txtG1UnbilledMediaExpenses.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtG1UnbilledMediaExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtG1UnbilledMediaExpenses.Text = Nothing
        Me.txtG1UnbilledMediaExpenses.Top = 0.0!
        Me.txtG1UnbilledMediaExpenses.Width = 1.0!
        '
        'txtG1UnbilledProductionExpenses
        '
        Me.txtG1UnbilledProductionExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtG1UnbilledProductionExpenses.DataField = "UnbilledProductionExpenses"
        Me.txtG1UnbilledProductionExpenses.Height = 0.1875!
        Me.txtG1UnbilledProductionExpenses.Left = 4.4375!
        Me.txtG1UnbilledProductionExpenses.Name = "txtG1UnbilledProductionExpenses"
        Me.txtG1UnbilledProductionExpenses.OutputFormat = resources.GetString("txtG1UnbilledProductionExpenses.OutputFormat")
        Me.txtG1UnbilledProductionExpenses.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtG1UnbilledProductionExpenses.SummaryGroup = "GroupHeader1"
        Me.txtG1UnbilledProductionExpenses.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtG1UnbilledProductionExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtG1UnbilledProductionExpenses.Text = Nothing
        Me.txtG1UnbilledProductionExpenses.Top = 0.0!
        Me.txtG1UnbilledProductionExpenses.Width = 1.0!
        '
        'txtG1UnilledLabor
        '
        Me.txtG1UnilledLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtG1UnilledLabor.DataField = "UnbilledLabor"
        Me.txtG1UnilledLabor.Height = 0.1875!
        Me.txtG1UnilledLabor.Left = 3.4375!
        Me.txtG1UnilledLabor.Name = "txtG1UnilledLabor"
        Me.txtG1UnilledLabor.OutputFormat = resources.GetString("txtG1UnilledLabor.OutputFormat")
        Me.txtG1UnilledLabor.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtG1UnilledLabor.SummaryGroup = "GroupHeader1"
        Me.txtG1UnilledLabor.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtG1UnilledLabor.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtG1UnilledLabor.Text = Nothing
        Me.txtG1UnilledLabor.Top = 0.0!
        Me.txtG1UnilledLabor.Width = 1.0!
        '
        'txtGF1Label
        '
        Me.txtGF1Label.Height = 0.1875!
        Me.txtGF1Label.Left = 0.0!
        Me.txtGF1Label.Name = "txtGF1Label"
        Me.txtGF1Label.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
    "o-char-set: 1"
        Me.txtGF1Label.Text = Nothing
        Me.txtGF1Label.Top = 0.0!
        Me.txtGF1Label.Width = 3.4375!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.Height = 0.2076389!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtHeader2
        '
        Me.txtHeader2.Height = 0.1875!
        Me.txtHeader2.Left = 0.0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "font-weight: bold"
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0.0!
        Me.txtHeader2.Width = 8.4375!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtG2UnbilledTotal, Me.txtG2UnbilledOtherExpenses, Me.txtG2UnbilledMediaExpenses, Me.txtG2UnbilledProductionExpenses, Me.txtG2UnilledLabor, Me.txtGF2Label})
        Me.GroupFooter2.Height = 0.21875!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'txtG2UnbilledTotal
        '
        Me.txtG2UnbilledTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtG2UnbilledTotal.DataField = "UnbilledTotal"
        Me.txtG2UnbilledTotal.Height = 0.1875!
        Me.txtG2UnbilledTotal.Left = 7.4375!
        Me.txtG2UnbilledTotal.Name = "txtG2UnbilledTotal"
        Me.txtG2UnbilledTotal.OutputFormat = resources.GetString("txtG2UnbilledTotal.OutputFormat")
        Me.txtG2UnbilledTotal.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtG2UnbilledTotal.SummaryGroup = "GroupHeader2"
        Me.txtG2UnbilledTotal.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtG2UnbilledTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtG2UnbilledTotal.Text = Nothing
        Me.txtG2UnbilledTotal.Top = 0.0!
        Me.txtG2UnbilledTotal.Width = 1.0!
        '
        'txtG2UnbilledOtherExpenses
        '
        Me.txtG2UnbilledOtherExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtG2UnbilledOtherExpenses.DataField = "UnbilledOtherExpenses"
        Me.txtG2UnbilledOtherExpenses.Height = 0.1875!
        Me.txtG2UnbilledOtherExpenses.Left = 6.4375!
        Me.txtG2UnbilledOtherExpenses.Name = "txtG2UnbilledOtherExpenses"
        Me.txtG2UnbilledOtherExpenses.OutputFormat = resources.GetString("txtG2UnbilledOtherExpenses.OutputFormat")
        Me.txtG2UnbilledOtherExpenses.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtG2UnbilledOtherExpenses.SummaryGroup = "GroupHeader2"
        Me.txtG2UnbilledOtherExpenses.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtG2UnbilledOtherExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtG2UnbilledOtherExpenses.Text = Nothing
        Me.txtG2UnbilledOtherExpenses.Top = 0.0!
        Me.txtG2UnbilledOtherExpenses.Width = 1.0!
        '
        'txtG2UnbilledMediaExpenses
        '
        Me.txtG2UnbilledMediaExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtG2UnbilledMediaExpenses.DataField = "UnbilledMediaExpenses"
        Me.txtG2UnbilledMediaExpenses.Height = 0.1875!
        Me.txtG2UnbilledMediaExpenses.Left = 5.4375!
        Me.txtG2UnbilledMediaExpenses.Name = "txtG2UnbilledMediaExpenses"
        Me.txtG2UnbilledMediaExpenses.OutputFormat = resources.GetString("txtG2UnbilledMediaExpenses.OutputFormat")
        Me.txtG2UnbilledMediaExpenses.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtG2UnbilledMediaExpenses.SummaryGroup = "GroupHeader2"
        Me.txtG2UnbilledMediaExpenses.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtG2UnbilledMediaExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtG2UnbilledMediaExpenses.Text = Nothing
        Me.txtG2UnbilledMediaExpenses.Top = 0.0!
        Me.txtG2UnbilledMediaExpenses.Width = 1.0!
        '
        'txtG2UnbilledProductionExpenses
        '
        Me.txtG2UnbilledProductionExpenses.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtG2UnbilledProductionExpenses.DataField = "UnbilledProductionExpenses"
        Me.txtG2UnbilledProductionExpenses.Height = 0.1875!
        Me.txtG2UnbilledProductionExpenses.Left = 4.4375!
        Me.txtG2UnbilledProductionExpenses.Name = "txtG2UnbilledProductionExpenses"
        Me.txtG2UnbilledProductionExpenses.OutputFormat = resources.GetString("txtG2UnbilledProductionExpenses.OutputFormat")
        Me.txtG2UnbilledProductionExpenses.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtG2UnbilledProductionExpenses.SummaryGroup = "GroupHeader2"
        Me.txtG2UnbilledProductionExpenses.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtG2UnbilledProductionExpenses.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtG2UnbilledProductionExpenses.Text = Nothing
        Me.txtG2UnbilledProductionExpenses.Top = 0.0!
        Me.txtG2UnbilledProductionExpenses.Width = 1.0!
        '
        'txtG2UnilledLabor
        '
        Me.txtG2UnilledLabor.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtG2UnilledLabor.DataField = "UnbilledLabor"
        Me.txtG2UnilledLabor.Height = 0.1875!
        Me.txtG2UnilledLabor.Left = 3.4375!
        Me.txtG2UnilledLabor.Name = "txtG2UnilledLabor"
        Me.txtG2UnilledLabor.OutputFormat = resources.GetString("txtG2UnilledLabor.OutputFormat")
        Me.txtG2UnilledLabor.Style = "font-size: 8.25pt; font-weight: bold; text-align: right"
        Me.txtG2UnilledLabor.SummaryGroup = "GroupHeader2"
        Me.txtG2UnilledLabor.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtG2UnilledLabor.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtG2UnilledLabor.Text = Nothing
        Me.txtG2UnilledLabor.Top = 0.0!
        Me.txtG2UnilledLabor.Width = 1.0!
        '
        'txtGF2Label
        '
        Me.txtGF2Label.Height = 0.1875!
        Me.txtGF2Label.Left = 0.0!
        Me.txtGF2Label.Name = "txtGF2Label"
        Me.txtGF2Label.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
    "o-char-set: 1"
        Me.txtGF2Label.Text = Nothing
        Me.txtGF2Label.Top = 0.0!
        Me.txtGF2Label.Width = 3.4375!
        '
        'rptWIPAnalysisProjects
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 8.510417!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.GroupHeader2)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter2)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
            " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.txtProjectFullName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledProductionExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledMediaExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledOtherExpesnses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGTUnbilledTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGTUnbilledOtherExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGTUnbilledMediaExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGTUnbilledProductionExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGTUnilledLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox36, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox37, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox38, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox39, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox40, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox44, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtG1UnbilledTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtG1UnbilledOtherExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtG1UnbilledMediaExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtG1UnbilledProductionExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtG1UnilledLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtG2UnbilledTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtG2UnbilledOtherExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtG2UnbilledMediaExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtG2UnbilledProductionExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtG2UnilledLabor, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

End Class
End Namespace
