' Builds the SQL FROM and WHERE text for a listing report, plus the date-range fragments that
' relative-date conditions use. buildListingWhere starts from restrictWhereClause and adds a
' quick-find OR group over the search fields. It sends each report condition either into the WHERE
' text through buildListingWhereCond or into calcAfterWhere for later HAVING use. The result goes
' into the shared sqlWhere builder, unless the parentheses don't balance, in which case
' data("sqlError") is set instead. buildListingFrom fills sqlFrom with one join per custom field
' in cfDir and one derived-table join per timeline segment. The date builders compute start and
' end days from the current day or the company's fiscal start month, then hand them to
' setDteCondition for date columns or emit a plain BETWEEN string otherwise.
#Region " Imports "

Imports System.Math
Imports System.Text

Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Document
Imports GrapeCity.ActiveReports.Document.Section

#End Region

Namespace Reports.Framework.Platinum

Partial Public Class ReportingManager
	Inherits GALTEVIO.Framework.RemoteObjectHandler
	''' <summary>
	''' Used only to read the company preference row, whose FirstMonth column sets the start of the
	''' fiscal year in the fiscal date builders.
	''' </summary>
	Private pref As New GALTEVIO.Framework.Functions

#Region " Variables "

	'Quick Find
#End Region

#Region " Where Builder "

	''' <summary>
	''' Turns a pipe-delimited value list into OR'd LIKE tests, each matching the value wrapped in
	''' pipes; "A|B" gives " replaceMe_replaceMe LIKE '%|A|%' OR  replaceMe_replaceMe LIKE '%|B|%'".
	''' The placeholder column name must be substituted by the caller. An empty input still yields
	''' one test, against '%||%'.
	''' </summary>
	Private Function blowOutSelectCondition(ByVal val As String) As String
		Dim aryVal() As String = val.Split("|")
		Dim vals As String = ""

		For v As Integer = 0 To aryVal.Length - 1
			If v > 0 Then
				vals &= " OR "
			End If
			' Wrapping the value in pipes keeps "A" from matching a stored "|AB|"; single quotes
			' are doubled so the value stays inside the literal.
			vals &= " replaceMe_replaceMe LIKE '%|" & aryVal(v).Replace("'", "''") & "|%'"
		Next

		Return vals
	End Function

	''' <summary>
	''' Rebuilds sqlWhere from scratch on each call and appends to calcAfterWhere without clearing
	''' it. restrictWhereClause, searchFields, searchText, customFieldArr, rptConditions and
	''' columnInfo must be set before it runs.
	''' </summary>
	Private Sub buildListingWhere()
		'objects for reading fieldset
		'temp objects for holding data values
		Dim aField As ASObject
		Dim field As String
		Dim valueType As String = ""
		Dim sqlField As String = ""
		Dim sqlNot As String = ""
		Dim sqlOp As String = ""
		Dim sqlValue As String = ""
		Dim sqlCFValue As String = ""
		Dim sqlCalc As New StringBuilder
		Dim firstCond As Boolean = True
		Dim quickFind As New StringBuilder
		Dim cfAllFieldsRecordType As Boolean = False
		Dim cfAllCompaniesRecordType As Boolean = False
		Dim fieldName As String
		Dim CFwhere As String = ""

		' start search where with restruction where
		sqlWhere = New System.Text.StringBuilder
		' When the restriction is empty, a condition or "1=1" must follow later so that a bare "
		' where " is never left.
		sqlWhere.Append(" where " + restrictWhereClause)
		CFwhere = ""


		' Each comma-separated field becomes a case-insensitive substring test: fields "Name,
		' Code" and text "ab" give ( LOWER([Name]) like LOWER('%ab%') OR LOWER([Code]) like
		' LOWER('%ab%') ). A "]" in a field name is doubled so the name stays one bracketed
		' identifier.
		If searchFields.Length > 0 And searchText.Length > 0 Then
			Dim aryFields As String() = searchFields.Split(",")
			Dim n As Boolean = True
			Dim safeText As String = searchText.Replace("'", "''")

			For Each field In aryFields
				If n Then
					quickFind.Append(" ( LOWER([" & field.Trim.Replace("]", "]]") & "]) like LOWER('%" & safeText & "%')")
					n = False
				Else
					quickFind.Append(" OR LOWER([" & field.Trim.Replace("]", "]]") & "]) like LOWER('%" & safeText & "%')")
				End If
			Next
			quickFind.Append(" ) ")
		End If

		' Collects, by name, the custom fields that appear among the report conditions (matched on
		' columnName) and are flagged multiCheckBox = 1, for buildListingWhereCond. Hashtable.Add
		' throws if two such entries share a name.
		Dim multiCheckFields As New Hashtable
		For i As Integer = 0 To customFieldArr.Count - 1
			Dim cf = customFieldArr(i)
			Dim cfNode = findNode(rptConditions("children"), cf("name"), "columnName")
			If cfNode IsNot Nothing Then
				If cf("multiCheckBox") = 1 Then
					multiCheckFields.Add(cf("name"), cf)
				End If
			End If
		Next

		'determine the authorities needed
		Dim counter As Long = 0
		Dim rptObjFullName As String = permissions.FullName

		' ------------------------------
		' Build Where Clause Conditions
		' ------------------------------

		For Each aField In rptConditions("children")
			counter += 1

			' For columns flagged decrypt = "1", a non-empty parameter1 is encrypted in place on
			' the condition object, so the comparison uses the encrypted form of the value; the
			' condition set itself is changed by this call.
			If columnInfo(safeAsName(aField("name"))) IsNot Nothing Then
				If columnInfo(safeAsName(aField("name")))("decrypt") = "1" Then
					If aField("parameter1") <> "" Then aField("parameter1") = u.Encrypt(aField("parameter1"), True, False, False)
				End If
			End If

			' decide whether to use WHERE or HAVING clause
			If (u.OverrideBlank(aField("calcAfter"), 0, "")) = 0 Then
				'Normal WHERE clause 
				Dim wClauseTemp As String = buildListingWhereCond(aField, multiCheckFields)
				' Fragments are appended exactly as returned, so any AND/OR joining them must come
				' from buildListingWhereCond itself. Conditions with calcAfter set skip this step
				' and are kept for comparison on aggregated values.
				If Trim(wClauseTemp).Length > 0 Then
					sqlCalc.Append(wClauseTemp)
				End If
			Else
				'HAVING clause comparison (i.e., total > 10)	
				calcAfterWhere.Add(aField)
			End If
		Next

		CFwhere = ""
		sqlCalc.Append(CFwhere + sqlCFValue)

		' Insert the conditions into the WHERE clause
		If sqlCalc.Length > 0 And quickFind.Length > 0 Then sqlCalc.Append(" AND ")
		' Quick find is AND-ed after the condition text, so it narrows rather than widens the
		' user's criteria.
		If quickFind.Length > 0 Then sqlCalc.Append(quickFind.ToString)

		' Build out the candidate restriction:
		' If there is a custom restriction string in rptView, then (built-in restrictions) AND (condition 1) AND (condition 2)...
		' If no custom restriction string, just (condition 1) AND (condition 2)...
		If validateParenthesis(sqlCalc.ToString) = False Then
			'Insert error into data object instead of where clause - Parenthisis do not match for user in system.
			data("sqlError") = True
			' On unbalanced parentheses sqlWhere keeps only " where " plus the restriction, and
			' the offending text is returned through data.
			data("sqlErrorText") = sqlCalc.ToString
		Else
			'Insert into where clause

			If restrictWhereClause.Length = 0 Then
				' With no restriction and no criteria, "1=1" keeps " where " syntactically
				' complete.
				If sqlCalc.ToString.Length = 0 Then	' no restricted where and user has not entered any criteria so add true (1=1)
					sqlWhere.Append(" 1=1 ")
				Else
					sqlWhere.Append(sqlCalc.ToString)
				End If
			Else
				' With a restriction, the user criteria are wrapped in parentheses and AND-ed, so
				' an OR inside them cannot widen past the restriction.
				If u.OverrideBlank(sqlCalc).ToString.Trim.Length > 0 Then	' user has entered criteria so tack on
					sqlWhere.Append(" and (")
					sqlWhere.Append(sqlCalc.ToString)
					sqlWhere.Append(") ")
				End If
			End If

			sqlWhere.Append(vbCrLf)

			' this is to clean up what might be left on the where clause
			Dim newwhere As String = sqlWhere.ToString

			' Ordered, case-sensitive text replacements that drop empty parenthesis groups and
			' dangling and/or left by blank fragments; for example "( and a=1)" becomes "( a=1)".
			' They act on the whole clause, restriction included, and each sees the result of the
			' ones before it; upper-case "AND" is not touched.
			newwhere = newwhere.Replace("() and", "and")
			newwhere = newwhere.Replace("() or", "or")
			newwhere = newwhere.Replace("and )", ")")
			newwhere = newwhere.Replace("or )", ")")
			newwhere = newwhere.Replace("and ()", "and")
			newwhere = newwhere.Replace("or ()", "or")
			newwhere = newwhere.Replace("and (())", "")
			newwhere = newwhere.Replace("or (())", "")
			newwhere = newwhere.Replace("()", "")
			newwhere = newwhere.Replace("( and", "(")
			newwhere = newwhere.Replace("( or", "(")
			newwhere = newwhere.Replace("(and", "(")
			newwhere = newwhere.Replace("(or", "(")
			newwhere = newwhere.Replace(" and and", "and")
			newwhere = newwhere.Replace(" or or", "or")
			newwhere = newwhere.Replace("and)", ")")
			' " and () " plus CRLF is ten characters; removing the last nine keeps the preceding
			' space, and CRLF is then added back.
			If newwhere.EndsWith(" and () " & vbCrLf) Then newwhere = newwhere.Remove(newwhere.Length - 9) & vbCrLf

			' sqlWhere is refilled in place rather than replaced, so the same builder object holds
			' the cleaned text.
			sqlWhere.Remove(0, sqlWhere.Length)
			sqlWhere.Append(newwhere)
		End If
	End Sub

	''' <summary>
	''' Returns the SQL expression for a field. A custom field (findCFDir above 0) becomes its join
	''' alias plus ".FieldValue", left unbracketed; any other field is bracketed, e.g. "Due Date"
	''' with noSpaces gives "[DueDate]". For a non-custom field with addTwo, the result is "[_" plus
	''' the name, since the string is still empty when the suffix is added. Names already containing
	''' "[" are not bracketed again.
	''' </summary>
	Private Function fieldNameWithBrackets(ByVal fieldName As String, ByVal addTwo As Boolean, Optional ByVal noSpaces As Boolean = False, Optional ByVal checkISNULL As Boolean = False, Optional ByVal anyof As Boolean = False) As String
		'Determine if field should have a bracket around it or a cf value

		Dim retField As String = ""
		Dim isCF As Boolean = False
		Dim noBracket As Boolean = True
		Dim isString As Boolean = False
		Dim cfInfo As ASObject

		Dim i As Integer = findCFDir(fieldName)
		If i > 0 Then
			isCF = True

			If cfDir(i).Fields(fieldName) = "string" Or cfDir(i).Fields(fieldName) = "html" Then
				isString = True
			End If
		End If

		If isCF Then
			retField = getCFTableAlias(fieldName, -1) + ".FieldValue"
			noBracket = False
		End If

		If addTwo Then retField &= "_" & fieldName

		If retField.Length = 0 Then retField = fieldName
		If noSpaces Then retField = Replace(retField, " ", "")

		If retField.IndexOf("[") > -1 Then noBracket = False
		If noBracket Then retField = "[" & retField & "]"

		' For a custom field whose condition is 26, a multi-check value "|a|b|" becomes ",a,b,"
		' and then SUBSTRING from position 2 for LEN - 2 characters, giving "a,b".
		If anyof Then
			cfInfo = findNode(rptConditions("children"), fieldName, "name")
			If cfInfo Is Nothing Then
				cfInfo = New ASObject
			End If
			If isCF And u.OverrideBlank(cfInfo("condition"), 0, "") = 26 Then	' if search value from custom field is "anyof", then remove first & last character
				Dim tempField As ASObject = getCFObject(fieldName)
				If tempField("multiCheckBox") = 1 Then
					retField = " SUBSTRING(REPLACE(" & retField & ",'|',',')," & "2, LEN(" & retField & ") - 2) "
				Else
					retField = " SUBSTRING(" & retField & "," & "2, LEN(" & retField & ") - 2) "
				End If
			End If
		End If

		' Wrapping string and html custom fields in ISNULL makes a missing value compare as an
		' empty string.
		If isString And checkISNULL Then
			retField = "ISNULL(" & retField & ",'')"
		End If

		Return retField
	End Function

	''' <summary>
	''' Builds a comma-separated list in condDisplay; only the first value is appended without a
	''' separator.
	''' </summary>
	Public Sub addCondDisplay(ByVal val As String)
		If condDisplay.Length = 0 Then
			condDisplay.Append(val)
		Else
			condDisplay.Append(", " & val)
		End If
	End Sub

