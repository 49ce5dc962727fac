' Builds a landscape accounts payable aging report on ActiveReports. Open items are grouped by
' office, then account manager, then vendor, and each group gets subtotals of the open amount and
' the four age buckets, followed by a grand total. The caller sets the public fields before the
' run. ReportStart uses them once to remove groups, shift columns and write the bucket headings,
' while Detail_Format reads dvProjects and notToWrap on every row. Each group footer's Format
' handler copies its header's current text into a "Totals for" label. Every sum comes from the
' designer's summary fields; the shown code computes no amounts itself.
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
''' <summary>
''' Aging report of open payables grouped by office, account manager and vendor. Grouping, the
''' project column and the column headings are all set in ReportStart.
''' </summary>
Public Class rptAPAging
    Inherits GALTEVIO.Reports.Framework.ActiveReportBase

    Dim sVendorName As String
    Public iAgingOption As Int32
    ''' <summary>
    ''' Read only in ReportStart, so setting it after the run starts has no effect on grouping.
    ''' </summary>
    Public AEView As Boolean = False
    Public AEViewPageBreak As Boolean = False
    ''' <summary>
    ''' Passed to setLayout in ReportStart, so it must be assigned before the report runs.
    ''' </summary>
    Public msGLCompanyLogo As String = ""
	''' <summary>
	''' Breaks on VendorID, the innermost group, and sits between the account manager header and the
	''' detail rows.
	''' </summary>
	Friend WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
    Private WithEvents txtHeader3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Friend WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
    Private WithEvents TextBox9 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox10 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents txtGF3Label As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox17 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    Private WithEvents TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' The project cell under the Project heading. It has no DataField, and its width (1.96) is the
    ''' amount ReportStart shifts columns by when HideProjectName is set.
    ''' </summary>
    Private WithEvents TextBox18 As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' With the defaults (GroupByOffice True, UseOffice False), ReportStart still removes the
    ''' office group, so the caller must set both to get office breaks.
    ''' </summary>
    Public UseOffice As Boolean = False
    Public GroupByOffice As Boolean = True
    ''' <summary>
    ''' Checked only in ReportStart; True hides the project column and closes the gap it leaves.
    ''' </summary>
    Public HideProjectName As Boolean = False
    ''' <summary>
    ''' Rows need RealVoucherKey and ProjectFullName columns. Nothing leaves every project cell
    ''' empty.
    ''' </summary>
    Public dvProjects As DataView
    ''' <summary>
    ''' Days1 to Days3 only label the four bucket headings.
    ''' </summary>
    Public Days1 As Int32
    Public Days2 As Int32
    Public Days3 As Int32

    ''' <summary>
    ''' Heading over the auto number column. ReportStart replaces its text with a three-line heading
    ''' when AutoNbrVisible is False.
    ''' </summary>
    Private WithEvents txtUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Bound to VoucherID by the designer. ReportStart rebinds it to BilledToPaidBy when
    ''' AutoNbrVisible is False.
    ''' </summary>
    Private WithEvents nbrUniqueAutoNbr As GrapeCity.ActiveReports.SectionReportModel.TextBox
    ''' <summary>
    ''' Set before the report runs; it switches the detail cells between no wrap with fixed number
    ''' formats and word wrap.
    ''' </summary>
    Public notToWrap As Boolean
    ''' <summary>
    ''' False turns the auto number column into the billed-to and paid-by column.
    ''' </summary>
    Public AutoNbrVisible As Boolean


#Region " ActiveReports Designer generated code "
    Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
    Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
    ''' <summary>
    ''' Breaks on OfficeName, keeps its header with the first detail row, and repeats on each page.
    ''' ReportStart may clear its DataField to remove the office level entirely.
    ''' </summary>
    Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
    Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
    Private WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
    Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
    Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
#End Region

    Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
    ''' <summary>
    ''' The four bucket headings have no designer text; ReportStart builds them from Days1 to Days3.
    ''' </summary>
    Private txtSecondPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtFirstPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtFourthPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtThirdPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Bound to OfficeName; GroupFooter1_Format copies its text into the office totals label.
    ''' </summary>
    Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Shows InvoiceNumber under the Reference heading.
    ''' </summary>
    Private txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Despite its name, this is the DueDate column, and it is the only date column whose wrap mode
    ''' Detail_Format switches.
    ''' </summary>
    Private txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The Days column, centred under the Days Old heading.
    ''' </summary>
    Private txtLaborGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The NetAmount cell under Amount Open, summed in every footer and in the grand total.
    ''' </summary>
    Private txtUnbilledExpensesCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Period1, Period2 and Period3 cells line up under the second, third and fourth bucket
    ''' headings at 8.59, 9.35 and 10.11.
    ''' </summary>
    Private txtUnbilledExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' InvoiceDate cell under the Invoice Date heading.
    ''' </summary>
    Public TranDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The Type cell, the leftmost detail column.
    ''' </summary>
    Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Period0 cell, under the first bucket heading at 7.83.
    ''' </summary>
    Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Account manager subtotals. They sum over GroupHeader2 and are hidden with that group when
    ''' AEView is False.
    ''' </summary>
    Private NetAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Period01 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Period11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Period21 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private Period31 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Office subtotals. They sum over GroupHeader1 and are hidden when the office group is removed
    ''' or AEView is set.
    ''' </summary>
    Private txtUnbilledExpensesGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtUnbilledExpensesCostGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalCostGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalGrossGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtGF1Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' Grand totals in the report footer, hidden when AEView is set.
    ''' </summary>
    Private txtUnbilledExpensesGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtUnbilledExpensesCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private txtTotalGrossGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    ''' <summary>
    ''' The "Grand Total" label. It spans from 0.978 to the Amount Open column at 6.924, so
    ''' ReportStart narrows it rather than moving it.
    ''' </summary>
    Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
    Private WithEvents txtGF2Label As GrapeCity.ActiveReports.SectionReportModel.TextBox

    ''' <summary>
    ''' Calls InitializeComponent before loadLanguage, so every control named as a key in the
    ''' language table already exists when the table is applied.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        loadLanguage("{'txtTotalGrossGT':{},'txtTotalCostGF1':{},'S_34868':{'FR':'Facturé à','stringKey':34868,'text':'Billed To','ES':'Facturado a','DE':'Billed To'},'S_34869':{'FR':'Payé par','stringKey':34869,'text':'Paid By','ES':'Pagado por','DE':'Bezahlt von'},'TranDate':{},'nbrUniqueAutoNbr':{},'txtTotalGrossGF1':{},'S_34873':{'FR':'Sur','stringKey':34873,'text':'Over','ES':'Sobre','DE':'Über'},'Period01':{},'txtTotalCost':{},'TextBox1':{},'TextBox2':{},'txtSecondPeriod':{},'TextBox3':{'FR':'Type','stringKey':33632,'text':'Type','ES':'Tipo','DE':'Typ'},'txtThirdPeriod':{},'txtFourthPeriod':{},'txtUnbilledExpenses':{},'NetAmount1':{},'S_34871':{'FR':'Jours','stringKey':34871,'text':'Days','ES':'Días','DE':'Tage'},'TextBox6':{},'TextBox18':{},'TextBox7':{},'txtUniqueAutoNbr':{'FR':'Numéro auto unique','stringKey':33633,'text':'Unique Auto Number','ES':'Número automático único','DE':'Eindeutige Autonummer'},'txtGF1Label':{},'TextBox15':{},'TextBox16':{},'TextBox17':{},'TextBox10':{'FR':'Projet','stringKey':33634,'text':'Project','ES':'Proyecto','DE':'Projekt'},'txtUnbilledExpensesCostGF1':{},'TextBox13':{},'txtLaborGross':{},'txtUnbilledExpensesGT':{},'txtUnbilledExpensesCostGT':{},'txtFirstPeriod':{},'TextBox4':{'FR':'Montant ouvert','stringKey':33635,'text':'Amount Open','ES':'Importe abierto','DE':'Betrag offen'},'txtDetail':{},'txtGF2Label':{},'TextBox14':{},'txtHeader1':{},'TextBox5':{},'txtTotalGross':{},'txtUnbilledExpensesCost':{},'Period21':{},'Period11':{},'Field15':{'FR':'Jours vieux','stringKey':33636,'text':'Days Old','ES':'Días De Edad','DE':'Days Old'},'Field17':{'FR':'Date d’échéance','stringKey':33637,'text':'Due Date','ES':'Fecha de vencimiento','DE':'Fälligkeitsdatum'},'Field16':{'FR':'Date de la facture','stringKey':33638,'text':'Invoice Date','ES':'Fecha de la factura','DE':'Rechnungsdatum'},'S_35804':{'FR':'Comptes payables vieillissement','stringKey':35804,'text':'Accounts Payable Aging\'), GLCompanyLogo:=msGLCompanyLogo)\r\n\r\n            txtUniqueAutoNbr.Visible = True  \' AutoNbrVisible\r\n            nbrUniqueAutoNbr.Visible = True  \' AutoNbrVisible\r\n            If Not AutoNbrVisible Then\r\n                txtUniqueAutoNbr.Text = localize(\'','ES':'Envejecimiento de las cuentas por pagar','DE':'Konten Zahlbarende Alterung'},'Field13':{'FR':'Référence','stringKey':33639,'text':'Reference','ES':'Referencia','DE':'Verweis'},'txtTotalCostGT':{},'txtHeader2':{},'txtActualHours':{},'Period31':{},'S_34872':{'FR':'À','stringKey':34872,'text':'to','ES':'Para','DE':'An'},'TextBox9':{'FR':'Date d’affichage','stringKey':33640,'text':'Posting Date','ES':'Fecha de contabilización','DE':'Buchungsdatum'},'S_34870':{'FR':'Client','stringKey':34870,'text':'Client','ES':'Cliente','DE':'Kunde'},'Field55':{'FR':'Grand Total','stringKey':33641,'text':'Grand Total','ES':'Grand Total','DE':'Gesamtsumme'},'txtGF3Label':{},'txtUnbilledExpensesGF1':{},'S_34874':{'FR':'Totals pour ','stringKey':34874,'text':'Totals for ','ES':'Totales para ','DE':'Summen für '},'txtHeader3':{}}")
    End Sub

    Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(rptAPAging))
        Dim OleDBDataSource1 As Global.GrapeCity.ActiveReports.Data.OleDBDataSource = New Global.GrapeCity.ActiveReports.Data.OleDBDataSource()
        Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
        Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtLaborGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledExpensesCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TranDate = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox18 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.nbrUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader()
        Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter()
        Me.txtUnbilledExpensesGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledExpensesCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalCostGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalGrossGT = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field55 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader()
        Me.txtSecondPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFirstPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtFourthPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtThirdPeriod = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Field17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox9 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox10 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUniqueAutoNbr = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter()
        Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtUnbilledExpensesGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtUnbilledExpensesCostGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalCostGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtTotalGrossGF1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF1Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.NetAmount1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Period01 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Period11 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Period21 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.Period31 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.txtGF2Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupHeader3 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader()
        Me.txtHeader3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.GroupFooter3 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter()
        Me.txtGF3Label = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        Me.TextBox17 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtLaborGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TranDate, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nbrUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCostGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGrossGT, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtSecondPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFirstPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtFourthPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtThirdPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtUnbilledExpensesCostGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalCostGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtTotalGrossGF1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF1Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NetAmount1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Period01, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Period11, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Period21, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.Period31, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF2Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.txtGF3Label, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
        '
        'Detail
        '
        Me.Detail.CanShrink = True
        Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetail, Me.txtActualHours, Me.txtLaborGross, Me.txtUnbilledExpensesCost, Me.txtUnbilledExpenses, Me.txtTotalCost, Me.txtTotalGross, Me.TranDate, Me.TextBox2, Me.TextBox5, Me.TextBox1, Me.TextBox18, Me.nbrUniqueAutoNbr})
        Me.Detail.Height = 0.157!
        Me.Detail.Name = "Detail"
        '
        'txtDetail
        '
        Me.txtDetail.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.txtDetail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtDetail.DataField = "InvoiceNumber"
        Me.txtDetail.Height = 0.125!
        Me.txtDetail.Left = 0.622!
        Me.txtDetail.Name = "txtDetail"
        Me.txtDetail.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtDetail.Tag = "detail"
        Me.txtDetail.Text = Nothing
        Me.txtDetail.Top = 0.0!
        Me.txtDetail.Width = 0.71!
        '
        'txtActualHours
        '
        Me.txtActualHours.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtActualHours.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtActualHours.DataField = "DueDate"
        Me.txtActualHours.Height = 0.125!
        Me.txtActualHours.Left = 2.002!
        Me.txtActualHours.Name = "txtActualHours"
        Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
        Me.txtActualHours.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.txtActualHours.Tag = "detail"
        Me.txtActualHours.Text = Nothing
        Me.txtActualHours.Top = 0.0!
        Me.txtActualHours.Width = 0.6719999!
        '
        'txtLaborGross
        '
        Me.txtLaborGross.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtLaborGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtLaborGross.DataField = "Days"
        Me.txtLaborGross.Height = 0.125!
        Me.txtLaborGross.Left = 6.284!
        Me.txtLaborGross.Name = "txtLaborGross"
        Me.txtLaborGross.OutputFormat = resources.GetString("txtLaborGross.OutputFormat")
        Me.txtLaborGross.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.txtLaborGross.Tag = "detail"
        Me.txtLaborGross.Text = Nothing
        Me.txtLaborGross.Top = 3.72529E-09!
        Me.txtLaborGross.Width = 0.6399998!
        '
        'txtUnbilledExpensesCost
        '
        Me.txtUnbilledExpensesCost.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUnbilledExpensesCost.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesCost.DataField = "NetAmount"
        Me.txtUnbilledExpensesCost.Height = 0.125!
        Me.txtUnbilledExpensesCost.Left = 6.924!
        Me.txtUnbilledExpensesCost.Name = "txtUnbilledExpensesCost"
        Me.txtUnbilledExpensesCost.OutputFormat = resources.GetString("txtUnbilledExpensesCost.OutputFormat")
        Me.txtUnbilledExpensesCost.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpensesCost.Tag = "detail"
        Me.txtUnbilledExpensesCost.Text = Nothing
        Me.txtUnbilledExpensesCost.Top = 3.72529E-09!
        Me.txtUnbilledExpensesCost.Width = 0.9060003!
        '
        'txtUnbilledExpenses
        '
        Me.txtUnbilledExpenses.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtUnbilledExpenses.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpenses.DataField = "Period1"
        Me.txtUnbilledExpenses.Height = 0.125!
        Me.txtUnbilledExpenses.Left = 8.589998!
        Me.txtUnbilledExpenses.Name = "txtUnbilledExpenses"
        Me.txtUnbilledExpenses.OutputFormat = resources.GetString("txtUnbilledExpenses.OutputFormat")
        Me.txtUnbilledExpenses.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpenses.Tag = "detail"
        Me.txtUnbilledExpenses.Text = Nothing
        Me.txtUnbilledExpenses.Top = 3.72529E-09!
        Me.txtUnbilledExpenses.Width = 0.756!
        '
        'txtTotalCost
        '
        Me.txtTotalCost.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtTotalCost.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalCost.DataField = "Period2"
        Me.txtTotalCost.Height = 0.125!
        Me.txtTotalCost.Left = 9.35!
        Me.txtTotalCost.Name = "txtTotalCost"
        Me.txtTotalCost.OutputFormat = resources.GetString("txtTotalCost.OutputFormat")
        Me.txtTotalCost.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalCost.Tag = "detail"
        Me.txtTotalCost.Text = Nothing
        Me.txtTotalCost.Top = 3.72529E-09!
        Me.txtTotalCost.Width = 0.76!
        '
        'txtTotalGross
        '
        Me.txtTotalGross.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.txtTotalGross.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGross.DataField = "Period3"
        Me.txtTotalGross.Height = 0.125!
        Me.txtTotalGross.Left = 10.11!
        Me.txtTotalGross.Name = "txtTotalGross"
        Me.txtTotalGross.OutputFormat = resources.GetString("txtTotalGross.OutputFormat")
        Me.txtTotalGross.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.txtTotalGross.Tag = "detail"
        Me.txtTotalGross.Text = Nothing
        Me.txtTotalGross.Top = 3.72529E-09!
        Me.txtTotalGross.Width = 0.76!
        '
        'TranDate
        '
        Me.TranDate.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TranDate.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TranDate.DataField = "InvoiceDate"
        Me.TranDate.Height = 0.125!
        Me.TranDate.Left = 1.332!
        Me.TranDate.Name = "TranDate"
        Me.TranDate.OutputFormat = resources.GetString("TranDate.OutputFormat")
        Me.TranDate.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TranDate.Tag = "detail"
        Me.TranDate.Text = Nothing
        Me.TranDate.Top = 0.0!
        Me.TranDate.Width = 0.67!
        '
        'TextBox2
        '
        Me.TextBox2.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.TextBox2.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox2.DataField = "Type"
        Me.TextBox2.Height = 0.125!
        Me.TextBox2.Left = 0.028!
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox2.Tag = "detail"
        Me.TextBox2.Text = Nothing
        Me.TextBox2.Top = 0.0!
        Me.TextBox2.Width = 0.59375!
        '
        'TextBox5
        '
        Me.TextBox5.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox5.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox5.DataField = "Period0"
        Me.TextBox5.Height = 0.125!
        Me.TextBox5.Left = 7.83!
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
        Me.TextBox5.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
        Me.TextBox5.Tag = "detail"
        Me.TextBox5.Text = Nothing
        Me.TextBox5.Top = 3.72529E-09!
        Me.TextBox5.Width = 0.76!
        '
        'TextBox1
        '
        Me.TextBox1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox1.DataField = "PostingDate"
        Me.TextBox1.Height = 0.125!
        Me.TextBox1.Left = 2.674!
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.OutputFormat = resources.GetString("TextBox1.OutputFormat")
        Me.TextBox1.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox1.Tag = "detail"
        Me.TextBox1.Text = Nothing
        Me.TextBox1.Top = 0.0!
        Me.TextBox1.Width = 0.6720001!
        '
        'TextBox18
        '
        Me.TextBox18.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.TextBox18.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox18.Height = 0.125!
        Me.TextBox18.Left = 3.346!
        Me.TextBox18.Name = "TextBox18"
        Me.TextBox18.OutputFormat = resources.GetString("TextBox18.OutputFormat")
        Me.TextBox18.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
        Me.TextBox18.Tag = "detail"
        Me.TextBox18.Text = Nothing
        Me.TextBox18.Top = 0.0!
        Me.TextBox18.Width = 1.96!
        '
        'nbrUniqueAutoNbr
        '
        Me.nbrUniqueAutoNbr.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.nbrUniqueAutoNbr.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.nbrUniqueAutoNbr.DataField = "VoucherID"
        Me.nbrUniqueAutoNbr.Height = 0.125!
        Me.nbrUniqueAutoNbr.Left = 5.306!
        Me.nbrUniqueAutoNbr.Name = "nbrUniqueAutoNbr"
        Me.nbrUniqueAutoNbr.OutputFormat = resources.GetString("nbrUniqueAutoNbr.OutputFormat")
        Me.nbrUniqueAutoNbr.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
        Me.nbrUniqueAutoNbr.Tag = "detail"
        Me.nbrUniqueAutoNbr.Text = Nothing
        Me.nbrUniqueAutoNbr.Top = 0.0!
        Me.nbrUniqueAutoNbr.Width = 0.9779997!
        '
        'ReportHeader
        '
        Me.ReportHeader.Height = 0.0!
        Me.ReportHeader.Name = "ReportHeader"
        '
        'ReportFooter
        '
        Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtUnbilledExpensesGT, Me.txtUnbilledExpensesCostGT, Me.txtTotalCostGT, Me.txtTotalGrossGT, Me.Field55, Me.TextBox7})
        Me.ReportFooter.Name = "ReportFooter"
        Me.ReportFooter.Tag = "grandtotal"
        '
        'txtUnbilledExpensesGT
        '
        Me.txtUnbilledExpensesGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtUnbilledExpensesGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesGT.DataField = "Period1"
        Me.txtUnbilledExpensesGT.Height = 0.125!
        Me.txtUnbilledExpensesGT.Left = 8.589998!
        Me.txtUnbilledExpensesGT.Name = "txtUnbilledExpensesGT"
        Me.txtUnbilledExpensesGT.OutputFormat = resources.GetString("txtUnbilledExpensesGT.OutputFormat")
        Me.txtUnbilledExpensesGT.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpensesGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtUnbilledExpensesGT.Tag = ""
        Me.txtUnbilledExpensesGT.Text = Nothing
        Me.txtUnbilledExpensesGT.Top = 3.72529E-09!
        Me.txtUnbilledExpensesGT.Width = 0.76!
        '
        'txtUnbilledExpensesCostGT
        '
        Me.txtUnbilledExpensesCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtUnbilledExpensesCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesCostGT.DataField = "NetAmount"
        Me.txtUnbilledExpensesCostGT.Height = 0.125!
        Me.txtUnbilledExpensesCostGT.Left = 6.924!
        Me.txtUnbilledExpensesCostGT.Name = "txtUnbilledExpensesCostGT"
        Me.txtUnbilledExpensesCostGT.OutputFormat = resources.GetString("txtUnbilledExpensesCostGT.OutputFormat")
        Me.txtUnbilledExpensesCostGT.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpensesCostGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtUnbilledExpensesCostGT.Tag = ""
        Me.txtUnbilledExpensesCostGT.Text = Nothing
        Me.txtUnbilledExpensesCostGT.Top = 3.72529E-09!
        Me.txtUnbilledExpensesCostGT.Width = 0.90625!
        '
        'txtTotalCostGT
        '
        Me.txtTotalCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalCostGT.DataField = "Period2"
        Me.txtTotalCostGT.Height = 0.125!
        Me.txtTotalCostGT.Left = 9.35!
        Me.txtTotalCostGT.Name = "txtTotalCostGT"
        Me.txtTotalCostGT.OutputFormat = resources.GetString("txtTotalCostGT.OutputFormat")
        Me.txtTotalCostGT.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtTotalCostGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTotalCostGT.Tag = ""
        Me.txtTotalCostGT.Text = Nothing
        Me.txtTotalCostGT.Top = 3.72529E-09!
        Me.txtTotalCostGT.Width = 0.76!
        '
        'txtTotalGrossGT
        '
        Me.txtTotalGrossGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.txtTotalGrossGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGrossGT.DataField = "Period3"
        Me.txtTotalGrossGT.Height = 0.125!
        Me.txtTotalGrossGT.Left = 10.11!
        Me.txtTotalGrossGT.Name = "txtTotalGrossGT"
        Me.txtTotalGrossGT.OutputFormat = resources.GetString("txtTotalGrossGT.OutputFormat")
        Me.txtTotalGrossGT.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.txtTotalGrossGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.txtTotalGrossGT.Tag = ""
        Me.txtTotalGrossGT.Text = Nothing
        Me.txtTotalGrossGT.Top = 3.72529E-09!
        Me.txtTotalGrossGT.Width = 0.76!
        '
        'Field55
        '
        Me.Field55.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(128, Byte), Integer))
        Me.Field55.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field55.Height = 0.125!
        Me.Field55.Left = 0.9780002!
        Me.Field55.Name = "Field55"
        Me.Field55.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.Field55.Tag = ""
        Me.Field55.Text = "Grand Total"
        Me.Field55.Top = 3.72529E-09!
        Me.Field55.Width = 5.946!
        '
        'TextBox7
        '
        Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
        Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox7.DataField = "Period0"
        Me.TextBox7.Height = 0.125!
        Me.TextBox7.Left = 7.83!
        Me.TextBox7.Name = "TextBox7"
        Me.TextBox7.OutputFormat = resources.GetString("TextBox7.OutputFormat")
        Me.TextBox7.Style = "font-size: 7pt; font-weight: normal; text-align: right; ddo-char-set: 1"
        Me.TextBox7.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
        Me.TextBox7.Tag = ""
        Me.TextBox7.Text = Nothing
        Me.TextBox7.Top = 3.72529E-09!
        Me.TextBox7.Width = 0.76!
        '
        'PageHeader
        '
        Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSecondPeriod, Me.txtFirstPeriod, Me.txtFourthPeriod, Me.txtThirdPeriod, Me.Field13, Me.Field15, Me.Field16, Me.Field17, Me.TextBox3, Me.TextBox4, Me.TextBox9, Me.TextBox10, Me.txtUniqueAutoNbr})
        Me.PageHeader.Height = 0.2166667!
        Me.PageHeader.Name = "PageHeader"
        '
        'txtSecondPeriod
        '
        Me.txtSecondPeriod.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtSecondPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtSecondPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtSecondPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtSecondPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtSecondPeriod.Height = 0.15625!
        Me.txtSecondPeriod.Left = 8.589998!
        Me.txtSecondPeriod.Name = "txtSecondPeriod"
        Me.txtSecondPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtSecondPeriod.Tag = "Heading"
        Me.txtSecondPeriod.Text = Nothing
        Me.txtSecondPeriod.Top = 0.062!
        Me.txtSecondPeriod.Width = 0.76!
        '
        'txtFirstPeriod
        '
        Me.txtFirstPeriod.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFirstPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFirstPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFirstPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFirstPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFirstPeriod.Height = 0.15625!
        Me.txtFirstPeriod.Left = 7.83!
        Me.txtFirstPeriod.Name = "txtFirstPeriod"
        Me.txtFirstPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtFirstPeriod.Tag = "Heading"
        Me.txtFirstPeriod.Text = Nothing
        Me.txtFirstPeriod.Top = 0.062!
        Me.txtFirstPeriod.Width = 0.76!
        '
        'txtFourthPeriod
        '
        Me.txtFourthPeriod.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFourthPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFourthPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFourthPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtFourthPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtFourthPeriod.Height = 0.15625!
        Me.txtFourthPeriod.Left = 10.11!
        Me.txtFourthPeriod.Name = "txtFourthPeriod"
        Me.txtFourthPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtFourthPeriod.Tag = "Heading"
        Me.txtFourthPeriod.Text = Nothing
        Me.txtFourthPeriod.Top = 0.062!
        Me.txtFourthPeriod.Width = 0.76!
        '
        'txtThirdPeriod
        '
        Me.txtThirdPeriod.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtThirdPeriod.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtThirdPeriod.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtThirdPeriod.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtThirdPeriod.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtThirdPeriod.Height = 0.15625!
        Me.txtThirdPeriod.Left = 9.35!
        Me.txtThirdPeriod.Name = "txtThirdPeriod"
        Me.txtThirdPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtThirdPeriod.Tag = "Heading"
        Me.txtThirdPeriod.Text = Nothing
        Me.txtThirdPeriod.Top = 0.062!
        Me.txtThirdPeriod.Width = 0.76!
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
        Me.Field13.Left = 0.6217499!
        Me.Field13.Name = "Field13"
        Me.Field13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.Field13.Tag = "Heading"
        Me.Field13.Text = "Reference"
        Me.Field13.Top = 0.059!
        Me.Field13.Width = 0.71!
        '
        'Field15
        '
        Me.Field15.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field15.Height = 0.156!
        Me.Field15.Left = 6.284!
        Me.Field15.Name = "Field15"
        Me.Field15.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.Field15.Tag = "Heading"
        Me.Field15.Text = "Days Old"
        Me.Field15.Top = 0.062!
        Me.Field15.Width = 0.64!
        '
        'Field16
        '
        Me.Field16.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field16.Height = 0.15625!
        Me.Field16.Left = 1.332!
        Me.Field16.Name = "Field16"
        Me.Field16.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.Field16.Tag = "Heading"
        Me.Field16.Text = "Invoice Date"
        Me.Field16.Top = 0.06200001!
        Me.Field16.Width = 0.67!
        '
        'Field17
        '
        Me.Field17.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field17.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field17.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field17.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.Field17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Field17.Height = 0.15625!
        Me.Field17.Left = 2.002!
        Me.Field17.Name = "Field17"
        Me.Field17.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.Field17.Tag = "Heading"
        Me.Field17.Text = "Due Date"
        Me.Field17.Top = 0.062!
        Me.Field17.Width = 0.671875!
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
        Me.TextBox3.Left = 0.028!
        Me.TextBox3.Name = "TextBox3"
        Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.TextBox3.Tag = "Heading"
        Me.TextBox3.Text = "Type"
        Me.TextBox3.Top = 0.059!
        Me.TextBox3.Width = 0.59375!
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
        Me.TextBox4.Left = 6.924!
        Me.TextBox4.Name = "TextBox4"
        Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.TextBox4.Tag = "Heading"
        Me.TextBox4.Text = "Amount Open"
        Me.TextBox4.Top = 0.062!
        Me.TextBox4.Width = 0.90625!
        '
        'TextBox9
        '
        Me.TextBox9.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.TextBox9.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox9.Height = 0.15625!
        Me.TextBox9.Left = 2.674!
        Me.TextBox9.Name = "TextBox9"
        Me.TextBox9.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.TextBox9.Tag = "Heading"
        Me.TextBox9.Text = "Posting Date"
        Me.TextBox9.Top = 0.062!
        Me.TextBox9.Width = 0.671875!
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
        Me.TextBox10.Height = 0.153!
        Me.TextBox10.Left = 3.346!
        Me.TextBox10.Name = "TextBox10"
        Me.TextBox10.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.TextBox10.Tag = "Heading"
        Me.TextBox10.Text = "Project"
        Me.TextBox10.Top = 0.062!
        Me.TextBox10.Width = 1.96!
        '
        'txtUniqueAutoNbr
        '
        Me.txtUniqueAutoNbr.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.txtUniqueAutoNbr.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUniqueAutoNbr.Height = 0.15625!
        Me.txtUniqueAutoNbr.Left = 5.306!
        Me.txtUniqueAutoNbr.Name = "txtUniqueAutoNbr"
        Me.txtUniqueAutoNbr.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-al" &
    "ign: middle; ddo-char-set: 1"
        Me.txtUniqueAutoNbr.Tag = "Heading"
        Me.txtUniqueAutoNbr.Text = "Unique Auto Number"
        Me.txtUniqueAutoNbr.Top = 0.062!
        Me.txtUniqueAutoNbr.Width = 0.9780002!
        '
        'PageFooter
        '
        Me.PageFooter.Height = 0.01041667!
        Me.PageFooter.Name = "PageFooter"
        '
        'GroupHeader1
        '
        Me.GroupHeader1.CanShrink = True
        Me.GroupHeader1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader1})
        Me.GroupHeader1.DataField = "OfficeName"
        Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
        Me.GroupHeader1.Height = 0.1875!
        Me.GroupHeader1.KeepTogether = True
        Me.GroupHeader1.Name = "GroupHeader1"
        Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
        '
        'txtHeader1
        '
        Me.txtHeader1.DataField = "OfficeName"
        Me.txtHeader1.Height = 0.15625!
        Me.txtHeader1.Left = 0.0!
        Me.txtHeader1.Name = "txtHeader1"
        Me.txtHeader1.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; dd" &
    "o-char-set: 1"
        Me.txtHeader1.Text = Nothing
        Me.txtHeader1.Top = 0.0!
        Me.txtHeader1.Width = 10.87!
        '
        'GroupFooter1
        '
        Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtUnbilledExpensesGF1, Me.txtUnbilledExpensesCostGF1, Me.txtTotalCostGF1, Me.txtTotalGrossGF1, Me.TextBox6, Me.txtGF1Label})
        Me.GroupFooter1.Height = 0.1763889!
        Me.GroupFooter1.Name = "GroupFooter1"
        '
        'txtUnbilledExpensesGF1
        '
        Me.txtUnbilledExpensesGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesGF1.DataField = "Period1"
        Me.txtUnbilledExpensesGF1.Height = 0.125!
        Me.txtUnbilledExpensesGF1.Left = 8.589998!
        Me.txtUnbilledExpensesGF1.Name = "txtUnbilledExpensesGF1"
        Me.txtUnbilledExpensesGF1.OutputFormat = resources.GetString("txtUnbilledExpensesGF1.OutputFormat")
        Me.txtUnbilledExpensesGF1.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpensesGF1.SummaryGroup = "GroupHeader1"
        Me.txtUnbilledExpensesGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesGF1.Text = Nothing
        Me.txtUnbilledExpensesGF1.Top = 3.72529E-09!
        Me.txtUnbilledExpensesGF1.Width = 0.76!
        '
        'txtUnbilledExpensesCostGF1
        '
        Me.txtUnbilledExpensesCostGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtUnbilledExpensesCostGF1.DataField = "NetAmount"
        Me.txtUnbilledExpensesCostGF1.Height = 0.125!
        Me.txtUnbilledExpensesCostGF1.Left = 6.924!
        Me.txtUnbilledExpensesCostGF1.Name = "txtUnbilledExpensesCostGF1"
        Me.txtUnbilledExpensesCostGF1.OutputFormat = resources.GetString("txtUnbilledExpensesCostGF1.OutputFormat")
        Me.txtUnbilledExpensesCostGF1.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtUnbilledExpensesCostGF1.SummaryGroup = "GroupHeader1"
        Me.txtUnbilledExpensesCostGF1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.txtUnbilledExpensesCostGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtUnbilledExpensesCostGF1.Text = Nothing
        Me.txtUnbilledExpensesCostGF1.Top = 3.72529E-09!
        Me.txtUnbilledExpensesCostGF1.Width = 0.906!
        '
        'txtTotalCostGF1
        '
        Me.txtTotalCostGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalCostGF1.DataField = "Period2"
        Me.txtTotalCostGF1.Height = 0.125!
        Me.txtTotalCostGF1.Left = 9.35!
        Me.txtTotalCostGF1.Name = "txtTotalCostGF1"
        Me.txtTotalCostGF1.OutputFormat = resources.GetString("txtTotalCostGF1.OutputFormat")
        Me.txtTotalCostGF1.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtTotalCostGF1.SummaryGroup = "GroupHeader1"
        Me.txtTotalCostGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalCostGF1.Text = Nothing
        Me.txtTotalCostGF1.Top = 3.72529E-09!
        Me.txtTotalCostGF1.Width = 0.76!
        '
        'txtTotalGrossGF1
        '
        Me.txtTotalGrossGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.txtTotalGrossGF1.DataField = "Period3"
        Me.txtTotalGrossGF1.Height = 0.125!
        Me.txtTotalGrossGF1.Left = 10.11!
        Me.txtTotalGrossGF1.Name = "txtTotalGrossGF1"
        Me.txtTotalGrossGF1.OutputFormat = resources.GetString("txtTotalGrossGF1.OutputFormat")
        Me.txtTotalGrossGF1.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.txtTotalGrossGF1.SummaryGroup = "GroupHeader1"
        Me.txtTotalGrossGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.txtTotalGrossGF1.Text = Nothing
        Me.txtTotalGrossGF1.Top = 3.72529E-09!
        Me.txtTotalGrossGF1.Width = 0.76!
        '
        'TextBox6
        '
        Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox6.DataField = "Period0"
        Me.TextBox6.Height = 0.125!
        Me.TextBox6.Left = 7.83!
        Me.TextBox6.Name = "TextBox6"
        Me.TextBox6.OutputFormat = resources.GetString("TextBox6.OutputFormat")
        Me.TextBox6.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox6.SummaryGroup = "GroupHeader1"
        Me.TextBox6.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.TextBox6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox6.Text = Nothing
        Me.TextBox6.Top = 3.72529E-09!
        Me.TextBox6.Width = 0.76!
        '
        'txtGF1Label
        '
        Me.txtGF1Label.Height = 0.125!
        Me.txtGF1Label.Left = 0.125!
        Me.txtGF1Label.Name = "txtGF1Label"
        Me.txtGF1Label.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
    "o-char-set: 1"
        Me.txtGF1Label.Text = Nothing
        Me.txtGF1Label.Top = 0.0!
        Me.txtGF1Label.Width = 6.799!
        '
        'GroupHeader2
        '
        Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
        Me.GroupHeader2.DataField = "AccountManagerName"
        Me.GroupHeader2.Height = 0.18025!
        Me.GroupHeader2.Name = "GroupHeader2"
        '
        'txtHeader2
        '
        Me.txtHeader2.DataField = "AccountManagerName"
        Me.txtHeader2.Height = 0.15625!
        Me.txtHeader2.Left = 0.028!
        Me.txtHeader2.Name = "txtHeader2"
        Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; dd" &
    "o-char-set: 1"
        Me.txtHeader2.Text = Nothing
        Me.txtHeader2.Top = 0.024!
        Me.txtHeader2.Width = 10.842!
        '
        'GroupFooter2
        '
        Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.NetAmount1, Me.Period01, Me.Period11, Me.Period21, Me.Period31, Me.txtGF2Label})
        Me.GroupFooter2.Height = 0.1979167!
        Me.GroupFooter2.Name = "GroupFooter2"
        '
        'NetAmount1
        '
        Me.NetAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.NetAmount1.DataField = "NetAmount"
        Me.NetAmount1.Height = 0.125!
        Me.NetAmount1.Left = 6.924!
        Me.NetAmount1.Name = "NetAmount1"
        Me.NetAmount1.OutputFormat = resources.GetString("NetAmount1.OutputFormat")
        Me.NetAmount1.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.NetAmount1.SummaryGroup = "GroupHeader2"
        Me.NetAmount1.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.NetAmount1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.NetAmount1.Text = Nothing
        Me.NetAmount1.Top = 3.72529E-09!
        Me.NetAmount1.Width = 0.906!
        '
        'Period01
        '
        Me.Period01.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Period01.DataField = "Period0"
        Me.Period01.Height = 0.125!
        Me.Period01.Left = 7.83!
        Me.Period01.Name = "Period01"
        Me.Period01.OutputFormat = resources.GetString("Period01.OutputFormat")
        Me.Period01.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Period01.SummaryGroup = "GroupHeader2"
        Me.Period01.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.Group
        Me.Period01.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Period01.Text = Nothing
        Me.Period01.Top = 3.72529E-09!
        Me.Period01.Width = 0.76!
        '
        'Period11
        '
        Me.Period11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Period11.DataField = "Period1"
        Me.Period11.Height = 0.125!
        Me.Period11.Left = 8.589998!
        Me.Period11.Name = "Period11"
        Me.Period11.OutputFormat = resources.GetString("Period11.OutputFormat")
        Me.Period11.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Period11.SummaryGroup = "GroupHeader2"
        Me.Period11.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Period11.Text = Nothing
        Me.Period11.Top = 3.72529E-09!
        Me.Period11.Width = 0.76!
        '
        'Period21
        '
        Me.Period21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Period21.DataField = "Period2"
        Me.Period21.Height = 0.125!
        Me.Period21.Left = 9.35!
        Me.Period21.Name = "Period21"
        Me.Period21.OutputFormat = resources.GetString("Period21.OutputFormat")
        Me.Period21.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Period21.SummaryGroup = "GroupHeader2"
        Me.Period21.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Period21.Text = Nothing
        Me.Period21.Top = 3.72529E-09!
        Me.Period21.Width = 0.76!
        '
        'Period31
        '
        Me.Period31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.Period31.DataField = "Period3"
        Me.Period31.Height = 0.125!
        Me.Period31.Left = 10.11!
        Me.Period31.Name = "Period31"
        Me.Period31.OutputFormat = resources.GetString("Period31.OutputFormat")
        Me.Period31.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.Period31.SummaryGroup = "GroupHeader2"
        Me.Period31.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.Period31.Text = Nothing
        Me.Period31.Top = 3.72529E-09!
        Me.Period31.Width = 0.76!
        '
        'txtGF2Label
        '
        Me.txtGF2Label.Height = 0.125!
        Me.txtGF2Label.Left = 0.125!
        Me.txtGF2Label.Name = "txtGF2Label"
        Me.txtGF2Label.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
    "o-char-set: 1"
        Me.txtGF2Label.Text = Nothing
        Me.txtGF2Label.Top = 0.0!
        Me.txtGF2Label.Width = 6.799!
        '
        'GroupHeader3
        '
        Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader3})
        Me.GroupHeader3.DataField = "VendorID"
        Me.GroupHeader3.Height = 0.1875!
        Me.GroupHeader3.Name = "GroupHeader3"
        '
        'txtHeader3
        '
        Me.txtHeader3.DataField = "VendorFullName"
        Me.txtHeader3.Height = 0.15625!
        Me.txtHeader3.Left = 0.25!
        Me.txtHeader3.Name = "txtHeader3"
        Me.txtHeader3.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; dd" &
    "o-char-set: 1"
        Me.txtHeader3.Text = Nothing
        Me.txtHeader3.Top = 0.0!
        Me.txtHeader3.Width = 10.62!
        '
        'GroupFooter3
        '
        Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF3Label, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox16, Me.TextBox17})
        Me.GroupFooter3.Height = 0.146!
        Me.GroupFooter3.Name = "GroupFooter3"
        '
        'txtGF3Label
        '
        Me.txtGF3Label.Height = 0.125!
        Me.txtGF3Label.Left = 0.125!
        Me.txtGF3Label.Name = "txtGF3Label"
        Me.txtGF3Label.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
    "o-char-set: 1"
        Me.txtGF3Label.SummaryGroup = "GroupHeader3"
        Me.txtGF3Label.Text = Nothing
        Me.txtGF3Label.Top = 0.0!
        Me.txtGF3Label.Width = 6.799!
        '
        'TextBox13
        '
        Me.TextBox13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox13.DataField = "NetAmount"
        Me.TextBox13.Height = 0.125!
        Me.TextBox13.Left = 6.924!
        Me.TextBox13.Name = "TextBox13"
        Me.TextBox13.OutputFormat = resources.GetString("TextBox13.OutputFormat")
        Me.TextBox13.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox13.SummaryGroup = "GroupHeader3"
        Me.TextBox13.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox13.Text = Nothing
        Me.TextBox13.Top = 3.72529E-09!
        Me.TextBox13.Width = 0.906!
        '
        'TextBox14
        '
        Me.TextBox14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox14.DataField = "Period0"
        Me.TextBox14.Height = 0.125!
        Me.TextBox14.Left = 7.83!
        Me.TextBox14.Name = "TextBox14"
        Me.TextBox14.OutputFormat = resources.GetString("TextBox14.OutputFormat")
        Me.TextBox14.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox14.SummaryGroup = "GroupHeader3"
        Me.TextBox14.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox14.Text = Nothing
        Me.TextBox14.Top = 3.72529E-09!
        Me.TextBox14.Width = 0.76!
        '
        'TextBox15
        '
        Me.TextBox15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox15.DataField = "Period1"
        Me.TextBox15.Height = 0.125!
        Me.TextBox15.Left = 8.589998!
        Me.TextBox15.Name = "TextBox15"
        Me.TextBox15.OutputFormat = resources.GetString("TextBox15.OutputFormat")
        Me.TextBox15.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox15.SummaryGroup = "GroupHeader3"
        Me.TextBox15.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox15.Text = Nothing
        Me.TextBox15.Top = 3.72529E-09!
        Me.TextBox15.Width = 0.76!
        '
        'TextBox16
        '
        Me.TextBox16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox16.DataField = "Period2"
        Me.TextBox16.Height = 0.125!
        Me.TextBox16.Left = 9.35!
        Me.TextBox16.Name = "TextBox16"
        Me.TextBox16.OutputFormat = resources.GetString("TextBox16.OutputFormat")
        Me.TextBox16.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox16.SummaryGroup = "GroupHeader3"
        Me.TextBox16.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox16.Text = Nothing
        Me.TextBox16.Top = 3.72529E-09!
        Me.TextBox16.Width = 0.76!
        '
        'TextBox17
        '
        Me.TextBox17.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
        Me.TextBox17.DataField = "Period3"
        Me.TextBox17.Height = 0.125!
        Me.TextBox17.Left = 10.11!
        Me.TextBox17.Name = "TextBox17"
        Me.TextBox17.OutputFormat = resources.GetString("TextBox17.OutputFormat")
        Me.TextBox17.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
        Me.TextBox17.SummaryGroup = "GroupHeader3"
        Me.TextBox17.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
        Me.TextBox17.Text = Nothing
        Me.TextBox17.Top = 3.72529E-09!
        Me.TextBox17.Width = 0.76!
        '
        'rptAPAging
        '
        Me.MasterReport = False
        OleDBDataSource1.ConnectionString = ""
        OleDBDataSource1.SQL = ""
        Me.DataSource = OleDBDataSource1
        Me.PageSettings.DefaultPaperSize = False
        Me.PageSettings.Margins.Bottom = 0.5!
        Me.PageSettings.Margins.Left = 0.5!
        Me.PageSettings.Margins.Right = 0.5!
        Me.PageSettings.Margins.Top = 0.5!
        Me.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
        Me.PageSettings.PaperHeight = 11.0!
        Me.PageSettings.PaperWidth = 8.5!
        Me.PrintWidth = 10.95833!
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
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Arial; font-style: normal; text-decoration: none; font-weight: normal; font-size:" &
            " 10pt; color: Black", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 16pt; font-weight: bold", "Heading1", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-size: 14pt; font-weight: bold; font-style: italic", "Heading2", "Normal"))
        Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-size: 13pt; font-weight: bold", "Heading3", "Normal"))
        CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtLaborGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TranDate, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox18, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nbrUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCostGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCostGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGrossGT, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field55, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox7, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtSecondPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFirstPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtFourthPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtThirdPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Field17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox4, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox9, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox10, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUniqueAutoNbr, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtUnbilledExpensesCostGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalCostGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtTotalGrossGF1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox6, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF1Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NetAmount1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Period01, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Period11, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Period21, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.Period31, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF2Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtHeader3, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.txtGF3Label, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TextBox17, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me, System.ComponentModel.ISupportInitialize).EndInit()
    End Sub

    ''' <summary>
    ''' Runs once before any row is read. Group DataFields, column positions and headings must all
    ''' be settled here, because changing them during detail formatting would not regroup rows
    ''' already read.
    ''' </summary>
    Private Sub rptAPAging_ReportStart(sender As Object, e As EventArgs) Handles MyBase.ReportStart
        ' Gets its title through localize with key 35804 and passes the logo field along, which is
        ' why msGLCompanyLogo must be set first.
        setLayout(Me, localize("|35804|Accounts Payable Aging"), 1, "", 1, Nothing, msGLCompanyLogo)

        txtUniqueAutoNbr.Visible = True
        nbrUniqueAutoNbr.Visible = True
        ' When the auto number is hidden, the same column is reused for BilledToPaidBy under a
        ' three-line heading, so both controls stay visible either way.
        If Not AutoNbrVisible Then
            ' Three localized parts are joined with CR LF so each part sits on its own line inside
            ' the one heading box.
            txtUniqueAutoNbr.Text = localize("|0|Billed To\|") & vbCrLf & localize("|0|Paid By Client\|") & vbCrLf & localize("|0|Marked Billed|")
            ' Only the binding changes; the column keeps the OutputFormat it was given for
            ' VoucherID.
            nbrUniqueAutoNbr.DataField = "BilledToPaidBy"
        End If

        ' This branch runs only in ReportStart, before any section is laid out, so the shifted
        ' positions apply on every page.
        If HideProjectName Then
            TextBox10.Visible = False
            TextBox18.Visible = False
            ' Every control right of the project column moves left by its width, and the labels
            ' that span it shrink by the same amount. With the designer width of 1.96, Days Old
            ' moves from 6.284 to 4.324 and Field55 shrinks from 5.946 to 3.986. A control added
            ' right of 3.346 must be added to this list, or it leaves a gap where the project
            ' column was.
            Dim p As Single = TextBox18.Width
            ' Reference, Type, Invoice Date, Due Date and Posting Date all sit left of 3.346, so
            ' they are not moved.
            nbrUniqueAutoNbr.Left -= p
            txtLaborGross.Left -= p
            txtUnbilledExpensesCost.Left -= p
            TextBox5.Left -= p
            txtUnbilledExpenses.Left -= p
            txtTotalCost.Left -= p
            txtTotalGross.Left -= p
            txtUniqueAutoNbr.Left -= p
            Field15.Left -= p
            TextBox4.Left -= p
            txtFirstPeriod.Left -= p
            txtSecondPeriod.Left -= p
            txtThirdPeriod.Left -= p
            txtFourthPeriod.Left -= p
            ' Shrinking the width keeps the label's right edge on Amount Open. 0.978 + 3.986 =
            ' 4.964, which is 6.924 − 1.96, the moved left of that column.
            Field55.Width -= p
            txtUnbilledExpensesCostGT.Left -= p
            TextBox7.Left -= p
            txtUnbilledExpensesGT.Left -= p
            txtTotalCostGT.Left -= p
            txtTotalGrossGT.Left -= p
            ' Footer labels start at 0.125 and end at 6.924. Narrowing them by p ends them at
            ' 4.964, again meeting the moved Amount Open subtotal.
            txtGF1Label.Width -= p
            txtUnbilledExpensesCostGF1.Left -= p
            TextBox6.Left -= p
            txtUnbilledExpensesGF1.Left -= p
            txtTotalCostGF1.Left -= p
            txtTotalGrossGF1.Left -= p
            ' Same adjustment as the office label, applied to the account manager totals label.
            txtGF2Label.Width -= p
            NetAmount1.Left -= p
            Period01.Left -= p
            Period11.Left -= p
            Period21.Left -= p
            Period31.Left -= p
            ' Same adjustment for the vendor totals label, whose subtotals follow below.
            txtGF3Label.Width -= p
            TextBox13.Left -= p
            TextBox14.Left -= p
            TextBox15.Left -= p
            TextBox16.Left -= p
            TextBox17.Left -= p
        Else
            ' Set explicitly, so the project heading and cell show whatever visibility they had
            ' before ReportStart.
            TextBox10.Visible = True
            TextBox18.Visible = True
        End If

        ' These are heading text only; the amounts come straight from the Period0 to Period3
        ' fields. For example, 30, 60 and 90 give "< 30 Days", "30 to 60 Days", "60 to 90 Days"
        ' and "Over 90 Days".
        txtFirstPeriod.Text = "< " & Days1 & " " & localize("|34871|Days|")
        txtSecondPeriod.Text = Days1 & " " & localize("|34872|to|") & " " & Days2 & " " & localize("|34871|Days|")
        txtThirdPeriod.Text = Days2 & " " & localize("|34872|to|") & " " & Days3 & " " & localize("|34871|Days|")
        ' The last bucket has no upper bound, so its heading uses only Days3.
        txtFourthPeriod.Text = localize("|34873|Over|") & " " & Days3 & " " & localize("|34871|Days|")

        ' The office group shows only when GroupByOffice and UseOffice are both set. Clearing
        ' DataField stops the breaks on OfficeName, so hiding the sections alone is not enough.
        If GroupByOffice Then
            ' Office grouping is kept only on this path when UseOffice is also True; every other
            ' combination falls into one of the two removal blocks.
            If Not UseOffice Then
                GroupHeader1.Visible = False
                GroupFooter1.Visible = False
                GroupHeader1.DataField = ""
            End If
        Else
            GroupHeader1.Visible = False
            GroupFooter1.Visible = False
            GroupHeader1.DataField = ""
        End If

        ' AEView keeps the account manager group and, when AEViewPageBreak is set, starts a new
        ' page after each manager's totals. It also hides the office totals and the grand total.
        ' Without AEView the manager group is removed in the same way as the office group.
        If AEView Then
            If AEViewPageBreak Then
                ' NewPage.After on the manager footer starts a new page after each manager's
                ' totals, including the last manager's.
                GroupFooter2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
            End If
            GroupFooter1.Visible = False
            ReportFooter.Visible = False
        Else
            ' Clearing the DataField removes the manager break, so vendor groups run straight on
            ' under the office level, or under no group at all.
            GroupHeader2.DataField = ""
            GroupHeader2.Visible = False
            GroupFooter2.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Fires as each office footer is formatted, when txtHeader1 still holds that office's name.
    ''' </summary>
    Private Sub GroupFooter1_Format(sender As Object, e As EventArgs) Handles GroupFooter1.Format
        ' The label reads the header's text for the current group, so it always repeats the
        ' heading shown above the rows.
        txtGF1Label.Value = localize("|34874|Totals for |") & txtHeader1.Text
    End Sub

    ''' <summary>
    ''' Same pattern for the account manager level; with AEView False the footer is hidden, so this
    ''' label never prints.
    ''' </summary>
    Private Sub GroupFooter2_Format(sender As Object, e As EventArgs) Handles GroupFooter2.Format
        txtGF2Label.Value = localize("|34874|Totals for |") & txtHeader2.Text
    End Sub

    Private Sub GroupFooter3_Format(sender As Object, e As EventArgs) Handles GroupFooter3.Format
        ' The vendor group breaks on VendorID but the label shows the name, so two vendors with
        ' the same name still get separate totals.
        txtGF3Label.Value = localize("|34874|Totals for |") & txtHeader3.Text
    End Sub

    ''' <summary>
    ''' Runs once per detail row. It rebuilds the project text from scratch and then reapplies the
    ''' wrap settings before the row is rendered.
    ''' </summary>
    Private Sub Detail_Format(sender As Object, e As EventArgs) Handles Detail.Format
        Dim drv As DataRowView
        ' Starts empty for each row, so a row without projects never shows the previous row's
        ' names.
        Dim strProjectName As String = ""
        ' Rows with a key of 0 or below skip the project lookup and print an empty project cell.
        Dim lItemKey As Long = OverrideBlank(Me.Fields!RealVoucherKey.Value, 0, "")
        If lItemKey > 0 Then
            If dvProjects IsNot Nothing Then
                ' This changes the filter on the caller's view for every detail row, and the last
                ' voucher's filter stays set after the report.
                dvProjects.RowFilter = "RealVoucherKey = " & lItemKey
                ' One voucher can have several projects, so their names are stacked one per line.
                ' If the first name is null, the text stays empty and the next name starts without
                ' a leading line break.
                For Each drv In dvProjects
                    ' Len of an empty string is 0, so the first name is taken without a separator.
                    ' A line break is still added before each later name, even when that name is
                    ' empty.
                    If Len(strProjectName) = 0 Then
                        strProjectName = OverrideNull(drv.Item("ProjectFullName"), "")
                    Else
                        strProjectName &= ControlChars.CrLf & OverrideNull(drv.Item("ProjectFullName"), "")
                    End If
                Next
            End If
        End If
        ' The flag is read on every detail row. With it set, amounts use a fixed format in which,
        ' for example, -1234.5 prints as "(1,234.50)". Without it, the formats from the designer
        ' resources are left in place and only the wrapping changes.
        If notToWrap Then
            ' Switches only Type, Project, Due Date and the five amount cells. Reference, Invoice
            ' Date, Posting Date, Days and the auto number column keep their designer wrap mode.
            TextBox2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            TextBox18.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtActualHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtUnbilledExpensesCost.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            ' Two sections: positive values and zero use the first section, so zero prints as
            ' 0.00, and negatives use the parenthesised second section.
            txtUnbilledExpensesCost.OutputFormat = "#,##0.00;(#,##0.00)"
            TextBox5.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            TextBox5.OutputFormat = "#,##0.00;(#,##0.00)"
            txtUnbilledExpenses.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtUnbilledExpenses.OutputFormat = "#,##0.00;(#,##0.00)"
            txtTotalCost.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtTotalCost.OutputFormat = "#,##0.00;(#,##0.00)"
            txtTotalGross.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            txtTotalGross.OutputFormat = "#,##0.00;(#,##0.00)"
        Else
            ' Only the wrap mode is set here, so an OutputFormat set earlier on this same report
            ' instance stays in effect.
            TextBox2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            TextBox18.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            txtActualHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            txtUnbilledExpensesCost.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            TextBox5.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            txtUnbilledExpenses.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            txtTotalCost.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            txtTotalGross.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
        End If
        ' TextBox18 has no DataField, so this line is the only place its text is set.
        TextBox18.Value = strProjectName
    End Sub
End Class


End Namespace
