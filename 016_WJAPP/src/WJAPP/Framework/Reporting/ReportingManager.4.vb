' Builds, checks and runs the SQL for a listing report, then stores the result rows in dt and any
' error flags in data. getListingData collects the row restrictions, copies the three custom field
' sets' settings from rptView into shared fields, and calls the select, where, from, group by and
' order by builders before joining their text. buildListingSelect fills sqlSelect from the hidden
' key fields, the dropped fields and the group fields. Along the way it registers custom fields
' through addCF and addCalculatedCF and collects timeline columns in arrTLSegment, which
' getListingData uses after the query runs. safeAsName and quoteName shape the column aliases and
' bracketed identifiers.
Imports System.Web
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework.Contacts
Imports WJAPP.Framework.Utilities
Imports System.Reflection
Imports System.Data.Common
Imports WJAPP.Framework.Project

Namespace WJAPP.Framework.Reporting

Partial Public Class ReportingManager
	Inherits RemoteObjectHandler

	'Sub getListingData()
	Private Sub getListingData()

		Dim sql As String
		Dim restrictGLCompanyWhereClause As String = ""
		Dim allowNullGLCompany As String = ""
		Dim glCompanyAccessEntity As String = ""
		Dim restrictGLCompany As Boolean

		restrictWhereClause = buildRestrictClause(rptDef, parms("restrictOptions"))

		' A missing or null preference counts as 0, so the GL company filter applies only when the
		' preference is set to a nonzero value.
		restrictGLCompany = (OverrideNull(permissions.Pref("RestrictToGLCompany"), 0) <> 0)

		If restrictGLCompany Then
			allowNullGLCompany = OverrideBlank(rptView("AllowNullGLCompany"))
			glCompanyAccessEntity = OverrideBlank(rptView("GLCompanyAccessEntity"))
			restrictGLCompanyWhereClause = getRestrictGLCompanyWhereClause(hideFields, allowNullGLCompany, glCompanyAccessEntity)
			restrictWhereClause += restrictGLCompanyWhereClause
		End If

		' Users without the prjAccessAny right who ask for assigned projects only get a subquery
		' that limits rows to projects where they have an assignment. " AND " is added only when
		' the clause already has text.
		If OverrideBlank(rptView("ProjectData"), False, "") Then
			If Not hasRight("prjAccessAny", True) Then
				If OverrideBlank(parms("customReportAssignedProjectOnly"), False, "") Then
					If restrictWhereClause.Length > 0 Then restrictWhereClause += " AND "
					restrictWhereClause += " ProjectKey IN (SELECT ProjectKey FROM tAssignment (nolock) Where UserKey = " & userKey.ToString & ")"
				End If
			End If
		End If

		'11.0.7 custom field numbering.
		If rptView.ContainsKey("CFLabel") Then
			' For example, CFLabel "Task" gives the prefix "CF_Task_". Sets 2 and 3 skip the key
			' check, so a blank label gives "CF__".
			cfPrefix1 = "CF_" + rptView("CFLabel") + "_"
		Else
			'BTS-9745 - if there is no prefix, then just default it to CF_
			cfPrefix1 = "CF_"
		End If
		cfRootTable1 = OverrideBlank(rptView("RootTable"))
		' Set 1 reads its root key field from CFKeyField, the same key as cfKeyField1, while sets
		' 2 and 3 read RootTableCFKey2 and RootTableCFKey3.
		cfRootKeyField1 = OverrideBlank(rptView("CFKeyField"))
		cfKeyField1 = OverrideBlank(rptView("CFKeyField"))
		cfEntity1 = OverrideBlank(rptView("Entity"))
		cfLabel1 = OverrideBlank(rptView("CFLabel"))
		cfPrefix2 = "CF_" + OverrideBlank(rptView("CFLabel2")) + "_"
		cfRootTable2 = OverrideBlank(rptView("RootTable2"))
		cfRootKeyField2 = OverrideBlank(rptView("RootTableCFKey2"))
		cfKeyField2 = OverrideBlank(rptView("CFKeyField2"))
		cfEntity2 = OverrideBlank(rptView("Entity2"))
		cfLabel2 = OverrideBlank(rptView("CFLabel2"))
		cfPrefix3 = "CF_" + OverrideBlank(rptView("CFLabel3")) + "_"
		cfRootTable3 = OverrideBlank(rptView("RootTable3"))
		cfRootKeyField3 = OverrideBlank(rptView("RootTableCFKey3"))
		cfKeyField3 = OverrideBlank(rptView("CFKeyField3"))
		cfEntity3 = OverrideBlank(rptView("Entity3"))
		cfLabel3 = OverrideBlank(rptView("CFLabel3"))
		useTimelineFields = OverrideBlank(rptView("TimelineFields"), False, "")

		' The cf settings above must be assigned before buildListingSelect, which reads
		' cfKeyField1-3 and cfFields1-3.
		getCustomFields()

		buildListingSelect()
		' An empty select only records an error; the remaining builders still run.
		If sqlSelect.Length = 0 Then
			appendError("You must select at least one column to display", "row", "", "")
		End If
		buildListingWhere()
		buildListingFrom()
		buildListingGroupBy()
		buildListingOrderBy()
		' The parts are joined in SQL clause order, whatever order the builders ran in.
		sql = sqlSelect.ToString & sqlFrom.ToString & sqlWhere.ToString & sqlGroupBy.ToString & sqlOrderBy.ToString

		' Unless UseDOP is "true" in any case, the query gets a hint that limits parallelism to
		' one. A missing setting defaults to "false", so the hint is added.
		If (OverrideBlank(GetAppSetting("UseDOP"), "false")).ToLower <> "true" Then
			sql += " option (maxdop 1)"
		End If
		' The encrypted SQL is stored before validation, so it is returned even when the
		' parenthesis check fails.
		data("run") = Encrypt(sql, True, False)

		' Unbalanced parentheses set sqlError without running the query, and no sqlErrorText is
		' set.
		If Not validateParenthesis(sql) Then
			data("sqlError") = True
			Exit Sub
		End If

		d.RemoveParameters(False)
		Try
			Debug.WriteLine(sql)
			If IsAPI Then
				Dim cfCount As Integer
				' For example, 25 + 10 + 6 = 41 custom fields is over the default maximum of 40,
				' so the report stops before the query runs. Otherwise the number of report
				' columns is logged.
				cfCount = cfFields1.Count + cfFields2.Count + cfFields3.Count
				If cfCount > OverrideBlank(GetAppSetting("ApiReportCFMaximum"), 40, "") Then
					appendError("The Maximum number of custom fields for the API Report module has been exceeded. Please remove some custom fields from the report.", "row", "", "")
					d.RemoveParameters(True)
					Exit Sub
				Else
					ApiObject.logReport(rptFields("children").count())
				End If
			End If
			' Any exception from the query or the timeline processing below is caught and recorded
			' in sqlError and sqlErrorText.
			dt = d.ExecuteDataTable(CommandType.Text, sql)
			'----- BTS Bug 4780 2012-7-25
			Dim tlValue As String
			'End bug 4780
			If useTimelineFields Then
				For iCnt As Integer = 0 To arrTLSegment.Count - 1
					' The column name is converted the same way as its alias, so "TL Phase-A"
					' becomes "TL_Phase_A".
					tlValue = arrTLSegment(iCnt).ToString.Replace(" ", "_").Replace("-", "_")

					For iCnt2 As Integer = 0 To dt.Rows.Count - 1
						Dim r As DataRow = dt.Rows(iCnt2)
						'---- bug 4780 2012-7-25
						r(tlValue) = Replace(OverrideNull(r(tlValue)), "|||", vbCrLf)
						'end bug 4780

					Next
				Next
			End If

			If IsAPI Then
				' The row count is logged only when d reports it was populated.
				If (d.Populated) Then
					ApiObject.logReport(dt.Rows.Count)
				End If
			End If

		Catch ex As Exception
			data("sqlError") = True
			data("sqlErrorText") = ex.Message

		End Try


	End Sub

	'Sub buildListingSelect()
	Private Sub buildListingSelect()

		' hideField means "a column has already been written"; once it is true, every later column
		' in all three loops gets a ", " prefix.
		Dim hideField As Boolean = False
		Dim x As Integer
		Dim s As String
		Dim prefix As String
		Dim prefix2 As String = ""
		Dim suffix As String = ""
		Dim prefix3 As String
		Dim gbMethod As String
		Dim hasTimeline As Boolean = False

		sqlSelect = New Text.StringBuilder

		' When GroupBy is 0 or null, hidden fields come first. A field that matches a custom field
		' key is qualified with the view name, so key "ProjectKey" becomes "<view>.ProjectKey as
		' [ProjectKey]".
		If OverrideNull(rptDef("GroupBy"), 0) = 0 Then

			For x = 0 To rptHideFields.Length - 1
				If rptHideFields(x) = cfKeyField1 Or rptHideFields(x) = cfKeyField2 Or rptHideFields(x) = cfKeyField3 Then
					s = rptViewName & "." & rptHideFields(x) & " as " & quoteName(Replace(rptHideFields(x), " ", "_"))
				Else
					s = quoteName(rptHideFields(x))
				End If

				If Not hideField Then
					prefix = "" : hideField = True
				Else
					prefix = ", "
				End If

				sqlSelect.Append(prefix & s & vbCrLf)
			Next

		End If

		Dim tempSelect As String

		' This snapshot lets the loop skip dropped fields that were already selected as hidden
		' fields, by searching it for the bracketed name.
		tempSelect = sqlSelect.ToString

		'Select fields from the array of fields from the dropped attributes 
		If OverrideNull(rptDef("GroupBy"), 0) = 1 Then hasTimeline = True

		For Each fld As ASObject In rptFields("children")
			s = fld("name")
			Dim strDatatype As String = fld("dataType")

			' Each field whose name starts with "TL " is recorded once in arrTLSegment for the
			' line-break pass after the query.
			If s.StartsWith("TL ") Then
				If Not arrTLSegment.Contains(s) Then
					arrTLSegment.Add(s)
				End If
			End If

			' A formula that uses a disallowed term throws here. The exception escapes
			' getListingData, because buildListingSelect runs outside its Try.
			If fld("calculated") = "1" Then
				Dim formulaError As String = u.ReportFormulaError(fld("innerText"))
				If formulaError.Length > 0 Then Throw New Exception("The formula uses """ & formulaError & """, which a report formula cannot use.")
				addCalculatedCF(fld("innerText"))
			Else
				addCF(s, strDatatype)
			End If

			' Even when the field is skipped, the line break and addSort below still run for it.
			If InStr(tempSelect, quoteName(s)) = 0 Then

				If Not hideField Then
					prefix = "" : hideField = True
				Else
					prefix = ", "
				End If
				If hasTimeline Then
					' The groupBy code defaults to "3", which means no aggregate. For example, "6"
					' on Hours gives "sum([Hours]) as [Hours]". prefix2 and suffix are not reset,
					' so they stay "" when hasTimeline is False.
					gbMethod = OverrideBlank(fld("groupBy"), "3")
					Select Case gbMethod
						Case "1"
							prefix2 = "avg(" : suffix = ")"
						Case "2"
							prefix2 = "count(" : suffix = ")"
						Case "3"
							prefix2 = "" : suffix = ""
						Case "4"
							prefix2 = "max(" : suffix = ")"
						Case "5"
							prefix2 = "min(" : suffix = ")"
						Case "6"
							prefix2 = "sum(" : suffix = ")"
					End Select
				End If
				If fld("calculated") = "1" Then
					Dim calcString As String = fld("innerText")
					calcString = fixCalculatedCF(calcString)
					If prefix2.Length > 0 Then
						' The alias turns spaces and hyphens into underscores but keeps dots,
						' unlike safeAsName.
						sqlSelect.Append(prefix & DBSafe(prefix2 & calcString & suffix) & " as " & quoteName(Replace(Replace(DBSafe(fld("name")), " ", "_"), "-", "_")))
					Else
						sqlSelect.Append(prefix & DBSafe(calcString) & " as " & quoteName(Replace(Replace(DBSafe(fld("name")), " ", "_"), "-", "_")))
					End If
				Else
					If cfFields1.Contains(s) Or cfFields2.Contains(s) Or cfFields3.Contains(s) Then
						' Custom field values are read from FieldValue on that set's table alias.
						' A null string becomes '' and a null number becomes 0.
						x = getCFNumber(s)
						prefix3 = getCFTableAlias(s, x) & ".FieldValue "

						Select Case strDatatype.ToLower
							Case "date", "datetime"
								' Dates are cast to datetime here, but group fields are cast to
								' smalldatetime.
								prefix3 = "cast (" & prefix3 & " as datetime)"
								If prefix2.Length > 0 Then
									sqlSelect.Append(prefix & prefix2 & prefix3 & suffix & " as " & quoteName(safeAsName(s)))
								Else
									sqlSelect.Append(prefix & prefix3 & " as " & quoteName(safeAsName(s)))
								End If
							Case "string"
								If prefix2.Length > 0 Then
									sqlSelect.Append(prefix & prefix2 & "isnull(" & prefix3 & ", '')" & suffix & " as " & quoteName(safeAsName(s)))
								Else
									sqlSelect.Append(prefix & "isnull(" & prefix3 & ", '') as " & quoteName(safeAsName(s)))
								End If
							Case "numeric", "number"
								If prefix2.Length > 0 Then
									sqlSelect.Append(prefix & prefix2 & "isnull(" & prefix3 & ", 0)" & suffix & " as " & quoteName(safeAsName(s)))
								Else
									sqlSelect.Append(prefix & "isnull(" & prefix3 & ", 0) as " & quoteName(safeAsName(s)))
								End If
						End Select
					Else
						If prefix2.Length > 0 Then
							sqlSelect.Append(prefix & prefix2 & quoteName(s) & suffix & " as " & quoteName(safeAsName(s)))
						Else
							sqlSelect.Append(prefix & quoteName(s) & " as " & quoteName(safeAsName(s)))
						End If
						' UTC date columns from the view definition are added to timeFields with a
						' comma before each name, giving for example ",StartDate,EndDate".
						Dim fldName As String = safeAsName(s)
						Dim fDef As ASObject = findNode(rptView("children"), fldName)
						If Not IsNothing(fDef) Then
							If fDef("columnType") = "datetimeUTC" Or fDef("columnType") = "dateUTC" Then
								timeFields += "," & fldName
							End If
						End If
					End If
				End If
			End If

			sqlSelect.Append(vbCrLf)
			addSort(fld, quoteName(s))

		Next

		' The snapshot is refreshed so that group fields already among the dropped fields are not
		' selected twice.
		tempSelect = sqlSelect.ToString

		For Each fld As ASObject In rptGroups("children")
			s = fld("name")
			Dim strDatatype As String = fld("dataType")
			Dim fldName As String = safeAsName(s)
			Dim fDef As ASObject = findNode(rptView("children"), fldName)
			If Not IsNothing(fDef) Then
				If fDef("columnType") = "datetimeUTC" Or fDef("columnType") = "dateUTC" Then
					timeFields += "," & fldName
				End If
			End If
			If fld("calculated") = "1" Then
				Dim formulaError As String = u.ReportFormulaError(fld("innerText"))
				If formulaError.Length > 0 Then Throw New Exception("The formula uses """ & formulaError & """, which a report formula cannot use.")
				addCalculatedCF(fld("innerText"))
			Else
				addCF(s, strDatatype)
			End If

			If InStr(tempSelect, quoteName(s)) = 0 Then

				If Not hideField Then
					prefix = "" : hideField = True
				Else
					prefix = ", "
				End If

				If cfFields1.Contains(s) Or cfFields2.Contains(s) Or cfFields3.Contains(s) Then
					x = getCFNumber(s)
					prefix3 = getCFTableAlias(s, x) & ".FieldValue "
					' The type recorded for the custom field replaces the node's dataType
					' attribute, and the first set that contains the field wins.
					If cfFields1.Contains(s) Then
						strDatatype = cfFields1(s)
					ElseIf cfFields2.Contains(s) Then
						strDatatype = cfFields2(s)
					ElseIf cfFields3.Contains(s) Then
						strDatatype = cfFields3(s)
					End If

					Select Case strDatatype.ToLower
						Case "string"
							sqlSelect.Append(prefix & "isnull(" & prefix3 & ", '') as " & quoteName(safeAsName(s)))
						Case "date", "datetime"
							prefix3 = "cast (" & prefix3 & " as smalldatetime)"
							sqlSelect.Append(prefix & prefix3 & " as " & quoteName(safeAsName(s)))
						Case "numeric", "number"
							sqlSelect.Append(prefix & "isnull(" & prefix3 & ", 0) as " & quoteName(safeAsName(s)))
					End Select
				Else
					If fld("calculated") = "1" Then
						Dim calcString As String = fld("innerText")
						calcString = fixCalculatedCF(calcString)
						sqlSelect.Append(prefix & DBSafe(calcString) & " as " & quoteName(DBSafe(Replace(fld("name"), " ", "_"))))
					Else
						sqlSelect.Append(prefix & quoteName(s) & " as " & quoteName(safeAsName(s)))
					End If
				End If

			End If

		Next

		' "select" is added only when there is at least one column. API callers also get "top N",
		' where N comes from ReportLimit and defaults to 10000.
		If sqlSelect.Length > 0 Then
			Dim apitopString As String = ""
			If IsAPI Then
				apitopString = " top " & OverrideBlank(GetAppSetting("ReportLimit"), 10000, "") & " "
			End If
			sqlSelect.Insert(0, "select " & apitopString)
		End If

	End Sub

	Private Function safeAsName(ByVal fieldName As String) As String

		' For example, "Due Date.Actual-1" becomes "Due_Date_Actual_1".
		safeAsName = Replace(Replace(Replace(fieldName, " ", "_"), ".", "_"), "-", "_")

	End Function

	Private Function quoteName(ByVal name As String) As String
		' Closing brackets are doubled so the name stays one identifier, for example "a]b" becomes
		' "[a]]b]".
		Return "[" & Replace(name, "]", "]]") & "]"
	End Function


End Class

End Namespace