#End Region

#Region " From Builder "

	''' <summary>
	''' Rebuilds sqlFrom on each call. Custom-field slots run from 1 to MAX_CF, and each used slot
	''' adds one getCFJoin per key in its Fields collection, in enumeration order.
	''' </summary>
	Private Sub buildListingFrom()
		sqlFrom = New System.Text.StringBuilder
		sqlFrom.Append(" from " & rptViewName & vbCrLf)

		Dim viewName As String = rptView("Name")
		Dim cfArr As IEnumerator
		Dim prevJoin As String = ""
		Dim newJoin As String = ""

		' Add join for non-time fields
		For i As Integer = 1 To MAX_CF
			If cfDir(i).Use Then
				cfArr = cfDir(i).Fields.GetEnumerator
				While cfArr.MoveNext
					prevJoin = cfArr.Current.Key

					'the next statement is where the magic goes on
					newJoin = getCFJoin(viewName, prevJoin, i)

					sqlFrom.Append(newJoin & vbCrLf)
				End While
			End If
		Next

		If useTimelineFields Then

			For i As Integer = 0 To arrTLSegment.Count - 1
				Dim seg As String = arrTLSegment(i)

				' Each timeline segment adds a LEFT OUTER JOIN to a derived table tbl{i}, which
				' exposes the latest task PlanComplete for that segment per project; the left join
				' keeps projects that have no such task, with NULL in that column. The first three
				' characters of the entry are skipped when matching SegmentName, so an entry
				' "xyzPhase" matches 'Phase' but names its column [xyzPhase]; entries shorter than
				' three characters make Substring throw.
				newJoin = " LEFT OUTER JOIN (Select ProjectKey as tsProjectKey, (Select Max(t.PlanComplete) From tTask t (nolock) inner join tTimelineSegment ts on t.TimelineSegmentKey = ts.TimelineSegmentKey   "
				newJoin += " Where t.ProjectKey = p.ProjectKey and ts.SegmentName = '" + seg.Substring(3).Replace("'", "''") + "') as [" + seg.Replace("]", "]]") + "]"
				newJoin += " from tProject p (nolock) Where p.CompanyKey = " & companyKey.ToString & ") as tbl" & i & " on " + viewName & ".ProjectKey = tbl" & i & ".tsProjectKey "

				sqlFrom.Append(newJoin & vbCrLf)
			Next
		End If


	End Sub

