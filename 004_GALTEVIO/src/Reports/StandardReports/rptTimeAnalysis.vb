' Builds a two-level grouped time report in code and fills its computed share columns while it
' runs. InitializeComponent creates the text boxes in each section and binds them to the
' ActualHours, BillableHours, NonBillableHours, BillableAmount, TotalCost and Margin columns. The
' group and report footer boxes add up those same columns. The caller sets notToWrap,
' bViewCostsAndRates and currencyType before the run. ReportStart then applies the currency
' heading and hides the cost headings. The Format handlers for Detail, GroupFooter2, GroupFooter1
' and ReportFooter fire in that section order, and each derives its billable, non-billable and
' margin shares from the values in its own section.
Namespace Reports.StandardReports

    ''' <summary>
    ''' Time analysis report with two group levels. The percentage boxes are unbound and are filled
    ''' in the Format handlers. The GF1 and GF2 boxes are subtotals that reset per group, and the
    ''' ReportFooter boxes are grand totals.
    ''' </summary>
    Public Class rptTimeAnalysis
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase
        ''' <summary>
        ''' When True, the wrap and number formats are switched in Detail_Format and in the group
        ''' footers.
        ''' </summary>
        Public notToWrap As Boolean
        ''' <summary>
        ''' Defaults to False, so the cost and margin columns stay hidden unless the caller enables
        ''' them before the report runs.
        ''' </summary>
        Public bViewCostsAndRates As Boolean = False
        ''' <summary>
        ''' Copied into the currency heading at ReportStart, so it must be set before the report
        ''' runs.
        ''' </summary>
        Public currencyType As String

        ''' <summary>
        ''' WithEvents is what lets the Handles clauses below attach to Detail.Format,
        ''' GroupFooter1.Format, GroupFooter2.Format and ReportFooter.Format. Removing it from a
        ''' section that has a handler stops that handler from running.
        ''' </summary>
        Public WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Public WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Public WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
        ''' <summary>
        ''' These three boxes sit inside the detail row's first 1.75 inches, the same span as
        ''' txtDetail, split into widths of 0.49, 0.823 and 0.437 inches. This class gives them no
        ''' DataField and assigns them no text.
        ''' </summary>
        Public WithEvents txtGroup1 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Public WithEvents txtGroup2 As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Public WithEvents txtGroup3 As GrapeCity.ActiveReports.SectionReportModel.TextBox

        ''' <summary>
        ''' InitializeComponent does not assign this field. The report's DataSource is the local
        ''' dataSource1 created there, with an empty connection string and SQL.
        ''' </summary>
        Public ds As GrapeCity.ActiveReports.Data.OleDBDataSource = Nothing
        ''' <summary>
        ''' The page header column headings. Field7 spans the three hours columns in the top row,
        ''' and txtCurrencyType spans the gross, cost, margin and margin % columns from 4.75 to
        ''' 7.625 inches. Their Name values are also the keys in the loadLanguage table.
        ''' </summary>
        Private Field2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field7 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field14 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field24 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtCurrencyType As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The group header boxes have no DataField and span the full 7.625 inch print width.
        ''' GroupFooter1 and GroupFooter2 may switch them to NoWrap.
        ''' </summary>
        Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The detail row boxes. The hours and money boxes are bound to columns. txtPercBillable,
        ''' txtPercNonBillable and txtAmountPerc are unbound, and Detail_Format sets them for each
        ''' row.
        ''' </summary>
        Private txtPercNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtNonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtPercBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtActualHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtMarginAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtCostAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGrossAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtAmountPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' SubTotal boxes with SummaryGroup GroupHeader2, so each sum restarts when that group
        ''' changes. The three Perc boxes are unbound and are set in GroupFooter2_Format.
        ''' </summary>
        Private txtGF2PercNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF2NonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF2BillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF2PercBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF2TotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF2MarginAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF2CostAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF2GrossAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF2AmountPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Same layout as the GF2 boxes, but summed over GroupHeader1, which encloses GroupHeader2
        ''' in the section order.
        ''' </summary>
        Private txtGF1PercNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF1NonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF1BillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF1PercBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF1TotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF1MarginAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF1CostAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF1GrossAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGF1AmountPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' GrandTotal boxes summed over the whole run. Their borders are a solid top and a double
        ''' bottom line, unlike the group footers' light grey bottom rule.
        ''' </summary>
        Private txtGrandTotalPercNonBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGrandTotalNonBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGrandTotalBillableHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGrandTotalPercBillable As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGrandTotalHours As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGrandTotalMarginAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGrandTotalCostAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGrandTotalGrossAmount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtGrandTotalAmountPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing

        ''' <summary>
        ''' InitializeComponent runs before loadLanguage, so every control named in the table
        ''' already exists and has its Name when the table is loaded.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' Each key must match a control Name from InitializeComponent, and S_36096 matches the
            ' title key passed to localize in ReportStart. Renaming a control means renaming its
            ' key here. Empty objects carry no translations for that control.
            loadLanguage("{'txtGrandTotalMarginAmount':{},'txtGrandTotalPercBillable':{},'txtGroup1':{},'Field3':{'FR':'Facturable','stringKey':34765,'text':'Billable','ES':'Facturable','DE':'Abzurechnende'},'txtGroup3':{},'Field2':{'FR':'Total','stringKey':34766,'text':'Total','ES':'Total','DE':'gesamt'},'txtGF1MarginAmount':{},'txtGF2GrossAmount':{},'txtGroup2':{},'txtCostAmount':{},'txtHeader2':{},'txtGF1AmountPerc':{},'txtGrandTotalAmountPerc':{},'Field6':{'FR':'Non facturable','stringKey':34767,'text':'Non Billable','ES':'No facturable','DE':'Nicht rechnungsfähig'},'txtBillableHours':{},'Field5':{'FR':'%','stringKey':34768,'text':'%','ES':'%','DE':'%'},'txtGrandTotalGrossAmount':{},'Field4':{'text':'%','stringKey':34768},'txtNonBillableHours':{},'txtGF1GrossAmount':{},'txtGrandTotalPercNonBillable':{},'txtGF2AmountPerc':{},'Field7':{'FR':'Heures','stringKey':34769,'text':'Hours','ES':'Horas','DE':'Stunden'},'S_36096':{'text':'Time Productivity Analysis','DE':'Zeitproduktivitätsanalyse','stringKey':36096,'ES':'Análisis de productividad de tiempo','FR':'Analyse de la productivité du temps'},'txtGF1PercBillable':{},'txtGF1NonBillableHours':{},'txtGF2PercBillable':{},'txtPercNonBillable':{},'txtGF2TotalHours':{},'txtGF2NonBillableHours':{},'txtMarginAmount':{},'txtGF2PercNonBillable':{},'Field13':{'FR':'Coût','stringKey':34771,'text':'Cost','ES':'Costo','DE':'Kosten'},'txtHeader1':{},'txtGrandTotalHours':{},'txtGrandTotalBillableHours':{},'txtGrossAmount':{},'txtGF1PercNonBillable':{},'txtDetail':{},'Field24':{'text':'%','stringKey':34768},'txtPercBillable':{},'Field14':{'FR':'Brut','stringKey':34770,'text':'Gross','ES':'Bruto','DE':'Brutto'},'txtAmountPerc':{},'txtGF2MarginAmount':{},'txtGF2CostAmount':{},'txtGrandTotalCostAmount':{},'Field12':{'FR':'Marge','stringKey':34772,'text':'Margin','ES':'Margen','DE':'Rand'},'txtGF1TotalHours':{},'txtActualHours':{},'txtGF1BillableHours':{},'txtGF2BillableHours':{},'txtGrandTotalNonBillableHours':{},'txtGF1CostAmount':{},'txtCurrencyType':{}}")
        End Sub

        Private Sub InitializeComponent()
            Dim resources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(GetType(rptTimeAnalysis))
            Dim dataSource1 As GrapeCity.ActiveReports.Data.OleDBDataSource = New GrapeCity.ActiveReports.Data.OleDBDataSource
            Me.Detail = New GrapeCity.ActiveReports.SectionReportModel.Detail
            Me.txtPercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtDetail = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtNonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtPercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtActualHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtMarginAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtCostAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtAmountPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGroup1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGroup2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGroup3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.ReportHeader = New GrapeCity.ActiveReports.SectionReportModel.ReportHeader
            Me.ReportFooter = New GrapeCity.ActiveReports.SectionReportModel.ReportFooter
            Me.txtGrandTotalPercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGrandTotalNonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGrandTotalBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGrandTotalPercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGrandTotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGrandTotalMarginAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGrandTotalCostAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGrandTotalGrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGrandTotalAmountPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.PageHeader = New GrapeCity.ActiveReports.SectionReportModel.PageHeader
            Me.Field2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field3 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field4 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field5 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field6 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field7 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field12 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field13 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field14 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.Field24 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtCurrencyType = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.PageFooter = New GrapeCity.ActiveReports.SectionReportModel.PageFooter
            Me.GroupHeader1 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.txtHeader1 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.GroupFooter1 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.txtGF1PercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF1NonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF1BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF1PercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF1TotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF1MarginAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF1CostAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF1GrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF1AmountPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.GroupHeader2 = New GrapeCity.ActiveReports.SectionReportModel.GroupHeader
            Me.txtHeader2 = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.GroupFooter2 = New GrapeCity.ActiveReports.SectionReportModel.GroupFooter
            Me.txtGF2PercNonBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF2NonBillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF2BillableHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF2PercBillable = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF2TotalHours = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF2MarginAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF2CostAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF2GrossAmount = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            Me.txtGF2AmountPerc = New GrapeCity.ActiveReports.SectionReportModel.TextBox
            CType(Me.txtPercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtNonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtPercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtMarginAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCostAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtAmountPerc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGroup1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGroup2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGroup3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalPercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalNonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalPercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalMarginAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalCostAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalGrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGrandTotalAmountPerc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field3, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field4, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field5, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field6, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field7, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field12, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field13, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field14, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.Field24, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtCurrencyType, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1PercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1NonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1PercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1TotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1MarginAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1CostAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1GrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF1AmountPerc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2PercNonBillable, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2NonBillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2BillableHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2PercBillable, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2MarginAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2CostAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2GrossAmount, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.txtGF2AmountPerc, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me, System.ComponentModel.ISupportInitialize).BeginInit()
            '
            'Detail
            '
            Me.Detail.CanShrink = True
            Me.Detail.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtPercNonBillable, Me.txtDetail, Me.txtNonBillableHours, Me.txtBillableHours, Me.txtPercBillable, Me.txtActualHours, Me.txtMarginAmount, Me.txtCostAmount, Me.txtGrossAmount, Me.txtAmountPerc, Me.txtGroup1, Me.txtGroup2, Me.txtGroup3})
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
            Me.txtPercNonBillable.Top = 0.0!
            Me.txtPercNonBillable.Width = 0.375!
            '
            'txtDetail
            '
            Me.txtDetail.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtDetail.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtDetail.Height = 0.125!
            Me.txtDetail.Left = 0.0!
            Me.txtDetail.Name = "txtDetail"
            Me.txtDetail.Style = "font-size: 7pt; text-align: left; vertical-align: middle; ddo-char-set: 1"
            Me.txtDetail.Tag = "detail"
            Me.txtDetail.Text = Nothing
            Me.txtDetail.Top = 0.0!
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
            Me.txtNonBillableHours.Top = 0.0!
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
            Me.txtBillableHours.Top = 0.0!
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
            Me.txtPercBillable.Top = 0.0!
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
            Me.txtActualHours.Top = 0.0!
            Me.txtActualHours.Width = 0.75!
            '
            'txtMarginAmount
            '
            Me.txtMarginAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtMarginAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtMarginAmount.DataField = "Margin"
            Me.txtMarginAmount.Height = 0.125!
            Me.txtMarginAmount.Left = 6.375!
            Me.txtMarginAmount.Name = "txtMarginAmount"
            Me.txtMarginAmount.OutputFormat = resources.GetString("txtMarginAmount.OutputFormat")
            Me.txtMarginAmount.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
            Me.txtMarginAmount.Tag = "detail"
            Me.txtMarginAmount.Text = Nothing
            Me.txtMarginAmount.Top = 0.0!
            Me.txtMarginAmount.Width = 0.875!
            '
            'txtCostAmount
            '
            Me.txtCostAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtCostAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtCostAmount.DataField = "TotalCost"
            Me.txtCostAmount.Height = 0.125!
            Me.txtCostAmount.Left = 5.625!
            Me.txtCostAmount.Name = "txtCostAmount"
            Me.txtCostAmount.OutputFormat = resources.GetString("txtCostAmount.OutputFormat")
            Me.txtCostAmount.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
            Me.txtCostAmount.Tag = "detail"
            Me.txtCostAmount.Text = Nothing
            Me.txtCostAmount.Top = 0.0!
            Me.txtCostAmount.Width = 0.75!
            '
            'txtGrossAmount
            '
            Me.txtGrossAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtGrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGrossAmount.DataField = "BillableAmount"
            Me.txtGrossAmount.Height = 0.125!
            Me.txtGrossAmount.Left = 4.75!
            Me.txtGrossAmount.Name = "txtGrossAmount"
            Me.txtGrossAmount.OutputFormat = resources.GetString("txtGrossAmount.OutputFormat")
            Me.txtGrossAmount.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
            Me.txtGrossAmount.Tag = "detail"
            Me.txtGrossAmount.Text = Nothing
            Me.txtGrossAmount.Top = 0.0!
            Me.txtGrossAmount.Width = 0.875!
            '
            'txtAmountPerc
            '
            Me.txtAmountPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtAmountPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtAmountPerc.Height = 0.125!
            Me.txtAmountPerc.Left = 7.25!
            Me.txtAmountPerc.Name = "txtAmountPerc"
            Me.txtAmountPerc.OutputFormat = resources.GetString("txtAmountPerc.OutputFormat")
            Me.txtAmountPerc.Style = "font-size: 7pt; text-align: right; vertical-align: middle; ddo-char-set: 1"
            Me.txtAmountPerc.Tag = "detail"
            Me.txtAmountPerc.Text = Nothing
            Me.txtAmountPerc.Top = 0.0!
            Me.txtAmountPerc.Width = 0.375!
            '
            'txtGroup1
            '
            Me.txtGroup1.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtGroup1.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGroup1.Height = 0.124!
            Me.txtGroup1.Left = 0.0!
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
            Me.txtGroup2.Top = 0.0!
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
            'ReportHeader
            '
            Me.ReportHeader.Height = 0.0!
            Me.ReportHeader.Name = "ReportHeader"
            '
            'ReportFooter
            '
            Me.ReportFooter.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGrandTotalPercNonBillable, Me.txtGrandTotalNonBillableHours, Me.txtGrandTotalBillableHours, Me.txtGrandTotalPercBillable, Me.txtGrandTotalHours, Me.txtGrandTotalMarginAmount, Me.txtGrandTotalCostAmount, Me.txtGrandTotalGrossAmount, Me.txtGrandTotalAmountPerc})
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
            Me.txtGrandTotalPercNonBillable.Top = 0.0!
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
            Me.txtGrandTotalNonBillableHours.Top = 0.0!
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
            Me.txtGrandTotalBillableHours.Top = 0.0!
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
            Me.txtGrandTotalPercBillable.Top = 0.0!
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
            Me.txtGrandTotalHours.Top = 0.0!
            Me.txtGrandTotalHours.Width = 0.75!
            '
            'txtGrandTotalMarginAmount
            '
            Me.txtGrandTotalMarginAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            Me.txtGrandTotalMarginAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGrandTotalMarginAmount.DataField = "Margin"
            Me.txtGrandTotalMarginAmount.Height = 0.125!
            Me.txtGrandTotalMarginAmount.Left = 6.375!
            Me.txtGrandTotalMarginAmount.Name = "txtGrandTotalMarginAmount"
            Me.txtGrandTotalMarginAmount.OutputFormat = resources.GetString("txtGrandTotalMarginAmount.OutputFormat")
            Me.txtGrandTotalMarginAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGrandTotalMarginAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
            Me.txtGrandTotalMarginAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGrandTotalMarginAmount.Text = Nothing
            Me.txtGrandTotalMarginAmount.Top = 0.0!
            Me.txtGrandTotalMarginAmount.Width = 0.875!
            '
            'txtGrandTotalCostAmount
            '
            Me.txtGrandTotalCostAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            Me.txtGrandTotalCostAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGrandTotalCostAmount.DataField = "TotalCost"
            Me.txtGrandTotalCostAmount.Height = 0.125!
            Me.txtGrandTotalCostAmount.Left = 5.625!
            Me.txtGrandTotalCostAmount.Name = "txtGrandTotalCostAmount"
            Me.txtGrandTotalCostAmount.OutputFormat = resources.GetString("txtGrandTotalCostAmount.OutputFormat")
            Me.txtGrandTotalCostAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGrandTotalCostAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
            Me.txtGrandTotalCostAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGrandTotalCostAmount.Text = Nothing
            Me.txtGrandTotalCostAmount.Top = 0.0!
            Me.txtGrandTotalCostAmount.Width = 0.75!
            '
            'txtGrandTotalGrossAmount
            '
            Me.txtGrandTotalGrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            Me.txtGrandTotalGrossAmount.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGrandTotalGrossAmount.DataField = "BillableAmount"
            Me.txtGrandTotalGrossAmount.Height = 0.125!
            Me.txtGrandTotalGrossAmount.Left = 4.75!
            Me.txtGrandTotalGrossAmount.Name = "txtGrandTotalGrossAmount"
            Me.txtGrandTotalGrossAmount.OutputFormat = resources.GetString("txtGrandTotalGrossAmount.OutputFormat")
            Me.txtGrandTotalGrossAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGrandTotalGrossAmount.SummaryRunning = GrapeCity.ActiveReports.SectionReportModel.SummaryRunning.All
            Me.txtGrandTotalGrossAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.GrandTotal
            Me.txtGrandTotalGrossAmount.Text = Nothing
            Me.txtGrandTotalGrossAmount.Top = 0.0!
            Me.txtGrandTotalGrossAmount.Width = 0.875!
            '
            'txtGrandTotalAmountPerc
            '
            Me.txtGrandTotalAmountPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Double
            Me.txtGrandTotalAmountPerc.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGrandTotalAmountPerc.Height = 0.125!
            Me.txtGrandTotalAmountPerc.Left = 7.25!
            Me.txtGrandTotalAmountPerc.Name = "txtGrandTotalAmountPerc"
            Me.txtGrandTotalAmountPerc.OutputFormat = resources.GetString("txtGrandTotalAmountPerc.OutputFormat")
            Me.txtGrandTotalAmountPerc.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGrandTotalAmountPerc.Text = Nothing
            Me.txtGrandTotalAmountPerc.Top = 0.0!
            Me.txtGrandTotalAmountPerc.Width = 0.375!
            '
            'PageHeader
            '
            Me.PageHeader.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.Field2, Me.Field3, Me.Field4, Me.Field5, Me.Field6, Me.Field7, Me.Field12, Me.Field13, Me.Field14, Me.Field24, Me.txtCurrencyType})
            Me.PageHeader.Height = 0.3645833!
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
            Me.Field7.Height = 0.1875!
            Me.Field7.Left = 1.75!
            Me.Field7.Name = "Field7"
            Me.Field7.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.Field7.Tag = "heading"
            Me.Field7.Text = "Hours"
            Me.Field7.Top = 0.0!
            Me.Field7.Width = 3.0!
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
            Me.Field12.Left = 6.375!
            Me.Field12.Name = "Field12"
            Me.Field12.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.Field12.Tag = "heading"
            Me.Field12.Text = "Margin"
            Me.Field12.Top = 0.1875!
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
            Me.Field13.Text = "Cost"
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
            Me.Field14.Text = "Gross"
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
            Me.Field24.Left = 7.25!
            Me.Field24.Name = "Field24"
            Me.Field24.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.Field24.Tag = "heading"
            Me.Field24.Text = "%"
            Me.Field24.Top = 0.1875!
            Me.Field24.Width = 0.375!
            '
            'txtCurrencyType
            '
            Me.txtCurrencyType.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtCurrencyType.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtCurrencyType.Border.LeftColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtCurrencyType.Border.LeftStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtCurrencyType.Border.RightColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtCurrencyType.Border.RightStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtCurrencyType.Border.TopColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
            Me.txtCurrencyType.Border.TopStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtCurrencyType.Height = 0.1875!
            Me.txtCurrencyType.Left = 4.75!
            Me.txtCurrencyType.Name = "txtCurrencyType"
            Me.txtCurrencyType.Style = "color: Black; font-size: 7pt; font-weight: bold; text-align: center; vertical-ali" &
    "gn: middle; ddo-char-set: 1"
            Me.txtCurrencyType.Tag = "heading"
            Me.txtCurrencyType.Top = 0.0!
            Me.txtCurrencyType.Width = 2.875!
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
            Me.GroupHeader1.Height = 0.15625!
            Me.GroupHeader1.KeepTogether = True
            Me.GroupHeader1.Name = "GroupHeader1"
            Me.GroupHeader1.RepeatStyle = GrapeCity.ActiveReports.SectionReportModel.RepeatStyle.OnPage
            '
            'txtHeader1
            '
            Me.txtHeader1.Height = 0.125!
            Me.txtHeader1.Left = 0.0!
            Me.txtHeader1.Name = "txtHeader1"
            Me.txtHeader1.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; dd" &
    "o-char-set: 1"
            Me.txtHeader1.Text = Nothing
            Me.txtHeader1.Top = 0.0!
            Me.txtHeader1.Width = 7.625!
            '
            'GroupFooter1
            '
            Me.GroupFooter1.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF1PercNonBillable, Me.txtGF1NonBillableHours, Me.txtGF1BillableHours, Me.txtGF1PercBillable, Me.txtGF1TotalHours, Me.txtGF1MarginAmount, Me.txtGF1CostAmount, Me.txtGF1GrossAmount, Me.txtGF1AmountPerc})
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
            Me.txtGF1PercNonBillable.Top = 0.0!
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
            Me.txtGF1NonBillableHours.Top = 0.0!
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
            Me.txtGF1BillableHours.Top = 0.0!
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
            Me.txtGF1PercBillable.Top = 0.0!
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
            Me.txtGF1TotalHours.Top = 0.0!
            Me.txtGF1TotalHours.Width = 0.75!
            '
            'txtGF1MarginAmount
            '
            Me.txtGF1MarginAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtGF1MarginAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF1MarginAmount.DataField = "Margin"
            Me.txtGF1MarginAmount.Height = 0.125!
            Me.txtGF1MarginAmount.Left = 6.375!
            Me.txtGF1MarginAmount.Name = "txtGF1MarginAmount"
            Me.txtGF1MarginAmount.OutputFormat = resources.GetString("txtGF1MarginAmount.OutputFormat")
            Me.txtGF1MarginAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGF1MarginAmount.SummaryGroup = "GroupHeader1"
            Me.txtGF1MarginAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF1MarginAmount.Text = Nothing
            Me.txtGF1MarginAmount.Top = 0.0!
            Me.txtGF1MarginAmount.Width = 0.875!
            '
            'txtGF1CostAmount
            '
            Me.txtGF1CostAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtGF1CostAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF1CostAmount.DataField = "TotalCost"
            Me.txtGF1CostAmount.Height = 0.125!
            Me.txtGF1CostAmount.Left = 5.625!
            Me.txtGF1CostAmount.Name = "txtGF1CostAmount"
            Me.txtGF1CostAmount.OutputFormat = resources.GetString("txtGF1CostAmount.OutputFormat")
            Me.txtGF1CostAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGF1CostAmount.SummaryGroup = "GroupHeader1"
            Me.txtGF1CostAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF1CostAmount.Text = Nothing
            Me.txtGF1CostAmount.Top = 0.0!
            Me.txtGF1CostAmount.Width = 0.75!
            '
            'txtGF1GrossAmount
            '
            Me.txtGF1GrossAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtGF1GrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF1GrossAmount.DataField = "BillableAmount"
            Me.txtGF1GrossAmount.Height = 0.125!
            Me.txtGF1GrossAmount.Left = 4.75!
            Me.txtGF1GrossAmount.Name = "txtGF1GrossAmount"
            Me.txtGF1GrossAmount.OutputFormat = resources.GetString("txtGF1GrossAmount.OutputFormat")
            Me.txtGF1GrossAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGF1GrossAmount.SummaryGroup = "GroupHeader1"
            Me.txtGF1GrossAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF1GrossAmount.Text = Nothing
            Me.txtGF1GrossAmount.Top = 0.0!
            Me.txtGF1GrossAmount.Width = 0.875!
            '
            'txtGF1AmountPerc
            '
            Me.txtGF1AmountPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtGF1AmountPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF1AmountPerc.Height = 0.125!
            Me.txtGF1AmountPerc.Left = 7.25!
            Me.txtGF1AmountPerc.Name = "txtGF1AmountPerc"
            Me.txtGF1AmountPerc.OutputFormat = resources.GetString("txtGF1AmountPerc.OutputFormat")
            Me.txtGF1AmountPerc.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGF1AmountPerc.Text = Nothing
            Me.txtGF1AmountPerc.Top = 0.0!
            Me.txtGF1AmountPerc.Width = 0.375!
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
            Me.txtHeader2.Left = 0.0!
            Me.txtHeader2.Name = "txtHeader2"
            Me.txtHeader2.Style = "font-size: 7pt; font-weight: bold; text-align: left; vertical-align: middle; dd" &
    "o-char-set: 1"
            Me.txtHeader2.Text = Nothing
            Me.txtHeader2.Top = 0.0!
            Me.txtHeader2.Width = 7.625!
            '
            'GroupFooter2
            '
            Me.GroupFooter2.Controls.AddRange(New GrapeCity.ActiveReports.SectionReportModel.ARControl() {Me.txtGF2PercNonBillable, Me.txtGF2NonBillableHours, Me.txtGF2BillableHours, Me.txtGF2PercBillable, Me.txtGF2TotalHours, Me.txtGF2MarginAmount, Me.txtGF2CostAmount, Me.txtGF2GrossAmount, Me.txtGF2AmountPerc})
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
            Me.txtGF2PercNonBillable.Top = 0.0!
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
            Me.txtGF2NonBillableHours.Top = 0.0!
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
            Me.txtGF2BillableHours.Top = 0.0!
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
            Me.txtGF2PercBillable.Top = 0.0!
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
            Me.txtGF2TotalHours.Top = 0.0!
            Me.txtGF2TotalHours.Width = 0.75!
            '
            'txtGF2MarginAmount
            '
            Me.txtGF2MarginAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtGF2MarginAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF2MarginAmount.DataField = "Margin"
            Me.txtGF2MarginAmount.Height = 0.125!
            Me.txtGF2MarginAmount.Left = 6.375!
            Me.txtGF2MarginAmount.Name = "txtGF2MarginAmount"
            Me.txtGF2MarginAmount.OutputFormat = resources.GetString("txtGF2MarginAmount.OutputFormat")
            Me.txtGF2MarginAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGF2MarginAmount.SummaryGroup = "GroupHeader2"
            Me.txtGF2MarginAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF2MarginAmount.Text = Nothing
            Me.txtGF2MarginAmount.Top = 0.0!
            Me.txtGF2MarginAmount.Width = 0.875!
            '
            'txtGF2CostAmount
            '
            Me.txtGF2CostAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtGF2CostAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF2CostAmount.DataField = "TotalCost"
            Me.txtGF2CostAmount.Height = 0.125!
            Me.txtGF2CostAmount.Left = 5.625!
            Me.txtGF2CostAmount.Name = "txtGF2CostAmount"
            Me.txtGF2CostAmount.OutputFormat = resources.GetString("txtGF2CostAmount.OutputFormat")
            Me.txtGF2CostAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGF2CostAmount.SummaryGroup = "GroupHeader2"
            Me.txtGF2CostAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF2CostAmount.Text = Nothing
            Me.txtGF2CostAmount.Top = 0.0!
            Me.txtGF2CostAmount.Width = 0.75!
            '
            'txtGF2GrossAmount
            '
            Me.txtGF2GrossAmount.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtGF2GrossAmount.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF2GrossAmount.DataField = "BillableAmount"
            Me.txtGF2GrossAmount.Height = 0.125!
            Me.txtGF2GrossAmount.Left = 4.75!
            Me.txtGF2GrossAmount.Name = "txtGF2GrossAmount"
            Me.txtGF2GrossAmount.OutputFormat = resources.GetString("txtGF2GrossAmount.OutputFormat")
            Me.txtGF2GrossAmount.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGF2GrossAmount.SummaryGroup = "GroupHeader2"
            Me.txtGF2GrossAmount.SummaryType = GrapeCity.ActiveReports.SectionReportModel.SummaryType.SubTotal
            Me.txtGF2GrossAmount.Text = Nothing
            Me.txtGF2GrossAmount.Top = 0.0!
            Me.txtGF2GrossAmount.Width = 0.875!
            '
            'txtGF2AmountPerc
            '
            Me.txtGF2AmountPerc.Border.BottomColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer), CType(CType(192, Byte), Integer))
            Me.txtGF2AmountPerc.Border.BottomStyle = GrapeCity.ActiveReports.BorderLineStyle.Solid
            Me.txtGF2AmountPerc.Height = 0.125!
            Me.txtGF2AmountPerc.Left = 7.25!
            Me.txtGF2AmountPerc.Name = "txtGF2AmountPerc"
            Me.txtGF2AmountPerc.OutputFormat = resources.GetString("txtGF2AmountPerc.OutputFormat")
            Me.txtGF2AmountPerc.Style = "font-size: 7pt; text-align: right; ddo-char-set: 1"
            Me.txtGF2AmountPerc.Text = Nothing
            Me.txtGF2AmountPerc.Top = 0.0!
            Me.txtGF2AmountPerc.Width = 0.375!
            '
            'rptTimeAnalysis
            '
            Me.MasterReport = False
            dataSource1.ConnectionString = ""
            dataSource1.SQL = ""
            Me.DataSource = dataSource1
            Me.PageSettings.Margins.Bottom = 0.5!
            Me.PageSettings.Margins.Left = 0.5!
            Me.PageSettings.Margins.Right = 0.5!
            Me.PageSettings.Margins.Top = 0.5!
            Me.PageSettings.PaperHeight = 11.0!
            Me.PageSettings.PaperWidth = 8.5!
            Me.PrintWidth = 7.666667!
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
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 16pt; font-size-adjust: inherit; font-stretch: inherit", "Heading1", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: Times New Roman; font-style: italic; font-variant: inherit; font-weight: bold;" &
            " font-size: 14pt; font-size-adjust: inherit; font-stretch: inherit", "Heading2", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("font-family: inherit; font-style: inherit; font-variant: inherit; font-weight: bold; font-s" &
            "ize: 13pt; font-size-adjust: inherit; font-stretch: inherit", "Heading3", "Normal"))
            Me.StyleSheet.Add(New DDCssLib.StyleSheetRule("", "Heading4", "Normal"))
            CType(Me.txtPercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtDetail, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtNonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtPercBillable, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtActualHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtMarginAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCostAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtAmountPerc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGroup1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGroup2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGroup3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalPercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalNonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalPercBillable, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalMarginAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalCostAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalGrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGrandTotalAmountPerc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field3, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field4, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field5, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field6, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field7, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field12, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field13, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field14, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.Field24, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtCurrencyType, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHeader1, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1PercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1NonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1PercBillable, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1TotalHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1MarginAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1CostAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1GrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF1AmountPerc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtHeader2, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2PercNonBillable, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2NonBillableHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2BillableHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2PercBillable, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2TotalHours, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2MarginAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2CostAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2GrossAmount, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.txtGF2AmountPerc, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me, System.ComponentModel.ISupportInitialize).EndInit()

        End Sub

        ''' <summary>
        ''' ReportStart fires once, before any section is formatted. Hiding the headings here covers
        ''' the first page header, and Detail_Format repeats the same hiding for every row.
        ''' </summary>
        Private Sub rptTimeAnalysis_ReportStart(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.ReportStart
            ' 36096 is the string key that loadLanguage registers as S_36096.
            setLayout(Me, localize("|36096|Time Productivity Analysis|"), 1, "", 1, Nothing, "")
            ' The field is copied as is. If the caller never set currencyType, the heading gets
            ' Nothing.
            txtCurrencyType.Text = currencyType
            ' Field12, Field13 and Field24 are the Margin, Cost and margin % headings at 6.375,
            ' 5.625 and 7.25 inches. The matching data boxes are hidden separately in each Format
            ' handler.
            If Not bViewCostsAndRates Then
                Field12.Visible = False
                Field13.Visible = False
                Field24.Visible = False
                ' With the cost columns hidden, only the gross column remains under the 2.875 inch
                ' currency heading. Left alignment puts the text over that column.
                txtCurrencyType.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
            End If
        End Sub

        ''' <summary>
        ''' The footer boxes get NoWrap here too. That works only because Detail formats before
        ''' GroupFooter2, GroupFooter1 and ReportFooter in the section order. The header hiding in
        ''' this handler depends on the same order.
        ''' </summary>
        Private Sub Detail_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles Detail.Format
            ' These assignments run on every detail row and keep their values after that row. Rows
            ' formatted later, and footers formatted after the first row, see the NoWrap setting.
            If notToWrap Then
                txtDetail.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtPercBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                ' The subtotal and grand total percentage boxes are set here and not in their own
                ' handlers. Only their group headers get NoWrap in GroupFooter1_Format and
                ' GroupFooter2_Format.
                txtGF1PercBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF2PercBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGrandTotalPercBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtPercNonBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF1PercNonBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF2PercNonBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGrandTotalPercNonBillable.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtAmountPerc.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF1AmountPerc.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF2AmountPerc.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGrandTotalAmountPerc.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtActualHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF2TotalHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF1TotalHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGrandTotalHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF1BillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF2BillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGrandTotalBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtNonBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF1NonBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF2NonBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGrandTotalNonBillableHours.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGrossAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF1GrossAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF2GrossAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGrandTotalGrossAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtCostAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF1CostAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF2CostAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGrandTotalCostAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtMarginAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF1MarginAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGF2MarginAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
                txtGrandTotalMarginAmount.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap

                ' This format is applied only when notToWrap is set; otherwise the resource format
                ' stays. It uses thousands separators, two decimals and parentheses for negatives,
                ' so -1234.5 shows as (1,234.50).
                txtActualHours.OutputFormat = "#,##0.00;(#,##0.00)"
                txtBillableHours.OutputFormat = "#,##0.00;(#,##0.00)"
                txtNonBillableHours.OutputFormat = "#,##0.00;(#,##0.00)"
                ' The three money columns get the same two-decimal pattern as the hours. Only the
                ' detail boxes are reassigned, so every footer total keeps its resource
                ' OutputFormat even when notToWrap is set.
                txtGrossAmount.OutputFormat = "#,##0.00;(#,##0.00)"
                txtCostAmount.OutputFormat = "#,##0.00;(#,##0.00)"
                txtMarginAmount.OutputFormat = "#,##0.00;(#,##0.00)"
            End If

            ' Without rights, the margin, cost and margin % columns and their headings are hidden
            ' on every detail row. The currency heading is realigned so it does not centre over
            ' the hidden columns.
            If Not bViewCostsAndRates Then
                Field12.Visible = False
                Field13.Visible = False
                Field24.Visible = False
                ' The three detail data boxes are hidden only here. Their group and grand total
                ' counterparts are hidden in their own section handlers, because each section
                ' formats on its own.
                txtMarginAmount.Visible = False
                txtCostAmount.Visible = False
                txtAmountPerc.Visible = False
                txtCurrencyType.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
            End If

            'Margin % Calcs
            If txtGrossAmount.Value = 0 Then
                ' Zero gross gives a 0 share instead of a division. For example, margin 50 on
                ' gross 0 shows 0.
                txtAmountPerc.Value = 0
            Else
                ' The margin share is a fraction formatted by OutputFormat. For example, margin
                ' 250 on gross 1000 gives 0.25. The zero test above keeps a zero gross from
                ' producing Infinity or NaN in the Double division.
                txtAmountPerc.Value = CDbl(txtMarginAmount.Value) / CDbl(txtGrossAmount.Value)

            End If

            ' The test and both divisions use the bound Value of the current row, not its
            ' formatted Text. The notToWrap OutputFormat change above therefore does not affect
            ' the shares.
            If txtActualHours.Value = 0 Then
                txtPercBillable.Value = 0
                txtPercNonBillable.Value = 0
            Else
                ' Each share is a fraction of actual hours, so 6 billable of 8 hours gives 0.75.
                ' Zero actual hours is handled above and shows 0.
                txtPercBillable.Value = txtBillableHours.Value / txtActualHours.Value
                ' For example, 2 non-billable of 8 actual hours gives 0.25. The result is left as
                ' a fraction for the box's resource OutputFormat to render.
                txtPercNonBillable.Value = txtNonBillableHours.Value / txtActualHours.Value
            End If
        End Sub

        ''' <summary>
        ''' Formats the first group level's totals and computes its billable and margin shares from
        ''' the subtotals.
        ''' </summary>
        Private Sub GroupFooter1_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter1.Format
            ' The header box is set here, in the footer. The change therefore affects group
            ' headers formatted after this footer.
            If notToWrap Then
                txtHeader1.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            End If

            ' The hidden boxes still sum, because visibility does not affect the summary.
            If Not bViewCostsAndRates Then
                txtGF1MarginAmount.Visible = False
                txtGF1CostAmount.Visible = False
                txtGF1AmountPerc.Visible = False
            End If

            ' The test and the division below work on the displayed Text, which VB converts back
            ' to a number. The subtotal OutputFormat must therefore produce text that parses under
            ' the current culture.
            If txtGF1TotalHours.Text = 0 Then
                ' The zero case writes the literal "0%", which is what FormatPercent with 0
                ' decimals produces in the other branch. Both branches therefore show the same
                ' shape of text.
                txtGF1PercBillable.Text = "0%"
                txtGF1PercNonBillable.Text = "0%"
            Else
                ' Writing Text directly bypasses the OutputFormat of the percentage box.
                ' FormatPercent with 0 decimals turns 6 billable of 8 hours into "75%".
                txtGF1PercBillable.Text = FormatPercent(txtGF1BillableHours.Text / txtGF1TotalHours.Text, 0)
                txtGF1PercNonBillable.Text = FormatPercent(txtGF1NonBillableHours.Text / txtGF1TotalHours.Text, 0)
            End If

            ' Unlike the hour shares above, the margin share uses Value and stays a fraction
            ' formatted by OutputFormat. For example, a subtotal margin of 500 on gross 2000 gives
            ' 0.25.
            If txtGF1GrossAmount.Value = 0 Then
                txtGF1AmountPerc.Value = 0
            Else
                txtGF1AmountPerc.Value = CDbl(txtGF1MarginAmount.Value) / CDbl(txtGF1GrossAmount.Value)
            End If

        End Sub

        ''' <summary>
        ''' Same rules as GroupFooter1 for the second group level.
        ''' </summary>
        Private Sub GroupFooter2_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles GroupFooter2.Format
            ' Like GroupFooter1, this changes txtHeader2 only for group headers formatted after
            ' this footer.
            If notToWrap Then
                txtHeader2.WrapMode = GrapeCity.ActiveReports.Document.Section.WrapMode.NoWrap
            End If

            If Not bViewCostsAndRates Then
                txtGF2MarginAmount.Visible = False
                txtGF2CostAmount.Visible = False
                txtGF2AmountPerc.Visible = False
                ' The hidden margin box is moved to 4.75 inches, the gross column's position.
                ' GroupFooter1_Format makes no such move for txtGF1MarginAmount.
                txtGF2MarginAmount.Left = 4.75!
            End If

            ' The zero test reads the displayed Text, which VB converts to a number. The divisions
            ' in the other branch read Value. Both must agree on zero for the "0%" case to match.
            If txtGF2TotalHours.Text = 0 Then
                txtGF2PercBillable.Text = "0%"
                txtGF2PercNonBillable.Text = "0%"
            Else
                ' This level divides the summed Values rather than the displayed Text, so the
                ' result does not depend on OutputFormat.
                txtGF2PercBillable.Text = FormatPercent(CDbl(txtGF2BillableHours.Value) / CDbl(txtGF2TotalHours.Value), 0)
                txtGF2PercNonBillable.Text = FormatPercent(CDbl(txtGF2NonBillableHours.Value) / CDbl(txtGF2TotalHours.Value), 0)
            End If

            ' Same zero-gross rule as the detail row. Margin 300 on gross 1200 gives 0.25, left as
            ' a fraction for OutputFormat.
            If txtGF2GrossAmount.Value = 0 Then
                txtGF2AmountPerc.Value = 0
            Else
                txtGF2AmountPerc.Value = CDbl(txtGF2MarginAmount.Value) / CDbl(txtGF2GrossAmount.Value)
            End If

        End Sub

        ''' <summary>
        ''' Computes grand total shares with the same zero-hours and zero-gross rules as the group
        ''' footers.
        ''' </summary>
        Private Sub ReportFooter_Format(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReportFooter.Format
            ' The grand total cost and margin boxes are hidden only in this handler. They keep
            ' summing while hidden.
            If Not bViewCostsAndRates Then
                txtGrandTotalMarginAmount.Visible = False
                txtGrandTotalCostAmount.Visible = False
                txtGrandTotalAmountPerc.Visible = False
                ' As in GroupFooter2, the hidden margin box is moved onto the gross column's
                ' position at 4.75 inches.
                txtGrandTotalMarginAmount.Left = 4.75!
            End If

            ' The grand total boxes use SummaryType GrandTotal with SummaryRunning All, so at this
            ' point they hold sums over every detail row.
            If CDbl(txtGrandTotalHours.Value) = 0 Then
                ' The literal "0%" matches what FormatPercent with 0 decimals writes in the other
                ' branch.
                txtGrandTotalPercBillable.Text = "0%"
                txtGrandTotalPercNonBillable.Text = "0%"
            Else
                ' For example, 120 billable of 160 total hours gives 0.75, which FormatPercent
                ' with 0 decimals writes as "75%". The division reads Value, so the footer
                ' OutputFormat does not affect it.
                txtGrandTotalPercBillable.Text = FormatPercent(CDbl(txtGrandTotalBillableHours.Value) / CDbl(txtGrandTotalHours.Value), 0)
                txtGrandTotalPercNonBillable.Text = FormatPercent(CDbl(txtGrandTotalNonBillableHours.Value) / CDbl(txtGrandTotalHours.Value), 0)
            End If

            ' A zero grand gross shows 0 instead of dividing.
            If txtGrandTotalGrossAmount.Value = 0 Then
                txtGrandTotalAmountPerc.Value = 0
            Else
                ' For example, a grand margin of 2500 on gross 10000 gives 0.25. The fraction is
                ' rendered by txtGrandTotalAmountPerc's resource OutputFormat, not by
                ' FormatPercent.
                txtGrandTotalAmountPerc.Value = CDbl(txtGrandTotalMarginAmount.Value) / CDbl(txtGrandTotalGrossAmount.Value)
            End If

        End Sub

    End Class

End Namespace
