' Builds the accounts payable aging report and also answers a search for the last date a GL
' account was in balance. Both run and the public getData call the private getData, which reads
' the request parameters into fields, loads aging rows from spRptVoucherAging, adds the filter
' lines shown in the report header and, for the detail view, looks up project names per voucher.
' run copies those fields onto the chosen report layout, so it must call getData first.
' getDateOfLastBalance steps back month by month and then forward day by day through mutually
' recursive helpers that share startTransDate, the dt field filled by getBalanceData, and the
' lastBalance fields. setBalanceDate then leaves its message in results.
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
Public Class APAging
	Inherits GALTEVIO.Reports.Framework.StandardReportBase
	Private summaryView As Boolean
	Private useOffice As Boolean
	Private useGLCompany As Boolean
	Private useClass As Boolean
	Private days1 As Int32
	Private days2 As Int32
	Private days3 As Int32
	''' <summary>
	''' Set only when exportType is 4, and passed to whichever report layout run builds.
	''' </summary>
	Private notToWrap As Boolean = False
	Private glCompanyKey As Int64
	Private glCompanyKeys As String
	Private agingDateOption As Int32
	Private hideGroupByOffice As Boolean
	Private hideProjectName As Boolean
	Private multiCurrency As Int32
	Private homeCurrencyID As String
	Private currencyID As String
	Private exchangeRate As Double = 1
	''' <summary>
	''' A value of 1 switches run to the Barbarian layouts and skips the detail-view sorting and
	''' project lookup in getData.
	''' </summary>
	Private customizationBarbarian As Int32 = 0
	''' <summary>
	''' False until the first balance query shows the account out of balance today. After that,
	''' getInBalanceInit sends startTransDate as EndDate and getInBalanceInitReturn picks the month
	''' or day walk.
	''' </summary>
	Private initComplete As Boolean = False
	Private firstTranDate As Date
	''' <summary>
	''' Cursor date for the balance search: moved to the first of the current month, then back a
	''' month at a time or forward a day at a time.
	''' </summary>
	Private startTransDate As Date = DateTime.Today
	''' <summary>
	''' Upper bound of the day-by-day walk. It stays Nothing until the walk first needs it, so it is
	''' computed once per search.
	''' </summary>
	Private finalTranMonthDate As Date?
	Private GLAccountKey As Int32
	Private endDate As Date
	''' <summary>
	''' -1 means no in-balance date has been found yet. setBalanceDate reports "never been in
	''' balance" or "no transactions" while it stays negative.
	''' </summary>
	Private lastBalanceDay As Int32 = -1
	Private lastBalanceDate As Date
	''' <summary>
	''' Switches getBalanceDataReturn from stepping back by months to stepping forward by days, once
	''' a month start is found in balance.
	''' </summary>
	Private useSingleDayIncrement As Boolean
	''' <summary>
	''' Set when the month walk reaches the account's first transaction, so an out-of-balance result
	''' there ends the search.
	''' </summary>
	Private isFinalTranMonth As Boolean = False
	''' <summary>
	''' Message produced by setBalanceDate and returned under the key "results" by
	''' getDateOfLastBalance.
	''' </summary>
	Private results As String

	Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		' The numbers in the "|key|text|" condition strings built in getData match the S_ keys
		' here, for example 34889 for "Aging as of ". Conditions built with key 0 have no
		' translated entry.
		loadLanguage("{'S_34902':{'text':'Currency = ','DE':'Währung = ','stringKey':34902,'ES':'Moneda ? ','FR':'Monnaie '},'S_34889':{'text':'Aging as of ','DE':'Altern ab ','stringKey':34889,'ES':'Envejecimiento a partir de ','FR':'Vieillissement à partir de '},'S_34903':{'text':'Home Currency','DE':'Home Währung','stringKey':34903,'ES':'Moneda local','FR':'Monnaie d’accueil'},'S_34892':{'text':'Using Due Date','DE':'Verwenden des Fälligkeitsdatums','stringKey':34892,'ES':'Uso de la fecha de vencimiento','FR':'Utilisation de la date d’échéance'},'S_34893':{'text':'Company Is Blank','DE':'Unternehmen ist leer','stringKey':34893,'ES':'La empresa está en blanco','FR':'Société est vide'},'S_34890':{'text':'Using Invoice Date','DE':'Verwenden des Rechnungsdatums','stringKey':34890,'ES':'Uso de la fecha de la factura','FR':'Utilisation de la date de facture'},'S_34891':{'text':'Using Posting Date','DE':'Verwenden des Buchungsdatums','stringKey':34891,'ES':'Uso de la fecha de contabilización','FR':'Utilisation de la date d’affichage'},'S_34896':{'text':'Class: ','DE':'Klasse: ','stringKey':34896,'ES':'Clase: ','FR':'Classe: '},'S_34897':{'text':'Vendor: ','DE':'Anbieter: ','stringKey':34897,'ES':'Proveedor: ','FR':'Fournisseur: '},'S_34894':{'text':'Company: ','DE':'Unternehmen: ','stringKey':34894,'ES':'Empresa: ','FR':'Société: '},'S_34895':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':34895,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_34906':{'text':'Summary View','DE':'Zusammenfassungsansicht','stringKey':34906,'ES':'Vista de resumen','FR':'Vue sommaire'},'S_34898':{'text':'AP Account: ','DE':'AP-Konto: ','stringKey':34898,'ES':'Cuenta AP: ','FR':'Compte AP: '},'S_34899':{'text':'All Transactions','DE':'Alle Transaktionen','stringKey':34899,'ES':'Todas las Transacciones','FR':'Toutes les transactions'},'S_34900':{'text':'Posted Transactions Only','DE':'Nur gebuchte Buchungen','stringKey':34900,'ES':'Solo transacciones registradas','FR':'Transactions affichées uniquement'},'S_34905':{'text':'AE View','DE':'AE-Ansicht','stringKey':34905,'ES':'Vista AE','FR':'Vue AE'},'S_34904':{'text':'AE View with Page Breaks','DE':'AE-Ansicht mit Seitenumbrüchen','stringKey':34904,'ES':'Vista AE con saltos de página','FR':'Vue AE avec pauses de page'},'S_34901':{'text':'Include Unapplied Payments','DE':'Nicht angewendete Zahlungen einschließen','stringKey':34901,'ES':'Incluir pagos no aplicados','FR':'Inclure les paiements non appliqués'}}")
		If Not initReport(request) Then Return response
		Try
			Dim userData As New DBSession
			userData.Load("user", userKey)

			summaryView = u.OverrideBlank(parms("SummaryView"), False)
			customizationBarbarian = u.OverrideBlank(parms("CustomizationBarbarian"), 0)
			hideProjectName = (u.OverrideBlank(parms("HideProjectName"), 0) <> 0)

			' Must come before the layout is built: getData fills days1-3, useOffice,
			' hideGroupByOffice, agingDateOption and notToWrap, which are copied onto rpt below.
			Dim reportData = getData()

			reportName = "APAging"
			If customizationBarbarian = 1 Then
				If summaryView Then
					rpt = New rptAPAgingSummaryBarbarian
				Else
					rpt = New rptAPAgingBarbarian
				End If
				rpt.notToWrap = notToWrap
				If reportData.Tables.Count > 0 Then
					' Scheduled runs (calendarReportKey above 0) with more than 5000 rows get an
					' error instead of a data source. The error also stops runReport further down.
					If u.OverrideNull(calendarReportKey, 0) > 0 And reportData.Tables(0).Rows.Count > 5000 Then
						appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
					Else

						rpt.DataSource = reportData.Tables(0).DefaultView
					End If
				End If
			Else
				If summaryView Then
					rpt = New rptAPAgingSummary
				Else
					' A non-blank PaidByClientDate selects the posting-date layout for the detail
					' view. That layout does not get HideProjectName.
					If u.OverrideBlank(parms("PaidByClientDate"), "").Length > 0 Then
						rpt = New rptAPAgingWCIPostingDate
					Else
						rpt = New rptAPAging
						rpt.HideProjectName = hideProjectName
					End If
				End If
				rpt.AutoNbrVisible = userData.HasCustomization("spark44")
				rpt.iAgingOption = agingDateOption
				rpt.conditions = conditions
				rpt.UseOffice = useOffice
				rpt.GroupByOffice = hideGroupByOffice
				If reportData.Tables.Count > 0 Then
					If u.OverrideNull(calendarReportKey, 0) > 0 And reportData.Tables(0).Rows.Count > 5000 Then
						appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
					Else

						rpt.DataSource = reportData.Tables(0).DefaultView
						If Not summaryView Then
							' Tables(1) always exists when Tables(0) does, because getData adds
							' both together. Only the detail layouts use the project names.
							rpt.dvProjects = reportData.Tables(1).DefaultView
						End If
					End If
				End If
				rpt.Days1 = days1
				rpt.Days2 = days2
				rpt.Days3 = days3
				rpt.notToWrap = notToWrap

				If u.OverrideBlank(parms("AEView"), 0) > 0 Then
					rpt.AEView = True
				End If

				If u.OverrideBlank(parms("AEViewPageBreak"), 0) > 0 Then
					rpt.AEViewPageBreak = True
				End If

				If useGLCompany Then
					glCompanyKeys = u.OverrideBlank(parms("GLCompanyKeys"), "")
					If glCompanyKeys <> "" Then
						Dim glCoKeys As String() = glCompanyKeys.Split(CChar(","))
						' A logo is looked up only when exactly one company key was given and it
						' is not 0, which getData reports as "Company Is Blank".
						If glCoKeys.Length = 1 Then
							If CDbl(glCoKeys(0)) <> 0 Then
								Dim glCoRow As DataRow = f.GetGLCompanyRow(CLng(glCoKeys(0)))
								If Not IsNothing(glCoRow) Then
									rpt.msGLCompanyLogo = u.OverrideNull(glCoRow("ReportLogo"), "")
								End If
							End If
						End If
					End If
				End If

			End If
		Catch ex As Exception
			appendError(ex.Message, "row")
		End Try

		' Any error from getData, the row limit or the block above skips rendering, but the
		' response is still returned with the errors.
		If Not errorsExist Then
			runReport()
		End If
		Return setResponse()
	End Function

	''' <summary>
	''' Returns the raw rows instead of a rendered report: table 0 as "report" and, in the detail
	''' view only, table 1 as "projects".
	''' </summary>
	Public Function getData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		If Not initReport(request) Then Return response

		summaryView = u.OverrideBlank(parms("SummaryView"), 0)
		customizationBarbarian = u.OverrideBlank(parms("CustomizationBarbarian"), 0)
		Dim reportData = getData()
		If reportData.Tables.Count > 0 Then
			addTable(reportData.Tables(0), "report")
			If Not summaryView Then
				addTable(reportData.Tables(1), "projects")
			End If
		End If

		Return setResponse()
	End Function

	Private Function getData() As DataSet
		Dim dt As DataTable
		Dim dsData As New DataSet
		Dim dvProjects As New DataView(New DataTable)
		Dim leftSql As String
		Dim netAmountHC As String = ""
		Try
			useGLCompany = u.OverrideBlank(parms("UseGLCompany"), 0) <> 0
			useClass = u.OverrideBlank(parms("UseClass"), 0) <> 0
			' Each period falls back to the older parameter name and then to 30, 60 or 90 days.
			' For example, Period1 blank and FirstPeriod 45 gives days1 = 45.
			days1 = CInt(u.OverrideBlank(parms("Period1"), u.OverrideBlank(parms("FirstPeriod"), 30)))
			days2 = CInt(u.OverrideBlank(parms("Period2"), u.OverrideBlank(parms("SecondPeriod"), 60)))
			days3 = CInt(u.OverrideBlank(parms("Period3"), u.OverrideBlank(parms("ThirdPeriod"), 90)))
			useOffice = u.OverrideBlank(parms("UseOffice"), 0) <> 0
			glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), -1)
			glCompanyKeys = u.OverrideBlank(parms("GLCompanyKeys"), "")
			hideGroupByOffice = u.OverrideBlank(parms("GroupByOffice"), 0) <> 0
			multiCurrency = u.OverrideBlank(parms("MultiCurrency"), 0)
			currencyID = u.OverrideBlank(parms("CurrencyID"), "")
			homeCurrencyID = u.OverrideBlank(parms("HomeCurrencyID"), "")
			exchangeRate = u.OverrideBlank(parms("ExchangeRate"), 1.0, "", 6)
			If u.OverrideBlank(parms("exportType"), 2) = 4 Then
				notToWrap = True
			End If

			' #GLCompanyKeys is a session-scoped SQL Server temp table, so spRptVoucherAging sees
			' it only on the same connection. The flag is cleared here and restored after the
			' procedure call.
			d.AutoCloseConnection = False
			d.RemoveParameters()
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)
			If glCompanyKeys <> "" Then
				Dim glCoKeys As String() = glCompanyKeys.Split(CChar(","))
				For i = 0 To glCoKeys.Length - 1
					Dim val As Int64 = u.OverrideBlank(glCoKeys(i), 0)
					' Negative keys are left out of the temp table, while 0 is inserted.
					If val >= 0 Then
						d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & val.ToString & ")", True)
					End If
				Next
			End If

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
			d.AddParameter("@AsOfDate", SqlDbType.DateTime, u.DBValue(parms("AsOfDate")))
			' -2 is passed whenever a company key list was given, and the keys themselves travel
			' through #GLCompanyKeys. In every other case -1 is passed.
			If useGLCompany Then
				If glCompanyKeys.Length > 0 Then
					d.AddParameter("@GLCompanyKey", -2)
				Else
					d.AddParameter("@GLCompanyKey", -1)
				End If
			Else
				d.AddParameter("@GLCompanyKey", -1)
			End If
			d.AddParameter("@ClassKey", SqlDbType.Int, u.DBValue(parms("ClassKey"), -1))
			d.AddParameter("@VendorKey", SqlDbType.Int, u.DBValue(parms("VendorKey"), 0))
			d.AddParameter("@PostStatus", SqlDbType.TinyInt, u.OverrideBlank(parms("PostStatus"), 0))
			d.AddParameter("@Payments", SqlDbType.TinyInt, u.OverrideBlank(parms("Payments"), 0))
			d.AddParameter("@AgingDateOption", SqlDbType.TinyInt, u.OverrideBlank(parms("AgingDateOption"), 1))
			d.AddParameter("@APAccountKey", u.DBValue(parms("APAccountKey"), -1))
			d.AddParameter("@Days1", SqlDbType.SmallInt, CObj(days1))
			d.AddParameter("@Days2", SqlDbType.SmallInt, CObj(days2))
			d.AddParameter("@Days3", SqlDbType.SmallInt, CObj(days3))
			d.AddParameter("@SummaryOnly", SqlDbType.TinyInt, summaryView)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, u.DBValue(parms("CurrencyID")))

			d.AddParameter("@CustomizationBarbarian", SqlDbType.Int, CObj(customizationBarbarian))
			d.AddParameter("@PaidByClientDate", SqlDbType.DateTime, u.DBValue(parms("PaidByClientDate")))

			dv = d.ExecuteDataView("spRptVoucherAging")
			d.AutoCloseConnection = True

			If d.Populated Then
				' Computed from an unsorted copy taken before any Sort is applied. Only the row
				' amounts matter for this total.
				If currencyID.Length > 0 Then
					dt = dv.ToTable.Copy
					netAmountHC = getNetAmountHC(dt, exchangeRate, currencyID, homeCurrencyID, u.OverrideBlank(permissions.Culture, 1033))
				End If
				addCondition("|34889|Aging as of |" & u.FormatDate(parms("AsOfDate"), runMgr.culture))
				agingDateOption = u.OverrideBlank(parms("AgingDateOption"), 1)
				Select Case agingDateOption
					Case 1
						addCondition("|34890|Using Invoice Date|")
					Case 2
						addCondition("|34891|Using Posting Date|")
					Case Else
						addCondition("|34892|Using Due Date|")
				End Select
				If useGLCompany Then
					If glCompanyKeys <> "" Then
						Dim companies As String() = glCompanyKeys.Split(CChar(","))
						Dim coList As String = ""
						If companies.Length = 1 Then
							' A single key of 0 is shown as a blank company. Several keys are
							' joined as "name, name", and the trailing ", " is cut off by the
							' Substring below.
							If CDbl(companies(0)) = 0 Then
								addCondition("|34893|Company Is Blank|")
							Else
								addCondition("|34894|Company: |" & f.GetGLCompanyName(CLng(companies(0))))
							End If
						Else
							If companies.Length = 0 Then
								addCondition("|34895|All Companies|")
							Else
								For i = 0 To companies.Length - 1
									coList = coList & f.GetGLCompanyName(CLng(companies(i))) & ", "
								Next
								coList = coList.Substring(0, coList.Length - 2)
								addCondition("|0|Companies: |" & coList)
							End If
						End If
					End If
				End If
				If useClass Then
					If u.OverrideBlank(parms("ClassKey"), 0) > 0 Then
						addCondition("|34896|Class: |" & f.GetClassName(u.OverrideBlank(parms("ClassKey"), 0)))
					End If
				End If
				If u.OverrideBlank(parms("VendorKey"), 0) > 0 Then
					addCondition("|34897|Vendor: |" & f.GetCompanyName(CLng(parms("VendorKey"))))
				End If
				If u.OverrideBlank(parms("APAccountKey"), 0) > 0 Then
					addCondition("|34898|AP Account: |" & f.GetAccountName(u.OverrideBlank(parms("APAccountKey"), 0)))
				End If
				If u.OverrideBlank(parms("PostStatus"), 0) = 0 Then
					addCondition("|34899|All Transactions|")
				Else
					addCondition("|34900|Posted Transactions Only|")
				End If
				If u.OverrideBlank(parms("Payments"), 0) > 0 Then
					addCondition("|34901|Include Unapplied Payments|")
				End If
				If u.OverrideBlank(parms("PaidByClientDate"), Date.MinValue) <> Date.MinValue Then
					addCondition("|0|As of Client Paid Date:| " & u.FormatDate(parms("PaidByClientDate"), runMgr.culture))
				End If
				If multiCurrency = 1 Then
					If u.OverrideBlank(parms("CurrencyID"), "").Length > 0 Then
						addCondition("|34902|Currency = |" & u.OverrideBlank(parms("CurrencyID"), ""))
						If netAmountHC.Length > 0 Then
							addCondition(netAmountHC)
						End If
					Else
						addCondition("|34903|Home Currency|")
					End If
				End If
				' The sort order and the #APAging project lookup apply only to the standard detail
				' view. The summary and Barbarian layouts keep the procedure's row order.
				If Not summaryView And customizationBarbarian = 0 Then
					If u.OverrideBlank(parms("AEView"), 0) > 0 Then
						If u.OverrideBlank(parms("AEViewPageBreak"), 0) > 0 Then
							addCondition("|34904|AE View with Page Breaks|")
						Else
							addCondition("|34905|AE View|")
						End If
						' GroupByOffice defaults to 1 here, so office grouping happens only when
						' useOffice is also set. In both orders the oldest rows come first within
						' a vendor, through Days DESC.
						If u.OverrideBlank(parms("GroupByOffice"), 1) > 0 Then
							If useOffice Then
								dv.Sort = "OfficeName, AccountManagerName, VendorID, Days DESC"
							Else
								dv.Sort = "AccountManagerName, VendorID, Days DESC"
							End If

						Else
							dv.Sort = "AccountManagerName, VendorID, Days DESC"
						End If
					Else
						If u.OverrideBlank(parms("GroupByOffice"), 1) > 0 Then
							If useOffice Then
								dv.Sort = "OfficeName, VendorID, Days DESC"
							Else
								dv.Sort = "VendorID, Days DESC"
							End If
						Else
							dv.Sort = "VendorID, Days DESC"
						End If
					End If

					d.AutoCloseConnection = False

					leftSql = "CREATE TABLE #APAging (RealVoucherKey INT NULL)"
					d.RemoveParameters()
					d.ExecNonQuery(CommandType.Text, leftSql, True)

					' One INSERT per report row, in the sorted order. A null RealVoucherKey is
					' stored as 0, which joins to no voucher.
					For Each drv As DataRowView In dv
						leftSql = "INSERT #APAging (RealVoucherKey) "
						leftSql &= " VALUES ("
						leftSql &= u.OverrideNull(drv("RealVoucherKey"), 0)
						leftSql &= ")"
						d.ExecNonQuery(CommandType.Text, leftSql, True)
					Next

					' Project names come from both the voucher header and its detail lines. UNION
					' and DISTINCT leave one row per voucher and project pair.
					leftSql = "SELECT DISTINCT * "
					leftSql &= "FROM  ( "
					leftSql &= "SELECT b.RealVoucherKey, rtrim(p.ProjectNumber) + ' - ' + p.ProjectName AS ProjectFullName "
					leftSql &= "FROM   #APAging b (NOLOCK) "
					leftSql &= "INNER JOIN tVoucher v (NOLOCK) ON b.RealVoucherKey = v.VoucherKey "
					leftSql &= "INNER JOIN tProject p (NOLOCK) ON v.ProjectKey = p.ProjectKey "
					leftSql &= "UNION "
					leftSql &= "SELECT b.RealVoucherKey, rtrim(p.ProjectNumber) + ' - ' + p.ProjectName "
					leftSql &= "FROM   #APAging b (NOLOCK) "
					leftSql &= "INNER JOIN tVoucherDetail vd (NOLOCK) ON b.RealVoucherKey = vd.VoucherKey "
					leftSql &= "INNER JOIN tProject p (NOLOCK) ON vd.ProjectKey = p.ProjectKey "
					leftSql &= ") AS projects"

					dvProjects = d.ExecuteDataView(CommandType.Text, leftSql)
					d.AutoCloseConnection = True
				Else
					addCondition("|34906|Summary View|")
				End If
				' Both tables are always added together, so callers can rely on Tables(1) whenever
				' Tables.Count > 0. In the summary view, table 1 comes from an empty DataTable.
				dsData.Tables.Add(dv.ToTable.Copy)
				dsData.Tables(0).TableName = "report"
				dsData.Tables.Add(dvProjects.ToTable.Copy)
				dsData.Tables(1).TableName = "project"
			Else
				' dsData is returned with no tables, so run leaves rpt without a data source.
				appendError("No Data Found", "row")
			End If
		Catch ex As Exception
			appendError(ex.Message, "row")
		End Try
		Return dsData
	End Function

	''' <summary>
	''' Builds the header line converting the report total into home currency. For example, net
	''' amounts 100 and 50.5 at rate 1.2 give 150.5 on the left and 180.6 on the right.
	''' </summary>
	Private Function getNetAmountHC(dt As DataTable, exchangeRate As Double, currencyID As String, homeCurrencyID As String, culture As Int32) As String
		If currencyID.Length = 0 Or dt.Rows.Count = 0 Then
			Return ""
		End If
		' A missing or non-positive rate counts as 1. A rate of 1 then returns "" so that no
		' conversion line is added.
		If exchangeRate <= 0 Then
			exchangeRate = 1
		End If
		If exchangeRate = 1 Then
			Return ""
		End If
		Dim transAmount As Double
		Dim dblValue As Double
		For Each row In dt.Rows
			transAmount = transAmount + u.OverrideBlank(row("NetAmount"), 0.0, "", 2)
		Next
		dblValue = transAmount * exchangeRate
		dblValue = u.Round(dblValue, 2)
		Return u.FormatNumber(transAmount, culture, 2) & " " & currencyID & " = " & u.FormatNumber(dblValue, culture, 2) & " " & homeCurrencyID
	End Function

	''' <summary>
	''' Fills the shared dt field as well as the response table. The balance-search helpers read dt
	''' right after calling this overload.
	''' </summary>
	Public Function getBalanceData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		If Not initReport(request) Then Return response
		d.RemoveParameters()
		d.AddParameter("@CompanyKey", companyKey)
		d.AddParameter("@UserKey", userKey)
		d.AddParameter("@AcctType", 20)
		d.AddParameter("@GLAccountKey", u.DBValue(parms("GLAccountKey"), 0))
		d.AddParameter("@EndDate", parms("EndDate"))
		d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("GLCompanyKey"), -1))
		dt = d.ExecuteDataTable("sptGLAccountGetBalanceData")
		addTable(dt, "table")
		Return setResponse()
	End Function

	Public Function getDateOfLastBalance(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
		If Not initReport(request) Then Return response
		If u.ValueExists(parms("EndDate")) Then
			' On the first call, endDate from the request is replaced by startTransDate (today)
			' below, because initComplete is still False.
			endDate = parms("EndDate")
		End If
		GLAccountKey = u.OverrideBlank(parms("GLAccountKey"), -1)
		glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), -1)
		If Not initComplete Then
			endDate = startTransDate
		End If
		Dim objReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
		objReq.addParam("GLAccountKey", GLAccountKey)
		objReq.addParam("GLCompanyKey", glCompanyKey)
		objReq.addParam("EndDate", endDate)
		getBalanceData(objReq)
		' Starts the search. All further queries and the final setBalanceDate happen inside this
		' call chain before results is read.
		getInBalanceInitReturn()
		data.Add("results", results)
		Return setResponse()
	End Function

	Private Sub getBalanceDataReturn()
		' Rows are compared at 2 decimals. A match at a month start switches to the day walk from
		' that date, while a mismatch steps back another month unless the first-transaction month
		' was already reached.
		If dt.Rows.Count > 0 Then
			Dim row As DataRow = dt.Rows(0)
			If useSingleDayIncrement = False Then
				If u.OverrideNull(row("NetOpenAmount"), 0, 2) = u.OverrideNull(row("TrialBalance"), 0, 2) Then
					useSingleDayIncrement = True
					finalTranMonthDate = startTransDate.AddMonths(1)
					lastBalanceDay = u.OverrideNull(row("TranDays"), 0)
					lastBalanceDate = startTransDate
					getBalanceData(False)
				Else
					If isFinalTranMonth = False Then
						getBalanceData(True)
					Else
						setBalanceDate()
					End If
				End If
			Else
				If u.OverrideNull(row("NetOpenAmount"), 0, 2) = u.OverrideNull(row("TrialBalance"), 0, 2) Then
					lastBalanceDay = u.OverrideNull(row("TranDays"), 0)
					lastBalanceDate = startTransDate
					getBalanceData(False)
				Else
					' The first out-of-balance day ends the day walk, and the previous day is
					' reported as the last balanced date.
					lastBalanceDay = CInt(row("TranDays"))
					lastBalanceDate = startTransDate.AddDays(-1)
					setBalanceDate()
				End If
			End If
		End If
	End Sub

	Private Sub getInBalanceInit()
		' Resetting to -1 makes setBalanceDate report "never been in balance" unless a later
		' in-balance row records a day.
		lastBalanceDay = -1
		Dim objReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
		objReq.addParam("GLAccountKey", GLAccountKey)
		objReq.addParam("GLCompanyKey", glCompanyKey)
		If initComplete Then
			objReq.addParam("EndDate", startTransDate)
		End If
		getBalanceData(objReq)
		getInBalanceInitReturn()
	End Sub

	Private Sub getInBalanceInitReturn()
		If dt.Rows.Count > 0 Then
			Dim row As DataRow = dt.Rows(0)
			If initComplete = False Then
				firstTranDate = u.OverrideNull(row("FirstTran"), Date.MinValue)
				' Null amounts both default to -1 here. A match means the account is in balance as
				' of today, and the search ends at once with "currently in balance".
				If u.OverrideNull(row("NetOpenAmount"), -1, 2) = u.OverrideNull(row("TrialBalance"), -1, 2) Then
					lastBalanceDay = u.OverrideNull(row("LastTran"), 0)
					lastBalanceDate = u.OverrideNull(row("TranDays"), Date.MinValue)
					setBalanceDate(True)
				ElseIf u.OverrideNull(row("TrialBalance"), -1, 2) = -1 And u.OverrideNull(row("TranDays"), -1, 2) = -1 Then
					setBalanceDate(, True)
				Else
					' Moves to the first of the current month: on the 17th, AddDays(0 - 17 + 1)
					' goes back 16 days. The query then reruns with initComplete set, so the next
					' row takes the Else branch below.
					startTransDate = DateTime.Now.AddDays(0 - DateTime.Now.Day + 1)
					initComplete = True
					getInBalanceInit()
				End If
			Else
				If u.OverrideNull(row("NetOpenAmount"), 0, 2) = u.OverrideNull(row("TrialBalance"), 0, 2) Then
					' In balance at the month start means walking forward by days. Otherwise the
					' search keeps stepping back by months.
					getBalanceData(False)
				Else
					getBalanceData(True)
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Each step issues one query and recurses through getBalanceDataReturn, so call depth grows
	''' with the months walked back plus the days walked forward.
	''' </summary>
	Private Sub getBalanceData(ByVal findMonth As Boolean)
		If findMonth Then

			' Moves to the first of the previous month, for example 1 March to 1 February. January
			' wraps to 1 December of the prior year.
			If startTransDate.Month <> 1 Then
				startTransDate = New Date(startTransDate.Year, startTransDate.AddMonths(-1).Month, 1)
			Else
				startTransDate = New Date(startTransDate.Year - 1, 12, 1)
			End If
			If startTransDate >= firstTranDate Then
				Dim objReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
				objReq.addParam("GLAccountKey", GLAccountKey)
				objReq.addParam("GLCompanyKey", glCompanyKey)
				objReq.addParam("EndDate", startTransDate)
				getBalanceData(objReq)
				getBalanceDataReturn()
			Else
				' The cursor is clamped to the first transaction date for one last query. The
				' setBalanceDate call below runs after getBalanceDataReturn, so its message is the
				' one left in results.
				If startTransDate < firstTranDate Then
					startTransDate = firstTranDate
				End If
				isFinalTranMonth = True
				Dim objReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
				objReq.addParam("GLAccountKey", GLAccountKey)
				objReq.addParam("GLCompanyKey", glCompanyKey)
				objReq.addParam("EndDate", startTransDate)
				getBalanceData(objReq)
				getBalanceDataReturn()
				setBalanceDate()
			End If
		Else
			' Defaults to the last day of the cursor's month. For example, a cursor of 1 April
			' gives 30 April, so the walk stops before that day.
			If Not finalTranMonthDate.HasValue Then
				finalTranMonthDate = startTransDate.AddMonths(1)
				finalTranMonthDate = Date.Parse(finalTranMonthDate).AddDays(-1)
			End If
			startTransDate = startTransDate.AddDays(1)
			If finalTranMonthDate > startTransDate Then
				Dim objReq As New GALTEVIO.Framework.RemoteObjectRequest(companyKey, userKey)
				objReq.addParam("GLAccountKey", GLAccountKey)
				objReq.addParam("GLCompanyKey", glCompanyKey)
				objReq.addParam("EndDate", startTransDate)
				getBalanceData(objReq)
				getBalanceDataReturn()
			Else

				setBalanceDate()
			End If
		End If
	End Sub

	''' <summary>
	''' A non-negative lastBalanceDay means an in-balance point was found. balanceAtStart reports
	''' that the account is in balance now rather than giving the recorded date.
	''' </summary>
	Private Sub setBalanceDate(Optional ByVal balanceAtStart As Boolean = False, Optional ByVal noTransactions As Boolean = False)
		If lastBalanceDay < 0 Then
			If noTransactions Then
				results = "This account has no transactions"
			Else
				results = "This account has never been in balance"
			End If
		Else
			If Not balanceAtStart Then
				results = "Last Date of account balance: " & lastBalanceDate.ToShortDateString
			Else
				results = "The account is currently in balance"
			End If
		End If
	End Sub
End Class
End Namespace
