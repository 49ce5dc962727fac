' Answers authenticated HTTP requests with one value written straight to the response: a number
' for single-figure lookups, or a text table of quoted, comma-separated lines for report actions.
' Page_Load checks the caller with ValidateTicket, which leaves mlUserKey and mlCompanyKey set for
' the request. It then requires either of two ledger rights and dispatches on the Action query
' parameter to one Get* function. The amount functions build parameterized SQL or call stored
' procedures; the report functions fill a RemoteObjectRequest, run a report class and flatten its
' DataTables row by row. Shared helpers turn yes/true/1 text into flags, merge name lists into
' pipe-delimited key lists and roll child account amounts into their parents.
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Services
''' <summary>
''' Handles one request per instance: Page_Load writes a single result, while the Get* functions
''' compute it and return either a Double or a text table. The amount functions report bad input
''' through negative return codes instead of raising errors.
''' </summary>
Public Class googleFinancials
  Inherits WJAPP.Framework.ServicePage

#Region " Web Form Designer Generated Code "

  'This call is required by the Web Form Designer.
  <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

  End Sub

  'NOTE: The following placeholder declaration is required by the Web Form Designer.
  'Do not delete or move it.
  Private designerPlaceholderDeclaration As System.Object

  ''' <summary>
  ''' InitializeComponent is empty, so the Init handler adds nothing beyond the designer hook.
  ''' </summary>
  Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Init
    'CODEGEN: This method call is required by the Web Form Designer
    'Do not modify it using the code editor.
    InitializeComponent()
  End Sub

