' Produces the corporate profit-and-loss data in two ways. getExcelString turns a validated
' request into a Power Query M script: the script calls the public reports API with the current
' user's tokens and the chosen criteria, then reshapes the JSON reply into a sorted account table,
' and it is returned under data("QueryString") through setResponse. getCustomLayoutData gathers
' actual and budget amounts for each custom column through getData and getBudget. It loads them
' into the session temp table #Rpt with SQL batches on one connection held open, applies
' calculated columns as SQL expressions, and returns the rows sorted.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework.userFunctions
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports
Imports System.Web
Imports GALTEVIO.Framework.dbConnection

Namespace Reports.StandardReports
Partial Public Class FinancialCorporatePL
    Inherits GALTEVIO.Reports.Framework.StandardReportBase

#Region "Excel Public Site Request"
    ''' <summary>
    ''' When initRequest rejects the request, the response goes back untouched. Otherwise the script
    ''' is built piece by piece, with CR LF after each piece, so the returned text keeps its line
    ''' layout.
    ''' </summary>
    Public Function getExcelString(ByVal request As ASObject) As ASObject

        If initRequest(request, True, False) Then

            'pull values from the request and set them into some member variables that are used in the stored prcoedures run from sql 'check'
            Dim singleStartDate As String = u.OverrideBlank(parms("Criteria")("SingleStartDate"))
            Dim singleEndDate As String = u.OverrideBlank(parms("Criteria")("SingleEndDate"))
            ' Pipe-separated key lists become comma-separated, e.g. "3|7|9" becomes "3,7,9".
            Dim glCompanyKeys As String = u.OverrideBlank(parms("Criteria")("GLCompanyKeys")).Replace("|", ",")
            Dim classKeys As String = u.OverrideBlank(parms("ClassKeys")).Replace("|", ",")
            Dim f As New GALTEVIO.Framework.Functions

            'get the chocie values for the Criteria, display options and addons such as +some of the extra flags that are set
            Dim excelCriteria As String = f.getExcelSearchCriteria(parms("Criteria"), False)
            Dim displayOptions As String = f.getExcelDisplayOptions(parms("Criteria"))
            Dim hideZeroAccounts As String = u.OverrideBlank(parms("HideZeroAccounts"), u.OverrideBlank(parms("HideZero")))
            Dim useCashBasisAccountType As String = u.OverrideBlank(parms("UseCashBasisAccountType"), u.OverrideBlank(parms("CashBasis")))

            'start adding the query string sent to the front end
            Dim newLine As String = Chr(13) & Chr(10)
            ' The script follows M's let ... in form: each step is a comma-separated binding, and
            ' the expression after "in" is the query's result.
            Dim sValue As String = "let " & newLine

            'setup the base url... this references the urlManager and the reports are responsible for the route name.....
            Dim baseUrl As String = u.GetAppSetting("PublicSiteAddress") & "/api/beta1/reports"
            sValue = sValue & "Source = Json.Document(Web.Contents(""" & baseUrl & """," & newLine

            'get the instance of the current reques tand stick it in a row.. might not need this but saves us time powere dby no brainzzzzz
            Dim currentUser As DataRow = f.GetUserRow(userKey)

            'no nulls allowed
            If u.OverrideBlank(currentUser("PublicUserToken"), "") = "" Or u.OverrideBlank(currentUser("APIAccessToken"), "") = "" Then appendError("|0|The API user and company tokens must both be created|", "row", "", "")
            ' Both tokens travel as HTTP headers of the Web.Contents call. A blank token is only
            ' recorded through appendError on the line before, and building the script carries on
            ' afterwards.
            Dim sHeaders As String = "[Headers=[#""Content-Type""=""application/json"", UserToken = """ + currentUser("PublicUserToken") + """, APIAccessToken = """ + currentUser("APIAccessToken") + """]," + newLine
            sValue = sValue & sHeaders

            'setup JSON IN THE BODY!!!
            Dim sContent As String = "Content = Json.FromValue([" + newLine
            'pass reportid here
            sContent = sContent & "reportId = ""PL"", " & newLine
            'pass search criteria here
            sContent = sContent & "        " & excelCriteria & newLine
            'Pass display option values here
            sContent = sContent & "        " & displayOptions & newLine
            ' This closes the Json.FromValue body record; the next line closes the options record
            ' and the Web.Contents and Json.Document calls, ending the Source step.
            sContent = sContent & "     ])" & newLine
            sContent = sContent & "    ]))," & newLine
            sValue = sValue & sContent

            'create the white space after the query string... user can enter stuff here or you can set a default.
            Dim sFooter As String = ""
            ' The footer expects a reply whose data record has a success record, with one field
            ' per row holding a Value record.
            sFooter = sFooter & " data = Source[data], " & newLine
            sFooter = sFooter & "   success = data[success], " & newLine
            sFooter = sFooter & "      #""Converted to Table"" = Record.ToTable(success), " & newLine
            ' Name is typed Int64 before sorting so rows follow numeric order: "2" comes before
            ' "10", which a text sort would reverse.
            sFooter = sFooter & "      #""Changed Type"" = Table.TransformColumnTypes(#""Converted to Table"",{{""Name"", Int64.Type}}), " & newLine
            sFooter = sFooter & "      #""Sorted Rows"" = Table.Sort(#""Changed Type"", {{""Name"", Order.Ascending}}), " & newLine
            '#####################################################################################################################################################
            'HOLY SHIT.. I HAVE NO IDEA WHY SOME REPORTS RETURN AMOUNT AND OTHER IS NETAMOUNT ... SOME rows and row group!!!! LOOK HERE FOR ERRORS... data[N/A] 12-15-2022
            '#####################################################################################################################################################
            sFooter = sFooter & "      #""Expanded Value"" = Table.ExpandRecordColumn(#""Sorted Rows"", ""Value"", {""AccountNumber"", ""Amount"", ""AccountName""}, {""Value.AccountNumber"", ""Value.Amount"", ""Value.AccountName""}),  " & newLine
            ' The expanded fields lose their "Value." prefix, and the field name becomes the Order
            ' column.
            sFooter = sFooter & "      #""Renamed Columns"" = Table.RenameColumns(#""Expanded Value"",{{""Value.AccountNumber"", ""AccountNumber""}, {""Value.Amount"", ""Amount""}, {""Value.AccountName"", ""AccountName""}, {""Name"", ""Order""}}),  " & newLine
            ' This is the last step, so it has no trailing comma before "in".
            sFooter = sFooter & "      #""Reordered Columns"" = Table.ReorderColumns(#""Renamed Columns"",{""Order"", ""AccountNumber"", ""AccountName"", ""Amount""})  " & newLine
            sFooter = sFooter & " in" & newLine
            sFooter = sFooter & "    #""Reordered Columns""" & newLine
            sValue = sValue & sFooter

            'Have to add querystring to the data object. The timing of JSON abortedPublic... sigh.
            data.Add("QueryString", sValue)

            'return the valud
            Return setResponse()

        End If

        ' Reached only when initRequest fails; no QueryString is added.
        Return response

    End Function
#End Region

    ''' <summary>
    ''' Builds one row per GL account and one money column per column definition in four passes:
    ''' fetch rows per column, insert or add them into #Rpt, evaluate calculation columns, then read
    ''' #Rpt back.
    ''' </summary>
    Private Function getCustomLayoutData(ByVal columnDefinitions As ArrayList, ByVal runMode As Integer, ByVal glBudgetKey As Long, ByVal glCompanyKeys As String, ByVal officeKeys As String, ByVal classKeys As String, ByVal departmentKeys As String, ByVal accrualBasis As Boolean, ByVal cashBasisLegacy As Boolean, ByVal columnNumber As Integer, ByVal revalueRates As Array, ByVal loadingBudgetYTD As Boolean, ByVal runInGLCHomeCurrency As Integer) As DataTable

        ' Each definition adds a "money NULL" column named by its ID, so IDs must be usable as SQL
        ' column names. The closing parenthesis is appended when the statement runs.
        Dim sCreate As String = "CREATE TABLE #Rpt (GLAccountKey int NULL, ParentAccountKey int NULL, DisplayOrder int NULL, DisplayLevel int NULL, Rollup tinyint NULL, EBITDAAccount tinyint NULL, AccountType smallint NULL, MinorGroup smallint NULL"
        Dim sColumns As String = ""
        Dim sInsertColumns As String = ""
        Dim sUpdate As String = ""
        Dim columnSource As CUSTOM_COLUMN_SOURCE
        Dim ccdr As CustomColumnDateRange
        Dim rows As DataTable = Nothing
        Dim rowAO As ASObject
        Dim customLayoutRows As New ArrayList
        Dim dtBudget As DataTable
        Dim months As Array
        Dim i As Integer
        Dim firstGLAccountKey As Long
        Dim pos As Long
        Dim firstColumn As Boolean = True
        For Each col As ColumnDefinition In columnDefinitions
            ' A blank Source falls back to 4&, cast to CUSTOM_COLUMN_SOURCE.
            Select Case CType(u.OverrideBlank(col("Source"), 4&, ""), CUSTOM_COLUMN_SOURCE)
                Case CUSTOM_COLUMN_SOURCE.ACTUAL
                    sColumns &= ", " & col.ID & " money NULL "
                    sInsertColumns &= ", " & col.ID
                    ccdr = col("DateRange")
                    ' An actual column makes one getData call over that column's DateRange.
                    rows = getData(runMode, glCompanyKeys, officeKeys, classKeys, departmentKeys, ccdr.startDate, ccdr.endDate, accrualBasis, cashBasisLegacy, columnNumber, False, revalueRates, runInGLCHomeCurrency)
                Case CUSTOM_COLUMN_SOURCE.BUDGET
                    sColumns &= ", " & col.ID & " money NULL "
                    sInsertColumns &= ", " & col.ID
                    months = col("BudgetMonths")
                    ' One getBudget call per month. The first month's table becomes rows, and
                    ' later months' rows are copied in by ItemArray, so all must share a column
                    ' layout. The same account can appear once per month, e.g. three months give
                    ' up to three rows for key 10.
                    For i = 0 To months.Length - 1
                        If rows Is Nothing Then
                            rows = getBudget(glCompanyKeys, officeKeys, classKeys, departmentKeys, months(i), glBudgetKey, cashBasisLegacy, loadingBudgetYTD)
                        Else
                            dtBudget = getBudget(glCompanyKeys, officeKeys, classKeys, departmentKeys, months(i), glBudgetKey, cashBasisLegacy, loadingBudgetYTD)
                            For Each row As DataRow In dtBudget.Rows
                                rows.Rows.Add(row.ItemArray)
                            Next
                        End If
                    Next
                Case CUSTOM_COLUMN_SOURCE.CALCULATION
                    sColumns &= ", " & col.ID & " money NULL "
                    sInsertColumns &= ", " & col.ID
            End Select
            ' Every fetched row is tagged with the column ID and carries its Amount, null becoming
            ' 0.0, in a field named after that ID. Each column's rows sit together in
            ' customLayoutRows, in definition order, which the second pass depends on.
            If Not rows Is Nothing Then
                For Each dr As DataRow In rows.Rows
                    rowAO = getASObjectFromDataRow(dr, False)
                    rowAO("ID") = col.ID
                    rowAO(col.ID) = u.OverrideNull(dr("Amount"), 0.0, 2)
                    customLayoutRows.Add(rowAO)
                Next
            End If
            ' Clearing rows stops the next column from reusing this table and lets a budget
            ' column's first month start a fresh one.
            rows = Nothing
        Next

        ' A local temp table such as #Rpt lives only as long as its SQL Server session, so the
        ' connection stays open across every batch until Finally restores auto-close.
        d.AutoCloseConnection = False
        Try
        d.RemoveParameters(False)
        d.ExecNonQuery(CommandType.Text, sCreate & sColumns & ")", True)

        Dim columnsInsertedIntoDB As List(Of Long)
        Dim foundKey As Long
        For Each col As ColumnDefinition In columnDefinitions
            columnSource = CType(u.OverrideBlank(col("Source"), 4&, ""), CUSTOM_COLUMN_SOURCE)

            Select Case columnSource
                Case CUSTOM_COLUMN_SOURCE.ACTUAL, CUSTOM_COLUMN_SOURCE.BUDGET
                    ' pos counts rows consumed from the front of customLayoutRows; RemoveRange
                    ' then drops them so the next column's block starts at index 0.
                    pos = 0
                    columnsInsertedIntoDB = New List(Of Long)
                    For Each obj As ASObject In customLayoutRows
                        If col.ID = obj("ID") Then
                            firstGLAccountKey = u.OverrideBlank(obj("GLAccountKey"), 0&, "")
                            If firstColumn Then
                                ' Find returns 0, the Long default, when the key has not yet been
                                ' inserted for this column.
                                foundKey = columnsInsertedIntoDB.Find(Function(p) firstGLAccountKey = p)
                                If foundKey = 0 Then
                                    ' Example: rows for keys 10, 10 and 20 give INSERT 10, UPDATE
                                    ' 10 adding the second amount, then INSERT 20.
                                    sUpdate &= "INSERT #Rpt " & _
                                        "       (GLAccountKey, " & _
                                        "       ParentAccountKey, " & _
                                        "       DisplayOrder, " & _
                                        "       DisplayLevel, " & _
                                        "       Rollup, " & _
                                        "       EBITDAACcount, " & _
                                        "       AccountType, " & _
                                        "       MinorGroup" & sInsertColumns & ") " & _
                                        "   VALUES( " & _
                                        "       " & firstGLAccountKey & ", " & _
                                        "       " & u.OverrideBlank(obj("ParentAccountKey"), 0&, "") & ", " & _
                                        "       " & u.OverrideBlank(obj("DisplayOrder"), 0&, "") & ", " & _
                                        "       " & u.OverrideBlank(obj("DisplayLevel"), 0&, "") & ", " & _
                                        "       " & u.OverrideBlank(obj("Rollup"), 0&, "") & ", " & _
                                        "       " & u.OverrideBlank(obj("EBITDAAccount"), 0&, "") & ", " & _
                                        "       " & u.OverrideBlank(obj("AccountType"), 0&, "") & ", " & _
                                        "       " & u.OverrideBlank(obj("MinorGroup"), 0&, "")
                                    ' sInsertColumns starts with ", ", so Split yields an empty
                                    ' first element, which is skipped. Each remaining name is
                                    ' trimmed and read from obj with a 0.0 default.
                                    Dim insertColArr As String() = sInsertColumns.Split(",")
                                    For Each colName As String In insertColArr
                                        If colName.Length > 0 Then
                                            sUpdate &= ", " & u.OverrideBlank(obj(colName.Trim), 0.0, "", 2)
                                        End If
                                    Next
                                    sUpdate &= ")" & Chr(13) & Chr(10)

                                    columnsInsertedIntoDB.Add(firstGLAccountKey)
                                Else
                                    sUpdate &= "UPDATE #Rpt " & _
                                        "   SET " & col.ID & " = ISNULL(" & col.ID & ", 0) + " & u.OverrideBlank(obj(col.ID), 0.0, "", 2) & _
                                        "    WHERE  GLAccountKey = " & firstGLAccountKey & " "
                                End If
                            Else
                                ' Columns after the first add into rows by GLAccountKey. ISNULL
                                ' counts a NULL cell as 0 before adding.
                                sUpdate &= "UPDATE #Rpt " & _
                                    "   SET " & col.ID & " = ISNULL(" & col.ID & ", 0) + " & u.OverrideBlank(obj(col.ID), 0.0, "", 2) & _
                                    "    WHERE  GLAccountKey = " & firstGLAccountKey & " "
                            End If
                        Else
                            ' A row tagged with another ID ends this column's block. Clearing
                            ' firstColumn makes every later column emit only UPDATE statements.
                            firstColumn = False
                            Exit For
                        End If
                        pos += 1
                    Next

                    customLayoutRows.RemoveRange(0, pos)

                    ' Each column's statements run as one batch, and the text is then cleared for
                    ' the next column.
                    If sUpdate.Length > 0 Then
                        d.RemoveParameters(False)
                        d.ExecNonQuery(CommandType.Text, sUpdate, True)
                    End If
                    sUpdate = String.Empty
                Case CUSTOM_COLUMN_SOURCE.CALCULATION
            End Select
        Next


        If sUpdate.Length > 0 Then
            d.RemoveParameters(False)
            d.ExecNonQuery(CommandType.Text, sUpdate, True)
        End If

        ' Calculations run after all actual and budget amounts are loaded, in definition order.
        ' The Calculation text becomes the SET expression, e.g. "C1 - C2" gives UPDATE #Rpt SET C3
        ' = C1 - C2, so it can use columns filled earlier.
        For Each col As ColumnDefinition In columnDefinitions
            columnSource = CType(u.OverrideBlank(col("Source"), 4&, ""), CUSTOM_COLUMN_SOURCE)
            If columnSource = CUSTOM_COLUMN_SOURCE.CALCULATION Then
                Try
                    sUpdate = "UPDATE #Rpt SET " & col.ID & " = " & col("Calculation")
                    d.ExecNonQuery(CommandType.Text, sUpdate, True)
                Catch ex As Exception
                    ' A failing expression is reported through appendError, and the remaining
                    ' calculation columns are still attempted.
                    appendError("There was an error in the calculation for " & col.ID & ". Calculation: " & col("Calculation"), "row", "", "")
                End Try
            End If
        Next

        ' Rows come back grouped by MinorGroup and then ordered by DisplayOrder within each group.
        sUpdate = "SELECT * FROM #Rpt ORDER BY MinorGroup, DisplayOrder"
        dt = d.ExecuteDataTable(CommandType.Text, sUpdate)

        Finally
            d.AutoCloseConnection = True
        End Try

        Return dt

    End Function

End Class
End Namespace
