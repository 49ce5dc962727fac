' Serves a corporate profit-and-loss report to a client. Public entry points read request
' parameters, call private workers that query the database, and wrap the resulting tables in the
' response. Actuals come from one of two stored procedures, chosen by accrual versus cash basis.
' Budgets come either from a SQL statement built in code or from a separate stored procedure.
' Filter keys arrive as pipe- or comma-separated lists and are first loaded into session temp
' tables, so the shared db connection must stay open (AutoCloseConnection False) until the
' procedure has run and be set back to True afterwards.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Data

Namespace Reports.StandardReports
Partial Public Class FinancialCorporatePL

  Inherits GALTEVIO.Reports.Framework.StandardReportBase
  ''' <summary>
  ''' Shared data-access object for every method here. Parameter lists and the connection-closing
  ''' setting live on it, so each call clears parameters with RemoveParameters before adding its
  ''' own.
  ''' </summary>
  Private db As GALTEVIO.Framework.DAL = d

  ''' <summary>
  ''' Entry point for one period of actuals. If initRequest fails, the response is returned as it
  ''' stands without any query. Otherwise parameters are read with defaults (RunMode 1, columnNumber
  ''' -1, both basis flags True) and the private overload does the work.
  ''' </summary>
  Public Function getData(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response
    Dim RunMode As Integer = CInt(OverrideBlank(parms("RunMode"), 1, ""))
    Dim GLCompanyKeys As String = OverrideBlank(parms("GLCompanyKeys"), "")
    Dim OfficeKeys As String = OverrideBlank(parms("OfficeKeys"), "")
    Dim ClassKeys As String = OverrideBlank(parms("ClassKeys"), "")
    Dim DepartmentKeys As String = OverrideBlank(parms("DepartmentKeys"), "")
    Dim StartDate As String = OverrideBlank(parms("StartDate"))
    Dim EndDate As String = OverrideBlank(parms("EndDate"))
    Dim AccrualBasis As Boolean = OverrideBlank(parms("AccrualBasis"), True, "")
    Dim CashBasisLegacy As Boolean = OverrideBlank(parms("CashBasisLegacy"), True, "")
    ' Taken with no default; Nothing here skips loading revaluation rates.
    Dim RevalueRates As Array = parms.Item("RevalueRates")

    ' -1 means a single-column report; 0 or more tags the table and the count with a one-based
    ' suffix.
    Dim columnNumber As Integer = CInt(OverrideBlank(parms("columnNumber"), -1, ""))
    Dim includeTranCount As Boolean = OverrideBlank(parms("includeTranCount"), False, "")
    Dim runInGLCHomeCurrency As Long = OverrideBlank(parms("RunInGLCHomeCurrency"), 0L, "")

    dt = getData(RunMode, GLCompanyKeys, OfficeKeys, ClassKeys, DepartmentKeys, StartDate, EndDate, AccrualBasis, CashBasisLegacy _
                 , columnNumber, includeTranCount, RevalueRates, runInGLCHomeCurrency)
    ' Example: columnNumber 2 names the table Transactions3, matching the TranCount3 key set by
    ' the worker; -1 gives plain Transactions.
    If columnNumber >= 0 Then
      addTable(dt, "Transactions" & (columnNumber + 1).ToString, "")
    Else
      addTable(dt, "Transactions", "")
    End If
    Return setResponse()
  End Function

  ''' <summary>
  ''' Loads the filter keys and revaluation rates into temp tables on the open session, optionally
  ''' runs a count-only pass, then runs the full actuals procedure and returns its table.
  ''' </summary>
  Private Function getData(ByVal runMode As Integer, ByVal glCompanyKeys As String, ByVal officeKeys As String, ByVal classKeys As String _
                           , ByVal departmentKeys As String, ByVal StartDate As String, ByVal EndDate As String _
                           , ByVal AccrualBasis As Boolean, ByVal CashBasisLegacy As Boolean _
                           , ByVal columnNumber As Integer, ByVal includeTranCount As Boolean _
                           , ByVal revalueRates As Array, ByVal runInGLCHomeCurrency As Integer) As DataTable
    ' Keeps the connection open across the calls below; local temp tables exist only for the
    ' session that created them, so closing between calls would drop them before the procedure
    ' runs.
    db.AutoCloseConnection = False
    db.RemoveParameters(False)
    db.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
    ' Keys are accepted with pipe or comma separators. Example: "5|-1|7" becomes "5,-1,7"; 5 and 7
    ' are inserted and -1 is skipped by the non-negative check. An empty list leaves the temp
    ' table empty.
    If ClassKeys <> "" Then
      ClassKeys = ClassKeys.Replace("|", ",")
      Dim sClassKeys As String() = ClassKeys.Split(","c)
      For i As Integer = 0 To sClassKeys.Length - 1
        Dim classKey As Long = OverrideBlank(sClassKeys(i), 0L, "")
        If classKey >= 0 Then
          db.RemoveParameters(False)
          db.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & classKey.ToString & ")", True)
        End If
      Next
    End If
    db.RemoveParameters(False)
    db.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
    ' Same parsing and non-negative filter as the class keys.
    If GLCompanyKeys <> "" Then
      GLCompanyKeys = GLCompanyKeys.Replace("|", ",")
      Dim sKeys As String() = GLCompanyKeys.Split(","c)
      For i As Integer = 0 To sKeys.Length - 1
        Dim KeyNum As Long = OverrideBlank(sKeys(i), 0L, "")
        If KeyNum >= 0 Then
          db.RemoveParameters(False)
          db.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & KeyNum.ToString & ")", True)
        End If
      Next
    End If
    db.RemoveParameters(False)
    db.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)
    If OfficeKeys <> "" Then
      OfficeKeys = OfficeKeys.Replace("|", ",")
      Dim sOfficeKeys As String() = OfficeKeys.Split(","c)
      For i As Integer = 0 To sOfficeKeys.Length - 1
        Dim OfficeKey As Long = OverrideBlank(sOfficeKeys(i), 0L, "")
        If OfficeKey >= 0 Then
          db.RemoveParameters(False)
          db.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & OfficeKey.ToString & ")", True)
        End If
      Next
    End If
    db.RemoveParameters(False)
    db.ExecNonQuery(CommandType.Text, "CREATE TABLE #DepartmentKeys (DepartmentKey int NULL)", True)
    If DepartmentKeys <> "" Then
      DepartmentKeys = DepartmentKeys.Replace("|", ",")
      Dim sDepartmentKeys As String() = DepartmentKeys.Split(","c)
      For i As Integer = 0 To sDepartmentKeys.Length - 1
        Dim DepartmentKey As Long = OverrideBlank(sDepartmentKeys(i), 0L, "")
        If DepartmentKey >= 0 Then
          db.RemoveParameters(False)
          db.ExecNonQuery(CommandType.Text, "INSERT #DepartmentKeys (DepartmentKey) VALUES (" & DepartmentKey.ToString & ")", True)
        End If
      Next
    End If

    '21877 creating #revaluerate temp table for multiple currency functionality
    Dim sql As String = "IF OBJECT_ID('tempdb..#revaluerate') IS NULL CREATE TABLE #revaluerate (CurrencyID varchar(30) NULL, PreviousRate decimal(24,7) NULL, CurrentRate decimal(24,7) NULL) "
    ' The create is guarded by an OBJECT_ID check, so a #revaluerate table already on this session
    ' is reused instead of raising a duplicate-object error.
    db.RemoveParameters(False)
    db.ExecNonQuery(CommandType.Text, sql, True)
    ' Rates are loaded only when RunMode is 1 and a rate array was supplied; the table is
    ' truncated first so rows from an earlier run on the same session don't mix in.
    If Not (RevalueRates Is Nothing) And runMode = 1 Then
      sql = "TRUNCATE TABLE #revaluerate "
      db.RemoveParameters(False)
      db.ExecNonQuery(CommandType.Text, sql, True)
      For Each row In RevalueRates
        ' A missing rate defaults to 1.0.
        Dim previousRate As Double = OverrideBlank(row("PreviousRate"), 1.0, "", 7)
        Dim currentRate As Double = OverrideBlank(row("CurrentRate"), 1.0, "", 7)
        Dim CurrencyID As String = OverrideBlank(row("CurrencyID"), "")
        sql = "INSERT #revaluerate (CurrencyID , PreviousRate, CurrentRate) VALUES ( "
        ' Single quotes in the currency ID are doubled so the value stays one SQL string literal.
        sql &= "'" & Replace(CurrencyID, "'", "''") & "'"
        ' Invariant culture keeps the decimal point a period whatever the server culture, e.g.
        ' 1.25 rather than 1,25, which SQL would read as two values.
        sql &= ", " & previousRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
        sql &= ", " & currentRate.ToString(System.Globalization.CultureInfo.InvariantCulture)
        sql = sql & ")"
        db.RemoveParameters(False)
        db.ExecNonQuery(CommandType.Text, sql, True)
      Next
    End If

    ' Count-only pass: the same procedure is called with @TranCountOnly 1 and the Amount of every
    ' returned row is summed. Accrual runs pass the home-currency flag; cash runs pass the legacy
    ' flag instead.
    If includeTranCount Then
      db.RemoveParameters(False)
      db.AddParameter("@CompanyKey", companyKey, 0, 0)
      db.AddParameter("@StartDate", StartDate, 0, 0)
      db.AddParameter("@EndDate", EndDate, 0, 0)
      db.AddParameter("@UserKey", userKey, 0, 0)
      db.AddParameter("@TranCountOnly", 1L, 0, 0)
      If AccrualBasis Then
        db.AddParameter("@RunInGLCHomeCurrency", CLng(runInGLCHomeCurrency), 0, 0)
        dt = db.ExecuteDataTable("spRptCorpPLAccrual")
      Else
        db.AddParameter("@CashBasisLegacy", CashBasisLegacy, 0, 0)
        dt = db.ExecuteDataTable("spRptCorpPLCash")
      End If
      Dim TranCount As Long = 0
      ' Rows are read only when db.Populated is true, and a null Amount counts as 0. Example: rows
      ' with Amount 4, null and 6 give TranCount 10.
      If db.Populated Then
        For Each dr As DataRow In dt.Rows
          TranCount += OverrideNull(dr("Amount"), 0L)
        Next
      End If
      ' The count is stored under the same one-based suffix that the caller uses for the table
      ' name.
      If columnNumber >= 0 Then
        response("TranCount" & (columnNumber + 1).ToString) = TranCount
      Else
        response("TranCount") = TranCount
      End If
      ' With no transactions the full query is skipped and the count-only table is returned; the
      ' connection flag has to be restored on this early exit as well.
      If TranCount = 0 Then
        db.AutoCloseConnection = True
        Return dt
      End If
    End If

    ' Full run without @TranCountOnly; parameters are cleared first because the count pass left
    ' its own on db.
    db.RemoveParameters(False)
    db.AddParameter("@CompanyKey", companyKey, 0, 0)
    db.AddParameter("@StartDate", StartDate, 0, 0)
    db.AddParameter("@EndDate", EndDate, 0, 0)
    db.AddParameter("@UserKey", userKey, 0, 0)
    If AccrualBasis Then
      db.AddParameter("@RunInGLCHomeCurrency", CLng(runInGLCHomeCurrency), 0, 0)
      dt = db.ExecuteDataTable("spRptCorpPLAccrual")
    Else
      db.AddParameter("@CashBasisLegacy", CashBasisLegacy, 0, 0)
      dt = db.ExecuteDataTable("spRptCorpPLCash")
    End If

    ' Restores automatic closing so later calls on db close the connection again.
    db.AutoCloseConnection = True
    Return dt

  End Function

  ''' <summary>
  ''' Entry point for budget figures. Month and GLBudgetKey default to 0, and the worker picks
  ''' between built SQL and a stored procedure based on LoadingBudgetYTD.
  ''' </summary>
  Public Function getBudget(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response
    Dim GLCompanyKeys As String = OverrideBlank(parms("GLCompanyKeys"), "")
    Dim OfficeKeys As String = OverrideBlank(parms("OfficeKeys"), "")
    Dim ClassKeys As String = OverrideBlank(parms("ClassKeys"), "")
    Dim DepartmentKeys As String = OverrideBlank(parms("DepartmentKeys"), "")
    Dim Month As Integer = OverrideBlank(parms("Month"), 0L, "")
    Dim GLBudgetKey As Long = OverrideBlank(parms("GLBudgetKey"), 0L, "")
    ' Read as a Short, then converted to the worker's Boolean parameter, where any nonzero value
    ' becomes True.
    Dim UseCashBasisAccountType As Short = OverrideBlank(parms("UseCashBasisAccountType"), 0L, "")
    Dim LoadingBudgetYTD As Boolean = OverrideBlank(parms("LoadingBudgetYTD"), False, "")
    dt = getBudget(GLCompanyKeys, OfficeKeys, ClassKeys, DepartmentKeys, Month, GLBudgetKey, UseCashBasisAccountType, LoadingBudgetYTD)
    addTable(dt, "Transactions", "")
    Return setResponse()
  End Function

  ''' <summary>
  ''' Two paths: year-to-date budgets are summed in a SQL statement built here; otherwise the filter
  ''' keys go into temp tables and spRptCorpPLBudget supplies the figures.
  ''' </summary>
  Private Function getBudget(ByVal glCompanyKeys As String, ByVal officeKeys As String, ByVal classKeys As String, ByVal departmentKeys As String _
                             , ByVal month As Integer, ByVal glBudgetKey As Long, ByVal useCashBasisAccountType As Boolean _
                             , ByVal loadingBudgetYTD As Boolean) As DataTable
    Dim hasZero As Boolean = False
    If loadingBudgetYTD Then
      ' Account types 40, 50, 51, 41 and 52 map to MinorGroup 1 to 5 in that order, which drives
      ' the sort at the end of the statement. A correlated subquery sums the budget detail for
      ' each account.
      Dim sql As String = "SELECT" & vbTab & "GLAccountKey, ISNULL(ParentAccountKey, 0) AS ParentAccountKey, DisplayOrder, DisplayLevel, Rollup, EBITDAAccount, " _
      & "Case AccountType WHEN 40 THEN 1 WHEN 50 THEN 2 WHEN 51 THEN 3 WHEN 41 THEN 4 WHEN 52 THEN 5  END AS MinorGroup, " _
      & "ISNULL( (SELECT" & vbTab & "SUM("
      ' Builds a sum of the month columns from Month1 up to month, or all twelve when month is -1.
      ' Example: month 3 gives ISNULL(bd.Month1, 0) + ISNULL(bd.Month2, 0) + ISNULL(bd.Month3, 0);
      ' the plus goes only between terms.
      For m As Object = 1 To IIf(month = -1, 12, month) Step 1
        sql &= "ISNULL(bd.Month" & m.ToString() & ", 0)"
        If m < IIf(month = -1, 12, month) Then
          sql = sql & " + "
        End If
      Next
      ' Only detail rows of the chosen budget are counted; the key is a Long, so it is
      ' concatenated as a number.
      sql = sql & ") FROM" & vbTab & "tGLBudgetDetail bd (nolock) WHERE bd.GLAccountKey = gl.GLAccountKey AND bd.GLBudgetKey = " & glBudgetKey.ToString
      If glCompanyKeys <> "" Then
        glCompanyKeys = glCompanyKeys.Replace("|", ",")
        ' Drops entries that don't parse as whole numbers before the list is placed in the IN
        ' clause.
        glCompanyKeys = ToNumericKeyList(glCompanyKeys)
        Dim glCompanyKeysArr As String() = glCompanyKeys.Split(","c)
        hasZero = False
        For i As Integer = 0 To glCompanyKeysArr.Length - 1
          If glCompanyKeysArr(i) = "0" Then
            hasZero = True
            Exit For
          End If
        Next
        ' A 0 in the list also selects detail rows with a null company (mapped to 0) and rows
        ' marked -1. Without 0, null rows map to 0 and fall outside the list. Example: "3|0" adds
        ' bd.GLCompanyKey = -1 OR ISNULL(bd.GLCompanyKey, 0) IN (3,0).
        If hasZero Then
          sql = sql & " AND ("
          sql = sql & " bd.GLCompanyKey = -1 OR "
          sql = sql & " ISNULL(bd.GLCompanyKey, 0) IN (" & glCompanyKeys & ")"
          sql = sql & " ) "
        Else
          sql = sql & " AND ("
          sql = sql & " ISNULL(bd.GLCompanyKey, 0) IN (" & glCompanyKeys & ")"
          sql = sql & " ) "
        End If
      Else
        ' With no company list, a user restricted by restrictToGLCompany sees only rows for
        ' companies in their access list, plus rows marked -1.
        If restrictToGLCompany() Then
          sql = sql & " AND ("
          sql = sql & " bd.GLCompanyKey = -1 OR "
          sql = sql & " ISNULL(bd.GLCompanyKey, 0) in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey.ToString & ")"
          sql = sql & " ) "
        End If
      End If
      If OfficeKeys <> "" Then
        OfficeKeys = OfficeKeys.Replace("|", ",")
        OfficeKeys = ToNumericKeyList(OfficeKeys)
        Dim sOfficeKeys As String() = OfficeKeys.Split(","c)
        hasZero = False
        For i As Integer = 0 To sOfficeKeys.Length - 1
          If sOfficeKeys(i) = "0" Then
            hasZero = True
            Exit For
          End If
        Next
        ' As with companies, a 0 key widens the match to rows whose office is null or -1.
        If hasZero Then
          sql = sql & " AND (ISNULL(bd.OfficeKey, -1) = -1 OR ISNULL(bd.OfficeKey, 0) IN (" & OfficeKeys & "))"
        Else
          sql = sql & " AND ISNULL(bd.OfficeKey, 0) IN (" & OfficeKeys & ")"
        End If
      End If
      If ClassKeys <> "" Then
        ClassKeys = ClassKeys.Replace("|", ",")
        ClassKeys = ToNumericKeyList(ClassKeys)
        Dim sClassKeys As String() = ClassKeys.Split(","c)
        hasZero = False
        For i As Integer = 0 To sClassKeys.Length - 1
          If sClassKeys(i) = "0" Then
            hasZero = True
            Exit For
          End If
        Next
        If hasZero Then
          ' Same 0-key rule as offices.
          sql = sql & " AND (ISNULL(bd.ClassKey, -1) = -1 OR ISNULL(bd.ClassKey, 0) IN (" & ClassKeys & "))"
        Else
          sql = sql & " AND ISNULL(bd.ClassKey, 0) IN (" & ClassKeys & ")"
        End If
      End If
      If DepartmentKeys <> "" Then
        DepartmentKeys = DepartmentKeys.Replace("|", ",")
        DepartmentKeys = ToNumericKeyList(DepartmentKeys)
        Dim sDepartmentKeys As String() = DepartmentKeys.Split(","c)
        hasZero = False
        For i As Integer = 0 To sDepartmentKeys.Length - 1
          If sDepartmentKeys(i) = "0" Then
            hasZero = True
            Exit For
          End If
        Next
        If hasZero Then
          ' Same 0-key rule as offices.
          sql = sql & " AND (ISNULL(bd.DepartmentKey, -1) = -1 OR ISNULL(bd.DepartmentKey, 0) IN (" & DepartmentKeys & "))"
        Else
          sql = sql & " AND ISNULL(bd.DepartmentKey, 0) IN (" & DepartmentKeys & ")"
        End If
      End If
      ' The outer ISNULL gives 0 for accounts with no matching detail rows, so every account of
      ' the listed types still appears.
      sql = sql & ") , 0) AS Amount "
      ' A nonzero flag reads accounts from the cash-basis view instead of the account table.
      If useCashBasisAccountType <> 0 Then
        sql = sql & " FROM" & vbTab & "vGLAccountCash gl (nolock)"
      Else
        sql = sql & " FROM" & vbTab & "tGLAccount gl (nolock)"
      End If
      sql = sql & " WHERE" & vbTab & "CompanyKey = " & companyKey.ToString _
      & " AND" & vbTab & vbTab & "AccountType IN (40, 41, 50, 51, 52) ORDER BY MinorGroup, DisplayOrder" & vbTab
      dt = db.ExecuteDataTable(CommandType.Text, sql)

    Else
      ' Non-year-to-date path: the same temp-table loading as the actuals worker, kept on one open
      ' connection until the procedure has run.
      db.AutoCloseConnection = False
      db.RemoveParameters(False)
      db.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
      If ClassKeys <> "" Then
        ClassKeys = ClassKeys.Replace("|", ",")
        Dim sClassKeys As String() = ClassKeys.Split(","c)
        For i As Integer = 0 To sClassKeys.Length - 1
          Dim ClassKey As Long = OverrideBlank(sClassKeys(i), 0L, "")
          If ClassKey >= 0 Then
            db.RemoveParameters(False)
            db.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & ClassKey.ToString & ")", True)
          End If
        Next
      End If
      db.RemoveParameters(False)
      db.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
      If glCompanyKeys <> "" Then
        glCompanyKeys = glCompanyKeys.Replace("|", ",")
        Dim sKeys As String() = glCompanyKeys.Split(","c)
        For i As Integer = 0 To sKeys.Length - 1
          Dim KeyNum As Long = OverrideBlank(sKeys(i), 0L, "")
          If KeyNum >= 0 Then
            db.RemoveParameters(False)
            db.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & KeyNum.ToString & ")", True)
          End If
        Next
      End If
      db.RemoveParameters(False)
      db.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)
      If OfficeKeys <> "" Then
        OfficeKeys = OfficeKeys.Replace("|", ",")
        Dim sOfficeKeys As String() = OfficeKeys.Split(","c)
        For i As Integer = 0 To sOfficeKeys.Length - 1
          Dim OfficeKey As Long = OverrideBlank(sOfficeKeys(i), 0L, "")
          If OfficeKey >= 0 Then
            db.RemoveParameters(False)
            db.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & OfficeKey.ToString & ")", True)
          End If
        Next
      End If
      db.RemoveParameters(False)
      db.ExecNonQuery(CommandType.Text, "CREATE TABLE #DepartmentKeys (DepartmentKey int NULL)", True)
      If DepartmentKeys <> "" Then
        DepartmentKeys = DepartmentKeys.Replace("|", ",")
        Dim sDepartmentKeys As String() = DepartmentKeys.Split(","c)
        For i As Integer = 0 To sDepartmentKeys.Length - 1
          Dim DepartmentKey As Long = OverrideBlank(sDepartmentKeys(i), 0L, "")
          If DepartmentKey >= 0 Then
            db.RemoveParameters(False)
            db.ExecNonQuery(CommandType.Text, "INSERT #DepartmentKeys (DepartmentKey) VALUES (" & DepartmentKey.ToString & ")", True)
          End If
        Next
      End If
      db.RemoveParameters(False)
      db.AddParameter("@CompanyKey", companyKey, 0, 0)
      db.AddParameter("@GLBudgetKey", glBudgetKey, 0, 0)
      db.AddParameter("@Month", CLng(month), 0, 0)
      db.AddParameter("@UseCashBasisAccountType", useCashBasisAccountType, 0, 0)
      db.AddParameter("@UserKey", userKey, 0, 0)
      dt = db.ExecuteDataTable("spRptCorpPLBudget")
      ' Set back so later db calls close the connection again.
      db.AutoCloseConnection = True
    End If
    Return dt
  End Function

  ''' <summary>
  ''' Runs the actuals procedure once per period and returns one table per period. StartDateList and
  ''' EndDateList are comma-separated and paired by position. The filter temp tables are loaded once
  ''' and shared by every period.
  ''' </summary>
  Public Function getMultiColumnData(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response

    Dim GLCompanyKeys As String = OverrideBlank(parms("GLCompanyKeys"), "")
    Dim OfficeKeys As String = OverrideBlank(parms("OfficeKeys"), "")
    Dim ClassKeys As String = OverrideBlank(parms("ClassKeys"), "")
    Dim DepartmentKeys As String = OverrideBlank(parms("DepartmentKeys"), "")
    Dim StartDateList As String = OverrideBlank(parms("StartDateList"))
    Dim EndDateList As String = OverrideBlank(parms("EndDateList"))
    Dim AccrualBasis As Boolean = OverrideBlank(parms("AccrualBasis"), True, "")
    Dim CashBasisLegacy As Boolean = OverrideBlank(parms("CashBasisLegacy"), True, "")


    db.AutoCloseConnection = False

    db.RemoveParameters(False)
    db.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)
    If ClassKeys <> "" Then
      ClassKeys = ClassKeys.Replace("|", ",")
      Dim sClassKeys() = ClassKeys.Split(","c)
      Dim i As Short
      For i = 0 To sClassKeys.Length - 1
        Dim classKey As Long = OverrideBlank(sClassKeys(i), 0L, "")
        If classKey >= 0 Then
          ' These inserts follow a single RemoveParameters above the loop, and nothing is added to
          ' db between them.
          db.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & classKey.ToString & ")", True)
        End If
      Next
    End If

    db.RemoveParameters(False)
    db.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
    If GLCompanyKeys <> "" Then
      GLCompanyKeys = GLCompanyKeys.Replace("|", ",")
      Dim sKeys() = GLCompanyKeys.Split(","c)
      Dim i As Short
      For i = 0 To sKeys.Length - 1
        Dim keyNum As Long = OverrideBlank(sKeys(i), 0L, "")
        If keyNum >= 0 Then
          db.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & keyNum.ToString & ")", True)
        End If
      Next
    End If

    db.RemoveParameters(False)
    db.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)
    If OfficeKeys <> "" Then
      OfficeKeys = OfficeKeys.Replace("|", ",")
      Dim sOfficeKeys() = OfficeKeys.Split(","c)
      Dim i As Short
      For i = 0 To sOfficeKeys.Length - 1
        Dim OfficeKey As Long = OverrideBlank(sOfficeKeys(i), 0L, "")
        If OfficeKey >= 0 Then
          db.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & OfficeKey.ToString & ")", True)
        End If
      Next
    End If

    db.RemoveParameters(False)
    db.ExecNonQuery(CommandType.Text, "CREATE TABLE #DepartmentKeys (DepartmentKey int NULL)", True)
    If DepartmentKeys <> "" Then
      DepartmentKeys = DepartmentKeys.Replace("|", ",")
      Dim sDepartmentKeys() = DepartmentKeys.Split(","c)
      Dim i As Short
      For i = 0 To sDepartmentKeys.Length - 1
        Dim DepartmentKey As Long = OverrideBlank(sDepartmentKeys(i), 0L, "")
        If DepartmentKey >= 0 Then
          db.ExecNonQuery(CommandType.Text, "INSERT #DepartmentKeys (DepartmentKey) VALUES (" & DepartmentKey.ToString & ")", True)
        End If
      Next
    End If

    Dim sql As String
    sql = "create table #revaluerate (CurrencyID varchar(30) null, PreviousRate decimal(24,7) null, CurrentRate decimal(24,7) null) "
    db.RemoveParameters(False)
    db.ExecNonQuery(CommandType.Text, sql, True)

    Dim StartDates = StartDateList.Split(","c)
    Dim EndDates = EndDateList.Split(","c)


    ' Each index pairs the start date and the end date at the same position in the two lists.
    For i As Short = 0 To StartDates.Length - 1

      Dim StartDate As String = StartDates(i)
      Dim EndDate As String = EndDates(i)

      ' Truncated before each period, so every period runs with no revaluation rows.
      sql = "truncate table #revaluerate "
      db.RemoveParameters(False)
      db.ExecNonQuery(CommandType.Text, sql, True)

      db.RemoveParameters(False)
      db.AddParameter("@CompanyKey", companyKey, 0, 0)
      db.AddParameter("@StartDate", StartDate, 0, 0)
      db.AddParameter("@EndDate", EndDate, 0, 0)
      db.AddParameter("@UserKey", userKey, 0, 0)

      ' Unlike the single-period worker, no home-currency flag is passed on the accrual path.
      If AccrualBasis Then
        dt = db.ExecuteDataTable("spRptCorpPLAccrual")
      Else
        db.AddParameter("@CashBasisLegacy", CashBasisLegacy, 0, 0)
        dt = db.ExecuteDataTable("spRptCorpPLCash")

      End If

      ' A table is added only when the call returned data, but its name uses the loop index, so an
      ' empty second period leaves Transactions1 and Transactions3.
      If db.Populated Then
        addTable(dt, "Transactions" & (i + 1).ToString, "")
      End If
    Next

    db.AutoCloseConnection = True
    setEndTime()
    Return response
  End Function

  ''' <summary>
  ''' Returns, under QueryString, a query string that the Functions helper builds from the user, the
  ''' company, the Criteria parameter and the report name getprofitandloss.
  ''' </summary>
  Public Function getGoogleString(ByVal request As ASObject) As ASObject
    If Not initRequest(request, True, False) Then Return response
    Dim f As New GALTEVIO.Framework.Functions
    data.Add("QueryString", f.getGoogleFinancialsQueryString(userKey, "getprofitandloss", parms("Criteria"), companyKey))
    Return setResponse()
  End Function

  ''' <summary>
  ''' Keeps only entries that parse as Long after trimming and rejoins them with commas. Example: "
  ''' 3, x ,0" becomes "3,0", and "007" becomes "7".
  ''' </summary>
  Private Function ToNumericKeyList(ByVal keys As String) As String
    Dim list As New List(Of String)
    For Each key As String In keys.Split(","c)
      Dim num As Long
      If Long.TryParse(key.Trim(), num) Then list.Add(num.ToString)
    Next
    Return String.Join(",", list)
  End Function
End Class
End Namespace
