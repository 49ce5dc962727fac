' Prepares a report run against the SQL Server temp table #tRpt, a late-bound report object and
' the report's field lists rptFields and rptGroups. It appends nullable column definitions for
' calculated and CF_ custom fields to a temp-table statement built by the caller, and gathers the
' database fields that plain fields and formulas reference. It then fills those columns with one
' UPDATE per field, recording each failure in response("calcWarnings") so the remaining fields
' still run. createRptDef lays out the report sections in a fixed order and binds dt last.
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Excel.Section
Imports GrapeCity.ActiveReports.SectionReportModel
Imports System.Drawing

Imports System.Data.SqlClient

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
	Inherits GALTEVIO.Framework.RemoteObjectHandler

	#Region "Class Variables"

	''' <summary>
	''' Declared as Object, so members such as conditions, addControlStyle and PageFooter1 are
	''' resolved late, at run time.
	''' </summary>
	Protected rpt As Object
	#End Region



	''' <summary>
	'''  Build and add the additional calculated fields section to temp table Sql
	''' </summary>
	Public Sub addTempTableCalcFields(ByRef sql As System.Text.StringBuilder)
		Dim field As ASObject
		Dim fldSql As String

		' Fields
		For Each field In rptFields("children")
			' A blank dataType falls to Case Else, so it becomes varchar(max); "Numeric" matches
			' after ToLower.
			Select Case u.OverrideBlank(field.Item("dataType")).ToLower
				Case "date"
					fldSql = "datetime"
				Case "number", "numeric"
					' decimal(16,2) causes problems with really large or small values
					fldSql = "decimal(24,6)"
				Case Else
					fldSql = "varchar(max)"
			End Select
			' Only fields flagged calculated = "1" get a column, and a blank flag counts as "0".
			' The leading comma means sql must already hold at least one column definition.
			If u.OverrideBlank(field.Item("calculated"), "0") = "1" Then sql.Append("," & quoteName(field.Item("name")) & " " & fldSql & " null")
		Next

		'grouping fields
		For Each field In rptGroups("children")
			' Group fields whose names start with CF_ are left to addTempTableCustomFields. The
			' test is case-sensitive, so "cf_" names are handled here.
			If Microsoft.VisualBasic.Left(field.Item("name"), 3) <> "CF_" Then
				Select Case u.OverrideBlank(field.Item("dataType")).ToLower
					Case "date"
						fldSql = "datetime"
					Case "number", "numeric"
						' decimal(16,2) causes problems with really large or small values
						fldSql = "Decimal(24,6)"
					Case Else
						fldSql = "varchar(max)"
				End Select
				If u.OverrideBlank(field.Item("calculated"), "0") = "1" Then sql.Append("," & quoteName(field.Item("name")) & " " & fldSql & " null")
			End If
		Next
	End Sub

	''' <summary>
	'''  Build and add the additional custom fields section to temp table Sql
	''' </summary>
	Public Sub addTempTableCustomFields(ByRef sql As System.Text.StringBuilder)
		Dim field As ASObject
		Dim fldSql As String
		' Records the CF_ columns already added from rptFields so the group pass does not declare
		' them twice. Hashtable.Add throws if the same CF_ name appears twice in rptFields.
		Dim cfAdded As New Hashtable

		' Fields
		For Each field In rptFields("children")
			' CF_ fields get a column whether or not they are flagged calculated.
			If Left(field("name"), 3) = "CF_" Then
				cfAdded.Add(field.Item("name"), field.Item("name"))

				Select Case u.OverrideBlank(field.Item("dataType")).ToLower
					Case "date"
						fldSql = "datetime"
					Case "number", "numeric"
						' decimal(16,2) causes problems with really large or small values
						fldSql = "Decimal(24,6)"
					Case Else
						fldSql = "varchar(max)"
				End Select

				sql.Append("," & quoteName(field("name")) & " " & fldSql & " null")
			End If
		Next

		' Fields
		For Each field In rptGroups("children")

			If Left(field("name"), 3) = "CF_" Then
				Select Case u.OverrideBlank(field.Item("dataType")).ToLower
					Case "date"
						fldSql = "datetime"
					Case "number", "numeric"
						' decimal(16,2) causes problems with really large or small values
						fldSql = "Decimal(24,6)"
					Case Else
						fldSql = "varchar(max)"
				End Select

				' Try to avoid duplicate definitions
				If Not cfAdded.Contains(field.Item("name")) Then sql.Append("," & quoteName(field.Item("name")) & " " & fldSql & " null")
			End If
		Next

	End Sub


	Private Function quoteName(ByVal name As Object) As String
		' Doubles any closing bracket so the name stays one identifier: "a]b" becomes "[a]]b]".
		Return "[" & Convert.ToString(name).Replace("]", "]]") & "]"
	End Function

	''' <summary>
	''' Runs two passes. The first adds every non-calculated field name. The second adds each
	''' [token] found in calculated formulas, mapped through rptCalcTrans. Keys equal values, and
	''' the ContainsValue check prevents duplicate adds.
	''' </summary>
	Public Sub getDBFields()
		Dim formula As String
		Dim field As String = ""
		Dim dbfld As String = ""
		Dim m, s As Integer
		Dim foundCalcItem As Boolean
		Dim name As ASObject
		For Each name In rptFields("children")
			If u.OverrideBlank(name.Item("calculated"), "0") = "0" Then
				dbfld = name.Item("name")
				If Not dbFields.ContainsValue(dbfld) Then dbFields.Add(dbfld, dbfld)
			End If
		Next

		For Each name In rptFields("children")
			If u.OverrideBlank(name.Item("calculated"), "0") = "1" Then
				' An exception here stops the scan of this one formula only; the loop moves on to
				' the next field.
				Try
					formula = u.OverrideBlank(name.Item("innerText"))
					foundCalcItem = True
					s = 0
					Do While foundCalcItem
						' For "[Qty]*[Price]" the first pass gives m=0 and s=4, so field is "Qty".
						' The next search starts at 4, giving m=6 and s=12, so field is "Price".
						' Then no "[" remains and the scan ends. A "[" with no closing "]" also
						' ends it.
						m = formula.IndexOf("[", s)
						If m >= 0 Then
							s = formula.IndexOf("]", m)
							If s >= 0 Then
								field = formula.Substring(m + 1, (s - m - 1))
								dbfld = rptCalcTrans(field)
								' When rptCalcTrans gives nothing for the token, the raw token is
								' added instead; Len of Nothing is 0.
								If Len(dbfld) > 0 Then
									If Not dbFields.ContainsValue(dbfld) Then dbFields.Add(dbfld, dbfld)
								Else
									If Not dbFields.ContainsValue(field) Then dbFields.Add(field, field)
								End If
							Else
								foundCalcItem = False
							End If
						Else
							foundCalcItem = False
						End If
					Loop
				Catch ex As Exception
				End Try
			End If
		Next
	End Sub

	''' <summary>
	''' Replace individual calcfield with current value.
	''' The current calcfield format is: '[' + calcfield name + ']
	''' </summary>
	Private Function replaceCalcFields(ByVal formula As String, ByVal entity As String) As String

		Dim sections() As String
		Dim field As String
		Dim i, t As Integer
		Dim n As ASObject

		' Each piece after a "[" is taken up to its first "]" as a label. That label's node in
		' rptView supplies the dataField that replaces every "[label]" in the formula. For
		' example, "[Total Cost]/2" yields the label "Total Cost". Labels not found are left
		' unchanged.
		sections = formula.Split("[")

		For i = 0 To sections.Length - 1
			field = sections(i)
			If field.Length > 0 Then
				t = InStr(field, "]")
				If t > 0 Then

					field = Mid(field, 1, t - 1)

					n = findNode(rptView, field, "labelField")
					If n IsNot Nothing Then
						formula = formula.Replace("[" & field & "]", "[" & n("dataField") & "]")
					Else

						Debug.WriteLine("Can't find: " & field)

					End If
				End If
			End If
		Next

		Return formula

	End Function

	Private Sub updateReportStats(Reportkey As Long)
		Dim sql As New System.Text.StringBuilder
		Dim uSQL As String
		Try
			' ISNULL counts a report that has never run as 0 before adding 1. A failure only goes
			' to debug output and does not stop the run.
			uSQL = "UPDATE tReport SET RunCnt = ISNULL(RunCnt, 0) + 1, DateLastRun = GETDATE() WHERE ReportKey = '" & Reportkey & "'"
			d.ExecNonQuery(CommandType.Text, uSQL, True)
		Catch ex As Exception
			Debug.Print(ex.Message)
		End Try
	End Sub

	Private Sub updateAPIReportStats(Reportkey As Long)
		Dim sql As New System.Text.StringBuilder
		Dim uSQL As String
		Try
			' Uses the API counters, kept separate from RunCnt and DateLastRun.
			uSQL = "UPDATE tReport SET RunCntAPI = ISNULL(RunCntAPI, 0) + 1, DateLastRunAPI = GETDATE() WHERE ReportKey = '" & Reportkey & "'"
			d.ExecNonQuery(CommandType.Text, uSQL, True)
		Catch ex As Exception
			Debug.Print(ex.Message)
		End Try
	End Sub

	Private Sub updateDynamicCustomFields()
		Dim sql As New System.Text.StringBuilder
		Dim CF_GroupName, CF_SubGroup, tmpCF_KeyField As String
		tmpCF_KeyField = String.Empty
		CF_GroupName = String.Empty
		CF_SubGroup = String.Empty
		Dim cfKVP, ecf As DictionaryEntry

		If Not response.containsKey("calcWarnings") Then response("calcWarnings") = New ArrayList

		d.RemoveParameters(False)
		' Each key of CF_Entities names a #tRpt column. Its value comes from a correlated subquery
		' that joins field definitions through field sets to the stored value for this company.
		Dim cells As IDictionaryEnumerator = CF_Entities.GetEnumerator()
		While cells.MoveNext()
			cfKVP = DirectCast(cells.Current, DictionaryEntry)
			sql.Clear()

			Try
				sql.Append("update #tRpt set #tRpt." & quoteName(cfKVP.Key) & " = (")
				sql.Append("SELECT tFieldValue.FieldValue FROM tFieldValue RIGHT OUTER JOIN tFieldDef" & vbCrLf)
				sql.Append(" INNER JOIN tFieldSetField  ON tFieldDef.FieldDefKey = tFieldSetField.FieldDefKey" & vbCrLf)
				sql.Append(" RIGHT OUTER JOIN tFieldSet" & vbCrLf)
				sql.Append(" INNER JOIN tObjectFieldSet ON tFieldSet.FieldSetKey = tObjectFieldSet.FieldSetKey" & vbCrLf)
				sql.Append(" ON tFieldSetField.FieldSetKey = tFieldSet.FieldSetKey" & vbCrLf)
				sql.Append(" ON tFieldValue.ObjectFieldSetKey = tObjectFieldSet.ObjectFieldSetKey AND" & vbCrLf)
				sql.Append(" tFieldValue.FieldDefKey = tFieldDef.FieldDefKey" & vbCrLf)
				sql.Append(" WHERE tFieldDef.OwnerEntityKey = " & companyKey.ToString)

				' By default the entity is dfltCFEntity and the field name is the key without
				' "CF_". An entry "Contact|CT" in Dynamic_EntityFlds turns "CF_CT_Region" into
				' entity "Contact" and field "Region".
				tmpCF_KeyField = Mid(cfKVP.Key, 4)
				CF_GroupName = dfltCFEntity

				For Each ecf In Dynamic_EntityFlds
					CF_SubGroup = "CF_" + ecf.Value.Split("|")(1).ToString + "_"
					If cfKVP.Key.ToString.StartsWith(CF_SubGroup) Then
						tmpCF_KeyField = cfKVP.Key.ToString.Substring(CF_SubGroup.Length)
						CF_GroupName = ecf.Value.Split("|")(0).ToString
						Exit For
					End If
				Next

				' The row link is the #tRpt column named entity + "_CustomFieldKey", for example
				' [Contact_CustomFieldKey].
				sql.Append("   AND tFieldValue.ObjectFieldSetKey = #tRpt." & quoteName(CF_GroupName & "_CustomFieldKey") & vbCrLf)
				sql.Append("   AND tFieldDef.AssociatedEntity = '" & u.SQLEscape(CF_GroupName) & "'" & vbCrLf)
				' FieldName hyphens become underscores before comparing, matching column names
				' such as CF_Due_Date for a field defined as Due-Date.
				sql.Append("   AND REPLACE(tFieldDef.FieldName, '-', '_') = '" & u.SQLEscape(tmpCF_KeyField) & "')")

				d.ExecNonQuery(CommandType.Text, sql.ToString, True)
			Catch ex As Exception
				' Records the failed column as a warning and continues with the next entry.
				response("calcWarnings").Add("There was an error updating '" + cfKVP.Key + "'. " + ex.Message.Replace(Environment.NewLine, " "))
			End Try
		End While
	End Sub


	Private Sub updateDynamicCalculatedFields(dynamicFields As ASObject, nodeName As String)
		If Not response.containsKey("calcWarnings") Then response("calcWarnings") = New ArrayList

		For Each node As ASObject In dynamicFields("children")
			If u.OverrideBlank(node("calculated"), "0") = "1" Then
				Dim sql As String

				Try
					' Field references are renamed through rptCalcTrans. Any construct that
					' ReportFormulaError flags is rejected before it reaches SQL.
					Dim formula As String = u.ReportFormulaRename(u.OverrideBlank(node("innerText")), rptCalcTrans)
					Dim formulaError As String = u.ReportFormulaError(formula)
					If formulaError.Length > 0 Then Throw New Exception("The formula uses """ & formulaError & """, which a report formula cannot use.")
					' "#" is turned into a single quote in both the name and the formula, so #abc#
					' becomes 'abc'. The updates run in list order, so a later formula reads
					' columns an earlier one has already set.
					sql = quoteName(u.OverrideBlank(node("name")).Replace("#", "'")) & " = " & formula.Replace("#", "'")
					sql = "update #tRpt set " & sql

					d.ExecNonQuery(CommandType.Text, sql, True)
				Catch ex As Exception
					' Uses displayHeading, not the column name, so the warning shows the heading
					' the user sees.
					response("calcWarnings").Add("There was an error calculating '" + node("displayHeading") + "'. " + ex.Message.Replace(Environment.NewLine, " "))
				End Try
			End If
		Next
	End Sub

	''' <summary>
	'''Checks to verify custom field is still being used by a fieldset
	''' </summary>
	''' <param name="FieldDefKey">Field Definition key that defines the custom field</param>
	''' <returns>True or False</returns> 
	Private Function cfFieldIsUsed(ByVal FieldDefKey As Long, ByVal fieldEntity As String) As Boolean
		Dim drField As DataRow
		' A key that is zero or below returns False without querying. Otherwise the result is
		' whether the stored procedure reports a UsedFieldCount above zero.
		Dim cfKey As Long = u.OverrideBlank(FieldDefKey, 0L, "")

		If cfKey > 0 Then
			d.RemoveParameters(False)
			d.AddParameter("@FieldDefKey", cfKey, 0, 0)
			d.AddParameter("@AssociatedEntity", fieldEntity, 0, 0)
			drField = d.ExecuteDataRow("spCF_GetFieldSetsUsingEntityField")

			If u.OverrideBlank(drField("UsedFieldCount"), 0L, "") > 0 Then
				Return True
			Else
				Return False
			End If
		End If

		Return False
	End Function

	''' <summary>
	'''  Creates the Active Report definition for fields and grouping
	''' </summary>
	Protected Overridable Sub createRptDef()
		Dim lbl As Label
		' Sections are built in the order grouping, page header, detail and footer. The first step
		' that sets errorsExist ends the build, leaving later sections and the data binding
		' undone.
		setupRptGrouping()
		If errorsExist Then
			Return
		End If
		setupRptPageHeader()
		If errorsExist Then
			Return
		End If

		setupRptDetailSection()
		If errorsExist Then
			Return
		End If
		setupRptFooter()
		If errorsExist Then
			Return
		End If

		If u.OverrideNull(rptDef("ShowConditions"), 0L) = 1 Then
			rpt.conditions = condDisplay.ToString
		End If

		Try
			Dim exportTypeExcel As Boolean
			' A failure while setting this flag is ignored and the build goes on.
			If exportType = ReportRunManager.exportType.EXCEL Then exportTypeExcel = True Else exportTypeExcel = False
			rpt.exportTypeExcel = exportTypeExcel
		Catch ex As Exception

		End Try


		lbl = New Label
		rpt.addControlStyle(lbl, "font-family", reportFont)
		rpt.addControlStyle(lbl, "font-size", reportPageFooterFontSize.ToString & "pt")
		With lbl
			.Alignment = GrapeCity.ActiveReports.Document.Section.TextAlignment.Left
			' reportCount is read at this point, so it must already hold the final record count.
			.Text = "Records: " & reportCount.ToString()
			.Left = 0
			.Width = 1.5F
			.Top = 0.03F
			.ForeColor = Color.Black
		End With
		rpt.PageFooter1.Controls.Add(lbl)


		' The data table is bound only after every section and control has been added.
		rpt.DataSource = dt
		rpt.Document.Printer.PrinterName = ""
	End Sub
End Class
End Namespace
