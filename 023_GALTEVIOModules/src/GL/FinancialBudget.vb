' Serves GL budgets to remote requests: it reads a budget with its detail lines, saves the header
' and the per-account monthly amounts, deletes a budget, and creates a new budget either from an
' existing budget or from actuals. Each request method follows the same path: initRequest gates
' the call, values come from parms, stored procedures or SQL text run in sequence, then setEndTime
' is called and response is returned. The copy-from-actuals path keeps AutoCloseConnection off
' while it works with the #tGLBudgetDetail temp table, and turns it back on at the end or on
' error. prepImport and validateData check imported rows, with separate rules for header and
' detail scope.
Imports System.Data.SqlClient
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace GL
''' <summary>
''' Request methods and import validation for GL budgets; the request methods rely on initRequest to
''' set up parms, companyKey and response before they read any request value.
''' </summary>
Public Class FinancialBudget
    Inherits RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

    ' retrieve data
    Public Function getData(ByVal request As ASObject) As ASObject
        ' When initRequest fails, the response is returned at once and no procedure runs.
        If Not initRequest(request) Then Return response

        Dim budgetKey As Long

        ' A blank or missing GLBudgetKey is read as 0.
        budgetKey = u.OverrideBlank(parms("GLBudgetKey"), 0, "")

        ' budget info
        d.RemoveParameters()
        d.AddParameter("@GLBudgetKey", budgetKey)
        dt = d.ExecuteDataTable("sptGLBudgetGet")
        ' Each result table is added to the response only when Populated is set, so an unknown key
        ' gives a response without that table.
        If d.Populated Then
            addTable(dt, "tGLBudget")
        End If

        ' budget account info
        d.RemoveParameters()
        d.AddParameter("@GLBudgetKey", budgetKey)
        d.AddParameter("@OverrideFrom", 0)
        d.AddParameter("@OverrideTo", -1)
        dt = d.ExecuteDataTable("sptGLBudgetDetailGetBudgetList")
        If d.Populated Then
            addTable(dt, "tGLBudgetDetail")
        End If

        ' Every successful path calls setEndTime just before returning the response.
        setEndTime()

        ' return the ASObject
        Return response
    End Function

    ''' <summary>
    ''' Inserts a new budget header from the "header" object, then writes each inserted line against
    ''' the key that sptGLBudgetInsert returns.
    ''' </summary>
    Public Function updateData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim header As ASObject
        Dim lineItems As Array
        Dim budgetKey As Long
        Dim val As ASObject


        header = parms("header")
        ' Only the "insertedItems" array of "lines" is read; lines under any other key are not
        ' saved here.
        lineItems = parms("lines")("insertedItems")
        budgetKey = u.OverrideBlank(header("GLBudgetKey"), 0, "")

        ' save budget info
        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@BudgetName", u.OverrideBlank(header("BudgetName")))
        d.AddParameter("@Active", u.OverrideBlank(header("Active"), 0, ""))
        ' The identity output parameter is declared before the insert runs, so addIdentity can
        ' read the new key only after ExecNonQuery.
        d.AddIdentity("@oIdentity")
        d.ExecNonQuery("sptGLBudgetInsert")

        ' get the budgetKey for the detail insert
        budgetKey = addIdentity("@oIdentity")

        ' save budget account info
        For Each val In lineItems
            d.RemoveParameters()
            d.AddParameter("@GLBudgetKey", budgetKey)
            d.AddParameter("@GLAccountKey", u.OverrideBlank(val("GLAccountKey"), 0, ""))
            d.AddParameter("@ClassKey", u.OverrideBlank(val("ClassKey"), 0, ""))
            d.AddParameter("@ClientKey", u.OverrideBlank(val("ClientKey"), 0, ""))
            d.AddParameter("@GLCompanyKey", u.OverrideBlank(val("GLCompanyKey"), 0, ""))
            d.AddParameter("@OfficeKey", u.OverrideBlank(val("OfficeKey"), 0, ""))
            d.AddParameter("@DepartmentKey", u.OverrideBlank(val("DepartmentKey"), 0, ""))
            d.AddParameter("@Month1", u.OverrideBlank(val("Month1"), 0.0, "", 2))
            d.AddParameter("@Month2", u.OverrideBlank(val("Month2"), 0.0, "", 2))
            d.AddParameter("@Month3", u.OverrideBlank(val("Month3"), 0.0, "", 2))
            d.AddParameter("@Month4", u.OverrideBlank(val("Month4"), 0.0, "", 2))
            d.AddParameter("@Month5", u.OverrideBlank(val("Month5"), 0.0, "", 2))
            d.AddParameter("@Month6", u.OverrideBlank(val("Month6"), 0.0, "", 2))
            d.AddParameter("@Month7", u.OverrideBlank(val("Month7"), 0.0, "", 2))
            d.AddParameter("@Month8", u.OverrideBlank(val("Month8"), 0.0, "", 2))
            d.AddParameter("@Month9", u.OverrideBlank(val("Month9"), 0.0, "", 2))
            d.AddParameter("@Month10", u.OverrideBlank(val("Month10"), 0.0, "", 2))
            d.AddParameter("@Month11", u.OverrideBlank(val("Month11"), 0.0, "", 2))
            d.AddParameter("@Month12", u.OverrideBlank(val("Month12"), 0.0, "", 2))
            d.ExecNonQuery("sptGLBudgetDetailUpdate")
        Next

        setEndTime()

        ' return the ASObject
        Return response
    End Function

    ''' <summary>
    ''' Saves the header first, inserting it when GLBudgetKey is 0 and updating it otherwise, then
    ''' applies each grid row against the resulting key.
    ''' </summary>
    Public Function update(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        '** declare possible local parameters for standard stored proc
        Dim budgetKey As Long
        Dim budgetName As String
        Dim active As Short
        Dim gridData As Array
        Dim val As Object

        '** assign parameters with values from request

        budgetKey = u.OverrideBlank(parms("GLBudgetKey"), 0, "")
        budgetName = u.OverrideBlank(parms("BudgetName"))
        active = u.OverrideBlank(parms("Active"), 0, "")
        gridData = parms("gridData")

        ' A new budget has no key yet, so the insert must finish before any grid row is written,
        ' because every detail call needs budgetKey.
        If budgetKey = 0 Then
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@BudgetName", budgetName)
            d.AddParameter("@Active", active)
            d.AddIdentity("@oIdentity")
            d.ExecNonQuery("sptGLBudgetInsert")

            ' After this, budgetKey holds the new identity, and the grid loop below uses it.
            budgetKey = addIdentity("@oIdentity")
        Else
            d.RemoveParameters()
            d.AddParameter("@GLBudgetKey", budgetKey)
            d.AddParameter("@CompanyKey", companyKey)
            d.AddParameter("@BudgetName", budgetName)
            d.AddParameter("@Active", active)
            d.ExecNonQuery("sptGLBudgetUpdate")
        End If

        For Each val In gridData
            ' A row flagged Remove = 1 is deleted by its budget key and six dimension keys; no
            ' monthly amounts are sent for it.
            If u.OverrideBlank(val("Remove"), 0, "") = 1 Then
                d.RemoveParameters()
                d.AddParameter("@GLBudgetKey", budgetKey)
                d.AddParameter("@GLAccountKey", u.OverrideBlank(val("GLAccountKey"), 0, ""))
                d.AddParameter("@ClassKey", u.OverrideBlank(val("ClassKey"), 0, ""))
                d.AddParameter("@ClientKey", u.OverrideBlank(val("ClientKey"), 0, ""))
                d.AddParameter("@GLCompanyKey", u.OverrideBlank(val("GLCompanyKey"), 0, ""))
                d.AddParameter("@OfficeKey", u.OverrideBlank(val("OfficeKey"), 0, ""))
                d.AddParameter("@DepartmentKey", u.OverrideBlank(val("DepartmentKey"), 0, ""))
                d.ExecNonQuery("sptGLBudgetDetailDelete")
            Else
                ' A row that is not removed is written only when ApplyToDB is 1 and Rollup is 0;
                ' for example, ApplyToDB 1 with Rollup 1 is skipped, as is any row with ApplyToDB
                ' 0.
                If u.OverrideBlank(val("ApplyToDB"), 0, "") = 1 And u.OverrideBlank(val("Rollup"), 0, "") = 0 Then
                    d.RemoveParameters()
                    d.AddParameter("@GLBudgetKey", budgetKey)
                    d.AddParameter("@GLAccountKey", u.OverrideBlank(val("GLAccountKey"), 0, ""))
                    d.AddParameter("@ClassKey", u.OverrideBlank(val("ClassKey"), 0, ""))
                    d.AddParameter("@ClientKey", u.OverrideBlank(val("ClientKey"), 0, ""))
                    d.AddParameter("@GLCompanyKey", u.OverrideBlank(val("GLCompanyKey"), 0, ""))
                    d.AddParameter("@OfficeKey", u.OverrideBlank(val("OfficeKey"), 0, ""))
                    d.AddParameter("@DepartmentKey", u.OverrideBlank(val("DepartmentKey"), 0, ""))
                    d.AddParameter("@Month1", u.OverrideBlank(val("Month1"), 0.0, "", 2))
                    d.AddParameter("@Month2", u.OverrideBlank(val("Month2"), 0.0, "", 2))
                    d.AddParameter("@Month3", u.OverrideBlank(val("Month3"), 0.0, "", 2))
                    d.AddParameter("@Month4", u.OverrideBlank(val("Month4"), 0.0, "", 2))
                    d.AddParameter("@Month5", u.OverrideBlank(val("Month5"), 0.0, "", 2))
                    d.AddParameter("@Month6", u.OverrideBlank(val("Month6"), 0.0, "", 2))
                    d.AddParameter("@Month7", u.OverrideBlank(val("Month7"), 0.0, "", 2))
                    d.AddParameter("@Month8", u.OverrideBlank(val("Month8"), 0.0, "", 2))
                    d.AddParameter("@Month9", u.OverrideBlank(val("Month9"), 0.0, "", 2))
                    d.AddParameter("@Month10", u.OverrideBlank(val("Month10"), 0.0, "", 2))
                    d.AddParameter("@Month11", u.OverrideBlank(val("Month11"), 0.0, "", 2))
                    d.AddParameter("@Month12", u.OverrideBlank(val("Month12"), 0.0, "", 2))
                    d.ExecNonQuery("sptGLBudgetDetailUpdate")
                End If
            End If
        Next

        setEndTime()

        '** return the ASObject
        Return response

    End Function

    ''' <summary>
    ''' Deletes the budget named by GLBudgetKey; a blank key is sent as 0.
    ''' </summary>
    Public Function delete(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim budgetKey As Long

        budgetKey = u.OverrideBlank(parms("GLBudgetKey"), 0, "")

        d.RemoveParameters()
        d.AddParameter("@GLBudgetKey", budgetKey)
        d.ExecNonQuery("sptGLBudgetDelete")

        setEndTime()

        Return response
    End Function

    ''' <summary>
    ''' Creates a new budget, either by copying an existing one through sptGLBudgetCopy or by
    ''' building it from actuals and summing the lines over the dimensions the caller picks.
    ''' </summary>
    Public Function copy(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim budgetKey As Long
        Dim fromBudget As Boolean
        Dim newName As String
        Dim copyYear As Integer
        Dim incExpOnly As Boolean
        Dim byGLCompany As Boolean
        Dim byOffice As Boolean
        Dim byDepartment As Boolean
        Dim byClass As Boolean
        Dim byClient As Boolean
        Dim sql As String
        Dim fldList, groupBy, whereClause As String

        ' parms
        budgetKey = u.OverrideBlank(parms("GLBudgetKey"), 0, "")
        ' Every flag falls back to False when its request value is blank, so the default path
        ' builds the budget from actuals with no dimension kept.
        fromBudget = u.OverrideBlank(parms("FromBudget"), False, "")
        newName = u.OverrideBlank(parms("NewName"))
        copyYear = u.OverrideBlank(parms("CopyYear"), 0, "")
        incExpOnly = u.OverrideBlank(parms("IncExpOnly"), False, "")
        byGLCompany = u.OverrideBlank(parms("ByGLCompany"), False, "")
        byOffice = u.OverrideBlank(parms("ByOffice"), False, "")
        byDepartment = u.OverrideBlank(parms("ByDepartment"), False, "")
        byClass = u.OverrideBlank(parms("ByClass"), False, "")
        byClient = u.OverrideBlank(parms("ByClient"), False, "")

        Try
            If fromBudget Then
                d.RemoveParameters()
                d.AddParameter("@GLBudgetKey", budgetKey)
                d.AddParameter("@NewName", newName)
                d.ExecNonQuery("sptGLBudgetCopy")
                ' The new key comes from the procedure's return value, not from an output
                ' parameter as in the insert methods.
                addIdentity(d.ReturnValue)
            Else
                sql = ""
                groupBy = ""
                fldList = ""
                whereClause = ""
                ' The #tGLBudgetDetail temp table and the statements that follow must share one
                ' session, so automatic closing stays off until the last insert.
                d.AutoCloseConnection = False

                ' create a temp table
                sql = "CREATE TABLE #tGLBudgetDetail(GLAccountKey int NULL, ClassKey int NULL, Month1 money null, Month2 money NULL, Month3 money NULL, Month4 money null, " &
                        "Month5 money NULL, Month6 money NULL, Month7 money NULL, Month8 money NULL, Month9 money NULL, Month10 money NULL, Month11 money NULL, " &
                        "Month12 money NULL, ClientKey int NULL, GLCompanyKey int, OfficeKey int, DepartmentKey int NULL, Summarize int)"
                ' The table is created before sptGLBudgetCopyFromActuals runs, so the procedure
                ' and the later text commands see the same #tGLBudgetDetail.
                d.ExecNonQuery(CommandType.Text, sql, True)
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", companyKey)
                d.AddParameter("@NewName", newName)
                d.AddParameter("@CopyYear", (copyYear))
                ' CInt(True) is -1 in Visual Basic, so Math.Abs turns the flag into 1 for True and
                ' 0 for False.
                d.AddParameter("@IncExpOnly", Math.Abs(CInt(incExpOnly)))
                d.ExecNonQuery("sptGLBudgetCopyFromActuals")
                ' The new budget's key is the return value of sptGLBudgetCopyFromActuals, and it
                ' is inserted into the final SQL text as a literal.
                Dim newBudgetKey As Long = d.ReturnValue
                addIdentity(newBudgetKey)

                ' Each dimension block adds three pieces when chosen: a GROUP BY column, an "<>
                ' -1" test joined by OR, and the column in the select list. When not chosen it
                ' adds only a constant to the select list. With only byOffice and byClass set,
                ' fldList becomes "-1, OfficeKey, -1, ClassKey, 0", groupBy becomes "OfficeKey,
                ' ClassKey", and whereClause becomes "OfficeKey <> -1 OR ClassKey <> -1".
                If byGLCompany Then
                    If groupBy.Length > 0 Then groupBy = groupBy & ", "
                    If whereClause.Length > 0 Then whereClause = whereClause & " OR "
                    If fldList.Length > 0 Then fldList = fldList & ", "
                    groupBy = groupBy & "GLCompanyKey"
                    whereClause = whereClause & "GLCompanyKey <> -1"
                    fldList = fldList & "GLCompanyKey"
                Else
                    ' The constant keeps fldList in the column order of the INSERT below,
                    ' GLCompanyKey, OfficeKey, DepartmentKey, ClassKey, ClientKey, so the values
                    ' do not shift into the wrong columns.
                    If fldList.Length > 0 Then fldList = fldList & ", "
                    fldList = fldList & "-1"
                End If

                If byOffice Then
                    If groupBy.Length > 0 Then groupBy = groupBy & ", "
                    If whereClause.Length > 0 Then whereClause = whereClause & " OR "
                    If fldList.Length > 0 Then fldList = fldList & ", "
                    groupBy = groupBy & "OfficeKey"
                    whereClause = whereClause & "OfficeKey <> -1"
                    fldList = fldList & "OfficeKey"
                Else
                    If fldList.Length > 0 Then fldList = fldList & ", "
                    fldList = fldList & "-1"
                End If

                If byDepartment Then
                    If groupBy.Length > 0 Then groupBy = groupBy & ", "
                    If whereClause.Length > 0 Then whereClause = whereClause & " OR "
                    If fldList.Length > 0 Then fldList = fldList & ", "
                    groupBy = groupBy & "DepartmentKey"
                    whereClause = whereClause & "DepartmentKey <> -1"
                    fldList = fldList & "DepartmentKey"
                Else
                    If fldList.Length > 0 Then fldList = fldList & ", "
                    fldList = fldList & "-1"
                End If

                If byClass Then
                    If groupBy.Length > 0 Then groupBy = groupBy & ", "
                    If whereClause.Length > 0 Then whereClause = whereClause & " OR "
                    If fldList.Length > 0 Then fldList = fldList & ", "
                    groupBy = groupBy & "ClassKey"
                    whereClause = whereClause & "ClassKey <> -1"
                    fldList = fldList & "ClassKey"
                Else
                    If fldList.Length > 0 Then fldList = fldList & ", "
                    fldList = fldList & "-1"
                End If

                If byClient Then
                    If groupBy.Length > 0 Then groupBy = groupBy & ", "
                    If whereClause.Length > 0 Then whereClause = whereClause & " OR "
                    If fldList.Length > 0 Then fldList = fldList & ", "
                    groupBy = groupBy & "ClientKey"
                    whereClause = whereClause & "ClientKey <> -1"
                    fldList = fldList & "ClientKey"
                Else
                    If fldList.Length > 0 Then fldList = fldList & ", "
                    ' An unchosen client becomes 0, while the other four unchosen dimensions
                    ' become -1.
                    fldList = fldList & "0"
                End If


                ' The leading comma lets groupBy be appended straight after GLAccountKey; with no
                ' dimension chosen it stays empty and rows are grouped by account alone.
                If groupBy.Length > 0 Then groupBy = ", " & groupBy

                ' summarize account
                sql = "INSERT #tGLBudgetDetail(GLAccountKey, GLCompanyKey, OfficeKey, DepartmentKey, ClassKey, ClientKey, Month1, Month2, Month3, Month4, Month5, Month6, Month7, Month8, " &
                        "Month9, Month10, Month11, Month12, Summarize) " &
                        "SELECT GLAccountKey, " & fldList & ", SUM(Month1), SUM(Month2), SUM(Month3), SUM(Month4), SUM(Month5), SUM(Month6), SUM(Month7), SUM(Month8), " &
                        "SUM(Month9), SUM(Month10), SUM(Month11), SUM(Month12), 1 " &
                        "FROM #tGLBudgetDetail " &
                        "GROUP BY GLAccountKey" & groupBy
                d.ExecNonQuery(CommandType.Text, sql, True)

                ' With no dimension chosen, "1 = 1" makes the delete test Summarize alone, so
                ' every row not marked 1 goes and only the per-account totals remain.
                If whereClause.Length = 0 Then whereClause = "1 = 1"

                ' now delete the ones we didn't summarize
                sql = "DELETE #tGLBudgetDetail where (" & whereClause & ") AND Summarize <> 1"
                d.ExecNonQuery(CommandType.Text, sql, True)

                ' The final insert groups the rows left in the temp table by all six keys and sums
                ' each month, with ISNULL counting a NULL month as 0, so rows that share all six
                ' keys become one detail line.
                sql = "INSERT tGLBudgetDetail(GLBudgetKey, GLAccountKey, ClassKey, Month1, Month2, Month3, Month4, Month5, Month6, Month7, Month8, Month9, Month10,"
                sql = sql & " Month11, Month12, ClientKey, GLCompanyKey, OfficeKey, DepartmentKey)"
                sql = sql & " SELECT " & newBudgetKey & ", GLAccountKey, ClassKey, SUM(ISNULL(Month1, 0)), SUM(ISNULL(Month2, 0)), SUM(ISNULL(Month3, 0)), SUM(ISNULL(Month4, 0)),"
                sql = sql & " SUM(ISNULL(Month5, 0)), SUM(ISNULL(Month6, 0)), SUM(ISNULL(Month7, 0)), SUM(ISNULL(Month8, 0)), SUM(ISNULL(Month9, 0)), SUM(ISNULL(Month10, 0)),"
                sql = sql & " SUM(ISNULL(Month11, 0)), SUM(ISNULL(Month12, 0)), ClientKey, GLCompanyKey, OfficeKey, DepartmentKey"
                sql = sql & " FROM #tGLBudgetDetail GROUP BY OfficeKey, ClassKey, ClientKey, GLCompanyKey, DepartmentKey, GLAccountKey"
                d.ExecNonQuery(CommandType.Text, sql, True)

                ' Automatic closing is turned back on only after all the text commands have run.
                d.AutoCloseConnection = True
            End If

        Catch ex As Exception
            ' Any exception is caught here: automatic closing is turned back on and the message is
            ' added to the response, not thrown, so the caller still gets a response with
            ' setEndTime set.
            d.AutoCloseConnection = True
            appendError(ex.Message)
        End Try

        setEndTime()

        Return response
    End Function

    ''' <summary>
    ''' Header rows have BudgetName checked to a length of 100 and Active checked as a boolean.
    ''' Detail rows have each dimension key resolved in turn and their twelve month values checked.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim val = validation
        Dim restrict As Boolean = False

        ' With RestrictToGLCompany set, the GL company, client and office lookups use their
        ' restricted forms.
        restrict = val.s.RestrictToGLCompany
        If val.fieldScope = Validation.ValidationFieldScope.Header Then
            val.validLength("BudgetName", 100)
            val.validBoolean("Active", True)
        Else
            Dim glCompanyKey As Long
            Dim clientKey As Long
            Dim u As New Functions

            ' The GL company is resolved first, because the account, client and office lookups
            ' below all use glCompanyKey.
            If restrict Then
                glCompanyKey = u.ValidGLCompanyRestrict(val.companyKey, val.getFieldValue("GLCompanyKey"), val.userKey)
            Else
                glCompanyKey = u.ValidGLCompany(val.companyKey, val.getFieldValue("GLCompanyKey"))
            End If
            val.setEntityKey("GLCompanyKey", glCompanyKey, False)
            val.setEntityKey("GLAccountKey", u.ValidGLAccount(val.companyKey, val.getFieldValue("GLAccountKey"), , , , val.userKey, glCompanyKey), False)
            val.setEntityKey("ClassKey", u.ValidClassID(val.companyKey, val.getFieldValue("ClassKey")), False)
            ' The restricted client lookup needs a resolved company; with restriction on but
            ' glCompanyKey 0, the plain ValidClient lookup is used.
            If restrict And glCompanyKey > 0 Then
                clientKey = u.ValidClientRestrict(val.companyKey, val.getFieldValue("ClientKey"), , , glCompanyKey, val.userKey)
            Else
                clientKey = u.ValidClient(val.companyKey, val.getFieldValue("ClientKey"))
            End If
            val.setEntityKey("ClientKey", clientKey, False)
            ' Office follows the same rule as client: the restricted lookup is used only when a GL
            ' company was resolved.
            If restrict And glCompanyKey > 0 Then
                val.setEntityKey("OfficeKey", u.ValidOfficeRestrict(val.companyKey, val.getFieldValue("OfficeKey"), , glCompanyKey), False)
            Else
                val.setEntityKey("OfficeKey", u.ValidOffice(val.companyKey, val.getFieldValue("OfficeKey")), False)
            End If
            val.setEntityKey("DepartmentKey", u.ValidDepartment(val.companyKey, val.getFieldValue("DepartmentKey")), False)
            val.validNumber("Month1", 0, False)
            val.validNumber("Month2", 0, False)
            val.validNumber("Month3", 0, False)
            val.validNumber("Month4", 0, False)
            val.validNumber("Month5", 0, False)
            val.validNumber("Month6", 0, False)
            val.validNumber("Month7", 0, False)
            val.validNumber("Month8", 0, False)
            val.validNumber("Month9", 0, False)
            val.validNumber("Month10", 0, False)
            val.validNumber("Month11", 0, False)
            val.validNumber("Month12", 0, False)
            ' A month column missing from the import is set to 0, so every detail row carries all
            ' twelve months.
            If Not val.columnExists("Month1") Then val.setFieldValue("Month1", 0)
            If Not val.columnExists("Month2") Then val.setFieldValue("Month2", 0)
            If Not val.columnExists("Month3") Then val.setFieldValue("Month3", 0)
            If Not val.columnExists("Month4") Then val.setFieldValue("Month4", 0)
            If Not val.columnExists("Month5") Then val.setFieldValue("Month5", 0)
            If Not val.columnExists("Month6") Then val.setFieldValue("Month6", 0)
            If Not val.columnExists("Month7") Then val.setFieldValue("Month7", 0)
            If Not val.columnExists("Month8") Then val.setFieldValue("Month8", 0)
            If Not val.columnExists("Month9") Then val.setFieldValue("Month9", 0)
            If Not val.columnExists("Month10") Then val.setFieldValue("Month10", 0)
            If Not val.columnExists("Month11") Then val.setFieldValue("Month11", 0)
            If Not val.columnExists("Month12") Then val.setFieldValue("Month12", 0)
        End If
        ' The row passes only when none of the checks above recorded a row error.
        Return Not val.rowErrorsExist
    End Function

    ''' <summary>
    ''' Runs the required-field checks: header rows need BudgetName and detail rows need
    ''' GLAccountKey.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        Dim val = validation
        If val.fieldScope = Validation.ValidationFieldScope.Header Then
            val.required("BudgetName")
        Else
            val.required("GLAccountKey")
        End If

        Return Not val.rowErrorsExist
    End Function
End Class
End Namespace
