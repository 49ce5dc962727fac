' Builds a balance sheet in three ways: as a printed report from a tree the client sends back, as
' raw account tables for a grid, and as a fully nested, totalled tree with column definitions for
' the platinum grid. The data paths all run the same sequence on one open connection: create
' session temp tables for class keys, GL company keys and revaluation rates, fill them, then call
' spRptBalanceSheet once per balance date. The tree path then hangs each account under a fixed
' skeleton of balance-sheet groups and rolls totals up through it by position and by node id.
' Last, it prunes zero, inactive or sub-account nodes according to the request flags. Other entry
' points supply exchange-rate pairs, fiscal-year dates and query text for external spreadsheet and
' finance tools.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports.StandardReports
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
    ''' <summary>
    ''' Each public method takes a request whose values are read through the inherited parms
    ''' collection, and returns the inherited response. The run path uses rpt and dv, and the data
    ''' paths use d and dt. These members are shared per instance, so the methods on one instance
    ''' are not independent of each other.
    ''' </summary>
    Public Class FinancialBalanceSheet

        Inherits GALTEVIO.Reports.Framework.StandardReportBase
        ''' <summary>
        ''' Set from the request at the start of run and read by AddDataTableRows. When it is False,
        ''' a category node that carries its own non-zero amount is printed as one bordered line,
        ''' without its children.
        ''' </summary>
        Private sumSubTotals As Boolean
        ''' <summary>
        ''' Turns the client's already computed balance sheet tree into the flat DataView that the
        ''' report binds to. Each top-level node becomes one section. Report properties come from
        ''' the request, and the report is only rendered when no errors were recorded.
        ''' </summary>
        Public Overrides Function run(ByVal request As ASObject) As com.TheSilentGroup.Fluorine.ASObject
            ' The run stops here, returning the response as initReport left it, when
            ' initialisation fails.
            If Not initReport(request) Then Return response

            reportName = "FinancialBalanceSheet"
            rpt = New rptFinancialBalanceSheet

            addCondition(OverrideBlank(parms("Conditions")), 100)

            ' Read before any rows are built, because AddDataTableRows checks it for every
            ' category node.
            sumSubTotals = OverrideBlank(parms("sumSubTotals"), False)

            ' Pipe-separated company names become a readable list: "North|South" becomes "North,
            ' South". When glCompanyNames is blank, companyHeader is used. When both are blank the
            ' name stays empty and is looked up from companyKey further down.
            Dim strCompanyName As String = OverrideBlank(parms("glCompanyNames"), OverrideBlank(parms("companyHeader"))).Replace("|", ", ")
            ' Index 0 holds the assets tree and index 1 holds the liabilities and capital tree.
            ' Any extra entries are ignored.
            Dim BalanceSheetTree As Array = parms("BalanceSheetTree")
            Dim isComparative As Boolean = CBool(parms("isComparative"))
            Dim isOneYrMthly As Boolean = CBool(parms("isOneYrMthly"))
            Dim sColumnHeaders As String = OverrideBlank(parms("ColumnHeaders"), "Amount,Compare Amount")
            dv = New DataView
            dv.Table = New DataTable("RptData")
            ' The monthly layout has twelve amount columns in place of the amount, compare and
            ' difference trio. It must match the setter chosen per row in AddDataTableRows,
            ' because writing to a column the table lacks fails.
            If isOneYrMthly Then
                addMthTableColumns()
            Else
                addTableColumns()
            End If

            ' Each section is loaded inside its own Try. A failure part way through assets is
            ' recorded as an error, and liabilities are still attempted. Rows already added before
            ' the failure stay in the view.
            If Not (BalanceSheetTree Is Nothing) Then
                If BalanceSheetTree.Length > 0 Then
                    Dim obj = BalanceSheetTree(0)
                    Try
                        ' The tree starts at level 0, and every nested child adds one level.
                        AddDataTableRows("Assets", obj, 0, isOneYrMthly)
                    Catch ex As Exception
                        appendError(ex.Message, "row", "", "")
                    End Try
                End If

                If BalanceSheetTree.Length > 1 Then
                    Dim obj = BalanceSheetTree(1)
                    Try
                        AddDataTableRows("Liabilities And Capital", obj, 0, isOneYrMthly)
                    Catch ex As Exception
                        appendError(ex.Message, "row", "", "")
                    End Try
                End If
            End If

            With rpt
                Dim lngCompanyKey As Long = 0
                ' A company key is passed to the report only when exactly one was selected. "12"
                ' gives 12. "12,15" splits into two parts, so the key stays 0.
                If OverrideBlank(parms("glCompanyKeys"), "").Split(","c).Length = 1 Then
                    lngCompanyKey = CLng(parms("glCompanyKeys"))
                End If
                .companyName = strCompanyName
                .isComparative = isComparative
                .isOneYrMthly = isOneYrMthly
                .columnHeaders = sColumnHeaders
                .glCompanyKey = lngCompanyKey

                ' Falls back to the name stored for the logged-in company when no GL company names
                ' or header were supplied.
                If strCompanyName = "" Then
                    .companyName = f.GetCompanyName(companyKey)
                End If
                .reportExportType = OverrideBlank(parms("exportType"), 2, "")
                .conditions = conditions
                .DataSource = dv
            End With

            ' Rendering is skipped when any error was appended, including a failure while building
            ' the section rows. The end time is still stamped, so the caller always gets timing
            ' information.
            If Not errorsExist Then runReport()
            setEndTime()

            Return response
        End Function
        ''' <summary>
        ''' Columns for the single-date and comparative layouts. The names are the targets that
        ''' SetRowValue writes to.
        ''' </summary>
        Protected Overridable Sub addTableColumns()
            With dv.Table.Columns
                .Add("Section", GetType(System.String))
                .Add("Level", GetType(Integer))
                .Add("Label", GetType(System.String))
                .Add("Amount", GetType(System.Double))
                .Add("CompareAmount", GetType(System.Double))
                .Add("Difference", GetType(System.Double))
                .Add("Bold", GetType(System.Int32))
                .Add("Border", GetType(System.Int32))
            End With
        End Sub
        ''' <summary>
        ''' Columns for the twelve-month layout. Amount1 to Amount12 receive the node keys amount1
        ''' to amount12 in SetMthRowValue.
        ''' </summary>
        Protected Overridable Sub addMthTableColumns()
            With dv.Table.Columns
                .Add("Tab", GetType(System.String))
                .Add("Section", GetType(System.String))
                .Add("Level", GetType(Integer))
                .Add("Label", GetType(System.String))
                .Add("Amount1", GetType(System.Double))
                .Add("Amount2", GetType(System.Double))
                .Add("Amount3", GetType(System.Double))
                .Add("Amount4", GetType(System.Double))
                .Add("Amount5", GetType(System.Double))
                .Add("Amount6", GetType(System.Double))
                .Add("Amount7", GetType(System.Double))
                .Add("Amount8", GetType(System.Double))
                .Add("Amount9", GetType(System.Double))
                .Add("Amount10", GetType(System.Double))
                .Add("Amount11", GetType(System.Double))
                .Add("Amount12", GetType(System.Double))
                .Add("Bold", GetType(System.Int32))
                .Add("Border", GetType(System.Int32))
            End With
        End Sub
        ''' <summary>
        ''' Adds one row for obj, then recurses into its children with Level + 1, so a node's row
        ''' always comes before its descendants' rows. Every key other than children is passed to
        ''' the row setter, which ignores keys it does not map.
        ''' </summary>
        Private Sub AddDataTableRows(ByVal Section As String,
                                     ByVal obj As Object,
                                     ByVal Level As Integer,
                                     ByVal isOneYrMthly As Boolean)
            ' A missing child is skipped quietly, without adding an empty row.
            If obj Is Nothing Then Return
            Dim i As Long = 0
            Dim dr As DataRowView
            Dim item As System.Collections.DictionaryEntry
            Dim hasChildAmounts As Boolean = True
            ' dv.AddNew appends the row that the following assignments fill in. The recursive
            ' calls below add further rows to the same view.
            dr = dv.AddNew

            If dr Is Nothing Then Return
            dr("Section") = Section
            dr("Level") = Level

            ' A category with its own non-zero amount is shown as one bordered line, and its
            ' children are suppressed. This happens only when subtotals are not being summed. With
            ' sumSubTotals True, the children are always printed.
            If Not sumSubTotals Then
                If OverrideBlank(obj("category"), False) Then
                    If hasAmount(obj, isOneYrMthly) Then
                        hasChildAmounts = False
                        dr("Border") = 1
                    End If
                End If
            End If

            ' A collapsed parent that holds its own amount also hides its children, whatever
            ' sumSubTotals is. Unlike the category case, it gets no border.
            If OverrideBlank(obj("collapsed"), False) Then
                If OverrideBlank(obj("parent"), False) Then
                    If hasAmount(obj, isOneYrMthly) Then
                        hasChildAmounts = False
                    End If
                End If
            End If
            ' The node is enumerated as key/value entries, in whatever order the object yields
            ' them. The children entry triggers recursion only while hasChildAmounts is still
            ' True.
            For Each item In obj
                If item.Key = "children" And hasChildAmounts Then
                    If Not obj("children") Is Nothing Then
                        ' Children are walked by index from 0 to Length - 1. An empty children
                        ' array gives n = -1, so the loop does not run.
                        Dim n As Long = obj("children").Length() - 1
                        For i = 0 To n
                            AddDataTableRows(Section, obj("children")(i), Level + 1, isOneYrMthly)
                        Next
                    End If
                Else
                    If isOneYrMthly Then
                        SetMthRowValue(dr, item)
                    Else
                        SetRowValue(dr, item)
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Reports whether the node carries a non-zero amount. Monthly mode checks amount1 through
        ''' amount12 and stops at the first non-zero one. Otherwise it checks the single amount key.
        ''' Blank values count as 0.0, so a node with no amount keys returns False.
        ''' </summary>
        Private Function hasAmount(ByVal obj As Object, ByVal isOneYrMthly As Boolean) As Boolean
            Dim result As Boolean = False
            If isOneYrMthly Then
                For i As Integer = 1 To 12
                    If OverrideBlank(obj("amount" & i.ToString), 0.0, "", 2) <> 0.0 Then
                        result = True : Exit For
                    End If
                Next
            Else
                If OverrideBlank(obj("amount"), 0.0, "", 2) <> 0.0 Then
                    result = True
                End If
            End If
            Return result
        End Function
        ''' <summary>
        ''' Copies one node entry into the matching column of the single-date layout. Keys not
        ''' listed, such as children, collapsed or parent, are ignored.
        ''' </summary>
        Private Sub SetRowValue(ByRef row As DataRowView, ByVal item As System.Collections.DictionaryEntry)
            ' Blank values are skipped, so the column keeps its DBNull, and the report sees no
            ' value rather than a zero.
            If OverrideBlank(item.Value).Length = 0 Then Return
            Select Case item.Key
                Case "label" : row("Label") = OverrideBlank(item.Value, "")
                Case "amount" : row("Amount") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "CompareAmount" : row("CompareAmount") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "Difference" : row("Difference") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "bold" : row("Bold") = OverrideBlank(item.Value, 0, "")
                Case "border" : row("Border") = OverrideBlank(item.Value, 0, "")
            End Select
        End Sub
        ''' <summary>
        ''' Same mapping as SetRowValue for the twelve-month layout. Node keys amount1 to amount12
        ''' feed columns Amount1 to Amount12.
        ''' </summary>
        Private Sub SetMthRowValue(ByRef row As DataRowView, ByVal item As System.Collections.DictionaryEntry)
            If OverrideBlank(item.Value).Length = 0 Then Return
            Select Case item.Key
                Case "label" : row("Label") = OverrideBlank(item.Value, "")
                Case "amount1" : row("Amount1") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "amount2" : row("Amount2") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "amount3" : row("Amount3") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "amount4" : row("Amount4") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "amount5" : row("Amount5") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "amount6" : row("Amount6") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "amount7" : row("Amount7") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "amount8" : row("Amount8") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "amount9" : row("Amount9") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "amount10" : row("Amount10") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "amount11" : row("Amount11") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "amount12" : row("Amount12") = OverrideBlank(item.Value, 0.0, "", 2)
                Case "bold" : row("Bold") = OverrideBlank(item.Value, 0, "")
                Case "border" : row("Border") = OverrideBlank(item.Value, 0, "")
            End Select
        End Sub
        ''' <summary>
        ''' Returns the raw per-account balance table for one balance date. When ShowComparative is
        ''' set, each account row also gets the balance at ComparativeBalanceDate in CompareAmount,
        ''' and the change in Difference. The table is added to the response under the name "table".
        ''' </summary>
        Public Function getData(ByVal request As ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim strGLCompanyKeys As String = OverrideBlank(parms("GLCompanyKeys"), "")
            Dim strClassKeys As String = OverrideBlank(parms("ClassKeys"), "")
            Dim BalanceDate As String = OverrideBlank(parms("BalanceDate"))
            Dim ComparativeBalanceDate As String = OverrideBlank(parms("ComparativeBalanceDate"))
            Dim intCashBasis As Int16 = CInt(OverrideBlank(parms("CashBasis"), 0, ""))
            Dim CompareWithBalanceDate As Boolean = CBool(OverrideBlank(parms("ShowComparative"), 0, ""))
            Dim revalueRates As Array = parms("RevalueRates")
            Dim comparativeRevalueRates As Array = parms("ComparativeRevalueRates")
            Dim runInGLCHomeCurrency As Long = OverrideBlank(parms("RunInGLCHomeCurrency"), 0, "")
            ' The connection is kept open because the # tables created below are session temp
            ' tables. They disappear if the connection closes between the statements and the
            ' spRptBalanceSheet calls.
            d.AutoCloseConnection = False
            d.RemoveParameters(False)
            ' Created even when no class keys were sent, so the table always exists on the
            ' session, possibly empty.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
            'populate classkeys
            If strClassKeys <> "" Then
                ' The keys arrive pipe-separated. "3|-1|7" inserts 3 and 7. Negative keys such as
                ' -1 are left out, and a blank part is inserted as 0.
                Dim arrClassKeys() As String = strClassKeys.Split("|")
                Dim lngClassKey As Long
                For i As Integer = 0 To arrClassKeys.Length - 1
                    lngClassKey = OverrideBlank(arrClassKeys(i), 0, "")
                    If lngClassKey >= 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & lngClassKey.ToString & ")", True)
                    End If
                Next
            End If

            d.RemoveParameters(False)
            ' GL company keys follow the same rules as the class keys: pipe-separated, negatives
            ' skipped.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
            'populate glcompanykeys
            If strGLCompanyKeys <> "" Then
                Dim arrGLCompanyKeys() As String = strGLCompanyKeys.Split("|")
                Dim lngGLCompany As Long
                For i As Integer = 0 To arrGLCompanyKeys.Length - 1
                    lngGLCompany = OverrideBlank(arrGLCompanyKeys(i), 0, "")
                    If lngGLCompany >= 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & lngGLCompany.ToString & ")", True)
                    End If
                Next
            End If

            'create currencykeys table
            Dim sql As String = "create table #revaluerate (CurrencyID varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "
            d.RemoveParameters(False)
            ' This table has to exist before GenerateRevalueRates runs, because that method starts
            ' by truncating it.
            d.ExecNonQuery(CommandType.Text, sql, True)
            ' Loads the rates for the main balance date. The comparative branch reloads the table
            ' with its own rates before its second call.
            GenerateRevalueRates(revalueRates)
            d.RemoveParameters(False)
            ' Parameters are cleared and then added in full for every call, because d holds them
            ' between executions.
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@BalanceDate", BalanceDate, 0, 0)
            d.AddParameter("@CashBasis", intCashBasis, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@RunInGLCHomeCurrency", runInGLCHomeCurrency, 0, 0)
            ' dt is an inherited member, so this result replaces whatever an earlier call on the
            ' same instance left there.
            dt = d.ExecuteDataTable("spRptBalanceSheet")

            If CompareWithBalanceDate Then
                ' The key column is set so Rows.Find can match accounts by GLAccountKey between
                ' the two result sets.
                Dim keys(1) As DataColumn
                keys(0) = dt.Columns("GLAccountKey")
                dt.PrimaryKey = keys
                GenerateRevalueRates(comparativeRevalueRates)
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@BalanceDate", ComparativeBalanceDate, 0, 0)
                d.AddParameter("@CashBasis", intCashBasis, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@RunInGLCHomeCurrency", runInGLCHomeCurrency, 0, 0)
                Dim comparativeData As DataTable = d.ExecuteDataTable("spRptBalanceSheet")
                Dim comparativeKeys(1) As DataColumn
                comparativeKeys(0) = comparativeData.Columns("GLAccountKey")
                comparativeData.PrimaryKey = comparativeKeys
                Try
                    ' Pairs each current account with the same account at the comparative date.
                    ' With a current amount of 1500 and a past amount of 1200, CompareAmount
                    ' becomes 1200 and Difference becomes 300. Accounts missing from the
                    ' comparative result keep whatever values the procedure returned for those
                    ' columns.
                    For Each acct As DataRow In dt.Rows
                        Dim row As DataRow = comparativeData.Rows.Find(acct("GLAccountKey"))
                        If row IsNot Nothing Then
                            ' Add comparative amount and account balance difference to the original row
                            Dim current As Decimal = acct("Amount")
                            Dim past As Decimal = row("Amount")
                            acct("CompareAmount") = past
                            acct("Difference") = current - past
                        End If
                    Next
                Catch ex As Exception
                    ' An exception stops the pairing at the failing row. It is only printed to
                    ' debug output, so rows processed before it keep their comparative values and
                    ' the rest do not get them.
                    Debug.Print(ex.Message)
                End Try
                ' Marks the edited rows as unchanged, so the table is sent as plain data without
                ' pending changes.
                dt.AcceptChanges()
            End If

            If d.Populated Then
                addTable(dt, "table", "")
            End If
            ' Lets the data layer close the connection again. The temp tables go with the session
            ' when it closes.
            d.AutoCloseConnection = True
            setEndTime()
            Return response
        End Function
        ''' <summary>
        ''' Runs the balance sheet once per date in the comma-separated EndDateList. Each result is
        ''' added as its own response table named Transactions1, Transactions2 and so on, in list
        ''' order. The same revaluation rates are used for every date.
        ''' </summary>
        Public Function getDataMonthly(ByVal request As ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim EndDateList As String = OverrideBlank(parms("EndDateList"))
            Dim strGLCompanyKeys As String = OverrideBlank(parms("GLCompanyKeys"), "")
            Dim strClassKeys As String = OverrideBlank(parms("ClassKeys"), "")
            Dim intCashBasis As Int16 = CInt(OverrideBlank(parms("CashBasis"), 0, ""))
            Dim revalueRates As Array = parms("RevalueRates")
            Dim runInGLCHomeCurrency As Long = OverrideBlank(parms("RunInGLCHomeCurrency"), 0, "")

            d.AutoCloseConnection = False
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
            'populate classkeys
            If strClassKeys <> "" Then
                Dim arrClassKeys() As String = strClassKeys.Split("|")
                Dim lngClassKey As Long
                For i As Integer = 0 To arrClassKeys.Length - 1
                    lngClassKey = OverrideBlank(arrClassKeys(i), 0, "")
                    If lngClassKey >= 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & lngClassKey.ToString & ")", True)
                    End If
                Next
            End If

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
            'populate glcompanykeys
            If strGLCompanyKeys <> "" Then
                Dim arrGLCompanyKeys() As String = strGLCompanyKeys.Split("|")
                Dim lngGLCompany As Long
                For i As Integer = 0 To arrGLCompanyKeys.Length - 1
                    lngGLCompany = OverrideBlank(arrGLCompanyKeys(i), 0, "")
                    If lngGLCompany >= 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & lngGLCompany.ToString & ")", True)
                    End If
                Next
            End If

            'create currencykeys table
            Dim sql As String = "create table #revaluerate (CurrencyID varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)

            ' "a,b,c" gives three runs. An empty list still gives one run with an empty balance
            ' date.
            Dim arrEndDates() As String = EndDateList.Split(",")
            For i As Integer = 0 To arrEndDates.Length - 1
                Dim EndDate As String = arrEndDates(i)
                ' The rate table is truncated and refilled before each date, even though the
                ' source array is the same each time.
                GenerateRevalueRates(revalueRates)
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@BalanceDate", EndDate, 0, 0)
                d.AddParameter("@CashBasis", intCashBasis, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@RunInGLCHomeCurrency", runInGLCHomeCurrency, 0, 0)
                dt = d.ExecuteDataTable("spRptBalanceSheet")

                If d.Populated Then
                    ' String.Concat(i + 1) turns the zero-based index into a one-based suffix: i =
                    ' 0 gives "Transactions1". Dates whose run did not populate are skipped, so
                    ' the suffixes can have gaps.
                    addTable(dt, "Transactions" & String.Concat(i + 1).ToString, "")
                End If
            Next
            d.AutoCloseConnection = True
            setEndTime()
            Return response
        End Function
        ''' <summary>
        ''' Replaces the contents of #revaluerate with one row per rate object. A missing
        ''' PreviousRate or CurrentRate is stored as 1, so that currency's balance is left unchanged
        ''' by revaluation.
        ''' </summary>
        Private Sub GenerateRevalueRates(revalueRates As Array)
            Dim sql As String = "truncate table #revaluerate"
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)
            Dim rate As Object
            Dim PreviousRate, CurrentRate As Double
            Dim CurrencyID As String
            For Each rate In revalueRates
                ' The trailing 7 matches the seven decimal places of the decimal(24,7) columns the
                ' values are inserted into.
                PreviousRate = OverrideBlank(rate("PreviousRate"), CDbl(1), "", 7)
                CurrentRate = OverrideBlank(rate("CurrentRate"), CDbl(1), "", 7)
                CurrencyID = OverrideBlank(rate("CurrencyID"), "")
                sql = "insert #revaluerate (CurrencyID , PreviousRate, CurrentRate) values ( "
                ' Single quotes in the currency id are doubled, so the value stays one SQL string
                ' literal.
                sql &= "'" & CurrencyID.Replace("'", "''") & "'"
                ' Invariant culture forces a dot as the decimal separator. A culture that writes
                ' 1,25 would otherwise break the VALUES list.
                sql &= ", " & PreviousRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sql &= ", " & CurrentRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sql &= ")"
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sql, True)
            Next
        End Sub
        ''' <summary>
        ''' Variant of GenerateRevalueRates for the twelve-month run. The current rate comes from
        ''' the field Rate followed by the month number, so month 3 reads Rate3. The previous rate
        ''' still comes from PreviousRate.
        ''' </summary>
        Private Sub GenerateRevalueRatesYearly(revalueRates As Array, month As Integer)
            Dim sql As String = ""
            Dim rate As Object
            Dim PreviousRate, CurrentRate As Double
            Dim CurrencyID As String
            Dim ratefield As String = ""
            sql = "truncate table #revaluerate"
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)

            For Each rate In revalueRates
                PreviousRate = OverrideBlank(rate("PreviousRate"), CDbl(1), "", 7)
                ' The month number is appended directly. For month 12 the field name is Rate12.
                ratefield = "Rate" & month
                CurrentRate = OverrideBlank(rate(ratefield), CDbl(1), "", 7)
                CurrencyID = OverrideBlank(rate("CurrencyID"), "")
                sql = "insert #revaluerate (CurrencyID , PreviousRate, CurrentRate) values ( "
                sql &= "'" & CurrencyID.Replace("'", "''") & "'"
                sql &= ", " & PreviousRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sql &= ", " & CurrentRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
                sql &= ")"
                d.RemoveParameters(False)
                d.ExecNonQuery(CommandType.Text, sql, True)
            Next
        End Sub
        ''' <summary>
        ''' Returns a query string that getGoogleFinancialsQueryString builds for the balance sheet
        ''' action "getbalancesheet", from the request's Criteria object.
        ''' </summary>
        Public Function getGoogleString(ByVal request As ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response
            Dim func As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions
            data.Add("QueryString", func.getGoogleFinancialsQueryString(userKey, "getbalancesheet", CType(parms("Criteria"), ASObject), 0))

            Return setResponse()
        End Function
        ''' <summary>
        ''' Builds a Power Query (M) script that posts the report criteria as JSON to the site's
        ''' reports API. It then shapes the returned data into a table ordered by position, with
        ''' AccountNumber, AccountName and Amount columns. The script is returned as text under
        ''' QueryString.
        ''' </summary>
        Public Function getExcelString(ByVal request As ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initRequest(request, True, False) Then Return response
            Dim strGLCompanyKeys As String = OverrideBlank(parms("Criteria")("GLCompanyKeys")).Replace("|", ",")
            Dim strClassKeys As String = OverrideBlank(parms("ClassKeys")).Replace("|", ",")

            Dim func As GALTEVIO.Framework.Functions = New GALTEVIO.Framework.Functions
            Dim rptCriteria As String = func.getExcelSearchCriteria(CType(parms("Criteria"), ASObject), True)
            Dim displayOptions As String = func.getExcelDisplayOptions(CType(parms("Criteria"), ASObject))
            ' HideZeroAccounts takes precedence. HideZero is used only when the first is blank.
            Dim hideZeroAccounts As String = OverrideBlank(parms("HideZeroAccounts"), OverrideBlank(parms("HideZero")))
            Dim useCashBasisAccountType As String = OverrideBlank(parms("UseCashBasisAccountType"), OverrideBlank(parms("CashBasis")))

            Dim crlf As String = vbCrLf
            Dim excelurl As String = "let " & crlf
            ' The base address comes from the PublicSiteAddress application setting. The doubled
            ' quotes become single quote characters inside the M source.
            excelurl &= "Source = Json.Document(Web.Contents(""" & GetAppSetting("PublicSiteAddress") & "/api/beta1/reports""," & crlf
            Dim userRow As DataRow = func.GetUserRow(userKey)
            ' Both tokens are required for the script to authenticate. When either is blank an
            ' error is appended, but the script text is still built and returned.
            If OverrideBlank(userRow("PublicUserToken"), "") = "" Or OverrideBlank(userRow("APIAccessToken"), "") = "" Then
                appendError("|0|The API user and company tokens must both be created|", "row", "", "")
            End If

            ' The user's tokens are sent as request headers inside the M record, with the content
            ' type set to JSON.
            Dim headers As String = "[Headers=[#""Content-Type""=""application/json"", UserToken = """ + userRow("PublicUserToken") + """, APIAccessToken = """ + userRow("APIAccessToken") + """]," + crlf
            excelurl &= headers

            ' The request body is an M record with reportId "BS", followed by the criteria and
            ' display option fragments from the helper methods. Those fragments must already be
            ' valid M record fields.
            Dim content As String = "Content = Json.FromValue([" & crlf
            content &= "reportId = ""BS"", " & crlf
            content &= "                   " & rptCriteria & crlf
            content &= "                   " & displayOptions & crlf
            content &= "        ])" & crlf
            content &= "    ]))," & crlf
            excelurl &= content

            excelurl &= ""
            ' The API result is taken from data[success], a record whose field names are row
            ' positions and whose values are account records.
            excelurl &= " data = Source[data], " & crlf
            excelurl &= "   success = data[success], " & crlf
            excelurl &= "      #""Converted to Table"" = Record.ToTable(success), " & crlf
            ' Field names are converted to Int64 before sorting. Sorting "10" before "2" as text
            ' would put the rows out of order.
            excelurl &= "      #""Changed Type"" = Table.TransformColumnTypes(#""Converted to Table"",{{""Name"", Int64.Type}}), " & crlf
            excelurl &= "      #""Sorted Rows"" = Table.Sort(#""Changed Type"", {{""Name"", Order.Ascending}}), " & crlf
            ' Expands each account record into three columns with a Value. prefix. The next step
            ' strips the prefix and renames Name to Order.
            excelurl &= "      #""Expanded Value"" = Table.ExpandRecordColumn(#""Sorted Rows"", ""Value"", {""AccountNumber"", ""Amount"", ""AccountName""}, {""Value.AccountNumber"", ""Value.Amount"", ""Value.AccountName""}),  " & crlf
            excelurl &= "      #""Renamed Columns"" = Table.RenameColumns(#""Expanded Value"",{{""Value.AccountNumber"", ""AccountNumber""}, {""Value.Amount"", ""Amount""}, {""Value.AccountName"", ""AccountName""}, {""Name"", ""Order""}}),  " & crlf
            excelurl &= "      #""Reordered Columns"" = Table.ReorderColumns(#""Renamed Columns"",{""Order"", ""AccountNumber"", ""AccountName"", ""Amount""})  " & crlf
            excelurl &= " in" & crlf
            excelurl &= "    #""Reordered Columns""" & crlf
            data.Add("QueryString", excelurl)
            Return setResponse()
        End Function
        ''' <summary>
        ''' For each entry in DateRanges, fetches current and previous exchange rates and writes
        ''' them back into that same entry as Rates. The resolved dates are written back as Date
        ''' values, and the whole array is returned.
        ''' </summary>
        Public Function getRevalueRatesMulti(ByVal request As ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim dateRanges As Array = parms("DateRanges")
            Dim cBalanceDate As String
            Dim BalanceDate As Date
            Dim cPreviousDate As String
            Dim PreviousDate As Date
            Dim glCompanyKey As Long
            Dim rangeLabel As String
            Dim ix As Integer = 0
            ' The counter starts at 1 for the first range and is only used for the fallback label,
            ' e.g. Range1.
            For Each Part As ASObject In dateRanges
                ix += 1
                rangeLabel = OverrideBlank(Part("RangeLabel"), "Range" & ix.ToString)
                cBalanceDate = OverrideBlank(Part("BalanceDate"))
                ' Every range must carry a BalanceDate that CDate can parse, or the whole call
                ' fails.
                BalanceDate = CDate(cBalanceDate)
                cPreviousDate = OverrideBlank(Part("PreviousPeriodDate"))

                ' An explicit PreviousPeriodDate wins. Otherwise the day before the fiscal year
                ' start that contains the balance date is used.
                If cPreviousDate.Length > 0 Then
                    PreviousDate = CDate(cPreviousDate)
                Else
                    PreviousDate = getPreviousDate(CDate(cBalanceDate), companyKey)
                End If

                ' Defaults to -1 when the range has no GLCompanyKey. That value is passed through
                ' to the rate procedure unchanged.
                glCompanyKey = OverrideBlank(Part("GLCompanyKey"), CLng(-1), "")
                ' This overload is called without runInGLCHomeCurrency, so it always uses the
                ' company-level rate procedure.
                Part("Rates") = getRevalueRates(BalanceDate, PreviousDate, companyKey, glCompanyKey)
                Part("PreviousPeriodDate") = PreviousDate
                Part("BalanceDate") = BalanceDate
            Next
            data.Add("DateRanges", dateRanges)

            Return setResponse()

        End Function
        ''' <summary>
        ''' Single-range version of getRevalueRatesMulti. It also honours RunInGLCHomeCurrency,
        ''' which picks the GL company rate procedure when non-zero. It returns the rate pairs and
        ''' the previous date used.
        ''' </summary>
        Public Function getRevalueRates(ByVal request As ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim cBalanceDate As String = OverrideBlank(parms("BalanceDate"))
            Dim cPreviousDate As String = OverrideBlank(parms("PreviousPeriodDate"))
            Dim glCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), CLng(-1), "")
            ' Anything non-zero selects the GL company procedure in getRevalueRatesTable.
            Dim runInGLCHomeCurrency As Long = OverrideBlank(parms("RunInGLCHomeCurrency"), CLng(0), "")
            Dim BalanceDate As Date = CDate(cBalanceDate)
            Dim PreviousDate As Date
            If cPreviousDate.Length > 0 Then
                PreviousDate = CDate(cPreviousDate)
            Else
                PreviousDate = getPreviousDate(CDate(cBalanceDate), companyKey)
            End If

            data.Add("Rates", getRevalueRates(BalanceDate, PreviousDate, companyKey, glCompanyKey, runInGLCHomeCurrency))
            data.Add("PreviousPeriodDate", PreviousDate)
            Return setResponse()

        End Function
        ''' <summary>
        ''' Rates for a cash flow period: the current rate is at BalanceDate and the previous rate
        ''' at StartDate. It also returns the day before StartDate, which the caller can use as the
        ''' opening balance date.
        ''' </summary>
        Public Function getRevalueRatesCashFlow(ByVal request As ASObject) As com.TheSilentGroup.Fluorine.ASObject

            If Not initRequest(request, True, False) Then Return response

            Dim cBalanceDate As String = OverrideBlank(parms("BalanceDate"))
            Dim cStartDate As String = OverrideBlank(parms("StartDate"))
            Dim glCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), CLng(-1), "")
            Dim BalanceDate As Date = CDate(cBalanceDate)
            Dim StartDate As Date = CDate(cStartDate)

            ' StartDate is passed as the previous date, so the previous rates are read as of the
            ' period start itself, not the day before it.
            data.Add("Rates", getRevalueRates(BalanceDate, StartDate, companyKey, glCompanyKey))
            ' The date is shifted by one day only after the rates are fetched. So the rates use
            ' StartDate, and only the returned BeforeStartDate is a day earlier.
            StartDate = DateAdd(DateInterval.Day, -1, StartDate)
            data.Add("BeforeStartDate", StartDate)
            Return setResponse()

        End Function
        ''' <summary>
        ''' The previous period date is the last day before the fiscal year that contains
        ''' BalanceDate. With a first month of 7 and a balance date in month 3 of year Y, the result
        ''' is the day before the first of month 7 of year Y - 1.
        ''' </summary>
        Public Function getPreviousDate(ByVal BalanceDate As DateTime, ByVal CompanyKey As Long) As Date
            'rely on getBeginningDate() to handle fiscal year XX/1-12/31 and XX/7-1/6 logic
            Return getBeginningDate(BalanceDate, CompanyKey).AddDays(-1)
        End Function
        ''' <summary>
        ''' Finds the first day of the fiscal year that contains BalanceDate, using the company's
        ''' FirstMonth preference.
        ''' </summary>
        Public Function getBeginningDate(ByVal BalanceDate As DateTime, ByVal CompanyKey As Long) As Date
            Dim result As Date
            Dim firstMonth As Integer = 1
            Dim firstYear As Integer = Now.Year
            Dim PreferenceRow As DataRow = f.GetPreferenceRow(CompanyKey)
            ' A null FirstMonth preference is treated as 1, a calendar fiscal year.
            firstMonth = CInt(OverrideNull(PreferenceRow("FirstMonth"), 1))
            firstYear = BalanceDate.Year
            ' If the fiscal year starts later in the calendar than the balance month, it started
            ' in the previous year. With FirstMonth 7, a balance in month 3 gives year - 1, and a
            ' balance in month 9 keeps the same year.
            If firstMonth > BalanceDate.Month Then
                firstYear = firstYear - 1
            End If

            ' The result is always the first day of the month, at midnight.
            result = New Date(firstYear, firstMonth, 1)
            Return result
        End Function
        ''' <summary>
        ''' Pairs the latest rates at BalanceDate with those at PreviousDate, one object per
        ''' currency, with CurrencyID, CurrentRate and PreviousRate. PreviousDate is not changed
        ''' even though it is passed ByRef.
        ''' </summary>
        Public Function getRevalueRates(ByVal BalanceDate As DateTime, ByRef PreviousDate As DateTime, ByVal CompanyKey As Long, Optional ByVal GLCompanyKey As Long = -1, Optional ByVal runInGLCHomeCurrency As Long = 0) As Array
            Dim CurrentRates As DataTable = getRevalueRatesTable(BalanceDate, CompanyKey, GLCompanyKey, runInGLCHomeCurrency)
            Dim PreviousRates As DataTable = getRevalueRatesTable(PreviousDate, CompanyKey, GLCompanyKey, runInGLCHomeCurrency)
            Dim ar As New ArrayList
            Dim o As ASObject
            Dim i As Integer
            ' Rows are paired by position, not by CurrencyID. Both procedure calls must return the
            ' same currencies in the same order. If the previous table has fewer rows, indexing it
            ' fails.
            For i = 0 To CurrentRates.Rows.Count - 1
                o = New ASObject
                o("CurrencyID") = CurrentRates.Rows(i)("CurrencyID")
                o("CurrentRate") = CurrentRates.Rows(i)("ExchangeRate")
                ' The previous rate comes from the row at the same index in the previous-date
                ' table.
                o("PreviousRate") = PreviousRates.Rows(i)("ExchangeRate")
                ar.Add(o)
            Next
            Return ar.ToArray
        End Function
        Private Function getRevalueRatesTable(ByVal BalanceDate As DateTime, ByVal CompanyKey As Long, Optional ByVal GLCompanyKey As Long = -1, Optional ByVal runInGLCHomeCurrency As Long = 0) As DataTable
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", CompanyKey, 0, 0)
            d.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
            d.AddParameter("@CurrencyID", DBNull.Value, 0, 0)
            d.AddParameter("@AsOfDate", BalanceDate, 0, 0)
            ' Zero uses the company-level procedure. Any other value uses the variant whose name
            ' ends in GLC, which takes the same four parameters.
            If runInGLCHomeCurrency = 0 Then
                Return d.ExecuteDataTable("sptCurrencyGetLastRatesAllCurrencies")
            Else
                Return d.ExecuteDataTable("sptCurrencyGetLastRatesAllCurrenciesGLC")
            End If

        End Function

        ''' <summary>
        ''' Lists the GL companies of a company, with their key, currency, name and id, as an
        ''' ArrayList from the data layer.
        ''' </summary>
        Public Function getGLCompanies(ByVal companyKey As Long) As ArrayList
            ' companyKey is a Long, so only its digits reach the SQL text. The nolock hint reads
            ' the table without taking shared locks.
            Dim sql As String = "select GLCompanyKey, CurrencyID, GLCompanyName, GLCompanyID from tGLCompany (nolock) where CompanyKey = " & companyKey
            d.RemoveParameters(False)
            Dim ar As ArrayList = d.ExecuteArrayList(CommandType.Text, sql)

            Return ar
        End Function

        ' Load definitions for the columns and rows of data in the grid, plus data
        Public Function runPlatinum(ByVal request As ASObject) As com.TheSilentGroup.Fluorine.ASObject

            ' Returns the finished tree together with the grid column definitions. RunMode 1 is a
            ' single date, 2 is date plus comparative date plus difference, and 3 is twelve
            ' monthly columns. The tree is built first, so a data failure occurs before any
            ' columns are defined.
            If Not initRequest(request, True, False) Then Return response
            Dim column As ColumnDefinition
            Dim columns As New ArrayList
            Dim columnHeaders As New ArrayList
            Dim comparativeDate As String
            Dim balanceSheetTree As Array = getBalanceSheetTree(parms)
            ' The first column always shows the node label. The columns that follow are numbered
            ' from 2 onward in the order they are added.
            column = New ColumnDefinition("Account", "label", 1, 20, ColumnDefinition.GroupTotalOperation.NONE)
            columns.Add(column)

            Select Case parms("RunMode")
                ' Only this mode adds a header entry, one empty string. The other modes return an
                ' empty header list.
                Case 1
                    columnHeaders.Add("")
                    comparativeDate = u.FormatDate(Convert.ToDateTime(parms("BalanceDate")), culture, 0)
                    column = New ColumnDefinition(comparativeDate, "amount", 2, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    ' Balance columns are cumulative: the drill-down range starts at a fixed early
                    ' date and ends at the balance date.
                    column.StartDate = CDate(u.FormatISODate(DateTime.Parse("1970-01-01T00:00:00"), False))
                    column.EndDate = parms("BalanceDate")
                    columns.Add(column)
                ' The comparative layout has current amount, comparative amount and Difference.
                ' Difference is not clickable and has no drill-down dates.
                Case 2
                    comparativeDate = u.FormatDate(Convert.ToDateTime(parms("BalanceDate")), culture, 0)
                    column = New ColumnDefinition(comparativeDate, "amount", 2, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    column.StartDate = CDate(u.FormatISODate(DateTime.Parse("1970-01-01T00:00:00"), False))
                    column.EndDate = parms("BalanceDate")
                    columns.Add(column)
                    comparativeDate = u.FormatDate(Convert.ToDateTime(parms("ComparativeBalanceDate")), culture, 0)
                    column = New ColumnDefinition(comparativeDate, "CompareAmount", 3, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    column.StartDate = CDate(u.FormatISODate(DateTime.Parse("1970-01-01T00:00:00"), False))
                    column.EndDate = parms("ComparativeBalanceDate")
                    columns.Add(column)
                    ' The Difference column sums like the amount columns. Its per-node values come
                    ' from the data rows, or from calcTotalDifference for total nodes.
                    column = New ColumnDefinition("Difference", "Difference", 4, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    columns.Add(column)
                ' The monthly layout needs at least twelve comma-separated dates in StartDateList.
                ' Entry n feeds column amount(n+1) at position n+2, and fewer entries fail at the
                ' missing index.
                Case 3
                    Dim startdatelist As String = OverrideBlank(parms("StartDateList"))

                    ' Each date is the end of a month column. Its drill-down range runs from the
                    ' first of that date's month to the date itself.
                    Dim arrStartDateList() As String = startdatelist.Split(",")
                    Dim compDate As DateTime = New DateTime
                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(0)), culture, 0), "amount1", 2, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(0))
                    ' A listed date in month 5 gives a drill-down from the first day of month 5 of
                    ' that year up to the listed date.
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate

                    columns.Add(column)

                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(1)), culture, 0), "amount2", 3, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(1))
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate

                    columns.Add(column)

                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(2)), culture, 0), "amount3", 4, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(2))
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate

                    columns.Add(column)

                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(3)), culture, 0), "amount4", 5, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(3))
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate

                    columns.Add(column)

                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(4)), culture, 0), "amount5", 6, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(4))
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate
                    columns.Add(column)

                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(5)), culture, 0), "amount6", 7, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(5))
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate
                    columns.Add(column)

                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(6)), culture, 0), "amount7", 8, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(6))
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate
                    columns.Add(column)

                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(7)), culture, 0), "amount8", 9, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(7))
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate
                    columns.Add(column)

                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(8)), culture, 0), "amount9", 10, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(8))
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate
                    columns.Add(column)

                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(9)), culture, 0), "amount10", 11, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(9))
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate
                    columns.Add(column)

                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(10)), culture, 0), "amount11", 12, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(10))
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate
                    columns.Add(column)

                    column = New ColumnDefinition(u.FormatDate(Convert.ToDateTime(arrStartDateList(11)), culture, 0), "amount12", 13, "n2", ColumnDefinition.GroupTotalOperation.SUM)
                    column.IsClickable = True
                    compDate = DateTime.Parse(arrStartDateList(11))
                    column.StartDate = New DateTime(compDate.Year, compDate.Month, 1)
                    column.EndDate = compDate
                    columns.Add(column)

            End Select

            data.Add("balanceSheetTree", balanceSheetTree)
            data.Add("columnHeaders", columnHeaders)
            data.Add("columnDefinitions", columns)
            Return setResponse()

        End Function
        ''' <summary>
        ''' Walks the tree and, on each total node, sets Difference to amount minus CompareAmount.
        ''' For example, 800 - 650 = 150. Blank amounts count as 0. Totals get their Difference this
        ''' way because their amount and CompareAmount were written by the earlier rollups.
        ''' </summary>
        Private Sub calcTotalDifference(ByRef node As Array)
            For Each item As GLAccountNode In node
                If Not item Is Nothing Then
                    ' Only total nodes are changed here. Account rows keep the Difference computed
                    ' in getData2, or 0.
                    If item.Total Then
                        item("Difference") = OverrideBlank(item("amount"), CLng(0), "") - OverrideBlank(item("CompareAmount"), CLng(0), "")
                    End If
                    If Not item.children Is Nothing Then
                        calcTotalDifference(item.children)
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Builds the full tree for the platinum grid. It starts from the fixed skeleton, attaches
        ''' every account row under its group and optional parent account, rolls up totals for the
        ''' requested columns, and then prunes nodes according to HideSub, HideZero and Active.
        ''' </summary>
        Private Function getBalanceSheetTree(ByVal myParemeters As ASObject) As Array
            Dim BalanceSheetTree As Array = getBalanceSheetTreeStructure()

            Dim column As Integer = 1
            Dim data As DataTable
            Dim node As GLAccountNode
            Dim parentNode As GLAccountNode
            Dim minorGroup As Integer
            Dim parentAccountKey As Integer
            Dim tempNode As GLAccountNode
            ' Only the exact text "1" turns account numbers on. Blank defaults to "0".
            Dim showGLAccountNumber As Boolean = (OverrideBlank(myParemeters("ShowGLAccountNumber"), "0") = "1")             'flag to indicate whether to show account number

            Select Case myParemeters("RunMode")
                Case 1, 2
                    ' Fetches one table for the balance date. In RunMode 2 that table also carries
                    ' CompareAmount and Difference.
                    data = getData2(myParemeters)
                    For Each row As DataRow In data.Rows
                        parentNode = New GLAccountNode
                        minorGroup = CInt(OverrideNull(row("MinorGroup"), 0))
                        parentAccountKey = CInt(OverrideNull(row("ParentAccountKey")))
                        ' An account's MinorGroup selects the skeleton group node. Rows whose
                        ' group matches no node are dropped without error.
                        parentNode = getGLAccountNode(BalanceSheetTree, "group", minorGroup)
                        If parentNode IsNot Nothing Then
                            node = New GLAccountNode()
                            node.GLAccountKey = OverrideNull(row("GLAccountKey"), 0)
                            node("AccountName") = OverrideNull(row("AccountName"))
                            node("AccountNumber") = OverrideNull(row("AccountNumber"))
                            ' Mode 1 carries one drill-down date pair. Mode 2 adds a second pair
                            ' that ends at the comparative date.
                            If myParemeters("RunMode") = 1 Then
                                node("StartDate1") = DateTime.Parse("1/1/1900")
                                node("EndDate1") = myParemeters("BalanceDate")
                            Else
                                node("StartDate1") = DateTime.Parse("1/1/1900")
                                node("EndDate1") = myParemeters("BalanceDate")

                                node("StartDate2") = DateTime.Parse("1/1/1900")
                                node("EndDate2") = myParemeters("ComparativeBalanceDate")
                            End If

                            If showGLAccountNumber Then
                                node.Label = OverrideNull(row("AccountNumber")) & " - " & OverrideNull(row("AccountName"))
                            Else
                                node.Label = OverrideNull(row("AccountName"))
                            End If

                            node.Active = OverrideNull(row("Active"), False)

                            ' A zero amount is stored as decimal 0 rather than the raw value, so
                            ' the zero-checks in the pruning step compare plain numbers.
                            If CBool(row("Amount")) Then
                                node("amount") = row("Amount")
                            Else
                                node("amount") = 0D
                            End If
                            If CBool(row("CompareAmount")) Then
                                node("CompareAmount") = row("CompareAmount")
                            Else
                                node("CompareAmount") = 0D
                            End If
                            If CBool(row("Difference")) Then
                                node("Difference") = row("Difference")
                            Else
                                node("Difference") = 0D
                            End If

                            ' DisplayOrder 99998 marks the node with RE and 99999 with NI. Both
                            ' drill down to reports.rptFinancialPL, and all other rows drill down
                            ' to common.scrFinancialGLDD.
                            If OverrideNull(row("DisplayOrder"), 0) = 99998 Then
                                node("RE") = 1
                                node.DrillDownAID = "reports.rptFinancialPL"
                            End If

                            If OverrideNull(row("DisplayOrder"), 0) = 99999 Then
                                node("NI") = 1
                                node.DrillDownAID = "reports.rptFinancialPL"
                            End If

                            If OverrideNull(row("DisplayOrder"), 0) <> 99998 And OverrideNull(row("DisplayOrder"), 0) <> 99999 Then
                                node.DrillDownAID = "common.scrFinancialGLDD"
                            End If

                            ' A sub-account is attached under its parent account within the same
                            ' group, and that parent is marked as a bold Parent. The parent must
                            ' already be in the tree. If its row comes later in the data, the
                            ' sub-account is dropped.
                            If parentAccountKey > 0 Then
                                tempNode = getGLAccountNode(parentNode, "glAccountKey", parentAccountKey)
                                If tempNode IsNot Nothing Then
                                    tempNode.Parent = True
                                    tempNode.Bold = True
                                    tempNode.AddChild(node)
                                End If
                            Else
                                ' Top-level accounts are added directly to their group node.
                                parentNode.AddChild(node)
                            End If
                        End If
                    Next

                    ' Rolls up amount first. In mode 2, CompareAmount follows, then Difference on
                    ' the totals, and finally Difference itself is rolled up. calcTotalDifference
                    ' must run between the CompareAmount and Difference rollups, because it reads
                    ' the rolled-up amount and CompareAmount.
                    treeCalculateTotals(BalanceSheetTree, "amount")

                    If myParemeters("RunMode") = 2 Then
                        treeCalculateTotals(BalanceSheetTree, "CompareAmount")
                        calcTotalDifference(BalanceSheetTree)
                        treeCalculateTotals(BalanceSheetTree, "Difference")
                    End If

                    ' Pruning runs after all totals, because it reads the parentTotal and
                    ' hasAmounts values that the rollup wrote.
                    hideNodes(BalanceSheetTree(0), myParemeters)
                    hideNodes(BalanceSheetTree(1), myParemeters)
                Case 3
                    Dim datamonthly As ASObject = getDataMonthly2(myParemeters)
                    Dim datamonthlyTable As DataTable
                    Dim startdatelist As String = OverrideBlank(myParemeters("StartDateList"))
                    Dim arrStartDateList() As String = startdatelist.Split(",")
                    ' The first listed date drives the set of accounts. The other eleven months
                    ' are looked up per account below.
                    Dim StartDate As String = arrStartDateList(0)

                    ' datamonthly is keyed by the date strings exactly as listed. Each of the
                    ' twelve must have produced a table.
                    For Each row As DataRow In datamonthly(StartDate).rows
                        parentNode = New GLAccountNode
                        minorGroup = CInt(OverrideNull(row("MinorGroup"), 0))
                        parentAccountKey = CInt(OverrideNull(row("ParentAccountKey")))
                        parentNode = getGLAccountNode(BalanceSheetTree, "group", minorGroup)
                        If parentNode IsNot Nothing Then
                            node = New GLAccountNode()
                            node.GLAccountKey = row("GLAccountKey")
                            node("AccountName") = OverrideNull(row("AccountName"))
                            node("AccountNumber") = OverrideNull(row("AccountNumber"))
                            node("StartDate") = DateTime.Parse("1/1/1900")
                            If showGLAccountNumber Then
                                node.Label = row("AccountNumber") + " - " + row("AccountName")
                            Else
                                node.Label = row("AccountName")
                            End If

                            node.Active = row("Active")
                            node("amount1") = row("Amount")
                            node("EndDate1") = StartDate
                            ' Columns 2 to 12 come from the other eleven date tables. The filter
                            ' finds the same account, and dv(0) requires it to exist in every
                            ' month's table.
                            For i As Integer = 1 To 11
                                datamonthlyTable = CType(datamonthly(arrStartDateList(i)), DataTable)
                                Dim dv As New DataView(datamonthlyTable)
                                ' GLAccountKey is numeric, so its text can be put directly into
                                ' the filter expression.
                                dv.RowFilter = "GLAccountKey = " + row("GLAccountKey").ToString
                                node("amount" + (i + 1).ToString) = dv(0)("Amount")
                                node("StartDate" + (i + 1).ToString) = DateTime.Parse("1/1/1900")
                                node("EndDate" + (i + 1).ToString) = arrStartDateList(i)
                            Next
                            If OverrideNull(row("DisplayOrder"), 0) = 99998 Then
                                node("RE") = 1
                                node.DrillDownAID = "reports.rptFinancialPL"
                            End If

                            If OverrideNull(row("DisplayOrder"), 0) = 99999 Then
                                node("NI") = 1
                                node.DrillDownAID = "reports.rptFinancialPL"
                            End If

                            If OverrideNull(row("DisplayOrder"), 0) <> 99998 And OverrideNull(row("DisplayOrder"), 0) <> 99999 Then
                                node.DrillDownAID = "common.scrFinancialGLDD"
                            End If

                            If parentAccountKey > 0 Then
                                tempNode = getGLAccountNode(parentNode, "glAccountKey", parentAccountKey)
                                If tempNode IsNot Nothing Then
                                    tempNode.Parent = True
                                    tempNode.Bold = True
                                    tempNode.AddChild(node)
                                End If
                            Else
                                parentNode.AddChild(node)
                            End If
                        End If
                    Next
                    ' Rolls up each month separately, using the Integer overload, which writes
                    ' amount1 to amount12, parentTotal1 to parentTotal12, and so on.
                    For month As Integer = 1 To 12
                        column = month
                        treeCalculateTotals(BalanceSheetTree, column)
                    Next

                    ' The monthly pruning checks all twelve columns, so a node stays if any month
                    ' has a non-zero value.
                    hideMonthlyNodes(BalanceSheetTree(0), myParemeters)
                    hideMonthlyNodes(BalanceSheetTree(1), myParemeters)


            End Select

            Return BalanceSheetTree
        End Function
        ''' <summary>
        ''' Returns two roots: Assets, then Liabilities and Capital. Their child order is relied on
        ''' by index in treeCalculateTotals: Assets children 0 to 2 are current, fixed and other,
        ''' Liabilities and Capital child 0 holds current and long-term liabilities, and child 1 is
        ''' Capital.
        ''' </summary>
        Private Function getBalanceSheetTreeStructure() As Array
            Dim BalanceSheetTree As New ArrayList
            ''assets
            Dim rootNode As New GLAccountNode("Assets", "Assets", True, True, 0) 'assets
            ' The last constructor argument is the group number that account rows match on through
            ' MinorGroup: 1 to 3 for the asset groups, 4 and 5 for the liability groups, and 6 for
            ' capital.
            Dim nodeForChildren As GLAccountNode
            Dim parentNode As GLAccountNode

            ' current assets
            nodeForChildren = rootNode.AddChild(New GLAccountNode("Current Assets", "CurrentAssets", True, True, 1)) 'current
            ' The TotalCurrentAssets id is where treeCalculateTotals writes the current assets
            ' sum. Total nodes added without an id only get their value inside
            ' setGLAccountNodeTotals.
            nodeForChildren.AddChild(New GLAccountNode(True, True, "Total Current Assets", "TotalCurrentAssets")) 'total

            ' fixed assets
            nodeForChildren = rootNode.AddChild(New GLAccountNode("Fixed Assets", "FixedAssets", True, True, 2)) 'category
            ' Added directly after its category, so at this point it is the category's only child.
            nodeForChildren.AddChild(New GLAccountNode(True, True, "Total Fixed Assets")) 'total

            ' other assets
            nodeForChildren = rootNode.AddChild(New GLAccountNode("Other Assets", "OtherAssets", True, True, 3)) 'category
            nodeForChildren.AddChild(New GLAccountNode(True, True, "Total Other Assets")) 'total

            'assets total
            rootNode.AddChild(New GLAccountNode(True, True, "Total Assets", "TotalAssets")) 'total
            ''assets
            BalanceSheetTree.Add(rootNode)

            ''liabilities
            rootNode = New GLAccountNode("Liabilities and Capital", "LiabilitiesAndCapitalHeader", True, True, 0) 'category
            ' Liabilities has its own level. Current and long-term liabilities are two levels
            ' below the root, and treeCalculateTotals indexes them as children(0).children(0) and
            ' children(0).children(1).
            nodeForChildren = rootNode.AddChild(New GLAccountNode("Liabilities", "LiabilitiesHeader", True, True, 0)) 'category
            'current liabilities
            parentNode = nodeForChildren.AddChild(New GLAccountNode("Current Liabilities", "CurrentLiabilities", True, True, 4)) 'category
            parentNode.AddChild(New GLAccountNode(True, True, "Total Current Liabilities")) 'total
            'long term liabilities
            parentNode = nodeForChildren.AddChild(New GLAccountNode("Long Term Liabilities", "LongTermLiabilities", True, True, 5)) 'category
            parentNode.AddChild(New GLAccountNode(True, True, "Total Long Term Liabilities")) 'total

            'liabilities total
            nodeForChildren.AddChild(New GLAccountNode(True, True, "Total Liabilities", "Liabilities"))
            ''liabilities

            'capital total
            nodeForChildren = rootNode.AddChild(New GLAccountNode("Capital", "Capital", True, True, 6))
            nodeForChildren.AddChild(New GLAccountNode(True, True, "Total Capital"))

            ' The id TotalLiabilitiesAndCapital receives the sum of liabilities and capital from
            ' treeCalculateTotals.
            nodeForChildren = rootNode.AddChild(New GLAccountNode(True, True, "Total Liabilities and Capital", "TotalLiabilitiesAndCapital")) 'total liabilities and capital

            BalanceSheetTree.Add(rootNode)


            ' Converted to an array, so callers index the two roots as (0) and (1).
            Return BalanceSheetTree.ToArray
        End Function
        ''' <summary>
        ''' Same data flow as getData, but it returns the table for the tree builder instead of
        ''' adding it to the response. It reads request values from parms, not from the request
        ''' argument.
        ''' </summary>
        Private Function getData2(ByVal request As ASObject) As DataTable
            ' Platinum requests send comma-separated keys and use -1 where the procedure expects
            ' 0. They are rewritten in parms so the pipe split below works: "-1,5" becomes "0|5".
            If OverrideBlank(parms("IsPlatinum"), False) Then
                If OverrideBlank(parms("GLCompanyKeys")).Length > 0 Then
                    parms("GLCompanyKeys") = OverrideBlank(parms("GLCompanyKeys")).Replace(",", "|")
                    parms("GLCompanyKeys") = OverrideBlank(parms("GLCompanyKeys")).Replace("-1", "0")
                End If
                If OverrideBlank(parms("ClassKeys")).Length > 0 Then
                    parms("ClassKeys") = OverrideBlank(parms("ClassKeys")).Replace(",", "|")
                End If
            End If
            Dim strGLCompanyKeys As String = OverrideBlank(parms("GLCompanyKeys"), "")
            Dim strClassKeys As String = OverrideBlank(parms("ClassKeys"), "")
            Dim BalanceDate As String = OverrideBlank(parms("BalanceDate"))
            Dim ComparativeBalanceDate As String = OverrideBlank(parms("ComparativeBalanceDate"))
            Dim intCashBasis As Int16 = CInt(OverrideBlank(parms("CashBasis"), 0, ""))
            ' Comparison is switched on by RunMode 2 rather than by a ShowComparative flag.
            Dim CompareWithBalanceDate As Boolean = OverrideBlank(parms("RunMode"), 1, "") = 2
            ' When isGoogleLink is set, the comparative query is skipped even in RunMode 2, so
            ' CompareAmount and Difference keep the values from the single run.
            Dim IsGoogleLink As Boolean = CBool(OverrideBlank(parms("isGoogleLink"), 0, ""))
            Dim runInGLCHomeCurrency As Long = OverrideBlank(parms("RunInGLCHomeCurrency"), 0, "")
            Dim revalueRates As Array = parms("RevalueRates")
            Dim comparativeRevalueRates As Array = parms("ComparativeRevalueRates")
            d.AutoCloseConnection = False
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
            'populate classkeys
            If strClassKeys <> "" Then
                Dim arrClassKeys() As String = strClassKeys.Split("|")
                Dim lngClassKey As Long
                For i As Integer = 0 To arrClassKeys.Length - 1
                    lngClassKey = OverrideBlank(arrClassKeys(i), 0, "")
                    If lngClassKey >= 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & lngClassKey.ToString & ")", True)
                    End If
                Next
            End If

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
            'populate glcompanykeys
            If strGLCompanyKeys <> "" Then
                Dim arrGLCompanyKeys() As String = strGLCompanyKeys.Split("|")
                Dim lngGLCompany As Long
                For i As Integer = 0 To arrGLCompanyKeys.Length - 1
                    lngGLCompany = OverrideBlank(arrGLCompanyKeys(i), 0, "")
                    If lngGLCompany >= 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & lngGLCompany.ToString & ")", True)
                    End If
                Next
            End If
            'create currencykeys table
            Dim sql As String = "create table #revaluerate (CurrencyID varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)

            GenerateRevalueRates(revalueRates)
            d.RemoveParameters(False)
            d.AddParameter("@CompanyKey", companyKey, 0, 0)
            d.AddParameter("@BalanceDate", BalanceDate, 0, 0)
            d.AddParameter("@CashBasis", intCashBasis, 0, 0)
            d.AddParameter("@UserKey", userKey, 0, 0)
            d.AddParameter("@RunInGLCHomeCurrency", runInGLCHomeCurrency, 0, 0)
            dt = d.ExecuteDataTable("spRptBalanceSheet")

            ' A one-element key array, matching each row to its comparative row by GLAccountKey
            ' through Rows.Find.
            If Not IsGoogleLink And CompareWithBalanceDate Then
                Dim keys(0) As DataColumn
                keys(0) = dt.Columns("GLAccountKey")
                dt.PrimaryKey = keys
                GenerateRevalueRates(comparativeRevalueRates)
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@BalanceDate", ComparativeBalanceDate, 0, 0)
                d.AddParameter("@CashBasis", intCashBasis, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@RunInGLCHomeCurrency", runInGLCHomeCurrency, 0, 0)
                Dim comparativeData As DataTable = d.ExecuteDataTable("spRptBalanceSheet")
                Dim comparativeKeys(0) As DataColumn
                comparativeKeys(0) = comparativeData.Columns("GLAccountKey")
                comparativeData.PrimaryKey = comparativeKeys
                Try
                    For Each acct As DataRow In dt.Rows
                        Dim row As DataRow = comparativeData.Rows.Find(acct("GLAccountKey"))
                        If row IsNot Nothing Then
                            ' Add comparative amount and account balance difference to the original row
                            Dim current As Decimal = acct("Amount")
                            Dim past As Decimal = row("Amount")
                            acct("CompareAmount") = past
                            acct("Difference") = current - past
                        End If
                    Next
                Catch ex As Exception
                    Debug.Print(ex.Message)
                End Try
                dt.AcceptChanges()
            End If

            ' The connection is left open here, so the caller can keep using the same session and
            ' its temp tables.
            Return dt

        End Function
        ''' <summary>
        ''' Runs the balance sheet once per date in StartDateList. It returns an object that maps
        ''' each date string to its result table. Unlike the pipe-separated lists elsewhere, class
        ''' and GL company keys are split on commas here.
        ''' </summary>
        Private Function getDataMonthly2(ByVal request As ASObject) As ASObject
            ' The dates are used as balance dates, so each is the end of its month column.
            Dim EndDateList As String = OverrideBlank(parms("StartDateList"))
            Dim strGLCompanyKeys As String = OverrideBlank(parms("GLCompanyKeys"), "")
            Dim strClassKeys As String = OverrideBlank(parms("ClassKeys"), "")
            Dim intCashBasis As Int16 = CInt(OverrideBlank(parms("CashBasis"), 0, ""))
            Dim revalueRates As Array = parms("RevalueRates")
            Dim yearlyRevalueRates As Array = parms("YearlyRevalueRates")
            Dim runInGLCHomeCurrency As Long = OverrideBlank(parms("RunInGLCHomeCurrency"), 0, "")

            Dim transactions As New ASObject()
            Dim IsGoogleLink As Boolean = CBool(OverrideBlank(parms("isGoogleLink"), 0, ""))
            d.AutoCloseConnection = False
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
            'populate classkeys
            If strClassKeys <> "" Then
                ' Comma-separated keys, and negative values are replaced by 0 rather than skipped:
                ' "-1,4" inserts 0 and 4.
                Dim arrClassKeys() As String = strClassKeys.Split(",")
                Dim lngClassKey As Long
                For i As Integer = 0 To arrClassKeys.Length - 1
                    lngClassKey = OverrideBlank(arrClassKeys(i), 0, "")
                    If lngClassKey < 0 Then lngClassKey = 0
                    d.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & lngClassKey.ToString & ")", True)
                Next
            End If

            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
            'populate glcompanykeys
            If strGLCompanyKeys <> "" Then
                Dim arrGLCompanyKeys() As String = strGLCompanyKeys.Split(",")
                Dim lngGLCompany As Long
                For i As Integer = 0 To arrGLCompanyKeys.Length - 1
                    lngGLCompany = OverrideBlank(arrGLCompanyKeys(i), 0, "")
                    If lngGLCompany < 0 Then lngGLCompany = 0
                    d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & lngGLCompany.ToString & ")", True)
                Next
            End If

            'create currencykeys table
            Dim sql As String = "create table #revaluerate (CurrencyID varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sql, True)

            ' The position in the list picks the month of the yearly rates: the first date uses
            ' Rate1 and the twelfth uses Rate12.
            Dim arrEndDates() As String = EndDateList.Split(",")
            For i As Integer = 0 To arrEndDates.Length - 1
                Dim EndDate As String = arrEndDates(i)
                ' Reloads #revaluerate with that month's current rates before each procedure call.
                GenerateRevalueRatesYearly(yearlyRevalueRates, i + 1)
                d.RemoveParameters(False)
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
                d.AddParameter("@BalanceDate", EndDate, 0, 0)
                d.AddParameter("@CashBasis", intCashBasis, 0, 0)
                d.AddParameter("@UserKey", userKey, 0, 0)
                d.AddParameter("@RunInGLCHomeCurrency", runInGLCHomeCurrency, 0, 0)
                dt = d.ExecuteDataTable("spRptBalanceSheet")

                If d.Populated Then
                    ' Only populated results are stored. A date without a table makes the later
                    ' lookup in getBalanceSheetTree fail.
                    transactions.Add(EndDate, dt)
                End If
            Next
            d.AutoCloseConnection = True
            Return transactions
        End Function
        ''' <summary>
        ''' Depth-first search starting at one node. It checks the node itself first, then hands its
        ''' children to the array overload, so the first match in pre-order is returned.
        ''' </summary>
        Private Function getGLAccountNode(ByVal node As GLAccountNode, ByVal Entity As String, ByVal Value As Object) As GLAccountNode
            ' The comparison is made on whatever the node holds under that key, e.g. "group"
            ' against a MinorGroup number, or "glAccountKey" against a parent key.
            If node(Entity) = Value Then Return node
            If node.children.Length > 0 Then
                Dim tmp As GLAccountNode = getGLAccountNode(node.children, Entity, Value)
                If tmp IsNot Nothing Then
                    Return tmp
                End If
            End If
            Return Nothing
        End Function
        ''' <summary>
        ''' Searches a list of nodes and their descendants in order and returns the first match, or
        ''' Nothing. Each node's children must not be Nothing, because Length is read without a
        ''' check.
        ''' </summary>
        Private Function getGLAccountNode(ByRef GLAccounts As Array, ByVal Entity As String, ByVal Value As Object) As GLAccountNode
            For Each node As GLAccountNode In GLAccounts
                If node(Entity) = Value Then Return node
                If node.children.Length > 0 Then
                    Dim tmp As GLAccountNode = getGLAccountNode(node.children, Entity, Value)
                    If tmp IsNot Nothing Then
                        Return tmp
                    End If
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Prunes the children of node in place, then recurses into the children that remain.
        ''' Category and total nodes are never removed here, only recursed into. Parent accounts may
        ''' be collapsed into one line (HideSub) or removed. Plain accounts are removed when hidden
        ''' by HideZero or when they are inactive and zero.
        ''' </summary>
        Private Sub hideNodes(ByVal node As GLAccountNode, ByVal myParemeters As ASObject)
            Dim i As Integer = 0
            Dim tempNode As GLAccountNode
            Dim shouldRemove As Boolean = False
            Dim needToExit As Boolean = False
            If node.children IsNot Nothing Then
                ' Length is read again on each pass, because RemoveChild shortens the array while
                ' the loop runs.
                While (i < node.children.Length)
                    needToExit = False
                    shouldRemove = False
                    tempNode = node.children(i)                     'the object that will either be removed or hidden

                    ' Category and total nodes skip every removal test below, but are still
                    ' recursed into.
                    If Not tempNode.Category Then                         'hide zero on category just removes the empty category node
                        If Not tempNode.Total Then                         'hide zero on total just removes the empty total node
                            If tempNode.Parent Then
                                ' HideSub collapses a parent account: its sub-accounts are
                                ' dropped, and it shows their rolled-up totals as its own amounts.
                                ' A parent whose sub-accounts sum to 400 now and 300 before shows
                                ' amount 400, CompareAmount 300 and Difference 100.
                                If myParemeters("HideSub") Then
                                    If tempNode.children IsNot Nothing Then
                                        tempNode.RemoveAllChildren()
                                        tempNode("amount") = tempNode("parentTotalamount")
                                        tempNode("CompareAmount") = tempNode("parentTotalCompareAmount")
                                        tempNode("Difference") = tempNode("parentTotalamount") - tempNode("parentTotalCompareAmount")
                                        tempNode.Bold = False
                                    End If
                                End If
                                ' With HideZero, a parent is removed only when no child reported a
                                ' non-zero total (hasAmounts) and both rolled-up totals are 0.
                                If myParemeters("HideZero") Then
                                    shouldRemove = True
                                    If tempNode("hasAmounts") Then
                                        shouldRemove = False
                                    End If
                                    If tempNode("parentTotalamount") <> 0 Or tempNode("parentTotalCompareAmount") <> 0 Then
                                        shouldRemove = False
                                    End If

                                    If shouldRemove Then
                                        node.RemoveChild(tempNode)
                                        needToExit = True
                                    End If
                                Else
                                    ' Without HideZero, an inactive parent is removed only when
                                    ' both rolled-up totals are 0. Active parents always stay.
                                    If tempNode.Active = False Then
                                        shouldRemove = True
                                        If tempNode("parentTotalamount") <> 0 Or tempNode("parentTotalCompareAmount") <> 0 Then
                                            shouldRemove = False
                                        End If
                                        If shouldRemove Then
                                            node.RemoveChild(tempNode)
                                            needToExit = True
                                        End If
                                    End If
                                End If
                            Else
                                ' A plain account is removed under HideZero when both its amount
                                ' and CompareAmount are 0.
                                If myParemeters("HideZero") Then
                                    shouldRemove = True
                                    If tempNode("amount") <> 0 Or tempNode("CompareAmount") <> 0 Then
                                        shouldRemove = False
                                    End If
                                    If shouldRemove Then
                                        node.RemoveChild(tempNode)
                                        needToExit = True
                                    End If
                                Else
                                    ' Without HideZero, only an inactive account whose amount and
                                    ' CompareAmount are both 0 is removed.
                                    If tempNode.Active = False Then
                                        shouldRemove = True
                                        If tempNode("amount") <> 0 Or tempNode("CompareAmount") <> 0 Then
                                            shouldRemove = False
                                        End If
                                    End If
                                    If shouldRemove Then
                                        node.RemoveChild(tempNode)
                                        needToExit = True
                                    End If
                                End If

                            End If
                        End If
                    End If

                    ' After a removal the scan restarts from the first child, because the indexes
                    ' have shifted. Recursion into a child happens only on a pass where nothing
                    ' was removed.
                    If needToExit Then
                        i = 0
                    Else
                        hideNodes(tempNode, myParemeters)
                        i = i + 1
                    End If
                End While
                'protects against leftover totals that have either been converted to amounts
                'or hidden due to hide zeroes and have no siblings
                If node.children.Length = 1 Then
                    ' A category left with nothing but its total line is reduced to one line: its
                    ' amount is taken from categoryTotal (0 when blank), and the total child is
                    ' dropped.
                    If node.children(0)("total") = True Then
                        node("amount") = OverrideBlank(node("categoryTotal"), CDbl(0), "", 2)
                        node.RemoveAllChildren()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Twelve-month version of hideNodes. Each test looks at columns 1 to 12, and a node is
        ''' kept when any month is non-zero.
        ''' </summary>
        Private Sub hideMonthlyNodes(ByVal node As GLAccountNode, ByVal myParameters As ASObject)
            Dim i As Integer = 0
            Dim tempNode As GLAccountNode
            Dim shouldRemove As Boolean = False
            Dim needToExit As Boolean = False
            If node.children IsNot Nothing Then
                While (i < node.children.Length)
                    needToExit = False
                    shouldRemove = False
                    tempNode = node.children(i)                     'the object that will either be removed or hidden

                    If Not tempNode.Category Then                         'hide zero on category just removes the empty category node
                        If Not tempNode.Total Then                         'hide zero on total just removes the empty total node
                            If tempNode.Parent Then
                                If myParameters("HideSub") Then
                                    If tempNode.children IsNot Nothing Then
                                        tempNode.RemoveAllChildren()
                                        ' A collapsed parent copies each month's rolled-up total
                                        ' into its own amount1 to amount12.
                                        For i2 As Integer = 1 To 12
                                            tempNode("amount" + i2.ToString) = tempNode("parentTotal" + i2.ToString)
                                        Next
                                        tempNode.Bold = False
                                    End If
                                End If
                                If myParameters("HideZero") Then
                                    shouldRemove = True
                                    ' hasAmounts does not depend on the month, so it ends the loop
                                    ' on the first pass whenever it is set. Otherwise the loop
                                    ' looks for any non-zero parentTotal1 to parentTotal12.
                                    For i2 As Integer = 1 To 12
                                        If tempNode("hasAmounts") Then
                                            shouldRemove = False
                                            Exit For
                                        End If
                                        ' One non-zero month is enough to keep the parent: totals
                                        ' of 0 in every month but 50 in month 7 keep it.
                                        If tempNode("parentTotal" + i2.ToString) <> 0 Then
                                            shouldRemove = False
                                            Exit For
                                        End If
                                    Next
                                    If shouldRemove Then
                                        node.RemoveChild(tempNode)
                                        needToExit = True
                                    End If
                                Else
                                    If tempNode.Active = False Then
                                        shouldRemove = True
                                        For i2 As Integer = 1 To 12
                                            If tempNode("parentTotal" + i2.ToString) <> 0 Then
                                                shouldRemove = False
                                                Exit For
                                            End If
                                        Next
                                        If shouldRemove Then
                                            node.RemoveChild(tempNode)
                                            needToExit = True
                                        End If
                                    End If
                                End If
                            Else
                                If myParameters("HideZero") Then
                                    shouldRemove = True
                                    For i2 As Integer = 1 To 12
                                        If tempNode("amount" + i2.ToString) <> 0 Then
                                            shouldRemove = False
                                            Exit For
                                        End If
                                    Next
                                    If shouldRemove Then
                                        node.RemoveChild(tempNode)
                                        needToExit = True
                                    End If
                                Else
                                    If tempNode.Active = False Then
                                        shouldRemove = True
                                        For i2 As Integer = 1 To 12
                                            If tempNode("amount" + i2.ToString) <> 0 Then
                                                shouldRemove = False
                                                Exit For
                                            End If
                                        Next
                                        If shouldRemove Then
                                            node.RemoveChild(tempNode)
                                            needToExit = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                    If needToExit Then
                        i = 0
                    Else
                        hideMonthlyNodes(tempNode, myParameters)
                        i = i + 1
                    End If
                End While
                'protects against leftover totals that have either been converted to amounts
                'or hidden due to hide zeroes and have no siblings
                If node.children.Length = 1 Then
                    ' As in hideNodes, a lone total child is collapsed into its category, which
                    ' also takes categoryPct as pct (0 when blank).
                    If node.children(0)("total") = True Then
                        node("amount") = OverrideBlank(node("categoryTotal"), CDbl(0), "", 2)
                        node("pct") = OverrideBlank(node("categoryPct"), CDbl(0), "", 2)
                        node.RemoveAllChildren()
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' Rolls totals for the field fldName up one subtree and returns the subtree's value. A
        ''' leaf returns its own fldName value. A node with children returns the sum of its
        ''' non-total children. A total child receives the running sum of the siblings visited
        ''' before it. A Parent account also stores its sum as parentTotal followed by fldName.
        ''' </summary>
        Private Function setGLAccountNodeTotals(ByRef node As GLAccountNode, ByVal fldName As String) As Double
            Dim CurrentTotal As Double = 0
            Dim ChildTotal As Double = 0
            Dim categoryTotal As Boolean = False
            Dim num As Integer = 0
            If node.children.Length > 0 Then
                For Each child As GLAccountNode In node.children
                    ' The total child gets the sum of the siblings visited so far. It holds the
                    ' full category sum only when it comes after them: with siblings 100 and 50
                    ' before it, the total becomes 150, and so does categoryTotal for this field.
                    If child.Total Then
                        categoryTotal = True
                        ' Written into the total node under the same field name, e.g. amount or
                        ' CompareAmount.
                        child(fldName) = CurrentTotal
                        node("categoryTotal" + fldName) = CurrentTotal
                    Else
                        ' hasAmounts is set on the node when any non-total child returns non-zero,
                        ' which hideNodes uses to keep the node.
                        ChildTotal = setGLAccountNodeTotals(child, fldName)
                        If ChildTotal <> 0 Then
                            node("hasAmounts") = True
                        End If
                        CurrentTotal += ChildTotal
                    End If
                Next
            End If
            ' A parent account's own fldName value is not added. Its result is the sum of its
            ' sub-accounts, also saved as parentTotal plus the field name for the pruning step.
            If node.Parent Then
                node("parentTotal" + fldName) = CurrentTotal
            Else
                ' A plain account without a total line returns its own value. A blank value counts
                ' as 0.
                If Not categoryTotal Then
                    Return OverrideBlank(node(fldName), CDbl(0), "", 2)
                End If
            End If
            Return CurrentTotal
        End Function

        ''' <summary>
        ''' Same rollup as the String overload, for one month column. Column 3 reads and writes
        ''' amount3, categoryTotal3 and parentTotal3. A column of 0 or less uses the unsuffixed
        ''' names.
        ''' </summary>
        Private Function setGLAccountNodeTotals(ByRef GLAccountNode As GLAccountNode, ByVal Column As Integer) As Double
            Dim CurrentTotal As Double = 0
            Dim ChildTotal As Double = 0
            Dim categoryTotal As Boolean = False
            Dim strColumnNumber As String
            ' A positive column gives its number as suffix. Otherwise the plain amount,
            ' categoryTotal and parentTotal names are used.
            If Column > 0 Then
                strColumnNumber = Column.ToString
            Else
                strColumnNumber = String.Empty
            End If

            If GLAccountNode.children.Length > 0 Then
                For Each child As GLAccountNode In GLAccountNode.children
                    If child.Total Then
                        categoryTotal = True
                        child("amount" & strColumnNumber) = CurrentTotal
                        GLAccountNode("categoryTotal" + strColumnNumber) = CurrentTotal
                    Else
                        ChildTotal = setGLAccountNodeTotals(child, Column)
                        If ChildTotal <> 0 Then
                            GLAccountNode("hasAmounts") = True
                        End If
                        CurrentTotal += ChildTotal
                    End If
                Next
            End If
            ' Monthly parent totals are stored under parentTotal plus the column number, which
            ' hideMonthlyNodes reads.
            If GLAccountNode.Parent Then
                GLAccountNode("parentTotal" & strColumnNumber) = CurrentTotal
            Else
                If Not categoryTotal Then
                    Return OverrideBlank(GLAccountNode("amount" & strColumnNumber), CDbl(0), "", 2)
                End If
            End If
            Return CurrentTotal
        End Function
        ''' <summary>
        ''' Sets one value on the first node whose Entity equals EntityKey. It does nothing when no
        ''' node matches.
        ''' </summary>
        Private Sub setGLAccountNodeValue(ByRef GLAccounts As Array, ByVal Entity As String, ByVal EntityKey As Object, ByVal ValueKey As String, ByVal Value As Object)
            Dim node As GLAccountNode = getGLAccountNode(GLAccounts, Entity, EntityKey)
            If node IsNot Nothing Then
                node(ValueKey) = Value
            End If
        End Sub

        ''' <summary>
        ''' Rolls up each of the six groups through setGLAccountNodeTotals, then writes the combined
        ''' figures onto the nodes with the fixed ids. It relies on the child positions that
        ''' getBalanceSheetTreeStructure creates.
        ''' </summary>
        Private Sub treeCalculateTotals(ByRef BalanceSheet As Array, ByVal fldName As String)

            ' With current 1000, fixed 500 and other 250, totalAssets is 1750. That value goes to
            ' TotalAssets, and to categoryTotal on the Assets root.
            Dim currentAssets As Double = setGLAccountNodeTotals(BalanceSheet(0).children(0), fldName)
            Dim fixedAssets As Double = setGLAccountNodeTotals(BalanceSheet(0).children(1), fldName)
            Dim otherAssets As Double = setGLAccountNodeTotals(BalanceSheet(0).children(2), fldName)
            Dim totalAssets As Double = currentAssets + fixedAssets + otherAssets

            ' Both liability groups sit one level down, under the Liabilities header.
            Dim currentLiabilities As Double = setGLAccountNodeTotals(BalanceSheet(1).children(0).children(0), fldName)
            Dim longTermLiabilities As Double = setGLAccountNodeTotals(BalanceSheet(1).children(0).children(1), fldName)
            Dim totalLiabilities As Double = currentLiabilities + longTermLiabilities

            Dim capital As Double = setGLAccountNodeTotals(BalanceSheet(1).children(1), fldName)

            ' TotalCurrentAssets already got this value from the rollup. It is written again here
            ' by id.
            setGLAccountNodeValue(BalanceSheet, "id", "TotalCurrentAssets", fldName, currentAssets)
            setGLAccountNodeValue(BalanceSheet, "id", "TotalAssets", fldName, totalAssets)
            setGLAccountNodeValue(BalanceSheet, "id", "Assets", "categoryTotal" + fldName, totalAssets)

            setGLAccountNodeValue(BalanceSheet, "id", "Liabilities", fldName, totalLiabilities)
            setGLAccountNodeValue(BalanceSheet, "id", "LiabilitiesHeader", "categoryTotal" + fldName, totalLiabilities)
            setGLAccountNodeValue(BalanceSheet, "id", "TotalLiabilitiesAndCapital", fldName, totalLiabilities + capital)
            setGLAccountNodeValue(BalanceSheet, "id", "LiabilitiesAndCapitalHeader", "categoryTotal" + fldName, totalLiabilities + capital)

        End Sub
        ''' <summary>
        ''' Month-column version of treeCalculateTotals. It writes amount plus the column number on
        ''' the total nodes, and categoryTotal plus the column number on the headers.
        ''' </summary>
        Private Sub treeCalculateTotals(ByRef BalanceSheet As Array, ByVal column As Integer)

            Dim currentAssets As Double = setGLAccountNodeTotals(BalanceSheet(0).children(0), column)
            Dim fixedAssets As Double = setGLAccountNodeTotals(BalanceSheet(0).children(1), column)
            Dim otherAssets As Double = setGLAccountNodeTotals(BalanceSheet(0).children(2), column)
            Dim totalAssets As Double = currentAssets + fixedAssets + otherAssets

            Dim currentLiabilities As Double = setGLAccountNodeTotals(BalanceSheet(1).children(0).children(0), column)
            Dim longTermLiabilities As Double = setGLAccountNodeTotals(BalanceSheet(1).children(0).children(1), column)
            Dim totalLiabilities As Double = currentLiabilities + longTermLiabilities

            Dim capital As Double = setGLAccountNodeTotals(BalanceSheet(1).children(1), column)

            ' Uses the same suffix rule as the Integer setGLAccountNodeTotals, so the names
            ' written here match the ones it wrote.
            Dim strColumnNumber As String
            If column > 0 Then
                strColumnNumber = column.ToString
            Else
                strColumnNumber = String.Empty
            End If

            setGLAccountNodeValue(BalanceSheet, "id", "TotalCurrentAssets", "amount" & strColumnNumber, currentAssets)
            setGLAccountNodeValue(BalanceSheet, "id", "TotalAssets", "amount" & strColumnNumber, totalAssets)
            setGLAccountNodeValue(BalanceSheet, "id", "Assets", "categoryTotal" & strColumnNumber, totalAssets)

            setGLAccountNodeValue(BalanceSheet, "id", "Liabilities", "amount" & strColumnNumber, totalLiabilities)
            setGLAccountNodeValue(BalanceSheet, "id", "LiabilitiesHeader", "categoryTotal" & strColumnNumber, totalLiabilities)
            ' This version also stores the liabilities sum as the categoryTotal of the Total
            ' Liabilities node, next to its amount.
            setGLAccountNodeValue(BalanceSheet, "id", "Liabilities", "categoryTotal" & strColumnNumber, totalLiabilities)
            setGLAccountNodeValue(BalanceSheet, "id", "TotalLiabilitiesAndCapital", "amount" & strColumnNumber, totalLiabilities + capital)
            setGLAccountNodeValue(BalanceSheet, "id", "LiabilitiesAndCapitalHeader", "categoryTotal" & strColumnNumber, totalLiabilities + capital)

        End Sub

    End Class
End Namespace
