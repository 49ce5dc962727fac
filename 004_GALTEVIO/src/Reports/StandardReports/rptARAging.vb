' Prints a landscape aging list of open items: one row per item with its amount open and four
' aging buckets (Period0 to Period3), nested under office, a second-level group and client.
' Subtotals in each group footer and grand totals in the report footer come from the report
' engine's SubTotal and GrandTotal summaries on NetAmount and the period fields, so no code here
' adds amounts. The caller sets the public flags, Days1 to Days3, ProjectCol and dvProjects before
' the run. ReportStart reads them once to write the bucket headings, hide and close up the project
' column, hide or rebind groups and pick the project heading. Detail_Format then fills the project
' cell for each row from dvProjects, and each group footer's Format handler builds its "Totals
' for" label from the matching header text.
Namespace Reports.StandardReports
    ''' <summary>
    ''' Aging report with three nested groups (office, then account manager, project manager or
    ''' parent company, then client) above one row per open item. Flags set before the run choose
    ''' which groups show and whether the project column appears.
    ''' </summary>
    Public Class rptARAging
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase
#Region "ActiveReport Designer generated code"
        ''' <summary>
        ''' Breaks on ClientID. ReportStart never hides this group, so the client level and its
        ''' subtotals print whatever the other flags say.
        ''' </summary>
        Public WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Private WithEvents txtHeader3 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Public WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        ''' <summary>
        ''' ReportStart rebinds this label together with the second group's header, but the printed
        ''' text comes from GroupFooter2_Format.
        ''' </summary>
        Private WithEvents txtGF2Label As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents txtGF3Label As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' TextBox12 to TextBox16 hold the client subtotals of NetAmount and Period0 to Period3,
        ''' each summed over GroupHeader3.
        ''' </summary>
        Private WithEvents TextBox12 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox13 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox14 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Its heading is chosen by ProjectCol in ReportStart and hidden together with txtProject.
        ''' </summary>
        Private WithEvents lblProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox19 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents TextBox20 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        ''' <summary>
        ''' Has no DataField, so its content comes only from Detail_Format.
        ''' </summary>
        Private WithEvents txtProject As GrapeCity.ActiveReports.SectionReportModel.TextBox
#End Region

        ''' <summary>
        ''' UseOffice only matters while GroupByOffice is True. Both must be True for the office
        ''' group to print.
        ''' </summary>
        Public UseOffice As Boolean = False
        ''' <summary>
        ''' Only one second-level grouping is used. AEView wins over PMView, which wins over PCView.
        ''' With all three False the second group is hidden.
        ''' </summary>
        Public AEView As Boolean = False
        ''' <summary>
        ''' With AEView True the second group keeps its designer binding to AccountManagerName.
        ''' PMView switches the group to ProjectManagerName.
        ''' </summary>
        Public PMView As Boolean = False
        ''' <summary>
        ''' Switches the second group to ParentCompanyName, but only while AEView and PMView are
        ''' both False.
        ''' </summary>
        Public PCView As Boolean = False
        ''' <summary>
        ''' Defaults to True, so a row linked to several project rows shows one name or the
        ''' "Multiple Projects" text instead of a list.
        ''' </summary>
        Public HideMultiProject As Boolean = True
        ''' <summary>
        ''' Read only in ReportStart, so changing it once the run has started has no effect on the
        ''' layout.
        ''' </summary>
        Public HideProjectName As Boolean = False
        ''' <summary>
        ''' With the defaults (GroupByOffice True, UseOffice False) the office group is still
        ''' hidden, because both flags must be True.
        ''' </summary>
        Public GroupByOffice As Boolean = True
        ''' <summary>
        ''' Days1 to Days3 only build the bucket headings. The amounts come from the Period0 to
        ''' Period3 data fields, so these limits must match the ones used to fill those fields.
        ''' </summary>
        Public Days1 As Integer
        Public Days2 As Integer
        Public Days3 As Integer
        ''' <summary>
        ''' Chooses both the separator for a listed project column (comma or line break) and the
        ''' wrap mode of six detail cells.
        ''' </summary>
        Public notToWrap As Boolean
        ''' <summary>
        ''' Chooses the project-column content: 1 product, 2 division, 3 campaign, any other value
        ''' project. ReportStart and Detail_Format switch on it the same way and must stay in step.
        ''' </summary>
        Public ProjectCol As Integer = 0
        ''' <summary>
        ''' Needs a RealInvoiceKey column plus the name column picked by ProjectCol. Detail_Format
        ''' overwrites its RowFilter on every detail row and leaves the last filter set.
        ''' </summary>
        Public dvProjects As System.Data.DataView
        ''' <summary>
        ''' Passed to setLayout in ReportStart together with the localized title.
        ''' </summary>
        Public msGLCompanyLogo As String = ""
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        ''' <summary>
        ''' Breaks on OfficeName. It repeats on each page and is kept together with its first detail
        ''' row.
        ''' </summary>
        Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Public WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        Private txtSecondPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtFirstPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtFourthPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtThirdPeriod As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field17 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Control names here do not match their content. By DataField, txtActualHours shows
        ''' DueDate, txtLaborGross Days, txtUnbilledExpensesCost NetAmount, TextBox5 Period0,
        ''' txtUnbilledExpenses Period1, txtTotalCost Period2 and txtTotalGross Period3.
        ''' </summary>
        Private txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtLaborGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpensesCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpenses As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalCost As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalGross As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field56 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' NetAmount1 and Period01 to Period31 are the second group's subtotals, summed over
        ''' GroupHeader2.
        ''' </summary>
        Private NetAmount1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Period01 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Period11 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Period21 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Period31 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The GF1 controls and TextBox6 are office subtotals, summed over GroupHeader1.
        ''' </summary>
        Private txtUnbilledExpensesGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpensesCostGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalCostGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalGrossGF1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF1Label As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The GT controls and TextBox7 are grand totals over every detail row. They print even
        ''' when both group levels above the client are hidden.
        ''' </summary>
        Private txtUnbilledExpensesGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtUnbilledExpensesCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalCostGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtTotalGrossGT As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field55 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

        ''' <summary>
        ''' The controls are created before loadLanguage is called with a table keyed by their
        ''' names.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
            ' Translation table keyed by control name. The S_ entries carry the string keys passed
            ' to localize below, so a new localized text needs a matching entry here.
            loadLanguage("{'txtTotalGrossGT':{},'txtTotalCostGF1':{},'txtGF3Label':{},'S_35814':{'text':'AR Aging','DE':'AR Alterung','stringKey':35814,'ES':'Envejecimiento AR','FR':'AR Vieillissement'},'txtProject':{},'S_35815':{'text':'Days','DE':'Tage','stringKey':35815,'ES':'Días','FR':'Jours'},'txtUnbilledExpensesGT':{},'TextBox2':{},'TextBox3':{'FR':'Type','stringKey':33671,'text':'Type','ES':'Tipo','DE':'Typ'},'TextBox7':{},'txtThirdPeriod':{},'lblProject':{'FR':'Projet','stringKey':33672,'text':'Project','ES':'Proyecto','DE':'Projekt'},'txtFourthPeriod':{},'txtUnbilledExpenses':{},'NetAmount1':{},'txtUnbilledExpensesCostGF1':{},'TextBox6':{},'TextBox19':{'FR':'Date d’affichage','stringKey':33673,'text':'Posting Date','ES':'Fecha de contabilización','DE':'Buchungsdatum'},'txtGF1Label':{},'TextBox15':{},'TextBox16':{},'txtUnbilledExpensesGF1':{},'txtDetail':{},'TextBox20':{},'TextBox13':{},'txtLaborGross':{},'S_35820':{'text':'Totals for ','DE':'Summen für ','stringKey':35820,'ES':'Totales para ','FR':'Totaux pour '},'txtUnbilledExpensesCostGT':{},'txtFirstPeriod':{},'TextBox4':{'FR':'Montant ouvert','stringKey':33674,'text':'Amount Open','ES':'Importe abierto','DE':'Betrag offen'},'S_35818':{'text':'Product','DE':'Produkt','stringKey':35818,'ES':'Producto','FR':'Produit'},'TextBox12':{},'txtGF2Label':{},'TextBox14':{},'txtHeader1':{},'TextBox5':{},'txtTotalGross':{},'txtUnbilledExpensesCost':{},'Period21':{},'Period11':{},'Field15':{'FR':'Jours vieux','stringKey':33675,'text':'Days Old','ES':'Días De Edad','DE':'Days Old'},'Field17':{'FR':'Date d’échéance','stringKey':33676,'text':'Due Date','ES':'Fecha de vencimiento','DE':'Fälligkeitsdatum'},'Field16':{'FR':'Date de la facture','stringKey':33677,'text':'Invoice Date','ES':'Fecha de la factura','DE':'Rechnungsdatum'},'txtTotalGrossGF1':{},'S_35817':{'text':'Over','DE':'Über','stringKey':35817,'ES':'Sobre','FR':'Sur'},'Field13':{'FR':'Référence','stringKey':33678,'text':'Reference','ES':'Referencia','DE':'Verweis'},'txtTotalCostGT':{},'txtHeader2':{},'txtActualHours':{},'Period31':{},'S_35819':{'text':'Division','DE':'Aufteilung','stringKey':35819,'ES':'División','FR':'Division'},'txtTotalCost':{},'Field55':{'FR':'Grands Totaux','stringKey':33679,'text':'Grand Totals','ES':'Grand Totals','DE':'Grand Totals'},'Period01':{},'txtSecondPeriod':{},'Field56':{},'txtHeader3':{},'S_35816':{'text':'to','DE':'An','stringKey':35816,'ES':'Para','FR':'À'}}")
        End Sub

        Private Sub InitializeComponent()
            Dim OleDBDataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(rptARAging))
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail()
            Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtLaborGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtUnbilledExpensesCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtUnbilledExpenses = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalCost = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtTotalGross = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.Field56 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox20 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.txtProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
            Me.lblProject = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox19 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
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
            Me.TextBox12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox15 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            Me.TextBox16 = New GrapeCity.ActiveReports.SectionReportModel.TextBox()
            CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtLaborGross, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field56, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtProject, System.ComponentModel.ISupportInitialize).BeginInit()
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
            CType(Me.lblProject, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).BeginInit()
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
            CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtDetail, Me.txtActualHours, Me.txtLaborGross, Me.txtUnbilledExpensesCost, Me.txtUnbilledExpenses, Me.txtTotalCost, Me.txtTotalGross, Me.Field56, Me.TextBox2, Me.TextBox5, Me.TextBox20, Me.txtProject})
            Me.Detail.Height = 0.146!
            Me.Detail.Name = "Detail"
            '
            'txtDetail
            '
            Me.txtDetail.DataField = "InvoiceNumber"
            Me.txtDetail.Height = 0.125!
            Me.txtDetail.Left = 0.59375!
            Me.txtDetail.Name = "txtDetail"
            Me.txtDetail.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.txtDetail.Tag = "detail"
            Me.txtDetail.Text = Nothing
            Me.txtDetail.Top = 0.0!
            Me.txtDetail.Width = 0.75!
            '
            'txtActualHours
            '
            Me.txtActualHours.DataField = "DueDate"
            Me.txtActualHours.Height = 0.125!
            Me.txtActualHours.Left = 2.0!
            Me.txtActualHours.Name = "txtActualHours"
            Me.txtActualHours.OutputFormat = resources.GetString("txtActualHours.OutputFormat")
            Me.txtActualHours.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.txtActualHours.Tag = "detail"
            Me.txtActualHours.Text = Nothing
            Me.txtActualHours.Top = 0.0!
            Me.txtActualHours.Width = 0.6875!
            '
            'txtLaborGross
            '
            Me.txtLaborGross.DataField = "Days"
            Me.txtLaborGross.Height = 0.125!
            Me.txtLaborGross.Left = 3.375!
            Me.txtLaborGross.Name = "txtLaborGross"
            Me.txtLaborGross.OutputFormat = resources.GetString("txtLaborGross.OutputFormat")
            Me.txtLaborGross.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
            Me.txtLaborGross.Tag = "detail"
            Me.txtLaborGross.Text = Nothing
            Me.txtLaborGross.Top = 0.0!
            Me.txtLaborGross.Width = 0.6!
            '
            'txtUnbilledExpensesCost
            '
            Me.txtUnbilledExpensesCost.DataField = "NetAmount"
            Me.txtUnbilledExpensesCost.Height = 0.125!
            Me.txtUnbilledExpensesCost.Left = 5.695!
            Me.txtUnbilledExpensesCost.Name = "txtUnbilledExpensesCost"
            Me.txtUnbilledExpensesCost.OutputFormat = resources.GetString("txtUnbilledExpensesCost.OutputFormat")
            Me.txtUnbilledExpensesCost.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtUnbilledExpensesCost.Tag = "detail"
            Me.txtUnbilledExpensesCost.Text = Nothing
            Me.txtUnbilledExpensesCost.Top = 0.0!
            Me.txtUnbilledExpensesCost.Width = 0.96!
            '
            'txtUnbilledExpenses
            '
            Me.txtUnbilledExpenses.DataField = "Period1"
            Me.txtUnbilledExpenses.Height = 0.125!
            Me.txtUnbilledExpenses.Left = 7.485!
            Me.txtUnbilledExpenses.Name = "txtUnbilledExpenses"
            Me.txtUnbilledExpenses.OutputFormat = resources.GetString("txtUnbilledExpenses.OutputFormat")
            Me.txtUnbilledExpenses.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtUnbilledExpenses.Tag = "detail"
            Me.txtUnbilledExpenses.Text = Nothing
            Me.txtUnbilledExpenses.Top = 0.0!
            Me.txtUnbilledExpenses.Width = 0.83!
            '
            'txtTotalCost
            '
            Me.txtTotalCost.DataField = "Period2"
            Me.txtTotalCost.Height = 0.125!
            Me.txtTotalCost.Left = 8.315001!
            Me.txtTotalCost.Name = "txtTotalCost"
            Me.txtTotalCost.OutputFormat = resources.GetString("txtTotalCost.OutputFormat")
            Me.txtTotalCost.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtTotalCost.Tag = "detail"
            Me.txtTotalCost.Text = Nothing
            Me.txtTotalCost.Top = 0.0!
            Me.txtTotalCost.Width = 0.83!
            '
            'txtTotalGross
            '
            Me.txtTotalGross.DataField = "Period3"
            Me.txtTotalGross.Height = 0.125!
            Me.txtTotalGross.Left = 9.145!
            Me.txtTotalGross.Name = "txtTotalGross"
            Me.txtTotalGross.OutputFormat = resources.GetString("txtTotalGross.OutputFormat")
            Me.txtTotalGross.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtTotalGross.Tag = "detail"
            Me.txtTotalGross.Text = Nothing
            Me.txtTotalGross.Top = 0.0!
            Me.txtTotalGross.Width = 0.83!
            '
            'Field56
            '
            Me.Field56.DataField = "InvoiceDate"
            Me.Field56.Height = 0.125!
            Me.Field56.Left = 1.34375!
            Me.Field56.Name = "Field56"
            Me.Field56.OutputFormat = resources.GetString("Field56.OutputFormat")
            Me.Field56.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.Field56.Tag = "detail"
            Me.Field56.Text = Nothing
            Me.Field56.Top = 0.0!
            Me.Field56.Width = 0.65625!
            '
            'TextBox2
            '
            Me.TextBox2.DataField = "Type"
            Me.TextBox2.Height = 0.125!
            Me.TextBox2.Left = 0.0!
            Me.TextBox2.Name = "TextBox2"
            Me.TextBox2.Style = "font-size: 7pt; text-align: center; ddo-char-set: 1"
            Me.TextBox2.Tag = "detail"
            Me.TextBox2.Text = Nothing
            Me.TextBox2.Top = 0.0!
            Me.TextBox2.Width = 0.59375!
            '
            'TextBox5
            '
            Me.TextBox5.DataField = "Period0"
            Me.TextBox5.Height = 0.125!
            Me.TextBox5.Left = 6.655!
            Me.TextBox5.Name = "TextBox5"
            Me.TextBox5.OutputFormat = resources.GetString("TextBox5.OutputFormat")
            Me.TextBox5.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.TextBox5.Tag = "detail"
            Me.TextBox5.Text = Nothing
            Me.TextBox5.Top = 0.0!
            Me.TextBox5.Width = 0.83!
            '
            'TextBox20
            '
            Me.TextBox20.DataField = "PostingDate"
            Me.TextBox20.Height = 0.125!
            Me.TextBox20.Left = 2.6875!
            Me.TextBox20.Name = "TextBox20"
            Me.TextBox20.OutputFormat = resources.GetString("TextBox20.OutputFormat")
            Me.TextBox20.Style = "font-size: 7pt; text-align: left; ddo-char-set: 1"
            Me.TextBox20.Tag = "detail"
            Me.TextBox20.Text = Nothing
            Me.TextBox20.Top = 0.0!
            Me.TextBox20.Width = 0.6875!
            '
            'txtProject
            '
            Me.txtProject.Height = 0.125!
            Me.txtProject.Left = 3.975!
            Me.txtProject.Name = "txtProject"
            Me.txtProject.OutputFormat = resources.GetString("txtProject.OutputFormat")
            Me.txtProject.Style = "font-size: 7pt; text-align: left; white-space: nowrap; ddo-char-set: 1"
            Me.txtProject.Tag = "detail"
            Me.txtProject.Text = Nothing
            Me.txtProject.Top = 0.0!
            Me.txtProject.Width = 1.72!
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
            '
            'txtUnbilledExpensesGT
            '
            Me.txtUnbilledExpensesGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.txtUnbilledExpensesGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtUnbilledExpensesGT.DataField = "Period1"
            Me.txtUnbilledExpensesGT.Height = 0.125!
            Me.txtUnbilledExpensesGT.Left = 7.485!
            Me.txtUnbilledExpensesGT.Name = "txtUnbilledExpensesGT"
            Me.txtUnbilledExpensesGT.OutputFormat = resources.GetString("txtUnbilledExpensesGT.OutputFormat")
            Me.txtUnbilledExpensesGT.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtUnbilledExpensesGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtUnbilledExpensesGT.Text = Nothing
            Me.txtUnbilledExpensesGT.Top = 0.031!
            Me.txtUnbilledExpensesGT.Width = 0.83!
            '
            'txtUnbilledExpensesCostGT
            '
            Me.txtUnbilledExpensesCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.txtUnbilledExpensesCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtUnbilledExpensesCostGT.DataField = "NetAmount"
            Me.txtUnbilledExpensesCostGT.Height = 0.125!
            Me.txtUnbilledExpensesCostGT.Left = 5.695!
            Me.txtUnbilledExpensesCostGT.Name = "txtUnbilledExpensesCostGT"
            Me.txtUnbilledExpensesCostGT.OutputFormat = resources.GetString("txtUnbilledExpensesCostGT.OutputFormat")
            Me.txtUnbilledExpensesCostGT.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtUnbilledExpensesCostGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtUnbilledExpensesCostGT.Text = Nothing
            Me.txtUnbilledExpensesCostGT.Top = 0.031!
            Me.txtUnbilledExpensesCostGT.Width = 0.96!
            '
            'txtTotalCostGT
            '
            Me.txtTotalCostGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.txtTotalCostGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalCostGT.DataField = "Period2"
            Me.txtTotalCostGT.Height = 0.125!
            Me.txtTotalCostGT.Left = 8.315001!
            Me.txtTotalCostGT.Name = "txtTotalCostGT"
            Me.txtTotalCostGT.OutputFormat = resources.GetString("txtTotalCostGT.OutputFormat")
            Me.txtTotalCostGT.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtTotalCostGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtTotalCostGT.Text = Nothing
            Me.txtTotalCostGT.Top = 0.031!
            Me.txtTotalCostGT.Width = 0.83!
            '
            'txtTotalGrossGT
            '
            Me.txtTotalGrossGT.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.txtTotalGrossGT.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalGrossGT.DataField = "Period3"
            Me.txtTotalGrossGT.Height = 0.125!
            Me.txtTotalGrossGT.Left = 9.145!
            Me.txtTotalGrossGT.Name = "txtTotalGrossGT"
            Me.txtTotalGrossGT.OutputFormat = resources.GetString("txtTotalGrossGT.OutputFormat")
            Me.txtTotalGrossGT.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtTotalGrossGT.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtTotalGrossGT.Text = Nothing
            Me.txtTotalGrossGT.Top = 0.031!
            Me.txtTotalGrossGT.Width = 0.83!
            '
            'Field55
            '
            Me.Field55.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.Field55.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Field55.Height = 0.125!
            Me.Field55.Left = 0.0!
            Me.Field55.Name = "Field55"
            Me.Field55.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.Field55.Text = "Grand Totals"
            Me.Field55.Top = 0.03125!
            Me.Field55.Width = 5.695!
            '
            'TextBox7
            '
            Me.TextBox7.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.[Double]
            Me.TextBox7.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox7.DataField = "Period0"
            Me.TextBox7.Height = 0.125!
            Me.TextBox7.Left = 6.655!
            Me.TextBox7.Name = "TextBox7"
            Me.TextBox7.OutputFormat = resources.GetString("TextBox7.OutputFormat")
            Me.TextBox7.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.TextBox7.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.TextBox7.Text = Nothing
            Me.TextBox7.Top = 0.031!
            Me.TextBox7.Width = 0.83!
            '
            'PageHeader
            '
            Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtSecondPeriod, Me.txtFirstPeriod, Me.txtFourthPeriod, Me.txtThirdPeriod, Me.Field13, Me.Field15, Me.Field16, Me.Field17, Me.TextBox3, Me.TextBox4, Me.lblProject, Me.TextBox19})
            Me.PageHeader.Height = 0.1666667!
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
            Me.txtSecondPeriod.Left = 7.485!
            Me.txtSecondPeriod.Name = "txtSecondPeriod"
            Me.txtSecondPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.txtSecondPeriod.Tag = "heading"
            Me.txtSecondPeriod.Text = Nothing
            Me.txtSecondPeriod.Top = 0.0!
            Me.txtSecondPeriod.Width = 0.83!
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
            Me.txtFirstPeriod.Left = 6.655!
            Me.txtFirstPeriod.Name = "txtFirstPeriod"
            Me.txtFirstPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.txtFirstPeriod.Tag = "heading"
            Me.txtFirstPeriod.Text = Nothing
            Me.txtFirstPeriod.Top = 0.0!
            Me.txtFirstPeriod.Width = 0.83!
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
            Me.txtFourthPeriod.Left = 9.145!
            Me.txtFourthPeriod.Name = "txtFourthPeriod"
            Me.txtFourthPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.txtFourthPeriod.Tag = "heading"
            Me.txtFourthPeriod.Text = Nothing
            Me.txtFourthPeriod.Top = 0.0!
            Me.txtFourthPeriod.Width = 0.83!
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
            Me.txtThirdPeriod.Left = 8.315001!
            Me.txtThirdPeriod.Name = "txtThirdPeriod"
            Me.txtThirdPeriod.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.txtThirdPeriod.Tag = "heading"
            Me.txtThirdPeriod.Text = Nothing
            Me.txtThirdPeriod.Top = 0.0!
            Me.txtThirdPeriod.Width = 0.83!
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
            Me.Field13.Left = 0.59375!
            Me.Field13.Name = "Field13"
            Me.Field13.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.Field13.Tag = "heading"
            Me.Field13.Text = "Reference"
            Me.Field13.Top = 0.0!
            Me.Field13.Width = 0.75!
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
            Me.Field15.Height = 0.15625!
            Me.Field15.Left = 3.375!
            Me.Field15.Name = "Field15"
            Me.Field15.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.Field15.Tag = "heading"
            Me.Field15.Text = "Days Old"
            Me.Field15.Top = 0.0!
            Me.Field15.Width = 0.6!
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
            Me.Field16.Left = 1.34375!
            Me.Field16.Name = "Field16"
            Me.Field16.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.Field16.Tag = "heading"
            Me.Field16.Text = "Invoice Date"
            Me.Field16.Top = 0.0!
            Me.Field16.Width = 0.65625!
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
            Me.Field17.Left = 2.0!
            Me.Field17.Name = "Field17"
            Me.Field17.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.Field17.Tag = "heading"
            Me.Field17.Text = "Due Date"
            Me.Field17.Top = 0.0!
            Me.Field17.Width = 0.6875!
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
            Me.TextBox3.Left = 0.0!
            Me.TextBox3.Name = "TextBox3"
            Me.TextBox3.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.TextBox3.Tag = "heading"
            Me.TextBox3.Text = "Type"
            Me.TextBox3.Top = 0.0!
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
            Me.TextBox4.Left = 5.695!
            Me.TextBox4.Name = "TextBox4"
            Me.TextBox4.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.TextBox4.Tag = "heading"
            Me.TextBox4.Text = ""
            Me.TextBox4.Top = 0.0!
            Me.TextBox4.Width = 0.96!
            '
            'lblProject
            '
            Me.lblProject.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblProject.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblProject.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblProject.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblProject.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblProject.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblProject.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.lblProject.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.lblProject.Height = 0.15625!
            Me.lblProject.Left = 3.975!
            Me.lblProject.Name = "lblProject"
            Me.lblProject.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.lblProject.Tag = "heading"
            Me.lblProject.Text = "Project"
            Me.lblProject.Top = 0.0!
            Me.lblProject.Width = 1.72!
            '
            'TextBox19
            '
            Me.TextBox19.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox19.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox19.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox19.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox19.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox19.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox19.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.TextBox19.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox19.Height = 0.15625!
            Me.TextBox19.Left = 2.6875!
            Me.TextBox19.Name = "TextBox19"
            Me.TextBox19.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.TextBox19.Tag = "heading"
            Me.TextBox19.Text = "Posting Date"
            Me.TextBox19.Top = 0.0!
            Me.TextBox19.Width = 0.6875!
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
            Me.GroupHeader1.DataField = "OfficeName"
            Me.GroupHeader1.GroupKeepTogether = GrapeCity.ActiveReports.SectionReportModel.GroupKeepTogether.FirstDetail
            Me.GroupHeader1.Height = 0.21875!
            Me.GroupHeader1.Name = "GroupHeader1"
            Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPageIncludeNoDetail
            '
            'txtHeader1
            '
            Me.txtHeader1.DataField = "OfficeName"
            Me.txtHeader1.Height = 0.1875!
            Me.txtHeader1.Left = 0.031!
            Me.txtHeader1.Name = "txtHeader1"
            Me.txtHeader1.Style = "font-size: 8pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
            Me.txtHeader1.Text = Nothing
            Me.txtHeader1.Top = 0.0!
            Me.txtHeader1.Width = 10.0!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtUnbilledExpensesGF1, Me.txtUnbilledExpensesCostGF1, Me.txtTotalCostGF1, Me.txtTotalGrossGF1, Me.TextBox6, Me.txtGF1Label})
            Me.GroupFooter1.Height = 0.1666667!
            Me.GroupFooter1.Name = "GroupFooter1"
            '
            'txtUnbilledExpensesGF1
            '
            Me.txtUnbilledExpensesGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtUnbilledExpensesGF1.DataField = "Period1"
            Me.txtUnbilledExpensesGF1.Height = 0.125!
            Me.txtUnbilledExpensesGF1.Left = 7.485!
            Me.txtUnbilledExpensesGF1.Name = "txtUnbilledExpensesGF1"
            Me.txtUnbilledExpensesGF1.OutputFormat = resources.GetString("txtUnbilledExpensesGF1.OutputFormat")
            Me.txtUnbilledExpensesGF1.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtUnbilledExpensesGF1.SummaryGroup = "GroupHeader1"
            Me.txtUnbilledExpensesGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtUnbilledExpensesGF1.Text = Nothing
            Me.txtUnbilledExpensesGF1.Top = 0.0!
            Me.txtUnbilledExpensesGF1.Width = 0.83!
            '
            'txtUnbilledExpensesCostGF1
            '
            Me.txtUnbilledExpensesCostGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtUnbilledExpensesCostGF1.DataField = "NetAmount"
            Me.txtUnbilledExpensesCostGF1.Height = 0.125!
            Me.txtUnbilledExpensesCostGF1.Left = 5.695!
            Me.txtUnbilledExpensesCostGF1.Name = "txtUnbilledExpensesCostGF1"
            Me.txtUnbilledExpensesCostGF1.OutputFormat = resources.GetString("txtUnbilledExpensesCostGF1.OutputFormat")
            Me.txtUnbilledExpensesCostGF1.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtUnbilledExpensesCostGF1.SummaryGroup = "GroupHeader1"
            Me.txtUnbilledExpensesCostGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtUnbilledExpensesCostGF1.Text = Nothing
            Me.txtUnbilledExpensesCostGF1.Top = 0.0!
            Me.txtUnbilledExpensesCostGF1.Width = 0.96!
            '
            'txtTotalCostGF1
            '
            Me.txtTotalCostGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalCostGF1.DataField = "Period2"
            Me.txtTotalCostGF1.Height = 0.125!
            Me.txtTotalCostGF1.Left = 8.315001!
            Me.txtTotalCostGF1.Name = "txtTotalCostGF1"
            Me.txtTotalCostGF1.OutputFormat = resources.GetString("txtTotalCostGF1.OutputFormat")
            Me.txtTotalCostGF1.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtTotalCostGF1.SummaryGroup = "GroupHeader1"
            Me.txtTotalCostGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalCostGF1.Text = Nothing
            Me.txtTotalCostGF1.Top = 0.0!
            Me.txtTotalCostGF1.Width = 0.83!
            '
            'txtTotalGrossGF1
            '
            Me.txtTotalGrossGF1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtTotalGrossGF1.DataField = "Period3"
            Me.txtTotalGrossGF1.Height = 0.125!
            Me.txtTotalGrossGF1.Left = 9.145!
            Me.txtTotalGrossGF1.Name = "txtTotalGrossGF1"
            Me.txtTotalGrossGF1.OutputFormat = resources.GetString("txtTotalGrossGF1.OutputFormat")
            Me.txtTotalGrossGF1.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.txtTotalGrossGF1.SummaryGroup = "GroupHeader1"
            Me.txtTotalGrossGF1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtTotalGrossGF1.Text = Nothing
            Me.txtTotalGrossGF1.Top = 0.0!
            Me.txtTotalGrossGF1.Width = 0.83!
            '
            'TextBox6
            '
            Me.TextBox6.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox6.DataField = "Period0"
            Me.TextBox6.Height = 0.125!
            Me.TextBox6.Left = 6.655!
            Me.TextBox6.Name = "TextBox6"
            Me.TextBox6.OutputFormat = resources.GetString("TextBox6.OutputFormat")
            Me.TextBox6.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.TextBox6.SummaryGroup = "GroupHeader1"
            Me.TextBox6.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.TextBox6.Text = Nothing
            Me.TextBox6.Top = 0.0!
            Me.TextBox6.Width = 0.83!
            '
            'txtGF1Label
            '
            Me.txtGF1Label.DataField = "OfficeName"
            Me.txtGF1Label.Height = 0.125!
            Me.txtGF1Label.Left = 0.03125!
            Me.txtGF1Label.Name = "txtGF1Label"
            Me.txtGF1Label.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
    "o-char-set: 1"
            Me.txtGF1Label.Text = Nothing
            Me.txtGF1Label.Top = 0.0!
            Me.txtGF1Label.Width = 5.66375!
            '
            'GroupHeader2
            '
            Me.GroupHeader2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader2})
            Me.GroupHeader2.DataField = "AccountManagerName"
            Me.GroupHeader2.Height = 0.2388889!
            Me.GroupHeader2.Name = "GroupHeader2"
            '
            'txtHeader2
            '
            Me.txtHeader2.DataField = "AccountManagerName"
            Me.txtHeader2.Height = 0.125!
            Me.txtHeader2.Left = 0.0625!
            Me.txtHeader2.Name = "txtHeader2"
            Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
            Me.txtHeader2.Text = Nothing
            Me.txtHeader2.Top = 0.0625!
            Me.txtHeader2.Width = 9.96875!
            '
            'GroupFooter2
            '
            Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.NetAmount1, Me.Period01, Me.Period11, Me.Period21, Me.Period31, Me.txtGF2Label})
            Me.GroupFooter2.Height = 0.15625!
            Me.GroupFooter2.Name = "GroupFooter2"
            '
            'NetAmount1
            '
            Me.NetAmount1.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.NetAmount1.DataField = "NetAmount"
            Me.NetAmount1.Height = 0.125!
            Me.NetAmount1.Left = 5.695!
            Me.NetAmount1.Name = "NetAmount1"
            Me.NetAmount1.OutputFormat = resources.GetString("NetAmount1.OutputFormat")
            Me.NetAmount1.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.NetAmount1.SummaryGroup = "GroupHeader2"
            Me.NetAmount1.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.NetAmount1.Text = Nothing
            Me.NetAmount1.Top = 0.0!
            Me.NetAmount1.Width = 0.96!
            '
            'Period01
            '
            Me.Period01.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Period01.DataField = "Period0"
            Me.Period01.Height = 0.125!
            Me.Period01.Left = 6.655!
            Me.Period01.Name = "Period01"
            Me.Period01.OutputFormat = resources.GetString("Period01.OutputFormat")
            Me.Period01.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.Period01.SummaryGroup = "GroupHeader2"
            Me.Period01.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.Period01.Text = Nothing
            Me.Period01.Top = 0.0!
            Me.Period01.Width = 0.83!
            '
            'Period11
            '
            Me.Period11.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Period11.DataField = "Period1"
            Me.Period11.Height = 0.125!
            Me.Period11.Left = 7.485!
            Me.Period11.Name = "Period11"
            Me.Period11.OutputFormat = resources.GetString("Period11.OutputFormat")
            Me.Period11.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.Period11.SummaryGroup = "GroupHeader2"
            Me.Period11.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.Period11.Text = Nothing
            Me.Period11.Top = 0.0!
            Me.Period11.Width = 0.83!
            '
            'Period21
            '
            Me.Period21.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Period21.DataField = "Period2"
            Me.Period21.Height = 0.125!
            Me.Period21.Left = 8.315001!
            Me.Period21.Name = "Period21"
            Me.Period21.OutputFormat = resources.GetString("Period21.OutputFormat")
            Me.Period21.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.Period21.SummaryGroup = "GroupHeader2"
            Me.Period21.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.Period21.Text = Nothing
            Me.Period21.Top = 0.0!
            Me.Period21.Width = 0.83!
            '
            'Period31
            '
            Me.Period31.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.Period31.DataField = "Period3"
            Me.Period31.Height = 0.125!
            Me.Period31.Left = 9.145!
            Me.Period31.Name = "Period31"
            Me.Period31.OutputFormat = resources.GetString("Period31.OutputFormat")
            Me.Period31.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.Period31.SummaryGroup = "GroupHeader2"
            Me.Period31.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.Period31.Text = Nothing
            Me.Period31.Top = 0.0!
            Me.Period31.Width = 0.83!
            '
            'txtGF2Label
            '
            Me.txtGF2Label.DataField = "AccountManagerName"
            Me.txtGF2Label.Height = 0.125!
            Me.txtGF2Label.Left = 0.0!
            Me.txtGF2Label.Name = "txtGF2Label"
            Me.txtGF2Label.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
    "o-char-set: 1"
            Me.txtGF2Label.Text = Nothing
            Me.txtGF2Label.Top = 0.0!
            Me.txtGF2Label.Width = 5.695!
            '
            'GroupHeader3
            '
            Me.GroupHeader3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtHeader3})
            Me.GroupHeader3.DataField = "ClientID"
            Me.GroupHeader3.Height = 0.2291667!
            Me.GroupHeader3.Name = "GroupHeader3"
            '
            'txtHeader3
            '
            Me.txtHeader3.DataField = "ClientFullName"
            Me.txtHeader3.Height = 0.125!
            Me.txtHeader3.Left = 0.0625!
            Me.txtHeader3.Name = "txtHeader3"
            Me.txtHeader3.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; ddo-" &
    "char-set: 1"
            Me.txtHeader3.Text = Nothing
            Me.txtHeader3.Top = 0.0625!
            Me.txtHeader3.Width = 9.96875!
            '
            'GroupFooter3
            '
            Me.GroupFooter3.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF3Label, Me.TextBox12, Me.TextBox13, Me.TextBox14, Me.TextBox15, Me.TextBox16})
            Me.GroupFooter3.Height = 0.1666667!
            Me.GroupFooter3.Name = "GroupFooter3"
            '
            'txtGF3Label
            '
            Me.txtGF3Label.DataField = "ClientFullName"
            Me.txtGF3Label.Height = 0.125!
            Me.txtGF3Label.Left = 0.0!
            Me.txtGF3Label.Name = "txtGF3Label"
            Me.txtGF3Label.Style = "font-size: 7pt; font-weight: bold; text-align: right; vertical-align: middle; dd" &
    "o-char-set: 1"
            Me.txtGF3Label.Text = Nothing
            Me.txtGF3Label.Top = 0.0!
            Me.txtGF3Label.Width = 5.695!
            '
            'TextBox12
            '
            Me.TextBox12.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox12.DataField = "NetAmount"
            Me.TextBox12.Height = 0.125!
            Me.TextBox12.Left = 5.695!
            Me.TextBox12.Name = "TextBox12"
            Me.TextBox12.OutputFormat = resources.GetString("TextBox12.OutputFormat")
            Me.TextBox12.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.TextBox12.SummaryGroup = "GroupHeader3"
            Me.TextBox12.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.TextBox12.Text = Nothing
            Me.TextBox12.Top = 0.0!
            Me.TextBox12.Width = 0.96!
            '
            'TextBox13
            '
            Me.TextBox13.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox13.DataField = "Period0"
            Me.TextBox13.Height = 0.125!
            Me.TextBox13.Left = 6.655!
            Me.TextBox13.Name = "TextBox13"
            Me.TextBox13.OutputFormat = resources.GetString("TextBox13.OutputFormat")
            Me.TextBox13.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.TextBox13.SummaryGroup = "GroupHeader3"
            Me.TextBox13.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.TextBox13.Text = Nothing
            Me.TextBox13.Top = 0.0!
            Me.TextBox13.Width = 0.83!
            '
            'TextBox14
            '
            Me.TextBox14.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox14.DataField = "Period1"
            Me.TextBox14.Height = 0.125!
            Me.TextBox14.Left = 7.485!
            Me.TextBox14.Name = "TextBox14"
            Me.TextBox14.OutputFormat = resources.GetString("TextBox14.OutputFormat")
            Me.TextBox14.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.TextBox14.SummaryGroup = "GroupHeader3"
            Me.TextBox14.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.TextBox14.Text = Nothing
            Me.TextBox14.Top = 0.0!
            Me.TextBox14.Width = 0.83!
            '
            'TextBox15
            '
            Me.TextBox15.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox15.DataField = "Period2"
            Me.TextBox15.Height = 0.125!
            Me.TextBox15.Left = 8.315001!
            Me.TextBox15.Name = "TextBox15"
            Me.TextBox15.OutputFormat = resources.GetString("TextBox15.OutputFormat")
            Me.TextBox15.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.TextBox15.SummaryGroup = "GroupHeader3"
            Me.TextBox15.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.TextBox15.Text = Nothing
            Me.TextBox15.Top = 0.0!
            Me.TextBox15.Width = 0.83!
            '
            'TextBox16
            '
            Me.TextBox16.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.TextBox16.DataField = "Period3"
            Me.TextBox16.Height = 0.125!
            Me.TextBox16.Left = 9.145!
            Me.TextBox16.Name = "TextBox16"
            Me.TextBox16.OutputFormat = resources.GetString("TextBox16.OutputFormat")
            Me.TextBox16.Style = "font-size: 7pt; font-weight: bold; text-align: right; ddo-char-set: 1"
            Me.TextBox16.SummaryGroup = "GroupHeader3"
            Me.TextBox16.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.TextBox16.Text = Nothing
            Me.TextBox16.Top = 0.0!
            Me.TextBox16.Width = 0.83!
            '
            'rptARAging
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
            Me.PageSettings.PaperHeight = 8.5!
            Me.PageSettings.PaperWidth = 11.0!
            Me.PrintWidth = 10.0!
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
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: b" &
    "old; font-size: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight" &
    ": bold; font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: b" &
    "old; font-size: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
            CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtLaborGross, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtUnbilledExpensesCost, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtUnbilledExpenses, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalCost, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtTotalGross, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field56, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox20, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtProject, System.ComponentModel.ISupportInitialize).EndInit()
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
            CType(Me.lblProject, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox19, System.ComponentModel.ISupportInitialize).EndInit()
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
            CType(Me.TextBox12, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox13, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox14, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox15, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.TextBox16, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

        ''' <summary>
        ''' Runs once before any data row is formatted, so every layout change below applies to the
        ''' whole run.
        ''' </summary>
        Private Sub rptARAging_ReportStart(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
            ' Sets the common page layout with the localized title and the company logo passed in
            ' by the caller.
            Me.setLayout(Me, Me.localize("|35814|AR Aging|"), 1, "", 1, , msGLCompanyLogo)
            ' With Days1 = 30, Days2 = 60 and Days3 = 90 the headings read in order: below 30, 30
            ' to 60, 60 to 90, over 90.
            txtFirstPeriod.Text = "< " & CStr(Days1) & " " & localize("|35815|Days|")
            txtSecondPeriod.Text = CStr(Days1) & " " & localize("|35816|to|") & " " & CStr(Days2) & " " & localize("|35815|Days|")
            txtThirdPeriod.Text = CStr(Days2) & " " & localize("|35816|to|") & " " & CStr(Days3) & " " & localize("|35815|Days|")
            ' Rows older than Days3 fall under this heading, which is why it names only the upper
            ' limit.
            txtFourthPeriod.Text = localize("|35817|Over|") & " " & CStr(Days3) & " " & localize("|35815|Days|")
            ' Hiding the project column removes its 1.72 inch width. Every control to its right in
            ' the page header, detail, all three group footers and the report footer moves left by
            ' that width. The amount column goes from 5.695 to 3.975, the project column's own
            ' left edge. A control added right of the project column must be added to this list
            ' too.
            If HideProjectName Then
                ' Hiding leaves the cell empty but Detail_Format still fills its Text on each row.
                txtProject.Visible = False
                lblProject.Visible = False
                ' Taken from the control before anything moves, so every shift below uses the same
                ' 1.72.
                Dim width As Single = txtProject.Width
                txtUnbilledExpensesCost.Left -= width
                TextBox5.Left -= width
                txtUnbilledExpenses.Left -= width
                txtTotalCost.Left -= width
                txtTotalGross.Left -= width
                ' TextBox4 is the Amount Open heading above the NetAmount column, so it shifts
                ' with that column.
                TextBox4.Left -= width
                txtFirstPeriod.Left -= width
                txtSecondPeriod.Left -= width
                txtThirdPeriod.Left -= width
                txtFourthPeriod.Left -= width
                ' Label cells are right-aligned and end where the amount column starts, so they
                ' shrink rather than move.
                Field55.Width -= width
                ' Grand total cells shift by the same width so they stay under their detail
                ' columns.
                txtUnbilledExpensesCostGT.Left -= width
                TextBox7.Left -= width
                txtUnbilledExpensesGT.Left -= width
                txtTotalCostGT.Left -= width
                txtTotalGrossGT.Left -= width
                ' The label starts at 0.03125 and is 5.66375 wide. It shrinks to 3.94375, so it
                ' still ends at 3.975, where the shifted amount column now begins.
                txtGF1Label.Width -= width
                txtUnbilledExpensesCostGF1.Left -= width
                TextBox6.Left -= width
                txtUnbilledExpensesGF1.Left -= width
                txtTotalCostGF1.Left -= width
                txtTotalGrossGF1.Left -= width
                ' 5.695 minus 1.72 leaves 3.975, and since the label starts at 0 it ends exactly
                ' at the shifted amount column.
                txtGF2Label.Width -= width
                NetAmount1.Left -= width
                Period01.Left -= width
                Period11.Left -= width
                Period21.Left -= width
                Period31.Left -= width
                ' Same arithmetic as the second-group label: this label also starts at 0 and ends
                ' at 3.975.
                txtGF3Label.Width -= width
                TextBox12.Left -= width
                TextBox13.Left -= width
                TextBox14.Left -= width
                TextBox15.Left -= width
                TextBox16.Left -= width
            Else
                ' Set explicitly so both project controls show whenever the flag is False.
                txtProject.Visible = True
                lblProject.Visible = True
            End If
            ' Both branches pick the second-level field the same way. The only difference is that
            ' grouping by office also needs UseOffice to print the office group.
            If Me.GroupByOffice = True Then
                ' Hiding both header and footer removes the office break line and the office
                ' subtotals. Grouping by OfficeName still takes place in the engine.
                If Me.UseOffice = False Then
                    Me.GroupHeader1.Visible = False
                    Me.GroupFooter1.Visible = False
                End If
                ' No else branch: with AEView True the header, its text box and the footer label
                ' keep the AccountManagerName binding set in InitializeComponent.
                If (Me.AEView = False) Then
                    If (Me.PMView = False) Then
                        If (Me.PCView = False) Then
                            ' The second level disappears, but client groups and their subtotals
                            ' still print directly under the office level, or at the top level.
                            Me.GroupHeader2.Visible = False
                            Me.GroupFooter2.Visible = False
                        Else
                            ' The group break, its header text and its footer label must all name
                            ' the same field. Otherwise the footer totals one grouping and labels
                            ' another.
                            Me.GroupHeader2.DataField = "ParentCompanyName"
                            Me.txtHeader2.DataField = "ParentCompanyName"
                            Me.txtGF2Label.DataField = "ParentCompanyName"
                        End If
                    Else
                        ' PMView is reached only when AEView is False, which gives AEView
                        ' precedence.
                        Me.GroupHeader2.DataField = "ProjectManagerName"
                        Me.txtHeader2.DataField = "ProjectManagerName"
                        Me.txtGF2Label.DataField = "ProjectManagerName"
                    End If

                End If
            Else
                ' Without GroupByOffice the office group is hidden whatever UseOffice holds.
                Me.GroupHeader1.Visible = False
                Me.GroupFooter1.Visible = False
                ' Same second-level choice as the office branch, including the untouched
                ' AccountManagerName binding when AEView is True.
                If (Me.AEView = False) Then
                    If (Me.PMView = False) Then
                        If (Me.PCView = False) Then
                            Me.GroupHeader2.Visible = False
                            Me.GroupFooter2.Visible = False
                        Else
                            Me.GroupHeader2.DataField = "ParentCompanyName"
                            Me.txtHeader2.DataField = "ParentCompanyName"
                            Me.txtGF2Label.DataField = "ParentCompanyName"
                        End If
                    Else
                        Me.GroupHeader2.DataField = "ProjectManagerName"
                        Me.txtHeader2.DataField = "ProjectManagerName"
                        Me.txtGF2Label.DataField = "ProjectManagerName"
                    End If
                End If
            End If
            ' Any value other than 1, 2 or 3 keeps the designer heading "Project".
            Select Case Me.ProjectCol
                ' ProjectCol 1 also makes Detail_Format read ProductName from dvProjects.
                Case 1
                    Me.lblProject.Text = Me.localize("|35818|Product|")
                Case 2
                    Me.lblProject.Text = Me.localize("|35819|Division|")
                Case 3
                    ' Pairs with the CampaignFullName column read in Detail_Format.
                    Me.lblProject.Text = Me.localize("|0|Campaign|")
            End Select

        End Sub

        ''' <summary>
        ''' Fills the project cell for each invoice row from the related rows in dvProjects.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format

            ' Each item of a filtered DataView is a DataRowView, so this variable walks only the
            ' rows matching the current invoice key.
            Dim drv As System.Data.DataRowView

            Dim nRealInvkey As Long
            ' s1 holds the current related row's name. s2 builds the text that ends up in the
            ' project cell.
            Dim s1 As String = ""
            Dim s2 As String = ""
            ' A blank or zero RealInvoiceKey becomes 0 and leaves the project cell empty. The same
            ' happens when dvProjects is Nothing.
            nRealInvkey = m.OverrideBlank(Me.Fields("RealInvoiceKey").Value, CType(0, Long), "")
            ' Negative keys are skipped the same way as zero.
            If nRealInvkey > 0 Then
                If Not dvProjects Is Nothing Then
                    ' For a key of 1234 the filter becomes "RealInvoiceKey = 1234". Each detail
                    ' row replaces the previous filter, so no reset is needed between rows.
                    dvProjects.RowFilter = "RealInvoiceKey = " & nRealInvkey
                    ' Shows a single name, or the fixed text "Multiple Projects" when another row
                    ' follows a non-empty name. An empty first name does not count. With names ""
                    ' then "Alpha" the cell shows "Alpha", not the multiple text.
                    If Me.HideMultiProject Then
                        For Each drv In dvProjects
                            ' An empty s2 means no non-empty name has been seen yet, so this row's
                            ' name is taken.
                            If Len(s2) = 0 Then
                                Select Case Me.ProjectCol
                                    Case 1
                                        s2 = m.OverrideNull(drv("ProductName"), "")
                                    Case 2
                                        s2 = m.OverrideNull(drv("DivisionName"), "")
                                    Case 3
                                        s2 = m.OverrideNull(drv("CampaignFullName"), "")
                                    Case Else
                                        s2 = m.OverrideNull(drv("ProjectFullName"), "")
                                End Select
                            Else
                                ' The same text is used whatever ProjectCol selects. Once set,
                                ' later rows keep it, so three names "A", "B", "C" also end as
                                ' "Multiple Projects".
                                s2 = "Multiple Projects"
                            End If
                        Next
                    Else
                        ' Lists every related name. Empty names are skipped without adding a
                        ' separator, so "A", "", "B" gives "A, B" on one line, or A and B on
                        ' separate lines when wrapping is allowed.
                        For Each drv In dvProjects
                            Select Case Me.ProjectCol
                                Case 1
                                    s1 = m.OverrideNull(drv("ProductName"), "")
                                Case 2
                                    s1 = m.OverrideNull(drv("DivisionName"), "")
                                Case 3
                                    s1 = m.OverrideNull(drv("CampaignFullName"), "")
                                Case Else
                                    s1 = m.OverrideNull(drv("ProjectFullName"), "")
                            End Select
                            ' A separator goes in only between two non-empty names, so the result
                            ' never starts or ends with one.
                            If s1.Length > 0 And s2.Length > 0 Then
                                If Me.notToWrap Then
                                    s2 = s2 & ", "
                                Else
                                    s2 = s2 & vbCrLf
                                End If
                            End If

                            ' Appending an empty s1 leaves s2 unchanged.
                            s2 = s2 & s1
                        Next
                    End If
                End If
            End If

            ' Set on every row because the choice also covers the date, reference and type cells.
            ' Word wrap is what lets the line-break-joined project list show on separate lines.
            If Me.notToWrap Then
                ' The NoWrap branch pairs with the comma separator, so a long list is cut to one
                ' line instead of growing the row.
                Me.txtProject.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Me.TextBox20.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Me.txtActualHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Me.Field56.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Me.txtDetail.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                Me.TextBox2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            Else
                ' The Detail section can shrink, so a row grows only as far as its wrapped cells
                ' need.
                Me.txtProject.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                Me.TextBox20.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                Me.txtActualHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                Me.Field56.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                Me.txtDetail.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
                Me.TextBox2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.WordWrap
            End If
            ' Always assigned, even when empty, so a row without projects does not keep the
            ' previous row's text.
            Me.txtProject.Text = s2


        End Sub

        ''' <summary>
        ''' Runs as each office group closes, when txtHeader1 still holds that group's office name.
        ''' An office named "East" gives "Totals for East".
        ''' </summary>
        Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
            ' Built from the header text rather than the bound field, so the footer label follows
            ' whatever field ReportStart bound the header to.
            Me.txtGF1Label.Value = Me.localize("|35820|Totals for |") & Me.txtHeader1.Text
        End Sub

        ''' <summary>
        ''' When PMView or PCView rebinds the header, the footer label follows through txtHeader2
        ''' without further code.
        ''' </summary>
        Private Sub GroupFooter2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter2.Format
            Me.txtGF2Label.Value = Me.localize("|35820|Totals for |") & Me.txtHeader2.Text
        End Sub

        ''' <summary>
        ''' txtHeader3 is bound to ClientFullName, so the label shows the name and not the ClientID
        ''' the group breaks on.
        ''' </summary>
        Private Sub GroupFooter3_Format(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles GroupFooter3.Format
            ' The client group breaks on ClientID but shows ClientFullName. Two clients with the
            ' same name still get separate subtotals, each labelled with that name.
            Me.txtGF3Label.Value = Me.localize("|35820|Totals for |") & Me.txtHeader3.Text
        End Sub

    End Class
End Namespace
