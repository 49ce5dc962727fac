' Handles the dynamic-report requests of the reports service and a few listing helpers. Each
' public method calls initRequest first and works only when it returns true, fills the shared data
' and response objects, and ends with setEndTime. runDynamicReport copies request parameters into
' shared fields, rewrites calculated-field formulas from column headings to field names, runs a
' report class loaded by name, then updates #tRpt with the calculated fields before selecting the
' data. Each stored-procedure call clears the shared parameter list of d before adding its own
' parameters.
Imports System.Data
Imports System.Xml
Imports System.Data.SqlClient
Imports com.TheSilentGroup.Fluorine
Imports System.Runtime.Serialization.Formatters
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Text
Imports System.Net.Mime.MediaTypeNames
Imports System.Math

Imports ActiveReports
Imports ActiveReports.Export
Imports ActiveReports.Document
Imports ActiveReports.Export.Pdf
Imports ActiveReports.Export.Rtf
Imports ActiveReports.ReportSer

Imports System.Linq
Imports ITHit.WebDAV.Client
Imports System.Web.HttpUtility


Namespace Reports
Partial Public Class Services
	Inherits RemoteObjectHandler

	''' <summary>
	''' Builds one custom-field descriptor. With cfLabel "Job" and FieldName "Size" the name is
	''' "CF_Job_Size" and the label is the caption plus " (Job)". With no label the name is
	''' "CF_Size".
	''' </summary>
	Private Function getCustomFieldDef(fieldDefRow As System.Data.DataRowView, Optional cfLabel As String = "", Optional addToViewFields As Boolean = False) As Hashtable

		Dim ttFieldDef As New Hashtable
		With ttFieldDef

			.Add("name", "CF_" & IIf(cfLabel.Length > 0, cfLabel & "_", "") & fieldDefRow("FieldName"))
			.Add("label", fieldDefRow("Caption") & IIf(cfLabel.Length > 0, " (" & cfLabel & ")", ""))
			.Add("fieldName", fieldDefRow("FieldName"))
			.Add("valueList", fieldDefRow("ValueList"))
			.Add("entity", fieldDefRow("AssociatedEntity"))

			' DisplayType 10 sets the multiCheckBox flag and is also typed as a string below.
			If fieldDefRow("DisplayType") = 10 Then
				.Add("multiCheckBox", 1)
			Else
				.Add("multiCheckBox", 0)
			End If

			' A DisplayType not listed here, such as 8, adds no "type" key, so the type read back
			' later is Nothing.
			Select Case fieldDefRow("DisplayType")
				Case 1, 2
					.Add("type", "numeric")
				Case 3
					.Add("type", "date")
				Case 4, 5, 6, 7, 9, 10
					.Add("type", "string")
			End Select

			' This runs after the type is set, so schemaObj receives the name together with its
			' type.
			If addToViewFields Then schemaObj.Add(.Item("name"), .Item("type"))

			.Add("required", fieldDefRow("Required"))
		End With

		Return ttFieldDef

	End Function

	''' <summary>
	''' A failed drop of #tl is ignored and the method goes on. A failed drop of a #cf table returns
	''' at once, so the #cf tables after it are not dropped.
	''' </summary>
	Private Sub dropListingTempTables()

		If useTimelineFields Then
			Try
				d.ExecNonQuery(CommandType.Text, "drop table #tl", False)
			Catch ex As Exception

			End Try
		End If

		If useNewCF = False Then

			If useCF1 Then
				Try
					d.ExecNonQuery(CommandType.Text, "drop table #cf1", False)
				Catch ex As Exception
					Return
				End Try
			End If

			If useCF2 Then
				Try
					d.ExecNonQuery(CommandType.Text, "drop table #cf2", False)
				Catch ex As Exception
					Return
				End Try
			End If

			If useCF3 Then
				Try
					d.ExecNonQuery(CommandType.Text, "drop table #cf3", False)
				Catch ex As Exception
					Return
				End Try
			End If

		End If

	End Sub
	''' <summary>
	''' Writes reportKey as the LastRun attribute of the child element named by reportID in the
	''' user's listings document. The element is created if it is absent, and the whole document is
	''' then saved back. The default key 0 is stored as "0".
	''' </summary>
	Private Sub saveListingLastRun(reportID As String, Optional reportKey As Long = 0)
		Dim x As XmlDocument = s.LoadEntity(kListings, userKey)
		Dim n As XmlNode = x.DocumentElement.SelectSingleNode(reportID)
		If IsNothing(n) Then n = l.XMLAppendChild(x, x.DocumentElement, reportID, "", False)
		l.XMLSetAttrValue(x, n, "LastRun", reportKey.ToString)
		s.SaveEntity(kListings, userKey, x)
	End Sub

