' Builds and runs the SQL for dynamic reports over the temp table #tRpt and returns the results in
' response. updateDynamicCustomFields fills each custom-field column of #tRpt. selectDynamicData
' then reads the rptFields and rptGroups XML to build a select, group by and order by, and stores
' the result table under "table" in data. When exportType is above zero it calls export, which
' turns that table into inline CSV text, a CSV file, an Excel file or, for any other type, the PDF
' run path of ReportRunManager. The shared fields sql, sqlGroupBy, sqlOrderBy, sorts and dt carry
' state between these steps, so selectDynamicData has to run before export.
Imports System
Imports System.IO
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web.HttpUtility
Imports System.Web.HttpContext
Imports System.Configuration.ConfigurationManager
Imports System.Text.RegularExpressions
Imports System.Math
Imports System.Collections
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports System.Security.Cryptography
Imports System.Text
Imports System.Globalization
Imports System.Threading
Imports System.CodeDom.Compiler
Imports System.Xml
Imports System.Xml.XPath
Imports WJRpt

Namespace Reports.Framework
Partial Public Class Services
	Inherits GALTEVIO.Framework.RemoteObjectHandler

	''' <summary>
	''' Runs one UPDATE per CF_Entities key, setting the #tRpt column of that name to a scalar
	''' subquery of FieldValue for this company. A subquery that finds no row sets the column to
	''' NULL, and one that finds several rows makes SQL Server fail the statement. Each key has its
	''' own Try, so a failing column only adds a calcWarnings entry and the remaining keys still
	''' run.
	''' </summary>
	Private Sub updateDynamicCustomFields()
		Dim aKeys As DictionaryEntry
		Dim fldX As String = String.Empty
		Dim aValues As DictionaryEntry
		Dim fldVal As String = String.Empty
		Dim fldEnt As String = String.Empty

		Dim sql As New StringBuilder
		' The list is created only when absent, so warnings that earlier steps of the same request
		' added are kept.
		If Not response.ContainsKey("calcWarnings") Then response("calcWarnings") = New ArrayList

		db.RemoveParameters(False)

		For Each aKeys In CF_Entities
			Try
				' The builder is reset at the start of every key, not only after success, so a
				' statement left half-built by an exception never leaks into the next key.
				sql.Length = 0
				sql.Append("update #tRpt set #tRpt.[" & aKeys.Key & "] = (")
				sql.Append("SELECT tFieldValue.FieldValue FROM tFieldValue RIGHT OUTER JOIN tFieldDef" & vbCrLf)
				sql.Append(" INNER JOIN tFieldSetField  ON tFieldDef.FieldDefKey = tFieldSetField.FieldDefKey" & vbCrLf)
				sql.Append(" RIGHT OUTER JOIN tFieldSet" & vbCrLf)
				sql.Append(" INNER JOIN tObjectFieldSet ON tFieldSet.FieldSetKey = tObjectFieldSet.FieldSetKey" & vbCrLf)
				sql.Append(" ON tFieldSetField.FieldSetKey = tFieldSet.FieldSetKey" & vbCrLf)
				sql.Append(" ON tFieldValue.ObjectFieldSetKey = tObjectFieldSet.ObjectFieldSetKey AND" & vbCrLf)
				sql.Append(" tFieldValue.FieldDefKey = tFieldDef.FieldDefKey" & vbCrLf)
				sql.Append(" WHERE tFieldDef.OwnerEntityKey = " & companyKey.ToString & vbCrLf)
				' Default case: Mid is 1-based, so the key "CF_Color" gives the field name
				' "Color", and the entity is dfltCFEntity.
				fldX = Mid(aKeys.Key, 4)
				fldVal = dfltCFEntity
				' Each value is "entity|prefix". For the value "Project|Job" and the key
				' "CF_Job_Color", fldEnt is "CF_Job_", fldX becomes "Color" and fldVal becomes
				' "Project". The first matching value wins.
				For Each aValues In Dynamic_EntityFlds
					fldEnt = "CF_" & aValues.Value.Split("|")(1).ToString & "_"
					If aKeys.Key.ToString.StartsWith(fldEnt) Then
						fldX = aKeys.Key.ToString.Substring(fldEnt.Length)
						fldVal = aValues.Value.Split("|")(0).ToString
						Exit For
					End If
				Next
				' Ties the subquery to the current #tRpt row through the key column named after
				' the entity, for example #tRpt.Project_CustomFieldKey in the traced case.
				sql.Append("   AND tFieldValue.ObjectFieldSetKey = #tRpt." & fldVal & "_CustomFieldKey" & vbCrLf)
				sql.Append("   AND tFieldDef.AssociatedEntity = '" & fldVal & "'" & vbCrLf)
				' The field name sits inside a quoted literal, so it goes through SQLEscape.
				sql.Append("   AND tFieldDef.FieldName = '" & SQLEscape(fldX) & "')" & vbCrLf)

				db.ExecNonQuery(CommandType.Text, sql.ToString(), True)
				sql.Length = 0
				fldX = String.Empty
			Catch ex As Exception
				' Newlines in the message become spaces, so each warning stays on one line.
				response("calcWarnings").Add("There was an error updating '" + aKeys.Key + "'. " + ex.Message.Replace(Environment.NewLine, " "))
			End Try
		Next

	End Sub
	''' <summary>
	''' Builds the select list in passes: calculated non-CF fields and groups, displayed plain
	''' fields, group columns not yet selected, CF lookup fields, then userFields. Money, numeric
	''' and number columns are wrapped in sum(), and the other columns go into the group by. Any
	''' failure goes through appendError and ends the method before data is touched.
	''' </summary>
	Private Sub selectDynamicData()
		Dim required As XmlNode
		Dim sqlCmd As String
		Dim dataField As String
		Dim sqlGroup As New StringBuilder
		Dim requiredFields As New Hashtable
		Dim requiredGroups As New Hashtable
		Dim order As Integer
		Dim order2 As Int16
		Dim strOrder As String

		' New builders on every call, so SQL from an earlier run never carries over.
		sql = New StringBuilder
		sqlGroupBy = New StringBuilder
		sqlOrderBy = New StringBuilder

		' In the calculated passes only numeric and number types are summed. Names are
		' bracket-quoted, and CF_ names are left to the later CF pass. The sql.Length checks keep
		' the first item free of a leading comma.
		For Each required In rptFields.SelectNodes("field")
			dataField = DBSafe(XMLGetAttrValue(required, "name"))
			If OverrideBlank(XMLGetAttrValue(required, "calculated"), "0") = "1" And Left(dataField, 3) <> "CF_" Then
				If OverrideBlank(XMLGetAttrValue(required, "dataType"), "") = "numeric" Or OverrideBlank(XMLGetAttrValue(required, "dataType"), "") = "number" Then
					If sql.Length > 0 Then sql.Append(",sum([" & dataField & "]) as [" & dataField & "]") _
					         Else sql.Append(" sum([" & dataField & "]) as [" & dataField & "]")
				Else
					If sql.Length > 0 Then sql.Append(",[" & dataField & "] as [" & dataField & "]") _
					         Else sql.Append(" [" & dataField & "] as [" & dataField & "]")
				End If
				Call addDynamicSort(required, "[" & dataField & "]")
				' Recording the name lets the group pass below skip columns that are already
				' selected.
				requiredFields(dataField) = dataField
			End If
		Next

		For Each required In rptGroups.SelectNodes("group")
			dataField = DBSafe(XMLGetAttrValue(required, "name"))
			If OverrideBlank(XMLGetAttrValue(required, "calculated"), "0") = "1" And Left(dataField, 3) <> "CF_" Then
				If OverrideBlank(XMLGetAttrValue(required, "dataType"), "") = "numeric" Or OverrideBlank(XMLGetAttrValue(required, "dataType"), "") = "number" Then
					If sql.Length > 0 Then sql.Append(",sum([" & dataField & "]) as [" & dataField & "]") _
					         Else sql.Append(" sum([" & dataField & "]) as [" & dataField & "]")
				Else
					If sql.Length > 0 Then sql.Append(",[" & dataField & "] as [" & dataField & "]") _
					         Else sql.Append(" [" & dataField & "] as [" & dataField & "]")
				End If
				Call addDynamicSort(required, "[" & dataField & "]")
				requiredFields(dataField) = dataField
			End If
		Next

		For Each required In rptFields.SelectNodes("field")
			'Print the sum of values for dynamic fields at group levels other than details. Only numeric fields for now.
			dataField = DBSafe(XMLGetAttrValue(required, "name"))
			' Plain fields count only when display is "1". Money is treated as numeric here, and
			' the names are appended without brackets.
			If OverrideBlank(XMLGetAttrValue(required, "calculated"), "0") = "0" And OverrideBlank(XMLGetAttrValue(required, "display"), "0") = "1" And Left(dataField, 3) <> "CF_" Then
				If OverrideBlank(XMLGetAttrValue(required, "dataType"), "") = "money" Or OverrideBlank(XMLGetAttrValue(required, "dataType"), "") = "numeric" Or OverrideBlank(XMLGetAttrValue(required, "dataType"), "") = "number" Then
					If sql.Length > 0 Then
						sql.Append(",sum(" & dataField & ") as " & dataField)
					Else
						sql.Append(" sum(" & dataField & ") as " & dataField)
					End If
				Else
					If sql.Length > 0 Then
						sql.Append("," & dataField)
					Else
						sql.Append(dataField)
					End If
				End If
				Call addDynamicSort(required, dataField)
				requiredFields(dataField) = dataField
			End If
		Next
		'since group fields get returned as hidden fields, show check has to go
		For Each required In rptGroups.SelectNodes("group")
			dataField = DBSafe(XMLGetAttrValue(required, "name"))
			' The group is selected only if no earlier pass added it under the same name, which
			' stops the column appearing twice.
			If requiredFields.ContainsKey(dataField) = False Then
				If sql.Length > 0 Then
					sql.Append("," & dataField)
				Else
					sql.Append(" " & dataField)
				End If
			End If
		Next
		'add any group by if binding is being created by a CF as "Group By" is unchecked so no data in SQLCateG1_1
		For Each required In rptFields.SelectNodes("field")
			dataField = DBSafe(XMLGetAttrValue(required, "name"))
			If Left(dataField, 3) = "CF_" Then
				If CF_Entities.ContainsKey(dataField) Then
					' Only CF_Entities values 0 and 1 are selected by this pass; other values
					' leave the field out of the select list.
					If CF_Entities(dataField) = 0 Or CF_Entities(dataField) = 1 Then    ' lookup
						If OverrideBlank(XMLGetAttrValue(required, "dataType"), "") = "money" Or OverrideBlank(XMLGetAttrValue(required, "dataType"), "") = "numeric" Or OverrideBlank(XMLGetAttrValue(required, "dataType"), "") = "number" Then
							If sql.Length > 0 Then
								sql.Append(",sum(" & dataField & ") as " & dataField)
							Else
								sql.Append(" sum(" & dataField & ") as " & dataField)
							End If
						Else
							If sql.Length > 0 Then
								sql.Append("," & dataField)
							Else
								sql.Append(dataField)
							End If
						End If
						Call addDynamicSort(required, dataField)
					End If
				End If
			End If
		Next

		If userFields.Length > 0 Then
			For order = 0 To userFields.Length - 1
				' Matching on word boundaries means "Amount" is still added when only
				' "TotalAmount" is present, because the preceding "l" fails the lookbehind. An
				' exact "Amount" already in the list is not added again.
				If Not Regex.IsMatch(sql.ToString, "(?<!\w)" & Regex.Escape(userFields(order)) & "(?!\w)") Then
					If sql.Length > 0 Then
						sql.Append("," & userFields(order))
					Else
						sql.Append(" " & userFields(order))
					End If
				End If
			Next
		End If

		' An empty select list would yield "select  from #tRpt", so the user gets an error and no
		' query runs.
		If sql.Length = 0 Then
			appendError("You must select at least one field to show on the report.", "row", "", "")
			Return
		End If

		sql.Append(" from #tRpt")

		' sqlGroup holds only the report's group columns. It is reused further down to build the
		' leading order by.
		For Each required In rptGroups.SelectNodes("group")
			dataField = DBSafe(XMLGetAttrValue(required, "name"))
			If Not requiredGroups.ContainsKey(dataField) Then
				If sqlGroupBy.Length > 0 Then
					sqlGroupBy.Append("," & dataField)
					sqlGroup.Append("," & dataField)
				Else
					sqlGroupBy.Append(" group by " & dataField)
					sqlGroup.Append(" group by " & dataField)
				End If
				requiredGroups.Add(dataField, dataField)
			End If
		Next
		'Next, make sure we add groupby to the calc fields
		For Each required In rptFields.SelectNodes("field")
			dataField = DBSafe(XMLGetAttrValue(required, "name"))
			If Not requiredGroups.ContainsKey(dataField) Then
				' In VB And binds tighter than Or. So this reads as (a non-numeric type And
				' display "1") Or a CF_ name, and every CF_ field gets grouped whatever its type.
				If OverrideBlank(XMLGetAttrValue(required, "dataType"), "") <> "number" And OverrideBlank(XMLGetAttrValue(required, "dataType"), "") <> "money" And OverrideBlank(XMLGetAttrValue(required, "dataType"), "") <> "numeric" And OverrideBlank(XMLGetAttrValue(required, "display"), "0") = "1" Or Left(dataField, 3) = "CF_" Then
					If Not sqlGroupBy.ToString.Contains("[" & dataField & "]") Then
						If sqlGroupBy.Length > 0 Then
							sqlGroupBy.Append(",[" & dataField & "]")
						Else
							sqlGroupBy.Append(" group by [" & dataField & "]")
						End If
					End If
					requiredGroups.Add(dataField, dataField)
				End If
			End If
		Next

		' Uses the same word-boundary test as userFields, so a user group column that is already
		' present is not repeated.
		If userGroupBy.Length > 0 Then
			For order = 0 To userGroupBy.Length - 1
				If Not Regex.IsMatch(sqlGroupBy.ToString, "(?<!\w)" & Regex.Escape(userGroupBy(order)) & "(?!\w)") Then
					If sqlGroupBy.Length > 0 Then
						sqlGroupBy.Append("," & userGroupBy(order))
					Else
						sqlGroupBy.Append(" group by " & userGroupBy(order))
					End If
				Else
					If userGroupBy(order) = "ProjectNumber" Then
						If sqlGroupBy.ToString.IndexOf("ProjectNumber") = -1 Then
							sqlGroupBy.Append("," & userGroupBy(order))
						End If
					End If

				End If
			Next
		End If

		order2 = 0
		strOrder = ""
		' Groups come first in the ordering. " group by Client,Job" becomes " order by
		' Client,Job", and the sort entries then follow with ", ". With no groups and at least one
		' sort, the first sort follows " order by " without a comma, because order2 is still 0.
		strOrder = Replace(sqlGroup.ToString, " group by ", " order by ")
		If Len(strOrder) = 0 Then
			If sorts.Count > 0 Then
				sqlOrderBy.Append(" order by ")
			End If
		Else
			sqlOrderBy.Append(strOrder)
			order2 = order2 + 1
		End If

		If sorts.Count > 0 Then
			For Each aKey As DictionaryEntry In sorts
				If order2 = 0 Then
					sqlOrderBy.Append(" " + aKey.Value)
				Else
					sqlOrderBy.Append(", " + aKey.Value)
				End If
				order2 = order2 + 1
			Next
		End If

		' Gives "select <list> from #tRpt group by ... order by ...", and either clause is omitted
		' when its builder is empty.
		sqlCmd = "select " & sql.ToString & sqlGroupBy.ToString & sqlOrderBy.ToString

		db.RemoveParameters(False)

		Try
			dt = db.ExecuteDataTable(CommandType.Text, sqlCmd)
		Catch e As Exception
			appendError(HtmlEncode("There are errors in one or more calculated fields. Please verify the calculations are correctly formatted." &
									   " Request = '" & sql.ToString & "'  Error = '" & e.Message & "'"), "row", "", "")
			Return
		End Try

		' A negative return value counts as a failure even when no exception is raised.
		If db.ReturnValue < 0 Then
			appendError(HtmlEncode("There are errors in one or more calculated fields. Please verify the calculations are correctly formatted." &
								   " Request = '" & sqlCmd & "'"), "row", "", "")
			Return
		End If

		' The table is stored and exported only when rows came back; otherwise data gets no
		' "table" key and export does not run.
		If db.Populated Then
			data.Add("table", dt)
			If exportType > 0 Then export()
		End If
	End Sub
	''' <summary>
	''' Calls spInitLoad with the list name "dynamicReports", a null check time and the company and
	''' user keys. An empty table is stored when nothing returns, so callers always find the key.
	''' The local dt hides the field of the same name.
	''' </summary>
	Private Sub getDynamicReports()
		Dim dt As DataTable

		db.RemoveParameters(False)
		db.AddParameter("@List", "dynamicReports", 0, 0)
		db.AddParameter("@CheckTime", DBNull.Value, 0, 0)
		db.AddParameter("@CompanyKey", companyKey, 0, 0)
		db.AddParameter("@UserKey", userKey, 0, 0)

		dt = db.ExecuteDataTable("spInitLoad")

		If db.Populated Then
			data.Add("dynamicReports", dt)
		Else
			data.Add("dynamicReports", New DataTable)
		End If
	End Sub
	''' <summary>
	''' Any error is discarded, so calling this when #tRpt does not exist has no effect beyond the
	''' failed statement.
	''' </summary>
	Private Sub dropDynamicTempTable()
		Try
			db.ExecNonQuery(CommandType.Text, "drop table #tRpt", True)
		Catch e As Exception
		End Try
	End Sub

	''' <summary>
	''' Puts the document that s.LoadEntity returns for kStandardReports and the request's userKey
	''' into data as "standardReports". setEndTime runs just before the return.
	''' </summary>
	Public Function initStandardReport(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		Dim standardReports As XmlDocument = s.LoadEntity(kStandardReports, parms("userKey"))

		data.Add("standardReports", standardReports)
		setEndTime()
		Return response
	End Function
	''' <summary>
	''' parms("conditions") must hold an XmlDocument. Its root element is assigned to rptConditions
	''' before saveConditions runs for the given reportID.
	''' </summary>
	Public Function saveStandardConditions(ByVal request As ASObject) As ASObject
		If Not initRequest(request, True, False) Then Return response

		Dim xd As XmlDocument = parms("conditions")
		rptConditions = xd.DocumentElement

		saveConditions(kStandardReports, parms("reportID"), 0)
		setEndTime()
		Return response
	End Function

	''' <summary>
	''' A failed ReportRunManager initialization stops the export before any file or response entry
	''' is written. HTML columns are stripped in place first, so every branch sees the cleaned dt.
	''' </summary>
	Private Sub export()
		Dim rr As New ReportRunManager

		Try
			rr.initReport(companyKey, userKey, culture, timeZoneIndex, False, "", 0, False, False)
		Catch e As Exception
			appendError("The report could not be initialized", "row", "", "")
			Return
		End Try

		If rptView IsNot Nothing Then
			' Matches grandchildren of rptView whose columnType is "html". Underscores become
			' spaces to meet the column names, so the node "Job_Notes" maps to the column "Job
			' Notes".
			Dim nodesHTML As XmlNodeList = rptView.SelectNodes("*/*[@columnType = 'html']")

			If nodesHTML.Count > 0 Then
				Dim fldIndex As Integer
				Dim fldName As String
				Dim fldHash As New Hashtable
				Dim row As DataRow

				For x As Integer = 0 To nodesHTML.Count - 1
					fldName = OverrideBlank(nodesHTML(x).Name)
					fldName = fldName.Replace("_", " ")
					' fldHash maps each column name to its index once, so a name repeated in the
					' view is stripped only once per row.
					If fldHash.Contains(fldName) = False Then
						If dt.Columns.Contains(fldName) Then
							For y As Integer = 0 To dt.Columns.Count - 1
								If dt.Columns(y).ColumnName = fldName Then
									fldHash.Add(fldName, y)
								End If
							Next
						End If
					End If
				Next

				' Rows are edited in place inside BeginEdit/EndEdit, which changes dt itself and
				' not a copy made for export.
				For rowIdx As Long = 0 To dt.Rows.Count - 1
					row = dt.Rows(rowIdx)
					row.BeginEdit()
					For Each aKey As DictionaryEntry In fldHash
						fldIndex = aKey.Value
						row(fldIndex) = StripHTML(OverrideNull(row(fldIndex)), True, False)
					Next

					row.EndEdit()
				Next
			End If
		End If

		' Returns CSV text, the field definitions and a rawData table directly in response,
		' without writing a file.
		If exportType = ReportRunManager.exportType.CSV_DATA_ONLY Then

			'	for <8.0 viewer needs to know how many fields to display otherwise only the few rendered at grid creation time are sort/filterable
			If OverrideBlank(parms("includeHiddenFieldsInCSV"), False, "") Then
				response("hiddenFields") = Join(rptHideFields, ",")
				If rptGroups IsNot Nothing Then response("groupCount") = rptGroups.SelectNodes("group").Count
			End If

			response("dataCSV") = CSVRunReport(dt.DefaultView, rr.culture).ToString
			response("rptFields") = rptFields
			addTable(dt, "rawData", "")

		ElseIf exportType = ReportRunManager.exportType.CSV Then

			' The file is written only when the target folder check succeeds; otherwise response
			' gets no fileName.
			If FolderExists(EndsWith(rr.reportPath, "\") & rr.folderName, True) Then
				response("fileName") = rr.folderName & "/report.csv"
				response("fileQS") = "report_files/" & response("fileName")
				response("useCommonFilePath") = rr.useCommonFilePath

				Dim tw As StringBuilder = CSVRunReport(dt.DefaultView, rr.culture)
				Dim sw As StreamWriter = File.CreateText(EndsWith(rr.reportPath, "\") & response("fileName"))
				sw.Write(tw.ToString)
				sw.Close()
			End If

		ElseIf exportType = ReportRunManager.exportType.EXCEL Then

			' The font sizes are copied from the run manager before createRptDef builds rpt. Only
			' this branch adds the page header and footer handlers.
			reportFont = rr.reportFont
			reportTitleFontSize = rr.reportTitleFontSize
			reportConditionsFontSize = rr.reportConditionsFontSize
			reportTopLabelsFontSize = rr.reportTopLabelsFontSize
			reportGroupFontSize = rr.reportGroupFontSize
			reportDetailFontSize = rr.reportDetailFontSize
			reportSubTotalFontSize = rr.reportSubTotalFontSize
			reportGrandTotalFontSize = rr.reportGrandTotalFontSize
			reportPageFooterFontSize = rr.reportPageFooterFontSize

			createRptDef()
			addPageHeaderFooterEventHandlers(CType(rpt, SectionReport))

			If Not errorsExist Then
				Try
					rr.run(rpt, ReportRunManager.exportType.EXCEL, False)
				Catch e As Exception
					appendError(HtmlEncode("Error running report " & e.Message & " " & Encrypt(e.StackTrace, True, False, False)), "row", "", "")
				End Try

				If Not errorsExist Then
					' The thread cultures switch to the report culture for the export. Finally
					' restores LCID 1033 (en-US) even if exportReport throws.
					Dim defaultCulture As CultureInfo = ci(rr.culture)
					Thread.CurrentThread.CurrentCulture = defaultCulture
					Thread.CurrentThread.CurrentUICulture = defaultCulture

					Try
					response("fileName") = rr.exportReport(rpt, "report", exportType)
					response("fileQS") = "report_files/" & response("fileName")
					response("useCommonFilePath") = rr.useCommonFilePath
					Finally
					defaultCulture = New CultureInfo(1033)
					Thread.CurrentThread.CurrentCulture = defaultCulture
					Thread.CurrentThread.CurrentUICulture = defaultCulture
					End Try
				End If
			End If

		Else

			' Every remaining exportType runs the report as PDF. Then exportReport receives the
			' requested exportType and a name from UniqueName(reportKey).
			reportFont = rr.reportFont
			reportTitleFontSize = rr.reportTitleFontSize
			reportConditionsFontSize = rr.reportConditionsFontSize
			reportTopLabelsFontSize = rr.reportTopLabelsFontSize
			reportGroupFontSize = rr.reportGroupFontSize
			reportDetailFontSize = rr.reportDetailFontSize
			reportSubTotalFontSize = rr.reportSubTotalFontSize
			reportGrandTotalFontSize = rr.reportGrandTotalFontSize
			reportPageFooterFontSize = rr.reportPageFooterFontSize
			If glCompanyLogo.Length > 0 Then rr.reportLogo = glCompanyLogo

			createRptDef()

			If Not errorsExist Then
				Try
					rr.run(rpt, ReportRunManager.exportType.PDF, False)
				Catch e As Exception
					appendError(HtmlEncode("Error running report " & e.Message & " " & Encrypt(e.StackTrace, True, False, False)), "row", "", "")
				End Try

				If Not errorsExist Then
					response("fileName") = rr.exportReport(rpt, UniqueName(reportKey), exportType)
					' Backslashes in the returned file name become forward slashes so it can sit
					' in the ReportFileName query value.
					response("fileQS") = BuildLink("reports/report_exec.aspx", "ReportFileName=../report_files/" & (Replace(response("fileName"), "\", "/")), False)
					response("useCommonFilePath") = rr.useCommonFilePath
				End If
			End If

		End If
	End Sub

End Class
End Namespace
