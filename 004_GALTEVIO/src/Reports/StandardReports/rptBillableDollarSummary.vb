' Lays out and fills a landscape section report of billable dollars, with group 1 outside group 2
' outside group 3 around the detail rows and a report footer at the end. Plan, billed, unbilled
' and write-off dollars come straight from data fields. Detail variances and the detail Total come
' from designer expressions, while every percentage and every footer variance is set by the Format
' and BeforePrint handlers. Each detail row adds its plan hours into two four-slot arrays, one
' slot per level. Each footer reads its own slot for an hours ratio and then zeroes it. A group's
' ratio covers only that group if its footer's BeforePrint runs after the group's last row and
' before the next group's first row.
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Excel.Section
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Interfaces.Export.Xlsx
Imports GrapeCity.ActiveReports.Export.Html.Section
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Public Class rptBillableDollarSummary    
    Inherits ActiveReportBase
    Public UseOffice As Boolean = False
    Public UseDepartment As Boolean = False
    ' Sums of plan hours per level: 0 = report, 1 = group 1, 2 = group 2, 3 = group 3.
    Private hoursPlanBillable(3) As Double
    ''' <summary>
    ''' Uses the same four slots as hoursPlanBillable and holds the denominator for the matching
    ''' level's hours ratio. Both arrays must always be read and zeroed together.
    ''' </summary>
    Private hoursPlanAvailable(3) As Double
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' This runs after InitializeComponent, because its keys name controls such as TextBox88
        ' and Field7. Renaming a control means renaming its key as well.
        loadLanguage("{'S_37308':{'text':'Billable Summary - Dollars','DE':'Billable Zusammenfassung - Dollar','stringKey':37308,'ES':'Resumen facturable - Dólares','FR':'Résumé facturé - Dollars'},'UnbilledVariance':{},'TextBox88':{'FR':'Total','stringKey':37309,'text':'Total','ES':'Total','DE':'gesamt'},'Field2':{'FR':'Plan','stringKey':37310,'text':'Plan','ES':'Plan','DE':'Plan'},'DUnbilled':{},'TextBox86':{'FR':'Facturé uniquement','stringKey':37311,'text':'Billed Only','ES':'Sólo facturado','DE':'Nur abgerechnet'},'TextBox87':{'FR':'Facturé et non facturé','stringKey':37312,'text':'Billed & Unbilled','ES':'Facturado & Sin facturar','DE':'Billed & Unbilled'},'TextBox80':{'FR':'Variance','stringKey':37313,'text':'Variance','ES':'Varianza','DE':'Varianz'},'TextBox81':{'FR':'% du plan','stringKey':37314,'text':'% of Plan','ES':'% del plan','DE':'% des Plans'},'DUnbilledPerc':{},'TextBox1':{},'TextBox89':{},'TextBox2':{},'TextBox3':{'FR':'Facturé','stringKey':37315,'text':'Billed','ES':'Facturado','DE':'Abgerechnet'},'Unbilled':{},'TWriteOffPerc':{},'txtName':{},'WriteOff':{},'UnbilledPerc':{},'OUnbilledVariance':{},'TBilledPerc':{},'DBilledPerc':{},'BilledVariance':{},'OWriteOffPerc':{},'TBilledVariance':{},'DWriteOffPerc':{},'DUnbilledVariance':{},'Field7':{'FR':'Personne','stringKey':37316,'text':'Person','ES':'Persona','DE':'Person'},'Plan':{},'OTotal':{},'g1Plan':{},'TextBox13':{'stringKey':37314,'text':'% of Plan'},'WriteOffPerc':{},'TUnbilledPerc':{},'TextBox4':{'FR':'Non facturé','stringKey':37317,'text':'Unbilled','ES':'Sinbilled','DE':'Unbilled'},'TextBox78':{'FR':'Radier','stringKey':37318,'text':'Write Off','ES':'Cancelar','DE':'Write Off'},'TextBox79':{'FR':'% de Total','stringKey':37319,'text':'% of Total','ES':'% del total','DE':'% der Gesamtsumme'},'TUnbilledVariance':{},'TWriteOff':{},'TBilled':{},'OBilledVariance':{},'TextBox76':{},'TextBox77':{},'S_35848':{'FR':'Résumé de la charge - Dollars','stringKey':37308,'text':'Billable Summary - Dollars','ES':'Resumen de carga - Dólares','DE':'Billable Summary - Dollars'},'TextBox71':{'stringKey':37313,'text':'Variance'},'TPlan':{},'DTotal':{},'BilledPerc':{},'OUnbilled':{},'TUnbilled':{},'OBilledPerc':{},'OUnbilledPerc':{},'DWriteOff':{},'DBilledVariance':{},'OBilled':{},'DBilled':{},'OPlan':{},'Billed':{},'OWriteOff':{},'TTotal':{}}")
    End Sub
    ''' <summary>
    ''' txtPlanPerc and the PlanPerc box at each level show billable hours over available hours, not
    ''' a dollar share. Those boxes are TPlanPerc for the report, g1PlanPerc, OPlanPerc for group 2,
    ''' and g3PlanPerc. txtPlanPerc_Header labels that column.
    ''' </summary>
    Private WithEvents txtPlanPerc As TextBox
    Private WithEvents TPlanPerc As TextBox
    Private WithEvents txtPlanPerc_Header As TextBox
    Private WithEvents OPlanPerc As TextBox
    Private WithEvents g3PlanPerc As TextBox
    ''' <summary>
    ''' The header and footer caption boxes are Public. Of them, only txtHeader2 has a DataField
    ''' (OfficeName), and nothing in this class gives the others their text.
    ''' </summary>
    Public WithEvents txtHeader1 As TextBox
    Private WithEvents Line3 As Line
    Private WithEvents g1Plan As TextBox
    Private WithEvents g1Billed As TextBox
    Private WithEvents g1BilledPerc As TextBox
    Private WithEvents g1BilledVariance As TextBox
    Private WithEvents g1Unbilled As TextBox
    Private WithEvents g1Total As TextBox
    Private WithEvents g1UnbilledPerc As TextBox
    Private WithEvents g1UnbilledVariance As TextBox
    Private WithEvents g1WriteOff As TextBox
    Private WithEvents g1WriteOffPerc As TextBox
    Private WithEvents g1PlanPerc As TextBox
    Public WithEvents txtFooter1 As TextBox
#Region "ActiveReports Designer generated code"
    Private WithEvents ReportHeader As ReportHeader = Nothing
    Private WithEvents PageHeader As PageHeader = Nothing
    ''' <summary>
    ''' Sections are added as headers 1, 2 and 3, then Detail, then footers 3, 2 and 1, so group 1
    ''' is outermost. All three group headers have an empty DataField here and RepeatStyle.All.
    ''' </summary>
    Public WithEvents ghGroup1 As GroupHeader = Nothing
    Public WithEvents ghGroup2 As GroupHeader = Nothing
    Public WithEvents ghGroup3 As GroupHeader = Nothing
    Private WithEvents Detail As Detail = Nothing
    Public WithEvents gfGroup3 As GroupFooter = Nothing
    Public WithEvents gfGroup2 As GroupFooter = Nothing
    Public WithEvents gfGroup1 As GroupFooter = Nothing
    Private WithEvents PageFooter As PageFooter = Nothing
    Private WithEvents ReportFooter As ReportFooter = Nothing
    Private Field2 As TextBox = Nothing
    Public Field7 As TextBox = Nothing
    Private TextBox3 As TextBox = Nothing
    Private TextBox4 As TextBox = Nothing
    Private TextBox13 As TextBox = Nothing
    Private TextBox71 As TextBox = Nothing
    Private TextBox78 As TextBox = Nothing
    Private TextBox79 As TextBox = Nothing
    Private TextBox80 As TextBox = Nothing
    Private TextBox81 As TextBox = Nothing
    Private TextBox88 As TextBox = Nothing
    Private TextBox87 As TextBox = Nothing
    Private TextBox86 As TextBox = Nothing
    Public txtHeader2 As TextBox = Nothing
    Public txtHeader3 As TextBox = Nothing
    ''' <summary>
    ''' Plan, Billed, Unbilled and WriteOff are bound to the Dollars fields. The percentage boxes
    ''' beside them have no DataField and get a value only in Detail_Format.
    ''' </summary>
    Private Plan As TextBox = Nothing
    Public txtName As TextBox = Nothing
    Private Billed As TextBox = Nothing
    Private BilledPerc As TextBox = Nothing
    Private BilledVariance As TextBox = Nothing
    Private Unbilled As TextBox = Nothing
    Private UnbilledPerc As TextBox = Nothing
    Private UnbilledVariance As TextBox = Nothing
    Private WriteOff As TextBox = Nothing
    Private WriteOffPerc As TextBox = Nothing
    ''' <summary>
    ''' TextBox89 is the detail Total column, given by the expression DollarsBilled +
    ''' DollarsUnbilled, so write-off is not part of the total.
    ''' </summary>
    Private TextBox89 As TextBox = Nothing
    Private Line1 As Line = Nothing
    Public txtFooter3 As TextBox = Nothing
    Private g3Plan As TextBox = Nothing
    Private g3Billed As TextBox = Nothing
    Private g3BilledPerc As TextBox = Nothing
    Private g3BilledVariance As TextBox = Nothing
    Private g3Unbilled As TextBox = Nothing
    Private g3UnbilledPerc As TextBox = Nothing
    Private g3UnbilledVariance As TextBox = Nothing
    Private g3WriteOff As TextBox = Nothing
    Private g3WriteOffPerc As TextBox = Nothing
    Private g3Total As TextBox = Nothing
    Public txtFooter2 As TextBox = Nothing
    Private g2Plan As TextBox = Nothing
    Private g2Billed As TextBox = Nothing
    Private g2BilledPerc As TextBox = Nothing
    Private g2BilledVariance As TextBox = Nothing
    Private g2Unbilled As TextBox = Nothing
    Private g2UnbilledPerc As TextBox = Nothing
    Private g2UnbilledVariance As TextBox = Nothing
    Private g2WriteOff As TextBox = Nothing
    Private g2WriteOffPerc As TextBox = Nothing
    Private g2Total As TextBox = Nothing
    Private Line2 As Line = Nothing
    ''' <summary>
    ''' TPlan, TBilled, TUnbilled and TWriteOff hold GrandTotal sums over the whole run. TBilledPerc
    ''' also has GrandTotal but no DataField, and ReportFooter_BeforePrint replaces its Value.
    ''' </summary>
    Private TPlan As TextBox = Nothing
    Private TBilled As TextBox = Nothing
    Private TBilledPerc As TextBox = Nothing
    Private TBilledVariance As TextBox = Nothing
    Private TUnbilled As TextBox = Nothing
    Private TUnbilledPerc As TextBox = Nothing
    Private TUnbilledVariance As TextBox = Nothing
    Private TWriteOff As TextBox = Nothing
    Private TWriteOffPerc As TextBox = Nothing
    Private TTotal As TextBox = Nothing
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptBillableDollarSummary))
        Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Plan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        txtName = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Billed = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        BilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        BilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Unbilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        UnbilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        UnbilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        WriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        WriteOffPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox89 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        TPlan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TBilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TBilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TBilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TUnbilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TUnbilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TUnbilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TWriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TWriteOffPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TTotal = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TPlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox71 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox78 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox79 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox80 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox81 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox88 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox87 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        TextBox86 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtPlanPerc_Header = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        ghGroup1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        ghGroup2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        gfGroup2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtFooter2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g2Plan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g2Billed = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g2BilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g2BilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g2Unbilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g2UnbilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g2UnbilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g2WriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g2WriteOffPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g2Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Line2 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.OPlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        gfGroup1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Line3 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        g1Plan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g1Billed = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g1BilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g1BilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g1Unbilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g1Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g1UnbilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g1UnbilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g1WriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g1WriteOffPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g1PlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFooter1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        ghGroup3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        gfGroup3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Line1 = New GrapeCity.ActiveReports.SectionReportModel.Line()
        Me.txtFooter3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g3Plan = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g3Billed = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g3BilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g3BilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g3Unbilled = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g3UnbilledPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g3UnbilledVariance = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g3WriteOff = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g3WriteOffPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        g3Total = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.g3PlanPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Plan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(txtName, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Billed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(BilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(BilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Unbilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(UnbilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(UnbilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(WriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(WriteOffPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox89, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TPlan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TBilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TBilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TBilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TUnbilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TUnbilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TUnbilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TWriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TWriteOffPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TTotal, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TPlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Field2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Field7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox71, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox78, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox79, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox80, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox81, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox88, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox87, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(TextBox86, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtPlanPerc_Header, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g2Plan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g2Billed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g2BilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g2BilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g2Unbilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g2UnbilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g2UnbilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g2WriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g2WriteOffPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g2Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.OPlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g1Plan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g1Billed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g1BilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g1BilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g1Unbilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g1Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g1UnbilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g1UnbilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g1WriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g1WriteOffPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g1PlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g3Plan, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g3Billed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g3BilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g3BilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g3Unbilled, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g3UnbilledPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g3UnbilledVariance, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g3WriteOff, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g3WriteOffPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(g3Total, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.g3PlanPerc, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Plan, txtName, Billed, BilledPerc, BilledVariance, Unbilled, UnbilledPerc, UnbilledVariance, WriteOff, WriteOffPerc, TextBox89, Me.txtPlanPerc})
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
        Me.Plan.OutputFormat = "#,##0"
        Me.Plan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.Plan.Text = Nothing
        Me.Plan.Top = 0.0!
        Me.Plan.Width = 0.8!
        '
        'txtName
        '
        Me.txtName.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtName.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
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
        Me.Billed.OutputFormat = "#,##0"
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
        Me.BilledPerc.OutputFormat = "0.0%"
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
        Me.BilledVariance.OutputFormat = "#,##0"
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
        Me.Unbilled.OutputFormat = "#,##0"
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
        Me.UnbilledPerc.OutputFormat = "0.0%"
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
        Me.UnbilledVariance.OutputFormat = "#,##0"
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
        Me.WriteOff.OutputFormat = "#,##0"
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
        Me.WriteOffPerc.OutputFormat = "0.0%"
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
        Me.TextBox89.OutputFormat = "#,##0"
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
        Me.txtPlanPerc.OutputFormat = "0.0%"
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
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {TPlan, TBilled, TBilledPerc, TBilledVariance, TUnbilled, TUnbilledPerc, TUnbilledVariance, TWriteOff, TWriteOffPerc, TTotal, Me.TPlanPerc})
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
        Me.TPlan.OutputFormat = "#,##0"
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
        Me.TBilled.OutputFormat = "#,##0"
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
        Me.TBilledPerc.OutputFormat = "0.0%"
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
        Me.TBilledVariance.OutputFormat = "#,##0"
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
        Me.TUnbilled.OutputFormat = "#,##0"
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
        Me.TUnbilledPerc.OutputFormat = "0.0%"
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
        Me.TUnbilledVariance.OutputFormat = "#,##0"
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
        Me.TWriteOff.OutputFormat = "#,##0"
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
        Me.TWriteOffPerc.OutputFormat = "0.0%"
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
        Me.TTotal.OutputFormat = "#,##0"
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
        Me.TPlanPerc.OutputFormat = "0.0%"
        Me.TPlanPerc.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.TPlanPerc.SummaryGroup = ""
        Me.TPlanPerc.Text = Nothing
        Me.TPlanPerc.Top = 0.03!
        Me.TPlanPerc.Width = 0.5!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Field2, Field7, TextBox3, TextBox4, TextBox13, TextBox71, TextBox78, TextBox79, TextBox80, TextBox81, TextBox88, TextBox87, TextBox86, Me.txtPlanPerc_Header})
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
        Me.Field2.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.Field7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
        Me.Field7.Tag = "heading"
        Me.Field7.Text = ""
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
        Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.TextBox13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.TextBox71.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.TextBox78.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.TextBox79.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.TextBox80.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.TextBox81.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.TextBox88.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.TextBox87.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.TextBox86.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        Me.txtPlanPerc_Header.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" & "gn: middle; ddo-char-set: 1"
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
        'ghGroup1
        '
        Me.ghGroup1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.ghGroup1.DataField = ""
        Me.ghGroup1.Height = 0.1875!
        Me.ghGroup1.Name = "ghGroup1"
        Me.ghGroup1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtHeader1
        '
        Me.txtHeader1.DataField = ""
        Me.txtHeader1.DistinctField = ""
        Me.txtHeader1.Height = 0.15625!
        Me.txtHeader1.Left = 0.0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" & "char-set: 1"
        Me.txtHeader1.SummaryGroup = ""
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0.0!
        Me.txtHeader1.Width = 2.0625!
        '
        'ghGroup2
        '
        Me.ghGroup2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.ghGroup2.DataField = ""
        Me.ghGroup2.Height = 0.1875!
        Me.ghGroup2.Name = "ghGroup2"
        Me.ghGroup2.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtHeader2
        '
        Me.txtHeader2.DataField = "OfficeName"
        Me.txtHeader2.DistinctField = ""
        Me.txtHeader2.Height = 0.15625!
        Me.txtHeader2.Left = 0.0!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" & "char-set: 1"
        Me.txtHeader2.SummaryGroup = ""
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0.0!
        Me.txtHeader2.Width = 2.0625!
        '
        'gfGroup2
        '
        Me.gfGroup2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtFooter2, g2Plan, g2Billed, g2BilledPerc, g2BilledVariance, g2Unbilled, g2UnbilledPerc, g2UnbilledVariance, g2WriteOff, g2WriteOffPerc, g2Total, Line2, Me.OPlanPerc})
        Me.gfGroup2.Name = "gfGroup2"
        '
        'txtFooter2
        '
        Me.txtFooter2.DataField = ""
        Me.txtFooter2.DistinctField = ""
        Me.txtFooter2.Height = 0.15625!
        Me.txtFooter2.Left = 0.0!
        Me.txtFooter2.Name = "txtFooter2"
        Me.txtFooter2.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.txtFooter2.SummaryGroup = ""
        Me.txtFooter2.Text = Nothing
        Me.txtFooter2.Top = 0.0625!
        Me.txtFooter2.Width = 2.0625!
        '
        'g2Plan
        '
        Me.g2Plan.DataField = "DollarsPlanBillable"
        Me.g2Plan.Height = 0.15625!
        Me.g2Plan.Left = 2.0625!
        Me.g2Plan.Name = "g2Plan"
        Me.g2Plan.OutputFormat = "#,##0"
        Me.g2Plan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.g2Plan.SummaryGroup = "ghGroup2"
        Me.g2Plan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2Plan.Text = Nothing
        Me.g2Plan.Top = 0.0625!
        Me.g2Plan.Width = 0.8!
        '
        'g2Billed
        '
        Me.g2Billed.DataField = "DollarsBilled"
        Me.g2Billed.DistinctField = ""
        Me.g2Billed.Height = 0.15625!
        Me.g2Billed.Left = 2.862!
        Me.g2Billed.Name = "g2Billed"
        Me.g2Billed.OutputFormat = "#,##0"
        Me.g2Billed.Style = "text-align: right"
        Me.g2Billed.SummaryGroup = "ghGroup2"
        Me.g2Billed.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2Billed.Text = Nothing
        Me.g2Billed.Top = 0.0825!
        Me.g2Billed.Width = 0.8!
        '
        'g2BilledPerc
        '
        Me.g2BilledPerc.Height = 0.15625!
        Me.g2BilledPerc.Left = 3.694!
        Me.g2BilledPerc.Name = "g2BilledPerc"
        Me.g2BilledPerc.OutputFormat = "0.0%"
        Me.g2BilledPerc.Style = "text-align: right"
        Me.g2BilledPerc.Text = Nothing
        Me.g2BilledPerc.Top = 0.08200001!
        Me.g2BilledPerc.Width = 0.5!
        '
        'g2BilledVariance
        '
        Me.g2BilledVariance.Height = 0.15625!
        Me.g2BilledVariance.Left = 4.226!
        Me.g2BilledVariance.Name = "g2BilledVariance"
        Me.g2BilledVariance.OutputFormat = "#,##0"
        Me.g2BilledVariance.Style = "text-align: right"
        Me.g2BilledVariance.Text = Nothing
        Me.g2BilledVariance.Top = 0.08200001!
        Me.g2BilledVariance.Width = 0.7910007!
        '
        'g2Unbilled
        '
        Me.g2Unbilled.DataField = "DollarsUnbilled"
        Me.g2Unbilled.Height = 0.15625!
        Me.g2Unbilled.Left = 5.058001!
        Me.g2Unbilled.Name = "g2Unbilled"
        Me.g2Unbilled.OutputFormat = "#,##0"
        Me.g2Unbilled.Style = "text-align: right"
        Me.g2Unbilled.SummaryGroup = "ghGroup2"
        Me.g2Unbilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2Unbilled.Text = Nothing
        Me.g2Unbilled.Top = 0.08200001!
        Me.g2Unbilled.Width = 0.765625!
        '
        'g2UnbilledPerc
        '
        Me.g2UnbilledPerc.Height = 0.15625!
        Me.g2UnbilledPerc.Left = 6.628001!
        Me.g2UnbilledPerc.Name = "g2UnbilledPerc"
        Me.g2UnbilledPerc.OutputFormat = "0.0%"
        Me.g2UnbilledPerc.Style = "text-align: right"
        Me.g2UnbilledPerc.Text = Nothing
        Me.g2UnbilledPerc.Top = 0.08200001!
        Me.g2UnbilledPerc.Width = 0.5!
        '
        'g2UnbilledVariance
        '
        Me.g2UnbilledVariance.Height = 0.15625!
        Me.g2UnbilledVariance.Left = 7.160001!
        Me.g2UnbilledVariance.Name = "g2UnbilledVariance"
        Me.g2UnbilledVariance.OutputFormat = "#,##0"
        Me.g2UnbilledVariance.Style = "text-align: right"
        Me.g2UnbilledVariance.Text = Nothing
        Me.g2UnbilledVariance.Top = 0.08150001!
        Me.g2UnbilledVariance.Width = 0.8!
        '
        'g2WriteOff
        '
        Me.g2WriteOff.DataField = "DollarsWriteOff"
        Me.g2WriteOff.Height = 0.15625!
        Me.g2WriteOff.Left = 8.020001!
        Me.g2WriteOff.Name = "g2WriteOff"
        Me.g2WriteOff.OutputFormat = "#,##0"
        Me.g2WriteOff.Style = "text-align: right"
        Me.g2WriteOff.SummaryGroup = "ghGroup2"
        Me.g2WriteOff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g2WriteOff.Text = Nothing
        Me.g2WriteOff.Top = 0.08200001!
        Me.g2WriteOff.Width = 0.8!
        '
        'g2WriteOffPerc
        '
        Me.g2WriteOffPerc.Height = 0.15625!
        Me.g2WriteOffPerc.Left = 8.852!
        Me.g2WriteOffPerc.Name = "g2WriteOffPerc"
        Me.g2WriteOffPerc.OutputFormat = "0.0%"
        Me.g2WriteOffPerc.Style = "text-align: right"
        Me.g2WriteOffPerc.Text = Nothing
        Me.g2WriteOffPerc.Top = 0.08150002!
        Me.g2WriteOffPerc.Width = 0.609375!
        '
        'g2Total
        '
        Me.g2Total.Height = 0.15625!
        Me.g2Total.Left = 5.828001!
        Me.g2Total.Name = "g2Total"
        Me.g2Total.OutputFormat = "#,##0"
        Me.g2Total.Style = "text-align: right"
        Me.g2Total.Text = Nothing
        Me.g2Total.Top = 0.08200001!
        Me.g2Total.Width = 0.8!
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
        Me.OPlanPerc.OutputFormat = "0.0%"
        Me.OPlanPerc.Style = "text-align: right"
        Me.OPlanPerc.SummaryGroup = ""
        Me.OPlanPerc.Text = Nothing
        Me.OPlanPerc.Top = 0.062!
        Me.OPlanPerc.Width = 0.5!
        '
        'gfGroup1
        '
        Me.gfGroup1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Line3, g1Plan, g1Billed, g1BilledPerc, g1BilledVariance, g1Unbilled, g1Total, g1UnbilledPerc, g1UnbilledVariance, g1WriteOff, g1WriteOffPerc, g1PlanPerc, Me.txtFooter1})
        Me.gfGroup1.Name = "gfGroup1"
        '
        'Line3
        '
        Me.Line3.Height = 0.0004305616!
        Me.Line3.Left = 1.846!
        Me.Line3.LineWeight = 1.0!
        Me.Line3.Name = "Line3"
        Me.Line3.Top = 0!
        Me.Line3.Width = 8.054001!
        Me.Line3.X1 = 1.846!
        Me.Line3.X2 = 9.900001!
        Me.Line3.Y1 = 0!
        Me.Line3.Y2 = 0.0004305616!
        '
        'g1Plan
        '
        Me.g1Plan.DataField = "DollarsPlanBillable"
        Me.g1Plan.DistinctField = ""
        Me.g1Plan.Height = 0.15625!
        Me.g1Plan.Left = 2.062!
        Me.g1Plan.Name = "g1Plan"
        Me.g1Plan.OutputFormat = "#,##0"
        Me.g1Plan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.g1Plan.SummaryGroup = "ghGroup1"
        Me.g1Plan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1Plan.Text = Nothing
        Me.g1Plan.Top = 0.047!
        Me.g1Plan.Width = 0.8!
        '
        'g1Billed
        '
        Me.g1Billed.DataField = "DollarsBilled"
        Me.g1Billed.DistinctField = ""
        Me.g1Billed.Height = 0.15625!
        Me.g1Billed.Left = 2.894!
        Me.g1Billed.Name = "g1Billed"
        Me.g1Billed.OutputFormat = "#,##0"
        Me.g1Billed.Style = "text-align: right"
        Me.g1Billed.SummaryGroup = "ghGroup1"
        Me.g1Billed.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1Billed.Text = Nothing
        Me.g1Billed.Top = 0.047!
        Me.g1Billed.Width = 0.8!
        '
        'g1BilledPerc
        '
        Me.g1BilledPerc.DataField = ""
        Me.g1BilledPerc.DistinctField = ""
        Me.g1BilledPerc.Height = 0.15625!
        Me.g1BilledPerc.Left = 3.694!
        Me.g1BilledPerc.Name = "g1BilledPerc"
        Me.g1BilledPerc.OutputFormat = "0.0%"
        Me.g1BilledPerc.Style = "text-align: right"
        Me.g1BilledPerc.SummaryGroup = "ghGroup1"
        Me.g1BilledPerc.Text = Nothing
        Me.g1BilledPerc.Top = 0.047!
        Me.g1BilledPerc.Width = 0.5!
        '
        'g1BilledVariance
        '
        Me.g1BilledVariance.DataField = ""
        Me.g1BilledVariance.DistinctField = ""
        Me.g1BilledVariance.Height = 0.15625!
        Me.g1BilledVariance.Left = 4.226!
        Me.g1BilledVariance.Name = "g1BilledVariance"
        Me.g1BilledVariance.OutputFormat = "#,##0"
        Me.g1BilledVariance.Style = "text-align: right"
        Me.g1BilledVariance.SummaryGroup = "ghGroup1"
        Me.g1BilledVariance.Text = Nothing
        Me.g1BilledVariance.Top = 0.047!
        Me.g1BilledVariance.Width = 0.7910007!
        '
        'g1Unbilled
        '
        Me.g1Unbilled.DataField = "DollarsUnbilled"
        Me.g1Unbilled.DistinctField = ""
        Me.g1Unbilled.Height = 0.15625!
        Me.g1Unbilled.Left = 5.058!
        Me.g1Unbilled.Name = "g1Unbilled"
        Me.g1Unbilled.OutputFormat = "#,##0"
        Me.g1Unbilled.Style = "text-align: right"
        Me.g1Unbilled.SummaryGroup = "ghGroup1"
        Me.g1Unbilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1Unbilled.Text = Nothing
        Me.g1Unbilled.Top = 0.047!
        Me.g1Unbilled.Width = 0.765625!
        '
        'g1Total
        '
        Me.g1Total.DataField = ""
        Me.g1Total.DistinctField = ""
        Me.g1Total.Height = 0.15625!
        Me.g1Total.Left = 5.828!
        Me.g1Total.Name = "g1Total"
        Me.g1Total.OutputFormat = "#,##0"
        Me.g1Total.Style = "text-align: right"
        Me.g1Total.SummaryGroup = "ghGroup1"
        Me.g1Total.Text = Nothing
        Me.g1Total.Top = 0.047!
        Me.g1Total.Width = 0.8!
        '
        'g1UnbilledPerc
        '
        Me.g1UnbilledPerc.DataField = ""
        Me.g1UnbilledPerc.DistinctField = ""
        Me.g1UnbilledPerc.Height = 0.15625!
        Me.g1UnbilledPerc.Left = 6.66!
        Me.g1UnbilledPerc.Name = "g1UnbilledPerc"
        Me.g1UnbilledPerc.OutputFormat = "0.0%"
        Me.g1UnbilledPerc.Style = "text-align: right"
        Me.g1UnbilledPerc.SummaryGroup = ""
        Me.g1UnbilledPerc.Text = Nothing
        Me.g1UnbilledPerc.Top = 0.047!
        Me.g1UnbilledPerc.Width = 0.5!
        '
        'g1UnbilledVariance
        '
        Me.g1UnbilledVariance.DataField = ""
        Me.g1UnbilledVariance.DistinctField = ""
        Me.g1UnbilledVariance.Height = 0.15625!
        Me.g1UnbilledVariance.Left = 7.16!
        Me.g1UnbilledVariance.Name = "g1UnbilledVariance"
        Me.g1UnbilledVariance.OutputFormat = "#,##0"
        Me.g1UnbilledVariance.Style = "text-align: right"
        Me.g1UnbilledVariance.SummaryGroup = ""
        Me.g1UnbilledVariance.Text = Nothing
        Me.g1UnbilledVariance.Top = 0.047!
        Me.g1UnbilledVariance.Width = 0.8!
        '
        'g1WriteOff
        '
        Me.g1WriteOff.DataField = "DollarsWriteOff"
        Me.g1WriteOff.DistinctField = ""
        Me.g1WriteOff.Height = 0.15625!
        Me.g1WriteOff.Left = 8.02!
        Me.g1WriteOff.Name = "g1WriteOff"
        Me.g1WriteOff.OutputFormat = "#,##0"
        Me.g1WriteOff.Style = "text-align: right"
        Me.g1WriteOff.SummaryGroup = "ghGroup1"
        Me.g1WriteOff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g1WriteOff.Text = Nothing
        Me.g1WriteOff.Top = 0.047!
        Me.g1WriteOff.Width = 0.8!
        '
        'g1WriteOffPerc
        '
        Me.g1WriteOffPerc.DataField = ""
        Me.g1WriteOffPerc.DistinctField = ""
        Me.g1WriteOffPerc.Height = 0.15625!
        Me.g1WriteOffPerc.Left = 8.852!
        Me.g1WriteOffPerc.Name = "g1WriteOffPerc"
        Me.g1WriteOffPerc.OutputFormat = "0.0%"
        Me.g1WriteOffPerc.Style = "text-align: right"
        Me.g1WriteOffPerc.SummaryGroup = ""
        Me.g1WriteOffPerc.Text = Nothing
        Me.g1WriteOffPerc.Top = 0.047!
        Me.g1WriteOffPerc.Width = 0.609375!
        '
        'g1PlanPerc
        '
        Me.g1PlanPerc.DataField = ""
        Me.g1PlanPerc.DistinctField = ""
        Me.g1PlanPerc.Height = 0.15625!
        Me.g1PlanPerc.Left = 9.429001!
        Me.g1PlanPerc.Name = "g1PlanPerc"
        Me.g1PlanPerc.OutputFormat = "0.0%"
        Me.g1PlanPerc.Style = "text-align: right"
        Me.g1PlanPerc.SummaryGroup = ""
        Me.g1PlanPerc.Text = Nothing
        Me.g1PlanPerc.Top = 0.047!
        Me.g1PlanPerc.Width = 0.4713745!
        '
        'txtFooter1
        '
        Me.txtFooter1.DataField = ""
        Me.txtFooter1.DistinctField = ""
        Me.txtFooter1.Height = 0.15625!
        Me.txtFooter1.Left = 0.0!
        Me.txtFooter1.Name = "txtFooter1"
        Me.txtFooter1.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.txtFooter1.SummaryGroup = ""
        Me.txtFooter1.Text = Nothing
        Me.txtFooter1.Top = 0.047!
        Me.txtFooter1.Width = 2.063!
        '
        'ghGroup3
        '
        Me.ghGroup3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader3})
        Me.ghGroup3.DataField = ""
        Me.ghGroup3.Height = 0.1875!
        Me.ghGroup3.Name = "ghGroup3"
        Me.ghGroup3.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.All
        '
        'txtHeader3
        '
        Me.txtHeader3.DataField = ""
        Me.txtHeader3.DistinctField = ""
        Me.txtHeader3.Height = 0.15625!
        Me.txtHeader3.Left = 0.0!
        Me.txtHeader3.Name = "txtHeader3"
        Me.txtHeader3.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" & "char-set: 1"
        Me.txtHeader3.SummaryGroup = ""
        Me.txtHeader3.Text = Nothing
        Me.txtHeader3.Top = 0.0!
        Me.txtHeader3.Width = 2.0625!
        '
        'gfGroup3
        '
        Me.gfGroup3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Line1, Me.txtFooter3, g3Plan, g3Billed, g3BilledPerc, g3BilledVariance, g3Unbilled, g3UnbilledPerc, g3UnbilledVariance, g3WriteOff, g3WriteOffPerc, g3Total, Me.g3PlanPerc})
        Me.gfGroup3.Name = "gfGroup3"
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
        'txtFooter3
        '
        Me.txtFooter3.DataField = ""
        Me.txtFooter3.DistinctField = ""
        Me.txtFooter3.Height = 0.15625!
        Me.txtFooter3.Left = 0.0!
        Me.txtFooter3.Name = "txtFooter3"
        Me.txtFooter3.Style = "font-style: italic; text-align: right; ddo-char-set: 1"
        Me.txtFooter3.SummaryGroup = ""
        Me.txtFooter3.Text = Nothing
        Me.txtFooter3.Top = 0.0625!
        Me.txtFooter3.Width = 2.0625!
        '
        'g3Plan
        '
        Me.g3Plan.DataField = "DollarsPlanBillable"
        Me.g3Plan.DistinctField = ""
        Me.g3Plan.Height = 0.15625!
        Me.g3Plan.Left = 2.0625!
        Me.g3Plan.Name = "g3Plan"
        Me.g3Plan.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
        Me.g3Plan.SummaryGroup = "ghGroup3"
        Me.g3Plan.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3Plan.Text = Nothing
        Me.g3Plan.Top = 0.0625!
        Me.g3Plan.Width = 0.8!
        '
        'g3Billed
        '
        Me.g3Billed.DataField = "DollarsBilled"
        Me.g3Billed.DistinctField = ""
        Me.g3Billed.Height = 0.15625!
        Me.g3Billed.Left = 2.862!
        Me.g3Billed.Name = "g3Billed"
        Me.g3Billed.OutputFormat = "#,##0"
        Me.g3Billed.Style = "text-align: right"
        Me.g3Billed.SummaryGroup = "ghGroup3"
        Me.g3Billed.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3Billed.Text = Nothing
        Me.g3Billed.Top = 0.0825!
        Me.g3Billed.Width = 0.8!
        '
        'g3BilledPerc
        '
        Me.g3BilledPerc.DataField = ""
        Me.g3BilledPerc.DistinctField = ""
        Me.g3BilledPerc.Height = 0.15625!
        Me.g3BilledPerc.Left = 3.694!
        Me.g3BilledPerc.Name = "g3BilledPerc"
        Me.g3BilledPerc.OutputFormat = "0.0%"
        Me.g3BilledPerc.Style = "text-align: right"
        Me.g3BilledPerc.SummaryGroup = ""
        Me.g3BilledPerc.Text = Nothing
        Me.g3BilledPerc.Top = 0.08200001!
        Me.g3BilledPerc.Width = 0.5!
        '
        'g3BilledVariance
        '
        Me.g3BilledVariance.DataField = ""
        Me.g3BilledVariance.DistinctField = ""
        Me.g3BilledVariance.Height = 0.15625!
        Me.g3BilledVariance.Left = 4.226!
        Me.g3BilledVariance.Name = "g3BilledVariance"
        Me.g3BilledVariance.OutputFormat = "#,##0"
        Me.g3BilledVariance.Style = "text-align: right"
        Me.g3BilledVariance.SummaryGroup = ""
        Me.g3BilledVariance.Text = Nothing
        Me.g3BilledVariance.Top = 0.08200001!
        Me.g3BilledVariance.Width = 0.7910007!
        '
        'g3Unbilled
        '
        Me.g3Unbilled.DataField = "DollarsUnbilled"
        Me.g3Unbilled.DistinctField = ""
        Me.g3Unbilled.Height = 0.15625!
        Me.g3Unbilled.Left = 5.058001!
        Me.g3Unbilled.Name = "g3Unbilled"
        Me.g3Unbilled.OutputFormat = "#,##0"
        Me.g3Unbilled.Style = "text-align: right"
        Me.g3Unbilled.SummaryGroup = "ghGroup3"
        Me.g3Unbilled.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3Unbilled.Text = Nothing
        Me.g3Unbilled.Top = 0.08200001!
        Me.g3Unbilled.Width = 0.765625!
        '
        'g3UnbilledPerc
        '
        Me.g3UnbilledPerc.DataField = ""
        Me.g3UnbilledPerc.DistinctField = ""
        Me.g3UnbilledPerc.Height = 0.15625!
        Me.g3UnbilledPerc.Left = 6.628001!
        Me.g3UnbilledPerc.Name = "g3UnbilledPerc"
        Me.g3UnbilledPerc.OutputFormat = "0.0%"
        Me.g3UnbilledPerc.Style = "text-align: right"
        Me.g3UnbilledPerc.SummaryGroup = ""
        Me.g3UnbilledPerc.Text = Nothing
        Me.g3UnbilledPerc.Top = 0.08200001!
        Me.g3UnbilledPerc.Width = 0.5!
        '
        'g3UnbilledVariance
        '
        Me.g3UnbilledVariance.DataField = ""
        Me.g3UnbilledVariance.DistinctField = ""
        Me.g3UnbilledVariance.Height = 0.15625!
        Me.g3UnbilledVariance.Left = 7.160001!
        Me.g3UnbilledVariance.Name = "g3UnbilledVariance"
        Me.g3UnbilledVariance.OutputFormat = "#,##0"
        Me.g3UnbilledVariance.Style = "text-align: right"
        Me.g3UnbilledVariance.SummaryGroup = ""
        Me.g3UnbilledVariance.Text = Nothing
        Me.g3UnbilledVariance.Top = 0.08150001!
        Me.g3UnbilledVariance.Width = 0.8!
        '
        'g3WriteOff
        '
        Me.g3WriteOff.DataField = "DollarsWriteOff"
        Me.g3WriteOff.DistinctField = ""
        Me.g3WriteOff.Height = 0.15625!
        Me.g3WriteOff.Left = 8.020001!
        Me.g3WriteOff.Name = "g3WriteOff"
        Me.g3WriteOff.OutputFormat = "#,##0"
        Me.g3WriteOff.Style = "text-align: right"
        Me.g3WriteOff.SummaryGroup = "ghGroup3"
        Me.g3WriteOff.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.g3WriteOff.Text = Nothing
        Me.g3WriteOff.Top = 0.08200001!
        Me.g3WriteOff.Width = 0.8!
        '
        'g3WriteOffPerc
        '
        Me.g3WriteOffPerc.DataField = ""
        Me.g3WriteOffPerc.DistinctField = ""
        Me.g3WriteOffPerc.Height = 0.15625!
        Me.g3WriteOffPerc.Left = 8.852!
        Me.g3WriteOffPerc.Name = "g3WriteOffPerc"
        Me.g3WriteOffPerc.OutputFormat = "0.0%"
        Me.g3WriteOffPerc.Style = "text-align: right"
        Me.g3WriteOffPerc.SummaryGroup = ""
        Me.g3WriteOffPerc.Text = Nothing
        Me.g3WriteOffPerc.Top = 0.08150002!
        Me.g3WriteOffPerc.Width = 0.609375!
        '
        'g3Total
        '
        Me.g3Total.DataField = ""
        Me.g3Total.DistinctField = ""
        Me.g3Total.Height = 0.15625!
        Me.g3Total.Left = 5.828001!
        Me.g3Total.Name = "g3Total"
        Me.g3Total.OutputFormat = "#,##0"
        Me.g3Total.Style = "text-align: right"
        Me.g3Total.SummaryGroup = ""
        Me.g3Total.Text = Nothing
        Me.g3Total.Top = 0.08200001!
        Me.g3Total.Width = 0.8!
        '
        'g3PlanPerc
        '
        Me.g3PlanPerc.DataField = ""
        Me.g3PlanPerc.DistinctField = ""
        Me.g3PlanPerc.Height = 0.15625!
        Me.g3PlanPerc.Left = 9.461!
        Me.g3PlanPerc.Name = "g3PlanPerc"
        Me.g3PlanPerc.OutputFormat = "0.0%"
        Me.g3PlanPerc.Style = "text-align: right"
        Me.g3PlanPerc.SummaryGroup = ""
        Me.g3PlanPerc.Text = Nothing
        Me.g3PlanPerc.Top = 0.047!
        Me.g3PlanPerc.Width = 0.5!
        '
        'rptBillableDollarSummary
        '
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
        Me.Sections.Add(Me.ghGroup1)
        Me.Sections.Add(Me.ghGroup2)
        Me.Sections.Add(Me.ghGroup3)
        Me.Sections.Add(Me.Detail)
        Me.Sections.Add(Me.gfGroup3)
        Me.Sections.Add(Me.gfGroup2)
        Me.Sections.Add(Me.gfGroup1)
        Me.Sections.Add(Me.PageFooter)
        Me.Sections.Add(Me.ReportFooter)
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule(resources.GetString("$this.StyleSheet"), "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" & _
                    "d; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading" & _
                    "1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight" & _
                    ": bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Head" & _
                    "ing2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bol" & _
                    "d; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading" & _
                    "3", "Normal"))
        CType(Plan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(txtName, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Billed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(BilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(BilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Unbilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(UnbilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(UnbilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(WriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(WriteOffPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox89, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TPlan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TBilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TBilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TBilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TUnbilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TUnbilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TUnbilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TWriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TWriteOffPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TTotal, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TPlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Field2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Field7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox71, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox78, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox79, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox80, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox81, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox88, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox87, System.ComponentModel.ISupportInitialize).EndInit()
        CType(TextBox86, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtPlanPerc_Header, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g2Plan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g2Billed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g2BilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g2BilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g2Unbilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g2UnbilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g2UnbilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g2WriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g2WriteOffPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g2Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.OPlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g1Plan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g1Billed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g1BilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g1BilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g1Unbilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g1Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g1UnbilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g1UnbilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g1WriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g1WriteOffPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g1PlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFooter3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g3Plan, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g3Billed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g3BilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g3BilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g3Unbilled, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g3UnbilledPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g3UnbilledVariance, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g3WriteOff, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g3WriteOffPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(g3Total, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.g3PlanPerc, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

    End Sub

#End Region

    ''' <summary>
    ''' Every row's percentage is worked out here from that row's own Plan, Billed, Unbilled and
    ''' WriteOff boxes. The third argument to SafeDiv is 0.0 on every call.
    ''' </summary>
    Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
        ' Example: billed 8,000 against a plan of 10,000 gives 0.8, which the 0.0% format shows as
        ' 80.0%.
        BilledPerc.Value = m.SafeDiv(Billed.Value, Plan.Value, 0.0)
        ' This fills the "% of Plan" column under "Billed & Unbilled", so unbilled is added to
        ' billed. Example: (8,000 + 1,000) / 10,000 = 90.0%.
        UnbilledPerc.Value = m.SafeDiv(Unbilled.Value + Billed.Value, Plan.Value, 0.0)
        ' Write-off is a share of billed plus unbilled plus write-off, not of plan. Example: 1,000
        ' / (8,000 + 1,000 + 1,000) = 10.0%.
        WriteOffPerc.Value = m.SafeDiv(WriteOff.Value, Billed.Value + Unbilled.Value + WriteOff.Value, 0.0)
        ' This is an hours ratio read from the current record's Fields, not a dollar box. The
        ' footers divide the sums of these hours over their rows.
        txtPlanPerc.Value = m.SafeDiv(Fields("HoursPlanBillable").Value, Fields("HoursPlanAvailable").Value, 0.0)
        ' A row belongs to one group at every level, so it is added to all four slots. Example:
        ' two rows in one innermost group with 40 of 160 and 24 of 160 hours leave slot 3 at 64
        ' and 320, so g3PlanPerc shows 20.0%.
        For i As Integer = 0 To 3
            ' HoursOf turns a null or DBNull hour into 0, so such a row adds nothing to either sum
            ' while its dollar columns still print.
            hoursPlanBillable(i) += HoursOf(Fields("HoursPlanBillable").Value)
            hoursPlanAvailable(i) += HoursOf(Fields("HoursPlanAvailable").Value)
        Next
    End Sub
    ''' <summary>
    ''' Only Plan, Billed, Unbilled and WriteOff are SubTotal boxes in this footer. Percentages,
    ''' variances and the total are derived here from those sums, so a group percentage is a ratio
    ''' of sums, not an average of row percentages. Rows at 50% and 100% with plans of 1,000 and
    ''' 3,000 give (500 + 3,000) / 4,000 = 87.5%.
    ''' </summary>
    Private Sub gfGroup3_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles gfGroup3.BeforePrint
        g3BilledPerc.Value = m.SafeDiv(g3Billed.Value, g3Plan.Value, 0.0)
        g3UnbilledPerc.Value = m.SafeDiv(g3Unbilled.Value + g3Billed.Value, g3Plan.Value, 0.0)
        g3WriteOffPerc.Value = m.SafeDiv(g3WriteOff.Value, g3Billed.Value + g3Unbilled.Value + g3WriteOff.Value, 0.0)
        ' A positive variance means billing fell short of plan. Example: 10,000 - 8,000 = 2,000.
        g3BilledVariance.Value = g3Plan.Value - g3Billed.Value
        ' Example: 10,000 - 8,000 - 1,000 = 1,000. This matches the detail expression for
        ' UnbilledVariance.
        g3UnbilledVariance.Value = g3Plan.Value - g3Billed.Value - g3Unbilled.Value
        ' This matches the detail expression on TextBox89, so a group's Total equals its Billed
        ' plus Unbilled subtotals.
        g3Total.Value = g3Billed.Value + g3Unbilled.Value
        ' The ratio is taken from the group's summed hours, not from an average of the txtPlanPerc
        ' values on its rows.
        g3PlanPerc.Value = m.SafeDiv(hoursPlanBillable(3), hoursPlanAvailable(3), 0.0)
        ' Zeroing right after the read lets the next group 3 start from nothing. Without this
        ' reset, hours from earlier groups would carry into later ratios.
        hoursPlanBillable(3) = 0
        hoursPlanAvailable(3) = 0
    End Sub
    ''' <summary>
    ''' Same rules as the group 3 footer, using the g2 subtotal boxes.
    ''' </summary>
    Private Sub gfGroup2_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles gfGroup2.BeforePrint
        g2BilledPerc.Value = m.SafeDiv(g2Billed.Value, g2Plan.Value, 0.0)
        g2UnbilledPerc.Value = m.SafeDiv(g2Unbilled.Value + g2Billed.Value, g2Plan.Value, 0.0)
        g2WriteOffPerc.Value = m.SafeDiv(g2WriteOff.Value, g2Billed.Value + g2Unbilled.Value + g2WriteOff.Value, 0.0)
        g2BilledVariance.Value = g2Plan.Value - g2Billed.Value
        g2UnbilledVariance.Value = g2Plan.Value - g2Billed.Value - g2Unbilled.Value
        g2Total.Value = g2Billed.Value + g2Unbilled.Value
        ' The plan share of this footer goes into OPlanPerc, not a g2-named box.
        OPlanPerc.Value = m.SafeDiv(hoursPlanBillable(2), hoursPlanAvailable(2), 0.0)
        ' Only slot 2 is cleared here. Slots 1 and 0 keep accumulating until their own footers
        ' print.
        hoursPlanBillable(2) = 0
        hoursPlanAvailable(2) = 0
    End Sub
    ''' <summary>
    ''' Same rules as the group 3 footer, using the g1 subtotal boxes.
    ''' </summary>
    Private Sub gfGroup1_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles gfGroup1.BeforePrint
        g1BilledPerc.Value = m.SafeDiv(g1Billed.Value, g1Plan.Value, 0.0)
        g1UnbilledPerc.Value = m.SafeDiv(g1Unbilled.Value + g1Billed.Value, g1Plan.Value, 0.0)
        g1WriteOffPerc.Value = m.SafeDiv(g1WriteOff.Value, g1Billed.Value + g1Unbilled.Value + g1WriteOff.Value, 0.0)
        g1BilledVariance.Value = g1Plan.Value - g1Billed.Value
        g1UnbilledVariance.Value = g1Plan.Value - g1Billed.Value - g1Unbilled.Value
        g1Total.Value = g1Billed.Value + g1Unbilled.Value
        ' Slot 1 has gathered every row since the last group 1 footer, across all group 2 and
        ' group 3 breaks inside it.
        g1PlanPerc.Value = m.SafeDiv(hoursPlanBillable(1), hoursPlanAvailable(1), 0.0)
        ' Clearing slot 1 lets the next outermost group begin at zero.
        hoursPlanBillable(1) = 0
        hoursPlanAvailable(1) = 0
    End Sub

    ''' <summary>
    ''' The T boxes with SummaryType GrandTotal supply the sums. The variances, percentages and
    ''' TTotal have no summary set, so they exist only through this handler.
    ''' </summary>
    Private Sub ReportFooter_BeforePrint(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.BeforePrint
        TBilledPerc.Value = m.SafeDiv(TBilled.Value, TPlan.Value, 0.0)
        TUnbilledPerc.Value = m.SafeDiv(TUnbilled.Value + TBilled.Value, TPlan.Value, 0.0)
        TWriteOffPerc.Value = m.SafeDiv(TWriteOff.Value, TBilled.Value + TUnbilled.Value + TWriteOff.Value, 0.0)
        TBilledVariance.Value = TPlan.Value - TBilled.Value
        TUnbilledVariance.Value = TPlan.Value - TBilled.Value - TUnbilled.Value
        TTotal.Value = TBilled.Value + TUnbilled.Value
        ' No group footer clears slot 0, so it holds every row's hours for the whole run.
        TPlanPerc.Value = m.SafeDiv(hoursPlanBillable(0), hoursPlanAvailable(0), 0.0)
        ' Once the last group footers and this one have printed, all four slots are back at zero.
        hoursPlanBillable(0) = 0
        hoursPlanAvailable(0) = 0
    End Sub
    ''' <summary>
    ''' ReportStart fires once per run before any section is formatted, so setLayout is called
    ''' before the page header prints.
    ''' </summary>
    Private Sub rptBillableDollarSummary_ReportStart(sender As Object, e As EventArgs) Handles Me.ReportStart
        ' Key 37308 is the same stringKey that the title entries in the language string use.
        setLayout(Me, localize("|37308|Billable Summary - Dollars|"), 1, "", 1, Nothing, "")
    End Sub

    Private Shared Function HoursOf(ByVal v As Object) As Double
        If v Is Nothing OrElse IsDBNull(v) Then Return 0.0
        Return Convert.ToDouble(v)
    End Function

End Class

End Namespace
