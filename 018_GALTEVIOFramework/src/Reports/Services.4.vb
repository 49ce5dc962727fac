' Builds, runs and exports user-defined reports over a per-connection temp table #tRpt, and loads
' and saves report definitions and conditions. updateDynamicCustomFields fills each CF_ column of
' #tRpt from the custom field tables, and selectDynamicData then turns the rptFields and rptGroups
' XML into one aggregated SELECT. That SELECT puts its result in the dt field and in data, and
' calls export when exportType is above zero. export hands dt to a ReportRunManager to produce CSV
' text, a CSV file, an Excel file or a PDF, and writes the file names and links into response. The
' methods share the db connection, the sql builders, dt, data, response and the errorsExist flag
' set through appendError, so #tRpt must exist and be filled before the select runs.
#Region "Imports"
Imports System.Collections.Generic
Imports System.Web
Imports System.IO
Imports System.Text
Imports System.Reflection
Imports System.Xml
Imports GALTEVIO.Framework.Reports
Imports EWSoftware.PDI
Imports System.Xml.XPath
Imports System.Threading
Imports System.Globalization
Imports nsoftware.InPayWeb
Imports nsoftware.IPWorksSSL
Imports nsoftware.IPWorksWeb
Imports System.ComponentModel
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports Google.GData.Client
Imports Google.GData.Extensions
Imports Google.GData.Calendar
Imports DDay.iCal
Imports ITHit.WebDAV.Client
Imports ITHit.WebDAV.Client.Exceptions
Imports Image = System.Drawing.Image
Imports System.Drawing
Imports System.Drawing.Imaging
Imports GALTEVIO.Framework.Security
Imports System.DirectoryServices
Imports System.Linq
Imports System.Text.RegularExpressions
Imports log4net
Imports log4net.Util.TypeConverters
Imports System.Net.Mail
Imports com.TheSilentGroup.Fluorine


#End Region

Namespace Reports
    Partial Public Class Services : Inherits RemoteObjectHandler
#Region "Fields"

#Region "FieldsGeneralInfo"

#End Region

#Region "FieldsLogInfo"

#End Region

#Region "FieldsReportRunInfo"

        'user defined report info

        'Post Field, Out, Assembly, and Conditions info

        'Results from query

        'Custom Fields


#End Region

#Region "FieldsProject"
#End Region

#Region "FieldsReportFormat"
#End Region

#End Region


