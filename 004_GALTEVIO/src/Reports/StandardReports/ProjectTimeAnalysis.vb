' Builds and runs a time analysis report: run reads the request parameters, picks one of three
' layouts (regular, extended with three date periods, comparative with two), maps up to three
' grouping codes onto report group sections and SQL grouping columns, and gathers WHERE filters
' together with readable condition captions. For the regular layout run finishes the aggregated
' query over vTimeAnalysis itself. For the other two it hands its grouping list, FROM clause,
' filters and first-period date clause to buildExtended or buildComparative. These wrap per-period
' branches in a UNION ALL that an outer query sums per group. SafeKeyList rebuilds the
' pipe-delimited key lists into integer-only lists before they are spliced into IN clauses, and
' the query result is post-processed for month ordering before it is bound to the report.
#Region " Imports "

Imports System.Collections.Generic
Imports GALTEVIO.Reports.Delegates
Imports GALTEVIO.Reports.StandardReports
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports System.Xml.XPath
Imports System.Globalization

#End Region

Namespace Reports.StandardReports

    ''' <summary>
    ''' Report class whose state (Me.rpt, Me.addCondition, Me.restrictToGLCompany and the request
    ''' parameters) comes from StandardReportBase; run is the entry point and the two build
    ''' functions only return SQL text.
    ''' </summary>
    Public Class ProjectTimeAnalysis
        Inherits GALTEVIO.Reports.Framework.StandardReportBase

#Region " Public Functions "

        ''' <summary>
        ''' Every exit returns the shared response object; validation failures call appendError and
        ''' return before any query is executed, so the report is never run for them.
        ''' </summary>
        Public Overrides Function run(ByVal request As ASObject) As ASObject

            ' Loads localized captions keyed by string id; the ids are the numeric segment of the
            ' "|id|caption|value" strings passed to addCondition further down, for example 35425
            ' for the single office caption, so this runs before any of those calls.
            loadLanguage("{'S_35438':{'text':'Work Date is on or before ','DE':'Arbeitsdatum ist am oder vor ','stringKey':35438,'ES':'La fecha de trabajo es en o antes ','FR':'La date de travail est allumée ou avant '},'S_35436':{'text':'Work Date is ','DE':'Arbeitsdatum ist ','stringKey':35436,'ES':'La fecha de trabajo es ','FR':'La date de travail est '},'S_35437':{'text':'Work Date is on or after ','DE':'Arbeitsdatum ist auf oder nach ','stringKey':35437,'ES':'La fecha de trabajo es en o después ','FR':'La date de travail est allumée ou après '},'S_35434':{'text':'Status = All Active','DE':'Status = Alle Aktiv','stringKey':35434,'ES':'Estado: todo activo','FR':'Statut - Tous actifs'},'S_35435':{'text':'Status = All Projects','DE':'Status = Alle Projekte','stringKey':35435,'ES':'Estado: todos los proyectos','FR':'Statut - Tous les projets'},'S_35432':{'text':'Status = ','DE':'Status = ','stringKey':35432,'ES':'Estado ? ','FR':'Statut '},'S_35433':{'text':'Status = All Inactive','DE':'Status = Alle inaktiv','stringKey':35433,'ES':'Estado: todos los inactivos','FR':'Statut - Tous inactifs'},'S_35430':{'text':'Division = ','DE':'Division = ','stringKey':35430,'ES':'División ? ','FR':'Division '},'S_35431':{'text':'Product = ','DE':'Produkt = ','stringKey':35431,'ES':'Producto ? ','FR':'Produit '},'S_35428':{'text':'Users = ','DE':'Benutzer = ','stringKey':35428,'ES':'Usuarios ? ','FR':'Utilisateurs '},'S_35429':{'text':'Clients = ','DE':'Clients = ','stringKey':35429,'ES':'Clientes ? ','FR':'Clients '},'S_35426':{'text':'Offices = ','DE':'Büros = ','stringKey':35426,'ES':'Oficinas ? ','FR':'Bureaux '},'S_35427':{'text':'Departments = ','DE':'Abteilungen = ','stringKey':35427,'ES':'Departamentos de la ciudad de ','FR':'Départements '},'S_35424':{'text':'Currency = ','DE':'Währung = ','stringKey':35424,'ES':'Moneda ? ','FR':'Monnaie '},'S_35425':{'text':'Office = ','DE':'Büro = ','stringKey':35425,'ES':'Oficina ? ','FR':'Bureau '},'S_35423':{'text':'Home Currency','DE':'Home Währung','stringKey':35423,'ES':'Moneda local','FR':'Monnaie d’accueil'}}")

            ' When initialisation fails, the response is returned at once, with no layout chosen
            ' and no SQL built.
            If initReport(request, False, False) = False Then
                Return response
            End If

            ' The user session is needed later for the extended customization check, the localized
            ' "Client" caption and the cost/rate permission.
            Dim userSession As New DBSession
            userSession.Load("user", userKey, False)

            Dim sGLCompanyNames As String
            Dim sGLCompanyKeys As String
            Dim sOfficeNames As String
            Dim sOfficeKeys As String
            Dim sDepartmentNames As String
            Dim sDepartmentKeys As String
            Dim sUserNames As String
            Dim sUserKeys As String
            Dim sClientNames As String
            Dim sClientKeys As String
            Dim sProjectStatusNames As String
            Dim sProjectStatusKeys As String
            Dim sQuery As String = ""
            Dim sGroupBy As String = ""
            ' Copy of the grouping list used only for ORDER BY and for re-sorting the data view;
            ' it differs from sGroupBy only when WorkMonth is grouped.
            Dim sGroupBy2 As String
            Dim sWhere As String = ""
            Dim sChildz As String = ""
            Dim sDateClause As String = ""
            ' Set when start and end dates are equal, so one "Work Date is" caption replaces the
            ' on-or-after and on-or-before pair.
            Dim bSingleDateSelected As Boolean = False
            ' Grouping codes: iGroup1 is the innermost level shown on the detail line, iGroup2
            ' drives GroupHeader2 and iGroup3, the outermost level, drives GroupHeader1; 0 or
            ' blank means no grouping at that level.
            Dim iGroup1 As Integer
            Dim iGroup2 As Integer
            Dim iGroup3 As Integer
            Dim sCriteria As String = ""
            ' Passed to rpt.notToWrap when the data source is bound; set for Excel and CSV
            ' exports.
            Dim bNoLimit As Boolean = False
            Dim iGroup1Width As Decimal = 0.2D  'This is the normal right indent at each level
            Dim iGroup2Width As Decimal = 0.4D
            ' One of "regular", "extended" or "comparative"; it selects the report class and the
            ' final SQL shape.
            Dim sReportType As String = "regular"
            ' CSV exports flatten the report: group sections are hidden and the group values are
            ' written as columns on each detail line.
            Dim bStaticReport As Boolean = False

            'Check for exportType=4 ... that means Excel
            If OverrideBlank(parms("exportType"), 2, "") = ReportRunManager.exportType.EXCEL Then
                ' Excel export only lifts the wrap limit; group headers and footers stay visible.
                bNoLimit = True
            End If
            ' Both CSV variants get the flattened static layout as well as the lifted limit.
            If OverrideBlank(parms("exportType"), 2, "") = ReportRunManager.exportType.CSV_DATA_ONLY Or OverrideBlank(parms("exportType"), 2, "") = ReportRunManager.exportType.CSV Then
                bNoLimit = True
                bStaticReport = True
            End If


            reportName = "ProjectTimeAnalysis"

            ' Extended needs both the customization and a StartDate2 value and takes precedence
            ' over the Comparative flag; with the customization on, StartDate2 filled and
            ' Comparative = 1, the extended layout is still chosen.
            If userSession.HasCustomization("timeanalysisextended") And ValueExists(parms("StartDate2")) Then
                sReportType = "extended"
            Else
                If OverrideBlank(parms("Comparative"), 0, "") = 1 Then
                    sReportType = "comparative"
                End If
            End If

            ' Only the second period is mandatory for a comparative run; the first-period dates
            ' may be blank, which changes the caption chosen further down.
            If sReportType = "comparative" Then
                If Not ValueExists(parms("StartDate2")) Then
                    appendError("Please enter a comparative start date", "row", "", "")
                    Return response
                End If
                If Not ValueExists(parms("EndDate2")) Then
                    appendError("Please enter a comparative end date", "row", "", "")
                    Return response
                End If
            End If

            ' Extended uses landscape pages and zero indent widths, so the detail text box is not
            ' shifted or narrowed per grouping level below.
            Select Case sReportType
                Case "regular"
                    rpt = New rptTimeAnalysis
                Case "extended"
                    rpt = New rptTimeAnalysisExtended
                    rpt.PageSettings.Orientation = GrapeCity.ActiveReports.Document.Section.PageOrientation.Landscape
                    iGroup1Width = 0
                    iGroup2Width = 0
                Case "comparative"
                    rpt = New rptTimeAnalysisComparative
            End Select

            ' Read once here and used only when no GL company keys are passed.
            Dim bRestricted As Boolean = Me.restrictToGLCompany
            Dim bUseMultiCurrency As Boolean = False
            ' MultiCurrency = 1 turns on a single-currency filter; an empty CurrencyID then
            ' matches rows whose CurrencyID is null or empty and the caption reads "Home
            ' Currency".
            If OverrideBlank(parms("MultiCurrency"), 0, "") = 1 Then bUseMultiCurrency = True
            Dim strCurrency As String = OverrideBlank(parms("CurrencyID"), "")

            iGroup1 = OverrideBlank(parms("GroupBy1"), 0, "")
            iGroup2 = OverrideBlank(parms("GroupBy2"), 0, "")
            iGroup3 = OverrideBlank(parms("GroupBy3"), 0, "")
            'check for duplicate groupings
            If iGroup2 > 0 Then
                If iGroup1 = iGroup2 Or iGroup2 = iGroup3 Then
                    appendError("You can not have the same grouping at several levels", "row", "", "")
                    Return response
                End If
            End If
            If iGroup3 > 0 Then
                If iGroup1 = iGroup3 Or iGroup2 = iGroup3 Then
                    appendError("You can not have the same grouping at several levels", "row", "", "")
                    Return response
                End If
            End If

            '-----------------------------------------------Build the column section of the select statement-------------------------------
            sQuery = "SELECT "
            ' The grouping list is built outermost first (iGroup3, then iGroup2, then iGroup1), so
            ' GROUP BY and ORDER BY sort outer groups before inner ones; codes 7,8,9 in
            ' GroupBy1..3 give the fields for 9, 8, 7 in that order. A code whose GroupByField
            ' text is empty counts as no grouping at that level.
            If Len(GroupByField(iGroup3)) > 0 Then
                ' For code 302 both the SQL column and the bound report fields use ProjectFullName
                ' instead of the GroupByField text.
                If iGroup3 = 302 Then
                    'here for proper sorting
                    sGroupBy = sGroupBy & "ProjectFullName"
                    rpt.GroupHeader1.DataField = "ProjectFullName"
                    rpt.txtHeader1.DataField = "ProjectFullName"
                Else
                    sGroupBy = sGroupBy & GroupByField(iGroup3)
                    rpt.GroupHeader1.DataField = GroupByField(iGroup3)
                    rpt.txtHeader1.DataField = GroupByField(iGroup3)
                End If
                ' Each shift of a text box's Left is matched by an equal cut in Width so its right
                ' edge stays put; in the regular layout with a middle level, the detail moves to
                ' 0.4 and loses 0.4 of width, otherwise it moves to 0.2 and loses 0.2.
                If iGroup2 > 0 Then
                    rpt.txtHeader1.Left = 0
                    rpt.txtHeader1.Width = rpt.txtHeader1.Width - 0.2
                    rpt.txtDetail.Left = iGroup2Width
                    rpt.txtDetail.Width = rpt.txtDetail.Width - iGroup2Width
                Else
                    rpt.TxtDetail.Left = iGroup1Width
                    rpt.txtDetail.Width = rpt.txtDetail.Width - iGroup1Width
                End If
            Else
                ' Without an outer level GroupHeader1 and GroupFooter1 are hidden, leaving their
                ' data fields unset.
                rpt.GroupHeader1.Visible = False
                rpt.GroupFooter1.Visible = False
            End If
            ' The middle level is appended after the outer one with a comma separator only when
            ' the list already has content.
            If Len(GroupByField(iGroup2)) > 0 Then
                If Len(sGroupBy) > 0 Then sGroupBy = sGroupBy & ", "
                If iGroup2 = 302 Then
                    'here for proper sorting
                    sGroupBy = sGroupBy & "ProjectFullName"
                    rpt.GroupHeader2.DataField = "ProjectFullName"
                    rpt.txtHeader2.DataField = "ProjectFullName"
                Else
                    sGroupBy = sGroupBy & GroupByField(iGroup2)
                    rpt.GroupHeader2.DataField = GroupByField(iGroup2)
                    rpt.txtHeader2.DataField = GroupByField(iGroup2)
                End If
                rpt.txtHeader2.Left = 0.2
                rpt.txtHeader2.Width = rpt.txtHeader2.Width - 0.25

                rpt.txtDetail.Left = iGroup2Width
                ' When an outer level exists, the detail width was already reduced by iGroup2Width
                ' in the outer-level block, so it is cut again only when there is no outer level.
                If Len(GroupByField(iGroup3)) = 0 Then rpt.txtDetail.Width = rpt.txtDetail.Width - iGroup2Width
            Else
                rpt.GroupHeader2.Visible = False
                rpt.GroupFooter2.Visible = False
            End If
            ' Grouping 1 is mandatory; checking it last means the layout changes above are simply
            ' abandoned when it is missing.
            If Len(GroupByField(iGroup1)) > 0 Then
                If Len(sGroupBy) > 0 Then sGroupBy = sGroupBy & ", "
                If iGroup1 = 302 Then
                    'here for proper sorting
                    sGroupBy = sGroupBy & "ProjectFullName"
                    rpt.txtDetail.DataField = "ProjectFullName"
                Else
                    sGroupBy = sGroupBy & GroupByField(iGroup1)
                    rpt.txtDetail.DataField = GroupByField(iGroup1)
                End If
            Else
                appendError("You must select a value for Grouping 1", "row", "", "")
                Return response
            End If

            ' This runs after all DataField assignments above because it copies them: txtGroup1
            ' takes the innermost field, txtGroup2 the outer one and txtGroup3 the middle one.
            If bStaticReport Then
                rpt.GroupHeader1.Visible = False
                rpt.GroupFooter1.Visible = False
                rpt.GroupHeader2.Visible = False
                rpt.GroupFooter2.Visible = False
                rpt.ReportHeader.Visible = False
                rpt.ReportFooter.Visible = False

                If sReportType <> "extended" Then
                    rpt.txtGroup1.Visible = True
                    rpt.txtGroup2.Visible = True
                    rpt.txtGroup3.Visible = True
                    rpt.txtGroup1.DataField = rpt.txtDetail.DataField
                    rpt.txtGroup2.DataField = rpt.txtHeader1.DataField
                    rpt.txtGroup3.DataField = rpt.txtHeader2.DataField
                End If

                rpt.txtDetail.Visible = False
            Else

                ' The non-static path explicitly restores the detail box and hides the flattened
                ' group columns for the regular and comparative layouts.
                If sReportType <> "extended" Then
                    rpt.txtDetail.Visible = True
                    rpt.txtGroup1.Visible = False
                    rpt.txtGroup2.Visible = False
                    rpt.txtGroup3.Visible = False
                End If
            End If

            '----------------------------------------build the Grouping section of the select statement------------------------------------
            sGroupBy2 = sGroupBy
            ' Month names would sort alphabetically, so WorkMonthNumber is added to the selected
            ' and grouped columns and replaces WorkMonth in the ordering; "X, WorkMonth" becomes
            ' "X, WorkMonth, WorkMonthNumber" for grouping and "X, WorkMonthNumber" for ordering.
            If InStr(sGroupBy, "WorkMonth") > 0 Then
                sGroupBy = sGroupBy & ", WorkMonthNumber"
                sGroupBy2 = Replace(sGroupBy2, "WorkMonth", "WorkMonthNumber")
            End If

            ' Shared FROM clause with the company filter; the build functions append it to every
            ' UNION branch, so each branch keeps the same view and company restriction.
            sCriteria = " FROM vTimeAnalysis ta (nolock) WHERE CompanyKey = " & CompanyKey

            '------------------------Builds the totals that we produce for the report, adds the section that finds the 2 sums------------------
            sQuery = sQuery & sGroupBy & ","
            sQuery = sQuery & "sum(ActualHours) as ActualHours, sum(ActualBillableAmount) as BillableAmount, Sum(ActualBillableAmount - ActualTotalCost) as Margin, "
            sQuery = sQuery & "sum(ActualTotalCost) as TotalCost, sum(ActualBillableHours) as BillableHours, sum(ActualNonBillableHours) as NonBillableHours"
            sQuery = sQuery & sCriteria & vbCrLf
            '------------------------------------Finished building the basic query, now the where section of the select statement can be built--------

            '-------------------------------Now care about the where portion---------------------------------------------
            sGLCompanyKeys = OverrideBlank(parms("GLCompanyKeys"), "")
            ' The "-1" entry is stripped from the pipe-delimited list; "5|-1" becomes "5|", then
            ' "5," after the pipe swap, and SafeKeyList drops the empty piece to leave "5". If
            ' nothing remains, no GL company filter is added.
            If Right(sGLCompanyKeys, 2) = "-1" Then
                sGLCompanyKeys = sGLCompanyKeys.Replace("-1", "")
            Else
                sGLCompanyKeys = sGLCompanyKeys.Replace("-1,", "")
            End If
            If sGLCompanyKeys.Length > 0 Then
                sGLCompanyNames = OverrideBlank(parms("GLCompanyNames"), "")
                ' The key list is rebuilt from pieces that parse as whole numbers, so only digits
                ' and commas reach the IN clause.
                sGLCompanyKeys = SafeKeyList(sGLCompanyKeys.Replace("|", ","))
                sGLCompanyNames = sGLCompanyNames.Replace("|", ",")
                sWhere = sWhere & " AND isnull(GLCompanyKey,0) IN (" & sGLCompanyKeys & ") " & vbCrLf
                Me.addCondition("|0|GL Company = |" & sGLCompanyNames, 100)
            Else
                ' With no explicit GL companies, a restricted user still only sees rows for GL
                ' companies listed for them in tUserGLCompanyAccess.
                If bRestricted Then
                    sWhere = sWhere & " AND GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & UserKey & ") " & vbCrLf
                End If
            End If

            ' When on, rows are limited to exactly one currency value, and the caption is stored
            ' both on the report and in the conditions list.
            If bUseMultiCurrency Then
                'Only add currency restriction in single currency mode.
                sWhere = sWhere & " and isnull(CurrencyID, '') = '" & SQLEscape(strCurrency) & "' " & vbCrLf
                If strCurrency.Length > 0 Then
                    rpt.currencyType = "Currency = " & strCurrency
                    addCondition("|35424|Currency = |" & strCurrency, 100)
                Else
                    rpt.currencyType = "Home Currency"
                    addCondition("|35423|Home Currency|", 100)
                End If
            End If

            '====================================Fix for Client level
            If OverrideBlank(parms("ClientKey"), 0, "") > 0 Then
                sChildz = GetChildCompanyKeys(parms("ClientKey"))
                If sChildz.Length > 0 Then
                    sWhere = sWhere & " AND (ClientKey = " & CLng(parms("ClientKey"))
                    sWhere = sWhere & " OR ClientKey IN ( " & sChildz & ") "
                    sWhere = sWhere & ")" & vbCrLf
                Else
                    sWhere = sWhere & " AND ClientKey = " & CLng(parms("ClientKey")) & vbCrLf
                End If
                ' This caption uses the session's LangS translation instead of a numeric string
                ' id.
                addCondition(userSession.LangS("Client") & " = " & GetCompanyName(parms("ClientKey")), 100)
            End If

            ' Single-key filters are converted with CLng before concatenation, and the caption
            ' shows the looked-up name rather than the key.
            If OverrideBlank(parms("OfficeKey"), 0, "") > 0 Then
                sWhere = sWhere & " AND OfficeKey = " & CLng(parms("OfficeKey")) & vbCrLf
                addCondition("|35425|Office = |" & GetOfficeName(parms("OfficeKey")), 100)
            End If

            '================================================Offices
            sOfficeKeys = OverrideBlank(parms("OfficeKeys"), "")
            If Right(sOfficeKeys, 2) = "-1" Then
                sOfficeKeys = sOfficeKeys.Replace("-1", "")
            Else
                sOfficeKeys = sOfficeKeys.Replace("-1,", "")
            End If
            If sOfficeKeys.Length > 0 Then
                sOfficeNames = OverrideBlank(parms("OfficeNames"), "")
                sOfficeKeys = SafeKeyList(sOfficeKeys.Replace("|", ","))
                sOfficeNames = sOfficeNames.Replace("|", ",")
                sWhere = sWhere & " AND isnull(OfficeKey,0) IN (" & sOfficeKeys & ") " & vbCrLf
                Me.addCondition("|35426|Offices = |" & sOfficeNames, 100)
            End If

            '=================================================Departments
            sDepartmentKeys = OverrideBlank(parms("DepartmentKeys"), "")
            If Right(sDepartmentKeys, 2) = "-1" Then
                sDepartmentKeys = sDepartmentKeys.Replace("-1", "")
            Else
                sDepartmentKeys = sDepartmentKeys.Replace("-1,", "")
            End If
            If sDepartmentKeys.Length > 0 Then
                sDepartmentNames = OverrideBlank(parms("DepartmentNames"), "")
                sDepartmentKeys = SafeKeyList(sDepartmentKeys.Replace("|", ","))
                sDepartmentNames = sDepartmentNames.Replace("|", ",")
                sWhere = sWhere & " AND isnull(DepartmentKey,0) IN (" & sDepartmentKeys & ") " & vbCrLf
                Me.addCondition("|35427|Departments = |" & sDepartmentNames, 100)
            End If

            '==================================================Users
            sUserKeys = OverrideBlank(parms("UserKeys"), "")
            ' Users and clients strip every "-1" occurrence wherever it sits; "-1|7" becomes "|7",
            ' then ",7", which SafeKeyList reduces to "7".
            sUserKeys = sUserKeys.Replace("-1", "")
            If sUserKeys.Length > 0 Then
                sUserNames = OverrideBlank(parms("UserNames"), "")
                sUserKeys = SafeKeyList(sUserKeys.Replace("|", ","))
                sUserNames = sUserNames.Replace("|", ",")
                sWhere = sWhere & " AND isnull(UserKey,0) IN (" & sUserKeys & ") " & vbCrLf
                Me.addCondition("|35428|Users = |" & sUserNames, 100)
            End If

            '=================================================Clients
            sClientKeys = OverrideBlank(parms("ClientKeys"), "")
            sClientKeys = sClientKeys.Replace("-1", "")
            If sClientKeys.Length > 0 Then
                sClientNames = OverrideBlank(parms("ClientNames"), "")
                sClientKeys = SafeKeyList(sClientKeys.Replace("|", ","))
                sClientNames = sClientNames.Replace("|", ",")
                sWhere = sWhere & " AND isnull(ClientKey,0) IN (" & sClientKeys & ") " & vbCrLf
                Me.addCondition("|35429|Clients = |" & sClientNames, 100)
            End If
            If OverrideBlank(parms("ClientDivisionKey"), 0, "") > 0 Then
                sWhere = sWhere & " AND ClientDivisionKey = " & CLng(parms("ClientDivisionKey")) & vbCrLf
                addCondition("|35430|Division = |" & GetClientDivisionName(parms("ClientDivisionKey")), 100)
            End If
            If OverrideBlank(parms("ClientProductKey"), 0, "") > 0 Then
                sWhere = sWhere & " AND ClientProductKey = " & CLng(parms("ClientProductKey")) & vbCrLf
                addCondition("|35431|Product = |" & GetClientProductName(parms("ClientProductKey")), 100)
            End If

            '=================================================Status
            sProjectStatusKeys = OverrideBlank(parms("ProjectStatusKeys"), "")
            If Right(sProjectStatusKeys, 2) = "-1" Then
                sProjectStatusKeys = sProjectStatusKeys.Replace("-1", "")
            Else
                sProjectStatusKeys = sProjectStatusKeys.Replace("-1,", "")
            End If
            If sProjectStatusKeys.Length > 0 Then
                sProjectStatusNames = OverrideBlank(parms("ProjectStatusNames"), "")
                sProjectStatusKeys = SafeKeyList(sProjectStatusKeys.Replace("|", ","))
                sProjectStatusNames = sProjectStatusNames.Replace("|", ",")
                sWhere = sWhere & " AND isnull(ProjectStatusKey,0) IN (" & sProjectStatusKeys & ") " & vbCrLf
                Me.addCondition("|35432|Status = |" & sProjectStatusNames, 100)
            End If

            If ValueExists(parms("StartDate")) And ValueExists(parms("EndDate")) Then
                ' Dates are compared as text, so equal start and end values produce the
                ' single-date caption.
                If parms("StartDate").ToString = parms("EndDate").ToString Then
                    bSingleDateSelected = True
                    Me.addCondition("|35436|Work Date is |" & FormatDate(parms("StartDate"), culture, 0), 100)
                End If
            End If
            If Not bSingleDateSelected Then
                If ValueExists(parms("StartDate")) Then
                    Me.addCondition("|35437|Work Date is on or after |" & FormatDate(parms("StartDate"), culture, 0), 100)
                End If
                If ValueExists(parms("EndDate")) Then
                    Me.addCondition("|35438|Work Date is on or before |" & FormatDate(parms("EndDate"), culture, 0), 100)
                End If
            End If

            'start of date
            If ValueExists(parms("StartDate")) Then
                sDateClause = sDateClause & " AND WorkDate >= '" & SQLEscape(parms("StartDate")) & "'"
            End If
            'end of date
            If ValueExists(parms("EndDate")) Then
                sDateClause = sDateClause & " AND WorkDate <= '" & SQLEscape(parms("EndDate")) & "'"
            End If

            ' Rows with a null Contractor value count as non-contractors and are kept.
            If OverrideBlank(parms("ExcludeContractors"), 0, "") = 1 Then
                sWhere = sWhere & " AND isnull(Contractor, 0) = 0 " & vbCrLf
                Me.addCondition("|0|Status = Excluding Contractors|", 100)
            End If

            Select Case sReportType

                ' Regular layout groups by sGroupBy but orders by sGroupBy2, so a WorkMonth
                ' grouping sorts by month number.
                Case "regular"
                    sQuery = sQuery & sWhere & sDateClause & vbCrLf
                    sQuery = sQuery & " Group By " & sGroupBy
                    sQuery = sQuery & " Order By " & sGroupBy2

                ' StartDate2 is known to be present because the extended layout is chosen only
                ' when it exists; the other three second and third period dates are checked here.
                Case "extended"
                    'Validate that they entered all three date fields
                    If Not ValueExists(parms("EndDate2")) Then
                        appendError("All date fields must be filled out for the Extended Report", "row", "", "")
                        Return response
                    End If
                    If Not ValueExists(parms("StartDate3")) Then
                        appendError("All date fields must be filled out for the Extended Report", "row", "", "")
                        Return response
                    End If
                    If Not ValueExists(parms("EndDate3")) Then
                        appendError("All date fields must be filled out for the Extended Report", "row", "", "")
                        Return response
                    End If

                    ' The three period captions are handed to the extended report before the query
                    ' is built.
                    Me.rpt.sDate1 = "Period: " & FormatDate(parms("StartDate"), culture, 0) & " - " & FormatDate(parms("EndDate"), culture, 0)
                    Me.rpt.sDate2 = "Period: " & FormatDate(parms("StartDate2"), culture, 0) & " - " & FormatDate(parms("EndDate2"), culture, 0)
                    Me.rpt.sDate3 = "Period: " & FormatDate(parms("StartDate3"), culture, 0) & " - " & FormatDate(parms("EndDate3"), culture, 0)
                    sQuery = buildExtended(sGroupBy, sCriteria, sWhere, sDateClause, parms)

                Case "comparative"
                    ' Caption choice: both dates give "through", only a start date gives "after",
                    ' and the last branch covers every other case, including only an end date.
                    If OverrideBlank(parms("StartDate")).Length > 0 And OverrideBlank(parms("EndDate")).Length > 0 Then
                        Me.rpt.dateRange = "Hours " & FormatDate(parms("StartDate"), culture, 0) & " through " & FormatDate(parms("EndDate"), culture, 0)
                    ElseIf OverrideBlank(parms("StartDate")).Length > 0 And OverrideBlank(parms("EndDate")).Length = 0 Then
                        Me.rpt.dateRange = "Hours after " & FormatDate(parms("StartDate"), culture, 0)
                    Else
                        Me.rpt.dateRange = "Hours before " & FormatDate(parms("EndDate"), culture, 0)
                    End If
                    Me.rpt.dateRangeComparative = "Hours " & FormatDate(parms("StartDate2"), culture, 0) & " through " & FormatDate(parms("EndDate2"), culture, 0)
                    sQuery = buildComparative(sGroupBy, sCriteria, sWhere, sDateClause, parms)
            End Select

            ' Break1 breaks the page after each middle-level group footer, Break2 after each
            ' outer-level group footer.
            If parms.Item("Break1") = 1 Then
                rpt.GroupFooter2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
            End If
            If parms.Item("Break2") = 1 Then
                rpt.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
            End If

            ' Set on the data object before ExecuteDataView so it applies to this query.
            d.CommandTimeOut = 600

            Try
                dv = d.ExecuteDataView(CommandType.Text, sQuery)

                ' Month numbers are rotated so the company's first fiscal month becomes 1; with
                ' FirstMonth 4, April (4) becomes 4-4+1 = 1 and March (3) becomes 3-4+13 = 12. The
                ' column only exists when WorkMonth is grouped, and FirstMonth defaults to 1,
                ' which leaves the numbers unchanged.
                Dim iFirstMonth As Integer = OverrideBlank(GetPreferenceRow(CompanyKey)("FirstMonth"), 1, "")
                If dv.Table.Columns("WorkMonthNumber") IsNot Nothing Then
                    For Each drv As System.Data.DataRowView In dv
                        Dim dr As System.Data.DataRow = drv.Row
                        If dr("WorkMonthNumber") >= iFirstMonth Then
                            dr("WorkMonthNumber") = dr("WorkMonthNumber") - iFirstMonth + 1
                        Else
                            dr("WorkMonthNumber") = dr("WorkMonthNumber") - iFirstMonth + 13
                        End If
                    Next
                    ' Re-sorting by sGroupBy2 applies the rotated month order; it is also needed
                    ' for the extended and comparative queries, which order by sGroupBy in SQL.
                    dv.Sort = sGroupBy2
                End If
            Catch ex As Exception
                appendError("Error running the following SQL - " & sQuery & "; Error Message: " & ex.Message, "row", "", "")
                Return response
            End Try

            If d.Populated() Then
                ' Scheduled runs (calendarReportKey above 0) over 5000 rows add an error instead
                ' of binding data, which also prevents runReport below.
                If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
                    appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
                Else
                    'pass the report object the Datasource

                    rpt.notToWrap = bNoLimit
                    ' Conditions gathered by every addCondition call above are handed to the
                    ' report along with the data view.
                    rpt.conditions = conditions
                    rpt.DataSource = dv

                    ' Cost and rate visibility is set only on the regular layout, from the
                    ' adminviewcostrate right.
                    If sReportType = "regular" Then
                        If userSession.Right("adminviewcostrate") Then
                            rpt.bViewCostsAndRates = True
                        Else
                            rpt.bViewCostsAndRates = False
                        End If
                    End If

                End If

            Else
                'we found no records, display an appropriate message
                appendError("No Data Found", "row", "", "")
            End If

            ' runReport is reached only when no error was appended anywhere above, including "No
            ' Data Found" and the row limit.
            If errorsExist = False Then
                runReport()
            End If

            ' Only this path records the end time; every early return skips it.
            setEndTime()

            Return response

        End Function

        ''' <summary>
        ''' Builds a three-period query: each UNION ALL branch selects the same grouping columns,
        ''' fills its own period's measure columns and puts zeros in the other periods' columns, and
        ''' the outer query sums them per group into one row. A group with 5 hours in period 1 and 3
        ''' in period 2 yields branch rows (5,0,0) and (0,3,0), summed to ActualHours 5,
        ''' ActualHours2 3, ActualHours3 0.
        ''' </summary>
        Function buildExtended(ByVal sGroupBy As String, ByVal sCriteria As String, ByVal sWhere As String, ByVal sStdRptDates As String, ByVal parms As ASObject) As String

            Dim sSQLSELECT As String = ""
            Dim sSQLGROUPBY As String = ""
            Dim SQLSelectCols As String = "Select "
            Dim SQLSelect2 As String = "Select "
            Dim SQLSelect3 As String = "Select "

            Dim sSumCols As String
            Dim sSumCols2 As String
            Dim sSumCols3 As String

            Dim sWhere2 As String
            Dim sWhere3 As String

            ' Zero-column lists must keep the same order as the matching real-value lists, because
            ' UNION ALL matches columns by position, not by alias; only period 1 carries
            ' TotalCost.
            sSumCols = ", 0 as ActualHours, 0 as TotalCost, 0 as BillableAmount, 0 as BillableHours, 0 as NonBillableHours"
            sSumCols2 = ", 0 as ActualHours2, 0 as BillableAmount2, 0 as BillableHours2, 0 as NonBillableHours2"
            sSumCols3 = ", 0 as ActualHours3, 0 as BillableAmount3, 0 as BillableHours3, 0 as NonBillableHours3"

            Dim sSelSum As String = ", ActualHours, ActualTotalCost as TotalCost, ActualBillableAmount as BillableAmount, ActualBillableHours as BillableHours, ActualNonBillableHours as NonBillableHours"
            Dim sSelSum2 As String = ", ActualHours as ActualHours2, ActualBillableAmount as BillableAmount2, ActualBillableHours as BillableHours2, ActualNonBillableHours as NonBillableHours2"
            Dim sSelSum3 As String = ", ActualHours as ActualHours3, ActualBillableAmount as BillableAmount3, ActualBillableHours as BillableHours3, ActualNonBillableHours as NonBillableHours3"

            ' The second and third period filters are derived from the shared filters before
            ' sWhere gets the first-period dates, so the first range does not leak into the other
            ' branches.
            sWhere2 = sWhere & " AND WorkDate >= '" & SQLEscape(parms("StartDate2")) & "' AND WorkDate <='" & SQLEscape(parms("EndDate2")) & "'"
            sWhere3 = sWhere & " AND WorkDate >= '" & SQLEscape(parms("StartDate3")) & "' AND WorkDate <='" & SQLEscape(parms("EndDate3")) & "'"
            sWhere = sWhere & sStdRptDates

            ' The outer select sums every aliased measure from the derived table so each group
            ' collapses to one row.
            sSQLSELECT = " select " & sGroupBy
            '-----build sums---------------
            sSQLSELECT = sSQLSELECT & ", SUM(ActualHours) AS ActualHours "
            sSQLSELECT = sSQLSELECT & ", SUM(ActualHours2) AS ActualHours2 "
            sSQLSELECT = sSQLSELECT & ", SUM(ActualHours3) AS ActualHours3 "
            sSQLSELECT = sSQLSELECT & ", SUM(TotalCost) AS TotalCost "
            sSQLSELECT = sSQLSELECT & ", SUM(BillableAmount) AS BillableAmount "
            sSQLSELECT = sSQLSELECT & ", SUM(BillableHours) AS BillableHours "
            sSQLSELECT = sSQLSELECT & ", SUM(NonBillableHours) AS NonBillableHours "
            sSQLSELECT = sSQLSELECT & ", SUM(BillableAmount2) AS BillableAmount2 "
            sSQLSELECT = sSQLSELECT & ", SUM(BillableHours2) AS BillableHours2 "
            sSQLSELECT = sSQLSELECT & ", SUM(NonBillableHours2) AS NonBillableHours2 "
            sSQLSELECT = sSQLSELECT & ", SUM(BillableAmount3) AS BillableAmount3 "
            sSQLSELECT = sSQLSELECT & ", SUM(BillableHours3) AS BillableHours3 "
            sSQLSELECT = sSQLSELECT & ", SUM(NonBillableHours3) AS NonBillableHours3 " & vbCrLf
            '-----build sums -- end

            sSQLSELECT = sSQLSELECT & "from ( " & vbCrLf

            ' Only the last branch lacks a trailing UNION ALL, so the three strings must be joined
            ' in this order.
            SQLSelectCols = SQLSelectCols & sGroupBy & sSelSum & sSumCols2 & sSumCols3 & sCriteria & sWhere & vbCrLf & " UNION ALL " & vbCrLf
            SQLSelect2 = SQLSelect2 & sGroupBy & sSumCols & sSelSum2 & sSumCols3 & sCriteria & sWhere2 & vbCrLf & " UNION ALL " & vbCrLf
            SQLSelect3 = SQLSelect3 & sGroupBy & sSumCols & sSumCols2 & sSelSum3 & sCriteria & sWhere3 & vbCrLf

            ' The derived table needs an alias; the outer query groups and orders by the same
            ' grouping list as the branches.
            sSQLGROUPBY = " ) as rslt " & vbCrLf
            sSQLGROUPBY = sSQLGROUPBY & "Group By " & sGroupBy & vbCrLf
            sSQLGROUPBY = sSQLGROUPBY & " Order By " & sGroupBy & vbCrLf

            ' The result is assigned to the function name and then returned, so both forms yield
            ' the same string.
            buildExtended = sSQLSELECT & SQLSelectCols & SQLSelect2 & SQLSelect3 & sSQLGROUPBY
            Return buildExtended

        End Function


        ''' <summary>
        ''' Same union-and-sum approach as buildExtended, but with two periods and hours measures
        ''' only; no cost or amount columns are produced.
        ''' </summary>
        Function buildComparative(ByVal sGroupBy As String, ByVal sCriteria As String, ByVal sWhere As String, ByVal sStdRptDates As String, ByVal parms As ASObject) As String

            Dim sSQLSELECT As String = ""
            Dim sSQLGROUPBY As String = ""
            Dim SQLSelectCols As String = "Select "
            Dim SQLSelect2 As String = "Select "

            Dim sSumCols As String
            Dim sSumCols2 As String

            Dim sWhere2 As String

            sSumCols = ", 0 as ActualHours, 0 as BillableHours, 0 as NonBillableHours"
            sSumCols2 = ", 0 as ActualHours2, 0 as BillableHours2, 0 as NonBillableHours2"

            Dim sSelSum As String = ", ActualHours, ActualBillableHours as BillableHours, ActualNonBillableHours as NonBillableHours"
            Dim sSelSum2 As String = ", ActualHours as ActualHours2, ActualBillableHours as BillableHours2, ActualNonBillableHours as NonBillableHours2"

            ' As in buildExtended, the second-period filter is built before the first-period date
            ' clause is appended to sWhere.
            sWhere2 = sWhere & " AND WorkDate >= '" & SQLEscape(parms("StartDate2")) & "' AND WorkDate <= '" & SQLEscape(parms("EndDate2")) & "'"
            sWhere = sWhere & sStdRptDates

            sSQLSELECT = "select " & sGroupBy
            '-----build sums---------------
            sSQLSELECT = sSQLSELECT & ", SUM(ActualHours) AS ActualHours "
            sSQLSELECT = sSQLSELECT & ", SUM(ActualHours2) AS ActualHours2 "
            sSQLSELECT = sSQLSELECT & ", SUM(BillableHours) AS BillableHours "
            sSQLSELECT = sSQLSELECT & ", SUM(NonBillableHours) AS NonBillableHours "
            sSQLSELECT = sSQLSELECT & ", SUM(BillableHours2) AS BillableHours2 "
            sSQLSELECT = sSQLSELECT & ", SUM(NonBillableHours2) AS NonBillableHours2 "
            '-----build sums -- end
            sSQLSELECT = sSQLSELECT & "from ( " & vbCrLf

            ' The first branch carries real first-period values and zeros for the second period;
            ' the second branch does the reverse.
            SQLSelectCols = SQLSelectCols & sGroupBy & sSelSum & sSumCols2 & sCriteria & sWhere & vbCrLf & " UNION ALL " & vbCrLf
            SQLSelect2 = SQLSelect2 & sGroupBy & sSumCols & sSelSum2 & sCriteria & sWhere2 & vbCrLf

            sSQLGROUPBY = " ) as rslt " & vbCrLf
            sSQLGROUPBY = sSQLGROUPBY & "Group By " & sGroupBy & vbCrLf
            sSQLGROUPBY = sSQLGROUPBY & " Order By " & sGroupBy & vbCrLf

            buildComparative = sSQLSELECT & SQLSelectCols & SQLSelect2 & sSQLGROUPBY
            Return buildComparative

        End Function

#End Region

#Region " Private Functions "

        ''' <summary>
        ''' Splits on commas, trims each piece and keeps only those that parse as a Long with
        ''' invariant culture, so " 12, x,,7" becomes "12,7". Signs are accepted, duplicates are
        ''' kept, and pieces that are empty, non-numeric or out of Long range are dropped, so an
        ''' input with no valid piece returns an empty string.
        ''' </summary>
        Private Function SafeKeyList(ByVal sKeys As String) As String
            Dim keyList As New List(Of String)
            For Each sKey As String In sKeys.Split(","c)
                Dim lKey As Long
                If Long.TryParse(sKey.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture, lKey) Then
                    keyList.Add(lKey.ToString(CultureInfo.InvariantCulture))
                End If
            Next
            Return String.Join(",", keyList)
        End Function

#End Region

    End Class
End Namespace