#Region " Dynamic Reports "

	Public Function initDynamicReport(request As ASObject) As ASObject

		Dim xmlDoc As XmlDocument

		If initRequest(request, True, False) Then

			' The user's stored dynamic-report conditions are sent back whole as XML text.
			xmlDoc = s.LoadEntity(kDynamicReports, parms.Item("userKey"))
			data.Add("userConditions", xmlDoc.OuterXml)

			setEndTime()

		End If

		Return response

	End Function

	Public Function saveDynamicReport(request As ASObject) As ASObject

		Dim reportAdded As Boolean

		If initRequest(request, True, False) Then

			reportAdded = False
			reportKey = parms.Item("reportKey")
			reportID = parms.Item("reportID")

			' A negative reportKey marks a new report: it is inserted and its key is taken from
			' the identity output. Any other key updates the existing row.
			If reportKey < 0 Then

				reportAdded = True

				d.RemoveParameters(False)
				d.AddParameter("@Name", parms.Item("name"), 0, 0)
				d.AddParameter("@ReportType", parms.Item("reportType"), 0, 0)
				d.AddParameter("@FieldDefinition", parms.Item("fields"), 0, 0)
				d.AddParameter("@Private", parms.Item("privateReport"), 0, 0)
				d.AddParameter("@UserKey", parms.Item("userKey"), 0, 0)
				d.AddParameter("@CompanyKey", parms.Item("companyKey"), 0, 0)
				d.AddParameter("@ReportHeading1", parms.Item("reportHeading1"), 0, 0)
				d.AddParameter("@ReportHeading1Align", parms.Item("reportHeading1Align"), 0, 0)
				d.AddParameter("@ReportHeading2", parms.Item("reportHeading2"), 0, 0)
				d.AddParameter("@ReportHeading2Align", parms.Item("reportHeading2Align"), 0, 0)
				d.AddParameter("@Orientation", parms.Item("orientation"), 0, 0)
				d.AddParameter("@GroupBy", parms.Item("groupBy"), 0, 0)
				d.AddParameter("@ShowConditions", parms.Item("showConditions"), 0, 0)
				d.AddParameter("@ReportID", reportID, 0, 0)
				d.AddParameter("@GroupByDefinition", parms.Item("groups"), 0, 0)
				d.AddParameter("@LockedColumns", parms.Item("lockedColumns"), 0, 0)
				d.AddParameter("@DefaultReportKey", DBNull.Value, 0, 0)
				d.AddParameter("@AutoExpandGroups", parms.Item("autoExpandGroups"), 0, 0)
				d.AddIdentity("@oIdentity")
				d.ExecNonQuery("sptReportDynamicInsert")

				If d.ErrorCount = 0 Then
					' A negative procedure return value is treated as failure and ends the request
					' with an error in the response.
					If d.ReturnValue < 0 Then
						appendError("Report definition could not be saved", "row", "", "")
						Return response
					Else
						reportKey = d.GetIdentity("@oIdentity")
					End If
				End If

			Else

				d.RemoveParameters(False)
				d.AddParameter("@ReportKey", reportKey, 0, 0)
				d.AddParameter("@Name", parms.Item("name"), 0, 0)
				d.AddParameter("@FieldDefinition", parms.Item("fields"), 0, 0)
				d.AddParameter("@Private", parms.Item("privateReport"), 0, 0)
				d.AddParameter("@UserKey", parms.Item("userKey"), 0, 0)
				d.AddParameter("@ReportHeading1", parms.Item("reportHeading1"), 0, 0)
				d.AddParameter("@ReportHeading1Align", parms.Item("reportHeading1Align"), 0, 0)
				d.AddParameter("@ReportHeading2", parms.Item("reportHeading2"), 0, 0)
				d.AddParameter("@ReportHeading2Align", parms.Item("reportHeading2Align"), 0, 0)
				d.AddParameter("@Orientation", parms.Item("orientation"), 0, 0)
				d.AddParameter("@GroupBy", parms.Item("groupBy"), 0, 0)
				d.AddParameter("@ShowConditions", parms.Item("showConditions"), 0, 0)
				d.AddParameter("@GroupByDefinition", parms.Item("groups"), 0, 0)
				d.AddParameter("@LockedColumns", parms.Item("lockedColumns"), 0, 0)
				d.AddParameter("@AutoExpandGroups", parms.Item("autoExpandGroups"), 0, 0)
				d.ExecNonQuery("sptReportDynamicUpdate")

				If d.ErrorCount = 0 Then
					If d.ReturnValue < 0 Then
						appendError("Report definition could not be updated", "row", "", "")
						Return response
					End If
				End If

			End If

			' For an insert this is the new identity, so the client learns the key of the report
			' it just created.
			data.Add("reportKey", reportKey)

			' The visibility list is written for both inserts and updates, keyed by the final
			' report key.
			d.RemoveParameters(False)
			d.AddParameter("@ReportKey", reportKey, 0, 0)
			d.AddParameter("@MyKeys", parms.Item("visibleTo"), 0, 0)
			d.ExecNonQuery("spRptSecurityGroupInsert")

			' The report list is reloaded only when a report was added, because an update leaves
			' the list unchanged.
			If reportAdded Then getDynamicReports()
			getRptSecurityGroups(reportKey)
			setEndTime()

		End If

		Return response

	End Function

	Public Function deleteDynamicReport(request As ASObject) As ASObject

		If initRequest(request, True, False) Then

			reportKey = parms.Item("reportKey")
			reportID = parms.Item("reportID")

			d.RemoveParameters(False)
			d.AddParameter("@ReportKey", reportKey, 0, 0)
			' A negative return value stops the request; otherwise the report list and security
			' groups are reloaded for the response.
			d.ExecNonQuery("sptReportDelete")

			If d.ErrorCount = 0 Then
				If d.ReturnValue < 0 Then
					appendError("The report could not be deleted", "row", "", "")
					Return response
				End If
			End If

			getDynamicReports()
			getRptSecurityGroups(reportKey)
			setEndTime()

		End If

		Return response

	End Function

	Public Function runDynamicReport(request As ASObject, Optional ByVal rptOH As System.Runtime.Remoting.ObjectHandle = Nothing) As ASObject

		Dim xmlDoc As XmlDocument
		Dim n As XmlNode

		If initRequest(request, True, False) Then

			isDynamicReport = True

			' These parameters fill class-level fields that the report class and the later helper
			' calls read.
			reportKey = parms.Item("reportKey")
			reportID = parms.Item("reportID")
			exportType = parms.Item("exportType")
			' A report object is created only for a positive exportType; zero means on-screen data
			' only.
			If exportType > 0 Then createRpt()
			restrictWhereClause = parms.Item("restrictWhereClause")
			rptOptions = parms.Item("options")

			xmlDoc = parms.Item("currConditions")
			rptConditions = xmlDoc.DocumentElement

			xmlDoc = parms.Item("currentReport")
			rptFields = xmlDoc.SelectSingleNode("report/fields")
			rptGroups = xmlDoc.SelectSingleNode("report/groups")

			xmlDoc = parms.Item("defaultFields")
			rptAllFields = xmlDoc.SelectSingleNode("defaultFields/fields")

			' Blank culture and time-zone values fall back to fixed defaults.
			culture = l.OverrideBlank(parms.Item("culture"), 1033L, "")
			timeZoneIndex = l.OverrideBlank(parms.Item("timeZoneIndex"), 35L, "")
			rptAdvancedOptions = parms.Item("advancedOptions")

			' The conditions are saved before the saveConditionsOnly check, so a conditions-only
			' request still stores them.
			saveConditions(kDynamicReports, reportID, reportKey)

			If l.OverrideBlank(parms.Item("saveConditionsOnly"), False, "") Then
				Return setResponse()
			End If

			' Only the first field named CF_CustomFields is used. Each entity is stored with its
			' label as "entity|label".
			For Each node As XmlNode In rptAllFields.SelectNodes("field")
				If l.XMLGetAttrValue(node, "name") = "CF_CustomFields" Then
					Dynamic_EntityFlds.Add("cfEntity1", l.XMLGetAttrValue(node, "cfEntity1") & "|" & l.XMLGetAttrValue(node, "cfLabel1"))
					Dynamic_EntityFlds.Add("cfEntity2", l.XMLGetAttrValue(node, "cfEntity2") & "|" & l.XMLGetAttrValue(node, "cfLabel2"))
					Dynamic_EntityFlds.Add("cfEntity3", l.XMLGetAttrValue(node, "cfEntity3") & "|" & l.XMLGetAttrValue(node, "cfLabel3"))
					Exit For
				End If
			Next

			xmlDoc = parms.Item("currentReport")

			' CF_ fields are entered in CF_Entities with 0. Calculated fields get their formula
			' rewritten to field names, and their heading-to-name mapping is recorded for later
			' substitution.
			For Each n In rptFields.SelectNodes("field")

				If Left(l.XMLGetAttrValue(n, "name"), 3) = "CF_" Then
					'check whether there are any custom fields

					CF_Entities.Add(l.XMLGetAttrValue(n, "name"), 0)

				ElseIf l.XMLGetAttrValue(n, "calculated") = "1" Then

					Dim tmp As String = replaceCalcFields(l.XMLGetNodeValue(n, "description", Nothing))
					l.XMLSetNodeValue(xmlDoc, n, "description", tmp, False)

					rptCalcTrans.Add(l.XMLGetAttrValue(n, "columnHeading"), l.XMLGetAttrValue(n, "name"))

				End If
			Next

			' Read again from xmlDoc so that the fields node carries the formulas just rewritten.
			rptFields = xmlDoc.SelectSingleNode("report/fields")

			For Each n In rptGroups.SelectNodes("group")

				' A custom field that is also a group is set to 1, and a group-only custom field
				' is added as 1, so 1 marks grouping use.
				If Left(l.XMLGetAttrValue(n, "name"), 3) = "CF_" Then

					If CF_Entities.ContainsKey(l.XMLGetAttrValue(n, "name")) Then
						CF_Entities.Item(l.XMLGetAttrValue(n, "name")) = 1
					Else
						CF_Entities.Add(l.XMLGetAttrValue(n, "name"), 1)
					End If

				ElseIf l.XMLGetAttrValue(n, "calculated") = "1" Then

					Dim tmp As String = replaceCalcFields(l.XMLGetNodeValue(n, "description", Nothing))
					l.XMLSetNodeValue(xmlDoc, n, "description", tmp, False)

					' The indexer assignment lets a group overwrite a heading already added by the
					' fields pass instead of failing on a duplicate.
					rptCalcTrans(l.XMLGetAttrValue(n, "columnHeading")) = l.XMLGetAttrValue(n, "name")

				End If

			Next

			rptGroups = xmlDoc.SelectSingleNode("report/groups")

			' A caller may supply the report object. Otherwise it is created from the WJRpt
			' assembly with the type name ending in reportID.
			If rptOH Is Nothing Then
				rptOH = Activator.CreateInstance("WJRpt", "GALTEVIO.Reports.DynamicReports." & reportID)
			End If
			rptExec = rptOH.Unwrap

			rptExec.run(Me, d)

			condDisplay.Append(dynamicConditions)

			' Calculated columns are filled only after the report class has run, and before the
			' data is selected and the temp table dropped.
			updateDynamicCalculatedFields(rptFields, "field")
			updateDynamicCalculatedFields(rptGroups, "group")
			updateDynamicCustomFields()

			selectDynamicData()
			dropDynamicTempTable()

			setEndTime()

		End If

		Return response

	End Function

	''' <summary>
	''' For "[Hours]*[Rate]", Split on "[" gives "", "Hours]*" and "Rate]". Each piece is cut at "]"
	''' to get a heading. If a field in rptAllFields has that columnHeading, every "[Hours]" becomes
	''' "[&lt;that field's name&gt;]". Pieces without "]" and headings with no match are left
	''' unchanged.
	''' </summary>
	Private Function replaceCalcFields(formula As String) As String

		Dim tmpArray As String() = formula.Split("[")
		Dim n As XmlNode

		Dim term As String, i As Integer

		For i = 0 To tmpArray.Length - 1
			term = tmpArray(i)
			If term.Length > 0 Then
				Dim indx As Integer = InStr(term, "]")
				If indx > 0 Then
					term = Mid(term, 1, indx - 1)
					For Each n In rptAllFields.SelectNodes("field")
						If l.XMLGetAttrValue(n, "columnHeading") = term Then
							formula = formula.Replace("[" & term & "]", "[" & l.XMLGetAttrValue(n, "name") & "]")
							Exit For
						End If
					Next
				End If
			End If
		Next

		Return formula

	End Function

	Private Sub updateReportStats(Reportkey As Long)
		Dim Sql As New StringBuilder()
		Try
			' Missing run counts count as 0. Any failure is only printed to debug output and does
			' not reach the response.
			Sql.Append("UPDATE tReport SET RunCnt = ISNULL(RunCnt, 0) + 1, DateLastRun = GETDATE() WHERE ReportKey = '" & Reportkey & "'")
			d.ExecNonQuery(CommandType.Text, Sql.ToString, False)
		Catch ex As Exception
			Debug.Print(ex.Message)
		End Try
	End Sub
	''' <summary>
	''' Runs one UPDATE on #tRpt for each calculated node. First, headings of other calculated
	''' fields in the formula are replaced with their bracketed names through rptCalcTrans.
	''' </summary>
	Private Sub updateDynamicCalculatedFields(dynamicFields As XmlNode, nodeName As String)

		' The list is created once, so the field and group calls add to the same warnings.
		If response.ContainsKey("calcWarnings") = False Then response.Item("calcWarnings") = New ArrayList

		Dim fieldNode As XmlNode
		Dim calcStmt As String

		For Each fieldNode In dynamicFields.SelectNodes(nodeName)
			If l.OverrideBlank(l.XMLGetAttrValue(fieldNode, "calculated"), "0") = "1" Then
				Try
					Dim formula As String = l.OverrideBlank(l.XMLGetNodeValue(fieldNode, "description", Nothing))
					For Each de As DictionaryEntry In rptCalcTrans
						formula = formula.Replace("[" & Convert.ToString(de.Key) & "]", bracketName(Convert.ToString(de.Value)))
					Next
					Dim formulaError As String = l.ReportFormulaError(formula)
					' A formula rejected by ReportFormulaError is never executed. Its message
					' becomes a warning through the catch below.
					If formulaError.Length > 0 Then Throw New Exception("The formula uses """ & formulaError & """, which a report formula cannot use.")
					calcStmt = bracketName(l.OverrideBlank(l.XMLGetAttrValue(fieldNode, "name"))) & " = " & formula

					' The Replace applies only to the assignment text, not the "#tRpt" prefix, so
					' "#abc#" in a formula becomes 'abc'.
					calcStmt = "update #tRpt set " & calcStmt.Replace("#", "'")
					d.ExecNonQuery(CommandType.Text, calcStmt, False)

				Catch ex As Exception
					' A failing field adds a warning under its displayHeading and the loop moves
					' on, so one bad formula does not stop the others.
					response("calcWarnings").Add("There was an error calculating '" & l.XMLGetAttrValue(fieldNode, "displayHeading") & "'. " & ex.Message.Replace(Environment.NewLine, " "))
				End Try
			End If
		Next

	End Sub

#End Region 'Dynamic Reports

End Class
End Namespace
