' Manages a company's currency exchange rates. It checks imported rate rows and lists stored rates
' with their dates shifted into the user's time zone. It also looks up the rate for a date, and
' when the lookup's RateHistory exceeds 1 and the preferences allow it, it pulls a rate from a
' remote feed, stores it and queries again. Grid edits are saved through updateRate, and the new
' keys it collects are returned as keyMap. Every database step clears the parameter list before
' adding its own, because the feed call replaces that list halfway through a rate lookup.
#region " Imports "
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine

#End Region

Namespace Admin

	Public Class CurrencyRates : Inherits TransactionEntryBase : Implements IValidation

#Region " Class Member Declarations "
		''' <summary>
		''' Pairs client-side negative CurrencyRateKey values with the keys that
		''' sptCurrencyRateUpdate returns. updateRate fills it and updateData sends it back as
		''' keyMap. It lives for the whole instance, so pairs from earlier rows stay in it.
		''' </summary>
		Dim newKeys As New KeyMap
		Dim f As New Functions
#End Region

		''' <summary>
		''' Normalizes one import row. GLCompanyKey is resolved through ValidGLCompany, and
		''' CurrencyID is uppercased, so "usd" is stored as "USD". When validCurrency returns zero
		''' or less, a row error is added and the field keeps its original text. The result is true
		''' only if no row error was recorded, including any from validDate.
		''' </summary>
		Public Function prepImport(ByRef validation As GALTEVIO.Framework.Validation) As Boolean Implements GALTEVIO.Framework.IValidation.prepImport
			Dim f As New GALTEVIO.Framework.Functions
			With validation
				.setEntityKey("GLCompanyKey", f.ValidGLCompany(.companyKey, .getFieldValue("GLCompanyKey")))

				Dim currencyID As String = UCase(.getFieldValue("CurrencyID"))
				If f.validCurrency(.companyKey, currencyID) <= 0 Then
					.addRowError("Invalid currency or a bank account in that currency is required.")
				Else
					.setFieldValue("CurrencyID", currencyID)
				End If

				.validDate("EffectiveDate")

				Dim exchangeRate As Double = .getFieldValue("ExchangeRate")
				' A rate of 0 or below, for example -2, is replaced with 1 rather than reported as
				' an error.
				If exchangeRate <= 0.0 Then .setFieldValue("ExchangeRate", 1)
			End With
			Return Not validation.rowErrorsExist
		End Function

		''' <summary>
		''' Checks only that the three fields are present. The content checks are in prepImport.
		''' </summary>
		Public Function validateData(ByRef validation As GALTEVIO.Framework.Validation) As Boolean  Implements GALTEVIO.Framework.IValidation.validateData
			With validation
				.required("EffectiveDate")
				.required("ExchangeRate")
				.required("CurrencyID")
			End With
			Return Not validation.rowErrorsExist
		End Function

		Public Overrides Function getData(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")
			Dim GLCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"),-1)
			' When CurrencyID is blank, an empty response is returned without running the query. A
			' blank GLCompanyKey is passed on as -1.
			If currencyID.Length = 0 Then Return setResponse
			Dim dbs As New GALTEVIO.Framework.DBSession
			dbs.Load("user", userKey)
			' The user's time zone is needed because stored EffectiveDate values are converted for
			' display below.
			Dim enteredTimeZone As Long = dbs.TimeZoneIndex

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", userKey)
			d.AddParameter("@GLCompanyKey", GLCompanyKey)
			d.AddParameter("@CurrencyID", currencyID)
			d.AddParameter("@StartDate", u.OverrideBlank(parms("StartDate"), ""))
			d.AddParameter("@EndDate", u.OverrideBlank(parms("EndDate"), ""))
			Dim dv As DataView = d.ExecuteDataView("sptCurrencyGetRates")
			If Not dv Is Nothing Then
				For Each dvRow As DataRowView In dv
					' Each row is rewritten in place before ToTable, so the table sent to the
					' client holds local times.
					dvRow("EffectiveDate") = f.ToLocalTime(dvRow("EffectiveDate"), CInt(enteredTimeZone))
				Next
				addTable(dv.ToTable)
			End If

			Return setResponse()
		End Function

		''' <summary>
		''' Runs sptCurrencyGetRate with two output parameters. ExchangeRate is decimal(24,7) seeded
		''' with 1, and RateHistory is an int. The feed is tried when RateHistory is above 1 and
		''' BlockCurrencyDailyRates is 0 or missing. Both outputs are returned in data.
		''' </summary>
		Public Function getRate(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")
			Dim GLCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0)
			Dim asOfDate As Date = u.OverrideBlank(parms("AsOfDate"), "")

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@GLCompanyKey", GLCompanyKey)
			d.AddParameter("@CurrencyID", currencyID)
			d.AddParameter("@AsOfDate", asOfDate)

			' Precision 24 and scale 7 match the decimal that sptCurrencyRateUpdate is given, so
			' stored rates come back without losing digits.
			Dim prmRate As New SqlClient.SqlParameter("@ExchangeRate", 1)
			prmRate.SqlDbType = SqlDbType.Decimal
			prmRate.Precision = 24
			prmRate.Scale = 7
			prmRate.Direction = ParameterDirection.Output
			d.Parameters.Add(prmRate)

			Dim prmRateHistory As New SqlClient.SqlParameter("@RateHistory", 1)
			prmRateHistory.SqlDbType = SqlDbType.Int
			prmRateHistory.Direction = ParameterDirection.Output
			d.Parameters.Add(prmRateHistory)

			d.ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRate")
			Dim rate As Double = d.GetParameterValue("@ExchangeRate")
			Dim rateHistory As Integer = d.GetParameterValue("@RateHistory")

			'Get setting for blocking the daily rate feed
			Dim blockRateFromFeed As Long = 0
			Dim prefs As DataRow = f.GetPreferenceRow(companyKey)
			' With no preference row, blockRateFromFeed stays 0 and the feed is not blocked.
			If Not prefs Is Nothing Then blockRateFromFeed = u.OverrideNull(prefs("BlockCurrencyDailyRates"), 0)

			' Example: RateHistory 2 with BlockCurrencyDailyRates null gives blockRateFromFeed 0,
			' so the feed is called. With RateHistory 1, or the block flag at 1, the first result
			' stands.
			If rateHistory > 1 And blockRateFromFeed = 0 Then				
				getRateFromFeed(companyKey, GLCompanyKey, currencyID, asOfDate)

				' The parameters must be rebuilt because getRateFromFeed cleared them and filled
				' in its own for the insert.
				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@GLCompanyKey", GLCompanyKey)
				d.AddParameter("@CurrencyID", currencyID)
				d.AddParameter("@AsOfDate", asOfDate)

				prmRate = New SqlClient.SqlParameter("@ExchangeRate", 1)
				prmRate.SqlDbType = SqlDbType.Decimal
				prmRate.Precision = 24
				prmRate.Scale = 7
				prmRate.Direction = ParameterDirection.Output
				d.Parameters.Add(prmRate)

				prmRateHistory = New SqlClient.SqlParameter("@RateHistory", 1)
				prmRateHistory.SqlDbType = SqlDbType.Int
				prmRateHistory.Direction = ParameterDirection.Output
				d.Parameters.Add(prmRateHistory)

				d.ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRate")
				rate = d.GetParameterValue("@ExchangeRate")
				rateHistory = d.GetParameterValue("@RateHistory")
			End If

			data.Add("ExchangeRate", rate)
			data.Add("RateHistory", rateHistory)
			Return setResponse()
		End Function

		''' <summary>
		''' Server-side form of the lookup, used by getProjectRate. It follows the same query, feed
		''' and re-query steps, writes RateHistory through the ByRef argument and returns the final
		''' rate. The starting 1.0 is overwritten by the output parameter.
		''' </summary>
		Public Function getRate(ByVal lCompanyKey As Long, ByVal glCompanyKey As Long, ByVal currencyID As String, ByVal asOfDate As Date, ByRef rateHistory As Integer) As Double
			Dim rate As Double = 1.0

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", lCompanyKey)
			d.AddParameter("@GLCompanyKey", glCompanyKey)
			d.AddParameter("@CurrencyID", currencyID)
			d.AddParameter("@AsOfDate", asOfDate)

			Dim prmRate As New SqlClient.SqlParameter("@ExchangeRate", 1)
			prmRate.SqlDbType = SqlDbType.Decimal
			prmRate.Precision = 24
			prmRate.Scale = 7
			prmRate.Direction = ParameterDirection.Output
			d.Parameters.Add(prmRate)

			Dim prmRateHistory As New SqlClient.SqlParameter("@RateHistory", 1)
			prmRateHistory.SqlDbType = SqlDbType.Int
			prmRateHistory.Direction = ParameterDirection.Output
			d.Parameters.Add(prmRateHistory)

			d.ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRate")
			rate = d.GetParameterValue("@ExchangeRate")
			rateHistory = d.GetParameterValue("@RateHistory")

			'Get setting for blocking the daily rate feed
			Dim blockRateFromFeed As Long = 0
			' The preference row comes from the company key passed in, not from the request's
			' company.
			Dim data As DataRow = f.GetPreferenceRow(lCompanyKey)
			If Not data Is Nothing Then blockRateFromFeed = u.OverrideNull(data("BlockCurrencyDailyRates"), 0)

			If rateHistory > 1 And blockRateFromFeed = 0 Then
				getRateFromFeed(lCompanyKey, glCompanyKey, currencyID, asOfDate)

				d.RemoveParameters()
				d.AddParameter("@CompanyKey", lCompanyKey)
				d.AddParameter("@GLCompanyKey", glCompanyKey)
				d.AddParameter("@CurrencyID", currencyID)
				d.AddParameter("@AsOfDate", asOfDate)

				prmRate = New SqlClient.SqlParameter("@ExchangeRate", 1)
				prmRate.SqlDbType = SqlDbType.Decimal
				prmRate.Precision = 24
				prmRate.Scale = 7
				prmRate.Direction = ParameterDirection.Output
				d.Parameters.Add(prmRate)

				prmRateHistory = New SqlClient.SqlParameter("@RateHistory", 1)
				prmRateHistory.SqlDbType = SqlDbType.Int
				prmRateHistory.Direction = ParameterDirection.Output
				d.Parameters.Add(prmRateHistory)

				d.ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRate")
				rate = d.GetParameterValue("@ExchangeRate")
				rateHistory = d.GetParameterValue("@RateHistory")
			End If

			Return rate
		End Function

		''' <summary>
		''' Fetches today's rate from the feed for the requested currency, converted into the
		''' currency in the company's preferences. When sptCurrencyGetRates already returns a row
		''' for today, it only adds a warning, so a second rate for the same day is not stored.
		''' </summary>
		Public Function getRateFromFeed(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")
			Dim GLCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0)
			Dim asOfDate As Date = Today

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", 0)
			d.AddParameter("@GLCompanyKey", GLCompanyKey)
			d.AddParameter("@CurrencyID", currencyID)
			d.AddParameter("@StartDate", asOfDate)
			d.AddParameter("@EndDate", asOfDate)
			Dim dv As DataView = d.ExecuteDataView("sptCurrencyGetRates")
			If d.Populated Then
				If dv.Count > 0 Then
					appendWarning("An exchange rate already exists for today and this currency")
					Return setResponse()
				End If
			End If

			Dim dbs As New GALTEVIO.Framework.DBSession
			dbs.Load("user", userKey)
			Dim enteredTimeZone As Long = dbs.TimeZoneIndex
			' The stored effective date is the current time converted from the user's zone to UTC,
			' not the start of the day.
			Dim utcTime As Date = Now
			utcTime = f.ToUTCTime(utcTime, CInt(enteredTimeZone))

			Dim toCurrencyID As String = ""
			Dim prefs As DataRow = f.GetPreferenceRow(companyKey)
			If Not prefs Is Nothing Then toCurrencyID = u.OverrideNull(prefs("CurrencyID"), "")

			Dim queryString As String = "FromCurrency=" & currencyID & "&ToCurrency=" & toCurrencyID & "" & "&EffectiveDate=" & asOfDate.ToShortDateString()
			Dim endPoint As String = "http://admin.example/services/ExchangeRates.aspx"

			' The whole query string, not just its values, is passed through EncryptQS before it
			' is appended to the endpoint.
			queryString = u.EncryptQS(queryString)
			endPoint = endPoint & "?" & queryString

			Dim ret As String = httpPostXML(endPoint)

			' httpPostXML appends its own error and returns "" on failure, so the response already
			' carries the message.
			If errorsExist Then
				Return setResponse
			End If
			If ret.Length = 0 Then Return setResponse

			' A reply containing "**" is passed on to the client as error text, unchanged.
			If ret.Contains("**") Then
				appendError(ret)
				Return setResponse
			End If

			' Only the first "|" segment is used, and its second "*" field is the rate. Example:
			' "A*1.25|B*2" gives results(0) "A*1.25", val(1) "1.25" and a rate of 1.25. A segment
			' with no "*" returns with nothing stored.
			Dim results As Array = ret.Split("|")
			If results.Length = 0 Then Return setResponse
			Dim val As Array = results(0).Split("*")
			If val.Length < 2 Then Return setResponse
			' The conversion from String to Double is implicit, so a non-numeric field throws here
			' instead of returning.
			Dim rate As Double = val(1)

			d.RemoveParameters()
			' Key 0 is passed, as updateRate does for a row that has no CurrencyRateKey.
			d.AddParameter("@CurrencyRateKey", SqlDbType.Int, 16, 0)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
			d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(GLCompanyKey))
			d.AddParameter("@EffectiveDate", SqlDbType.SmallDateTime, 16, utcTime)
			d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, rate, 24, 7)
			d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, currencyID)
			d.ExecNonQuery("sptCurrencyRateUpdate")
			Return setResponse()
		End Function

		''' <summary>
		''' Server-side feed call used by both getRate forms. It uses the given asOfDate, converted
		''' to UTC, instead of today, and it does not check for an existing rate. It returns 1.0 for
		''' an empty, "**" or unparseable reply, and otherwise stores the rate and returns it. The
		''' callers ignore the return value and query again.
		''' </summary>
		Public Function getRateFromFeed(ByVal lCompanyKey As Long, ByVal glCompanyKey As Long, ByVal currencyID As String, ByVal asOfDate As Date) As Double
			Dim dbs As New GALTEVIO.Framework.DBSession
			dbs.Load("user", userKey)
			Dim enteredTimeZone As Long = dbs.TimeZoneIndex
			Dim utcTime As Date = f.ToUTCTime(asOfDate, CInt(enteredTimeZone))

			Dim toCurrencyID As String = ""
			Dim prefs As DataRow = f.GetPreferenceRow(lCompanyKey)
			If Not prefs Is Nothing Then toCurrencyID = u.OverrideNull(prefs("CurrencyID"), "")

			Dim queryString As String = "FromCurrency=" & currencyID & "&ToCurrency=" & toCurrencyID & "" & "&EffectiveDate=" & asOfDate.ToShortDateString()
			Dim endPoint As String = "http://admin.example/services/ExchangeRates.aspx"

			queryString = u.EncryptQS(queryString)
			endPoint = endPoint & "?" & queryString

			Dim ret As String = httpPostXML(endPoint)
			' This branch also covers a failed request, because httpPostXML returns "" after
			' appending its error.
			If ret.Length = 0 Then Return 1.0

			If ret.Contains("**") Then
				appendError(ret)
				Return 1.0
			End If

			Dim results As Array = ret.Split("|")
			If results.Length = 0 Then Return 1.0
			Dim val As Array = results(0).Split("*")
			If val.Length < 2 Then Return 1.0
			Dim rate As Double = val(1)

			d.RemoveParameters()
			d.AddParameter("@CurrencyRateKey", SqlDbType.Int, 16, 0)
			d.AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey)
			d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(glCompanyKey))
			d.AddParameter("@EffectiveDate", SqlDbType.SmallDateTime, 16, utcTime)
			d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, rate, 24, 7)
			d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, currencyID)
			d.ExecNonQuery("sptCurrencyRateUpdate")
			Return rate
		End Function

		''' <summary>
		''' The callback accepts a server certificate only when the SSL policy check reported no
		''' errors.
		''' </summary>
		Public Class CertAllPolicy
			Public Function CheckValidationResult(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
				Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
			End Function
		End Class

		''' <summary>
		''' This instance's method is the one bound as the certificate callback in httpPostXML.
		''' </summary>
		Dim certPolicy As New CertAllPolicy

		''' <summary>
		''' Sends postData (empty by default) as UTF-8 with the given method. The timeout is in
		''' milliseconds, so the default 180000 is three minutes. It returns the response body. Any
		''' exception is appended as an error and "" is returned, and Finally closes whatever was
		''' left open.
		''' </summary>
		Public Function httpPostXML(ByVal endPoint As String, Optional ByVal postData As String = "", Optional ByVal timeout As Long = 180000, Optional ByVal postType As String = "POST") As String
			Dim objContentParams As New System.Collections.Specialized.NameValueCollection
			Dim objEncoder As New System.Text.UTF8Encoding
			Dim objStream As System.IO.Stream = Nothing
			Dim objResponse As System.Net.WebResponse = Nothing
			Dim objReader As System.IO.StreamReader = Nothing
			Try
				' ServicePointManager holds this callback for the whole application domain, so it
				' also applies to later HTTPS requests made elsewhere in the process.
				System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf certPolicy.CheckValidationResult)
				Dim objRequest As System.Net.HttpWebRequest = CType(System.Net.WebRequest.Create(endPoint), System.Net.HttpWebRequest)
				Dim bytesToPost() As Byte = objEncoder.GetBytes(postData)

				objRequest.ContentType = "application/x-www-form-urlencoded|application/xml"
				' ContentLength must be set before GetRequestStream. With the default empty body
				' it is 0, and the stream is still opened and closed.
				objRequest.ContentLength = bytesToPost.Length
				objRequest.Method = postType
				objRequest.Timeout = timeout

				'Create a request stream and post it using the UTF-8 encoder
				objStream = objRequest.GetRequestStream()
				objStream.Write(bytesToPost, 0, bytesToPost.Length)
				objStream.Close()

				objResponse = objRequest.GetResponse()
				objStream = objResponse.GetResponseStream
				objReader = New System.IO.StreamReader(objStream, System.Text.Encoding.UTF8)
				Dim mystr As String = objReader.ReadToEnd()
				objStream.Close()
				objReader.Close()

				' Clearing the reader and stream keeps Finally from closing them a second time.
				' objResponse is left set, so Finally is what closes it.
				objRequest = Nothing
				objStream = Nothing
				objReader = Nothing

				Return mystr.ToString
			Catch ex As Exception
				appendError("An error occurred while getting the exchange rate. Error = " & ex.Message)
				Return ""
			Finally
				If objReader IsNot Nothing Then objReader.Close()
				If objStream IsNot Nothing Then objStream.Close()
				If objResponse IsNot Nothing Then objResponse.Close()
			End Try
		End Function

		''' <summary>
		''' Uses the project's currency from sptProjectGetMinimal, not the user's. When the project
		''' has no currency, CurrencyID "" is returned with rate 1.0 and RateHistory 0, and no
		''' lookup is run.
		''' </summary>
		Public Function getProjectRate(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			Dim projectKey As Long = u.OverrideBlank(parms("ProjectKey"), 0)
			Dim glCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), 0)
			Dim asOfDate As Date = u.OverrideBlank(parms("AsOfDate"), "")

			Dim currencyID As String = ""
			Dim rate As Double = 1.0
			Dim rateHistory As Integer = 0

			'Return the project's currency rather than the current user's currency
			d.RemoveParameters()
			d.AddParameter("@ProjectKey", projectKey)
			Dim projectRow As DataRow = d.ExecuteDataRow(CommandType.StoredProcedure, "sptProjectGetMinimal")
			If d.Populated Then currencyID = u.OverrideNull(projectRow("CurrencyID"), "")

			If currencyID.Length > 0 Then rate = getRate(companyKey, glCompanyKey, currencyID, asOfDate, rateHistory)

			data.Add("CurrencyID", currencyID)
			data.Add("ExchangeRate", rate)
			data.Add("RateHistory", rateHistory)
			Return setResponse()
		End Function

		''' <summary>
		''' Saves grid changes: deletedItems first, then updatedItems, then insertedItems, with
		''' updates and inserts going through the same updateRate. Errors from single rows are
		''' swallowed here because verbose is False.
		''' </summary>
		Public Overrides Function updateData(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			Dim parameters As ASObject = request("parameters")("data")

			'- get the time zone
			Dim dbs As New GALTEVIO.Framework.DBSession
			dbs.Load("user", userKey)
			Dim enteredTimeZone As Long = dbs.TimeZoneIndex

			If Not parameters Is Nothing Then
				If parameters("deletedItems") IsNot Nothing Then
					Dim deletedArray As Array = parameters("deletedItems")
					For index As Long = 0 To deletedArray.Length - 1
						Dim Rate As ASObject = deletedArray(index)
						deleteRate(Rate)
					Next
				End If
				If parameters("updatedItems") IsNot Nothing Then
					Dim updatedArray As Array = parameters("updatedItems")
					For index As Long = 0 To updatedArray.Length - 1
						Dim Rate As ASObject = updatedArray(index)
						updateRate(Rate, enteredTimeZone)
					Next
				End If
				If parameters("insertedItems") IsNot Nothing Then
					Dim insertedArray As Array = parameters("insertedItems")
					For index As Long = 0 To insertedArray.Length - 1
						Dim Rate As ASObject = insertedArray(index)
						updateRate(Rate, enteredTimeZone)
					Next
				End If
			Else
				' With no "data" object, one rate is read from the "" entry and saved only if its
				' CurrencyID is not blank.
				Dim Rate As ASObject = request("parameters")("")
				If Not Rate Is Nothing Then
					If u.OverrideBlank(Rate("CurrencyID"), "").Length > 0 Then
						updateRate(Rate, enteredTimeZone)
					End If
				End If
			End If

			response("keyMap") = newKeys.getList

			Return setResponse()
		End Function

		''' <summary>
		''' Saves one rate. A blank ExchangeRate becomes 1.0, and EffectiveDate is converted from
		''' the user's zone to UTC, the reverse of the conversion in getData. Example: an incoming
		''' key of -3 with a ReturnValue of 57 adds the pair (-3, 57) under tCurrencyRate.
		''' </summary>
		Private Sub updateRate(ByVal Rate As ASObject, ByVal timezoneIndex As Long, Optional ByVal verbose As Boolean = False)
			Try
				Dim Key As Long = u.OverrideBlank(Rate("CurrencyRateKey"), 0)
				Dim ExchangeRate As Double = u.OverrideBlank(Rate("ExchangeRate"), 1.0, "", 7)
				Dim GLCompanyKey As Long = u.OverrideBlank(Rate("GLCompanyKey"), 0)
				Dim EffectiveDate As Date = Rate("EffectiveDate")
				EffectiveDate = f.ToUTCTime(EffectiveDate, timezoneIndex)
				d.RemoveParameters()
				d.AddParameter("@CurrencyRateKey", SqlDbType.Int, 16, Key)
				d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
				d.AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(GLCompanyKey))
				d.AddParameter("@EffectiveDate", SqlDbType.SmallDateTime, 16, EffectiveDate)
				d.AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, ExchangeRate, 24, 7)
				d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, Rate("CurrencyID"))

				d.ExecNonQuery("sptCurrencyRateUpdate")

				If d.ReturnValue > 0 Then
					If u.OverrideBlank(Rate("CurrencyRateKey"), 0) < 0 Then
						newKeys.addKey("tCurrencyRate", CLng(u.OverrideBlank(Rate("CurrencyRateKey"), 0).ToString), d.ReturnValue)
					End If
				End If
			Catch ex As Exception
				' When verbose is False, a failing row is skipped without any message.
				If verbose Then appendError(ex.Message)
			End Try
		End Sub

		''' <summary>
		''' Single-rate save with verbose set to True, so failures reach the client as errors.
		''' </summary>
		Public Function updateRate(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response
			Dim Rate As ASObject = parms("Rate")

			'- get the time zone
			Dim dbs As New GALTEVIO.Framework.DBSession
			dbs.Load("user", userKey)
			Dim enteredTimeZone As Long = dbs.TimeZoneIndex

			updateRate(Rate, enteredTimeZone, True)

			Return setResponse()
		End Function

		Private Sub deleteRate(ByVal Rate As ASObject)
			' delete the rate
			d.RemoveParameters()
			' A blank key is sent as 0.
			d.AddParameter("@CurrencyRateKey", SqlDbType.Int, 16, u.OverrideBlank(Rate("CurrencyRateKey"), 0))
			d.ExecNonQuery("sptCurrencyRateDelete")
		End Sub

		''' <summary>
		''' Only initializes and responds. Rates are deleted through deletedItems in updateData.
		''' </summary>
		Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
			If Not initRequest(request) Then Return response

			Return setResponse()
		End Function

	End Class

End Namespace
