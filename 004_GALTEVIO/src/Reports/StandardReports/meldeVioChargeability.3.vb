' Declares the sections and text boxes of an ActiveReports section report, derived from
' ActiveReportBase, that lays out actual, plan and percentage figures for chargeable and
' non-chargeable hours per person, with two nested group levels and grand-total bands. Every
' section and control is a WithEvents field. The constructor calls InitializeComponent and then
' hands loadLanguage one single-quoted JSON-style map keyed by control name. Each entry in that
' map is either empty or holds a stringKey, English text and, for some keys, FR, ES and DE
' translations. The custom report title uses the same numeric key scheme through localize.
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Export.Pdf
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Components
Imports GALTEVIO.Model

Namespace Reports.StandardReports

    Partial Public Class meldeVioChargeability
        Inherits ActiveReportBase

        ''' <summary>
        ''' Both grouping flags start as False, and nothing in this constructor changes them, so any
        ''' other value has to be set on the instance after it is built.
        ''' </summary>
        Private UseOffice As Boolean = False
        Private UseDepartment As Boolean = False
        ''' <summary>
        ''' The number between the first pair of pipes, 35855, is the same stringKey stored under
        ''' the S_35855 entry of the language map, next to DE, ES and FR forms of this English text.
        ''' As a field initializer, this call runs when the instance is created, before the
        ''' constructor body reaches loadLanguage.
        ''' </summary>
        Private customReportTitle As String = localize("|35855|Custom Utilization Report|")

