' Builds the WHERE and FROM clauses of a listing report's SQL from the report's filter tree
' (rptConditions("children")), an optional free-text search, and the custom and timeline fields
' the filters use. buildListingWhere walks the filters in order. For each one it formats the
' values, picks an SQL operator, wraps the result in the filter's parentheses and its and/or
' joiner, and records readable text through addCondDisplay. It then strips empty groups, swaps the
' GETDATE placeholder, checks that the parentheses balance, and writes sqlWhere. Along the way it
' adds "TL " fields to arrTLSegment, which buildListingFrom reads to emit one timeline join per
' segment, so those joins appear only if the WHERE clause is built first.
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports WJAPP.Framework.DMA
Imports GALTEVIO.Framework.DMA
Imports System.Data.SqlClient
Imports System.Text
Imports System.Collections.Generic
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.ReportManagement

Namespace WJAPP.Framework.Reporting

    Partial Public Class ReportingManager
        Inherits GALTEVIO.Framework.RemoteObjectHandler

        ''' <summary>
        ''' Rebuilds sqlWhere from scratch on every call. It also appends to condDisplay, may add to
        ''' arrTLSegment, and calls addCF for fields that will be filtered. If the parentheses don't
        ''' balance, it sets data("sqlError") and data("sqlErrorText") and returns early, leaving
        ''' sqlWhere holding only " where " plus restrictWhereClause.
        ''' </summary>
        Private Sub buildListingWhere()
            Dim condText As String = ""
            Dim andStr As String = ""

            ' Hold the parentheses asked for by the current filter. Both are emptied again at the
            ' end of every iteration, whether or not the filter produced SQL.
            Dim leftParen As String = ""
            Dim rightParen As String = ""

            Dim val1 As String
            Dim val2 As String
            Dim condition As String

            Dim sqlSub As New System.Text.StringBuilder
            ' Non-empty once any filter has produced SQL; only after that does andStr get written
            ' in front of the next fragment, so the first fragment never starts with and/or.
            Dim prevCondition As String = ""
            ' Cleared only by a multi-checkbox AnyOf, whose fragment already names the field, so
            ' the field name must not be written in front of it again.
            Dim filterOn As Boolean = True

            Dim andOr As String
            Dim fieldName As String
            Dim fieldSql As String

            Dim crit As New System.Text.StringBuilder
            sqlWhere = New System.Text.StringBuilder

            ' When restrictWhereClause is empty, this leaves a bare " where " that the end of the
            ' method fills with the filter SQL or with " 1=1 ".
            sqlWhere.Append(" where " & restrictWhereClause)


            ' Free-text search: each comma-separated column is matched case-insensitively against
            ' %text%, and the matches are ORed in one group. For example, searchFields "Name,
            ' Code" with text "ab" gives " ( LOWER([Name]) like LOWER('%ab%') OR LOWER([Code])
            ' like LOWER('%ab%') ) ".
            If searchFields.Length > 0 And searchText.Length > 0 Then

                ' Doubling single quotes keeps the search text inside its SQL string literal.
                Dim searchSafe As String = searchText.Replace("'", "''")
                Dim sParts() As String = searchFields.Split(",")
                Dim bFirst As Boolean = True
                For Each s As String In sParts
                    If bFirst Then
                        crit.Append(" ( LOWER([" & s.Trim & "]) like LOWER('%" & searchSafe & "%')")
                        bFirst = False
                    Else
                        crit.Append(" OR LOWER([" & s.Trim & "]) like LOWER('%" & searchSafe & "%')")
                    End If
                Next
                crit.Append(" ) ")

            End If

            ' Keyed by field name, holding only custom fields that are used as a filter's
            ' columnName and flagged multiCheckBox = 1. Hashtable.Add throws on a duplicate key,
            ' so flagged names must be unique.
            Dim multiCheckBoxes As New Hashtable
            'the user could have changed a field into a multiCheckBox field
            For i = 0 To customFieldArr.Count - 1
                Dim cf = customFieldArr(i)
                Dim cfParent = findNode(rptConditions("children"), cf("name"), "columnName")
                If Not cfParent Is Nothing Then
                    If cf("multiCheckBox") = 1 Then
                        multiCheckBoxes.Add(cf("name"), cf)
                    End If
                End If
            Next

            ' Compared against by the IsMe condition.
            Dim loginName As String = permissions.FullName

            For Each filter As ASObject In rptConditions("children")
                filterOn = True
                ' A value of "ALL", in any case, counts as no value, so conditions that need val1
                ' or val2 produce nothing.
                val1 = u.DBSafe(u.OverrideBlank(filter("parameter1")).Trim())
                If val1.ToUpper = "ALL" Then val1 = ""
                val2 = u.DBSafe(u.OverrideBlank(filter("parameter2")).Trim())
                If val2.ToUpper = "ALL" Then val2 = ""
                fieldName = u.DBSafe(filter("name"))
                condText = fieldName & " "

                Dim conditionVal As Integer
                Dim dataType As String
                ' The condition code must be numeric and fit in an Int16, otherwise the conversion
                ' throws.
                conditionVal = Convert.ToInt16(filter("condition"))
                ' Lower-cased so the comparisons below, which all use lower-case names, match.
                dataType = u.OverrideBlank(filter("dataType"), "string").ToLower
                'check if cf field
                If val1.Length > 0 Or conditionVal = CONDITION_TYPE.Blank Or conditionVal = CONDITION_TYPE.NotBlank Or conditionVal = CONDITION_TYPE.LastWeek Then
                    ' addCF is called only when there is a value or the condition is Blank,
                    ' NotBlank or LastWeek.
                    addCF(fieldName, filter("dataType"))
                End If
                ' Fields prefixed "TL " are timeline segments; each name is stored once, and
                ' buildListingFrom builds one join per stored name.
                If fieldName.StartsWith("TL ") Then
                    If Not arrTLSegment.Contains(fieldName) Then arrTLSegment.Add(fieldName)
                End If

                Dim dbVal1 As String = ""
                Dim dbVal2 As String = ""
                ' The six LIKE-style conditions keep val1 unquoted because their cases below add
                ' the quotes and % wildcards themselves.
                If conditionVal = CONDITION_TYPE.BeginsWith Or conditionVal = CONDITION_TYPE.DoesNotBeginWith Or
                conditionVal = CONDITION_TYPE.EndsWith Or conditionVal = CONDITION_TYPE.DoesNotEndWith Or
                conditionVal = CONDITION_TYPE.Contains Or conditionVal = CONDITION_TYPE.DoesNotContain Then
                    condition = ""
                Else
                    ' AnyOf values stay raw here because the AnyOf case splits them on "|" and
                    ' quotes each item.
                    If filter("condition") <> CONDITION_TYPE.AnyOf Then
                        ' String and date values are quoted. For a multi-checkbox field each value
                        ' becomes a pattern for a comma-delimited list, e.g. "Red" becomes
                        ' "'%,Red,%'", while dbVal1 and dbVal2 keep the plain value for the
                        ' display text.
                        If dataType = "string" Or dataType = "date" Or dataType = "datetime" Then
                            If multiCheckBoxes.Contains(fieldName) Then
                                If val1.Length > 0 Then
                                    dbVal1 = val1
                                    val1 = "'%," & val1 & ",%'"
                                End If
                                If val2.Length > 0 Then
                                    dbVal2 = val2
                                    val2 = "'%," & val2 & ",%'"
                                End If
                            Else
                                If val1.Length > 0 Then val1 = "'" & val1 & "'"
                                If val2.Length > 0 Then val2 = "'" & val2 & "'"
                            End If
                        Else
                            ' Any other data type stays bare if it parses as a number and is
                            ' quoted otherwise.
                            val1 = sqlNumberOrQuoted(val1)
                            val2 = sqlNumberOrQuoted(val2)
                        End If
                    End If
                End If
                ' An empty condition after the Select Case means this filter adds no SQL, only its
                ' parentheses.
                condition = ""

                ' Each case sets condition (the SQL operator and operand) and extends condText
                ' (the readable form). Cases that need a value do nothing when it is missing, and
                ' Between/NotBetween need both values.
                Select Case filter("condition")
                    Case CONDITION_TYPE.EqualTo
                        If multiCheckBoxes.Contains(fieldName) Then
                            If val1.Length > 0 Then
                                condition = " LIKE " & val1
                                condText = condText & "= " & dbVal1
                            End If
                        Else
                            If val1.Length > 0 Then
                                condition = " = " & val1
                                condText = condText & "= " & val1
                            End If
                        End If
                    Case CONDITION_TYPE.NotEqualTo
                        If multiCheckBoxes.Contains(fieldName) Then
                            If val1.Length > 0 Then
                                condition = " NOT LIKE " & val1
                                condText = condText & "<> " & dbVal1
                            End If
                        Else
                            If val1.Length > 0 Then
                                condition = " <> " & val1
                                condText = condText & "<> " & val1
                            End If
                        End If
                    Case CONDITION_TYPE.Between
                        If val1.Length > 0 And val2.Length > 0 Then
                            condition = " BETWEEN " & val1 & " AND " & val2
                            condText = condText & "between " & val1 & " and " & val2
                        End If
                    Case CONDITION_TYPE.NotBetween
                        If val1.Length > 0 And val2.Length > 0 Then
                            condition = " NOT BETWEEN " & val1 & " AND " & val2
                            condText = condText & "not between " & val1 & " and " & val2
                        End If
                    Case CONDITION_TYPE.GreaterThan
                        If val1.Length > 0 Then
                            condition = " > " & val1
                            condText = condText & "> " & val1
                        End If
                    Case CONDITION_TYPE.LessThan
                        If val1.Length > 0 Then
                            condition = " < " & val1
                            condText = condText & "< " & val1
                        End If
                    Case CONDITION_TYPE.GreaterThanOrEqualTo
                        If val1.Length > 0 Then
                            condition = " >= " & val1
                            condText = condText & ">= " & val1
                        End If
                    Case CONDITION_TYPE.LessThanOrEqualTo
                        If val1.Length > 0 Then
                            condition = " <= " & val1
                            condText = condText & "<= " & val1
                        End If
                    Case CONDITION_TYPE.BeginsWith
                        If val1.Length > 0 Then
                            ' val1 was left unquoted above, so it is quoted here together with the
                            ' wildcard.
                            condition = " LIKE '" & val1 & "%'"
                            condText = condText & "begins with " & val1
                        End If
                    Case CONDITION_TYPE.DoesNotBeginWith
                        If val1.Length > 0 Then
                            condition = " NOT LIKE '" & val1 & "%'"
                            condText = condText & "does not begin with " & val1
                        End If
                    Case CONDITION_TYPE.EndsWith
                        If val1.Length > 0 Then
                            condition = " LIKE '%" & val1 & "'"
                            condText = condText & "ends with " & val1
                        End If

                    Case CONDITION_TYPE.DoesNotEndWith
                        If val1.Length > 0 Then
                            condition = " NOT LIKE '%" & val1 & "'"
                            condText = condText & "does not end with " & val1
                        End If
                    Case CONDITION_TYPE.Contains
                        If val1.Length > 0 Then
                            condition = " LIKE '%" & val1 & "%'"
                            condText = condText & "contains " & val1
                        End If
                    Case CONDITION_TYPE.DoesNotContain
                        If val1.Length > 0 Then
                            condition = " NOT LIKE '%" & val1 & "%'"
                            condText = condText & "does not contain " & val1
                        End If

                    Case CONDITION_TYPE.IsAfter
                        If val1.Length > 0 Then
                            condition = " > " & val1
                            condText = condText & "is after " & val1
                        End If
                    Case CONDITION_TYPE.IsBefore
                        If val1.Length > 0 Then
                            condition = " < " & val1
                            condText = condText & "is before " & val1
                        End If

                    Case CONDITION_TYPE.IsOnOrAfter
                        If val1.Length > 0 Then
                            condition = " >= " & val1
                            condText = condText & "is on or after " & val1
                        End If
                    Case CONDITION_TYPE.IsOnOrBefore
                        If val1.Length > 0 Then
                            condition = " <= " & val1
                            condText = condText & "is on or before " & val1
                        End If

                    ' The relative-date cases use fixed condition strings; any @@@GETDATE@@@ token
                    ' in the assembled SQL is replaced with GETDATE() near the end of the method.
                    Case CONDITION_TYPE.IsOnOrAfterToday
                        condition = ON_OR_AFTER_TODAY_CONDITION
                        condText &= ON_OR_AFTER_TODAY_CONDITION

                    Case CONDITION_TYPE.IsOnOrBeforeToday
                        condition = ON_OR_BEFORE_TODAY_CONDITION
                        condText &= ON_OR_BEFORE_TODAY_CONDITION

                    Case CONDITION_TYPE.MonthToDate
                        condition = MONTH_TO_DATE_CONDITION
                        condText &= "is month to date"

                    Case CONDITION_TYPE.YearToDate
                        condition = YEAR_TO_DATE_CONDITION
                        condText &= "is year to date"

                    Case CONDITION_TYPE.Today
                        condition = TODAY_CONDITION
                        condText &= TODAY_CONDITION

                    Case CONDITION_TYPE.Yesterday
                        condition = YESTERDAY_CONDITION
                        condText &= YESTERDAY_CONDITION
                    Case CONDITION_TYPE.LastWeek

                        ' Both calls read Today, so the SQL and the display text show the same
                        ' range.
                        condition = buildLastWeekCondition()
                        condText &= buildLastWeekCondition()
                    Case CONDITION_TYPE.Blank
                        ' For non-string custom fields this is rewritten further down to compare
                        ' against 0 or ''.
                        condition = " IS NULL "
                        condText &= "is blank"
                    Case CONDITION_TYPE.NotBlank
                        condition = " IS NOT NULL "
                        condText &= "is not null"
                    Case CONDITION_TYPE.AnyOf
                        ' Multi-checkbox AnyOf builds its own field-qualified OR group, or an AND
                        ' group when customDMAUnited is set. For example, "a|b" gives " ( F LIKE
                        ' '%,a,%' OR F LIKE '%,b,%') ", where F is
                        ' fieldNameWithBrackets(fieldName, True).
                        If multiCheckBoxes.Contains(fieldName) Then
                            'format of val1 = a|b|c whereas its column name LIKE "%,a,%"
                            If val1.Length > 0 Then
                                Dim allVal As String() = val1.Split("|")
                                Dim sSql As String = ""
                                Dim sDisplay As String = ""
                                For ix As Integer = 0 To allVal.Length - 1
                                    If sSql.Length = 0 Then
                                        sDisplay = sDisplay & "'" & allVal(ix).Trim & "'"
                                        sSql += " " & fieldNameWithBrackets(fieldName, True) & " LIKE '%," & allVal(ix).Trim & ",%'"
                                    Else
                                        sDisplay = sDisplay & ", '" & allVal(ix).Trim & "'"
                                        If Me.customDMAUnited Then
                                            sSql += " AND " & fieldNameWithBrackets(fieldName, True) & " LIKE '%," & allVal(ix).Trim & ",%'"
                                        Else
                                            sSql += " OR " & fieldNameWithBrackets(fieldName, True) & " LIKE '%," & allVal(ix).Trim & ",%'"
                                        End If
                                    End If
                                Next
                                filterOn = False
                                condition = " (" & sSql & ") "
                                condText = condText & "any of " & sDisplay
                            End If
                        Else
                            ' A plain AnyOf becomes an IN list with every item quoted, numbers
                            ' included: "1|2" gives " IN ('1', '2')".
                            If val1.Length > 0 Then
                                Dim allVal As String() = val1.Split("|")
                                Dim sSql As String = ""
                                For i As Integer = 0 To allVal.Length - 1
                                    If sSql.Length = 0 Then
                                        sSql += "'" & allVal(i).Trim & "'"
                                    Else
                                        sSql += ", '" & allVal(i).Trim & "'"
                                    End If
                                Next
                                condition = " IN (" & sSql & ")"
                                condText = condText & "any of " & sSql
                            End If
                        End If
                    Case CONDITION_TYPE.IsMe
                        ' Matches the column against the current user's full name, with quotes
                        ' doubled.
                        condition = " = '" & u.OverrideBlank(Replace(loginName, "'", "''")) & "'"
                        condText &= "is me "
                End Select
                ' Parentheses come from the filter itself, so grouping follows the order of the
                ' filters in the list.
                leftParen = leftParen & u.OverrideBlank(filter("leftParenthesis"))
                rightParen = rightParen & u.OverrideBlank(filter("rightParenthesis"))
                If condition.Length > 0 Then

                    ' Multi-checkbox fields are written under the suffixed name from
                    ' fieldNameWithBrackets(…, True); when filterOn is False the fragment already
                    ' contains it.
                    If multiCheckBoxes.Contains(fieldName) Then
                        If filterOn Then
                            If prevCondition.Length > 0 Then
                                sqlSub.Append(andStr & leftParen & fieldNameWithBrackets(fieldName, True) & condition & rightParen)
                            Else
                                sqlSub.Append(" " & leftParen & fieldNameWithBrackets(fieldName, True) & condition & rightParen)
                            End If
                        Else
                            If prevCondition.Length > 0 Then
                                sqlSub.Append(andStr & leftParen & condition & rightParen)
                            Else
                                sqlSub.Append(" " & leftParen & condition & rightParen)
                            End If
                        End If
                    Else
                        fieldSql = fieldNameWithBrackets(fieldName, False)
                        ' Non-string custom fields are wrapped so that missing values compare.
                        ' Numbers treat null as 0, so Blank becomes "= 0" and 0 counts as blank.
                        ' Dates cast isnull(x,'') to datetime, so a missing value and '' compare
                        ' equal.
                        If dataType <> "string" And isCF(fieldName) Then
                            Select Case dataType.ToLower
                                Case "numeric", "number"
                                    fieldSql = "isnull(" & fieldSql & ", 0)"
                                    If condition = " IS NULL " Then
                                        condition = " = 0 "
                                    ElseIf condition = " IS NOT NULL " Then
                                        condition = " <> 0 "
                                    End If
                                Case "date", "datetime"
                                    fieldSql = "cast( isnull(" & fieldSql & ", '') as datetime) "
                                    If condition = " IS NULL " Then
                                        condition = " = '' "
                                    ElseIf condition = " IS NOT NULL " Then
                                        condition = " <> '' "
                                    End If
                            End Select
                        End If
                        If prevCondition.Length > 0 Then
                            sqlSub.Append(andStr & leftParen & fieldSql & condition & rightParen)
                        Else
                            sqlSub.Append(" " & leftParen & fieldSql & condition & rightParen)
                        End If
                    End If

                    leftParen = ""
                    rightParen = ""
                    ' This filter's andOr decides the joiner in front of the next fragment.
                    ' Anything other than "or" (in any case) becomes " and "; "or" keeps its
                    ' original casing.
                    andOr = u.OverrideBlank(filter("andOr")).Trim
                    If Not andOr.Equals("or", StringComparison.OrdinalIgnoreCase) Then
                        andStr = " and "
                    Else
                        andStr = " " & andOr & " "
                    End If
                    prevCondition = condition
                    addCondDisplay(condText)
                Else
                    ' A filter with no SQL still writes its parentheses, which may leave groups
                    ' such as "()" that are removed below. Only a closing parenthesis lets its
                    ' andOr change the joiner.
                    sqlSub.Append(leftParen & rightParen)
                    If rightParen.Length > 0 Then
                        andOr = u.OverrideBlank(filter("andOr")).Trim
                        If Not andOr.Equals("or", StringComparison.OrdinalIgnoreCase) Then
                            andStr = " and "
                        Else
                            andStr = " " & andOr & " "
                        End If
                    End If
                    leftParen = ""
                    rightParen = ""
                End If
            Next

            'cleanup any extra parens at the end
            sqlSub.Append(leftParen & rightParen)

            ' The search group is ANDed after the filter SQL, or stands alone when no filter
            ' produced SQL.
            If sqlSub.Length > 0 And crit.Length > 0 Then
                sqlSub.Append(" AND ")
            End If
            If crit.Length > 0 Then
                sqlSub.Append(crit.ToString)
            End If

            Dim sqlSub2 As String = sqlSub.ToString
            ' Each removal runs until none is left, because removing one group can expose another:
            ' "(())" becomes "()" and then "".
            Do Until Not sqlSub2.Contains("and ()")
                sqlSub2 = sqlSub2.Replace("and ()", "")
            Loop
            Do Until Not sqlSub2.Contains("or ()")
                sqlSub2 = sqlSub2.Replace("or ()", "")
            Loop
            Do Until Not sqlSub2.Contains("()")
                sqlSub2 = sqlSub2.Replace("()", "")
            Loop

            sqlSub2 = sqlSub2.Replace("@@@GETDATE@@@", "GETDATE()")

            sqlSub.Remove(0, sqlSub.Length)
            sqlSub.Append(sqlSub2)

            ' validateParenthesis sees the final text; if it fails, the flags are set and sqlWhere
            ' is left without filters.
            Dim parensSafe As Boolean = validateParenthesis(sqlSub.ToString)
            If Not parensSafe Then
                data("sqlError") = True
                data("sqlErrorText") = sqlSub.ToString
                Exit Sub
            End If
            ' With no restricting clause the filters form the whole body, or " 1=1 " keeps "where"
            ' valid. Otherwise the filters are ANDed in parentheses, and an empty result adds
            ' nothing.
            If restrictWhereClause.Length = 0 Then
                If sqlSub.ToString.Length = 0 Then
                    sqlWhere.Append(" 1=1 ")
                Else
                    sqlWhere.Append(sqlSub.ToString)
                End If
            Else
                If u.OverrideBlank(sqlSub).ToString.Trim.Length > 0 Then
                    sqlWhere.Append(" and (")
                    sqlWhere.Append(sqlSub.ToString)
                    sqlWhere.Append(") ")
                End If
            End If
            sqlWhere.Append(vbCrLf)
        End Sub

        ''' <summary>
        ''' Returns the SQL expression for a field. A custom field in cfFields1, cfFields2 or
        ''' cfFields3 maps to its table alias plus ".FieldValue", without brackets. Any other name
        ''' is bracketed unless it already holds "[". With addTwo, "_" plus the field name is
        ''' appended. For example, a plain "Color" gives "[Color]", or "[_Color]" with addTwo.
        ''' </summary>
        Private Function fieldNameWithBrackets(ByVal fieldName As String, ByVal addTwo As Boolean) As String
            Dim rtn As String = ""
            Dim useBrackets As Boolean = False
            Dim addBrackets As Boolean = True
            If cfFields1.Contains(fieldName) Or cfFields2.Contains(fieldName) Or cfFields3.Contains(fieldName) Then
                useBrackets = True
            End If
            If useBrackets Then
                rtn = getCFTableAlias(fieldName, -1) & ".FieldValue"
                addBrackets = False
            End If
            If addTwo Then
                rtn = rtn & "_" & fieldName
            End If
            If rtn.Length = 0 Then
                rtn = fieldName
            End If
            If rtn.IndexOf("[") > -1 Then
                addBrackets = False
            End If
            If addBrackets Then rtn = "[" & rtn & "]"
            Return rtn
        End Function

        ''' <summary>
        ''' Returns an empty value or an invariant-culture number unchanged and quotes anything
        ''' else. NumberStyles.Float allows sign, decimal point and exponent but not thousands
        ''' separators, so "1.5" and "1e3" stay bare while "1,5" becomes "'1,5'".
        ''' </summary>
        Private Function sqlNumberOrQuoted(ByVal val As String) As String
            Dim num As Decimal
            If val.Length = 0 OrElse Decimal.TryParse(val, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, num) Then
                Return val
            End If
            Return "'" & val & "'"
        End Function

        ''' <summary>
        ''' Keeps condDisplay a comma-separated list; it is called only for filters that produced
        ''' SQL.
        ''' </summary>
        Public Sub addCondDisplay(ByVal val As String)
            If condDisplay.Length = 0 Then
                condDisplay.Append(val)
            Else
                condDisplay.Append(", " & val)
            End If
        End Sub

        ''' <summary>
        ''' Starts from rptViewName and uses rptView("Name") as the table name inside the join
        ''' conditions. It adds one join for each key in cfFields1, cfFields2 and cfFields3, when
        ''' useCF1, useCF2 and useCF3 are set, with the group number passed as 1, 2 or 3. Timeline
        ''' joins follow when useTimelineFields is set.
        ''' </summary>
        Private Sub buildListingFrom()
            sqlFrom = New System.Text.StringBuilder
            sqlFrom.Append(" from " & rptViewName & vbCrLf)
            Dim baseTable As String = rptView("Name")

            Dim sJoin As String = ""

            If useCF1 Then
                Dim alias1 As String = ""
                Dim enum1 As IEnumerator = cfFields1.GetEnumerator
                While enum1.MoveNext
                    ' The joins come in the order the collection enumerates its keys.
                    alias1 = enum1.Current.Key
                    sJoin = getCFJoin(baseTable, alias1, 1)
                    sqlFrom.Append(sJoin & vbCrLf)
                End While
            End If
            If useCF2 Then
                Dim alias2 As String = ""
                Dim enum2 As IEnumerator = cfFields2.GetEnumerator
                While enum2.MoveNext
                    alias2 = enum2.Current.Key
                    sJoin = getCFJoin(baseTable, alias2, 2)
                    sqlFrom.Append(sJoin & vbCrLf)
                End While
            End If
            If useCF3 Then
                Dim alias3 As String = ""
                Dim enum3 As IEnumerator = cfFields3.GetEnumerator
                While enum3.MoveNext
                    alias3 = enum3.Current.Key
                    sJoin = getCFJoin(baseTable, alias3, 3)
                    sqlFrom.Append(sJoin & vbCrLf)
                End While
            End If

            If useTimelineFields Then
                ' Each segment becomes a derived table tbl0, tbl1, and so on. In it, every task's
                ' PlanComplete (formatted by CONVERT style 101) and its DueBy are joined, each
                ' followed by '|||', in PlanComplete order, using FOR XML PATH(''). The result is
                ' a column named after the full segment name. Substring(3) strips the "TL " prefix
                ' to match SegmentName, so "TL Design" looks up 'Design' and exposes [TL Design].
                ' The rows are limited to companyKey.
                For t As Integer = 0 To arrTLSegment.Count - 1
                    Dim segment As String = CStr(arrTLSegment(t))
                    sJoin = " LEFT OUTER JOIN (Select ProjectKey as tsProjectKey, (Select '' + CONVERT(VARCHAR(10), PlanComplete, 101) + ' ' + ISNULL(DueBy, '') + '|||'  AS [text()]   "
                    sJoin = sJoin & " From tTask t (nolock) inner join tTimelineSegment ts on t.TimelineSegmentKey = ts.TimelineSegmentKey Where t.ProjectKey = p.ProjectKey and ts.SegmentName = '" & segment.Substring(3) & "'"
                    sJoin = sJoin & " ORDER BY t.PlanComplete For XML PATH ('')) as [" & segment & "] from tProject p (nolock) Where p.CompanyKey = " & companyKey.ToString & ") as tbl" & t & " on " & baseTable & ".ProjectKey = tbl" & t & ".tsProjectKey"
                    sqlFrom.Append(sJoin & vbCrLf)
                Next 'segment
            End If
        End Sub

        ''' <summary>
        ''' DayOfWeek counts Sunday as 0, so the range runs from the Sunday before last to the most
        ''' recent Sunday, both inclusive. On a Wednesday (3) that is 10 days ago to 3 days ago; on
        ''' a Sunday it is 7 days ago to today.
        ''' </summary>
        Private Function buildLastWeekCondition() As String
            Dim lastWeekStart As Date = Today.AddDays(-1 * (7 + Today.DayOfWeek))
            Dim lastWeekEnd As Date = Today.AddDays(-1 * (Today.DayOfWeek))
            Return " BETWEEN '" & Format(lastWeekStart, "yyyy-MM-dd") & "' AND '" & Format(
            lastWeekEnd, "yyyy-MM-dd") & "'"
        End Function

    End Class
End Namespace