#End Region

  ''' <summary>
  ''' Runs validation, then the rights check, then the Action switch. Whatever Return_Val holds at
  ''' the end is written once, so each Get* function must return its complete output and not write
  ''' to Response itself.
  ''' </summary>
  Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Declared without a type so it can hold a Double from the amount functions or a String from
    ' the report functions. It is still Nothing when validation or the rights check fails, and
    ' writing Nothing leaves the response body empty.
    Dim Return_Val

    ' Three credentials are read: the Auth ticket and the APIAccessToken/UserToken pair.
    ' ValidateTicket uses the token pair whenever UserToken is non-empty and the Auth ticket
    ' otherwise, so a caller sending both is judged only by the tokens.
    If ValidateTicket(u.OverrideBlank(Request.QueryString("Auth")), u.OverrideBlank(Context.Request.QueryString("APIAccessToken")), u.OverrideBlank(Context.Request.QueryString("UserToken"))) Then

      ' The mlUserKey passed here is filled in by ValidateTicket, so this call has to stay after
      ' validation; the rights tested next are read for that user.
      s.Load("user", mlUserKey, False)

      ' Holding either of the two ledger rights opens every action below, including the labor hour
      ' and dollar summaries.
      If s.Right("acct_gl_balsheet") Or s.Right("acct_gl_pl_ytd") Then

        ' The action name is lower-cased before matching, so "GetAmount" and "getamount" reach the
        ' same branch; each branch reads its own set of query parameters by name.
        Select Case u.OverrideBlank(Request.QueryString("Action")).ToLower
          Case "getamount"
            ' Returns the summed amount, or -2 for an unusable date or an empty result, and -3
            ' when the start date is after the end date.
            Return_Val = GetAmount(u.OverrideBlank(Request.QueryString("AccountString")), u.OverrideBlank(Request.QueryString("BalanceType")), u.OverrideBlank(Request.QueryString("StartDate")), u.OverrideBlank(Request.QueryString("EndDate")), u.OverrideBlank(Request.QueryString("ClassID")), u.OverrideBlank(Request.QueryString("Department")), u.OverrideBlank(Request.QueryString("Office")), u.OverrideBlank(Request.QueryString("ClientID")), u.OverrideBlank(Request.QueryString("ProjectNumber")), u.OverrideBlank(Request.QueryString("CashBasis")), u.OverrideBlank(Request.QueryString("CompanyName")))
          Case "getbudget"
            ' StartingMonth and EndingMonth are passed with 1 and 12 as alternatives and converted
            ' to the Integer parameters of GetBudget; text that cannot convert raises an error at
            ' this call.
            Return_Val = GetBudget(u.OverrideBlank(Request.QueryString("AccountString")), u.OverrideBlank(Request.QueryString("ClassID")), u.OverrideBlank(Request.QueryString("Department")), u.OverrideBlank(Request.QueryString("Office")), u.OverrideBlank(Request.QueryString("ClientID")), u.OverrideBlank(Request.QueryString("CompanyName")), u.OverrideBlank(Request.QueryString("BudgetName")), u.OverrideBlank(Request.QueryString("StartingMonth"), 1, ""), u.OverrideBlank(Request.QueryString("EndingMonth"), 12, ""))
          Case "getnetincome"
            ' Net income takes a single as-of date and filters by readable names and IDs, in the
            ' same style as GetAmount.
            Return_Val = GetNetIncome(u.OverrideBlank(Request.QueryString("AsOfDate")), u.OverrideBlank(Request.QueryString("ClassID")), u.OverrideBlank(Request.QueryString("Department")), u.OverrideBlank(Request.QueryString("Office")), u.OverrideBlank(Request.QueryString("CompanyName")), u.OverrideBlank(Request.QueryString("ClientID")), u.OverrideBlank(Request.QueryString("CashBasis")), u.OverrideBlank(Request.QueryString("ProjectNumber")))
          Case "getretainedearnings"
            ' Unlike the other amount actions, retained earnings filters class and GL company by
            ' comma-separated numeric keys (ClassKeys, GLCompanyKeys) instead of by names.
            Return_Val = GetRetainedEarnings(u.OverrideBlank(Request.QueryString("AsOfDate")), u.OverrideBlank(Request.QueryString("ClassKeys")), u.OverrideBlank(Request.QueryString("Department")), u.OverrideBlank(Request.QueryString("Office")), u.OverrideBlank(Request.QueryString("GLCompanyKeys")), u.OverrideBlank(Request.QueryString("ClientID")), u.OverrideBlank(Request.QueryString("CashBasis")), u.OverrideBlank(Request.QueryString("ProjectNumber")))
          Case "getbalancesheet"
            ' GLCompanyKeys is ByRef in GetBalanceSheet, but the argument here is a call result,
            ' so the merged list lands on a temporary value and the query string is untouched.
            Return_Val = GetBalanceSheet(u.OverrideBlank(Request.QueryString("AsOfDate")), u.OverrideBlank(Request.QueryString("GLCompanyString")), u.OverrideBlank(Request.QueryString("GLCompanyKeys")), u.OverrideBlank(Request.QueryString("ClassString")), u.OverrideBlank(Request.QueryString("ClassKeys")), u.OverrideBlank(Request.QueryString("HideZeroAccounts")), u.OverrideBlank(Request.QueryString("HideSubAccounts")), u.OverrideBlank(Request.QueryString("UseCashBasis")), u.OverrideBlank(Request.QueryString("DisplayMode")), u.OverrideBlank(Request.QueryString("ComparativeBalanceDate")), u.OverrideBlank(Request.QueryString("StartDateList")), u.OverrideBlank(Request.QueryString("EndDateList")))
          Case "gettrialbalance"
            ' Uses the same key-and-name merging as the balance sheet, with Debit and Credit
            ' columns in place of a single amount.
            Return_Val = GetTrialBalance(u.OverrideBlank(Request.QueryString("AsOfDate")), u.OverrideBlank(Request.QueryString("GLCompanyString")), u.OverrideBlank(Request.QueryString("GLCompanyKeys")), u.OverrideBlank(Request.QueryString("ClassString")), u.OverrideBlank(Request.QueryString("ClassKeys")), u.OverrideBlank(Request.QueryString("HideZeroAccounts")), u.OverrideBlank(Request.QueryString("UseCashBasis")))
          Case "getprofitandloss"
            ' DisplayMode selects the single range, comparative, monthly or budget layout; the
            ' remaining parameters only matter to the layouts that read them.
            Return_Val = GetProfitAndLoss(u.OverrideBlank(Request.QueryString("StartDate")), u.OverrideBlank(Request.QueryString("EndDate")), u.OverrideBlank(Request.QueryString("GLCompanyString")), u.OverrideBlank(Request.QueryString("GLCompanyKeys")), u.OverrideBlank(Request.QueryString("OfficeString")), u.OverrideBlank(Request.QueryString("OfficeKeys")), u.OverrideBlank(Request.QueryString("ClassString")), u.OverrideBlank(Request.QueryString("ClassKeys")), u.OverrideBlank(Request.QueryString("DepartmentString")), u.OverrideBlank(Request.QueryString("DepartmentKeys")), u.OverrideBlank(Request.QueryString("DisplayMode")), u.OverrideBlank(Request.QueryString("OneColumnPer")), u.OverrideBlank(Request.QueryString("UseCashBasis")), u.OverrideBlank(Request.QueryString("CashBasisLegacy")), u.OverrideBlank(Request.QueryString("HideZeroAccounts")), u.OverrideBlank(Request.QueryString("HideSubAccounts")), u.OverrideBlank(Request.QueryString("StartDateList")), u.OverrideBlank(Request.QueryString("EndDateList")), u.OverrideBlank(Request.QueryString("BudgetMonth")), u.OverrideBlank(Request.QueryString("BudgetYear")), u.OverrideBlank(Request.QueryString("LoadingBudgetYTD")), u.OverrideBlank(Request.QueryString("Comp1StartDate")), u.OverrideBlank(Request.QueryString("Comp1EndDate")), u.OverrideBlank(Request.QueryString("Comp2StartDate")), u.OverrideBlank(Request.QueryString("Comp2EndDate")), u.OverrideBlank(Request.QueryString("ShowDifference")), u.OverrideBlank(Request.QueryString("IncludeYTD")), u.OverrideBlank(Request.QueryString("GLBudgetKey")))
          Case "getprojbillablehoursummary"
            ' Flag parameters such as IncludeNonBillable are passed with False as the alternative
            ' and convert to the Boolean parameters of GetProjectBillableHours, which sends them
            ' on as 0 or 1.
            Return_Val = GetProjectBillableHours(u.OverrideBlank(Request.QueryString("GLCompanyKeys")), u.OverrideBlank(Request.QueryString("OfficeKeys")), u.OverrideBlank(Request.QueryString("DepartmentKeys")), u.OverrideBlank(Request.QueryString("TeamKeys")), u.OverrideBlank(Request.QueryString("UserKeys")), u.OverrideBlank(Request.QueryString("ClientKey")), u.OverrideBlank(Request.QueryString("ClientDivisionKey")), u.OverrideBlank(Request.QueryString("ClientProductKey")), u.OverrideBlank(Request.QueryString("LaborBudgetKey")), u.OverrideBlank(Request.QueryString("StartingYear")), u.OverrideBlank(Request.QueryString("StartingMonth")), u.OverrideBlank(Request.QueryString("NumberOfMonths")), u.OverrideBlank(Request.QueryString("IncludeNonBillable"), False, ""), u.OverrideBlank(Request.QueryString("ActiveOnly"), False, ""), u.OverrideBlank(Request.QueryString("ParentClientKey")), u.OverrideBlank(Request.QueryString("IsMonthInGroup"), False, ""), u.OverrideBlank(Request.QueryString("SumByMonth")), u.OverrideBlank(Request.QueryString("IsStaffInGroup"), False, ""), u.OverrideBlank(Request.QueryString("ExcludeContractor"), False, ""), u.OverrideBlank(Request.QueryString("YTDLastMonth"), False, ""), u.OverrideBlank(Request.QueryString("GroupBy1")), u.OverrideBlank(Request.QueryString("GroupBy2")), u.OverrideBlank(Request.QueryString("GroupBy3")), u.OverrideBlank(Request.QueryString("SuppressZeroRows"), False, ""))
          Case "getprojbillabledollarsummary"
            ' Takes the same inputs as the hours summary except IncludeNonBillable, which the
            ' dollar summary does not accept.
            Return_Val = GetProjectBillableDollars(u.OverrideBlank(Request.QueryString("GLCompanyKeys")), u.OverrideBlank(Request.QueryString("OfficeKeys")), u.OverrideBlank(Request.QueryString("DepartmentKeys")), u.OverrideBlank(Request.QueryString("TeamKeys")), u.OverrideBlank(Request.QueryString("UserKeys")), u.OverrideBlank(Request.QueryString("ClientKey")), u.OverrideBlank(Request.QueryString("ClientDivisionKey")), u.OverrideBlank(Request.QueryString("ClientProductKey")), u.OverrideBlank(Request.QueryString("LaborBudgetKey")), u.OverrideBlank(Request.QueryString("StartingYear")), u.OverrideBlank(Request.QueryString("StartingMonth")), u.OverrideBlank(Request.QueryString("NumberOfMonths")), u.OverrideBlank(Request.QueryString("ActiveOnly"), False, ""), u.OverrideBlank(Request.QueryString("ParentClientKey")), u.OverrideBlank(Request.QueryString("IsMonthInGroup"), False, ""), u.OverrideBlank(Request.QueryString("SumByMonth")), u.OverrideBlank(Request.QueryString("IsStaffInGroup"), False, ""), u.OverrideBlank(Request.QueryString("ExcludeContractor"), False, ""), u.OverrideBlank(Request.QueryString("YTDLastMonth"), False, ""), u.OverrideBlank(Request.QueryString("GroupBy1")), u.OverrideBlank(Request.QueryString("GroupBy2")), u.OverrideBlank(Request.QueryString("GroupBy3")), u.OverrideBlank(Request.QueryString("SuppressZeroRows"), False, ""))
          Case Else
            ' An unrecognised or missing Action writes -99.99, apart from the -1, -2 and -3 codes
            ' the amount functions use.
            Return_Val = -99.99
        End Select
      End If

    End If

    ' A Double is written in its default string form and a report as its multi-line text.
    Response.Write(Return_Val)

  End Sub

  Function GetAmount(ByVal AccountString As String, ByVal BalanceType As String, ByVal StartDate As String, ByVal EndDate As String, ByVal ClassID As String, ByVal Department As String, ByVal Office As String, ByVal ClientID As String, ByVal ProjectNumber As String, ByVal CashBasis As String, ByVal CompanyName As String) As Double
    ' A fresh DAL per call keeps these parameters apart from other queries made during the
    ' request.
    Dim dt As New GALTEVIO.Framework.DAL
    Dim dr As DataRow
    Dim sSQLSELECT, sWhereClause, sSQLFromClause, sAccountWhere, sTransactionTable As String
    Dim tempStartDate, tempEndDate As Date

    sAccountWhere = ""
    BalanceType = u.OverrideBlank(BalanceType, "D")
    ' A blank start date becomes thirty years before now and a blank end date thirty years after,
    ' so omitting a bound leaves that side of the range open in practice.
    If Len(StartDate) = 0 Then
      tempStartDate = Now()
      tempStartDate = tempStartDate.AddYears(-30)
      ' The dates stay strings formatted in the current culture, and CDate below parses them in
      ' that same culture.
      StartDate = tempStartDate.ToShortDateString
    End If

    If Len(EndDate) = 0 Then
      tempEndDate = Now()
      tempEndDate = tempEndDate.AddYears(30)
      EndDate = tempEndDate.ToShortDateString
    End If

    ' Both date failures return the same -2, which is also the code for an empty result further
    ' down.
    If Not u.ValidateDate(StartDate) Then
      Return -2 'Invalid start date
    End If

    If Not u.ValidateDate(EndDate) Then
      Return -2 'Invalid end date
    End If

    ' Compared as dates, not as strings.
    If CDate(StartDate) > CDate(EndDate) Then
      Return -3 'Start date greater than end date
    End If

    ' A project number overrides any client filter: ClientID is cleared so only the project join
    ' applies.
    If ProjectNumber.Length > 0 Then
      ClientID = ""
    End If

    ' Three tests pick the cash-basis transaction table: the value as the number 1, or the text
    ' true or yes in any case. Any other value, including blank, uses tTransaction.
    If u.OverrideBlank(CashBasis, 0, "") = 1 Or u.OverrideBlank(CashBasis, "false").ToLower = "true" Or u.OverrideBlank(CashBasis, "no").ToLower = "yes" Then
      sTransactionTable = "tCashTransaction"
    Else
      sTransactionTable = "tTransaction"
    End If

    ' "D" in any case gives debit minus credit; every other value gives credit minus debit.
    ' Example: debits of 500 and credits of 200 give 300 with D and -300 otherwise.
    If BalanceType.ToUpper = "D" Then
      sSQLFromClause = "Select Sum(HDebit - HCredit) as TotalAmount from " & sTransactionTable & " t (nolock) inner join tGLAccount gl (nolock) On t.GLAccountKey = gl.GLAccountKey"
    Else
      sSQLFromClause = "Select Sum(HCredit - HDebit) As TotalAmount from " & sTransactionTable & " t (nolock) inner join tGLAccount gl (nolock) On t.GLAccountKey = gl.GLAccountKey"
    End If

    dt.RemoveParameters()
    dt.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
    dt.AddParameter("@StartDate", SqlDbType.DateTime, CDate(StartDate))
    dt.AddParameter("@EndDate", SqlDbType.DateTime, CDate(EndDate))

    ' Every query is limited to the session company and to transaction dates inside the range,
    ' with both ends inclusive.
    sWhereClause = " Where t.CompanyKey = @CompanyKey"
    sWhereClause = sWhereClause & " And t.TransactionDate >= @StartDate AND t.TransactionDate <= @EndDate"

    ' Class, client, office, department and GL company are matched by their readable ID or name
    ' text, not by key, each through an inner join on the transaction's foreign key.
    If ClassID.Length > 0 Then
      sSQLFromClause = sSQLFromClause & " inner join tClass cl (nolock) on t.ClassKey = cl.ClassKey"
      sWhereClause = sWhereClause & " and cl.ClassID = @ClassID"
      dt.AddParameter("@ClassID", SqlDbType.VarChar, ClassID)
    End If

    ' ClientID is matched against the client company's CustomerID.
    If ClientID.Length > 0 Then
      sSQLFromClause = sSQLFromClause & " inner join tCompany c (nolock) on t.ClientKey = c.CompanyKey"
      sWhereClause = sWhereClause & " and c.CustomerID = @ClientID"
      dt.AddParameter("@ClientID", SqlDbType.VarChar, ClientID)
    End If

    If Office.Length > 0 Then
      sSQLFromClause = sSQLFromClause & " inner join tOffice o (nolock) on t.OfficeKey = o.OfficeKey"
      sWhereClause = sWhereClause & " and o.OfficeName = @Office"
      dt.AddParameter("@Office", SqlDbType.VarChar, Office)
    End If

    If Department.Length > 0 Then
      sSQLFromClause = sSQLFromClause & " inner join tDepartment dept (nolock) on t.DepartmentKey = dept.DepartmentKey"
      sWhereClause = sWhereClause & " and dept.DepartmentName = @Department"
      dt.AddParameter("@Department", SqlDbType.VarChar, Department)
    End If

    ' CompanyName filters on the GL company name, which is separate from the session company
    ' above.
    If CompanyName.Length > 0 Then
      sSQLFromClause = sSQLFromClause & " inner join tGLCompany glc (nolock) on t.GLCompanyKey = glc.GLCompanyKey"
      sWhereClause = sWhereClause & " and glc.GLCompanyName = @CompanyName"
      dt.AddParameter("@CompanyName", SqlDbType.VarChar, CompanyName)
    End If

    ' ClientID was cleared earlier whenever this applies, so client and project never filter
    ' together.
    If ProjectNumber.Length > 0 Then
      sSQLFromClause = sSQLFromClause & " inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey"
      sWhereClause = sWhereClause & " and p.ProjectNumber = @ProjectNumber"
      dt.AddParameter("@ProjectNumber", SqlDbType.VarChar, ProjectNumber)
    End If

    ' Entries are split on commas and used as given, so they must carry no surrounding spaces to
    ' match an account number.
    If AccountString.Length > 0 Then
      Dim MyAccounts() As String = AccountString.Split(",")
      Dim sMyAccount As String
      Dim iAccount As Integer = 0

      For Each sMyAccount In MyAccounts
        If sAccountWhere.Length > 0 Then
          sAccountWhere = sAccountWhere & " OR "
        End If
        ' An entry with a colon is an inclusive range. Account numbers are bound as VarChar, so
        ' single matches and ranges compare as text and ranges follow string order.
        If InStr(sMyAccount, ":") > 0 Then
          sAccountWhere = sAccountWhere & "(gl.AccountNumber >= @AccountFrom" & iAccount.ToString & " and "
          sAccountWhere = sAccountWhere & "gl.AccountNumber <= @AccountTo" & iAccount.ToString & ")"
          ' Example "4000:4999": Left takes the text before the colon, "4000", and Mid the text
          ' after it, "4999".
          dt.AddParameter("@AccountFrom" & iAccount.ToString, SqlDbType.VarChar, Left(sMyAccount, InStr(sMyAccount, ":") - 1))
          dt.AddParameter("@AccountTo" & iAccount.ToString, SqlDbType.VarChar, Mid(sMyAccount, InStr(sMyAccount, ":") + 1))
        Else
          sAccountWhere = sAccountWhere & "gl.AccountNumber = @Account" & iAccount.ToString
          dt.AddParameter("@Account" & iAccount.ToString, SqlDbType.VarChar, sMyAccount)
        End If
        ' The running index gives every entry its own parameter names, so a repeated account in
        ' the list does not collide.
        iAccount += 1
      Next

      ' The OR group is wrapped in parentheses so it stays one condition inside the AND chain.
      sSQLSELECT = sSQLFromClause & sWhereClause & " AND (" & sAccountWhere & ")"
    Else
      sSQLSELECT = sSQLFromClause & sWhereClause
    End If

    dr = dt.ExecuteDataRow(CommandType.Text, sSQLSELECT)

    ' When the DAL reports no row the result is -2; otherwise TotalAmount goes through
    ' u.OverrideNull with 0.0 and 2 before being returned as a Double.
    If dt.Populated Then
      Return u.OverrideNull(dr.Item("TotalAmount"), 0.0, 2)
    Else
      Return -2 'Invalid account number
    End If
  End Function

  ''' <summary>
  ''' Sums balances as of a date by calling sptExcelGetBalance once per comma-separated account and
  ''' adding each ReturnAmount. Entries are handed to the procedure as they are, with no range
  ''' parsing here. Returns -1 for an unusable date and -2 for an empty account list.
  ''' </summary>
  Function GetBalance(ByVal AccountString As String, ByVal AsOfDate As String, ByVal ClassID As String, ByVal Department As String, ByVal Office As String, ByVal CompanyName As String, ByVal ClientID As String, ByVal ProjectNumber As String) As Double
    Dim dr As DataRow
    Dim MyAccounts() As String
    Dim sMyAccount As String
    Dim dTotalAmount As Double = 0

    If Not u.ValidateDate(AsOfDate) Then
      Return -1  'Invalid date
    End If

    If Len(AccountString) = 0 Then
      Return -2 'Invalid account number
    End If

    MyAccounts = AccountString.Split(",")

    For Each sMyAccount In MyAccounts
      ' The shared d is reused for every account, so its parameters are cleared each time or the
      ' names would repeat.
      d.RemoveParameters()
      d.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
      ' AsOfDate is bound as SmallDateTime straight from the string.
      d.AddParameter("@AsOfDate", SqlDbType.SmallDateTime, AsOfDate)
      d.AddParameter("@AccountNumber", SqlDbType.VarChar, u.DBValue(sMyAccount))
      d.AddParameter("@CompanyName", SqlDbType.VarChar, u.DBValue(CompanyName))
      d.AddParameter("@Office", SqlDbType.VarChar, u.DBValue(Office))
      d.AddParameter("@Department", SqlDbType.VarChar, u.DBValue(Department))
      d.AddParameter("@ClientID", SqlDbType.VarChar, u.DBValue(ClientID))
      d.AddParameter("@ClassID", SqlDbType.VarChar, u.DBValue(ClassID))
      d.AddParameter("@ProjectNumber", SqlDbType.VarChar, u.DBValue(ProjectNumber))

      dr = d.ExecuteDataRow("sptExcelGetBalance")
      ' An account that returns no row adds nothing to the total.
      If d.Populated Then
        dTotalAmount += dr.Item("ReturnAmount")
      End If
    Next

    Return dTotalAmount
  End Function

  ''' <summary>
  ''' Gets net income as of a date from sptExcelGetNI in one call, using the same name-based filters
  ''' as GetBalance plus a cash-basis flag. Returns -1 for an unusable date and 0 when no row comes
  ''' back.
  ''' </summary>
  Function GetNetIncome(ByVal AsOfDate As String, ByVal ClassID As String, ByVal Department As String, ByVal Office As String, ByVal CompanyName As String, ByVal ClientID As String, ByVal CashBasis As String, ByVal ProjectNumber As String) As Double
    Dim dt As New GALTEVIO.Framework.DAL
    Dim dr As DataRow
    Dim dTotalAmount As Double = 0
    ' iCashBasis is a Boolean; CashBasis is converted with False as the alternative.
    Dim iCashBasis As Boolean = u.OverrideBlank(CashBasis, False, "")

    If Not u.ValidateDate(AsOfDate) Then
      Return -1
    End If

    dt.RemoveParameters()
    dt.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
    dt.AddParameter("@AsOfDate", SqlDbType.SmallDateTime, AsOfDate)
    dt.AddParameter("@CompanyName", SqlDbType.VarChar, u.DBValue(CompanyName))
    dt.AddParameter("@Office", SqlDbType.VarChar, u.DBValue(Office))
    dt.AddParameter("@Department", SqlDbType.VarChar, u.DBValue(Department))
    dt.AddParameter("@ClientID", SqlDbType.VarChar, u.DBValue(ClientID))
    dt.AddParameter("@ClassID", SqlDbType.VarChar, u.DBValue(ClassID))
    dt.AddParameter("@ProjectNumber", SqlDbType.VarChar, u.DBValue(ProjectNumber))
    ' Passed through u.BoolToDB without an explicit SqlDbType, unlike the other parameters.
    dt.AddParameter("@CashBasis", u.BoolToDB(iCashBasis))

    dr = dt.ExecuteDataRow("sptExcelGetNI")

    If dt.Populated Then
      dTotalAmount = u.OverrideNull(dr.Item("NetIncome"), 0.0, 2)
      Return dTotalAmount
    Else
      Return 0
    End If
  End Function

  ''' <summary>
  ''' Gets retained earnings as of a date from a stored procedure. Class and GL company filters
  ''' travel as rows in two session temp tables, #ClassKeys and #GLCompanyKeys, created and filled
  ''' on the same connection just before the procedure runs; the other filters are ordinary
  ''' parameters. Returns -1 for an unusable date and 0 when no row comes back.
  ''' </summary>
  Function GetRetainedEarnings(ByVal AsOfDate As String, ByVal classKeys As String, ByVal Department As String, ByVal Office As String, ByVal glCompanyKeys As String, ByVal ClientID As String, ByVal CashBasis As String, ByVal ProjectNumber As String) As Double
    Dim dt As New GALTEVIO.Framework.DAL
    Dim dr As DataRow
    Dim dTotalAmount As Double = 0
    Dim iCashBasis As Boolean = u.OverrideBlank(CashBasis, False, "")

    If Not u.ValidateDate(AsOfDate) Then
      Return -1
    End If

    ' SQL Server temp tables named with # belong to one connection session, so the connection must
    ' stay open across creating, filling and reading them. The Finally block restores auto-close
    ' even when a step throws.
    dt.AutoCloseConnection = False
    Try
    dt.RemoveParameters()
    ' The table is created even when no class keys are given, so the procedure can always refer to
    ' it; no keys simply means no rows.
    dt.ExecNonQuery(CommandType.Text, "CREATE TABLE #ClassKeys (ClassKey int NULL)", True)

    If classKeys <> "" Then
      ' Each entry is assigned to a Long; values below zero are skipped, and text that cannot
      ' convert raises an error inside the Try.
      Dim classArray() As String = classKeys.Split(",")

      Dim currentClass As Long
      For i As Integer = 0 To classArray.Length - 1
        currentClass = u.OverrideBlank(classArray(i), 0)
        If currentClass >= 0 Then
          ' The value is inserted as the text of a non-negative Long, so the statement holds only
          ' digits.
          dt.ExecNonQuery(CommandType.Text, "INSERT #ClassKeys (ClassKey) VALUES (" & currentClass.ToString & ")", True)
        End If
      Next
    End If

    dt.RemoveParameters()
    ' GL company keys follow the same pattern, with their own table created even when none are
    ' given.
    dt.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)

    If glCompanyKeys <> "" Then
      Dim companyArray() As String = glCompanyKeys.Split(",")

      Dim currentCompany As Long
      For i As Integer = 0 To companyArray.Length - 1
        currentCompany = u.OverrideBlank(companyArray(i), 0)
        If currentCompany >= 0 Then
          dt.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & currentCompany.ToString & ")", True)
        End If
      Next
    End If

    dt.RemoveParameters()
    dt.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
    dt.AddParameter("@AsOfDate", SqlDbType.SmallDateTime, AsOfDate)
    dt.AddParameter("@Office", SqlDbType.VarChar, u.DBValue(Office))
    dt.AddParameter("@Department", SqlDbType.VarChar, u.DBValue(Department))
    dt.AddParameter("@ClientID", SqlDbType.VarChar, u.DBValue(ClientID))
    dt.AddParameter("@ProjectNumber", SqlDbType.VarChar, u.DBValue(ProjectNumber))
    dt.AddParameter("@CashBasis", u.BoolToDB(iCashBasis))
    dt.AddParameter("@UserKey", mlUserKey)

    ' Must run while the connection held open above is still in use, since the procedure reads the
    ' two temp tables.
    dr = dt.ExecuteDataRow("sptGoogleGetRE")
    Finally
    dt.AutoCloseConnection = True
    End Try

    ' A returned row's RetainedEarnings goes back as is; no row yields 0.
    If dt.Populated Then
      Return dr.Item("RetainedEarnings")
    Else
      Return 0
    End If
  End Function

  ''' <summary>
  ''' Sums budget amounts from a named budget over a span of months, with the same name-based
  ''' filters and account list as GetAmount. The month columns Month1 to Month12 are added inside
  ''' one SUM, so months 3 to 5 give "Select Sum(Month3 + Month4 + Month5)". Returns -1 for an empty
  ''' account list, an empty budget name or a start month after the end month, and 0 when no row
  ''' comes back.
  ''' </summary>
  Function GetBudget(ByVal AccountString As String, ByVal ClassID As String, ByVal Department As String, ByVal Office As String, ByVal ClientID As String, ByVal CompanyName As String, ByVal BudgetName As String, ByVal StartingMonth As Integer, ByVal EndingMonth As Integer) As Double
    Dim idt As New GALTEVIO.Framework.DAL
    Dim dr As DataRow
    Dim sSQLFromClause, sWhereClause, sSQLSELECT, sAccountWhere As String

    sSQLFromClause = ""
    sAccountWhere = ""

    If Len(AccountString) = 0 Then
      Return -1 'Invalid account number
    End If

    If Len(BudgetName) = 0 Then
      Return -1 'Invalid BudgetName
    End If

    ' The order check runs before clamping, so 0 to 14 passes and becomes 1 to 12, while 13 to 14
    ' passes and becomes the single month 12.
    If StartingMonth > EndingMonth Then
      Return -1 'Invalid Starting/End Month
    End If

    If StartingMonth > 12 Then StartingMonth = 12
    If StartingMonth < 1 Then StartingMonth = 1
    If EndingMonth > 12 Then EndingMonth = 12
    If EndingMonth < 1 Then EndingMonth = 1

    For x As Short = StartingMonth To EndingMonth
      If sSQLFromClause.Length > 0 Then
        sSQLFromClause = sSQLFromClause & " + "
      End If

      sSQLFromClause = sSQLFromClause & "Month" & CStr(x)
    Next

    sSQLFromClause = "Select Sum(" & sSQLFromClause & ")"
    sSQLFromClause = sSQLFromClause & " as TotalAmount From tGLBudget b (nolock) inner join tGLBudgetDetail bd (nolock) on b.GLBudgetKey = bd.GLBudgetKey inner join tGLAccount gl (nolock) on bd.GLAccountKey = gl.GLAccountKey"
    idt.RemoveParameters()
    idt.AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
    idt.AddParameter("@BudgetName", SqlDbType.VarChar, BudgetName)
    ' The budget is chosen by its name within the session company; every other filter joins
    ' through the budget detail row.
    sWhereClause = " Where b.CompanyKey = @CompanyKey and b.BudgetName = @BudgetName"

    If ClassID.Length > 0 Then
      sSQLFromClause = sSQLFromClause & " inner join tClass cl (nolock) on bd.ClassKey = cl.ClassKey"
      sWhereClause = sWhereClause & " and cl.ClassID = @ClassID"
      idt.AddParameter("@ClassID", SqlDbType.VarChar, ClassID)
    End If

    If ClientID.Length > 0 Then
      sSQLFromClause = sSQLFromClause & " inner join tCompany c (nolock) on bd.ClientKey = c.CompanyKey"
      sWhereClause = sWhereClause & " and c.CustomerID = @ClientID"
      idt.AddParameter("@ClientID", SqlDbType.VarChar, ClientID)
    End If

    If Office.Length > 0 Then
      sSQLFromClause = sSQLFromClause & " inner join tOffice o (nolock) on bd.OfficeKey = o.OfficeKey"
      sWhereClause = sWhereClause & " and o.OfficeName = @Office"
      idt.AddParameter("@Office", SqlDbType.VarChar, Office)
    End If

    If Department.Length > 0 Then
      sSQLFromClause = sSQLFromClause & " inner join tDepartment dept (nolock) on bd.DepartmentKey = dept.DepartmentKey"
      sWhereClause = sWhereClause & " and dept.DepartmentName = @Department"
      idt.AddParameter("@Department", SqlDbType.VarChar, Department)
    End If

    If CompanyName.Length > 0 Then
      sSQLFromClause = sSQLFromClause & " inner join tGLCompany glc (nolock) on bd.GLCompanyKey = glc.GLCompanyKey"
      sWhereClause = sWhereClause & " and glc.GLCompanyName = @CompanyName"
      idt.AddParameter("@CompanyName", SqlDbType.VarChar, CompanyName)
    End If

    ' The account list is required here (checked above), so the OR group is always present in the
    ' final statement.
    Dim MyAccounts() As String = AccountString.Split(",")
    Dim sMyAccount As String
    Dim iAccount As Integer = 0

    For Each sMyAccount In MyAccounts
      If sAccountWhere.Length > 0 Then
        sAccountWhere = sAccountWhere & " OR "
      End If

      If InStr(sMyAccount, ":") > 0 Then
        sAccountWhere = sAccountWhere & "(gl.AccountNumber >= @AccountFrom" & iAccount.ToString & " and "
        sAccountWhere = sAccountWhere & "gl.AccountNumber <= @AccountTo" & iAccount.ToString & ")"
        idt.AddParameter("@AccountFrom" & iAccount.ToString, SqlDbType.VarChar, Left(sMyAccount, InStr(sMyAccount, ":") - 1))
        idt.AddParameter("@AccountTo" & iAccount.ToString, SqlDbType.VarChar, Mid(sMyAccount, InStr(sMyAccount, ":") + 1))
      Else
        sAccountWhere = sAccountWhere & "gl.AccountNumber = @Account" & iAccount.ToString
        idt.AddParameter("@Account" & iAccount.ToString, SqlDbType.VarChar, sMyAccount)
      End If
      iAccount += 1
    Next

    sSQLSELECT = sSQLFromClause & sWhereClause & " AND (" & sAccountWhere & ")"

    dr = idt.ExecuteDataRow(CommandType.Text, sSQLSELECT)

    If idt.Populated Then
      Return u.OverrideNull(dr.Item("TotalAmount"), 0.0, 2)
    Else
      Return 0
    End If
  End Function

  'If DisplayMode is Monthly EndDateList should contain a comma delimited list of Column End Dates. Example: <GoogleFinancials("GLCompany") value="Reporting Company">=GetBalanceSheet("E1","Reporting Company","Either","Either",10,"Yes","Yes","","","","","","2020-10-31,2020-11-30,2020-12-31")
  Function GetBalanceSheet(ByVal BalanceDate As String, ByVal GLCompanyString As String, ByRef GLCompanyKeys As String, ByVal ClassString As String, ByVal ClassKeys As String, ByVal ZeroAccounts As String, ByVal SubAccounts As String, ByVal CashBasis As String, ByVal DisplayMode As String, Optional ByVal ComparativeBalanceDate As String = "", Optional ByVal StartDateList As String = "", Optional ByVal EndDateList As String = "") As String
    ' Builds a balance-sheet text table from the financial balance sheet report. The header starts
    ' "AccountNumber, AccountName" and gains one column per amount; each data row quotes the
    ' account number and name and leaves amounts bare. There are two layouts, a single or
    ' comparative date and a monthly one with a column per end date; any other DisplayMode returns
    ' the header alone.
    Dim BalanceSheet As New GALTEVIO.Reports.StandardReports.FinancialBalanceSheet
    Dim oData As New GALTEVIO.Framework.RemoteObjectRequest(s.CompanyKey, s.UserKey)
    Dim oResults As ASObject
    Dim dt As DataTable
    Dim sLine As String
    Dim sReturn As String = "AccountNumber, AccountName"
    Dim SkipZeroAccounts, SkipSubAccounts As Boolean
    Dim bCashBasis As Integer
    Dim count As Byte

    ' ZeroAccounts and SubAccounts become skip flags, and CashBasis becomes 1 or 0 for the report.
    SkipZeroAccounts = ValidBoolean(ZeroAccounts)
    SkipSubAccounts = ValidBoolean(SubAccounts)
    bCashBasis = ValidBoolean(CashBasis, 0)
    ' Commas become pipes to match the list format sent to the report, then GL company names are
    ' resolved and merged into the same list without duplicates. Because GLCompanyKeys is ByRef, a
    ' direct caller sees the merged list.
    GLCompanyKeys = GLCompanyKeys.Replace(",", "|")
    SetGLCompanyKeys(GLCompanyString, GLCompanyKeys)
    ' Class keys get the same comma-to-pipe change and name merge.
    ClassKeys = ClassKeys.Replace(",", "|")
    SetClassKeys(ClassString, ClassKeys)

    'Set up the report parameters
    oData.clearParams()
    ' A blank balance date means today.
    oData.addParam("BalanceDate", u.OverrideBlank(BalanceDate, u.getSQLDate(Date.Today)))
    oData.addParam("GLCompanyKeys", GLCompanyKeys)
    oData.addParam("ClassKeys", ClassKeys)
    oData.addParam("CashBasis", bCashBasis)
    oData.addParam("RevalueRates", New String() {})

    ' DisplayMode is matched with case here, unlike GetProfitAndLoss, so "monthly" in lower case
    ' returns only the header.
    Select Case DisplayMode
      Case "Comparative", "SingleRange"
        ' "Comparative" without a comparative date falls back to the single Amount column.
        If DisplayMode = "Comparative" And ComparativeBalanceDate.Length > 0 Then
          oData.addParam("ShowComparative", True)
          oData.addParam("ComparativeBalanceDate", ComparativeBalanceDate)
          oData.addParam("ComparativeRevalueRates", New String() {})
          ' The two date headers are shown in local date form, followed by a Difference column.
          sReturn &= ", " & u.ToLocalDate(u.OverrideBlank(BalanceDate, u.getSQLDate(Date.Today))) & ", " & u.ToLocalDate(u.OverrideBlank(ComparativeBalanceDate, Date.Today, "")) & ", Difference"
        Else
          sReturn &= ", Amount"
        End If

        oResults = BalanceSheet.getData(oData)
        dt = oResults.Item("data").Item("table")

        ' Parents are totalled before the row filter, so a kept parent row already carries its
        ' children's amounts and the child rows can be dropped. In comparative mode CompareAmount
        ' and Difference are rolled up the same way.
        If SkipSubAccounts Then
          TotalParent(dt)
          If DisplayMode = "Comparative" And ComparativeBalanceDate.Length > 0 Then
            TotalParent(dt, "GLAccountKey", "ParentAccountKey", "CompareAmount")
            TotalParent(dt, "GLAccountKey", "ParentAccountKey", "Difference")
          End If
        End If

        For Each dr As DataRow In dt.Rows
          ' The zero test looks only at Amount, so in comparative mode an account whose current
          ' amount is zero is dropped whatever its comparative amount is.
          If SkipZeroAccounts And dr.Item("Amount") = 0 Then
            Continue For
          End If

          ' Rows with a ParentAccountKey above zero are sub-accounts.
          If SkipSubAccounts And dr.Item("ParentAccountKey") > 0 Then
            Continue For
          End If

          ' sReturn always starts with the header, so every row is preceded by a line break.
          If sReturn.Length > 0 Then
            sReturn = sReturn & vbCrLf
          End If
          sLine = """" & dr.Item("AccountNumber") & """, " & """" & dr.Item("AccountName") & """, " & u.OverrideBlank(dr.Item("Amount"), 0, , 2)
          If DisplayMode = "Comparative" And ComparativeBalanceDate.Length > 0 Then
            sLine = sLine & ", " & dr.Item("CompareAmount") & ", " & dr.Item("Difference")
          End If
          sReturn = sReturn & sLine
        Next
      ' Builds one text row per account across all months. accountDictionary holds the row text so
      ' far, accountAmounts the running total used for the zero test, and accountMonths the last
      ' month already written, so gaps can be filled with zeros.
      Case "Monthly"
        Dim accountDictionary As New Hashtable
        Dim accountAmounts As New Hashtable
        Dim accountMonths As New Hashtable
        oData.addParam("EndDateList", EndDateList)
        'Add all the date static column names first
        Dim MonthStartDate() As String = EndDateList.Split(",")
        For Each MonthDate As String In MonthStartDate
          sReturn &= ", " & u.ToLocalDate(MonthDate)
        Next

        oResults = BalanceSheet.getDataMonthly(oData)
        ' The report gives one table per end date, named Transactions1, Transactions2 and so on;
        ' count is a Byte, so the loop can cover at most 255 dates.
        For count = 1 To EndDateList.Split(",").Length
          dt = oResults.Item("data").Item("Transactions" & count.ToString)

          If SkipSubAccounts Then
            TotalParent(dt)
          End If

          For Each dr As DataRow In dt.Rows
            If SkipSubAccounts And dr.Item("ParentAccountKey") > 0 Then
              Continue For
            End If
            ' On an account's first sighting its text starts with the quoted number and name, one
            ' ", 0" is added for each earlier month, and accountMonths is set to count - 1 so the
            ' gap loop below adds nothing more.
            If accountDictionary.Contains(dr.Item("AccountNumber")) = False Then
              accountDictionary.Add(dr.Item("AccountNumber"), """" & dr.Item("AccountNumber") & """, """ & dr.Item("AccountName") & """")
              accountAmounts.Add(dr.Item("AccountNumber"), 0)
              accountMonths.Add(dr.Item("AccountNumber"), count - 1)
              'if this is not month 1 add 0 for all preceeding months
              If count > 1 Then
                For innerCount As Byte = 1 To count - 1
                  accountDictionary(dr.Item("AccountNumber")) &= ", 0"
                Next
              End If
            End If
            ' Fills the months an account skipped since it was last seen. Example: seen in month 1
            ' and next in month 4, accountMonths is 1, so months 2 and 3 get ", 0" before month
            ' 4's amount.
            For innerCount As Integer = accountMonths(dr.Item("AccountNumber")) + 1 To count - 1
              accountDictionary(dr.Item("AccountNumber")) &= ", 0"
            Next
            accountDictionary(dr.Item("AccountNumber")) &= ", " & u.OverrideBlank(dr.Item("Amount"), 0, , 2)
            accountMonths(dr.Item("AccountNumber")) = count
            accountAmounts(dr.Item("AccountNumber")) += u.OverrideBlank(dr.Item("Amount"), 0, , 2)
          Next
        Next
        ' Hashtable enumeration order is unspecified, so account rows need not come out in
        ' account-number order.
        For Each item As DictionaryEntry In accountDictionary
          ' The zero test uses the sum across months, so amounts that cancel, such as 100 and
          ' -100, drop the account.
          If SkipZeroAccounts And accountAmounts(item.Key) = 0 Then
            Continue For
          End If
          If sReturn.Length > 0 Then
            sReturn = sReturn & vbCrLf
          End If
          sReturn = sReturn & item.Value
          ' Pads the months after an account's last appearance. Example: with three end dates and
          ' the account last seen in month 2, one ", 0" closes the row.
          For innerCount As Integer = accountMonths(item.Key) + 1 To MonthStartDate.Length
            sReturn &= ", 0"
          Next
        Next
    End Select
    Return sReturn
  End Function

  ''' <summary>
  ''' Builds a trial-balance text table with Debit and Credit columns from the financial trial
  ''' balance report, after the same key and name merging as GetBalanceSheet. Each row quotes the
  ''' account number and name; a blank date means today.
  ''' </summary>
  Function GetTrialBalance(ByVal BalanceDate As String, ByVal GLCompanyString As String, ByRef GLCompanyKeys As String, ByVal ClassString As String, ByVal ClassKeys As String, ByVal ZeroAccounts As String, ByVal CashBasis As String) As String
    Dim oTrialBalance As New GALTEVIO.Reports.StandardReports.FinancialTrialBalance
    Dim oData As New GALTEVIO.Framework.RemoteObjectRequest(s.CompanyKey, s.UserKey)
    Dim oResults As ASObject
    Dim dt As DataTable
    Dim sLine As String
    Dim sReturn As String = "AccountNumber, AccountName, Debit, Credit"
    Dim SkipZeroAccounts As Boolean
    Dim bCashBasis As Integer

    SkipZeroAccounts = ValidBoolean(ZeroAccounts)
    bCashBasis = ValidBoolean(CashBasis, 0)
    GLCompanyKeys = GLCompanyKeys.Replace(",", "|")
    SetGLCompanyKeys(GLCompanyString, GLCompanyKeys)
    ClassKeys = ClassKeys.Replace(",", "|")
    SetClassKeys(ClassString, ClassKeys)

    'Set up the report parameters
    oData.clearParams()
    oData.addParam("AsOfDate", u.OverrideBlank(BalanceDate, u.getSQLDate(Date.Today)))
    oData.addParam("GLCompanyKeys", GLCompanyKeys)
    oData.addParam("ClassKeys", ClassKeys)
    oData.addParam("CashBasis", bCashBasis)
    oData.addParam("RevalueRates", New String() {})
    oResults = oTrialBalance.getData(oData)

    dt = oResults.Item("data").Item("table")

    For Each dr As DataRow In dt.Rows
      ' An account is skipped only when its debit and its credit are both zero.
      If SkipZeroAccounts And u.OverrideBlank(dr.Item("Credit"), 0) = 0 And u.OverrideBlank(dr.Item("Debit"), 0) = 0 Then
        Continue For
      End If

      If sReturn.Length > 0 Then
        sReturn = sReturn & vbCrLf
      End If

      ' Debit and Credit are joined with a bare comma, while the other fields use ", ".
      sLine = """" & dr.Item("AccountNumber") & """, " & """" & dr.Item("AccountName") & """, " & u.OverrideBlank(dr.Item("Debit"), 0, , 2).ToString & "," & u.OverrideBlank(dr.Item("Credit"), 0, , 2).ToString
      sReturn = sReturn & sLine
    Next

    Return sReturn
  End Function

  ''' <summary>
  ''' Produces a per-person or per-month labor hours table from the project billable hour summary
  ''' report. All filters go into a RemoteObjectRequest as given, the report runs late-bound, and
  ''' each result row becomes plan, actual, percentage and variance figures rounded to two places.
  ''' No return type is declared, so the text comes back as Object.
  ''' </summary>
  Function GetProjectBillableHours(ByVal GLCompanyKeys As String, ByVal OfficeKeys As String, ByVal DepartmentKeys As String, ByVal TeamKeys As String, ByVal UserKeys As String, ByVal ClientKey As String, ClientDivisionKey As String, ByVal ClientProductKey As String, ByVal LaborBudgetKey As String, ByVal StartingYear As String, ByVal StartingMonth As String, ByVal NumberOfMonths As String, ByVal IncludeNonBillable As Boolean, ByVal ActiveOnly As Boolean, ByVal ParentClientKey As String, ByVal IsMonthInGroup As String, ByVal SumByMonth As String, ByVal IsStaffInGroup As String, ByVal ExcludeContractor As Boolean, YTDLastMonth As Boolean, ByVal GroupBy1 As String, ByVal GroupBy2 As String, ByVal GroupBy3 As String, ByVal SuppressZeroRows As Boolean)
    Dim sReturn As String = ""
    Dim sLine As String = ""

    Dim oData As New GALTEVIO.Framework.RemoteObjectRequest(s.CompanyKey, s.UserKey)
    oData.clearParams()

    oData.addParam("GLCompanyKeys", GLCompanyKeys)
    oData.addParam("OfficeKeys", OfficeKeys)
    oData.addParam("DepartmentKeys", DepartmentKeys)
    oData.addParam("TeamKeys", TeamKeys)
    oData.addParam("UserKeys", UserKeys)
    ' Held as Object, so run is resolved at runtime.
    Dim oReq As Object = New GALTEVIO.Reports.StandardReports.ProjectBillableHourSummary
    oData.addParam("ClientKey", ClientKey)
    oData.addParam("ClientDivisionKey", ClientDivisionKey)
    oData.addParam("ClientProductKey", ClientProductKey)
    oData.addParam("LaborBudgetKey", LaborBudgetKey)
    oData.addParam("Year", StartingYear)
    oData.addParam("Month", StartingMonth)
    oData.addParam("NumberOfMonths", NumberOfMonths)
    ' Boolean flags are sent as Int16, 1 for True and 0 for False.
    oData.addParam("IncludeNonBillable", Convert.ToInt16(IncludeNonBillable))
    oData.addParam("ActiveOnly", Convert.ToInt16(ActiveOnly))
    oData.addParam("ParentClientKey", ParentClientKey)
    oData.addParam("IsMonthInGroup", IsMonthInGroup)
    oData.addParam("SumBy1", SumByMonth)
    oData.addParam("IsStaffInGroup", IsStaffInGroup)
    oData.addParam("ExcludeContractor", Convert.ToInt16(ExcludeContractor))
    oData.addParam("YTDLastMonth", Convert.ToInt16(YTDLastMonth))
    oData.addParam("GroupBy1", GroupBy1)
    oData.addParam("GroupBy2", GroupBy2)
    oData.addParam("GroupBy3", GroupBy3)
    oData.addParam("SuppressZeroRows", Convert.ToInt16(SuppressZeroRows))
    oData.addParam("GoogleFinancials", True)

    ' The summary rows come back as a DataView under data, then dsTable.
    Dim oResults As ASObject = oReq.run(oData)
    Dim dt As DataView = oResults.Item("data").Item("dsTable")

    Dim sCols As New ArrayList()
    ' SumByMonth goes through u.OverrideBlank with 0: zero gives one row per person (UserName),
    ' anything else one row per month (MonthName). The header's first column and each row's first
    ' field follow the same choice.
    If u.OverrideBlank(SumByMonth, 0) = 0 Then
      sReturn = "Person, Billable Hours Plan,Billable Hours Actual,Billable Hours % of Plan,Billable Hours % of Total,Billable Hours Variance,Non BillableHours Plan, Non Billable HoursActual, Non Billable Hours % of Plan, Non Billable Hours % of Total,Total Hours Plan, Total Hours Actual, Total Hours % of Plan, Total Hours Plan %"
      sCols.Add("UserName")
    Else
      sReturn = "Month, Billable Hours Plan,Billable Hours Actual,Billable Hours % of Plan,Billable Hours % of Total,Billable Hours Variance,Non BillableHours Plan, Non Billable HoursActual, Non Billable Hours % of Plan, Non Billable Hours % of Total,Total Hours Plan, Total Hours Actual, Total Hours % of Plan, Total Hours Plan %"
      sCols.Add("MonthName")
    End If

    sCols.Add("BillableHoursPlan")
    sCols.Add("BillableHoursActual")
    sCols.Add("BillableHours%OfPlan")
    sCols.Add("BillableHours%OfTotal")
    sCols.Add("BillableHoursVariance")
    sCols.Add("NonBillableHoursPlan")
    sCols.Add("NonBillableHoursActual")
    sCols.Add("NonBillableHours%OfPlan")
    sCols.Add("NonBillableHours%OfTotal")
    sCols.Add("TotalHoursPlan")
    sCols.Add("TotalHoursActual")
    sCols.Add("TotalHours%OfPlan")
    sCols.Add("TotalHoursPlan%")

    Dim aData As New ArrayList
    For Each dr As DataRow In dt.ToTable.Rows
      Dim oItem As New ASObject
      If u.OverrideBlank(SumByMonth, 0) = 0 Then
        oItem.Item("UserName") = dr.Item("UserName")
      Else
        oItem.Item("MonthName") = dr.Item("MonthName")
      End If
      ' Every figure is rounded to two places. Ratios go through u.SafeDiv with 0.0 as its third
      ' argument and are then scaled to percent. Example: 30 billable hours against a plan of 40
      ' gives 75.
      oItem.Item("BillableHoursPlan") = Math.Round(Convert.ToDecimal(dr.Item("HoursPlanBillable")), 2)
      oItem.Item("BillableHoursActual") = Math.Round(Convert.ToDecimal(dr.Item("HoursBillable")), 2)
      oItem.Item("BillableHours%OfPlan") = Math.Round((u.SafeDiv(Convert.ToDecimal(dr.Item("HoursBillable")), Convert.ToDecimal(dr.Item("HoursPlanBillable")), 0.0) * 100.0), 2)
      oItem.Item("BillableHours%OfTotal") = Math.Round((u.SafeDiv(Convert.ToDecimal(dr.Item("HoursBillable")), Convert.ToDecimal(dr.Item("HoursTotal")), 0.0) * 100.0), 2)
      oItem.Item("BillableHoursVariance") = Math.Round(Convert.ToDecimal(dr.Item("CHVariance")), 2)
      ' Non-billable plan is available plan minus billable plan. Example: 160 available and 120
      ' planned billable give 40.
      oItem.Item("NonBillableHoursPlan") = Math.Round(Convert.ToDecimal(dr.Item("HoursPlanAvailable")) - Convert.ToDecimal(dr.Item("HoursPlanBillable")), 2)
      ' Non-billable actual is total hours minus billable hours.
      oItem.Item("NonBillableHoursActual") = Math.Round(Convert.ToDecimal(dr.Item("HoursTotal")) - Convert.ToDecimal(dr.Item("HoursBillable")), 2)
      oItem.Item("NonBillableHours%OfPlan") = Math.Round((u.SafeDiv(Convert.ToDecimal(dr.Item("HoursTotal") - dr.Item("HoursBillable")), Convert.ToDecimal(dr.Item("HoursPlanAvailable") - dr.Item("HoursPlanBillable")), 0.0) * 100.0), 2)
      oItem.Item("NonBillableHours%OfTotal") = Math.Round((u.SafeDiv(Convert.ToDecimal(dr.Item("HoursTotal") - dr.Item("HoursBillable")), Convert.ToDecimal(dr.Item("HoursTotal")), 0.0) * 100.0), 2)
      oItem.Item("TotalHoursPlan") = Math.Round(Convert.ToDecimal(dr.Item("HoursPlanAvailable")), 2)
      oItem.Item("TotalHoursActual") = Math.Round(Convert.ToDecimal(dr.Item("HoursTotal")), 2)
      oItem.Item("TotalHours%OfPlan") = Math.Round((u.SafeDiv(Convert.ToDecimal(dr.Item("HoursTotal")), Convert.ToDecimal(dr.Item("HoursPlanAvailable")), 0.0) * 100.0), 2)
      ' Gives the share of available planned hours that were planned as billable.
      oItem.Item("TotalHoursPlan%") = Math.Round((u.SafeDiv(Convert.ToDecimal(dr.Item("HoursPlanBillable")), Convert.ToDecimal(dr.Item("HoursPlanAvailable")), 0.0) * 100.0), 2)
      oItem.Item("HoursPlanAvailable") = Math.Round(Convert.ToDecimal(dr.Item("HoursPlanAvailable")), 2)
      oItem.Item("HoursTotal") = Math.Round(Convert.ToDecimal(dr.Item("HoursTotal")), 2)
      aData.Add(oItem)
    Next
    ' Each row starts on a new line and every field is quoted and followed by a comma, so rows end
    ' with a trailing comma the header does not have.
    For Each oItem In aData
      sReturn &= vbNewLine
      If u.OverrideBlank(SumByMonth, 0) = 0 Then
        sReturn &= """" & oItem("UserName") & """" & ","
      Else
        sReturn &= """" & oItem("MonthName") & """" & ","
      End If
      sReturn &= """" & oItem("BillableHoursPlan") & """" & ","
      sReturn &= """" & oItem("BillableHoursActual") & """" & ","
      sReturn &= """" & oItem("BillableHours%OfPlan") & """" & ","
      sReturn &= """" & oItem("BillableHours%OfTotal") & """" & ","
      sReturn &= """" & oItem("BillableHoursVariance") & """" & ","
      sReturn &= """" & oItem("NonBillableHoursPlan") & """" & ","
      sReturn &= """" & oItem("NonBillableHoursActual") & """" & ","
      sReturn &= """" & oItem("NonBillableHours%OfPlan") & """" & ","
      sReturn &= """" & oItem("NonBillableHours%OfTotal") & """" & ","
      sReturn &= """" & oItem("TotalHoursPlan") & """" & ","
      sReturn &= """" & oItem("TotalHoursActual") & """" & ","
      sReturn &= """" & oItem("TotalHours%OfPlan") & """" & ","
      sReturn &= """" & oItem("TotalHoursPlan%") & """" & ","
    Next
    Return sReturn
  End Function

  ''' <summary>
  ''' Produces the dollar counterpart of the hours summary from the project billable dollar summary
  ''' report, with plan, billed, unbilled and write-off figures per person or per month. Parameters,
  ''' late-bound run and output format match GetProjectBillableHours.
  ''' </summary>
  Function GetProjectBillableDollars(ByVal GLCompanyKeys As String, ByVal OfficeKeys As String, ByVal DepartmentKeys As String, ByVal TeamKeys As String, ByVal UserKeys As String, ByVal ClientKey As String, ClientDivisionKey As String, ByVal ClientProductKey As String, ByVal LaborBudgetKey As String, ByVal StartingYear As String, ByVal StartingMonth As String, ByVal NumberOfMonths As String, ByVal ActiveOnly As Boolean, ByVal ParentClientKey As String, ByVal IsMonthInGroup As String, ByVal SumByMonth As String, ByVal IsStaffInGroup As String, ByVal ExcludeContractor As Boolean, YTDLastMonth As Boolean, ByVal GroupBy1 As String, ByVal GroupBy2 As String, ByVal GroupBy3 As String, ByVal SuppressZeroRows As Boolean)
    Dim sReturn As String = ""
    Dim sLine As String = ""

    Dim oData As New GALTEVIO.Framework.RemoteObjectRequest(s.CompanyKey, s.UserKey)
    oData.clearParams()

    oData.addParam("GLCompanyKeys", GLCompanyKeys)
    oData.addParam("OfficeKeys", OfficeKeys)
    oData.addParam("DepartmentKeys", DepartmentKeys)
    oData.addParam("TeamKeys", TeamKeys)
    oData.addParam("UserKeys", UserKeys)
    Dim oReq As Object = New GALTEVIO.Reports.StandardReports.ProjectBillableDollarSummary
    oData.addParam("ClientKey", ClientKey)
    oData.addParam("ClientDivisionKey", ClientDivisionKey)
    oData.addParam("ClientProductKey", ClientProductKey)
    oData.addParam("LaborBudgetKey", LaborBudgetKey)
    oData.addParam("Year", StartingYear)
    oData.addParam("Month", StartingMonth)
    oData.addParam("NumberOfMonths", NumberOfMonths)
    oData.addParam("ActiveOnly", Convert.ToInt16(ActiveOnly))
    oData.addParam("ParentClientKey", ParentClientKey)
    oData.addParam("IsMonthInGroup", IsMonthInGroup)
    oData.addParam("SumBy1", SumByMonth)
    oData.addParam("IsStaffInGroup", IsStaffInGroup)
    oData.addParam("ExcludeContractor", Convert.ToInt16(ExcludeContractor))
    oData.addParam("YTDLastMonth", Convert.ToInt16(YTDLastMonth))
    oData.addParam("GroupBy1", GroupBy1)
    oData.addParam("GroupBy2", GroupBy2)
    oData.addParam("GroupBy3", GroupBy3)
    oData.addParam("SuppressZeroRows", Convert.ToInt16(SuppressZeroRows))
    oData.addParam("GoogleFinancials", True)

    Dim oResults As ASObject = oReq.run(oData)
    Dim dt As DataView = oResults.Item("data").Item("dsTable")

    Dim sCols As New ArrayList()
    If u.OverrideBlank(SumByMonth, 0) = 0 Then
      sReturn = "Person,Plan,Billed,Billed Only % of Plan,Variance,UnBilled,Billed & UnBilled Total,Billed & UnBilled % of Plan,Billed & UnBilled Variance,Billed & UnBilled Write Off,Billed & UnBilled % of Total,Billed & UnBilled Plan %"
      sCols.Add("UserName")
    Else
      sReturn = "Month,Plan,Billed,Billed Only % of Plan,Variance,UnBilled,Billed & UnBilled Total,Billed & UnBilled % of Plan,Billed & UnBilled Variance,Billed & UnBilled Write Off,Billed & UnBilled % of Total,Billed & UnBilled Plan %"
      sCols.Add("MonthName")
    End If

    sCols.Add("DollarsPlanBillable")
    sCols.Add("DollarsBilled")
    sCols.Add("Billed%OfPlan")
    sCols.Add("BilledVariance")
    sCols.Add("UnBilled")
    sCols.Add("Total")
    sCols.Add("UnBilled%OfPlan")
    sCols.Add("Variance")
    sCols.Add("WriteOff")
    sCols.Add("%OfTotal")
    sCols.Add("Plan%")

    Dim aData As New ArrayList
    For Each dr As DataRow In dt.ToTable.Rows
      Dim oItem As New ASObject
      If u.OverrideBlank(SumByMonth, 0) = 0 Then
        oItem.Item("UserName") = dr.Item("UserName")
      Else
        oItem.Item("MonthName") = dr.Item("MonthName")
      End If
      oItem.Item("DollarsPlanBillable") = Math.Round(Convert.ToDecimal(dr.Item("DollarsPlanBillable")), 2)
      oItem.Item("DollarsBilled") = Math.Round(Convert.ToDecimal(dr.Item("DollarsBilled")), 2)
      oItem.Item("Billed%OfPlan") = Math.Round((u.SafeDiv(Convert.ToDecimal(dr.Item("DollarsBilled")), Convert.ToDecimal(dr.Item("DollarsPlanBillable")), 0.0) * 100.0), 2)
      ' Plan minus billed. Example: plan 1000 and billed 800 give 200.
      oItem.Item("BilledVariance") = Math.Round(Convert.ToDecimal(dr.Item("DollarsPlanBillable")) - Convert.ToDecimal(dr.Item("DollarsBilled")), 2)
      oItem.Item("UnBilled") = Math.Round(Convert.ToDecimal(dr.Item("DollarsUnbilled")), 2)
      ' Billed plus unbilled.
      oItem.Item("Total") = Math.Round(Convert.ToDecimal(dr.Item("DollarsBilled")) + Convert.ToDecimal(dr.Item("DollarsUnbilled")), 2)
      ' Billed and unbilled together, as a percent of plan.
      oItem.Item("UnBilled%OfPlan") = Math.Round((u.SafeDiv(Convert.ToDecimal(dr.Item("DollarsBilled")) + Convert.ToDecimal(dr.Item("DollarsUnbilled")), Convert.ToDecimal(dr.Item("DollarsPlanBillable")), 0.0) * 100.0), 2)
      ' Plan minus billed minus unbilled. Example: plan 1000, billed 800 and unbilled 150 give 50.
      oItem.Item("Variance") = Math.Round(Convert.ToDecimal(dr.Item("DollarsPlanBillable")) - Convert.ToDecimal(dr.Item("DollarsBilled")) - Convert.ToDecimal(dr.Item("DollarsUnbilled")), 2)
      oItem.Item("WriteOff") = Math.Round(Convert.ToDecimal(dr.Item("DollarsWriteOff")), 2)
      ' Write-off as a share of billed, unbilled and write-off together. Example: a write-off of
      ' 50 with billed 800 and unbilled 150 gives 50 / 1000, so 5.
      oItem.Item("%OfTotal") = Math.Round((u.SafeDiv(Convert.ToDecimal(dr.Item("DollarsWriteOff")), Convert.ToDecimal(dr.Item("DollarsBilled")) + Convert.ToDecimal(dr.Item("DollarsUnbilled") + Convert.ToDecimal(dr.Item("DollarsWriteOff"))), 0.0) * 100.0), 2)
      ' Works on the hour columns without Convert.ToDecimal, unlike the dollar figures.
      oItem.Item("Plan%") = Math.Round((u.SafeDiv(dr.Item("HoursPlanBillable"), dr.Item("HoursPlanAvailable"), 0.0) * 100.0), 2)
      oItem.Item("HoursPlanAvailable") = dr.Item("HoursPlanAvailable")
      oItem.Item("HoursTotal") = dr.Item("HoursTotal")
      aData.Add(oItem)
    Next
    ' Same row format as the hours summary: quoted fields, each followed by a comma.
    For Each oItem In aData
      sReturn &= vbNewLine
      If u.OverrideBlank(SumByMonth, 0) = 0 Then
        sReturn &= """" & oItem("UserName") & """" & ","
      Else
        sReturn &= """" & oItem("MonthName") & """" & ","
      End If
      sReturn &= """" & oItem("DollarsPlanBillable") & """" & ","
      sReturn &= """" & oItem("DollarsBilled") & """" & ","
      sReturn &= """" & oItem("Billed%OfPlan") & """" & ","
      sReturn &= """" & oItem("BilledVariance") & """" & ","
      sReturn &= """" & oItem("UnBilled") & """" & ","
      sReturn &= """" & oItem("Total") & """" & ","
      sReturn &= """" & oItem("UnBilled%OfPlan") & """" & ","
      sReturn &= """" & oItem("Variance") & """" & ","
      sReturn &= """" & oItem("WriteOff") & """" & ","
      sReturn &= """" & oItem("%OfTotal") & """" & ","
      sReturn &= """" & oItem("Plan%") & """" & ","
    Next
    Return sReturn
  End Function

  ''' <summary>
  ''' Builds a profit-and-loss text table. The account list from getGLAccounts is the row skeleton;
  ''' a fetch method picked by DisplayMode (held in q) then returns numbered tables Transactions1,
  ''' Transactions2 and so on, each becoming one Double column named after its label in
  ''' oAmountDates. memHash records the column order and drives both the data rows and the header
  ''' line, which is prepended last.
  ''' </summary>
  Function GetProfitAndLoss(ByVal StartDate As String, ByVal EndDate As String, ByVal GLCompanyString As String, ByRef GLCompanyKeys As String, ByVal OfficeString As String, ByVal OfficeKeys As String, ByVal ClassString As String, ByVal ClassKeys As String, ByVal DepartmentString As String, ByVal DepartmentKeys As String, ByVal DisplayMode As String, ByVal OneColumnPer As String, ByVal CashBasis As String, ByVal CashBasisLegacy As String, ByVal ZeroAccounts As String, ByVal SubAccounts As String, ByVal StartDateList As String, ByVal EndDateList As String, ByVal BudgetMonth As String, ByVal BudgetYear As String, ByVal LoadingBudgetYTD As String, ByVal Comp1StartDate As String, ByVal Comp1EndDate As String, ByVal Comp2StartDate As String, ByVal Comp2EndDate As String, ByVal ShowDifference As String, ByVal IncludeYTD As String, ByVal GLBudgetKey As String) As String
    ' Untyped so its report methods are called late-bound; modes that do not set it get a report
    ' object just before use.
    Dim ProfitAndLoss
    Dim oData As New GALTEVIO.Framework.RemoteObjectRequest(s.CompanyKey, s.UserKey)
    ' Stays "getData" when no branch changes it, which leads to the single Amount column.
    Dim q As String = "getData"
    Dim oResults As ASObject = Nothing
    Dim oTable As DataTable
    Dim sLine As String
    Dim sReturn As String = ""
    ' Maps column position to column name starting at 1; positions 1 and 2 are the quoted account
    ' fields and every later position is an amount label.
    Dim memHash As New Hashtable
    Dim bCashBasis, bCashBasisLegacy As Integer
    Dim bZeroAccounts, bSubAccounts As Boolean
    Dim oAmountDates As Array = Nothing
    Dim sDate As String
    Dim oStartDateArray As Array = Nothing
    Dim oEndDateArray As Array = Nothing

    bCashBasis = ValidBoolean(CashBasis, 0)
    bCashBasisLegacy = ValidBoolean(CashBasisLegacy, 0)
    bZeroAccounts = ValidBoolean(ZeroAccounts)
    bSubAccounts = ValidBoolean(SubAccounts)

    'Set up the report parameters
    GLCompanyKeys = GLCompanyKeys.Replace(",", "|")
    SetGLCompanyKeys(GLCompanyString, GLCompanyKeys)

    OfficeKeys = OfficeKeys.Replace(",", "|")
    SetOfficeKeys(OfficeString, OfficeKeys)

    ClassKeys = ClassKeys.Replace(",", "|")
    SetClassKeys(ClassString, ClassKeys)

    DepartmentKeys = DepartmentKeys.Replace(",", "|")
    SetDepartmentKeys(DepartmentString, DepartmentKeys)

    oData.clearParams()
    oData.addParam("StartDate", u.OverrideBlank(StartDate, u.getSQLDate(Date.Today)))
    oData.addParam("EndDate", u.OverrideBlank(EndDate, u.getSQLDate(Date.Today)))
    oData.addParam("GLCompanyKeys", GLCompanyKeys)
    oData.addParam("OfficeKeys", OfficeKeys)
    oData.addParam("ClassKeys", ClassKeys)
    oData.addParam("OfficeKeys", OfficeKeys)
    oData.addParam("DepartmentKeys", DepartmentKeys)
    oData.addParam("UseCashBasisAccountType", bCashBasis)
    ' AccrualBasis is the opposite of the cash flag: 1 becomes 0 and 0 becomes 1.
    oData.addParam("AccrualBasis", Math.Abs(bCashBasis - 1))
    oData.addParam("CashBasisLegacy", bCashBasisLegacy)
    oData.addParam("RevalueRates", New String() {})

    'We start the returned report with two columns the AccountNumber and the account name.
    memHash.Add(1, "AccountNumber")
    memHash.Add(2, "AccountName")

    ' DisplayMode is lower-cased, so matching ignores case.
    Select Case DisplayMode.ToLower
      Case "singlerange"
        ' Company, office, class and department each fetch one column per entity (OneColumnPer 1
        ' to 4) with labels from GetEntityList; "all" or blank runs the plain report with an
        ' optional year-to-date column. Any other value leaves q as "getData".
        Select Case OneColumnPer.ToLower
          Case "company"
            ProfitAndLoss = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
            q = "getOneColumnPerData"
            oAmountDates = GetEntityList("Company")
            oData.addParam("OneColumnPerList", oAmountDates)
            oData.addParam("OneColumnPer", 1)
          Case "office"
            ProfitAndLoss = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
            oAmountDates = GetEntityList("Office")
            q = "getOneColumnPerData"
            oData.addParam("OneColumnPerList", oAmountDates)
            oData.addParam("OneColumnPer", 2)
          Case "class"
            ProfitAndLoss = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
            oAmountDates = GetEntityList("Class")
            q = "getOneColumnPerData"
            oData.addParam("OneColumnPerList", oAmountDates)
            oData.addParam("OneColumnPer", 3)
          Case "department"
            ProfitAndLoss = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
            oAmountDates = GetEntityList("Department")
            q = "getOneColumnPerData"
            oData.addParam("OneColumnPerList", oAmountDates)
            oData.addParam("OneColumnPer", 4)
          Case "all", ""
            ProfitAndLoss = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
            q = "getReport"
            oData.addParam("IncludeYTD", IncludeYTD)
        End Select
      Case "comparative"
        ProfitAndLoss = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
        q = "getMultiColumnData"
        oData.addParam("AccrualBasis", Math.Abs(bCashBasis - 1))

        ' If any comparison date is given, both lists are built from the two Comp pairs, first
        ' range first.
        If (Comp1StartDate & Comp1EndDate & Comp2StartDate & Comp2EndDate).Length > 0 Then
          StartDateList = Comp1StartDate & "," & Comp2StartDate
          EndDateList = Comp1EndDate & "," & Comp2EndDate
        Else
          ' Otherwise a blank list becomes the single start date twice, such as "S,S", and the end
          ' list likewise; the two identical labels this produces collapse into one column later.
          StartDateList = u.OverrideBlank(StartDateList, u.OverrideBlank(StartDate, u.getSQLDate(Date.Today)) & "," & u.OverrideBlank(StartDate, u.getSQLDate(Date.Today)))
          EndDateList = u.OverrideBlank(EndDateList, u.OverrideBlank(EndDate, u.getSQLDate(Date.Today)) & "," & u.OverrideBlank(EndDate, u.getSQLDate(Date.Today)))
        End If
      ' Monthly uses the same defaults; the monthly spans themselves come from StartDateList and
      ' EndDateList.
      Case "monthly"
        ProfitAndLoss = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
        q = "getMultiColumnData"
        oData.addParam("AccrualBasis", Math.Abs(bCashBasis - 1))
        StartDateList = u.OverrideBlank(StartDateList, u.OverrideBlank(StartDate, u.getSQLDate(Date.Today)) & "," & u.OverrideBlank(StartDate, u.getSQLDate(Date.Today)))
        EndDateList = u.OverrideBlank(EndDateList, u.OverrideBlank(EndDate, u.getSQLDate(Date.Today)) & "," & u.OverrideBlank(EndDate, u.getSQLDate(Date.Today)))

      ' Converts a calendar month name into that month's position in the fiscal year starting at
      ' FirstMonth.
      Case "budget"
        Dim oDR As DataRow
        Dim myStartingMonth As Integer
        Dim dictionary As Dictionary(Of String, Integer) = New Dictionary(Of String, Integer)()
        oDR = f.GetPreferenceRow(mlCompanyKey)
        myStartingMonth = u.OverrideNull(oDR.Item("FirstMonth"), 1)
        dictionary.Add("January", 1)
        dictionary.Add("February", 2)
        dictionary.Add("March", 3)
        dictionary.Add("April", 4)
        dictionary.Add("May", 5)
        dictionary.Add("June", 6)
        dictionary.Add("July", 7)
        dictionary.Add("August", 8)
        dictionary.Add("September", 9)
        dictionary.Add("October", 10)
        dictionary.Add("November", 11)
        dictionary.Add("December", 12)

        ' BudgetMonth must be one of these English month names with this capitalisation, since
        ' reading a missing Dictionary key throws KeyNotFoundException.
        Dim monthNumber As Integer = dictionary(BudgetMonth)
        If monthNumber = 0 Then
          monthNumber = -1
        Else
          ' Example with the fiscal year starting in April (4): June gives 6 - 4 + 1 = 3, and
          ' February gives 2 - 4 + 13 = 11.
          monthNumber = monthNumber - myStartingMonth + IIf(monthNumber < myStartingMonth, 13, 1)
        End If
        ProfitAndLoss = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
        oData.addParam("Month", monthNumber)
        oData.addParam("GLBudgetKey", GLBudgetKey)
        q = "getBudget"
    End Select

    ' Split only after every branch has had its chance to fill the lists; a blank list still
    ' yields one empty entry.
    oStartDateArray = StartDateList.Split(",")
    oEndDateArray = EndDateList.Split(",")
    oData.addParam("StartDateList", StartDateList)
    oData.addParam("EndDateList", EndDateList)
    ' Covers OneColumnPer values that no case above handles.
    If ProfitAndLoss Is Nothing Then
      ProfitAndLoss = New GALTEVIO.Reports.StandardReports.FinancialCorporatePL
    End If
    ' The GL account rows are fetched with the same parameters in every mode, and amount columns
    ' are added to this table later.
    oResults = ProfitAndLoss.getGLAccounts(oData)
    oTable = oResults.Item("data").Item("tGLAccount")

    Select Case q
      Case "getOneColumnPerData"
        oResults = ProfitAndLoss.getOneColumnPerData(oData)
      Case "getMultiColumnData"
        Dim oDisplayDates As New ArrayList
        ' One label per range, "start to end" in the session culture. A label already present is
        ' not added again, because each label becomes a DataTable column name and adding a
        ' duplicate column name throws.
        For d As Integer = 0 To oStartDateArray.Length - 1
          sDate = u.FormatDate(oStartDateArray(d).ToString, s.Culture, 0)
          Dim oDate As New ASObject
          Dim bDateExists As Boolean = True
          If oEndDateArray.Length - 1 >= d Then
            sDate &= " to " & u.FormatDate(oEndDateArray(d).ToString, s.Culture, 0)
            oDate.Item("Label") = sDate
          End If

          For Each currentDate As ASObject In oDisplayDates
            If currentDate.Item("Label") = oDate.Item("Label") Then
              bDateExists = False
              Exit For
            End If
          Next

          If bDateExists Then
            oDisplayDates.Add(oDate)
          End If
        Next

        oResults = ProfitAndLoss.getMultiColumnData(oData)
        ' The difference is Transactions1 minus Transactions2 and is stored under the number after
        ' the last label (Transactions3 for two ranges), so it only has meaning with two date ranges.
        If ShowDifference = "1" Then
          oResults.Item("data")("Transactions" & (oDisplayDates.Count + 1).ToString) = getDifferenceDataTable(oResults.Item("data").Item("Transactions1"), oResults.Item("data").Item("Transactions2"))
          Dim oDate As New ASObject
          oDate.Item("Label") = "Difference"
          oDisplayDates.Add(oDate)
        End If
        oAmountDates = oDisplayDates.ToArray
      Case "getBudget"
        Dim oDisplayDates As New ArrayList
        Dim oActuals As ASObject
        ' The first getData call runs with the Month and GLBudgetKey parameters added in the
        ' budget branch.
        oResults = ProfitAndLoss.getData(oData)

        oActuals = oResults
        ' A fresh container holds only the renamed tables, so nothing else from the first call
        ' reaches the column loop.
        oResults = New ASObject
        oResults.Add("data", New ASObject)

        ' Actuals become column 1, the budget column 2 and their difference column 3, matching the
        ' three labels added in the same order.
        oResults.Item("data").Item("Transactions1") = oActuals.Item("data").Item("Transactions")
        Dim oDate As New ASObject
        oDate.Item("Label") = IIf(u.OverrideBlank(BudgetMonth, 0) > 0, BudgetMonth.ToString & "/", "") & u.OverrideBlank(BudgetYear, Date.Now.Year, "").ToString & " Actual"
        oDisplayDates.Add(oDate)
        Dim oBudget As ASObject
        oBudget = ProfitAndLoss.getBudget(oData)
        oResults.Item("data").Item("Transactions2") = oBudget.Item("data").Item("Transactions")
        oDate = New ASObject
        ' GetBudgetName gives an empty string when the key finds no budget, and "Budget" is passed
        ' as the alternative label.
        oDate.Item("Label") = u.OverrideBlank(GetBudgetName(GLBudgetKey), "Budget")
        oDisplayDates.Add(oDate)
        oAmountDates = oDisplayDates.ToArray

        ' Per account, actual minus budget.
        oResults.Item("data").Item("Transactions3") = getDifferenceDataTable(oResults.Item("data").Item("Transactions1"), oResults.Item("data").Item("Transactions2"))

        oDate = New ASObject
        oDate.Item("Label") = "Difference"
        oDisplayDates.Add(oDate)

        oAmountDates = oDisplayDates.ToArray

        ' Year-to-date adds columns 4 to 6: actual YTD, budget YTD and their difference.
        If u.OverrideBlank(LoadingBudgetYTD, False, "") Then
          Dim oDR As DataRow
          Dim dtStartDate As Date
          Dim iYear As Integer
          Dim YTDActualArray As ArrayList

          oDR = f.GetPreferenceRow(s.CompanyKey)
          iYear = BudgetYear
          ' Example: FirstMonth 4 and BudgetYear Y build the text "4/1/Y", which is converted to a
          ' Date in the current culture.
          dtStartDate = CStr(u.OverrideNull(oDR.Item("FirstMonth"), 1)) & "/1/" & iYear.ToString

          ' If that fiscal start lies after the report start date, the previous fiscal year is
          ' used, so a February start date with an April fiscal start goes back to April of the
          ' year before.
          If dtStartDate > StartDate Then dtStartDate = DateAdd(DateInterval.Year, -1, dtStartDate)

          YTDActualArray = New ArrayList
          ' StartDate is added again with the fiscal-year start before the second getData, which
          ' supplies the YTD actuals.
          oData.addParam("StartDate", dtStartDate)
          oActuals = ProfitAndLoss.getData(oData)
          oResults.Item("data").Item("Transactions4") = oActuals.Item("data").Item("Transactions")

          oDate = New ASObject
          oDate.Item("Label") = IIf(u.OverrideBlank(BudgetMonth, 0) > 0, BudgetMonth.ToString & "/", "") & u.OverrideBlank(BudgetYear, Date.Now.Year, "").ToString & " Actual YTD"
          oDisplayDates.Add(oDate)

          ' LoadingBudgetYTD is added only before the second getBudget call, so the first budget
          ' column is fetched without it.
          oData.addParam("LoadingBudgetYTD", LoadingBudgetYTD)
          oBudget = ProfitAndLoss.getBudget(oData)
          oResults.Item("data").Item("Transactions5") = oBudget.Item("data").Item("Transactions")

          oDate = New ASObject
          oDate.Item("Label") = u.OverrideBlank(GetBudgetName(GLBudgetKey), "Budget") & " YTD"
          oDisplayDates.Add(oDate)
          oAmountDates = oDisplayDates.ToArray

          oResults.Item("data").Item("Transactions6") = getDifferenceDataTable(oResults.Item("data").Item("Transactions4"), oResults.Item("data").Item("Transactions5"))

          oDate = New ASObject
          oDate.Item("Label") = "YTD Difference"
          oDisplayDates.Add(oDate)

          oAmountDates = oDisplayDates.ToArray
        End If
      Case "getReport"
        StartDate = u.OverrideBlank(StartDate, u.getSQLDate(Date.Today))
        EndDate = u.OverrideBlank(EndDate, u.getSQLDate(Date.Today))
        Dim oDisplayDates As New ArrayList
        Dim oActualDate As New ASObject
        ' The label joins the start and end dates in short date form.
        oActualDate.Item("Label") = Date.Parse(StartDate).ToShortDateString & " - " & Date.Parse(EndDate).ToShortDateString
        oDisplayDates.Add(oActualDate)

        ' Range 1 is sent for this plain report.
        oData.addParam("Range", 1)
        Dim oActual As ASObject = ProfitAndLoss.getData(oData)
        oResults = New ASObject
        oResults.Add("data", New ASObject)
        oResults.Item("data").Item("Transactions1") = oActual.Item("data").Item("Transactions")
        If IncludeYTD = "1" Then
          ' The YTD year comes from EndDate, held in dtStartDate: if its month is before
          ' FirstMonth, the fiscal year began the year before. Example: FirstMonth 7 with an end
          ' date in March gives July 1 of the previous year.
          Dim dtStartDate As Date = Date.Parse(EndDate)
          Dim dtEndDate As Date = Date.Parse(StartDate)
          Dim dtYTDStartDate As Date = dtStartDate
          Dim oDR As DataRow
          Dim iStartingMonth As Integer
          Dim iStartingYear As Integer

          oDR = f.GetPreferenceRow(mlCompanyKey)
          iStartingMonth = u.OverrideNull(oDR.Item("FirstMonth"), 1)
          iStartingYear = dtYTDStartDate.Year
          If dtStartDate.Month < iStartingMonth Then
            iStartingYear -= 1
          End If
          dtYTDStartDate = New Date(iStartingYear, iStartingMonth, 1)
          oData.addParam("StartDate", u.OverrideBlank(dtYTDStartDate, u.getSQLDate(Date.Today)))
          Dim oActualYTD As ASObject = ProfitAndLoss.getData(oData)
          ' The YTD figures become column 2.
          oResults.Item("data").Item("Transactions2") = oActualYTD.Item("data").Item("Transactions")
          oActualDate = New ASObject
          oActualDate.Item("Label") = "(YTD) " & Date.Parse(dtYTDStartDate).ToShortDateString & " - " & Date.Parse(EndDate).ToShortDateString
          oDisplayDates.Add(oActualDate)

        End If
        oAmountDates = oDisplayDates.ToArray
      Case Else
        ' Fallback layout with one column labelled Amount. The report's table key "Transactions"
        ' carries no number, and the column loop below matches an empty suffix to the first label.
        Dim o As New ASObject
        o.Add("Label", "Amount")
        oAmountDates = New ASObject() {o}

        oResults = ProfitAndLoss.getData(oData)
    End Select

    Dim dictLists As New ArrayList

    ' Only DataTable entries count; the text after "Transactions" in each key is the column
    ' number.
    For Each entry As DictionaryEntry In oResults.Item("data")
      If TypeOf entry.Value Is DataTable Then
        Dim listNumber As String = entry.Key.ToString.Replace("Transactions", "")
        If IsNumeric(entry.Key.ToString.Replace("Transactions", "")) Then
          ' Numeric suffixes are kept as Double so Sort orders them by value.
          dictLists.Add(CDbl(listNumber))
        Else
          dictLists.Add(listNumber)
        End If
      End If
    Next

    dictLists.Sort()
    'store the dates in the arraylist in date order because sometimes the dictionary returns them out of order
    'This routine assumes the total number of columns will not exceed 9.
    For Each item As String In dictLists.ToArray()
      ' Each sorted suffix is matched to the label at the same position, suffix 1 to the first
      ' label, or to the first label when the suffix is empty. A suffix with no label, such as a
      ' second table after duplicate labels were merged, adds no column.
      For j As Integer = 0 To oAmountDates.Length - 1
        If "Transactions" & item = "Transactions" & (j + 1).ToString Or item.Length = 0 Then
          ' Adds a Double column named by the label and records the name in memHash, so header and
          ' row output follow the sorted order.
          oTable.Columns.Add(New DataColumn(oAmountDates(j).Item("Label"), System.Type.GetType("System.Double")))
          memHash.Add(memHash.Count + 1, oAmountDates(j).Item("Label"))
          ' Amounts are copied by matching GLAccountKey with a scan of the account rows that stops
          ' at the first match; accounts missing from a table leave that cell empty.
          For Each dr As DataRow In oResults.Item("data").Item("Transactions" & item).Rows
            For Each drItem In oTable.Rows
              If drItem("GLAccountKey") = dr.Item("GLAccountKey") Then
                drItem(oAmountDates(j).Item("Label")) = dr.Item("Amount")
                Exit For
              End If
            Next
          Next
          Exit For
        End If
      Next
    Next

    'end adding dates
    For Each dr As DataRow In oTable.Rows
      sLine = ""
      ' With the zero filter on, a row is kept only if some amount column (position 3 onward)
      ' holds a nonzero number; empty cells are not numeric and count as zero. A nonzero value
      ' sets k to -1; otherwise k runs past memHash.Count and stays positive, so the row is
      ' skipped. With no amount columns the loop never runs, k is 3 and every row is skipped.
      If bZeroAccounts Then
        Dim k As Integer
        For k = 3 To memHash.Count
          If IsNumeric(dr.Item(memHash(k))) AndAlso dr.Item(memHash(k)) <> 0 Then
            k = -1
            Exit For
          End If
        Next
        If k > 0 Then
          Continue For
        End If
      End If

      ' Rows are separated by line breaks; the header is joined in front only at the end.
      If sReturn.Length > 0 Then
        sReturn &= vbCrLf
      End If

      For j As Integer = 1 To memHash.Count
        If sLine.Length > 0 Then
          sLine &= ", "
        End If
        ' Only the account number and name are quoted; amounts are written bare.
        If j = 1 Or j = 2 Then
          sLine &= """"
        End If
        sLine &= "" & dr.Item(memHash(j)) & ""
        If j = 1 Or j = 2 Then
          sLine &= """"
        End If
      Next

      sReturn = sReturn & sLine
    Next

    ' The header lists the memHash names in position order, matching the fields of every row.
    sLine = ""
    For i As Integer = 1 To memHash.Count
      If sLine.Length > 0 Then
        sLine &= ", "
      End If
      sLine = sLine & memHash(i)
    Next

    sReturn = sLine & vbCrLf & sReturn

    Return sReturn
  End Function

  ''' <summary>
  ''' Returns a two-column table with one row per account in the first table: its Amount minus the
  ''' second table's when exactly one row with the same GLAccountKey exists, and 0 otherwise.
  ''' Accounts found only in the second table are left out. Example: 500 against 450 gives 50.
  ''' </summary>
  Private Function getDifferenceDataTable(ByVal actuals As DataTable, ByVal budget As DataTable) As DataTable
    Dim differenceDT As New DataTable
    Dim actualAmount As Double
    ' Columns created without a type hold strings; the numbers convert again when copied into the
    ' Double columns of the report table.
    differenceDT.Columns.Add(New DataColumn("GLAccountKey"))
    differenceDT.Columns.Add(New DataColumn("Amount"))
    For Each dr As DataRow In actuals.Rows

      ' Matches by GLAccountKey through a Select filter built from the key's text.
      Dim budgetAccount() As DataRow = budget.Select("GLAccountKey = " & dr.Item("GLAccountKey").ToString)
      Dim newDataRow As DataRow
      Dim actualDataRow As DataRow
      If budgetAccount.Length = 1 Then
        actualDataRow = budgetAccount(0)
        newDataRow = differenceDT.NewRow
        newDataRow("GLAccountKey") = dr.Item("GLAccountKey")
        newDataRow("Amount") = u.OverrideBlank(dr.Item("Amount"), 0, , 2) - u.OverrideBlank(actualDataRow.Item("Amount"), 0, , 2)
      Else
        newDataRow = differenceDT.NewRow
        newDataRow("GLAccountKey") = dr.Item("GLAccountKey")
        newDataRow("Amount") = 0
      End If
      differenceDT.Rows.Add(newDataRow)
    Next
    Return differenceDT
  End Function

#Region " Private Methods "

  ''' <summary>
  ''' Checks credentials and adds an AuthTicket node to the response. It adds "Failed" when
  ''' validation reports a nonzero ErrorCode or the stored password does not match, "Failed - Not
  ''' Found" when no user row exists, and the exception message when the lookup throws. Otherwise
  ''' the node holds a ticket keyed by UserKey and OwnerCompanyKey, with CompanyKey passed as its
  ''' alternative and a five-day span.
  ''' </summary>
  Public Function Login(ByVal UserID As String, ByVal Password As String) As String
    Dim iCount As Int16 = 0
    Dim oData As New GALTEVIO.Framework.DAL
    Dim drUser As DataRow
    Dim bLockOut As Boolean = True
    Dim returnXML As ASObject = f.validateLogin(UserID, Password, u.getVersion, "", bLockOut)

    If returnXML.Item("ErrorCode") <> 0 Then
      Me.AppendReturnNode("AuthTicket", "Failed")
    Else
      drUser = f.GetUserRow(returnXML.Item("UserKey"))
      Try

        If Not drUser Is Nothing Then
          If u.Decrypt(u.OverrideNull(drUser.Item("Password"))).ToLower = Password.ToLower Then
            Me.AppendReturnNode("AuthTicket", u.getAuthTicket(drUser("UserKey"), u.OverrideNull(drUser.Item("OwnerCompanyKey"), drUser.Item("CompanyKey")), "addin", TimeSpan.FromDays(5), "", u.Encrypt(drUser("UserKey") & "|" & u.OverrideNull(drUser.Item("OwnerCompanyKey"), drUser.Item("CompanyKey")), True, False, False)))
          Else
            Me.AppendReturnNode("AuthTicket", "Failed")
          End If
        Else
          Me.AppendReturnNode("AuthTicket", "Failed - Not Found")
        End If


      Catch e As Exception
        Me.AppendReturnNode("AuthTicket", e.Message)
      End Try
    End If
  End Function

  ''' <summary>
  ''' Decides whether the caller is authenticated. Without a UserToken, the Auth ticket goes to
  ''' u.parseAuth together with mlUserKey and mlCompanyKey. With one, the API token pair is looked
  ''' up and must match exactly one active user, whose key then becomes mlUserKey.
  ''' </summary>
  Protected Function ValidateTicket(ByVal sAuthTicket As String, Optional ByVal sAPIToken As String = Nothing, Optional ByVal sUserToken As String = Nothing) As Boolean
    If String.IsNullOrEmpty(sUserToken) Then
      Return u.parseAuth(sAuthTicket, mlUserKey, mlCompanyKey, True, Nothing)
    Else
      Dim iUserKey As Long
      Dim dr As DataRow

      d.RemoveParameters()
      ' Query-string decoding turns "+" into a space, so spaces are turned back into "+" before
      ' the tokens are looked up.
      d.AddParameter("APIAccessToken", u.OverrideBlank(sAPIToken).Replace(" ", "+"))
      d.AddParameter("PublicUserToken", u.OverrideBlank(sUserToken).Replace(" ", "+"))

      dr = d.ExecuteDataRow("sptUserApiGet")
      ' No row means the token pair is unknown.
      If dr Is Nothing Then
        Return False
      End If

      iUserKey = dr.Item("UserKey")
      mlCompanyKey = u.OverrideBlank(dr.Item("CompanyKey"), 0)

      ' The pair must identify exactly one row; several matching rows are rejected.
      If dr.Table.Rows.Count = 0 Then
        Return False
      Else
        If dr.Table.Rows.Count > 1 Then
          Return False
        Else
          d.RemoveParameters()
          d.AddParameter("@UserKey", iUserKey)
          dr = d.ExecuteDataRow("sptUserGet")

          ' Only an Active value of 1 passes, and mlUserKey is set only on that path.
          If u.OverrideBlank(dr.Item("Active"), 0, "") = 1 Then
            mlUserKey = iUserKey
            Return True
          Else
            Return False
          End If
        End If
      End If

    End If
  End Function

  ''' <summary>
  ''' Turns text flags into a Boolean: "true", "1" and "yes" in any case give True; everything else,
  ''' such as "y" or "on", gives False.
  ''' </summary>
  Private Function ValidBoolean(ByVal UserInput As String) As Boolean
    Select Case u.OverrideBlank(UserInput).ToString.ToLower
      Case "true", "1", "yes"
        Return True
      Case Else
        Return False
    End Select
  End Function

  ''' <summary>
  ''' Integer form of the same test, giving 1 for true, 1 or yes and the Override value otherwise.
  ''' The callers here pass 0, so the result is 1 or 0.
  ''' </summary>
  Private Function ValidBoolean(ByVal UserInput As String, ByRef [Override] As Object) As Integer
    Select Case u.OverrideBlank(UserInput).ToString.ToLower
      Case "true", "1", "yes"
        Return 1
      Case Else
        Return [Override]
    End Select
  End Function

  ''' <summary>
  ''' Resolves each comma-separated GL company name through f.ValidGLCompany and appends its key to
  ''' the pipe-delimited GLCompanyKeys unless it is already listed. Names that give no positive key
  ''' are dropped, except the text "is blank", which is appended with whatever key came back.
  ''' Example: keys "3|5" with names resolving to 5 and 7 end as "3|5|7".
  ''' </summary>
  Private Sub SetGLCompanyKeys(ByVal GLCompanyIDs As String, ByRef GLCompanyKeys As String)
    Dim aIDs() As String = GLCompanyIDs.Split(",")
    Dim lKey As Long
    For Each sID As String In aIDs
      lKey = f.ValidGLCompany(s.CompanyKey, sID, -1)
      If lKey <= 0 And sID.ToLower <> "is blank" Then
        Continue For
      End If
      ' The existing list is split on pipes and compared entry by entry, so key 5 is not mistaken
      ' for part of 15.
      If GLCompanyKeys.Split("|").Contains(lKey.ToString()) Then
        Continue For
      End If
      If GLCompanyKeys.Length > 0 Then
        GLCompanyKeys = GLCompanyKeys & "|"
      End If
      GLCompanyKeys = GLCompanyKeys & lKey.ToString()
    Next
  End Sub
  ''' <summary>
  ''' Same merge for class IDs, resolved through f.ValidClassID into the pipe-delimited ClassKeys.
  ''' </summary>
  Private Sub SetClassKeys(ByVal ClassIDs As String, ByRef ClassKeys As String)
    Dim aIDs() As String = ClassIDs.Split(",")
    Dim lKey As Long
    For Each sID As String In aIDs
      lKey = f.ValidClassID(s.CompanyKey, sID, -1)
      If lKey <= 0 And sID.ToLower <> "is blank" Then
        Continue For
      End If
      If ClassKeys.Split("|").Contains(lKey.ToString) Then
        Continue For
      End If
      If ClassKeys.Length > 0 Then
        ClassKeys &= "|"
      End If
      ClassKeys = ClassKeys & lKey.ToString
    Next
  End Sub
  ''' <summary>
  ''' Same merge for office names into the pipe-delimited OfficeKeys.
  ''' </summary>
  Private Sub SetOfficeKeys(ByVal OfficeIDs As String, ByRef OfficeKeys As String)
    Dim aIDs() As String = OfficeIDs.Split(",")
    Dim lKey As Long
    For Each sID As String In aIDs
      lKey = f.ValidOffice(s.CompanyKey, sID, -1)
      If lKey <= 0 And sID.ToLower <> "is blank" Then
        Continue For
      End If
      If OfficeKeys.Split("|").Contains(lKey.ToString) Then
        Continue For
      End If
      If OfficeKeys.Length > 0 Then
        OfficeKeys &= "|"
      End If
      OfficeKeys = OfficeKeys & lKey.ToString
    Next
  End Sub
  ''' <summary>
  ''' Same merge for department names into the pipe-delimited DepartmentKeys.
  ''' </summary>
  Private Sub SetDepartmentKeys(ByVal DepartmentIDs As String, ByRef DepartmentKeys As String)
    Dim aIDs() As String = DepartmentIDs.Split(",")
    Dim lKey As Long
    For Each sID As String In aIDs
      lKey = f.ValidDepartment(s.CompanyKey, sID, -1)
      If lKey <= 0 And sID.ToLower <> "is blank" Then
        Continue For
      End If
      If DepartmentKeys.Split("|").Contains(lKey.ToString) Then
        Continue For
      End If
      If DepartmentKeys.Length > 0 Then
        DepartmentKeys &= "|"
      End If
      DepartmentKeys = DepartmentKeys & lKey.ToString
    Next
  End Sub
  ''' <summary>
  ''' Rolls amounts up one level. A top-level row (parent key 0) adds its own amount to its own
  ''' total and a child adds its amount to its parent's total; then each row whose key has a total
  ''' takes that total. Example: a parent of 10 with children of 5 and 3 becomes 18 while the
  ''' children keep 5 and 3. A child with children of its own is overwritten with their sum, and
  ''' those deeper amounts do not reach the top row.
  ''' </summary>
  Private Sub TotalParent(ByRef Results As DataTable, Optional ByVal KeyField As String = "GLAccountKey", Optional ByVal ParentKeyField As String = "ParentAccountKey", Optional ByVal AmountField As String = "Amount")
    Dim lameHash As New Hashtable
    For Each dr As DataRow In Results.Rows
      If dr.Item(ParentKeyField) = 0 Then
        If Not lameHash.ContainsKey(dr.Item(KeyField)) Then
          lameHash(dr.Item(KeyField)) = 0
        End If
        lameHash(dr.Item(KeyField)) += dr.Item(AmountField)
      Else
        If Not lameHash.ContainsKey(dr.Item(ParentKeyField)) Then
          lameHash(dr.Item(ParentKeyField)) = 0
        End If
        lameHash(dr.Item(ParentKeyField)) += dr.Item(AmountField)
      End If
    Next
    ' Summing finishes before any row is overwritten, so the order of rows does not change the
    ' totals.
    For Each dr As DataRow In Results.Rows
      If lameHash.ContainsKey(dr.Item(KeyField)) Then
        dr.Item(AmountField) = lameHash(dr.Item(KeyField))
      End If
    Next
  End Sub

  'Data to support Single Column Reports.
  Private Function GetEntityList(ByVal Entity As String) As Array
    ' Each entity name picks a list procedure and the columns holding its name and key; each row
    ' becomes an ASObject with Label and Key. A final "No <Entity> Specified" entry with Key 0 is
    ' always appended, and an unknown entity returns an empty array without querying.
    Dim arrData As New ArrayList, oRow As ASObject
    Dim NameColumn, KeyColumn, ProcName As String
    Dim dTable As DataTable

    Select Case Entity
      Case "Company"
        ProcName = "sptGLCompanyGetActiveList"
        NameColumn = "GLCompanyName"
        KeyColumn = "GLCompanyKey"
      Case "Office"
        ProcName = "sptOfficeGetList"
        NameColumn = "OfficeName"
        KeyColumn = "OfficeKey"
      Case "Class"
        ProcName = "sptClassGetList"
        NameColumn = "ClassName"
        KeyColumn = "ClassKey"
      Case "Department"
        ProcName = "sptDepartmentGetList"
        NameColumn = "DepartmentName"
        KeyColumn = "DepartmentKey"
      Case Else
        Return New Object() {}
    End Select
    ' Only the session company key is passed, so each list covers that company.
    d.RemoveParameters()
    d.AddParameter("@CompanyKey", s.CompanyKey)
    dTable = d.ExecuteDataTable(ProcName)
    For Each dr As DataRow In dTable.Rows
      oRow = New ASObject
      oRow.Add("Label", dr.Item(NameColumn))
      oRow.Add("Key", dr.Item(KeyColumn))
      arrData.Add(oRow)
    Next
    oRow = New ASObject
    oRow.Add("Label", "No " & Entity & " Specified")
    oRow.Add("Key", 0)
    arrData.Add(oRow)
    Return arrData.ToArray()
  End Function
  ''' <summary>
  ''' Returns the BudgetName for the given key, or an empty string when the procedure returns no
  ''' row. GetProfitAndLoss passes the key as text, which converts to Long at the call.
  ''' </summary>
  Private Function GetBudgetName(ByVal GLBudgetKey As Long) As String
    Dim sName As String = ""
    Dim dr As DataRow
    d.RemoveParameters()
    d.AddParameter("@GLBudgetKey", GLBudgetKey)
    dr = d.ExecuteDataRow("sptGLBudgetGet")
    If d.Populated Then
      sName = dr.Item("BudgetName")
    End If
    Return sName
  End Function

#End Region

End Class
End Namespace
