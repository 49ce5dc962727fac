' Runs a listing report and shapes its rows for display. getListingData puts together a SQL
' statement from the report definition, the view and the run parameters. It adds row limits for GL
' company, assigned projects and the log view, then runs the statement and writes timing, errors
' and the SQL it ran into data. The result table dt is then post-processed: timeline cells get
' line breaks, and report type 3 goes through reformatTableData. That method turns month names and
' dates into labels and adds a numeric SortColumn, using dateReformatForSort to turn a
' culture-formatted short date into digits. The methods share class state, such as the SQL
' builders, dt, culture, timeFields and dateFields.
Imports System
Imports System.Text
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.Mail
Imports Microsoft.VisualBasic
Imports System.Diagnostics
Imports System.Collections
Imports System.Globalization
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Text.RegularExpressions
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.Framework.Platinum

    Partial Public Class ReportingManager : Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region " Declarations "

#Region " Listing declarations "
#End Region

#End Region



#Region " Listing Data "

        ''' <summary>
        ''' Builds the statement in a fixed order: report name, then restrictions, then custom
        ''' columns, then the SELECT/WHERE/FROM/GROUP BY/ORDER BY builders, then assembly,
        ''' validation and execution. It gives results only through data, dt and appended errors,
        ''' and returns early if the parentheses check fails or the API custom field limit is
        ''' exceeded.
        ''' </summary>
        Private Sub getListingData()
            Dim glJoin As String = ""
            Dim glHideFields As String = ""
            Dim glRestrict As Boolean
            Dim allowNullGLCompany As String = ""
            Dim glCompanyAccessEntity As String = ""

            'update report name
            scheduleReportName = reportID
            ' When reportID is empty, the name comes from rptDef's Name with spaces turned into
            ' underscores before u.FileSystemSafe, e.g. "Open Items" becomes "Open_Items".
            If scheduleReportName.Length = 0 Then
                scheduleReportName = u.OverrideBlank(rptDef("Name"))
                scheduleReportName = scheduleReportName.Replace(" ", "_")
                scheduleReportName = u.FileSystemSafe(scheduleReportName, "_")
            End If

            ' Starts the restriction text that the later steps extend. The project and log-view
            ' additions put " AND " in front only when text already exists, so an empty clause
            ' never begins with AND.
            restrictWhereClause = buildRestrictClause(rptDef, parms("restrictOptions"))
            ' A missing RestrictToGLCompany preference counts as 0, so the GL company restriction
            ' is applied only when the preference is set to a non-zero value.
            glRestrict = u.OverrideNull(MyBase.permissions.Pref("RestrictToGLCompany"), 0) <> 0
            If glRestrict Then
                allowNullGLCompany = u.OverrideBlank(rptView("AllowNullGLCompany"))
                glCompanyAccessEntity = u.OverrideBlank(rptView("GLCompanyAccessEntity"))
                ' Two fragments are built here. glHideFields is added to the FROM text after
                ' buildListingFrom runs, and glJoin goes into restrictWhereClause before
                ' buildListingWhere runs.
                glHideFields = getRestrictGLCompanyFromClause(hideFields, allowNullGLCompany, glCompanyAccessEntity, rptViewName)
                glJoin = getRestrictGLCompanyWhereClause(hideFields, allowNullGLCompany, glCompanyAccessEntity, rptViewName)
                restrictWhereClause &= glJoin
            End If

            ' The assigned-project filter needs all three conditions: the view holds project data,
            ' the user lacks prjAccessAny, and the run asked for assigned projects only. It keeps
            ' only projects that have a tAssignment row for userKey.
            If u.OverrideBlank(rptView("ProjectData"), False, "") Then
                If Not MyBase.hasRight("prjAccessAny", True) Then
                    If u.OverrideBlank(parms("customReportAssignedProjectOnly"), False, "") Then
                        If restrictWhereClause.Length > 0 Then restrictWhereClause &= " AND "
                        restrictWhereClause &= " ProjectKey IN (SELECT ProjectKey FROM tAssignment (nolock) Where UserKey = " & userKey.ToString() & ")"
                    End If
                End If
            End If
            ' For the vListing_Log view, one Entity value is excluded from every listing.
            If u.OverrideBlank(rptView("Name"), "") = "vListing_Log" Then
                If restrictWhereClause.Length > 0 Then restrictWhereClause &= " AND "
                restrictWhereClause &= " Entity <> 'DORLEMEX-Private' "
            End If
            getCustomFields()

            '-- ARRAY OF CUSTOM FIELDS
            For Each cField As ASObject In customFieldArr
                ' Keyed by column name, so a custom field with the same name as an earlier entry
                ' replaces it. These entries are filled before the build calls below run.
                columnInfo(cField("name")) = cField
            Next

            'OPT 20161 Start
            For Each field In rptFields("children")
                ' Only calculated columns whose dataType is "string" are changed; other calculated
                ' columns keep the type they were saved with.
                If u.OverrideBlank(field("calculated"), 0, "") = 1 And field("dataType") = "string" Then
                    'Because info was not saved when user Saved Calculated String columns, we must set it at runtime
                    field("type") = "html"
                    columnInfo(field("name")) = field
                End If
            Next
            'OPT 20161

            '-- BUILD HEAD
            buildListingSelect()
            ' The empty-select error is only appended, and building goes on, so the later steps
            ' still run with an empty SELECT.
            If sqlSelect.Length = 0 Then MyBase.appendError("You must select at least one column to display", "row", "", "")
            buildListingWhere()
            buildListingFrom()
            ' Appended after buildListingFrom so the GL company fragment follows the FROM text
            ' that was built, and comes before the WHERE text when the parts are joined.
            sqlFrom.Append(glHideFields)
            buildListingGroupBy()
            buildListingOrderBy()

            '-- FINAL SQL
            Dim sql As String = buildListingCalcAfter(sqlSelect.ToString() & sqlFrom.ToString() & sqlWhere.ToString() & sqlGroupBy.ToString()) & stripFieldSpaces(sqlOrderBy.ToString())

            'append option DOP if required
            If u.OverrideBlank(u.GetAppSetting("UseDOP"), "false").ToLower <> "true" Then
                ' Added when UseDOP is anything other than "true" (compared without case),
                ' including when the setting is missing.
                sql &= " option (maxdop 1)"
            End If

            ' The placeholder is replaced before storeRunSQL, so the stored text and the executed
            ' text both contain GETDATE().
            sql = sql.Replace("@@@GETDATE@@@", "GETDATE()")
            data("run") = storeRunSQL(sql)

            '-- VALIDATE SQL
            If Not validateParenthesis(sql) Then
                ' An unbalanced statement is never executed. data("run") has already been stored
                ' at this point, so the caller sees both the SQL and the error flag.
                data("sqlError") = True
                Return
            End If

            '-- EXECUTE GETTING DATA
            d.RemoveParameters(False)

            Try
                Debug.WriteLine(sql)

                If IsAPI Then
                    ' The limit is apiReportCFMaximum when it is positive; otherwise it is the
                    ' ApiReportCFMaximum setting, or 40 if that is blank. For example, with a
                    ' field value of 0 and no setting, 41 custom fields trigger the error.
                    If cfFieldCount() > IIf(apiReportCFMaximum > 0, apiReportCFMaximum, u.OverrideBlank(u.GetAppSetting("ApiReportCFMaximum"), 40, "")) Then
                        'OPT-20161 API Report module new max custom fields configurable flag 
                        MyBase.appendError("The Maximum number of custom fields for the API Report module has been exceeded. Please remove some custom fields from the report.", "row", "", "")
                        d.RemoveParameters(True)
                        ' Leaves before any query runs, so dt and data("sqlSec") are not set for
                        ' this run.
                        Exit Sub
                    End If
                    ' The children collection may be an ArrayList (Count) or an array (Length), so
                    ' the type is checked before the field count is logged.
                    If rptFields("children").GetType() = Type.GetType("System.Collections.ArrayList") Then
                        ApiObject.logReport(rptFields("children").count, True)
                    Else
                        ApiObject.logReport(rptFields("children").length, True)
                    End If
                End If
                Dim startTicks As Long
                startTicks = Now.Ticks

                dt = d.ExecuteDataTable(CommandType.Text, sql)

                ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds:
                ' 25,000,000 ticks gives 2.5.
                data("sqlSec") = (Now.Ticks - startTicks) / 10000000
                '-- SEND SQL IF APPROPRIATE
                If u.OverrideBlank(u.GetAppSetting("SendSQL")).ToLower = "true" Then data("rawSQL") = sql

                ' Query errors reported through d.ErrorCount do not throw. They set sqlError, and
                ' none of the row post-processing below runs.
                If d.ErrorCount > 0 Then
                    data("sqlError") = True
                    data("sqlErrorText") = d.ErrorsHTML()
                Else
                    'If any timeline fields are present, do replacement here.

                    If useTimelineFields And d.Populated Then
                        For tlSeg As Integer = 0 To arrTLSegment.Count - 1
                            ' Segment names become column names, e.g. "Q1 - 2024" becomes
                            ' "Q1___2024".
                            Dim colName As String = arrTLSegment(tlSeg).ToString().Replace(" ", "_").Replace("-", "_")
                            For rowIndex As Integer = 0 To dt.Rows.Count - 1
                                Dim tlRow As DataRow = dt.Rows(rowIndex)
                                ' Segments whose column is not in the result are skipped, and so
                                ' are null cells.
                                If tlRow.Table.Columns(colName) IsNot Nothing AndAlso Not IsDBNull(tlRow(colName)) Then
                                    ' The "|||" markers inside a timeline cell become line breaks.
                                    tlRow(colName) = Replace(u.OverrideNull(tlRow(colName)), "|||", vbCrLf)
                                End If
                            Next
                        Next
                    End If

                    ' The table is rebuilt for report type 3, except when the graph type is "Key
                    ' Metrics".
                    If u.OverrideBlank(rptDef("ReportType"), 0, "") = 3 And u.OverrideNull(rptDef("GraphType")) <> "Key Metrics" Then reformatTableData(dt)

                    ' Rows from the view with key "1100" get a separate reformat.
                    If u.OverrideBlank(rptDef("ViewKey"), "") = "1100" Then reformatReportsData(dt)

                    ' For API calls, the row count is logged in addition to the field count logged
                    ' before execution.
                    If IsAPI Then
                        'Store counts of API request?
                        If d.Populated Then ApiObject.logReport(dt.Rows.Count)
                    End If

                End If
            Catch ex As Exception
                ' Any exception during execution or post-processing is turned into sqlError plus
                ' its message, and is not rethrown.
                data("sqlError") = True
                data("sqlErrorText") = ex.Message
            End Try
        End Sub

#End Region

#Region " Pivot Data "

#Region " Pivot: Related Items by Type "

#End Region

#End Region

        ''' <summary>
        ''' Rebuilds the first two or three columns as display labels and adds an integer
        ''' SortColumn. Month names and DateTime values in column 0 or 1 become labels with a
        ''' numeric sort key. Because dtTable is ByRef, the caller's table is replaced only when the
        ''' sort condition at the end holds; otherwise it is left as it was.
        ''' </summary>
        Private Sub reformatTableData(ByRef dtTable As DataTable)
            Dim dtDateDictionary As New Generic.Dictionary(Of String, String)
            Dim dtReporting As New Generic.Dictionary(Of String, String)
            Dim dtWork As New DataTable
            Dim dtRowWork As DataRow
            Dim dtCounter As Integer = 0
            Dim dateCol As String = String.Empty

            Dim firstVal As String = String.Empty
            Dim firstCol As String = String.Empty
            Dim secondVal As String = String.Empty
            Dim secondCol As String = String.Empty
            Dim thirdVal As String = String.Empty
            Dim thirdCol As String = String.Empty
            Dim monthIndex As String = String.Empty

            Dim sortVal As String = "ASC"
            Dim sortColIndex As Integer = 0
            Dim countercol As Integer = 2
            Dim sortOrder As Integer = 99
            Dim addAdd As Boolean = False
            Dim tempDate As String = String.Empty
            Dim sortAdd As String = String.Empty
            Dim stillString As Boolean = True

            Dim groupString As String = ""
            Dim groupParameters As Boolean = False

            ' Keys are matched against DataType.Name. An empty value in a column whose type name
            ' is listed becomes 0 instead of an empty string.
            Dim aTypeColl As New Generic.Dictionary(Of String, String)
            aTypeColl.Add("Boolean", "Boolean")
            aTypeColl.Add("Decimal", "Decimal")
            aTypeColl.Add("Integer", "Integer")
            aTypeColl.Add("Int16", "Int16")
            aTypeColl.Add("Int32", "Int32")
            aTypeColl.Add("Int64", "Int64")
            aTypeColl.Add("Long", "Long")
            aTypeColl.Add("Short", "Short")
            aTypeColl.Add("Single", "Single")
            aTypeColl.Add("Double", "Double")

            Dim cultureWork As New System.Globalization.CultureInfo("en-US")
            ' Maps the lower-case English month names to two-digit numbers, e.g. "march" maps to
            ' "03". Month detection relies on this map.
            For dtCounter = 0 To 11
                dtDateDictionary.Add(cultureWork.DateTimeFormat.MonthNames(dtCounter).ToLower, (dtCounter + 1).ToString.PadLeft(2, "0"))
            Next


            'reformat with different datetime labels?
            Dim dtCulture As CultureInfo = u.ci(culture)
            Dim tmpCulture As New System.Globalization.CultureInfo(dtCulture.ToString)

            ' Filled only for cultures other than en-US. MonthNames has 13 entries with an empty
            ' last one, so the keys run from "01" to "13".
            If tmpCulture.ToString <> "en-US" Then
                For dtCounter = 0 To 12
                    If Not dtReporting.ContainsKey((dtCounter + 1).ToString.PadLeft(2, "0")) Then
                        dtReporting.Add((dtCounter + 1).ToString.PadLeft(2, "0"), tmpCulture.DateTimeFormat.MonthNames(dtCounter))
                    End If
                Next
            End If

            ' DateTime columns become String columns so that localized date labels can be stored.
            ' SortColumn is added after all the source columns.
            For Each col As DataColumn In dtTable.Columns
                If col.DataType.Name.ToString = "DateTime" Then
                    dtWork.Columns.Add(col.ColumnName, GetType(System.String), "")
                Else
                    dtWork.Columns.Add(col.ColumnName, col.DataType, "")
                End If
            Next
            dtWork.Columns.Add("SortColumn", GetType(System.Int32), "")

            'go through items
            For dtcounter = 0 To dtTable.Rows.Count - 1
                '-- BUILD SELECT STRING AS EACH ROW 
                dtRowWork = dtTable.Rows(dtcounter)
                firstVal = u.OverrideNull(dtRowWork(0).ToString, "")
                firstCol = dtTable.Columns(0).ColumnName

                secondVal = u.OverrideNull(dtRowWork(1).ToString, "")
                secondCol = dtTable.Columns(1).ColumnName

                ' countercol becomes 3 when there is a third column. Either way, it is the index
                ' of SortColumn only when the source has two or three columns.
                If dtTable.Columns.Count > 2 Then
                    thirdVal = u.OverrideNull(dtRowWork(2).ToString, "")
                    thirdCol = dtTable.Columns(2).ColumnName
                    countercol = 3
                End If

                Dim dtWorkRow As DataRow = dtWork.NewRow
                stillString = True
                Dim s As String = firstVal
                If firstVal <> "" Then
                    ' Keeps only the letters, so "2024 March" gives "March", which is then looked
                    ' up in the month map.
                    monthIndex = System.Text.RegularExpressions.Regex.Replace(firstVal, "[^a-zA-Z]", "")
                    If dtDateDictionary.ContainsKey(monthIndex.ToLower) Then
                        firstVal = monthIndex
                        ' s keeps only the first four characters, so a year is found only when the
                        ' value starts with four digits.
                        If u.OverrideBlank(s, "").Length >= 4 Then s = s.Substring(0, 4)
                        If groupParameters = True Then
                            dtWorkRow(firstCol) = dtDateDictionary(firstVal.ToLower) & " " & dtReporting(dtDateDictionary(firstVal.ToLower))
                        Else
                            ' "2024 March" gives the label "03/2024". "March 2024" has no leading
                            ' year, so it gives "03 March".
                            If System.Text.RegularExpressions.Regex.Match(s, "\d{4}").Success Then
                                dtWorkRow(firstCol) = dtDateDictionary(firstVal.ToLower) & "/" & System.Text.RegularExpressions.Regex.Match(s, "\d{4}").Value
                            Else
                                dtWorkRow(firstCol) = dtDateDictionary(firstVal.ToLower) & " " & firstVal
                            End If

                        End If

                        ' The sort key puts the year before the month, so "2024 March" sorts as
                        ' 202403. Without a year the key is just the month, e.g. 3.
                        If System.Text.RegularExpressions.Regex.Match(s, "\d{4}").Success Then
                            tempDate = System.Text.RegularExpressions.Regex.Match(s, "\d{4}").Value & dtDateDictionary(firstVal.ToLower) 'Removed the "/"
                        Else
                            tempDate = dtDateDictionary(firstVal.ToLower)
                        End If

                        sortOrder = 0
                        stillString = False
                    Else
                        ' For DateTime columns, the text from u.ToLocalDate is both the label and
                        ' the input that dateReformatForSort turns into the digit sort key.
                        If dtTable.Columns(0).DataType.Name.ToString = "DateTime" Then
                            groupString = u.ToLocalDate(firstVal, culture)
                            dtWorkRow(firstCol) = groupString
                            tempDate = dateReformatForSort(groupString)
                            sortOrder = 0
                            stillString = False
                        End If
                    End If
                Else
                    ' An empty value in a numeric-typed column becomes 0.
                    firstVal = IIf(aTypeColl.ContainsKey(dtTable.Columns(0).DataType.Name.ToString), 0, firstVal)
                End If

                ' Values that were not recognized as a month or a date are copied unchanged.
                If stillString = True Then dtWorkRow(firstCol) = firstVal 'keep formatting if something else like "–"

                'second field
                stillString = True
                ' The second column is checked the same way as the first. A match sets sortOrder
                ' to 1, so a later sort depends on sortColIndex being 1.
                If secondVal <> "" Then
                    monthIndex = System.Text.RegularExpressions.Regex.Replace(secondVal, "[^a-zA-Z]", "")
                    If dtDateDictionary.ContainsKey(monthIndex.ToLower) Then
                        secondVal = monthIndex
                        If groupParameters = True Then
                            dtWorkRow(firstCol) = dtDateDictionary(secondVal.ToLower) & " " & dtReporting(dtDateDictionary(secondVal.ToLower))
                        Else
                            dtWorkRow(firstCol) = dtDateDictionary(secondVal.ToLower) & " " & firstVal
                        End If

                        tempDate = dtDateDictionary(secondVal.ToLower)
                        sortOrder = 1
                        stillString = False
                    Else
                        If dtTable.Columns(1).DataType.Name.ToString = "DateTime" Then
                            groupString = u.ToLocalDate(secondVal, culture)
                            dtWorkRow(secondCol) = groupString
                            tempDate = dateReformatForSort(groupString)
                            sortOrder = 1
                            stillString = False
                        End If
                    End If
                Else
                    secondVal = IIf(aTypeColl.ContainsKey(dtTable.Columns(1).DataType.Name.ToString), 0, secondVal)
                End If

                If stillString = True Then dtWorkRow(secondCol) = secondVal

                ' The third column is copied as it is, and an empty numeric value becomes 0.
                If dtTable.Columns.Count > 2 Then
                    If thirdVal = "" Then
                        thirdVal = IIf(aTypeColl.ContainsKey(dtTable.Columns(2).DataType.Name.ToString), 0, thirdVal)
                    End If
                    dtWorkRow(thirdCol) = thirdVal
                End If

                dtWorkRow("SortColumn") = u.OverrideNull(tempDate, 0)
                ' Cleared for each row, so a row with no month or date does not inherit the
                ' previous row's sort key.
                tempDate = String.Empty
                dtWork.Rows.Add(dtWorkRow)
            Next

            ' When the first field's sortOrder is 0 or missing, the reorder is expected on the
            ' second column; otherwise on the first.
            If u.OverrideNull(rptFields("children")(0)("sortOrder"), 0) = 0 Then
                sortColIndex = 1
            End If

            ' sortOrder holds the value set by the last row that matched a month or date, and
            ' stays 99 when no row matched, in which case dtTable is left unchanged.
            If sortOrder = sortColIndex Then
                ' A missing sortDirection counts as 1 (ascending); any other value sorts
                ' descending.
                If u.OverrideNull(rptFields("children")(sortColIndex)("sortDirection"), 1) <> 1 Then
                    sortVal = "DESC"
                End If

                If thirdCol.Length > 0 Then
                    sortAdd = ", " & thirdCol & " ASC"
                End If

                ' The sort uses the column at countercol plus the third column ascending, e.g.
                ' "SortColumn DESC, Amount ASC". ToTable turns the sorted view into the table that
                ' is kept.
                dtTable.Clear()
                dtTable = dtWork.Copy
                dtTable.DefaultView.Sort = dtTable.Columns(countercol).ColumnName & " " & sortVal & sortAdd
                dtTable = dtTable.DefaultView.ToTable

                'reset timefields
                If InStr(timeFields, firstCol) > 0 Or InStr(timeFields, secondCol) > 0 Then timeFields = ""
                ' When a reformatted column name appears in timeFields or dateFields, that list is
                ' cleared, because those columns now hold string labels rather than dates.
                If InStr(dateFields, firstCol) > 0 Or InStr(dateFields, secondCol) > 0 Then dateFields = ""
            End If

        End Sub

        ''' <summary>
        ''' Turns a short date in the current culture into digits ordered as year, month, day. For
        ''' example, with pattern "dd/MM/yyyy", "5/3/2024" becomes "20240305".
        ''' </summary>
        Private Function dateReformatForSort(ByVal shortDate As String) As String
            Dim dtCulture As CultureInfo = u.ci(culture)
            Dim dateFormat As String = dtCulture.DateTimeFormat.ShortDatePattern
            Dim dtSeparator As String = dtCulture.DateTimeFormat.DateSeparator
            Dim dtSplit() As String = shortDate.Split(dtSeparator)
            Dim formatSplit() As String = dateFormat.ToLower.Split(dtSeparator)

            ' Only the first two segments of the lower-cased pattern are read, and each of the six
            ' blocks handles one order of d, m and y. Single-digit day and month parts are padded
            ' to two digits.
            If formatSplit(0).IndexOf("d") > -1 AndAlso formatSplit(1).IndexOf("m") > -1 Then 'd/m/y d-m-y d.m.y
                shortDate = dtSplit(2) & dtSplit(1).PadLeft(2, "0") & dtSplit(0).PadLeft(2, "0")
            End If

            If formatSplit(0).IndexOf("d") > -1 AndAlso formatSplit(1).IndexOf("y") > -1 Then  'd/y/m  d-y-m  d.y.m
                shortDate = dtSplit(1) & dtSplit(2).PadLeft(2, "0") & dtSplit(0).PadLeft(2, "0")
            End If

            If formatSplit(0).IndexOf("m") > -1 AndAlso formatSplit(1).IndexOf("d") > -1 Then  'm/d/y m-d-y m.d.y
                shortDate = dtSplit(2) & dtSplit(0).PadLeft(2, "0") & dtSplit(1).PadLeft(2, "0")
            End If

            If formatSplit(0).IndexOf("m") > -1 AndAlso formatSplit(1).IndexOf("y") > -1 Then  'm/y/d  m-y-d  m.y.d
                shortDate = dtSplit(1) & dtSplit(0).PadLeft(2, "0") & dtSplit(2).PadLeft(2, "0")
            End If

            If formatSplit(0).IndexOf("y") > -1 AndAlso formatSplit(1).IndexOf("d") > -1 Then  'y/d/m  y-d-m  y.d.m
                shortDate = dtSplit(0) & dtSplit(2).PadLeft(2, "0") & dtSplit(1).PadLeft(2, "0")
            End If

            If formatSplit(0).IndexOf("y") > -1 AndAlso formatSplit(1).IndexOf("m") > -1 Then  'y/m/d  y-m-d  y.m.d
                shortDate = dtSplit(0) & dtSplit(1).PadLeft(2, "0") & dtSplit(2).PadLeft(2, "0")
            End If

            ' Anything that is not a digit is removed. If no block matched, the separators are
            ' simply dropped and the parts keep their original order.
            Return Regex.Replace(shortDate, "[^\d]", "")   'return numbers
        End Function
    End Class
End Namespace
