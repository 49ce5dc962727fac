' Builds the project chargeability report for one month or a span of months. Requested filters
' drive one or two calls to spRptChargeabilitySummary. Their per-user hour rows are copied into
' the session temp tables #CurHour and #PrevHour on a single open connection, and then
' spMeldeVioChargeability is run on that same connection. Its result is filtered by office or
' department, sorted, labelled with the chosen conditions and bound to the report object.
' getCounts runs the same two office and department counts on their own and returns them to the
' client.
Imports GALTEVIO.Framework
Imports fflib = com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports
	Public Class ProjectConcentricChargeability
		Inherits GALTEVIO.Reports.Framework.StandardReportBase

#Region " Public "
		Public Overrides Function run(ByVal request As fflib.ASObject) As fflib.ASObject

			' Loads the localized labels for the condition keys 35356 to 35368 that the
			' addCondition calls below use.
			loadLanguage("{'S_35362':{'text':'Office: ','DE':'Büro: ','stringKey':35362,'ES':'Oficina: ','FR':'Bureau: '},'S_35365':{'text':'Parent Client: ','DE':'Übergeordneter Kunde: ','stringKey':35365,'ES':'Cliente padre: ','FR':'Client parent : '},'S_35364':{'text':'Client: ','DE':'Kunde: ','stringKey':35364,'ES':'Cliente: ','FR':'Client: '},'S_35357':{'text':'Starting Month: ','DE':'Startmonat: ','stringKey':35357,'ES':'Mes de inicio: ','FR':'Mois de départ: '},'S_35356':{'text':'Starting Year: ','DE':'Ab dem Jahr: ','stringKey':35356,'ES':'Año de inicio: ','FR':'Année de début: '},'S_35368':{'text':'Labor Budget: ','DE':'Arbeitsbudget: ','stringKey':35368,'ES':'Presupuesto Laboral: ','FR':'Budget du travail: '},'S_35359':{'text':'Include Non Billable Projects','DE':'Nicht fakturierbare Projekte einschließen','stringKey':35359,'ES':'Incluir proyectos no facturables','FR':'Inclure des projets non facturables'},'S_35358':{'text':'Number Of Months: ','DE':'Anzahl der Monate: ','stringKey':35358,'ES':'Número de meses: ','FR':'Nombre de mois: '},'S_35367':{'text':'Product: ','DE':'Produkt: ','stringKey':35367,'ES':'Producto: ','FR':'Produit: '},'S_35366':{'text':'Division: ','DE':'Aufteilung: ','stringKey':35366,'ES':'División: ','FR':'Division: '},'S_35361':{'text':'Contractors Only','DE':'Nur Auftragnehmer','stringKey':35361,'ES':'Solo contratistas','FR':'Entrepreneurs seulement'},'S_35360':{'text':'Employees Only','DE':'Nur Mitarbeiter','stringKey':35360,'ES':'Solo empleados','FR':'Employés seulement'},'S_35363':{'text':'Department: ','DE':'Abteilung: ','stringKey':35363,'ES':'Departamento: ','FR':'Département: '}}")

			' When request setup fails, the response already prepared by initReport is returned
			' and nothing is queried.
			If Not initReport(request) Then
				Return response
			End If

			reportName = "ProjectChargeability"
			rpt = New meldeVioChargeability

			Dim dbS As New DBSession
			dbS.Load("user", userKey, False)


			' The same five customer IDs go into two sets of text boxes, the plain ones and the
			' ones ending in _2, so both places on the report show them. A blank parameter becomes
			' an empty string.
			rpt.txtNonbillableCustomerID1.Text = u.OverrideBlank(parms("CustomerID1"), "")
			rpt.txtNonbillableCustomerID2.Text = u.OverrideBlank(parms("CustomerID2"), "")
			rpt.txtNonbillableCustomerID3.Text = u.OverrideBlank(parms("CustomerID3"), "")
			rpt.txtNonbillableCustomerID4.Text = u.OverrideBlank(parms("CustomerID4"), "")
			rpt.txtNonbillableCustomerID5.Text = u.OverrideBlank(parms("CustomerID5"), "")

			rpt.txtNonbillableCustomerID1_2.Text = u.OverrideBlank(parms("CustomerID1"), "")
			rpt.txtNonbillableCustomerID2_2.Text = u.OverrideBlank(parms("CustomerID2"), "")
			rpt.txtNonbillableCustomerID3_2.Text = u.OverrideBlank(parms("CustomerID3"), "")
			rpt.txtNonbillableCustomerID4_2.Text = u.OverrideBlank(parms("CustomerID4"), "")
			rpt.txtNonbillableCustomerID5_2.Text = u.OverrideBlank(parms("CustomerID5"), "")

			Dim sqlCmd As String
			Dim dv As DataView
			Dim dvPrev As DataView = Nothing

			' A blank year or month falls back to today's year or month, and a blank month count
			' falls back to 1.
			Dim curYr As Long = u.OverrideBlank(parms("Year"), Year(Date.Now), "")
			Dim curMo As Long = u.OverrideBlank(parms("Month"), Month(Date.Now), "")
			Dim curNbrOfMo As Long = u.OverrideBlank(parms("NumberOfMonths"), 1L, "")

			Dim prevYr As Long
			Dim prevMo As Long
			Dim prevNbrOfMo As Long
			Dim tmpCurYr, tmpCurMo, tmpCurNbrOfMo As Long

			' With a single month, prevYr, prevMo and prevNbrOfMo keep their default of 0. Those
			' zeros are passed on to spMeldeVioChargeability.
			If curNbrOfMo = 1 Then
				tmpCurYr = curYr
				tmpCurMo = curMo
				tmpCurNbrOfMo = 1
			Else
				' The "current" period is only the last month of the span, as one month. For
				' example, November with 4 months gives 11+4=15 > 13, so the year rolls over and
				' tmpCurMo = 4-(13-11) = 2, which is February. March with 4 months stays in the
				' same year, with tmpCurMo = 3+4-1 = 6. October with 3 months gives exactly 13, so
				' it stays in the year as December.
				If curMo + curNbrOfMo > 13 Then
					tmpCurYr = curYr + 1
					tmpCurMo = curNbrOfMo - (13 - curMo)
					tmpCurNbrOfMo = 1
				Else
					tmpCurYr = curYr
					tmpCurMo = curMo + curNbrOfMo - 1
					tmpCurNbrOfMo = 1
				End If
				' For a multi-month run, the "previous" period is the whole span, starting at the
				' requested month.
				prevYr = curYr
				prevMo = curMo
				prevNbrOfMo = curNbrOfMo
			End If
			' txtCurMonth names the last month. txtPrevMonth names the span as "first - last", or
			' the same single month when only one month is asked for.
			rpt.txtCurMonth.Text = MonthName(tmpCurMo, False)
			If curNbrOfMo > 1 Then
				rpt.txtPrevMonth.Text = MonthName(prevMo, False) & " - " & MonthName(tmpCurMo, False)
			Else
				rpt.txtPrevMonth.Text = rpt.txtCurMonth.Text
			End If

			'Get Current Year Data
			Dim parentClientKey As Integer = u.OverrideBlank(parms("ParentClientKey"), 0L, "")
			'If there is a client selected then reset the parentClientKey to 0
			If u.OverrideBlank(parms("ClientKey"), 0L, "") > 0 Then
				parentClientKey = 0
			End If

			Try
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
				d.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(parms("ClientKey")))
				d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(parms("ClientDivisionKey")))
				d.AddParameter("@ClientProductKey", SqlDbType.Int, u.DBValue(parms("ClientProductKey")))
				d.AddParameter("@LaborBudgetKey", SqlDbType.Int, u.DBValue(parms("LaborBudgetKey")))
				d.AddParameter("@Year", SqlDbType.Int, tmpCurYr)
				d.AddParameter("@Month", SqlDbType.Int, tmpCurMo)
				d.AddParameter("@NumberOfMonths", SqlDbType.Int, tmpCurNbrOfMo)
				' A blank IncludeNonBillable counts as 0. ActiveOnly is always sent as 0 to the
				' summary procedure, even though the user's ActiveOnly choice is passed to
				' spMeldeVioChargeability later.
				d.AddParameter("@IncludeNonBillable", SqlDbType.TinyInt, u.OverrideBlank(parms("IncludeNonBillable"), 0L, ""))
				d.AddParameter("@ActiveOnly", SqlDbType.TinyInt, CObj(0))

				' US 4517
				d.AddParameter("@Contractor", u.DBValue(parms("Contractor"), -1L), 0S, 0S)
				d.AddParameter("@ParentClientKey", SqlDbType.Int, u.DBValue(parentClientKey))

				' The result rows carry UserKey and the four hour columns that the insert loop
				' below copies into #CurHour. Any exception is recorded as an error, and the
				' method returns at once.
				dv = d.ExecuteDataView("spRptChargeabilitySummary")

			Catch ex As Exception
				appendError(ex.Message, "row", "", "")
				Return setResponse()
			End Try

			' The second summary call runs only for a multi-month span and asks for the full span.
			' With a single month, dvPrev stays Nothing and is never read.
			If curNbrOfMo > 1 Then
				Try
					d.RemoveParameters(False)
					d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
					d.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(parms("ClientKey")))
					d.AddParameter("@ClientDivisionKey", SqlDbType.Int, u.DBValue(parms("ClientDivisionKey")))
					d.AddParameter("@ClientProductKey", SqlDbType.Int, u.DBValue(parms("ClientProductKey")))
					d.AddParameter("@LaborBudgetKey", SqlDbType.Int, u.DBValue(parms("LaborBudgetKey")))
					d.AddParameter("@Year", SqlDbType.Int, prevYr)
					d.AddParameter("@Month", SqlDbType.Int, prevMo)
					d.AddParameter("@NumberOfMonths", SqlDbType.Int, prevNbrOfMo)
					d.AddParameter("@IncludeNonBillable", SqlDbType.TinyInt, u.OverrideBlank(parms("IncludeNonBillable"), 0L, ""))
					d.AddParameter("@ActiveOnly", SqlDbType.TinyInt, CObj(0))

					' US 4517
					d.AddParameter("@Contractor", u.DBValue(parms("Contractor"), -1L), 0S, 0S)
					d.AddParameter("@ParentClientKey", SqlDbType.Int, u.DBValue(parentClientKey))

					dvPrev = d.ExecuteDataView("spRptChargeabilitySummary")

				Catch ex As Exception
					appendError(ex.Message, "row", "", "")
					Return setResponse()
				End Try


			End If

			' Keeps the connection open after each call. The # temp tables belong to the database
			' session, so they must survive the create, the insert loops and the
			' spMeldeVioChargeability call, which all run on this one connection.
			d.AutoCloseConnection = False

			' Create temp tables
			sqlCmd = "create table #CurHour (UserKey int null, HoursPlanAvailable decimal(24,4) null,HoursPlanBillable decimal(24,4) null "
			sqlCmd &= ",HoursTotal decimal(24,4) null ,HoursBillable decimal(24,4) null)"
			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, sqlCmd, True)
			' #PrevHour is always created, but it is filled only for multi-month runs. For a
			' single month it stays empty.
			sqlCmd = "create table #PrevHour (UserKey int null, HoursPlanAvailable decimal(24,4) null,HoursPlanBillable decimal(24,4) null "
			sqlCmd &= ",HoursTotal decimal(24,4) null ,HoursBillable decimal(24,4) null)"
			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, sqlCmd, True)

			' Populate temp tables
			For Each dr In dv
				' Each summary row becomes one insert statement. A null hour value is written as
				' 0, so no column receives NULL.
				sqlCmd = "insert #CurHour(UserKey, HoursPlanAvailable,HoursPlanBillable, HoursTotal,HoursBillable) "
				sqlCmd &= " values ( " & dr("UserKey")
				sqlCmd &= ", " & u.OverrideNull(dr("HoursPlanAvailable"), 0R, 4)
				sqlCmd &= ", " & u.OverrideNull(dr("HoursPlanBillable"), 0R, 4)
				sqlCmd &= ", " & u.OverrideNull(dr("HoursTotal"), 0R, 4)
				sqlCmd &= ", " & u.OverrideNull(dr("HoursBillable"), 0R, 4) & ")"
				d.ExecNonQuery(CommandType.Text, sqlCmd, True)
			Next
			If curNbrOfMo > 1 Then
				For Each dr In dvPrev
					sqlCmd = "insert #PrevHour(UserKey, HoursPlanAvailable,HoursPlanBillable, HoursTotal,HoursBillable) "
					sqlCmd &= " values ( " & dr("UserKey")
					sqlCmd &= ", " & u.OverrideNull(dr("HoursPlanAvailable"), 0R, 4)
					sqlCmd &= ", " & u.OverrideNull(dr("HoursPlanBillable"), 0R, 4)
					sqlCmd &= ", " & u.OverrideNull(dr("HoursTotal"), 0R, 4)
					sqlCmd &= ", " & u.OverrideNull(dr("HoursBillable"), 0R, 4) & ")"
					d.ExecNonQuery(CommandType.Text, sqlCmd, True)
				Next
			End If

			' The final procedure gets both periods, with zeros for the previous one when only one
			' month is asked for. It also gets up to five non-billable client keys, and a blank
			' key is sent as 0.
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@CurYear", SqlDbType.Int, tmpCurYr)
			d.AddParameter("@CurMonth", SqlDbType.Int, tmpCurMo)
			d.AddParameter("@CurNumberOfMonths", SqlDbType.Int, tmpCurNbrOfMo)
			d.AddParameter("@PrevYear", SqlDbType.Int, prevYr)
			d.AddParameter("@PrevMonth", SqlDbType.Int, prevMo)
			d.AddParameter("@PrevNumberOfMonths", SqlDbType.Int, prevNbrOfMo)
			d.AddParameter("@ActiveOnly", SqlDbType.TinyInt, u.OverrideBlank(parms("ActiveOnly"), 0L, ""))
			d.AddParameter("@NonBillableClientKey1", SqlDbType.Int, u.OverrideBlank(parms("NonBillableClientKey1"), 0L, ""))
			d.AddParameter("@NonBillableClientKey2", SqlDbType.Int, u.OverrideBlank(parms("NonBillableClientKey2"), 0L, ""))
			d.AddParameter("@NonBillableClientKey3", SqlDbType.Int, u.OverrideBlank(parms("NonBillableClientKey3"), 0L, ""))
			d.AddParameter("@NonBillableClientKey4", SqlDbType.Int, u.OverrideBlank(parms("NonBillableClientKey4"), 0L, ""))
			d.AddParameter("@NonBillableClientKey5", SqlDbType.Int, u.OverrideBlank(parms("NonBillableClientKey5"), 0L, ""))
			' dv now holds the final report rows. The summary view it held before is no longer
			' used.
			dv = d.ExecuteDataView("spMeldeVioChargeability")

			' Each condition string has the form "|stringKey|label|value". The key points at the
			' matching entry loaded by loadLanguage.
			addCondition("|35356|Starting Year: |" & parms("Year"), 100)
			If u.OverrideBlank(parms("Month"), 0L, "") > 0 Then
				addCondition("|35357|Starting Month: |" & MonthName(parms("Month"), False), 100)
			End If
			If u.OverrideBlank(parms("NumberOfMonths"), 0L, "") > 0 Then
				addCondition("|35358|Number Of Months: |" & parms("NumberOfMonths"), 100)
			End If
			If u.OverrideBlank(parms("IncludeNonBillable"), 0L, "") > 0 Then
				addCondition("|35359|Include Non Billable Projects|", 100)
			End If
			' A blank Contractor parameter counts as -1 here, so only an explicit 0 or 1 adds an
			' employees-only or contractors-only condition.
			If u.OverrideBlank(parms("Contractor"), -1L, "") = 0 Then
				addCondition("|35360|Employees Only|", 100)
			End If
			If u.OverrideBlank(parms("Contractor"), -1L, "") = 1 Then
				addCondition("|35361|Contractors Only|", 100)
			End If

			' A negative office or department key skips filtering on that column. A blank key
			' counts as -1 and so does not filter.
			If u.OverrideBlank(parms("OfficeKey"), -1L, "") >= 0 Then
				If u.OverrideBlank(parms("DepartmentKey"), -1L, "") >= 0 Then
					' When both keys are set, the filter needs both columns to match, and one
					' combined Office/Department condition is added under key 35362.
					dv.RowFilter = "OfficeKey = " & parms("OfficeKey") & " and DepartmentKey = " & parms("DepartmentKey")
					addCondition("|35362|Office: |" & f.GetOfficeName(parms("OfficeKey")) & "Department: " & f.GetDepartmentName(parms("DepartmentKey")), 100)
				Else
					dv.RowFilter = "OfficeKey = " & parms("OfficeKey")
					addCondition("|35362|Office: |" & f.GetOfficeName(parms("OfficeKey")), 100)
				End If
			ElseIf u.OverrideBlank(parms("DepartmentKey"), -1L, "") >= 0 Then
				dv.RowFilter = "DepartmentKey = " & parms("DepartmentKey")
				addCondition("|35363|Department: |" & f.GetDepartmentName(parms("DepartmentKey")), 100)
			End If


			If u.OverrideBlank(parms("ClientKey"), 0L, "") > 0 Then
				addCondition("|35364|Client: |" & f.GetCompanyName(parms("ClientKey")), 100)
			End If

			If u.OverrideBlank(parentClientKey, 0L, "") > 0 Then
				addCondition("|35365|Parent Client: |" & f.GetCompanyName(parms("ParentClientKey")), 100)
			End If

			If u.OverrideBlank(parms("ClientDivisionKey"), 0L, "") > 0 Then
				addCondition("|35366|Division: |" & f.GetClientDivisionName(parms("ClientDivisionKey")), 100)
			End If
			If u.OverrideBlank(parms("ClientProductKey"), 0L, "") > 0 Then
				addCondition("|35367|Product: |" & f.GetClientProductName(parms("ClientProductKey")), 100)
			End If

			' A budget name is shown only when it is not blank. No key check is made here.
			If u.OverrideBlank(parms("BudgetName")).Length > 0 Then
				addCondition("|35368|Labor Budget: |" & u.OverrideBlank(parms("BudgetName")), 100)
			End If

			Dim officeCount As Long
			Dim departmentCount As Long

			' Populated reflects the last query, which is the spMeldeVioChargeability call. If it
			' returned nothing, "No Data Found" is recorded instead of binding data.
			If (d.Populated) Then
				' Counts active users in active offices of this company. Any count above zero
				' turns on office grouping on the report.
				sqlCmd = "Select count(*) as OfficeCount from tOffice o (nolock) inner join tUser u (nolock) on o.OfficeKey = u.OfficeKey "
				sqlCmd &= "where o.CompanyKey = " & companyKey
				sqlCmd &= " and o.Active = 1 and u.Active = 1 "
				d.RemoveParameters(False)
				Dim row As DataRow
				row = d.ExecuteDataRow(CommandType.Text, sqlCmd)
				If d.Populated Then
					officeCount = u.OverrideNull(row("OfficeCount"), 0L)
				End If

				' Counts active users in active departments in the same way, and the result
				' controls department grouping.
				sqlCmd = "Select count(*) as DepartmentCount from tDepartment d (nolock) inner join tUser u (nolock) on d.DepartmentKey = u.DepartmentKey "
				sqlCmd &= "where d.CompanyKey = " & companyKey
				sqlCmd &= " and d.Active = 1 and u.Active = 1 "
				d.RemoveParameters(False)

				row = d.ExecuteDataRow(CommandType.Text, sqlCmd)
				If d.Populated Then
					departmentCount = u.OverrideNull(row("DepartmentCount"), 0L)
				End If
				' The sort follows office, then department, which matches the grouping flags set
				' just below.
				dv.Sort = "OfficeName, DepartmentName"
				rpt.UseOffice = officeCount > 0
				rpt.UseDepartment = departmentCount > 0
				rpt.conditions = conditions
				rpt.DataSource = dv
			Else
				appendError("No Data Found", "row", "", "")
			End If

			' The report is rendered only if no error was appended along the way. Either way,
			' setResponse builds the reply.
			If Not errorsExist Then
				runReport()
			End If

			Return setResponse()
		End Function

	 ''' <summary>
	 ''' Returns the active-user office and department counts without running the report. The client
	 ''' can use them, for example, to decide whether to offer office or department choices.
	 ''' </summary>
	 Public Function getCounts(ByVal request As fflib.ASObject) As fflib.ASObject

			Dim ro As DataRow
			Dim o As fflib.ASObject

			If Not initRequest(request, True, False) Then
					Return response
			End If

			' Each count query returns one row. That row is converted to an ASObject and stored
			' under "officeCount" or "departmentCount" in the response.
			Dim sqlCmd As String = "Select count(*) as OfficeCount from tOffice o (nolock) inner join tUser u (nolock) on o.OfficeKey = u.OfficeKey "
			sqlCmd &= "where o.CompanyKey = " & companyKey
			sqlCmd &= " and o.Active = 1 and u.Active = 1 "
			ro = d.ExecuteDataRow(CommandType.Text, sqlCmd)
			o = getASObjectFromDataRow(ro, False)
			response("officeCount") = o

			sqlCmd = "Select count(*) as DepartmentCount from tDepartment d (nolock) inner join tUser u (nolock) on d.DepartmentKey = u.DepartmentKey "
			sqlCmd &= "where d.CompanyKey = " & companyKey
			sqlCmd &= " and d.Active = 1 and u.Active = 1 "

			ro = d.ExecuteDataRow(CommandType.Text, sqlCmd)
			Dim o2 As fflib.ASObject = getASObjectFromDataRow(ro, False)
			response("departmentCount") = o2
			Return setResponse()
	 End Function
#End Region

#Region " Private "
		Private Sub testMonths()
		End Sub
#End Region

	End Class
End Namespace
