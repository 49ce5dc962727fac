' Builds a report comparing actual, billable and non-billable hours for two periods, with two
' nested groups. The constructor builds every control in InitializeComponent and then passes a
' language map to loadLanguage. ReportStart sets the title and retitles the two period headings.
' Detail rows take hours from bound data fields and compute per-row ratios in Detail_Format. The
' group and report footers hold engine-computed subtotals and grand totals, and their Format
' handlers turn these into whole-number percentage text. Footers format after the rows they
' summarise, so each footer percentage is computed from totals that are already complete for its
' group or the report.
Imports System.ComponentModel
Imports GrapeCity.ActiveReports.Document

Namespace Reports.StandardReports
''' <summary>
''' Two side-by-side column bands. The first date range fills 1.75 to 4.75 inches and the
''' comparative range fills 4.75 to 8.0 inches. Controls and data fields ending in 2 belong to the
''' comparative range (ActualHours2, BillableHours2, NonBillableHours2).
''' </summary>
Public Class rptTimeAnalysisComparative
	Inherits Framework.ActiveReportBase
	''' <summary>
	''' Read only inside the Format handlers, so it must be set before the report runs.
	''' </summary>
	Public notToWrap As Boolean
	''' <summary>
	''' TextBox1 is the "%" heading at 6.375 inches over the comparative billable percentage column,
	''' beside Field13 and Field12.
	''' </summary>
	Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtPercBillable2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGF2TotalHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGF2BillableHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGF2PercBillable2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGF2NonBillableHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGF2PercNonBillable2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' The GF1 and GF2 comparative boxes bind to the fields ending in 2 and subtotal by the group
	''' header named in their SummaryGroup, just as the first-range boxes do.
	''' </summary>
	Private WithEvents txtGF1TotalHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGF1BillableHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGF1PercBillable2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGF1NonBillableHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGF1PercNonBillable2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' These five report-footer boxes mirror the first-range grand totals, offset into the 4.75 to
	''' 8.0 inch band.
	''' </summary>
	Private WithEvents txtGrandTotalHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGrandTotalBillableHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGrandTotalPercBillable2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGrandTotalNonBillableHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private WithEvents txtGrandTotalPercNonBillable2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
  public currencyType As string
  ''' <summary>
  ''' Read in ReportStart to replace the heading over the first range, so it must be set before the
  ''' report runs.
  ''' </summary>
  public dateRange As string
  ''' <summary>
  ''' Read in ReportStart to replace the heading over the comparative range, so it must be set
  ''' before the report runs.
  ''' </summary>
  Public dateRangeComparative As string
	''' <summary>
	''' InitializeComponent runs before loadLanguage, so every control named in the language map
	''' already exists when that call is made.
	''' </summary>
	Public Sub New()
		MyBase.New()
		'This call is required by the Windows Form Designer.
		InitializeComponent()
		' The map is keyed by control name plus one S_ entry. The S_ entry carries the same string
		' key, 36097, that ReportStart passes to localize for the title.
		loadLanguage("{'S_36097':{'text':'Time Productivity Analysis','DE':'Zeitproduktivitätsanalyse','stringKey':36097,'ES':'Análisis de productividad de tiempo','FR':'Analyse de la productivité du temps'},'txtGrandTotalPercBillable':{},'txtGroup1':{},'Field3':{'FR':'Facturable','stringKey':34774,'text':'Billable','ES':'Facturable','DE':'Abzurechnende'},'txtGroup3':{},'txtGroup2':{},'txtBillableHours2':{},'txtGF1PercBillable':{},'Field6':{'FR':'Non facturable','stringKey':34775,'text':'Non Billable','ES':'No facturable','DE':'Nicht rechnungsfähig'},'Field5':{'FR':'%','stringKey':34773,'text':'%','ES':'%','DE':'%'},'txtBillableHours':{},'Field4':{'text':'%','stringKey':34773},'txtNonBillableHours':{},'txtGF1NonBillableHours':{},'txtNonBillableHours2':{},'txtGF2TotalHours':{},'txtPercNonBillable2':{},'txtHoursComparative':{'FR':'Heures','stringKey':34776,'text':'Hours','ES':'Horas','DE':'Stunden'},'txtDetail':{},'txtActualHours2':{},'txtGF2PercBillable':{},'txtPercNonBillable':{},'txtGF2NonBillableHours':{},'txtGF2PercNonBillable':{},'txtHeader1':{},'txtGrandTotalHours':{},'txtGrandTotalBillableHours':{},'txtGF1PercNonBillable':{},'Field24':{'FR':'%','stringKey':34773,'text':'%','ES':'%','DE':'%'},'txtPercBillable':{},'Field14':{'FR':'Total','stringKey':34777,'text':'Total','ES':'Total','DE':'gesamt'},'txtGrandTotalNonBillableHours':{},'Field13':{'text':'Billable','stringKey':34774},'Field12':{'text':'Non Billable','stringKey':34775},'txtHeader2':{},'txtActualHours':{},'txtHours':{'text':'Hours','stringKey':34776},'txtGF2BillableHours':{},'txtGrandTotalPercNonBillable':{},'Field2':{'text':'Total','stringKey':34777},'txtGF1BillableHours':{},'txtGF1TotalHours':{}}")
	End Sub

	'Required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	Public WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader
	Public WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader
	''' <summary>
	''' Footer subtotals name these headers by string through SummaryGroup ("GroupHeader1",
	''' "GroupHeader2"), so renaming a header stops its footer subtotals from resetting per group.
	''' Both headers repeat on each page, and GroupHeader1 also keeps together.
	''' </summary>
	Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader 'must be public for collapse design
	Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader 'must be public for collapse design
	Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail
	''' <summary>
	''' GroupFooter2 is added to Sections before GroupFooter1, so the inner group's totals print and
	''' format before the outer group's.
	''' </summary>
	Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter 'must be public for collapse design
	Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter 'must be public for collapse design
	Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter
	Public WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
	Public WithEvents txtGroup1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public WithEvents txtGroup2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public WithEvents txtGroup3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
	''' <summary>
	''' Field2 through Field6 head the first range's five columns, which run from 1.75 to 4.75
	''' inches. Their widths add up to 3 inches, matching txtHours above them.
	''' </summary>
	Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Field24 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' txtHoursComparative spans the comparative band: 0.875 + 0.75 + 0.375 + 0.875 + 0.375 = 3.25
	''' inches, starting at 4.75.
	''' </summary>
	Private txtHoursComparative As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' txtHeader1, txtHeader2, txtDetail and the txtGroup boxes are public and get no DataField or
	''' text in this class, so the code that runs the report must fill them.
	''' </summary>
	Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPercNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Public txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtNonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPercBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' Only the hour boxes in the detail band bind to data fields. The four percentage boxes in
	''' that band have no DataField and get their Value from Detail_Format on each row.
	''' </summary>
	Private txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtNonBillableHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtBillableHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtActualHours2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtPercNonBillable2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF2PercNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF2NonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF2BillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF2PercBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF2TotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF1PercNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF1NonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF1BillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGF1PercBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' These GF1 subtotals reset at each GroupHeader1 break. The GF2 set resets at each
	''' GroupHeader2 break, so each footer sums only its own group's rows.
	''' </summary>
	Private txtGF1TotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGrandTotalPercNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGrandTotalNonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGrandTotalBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private txtGrandTotalPercBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox
	''' <summary>
	''' The grand totals use SummaryType.GrandTotal with SummaryRunning.All, so by the report footer
	''' each holds the sum over every detail row of its bound field.
	''' </summary>
	Private txtGrandTotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox
	Private Sub InitializeComponent()
		Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptTimeAnalysisComparative))
    Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
    Me.txtPercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtNonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtPercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtNonBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtActualHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtPercNonBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGroup1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGroup2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGroup3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtPercBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
    Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
    Me.txtGrandTotalPercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGrandTotalNonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGrandTotalBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGrandTotalPercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGrandTotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
    Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.Field24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtHoursComparative = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
    Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Me.txtGF1PercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF1NonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF1BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF1PercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF1TotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Me.txtGF2PercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF2NonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF2BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF2PercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF2TotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF2TotalHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF2BillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF2PercBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF2NonBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF2PercNonBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF1TotalHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF1BillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF1PercBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF1NonBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGF1PercNonBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGrandTotalHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGrandTotalBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGrandTotalPercBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGrandTotalNonBillableHours2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    Me.txtGrandTotalPercNonBillable2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
    CType(Me.txtPercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtNonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtNonBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtActualHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPercNonBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGroup3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtPercBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGrandTotalPercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGrandTotalNonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGrandTotalBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGrandTotalPercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGrandTotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field12, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field14, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.Field24, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtHoursComparative, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF1PercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF1NonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF1BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF1PercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF1TotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF2PercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF2NonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF2BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF2PercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF2TotalHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF2BillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF2PercBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF2NonBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF2PercNonBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF1TotalHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF1BillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF1PercBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF1NonBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGF1PercNonBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGrandTotalHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGrandTotalBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGrandTotalPercBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGrandTotalNonBillableHours2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.txtGrandTotalPercNonBillable2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
    '
    'Detail
    '
    Me.Detail.CanShrink = True
    Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPercNonBillable, Me.txtDetail, Me.txtNonBillableHours, Me.txtBillableHours, Me.txtPercBillable, Me.txtActualHours, Me.txtNonBillableHours2, Me.txtBillableHours2, Me.txtActualHours2, Me.txtPercNonBillable2, Me.txtGroup1, Me.txtGroup2, Me.txtGroup3, Me.txtPercBillable2})
    Me.Detail.Height = 0.1354167!
    Me.Detail.Name = "Detail"
    '
    'txtPercNonBillable
    '
    Me.txtPercNonBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtPercNonBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtPercNonBillable.Height = 0.125!
    Me.txtPercNonBillable.Left = 4.375!
    Me.txtPercNonBillable.Name = "txtPercNonBillable"
    Me.txtPercNonBillable.OutputFormat = resources.GetString("txtPercNonBillable.OutputFormat")
    Me.txtPercNonBillable.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
    Me.txtPercNonBillable.Tag = "detail"
    Me.txtPercNonBillable.Text = Nothing
    Me.txtPercNonBillable.Top = 0!
    Me.txtPercNonBillable.Width = 0.375!
    '
    'txtDetail
    '
    Me.txtDetail.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtDetail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtDetail.Height = 0.125!
    Me.txtDetail.Left = 0!
    Me.txtDetail.Name = "txtDetail"
    Me.txtDetail.Style = "font-size: 7pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
    Me.txtDetail.Tag = "detail"
    Me.txtDetail.Text = Nothing
    Me.txtDetail.Top = 0!
    Me.txtDetail.Width = 1.75!
    '
    'txtNonBillableHours
    '
    Me.txtNonBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtNonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtNonBillableHours.DataField = "NonBillableHours"
    Me.txtNonBillableHours.Height = 0.125!
    Me.txtNonBillableHours.Left = 3.625!
    Me.txtNonBillableHours.Name = "txtNonBillableHours"
    Me.txtNonBillableHours.OutputFormat = resources.GetString("txtNonBillableHours.OutputFormat")
    Me.txtNonBillableHours.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
    Me.txtNonBillableHours.Tag = "detail"
    Me.txtNonBillableHours.Text = Nothing
    Me.txtNonBillableHours.Top = 0!
    Me.txtNonBillableHours.Width = 0.75!
    '
    'txtBillableHours
    '
    Me.txtBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBillableHours.DataField = "BillableHours"
    Me.txtBillableHours.Height = 0.125!
    Me.txtBillableHours.Left = 2.5!
    Me.txtBillableHours.Name = "txtBillableHours"
    Me.txtBillableHours.OutputFormat = resources.GetString("txtBillableHours.OutputFormat")
    Me.txtBillableHours.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
    Me.txtBillableHours.Tag = "detail"
    Me.txtBillableHours.Text = Nothing
    Me.txtBillableHours.Top = 0!
    Me.txtBillableHours.Width = 0.75!
    '
    'txtPercBillable
    '
    Me.txtPercBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtPercBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtPercBillable.Height = 0.125!
    Me.txtPercBillable.Left = 3.25!
    Me.txtPercBillable.Name = "txtPercBillable"
    Me.txtPercBillable.OutputFormat = resources.GetString("txtPercBillable.OutputFormat")
    Me.txtPercBillable.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
    Me.txtPercBillable.Tag = "detail"
    Me.txtPercBillable.Text = Nothing
    Me.txtPercBillable.Top = 0!
    Me.txtPercBillable.Width = 0.375!
    '
    'txtActualHours
    '
    Me.txtActualHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtActualHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualHours.DataField = "ActualHours"
    Me.txtActualHours.Height = 0.125!
    Me.txtActualHours.Left = 1.75!
    Me.txtActualHours.Name = "txtActualHours"
    Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
    Me.txtActualHours.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
    Me.txtActualHours.Tag = "detail"
    Me.txtActualHours.Text = Nothing
    Me.txtActualHours.Top = 0!
    Me.txtActualHours.Width = 0.75!
    '
    'txtNonBillableHours2
    '
    Me.txtNonBillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtNonBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtNonBillableHours2.DataField = "NonBillableHours2"
    Me.txtNonBillableHours2.Height = 0.125!
    Me.txtNonBillableHours2.Left = 6.75!
    Me.txtNonBillableHours2.Name = "txtNonBillableHours2"
    Me.txtNonBillableHours2.OutputFormat = resources.GetString("txtNonBillableHours2.OutputFormat")
    Me.txtNonBillableHours2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
    Me.txtNonBillableHours2.Tag = "detail"
    Me.txtNonBillableHours2.Text = Nothing
    Me.txtNonBillableHours2.Top = 0!
    Me.txtNonBillableHours2.Width = 0.875!
    '
    'txtBillableHours2
    '
    Me.txtBillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtBillableHours2.DataField = "BillableHours2"
    Me.txtBillableHours2.Height = 0.125!
    Me.txtBillableHours2.Left = 5.625!
    Me.txtBillableHours2.Name = "txtBillableHours2"
    Me.txtBillableHours2.OutputFormat = resources.GetString("txtBillableHours2.OutputFormat")
    Me.txtBillableHours2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
    Me.txtBillableHours2.Tag = "detail"
    Me.txtBillableHours2.Text = Nothing
    Me.txtBillableHours2.Top = 0!
    Me.txtBillableHours2.Width = 0.75!
    '
    'txtActualHours2
    '
    Me.txtActualHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtActualHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtActualHours2.DataField = "ActualHours2"
    Me.txtActualHours2.Height = 0.125!
    Me.txtActualHours2.Left = 4.75!
    Me.txtActualHours2.Name = "txtActualHours2"
    Me.txtActualHours2.OutputFormat = resources.GetString("txtActualHours2.OutputFormat")
    Me.txtActualHours2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
    Me.txtActualHours2.Tag = "detail"
    Me.txtActualHours2.Text = Nothing
    Me.txtActualHours2.Top = 0!
    Me.txtActualHours2.Width = 0.875!
    '
    'txtPercNonBillable2
    '
    Me.txtPercNonBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtPercNonBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtPercNonBillable2.Height = 0.125!
    Me.txtPercNonBillable2.Left = 7.625!
    Me.txtPercNonBillable2.Name = "txtPercNonBillable2"
    Me.txtPercNonBillable2.OutputFormat = resources.GetString("txtPercNonBillable2.OutputFormat")
    Me.txtPercNonBillable2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
    Me.txtPercNonBillable2.Tag = "detail"
    Me.txtPercNonBillable2.Text = Nothing
    Me.txtPercNonBillable2.Top = 0!
    Me.txtPercNonBillable2.Width = 0.375!
    '
    'txtGroup1
    '
    Me.txtGroup1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGroup1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGroup1.Height = 0.124!
    Me.txtGroup1.Left = 0!
    Me.txtGroup1.Name = "txtGroup1"
    Me.txtGroup1.Style = "font-size: 7pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
    Me.txtGroup1.Tag = "detail"
    Me.txtGroup1.Text = Nothing
    Me.txtGroup1.Top = 0.0004999936!
    Me.txtGroup1.Width = 0.49!
    '
    'txtGroup2
    '
    Me.txtGroup2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGroup2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGroup2.Height = 0.124!
    Me.txtGroup2.Left = 0.49!
    Me.txtGroup2.Name = "txtGroup2"
    Me.txtGroup2.Style = "font-size: 7pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
    Me.txtGroup2.Tag = "detail"
    Me.txtGroup2.Text = Nothing
    Me.txtGroup2.Top = 0!
    Me.txtGroup2.Width = 0.8230001!
    '
    'txtGroup3
    '
    Me.txtGroup3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGroup3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGroup3.Height = 0.124!
    Me.txtGroup3.Left = 1.313!
    Me.txtGroup3.Name = "txtGroup3"
    Me.txtGroup3.Style = "font-size: 7pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
    Me.txtGroup3.Tag = "detail"
    Me.txtGroup3.Text = Nothing
    Me.txtGroup3.Top = 0.001000002!
    Me.txtGroup3.Width = 0.437!
    '
    'txtPercBillable2
    '
    Me.txtPercBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtPercBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtPercBillable2.Height = 0.125!
    Me.txtPercBillable2.Left = 6.375!
    Me.txtPercBillable2.Name = "txtPercBillable2"
    Me.txtPercBillable2.OutputFormat = resources.GetString("txtPercBillable2.OutputFormat")
    Me.txtPercBillable2.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
    Me.txtPercBillable2.Tag = "detail"
    Me.txtPercBillable2.Text = Nothing
    Me.txtPercBillable2.Top = 0!
    Me.txtPercBillable2.Width = 0.375!
    '
    'ReportHeader
    '
    Me.ReportHeader.Height = 0!
    Me.ReportHeader.Name = "ReportHeader"
    '
    'ReportFooter
    '
    Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGrandTotalPercNonBillable, Me.txtGrandTotalNonBillableHours, Me.txtGrandTotalBillableHours, Me.txtGrandTotalPercBillable, Me.txtGrandTotalHours, Me.txtGrandTotalHours2, Me.txtGrandTotalBillableHours2, Me.txtGrandTotalPercBillable2, Me.txtGrandTotalNonBillableHours2, Me.txtGrandTotalPercNonBillable2})
    Me.ReportFooter.Height = 0.28125!
    Me.ReportFooter.Name = "ReportFooter"
    '
    'txtGrandTotalPercNonBillable
    '
    Me.txtGrandTotalPercNonBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.txtGrandTotalPercNonBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGrandTotalPercNonBillable.Height = 0.125!
    Me.txtGrandTotalPercNonBillable.Left = 4.375!
    Me.txtGrandTotalPercNonBillable.Name = "txtGrandTotalPercNonBillable"
    Me.txtGrandTotalPercNonBillable.OutputFormat = resources.GetString("txtGrandTotalPercNonBillable.OutputFormat")
    Me.txtGrandTotalPercNonBillable.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGrandTotalPercNonBillable.Text = Nothing
    Me.txtGrandTotalPercNonBillable.Top = 0!
    Me.txtGrandTotalPercNonBillable.Width = 0.375!
    '
    'txtGrandTotalNonBillableHours
    '
    Me.txtGrandTotalNonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.txtGrandTotalNonBillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGrandTotalNonBillableHours.DataField = "NonBillableHours"
    Me.txtGrandTotalNonBillableHours.Height = 0.125!
    Me.txtGrandTotalNonBillableHours.Left = 3.625!
    Me.txtGrandTotalNonBillableHours.Name = "txtGrandTotalNonBillableHours"
    Me.txtGrandTotalNonBillableHours.OutputFormat = resources.GetString("txtGrandTotalNonBillableHours.OutputFormat")
    Me.txtGrandTotalNonBillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGrandTotalNonBillableHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
    Me.txtGrandTotalNonBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.txtGrandTotalNonBillableHours.Text = Nothing
    Me.txtGrandTotalNonBillableHours.Top = 0!
    Me.txtGrandTotalNonBillableHours.Width = 0.75!
    '
    'txtGrandTotalBillableHours
    '
    Me.txtGrandTotalBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.txtGrandTotalBillableHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGrandTotalBillableHours.DataField = "BillableHours"
    Me.txtGrandTotalBillableHours.Height = 0.125!
    Me.txtGrandTotalBillableHours.Left = 2.5!
    Me.txtGrandTotalBillableHours.Name = "txtGrandTotalBillableHours"
    Me.txtGrandTotalBillableHours.OutputFormat = resources.GetString("txtGrandTotalBillableHours.OutputFormat")
    Me.txtGrandTotalBillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGrandTotalBillableHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
    Me.txtGrandTotalBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.txtGrandTotalBillableHours.Text = Nothing
    Me.txtGrandTotalBillableHours.Top = 0!
    Me.txtGrandTotalBillableHours.Width = 0.75!
    '
    'txtGrandTotalPercBillable
    '
    Me.txtGrandTotalPercBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.txtGrandTotalPercBillable.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGrandTotalPercBillable.Height = 0.125!
    Me.txtGrandTotalPercBillable.Left = 3.25!
    Me.txtGrandTotalPercBillable.MultiLine = False
    Me.txtGrandTotalPercBillable.Name = "txtGrandTotalPercBillable"
    Me.txtGrandTotalPercBillable.OutputFormat = resources.GetString("txtGrandTotalPercBillable.OutputFormat")
    Me.txtGrandTotalPercBillable.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1"
    Me.txtGrandTotalPercBillable.Text = Nothing
    Me.txtGrandTotalPercBillable.Top = 0!
    Me.txtGrandTotalPercBillable.Width = 0.375!
    '
    'txtGrandTotalHours
    '
    Me.txtGrandTotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.txtGrandTotalHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGrandTotalHours.DataField = "ActualHours"
    Me.txtGrandTotalHours.Height = 0.125!
    Me.txtGrandTotalHours.Left = 1.75!
    Me.txtGrandTotalHours.Name = "txtGrandTotalHours"
    Me.txtGrandTotalHours.OutputFormat = resources.GetString("txtGrandTotalHours.OutputFormat")
    Me.txtGrandTotalHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGrandTotalHours.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
    Me.txtGrandTotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.txtGrandTotalHours.Text = Nothing
    Me.txtGrandTotalHours.Top = 0!
    Me.txtGrandTotalHours.Width = 0.75!
    '
    'PageHeader
    '
    Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field2, Me.Field3, Me.Field4, Me.Field5, Me.Field6, Me.txtHours, Me.Field12, Me.Field13, Me.Field14, Me.Field24, Me.txtHoursComparative, Me.TextBox1})
    Me.PageHeader.Height = 0.375!
    Me.PageHeader.Name = "PageHeader"
    '
    'Field2
    '
    Me.Field2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field2.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field2.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field2.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field2.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field2.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field2.Height = 0.1875!
    Me.Field2.Left = 1.75!
    Me.Field2.Name = "Field2"
    Me.Field2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field2.Tag = "heading"
    Me.Field2.Text = "Total"
    Me.Field2.Top = 0.1875!
    Me.Field2.Width = 0.75!
    '
    'Field3
    '
    Me.Field3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field3.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field3.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field3.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field3.Height = 0.1875!
    Me.Field3.Left = 2.5!
    Me.Field3.Name = "Field3"
    Me.Field3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field3.Tag = "heading"
    Me.Field3.Text = "Billable"
    Me.Field3.Top = 0.1875!
    Me.Field3.Width = 0.75!
    '
    'Field4
    '
    Me.Field4.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field4.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field4.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field4.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field4.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field4.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field4.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field4.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field4.Height = 0.1875!
    Me.Field4.Left = 3.25!
    Me.Field4.Name = "Field4"
    Me.Field4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field4.Tag = "heading"
    Me.Field4.Text = "%"
    Me.Field4.Top = 0.1875!
    Me.Field4.Width = 0.375!
    '
    'Field5
    '
    Me.Field5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field5.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field5.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field5.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field5.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field5.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field5.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field5.Height = 0.1875!
    Me.Field5.Left = 4.375!
    Me.Field5.Name = "Field5"
    Me.Field5.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field5.Tag = "heading"
    Me.Field5.Text = "%"
    Me.Field5.Top = 0.1875!
    Me.Field5.Width = 0.375!
    '
    'Field6
    '
    Me.Field6.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field6.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field6.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field6.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field6.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field6.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field6.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field6.Height = 0.1875!
    Me.Field6.Left = 3.625!
    Me.Field6.Name = "Field6"
    Me.Field6.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field6.Tag = "heading"
    Me.Field6.Text = "Non Billable"
    Me.Field6.Top = 0.1875!
    Me.Field6.Width = 0.75!
    '
    'txtHours
    '
    Me.txtHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtHours.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtHours.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtHours.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtHours.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtHours.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtHours.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtHours.Height = 0.1875!
    Me.txtHours.Left = 1.75!
    Me.txtHours.Name = "txtHours"
    Me.txtHours.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.txtHours.Tag = "heading"
    Me.txtHours.Text = "Hours"
    Me.txtHours.Top = 0!
    Me.txtHours.Width = 3!
    '
    'Field12
    '
    Me.Field12.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field12.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field12.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field12.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field12.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field12.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field12.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field12.Height = 0.1875!
    Me.Field12.Left = 6.75!
    Me.Field12.Name = "Field12"
    Me.Field12.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field12.Tag = "heading"
    Me.Field12.Text = "Non Billable"
    Me.Field12.Top = 0.187!
    Me.Field12.Width = 0.875!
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
    Me.Field13.Height = 0.1875!
    Me.Field13.Left = 5.625!
    Me.Field13.Name = "Field13"
    Me.Field13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field13.Tag = "heading"
    Me.Field13.Text = "Billable"
    Me.Field13.Top = 0.1875!
    Me.Field13.Width = 0.75!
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
    Me.Field14.Height = 0.1875!
    Me.Field14.Left = 4.75!
    Me.Field14.Name = "Field14"
    Me.Field14.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field14.Tag = "heading"
    Me.Field14.Text = "Total"
    Me.Field14.Top = 0.1875!
    Me.Field14.Width = 0.875!
    '
    'Field24
    '
    Me.Field24.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field24.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field24.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field24.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field24.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field24.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field24.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.Field24.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.Field24.Height = 0.1875!
    Me.Field24.Left = 7.625!
    Me.Field24.Name = "Field24"
    Me.Field24.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.Field24.Tag = "heading"
    Me.Field24.Text = "%"
    Me.Field24.Top = 0.187!
    Me.Field24.Width = 0.375!
    '
    'txtHoursComparative
    '
    Me.txtHoursComparative.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtHoursComparative.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtHoursComparative.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtHoursComparative.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtHoursComparative.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtHoursComparative.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtHoursComparative.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
    Me.txtHoursComparative.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtHoursComparative.Height = 0.1875!
    Me.txtHoursComparative.Left = 4.75!
    Me.txtHoursComparative.Name = "txtHoursComparative"
    Me.txtHoursComparative.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.txtHoursComparative.Tag = "heading"
    Me.txtHoursComparative.Text = "Hours"
    Me.txtHoursComparative.Top = 0!
    Me.txtHoursComparative.Width = 3.25!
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
    Me.TextBox1.Height = 0.1875!
    Me.TextBox1.Left = 6.375!
    Me.TextBox1.Name = "TextBox1"
    Me.TextBox1.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
    Me.TextBox1.Tag = "heading"
    Me.TextBox1.Text = "%"
    Me.TextBox1.Top = 0.187!
    Me.TextBox1.Width = 0.375!
    '
    'PageFooter
    '
    Me.PageFooter.Height = 0!
    Me.PageFooter.Name = "PageFooter"
    '
    'GroupHeader1
    '
    Me.GroupHeader1.CanShrink = True
    Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
    Me.GroupHeader1.Height = 0.15625!
    Me.GroupHeader1.KeepTogether = True
    Me.GroupHeader1.Name = "GroupHeader1"
    Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
    '
    'txtHeader1
    '
    Me.txtHeader1.Height = 0.125!
    Me.txtHeader1.Left = 0!
    Me.txtHeader1.Name = "txtHeader1"
    Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
    Me.txtHeader1.Text = Nothing
    Me.txtHeader1.Top = 0!
    Me.txtHeader1.Width = 7.625!
    '
    'GroupFooter1
    '
    Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF1PercNonBillable, Me.txtGF1NonBillableHours, Me.txtGF1BillableHours, Me.txtGF1PercBillable, Me.txtGF1TotalHours, Me.txtGF1TotalHours2, Me.txtGF1BillableHours2, Me.txtGF1PercBillable2, Me.txtGF1NonBillableHours2, Me.txtGF1PercNonBillable2})
    Me.GroupFooter1.Height = 0.1979167!
    Me.GroupFooter1.Name = "GroupFooter1"
    '
    'txtGF1PercNonBillable
    '
    Me.txtGF1PercNonBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF1PercNonBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF1PercNonBillable.Height = 0.125!
    Me.txtGF1PercNonBillable.Left = 4.375!
    Me.txtGF1PercNonBillable.Name = "txtGF1PercNonBillable"
    Me.txtGF1PercNonBillable.OutputFormat = resources.GetString("txtGF1PercNonBillable.OutputFormat")
    Me.txtGF1PercNonBillable.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF1PercNonBillable.Text = Nothing
    Me.txtGF1PercNonBillable.Top = 0!
    Me.txtGF1PercNonBillable.Width = 0.375!
    '
    'txtGF1NonBillableHours
    '
    Me.txtGF1NonBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF1NonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF1NonBillableHours.DataField = "NonBillableHours"
    Me.txtGF1NonBillableHours.Height = 0.125!
    Me.txtGF1NonBillableHours.Left = 3.625!
    Me.txtGF1NonBillableHours.Name = "txtGF1NonBillableHours"
    Me.txtGF1NonBillableHours.OutputFormat = resources.GetString("txtGF1NonBillableHours.OutputFormat")
    Me.txtGF1NonBillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF1NonBillableHours.SummaryGroup = "GroupHeader1"
    Me.txtGF1NonBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF1NonBillableHours.Text = Nothing
    Me.txtGF1NonBillableHours.Top = 0!
    Me.txtGF1NonBillableHours.Width = 0.75!
    '
    'txtGF1BillableHours
    '
    Me.txtGF1BillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF1BillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF1BillableHours.DataField = "BillableHours"
    Me.txtGF1BillableHours.Height = 0.125!
    Me.txtGF1BillableHours.Left = 2.5!
    Me.txtGF1BillableHours.Name = "txtGF1BillableHours"
    Me.txtGF1BillableHours.OutputFormat = resources.GetString("txtGF1BillableHours.OutputFormat")
    Me.txtGF1BillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF1BillableHours.SummaryGroup = "GroupHeader1"
    Me.txtGF1BillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF1BillableHours.Text = Nothing
    Me.txtGF1BillableHours.Top = 0!
    Me.txtGF1BillableHours.Width = 0.75!
    '
    'txtGF1PercBillable
    '
    Me.txtGF1PercBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF1PercBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF1PercBillable.Height = 0.125!
    Me.txtGF1PercBillable.Left = 3.25!
    Me.txtGF1PercBillable.Name = "txtGF1PercBillable"
    Me.txtGF1PercBillable.OutputFormat = resources.GetString("txtGF1PercBillable.OutputFormat")
    Me.txtGF1PercBillable.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF1PercBillable.Text = Nothing
    Me.txtGF1PercBillable.Top = 0!
    Me.txtGF1PercBillable.Width = 0.375!
    '
    'txtGF1TotalHours
    '
    Me.txtGF1TotalHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF1TotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF1TotalHours.DataField = "ActualHours"
    Me.txtGF1TotalHours.Height = 0.125!
    Me.txtGF1TotalHours.Left = 1.75!
    Me.txtGF1TotalHours.Name = "txtGF1TotalHours"
    Me.txtGF1TotalHours.OutputFormat = resources.GetString("txtGF1TotalHours.OutputFormat")
    Me.txtGF1TotalHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF1TotalHours.SummaryGroup = "GroupHeader1"
    Me.txtGF1TotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF1TotalHours.Text = Nothing
    Me.txtGF1TotalHours.Top = 0!
    Me.txtGF1TotalHours.Width = 0.75!
    '
    'GroupHeader2
    '
    Me.GroupHeader2.CanShrink = True
    Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
    Me.GroupHeader2.Height = 0.125!
    Me.GroupHeader2.Name = "GroupHeader2"
    Me.GroupHeader2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
    '
    'txtHeader2
    '
    Me.txtHeader2.Height = 0.125!
    Me.txtHeader2.Left = 0!
    Me.txtHeader2.Name = "txtHeader2"
    Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
    Me.txtHeader2.Text = Nothing
    Me.txtHeader2.Top = 0!
    Me.txtHeader2.Width = 7.625!
    '
    'GroupFooter2
    '
    Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF2PercNonBillable, Me.txtGF2NonBillableHours, Me.txtGF2BillableHours, Me.txtGF2PercBillable, Me.txtGF2TotalHours, Me.txtGF2TotalHours2, Me.txtGF2BillableHours2, Me.txtGF2PercBillable2, Me.txtGF2NonBillableHours2, Me.txtGF2PercNonBillable2})
    Me.GroupFooter2.Height = 0.1979167!
    Me.GroupFooter2.Name = "GroupFooter2"
    '
    'txtGF2PercNonBillable
    '
    Me.txtGF2PercNonBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF2PercNonBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF2PercNonBillable.Height = 0.125!
    Me.txtGF2PercNonBillable.Left = 4.375!
    Me.txtGF2PercNonBillable.Name = "txtGF2PercNonBillable"
    Me.txtGF2PercNonBillable.OutputFormat = resources.GetString("txtGF2PercNonBillable.OutputFormat")
    Me.txtGF2PercNonBillable.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF2PercNonBillable.Text = Nothing
    Me.txtGF2PercNonBillable.Top = 0!
    Me.txtGF2PercNonBillable.Width = 0.375!
    '
    'txtGF2NonBillableHours
    '
    Me.txtGF2NonBillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF2NonBillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF2NonBillableHours.DataField = "NonBillableHours"
    Me.txtGF2NonBillableHours.Height = 0.125!
    Me.txtGF2NonBillableHours.Left = 3.625!
    Me.txtGF2NonBillableHours.Name = "txtGF2NonBillableHours"
    Me.txtGF2NonBillableHours.OutputFormat = resources.GetString("txtGF2NonBillableHours.OutputFormat")
    Me.txtGF2NonBillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF2NonBillableHours.SummaryGroup = "GroupHeader2"
    Me.txtGF2NonBillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF2NonBillableHours.Text = Nothing
    Me.txtGF2NonBillableHours.Top = 0!
    Me.txtGF2NonBillableHours.Width = 0.75!
    '
    'txtGF2BillableHours
    '
    Me.txtGF2BillableHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF2BillableHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF2BillableHours.DataField = "BillableHours"
    Me.txtGF2BillableHours.Height = 0.125!
    Me.txtGF2BillableHours.Left = 2.5!
    Me.txtGF2BillableHours.Name = "txtGF2BillableHours"
    Me.txtGF2BillableHours.OutputFormat = resources.GetString("txtGF2BillableHours.OutputFormat")
    Me.txtGF2BillableHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF2BillableHours.SummaryGroup = "GroupHeader2"
    Me.txtGF2BillableHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF2BillableHours.Text = Nothing
    Me.txtGF2BillableHours.Top = 0!
    Me.txtGF2BillableHours.Width = 0.75!
    '
    'txtGF2PercBillable
    '
    Me.txtGF2PercBillable.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF2PercBillable.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF2PercBillable.Height = 0.125!
    Me.txtGF2PercBillable.Left = 3.25!
    Me.txtGF2PercBillable.Name = "txtGF2PercBillable"
    Me.txtGF2PercBillable.OutputFormat = resources.GetString("txtGF2PercBillable.OutputFormat")
    Me.txtGF2PercBillable.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF2PercBillable.Text = Nothing
    Me.txtGF2PercBillable.Top = 0!
    Me.txtGF2PercBillable.Width = 0.375!
    '
    'txtGF2TotalHours
    '
    Me.txtGF2TotalHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF2TotalHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF2TotalHours.DataField = "ActualHours"
    Me.txtGF2TotalHours.Height = 0.125!
    Me.txtGF2TotalHours.Left = 1.75!
    Me.txtGF2TotalHours.Name = "txtGF2TotalHours"
    Me.txtGF2TotalHours.OutputFormat = resources.GetString("txtGF2TotalHours.OutputFormat")
    Me.txtGF2TotalHours.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF2TotalHours.SummaryGroup = "GroupHeader2"
    Me.txtGF2TotalHours.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF2TotalHours.Text = Nothing
    Me.txtGF2TotalHours.Top = 0!
    Me.txtGF2TotalHours.Width = 0.75!
    '
    'txtGF2TotalHours2
    '
    Me.txtGF2TotalHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF2TotalHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF2TotalHours2.DataField = "ActualHours2"
    Me.txtGF2TotalHours2.Height = 0.125!
    Me.txtGF2TotalHours2.Left = 4.75!
    Me.txtGF2TotalHours2.Name = "txtGF2TotalHours2"
    Me.txtGF2TotalHours2.OutputFormat = resources.GetString("txtGF2TotalHours2.OutputFormat")
    Me.txtGF2TotalHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF2TotalHours2.SummaryGroup = "GroupHeader2"
    Me.txtGF2TotalHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF2TotalHours2.Text = Nothing
    Me.txtGF2TotalHours2.Top = 0!
    Me.txtGF2TotalHours2.Width = 0.8750005!
    '
    'txtGF2BillableHours2
    '
    Me.txtGF2BillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF2BillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF2BillableHours2.DataField = "BillableHours2"
    Me.txtGF2BillableHours2.Height = 0.125!
    Me.txtGF2BillableHours2.Left = 5.625!
    Me.txtGF2BillableHours2.Name = "txtGF2BillableHours2"
    Me.txtGF2BillableHours2.OutputFormat = resources.GetString("txtGF2BillableHours2.OutputFormat")
    Me.txtGF2BillableHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF2BillableHours2.SummaryGroup = "GroupHeader2"
    Me.txtGF2BillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF2BillableHours2.Text = Nothing
    Me.txtGF2BillableHours2.Top = 0!
    Me.txtGF2BillableHours2.Width = 0.75!
    '
    'txtGF2PercBillable2
    '
    Me.txtGF2PercBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF2PercBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF2PercBillable2.Height = 0.125!
    Me.txtGF2PercBillable2.Left = 6.375!
    Me.txtGF2PercBillable2.Name = "txtGF2PercBillable2"
    Me.txtGF2PercBillable2.OutputFormat = resources.GetString("txtGF2PercBillable2.OutputFormat")
    Me.txtGF2PercBillable2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF2PercBillable2.Text = Nothing
    Me.txtGF2PercBillable2.Top = 0!
    Me.txtGF2PercBillable2.Width = 0.375!
    '
    'txtGF2NonBillableHours2
    '
    Me.txtGF2NonBillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF2NonBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF2NonBillableHours2.DataField = "NonBillableHours2"
    Me.txtGF2NonBillableHours2.Height = 0.125!
    Me.txtGF2NonBillableHours2.Left = 6.75!
    Me.txtGF2NonBillableHours2.Name = "txtGF2NonBillableHours2"
    Me.txtGF2NonBillableHours2.OutputFormat = resources.GetString("txtGF2NonBillableHours2.OutputFormat")
    Me.txtGF2NonBillableHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF2NonBillableHours2.SummaryGroup = "GroupHeader2"
    Me.txtGF2NonBillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF2NonBillableHours2.Text = Nothing
    Me.txtGF2NonBillableHours2.Top = 0!
    Me.txtGF2NonBillableHours2.Width = 0.875!
    '
    'txtGF2PercNonBillable2
    '
    Me.txtGF2PercNonBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF2PercNonBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF2PercNonBillable2.Height = 0.125!
    Me.txtGF2PercNonBillable2.Left = 7.625!
    Me.txtGF2PercNonBillable2.Name = "txtGF2PercNonBillable2"
    Me.txtGF2PercNonBillable2.OutputFormat = resources.GetString("txtGF2PercNonBillable2.OutputFormat")
    Me.txtGF2PercNonBillable2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF2PercNonBillable2.Text = Nothing
    Me.txtGF2PercNonBillable2.Top = 0!
    Me.txtGF2PercNonBillable2.Width = 0.375!
    '
    'txtGF1TotalHours2
    '
    Me.txtGF1TotalHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF1TotalHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF1TotalHours2.DataField = "ActualHours2"
    Me.txtGF1TotalHours2.Height = 0.125!
    Me.txtGF1TotalHours2.Left = 4.75!
    Me.txtGF1TotalHours2.Name = "txtGF1TotalHours2"
    Me.txtGF1TotalHours2.OutputFormat = resources.GetString("txtGF1TotalHours2.OutputFormat")
    Me.txtGF1TotalHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF1TotalHours2.SummaryGroup = "GroupHeader1"
    Me.txtGF1TotalHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF1TotalHours2.Text = Nothing
    Me.txtGF1TotalHours2.Top = 0!
    Me.txtGF1TotalHours2.Width = 0.875!
    '
    'txtGF1BillableHours2
    '
    Me.txtGF1BillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF1BillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF1BillableHours2.DataField = "BillableHours2"
    Me.txtGF1BillableHours2.Height = 0.125!
    Me.txtGF1BillableHours2.Left = 5.625!
    Me.txtGF1BillableHours2.Name = "txtGF1BillableHours2"
    Me.txtGF1BillableHours2.OutputFormat = resources.GetString("txtGF1BillableHours2.OutputFormat")
    Me.txtGF1BillableHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF1BillableHours2.SummaryGroup = "GroupHeader1"
    Me.txtGF1BillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF1BillableHours2.Text = Nothing
    Me.txtGF1BillableHours2.Top = 0!
    Me.txtGF1BillableHours2.Width = 0.75!
    '
    'txtGF1PercBillable2
    '
    Me.txtGF1PercBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF1PercBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF1PercBillable2.Height = 0.125!
    Me.txtGF1PercBillable2.Left = 6.375!
    Me.txtGF1PercBillable2.Name = "txtGF1PercBillable2"
    Me.txtGF1PercBillable2.OutputFormat = resources.GetString("txtGF1PercBillable2.OutputFormat")
    Me.txtGF1PercBillable2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF1PercBillable2.Text = Nothing
    Me.txtGF1PercBillable2.Top = 0!
    Me.txtGF1PercBillable2.Width = 0.375!
    '
    'txtGF1NonBillableHours2
    '
    Me.txtGF1NonBillableHours2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF1NonBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF1NonBillableHours2.DataField = "NonBillableHours2"
    Me.txtGF1NonBillableHours2.Height = 0.125!
    Me.txtGF1NonBillableHours2.Left = 6.75!
    Me.txtGF1NonBillableHours2.Name = "txtGF1NonBillableHours2"
    Me.txtGF1NonBillableHours2.OutputFormat = resources.GetString("txtGF1NonBillableHours2.OutputFormat")
    Me.txtGF1NonBillableHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF1NonBillableHours2.SummaryGroup = "GroupHeader1"
    Me.txtGF1NonBillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
    Me.txtGF1NonBillableHours2.Text = Nothing
    Me.txtGF1NonBillableHours2.Top = 0!
    Me.txtGF1NonBillableHours2.Width = 0.875!
    '
    'txtGF1PercNonBillable2
    '
    Me.txtGF1PercNonBillable2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
    Me.txtGF1PercNonBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGF1PercNonBillable2.Height = 0.125!
    Me.txtGF1PercNonBillable2.Left = 7.625!
    Me.txtGF1PercNonBillable2.Name = "txtGF1PercNonBillable2"
    Me.txtGF1PercNonBillable2.OutputFormat = resources.GetString("txtGF1PercNonBillable2.OutputFormat")
    Me.txtGF1PercNonBillable2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGF1PercNonBillable2.Text = Nothing
    Me.txtGF1PercNonBillable2.Top = 0!
    Me.txtGF1PercNonBillable2.Width = 0.375!
    '
    'txtGrandTotalHours2
    '
    Me.txtGrandTotalHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.txtGrandTotalHours2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGrandTotalHours2.DataField = "ActualHours2"
    Me.txtGrandTotalHours2.Height = 0.125!
    Me.txtGrandTotalHours2.Left = 4.75!
    Me.txtGrandTotalHours2.Name = "txtGrandTotalHours2"
    Me.txtGrandTotalHours2.OutputFormat = resources.GetString("txtGrandTotalHours2.OutputFormat")
    Me.txtGrandTotalHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGrandTotalHours2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
    Me.txtGrandTotalHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.txtGrandTotalHours2.Text = Nothing
    Me.txtGrandTotalHours2.Top = 0!
    Me.txtGrandTotalHours2.Width = 0.8750005!
    '
    'txtGrandTotalBillableHours2
    '
    Me.txtGrandTotalBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.txtGrandTotalBillableHours2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGrandTotalBillableHours2.DataField = "BillableHours2"
    Me.txtGrandTotalBillableHours2.Height = 0.125!
    Me.txtGrandTotalBillableHours2.Left = 5.625!
    Me.txtGrandTotalBillableHours2.Name = "txtGrandTotalBillableHours2"
    Me.txtGrandTotalBillableHours2.OutputFormat = resources.GetString("txtGrandTotalBillableHours2.OutputFormat")
    Me.txtGrandTotalBillableHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGrandTotalBillableHours2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
    Me.txtGrandTotalBillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.txtGrandTotalBillableHours2.Text = Nothing
    Me.txtGrandTotalBillableHours2.Top = 0!
    Me.txtGrandTotalBillableHours2.Width = 0.75!
    '
    'txtGrandTotalPercBillable2
    '
    Me.txtGrandTotalPercBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.txtGrandTotalPercBillable2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGrandTotalPercBillable2.Height = 0.125!
    Me.txtGrandTotalPercBillable2.Left = 6.375!
    Me.txtGrandTotalPercBillable2.MultiLine = False
    Me.txtGrandTotalPercBillable2.Name = "txtGrandTotalPercBillable2"
    Me.txtGrandTotalPercBillable2.OutputFormat = resources.GetString("txtGrandTotalPercBillable2.OutputFormat")
    Me.txtGrandTotalPercBillable2.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1"
    Me.txtGrandTotalPercBillable2.Text = Nothing
    Me.txtGrandTotalPercBillable2.Top = 0!
    Me.txtGrandTotalPercBillable2.Width = 0.375!
    '
    'txtGrandTotalNonBillableHours2
    '
    Me.txtGrandTotalNonBillableHours2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.txtGrandTotalNonBillableHours2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGrandTotalNonBillableHours2.DataField = "NonBillableHours2"
    Me.txtGrandTotalNonBillableHours2.Height = 0.125!
    Me.txtGrandTotalNonBillableHours2.Left = 6.75!
    Me.txtGrandTotalNonBillableHours2.Name = "txtGrandTotalNonBillableHours2"
    Me.txtGrandTotalNonBillableHours2.OutputFormat = resources.GetString("txtGrandTotalNonBillableHours2.OutputFormat")
    Me.txtGrandTotalNonBillableHours2.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
    Me.txtGrandTotalNonBillableHours2.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
    Me.txtGrandTotalNonBillableHours2.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
    Me.txtGrandTotalNonBillableHours2.Text = Nothing
    Me.txtGrandTotalNonBillableHours2.Top = 0!
    Me.txtGrandTotalNonBillableHours2.Width = 0.875!
    '
    'txtGrandTotalPercNonBillable2
    '
    Me.txtGrandTotalPercNonBillable2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
    Me.txtGrandTotalPercNonBillable2.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
    Me.txtGrandTotalPercNonBillable2.Height = 0.125!
    Me.txtGrandTotalPercNonBillable2.Left = 7.625!
    Me.txtGrandTotalPercNonBillable2.MultiLine = False
    Me.txtGrandTotalPercNonBillable2.Name = "txtGrandTotalPercNonBillable2"
    Me.txtGrandTotalPercNonBillable2.OutputFormat = resources.GetString("txtGrandTotalPercNonBillable2.OutputFormat")
    Me.txtGrandTotalPercNonBillable2.Style = "font-size: 7pt; text-align: right; white-space: nowrap; ddo-char-set: 1"
    Me.txtGrandTotalPercNonBillable2.Text = Nothing
    Me.txtGrandTotalPercNonBillable2.Top = 0!
    Me.txtGrandTotalPercNonBillable2.Width = 0.375!
    '
    'rptTimeAnalysisComparative
    '
    Me.MasterReport = False
    OleDBDataSource1.ConnectionString = ""
    OleDBDataSource1.SQL = ""
    Me.DataSource = OleDBDataSource1
    Me.PageSettings.Margins.Bottom = 0.5!
    Me.PageSettings.Margins.Left = 0.5!
    Me.PageSettings.Margins.Right = 0.5!
    Me.PageSettings.Margins.Top = 0.5!
    Me.PageSettings.PaperHeight = 11.0!
    Me.PageSettings.PaperWidth = 8.5!
    Me.PrintWidth = 8.3125!
    Me.ScriptLanguage = "VB.NET"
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
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inh" &
            "erit; font-variant: inherit; font-weight: bold; font-size: 16pt; font-size-adjus" &
            "t: inherit; font-stretch: inherit", "Heading1", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant" &
            ": inherit; font-weight: bold; font-size: 14pt; font-size-adjust: inherit; font-s" &
            "tretch: inherit", "Heading2", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inheri" &
            "t; font-weight: bold; font-size: 13pt; font-size-adjust: inherit; font-stretch: " &
            "inherit", "Heading3", "Normal"))
    Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
    CType(Me.txtPercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtNonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPercBillable, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtNonBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtActualHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPercNonBillable2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroup1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroup2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGroup3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtPercBillable2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGrandTotalPercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGrandTotalNonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGrandTotalBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGrandTotalPercBillable, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGrandTotalHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field12, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field14, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.Field24, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtHoursComparative, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF1PercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF1NonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF1BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF1PercBillable, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF1TotalHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF2PercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF2NonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF2BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF2PercBillable, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF2TotalHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF2BillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF2PercBillable2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF2NonBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF2PercNonBillable2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF1TotalHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF1BillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF1PercBillable2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF1NonBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGF1PercNonBillable2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGrandTotalHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGrandTotalBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGrandTotalPercBillable2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGrandTotalNonBillableHours2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.txtGrandTotalPercNonBillable2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

  End Sub

	''' <summary>
	''' Runs after the constructor, so these assignments override the designed heading text of
	''' txtHours and txtHoursComparative.
	''' </summary>
	Private Sub rptTimeAnalysis_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ReportStart
    ' The title string carries string key 36097, the same key the constructor's language map uses
    ' for this heading.
    setLayout(Me, localize("|36097|Time Productivity Analysis|"), 1, "", 1, Nothing, "")
    txtHours.Text = dateRange
    txtHoursComparative.Text = dateRangeComparative
  End Sub

	''' <summary>
	''' Fires for every detail row before any group or report footer is formatted. That is why the
	''' footer and grand-total wrap settings are applied here and take effect in time.
	''' </summary>
	Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
		' This block runs again for every row with the same assignments, so after the first row
		' the repeats change nothing.
		If notToWrap Then
			txtDetail.WrapMode = Section.WrapMode.NoWrap
			txtPercBillable.WrapMode = Section.WrapMode.NoWrap
			txtGF1PercBillable.WrapMode = Section.WrapMode.NoWrap
			txtGF2PercBillable.WrapMode = Section.WrapMode.NoWrap
			txtGrandTotalPercBillable.WrapMode = Section.WrapMode.NoWrap
			txtPercNonBillable.WrapMode = Section.WrapMode.NoWrap
			txtGF1PercNonBillable.WrapMode = Section.WrapMode.NoWrap
			txtGF2PercNonBillable.WrapMode = Section.WrapMode.NoWrap
			txtGrandTotalPercNonBillable.WrapMode = Section.WrapMode.NoWrap
			txtPercNonBillable2.WrapMode = Section.WrapMode.NoWrap
			txtActualHours.WrapMode = Section.WrapMode.NoWrap
			txtGF2TotalHours.WrapMode = Section.WrapMode.NoWrap
			txtGF1TotalHours.WrapMode = Section.WrapMode.NoWrap
			txtGrandTotalHours.WrapMode = Section.WrapMode.NoWrap
			txtBillableHours.WrapMode = Section.WrapMode.NoWrap
			txtGF1BillableHours.WrapMode = Section.WrapMode.NoWrap
			txtGF2BillableHours.WrapMode = Section.WrapMode.NoWrap
			txtGrandTotalBillableHours.WrapMode = Section.WrapMode.NoWrap
			txtNonBillableHours.WrapMode = Section.WrapMode.NoWrap
			txtGF1NonBillableHours.WrapMode = Section.WrapMode.NoWrap
			txtGF2NonBillableHours.WrapMode = Section.WrapMode.NoWrap
			txtGrandTotalNonBillableHours.WrapMode = Section.WrapMode.NoWrap
			txtActualHours2.WrapMode = Section.WrapMode.NoWrap
			txtBillableHours2.WrapMode = Section.WrapMode.NoWrap
			txtNonBillableHours2.WrapMode = Section.WrapMode.NoWrap

			' Two decimals with negatives in parentheses, so -3.5 prints as "(3.50)". Only the six
			' detail hour boxes get this format; footer totals keep their resource formats.
			txtActualHours.OutputFormat = "#,##0.00;(#,##0.00)"
			txtBillableHours.OutputFormat = "#,##0.00;(#,##0.00)"
			txtNonBillableHours.OutputFormat = "#,##0.00;(#,##0.00)"
			txtActualHours2.OutputFormat = "#,##0.00;(#,##0.00)"
			txtBillableHours2.OutputFormat = "#,##0.00;(#,##0.00)"
			txtNonBillableHours2.OutputFormat = "#,##0.00;(#,##0.00)"
		End If

		' Guards the division when a row has no hours in the first range. Both percentages are
		' then set to 0 rather than being computed.
		If txtActualHours.Value = 0 Then
			txtPercBillable.Value = 0
			txtPercNonBillable.Value = 0
		Else
			' The ratio goes into Value so the box's OutputFormat renders it. For example, 6
			' billable of 8 actual hours stores 0.75.
			txtPercBillable.Value = txtBillableHours.Value / txtActualHours.Value
			' The non-billable ratio uses the same denominator, so 2 non-billable of 8 actual
			' hours stores 0.25.
			txtPercNonBillable.Value = txtNonBillableHours.Value / txtActualHours.Value
		End If

		' Same guard for the comparative range, tested independently, so one range can be zero
		' while the other divides normally.
		If txtActualHours2.Value = 0 Then
			txtPercBillable2.Value = 0
			txtPercNonBillable2.Value = 0
		Else
			' The comparative ratios use the second-range fields only, so 3 billable of 4 actual
			' hours stores 0.75 whatever the first range holds.
			txtPercBillable2.Value = txtBillableHours2.Value / txtActualHours2.Value
			txtPercNonBillable2.Value = txtNonBillableHours2.Value / txtActualHours2.Value
		End If

	End Sub


	''' <summary>
	''' Handles each outer group's footer after all of that group's inner footers have formatted.
	''' </summary>
	Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
		If notToWrap Then
			' GroupHeader1 formats before this footer, so this setting reaches txtHeader1 only in
			' headers formatted afterwards, including repeats on later pages.
			txtHeader1.WrapMode = Section.WrapMode.NoWrap
		End If
		' The subtotal is read back from its displayed text. Both the zero test and the division
		' rely on VB converting that formatted string to a number.
		If txtGF1TotalHours.Text = 0 Then
			' These are written as literal text rather than as a Value passed through
			' OutputFormat, so the zero case always shows "0%".
			txtGF1PercBillable.Text = "0%"
			txtGF1PercNonBillable.Text = "0%"
		Else
			' FormatPercent with 0 digits rounds to a whole percent, so 6 of 8 hours prints "75%".
			' Billable and non-billable are rounded separately.
			txtGF1PercBillable.Text = FormatPercent(txtGF1BillableHours.Text / txtGF1TotalHours.Text, 0)
			' The non-billable share is rounded the same way, so 1 non-billable of 3 total hours
			' prints "33%".
			txtGF1PercNonBillable.Text = FormatPercent(txtGF1NonBillableHours.Text / txtGF1TotalHours.Text, 0)
		End If

		' Checked separately from the first range, so a group with hours in only one range still
		' shows both sets of percentages.
		If txtGF1TotalHours2.Text = 0 Then
			txtGF1PercBillable2.Text = "0%"
			txtGF1PercNonBillable2.Text = "0%"
		Else
			' The same arithmetic runs on the comparative subtotals, so 2 billable of 5 hours
			' prints "40%" independently of the first range.
			txtGF1PercBillable2.Text = FormatPercent(txtGF1BillableHours2.Text / txtGF1TotalHours2.Text, 0)
			txtGF1PercNonBillable2.Text = FormatPercent(txtGF1NonBillableHours2.Text / txtGF1TotalHours2.Text, 0)
		End If
	End Sub

	''' <summary>
	''' Runs once per inner group, before the enclosing GroupFooter1, because of the section order
	''' set in InitializeComponent.
	''' </summary>
	Private Sub GroupFooter2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter2.Format
		If notToWrap Then
			txtHeader2.WrapMode = Section.WrapMode.NoWrap
		End If
		' This footer tests the formatted text for zero but divides using the summary Value
		' converted with CDbl.
		If txtGF2TotalHours.Text = 0 Then
			txtGF2PercBillable.Text = "0%"
			txtGF2PercNonBillable.Text = "0%"
		Else
			' The subtotals have been summed for the group by the time this footer formats, so the
			' ratio covers the whole inner group.
			txtGF2PercBillable.Text = FormatPercent(CDbl(txtGF2BillableHours.Value) / CDbl(txtGF2TotalHours.Value), 0)
			txtGF2PercNonBillable.Text = FormatPercent(CDbl(txtGF2NonBillableHours.Value) / CDbl(txtGF2TotalHours.Value), 0)
		End If
		' The comparative range gets its own zero test, so a group with no second-range hours
		' shows "0%" there while the first range still divides.
		If txtGF2TotalHours2.Text = 0 Then
			txtGF2PercBillable2.Text = "0%"
			txtGF2PercNonBillable2.Text = "0%"
		Else
			' CDbl turns each summary Value into a Double before dividing, so 7.5 billable of 10
			' hours gives 0.75 and prints "75%".
			txtGF2PercBillable2.Text = FormatPercent(CDbl(txtGF2BillableHours2.Value) / CDbl(txtGF2TotalHours2.Value), 0)
			txtGF2PercNonBillable2.Text = FormatPercent(CDbl(txtGF2NonBillableHours2.Value) / CDbl(txtGF2TotalHours2.Value), 0)
		End If
	End Sub

	''' <summary>
	''' The grand totals are running sums over all rows. Zero total hours in a range prints "0%" for
	''' both of that range's percentages instead of dividing.
	''' </summary>
	Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
		' CDbl of a Nothing Value converts to 0, so a report with no rows takes this branch and
		' prints "0%" instead of dividing.
		If CDbl(txtGrandTotalHours.Value) = 0 Then
			txtGrandTotalPercBillable.Text = "0%"
			txtGrandTotalPercNonBillable.Text = "0%"
		Else
			' For example, 120 billable of 160 total hours prints "75%".
			txtGrandTotalPercBillable.Text = FormatPercent(CDbl(txtGrandTotalBillableHours.Value) / CDbl(txtGrandTotalHours.Value), 0)
			' The non-billable share uses the same total, so 40 non-billable of 160 hours prints
			' "25%".
			txtGrandTotalPercNonBillable.Text = FormatPercent(CDbl(txtGrandTotalNonBillableHours.Value) / CDbl(txtGrandTotalHours.Value), 0)
		End If
		' The comparative grand total is tested independently, so the first range can show real
		' percentages while the second shows "0%".
		If CDbl(txtGrandTotalHours2.Value) = 0 Then
			txtGrandTotalPercBillable2.Text = "0%"
			txtGrandTotalPercNonBillable2.Text = "0%"
		Else
			' These two boxes are single-line with no wrapping, so a long percentage string stays
			' on one line in their 0.375 inch width.
			txtGrandTotalPercBillable2.Text = FormatPercent(CDbl(txtGrandTotalBillableHours2.Value) / CDbl(txtGrandTotalHours2.Value), 0)
			txtGrandTotalPercNonBillable2.Text = FormatPercent(CDbl(txtGrandTotalNonBillableHours2.Value) / CDbl(txtGrandTotalHours2.Value), 0)
		End If
	End Sub
End Class
End Namespace
