' Declares the layout members of a project profit section report built on ActiveReportBase: eleven
' report sections, the column heading boxes, and five parallel sets of amount boxes. The sets
' share one column vocabulary, with prefix d for the detail row, g3, g2 and g1 for the three group
' levels and gt for the grand total. Each set holds the same 17 boxes plus a rule line. The
' constructor runs the base constructor, then InitializeComponent, then passes loadLanguage a
' caption map keyed by these control names. Public flags and controls can be set from outside the
' class after construction.
Imports GrapeCity.ActiveReports.Document.Section
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports.Aggregates
Imports GALTEVIO.Framework.Reports
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.Extensions

Namespace Reports.StandardReports

    Partial Public Class rptProjectProfit
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

#Region " Windows Form Designer generated code "

        ''' <summary>
        ''' Sections are declared WithEvents so that methods of this class can handle their events
        ''' through Handles clauses. Every section and control field starts as Nothing. Each group
        ''' header pairs with the footer of the same number.
        ''' </summary>
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        ''' <summary>
        ''' The three group headers and their footers are Public, unlike the other sections, so code
        ''' outside the class can reach them directly.
        ''' </summary>
        Public WithEvents GroupHeader1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Public WithEvents GroupHeader2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Public WithEvents GroupHeader3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Public WithEvents GroupFooter3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Public WithEvents GroupFooter2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Public WithEvents GroupFooter1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing
        ''' <summary>
        ''' txtCompanyName and txtConditions are Public and have empty entries in the caption map,
        ''' so loadLanguage gives them no caption. Their text has to be assigned elsewhere.
        ''' </summary>
        Public txtCompanyName As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Label6, like Label18 and Label19 further down, has no key in the loadLanguage string, so
        ''' that call does not translate it.
        ''' </summary>
        Private Label6 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Public txtConditions As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Column headings by their default text are: Field5 and TextBox3 Profit, Field6 Budget,
        ''' Field12 Labor, Field13 Billed, Field14 Direct Exp, TextBox1 Other Exp, TextBox2 Project,
        ''' and TextBox16 and TextBox5 VALLELOR. TextBox15, TextBox4, Field24 and TextBox6 are the
        ''' percent headings.
        ''' </summary>
        Private Field5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field12 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field13 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field14 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Field24 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox4 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox5 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox6 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox15 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private TextBox16 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The two billed headings are TextBox controls despite the lbl prefix. Each has its own
        ''' key, 34551 and 34549, in the caption map.
        ''' </summary>
        Private lblBilledToDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private lblBilledDiff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' txtHeader1 to txtHeader3 are Public and have empty map entries, so their text is not set
        ''' by loadLanguage.
        ''' </summary>
        Public txtHeader1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public txtHeader2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public txtHeader3 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' These are the detail-row amount boxes. The same 17 suffixes recur in the g3, g2, g1 and
        ''' gt sets, so adding a column means adding a box to all five sets and a matching key to
        ''' the loadLanguage string.
        ''' </summary>
        Private dPrebilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Labor is Public in every set (dLabor, g3Labor, g2Labor, g1Labor and gtLabor), while its
        ''' neighbours are Private. It is therefore the only amount column reachable from outside
        ''' the class, and renaming it affects any code that uses it there.
        ''' </summary>
        Public dLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' txtDetail is Public and has an empty map entry, so its text comes from somewhere other
        ''' than the caption table.
        ''' </summary>
        Public txtDetail As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private dBudget As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private dProfit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private dBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private dDirectExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private dExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Each Perc box sits beside its Profit box, and each BPerc box beside its BProfit box, in
        ''' every set.
        ''' </summary>
        Private dPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private dBProfit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private dBPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' There are two VALLELOR amounts, each with its own Perc box, which gives four boxes per
        ''' set. They correspond by name to the Double fields VALLELOR1 and VALLELOR2 below.
        ''' </summary>
        Private dVALLELOR1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private dVALLELOR2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private dVALLELOR1Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private dVALLELOR2Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Line1 to Line5 belong in turn to the detail, g3, g2, g1 and gt sets. They carry no text
        ''' and have no language key.
        ''' </summary>
        Private Line1 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        ''' <summary>
        ''' By name, the BilledToDate and BilledDiff boxes correspond to the lblBilledToDate and
        ''' lblBilledDiff headings and to the miShowBilledToDate and miShowBilledDifference flags.
        ''' </summary>
        Private dBilledToDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private dBilledDiff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' DirectExpPrebill has no heading key of its own in the caption map. By name, it and the
        ''' Prebilled boxes pair with miIncludePrebilledCosts.
        ''' </summary>
        Private dDirectExpPrebill As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The g3 set repeats the 17 detail suffixes for group level 3, with Line2 as its rule.
        ''' </summary>
        Private g3Prebilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public g3Labor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3Budget As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3Profit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3Billed As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3DirectExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3Expense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3BProfit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3BPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3VALLELOR1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3VALLELOR2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3VALLELOR1Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3VALLELOR2Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Line2 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private g3BilledToDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3BilledDiff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g3DirectExpPrebill As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The g2 set repeats the same 17 suffixes for group level 2, with Line3 as its rule.
        ''' </summary>
        Private g2Prebilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public g2Labor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2Budget As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2Profit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2Billed As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2DirectExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2Expense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2BProfit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2BPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2VALLELOR1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2VALLELOR2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2VALLELOR1Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2VALLELOR2Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Line3 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private g2BilledToDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2BilledDiff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g2DirectExpPrebill As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The g1 set repeats the same 17 suffixes for group level 1, with Line4 as its rule.
        ''' </summary>
        Private g1Prebilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public g1Labor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1Budget As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1Profit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1Billed As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1DirectExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1Expense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1BProfit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1BPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1VALLELOR1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1VALLELOR2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1VALLELOR1Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1VALLELOR2Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Line4 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private g1BilledToDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1BilledDiff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private g1DirectExpPrebill As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' Unlike the data boxes, txtPageNumber and txtPageCount have non-empty map entries, '#'
        ''' and 'm' (or 'M' in FR/ES/DE), under keys 34544 and 34554.
        ''' </summary>
        Private txtPageNumber As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private txtPageCount As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Label18 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        Private Label19 As GrapeCity.ActiveReports.SectionReportModel.Label = Nothing
        ''' <summary>
        ''' txtDatePrinted is Public with an empty map entry, so the printed date must be assigned
        ''' by other code.
        ''' </summary>
        Public txtDatePrinted As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        ''' <summary>
        ''' The gt set holds the grand-total copy of the 17 boxes, with Line5 as its rule.
        ''' </summary>
        Private gtPrebilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Public gtLabor As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtBudget As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtProfit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtBilled As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtDirectExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtExpense As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtBProfit As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtBPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtVALLELOR1 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtVALLELOR2 As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtVALLELOR1Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtVALLELOR2Perc As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private Line5 As GrapeCity.ActiveReports.SectionReportModel.Line = Nothing
        Private gtBilledToDate As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtBilledDiff As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
        Private gtDirectExpPrebill As GrapeCity.ActiveReports.SectionReportModel.TextBox = Nothing
#End Region

        ''' <summary>
        ''' These switches are Public Integer fields that start at 0. Being Public, they can be
        ''' assigned after New returns. Only their names tie them to the prebilled and billed
        ''' columns.
        ''' </summary>
        Public miIncludePrebilledCosts As Integer = 0
        Public miShowBilledDifference As Integer = 0
        Public miShowBilledToDate As Integer = 0
        ''' <summary>
        ''' All of these values are Double, so each starts at 0 in a new instance. They are Private,
        ''' so only this class can change them.
        ''' </summary>
        Private labor, expense, billed, profit, est, est_profit As Double
        ''' <summary>
        ''' These Double fields share the VALLELOR names with the text boxes but are separate
        ''' values. The boxes avoid a name clash in this class by carrying the d, g3, g2, g1 or gt
        ''' prefix.
        ''' </summary>
        Private VALLELOR1, VALLELOR2 As Double

        ''' <summary>
        ''' The constructor works in a fixed order. MyBase.New sets up ActiveReportBase first.
        ''' InitializeComponent then runs the designer setup. loadLanguage comes last, so its
        ''' caption map, keyed by control name, is applied after that setup is done.
        ''' </summary>
        Public Sub New()
            MyBase.New()
            InitializeComponent()
            ' The keys match the control names declared above, so renaming a control means
            ' renaming its key here as well. An empty {} marks a data box that has no caption.
            ' "text" holds the default caption, FR/ES/DE hold the translations, and stringKey is
            ' shared between captions that are the same. For example, 34545 is used by all four
            ' "%" headings (TextBox15, TextBox4, Field24 and TextBox6), 34552 by both VALLELOR
            ' headings, and 34553 by both Profit headings. Several entries (TextBox4, TextBox3,
            ' TextBox5, Field24 and TextBox6) carry only text and stringKey, with no FR/ES/DE
            ' values. The string must stay valid for the parser: single quotes, with every brace
            ' and comma balanced.
            loadLanguage("{'gtBPerc':{},'g1Expense':{},'g2BPerc':{},'txtPageNumber':{'FR':'#','stringKey':34544,'text':'#','ES':'#','DE':'#'},'txtDetail':{},'TextBox15':{'FR':'%','stringKey':34545,'text':'%','ES':'%','DE':'%'},'TextBox16':{'FR':'VALLELOR (VALLELOR)','stringKey':34552,'text':'VALLELOR','ES':'Vallelor','DE':'Vallelor'},'g2Labor':{},'g3Billed':{},'txtCompanyName':{},'g1Perc':{},'TextBox4':{'stringKey':34545,'text':'%'},'g1VALLELOR2':{},'g1DirectExpense':{},'g1BilledDiff':{},'gtBilledToDate':{},'gtVALLELOR2Perc':{},'g3BilledToDate':{},'Field14':{'FR':'Direct Exp','stringKey':34546,'text':'Direct Exp','ES':'Exp directo','DE':'Direkte Exp'},'g3Profit':{},'Field13':{'FR':'Facturé','stringKey':34547,'text':'Billed','ES':'Facturado','DE':'Abgerechnet'},'Field12':{'FR':'Travail','stringKey':34548,'text':'Labor','ES':'Trabajo','DE':'Arbeit'},'gtVALLELOR1Perc':{},'g3Perc':{},'lblBilledDiff':{'FR':'Diff facturé','stringKey':34549,'text':'Billed Diff','ES':'Diff facturado','DE':'Billed Diff'},'g1Budget':{},'g2DirectExpense':{},'g1BPerc':{},'dDirectExpPrebill':{},'g2VALLELOR1':{},'TextBox2':{'FR':'Projet','stringKey':34550,'text':'Project','ES':'Proyecto','DE':'Projekt'},'dBPerc':{},'g2BilledToDate':{},'lblBilledToDate':{'FR':'Facturé à ce jour','stringKey':34551,'text':'Billed To Date','ES':'Facturado hasta la fecha','DE':'Bis heute abgerechnet'},'dBilledDiff':{},'g2Profit':{},'g3BilledDiff':{},'g2Expense':{},'g1VALLELOR2Perc':{},'dProfit':{},'txtHeader3':{},'g3BProfit':{},'g1BProfit':{},'gtVALLELOR2':{},'dVALLELOR1':{},'g3VALLELOR1':{},'dBudget':{},'dVALLELOR2':{},'g2Budget':{},'dBProfit':{},'gtBilledDiff':{},'Field5':{'FR':'Profit','stringKey':34553,'text':'Profit','ES':'Beneficio','DE':'Gewinn'},'gtDirectExpPrebill':{},'dVALLELOR2Perc':{},'txtHeader1':{},'g1VALLELOR1Perc':{},'g3DirectExpPrebill':{},'dVALLELOR1Perc':{},'dLabor':{},'dExpense':{},'g2BilledDiff':{},'txtPageCount':{'FR':'M','stringKey':34554,'text':'m','ES':'M','DE':'M'},'txtConditions':{},'gtPrebilled':{},'g1Labor':{},'g2Perc':{},'g3VALLELOR2Perc':{},'g3Expense':{},'gtExpense':{},'g3VALLELOR1Perc':{},'g3BPerc':{},'g2VALLELOR1Perc':{},'g1VALLELOR1':{},'gtBilled':{},'g3Labor':{},'Field24':{'stringKey':34545,'text':'%'},'dBilled':{},'TextBox3':{'stringKey':34553,'text':'Profit'},'dPrebilled':{},'g2Billed':{},'txtDatePrinted':{},'g1Billed':{},'gtBProfit':{},'g2VALLELOR2':{},'g1Profit':{},'g1DirectExpPrebill':{},'g1BilledToDate':{},'gtDirectExpense':{},'g2Prebilled':{},'g3VALLELOR2':{},'TextBox5':{'stringKey':34552,'text':'VALLELOR'},'dBilledToDate':{},'Field6':{'FR':'Budget','stringKey':34556,'text':'Budget','ES':'Presupuesto','DE':'Budget'},'g2DirectExpPrebill':{},'gtProfit':{},'g1Prebilled':{},'gtVALLELOR1':{},'dDirectExpense':{},'g3Budget':{},'TextBox1':{'FR':'Autres Exp','stringKey':34555,'text':'Other Exp','ES':'Otro Exp','DE':'Andere Exp'},'g2VALLELOR2Perc':{},'txtHeader2':{},'gtLabor':{},'gtBudget':{},'g3DirectExpense':{},'gtPerc':{},'TextBox6':{'stringKey':34545,'text':'%'},'g2BProfit':{},'g3Prebilled':{},'dPerc':{}}")
        End Sub

    End Class

End Namespace
