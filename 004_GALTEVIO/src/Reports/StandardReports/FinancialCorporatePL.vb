' Builds the corporate, client or project profit-and-loss report from request parameters.
' loadModule prepares the screen once per session, checking the report right and loading setup
' values and user rights. run handles one request: it fills a fresh DataView with one batch of
' rows per report section, then copies the layout options and header groups onto a new rptCorpPL.
' The report is rendered only if no errors were recorded during setup.
Imports WJFramework
Imports GALTEVIO.Framework
Imports GALTEVIO.ExceptionHandling
Imports GALTEVIO.Reports.Framework

Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Web.HttpContext

Imports DateAndTime = Microsoft.VisualBasic.DateAndTime

Namespace Reports.StandardReports

Partial Public Class FinancialCorporatePL
    Inherits StandardReportBase

    ''' <summary>
    ''' Reset from the sumSubTotals parameter on every call to run, defaulting to False.
    ''' </summary>
    Private sumSubTotals As Boolean
    Private Const PERIOD_MONTH As String = "month"
    Private Const PERIOD_YTD As String = "ytd"

    Private firstFiscalMonth As Integer

    ''' <summary>
    ''' Returns early with the prepared response if request setup fails, and returns access denied
    ''' without the usereports right. On later calls, once loaded("loaded") is true, it skips
    ''' package setup and the rights lookup.
    ''' </summary>
    Public Function loadModule(ByVal request As ASObject) As ASObject
        If initRequest(request, True, False) = False Then
            Return response
        End If

        If hasRight("usereports", True) = False Then
            Return setResponseAccessDenied()
        End If

        If loaded("loaded") = False Then
            ' Only the FirstMonth and UseGLCompany values are requested here; the other selector
            ' arguments are left blank.
            packageSetup(data, "", "", "FirstMonth,UseGLCompany", "", "")

            Dim rights As New GALTEVIO.Framework.Rights(userKey, False)
            ' Rights are loaded for the current userKey and placed under data("init") so the
            ' client receives them with the setup data.
            data("init")("rights") = rights.loadRights("", "all")
        End If

        Return setResponse()
    End Function

    ''' <summary>
    ''' The order matters here. The language strings and request setup come first, then the table
    ''' columns are added before any rows, and the rptCorpPL is fully configured before runReport.
    ''' If initReport fails, the response is returned and nothing is built.
    ''' </summary>
    Public Overrides Function run(ByVal request As ASObject) As ASObject
        ' Registers the translated label texts used for the report's criteria lines, keyed by
        ' string id and language.
        loadLanguage("{'S_35111':{'FR':'Année ','stringKey':35111,'text':'Year = ','ES':'Año de la ayuda de la ','DE':'Jahr = '},'S_35107':{'FR':'Inclure YTD','stringKey':35107,'text':'Include YTD','ES':'Incluir YTD','DE':'YTD einschließen'},'S_35106':{'FR':'Plage de date: ','stringKey':35106,'text':'Date Range: ','ES':'Intervalo de fechas: ','DE':'Datumsbereich: '},'S_35105':{'FR':'Type - Gamme unique','stringKey':35105,'text':'Type = Single Range','ES':'Tipo: Rango único','DE':'Typ = Einzelbereich'},'S_35114':{'FR':'Budget ','stringKey':35114,'text':'Budget = ','ES':'Presupuesto ? ','DE':'Budget = '},'S_35122':{'FR':'Afficher résumé Acct Subtotals','stringKey':35122,'text':'Show Summary Acct Subtotals','ES':'Mostrar subtotales de acumulación de resumen','DE':'Zusammenfassung Acct-Zwischensummen anzeigen'},'S_35119':{'FR':'Département ','stringKey':35119,'text':'Department = ','ES':'Departamento de la página de la inde ','DE':'Abteilung = '},'S_35118':{'FR':'Classe GL ','stringKey':35118,'text':'GL Class = ','ES':'Clase GL ?n.o. ','DE':'GL-Klasse = '},'S_35115':{'FR':'Type et mise en page personnalisée','stringKey':35115,'text':'Type = Custom Layout','ES':'Tipo: Diseño personalizado','DE':'Typ = Benutzerdefiniertes Layout'},'S_35123':{'FR':'Base d’accumulation','stringKey':35123,'text':'Accrual Basis','ES':'Base de acumulación','DE':'Accrual-Basis'},'S_35113':{'FR':'Année complète','stringKey':35113,'text':'Full Year','ES':'Año completo','DE':'Volles Jahr'},'S_35112':{'FR':'Mois ','stringKey':35112,'text':'Month = ','ES':'Mes ? ','DE':'Monat = '},'S_35121':{'FR':'Masquer 0 Montants','stringKey':35121,'text':'Hide 0 Amounts','ES':'Ocultar 0 cantidades','DE':'Ausblenden von 0 Beträgen'},'S_35110':{'FR':'Type et comparaison budgétaire','stringKey':35110,'text':'Type = Budget Comparison','ES':'Tipo: Comparación de presupuesto','DE':'Typ = Budgetvergleich'},'S_35117':{'FR':'Bureau ','stringKey':35117,'text':'Office = ','ES':'Oficina ? ','DE':'Büro = '},'S_35116':{'FR':'Société ','stringKey':35116,'text':'Company = ','ES':'Empresa ? ','DE':'Unternehmen = '},'S_35125':{'FR':'Base de trésorerie','stringKey':35125,'text':'Cash Basis','ES':'Base en efectivo','DE':'Cash-Basis'},'S_35124':{'FR':'Héritage de base de trésorerie','stringKey':35124,'text':'Cash Basis Legacy','ES':'Legado de base de efectivo','DE':'Cash Basis Legacy'},'S_35126':{'FR':'% colonne basée sur VALLELOR','stringKey':35126,'text':'% Column Based on VALLELOR','ES':'% Columna basada en VALLELOR','DE':'% Spalte basierend auf VALLELOR'},'S_35127':{'FR':'% colonne basée sur le chiffre d’affaires','stringKey':35127,'text':'% Column Based on Revenue','ES':'% de columna basada en ingresos','DE':'% Spalte basierend auf dem Umsatz'},'S_35109':{'FR':'Type de type ','stringKey':35109,'text':'Type = ','ES':'Tipo de la clase ? ','DE':'Typ = '},'S_35108':{'FR':'Type - Comparative','stringKey':35108,'text':'Type = Comparative','ES':'Tipo: Comparativo','DE':'Typ = Vergleichend'},'S_35120':{'FR':'Masquer les sous-comptes','stringKey':35120,'text':'Hide Sub Accounts','ES':'Ocultar subcuentas','DE':'Unterkonten ausblenden'}}")

        If initReport(request) = False Then
            Return response
        End If

        rpt = New rptCorpPL

        addCondition(u.OverrideBlank(parms("Conditions")), 500)

        Dim reportType As Short = u.OverrideBlank(parms("Type"), 1L)
        Dim tabLabel As String = ""
        Dim tabCount As Short = u.OverrideBlank(parms("TabCount"), 1L)
        Dim tabIndex As Short

        ' Gives the month where the monthly header names start, 1-12. The monthly case advances
        ' and wraps this value as it goes.
        Dim firstMonth As Short = u.OverrideBlank(parms("FirstMonth"), 1L) ' 1-12
        Dim reportFormat As Short = u.OverrideBlank(parms("ReportFormat"), 1L)
        Dim hideDifference As Short = u.OverrideBlank(parms("HideDifference"), 0L)
        ' Uses BudgetYTD when it is supplied, otherwise LoadingBudgetYTD, otherwise False.
        Dim budgetYTD As Boolean = u.OverrideBlank(parms("BudgetYTD"), u.OverrideBlank(parms("LoadingBudgetYTD"), False))
        Dim oneColumnPer As Integer = u.OverrideBlank(parms("OneColumnPer"), 0L)
        Dim hideColumns As Array = parms("hideColumns")

        Dim companyName As String = u.OverrideBlank(parms("companyHeader")).Replace("|", ", ")
        Dim GLCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0L)
        Dim glCompanyKeys As String = u.OverrideBlank(parms("glCompanyKeys"))

        ' Defaults to 12 and sets how many month headers the monthly layout writes.
        Dim monthCount As Integer = u.OverrideBlank(parms("MonthCount"), 12L)

        Dim row As DataRow
        Dim includeBudget As Integer = u.OverrideBlank(parms("IncludeBudget"), 0L)
        sumSubTotals = u.OverrideBlank(parms("sumSubTotals"), False)

        ' A new table is created on every run, so no rows carry over from an earlier request.
        dv = New DataView
        dv.Table = New DataTable("RptData")
        addTableColumns()

        ' set which subreport to use based on the ReportFormat value
        Select Case reportFormat
            Case 2
                reportName = "ClientPL"
            Case 3
                reportName = "ProjectPL"
            Case Else
                reportName = "CorpPL"
        End Select

        Dim ary As Array
        ' Only format 1 takes the multi-tab path. Every other format reads just Tab1 in the branch
        ' below.
        If reportFormat = 1 Then ' COrporate PL
            Dim value As Object
            ' Each tab N reads its label from "TabNLabel" and its data from "TabN". The array
            ' slots map by position to the five sections, so a three-item array adds only Ordinary
            ' Income, Other Income and Net Income. A missing array adds nothing for that tab.
            For tabIndex = 1 To tabCount
                tabLabel = u.OverrideBlank(parms("Tab" & tabIndex.ToString & "Label"))
                ary = parms("Tab" & tabIndex.ToString)

                If ary IsNot Nothing Then
                    If ary.Length > 0 Then
                        value = ary(0)
                        AddDataTableRows(tabLabel, "Ordinary Income", value, 0)
                    End If
                    If ary.Length > 1 Then
                        value = ary(1)
                        AddDataTableRows(tabLabel, "Other Income", value, 0)
                    End If
                    If ary.Length > 2 Then
                        value = ary(2)
                        AddDataTableRows(tabLabel, "Net Income", value, 0)
                    End If
                    If ary.Length > 3 Then
                        value = ary(3)
                        AddDataTableRows(tabLabel, "EBITDA Details", value, 0)
                    End If
                    If ary.Length > 4 Then
                        value = ary(4)
                        AddDataTableRows(tabLabel, "EBITDA", value, 0)
                    End If
                End If
            Next tabIndex


        Else ' Client or Project PL
            ' Client and project reports use a single tab. Its array slots map by position to the
            ' eight sections below.
            ary = parms("Tab1")

            If reportFormat = 2 Then ' client PL
                tabLabel = parms("Tab1Label")
            Else ' project
                Dim projectLabel As String = parms("Tab1Label")
                Dim projectKey As Long = f.ValidProject(companyKey, projectLabel, userKey, ProjectActiveStatus.All)

                If projectKey > 0 Then
                    row = f.GetProjectRow(projectKey)
                    If row IsNot Nothing Then
                        tabLabel = u.OverrideNull(row("ProjectNumber")) & "-" & u.OverrideNull(row("ProjectName"))
                    End If
                End If

                If tabLabel.Length = 0 Then
                    tabLabel = parms("Tab1Label")
                End If
            End If

            If ary IsNot Nothing Then

                Dim value As Object
                If ary.Length > 0 Then
                    value = ary(0)
                    AddDataTableRows(tabLabel, "Revenue", value, 0)
                End If
                If ary.Length > 1 Then
                    value = ary(1)
                    AddDataTableRows(tabLabel, "COGS", value, 0)
                End If
                If ary.Length > 2 Then
                    value = ary(2)
                    AddDataTableRows(tabLabel, "VALLELOR", value, 0)
                End If
                If ary.Length > 3 Then
                    value = ary(3)
                    AddDataTableRows(tabLabel, "InsideCosts", value, 0)
                End If
                If ary.Length > 4 Then
                    value = ary(4)
                    AddDataTableRows(tabLabel, "OtherIncomeExpense", value, 0)
                End If
                If ary.Length > 5 Then
                    value = ary(5)
                    AddDataTableRows(tabLabel, "ProfitOrLoss", value, 0)
                End If
                If ary.Length > 6 Then
                    value = ary(6)
                    AddDataTableRows(tabLabel, "TotalHours", value, 0)
                End If
                If ary.Length > 7 Then
                    value = ary(7)
                    AddDataTableRows(tabLabel, "AverageHourlyRate", value, 0)
                End If

            End If

            ' A single-range client or project report that includes a budget is promoted to type
            ' 2. The header block then gives it a second "Budget" group. This promotion is not
            ' applied to the corporate format.
            If reportType = 1 And includeBudget = 1 Then
                reportType = 2
            End If

        End If

        With rpt
            .tabCount = tabCount
            .reportType = reportType
            ' Converts the numeric parameter to a flag, so any positive value means one column per
            ' group.
            .oneColumnPer = IIf(oneColumnPer > 0, True, False)
            .hideColumns = hideColumns
            .reportFormat = reportFormat
            .hideDifference = hideDifference
            .companyName = companyName
            .monthCount = monthCount
            If companyName = "" Then .companyName = f.GetCompanyName(companyKey)

            ' A single GLCompanyKey takes priority for the logo. Otherwise the key list sets a
            ' logo only when it holds exactly one positive key. For example, "7|9" becomes "7,9"
            ' and splits into two entries, so no logo is set.
            If GLCompanyKey > 0 Then
                row = f.GetGLCompanyRow(parms("GLCompanyKey"))
                .msGLCompanyLogo = u.OverrideNull(row("ReportLogo"), "")
            ElseIf glCompanyKeys.Length > 0 Then
                glCompanyKeys = glCompanyKeys.Replace("|", ",")
                Dim ary1() As String = glCompanyKeys.Split(","c)

                If ary1.GetUpperBound(0) = 0 And CLng(ary1(0)) > 0 Then
                    row = f.GetGLCompanyRow(ary1(0))
                    .msGLCompanyLogo = u.OverrideNull(row("ReportLogo"), "")
                End If
            End If

            .budgetYTD = budgetYTD
            ' The export type defaults to 2 when the parameter is blank.
            .reportExportType = u.OverrideBlank(parms("exportType"), 2L)

            ' add header groups
            Select Case reportType
                Case 1 ' single range
                    .HeaderGroups(0) = u.OverrideBlank(parms("DateRange1"))

                ' The second group is labelled "Budget" when a budget is included; otherwise it
                ' shows the second date range.
                Case 2 ' monthly comparative
                    .HeaderGroups(0) = u.OverrideBlank(parms("DateRange1"))
                    If includeBudget = 1 Then
                        .HeaderGroups(1) = "Budget"
                    Else
                        .HeaderGroups(1) = u.OverrideBlank(parms("DateRange2"))
                    End If

                ' The month names wrap past December. For example, firstMonth 11 with monthCount 4
                ' gives November, December, January, February, with names from the current
                ' culture.
                Case 3 ' monthly
                    For ii As Integer = 0 To monthCount - 1
                        .HeaderGroups(ii) = DateAndTime.MonthName(firstMonth)
                        firstMonth += 1
                        If firstMonth = 13 Then firstMonth = 1
                    Next ii

                ' Writes 13 headings, ii from 0 to 12, taking every third column definition
                ' starting at index 3 (3, 6, … 39). ColumnDefinitions therefore needs at least 40
                ' entries.
                Case 6 ' quarterly
                    Dim idx As Integer
                    For ii As Integer = 0 To 12
                        idx = ii * 3 + 3
                        .HeaderGroups(ii) = parms("ColumnDefinitions")(idx)("groupHeading")
                    Next

            End Select

            .conditions = conditions
            .DataSource = dv
        End With

        ' The report runs only when no error was recorded. The end time is still set and the
        ' response returned either way.
        If errorsExist = False Then
            runReport()
        End If

        setEndTime()
        Return response

    End Function

End Class

End Namespace
