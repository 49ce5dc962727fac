' Builds the SELECT clause of a report query into the shared sqlSelect builder from the report
' definition's hidden fields, report fields and group fields, in that order. A running text copy
' of the columns already emitted is searched before each column is added, so a field named in more
' than one place is selected once. Along the way each field is registered with addCF or
' addCalculatedCF, and report fields are passed to addSort. UTC, decrypt and mask columns are
' recorded in comma-prefixed lists, and a colour column can be chosen. Once any column exists, the
' clause gets its "select" prefix, plus a "top" limit for API reports.
Imports GALTEVIO.Framework
Imports System.Text.RegularExpressions
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework.Platinum.ReportingManager

Namespace Reports.Framework.Platinum
    Partial Public Class ReportingManager
        Inherits RemoteObjectHandler
        ''' <summary>
        ''' Data access object used here only for the API rate-limit lookup near the end of
        ''' buildListingSelect.
        ''' </summary>
        Private Dm As GALTEVIO.Framework.DAL = d

#Region "Private Variables"

#End Region

#Region "Select statement"

        ''' <summary>
        ''' Fills sqlSelect and also updates class state as it goes: arrTLSegment, calcAfterFields,
        ''' timeFields, dateFields, decryptFields, maskFields and colorField. The three loops share
        ''' selectStart, so only the first column emitted in the whole clause goes without a leading
        ''' ", ".
        ''' </summary>
        Private Sub buildListingSelect()

            Dim node As ASObject

            Dim selectStart As Boolean = False 'no need for "comma", first statement in select

            Dim fldDisplay As String
            Dim idx As Integer
            Dim fldValue As String
            Dim fldDataType As String
            Dim fldName As String
            Dim startFun As String = ""
            Dim endFun As String = ""
            Dim groupField As String
            Dim useGroupBy As Boolean = False

            ' A new builder is made on each call, so a second call rebuilds the clause rather than
            ' appending to the previous one.
            sqlSelect = New System.Text.StringBuilder()

            'if it's the root level for API Report then we need to limit the record

            Dim AlterAPIReportLimit As Long

            ' Hidden fields are added only when GroupBy is 0 or null. A summary report groups its
            ' rows, so extra ungrouped columns would not fit there.
            If OverrideNull(rptDef("GroupBy"), 0) = 0 Then
                'not Summary, so use all hidden fields
                For idx = 0 To rptHideFields.Length - 1
                    ' Conditional-field key columns are qualified with the view name and given an
                    ' alias with spaces turned into underscores. Any other hidden field is
                    ' selected by its bracketed name alone.
                    If isCFKeyField(rptHideFields(idx)) Then
                        fldName = rptViewName & "." & rptHideFields(idx) & " As [" & Replace(rptHideFields(idx), " ", "_") & "]"
                    Else
                        fldName = "[" & rptHideFields(idx) & "]"
                    End If
                    If Not selectStart Then 'first statement in select
                        fldValue = ""
                        selectStart = True
                    Else
                        fldValue = ", "
                    End If
                    sqlSelect.Append(fldValue & fldName & vbNewLine)
                Next

            End If

            ' A snapshot of the hidden columns, used as the text that later columns are checked
            ' against. Each column that the report-field loop adds is appended to it, so a
            ' repeated name within that loop is also caught.
            Dim sqlStatement As String = sqlSelect.ToString()

            'summary report? Then group by
            If OverrideNull(rptDef("GroupBy"), 0) = 1 Then useGroupBy = True

            ' The type cases below test fldDataType with ToLower, so a node whose dataType is
            ' missing would fail at that point.
            For Each node In rptFields.children
                'type: title or group
                'name: field name (or 'title')
                fldName = node("name")
                fldDataType = node("dataType")

                ' These are reset for each node, so a list report, or an unknown groupBy code,
                ' leaves the column unwrapped.
                startFun = ""
                endFun = ""

                ' Each field whose name starts with "TL " is recorded once in arrTLSegment, even
                ' if it appears again later.
                If fldName.StartsWith("TL ") Then
                    If Not arrTLSegment.Contains(fldName) Then
                        arrTLSegment.Add(fldName)
                    End If
                End If

                ' Registration happens before the duplicate check, so even a field that is already
                ' selected is passed to addCF or addCalculatedCF.
                If node("calculated") = "1" Then
                    addCalculatedCF(node("innerText"), fldDataType) ' will add the conditional field to the conditional list
                Else
                    addCF(fldName, fldDataType) ' will add the conditional field to the conditional list
                End If

                ' A calcAfter field gets no SQL column at all. It is kept in calcAfterFields and
                ' given a sort entry only.
                If OverrideBlank(node("calcAfter"), 0, "") = 1 Then
                    calcAfterFields.Add(node)
                    addSort(node, "[" & fldName & "]")
                Else

                    ' For example, if hidden field Status was already emitted as [Status], a
                    ' report field Status matches here and is skipped. The newline and addSort
                    ' below still run for it.
                    If InStr(sqlStatement, "[" & fldName & "]") = 0 Then

                        If Not selectStart Then 'first statement in select
                            fldValue = ""
                            selectStart = True
                        Else
                            fldValue = ", "
                        End If
                        sqlStatement = sqlStatement & fldValue & "[" & fldName & "]"

                        If useGroupBy = True Then  'not a list report
                            ' A blank groupBy defaults to "3", which leaves the column without an
                            ' aggregate function.
                            groupField = OverrideBlank(node("groupBy"), "3")
                            Select Case groupField
                                Case "1" 'AVG
                                    startFun = "avg("
                                    endFun = ")"
                                Case "2" 'COUNT
                                    startFun = "count("
                                    endFun = ")"
                                Case "3" 'NONE
                                    startFun = ""
                                    endFun = ""
                                Case "4" 'MAX
                                    startFun = "max("
                                    endFun = ")"
                                Case "5" 'MIN
                                    startFun = "min("
                                    endFun = ")"
                                Case "6" 'SUM
                                    startFun = "sum("
                                    endFun = ")"
                            End Select

                        End If

                        Dim cfExpr As String

                        If node("calculated") = "1" Then
                            'calculated, use the expression
                            cfExpr = node("innerText")
                            ' In API mode with UseCalcCaption, the node's name is overwritten with
                            ' its display heading, minus brackets. The column alias below, and any
                            ' later reader of this node, then see the caption in place of the
                            ' original name.
                            If IsAPI And UseCalcCaption Then
                                node("name") = OverrideBlank(node("displayHeading")).Replace("[", "").Replace("]", "")
                            End If
                            cfExpr = fixCalculatedCF(cfExpr)
                            ' The alias turns spaces and hyphens into underscores but keeps dots,
                            ' unlike safeAsName. The aggregate wraps the whole fixed expression.
                            sqlSelect.Append(fldValue & reportSQL(startFun & (cfExpr) & endFun & " As [" & Replace(Replace(reportSQL(node("name")), " ", "_"), "-", "_") & "]"))
                        ElseIf isCF(fldName) Then
                            'resolve the field name into a conditional field representation

                            idx = getCFNumber(fldName)

                            'Bug #19544 - get the table alias. This is because the alias of the table 1 needs to be changed for the categoryFields
                            fldDisplay = getCFTableAlias(fldName, idx) & ".FieldValue "

                            'retrieve the value column
                            'datatypes are: boolean, date, datetime, numeric, number, string, enum, function
                            'string and number use the cast (as varchar(max) as whatever)
                            'date, datatime casting just works

                            'as this will be come displayed, null must be fixed depending on the data type
                            'place in a wrapper

                            Dim cfObj As ASObject = CType(findNode(rptConditions.children, fldName, "name"), ASObject)
                            ' A field with no entry in rptConditions gets an empty object, so
                            ' reading "condition" below does not hit Nothing.
                            If cfObj Is Nothing Then cfObj = New ASObject
                            ' The data type decides how a null FieldValue is shown. Dates are cast
                            ' to datetime, strings become '' and numbers become 0.
                            Select Case fldDataType.ToLower
                                Case "date", "datetime"
                                    ' For this condition the stored value has its first and last
                                    ' characters removed. With multiCheckBox set, '|' also becomes
                                    ' ','. For example, "|a|b|" becomes ",a,b," and then
                                    ' SUBSTRING(...,2,5-2) gives "a,b".
                                    If OverrideBlank(cfObj("condition"), 0, "") = 26 Then
                                        Dim selectField As ASObject = getCFObject(fldName)
                                        If selectField("multiCheckBox") = 1 Then
                                            fldDisplay = " SUBSTRING(REPLACE(" & fldDisplay & ",'|',',') ,2, LEN(" & fldDisplay & ") - 2) "
                                        Else
                                            fldDisplay = " SUBSTRING(" & fldDisplay & ",2, LEN(" & fldDisplay & ") - 2) "
                                        End If
                                    Else
                                        fldDisplay = "cast (" & fldDisplay & " As datetime)"
                                    End If
                                    ' startFun and endFun wrap the converted value, so in a
                                    ' summary report an aggregate such as max(cast(... As
                                    ' datetime)) is applied after the conversion.
                                    sqlSelect.Append(fldValue & startFun & fldDisplay & endFun & " As [" & safeAsName(fldName) & "]")
                                Case "string", "html"
                                    If OverrideBlank(cfObj("condition"), 0, "") = 26 Then
                                        Dim selectField As ASObject = getCFObject(fldName)
                                        If selectField("multiCheckBox") = 1 Then
                                            fldDisplay = " SUBSTRING(REPLACE(" & fldDisplay & ",'|',',') ,2, LEN(" & fldDisplay & ") - 2) "
                                        Else
                                            fldDisplay = " SUBSTRING(" & fldDisplay & ", 2, Len(" & fldDisplay & ") - 2) "
                                        End If
                                    End If
                                    ' isnull sits inside the aggregate wrapper, so empty values
                                    ' count as '' rather than being dropped.
                                    sqlSelect.Append(fldValue & startFun & "isnull(" & fldDisplay & ", '')" & endFun & " as [" & safeAsName(fldName) & "]")
                                Case "numeric", "number"

                                    If OverrideBlank(cfObj("condition"), 0, "") = 26 Then
                                        Dim selectField As ASObject = getCFObject(fldName)
                                        If selectField("multiCheckBox") = 1 Then
                                            fldDisplay = " SUBSTRING(REPLACE(" & fldDisplay & ",'|',',') ,2, LEN(" & fldDisplay & ") - 2) "
                                        Else
                                            fldDisplay = " SUBSTRING(" & fldDisplay & ", 2, Len(" & fldDisplay & ") - 2) "
                                        End If
                                    End If

                                    sqlSelect.Append(fldValue & startFun & "isnull(" & fldDisplay & ", 0)" & endFun & " As [" & safeAsName(fldName) & "]")
                                ' Any other type, such as boolean or enum, passes through the raw
                                ' FieldValue with only the aggregate wrapper.
                                Case Else
                                    sqlSelect.Append(fldValue & startFun & fldDisplay & endFun & " As [" & safeAsName(fldName) & "]")
                            End Select

                        Else
                            'is a standard column value
                            If fldName = "RowCount" Then
                                ' RowCount is always emitted as Count(*), whatever groupBy code
                                ' the node carries.
                                sqlSelect.Append(fldValue & "Count(*) As [RowCount]")
                            Else
                                sqlSelect.Append(fldValue & startFun & "[" & fldName & "]" & endFun & " As [" & safeAsName(fldName) & "]")
                            End If

                            ' columnInfo is keyed by the underscore-safe name, so "Due Date" is
                            ' looked up as Due_Date.
                            Dim SafeName As String = safeAsName(fldName)
                            If columnInfo.ContainsKey(SafeName) Then
                                Dim columnDefinitionNode As ASObject = CType(columnInfo(SafeName), ASObject)
                                ' These lists grow with a leading comma for each entry. For
                                ' example, two UTC columns give ",Created,Updated".
                                If columnDefinitionNode("columnType") = "datetimeUTC" Or columnDefinitionNode("columnType") = "timeUTC" Then
                                    timeFields &= "," & SafeName
                                End If
                                If columnDefinitionNode("columnType") = "dateUTC" Then
                                    dateFields &= "," & SafeName
                                End If
                                If columnDefinitionNode("columnType") = "decrypt" Then
                                    decryptFields &= "," & SafeName
                                End If

                                If columnDefinitionNode("mask") = "1" Then
                                    maskFields &= "," & SafeName
                                End If

                                ' For report type 3, each matching column with a colorField
                                ' replaces the previous choice, so the last such column wins.
                                If OverrideBlank(rptDef("ReportType"), 0, "") = 3 Then
                                    If OverrideBlank(columnDefinitionNode("colorField")).Length > 0 Then
                                        colorField = "[" & columnDefinitionNode("colorField") & "]"
                                    End If
                                End If
                            End If
                        End If
                    End If

                    ' Runs for every non-calcAfter node, duplicates included, so each one still
                    ' gets its sort entry.
                    sqlSelect.Append(vbNewLine)
                    addSort(node, "[" & fldName & "]")
                End If
            Next
            'need to get the new sqlStatement because  "addCF" and "addSort" may insert bogus fields for CF calculations - 5850
            sqlStatement = sqlSelect.ToString()

            ' Group fields are processed after all report fields, so a field used both ways is
            ' usually already selected and is skipped by the check below.
            For Each node In rptGroups.children
                fldName = node("name")
                fldDataType = node("dataType")

                Dim SafeName As String = safeAsName(fldName)
                If columnInfo.ContainsKey(SafeName) Then
                    Dim columnDefinitionNode As ASObject = CType(columnInfo(SafeName), ASObject)
                    If columnDefinitionNode("columnType") = "datetimeUTC" Or columnDefinitionNode("columnType") = "timeUTC" Then
                        timeFields &= "," & SafeName
                    End If
                    If columnDefinitionNode("columnType") = "dateUTC" Then
                        ' The regular expression matches SafeName as a whole comma-delimited
                        ' entry, so ",Due" does not count as ",Due_Date". A date field already
                        ' recorded by the report-field loop is therefore not listed twice.
                        If Not Regex.IsMatch(dateFields, "," & Regex.Escape(SafeName) & "(,|$)") Then ' only add to the dateFields if it is not previously added - 4674
                            dateFields &= "," & SafeName
                        End If

                    End If

                    If OverrideBlank(rptDef("ReportType"), 0, "") = 3 Then
                        If OverrideBlank(columnDefinitionNode("colorField")).Length > 0 Then
                            colorField = "[" & columnDefinitionNode("colorField") & "]"
                        End If
                    End If
                End If

                If node("calculated") = "1" Then
                    addCalculatedCF(node("innerText"), fldDataType) ' will add the conditional field to the conditional list
                Else
                    addCF(fldName, fldDataType) ' will add the conditional field to the conditional list
                End If

                ' This check uses the safe name, so group "Due Date" matches the alias [Due_Date]
                ' written earlier by the report-field loop.
                If InStr(sqlStatement, "[" & SafeName & "]") = 0 Then

                    If Not selectStart Then 'first statement in select
                        fldValue = ""
                        selectStart = True
                    Else
                        fldValue = ", "
                    End If

                    sqlStatement = sqlStatement & fldValue & "[" & safeAsName(fldName) & "]"

                    If isCF(fldName) Then 'resolve the field name into a conditional field representation
                        idx = getCFNumber(fldName)

                        'Bug #19544 - get the table alias. This is because the alias of the table 1 needs to be changed for the categoryFields
                        fldDisplay = getCFTableAlias(fldName, idx) & ".FieldValue "

                        'retrieve the value column
                        'datatypes are: boolean, date, datetime, numeric, number, string, enum, function
                        'string and number use the cast (as varchar(max) as whatever)
                        'date, datatime casting just works

                        'as this will be come displayed, null must be fixed depending on the data type
                        'place in a wrapper

                        Dim cfObj As ASObject = CType(findNode(rptConditions.children, fldName, "name"), ASObject)
                        If cfObj Is Nothing Then cfObj = New ASObject

                        ' When findCFDir gives a positive index, the type recorded in cfDir for
                        ' this field replaces the node's dataType.
                        Dim cfDirIndex As Integer = findCFDir(fldName)
                        If cfDirIndex > 0 Then fldDataType = cfDir(cfDirIndex).Fields(fldName)

                        Select Case fldDataType.ToLower
                            Case "string", "html"
                                If OverrideBlank(cfObj("condition"), 0, "") = 26 Then
                                    Dim selectField As ASObject = getCFObject(fldName)
                                    If selectField("multiCheckBox") = 1 Then
                                        fldDisplay = " SUBSTRING(REPLACE(" & fldDisplay & ",'|',',') ,2, LEN(" & fldDisplay & ") - 2) "
                                    Else
                                        fldDisplay = " SUBSTRING(" & fldDisplay & ", 2, Len(" & fldDisplay & ") - 2) "
                                    End If
                                End If
                                ' Group columns are never wrapped in aggregate functions, because
                                ' they are the columns being grouped on.
                                sqlSelect.Append(fldValue & "isnull(" & fldDisplay & ", '') as [" & safeAsName(fldName) & "]")
                            Case "date", "datetime"
                                If OverrideBlank(cfObj("condition"), 0, "") = 26 Then
                                    Dim selectField As ASObject = getCFObject(fldName)
                                    If selectField("multiCheckBox") = 1 Then
                                        fldDisplay = " SUBSTRING(REPLACE(" & fldDisplay & ",'|',',') ,2, LEN(" & fldDisplay & ") - 2) "
                                    Else
                                        fldDisplay = " SUBSTRING(" & fldDisplay & ",2, LEN(" & fldDisplay & ") - 2) "
                                    End If
                                Else
                                    fldDisplay = "cast (" & fldDisplay & " As datetime)"
                                End If
                                sqlSelect.Append(fldValue & fldDisplay & " as [" & safeAsName(fldName) & "]")

                            Case "numeric", "number"

                                If OverrideBlank(cfObj("condition"), 0, "") = 26 Then
                                    Dim selectField As ASObject = getCFObject(fldName)
                                    If selectField("multiCheckBox") = 1 Then
                                        fldDisplay = " SUBSTRING(REPLACE(" & fldDisplay & ",'|',',') ,2, LEN(" & fldDisplay & ") - 2) "
                                    Else
                                        fldDisplay = " SUBSTRING(" & fldDisplay & ", 2, Len(" & fldDisplay & ") - 2) "
                                    End If
                                End If

                                sqlSelect.Append(fldValue & "isnull(" & fldDisplay & ", 0) as [" & safeAsName(fldName) & "]")
                            Case Else
                                sqlSelect.Append(fldValue & fldDisplay & " as [" & safeAsName(fldName) & "]")
                        End Select
                    Else

                        ' Unlike the report-field loop, the group loop passes only the alias
                        ' through reportSQL and does not apply the API caption rename.
                        If node("calculated") = "1" Then 'not a cf
                            'calculated, use the expression
                            Dim cfExpr As String = node("innerText")
                            cfExpr = fixCalculatedCF(cfExpr)
                            sqlSelect.Append(fldValue & reportSQL(cfExpr) & " as [" & reportSQL(safeAsName(node("name"))) & "]")
                        Else 'not a cf nor a calculated field.... a regular field
                            'for a regular field, no need to fix SQL
                            sqlSelect.Append(fldValue & "[" & fldName & "] as [" & safeAsName(fldName) & "]")
                        End If

                    End If

                End If

            Next
            ' The colour column is always aliased as c, and it is appended after all group
            ' columns.
            If colorField.Length > 0 Then
                sqlSelect.Append("," & colorField & " as c")
            End If

            'only return calculation if at least 1 field is requested
            If sqlSelect.Length > 0 Then
                Dim limitString As String = ""

                'limit the record for API Report
                If IsAPI Then
                    ' 100000 is the limit used when the rate-limit procedure returns no row.
                    Dim apiLimit As Integer = 100000
                    ' Parameters are cleared first so that this call carries only CompanyKey.
                    Dm.RemoveParameters(False)
                    Dm.AddParameter("CompanyKey", companyKey, 0, 0)
                    Dim dr As DataRow = Dm.ExecuteDataRow("sptApiRateLimitGet")
                    'Get apiLimit only when we get row from the database
                    If Dm.Populated Then
                        ' A blank ApiReportLimit in the returned row also falls back to 100000.
                        AlterAPIReportLimit = OverrideBlank(dr("ApiReportLimit"), 100000, "")
                        apiLimit = AlterAPIReportLimit.ToString()
                    End If
                    ' The field count is read with count when the children collection is an
                    ' ArrayList, and with length otherwise. The number after "top" is computed
                    ' from that count and apiLimit.
                    If rptFields.children.GetType() = Type.GetType("System.Collections.ArrayList") Then
                        limitString = " top " & f.getReportApiLimit(rptFields.children.count, apiLimit) & " "
                    Else
                        limitString = " top " & f.getReportApiLimit(rptFields.children.length, apiLimit) & " "
                    End If
                End If
                ' Inserting at position 0 puts "select" and any "top N" ahead of the first column,
                ' which was emitted with no leading comma.
                sqlSelect.Insert(0, "select " + limitString)
            End If

        End Sub

        ''' <summary>
        ''' Replaces spaces, dots and hyphens with underscores to make a bracketed column alias. For
        ''' example, "Due Date.x-y" becomes "Due_Date_x_y". Two names that differ only in these
        ''' characters give the same alias.
        ''' </summary>
        Private Function safeAsName(fieldName As String) As String
            Return Replace(Replace(Replace(fieldName, " ", "_"), ".", "_"), "-", "_")
        End Function
#End Region


    End Class
End Namespace