#Region " Properties "

        ''' <summary>
        ''' Section fields for the report, page, two group levels (office and department by name),
        ''' detail and page footer. Because they are WithEvents, any Handles clause on them binds to
        ''' whatever object is assigned here, so they must be assigned before the report's events
        ''' fire.
        ''' </summary>
        Private WithEvents ReportHeader As ReportHeader = Nothing
        Private WithEvents PageHeader As PageHeader = Nothing
        Private WithEvents ghOffice As GroupHeader = Nothing
        Private WithEvents ghDepartment As GroupHeader = Nothing
        Private WithEvents Detail As Detail = Nothing
        Private WithEvents gfDepartment As GroupFooter = Nothing
        Private WithEvents gfOffice As GroupFooter = Nothing
        Private WithEvents PageFooter As PageFooter = Nothing
        ''' <summary>
        ''' The captions for column-heading boxes such as Field2, Field7, TextBox3 and TextBox71
        ''' come from map entries with the same key, for example Field7 with 'Person' and stringKey
        ''' 33997.
        ''' </summary>
        Private WithEvents Field2 As TextBox = Nothing

        Private WithEvents Field7 As TextBox = Nothing
        Private WithEvents TextBox3 As TextBox = Nothing

        Private WithEvents TextBox4 As TextBox = Nothing

        Private WithEvents TextBox5 As TextBox = Nothing
        Private WithEvents TextBox13 As TextBox = Nothing
        Private WithEvents TextBox14 As TextBox = Nothing

        Private WithEvents TextBox15 As TextBox = Nothing
        Private WithEvents TextBox16 As TextBox = Nothing
        Private WithEvents TextBox17 As TextBox = Nothing
        Private WithEvents TextBox18 As TextBox = Nothing

        Private WithEvents TextBox26 As TextBox = Nothing
        Private WithEvents TextBox27 As TextBox = Nothing
        Private WithEvents TextBox28 As TextBox = Nothing
        Private WithEvents TextBox29 As TextBox = Nothing

        Private WithEvents TextBox71 As TextBox = Nothing

        Private WithEvents TextBox2 As TextBox = Nothing
        Private WithEvents TextBox1 As TextBox = Nothing
        ''' <summary>
        ''' Detail-row boxes for one person. Eleven figure boxes run from txtHoursBillable to
        ''' txtPercTot, in the same column order as the D_, O_ and GT_ sets below.
        ''' </summary>
        Private WithEvents txtHoursBillable As TextBox = Nothing
        Private WithEvents txtName As TextBox = Nothing

        Private WithEvents txtPlanChargeable As TextBox = Nothing
        Private WithEvents txtCHPercOfPlan As TextBox = Nothing
        Private WithEvents txtCHPercTotal As TextBox = Nothing
        Private WithEvents txtNCHActual As TextBox = Nothing

        Private WithEvents txtPlanNonChargeable As TextBox = Nothing
        Private WithEvents txtNCHPercPlan As TextBox = Nothing
        Private WithEvents txtNCHPercTotal As TextBox = Nothing
        Private WithEvents txtHoursTotal As TextBox = Nothing

        Private WithEvents txtPlanTotal As TextBox = Nothing
        Private WithEvents txtPercTot As TextBox = Nothing
        Private WithEvents TextBox72 As TextBox = Nothing

        ''' <summary>
        ''' The first set of eleven totals boxes. Actual and plan values use the D_ prefix, and the
        ''' percentage boxes use the _D suffix on the detail-row names. Keeping the same order
        ''' across the sets lets a column be traced from the detail row to each total band by name.
        ''' </summary>
        Private WithEvents D_CHActual As TextBox = Nothing
        Private WithEvents D_CHPlan As TextBox = Nothing
        Private WithEvents txtCHPercOfPlan_D As TextBox = Nothing
        Private WithEvents txtCHPercTotal_D As TextBox = Nothing
        Private WithEvents D_NCHActual As TextBox = Nothing
        Private WithEvents D_NCPlan As TextBox = Nothing
        Private WithEvents txtNCHPercPlan_D As TextBox = Nothing
        Private WithEvents txtNCHPercTotal_D As TextBox = Nothing
        Private WithEvents D_TotActual As TextBox = Nothing
        Private WithEvents D_TotPlan As TextBox = Nothing
        Private WithEvents txtPercTot_D As TextBox = Nothing

        Private WithEvents Line1 As Line = Nothing
        Private WithEvents TextBox73 As TextBox = Nothing
        Private WithEvents TextBox76 As TextBox = Nothing

        ''' <summary>
        ''' A second set of eleven boxes with the same column pattern, using the O_ prefix and the
        ''' _O suffix. Here O_TotActual sits between the two non-chargeable percentage boxes, but
        ''' the set still covers the same eleven names.
        ''' </summary>
        Private WithEvents O_CHActual As TextBox = Nothing
        Private WithEvents O_CHPlan As TextBox = Nothing
        Private WithEvents txtCHPercOfPlan_O As TextBox = Nothing
        Private WithEvents txtCHPercTotal_O As TextBox = Nothing
        Private WithEvents O_NCHActual As TextBox = Nothing
        Private WithEvents O_NCPlan As TextBox = Nothing
        Private WithEvents txtNCHPercPlan_O As TextBox = Nothing
        Private WithEvents O_TotActual As TextBox = Nothing
        Private WithEvents txtNCHPercTotal_O As TextBox = Nothing
        Private WithEvents O_TotPlan As TextBox = Nothing
        Private WithEvents txtPercTot_O As TextBox = Nothing

        Private WithEvents Line2 As Line = Nothing
        Private WithEvents TextBox74 As TextBox = Nothing
        Private WithEvents TextBox77 As TextBox = Nothing

        ''' <summary>
        ''' A third set of eleven boxes with the same column pattern, using the GT_ prefix and the
        ''' _GT suffix. TextBox75 follows it.
        ''' </summary>
        Private WithEvents GT_CHActual As TextBox = Nothing
        Private WithEvents GT_CHPlan As TextBox = Nothing
        Private WithEvents txtCHPercOfPlan_GT As TextBox = Nothing
        Private WithEvents txtCHPercTotal_GT As TextBox = Nothing
        Private WithEvents GT_NCHActual As TextBox = Nothing
        Private WithEvents GT_NCPlan As TextBox = Nothing
        Private WithEvents txtNCHPercPlan_GT As TextBox = Nothing
        Private WithEvents txtNCHPercTotal_GT As TextBox = Nothing
        Private WithEvents GT_TotActual As TextBox = Nothing
        Private WithEvents GT_TotPlan As TextBox = Nothing
        Private WithEvents txtPercTot_GT As TextBox = Nothing
        Private WithEvents TextBox75 As TextBox = Nothing

        ''' <summary>
        ''' These fields have no explicit initializer. For reference-type fields in Visual Basic,
        ''' that still leaves them as Nothing, the same as the earlier fields that are set to
        ''' Nothing explicitly.
        ''' </summary>
        Private WithEvents txtNCHPercTotal_GT2 As TextBox
        Private WithEvents GT_TotActual2 As TextBox
        Private WithEvents GT_TotPlan2 As TextBox
        Private WithEvents txtPercTot_GT2 As TextBox
        Private WithEvents TextBox90 As TextBox
        Private WithEvents TextBox91 As TextBox
        Private WithEvents TextBox92 As TextBox
        Private WithEvents TextBox93 As TextBox
        Private WithEvents TextBox94 As TextBox
        Private WithEvents TextBox95 As TextBox

        ''' <summary>
        ''' A copy of the D_ column set with a 2 suffix. TextBox100 is placed between the chargeable
        ''' and non-chargeable halves.
        ''' </summary>
        Private WithEvents D_CHActual2 As TextBox
        Private WithEvents D_CHPlan2 As TextBox
        Private WithEvents txtCHPercOfPlan_D2 As TextBox
        Private WithEvents txtCHPercTotal_D2 As TextBox
        Private WithEvents TextBox100 As TextBox
        Private WithEvents D_NCHActual2 As TextBox
        Private WithEvents D_NCPlan2 As TextBox
        Private WithEvents txtNCHPercPlan_D2 As TextBox
        Private WithEvents txtNCHPercTotal_D2 As TextBox
        Private WithEvents D_TotActual2 As TextBox
        Private WithEvents D_TotPlan2 As TextBox
        Private WithEvents txtPercTot_D2 As TextBox

        Private WithEvents TextBox108 As TextBox
        Private WithEvents TextBox109 As TextBox
        Private WithEvents TextBox110 As TextBox
        Private WithEvents TextBox111 As TextBox
        Private WithEvents TextBox112 As TextBox
        Private WithEvents TextBox113 As TextBox

        ''' <summary>
        ''' The percentage-of-total-allocation boxes for each level. TextBox36 and TextBox37 carry
        ''' the '% Tot Alloc' caption under stringKey 33995. Only TextBox36 has translations, and
        ''' TextBox37 holds just the English text and the key.
        ''' </summary>
        Private WithEvents txtPercTotAlloc As TextBox
        Private WithEvents txtPercTotAlloc2 As TextBox
        Private WithEvents txtPercTotAlloc_GT As TextBox
        Private WithEvents txtPercTotAlloc_GT2 As TextBox
        Private WithEvents TextBox36 As TextBox
        Private WithEvents TextBox37 As TextBox
        Private WithEvents txtPercTotAlloc_O As TextBox
        Private WithEvents txtPercTotAlloc_D As TextBox
        Private WithEvents txtPercTotAlloc_D2 As TextBox

        Private WithEvents TextBox19 As TextBox

#End Region

        ''' <summary>
        ''' InitializeComponent runs before loadLanguage, so the controls named as keys in the map
        ''' are created first. If the order were reversed, the map would be applied while those
        ''' fields were still Nothing.
        ''' </summary>
        Public Sub New()
            InitializeComponent()
            ' The map is keyed by control name. Entries such as '{}' carry no text, so those boxes
            ' are given none from here. Some keys repeat a stringKey that has full translations
            ' elsewhere in the map while storing only 'text' and 'stringKey'; for example,
            ' TextBox4 and TextBox53 both use 33992 for '% of Plan'. The key S_35855 does not
            ' match a control field and holds the title string used by customReportTitle.
            loadLanguage("{'txtCHPercTotal_O':{},'txtNCHPercPlan_GT':{},'txtHoursTotal':{},'txtNonbillableCustomerID1_2':{},'GT_CHPlan':{},'txtCHPercOfPlan':{},'D_NCHActual2':{},'txtCHPercTotal_D2':{},'txtNCHPercPlan_GT2':{},'txtPlanTotal':{},'TextBox9':{},'txtNCHActual2':{},'TextBox1':{},'TextBox59':{'FR':'Total','stringKey':33989,'text':'Total','ES':'Total','DE':'gesamt'},'txtCHPercOfPlan_O':{},'txtNonbillableCustomerID2_2':{},'TextBox56':{},'D_NCPlan2':{},'TextBox50':{'FR':'% de Total','stringKey':33990,'text':'% of Total','ES':'% del total','DE':'% der Gesamtsumme'},'txtPercTotAlloc_GT2':{},'TextBox2':{},'TextBox53':{'FR':'% du plan','stringKey':33992,'text':'% of Plan','ES':'% del Plan','DE':'% des Plans'},'txtCHPercTotal2':{},'GT_CHPlan2':{},'txtCHPercOfPlan_D2':{},'TextBox3':{'FR':'Plan','stringKey':33991,'text':'Plan','ES':'Plan','DE':'Plan'},'txtNonbillableCustomerID3_2':{},'txtPlanNonChargeable':{},'O_NCPlan':{},'txtCHPercTotal':{},'txtNCHPercTotal_D2':{},'txtNonbillableCustomerID5':{},'txtNonbillableCustomerID4':{},'txtPlanChargeable':{},'txtNonbillableCustomerID1':{},'GT_NCPlan':{},'txtNonbillableCustomerID2':{},'TextBox91':{},'txtPercTot_D2':{},'TextBox5':{'FR':'Heures facturables','stringKey':33988,'text':'Chargeable Hours','ES':'Horas de pago','DE':'Gebührenpflichtige Stunden'},'txtPlanTotal2':{},'txtPercTot_GT':{},'TextBox94':{},'TextBox95':{},'txtPercTot_O':{},'TextBox90':{},'txtNCHPercPlan':{},'TextBox92':{},'TextBox93':{},'TextBox51':{'FR':'Réelle','stringKey':33993,'text':'Actual','ES':'Real','DE':'Aktuell'},'O_TotActual':{},'TextBox4':{'text':'% of Plan','stringKey':33992},'TextBox66':{},'O_CHActual':{},'txtCHPercOfPlan2':{},'TextBox112':{},'txtPercTotAlloc2':{},'TextBox38':{'text':'Chargeable Hours','stringKey':33988},'TextBox39':{'FR':'Heures non payantes','stringKey':33994,'text':'Non Chargeable Hours','ES':'Horas no cobrables','DE':'Nicht kostenpflichtige Stunden'},'GT_TotActual2':{},'TextBox34':{},'TextBox35':{},'TextBox36':{'FR':'% Tot Alloc','stringKey':33995,'text':'% Tot Alloc','ES':'% Tot Alloc','DE':'% Tot Alloc'},'TextBox37':{'text':'% Tot Alloc','stringKey':33995},'TextBox30':{},'TextBox31':{},'TextBox32':{},'TextBox33':{},'TextBox111':{},'TextBox108':{},'GT_TotPlan2':{},'txtCHPercTotal_D':{},'D_NCHActual':{},'txtNCHPercTotal_D':{},'txtHoursTotal2':{},'GT_NCPlan2':{},'txtHoursBillable':{},'D_NCPlan':{},'txtPercTot_D':{},'TextBox7':{'FR':'Évasion des heures non facturables','stringKey':33996,'text':'Breakout of Nonbillable Hours','ES':'Descanso de horas no facturables','DE':'Ausbruch von nicht fakturierbaren Stunden'},'txtNCHPercPlan_D':{},'txtName':{},'S_35855':{'text':'Custom Utilization Report','DE':'Benutzerdefinierter Nutzungsbericht','stringKey':35855,'ES':'Informe de utilización personalizada','FR':'Rapport d’utilisation personnalisé'},'TextBox6':{'text':'Total','stringKey':33989},'TextBox109':{},'D_CHActual2':{},'D_CHPlan2':{},'GT_TotPlan':{},'TextBox82':{},'txtPercTotAlloc_GT':{},'Field7':{'FR':'Personne','stringKey':33997,'text':'Person','ES':'Persona','DE':'Person'},'txtPercTot2':{},'txtNCHActual':{},'TextBox113':{},'TextBox28':{'text':'% of Plan','stringKey':33992},'TextBox29':{'FR':'Nombre total d’heures','stringKey':33998,'text':'Total Hours','ES':'Horas totales','DE':'Stunden insgesamt'},'TextBox24':{},'TextBox25':{},'TextBox26':{'text':'Actual','stringKey':33993},'TextBox27':{'text':'Plan','stringKey':33991},'TextBox20':{},'txtPercTot':{},'TextBox22':{},'TextBox23':{},'D_TotPlan':{},'txtCHPercOfPlan_GT2':{},'txtHoursBillable2':{},'GT_CHActual':{},'D_CHActual':{},'TextBox74':{},'TextBox75':{},'TextBox76':{},'TextBox77':{},'TextBox70':{},'TextBox71':{'FR':'Vari ance','stringKey':33999,'text':'Vari ance','ES':'Vari ance','DE':'Variance'},'TextBox72':{},'TextBox8':{},'txtNonbillableCustomerID4_2':{},'TextBox48':{'text':'Plan','stringKey':33991},'TextBox49':{'text':'% of Plan','stringKey':33992},'txtNCHPercTotal':{},'TextBox44':{'text':'% of Plan','stringKey':33992},'TextBox45':{'text':'% of Total','stringKey':33990},'TextBox46':{'text':'Vari ance','stringKey':33999},'TextBox47':{'text':'Actual','stringKey':33993},'TextBox40':{'text':'Total Hours','stringKey':33998},'TextBox41':{'text':'Breakout of Nonbillable Hours','stringKey':33996},'TextBox42':{'text':'Actual','stringKey':33993},'TextBox43':{'text':'Plan','stringKey':33991},'Field2':{'text':'Actual','stringKey':33993},'D_CHPlan':{},'txtNCHPercPlan2':{},'txtPercTotAlloc':{},'D_TotActual':{},'txtNonbillableCustomerID5_2':{},'txtPercTotAlloc_O':{},'txtCHPercOfPlan_GT':{},'txtPercTotAlloc_D':{},'D_TotActual2':{},'txtCHPercTotal_GT2':{},'txtPlanChargeable2':{},'O_CHPlan':{},'GT_NCHActual2':{},'txtNonBillableCustomerID3':{},'txtCurMonth':{'FR':'Novembre','stringKey':34000,'text':'November','ES':'Noviembre','DE':'November'},'txtPlanNonChargeable2':{},'TextBox100':{},'TextBox110':{},'txtPrevMonth':{},'TextBox21':{},'txtNCHPercTotal2':{},'TextBox18':{'text':'% of Total','stringKey':33990},'TextBox19':{},'O_TotPlan':{},'TextBox14':{'text':'Actual','stringKey':33993},'TextBox15':{'text':'Plan','stringKey':33991},'TextBox16':{'FR':'% du plan','stringKey':33992,'text':'% of Plan','ES':'% del Plan','DE':'% des Plans'},'TextBox17':{'text':'Non Chargeable Hours','stringKey':33994},'TextBox10':{},'TextBox11':{},'TextBox12':{},'TextBox13':{'text':'% of Total','stringKey':33990},'GT_TotActual':{},'TextBox69':{},'txtCHPercOfPlan_D':{},'TextBox65':{},'TextBox73':{},'TextBox67':{},'txtPercTot_GT2':{},'txtNCHPercPlan_O':{},'GT_CHActual2':{},'txtNCHPercTotal_GT':{},'txtNCHPercPlan_D2':{},'txtNCHPercTotal_GT2':{},'GT_NCHActual':{},'txtCHPercTotal_GT':{},'txtPercTotAlloc_D2':{},'TextBox68':{},'D_TotPlan2':{},'O_NCHActual':{},'TextBox52':{'FR':'Plan','stringKey':33991,'text':'Plan','ES':'Plan','DE':'Plan'},'txtNCHPercTotal_O':{}}")
        End Sub

    End Class

End Namespace