#End Region

#Region " Date Builders "


	''' <summary>
	''' Callers pass DateTime values, which convert to date strings, so IsDate succeeds for them and
	''' dataType is the test that decides; only "date" and "datetime" qualify.
	''' </summary>
	Private Function chkDteEligible(ByVal dataType As String, ByVal dteParm1 As String, ByVal dteParm2 As String) As Boolean
		If IsDate(dteParm1) And IsDate(dteParm2) Then
			If dataType = "date" Or dataType = "datetime" Then
				Return True
			End If
		End If
		Return False
	End Function

	''' <summary>
	''' Returns an operator plus one or two N-prefixed literals. Formatting and assigning back to a
	''' DateTime sets the time to midnight. For UTC column types, the local day bounds are converted
	''' with u.ToUTCTime and the end is pushed to 23:59:59 (1439 minutes plus 59 seconds), so the
	''' whole local day is covered in UTC.
	''' </summary>
	Private Function setDteCondition(ByVal fldInfo As ASObject, ByVal dteTime1 As DateTime, ByVal dteTime2 As DateTime, ByVal dualDte As Boolean, Optional ByVal MathOp As String = "") As String
		Dim results As String
		Dim convertToUTC As Boolean = False
		If fldInfo IsNot Nothing Then
			If fldInfo("columnType") = "datetimeUTC" Or fldInfo("columnType") = "dateUTC" Or fldInfo("columnType") = "timeUTC" Then
				convertToUTC = True	' must compare utc converted to utc
			End If
		End If

		If dualDte Then
			'This is a between type operation
			dteTime1 = Format(dteTime1, "yyyy-MM-dd")
			dteTime2 = Format(dteTime2, "yyyy-MM-dd")

			If convertToUTC Then
				If IsDate(dteTime1) Then dteTime1 = u.ToUTCTime(dteTime1, timeZoneIndex)
				If IsDate(dteTime2) Then dteTime2 = u.ToUTCTime(dteTime2, timeZoneIndex)
				results = " BETWEEN N'" & dteTime1.ToString("yyyy-MM-dd HH:mm:ss") & "' AND N'" & dteTime2.AddMinutes(1439).AddSeconds(59).ToString("yyyy-MM-dd HH:mm:ss") & "'"
			Else
				results = " BETWEEN N'" & dteTime1.ToString("yyyy-MM-dd") & "' AND N'" & dteTime2.ToString("yyyy-MM-dd") & "'"	'incs2045 Added "N' to start of date and "'"
			End If
			' The relative-date builders pass no MathOp, so the result begins with two spaces
			' before BETWEEN; a value such as "NOT" would produce NOT BETWEEN.
			results = " " & MathOp & results

			' handle date math such as datework < date +2
			' > compares against the end of the day
		Else
			dteTime1 = Format(dteTime1, "yyyy-MM-dd")

			If convertToUTC Then
				If IsDate(dteTime1) Then dteTime1 = u.ToUTCTime(dteTime1, timeZoneIndex)
				' > and <= compare against the end of the day and >= and < against its start, so
				' the whole day falls on one side; = and <> become (NOT) BETWEEN the day's start
				' and end.
				Select Case MathOp
					Case ">"
						results = " " & MathOp & " N'" & dteTime1.AddMinutes(1439).AddSeconds(59).ToString("yyyy-MM-dd HH:mm:ss") & "'"
					Case ">="
						results = " " & MathOp & " N'" & dteTime1.ToString("yyyy-MM-dd HH:mm:ss") & "'"
					Case "<"
						results = " " & MathOp & " N'" & dteTime1.ToString("yyyy-MM-dd HH:mm:ss") & "'"
					Case "<="
						results = " " & MathOp & " N'" & dteTime1.AddMinutes(1439).AddSeconds(59).ToString("yyyy-MM-dd HH:mm:ss") & "'"
					Case "="
						results = " BETWEEN N'" & dteTime1.ToString("yyyy-MM-dd HH:mm:ss") & "' AND N'" & dteTime1.AddMinutes(1439).AddSeconds(59).ToString("yyyy-MM-dd HH:mm:ss") & "'"	'incs2045 Added "N' to start of date and "'"
					Case "<>"
						results = " NOT BETWEEN N'" & dteTime1.ToString("yyyy-MM-dd HH:mm:ss") & "' AND N'" & dteTime1.AddMinutes(1439).AddSeconds(59).ToString("yyyy-MM-dd HH:mm:ss") & "'"	'incs2045 Added "N' to start of date and "'"
					Case Else
						results = " " & MathOp & " N'" & dteTime1.ToString("yyyy-MM-dd HH:mm:ss") & "'"

				End Select
			Else
				' Without UTC conversion only the date part is written, so for a datetime column
				' "=" matches midnight of that day.
				results = " " & MathOp & " N'" & dteTime1.ToString("yyyy-MM-dd") & "'"	'incs2045 Added "N' to start of date and "'"
			End If
		End If

		Return results
	End Function

	Private Function buildLastWeekCondition(ByVal fldInfo As Object, ByVal dataType As Object) As String

		Dim dteTime1, dteTime2 As DateTime
		Dim results As String = String.Empty

		' (DayOfWeek + 6) Mod 7 counts days since Monday (Sunday gives 6). On a Wednesday it is 2,
		' so going back 9 days reaches the previous week's Monday and the end lands on its Sunday.
		dteTime1 = DateAdd(DateInterval.Day, -1 * (7 + (Users_Today.DayOfWeek + 6) Mod 7), Users_Today)
		dteTime2 = DateAdd(DateInterval.Day, 6, dteTime1)

		If chkDteEligible(dataType, dteTime1, dteTime2) Then
			results = setDteCondition(fldInfo, dteTime1, dteTime2, True)
		Else
			' Columns that are not date types get plain date strings without the N prefix.
			results = " BETWEEN '" & Format(dteTime1, "yyyy-MM-dd") _
						& "' AND '" & Format(dteTime2, "yyyy-MM-dd") & "'"
		End If

		Return results

	End Function

	Private Function buildThisWeekCondition(ByVal fldInfo As Object, ByVal dataType As Object) As String

		Dim dteTime1, dteTime2 As DateTime
		Dim results As String

		' On a Wednesday this goes back 2 days to Monday; on a Sunday, back 6 days.
		dteTime1 = DateAdd(DateInterval.Day, -1 * ((Users_Today.DayOfWeek + 6) Mod 7), Users_Today)
		dteTime2 = DateAdd(DateInterval.Day, 6, dteTime1)

		If chkDteEligible(dataType, dteTime1, dteTime2) Then
			results = setDteCondition(fldInfo, dteTime1, dteTime2, True)
		Else
			results = " BETWEEN '" & Format(dteTime1, "yyyy-MM-dd") _
						& "' AND '" & Format(dteTime2, "yyyy-MM-dd") & "'"
		End If

		Return results

	End Function

	Private Function buildNextWeekCondition(ByVal fldInfo As Object, ByVal dataType As Object) As String

		Dim dteTime1, dteTime2 As DateTime
		Dim results As String

		' On a Wednesday this goes forward 5 days to next Monday; on a Sunday, forward 1 day.
		dteTime1 = DateAdd(DateInterval.Day, 7 - (Users_Today.DayOfWeek + 6) Mod 7, Users_Today)
		dteTime2 = DateAdd(DateInterval.Day, 6, dteTime1)

		If chkDteEligible(dataType, dteTime1, dteTime2) Then
			results = setDteCondition(fldInfo, dteTime1, dteTime2, True)
		Else
			results = " BETWEEN '" & Format(dteTime1, "yyyy-MM-dd") _
						& "' AND '" & Format(dteTime2, "yyyy-MM-dd") & "'"
		End If

		Return results

	End Function

	Private Function buildThisMonthCondition(ByVal fldInfo As Object, ByVal dataType As Object) As String

		Dim dteTime1, dteTime2 As DateTime
		Dim results As String

		' Covers the first through the last day of the current month, with the last day taken from
		' u.LastDayOfMonth.
		dteTime1 = New DateTime(Users_Today.Year, Users_Today.Month, 1)
		dteTime2 = New DateTime(Users_Today.Year, Users_Today.Month, u.LastDayOfMonth(Users_Today.Month, Users_Today.Year))

		If chkDteEligible(dataType, dteTime1, dteTime2) Then
			results = setDteCondition(fldInfo, dteTime1, dteTime2, True)
		Else
			results = " BETWEEN '" & Format(dteTime1, "yyyy-MM-dd") _
						& "' AND '" & Format(dteTime2, "yyyy-MM-dd") & "'"
		End If

		Return results

	End Function

	Private Function buildNextMonthCondition(ByVal fldInfo As Object, ByVal dataType As Object) As String

		Dim dteTime1, dteTime2 As DateTime
		Dim results As String

		dteTime1 = New DateTime(Users_Today.Year, Users_Today.Month, 1)
		' Moving from the 1st avoids end-of-month clamping; December rolls into January of the
		' next year.
		dteTime1 = dteTime1.AddMonths(1)
		dteTime2 = New DateTime(dteTime1.Year, dteTime1.Month, u.LastDayOfMonth(dteTime1.Month, dteTime1.Year))

		If chkDteEligible(dataType, dteTime1, dteTime2) Then
			results = setDteCondition(fldInfo, dteTime1, dteTime2, True)
		Else
			results = " BETWEEN '" & Format(dteTime1, "yyyy-MM-dd") _
						& "' AND '" & Format(dteTime2, "yyyy-MM-dd") & "'"
		End If

		Return results

	End Function

	Private Function buildLastMonthCondition(ByVal fldInfo As Object, ByVal dataType As Object) As String

		Dim dteTime1, dteTime2 As DateTime
		Dim results As String

		dteTime1 = New DateTime(Users_Today.Year, Users_Today.Month, 1)
		' From January this moves back to December of the previous year.
		dteTime1 = dteTime1.AddMonths(-1)
		dteTime2 = New DateTime(dteTime1.Year, dteTime1.Month, u.LastDayOfMonth(dteTime1.Month, dteTime1.Year))

		If chkDteEligible(dataType, dteTime1, dteTime2) Then
			results = setDteCondition(fldInfo, dteTime1, dteTime2, True)
		Else
			results = " BETWEEN '" & Format(dteTime1, "yyyy-MM-dd") _
						& "' AND '" & Format(dteTime2, "yyyy-MM-dd") & "'"
		End If

		Return results

	End Function

	Private Function buildLastMonthYearToDateCondition(ByVal fldInfo As Object, ByVal dataType As Object) As String

		Dim dteTime1, dteTime2 As DateTime
		Dim firstMonth As Integer
		Dim results As String

		dteTime1 = New DateTime(Users_Today.Year, Users_Today.Month, 1)
		dteTime1 = dteTime1.AddMonths(-1)
		dteTime2 = New DateTime(dteTime1.Year, dteTime1.Month, u.LastDayOfMonth(dteTime1.Month, dteTime1.Year))

		' A blank FirstMonth is treated as 1. The end date is the last day of the previous month.
		' With FirstMonth 7 in March, the end is the last day of February, and July 1 of this year
		' is later than that, so the start becomes July 1 of the previous year.
		firstMonth = u.OverrideBlank(pref.GetPreferenceRow(Me.companyKey).Item("FirstMonth"), 1, "")
		dteTime1 = New DateTime(Users_Today.Year, firstMonth, 1)	'This sets to the start of the Fiscal Year this month
		If dteTime1 > dteTime2 Then
			dteTime1 = dteTime1.AddYears(-1)	'Need to get the Fiscal year that the end date falls in
		End If

		If chkDteEligible(dataType, dteTime1, dteTime2) Then
			results = setDteCondition(fldInfo, dteTime1, dteTime2, True)
		Else
			results = " BETWEEN '" & Format(dteTime1, "yyyy-MM-dd") _
						& "' AND '" & Format(dteTime2, "yyyy-MM-dd") & "'"
		End If

		Return results

	End Function

	Private Function buildFiscalYearToDateCondition(ByVal fldInfo As Object, ByVal dataType As Object) As String

		Dim dteTime1, dteTime2 As DateTime
		Dim firstMonth As Integer
		Dim results As String

		' The end is the server's Today(), while the start year comes from Users_Today.
		dteTime2 = Today()

		firstMonth = u.OverrideBlank(pref.GetPreferenceRow(Me.companyKey).Item("FirstMonth"), 1, "")
		dteTime1 = New DateTime(Users_Today.Year, firstMonth, 1)	'This sets to the start of the Fiscal Year this month
		If dteTime1 > dteTime2 Then
			dteTime1 = dteTime1.AddYears(-1)	'Need to get the Fiscal year that the end date falls in
		End If

		If chkDteEligible(dataType, dteTime1, dteTime2) Then
			results = setDteCondition(fldInfo, dteTime1, dteTime2, True)
		Else
			results = " BETWEEN '" & Format(dteTime1, "yyyy-MM-dd") _
						& "' AND '" & Format(dteTime2, "yyyy-MM-dd") & "'"
		End If

		Return results

	End Function

	Private Function buildFiscalQuarterToDateCondition(ByVal fldInfo As Object, ByVal dataType As Object) As String

		Dim dteTime1, dteTime2 As DateTime
		Dim firstMonth As Integer
		Dim results As String

		dteTime2 = Today()

		firstMonth = u.OverrideBlank(pref.GetPreferenceRow(Me.companyKey).Item("FirstMonth"), 1, "")
		' With FirstMonth 4 and an end in August, the start moves from April to July and stops
		' because 10 > 8. With FirstMonth 10 and an end in February, the start moves back from
		' October through July and April to January 1 of the same year.
		dteTime1 = New DateTime(dteTime2.Year, firstMonth, 1)	'This sets to the start of the Fiscal Year this month
		If firstMonth > dteTime2.Month Then
			'Need to get the Fiscal year that the end date falls in
			Do While dteTime1 > dteTime2
				dteTime1 = dteTime1.AddMonths(-3)	'Subtract quarters until it covers the end date
			Loop
		Else
			Do While Not (dteTime1.Month + 3) > dteTime2.Month
				dteTime1 = dteTime1.AddMonths(3)	'Add quarters until it covers the end date
			Loop
		End If

		If chkDteEligible(dataType, dteTime1, dteTime2) Then
			results = setDteCondition(fldInfo, dteTime1, dteTime2, True)
		Else
			results = " BETWEEN '" & Format(dteTime1, "yyyy-MM-dd") _
						& "' AND '" & Format(dteTime2, "yyyy-MM-dd") & "'"
		End If

		Return results

	End Function

#End Region


End Class

End Namespace
