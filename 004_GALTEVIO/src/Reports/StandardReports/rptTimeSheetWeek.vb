' Builds a landscape weekly time sheet with one sheet per TimeSheetKey group, seven day columns, a
' row total and optional REG, O/T and D/T columns. ReportStart runs first: it may widen the layout
' through FormatCustomization, applies the shared layout, then labels the seven day headings from
' one start date. PageHeader_Format prints the start and end of that same range on each page.
' Detail_Format builds the project, task and service texts, fills the day cells and the row total,
' and adds each value into the class-level running sums. TimeSheetKeyHeader_Format then writes the
' employee and approver names and copies those running sums into the footer total boxes.
Imports System.Net.Mail
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Reports.Framework
Imports System.Text
Imports GrapeCity.ActiveReports.SectionReportModel



Namespace Reports.StandardReports

    ''' <summary>
    ''' Prints one weekly sheet per TimeSheetKey. Rows are grouped on that field, and the group
    ''' footer forces a new page after each sheet. Days are columns offset from a single start date.
    ''' </summary>
    Public Class rptTimeSheetWeek
        Inherits ActiveReportBase

        ''' <summary>
        ''' Per-day running sums, added to in Detail_Format for each nonzero day cell and read in
        ''' TimeSheetKeyHeader_Format. This class only ever adds to them, so each holds the sum over
        ''' every row formatted so far.
        ''' </summary>
        Private dFirstTotHours As Double = 0
        Private dSecondTotHours As Double = 0
        Private dThirdTotHours As Double = 0
        Private dFourthTotHours As Double = 0
        Private dFifthTotHours As Double = 0
        Private dSixthTotHours As Double = 0
        Private dSeventhTotHours As Double = 0
        ''' <summary>
        ''' Sum of every row's total, so it always equals the sum of the seven day sums above. For
        ''' example, day sums of 8, 8 and 7.25 give 23.25.
        ''' </summary>
        Private dWeekTotHours As Double = 0
        ''' <summary>
        ''' Read only in ReportStart, so it must be set before the report runs. When True, three
        ''' REG, O/T and D/T columns are added to the right of Total.
        ''' </summary>
        Public addColumns As Boolean = False
        ''' <summary>
        ''' Passed to FormatMonthDay for each of the seven day headings and read nowhere else. Set
        ''' it before the run, like addColumns and startDate.
        ''' </summary>
        Public culture As Integer
        ''' <summary>
        ''' A Date cannot hold Nothing, so this is really Date.MinValue. Left at that, the start
        ''' date comes from the StartDate field, or from Now if that field is null.
        ''' </summary>
        Public startDate As Date = Nothing
        ''' <summary>
        ''' WithEvents lets the Handles clauses below bind the Format events of PageHeader,
        ''' TimeSheetKeyHeader and Detail. The footer sections have no handlers in this class.
        ''' </summary>
        Private WithEvents PageHeader As PageHeader
        Private WithEvents TimeSheetKeyHeader As GroupHeader
        Private WithEvents Detail As Detail
        Private WithEvents TimeSheetKeyFooter As GroupFooter
        Private WithEvents PageFooter As PageFooter
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        Private Shape1 As Shape
        Private Label1 As Label
        Private Label2 As Label
        ''' <summary>
        ''' Both boxes get their values in PageHeader_Format, so the empty designer text is always
        ''' replaced.
        ''' </summary>
        Private txtStartDate As TextBox
        Private txtEndDate As TextBox
        Private ProjectLabel As Label
        Private TaskLabel As Label
        Private Label13 As Label
        ''' <summary>
        ''' Text is set once in ReportStart. Each day label shares its Left value with the matching
        ''' day cell, for example 4.6875 for lblFirstDay and FirstHours.
        ''' </summary>
        Private lblFirstDay As Label
        Private lblSecondDay As Label
        Private lblThirdDay As Label
        Private lblFourthDay As Label
        Private lblFifthDay As Label
        Private lblSixthDay As Label
        Private lblSeventhDay As Label
        Private lblTotal As Label
        ''' <summary>
        ''' Both boxes sit in the page header but are filled from TimeSheetKeyHeader_Format.
        ''' </summary>
        Private txtUserSignature As TextBox
        ''' <summary>
        ''' Hidden in the designer and stacked above the heading row. FormatCustomization moves them
        ''' beside lblTotal.
        ''' </summary>
        Private lblExtra1 As Label
        Private lblExtra2 As Label
        Private lblExtra3 As Label
        Private txtApproverName As TextBox
        Private Line1 As Line
        Private Line2 As Line
        Private Project As TextBox
        Private Task As TextBox
        Private Service As TextBox
        ''' <summary>
        ''' These cells have a DataField, but Detail_Format overwrites their Text on every row.
        ''' </summary>
        Private FirstHours As TextBox
        Private SecondHours As TextBox
        Private ThirdHours As TextBox
        Private FourthHours As TextBox
        Private FifthHours As TextBox
        Private SixthHours As TextBox
        Private SeventhHours As TextBox
        Private WeekHours As TextBox
        ''' <summary>
        ''' Unbound labels, unlike the day cells. They stay hidden unless FormatCustomization runs.
        ''' </summary>
        Private Extra1 As Label
        Private Extra2 As Label
        Private Extra3 As Label
        ''' <summary>
        ''' Hidden copy of the grouping field. TimeSheetKeyHeader groups on the same field name.
        ''' </summary>
        Private TimeSheetKey As TextBox
        ''' <summary>
        ''' Footer boxes. TimeSheetKeyHeader_Format sets their Text from the running sums, and the
        ''' designer also gives them SubTotal summaries over the matching day fields.
        ''' </summary>
        Private FirstTotHours As TextBox
        Private SecondTotHours As TextBox
        Private ThirdTotHours As TextBox
        Private FourthTotHours As TextBox
        Private FifthTotHours As TextBox
        Private SixthTotHours As TextBox
        Private SeventhTotHours As TextBox
        Private WeekTotHours As TextBox
        Private Label14 As Label
        Private TotExtra1 As Label
        Private TotExtra2 As Label
        Private TotExtra3 As Label

        ''' <summary>
        ''' Only builds the controls and loads the text table. addColumns, culture and startDate are
        ''' read only in event handlers, so setting them after construction and before the run still
        ''' takes effect.
        ''' </summary>
        Public Sub New()

            MyBase.New()

            InitializeComponent()
            ' Keys in this table are the control names used in this class, plus S_36100, which
            ' matches the key passed to localize in ReportStart. Rename a control and its key
            ' together.
            loadLanguage("{'Project':{'FR':'Projet','stringKey':34819,'text':'Project','ES':'Proyecto','DE':'Projekt'},'S_36100':{'text':'Time Sheet','DE':'Arbeitszeittabelle','stringKey':36100,'ES':'Hoja de tiempo','FR':'Feuille de temps'},'SixthTotHours':{},'FourthHours':{'FR':'Heures','stringKey':34820,'text':'Hours','ES':'Horas','DE':'Stunden'},'FourthTotHours':{},'FirstHours':{'text':'Hours','stringKey':34820},'WeekHours':{'FR':'Total','stringKey':34821,'text':'Total','ES':'Total','DE':'gesamt'},'FifthTotHours':{},'txtEndDate':{},'SeventhHours':{'text':'Hours','stringKey':34820},'SixthHours':{'text':'Hours','stringKey':34820},'txtApproverName':{'FR':'Champ16','stringKey':34822,'text':'Field16','ES':'Campo16','DE':'Feld16'},'SecondHours':{'text':'Hours','stringKey':34820},'Service':{'FR':'Service','stringKey':34823,'text':'Service','ES':'Servicio','DE':'Service'},'FifthHours':{'text':'Hours','stringKey':34820},'Task':{'FR':'Tâche','stringKey':34824,'text':'Task','ES':'Tarea','DE':'Aufgabe'},'ThirdTotHours':{},'SecondTotHours':{},'ThirdHours':{'text':'Hours','stringKey':34820},'WeekTotHours':{},'txtStartDate':{},'SeventhTotHours':{},'txtUserSignature':{'text':'Field16','stringKey':34822},'FirstTotHours':{},'TimeSheetKey':{'FR':'TimeSheetKey (en)','stringKey':34825,'text':'TimeSheetKey','ES':'TimeSheetKey','DE':'TimeSheetKey'}}")
        End Sub

