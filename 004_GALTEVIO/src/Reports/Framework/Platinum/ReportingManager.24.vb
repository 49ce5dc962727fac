' Exports report rows as CSV text, records sort entries for report fields, and reads report
' condition values. CSVRunReport first gathers report groups and then displayed fields into one
' column list. It writes a quoted header line and then one quoted line per DataView row,
' formatting date columns by culture. addSort and addDynamicSort fill the shared sorts collection,
' keyed by sort position. The condition getters search rptConditions children by dsField or
' control name and return the override when no node matches.
Imports com.TheSilentGroup.Fluorine
Imports System.Text
Imports GALTEVIO.Framework

Namespace Reports.Framework.Platinum
Partial Public Class ReportingManager
	Inherits GALTEVIO.Framework.RemoteObjectHandler


	Private Function CSVRunReport(ByVal dv As DataView, ByVal culture As Integer) As StringBuilder
		Dim sb As New StringBuilder()
		Dim iColCount As Integer
		Dim iColTotal As Integer
		Dim sFmtString As String
		Dim fld As com.TheSilentGroup.Fluorine.ASObject
		Dim sItem As String
		' When this parameter is true, the hidden fields in rptHideFields are written as the
		' leading columns of both the header and every data row.
		Dim bIncludeHiddenFieldsInCSV As Boolean = u.OverrideBlank(parms.Item("includeHiddenFieldsInCSV"), False, "")
		Dim sheets As New ArrayList()
		Dim grp As com.TheSilentGroup.Fluorine.ASObject
		Dim fieldName As String
		Dim sFieldName As String = ""

		' Runs the UTC conversion when either dates or times are not yet localized, before any row
		' value is read below.
		If Not Me.bUTCDateLocalized Or Not Me.bUTCTimeLocalized Then
			convertUTCTimes()
		End If

		' Groups are added before fields, so group columns come first in the CSV.
		For Each grp In rptGroups("children")
			sheets.Add(grp)
		Next

		'add the flatten data to each field
		For Each fld In rptFields("children")
			' Only displayed fields become columns; 1 is passed as the fallback when display is
			' blank.
			If u.OverrideBlank(fld.item("display"), 1L, "") = 1L Then
				If isDynamicReport Then
					sFmtString = fld.item("formatString")
					fld("formatstring") = sFmtString
				Else
					fieldName = fld("name")
					' Normalizes the name to match columnInfo keys, e.g. "Due Date (UTC)" becomes
					' "Due_Date__UTC_".
					sFieldName = fieldName.Replace("-", "_").Replace(" ", "_").Replace("(", "_").Replace(")", "_").Replace("&", "_").Replace(".", "_")
					Dim ci As com.TheSilentGroup.Fluorine.ASObject = columnInfo(sFieldName)
					If Not IsNothing(ci) Then
						sFmtString = u.OverrideBlank(ci("formatString"))
					Else
						sFmtString = ""
					End If
					' Stored under the lowercase key "formatstring", which the row loop reads to
					' choose a date format.
					fld("formatstring") = sFmtString
				End If
				sheets.Add(fld)
			End If
		Next
		' iColTotal counts every sheet entry plus any hidden columns, so the loops can tell the
		' last column, which gets a closing quote instead of the "," separator.
		iColTotal = sheets.Count
		If bIncludeHiddenFieldsInCSV Then
			iColTotal = iColTotal + rptHideFields.Length
		End If

		' start the line
		If iColTotal > 0 Then sb.Append("""")
		iColCount = 1
		If bIncludeHiddenFieldsInCSV Then
			Dim hIdx As Integer
			For hIdx = 0 To rptHideFields.Length - 1
				sb.Append(rptHideFields(hIdx))
				sb.Append(""",""")
				iColCount = iColCount + 1
			Next hIdx
		End If
		For Each fld In sheets
			If u.OverrideBlank(fld.item("display"), 1L, "") = 1L Then
				sb.Append(u.OverrideBlank(fld.item("displayHeading"), fld.item("columnHeading")))
				If iColCount < iColTotal Then
					sb.Append(""",""")
				Else
					sb.Append("""")
				End If
			End If
			' The counter advances for every sheet entry, displayed or not, so it stays in step
			' with iColTotal.
			iColCount = iColCount + 1
		Next fld
		sb.Append(vbCrLf)

		' Writes one CSV line per DataView row, in the view's current order.
		For Each item As Object In dv
			iColCount = 1
			If iColTotal > 0 Then sb.Append("""")
			' first add hidden fields to csv
			If bIncludeHiddenFieldsInCSV Then
				Dim hIdx2 As Integer
				For hIdx2 = 0 To rptHideFields.Length - 1
					sItem = u.OverrideNull(item(rptHideFields(hIdx2)))
					' Doubles embedded quotes for CSV, so a"b is written as a""b.
					sItem = sItem.Replace("""", """""")
					sb.Append(sItem)
					sb.Append(""",""")
					iColCount = iColCount + 1
				Next hIdx2
			End If
			For Each fld In sheets
				If u.OverrideBlank(fld.item("display"), 1L, "") = 1L Then
					' Date values are formatted and not quote-escaped. The column key replaces
					' only spaces and hyphens, unlike the wider replacement used for columnInfo.
					If u.OverrideBlank(fld.item("dataType")).ToLower = "date" Then
						sFmtString = fld.item("formatstring")
						' LocalTime and ShortTime write only the time, LocalDateTime and
						' ShortDateTime write date and time, and any other format writes the date.
						Select Case sFmtString
							Case "LocalTime"
								sb.Append(u.FormatTime(item(Replace(Replace(fld("name"), " ", "_"), "-", "_")), culture))
							Case "ShortTime"
								sb.Append(u.FormatTime(item(Replace(Replace(fld("name"), " ", "_"), "-", "_")), culture))      ' bug 5135
							Case "LocalDateTime"
								sb.Append(u.FormatDateTime(item(Replace(Replace(fld("name"), " ", "_"), "-", "_")), culture))
							Case "ShortDateTime"
								sb.Append(u.FormatDateTime(item(Replace(Replace(fld("name"), " ", "_"), "-", "_")), culture))
							Case Else
								sb.Append(u.FormatDate(item(Replace(Replace(fld("name"), " ", "_"), "-", "_")), culture, 0))
						End Select
					Else
						sItem = u.OverrideNull(item(safeAsName(fld("name"))))
						sItem = sItem.Replace("""", """""")
						' Bug 20190.  When the summary information shows up on multiple
						'                lines (because it's longer than about 225 character), the \r\n that
						'                are placed in the data are bringing this information in at this state.
						sItem = sItem.Replace(vbCr, "").Replace(vbLf, "")
						sb.Append(sItem)
					End If
					If iColCount < iColTotal Then
						sb.Append(""",""")
					Else
						sb.Append("""")
					End If
				End If
				iColCount = iColCount + 1
			Next fld
			sb.Append(vbCrLf)
		Next item
		Return sb
	End Function

#Region " Set Sort Rules "

	''' <summary>
	''' A sortOrder that is blank or "0" means no sort. The first field to claim a position wins,
	''' and later fields with the same position are ignored. Any direction other than "1" sorts
	''' descending. For example, order "2" with direction "0" on Amount adds key 2 with "Amount desc
	''' |Amount". Convert.ToInt16 throws on a non-numeric or out-of-range order.
	''' </summary>
	Private Sub addSort(ByVal field As com.TheSilentGroup.Fluorine.ASObject, ByVal fieldName As String)
		Dim sortStr As String = ""
		Dim sortOrder As String = u.OverrideBlank(field.item("sortOrder"), "0")
		If sortOrder = "0" Then Exit Sub
		Dim sortDirec As String = u.OverrideBlank(field.item("sortDirection"), "1")
		If Not sorts.Contains(Convert.ToInt16(sortOrder)) Then
			If sortDirec = "1" Then
				sorts.Add(Convert.ToInt16(sortOrder), fieldName + " asc |" + fieldName)
			Else
				sorts.Add(Convert.ToInt16(sortOrder), fieldName + " desc |" + fieldName)
			End If
		End If
	End Sub

	''' <summary>
	''' Same rules as addSort, but the stored value is only the clause, e.g. "Amount asc ", without
	''' the "|name" suffix.
	''' </summary>
	Private Sub addDynamicSort(ByVal field As com.TheSilentGroup.Fluorine.ASObject, ByVal fieldName As String)
		Dim sortStr As String = ""
		Dim sortOrder As String = u.OverrideBlank(field.item("sortOrder"), "0")
		If sortOrder = "0" Then Exit Sub
		Dim sortDirec As String = u.OverrideBlank(field.item("sortDirection"), "1")
		If Not sorts.Contains(Convert.ToInt16(sortOrder)) Then
			If sortDirec = "1" Then
				sorts.Add(Convert.ToInt16(sortOrder), fieldName + " asc ")
			Else
				sorts.Add(Convert.ToInt16(sortOrder), fieldName + " desc ")
			End If
		End If
	End Sub

#End Region

	''' <summary>
	''' Always adds the tRptSecurityGroup key to data, using an empty table when the procedure
	''' returns nothing, so readers can rely on the key.
	''' </summary>
	Private Sub getRptSecurityGroups(ByRef reportKey As Long)
		' [sptReportGetGroupByKey]
		' @CompanyKey 
		' @ReportKey 
		d.RemoveParameters(False)
		d.AddParameter("@CompanyKey", companyKey, 0, 0)
		d.AddParameter("@ReportKey", reportKey, 0, 0)
		dt = d.ExecuteDataTable("sptReportGetGroupByKey")
		If d.Populated Then
			data.Add("tRptSecurityGroup", dt)
		Else
			data.Add("tRptSecurityGroup", New DataTable)
		End If
	End Sub

	''' <summary>
	''' Returns an empty string when the temp table is within the limit. If the count query fails,
	''' the count stays 0 and no message is returned. For example, "Project" with 5200 rows and a
	''' limit of 5000 gives "The number of Projects involved in this report is 5200, but only 5000
	''' can be processed…".
	''' </summary>
	Public Function tooManyRecordsMsg(ByVal sFieldName As String, ByVal sTempTable As String, ByVal lRecMax As Long) As String
		Dim lTempTableRecCount As Long = 0
		Dim sRtn As String = ""
		' Not binds more loosely than <>, so the prefix is added only when the name has no "#"
		' anywhere.
		If Not InStr(sTempTable, "#") <> 0 Then
			sTempTable = "#" & sTempTable
		End If
		Try
			d.RemoveParameters(False)
			' Closing brackets are doubled so the name stays inside one bracketed identifier.
			lTempTableRecCount = d.ExecScalar(CommandType.Text, "SELECT COUNT(*) FROM [" & sTempTable.Replace("]", "]]") & "]")
		Catch ex As Exception
		End Try
		If lTempTableRecCount > lRecMax Then
			sRtn = "The number of " & sFieldName & "s involved in this report is " & lTempTableRecCount & ", "
			sRtn &= "but only " & lRecMax & " can be processed. "
			sRtn &= "Use search criteria to limit the number of " & sFieldName & "s."
		End If
		Return sRtn
	End Function

	''' <summary>
	''' Returns true for the first field whose name matches and whose display is 1. And evaluates
	''' both sides, without short-circuiting.
	''' </summary>
	Private Function fieldDisplayed(ByVal FieldName As String) As Boolean
		Dim field As com.TheSilentGroup.Fluorine.ASObject
		For Each field In rptFields("children")
			If field.item("name") = FieldName And field.item("display") = 1 Then
				Return True
			End If
		Next
		Return False
	End Function

#Region " Get COndition Values "

	''' <summary>
	''' Matches conditions by their dsField; the getConditionValueString family below matches by
	''' control instead.
	''' </summary>
	Public Function getConditionValueDS(ByVal field As String, Optional ByVal [override] As String = "") As String
		Dim node As com.TheSilentGroup.Fluorine.ASObject = findNode(rptConditions("children"), "dsField", field)
		If Not IsNothing(node) Then
			Return u.OverrideBlank(node.item("Value"), [override])
		Else
			Return [override]
		End If
	End Function

	Public Function getConditionValueDS(ByVal field As String, ByVal [override] As Long) As Long
		Dim node As com.TheSilentGroup.Fluorine.ASObject = findNode(rptConditions("children"), "dsField", field)
		If Not IsNothing(node) Then
			Return u.OverrideBlank(node.item("Value"), [override], "")
		Else
			Return [override]
		End If
	End Function

	''' <summary>
	''' The result is returned as Long, so a Double is rounded on return, e.g. 2.5 becomes 2 under
	''' VB's round-half-to-even.
	''' </summary>
	Public Function getConditionValueDS(ByVal field As String, ByVal [override] As Double) As Long
		Dim node As com.TheSilentGroup.Fluorine.ASObject = findNode(rptConditions("children"), "dsField", field)
		If Not IsNothing(node) Then
			Return u.OverrideBlank(node.item("Value"), [override], "", 2)
		Else
			Return [override]
		End If
	End Function

	''' <summary>
	''' Matches by control name, returning the override when no condition or value is found.
	''' </summary>
	Public Function getConditionValueString(ByVal ControlName As String, Optional ByVal [Override] As String = "") As String
		Dim node As com.TheSilentGroup.Fluorine.ASObject = findNode(rptConditions("children"), "control", ControlName)
		If Not IsNothing(node) Then
			Return u.OverrideBlank(node.item("Value"), [Override])
		Else
			Return [Override]
		End If
	End Function

	Public Function getConditionValueLong(ByVal ControlName As String, Optional ByVal [Override] As Long = 0) As Long
		Dim node As com.TheSilentGroup.Fluorine.ASObject = findNode(rptConditions("children"), "control", ControlName)
		If Not IsNothing(node) Then
			Return u.OverrideBlank(node.item("Value"), [Override], "")
		Else
			Return [Override]
		End If
	End Function

	''' <summary>
	''' Passes 2 as an extra argument, the same as the Double overload of getConditionValueDS.
	''' </summary>
	Public Function getConditionValueDouble(ByVal ControlName As String, Optional ByVal [Override] As Double = 0) As Double
		Dim node As com.TheSilentGroup.Fluorine.ASObject = findNode(rptConditions("children"), "control", ControlName)
		If Not IsNothing(node) Then
			Return u.OverrideBlank(node.item("Value"), [Override], "", 2)
		Else
			Return [Override]
		End If
	End Function

#End Region

#Region " Class Variables "

#End Region

End Class
End Namespace
