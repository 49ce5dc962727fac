' Builds the actual-hours report from the request's filter keys, grouping code and date range, and
' returns the shared response. `run` loads the localized strings, then `initReport`, and only
' after that reads `parms`. It adds one header condition line per active filter and grouping, then
' calls the stored procedure with every key. It sorts the rows for the chosen grouping and binds
' them to the report, or records an error. The report is rendered only when no error was recorded,
' and the end time is set on every path past initialization.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
	Public Class ProjectEmployeeActualHours
		Inherits GALTEVIO.Reports.Framework.StandardReportBase

		Public Sub New()
			MyBase.new()
		End Sub

		Public Overrides Function run(ByVal request As ASObject) As ASObject
			' Maps each string key used in the `addCondition` lines to its default text and
			' translations. Condition lines with key 0 have no entry here.
			Dim sLocalizedString As String = "{'S_35370':{'text':'End Date ','DE':'Enddatum ','stringKey':35370,'ES':'Fecha de finalización ','FR':'Date de fin '},'S_35373':{'text':'Department: ','DE':'Abteilung: ','stringKey':35373,'ES':'Departamento: ','FR':'Département: '},'S_35372':{'text':'Office: ','DE':'Büro: ','stringKey':35372,'ES':'Oficina: ','FR':'Bureau: '},'S_35375':{'text':'Grouped by Office','DE':'Gruppiert nach Office','stringKey':35375,'ES':'Agrupado por oficina','FR':'Regroupés par Office'},'S_35369':{'text':'Start Date ','DE':'Startdatum ','stringKey':35369,'ES':'Fecha de inicio ','FR':'Date de début '},'S_35377':{'text':'Grouped by GL Company','DE':'Gruppiert nach GL Company','stringKey':35377,'ES':'Agrupado por GL Company','FR':'Regroupé par GL Company'},'S_35376':{'text':'Grouped by Department','DE':'Gruppiert nach Abteilungen','stringKey':35376,'ES':'Agrupado por Departamento','FR':'Regroupés par le Ministère'},'S_35378':{'text':'Grouped by Week','DE':'Gruppiert nach Woche','stringKey':35378,'ES':'Agrupado por semana','FR':'Regroupés par semaine'},'S_35374':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35374,'ES':'Empresa: ','FR':'Société: '},'S_35371':{'text':'Employee: ','DE':'Mitarbeiter: ','stringKey':35371,'ES':'Empleado: ','FR':'Employé: '}}"
			loadLanguage(sLocalizedString)
			' When initialization fails, the response is returned before the report name, the
			' report object or any parameter is touched.
			If (Not initReport(request)) Then
				Return response
			End If
			MyBase.reportName = "ProjectEmployeeActualHours"
			rpt = New rptAdminEmployeeActualHours()
			' Blank keys become -1. The condition checks below act only on values greater than
			' zero, so -1 produces no header line.
			Dim nSupervisorKey As Long = u.OverrideBlank(parms("SupervisorKey"), -1, "")
			Dim nUserKey As Long = u.OverrideBlank(parms("UserKey"), -1, "")
			Dim nOfficeKey As Long = u.OverrideBlank(parms("OfficeKey"), -1, "")
			Dim nDepartmentKey As Long = u.OverrideBlank(parms("DepartmentKey"), -1, "")
			Dim nGLCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), -1, "")
			Dim nGroupBy As Integer = u.OverrideBlank(parms("GroupBy"), 0, "")
			' These are display strings in the run culture only. The stored procedure receives the
			' raw parameters through `DBDateValue`.
			Dim sStartDate As String = u.OverrideBlank(u.FormatDate(parms("StartDate"), runMgr.culture), "")
			Dim sEndDate As String = u.OverrideBlank(u.FormatDate(parms("EndDate"), runMgr.culture), "")
			' Conditions follow a `|key|text|value` pattern, and the key selects the localized
			' text.
			addCondition("|35369|Start Date |" & sStartDate)
			addCondition("|35370|End Date |" & sEndDate)
			' When `GroupByField` gives an empty name for the code, there is no group column, so
			' the group header and footer are hidden.
			If Len(GroupByField(nGroupBy)) > 0 Then
				rpt.GroupHeader1.DataField = GroupByField(nGroupBy)
				rpt.txtHeader1.DataField = GroupByField(nGroupBy)
			Else
				rpt.GroupHeader1.Visible = False
				rpt.GroupFooter1.Visible = False
			End If
			' A chosen employee replaces the supervisor, office, department and company lines in
			' the header. All of those keys are still sent to the procedure.
			If nUserKey > 0 Then
				addCondition("|35371|Employee: |" & f.GetUserName(nUserKey))
			Else
				If nSupervisorKey > 0 Then
					addCondition("|0|Supervisor: |" & f.GetUserName(nSupervisorKey))
				End If
				If nOfficeKey > 0 Then
					addCondition("|35372|Office: |" & f.GetOfficeName(nOfficeKey))
				End If
				If nDepartmentKey > 0 Then
					addCondition("|35373|Department: |" & f.GetDepartmentName(nDepartmentKey))
				End If
				If nGLCompanyKey > 0 Then
					addCondition("|35374|Company: |" & f.GetGLCompanyName(nGLCompanyKey))
				End If
			End If
			' Each listed grouping code adds exactly one descriptive line. Any other code adds
			' none.
			If nGroupBy = 1 Then addCondition("|35375|Grouped by Office|")
			If nGroupBy = 2 Then addCondition("|35376|Grouped by Department|")
			If nGroupBy = 308 Then addCondition("|35377|Grouped by GL Company|")
			' Stays 0 unless the code is 311, and is sent as `@Weekly`.
			Dim nWeekly As Integer
			If nGroupBy = 311 Then
				addCondition("|35378|Grouped by Week|")
				nWeekly = 1
			End If
			If nGroupBy = 320 Then addCondition("|0|Grouped by Employee|")
			If nGroupBy = 325 Then addCondition("|0|Grouped by Supervisor|")
			' Clears parameters left on the shared data object before this procedure's set is
			' added.
			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@StartDate", u.DBDateValue(parms("StartDate")))
			d.AddParameter("@EndDate", u.DBDateValue(parms("EndDate")))
			d.AddParameter("@SupervisorKey", nSupervisorKey)
			d.AddParameter("@UserKey", nUserKey)
			d.AddParameter("@OfficeKey", nOfficeKey)
			d.AddParameter("@DepartmentKey", nDepartmentKey)
			d.AddParameter("@GLCompanyKey", nGLCompanyKey)
			d.AddParameter("@Weekly", u.OverrideBlank(nWeekly, 0, ""))
			d.AddParameter("@ExcludeZeroRemaining", u.OverrideBlank(parms("ExcludeZeroRemaining"), 0, ""))
			d.AddParameter("@Culture", u.OverrideBlank(u.ci(runMgr.culture).Name, "en-US"))
			dv = d.ExecuteDataView("spRptActualVsMinimumHours")
			' Code 311 sorts on `SortWeekOfDate` instead of the group column. A code of 0 or below
			' keeps the procedure's row order.
			If nGroupBy > 0 Then
				If nGroupBy = 311 Then
					dv.Sort = "SortWeekOfDate"
				Else
					dv.Sort = GroupByField(nGroupBy)
				End If
			End If
			If d.Populated Then
				' The row limit applies only to scheduled runs. For example, `calendarReportKey` 7
				' with 5001 rows gives the error, while 5000 rows, or any count with no key, binds
				' normally.
				If u.OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
					Me.appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
				Else
					rpt.conditions = conditions
					rpt.DataSource = dv
				End If
			Else
				Me.appendError("No Data Found")
			End If

			' Rendering is skipped after "No Data Found" or the row-limit error, but `setEndTime`
			' still runs.
			If (Not errorsExist) Then
				runReport()
			End If

			setEndTime()

			Return response

		End Function

	End Class
End Namespace
