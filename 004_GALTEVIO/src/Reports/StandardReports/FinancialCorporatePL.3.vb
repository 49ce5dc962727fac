' Builds the data behind a corporate profit-and-loss report and answers the report's lookup
' requests. Each public request function calls initRequest first and returns early if it fails,
' then reads its criteria from parms. The lookup functions return budget, GL account and
' one-column-per lists. getOneColumnPerData runs this same report once per selected company,
' office, class or department and merges each run's Transactions column into one response.
' addTableColumns lays out the row table that AddDataTableRows fills by walking a nested tree of
' dictionary nodes, and SetRowValue maps each node key to a column by splitting off its digits.
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Data
Imports GALTEVIO.Framework.Utility
Imports GALTEVIO.Framework.Security
Imports GrapeCity.ActiveReports.Document.Section
Imports System.Text
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Framework.Database
Imports GrapeCity.ActiveReports.Chart
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Integration.BitCreates

Namespace Reports.StandardReports
Partial Public Class FinancialCorporatePL
    Inherits StandardReportBase

#Region "Variables"
#End Region

#Region "Table Management"
    ''' <summary>
    ''' Must run before AddDataTableRows, because SetRowValue writes to columns by name and needs
    ''' them to exist. With columnHeaders the amount and percent columns come in pairs, one pair per
    ''' header; for example, three headers give Amount1, Pct1, Amount2, Pct2, Amount3 and Pct3.
    ''' Without headers a fixed layout is used: 24 amounts, 13 percents, Diff/DiffPct with no suffix
    ''' and then 1 to 12, and three totals.
    ''' </summary>
    Protected Overridable Sub addTableColumns()
        '
        ' Set up datatable
        '
        Dim columnHeaders As Array = parms.Item("columnHeaders")
        Dim c As DataColumnCollection = dv.Table.Columns
        c.Add("Tab", GetType(String))
        c.Add("Section", GetType(String))
        c.Add("Level", GetType(Integer))
        c.Add("Label", GetType(String))
        If columnHeaders IsNot Nothing Then
            ' Passes the same header array on to rpt, so its column count matches the data columns
            ' created below.
            rpt.columns = columnHeaders
            'Add the column name to the data table using the index
            For i As Integer = 0 To columnHeaders.Length - 1
                c.Add(("Amount" & (i + 1).ToString), GetType(Double))
                c.Add(("Pct" & (i + 1).ToString), GetType(Double))
            Next i
        Else
            c.Add("Amount1", GetType(Double))
            c.Add("Amount2", GetType(Double))
            c.Add("Amount3", GetType(Double))
            c.Add("Amount4", GetType(Double))
            c.Add("Amount5", GetType(Double))
            c.Add("Amount6", GetType(Double))
            c.Add("Amount7", GetType(Double))
            c.Add("Amount8", GetType(Double))
            c.Add("Amount9", GetType(Double))
            c.Add("Amount10", GetType(Double))
            c.Add("Amount11", GetType(Double))
            c.Add("Amount12", GetType(Double))
            c.Add("Amount13", GetType(Double))
            c.Add("Amount14", GetType(Double))
            c.Add("Amount15", GetType(Double))
            c.Add("Amount16", GetType(Double))
            c.Add("Amount17", GetType(Double))
            c.Add("Amount18", GetType(Double))
            c.Add("Amount19", GetType(Double))
            c.Add("Amount20", GetType(Double))
            c.Add("Amount21", GetType(Double))
            c.Add("Amount22", GetType(Double))
            c.Add("Amount23", GetType(Double))
            c.Add("Amount24", GetType(Double))
            c.Add("Pct1", GetType(Double))
            c.Add("Pct2", GetType(Double))
            c.Add("Pct3", GetType(Double))
            c.Add("Pct4", GetType(Double))
            c.Add("Pct5", GetType(Double))
            c.Add("Pct6", GetType(Double))
            c.Add("Pct7", GetType(Double))
            c.Add("Pct8", GetType(Double))
            c.Add("Pct9", GetType(Double))
            c.Add("Pct10", GetType(Double))
            c.Add("Pct11", GetType(Double))
            c.Add("Pct12", GetType(Double))
            c.Add("Pct13", GetType(Double))
            c.Add("Diff", GetType(Double))
            c.Add("DiffPct", GetType(Double))
            c.Add("Diff1", GetType(Double))
            c.Add("DiffPct1", GetType(Double))
            c.Add("Diff2", GetType(Double))
            c.Add("DiffPct2", GetType(Double))
            c.Add("Diff3", GetType(Double))
            c.Add("DiffPct3", GetType(Double))
            c.Add("Diff4", GetType(Double))
            c.Add("DiffPct4", GetType(Double))
            c.Add("Diff5", GetType(Double))
            c.Add("DiffPct5", GetType(Double))
            c.Add("Diff6", GetType(Double))
            c.Add("DiffPct6", GetType(Double))
            c.Add("Diff7", GetType(Double))
            c.Add("DiffPct7", GetType(Double))
            c.Add("Diff8", GetType(Double))
            c.Add("DiffPct8", GetType(Double))
            c.Add("Diff9", GetType(Double))
            c.Add("DiffPct9", GetType(Double))
            c.Add("Diff10", GetType(Double))
            c.Add("DiffPct10", GetType(Double))
            c.Add("Diff11", GetType(Double))
            c.Add("DiffPct11", GetType(Double))
            c.Add("Diff12", GetType(Double))
            c.Add("DiffPct12", GetType(Double))
            c.Add("TotalAmt", GetType(Double))
            c.Add("TotalBgt", GetType(Double))
            c.Add("TotalDiff", GetType(Double))
        End If
        ' Bold and Border are added in both layouts, so the row formatting flags are always
        ' available whichever branch ran.
        c.Add("Bold", GetType(Integer))
        c.Add("Border", GetType(Integer))
        c = Nothing
    End Sub

    ''' <summary>
    ''' Writes one row for obj and then, depending on the flags, one row for each descendant at
    ''' Level + 1. The parent's row is added before any child row, so the table holds the tree in
    ''' depth-first order with Tab and Section copied down unchanged. A Nothing node, or a failed
    ''' AddNew, adds nothing and stops that branch.
    ''' </summary>
    Private Sub AddDataTableRows(ByVal Tab As String, ByVal Section As String, ByVal obj As Object, ByVal Level As Integer)
        If obj Is Nothing Then Return

        Dim i As Long = 0
        Dim row As DataRowView
        Dim item As DictionaryEntry
        Dim recurse As Boolean = True
        Dim columnHeaders As Array = parms.Item("columnHeaders")

        row = dv.AddNew   'add row to the table
        If row Is Nothing Then Return

        row.Item("Tab") = Tab
        row.Item("Section") = Section
        row.Item("Level") = Level

        ' Without subtotal summing, a node that has a category and a non-blank amount1 appears as
        ' a single bordered row, and its children are not expanded.
        If Not sumSubTotals Then
            If OverrideBlank(obj("category"), False, "") Then
                If OverrideBlank(obj("amount1")).Length > 0 Then
                    recurse = False
                    row("Border") = 1
                End If
            End If
        Else
            ' With subtotal summing, a parent node's own amounts and percents are overwritten with
            ' its parentTotal and parentPct values before the row is filled. In this branch, Diff
            ' and Diff2 are the only difference pairs that get replaced.
            If OverrideBlank(obj("parent"), False, "") Then
                If columnHeaders IsNot Nothing Then
                    rpt.columns = columnHeaders
                    ' Copies one amount and percent pair per header, so with two headers only
                    ' amount1, pct1, amount2 and pct2 are replaced.
                    For i = 0 To columnHeaders.Length - 1
                        obj("amount" & (i + 1).ToString) = obj("parentTotal" & (i + 1).ToString)
                        obj("pct" & (i + 1).ToString) = obj("parentPct" & (i + 1).ToString)
                    Next i
                Else
                    obj("amount1") = obj("parentTotal1")
                    obj("pct1") = obj("parentPct1")
                    obj("amount2") = obj("parentTotal2")
                    obj("pct2") = obj("parentPct2")
                    obj("amount3") = obj("parentTotal3")
                    obj("pct3") = obj("parentPct3")
                    obj("amount4") = obj("parentTotal4")
                    obj("pct4") = obj("parentPct4")
                    obj("amount5") = obj("parentTotal5")
                    obj("pct5") = obj("parentPct5")
                    obj("amount6") = obj("parentTotal6")
                    obj("pct6") = obj("parentPct6")
                    obj("amount7") = obj("parentTotal7")
                    obj("pct7") = obj("parentPct7")
                    obj("amount8") = obj("parentTotal8")
                    obj("pct8") = obj("parentPct8")
                    obj("amount9") = obj("parentTotal9")
                    obj("pct9") = obj("parentPct9")
                    obj("amount10") = obj("parentTotal10")
                    obj("pct10") = obj("parentPct10")
                    obj("amount11") = obj("parentTotal11")
                    obj("pct11") = obj("parentPct11")
                    obj("amount12") = obj("parentTotal12")
                    obj("pct12") = obj("parentPct12")
                    obj("amount13") = obj("parentTotal13")
                    obj("pct13") = obj("parentPct13")
                End If
                obj("diff") = obj("parentDiff")
                obj("diffPct") = obj("parentDiffPct")
                obj("diff2") = obj("parentDiff2")
                obj("diffPct2") = obj("parentDiffPct2")
            End If
        End If

        ' A collapsed node still gets its own row filled, but its children are skipped, so its
        ' subtree does not appear.
        If OverrideBlank(obj("collapsed"), False, "") Then
            recurse = False
        End If
        'add datavalues to collections and create new row for each object in the array
        For Each item In CType(obj, Collections.IEnumerable)
            'recurse through array
            If item.Key = "children" And recurse Then
                ' Each child is added in array order before the enumeration continues, so the
                ' child rows follow the parent row. When recursion is off, the "children" entry
                ' falls through to SetRowValue, which matches no column and so ignores it.
                If obj("children") IsNot Nothing Then
                    For i = 0 To obj("children").Length - 1
                        AddDataTableRows(Tab, Section, obj("children")(i), Level + 1)
                    Next i
                End If
            Else
                SetRowValue(row, item)
            End If
        Next

        Return
    End Sub

#End Region


    ''' <summary>
    ''' Adds one to the column set's run count, treating NULL as 0, and stamps the last run time in
    ''' UTC. Any exception is caught and only printed to debug output, so a failed update does not
    ''' stop the caller.
    ''' </summary>
    Private Sub updateColSetReportStats(ByVal ColumnSetKey As Long)
        Dim sb As New StringBuilder
        Try
            d.ExecNonQuery(CommandType.Text, "UPDATE tColumnSet SET RunCnt = ISNULL(RunCnt, 0) + 1, DateLastRun = GETUTCDATE() WHERE ColumnSetKey = '" & ColumnSetKey & "'", True)
        Catch ex As Exception
            Debug.Print(ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Turns one node entry into a column value. The key is split into its digit characters, which
    ''' form the index, and all other characters, which form the name. For example, "amount12"
    ''' becomes "amount" and "12", which writes Amount12; "diffPct2" writes DiffPct2; and "diff" has
    ''' an empty index and writes Diff. Keys that match no case are ignored, and blank values are
    ''' skipped, so the column keeps whatever it already held.
    ''' </summary>
    Protected Overridable Sub SetRowValue(ByRef row As DataRowView, ByVal item As DictionaryEntry)
        'don't add empty or null values
        If OverrideBlank(item.Value).Length = 0 Then Exit Sub

        Dim strItem As String = ""
        Dim index As String = ""
        Dim char_item As String

        ' Digits are collected from anywhere in the key, not only from the end, so every digit in
        ' the key ends up in the index.
        For i As Integer = 0 To item.Key.ToString.Length - 1
            char_item = item.Key.ToString.Substring(i, 1)
            If IsNumeric(char_item) Then
                index = index & char_item
            Else
                strItem = strItem & char_item
            End If
        Next i

        Select Case strItem
            Case "label"
                row("Label") = OverrideBlank(item.Value)
            Case "amount"
                row("Amount" & index) = OverrideBlank(item.Value, 0.0, "", 2)
            Case "pct"
                row("Pct" & index) = OverrideBlank(item.Value, 0.0, "", 2)
            Case "diff"
                row("Diff" & index) = OverrideBlank(item.Value, 0.0, "", 2)
            Case "diffPct"
                row("DiffPct" & index) = OverrideBlank(item.Value, 0.0, "", 2)
            Case "totalAmt"
                row("TotalAmt") = OverrideBlank(item.Value, 0.0, "", 2)
            Case "totalBgt"
                row("TotalBgt") = OverrideBlank(item.Value, 0.0, "", 2)
            Case "totalDiff"
                row("TotalDiff") = OverrideBlank(item.Value, 0.0, "", 2)
            Case "bold"
                row("Bold") = OverrideBlank(item.Value, 0L, "")
            Case "border"
                row("Border") = OverrideBlank(item.Value, 0L, "")
        End Select

    End Sub

#Region "DropDown Data Requests"

    'Get the list of budgets
    Public Function getBudgetList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        d.RemoveParameters()
        d.AddParameter("@CompanyKey", companyKey)
        ' Passing 1 for ActiveOnly limits the list to active budgets.
        d.AddParameter("@ActiveOnly", 1L)
        dt = d.ExecuteDataTable("sptGLBudgetGetList")

        ' The tGLBudget table is added only when the procedure returned rows, so an empty result
        ' leaves no table in the response.
        If d.Populated Then
            addTable(dt, "tGLBudget")
        End If

        Return response
    End Function

    ' Get gl account list for a given company
    Public Function getGLAccounts(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim gl As New GLProfitAndLoss
        Dim useCashBasis As Short = OverrideBlank(parms.Item("UseCashBasisAccountType"), 0L, "")  'the incoming paramater is getting sent as Int16 from the report, but an Int32 on other reports.

        addTable(gl.getGLAccountsList(companyKey, useCashBasis), "tGLAccount")

        'allow for empty column sets because for reports base on live transactions, a column set may not currently exist.
        Dim ColumnSet As Long = OverrideBlank(parms.Item("ColumnSetKey"), 0L, "")
        ' A column set key of 0 or less means there is no column set, so numColumns is left out of
        ' the response and only the account list is returned.
        If ColumnSet > 0 Then
            Dim numColumns As Integer = columnCount(ColumnSet)
            If numColumns > 0 Then
                response.Item("numColumns") = numColumns
            End If
        End If

        Return setResponse()
    End Function

    Public Function getOneColumnPerList(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        Dim OneColumnPer As Integer = OverrideBlank(parms.Item("OneColumnPer"), 0L, "")

        dt = getOneColumnPerList(OneColumnPer)
        addTable(dt, "OneColumnPerList")

        Return setResponse()
    End Function

    ''' <summary>
    ''' Maps the one-column-per choice to a list name for spInitLoad and to the column that holds
    ''' each entry's name. An unmatched choice leaves both strings empty.
    ''' </summary>
    Private Function getOneColumnPerList(ByVal OneColumnPer As Integer) As DataTable
        Dim includeInactive As Boolean = OverrideBlank(f.GetPreference(companyKey, "ShowInactiveInCriteria"), False, "")
        Dim tableName As String = ""
        Dim nameField As String = ""
        Select Case OneColumnPer
            Case OneColumnPerType.COMPANY
                tableName = "tGLCompany"
                nameField = "GLCompanyName"
            Case OneColumnPerType.OFFICE
                tableName = "tOffice"
                nameField = "OfficeName"
            Case OneColumnPerType.GL_CLASS
                tableName = "tClass"
                nameField = "ClassName"
            Case OneColumnPerType.DEPARTMENT
                tableName = "tDepartment"
                nameField = "DepartmentName"
        End Select

        d.RemoveParameters()
        d.AddParameter("@List", tableName)
        d.AddParameter("@CheckTime", DBNull.Value)
        d.AddParameter("@CompanyKey", companyKey)
        d.AddParameter("@UserKey", userKey)
        dt = d.ExecuteDataTable("spInitLoad")

        ' When rows come back, each row's name is copied into a new Label column. The rows are
        ' then filtered to Active = 1 unless the ShowInactiveInCriteria preference is set, and
        ' sorted by name. ToTable returns a new table holding only the filtered, sorted rows. When
        ' nothing comes back, the table is returned unchanged, without a Label column.
        If d.Populated Then

            ' add label field to satisfy WJFramework, which expects all avail lists to have a "Label" field
            dt.Columns.Add("Label", GetType(String))
            For Each r As DataRow In dt.Rows
                r("Label") = r(nameField)
            Next

            dv = dt.DefaultView
            If Not includeInactive Then
                dv.RowFilter = "Active = 1"
            End If
            dv.Sort = nameField
            Return dv.ToTable
        Else
            Return dt
        End If
    End Function

#End Region

#Region "Report Data Requests"


    ''' <summary>
    ''' Runs getData on a separate FinancialCorporatePL instance once for each selected list entry.
    ''' The entry's position becomes its column number, so entry 0 fills Transactions1 and entry 1
    ''' fills Transactions2. For example, with three entries where the second has no transactions,
    ''' hideColumns becomes [2] and data receives Transactions1 and Transactions3.
    ''' </summary>
    Public Function getOneColumnPerData(ByVal request As ASObject) As ASObject
        If Not initRequest(request) Then Return response

        '
        ' Get combined report of all the CompanyKeys selected in the
        ' OneColumnPerList report parameter object array.
        '
        Dim OneColumnPer As FinancialCorporatePL.OneColumnPerType = OverrideBlank(parms.Item("OneColumnPer"), OneColumnPerType.COMPANY, "")
        Dim list As Array = parms.Item("OneColumnPerList")
        Dim reportRequest As RemoteObjectRequest = New RemoteObjectRequest(request)

        Dim portionReport As FinancialCorporatePL = New FinancialCorporatePL()
        Dim key As Long
        Dim portionRequest As ASObject

        Dim paramName As String = ""
        Dim portionResponse As ASObject
        Dim transObject As Object
        Dim hideColumns As New ArrayList
        ' An empty list runs no iterations and returns an empty hideColumns array. The same
        ' reportRequest object is reused for every entry, with the key and column number added
        ' again on each pass.
        For index As Short = 0 To CShort(list.Length - 1)
            ' Get the CompanyKey from the selected item.
            portionRequest = CType(list(index), ASObject)
            ' A Nothing entry is skipped, so its column number is neither filled nor hidden.
            If portionRequest IsNot Nothing Then
                key = OverrideBlank(portionRequest.Item("Key"), 0L, "")

                ' Set request object to report for a single company.
                Select Case OneColumnPer
                    Case OneColumnPerType.COMPANY
                        paramName = "GLCompanyKeys"
                    Case OneColumnPerType.OFFICE
                        paramName = "OfficeKeys"
                    Case OneColumnPerType.GL_CLASS
                        paramName = "ClassKeys"
                    Case OneColumnPerType.DEPARTMENT
                        paramName = "DepartmentKeys"
                End Select
                reportRequest.addParam(paramName, key.ToString())

                ' include the column number in the reportParameters so the correct column 
                ' can be used in the combined report
                reportRequest.addParam("columnNumber", index)
                ' includeTranCount is requested so that the portion response carries a TranCount
                ' value for this column, which decides below whether the column is hidden.
                reportRequest.addParam("includeTranCount", True)

                ' Get report data for that portion of the combined report.
                portionResponse = portionReport.getData(reportRequest)
                If portionResponse IsNot Nothing Then

                    ' hide column?
                    If OverrideBlank(portionResponse.Item("TranCount" + (index + 1).ToString), 0L, "") = 0 Then
                        hideColumns.Add(index + 1)      'no values for column
                    Else
                        ' Add column data to report object.
                        If portionResponse.Item("data") IsNot Nothing Then
                            '
                            ' While the data object contains objects with overlapping keys,
                            ' as here all the column data contain as "Column1" key,
                            ' currently Flourine is only sending the last object it can
                            ' serialize.
                            '
                            transObject = portionResponse.Item("data")("Transactions" + (index + 1).ToString)
                            ' Only this entry's own Transactions key is copied from the portion
                            ' response into the combined data, so each run contributes exactly one
                            ' column.
                            If transObject IsNot Nothing Then
                                data("Transactions" + (index + 1).ToString) = transObject
                            End If
                        End If
                    End If
                End If
            End If
        Next index

        ' The client gets the 1-based numbers of the columns with no transactions.
        response.Item("hideColumns") = hideColumns.ToArray()

        Return setResponse()
    End Function
    '
#End Region ' Report Data Requests

End Class
End Namespace
