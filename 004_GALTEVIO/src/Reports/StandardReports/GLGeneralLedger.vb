' Builds a general ledger report from request parameters, in either a detailed or a summary form.
' The public run method loads translated condition labels and initializes the report. It then
' either hands off to the summary builder or fills temporary tables of account types, offices and
' departments on the open connection before calling the detail stored procedure. Each builder sets
' procedure parameters and loads the result into the shared dv view. It then applies one row
' filter for accounts or zero rows and records readable conditions that are copied onto the report
' object. An appended error skips runReport, but setEndTime still runs and the response is still
' returned.
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.StandardReports
Namespace Reports.StandardReports
''' <summary>
''' Works through members it does not declare, such as parms, d, dv, rpt, conditions and response,
''' which the two builders share and overwrite in turn.
''' </summary>
Public Class GLGeneralLedger

    Inherits StandardReportBase

    ''' <summary>
    ''' Returns the response in every case: after a failed initialization, after routing to the
    ''' summary, or after running the detailed report.
    ''' </summary>
    Public Overrides Function run(ByVal request As ASObject) As ASObject

        ' The numeric keys in this label table match the first field of each addCondition string
        ' below, for example 35192 for the date range text.
        loadLanguage("{'S_35210':{'text':'Hide Details','DE':'Details ausblenden','stringKey':35210,'ES':'Ocultar detalles','FR':'Masquer les détails'},'S_35200':{'text':'Accrual Basis Mode','DE':'Accrual Basis-Modus','stringKey':35200,'ES':'Modo Base de Acumulación','FR':'Mode de base d’accumulation'},'S_35201':{'text':'Include Unposting History','DE':'Einschließen der Veröffentlichungshistorie','stringKey':35201,'ES':'Incluir historial de despostaje','FR':'Inclure l’historique de l’unposting'},'S_35202':{'text':'Account Types: ','DE':'Kontotypen: ','stringKey':35202,'ES':'Tipos de cuenta: ','FR':'Types de compte: '},'S_35203':{'text':'Account Types: All','DE':'Kontotypen: Alle','stringKey':35203,'ES':'Tipos de cuenta: Todos','FR':'Types de compte: Tous les'},'S_35204':{'text':'Offices: ','DE':'Büros: ','stringKey':35204,'ES':'Oficinas: ','FR':'Bureaux: '},'S_35199':{'text':'Cash Basis Mode','DE':'Cash-Basis-Modus','stringKey':35199,'ES':'Modo de base en efectivo','FR':'Mode de base de trésorerie'},'S_35198':{'text':'Hide Zero Amounts','DE':'NullBeträge ausblenden','stringKey':35198,'ES':'Ocultar importes cero','FR':'Masquer zéro montant'},'S_35207':{'text':'Departments: All','DE':'Abteilungen: Alle','stringKey':35207,'ES':'Departamentos: Todos','FR':'Départements: Tous'},'S_35193':{'text':'Class: ','DE':'Klasse: ','stringKey':35193,'ES':'Clase: ','FR':'Classe: '},'S_35192':{'text':'Date Range: ','DE':'Datumsbereich: ','stringKey':35192,'ES':'Intervalo de fechas: ','FR':'Plage de date: '},'S_35197':{'text':'Account: ','DE':'Konto: ','stringKey':35197,'ES':'Cuenta: ','FR':'Compte: '},'S_35196':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35196,'ES':'Empresa: ','FR':'Société: '},'S_35195':{'text':'No Company Specified','DE':'Kein Unternehmen angegeben','stringKey':35195,'ES':'Ninguna empresa especificada','FR':'Aucune société spécifiée'},'S_35194':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':35194,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_35206':{'text':'Departments: ','DE':'Abteilungen: ','stringKey':35206,'ES':'Departamentos: ','FR':'Ministères: '},'S_35205':{'text':'Offices: All','DE':'Büros: Alle','stringKey':35205,'ES':'Oficinas: Todas','FR':'Bureaux: Tous'},'S_35208':{'text':'Department: ','DE':'Abteilung: ','stringKey':35208,'ES':'Departamento: ','FR':'Département: '},'S_35209':{'text':'Office: ','DE':'Büro: ','stringKey':35209,'ES':'Oficina: ','FR':'Bureau: '}}")
        ' When initialization fails, nothing else runs and the response goes back as initReport
        ' left it.
        If Not (initReport(request)) Then Return response

        ' A missing or blank HideDetails becomes 0, so only an explicit 1 selects the summary
        ' builder, which then sets its own reportName and rpt.
        Dim iHideDetails As Long = u.OverrideBlank(parms("HideDetails"), 0, "")
        If iHideDetails = 1 Then
            Return rptGeneralLedgerSummary(request)
        End If

        reportName = "GLGeneralLedger"
        rpt = New rptGLGeneralLedger

        Dim sSQLFilter As String = ""
        Dim icompany As New DBSession
        ' The user's session settings decide below whether GL company keys are sent to the
        ' procedure and shown as conditions.
        icompany.Load("user", userKey)
        Dim sSql As String
        Dim iAcctTypeKeys As String = u.OverrideBlank(parms("AccountTypeKeys"), "") 'V8-25420
        Dim iAcctTypekArray As Array
        Dim sAcctTypeNames As String = u.OverrideBlank(parms("AccountTypeNames"), "") 'V8-25420
        Dim iGLAccountKeys As String = u.OverrideBlank(parms("GLAccountKeys"), "")
        Dim iGLAcctNames As String = u.OverrideBlank(parms("AccountNames"), "")
        Dim iofficeKeyIn As String = u.OverrideBlank(parms("OfficeKey"), "")
        Dim iofficeKeyArray As Array
        Dim iofficeNames As String = u.OverrideBlank(parms("OfficeNames"), "")
        ' AnyOfOffice and AnyOfDept choose how OfficeKey and DepartmentKey are read: as a
        ' separated list when 1, otherwise as one numeric key.
        Dim iAnyOfOffice As Long = u.OverrideBlank(parms("AnyOfOffice"), 0, "")
        Dim idepartmentKeyIn As String = u.OverrideBlank(parms("DepartmentKey"), "")
        Dim idepartmentKeyArray As Array
        Dim idepartmentName As String = u.OverrideBlank(parms("DepartmentNames"), "")
        Dim iAnyOfDept As Long = u.OverrideBlank(parms("AnyOfDept"), 0, "")
        Dim bEnableWorkbookWrapText As Boolean = False
        Dim hasQACCustomization As Boolean = u.OverrideBlank(parms("HasQACCustomization"), False, "")

        ' The export type defaults to 2 when absent, and only type 4 sets the flag later copied to
        ' rpt.notToWrap.
        If u.OverrideBlank(parms("exportType"), 2, "") = 4 Then
            bEnableWorkbookWrapText = True
        End If

        'Account
        d.AutoCloseConnection = False
        ' The connection is kept open across the following statements because a #temp table lasts
        ' only for the session that created it, and the procedure call further down needs all
        ' three tables still present.
        d.RemoveParameters(False)
        ' The table is created even when no account types are given, so it then exists but stays
        ' empty.
        sSql = "create table #account_types (AccountType int null)"
        d.ExecNonQuery(CommandType.Text, sSql, True)
        Dim dr As DataRow
        If Len(iAcctTypeKeys) > 0 Then
            ' Pipes become commas, so "3|5,7" splits into 3, 5 and 7. CLng throws on any piece
            ' that is not a number, including an empty piece left by a trailing separator.
            iAcctTypeKeys = iAcctTypeKeys.Replace("|", ",")
            iAcctTypekArray = iAcctTypeKeys.Split(",")
            For i = 0 To iAcctTypekArray.Length - 1
                sSql = "insert #account_types (AccountType) "
                sSql &= " values (" & CStr(CLng(iAcctTypekArray(i))) & ") "
                d.ExecNonQuery(CommandType.Text, sSql, True)
            Next
        End If

        'office
        sSql = "create table #offices (OfficeKey int null)"
        ' As with account types, #offices always exists but may hold no rows.
        d.ExecNonQuery(CommandType.Text, sSql, True)
        ' With AnyOfOffice = 1 every listed key is inserted. Otherwise only a single numeric key
        ' above zero is inserted, so a blank or 0 leaves the table empty.
        If iAnyOfOffice = 1 Then
            If Len(iofficeKeyIn) > 0 Then
                iofficeKeyIn = iofficeKeyIn.Replace("|", ",")
                iofficeKeyArray = iofficeKeyIn.Split(",")
                For i = 0 To iofficeKeyArray.Length - 1
                    sSql = "insert #offices (OfficeKey) "
                    sSql &= " values (" & CStr(CLng(iofficeKeyArray(i))) & ") "
                    d.ExecNonQuery(CommandType.Text, sSql, True)
                Next
            End If
        Else
            ' IsNumeric screens out blank or list-shaped input before CLng, so "4|9" is ignored
            ' here instead of raising an error.
            If IsNumeric(iofficeKeyIn) Then
                Dim iOK As Long = CLng(iofficeKeyIn)
                If iOK > 0 Then
                    sSql = "insert #offices (OfficeKey) "
                    sSql &= " values (" & CStr(iOK) & ") "
                    d.ExecNonQuery(CommandType.Text, sSql, True)
                End If
            End If
        End If

        'department
        sSql = "create table #depts (DepartmentKey int null)"
        d.ExecNonQuery(CommandType.Text, sSql, True)
        ' Departments follow the same two modes as offices, with AnyOfDept choosing between a list
        ' and a single positive key.
        If iAnyOfDept = 1 Then
            If Len(idepartmentKeyIn) > 0 Then
                idepartmentKeyIn = idepartmentKeyIn.Replace("|", ",")
                idepartmentKeyArray = idepartmentKeyIn.Split(",")
                For i = 0 To idepartmentKeyArray.Length - 1
                    sSql = "insert #depts (DepartmentKey) "
                    sSql &= " values (" & CStr(CLng(idepartmentKeyArray(i))) & ") "
                    d.ExecNonQuery(CommandType.Text, sSql, True)
                Next
            End If
        Else
            If IsNumeric(idepartmentKeyIn) Then
                Dim iB As Long = CLng(idepartmentKeyIn)
                If iB > 0 Then
                    sSql = "insert #depts (DepartmentKey) "
                    sSql &= " values (" & iB.ToString & ") "
                    d.ExecNonQuery(CommandType.Text, sSql, True)
                End If
            End If
        End If

        ' Parameters are added after RemoveParameters, so only this set reaches the procedure. The
        ' temporary tables are not parameters, so they must already exist on this connection.
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
        d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
        d.AddParameter("@ClassKey", SqlDbType.Int, u.DBValue(parms("ClassKey"), 0))
        If icompany.UseGLCompanies Then
            ' A blank GLCompanyKey becomes 0 before DBValue is applied. Without GL companies, NULL
            ' is sent instead.
            d.AddParameter("@GLCompanyKey", u.DBValue(u.OverrideBlank(parms("GLCompanyKey"), 0, ""), -1))
        Else
            d.AddParameter("@GLCompanyKey", DBNull.Value)
        End If
        d.AddParameter("@CashBasisMode", SqlDbType.Int, u.OverrideBlank(parms("CashBasisMode"), 0, ""))
        d.AddParameter("@IncludeUnposted", SqlDbType.Int, u.OverrideBlank(parms("IncludeUnposted"), 0, ""))
        d.AddParameter("@ShowInGLCCurrency", SqlDbType.Int, u.OverrideBlank(parms("ShowInGLCCurrency"), 0, ""))
        d.AddParameter("@UserKey", SqlDbType.Int, userKey)
        ' The result becomes the shared dv view that is filtered below and later bound as the
        ' report's data source.
        dv = d.ExecuteDataView("spRptGeneralLedger")
        'AR2-616 Pass Date format
        addCondition("|35192|Date Range: |" & u.FormatDate(parms("StartDate"), culture) & " to " & u.FormatDate(parms("EndDate"), culture))

        ' When the procedure returns nothing, only the date range condition is recorded and the
        ' error stops runReport.
        If d.Populated Then
            ' Account filtering has a fixed priority: a single GLAccountKey wins over a key list,
            ' and a list wins over HideZero, so Hide Zero Amounts is ignored whenever accounts are
            ' chosen. For example, GLAccountKeys "10,12" gives the filter "GLAccountKey In
            ' (10,12)".
            If u.OverrideBlank(parms("GLAccountKey"), 0, "") > 0 Then
                sSQLFilter = "GLAccountKey = " & parms("GLAccountKey")
                addCondition("|35197|Account: |" & f.GetAccountName(parms("GLAccountKey")))
            Else
                If iGLAccountKeys.Length > 0 Then
                    sSQLFilter = "GLAccountKey In (" & iGLAccountKeys & ")"
                    addCondition("|35197|Account: |" & iGLAcctNames)
                ElseIf u.OverrideBlank(parms("HideZero"), 0, "") = 1 Then
                    sSQLFilter = "StartingBal <> 0 or Amount <> 0 or Debit <> 0 or Credit <> 0"
                    addCondition("|35198|Hide Zero Amounts|")
                End If
            End If
            ' An empty filter string shows all rows, and dv.Count below then counts only the rows
            ' that pass the filter.
            dv.RowFilter = sSQLFilter
            ' A scheduled run, one with calendarReportKey above zero, is refused when more than
            ' 5000 filtered rows remain. The appended error then skips runReport.
            If u.OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
                appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
            Else
                If u.OverrideBlank(parms("ClassKey"), 0, "") > 0 Then
                    addCondition("|35193|Class: |" & f.GetClassName(parms("ClassKey")))
                End If
                If icompany.UseGLCompanies = True Then
                    ' -1 shows all companies and 0 shows no company. Any other key looks up the
                    ' company row, which also supplies the report logo.
                    Select Case u.OverrideBlank(parms("GLCompanyKey"), 0, "")
                        Case -1
                            addCondition("|35194|All Companies|")
                        Case 0
                            addCondition("|35195|No Company Specified|")
                        Case Else
                            dr = f.GetGLCompanyRow(parms("GLCompanyKey"))
                            addCondition("|35196|Company: |" & u.OverrideNull(dr("GLCompanyName"), ""))
                            rpt.msGLCompanyLogo = u.OverrideNull(dr("ReportLogo"), "")
                    End Select
                End If
                ' Exactly one basis condition is always added, cash when the flag is above zero
                ' and accrual otherwise.
                If u.OverrideBlank(parms("CashBasisMode"), 0, "") > 0 Then
                    addCondition("|35199|Cash Basis Mode|")
                Else
                    '9396-Cannot omit 0 or blank, cause last added condition will persist when report runs.
                    addCondition("|35200|Accrual Basis Mode|")
                End If
                If u.OverrideBlank(parms("IncludeUnposted"), 0, "") > 0 Then
                    addCondition("|35201|Include Unposting History|")
                End If

                'V8-24333
                If Len(iAcctTypeKeys) > 0 Then
                    addCondition("|35202|Account Types: |" & sAcctTypeNames)
                Else
                    addCondition("|35203|Account Types: All|")
                End If

                ' These conditions test only whether keys were supplied, not the AnyOf flags, and
                ' display the names sent by the caller instead of looking them up.
                If Len(iofficeKeyIn) > 0 Then
                    addCondition("|35204|Offices: |" & iofficeNames)
                Else
                    addCondition("|35205|Offices: All|")
                End If

                If Len(idepartmentKeyIn) > 0 Then
                    addCondition("|35206|Departments: |" & idepartmentName)
                Else
                    addCondition("|35207|Departments: All|")
                End If

                If u.OverrideBlank(parms("ShowInGLCCurrency"), 0, "") > 0 Then
                    addCondition("|0|Show in GL Co Currency|")
                End If
                ' Report settings are copied only on this branch, so an over-limit scheduled run
                ' leaves them unset. runReport is skipped there anyway because an error exists.
                rpt.hasQACCustomization() = hasQACCustomization
                rpt.AutoNbrVisible = icompany.HasCustomization("selnorex")
                rpt.conditions = conditions
                rpt.notToWrap() = bEnableWorkbookWrapText
                rpt.DataSource = dv
            End If
        Else
            appendError("No Data Found", "row")
        End If
        ' Any error appended above, such as no data or over the row limit, prevents the report
        ' from being rendered.
        If Not errorsExist Then runReport()
        setEndTime()
        Return response
    End Function

    ''' <summary>
    ''' Summary form. It builds only #account_types and passes office and department as single key
    ''' parameters, so list selections made through AnyOfOffice or AnyOfDept are not read here.
    ''' </summary>
    Private Function rptGeneralLedgerSummary(ByVal request As ASObject) As ASObject

        reportName = "GLGeneralLedgerSummary"
        rpt = New rptGLGeneralLedgerSummary

        Dim sSQLFilter As String = ""
        Dim iCompany As New DBSession
        ' As in run, the user's session settings decide how GLCompanyKey is sent and displayed.
        iCompany.Load("user", userKey)
        Dim sSql As String
        Dim iAcctTypeKeys As String = u.OverrideBlank(parms("AccountTypeKeys"), "") 'V8-25420
        Dim iAcctTypekArray As Array
        Dim sAcctTypeNames As String = u.OverrideBlank(parms("AccountTypeNames"), "") 'V8-25420
        Dim iGLAccountKeys As String = u.OverrideBlank(parms("GLAccountKeys"), "")
        Dim iGLAcctNames As String = u.OverrideBlank(parms("AccountNames"), "")

        'Account
        d.AutoCloseConnection = False
        ' Parameters are cleared before the temp table statements so that the procedure receives
        ' only the set added below.
        d.RemoveParameters(False)
        sSql = "create table #account_types (AccountType int null)"
        d.ExecNonQuery(CommandType.Text, sSql, True)
        If Len(iAcctTypeKeys) > 0 Then
            ' Keys may be separated by pipes, commas or both, as in the detailed report.
            iAcctTypeKeys = iAcctTypeKeys.Replace("|", ",")
            iAcctTypekArray = iAcctTypeKeys.Split(",")
            For i = 0 To iAcctTypekArray.Length - 1
                sSql = "insert #account_types (AccountType) "
                sSql &= " values (" & CStr(CLng(iAcctTypekArray(i))) & ") "
                d.ExecNonQuery(CommandType.Text, sSql, True)
            Next
        End If

        ' Unlike the detail path, OfficeKey and DepartmentKey travel as procedure parameters
        ' alongside the date range and class.
        d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
        d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
        d.AddParameter("@ClassKey", SqlDbType.Int, u.DBValue(parms("ClassKey"), 0))
        d.AddParameter("@OfficeKey", SqlDbType.Int, u.DBValue(parms("OfficeKey"), 0))
        d.AddParameter("@DepartmentKey", SqlDbType.Int, u.DBValue(parms("DepartmentKey"), 0))
        If iCompany.UseGLCompanies Then
            d.AddParameter("@GLCompanyKey", u.DBValue(u.OverrideBlank(parms("GLCompanyKey"), 0, ""), -1))
        Else
            d.AddParameter("@GLCompanyKey", DBNull.Value)
        End If
        d.AddParameter("@CashBasisMode", SqlDbType.Int, u.OverrideBlank(parms("CashBasisMode"), 0, ""))
        d.AddParameter("@IncludeUnposted", SqlDbType.Int, u.OverrideBlank(parms("IncludeUnposted"), 0, ""))
        d.AddParameter("@UserKey", SqlDbType.Int, userKey)
        ' The summary procedure's columns differ from the detail ones, which is why the zero
        ' filter below names the total columns.
        dv = d.ExecuteDataView("spRptGeneralLedgerSummary")
        'AR2-616 Pass Date format
        addCondition("|35192|Date Range: |" & u.FormatDate(parms("StartDate"), culture) & " to " & u.FormatDate(parms("EndDate"), culture))

        ' Here the class, department and office conditions each look up a name only for a key
        ' above zero.
        If d.Populated Then
            If u.OverrideBlank(parms("ClassKey"), 0, "") > 0 Then
                addCondition("|35193|Class: |" & f.GetClassName(parms("ClassKey")))
            End If
            If u.OverrideBlank(parms("DepartmentKey"), 0, "") > 0 Then
                addCondition("|35208|Department: |" & f.GetDepartmentName(parms("DepartmentKey")))
            End If
            If u.OverrideBlank(parms("OfficeKey"), 0, "") > 0 Then
                addCondition("|35209|Office: |" & f.GetOfficeName(parms("OfficeKey")))
            End If
            If iCompany.UseGLCompanies = True Then
                ' Only keys above zero name a company. A key of -1 means all companies, and 0 is
                ' reported as "No Company Specified".
                If u.OverrideBlank(parms("GLCompanyKey"), 0, "") > 0 Then
                    addCondition("|35196|Company: |" & f.GetGLCompanyName(parms("GLCompanyKey")))
                ElseIf u.OverrideBlank(parms("GLCompanyKey"), 0, "") = -1 Then
                    addCondition("|35194|All Companies|")
                Else
                    addCondition("|35195|No Company Specified|")
                End If
            End If
            ' The same account priority applies as in the detailed report: a single key, then a
            ' key list, then HideZero.
            If u.OverrideBlank(parms("GLAccountKey"), 0, "") > 0 Then
                sSQLFilter = "GLAccountKey = " & parms("GLAccountKey")
                addCondition("|35197|Account: |" & f.GetAccountName(parms("GLAccountKey")))
            Else
                If iGLAccountKeys.Length > 0 Then
                    sSQLFilter = "GLAccountKey In (" & iGLAccountKeys & ")"
                    addCondition("|35197|Account: |" & iGLAcctNames)
                ElseIf u.OverrideBlank(parms("HideZero"), 0, "") = 1 Then
                    ' The zero test uses the summary totals, so a row stays when its starting
                    ' balance or any of its totals is nonzero.
                    sSQLFilter = "StartingBal <> 0 or TotalAmount <> 0 or TotalDebit <> 0 or TotalCredit <> 0"
                    addCondition("|35198|Hide Zero Amounts|")
                End If
            End If
            If u.OverrideBlank(parms("CashBasisMode"), 0, "") > 0 Then
                addCondition("|35199|Cash Basis Mode|")
            Else
                '9396-Cannot omit 0 or blank, cause last added condition will persist when report runs.
                addCondition("|35200|Accrual Basis Mode|")
            End If
            If u.OverrideBlank(parms("IncludeUnposted"), 0, "") > 0 Then
                addCondition("|35201|Include Unposting History|")
            End If
            ' When reached from run this is always true, because run routes here only when
            ' HideDetails is 1.
            If u.OverrideBlank(parms("HideDetails"), 0, "") > 0 Then
                addCondition("|35210|Hide Details|")
            End If

            If Len(iAcctTypeKeys) > 0 Then
                addCondition("|35202|Account Types: |" & sAcctTypeNames)
            Else
                addCondition("|35203|Account Types: All|")
            End If

            ' Conditions are copied after every addCondition above, so the report receives the
            ' complete set.
            rpt.conditions = conditions
            ' Unlike run, the filter is applied without a row count check, so scheduled summary
            ' runs have no 5000 line limit.
            dv.RowFilter = sSQLFilter

            rpt.DataSource = dv
        Else
            appendError("No Data Found", "row")
        End If

        ' As in run, the no-data error skips rendering, while the end time is still recorded and
        ' the response returned.
        If Not errorsExist Then runReport()
        setEndTime()

        Return response

    End Function

End Class
End Namespace
