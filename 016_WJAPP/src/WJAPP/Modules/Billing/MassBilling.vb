' Serves two remote calls behind a mass-billing screen, each of which starts with initRequest and
' ends with setResponse, adding its results to the shared data collection along the way.
' loadMassBilling checks the invoice-edit right and then loads the screen's settings, rights and
' tables through packageSetup. On request, it also turns the chosen status keys into pipe-joined
' status names and fetches the latest currency rates. loadTM runs the time-and-expense search: it
' fills two session temp tables with status keys, calls spMassBillingGetTM with the search
' filters, and returns the rows as "projects". It then caches the user's total unbilled amount for
' an hour.
Imports MELVOTRO.Modules.Billing.MassBilling
Imports com.TheSilentGroup.Fluorine
Imports WJFramework
Imports WJRpt
Imports System.Net.Mail
Imports System.Data.SqlDbType
Imports System.Dynamic
Imports WJAPI
Imports MELVOTRO.Modules.Billing.MassBillingNew

Namespace WJAPP.Modules.Billing

	Partial Public Class MassBilling
		Inherits GALTEVIO.Framework.RemoteObjectHandler


#Region "Data Retrieval"
		Public Function loadMassBilling(ByVal request As ASObject) As ASObject
			' When initRequest fails, the response it has already prepared is returned unchanged.
			If Not initRequest(request, True, False) Then Return response
			If Not MyBase.hasRight("billingeditinvoice", True) Then Return MyBase.setResponseAccessDenied()

			Dim MassBillingType As String = u.OverrideBlank(parms("MassBillingType"), "")      'TM,FF,FFCampaign,Media
			' Only a value of 1 triggers the status-name lookups and template packages below; a
			' blank value becomes 0 and skips them.
			Dim bPullCounts As Integer = CInt(u.OverrideBlank(parms("PullCounts"), 0, ""))   'true in load

			Dim search As ASObject = parms("search")
			Dim ProjectStatusKeys As String = u.OverrideBlank(search("ProjectStatusKeys"))
			Dim psKeys As String = ""
			Dim ProjectBillingStatusKeys As String = u.OverrideBlank(search("ProjectBillingStatusKeys"))
			Dim pbsKeys As String = ""
			Dim dr As DataRow
			Dim statusSQL As String
			' Comma-separated right and package names, handed to packageSetup together with the
			' settings list and the pipe-separated table list that follow.
			Dim massBillingPackages As String = "adminUserSettings,billingeditinvoice,billingwriteofftran,billingtransfertran,billingunwriteofftran,billingedittran"
			massBillingPackages &= ",purch_viewvoucher,purch_viewcreditcard,media_viewio,media_viewbo"
			Dim massBillingParams As String = "UseClass,RequireClasses,DefaultClassKey,DefaultClassID,DefaultClassName,UseOffice,RequireOffice,UseGLCompany,RequireGLCompany,UseBillingTitles,DefaultARApprover"
			massBillingParams &= ",DefaultARLineFormat,UseMedia,ShowProjectManager,RequireWriteOffReason,EnableInvoiceEstimateLayouts"
			massBillingParams &= ",ARInvoiceToPostingDate,AvalaraEnabled"
			Dim mediaSelectionFormat As String = "massBillingMediaSelectionFormat"
			Dim massBillingTables As String = "massBilling|massBillingMedia|massBillingTM|massBillingFF|massBillingRetainer|massBillingCampaignFF"
			Dim templatePackages As String = ""

			' Without PullCounts, templatePackages stays empty, and packageSetup at the end still
			' runs with the fixed lists.
			If bPullCounts = 1 Then
				Select Case MassBillingType
					Case "TM"     'Time and Expense
						templatePackages = "tCampaign"
						If ProjectStatusKeys.Length > 0 Then
							' Each comma-separated key is converted to Integer before it is joined
							' into the SQL text, so a non-numeric key throws instead of reaching
							' the query.
							For Each status As Integer In ProjectStatusKeys.Split(",")
								statusSQL = "select ProjectStatus, ProjectStatusID from tProjectStatus (nolock) where ProjectStatusKey = " & status
								dr = d.ExecuteDataRow(CommandType.Text, statusSQL)
								' Keys with no matching row are skipped, so keys "3,9" where only
								' 3 exists yield one name with no separator. If both match, the
								' names come out as "A|B".
								If d.Populated Then
									If psKeys.Length > 0 Then psKeys &= "|"
									psKeys &= u.OverrideBlank(dr("ProjectStatus"), "")
								End If
							Next
							' Added whenever keys were sent, even if no key matched and psKeys is
							' still empty.
							data.Add("ProjectStatusID", psKeys)
						End If
						' Follows the same lookup-and-join pattern as the project statuses, but
						' uses the billing-status table and its own data key.
						If ProjectBillingStatusKeys.Length > 0 Then
							For Each status As Integer In ProjectBillingStatusKeys.Split(",")
								statusSQL = "select ProjectBillingStatus, ProjectBillingStatusID from tProjectBillingStatus (nolock) where ProjectBillingStatusKey = " & status
								dr = d.ExecuteDataRow(CommandType.Text, statusSQL)
								If d.Populated Then
									If pbsKeys.Length > 0 Then pbsKeys &= "|"
									pbsKeys &= u.OverrideBlank(dr("ProjectBillingStatus"), "")
								End If
							Next
							data.Add("ProjectBillingStatusID", pbsKeys)
						End If
					' Fixed-fee and campaign fixed-fee need only campaigns; a MassBillingType
					' outside the four cases leaves no template packages.
					Case "FF"    'fixed fee retainer
						templatePackages = "tCampaign"
					Case "FFCampaign"
						templatePackages = "tCampaign"
					Case "Media"
						templatePackages = "tCampaign,tClientDivision,tClientProduct,tMediaMarket,tCompanyMedia,tMediaEstimate"
				End Select
			End If
			MyBase.packageSetup(data, mediaSelectionFormat, massBillingPackages, massBillingParams, massBillingTables, templatePackages)

			'Pull the latest rate
			Dim nPullCurrRates As Long = u.OverrideBlank(parms("PullCurrencyRates"), 0, "")
			' Rates are fetched only when PullCurrencyRates is 1, using fixed arguments apart from
			' the company key.
			If nPullCurrRates = 1 Then
				d.RemoveParameters(False)
				d.AddParameter("@CompanyKey", companyKey, 0, 0)
				d.AddParameter("@GLCompanyKey", -1L, 0, 0)
				d.AddParameter("@CurrencyID", DBNull.Value, 0, 0)
				d.AddParameter("@AsOfDate", DBNull.Value, 0, 0)
				data.Add("currencyRates", d.ExecuteDataTable("sptCurrencyGetLastRatesAllCurrencies"))
			End If

			Return setResponse()
		End Function


		Public Function loadTM(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response

			' Allows the procedure call below up to 1200 seconds.
			d.CommandTimeOut = 1200		' 20 minutes

			Dim GLCompanyKey As Long = 0
			Dim ClientKey As Long = 0
			Dim officeKey As Long = 0
			Dim parentClientKey As Long = 0
			Dim dateOption As Integer = 1
			Dim ThruDate As String
			Dim TimeThru As Short = 1
			Dim ExpenseThru As Short = 1
			Dim ExpenseReportThru As Short = 1
			Dim POThru As Short = 1
			Dim IOThru As Short = 1
			Dim BCThru As Short = 1
			Dim IncludeOHClientsThru As Short = 1
			Dim PostedOnlyThru As Short = 1
			Dim IncludeZeroAmounts As Integer = 0
			Dim OpenOrdersOnly As Short = 1
			Dim ExcludeCampaignProjects As Integer = 0
			Dim campaignKey As Long
			Dim cdiv As Long
			Dim cprd As Long
			Dim ioBD As String
			Dim ioED As String
			Dim bcBD As String
			Dim bcED As String

			Dim dt As DataTable
			Dim billGroupKey As Long = 0
			Dim accountManagerKey As Long
			Dim projectManagerKey As Long
			Dim billingManagerKey As Long
			Dim search As ASObject = parms("search")
			GLCompanyKey = u.OverrideBlank(search("GLCompanyKey"), 0, "")
			ClientKey = u.OverrideBlank(search("ClientKey"), 0, "")
			' Blank flags read as 0 here, so the initial values of 1 above do not act as defaults
			' for Time, Expense, PO, IO or BC.
			TimeThru = CShort(u.OverrideBlank(search("Time"), 0, ""))
			ExpenseThru = CShort(u.OverrideBlank(search("Expense"), 0, ""))
			' Expense reports have no separate search field and follow the Expense flag.
			ExpenseReportThru = ExpenseThru
			POThru = CShort(u.OverrideBlank(search("PO"), 0, ""))
			IOThru = CShort(u.OverrideBlank(search("IO"), 0, ""))
			BCThru = CShort(u.OverrideBlank(search("BC"), 0, ""))
			' OpenOrdersOnly, IncludeOHClients and DateOption default to 1 when blank, while
			' PostedOnly and ExcludeCampaignProjects default to 0.
			OpenOrdersOnly = CShort(u.OverrideBlank(search("OpenOrdersOnly"), 1, ""))
			ExcludeCampaignProjects = CInt(u.OverrideBlank(search("ExcludeCampaignProjects"), 0, ""))
			dateOption = CInt(u.OverrideBlank(search("DateOption"), 1, ""))
			IncludeOHClientsThru = CShort(u.OverrideBlank(search("IncludeOHClients"), 1, ""))
			PostedOnlyThru = CShort(u.OverrideBlank(search("PostedOnly"), 0, ""))
			' The date strings are taken from the search object without conversion.
			ThruDate = search("EndDate")
			ioED = search("IOEndDate")
			bcED = search("BCEndDate")
			ioBD = search("IOBeginDate")
			bcBD = search("BCBeginDate")
			parentClientKey = u.OverrideBlank(search("ParentClientKey"), 0, "")
			officeKey = u.OverrideBlank(search("OfficeKey"), 0, "")
			campaignKey = u.OverrideBlank(search("CampaignKey"), 0, "")
			accountManagerKey = u.OverrideBlank(search("AccountManagerKey"), 0, "")
			projectManagerKey = u.OverrideBlank(search("ProjectManagerKey"), 0, "")
			billingManagerKey = u.OverrideBlank(search("BillingManagerKey"), 0, "")

			' AutoCloseConnection is kept False through the temp-table setup, the procedure call
			' and the cache update, and is restored at the end. SQL Server #temp tables exist only
			' for the session that created them.
			d.AutoCloseConnection = False
			d.RemoveParameters(False)
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatusKey (ProjectStatusKey int)", True)
			If u.OverrideBlank(search("ProjectStatusKeys")).Length > 0 Then
				' Only positive keys are inserted; a 0 or negative key is ignored.
				For Each status As Integer In u.OverrideBlank(search("ProjectStatusKeys")).Split(",")
					If status > 0 Then
						d.RemoveParameters(False)
						d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectStatusKey VALUES(" & status.ToString & ")", True)
					End If
				Next
			End If

			d.RemoveParameters(False)
			' Built the same way as #ProjectStatusKey, from ProjectBillingStatusKeys.
			d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatusKey (ProjectBillingStatusKey int)", True)
			If u.OverrideBlank(search("ProjectBillingStatusKeys")).Length > 0 Then
				For Each status As Integer In u.OverrideBlank(search("ProjectBillingStatusKeys")).Split(",")
					If status > 0 Then
						d.RemoveParameters(False)
						d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectBillingStatusKey VALUES(" & status.ToString & ")", True)
					End If
				Next
			End If

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@GLCompanyKey", u.DBValue(GLCompanyKey, 0), 0, 0)
			d.AddParameter("@ClientKey", u.DBValue(ClientKey, 0), 0, 0)
			d.AddParameter("@CampaignKey", u.DBValue(campaignKey, 0), 0, 0)
			d.AddParameter("@AccountManagerKey", u.DBValue(accountManagerKey, 0), 0, 0)
			d.AddParameter("@ProjectManagerKey", u.DBValue(projectManagerKey, 0), 0, 0)
			' cdiv, cprd and billGroupKey are never assigned from the search, so they are passed
			' with their initial values.
			d.AddParameter("@ClientDivisionKey", u.DBValue(cdiv, 0), 0, 0)
			d.AddParameter("@ClientProductKey", u.DBValue(cprd, 0), 0, 0)
			d.AddParameter("@ThruDate", ThruDate, 0, 0)
			d.AddParameter("@Time", SqlDbType.TinyInt, 16, TimeThru, 0, 0)
			d.AddParameter("@Expense", SqlDbType.TinyInt, 16, ExpenseThru, 0, 0)
			d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, ExpenseReportThru, 0, 0)
			d.AddParameter("@PO", SqlDbType.TinyInt, 16, POThru, 0, 0)
			d.AddParameter("@IO", SqlDbType.TinyInt, 16, IOThru, 0, 0)
			d.AddParameter("@IOBeginDate", u.DBValue(CObj(ioBD)), 0, 0)
			d.AddParameter("@IOEndDate", u.DBValue(CObj(ioED)), 0, 0)
			d.AddParameter("@BC", SqlDbType.TinyInt, 16, BCThru, 0, 0)
			d.AddParameter("@BCBeginDate", u.DBValue(CObj(bcBD)), 0, 0)
			d.AddParameter("@BCEndDate", u.DBValue(CObj(bcED)), 0, 0)
			d.AddParameter("@ExcludeCampaignProjects", SqlDbType.Int, 16, ExcludeCampaignProjects, 0, 0)
			d.AddParameter("@IncludeZeroAmounts", SqlDbType.TinyInt, 16, IncludeZeroAmounts, 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)
			d.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, u.DBValue(billGroupKey, 0), 0, 0)
			d.AddParameter("@DateOption", SqlDbType.TinyInt, u.OverrideBlank(dateOption, 1, ""))
			d.AddParameter("@OpenOrdersOnly", CLng(OpenOrdersOnly), 0, 0)
			d.AddParameter("@IncludeOverheadClients", CLng(IncludeOHClientsThru), 0, 0)
			d.AddParameter("@PostedOnly", CLng(PostedOnlyThru), 0, 0)
			d.AddParameter("@BillingManagerKey", u.DBValue(billingManagerKey, 0), 0, 0)
			d.AddParameter("@ParentClientKey", u.DBValue(parentClientKey, 0), 0, 0)
			d.AddParameter("@OfficeKey", u.DBValue(officeKey, 0), 0, 0)
			' The rows are returned to the caller unchanged under "projects" and are also summed
			' below.
			dt = d.ExecuteDataTable("spMassBillingGetTM")
			data.Add("projects", dt)

			Dim amt As Double = 0
			' Null amounts count as 0, so rows of 100.5, null and 20 give a total of 120.5.
			For Each dr As DataRow In dt.Rows
				amt += CDbl(u.OverrideNull(dr("UnbilledAmount"), 0.0, 2))
			Next

			' Stores the total as the "today.billing.tmUnbilled" process amount for this user, set
			' to expire 60 minutes from now.
			d.RemoveParameters(False)
			d.AddParameter("@Entity", "tUser", 0, 0)
			d.AddParameter("@EntityKey", userKey, 0, 0)
			d.AddParameter("@ProcessID", "today.billing.tmUnbilled", 0, 0)
			d.AddParameter("@Expiration", Now.AddMinutes(60), 0, 0)
			d.AddParameter("@ProcessAmount", amt, 0, 0)
			d.ExecuteDataView("sptCacheUpdate")
			' Restored only after the last statement that needed the connection kept open.
			d.AutoCloseConnection = True

			Return setResponse()
		End Function


#End Region


	End Class

End Namespace
