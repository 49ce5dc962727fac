' Produces the general journal report. The request is checked by initReport, and its parms are
' bound as parameters to spRptGeneralJournal. When rows come back, a set of condition lines is
' built to describe the filters, and the data view is handed to rptGLGeneralJournal. Each
' condition string has the form "|key|text|value", and its key matches an entry in the language
' table loaded at the start of run. Rendering happens only when no error was appended along the
' way.
Imports GALTEVIO.Framework
Imports WJFramework
Imports GALTEVIO.Constants
Imports GALTEVIO.Classes
Imports GALTEVIO.Framework.Utilities
Imports GALTEVIO.Framework.Reports
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports

Namespace Reports.StandardReports
Public Class GLGeneralJournal
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private db As GALTEVIO.Framework.DAL = d


    Public Overrides Function run(request As ASObject) As ASObject
        ' The numeric keys in this table, 35183 to 35191, are the same keys embedded in the
        ' addCondition strings below.
        loadLanguage("{'S_35187':{'text':'No Company Specified','DE':'Kein Unternehmen angegeben','stringKey':35187,'ES':'Ninguna empresa especificada','FR':'Aucune société spécifiée'},'S_35186':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':35186,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_35185':{'text':'Transaction Type: ','DE':'Transaktionstyp: ','stringKey':35185,'ES':'Tipo de transacción: ','FR':'Type de transaction: '},'S_35184':{'text':'Account: ','DE':'Konto: ','stringKey':35184,'ES':'Cuenta: ','FR':'Compte: '},'S_35189':{'text':'Cash Basis Mode','DE':'Cash-Basis-Modus','stringKey':35189,'ES':'Modo de base en efectivo','FR':'Mode de base de trésorerie'},'S_35188':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35188,'ES':'Empresa: ','FR':'Société: '},'S_35191':{'text':'Include Unposting History','DE':'Einschließen der Veröffentlichungshistorie','stringKey':35191,'ES':'Incluir historial de despostaje','FR':'Inclure l’historique de l’unposting'},'S_35190':{'text':'Accrual Basis Mode','DE':'Accrual Basis-Modus','stringKey':35190,'ES':'Modo Base de Acumulación','FR':'Mode de base d’accumulation'},'S_35183':{'text':'Date Range: ','DE':'Datumsbereich: ','stringKey':35183,'ES':'Intervalo de fechas: ','FR':'Plage de date: '}}")

        ' If initialization fails, the response is returned at once, before any query runs.
        If initReport(request, False, False) = False Then Return response
        reportName = "GLGeneralJournal"
        rpt = New rptGLGeneralJournal

        Dim dbGLCompany As DataRow
        Dim dbUser As New DBSession
        dbUser.Load("user", userKey, False)

        ' A blank company key becomes -1, which is reported as "All Companies". A key of 0 is
        ' reported as "No Company Specified".
        Dim GLCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), -1L, "")


        db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        db.AddParameter("@StartDate", SqlDbType.DateTime, DBValue(parms("StartDate")))
        db.AddParameter("@EndDate", SqlDbType.DateTime, DBValue(parms("EndDate")))
        db.AddParameter("@GLCompanyKey", SqlDbType.Int, GLCompanyKey)
        db.AddParameter("@Entity", DBValue(parms("Entity")), 0, 0)
        ' Blank flags default to 0. Later checks test for > 0, so any positive value turns the
        ' mode on.
        db.AddParameter("@CashBasisMode", SqlDbType.Int, OverrideBlank(parms("CashBasisMode"), 0L, ""))
        db.AddParameter("@IncludeUnposted", SqlDbType.Int, OverrideBlank(parms("IncludeUnposted"), 0L, ""))
        db.AddParameter("@UserKey", SqlDbType.Int, userKey)
        dv = db.ExecuteDataView("spRptGeneralJournal")
        If db.Populated Then
            addCondition("|35183|Date Range: |" & FormatDate(parms("StartDate"), culture, 0) & " to " & FormatDate(parms("EndDate"), culture, 0), 100)
            ' A blank account key becomes 0 and is skipped. Only a positive key adds the account
            ' name.
            If OverrideBlank(parms("GLAccountKey"), 0L, "") > 0 Then
                addCondition("|35184|Account: |" & GetAccountName(parms("GLAccountKey")), 100)
            End If
            If OverrideBlank(parms("Entity")).Length > 0 Then
                addCondition("|35185|Transaction Type: |" & parms("Entity"), 100)
            End If

            ' Company conditions appear only for users who have GL companies enabled. For example,
            ' -1 gives "All Companies" and 0 gives "No Company". Any other key loads the company
            ' row, which supplies both the name and the report logo; a null name or logo becomes
            ' an empty string.
            If dbUser.UseGLCompanies Then
                If GLCompanyKey = -1 Then
                    addCondition("|35186|All Companies|", 100)
                ElseIf GLCompanyKey = 0 Then
                    addCondition("|35187|No Company Specified|", 100)
                Else
                    dbGLCompany = GetGLCompanyRow(parms("GLCompanyKey"))
                    addCondition("|35188|Company: |" & OverrideNull(dbGLCompany("GLCompanyName"), ""), 100)
                    rpt.msGLCompanyLogo = OverrideNull(dbGLCompany("ReportLogo"), "")
                End If
            End If

            If OverrideBlank(parms("CashBasisMode"), 0L, "") > 0 Then
                addCondition("|35189|Cash Basis Mode|", 100)
            Else
                addCondition("|35190|Accrual Basis Mode|", 100)
            End If

            If OverrideBlank(parms("IncludeUnposted"), 0L, "") > 0 Then
                addCondition("|35191|Include Unposting History|", 100)
            End If

            ' This row limit applies only to scheduled runs, which have a calendarReportKey above
            ' 0. A scheduled run with 5001 rows appends an error and binds nothing, while one with
            ' 5000 rows proceeds. Interactive runs are never limited.
            If OverrideNull(calendarReportKey, 0L) > 0 And dv.Count > 5000 Then
                appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
            Else


                rpt.conditions = conditions
                rpt.DataSource = dv
            End If
        Else
            appendError("No Data Found", "row", "", "")
        End If

        ' An empty result or an over-limit scheduled run leaves an error, so rendering is skipped.
        ' The end time is still recorded either way.
        If errorsExist = False Then runReport()

        setEndTime()

        Return response
    End Function

End Class
End Namespace
