' Defines part of a section-based report class built on the framework report base, holding its
' section and text box references plus a constructor that sets up and localizes the layout. The
' constructor first calls the base constructor, then InitializeComponent, and only then
' loadLanguage, so localization runs after designer setup. The two public flags are the only
' members here that outside code can change. Section handling and data binding live in the other
' parts of the partial class, which share these fields.
Imports GrapeCity.ActiveReports.SectionReportModel

Namespace Reports.StandardReports

	Partial Public Class rptVELTELORChargeabilitySummary
		Inherits Framework.ActiveReportBase

		''' <summary>
		''' Public and False by default, so callers can change this flag and UseDepartment on an
		''' instance before the report runs.
		''' </summary>
		Public UseOffice As Boolean = False
		Public UseDepartment As Boolean = False

		''' <summary>
		''' Sections and text boxes are declared WithEvents so that Handles clauses elsewhere in the
		''' partial class attach to whatever object is assigned to them. While a field is Nothing,
		''' no handler is connected. Each new assignment moves the handlers to the new object.
		''' </summary>
		Private WithEvents ReportHeader As ReportHeader = Nothing
		Private WithEvents PageHeader As PageHeader = Nothing
		Private WithEvents ghCompany As GroupHeader = Nothing
		Private WithEvents ghDepartment As GroupHeader = Nothing
		Private WithEvents Detail As Detail = Nothing
		Private WithEvents gfDepartment As GroupFooter = Nothing
		Private WithEvents gfCompany As GroupFooter = Nothing
		Private WithEvents PageFooter As PageFooter = Nothing
		Private WithEvents ReportFooter As ReportFooter = Nothing
		''' <summary>
		''' The four productivity-percentage boxes share a suffix and differ only by prefix, one per
		''' total level. C_ProductivyPct keeps its own spelling, so any Handles clause or lookup
		''' must use that exact name.
		''' </summary>
		Private WithEvents GT_ProductivityPct As TextBox
		Private WithEvents C_ProductivyPct As TextBox
		Private WithEvents D_ProductivityPct As TextBox
		Private WithEvents M_ProductivityPct As TextBox

		''' <summary>
		''' The order matters: the base constructor runs first, then the designer layout, then
		''' localization. Anything loadLanguage does with the named controls therefore happens after
		''' InitializeComponent has run.
		''' </summary>
		Public Sub New()
			MyBase.New()
			InitializeComponent()
			' The argument is a single-quoted, JSON-like map keyed by control name. Many entries
			' are empty {}. The filled entries carry a stringKey number, default English text, and
			' FR, ES and DE strings. A control renamed in the layout would need its key here
			' renamed as well.
			loadLanguage("{'GT_TargetBillRate':{},'TextBox18':{'FR':'Total des heures facturées','stringKey':34288,'text':'Total Hours Charged','ES':'Total de horas cobradas','DE':'Berechnete Stunden insgesamt'},'D_HoursCharged':{},'TextBox14':{'FR':'Heures de projet internes','stringKey':34283,'text':'Internal Project Hours','ES':'Horas internas del proyecto','DE':'Interne Projektstunden'},'TextBox15':{'FR':'Total des heures travaillées','stringKey':34284,'text':'Total Hours Worked','ES':'Total de horas trabajadas','DE':'Geleistete Arbeitsstunden insgesamt'},'M_BilledAndUnbilledRevenue':{},'TextBox10':{},'TextBox11':{},'TextBox12':{},'TextBox13':{'FR':'Heures non facturables du client','stringKey':34285,'text':'Client Non-billable Hours','ES':'Horas no facturables para clientes','DE':'Client Nicht fakturierbare Stunden'},'TextBox4':{'FR':'Heures facturables','stringKey':34286,'text':'Billable Hours','ES':'Horario facturable','DE':'Billable Hours'},'C_HoursCharged':{},'GT_HoursNonBillableClient':{},'txtBilledAndUnbilledRevenue':{},'D_TargetBillRate':{},'D_AverageBillRate':{},'C_BilledAndUnbilledRevenue':{},'txtHoursCharged':{},'D_HoursNonBillableInternal':{},'GT_HoursNonBillableTimeOff':{},'TextBox8':{},'Field7':{'FR':'Personne','stringKey':34287,'text':'Person','ES':'Persona','DE':'Person'},'GT_HoursCharged':{},'TextBox2':{},'M_BillableHours':{},'txtHoursNonBillableClient':{},'txtHoursNonBillableTimeOff':{},'C_TargetBillablePercent':{},'M_BillablePercentOfHoursWorked':{},'GT_HoursTotal':{},'txtHoursTotal':{},'M_HoursTotal':{},'C_HoursNonBillableTimeOff':{},'M_HoursCharged':{},'M_HoursNonBillableClient':{},'TextBox16':{'FR':'Heures de congé','stringKey':34295,'text':'Time off Hours','ES':'Horas de tiempo libre','DE':'Auszeiten'},'C_HoursNonBillableClient':{},'txtName':{},'Field2':{'FR':'Cible Billable %','stringKey':34289,'text':'Target Billable %','ES':'Objetivo facturable %','DE':'Target Billable %'},'M_TargetBillRate':{},'D_BilledAndUnbilledRevenue':{},'GT_HoursNonBillableInternal':{},'TextBox28':{'FR':'Taux moyen de facturation','stringKey':34290,'text':'Average Bill Rate','ES':'Tasa media de facturación','DE':'Durchschnittliche Bill Rate'},'txtTargetBillablePercent':{},'D_BillablePercentOfHoursWorked':{},'TextBox26':{'FR':'Recettes facturées et non facturées','stringKey':34291,'text':'Billed & Unbilled Revenue','ES':'Ingresos facturados y no facturados','DE':'Billed & Unbilled Revenue'},'TextBox27':{'FR':'Taux de facturation cible','stringKey':34292,'text':'Target Bill Rate','ES':'Tasa de facturación objetivo','DE':'Ziel-Bill-Rate'},'C_TargetBillRate':{},'txtAverageBillRate':{},'D_HoursNonBillableMarketingPR':{},'GT_AverageBillRate':{},'txtBillableHours':{},'txtHoursNonBillableMarketingPR':{},'GT_BillableHours':{},'GT_BillablePercentOfHoursWorked':{},'txtTargetBillRate':{},'TextBox77':{},'D_TargetBillablePercent':{},'TextBox7':{'FR':'Radiez -vous $','stringKey':34293,'text':'Write Off $','ES':'Cancelar $','DE':'Write Off'},'C_BillableHours':{},'TextBox3':{'FR':'% facturable d’heures travaillées','stringKey':34294,'text':'Actual Billable % of Hours Worked','ES':'% facturable real de las horas trabajadas','DE':'Tatsächlich billable % der geleisteten Arbeitsstunden'},'txtHoursNonBillableInternal':{},'M_AverageBillRate':{},'D_HoursNonBillableTimeOff':{},'GT_HoursNonBillableMarketingPR':{},'M_TargetBillablePercent':{},'C_HoursNonBillableInternal':{},'M_HoursNonBillableInternal':{},'C_HoursTotal':{},'TextBox1':{},'TextBox5':{},'txtBillablePercentOfHoursWorked':{},'S_35969':{'text':'Custom Chargeability Summary','DE':'Benutzerdefinierte Chargeability-Zusammenfassung','stringKey':35969,'ES':'Resumen de carga personalizada','FR':'Résumé de la chargeabilité personnalisée'},'C_AverageBillRate':{},'TextBox9':{},'D_BillableHours':{},'C_HoursNonBillableMarketingPR':{},'M_HoursNonBillableTimeOff':{},'TextBox76':{},'D_HoursNonBillableClient':{},'TextBox71':{'FR':'Interne - Heures de marketing et de relations publiques','stringKey':34296,'text':'Internal - Marketing and PR Hours','ES':'Interno - Marketing y PR Horas','DE':'Intern - Marketing- und PR-Stunden'},'M_HoursNonBillableMarketingPR':{},'TextBox6':{},'C_BillablePercentOfHoursWorked':{},'D_HoursTotal':{},'GT_BilledAndUnbilledRevenue':{},'GT_TargetBillablePercent':{}}")
		End Sub
	End Class

End Namespace