#Region " ActiveReports Designer generated code "

        'NOTE: The following procedure is required by the ActiveReports Designer
        'and can be modified using the ActiveReports Designer.
        'Do not modify it using the code editor.
        Private Sub InitializeComponent()
            Dim _PAR_ComponentDb As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTimeSheetWeek))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.Project = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Task = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Service = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.FirstHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.SecondHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.ThirdHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.FourthHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.FifthHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.SixthHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.SeventhHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.WeekHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Extra1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Extra2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Extra3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.TimeSheetKey = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
            Me.Shape1 = New GrapeCity.ActiveReports.SectionReportModel.Shape()
            Me.Label1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtStartDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtEndDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.ProjectLabel = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.TaskLabel = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.Label13 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblFirstDay = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblSecondDay = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblThirdDay = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblFourthDay = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblFifthDay = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblSixthDay = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblSeventhDay = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblTotal = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtUserSignature = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.lblExtra1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblExtra2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.lblExtra3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.txtApproverName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
            Me.TimeSheetKeyHeader = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
            Me.TimeSheetKeyFooter = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
            Me.FirstTotHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.SecondTotHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.ThirdTotHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.FourthTotHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.FifthTotHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.SixthTotHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.SeventhTotHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.WeekTotHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Label14 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.TotExtra1 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.TotExtra2 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            Me.TotExtra3 = New GrapeCity.ActiveReports.SectionReportModel.Label()
            CType(Me.Project, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Task, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Service, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.FirstHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.SecondHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ThirdHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.FourthHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.FifthHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.SixthHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.SeventhHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.WeekHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Extra1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Extra2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Extra3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TimeSheetKey, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtEndDate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ProjectLabel, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TaskLabel, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label13, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblFirstDay, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblSecondDay, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblThirdDay, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblFourthDay, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblFifthDay, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblSixthDay, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblSeventhDay, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtUserSignature, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblExtra1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblExtra2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.lblExtra3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtApproverName, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.FirstTotHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.SecondTotHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.ThirdTotHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.FourthTotHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.FifthTotHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.SixthTotHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.SeventhTotHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.WeekTotHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Label14, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TotExtra1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TotExtra2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TotExtra3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.ColumnSpacing = 0.0!
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Project, Me.Task, Me.Service, Me.FirstHours, Me.SecondHours, Me.ThirdHours, Me.FourthHours, Me.FifthHours, Me.SixthHours, Me.SeventhHours, Me.WeekHours, Me.Extra1, Me.Extra2, Me.Extra3, Me.TimeSheetKey})
            Me.Detail.Height = 0.1763889!
            Me.Detail.KeepTogether = True
            Me.Detail.Name = "Detail"
            '
            'Project
            '
            Me.Project.Height = 0.15625!
            Me.Project.Left = 0.05208338!
            Me.Project.Name = "Project"
            Me.Project.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Project.Tag = "detail"
            Me.Project.Text = "Project"
            Me.Project.Top = 0.0!
            Me.Project.Width = 1.666667!
            '
            'Task
            '
            Me.Task.Height = 0.15625!
            Me.Task.Left = 1.71875!
            Me.Task.Name = "Task"
            Me.Task.Style = "font-size: 8pt; text-align: left; ddo-char-set: 1"
            Me.Task.Tag = "detail"
            Me.Task.Text = "Task"
            Me.Task.Top = 0.0!
            Me.Task.Width = 1.604167!
            '
            'Service
            '
            Me.Service.Height = 0.15625!
            Me.Service.Left = 3.322917!
            Me.Service.Name = "Service"
            Me.Service.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.Service.Tag = "detail"
            Me.Service.Text = "Service"
            Me.Service.Top = 0.0!
            Me.Service.Width = 1.364583!
            '
            'FirstHours
            '
            Me.FirstHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.FirstHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.FirstHours.DataField = "FirstHours"
            Me.FirstHours.Height = 0.15625!
            Me.FirstHours.Left = 4.6875!
            Me.FirstHours.Name = "FirstHours"
            Me.FirstHours.OutputFormat = resources.GetString("FirstHours.OutputFormat")
            Me.FirstHours.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.FirstHours.Tag = "detail"
            Me.FirstHours.Text = "Hours"
            Me.FirstHours.Top = 0.0!
            Me.FirstHours.Width = 0.625!
            '
            'SecondHours
            '
            Me.SecondHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.SecondHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.SecondHours.DataField = "SecondHours"
            Me.SecondHours.Height = 0.15625!
            Me.SecondHours.Left = 5.3125!
            Me.SecondHours.Name = "SecondHours"
            Me.SecondHours.OutputFormat = resources.GetString("SecondHours.OutputFormat")
            Me.SecondHours.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.SecondHours.Tag = "detail"
            Me.SecondHours.Text = "Hours"
            Me.SecondHours.Top = 0.0!
            Me.SecondHours.Width = 0.625!
            '
            'ThirdHours
            '
            Me.ThirdHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.ThirdHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.ThirdHours.DataField = "ThirdHours"
            Me.ThirdHours.Height = 0.15625!
            Me.ThirdHours.Left = 5.9375!
            Me.ThirdHours.Name = "ThirdHours"
            Me.ThirdHours.OutputFormat = resources.GetString("ThirdHours.OutputFormat")
            Me.ThirdHours.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.ThirdHours.Tag = "detail"
            Me.ThirdHours.Text = "Hours"
            Me.ThirdHours.Top = 0.0!
            Me.ThirdHours.Width = 0.625!
            '
            'FourthHours
            '
            Me.FourthHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.FourthHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.FourthHours.DataField = "FourthHours"
            Me.FourthHours.Height = 0.15625!
            Me.FourthHours.Left = 6.5625!
            Me.FourthHours.Name = "FourthHours"
            Me.FourthHours.OutputFormat = resources.GetString("FourthHours.OutputFormat")
            Me.FourthHours.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.FourthHours.Tag = "detail"
            Me.FourthHours.Text = "Hours"
            Me.FourthHours.Top = 0.0!
            Me.FourthHours.Width = 0.625!
            '
            'FifthHours
            '
            Me.FifthHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.FifthHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.FifthHours.DataField = "FifthHours"
            Me.FifthHours.Height = 0.15625!
            Me.FifthHours.Left = 7.1875!
            Me.FifthHours.Name = "FifthHours"
            Me.FifthHours.OutputFormat = resources.GetString("FifthHours.OutputFormat")
            Me.FifthHours.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.FifthHours.Tag = "detail"
            Me.FifthHours.Text = "Hours"
            Me.FifthHours.Top = 0.0!
            Me.FifthHours.Width = 0.625!
            '
            'SixthHours
            '
            Me.SixthHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.SixthHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.SixthHours.DataField = "SixthHours"
            Me.SixthHours.Height = 0.15625!
            Me.SixthHours.Left = 7.8125!
            Me.SixthHours.Name = "SixthHours"
            Me.SixthHours.OutputFormat = resources.GetString("SixthHours.OutputFormat")
            Me.SixthHours.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.SixthHours.Tag = "detail"
            Me.SixthHours.Text = "Hours"
            Me.SixthHours.Top = 0.0!
            Me.SixthHours.Width = 0.625!
            '
            'SeventhHours
            '
            Me.SeventhHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.SeventhHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.SeventhHours.DataField = "SeventhHours"
            Me.SeventhHours.Height = 0.15625!
            Me.SeventhHours.Left = 8.4375!
            Me.SeventhHours.Name = "SeventhHours"
            Me.SeventhHours.OutputFormat = resources.GetString("SeventhHours.OutputFormat")
            Me.SeventhHours.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.SeventhHours.Tag = "detail"
            Me.SeventhHours.Text = "Hours"
            Me.SeventhHours.Top = 0.0!
            Me.SeventhHours.Width = 0.625!
            '
            'WeekHours
            '
            Me.WeekHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.WeekHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.WeekHours.DataField = "WeekHours"
            Me.WeekHours.Height = 0.15625!
            Me.WeekHours.Left = 9.0625!
            Me.WeekHours.Name = "WeekHours"
            Me.WeekHours.OutputFormat = resources.GetString("WeekHours.OutputFormat")
            Me.WeekHours.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.WeekHours.Tag = "detail"
            Me.WeekHours.Text = "Total"
            Me.WeekHours.Top = 0.0!
            Me.WeekHours.Width = 0.625!
            '
            'Extra1
            '
            Me.Extra1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.Extra1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Extra1.Height = 0.156!
            Me.Extra1.HyperLink = Nothing
            Me.Extra1.Left = 8.333333!
            Me.Extra1.Name = "Extra1"
            Me.Extra1.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
            Me.Extra1.Text = "Extra"
            Me.Extra1.Top = 0.1666667!
            Me.Extra1.Visible = False
            Me.Extra1.Width = 0.625!
            '
            'Extra2
            '
            Me.Extra2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.Extra2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Extra2.Height = 0.156!
            Me.Extra2.HyperLink = Nothing
            Me.Extra2.Left = 9.020833!
            Me.Extra2.Name = "Extra2"
            Me.Extra2.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
            Me.Extra2.Text = "Extra"
            Me.Extra2.Top = 0.1562501!
            Me.Extra2.Visible = False
            Me.Extra2.Width = 0.625!
            '
            'Extra3
            '
            Me.Extra3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.Extra3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Extra3.Height = 0.156!
            Me.Extra3.HyperLink = Nothing
            Me.Extra3.Left = 7.6875!
            Me.Extra3.Name = "Extra3"
            Me.Extra3.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-ch" &
    "ar-set: 1"
            Me.Extra3.Text = "Extra"
            Me.Extra3.Top = 0.1666667!
            Me.Extra3.Visible = False
            Me.Extra3.Width = 0.625!
            '
            'TimeSheetKey
            '
            Me.TimeSheetKey.DataField = "TimeSheetKey"
            Me.TimeSheetKey.Height = 0.15625!
            Me.TimeSheetKey.Left = 6.541667!
            Me.TimeSheetKey.Name = "TimeSheetKey"
            Me.TimeSheetKey.OutputFormat = resources.GetString("TimeSheetKey.OutputFormat")
            Me.TimeSheetKey.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.TimeSheetKey.Text = "TimeSheetKey"
            Me.TimeSheetKey.Top = 0.1770833!
            Me.TimeSheetKey.Visible = False
            Me.TimeSheetKey.Width = 0.625!
            '
            'PageHeader
            '
            Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Shape1, Me.Label1, Me.Label2, Me.txtStartDate, Me.txtEndDate, Me.ProjectLabel, Me.TaskLabel, Me.Label13, Me.lblFirstDay, Me.lblSecondDay, Me.lblThirdDay, Me.lblFourthDay, Me.lblFifthDay, Me.lblSixthDay, Me.lblSeventhDay, Me.lblTotal, Me.txtUserSignature, Me.lblExtra1, Me.lblExtra2, Me.lblExtra3, Me.txtApproverName, Me.Line1, Me.Line2})
            Me.PageHeader.Height = 1.540972!
            Me.PageHeader.Name = "PageHeader"
            '
            'Shape1
            '
            Me.Shape1.Height = 0.5!
            Me.Shape1.Left = 7.21875!
            Me.Shape1.Name = "Shape1"
            Me.Shape1.RoundingRadius = New GrapeCity.ActiveReports.Controls.CornersRadius(9.999999!)
            Me.Shape1.Tag = "aboveHeadingLine"
            Me.Shape1.Top = 0.03125!
            Me.Shape1.Width = 2.53125!
            '
            'Label1
            '
            Me.Label1.Height = 0.1875!
            Me.Label1.HyperLink = Nothing
            Me.Label1.Left = 7.25!
            Me.Label1.Name = "Label1"
            Me.Label1.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Label1.Tag = "aboveHeadingLine"
            Me.Label1.Text = "Starting Date"
            Me.Label1.Top = 0.09375!
            Me.Label1.Width = 1.1875!
            '
            'Label2
            '
            Me.Label2.Height = 0.1875!
            Me.Label2.HyperLink = Nothing
            Me.Label2.Left = 7.25!
            Me.Label2.Name = "Label2"
            Me.Label2.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.Label2.Tag = "aboveHeadingLine"
            Me.Label2.Text = "Ending Date"
            Me.Label2.Top = 0.28125!
            Me.Label2.Width = 1.1875!
            '
            'txtStartDate
            '
            Me.txtStartDate.Height = 0.1875!
            Me.txtStartDate.Left = 8.46875!
            Me.txtStartDate.Name = "txtStartDate"
            Me.txtStartDate.OutputFormat = resources.GetString("txtStartDate.OutputFormat")
            Me.txtStartDate.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtStartDate.Tag = "aboveHeadingLine"
            Me.txtStartDate.Top = 0.09375!
            Me.txtStartDate.Width = 1.21875!
            '
            'txtEndDate
            '
            Me.txtEndDate.Height = 0.1875!
            Me.txtEndDate.Left = 8.46875!
            Me.txtEndDate.Name = "txtEndDate"
            Me.txtEndDate.OutputFormat = resources.GetString("txtEndDate.OutputFormat")
            Me.txtEndDate.Style = "font-size: 8pt; text-align: right; ddo-char-set: 1"
            Me.txtEndDate.Tag = "aboveHeadingLine"
            Me.txtEndDate.Top = 0.28125!
            Me.txtEndDate.Width = 1.21875!
            '
            'ProjectLabel
            '
            Me.ProjectLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.ProjectLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.ProjectLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.ProjectLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.ProjectLabel.Height = 0.2916667!
            Me.ProjectLabel.HyperLink = Nothing
            Me.ProjectLabel.Left = 0.05208338!
            Me.ProjectLabel.Name = "ProjectLabel"
            Me.ProjectLabel.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.ProjectLabel.Tag = "heading"
            Me.ProjectLabel.Text = " Project \ Campaign"
            Me.ProjectLabel.Top = 1.239583!
            Me.ProjectLabel.Width = 1.666667!
            '
            'TaskLabel
            '
            Me.TaskLabel.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TaskLabel.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TaskLabel.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TaskLabel.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TaskLabel.Height = 0.2916667!
            Me.TaskLabel.HyperLink = Nothing
            Me.TaskLabel.Left = 1.71875!
            Me.TaskLabel.Name = "TaskLabel"
            Me.TaskLabel.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.TaskLabel.Tag = "heading"
            Me.TaskLabel.Text = "Task"
            Me.TaskLabel.Top = 1.239583!
            Me.TaskLabel.Width = 1.604167!
            '
            'Label13
            '
            Me.Label13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Label13.Height = 0.2916667!
            Me.Label13.HyperLink = Nothing
            Me.Label13.Left = 3.322917!
            Me.Label13.Name = "Label13"
            Me.Label13.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.Label13.Tag = "heading"
            Me.Label13.Text = " Service"
            Me.Label13.Top = 1.239583!
            Me.Label13.Width = 1.364583!
            '
            'lblFirstDay
            '
            Me.lblFirstDay.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFirstDay.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFirstDay.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFirstDay.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFirstDay.Height = 0.2916667!
            Me.lblFirstDay.HyperLink = Nothing
            Me.lblFirstDay.Left = 4.6875!
            Me.lblFirstDay.Name = "lblFirstDay"
            Me.lblFirstDay.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.lblFirstDay.Tag = "heading"
            Me.lblFirstDay.Text = "Date "
            Me.lblFirstDay.Top = 1.239583!
            Me.lblFirstDay.Width = 0.625!
            '
            'lblSecondDay
            '
            Me.lblSecondDay.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSecondDay.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSecondDay.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSecondDay.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSecondDay.Height = 0.2916667!
            Me.lblSecondDay.HyperLink = Nothing
            Me.lblSecondDay.Left = 5.3125!
            Me.lblSecondDay.Name = "lblSecondDay"
            Me.lblSecondDay.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.lblSecondDay.Tag = "heading"
            Me.lblSecondDay.Text = "Date "
            Me.lblSecondDay.Top = 1.239583!
            Me.lblSecondDay.Width = 0.625!
            '
            'lblThirdDay
            '
            Me.lblThirdDay.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblThirdDay.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblThirdDay.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblThirdDay.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblThirdDay.Height = 0.2916667!
            Me.lblThirdDay.HyperLink = Nothing
            Me.lblThirdDay.Left = 5.9375!
            Me.lblThirdDay.Name = "lblThirdDay"
            Me.lblThirdDay.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.lblThirdDay.Tag = "heading"
            Me.lblThirdDay.Text = "Date "
            Me.lblThirdDay.Top = 1.239583!
            Me.lblThirdDay.Width = 0.625!
            '
            'lblFourthDay
            '
            Me.lblFourthDay.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFourthDay.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFourthDay.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFourthDay.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFourthDay.Height = 0.2916667!
            Me.lblFourthDay.HyperLink = Nothing
            Me.lblFourthDay.Left = 6.5625!
            Me.lblFourthDay.Name = "lblFourthDay"
            Me.lblFourthDay.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.lblFourthDay.Tag = "heading"
            Me.lblFourthDay.Text = "Date "
            Me.lblFourthDay.Top = 1.239583!
            Me.lblFourthDay.Width = 0.625!
            '
            'lblFifthDay
            '
            Me.lblFifthDay.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFifthDay.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFifthDay.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFifthDay.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblFifthDay.Height = 0.2916667!
            Me.lblFifthDay.HyperLink = Nothing
            Me.lblFifthDay.Left = 7.1875!
            Me.lblFifthDay.Name = "lblFifthDay"
            Me.lblFifthDay.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.lblFifthDay.Tag = "heading"
            Me.lblFifthDay.Text = "Date "
            Me.lblFifthDay.Top = 1.239583!
            Me.lblFifthDay.Width = 0.625!
            '
            'lblSixthDay
            '
            Me.lblSixthDay.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSixthDay.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSixthDay.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSixthDay.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSixthDay.Height = 0.2916667!
            Me.lblSixthDay.HyperLink = Nothing
            Me.lblSixthDay.Left = 7.8125!
            Me.lblSixthDay.Name = "lblSixthDay"
            Me.lblSixthDay.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.lblSixthDay.Tag = "heading"
            Me.lblSixthDay.Text = "Date "
            Me.lblSixthDay.Top = 1.239583!
            Me.lblSixthDay.Width = 0.625!
            '
            'lblSeventhDay
            '
            Me.lblSeventhDay.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSeventhDay.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSeventhDay.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSeventhDay.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblSeventhDay.Height = 0.2916667!
            Me.lblSeventhDay.HyperLink = Nothing
            Me.lblSeventhDay.Left = 8.4375!
            Me.lblSeventhDay.Name = "lblSeventhDay"
            Me.lblSeventhDay.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.lblSeventhDay.Tag = "heading"
            Me.lblSeventhDay.Text = "Date "
            Me.lblSeventhDay.Top = 1.24!
            Me.lblSeventhDay.Width = 0.625!
            '
            'lblTotal
            '
            Me.lblTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotal.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotal.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblTotal.Height = 0.2916667!
            Me.lblTotal.HyperLink = Nothing
            Me.lblTotal.Left = 9.0625!
            Me.lblTotal.Name = "lblTotal"
            Me.lblTotal.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.lblTotal.Tag = "heading"
            Me.lblTotal.Text = "Total "
            Me.lblTotal.Top = 1.239583!
            Me.lblTotal.Width = 0.625!
            '
            'txtUserSignature
            '
            Me.txtUserSignature.Height = 0.1875!
            Me.txtUserSignature.Left = 0.0625!
            Me.txtUserSignature.Name = "txtUserSignature"
            Me.txtUserSignature.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtUserSignature.Tag = "aboveHeadingLine"
            Me.txtUserSignature.Text = "Field16"
            Me.txtUserSignature.Top = 1.0!
            Me.txtUserSignature.Width = 3.229167!
            '
            'lblExtra1
            '
            Me.lblExtra1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra1.Height = 0.2916667!
            Me.lblExtra1.HyperLink = Nothing
            Me.lblExtra1.Left = 9.0625!
            Me.lblExtra1.Name = "lblExtra1"
            Me.lblExtra1.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.lblExtra1.Tag = "aboveHeadingLine"
            Me.lblExtra1.Text = "Extra 1"
            Me.lblExtra1.Top = 0.90625!
            Me.lblExtra1.Visible = False
            Me.lblExtra1.Width = 0.625!
            '
            'lblExtra2
            '
            Me.lblExtra2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra2.Height = 0.2916667!
            Me.lblExtra2.HyperLink = Nothing
            Me.lblExtra2.Left = 9.0625!
            Me.lblExtra2.Name = "lblExtra2"
            Me.lblExtra2.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.lblExtra2.Tag = "aboveHeadingLine"
            Me.lblExtra2.Text = "Extra 2"
            Me.lblExtra2.Top = 0.7291667!
            Me.lblExtra2.Visible = False
            Me.lblExtra2.Width = 0.625!
            '
            'lblExtra3
            '
            Me.lblExtra3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblExtra3.Height = 0.2916667!
            Me.lblExtra3.HyperLink = Nothing
            Me.lblExtra3.Left = 9.0625!
            Me.lblExtra3.Name = "lblExtra3"
            Me.lblExtra3.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.lblExtra3.Tag = "aboveHeadingLine"
            Me.lblExtra3.Text = "Extra 3"
            Me.lblExtra3.Top = 0.5625001!
            Me.lblExtra3.Visible = False
            Me.lblExtra3.Width = 0.625!
            '
            'txtApproverName
            '
            Me.txtApproverName.Height = 0.1875!
            Me.txtApproverName.Left = 4.975!
            Me.txtApproverName.Name = "txtApproverName"
            Me.txtApproverName.Style = "font-size: 8pt; ddo-char-set: 1"
            Me.txtApproverName.Tag = "aboveHeadingLine"
            Me.txtApproverName.Text = "Field16"
            Me.txtApproverName.Top = 1.00625!
            Me.txtApproverName.Width = 3.229167!
            '
            'Line1
            '
            Me.Line1.Height = 0.0!
            Me.Line1.Left = 0.07291666!
            Me.Line1.LineWeight = 1.0!
            Me.Line1.Name = "Line1"
            Me.Line1.Tag = "aboveHeadingLine"
            Me.Line1.Top = 0.9375!
            Me.Line1.Width = 3.885416!
            Me.Line1.X1 = 0.07291666!
            Me.Line1.X2 = 3.958333!
            Me.Line1.Y1 = 0.9375!
            Me.Line1.Y2 = 0.9375!
            '
            'Line2
            '
            Me.Line2.Height = 0.0!
            Me.Line2.Left = 4.979167!
            Me.Line2.LineWeight = 1.0!
            Me.Line2.Name = "Line2"
            Me.Line2.Tag = "aboveHeadingLine"
            Me.Line2.Top = 0.9375!
            Me.Line2.Width = 4.010416!
            Me.Line2.X1 = 4.979167!
            Me.Line2.X2 = 8.989583!
            Me.Line2.Y1 = 0.9375!
            Me.Line2.Y2 = 0.9375!
            '
            'PageFooter
            '
            Me.PageFooter.Height = 0.0!
            Me.PageFooter.Name = "PageFooter"
            '
            'TimeSheetKeyHeader
            '
            Me.TimeSheetKeyHeader.DataField = "TimeSheetKey"
            Me.TimeSheetKeyHeader.Height = 0.0!
            Me.TimeSheetKeyHeader.KeepTogether = True
            Me.TimeSheetKeyHeader.Name = "TimeSheetKeyHeader"
            '
            'TimeSheetKeyFooter
            '
            Me.TimeSheetKeyFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.FirstTotHours, Me.SecondTotHours, Me.ThirdTotHours, Me.FourthTotHours, Me.FifthTotHours, Me.SixthTotHours, Me.SeventhTotHours, Me.WeekTotHours, Me.Label14, Me.TotExtra1, Me.TotExtra2, Me.TotExtra3})
            Me.TimeSheetKeyFooter.Height = 0.5819445!
            Me.TimeSheetKeyFooter.KeepTogether = True
            Me.TimeSheetKeyFooter.Name = "TimeSheetKeyFooter"
            Me.TimeSheetKeyFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
            '
            'FirstTotHours
            '
            Me.FirstTotHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.FirstTotHours.DataField = "FirstHours"
            Me.FirstTotHours.Height = 0.21875!
            Me.FirstTotHours.Left = 4.75!
            Me.FirstTotHours.Name = "FirstTotHours"
            Me.FirstTotHours.OutputFormat = resources.GetString("FirstTotHours.OutputFormat")
            Me.FirstTotHours.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.FirstTotHours.SummaryGroup = "TimeSheetKeyHeader"
            Me.FirstTotHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.FirstTotHours.Text = Nothing
            Me.FirstTotHours.Top = 0.2916667!
            Me.FirstTotHours.Width = 0.625!
            '
            'SecondTotHours
            '
            Me.SecondTotHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.SecondTotHours.DataField = "SecondHours"
            Me.SecondTotHours.Height = 0.21875!
            Me.SecondTotHours.Left = 5.375!
            Me.SecondTotHours.Name = "SecondTotHours"
            Me.SecondTotHours.OutputFormat = resources.GetString("SecondTotHours.OutputFormat")
            Me.SecondTotHours.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.SecondTotHours.SummaryGroup = "TimeSheetKeyHeader"
            Me.SecondTotHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.SecondTotHours.Text = Nothing
            Me.SecondTotHours.Top = 0.2916667!
            Me.SecondTotHours.Width = 0.625!
            '
            'ThirdTotHours
            '
            Me.ThirdTotHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.ThirdTotHours.DataField = "ThirdHours"
            Me.ThirdTotHours.Height = 0.21875!
            Me.ThirdTotHours.Left = 6.0!
            Me.ThirdTotHours.Name = "ThirdTotHours"
            Me.ThirdTotHours.OutputFormat = resources.GetString("ThirdTotHours.OutputFormat")
            Me.ThirdTotHours.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.ThirdTotHours.SummaryGroup = "TimeSheetKeyHeader"
            Me.ThirdTotHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.ThirdTotHours.Text = Nothing
            Me.ThirdTotHours.Top = 0.2916667!
            Me.ThirdTotHours.Width = 0.625!
            '
            'FourthTotHours
            '
            Me.FourthTotHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.FourthTotHours.DataField = "FourthHours"
            Me.FourthTotHours.Height = 0.21875!
            Me.FourthTotHours.Left = 6.614583!
            Me.FourthTotHours.Name = "FourthTotHours"
            Me.FourthTotHours.OutputFormat = resources.GetString("FourthTotHours.OutputFormat")
            Me.FourthTotHours.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.FourthTotHours.SummaryGroup = "TimeSheetKeyHeader"
            Me.FourthTotHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.FourthTotHours.Text = Nothing
            Me.FourthTotHours.Top = 0.2916667!
            Me.FourthTotHours.Width = 0.625!
            '
            'FifthTotHours
            '
            Me.FifthTotHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.FifthTotHours.DataField = "FifthHours"
            Me.FifthTotHours.Height = 0.21875!
            Me.FifthTotHours.Left = 7.239583!
            Me.FifthTotHours.Name = "FifthTotHours"
            Me.FifthTotHours.OutputFormat = resources.GetString("FifthTotHours.OutputFormat")
            Me.FifthTotHours.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.FifthTotHours.SummaryGroup = "TimeSheetKeyHeader"
            Me.FifthTotHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.FifthTotHours.Text = Nothing
            Me.FifthTotHours.Top = 0.2916667!
            Me.FifthTotHours.Width = 0.625!
            '
            'SixthTotHours
            '
            Me.SixthTotHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.SixthTotHours.DataField = "SixthHours"
            Me.SixthTotHours.Height = 0.21875!
            Me.SixthTotHours.Left = 7.864583!
            Me.SixthTotHours.Name = "SixthTotHours"
            Me.SixthTotHours.OutputFormat = resources.GetString("SixthTotHours.OutputFormat")
            Me.SixthTotHours.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.SixthTotHours.SummaryGroup = "TimeSheetKeyHeader"
            Me.SixthTotHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.SixthTotHours.Text = Nothing
            Me.SixthTotHours.Top = 0.2916667!
            Me.SixthTotHours.Width = 0.625!
            '
            'SeventhTotHours
            '
            Me.SeventhTotHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.SeventhTotHours.DataField = "SeventhHours"
            Me.SeventhTotHours.Height = 0.21875!
            Me.SeventhTotHours.Left = 8.489583!
            Me.SeventhTotHours.Name = "SeventhTotHours"
            Me.SeventhTotHours.OutputFormat = resources.GetString("SeventhTotHours.OutputFormat")
            Me.SeventhTotHours.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.SeventhTotHours.SummaryGroup = "TimeSheetKeyHeader"
            Me.SeventhTotHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.SeventhTotHours.Text = Nothing
            Me.SeventhTotHours.Top = 0.2916667!
            Me.SeventhTotHours.Width = 0.625!
            '
            'WeekTotHours
            '
            Me.WeekTotHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.WeekTotHours.DataField = "WeekHours"
            Me.WeekTotHours.Height = 0.21875!
            Me.WeekTotHours.Left = 9.114583!
            Me.WeekTotHours.Name = "WeekTotHours"
            Me.WeekTotHours.OutputFormat = resources.GetString("WeekTotHours.OutputFormat")
            Me.WeekTotHours.Style = "font-size: 8pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.WeekTotHours.SummaryGroup = "TimeSheetKeyHeader"
            Me.WeekTotHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.WeekTotHours.Text = Nothing
            Me.WeekTotHours.Top = 0.2916667!
            Me.WeekTotHours.Width = 0.625!
            '
            'Label14
            '
            Me.Label14.Height = 0.21875!
            Me.Label14.HyperLink = Nothing
            Me.Label14.Left = 3.385417!
            Me.Label14.Name = "Label14"
            Me.Label14.Style = "font-size: 8pt; font-weight: bold; text-align: right; vertical-align: middle; d" &
    "do-char-set: 1"
            Me.Label14.Text = "Totals"
            Me.Label14.Top = 0.2916667!
            Me.Label14.Width = 1.364583!
            '
            'TotExtra1
            '
            Me.TotExtra1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TotExtra1.Height = 0.219!
            Me.TotExtra1.HyperLink = Nothing
            Me.TotExtra1.Left = 8.354167!
            Me.TotExtra1.Name = "TotExtra1"
            Me.TotExtra1.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.TotExtra1.Text = "Extra"
            Me.TotExtra1.Top = 0.6250001!
            Me.TotExtra1.Visible = False
            Me.TotExtra1.Width = 0.625!
            '
            'TotExtra2
            '
            Me.TotExtra2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TotExtra2.Height = 0.219!
            Me.TotExtra2.HyperLink = Nothing
            Me.TotExtra2.Left = 9.010417!
            Me.TotExtra2.Name = "TotExtra2"
            Me.TotExtra2.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.TotExtra2.Text = "Extra"
            Me.TotExtra2.Top = 0.6458334!
            Me.TotExtra2.Visible = False
            Me.TotExtra2.Width = 0.625!
            '
            'TotExtra3
            '
            Me.TotExtra3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TotExtra3.Height = 0.219!
            Me.TotExtra3.HyperLink = Nothing
            Me.TotExtra3.Left = 7.75!
            Me.TotExtra3.Name = "TotExtra3"
            Me.TotExtra3.Style = "color: Black; font-size: 8pt; text-align: center; vertical-align: middle; ddo-c" &
    "har-set: 1"
            Me.TotExtra3.Text = "Extra"
            Me.TotExtra3.Top = 0.6354167!
            Me.TotExtra3.Visible = False
            Me.TotExtra3.Width = 0.625!
            '
            'rptTimeSheetWeek
            '
            Me.MasterReport = False
            _PAR_ComponentDb.ConnectionString = ""
            _PAR_ComponentDb.SQL = ""
            Me.DataSource = _PAR_ComponentDb
            Me.PageSettings.Margins.Bottom = 0.5!
            Me.PageSettings.Margins.Left = 0.5!
            Me.PageSettings.Margins.Right = 0.5!
            Me.PageSettings.Margins.Top = 0.5!
            Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 9.989583!
            Me.Sections.Add(Me.PageHeader)
            Me.Sections.Add(Me.TimeSheetKeyHeader)
            Me.Sections.Add(Me.Detail)
            Me.Sections.Add(Me.TimeSheetKeyFooter)
            Me.Sections.Add(Me.PageFooter)
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bol" &
            "d; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font" &
            "-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
            CType(Me.Project, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Task, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Service, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.FirstHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.SecondHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ThirdHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.FourthHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.FifthHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.SixthHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.SeventhHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.WeekHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Extra1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Extra2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Extra3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TimeSheetKey, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtStartDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtEndDate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ProjectLabel, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TaskLabel, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label13, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblFirstDay, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblSecondDay, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblThirdDay, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblFourthDay, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblFifthDay, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblSixthDay, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblSeventhDay, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblTotal, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtUserSignature, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblExtra1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblExtra2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.lblExtra3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtApproverName, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.FirstTotHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.SecondTotHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.ThirdTotHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.FourthTotHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.FifthTotHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.SixthTotHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.SeventhTotHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.WeekTotHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Label14, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TotExtra1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TotExtra2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TotExtra3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

#End Region

#Region "Events"

        ''' <summary>
        ''' The day headings are set only here, once per run, so every page shows the same seven
        ''' dates. The date range in PageHeader_Format is recomputed each time the page header
        ''' formats.
        ''' </summary>
        Private Sub rptTimeSheetWeek_ReportStart(ByVal sender As Object, ByVal e As EventArgs) Handles Me.ReportStart

            Me.addNumericControlEventHandlers(Nothing)
            ' This runs before setLayout, so setLayout gets the widened PrintWidth and the moved
            ' extra columns.
            If Me.addColumns = True Then FormatCustomization()
            Me.setLayout(Me, Me.localize("|36100|Time Sheet|"), 1, "", 1, Nothing)
            ' IIf evaluates both branches, so the StartDate field is read even when startDate was
            ' set by the caller.
            Dim sdate As Date = IIf(Me.startDate = Nothing, m.OverrideNull(MyBase.Fields.Item("StartDate").Value, Now()), Me.startDate)
            ' Headings start on sdate's own weekday, not on a fixed Monday. For example, a
            ' Wednesday start gives Wed through Tue.
            Dim today As Date = sdate
            ' Reused for each of the seven headings in turn.
            Dim fieldText As String
            ' Each heading has two lines: the month and day from FormatMonthDay, then the English
            ' weekday abbreviation.
            fieldText = m.FormatMonthDay(today, culture) & Chr(13) & Chr(10) & GetDay(today.DayOfWeek)
            lblFirstDay.Text = fieldText
            ' Each offset is counted from sdate, not from the previous value of today, so offsets
            ' 0 to 6 map straight to columns one to seven. AddDays crosses month ends, so the
            ' month part can change partway across the row.
            today = sdate.AddDays(1)
            fieldText = m.FormatMonthDay(today, culture) & Chr(13) & Chr(10) & GetDay(today.DayOfWeek)
            lblSecondDay.Text = fieldText
            today = sdate.AddDays(2)
            fieldText = m.FormatMonthDay(today, culture) & Chr(13) & Chr(10) & GetDay(today.DayOfWeek)
            lblThirdDay.Text = fieldText
            today = sdate.AddDays(3)
            fieldText = m.FormatMonthDay(today, culture) & Chr(13) & Chr(10) & GetDay(today.DayOfWeek)
            lblFourthDay.Text = fieldText
            today = sdate.AddDays(4)
            fieldText = m.FormatMonthDay(today, culture) & Chr(13) & Chr(10) & GetDay(today.DayOfWeek)
            lblFifthDay.Text = fieldText
            today = sdate.AddDays(5)
            fieldText = m.FormatMonthDay(today, culture) & Chr(13) & Chr(10) & GetDay(today.DayOfWeek)
            lblSixthDay.Text = fieldText
            today = sdate.AddDays(6)
            fieldText = m.FormatMonthDay(today, culture) & Chr(13) & Chr(10) & GetDay(today.DayOfWeek)
            ' The seventh heading is sdate plus 6 days, the same day PageHeader_Format prints as
            ' the end date.
            lblSeventhDay.Text = fieldText

        End Sub

        ''' <summary>
        ''' Runs whenever the page header is formatted, so the start and end dates are worked out
        ''' again for each page.
        ''' </summary>
        Private Sub PageHeader_Format(ByVal sender As Object, ByVal e As EventArgs) Handles PageHeader.Format
            ' Same start-date rule as ReportStart. Keep the two in step, or the heading dates and
            ' the date range will disagree.
            Dim sdate As Date = IIf(Me.startDate = Nothing, m.OverrideNull(MyBase.Fields.Item("StartDate").Value, Now()), Me.startDate)
            ' Seven inclusive days, so the range ends six days after the start. A Monday start
            ' ends on Sunday.
            Dim edate As Date = sdate.AddDays(6)
            ' Assigned to Value as a Date rather than to Text, so the box's designer OutputFormat
            ' decides how the date prints.
            Me.txtStartDate.Value = sdate
            Me.txtEndDate.Value = edate
        End Sub

        ''' <summary>
        ''' Runs once per row. It sets the visible text of every detail cell and feeds the running
        ''' sums that TimeSheetKeyHeader_Format reads.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As Object, ByVal e As EventArgs) Handles Detail.Format
            Dim iHours As Double
            ' A local, so it starts at zero for each row, unlike the class-level sums.
            Dim dWeekDetailHours As Double = 0
            ' Both parts are always joined with " - ", even when one is null, so an empty project
            ' shows as " - ".
            Me.Project.Text = Trim(m.OverrideNull(MyBase.Fields("ProjectNumber").Value)) & " - " & Trim(m.OverrideNull(MyBase.Fields("ProjectName").Value))
            ' The campaign is appended only when CampaignID is non-empty.
            If m.OverrideNull(MyBase.Fields("CampaignID").Value) <> "" Then
                ' The backslash matches the " Project \ Campaign" heading. For example, project
                ' "P1 - Alpha" with campaign "Spring" gives "P1 - Alpha \           Spring".
                Me.Project.Text &= " \           " & Trim(m.OverrideNull(MyBase.Fields("CampaignFullName").Value))
            End If
            ' Task and Service use the same "id - name" pattern as Project and replace the
            ' designer placeholder text.
            Me.Task.Text = Trim(m.OverrideNull(MyBase.Fields("TaskID").Value)) & " - " & Trim(m.OverrideNull(MyBase.Fields("TaskName").Value))
            Me.Service.Text = Trim(m.OverrideNull(MyBase.Fields("ServiceCode").Value)) & " - " & Trim(m.OverrideNull(MyBase.Fields("ServiceDescription").Value))

            ' Null and zero hours both print as a blank cell and add nothing to any sum. Negative
            ' values are shown and summed.
            If m.OverrideNull(MyBase.Fields("FirstHours").Value, 0.0, 3) = 0.0 Then
                Me.FirstHours.Text = ""
            Else
                ' Reads the field again with the same arguments as the test, so the value printed
                ' is the one that was checked.
                iHours = m.OverrideNull(MyBase.Fields("FirstHours").Value, 0.0, 3)
                ' Three decimals with no leading zero. For example, 1.5 shows as "1.500" and 0.25
                ' as ".250".
                Me.FirstHours.Text = Format(iHours, "####.000")
                ' Each nonzero day feeds two sums: this row's total and that day's running sum.
                ' For example, a row with 8 on day one and 0.5 on day three shows WeekHours
                ' "8.500" and adds 8 and 0.5 to the first and third sums.
                dWeekDetailHours += iHours
                dFirstTotHours += iHours
            End If
            ' Days two to seven repeat the first day's pattern. Each block must add into its own
            ' day sum, or totals move to the wrong column.
            If m.OverrideNull(MyBase.Fields("SecondHours").Value, 0.0, 3) = 0.0 Then
                Me.SecondHours.Text = ""
            Else
                iHours = m.OverrideNull(MyBase.Fields("SecondHours").Value, 0.0, 3)
                Me.SecondHours.Text = Format(iHours, "####.000")
                dWeekDetailHours += iHours
                dSecondTotHours += iHours

            End If
            If m.OverrideNull(MyBase.Fields("ThirdHours").Value, 0.0, 3) = 0.0 Then
                Me.ThirdHours.Text = ""
            Else
                iHours = m.OverrideNull(MyBase.Fields("ThirdHours").Value, 0.0, 3)
                Me.ThirdHours.Text = Format(iHours, "####.000")
                dWeekDetailHours += iHours
                dThirdTotHours += iHours
            End If
            If m.OverrideNull(MyBase.Fields("FourthHours").Value, 0.0, 3) = 0.0 Then
                Me.FourthHours.Text = ""
            Else
                iHours = m.OverrideNull(MyBase.Fields("FourthHours").Value, 0.0, 3)
                Me.FourthHours.Text = Format(iHours, "####.000")
                dWeekDetailHours += iHours
                dFourthTotHours += iHours
            End If
            If m.OverrideNull(MyBase.Fields("FifthHours").Value, 0.0, 3) = 0.0 Then
                Me.FifthHours.Text = ""
            Else
                iHours = m.OverrideNull(MyBase.Fields("FifthHours").Value, 0.0, 3)
                Me.FifthHours.Text = Format(iHours, "####.000")
                dWeekDetailHours += iHours
                dFifthTotHours += iHours
            End If
            If m.OverrideNull(MyBase.Fields("SixthHours").Value, 0.0, 3) = 0.0 Then
                Me.SixthHours.Text = ""
            Else
                iHours = m.OverrideNull(MyBase.Fields("SixthHours").Value, 0.0, 3)
                Me.SixthHours.Text = Format(iHours, "####.000")
                dWeekDetailHours += iHours
                dSixthTotHours += iHours
            End If
            If m.OverrideNull(MyBase.Fields("SeventhHours").Value, 0.0, 3) = 0.0 Then
                Me.SeventhHours.Text = ""
            Else
                iHours = m.OverrideNull(MyBase.Fields("SeventhHours").Value, 0.0, 3)
                Me.SeventhHours.Text = Format(iHours, "####.000")
                dWeekDetailHours += iHours
                dSeventhTotHours += iHours
            End If

            ' This is always written, even when every day is blank. A row with no hours therefore
            ' shows ".000".
            Me.WeekHours.Text = Format(dWeekDetailHours, "####.000")
            ' A row with every day blank adds zero here.
            dWeekTotHours += dWeekDetailHours

        End Sub

        ''' <summary>
        ''' This group header has zero height. It is used only to fill the employee and approver
        ''' names in the page header controls and the total boxes.
        ''' </summary>
        Private Sub TimeSheetKeyHeader_Format(ByVal sender As Object, ByVal e As EventArgs) Handles TimeSheetKeyHeader.Format
            ' These boxes belong to PageHeader, but they are written here, once per TimeSheetKey
            ' group, rather than in PageHeader_Format.
            Me.txtUserSignature.Text = MyBase.Fields("FirstName").Value & " " & MyBase.Fields("LastName").Value
            'Print Approver
            Me.txtApproverName.Text = m.OverrideBlank(MyBase.Fields("ApprFirstName").Value, "") & " " & m.OverrideBlank(MyBase.Fields("ApprLastName").Value, "")
            ' Totals use two decimals with a leading zero, unlike the three-decimal detail cells.
            ' A zero total is left blank. For example, 7.25 shows as "7.25".
            If dFirstTotHours = 0.0 Then
                Me.FirstTotHours.Text = ""
            Else
                Me.FirstTotHours.Text = Format(dFirstTotHours, "###0.00")
            End If
            If dSecondTotHours = 0.0 Then
                Me.SecondTotHours.Text = ""
            Else
                Me.SecondTotHours.Text = Format(dSecondTotHours, "###0.00")
            End If
            If dThirdTotHours = 0.0 Then
                Me.ThirdTotHours.Text = ""
            Else
                Me.ThirdTotHours.Text = Format(dThirdTotHours, "###0.00")
            End If
            If dFourthTotHours = 0.0 Then
                Me.FourthTotHours.Text = ""
            Else
                Me.FourthTotHours.Text = Format(dFourthTotHours, "###0.00")
            End If
            If dFifthTotHours = 0.0 Then
                Me.FifthTotHours.Text = ""
            Else
                Me.FifthTotHours.Text = Format(dFifthTotHours, "###0.00")
            End If
            If dSixthTotHours = 0.0 Then
                Me.SixthTotHours.Text = ""
            Else
                Me.SixthTotHours.Text = Format(dSixthTotHours, "###0.00")
            End If
            If dSeventhTotHours = 0.0 Then
                Me.SeventhTotHours.Text = ""
            Else
                Me.SeventhTotHours.Text = Format(dSeventhTotHours, "###0.00")
            End If

            ' A week sum of zero is left blank, like the day sums. 23.25 prints as "23.25".
            If dWeekTotHours = 0.0 Then
                Me.WeekTotHours.Text = ""
            Else
                Me.WeekTotHours.Text = Format(dWeekTotHours, "###0.00")
            End If
        End Sub

