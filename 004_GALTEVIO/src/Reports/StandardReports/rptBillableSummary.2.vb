' Declares the fields and constructor for one part of the partial rptBillableSummary section
' report, which derives from ActiveReportBase. Several text boxes and every report section are
' held in WithEvents fields, so event handlers elsewhere in the class can attach to them through
' Handles clauses. The constructor first runs the designer's InitializeComponent and then hands
' loadLanguage a JSON-style table of captions and translations keyed by control name. Two public
' Boolean flags, both False by default, let outside code switch report options.
Namespace Reports.StandardReports
    Partial Public Class rptBillableSummary
        Inherits GALTEVIO.Reports.Framework.ActiveReportBase

        ''' <summary>
        ''' Public switch that stays False unless a caller sets it on the instance.
        ''' </summary>
        Public UseOffice As Boolean = False
#Region " Controls "
        ''' <summary>
        ''' Text boxes are declared WithEvents so their events can be handled in other parts of this
        ''' partial class; their creation and placement are not done here.
        ''' </summary>
        Private WithEvents g3_PlanPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents g1_CHVariance As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents g1_NCPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents g1_NCActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents g1_NCPercPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents g1_NCPercTot As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents g1_TotPlan As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents g1_TotActual As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents g1_PercTot As GrapeCity.ActiveReports.SectionReportModel.TextBox
        Private WithEvents g1_PlanPerc As GrapeCity.ActiveReports.SectionReportModel.TextBox
#End Region
        ''' <summary>
        ''' Second public option flag, also False by default and settable from outside the class.
        ''' </summary>
        Public UseDepartment As Boolean = False

        ''' <summary>
        ''' Section fields are declared in report nesting order: the three group headers run
        ''' outermost to innermost around Detail, and the footers close in reverse, from group 3
        ''' back to group 1.
        ''' </summary>
        Private WithEvents ReportHeader As GrapeCity.ActiveReports.SectionReportModel.ReportHeader = Nothing
        Private WithEvents PageHeader As GrapeCity.ActiveReports.SectionReportModel.PageHeader = Nothing
        ''' <summary>
        ''' Only the group headers and footers are Public, so code outside the class can reach them,
        ''' while the other sections stay Private.
        ''' </summary>
        Public WithEvents ghGroup1 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Public WithEvents ghGroup2 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Public WithEvents ghGroup3 As GrapeCity.ActiveReports.SectionReportModel.GroupHeader = Nothing
        Private WithEvents Detail As GrapeCity.ActiveReports.SectionReportModel.Detail = Nothing
        Public WithEvents gfGroup3 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Public WithEvents gfGroup2 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Public WithEvents gfGroup1 As GrapeCity.ActiveReports.SectionReportModel.GroupFooter = Nothing
        Private WithEvents PageFooter As GrapeCity.ActiveReports.SectionReportModel.PageFooter = Nothing
        Private WithEvents ReportFooter As GrapeCity.ActiveReports.SectionReportModel.ReportFooter = Nothing

        ''' <summary>
        ''' The language table names controls the designer builds, such as TextBox18, so
        ''' loadLanguage is called only after InitializeComponent. Each entry may hold a stringKey,
        ''' a default text and FR, ES and DE versions. For example, TextBox18 has key 37321, text '%
        ''' of Total' and FR '% de Total'. TextBox13 reuses key 37321 with only the default text,
        ''' and many controls have empty entries.
        ''' </summary>
        Public Sub New()

            'This call is required by the designer.
            InitializeComponent()

            'Add any initialization after the InitializeComponent() call.
            loadLanguage("{'txtPlanChargeable':{},'TextBox18':{'FR':'% de Total','stringKey':37321,'text':'% of Total','ES':'% del total','DE':'% der Gesamtsumme'},'S_35849':{'FR':'Résumé facturé - Heures','stringKey':37320,'text':'Billable Summary - Hours','ES':'Resumen facturable - Horas','DE':'Fakturierbare Zusammenfassung - Stunden'},'TextBox14':{'FR':'Plan','stringKey':37322,'text':'Plan','ES':'Plan','DE':'Plan'},'TextBox15':{'FR':'Réelle','stringKey':37323,'text':'Actual','ES':'Real','DE':'Aktuell'},'TextBox16':{'FR':'% du plan','stringKey':37324,'text':'% of Plan','ES':'% del plan','DE':'% des Plans'},'TextBox17':{'FR':'Heures non facturées','stringKey':37325,'text':'Non Billable Hours','ES':'Horas no facturables','DE':'Nicht rechnungsfähige Stunden'},'TextBox13':{'stringKey':37321,'text':'% of Total'},'TextBox4':{'FR':'% du plan','stringKey':37324,'text':'% of Plan','ES':'% del Plan','DE':'% des Plans'},'D_NCPlan':{},'txtCHPercOfPlan_D':{},'txtCHPercTotal':{},'txtNCHPercPlan_D':{},'D_TotPlan':{},'Field7':{'FR':'Personne','stringKey':37326,'text':'Person','ES':'Persona','DE':'Person'},'txtCHPercOfPlan_O':{},'O_CHActual':{},'TextBox2':{},'GT_CHPlan':{},'txtCHPercTotal_O':{},'O_CHPlan':{},'txtNCHPercPlan_GT':{},'txtNCHPercTotal_D':{},'txtHoursTotal':{},'txtNCHPercTotal_O':{},'GT_NCActual':{},'GT_TotPlan':{},'txtName':{},'txtPercTot_O':{},'O_TotActual':{},'txtPlanTotal':{},'TextBox71':{'FR':'Variance','stringKey':37327,'text':'Variance','ES':'Varianza','DE':'Varianz'},'O_TotPlan':{},'txtCHPercTotal_D':{},'TextBox28':{'stringKey':37324,'text':'% of Plan'},'TextBox29':{'FR':'Nombre total d’heures','stringKey':37328,'text':'Total Hours','ES':'Horas totales','DE':'Stunden insgesamt'},'txtNCHPercTotal_GT':{},'TextBox26':{'stringKey':37322,'text':'Plan'},'TextBox27':{'stringKey':37323,'text':'Actual'},'S_37320':{'stringKey':37320,'text':'Billable Summary - Hours'},'txtNCHPercPlan':{},'TextBox5':{'FR':'Heures facturées','stringKey':37329,'text':'Billable Hours','ES':'Horario facturable','DE':'Billable Hours'},'txtNCHPercPlan_O':{},'D_TotActual':{},'txtPercTot':{},'TextBox3':{'stringKey':37323,'text':'Actual'},'D_CHActual':{},'txtPercTot_GT':{},'GT_CHActual':{},'txtPercTot_D':{},'D_NCActual':{},'D_CHPlan':{},'txtNCHPercTotal':{},'GT_NCPlan':{},'txtCHPercTotal_GT':{},'txtPlanNonChargeable':{},'txtHoursBillable':{},'GT_TotActual':{},'txtNCActual':{},'TextBox1':{},'txtCHPercOfPlan_GT':{},'TextBox74':{},'TextBox75':{},'TextBox76':{},'TextBox77':{},'Field2':{'stringKey':37322,'text':'Plan'},'TextBox72':{},'TextBox73':{},'txtCHPercOfPlan':{},'O_NCActual':{},'O_NCPlan':{}}")

        End Sub
    End Class
End Namespace
