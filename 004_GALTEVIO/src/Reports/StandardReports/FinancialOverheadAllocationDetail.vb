' Builds the financial overhead allocation detail report from a single stored-procedure query
' filtered by company, GL account type and date range. It loads localized strings first, and the
' numeric keys in later condition texts match keys in that set. The user's session decides whether
' a GL company filter is passed. Each supplied filter is also recorded as a printed condition. The
' data is then bound to the report, or an error is recorded, before rendering.
Imports GALTEVIO.Framework

Namespace Reports.StandardReports

Public Class FinancialOverheadAllocationDetail

	Inherits GALTEVIO.Reports.Framework.StandardReportBase

	Public Overrides Function run(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

		loadLanguage("{'S_35156':{'text':'From: ','DE':'Von: ','stringKey':35156,'ES':'De: ','FR':'De: '},'S_35155':{'text':'GL AccountType: All','DE':'GL-Kontotyp: Alle','stringKey':35155,'ES':'GL AccountType: Todos','FR':'GL AccountType: Tous les'},'S_35154':{'text':'GL AccountType: Other Expense','DE':'GL-Kontotyp: Sonstige Ausgaben','stringKey':35154,'ES':'GL AccountType: Otro gasto','FR':'GL AccountType: Autres dépenses'},'S_35153':{'text':'GL AccountType: Expense','DE':'GL-Kontotyp: Ausgaben','stringKey':35153,'ES':'GL AccountType: Gasto','FR':'GL AccountType: Dépenses'},'S_35152':{'text':'GL AccountType: Cost of Goods Sold','DE':'GL-Kontotyp: Kosten der verkauften Waren','stringKey':35152,'ES':'GL AccountType: Costo de los bienes vendidos','FR':'GL AccountType: Coût des marchandises vendues'},'S_35151':{'text':'No Company Specified','DE':'Kein Unternehmen angegeben','stringKey':35151,'ES':'Ninguna empresa especificada','FR':'Aucune société spécifiée'},'S_35150':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35150,'ES':'Empresa: ','FR':'Société: '},'S_35157':{'text':'To: ','DE':'An: ','stringKey':35157,'ES':'Para: ','FR':'À: '}}")

		' If initialization fails, the response is returned right away, so no query runs.
		If Not initReport(request) Then Return response

		reportName = "FinancialOverheadAllocationDetail"

		rpt = New rptFinancialOverheadAllocationDetail()
		' The user's session is loaded only so that UseGLCompanies can be read below.
		Dim ses As New DBSession()

		ses.Load( _
			"user", _
			userKey, _
			False _
			)

		d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
		d.AddParameter("@GLAccountType", SqlDbType.Int, 16, u.DBValue(parms("GLAccountType"), 0L), 0, 0)
		d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBDateValue(parms("StartDate"), False))
		d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBDateValue(parms("EndDate"), False))
		' When GL companies are off, or the key is blank, -1 is sent instead of a company key.
		If ses.UseGLCompanies Then
			d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("GLCompanyKey"), -1L, ""), 0, 0)
		Else
			d.AddParameter("@GLCompanyKey", -1L, 0, 0)
		End If
		d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey, 0, 0)
		dv = d.ExecuteDataView("spRptAllocationDetailBackup")

		If ses.UseGLCompanies Then
			' A key above 0 prints the company name and sets the report logo, a key of 0 prints
			' the no-company condition, and a negative key prints nothing.
			If u.OverrideBlank(parms("GLCompanyKey"), 0L, "") > 0L Then
				Dim row As DataRow = f.GetGLCompanyRow(parms("GLCompanyKey"))
				addCondition("|35150|Company: |" & u.OverrideNull(row("GLCompanyName"), ""), 100)
				rpt.msGLCompanyLogo = u.OverrideNull(row("ReportLogo"), "")
			ElseIf u.OverrideBlank(parms("GLCompanyKey"), 0L, "") = 0L Then
				addCondition("|35151|No Company Specified|", 100)
			End If
		End If

		' Only the values 50 to 53 get a label, so any other positive value adds no condition.
		If u.OverrideBlank(parms("GLAccountType"), 0L, "") > 0L Then
			If parms("GLAccountType") = 50 Then _
				addCondition("|35152|GL AccountType: Cost of Goods Sold|", 100)
			If parms("GLAccountType") = 51 Then _
				addCondition("|35153|GL AccountType: Expense|", 100)
			If parms("GLAccountType") = 52 Then _
				addCondition("|35154|GL AccountType: Other Expense|", 100)
			If parms("GLAccountType") = 53 Then _
				addCondition("|35155|GL AccountType: All|", 100)
		End If

		If u.OverrideBlank(parms("StartDate")).Length > 0 Then
			addCondition("|35156|From: |" & u.FormatDate(parms("StartDate"), culture, 0), 100)
		End If

		If u.OverrideBlank(parms("EndDate")).Length > 0 Then
			addCondition("|35157|To: |" & u.FormatDate(parms("EndDate"), culture, 0), 100)
		End If

		If d.Populated Then

			' A scheduled run, meaning a calendar key above 0, that returns more than 5000 rows
			' gets an error instead of data.
			If u.OverrideNull(calendarReportKey, 0L) > 0L And dv.Count > 5000 Then
				appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
			Else
			rpt.conditions = conditions
			rpt.DataSource = dv
			End If

		Else
			appendError("No Data Found", "row", "", "")
		End If

		' The report renders only when no error has been recorded, while the end time is set
		' either way.
		If Not errorsExist Then runReport()
		setEndTime()

		Return response

	End Function

End Class

End Namespace