#End Region

#Region "Private Functions"

        ''' <summary>
        ''' Maps DayOfWeek (Sunday = 0 to Saturday = 6) to English abbreviations regardless of
        ''' culture. Case Else cannot be reached from a DayOfWeek value.
        ''' </summary>
        Private Function GetDay(ByVal iDayOfWeek As Integer) As String

            ' Return a text name for each day of the week
            Select Case iDayOfWeek
                ' Case values follow DayOfWeek numbering, so Sunday is 0 here even though a
                ' sheet's week can start on any day.
                Case 0
                    Return "Sun"

                Case 1
                    Return "Mon"

                Case 2
                    Return "Tue"

                Case 3
                    Return "Wed"

                Case 4
                    Return "Thu"

                Case 5
                    Return "Fri"

                Case 6
                    Return "Sat"

                Case Else
                    Return ""
            End Select

        End Function

        ''' <summary>
        ''' Moves the hidden extra controls into three columns after Total and makes them visible.
        ''' The lblExtra positions must be set first, because the detail and total cells copy their
        ''' Left values.
        ''' </summary>
        Private Sub FormatCustomization()

            ' Grows the print width by three 0.625 in columns: 9.989583 + 1.875 = 11.864583 in.
            Me.PrintWidth += 3 * lblExtra1.Width
            ' Nine controls are shown here: three headings, three detail cells and three total
            ' cells. All are hidden in the designer.
            lblExtra1.Visible = True
            lblExtra2.Visible = True
            lblExtra3.Visible = True
            Extra1.Visible = True
            Extra2.Visible = True
            Extra3.Visible = True

            TotExtra1.Visible = True
            TotExtra2.Visible = True
            TotExtra3.Visible = True

            ' Columns start where Total ends: 9.0625 + 0.625 = 9.6875, then 10.3125 and 10.9375.
            lblExtra1.Left = lblTotal.Left + lblTotal.Width
            ' Each heading is placed from the one before it, so changing lblExtra1's Left or Width
            ' moves the other two as well.
            lblExtra2.Left = lblExtra1.Left + lblExtra1.Width
            lblExtra3.Left = lblExtra2.Left + lblExtra2.Width
            ' The designer stacked these above the heading row. This lines them up with the Total
            ' heading instead.
            lblExtra1.Top = lblTotal.Top
            lblExtra2.Top = lblTotal.Top
            lblExtra3.Top = lblTotal.Top

            ' Hard-coded English texts that replace the designer's "Extra 1" to "Extra 3".
            lblExtra1.Text = "REG"
            lblExtra2.Text = "O/T"
            lblExtra3.Text = "D/T"

            ' Copying Left from the headings puts Extra1, Extra2 and Extra3 in order after Total.
            ' In the designer, Extra3 sat to the left of Extra1.
            Extra1.Left = lblExtra1.Left
            Extra2.Left = lblExtra2.Left
            Extra3.Left = lblExtra3.Left
            ' Aligns the cells with the row and total lines, replacing their designer offsets
            ' below them.
            Extra1.Top = WeekHours.Top
            Extra2.Top = WeekHours.Top
            Extra3.Top = WeekHours.Top
            ' The extra cells are left empty on every row and in the totals.
            Extra1.Text = ""
            Extra2.Text = ""
            Extra3.Text = ""

            ' The total cells take the heading Left values exactly, 9.6875 onward. They are not
            ' shifted right the way the day total boxes are against their headings.
            TotExtra1.Left = lblExtra1.Left
            TotExtra2.Left = lblExtra2.Left
            TotExtra3.Left = lblExtra3.Left
            ' Puts the extra totals on the same line as the week total, at 0.2916667 in from the
            ' footer top.
            TotExtra1.Top = WeekTotHours.Top
            TotExtra2.Top = WeekTotHours.Top
            TotExtra3.Top = WeekTotHours.Top

            TotExtra1.Text = ""
            TotExtra2.Text = ""
            TotExtra3.Text = ""

        End Sub

#End Region

    End Class

End Namespace
