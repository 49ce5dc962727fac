' Turns the saved report conditions for the current report key into SQL text for a listing query,
' and builds a readable summary of those conditions. buildListingWhere walks each condition node
' and converts its operator and parameters into a predicate. It places any parentheses and and/or
' connectors between the predicates, then writes the result into the shared sqlWhere builder after
' restrictWhereClause. The helpers give it bracketed column names, connectors, parenthesis runs
' and the last-week date range. buildListingFrom fills sqlFrom with the report view and joins
' chosen by the useNewCF, useCF1-3 and useTimelineFields flags. Condition text is gathered in
' condDisplay.
Imports System.Text
Imports System.Web
Imports GALTEVIO.Framework

Namespace Reports.Framework
Partial Public Class Services
	Inherits RemoteObjectHandler

	''' <summary>
	''' The result goes into sqlWhere as " where " plus restrictWhereClause plus the built filter.
	''' Parentheses are carried forward in parens and rightparens until a condition produces SQL.
	''' lastAndOr holds the connector to put before the next emitted predicate.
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
		' These user values are the right-hand sides for the isMe, isMyDepartment and isMyOffice
		' operators below.
		Dim currentUserName As String = u.OverrideBlank(permissions.FullName, "")
		Dim currentDeptName As String = u.OverrideBlank(CType(permissions.userASObject, Hashtable)("DepartmentName"), "")

		Dim currentOfficeName As String = u.OverrideBlank(CType(permissions.userASObject, Hashtable)("OfficeName"), "")

		sqlWhere = New StringBuilder
		sqlWhere.Append(" where " & restrictWhereClause)

		' Collects custom fields that have multiCheckBox = 1 and also appear as a condition
		' column, keyed by name. Hashtable.Add throws on a repeated key, so names in
		' customFieldArr must be unique.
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

		' Uses the userName entry from parms, with the current user's full name passed as the
		' alternative; isMe compares against this value.
		Dim logonUserName As String = u.OverrideBlank(CType(parms, Hashtable)("userName"), currentUserName)
		Dim conditionType As Integer


		For Each conditionNode In rptConditions.SelectNodes("S" & reportKey.ToString & "/prompts/condition")
			' Reset for each node; only the multi-checkbox "any of" branch clears it, because that
			' branch writes the full predicate including the field name.
			DMAUsesAnd = True
			paramValue1 = u.DBSafe(u.XMLGetAttrValue(conditionNode, "parameter1").Trim)
			' A parameter of "ALL", in any case, is treated as empty, so most operators then
			' produce no SQL and the condition is skipped.
			If paramValue1.ToUpper = "ALL" Then paramValue1 = ""
			paramValue2 = u.DBSafe(u.XMLGetAttrValue(conditionNode, "parameter2").Trim)
			If paramValue2.ToUpper = "ALL" Then paramValue2 = ""

			' firstParameter and secondParameter keep the unquoted values for the display text,
			' while paramValue1 and paramValue2 may be quoted for SQL below.
			firstParameter = paramValue1
            secondParameter = paramValue2

            columnName = u.DBSafe(u.XMLGetAttrValue(conditionNode, "columnName"))

			displayText = columnName & " "

			conditionType = Convert.ToInt16(u.XMLGetAttrValue(conditionNode, "condition"))
			dataType = u.XMLGetAttrValue(conditionNode, "dataType")
			' Registers the column as a custom field only when the condition has a value or uses
			' one of the numeric condition codes 24, 25 or 29.
			If paramValue1.Length > 0 Or conditionType = 24 Or conditionType = 25 Or conditionType = 29 Then
				addCF(columnName, u.XMLGetAttrValue(conditionNode, "dataType"))
			End If
			' Columns prefixed "TL " are recorded once each in arrTLSegment.
			If columnName.StartsWith("TL ") Then
				If arrTLSegment.Contains(columnName) = False Then arrTLSegment.Add(columnName)
			End If
			Dim parentD As String = ""
			Dim parentVD As String = ""

			' For the six LIKE-style operators the values stay unquoted, because their cases below
			' add the quotes and wildcards themselves; for example, BeginsWith "Ab" becomes LIKE
			' 'Ab%'.
			If conditionType = QueryTokens.BeginsWith _
			 Or conditionType = QueryTokens.DoesNotBeginWith _
			 Or conditionType = QueryTokens.EndsWith _
			 Or conditionType = QueryTokens.DoesNotEndWith _
			 Or conditionType = QueryTokens.Contains _
			 Or conditionType = QueryTokens.DoesNotContain Then

				sqlCondition = ""

			Else
				' "Any of" values are also left unquoted here, since that case splits them on "|"
				' and quotes each part itself.
				If u.XMLGetAttrValue(conditionNode, "condition") = QueryTokens.DoesAnyOf Then

				Else
					If u.XMLGetAttrValue(conditionNode, "dataType").ToLower = "string" Or u.XMLGetAttrValue(conditionNode, "dataType").ToLower = "date" Then

						If u.XMLGetAttrValue(conditionNode, "dataType") = "date" Then
							' Only the display copies get the SQL-formatted date; paramValue1 and
							' paramValue2 are still quoted from the values as entered.
							firstParameter = u.FormatDate(paramValue1, s.Culture, FormatDateTypes.SQLString)
							secondParameter = u.FormatDate(paramValue2, s.Culture, FormatDateTypes.SQLString)
						End If

						' Multi-checkbox columns hold comma-delimited lists, so a value is wrapped
						' as a LIKE pattern: "Red" becomes '%,Red,%'. parentD and parentVD keep
						' the bare value for the display text.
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
						' Non-string, non-date values are quoted only when IsNumeric rejects them,
						' so 42 stays 42 and abc becomes 'abc'.
						If paramValue1.Length > 0 AndAlso Not IsNumeric(paramValue1) Then
							paramValue1 = "'" & paramValue1 & "'"
						End If
						If paramValue2.Length > 0 AndAlso Not IsNumeric(paramValue2) Then
							paramValue2 = "'" & paramValue2 & "'"
						End If
					End If
				End If
			End If

			sqlCondition = ""
			Select Case u.XMLGetAttrValue(conditionNode, "condition")
				Case QueryTokens.Are
					If multiCheckBoxList.Contains(columnName) Then
						If paramValue1.Length > 0 Then
							sqlCondition = " LIKE " & paramValue1
							displayText &= "= " & parentD
						End If
					Else
						If paramValue1.Length > 0 Then
							' Quoted Yes/No values are upper-cased for both SQL and display; for
							' example, 'Yes' becomes 'YES'.
							If paramValue1 = "'Yes'" Or paramValue1 = "'No'" Then
								paramValue1 = paramValue1.ToUpper
								firstParameter = paramValue1
							End If
							sqlCondition = " = " & paramValue1
							displayText &= "= " & firstParameter
						End If
					End If

				Case QueryTokens.AreNot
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
				Case QueryTokens.IsBetween
					If paramValue1.Length > 0 And paramValue2.Length > 0 Then
						sqlCondition = " BETWEEN " & paramValue1 & " AND " & paramValue2
						displayText &= "between " & firstParameter & " and " & secondParameter
					End If
				Case QueryTokens.IsNotBetween
					If paramValue1.Length > 0 And paramValue2.Length > 0 Then
						sqlCondition = " NOT BETWEEN " & paramValue1 & " AND " & paramValue2
						displayText &= "not between " & firstParameter & " and " & secondParameter
					End If
				Case QueryTokens.LargerThan
					If paramValue1.Length > 0 Then
						sqlCondition = " > " & paramValue1
						displayText &= "> " & firstParameter
					End If
				Case QueryTokens.LessThan
					If paramValue1.Length > 0 Then
						sqlCondition = " < " & paramValue1
						displayText &= "< " & firstParameter
					End If
				Case QueryTokens.LargerOrEqualTo
					If paramValue1.Length > 0 Then
						sqlCondition = " >= " & paramValue1
						displayText &= ">= " & firstParameter
					End If
				Case QueryTokens.LessOrEqualTo
					If paramValue1.Length > 0 Then
						sqlCondition = " <= " & paramValue1
						displayText &= "<= " & firstParameter
					End If
				Case QueryTokens.BeginsWith
					If paramValue1.Length > 0 Then
						sqlCondition = " LIKE " & "'" & paramValue1 & "%'"
						displayText &= "begins with " & firstParameter
					End If
				Case QueryTokens.DoesNotBeginWith
					If paramValue1.Length > 0 Then
						sqlCondition = " NOT LIKE " & "'" & paramValue1 & "%'"
						displayText &= "does not begin with " & firstParameter
					End If
				Case QueryTokens.EndsWith
					If paramValue1.Length > 0 Then
						sqlCondition = " LIKE " & "'%" & paramValue1 & "'"
						displayText &= "ends with " & firstParameter
					End If
				Case QueryTokens.DoesNotEndWith
					If paramValue1.Length > 0 Then
						sqlCondition = " NOT LIKE " & "'%" & paramValue1 & "'"
						displayText &= "does not end with " & firstParameter
					End If
				Case QueryTokens.Contains
					If paramValue1.Length > 0 Then
						sqlCondition = " LIKE " & "'%" & paramValue1 & "%'"
						displayText &= "contains " & firstParameter
					End If
				Case QueryTokens.DoesNotContain
					If paramValue1.Length > 0 Then
						sqlCondition = " NOT LIKE " & "'%" & paramValue1 & "%'"
						displayText &= "does not contain " & firstParameter
					End If
				Case QueryTokens.IsAfter
					If paramValue1.Length > 0 Then
						sqlCondition = " > " & paramValue1
						displayText &= "is after " & firstParameter
					End If
				Case QueryTokens.IsBefore
					If paramValue1.Length > 0 Then
						sqlCondition = " < " & paramValue1
						displayText &= "is before " & firstParameter
					End If
				Case QueryTokens.IsOnOrAfter
					If paramValue1.Length > 0 Then
						sqlCondition = " >= " & paramValue1
						displayText &= "is on or after " & firstParameter
					End If
				Case QueryTokens.IsOnOrBefore
					If paramValue1.Length > 0 Then
						sqlCondition = " <= " & paramValue1
						displayText &= "is on or before " & firstParameter
					End If
				Case QueryTokens.IsOnOrAfterToday
					' The relative-date operators need no parameter, and they put the same
					' condition text into the display as into the SQL.
					sqlCondition = ON_OR_AFTER_TODAY_CONDITION
					displayText &= ON_OR_AFTER_TODAY_CONDITION
				Case QueryTokens.IsOnOrBeforeToday
					sqlCondition = ON_OR_BEFORE_TODAY_CONDITION
					displayText &= ON_OR_BEFORE_TODAY_CONDITION

				Case QueryTokens.BeginnigOfCalendarMonthToToday
					sqlCondition = MONTH_TO_DATE_CONDITION
					displayText &= "is month to date"

				Case QueryTokens.BeginningOfCalendarYearToToday
					sqlCondition = YEAR_TO_DATE_CONDITION
					displayText &= "is year to date"
				Case QueryTokens.IsToday
					sqlCondition = TODAY_CONDITION
					displayText &= TODAY_CONDITION
				Case QueryTokens.IsYesterday
					sqlCondition = YESTERDAY_CONDITION
					displayText &= YESTERDAY_CONDITION
				Case QueryTokens.DateIsInThePrevious7Days
					sqlCondition = buildLastWeekCondition()
					displayText &= buildLastWeekCondition()
				Case QueryTokens.IsBlank
					sqlCondition = " IS NULL "
					displayText &= "is blank"
				Case QueryTokens.IsNotBlank
					sqlCondition = " IS NOT NULL "
					displayText &= "is not null"
				Case QueryTokens.DoesAnyOf

					' Builds one LIKE predicate per "|"-separated value against the doubled field
					' name, joined with AND when customDMAUnited is set and OR otherwise. For
					' example, "A|B" on column Color gives [Color_Color] LIKE '%,A,%' OR
					' [Color_Color] LIKE '%,B,%'.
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
									If customDMAUnited Then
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
						' For ordinary columns the pieces become an IN list: "A| B" gives IN ('A',
						' 'B').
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
				Case QueryTokens.isMe
					' Embedded single quotes are doubled before the name is placed inside a SQL
					' string literal.
					sqlCondition = " = '" & u.OverrideBlank(Replace(logonUserName, "'", "''")) & "'"
					displayText &= "is me "
				Case QueryTokens.isMyDepartment
					' With no department or office on the user record, these conditions produce no
					' SQL and are skipped.
					If currentDeptName.Length > 0 Then

						sqlCondition = " = '" & u.OverrideBlank(Replace(currentDeptName, "'", "''")) & "'"
						displayText &= "is my department "
					End If
				Case QueryTokens.isMyOffice
					If currentOfficeName.Length > 0 Then
						sqlCondition = " = '" & u.OverrideBlank(Replace(currentOfficeName, "'", "''")) & "'"
						displayText &= "is my office "
					End If

			End Select
			' Parentheses accumulate across skipped conditions, so an opening bracket on a skipped
			' node still wraps the next emitted predicate.
			parens &= parenthesisAttr(conditionNode, "leftParenthesis", "("c)
			rightparens &= parenthesisAttr(conditionNode, "rightParenthesis", ")"c)

			If sqlCondition.Length > 0 Then


				' When DMAUsesAnd is False, sqlCondition already contains the field name, so only
				' the parentheses are added around it. The first emitted predicate is preceded by
				' a space instead of a connector.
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
					usingFieldName = fieldNameWithBrackets(columnName, False, False)

					' For new-style custom fields that are not strings, NULLs are replaced so that
					' comparisons work. Numeric fields use isnull(...,0) and turn IS NULL into =
					' 0. Date fields cast isnull(...,'') to datetime and turn IS NULL into = ''.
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
				' A node's own andOr becomes the connector placed after it, before the next
				' predicate that produces SQL.
				lastAndOr = conditionConnector(conditionNode)
				lastValueSet = sqlCondition

				addCondDisplay(displayText)
			Else
				' A skipped condition still emits its parentheses to keep the grouping balanced.
				' Its connector is taken over only if it closed a group.
				whereClause.Append(parens & rightparens)
				If rightparens.Length > 0 Then
					lastAndOr = conditionConnector(conditionNode)
				End If
				parens = ""
				rightparens = ""
			End If
		Next
		' Flushes parentheses still pending from trailing skipped conditions.
		whereClause.Append(parens & rightparens)
		Dim fullWhere As String = whereClause.ToString
		' The loops remove empty groups left by skipped conditions, and they repeat because
		' removing an inner pair can expose an outer one; for example, "(())" becomes "()" and
		' then "".
		While fullWhere.Contains("and ()")
			fullWhere = fullWhere.Replace("and ()", "")
		End While
		While fullWhere.Contains("or ()")
			fullWhere = fullWhere.Replace("or ()", "")
		End While
		While fullWhere.Contains("()")
			fullWhere = fullWhere.Replace("()", "")
		End While

		' Any @@@GETDATE@@@ placeholder in the assembled text becomes the SQL GETDATE() call.
		fullWhere = fullWhere.Replace("@@@GETDATE@@@", "GETDATE()")
		whereClause.Remove(0, whereClause.Length)
		whereClause.Append(fullWhere)

		' On unbalanced parentheses an HTML-encoded error with the clause is reported, and
		' sqlWhere keeps only " where " plus restrictWhereClause.
		If Not validateParenthesis(whereClause.ToString) Then
			appendError(HttpUtility.HtmlEncode("There are errors in your filter or calculated fields. Please verify they are correctly formatted. " & vbCrLf & vbCrLf & whereClause.ToString & "'"), "row", "", "")
		Else

			' Without a restriction, an empty filter becomes " 1=1 " so that " where " is still
			' followed by a predicate. With a restriction, the filter is ANDed on in parentheses
			' only when it is not blank.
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
	''' New-style custom fields map to the alias's FieldValue column, or FieldValue2 when
	''' comesFromGrouping is False, with no brackets and no suffix. Other names get "_name" appended
	''' when addTwo is set, and are then bracketed with "]" doubled; for example, a]b becomes
	''' [a]]b].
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
	''' Appends the text to condDisplay, with ", " before every entry except the first.
	''' </summary>
	Public Sub addCondDisplay(val As String)
		If condDisplay.Length = 0 Then
			condDisplay.Append(val)
		Else
			condDisplay.Append(", " & val)
		End If
	End Sub

	''' <summary>
	''' Only "and" or "or", in any case, is kept as written and padded with spaces; a missing or
	''' other value falls back to " and ".
	''' </summary>
	Private Function conditionConnector(conditionNode As System.Xml.XmlNode) As String
		Dim andOr As String = u.XMLGetAttrValue(conditionNode, "andOr").Trim
		If andOr.Equals("and", StringComparison.OrdinalIgnoreCase) Or andOr.Equals("or", StringComparison.OrdinalIgnoreCase) Then
			Return " " & andOr & " "
		End If
		Return " and "
	End Function

	''' <summary>
	''' Counts only parenChar in the attribute and returns that many of it, ignoring other
	''' characters; for example, "((x" gives "((" and an empty attribute gives "".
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
	''' Starts from rptViewName. In new custom-field mode, each field in an enabled set gets its own
	''' join from getCFJoin, with the set number 1 to 3. Otherwise each enabled set gets a single
	''' left join to its #cf temp table on that set's key field. The timeline join links the view's
	''' ProjectKey to #tl.
	''' </summary>
	Private Sub buildListingFrom()
		sqlFrom = New StringBuilder()
		sqlFrom.Append(" from " & rptViewName & vbCrLf)

		Dim vwName As String = u.XMLGetAttrValue(rptView.DocumentElement, "Name")
		Dim thisField As Object
		Dim thisJoin As String
		Dim lastField As String = ""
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

		If useTimelineFields Then
			sqlFrom.Append(" LEFT JOIN #tl tl ON " & u.XMLGetAttrValue(rptView.DocumentElement, "Name") & ".ProjectKey = tl.TLProjectKey" & vbCrLf)
		End If
	End Sub

	Private Function buildLastWeekCondition() As String
		Dim lastDayOfLastWeek As Date
		Dim firstDayOfLastWeek As Date
		Dim retString As String
		' Steps back to the Monday of the previous Monday-to-Sunday week: (DayOfWeek + 6) Mod 7
		' counts days since Monday. For a Wednesday that is 2, so the date moves back 9 days to
		' the prior Monday, and adding 6 gives the following Sunday. The earlier date is the one
		' held in lastDayOfLastWeek.
		lastDayOfLastWeek = Today.AddDays(-1 * (7 + (Today.DayOfWeek + 6) Mod 7))
		firstDayOfLastWeek = lastDayOfLastWeek.AddDays(6)
		retString = " BETWEEN '" & Format(lastDayOfLastWeek, "yyyy-MM-dd") & "' AND '" & Format(firstDayOfLastWeek, "yyyy-MM-dd") & "'"
		Return retString
	End Function
End Class
End Namespace
