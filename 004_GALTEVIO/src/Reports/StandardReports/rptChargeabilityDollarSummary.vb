' Lays out a dollar chargeability report, one row per person, with plan, billed, unbilled and
' write-off columns plus variances and ratios. Dollar sums come from text boxes bound in
' InitializeComponent and from their SubTotal and GrandTotal summaries. Detail_Format and the
' three footer BeforePrint handlers then fill the ratio, variance and total boxes that have no
' binding. Hours-based plan percentages use running sums kept in private fields. Each detail row
' adds to the department, office and total pairs, and each footer reads and clears its own pair.
' ReportStart zeroes the sums and turns the office and department groups on or off.
Namespace Reports.StandardReports
''' <summary>
''' This is a landscape dollar-chargeability report with one row per person. It has optional office
''' and department subtotals and a grand total in the report footer.
''' </summary>
Public Class rptChargeabilityDollarSummary
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    ''' <summary>
    ''' Every ratio in the detail and footer handlers goes through SafeDiv on this field, with 0 as
    ''' its last argument.
    ''' </summary>
    Private k As GALTEVIO.Framework.Utilities = m

    ''' <summary>
    ''' These are read only in ReportStart. Changing them after the report has started has no effect
    ''' on grouping.
    ''' </summary>
    Public UseOffice As Boolean = False
    ''' <summary>
    ''' With both flags left False, ReportStart hides both group levels, so the report prints only
    ''' person rows and the report footer.
    ''' </summary>
    Public UseDepartment As Boolean = False
    ''' <summary>
    ''' WithEvents is what lets the Handles clauses below attach to Detail.Format and to the
    ''' BeforePrint events of the footers. Removing it from any of those sections breaks compilation
    ''' of its handler.
    ''' </summary>
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    Private WithEvents ghOffice As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents ghDepartment As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents gfDepartment As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents gfOffice As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
    Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox71 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox78 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox79 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox80 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox81 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox88 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox87 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox86 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Plan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Billed As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private BilledPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private BilledVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Unbilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private UnbilledPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private UnbilledVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private WriteOff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private WriteOffPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' TextBox89 is the per-row "Total" column, bound to the expression DollarsBilled +
    ''' DollarsUnbilled. DTotal, OTotal and TTotal repeat that sum in code at each footer level.
    ''' </summary>
    Private TextBox89 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    ''' <summary>
    ''' The D-prefixed boxes belong to the department footer, the O-prefixed ones that follow to the
    ''' office footer, and the T-prefixed ones to the report footer. Only their Plan, Billed,
    ''' Unbilled and WriteOff boxes carry summaries.
    ''' </summary>
    Private TextBox76 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private DPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private DBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private DBilledPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private DBilledVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private DUnbilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private DUnbilledPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private DUnbilledVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private DWriteOff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private DWriteOffPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private DTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox77 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OBilledPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OBilledVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OUnbilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OUnbilledPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OUnbilledVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OWriteOff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OWriteOffPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private OTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
    Private TPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TBilledPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TBilledVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TUnbilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TUnbilledPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TUnbilledVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TWriteOff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TWriteOffPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TTotal As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' These five boxes form the hours-based "Plan %" column: one for the row, one for each footer
    ''' level, and one for the heading. None of them has a DataField, so only code sets their
    ''' values.
    ''' </summary>
    Private WithEvents txtPlanPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TPlanPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtPlanPerc_Header As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents OPlanPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents DPlanPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ' Running hours sums for the plan percentage in each footer level.
    Private deptHoursBillable As Decimal = 0
    ''' <summary>
    ''' The department pair is cleared by both group footers, the office pair only by the office
    ''' footer, and the total pair only by ReportStart.
    ''' </summary>
    Private deptHoursAvailable As Decimal = 0
    Private officeHoursBillable As Decimal = 0
    Private officeHoursAvailable As Decimal = 0
    Private totalHoursBillable As Decimal = 0
    Private totalHoursAvailable As Decimal = 0

    ''' <summary>
    ''' Turns a possibly missing hours value into a Decimal so the running sums can add it. Nothing
    ''' and DBNull count as 0. Any other value goes through CDec, which raises an exception if it
    ''' cannot be converted.
    ''' </summary>
    Private Shared Function HoursValue(ByVal v As Object) As Decimal
        If v Is Nothing OrElse IsDBNull(v) Then Return 0
        Return CDec(v)
    End Function

    ''' <summary>
    ''' InitializeComponent runs first, so every control named in the language table already exists
    ''' when loadLanguage is called.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' The keys match the control names in this class, and S_35848 matches the string key
        ' passed to localize in ReportStart. A renamed control needs its key renamed as well.
        loadLanguage("{'UnbilledVariance':{},'TextBox88':{'FR':'Total','stringKey':33946,'text':'Total','ES':'Total','DE':'gesamt'},'Field2':{'FR':'Plan','stringKey':33947,'text':'Plan','ES':'Plan','DE':'Plan'},'DUnbilled':{},'TextBox86':{'FR':'Facturé uniquement','stringKey':33948,'text':'Billed Only','ES':'Facturado solamente','DE':'Nur abgerechnet'},'TextBox87':{'FR':'Facturé et non facturé','stringKey':33949,'text':'Billed & Unbilled','ES':'Facturado y No facturado','DE':'Billed & Unbilled'},'TextBox80':{'FR':'Variance','stringKey':33950,'text':'Variance','ES':'Varianza','DE':'Varianz'},'TextBox81':{'FR':'% du plan','stringKey':33951,'text':'% of Plan','ES':'% del Plan','DE':'% des Plans'},'WriteOff':{},'DUnbilledPerc':{},'TextBox1':{},'TextBox2':{},'TextBox3':{'FR':'Facturé','stringKey':33952,'text':'Billed','ES':'Facturado','DE':'Abgerechnet'},'Unbilled':{},'TWriteOffPerc':{},'txtName':{},'DWriteOff':{},'TBilled':{},'OUnbilledVariance':{},'DBilledPerc':{},'BilledVariance':{},'OWriteOffPerc':{},'TBilledVariance':{},'DWriteOffPerc':{},'DUnbilledVariance':{},'Field7':{'FR':'Personne','stringKey':33953,'text':'Person','ES':'Persona','DE':'Person'},'OWriteOff':{},'Plan':{},'OTotal':{},'DPlan':{},'TextBox13':{'text':'% of Plan','stringKey':33951},'TextBox79':{'FR':'% de Total','stringKey':33956,'text':'% of Total','ES':'% del total','DE':'% der Gesamtsumme'},'DBilled':{},'WriteOffPerc':{},'TUnbilledPerc':{},'TextBox4':{'FR':'Non facturé','stringKey':33954,'text':'Unbilled','ES':'Sin facturar','DE':'Unbilled'},'TextBox78':{'FR':'Radiez-vous','stringKey':33955,'text':'Write Off','ES':'Write Off','DE':'Write Off'},'OBilledPerc':{},'TWriteOff':{},'TextBox89':{},'OBilledVariance':{},'TextBox76':{},'TextBox77':{},'S_35848':{'text':'Chargeability Summary - Dollars','DE':'Chargeability Summary - Dollars','stringKey':35848,'ES':'Resumen de carga - Dólares','FR':'Résumé de la charge - Dollars'},'TextBox71':{'text':'Variance','stringKey':33950},'TPlan':{},'DTotal':{},'BilledPerc':{},'OUnbilled':{},'TUnbilled':{},'TBilledPerc':{},'OUnbilledPerc':{},'Billed':{},'DBilledVariance':{},'OBilled':{},'UnbilledPerc':{},'OPlan':{},'TUnbilledVariance':{},'TTotal':{}}")
    End Sub

    'NOTE: The following procedure is required by the ActiveReports Designer
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptChargeabilityDollarSummary))
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.Plan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Billed = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.BilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.BilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Unbilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.UnbilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.UnbilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.WriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.WriteOffPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox89 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.TPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TBilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TBilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TUnbilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TUnbilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TUnbilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TWriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TWriteOffPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TPlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox71 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox78 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox79 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox80 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox81 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox88 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox87 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox86 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanPerc_Header = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.ghOffice = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfOffice = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.TextBox77 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OBilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OBilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OUnbilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OUnbilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OUnbilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OWriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OWriteOffPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.OTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.OPlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ghDepartment = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.gfDepartment = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.TextBox76 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DBilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DBilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DUnbilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DUnbilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DUnbilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DWriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DWriteOffPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.DPlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.Plan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Billed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Unbilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnbilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UnbilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.WriteOffPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox89, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TBilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TBilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TUnbilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TUnbilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TUnbilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TWriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TWriteOffPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TPlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox71, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox78, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox79, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox80, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox81, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox88, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox87, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox86, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanPerc_Header, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox77, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OBilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OBilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OUnbilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OUnbilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OUnbilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OWriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OWriteOffPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox76, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DBilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DBilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DUnbilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DUnbilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DUnbilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DWriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DWriteOffPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.DPlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Plan, Me.txtName, Me.Billed, Me.BilledPerc, Me.BilledVariance, Me.Unbilled, Me.UnbilledPerc, Me.UnbilledVariance, Me.WriteOff, Me.WriteOffPerc, Me.TextBox89, Me.txtPlanPerc})
        Me.Detail.Height = 0.1763889!
        Me.Detail.Name = "Detail"
        '
        'Plan
        '
        Me.Plan.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Plan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Plan.DataField = "DollarsPlanBillable"
        Me.Plan.Height = 0.15625!
        Me.Plan.Left = 2.0625!
        Me.Plan.Name = "Plan"
        Me.Plan.OutputFormat = resources.GetString("Plan.OutputFormat")
        Me.Plan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.Plan.Text = Nothing
        Me.Plan.Top = 0.0!
        Me.Plan.Width = 0.8!
        '
        'txtName
        '
        Me.txtName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtName.DataField = "UserName"
        Me.txtName.Height = 0.15625!
        Me.txtName.Left = 0.0!
        Me.txtName.Name = "txtName"
        Me.txtName.Style = "font-size: 7pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
        Me.txtName.Tag = "detail"
        Me.txtName.Text = Nothing
        Me.txtName.Top = 0.0!
        Me.txtName.Width = 2.0625!
        '
        'Billed
        '
        Me.Billed.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Billed.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Billed.DataField = "DollarsBilled"
        Me.Billed.Height = 0.15625!
        Me.Billed.Left = 2.862!
        Me.Billed.Name = "Billed"
        Me.Billed.OutputFormat = resources.GetString("Billed.OutputFormat")
        Me.Billed.Style = "text-align: right"
        Me.Billed.Tag = "detail"
        Me.Billed.Text = Nothing
        Me.Billed.Top = 0.02!
        Me.Billed.Width = 0.8!
        '
        'BilledPerc
        '
        Me.BilledPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.BilledPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.BilledPerc.Height = 0.15625!
        Me.BilledPerc.Left = 3.694!
        Me.BilledPerc.Name = "BilledPerc"
        Me.BilledPerc.OutputFormat = resources.GetString("BilledPerc.OutputFormat")
        Me.BilledPerc.Style = "text-align: right"
        Me.BilledPerc.Text = Nothing
        Me.BilledPerc.Top = 0.01950001!
        Me.BilledPerc.Width = 0.5!
        '
        'BilledVariance
        '
        Me.BilledVariance.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.BilledVariance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.BilledVariance.DataField = "=DollarsPlanBillable - DollarsBilled"
        Me.BilledVariance.Height = 0.15625!
        Me.BilledVariance.Left = 4.226!
        Me.BilledVariance.Name = "BilledVariance"
        Me.BilledVariance.OutputFormat = resources.GetString("BilledVariance.OutputFormat")
        Me.BilledVariance.Style = "text-align: right"
        Me.BilledVariance.Tag = "detail"
        Me.BilledVariance.Text = Nothing
        Me.BilledVariance.Top = 0.01950001!
        Me.BilledVariance.Width = 0.7910007!
        '
        'Unbilled
        '
        Me.Unbilled.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.Unbilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Unbilled.DataField = "DollarsUnbilled"
        Me.Unbilled.Height = 0.15625!
        Me.Unbilled.Left = 5.058001!
        Me.Unbilled.Name = "Unbilled"
        Me.Unbilled.OutputFormat = resources.GetString("Unbilled.OutputFormat")
        Me.Unbilled.Style = "text-align: right"
        Me.Unbilled.Tag = "detail"
        Me.Unbilled.Text = Nothing
        Me.Unbilled.Top = 0.01950001!
        Me.Unbilled.Width = 0.765625!
        '
        'UnbilledPerc
        '
        Me.UnbilledPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.UnbilledPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.UnbilledPerc.Height = 0.15625!
        Me.UnbilledPerc.Left = 6.628001!
        Me.UnbilledPerc.Name = "UnbilledPerc"
        Me.UnbilledPerc.OutputFormat = resources.GetString("UnbilledPerc.OutputFormat")
        Me.UnbilledPerc.Style = "text-align: right"
        Me.UnbilledPerc.Tag = "detail"
        Me.UnbilledPerc.Text = Nothing
        Me.UnbilledPerc.Top = 0.01950001!
        Me.UnbilledPerc.Width = 0.5!
        '
        'UnbilledVariance
        '
        Me.UnbilledVariance.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.UnbilledVariance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.UnbilledVariance.DataField = "=DollarsPlanBillable - DollarsBilled - DollarsUnbilled"
        Me.UnbilledVariance.Height = 0.15625!
        Me.UnbilledVariance.Left = 7.160001!
        Me.UnbilledVariance.Name = "UnbilledVariance"
        Me.UnbilledVariance.OutputFormat = resources.GetString("UnbilledVariance.OutputFormat")
        Me.UnbilledVariance.Style = "text-align: right"
        Me.UnbilledVariance.Tag = "detail"
        Me.UnbilledVariance.Text = Nothing
        Me.UnbilledVariance.Top = 0.01950001!
        Me.UnbilledVariance.Width = 0.8!
        '
        'WriteOff
        '
        Me.WriteOff.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.WriteOff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.WriteOff.DataField = "DollarsWriteOff"
        Me.WriteOff.Height = 0.15625!
        Me.WriteOff.Left = 8.020001!
        Me.WriteOff.Name = "WriteOff"
        Me.WriteOff.OutputFormat = resources.GetString("WriteOff.OutputFormat")
        Me.WriteOff.Style = "text-align: right"
        Me.WriteOff.Tag = "detail"
        Me.WriteOff.Text = Nothing
        Me.WriteOff.Top = 0.01950001!
        Me.WriteOff.Width = 0.8!
        '
        'WriteOffPerc
        '
        Me.WriteOffPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.WriteOffPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.WriteOffPerc.Height = 0.15625!
        Me.WriteOffPerc.Left = 8.852!
        Me.WriteOffPerc.Name = "WriteOffPerc"
        Me.WriteOffPerc.OutputFormat = resources.GetString("WriteOffPerc.OutputFormat")
        Me.WriteOffPerc.Style = "text-align: right"
        Me.WriteOffPerc.Tag = "detail"
        Me.WriteOffPerc.Text = Nothing
        Me.WriteOffPerc.Top = 0.01900001!
        Me.WriteOffPerc.Width = 0.609375!
        '
        'TextBox89
        '
        Me.TextBox89.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox89.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox89.DataField = "=DollarsBilled + DollarsUnbilled"
        Me.TextBox89.Height = 0.15625!
        Me.TextBox89.Left = 5.828001!
        Me.TextBox89.Name = "TextBox89"
        Me.TextBox89.OutputFormat = resources.GetString("TextBox89.OutputFormat")
        Me.TextBox89.Style = "text-align: right"
        Me.TextBox89.Tag = "detail"
        Me.TextBox89.Text = Nothing
        Me.TextBox89.Top = 0.01950001!
        Me.TextBox89.Width = 0.8!
        '
        'txtPlanPerc
        '
        Me.txtPlanPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtPlanPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanPerc.DataField = ""
        Me.txtPlanPerc.DistinctField = ""
        Me.txtPlanPerc.Height = 0.15625!
        Me.txtPlanPerc.Left = 9.461!
        Me.txtPlanPerc.Name = "txtPlanPerc"
        Me.txtPlanPerc.OutputFormat = resources.GetString("txtPlanPerc.OutputFormat")
        Me.txtPlanPerc.Style = "text-align: right"
        Me.txtPlanPerc.SummaryGroup = ""
        Me.txtPlanPerc.Tag = "detail"
        Me.txtPlanPerc.Text = Nothing
        Me.txtPlanPerc.Top = 0.01!
        Me.txtPlanPerc.Width = 0.5!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TPlan, Me.TBilled, Me.TBilledPerc, Me.TBilledVariance, Me.TUnbilled, Me.TUnbilledPerc, Me.TUnbilledVariance, Me.TWriteOff, Me.TWriteOffPerc, Me.TTotal, Me.TPlanPerc})
        Me.ReportFooter.Height = 0.3541667!
        Me.ReportFooter.Name = "ReportFooter"
        '
        'TPlan
        '
        Me.TPlan.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TPlan.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TPlan.DataField = "DollarsPlanBillable"
        Me.TPlan.Height = 0.15625!
        Me.TPlan.Left = 2.05!
        Me.TPlan.Name = "TPlan"
        Me.TPlan.OutputFormat = resources.GetString("TPlan.OutputFormat")
        Me.TPlan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TPlan.Text = Nothing
        Me.TPlan.Top = 0.03!
        Me.TPlan.Width = 0.8!
        '
        'TBilled
        '
        Me.TBilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TBilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TBilled.DataField = "DollarsBilled"
        Me.TBilled.Height = 0.15625!
        Me.TBilled.Left = 2.862!
        Me.TBilled.Name = "TBilled"
        Me.TBilled.OutputFormat = resources.GetString("TBilled.OutputFormat")
        Me.TBilled.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TBilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TBilled.Text = Nothing
        Me.TBilled.Top = 0.03041667!
        Me.TBilled.Width = 0.8!
        '
        'TBilledPerc
        '
        Me.TBilledPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TBilledPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TBilledPerc.Height = 0.15625!
        Me.TBilledPerc.Left = 3.694!
        Me.TBilledPerc.Name = "TBilledPerc"
        Me.TBilledPerc.OutputFormat = resources.GetString("TBilledPerc.OutputFormat")
        Me.TBilledPerc.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TBilledPerc.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TBilledPerc.Text = Nothing
        Me.TBilledPerc.Top = 0.02950001!
        Me.TBilledPerc.Width = 0.5!
        '
        'TBilledVariance
        '
        Me.TBilledVariance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TBilledVariance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TBilledVariance.Height = 0.15625!
        Me.TBilledVariance.Left = 4.226!
        Me.TBilledVariance.Name = "TBilledVariance"
        Me.TBilledVariance.OutputFormat = resources.GetString("TBilledVariance.OutputFormat")
        Me.TBilledVariance.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TBilledVariance.Text = Nothing
        Me.TBilledVariance.Top = 0.02991668!
        Me.TBilledVariance.Width = 0.7910007!
        '
        'TUnbilled
        '
        Me.TUnbilled.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TUnbilled.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TUnbilled.DataField = "DollarsUnbilled"
        Me.TUnbilled.Height = 0.15625!
        Me.TUnbilled.Left = 5.058001!
        Me.TUnbilled.Name = "TUnbilled"
        Me.TUnbilled.OutputFormat = resources.GetString("TUnbilled.OutputFormat")
        Me.TUnbilled.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TUnbilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TUnbilled.Text = Nothing
        Me.TUnbilled.Top = 0.02950001!
        Me.TUnbilled.Width = 0.765625!
        '
        'TUnbilledPerc
        '
        Me.TUnbilledPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TUnbilledPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TUnbilledPerc.Height = 0.15625!
        Me.TUnbilledPerc.Left = 6.628001!
        Me.TUnbilledPerc.Name = "TUnbilledPerc"
        Me.TUnbilledPerc.OutputFormat = resources.GetString("TUnbilledPerc.OutputFormat")
        Me.TUnbilledPerc.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TUnbilledPerc.Text = Nothing
        Me.TUnbilledPerc.Top = 0.02991668!
        Me.TUnbilledPerc.Width = 0.5!
        '
        'TUnbilledVariance
        '
        Me.TUnbilledVariance.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TUnbilledVariance.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TUnbilledVariance.Height = 0.15625!
        Me.TUnbilledVariance.Left = 7.160001!
        Me.TUnbilledVariance.Name = "TUnbilledVariance"
        Me.TUnbilledVariance.OutputFormat = resources.GetString("TUnbilledVariance.OutputFormat")
        Me.TUnbilledVariance.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TUnbilledVariance.Text = Nothing
        Me.TUnbilledVariance.Top = 0.02950001!
        Me.TUnbilledVariance.Width = 0.8!
        '
        'TWriteOff
        '
        Me.TWriteOff.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TWriteOff.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TWriteOff.DataField = "DollarsWriteOff"
        Me.TWriteOff.Height = 0.15625!
        Me.TWriteOff.Left = 8.020001!
        Me.TWriteOff.Name = "TWriteOff"
        Me.TWriteOff.OutputFormat = resources.GetString("TWriteOff.OutputFormat")
        Me.TWriteOff.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TWriteOff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TWriteOff.Text = Nothing
        Me.TWriteOff.Top = 0.02950001!
        Me.TWriteOff.Width = 0.8!
        '
        'TWriteOffPerc
        '
        Me.TWriteOffPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TWriteOffPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TWriteOffPerc.Height = 0.15625!
        Me.TWriteOffPerc.Left = 8.852!
        Me.TWriteOffPerc.Name = "TWriteOffPerc"
        Me.TWriteOffPerc.OutputFormat = resources.GetString("TWriteOffPerc.OutputFormat")
        Me.TWriteOffPerc.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TWriteOffPerc.Text = Nothing
        Me.TWriteOffPerc.Top = 0.02941668!
        Me.TWriteOffPerc.Width = 0.609375!
        '
        'TTotal
        '
        Me.TTotal.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TTotal.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TTotal.Height = 0.15625!
        Me.TTotal.Left = 5.828001!
        Me.TTotal.Name = "TTotal"
        Me.TTotal.OutputFormat = resources.GetString("TTotal.OutputFormat")
        Me.TTotal.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TTotal.Text = Nothing
        Me.TTotal.Top = 0.02991668!
        Me.TTotal.Width = 0.8!
        '
        'TPlanPerc
        '
        Me.TPlanPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TPlanPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TPlanPerc.DataField = ""
        Me.TPlanPerc.DistinctField = ""
        Me.TPlanPerc.Height = 0.15625!
        Me.TPlanPerc.Left = 9.461!
        Me.TPlanPerc.Name = "TPlanPerc"
        Me.TPlanPerc.OutputFormat = resources.GetString("TPlanPerc.OutputFormat")
        Me.TPlanPerc.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TPlanPerc.SummaryGroup = ""
        Me.TPlanPerc.Text = Nothing
        Me.TPlanPerc.Top = 0.03!
        Me.TPlanPerc.Width = 0.5!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field2, Me.Field7, Me.TextBox3, Me.TextBox4, Me.TextBox13, Me.TextBox71, Me.TextBox78, Me.TextBox79, Me.TextBox80, Me.TextBox81, Me.TextBox88, Me.TextBox87, Me.TextBox86, Me.txtPlanPerc_Header})
        Me.PageHeader.Height = 0.4270833!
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
        Me.Field2.Height = 0.15625!
        Me.Field2.Left = 2.0625!
        Me.Field2.Name = "Field2"
        Me.Field2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field2.Tag = "heading"
        Me.Field2.Text = "Plan"
        Me.Field2.Top = 0.1875!
        Me.Field2.Width = 0.8!
        '
        'Field7
        '
        Me.Field7.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field7.Height = 0.15625!
        Me.Field7.Left = 0.0!
        Me.Field7.Name = "Field7"
        Me.Field7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.Field7.Tag = "heading"
        Me.Field7.Text = "Person"
        Me.Field7.Top = 0.1875!
        Me.Field7.Width = 2.0625!
        '
        'TextBox3
        '
        Me.TextBox3.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox3.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox3.Height = 0.15625!
        Me.TextBox3.Left = 2.894!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox3.Tag = "heading"
        Me.TextBox3.Text = "Billed"
        Me.TextBox3.Top = 0.1875!
        Me.TextBox3.Width = 0.8!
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
        Me.TextBox4.Left = 5.09!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox4.Tag = "heading"
        Me.TextBox4.Text = "Unbilled"
        Me.TextBox4.Top = 0.187!
        Me.TextBox4.Width = 0.765625!
        '
        'TextBox13
        '
        Me.TextBox13.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.Height = 0.15625!
        Me.TextBox13.Left = 6.660001!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox13.Tag = "heading"
        Me.TextBox13.Text = "% of Plan"
        Me.TextBox13.Top = 0.1865!
        Me.TextBox13.Width = 0.5!
        '
        'TextBox71
        '
        Me.TextBox71.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox71.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox71.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox71.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox71.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox71.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox71.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox71.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox71.Height = 0.15625!
        Me.TextBox71.Left = 4.258!
        Me.TextBox71.Name = "TextBox71"
        Me.TextBox71.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox71.Tag = "heading"
        Me.TextBox71.Text = "Variance"
        Me.TextBox71.Top = 0.187!
        Me.TextBox71.Width = 0.7910007!
        '
        'TextBox78
        '
        Me.TextBox78.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox78.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox78.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox78.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox78.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox78.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox78.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox78.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox78.Height = 0.15625!
        Me.TextBox78.Left = 8.020001!
        Me.TextBox78.Name = "TextBox78"
        Me.TextBox78.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox78.Tag = "heading"
        Me.TextBox78.Text = "Write Off"
        Me.TextBox78.Top = 0.1865!
        Me.TextBox78.Width = 0.8!
        '
        'TextBox79
        '
        Me.TextBox79.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox79.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox79.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox79.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox79.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox79.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox79.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox79.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox79.Height = 0.15625!
        Me.TextBox79.Left = 8.820001!
        Me.TextBox79.Name = "TextBox79"
        Me.TextBox79.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox79.Tag = "heading"
        Me.TextBox79.Text = "% of Total"
        Me.TextBox79.Top = 0.1865!
        Me.TextBox79.Width = 0.609375!
        '
        'TextBox80
        '
        Me.TextBox80.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox80.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox80.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox80.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox80.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox80.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox80.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox80.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox80.Height = 0.15625!
        Me.TextBox80.Left = 7.192001!
        Me.TextBox80.Name = "TextBox80"
        Me.TextBox80.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox80.Tag = "heading"
        Me.TextBox80.Text = "Variance"
        Me.TextBox80.Top = 0.1865!
        Me.TextBox80.Width = 0.8!
        '
        'TextBox81
        '
        Me.TextBox81.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox81.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox81.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox81.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox81.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox81.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox81.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox81.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox81.Height = 0.15625!
        Me.TextBox81.Left = 3.726!
        Me.TextBox81.Name = "TextBox81"
        Me.TextBox81.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox81.Tag = "heading"
        Me.TextBox81.Text = "% of Plan"
        Me.TextBox81.Top = 0.1865!
        Me.TextBox81.Width = 0.5!
        '
        'TextBox88
        '
        Me.TextBox88.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox88.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox88.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox88.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox88.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox88.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox88.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox88.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox88.Height = 0.15625!
        Me.TextBox88.Left = 5.860001!
        Me.TextBox88.Name = "TextBox88"
        Me.TextBox88.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox88.Tag = "heading"
        Me.TextBox88.Text = "Total"
        Me.TextBox88.Top = 0.187!
        Me.TextBox88.Width = 0.8!
        '
        'TextBox87
        '
        Me.TextBox87.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox87.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox87.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox87.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox87.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox87.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox87.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox87.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox87.Height = 0.15625!
        Me.TextBox87.Left = 5.09!
        Me.TextBox87.Name = "TextBox87"
        Me.TextBox87.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox87.Tag = "heading"
        Me.TextBox87.Text = "Billed & Unbilled"
        Me.TextBox87.Top = 0.0!
        Me.TextBox87.Width = 2.87!
        '
        'TextBox86
        '
        Me.TextBox86.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox86.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox86.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox86.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox86.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox86.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox86.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox86.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox86.Height = 0.15625!
        Me.TextBox86.Left = 2.894!
        Me.TextBox86.Name = "TextBox86"
        Me.TextBox86.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.TextBox86.Tag = "heading"
        Me.TextBox86.Text = "Billed Only"
        Me.TextBox86.Top = 0.0!
        Me.TextBox86.Width = 2.123!
        '
        'txtPlanPerc_Header
        '
        Me.txtPlanPerc_Header.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPlanPerc_Header.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanPerc_Header.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPlanPerc_Header.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanPerc_Header.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPlanPerc_Header.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanPerc_Header.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtPlanPerc_Header.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtPlanPerc_Header.DataField = ""
        Me.txtPlanPerc_Header.DistinctField = ""
        Me.txtPlanPerc_Header.Height = 0.15625!
        Me.txtPlanPerc_Header.Left = 9.461!
        Me.txtPlanPerc_Header.Name = "txtPlanPerc_Header"
        Me.txtPlanPerc_Header.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
        Me.txtPlanPerc_Header.SummaryGroup = ""
        Me.txtPlanPerc_Header.Tag = "heading"
        Me.txtPlanPerc_Header.Text = "Plan %"
        Me.txtPlanPerc_Header.Top = 0.187!
        Me.txtPlanPerc_Header.Width = 0.5!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.0!
        Me.PageFooter.Name = "PageFooter"
        '
        'ghOffice
        '
        Me.ghOffice.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox2})
        Me.ghOffice.DataField = "OfficeKey"
        Me.ghOffice.Height = 0.1875!
        Me.ghOffice.Name = "ghOffice"
        Me.ghOffice.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'TextBox2
        '
        Me.TextBox2.DataField = "OfficeName"
        Me.TextBox2.Height = 0.15625!
        Me.TextBox2.Left = 0.0!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.0!
        Me.TextBox2.Width = 2.0625!
        '
        'gfOffice
        '
        Me.gfOffice.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox77, Me.OPlan, Me.OBilled, Me.OBilledPerc, Me.OBilledVariance, Me.OUnbilled, Me.OUnbilledPerc, Me.OUnbilledVariance, Me.OWriteOff, Me.OWriteOffPerc, Me.OTotal, Me.Line2, Me.OPlanPerc})
        Me.gfOffice.Name = "gfOffice"
        '
        'TextBox77
        '
        Me.TextBox77.DataField = "=""Subtotal for: "" + OfficeName"
        Me.TextBox77.Height = 0.15625!
        Me.TextBox77.Left = 0.0!
        Me.TextBox77.Name = "TextBox77"
        Me.TextBox77.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.TextBox77.Text = Nothing
        Me.TextBox77.Top = 0.0625!
        Me.TextBox77.Width = 2.0625!
        '
        'OPlan
        '
        Me.OPlan.DataField = "DollarsPlanBillable"
        Me.OPlan.Height = 0.15625!
        Me.OPlan.Left = 2.0625!
        Me.OPlan.Name = "OPlan"
        Me.OPlan.OutputFormat = resources.GetString("OPlan.OutputFormat")
        Me.OPlan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.OPlan.SummaryGroup = "ghOffice"
        Me.OPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.OPlan.Text = Nothing
        Me.OPlan.Top = 0.0625!
        Me.OPlan.Width = 0.8!
        '
        'OBilled
        '
        Me.OBilled.DataField = "DollarsBilled"
        Me.OBilled.Height = 0.15625!
        Me.OBilled.Left = 2.862!
        Me.OBilled.Name = "OBilled"
        Me.OBilled.OutputFormat = resources.GetString("OBilled.OutputFormat")
        Me.OBilled.Style = "text-align: right"
        Me.OBilled.SummaryGroup = "ghOffice"
        Me.OBilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.OBilled.Text = Nothing
        Me.OBilled.Top = 0.0825!
        Me.OBilled.Width = 0.8!
        '
        'OBilledPerc
        '
        Me.OBilledPerc.Height = 0.15625!
        Me.OBilledPerc.Left = 3.694!
        Me.OBilledPerc.Name = "OBilledPerc"
        Me.OBilledPerc.OutputFormat = resources.GetString("OBilledPerc.OutputFormat")
        Me.OBilledPerc.Style = "text-align: right"
        Me.OBilledPerc.Text = Nothing
        Me.OBilledPerc.Top = 0.08200001!
        Me.OBilledPerc.Width = 0.5!
        '
        'OBilledVariance
        '
        Me.OBilledVariance.Height = 0.15625!
        Me.OBilledVariance.Left = 4.226!
        Me.OBilledVariance.Name = "OBilledVariance"
        Me.OBilledVariance.OutputFormat = resources.GetString("OBilledVariance.OutputFormat")
        Me.OBilledVariance.Style = "text-align: right"
        Me.OBilledVariance.Text = Nothing
        Me.OBilledVariance.Top = 0.08200001!
        Me.OBilledVariance.Width = 0.7910007!
        '
        'OUnbilled
        '
        Me.OUnbilled.DataField = "DollarsUnbilled"
        Me.OUnbilled.Height = 0.15625!
        Me.OUnbilled.Left = 5.058001!
        Me.OUnbilled.Name = "OUnbilled"
        Me.OUnbilled.OutputFormat = resources.GetString("OUnbilled.OutputFormat")
        Me.OUnbilled.Style = "text-align: right"
        Me.OUnbilled.SummaryGroup = "ghOffice"
        Me.OUnbilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.OUnbilled.Text = Nothing
        Me.OUnbilled.Top = 0.08200001!
        Me.OUnbilled.Width = 0.765625!
        '
        'OUnbilledPerc
        '
        Me.OUnbilledPerc.Height = 0.15625!
        Me.OUnbilledPerc.Left = 6.628001!
        Me.OUnbilledPerc.Name = "OUnbilledPerc"
        Me.OUnbilledPerc.OutputFormat = resources.GetString("OUnbilledPerc.OutputFormat")
        Me.OUnbilledPerc.Style = "text-align: right"
        Me.OUnbilledPerc.Text = Nothing
        Me.OUnbilledPerc.Top = 0.08200001!
        Me.OUnbilledPerc.Width = 0.5!
        '
        'OUnbilledVariance
        '
        Me.OUnbilledVariance.Height = 0.15625!
        Me.OUnbilledVariance.Left = 7.160001!
        Me.OUnbilledVariance.Name = "OUnbilledVariance"
        Me.OUnbilledVariance.OutputFormat = resources.GetString("OUnbilledVariance.OutputFormat")
        Me.OUnbilledVariance.Style = "text-align: right"
        Me.OUnbilledVariance.Text = Nothing
        Me.OUnbilledVariance.Top = 0.08150001!
        Me.OUnbilledVariance.Width = 0.8!
        '
        'OWriteOff
        '
        Me.OWriteOff.DataField = "DollarsWriteOff"
        Me.OWriteOff.Height = 0.15625!
        Me.OWriteOff.Left = 8.020001!
        Me.OWriteOff.Name = "OWriteOff"
        Me.OWriteOff.OutputFormat = resources.GetString("OWriteOff.OutputFormat")
        Me.OWriteOff.Style = "text-align: right"
        Me.OWriteOff.SummaryGroup = "ghOffice"
        Me.OWriteOff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.OWriteOff.Text = Nothing
        Me.OWriteOff.Top = 0.08200001!
        Me.OWriteOff.Width = 0.8!
        '
        'OWriteOffPerc
        '
        Me.OWriteOffPerc.Height = 0.15625!
        Me.OWriteOffPerc.Left = 8.852!
        Me.OWriteOffPerc.Name = "OWriteOffPerc"
        Me.OWriteOffPerc.OutputFormat = resources.GetString("OWriteOffPerc.OutputFormat")
        Me.OWriteOffPerc.Style = "text-align: right"
        Me.OWriteOffPerc.Text = Nothing
        Me.OWriteOffPerc.Top = 0.08150002!
        Me.OWriteOffPerc.Width = 0.609375!
        '
        'OTotal
        '
        Me.OTotal.Height = 0.15625!
        Me.OTotal.Left = 5.828001!
        Me.OTotal.Name = "OTotal"
        Me.OTotal.OutputFormat = resources.GetString("OTotal.OutputFormat")
        Me.OTotal.Style = "text-align: right"
        Me.OTotal.Text = Nothing
        Me.OTotal.Top = 0.08200001!
        Me.OTotal.Width = 0.8!
        '
        'Line2
        '
        Me.Line2.Height = 0.0004305616!
        Me.Line2.Left = 1.846!
        Me.Line2.LineWeight = 1.0!
        Me.Line2.Name = "Line2"
        Me.Line2.Top = 0.04206945!
        Me.Line2.Width = 8.054!
        Me.Line2.X1 = 1.846!
        Me.Line2.X2 = 9.9!
        Me.Line2.Y1 = 0.04206945!
        Me.Line2.Y2 = 0.04250001!
        '
        'OPlanPerc
        '
        Me.OPlanPerc.DataField = ""
        Me.OPlanPerc.DistinctField = ""
        Me.OPlanPerc.Height = 0.15625!
        Me.OPlanPerc.Left = 9.461!
        Me.OPlanPerc.Name = "OPlanPerc"
        Me.OPlanPerc.OutputFormat = resources.GetString("OPlanPerc.OutputFormat")
        Me.OPlanPerc.Style = "color: #000000; text-align: right"
        Me.OPlanPerc.SummaryGroup = ""
        Me.OPlanPerc.Text = Nothing
        Me.OPlanPerc.Top = 0.062!
        Me.OPlanPerc.Width = 0.5!
        '
        'ghDepartment
        '
        Me.ghDepartment.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.TextBox1})
        Me.ghDepartment.DataField = "DepartmentKey"
        Me.ghDepartment.Height = 0.1875!
        Me.ghDepartment.Name = "ghDepartment"
        Me.ghDepartment.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'TextBox1
        '
        Me.TextBox1.DataField = "DepartmentName"
        Me.TextBox1.Height = 0.15625!
        Me.TextBox1.Left = 0.0!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 2.0625!
        '
        'gfDepartment
        '
        Me.gfDepartment.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Line1, Me.TextBox76, Me.DPlan, Me.DBilled, Me.DBilledPerc, Me.DBilledVariance, Me.DUnbilled, Me.DUnbilledPerc, Me.DUnbilledVariance, Me.DWriteOff, Me.DWriteOffPerc, Me.DTotal, Me.DPlanPerc})
        Me.gfDepartment.Name = "gfDepartment"
        '
        'Line1
        '
        Me.Line1.Height = 0.0004305616!
        Me.Line1.Left = 1.846!
        Me.Line1.LineWeight = 1.0!
        Me.Line1.Name = "Line1"
        Me.Line1.Top = 0.04206945!
        Me.Line1.Width = 8.054!
        Me.Line1.X1 = 1.846!
        Me.Line1.X2 = 9.9!
        Me.Line1.Y1 = 0.04206945!
        Me.Line1.Y2 = 0.04250001!
        '
        'TextBox76
        '
        Me.TextBox76.DataField = "=""Subtotal for: "" + DepartmentName"
        Me.TextBox76.Height = 0.15625!
        Me.TextBox76.Left = 0.0!
        Me.TextBox76.Name = "TextBox76"
        Me.TextBox76.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.TextBox76.Text = Nothing
        Me.TextBox76.Top = 0.0625!
        Me.TextBox76.Width = 2.0625!
        '
        'DPlan
        '
        Me.DPlan.DataField = "DollarsPlanBillable"
        Me.DPlan.Height = 0.15625!
        Me.DPlan.Left = 2.0625!
        Me.DPlan.Name = "DPlan"
        Me.DPlan.OutputFormat = resources.GetString("DPlan.OutputFormat")
        Me.DPlan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.DPlan.SummaryGroup = "ghDepartment"
        Me.DPlan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.DPlan.Text = Nothing
        Me.DPlan.Top = 0.0625!
        Me.DPlan.Width = 0.8!
        '
        'DBilled
        '
        Me.DBilled.DataField = "DollarsBilled"
        Me.DBilled.Height = 0.15625!
        Me.DBilled.Left = 2.862!
        Me.DBilled.Name = "DBilled"
        Me.DBilled.OutputFormat = resources.GetString("DBilled.OutputFormat")
        Me.DBilled.Style = "text-align: right"
        Me.DBilled.SummaryGroup = "ghDepartment"
        Me.DBilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.DBilled.Text = Nothing
        Me.DBilled.Top = 0.0825!
        Me.DBilled.Width = 0.8!
        '
        'DBilledPerc
        '
        Me.DBilledPerc.Height = 0.15625!
        Me.DBilledPerc.Left = 3.694!
        Me.DBilledPerc.Name = "DBilledPerc"
        Me.DBilledPerc.OutputFormat = resources.GetString("DBilledPerc.OutputFormat")
        Me.DBilledPerc.Style = "text-align: right"
        Me.DBilledPerc.Text = Nothing
        Me.DBilledPerc.Top = 0.08200001!
        Me.DBilledPerc.Width = 0.5!
        '
        'DBilledVariance
        '
        Me.DBilledVariance.Height = 0.15625!
        Me.DBilledVariance.Left = 4.226!
        Me.DBilledVariance.Name = "DBilledVariance"
        Me.DBilledVariance.OutputFormat = resources.GetString("DBilledVariance.OutputFormat")
        Me.DBilledVariance.Style = "text-align: right"
        Me.DBilledVariance.Text = Nothing
        Me.DBilledVariance.Top = 0.08200001!
        Me.DBilledVariance.Width = 0.7910007!
        '
        'DUnbilled
        '
        Me.DUnbilled.DataField = "DollarsUnbilled"
        Me.DUnbilled.Height = 0.15625!
        Me.DUnbilled.Left = 5.058001!
        Me.DUnbilled.Name = "DUnbilled"
        Me.DUnbilled.OutputFormat = resources.GetString("DUnbilled.OutputFormat")
        Me.DUnbilled.Style = "text-align: right"
        Me.DUnbilled.SummaryGroup = "ghDepartment"
        Me.DUnbilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.DUnbilled.Text = Nothing
        Me.DUnbilled.Top = 0.08200001!
        Me.DUnbilled.Width = 0.765625!
        '
        'DUnbilledPerc
        '
        Me.DUnbilledPerc.Height = 0.15625!
        Me.DUnbilledPerc.Left = 6.628001!
        Me.DUnbilledPerc.Name = "DUnbilledPerc"
        Me.DUnbilledPerc.OutputFormat = resources.GetString("DUnbilledPerc.OutputFormat")
        Me.DUnbilledPerc.Style = "text-align: right"
        Me.DUnbilledPerc.Text = Nothing
        Me.DUnbilledPerc.Top = 0.08200001!
        Me.DUnbilledPerc.Width = 0.5!
        '
        'DUnbilledVariance
        '
        Me.DUnbilledVariance.Height = 0.15625!
        Me.DUnbilledVariance.Left = 7.160001!
        Me.DUnbilledVariance.Name = "DUnbilledVariance"
        Me.DUnbilledVariance.OutputFormat = resources.GetString("DUnbilledVariance.OutputFormat")
        Me.DUnbilledVariance.Style = "text-align: right"
        Me.DUnbilledVariance.Text = Nothing
        Me.DUnbilledVariance.Top = 0.08150001!
        Me.DUnbilledVariance.Width = 0.8!
        '
        'DWriteOff
        '
        Me.DWriteOff.DataField = "DollarsWriteOff"
        Me.DWriteOff.Height = 0.15625!
        Me.DWriteOff.Left = 8.020001!
        Me.DWriteOff.Name = "DWriteOff"
        Me.DWriteOff.OutputFormat = resources.GetString("DWriteOff.OutputFormat")
        Me.DWriteOff.Style = "text-align: right"
        Me.DWriteOff.SummaryGroup = "ghDepartment"
        Me.DWriteOff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.DWriteOff.Text = Nothing
        Me.DWriteOff.Top = 0.08200001!
        Me.DWriteOff.Width = 0.8!
        '
        'DWriteOffPerc
        '
        Me.DWriteOffPerc.Height = 0.15625!
        Me.DWriteOffPerc.Left = 8.852!
        Me.DWriteOffPerc.Name = "DWriteOffPerc"
        Me.DWriteOffPerc.OutputFormat = resources.GetString("DWriteOffPerc.OutputFormat")
        Me.DWriteOffPerc.Style = "text-align: right"
        Me.DWriteOffPerc.Text = Nothing
        Me.DWriteOffPerc.Top = 0.08150002!
        Me.DWriteOffPerc.Width = 0.609375!
        '
        'DTotal
        '
        Me.DTotal.Height = 0.15625!
        Me.DTotal.Left = 5.828001!
        Me.DTotal.Name = "DTotal"
        Me.DTotal.OutputFormat = resources.GetString("DTotal.OutputFormat")
        Me.DTotal.Style = "text-align: right"
        Me.DTotal.Text = Nothing
        Me.DTotal.Top = 0.08200001!
        Me.DTotal.Width = 0.8!
        '
        'DPlanPerc
        '
        Me.DPlanPerc.DataField = ""
        Me.DPlanPerc.DistinctField = ""
        Me.DPlanPerc.Height = 0.15625!
        Me.DPlanPerc.Left = 9.461!
        Me.DPlanPerc.Name = "DPlanPerc"
        Me.DPlanPerc.OutputFormat = resources.GetString("DPlanPerc.OutputFormat")
        Me.DPlanPerc.Style = "text-align: right"
        Me.DPlanPerc.SummaryGroup = ""
        Me.DPlanPerc.Text = Nothing
        Me.DPlanPerc.Top = 0.047!
        Me.DPlanPerc.Width = 0.5!
        '
        'rptChargeabilityDollarSummary
        '
        Me.MasterReport = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 9.961375!
        Me.Sections.Add(Me.ReportHeader)
        Me.Sections.Add(Me.PageHeader)
        Me.Sections.Add(Me.ghOffice)
        Me.Sections.Add(Me.ghDepartment)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.gfDepartment)
        Me.Sections.Add(Me.gfOffice)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" &
            "t-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
            " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; fon" &
            "t-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
        CType(Me.Plan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Billed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Unbilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnbilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UnbilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.WriteOffPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox89, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TBilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TBilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TUnbilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TUnbilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TUnbilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TWriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TWriteOffPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TPlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox71, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox78, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox79, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox80, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox81, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox88, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox87, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox86, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanPerc_Header, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox77, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OBilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OBilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OUnbilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OUnbilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OUnbilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OWriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OWriteOffPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox76, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DBilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DBilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DUnbilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DUnbilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DUnbilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DWriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DWriteOffPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.DPlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

    ''' <summary>
    ''' On detail rows, the variances and the billed-plus-unbilled total come from expression
    ''' DataFields. Only the ratios are set here.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' With billed 8,000 and plan 10,000, this gives 0.8.
        BilledPerc.Value = k.SafeDiv(Billed.Value, Plan.Value, 0)
        ' This ratio is cumulative: billed plus unbilled against plan, under the "Billed &
        ' Unbilled" heading. With billed 8,000, unbilled 1,500 and plan 10,000, it gives 0.95.
        UnbilledPerc.Value = k.SafeDiv(Unbilled.Value + Billed.Value, Plan.Value, 0)
        ' The write-off share is measured against billed plus unbilled plus written-off, not
        ' against plan, to match the "% of Total" heading. With billed 8,000, unbilled 1,500 and
        ' write-off 500, it gives 500 / 10,000 = 0.05.
        WriteOffPerc.Value = k.SafeDiv(WriteOff.Value, Billed.Value + Unbilled.Value + WriteOff.Value, 0)
        ' The plan percentage comes from hours, not dollars. It is read straight from Fields
        ' because no text box on the row is bound to either hours column.
        txtPlanPerc.Value = k.SafeDiv(Fields("HoursPlanBillable").Value, Fields("HoursPlanAvailable").Value, 0)
        ' Unlike the txtPlanPerc line above, which passes the raw field values, these go through
        ' HoursValue. A null hours column therefore adds 0 to every sum instead of failing.
        Dim hb As Decimal = HoursValue(Fields("HoursPlanBillable").Value)
        Dim ha As Decimal = HoursValue(Fields("HoursPlanAvailable").Value)
        ' All three levels are added on every row, even when a group is turned off. An inactive
        ' level's sums simply go unread.
        deptHoursBillable += hb
        deptHoursAvailable += ha
        officeHoursBillable += hb
        officeHoursAvailable += ha
        totalHoursBillable += hb
        totalHoursAvailable += ha
    End Sub

    ''' <summary>
    ''' Footer percentages are taken from the subtotals rather than by adding the row percentages.
    ''' Two people at 0.8 and 1.0 of equal plans give 0.9, not 1.8. The variance and total boxes in
    ''' this footer have no DataField, so they get their values only here.
    ''' </summary>
    Private Sub gfDepartment_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles gfDepartment.BeforePrint
        ' DBilled, DPlan, DUnbilled and DWriteOff are SubTotal summaries over ghDepartment. They
        ' already hold the department's sums when this event runs, so the ratios here are weighted
        ' by dollars.
        DBilledPerc.Value = k.SafeDiv(DBilled.Value, DPlan.Value, 0)
        DUnbilledPerc.Value = k.SafeDiv(DUnbilled.Value + DBilled.Value, DPlan.Value, 0)
        DWriteOffPerc.Value = k.SafeDiv(DWriteOff.Value, DBilled.Value + DUnbilled.Value + DWriteOff.Value, 0)
        ' A positive variance means billing fell short of plan. With plan 10,000 and billed 8,000,
        ' the variance is 2,000.
        DBilledVariance.Value = DPlan.Value - DBilled.Value
        ' This variance also takes off unbilled. With plan 10,000, billed 8,000 and unbilled
        ' 1,500, it is 500.
        DUnbilledVariance.Value = DPlan.Value - DBilled.Value - DUnbilled.Value
        ' This matches the per-row TextBox89 formula. With billed 8,000 and unbilled 1,500 the
        ' total is 9,500.
        DTotal.Value = DBilled.Value + DUnbilled.Value
        ' The ratio of summed hours weights each person by available hours. Rows at 30/40 and
        ' 20/20 give row ratios of 0.75 and 1.0, but 50/60 is about 0.833, not their average of
        ' 0.875.
        DPlanPerc.Value = k.SafeDiv(deptHoursBillable, deptHoursAvailable, 0)
        ' The department pair is cleared only after it has been read, so the next department
        ' starts at zero. Swapping these lines with the previous one would always print the ratio
        ' of zero hours.
        deptHoursBillable = 0
        deptHoursAvailable = 0
    End Sub

    ''' <summary>
    ''' These are the same formulas as the department footer, applied to the office subtotals.
    ''' </summary>
    Private Sub gfOffice_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles gfOffice.BeforePrint
        ' OBilled, OPlan, OUnbilled and OWriteOff are SubTotal summaries over ghOffice, so these
        ' ratios cover every person in the office across all its departments.
        OBilledPerc.Value = k.SafeDiv(OBilled.Value, OPlan.Value, 0)
        OUnbilledPerc.Value = k.SafeDiv(OUnbilled.Value + OBilled.Value, OPlan.Value, 0)
        OWriteOffPerc.Value = k.SafeDiv(OWriteOff.Value, OBilled.Value + OUnbilled.Value + OWriteOff.Value, 0)
        OBilledVariance.Value = OPlan.Value - OBilled.Value
        OUnbilledVariance.Value = OPlan.Value - OBilled.Value - OUnbilled.Value
        OTotal.Value = OBilled.Value + OUnbilled.Value
        ' The office pair is cleared only in this handler. It therefore keeps adding up through
        ' every department of the office, while the department pair restarts at each department
        ' footer.
        OPlanPerc.Value = k.SafeDiv(officeHoursBillable, officeHoursAvailable, 0)
        officeHoursBillable = 0
        officeHoursAvailable = 0
        ' The department pair is cleared here as well, so the first department of the next office
        ' starts from zero.
        deptHoursBillable = 0
        deptHoursAvailable = 0
    End Sub

    ''' <summary>
    ''' These are the same formulas again, applied to the grand totals. TBilledVariance,
    ''' TUnbilledVariance, TTotal and the percentage boxes have no DataField or summary, so nothing
    ''' else fills them.
    ''' </summary>
    Private Sub ReportFooter_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.BeforePrint
        ' TBilled, TPlan, TUnbilled and TWriteOff are GrandTotal summaries, so these ratios and
        ' variances cover every row in the report.
        TBilledPerc.Value = k.SafeDiv(TBilled.Value, TPlan.Value, 0)
        TUnbilledPerc.Value = k.SafeDiv(TUnbilled.Value + TBilled.Value, TPlan.Value, 0)
        TWriteOffPerc.Value = k.SafeDiv(TWriteOff.Value, TBilled.Value + TUnbilled.Value + TWriteOff.Value, 0)
        TBilledVariance.Value = TPlan.Value - TBilled.Value
        TUnbilledVariance.Value = TPlan.Value - TBilled.Value - TUnbilled.Value
        TTotal.Value = TBilled.Value + TUnbilled.Value
        ' The total pair is never cleared during the run. The ratio therefore covers every detail
        ' row, whether or not the office and department groups are turned on.
        TPlanPerc.Value = k.SafeDiv(totalHoursBillable, totalHoursAvailable, 0)
    End Sub

    ''' <summary>
    ''' The group switches are read here, so UseOffice and UseDepartment must be set before the
    ''' report runs.
    ''' </summary>
    Private Sub rptChargeabilityDollarSummary_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart

        setLayout(Me, localize("|35848|Chargeability Summary - Dollars|"), 1, "", 1, Nothing, "")

        ' Zeroing the sums here means a second run of the same report instance does not carry
        ' hours over from an earlier run.
        deptHoursBillable = 0
        deptHoursAvailable = 0
        officeHoursBillable = 0
        officeHoursAvailable = 0
        totalHoursBillable = 0
        totalHoursAvailable = 0

        ' A group that is turned off has both its visibility and its DataField cleared, so it
        ' neither prints nor splits rows on its key.
        If UseOffice Then
            ' ActiveReports starts a new group whenever the key changes between consecutive rows.
            ' The data must arrive sorted by OfficeKey for each office to form a single group.
            ghOffice.Visible = True
            ' The key is set again here because a run with the flag off clears it. Otherwise a
            ' later run on the same instance would have no key to group on.
            ghOffice.DataField = "OfficeKey"
            gfOffice.Visible = True
            If UseDepartment Then
                ghDepartment.Visible = True
                ghDepartment.DataField = "DepartmentKey"
                gfDepartment.Visible = True
            Else
                ghDepartment.Visible = False
                ghDepartment.DataField = ""
                gfDepartment.Visible = False
            End If
        Else
            ' With office grouping off, the office footer never prints. The office hour pair still
            ' adds up but nothing reads it.
            ghOffice.Visible = False
            ghOffice.DataField = ""
            gfOffice.Visible = False
        End If

        ' This block runs after the office block and overwrites its department settings, so
        ' department grouping follows UseDepartment alone, whatever UseOffice is.
        If UseDepartment Then
            ' With UseOffice off, departments split on DepartmentKey alone. Rows must then be
            ' sorted by that key for each department to form one group.
            ghDepartment.Visible = True
            ghDepartment.DataField = "DepartmentKey"
            gfDepartment.Visible = True
        Else
            ' Clearing the DataField as well as hiding the sections keeps a hidden department
            ' group from breaking up the rows of an office.
            ghDepartment.Visible = False
            ghDepartment.DataField = ""
            gfDepartment.Visible = False
        End If
    End Sub
End Class
End Namespace
