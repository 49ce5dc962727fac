' Serves the currency exchange-rate admin screen for a remote client: each handler that takes a
' request returns early unless initRequest succeeds and checkAccess grants the "gl_currencyrates"
' right. loadCurrencyRates and getRates return rate tables filtered by currency, date range and GL
' company, with effective dates shifted from UTC into the user's time zone. updateRates and
' deleteRate save manual edits, and getRateFromFeed fetches one rate from an external HTTPS
' service and stores it for one GL company or for every GL company in the tenant. Each saved
' effective date first goes through getCommonEffectiveDate, which fixes the time of day and
' converts it to UTC. prepImport checks the fields of imported rate rows.
Imports System.Collections.Generic
Imports System.Text
Imports GALTEVIO.Framework
Imports MELVOTRO
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework.DataManager
Imports System.Web
Imports System.IO
Imports System.Xml

Namespace WJAPP.Modules.Admin
	Public Class CurrencyRateX
		Inherits RemoteObjectHandler
		Implements IValidation
		''' <summary>
		''' Its CheckValidationResult is installed by httpPostXML as the ServicePointManager
		''' certificate callback, which is process-wide, so it then applies to every outgoing HTTPS
		''' request in the application, not only the rate feed.
		''' </summary>
		Dim certPolicy As CertAllPolicy = New CertAllPolicy
		Private ReadOnly Property common As GALTEVIO.Framework.Functions
			Get
				Return f
			End Get
		End Property

		Public Function loadCurrencyRates(ByVal request As ASObject) As ASObject
			' Both guards return early, so nothing below runs when the request fails to initialise
			' or the user lacks the gl_currencyrates right; every other handler repeats the same
			' pair.
			If Not initRequest(request, True, False) Then Return response
			If Not checkAccess("", 0, "gl_currencyrates", True, False, False, "") Then Return setResponseAccessDenied()

			If Not loaded("loaded") Then
				packageSetup(data, "", "gl_currencyrates", "MultiCurrency,UseGLCompany,BlockCurrencyDailyRates,CurrencyID", "", "")
			End If

			Dim options As New ASObject
			Dim startDate As Date, endDate As Date
			Dim currencyID As String, SQL As String

			'default date range: first day of the current month to today
			startDate = New Date(Today.Year, Today.Month, 1)
			endDate = Today
			currencyID = ""

			' Lists the currencies linked to the company in tCurrencyCompany plus the company's
			' home currency from tPreference, so the home currency is offered even without a
			' tCurrencyCompany row.
			SQL = "select curr.CurrencyID, curr.Description " & vbCrLf
			SQL += "from   tCurrency curr (nolock) " & vbCrLf
			SQL += "where curr.CurrencyID in (select cc.CurrencyID " & vbCrLf
			SQL += "from tCurrencyCompany cc (nolock) " & vbCrLf
			SQL += "where cc.CompanyKey = @CompanyKey )  " & vbCrLf
			SQL += "or curr.CurrencyID = (select pref.CurrencyID from tPreference pref (nolock) " & vbCrLf
			SQL += "where pref.CompanyKey = @CompanyKey )  " & vbCrLf

			db.RemoveParameters(False)
			db.AddParameter("@CompanyKey", companyKey, 0, 0)
			dt = db.ExecuteDataTable(CommandType.Text, SQL)
			addTable(dt, "currency", "")	'for filter drop-down
			addTable(dt, "tocurrency", "")	'for currency to selection
			' The first currency returned becomes the default filter; with no rows, currencyID
			' stays "" and options gets no CurrencyID, yet the rate query below still runs with
			' the empty ID.
			If dt.Rows.Count > 0 Then
				currencyID = CStr(dt.Rows(0).Item("CurrencyID"))
				options.Add("CurrencyID", currencyID)
			End If

			' -1 stands for "All" GL companies; prepImport maps the text "all" to the same value,
			' and getRateFromFeed treats -1 as "every GL company".
			options.Add("GLCompanyKey", -1)
			options.Add("GLCompanyName", "All")
			options.Add("StartDate", startDate)
			options.Add("EndDate", endDate)

			data.Add("options", options)

			' The first page uses the default range, e.g. on 15 March it loads rates from 1 March
			' to 15 March.
			addTable(getRates(currencyID, startDate, endDate, -1), "rates", "")

			data.Add("multiCurrencyEnabled", common.multiCurrencyEnabled(companyKey))

			Return setResponse()
		End Function

		Public Function getRates(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response
			If Not checkAccess("", 0, "gl_currencyrates", True, False, False, "") Then Return setResponseAccessDenied()

			' Unpacks the client filters and hands them to the private overload of the same name,
			' which runs the query and the time-zone conversion.
			addTable(getRates(OverrideBlank(parms("CurrencyID")), CDate(OverrideBlank(parms("StartDate"))), CDate(OverrideBlank(parms("EndDate"))), OverrideBlank(parms("GLCompanyKey"), 0, "")), "rates", "")

			Return setResponse()
		End Function

		''' <summary>
		''' Reads the user's time zone from their session, runs sptCurrencyGetRates with the
		''' company, user, GL company, currency and date range, then rewrites each row's
		''' EffectiveDate in local time before copying the view to a new table; returns Nothing when
		''' no view comes back.
		''' </summary>
		Private Function getRates(ByVal currencyID As String, ByVal startDate As Date, ByVal endDate As Date, ByVal glCompanyKey As Long) As DataTable
			Dim dv As DataView, drv As DataRowView
			Dim userSession As New DBSession
			userSession.Load("user", userKey, False)
			Dim timeZoneIndex As Long = userSession.TimeZoneIndex
			db.RemoveParameters(False)

			db.AddParameter("@CompanyKey", companyKey, 0, 0)
			db.AddParameter("@UserKey", userKey, 0, 0)
			db.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
			db.AddParameter("@CurrencyID", currencyID, 0, 0)
			db.AddParameter("@StartDate", startDate, 0, 0)
			db.AddParameter("@EndDate", endDate, 0, 0)

			dv = db.ExecuteDataView("sptCurrencyGetRates")

			' Need to convert the datetime from utc to local time for each row
			If Not dv Is Nothing Then
				For Each drv In dv
					' Stored dates are UTC values made by getCommonEffectiveDate, so this turns
					' them back into the user's local midday on the intended day; writing through
					' the DataRowView changes the underlying row, and ToTable then copies the
					' converted values.
					drv("EffectiveDate") = common.ToLocalTime(CDate(drv("EffectiveDate")), CInt(timeZoneIndex), -1, #1/1/1900#)
				Next
				Return dv.ToTable()
			End If
			Return Nothing
		End Function

		Public Function getRateFromFeed(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response
			If Not checkAccess("", 0, "gl_currencyrates", True, False, False, "") Then Return setResponseAccessDenied()

			Dim FromCurrencyID As String = OverrideBlank(parms("CurrencyID"), "")
			Dim ToCurrencyID As String = OverrideBlank(parms("ToCurrencyID"), "")
			Dim GLCompanyKey As Long = OverrideBlank(parms("GLCompanyKey"), 0, "")
			' RateDate falls back to the current date and time; the raw value goes into the feed
			' query and the duplicate lookups, while effectiveDate below is the normalised value
			' that gets stored.
			Dim RateDate As Date = OverrideBlank(parms("RateDate"), Now, "")

			Dim filter As String = ""
			Dim message As String = ""

			'get common effective date for all companies
			Dim userSession As New DBSession
			userSession.Load("user", userKey, False)
			Dim timeZoneIndex As Long = userSession.TimeZoneIndex
			Dim effectiveDate As Date = RateDate
			effectiveDate = getCommonEffectiveDate(effectiveDate)

			' The company's home currency is the target whenever the client sends no ToCurrencyID.
			Dim companyCurrencyID As String = common.GetPreference(companyKey, "CurrencyID")

			Dim sURL As String
			Dim endpoint As String = ""
			If ToCurrencyID.Length > 0 Then
				sURL = "FromCurrency=" + FromCurrencyID + "&ToCurrency=" + ToCurrencyID + "&EffectiveDate=" + RateDate.ToShortDateString
			Else
				sURL = "FromCurrency=" + FromCurrencyID + "&ToCurrency=" + companyCurrencyID + "&EffectiveDate=" + RateDate.ToShortDateString
			End If
			endpoint = "https://admin.rates-service.example/services/ExchangeRates.aspx"
			' The whole query string is passed through EncryptQS before being appended to the
			' endpoint, so only the endpoint path is sent in readable form.
			sURL = EncryptQS(sURL)

			Dim newSourceURL As String = endpoint + "?" + sURL
			' Sends an empty body with a 180000 ms (three minute) timeout; on any failure
			' httpPostXML records an error and returns "", which the next two checks turn into an
			' early response.
			Dim rates As String = httpPostXML(newSourceURL, , 180000)

			If errorsExist Then Return setResponse()
			If rates.Length = 0 Then Return setResponse()
			' The service reports problems as text containing "**"; that whole text is passed back
			' to the client as a row error and nothing is saved.
			If rates.Contains("**") Then	'error message
				appendError(rates, "row", "", "")
				Return setResponse()
			End If

			Dim objRates As Array
			' Records are split on "|" and fields on "*"; only the first record is used and its
			' second field is the rate, e.g. "A*1.2500|B*0.8" gives 1.25.
			objRates = rates.Split("|")
			If objRates.Length = 0 Then Return setResponse()
			Dim objRate As Array
			objRate = objRates(0).Split("*")
			If objRate.Length < 2 Then Return setResponse()
			Dim newSourceRate As Double = objRate(1)

			' if global company specified, save rate for this company only
			Dim oldRate As Decimal
			' Any key other than -1 saves for that one company; a key of 0 also takes this path,
			' but then the row filter below is skipped, so any rate for the currency on that day
			' counts as existing.
			If GLCompanyKey <> -1 Then
				db.RemoveParameters(False)
				db.AddParameter("@CompanyKey", companyKey, 0, 0)
				db.AddParameter("@UserKey", 0, 0, 0)
				db.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
				db.AddParameter("@CurrencyID", FromCurrencyID, 0, 0)
				' RateDate is passed as both ends of the range so the lookup covers only the
				' requested day.
				db.AddParameter("@StartDate", RateDate, 0, 0)
				db.AddParameter("@EndDate", RateDate, 0, 0)

				Dim dv As DataView
				dv = db.ExecuteDataView("sptCurrencyGetRates")

				' Check if rate for selected effective date exists
				If db.Populated Then
					If GLCompanyKey > 0 Then
						filter = "ToCurrencyID = '" & ToCurrencyID.Replace("'", "''") & "' AND GLCompanyKey = " & GLCompanyKey
						dv.RowFilter = filter
					End If

					' An existing rate for the day stops this branch with a warning, so the feed
					' does not replace a rate that is already there.
					If dv.Count > 0 Then
						appendWarning("An exchange rate already exists for this GL Company and Currency", "", 0, "")
						Return setResponse()
					End If
				End If

				db.RemoveParameters(False)
				db.AddParameter("@CurrencyRateKey", 0, 0, 0)
				db.AddParameter("@CompanyKey", companyKey, 0, 0)
				db.AddParameter("@GLCompanyKey", GLCompanyKey, 0, 0)
				db.AddParameter("@EffectiveDate", effectiveDate, 0, 0)
				db.AddParameter("@ExchangeRate", newSourceRate, 0, 0)
				db.AddParameter("@CurrencyID", FromCurrencyID, 0, 0)
				If ToCurrencyID.Length > 0 Then
					db.AddParameter("@ToCurrencyID", ToCurrencyID, 0, 0)
				End If
				db.ExecNonQuery("sptCurrencyRateUpdate")
				' The log call sits in a Try with an empty Catch so that a logging failure cannot
				' turn a completed save into an error response.
				Try
					common.LogEvent(userKey,
									"Currency",
									0,
									"Update Currency Rate",
									0,
									"Exchange Rate from " & FromCurrencyID & " to " & ToCurrencyID & " updated from " & oldRate.ToString() & " to " & newSourceRate & " for GL Company " & OverrideBlank(GLCompanyKey, 0, "") & " on " & effectiveDate.ToShortDateString,
									"",
									"",
									0)
				Catch ex As Exception
				End Try
			Else
				' Check if rate for the selected date for GL company is blank and currency exists
				db.RemoveParameters(False)
				' For "All", first checks the company-level rate (GLCompanyKey null) for the day;
				' the nested CONVERT with style 101 drops the time part of the stored
				' EffectiveDate before comparing.
				db.AddParameter("@CompanyKey", companyKey, 0, 0)
				db.AddParameter("@RateDate", effectiveDate, 0, 0)
				db.AddParameter("@CurrencyID", FromCurrencyID, 0, 0)
				Dim sql As String = "Select ExchangeRate"
				sql += " from tCurrencyRate (nolock)"
				sql += " where CompanyKey =  @CompanyKey"
				sql += " and CONVERT(smalldatetime, CONVERT(varchar(10), EffectiveDate, 101), 101) = @RateDate"
				sql += " and GLCompanyKey is null"
				sql += " and CurrencyID = @CurrencyID"
				oldRate = db.ExecScalar(CommandType.Text, sql)
				' A positive existing rate only adds a warning; otherwise a company-level row is
				' written with GLCompanyKey 0. In both cases the per-GL-company loop below still
				' runs.
				If OverrideBlank(oldRate, 0, "") > 0 Then
					message = "An exchange rate already exists for GL Company Is Blank and Currency " + ToCurrencyID
					appendWarning(message, "", 0, "")
				Else
					' Add new exchange rate
					db.RemoveParameters(False)
					db.AddParameter("@CurrencyRateKey", 0, 0, 0)
					db.AddParameter("@CompanyKey", companyKey, 0, 0)
					db.AddParameter("@GLCompanyKey", 0, 0, 0)
					db.AddParameter("@EffectiveDate", effectiveDate, 0, 0)
					db.AddParameter("@ExchangeRate", newSourceRate, 0, 0)
					db.AddParameter("@CurrencyID", FromCurrencyID, 0, 0)
					If ToCurrencyID.Length > 0 Then
						db.AddParameter("@ToCurrencyID", ToCurrencyID, 0, 0)
					End If
					db.ExecNonQuery("sptCurrencyRateUpdate")
					Try
						common.LogEvent(userKey,
										"Currency",
										0,
										"Update Currency Rate",
										0,
										"Exchange Rate from " & FromCurrencyID & " to " & ToCurrencyID & " updated from " & oldRate.ToString() & " to " & newSourceRate & " for GL Company " & OverrideBlank(GLCompanyKey, 0, "") & " on " & effectiveDate.ToShortDateString,
										"",
										"",
										0)
					Catch ex As Exception
					End Try
				End If

				' get the list of GL companies in this tenant
				db.RemoveParameters(False)
				' Passing -1 as the GL company key asks sptGLCompanyGetList for the tenant's GL
				' companies, and each one gets its own duplicate check and insert below.
				db.AddParameter("@CompanyKey", companyKey, 0, 0)
				db.AddParameter("@UserKey", userKey, 0, 0)
				db.AddParameter("@GLCompanyKey", -1, 0, 0)
				Dim glDT As DataTable = db.ExecuteDataTable(CommandType.StoredProcedure, "sptGLCompanyGetList")
				Dim dv2 As DataView
				For i As Integer = 0 To glDT.Rows.Count - 1 'for each GL company in the tenant
					message = ""

					db.RemoveParameters(False)
					db.AddParameter("@CompanyKey", companyKey, 0, 0)
					db.AddParameter("@UserKey", 0, 0, 0)
					db.AddParameter("@GLCompanyKey", DBValue(glDT.Rows(i).Item("GLCompanyKey"), 0), 0, 0)
					db.AddParameter("@CurrencyID", FromCurrencyID, 0, 0)
					db.AddParameter("@StartDate", RateDate, 0, 0)
					db.AddParameter("@EndDate", RateDate, 0, 0)
					dv2 = db.ExecuteDataView("sptCurrencyGetRates")

					' Check if rate for selected effective date exists
					If db.Populated Then
						' Without a ToCurrencyID no filter is set, so any row returned for this
						' company's currency and day counts as existing.
						If ToCurrencyID.Length > 0 Then
							dv2.RowFilter = "ToCurrencyID = '" & ToCurrencyID.Replace("'", "''") & "' AND GLCompanyKey = " & DBValue(glDT.Rows(i).Item("GLCompanyKey"), 0)
						End If
						If dv2.Count > 0 Then
							message = "An exchange rate already exists for GL Company " & DBValue(glDT.Rows(i).Item("GLCompanyName")) & " and Currency " & ToCurrencyID
							' Keeps the existing rate of the company that was skipped.
							oldRate = DBValue(dv2(0)("ExchangeRate"))
							appendWarning(message, "", 0, "")
						End If
					End If

					If message = "" Then
						' Add new exchange rate
						db.RemoveParameters(False)
						db.AddParameter("@CurrencyRateKey", 0, 0, 0)
						db.AddParameter("@CompanyKey", companyKey, 0, 0)
						db.AddParameter("@GLCompanyKey", DBValue(glDT.Rows(i).Item("GLCompanyKey"), 0), 0, 0)
						db.AddParameter("@EffectiveDate", effectiveDate, 0, 0)
						db.AddParameter("@ExchangeRate", newSourceRate, 0, 0)
						db.AddParameter("@CurrencyID", FromCurrencyID, 0, 0)
						If ToCurrencyID.Length > 0 Then
							db.AddParameter("@ToCurrencyID", ToCurrencyID, 0, 0)
						End If
						db.ExecNonQuery("sptCurrencyRateUpdate")
						Try
							common.LogEvent(userKey,
											"Currency",
											0,
											"Update Currency Rate",
											0,
											"Exchange Rate from " & FromCurrencyID & " to " & ToCurrencyID & " updated from " & oldRate.ToString() & " to " & newSourceRate & " for GL Company " & DBValue(glDT.Rows(i).Item("GLCompanyName")) & " on " & effectiveDate.ToShortDateString,
											"",
											"",
											0)
						Catch ex As Exception
						End Try
					End If
				Next i
			End If 'all gl company


			Return setResponse()
		End Function

		''' <summary>
		''' Sends the client's "rates" rows, keyed by CurrencyRateKey, through updateDM, with
		''' updateRate passed for both the insert and the update callback and deleteRate for
		''' removals; the key map it returns goes back in the response.
		''' </summary>
		Public Function updateRates(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response
			If Not checkAccess("", 0, "gl_currencyrates", True, False, False, "") Then Return setResponseAccessDenied()

			response("keyMap") = updateDM(parms("rates"), "rates", "CurrencyRateKey", New UpdateMethodCall(AddressOf updateRate), New UpdateMethodCall(AddressOf updateRate), New DeleteMethodCall(AddressOf deleteRate))
			Return setResponse()
		End Function

		''' <summary>
		''' Normalises the effective date, reads the rate currently in force so the log can show old
		''' and new values, then saves through sptCurrencyRateUpdate; the procedure's return value
		''' is both the function result and the response's CurrencyRateKey.
		''' </summary>
		Private Function updateRate(ByVal item As ASObject) As Long
			Dim currencyID As String = OverrideBlank(item("CurrencyID"))
			Dim currencyRateKey As Long = OverrideBlank(item("CurrencyRateKey"), 0)
			Dim exchangeRate As Double = OverrideBlank(item("ExchangeRate"), 1, "", 7)
			Dim GLCompanyKey As Long = OverrideBlank(item("GLCompanyKey"), 0)
			Dim effectiveDate As Date = OverrideBlank(item("EffectiveDate"), Today)
			Dim toCurrencyID As String = OverrideBlank(item("ToCurrencyID"))
			effectiveDate = getCommonEffectiveDate(effectiveDate)
			' Must run before the save; called afterwards it would read the newly written rate and
			' the log would show the same value twice.
			Dim rate As Double = getRate(companyKey, GLCompanyKey, currencyID, toCurrencyID, effectiveDate)

			db.RemoveParameters()
			db.AddParameter("@CurrencyRateKey", currencyRateKey, SqlDbType.Int)
			db.AddParameter("@CompanyKey", companyKey, SqlDbType.Int)
			db.AddParameter("@GLCompanyKey", DBValue(GLCompanyKey), SqlDbType.Int)
			db.AddParameter("@EffectiveDate", effectiveDate, SqlDbType.SmallDateTime)
			db.AddParameter("@ExchangeRate", exchangeRate, SqlDbType.Decimal)
			db.AddParameter("@CurrencyID", currencyID)
			db.AddParameter("@ToCurrencyID", toCurrencyID)
			db.ExecNonQuery("sptCurrencyRateUpdate")

			' A negative return value from the procedure is reported as a row error against the
			' item's CurrencyRateKey.
			If db.ReturnValue < 0 Then appendError(db.ReturnValue.ToString(), "row", item("CurrencyRateKey"), "adminClass")
			Try
				common.LogEvent(userKey,
								"Currency",
								Nothing,
								"Update Currency Rate",
								Nothing,
								"Exchange Rate from " & currencyID & " to " & toCurrencyID & " updated from " & rate.ToString() & " to " & exchangeRate & " for GL Company " & OverrideBlank(GLCompanyKey, 0) & " on " & effectiveDate.ToShortDateString,
								Nothing,
								Nothing,
								Nothing)
			Catch ex As Exception
			End Try
			response("CurrencyRateKey") = db.ReturnValue
			Return db.ReturnValue

		End Function

		''' <summary>
		''' Keeps only the calendar date, fixes the time at 12:00 (13:00 when the time-zone index is
		''' 290) and converts that local time to UTC with the user's time zone. E.g. 3 June 09:45
		''' becomes 3 June 12:00 local, then its UTC equivalent. A midday time leaves room for the
		''' UTC shift without changing the date for offsets under twelve hours.
		''' </summary>
		Private Function getCommonEffectiveDate(ByVal effectiveDate As Date) As Date
			' if timezone is eastern time we need to set effective date to 1pm
			Dim userSession As New DBSession
			userSession.Load("user", userKey, False)
			Dim timeZoneIndex As Long = userSession.TimeZoneIndex
			' my fix for daylight saving time is to just handle eastern daylight by setting the time to 1pm for utc
			If timeZoneIndex <> 290 Then	'set time to 12 for all time zones, excluding the Eastern time zone
				effectiveDate = New Date(effectiveDate.Year, effectiveDate.Month, effectiveDate.Day, 12, 0, 0)
			Else							'Eastern time
				effectiveDate = New Date(effectiveDate.Year, effectiveDate.Month, effectiveDate.Day, 13, 0, 0)
			End If
			effectiveDate = common.ToUTCTime(effectiveDate, CInt(timeZoneIndex))
			Return effectiveDate
		End Function

		''' <summary>
		''' Returns the company's full rate list from sptCurrencyGetRateList under "list", with no
		''' currency, date or GL company filter.
		''' </summary>
		Public Function getAllRates(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response
			If Not checkAccess("", 0, "gl_currencyrates", True, False, False, "") Then Return setResponseAccessDenied()

			db.RemoveParameters(False)
			db.AddParameter("@CompanyKey", companyKey, 0, 0)
			addTable(db.ExecuteDataTable("sptCurrencyGetRateList"), "list", "")

			Return setResponse()
		End Function

		''' <summary>
		''' Reads the row before deleting it, because the log message needs its currencies, rate, GL
		''' company and date after the row is gone; as in the other handlers, a logging failure is
		''' caught and ignored.
		''' </summary>
		Private Sub deleteRate(ByVal item As ASObject)
			Dim currencyRateKey As Long = OverrideBlank(item("CurrencyRateKey"), 0, "")
			Dim SQL As String
			Dim rateRow As DataRow

			db.RemoveParameters(False)
			db.AddParameter("@currencyRateKey", currencyRateKey, 0, 0)

			SQL = "SELECT * from tCurrencyRate WHERE CurrencyRateKey = @currencyRateKey"

			rateRow = db.ExecuteDataRow(CommandType.Text, SQL)

			db.RemoveParameters(False)
			db.AddParameter("@CurrencyRateKey", currencyRateKey, 0, 0)
			db.ExecNonQuery("sptCurrencyRateDelete")
			Try
				common.LogEvent(userKey,
								"Currency",
								0,
								"Update Currency Rate",
								0,
								"Exchange Rate from " & OverrideBlank(rateRow("CurrencyID")) & " to " & OverrideBlank(rateRow("ToCurrencyID")) & " updated from " & OverrideBlank(rateRow("ExchangeRate"), 0, "").ToString & " to nothing for GL Company " & OverrideBlank(rateRow("GlCompanyKey"), 0, "") & " on " & Date.Parse(OverrideBlank(rateRow("EffectiveDate"))).ToShortDateString,
								"",
								"",
								0)
			Catch ex As Exception
			End Try

		End Sub

		''' <summary>
		''' Sends postData as a UTF-8 body using postType (POST by default) and returns the whole
		''' response read as UTF-8. Any exception adds a row error and returns "", which callers
		''' check through errorsExist or an empty result. Finally closes the reader, stream and
		''' response on every exit.
		''' </summary>
		Public Function httpPostXML(ByVal endPoint As String, Optional ByVal postData As String = "", Optional ByVal timeout As Long = 180000, Optional ByVal postType As String = "POST") As String
			Dim postVars As New System.Collections.Specialized.NameValueCollection
			Dim postEncoding As New System.Text.UTF8Encoding
			Dim httpWReq As System.Net.HttpWebRequest
			Dim postByteArray() As Byte
			Dim postStream As IO.Stream
			Dim postReader As IO.StreamReader
			Dim sReturned As String
			Dim httpWResp As System.Net.WebResponse = Nothing

			Try
				' Avoid SSL/TLS/security errors
				System.Net.ServicePointManager.ServerCertificateValidationCallback = AddressOf certPolicy.CheckValidationResult
				' Sets TLS 1.2 as the only protocol for the process's outgoing connections before
				' the request is created.
				System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
				httpWReq = CType(System.Net.WebRequest.Create(endPoint), System.Net.HttpWebRequest)
				postByteArray = postEncoding.GetBytes(postData)
				httpWReq.ContentType = "application/x-www-form-urlencoded|application/xml"
				httpWReq.ContentLength = postByteArray.Length
				httpWReq.Method = postType
				httpWReq.Timeout = CInt(timeout)
				' The request stream is opened and written even when postData is empty;
				' ContentLength is then 0.
				postStream = httpWReq.GetRequestStream()
				postStream.Write(postByteArray, 0, postByteArray.Length)
				postStream.Close()
				httpWResp = httpWReq.GetResponse
				postStream = httpWResp.GetResponseStream()
				postReader = New IO.StreamReader(postStream, System.Text.Encoding.UTF8)
				sReturned = postReader.ReadToEnd()
				postStream.Close()
				postReader.Close()
				httpWReq = Nothing
				postStream = Nothing
				postReader = Nothing
				Return sReturned.ToString
			Catch ex As Exception
				appendError("An error occurred while getting the exchange rate. Error = " & ex.Message, "row", "", "")
				Return ""
			Finally
				If postReader IsNot Nothing Then postReader.Close()
				If postStream IsNot Nothing Then postStream.Close()
				If httpWResp IsNot Nothing Then httpWResp.Close()
			End Try

		End Function

		''' <summary>
		''' Accepts a server certificate only when the SslPolicyErrors value passed in is None; any
		''' name, chain or availability error rejects it.
		''' </summary>
		Public Class CertAllPolicy
			Public Function CheckValidationResult(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
				Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
			End Function
		End Class

		''' <summary>
		''' Saves the BlockCurrencyDailyRates flag in tPreference and logs the change. The previous
		''' value is taken as the opposite of the new one, e.g. new 1 gives old 0, so
		''' formatCheckBoxMessage returns " was Checked"; new 0 gives " was UnChecked".
		''' </summary>
		Public Function changeCurrencyDailyRates(ByVal request As ASObject) As ASObject
			If Not initRequest(request, True, False) Then Return response
			If Not checkAccess("", 0, "gl_currencyrates", True, False, False, "") Then Return setResponseAccessDenied()
			Dim blockCurrencyDailyRates As Integer = OverrideBlank(parms("BlockCurrencyDailyRates"))

			db.RemoveParameters(False)
			db.AddParameter("@blockCurrencyDailyRates", blockCurrencyDailyRates, 0, 0)
			db.AddParameter("@companyKey", companyKey, 0, 0)

			Dim SQL = "update tPreference set BlockCurrencyDailyRates = @blockCurrencyDailyRates where CompanyKey = @companyKey"
			db.ExecNonQuery(CommandType.Text, SQL, True)

			Dim msg = ""
			Dim flagss As Integer
			If blockCurrencyDailyRates = 0 Then
				flagss = 1
			Else
				flagss = 0
			End If
			msg = "Block Download of Daily Exchange Rates" & formatCheckBoxMessage(flagss, blockCurrencyDailyRates)

			common.LogEvent(companyKey, userKey, "System Setup", 0, "Change", 0, msg, "", "", 0)

			Return setResponse()

		End Function

		''' <summary>
		''' Reports a drop from old to new as unchecked and anything else as checked; both arguments
		''' are ByRef but are only read.
		''' </summary>
		Private Function formatCheckBoxMessage(ByRef oldVal As Integer, ByRef newVal As Integer) As String
			If OverrideBlank(oldVal, 0, "") > OverrideBlank(newVal, 0, "") Then
				Return " was UnChecked"
			Else
				Return " was Checked"
			End If
		End Function

		Private Function getRate(lCompanyKey As Long, glCompanyKey As Long, currencyID As String, toCurrencyID As String, asOfDate As Date)
			db.RemoveParameters(False)
			db.AddParameter("@CompanyKey", companyKey, 0, 0)
			db.AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
			db.AddParameter("@CurrencyID", currencyID, 0, 0)
			db.AddParameter("@ToCurrencyID", toCurrencyID, 0, 0)
			db.AddParameter("@AsOfDate", asOfDate, 0, 0)
			Dim param As New SqlClient.SqlParameter("@ExchangeRate", 1)
			param.SqlDbType = SqlDbType.Decimal
			param.Precision = 24
			param.Scale = 7
			param.Direction = ParameterDirection.Output
			db.Parameters.Add(param)
			Dim param2 As New SqlClient.SqlParameter("@RateHistory", 1)
			param2.SqlDbType = SqlDbType.Int
			param2.Direction = ParameterDirection.Output
			db.Parameters.Add(param2)
			db.ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRateToCurrency", True)
			Dim rate As Double = db.GetParameterValue("@ExchangeRate")
			Return rate
		End Function

		''' <summary>
		''' Checks each import row: Currency at most 10 characters, a valid EffectiveDate and a
		''' numeric ExchangeRate. The GL company text "all" maps to -1 and any other text is
		''' resolved through ValidGLCompany; a currency counts as valid only when validCurrency
		''' returns 1. The row passes only if no row errors were recorded.
		''' </summary>
		Public Function prepImport(ByRef validation As Validation) As Boolean Implements IValidation.prepImport
			With validation
				.validLength("Currency", 10)
				.validDate("EffectiveDate")
				.validNumber("ExchangeRate", True, True, 0, False)
				Dim glco As String = .getFieldValue("GLCompanyKey")
				If glco.ToLower() = "all" Then
					.setEntityKey("GLCompanyKey", -1, False, "")
				Else
					Dim glck As Long = common.ValidGLCompany(.companyKey, glco, -1)
					.setEntityKey("GLCompanyKey", glck, False, "")
				End If
				Dim currencyID As String = .getFieldValue("CurrencyID")
				Dim result As Long = common.validCurrency(.companyKey, currencyID)
				If result <> 1 Then .addRowError("The value '" & currencyID & "' in field Currency is not valid")
			End With
			Return Not validation.rowErrorsExist
		End Function
		''' <summary>
		''' Adds no checks of its own and only reports row errors already recorded, such as those
		''' from prepImport.
		''' </summary>
		Public Function validateData(ByRef validation As Validation) As Boolean Implements IValidation.validateData
			With validation
			End With
			Return Not validation.rowErrorsExist
		End Function

	End Class
End Namespace
