' Lays out and fills a landscape task report whose rows are grouped by ProjectClientDueDate.
' InitializeComponent builds every section and control: column headings in the page header, bound
' row fields in the detail, SubTotal boxes in the group footer, and GrandTotal boxes in the report
' footer. For each row, Detail_Format copies the row's fields into class-level doubles and dates,
' then replaces the value and style of the labor, hours and due-date result boxes. Because those
' fields live on the class, date fields that are not refreshed carry over from earlier rows.
' ReportStart hands the report and a localized title to setLayout before any section is formatted.
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Common.GeneralCommon


Namespace Reports.StandardReports
''' <summary>
''' Task recap report grouped on ProjectClientDueDate. Labor and hours columns are subtotalled in
''' GroupFooter1 and grand-totalled in ReportFooter. The three result columns are text built per row
''' in Detail_Format, so they are never summed.
''' </summary>
Public Class rptProjectRecapAnalysis
	Inherits ActiveReportBase

    ''' <summary>
    ''' InitializeComponent must run here, because every section and control field stays Nothing
    ''' until it creates them, and both Detail_Format and the summary boxes depend on them.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
#Region "ActiveReports Report Controls"
    ''' <summary>
    ''' InitializeComponent gives this section a height of 0, so it takes no space on the page.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    ''' <summary>
    ''' Holds the fifteen boxes tagged "heading": column titles plus the "|" and "LN" captions above
    ''' the narrow columns.
    ''' </summary>
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' The subtotal boxes name this section through SummaryGroup = "GroupHeader1", so renaming it
    ''' means updating those strings too.
    ''' </summary>
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    ''' <summary>
    ''' Holds fifteen bound text boxes and one divider line, and its Format event runs Detail_Format
    ''' once for each row.
    ''' </summary>
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    ''' <summary>
    ''' Holds the SubTotal boxes for BudgetLabor, ActualLabor, BudgetHours and ActualHours, together
    ''' with the "Subtotals for" label and the ProjectNumber box.
    ''' </summary>
    Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    ''' <summary>
    ''' Holds GrandTotal boxes for the same four fields as the group footer, each drawn with a solid
    ''' top border and a double bottom border.
    ''' </summary>
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    ''' <summary>
    ''' Each heading shares Left and Width with its column's detail, subtotal and grand-total boxes,
    ''' for example 2.383 and 0.906 for Budget Labor, so moving a column means moving all four
    ''' boxes.
    ''' </summary>
    Private Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Field14 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' Captioned "Budget Hours" and placed at Left 5.039 with Width 0.878, matching dVALLELOR1,
	''' g1VALLELOR1 and gtVALLELOR1.
	''' </summary>
	Private lblVALLELOR1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' Bound to ProjectClientDueDate, the same field GroupHeader1 breaks on, so it prints the key
	''' of each group.
	''' </summary>
	Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' The designer style is replaced on every row in Detail_Format, so a style change must be made
	''' there as well.
	''' </summary>
	Public txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' Bound to BudgetLabor with format "n", and no code touches it, so the designer settings
	''' decide its output.
	''' </summary>
	Private dBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private dDirectExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' The DataField LaborResults is overwritten on every row by the text and style set in
	''' Detail_Format.
	''' </summary>
	Private dExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' Bound to BudgetHours with format "n", and it is not touched in code.
	''' </summary>
	Private dVALLELOR1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	''' <summary>
	''' Light grey rule (220,220,220) drawn under every detail row, reaching to x = 11.335.
	''' </summary>
	Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
	''' <summary>
	''' As a SubTotal tied to GroupHeader1, it restarts at each new ProjectClientDueDate value.
	''' </summary>
	Private g1Billed As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private g1DirectExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private g1VALLELOR1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
	''' <summary>
	''' As a GrandTotal, it adds BudgetLabor over every row in the report, across all groups.
	''' </summary>
	Private gtBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private gtDirectExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
	Private gtVALLELOR1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private WithEvents gtdActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents g1dActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The DataField HoursResults is overwritten on every row by the text and style set in
    ''' Detail_Format.
    ''' </summary>
    Private WithEvents TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Shows the hours result. Its Value and Style are replaced for each row in Detail_Format.
    ''' </summary>
    Private WithEvents TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' TextBox13 and TextBox14 show BasePlanDueDate and ActualDueDate formatted "d". Detail_Format
    ''' works from the separate BaseComplete, PlanComplete and ActComplete fields, not from these.
    ''' </summary>
    Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The DataField DueDateReults is overwritten on every row, and the "d" output format does not
    ''' apply to the text written here.
    ''' </summary>
    Private WithEvents TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' TextBox17, 19, 21 and 23 are narrow boxes, about 0.115 wide, bound to ColSept1 to ColSept4
    ''' and placed under the "|" headings TextBox16, 18, 20 and 22.
    ''' </summary>
    Private WithEvents TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox21 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox23 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to TaskLineNumber with format "#,##0", under the "LN" heading TextBox24.
    ''' </summary>
    Private WithEvents TextBox25 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' GrandTotal of ActualHours at the same Left and Width as the TextBox6 detail column.
    ''' </summary>
    Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox11 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox22 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox24 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' SubTotal of ActualHours for the current GroupHeader1 group.
    ''' </summary>
    Private WithEvents TextBox8 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to ProjectNumber with no SummaryType, printed to the right of the "Subtotals for"
    ''' label TextBox26.
    ''' </summary>
    Public WithEvents TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox26 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents g2dActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
#End Region

#Region "Active Reports Designer generated code"
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptProjectRecapAnalysis))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dDirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.dVALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox23 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox25 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.gtBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtDirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gtVALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.lblVALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox22 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.g1Billed = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1DirectExpense = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g1VALLELOR1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.TextBox8 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox26 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dDirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dVALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtDirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.gtVALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.lblVALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1Billed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1DirectExpense, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g1VALLELOR1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetail, Me.dBilled, Me.dDirectExpense, Me.dExpense, Me.dVALLELOR1, Me.Line1, Me.TextBox6, Me.TextBox7, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox17, Me.TextBox19, Me.TextBox21, Me.TextBox23, Me.TextBox25})
        Me.Detail.Height = 0.2597221!
        Me.Detail.Name = "Detail"
        '
        'txtDetail
        '
        Me.txtDetail.DataField = "TaskFullName"
        Me.txtDetail.Height = 0.15625!
        Me.txtDetail.Left = 0.001167297!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.Style = "font-size: 7pt; text-align: left; vertical-align: middle; white-space: inherit; d" &
    "do-char-set: 1"
        Me.txtDetail.Tag = "detail"
        Me.txtDetail.Text = Nothing
        Me.txtDetail.Top = 0.01041663!
        Me.txtDetail.Width = 2.266833!
        '
        'dBilled
        '
        Me.dBilled.DataField = "BudgetLabor"
        Me.dBilled.Height = 0.15625!
        Me.dBilled.Left = 2.383!
        Me.dBilled.Name = "dBilled"
        Me.dBilled.OutputFormat = "n"
        Me.dBilled.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dBilled.Tag = "detail"
        Me.dBilled.Text = Nothing
        Me.dBilled.Top = 0.01!
        Me.dBilled.Width = 0.9064167!
        '
        'dDirectExpense
        '
        Me.dDirectExpense.DataField = "ActualLabor"
        Me.dDirectExpense.Height = 0.166!
        Me.dDirectExpense.Left = 3.289!
        Me.dDirectExpense.Name = "dDirectExpense"
        Me.dDirectExpense.OutputFormat = "n"
        Me.dDirectExpense.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dDirectExpense.Tag = "detail"
        Me.dDirectExpense.Text = Nothing
        Me.dDirectExpense.Top = 0!
        Me.dDirectExpense.Width = 0.7604167!
        '
        'dExpense
        '
        Me.dExpense.DataField = "LaborResults"
        Me.dExpense.Height = 0.162!
        Me.dExpense.Left = 4.049!
        Me.dExpense.Name = "dExpense"
        Me.dExpense.OutputFormat = ""
        Me.dExpense.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dExpense.Tag = "detail"
        Me.dExpense.Text = Nothing
        Me.dExpense.Top = 0.01!
        Me.dExpense.Width = 0.8750002!
        '
        'dVALLELOR1
        '
        Me.dVALLELOR1.DataField = "BudgetHours"
        Me.dVALLELOR1.Height = 0.166!
        Me.dVALLELOR1.Left = 5.039!
        Me.dVALLELOR1.Name = "dVALLELOR1"
        Me.dVALLELOR1.OutputFormat = "n"
        Me.dVALLELOR1.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.dVALLELOR1.Tag = "detail"
        Me.dVALLELOR1.Text = Nothing
        Me.dVALLELOR1.Top = 0!
        Me.dVALLELOR1.Width = 0.878!
        '
        'Line1
        '
        Me.Line1.Height = 0.002000004!
        Me.Line1.Left = 0.194!
        Me.Line1.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.167!
        Me.Line1.Width = 11.141!
        Me.Line1.X1 = 0.194!
        Me.Line1.X2 = 11.335!
        Me.Line1.Y1 = 0.169!
        Me.Line1.Y2 = 0.167!
        '
        'TextBox6
        '
        Me.TextBox6.DataField = "ActualHours"
        Me.TextBox6.Height = 0.166!
        Me.TextBox6.Left = 5.917!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.OutputFormat = "n"
        Me.TextBox6.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox6.Tag = "detail"
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 0!
        Me.TextBox6.Width = 0.7604167!
        '
        'TextBox7
        '
        Me.TextBox7.DataField = "HoursResults"
        Me.TextBox7.Height = 0.166!
        Me.TextBox7.Left = 6.677001!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.OutputFormat = ""
        Me.TextBox7.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox7.Tag = "detail"
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 0!
        Me.TextBox7.Width = 0.7604167!
        '
        'TextBox13
        '
        Me.TextBox13.DataField = "BasePlanDueDate"
        Me.TextBox13.Height = 0.166!
        Me.TextBox13.Left = 7.552001!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.OutputFormat = "d"
        Me.TextBox13.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox13.Tag = "detail"
        Me.TextBox13.Text = Nothing
        Me.TextBox13.Top = 0!
        Me.TextBox13.Width = 1.108!
        '
        'TextBox14
        '
        Me.TextBox14.DataField = "ActualDueDate"
        Me.TextBox14.Height = 0.172!
        Me.TextBox14.Left = 8.660001!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.OutputFormat = "d"
        Me.TextBox14.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox14.Tag = "detail"
        Me.TextBox14.Text = Nothing
        Me.TextBox14.Top = 0!
        Me.TextBox14.Width = 1.031001!
        '
        'TextBox15
        '
        Me.TextBox15.DataField = "DueDateReults"
        Me.TextBox15.Height = 0.172!
        Me.TextBox15.Left = 9.691!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.OutputFormat = "d"
        Me.TextBox15.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox15.Tag = "detail"
        Me.TextBox15.Text = Nothing
        Me.TextBox15.Top = 0!
        Me.TextBox15.Width = 0.9829995!
        '
        'TextBox17
        '
        Me.TextBox17.DataField = "ColSept1"
        Me.TextBox17.Height = 0.15625!
        Me.TextBox17.Left = 2.268!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.OutputFormat = ""
        Me.TextBox17.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox17.Tag = "detail"
        Me.TextBox17.Text = Nothing
        Me.TextBox17.Top = 0.01!
        Me.TextBox17.Width = 0.1150003!
        '
        'TextBox19
        '
        Me.TextBox19.DataField = "ColSept2"
        Me.TextBox19.Height = 0.15625!
        Me.TextBox19.Left = 4.924!
        Me.TextBox19.Name = "TextBox19"
        Me.TextBox19.OutputFormat = ""
        Me.TextBox19.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox19.Tag = "detail"
        Me.TextBox19.Text = Nothing
        Me.TextBox19.Top = 0.01!
        Me.TextBox19.Width = 0.1149998!
        '
        'TextBox21
        '
        Me.TextBox21.DataField = "ColSept3"
        Me.TextBox21.Height = 0.15625!
        Me.TextBox21.Left = 7.437!
        Me.TextBox21.Name = "TextBox21"
        Me.TextBox21.OutputFormat = ""
        Me.TextBox21.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox21.Tag = "detail"
        Me.TextBox21.Text = Nothing
        Me.TextBox21.Top = 0.01!
        Me.TextBox21.Width = 0.1149998!
        '
        'TextBox23
        '
        Me.TextBox23.DataField = "ColSept4"
        Me.TextBox23.Height = 0.15625!
        Me.TextBox23.Left = 10.674!
        Me.TextBox23.Name = "TextBox23"
        Me.TextBox23.OutputFormat = "n"
        Me.TextBox23.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox23.Tag = "detail"
        Me.TextBox23.Text = Nothing
        Me.TextBox23.Top = 0.01!
        Me.TextBox23.Width = 0.1149998!
        '
        'TextBox25
        '
        Me.TextBox25.DataField = "TaskLineNumber"
        Me.TextBox25.Height = 0.172!
        Me.TextBox25.Left = 10.789!
        Me.TextBox25.Name = "TextBox25"
        Me.TextBox25.OutputFormat = "#,##0"
        Me.TextBox25.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TextBox25.Tag = "detail"
        Me.TextBox25.Text = Nothing
        Me.TextBox25.Top = 0!
        Me.TextBox25.Width = 0.4549994!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.gtBilled, Me.gtDirectExpense, Me.gtVALLELOR1, Me.TextBox9})
        Me.ReportFooter.Height = 0.2604167!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'gtBilled
        '
        Me.gtBilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.gtBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gtBilled.DataField = "BudgetLabor"
        Me.gtBilled.Height = 0.15625!
        Me.gtBilled.Left = 2.383!
        Me.gtBilled.Name = "gtBilled"
        Me.gtBilled.OutputFormat = "n"
        Me.gtBilled.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.gtBilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.gtBilled.Text = Nothing
        Me.gtBilled.Top = 0.035!
        Me.gtBilled.Width = 0.9064167!
        '
        'gtDirectExpense
        '
        Me.gtDirectExpense.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.gtDirectExpense.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gtDirectExpense.DataField = "ActualLabor"
        Me.gtDirectExpense.Height = 0.15625!
        Me.gtDirectExpense.Left = 3.289!
        Me.gtDirectExpense.Name = "gtDirectExpense"
        Me.gtDirectExpense.OutputFormat = "n"
        Me.gtDirectExpense.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.gtDirectExpense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.gtDirectExpense.Text = Nothing
        Me.gtDirectExpense.Top = 0.035!
        Me.gtDirectExpense.Width = 0.7604167!
        '
        'gtVALLELOR1
        '
        Me.gtVALLELOR1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.gtVALLELOR1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.gtVALLELOR1.DataField = "BudgetHours"
        Me.gtVALLELOR1.Height = 0.15625!
        Me.gtVALLELOR1.Left = 5.039!
        Me.gtVALLELOR1.Name = "gtVALLELOR1"
        Me.gtVALLELOR1.OutputFormat = "n"
        Me.gtVALLELOR1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.gtVALLELOR1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.gtVALLELOR1.Text = Nothing
        Me.gtVALLELOR1.Top = 0.035!
        Me.gtVALLELOR1.Width = 0.878!
        '
        'TextBox9
        '
        Me.TextBox9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.DataField = "ActualHours"
        Me.TextBox9.Height = 0.15625!
        Me.TextBox9.Left = 5.917!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.OutputFormat = "n"
        Me.TextBox9.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox9.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox9.Text = Nothing
        Me.TextBox9.Top = 0.035!
        Me.TextBox9.Width = 0.7604167!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field13, Me.Field14, Me.TextBox1, Me.TextBox2, Me.lblVALLELOR1, Me.TextBox4, Me.TextBox5, Me.TextBox10, Me.TextBox11, Me.TextBox12, Me.TextBox16, Me.TextBox18, Me.TextBox20, Me.TextBox22, Me.TextBox24})
        Me.PageHeader.Height = 0.2193057!
        Me.PageHeader.Name = "PageHeader"
        '
        'Field13
        '
        Me.Field13.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field13.Height = 0.15625!
        Me.Field13.Left = 2.383!
        Me.Field13.Name = "Field13"
        Me.Field13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.Field13.Tag = "heading"
        Me.Field13.Text = "Budget Labor"
        Me.Field13.Top = 0.035!
        Me.Field13.Width = 0.9064167!
        '
        'Field14
        '
        Me.Field14.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field14.Height = 0.15625!
        Me.Field14.Left = 4.049!
        Me.Field14.Name = "Field14"
        Me.Field14.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.Field14.Tag = "heading"
        Me.Field14.Text = "Labor Results"
        Me.Field14.Top = 0.035!
        Me.Field14.Width = 0.8750002!
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.Height = 0.15625!
        Me.TextBox1.Left = 3.289!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox1.Tag = "heading"
        Me.TextBox1.Text = "Actual Labor"
        Me.TextBox1.Top = 0.035!
        Me.TextBox1.Width = 0.7604167!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 0.0!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox2.Tag = "heading"
        Me.TextBox2.Text = "Task"
        Me.TextBox2.Top = 0.035!
        Me.TextBox2.Width = 2.268!
        '
        'lblVALLELOR1
        '
        Me.lblVALLELOR1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblVALLELOR1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVALLELOR1.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblVALLELOR1.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVALLELOR1.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblVALLELOR1.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVALLELOR1.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblVALLELOR1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.lblVALLELOR1.Height = 0.15625!
        Me.lblVALLELOR1.Left = 5.039!
        Me.lblVALLELOR1.Name = "lblVALLELOR1"
        Me.lblVALLELOR1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.lblVALLELOR1.Tag = "heading"
        Me.lblVALLELOR1.Text = "Budget Hours"
        Me.lblVALLELOR1.Top = 0.035!
        Me.lblVALLELOR1.Width = 0.878!
        '
        'TextBox4
        '
        Me.TextBox4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox4.Height = 0.15625!
        Me.TextBox4.Left = 5.917!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox4.Tag = "heading"
        Me.TextBox4.Text = "Actual Hours"
        Me.TextBox4.Top = 0.035!
        Me.TextBox4.Width = 0.7604167!
        '
        'TextBox5
        '
        Me.TextBox5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.Height = 0.15625!
        Me.TextBox5.Left = 6.677001!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox5.Tag = "heading"
        Me.TextBox5.Text = "Hour Results"
        Me.TextBox5.Top = 0.035!
        Me.TextBox5.Width = 0.7604167!
        '
        'TextBox10
        '
        Me.TextBox10.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox10.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox10.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox10.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox10.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox10.Height = 0.15625!
        Me.TextBox10.Left = 7.552001!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox10.Tag = "heading"
        Me.TextBox10.Text = "Base/Plan Due Date"
        Me.TextBox10.Top = 0.035!
        Me.TextBox10.Width = 1.108!
        '
        'TextBox11
        '
        Me.TextBox11.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox11.Height = 0.15625!
        Me.TextBox11.Left = 8.660001!
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox11.Tag = "heading"
        Me.TextBox11.Text = "Actual Due Date"
        Me.TextBox11.Top = 0.035!
        Me.TextBox11.Width = 1.031001!
        '
        'TextBox12
        '
        Me.TextBox12.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox12.Height = 0.15625!
        Me.TextBox12.Left = 9.691!
        Me.TextBox12.Name = "TextBox12"
        Me.TextBox12.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox12.Tag = "heading"
        Me.TextBox12.Text = "Due Date Results"
        Me.TextBox12.Top = 0.035!
        Me.TextBox12.Width = 0.9829995!
        '
        'TextBox16
        '
        Me.TextBox16.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.Height = 0.15625!
        Me.TextBox16.Left = 2.268!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox16.Tag = "heading"
        Me.TextBox16.Text = "|"
        Me.TextBox16.Top = 0.035!
        Me.TextBox16.Width = 0.115!
        '
        'TextBox18
        '
        Me.TextBox18.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox18.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Height = 0.15625!
        Me.TextBox18.Left = 4.924!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox18.Tag = "heading"
        Me.TextBox18.Text = "|"
        Me.TextBox18.Top = 0.035!
        Me.TextBox18.Width = 0.115!
        '
        'TextBox20
        '
        Me.TextBox20.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox20.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox20.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox20.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox20.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox20.Height = 0.15625!
        Me.TextBox20.Left = 7.437!
        Me.TextBox20.Name = "TextBox20"
        Me.TextBox20.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox20.Tag = "heading"
        Me.TextBox20.Text = "|"
        Me.TextBox20.Top = 0.035!
        Me.TextBox20.Width = 0.115!
        '
        'TextBox22
        '
        Me.TextBox22.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox22.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox22.Height = 0.15625!
        Me.TextBox22.Left = 10.674!
        Me.TextBox22.Name = "TextBox22"
        Me.TextBox22.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox22.Tag = "heading"
        Me.TextBox22.Text = "|"
        Me.TextBox22.Top = 0.035!
        Me.TextBox22.Width = 0.115!
        '
        'TextBox24
        '
        Me.TextBox24.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox24.Height = 0.15625!
        Me.TextBox24.Left = 10.789!
        Me.TextBox24.Name = "TextBox24"
        Me.TextBox24.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox24.Tag = "heading"
        Me.TextBox24.Text = "LN"
        Me.TextBox24.Top = 0.035!
        Me.TextBox24.Width = 0.4549994!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.DataField = "ProjectClientDueDate"
        Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader1.Height = 0.1979167!
        Me.GroupHeader1.KeepTogether = True
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader1
        '
        Me.txtHeader1.DataField = "ProjectClientDueDate"
        Me.txtHeader1.Height = 0.15625!
        Me.txtHeader1.Left = 0.001!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Padding = New GrapeCity.ActiveReports.PaddingEx(0, 5, 0, 5)
        Me.txtHeader1.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-c" &
    "har-set: 1"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0.0!
        Me.txtHeader1.Width = 8.688!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.g1Billed, Me.g1DirectExpense, Me.g1VALLELOR1, Me.Line3, Me.TextBox8, Me.TextBox3, Me.TextBox26})
        Me.GroupFooter1.Height = 0.2673611!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'g1Billed
        '
        Me.g1Billed.DataField = "BudgetLabor"
        Me.g1Billed.Height = 0.15625!
        Me.g1Billed.Left = 2.383!
        Me.g1Billed.Name = "g1Billed"
        Me.g1Billed.OutputFormat = "n"
        Me.g1Billed.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.g1Billed.SummaryGroup = "GroupHeader1"
        Me.g1Billed.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1Billed.Text = Nothing
        Me.g1Billed.Top = 0.042!
        Me.g1Billed.Width = 0.9064167!
        '
        'g1DirectExpense
        '
        Me.g1DirectExpense.DataField = "ActualLabor"
        Me.g1DirectExpense.Height = 0.15625!
        Me.g1DirectExpense.Left = 3.289!
        Me.g1DirectExpense.Name = "g1DirectExpense"
        Me.g1DirectExpense.OutputFormat = "n"
        Me.g1DirectExpense.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.g1DirectExpense.SummaryGroup = "GroupHeader1"
        Me.g1DirectExpense.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1DirectExpense.Text = Nothing
        Me.g1DirectExpense.Top = 0.042!
        Me.g1DirectExpense.Width = 0.7604167!
        '
        'g1VALLELOR1
        '
        Me.g1VALLELOR1.DataField = "BudgetHours"
        Me.g1VALLELOR1.Height = 0.15625!
        Me.g1VALLELOR1.Left = 5.039!
        Me.g1VALLELOR1.Name = "g1VALLELOR1"
        Me.g1VALLELOR1.OutputFormat = "n"
        Me.g1VALLELOR1.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.g1VALLELOR1.SummaryGroup = "GroupHeader1"
        Me.g1VALLELOR1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1VALLELOR1.Text = Nothing
        Me.g1VALLELOR1.Top = 0.042!
        Me.g1VALLELOR1.Width = 0.878!
        '
        'Line3
        '
        Me.Line3.Height = 0.00500001!
        Me.Line3.Left = 2.47!
        Me.Line3.LineColor = System.Drawing.Color.FromArgb(CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer), CType(CType(220, Byte), Integer))
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0.225!
        Me.Line3.Width = 8.521999!
        Me.Line3.X1 = 2.47!
        Me.Line3.X2 = 10.992!
        Me.Line3.Y1 = 0.225!
        Me.Line3.Y2 = 0.23!
        '
        'TextBox8
        '
        Me.TextBox8.DataField = "ActualHours"
        Me.TextBox8.Height = 0.15625!
        Me.TextBox8.Left = 5.917!
        Me.TextBox8.Name = "TextBox8"
        Me.TextBox8.OutputFormat = "n"
        Me.TextBox8.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox8.SummaryGroup = "GroupHeader1"
        Me.TextBox8.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox8.Text = Nothing
        Me.TextBox8.Top = 0.042!
        Me.TextBox8.Width = 0.7604167!
        '
        'TextBox3
        '
        Me.TextBox3.DataField = "ProjectNumber"
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 0.8840001!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: top; ddo-char" &
    "-set: 1"
        Me.TextBox3.Text = Nothing
        Me.TextBox3.Top = 0.042!
        Me.TextBox3.Width = 1.384!
        '
        'TextBox26
        '
        Me.TextBox26.Height = 0.15625!
        Me.TextBox26.Left = 0.0009999275!
        Me.TextBox26.Name = "TextBox26"
        Me.TextBox26.Style = "color: Black; font-size: 8pt; font-weight: bold; text-align: center; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        Me.TextBox26.Tag = ""
        Me.TextBox26.Text = "Subtotals for"
        Me.TextBox26.Top = 0.042!
        Me.TextBox26.Width = 0.8830001!
        '
        'rptProjectRecapAnalysis
        '
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 11.5!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.GroupHeader1)
        Me.Sections.Add(Me.Detail)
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
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dDirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dVALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox23, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox25, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gtBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gtDirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.gtVALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.lblVALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox22, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox24, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1Billed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1DirectExpense, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g1VALLELOR1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox8, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox26, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub
#End Region

#Region "Variables"
    ''' <summary>
    ''' Holds the amount written into dExpense. Every branch that uses it assigns it first on the
    ''' same row.
    ''' </summary>
    Private labor As Double
    ''' <summary>
    ''' The estimate, change-order and actual amounts are refreshed at the top of each Detail_Format
    ''' call, so they always belong to the current row.
    ''' </summary>
    Private estLabor As Double
    Private approvedCOLabor As Double
    Private taskActualLabor As Double
    ''' <summary>
    ''' Holds the amount written into TextBox7, assigned in each branch that shows it.
    ''' </summary>
    Private actHours As Double
    Private estHours As Double
    Private approvedCOHours As Double
    Private taskActualHours As Double
    ''' <summary>
    ''' These dates are only assigned when the row's value is non-blank, so otherwise they keep the
    ''' previous row's value. Each Str field records whether the current row had a value.
    ''' </summary>
    Private actComplete As DateTime
    Private actCompleteStr As String
    Private baseComplete As DateTime
    Private baseCompleteStr As String
    Private planComplete As DateTime
    Private planCompleteStr As String
