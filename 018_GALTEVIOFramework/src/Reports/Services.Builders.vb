' Builds and runs the SQL for a report listing: buildListingWhere turns the report's prompt
' conditions into a WHERE clause, buildListingFrom adds joins for custom and timeline fields,
' buildListingGroupBy and buildListingOrderBy add grouping and sorting, and selectListingData
' joins sqlSelect, sqlFrom, sqlWhere, sqlGroupBy and sqlOrderBy, runs the text and stores the
' resulting table. Shared class state carries work between these steps. addCF fills cfFields1-3
' and the useCF flags, and "TL " columns collect in arrTLSegment. buildListingFrom, the
' createListingCFTable methods and createListingTLTable read that state, so they see only what the
' where and group-by builders registered before them. buildListingOrderBy starts from
' sqlOrderByGroups, so it relies on buildListingGroupBy having run. The get methods load lookup
' lists, view schemas and custom-field definitions into data, and buildListingWhere and
' getCFDataType search the customFieldArr that getCustomFields fills.
Namespace Reports
    Partial Public Class Services
        Inherits RemoteObjectHandler

        ' The listing and custom-field builders the other pieces call, as 004's newer copy of this
        ' class (GALTEVIO.Reports.Framework.Services) holds them.

        ' The Utilities helper under the names the older pieces call it by.
        Private ReadOnly Property l As Utilities
            Get
                ' l, Utils and Common all return this same u, so a call through any of the four
                ' names reaches one Utilities object.
                Return u
            End Get
        End Property

        Private ReadOnly Property Utils As Utilities
            Get
                Return u
            End Get
        End Property

        Private ReadOnly Property Common As Utilities
            Get
                Return u
            End Get
        End Property

        ''' <summary>
        ''' Reads every condition under S&lt;reportKey&gt;/prompts/condition in document order and
        ''' turns each into a SQL fragment plus a readable description. It joins the fragments with
        ''' parentheses and and/or connectors into whereClause, which is then appended to sqlWhere
        ''' after restrictWhereClause. Along the way it registers filtered custom fields through
        ''' addCF, collects "TL " columns in arrTLSegment and passes each applied condition's text
        ''' to addCondDisplay. buildListingFrom and the temp-table builders therefore depend on it
        ''' running first.
        ''' </summary>
        Private Sub buildListingWhere()

            Dim conditionNode As System.Xml.XmlNode
            Dim paramValue1 As String
            Dim paramValue2 As String
            Dim columnName As String
            Dim sqlCondition As String


            Dim displayText As String = ""
            Dim parens As String = ""
            Dim rightparens As String = ""
            Dim whereClause As New StringBuilder
            Dim lastValueSet As String = ""
            Dim lastAndOr As String = ""
            Dim firstParameter As String
            Dim secondParameter As String
            Dim DMAUsesAnd As Boolean = True
            Dim dataType As String
            Dim usingFieldName As String
            ' Fallback for logonUserName below; OverrideBlank turns a blank full name into an
            ' empty string.
            Dim currentUserName As String = u.OverrideBlank(permissions.FullName, "")

            ' sqlWhere is rebuilt on every call and restrictWhereClause goes first. When it is
            ' empty, the success branch after the loop supplies the first predicate, at least "
            ' 1=1 ", so the keyword always has something to qualify there.
            sqlWhere = New StringBuilder
            sqlWhere.Append(" where " & restrictWhereClause)

            ' Maps field name to its customFieldArr entry for each custom field that is both
            ' filtered in this report and has multiCheckBox = 1. Those columns hold
            ' comma-delimited lists and are matched with LIKE '%,value,%' below. Hashtable.Add
            ' throws if two qualifying entries share a name.
            Dim multiCheckBoxList As New Hashtable
            Dim j As Integer
            Dim thisC As Object
            For j = 0 To customFieldArr.Count - 1
                thisC = customFieldArr(j)
                If rptConditions.SelectSingleNode("S" & reportKey.ToString & "/prompts/condition[@columnName='" & thisC("name") & "']") IsNot Nothing Then
                    If thisC("multiCheckBox") = 1 Then
                        multiCheckBoxList.Add(thisC("name"), thisC)
                    End If
                End If
            Next

            ' The userName request parameter wins over the permission's full name; only the IsMe
            ' condition uses the result.
            Dim logonUserName As String = u.OverrideBlank(CType(parms, Hashtable)("userName"), currentUserName)
            Dim conditionType As Integer


            For Each conditionNode In rptConditions.SelectNodes("S" & reportKey.ToString & "/prompts/condition")
                ' Reset for every condition. Only the multi-checkbox AnyOf branch clears it,
                ' because that fragment already names the column in each LIKE and must not be
                ' prefixed with it again when appended.
                DMAUsesAnd = True
                ' A value of ALL in any letter case counts as no value, so operators that need a
                ' parameter produce no SQL for it.
                paramValue1 = u.DBSafe(u.XMLGetAttrValue(conditionNode, "parameter1").Trim)
                If paramValue1.ToUpper = "ALL" Then paramValue1 = ""
                paramValue2 = u.DBSafe(u.XMLGetAttrValue(conditionNode, "parameter2").Trim)
                If paramValue2.ToUpper = "ALL" Then paramValue2 = ""

                ' firstParameter and secondParameter keep the unquoted text, reformatted for
                ' dates, for the description, while paramValue1 and paramValue2 are quoted for SQL
                ' below.
                firstParameter = paramValue1
                secondParameter = paramValue2

                columnName = u.DBSafe(u.XMLGetAttrValue(conditionNode, "columnName"))

                displayText = columnName & " "

                ' Convert.ToInt16 throws on a blank or non-numeric condition attribute, and
                ' nothing in this method catches it.
                conditionType = Convert.ToInt16(u.XMLGetAttrValue(conditionNode, "condition"))
                dataType = u.XMLGetAttrValue(conditionNode, "dataType")
                ' addCF ignores names without a custom-field prefix (getCFNumber gives 0), so
                ' ordinary columns pass through this call with no effect.
                If paramValue1.Length > 0 Or conditionType = 24 Or conditionType = 25 Or conditionType = 29 Then
                    addCF(columnName, u.XMLGetAttrValue(conditionNode, "dataType"))
                End If
                ' Each distinct "TL " column becomes a datetime column of the #tl table that
                ' createListingTLTable builds and buildListingFrom joins.
                If columnName.StartsWith("TL ") Then
                    If arrTLSegment.Contains(columnName) = False Then arrTLSegment.Add(columnName)
                End If
                Dim parentD As String = ""
                Dim parentVD As String = ""

                ' The six pattern operators keep their parameter unquoted because their Case below
                ' wraps it in a quoted LIKE pattern itself.
                If conditionType = CONDITION_TYPE.BeginsWith _
                 Or conditionType = CONDITION_TYPE.DoesNotBeginWith _
                 Or conditionType = CONDITION_TYPE.EndsWith _
                 Or conditionType = CONDITION_TYPE.DoesNotEndWith _
                 Or conditionType = CONDITION_TYPE.Contains _
                 Or conditionType = CONDITION_TYPE.DoesNotContain Then

                    sqlCondition = ""

                Else
                    ' AnyOf is also left unquoted here, because its branch splits the raw
                    ' pipe-separated list and quotes each item separately.
                    If u.XMLGetAttrValue(conditionNode, "condition") = CONDITION_TYPE.AnyOf Then

                    Else
                        ' String and date values are quoted. Dates are first rewritten by
                        ' u.FormatDate into the SQL string form for s.Culture, and that form also
                        ' appears in the description through firstParameter and secondParameter.
                        If u.XMLGetAttrValue(conditionNode, "dataType").ToLower = "string" Or u.XMLGetAttrValue(conditionNode, "dataType").ToLower = "date" Then

                            If u.XMLGetAttrValue(conditionNode, "dataType") = "date" Then
                                firstParameter = u.FormatDate(paramValue1, s.Culture, FormatDateTypes.SQLString)
                                secondParameter = u.FormatDate(paramValue2, s.Culture, FormatDateTypes.SQLString)
                            End If

                            ' Multi-checkbox columns store comma-delimited lists, so a value is
                            ' wrapped in a pattern that requires commas on both sides. For
                            ' example, Red becomes '%,Red,%', which matches a stored ",Blue,Red,"
                            ' but not ",DarkRed,". parentD and parentVD keep the bare value for
                            ' the description.
                            If multiCheckBoxList.Contains(columnName) Then
                                If paramValue1.Length > 0 Then
                                    parentD = paramValue1
                                    paramValue1 = "'%," & paramValue1 & ",%'"
                                End If
                                If paramValue2.Length > 0 Then
                                    parentVD = paramValue2
                                    paramValue2 = "'%," & paramValue2 & ",%'"
                                End If
                            Else
                                If paramValue1.Length > 0 Then
                                    paramValue1 = "'" & paramValue1 & "'"
                                End If
                                If paramValue2.Length > 0 Then
                                    paramValue2 = "'" & paramValue2 & "'"
                                End If
                            End If
                        Else
                            ' Other data types quote only what IsNumeric rejects: 12.5 stays bare,
                            ' while abc becomes 'abc'.
                            If paramValue1.Length > 0 AndAlso Not IsNumeric(paramValue1) Then
                                paramValue1 = "'" & paramValue1 & "'"
                            End If
                            If paramValue2.Length > 0 AndAlso Not IsNumeric(paramValue2) Then
                                paramValue2 = "'" & paramValue2 & "'"
                            End If
                        End If
                    End If
                End If

                ' An empty fragment after this Select means the condition contributes nothing but
                ' its parentheses.
                sqlCondition = ""
                Select Case u.XMLGetAttrValue(conditionNode, "condition")
                    Case CONDITION_TYPE.EqualTo
                        If multiCheckBoxList.Contains(columnName) Then
                            If paramValue1.Length > 0 Then
                                sqlCondition = " LIKE " & paramValue1
                                displayText &= "= " & parentD
                            End If
                        Else
                            If paramValue1.Length > 0 Then
                                ' Yes and No are upper-cased to 'YES' and 'NO'. firstParameter
                                ' takes the quoted form, so the description shows the quotes too.
                                If paramValue1 = "'Yes'" Or paramValue1 = "'No'" Then
                                    paramValue1 = paramValue1.ToUpper
                                    firstParameter = paramValue1
                                End If
                                sqlCondition = " = " & paramValue1
                                displayText &= "= " & firstParameter
                            End If
                        End If

                    Case CONDITION_TYPE.NotEqualTo
                        If multiCheckBoxList.Contains(columnName) Then
                            If paramValue1.Length > 0 Then
                                sqlCondition = " NOT LIKE " & paramValue1
                                displayText &= "<> " & parentD
                            End If
                        Else
                            If paramValue1.Length > 0 Then
                                sqlCondition = " <> " & paramValue1
                                displayText &= "<> " & firstParameter
                            End If
                        End If
                    ' Both ends are required; if either is blank the condition is skipped.
                    Case CONDITION_TYPE.Between
                        If paramValue1.Length > 0 And paramValue2.Length > 0 Then
                            sqlCondition = " BETWEEN " & paramValue1 & " AND " & paramValue2
                            displayText &= "between " & firstParameter & " and " & secondParameter
                        End If
                    Case CONDITION_TYPE.NotBetween
                        If paramValue1.Length > 0 And paramValue2.Length > 0 Then
                            sqlCondition = " NOT BETWEEN " & paramValue1 & " AND " & paramValue2
                            displayText &= "not between " & firstParameter & " and " & secondParameter
                        End If
                    Case CONDITION_TYPE.GreaterThan
                        If paramValue1.Length > 0 Then
                            sqlCondition = " > " & paramValue1
                            displayText &= "> " & firstParameter
                        End If
                    Case CONDITION_TYPE.LessThan
                        If paramValue1.Length > 0 Then
                            sqlCondition = " < " & paramValue1
                            displayText &= "< " & firstParameter
                        End If
                    Case CONDITION_TYPE.GreaterThanOrEqualTo
                        If paramValue1.Length > 0 Then
                            sqlCondition = " >= " & paramValue1
                            displayText &= ">= " & firstParameter
                        End If
                    Case CONDITION_TYPE.LessThanOrEqualTo
                        If paramValue1.Length > 0 Then
                            sqlCondition = " <= " & paramValue1
                            displayText &= "<= " & firstParameter
                        End If
                    ' The parameter is still unquoted here, so Ab becomes LIKE 'Ab%'. The other
                    ' pattern operators below only move the % signs.
                    Case CONDITION_TYPE.BeginsWith
                        If paramValue1.Length > 0 Then
                            sqlCondition = " LIKE " & "'" & paramValue1 & "%'"
                            displayText &= "begins with " & firstParameter
                        End If
                    Case CONDITION_TYPE.DoesNotBeginWith
                        If paramValue1.Length > 0 Then
                            sqlCondition = " NOT LIKE " & "'" & paramValue1 & "%'"
                            displayText &= "does not begin with " & firstParameter
                        End If
                    Case CONDITION_TYPE.EndsWith
                        If paramValue1.Length > 0 Then
                            sqlCondition = " LIKE " & "'%" & paramValue1 & "'"
                            displayText &= "ends with " & firstParameter
                        End If
                    Case CONDITION_TYPE.DoesNotEndWith
                        If paramValue1.Length > 0 Then
                            sqlCondition = " NOT LIKE " & "'%" & paramValue1 & "'"
                            displayText &= "does not end with " & firstParameter
                        End If
                    Case CONDITION_TYPE.Contains
                        If paramValue1.Length > 0 Then
                            sqlCondition = " LIKE " & "'%" & paramValue1 & "%'"
                            displayText &= "contains " & firstParameter
                        End If
                    Case CONDITION_TYPE.DoesNotContain
                        If paramValue1.Length > 0 Then
                            sqlCondition = " NOT LIKE " & "'%" & paramValue1 & "%'"
                            displayText &= "does not contain " & firstParameter
                        End If
                    ' These use the same operators as GreaterThan through LessThanOrEqualTo, with
                    ' date wording in the description.
                    Case CONDITION_TYPE.IsAfter
                        If paramValue1.Length > 0 Then
                            sqlCondition = " > " & paramValue1
                            displayText &= "is after " & firstParameter
                        End If
                    Case CONDITION_TYPE.IsBefore
                        If paramValue1.Length > 0 Then
                            sqlCondition = " < " & paramValue1
                            displayText &= "is before " & firstParameter
                        End If
                    Case CONDITION_TYPE.IsOnOrAfter
                        If paramValue1.Length > 0 Then
                            sqlCondition = " >= " & paramValue1
                            displayText &= "is on or after " & firstParameter
                        End If
                    Case CONDITION_TYPE.IsOnOrBefore
                        If paramValue1.Length > 0 Then
                            sqlCondition = " <= " & paramValue1
                            displayText &= "is on or before " & firstParameter
                        End If
                    ' These cases ignore both parameters, so they always yield a fragment, even
                    ' when the prompt was left empty.
                    Case CONDITION_TYPE.IsOnOrAfterToday
                        sqlCondition = ON_OR_AFTER_TODAY_CONDITION
                        displayText &= ON_OR_AFTER_TODAY_CONDITION
                    Case CONDITION_TYPE.IsOnOrBeforeToday
                        sqlCondition = ON_OR_BEFORE_TODAY_CONDITION
                        displayText &= ON_OR_BEFORE_TODAY_CONDITION

                    Case CONDITION_TYPE.MonthToDate
                        sqlCondition = MONTH_TO_DATE_CONDITION
                        displayText &= "is month to date"

                    Case CONDITION_TYPE.YearToDate
                        sqlCondition = YEAR_TO_DATE_CONDITION
                        displayText &= "is year to date"
                    Case CONDITION_TYPE.Today
                        sqlCondition = TODAY_CONDITION
                        displayText &= TODAY_CONDITION
                    Case CONDITION_TYPE.Yesterday
                        sqlCondition = YESTERDAY_CONDITION
                        displayText &= YESTERDAY_CONDITION
                    Case CONDITION_TYPE.LastWeek
                        ' buildLastWeekCondition reads Today on each call, so the SQL and the
                        ' description are computed separately.
                        sqlCondition = buildLastWeekCondition()
                        displayText &= buildLastWeekCondition()
                    ' Under useNewCF, these NULL tests are rewritten into comparisons with 0 or ''
                    ' for numeric and date custom fields when the fragment is appended.
                    Case CONDITION_TYPE.Blank
                        sqlCondition = " IS NULL "
                        displayText &= "is blank"
                    Case CONDITION_TYPE.NotBlank
                        sqlCondition = " IS NOT NULL "
                        displayText &= "is not null"
                    Case CONDITION_TYPE.AnyOf

                        ' For a multi-checkbox column, each pipe-separated item becomes its own
                        ' LIKE on the companion column from fieldNameWithBrackets(columnName,
                        ' True, False). The LIKEs are joined by OR, or by AND when customCalraRio
                        ' is set. Outside useNewCF, column X with A|B gives " ( [X_X] LIKE '%,A,%'
                        ' OR [X_X] LIKE '%,B,%') ".
                        If multiCheckBoxList.Contains(columnName) Then
                            If paramValue1.Length > 0 Then
                                Dim val() As String
                                Dim newVal As String = ""
                                Dim displayVal As String = ""

                                val = paramValue1.Split("|")
                                Dim x As Integer
                                For x = 0 To val.Length - 1
                                    If newVal.Length = 0 Then
                                        displayVal &= "'" & val(x).Trim & "'"

                                        newVal = newVal & " " & fieldNameWithBrackets(columnName, True, False) & " LIKE '%," & val(x).Trim & ",%'"
                                    Else
                                        displayVal &= "," & " '" & val(x).Trim & "'"
                                        If customCalraRio Then
                                            newVal = newVal & " AND " & fieldNameWithBrackets(columnName, True, False) & " LIKE '%," & val(x).Trim & ",%'"
                                        Else
                                            newVal = newVal & " OR " & fieldNameWithBrackets(columnName, True, False) & " LIKE '%," & val(x).Trim & ",%'"
                                        End If
                                    End If
                                Next
                                DMAUsesAnd = False
                                sqlCondition = " (" & newVal & ") "
                                displayText &= "any of " & displayVal
                            End If
                        Else
                            ' Other columns get an IN list with each trimmed item quoted, so A| B
                            ' becomes IN ('A', 'B'), and the description shows the same quoted
                            ' list.
                            If paramValue1.Length > 0 Then
                                Dim val() As String
                                Dim newVal As String = ""
                                val = paramValue1.Split("|")
                                Dim x As Integer
                                For x = 0 To val.Length - 1
                                    If newVal.Length = 0 Then
                                        newVal &= "'" & val(x).Trim & "'"
                                    Else
                                        newVal &= "," & " '" & val(x).Trim & "'"
                                    End If
                                Next
                                sqlCondition = " IN (" & newVal & ")"
                                displayText &= "any of " & newVal
                            End If
                        End If
                    Case CONDITION_TYPE.IsMe
                        ' Apostrophes in the user name are doubled before the name is placed
                        ' between quotes.
                        sqlCondition = " = '" & u.OverrideBlank(Replace(logonUserName, "'", "''")) & "'"
                        displayText &= "is me "

                End Select
                ' parenthesisAttr returns only the bracket characters counted from each attribute.
                ' Both strings are cleared once written out below, so they never carry into the
                ' next condition.
                parens &= parenthesisAttr(conditionNode, "leftParenthesis", "("c)
                rightparens &= parenthesisAttr(conditionNode, "rightParenthesis", ")"c)

                ' A fragment is joined to the text before it with the connector stored by the
                ' previously applied condition, and the first fragment gets only a leading space.
                ' lastValueSet only records whether anything has been appended yet.
                If sqlCondition.Length > 0 Then


                    ' While DMAUsesAnd is still True, the column reference goes before the
                    ' fragment. Otherwise the fragment from the AnyOf branch already contains it.
                    If multiCheckBoxList.Contains(columnName) Then
                        If DMAUsesAnd = True Then
                            If lastValueSet.Length > 0 Then
                                whereClause.Append(lastAndOr & parens & fieldNameWithBrackets(columnName, True, False) & sqlCondition & rightparens)
                            Else
                                whereClause.Append(" " & parens & fieldNameWithBrackets(columnName, True, False) & sqlCondition & rightparens)
                            End If
                        Else
                            If lastValueSet.Length > 0 Then
                                whereClause.Append(lastAndOr & parens & sqlCondition & rightparens)
                            Else
                                whereClause.Append(" " & parens & sqlCondition & rightparens)
                            End If
                        End If
                    Else
                        ' Plain columns are filtered on the bracketed name, while a custom field
                        ' under useNewCF resolves to its join alias's FieldValue2.
                        usingFieldName = fieldNameWithBrackets(columnName, False, False)

                        ' Under useNewCF, a numeric custom field is wrapped in isnull(..., 0) and
                        ' a date in cast(isnull(..., '') as datetime). Blank tests change to
                        ' match: IS NULL becomes = 0 or = '', and IS NOT NULL becomes <> 0 or <>
                        ' ''. A missing value therefore counts the same as zero or empty.
                        If useNewCF And dataType <> "string" And isCF(columnName) Then
                            If dataType = "numeric" Or dataType = "number" Then
                                usingFieldName = "isnull(" & usingFieldName & ", 0)"
                                If sqlCondition = " IS NULL " Then sqlCondition = " = 0 "
                                If sqlCondition = " IS NOT NULL " Then sqlCondition = " <> 0 "
                            ElseIf dataType = "date" Then
                                usingFieldName = "cast( isnull(" & usingFieldName & ", '') as datetime) "
                                If sqlCondition = " IS NULL " Then sqlCondition = " = '' "
                                If sqlCondition = " IS NOT NULL " Then sqlCondition = " <> '' "
                            End If
                        End If

                        If lastValueSet.Length > 0 Then
                            whereClause.Append(lastAndOr & parens & usingFieldName & sqlCondition & rightparens)
                        Else
                            whereClause.Append(" " & parens & usingFieldName & sqlCondition & rightparens)
                        End If
                    End If
                    parens = ""
                    rightparens = ""
                    ' The connector is read after appending, so each condition's andOr joins it to
                    ' whichever condition is appended next. The last condition's connector is
                    ' never used.
                    lastAndOr = conditionConnector(conditionNode)
                    lastValueSet = sqlCondition

                    ' Only conditions that produced SQL appear in the description list.
                    addCondDisplay(displayText)
                Else
                    ' A skipped condition still writes its parentheses so grouping stays balanced.
                    ' When it closes a group, its connector is taken, so the next fragment joins
                    ' after the closing bracket.
                    whereClause.Append(parens & rightparens)
                    If rightparens.Length > 0 Then
                        lastAndOr = conditionConnector(conditionNode)
                    End If
                    parens = ""
                    rightparens = ""
                End If
            Next
            whereClause.Append(parens & rightparens)
            Dim fullWhere As String = whereClause.ToString
            ' Removes a connector together with the empty group after it, which is left when every
            ' condition inside the group was skipped. String.Replace is case-sensitive, so only
            ' lower-case and/or are matched, and the While repeats until none remain.
            While fullWhere.Contains("and ()")
                fullWhere = fullWhere.Replace("and ()", "")
            End While
            While fullWhere.Contains("or ()")
                fullWhere = fullWhere.Replace("or ()", "")
            End While
            ' Any remaining empty pair is removed repeatedly, so (()) shrinks to () and then to
            ' nothing.
            While fullWhere.Contains("()")
                fullWhere = fullWhere.Replace("()", "")
            End While

            ' Every () was stripped above, including those of function calls. A fragment that
            ' needs GETDATE() therefore has to carry the @@@GETDATE@@@ placeholder, which becomes
            ' GETDATE() only here.
            fullWhere = fullWhere.Replace("@@@GETDATE@@@", "GETDATE()")
            whereClause.Remove(0, whereClause.Length)
            whereClause.Append(fullWhere)

            ' On unbalanced parentheses, the user conditions are left out of sqlWhere and an error
            ' is recorded. selectListingData checks the full statement again before running it.
            If Not validateParenthesis(whereClause.ToString) Then
                appendError(HttpUtility.HtmlEncode("There are errors in your filter or calculated fields. Please verify they are correctly formatted. " & vbCrLf & vbCrLf & whereClause.ToString & "'"), "row", "", "")
            Else

                ' Without restrictWhereClause, an empty condition set becomes where 1=1. With it,
                ' the conditions are ANDed on inside their own parentheses, or nothing is added
                ' when there are none.
                If restrictWhereClause.Length = 0 Then
                    If whereClause.ToString.Length = 0 Then
                        sqlWhere.Append(" 1=1 ")
                    Else
                        sqlWhere.Append(whereClause.ToString)
                    End If
                Else
                    If whereClause.ToString.Trim.Length > 0 Then
                        sqlWhere.Append(" and (")
                        sqlWhere.Append(whereClause.ToString)
                        sqlWhere.Append(") ")
                    End If
                End If
                sqlWhere.Append(vbCrLf)
            End If
        End Sub

        ''' <summary>
        ''' Returns how a column is referenced in SQL. A custom field under useNewCF becomes its
        ''' alias from getCFTableAlias plus .FieldValue for grouping or .FieldValue2 for filtering,
        ''' unbracketed and never suffixed. Any other name is bracketed with closing brackets
        ''' doubled. addTwo appends _&lt;name&gt; to reach the companion column the #cf temp tables
        ''' create, so Region with addTwo gives [Region_Region], and a]b without it gives [a]]b].
        ''' </summary>
        Private Function fieldNameWithBrackets(fieldName As String, addTwo As Boolean, Optional comesFromGrouping As Boolean = True) As String
            Dim fn As String = ""
            Dim isCF As Boolean = False
            Dim bKeepBrackets As Boolean = True

            If cfFields1.Contains(fieldName) Or cfFields2.Contains(fieldName) Or cfFields3.Contains(fieldName) Then isCF = True
            If isCF And useNewCF = True Then
                If comesFromGrouping Then
                    fn = getCFTableAlias(fieldName, -1) & ".FieldValue"
                Else
                    fn = getCFTableAlias(fieldName, -1) & ".FieldValue2"
                End If
                bKeepBrackets = False
                addTwo = False
            Else
                fn = fieldName
            End If
            If addTwo Then fn = fn & "_" & fieldName

            If bKeepBrackets Then fn = "[" & fn.Replace("]", "]]") & "]"
            Return fn
        End Function

        ''' <summary>
        ''' Builds condDisplay as a comma-separated list in the order conditions were applied, with
        ''' no separator before the first.
        ''' </summary>
        Public Sub addCondDisplay(val As String)
            If condDisplay.Length = 0 Then
                condDisplay.Append(val)
            Else
                condDisplay.Append(", " & val)
            End If
        End Sub

        ''' <summary>
        ''' Returns the andOr attribute padded with spaces when it is and or or in any case, keeping
        ''' its original case, so OR gives " OR ". A blank or any other value falls back to " and ".
        ''' </summary>
        Private Function conditionConnector(conditionNode As System.Xml.XmlNode) As String
            Dim andOr As String = u.XMLGetAttrValue(conditionNode, "andOr").Trim
            If andOr.Equals("and", StringComparison.OrdinalIgnoreCase) Or andOr.Equals("or", StringComparison.OrdinalIgnoreCase) Then
                Return " " & andOr & " "
            End If
            Return " and "
        End Function

        ''' <summary>
        ''' Counts only parenChar in the attribute and returns that many copies, so "( (" gives
        ''' "((", and a missing or blank attribute gives an empty string.
        ''' </summary>
        Private Function parenthesisAttr(conditionNode As System.Xml.XmlNode, attrName As String, parenChar As Char) As String
            Dim value As String = u.XMLGetAttrValue(conditionNode, attrName)
            Dim count As Integer = 0
            For Each c As Char In value
                If c = parenChar Then count += 1
            Next
            Return New String(parenChar, count)
        End Function

        ''' <summary>
        ''' Starts the FROM clause with rptViewName, but every join condition qualifies key columns
        ''' with the Name attribute of rptView's root element. The two must refer to the same source
        ''' for the joins to resolve.
        ''' </summary>
        Private Sub buildListingFrom()
            sqlFrom = New StringBuilder()
            sqlFrom.Append(" from " & rptViewName & vbCrLf)

            Dim vwName As String = u.XMLGetAttrValue(rptView.DocumentElement, "Name")
            Dim thisField As Object
            Dim thisJoin As String
            Dim lastField As String = ""
            ' Under useNewCF, each registered custom field gets its own derived-table join from
            ' getCFJoin. Otherwise, each entity in use joins its whole #cfN temp table on
            ' CustomFieldKey. addCF sets the useCF flags whenever it adds a field for that entity.
            If useNewCF Then
                If useCF1 Then
                    For Each thisField In cfFields1
                        lastField = thisField.Key
                        thisJoin = getCFJoin(vwName, lastField, 1)
                        sqlFrom.Append(thisJoin & vbCrLf)
                    Next
                End If
                If useCF2 Then
                    For Each thisField In cfFields2
                        lastField = thisField.Key
                        thisJoin = getCFJoin(vwName, lastField, 2)
                        sqlFrom.Append(thisJoin & vbCrLf)
                    Next
                End If
                If useCF3 Then
                    For Each thisField In cfFields3
                        lastField = thisField.Key
                        thisJoin = getCFJoin(vwName, lastField, 3)
                        sqlFrom.Append(thisJoin & vbCrLf)
                    Next
                End If

            Else
                If useCF1 Then
                    sqlFrom.Append(" left outer join #cf1 on " & u.XMLGetAttrValue(rptView.DocumentElement, "Name") & "." & cfKeyField1 & " = #cf1.CustomFieldKey" & vbCrLf)
                End If
                If useCF2 Then
                    sqlFrom.Append(" left outer join #cf2 on " & u.XMLGetAttrValue(rptView.DocumentElement, "Name") & "." & cfKeyField2 & " = #cf2.CustomFieldKey" & vbCrLf)
                End If
                If useCF3 Then
                    sqlFrom.Append(" left outer join #cf3 on " & u.XMLGetAttrValue(rptView.DocumentElement, "Name") & "." & cfKeyField3 & " = #cf3.CustomFieldKey" & vbCrLf)
                End If
            End If

            ' Joins the #tl table from createListingTLTable on the project key.
            If useTimelineFields Then
                sqlFrom.Append(" LEFT JOIN #tl tl ON " & u.XMLGetAttrValue(rptView.DocumentElement, "Name") & ".ProjectKey = tl.TLProjectKey" & vbCrLf)
            End If
        End Sub

        ''' <summary>
        ''' Returns a BETWEEN fragment covering the Monday to Sunday before the current week, as
        ''' yyyy-MM-dd literals computed from the server's Today.
        ''' </summary>
        Private Function buildLastWeekCondition() As String
            Dim lastDayOfLastWeek As Date
            Dim firstDayOfLastWeek As Date
            Dim retString As String
            ' (DayOfWeek + 6) Mod 7 is the number of days since Monday (Monday 0, Sunday 6), and 7
            ' more reaches the previous week's Monday. On a Wednesday (DayOfWeek 3), the offset is
            ' 7 + (3 + 6) Mod 7 = 9 days back. Adding 6 to that Monday gives the Sunday closing
            ' the range.
            lastDayOfLastWeek = Today.AddDays(-1 * (7 + (Today.DayOfWeek + 6) Mod 7))
            firstDayOfLastWeek = lastDayOfLastWeek.AddDays(6)
            retString = " BETWEEN '" & Format(lastDayOfLastWeek, "yyyy-MM-dd") & "' AND '" & Format(firstDayOfLastWeek, "yyyy-MM-dd") & "'"
            Return retString
        End Function

        ''' <summary>
        ''' Fills two clauses from the report's groups. sqlOrderByGroups always lists each group's
        ''' bracketed name. sqlGroupBy is built only when the groupBy advanced option equals 1, and
        ''' then it also takes every field whose groupBy attribute is 3 or missing, since blank
        ''' defaults to 3. alreadyGrouped is shared by both loops so that only the first item goes
        ''' without a comma.
        ''' </summary>
        Private Sub buildListingGroupBy()

            sqlGroupBy = New StringBuilder
            sqlOrderByGroups = New StringBuilder
            Dim n As XmlNode
            Dim alreadyGrouped As Boolean = False
            Dim groupByName As String = ""
            Dim calcFieldSelectName As String = ""

            For Each n In rptGroups.SelectNodes("group")
                groupByName = u.XMLGetAttrValue(n, "name")

                ' check if group by is TL
                If groupByName.StartsWith("TL ") Then
                    ' Duplicates are skipped, so a segment that is both grouped and filtered
                    ' yields one #tl column.
                    If arrTLSegment.Contains(groupByName) = False Then
                        arrTLSegment.Add(groupByName)
                    End If
                End If

                If alreadyGrouped = False Then
                    ' A missing option counts as 0, so grouping is off unless the option is
                    ' exactly 1.
                    If u.OverrideNull(rptAdvancedOptions("groupBy"), 0L) = 1 Then

                        ' get the group by row, for calculated fields, group by the formula, not the alias
                        If u.OverrideBlank(u.XMLGetAttrValue(n, "calculated"), "0") = "1" Then
                            calcFieldSelectName = getCalculatedFieldName(n)
                            sqlGroupBy.Append(calcFieldSelectName)
                        Else
                            sqlGroupBy.Append(fieldNameWithBrackets(groupByName, False, True)) ' group null are saved as spaces
                        End If

                    End If

                    ' Ordering uses the group's bracketed name even for calculated groups, which
                    ' is the select alias rather than the formula that GROUP BY uses.
                    sqlOrderByGroups.Append(bracketName(u.XMLGetAttrValue(n, "name")))
                    alreadyGrouped = True
                Else
                    If u.OverrideNull(rptAdvancedOptions("groupBy"), 0L) = 1 Then

                        ' get the group by row, for calculated fields, group by the formula, not the alias
                        If u.OverrideBlank(u.XMLGetAttrValue(n, "calculated"), "0") = "1" Then
                            calcFieldSelectName = getCalculatedFieldName(n)
                            sqlGroupBy.Append(", " & calcFieldSelectName)
                        Else
                            sqlGroupBy.Append(", " & fieldNameWithBrackets(groupByName, False, True)) ' group null are saved as spaces
                        End If

                    End If

                    sqlOrderByGroups.Append(", " & bracketName(u.XMLGetAttrValue(n, "name")))
                End If

            Next

            If u.OverrideNull(rptAdvancedOptions("groupBy"), 0L) = 1 Then
                For Each n In rptFields.SelectNodes("field")

                    If u.OverrideBlank(u.XMLGetAttrValue(n, "groupBy"), "3") = "3" Then

                        ' Calculated fields group by the formula in their description node, with
                        ' custom-field references rewritten by fixCalculatedCF. The text passes
                        ' through u.DBSafe rather than the u.scrubFreeSQLParameter used by
                        ' getCalculatedFieldName.
                        If u.OverrideBlank(u.XMLGetAttrValue(n, "calculated"), "0") = "1" Then
                            groupByName = u.XMLGetNodeValue(n, "description", Nothing)
                            If useNewCF Then groupByName = fixCalculatedCF(groupByName)
                            If alreadyGrouped = False Then
                                sqlGroupBy.Append(u.DBSafe(groupByName))
                                alreadyGrouped = True
                            Else
                                sqlGroupBy.Append(", " & u.DBSafe(groupByName))
                            End If
                        Else
                            groupByName = u.XMLGetAttrValue(n, "name")
                            If alreadyGrouped = False Then
                                sqlGroupBy.Append(fieldNameWithBrackets(groupByName, False, True))
                                alreadyGrouped = True
                            Else
                                sqlGroupBy.Append(", " & fieldNameWithBrackets(groupByName, False, True))
                            End If
                        End If

                    End If
                Next
            End If

            ' The keywords are prefixed only when something was appended, so a report without
            ' groups leaves both clauses empty.
            If sqlGroupBy.Length > 0 Then sqlGroupBy.Insert(0, " group by ")
            If sqlOrderByGroups.Length > 0 Then sqlOrderByGroups.Insert(0, " order by ")

        End Sub

        ''' <summary>
        ''' Returns a calculated group's formula from its description node, with custom-field
        ''' references turned into join-alias columns under useNewCF, after passing it through
        ''' u.scrubFreeSQLParameter.
        ''' </summary>
        Private Function getCalculatedFieldName(ByVal field As XmlNode) As String

            Dim selectStatement As String
            selectStatement = u.XMLGetNodeValue(field, "description", Nothing)
            If useNewCF Then selectStatement = fixCalculatedCF(selectStatement)
            Return u.scrubFreeSQLParameter(selectStatement, False)

        End Function

        ''' <summary>
        ''' Starts from the group ordering in sqlOrderByGroups, so buildListingGroupBy has to run
        ''' first, then appends each entry of sorts. Each value is split on the pipe: part 0 is
        ''' appended, and part 1 is searched for in the clause built so far, with the entry skipped
        ''' when it is found. A column already ordered as a group is therefore not added twice, and
        ''' a value without a pipe makes arr(1) throw.
        ''' </summary>
        Private Sub buildListingOrderBy()

            Dim arr() As String
            Dim n As Short = 0
            Dim orderbyClause As String = sqlOrderByGroups.ToString() ' get the groups name, i.e. [gname] etc.

            sqlOrderBy = New StringBuilder
            If orderbyClause.Length = 0 Then
                If sorts.Count > 0 Then
                    sqlOrderBy.Append(" order by ")
                End If
            Else
                sqlOrderBy.Append(orderbyClause)
                n = n + 1
            End If

            If sorts.Count > 0 Then
                Dim entry As IDictionaryEnumerator = sorts.GetEnumerator
                While entry.MoveNext()
                    arr = entry.Value.ToString.Split("|"c)
                    ' With groups giving " order by [Region]" and a sort value "[Amount]
                    ' desc|[Amount]", [Amount] is not found yet, so the clause becomes " order by
                    ' [Region], [Amount] desc". n decides the comma and starts at 1 when group
                    ' ordering was copied.
                    If InStr(sqlOrderBy.ToString, arr(1)) = 0 Then
                        If n = 0 Then
                            sqlOrderBy.Append(" " & arr(0))
                        Else
                            sqlOrderBy.Append(", " & arr(0))
                        End If
                        n = n + 1
                    End If
                End While
            End If

        End Sub

        ''' <summary>
        ''' Finds the custom-field entity of a name by searching for each prefix anywhere in it,
        ''' trying 3, then 2, then 1, so the higher number wins where prefixes overlap. Entities 2
        ''' and 3 are tried only when their entity is configured. It returns 0 when nothing matches,
        ''' and addCF and the Select Cases elsewhere then do nothing.
        ''' </summary>
        Private Function getCFNumber(ByVal fieldName As String) As Int32
            Dim i As Int32 = 0
            If cfEntity3.Length > 0 Then
                If InStr(fieldName, cfPrefix3) > 0 Then
                    i = 3
                    Return i
                End If
            End If
            If cfEntity2.Length > 0 Then
                If InStr(fieldName, cfPrefix2) > 0 Then
                    i = 2
                    Return i
                End If
            End If
            If InStr(fieldName, cfPrefix1) > 0 Then
                i = 1
            End If
            Return i
        End Function

        ''' <summary>
        ''' Strips the leading part of a full custom-field name to get the definition name stored in
        ''' vCFValues.FieldName. Entity 1 drops the first three characters when cfLabel1 is empty.
        ''' Otherwise, and always for 2 and 3, it drops 3 + label length + 1 characters, so a
        ''' 4-character label keeps the text from the 9th character on. For 0, the name comes back
        ''' unchanged. The createListingCFTable methods repeat this arithmetic and need to stay in
        ''' step with it.
        ''' </summary>
        Private Function getCFFieldDefName(ByVal fieldName As String, Optional ByVal cfNumber As Int32 = -1) As String

            Dim cfDefName As String
            cfDefName = fieldName
            If cfNumber = -1 Then
                cfNumber = getCFNumber(fieldName)
            End If

            Select Case cfNumber

                Case 1
                    If Len(cfLabel1) = 0 Then
                        cfDefName = Mid(fieldName, 4)
                    Else
                        cfDefName = Mid(fieldName, 4 + cfLabel1.Length + 1)
                    End If
                Case 2
                    cfDefName = Mid(fieldName, 4 + cfLabel2.Length + 1)
                Case 3
                    cfDefName = Mid(fieldName, 4 + cfLabel3.Length + 1)
            End Select

            Return cfDefName

        End Function

        ''' <summary>
        ''' Brackets a name as a SQL identifier, doubling each closing bracket; Nothing becomes [].
        ''' </summary>
        Private Function bracketName(ByVal name As String) As String
            Return "[" & If(name, "").Replace("]", "]]") & "]"
        End Function

        ''' <summary>
        ''' Builds the alias for a field's derived-table join from cf, the entity number and the
        ''' definition name, bracketed, so entity 2 with Budget gives [cf2Budget]. getCFJoin and
        ''' fieldNameWithBrackets both call it, which keeps the join and its references matched.
        ''' </summary>
        Private Function getCFTableAlias(ByVal fieldName As String, Optional ByVal cfNumber As Int32 = -1) As String
            Dim cfAlias As String = ""
            Dim cfDefName As String = ""
            If cfNumber = -1 Then
                cfNumber = getCFNumber(fieldName)
            End If

            cfDefName = getCFFieldDefName(fieldName, cfNumber)
            cfAlias = bracketName("cf" & cfNumber.ToString & cfDefName)
            Return cfAlias
        End Function

        ''' <summary>
        ''' Builds the LEFT OUTER JOIN for one custom field under useNewCF. It selects a derived
        ''' table of that field's CustomFieldKey, FieldValue and FieldValue2, filtered by entity,
        ''' companyKey and escaped definition name, and joins it on reportName's key field for the
        ''' entity. The data type recorded by addCF, or string when absent, decides how FieldValue
        ''' is cast. Numeric reads vCFValuesNull and casts to decimal(24,4), date casts to datetime,
        ''' and anything else keeps the raw value. FieldValue2 is never cast.
        ''' </summary>
        Private Function getCFJoin(ByVal reportName As String, ByVal fieldName As String, Optional ByVal cfNumber As Int32 = -1) As String
            Dim cfJoin As String = ""
            Dim cfDefName As String = ""
            Dim cfTableAlias As String = ""
            Dim cfKeyField As String = ""
            Dim cfEntity As String = ""
            Dim cfDataType As String = "string"

            If cfNumber = -1 Then
                cfNumber = getCFNumber(fieldName)
            End If

            Select Case cfNumber

                Case 1
                    cfKeyField = cfKeyField1
                    cfEntity = cfEntity1
                    If cfFields1.ContainsKey(fieldName) Then
                        cfDataType = CStr(cfFields1(fieldName))
                    End If
                Case 2

                    cfKeyField = cfKeyField2
                    cfEntity = cfEntity2
                    If cfFields2.ContainsKey(fieldName) Then
                        cfDataType = CStr(cfFields2(fieldName))
                    End If

                Case 3

                    cfKeyField = cfKeyField3
                    cfEntity = cfEntity3
                    If cfFields3.ContainsKey(fieldName) Then
                        cfDataType = CStr(cfFields3(fieldName))
                    End If

            End Select

            cfDefName = getCFFieldDefName(fieldName, cfNumber)
            cfTableAlias = getCFTableAlias(fieldName, cfNumber)

            cfJoin = "left outer join (select  CustomFieldKey"

            Select Case cfDataType
                Case "numeric", "number"
                    cfJoin = cfJoin & ", cast (FieldValue as decimal(24,4)) as FieldValue"
                    cfJoin = cfJoin & ", FieldValue2 from vCFValuesNull Where Entity =" & "'" & u.SQLEscape(cfEntity) & "'" & " and EntityKey = " & companyKey & " and FieldName = '" & u.SQLEscape(cfDefName) & "'"
                Case "date"
                    cfJoin = cfJoin & ", cast (FieldValue as datetime) as FieldValue"
                    cfJoin = cfJoin & ", FieldValue2 from vCFValues Where Entity =" & "'" & u.SQLEscape(cfEntity) & "'" & " and EntityKey = " & companyKey & " and FieldName = '" & u.SQLEscape(cfDefName) & "'"
                Case Else
                    cfJoin = cfJoin & ", FieldValue"
                    cfJoin = cfJoin & ", FieldValue2 from vCFValues Where Entity =" & "'" & u.SQLEscape(cfEntity) & "'" & " and EntityKey = " & companyKey & " and FieldName = '" & u.SQLEscape(cfDefName) & "'"
            End Select


            cfJoin = cfJoin & ") as " & cfTableAlias & "  on " & reportName & "." & cfKeyField
            cfJoin = cfJoin & " = " & cfTableAlias & ".CustomFieldKey"
            Return cfJoin
        End Function

        ''' <summary>
        ''' Looks up a field's type by name in customFieldArr, and the first match wins. A name not
        ''' found, including when getCustomFields has not filled the list, returns defaultDataType,
        ''' which is numeric unless given.
        ''' </summary>
        Private Function getCFDataType(ByVal fieldName As String, Optional ByVal defaultDataType As String = "numeric") As String

            Dim cfDT As String = defaultDataType
            Dim i As Integer

            Dim customField As Object
            Dim cfName As String
            For i = 0 To customFieldArr.Count - 1
                customField = customFieldArr(i)
                cfName = customField("name")
                If cfName = fieldName Then
                    cfDT = customField("type")
                    Exit For
                End If
            Next i

            Return cfDT

        End Function

        ''' <summary>
        ''' True only for names addCF has registered so far in any of the three entities; a custom
        ''' field not yet registered is not recognised.
        ''' </summary>
        Private Function isCF(ByVal fieldName As String) As Boolean
            Dim cfYN As Boolean = False
            If cfFields1.Contains(fieldName) Or cfFields2.Contains(fieldName) Or cfFields3.Contains(fieldName) Then
                cfYN = True
            End If
            Return cfYN
        End Function

        ' Custom Field stuff
        Private Sub addCF(ByVal fieldName As String, ByVal dataType As String)

            ' Records the field under the entity getCFNumber picks and turns on that entity's
            ' useCF flag. The first data type stored for a name is kept on later calls, and a name
            ' matching no prefix changes nothing.
            Dim cfNumber As Int32 = 0

            cfNumber = getCFNumber(fieldName)

            Select Case cfNumber

                Case 1
                    useCF1 = True
                    If Not cfFields1.Contains(fieldName) Then cfFields1.Add(fieldName, dataType)
                Case 2
                    useCF2 = True
                    If Not cfFields2.Contains(fieldName) Then cfFields2.Add(fieldName, dataType)
                Case 3
                    useCF3 = True
                    If Not cfFields3.Contains(fieldName) Then cfFields3.Add(fieldName, dataType)

            End Select

        End Sub

        ''' <summary>
        ''' Registers every custom field referenced as [name] inside a calculated formula. Splitting
        ''' on [ puts each name at the start of a piece, so "[n1] + [n2]" gives "", "n1] + " and
        ''' "n2]". A piece containing a prefix is cut at its first ], and the name is registered
        ''' with the type from getCFDataType. Pieces with no ] are ignored.
        ''' </summary>
        Private Sub addCalculatedCF(ByVal formula As String)
            Dim arr() As String
            arr = formula.Split("["c)
            Dim n As String
            Dim i As Integer
            Dim x As Integer
            Dim dataType As String
            For x = 0 To arr.Length - 1
                n = arr(x)
                If InStr(n, cfPrefix3) > 0 Then
                    i = InStr(n, "]")
                    If i > 0 Then
                        n = Mid(n, 1, i - 1)
                        dataType = getCFDataType(n)
                        addCF(n, dataType)
                    End If
                ElseIf InStr(n, cfPrefix2) > 0 Then
                    i = InStr(n, "]")
                    If i > 0 Then
                        n = Mid(n, 1, i - 1)
                        dataType = getCFDataType(n)
                        addCF(n, dataType)
                    End If
                ElseIf InStr(n, cfPrefix1) > 0 Then
                    i = InStr(n, "]")
                    If i > 0 Then
                        n = Mid(n, 1, i - 1)
                        dataType = getCFDataType(n)
                        addCF(n, dataType)
                    End If
                End If
            Next x
        End Sub

        ''' <summary>
        ''' Rewrites each [name] custom-field reference in a formula into cf&lt;N&gt;&lt;definition
        ''' name&gt;.FieldValue, the typed column of that field's join. The entity comes from the
        ''' prefix the piece contains, and the splitting matches addCalculatedCF. Replace changes
        ''' every occurrence at once, so [x] / 2, where x is an entity-1 field defined as Cost,
        ''' becomes cf1Cost.FieldValue / 2.
        ''' </summary>
        Private Function fixCalculatedCF(ByVal formula As String) As String
            Dim fixedFormula As String = formula
            Dim arr() As String
            arr = formula.Split("["c)
            Dim n As String
            Dim i As Integer
            Dim x As Integer
            Dim searchString As String
            Dim calcFieldName As String
            Dim cfDefName As String
            For x = 0 To arr.Length - 1
                n = arr(x)
                If InStr(n, cfPrefix3) > 0 Then
                    i = InStr(n, "]")
                    If i > 0 Then
                        searchString = "[" & Mid(arr(x), 1, i - 1) & "]"
                        cfDefName = Mid(arr(x), 1, i - 1)
                        cfDefName = getCFFieldDefName(cfDefName, 3)
                        calcFieldName = "cf3" & cfDefName & ".FieldValue"
                        fixedFormula = fixedFormula.Replace(searchString, calcFieldName)
                    End If
                ElseIf InStr(n, cfPrefix2) > 0 Then
                    i = InStr(n, "]")
                    If i > 0 Then
                        searchString = "[" & Mid(arr(x), 1, i - 1) & "]"
                        cfDefName = Mid(arr(x), 1, i - 1)
                        cfDefName = getCFFieldDefName(cfDefName, 2)
                        calcFieldName = "cf2" & cfDefName & ".FieldValue"
                        fixedFormula = fixedFormula.Replace(searchString, calcFieldName)
                    End If
                ElseIf InStr(n, cfPrefix1) > 0 Then
                    i = InStr(n, "]")
                    If i > 0 Then
                        searchString = "[" & Mid(arr(x), 1, i - 1) & "]"
                        cfDefName = Mid(arr(x), 1, i - 1)
                        cfDefName = getCFFieldDefName(cfDefName, 1)
                        calcFieldName = "cf1" & cfDefName & ".FieldValue"
                        fixedFormula = fixedFormula.Replace(searchString, calcFieldName)
                    End If
                End If
            Next x
            Return fixedFormula
        End Function

        ''' <summary>
        ''' Builds and fills the #cf1 temp table that buildListingFrom joins when useNewCF is off.
        ''' The table has one row per key of cfRootTable1 for the company and two columns per
        ''' entity-1 field: [k] for FieldValue and [k_k] for FieldValue2, typed from the recorded
        ''' data type. Nothing runs when cfFields1 is empty, and addCF sets useCF1 alongside adding
        ''' a field, so the join and the table appear together.
        ''' </summary>
        Private Sub createListingCFTable1()

            Dim sql As String
            sql = "create table #cf1 (CustomFieldKey int null"
            If cfFields1.Count > 0 Then

                Dim iFieldName As String
                Dim fieldName As String
                Dim k As String
                Dim v As String
                Dim en As System.Collections.IEnumerator = cfFields1.GetEnumerator

                ' first build the temp table

                Do While en.MoveNext
                    k = en.Current.Key
                    v = en.Current.Value
                    ' A type other than string, numeric, number or date adds no columns, so that
                    ' field's update below fails and is recorded only as a warning.
                    Select Case v
                        Case "string"

                            sql = sql & ", " & bracketName(k) & " varchar(8000) null"
                            sql = sql & ", " & bracketName(k & "_" & k) & " varchar(8000) null"

                        Case "numeric", "number" ' intentionally check both 'numeric' and 'number'

                            sql = sql & ", " & bracketName(k) & " decimal(24,4) null"
                            sql = sql & ", " & bracketName(k & "_" & k) & " decimal(24,4) null"

                        Case "date"

                            sql = sql & ", " & bracketName(k) & " datetime null"
                            sql = sql & ", " & bracketName(k & "_" & k) & " datetime null"

                    End Select
                Loop
                sql = sql & ")"
                Dim indx As String = "create index tempcfidx1 on #cf1(CustomFieldKey)"
                Dim insrt As String

                ' Keys are scoped to companyKey in four ways. tCompany and tUser go through
                ' OwnerCompanyKey, tStaff reads tUser by CompanyKey, purchase order details use
                ' their order's CompanyKey, and other tables use their own CompanyKey. Only keys
                ' above 0 are inserted.
                Select Case cfRootTable1
                    Case "tCompany", "tUser"
                        insrt = "Insert Into #cf1 (CustomFieldKey)" _
                            & " Select " & cfRootKeyField1 & " from " & cfRootTable1 & " (nolock)" _
                            & " Where " & cfRootKeyField1 & " > 0" _
                            & " and OwnerCompanyKey = " & companyKey
                    Case "tStaff"
                        insrt = "Insert Into #cf1 (CustomFieldKey)" _
                        & " Select " & cfRootKeyField1 & " from tUser (nolock)" _
                        & " Where " & cfRootKeyField1 & " > 0" _
                        & " and CompanyKey = " & companyKey
                    Case "tPurchaseOrderDetail"
                        insrt = "Insert Into #cf1 (CustomFieldKey)" _
                            & " Select pod." & cfRootKeyField1 & " from tPurchaseOrderDetail pod (nolock)" _
                            & " inner join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey" _
                            & " Where pod." & cfRootKeyField1 & " > 0" _
                            & " and po.CompanyKey = " & companyKey
                    Case Else
                        insrt = "Insert Into #cf1 (CustomFieldKey)" _
                            & " Select " & cfRootKeyField1 & " from " & cfRootTable1 & " (nolock)" _
                            & " Where " & cfRootKeyField1 & " > 0" _
                            & " and CompanyKey = " & companyKey
                End Select

                ' run the temp table creation sql
                d.RemoveParameters(False)
                ' Each statement is attempted even if an earlier one failed, and failures are
                ' recorded together with their SQL text. The per-field updates run only if d
                ' reports no errors afterwards.
                Try
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Catch ex As Exception
                    Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                    Me.appendError(HttpUtility.HtmlEncode("Temp Table:" & sql), "row", "", "")
                End Try
                Try
                    d.ExecNonQuery(CommandType.Text, indx, True)
                Catch ex As Exception
                    Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                    Me.appendError(HttpUtility.HtmlEncode("Temp Table Index:" & indx), "row", "", "")
                End Try
                Try
                    d.ExecNonQuery(CommandType.Text, insrt, True)
                Catch ex As Exception
                    Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                    Me.appendError(HttpUtility.HtmlEncode("Main Insert:" & insrt), "row", "", "")
                End Try
                If d.ErrorCount > 0 Then Exit Sub

                en = cfFields1.GetEnumerator
                Do While en.MoveNext
                    k = en.Current.Key
                    v = en.Current.Value
                    ' Uses the same arithmetic as getCFFieldDefName for entity 1, giving the
                    ' FieldName to look up in vCFValues.
                    If Len(cfLabel1) = 0 Then
                        fieldName = Mid(k, 4)
                    Else
                        fieldName = Mid(k, 4 + cfLabel1.Length + 1)
                    End If
                    ' Copies each value onto the matching key row, and rows with no value or a
                    ' blank FieldValue keep NULL. A failed update is only a warning, but the loop
                    ' stops once d reports errors.
                    iFieldName = "update #cf1" _
                        & " set " & bracketName(k) & " = FieldValue, " & bracketName(k & "_" & k) & " = FieldValue2" _
                        & " From vCFValues" _
                        & " Where vCFValues.FieldName = '" & u.SQLEscape(fieldName) & "'" _
                        & " and EntityKey = " & companyKey _
                        & " and Entity = '" & u.SQLEscape(cfEntity1) & "'" _
                        & " and #cf1.CustomFieldKey" & " = vCFValues.CustomFieldKey AND LEN(ISNULL(FieldValue, '')) > 0"
                    Try
                        d.ExecNonQuery(CommandType.Text, iFieldName, True)
                    Catch ex As Exception
                        Me.appendWarning(HttpUtility.HtmlEncode(ex.Message))
                    End Try
                    If d.ErrorCount > 0 Then Exit Sub
                Loop
            End If
        End Sub

        ''' <summary>
        ''' Works like createListingCFTable1 for entity 2 and #cf2, except that the definition name
        ''' always skips cfLabel2 and its separator, with no branch for an empty label.
        ''' </summary>
        Private Sub createListingCFTable2()

            Dim sql As String
            sql = "create table #cf2 (CustomFieldKey int null"
            If cfFields2.Count > 0 Then

                Dim iFieldName As String
                Dim fieldName As String
                Dim k As String
                Dim v As String
                Dim en As System.Collections.IEnumerator = cfFields2.GetEnumerator

                ' first build the temp table

                Do While en.MoveNext
                    k = en.Current.Key
                    v = en.Current.Value
                    Select Case v
                        Case "string"

                            sql = sql & ", " & bracketName(k) & " varchar(8000) null"
                            sql = sql & ", " & bracketName(k & "_" & k) & " varchar(8000) null"

                        Case "numeric", "number" ' intentionally check both 'numeric' and 'number'

                            sql = sql & ", " & bracketName(k) & " decimal(24,4) null"
                            sql = sql & ", " & bracketName(k & "_" & k) & " decimal(24,4) null"

                        Case "date"

                            sql = sql & ", " & bracketName(k) & " datetime null"
                            sql = sql & ", " & bracketName(k & "_" & k) & " datetime null"

                    End Select
                Loop
                sql = sql & ")"
                Dim indx As String = "create index tempcfidx2 on #cf2(CustomFieldKey)"
                Dim insrt As String

                Select Case cfRootTable2
                    Case "tCompany", "tUser"
                        insrt = "Insert Into #cf2 (CustomFieldKey)" _
                            & " Select " & cfRootKeyField2 & " from " & cfRootTable2 & " (nolock)" _
                            & " Where " & cfRootKeyField2 & " > 0" _
                            & " and OwnerCompanyKey = " & companyKey
                    Case "tStaff"
                        insrt = "Insert Into #cf2 (CustomFieldKey)" _
                        & " Select " & cfRootKeyField2 & " from tUser (nolock)" _
                        & " Where " & cfRootKeyField2 & " > 0" _
                        & " and CompanyKey = " & companyKey
                    Case "tPurchaseOrderDetail"
                        insrt = "Insert Into #cf2 (CustomFieldKey)" _
                            & " Select pod." & cfRootKeyField2 & " from tPurchaseOrderDetail pod (nolock)" _
                            & " inner join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey" _
                            & " Where pod." & cfRootKeyField2 & " > 0" _
                            & " and po.CompanyKey = " & companyKey
                    Case Else
                        insrt = "Insert Into #cf2 (CustomFieldKey)" _
                            & " Select " & cfRootKeyField2 & " from " & cfRootTable2 & " (nolock)" _
                            & " Where " & cfRootKeyField2 & " > 0" _
                            & " and CompanyKey = " & companyKey
                End Select

                ' run the temp table creation sql
                d.RemoveParameters(False)
                Try
                    d.ExecNonQuery(CommandType.Text, sql, True)
                Catch ex As Exception
                    Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                    Me.appendError(HttpUtility.HtmlEncode("Temp Table:" & sql), "row", "", "")
                End Try
                Try
                    d.ExecNonQuery(CommandType.Text, indx, True)
                Catch ex As Exception
                    Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                    Me.appendError(HttpUtility.HtmlEncode("Temp Table Index:" & indx), "row", "", "")
                End Try
                Try
                    d.ExecNonQuery(CommandType.Text, insrt, True)
                Catch ex As Exception
                    Me.appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                    Me.appendError(HttpUtility.HtmlEncode("Main Insert:" & insrt), "row", "", "")
                End Try
                If d.ErrorCount > 0 Then Exit Sub

                en = cfFields2.GetEnumerator
                Do While en.MoveNext
                    k = en.Current.Key
                    v = en.Current.Value
                    fieldName = Mid(k, 4 + cfLabel2.Length + 1)
                    iFieldName = "update #cf2" _
                        & " set " & bracketName(k) & " = FieldValue, " & bracketName(k & "_" & k) & " = FieldValue2" _
                        & " From vCFValues" _
                        & " Where vCFValues.FieldName = '" & u.SQLEscape(fieldName) & "'" _
                        & " and EntityKey = " & companyKey _
                        & " and Entity = '" & u.SQLEscape(cfEntity2) & "'" _
                        & " and #cf2.CustomFieldKey = vCFValues.CustomFieldKey AND LEN(ISNULL(FieldValue, '')) > 0"
                    Try
                        d.ExecNonQuery(CommandType.Text, iFieldName, True)
                    Catch ex As Exception
                        Me.appendWarning(HttpUtility.HtmlEncode(ex.Message))
                    End Try
                    If d.ErrorCount > 0 Then Exit Sub
                Loop
            End If
        End Sub

        ''' <summary>
        ''' Follows the same steps for entity 3 and #cf3. The create, index and key insert each
        ''' record their own error, and the per-field updates run only when d reports no errors.
        ''' Column names are bracketed directly rather than through bracketName.
        ''' </summary>
        Private Sub createListingCFTable3()
            'Create temp table
            Dim tempCol As String
            Dim fieldName As String
            Dim fieldType As String
            'Create a table one column at a time
            Dim sqlCreate As String = "create table #cf3 (CustomFieldKey int null"
            Dim sqlIndex As String
            Dim sqlInsert As String
            Dim sqlUpdate As String
            If (cfFields3.Count > 0) Then
                Dim en As System.Collections.IEnumerator = cfFields3.GetEnumerator()
                While (en.MoveNext())
                    tempCol = en.Current.Key
                    fieldType = en.Current.Value
                    Select Case fieldType
                        Case "string"
                            'Need a set of string fields and numeric fields
                            sqlCreate = sqlCreate & ", [" & tempCol & "] varchar(8000) null" 'String Value
                            sqlCreate = sqlCreate & ", [" & tempCol & "_" & tempCol & "] varchar(8000) null" 'Sort Value
                        Case "numeric", "number"
                            sqlCreate = sqlCreate & ", [" & tempCol & "] decimal(24,4) null" 'String Value
                            sqlCreate = sqlCreate & ", [" & tempCol & "_" & tempCol & "] decimal(24,4) null" 'Sort Value
                        Case "date"
                            'Need a set of date fields
                            sqlCreate = sqlCreate & ", [" & tempCol & "] datetime null" 'String Value
                            sqlCreate = sqlCreate & ", [" & tempCol & "_" & tempCol & "] datetime null" 'Sort Value
                    End Select
                End While
                sqlCreate = sqlCreate & ")"
                sqlIndex = "create index tempcfidx3 on #cf3(CustomFieldKey)"

                'Insert the Primary Key of the root table.  Some root tables have the
                'keyfield matching the table name (tBill) and others have the key field
                'defined as just "Key" (tTimer)
                Select Case cfRootTable3
                    Case "tCompany", "tUser"
                        sqlInsert = "Insert Into #cf3 (CustomFieldKey) " _
                                 & "Select " & cfRootKeyField3 _
                                 & " from " & cfRootTable3 & " (nolock) Where " & cfRootKeyField3 & " > 0 and OwnerCompanyKey = " & companyKey
                    Case "tStaff"
                        sqlInsert = "Insert Into #cf3 (CustomFieldKey) " _
                                 & "Select " & cfRootKeyField3 _
                                 & " from tUser (nolock) Where " & cfRootKeyField3 & " > 0 and CompanyKey = " & companyKey
                    Case "tPurchaseOrderDetail"
                        sqlInsert = "Insert Into #cf3 (CustomFieldKey) " _
                                 & "Select pod." & cfRootKeyField3 _
                                 & " from tPurchaseOrderDetail pod (nolock) inner join tPurchaseOrder po (nolock) on pod.PurchaseOrderKey = po.PurchaseOrderKey" _
                                 & " Where pod." & cfRootKeyField3 & " > 0 and po.CompanyKey = " & companyKey
                    Case Else
                        sqlInsert = "Insert Into #cf3 (CustomFieldKey) " _
                                 & "Select " & cfRootKeyField3 _
                                 & " from " & cfRootTable3 & " (nolock) Where " & cfRootKeyField3 & " > 0 and CompanyKey = " & companyKey
                End Select

                'Create the temp table.
                d.RemoveParameters(False)
                Try
                    d.ExecNonQuery(System.Data.CommandType.Text, sqlCreate, True)
                Catch ex As Exception
                    appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                    appendError(HttpUtility.HtmlEncode("Temp Table:" & sqlCreate), "row", "", "")
                End Try
                If True Then
                    'Create the temp table index.
                    Try
                        d.ExecNonQuery(System.Data.CommandType.Text, sqlIndex, True)
                    Catch ex As Exception
                        appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                        appendError(HttpUtility.HtmlEncode("Temp Table Index:" & sqlIndex), "row", "", "")
                    End Try
                End If

                'Load the primary key into the temp table.
                If True Then
                    Try
                        d.ExecNonQuery(System.Data.CommandType.Text, sqlInsert, True)
                    Catch ex As Exception
                        appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
                        appendError(HttpUtility.HtmlEncode("Main Insert:" & sqlInsert), "row", "", "")
                    End Try
                End If
                If d.ErrorCount > 0 Then
                Else
                    'Update each custom field
                    en = cfFields3.GetEnumerator()
                    While (en.MoveNext())
                        tempCol = en.Current.Key
                        fieldType = en.Current.Value
                        ' Definition name as computed by getCFFieldDefName for entity 3.
                        fieldName = Mid(tempCol, 4 + cfLabel3.Length + 1)
                        sqlUpdate = "update #cf3 set [" & tempCol & "] = FieldValue, [" & tempCol & "_" & tempCol & "] = FieldValue2" _
                                 & " From vCFValues Where vCFValues.FieldName = '" & SQLEscape(fieldName) & "' and EntityKey = " & companyKey _
                                 & " and Entity = '" & SQLEscape(cfEntity3) & "' and #cf3.CustomFieldKey = vCFValues.CustomFieldKey AND LEN(ISNULL(FieldValue, '')) > 0"
                        'Note: The "and" clause was added to the update statement due to an sql data type error, yet we should not be returning
                        'an blank literal values in the first place. Therefore the cause of the error is somewhere else. So I added in the
                        'blank check to avoid the error.
                        Try
                            d.ExecNonQuery(System.Data.CommandType.Text, sqlUpdate, True)
                        Catch ex As Exception
                            'Keep going
                            appendWarning(HttpUtility.HtmlEncode(ex.Message))
                        End Try
                        If d.ErrorCount > 0 Then Exit Sub
                    End While
                End If
            End If
        End Sub

        ''' <summary>
        ''' Builds #tl with one row per company project that has a task in some timeline segment,
        ''' and one datetime column per collected "TL " name. Each column holds the latest
        ''' PlanComplete among that project's tasks in the matching segment. The query gives segment
        ''' names the same 'TL ' prefix, which is how a column is matched to its segment rows. All
        ''' updates are sent as one batch, and with no segments collected the table has only the
        ''' project key.
        ''' </summary>
        Private Sub createListingTLTable()
            Dim timelineFieldsSQL As String = "SELECT 'TL ' + SegmentName AS SegmentName FROM tTimelineSegment (NOLOCK)" _
                                           & " WHERE CompanyKey = " & companyKey.ToString
            Dim timelineProjectsSQL As String = "SELECT t.TimelineSegmentKey, p.ProjectKey, 'TL ' + tl.SegmentName AS SegmentName, MAX(t.PlanComplete) AS TLComplete" _
                                             & " FROM tTask t (nolock)" _
                                             & " INNER JOIN tProject p (nolock) ON t.ProjectKey = p.ProjectKey" _
                                             & " INNER JOIN tTimelineSegment tl (nolock) ON t.TimelineSegmentKey = tl.TimelineSegmentKey" _
                                             & " WHERE p.CompanyKey = " & companyKey.ToString _
                                             & " GROUP BY t.TimelineSegmentKey, tl.SegmentName, p.ProjectKey"


            Dim timelineCreate As String = ""
            Dim timelineInsert As String = "INSERT INTO #tl (TLProjectKey)" _
                                            & " SELECT bt.ProjectKey" _
                                            & " FROM (" & timelineProjectsSQL & ") bt" _
                                            & " GROUP BY bt.ProjectKey"
            Dim timelineUpdate As String = ""

            'Need to build a variable dynamic select statement that either includes all of the custom fields or only the specific fields selected by the user.
            'Add the necessary header columns first

            timelineCreate = "CREATE TABLE #tl (TLProjectKey int NULL"

            Dim j As Integer
            Dim sTLSegment As String
            For j = 0 To arrTLSegment.Count - 1
                sTLSegment = CStr(arrTLSegment.Item(j))
                timelineCreate &= ", [" & sTLSegment & "] datetime NULL"
                timelineUpdate &= "UPDATE #tl SET [" & sTLSegment & "] = bl.TLComplete" _
                           & " FROM (" & timelineProjectsSQL & ") bl" _
                           & " INNER JOIN #tl ttl ON bl.ProjectKey = ttl.TLProjectKey" _
                           & " WHERE bl.SegmentName = '" & SQLEscape(sTLSegment) & "' "
            Next

            timelineCreate &= ")"

            ' One Try covers all three statements, so a failed create skips the insert and the
            ' updates, and only one error is recorded.
            Try
                d.ExecNonQuery(System.Data.CommandType.Text, timelineCreate, True)
                d.ExecNonQuery(System.Data.CommandType.Text, timelineInsert, True)
                If timelineUpdate.Length > 0 Then
                    d.ExecNonQuery(System.Data.CommandType.Text, timelineUpdate, True)
                End If
            Catch ex As Exception
                appendError(HttpUtility.HtmlEncode(ex.Message), "row", "", "")
            End Try
        End Sub

        ''' <summary>
        ''' Concatenates the five clauses in SELECT, FROM, WHERE, GROUP BY and ORDER BY order, so
        ''' each builder must already have produced its part. The statement is stored under
        ''' rptMgrSQL in response before it runs.
        ''' </summary>
        Private Sub selectListingData()
            Dim sql As String = sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString & sqlOrderBy.ToString
            ' Parallelism is limited to one unless the UseDOP app setting is true in any case; a
            ' missing setting counts as false.
            If OverrideBlank(GetAppSetting("UseDOP"), "false").ToLower <> "true" Then
                sql &= " option (maxdop 1)"
            End If
            ' Checks the whole statement, including select and calculated expressions, before
            ' sending it.
            If validateParenthesis(sql) = False Then
                appendError(HttpUtility.HtmlEncode("There are errors in your filter or calculated fields. Please verify they are correctly formatted. " & vbCrLf & vbCrLf & sql & "'"), "row", "", "")
                Exit Sub
            End If

            response.Add("rptMgrSQL", sql) 'Service level override to allow for debug reporting to store the executed query

            d.RemoveParameters(False)
            Try
                dt = d.ExecuteDataTable(System.Data.CommandType.Text, sql)
            Catch ex As Exception
                appendError(HttpUtility.HtmlEncode("There are errors in your filter or calculated fields. Please verify they are correctly formatted. Error = '" & ex.Message & vbCrLf & vbCrLf & "' Request = '" & sql & "'"), "row", "", "")
                Exit Sub
            End Try
            ' A negative ReturnValue from d is treated like an exception: an error is recorded and
            ' no data is stored.
            If d.ReturnValue < 0 Then
                appendError(HttpUtility.HtmlEncode("There are errors in your filter or calculated fields. Please verify they are correctly formatted. " & vbCrLf & vbCrLf & sql & "'"), "row", "", "")
                Exit Sub
            End If

            ' reportCount is the row count. With an export type above 0, the rows go to export()
            ' instead of being added to data as table.
            If d.Populated Then
                reportCount = dt.Rows.Count
                If exportType > 0 Then
                    export()
                Else
                    data.Add("table", dt)
                End If
            End If

        End Sub

        ''' <summary>
        ''' True when every ( has a later matching ) outside single-quoted text. A quote toggles
        ''' quote mode, so a doubled '' toggles twice and stays inside the string. The count going
        ''' below 0 fails at once, so "a = 'x)' and (b)" passes with 0, while ")(" fails on its
        ''' first character. Blank or Nothing, through OverrideBlank, counts as balanced, and
        ''' parentheses inside [ ] names are counted like any others.
        ''' </summary>
        Private Function validateParenthesis(ByVal sql As String) As Boolean
            Dim parenthesisCount As Integer
            Dim curChar As String
            Dim inQuote As Boolean = False

            sql = OverrideBlank(sql)
            If sql.Length = 0 Then
                Return True
            End If

            For i As Integer = 0 To sql.Length - 1
                curChar = sql.Substring(i, 1)
                If curChar = "'" Then
                    inQuote = Not inQuote
                ElseIf inQuote Then
                ElseIf curChar = "(" Then
                    parenthesisCount += 1
                ElseIf curChar = ")" Then
                    parenthesisCount -= 1
                End If
                If parenthesisCount < 0 Then
                    Return False
                End If
            Next
            Return parenthesisCount = 0
        End Function

        Private Sub getReportSecurityGroups()
            d.RemoveParameters(False)

            d.AddParameter("@List", "tRptSecurityGroup", 0, 0)
            d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
            If True Then
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
            End If
            If True Then
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            End If
            Dim dt As DataTable = d.ExecuteDataTable("spInitLoad")

            If d.Populated Then
                data.Add("tRptSecurityGroupListing", dt)
            Else
                data.Add("tRptSecurityGroupListing", New DataTable)
            End If
        End Sub

        ''' <summary>
        ''' Makes the same spInitLoad call for the listings list and stores the result under
        ''' listings.
        ''' </summary>
        Private Sub getListings()
            d.RemoveParameters(False)

            d.AddParameter("@List", "listings", 0, 0)
            d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
            If True Then
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
            End If
            If True Then
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            End If
            Dim dt As DataTable = d.ExecuteDataTable("spInitLoad")

            If d.Populated Then
                data.Add("listings", dt)
            Else
                data.Add("listings", New DataTable)
            End If
        End Sub

        ''' <summary>
        ''' Makes the same call for tReport.
        ''' </summary>
        Private Sub getCustomReports()
            d.RemoveParameters(False)

            d.AddParameter("@List", "tReport", 0, 0)
            d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
            If True Then
                d.AddParameter("@CompanyKey", companyKey, 0, 0)
            End If
            If True Then
                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
            End If
            Dim dt As DataTable = d.ExecuteDataTable("spInitLoad")

            If d.Populated Then
                data.Add("tReport", dt)
            Else
                data.Add("tReport", New DataTable)
            End If
        End Sub

        Private Sub getReportGroups()
            d.RemoveParameters(False)

            d.AddParameter("@List", "tReportGroup", 0, 0)
            d.AddParameter("@CheckTime", DBNull.Value, 0, 0)
            If True Then
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
            End If
            If True Then
                d.AddParameter("@UserKey", userKey, 0, 0)
            End If
            Dim dt As DataTable = d.ExecuteDataTable("spInitLoad")

            If d.Populated Then
                data.Add("tReportGroup", dt)
            Else
                data.Add("tReportGroup", New DataTable)
            End If

        End Sub

        ''' <summary>
        ''' Reads a view's column names and types without fetching rows, by running select * ...
        ''' where 1 = 2 and reading the DataSet's XML schema. The name may contain only letters,
        ''' digits, _, ., [ and ]. Otherwise, or if the query fails, an error is recorded and
        ''' nothing is added to data.
        ''' </summary>
        Private Sub getSchema(ByVal viewName As String)
            Dim ds As DataSet
            Dim xmlDoc As New System.Xml.XmlDocument
            Dim xmlElement As System.Xml.XmlNode
            Dim fieldHash As Hashtable
            Dim field As String
            Dim type As String

            d.RemoveParameters(False)
            If viewName Is Nothing OrElse Not System.Text.RegularExpressions.Regex.IsMatch(viewName, "^[A-Za-z0-9_\.\[\]]+$") Then
                appendError("The data view could not be found.", "row", "", "")
                Exit Sub
            End If
            Try
                ds = d.ExecuteDataset(CommandType.Text, "select * from " & viewName & " where 1 = 2")
            Catch ex As Exception
                appendError(HttpUtility.HtmlEncode("The data view could not be found.  Error = '" & ex.Message & "'"), "row", "", "")
                Exit Sub
            End Try
            If d.ReturnValue < 0 Then
                appendError("The data view could not be found.", "row", "", "")
                Exit Sub
            End If
            ' Dropping every xs: prefix lets the elements be walked without a namespace manager
            ' and shortens types such as xs:string to string.
            xmlDoc.LoadXml(Replace(ds.GetXmlSchema, "xs:", ""))

            'Need to decode the columns.
            For Each xmlElement In xmlDoc.DocumentElement.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild.FirstChild
                ' From the schema root, the six FirstChild steps reach the dataset element, its
                ' complexType and choice, the table element, its complexType and its sequence, so
                ' the loop visits one element per column. DataSet encodes characters not allowed
                ' in XML names as _xHHHH_. Only spaces and slashes are decoded back here, and
                ' other encoded characters stay in the name.
                field = Replace(XMLGetAttrValue(xmlElement, "name"), "_x0020_", " ")
                field = Replace(field, "_x002F_", "/")
                type = XMLGetAttrValue(xmlElement, "type")
                ' Only the first occurrence of a name is kept. schemaObj maps name to type, and
                ' schemaArr lists name/type tables in column order; neither is cleared here.
                If Not schemaObj.Contains(field) Then
                    schemaObj.Add(field, type)
                    fieldHash = New Hashtable
                    fieldHash.Add("name", field)
                    fieldHash.Add("type", type)
                    schemaArr.Add(fieldHash)
                End If
            Next
            data.Add("schemaObject", schemaObj)
            data.Add("schemaArray", schemaArr)
        End Sub

        ''' <summary>
        ''' Appends to customFieldArr the active custom-field definitions of entity 1 and, when
        ''' configured, entities 2 and 3. Each row is converted by getCustomFieldDef with that
        ''' entity's label, and rows whose DisplayType is 8 are skipped. Timeline segments are added
        ''' when useTimelineFields is set, and the whole list is then stored as customFields.
        ''' customFieldArr is not cleared here, and buildListingWhere and getCFDataType read it, so
        ''' they depend on this having run.
        ''' </summary>
        Private Sub getCustomFields(Optional ByVal addToViewFields As Boolean = False)
            Try
                Dim row As DataRowView
                Dim dv As DataView

                d.RemoveParameters(False)
                d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                d.AddParameter("@AssociatedEntity", cfEntity1, 0, 0)
                d.AddParameter("@Active", 1L, 0, 0)
                dv = d.ExecuteDataView("spCF_tFieldDefGetList")
                ' A Nothing view ends the method early, leaving customFields out of data while
                ' keeping whatever was already appended.
                If dv Is Nothing Then Exit Sub

                For Each row In dv
                    If row("DisplayType") <> 8 Then
                        customFieldArr.Add(getCustomFieldDef(row, cfLabel1, addToViewFields))
                    End If
                Next

                If cfEntity2.Length > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                    d.AddParameter("@AssociatedEntity", cfEntity2, 0, 0)
                    d.AddParameter("@Active", 1L, 0, 0)
                    dv = d.ExecuteDataView("spCF_tFieldDefGetList")
                    If dv Is Nothing Then Exit Sub

                    For Each row In dv
                        If row("DisplayType") <> 8 Then
                            customFieldArr.Add(getCustomFieldDef(row, cfLabel2, addToViewFields))
                        End If
                    Next
                End If

                If cfEntity3.Length > 0 Then
                    d.RemoveParameters(False)
                    d.AddParameter("@OwnerEntityKey", companyKey, 0, 0)
                    d.AddParameter("@AssociatedEntity", cfEntity3, 0, 0)
                    d.AddParameter("@Active", 1L, 0, 0)
                    dv = d.ExecuteDataView("spCF_tFieldDefGetList")
                    If dv Is Nothing Then Exit Sub

                    For Each row In dv
                        If row("DisplayType") <> 8 Then
                            customFieldArr.Add(getCustomFieldDef(row, cfLabel3, addToViewFields))
                        End If
                    Next
                End If

                If useTimelineFields Then   'Only call this if the timeline listing is actually selected
                    d.RemoveParameters(False)
                    dv = d.ExecuteDataView(CommandType.Text, "SELECT *, 'TL ' + SegmentName AS FieldName FROM tTimelineSegment (nolock) WHERE CompanyKey = " & companyKey.ToString)
                    If dv Is Nothing Then Exit Sub
                    ' Each segment becomes a date field named 'TL ' plus the segment name,
                    ' matching the columns createListingTLTable creates. These entries have no
                    ' multiCheckBox key, so the Hashtable indexer returns Nothing and
                    ' buildListingWhere never treats them as multi-checkbox.
                    For Each row In dv
                        Dim field As New Hashtable
                        field.Add("name", row("FieldName"))
                        field.Add("label", row("FieldName"))
                        field.Add("fieldName", row("FieldName"))
                        field.Add("valueList", "")
                        field.Add("entity", "timeline")
                        field.Add("type", "date")
                        field.Add("required", 0)
                        customFieldArr.Add(field)
                    Next
                End If

                data.Add("customFields", customFieldArr)

            Catch ex As Exception
                ' Any exception, including one from getCustomFieldDef, is recorded with its
                ' message as an error instead of propagating.
                appendError(ex.Message, "row", "", "")
            End Try
        End Sub

    End Class
End Namespace
