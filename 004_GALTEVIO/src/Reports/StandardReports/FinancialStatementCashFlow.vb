' Builds the cash flow statement report from request parameters. It works out which general-ledger
' companies are selected and what heading to show, then loads currency revaluation rates and the
' selected company keys into session temp tables before running two stored procedures on the same
' connection. The first procedure returns net income and beginning and ending cash as output
' parameters. The second returns adjustment rows, which are rolled up to parent accounts,
' filtered, sorted and bound to the report. Auto-close is turned off during this database work so
' the temp tables survive between calls.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class FinancialStatementCashFlow : Inherits StandardReportBase

    ''' <summary>
    ''' Every path returns the base response. Failures are recorded with appendError rather than
    ''' thrown, and the report renders only when no error was recorded.
    ''' </summary>
    Public Overrides Function run(ByVal request As ASObject) As ASObject
        loadLanguage("{'S_35161':{'text':'Show Subtotals at summary accounts','DE':'Zwischensummen bei Sammelkonten anzeigen','stringKey':35161,'ES':'Mostrar subtotales en cuentas de resumen','FR':'Afficher les sous-sols sur les comptes sommaires'},'S_35160':{'text':'Hide Zero Amounts','DE':'NullBeträge ausblenden','stringKey':35160,'ES':'Ocultar importes cero','FR':'Masquer zéro montant'},'S_35159':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35159,'ES':'Empresa: ','FR':'Société: '},'S_35158':{'text':'Date Range: ','DE':'Datumsbereich: ','stringKey':35158,'ES':'Intervalo de fechas: ','FR':'Plage de date: '},'S_35162':{'text':'Hide Subaccounts','DE':'Unterkonten ausblenden','stringKey':35162,'ES':'Ocultar subcuentas','FR':'Masquer les sous-comptes'}}")

        ' When initReport fails, the method stops here, before any report object is built or any
        ' database work is done.
        If initReport(request, False, False) = False Then Return response
        reportName = "FinancialStatementCashFlow"
        rpt = New rptGLStatementCashflow()

        Dim FilterString As String = ""

        Dim RevalueRates As Array = parms("RevalueRates")
        Dim GLCompanyKeysAry() As String = {}
        Dim GLCompanyName As String = u.OverrideBlank(parms("GLCompanyNames"))
        ' Multiple selected keys arrive pipe-separated. Turning the pipes into commas lets them be
        ' split into an array below, so "3|7" becomes "3,7".
        Dim GLCompanyKeys As String = u.OverrideBlank(parms("GLCompanyKeys")).Replace("|", ",")
        Dim GLCompanyNames As String = u.OverrideBlank(parms("GLCompanyNames")).Replace("|", ", ")

        Dim rateDate As Date
        rateDate = parms("StartDate")
        Dim rateDate2 As Date
        rateDate2 = parms("BalanceDate")

        ' A single GLCompanyKey parameter overrides the multi-select keys. A value of -1 keeps the
        ' heading taken from GLCompanyNames, 0 labels the company as blank, and any other key is
        ' looked up by name.
        If u.OverrideBlank(parms("GLCompanyKey")).Length > 0 Then
            GLCompanyKeys = u.OverrideBlank(parms("GLCompanyKey"), 0L, "")
            Select Case GLCompanyKeys
                Case -1 'All companies - ignore property

                Case 0
                    GLCompanyName = "Is Blank"
                Case Else
                    GLCompanyName = f.GetGLCompanyName(u.OverrideBlank(GLCompanyKeys))
            End Select
        End If
        If GLCompanyKeys.Length > 0 Then
            GLCompanyKeysAry = GLCompanyKeys.Split(",")
        End If

        If GLCompanyKeys.Length > 0 Then
            ' A logo is used only when exactly one positive key is selected. "5" gives upper bound
            ' 0 and key 5, so its logo is loaded; "3,7" has upper bound 1, so no logo is shown.
            If GLCompanyKeysAry.GetUpperBound(0) = 0 And CLng(GLCompanyKeysAry(0)) > 0 Then
                Dim GLCompanyRow As DataRow = f.GetGLCompanyRow(CLng(GLCompanyKeysAry(0)))
                rpt.msGLCompanyLogo = u.OverrideNull(GLCompanyRow("ReportLogo"), "")
            End If
        End If

        ' With no GL company names given, the heading falls back to the name of the main company.
        If GLCompanyNames.Length = 0 Then
            rpt.companyName = f.GetCompanyName(Me.companyKey)
        Else
            rpt.companyName = GLCompanyNames
        End If

        Try
            ' The # temp tables exist only while the connection stays open, so they must outlive
            ' each separate command below.
            d.AutoCloseConnection = False
            Dim sql As String = "create table #revaluerate (CurrencyID varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)

            ' Each rate row becomes one insert, and missing rates default to 1.0. Single quotes in
            ' the currency ID are doubled. Invariant culture keeps the decimal point a period, so
            ' the statement gets 1.25 and never 1,25.
            For Each rRates As Object In RevalueRates
                Dim PrevRate As Double = u.OverrideBlank(rRates("PreviousRate"), 1.0, "", DataType.Decimal)
                Dim CurrRate As Double = u.OverrideBlank(rRates("CurrentRate"), 1.0, "", DataType.Decimal)
                Dim CurrID As String = u.OverrideBlank(rRates("CurrencyID"), "")
                sql = "insert #revaluerate (CurrencyID , PreviousRate, CurrentRate) values ( "
                sql &= "'" & CurrID.Replace("'", "''") & "'"
                sql &= ", " & PrevRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sql &= ", " & CurrRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sql &= ")"
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sql, True)
            Next
            d.RemoveParameters(False)
            ' The table is created even when no keys are selected, so it always exists when the
            ' procedures run.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
            If GLCompanyKeysAry.Length > 0 Then
                For i As Integer = 0 To GLCompanyKeysAry.Length - 1
                    Dim SelectedGLCompanyKey As Long = u.OverrideBlank(GLCompanyKeysAry(i), 0L, "")
                    ' Negative keys such as -1 are skipped, while 0 is inserted.
                    If SelectedGLCompanyKey >= 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & SelectedGLCompanyKey.ToString & ")", True)
                    End If
                Next
            End If
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
            d.AddParameter("@BalanceDate", SqlDbType.DateTime, u.DBValue(parms("BalanceDate")))
            d.AddParameter("@oNetIncome", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@oBeginCash", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@oEndCash", SqlDbType.Money, ParameterDirection.Output)
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)

            ' The three output values are read immediately after this call.
            d.ExecNonQuery("spRptStatementOfCashFlowIncome")

            rpt.txtNetIncome.Value = d.GetParameterValue("@oNetIncome")
            rpt.txtCashBegin.Value = d.GetParameterValue("@oBeginCash")
            rpt.txtCashEnd.Value = d.GetParameterValue("@oEndCash")

            ' Parameters are cleared so the previous output parameters are not passed to the
            ' second procedure.
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
            d.AddParameter("@BalanceDate", SqlDbType.DateTime, u.DBValue(parms("BalanceDate")))
            d.AddParameter("@UserKey", SqlDbType.Int, userKey)
            dv = d.ExecuteDataView("spRptStatementOfCashFlowAdjustments")

            ' Each condition has the form "|stringKey|default text|value", and the key matches an
            ' entry in the language table loaded at the start of run.
            addCondition("|35158|Date Range: |" & u.FormatDate(parms("StartDate"), culture, 0) & " to " & u.FormatDate(parms("BalanceDate"), culture, 0), 100)

            If d.Populated Then
                ' Scheduled (calendar) runs are refused when there are more than 5000 rows;
                ' interactive runs have no such limit.
                If (u.OverrideNull(calendarReportKey, 0L) > 0L) And (dv.Count > 5000) Then
                    'Calendar report exceeded MaxRowCount to be saved as attachment
                    appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
                Else
                    ' The rollup fills PeriodAmountRollup by following ParentAccountKey links, and
                    ' it runs before any row filter is set on dv.
                    u.RollupValues(dv, "GLAccountKey", "ParentAccountKey", "PeriodAmount", "PeriodAmountRollup")
                    Dim AccountFilter() As String = {}
                    If GLCompanyName.Length > 0 Then
                        addCondition("|35159|Company: |" & GLCompanyName.Replace("|", ", "), 100)
                    End If

                    ' Hide zero keeps a row when either its own amount or its rolled-up amount is
                    ' nonzero.
                    If u.OverrideBlank(parms("HideZero"), 0L, "") = 1 Then
                        FilterString = "PeriodAmount <> 0 or PeriodAmountRollup <> 0"
                        addCondition("|35160|Hide Zero Amounts|", 100)
                    End If
                    If u.DBBool(parms("SummarySubtotal")) Then
                        addCondition("|35161|Show Subtotals at summary accounts|", 100)
                        rpt.SummarySubTotal = True
                    Else
                        rpt.SummarySubTotal = False
                    End If

                    ' Hiding subaccounts also forces subtotals on and keeps only top-level rows.
                    ' Combined with hide zero, the filter becomes "(PeriodAmount <> 0 or
                    ' PeriodAmountRollup <> 0) and ParentAccountKey = 0".
                    If u.DBBool(parms("HideSubaccounts")) Then
                        addCondition("|35162|Hide Subaccounts|", 100)
                        rpt.HideSubaccounts = True
                        rpt.SummarySubTotal = True
                        If FilterString.Length > 0 Then
                            FilterString = "(" & FilterString & ") and ParentAccountKey = 0"
                        Else
                            FilterString = "ParentAccountKey = 0"
                        End If
                    Else
                        rpt.HideSubaccounts = False
                    End If

                    ' The table's default view is used here to test whether any MajorGroup 1 row
                    ' passes the current filter.
                    Dim View2 As DataView = dv.Table.DefaultView
                    View2.RowFilter = IIf(FilterString.Length > 0, "(" & FilterString & ") and ", "") & "MajorGroup = 1"
                    ' When no MajorGroup 1 row remains, a zero-valued dummy row is added and the
                    ' filter is widened so that row still passes. An empty filter stays empty,
                    ' which already admits the dummy row. hasMajorGroup1 tells the report which
                    ' case occurred.
                    If View2.Count = 0 Then
                        Dim drAdd As DataRow = dv.Table.NewRow()
                        drAdd("GLAccountKey") = 0
                        drAdd("AccountNumber") = "dummy"
                        drAdd("AccountName") = "dummy"
                        drAdd("DisplayLevel") = 0
                        drAdd("MajorGroup") = 1
                        drAdd("Rollup") = 0
                        drAdd("PeriodAmount") = 0
                        drAdd("PeriodAmountRollup") = 0
                        dv.Table.Rows.Add(drAdd)
                        FilterString = IIf(FilterString.Length > 0, "(" & FilterString & ") or (GLAccountKey = 0 and AccountNumber = 'dummy')", "")
                        rpt.hasMajorGroup1 = False
                    Else
                        rpt.hasMajorGroup1 = True
                    End If
                    ' The final filter applies to dv, and rows are ordered by major group and then
                    ' by display order.
                    dv.RowFilter = FilterString
                    dv.Sort = "MajorGroup, DisplayOrder"

                    rpt.conditions.Text = conditions

                    rpt.DataSource = dv
                End If
            Else
                appendError("No Data Found", "row", "", "")
            End If
            ' Rendering is skipped whenever any earlier step, including the row limit or a no-data
            ' result, recorded an error.
            If Not errorsExist Then runReport()

        Catch ex As Exception
            ' Exceptions are recorded as row errors, so execution continues on to restore
            ' auto-close and set the end time.
            appendError(ex.Message, "row", "", "")
        End Try

        ' Auto-close is restored after the try block, so it is turned back on whether or not an
        ' exception occurred.
        d.AutoCloseConnection = True
        setEndTime()

        Return response
    End Function

End Class
End Namespace