#End Region

    ''' <summary>
    ''' Builds the per-row result text and colour. When TrackBudget is not 1, all three result
    ''' columns stay empty.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        ' All three labor amounts pass through OverrideBlank with a 0 argument. The comparisons
        ' below then use only these fields, not the raw row values.
        estLabor = OverrideBlank(Fields("EstLabor").Value, 0, "")
        approvedCOLabor = OverrideBlank(Fields("ApprovedCOLabor").Value, 0, "")
        taskActualLabor = OverrideBlank(Fields("TaskActualLabor").Value, 0, "")

        estHours = OverrideBlank(Fields("EstHours").Value, 0, "")
        approvedCOHours = OverrideBlank(Fields("ApprovedCOHours").Value, 0, "")
        taskActualHours = OverrideBlank(Fields("TaskActualHours").Value, 0, "")

        ' The Length test on this string decides both whether the date is parsed and which
        ' due-date branch runs further down.
        actCompleteStr = OverrideBlank(Fields("ActComplete").Value, "")
        ' The date is read only when the string form is non-empty, so a blank value never reaches
        ' CDate.
        If actCompleteStr.Length > 0 Then actComplete = CDate(Fields("ActComplete").Value)

        ' Same pattern as the actual date: baseComplete is assigned only when this string is
        ' non-empty.
        baseCompleteStr = OverrideBlank(Fields("BaseComplete").Value, "")
        If baseCompleteStr.Length > 0 Then baseComplete = CDate(Fields("BaseComplete").Value)

        planCompleteStr = OverrideBlank(Fields("PlanComplete").Value, "")
        If planCompleteStr.Length > 0 Then planComplete = CDate(Fields("PlanComplete").Value)

        ' TaskType 1 rows get a bold name. Every other value resets the style, because this box is
        ' reused for each row.
        If Fields("TaskType").Value = 1 Then
            ' The whole style string is replaced, so font size, alignment and white-space must be
            ' repeated in both branches.
            txtDetail.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-alig" &
    "n: middle; white-space: inherit; ddo-char-set: 1"
        Else
            txtDetail.Style = "font-size: 7pt; text-align: left; vertical-alig" &
"n: middle; white-space: inherit; ddo-char-set: 1"
        End If

        ' Budget here is estimate plus approved change orders. Example: est 100, CO 20, actual 150
        ' gives budget 120.
        If OverrideBlank(Fields("TrackBudget").Value, 0, "") = 1 Then
            ' A row with zero budget and zero actual shows "No Budget" rather than a result. Zero
            ' budget with any actual falls through to OVER for the full actual.
            If estLabor + approvedCOLabor = 0 And taskActualLabor = 0 Then
                ' Checked before any over/under test, so a row with nothing budgeted and nothing
                ' spent never shows "$ 0 ON TARGET".
                dExpense.Value = "No Budget"
                dExpense.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Else
                ' Equivalent to budget < actual. With est 50, CO 0 and actual 0, this test fails
                ' and the next one gives "$ -50 UNDER".
                If estLabor + approvedCOLabor - taskActualLabor < 0 Then
                    ' Actual minus budget. With budget 120 and actual 150 this gives 30, shown as
                    ' "$ 30 OVER".
                    labor = taskActualLabor - (estLabor + approvedCOLabor)
                    ' Double.ToString uses no grouping or fixed decimals, so 1234.5 prints as
                    ' "1234.5" unlike the "n" columns.
                    dExpense.Value = "$ " & labor.ToString & " OVER"
                    dExpense.Style = "color: Red; font-size: 7pt; font-weight: bold; text-align: right; ve" &
    "rtical-align: middle; ddo-char-set: 1"
                Else
                    If estLabor + approvedCOLabor - taskActualLabor > 0 Then
                        ' Same subtraction as OVER, so the amount is negative. With budget 120 and
                        ' actual 90 the text is "$ -30 UNDER".
                        labor = taskActualLabor - (estLabor + approvedCOLabor)
                        dExpense.Value = "$ " & labor.ToString & " UNDER"
                        dExpense.Style = "color: Green; font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                    Else
                        ' ON TARGET shows the actual amount itself rather than a difference, e.g.
                        ' "$ 120 ON TARGET".
                        If estLabor + approvedCOLabor = taskActualLabor Then
                            ' With est 100, CO 20 and actual 120, the difference is 0, so this
                            ' branch prints "$ 120 ON TARGET".
                            labor = taskActualLabor
                            dExpense.Value = "$ " & labor.ToString & " ON TARGET"
                            dExpense.Style = "color: Blue; font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                        Else
                            ' Reached only when none of <, > or = holds for the Doubles, which
                            ' happens with NaN.
                            dExpense.Value = "NO DATA"
                            dExpense.Style = "font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                        End If
                    End If
                End If
            End If
        Else
            ' The value and style are reset explicitly so that text and colour from an earlier
            ' tracked row do not stay on this reused box.
            dExpense.Value = ""
            dExpense.Style = "font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        End If

        ' TrackBudget is read through OverrideBlank again for each result column rather than being
        ' cached.
        If OverrideBlank(Fields("TrackBudget").Value, 0, "") = 1 Then
            ' The hours result mirrors the labor rules but without a "$" prefix. Example: budget
            ' 40, actual 46 gives "6 OVER".
            If estHours + approvedCOHours = 0 And taskActualHours = 0 Then
                ' Shown when budgeted and actual hours are both 0, checked before the over/under
                ' tests.
                TextBox7.Value = "No Budget"
                TextBox7.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Else
                If estHours + approvedCOHours - taskActualHours < 0 Then
                    actHours = taskActualHours - (estHours + approvedCOHours)
                    TextBox7.Value = actHours.ToString & " OVER"
                    TextBox7.Style = "color: Red; font-size: 7pt; font-weight: bold; text-align: right; ve" &
    "rtical-align: middle; ddo-char-set: 1"
                Else
                    If estHours + approvedCOHours - taskActualHours > 0 Then
                        ' With budget 40 and actual 35, the subtraction gives -5, so the text is
                        ' "-5 UNDER".
                        actHours = taskActualHours - (estHours + approvedCOHours)
                        TextBox7.Value = actHours.ToString & " UNDER"
                        TextBox7.Style = "color: Green; font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                    Else
                        If estHours + approvedCOHours = taskActualHours Then
                            ' With a budget of 40 hours and 40 actual, the text is "40 ON TARGET".
                            actHours = taskActualHours
                            TextBox7.Value = actHours.ToString & " ON TARGET"
                            TextBox7.Style = "color: Blue; font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                        Else
                            ' Reached only when none of <, > or = holds for the Doubles.
                            TextBox7.Value = "NO DATA"
                            TextBox7.Style = "font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                        End If
                    End If
                End If
            End If
        Else
            ' Cleared with a neutral style when the row is not budget-tracked.
            TextBox7.Value = ""
            TextBox7.Style = "font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        End If

        If OverrideBlank(Fields("TrackBudget").Value, 0, "") = 1 Then
            If estHours + approvedCOHours = 0 And taskActualHours = 0 Then
                TextBox7.Value = "No Budget"
                TextBox7.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Else
                If estHours + approvedCOHours - taskActualHours < 0 Then
                    actHours = taskActualHours - (estHours + approvedCOHours)
                    TextBox7.Value = actHours.ToString & " OVER"
                    TextBox7.Style = "color: Red; font-size: 7pt; font-weight: bold; text-align: right; ve" &
    "rtical-align: middle; ddo-char-set: 1"
                Else
                    If estHours + approvedCOHours - taskActualHours > 0 Then
                        actHours = taskActualHours - (estHours + approvedCOHours)
                        TextBox7.Value = actHours.ToString & " UNDER"
                        TextBox7.Style = "color: Green; font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                    Else
                        If estHours + approvedCOHours = taskActualHours Then
                            actHours = taskActualHours
                            TextBox7.Value = actHours.ToString & " ON TARGET"
                            TextBox7.Style = "color: Blue; font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                        Else
                            TextBox7.Value = "NO DATA"
                            TextBox7.Style = "font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                        End If
                    End If
                End If
            End If
        Else
            TextBox7.Value = ""
            TextBox7.Style = "font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        End If

        ' This block fills the due-date result column, TextBox15, from the three completion dates
        ' read above.
        If OverrideBlank(Fields("TrackBudget").Value, 0, "") = 1 Then
            ' A blank actual completion date means the task is not complete, whatever the plan or
            ' base dates hold.
            If actCompleteStr.Length = 0 Then
                TextBox15.Value = "Not Complete"
                TextBox15.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
            Else
                ' A base date, when present, takes precedence over the plan date, and the label
                ' says which one was used.
                If baseCompleteStr.Length = 0 And planCompleteStr.Length = 0 Then
                    ' Reached when the task has an actual completion date but neither reference
                    ' date is present.
                    TextBox15.Value = "NO DATA"
                    TextBox15.Style = "font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                ElseIf baseCompleteStr.Length = 0 Then
                    ' DateDiff counts actual minus plan in days. Finishing on the plan day gives
                    ' 0.
                    If DateDiff(DateInterval.Day, planComplete, actComplete) = 0 Then
                        TextBox15.Value = "On Time (Plan)"
                        TextBox15.Style = "color: Blue; font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                    Else
                        ' Because the equal case was handled just above, a non-negative value here
                        ' means late.
                        If DateDiff(DateInterval.Day, planComplete, actComplete) < 0 Then
                            ' The difference is negative here. Finishing three days before the
                            ' plan shows "-3 Days Early (Plan)".
                            TextBox15.Value = DateDiff(DateInterval.Day, planComplete, actComplete).ToString & " Days Early (Plan)"
                            TextBox15.Style = "color: Green; font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                        Else
                            ' Finishing two days after the plan gives 2, shown as "2 Days Late
                            ' (Plan)".
                            TextBox15.Value = DateDiff(DateInterval.Day, planComplete, actComplete).ToString & " Days Late (Plan)"
                            TextBox15.Style = "color: Red; font-size: 7pt; font-weight: bold; text-align: right; ve" &
    "rtical-align: middle; ddo-char-set: 1"
                        End If
                    End If
                Else
                    ' Reached whenever a base date exists, so the plan date is ignored even when
                    ' it is also present.
                    If DateDiff(DateInterval.Day, baseComplete, actComplete) = 0 Then
                        TextBox15.Value = "On Time (Base)"
                        TextBox15.Style = "color: Blue; font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                    Else
                        If DateDiff(DateInterval.Day, baseComplete, actComplete) < 0 Then
                            ' As with plan dates, early counts are negative, e.g. "-3 Days Early
                            ' (Base)".
                            TextBox15.Value = DateDiff(DateInterval.Day, baseComplete, actComplete).ToString & " Days Early (Base)"
                            TextBox15.Style = "color: Green; font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
                        Else
                            ' With the base date on the 10th and the actual on the 14th, DateDiff
                            ' gives 4, shown as "4 Days Late (Base)".
                            TextBox15.Value = DateDiff(DateInterval.Day, baseComplete, actComplete).ToString & " Days Late (Base)"
                            TextBox15.Style = "color: Red; font-size: 7pt; font-weight: bold; text-align: right; ve" &
    "rtical-align: middle; ddo-char-set: 1"
                        End If
                    End If
                End If
            End If
        Else
            ' The text is empty when the row is not budget-tracked, though the style set here is
            ' still blue.
            TextBox15.Value = ""
            TextBox15.Style = "color: Blue; font-size: 7pt; text-align: right; vertical-alig" &
    "n: middle; ddo-char-set: 1"
        End If
    End Sub

    ''' <summary>
    ''' ReportStart fires once, before any section is formatted, so layout set here applies to the
    ''' whole run.
    ''' </summary>
    Private Sub rptProjectRecapAnalysis_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        setLayout(Me, localize("|0|Project Recap Analysis|"), 1, "", 1, Nothing, "")
    End Sub

End Class
End Namespace
