' Builds the starting data for the add-receipt screen. After the request check and the
' billingpayments rights check, packageSetup loads the named lists, preferences, session values
' and searches into data("init"). The code then reads those values to seed a default receipt, sale
' line and prepayment, and may fetch the next deposit number first. It also loads the extra lists
' the client named in parms("lists") and attaches the recent reports. Everything goes back through
' setResponse, and packageSetup must run before any read of data("init").
Imports System.Web
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

Namespace WJAPP.Modules.Billing
Partial Public Class Receipts
	Inherits RemoteObjectHandler
	Implements IValidation

#Region "FINALIZED - Do Not Change Without Dev Supervisor Approval"

	''' <summary>
	''' Returns response as soon as initRequest fails, and the access-denied response when the
	''' caller lacks billingpayments. Otherwise it fills data with the newReceipt, newSale,
	''' newPrePayment, lists and recentRpts entries and returns setResponse().
	''' </summary>
	Public Function loadReceiptAdd(ByVal request As ASObject) As ASObject
		' Brings back all the data lists needed for the Receipts/Details screen
		If initRequest(request, True, False) = False Then Return response
		' Make sure client has access to this
		If hasRight("billingpayments", True) = False Then Return setResponseAccessDenied()
		' Comma-separated names handed to packageSetup. The empty strings at the start and end
		' only let each name sit on its own continued line.
		Dim strInitList As String = "" _
															& "adminUserSettings" _
															& ",billingpayments" _
															& ",gl_currencyrates" _
															& ",cm_editacctinfo" _
															& ",addCompanies" _
															& ""
		Dim strInitPrefs As String = "" _
															& "UseClass" _
															& ",RequireClasses" _
															& ",DefaultClassKey" _
															& ",DefaultClassID" _
															& ",DefaultClassName" _
															& ",UseOffice" _
															& ",RequireOffice" _
															& ",UseDepartment" _
															& ",RequireDepartment" _
															& ",CCProcessor" _
															& ""
		' The second half of the preference list starts with a comma to carry on from the first
		' half. Every name here is later read back from data("init")("prefs").
		strInitPrefs &= _
																",UseGLCompany" _
																& ",RequireGLCompany" _
																& ",DefaultGLCompanyKey" _
																& ",DefaultGLCompanyID" _
																& ",DefaultGLCompanyName" _
																& ",DefaultGLCCurrencyID" _
																& ",CheckMethodKey" _
																& ",CheckMethod" _
																& ",RestrictToGLCompany" _
																& ",RequireGLAccounts" _
																& ",UseMedia" _
																& ",MultiCurrency" _
																& ",CurrencyID" _
																& ",UseBillingTitles" _
																& ",DefaultCashAccountKey" _
																& ",DefaultCashAccountNumber" _
																& ",DefaultCashAccountName" _
																& ",DefaultSalesAccountKey" _
																& ",DefaultSalesAccountNumber" _
																& ",DefaultSalesAccountName" _
																& ",UnappliedCashAccountNumber" _
																& ",UnappliedCashAccountName" _
																& ",UnappliedCashAccountKey" _
																& ","
		' No sections are requested, so packageSetup gets an empty section list.
		Dim strInitSections As String = ""
		' This session block is read later for IncrementDepositID and PostOnSave.
		Dim strInitSessions As String = "" _
																		& "receiptAddSession" _
																		& ""
		Dim strInitSearches As String = "" _
																		& "tClass" _
																		& ",tOffice" _
																		& ",tDepartment" _
																		& ",tGLCompany" _
																		& ",tGLCompanyMap" _
																		& ",tSalesTax" _
																		& ""
		' Fills data("init"). Every later data("init") lookup depends on this call having run.
		packageSetup(data, strInitSections, strInitList, strInitPrefs, strInitSessions, strInitSearches)
		Dim strSQL As String = ""

		'check for the recentReceiptKeys that were added to the params
		Dim strRecentReceiptKeys As String = wjUtils.OverrideBlank(parms("recentReceiptKeys"), "0")
		Dim requestReceipt As ASObject = New ASObject()

		' Set up the new receipt record
		Dim strOfficeName As String = ""
		Dim intFeeOfficeKey As Long
		Dim strOfficeID As String = ""
		Dim intFeeDeptKey As Long

		Dim rowCurrency As DataRow
		Dim intCurrencyCompanyKey As Long
		Dim strCheckDate As String
		' The company preference row's Culture column, or 1033 when it is null, sets how today's
		' date is formatted. Despite its name, strCheckDate then serves as the default DepositID.
		rowCurrency = adminData.GetPreferenceRow(companyKey)
		intCurrencyCompanyKey = wjUtils.OverrideNull(rowCurrency("Culture"), 1033)
		strCheckDate = wjUtils.ToLocalDate(Now.ToShortDateString, intCurrencyCompanyKey)

		' A deposit ID sent by the client replaces the date-based default, unless it is blank.
		If parms("currentDepositID") IsNot Nothing Then
			strCheckDate = wjUtils.OverrideBlank(parms("currentDepositID"), strCheckDate)
		End If

		Dim strAddMoreReceipts As String = wjUtils.OverrideBlank(parms("addMoreReceipts"), "0")
		' Increments only when the session's IncrementDepositID is 1 and addMoreReceipts is 0. For
		' example, with IncrementDepositID=1 and no addMoreReceipts sent, the fallback "0" makes
		' blnIncrement True, while addMoreReceipts="1" keeps the current ID.
		Dim blnIncrement As Boolean = wjUtils.OverrideBlank(data("init")("session")("receiptAddSession")("IncrementDepositID"), 0, "") = 1 And strAddMoreReceipts = 0
		' Get the next Deposit number
		If blnIncrement = True Then
			' Clears parameters left on the shared adminDB by earlier calls before this procedure
			' is called.
			adminDB.RemoveParameters(False)
			adminDB.AddParameter("@CompanyKey", companyKey, 0, 0)
			adminDB.AddParameter("@DepositID", strCheckDate, 0, 0)
			' The procedure is given the current ID and company, and its NextDepositID replaces
			' the ID.
			strCheckDate = adminDB.ExecuteDataRow("sptDepositGetNextID")("NextDepositID").ToString()
		End If


		' A fresh object replaces the one created at declaration, so only the fields set below
		' reach the client.
		requestReceipt = New ASObject()
		' CheckDate and PostingDate are always today with the time stripped by the short-date
		' round trip, separate from the deposit ID.
		requestReceipt("CheckDate") = CDate(Now.ToShortDateString())
		requestReceipt("PostingDate") = CDate(Now.ToShortDateString())
		requestReceipt("DepositID") = strCheckDate
		requestReceipt("CheckAmount") = 0
		requestReceipt("FeeAmount") = 0
		requestReceipt("OriginalAmount") = 0
		requestReceipt("OriginalOpen") = 0
		requestReceipt("AddMoreReceipts") = 0
		' Cash acct
		requestReceipt("CashAccountKey") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0, "")
		requestReceipt("CashAccountNumber") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultCashAccountNumber"), "")
		requestReceipt("CashAccountName") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultCashAccountName"), "")
		' UnappliedCash acct
		requestReceipt("PrepayAccountKey") = wjUtils.OverrideBlank(data("init")("prefs")("UnappliedCashAccountKey"), 0, "")
		requestReceipt("PrepayAccountNumber") = wjUtils.OverrideBlank(data("init")("prefs")("UnappliedCashAccountNumber"), "")
		requestReceipt("PrepayAccountName") = wjUtils.OverrideBlank(data("init")("prefs")("UnappliedCashAccountName"), "")
		' CCProcessor Accounts
		requestReceipt("CCProcessor") = wjUtils.OverrideBlank(data("init")("prefs")("CCProcessor"), 0, "")
		' PostOnSave comes from the saved session, not from preferences.
		requestReceipt("PostOnSave") = wjUtils.OverrideBlank(data("init")("session")("receiptAddSession")("PostOnSave"), 0, "")
		' Class
		If wjUtils.OverrideBlank(data("init")("prefs")("UseClass"), 0, "") = 1 Then
			requestReceipt("ClassKey") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultClassKey"), 0, "")
			requestReceipt("ClassID") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultClassID"), "")
			requestReceipt("ClassName") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultClassName"), "")
		End If
		' Every branch sets the description to "" and the rate to 1, and only CashCurrencyID
		' differs. It is the account's currency only when multi-currency is on, the default cash
		' account key is positive, the account row exists and its CurrencyID is non-empty;
		' otherwise it is DBNull.
		If wjUtils.OverrideBlank(data("init")("prefs")("MultiCurrency"), 0, "") = 1 Then
			' Multi-Currency is on

			If wjUtils.OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0, "") > 0 Then
				' The Default CashAccount Currency Type is set

				Dim rowAccount As DataRow = adminData.GetAccountRow(wjUtils.OverrideBlank(data("init")("prefs")("DefaultCashAccountKey"), 0, ""))

				If rowAccount IsNot Nothing Then

					If wjUtils.OverrideBlank(rowAccount("CurrencyID"), "").Length > 0 Then
						requestReceipt("CashCurrencyID") = rowAccount("CurrencyID")
						requestReceipt("CashCurrencyDescription") = ""
						requestReceipt("CashExchangeRate") = 1
					Else
						requestReceipt("CashCurrencyID") = DBNull.Value
						requestReceipt("CashCurrencyDescription") = ""
						requestReceipt("CashExchangeRate") = 1
					End If
				Else
					requestReceipt("CashCurrencyID") = DBNull.Value
					requestReceipt("CashCurrencyDescription") = ""
					requestReceipt("CashExchangeRate") = 1
				End If
			Else
				requestReceipt("CashCurrencyID") = DBNull.Value
				requestReceipt("CashCurrencyDescription") = ""
				requestReceipt("CashExchangeRate") = 1
			End If

		Else
			' Multi-Currency is off
			requestReceipt("CashCurrencyID") = DBNull.Value
			requestReceipt("CashCurrencyDescription") = ""
			requestReceipt("CashExchangeRate") = 1
		End If
		' GLCompany
		If wjUtils.OverrideBlank(data("init")("prefs")("UseGLCompany"), 0, "") = 1 Then
			' Needs both UseGLCompany = 1 and a positive default GL company key, or the receipt
			' keeps no GL company fields.
			If wjUtils.OverrideBlank(data("init")("prefs")("DefaultGLCompanyKey"), 0, "") > 0 Then
				requestReceipt("GLCompanyKey") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultGLCompanyKey"), 0, "")
				requestReceipt("GLCompanyID") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultGLCompanyID"), "")
				requestReceipt("GLCompanyName") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultGLCompanyName"), "")
				requestReceipt("GLCCurrencyID") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultGLCCurrencyID"), "")

				Dim rowGLCompany As DataRow = adminData.GetGLCompanyRow(wjUtils.OverrideBlank(data("init")("prefs")("DefaultGLCompanyKey"), 0, ""))
				' The GL company row's bank account overrides the preference cash account. Each
				' field falls back to the value already on the receipt when the row's column is
				' blank.
				requestReceipt("CashAccountKey") = wjUtils.OverrideBlank(rowGLCompany("BankAccountKey"), requestReceipt("CashAccountKey"))
				requestReceipt("CashAccountNumber") = wjUtils.OverrideBlank(rowGLCompany("AccountNumber"), requestReceipt("CashAccountNumber"))
				requestReceipt("CashAccountName") = wjUtils.OverrideBlank(rowGLCompany("AccountName"), requestReceipt("CashAccountName"))

				' The cash currency is replaced only when the GL company has a bank account, so
				' the multi-currency result above otherwise stands.
				If wjUtils.OverrideBlank(rowGLCompany("BankAccountKey"), 0, "") > 0 Then
					requestReceipt("CashCurrencyID") = wjUtils.OverrideBlank(rowGLCompany("CashCurrencyID"), "")
					requestReceipt("CashCurrencyDescription") = ""
					requestReceipt("CashExchangeRate") = 1
				End If
			End If
		End If
		' Check Method
		If wjUtils.OverrideBlank(data("init")("prefs")("CheckMethodKey"), 0, "") > 0 Then
			requestReceipt("CheckMethodKey") = wjUtils.OverrideBlank(data("init")("prefs")("CheckMethodKey"), 0, "")
			requestReceipt("CheckMethod") = wjUtils.OverrideBlank(data("init")("prefs")("CheckMethod"), "")
		End If

		'Fee info
		requestReceipt("CurrencyID") = DBNull.Value
		requestReceipt("CurrencyDescription") = ""
		requestReceipt("ExchangeRate") = 1
		requestReceipt("GLCExchangeRate") = 1
		requestReceipt("CashGLCExchangeRate") = 1

		requestReceipt("DefaultSalesAccountKey") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultSalesAccountKey"), 0, "")
		requestReceipt("DefaultSalesAccountNumber") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultSalesAccountNumber"), "")
		requestReceipt("DefaultSalesAccountName") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultSalesAccountName"), "")

		' Office
		intFeeOfficeKey = wjUtils.OverrideBlank(adminData.GetPreference(companyKey, "BankFeeDefaultOfficeKey"), 0, "")
		strOfficeID = adminData.GetOfficeID(intFeeOfficeKey)
		strOfficeName = adminData.GetOfficeName(intFeeOfficeKey)
		' A key of 0 still looks up an office ID and name, so these fields are filled whatever the
		' preference holds.
		requestReceipt("FeeOfficeKey") = wjUtils.OverrideBlank(intFeeOfficeKey, 0, "")
		requestReceipt("OfficeID") = strOfficeID
		requestReceipt("OfficeName") = strOfficeName

		' Department
		intFeeDeptKey = wjUtils.OverrideBlank(adminData.GetPreference(companyKey, "BankFeeDefaultDeptKey"), 0, "")
		requestReceipt("FeeDepartmentKey") = wjUtils.OverrideBlank(intFeeDeptKey, 0, "")
		requestReceipt("DepartmentName") = adminData.GetDepartmentName(intFeeDeptKey)


		data.Add("newReceipt", requestReceipt)

		' Set up the new Sale object
		Dim requestSale As ASObject = New ASObject()
		' The sale line starts on the default sales account, the same values copied onto the
		' receipt above.
		requestSale("GLAccountKey") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultSalesAccountKey"), 0, "")
		requestSale("AccountNumber") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultSalesAccountNumber"), "")
		requestSale("AccountName") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultSalesAccountName"), "")
		requestSale("Amount") = 0
		requestSale("SalesDescription") = DBNull.Value
		' Class
		If wjUtils.OverrideBlank(data("init")("prefs")("UseClass"), 0, "") = 1 Then
			requestSale("SalesClassKey") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultClassKey"), 0, "")
			requestSale("SalesClassID") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultClassID"), "")
			requestSale("SalesClassName") = wjUtils.OverrideBlank(data("init")("prefs")("DefaultClassName"), "")
		End If

		' When offices or departments are in use, the sale gets blank placeholders with key 0;
		' when they are off, those fields are absent altogether.
		If wjUtils.OverrideBlank(data("init")("prefs")("UseOffice"), 0, "") = 1 Then
			requestSale("OfficeKey") = 0
			requestSale("OfficeID") = DBNull.Value
			requestSale("OfficeName") = DBNull.Value
		End If

		If wjUtils.OverrideBlank(data("init")("prefs")("UseDepartment"), 0, "") = 1 Then
			requestSale("DepartmentKey") = 0
			requestSale("DepartmentName") = DBNull.Value
		End If
	
		' Target GL company, sales tax, invoice and prepay always start blank on a new sale.
		requestSale("TargetGLCompanyKey") = 0
		requestSale("TargetGLCompanyID") = DBNull.Value
		requestSale("TargetGLCompanyName") = DBNull.Value


		requestSale("SalesTaxKey") = 0
		requestSale("SalesTaxID") = DBNull.Value
		requestSale("SalesTaxName") = DBNull.Value
		requestSale("InvoiceKey") = DBNull.Value
		requestSale("Prepay") = DBNull.Value
		data.Add("newSale", requestSale)

		' Set up the new Prepayment object
		Dim requestPrepayment As ASObject = New ASObject()
		requestPrepayment("Amount") = 0
		data.Add("newPrePayment", requestPrepayment)

		' Created before the loop so each loaded list can be added to it.
		data.Add("lists", New ASObject())

		Dim strList As String
		' Expects parms to carry a "|"-separated list of names. For example,
		' "tCurrencyCompany|tOffice" gives two spInitLoad calls.
		Dim strLists() As String = parms("lists").ToString().Split("|")
		Dim intList As Integer
		For intList = 0 To strLists.Length - 1
			strList = strLists(intList)
			adminDB.RemoveParameters(False)
			adminDB.AddParameter("@List", strList, 0, 0)
			' Each list takes its own CheckTime_ parameter, so tOffice reads
			' parms("CheckTime_tOffice").
			adminDB.AddParameter("@CheckTime", wjUtils.DBValue(wjUtils.OverrideBlank(parms("CheckTime_" & strLists(intList)))), 0, 0)
			adminDB.AddParameter("@CompanyKey", companyKey, 0, 0)
			adminDB.AddParameter("@UserKey", userKey, 0, 0)
			Dim tblTemp As DataTable = adminDB.ExecuteDataTable("spInitLoad")
			' Lists that spInitLoad leaves unpopulated are left out of data("lists") entirely.
			If adminDB.Populated = True Then
				' tCurrencyCompany is packaged as a lookup list keyed on CurrencyID and labelled
				' by Description. Every other list is sent as its raw table.
				If strLists(intList) = "tCurrencyCompany" Then
					data("lists").Add(strLists(intList), WJAPP.Framework.LookupUtils.packageLookupList(tblTemp, "Description", "CurrencyID", "", "", "", False, False, 0, "All", "", "", False, 0, "Is Blank"))
				Else
					data("lists").Add(strLists(intList), tblTemp)
				End If
			End If
		Next


		' Get the user's recent reports
		data("recentRpts") = getRecentRptList(strRecentReceiptKeys)

		' Packs data and the rest of the shared state into the reply that the early returns above
		' would otherwise have sent.
		Return setResponse()
	End Function

#End Region

End Class
End Namespace
