' Builds a billable-dollar summary report from the spRptChargeabilitySummary stored procedure and
' a configurable ActiveReports section layout. The run method resolves the period, loads GL
' company and team keys into session temp tables, and calls the procedure on one open connection.
' It then narrows the rows with DataView filters and records the chosen criteria as report
' conditions. It also maps up to three group-by codes through myGroupBy onto the report's group
' sections and sort order. The results are either rendered or, when the GoogleFinancials flag is
' set, returned as raw data; getCounts and getGoogleString serve related lookups.
Imports System.Data.SqlClient
Imports WJFramework
Imports GrapeCity.ActiveReports.SectionReportModel
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
	Public Class ProjectBillableDollarSummary
		Inherits GALTEVIO.Reports.Framework.StandardReportBase

		''' <summary>
		''' Runs in a fixed order: parameters and lookups, then temp tables, the procedure call,
		''' conditions and filters, then layout and output. The temp tables must exist before the
		''' procedure is executed.
		''' </summary>
		Public Overrides Function run(ByVal request As ASObject) As ASObject

			' The stringKey values here match the numeric keys embedded in the addCondition labels
			' below, such as 37332 for "Year: ".
			loadLanguage("{'S_35332':{'stringKey':35332,'FR':'Client: ','DE':'Kunde: ','ES':'Cliente: ','text':'Client: '},'S_37340':{'text':'Division: ','DE':'Aufteilung: ','stringKey':37340,'ES':'División: ','FR':'Division: '},'S_36790':{'text':'Parent Client: ','DE':'Übergeordneter Kunde: ','stringKey':36790,'ES':'Cliente principal: ','FR':'Client parent : '},'S_35334':{'stringKey':35334,'FR':'Produit: ','DE':'Produkt: ','ES':'Producto: ','text':'Product: '},'S_35335':{'stringKey':35335,'FR':'Budget du travail: ','DE':'Arbeitsbudget: ','ES':'Presupuesto Laboral: ','text':'Labor Budget: '},'S_37343':{'text':'Suppress zero rows','DE':'Unterdrücken von Nullzeilen','stringKey':37343,'ES':'Suprimir filas cero','FR':'Supprimer zéro ligne'},'S_35329':{'stringKey':35329,'FR':'Inclure des projets non facturables','DE':'Nicht fakturierbare Projekte einschließen','ES':'Incluir proyectos no facturables','text':'Include Non Billable Projects'},'S_35328':{'stringKey':35328,'FR':'Nombre de mois: ','DE':'Anzahl der Monate: ','ES':'Número de meses: ','text':'Number Of Months: '},'S_35339':{'stringKey':35339,'FR':'Groupe par bureau','DE':'Gruppieren nach = Büro','ES':'Agrupar por oficina','text':'Group By = Office'},'S_35338':{'stringKey':35338,'FR':'Groupe par bureau et département','DE':'Gruppe nach = Büro und Abteilung','ES':'Agrupar por oficina y departamento','text':'Group By = Office and Department'},'S_37345':{'text':'Group By = Office and Department','DE':'Gruppe nach = Büro und Abteilung','stringKey':37345,'ES':'Grupo Por = Oficina y Departamento','FR':'Groupe par = Bureau et Département'},'S_35331':{'stringKey':35331,'FR':'Département: ','DE':'Abteilung: ','ES':'Departamento: ','text':'Department: '},'S_35330':{'stringKey':35330,'FR':'Bureau: ','DE':'Büro: ','ES':'Oficina: ','text':'Office: '},'S_35333':{'stringKey':35333,'FR':'Division: ','DE':'Aufteilung: ','ES':'División: ','text':'Division: '},'S_35340':{'stringKey':35340,'FR':'Groupe par \\' Département','DE':'Gruppe nach = Abteilung','ES':'Agrupar por Departamento','text':'Group By = Department'},'S_35327':{'stringKey':35327,'FR':'Mois: ','DE':'Monat: ','ES':'Mes: ','text':'Month: '},'S_35326':{'stringKey':35326,'FR':'Année: ','DE':'Jahr: ','ES':'año: ','text':'Year: '},'S_35337':{'stringKey':35337,'FR':'Société GL:','DE':'Firma GL:','ES':'Empresa GL:','text':'GL Company:'},'S_35336':{'stringKey':35336,'FR':'Supprimer zéro rangées','DE':'Unterdrücken von Nullzeilen','ES':'Suprimir cero filas','text':'Suppress zero rows'},'S_37342':{'text':'Labor Budget: ','DE':'Arbeitsbudget: ','stringKey':37342,'ES':'Presupuesto laboral: ','FR':'Budget du travail: '},'S_37339':{'text':'Client: ','DE':'Kunde: ','stringKey':37339,'ES':'Cliente: ','FR':'Client: '},'S_37338':{'text':'Parent Client: ','DE':'Übergeordneter Kunde: ','stringKey':37338,'ES':'Cliente principal: ','FR':'Client parent : '},'S_37347':{'text':'Group By = Department','DE':'Gruppe nach = Abteilung','stringKey':37347,'ES':'Grupo por = Departamento','FR':'Groupe par = Département'},'S_37346':{'text':'Group By = Office','DE':'Gruppieren nach = Büro','stringKey':37346,'ES':'Grupo por = Oficina','FR':'Groupe par = Bureau'},'S_37333':{'text':'Month: ','DE':'Monat: ','stringKey':37333,'ES':'Mes: ','FR':'Mois: '},'S_37332':{'text':'Year: ','DE':'Jahr: ','stringKey':37332,'ES':'año: ','FR':'Année: '},'S_37335':{'text':'Include Non Billable Projects','DE':'Nicht fakturierbare Projekte einschließen','stringKey':37335,'ES':'Incluir proyectos no facturables','FR':'Inclure les projets non facturés'},'S_37334':{'text':'Number Of Months: ','DE':'Anzahl der Monate: ','stringKey':37334,'ES':'Número de meses: ','FR':'Nombre de mois: '},'S_37337':{'text':'Department: ','DE':'Abteilung: ','stringKey':37337,'ES':'Departamento: ','FR':'Département: '},'S_37336':{'text':'Office: ','DE':'Büro: ','stringKey':37336,'ES':'Oficina: ','FR':'Bureau: '},'S_37344':{'text':'GL Company:','DE':'Firma GL:','stringKey':37344,'ES':'Empresa GL:','FR':'Société GL:'},'S_37341':{'text':'Product: ','DE':'Produkt: ','stringKey':37341,'ES':'Producto: ','FR':'Produit: '}}")

			' If initialisation fails, the response prepared by initialisation is returned and
			' nothing else runs.
			If Not initReport(request) Then Return response

			reportName = "ProjectBillableDollarSummary"

			rpt = New rptBillableDollarSummary

			Dim dt As New DataTable
			Dim dv2 As DataView
			Dim groupBy1 As Integer
			Dim groupBy2 As Integer
			Dim groupBy3 As Integer
			Dim sumBy1 As Integer

			Dim isMonthInGroup As Short = 0
			Dim isStaffInGroup As Short = 0
			' A blank YTDLastMonth counts as 0, so the explicit Year, Month and NumberOfMonths
			' parameters are used.
			Dim YTDLastMonth As Short = u.OverrideBlank(parms("YTDLastMonth"), 0, "")

			Dim theYear As Integer
			Dim theMonth As Integer
			Dim numberMonths As Integer
			If YTDLastMonth = 1 Then
				' Year-to-date through last month. Run in January, it covers January to December
				' of the previous year. Run in May, it covers months 1 to 4 of the current year.
				If Now.Today.Month - 1 = 0 Then
					Dim theYearPre As Integer = Convert.ToInt32(Now.ToString("yyyy"))
					theYearPre = theYearPre - 1
					theYear = theYearPre
					theMonth = 1
					numberMonths = 12
				Else
					theYear = Convert.ToInt32(Now.ToString("yyyy"))
					theMonth = 1
					numberMonths = Now.Today.Month - 1
				End If
			Else
				theYear = parms("Year")
				theMonth = parms("Month")
				numberMonths = parms("NumberOfMonths")
			End If

			sumBy1 = u.OverrideBlank(parms("SumBy1"), 0, "")
			groupBy1 = u.OverrideBlank(parms("GroupBy1"), 0, "")
			groupBy2 = u.OverrideBlank(parms("GroupBy2"), 0, "")
			groupBy3 = u.OverrideBlank(parms("GroupBy3"), 0, "")
			' Group code 5 (month) or 6 (user) at any of the three levels sets a flag passed to
			' the procedure as @IsMonthInGroup or @IsStaffInGroup.
			If groupBy1 = 5 Or groupBy2 = 5 Or groupBy3 = 5 Then isMonthInGroup = 1

			If groupBy1 = 6 Or groupBy2 = 6 Or groupBy3 = 6 Then isStaffInGroup = 1

			Dim glCompanyKeys As String = u.OverrideBlank(parms("GLCompanyKeys"), "")

			Dim officeKeys As String = u.OverrideBlank(parms("OfficeKeys"), "")
			Dim departmentKeys As String = u.OverrideBlank(parms("DepartmentKeys"), "")
			Dim userKeys As String = u.OverrideBlank(parms("UserKeys"), "")
			Dim teamKeys As String = u.OverrideBlank(parms("TeamKeys"), "")
			Dim isGoogleFinancials As Boolean = parms("GoogleFinancials")
			Dim officeNames As String = ""
			' Builds readable names for the condition line. Keys "3,7" become "NameA, NameB, ",
			' and the final two characters are then trimmed off. A non-numeric key makes
			' Int64.Parse throw.
			If officeKeys.Length > 0 Then
				Dim arr() As String = officeKeys.Split(",")

				Dim hasItems As Boolean = False
				For Each i As String In arr
					officeNames &= f.GetOfficeName(Int64.Parse(i)) & ", "
					hasItems = True
				Next
				If hasItems Then officeNames = officeNames.Substring(0, officeNames.Length - 2)
			End If

			Dim departmentNames As String = ""
			If departmentKeys.Length > 0 Then
				Dim arr() As String = departmentKeys.Split(",")

				Dim hasItems As Boolean = False
				For Each i As String In arr
					departmentNames &= f.GetDepartmentName(Int64.Parse(i)) & ", "
					hasItems = True
				Next
				If hasItems Then departmentNames = departmentNames.Substring(0, departmentNames.Length - 2)
			End If
			Dim userNames As String = ""
			If userKeys.Length > 0 Then
				Dim arr() As String = userKeys.Split(",")

				Dim hasItems As Boolean = False
				For Each i As String In arr
					' A user key of 0 is shown as "Is Blank" rather than looked up by name.
					If i = 0 Then
						userNames &= "Is Blank, "
					Else
						userNames &= f.GetUserName(Int64.Parse(i)) & ", "
					End If
					hasItems = True
				Next
				If hasItems Then userNames = userNames.Substring(0, userNames.Length - 2)
			End If

			' Keeping the connection open lets the session-scoped temp tables survive until the
			' stored procedure runs on the same connection.
			d.AutoCloseConnection = False
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)

			If glCompanyKeys <> "" Then
				Dim gckeys As String() = glCompanyKeys.Split(",")
				Dim v As Int64

				For i As Integer = 0 To gckeys.Length - 1
					v = u.OverrideBlank(gckeys(i), 0, "")

					' A blank entry becomes 0 and is inserted. Values below -1 are skipped, while
					' -1 and 0 are kept.
					If v >= -1 Then
						d.RemoveParameters()
						d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & v.ToString & ")")
					End If
				Next i
			End If

			d.AutoCloseConnection = False
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #TeamKeys (TeamKey int NULL)", True)

			If teamKeys <> "" Then
				Dim gckeys As String() = teamKeys.Split(",")
				Dim v As Int64

				For i As Integer = 0 To gckeys.Length - 1
					v = u.OverrideBlank(gckeys(i), 0, "")

					If v >= -1 Then
						d.RemoveParameters()
						d.ExecNonQuery(CommandType.Text, "INSERT #TeamKeys (TeamKey) VALUES (" & v.ToString & ")")
					End If
				Next i
			End If

			' This value feeds both @ParentClientKey and the Parent Client condition line further
			' down.
			Dim tParentClientKey As Integer = u.OverrideBlank(parms("ParentClientKey"), 0, "")
			'Don't filter by parent client if filtered by ClientKey

			If u.OverrideBlank(parms("ClientKey"), 0, "") > 0 Then tParentClientKey = 0
			' The parameter list was cleared before the temp-table statements, so the procedure
			' receives only the parameters added from here on.
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(parms("ClientKey")))
			d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(parms("ClientDivisionKey")))
			d.AddParameter("@ClientProductKey", SqlDbType.Int, u.DBValue(parms("ClientProductKey")))
			d.AddParameter("@LaborBudgetKey", SqlDbType.Int, u.DBValue(parms("LaborBudgetKey")))

			d.AddParameter("@Year", SqlDbType.Int, u.DBValue(theYear))
			d.AddParameter("@Month", SqlDbType.Int, u.DBValue(theMonth))
			d.AddParameter("@NumberOfMonths", SqlDbType.Int, u.DBValue(numberMonths))
			' Blank flags default to 0 so the TinyInt parameters never receive an empty string.
			d.AddParameter("@IncludeNonBillable", SqlDbType.TinyInt, u.OverrideBlank(parms("IncludeNonBillable"), 0, ""))
			d.AddParameter("@ActiveOnly", SqlDbType.TinyInt, u.OverrideBlank(parms("ActiveOnly"), 0, ""))
			d.AddParameter("@ParentClientKey", SqlDbType.Int, u.DBValue(tParentClientKey))
			d.AddParameter("@IsMonthInGroup", SqlDbType.TinyInt, u.OverrideBlank(isMonthInGroup, 0, ""))

			d.AddParameter("@SumByMonth", SqlDbType.TinyInt, u.OverrideBlank(sumBy1, 0, ""))
			d.AddParameter("@IsStaffInGroup", SqlDbType.TinyInt, u.OverrideBlank(isStaffInGroup, 0, ""))
			d.AddParameter("@ExcludeContractor", SqlDbType.TinyInt, u.OverrideBlank(parms("ExcludeContractor"), 0, ""))

			dv = d.ExecuteDataView("spRptChargeabilitySummary")
			' Auto-close is restored only after the procedure has read the temp tables.
			d.AutoCloseConnection = True
			' Each condition string has the form "|stringKey|label|value". Key 0 marks a label
			' with no entry in the language table.
			If YTDLastMonth = 1 Then
				addCondition("|0|Last Month Year to Date |", 100)
			Else
				addCondition("|37332|Year: |" & parms("Year"), 100)
				If u.OverrideBlank(parms("Month"), 0, "") > 0 Then addCondition("|37333|Month: |" & MonthName(parms("Month")), 100)
				If u.OverrideBlank(parms("NumberOfMonths"), 0, "") > 0 Then addCondition("|37334|Number Of Months: |" & parms("NumberOfMonths"), 100)
			End If
			' Office, department and user filters are applied on the client side to the
			' procedure's result. For example, offices "3,7" with department "2" give "OfficeKey
			' IN (3,7) and DepartmentKey IN (2)".
			Dim officeFilter As String = ""
			If officeKeys.Length > 0 Then
				If departmentKeys.Length > 0 Then
					officeFilter = "OfficeKey IN (" & officeKeys & ") and DepartmentKey IN (" & departmentKeys & ")"
					addCondition("|37336|Office: |" & officeNames & "Department: " & departmentNames, 100)
				Else
					officeFilter = "OfficeKey IN (" & officeKeys & ")"
					addCondition("|37336|Office: |" & officeNames, 100)
				End If
			ElseIf departmentKeys.Length > 0 Then
				officeFilter = "DepartmentKey IN (" & departmentKeys & ")"
				addCondition("|37337|Department: |" & departmentNames, 100)
			End If
			If userKeys.Length > 0 Then
				If officeFilter.Length > 0 Then
					officeFilter &= " and UserKey in (" & userKeys & ")"
				Else
					officeFilter = "UserKey in (" & userKeys & ")"
				End If
				addCondition("|0|Users: |" & userNames, 100)
			End If

			' The key lists are inserted straight into the filter expression, so they must be
			' comma-separated numbers.
			If officeFilter.Length > 0 Then dv.RowFilter = officeFilter

			' This is skipped whenever a ClientKey was given, because tParentClientKey was zeroed
			' earlier.
			If u.OverrideBlank(tParentClientKey, 0, "") > 0 Then addCondition("|37338|Parent Client: |" & f.GetCompanyName(parms("ParentClientKey")), 100)
			If u.OverrideBlank(parms("ClientKey"), 0, "") > 0 Then addCondition("|37339|Client: |" & f.GetCompanyName(parms("ClientKey")), 100)
			If u.OverrideBlank(parms("ClientDivisionKey"), 0, "") > 0 Then addCondition("|37340|Division: |" & f.GetClientDivisionName(parms("ClientDivisionKey")), 100)
			If u.OverrideBlank(parms("ClientProductKey"), 0, "") > 0 Then addCondition("|37341|Product: |" & f.GetClientProductName(parms("ClientProductKey")), 100)
			If u.OverrideBlank(parms("BudgetName")).Length > 0 Then addCondition("|37342|Labor Budget: |" & u.OverrideBlank(parms("BudgetName")), 100)
			If u.OverrideBlank(parms("SuppressZeroRows"), 0, "") > 0 Then addCondition("|37343|Suppress zero rows|", 100)
			If u.OverrideBlank(parms("ExcludeContractor"), 0, "") > 0 Then addCondition("|0|Exclude Contractor|", 100)
			' Pipes in the name lists are replaced with commas because "|" separates the fields of
			' a condition string.
			If u.OverrideBlank(parms("GLCompanyNames")).Length > 0 Then addCondition("|37344|GL Company:|" & parms("GLCompanyNames").ToString.Replace("|", ","), 100)
			If u.OverrideBlank(parms("TeamNames")).Length > 0 Then addCondition("|0|Team: |" & parms("TeamNames").ToString.Replace("|", ","), 100)

			If d.Populated Then
				' The 5000-row limit applies only to scheduled runs, where calendarReportKey is
				' above 0. Interactive runs have no row cap.
				If u.OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
					appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
				Else
					Dim sql As String
					Dim dr As DataRow
					Dim officeCount As Long
					Dim departmentCount As Long
					' Counts joined office-user rows for the company, where both sides are active.
					' An office with three active users therefore adds three.
					sql = "Select count(*) as OfficeCount from tOffice o (nolock) inner join tUser u (nolock) on o.OfficeKey = u.OfficeKey "
					sql &= "where o.CompanyKey = " & companyKey
					sql &= " and o.Active = 1 and u.Active = 1 "
					dr = d.ExecuteDataRow(CommandType.Text, sql)
					If d.Populated Then officeCount = u.OverrideNull(dr("OfficeCount"), 0)


					sql = "Select count(*) as DepartmentCount from tDepartment d (nolock) inner join tUser u (nolock) on d.DepartmentKey = u.DepartmentKey "
					sql &= "where d.CompanyKey = " & companyKey
					sql &= " and d.Active = 1 and u.Active = 1 "
					dr = d.ExecuteDataRow(CommandType.Text, sql)
					If d.Populated Then departmentCount = u.OverrideNull(dr("DepartmentCount"), 0)
					' ToTable copies only the rows that pass dv's RowFilter. The zero-row filter
					' on dv2 is then layered on top of the office, department and user filter.
					dt = dv.ToTable
					dv2 = New DataView(dt)

					' HoursPlanAvailable
					' HoursTotal
					If u.OverrideBlank(parms("SuppressZeroRows"), 0, "") > 0 Then
						' A row is kept if it has either available planned hours or total hours
						' above zero.
						dv2.RowFilter = "HoursPlanAvailable > 0 OR HoursTotal > 0"
					End If

					' groupStr collects the active group columns in level order to build the sort.
					' Each level also binds its group header field and a subtotal footer
					' expression.
					Dim groupStr As String = ""
					If Len(myGroupBy(groupBy1)) > 0 Then
						groupStr = myGroupBy(groupBy1) & ", "
						rpt.ghGroup1.DataField = myGroupBy(groupBy1)
						rpt.txtHeader1.DataField = myGroupBy(groupBy1)
						' This is an ActiveReports expression that prefixes the group value with
						' "Subtotal for: ".
						rpt.txtFooter1.DataField = "=""Subtotal for: ""+" & myGroupBy(groupBy1)
						addCondition(myGroupBy(groupBy1))
					Else
						' When a level's code does not map to a column, its header and footer
						' sections are hidden.
						rpt.ghGroup1.Visible = False
						rpt.gfGroup1.Visible = False
					End If


					If Len(myGroupBy(groupBy2)) > 0 Then
						groupStr &= myGroupBy(groupBy2) & ", "
						rpt.ghGroup2.DataField = myGroupBy(groupBy2)
						rpt.txtHeader2.DataField = myGroupBy(groupBy2)
						rpt.txtFooter2.DataField = "=""Subtotal for: ""+" & myGroupBy(groupBy2)
						addCondition(myGroupBy(groupBy2))
					Else
						rpt.ghGroup2.Visible = False
						rpt.gfGroup2.Visible = False
					End If

					If Len(myGroupBy(groupBy3)) > 0 Then
						groupStr &= myGroupBy(groupBy3) & ", "
						rpt.ghGroup3.DataField = myGroupBy(groupBy3)
						rpt.txtHeader3.DataField = myGroupBy(groupBy3)
						rpt.txtFooter3.DataField = "=""Subtotal for: ""+" & myGroupBy(groupBy3)
						addCondition(myGroupBy(groupBy3))
					Else
						rpt.ghGroup3.Visible = False
						rpt.gfGroup3.Visible = False
					End If

					' SumBy1 0 lists detail rows per person. Any other value lists them per month,
					' and the column caption is switched to match.
					If sumBy1 = 0 Then
						rpt.txtName.DataField = "UserName"
						rpt.Field7.Text = "Person"
					Else
						rpt.txtName.DataField = "MonthName"
						rpt.Field7.Text = "Month"
					End If

					' Sorting uses the Month column rather than the MonthName text. For example,
					' GroupBy1=2 and GroupBy2=5 give the sort "OfficeName, Month,  UserName".
					groupStr = groupStr.Replace("MonthName", "Month")

					dv2.Sort = groupStr & " UserName"

					rpt.conditions = conditions
					rpt.DataSource = dv2
				End If

			Else
				appendError("No Data Found", "row")
			End If

			' With GoogleFinancials set, the filtered DataView is returned as "dsTable" instead of
			' being rendered.
			If Not errorsExist Then
				If isGoogleFinancials Then
					data.Add("dsTable", rpt.DataSource)
				Else
					runReport()
				End If
			End If

			Return setResponse()

		End Function

		''' <summary>
		''' Returns the office and department counts computed by the same queries that run uses,
		''' each converted from its single result row.
		''' </summary>
		Public Function getCounts(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim sql As String
			Dim dr As DataRow
			sql = "Select count(*) as OfficeCount from tOffice o (nolock) inner join tUser u (nolock) on o.OfficeKey = u.OfficeKey "
			sql &= "where o.CompanyKey = " & companyKey
			sql &= " and o.Active = 1 and u.Active = 1 "
			dr = d.ExecuteDataRow(CommandType.Text, sql)

			Dim v As ASObject = getASObjectFromDataRow(dr)
			response("officeCount") = v

			sql = "Select count(*) as DepartmentCount from tDepartment d (nolock) inner join tUser u (nolock) on d.DepartmentKey = u.DepartmentKey "
			sql &= "where d.CompanyKey = " & companyKey
			sql &= " and d.Active = 1 and u.Active = 1 "
			dr = d.ExecuteDataRow(CommandType.Text, sql)

			Dim d1 As ASObject = getASObjectFromDataRow(dr)
			response("departmentCount") = d1

			Return setResponse()

		End Function

		''' <summary>
		''' Returns a query string built from the caller's Criteria, the current user and the
		''' company, for the "getprojbillabledollarsummary" target.
		''' </summary>
		Public Function getGoogleString(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True) Then Return response

			Dim fn As New GALTEVIO.Framework.Functions
			data.Add("QueryString", fn.getGoogleBillableDollarQueryString(userKey, "getprojbillabledollarsummary", parms("Criteria"), companyKey))
			Return setResponse()

		End Function

		''' <summary>
		''' Maps a group-by code to the column list used for grouping and sorting. Codes 5 and 6
		''' correspond to the month and staff flags in run. Any other code, including 0 for a blank
		''' parameter, returns "" so that level is hidden.
		''' </summary>
		Private Function myGroupBy(ByVal groupByIn As Integer) As String
			Select Case groupByIn

				Case 1
					Return "OfficeName, DepartmentName"
				Case 2
					Return "OfficeName"
				Case 3
					Return "DepartmentName"
				Case 4
					Return "GLCompany"
				Case 5
					Return "MonthName"
				Case 6
					Return "UserName"
			End Select
			Return ""
		End Function

	End Class
End Namespace
