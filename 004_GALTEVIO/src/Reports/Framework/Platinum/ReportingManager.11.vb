' Turns one listing-report condition into a SQL WHERE fragment and a readable description of it.
' The field name is resolved through reportSQL, with extra steps for calculated fields. Date
' values are normalised and converted to UTC where needed, and each value is quoted according to
' its data type. A Select Case on the condition code then picks the operator, and the field
' expression is wrapped to handle NULLs. The class-level andOr carries the connector from one call
' to the next: each call prefixes the pending connector and then stores its own for the next
' condition. Conditions must therefore be passed in order.
#Region "Imports"
Imports GALTEVIO.Framework
Imports System.Web.HttpContext
Imports System.Data.SqlClient
Imports System.Text
Imports Microsoft

Imports com.thesilentgroup.fluorine

Imports System.Net.Mail
Imports System.Web
Imports System.Net.Security
Imports System.Security.Cryptography.X509Certificates
Imports GALTEVIO.Reports.Framework.Platinum.RQ
Imports System.Web.Mail

Imports GrapeCity.ActiveReports.Export.Excel.Section
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Html.Section
Imports GrapeCity.ActiveReports.Export.Text.Section
Imports GrapeCity.ActiveReports.Export.Pdf.Section
Imports GrapeCity.ActiveReports.Export.Word.Section

Imports GrapeCity.ActiveReports.Export.Pdf


#End Region


Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
    Inherits GALTEVIO.Framework.RemoteObjectHandler