#Region "DynamicReports"

        ''' <summary>
        ''' Runs one UPDATE per CF_Entities key, setting the #tRpt column named by that key to the
        ''' matching tFieldValue.FieldValue for each row. A failure on one column is recorded in
        ''' calcWarnings and the loop moves on to the next column.
        ''' </summary>
        Private Sub updateDynamicCustomFields()
            Dim col As DictionaryEntry
            Dim s As String = String.Empty
            Dim selectCol As DictionaryEntry
            Dim CFTable As String = String.Empty
            Dim CFEntity As String = String.Empty
            Dim sql As New System.Text.StringBuilder

            ' Creates the warnings list only if it is missing, so the Catch below can always Add
            ' to it and warnings already present are kept.
            If Not response.ContainsKey("calcWarnings") Then response.Item("calcWarnings") = New ArrayList


            For Each col In CF_Entities
                Try
                    ' The scalar subquery is correlated to each #tRpt row: a row with no matching
                    ' value gets NULL, and more than one match makes SQL Server raise an error,
                    ' which lands in the Catch.
                    sql.Append("update #tRpt set #tRpt.[" & col.Key & "] = (")
                    sql.Append("SELECT tFieldValue.FieldValue FROM tFieldValue RIGHT OUTER JOIN tFieldDef")
                    sql.Append(" INNER JOIN tFieldSetField  ON tFieldDef.FieldDefKey = tFieldSetField.FieldDefKey")
                    sql.Append(" RIGHT OUTER JOIN tFieldSet")
                    sql.Append(" INNER JOIN tObjectFieldSet ON tFieldSet.FieldSetKey = tObjectFieldSet.FieldSetKey")
                    sql.Append(" ON tFieldSetField.FieldSetKey = tFieldSet.FieldSetKey")
                    sql.Append(" ON tFieldValue.ObjectFieldSetKey = tObjectFieldSet.ObjectFieldSetKey AND")
                    sql.Append(" tFieldValue.FieldDefKey = tFieldDef.FieldDefKey")
                    sql.Append(" WHERE tFieldDef.OwnerEntityKey = " & companyKey.ToString)
                    ' Default split of the key: Mid from position 4 drops the three-character
                    ' "CF_" prefix, so "CF_Color" gives field "Color" under dfltCFEntity.
                    s = Mid(col.Key, 4)
                    CFEntity = dfltCFEntity

                    ' Each Dynamic_EntityFlds value is read as "entity|tag", and the first tag
                    ' whose "CF_<tag>_" prefix starts the key overrides the default. For example,
                    ' "Project|Prj" gives the prefix "CF_Prj_", so "CF_Prj_Budget" becomes field
                    ' "Budget" of entity "Project". A value with no "|" throws and becomes a
                    ' warning.
                    For Each selectCol In Dynamic_EntityFlds
                        CFTable = "CF_" & selectCol.Value.Split("|")(1).ToString + "_"
                        If col.Key.ToString.StartsWith(CFTable) Then
                            s = col.Key.ToString.Substring(CFTable.Length)
                            CFEntity = selectCol.Value.Split("|")(0).ToString
                            Exit For
                        End If
                    Next
                    ' #tRpt must carry a column named <entity>_CustomFieldKey for the chosen
                    ' entity, or this statement fails for that key.
                    sql.Append("   AND tFieldValue.ObjectFieldSetKey = #tRpt." & CFEntity & "_CustomFieldKey")
                    ' Single quotes are doubled so names containing apostrophes stay inside the
                    ' literal. A Nothing entity becomes an empty string.
                    sql.Append("   AND tFieldDef.AssociatedEntity = '" & If(CFEntity, "").Replace("'", "''") & "'")
                    sql.Append("   AND tFieldDef.FieldName = '" & s.Replace("'", "''") & "')")
                    db.ExecNonQuery(CommandType.Text, sql.ToString, False)
                    ' The builder is cleared after every statement, and in the Catch as well, so a
                    ' half-built statement never prefixes the next column's UPDATE.
                    sql.Length = 0
                    s = String.Empty
                Catch ex As Exception
                    sql.Length = 0
                    response.Item("calcWarnings").Add("There was an error updating '" + col.Key + "'. " + ex.Message.Replace(System.Environment.NewLine, " "))
                End Try
            Next

        End Sub

#Region "SelectDynamicData"

        ''' <summary>
        ''' Whole-word test: the name must not touch a letter, digit or underscore on either side.
        ''' "ProjectNumber" matches inside "[ProjectNumber]" but not inside "ProjectNumberX".
        ''' Regex.Escape makes any metacharacters in the name literal.
        ''' </summary>
        Private Function containsColumnName(ByVal text As String, ByVal name As String) As Boolean
            Return Regex.IsMatch(text, "(?<!\w)" & Regex.Escape(name) & "(?!\w)")
        End Function

        ''' <summary>
        ''' Assembles the select list in five passes: calculated fields, calculated groups,
        ''' displayed plain fields, remaining groups and CF_ fields, then user fields. Next come
        ''' GROUP BY and ORDER BY, and the statement is run against #tRpt.
        ''' </summary>
        Private Sub selectDynamicData()
            Dim selectSql As String
            Dim groupByClause As New System.Text.StringBuilder
            Dim fieldName As String
            Dim node As XmlNode

            Dim columnHash As New Hashtable
            Dim groupByHash As New Hashtable

            ' These builders are shared fields, reset here so text from an earlier run never leaks
            ' into this query.
            sql = New System.Text.StringBuilder
            sqlGroupBy = New System.Text.StringBuilder
            sqlOrderBy = New System.Text.StringBuilder
            Dim temp As Integer
            'Grab calculated fields
            For Each node In rptFields.SelectNodes("field")
                fieldName = DBSafe(XMLGetAttrValue(node, "name"))
                If OverrideBlank(XMLGetAttrValue(node, "calculated"), "0") = "1" And Left(fieldName, 3) <> "CF_" Then
                    If OverrideBlank(XMLGetAttrValue(node, "dataType"), "") = "numeric" Or OverrideBlank(XMLGetAttrValue(node, "dataType"), "") = "number" Then
                        If sql.Length > 0 Then sql.Append(",sum([" & fieldName & "]) as [" & fieldName & "]") Else sql.Append(" sum([" & fieldName & "]) as [" & fieldName & "]")
                    Else
                        If sql.Length > 0 Then sql.Append(",[" & fieldName & "] as [" & fieldName & "]") Else sql.Append(" [" & fieldName & "] as [" & fieldName & "]")
                    End If
                    addDynamicSort(node, "[" & fieldName & "]")
                    columnHash(fieldName) = fieldName
                End If
            Next

            ' Pass 2 does the same for calculated group nodes. columnHash records each name so
            ' pass 4 does not select it a second time.
            For Each node In rptGroups.SelectNodes("group")
                fieldName = DBSafe(XMLGetAttrValue(node, "name"))
                If OverrideBlank(XMLGetAttrValue(node, "calculated"), "0") = "1" And Left(fieldName, 3) <> "CF_" Then
                    If OverrideBlank(XMLGetAttrValue(node, "dataType"), "") = "numeric" Or OverrideBlank(XMLGetAttrValue(node, "dataType"), "") = "number" Then
                        If sql.Length > 0 Then sql.Append(",sum([" & fieldName & "]) as [" & fieldName & "]") Else sql.Append(" sum([" & fieldName & "]) as [" & fieldName & "]")
                    Else
                        If sql.Length > 0 Then sql.Append(",[" & fieldName & "] as [" & fieldName & "]") Else sql.Append(" [" & fieldName & "] as [" & fieldName & "]")
                    End If
                    addDynamicSort(node, "[" & fieldName & "]")
                    columnHash(fieldName) = fieldName
                End If
            Next

            ' Pass 3 covers displayed, non-calculated, non-CF fields, unbracketed. "money",
            ' "numeric" and "number" are summed, and other types are selected as they are.
            For Each node In rptFields.SelectNodes("field")
                fieldName = DBSafe(XMLGetAttrValue(node, "name"))
                If OverrideBlank(XMLGetAttrValue(node, "calculated"), "0") = "0" And _
                OverrideBlank(XMLGetAttrValue(node, "display"), "0") = "1" And _
                Left(fieldName, 3) <> "CF_" Then
                    If OverrideBlank(XMLGetAttrValue(node, "dataType"), "") = "money" Or OverrideBlank(XMLGetAttrValue(node, "dataType"), "") = "numeric" Or OverrideBlank(XMLGetAttrValue(node, "dataType"), "") = "number" Then
                        If sql.Length > 0 Then sql.Append(",sum(" & fieldName & ") as " & fieldName) Else sql.Append(" sum(" & fieldName & ") as " & fieldName)
                    Else
                        If sql.Length > 0 Then sql.Append("," & fieldName) Else sql.Append(fieldName)
                    End If
                    addDynamicSort(node, fieldName)
                    columnHash(fieldName) = fieldName
                End If
            Next
            ' Pass 4 adds every group column not already selected, so each GROUP BY column also
            ' appears in the output.
            For Each node In rptGroups.SelectNodes("group")
                fieldName = DBSafe(XMLGetAttrValue(node, "name"))
                If Not columnHash.ContainsKey(fieldName) Then
                    If sql.Length > 0 Then sql.Append("," & fieldName) Else sql.Append(" " & fieldName)
                End If
            Next
            ' Dynamic Custom Field Values
            For Each node In rptFields.SelectNodes("field")
                fieldName = DBSafe(XMLGetAttrValue(node, "name"))
                If Left(fieldName, 3) = "CF_" Then
                    If CF_Entities.ContainsKey(fieldName) Then
                        If CF_Entities.Item(fieldName) = 0 Or CF_Entities.Item(fieldName) = 1 Then
                            If OverrideBlank(XMLGetAttrValue(node, "dataType"), "") = "money" Or OverrideBlank(XMLGetAttrValue(node, "dataType"), "") = "numeric" Or OverrideBlank(XMLGetAttrValue(node, "dataType"), "") = "number" Then
                                If sql.Length > 0 Then sql.Append(",sum(" & fieldName & ") as " & fieldName) Else sql.Append(" sum(" & fieldName & ") as " & fieldName)
                            Else
                                If sql.Length > 0 Then sql.Append("," & fieldName) Else sql.Append(fieldName)
                            End If
                            addDynamicSort(node, fieldName)
                        End If
                    End If
                End If
            Next
            ' Extra user fields are appended unless the select text already holds them as a whole
            ' word.
            If userFields.Length > 0 Then
                For temp = 0 To userFields.Length - 1
                    If Not containsColumnName(sql.ToString, userFields(temp)) Then
                        If sql.Length > 0 Then sql.Append("," & userFields(temp)) Else sql.Append(" " & userFields(temp))
                    End If
                Next
            End If

            ' Stops before any SQL runs when nothing at all was selected.
            If sql.Length = 0 Then
                appendError("You must select at least one field to show on the report.", "row") : Exit Sub
            End If

            sql.Append(" from #tRpt")

            ' Groups go into GROUP BY first, in XML order, and groupByClause keeps that same list
            ' so it can be reused for ORDER BY.
            For Each node In rptGroups.SelectNodes("group")
                fieldName = DBSafe(XMLGetAttrValue(node, "name"))
                If Not groupByHash.ContainsKey(fieldName) Then
                    If sqlGroupBy.Length > 0 Then
                        sqlGroupBy.Append("," & fieldName)
                        groupByClause.Append("," & fieldName)
                    Else
                        sqlGroupBy.Append(" group by " & fieldName)
                        groupByClause.Append(" group by " & fieldName)
                    End If
                    groupByHash.Add(fieldName, fieldName)
                End If
            Next
            ' Unaggregated columns must be grouped. And binds tighter than Or here, so the test
            ' reads (non-numeric and displayed) Or CF_. That means every CF_ field is grouped,
            ' even a summed numeric one.
            For Each node In rptFields.SelectNodes("field")
                fieldName = DBSafe(XMLGetAttrValue(node, "name"))
                If Not groupByHash.ContainsKey(fieldName) Then
                    If OverrideBlank(XMLGetAttrValue(node, "dataType"), "") <> "number" And OverrideBlank(XMLGetAttrValue(node, "dataType"), "") <> "money" And OverrideBlank(XMLGetAttrValue(node, "dataType"), "") <> "numeric" And _
                    OverrideBlank(XMLGetAttrValue(node, "display"), "0") = "1" Or _
                    Left(fieldName, 3) = "CF_" Then

                        'Need to make sure we don't add a field we have already added, but is in the select statement as 
                        'fieldname as displayname
                        If sqlGroupBy.ToString.Contains("[" & fieldName & "]") = False Then
                            If sqlGroupBy.Length > 0 Then
                                sqlGroupBy.Append(",[" & fieldName & "]")
                            Else
                                sqlGroupBy.Append(" group by [" & fieldName & "]")
                            End If
                        End If
                        ' The ContainsKey check above guarantees this Add never meets a duplicate,
                        ' so a repeated field name is simply skipped.
                        groupByHash.Add(fieldName, fieldName)
                    End If
                End If
            Next

            ' User group-by columns are appended unless they already appear as a whole word in the
            ' clause.
            If userGroupBy.Length > 0 Then
                For temp = 0 To userGroupBy.Length - 1
                    If Not containsColumnName(sqlGroupBy.ToString, userGroupBy(temp)) Then
                        If sqlGroupBy.Length > 0 Then sqlGroupBy.Append("," & userGroupBy(temp)) Else sqlGroupBy.Append(" group by " & userGroupBy(temp))
                    Else
                        If userGroupBy(temp) = "ProjectNumber" Then
                            'this is double check purpose in case the project number is inside double brackets
                            If sqlGroupBy.ToString.IndexOf("ProjectNumber") = -1 Then
                                sqlGroupBy.Append("," & userGroupBy(temp))
                            End If
                        End If
                    End If
                Next
            End If

            'sort the fields
            Dim x As Short = 0
            Dim sval As String = ""
            ' ORDER BY starts from the group list by swapping " group by " for " order by ", and
            ' the sorts collected by addDynamicSort follow it. x counts the terms so only the
            ' first has no comma. With groups Region and Office and one sort S, the result is "
            ' order by Region,Office, S".
            sval = Replace(groupByClause.ToString(), " group by ", " order by ")
            If Len(sval) = 0 Then
                If sorts.Count > 0 Then sqlOrderBy.Append(" order by ")
            Else
                sqlOrderBy.Append(sval)
                x += 1
            End If
            If sorts.Count > 0 Then
                Dim ds As DictionaryEntry
                For Each ds In sorts
                    If x = 0 Then sqlOrderBy.Append(" " + ds.Value) Else sqlOrderBy.Append(", " + ds.Value)
                    x += 1
                Next
            End If

            ' The final statement is "select" + list + " from #tRpt" + group by + order by.
            selectSql = "select " & sql.ToString & sqlGroupBy.ToString & sqlOrderBy.ToString

            ' Parameters left from earlier calls are cleared, since this plain-text query takes
            ' none.
            db.RemoveParameters()

            'Executes command in a transaction
            Try
                ' On failure the HTML-encoded error shows the select list and the database
                ' message, and the method exits without touching data.
                dt = db.ExecuteDataTable(CommandType.Text, selectSql)
            Catch ex As Exception
                appendError(HttpUtility.HtmlEncode("There are errors in one or more calculated fields. Please verify the calculations are correctly formatted. Request = '" & sql.ToString & "'  Error = '" & ex.Message & "'"), "row")
                Exit Sub
            End Try

            ' A negative ReturnValue is reported as the same calculation error, this time quoting
            ' the whole statement.
            If db.ReturnValue < 0 Then
                appendError(HttpUtility.HtmlEncode("There are errors in one or more calculated fields. Please verify the calculations are correctly formatted. Request = '" & selectSql & "'"), "row")
                Exit Sub
            End If

            ' The table is published and exported only when rows came back. An exportType of 0 or
            ' below skips export.
            If db.Populated Then
                data.Add("table", dt)
                If exportType > 0 Then export()

            End If
        End Sub
#End Region

#Region "DynamicReportsGetInfo"

        ''' <summary>
        ''' Asks spInitLoad for the "dynamicReports" list of this company and user. An empty
        ''' DataTable is added when nothing is returned, so callers always find the key.
        ''' </summary>
        Private Sub getDynamicReports()
            Dim dt As DataTable

            db.RemoveParameters()
            db.AddParameter("@List", "dynamicReports")
            db.AddParameter("@CheckTime", DBNull.Value)
            db.AddParameter("@CompanyKey", companyKey)
            db.AddParameter("@UserKey", userKey)

            dt = db.ExecuteDataTable("spInitLoad")

            If db.Populated Then
                data.Add("dynamicReports", dt)
            Else
                data.Add("dynamicReports", New DataTable)
            End If
        End Sub

        ''' <summary>
        ''' Any error from the drop is swallowed, so calling this when #tRpt does not exist raises
        ''' nothing.
        ''' </summary>
        Private Sub dropDynamicTempTable()
            Try
                db.ExecNonQuery(CommandType.Text, "drop table #tRpt")
            Catch ex As Exception
            End Try
        End Sub

#End Region

#Region "StandardReports"

        ''' <summary>
        ''' Returns response at once if initRequest fails. Otherwise it loads the standard report
        ''' definitions for the requesting user into data and stamps the end time.
        ''' </summary>
        Public Function initStandardReport(ByVal request As ASObject) As ASObject

            If Not initRequest(request, True) Then Return response

            Dim rpts As XmlDocument
            rpts = s.LoadEntity(kStandardReports, parms("userKey"))

            data.Add("standardReports", rpts)

            setEndTime()
            Return response

        End Function

        ''' <summary>
        ''' The "conditions" parameter must be an XmlDocument or CType throws. Its root is stored in
        ''' rptConditions before saveConditions runs for the given reportID.
        ''' </summary>
        Public Function saveStandardConditions(ByVal request As ASObject) As ASObject
            If Not initRequest(request, True) Then Return response

            Dim xmlDoc As XmlDocument
            xmlDoc = CType(parms("conditions"), XmlDocument)
            rptConditions = xmlDoc.DocumentElement

            saveConditions(kStandardReports, parms("reportID"), 0)

            setEndTime()
            Return response
        End Function

#End Region

#End Region

#Region "Report"

#Region "Export"

        ''' <summary>
        ''' Initializes a ReportRunManager, then strips HTML from columns marked as html in the
        ''' view. It then branches on exportType: 8 returns CSV text in response, 9 writes
        ''' report.csv into the report folder, 4 runs an Excel export, and any other value runs a
        ''' PDF export.
        ''' </summary>
        Private Sub export()
            Dim _rptInit As New ReportRunManager

            Try
                _rptInit.initReport(companyKey, userKey, culture, timeZoneIndex, False)
            Catch ex As Exception
                appendError("The report could not be initialized", "row") : Exit Sub
            End Try

            If Not rptView Is Nothing Then
                ' A view node name uses underscores where the DataTable column name has spaces, so
                ' "Job_Notes" maps to column "Job Notes". The hashtable maps each name to its
                ' ordinal so each column is stripped once.
                Dim nodes As XmlNodeList = rptView.SelectNodes("*/*[@columnType = 'html']")
                If nodes.Count > 0 Then
                    Dim columns As New Hashtable
                    Dim columnName As String
                    Dim row As DataRow
                    Dim ix As Integer
                    Dim i As Integer
                    Dim nodeCount As Integer = nodes.Count - 1
                    For ix = 0 To nodeCount
                        columnName = OverrideBlank(nodes(ix).Name)
                        columnName = columnName.Replace("_", " ")
                        If columns.Contains(columnName) = False Then
                            If dt.Columns.Contains(columnName) = True Then
                                For i = 0 To dt.Columns.Count - 1
                                    If dt.Columns(i).ColumnName = columnName Then columns.Add(columnName, i)
                                Next
                            End If
                        End If
                    Next
                    ' Every row is edited in place, and only the collected html columns are
                    ' rewritten, with null values passed through OverrideNull first.
                    For r As Long = 0 To dt.Rows.Count - 1
                        row = dt.Rows(r)
                        row.BeginEdit()
                        For Each col As DictionaryEntry In columns
                            i = col.Value
                            row(i) = StripHTML(OverrideNull(row(i)), True)
                        Next
                        row.EndEdit()
                    Next
                End If
            End If

            If exportType = 8 Then
                ' When asked, the hidden field names, comma-joined, and the group count travel
                ' with the CSV so the client can treat those columns apart.
                If OverrideBlank(parms("includeHiddenFieldsInCSV"), False) Then
                    response("hiddenFields") = Join(rptHideFields, ",")
                    If Not rptGroups Is Nothing Then
                        response("groupCount") = rptGroups.SelectNodes("group").Count
                    End If
                End If
                response("dataCSV") = CSVRunReport(dt.DefaultView, _rptInit.culture).ToString
                response("rptFields") = rptFields

                addTable(Me.dt, "rawData")
            ElseIf exportType = 9 Then
                ' The CSV file is written only when the report folder check passes. Otherwise no
                ' file is produced and no error is appended.
                If FolderExists(EndsWith(_rptInit.reportPath, "\") & _rptInit.folderName, True) Then
                    response("fileName") = _rptInit.folderName & "/report.csv"
                    response("fileQS") = "report_files/" & response("fileName")
                    response("useCommonFilePath") = _rptInit.useCommonFilePath
                    Dim csv As StringBuilder = CSVRunReport(dt.DefaultView, _rptInit.culture)
                    Dim tsw As StreamWriter = File.CreateText(EndsWith(_rptInit.reportPath, "\") & response("fileName"))
                    tsw.Write(csv.ToString)
                    tsw.Close()
                End If
            Else
                ' The Excel path copies the font settings from the run manager, builds the report
                ' definition, attaches the page header and footer handlers, and runs it as EXCEL.
                If exportType = 4 Then

                    'Added ActiveReports 6
                    reportFont = _rptInit.reportFont
                    reportTitleFontSize = _rptInit.reportTitleFontSize
                    reportConditionsFontSize = _rptInit.reportConditionsFontSize
                    reportTopLabelsFontSize = _rptInit.reportTopLabelsFontSize
                    reportGroupFontSize = _rptInit.reportGroupFontSize
                    reportDetailFontSize = _rptInit.reportDetailFontSize
                    reportSubTotalFontSize = _rptInit.reportSubTotalFontSize
                    reportGrandTotalFontSize = _rptInit.reportGrandTotalFontSize
                    reportPageFooterFontSize = _rptInit.reportPageFooterFontSize
                    createRptDef()

                    addPageHeaderFooterEventHandlers(rpt)

                    If errorsExist = False Then
                        Try
                            _rptInit.run(rpt, ReportRunManager.exportType.EXCEL)
                        Catch ex As Exception
                            appendError(HttpUtility.HtmlEncode("Error running report " + ex.Message + " " + ex.StackTrace), "row")
                        End Try
                        If errorsExist = False Then

                            ' The thread switches to the report's culture only around
                            ' exportReport, so numbers and dates are formatted for the user. The
                            ' Finally always resets to culture 1033 rather than to whatever was
                            ' set before, even when the export throws.
                            Dim culture As New System.Globalization.CultureInfo(_rptInit.culture)
                            Thread.CurrentThread.CurrentCulture = culture
                            Thread.CurrentThread.CurrentUICulture = culture

                            Try
                            response("fileName") = _rptInit.exportReport(rpt, "report", CType(exportType, ReportRunManager.exportType))
                            response("fileQS") = "report_files/" & response("fileName")
                            response("useCommonFilePath") = _rptInit.useCommonFilePath

                            Finally
                            Dim enUSCulture As New System.Globalization.CultureInfo(1033)
                            Thread.CurrentThread.CurrentCulture = enUSCulture
                            Thread.CurrentThread.CurrentUICulture = enUSCulture
                            End Try

                            'default culture.
                        End If
                    End If
                Else

                    'Added ActiveReports 6
                    reportFont = _rptInit.reportFont
                    reportTitleFontSize = _rptInit.reportTitleFontSize
                    reportConditionsFontSize = _rptInit.reportConditionsFontSize
                    reportTopLabelsFontSize = _rptInit.reportTopLabelsFontSize
                    reportGroupFontSize = _rptInit.reportGroupFontSize
                    reportDetailFontSize = _rptInit.reportDetailFontSize
                    reportSubTotalFontSize = _rptInit.reportSubTotalFontSize
                    reportGrandTotalFontSize = _rptInit.reportGrandTotalFontSize
                    reportPageFooterFontSize = _rptInit.reportPageFooterFontSize

                    'Company Logo
                    If glCompanyLogo.Length > 0 Then
                        ' Only the PDF path passes the company logo to the run manager, and only
                        ' when one is set.
                        _rptInit.reportLogo = glCompanyLogo
                    End If
                    createRptDef()

                    If errorsExist = False Then
                        Try
                            _rptInit.run(rpt, ReportRunManager.exportType.PDF)
                        Catch ex As Exception
                            appendError(HttpUtility.HtmlEncode("Error running report " + ex.Message + " " + ex.StackTrace), "row")
                        End Try
                        If errorsExist = False Then
                            ' The PDF file name comes from UniqueName(reportKey). The link goes
                            ' through report_exec.aspx, with backslashes in the path turned into
                            ' forward slashes.
                            response("fileName") = _rptInit.exportReport(rpt, UniqueName(reportKey), CType(exportType, ReportRunManager.exportType))
                            response("fileQS") = BuildLink("reports/report_exec.aspx", "ReportFileName=../report_files/" & Replace(response("fileName"), "\", "/"))
                            response("useCommonFilePath") = _rptInit.useCommonFilePath
                        End If
                    End If
                End If
            End If
        End Sub

#End Region

#End Region

    End Class
End Namespace
