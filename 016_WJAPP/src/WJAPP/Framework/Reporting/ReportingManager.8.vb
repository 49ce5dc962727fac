' Builds and runs the SQL that summarises a report's temporary table #tRpt, then hands the rows
' back to the client as ASObject results. selectDynamicData reads the shared rptFields, rptGroups,
' userFields, userGroupBy and sorts state, assembles the select, group by and order by text, and
' fills the shared dt. packageResults then sends either every row or only the first page of dt,
' plus a zero-based last-page index. getTablePage serves later pages, from a DataTable cached in
' the session under tableID or by re-running the decrypted SQL, and downloadAllRows returns every
' row of a decrypted query.
Imports System.Text
Imports System.Web
Imports GALTEVIO.Framework
Imports GALTEVIO.Framework.Enumerations
Imports WJAPP.Framework.Objects
Imports com.TheSilentGroup.Fluorine
Imports nsoftware.IPWorksSSL

Namespace WJAPP.Framework.Reporting
Partial Public Class ReportingManager
    Inherits RemoteObjectHandler


#Region "Support Functions"

    ''' <summary>
    ''' Returns True only when the preference flag is 1 for the user's owner company, or for the
    ''' user's own company when there is no owner; a null flag reads as 0.
    ''' </summary>
    Private Function restrictToGLCompany(ByRef d As DAL, userKey As Long) As Boolean
        Dim sql = "Select ISNULL(RestrictToGLCompany, 0) as restrictToGLCompany "
        sql &= " from tUser u (nolock) "
        sql &= " inner join tPreference p (nolock) on p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
        sql &= " Where u.UserKey = " & userKey

        ' Clears parameters left on the shared DAL by earlier calls, because this query is plain
        ' text with the key built into it.
        d.RemoveParameters()
        Dim result = CInt(d.ExecScalar(CommandType.Text, sql))
        If result = 1 Then
            restrictToGLCompany = True
        Else
            restrictToGLCompany = False
        End If
    End Function

    ''' <summary>
    ''' Writes its result into dt, or into the error list when no column is chosen or the query
    ''' fails; #tRpt must already exist and be filled on the same connection.
    ''' </summary>
    Private Sub selectDynamicData()

        ' Holds only the option groups, so it can be reused as the leading order by columns
        ' without the display columns added to sqlGroupBy.
        Dim me_group_by As New Text.StringBuilder
        sql = New Text.StringBuilder
        sqlGroupBy = New Text.StringBuilder
        sqlOrderBy = New Text.StringBuilder
        Dim temp As ASObject


        'we need to add the necessary fields to the 
        'temp table so we can sum totals
        Dim field As String
        Dim i As Int32

        Dim ndx As Short
        Dim sort As String

        'selected calculated cols
        For Each temp In rptFields("children")
            ' Calculated fields are bracketed so that names holding spaces or symbols still parse
            ' as column names.
            field = DBSafe(temp("name"))
            If OverrideBlank(temp("calculated"), "0") = "1" Then
                'sql needs to add summation 
                If OverrideBlank(temp("dataType"), "") = "numeric" Or OverrideBlank(temp("dataType"), "") = "number" Then
                    ' Numeric calculated fields are summed under their own name; money is summed
                    ' only for display fields in the next loop.
                    If sql.Length > 0 Then
                        sql.Append(",sum([" & field & "]) as [" & field & "]")
                    Else
                        sql.Append(" sum([" & field & "]) as [" & field & "]")
                    End If
                Else
                    If sql.Length > 0 Then
                        sql.Append(",[" & field & "] as [" & field & "]")
                    Else
                        sql.Append(" [" & field & "] as [" & field & "]")
                    End If
                End If
                ' addDynamicSort is passed the same column text that was selected, so the sort can
                ' refer to it.
                addDynamicSort(temp, "[" & field & "]")
            End If
        Next

        'selected display cols
        For Each temp In rptFields("children")
            ' Calculated fields were added above, so only plain display fields are taken here, and
            ' their names go in without brackets.
            If OverrideBlank(temp("calculated"), "0") = "0" And OverrideBlank(temp("display"), "0") = "1" Then
                'sql needs to add summation 
                If OverrideBlank(temp("dataType"), "") = "money" Or OverrideBlank(temp("dataType"), "") = "numeric" Or OverrideBlank(temp("dataType"), "") = "number" Then
                    If sql.Length > 0 Then
                        sql.Append(",sum(" & temp("name") & ") as " & temp("name"))
                    Else
                        sql.Append(" sum(" & temp("name") & ") as " & temp("name"))
                    End If
                Else
                    If sql.Length > 0 Then
                        sql.Append("," & temp("name"))
                    Else
                        sql.Append(temp("name"))
                    End If
                End If
                addDynamicSort(temp, temp("name"))
            End If
        Next

        'selected group by cols by options
        For Each temp In rptGroups("children")
            ' A group column is skipped when its name followed by a comma already appears in the
            ' column list.
            If sql.ToString.Contains(temp("name") + ",") = False Then
                If sql.Length > 0 Then
                    sql.Append("," & temp("name"))
                Else
                    sql.Append(" " & temp("name"))
                End If
            End If
        Next

        'selected group by cols by user
        If userFields.Length > 0 Then
            For i = 0 To userFields.Length - 1
                ' The lookarounds match whole names only, so a user field Project is still added
                ' when ProjectNumber is already selected.
                If Not Regex.IsMatch(sql.ToString, "(?<!\w)" & Regex.Escape(userFields(i)) & "(?!\w)") Then
                    If sql.Length > 0 Then
                        sql.Append("," & userFields(i))
                    Else
                        sql.Append(" " & userFields(i))
                    End If
                End If
            Next
        End If

        ' With no column at all the statement would be "select  from #tRpt", so the method stops
        ' here with an error.
        If sql.Length = 0 Then
            appendError("You must select at least one field to show on the report.")
            Exit Sub
        End If

        sql.Append(" from #tRpt")


        ' Option groups come first in the group by, in the order they were chosen.
        For Each temp In rptGroups("children")
            If sqlGroupBy.ToString.Contains(temp("name") + ",") = False Then
                If sqlGroupBy.Length > 0 Then
                    sqlGroupBy.Append("," & temp("name"))
                    me_group_by.Append("," & temp("name"))
                Else
                    sqlGroupBy.Append(" group by " & temp("name"))
                    me_group_by.Append(" group by " & temp("name"))
                End If
            End If
        Next
        For Each temp In rptFields("children")
            ' Every displayed column that is not summed must also be grouped, or SQL Server
            ' rejects the query; these are bracketed to match calculated names.
            If OverrideBlank(temp("dataType"), "") <> "number" And OverrideBlank(temp("dataType"), "") <> "money" And OverrideBlank(temp("dataType"), "") <> "numeric" And OverrideBlank(temp("display"), "0") = "1" Then
                If sqlGroupBy.ToString.Contains("[" & temp("name") & "]") = False Then
                    If sqlGroupBy.Length > 0 Then
                        sqlGroupBy.Append(",[" & temp("name") & "]")
                    Else
                        sqlGroupBy.Append(" group by [" & temp("name") & "]")
                    End If
                End If
            End If
        Next
        If userGroupBy.Length > 0 Then
            For i = 0 To userGroupBy.Length - 1
                If Not Regex.IsMatch(sqlGroupBy.ToString, "(?<!\w)" & Regex.Escape(userGroupBy(i)) & "(?!\w)") Then
                    If sqlGroupBy.Length > 0 Then
                        sqlGroupBy.Append("," & userGroupBy(i))
                    Else
                        sqlGroupBy.Append(" group by " & userGroupBy(i))
                    End If
                Else
                    ' When ProjectNumber is already present it is appended again unless the text
                    ' ",ProjectNumber" is found, so its only occurrence leading the clause still
                    ' gets a second copy.
                    If userGroupBy(i) = "ProjectNumber" Then
                        If sqlGroupBy.ToString.IndexOf(",ProjectNumber") = -1 Then
                            sqlGroupBy.Append("," & userGroupBy(i))
                        End If
                    End If
                End If
            Next
        End If

        'here is the fun part
        ndx = 0
        sort = ""

        ' Groups lead the sort. For example " group by Client,Project" becomes " order by
        ' Client,Project", and ndx = 1 makes each later sort start with a comma.
        sort = Replace(me_group_by.ToString, " group by ", " order by ")
        If Len(sort) = 0 Then
            ' With no groups the order by keyword is written only if there are sorts to follow it.
            If sorts.Count > 0 Then
                sqlOrderBy.Append(" order by ")
            End If
        Else
            sqlOrderBy.Append(sort)
            ndx = ndx + 1
        End If


        If sorts.Count > 0 Then
            Dim sorter As DictionaryEntry
            ' Each entry's Value is raw order by text, joined after any group columns.
            For Each sorter In sorts
                If ndx = 0 Then
                    sqlOrderBy.Append(" " + sorter.Value)
                Else
                    sqlOrderBy.Append(", " + sorter.Value)
                End If
                ndx = ndx + 1
            Next
        End If

        'final sql
        Dim finalSql As String

        ' Each part carries its own keyword and leading space, so plain joining gives "select ...
        ' from #tRpt group by ... order by ...".
        finalSql = "select " & sql.ToString & sqlGroupBy.ToString & sqlOrderBy.ToString
        d.RemoveParameters()
        Try
            dt = d.ExecuteDataTable(CommandType.Text, finalSql)
        Catch e As Exception
            ' The message is HTML-encoded because it echoes the column text and the database error
            ' back to the page.
            appendError(HttpUtility.HtmlEncode("There are errors in one or more calculated fields. Please verify the calculations are correctly formatted. Request = '" & sql.ToString & "'  Error = '" & e.Message & "'"))
            Exit Sub
        End Try

        ' A negative DAL return value is also reported as a failed calculation, this time showing
        ' the whole statement.
        If d.ReturnValue < 0 Then
            appendError(HttpUtility.HtmlEncode("There are errors in one or more calculated fields. Please verify the calculations are correctly formatted. Request = '" & finalSql & "'"))
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Any error from the drop is swallowed, so this can be called whether or not #tRpt was ever
    ''' created.
    ''' </summary>
    Private Sub dropDynamicTempTable()
        Try
            d.ExecNonQuery(CommandType.Text, "drop table #tRpt")
        Catch ex As Exception
            'nothing
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Package up the response.
    ''' </summary>
    ''' <remarks> pageIndex, pageCount, tableLength, tableID, rows(array of object of data keyed as columnname = value) </remarks>
    Private Sub packageResults()
        ' A PlatPagingSize of 0 or blank turns paging off, and the whole table is sent.
        Dim pageSize As Long
        pageSize = OverrideBlank(GetAppSetting("PlatPagingSize"), 0)

        'On the server we convert all date time fields to local time which is now you know what time zone the tenant is in.
        If timeFields.Length > 0 Then
            ' timeFields is kept with a leading separator, which is cut off here before the list
            ' is converted to the user's local time.
            timeFields = timeFields.Substring(1)
            TableToLocalTime(dt, timeFields, 0, userKey)
        End If

        Dim pages As Long = 1
        If pageSize > 0 Then
            ' Gives the zero-based index of the last page. For example, 250 rows at 100 per page
            ' give floor(249/100) = 2, and 0 rows give max(0, -1) = 0.
            pages = System.Math.Max(0, System.Math.Floor(CDbl(dt.Rows.Count - 1) / CDbl(pageSize)))
        End If

        If Me.d.Populated Then
            reportCount = dt.Rows.Count
            'do we embed?
            If exportType > 0 Then
                export()
            Else
                ' Paging starts only past two pages. At 100 per page, 150 rows go out whole, while
                ' 250 rows send rows 0 to 99 and getTablePage serves the rest.
                If pageSize > 0 And dt.Rows.Count > (pageSize * 2) Then ' * 2 is so lazy
                    Dim first() As ASObject
                    'first
                    ReDim first(pageSize - 1)
                    For i = 0 To pageSize - 1
                        Dim an_obj As New ASObject
                        For z = 0 To dt.Columns.Count - 1
                            an_obj(dt.Columns(z).ColumnName) = dt.Rows(i).Item(z)
                        Next
                        first(i) = an_obj
                    Next

                    data("rows") = first

                Else
                    data("rows") = dt
                End If

                ' tableLength is the full row count even when only the first page is in rows.
                data("pageCount") = pages
                data.Add("tableLength", dt.Rows.Count)
            End If
        End If
    End Sub


    ''' <summary>
    ''' this is just a safety we check that parenthesis are added on the left and closed
    ''' </summary>
    ''' <param name="sql"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function validateParenthesis(ByVal sql As String) As Boolean
        ' A blank input counts as balanced.
        sql = OverrideBlank(sql)
        If sql.Length = 0 Then Return True
        Dim count As Integer = 0
        Dim t As String
        Dim inQuote As Boolean = False
        For i = 0 To sql.Length - 1
            t = sql.Substring(i, 1)
            ' Each apostrophe flips the quoted state, so brackets inside string literals are
            ' ignored; a doubled '' flips twice and leaves the state unchanged.
            If t = "'" Then
                inQuote = Not inQuote
            ElseIf inQuote Then
            ElseIf t = "(" Then
                count += 1
            ElseIf t = ")" Then
                count += -1
            End If
            ' A closing bracket with no matching opening one fails at once. For example, ")("
            ' returns False even though the final count is 0.
            If count < 0 Then
                Return False
            End If
        Next
        Return count = 0
    End Function

    ''' <summary>
    ''' Runs the decrypted "run" text as SQL and returns all of its rows in a single response.
    ''' </summary>
    Function downloadAllRows(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response

        Dim tableID As String = OverrideBlank(parms("run"))
        If tableID.Length = 0 Then
            appendError("No SQL Sent")
            Return setResponse()
        End If
        'decrypt request
        Dim sql As String = Decrypt(tableID)
        Me.d.RemoveParameters()
        dt = Me.d.ExecuteDataTable(CommandType.Text, sql)

        data("rows") = dt
        Return setResponse()
    End Function
    ''' <summary>
    ''' Page 0 is the page packageResults already sent, so only indexes 1 to pageCount are valid
    ''' here, and page equal to pageCount is the last one.
    ''' </summary>
    Function getTablePage(ByVal request As ASObject) As ASObject
        If initRequest(request) = False Then Return response

        Dim tableID As String = OverrideBlank(parms("tableID"))
        Dim runSQL As String = OverrideBlank(parms("run"))
        Dim page As Long = OverrideBlank(parms("page"), 0)
        Dim pageCount As Long = OverrideBlank(parms("pageCount"), 0)
        ' Reads PagingSize, not the PlatPagingSize used by packageResults, so the two must be set
        ' to the same value for the pages to line up.
        Dim pageSize As Long = OverrideBlank(GetAppSetting("PagingSize"), 100)

        'decrypt request
        Dim sql As String = Decrypt(runSQL)

        ' All checks run before returning, so every problem is reported together.
        If tableID.Length = 0 And sql.Length = 0 Then appendError("No SQL Sent")
        If page = 0 Then appendError("No Page Index Specified")
        If pageSize = 0 Then appendError("Page Size Not Set")
        If pageCount < page Then appendError("Page Index out of bounds")

        If errorsExist Then
            Return setResponse()
        Else
            Dim session_table As New DataTable
            If tableID.Length > 0 Then
                ' A table cached in the session under tableID is used instead of running the query
                ' again.
                If HttpContext.Current.Session(tableID) IsNot Nothing Then
                    session_table = CType(HttpContext.Current.Session(tableID), DataTable)
                End If
            End If

            If session_table.Rows.Count = 0 Then
                Me.d.RemoveParameters()
                session_table = Me.d.ExecuteDataTable(CommandType.Text, sql)
                ' A tableID made from the user key and the time of day is returned to the caller
                ' for later page requests.
                If tableID.Length = 0 Then tableID = userKey & Now.ToLongTimeString
            End If

            data("pageIndex") = page
            data("pageCount") = pageCount
            data("tableID") = tableID
            data("run") = runSQL


            'get relevant rows for this page
            Dim start As Long = page * pageSize
            ' A page that starts past the last row clears the cached table and returns without
            ' rows.
            If start >= session_table.Rows.Count Then
                'this should never happen
                HttpContext.Current.Session(tableID) = Nothing
                Return setResponse()
            End If

            ' For example, page 2 at 100 per page covers rows 200 to 299, or 200 to 249 when the
            ' table has 250 rows.
            Dim stop_ As Long = start + pageSize - 1
            If stop_ >= session_table.Rows.Count Then stop_ = session_table.Rows.Count - 1
            ' span is one less than the number of rows sent, and it is also the upper bound that
            ' ReDim uses for the array.
            Dim span As Long = stop_ - start

            data("pageSize") = span

            Dim rows() As ASObject
            ReDim rows(span)

            Dim ndx As Long = 0
            For i = start To stop_
                Dim newRow As New ASObject
                For z = 0 To session_table.Columns.Count - 1
                    newRow(session_table.Columns(z).ColumnName) = session_table.Rows(i).Item(z)
                Next
                rows(ndx) = newRow
                ndx += 1
            Next
            data("rows") = rows
            ' The cache entry is dropped once the last page has been served.
            If page = pageCount Then HttpContext.Current.Session(tableID) = Nothing
            setEndTime()
            Return response
        End If
    End Function

End Class
End Namespace