#Region "Listing"
    'Combine the range conditions
    Private Function buildListingWhereCond(ByVal cond As ASObject, ByVal isMultiCheckBoxHASH As Hashtable) As String

        ' Set when the field is a UTC date or datetime column. The field expression is then
        ' shifted by the time-zone offset before it is cast to date.
        Dim isDTUTC As Boolean
        Dim isStringNull As Boolean
        ' Stays 0 unless the dateOffset customization is on and the condition is a prompt. When it
        ' is nonzero, the plain-string branch wraps the first value in DATEADD(day, offset, ...)
        ' instead of just quoting it.
        Dim np_dateOffset As Integer
        Dim ret As String
        ' Filled only for "any of" on CF fields. The text holds the placeholder
        ' replaceMe_replaceMe, which is later swapped for the final field expression, and the
        ' result replaces the normal field-plus-operator output.
        Dim calculatedDateSQL As String = ""
        ' val and val2 become the SQL literals, while valueSpec and valueSpec2 keep the forms
        ' shown in the criteria description.
        Dim val, val2, valueSpec, valueSpec2, fieldName As String

        ' Used only by "is me" (code 29). It switches to permissions.UserFullName when
        ' fullNameCond flags the resolved field as "true".
        Dim theField As String = permissions.FullName
        ' The department and office names feed codes 42 and 43. When either is blank, its
        ' condition produces no SQL at all.
        Dim theDepartment As String = u.OverrideBlank(permissions.userASObject("DepartmentName"), "")
        Dim theOfficeName As String = u.OverrideBlank(permissions.userASObject("OfficeName"), "")

        Dim conditionNum As Integer
        Dim criteriaDisplay As String = ""
        Dim leftParen As String = ""
        Dim rightParen As String = ""
        ' Receives at most one condition's output per call, plus any grouping parentheses.
        Dim conditionStr As New StringBuilder

        ' Stays True except in the multi-checkbox "any of" branch, which builds criteria that
        ' already contain the field name, so the field must not be prepended a second time.
        Dim first As Boolean = True

        Dim dateStr, strField As String
        Dim totalStr As New StringBuilder

        Dim prefix As String
        Dim isCalculated As Boolean = False
        Dim isCalculatedCF As Boolean = False
        Dim fldInfo As ASObject = Nothing

        first = True
        isCalculated = False
        isCalculatedCF = False

        ' "ALL" in either parameter, in any case, is treated as no value, so every value-taking
        ' condition then yields no SQL. For example, " all " trims to "all" and becomes "".
        val = u.DBSafe(u.OverrideBlank(cond("parameter1")).Trim())
        If val.ToUpper() = "ALL" Then
            val = ""
        End If
        val2 = u.DBSafe(u.OverrideBlank(cond("parameter2")).Trim())
        If val2.ToUpper() = "ALL" Then
            val2 = ""
        End If

        ' A calculated field goes one of two ways. The CF kind is registered with addCalculatedCF
        ' (its data type defaults to "numeric") and its name is rewritten by fixCalculatedWhereCF;
        ' the other kind goes through fixCalculatedWhereNonCF. Either way, the rewritten key is
        ' then looked up in reportSQL.
        If u.OverrideBlank(cond("calculated"), 0, "") = 1 Then
            isCalculated = True

            isCalculatedCF = checkCalculatedForCF(cond("name"))
            If isCalculatedCF = True Then
                addCalculatedCF(cond("name"), u.OverrideBlank(cond("dataType"), "numeric").ToLower())
                prefix = fixCalculatedWhereCF(cond("name"))
                fieldName = reportSQL(prefix)
            Else
                prefix = fixCalculatedWhereNonCF(cond("name"))
                fieldName = reportSQL(prefix)
            End If
        Else
            fieldName = reportSQL(cond("name"))
        End If

        ' The description always starts with the resolved field name; an operator phrase and the
        ' value are appended below.
        criteriaDisplay = fieldName & " "

        If fullNameCond.ContainsKey(fieldName) Then
            If fullNameCond(fieldName).ToLower() = "true" Then
                theField = permissions.UserFullName
            End If
        End If

        ' The condition code drives the quoting pass below. The Select Case later reads
        ' cond("condition") again rather than using this value.
        conditionNum = System.Convert.ToInt16(u.OverrideBlank(cond("condition"), 1, ""))
        ' Despite the name, this holds the lowercased data type for every condition, such as
        ' string, numeric, date or html, and most branches below test it.
        dateStr = u.OverrideBlank(cond("dataType"), "string").ToLower()

        ' The prompt flag; combined with the dateOffset customization it enables np_dateOffset.
        Dim cndExactParam As Boolean = u.OverrideBlank(cond("prompt"), False, "")
        Dim multiValueSpec, multiValueSpec2, normalizedSTr As String

        'We need to re-parse the date if the date is coming from the UI
        If dateStr = "date" Or dateStr = "datetime" Then

            ' Both paths end with valueSpec and valueSpec2 produced by the same FormatDate call.
            ' Only the UI path rewrites val and val2 themselves first.
            If IsAPI Then
                valueSpec = u.FormatDate(val, culture, 0)
                valueSpec2 = u.FormatDate(val2, culture, 0)
            Else
                val = u.ToSystemDate(val, "", culture)
                val2 = u.ToSystemDate(val2, "", culture)

                valueSpec = u.FormatDate(val, culture, 0)
                valueSpec2 = u.FormatDate(val2, culture, 0)
            End If

            If hasCustomization("dateOffset") And cndExactParam Then
                np_dateOffset = Integer.Parse(u.OverrideBlank(cond("dateOffset"), 0, ""))
            End If
            ' Field names are normalised to the keys used in columnInfo by turning -, space, (, ),
            ' & and . into underscores. For example, "Due Date (UTC)" becomes "Due_Date__UTC_".
            ' Square brackets are left as they are.
            normalizedSTr = fieldName.Replace("-", "_").Replace(" ", "_").Replace("(", "_").Replace(")", "_").Replace("&", "_").Replace(".", "_")

            If columnInfo.ContainsKey(normalizedSTr) Then

                fldInfo = columnInfo(normalizedSTr)
                ' For UTC column types, any value that parses as a date is converted using
                ' timeZoneIndex. Only datetimeUTC and dateUTC also pass through getSQLDate and set
                ' isDTUTC; timeUTC values are converted but leave the flag unset. val and val2 are
                ' handled independently.
                If fldInfo("columnType") = "datetimeUTC" Or fldInfo("columnType") = "dateUTC" Or
                    fldInfo("columnType") = "timeUTC" Then
                    'WJBUG-8883-Need to render literals with UTC conversions properly

                    If IsDate(val) Then
                        val = u.ToUTCTime(CDate(val), timeZoneIndex)

                        If (fldInfo("columnType") = "datetimeUTC" Or fldInfo("columnType") = "dateUTC") Then
                            isDTUTC = True
                            val = u.getSQLDate(CDate(val), False)
                        End If
                    End If

                    If IsDate(val2) Then
                        val2 = u.ToUTCTime(CDate(val2), timeZoneIndex)

                        If (fldInfo("columnType") = "datetimeUTC" Or fldInfo("columnType") = "dateUTC") Then
                            isDTUTC = True
                            val2 = u.getSQLDate(CDate(val2), False)
                        End If
                    End If
                End If
            Else
                ' When the normalised name is not a key, columnInfo is scanned for a UTC date
                ' column whose key appears in bracketed form "[key]" inside the name. The first
                ' match sets fldInfo and isDTUTC, but the values themselves are not converted.
                For Each kv As Object In columnInfo
                    If Not IsNothing(kv.value("columnType")) Then
                        If kv.value("columnType") = "datetimeUTC" Or kv.value("columnType") = "dateUTC" Then
                            If InStr(normalizedSTr, "[" & kv.key & "]") > 0 Then
                                fldInfo = kv.value
                                isDTUTC = True
                                Exit For
                            End If
                        End If
                    End If
                Next
            End If
        Else
            ' For non-date types, the description shows the raw value.
            valueSpec = val
            valueSpec2 = val2
        End If

        ' The field is registered with addCF when there is a value, or when the condition is
        ' blank, not blank or "is me" (24, 25, 29), which need no value.
        If val.Length > 0 Or conditionNum = 24 Or conditionNum = 25 Or conditionNum = 29 Then
            addCF(fieldName, cond("dataType"))
        End If

        ' Fields whose names begin with "TL " are recorded once each in arrTLSegment.
        If fieldName.StartsWith("TL ") Then
            If Not arrTLSegment.Contains(fieldName) Then arrTLSegment.Add(fieldName)
        End If

        multiValueSpec = ""
        multiValueSpec2 = ""

        ' For the listed codes the value is left unquoted. Codes 9 and 11 to 14 splice val
        ' straight into their own LIKE patterns below, so quoting here would break those patterns.
        If conditionNum = 9 Or conditionNum = MAX_CF Or conditionNum = 11 Or conditionNum = 12 Or conditionNum = 13 Or conditionNum = 14 Then
            ret = ""
        Else
            ' Code 26 also skips this pass, because it splits val on "|" and quotes each piece
            ' itself.
            If Not u.OverrideBlank(cond("condition"), 24, "") = 26 Then
                ' For calculated items, the values pass through calculatedConditionValue only when
                ' the condition takes a value, and the second one only when it takes a second
                ' value. For non-date types, the description then shows the converted value.
                If isCalculatedItem(cond) Then
                    If conditionTakesValue(conditionNum) Then
                        val = calculatedConditionValue(val, dateStr)
                        If conditionTakesSecondValue(conditionNum) Then
                            val2 = calculatedConditionValue(val2, dateStr)
                        End If

                        'WJBUG-3280 Why is a conditioned total not showing up? 
                        If dateStr <> "date" And dateStr <> "datetime" Then
                            valueSpec = val
                            valueSpec2 = val2
                        End If
                    End If

                ElseIf numericConditionTypes.Contains(dateStr) Then
                    ' Numeric types are converted by numericConditionValue and stay unquoted in
                    ' the SQL.
                    If conditionTakesValue(conditionNum) Then
                        val = numericConditionValue(val)
                        If conditionTakesSecondValue(conditionNum) Then
                            val2 = numericConditionValue(val2)
                        End If
                    End If

                Else

                    'WJBUG-2150: Multicheckbox conditions report the wrong fields
                    'by including any fields that share the first 2 options selected.
                    'Instead of "like %op1% or like %op2%", we will now generate "like %,op1,% or like %,op2,%"

                    'If the current condition is actually a multicheckboxlist, we used a different syntax.
                    If isMultiCheckBoxHASH.Contains(fieldName) Then
                        ' The raw value is kept in multiValueSpec so the description shows it
                        ' without the pattern wrapping.
                        If val.Length > 0 Then
                            multiValueSpec = val
                            val = "N'%," & val & ",%'"
                        End If
                        If val2.Length > 0 Then
                            multiValueSpec2 = val2
                            val2 = "N'%," & val2 & ",%'"
                        End If

                    Else
                        Dim tranitionDate As String
                        If val.Length > 0 Then
                            ' Plain values become N'...' Unicode literals. With a nonzero offset,
                            ' the first value instead becomes, for example, DATEADD(day,-2,'x') so
                            ' SQL shifts it; val2 is always quoted without an offset.
                            If np_dateOffset = 0 Then
                                val = "N'" & val & "'"
                            Else
                                tranitionDate = " DATEADD(day," + np_dateOffset.ToString + ",'" + val + "')"
                                val = tranitionDate
                            End If

                        End If
                        If val2.Length > 0 Then
                            val2 = "N'" & val2 & "'"
                        End If
                    End If
                End If
            End If
        End If

        'of condition--ie- starts with, does not equal, equals etc.
        ret = ""

        ' Codes missing from this list, including MAX_CF unless it matches a case, leave ret
        ' empty, so only the parentheses handling below runs.
        Select Case u.OverrideBlank(cond("condition"), 1, "")
            Case 1

                'If the current condition is actually a multicheckboxlist, we used a different syntax.
                If isMultiCheckBoxHASH.Contains(fieldName) Then
                    ' Equality on a multi-checkbox field becomes LIKE against the %,value,%
                    ' pattern built earlier.
                    If val.Length > 0 Then
                        ret = " LIKE " & val
                        criteriaDisplay &= "= " & multiValueSpec
                    End If

                Else

                    If val.Length > 0 Then  'WJBUG-2974
                        ret = " = " & val
                        criteriaDisplay &= "= " & valueSpec

                        ' val is quoted at this point, so replacing ' with # is what
                        ' chkDteEligible and CDate receive. When eligible, setDteCondition builds
                        ' the comparison from fldInfo instead. Its fourth argument is True for
                        ' two-value ranges and for the single-day codes 21, 22 and 34, and its
                        ' fifth carries the operator.
                        If chkDteEligible(dateStr, val.Replace("'", "#"), val.Replace("'", "#")) Then
                            ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val.Replace("'", "#")), False, "=")
                            criteriaDisplay &= "= '" & valueSpec & "'"
                        End If

                    End If 'WJBUG-2974

                End If

            Case 2

                'If the current condition is actually a multicheckboxlist, we used a different syntax.
                If isMultiCheckBoxHASH.Contains(fieldName) Then

                    If val.Length > 0 Then
                        ret = " NOT LIKE " & val
                        criteriaDisplay &= "<> " & multiValueSpec
                    End If

                Else
                    If val.Length > 0 Then
                        ret = " <> " & val
                        criteriaDisplay &= "<> " & valueSpec

                        If chkDteEligible(dateStr, val.Replace("'", "#"), val.Replace("'", "#")) Then
                            ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val.Replace("'", "#")), False, "<>")
                            criteriaDisplay &= "<> '" & valueSpec & "'"
                        End If
                    End If

                End If

            Case 3
                ' A range needs both values; if either is empty, nothing is emitted and the
                ' description stays unregistered.
                If val.Length > 0 And val2.Length > 0 Then
                    ret = " BETWEEN " & val & " AND " & val2
                    criteriaDisplay &= "between " & valueSpec & " and " & valueSpec2

                    If chkDteEligible(dateStr, val.Replace("'", "#"), val2.Replace("'", "#")) Then
                        ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val2.Replace("'", "#")), True, "")
                        criteriaDisplay &= "between '" & valueSpec & "' and '" & valueSpec2 & "'"
                    End If

                End If

            Case 4
                If val.Length > 0 And val2.Length > 0 Then
                    ret = " NOT BETWEEN " & val & " AND " & val2
                    criteriaDisplay &= "not between " & valueSpec & " and " & valueSpec2

                    If chkDteEligible(dateStr, val.Replace("'", "#"), val2.Replace("'", "#")) Then
                        ' NOT-between passes True for the range and "NOT" as the operator, so
                        ' setDteCondition negates the range.
                        ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val2.Replace("'", "#")), True, "NOT")
                        criteriaDisplay &= "not between '" & valueSpec & "' and '" & valueSpec2 & "'"
                    End If

                End If

            Case 5
                If val.Length > 0 Then
                    ret = " > " & val
                    criteriaDisplay &= "> " & valueSpec

                    If chkDteEligible(dateStr, val.Replace("'", "#"), val.Replace("'", "#")) Then
                        ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val.Replace("'", "#")), False, ">")
                        criteriaDisplay &= "> '" & valueSpec & "'"
                    End If
                End If

            ' Codes 5 to 8 and 15 to 18 emit the same operators; they differ only in the wording
            ' of the description.
            Case 6
                If val.Length > 0 Then
                    ret = " < " & val
                    criteriaDisplay &= "< " & valueSpec

                    If chkDteEligible(dateStr, val.Replace("'", "#"), val.Replace("'", "#")) Then
                        ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val.Replace("'", "#")), False, "<")
                        criteriaDisplay &= "< '" & valueSpec & "'"
                    End If
                End If

            Case 7
                If val.Length > 0 Then
                    ret = " >= " & val
                    criteriaDisplay &= ">= " & valueSpec

                    If chkDteEligible(dateStr, val.Replace("'", "#"), val.Replace("'", "#")) Then
                        ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val.Replace("'", "#")), False, ">=")
                        criteriaDisplay &= ">= '" & valueSpec & "'"
                    End If

                End If

            Case 8
                If val.Length > 0 Then
                    ret = " <= " & val
                    criteriaDisplay &= "<= " & valueSpec

                    If chkDteEligible(dateStr, val.Replace("'", "#"), val.Replace("'", "#")) Then
                        ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val.Replace("'", "#")), False, "<=")
                        criteriaDisplay &= "<= '" & valueSpec & "'"
                    End If
                End If

            Case 9
                If val.Length > 0 Then
                    ' Text patterns set isStringNull so the field is later wrapped in
                    ' ISNULL(field, ''). This lets the negated patterns also match rows whose
                    ' column is NULL. For example, contains "ab" gives " LIKE N'%ab%'".
                    isStringNull = True
                    ret = " LIKE N'" & val & "%'"
                    criteriaDisplay &= "begins with " & valueSpec
                End If

            Case 10
                If val.Length > 0 Then
                    isStringNull = True
                    ret = " NOT LIKE N'" & val & "%'"
                    criteriaDisplay &= "does not begin with " & valueSpec
                End If

            Case 11
                If val.Length > 0 Then
                    isStringNull = True
                    ret = " LIKE N'%" & val & "'"
                    criteriaDisplay &= "ends with " & valueSpec
                End If

            Case 12
                If val.Length > 0 Then
                    isStringNull = True
                    ret = " NOT LIKE N'%" & val & "'"
                    criteriaDisplay &= "does not end with " & valueSpec
                End If

            Case 13
                If val.Length > 0 Then
                    isStringNull = True
                    ret = " LIKE N'%" & val & "%'"
                    criteriaDisplay &= "contains " & valueSpec
                End If

            Case 14
                If val.Length > 0 Then
                    isStringNull = True
                    ret = " NOT LIKE N'%" & val & "%'"
                    criteriaDisplay &= "does not contain " & valueSpec
                End If

            Case 15
                If val.Length > 0 Then
                    ret = " > " & val
                    criteriaDisplay &= "is after " & valueSpec

                    If chkDteEligible(dateStr, val.Replace("'", "#"), val.Replace("'", "#")) Then
                        ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val.Replace("'", "#")), False, ">")
                        criteriaDisplay &= "is after '" & valueSpec & "'"
                    End If
                End If

            Case 16
                If val.Length > 0 Then
                    ret = " < " & val
                    criteriaDisplay &= "is before " & valueSpec

                    If chkDteEligible(dateStr, val.Replace("'", "#"), val.Replace("'", "#")) Then
                        ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val.Replace("'", "#")), False, "<")
                        criteriaDisplay &= "is before '" & valueSpec & "'"
                    End If
                End If

            Case 17
                If val.Length > 0 Then
                    ret = " >= " & val
                    criteriaDisplay &= "is on or after " & valueSpec

                    If chkDteEligible(dateStr, val.Replace("'", "#"), val.Replace("'", "#")) Then
                        ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val.Replace("'", "#")), False, ">=")
                        criteriaDisplay &= "is on or after '" & valueSpec & "'"
                    End If
                End If

            Case 18
                If val.Length > 0 Then
                    ret = " <= " & val
                    criteriaDisplay &= "is on or before " & valueSpec

                    If chkDteEligible(dateStr, val.Replace("'", "#"), val.Replace("'", "#")) Then
                        ret = setDteCondition(fldInfo, CDate(val.Replace("'", "#")), CDate(val.Replace("'", "#")), False, "<=")
                        criteriaDisplay &= "is on or before  '" & valueSpec & "'"
                    End If
                End If

            Case 27
                ' The relative-date constants begin as the whole condition. The code expects them
                ' to hold an operator followed by a quoted date, and stripping the operator,
                ' spaces and quotes leaves the date text for chkDteEligible and CDate.
                ret = ON_OR_AFTER_TODAY_CONDITION

                Dim dateValue As String = ON_OR_AFTER_TODAY_CONDITION.Replace(">=", "").Replace(" ", "").Replace("'", "")
                If chkDteEligible(dateStr, dateValue, dateValue) Then
                    ret = setDteCondition(fldInfo, CDate(dateValue), CDate(dateValue), False, ">=")
                End If

                criteriaDisplay &= "On or after today"

            Case 28
                ret = ON_OR_BEFORE_TODAY_CONDITION

                Dim dateValue As String = ON_OR_BEFORE_TODAY_CONDITION.Replace("<", "").Replace(" ", "").Replace("'", "")
                If chkDteEligible(dateStr, dateValue, dateValue) Then
                    ret = setDteCondition(fldInfo, CDate(dateValue), CDate(dateValue), False, "<")
                End If

                criteriaDisplay &= "On or before today"

            Case 19
                ret = MONTH_TO_DATE_CONDITION

                ' This constant is expected in the form BETWEEN 'a' AND 'b'. Stripping quotes,
                ' spaces and BETWEEN, then turning AND into & and splitting, gives the two dates
                ' {"a", "b"}.
                Dim dateValues() As String = MONTH_TO_DATE_CONDITION.Replace("'", "").Replace(" ", "").Replace("BETWEEN", "").Replace("AND", "&").Split("&"c)
                If chkDteEligible(dateStr, dateValues(0), dateValues(1)) Then
                    ret = setDteCondition(fldInfo, CDate(dateValues(0)), CDate(dateValues(1)), True, "")
                End If

                criteriaDisplay &= "Month to date"

            Case 20
                ret = YEAR_TO_DATE_CONDITION

                Dim dateValues() As String = YEAR_TO_DATE_CONDITION.Replace("'", "").Replace(" ", "").Replace("BETWEEN", "").Replace("AND", "&").Split("&"c)
                If chkDteEligible(dateStr, dateValues(0), dateValues(1)) Then
                    ret = setDteCondition(fldInfo, CDate(dateValues(0)), CDate(dateValues(1)), True, "")
                End If

                criteriaDisplay &= "Year to date"

            Case 21
                ret = TODAY_CONDITION

                Dim dateValue As String = TODAY_CONDITION.Replace("=", "").Replace(" ", "").Replace("'", "")
                If chkDteEligible(dateStr, dateValue, dateValue) Then
                    ret = setDteCondition(fldInfo, CDate(dateValue), CDate(dateValue), True, "")
                End If

                criteriaDisplay &= "Today"

            Case 22
                ret = YESTERDAY_CONDITION

                Dim dateValue As String = YESTERDAY_CONDITION.Replace("=", "").Replace(" ", "").Replace("'", "")
                If chkDteEligible(dateStr, dateValue, dateValue) Then
                    ret = setDteCondition(fldInfo, CDate(dateValue), CDate(dateValue), True, "")
                End If

                criteriaDisplay &= "Yesterday"

            Case 23
                ' The week, month and fiscal builders take fldInfo and the data type. fldInfo may
                ' be Nothing for non-date fields or for columns not found in columnInfo.
                ret = buildLastWeekCondition(fldInfo, dateStr)
                criteriaDisplay &= "Last Week"

                'WJBUG-4082 - We need to be able to filter data based on blank CF date field 
            Case 24
                ' For strings, "blank" compares with '' and sets isStringNull, so the ISNULL
                ' wrapping also counts NULL as blank. Other types use IS NULL, which is rewritten
                ' further down for CF fields.
                If dateStr = "string" Then
                    isStringNull = True
                    ret = " = '' "
                Else
                    ret = " IS NULL "
                End If
                criteriaDisplay &= "is blank"

            Case 25
                If dateStr = "string" Then
                    isStringNull = True
                    ret = " != '' "
                Else
                    ret = " IS NOT NULL "
                End If
                criteriaDisplay &= "is not blank"

                'WJBUG-3980 - Support also added to properly display "Includes these" and
                '             "But not these" options when published to the template
            Case 26

                'If the current condition is actually a multicheckboxlist, we used a different syntax.
                If isMultiCheckBoxHASH.Contains(fieldName) Then

                    ' Each "|"-separated item becomes one LIKE '%,item,%' on the bracketed field.
                    ' The items are joined with OR, or with AND when customCalraRio is set. For
                    ' example, "A|B" gives " ( f LIKE '%,A,%' OR f LIKE '%,B,%') ".
                    If val.Length > 0 Then

                        Dim splitArr() As String = val.Split("|"c)
                        Dim criteria As String = ""
                        Dim cond1Str As String = ""
                        Dim i As Integer
                        For i = 0 To splitArr.Length - 1

                            If criteria.Length = 0 Then
                                cond1Str += "'" + splitArr(i).Trim() + "'"

                                criteria += " " & fieldNameWithBrackets(fieldName, True, False, False, False) & " LIKE '%," & splitArr(i).Trim() & ",%'"

                            Else

                                cond1Str += ", '" + splitArr(i).Trim() + "'"
                                If customCalraRio Then
                                    criteria += " AND " & fieldNameWithBrackets(fieldName, True, False, False, False) & " LIKE '%," & splitArr(i).Trim() & ",%'"
                                Else
                                    criteria += " OR " & fieldNameWithBrackets(fieldName, True, False, False, False) & " LIKE '%," & splitArr(i).Trim() & ",%'"
                                End If
                            End If

                        Next
                        ' The field name is already inside ret, so clearing first stops it being
                        ' prepended again when the condition is appended.
                        first = False
                        ret = " (" & criteria & ") "

                        criteriaDisplay &= "any of " & cond1Str

                    End If

                Else
                    'WJBUG-3833 Exception error when running report with InOption

                    If val.Length > 0 Then

                        ' Each item is trimmed and quoted, giving an IN list. For example, "A| B"
                        ' gives IN (N'A', N'B'), and the description shows 'A', 'B' without the N
                        ' prefixes.
                        Dim splitArr() As String = val.Split("|"c)
                        Dim cond1Str As String = ""
                        Dim cond1Str2 As String = ""
                        Dim i As Integer

                        For i = 0 To splitArr.Length - 1

                            If cond1Str.Length = 0 Then
                                cond1Str += "N'" & splitArr(i).Trim() & "'"
                                cond1Str2 += "'" & splitArr(i).Trim() & "'"
                            Else
                                cond1Str += ", N'" & splitArr(i).Trim() & "'"
                                cond1Str2 += ", '" & splitArr(i).Trim() & "'"
                            End If

                        Next

                        ' For CF fields, blowOutSelectCondition builds separate SQL that later
                        ' replaces this IN clause in the output.
                        If isCF(fieldName) Then
                            calculatedDateSQL = blowOutSelectCondition(val)
                        End If

                        ret = " IN (" & cond1Str & ")"

                        criteriaDisplay &= "any of " & cond1Str2

                    End If
                End If

            Case 29
                ' Single quotes in the name are doubled to fit the literal. For example, O'Neil
                ' becomes N'O''Neil'.
                ret = " = N'" & u.OverrideBlank(Replace(theField, "'", "''")) & "'"
                criteriaDisplay &= "is me "

            Case 42
                ' The department and office conditions use plain '...' literals rather than
                ' N'...', and they emit nothing when the name is blank.
                If u.OverrideBlank(theDepartment, "").Length > 0 Then
                    ret = " = '" & u.OverrideBlank(Replace(theDepartment, "'", "''")) & "'"
                    criteriaDisplay &= "Is My Department "
                End If

            Case 43
                If u.OverrideBlank(theOfficeName, "").Length > 0 Then
                    ret = " = '" & u.OverrideBlank(Replace(theOfficeName, "'", "''")) & "'"
                    criteriaDisplay &= "Is My Office "
                End If

            Case 30
                ret = buildThisWeekCondition(fldInfo, dateStr)
                criteriaDisplay &= "This Week"

            Case 31
                ret = buildThisMonthCondition(fldInfo, dateStr)
                criteriaDisplay &= "This Month"

            Case 32
                ' ret is empty at this point, so appending with &= gives the same result as
                ' assigning.
                ret &= buildNextWeekCondition(fldInfo, dateStr)
                criteriaDisplay &= "Next Week"

            Case 33
                ret = buildNextMonthCondition(fldInfo, dateStr)
                criteriaDisplay &= "Next Month"

            Case 34
                ret = TOMORROW_CONDITION

                Dim dateValue As String = TOMORROW_CONDITION.Replace("=", "").Replace(" ", "").Replace("'", "")
                If chkDteEligible(dateStr, dateValue, dateValue) Then
                    ret = setDteCondition(fldInfo, CDate(dateValue), CDate(dateValue), True, "")
                End If

                criteriaDisplay &= "Tomorrow"

            Case 35
                ret &= buildFiscalYearToDateCondition(fldInfo, dateStr)
                criteriaDisplay &= "Fiscal Year to Date"

            Case 36
                ret &= buildLastFiscalYearCondition(fldInfo, dateStr)
                criteriaDisplay &= "Last Fiscal Year"

            Case 37
                ret = buildLastMonthCondition(fldInfo, dateStr)
                criteriaDisplay &= "Last Month"

            Case 44
                ret = buildLastMonthYearToDateCondition(fldInfo, dateStr)
                criteriaDisplay &= "Last Month Year To Date"

                'WJBUG-2098: Before Today is simply less than today's date.
            Case 38
                ret = BEFORE_TODAY_CONDITION

                Dim dateValue As String = BEFORE_TODAY_CONDITION.Replace("<", "").Replace(" ", "").Replace("'", "")
                If chkDteEligible(dateStr, dateValue, dateValue) Then
                    ret = setDteCondition(fldInfo, CDate(dateValue), CDate(dateValue), False, "<")
                End If

                criteriaDisplay &= "Before Today"

            Case 39
                ret = AFTER_TODAY_CONDITION

                Dim dateValue As String = AFTER_TODAY_CONDITION.Replace(">", "").Replace(" ", "").Replace("'", "")
                If chkDteEligible(dateStr, dateValue, dateValue) Then
                    ret = setDteCondition(fldInfo, CDate(dateValue), CDate(dateValue), False, ">")
                End If

                criteriaDisplay &= "After Today"

            Case 40
                ret &= buildFiscalQuarterToDateCondition(fldInfo, dateStr)
                criteriaDisplay &= "Fiscal Quarter to Date"

            Case 41
                ret &= buildLastFiscalQuarterCondition(fldInfo, dateStr)
                criteriaDisplay &= "Last Fiscal Quarter"
        End Select

        ' Parentheses come from the condition and are appended around its output to group
        ' conditions across calls.
        leftParen &= u.OverrideBlank(cond("leftParenthesis"))
        rightParen &= u.OverrideBlank(cond("rightParenthesis"))

        ' A parenthesis value must be blank or one to five of the same character; anything else
        ' throws. A whitespace-only value passes the check and is appended unchanged.
        If leftParen.Trim.Length > 0 And Not leftParen = "(" And Not leftParen = "((" And Not leftParen = "(((" And Not leftParen = "((((" And Not leftParen = "(((((" Then
            Throw New Exception("invalid left paren")
        End If
        If rightParen.Trim.Length > 0 And Not rightParen = ")" And Not rightParen = "))" And Not rightParen = ")))" And Not rightParen = "))))" And Not rightParen = ")))))" Then
            Throw New Exception("invalid right paren")
        End If

        If ret.Length > 0 Then
            If isMultiCheckBoxHASH.Contains(fieldName) Then
                If first Then
                    conditionStr.Append(andOr & leftParen & fieldNameWithBrackets(fieldName, True, False, False, False) & ret & rightParen)
                Else
                    conditionStr.Append(andOr & leftParen & ret & rightParen)
                End If
            Else

                ' Calculated CF names are used exactly as reportSQL returned them. CF fields are
                ' bracketed with the fourth flag set, and all other fields with every flag off.
                If isCalculated And isCalculatedCF Then
                    strField = fieldName
                ElseIf isCF(fieldName) Then  'WJBUG-1687
                    strField = fieldNameWithBrackets(fieldName, False, False, True, False)
                Else
                    strField = fieldNameWithBrackets(fieldName, False, False, False, False)
                End If

                'WJBUG-4082 - We need to be able to filter data based on blank CF date field 
                If (dateStr <> "string" And isCF(fieldName)) Or (dateStr <> "string" And isCalculatedCF And isCalculated) Then
                    Dim dateDatatype As String = dateStr.ToLower()

                    If dateDatatype = "numeric" OrElse dateDatatype = "number" Then

                        strField = "isnull(" & strField & ", 0)"
                        ' These rewrites match ret exactly, so they depend on case 24 and case 25
                        ' emitting " IS NULL " and " IS NOT NULL " with exactly that spacing.
                        If ret = " IS NULL " Then
                            ret = " = 0 "
                        End If

                        If ret = " IS NOT NULL " Then
                            ret = " <> 0 "
                        End If

                    ElseIf dateDatatype = "date" OrElse dateDatatype = "datetime" Then
                        ' Date CF fields go through isnull(f, '') cast to datetime, and blank
                        ' tests become comparisons with '', so NULL and empty stored values fall
                        ' in the same group.
                        strField = "cast( isnull(" & strField & ", '') as datetime) "

                        If ret = " IS NULL " Then
                            ret = " = '' "
                        End If

                        If ret = " IS NOT NULL " Then
                            ret = " <> '' "
                        End If

                    ElseIf dateDatatype = "html" Then
                        If ret = " IS NULL " Then
                            ret = " = '' "
                        End If

                        If ret = " IS NOT NULL " Then
                            ret = " <> '' "
                        End If
                    End If

                ElseIf dateStr = "date" Then
                    If isDTUTC Then
                        ' Non-CF date fields are cast to date so the time of day is ignored. UTC
                        ' columns are first shifted by the current offset, and only its Hours part
                        ' is used.
                        strField = "CAST(DATEADD(HH, " & u.getTimeZoneOffset(Date.Now, timeZoneIndex).Hours.ToString & ", " & strField & ") AS date)"
                    Else
                        strField = "CAST(" & strField & " AS date)"
                    End If

                ElseIf isStringNull Then
                    ' For text patterns and string blank tests, NULL becomes '' so the comparison
                    ' yields true or false instead of unknown.
                    strField = "ISNULL(" & strField & ", '')"
                End If

                If calculatedDateSQL.Length > 0 Then
                    ' The CF "any of" SQL replaces the placeholder with the field expression and
                    ' is wrapped in its own parentheses. The condition's left and right
                    ' parentheses are not emitted on this path.
                    calculatedDateSQL = calculatedDateSQL.Replace("replaceMe_replaceMe", strField)
                    conditionStr.Append(andOr & "(" & calculatedDateSQL & ")")
                Else
                    conditionStr.Append(andOr & leftParen & strField & ret & rightParen)
                End If

            End If
            leftParen = ""
            rightParen = ""
            ' The connector for the next condition comes from this one. Blank means " and ", and
            ' any value other than and or or (in any case) throws. For example, "OR" is stored as
            ' " OR ".
            andOr = u.OverrideBlank(cond("andOr")).Trim()
            If andOr.Length = 0 Then
                andOr = " and "
            Else
                If andOr.ToLower() <> "and" And andOr.ToLower() <> "or" Then
                    Throw New Exception("Invalid andor condition")
                End If
                andOr = " " & andOr & " "
            End If

            ' The description is recorded only when SQL was produced.
            addCondDisplay(criteriaDisplay)
        Else
            ' With no SQL, the parentheses are still emitted so grouping stays balanced, and the
            ' pending connector goes before a left parenthesis. The connector is replaced only
            ' when a right parenthesis was emitted; otherwise the old one carries over to the next
            ' condition.
            If leftParen.Length > 0 Then
                conditionStr.Append(andOr & leftParen & rightParen)
            Else
                conditionStr.Append(leftParen & rightParen)
            End If
            If rightParen.Length > 0 Then
                andOr = u.OverrideBlank(cond("andOr")).Trim()
                If andOr.Length = 0 Then
                    andOr = " and "
                Else
                    If andOr.ToLower() <> "and" And andOr.ToLower() <> "or" Then
                        Throw New Exception("Invalid andor condition")
                    End If
                    andOr = " " & andOr & " "
                End If
            End If
            leftParen = ""
            rightParen = ""
        End If
        ' Returns only this condition's fragment; the caller joins the fragments together.
        Return conditionStr.ToString()
    End Function

#End Region

End Class
End Namespace
