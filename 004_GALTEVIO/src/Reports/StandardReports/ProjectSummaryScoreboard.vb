' Produces the project summary scoreboard. It reads date, zero-display, labor, client, division
' and section options from the request. Each chosen option becomes a localized condition line
' using the string keys loaded at the start, and all options go to the
' spRptProjectSummaryScoreboard procedure. The first returned table is the report's main data
' source. A second table, when project details are requested, feeds the detail section with an
' optional sort, and a row limit applies to scheduled runs.
Imports com.TheSilentGroup.Fluorine
Imports WJFramework
Imports WJApplicationFramework
Imports GALTEVIO.Reports.Framework
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
Public Class ProjectSummaryScoreboard : Inherits StandardReportBase
    Private dbCommand As GALTEVIO.Framework.DAL = d

	Public Overrides Function run(ByVal request As ASObject) As ASObject
		' Registers the localized label texts keyed by the numbers that appear between the first
		' pair of pipes in the addCondition strings below, such as 35413 for the start date.
		loadLanguage("{'S_35420':{'text':'Client: ','DE':'Kunde: ','stringKey':35420,'ES':'Cliente: ','FR':'Client: '},'S_35422':{'text':'Include Completed Project Details','DE':'Schließen abgeschlossener Projektdetails ein','stringKey':35422,'ES':'Incluir detalles del proyecto completados','FR':'Inclure les détails du projet terminé'},'S_35421':{'text':'Division: ','DE':'Aufteilung: ','stringKey':35421,'ES':'División: ','FR':'Division: '},'S_35418':{'text':'Show Labor Gross','DE':'Show Labor Gross','stringKey':35418,'ES':'Mostrar labor bruta','FR':'Afficher le travail brut'},'S_35419':{'text':'Account Manager: ','DE':'Account-Manager: ','stringKey':35419,'ES':'Gerente de cuenta: ','FR':'Gestionnaire de compte: '},'S_35416':{'text':'Hide Zeroes','DE':'Ausblenden von Zeroes','stringKey':35416,'ES':'Ocultar ceros','FR':'Masquer les zéros'},'S_35417':{'text':'Show Labor Net','DE':'Show Labor Net','stringKey':35417,'ES':'Mostrar red de mano de obra','FR':'Afficher Le filet de travail'},'S_35414':{'text':'End Date: ','DE':'Enddatum: ','stringKey':35414,'ES':'Fecha de finalización: ','FR':'Date de fin: '},'S_35415':{'text':'Show Zeroes','DE':'Show Zeroes','stringKey':35415,'ES':'Mostrar ceros','FR':'Afficher Les zéros'},'S_35413':{'text':'Start Date: ','DE':'Startdatum: ','stringKey':35413,'ES':'Fecha de inicio: ','FR':'Date de début: '}}")
		' On failed initialization the prepared response is returned without querying.
		If initReport(request, aspxCaller:=False) = False Then Return response

		reportName = "ProjectSummaryScoreboard"

		rpt = New rptProjectSummaryScoreboard

		Dim clientLabel As String = "Client"
		Dim startDate, startDateParamValue, endDate, endDateParamValue As String
		Dim hideZeroes, showLaborNet, showLaborGross, limitToAM As Integer
		Dim divisionKey As Long
		Dim clientKeyList As String
		Dim includeProjectDetails As Int16

		'------ Get run-time parameters   
		limitToAM = OverrideBlank(parms("LimitToAM"), 0) 'if this parm comes from saved desc, it will come in as a boolean

		clientLabel = OverrideBlank(parms("ClientLabel"), "Client")
		startDateParamValue = OverrideBlank(parms("StartDate"), "")
		endDateParamValue = OverrideBlank(parms("EndDate"), "")
		' A missing start or end date defaults to today's short date string.
		If Len(startDateParamValue) = 0 Then startDateParamValue = Now.ToShortDateString
		If Len(endDateParamValue) = 0 Then endDateParamValue = Now.ToShortDateString

		' The formatted dates are used only for the condition text, while the raw parameter values
		' are what the procedure receives.
		startDate = FormatDate(startDateParamValue)
		endDate = FormatDate(endDateParamValue)

		' Condition strings follow the pattern "|stringKey|label|value". Key 0 is used for client
		' conditions, which have no loaded translation.
		addCondition("|35413|Start Date: |" & startDate)
		addCondition("|35414|End Date: |" & endDate)

		' The variable is filled from ShowZeroes, so 1 records "Show Zeroes" and anything else
		' records "Hide Zeroes". The same value goes to @ShowZeroes.
		hideZeroes = OverrideBlank(parms("ShowZeroes"), 0)
		If hideZeroes = 1 Then
			addCondition("|35415|Show Zeroes|")
		Else
			addCondition("|35416|Hide Zeroes|")
		End If

		showLaborNet = OverrideBlank(parms("ShowLaborNet"), 0)
		If showLaborNet = 1 Then
			addCondition("|35417|Show Labor Net|")
		End If
		showLaborGross = OverrideBlank(parms("ShowLaborGross"), 0)
		If showLaborGross = 1 Then
			addCondition("|35418|Show Labor Gross|")
		End If


		If limitToAM = 1 Then
			addCondition("|35419|Account Manager: |" & GetUserName(userKey))
		End If


		clientKeyList = OverrideBlank(parms("ClientKeys"))
		If clientKeyList <> "" Then
			Dim keyArray() As String = clientKeyList.Split(","c)
			Dim concatenatedClientList As String = ""
			If keyArray.Length = 1 Then
				' A single key of 0 is reported as "Client Is Blank" instead of looking up a
				' company name.
				If CDbl(keyArray(0)) = 0.0 Then
					addCondition("|0|Client Is Blank|")
				Else
					addCondition("|0|Client: |" & GetCompanyName(CLng(keyArray(0))))
				End If
			ElseIf keyArray.Length = 0 Then
				addCondition("|0|All Clients|")
			Else
				For i As Integer = 0 To keyArray.Length - 1
					' Each name is followed by ", " and the final two characters are cut off. For
					' example, keys "3,8" give "NameA, NameB, ", which is trimmed to "NameA,
					' NameB".
					concatenatedClientList = concatenatedClientList & GetCompanyName(CLng(keyArray(i))) & ", "
				Next
				concatenatedClientList = concatenatedClientList.Substring(0, concatenatedClientList.Length - 2)
				addCondition("|0|Clients: |" & concatenatedClientList)
			End If
		Else
			addCondition("|0|All Clients|")
		End If

		divisionKey = OverrideBlank(parms("ClientDivisionKey"), 0)
		If divisionKey > 0 Then
			addCondition("|35421|Division: |" & GetClientDivisionName(divisionKey))
		End If
		' Project details default to included (1) when the parameter is absent.
		includeProjectDetails = OverrideBlank(parms("IncludeProjectDetails"), 1)
		If includeProjectDetails = 1 Then
			addCondition("|35422|Include Completed Project Details|")
		End If

		' Old parameters on the shared command are cleared before this procedure's full set is
		' added.
		dbCommand.RemoveParameters(False)
		dbCommand.AddParameter("@CompanyKey", companyKey)
		dbCommand.AddParameter("@StartDate", startDateParamValue)
		dbCommand.AddParameter("@EndDate", endDateParamValue)
		dbCommand.AddParameter("@ClientDivisionKey", DBValue(divisionKey))
		dbCommand.AddParameter("@ShowZeroes", hideZeroes)
		dbCommand.AddParameter("@ShowLaborNet", showLaborNet)
		dbCommand.AddParameter("@ShowLaborGross", showLaborGross)
		dbCommand.AddParameter("@IncludeRequests", OverrideBlank(parms("IncludeRequests"), 1))
		dbCommand.AddParameter("@IncludeProjectSummary", OverrideBlank(parms("IncludeProjectSummary"), 1))
		dbCommand.AddParameter("@IncludeCompletedProjects", OverrideBlank(parms("IncludeCompletedProjects"), 1))
		dbCommand.AddParameter("@IncludeHoursByProjectType", OverrideBlank(parms("IncludeHoursByProjectType"), 1))
		dbCommand.AddParameter("@IncludeHoursByClient", OverrideBlank(parms("IncludeHoursByClient"), 1))
		dbCommand.AddParameter("@IncludeHoursByDivision", OverrideBlank(parms("IncludeHoursByDivision"), 1))
		dbCommand.AddParameter("@IncludeBillingByClient", OverrideBlank(parms("IncludeBillingByClient"), 1))
		dbCommand.AddParameter("@WithAdvBills", OverrideBlank(parms("WithAdvBills"), 0))
		dbCommand.AddParameter("@IncludeProjectDetails", includeProjectDetails)
		dbCommand.AddParameter("@UserKey", userKey)
		dbCommand.AddParameter("@LimitToAM", limitToAM)
		dbCommand.AddParameter("@ClientKeys", clientKeyList)

		Dim ds As DataSet = dbCommand.ExecuteDataset("spRptProjectSummaryScoreboard")

		If dbCommand.Populated Then
			rpt.showLaborNet = showLaborNet
			rpt.showLaborGross = showLaborGross
			rpt.clientLabel = clientLabel
			rpt.conditions = conditions

			If ds.Tables.Count > 0 Then
				' A scheduled run, identified by a positive calendarReportKey, with more than 5000
				' main rows records an error instead of binding data. That error then keeps
				' runReport from executing.
				If (OverrideNull(calendarReportKey, 0) > 0 And ds.Tables(0).Rows.Count > 5000) Then

					appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")

				Else
					rpt.DataSource = ds.Tables(0).DefaultView
				End If


			End If


			rpt.includeProjectDetails = includeProjectDetails

			If includeProjectDetails = 1 Then
				' Detail data is bound only when the procedure returned exactly two tables.
				If ds.Tables.Count = 2 Then

					Dim detailDataView As DataView = ds.Tables(1).DefaultView
					Dim detailGroupBy As Int16 = OverrideBlank(parms("ProjectDetailsGroupBy"), 0)
					rpt.detailGroupBy = detailGroupBy
					If detailGroupBy > 0 Then
						' Values 1 through 4 sort the details by project type, client, division or
						' office. Any other value leaves the procedure's row order.
						Select Case detailGroupBy
							Case 1
								detailDataView.Sort = "ProjectTypeName"
							Case 2
								detailDataView.Sort = "ClientName"
							Case 3
								detailDataView.Sort = "DivisionName"
							Case 4
								detailDataView.Sort = "OfficeName"
						End Select
					End If

					rpt.projectDetailData = detailDataView
				End If
			End If
		Else
			appendError("No Data Found", "row")
		End If

		' The report is rendered only when no error was recorded above, including the row-limit
		' and No Data Found cases.
		If errorsExist = False Then
			runReport()
		End If

		setEndTime()

		Return response
	End Function

End Class
End Namespace
