' Builds a custom P&L layout from a saved column set and returns unrealized currency gains.
' getCustomLayoutData reads the column definitions, gives each one a date range, a list of budget
' months or a calculation, and collects the results into a temp table #Rpt. #Rpt has one money
' column per report column, and the data is returned as one table per column. calcBudgetMonths,
' getBudgetMonths and calcDatesFromOffset turn a base month plus offsets into fiscal months or
' calendar dates, using the shared firstFiscalMonth field. getCurrencyUnrealizedGains loads its
' filter keys and revaluation rates into temp tables before running a single stored procedure.
' Both report methods hold the connection open between statements, because the temp tables exist
' only on the connection that created them.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.GenericRemoteBase
Imports com.TheSilentGroup.Fluorine


Namespace Reports.StandardReports

    Partial Public Class FinancialCorporatePL
        Inherits GALTEVIO.Reports.Framework.StandardReportBase

        Public Function getCustomLayoutData(ByVal request As ASObject) As ASObject
            ' When initRequest fails, response is returned as it stands and no column or temp
            ' table work is done.
            If Not initRequest(request) Then Return response

            Dim session As DBSession = New DBSession()
            session.Load("user", userKey)
            Dim rro As RemoteObjectRequest = New RemoteObjectRequest(request)
            ' firstFiscalMonth is a field, and calcBudgetMonths and calcDatesFromOffset both read
            ' it, so it must be set before the first column loop calls them.
            firstFiscalMonth = u.OverrideBlank(f.GetPreference(companyKey, "FirstMonth"), 1)

            Dim columnSetKey As Long = u.OverrideBlank(parms("ColumnSetKey"), 0)
            Dim customMonth As Integer = u.OverrideBlank(parms("CustomMonth"), 1)
            Dim customYear As Integer = u.OverrideBlank(parms("CustomYear"), Today.Year)
            Dim customGLBudgetKey As Long = u.OverrideBlank(parms("CustomGLBudgetKey"), 0)
            ' The column set rows come from customColumns; when nothing converts to an array, the
            ' method skips straight to setResponse with no tables.
            Dim columns As Array = RemoteObjectRequest.getArrayFromDataTable(customColumns(columnSetKey))
            If Not columns Is Nothing Then
                Dim col As ASObject
                Dim columnName As String
                Dim source As CUSTOM_COLUMN_SOURCE
                Dim period As String
                Dim headerLabel As String
                Dim colHeaders As ArrayList = New ArrayList()
                ' The first pass only prepares each column: it names it and attaches either its
                ' date range or its budget months, so the second pass can fetch data without
                ' recomputing anything.
                For x As Integer = 0 To columns.Length - 1
                    col = CType(columns(x), ASObject)
                    If Not col Is Nothing Then
                        ' Names follow array position, so a null entry leaves a gap, e.g. Col1,
                        ' Col3. These names become the #Rpt column names and are what calculation
                        ' expressions refer to.
                        col("ColumnName") = "Col" & (x + 1).ToString
                        ' The Source value is cast straight to CUSTOM_COLUMN_SOURCE, with 1 given
                        ' as the fallback to OverrideBlank; a value matching none of the three
                        ' cases gets no header and no data.
                        source = CType(u.OverrideBlank(col("Source"), 1), CUSTOM_COLUMN_SOURCE)
                        period = u.OverrideBlank(col("Period"), PERIOD_MONTH).ToLower
                        Select Case source
                            Case CUSTOM_COLUMN_SOURCE.ACTUAL
                                Dim dateRange As CustomColumnDateRange
                                ' ACTUAL columns store a CustomColumnDateRange object on the
                                ' column, and the second pass reads it back as the
                                ' StartDate/EndDate sent to getData. The header label with its @
                                ' tokens is resolved at the same time.
                                dateRange = calcDatesFromOffset(customMonth, customYear, u.OverrideBlank(col("YearOffset"), 0), period, u.OverrideBlank(col("StartOffset"), 0), u.OverrideBlank(col("EndOffset"), 0), u.OverrideBlank(col("HeaderLabel")))
                                col("DateRange") = dateRange
                                'get column headers while we have a reference to the column (the source.ACTUAL column) and date range (CustomColumnDateRange)
                                colHeaders.Add(dateRange.headerLabel)
                            Case CUSTOM_COLUMN_SOURCE.BUDGET
                                ' BUDGET columns store an array of fiscal month numbers (1 to 12),
                                ' and the second pass calls getBudget once per entry.
                                col("BudgetMonths") = calcBudgetMonths(customMonth, u.OverrideBlank(col("YearOffset"), 0), period, u.OverrideBlank(col("StartOffset"), 0), u.OverrideBlank(col("EndOffset"), 0))
                                'get column headers while we have a reference to the column (the source.BUDGET column)
                                colHeaders.Add(u.OverrideBlank(col("HeaderLabel")))
                            Case CUSTOM_COLUMN_SOURCE.CALCULATION
                                'get column headers while we have a reference to the column
                                colHeaders.Add(u.OverrideBlank(col("HeaderLabel")))
                        End Select
                    End If
                Next

                ' Headers are added in column order, but only for the three recognised sources, so
                ' their positions follow that filtered list.
                response("columnHeaders") = colHeaders.ToArray

                response("columns") = columns

                'all custom columns go into a temp table giving the user the freedom 
                'to do everything from straight pulls from transactions, use data from GLBudgetItem, perform calculations etc.
                'the temp table layout is hard coded to match that used by the generic report template so that all the generic report template functionality can be used (sorting for example)

                Try
                    Dim sql As String
                    ' #Rpt has a fixed set of account hierarchy columns followed by one money
                    ' column per non-null report column. With three columns, the text ends in
                    ' ",Col1 money NULL ,Col2 money NULL ,Col3 money NULL)".
                    sql = "CREATE TABLE #Rpt (GLAccountKey int NULL ,ParentAccountKey int NULL ,DisplayOrder int NULL ,DisplayLevel int NULL ,Rollup tinyint NULL ,AccountType smallint NULL ,MinorGroup smallint NULL"
                    For x As Integer = 0 To columns.Length - 1
                        col = CType(columns(x), ASObject)
                        If Not col Is Nothing Then
                            sql = sql & " ," & u.OverrideBlank(col("ColumnName")) & " money NULL"
                        End If
                    Next
                    sql = sql & ")"
                    ' The connection must stay open from here on, or #Rpt would be dropped between
                    ' the CREATE, the per-row inserts and the final SELECTs.
                    d.AutoCloseConnection = False

                    d.RemoveParameters()
                    d.ExecNonQuery(CommandType.Text, sql)
                    ' A separate FinancialCorporatePL instance runs getData and getBudget with the
                    ' shared rro request, so those calls do not touch this instance's response.
                    Dim bs As New FinancialCorporatePL
                    Dim ds As ASObject
                    Dim ar As Array
                    Dim calculation As String = ""

                    ' Columns are filled strictly in array order, so when a calculation column
                    ' runs, only the earlier columns hold values. A later column referenced in an
                    ' expression is still NULL.
                    For x As Integer = 0 To columns.Length - 1
                        ds = Nothing
                        ar = Nothing
                        col = CType(columns(x), ASObject)
                        If Not col Is Nothing Then
                            columnName = u.OverrideBlank(col("ColumnName"))
                            source = CType(u.OverrideBlank(col("Source"), 1), CUSTOM_COLUMN_SOURCE)
                            If source <> CUSTOM_COLUMN_SOURCE.CALCULATION Then
                                Select Case source
                                    Case CUSTOM_COLUMN_SOURCE.ACTUAL
                                        Dim dateRange As CustomColumnDateRange
                                        ' This reads back the date range stored during the first
                                        ' pass; if it is missing, ds stays Nothing and the column
                                        ' gets no rows.
                                        dateRange = CType(col("DateRange"), CustomColumnDateRange)
                                        If Not dateRange Is Nothing Then
                                            rro.addParam("StartDate", dateRange.startDate)
                                            rro.addParam("EndDate", dateRange.endDate)
                                            ds = bs.getData(rro)
                                            If Not ds Is Nothing Then
                                                If Not RemoteObjectRequest.responseErrorsExist(ds) Then ar = RemoteObjectRequest.getArrayFromDataTable(ds, "Transactions")
                                            End If
                                        End If
                                    Case CUSTOM_COLUMN_SOURCE.BUDGET
                                        ' The budget key is the same for every BUDGET column; only
                                        ' the Month parameter changes from call to call.
                                        rro.addParam("GLBudgetKey", customGLBudgetKey)
                                        If Not col("BudgetMonths") Is Nothing Then
                                            Dim budgetMonths As Array = CType(col("BudgetMonths"), Array)
                                            Dim alReturned As ArrayList = New ArrayList()
                                            Dim month As Integer
                                            ' Each month adds its own rows, so one account can
                                            ' appear once per month in alReturned. The upsert
                                            ' below then adds these amounts together in the
                                            ' column.
                                            For i As Integer = 0 To budgetMonths.Length - 1
                                                month = u.OverrideBlank(budgetMonths(i), 0)
                                                rro.addParam("Month", month)
                                                ds = bs.getBudget(rro)
                                                If Not ds Is Nothing Then
                                                    If Not RemoteObjectRequest.responseErrorsExist(ds) Then alReturned.AddRange(RemoteObjectRequest.getArrayFromDataTable(ds, "Transactions"))
                                                End If
                                            Next
                                            ' After this loop, ds holds only the last month's
                                            ' result, and that result decides whether the check at
                                            ' the next step lets the rows through.
                                            ar = alReturned.ToArray()
                                        End If

                                End Select

                                ' Rows are merged only when the last fetch returned a result and a
                                ' row array was extracted, so a failed fetch leaves the column
                                ' NULL for every account.
                                If Not ds Is Nothing Then
                                    'get data from dataset and attach to the temp table 
                                    If Not ar Is Nothing Then
                                        Dim j As ASObject
                                        Dim accountKey As Long
                                        For j2 As Integer = 0 To ar.Length - 1
                                            j = CType(ar(j2), ASObject)
                                            If Not j Is Nothing Then
                                                accountKey = u.OverrideBlank(j("GLAccountKey"), 0)
                                                ' Each row is an upsert keyed on GLAccountKey. An
                                                ' account already in #Rpt, possibly added by an
                                                ' earlier column, gets its Amount added to this
                                                ' column, with ISNULL turning NULL into 0 first. A
                                                ' new account is inserted with its hierarchy fields.
                                                ' Example: budget months 1 to 3 with amounts 100,
                                                ' 120 and 90 for one account give 100 on insert,
                                                ' then 220, then 310.
                                                sql = _
                                                    "IF EXISTS (SELECT 1 FROM #Rpt WHERE GLAccountKey = " & accountKey & ") " & _
                                                    "   UPDATE #Rpt " & _
                                                    "   SET " & _
                                                    "   " & columnName & " = ISNULL(" & columnName & ", 0) + " & u.OverrideBlank(j("Amount"), 0.0) & _
                                                    "    WHERE  GLAccountKey = " & accountKey & " " & _
                                                    "ELSE " & _
                                                    "   INSERT #Rpt " & _
                                                    "       (GLAccountKey " & _
                                                    "       ,ParentAccountKey " & _
                                                    "       ,DisplayOrder " & _
                                                    "       ,DisplayLevel " & _
                                                    "       ,Rollup " & _
                                                    "       ,AccountType " & _
                                                    "       ,MinorGroup " & _
                                                    "       ," & columnName & ") " & _
                                                    "   VALUES( " & _
                                                    "       " & accountKey & " " & _
                                                    "       ," & u.OverrideBlank(j("ParentAccountKey"), 0) & " " & _
                                                    "       ," & u.OverrideBlank(j("DisplayOrder"), 0) & " " & _
                                                    "       ," & u.OverrideBlank(j("DisplayLevel"), 0) & " " & _
                                                    "       ," & u.OverrideBlank(j("Rollup"), 0) & " " & _
                                                    "       ," & u.OverrideBlank(j("AccountType"), 0) & " " & _
                                                    "       ," & u.OverrideBlank(j("MinorGroup"), 0) & " " & _
                                                    "       ," & u.OverrideBlank(j("Amount"), 0.0) & ")"

                                                ' Parameters are cleared before every statement so
                                                ' that nothing left over from earlier calls goes
                                                ' along with this text-only SQL.
                                                d.RemoveParameters()
                                                d.ExecNonQuery(CommandType.Text, sql)
                                            End If
                                        Next

                                    End If
                                End If
                            Else
                                Try
                                    'calc. columns end up in temp table as the "calculation" is changed from the source field name to 
                                    'the more unique source FYI field name in customLayoutCalcFieldList
                                    calculation = u.OverrideBlank(col("Calculation"))
                                    ' The stored Calculation text is used as the right-hand side
                                    ' of a SET, so it is evaluated per #Rpt row over the columns
                                    ' already filled. An expression such as "Col1 - Col2" fills
                                    ' Col3 for every account row.
                                    sql = "UPDATE #Rpt SET " & columnName & " = " & calculation
                                    d.ExecNonQuery(CommandType.Text, sql)
                                Catch ex As System.Exception
                                    ' A failing expression adds an error for this column only, and
                                    ' the loop goes on to the remaining columns.
                                    appendError("There was an error in the calculation for " & columnName & ". Calculation: " & calculation)
                                End Try
                                'when complete this whole calc column can be treated as if it came from the DB
                            End If
                        End If
                    Next

                    ' Each column becomes its own result table holding every #Rpt account row, so
                    ' accounts found only by other columns appear here with a NULL amount.
                    For x As Integer = 0 To columns.Length - 1
                        col = CType(columns(x), ASObject)
                        If Not col Is Nothing Then
                            sql = "SELECT " & _
                                "     GLAccountKey" & _
                                "     ,ParentAccountKey" & _
                                "     ,DisplayOrder" & _
                                "     ,DisplayLevel" & _
                                "     ,Rollup" & _
                                "     ,AccountType" & _
                                "     ,MinorGroup" & _
                                "     ," & u.OverrideBlank(col("ColumnName")) & _
                                " FROM #Rpt" & _
                                " ORDER BY MinorGroup, DisplayOrder"

                            ' Table names line up with the column names by array index: column
                            ' Col2 is returned as Transactions2.
                            addTable(d.ExecuteDataTable(CommandType.Text, sql), "Transactions" & (x + 1).ToString)
                        End If
                    Next
                    ' The connection's auto-close setting goes back to normal only after all the
                    ' reads from #Rpt are done.
                    d.AutoCloseConnection = True
                Catch ex As System.Exception
                    ' Any failure inside the block, including the CREATE TABLE, is reported as one
                    ' general report error, and setResponse still runs.
                    appendError("An error occurred running the report")
                End Try
            End If
            Return setResponse()
        End Function

        ''' <summary>
        ''' The rows of the column set come from sptColumnSetDetailGetList and are kept in the
        ''' shared dt field as well as being returned.
        ''' </summary>
        Private Function customColumns(ByVal columnSetKey As Long) As DataTable
            d.RemoveParameters()
            d.AddParameter("@ColumnSetKey", columnSetKey)
            dt = d.ExecuteDataTable("sptColumnSetDetailGetList")
            Return dt
        End Function
        ''' <summary>
        ''' The count comes from a fresh customColumns call, which also replaces dt.
        ''' </summary>
        Private Function columnCount(ByVal columnSetKey As Long) As Integer
            dt = customColumns(columnSetKey)
            Return dt.Rows.Count
        End Function

        ''' <summary>
        ''' Returns an array of month numbers from 1 - 12 for budgets
        ''' </summary>
        ''' <param name="baseMonth"></param>
        ''' <param name="yearOffset"></param>
        ''' <param name="period"></param>
        ''' <param name="startOffset"></param>
        ''' <param name="endOffset"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function calcBudgetMonths(ByVal baseMonth As Integer, ByVal yearOffset As Integer, ByVal period As String, ByVal startOffset As Integer, ByVal endOffset As Integer) As Array
            ' startMonth is a fiscal month index where 1 is firstFiscalMonth. Example: with
            ' firstFiscalMonth 4, calendar month 6 is fiscal month 3.
            Dim startMonth As Integer
            Select Case period
                ' PERIOD_MONTH turns the calendar base month into a fiscal index and then widens
                ' it by the offsets.
                Case PERIOD_MONTH
                    If baseMonth >= firstFiscalMonth Then
                        startMonth = baseMonth - firstFiscalMonth + 1
                    Else
                        ' This handles base months that come before the fiscal start, which fall
                        ' late in the fiscal year. Example: with firstFiscalMonth 4 and baseMonth
                        ' 2, (12 - 4) + 2 + 1 = 11.
                        startMonth = (12 - firstFiscalMonth) + baseMonth + 1
                    End If
                    ' Both ends are measured from the same fiscal index. Fiscal month 3 with
                    ' startOffset -2 and endOffset 0 gives months 1 to 3.
                    Return getBudgetMonths(startMonth + startOffset, startMonth + endOffset)
                Case PERIOD_YTD
                    Dim budgetYTDMonths As ArrayList = New ArrayList()
                    ' For YTD, only endOffset moves the end of the period; the start is always
                    ' fiscal month 1, and startOffset and yearOffset are not used.
                    baseMonth += endOffset
                    ' The base month is also the first fiscal month, so year to date is just
                    ' fiscal month 1.
                    If firstFiscalMonth = baseMonth Then
                        budgetYTDMonths.Add(1)
                    ElseIf firstFiscalMonth <= baseMonth Then
                        ' This steps calendar months from firstFiscalMonth up to the base month
                        ' and adds each one's fiscal index. Example: firstFiscalMonth 4 and
                        ' baseMonth 6 give [1, 2, 3].
                        Dim done As Boolean = False
                        startMonth = firstFiscalMonth
                        Do
                            budgetYTDMonths.Add(startMonth - firstFiscalMonth + 1)
                            startMonth = startMonth + 1
                            If startMonth > baseMonth Then
                                done = True
                            End If
                            ' The loop never passes calendar month 12. With firstFiscalMonth 4 and
                            ' a base moved to 14 by endOffset, the result stops at [1..9].
                            If startMonth > 12 Then
                                startMonth = 1
                                done = True
                            End If
                        Loop Until done
                    Else
                        startMonth = firstFiscalMonth
                        ' A base month before the fiscal start wraps into the next calendar year.
                        ' With firstFiscalMonth 4 and baseMonth 2 the upper bound is 13 - 4 + 2 =
                        ' 11, giving fiscal months 1 to 11.
                        For x As Integer = 1 To 13 - startMonth + baseMonth
                            budgetYTDMonths.Add(x)
                        Next
                    End If

                    Return budgetYTDMonths.ToArray
                Case Else
                    ' Any other period value is read as a month number, with 1 as the fallback,
                    ' and is used as the start index directly, without conversion.
                    startMonth = u.OverrideBlank(period, 1)
                    Return getBudgetMonths(startMonth + startOffset, startMonth + endOffset)
            End Select
        End Function

        ''' <summary>
        ''' This expands an inclusive start..end range into month numbers, folding one step past
        ''' either end of the year. Example: start -1 and end 1 give [11, 12, 1].
        ''' </summary>
        Private Function getBudgetMonths(ByVal startMonth As Integer, ByVal endMonth As Integer) As Array
            Dim budgetMonths As ArrayList = New ArrayList()
            ' When endMonth is before startMonth, totalMonths is zero or negative, the loop does
            ' not run, and an empty array is returned.
            Dim totalMonths As Integer = endMonth - startMonth + 1
            Dim curMonth As Integer = startMonth
            For y As Integer = 1 To totalMonths
                ' Values from -11 to 0 map to 1 to 12 of the previous year, and 13 to 24 map to 1
                ' to 12 of the next year.
                If curMonth <= 0 Then
                    budgetMonths.Add(12 + curMonth)
                ElseIf curMonth > 12 Then
                    budgetMonths.Add(curMonth - 12)
                Else
                    budgetMonths.Add(curMonth)
                End If
                curMonth = curMonth + 1
            Next
            Return budgetMonths.ToArray
        End Function

        ''' <summary>
        ''' The result is a calendar date range running from the first day of the start month to the
        ''' last day of the end month, plus a resolved header label. Month offsets go through
        ''' DateTime.AddMonths, so they can cross year boundaries.
        ''' </summary>
        Private Function calcDatesFromOffset(ByVal baseMonth As Integer, ByVal baseYear As Integer _
                                                            , ByVal yearOffset As Integer, ByVal period As String _
                                                            , ByVal startOffset As Integer, ByVal endOffset As Integer, ByVal headerLabel As String) As CustomColumnDateRange

            Dim columnMonth As Integer
            ' yearOffset moves the base year before any month math, e.g. -1 makes a prior-year
            ' comparison column.
            Dim columnYear As Integer = baseYear + yearOffset
            Dim dr As CustomColumnDateRange = New CustomColumnDateRange()
            Dim startDate As DateTime
            With dr
                Select Case period
                    Case PERIOD_MONTH
                        columnMonth = baseMonth
                    Case PERIOD_YTD
                        ' For YTD, the range runs from the most recent fiscal year start on or
                        ' before the base month through the end of the base month plus endOffset.
                        startDate = New DateTime(columnYear, baseMonth, 1)
                        Dim firstOfYear As DateTime = New DateTime(columnYear, firstFiscalMonth, 1)
                        ' When the fiscal start falls after the base month in the same calendar
                        ' year, the year began the previous calendar year. Example:
                        ' firstFiscalMonth 7 and base month 3 start the range on the first of July
                        ' of the prior year.
                        If firstOfYear > startDate Then
                            firstOfYear = firstOfYear.AddYears(-1)
                        End If
                        .startDate = firstOfYear
                        ' Adding one month and then taking away a day gives the last day of the
                        ' target month, so February and 30-day months come out right.
                        startDate = startDate.AddMonths(endOffset)
                        .endDate = startDate.AddMonths(1).AddDays(-1)
                        .setHeaderLabel(culture, headerLabel)
                        Return dr
                    Case Else
                        columnMonth = u.OverrideBlank(period, 1)
                End Select
                ' The start and end offsets are both applied to the first of the column month.
                ' Month 6 with startOffset -2 and endOffset 0 gives the first of April through the
                ' thirtieth of June.
                startDate = New DateTime(columnYear, columnMonth, 1)
                .startDate = startDate.AddMonths(startOffset)
                startDate = startDate.AddMonths(endOffset)
                ' The header label must be resolved after both dates are set, because its tokens
                ' are filled from them.
                .endDate = startDate.AddMonths(1).AddDays(-1)
                .setHeaderLabel(culture, headerLabel)
            End With
            Return dr
        End Function

        ''' <summary>
        ''' This holds one ACTUAL column's period. The first pass stores it on the column object,
        ''' and the second pass reads its dates back to request data.
        ''' </summary>
        Private Class CustomColumnDateRange
            Public startDate As DateTime
            Public endDate As DateTime
            Private _headerLabel As String = ""
            Private u As Utilities = New Utilities()

            Public ReadOnly Property headerLabel As String
                Get
                    Return _headerLabel
                End Get
            End Property

            ''' <summary>
            ''' The token replacements run only when the label contains "@". Each token name is
            ''' distinct from the others, so the order of replacement does not change the result.
            ''' </summary>
            Public Sub setHeaderLabel(ByVal culture As Integer, ByVal headerLabel As String)
                headerLabel = u.OverrideBlank(headerLabel)
                ' A label with no "@" is stored unchanged, after the call to OverrideBlank.
                If headerLabel.IndexOf("@") >= 0 Then
                    headerLabel = u.Replace(headerLabel, "@StartDate", u.FormatDate(startDate, culture))
                    headerLabel = u.Replace(headerLabel, "@EndDate", u.FormatDate(endDate, culture))
                    headerLabel = u.Replace(headerLabel, "@StartYear", startDate.Year)
                    headerLabel = u.Replace(headerLabel, "@EndYear", endDate.Year)
                    headerLabel = u.Replace(headerLabel, "@StartMonthName", MonthName(startDate.Month))
                    headerLabel = u.Replace(headerLabel, "@EndMonthName", MonthName(endDate.Month))
                End If
                _headerLabel = headerLabel
            End Sub
        End Class

        ''' <summary>
        ''' Unrealized currency gains are computed by the spRptCorpPLAccrualDDRevaluation procedure.
        ''' It is called after the filter keys and revaluation rates have been written to temp
        ''' tables on the same open connection.
        ''' </summary>
        Public Function getCurrencyUnrealizedGains(ByVal request As ASObject) As ASObject
            If Not initRequest(request) Then Return response

            'set variables
            Dim GLCompanyKeys As String = u.OverrideBlank(parms("GLCompanyKeys"), "")
            Dim officeKeys As String = u.OverrideBlank(parms("OfficeKeys"), "")
            Dim classKeys As String = u.OverrideBlank(parms("ClassKeys"), "")
            Dim departmentKeys As String = u.OverrideBlank(parms("DepartmentKeys"), "")
            Dim startDate As String = u.OverrideBlank(parms("StartDate"))
            Dim endDate As String = u.OverrideBlank(parms("EndDate"))
            Dim accrualBasis As Short = u.OverrideBlank(parms("AccrualBasis"), 1)
            ' OfficeKeys, ClassKeys and DepartmentKeys are read from the request and written to
            ' temp tables further down.
            Dim cashBasisLegacy As Short = u.OverrideBlank(parms("CashBasisLegacy"), 1) '0 or 1
            Dim revalueRates As Array = CType(parms("RevalueRates"), Array)

            Dim bankKey As Integer = u.OverrideBlank(parms("GLAccountKey"), 0) '-2 = nonbank, -1 all, GLAccountKey for bank
            Dim runMode As Integer = u.OverrideBlank(parms("RunMode"), 0)      '-1 = no revaluation, 0 = revaluation, 1 = revaluation with Previous/Current Rates
            Dim cashBasis As Integer = u.OverrideBlank(parms("CashBasis"), 0)  '0 = AccrualBasis, 1 = CashBasis, -1 = Legacy cash basis.  You can not combine cash with other - therefore it is a switch, not allowing you to run both
            Dim runInGLCHomeCurrency As Integer = u.OverrideBlank(parms("RunInGLCHomeCurrency"), 0)

            'create temporary tables and stored their respective value by key
            d.AutoCloseConnection = False
            d.RemoveParameters()
            ' The temp table is always created, even when there are no class keys, so it exists
            ' for the stored procedure call either way.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)")
            If classKeys <> "" Then
                'remove any pipes that were generated by ListBoxes populated by removeKeys()
                classKeys = classKeys.Replace("|", ",")
                ' Pipes become commas first, so mixed input splits the same way. "3|7,-1" becomes
                ' the keys 3, 7 and -1, and only 3 and 7 are inserted.
                Dim arKeys() As String = classKeys.Split(","c)
                Dim key As Long
                For x As Integer = 0 To arKeys.Length - 1
                    ' Each list entry is passed to OverrideBlank with 0 as the fallback; only
                    ' values that are not negative are inserted.
                    key = u.OverrideBlank(arKeys(x), 0)
                    'we use this concept intentionally to hide the report header.  It is then forced on by the report itself.
                    If Not key < 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & key.ToString & ")")
                    End If
                Next x
            End If

            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")
            If GLCompanyKeys <> "" Then
                'remove any pipes that were generated by ListBoxes populated by removeKeys()
                GLCompanyKeys = GLCompanyKeys.Replace("|", ",")
                Dim arKeys() As String = GLCompanyKeys.Split(","c)
                Dim key As Long
                For x As Integer = 0 To arKeys.Length - 1
                    key = u.OverrideBlank(arKeys(x), 0)
                    'we use this concept intentionally to hide the report header.  It is then forced on by the report itself.
                    If Not key < 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & key.ToString & ")")
                    End If
                Next x
            End If

            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)")
            If officeKeys <> "" Then
                'remove any pipes that were generated by ListBoxes populated by removeKeys()
                officeKeys = officeKeys.Replace("|", ",")
                Dim arKeys() As String = officeKeys.Split(","c)
                Dim key As Long
                For x As Integer = 0 To arKeys.Length - 1
                    key = u.OverrideBlank(arKeys(x), 0)
                    'we use this concept intentionally to hide the report header.  It is then forced on by the report itself.
                    If Not key < 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & key.ToString & ")")
                    End If
                Next x
            End If

            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #DepartmentKeys (DepartmentKey int NULL)")
            If departmentKeys <> "" Then
                'remove any pipes that were generated by ListBoxes populated by removeKeys()
                departmentKeys = departmentKeys.Replace("|", ",")
                Dim arKeys() As String = departmentKeys.Split(","c)
                Dim key As Long
                For x As Integer = 0 To arKeys.Length - 1
                    key = u.OverrideBlank(arKeys(x), 0)
                    'we use this concept intentionally to hide the report header.  It is then forced on by the report itself.
                    If Not key < 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #DepartmentKeys (DepartmentKey) VALUES (" & key.ToString & ")")
                    End If
                Next x
            End If

            Dim sql As String
            Dim CurrencyID As String
            Dim previousRate As Double
            Dim currentRate As Double
            Dim row As Object
            'add revaluerate info to temp table
            sql = "create table #revaluerate (CurrencyID varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "
            d.RemoveParameters()
            d.ExecNonQuery(CommandType.Text, sql)
            ' Rates are stored only in run mode 1; in other modes #revaluerate is created but
            ' stays empty.
            If (Not revalueRates Is Nothing) And (runMode = 1) Then
                For Each row In revalueRates
                    previousRate = u.OverrideBlank(row("PreviousRate"), 1.0, "", 7)
                    currentRate = u.OverrideBlank(row("CurrentRate"), 1.0, "", 7)
                    CurrencyID = u.OverrideBlank(row("CurrencyID"), "")
                    sql = "insert #revaluerate (CurrencyID , PreviousRate, CurrentRate) values ( "
                    sql += "@CurrencyID"
                    ' Formatting with the invariant culture puts a period before the decimals, so
                    ' the SQL literal parses the same whatever the server's culture is.
                    sql += ", " & previousRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    sql += ", " & currentRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    sql += ")"
                    d.RemoveParameters()
                    ' CurrencyID is bound as a parameter, unlike the rate values, which are
                    ' written straight into the statement text.
                    d.AddParameter("@CurrencyID", CurrencyID)
                    d.ExecNonQuery(CommandType.Text, sql)
                Next
            End If

            'GetData
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@StartDate", startDate)
            d.AddParameter("@EndDate", endDate)
            d.AddParameter("@UserKey", userKey)
            ' GLAccountKey selects the bank filter: -2 sends @IsBank 0, -1 sends 1, and any real
            ' account key sends -1.
            Select Case bankKey
                Case -2
                    d.AddParameter("@IsBank", 0L)
                Case -1
                    d.AddParameter("@IsBank", 1L)
                Case Else
                    d.AddParameter("@IsBank", -1L)
            End Select
            d.AddParameter("@CashBasis", CLng(cashBasis))
            d.AddParameter("@RunInGLCHomeCurrency", CLng(runInGLCHomeCurrency))

            ' The stored procedure runs on the connection that holds the #ClassKeys,
            ' #GLCompanyKeys, #OfficeKeys, #DepartmentKeys and #revaluerate tables built above.
            dt = d.ExecuteDataTable("spRptCorpPLAccrualDDRevaluation")

            ' The UnrealizedGains table is added only when the query reports data, so an empty
            ' result adds no table to the response.
            If d.Populated Then
                addTable(dt, "UnrealizedGains")
            End If

            ' The connection's auto-close is restored only after the stored procedure has run,
            ' since the temp tables must last until then.
            d.AutoCloseConnection = True
            setEndTime()
            Return response
        End Function

    End Class
End Namespace
