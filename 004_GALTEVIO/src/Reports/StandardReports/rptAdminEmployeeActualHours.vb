' Prints one line per data row with a full name, work date, actual hours, minimum hours and
' remaining value, with subtotals after each GroupHeader1 group and grand totals at the end. The
' constructor builds every section and control in InitializeComponent, then loads their translated
' captions from the language table. InitializeComponent gives the report an OLE DB source whose
' connection string and query are both empty. At run time ReportStart sets the localized title,
' and each GroupFooter1 format builds its subtotal caption from the value in txtHeader1.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports SharedLib.String
Imports GALTEVIO.Controls
Imports SharedLib.File
Imports GALTEVIO.Common.Globalization

Namespace Reports.StandardReports
Partial Public Class rptAdminEmployeeActualHours
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    ''' <summary>
    ''' InitializeComponent runs first so the controls named in the language table already exist.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Keys match the control names, plus S_ entries keyed by the numbers passed to localize,
        ' so keep the two in step when renaming a control.
        loadLanguage("{'txtMinHoursTotal':{},'txtLastNameLabel':{'FR':'Nom complet','stringKey':33617,'text':'Full Name','ES':'Nombre completo','DE':'Vollständiger Name'},'txtMinimumHoursLabel':{'FR':'Heures minimales','stringKey':33613,'text':'Minimum Hours','ES':'Horas mínimas','DE':'Mindeststunden'},'S_33615':{'text':'Subtotals for','DE':'Zwischensummen für ','stringKey':33615,'ES':'Subtotales para ','FR':'Sous-sols pour '},'txtHeader1':{},'txtMinimumHours':{},'txtActualHoursTotal':{},'txtWorkDate':{},'TextBox3':{},'txtActualHoursLabel':{'FR':'Heures réelles','stringKey':33614,'text':'Actual Hours','ES':'Horario real','DE':'Tatsächliche Stunden'},'txtLastName':{},'txtGF1MinHours':{},'TextBox5':{},'S_35801':{'text':'Subtotals: ','DE':'Teilergebnisse: ','stringKey':35801,'ES':'Subtotales: ','FR':'Sous-totaux: '},'TxtGF1ActualHours':{},'txtFooter1':{'stringKey':33615,'FR':'Sous-sols pour ','DE':'Zwischensummen für ','ES':'Subtotales para ','text':'Subtotals for '},'TextBox2':{'FR':'Restant','stringKey':33616,'text':'Remaining','ES':'Restante','DE':'verbleibend'},'txtWorkingDateLabel':{'FR':'Date de travail','stringKey':33619,'text':'Working Date','ES':'Fecha de trabajo','DE':'Arbeitsdatum'},'txtActualHours':{},'TextBox1':{'FR':'Grands Totaux:','stringKey':33618,'text':'Grand Totals:','ES':'Totales generales:','DE':'Gesamtsummen:'},'S_35800':{'text':'Employee Actual Hours','DE':'Tatsächliche Stunden des Mitarbeiters','stringKey':35800,'ES':'Horas reales del empleado','FR':'Heures réelles des employés'},'TextBox4':{}}")

    End Sub

    ''' <summary>
    ''' Print order comes from the Sections.Add calls at the end of InitializeComponent: report
    ''' header, page header, group header, detail, group footer, page footer, report footer. Detail
    ''' must stay between GroupHeader1 and GroupFooter1 for the subtotals to group.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource
    ''' <summary>
    ''' Each header label's Text is the English default, and the language table holds its other
    ''' languages under the same control name.
    ''' </summary>
    Public txtLastNameLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtWorkingDateLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtActualHoursLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtMinimumHoursLabel As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to the FullName field. The columns line up at Left 0.05, 3.519, 4.519, 5.519 and 6.469
    ''' across the header, detail, subtotal and grand-total rows, so moving one column means moving
    ''' every box at that Left.
    ''' </summary>
    Public txtLastName As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtMinimumHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Public txtWorkDate As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The subtotal boxes in GroupFooter1 name this section by the string "GroupHeader1" in
    ''' SummaryGroup, so renaming it breaks where their sums restart.
    ''' </summary>
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    ''' <summary>
    ''' Gets no DataField or text in InitializeComponent. GroupFooter1_Format reads its Value.
    ''' </summary>
    Public WithEvents txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' GroupFooter1_Format overwrites this text every time the footer formats, so its entry in the
    ''' language table does not decide what prints.
    ''' </summary>
    Public WithEvents txtFooter1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Sums ActualHours over the current group only. txtGF1MinHours does the same for MinimumHours,
    ''' and TextBox4 does the same for Remaining.
    ''' </summary>
    Private WithEvents TxtGF1ActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF1MinHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Its width of 4.519 spans the name and date columns, so the label ends exactly where the
    ''' actual-hours total begins.
    ''' </summary>
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Grand totals sum every detail row, while subtotals restart at each GroupHeader1. Rows of 3
    ''' and 5 actual hours in one group and 4 in the next give subtotals of 8 and 4 and a grand
    ''' total of 12.
    ''' </summary>
    Private WithEvents txtActualHoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The detail Remaining column. Unlike the other detail boxes, it has no bottom border.
    ''' </summary>
    Public WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Grand total of Remaining, placed under TextBox3 at the same Left and width.
    ''' </summary>
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Header caption for the Remaining column, translated under key 33616.
    ''' </summary>
    Private WithEvents TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtMinHoursTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private Sub InitializeComponent()
        Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptAdminEmployeeActualHours))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
        Me.txtLastName = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMinimumHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtWorkDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtActualHoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMinHoursTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
        Me.txtLastNameLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtWorkingDateLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtActualHoursLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtMinimumHoursLabel = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Me.txtFooter1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TxtGF1ActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.txtGF1MinHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
        CType(Me.txtLastName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinimumHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWorkDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinHoursTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLastNameLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtWorkingDateLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHoursLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtMinimumHoursLabel, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TxtGF1ActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1MinHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.ColumnSpacing = 0.0!
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtLastName, Me.txtActualHours, Me.txtMinimumHours, Me.txtWorkDate, Me.TextBox3})
        Me.Detail.Height = 0.2413333!
        Me.Detail.Name = "Detail"
        '
        'txtLastName
        '
        Me.txtLastName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtLastName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLastName.DataField = "FullName"
        Me.txtLastName.Height = 0.125!
        Me.txtLastName.Left = 0.05!
        Me.txtLastName.Name = "txtLastName"
        Me.txtLastName.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtLastName.Tag = "detail"
        Me.txtLastName.Text = Nothing
        Me.txtLastName.Top = 0.0!
        Me.txtLastName.Width = 3.469!
        '
        'txtActualHours
        '
        Me.txtActualHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtActualHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHours.DataField = "ActualHours"
        Me.txtActualHours.Height = 0.125!
        Me.txtActualHours.Left = 4.519!
        Me.txtActualHours.Name = "txtActualHours"
        Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
        Me.txtActualHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtActualHours.Tag = "detail"
        Me.txtActualHours.Text = Nothing
        Me.txtActualHours.Top = 0.0!
        Me.txtActualHours.Width = 1.0!
        '
        'txtMinimumHours
        '
        Me.txtMinimumHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtMinimumHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinimumHours.DataField = "MinimumHours"
        Me.txtMinimumHours.Height = 0.125!
        Me.txtMinimumHours.Left = 5.519!
        Me.txtMinimumHours.Name = "txtMinimumHours"
        Me.txtMinimumHours.OutputFormat = resources.GetString("txtMinimumHours.OutputFormat")
        Me.txtMinimumHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtMinimumHours.Tag = "detail"
        Me.txtMinimumHours.Text = Nothing
        Me.txtMinimumHours.Top = 0.0!
        Me.txtMinimumHours.Width = 0.95!
        '
        'txtWorkDate
        '
        Me.txtWorkDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtWorkDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWorkDate.DataField = "WorkDate"
        Me.txtWorkDate.Height = 0.125!
        Me.txtWorkDate.Left = 3.519!
        Me.txtWorkDate.Name = "txtWorkDate"
        Me.txtWorkDate.OutputFormat = resources.GetString("txtWorkDate.OutputFormat")
        Me.txtWorkDate.Style = "font-size: 7pt; text-align: center; text-justify: auto; ddo-char-set: 1"
        Me.txtWorkDate.Tag = "detail"
        Me.txtWorkDate.Text = Nothing
        Me.txtWorkDate.Top = 0.0!
        Me.txtWorkDate.Width = 1.0!
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "Remaining"
        Me.TextBox3.Height = 0.125!
        Me.TextBox3.Left = 6.469!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.OutputFormat = resources.GetString("TextBox3.OutputFormat")
        Me.TextBox3.Style = "font-size: 7pt; text-align: right"
        Me.TextBox3.Tag = "detail"
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0.0!
        Me.TextBox3.Width = 0.9499998!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.03124999!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1, Me.txtActualHoursTotal, Me.txtMinHoursTotal, Me.TextBox5})
        Me.ReportFooter.Height = 0.1666667!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'TextBox1
        '
        Me.TextBox1.Height = 0.13!
        Me.TextBox1.Left = 0.0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.TextBox1.Text = "Grand Totals:"
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 4.519!
        '
        'txtActualHoursTotal
        '
        Me.txtActualHoursTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHoursTotal.DataField = "ActualHours"
        Me.txtActualHoursTotal.Height = 0.13!
        Me.txtActualHoursTotal.Left = 4.519!
        Me.txtActualHoursTotal.Name = "txtActualHoursTotal"
        Me.txtActualHoursTotal.OutputFormat = resources.GetString("txtActualHoursTotal.OutputFormat")
        Me.txtActualHoursTotal.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.txtActualHoursTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtActualHoursTotal.Text = Nothing
        Me.txtActualHoursTotal.Top = 0.0!
        Me.txtActualHoursTotal.Width = 1.0!
        '
        'txtMinHoursTotal
        '
        Me.txtMinHoursTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinHoursTotal.DataField = "MinimumHours"
        Me.txtMinHoursTotal.Height = 0.13!
        Me.txtMinHoursTotal.Left = 5.519!
        Me.txtMinHoursTotal.Name = "txtMinHoursTotal"
        Me.txtMinHoursTotal.OutputFormat = resources.GetString("txtMinHoursTotal.OutputFormat")
        Me.txtMinHoursTotal.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.txtMinHoursTotal.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtMinHoursTotal.Text = Nothing
        Me.txtMinHoursTotal.Top = 0.0!
        Me.txtMinHoursTotal.Width = 0.9499997!
        '
        'TextBox5
        '
        Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.DataField = "Remaining"
        Me.TextBox5.Height = 0.125!
        Me.TextBox5.Left = 6.469!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
        Me.TextBox5.Style = "font-size: 8pt; font-weight: bold; text-align: right"
        Me.TextBox5.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 0.0!
        Me.TextBox5.Width = 0.95!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtLastNameLabel, Me.txtWorkingDateLabel, Me.txtActualHoursLabel, Me.txtMinimumHoursLabel, Me.TextBox2})
        Me.PageHeader.Height = 0.28125!
        Me.PageHeader.Name = "PageHeader"
        '
        'txtLastNameLabel
        '
        Me.txtLastNameLabel.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtLastNameLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLastNameLabel.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtLastNameLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLastNameLabel.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtLastNameLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLastNameLabel.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtLastNameLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLastNameLabel.Height = 0.2!
        Me.txtLastNameLabel.Left = 0.05!
        Me.txtLastNameLabel.Name = "txtLastNameLabel"
        Me.txtLastNameLabel.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtLastNameLabel.Tag = "header"
        Me.txtLastNameLabel.Text = "Full Name"
        Me.txtLastNameLabel.Top = 0.062!
        Me.txtLastNameLabel.Width = 3.469!
        '
        'txtWorkingDateLabel
        '
        Me.txtWorkingDateLabel.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtWorkingDateLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWorkingDateLabel.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtWorkingDateLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWorkingDateLabel.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtWorkingDateLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWorkingDateLabel.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtWorkingDateLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtWorkingDateLabel.Height = 0.2!
        Me.txtWorkingDateLabel.Left = 3.519!
        Me.txtWorkingDateLabel.Name = "txtWorkingDateLabel"
        Me.txtWorkingDateLabel.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtWorkingDateLabel.Tag = "header"
        Me.txtWorkingDateLabel.Text = "Working Date"
        Me.txtWorkingDateLabel.Top = 0.062!
        Me.txtWorkingDateLabel.Width = 1.0!
        '
        'txtActualHoursLabel
        '
        Me.txtActualHoursLabel.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtActualHoursLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHoursLabel.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtActualHoursLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHoursLabel.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtActualHoursLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHoursLabel.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtActualHoursLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHoursLabel.Height = 0.2!
        Me.txtActualHoursLabel.Left = 4.519!
        Me.txtActualHoursLabel.Name = "txtActualHoursLabel"
        Me.txtActualHoursLabel.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtActualHoursLabel.Tag = "header"
        Me.txtActualHoursLabel.Text = "Actual Hours"
        Me.txtActualHoursLabel.Top = 0.062!
        Me.txtActualHoursLabel.Width = 1.0!
        '
        'txtMinimumHoursLabel
        '
        Me.txtMinimumHoursLabel.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMinimumHoursLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinimumHoursLabel.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMinimumHoursLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinimumHoursLabel.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMinimumHoursLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinimumHoursLabel.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtMinimumHoursLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtMinimumHoursLabel.Height = 0.2!
        Me.txtMinimumHoursLabel.Left = 5.519!
        Me.txtMinimumHoursLabel.Name = "txtMinimumHoursLabel"
        Me.txtMinimumHoursLabel.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.txtMinimumHoursLabel.Tag = "header"
        Me.txtMinimumHoursLabel.Text = "Minimum Hours"
        Me.txtMinimumHoursLabel.Top = 0.062!
        Me.txtMinimumHoursLabel.Width = 0.95!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Height = 0.2!
        Me.TextBox2.Left = 6.469!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 7pt; font-weight: bold; text-align: center; vertical-align: middle"
        Me.TextBox2.Tag = "header"
        Me.TextBox2.Text = "Remaining"
        Me.TextBox2.Top = 0.062!
        Me.TextBox2.Width = 0.9499998!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.01041667!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.Height = 0.1458333!
        Me.GroupHeader1.Name = "GroupHeader1"
        '
        'txtHeader1
        '
        Me.txtHeader1.Height = 0.13!
        Me.txtHeader1.Left = 0.0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0.0!
        Me.txtHeader1.Width = 4.519!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFooter1, Me.TxtGF1ActualHours, Me.txtGF1MinHours, Me.TextBox4})
        Me.GroupFooter1.Height = 0.1666667!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtFooter1
        '
        Me.txtFooter1.Height = 0.12!
        Me.txtFooter1.Left = 0.0!
        Me.txtFooter1.Name = "txtFooter1"
        Me.txtFooter1.Style = "font-size: 7pt; font-weight: normal; text-align: right"
        Me.txtFooter1.Text = Nothing
        Me.txtFooter1.Top = 0.0!
        Me.txtFooter1.Width = 4.519!
        '
        'TxtGF1ActualHours
        '
        Me.TxtGF1ActualHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TxtGF1ActualHours.DataField = "ActualHours"
        Me.TxtGF1ActualHours.Height = 0.12!
        Me.TxtGF1ActualHours.Left = 4.519!
        Me.TxtGF1ActualHours.Name = "TxtGF1ActualHours"
        Me.TxtGF1ActualHours.OutputFormat = resources.GetString("TxtGF1ActualHours.OutputFormat")
        Me.TxtGF1ActualHours.Style = "font-size: 7pt; font-weight: normal; text-align: right"
        Me.TxtGF1ActualHours.SummaryGroup = "GroupHeader1"
        Me.TxtGF1ActualHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TxtGF1ActualHours.Text = Nothing
        Me.TxtGF1ActualHours.Top = 0.0!
        Me.TxtGF1ActualHours.Width = 1.0!
        '
        'txtGF1MinHours
        '
        Me.txtGF1MinHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtGF1MinHours.DataField = "MinimumHours"
        Me.txtGF1MinHours.Height = 0.12!
        Me.txtGF1MinHours.Left = 5.519!
        Me.txtGF1MinHours.Name = "txtGF1MinHours"
        Me.txtGF1MinHours.OutputFormat = resources.GetString("txtGF1MinHours.OutputFormat")
        Me.txtGF1MinHours.Style = "font-size: 7pt; font-weight: normal; text-align: right"
        Me.txtGF1MinHours.SummaryGroup = "GroupHeader1"
        Me.txtGF1MinHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtGF1MinHours.Text = Nothing
        Me.txtGF1MinHours.Top = 0.0!
        Me.txtGF1MinHours.Width = 0.9499998!
        '
        'TextBox4
        '
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.DataField = "Remaining"
        Me.TextBox4.Height = 0.125!
        Me.TextBox4.Left = 6.469001!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.OutputFormat = resources.GetString("TextBox4.OutputFormat")
        Me.TextBox4.Style = "font-size: 7pt; text-align: right"
        Me.TextBox4.SummaryGroup = "GroupHeader1"
        Me.TextBox4.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox4.Text = Nothing
        Me.TextBox4.Top = 0.0!
        Me.TextBox4.Width = 0.95!
        '
        'rptAdminEmployeeActualHours
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 7.49!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.GroupFooter1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold; f" &
            "ont-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
        CType(Me.txtLastName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinimumHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWorkDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinHoursTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLastNameLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtWorkingDateLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHoursLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtMinimumHoursLabel, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TxtGF1ActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1MinHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    Private Sub Detail_Format(sender As Object, e As System.EventArgs) Handles Detail.Format

    End Sub

    ''' <summary>
    ''' ReportStart fires once per run, before any section is formatted.
    ''' </summary>
    Private Sub rptAdminEmployeeActualHours_ReportStart(sender As Object, e As System.EventArgs) Handles Me.ReportStart
        ' The number between the bars matches S_35800 in the language table, and the text after it
        ' matches that entry's English text.
        setLayout(Me, localize("|35800|Employee Actual Hours|"), 1, "", 1, Nothing, "")
    End Sub

    Private Sub GroupFooter1_Format(sender As Object, e As System.EventArgs) Handles GroupFooter1.Format
        ' The group footer formats after its own group header, so txtHeader1 still holds this
        ' group's caption; a blank caption falls back to the plain "Subtotals:" label.
        If Len(m.OverrideBlank(txtHeader1.Value, "")) > 0 Then
            ' The result is the localized 33615 text with the header value appended as is.
            txtFooter1.Text = localize("|33615|Subtotals for|") & m.OverrideBlank(txtHeader1.Value, "")
        Else
            ' Key 35801 matches S_35801 in the language table, so renumbering it means changing
            ' both places.
            txtFooter1.Text = localize("|35801|Subtotals: |")
        End If
    End Sub

End Class
End Namespace
