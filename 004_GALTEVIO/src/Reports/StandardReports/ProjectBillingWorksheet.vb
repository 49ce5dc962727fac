' Builds the project billing worksheet. Request parameters become SQL filters and a human-readable
' "Filter Criteria" text, accumulated through addCondition. A #Projects temp table is created and
' filled with one row per qualifying project, with budget, gross, remaining and unbilled figures
' computed in SQL. spRptProjectCosts then fills a #ProjectCosts temp table. Both tables are read
' back into DataViews and handed to rptBillingWorksheet. The order is fixed: each temp table is
' created before it is written, costs exist before projects without costs are deleted, and the
' connection stays open until the last read. KeyList turns the pipe-delimited key parameters into
' comma lists for SQL IN clauses.
Option Strict Off

Imports GALTEVIO.Reports
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.SectionReportModel
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Namespace Reports.StandardReports
Public Class ProjectBillingWorksheet
	Inherits GALTEVIO.Reports.Framework.StandardReportBase
	''' <summary>
	''' Database session used for every temp-table statement in run. Because run turns
	''' AutoCloseConnection off on it, the #Projects and #ProjectCosts tables stay visible to later
	''' statements in the same session.
	''' </summary>
	Private db As GALTEVIO.Framework.DAL = d

	''' <summary>
	''' Invoice key found for the InvoiceNumber parameter. It stays 0 when the number is not valid,
	''' and it feeds the tInvoiceSummary subquery that limits which projects are loaded.
	''' </summary>
	Protected mlInvoiceKey As Long

	''' <summary>
	''' Runs the report. It validates parameters, fills two temp tables, derives grouping and sort
	''' order, wires the resulting views into the report and returns the shared response. Errors go
	''' through appendError and, once errorsExist, keep runReport from running.
	''' </summary>
	Public Overrides Function run(ByVal request As ASObject) As ASObject

		' Translations keyed by string key. The "|key|text|" markers passed to addCondition below
		' carry the same keys, so a new condition text needs a matching entry here.
		loadLanguage("{'S_35316':{'FR':'Masquer le travail non approuvé','stringKey':35316,'text':'Hide Unapproved Labor','ES':'Ocultar mano de obra no aprobada','DE':'Nicht genehmigte Arbeit ausblenden'},'S_35287':{'FR':'Statut - Tous actifs','stringKey':35287,'text':'Status = All Active','ES':'Estado: todo activo','DE':'Status = Alle Aktiv'},'S_35315':{'FR':'Masquer le travail','stringKey':35315,'text':'Hide Labor','ES':'Ocultar trabajo','DE':'Hide Labor'},'S_35304':{'FR':'Coût du groupe par titre de facturation','stringKey':35304,'text':'Group Cost By Billing Title','ES':'Costo del grupo por título de facturación','DE':'Gruppenkosten nach Abrechnungstitel'},'S_36299':{'text':'GL Company = All Companies','DE':'GL Company = Alle Unternehmen','stringKey':36299,'ES':'GL Company - Todas las empresas','FR':'GL Company = Toutes les entreprises'},'S_35306':{'FR':'Coût du groupe par segment de campagne','stringKey':35306,'text':'Group Cost By Campaign Segment','ES':'Costo de grupo por segmento de campaña','DE':'Gruppenkosten nach Kampagnensegment'},'S_35313':{'FR':'À: ','stringKey':35313,'text':'To: ','ES':'Para: ','DE':'An: '},'S_35307':{'FR':'Afficher le résumé du budget supérieur','stringKey':35307,'text':'Show Top Budget Summary','ES':'Mostrar el mejor resumen del presupuesto','DE':'Top Budget Zusammenfassung anzeigen'},'S_36297':{'text':'GL Company = ','DE':'GL Unternehmen = ','stringKey':36297,'ES':'Empresa GL ? ','FR':'Société GL = '},'S_35298':{'FR':'Monnaie ','stringKey':35298,'text':'Currency = ','ES':'Moneda ? ','DE':'Währung = '},'S_35299':{'FR':'Monnaie d’accueil','stringKey':35299,'text':'Home Currency','ES':'Moneda local','DE':'Home Währung'},'S_35312':{'FR':'De: ','stringKey':35312,'text':'From: ','ES':'De: ','DE':'Von: '},'S_36298':{'text':'GL Company = Is Blank','DE':'GL Company = Ist leer','stringKey':36298,'ES':'Empresa GL - Está en blanco','FR':'GL Company = Est vierge'},'S_35321':{'FR':'Groupe par ','stringKey':35321,'text':'Group By ','ES':'Grupo por ','DE':'Gruppe nach '},'S_35320':{'FR':'Masquer les dépenses','stringKey':35320,'text':'Hide Expenses','ES':'Ocultar gastos','DE':'Ausgaben ausblenden'},'S_35323':{'FR':'Groupe par campagne','stringKey':35323,'text':'Group By Campaign','ES':'Grupo por campaña','DE':'Gruppe nach Kampagne'},'S_35322':{'FR':'Groupe par gestionnaire de compte','stringKey':35322,'text':'Group By Account Manager','ES':'Gerente de Grupo por Cuenta','DE':'Gruppe nach Account Manager'},'S_35292':{'FR':'Gestionnaire de compte - Est vide','stringKey':35292,'text':'Account Manager = Is Blank','ES':'Administrador de cuentas: está en blanco','DE':'Account Manager = Ist leer'},'S_35293':{'FR':'Chef de projet ','stringKey':35293,'text':'Project Manager = ','ES':'Gerente de Proyectos (Project Manager) ','DE':'Projektmanager = '},'S_35294':{'FR':'Gestionnaire de projet - Is Blank','stringKey':35294,'text':'Project Manager = Is Blank','ES':'Gerente de proyecto: está en blanco','DE':'Projektmanager = Ist leer'},'S_35295':{'FR':'Gestionnaire de facturation ','stringKey':35295,'text':'Billing Manager = ','ES':'Gerente de Facturación (Billing Manager) ','DE':'Abrechnungsmanager = '},'S_35296':{'FR':'Gestionnaire de facturation - Est vide','stringKey':35296,'text':'Billing Manager = Is Blank','ES':'Gerente de facturación: está en blanco','DE':'Abrechnungsmanager = Ist leer'},'S_35290':{'FR':'Division des clients et toutes les divisions','stringKey':35290,'text':'Client Division = All Divisions','ES':'División de Clientes - Todas las Divisiones','DE':'Kundenabteilung = Alle Divisionen'},'S_35309':{'FR':'Pas d’ordres','stringKey':35309,'text':'No Orders','ES':'Sin pedidos','DE':'Keine Bestellungen'},'S_35308':{'FR':'Articles non facturés seulement','stringKey':35308,'text':'Unbilled Items Only','ES':'Solo artículos sin facturar','DE':'Nur nicht fakturierte Gegenstände'},'S_35319':{'FR':'Coût de main-d’œuvre à Gross','stringKey':35319,'text':'Labor Cost at Gross','ES':'Costo de mano de obra en Bruto','DE':'Arbeitskosten bei Brutto'},'S_35318':{'FR':'Coût de main-d’œuvre à Net','stringKey':35318,'text':'Labor Cost at Net','ES':'Costo de mano de obra en neto','DE':'Arbeitskosten im Netz'},'S_35288':{'FR':'Type de projet - Tous les types de projets','stringKey':35288,'text':'Project Type = All Project Types','ES':'Tipo de proyecto: todos los tipos de proyecto','DE':'Projekttyp = Alle Projekttypen'},'S_35289':{'FR':'Groupe de facturation - Tous les groupes de facturation','stringKey':35289,'text':'Billing Group = All Billing Groups','ES':'Grupo de facturación: todos los grupos de facturación','DE':'Abrechnungsgruppe = Alle Abrechnungsgruppen'},'S_35325':{'FR':'Groupe par projet','stringKey':35325,'text':'Group By Project','ES':'Agrupar por proyecto','DE':'Gruppe nach Projekt'},'S_35301':{'FR':'Coût du groupe par pièce d’identité','stringKey':35301,'text':'Group Cost By Item ID','ES':'Coste de grupo por ID de artículo','DE':'Gruppenkosten nach Artikel-ID'},'S_35300':{'FR':'Coût du groupe par type de transaction','stringKey':35300,'text':'Group Cost By Transaction Type','ES':'Coste de grupo por tipo de transacción','DE':'Gruppenkosten nach Buchungsart'},'S_35303':{'FR':'Coût du groupe par facture','stringKey':35303,'text':'Group Cost By Invoice','ES':'Coste de grupo por factura','DE':'Gruppenkosten nach Rechnung'},'S_35310':{'FR':'En attente','stringKey':35310,'text':'On Hold','ES':'En espera','DE':'On Hold'},'S_35314':{'FR':'Masquer les projets sans transactions','stringKey':35314,'text':'Hide Projects Without Transactions','ES':'Ocultar proyectos sin transacciones','DE':'Ausblenden von Projekten ohne Transaktionen'},'S_35281':{'FR':'Inclure les commandes préfacturées dans la section budget','stringKey':35281,'text':'Include Prebilled Orders in budget section','ES':'Incluir pedidos facturados en la sección de presupuesto','DE':'Vorfakturbestellungen in den Budgetabschnitt einbeziehen'},'S_35282':{'FR':'Projet de projet ','stringKey':35282,'text':'Project = ','ES':'Proyecto ? ','DE':'Projekt = '},'S_35283':{'FR':' Campagne de campagne ','stringKey':35283,'text':' Campaign = ','ES':' Campaña ? ','DE':' Kampagne = '},'S_35284':{'FR':' Le segment de campagne contient ','stringKey':35284,'text':' Campaign Segment contains ','ES':' Segmento de campaña contiene ','DE':' Kampagnensegment enthält '},'S_35285':{'FR':'Statut - Tous','stringKey':35285,'text':'Status = All','ES':'Estado: Todos','DE':'Status = Alle'},'S_35286':{'FR':'Statut - Tous inactifs','stringKey':35286,'text':'Status = All Inactive','ES':'Estado: todos los inactivos','DE':'Status = Alle inaktiv'},'S_35297':{'FR':'Numéro de facture ','stringKey':35297,'text':'Invoice Number = ','ES':'Número de factura ? ','DE':'Rechnungsnummer = '},'S_35324':{'FR':'Groupe par segment de campagne','stringKey':35324,'text':'Group By Campaign Segment','ES':'Grupo por segmento de campaña','DE':'Gruppe nach Kampagnensegment'},'S_35302':{'FR':'Coût du groupe par pièce d’identité de tâche','stringKey':35302,'text':'Group Cost By Task ID','ES':'Costo del grupo por IDENTIFICADOR de tarea','DE':'Gruppenkosten nach Vorgangs-ID'},'S_35504':{'FR':'Client parent ','stringKey':35504,'text':'Parent Client = ','ES':'Cliente de los Padres (Parent Client) ','DE':'Übergeordneter Client = '},'S_35317':{'FR':'Coût de main-d’œuvre comme 0','stringKey':35317,'text':'Labor Cost as 0','ES':'Costo de mano de obra como 0','DE':'Arbeitskosten als 0'},'S_35291':{'FR':'Gestionnaire de compte ','stringKey':35291,'text':'Account Manager = ','ES':'Administrador de cuentas ? ','DE':'Account Manager = '},'S_35280':{'FR':'Inclure les taxes de vente','stringKey':35280,'text':'Include Sales Taxes','ES':'Incluir impuestos sobre las ventas','DE':'Mehrwertsteuereinschließen'},'S_35311':{'FR':'Pas en attente','stringKey':35311,'text':'Not On Hold','ES':'Not On Hold','DE':'Not On Hold'},'S_35305':{'FR':'Coût du groupe par campagne','stringKey':35305,'text':'Group Cost By Campaign','ES':'Costo de grupo por campaña','DE':'Gruppenkosten nach Kampagne'}}")
		' True means the project query joins tAssignment so the user sees only projects they are
		' assigned to. It is turned off below when the user holds prjAccessAny.
		Dim bEditProjectSec As Boolean = True
		Dim bFound As Boolean

		' If initialization fails, nothing else runs: no temp tables are created and the response
		' is returned as it stands.
		If Not initReport(request) Then Return response

		reportName = "ProjectBillingWorksheet"

		rpt = New rptBillingWorksheet

		Dim sSQLProject As String

		' The four key-list parameters arrive pipe-delimited. An empty string means "no filter"
		' for status, type, division and billing group, and such lists pass through KeyList before
		' reaching SQL.
		Dim sProjectStatus As String = OverrideBlank(parms("ProjectStatusKeys"), "")
		Dim sProjectTypes As String = OverrideBlank(parms("ProjectTypeKeys"), "")
		Dim sClientDivision As String = OverrideBlank(parms("ClientDivisionKeys"), "")
		Dim sBillingGroups As String = OverrideBlank(parms("BillingGroupKeys"), "")

		Dim sConditions As String = ""
		Dim bExportToExcel As Boolean = False
		' 1 means sales tax is counted in invoice amounts. With the top budget summary shown, 0
		' instead switches on nCalcAdvanceBilledInfo for the cost procedure.
		Dim nIncludeSalesTaxOnInvoices As Integer = OverrideBlank(parms("IncludeSalesTaxOnInvoices"), 0, "")
		' Stays 0 unless the top budget summary is shown without sales tax. It is passed to
		' spRptProjectCosts as @CalcAdvanceBilledInfo.
		Dim nCalcAdvanceBilledInfo As Integer = 0
		Dim sCurrencyIDList As String = OverrideBlank(parms("CurrencyID"), "")
		' Defaults to 1. It decides whether expense gross in the budget section uses
		' ExpenseGrossOrderPrebilled or plain ExpenseGross, both in the gross and the remaining
		' columns.
		Dim nIncludePOOnBudgetSection As Integer = OverrideBlank(parms("IncludePOOnBudgetSection"), 1, "")
		' Defaults to -1. Only a positive key loads that GL company's logo here; the same
		' parameter is read again later as a filter when UseGLCompany is on.
		Dim lGLCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), -1, "")
		Dim bUseGLCompanies = OverrideBlank(parms("UseGLCompany"), 0, "") <> 0
		' Becomes the @UnbilledOnly argument of the cost procedure. The value is settled just
		' before the procedure call.
		Dim bPerBillable As Integer = 1
		' Export type 4 marks an Excel export. The report later receives this as notToWrap.
		If OverrideBlank(parms("exportType"), 2, "") = 4 Then
			bExportToExcel = True
		End If
		' Evaluated once. When true, the project query is limited to GL companies listed for this
		' user in tUserGLCompanyAccess.
		Dim bIsRestrictedToGLCompany As Boolean = restrictToGLCompany()

		Dim bMultiCurrency As Boolean = False
		If OverrideBlank(parms("MultiCurrency"), 0, "") = 1 Then bMultiCurrency = True
		If lGLCompanyKey > 0 Then
			Dim drGLCo As DataRow = GetGLCompanyRow(lGLCompanyKey)
			If Not drGLCo Is Nothing Then rpt.glCompanyLogo = OverrideNull(drGLCo("ReportLogo"), "")
		End If
		' Session loaded for the current user. It supplies the company key for invoice validation,
		' the adminviewcostrate right and the localized "Client" label.
		Dim dbUtil = New GALTEVIO.Framework.DBSession
		dbUtil.Load("user", userKey, False)

		'Set bEditProjectSec to false if the user can access any project.
		If permissions.hasRight("prjAccessAny", True) Then
			bEditProjectSec = False
		End If


		' An unknown invoice number only records an error; the run continues. The project filter
		' then uses key 0, and errorsExist stops runReport at the end.
		If OverrideBlank(parms("InvoiceNumber")).Length > 0 Then
			mlInvoiceKey = ValidInvoice(dbUtil.CompanyKey, CStr(parms("InvoiceNumber")), -1)
			If mlInvoiceKey = 0 Then
				appendError("The invoice number specified is not valid", "row", "", "")
			End If
		End If

		Dim GroupHeaderByKey As Integer
		Dim GroupHeaderByKey2 As Integer
		GroupHeaderByKey = OverrideBlank(parms("GroupHeaderBy"), 0, "")
		GroupHeaderByKey2 = OverrideBlank(parms("GroupHeaderBy2"), 0, "")

		' Both grouping levels set to the same key is rejected before any temp table is created,
		' so returning here leaves nothing behind on the connection.
		If GroupHeaderByKey > 0 And GroupHeaderByKey2 > 0 Then
			If GroupHeaderByKey = GroupHeaderByKey2 Then
				appendError("You can not have the same grouping at several levels", "row", "", "")
				Return response
			End If
		End If

		Dim bShowTopBudgetSummary As Integer = OverrideBlank(parms("ShowTopBudgetSummary"), 0, "")
		' A requested cost-rate view is honoured only with the adminviewcostrate right; without it
		' the value is forced to 0. The same right later controls whether a labor-cost condition
		' line is shown.
		Dim ViewCostRate As Integer
		If dbUtil.Right("adminviewcostrate") Then
			ViewCostRate = OverrideBlank(parms("ViewCostRate"), 0, "")
		Else
			ViewCostRate = 0
		End If

		' The budget summary options only add conditions, or advance-billed calculation, when the
		' summary is actually shown.
		If bShowTopBudgetSummary = 1 Then
			If nIncludeSalesTaxOnInvoices = 0 Then
				nCalcAdvanceBilledInfo = 1
			Else
				addCondition("|35280|Include Sales Taxes|", 100)
			End If
			If nIncludePOOnBudgetSection = 1 Then
				addCondition("|35281|Include Prebilled Orders in budget section|", 100)
			End If
		End If

		' Keeps the connection open between statements. The # temp tables are session-scoped in
		' SQL Server and would vanish if the connection closed before the later inserts, procedure
		' call and selects.
		db.AutoCloseConnection = False

		' CREATE TEMP TABLE FOR PROJECTS
		sSQLProject = "CREATE TABLE #Projects ("
		' Column order here is the order the INSERT below lists. Every column is nullable, so
		' partial source data never rejects a row.
		sSQLProject &= "ProjectKey INT NULL "
		sSQLProject &= ",ProjectFullName VARCHAR(250) NULL"
		sSQLProject &= ", ProjectName VARCHAR(250) NULL"
		sSQLProject &= ", ProjectNumber VARCHAR(100) NULL"
		sSQLProject &= ", ProjectStatus VARCHAR(150) NULL"
		sSQLProject &= ", CustomerID VARCHAR(100) NULL"
		sSQLProject &= ", CustomerFullName VARCHAR(250) NULL"
		sSQLProject &= ", AccountManagerName VARCHAR(250) NULL "
		sSQLProject &= ", ProjectManagerName VARCHAR(250) NULL "
		sSQLProject &= ", CampaignName VARCHAR(200) NULL"
		sSQLProject &= ", CampaignID VARCHAR(200) NULL"
		sSQLProject &= ", SegmentName VARCHAR(200) NULL"
		sSQLProject &= ", CurrencyID VARCHAR(10) NULL"
		sSQLProject &= ", LaborBudget money null "
		sSQLProject &= ", ExpenseBudget money null "
		sSQLProject &= ", TotalBudget money null "
		sSQLProject &= ", LaborGross money null "
		sSQLProject &= ", ExpenseGross money null "
		sSQLProject &= ", TotalGross money null "
		sSQLProject &= ", LaborRemaining money null "
		sSQLProject &= ", ExpenseRemaining money null "
		sSQLProject &= ", TotalRemaining money null "
		sSQLProject &= ", LaborUnbilled money null "
		sSQLProject &= ", ExpenseUnbilled money null "
		sSQLProject &= ", TotalUnbilled money null "
		sSQLProject &= ", OpenOrderGross money null "
		sSQLProject &= ", AdvanceBilled money null "
		sSQLProject &= ", AdvanceBilledOpen money null "
		sSQLProject &= ", BilledAmount money null "
		sSQLProject &= ", AdvanceBilledNoTax money null "
		sSQLProject &= ", AdvanceBilledOpenNoTax money null "
		sSQLProject &= ", BilledAmountNoTax money null "
		sSQLProject &= ", WriteOffs money null "
		sSQLProject &= ",GLCompanyKey INT NULL "
		sSQLProject &= ")"
		' Clears leftover parameters before each plain-text command so none stay attached from an
		' earlier call.
		db.RemoveParameters(False)

		db.ExecNonQuery(CommandType.Text, sSQLProject, True)


		' The INSERT column list is positional against the SELECT list that follows. Adding or
		' moving a column means changing both lists, and the CREATE TABLE above, in step.
		sSQLProject = "INSERT #Projects ("
		sSQLProject &= "ProjectKey"
		sSQLProject &= ", ProjectFullName"
		sSQLProject &= ", ProjectName "
		sSQLProject &= ", ProjectNumber "
		sSQLProject &= ", ProjectStatus "
		sSQLProject &= ", CustomerID "
		sSQLProject &= ", CustomerFullName "
		sSQLProject &= ", AccountManagerName "
		sSQLProject &= ", ProjectManagerName "
		sSQLProject &= ", CampaignName "
		sSQLProject &= ", CampaignID "
		sSQLProject &= ", SegmentName "
		sSQLProject &= ", CurrencyID "
		sSQLProject &= ", LaborBudget "
		sSQLProject &= ", ExpenseBudget "
		sSQLProject &= ", TotalBudget "
		sSQLProject &= ", LaborGross "
		sSQLProject &= ", ExpenseGross "
		sSQLProject &= ", TotalGross "
		sSQLProject &= ", LaborRemaining "
		sSQLProject &= ", ExpenseRemaining "
		sSQLProject &= ", TotalRemaining "
		sSQLProject &= ", LaborUnbilled "
		sSQLProject &= ", ExpenseUnbilled "
		sSQLProject &= ", TotalUnbilled "
		sSQLProject &= ", OpenOrderGross "
		sSQLProject &= ", AdvanceBilled "
		sSQLProject &= ", AdvanceBilledOpen "
		sSQLProject &= ", BilledAmount "
		sSQLProject &= ", AdvanceBilledNoTax "
		sSQLProject &= ", AdvanceBilledOpenNoTax "
		sSQLProject &= ", BilledAmountNoTax "
		sSQLProject &= ", WriteOffs"
		sSQLProject &= ", GLCompanyKey"
		sSQLProject &= ")"
		sSQLProject &= " Select ps.ProjectKey"
		sSQLProject &= ", ProjectFullName"
		sSQLProject &= ", ProjectName"
		sSQLProject &= ", ProjectNumber"
		sSQLProject &= ", ProjectStatus"
		sSQLProject &= ", CustomerID"
		sSQLProject &= ", CustomerFullName"
		sSQLProject &= ", AccountManagerName "
		sSQLProject &= ", ProjectManagerName "
		sSQLProject &= ", CampaignName "
		sSQLProject &= ", CampaignID "
		sSQLProject &= ", SegmentName "
		sSQLProject &= ", CurrencyID "
		' Budget is the estimate plus approved change orders, with nulls read as 0. For example,
		' EstLabor 1000 and ApprovedCOLabor 200 give LaborBudget 1200.
		sSQLProject &= ", isnull(EstLabor, 0) + isnull(ApprovedCOLabor, 0) "
		sSQLProject &= ", isnull(EstExpenses, 0) + isnull(ApprovedCOExpense, 0) "
		sSQLProject &= ", isnull(EstLabor, 0) + isnull(ApprovedCOLabor, 0) + isnull(EstExpenses, 0) + isnull(ApprovedCOExpense, 0) "
		' Gross is reported net of write-offs. LaborGross 900 with LaborWriteOff 100 stores 800.
		sSQLProject &= ", isnull(LaborGross,0) - isnull(LaborWriteOff,0) "
		' The expense gross column and the total gross column must use the same expense source.
		' Otherwise the total would not equal labor plus expense.
		If (nIncludePOOnBudgetSection = 1) Then
			sSQLProject &= ", isnull(ExpenseGrossOrderPrebilled,0) - isnull(ExpenseWriteOff, 0) "
			sSQLProject &= ", isnull(LaborGross,0) - isnull(LaborWriteOff,0) + isnull(ExpenseGrossOrderPrebilled,0) - isnull(ExpenseWriteOff, 0) "
		Else
			sSQLProject &= ", isnull(ExpenseGross,0) - isnull(ExpenseWriteOff, 0) "
			sSQLProject &= ", isnull(LaborGross,0) - isnull(LaborWriteOff,0) + isnull(ExpenseGross,0) - isnull(ExpenseWriteOff, 0) "
		End If
		' Remaining is budget minus net gross. Continuing the example, 1200 - (900 - 100) gives
		' LaborRemaining 400; a negative value means the project is over budget.
		sSQLProject &= ", isnull(EstLabor, 0) + isnull(ApprovedCOLabor, 0) - (isnull(LaborGross, 0) - isnull(LaborWriteOff,0)) "
		If (nIncludePOOnBudgetSection = 1) Then
			' Total remaining subtracts both net grosses from the combined budget. Labor budget
			' 1200 and expense budget 500, less labor net 800 and expense net 300, give 600.
			sSQLProject &= ", isnull(EstExpenses, 0) + isnull(ApprovedCOExpense, 0) - (isnull(ExpenseGrossOrderPrebilled, 0) - isnull(ExpenseWriteOff, 0)) "
			sSQLProject &= ", isnull(EstLabor, 0) + isnull(ApprovedCOLabor, 0) + isnull(EstExpenses, 0) + isnull(ApprovedCOExpense, 0) "
			sSQLProject &= " - (isnull(LaborGross, 0) + isnull(ExpenseGrossOrderPrebilled, 0) - isnull(LaborWriteOff,0) - isnull(ExpenseWriteOff, 0)) "
		Else
			sSQLProject &= ", isnull(EstExpenses, 0) + isnull(ApprovedCOExpense, 0) - (isnull(ExpenseGross, 0) - isnull(ExpenseWriteOff, 0)) "
			sSQLProject &= ", isnull(EstLabor, 0) + isnull(ApprovedCOLabor, 0) + isnull(EstExpenses, 0) + isnull(ApprovedCOExpense, 0) "
			sSQLProject &= " - (isnull(LaborGross, 0) + isnull(ExpenseGross, 0) - isnull(LaborWriteOff,0) - isnull(ExpenseWriteOff, 0)) "
		End If
		sSQLProject &= ", LaborUnbilled "
		sSQLProject &= ", ExpenseUnbilled "
		' Only the total wraps its parts in isnull. The separate labor and expense unbilled
		' columns keep any nulls from the view.
		sSQLProject &= ", isnull(LaborUnbilled, 0) + isnull(ExpenseUnbilled, 0) "
		sSQLProject &= ", OpenOrderGross "
		sSQLProject &= ", AdvanceBilled "
		sSQLProject &= ", AdvanceBilledOpen "
		sSQLProject &= ", BilledAmount "
		' The two no-tax advance-billed columns start at 0 here; only BilledAmountNoTax is taken
		' from the view.
		sSQLProject &= ",0 "
		sSQLProject &= ",0 "
		sSQLProject &= ", BilledAmountNoTax "
		sSQLProject &= ", ps.TotalWriteOff"
		sSQLProject &= ", ps.GLCompanyKey"
		sSQLProject &= " from vProjectStatus ps (nolock) "
		' Restricted users get tAssignment added to the FROM list. The matching join condition is
		' appended to the WHERE clause just below.
		If bEditProjectSec = True Then
			sSQLProject &= " , tAssignment a (nolock) "
		End If
		' These base conditions always apply: the current company only, billable and open projects
		' only. Every later filter is appended with "and".
		sSQLProject &= " Where CompanyKey = " & companyKey & " AND NonBillable = 0 AND Closed = 0 "
		If bEditProjectSec = True Then
			sSQLProject &= " And ps.ProjectKey = a.ProjectKey And a.UserKey = " & userKey
		End If
		' A single selected project replaces every filter in the Else branch. The invoice,
		' GL-access and currency filters further down are still appended.
		If OverrideBlank(parms("ProjectKey"), 0, "") > 0 Then
			sSQLProject &= " and ps.ProjectKey = " & CLng(parms("ProjectKey"))
			addCondition("|35282|Project = |" & GetProjectName(CLng(parms("ProjectKey"))), 100)
		Else
			' ClientKey takes precedence over ParentClientKey. A client product filter is only
			' considered in the ClientKey branch.
			If ValueExists(parms("ClientKey")) Then
				If CLng(parms("ClientKey")) > 0 Then
					sSQLProject &= " and ClientKey = " & parms("ClientKey")
					addCondition(dbUtil.LangS("Client") & " = " & GetCompanyName(CLng(parms("ClientKey"))), 100)
				End If
				If OverrideBlank(parms("ClientProductKey"), 0, "") > 0 Then
					sSQLProject &= " and ClientProductKey = " & CLng(parms("ClientProductKey"))
				End If
			ElseIf ValueExists(parms("ParentClientKey")) Then
				If CLng(parms("ParentClientKey")) > 0 Then
					' A parent client matches projects of the parent company itself and of
					' companies whose ParentCompanyKey points to it. Only one level down is
					' included.
					sSQLProject &= " and (ClientKey = " & SQLKey(parms("ParentClientKey")) & " OR ClientKey in (select CompanyKey from tCompany (nolock) where ParentCompanyKey = " & SQLKey(parms("ParentClientKey")) & "))"
					addCondition("|35504|Parent Client = |" & GetCompanyName(CLng(parms("ParentClientKey"))), 100)
				End If
			End If

			If ValueExists(parms("CampaignKey")) Then
				If CLng(parms("CampaignKey")) > 0 Then
					sSQLProject &= " and CampaignKey = " & parms("CampaignKey")
					addCondition("|35283| Campaign = |" & GetCampaignName(CLng(parms("CampaignKey"))), 100)
				End If
			End If
			If OverrideBlank(parms("SegmentName")).Length > 0 Then
				' Segment matching is a substring search. "West" matches both "North West" and
				' "Western".
				sSQLProject &= " and SegmentName LIKE '%" & SQLEscape(parms("SegmentName")) & "%'"
				addCondition("|35284| Campaign Segment contains |" & parms("SegmentName"), 100)
			End If

			' Positive values mean an explicit status list; an empty list reports "Status = All"
			' without filtering. -2 keeps inactive and -1 active projects. Any other value adds no
			' filter and no condition text.
			If parms("SelectProjectStatus") > 0 Then
				If sProjectStatus.Length > 0 Then
					sProjectStatus = KeyList(sProjectStatus)
					sSQLProject &= " and ProjectStatusKey in (" & sProjectStatus & ")"
					' Each key is turned into a status name. The element equal to the last key
					' gets no trailing ", ".
					Dim arCodes() As String = sProjectStatus.ToString.Split(",")
					Dim arCode As Long
					sConditions &= "Selected Status Codes: "
					For Each arCode In arCodes
						If arCode = arCodes(arCodes.GetUpperBound(0)) Then
							sConditions &= GetStatusName(arCode)
						Else
							sConditions &= GetStatusName(arCode) & ", "
						End If
					Next
					addCondition(sConditions, 100)
				Else
					addCondition("|35285|Status = All|", 100)
				End If
			ElseIf parms("SelectProjectStatus") = -2 Then
				sSQLProject &= " and Active = 0"
				addCondition("|35286|Status = All Inactive|", 100)
			ElseIf parms("SelectProjectStatus") = -1 Then
				sSQLProject &= " and Active = 1"
				addCondition("|35287|Status = All Active|", 100)
			End If

			' Types, billing groups and divisions compare with ISNULL(..., 0), so a key of 0 in
			' the list selects projects with no value set.
			If sProjectTypes.Length > 0 Then
				sProjectTypes = KeyList(sProjectTypes)
				sSQLProject &= " and ISNULL(ProjectTypeKey, 0) in (" & sProjectTypes & ")"
				' sConditions is reset before each list block, so each block adds its own
				' condition line.
				sConditions = ""
				Dim arCodes() As String = sProjectTypes.ToString.Split(",")
				Dim arCode As Long
				sConditions &= "Selected Project Types: "
				For Each arCode In arCodes
					If arCode = arCodes(arCodes.GetUpperBound(0)) Then
						sConditions &= GetProjectTypeName(arCode)
					Else
						sConditions &= GetProjectTypeName(arCode) & ", "
					End If
				Next
				addCondition(sConditions, 100)
			Else
				addCondition("|35288|Project Type = All Project Types|", 100)
			End If
			If sBillingGroups.Length > 0 Then
				sBillingGroups = KeyList(sBillingGroups)
				sSQLProject &= " and ISNULL(BillingGroupKey, 0) in (" & sBillingGroups & ")"
				sConditions = ""
				Dim arCodes() As String = sBillingGroups.ToString.Split(",")
				Dim arCode As Long
				sConditions &= "Selected Billing Group Codes: "
				For Each arCode In arCodes
					If arCode = arCodes(arCodes.GetUpperBound(0)) Then
						sConditions &= GetBillingGroupCode(arCode)
					Else
						sConditions &= GetBillingGroupCode(arCode) & ", "
					End If
				Next
				addCondition(sConditions, 100)
			Else
				addCondition("|35289|Billing Group = All Billing Groups|", 100)
			End If
			If sClientDivision.Length > 0 Then
				sClientDivision = KeyList(sClientDivision)
				sSQLProject &= " and ISNULL(ClientDivisionKey, 0) in (" & sClientDivision & ")"
				sConditions = ""
				Dim arCodes() As String = sClientDivision.ToString.Split(",")
				Dim arCode As Long

				sConditions &= "Division = "
				For Each arCode In arCodes
					If arCode = arCodes(arCodes.GetUpperBound(0)) Then

						sConditions &= GetDivisionName(arCode)
					Else
						sConditions &= GetDivisionName(arCode) & ", "
					End If
				Next
				addCondition(sConditions, 100)
			Else
				addCondition("|35290|Client Division = All Divisions|", 100)
			End If

			'AccountManager Handling
			If OverrideBlank(parms("WJAPP"), 0, "") = 1 Then 'use blanks instead of zeros
				If CLng(parms("AccountManager")) > 0 Then
					sSQLProject &= " and AccountManager = " & parms("AccountManager")
					addCondition("|35291|Account Manager = |" & GetUserName(CLng(parms("AccountManager"))), 100)
				ElseIf CLng(parms("AccountManager")) = 0 Then
					sSQLProject &= " and isnull(AccountManager,0) = 0 "
					addCondition("|35292|Account Manager = Is Blank|", 100)
				End If
			Else 'use zeros instead of blanks
				If CLng(parms("AccountManager")) > 0 Then
					sSQLProject &= " and AccountManager = " & parms("AccountManager")
					addCondition("|35291|Account Manager = |" & GetUserName(CLng(parms("AccountManager"))), 100)
				End If
			End If

			' GL company filtering only applies when GL companies are in use. 0 filters to blank,
			' -1 reports all companies without filtering, and other negatives do nothing.
			If bUseGLCompanies Then
				If CLng(parms("GLCompanyKey")) > 0 Then
					sSQLProject &= " and GLCompanyKey = " & parms("GLCompanyKey")
					addCondition("|36297|GL Company = |" & GetGLCompanyName(CLng(parms("GLCompanyKey"))), 100)
				ElseIf CLng(parms("GLCompanyKey")) = 0 Then
					sSQLProject &= " and isnull(GLCompanyKey,0) = 0 "
					addCondition("|36298|GL Company = Is Blank|", 100)
				ElseIf CLng(parms("GLCompanyKey")) = -1 Then
					addCondition("|36299|GL Company = All Companies|", 100)
				End If
			End If

			If OverrideBlank(parms("WJAPP"), 0, "") = 1 Then 'use blanks instead of zeros
				If CLng(parms("ProjectManager")) > 0 Then
					sSQLProject &= " and ProjectManager = " & parms("ProjectManager")
					addCondition("|35293|Project Manager = |" & GetUserName(CLng(parms("ProjectManager"))), 100)
				ElseIf CLng(parms("ProjectManager")) = 0 Then
					sSQLProject &= " and isnull(ProjectManager,0) = 0 "
					addCondition("|35294|Project Manager = Is Blank|", 100)
				End If
			Else 'use zeros instead of blanks
				If CLng(parms("ProjectManager")) > 0 Then
					sSQLProject &= " and ProjectManager = " & parms("ProjectManager")
					addCondition("|35293|Project Manager = |" & GetUserName(CLng(parms("ProjectManager"))), 100)
				End If
			End If

			If OverrideBlank(parms("WJAPP"), 0, "") = 1 Then 'use blanks instead of zeros
				If CLng(parms("BillingManager")) > 0 Then
					sSQLProject &= " and BillingManagerKey = " & parms("BillingManager")
					addCondition("|35295|Billing Manager = |" & GetUserName(CLng(parms("BillingManager"))), 100)
				ElseIf CLng(parms("BillingManager")) = 0 Then
					sSQLProject &= " and isnull(BillingManagerKey,0) = 0 "
					addCondition("|35296|Billing Manager = Is Blank|", 100)
				End If
			Else 'use zeros instead of blanks
				If CLng(parms("BillingManager")) > 0 Then
					sSQLProject &= " and BillingManagerKey = " & parms("BillingManager")
					addCondition("|35295|Billing Manager = |" & GetUserName(CLng(parms("BillingManager"))), 100)
				End If
			End If
		End If

		' The invoice filter keeps only projects that appear on that invoice's summary rows.
		If OverrideBlank(parms("InvoiceNumber")).Length > 0 Then
			sSQLProject = sSQLProject & " and ps.ProjectKey IN (SELECT Distinct ProjectKey FROM tInvoiceSummary (NOLOCK) WHERE InvoiceKey = " & OverrideBlank(mlInvoiceKey, 0, "") & ")"
			addCondition("|35297|Invoice Number = |" & parms("InvoiceNumber"), 100)
			rpt.sInvoiceNumber = parms("InvoiceNumber")
		End If

		If bIsRestrictedToGLCompany Then
			sSQLProject &= " and GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
		End If

		' When multi-currency is on, only one currency is reported. An empty CurrencyID matches
		' projects whose currency is null or empty, and the condition labels those "Home
		' Currency".
		If bMultiCurrency Then
			sSQLProject = sSQLProject & " and isnull(CurrencyID, '') = '" & SQLEscape(sCurrencyIDList) & "' "
			If sCurrencyIDList.Length > 0 Then
				addCondition("|35298|Currency = |" & sCurrencyIDList, 100)
			Else
				addCondition("|35299|Home Currency|", 100)
			End If
		End If

		db.RemoveParameters(False)
		' Runs the INSERT built above. #Projects now holds the project rows that the report's main
		' data source will read.
		db.ExecNonQuery(CommandType.Text, sSQLProject, True)

		' Break and Break2 start a new page after each group footer at that level.
		If parms("Break") = 1 Then
			rpt.GroupFooter1.NewPage = NewPage.After
		End If

		If parms("Break2") = 1 Then
			rpt.GroupFooter2.NewPage = NewPage.After
		End If

		' The detail grouping value is passed to the report unchanged. The Select below only adds
		' a caption for recognised values, so unknown values produce no condition line.
		rpt.sGroupBy = OverrideBlank(parms("GroupDetailBy"), "")
		Select Case OverrideBlank(parms("GroupDetailBy"), "")
			Case "Type"
				addCondition("|35300|Group Cost By Transaction Type|", 100)
			Case "Item"
				addCondition("|35301|Group Cost By Item ID|", 100)
			Case "TaskID"
				addCondition("|35302|Group Cost By Task ID|", 100)
			Case "Invoice"
				addCondition("|35303|Group Cost By Invoice|", 100)
			Case "Title"
				addCondition("|35304|Group Cost By Billing Title|", 100)
			Case "CampaignName"
				addCondition("|35305|Group Cost By Campaign|", 100)
			Case "SegmentName"
				addCondition("|35306|Group Cost By Campaign Segment|", 100)
		End Select


		If bShowTopBudgetSummary = 0 Then
			rpt.bShowTopBudgetSummary = False
		Else
			rpt.bShowTopBudgetSummary = True
			addCondition("|35307|Show Top Budget Summary|", 100)
		End If

		If OverrideBlank(parms("UnbilledOnly"), 0, "") = 1 Then
			rpt.bUnbilledOnly = True
			addCondition("|35308|Unbilled Items Only|", 100)
		Else
			rpt.bUnbilledOnly = False
		End If


		If OverrideBlank(parms("ShowOrders"), 0, "") = 1 Then
			rpt.ShowOrders = True
		Else
			rpt.ShowOrders = False
			addCondition("|35309|No Orders|", 100)
		End If

		' 0 and 1 add an on-hold caption, and 2 adds none. Whatever the value, it reaches both the
		' report and the cost procedure.
		Select Case OverrideBlank(parms("OnHoldStatus"), 0, "")
			Case 0
				addCondition("|35310|On Hold|", 100)
			Case 1
				addCondition("|35311|Not On Hold|", 100)
			Case 2

		End Select
		rpt.iOnHoldStatus = OverrideBlank(parms("OnHoldStatus"), 0, "")

		Dim bShowDates As Boolean = False
		If OverrideBlank(parms("StartDate")).Length > 0 Then
			bShowDates = True
			addCondition("|35312|From: |" & FormatDate(parms("StartDate"), culture, 0), 100)
		End If
		If OverrideBlank(parms("ThroughDate")).Length > 0 Then
			bShowDates = True
			addCondition("|35313|To: |" & FormatDate(parms("ThroughDate"), culture, 0), 100)
		End If
		' Blank dates fall back to a wide default range, and the same defaults are sent to the
		' cost procedure. Only dates the user actually entered appear in the conditions.
		rpt.StartDate = OverrideBlank(parms("StartDate"), "1/1/1970")
		rpt.ThroughDate = OverrideBlank(parms("ThroughDate"), "1/1/2049")

		If bShowDates Then
			Dim sTechnicalText As String = ""
			' The date-basis line is shown only when a date was entered. DateOption defaults to 1,
			' the invoice-date basis, which matches the default sent as @DateOption.
			If OverrideBlank(parms("DateOption"), 1, "") = 1 Then
				addCondition("|0|Date Range looks at Invoice Date|", 100)
			Else
				addCondition("|0|Date Range looks at Posting Date|", 100)
			End If
		End If

		' Create Temp table for costs
		sSQLProject = "CREATE TABLE #ProjectCosts ("
		' Created on the open session before spRptProjectCosts runs. That call is the only
		' statement between this CREATE and the SELECT that reads the table, so every cost row
		' read later comes from it.
		sSQLProject &= " ProjectKey Int NULL"
		sSQLProject &= " ,TransactionDate DATETIME NULL"
		sSQLProject &= " ,TransactionDate2 DATETIME NULL"
		sSQLProject &= " ,PostingDate DATETIME NULL"
		sSQLProject &= " ,TranKey VARCHAR(200) NULL"
		sSQLProject &= " ,Type VARCHAR(20) NULL"
		sSQLProject &= " ,TypeName VARCHAR(50) NULL"
		sSQLProject &= " ,VoucherID INT NULL "
		sSQLProject &= " ,OnHold Int NULL"
		sSQLProject &= " ,TaskID VARCHAR(100) NULL"
		sSQLProject &= " ,TaskName VARCHAR(600) NULL"
		sSQLProject &= " ,ItemID VARCHAR(100) NULL"
		sSQLProject &= " ,ItemName VARCHAR(600) NULL"
		sSQLProject &= " ,TitleID VARCHAR(50) NULL"
		sSQLProject &= " ,TitleName VARCHAR(500) NULL"
		sSQLProject &= " ,TaskKey INT NULL "
		sSQLProject &= " ,ItemKey INT NULL "
		sSQLProject &= " ,TitleKey INT NULL "
		sSQLProject &= " ,ItemIDType VARCHAR(120) NULL"
		sSQLProject &= " ,SegmentName VARCHAR(500) NULL"
		sSQLProject &= " ,Quantity DECIMAL(24, 4) NULL"
		sSQLProject &= " ,TotalCost MONEY NULL"
		sSQLProject &= " ,BillableCost MONEY NULL"
		sSQLProject &= " ,AmountBilled MONEY NULL"
		sSQLProject &= " ,Description VARCHAR(550) NULL"
		sSQLProject &= " ,BillingInvoiceNumber VARCHAR(200) NULL"
		sSQLProject &= " ,BillingStatus VARCHAR(20) NULL"
		sSQLProject &= " ,Comments VARCHAR(2000) NULL "
		sSQLProject &= " ,LinkVoucherDetailKey INT NULL"
		sSQLProject &= " ,InvoiceLineKey INT NULL"
		sSQLProject &= " )"
		db.RemoveParameters(False)
		db.ExecNonQuery(CommandType.Text, sSQLProject, True)
		' Raises the command timeout before the cost procedure, which runs on the same session.
		db.CommandTimeOut = 1200
		' With the top budget summary shown, the procedure is asked for all items, billed or not,
		' so the summary has full figures. The unbilled-only filter is then applied afterwards to
		' a DataView copy.
		If bShowTopBudgetSummary = 1 Then
			bPerBillable = 0
		Else
			bPerBillable = OverrideBlank(parms("UnbilledOnly"), 0, "")
		End If


		db.RemoveParameters(False)
		db.AddParameter("@CompanyKey", companyKey, 0, 0)
		db.AddParameter("@UnbilledOnly", CLng(bPerBillable), 0, 0)
		db.AddParameter("@ShowOrders", OverrideBlank(parms("ShowOrders"), 0, ""), 0, 0)
		db.AddParameter("@OnHoldStatus", OverrideBlank(parms("OnHoldStatus"), 0, ""), 0, 0)
		db.AddParameter("@StartDate", SqlDbType.SmallDateTime, OverrideBlank(parms("StartDate"), "1/1/1970"))
		db.AddParameter("@ThroughDate", SqlDbType.SmallDateTime, OverrideBlank(parms("ThroughDate"), "1/1/2049"))
		db.AddParameter("@InvoiceNumber", SqlDbType.VarChar, 250, OverrideBlank(parms("InvoiceNumber"), ""), 0, 0)
		' Hide flags are inverted into Show parameters: HideLabor 1 sends @ShowLabor 0.
		If OverrideBlank(parms("HideLabor"), 0, "") = 0 Then
			db.AddParameter("@ShowLabor", 1, 0, 0)
		Else
			db.AddParameter("@ShowLabor", 0, 0, 0)
		End If
		' @HideUnapprovedLabor is only added when requested; otherwise the procedure's own default
		' applies.
		If OverrideBlank(parms("HideUnapprovedLabor"), 0, "") = 1 Then
			db.AddParameter("@HideUnapprovedLabor", 1, 0, 0)
		End If
		If OverrideBlank(parms("HideExpenses"), 0, "") = 0 Then
			db.AddParameter("@ShowExpense", 1, 0, 0)
		Else
			db.AddParameter("@ShowExpense", 0, 0, 0)
		End If
		db.AddParameter("@ViewCostRate", CLng(ViewCostRate), 0, 0)
		db.AddParameter("@CalcAdvanceBilledInfo", CLng(nCalcAdvanceBilledInfo), 0, 0)
		If OverrideBlank(parms("ExcludeUnapprovedOrders"), 0, "") = 1 Then
			db.AddParameter("@ExcludeUnapprovedOrders", 1, 0, 0)
		Else
			db.AddParameter("@ExcludeUnapprovedOrders", 0, 0, 0)
		End If
		db.AddParameter("@DateOption", OverrideBlank(parms("DateOption"), 1, ""), 0, 0)
		' Executes spRptProjectCosts with the parameters above, using the raised timeout.
		db.ExecNonQuery(CommandType.StoredProcedure, "spRptProjectCosts", True)


		' Deletes projects with no cost rows. In unbilled-only mode, only cost rows whose
		' BillingStatus is one of the listed unbilled statuses count as transactions. The deletion
		' runs after the cost procedure because it reads #ProjectCosts.
		If OverrideBlank(parms("HideProjectNoTrans"), 0, "") = 1 Then
			rpt.bHideProjectNoTrans = True
			addCondition("|35314|Hide Projects Without Transactions|", 100)
			If OverrideBlank(parms("UnbilledOnly"), 0, "") = 0 Then
				sSQLProject = "Delete #Projects Where ProjectKey Not In (Select Distinct ProjectKey From #ProjectCosts) "
			Else
				sSQLProject = "Delete #Projects Where ProjectKey Not In (Select Distinct ProjectKey From #ProjectCosts  where BillingStatus in ('Unbilled','UnBilled', 'Unapproved', 'On Hold') ) "
			End If
			db.RemoveParameters(False)
			db.ExecNonQuery(CommandType.Text, sSQLProject, True)
		Else
			rpt.bHideProjectNoTrans = False
		End If

		' The unapproved-labor condition is only listed while labor is shown, since hiding all
		' labor already covers it.
		If OverrideBlank(parms("HideLabor"), 0, "") = 1 Then
			rpt.bHideLabor = True
			addCondition("|35315|Hide Labor|", 100)
		Else
			rpt.bHideLabor = False
			If OverrideBlank(parms("HideUnapprovedLabor"), 0, "") = 1 Then addCondition("|35316|Hide Unapproved Labor|", 100)
		End If
		rpt.iViewCostRate = ViewCostRate
		' Condition text for the labor-cost view appears only for users with the right. Any value
		' other than 1 or 2 is captioned "Labor Cost as 0".
		If dbUtil.Right("adminviewcostrate") Then
			Select Case ViewCostRate
				Case 0
					addCondition("|35317|Labor Cost as 0|", 100)
				Case 1
					addCondition("|35318|Labor Cost at Net|", 100)
				Case 2
					addCondition("|35319|Labor Cost at Gross|", 100)
				Case Else
					addCondition("|35317|Labor Cost as 0|", 100)
			End Select
		End If
		If OverrideBlank(parms("HideExpenses"), 0, "") = 1 Then
			rpt.bHideExpenses = True
			addCondition("|35320|Hide Expenses|", 100)
		Else
			rpt.bHideExpenses = False
		End If


		rpt.customizationSelnorex = hasCustomization("selnorex")
		rpt.customizationSideways = hasCustomization("sideways")
		rpt.useBillingTitles = OverrideBlank(permissions.Pref("UseBillingTitles"), 0, "")
		rpt.clientText = dbUtil.LangS("Client")

		' sOrderBy starts as " Order By ", which is exactly 10 characters. The later "Length > 10"
		' tests use this to tell whether a sort column has been appended yet.
		sSQLProject = "SELECT * FROM #Projects "
		Dim sGroupBy As String = "Group By "
		Dim sOrderBy As String = " Order By "

		' Grouping keys map to #Projects columns: 4 is customer, 5 account manager, 205 campaign,
		' 209 segment, 302 project and 305 project manager. 0 hides the level. Any other value
		' changes neither the sort nor the header.
		Select Case GroupHeaderByKey
			Case 0
				rpt.GroupHeader1.Visible = False
				rpt.GroupFooter1.Visible = False
				rpt.sGroupHeaderBy = ""
			Case 4
				sOrderBy = sOrderBy & " CustomerID"
				rpt.GroupHeader1.DataField = "CustomerID"
				rpt.sGroupHeaderBy = "CustomerID"
				sGroupBy = sGroupBy & dbUtil.LangS("Client")
			Case 5
				sOrderBy = sOrderBy & " AccountManagerName"
				rpt.GroupHeader1.DataField = "AccountManagerName"
				rpt.sGroupHeaderBy = "AccountManagerName"
				sGroupBy = sGroupBy & "Account Manager"
			Case 205
				sOrderBy = sOrderBy & " CampaignName"
				rpt.GroupHeader1.DataField = "CampaignName"
				rpt.sGroupHeaderBy = "CampaignName"
				sGroupBy = sGroupBy & "Campaign"
			Case 209
				sOrderBy = sOrderBy & " SegmentName"
				rpt.GroupHeader1.DataField = "SegmentName"
				rpt.sGroupHeaderBy = "SegmentName"
				sGroupBy = sGroupBy & "Campaign Segment"
			Case 302
				sOrderBy = sOrderBy & " ProjectFullName"
				rpt.GroupHeader1.DataField = "ProjectFullName"
				rpt.sGroupHeaderBy = "ProjectFullName"
				sGroupBy = sGroupBy & "Project"
			Case 305
				sOrderBy = sOrderBy & " ProjectManagerName"
				rpt.GroupHeader1.DataField = "ProjectManagerName"
				rpt.sGroupHeaderBy = "ProjectManagerName"
				sGroupBy = sGroupBy & "Project Manager"

		End Select

		' Separates the two captions when both levels are used, for example "Group By Client,
		' Project Manager".
		If GroupHeaderByKey > 0 And GroupHeaderByKey2 > 0 Then
			sGroupBy = sGroupBy & ", "
		End If

		' Inserts ", " only when level one added a sort column and level two will add another. For
		' example, levels 4 and 305 give " Order By  CustomerID,  ProjectManagerName".
		If sOrderBy.Length > 10 Then If GroupHeaderByKey2 > 0 Then sOrderBy = sOrderBy & ", " Else sOrderBy = sOrderBy & "" Else If GroupHeaderByKey2 > 0 Then sOrderBy = sOrderBy & " " Else sOrderBy = sOrderBy & ""

		'Group 2
		Select Case GroupHeaderByKey2
			Case 0
				rpt.GroupHeader2.Visible = False
				rpt.GroupFooter2.Visible = False
				rpt.sGroupHeaderBy2 = ""
			Case 4
				sOrderBy = sOrderBy & " CustomerID"
				rpt.GroupHeader2.DataField = "CustomerID"
				rpt.sGroupHeaderBy2 = "CustomerID"
				sGroupBy = sGroupBy & dbUtil.LangS("Client")
			Case 5
				sOrderBy = sOrderBy & " AccountManagerName"
				rpt.GroupHeader2.DataField = "AccountManagerName"
				rpt.sGroupHeaderBy2 = "AccountManagerName"
				sGroupBy = sGroupBy & "Account Manager"
			Case 205
				sOrderBy = sOrderBy & " CampaignName"
				rpt.GroupHeader2.DataField = "CampaignName"
				rpt.sGroupHeaderBy2 = "CampaignName"
				sGroupBy = sGroupBy & "Campaign"
			Case 209
				sOrderBy = sOrderBy & " SegmentName"
				rpt.GroupHeader2.DataField = "SegmentName"
				rpt.sGroupHeaderBy2 = "SegmentName"
				sGroupBy = sGroupBy & "Campaign Segment"
			Case 302
				sOrderBy = sOrderBy & " ProjectFullName"
				rpt.GroupHeader2.DataField = "ProjectFullName"
				rpt.sGroupHeaderBy2 = "ProjectFullName"
				sGroupBy = sGroupBy & "Project"
			Case 305
				sOrderBy = sOrderBy & " ProjectManagerName"
				rpt.GroupHeader2.DataField = "ProjectManagerName"
				rpt.sGroupHeaderBy2 = "ProjectManagerName"
				sGroupBy = sGroupBy & "Project Manager"
		End Select
		' Customer is always part of the sort, added last unless already a grouping. With no
		' grouping the result is " Order By CustomerID, ProjectNumber".
		If GroupHeaderByKey <> 4 And GroupHeaderByKey2 <> 4 Then
			If sOrderBy.Length > 10 Then sOrderBy = sOrderBy & ", "
			sOrderBy = sOrderBy & "CustomerID"
		End If
		' Project number is the final tiebreak, except when level two is already the project
		' grouping.
		If GroupHeaderByKey2 <> 302 Then
			sOrderBy = sOrderBy & ", ProjectNumber"
		End If

		sSQLProject = sSQLProject & sOrderBy

		addCondition(sGroupBy, 100)


		' Indents group header text boxes by level and narrows them by the same amount, so nested
		' headers stay inside the page width.
		If GroupHeaderByKey > 0 Then
			If GroupHeaderByKey2 > 0 Then
				rpt.txtGroupHeader.Left = 0.2
				rpt.txtGroupHeader.Width = rpt.txtGroupHeader.Width - 0.25
				rpt.txtGroupHeader2.Left = 0.4
				rpt.txtGroupHeader2.Width = rpt.txtGroupHeader2.Width - 0.4
			Else
				rpt.txtGroupHeader.Left = 0.2
				rpt.txtGroupHeader.Width = rpt.txtGroupHeader.Width - 0.2
				rpt.GroupHeader2.Visible = False
				rpt.GroupFooter2.Visible = False
			End If
		Else
			If GroupHeaderByKey2 > 0 Then
				rpt.txtGroupHeader2.Left = 0.2
				rpt.txtGroupHeader2.Width = rpt.txtGroupHeader2.Width - 0.2
			End If
			rpt.GroupHeader1.Visible = False
			rpt.GroupFooter1.Visible = False
		End If
		db.RemoveParameters(False)
		' Reads the ordered project rows. bFound reflects whether the query returned any rows
		' after the optional deletion.
		dv = db.ExecuteDataView(CommandType.Text, sSQLProject)
		bFound = db.Populated

		' Costs are ordered by transaction date, so the report sees each project's transactions in
		' date order.
		sSQLProject = "SELECT * FROM #ProjectCosts Order By TransactionDate"
		Dim dvCosts As DataView = db.ExecuteDataView(CommandType.Text, sSQLProject)
		' The filtered view runs over the same table as dvCosts. ToTable then copies the filtered
		' rows into an independent table for dvTransactions, while dvCosts stays unfiltered as
		' dvTransAll.
		Dim dvTempCosts As DataView = New DataView(dvCosts.Table)
		Dim dvTransactions As DataView

		If OverrideBlank(parms("UnbilledOnly"), 0, "") <> 0 Then dvTempCosts.RowFilter = "BillingStatus IN ('Unbilled', 'UnBilled', 'Unapproved', 'On Hold')"
		dvTransactions = New DataView(dvTempCosts.ToTable)
		' Both temp tables have been read, so the connection may close again.
		db.AutoCloseConnection = True

		If OverrideBlank(parms("HideProjectNoTrans"), 0, "") = 1 Then
			' Projects without matching transactions were deleted above, so the project list held
			' in bFound decides whether there is data.
			If bFound Then
				' Scheduled runs, those with a calendar report key, are refused above 5000 project
				' rows. Interactive runs have no such limit.
				If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
					appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
				Else
					rpt.conditions = "Filter Criteria: " & conditions
					rpt.DataSource = dv
					rpt.dvTrans = dvTransactions
					rpt.dvTransAll = dvCosts
					rpt.notToWrap = bExportToExcel
					If nIncludeSalesTaxOnInvoices = 1 Then
						rpt.bIncludeSalesTaxOnInvoices = True
					Else
						rpt.bIncludeSalesTaxOnInvoices = False
					End If
					rpt.bMultiCurrency = bMultiCurrency
				End If
			Else
				appendError("No Data Found", "row", "", "")
			End If
		Else
			If bFound Then
				If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
					appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
				Else
					rpt.conditions = "Filter Criteria: " & conditions
					rpt.DataSource = dv
					rpt.dvTrans = dvTransactions
					rpt.dvTransAll = dvCosts
					rpt.notToWrap = bExportToExcel
					If nIncludeSalesTaxOnInvoices = 1 Then
						rpt.bIncludeSalesTaxOnInvoices = True
					Else
						rpt.bIncludeSalesTaxOnInvoices = False
					End If
					rpt.bMultiCurrency = bMultiCurrency
				End If
			Else
				appendError("No Data Found", "row", "", "")
			End If
		End If

		' The report only renders when no error was recorded, including an invalid invoice number
		' or "No Data Found". The end time is set either way.
		If Not errorsExist Then runReport()

		setEndTime()
		Return response
	End Function

	''' <summary>
	''' Turns a pipe-delimited key list into a comma list for SQL IN clauses. Each part goes through
	''' CLng and is written back in invariant culture, so "3|17|42" becomes "3,17,42". A part that
	''' is not numeric, including an empty one, makes CLng throw.
	''' </summary>
	Private Function KeyList(ByVal sKeys As String) As String
		Dim arKeys() As String = sKeys.Split("|"c)
		For i As Integer = 0 To arKeys.Length - 1
			arKeys(i) = CLng(arKeys(i)).ToString(System.Globalization.CultureInfo.InvariantCulture)
		Next
		Return String.Join(",", arKeys)
	End Function


End Class
End Namespace
