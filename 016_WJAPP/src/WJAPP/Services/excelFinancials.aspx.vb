' Answers spreadsheet requests for general-ledger figures, reading an XML request and replying
' with a single number or with a login ticket. Page_Load checks the request's Authentication
' ticket, dispatches on the Action attribute to GetAmount, GetBudget, GetNetIncome or
' GetRetainedEarnings, and writes the resulting Double as the return value. If the ticket is not
' accepted, the page runs one of the two Login overloads instead. GetAmount and GetBudget build
' parameterized SQL text from optional joins, filters and a comma-separated account list, with
' ValueFilter adding pipe-separated multi-value filters to GetAmount. GetNetIncome,
' GetRetainedEarnings and GetBalance pass their filters to stored procedures. Validation failures
' are reported as negative sentinel amounts rather than as exceptions.
Imports WJAPP.Framework
Imports GALTEVIO.Framework
Imports System.Xml
Imports GALTEVIO.Integration
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Services
''' <summary>
''' Request handler page built on ServicePage, whose members (xRequest, mlCompanyKey, mlUserKey, the
''' response helpers) are used throughout without being declared here.
''' </summary>
Public Class excelFinancials
    Inherits ServicePage

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    Private designerPlaceholderDeclaration As System.Object

    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Request entry point: the authenticated path returns an amount, while the unauthenticated
    ''' path tries to log in and return a ticket. SendResponse runs on both paths.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Stays 0 when the user holds neither ledger right, so that case still answers "0".
        Dim dAmount As Double = 0

        ' Must run first, because every later step reads xRequest.
        LoadRequest()

        ' The ticket comes from the Authentication attribute of the request element, not from a
        ' child node.
        If ValidateTicket(u.XMLGetAttrValue(xRequest, "Authentication")) Then

            s.Load("user", mlUserKey, False)

            ' Either right is enough. Or is not short-circuited, so both checks are always
            ' evaluated.
            If s.Right("acct_gl_balsheet") Or s.Right("acct_gl_pl_ytd") Then

                ' Lower-casing makes the action name case-insensitive, so "GetAmount" and
                ' "GETAMOUNT" both match.
                Select Case u.XMLGetAttrValue(xRequest, "Action").ToLower

                    Case "getamount"
                        ' Arguments are passed by position, so their order must match GetAmount's
                        ' signature: CashBasis comes before CompanyName here.
                        dAmount = GetAmount(u.XMLGetNodeValue(xRequest, "AccountString"), _
                            u.XMLGetNodeValue(xRequest, "BalanceType"), _
                            u.XMLGetNodeValue(xRequest, "StartDate"), _
                            u.XMLGetNodeValue(xRequest, "EndDate"), _
                            u.XMLGetNodeValue(xRequest, "ClassID"), _
                            u.XMLGetNodeValue(xRequest, "Department"), _
                            u.XMLGetNodeValue(xRequest, "Office"), _
                            u.XMLGetNodeValue(xRequest, "ClientID"), _
                            u.XMLGetNodeValue(xRequest, "ProjectNumber"), _
                            u.XMLGetNodeValue(xRequest, "CashBasis"), u.XMLGetNodeValue(xRequest, "CompanyName"))

                    Case "getbudget"

                        ' StartingMonth and EndingMonth are converted with CInt after
                        ' u.OverrideBlank, using 1 and 12 as its second arguments. Text that CInt
                        ' cannot convert raises an exception here instead of producing a sentinel
                        ' value.
                        dAmount = GetBudget(u.XMLGetNodeValue(xRequest, "AccountString"), _
                            u.XMLGetNodeValue(xRequest, "ClassID"), _
                            u.XMLGetNodeValue(xRequest, "Department"), _
                            u.XMLGetNodeValue(xRequest, "Office"), _
                            u.XMLGetNodeValue(xRequest, "ClientID"), _
                            u.XMLGetNodeValue(xRequest, "CompanyName"), _
                            u.XMLGetNodeValue(xRequest, "BudgetName"), _
                            CInt(u.OverrideBlank(u.XMLGetNodeValue(xRequest, "StartingMonth"), 1)), _
                            CInt(u.OverrideBlank(u.XMLGetNodeValue(xRequest, "EndingMonth"), 12)))


                    Case "getnetincome"

                        ' The positional order here (Office, CompanyName, ClientID, CashBasis,
                        ' ProjectNumber) matches GetNetIncome's parameter list, not the order used
                        ' for GetAmount.
                        dAmount = GetNetIncome(u.XMLGetNodeValue(xRequest, "AsOfDate"), _
                            u.XMLGetNodeValue(xRequest, "ClassID"), _
                            u.XMLGetNodeValue(xRequest, "Department"), _
                            u.XMLGetNodeValue(xRequest, "Office"), u.XMLGetNodeValue(xRequest, "CompanyName"), u.XMLGetNodeValue(xRequest, "ClientID"), u.XMLGetNodeValue(xRequest, "CashBasis"), u.XMLGetNodeValue(xRequest, "ProjectNumber"))

                    Case "getretainedearnings"
                        ' Same argument order as the getnetincome case, because
                        ' GetRetainedEarnings shares GetNetIncome's signature.
                        dAmount = GetRetainedEarnings(u.XMLGetNodeValue(xRequest, "AsOfDate"), _
                            u.XMLGetNodeValue(xRequest, "ClassID"), _
                            u.XMLGetNodeValue(xRequest, "Department"), _
                            u.XMLGetNodeValue(xRequest, "Office"), u.XMLGetNodeValue(xRequest, "CompanyName"), u.XMLGetNodeValue(xRequest, "ClientID"), u.XMLGetNodeValue(xRequest, "CashBasis"), u.XMLGetNodeValue(xRequest, "ProjectNumber"))

                    Case Else

                        ' Unknown or missing actions answer -99, a code that none of the
                        ' calculators return.
                        dAmount = -99

                End Select

            End If
            ' CStr formats the Double using the current culture, so the decimal separator follows
            ' the server's culture settings.
            AppendReturnValue(CStr(dAmount))

        Else
            'Release user access token logins
            If u.OverrideBlank(u.XMLGetNodeValue(xRequest, "UserID")).Length > 0 Then
                ' A non-blank UserID selects the password login; otherwise the request's token
                ' nodes are used. Either way only an AuthTicket node is produced and no amount is
                ' returned.
                Login(u.XMLGetNodeValue(xRequest, "UserID"), u.XMLGetNodeValue(xRequest, "Password"))
            Else
                'user token
                Login(xRequest)
            End If
        End If

        ' Runs after both the amount path and the login path, so every request gets a response.
        SendResponse()
        Exit Sub

    End Sub

    ''' <summary>
    ''' Sums posted transactions for the accounts in AccountString between StartDate and EndDate
    ''' inclusive, narrowed by whichever optional filters are non-blank. Returns -1 to -4 for
    ''' invalid input, as commented inline, and -2 when no row comes back.
    ''' </summary>
    Public Function GetAmount(ByVal AccountString As String, ByVal BalanceType As String, _
    ByVal StartDate As String, _
    ByVal EndDate As String, _
    ByVal ClassID As String, _
    ByVal Department As String, _
    ByVal Office As String, _
    ByVal ClientID As String, _
    ByVal ProjectNumber As String, _
    ByVal CashBasis As String, _
    ByVal CompanyName As String) As Double

        ' A fresh DAL is used, so the parameters collected below belong only to this query.
        Dim oDal As New DAL
        With oDal

            Dim SQL As String
            Dim SQLWhere As String
            Dim AccountNumberSQL As String = ""

            Dim rs As DataRow
            Dim Rules() As String
            Dim sRule As String
            Dim TransTable As String
            Dim bCashBasis As Boolean

            bCashBasis = u.OverrideBlank(CashBasis, False)
            'If CashBasis is true either full ('F'), partial ('P') or none ('N') return false
            'The only value that comes in from sln excel really is true or false
            'True = cash basis, false = accrual            

            If Len(AccountString) = 0 Then
                Return -1   'No account Number

            ElseIf Len(StartDate) = 0 Or Len(EndDate) = 0 Then

                ' The blank check runs before the format checks, so an empty date yields -4 rather
                ' than -2.
                Return -4   'One or both date is blank.

            ElseIf Not u.ValidateDate(StartDate) Then
                Return -2   'Start Date in the wrong format.

            ElseIf Not u.ValidateDate(EndDate) Then
                Return -2   'End Date in the wrong format.

            ElseIf CDate(StartDate) > CDate(EndDate) Then
                ' CDate is reached only after both dates have passed validation, so this
                ' comparison does not see unparseable text.
                Return -3   'To Date precedes From date.

            End If

            'Specific project was be selected to a client cannot be present.
            If ProjectNumber.Length > 0 Then
                'This is a project.  Blank out ClientID
                ClientID = ""
            End If

            '''''''''''''''''''''''''''''''''''''''''''''''''
            'CASH BASIS
            If u.BoolToDB(bCashBasis) = 1 Then
                ' Cash-basis requests read tCashTransaction, and all others read tTransaction.
                ' Both tables are queried with the same columns (HDebit, HCredit, GLAccountKey and
                ' the dimension keys), so the rest of the query is shared.
                TransTable = "tCashTransaction"
            Else
                TransTable = "tTransaction"
            End If

            ' Only "D", in either case, selects debit-minus-credit; any other value, including
            ' blank, gives credit-minus-debit. For example, debits of 500 and credits of 200 give
            ' 300 for "D" and -300 otherwise.
            If BalanceType.ToUpper = "D" Then

                'Sum all debits and subtract all credits
                SQL = "Select Sum(HDebit - HCredit) as TotalAmount from " & TransTable & " t (nolock)" & _
                " inner join tGLAccount gl (nolock) on t.GLAccountKey = gl.GLAccountKey"

            Else

                'Sum all credits and subtract all debits
                SQL = "Select Sum(HCredit - HDebit) as TotalAmount from " & TransTable & " t (nolock)" & _
                " inner join tGLAccount gl (nolock) on t.GLAccountKey = gl.GLAccountKey"

            End If

            '``````````````````````````````````````````````````````````````````````````````
            'SQL WHERE
            .RemoveParameters()
            ' These parameters are added before the filter and account loops because those loops
            ' add more parameters to the same DAL, and the finished query runs once with all of
            ' them.
            .AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
            .AddParameter("@StartDate", SqlDbType.SmallDateTime, StartDate)
            .AddParameter("@EndDate", SqlDbType.SmallDateTime, EndDate)
            SQLWhere = " Where t.CompanyKey = @CompanyKey"
            ' Both date bounds are inclusive.
            SQLWhere &= " And t.TransactionDate >= @StartDate AND t.TransactionDate <= @EndDate"

            '`````````````````````````````````````````````````````````````````````````````
            'SQL FROM -------------------------------------------------------------------
            If ClassID.Length > 0 Then

                'Combine account balance data from parsed accounts.
                SQL &= " inner join tClass cl (nolock) on t.ClassKey = cl.ClassKey"
                SQLWhere &= ValueFilter(oDal, "cl.ClassID", ClassID, "ClassID")

            End If


            ' When a project number was supplied, ClientID was blanked above, so this client join
            ' is skipped for project requests.
            If ClientID.Length > 0 Then

                'Combine account balance data from parsed accounts.
                SQL &= " inner join tCompany c (nolock) on t.ClientKey = c.CompanyKey"
                ' The request's ClientID is matched against the CustomerID column of tCompany.
                SQLWhere &= ValueFilter(oDal, "c.CustomerID", ClientID, "ClientID")

            End If

            If Office.Length > 0 Then

                'Combine account balance data from parsed accounts.
                SQL &= " inner join tOffice o (nolock) on t.OfficeKey = o.OfficeKey"
                SQLWhere &= ValueFilter(oDal, "o.OfficeName", Office, "Office")

            End If

            If Department.Length > 0 Then

                'Combine account balance data from parsed accounts.
                SQL &= " inner join tDepartment dept (nolock) on t.DepartmentKey = dept.DepartmentKey"
                SQLWhere &= ValueFilter(oDal, "dept.DepartmentName", Department, "Department")

            End If

            'Search for a specific GL Company.
            If CompanyName.Length > 0 Then

                'Combine account balance data from parsed accounts.
                SQL &= " inner join tGLCompany glc (nolock) on t.GLCompanyKey = glc.GLCompanyKey"
                ' Filters on the GL company name; mlCompanyKey, added above, is still applied as
                ' well.
                SQLWhere &= ValueFilter(oDal, "glc.GLCompanyName", CompanyName, "CompanyName")

            End If

            If ProjectNumber.Length > 0 Then
                SQL &= " inner join tProject p (nolock) on t.ProjectKey = p.ProjectKey"
                ' The project filter is a single equality match and does not go through
                ' ValueFilter, so a "|" in the project number is not treated as a separator.
                .AddParameter("@ProjectNumber", SqlDbType.VarChar, ProjectNumber)
                SQLWhere &= " and p.ProjectNumber = @ProjectNumber"
            End If


            '``````````````````````````````````````````````````````````````````````````````````````````
            'Account Loop
            'x:y is a compliant account range.  Example: 1000:1999
            'Any other statement is considered a single account.

            Rules = AccountString.Split(",")

            ' Suffixes each rule's parameter names so that they stay unique. For "1000:1999,2500"
            ' the loop adds @AccountFrom0 = "1000", @AccountTo0 = "1999" and @Account1 = "2500",
            ' producing "(gl.AccountNumber >= @AccountFrom0 and gl.AccountNumber <= @AccountTo0)
            ' OR gl.AccountNumber = @Account1".
            Dim iRule As Integer = 0

            ' Rules come from splitting AccountString on commas, with no trimming, so "1000, 2000"
            ' matches an account " 2000" that begins with a space.
            For Each sRule In Rules

                ' Places OR only between rules, never before the first one.
                If AccountNumberSQL.Length > 0 Then
                    AccountNumberSQL &= " OR "
                End If

                'Got to be careful with SQL strings.  A dash(-) will be assumed by SQL as an 
                'arithmetic function and cause the return of the function to be a misleading 0.
                'The operator can not be wrapped in a single quote.
                If InStr(sRule, ":") > 0 Then
                    ' Only the first colon splits the rule: "1:2:3" gives a lower bound of "1" and
                    ' an upper bound of "2:3".
                    .AddParameter("@AccountFrom" & iRule, SqlDbType.VarChar, Left(sRule, InStr(sRule, ":") - 1))
                    .AddParameter("@AccountTo" & iRule, SqlDbType.VarChar, Mid(sRule, InStr(sRule, ":") + 1))
                    ' The bounds are VarChar, so the comparison is textual: under "1000:1999",
                    ' "10000" also falls in range because it sorts between the bounds character by
                    ' character.
                    AccountNumberSQL &= "(gl.AccountNumber >= @AccountFrom" & iRule & " and "
                    AccountNumberSQL &= "gl.AccountNumber <= @AccountTo" & iRule & ")"
                Else
                    .AddParameter("@Account" & iRule, SqlDbType.VarChar, sRule)
                    AccountNumberSQL &= "gl.AccountNumber = @Account" & iRule
                End If

                iRule += 1

            Next

            ' The account rules are wrapped in parentheses so that their ORs do not escape the AND
            ' chain of company, date and dimension filters.
            SQL = SQL & SQLWhere & " AND (" & AccountNumberSQL & ")"

            rs = .ExecuteDataRow(CommandType.Text, SQL)

            ' An aggregate with no GROUP BY still returns one row, so with no matching
            ' transactions this branch is taken with a NULL TotalAmount, which is passed to
            ' u.OverrideNull together with 0.
            If .Populated Then
                Return u.OverrideNull(rs("TotalAmount"), 0)
            Else
                Return -2   'data not found
            End If

        End With

    End Function

    ''' <summary>
    ''' Calls sptExcelGetBalance once for each comma-separated entry in AccountString and adds up
    ''' the amounts returned. Entries are passed through as they are, so a range such as "1000:1999"
    ''' is not split here. Returns -1 for an AsOfDate that fails validation and -2 for an empty
    ''' account string; the date is checked first.
    ''' </summary>
    Public Function GetBalance(ByVal AccountString As String, ByVal AsOfDate As String, ByVal ClassID As String, ByVal Department As String, ByVal Office As String, ByVal CompanyName As String, _
    ByVal ClientID As String, _
    ByVal ProjectNumber As String _
    ) As Double
        Dim dr As DataRow
        Dim parts() As String
        Dim part As String
        Dim dt As Double = 0

        If Not u.ValidateDate(AsOfDate) Then
            Return -1
        ElseIf Len(AccountString) = 0 Then
            Return -2
        End If

        parts = AccountString.Split(",")
        For Each part In parts
            ' Uses the page-level d rather than a new DAL, so the parameters must be cleared at
            ' the start of each iteration to keep the previous account's values out of the call.
            With d
                .RemoveParameters()
                .AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
                .AddParameter("@AsOfDate", SqlDbType.SmallDateTime, AsOfDate)
                .AddParameter("@AccountNumber", SqlDbType.VarChar, u.DBValue(part))
                .AddParameter("@CompanyName", SqlDbType.VarChar, u.DBValue(CompanyName))
                .AddParameter("@Office", SqlDbType.VarChar, u.DBValue(Office))
                .AddParameter("@Department", SqlDbType.VarChar, u.DBValue(Department))
                .AddParameter("@ClientID", SqlDbType.VarChar, u.DBValue(ClientID))
                .AddParameter("@ClassID", SqlDbType.VarChar, u.DBValue(ClassID))
                .AddParameter("@ProjectNumber", SqlDbType.VarChar, u.DBValue(ProjectNumber))
                dr = .ExecuteDataRow("sptExcelGetBalance")

                ' An entry that returns no row contributes nothing, so unmatched accounts leave
                ' the total unchanged instead of producing an error code.
                If d.Populated Then
                    dt += dr("ReturnAmount")
                End If

            End With
        Next

        Return dt

    End Function

    ''' <summary>
    ''' Gets net income as of AsOfDate from sptExcelGetNI, with each filter passed through u.DBValue
    ''' rather than becoming a join. Returns -1 for an AsOfDate that fails validation and 0 when no
    ''' row comes back.
    ''' </summary>
    Public Function GetNetIncome(ByVal AsOfDate As String,
        ByVal ClassID As String,
        ByVal Department As String,
        ByVal Office As String,
        ByVal CompanyName As String,
        ByVal ClientID As String,
        ByVal CashBasis As String,
        ByVal ProjectNumber As String) As Double

        With New DAL
            Dim dr As DataRow
            Dim dAmount As Double = 0
            Dim bCashBasis As Boolean

            ' The value from u.OverrideBlank is converted to Boolean on assignment, so it must be
            ' text that VB can read as a Boolean.
            bCashBasis = u.OverrideBlank(CashBasis, False)
            'If CashBasis is true either full ('F'), partial ('P') or none ('N') return false
            'The only value that comes in from sln excel really is true or false
            'True = cash basis, false = accrual 

            If Not u.ValidateDate(AsOfDate) Then
                Return -1
            End If

            .RemoveParameters()
            .AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
            .AddParameter("@AsOfDate", SqlDbType.SmallDateTime, AsOfDate)
            .AddParameter("@CompanyName", SqlDbType.VarChar, u.DBValue(CompanyName))
            .AddParameter("@Office", SqlDbType.VarChar, u.DBValue(Office))
            .AddParameter("@Department", SqlDbType.VarChar, u.DBValue(Department))
            .AddParameter("@ClientID", SqlDbType.VarChar, u.DBValue(ClientID))
            .AddParameter("@ClassID", SqlDbType.VarChar, u.DBValue(ClassID))
            .AddParameter("@ProjectNumber", SqlDbType.VarChar, u.DBValue(ProjectNumber))

            ' The cash-basis flag uses a different AddParameter overload from the typed parameters
            ' above it.
            .AddParameter("@CashBasis", u.BoolToDB(bCashBasis), 0, 0)

            dr = .ExecuteDataRow("sptExcelGetNI")


            If .Populated Then

                ' A NULL NetIncome is passed to u.OverrideNull together with 0.
                dAmount = u.OverrideNull(dr("NetIncome"), 0)

                Return dAmount

            Else
                Return 0
            End If

        End With

    End Function
    ''' <summary>
    ''' Mirrors GetNetIncome, with the same validation, parameters and sentinel values, but calls
    ''' sptExcelGetRE and reads the RetainedEarnings column.
    ''' </summary>
    Public Function GetRetainedEarnings(ByVal AsOfDate As String,
        ByVal ClassID As String,
        ByVal Department As String,
        ByVal Office As String,
        ByVal CompanyName As String,
        ByVal ClientID As String,
        ByVal CashBasis As String,
        ByVal ProjectNumber As String) As Double

        With New DAL
            Dim dr As DataRow
            Dim dAmount As Double = 0
            Dim bCashBasis As Boolean

            bCashBasis = u.OverrideBlank(CashBasis, False)
            'If CashBasis is true either full ('F'), partial ('P') or none ('N') return false
            'The only value that comes in from sln excel really is true or false
            'True = cash basis, false = accrual 

            If Not u.ValidateDate(AsOfDate) Then
                Return -1
            End If

            .RemoveParameters()
            .AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
            .AddParameter("@AsOfDate", SqlDbType.SmallDateTime, AsOfDate)
            .AddParameter("@CompanyName", SqlDbType.VarChar, u.DBValue(CompanyName))
            .AddParameter("@Office", SqlDbType.VarChar, u.DBValue(Office))
            .AddParameter("@Department", SqlDbType.VarChar, u.DBValue(Department))
            .AddParameter("@ClientID", SqlDbType.VarChar, u.DBValue(ClientID))
            .AddParameter("@ClassID", SqlDbType.VarChar, u.DBValue(ClassID))
            .AddParameter("@ProjectNumber", SqlDbType.VarChar, u.DBValue(ProjectNumber))
            .AddParameter("@CashBasis", u.BoolToDB(bCashBasis), 0, 0)
            dr = .ExecuteDataRow("sptExcelGetRE")

            If .Populated Then
                ' RetainedEarnings is returned directly, converted to Double, without the
                ' OverrideNull step used by GetNetIncome.
                Return dr("RetainedEarnings")
            Else
                Return 0
            End If

        End With

    End Function

    ''' <summary>
    ''' Sums budgeted amounts for the Month columns from StartingMonth to EndingMonth of the named
    ''' budget, over the accounts in AccountString and any non-blank filters. Every validation
    ''' failure returns -1, and a missing row returns 0. Unlike GetAmount, each filter takes a
    ''' single value.
    ''' </summary>
    Public Function GetBudget(
        ByVal AccountString As String,
        ByVal ClassID As String,
        ByVal Department As String,
        ByVal Office As String,
        ByVal ClientID As String,
        ByVal CompanyName As String,
        ByVal BudgetName As String,
        ByVal StartingMonth As Integer,
        ByVal EndingMonth As Integer) As Double


        With New DAL

            Dim sSQL As String
            Dim sSQlFrag As String = ""
            Dim sSQLWhere As String
            Dim sAccountNumberSQL As String = ""
            Dim iMonth As Short
            Dim sRule As String
            Dim rs As DataRow
            Dim Rules() As String

            If Len(AccountString) = 0 Then
                Return -1   'No account Number
            ElseIf Len(BudgetName) = 0 Then
                Return -1   'No budget name.
            ElseIf StartingMonth > EndingMonth Then
                ' This check runs before the months are clamped. For example, 5 and -3 returns -1,
                ' while 0 and 15 passes and is then clamped to 1 through 12.
                Return -1   'Stating month is after ending month.
            End If

            ' After clamping, 13 to 14 becomes 12 to 12, so only Month12 is summed.
            If StartingMonth > 12 Then
                StartingMonth = 12
            End If

            If StartingMonth < 1 Then
                StartingMonth = 1
            End If

            If EndingMonth > 12 Then
                EndingMonth = 12
            End If

            If EndingMonth < 1 Then
                EndingMonth = 1
            End If

            '````````````````````````````````````````````````````````````````````````````````

            For iMonth = StartingMonth To EndingMonth
                ' For months 3 to 5 the loop builds "Month3 + Month4 + Month5". Each detail row's
                ' months are added first, and Sum then totals those row values.
                If sSQlFrag.Length > 0 Then
                    sSQlFrag &= " + "
                End If
                sSQlFrag &= "Month" & iMonth
            Next

            sSQlFrag = "Select Sum(" & sSQlFrag & ")"

            ' Filters join through bd (tGLBudgetDetail), so class, client, office, department and
            ' GL company apply per detail row, not per budget header.
            sSQlFrag &= " as TotalAmount From tGLBudget b (nolock) inner join tGLBudgetDetail bd (nolock) on b.GLBudgetKey = bd.GLBudgetKey"
            sSQlFrag &= " inner join tGLAccount gl (nolock) on bd.GLAccountKey = gl.GLAccountKey"

            .RemoveParameters()
            .AddParameter("@CompanyKey", SqlDbType.Int, mlCompanyKey)
            .AddParameter("@BudgetName", SqlDbType.VarChar, BudgetName)
            ' There is no date or cash-basis filter; the month range alone selects the period
            ' within the budget.
            sSQLWhere = " Where b.CompanyKey = @CompanyKey and b.BudgetName = @BudgetName"

            '`````````````````````````````````````````````````````````````````````````````````````
            If ClassID.Length > 0 Then
                sSQlFrag &= " inner join tClass cl (nolock) on bd.ClassKey = cl.ClassKey"
                ' Plain equality on a single value: "A|B" here is compared as the literal text,
                ' not split the way ValueFilter splits it in GetAmount.
                .AddParameter("@ClassID", SqlDbType.VarChar, ClassID)
                sSQLWhere &= " and cl.ClassID = @ClassID"
            End If


            If ClientID.Length > 0 Then
                sSQlFrag &= " inner join tCompany c (nolock) on bd.ClientKey = c.CompanyKey"
                .AddParameter("@ClientID", SqlDbType.VarChar, ClientID)
                sSQLWhere &= " and c.CustomerID = @ClientID"
            End If

            If Office.Length > 0 Then
                sSQlFrag &= " inner join tOffice o (nolock) on bd.OfficeKey = o.OfficeKey"
                .AddParameter("@Office", SqlDbType.VarChar, Office)
                sSQLWhere &= " and o.OfficeName = @Office"
            End If

            If Department.Length > 0 Then
                sSQlFrag &= " inner join tDepartment dept (nolock) on bd.DepartmentKey = dept.DepartmentKey"
                .AddParameter("@Department", SqlDbType.VarChar, Department)
                sSQLWhere &= " and dept.DepartmentName = @Department"
            End If
            If CompanyName.Length > 0 Then
                sSQlFrag &= " inner join tGLCompany glc (nolock) on bd.GLCompanyKey = glc.GLCompanyKey"
                .AddParameter("@CompanyName", SqlDbType.VarChar, CompanyName)
                sSQLWhere &= " and glc.GLCompanyName = @CompanyName"
            End If

            '``````````````````````````````````````````````````````````````````````````````````````````
            'Account Loop
            'Rule x:y is a compliant account range.  Example: 1000:1999

            Rules = AccountString.Split(",")

            ' The account rules are parsed as in GetAmount: commas separate rules, the first colon
            ' marks a VarChar range, and an indexed suffix keeps parameter names unique.
            Dim iRule As Integer = 0

            For Each sRule In Rules

                If sAccountNumberSQL.Length > 0 Then
                    sAccountNumberSQL &= " OR "
                End If

                'Got to be careful with SQL strings.  A dash(-) will be assumed by SQL as an 
                'arithmetic function and cause the return of the function to be a misleading 0.
                'The operator can not be wrapped in a single quote.
                If InStr(sRule, ":") > 0 Then
                    .AddParameter("@AccountFrom" & iRule, SqlDbType.VarChar, Left(sRule, InStr(sRule, ":") - 1))
                    .AddParameter("@AccountTo" & iRule, SqlDbType.VarChar, Mid(sRule, InStr(sRule, ":") + 1))
                    sAccountNumberSQL &= "(gl.AccountNumber >= @AccountFrom" & iRule & " and "
                    sAccountNumberSQL &= "gl.AccountNumber <= @AccountTo" & iRule & ")"
                Else
                    .AddParameter("@Account" & iRule, SqlDbType.VarChar, sRule)
                    sAccountNumberSQL &= "gl.AccountNumber = @Account" & iRule
                End If

                iRule += 1

            Next

            ' Joins in sSQlFrag precede sSQLWhere, and the account rules are parenthesized so
            ' their ORs stay inside the AND chain.
            sSQL = sSQlFrag & sSQLWhere & " AND (" & sAccountNumberSQL & ")"

            rs = .ExecuteDataRow(CommandType.Text, sSQL)

            ' With no matching detail rows, Sum still returns a row with a NULL TotalAmount, so
            ' the 0 on the other branch applies only when no row comes back at all.
            If .Populated Then
                Return u.OverrideNull(rs("TotalAmount"), 0)
            Else
                Return 0
            End If

        End With

    End Function


    Private Function ValueFilter(ByVal oDal As DAL, ByVal sColumn As String, ByVal sValues As String, ByVal sName As String) As String
        Dim aValues() As String = sValues.Split("|"c)
        ' The upper bound is Length - 1, so aNames has exactly one slot per split value.
        Dim aNames(aValues.Length - 1) As String
        Dim i As Integer

        For i = 0 To aValues.Length - 1
            aNames(i) = "@" & sName & i
            oDal.AddParameter(aNames(i), SqlDbType.VarChar, aValues(i))
        Next

        ' A single value gets an equality test instead of a one-element IN list.
        If aNames.Length = 1 Then
            Return " and " & sColumn & " = " & aNames(0)
        End If
        ' sColumn is inserted into the SQL text as it stands, so only fixed column names may be
        ' passed.
        Return " and " & sColumn & " in (" & String.Join(",", aNames) & ")"
    End Function

    ''' <summary>
    ''' Token login: looks up the user's private token with sptUserApiGet using the company and user
    ''' tokens, recomputes the hash with the user token, and issues a ticket only when exactly one
    ''' row matches and the recomputed value equals the user token. Every outcome, including
    ''' exceptions, is written to the AuthTicket node; the returned string is always the empty
    ''' initial value of sXHTML.
    ''' </summary>
    Public Function Login(ByVal xRequest As XmlElement) As String

        Dim iCount As Short = 0
        Dim dr As DataRow
        Dim sTokenLocal As String = ""
        Dim sXHTML As String = ""
        Dim sUserAPIToken As String
        Dim sCompanyAPIToken As String

        Try
            sUserAPIToken = u.XMLGetNodeValue(xRequest, "UserToken")
            sCompanyAPIToken = u.XMLGetNodeValue(xRequest, "CompanyToken")
            With d
                .RemoveParameters()
                .AddParameter("APIAccessToken", sCompanyAPIToken)
                .AddParameter("PublicUserToken", sUserAPIToken)
                dr = .ExecuteDataRow("sptUserApiGet")
            End With
            ' The hash is computed from the first row before the row count is checked, so on a
            ' collision the collision message wins over a mismatch.
            If Not dr Is Nothing Then
                'recalc the private token
                sTokenLocal = u.ComputeHash(dr("PrivateUserToken"), sUserAPIToken)
                If dr.Table.Rows.Count > 1 Then
                    AppendReturnNode("AuthTicket", "Failed - token collision, please generate a new user token")
                ElseIf sUserAPIToken <> sTokenLocal Then
                    AppendReturnNode("AuthTicket", "Failed - access denied - please verify your user access token")
                Else
                    AppendReturnNode("AuthTicket", u.getEncryptedAuthToken(dr("UserKey"), dr("CompanyKey"), 5, , "addin"))
                End If
            Else
                AppendReturnNode("AuthTicket", "Failed - Not Found")
            End If
        Catch ex As Exception
            ' Any exception, for example a missing column, is reported in AuthTicket with a
            ' "Failed - " prefix instead of propagating to Page_Load.
            AppendReturnNode("AuthTicket", "Failed - " & ex.Message)
        End Try

        'Send the packaged xml document a return
        Return sXHTML

    End Function

    ''' <summary>
    ''' Password login: a non-zero ErrorCode from f.validateLogin produces "Failed" plus an
    ''' ErrorMessage node; otherwise the user row from f.getUserRow is turned into a five-day
    ''' ticket. The function always returns an empty string, and the caller reads the appended
    ''' nodes.
    ''' </summary>
    Public Function Login(ByVal UserID As String, ByVal Password As String) As String

        Dim dr As DataRow
        Dim z As Boolean = True
        Dim aso As ASObject 'As Hashtable
        aso = f.validateLogin(UserID, Password, getVersion, , z)

        If aso("ErrorCode") <> 0 Then
            AppendReturnNode("AuthTicket", "Failed")
            AppendReturnNode("ErrorMessage", u.OverrideBlank(aso("ErrorString"), "No Message"))
        Else
            dr = f.getUserRow(aso("UserKey"))
            Try
                If Not dr Is Nothing Then
                    ' The same company-key expression, u.OverrideNull of OwnerCompanyKey with
                    ' CompanyKey, is used both as the ticket's company and inside the encrypted
                    ' "UserKey|company" string, so the two stay in step.
                    AppendReturnNode("AuthTicket", u.getAuthTicket(dr("UserKey"), u.OverrideNull(dr("OwnerCompanyKey"), dr("CompanyKey")), "addin", TimeSpan.FromDays(5), , u.Encrypt(dr("UserKey") & "|" & u.OverrideNull(dr("OwnerCompanyKey"), dr("CompanyKey")))))
                Else
                    AppendReturnNode("AuthTicket", "Failed - Not Found")
                End If
            Catch ex As Exception
                ' Unlike the token login, the exception message is written without a "Failed"
                ' prefix.
                AppendReturnNode("AuthTicket", ex.Message)
            End Try
        End If

        Return ""

    End Function


End Class
End Namespace
