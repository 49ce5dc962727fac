' Builds, runs and packages the final query for custom reports that read from the temp table
' #tRpt. selectDynamicData assembles the select list, group by and order by from rptFields and
' rptGroups, plus userFields, userGroupBy and sorts. It runs them through the shared DAL d into
' dt. packageResults then localizes, decrypts, masks and relabels dt in place, and either pages it
' into data or hands it to export. So #tRpt must exist before selectDynamicData, and dt must be
' filled before packageResults; dropDynamicTempTable removes #tRpt afterwards.
Imports System.Text
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Text.RegularExpressions
Imports System.Web.Configuration
Imports System.Math
Imports System.Security.Principal
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export
Imports GrapeCity.ActiveReports.Export.Pdf
Imports System.Drawing.Printing

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
	Inherits GALTEVIO.Framework.RemoteObjectHandler

		''' <summary>
		''' Reads the RestrictToGLCompany preference of the company that owns the user, which is
		''' OwnerCompanyKey when set and the user's own CompanyKey otherwise. ISNULL turns a missing
		''' flag into 0, so the function returns True only when the stored flag is 1.
		''' </summary>
		Private Function restrictToGLCompany(ByRef d As GALTEVIO.Framework.DAL, ByVal userKey As Long) As Boolean
			Dim SQLText As String

			SQLText = "Select ISNULL(RestrictToGLCompany, 0) As restrictToGLCompany "
			SQLText += " from tUser u (nolock) "
			SQLText += " inner join tPreference p (nolock) On p.CompanyKey = ISNULL(u.OwnerCompanyKey, u.CompanyKey)"
			SQLText += " Where u.UserKey = " & userKey

			d.RemoveParameters(False)
			Dim ipc As Integer = d.ExecScalar(CommandType.Text, SQLText)
			If ipc = 1 Then
				Return True
			Else
				Return False
			End If

		End Function

		Private Sub selectDynamicData()
			'this is for custom reports
			'selects data into a flat temp table
			'#tRpt must exist at this point.
			Dim groupOrderBy As New StringBuilder
			Dim i As ASObject
			Dim s As String
			Dim cf_field As String
			' ht keeps the column names emitted by the first three passes; the later group and
			' field passes check it so they don't repeat those columns.
			Dim ht As New Hashtable
			sql = New StringBuilder
			sqlGroupBy = New StringBuilder
			sqlOrderBy = New StringBuilder

			' The first pass emits calculated fields whether or not they are displayed. Money,
			' numeric and number types are summed, and each column is aliased to its own name so
			' the result keeps the same column name.
			For Each i In rptFields("children")
				s = reportSQL(i("name"))
				If OverrideBlank(i("calculated"), "0") = "1" Then
					If OverrideBlank(i("dataType"), "") = "money" Or OverrideBlank(i("dataType"), "") = "numeric" Or OverrideBlank(i("dataType"), "") = "number" Then
						If sql.Length > 0 Then
							sql.Append(",sum([" & s & "]) As [" & s & "]")
						Else
							sql.Append(" sum([" & s & "]) As [" & s & "]")
						End If
					Else
						If sql.Length > 0 Then
							sql.Append(",[" & s & "] As [" & s & "]")
						Else
							sql.Append(" [" & s & "] As [" & s & "]")
						End If
					End If
					addDynamicSort(i, "[" & s & "]")
					ht(s) = s
				End If
			Next

			' The second pass emits calculated groups; unlike fields, only numeric and number are
			' summed here, not money.
			For Each i In rptGroups("children")
				s = reportSQL(i("name"))
				If OverrideBlank(i("calculated"), "0") = "1" Then
					If OverrideBlank(i("dataType"), "") = "numeric" Or OverrideBlank(i("dataType"), "") = "number" Then
						If sql.Length > 0 Then
							sql.Append(",sum([" & s & "]) As [" & s & "]")
						Else
							sql.Append(" sum([" & s & "]) As [" & s & "]")
						End If
					Else
						If sql.Length > 0 Then
							sql.Append(",[" & s & "] As [" & s & "]")
						Else
							sql.Append(" [" & s & "] As [" & s & "]")
						End If
					End If
					addDynamicSort(i, "[" & s & "]")
					ht(s) = s
				End If
			Next


			For Each i In rptFields("children")
				s = reportSQL(i("name"))
				If OverrideBlank(i("calculated"), "0") = "0" And OverrideBlank(i("display"), "0") = "1" Then
					If OverrideBlank(i("dataType"), "") = "money" Or OverrideBlank(i("dataType"), "") = "numeric" Or OverrideBlank(i("dataType"), "") = "number" Then
						If sql.Length > 0 Then
							sql.Append(",sum([" & s & "]) As [" & s & "]")
						Else
							sql.Append(" sum([" & s & "]) As [" & s & "]")
						End If
					Else
						' CF_ columns are aliased with hyphens, spaces and dots turned into
						' underscores, so [CF_Due Date.1] comes out as CF_Due_Date_1.
						If Left(s, 3) = "CF_" Then
							cf_field = Replace(s, "-", "_").Replace(" ", "_").Replace(".", "_")
							If sql.Length > 0 Then
								sql.Append(",[" & s & "] As [" & cf_field & "]")
							Else
								sql.Append("[" & s & "] As [" & cf_field & "]")
							End If
						Else
							If sql.Length > 0 Then
								sql.Append(",[" & s & "]")
							Else
								sql.Append("[" & s & "]")
							End If
						End If
					End If
					addDynamicSort(i, "[" & s & "]")
					ht(s) = s
				End If
			Next

			' The fourth pass adds group columns not yet selected, using the same CF_ aliasing;
			' group columns are never summed.
			For Each i In rptGroups("children")
				s = reportSQL(i("name"))
				If Not ht.ContainsKey(s) Then
					If Left(s, 3) = "CF_" Then
						cf_field = Replace(s, "-", "_").Replace(" ", "_").Replace(".", "_")
						If sql.Length > 0 Then
							sql.Append(",[" & s & "] As [" & cf_field & "]")
						Else
							sql.Append("[" & s & "] As [" & cf_field & "]")
						End If
					Else
						If sql.Length > 0 Then
							sql.Append(",[" & s & "]")
						Else
							sql.Append(" [" & s & "]")
						End If
					End If
				End If
			Next


			For Each i In rptFields("children")
				s = reportSQL(i("name"))
				If Not ht.ContainsKey(s) And OverrideBlank(i("calculated"), "0") = "1" And OverrideBlank(i("display"), "0") = "1" Then
					If OverrideBlank(i("dataType"), "") = "money" Or OverrideBlank(i("dataType"), "") = "numeric" Or OverrideBlank(i("dataType"), "") = "number" Then
						If sql.Length > 0 Then
							sql.Append(",sum([" & s & "]) As [" & s & "]")
						Else
							sql.Append(" sum([" & s & "]) As [" & s & "]")
						End If
					Else
						If sql.Length > 0 Then
							sql.Append(",[" & s & "]")
						Else
							sql.Append("[" & s & "]")
						End If
					End If
					addDynamicSort(i, "[" & s & "]")
				End If
			Next

			Dim foundSortOrder As Boolean = True
			' sortList holds fields with a nonzero sortOrder; any user field whose leading column
			' matches one of them is left out of the select list below.
			Dim sortList As New List(Of String)
			For Each i In rptFields("children")
				If OverrideBlank(i("sortOrder"), 0, "") <> 0 Then
					s = reportSQL(i("name"))
					sortList.Add(s)
				End If
			Next

			Dim bFound As Boolean
			If userFields.Length > 0 Then
				For x As Integer = 0 To userFields.Length - 1

					foundSortOrder = True
					If sortList.Count > 0 Then
						' The leading column name is cut at the first comma, or failing that at
						' the first ")". For example, "isnull(Amount,0)" is cut to
						' "isnull(Amount", which becomes "Amount", and "sum(Hours)" gives "Hours".
						' If neither character is found past index 0, the whole entry is compared.
						Dim c As Integer = userFields(x).IndexOf(",")
						If c <= 0 Then
							c = userFields(x).IndexOf(")")
						End If

						If c <= 0 Then
							s = userFields(x)
						Else
							s = Left(userFields(x), c)
							s = s.Replace("isnull(", "")
							s = s.Replace("sum(", "")
						End If
						For Each y As String In sortList
							If y = s Then
								foundSortOrder = False
								Exit For
							End If
						Next
					End If

					If foundSortOrder Then
						' The lookarounds demand a non-word character or the text edge on both
						' sides. So "Amount" counts as present in "[Amount]" but not in
						' "[AmountDue]", and it is appended only when absent.
						bFound = Regex.IsMatch(sql.ToString, "(?<!\w)" & Regex.Escape(userFields(x)) & "(?!\w)")
						If bFound = False Then
							If sql.Length > 0 Then
								sql.Append("," & userFields(x))
							Else
								sql.Append(" " & userFields(x))
							End If
						End If
					End If
				Next
			End If

			' With nothing to select, the error is reported and dt is left as it was.
			If sql.Length = 0 Then
				appendError("You must Select at least one field To show On the report.", "row", "", "")
				Return
			End If

			sql.Append(" from #tRpt")

			' groupOrderBy mirrors the group-derived part of the group by so it can later become
			' the leading order by terms.
			For Each i In rptGroups("children")
				s = reportSQL(i("name"))
				If Not sqlGroupBy.ToString.Contains("[" & s & "],") Then
					If sqlGroupBy.Length > 0 Then
						sqlGroupBy.Append(",[" & s & "]")
						groupOrderBy.Append(",[" & s & "]")
					Else
						sqlGroupBy.Append(" group by [" & s & "]")
						groupOrderBy.Append(" group by [" & s & "]")
					End If
				End If
			Next

			' Displayed non-numeric fields must also be grouped, because SQL Server rejects
			' non-aggregated select columns missing from the group by, while numeric ones are
			' summed.
			For Each i In rptFields("children")
				s = reportSQL(i("name"))
				If OverrideBlank(i("dataType"), "") <> "number" And OverrideBlank(i("dataType"), "") <> "money" And OverrideBlank(i("dataType"), "") <> "numeric" And OverrideBlank(i("display"), "0") = "1" Then
					If Not sqlGroupBy.ToString.Contains("[" & s & "]") Then
						If sqlGroupBy.Length > 0 Then
							sqlGroupBy.Append(",[" & s & "]")
						Else
							sqlGroupBy.Append(" group by [" & s & "]")
						End If
					End If

				End If
			Next

			If userGroupBy.Length > 0 Then
				For x As Integer = 0 To userGroupBy.Length - 1

					bFound = Regex.IsMatch(sqlGroupBy.ToString, "(?<!\w)" & Regex.Escape(userGroupBy(x)) & "(?!\w)")
					If bFound = False Then
						If sqlGroupBy.Length > 0 Then
							sqlGroupBy.Append("," & userGroupBy(x))
						Else
							sqlGroupBy.Append(" group by " & userGroupBy(x))
						End If
					Else
						' ProjectNumber is appended even when the regex matched, unless
						' ",ProjectNumber" is already in the text. For example, " group by
						' [ProjectNumber]" matches but gains ",ProjectNumber".
						If userGroupBy(x) = "ProjectNumber" Then
							If sqlGroupBy.ToString.IndexOf(",ProjectNumber") = -1 Then
								sqlGroupBy.Append("," & userGroupBy(x))
							End If
						End If
					End If
				Next
			End If

			' stepVar counts order by terms already written, deciding whether the next user sort
			' needs a leading comma.
			Dim stepVar As Int16 = 0
			Dim orderString As String = ""
			orderString = u.Replace(groupOrderBy.ToString, " group by ", " order by ")

			' When no group-derived ordering exists, " order by " is opened only if user sorts
			' will follow.
			If Len(orderString) = 0 Then
				If sorts.Count > 0 Then
					sqlOrderBy.Append(" order by ")
				End If
			Else
				sqlOrderBy.Append(orderString)
				stepVar = stepVar + 1
			End If

			For Each i In rptFields("children")
				s = reportSQL(i("name"))
				If Left(s, 3) = "CF_" Then
					If OverrideBlank(i("sortOrder"), "0") <> 0 Then
						s = "[" & s & "]"
						If (InStr(sqlOrderBy.ToString, s)) > 0 Then
							' CF_ fields with a sort order are taken out of the order by. The
							' comma-prefixed forms are removed first, so " order by [A],[CF_X]"
							' becomes " order by [A]".
							sqlOrderBy.Replace("," & s, "").Replace(", " & s, "").Replace(s, "")
						End If
					End If
				End If
			Next

			'user order by clause
			If sorts.Count > 0 Then
				For Each sorter As Object In sorts
					If stepVar = 0 Then
						sqlOrderBy.Append(" " + sorter.Value)
					Else
						sqlOrderBy.Append(", " + sorter.Value)
					End If
					stepVar = stepVar + 1
				Next
			End If

			' The full statement is: Select, list, " from #tRpt", group by, order by.
			s = "Select " & sql.ToString & sqlGroupBy.ToString & sqlOrderBy.ToString
			Debug.WriteLine(s)

			d.RemoveParameters(False)
			Try
				' Failure is detected three ways: DAL errors after execution, an exception, or a
				' negative ReturnValue. Each reports an HTML-encoded message, and the last two
				' stop the method.
				dt = d.ExecuteDataTable(CommandType.Text, s)
				If d.ErrorCount > 0 Then
					appendError(HttpUtility.HtmlEncode("There are errors In one Or more calculated fields. Please verify the calculations are correctly formatted. " & d.ErrorsHTML), "row", "", "")
				End If
			Catch ex As Exception
				appendError(HttpUtility.HtmlEncode("There are errors In one Or more calculated fields. Please verify the calculations are correctly formatted. Request = '" & sql.ToString & "'  Error = '" & ex.Message & "'"), "row", "", "")
				Return
			End Try
			If d.ReturnValue < 0 Then
				appendError(HttpUtility.HtmlEncode("There are errors in one or more calculated fields. Please verify the calculations are correctly formatted. Request = '" & s & "'"), "row", "", "")
				Return
			End If
		End Sub

		''' <summary>
		''' Errors from the drop are ignored, for example when #tRpt no longer exists.
		''' </summary>
		Private Sub dropDynamicTempTable()
			Try
				d.ExecNonQuery(CommandType.Text, "drop table #tRpt", True)
			Catch ex As Exception
			End Try
		End Sub

		Private Sub packageResults()
			Dim r As DataRow()
			' A blank PlatPagingSize gives 0, which turns paging off.
			Dim spSize As Long = OverrideBlank(GetAppSetting("PlatPagingSize"), 0, "")
			Dim pages As Long = 1
			Dim cultureList As DataTable

			bUTCTimeLocalized = False
			bUTCDateLocalized = False

			' The field lists are built with a leading comma, which is cut off before duplicates
			' are removed, so ",A,B,A" becomes "A,B". The lists are trimmed in place, so this
			' method runs once per result set.
			If timeFields.Length > 0 Then
				timeFields = timeFields.Substring(1)
				timeFields = removeDuplicateFields(timeFields)
				TableToLocalTime(dt, timeFields, 0, userKey, Nothing)
				bUTCTimeLocalized = True
			End If

			If dateFields.Length > 0 Then
				dateFields = dateFields.Substring(1)
				dateFields = removeDuplicateFields(dateFields)
				TableToLocalDate(dt, dateFields, 0, userKey, Nothing)
				bUTCDateLocalized = True
			End If

			If decryptFields.Length > 0 Then
				decryptFields = decryptFields.Substring(1)
				decryptFields = removeDuplicateFields(decryptFields)
				TableToDecrypt(dt, decryptFields)
			End If

			If maskFields.Length > 0 Then
				maskFields = maskFields.Substring(1)
				maskFields = removeDuplicateFields(maskFields)
				TableToMask(dt, maskFields)
			End If

			' Each column named in cultureFields holds a numeric id that is replaced by the label
			' of the culture list row whose data matches. Ids of 0 or less, null, or unmatched ids
			' are kept. An exception stops relabeling, leaving the remaining values unchanged.
			Try
				Dim s As String
				Dim fpca As String()
				Dim fid As Long
				s = OverrideBlank(rptView("cultureFields"))
				If s.Length > 0 Then
					cultureList = f.getCultureList
					fpca = s.Split(",")
					For Each cultureField As String In fpca
						For Each r1 As Object In dt.Rows
							fid = OverrideNull(r1(cultureField), 0)
							If fid > 0 Then
								r = cultureList.Select("data = '" & fid.ToString & "'")
								If r.Length > 0 Then
									r1.BeginEdit()
									r1(cultureField) = OverrideNull(r(0)("label"))
									r1.EndEdit()
								End If
							End If
						Next
					Next
				End If
			Catch ex As Exception
			End Try

			If spSize > 0 AndAlso dt IsNot Nothing Then
				' pages is the last zero-based page index. With 250 rows and size 100 it is
				' floor(2.49) = 2; with 0 rows floor(-0.01) = -1 is raised to 0.
				pages = Math.Max(0, Math.Floor((dt.Rows.Count - 1) / spSize))
			End If

			If d.Populated And Not dt Is Nothing Then
				reportCount = dt.Rows.Count
				' Chart reports (ReportType 3) are capped at MaxChartPoints, 1000 by default; the
				' message text always says 1000.
				If OverrideBlank(rptDef("ReportType"), 0, "") = 3 And reportCount > OverrideBlank(GetAppSetting("MaxChartPoints"), 1000, "") Then
					appendError("You have exceeded the 1000 data point limit for charts.", "row", "", "")
				Else
					If autoPrint Then
						' Only when rows exceed two pages are the first spSize rows copied into
						' ASObjects keyed by column name. With size 100, 201 rows send 100 rows,
						' while 200 rows send the whole table.
						If spSize > 0 And dt.Rows.Count > (spSize * 2) Then
							Dim tempRows(spSize - 1) As ASObject
							For h As Long = 0 To spSize - 1
								Dim dObj As New ASObject
								For iii As Integer = 0 To dt.Columns.Count - 1
									dObj(dt.Columns(iii).ColumnName) = dt.Rows(h)(iii)
								Next
								tempRows(h) = dObj
							Next
							'just go back what is on this page.
							data("rows") = tempRows
						Else
							data("rows") = dt
						End If

						data("pageCount") = pages
						data.Add("tableLength", dt.Rows.Count)

						' Scheduled reports, where calendarReportKey is above 0, that exceed
						' ScheduleReportRowLimit (5000 by default) skip export and report an error
						' instead.
						If exportType > 0 Then
							If OverrideBlank(calendarReportKey, 0, "") > 0 And reportCount > OverrideBlank(GetAppSetting("ScheduleReportRowLimit"), 5000, "") Then
								appendError("Your scheduled report was not sent because it exceeded the " & OverrideBlank(GetAppSetting("ScheduleReportRowLimit"), 5000, "").ToString & " line limit.", "row", "", "")
							Else
								export()
							End If
						End If
					Else
						' Without autoPrint, the export path returns no rows in data; only the
						' on-screen path pages rows.
						If exportType > 0 Then
							If OverrideBlank(calendarReportKey, 0, "") > 0 And reportCount > OverrideBlank(GetAppSetting("ScheduleReportRowLimit"), 5000, "") Then
								appendError("Your scheduled report was not sent because it exceeded the " & OverrideBlank(GetAppSetting("ScheduleReportRowLimit"), 5000, "").ToString & " line limit.", "row", "", "")
							Else
								export()
							End If
						Else
							If spSize > 0 And dt.Rows.Count > (spSize * 2) Then
								Dim tempRows(spSize - 1) As ASObject
								For h As Long = 0 To spSize - 1
									Dim dObj As New ASObject
									For iii As Integer = 0 To dt.Columns.Count - 1
										dObj(dt.Columns(iii).ColumnName) = dt.Rows(h)(iii)
									Next
									tempRows(h) = dObj
								Next
								'just go back what is on this page.
								data("rows") = tempRows
							Else
								data("rows") = dt
							End If
							data("pageCount") = pages
							data.Add("tableLength", dt.Rows.Count)
						End If
					End If
				End If
			Else
				' When the DAL reports no populated result, a scheduled report with an empty dt
				' gets "No Data Found".
				If OverrideBlank(calendarReportKey, 0, "") > 0 Then
					If dt Is Nothing = False Then
						reportCount = dt.Rows.Count
						If reportCount = 0 Then
							appendError("No Data Found", "row", "", "")
						End If
					End If
				End If
			End If
		End Sub

		''' <summary>
		''' Keeps the first occurrence of each comma-separated name in its original order, comparing
		''' exactly as written, so "A,B,A" returns "A,B" while "A,a" stays unchanged. Empty input is
		''' returned as is.
		''' </summary>
		Private Function removeDuplicateFields(ByVal fields As String) As String
			Dim hTable As Hashtable
			Dim fieldArray As String()
			Dim sNewFields As String
			Dim fieldName As String
			Dim sResult As String

			If fields.Length = 0 Then
				Return fields
			End If

			sNewFields = ""
			fieldName = ""
			sResult = ""
			fieldArray = fields.Split(",")
			hTable = New Hashtable()
			For Each fieldName In fieldArray
				If Not hTable.ContainsKey(fieldName) Then
					hTable.Add(fieldName, fieldName)
					sNewFields = sNewFields + "," + fieldName
				End If
			Next

			If sNewFields.Length > 0 Then 'remove leading comma added in the above code
				sResult = sNewFields.Substring(1)
			End If
			Return sResult
		End Function

		''' <summary>
		''' Tracks parenthesis depth outside quoted and bracketed text; inside a delimiter only its
		''' closing character is looked at. "isnull([Qty (x)],0)" is valid, "a)(" fails as soon as
		''' depth goes negative, and an unclosed "'abc" fails at the end. Blank input counts as
		''' valid.
		''' </summary>
		Private Function validateParenthesis(ByVal sql As String) As Boolean
			'Validate the syntax of parentheses in a field
			Dim counter As Integer = 0
			Dim c As String
			Dim textDelimiter As String = ""

			sql = OverrideBlank(sql)
			If sql.Length = 0 Then
				Return True
			End If

			For iii As Integer = 0 To sql.Length - 1
				c = sql.Substring(iii, 1)
				If textDelimiter.Length > 0 Then
					'need to ignore any parenthesis inbetween delimiters
					If c = textDelimiter Then
						textDelimiter = ""
					End If

				Else
					If c = "'" Then
						textDelimiter = "'"

					ElseIf c = "[" Then
						textDelimiter = "]"

					ElseIf c = "(" Then
						counter = counter + 1

					ElseIf c = ")" Then
						counter = counter - 1
					End If
				End If

				If counter < 0 Then
					Return False
				End If

			Next

			If counter = 0 And textDelimiter.Length = 0 Then
				Return True
			Else
				Return False
			End If
		End Function

	End Class
End Namespace
