' Serves the general-ledger budget screens and imports. Each public request method first runs
' initRequest and returns its response at once if that fails. It then checks the "gl_budget"
' right, either broadly through hasRight (listing and creating) or for one budget key through
' checkAccess (editing, changing, deleting), passes request values into stored procedures or SQL
' text, and returns response. The load methods fill named tables for the client; updateAdd creates
' a budget, and the other update methods change its header, detail rows or amounts, while
' UpdateEDI chains updateAdd or updateHeader with detail writes. prepImport and validateData check
' imported rows, with fieldScope choosing between header and detail-line fields.
Namespace WJAPP.Modules.GL
Public Class FinancialBudgets
    Inherits GALTEVIO.Framework.RemoteObjectHandler
    Implements GALTEVIO.Framework.IValidation

#Region "New"
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal companyKey As Integer, ByVal userKey As Integer)
        MyBase.New(companyKey, userKey)
    End Sub
#End Region
#Region "Load and Continue"
    ''' <summary>
    ''' Lists the company's budgets under the table name "budgets". The setup package is requested
    ''' only when the client has not flagged "loaded" and the call is not synchronous, the same gate
    ''' the other load methods use.
    ''' </summary>
    Public Function loadModule(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("gl_budget") Then Return setResponseAccessDenied()

        If Not loaded("loaded") And Not isSynchronous Then
            packageSetup(data, "", "", "UseGLCompany")
        End If

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@ActiveOnly", 0)

        addTable(d.ExecuteDataTable("sptGLBudgetGetList"), "budgets")

        Return setResponse()
    End Function
    ''' <summary>
    ''' Sends no data rows. It only adds the setup package, with the class, office and department
    ''' settings besides the GL company one, and it is gated by the general "gl_budget" right
    ''' because no budget exists yet to check against.
    ''' </summary>
    Public Function loadAdd(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("gl_budget") Then Return setResponseAccessDenied()
        If Not loaded("loaded") And Not isSynchronous Then
            packageSetup(data, "", "", "UseGLCompany,UseClass,UseOffice,UseDepartment")
        End If
        Return setResponse()
    End Function
    ''' <summary>
    ''' Returns the budget header, its detail lines and the company's active GL accounts as
    ''' "tGLBudget", "tGLBudgetDetail" and "tGLAccounts". Access is checked against this specific
    ''' budget key rather than the general right. The method ends with setEndTime and returns
    ''' response directly instead of calling setResponse as loadModule and loadAdd do.
    ''' </summary>
    Public Function loadEdit(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        Dim lGLBudgetKey As Long = OverrideBlank(parms.Item("GLBudgetKey"), 0, "")

        If Not checkAccess("tGLBudget", lGLBudgetKey, "gl_budget") Then Return setResponseAccessDenied()

        If Not loaded("loaded") And Not isSynchronous Then
            packageSetup(data, "", "", "UseGLCompany,UseClass,UseOffice,UseDepartment,FirstMonth,RequireGLCompany,DefaultGLCompanyKey,DefaultGLCompanyName", "glbudgetEdit")
        End If

        d.RemoveParameters()
        d.AddParameter("@GLBudgetKey", lGLBudgetKey)

        dt = d.ExecuteDataTable("sptGLBudgetGet")
        ' Each of the three tables is added only when Populated is true right after its own query,
        ' so the client may receive any subset of them.
        If d.Populated Then addTable(dt, "tGLBudget")

        d.RemoveParameters()
        d.AddParameter("@GLBudgetKey", lGLBudgetKey)
        d.AddParameter("@OverrideFrom", 0)
        d.AddParameter("@OverrideTo", -1)

        dt = d.ExecuteDataTable("sptGLBudgetDetailGetBudgetList")
        If d.Populated Then addTable(dt, "tGLBudgetDetail")

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@Active", 1)
        dt = d.ExecuteDataTable("sptGLAccountGetList")
        If d.Populated Then addTable(dt, "tGLAccounts")

        setEndTime()
        Return response
    End Function
#End Region
#Region "Update"


    ''' <summary>
    ''' Creates a budget in one of three ways chosen by SelectBudgetType: 0 inserts an empty named
    ''' budget, 1 copies an existing budget after checking access to the source, and any other
    ''' value, such as 2, builds one from actual amounts summarized along the chosen dimensions.
    ''' Each path puts the new key into response("GLBudgetKey"), which UpdateEDI reads to decide
    ''' whether to go on. Exceptions inside the Try are not rethrown; their message is appended as a
    ''' "row" error and response is still returned.
    ''' </summary>
    Public Function updateAdd(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        If Not hasRight("gl_budget") Then Return setResponseAccessDenied()

        Dim oParms As com.TheSilentGroup.Fluorine.ASObject = parms.Item("item")

        ' All inputs are read up front whatever the mode; only the actuals path uses CopyYear,
        ' IncExpOnly and the By flags, and only the copy path uses FromBudget.
        Dim iSelectBudgetType As Integer = OverrideBlank(oParms.Item("SelectBudgetType"), 0, "")
        Dim lGLBudgetKey As Long = OverrideBlank(oParms.Item("GLBudgetKey"), 0, "")
        Dim lFromBudget As Long = OverrideBlank(oParms.Item("FromBudget"), 0, "")
        Dim sNewName As String = OverrideBlank(oParms.Item("NewName"))
        Dim iCopyYear As Integer = OverrideBlank(oParms.Item("CopyYear"), 0, "")
        Dim bIncExpOnly As Boolean = OverrideBlank(oParms.Item("IncExpOnly"), False, "")
        Dim bByGLCompany As Boolean = OverrideBlank(oParms.Item("ByGLCompany"), False, "")
        Dim bByOffice As Boolean = OverrideBlank(oParms.Item("ByOffice"), False, "")
        Dim bByDepartment As Boolean = OverrideBlank(oParms.Item("ByDepartment"), False, "")
        Dim bByClass As Boolean = OverrideBlank(oParms.Item("ByClass"), False, "")
        Dim bByClient As Boolean = OverrideBlank(oParms.Item("ByClient"), False, "")

        Dim sql As String

        Try
            If iSelectBudgetType = 0 Then 'new budget

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", CompanyKey)
                d.AddParameter("@BudgetName", sNewName)
                d.AddParameter("@Active", 1)
                d.AddIdentity("@oIdentity")
                d.ExecNonQuery("sptGLBudgetInsert")
                ' The key that addIdentity returns for "@oIdentity" is the one reported back to
                ' the client.
                lGLBudgetKey = addIdentity("@oIdentity")

                response("GLBudgetKey") = lGLBudgetKey

            ElseIf iSelectBudgetType = 1 Then 'copy from Budget'
                ' Access is checked on the source budget, since the new one does not exist until
                ' sptGLBudgetCopy returns; a denial returns from inside the Try without reaching
                ' the Catch.
                If Not checkAccess("tGLBudget", lFromBudget, "gl_budget") Then Return setResponseAccessDenied()
                d.RemoveParameters()
                d.AddParameter("@GLBudgetKey", lFromBudget)
                d.AddParameter("@NewName", sNewName)
                d.ExecNonQuery("sptGLBudgetCopy")
                ' The copy procedure's return value is taken as the new budget key, both for
                ' addIdentity and for the response.
                addIdentity(d.ReturnValue)
                response("GLBudgetKey") = d.ReturnValue

            Else 'copy values from actuals

                Dim columns As String = ""
                Dim groupby As String = ""
                Dim infields As String = ""

                ' SQL Server # temp tables belong to a single session, so every statement from the
                ' CREATE below to the final INSERT relies on AutoCloseConnection staying False; it
                ' is set back to True after the last step and again in the Catch.
                d.AutoCloseConnection = False

                'first create a temp table with the actuals
                sql = "CREATE TABLE #tGLBudgetDetail(" &
                        "GLAccountKey int NULL, " &
                        "ClassKey int NULL, " &
                        "Month1 money null, " &
                        "Month2 money NULL, " &
                        "Month3 money NULL, " &
                        "Month4 money null, " &
                        "Month5 money NULL, " &
                        "Month6 money NULL, " &
                        "Month7 money NULL, " &
                        "Month8 money NULL, " &
                        "Month9 money NULL, " &
                        "Month10 money NULL, " &
                        "Month11 money NULL, " &
                        "Month12 money NULL, " &
                        "ClientKey int NULL, " &
                        "GLCompanyKey int, " &
                        "OfficeKey int, " &
                        "DepartmentKey int NULL, " &
                        "Summarize int)"

                ' The Summarize column lets the raw actual rows and the summary rows built from
                ' them share this one table; the later DELETE keeps only rows whose Summarize is
                ' 1.
                d.ExecNonQuery(CommandType.Text, sql, True)

                'next fill up the temp table with the last 12 months of actuals
                d.RemoveParameters()    'do not need anymore parameters
                d.AddParameter("@CompanyKey", CompanyKey)
                d.AddParameter("@NewName", sNewName)
                d.AddParameter("@CopyYear", CType(iCopyYear, Long))
                ' CInt(True) is -1 in VB, so Math.Abs turns True into 1 and leaves False as 0.
                d.AddParameter("@IncExpOnly", Math.Abs(CInt(bIncExpOnly))) 'Convert boolean to numeric value
                d.ExecNonQuery("sptGLBudgetCopyFromActuals")
                ' The new budget key comes from the procedure's return value and is used both in
                ' the final INSERT and in the response.
                Dim lNewKey As Long = d.ReturnValue()
                addIdentity(lNewKey)
                response("GLBudgetKey") = lNewKey

                'handle any summarization elements
                If bByGLCompany = True Then
                    If infields.Length > 0 Then infields = infields & ", "
                    ' In this first block groupby is still empty, so no comma is added; every
                    ' later block finds it non-empty, which leaves exactly five comma-separated
                    ' entries whatever flags are set.
                    If groupby.Length > 0 Then groupby = groupby & ", "
                    infields = infields & "GLCompanyKey"
                    groupby = groupby & "GLCompanyKey"
                Else
                    If groupby.Length > 0 Then groupby = groupby & ", "
                    groupby = groupby & "-1"
                End If

                If bByOffice = True Then
                    If infields.Length > 0 Then infields = infields & ", "
                    If groupby.Length > 0 Then groupby = groupby & ", "
                    infields = infields & "OfficeKey"
                    groupby = groupby & "OfficeKey"
                Else
                    If groupby.Length > 0 Then groupby = groupby & ", "
                    groupby = groupby & "-1"
                End If

                If bByDepartment = True Then
                    If infields.Length > 0 Then infields = infields & ", "
                    If groupby.Length > 0 Then groupby = groupby & ", "
                    infields = infields & "DepartmentKey"
                    groupby = groupby & "DepartmentKey"
                Else
                    If groupby.Length > 0 Then groupby = groupby & ", "
                    groupby = groupby & "-1"
                End If

                If bByClass = True Then
                    If infields.Length > 0 Then infields = infields & ", "
                    If groupby.Length > 0 Then groupby = groupby & ", "
                    infields = infields & "ClassKey"
                    groupby = groupby & "ClassKey"
                Else
                    If groupby.Length > 0 Then groupby = groupby & ", "
                    groupby = groupby & "-1"
                End If

                If bByClient = True Then
                    If infields.Length > 0 Then infields = infields & ", "
                    If groupby.Length > 0 Then groupby = groupby & ", "
                    infields = infields & "ClientKey"
                    groupby = groupby & "ClientKey"
                Else
                    If groupby.Length > 0 Then groupby = groupby & ", "
                    groupby = groupby & "0"
                End If

                ' The leading comma lets infields follow GLAccountKey directly in the GROUP BY.
                ' With no flag set it stays empty and rows group by account alone; in the example
                ' above they group by "GLAccountKey, OfficeKey, ClassKey".
                If infields.Length > 0 Then infields = ", " & infields


                ' Writes summary rows back into the same temp table with Summarize = 1, one per
                ' account and chosen-dimension combination, each month summed. Because unchosen
                ' dimensions are constants, these rows carry -1 (or client 0) there instead of the
                ' original keys.
                sql = "INSERT #tGLBudgetDetail" &
                        "(GLAccountKey, GLCompanyKey, OfficeKey, DepartmentKey, ClassKey, ClientKey, " &
                        "Month1, Month2, Month3, Month4, Month5, Month6, Month7, Month8, Month9, Month10, Month11, Month12, Summarize)" &
                        " SELECT GLAccountKey, " + groupby + ", SUM(Month1), SUM(Month2), SUM(Month3), SUM(Month4), " &
                        "SUM(Month5), SUM(Month6), SUM(Month7), SUM(Month8), SUM(Month9), SUM(Month10), " &
                        "SUM(Month11), SUM(Month12), 1 FROM #tGLBudgetDetail GROUP BY GLAccountKey" + infields

                d.ExecNonQuery(CommandType.Text, sql, True)

                'delete any records that have not been marked for summary
                sql = "DELETE #tGLBudgetDetail WHERE Summarize <> 1"
                d.ExecNonQuery(CommandType.Text, sql, True)


                ' The INSERT and SELECT lists are matched by position, not by name, so both must
                ' keep ClassKey after GLAccountKey and ClientKey, GLCompanyKey, OfficeKey,
                ' DepartmentKey after the twelve months. ISNULL makes a month with no amount count
                ' as 0 in the sum, and grouping by every key merges rows that share one account
                ' and dimension combination.
                sql = "INSERT tGLBudgetDetail(GLBudgetKey, GLAccountKey, ClassKey, Month1, Month2, Month3, Month4, Month5, Month6, " +
                    "Month7, Month8, Month9, Month10,"
                sql = sql + " Month11, Month12, ClientKey, GLCompanyKey, OfficeKey, DepartmentKey)"

                ' The new budget key is concatenated into the SQL as digits from CStr of a Long
                ' rather than sent as a parameter.
                sql = sql + " SELECT " + CStr(lNewKey) + ", GLAccountKey, ClassKey, " &
                        "SUM(ISNULL(Month1, 0)), SUM(ISNULL(Month2, 0)), SUM(ISNULL(Month3, 0)), SUM(ISNULL(Month4, 0))," &
                        " SUM(ISNULL(Month5, 0)), SUM(ISNULL(Month6, 0)), SUM(ISNULL(Month7, 0)), SUM(ISNULL(Month8, 0)), " &
                        "SUM(ISNULL(Month9, 0)), SUM(ISNULL(Month10, 0))," &
                        " SUM(ISNULL(Month11, 0)), SUM(ISNULL(Month12, 0)), ClientKey, GLCompanyKey, OfficeKey, " &
                        "DepartmentKey"
                sql = sql & " FROM #tGLBudgetDetail GROUP BY OfficeKey, ClassKey, ClientKey, GLCompanyKey, DepartmentKey, GLAccountKey"

                d.ExecNonQuery(CommandType.Text, sql, True)

                d.AutoCloseConnection = True

            End If

        Catch ex As Exception
            ' Restores connection closing before recording the error, since the failure may have
            ' come while the actuals path had AutoCloseConnection set to False.
            d.AutoCloseConnection = True
            appendError(ex.Message, "row")
        End Try

        setEndTime()
        Return response
    End Function
    ''' <summary>
    ''' Renames the budget and sets its active flag. It reads GLBudgetKey, BudgetName and Active
    ''' from the top level of the request parameters, not from an "item" object as updateAdd does,
    ''' which is why UpdateEDI builds a separate request before calling it. The key is echoed in
    ''' data.
    ''' </summary>
    Public Function updateHeader(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response


        Dim lGLBudgetKey As Long = OverrideBlank(parms.Item("GLBudgetKey"), 0, "")
        Dim sBudgetName As String = OverrideBlank(parms.Item("BudgetName"))
        Dim iActive As Short = OverrideBlank(parms.Item("Active"), 0, "")

        If Not checkAccess("tGLBudget", lGLBudgetKey, "gl_budget") Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@GLBudgetKey", lGLBudgetKey)
        d.AddParameter("@CompanyKey", CompanyKey)
        d.AddParameter("@BudgetName", sBudgetName)
        d.AddParameter("@Active", iActive)
        d.ExecNonQuery("sptGLBudgetUpdate")


        data("GLBudgetKey") = lGLBudgetKey

        setEndTime()
        Return response

    End Function
    ''' <summary>
    ''' Applies one edited detail row from "updatedItem". When ApplyToDB is 1, the twelve amounts,
    ''' twelve month comments and the year comment go to sptGLBudgetDetailUpdate. Otherwise, when
    ''' Remove is 1, the row identified by account plus class, client, GL company, office and
    ''' department is deleted; with neither flag nothing is written. ApplyToDB is tested first, so a
    ''' row with both flags is updated, not removed.
    ''' </summary>
    Public Function updateDetails(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response
        Dim lGLBudgetKey As Long = OverrideBlank(parms.Item("GLBudgetKey"), 0, "")

        If Not checkAccess("tGLBudget", lGLBudgetKey, "gl_budget") Then Return setResponseAccessDenied()

        Dim oAccount As com.TheSilentGroup.Fluorine.ASObject = parms.Item("updatedItem")
        Dim aKey As New ArrayList
        Dim oKey As com.TheSilentGroup.Fluorine.ASObject
        Dim lGLACcount As Long = OverrideBlank(oAccount.Item("GLAccountKey"), 0, "")

        ' keyMap gets a single entry whose OldKey and NewKey are both the row's GLAccountKey, so
        ' the mapping sent back never changes the account key.
        oKey = New com.TheSilentGroup.Fluorine.ASObject
        oKey.Add("OldKey", lGLACcount)
        oKey.Item("OldKey") = lGLACcount

        If OverrideBlank(oAccount.Item("ApplyToDB"), 0, "") = 1 Then

            d.RemoveParameters()
            d.AddParameter("@GLBudgetKey", lGLBudgetKey)
            d.AddParameter("@GLAccountKey", lGLACcount)
            d.AddParameter("@ClassKey", OverrideBlank(oAccount.Item("ClassKey"), 0, ""))
            d.AddParameter("@ClientKey", OverrideBlank(oAccount.Item("ClientKey"), 0, ""))
            d.AddParameter("@GLCompanyKey", OverrideBlank(oAccount.Item("GLCompanyKey"), 0, ""))
            d.AddParameter("@OfficeKey", OverrideBlank(oAccount.Item("OfficeKey"), 0, ""))
            d.AddParameter("@DepartmentKey", OverrideBlank(oAccount.Item("DepartmentKey"), 0, ""))
            d.AddParameter("@Month1", OverrideBlank(oAccount.Item("Month1"), 0.0, "", 2))
            d.AddParameter("@Month2", OverrideBlank(oAccount.Item("Month2"), 0.0, "", 2))
            d.AddParameter("@Month3", OverrideBlank(oAccount.Item("Month3"), 0.0, "", 2))
            d.AddParameter("@Month4", OverrideBlank(oAccount.Item("Month4"), 0.0, "", 2))
            d.AddParameter("@Month5", OverrideBlank(oAccount.Item("Month5"), 0.0, "", 2))
            d.AddParameter("@Month6", OverrideBlank(oAccount.Item("Month6"), 0.0, "", 2))
            d.AddParameter("@Month7", OverrideBlank(oAccount.Item("Month7"), 0.0, "", 2))
            d.AddParameter("@Month8", OverrideBlank(oAccount.Item("Month8"), 0.0, "", 2))
            d.AddParameter("@Month9", OverrideBlank(oAccount.Item("Month9"), 0.0, "", 2))
            d.AddParameter("@Month10", OverrideBlank(oAccount.Item("Month10"), 0.0, "", 2))
            d.AddParameter("@Month11", OverrideBlank(oAccount.Item("Month11"), 0.0, "", 2))
            d.AddParameter("@Month12", OverrideBlank(oAccount.Item("Month12"), 0.0, "", 2))
            d.AddParameter("@Month1Comments", OverrideBlank(oAccount.Item("Month1Comments")))
            d.AddParameter("@Month2Comments", OverrideBlank(oAccount.Item("Month2Comments")))
            d.AddParameter("@Month3Comments", OverrideBlank(oAccount.Item("Month3Comments")))
            d.AddParameter("@Month4Comments", OverrideBlank(oAccount.Item("Month4Comments")))
            d.AddParameter("@Month5Comments", OverrideBlank(oAccount.Item("Month5Comments")))
            d.AddParameter("@Month6Comments", OverrideBlank(oAccount.Item("Month6Comments")))
            d.AddParameter("@Month7Comments", OverrideBlank(oAccount.Item("Month7Comments")))
            d.AddParameter("@Month8Comments", OverrideBlank(oAccount.Item("Month8Comments")))
            d.AddParameter("@Month9Comments", OverrideBlank(oAccount.Item("Month9Comments")))
            d.AddParameter("@Month10Comments", OverrideBlank(oAccount.Item("Month10Comments")))
            d.AddParameter("@Month11Comments", OverrideBlank(oAccount.Item("Month11Comments")))
            d.AddParameter("@Month12Comments", OverrideBlank(oAccount.Item("Month12Comments")))
            d.AddParameter("@YearComments", OverrideBlank(oAccount.Item("YearComments")))
            d.ExecNonQuery("sptGLBudgetDetailUpdate")

        ElseIf OverrideBlank(oAccount.Item("Remove"), 0, "") = 1 Then

            d.RemoveParameters()
            d.AddParameter("@GLBudgetKey", lGLBudgetKey)
            d.AddParameter("@GLAccountKey", lGLACcount)
            d.AddParameter("@ClassKey", OverrideBlank(oAccount.Item("ClassKey"), 0, ""))
            d.AddParameter("@ClientKey", OverrideBlank(oAccount.Item("ClientKey"), 0, ""))
            d.AddParameter("@GLCompanyKey", OverrideBlank(oAccount.Item("GLCompanyKey"), 0, ""))
            d.AddParameter("@OfficeKey", OverrideBlank(oAccount.Item("OfficeKey"), 0, ""))
            d.AddParameter("@DepartmentKey", OverrideBlank(oAccount.Item("DepartmentKey"), 0, ""))
            d.ExecNonQuery("sptGLBudgetDetailDelete")

        End If
        oKey.Add("NewKey", lGLACcount)
        aKey.Add(oKey)

        data("keyMap") = aKey.ToArray

        ' The row is returned as it was received, not reread from the database.
        data("GLaccount") = oAccount

        data("GLBudgetKey") = lGLBudgetKey

        setEndTime()
        Return response

    End Function
    ''' <summary>
    ''' Writes each selected row's account and dimension keys into the #budget_detail temp table,
    ''' one INSERT per row, then passes the budget key and Percent to sptGLBudgetAdjust on the same
    ''' connection. With an empty Selected the table stays empty and the procedure still runs. The
    ''' Finally restores AutoCloseConnection, but with no Catch a database error reaches the caller.
    ''' </summary>
    Public Function adjustDetails(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        Dim lGLBudgetKey As Long = OverrideBlank(parms.Item("GLBudgetKey"), 0, "")
        Dim dPercent As Double = OverrideBlank(parms.Item("Percent"), 0.0, "", 2)
        Dim oSelected As Array = parms.Item("Selected")

        If Not checkAccess("tGLBudget", lGLBudgetKey, "gl_budget") Then Return setResponseAccessDenied()

        Dim lGLACcount As Long
        Dim lGLOffice As Long
        Dim lGLDepartment As Long
        Dim lClass As Long
        Dim lClient As Long
        Dim lGLCompany As Long
        Dim acctSql As String

        d.AutoCloseConnection = False
        Try

        acctSql = "create table #budget_detail (GLAccountKey int null, GLCompanyKey int null, OfficeKey int null, DepartmentKey int null, ClassKey int null, ClientKey int null)"

        d.RemoveParameters()
        d.ExecNonQuery(CommandType.Text, acctSql, True)

        d.RemoveParameters()
        For Each oAcct In oSelected

            lGLACcount = OverrideBlank(oAcct.Item("GLAccountKey"), 0, "")
            ' A missing dimension key is written as -2, unlike the 0 default for the account and
            ' the 0 or -1 values used elsewhere in this class.
            lGLCompany = OverrideBlank(oAcct.Item("GLCompanyKey"), -2, "")
            lGLOffice = OverrideBlank(oAcct.Item("OfficeKey"), -2, "")
            lGLDepartment = OverrideBlank(oAcct.Item("DepartmentKey"), -2, "")
            lClass = OverrideBlank(oAcct.Item("ClassKey"), -2, "")
            lClient = OverrideBlank(oAcct.Item("ClientKey"), -2, "")

            acctSql = "insert #budget_detail (GLAccountKey, GLCompanyKey, OfficeKey, DepartmentKey, ClassKey, ClientKey)"
            ' The keys are Long values turned into text with CStr, so each VALUES list holds only
            ' numbers.
            acctSql = acctSql + " Values ( " + CStr(lGLACcount) + ", " + CStr(lGLCompany) + ", " + CStr(lGLOffice) _
                    + ", " + CStr(lGLDepartment) + ", " + CStr(lClass) + ", " + CStr(lClient)
            acctSql = acctSql + ") "

            d.ExecNonQuery(CommandType.Text, acctSql, True)

        Next

        d.RemoveParameters()
        d.AddParameter("@GLBudgetKey", lGLBudgetKey)
        d.AddParameter("@Percent", dPercent)
        ' Runs after the loop so that every selected row is already in #budget_detail, which lasts
        ' only while AutoCloseConnection stays False.
        d.ExecNonQuery("sptGLBudgetAdjust")

        Finally
            d.AutoCloseConnection = True
        End Try

        setEndTime()
        Return response
    End Function
#End Region
#Region "Delete"
    ''' <summary>
    ''' Deletes the whole budget through sptGLBudgetDelete after a per-budget access check and
    ''' echoes the key in data.
    ''' </summary>
    Public Function delete(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        Dim lBudgetKey As Long = OverrideBlank(parms.Item("GLBudgetKey"), 0, "")

        If Not checkAccess("tGLBudget", lBudgetKey, "gl_budget") Then Return setResponseAccessDenied()

        d.RemoveParameters()
        d.AddParameter("@GLBudgetKey", lBudgetKey)
        d.ExecNonQuery("sptGLBudgetDelete")

        data("GLBudgetKey") = lBudgetKey
        setEndTime()

        Return response
    End Function
#End Region
#Region "Methods"
    ''' <summary>
    ''' Saves a budget header and its new lines in one call. With no GLBudgetKey, or 0, BudgetName
    ''' is copied into NewName and the same request goes through updateAdd, whose mode comes from
    ''' the item's SelectBudgetType; if that yields no key, updateAdd's response is returned
    ''' unchanged. With a key, access is checked and updateHeader runs through a separate request.
    ''' Each row of lines.insertedItems is then written with sptGLBudgetDetailUpdate using the
    ''' resolved key.
    ''' </summary>
    Public Function UpdateEDI(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not initRequest(request) Then Return response

        Dim lBudgetKey As Integer = 0
        Dim oResponse As com.TheSilentGroup.Fluorine.ASObject

        ' OrElse short-circuits, so the comparison with 0 is not reached when GLBudgetKey is
        ' Nothing.
        If request("parameters").item("item").item("GLBudgetKey") Is Nothing OrElse request("parameters").item("item").item("GLBudgetKey") = 0 Then

            request("parameters").item("item").item("NewName") = request("parameters").item("item").item("BudgetName")
            oResponse = updateAdd(request)
            lBudgetKey = OverrideBlank(oResponse("GLBudgetKey"), 0, "")
            If lBudgetKey = 0 Then Return oResponse
        Else
            ' This request carries the header values under "item", but updateHeader reads them
            ' from the top level, so they are copied into a new request with addParam.
            Dim oRequest As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)

            lBudgetKey = OverrideBlank(request("parameters").item("item").item("GLBudgetKey"), 0, "")
            If Not checkAccess("tGLBudget", lBudgetKey, "gl_budget") Then Return setResponseAccessDenied()
            oRequest.clearParams()
            oRequest.addParam("GLBudgetKey", lBudgetKey)
            oRequest.addParam("BudgetName", request("parameters").item("item").item("BudgetName"))
            oRequest.addParam("Active", OverrideBlank(request("parameters").item("item").item("Active"), 0, ""))

            updateHeader(oRequest)

        End If

        For Each oRow As com.TheSilentGroup.Fluorine.ASObject In request("parameters").item("lines").item("insertedItems")
            ' Only the twelve month amounts are sent here; unlike updateDetails, no comment
            ' parameters are added, and rows under any other key of "lines" are not written.
            d.RemoveParameters()
            d.AddParameter("@GLBudgetKey", lBudgetKey)
            d.AddParameter("@GLAccountKey", OverrideBlank(oRow.Item("GLAccountKey"), 0, ""))
            d.AddParameter("@ClassKey", OverrideBlank(oRow.Item("ClassKey"), 0, ""))
            d.AddParameter("@ClientKey", OverrideBlank(oRow.Item("ClientKey"), 0, ""))
            d.AddParameter("@GLCompanyKey", OverrideBlank(oRow.Item("GLCompanyKey"), 0, ""))
            d.AddParameter("@OfficeKey", OverrideBlank(oRow.Item("OfficeKey"), 0, ""))
            d.AddParameter("@DepartmentKey", OverrideBlank(oRow.Item("DepartmentKey"), 0, ""))
            d.AddParameter("@Month1", OverrideBlank(oRow.Item("Month1"), 0.0, "", 2))
            d.AddParameter("@Month2", OverrideBlank(oRow.Item("Month2"), 0.0, "", 2))
            d.AddParameter("@Month3", OverrideBlank(oRow.Item("Month3"), 0.0, "", 2))
            d.AddParameter("@Month4", OverrideBlank(oRow.Item("Month4"), 0.0, "", 2))
            d.AddParameter("@Month5", OverrideBlank(oRow.Item("Month5"), 0.0, "", 2))
            d.AddParameter("@Month6", OverrideBlank(oRow.Item("Month6"), 0.0, "", 2))
            d.AddParameter("@Month7", OverrideBlank(oRow.Item("Month7"), 0.0, "", 2))
            d.AddParameter("@Month8", OverrideBlank(oRow.Item("Month8"), 0.0, "", 2))
            d.AddParameter("@Month9", OverrideBlank(oRow.Item("Month9"), 0.0, "", 2))
            d.AddParameter("@Month10", OverrideBlank(oRow.Item("Month10"), 0.0, "", 2))
            d.AddParameter("@Month11", OverrideBlank(oRow.Item("Month11"), 0.0, "", 2))
            d.AddParameter("@Month12", OverrideBlank(oRow.Item("Month12"), 0.0, "", 2))
            d.ExecNonQuery("sptGLBudgetDetailUpdate")
        Next

        Return response
    End Function
    ''' <summary>
    ''' Prepares one imported row. Header rows get a 100-character limit on BudgetName and a boolean
    ''' check on Active; on detail rows each code is resolved to a key with setEntityKey. The GL
    ''' company is resolved first because the account lookup, and under RestrictToGLCompany the
    ''' client and office lookups, take its key. Department and class are looked up without that
    ''' restriction. The result is true when the row has no errors.
    ''' </summary>
    Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
        Dim restrictByGLCompany As Boolean = False
        With validation
            restrictByGLCompany = (CBool(convertBoolean(.rights.Pref("RestrictToGLCompany"))))
            Dim lGLCompanyKey As Long
            Dim lClientKey As Long

            If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.header Then
                .validLength("BudgetName", 100)
                .validBoolean("Active", True)
            Else
                Dim fun As New GALTEVIO.Framework.Functions

                If restrictByGLCompany Then
                    lGLCompanyKey = fun.ValidGLCompanyRestrict(.companyKey, .getFieldValue("GLCompanyKey"), .userKey)
                Else
                    lGLCompanyKey = fun.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey"))
                End If
                .setEntityKey("GLCompanyKey", lGLCompanyKey)

                .setEntityKey("GLAccountKey", fun.ValidGLAccount(.companyKey, .getFieldValue("GLAccountKey"), GLAccountType.All, False, , .userKey, lGLCompanyKey))
                .setEntityKey("ClassKey", fun.ValidClassID(.companyKey, .getFieldValue("ClassKey")))

                ' The restricted client and office lookups also need a resolved company key above
                ' 0; with the restriction on but no such key, the unrestricted lookups are used.
                If restrictByGLCompany And lGLCompanyKey > 0 Then
                    lClientKey = fun.ValidClientRestrict(.companyKey, .getFieldValue("ClientKey"), 0, , lGLCompanyKey, .userKey)
                Else
                    lClientKey = fun.ValidClient(.companyKey, .getFieldValue("ClientKey"))
                End If
                .setEntityKey("ClientKey", lClientKey)

                If restrictByGLCompany And lGLCompanyKey > 0 Then
                    .setEntityKey("OfficeKey", fun.ValidOfficeRestrict(.companyKey, .getFieldValue("OfficeKey"), , lGLCompanyKey))
                Else
                    .setEntityKey("OfficeKey", fun.ValidOffice(.companyKey, .getFieldValue("OfficeKey")))
                End If

                .setEntityKey("DepartmentKey", fun.ValidDepartment(.companyKey, .getFieldValue("DepartmentKey")))

                .validNumber("Month1", 0.0, False)
                .validNumber("Month2", 0.0, False)
                .validNumber("Month3", 0.0, False)
                .validNumber("Month4", 0.0, False)
                .validNumber("Month5", 0.0, False)
                .validNumber("Month6", 0.0, False)
                .validNumber("Month7", 0.0, False)
                .validNumber("Month8", 0.0, False)
                .validNumber("Month9", 0.0, False)
                .validNumber("Month10", 0.0, False)
                .validNumber("Month11", 0.0, False)
                .validNumber("Month12", 0.0, False)

                ' A file without a month column gets 0 for that month, so every detail row carries
                ' all twelve amounts.
                If Not .columnExists("Month1") Then
                    .setFieldValue("Month1", 0)
                End If
                If Not .columnExists("Month2") Then
                    .setFieldValue("Month2", 0)
                End If
                If Not .columnExists("Month3") Then
                    .setFieldValue("Month3", 0)
                End If
                If Not .columnExists("Month4") Then
                    .setFieldValue("Month4", 0)
                End If
                If Not .columnExists("Month5") Then
                    .setFieldValue("Month5", 0)
                End If
                If Not .columnExists("Month6") Then
                    .setFieldValue("Month6", 0)
                End If
                If Not .columnExists("Month7") Then
                    .setFieldValue("Month7", 0)
                End If
                If Not .columnExists("Month8") Then
                    .setFieldValue("Month8", 0)
                End If
                If Not .columnExists("Month9") Then
                    .setFieldValue("Month9", 0)
                End If
                If Not .columnExists("Month10") Then
                    .setFieldValue("Month10", 0)
                End If
                If Not .columnExists("Month11") Then
                    .setFieldValue("Month11", 0)
                End If
                If Not .columnExists("Month12") Then
                    .setFieldValue("Month12", 0)
                End If
            End If
            Return Not .rowErrorsExist
        End With
    End Function
    ''' <summary>
    ''' Marks required fields: BudgetName on a header row; on a detail row GLAccountKey, plus GL
    ''' company, department, class or office when the matching preference asks for it. Returns true
    ''' when the row has no errors.
    ''' </summary>
    Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.validateData
        With validation
            If .fieldScope = GALTEVIO.Framework.Validation.ValidationFieldScope.header Then
                .required("BudgetName")
            Else

                .required("GLAccountKey")
                ' The preferences are read in different ways: RequireGLCompany through
                ' OverrideBlank as a boolean, RequireDepartment and RequireClasses through
                ' OverrideNull and CBool, and RequireOffice as a number that must equal 1.
                If OverrideBlank(.rights.Pref("RequireGLCompany"), False, "") = True Then
                    .required("GLCompanyKey")
                End If
                If CBool(OverrideNull(.rights.Pref("RequireDepartment"), False)) = True Then
                    .required("DepartmentKey")
                End If
                If CBool(OverrideNull(.rights.Pref("RequireClasses"), False)) = True Then
                    .required("ClassKey")
                End If
                If OverrideBlank(.rights.Pref("RequireOffice"), 0, "") = 1 Then
                    .required("OfficeKey")
                End If
            End If
            Return Not .rowErrorsExist
        End With
    End Function
#End Region
End Class
End Namespace
