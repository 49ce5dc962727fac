' Two remote-callable handlers on the partial MassBilling class compute unbilled billing totals
' for the current user. Each one verifies the request with initRequest and reads its filters from
' the "search" object in parms. It then keeps the database connection open while it creates and
' fills the temp tables #ProjectStatusKey and #ProjectBillingStatusKey, so the stored procedure it
' calls next can read them. loadTMUnbilledAmount adds up time-and-materials unbilled amounts using
' client-supplied exchange rates, or reads a stored amount. loadFF returns fixed-fee project rows
' and totals them. Each writes its total through sptCacheUpdate with a 60-minute expiration and
' returns the result through data and setResponse.
#Region " Options & Imports "

Option Explicit On

Imports Microsoft.VisualBasic
Imports System.Collections
Imports System.Data.SqlClient
Imports System.Runtime.Serialization.Formatters.Binary
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework


#End Region

#Region " MassBilling "

Namespace WJAPP.Modules.Billing

	Partial Public Class MassBilling
		Inherits RemoteObjectHandler

#Region " loadTMUnbilledAmount "

		Public Function loadTMUnbilledAmount(ByVal request As ASObject) As ASObject
			Dim search As ASObject
			Dim currencyRates As Array
			Dim currencyRate As ASObject
			Dim currencyRateLookup As Hashtable
			Dim useMedia As Integer
			Dim mediaSeperate As Integer
			Dim asOfDate As String
			Dim glCompanyKey As Long = 0
			Dim clientKey As Long = 0
			Dim parentClientKey As Long = 0
			Dim officeKey As Long = 0
			Dim acctMgrKey As Long
			Dim projectMgrKey As Long
			Dim billingMgrKey As Long
			Dim billingGroupKey As Long
			Dim clientProductKey As Long
			Dim campaignKey As Long
			Dim dateOption As Integer = 1
			Dim excludeCampaignProjects As Integer
			Dim time As Short = 1
			Dim expense As Short = 1
			Dim expenseReport As Short = 1
			Dim PO As Short = 1
			Dim IO As Short = 1
			Dim IOEndDate As String = Nothing
			Dim IOBeginDate As String = Nothing
			Dim BC As Short = 1
			Dim BCEndDate As String = Nothing
			Dim BCBeginDate As String = Nothing
			Dim includeZeroAmounts As Integer = 0
			Dim campaignID As Long = 0
			Dim openOrdersOnly As Short = 1
			Dim includeOH As Short = 1
			Dim postedOnly As Short = 1
			Dim currencyID As String
			Dim totalUnbilledAmount As Double
			'Always Verify Request
			If Not Me.initRequest(request, True, False) Then Return response

			search = CType(parms.Item("search"), ASObject)
			currencyRates = CType(parms.Item("currencyRates"), Array)
			currencyRateLookup = New Hashtable
			' Builds a lookup from CurrencyID to exchange rate. A blank CurrencyID becomes "", a
			' missing ExchangeRate becomes 1, and for a duplicate CurrencyID the first entry wins
			' because later ones are skipped.
			For Each currencyRate In currencyRates
				If Not currencyRateLookup.ContainsKey(u.OverrideBlank(currencyRate.Item("CurrencyID"), "")) Then
					currencyRateLookup.Add(u.OverrideBlank(currencyRate.Item("CurrencyID"), ""), u.OverrideBlank(currencyRate.Item("ExchangeRate"), CDbl(1), "", CShort(7)))
				End If
			Next

			useMedia = CInt(u.OverrideBlank(search.Item("UseMedia"), CLng(0), ""))
			mediaSeperate = CInt(u.OverrideBlank(search.Item("BillMediaSeparately"), CLng(1), ""))
			excludeCampaignProjects = CInt(u.OverrideBlank(search.Item("ExcludeCampaignProjects"), CLng(0), ""))


			d.CommandTimeOut = 1200
			' AsOfDate, or today if it is blank, is used as the thru date and as both media end
			' dates. IOBeginDate and BCBeginDate stay Nothing.
			asOfDate = CStr(u.OverrideBlank(search.Item("AsOfDate"), MyBase.Today, ""))
			IOEndDate = CStr(u.OverrideBlank(search.Item("AsOfDate"), MyBase.Today, ""))
			BCEndDate = CStr(u.OverrideBlank(search.Item("AsOfDate"), MyBase.Today, ""))
			' The IO and BC flags from search are used only when UseMedia is 1 and
			' BillMediaSeparately is 0. BillMediaSeparately defaults to 1, so if media is on but
			' that flag is absent, IO and BC are both 0.
			If useMedia = 1 Then
				If mediaSeperate = 0 Then
					IO = CShort(u.OverrideBlank(search.Item("IO"), CLng(1), ""))
					BC = CShort(u.OverrideBlank(search.Item("BC"), CLng(1), ""))
				Else
					IO = 0
					BC = 0
				End If
			Else
				IO = 0
				BC = 0
			End If
			openOrdersOnly = CShort(u.OverrideBlank(search.Item("OpenOrdersOnly"), CLng(1), ""))
			dateOption = CInt(u.OverrideBlank(search.Item("DateOption"), CLng(1), ""))
			time = CShort(u.OverrideBlank(search.Item("Time"), CLng(1), ""))
			expense = CShort(u.OverrideBlank(search.Item("Expense"), CLng(1), ""))
			' The expense report flag always follows the Expense flag in this method. No separate
			' search value is read for it.
			expenseReport = expense
			PO = CShort(u.OverrideBlank(search.Item("PO"), CLng(1), ""))
			includeOH = CShort(u.OverrideBlank(search.Item("IncludeOHClients"), CLng(1), ""))
			postedOnly = CShort(u.OverrideBlank(search.Item("PostedOnly"), CLng(0), ""))

			' Temp tables whose names start with # last only for the session that created them.
			' The connection has to stay open from CREATE TABLE through the procedure call, or the
			' procedure would not find the tables.
			Me.d.AutoCloseConnection = False
			Me.d.RemoveParameters(False)
			'Create a temporary table with the key statusus we want
			Me.d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatusKey (ProjectStatusKey int)", True)
			'Now Insert the key into the temp table
			If u.OverrideBlank(search.Item("TMProjectStatus")).Length > 0 Then
				Dim key As String
				Dim projectStatusKey As Integer
				' The comma-separated keys are each converted with CInt, so a piece that is not
				' numeric throws. Keys of zero or less are skipped, so "3,0,5" inserts 3 and 5.
				' Each value is an Integer turned back into text, so only digits reach the SQL
				' string.
				For Each key In u.OverrideBlank(search.Item("TMProjectStatus")).Split(","c)
					projectStatusKey = CInt(key)
					If projectStatusKey > 0 Then
						' Parameters are cleared before each text command so that none are left
						' over from an earlier call.
						Me.d.RemoveParameters(False)
						Me.d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectStatusKey VALUES(" & projectStatusKey.ToString & ")", True)
					End If
				Next
			End If

			'Create a temporary table with the key billing statusus we want
			Me.d.RemoveParameters(False)
			Me.d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatusKey (ProjectBillingStatusKey int)", True)
			'Now Insert the key into the temp table
			If u.OverrideBlank(search.Item("TMProjectBillingStatus")).Length > 0 Then
				Dim key As String
				Dim projectBillingStatusKey As Integer
				For Each key In u.OverrideBlank(search.Item("TMProjectBillingStatus")).Split(","c)
					projectBillingStatusKey = CInt(key)
					If projectBillingStatusKey > 0 Then
						Me.d.RemoveParameters(False)
						Me.d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectBillingStatusKey VALUES(" & projectBillingStatusKey.ToString & ")", True)
					End If
				Next
			End If

			' The parameter list is rebuilt from scratch for spMassBillingGetTM. The names must
			' match what the procedure expects.
			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@GLCompanyKey", u.DBValue(glCompanyKey, 0), 0, 0)
			d.AddParameter("@ClientKey", u.DBValue(clientKey, 0), 0, 0)
			d.AddParameter("@CampaignKey", u.DBValue(campaignKey, 0), 0, 0)
			d.AddParameter("@AccountManagerKey", u.DBValue(acctMgrKey, 0), 0, 0)
			d.AddParameter("@ProjectManagerKey", u.DBValue(projectMgrKey, 0), 0, 0)
			d.AddParameter("@ClientDivisionKey", u.DBValue(billingGroupKey, 0), 0, 0)
			d.AddParameter("@ClientProductKey", u.DBValue(clientProductKey, 0), 0, 0)
			d.AddParameter("@ThruDate", asOfDate, 0, 0)
			d.AddParameter("@Time", SqlDbType.TinyInt, 16, time, 0, 0)
			d.AddParameter("@Expense", SqlDbType.TinyInt, 16, expense, 0, 0)
			d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, expenseReport, 0, 0)
			d.AddParameter("@PO", SqlDbType.TinyInt, 16, PO, 0, 0)
			d.AddParameter("@IO", SqlDbType.TinyInt, 16, IO, 0, 0)
			d.AddParameter("@IOBeginDate", u.DBValue(IOBeginDate), 0, 0)
			d.AddParameter("@IOEndDate", u.DBValue(IOEndDate), 0, 0)
			d.AddParameter("@BC", SqlDbType.TinyInt, 16, BC, 0, 0)
			d.AddParameter("@BCBeginDate", u.DBValue(BCBeginDate), 0, 0)
			d.AddParameter("@BCEndDate", u.DBValue(BCEndDate), 0, 0)
			d.AddParameter("@ExcludeCampaignProjects", SqlDbType.Int, 16, excludeCampaignProjects, 0, 0)
			d.AddParameter("@IncludeZeroAmounts", SqlDbType.TinyInt, 16, includeZeroAmounts, 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)
			d.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, u.DBValue(campaignID, 0), 0, 0)
			' Unlike its neighbours, this call passes an explicit SqlDbType.TinyInt and no
			' trailing size arguments.
			d.AddParameter("@DateOption", SqlDbType.TinyInt, u.OverrideBlank(dateOption, CLng(1), ""))
			d.AddParameter("@OpenOrdersOnly", openOrdersOnly, 0, 0)
			d.AddParameter("@IncludeOverheadClients", includeOH, 0, 0)
			d.AddParameter("@PostedOnly", postedOnly, 0, 0)
			d.AddParameter("@ParentClientKey", u.DBValue(parentClientKey, 0), 0, 0)
			d.AddParameter("@OfficeKey", u.DBValue(officeKey, 0), 0, 0)
			d.AddParameter("@CountOnly", 1, 0, 0)
			d.AddParameter("@BillingManagerKey", u.DBValue(billingMgrKey, 0), 0, 0)
			Dim dv As DataView = Me.d.ExecuteDataView("spMassBillingGetTM")

			' Connection auto-close is turned back on once the procedure has run, because the temp
			' tables are no longer needed.
			d.AutoCloseConnection = True
			currencyID = ""
			totalUnbilledAmount = 0

			' Worked example with rates USD=1.2: a USD row of 100 adds 120, a blank-currency row
			' of 50 adds 50, and a row whose currency has no rate adds its amount unchanged, for a
			' total of 170 plus that row.
			If Me.d.ReturnValue = 1 Then
				For Each row As Object In dv
					currencyID = u.OverrideNull(row("CurrencyID"), "")
					If currencyID.Length = 0 Then
						totalUnbilledAmount = totalUnbilledAmount + u.OverrideNull(row("UnbilledAmount"), CDbl(0), CShort(2))
					Else
						If currencyRateLookup.ContainsKey(currencyID) Then
							Dim rate As Double = CDbl(currencyRateLookup.Item(currencyID))
							totalUnbilledAmount = totalUnbilledAmount + (u.OverrideNull(row("UnbilledAmount"), CDbl(0), CShort(2)) * rate)
						Else
							totalUnbilledAmount = totalUnbilledAmount + u.OverrideNull(row("UnbilledAmount"), CDbl(0), CShort(2))
						End If
					End If
				Next row

				' The computed total is stored for this user under the process id
				' today.billing.tmUnbilled with a 60-minute expiration. This happens only on the
				' summing path.
				Me.d.RemoveParameters(False)
				Me.d.AddParameter("@Entity", "tUser", 0, 0)
				Me.d.AddParameter("@EntityKey", Me.userKey, 0, 0)
				Me.d.AddParameter("@ProcessID", "today.billing.tmUnbilled", 0, 0)
				Me.d.AddParameter("@Expiration", Now.AddMinutes(60), 0, 0)
				Me.d.AddParameter("@ProcessAmount", totalUnbilledAmount, 0, 0)
				Me.d.ExecuteDataView("sptCacheUpdate")
			Else
				' get from cache
				totalUnbilledAmount = CDbl(dv.Table.Rows(0).Item("TMUnbilledAmount"))
			End If

			Me.data.Add("UnbilledAmount", totalUnbilledAmount)
			Return Me.setResponse()

		End Function

