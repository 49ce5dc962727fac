' Declares a sectioned report built on ActiveReportBase: a report header and footer, a page header
' and footer, two nested group header and footer pairs, and a detail section, along with the text
' boxes and lines placed in them. The constructor sets up the layout in a fixed order: first the
' base constructor, then the field initializers, then InitializeComponent, then a localization map
' passed to loadLanguage. Public fields let a caller change the calculation settings and reach the
' group sections and header text boxes. Option Strict Off permits late binding and implicit
' narrowing conversions in this class.
Option Strict Off
Option Explicit On
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports
Partial Public Class rptProjectRealization
	Inherits GALTEVIO.Reports.Framework.ActiveReportBase
    ''' <summary>
    ''' Public so a caller can change it after the report is constructed; it starts at 1, and
    ''' customizationMode below starts at 0.
    ''' </summary>
    Public RateCalcMethod As Integer = 1
    Public customizationMode As Integer = 0
    ''' <summary>
    ''' Each of these Doubles starts at 0 under Visual Basic defaults, and they stay private to the
    ''' class.
    ''' </summary>
    Private labor, expense, billed, profit, cost, rate, est, est_profit As Double
    Private VALLELOR1, VALLELOR2 As Double
    Private hours As Double 'Labor hours.
    Private laborIncomeAccountTotal As Double
    Private serviceRev As Double
    Private realizedAvgHourlyCost As Double

    ''' <summary>
    ''' WithEvents lets Handles clauses bind to each section's events; assigning a new section
    ''' object to one of these fields moves those handlers to the new object.
    ''' </summary>
    Private WithEvents ReportHeader As ReportHeader = Nothing
    Private WithEvents PageHeader As PageHeader = Nothing
    ''' <summary>
    ''' The group sections are Public, unlike the report and page sections, so code outside the
    ''' class can reach them.
    ''' </summary>
    Public WithEvents GroupHeader1 As GroupHeader = Nothing
    Public WithEvents GroupHeader2 As GroupHeader = Nothing
    Private WithEvents Detail As Detail = Nothing
    Public WithEvents GroupFooter2 As GroupFooter = Nothing
    Public WithEvents GroupFooter1 As GroupFooter = Nothing
    Private WithEvents PageFooter As PageFooter = Nothing
    Private WithEvents ReportFooter As ReportFooter = Nothing
    ''' <summary>
    ''' Fields initialized to Nothing hold no control until something assigns them, so they must be
    ''' set before the report uses them.
    ''' </summary>
    Public txtCompanyName As TextBox = Nothing
    Private Field13 As TextBox = Nothing
    Private Field14 As TextBox = Nothing
    Private TextBox1 As TextBox = Nothing
    Private TextBox2 As TextBox = Nothing
    Private lblVALLELOR1 As TextBox = Nothing
    Public txtHeader1 As TextBox = Nothing
    Public txtHeader2 As TextBox = Nothing
    Public txtDetail As TextBox = Nothing
    Private dBilled As TextBox = Nothing
    Private dDirectExpense As TextBox = Nothing
    Private dExpense As TextBox = Nothing
    Private dVALLELOR1 As TextBox = Nothing
    Private Line1 As Line = Nothing
    Private g2Billed As TextBox = Nothing
    Private g2DirectExpense As TextBox = Nothing
    Private g2Expense As TextBox = Nothing
    Private g2VALLELOR1 As TextBox = Nothing
    Private Line2 As Line = Nothing
    Private g1Billed As TextBox = Nothing
    Private g1DirectExpense As TextBox = Nothing
    Private g1Expense As TextBox = Nothing
    Private g1VALLELOR1 As TextBox = Nothing
    Private Line3 As Line = Nothing
    Private gtBilled As TextBox = Nothing
    Private gtDirectExpense As TextBox = Nothing
    Private gtExpense As TextBox = Nothing
    Private gtVALLELOR1 As TextBox = Nothing
    ''' <summary>
    ''' These hour text boxes are WithEvents and have no initializer, so they start as Nothing and
    ''' their handlers bind only after assignment.
    ''' </summary>
    Private WithEvents gtdActualHours As TextBox
    Private WithEvents g1dActualHours As TextBox
    Private TextBox3 As TextBox = Nothing
    Private TextBox4 As TextBox = Nothing
    Private WithEvents g2dActualHours As TextBox
    ''' <summary>
    ''' Each measure gets five text boxes with the prefixes lbl, d, g1, g2 and gt, one for each
    ''' section level. They are created by field initializers, which run right after MyBase.New()
    ''' and before InitializeComponent, so they already exist when the layout code runs.
    ''' </summary>
    Private lblVALLELOR1Perc As TextBox = New TextBox()
    Private dVALLELOR1Perc As TextBox = New TextBox()
    Private g1VALLELOR1Perc As TextBox = New TextBox()
    Private g2VALLELOR1Perc As TextBox = New TextBox()
    Private gtVALLELOR1Perc As TextBox = New TextBox()
    Private lblMarkup As TextBox = New TextBox()
    Private dMarkup As TextBox = New TextBox()
    Private g1Markup As TextBox = New TextBox()
    Private g2Markup As TextBox = New TextBox()
    Private gtMarkup As TextBox = New TextBox()
    Private lblLabor As TextBox = New TextBox()
    Private dLabor As TextBox = New TextBox()
    Private g1Labor As TextBox = New TextBox()
    Private g2Labor As TextBox = New TextBox()
    Private gtLabor As TextBox = New TextBox()
    Private lblProfit As TextBox = New TextBox()
    Private dProfit As TextBox = New TextBox()
    Private g1Profit As TextBox = New TextBox()
    Private g2Profit As TextBox = New TextBox()
    Private gtProfit As TextBox = New TextBox()
    Private lblPerc As TextBox = New TextBox()
    Private dPerc As TextBox = New TextBox()
    Private g1Perc As TextBox = New TextBox()
    Private g2Perc As TextBox = New TextBox()
    Private gtPerc As TextBox = New TextBox()
    Private lblActualHours As TextBox = New TextBox()
    Private dActualHours As TextBox = New TextBox()
    Private g1ActualHours As TextBox = New TextBox()
    Private g2ActualHours As TextBox = New TextBox()
    Private gtActualHours As TextBox = New TextBox()
    Private lblVALLELOR2 As TextBox = New TextBox()
    Private dVALLELOR2 As TextBox = New TextBox()
    Private g1VALLELOR2 As TextBox = New TextBox()
    Private g2VALLELOR2 As TextBox = New TextBox()
    Private gtVALLELOR2 As TextBox = New TextBox()
    Private lblLaborInc As TextBox = New TextBox()
    Private dLaborInc As TextBox = New TextBox()
    Private g1LaborInc As TextBox = New TextBox()
    Private g2LaborInc As TextBox = New TextBox()
    Private gtLaborInc As TextBox = New TextBox()
    Private lblHourlyRate As TextBox = New TextBox()
    Private dHourlyRate As TextBox = New TextBox()
    Private g1HourlyRate As TextBox = New TextBox()
    Private g2HourlyRate As TextBox = New TextBox()
    Private gtHourlyRate As TextBox = New TextBox()
    Private lblHourlyCost As TextBox = New TextBox()
    Private dHourlyCost As TextBox = New TextBox()
    Private g1HourlyCost As TextBox = New TextBox()
    Private g2HourlyCost As TextBox = New TextBox()
    Private gtHourlyCost As TextBox = New TextBox()
    Private lblHourlyMargin As TextBox = New TextBox()
    Private dHourlyMargin As TextBox = New TextBox()
    Private g1HourlyMargin As TextBox = New TextBox()
    Private g2HourlyMargin As TextBox = New TextBox()
    Private gtHourlyMargin As TextBox = New TextBox()


    ''' <summary>
    ''' The order matters: the base class is built first, InitializeComponent then creates and
    ''' places the controls, and only after that is the localization map handed over.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        ' Each key in the map names a control or a string entry. Entries with text carry a default
        ' text, a numeric stringKey, and DE, ES and FR variants, while empty braces list a control
        ' with no text of its own. The key lblVALLELOR1 and the control lblVALLELOR1 in this class
        ' must match exactly for an entry to line up with its control.
        Me.loadLanguage("{'g2dActualHours':{},'gtdActualHours':{},'g1dActualHours':{},'gtBilled':{},'S_36039':{'text':'Labor Billed','DE':'Labor Billed','stringKey':36039,'ES':'Facturación laboral','FR':'Travail facturé'},'gtExpense':{},'TextBox1':{'FR':'Direct Exp','stringKey':34557,'text':'Direct Exp','ES':'Exp directo','DE':'Direkte Exp'},'S_36038':{'text':'Profit','DE':'Gewinn','stringKey':36038,'ES':'Beneficio','FR':'Profit'},'TextBox2':{'FR':'Projet','stringKey':34558,'text':'Project','ES':'Proyecto','DE':'Projekt'},'S_36036':{'text':'Realized Rate','DE':'Realisierte Rate','stringKey':36036,'ES':'Tasa de realización','FR':'Taux réalisé'},'S_36037':{'text':'Labor','DE':'Arbeit','stringKey':36037,'ES':'Trabajo','FR':'Travail'},'S_36034':{'text':'In-house Service Revenue','DE':'Inhouse-Service-Einnahmen','stringKey':36034,'ES':'Ingresos de servicio interno','FR':'Recettes de service internes'},'S_36035':{'text':'Actual Hours','DE':'Tatsächliche Stunden','stringKey':36035,'ES':'Horario actual','FR':'Heures réelles'},'g1Expense':{},'dDirectExpense':{},'S_36033':{'text':'Markup on Purchases','DE':'Markup auf Käufe','stringKey':36033,'ES':'Marcado en compras','FR':'Balisage sur les achats'},'g2DirectExpense':{},'Field13':{'FR':'Facturé','stringKey':34559,'text':'Billed','ES':'Facturado','DE':'Abgerechnet'},'txtCompanyName':{},'g1DirectExpense':{},'g2VALLELOR1':{},'txtDetail':{},'g2Expense':{},'g1VALLELOR1':{},'gtDirectExpense':{},'TextBox4':{},'gtVALLELOR1':{},'dVALLELOR1':{},'txtHeader1':{},'dExpense':{},'Field14':{'FR':'Autres Exp','stringKey':34560,'text':'Other Exp','ES':'Otro Exp','DE':'Andere Exp'},'g2Billed':{},'txtHeader2':{},'dBilled':{},'S_36040':{'text':'Labor on Income Accts','DE':'Arbeit auf Einkommens-Accts','stringKey':36040,'ES':'Trabajo en Accts de Ingresos','FR':'Travail sur accts de revenu'},'S_36041':{'text':'Project Hourly Realization Rate','DE':'Projekt Stundenrealisierungsrate','stringKey':36041,'ES':'Tasa de realización por hora del proyecto','FR':'Taux de réalisation horaire du projet'},'lblVALLELOR1':{'FR':'VALLELOR (VALLELOR)','stringKey':34561,'text':'VALLELOR','ES':'Vallelor','DE':'Vallelor'},'g1Billed':{}}")
    End Sub

End Class
End Namespace