#End Region

#Region " loadFF "

		''' <summary>
		''' Returns the fixed-fee project rows as "projects" and stores their total. Unlike the
		''' time-and-materials method, the Expense, ExpenseReport, PO, IO and BC flags default to 0,
		''' so a flag missing from search excludes that source.
		''' </summary>
		Public Function loadFF(ByVal request As ASObject) As ASObject
			'Always Verify Request
			If Not Me.initRequest(request, True, False) Then Return response
			Me.d.CommandTimeOut = 1200

			Dim thruDate As String
			Dim clientKey As Long = 0
			Dim parentClientKey As Long = 0
			Dim officeKey As Long = 0
			Dim glCompanyKey As Long = 0
			Dim acctMgrKey As Long = 0
			Dim projectMgrKey As Long = 0
			Dim billingMgrKey As Long = 0
			Dim billingGroupKey As Long = 0
			Dim clientDivisionKey As Long = 0
			Dim clientProductKey As Long = 0
			Dim campaignKey As Long = 0
			Dim excludeCampaignProjects As Integer = 0
			Dim expense As Short = 1
			Dim expenseReport As Short = 1
			Dim PO As Short = 1
			Dim IO As Short = 1
			Dim IOEndDate As String
			Dim IOBeginDate As String
			Dim BC As Short = 1
			Dim BCEndDate As String
			Dim BCBeginDate As String
			Dim postedOnly As Short = 1
			Dim includeOH As Short = 1
			Dim search As ASObject = CType(parms.Item("search"), ASObject)
			glCompanyKey = u.OverrideBlank(search.Item("GLCompanyKey"), CLng(0), "")
			clientKey = u.OverrideBlank(search.Item("ClientKey"), CLng(0), "")
			' EndDate is cast directly with no default. A missing value goes through as the thru
			' date unchanged.
			thruDate = CType(search.Item("EndDate"), String)
			parentClientKey = u.OverrideBlank(search.Item("ParentClientKey"), CLng(0), "")
			officeKey = u.OverrideBlank(search.Item("OfficeKey"), CLng(0), "")
			campaignKey = u.OverrideBlank(search.Item("CampaignKey"), CLng(0), "")
			excludeCampaignProjects = CInt(u.OverrideBlank(search.Item("ExcludeCampaignProjects"), CLng(0), ""))
			acctMgrKey = u.OverrideBlank(search.Item("AccountManagerKey"), CLng(0), "")
			projectMgrKey = u.OverrideBlank(search.Item("ProjectManagerKey"), CLng(0), "")
			billingMgrKey = u.OverrideBlank(search.Item("BillingManagerKey"), CLng(0), "")

			expense = CShort(u.OverrideBlank(search.Item("Expense"), CLng(0), ""))
			expenseReport = CShort(u.OverrideBlank(search.Item("ExpenseReport"), CLng(0), ""))
			PO = CShort(u.OverrideBlank(search.Item("PO"), CLng(0), ""))
			IO = CShort(u.OverrideBlank(search.Item("IO"), CLng(0), ""))
			BC = CShort(u.OverrideBlank(search.Item("BC"), CLng(0), ""))
			' The variable named postedOnly holds the OpenOrdersOnly value here, and it is sent as
			' @OpenOrdersOnly.
			postedOnly = CShort(u.OverrideBlank(search.Item("OpenOrdersOnly"), CLng(1), ""))
			IOEndDate = CType(search.Item("IOEndDate"), String)
			BCEndDate = CType(search.Item("BCEndDate"), String)
			IOBeginDate = CType(search.Item("IOBeginDate"), String)
			BCBeginDate = CType(search.Item("BCBeginDate"), String)
			includeOH = CShort(u.OverrideBlank(search.Item("IncludeOHClients"), CLng(1), ""))

			Me.d.AutoCloseConnection = False
			Me.d.RemoveParameters(False)
			'Create a temporary table with the key statusus we want
			Me.d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectStatusKey (ProjectStatusKey int)", True)
			'Now Insert the key into the temp table
			If u.OverrideBlank(search.Item("ProjectStatusKeys")).Length > 0 Then
				Dim key As String
				Dim projectStatusKey As Integer
				' Unlike the billing-status loop below, this loop has no greater-than-zero check,
				' so a key of 0 is inserted as well.
				For Each key In u.OverrideBlank(search.Item("ProjectStatusKeys")).Split(","c)
					projectStatusKey = CInt(key)
					Me.d.RemoveParameters(False)
					Me.d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectStatusKey VALUES(" & projectStatusKey.ToString & ")", True)
				Next
			End If

			'Create a temporary table with the key billing statusus we want
			Me.d.RemoveParameters(False)
			Me.d.ExecNonQuery(CommandType.Text, "CREATE TABLE #ProjectBillingStatusKey (ProjectBillingStatusKey int)", True)
			'Now Insert the key into the temp table
			If u.OverrideBlank(search.Item("ProjectBillingStatusKeys")).Length > 0 Then
				Dim key As String
				Dim projectBillingStatusKey As Integer
				For Each key In u.OverrideBlank(search.Item("ProjectBillingStatusKeys")).Split(","c)
					projectBillingStatusKey = CInt(key)
					If projectBillingStatusKey > 0 Then
						Me.d.RemoveParameters(False)
						Me.d.ExecNonQuery(CommandType.Text, "INSERT INTO #ProjectBillingStatusKey VALUES(" & projectBillingStatusKey.ToString & ")", True)
					End If
				Next
			End If

			d.RemoveParameters(False)
			d.AddParameter("@CompanyKey", companyKey, 0, 0)
			d.AddParameter("@GLCompanyKey", u.DBValue(glCompanyKey, 0), 0, 0)
			d.AddParameter("@ClientKey", u.DBValue(clientKey, 0), 0, 0)
			d.AddParameter("@ThruDate", thruDate, 0, 0)
			d.AddParameter("@AccountManagerKey", u.DBValue(acctMgrKey, 0), 0, 0)
			d.AddParameter("@ProjectManagerKey", u.DBValue(projectMgrKey, 0), 0, 0)
			d.AddParameter("@CampaignKey", u.DBValue(campaignKey, 0), 0, 0)
			d.AddParameter("@UserKey", userKey, 0, 0)
			' billingGroupKey, clientDivisionKey and clientProductKey are never set from search,
			' so each is passed at zero through u.DBValue.
			d.AddParameter("@BillingGroupKey", SqlDbType.Int, 16, u.DBValue(billingGroupKey, 0), 0, 0)
			d.AddParameter("@ClientDivisionKey", u.DBValue(clientDivisionKey, 0), 0, 0)
			d.AddParameter("@ClientProductKey", u.DBValue(clientProductKey, 0), 0, 0)
			d.AddParameter("@ParentClientKey", u.DBValue(parentClientKey, 0), 0, 0)
			d.AddParameter("@OfficeKey", u.DBValue(officeKey, 0), 0, 0)
			d.AddParameter("@ExcludeCampaignProjects", SqlDbType.Int, 16, excludeCampaignProjects, 0, 0)
			d.AddParameter("@Expense", SqlDbType.TinyInt, 16, expense, 0, 0)
			d.AddParameter("@ExpenseReport", SqlDbType.TinyInt, 16, expenseReport, 0, 0)
			d.AddParameter("@PO", SqlDbType.TinyInt, 16, PO, 0, 0)
			d.AddParameter("@IO", SqlDbType.TinyInt, 16, IO, 0, 0)
			d.AddParameter("@IOBeginDate", u.DBValue(IOBeginDate), 0, 0)
			d.AddParameter("@IOEndDate", u.DBValue(IOEndDate), 0, 0)
			d.AddParameter("@BC", SqlDbType.TinyInt, 16, BC, 0, 0)
			d.AddParameter("@BCBeginDate", u.DBValue(BCBeginDate), 0, 0)
			d.AddParameter("@BCEndDate", u.DBValue(BCEndDate), 0, 0)
			d.AddParameter("@OpenOrdersOnly", postedOnly, 0, 0)
			d.AddParameter("@IncludeOverheadClients", includeOH, 0, 0)
			d.AddParameter("@BillingManagerKey", u.DBValue(billingMgrKey, 0), 0, 0)
			' dt is not declared in this method. The same table is handed to the response and then
			' summed.
			dt = Me.d.ExecuteDataTable("spMassBillingGetFF")
			Me.data.Add("projects", dt)

			Dim totalAmount As Double = 0
			For Each row As DataRow In dt.Rows
				' Each row adds BillAmount plus ExtraExpensesAmount, with nulls counted as 0. For
				' example, rows of (1000, 50) and (200, null) give a total of 1250.
				totalAmount += u.OverrideNull(row("BillAmount"), CDbl(0), CShort(2)) + u.OverrideNull(row("ExtraExpensesAmount"), CDbl(0), CShort(2))
			Next

			Me.d.RemoveParameters(False)
			Me.d.AddParameter("@Entity", "tUser", 0, 0)
			Me.d.AddParameter("@EntityKey", userKey, 0, 0)
			Me.d.AddParameter("@ProcessID", "today.billing.ffUnbilled", 0, 0)
			Me.d.AddParameter("@Expiration", Now.AddMinutes(60), 0, 0)
			Me.d.AddParameter("@ProcessAmount", totalAmount, 0, 0)
			' The total is stored under today.billing.ffUnbilled every time, since this method has
			' no cached-result path.
			Me.d.ExecuteDataView("sptCacheUpdate")

			' Auto-close is turned back on only after the cache update, so the procedure call and
			' the cache write share the connection that was kept open.
			Me.d.AutoCloseConnection = True
			Return Me.setResponse()
		End Function

#End Region

	End Class

End Namespace

#End Region
