' Serves currency exchange-rate requests: listing a currency's rates over a date range, looking up
' a single rate as of a date, saving and deleting rates, and pulling a fresh rate from an external
' rate service over HTTPS. The lookup methods call the stored procedures sptCurrencyGetRate or
' sptCurrencyGetRateToCurrency, which return the rate and a rate-history indicator as output
' parameters. When that indicator is above 1 and the company preference BlockCurrencyDailyRates is
' 0, they call a getRateFromFeed overload to store a new rate and then run the same procedure
' again. Every method shares the inherited database helper d, so each one clears its parameters
' before adding its own. Save requests send rows through the private updateRate, which records
' server keys for client-side temporary keys in the class-level key map.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace WJAPP.Framework.CommonObjects
''' <summary>
''' Request handler built on TransactionEntryBase, whose initRequest, parms, data, response and
''' setResponse carry each request in and out. The newKeys map lives for the life of the instance,
''' so keys added by updateRate build up until updateData returns them as keyMap.
''' </summary>
Public Class CurrencyRates
        '-------------------------------------------------------------------------------
        ' Class: CurrencyRates
        '-------------------------------------------------------------------------------
        Inherits TransactionEntryBase
        '-------------------------------------------------------------------------------
        ' Class Variables
        '-------------------------------------------------------------------------------
        Dim newKeys As New KeyMap 'Structure to track new records and their keys
        ''' <summary>
        ''' Supplies the certificate callback that httpPostXML installs before each outgoing
        ''' request.
        ''' </summary>
        Dim certPolicy As New CertAllPolicy
        '-------------------------------------------------------------------------------

#Region "Read/List Functions"

        '-------------------------------------------------------------------------------
        ' Function: GetData
        '-------------------------------------------------------------------------------
        Public Overrides Function getData(ByVal request As ASObject) As ASObject
            '------------------------------------------------------------
            ' Initialize Request
            '------------------------------------------------------------
            If initRequest(request, True, False) = False Then
                Return response
            End If
            '------------------------------------------------------------
            ' Input Parameters
            '------------------------------------------------------------
            Dim currencyID As String = u.OverrideBlank(parms.Item("CurrencyID"), "")
            ' Here a blank GLCompanyKey becomes -1, while the other handlers in this class use 0.
            Dim glCompanyKey As Long = u.OverrideBlank(parms.Item("GLCompanyKey"), -1, "")
            ' A missing currency returns an empty success response without touching the database.
            If currencyID.Length = 0 Then
                Return setResponse()
            End If
            ' Get Timezone from user settings
            Dim dbUser As New DBSession
            ' The user's stored time-zone index is read so rate dates can be shown in the user's
            ' local time.
            dbUser.Load("user", userKey, False)
            Dim tzOffset As Long = dbUser.TimeZoneIndex
            '------------------------------------------------------------
            ' Initialize Database
            '------------------------------------------------------------
            With d
                .RemoveParameters(False)
                .AddParameter("@CompanyKey", companyKey, 0, 0)
                .AddParameter("@UserKey", userKey, 0, 0)
                .AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
                .AddParameter("@CurrencyID", currencyID, 0, 0)
                .AddParameter("@StartDate", u.OverrideBlank(parms.Item("StartDate"), ""), 0, 0)
                .AddParameter("@EndDate", u.OverrideBlank(parms.Item("EndDate"), ""), 0, 0)
                ' StartDate and EndDate pass through as strings, blank when absent; how blanks are
                ' treated is up to the procedure.
                Dim rateData As DataView = .ExecuteDataView("sptCurrencyGetRates")
                ' Pad Times for timezone
                If Not rateData Is Nothing Then
                    For Each r As DataRowView In rateData
                        ' Rewrites each row's EffectiveDate in the view before it is copied to a
                        ' table, so the client receives local rather than stored times.
                        r.Item("EffectiveDate") = f.ToLocalTime(r.Item("EffectiveDate"), tzOffset, -1, #1/1/1900#)
                    Next
                    ' The table is only added when the procedure returns a view, so a null result
                    ' leaves the response with no table.
                    addTable(rateData.ToTable, "table", "")
                End If
                '------------------------------------------------------------
                ' Return Object
                '------------------------------------------------------------
                Return setResponse()
            End With
            '------------------------------------------------------------
        End Function
        '-------------------------------------------------------------------------------

        Public Function getRate(request As ASObject) As ASObject
            If initRequest(request, True, False) = False Then
                Return response
            End If

            ' Retrieve parameters from the request
            Dim currencyID As String = u.OverrideBlank(parms.Item("CurrencyID"), "")
            ' This handler returns the rate for one currency as of AsOfDate and puts ExchangeRate
            ' and RateHistory into data.
            Dim glCompanyKey As Long = u.OverrideBlank(parms.Item("GLCompanyKey"), 0, "")
            Dim asOfDate As Date = u.OverrideBlank(parms.Item("AsOfDate"), "")
            Dim exchangeRate As Double
            Dim rateHistory As Integer

            ' Initialize database parameters and execute the stored procedure
            With d
                .RemoveParameters(False)
                .AddParameter("@CompanyKey", companyKey, 0, 0)
                .AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
                .AddParameter("@CurrencyID", currencyID, 0, 0)
                .AddParameter("@AsOfDate", asOfDate, 0, 0)
                ' Output parameter typed decimal(24,7), matching the scale used when rates are
                ' saved. The constructor's value of 1 is an initial value only, because the
                ' direction is Output. The result is read back into a Double.
                Dim param As New SqlClient.SqlParameter("@ExchangeRate", 1)
                param.SqlDbType = SqlDbType.Decimal
                param.Precision = 24
                param.Scale = 7
                param.Direction = ParameterDirection.Output
                .Parameters.Add(param)
                Dim param2 As New SqlClient.SqlParameter("@RateHistory", 1)
                param2.SqlDbType = SqlDbType.Int
                param2.Direction = ParameterDirection.Output
                .Parameters.Add(param2)
                ' Runs the lookup once. The second run below repeats the identical parameter set,
                ' because RemoveParameters clears the output parameters added here.
                .ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRate", True)
                exchangeRate = .GetParameterValue("@ExchangeRate")
                rateHistory = .GetParameterValue("@RateHistory")

                ' If there is no daily rate history and the company pref for no daily rates is not on
                ' then get the daily rate from getRateFeed and retry
                Dim blockCurrencyDailyRates As Long = 0
                ' A missing preference row leaves blockCurrencyDailyRates at 0, which allows the
                ' feed.
                Dim preferences As DataRow = f.GetPreferenceRow(companyKey)
                If preferences IsNot Nothing Then
                    blockCurrencyDailyRates = u.OverrideNull(preferences("BlockCurrencyDailyRates"), 0)
                End If
                ' Example: a RateHistory of 2 with the preference at 0 fetches from the feed,
                ' stores the new rate and queries again. A RateHistory of 0 or 1, or any non-zero
                ' preference, keeps the first result.
                If rateHistory > 1 And blockCurrencyDailyRates = 0 Then
                    getRateFromFeed(companyKey, glCompanyKey, currencyID, asOfDate, "")
                    .RemoveParameters(False)
                    .AddParameter("@CompanyKey", companyKey, 0, 0)
                    .AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
                    .AddParameter("@CurrencyID", currencyID, 0, 0)
                    .AddParameter("@AsOfDate", asOfDate, 0, 0)
                    param = New SqlClient.SqlParameter("@ExchangeRate", 1)
                    param.SqlDbType = SqlDbType.Decimal
                    param.Precision = 24
                    param.Scale = 7
                    param.Direction = ParameterDirection.Output
                    .Parameters.Add(param)
                    param2 = New SqlClient.SqlParameter("@RateHistory", 1)
                    param2.SqlDbType = SqlDbType.Int
                    param2.Direction = ParameterDirection.Output
                    .Parameters.Add(param2)
                    .ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRate", True)
                    exchangeRate = .GetParameterValue("@ExchangeRate")
                    rateHistory = .GetParameterValue("@RateHistory")
                End If
                ' The values added here come from the second query when the feed branch ran, even
                ' if the feed call failed and stored nothing.
                data.Add("ExchangeRate", exchangeRate)
                data.Add("RateHistory", rateHistory)

            End With
            ' Return the response
            Return setResponse()
        End Function

        ''' <summary>
        ''' Same flow as getRate, but the target currency comes from ToCurrencyID and the lookup
        ''' uses sptCurrencyGetRateToCurrency. The preference row is read before the query because
        ''' it also supplies the company's primary currency.
        ''' </summary>
        Public Function getRateToCurrency(request As ASObject) As ASObject
            If initRequest(request, True, False) = False Then
                Return response
            End If

            ' Retrieve parameters from the request
            Dim currencyID As String = u.OverrideBlank(parms.Item("CurrencyID"), "")
            Dim glCompanyKey As Long = u.OverrideBlank(parms.Item("GLCompanyKey"), 0, "")
            Dim asOfDate As Date = u.OverrideBlank(parms.Item("AsOfDate"), "")
            Dim toCurrencyID As String = u.OverrideBlank(parms.Item("ToCurrencyID"), "")
            Dim exchangeRate As Double
            Dim rateHistory As Integer

            ' Query preferences for daily rate settings
            Dim blockCurrencyDailyRates As Long = 0
            Dim primaryCurrency As String = ""
            Dim preferences As DataRow = f.GetPreferenceRow(companyKey)
            If preferences IsNot Nothing Then
                blockCurrencyDailyRates = u.OverrideNull(preferences("BlockCurrencyDailyRates"), 0)
                primaryCurrency = u.OverrideNull(preferences("CurrencyID"), "")
            End If

            ' Use the primary currency when no currency id is provided
            If currencyID.Length = 0 Then currencyID = primaryCurrency

            ' Initialize database parameters and execute the stored procedure
            With d
                ' By this point a blank CurrencyID has already been replaced with the preference's
                ' CurrencyID, or with an empty string if no preference row exists.
                .RemoveParameters(False)
                .AddParameter("@CompanyKey", companyKey, 0, 0)
                .AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
                .AddParameter("@CurrencyID", currencyID, 0, 0)
                .AddParameter("@ToCurrencyID", toCurrencyID, 0, 0)
                .AddParameter("@AsOfDate", asOfDate, 0, 0)
                Dim param As New SqlClient.SqlParameter("@ExchangeRate", 1)
                param.SqlDbType = SqlDbType.Decimal
                param.Precision = 24
                param.Scale = 7
                param.Direction = ParameterDirection.Output
                .Parameters.Add(param)
                Dim param2 As New SqlClient.SqlParameter("@RateHistory", 1)
                param2.SqlDbType = SqlDbType.Int
                param2.Direction = ParameterDirection.Output
                .Parameters.Add(param2)
                ' RateHistory is interpreted the same way as in getRate: a value above 1 triggers
                ' a feed fetch unless the preference blocks it.
                .ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRateToCurrency", True)
                exchangeRate = .GetParameterValue("@ExchangeRate")
                rateHistory = .GetParameterValue("@RateHistory")

                ' If there is no daily rate history and the company pref for no daily rates is not on
                ' then get the daily rate from getRateFeed and retry
                If rateHistory > 1 And blockCurrencyDailyRates = 0 Then
                    ' Passes toCurrencyID, so the feed is asked for the from-to pair instead of
                    ' the pair against the primary currency.
                    getRateFromFeed(companyKey, glCompanyKey, currencyID, asOfDate, toCurrencyID)
                    .RemoveParameters(False)
                    .AddParameter("@CompanyKey", companyKey, 0, 0)
                    .AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
                    .AddParameter("@CurrencyID", currencyID, 0, 0)
                    .AddParameter("@ToCurrencyID", toCurrencyID, 0, 0)
                    .AddParameter("@AsOfDate", asOfDate, 0, 0)
                    param = New SqlClient.SqlParameter("@ExchangeRate", 1)
                    param.SqlDbType = SqlDbType.Decimal
                    param.Precision = 24
                    param.Scale = 7
                    param.Direction = ParameterDirection.Output
                    .Parameters.Add(param)
                    param2 = New SqlClient.SqlParameter("@RateHistory", 1)
                    param2.SqlDbType = SqlDbType.Int
                    param2.Direction = ParameterDirection.Output
                    .Parameters.Add(param2)
                    .ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRateToCurrency", True)
                    exchangeRate = .GetParameterValue("@ExchangeRate")
                    rateHistory = .GetParameterValue("@RateHistory")
                End If
                data.Add("ExchangeRate", exchangeRate)
                data.Add("RateHistory", rateHistory)

            End With
            ' Return the response
            Return setResponse()
        End Function

        ''' <summary>
        ''' Non-request overload for server-side callers such as getProjectRate. It returns the rate
        ''' and reports the history indicator through the ByRef rateHistory, and takes the company
        ''' key as an argument instead of using the request's. It runs the same query, feed and
        ''' re-query sequence as the request handler.
        ''' </summary>
        Public Function getRate(lCompanyKey As Long, glCompanyKey As Long, currencyID As String, asOfDate As Date, ByRef rateHistory As Integer) As Double
            ' Central function to get rate and update with rate feed when no daily rates exist
            Dim exchangeRate As Double = 1
            With d

                .RemoveParameters(False)
                .AddParameter("@CompanyKey", lCompanyKey, 0, 0)
                .AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
                .AddParameter("@CurrencyID", currencyID, 0, 0)
                .AddParameter("@AsOfDate", asOfDate, 0, 0)
                Dim param As New SqlClient.SqlParameter("@ExchangeRate", 1)
                param.SqlDbType = SqlDbType.Decimal
                param.Precision = 24
                param.Scale = 7
                param.Direction = ParameterDirection.Output
                .Parameters.Add(param)
                Dim param2 As New SqlClient.SqlParameter("@RateHistory", 1)
                param2.SqlDbType = SqlDbType.Int
                param2.Direction = ParameterDirection.Output
                .Parameters.Add(param2)
                ' If this execution throws, the exception propagates to the caller, because this
                ' overload has no Try block.
                .ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRate", True)
                exchangeRate = .GetParameterValue("@ExchangeRate")
                rateHistory = .GetParameterValue("@RateHistory")

                ' If there is no daily rate history and the company pref for no daily rates is not on
                ' then get the daily rate from getRateFeed and retry
                Dim blockCurrencyDailyRates As Long = 0
                Dim preferences As DataRow = f.GetPreferenceRow(lCompanyKey)
                If preferences IsNot Nothing Then
                    blockCurrencyDailyRates = u.OverrideNull(preferences("BlockCurrencyDailyRates"), 0)
                End If
                ' Calls the feed with an empty toCurrencyID, so the feed quotes the currency
                ' against the primary currency.
                If rateHistory > 1 And blockCurrencyDailyRates = 0 Then
                    getRateFromFeed(lCompanyKey, glCompanyKey, currencyID, asOfDate, "")
                    .RemoveParameters(False)
                    .AddParameter("@CompanyKey", lCompanyKey, 0, 0)
                    .AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
                    .AddParameter("@CurrencyID", currencyID, 0, 0)
                    .AddParameter("@AsOfDate", asOfDate, 0, 0)
                    param = New SqlClient.SqlParameter("@ExchangeRate", 1)
                    param.SqlDbType = SqlDbType.Decimal
                    param.Precision = 24
                    param.Scale = 7
                    param.Direction = ParameterDirection.Output
                    .Parameters.Add(param)
                    param2 = New SqlClient.SqlParameter("@RateHistory", 1)
                    param2.SqlDbType = SqlDbType.Int
                    param2.Direction = ParameterDirection.Output
                    .Parameters.Add(param2)
                    .ExecNonQuery(CommandType.StoredProcedure, "sptCurrencyGetRate", True)
                    exchangeRate = .GetParameterValue("@ExchangeRate")
                    rateHistory = .GetParameterValue("@RateHistory")
                End If

            End With
            ' Returns the procedure's output converted to Double; the initial 1 only stands until
            ' the first query assigns it.
            Return exchangeRate
        End Function

        ''' <summary>
        ''' Request handler that fetches today's rate for one currency against the company's primary
        ''' currency and stores it. It stops early when a rate for today already exists, when the
        ''' HTTP call fails, or when the reply cannot be parsed.
        ''' </summary>
        Public Function getRateFromFeed(request As ASObject) As ASObject
            If initRequest(request, True, False) = False Then
                Return response
            End If

            ' Retrieve parameters from the request
            Dim currencyID As String = u.OverrideBlank(parms.Item("CurrencyID"), "")
            Dim glCompanyKey As Long = u.OverrideBlank(parms.Item("GLCompanyKey"), 0, "")
            ' The rate is always fetched for the current server date; the request supplies no
            ' date.
            Dim asOfDate As Date = Today

            With d
                'prevent duplicate rates for the same day
                .RemoveParameters(False)
                .AddParameter("@CompanyKey", companyKey, 0, 0)
                ' UserKey 0 is passed to the same listing procedure getData uses, with StartDate
                ' and EndDate both set to today, so any row found counts as a duplicate.
                .AddParameter("@UserKey", 0, 0, 0)
                .AddParameter("@GLCompanyKey", glCompanyKey, 0, 0)
                .AddParameter("@CurrencyID", currencyID, 0, 0)
                .AddParameter("@StartDate", asOfDate, 0, 0)
                .AddParameter("@EndDate", asOfDate, 0, 0)
                Dim rateData As DataView = .ExecuteDataView("sptCurrencyGetRates")
                ' Count is only read when the helper reports a populated result, so an empty or
                ' failed query falls through to the feed call.
                If d.Populated Then
                    If rateData.Count > 0 Then
                        appendWarning("An exchange rate already exists for today and this currency", "", 0, "")
                        Return setResponse()
                    End If
                End If
                ' Get date from current time
                Dim dbUser As New DBSession
                dbUser.Load("user", userKey, False)
                Dim tzOffset As Long = dbUser.TimeZoneIndex
                ' The stored effective date is the current time converted from the user's zone to
                ' UTC, not the date sent to the feed.
                Dim now1 As Date = Now()
                now1 = f.ToUTCTime(now1, tzOffset)

                ' Get primary currency
                Dim primaryCurrency As String = ""
                Dim preferences As DataRow = f.GetPreferenceRow(companyKey)
                If preferences IsNot Nothing Then
                    primaryCurrency = u.OverrideNull(preferences("CurrencyID"), "")
                End If

                ' Allow floating date
                ' Encryption improves security on the querystring.
                Dim sQS As String = "FromCurrency=" & currencyID & "&ToCurrency=" & primaryCurrency & "&EffectiveDate=" & asOfDate.ToShortDateString
                ' Service address that the encrypted query string is appended to.
                Dim url As String = "https://admin.rateservice.example/services/ExchangeRates.aspx"
                ' The whole query string, including currency codes and the date, is encrypted with
                ' u.EncryptQS before it goes on the URL. The date text comes from
                ' ToShortDateString and so follows the server's current culture.
                sQS = u.EncryptQS(sQS)
                url = url & "?" & sQS
                ' httpPostXML returns an empty string on failure after adding an error, so both
                ' checks below end the request without writing.
                Dim newRate = httpPostXML(url)
                If errorsExist Then
                    Return setResponse()
                End If
                If newRate.Length = 0 Then
                    Return setResponse()
                End If
                ' Allow error to be returned if currency rate id not valid
                If newRate.Contains("**") Then
                    ' A reply containing "**" is passed back to the client as an error, verbatim.
                    Me.appendError(newRate, "row", "", "")
                    Return setResponse()
                End If

                ' Reply format as parsed here: records are separated by "|", fields within a
                ' record by "*", and the rate is the second field of the first record. For
                ' example, "A*1.2345|B*2" yields 1.2345.
                Dim retData As Array = newRate.Split("|")
                If retData.Length = 0 Then
                    Return setResponse()
                End If

                Dim keys As Array = retData(0).Split("*")
                If keys.Length < 2 Then
                    Return setResponse()
                End If

                ' Implicit string-to-Double conversion; a non-numeric field throws here, and there
                ' is no Catch in this method.
                Dim newExchangeRate As Double = keys(1)

                'Update database

                With d
                    .RemoveParameters(False)
                    ' Key 0 is the same value updateRate sends for a row with no key; this
                    ' overload sends no @ToCurrencyID.
                    .AddParameter("@CurrencyRateKey", SqlDbType.Int, 16, 0, 0, 0)
                    .AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
                    .AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(glCompanyKey), 0, 0)
                    ' Declared as SmallDateTime, so the stored value is rounded to the minute.
                    .AddParameter("@EffectiveDate", SqlDbType.SmallDateTime, 16, now1, 0, 0)
                    .AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, newExchangeRate, 24, 7)
                    .AddParameter("@CurrencyID", SqlDbType.VarChar, 10, currencyID, 0, 0)
                    .ExecNonQuery("sptCurrencyRateUpdate")

                    Return setResponse()
                End With
            End With
        End Function

        ''' <summary>
        ''' Shared feed routine for the lookup methods. It builds the currency pair from
        ''' toCurrencyID, or from the primary currency when toCurrencyID is blank, then stores the
        ''' fetched rate and returns it. Every failure path returns 1 without writing anything, and
        ''' the callers ignore the returned value and query the database again.
        ''' </summary>
        Public Function getRateFromFeed(lCompanyKey As Long, glCompanyKey As Long, currencyID As String, asOfDate As Date, toCurrencyID As String) As Double
            ' Central function to get rate and update with rate feed when no daily rates exist
            ' Supports a parameter for the to currency
            ' Encryption improves security on the querystring.

            ' Get date from current time
            Dim dbUser As New DBSession
            dbUser.Load("user", userKey, False)
            Dim tzOffset As Long = dbUser.TimeZoneIndex
            ' Unlike the request overload, the stored date is the requested asOfDate converted to
            ' UTC, not the current time.
            Dim effectiveDate As Date = f.ToUTCTime(asOfDate, tzOffset)

            ' Get primary currency
            Dim primaryCurrency As String = ""
            Dim preferences As DataRow = f.GetPreferenceRow(lCompanyKey)
            If preferences IsNot Nothing Then
                primaryCurrency = u.OverrideNull(preferences("CurrencyID"), "")
            End If

            ' Allow floating date
            Dim sQS As String = ""
            ' A non-empty toCurrencyID takes priority over the company's primary currency for both
            ' the feed request and the stored row.
            If toCurrencyID.Length > 0 Then
                sQS = "FromCurrency=" & currencyID & "&ToCurrency=" & toCurrencyID & "&EffectiveDate=" & asOfDate.ToShortDateString
            Else
                sQS = "FromCurrency=" & currencyID & "&ToCurrency=" & primaryCurrency & "&EffectiveDate=" & asOfDate.ToShortDateString
            End If
            Dim url As String = "https://admin.rateservice.example/services/ExchangeRates.aspx"
            sQS = u.EncryptQS(sQS)
            url = url & "?" & sQS
            Dim newRate = httpPostXML(url)
            ' An empty reply means httpPostXML failed and has already added an error, so no
            ' further error is added here.
            If newRate.Length = 0 Then
                Return 1
            End If
            ' Allow error to be returned if currency rate id not valid
            If newRate.Contains("**") Then
                Me.appendError(newRate, "row", "", "")
                Return 1
            End If

            ' The reply is parsed as in the request overload: the second "*" field of the first
            ' "|" record is the rate.
            Dim retData As Array = newRate.Split("|")
            If retData.Length = 0 Then
                Return 1
            End If

            Dim keys As Array = retData(0).Split("*")
            If keys.Length < 2 Then
                Return 1
            End If

            ' Non-numeric text throws from this point out of the method, which has no Try block.
            Dim newExchangeRate As Double = keys(1)

            'Update database

            With d
                .RemoveParameters(False)
                .AddParameter("@CurrencyRateKey", SqlDbType.Int, 16, 0, 0, 0)
                .AddParameter("@CompanyKey", SqlDbType.Int, 16, lCompanyKey, 0, 0)
                .AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(glCompanyKey), 0, 0)
                .AddParameter("@EffectiveDate", SqlDbType.SmallDateTime, 16, effectiveDate, 0, 0)
                .AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, newExchangeRate, 24, 7)
                .AddParameter("@CurrencyID", SqlDbType.VarChar, 10, currencyID, 0, 0)
                ' @ToCurrencyID is always supplied here, falling back to the primary currency, so
                ' the stored row names both sides of the pair.
                If toCurrencyID.Length > 0 Then
                    .AddParameter("@ToCurrencyID", SqlDbType.VarChar, 10, toCurrencyID, 0, 0)
                Else
                    .AddParameter("@ToCurrencyID", SqlDbType.VarChar, 10, primaryCurrency, 0, 0)
                End If
                .ExecNonQuery("sptCurrencyRateUpdate")
                ' Returned after the update runs; the procedure's result is not checked.
                Return newExchangeRate

            End With
        End Function

        ''' <summary>
        ''' Sends one HTTP request and returns the whole response body decoded as UTF-8. Timeout is
        ''' in milliseconds, so the default is 3 minutes. On any exception it adds an error to the
        ''' response and returns an empty string, which callers treat as failure.
        ''' </summary>
        Public Function httpPostXML(endPoint As String, Optional postData As String = "", Optional timeout As Long = 180000, Optional postType As String = "POST") As String
            Dim paramList As New System.Collections.Specialized.NameValueCollection
            Dim encoder As New System.Text.UTF8Encoding
            Dim dataStream As Stream = Nothing
            Dim webResp As WebResponse = Nothing
            Dim stream As Stream = Nothing
            Dim oReader As StreamReader = Nothing
            Try
                ' Validation of SSL server certificates
                System.Net.ServicePointManager.ServerCertificateValidationCallback = New System.Net.Security.RemoteCertificateValidationCallback(AddressOf certPolicy.CheckValidationResult)
                ' The validation callback is assigned to the process-wide ServicePointManager, so
                ' it applies to every HTTPS request in the process, not only this one.
                Dim objWebReequest As HttpWebRequest = WebRequest.Create(endPoint)
                ' With the default empty postData the body is zero bytes and ContentLength is 0;
                ' the parameters travel in the URL instead.
                Dim buffer() As Byte = encoder.GetBytes(postData)

                ' This ContentType value is sent exactly as written.
                objWebReequest.ContentType = "application/x-www-form-urlencoded|application/xml"
                objWebReequest.ContentLength = buffer.Length
                objWebReequest.Method = postType
                ' Applies to getting the request stream and the response; reading the body is
                ' governed separately.
                objWebReequest.Timeout = timeout

                ' Dispatch data
                dataStream = objWebReequest.GetRequestStream()
                ' The request stream is opened and written even for an empty body, so postType
                ' must be a method that allows a body.
                dataStream.Write(buffer, 0, buffer.Length)
                dataStream.Close()

                ' Send the request and read response
                webResp = objWebReequest.GetResponse()
                ' The response is fully read into memory before any stream is closed.
                stream = webResp.GetResponseStream()
                oReader = New StreamReader(stream, System.Text.Encoding.UTF8)
                Dim result As String = oReader.ReadToEnd

                stream.Close()
                oReader.Close()

                objWebReequest = Nothing
                stream = Nothing
                oReader = Nothing

                Return result.ToString

            Catch ex As Exception
                ' The exception message is added to the response; the Finally block still closes
                ' whatever was opened.
                Me.appendError("An error occurred while getting the exchange rate. Error = " & ex.Message, "row", "", "")
                Return ""
            Finally
                ' Closes every reader, stream and response that was opened, on both the success
                ' and failure paths; closing an already closed stream is harmless.
                If oReader IsNot Nothing Then oReader.Close()
                If stream IsNot Nothing Then stream.Close()
                If dataStream IsNot Nothing Then dataStream.Close()
                If webResp IsNot Nothing Then webResp.Close()
            End Try

        End Function


        ''' <summary>
        ''' Finds the project's currency and returns its rate as of AsOfDate, reporting CurrencyID,
        ''' ExchangeRate and RateHistory to the client.
        ''' </summary>
        Public Function getProjectRate(request As ASObject) As ASObject
            If initRequest(request, True, False) = False Then
                Return response
            End If

            ' Retrieve parameters from the request
            Dim projectKey As Long = u.OverrideBlank(parms.Item("ProjectKey"), 0, "")
            Dim glCompanyKey As Long = u.OverrideBlank(parms.Item("GLCompanyKey"), 0, "")
            Dim asOfDate As Date = u.OverrideBlank(parms.Item("AsOfDate"), "")
            Dim currencyID As String = ""
            Dim exchangeRate As Double = 1
            Dim rateHistory As Integer = 0

            With d
                'get currencyID for the project key
                .RemoveParameters(False)
                .AddParameter("@ProjectKey", projectKey, 0, 0)
                ' Reads only CurrencyID from the minimal project row.
                Dim project As DataRow = .ExecuteDataRow(System.Data.CommandType.StoredProcedure, "sptProjectGetMinimal")
                ' When no project row comes back, currencyID stays blank.
                If d.Populated Then
                    currencyID = u.OverrideNull(project("CurrencyID"), "")
                End If

                ' A project with no currency skips the lookup, leaving rate 1 and history 0. The
                ' lookup uses the request's company key and can trigger a feed fetch like getRate.
                If currencyID.Length > 0 Then exchangeRate = getRate(companyKey, glCompanyKey, currencyID, asOfDate, rateHistory)

                ' CurrencyID is returned even when blank, so the client can tell that no project
                ' currency was found.
                data.Add("CurrencyID", currencyID)
                data.Add("ExchangeRate", exchangeRate)
                data.Add("RateHistory", rateHistory)

            End With
            ' Return the response
            Return setResponse()
        End Function

        '-------------------------------------------------------------------------------
        ' Function: UpdateData
        '-------------------------------------------------------------------------------
        Public Overrides Function updateData(ByVal request As ASObject) As ASObject
            '------------------------------------------------------------
            ' Initialize Request
            '------------------------------------------------------------
            If initRequest(request, True, False) = False Then
                Return response
            End If

            ' Reads the grid payload directly from request("parameters")("data") rather than from
            ' parms.
            Dim currencyDataTable As ASObject = request("parameters")("data")
            Dim i As Long
            Dim dbUser As New DBSession
            dbUser.Load("user", userKey, False)
            ' One time-zone lookup is shared by every row saved in this request.
            Dim tzOffset As Long = dbUser.TimeZoneIndex

            If Not currencyDataTable Is Nothing Then
                'delete CurrencyRate data
                If currencyDataTable.Item("deletedItems") IsNot Nothing Then
                    ' Deletions run first, then updates, then inserts, all in the same pass.
                    Dim tableArray As Array = currencyDataTable.Item("deletedItems")
                    For i = 0 To tableArray.Length - 1
                        Dim row As ASObject = tableArray(i)
                        deleteRate(row)
                    Next
                End If

                'update CurrencyRate data
                If currencyDataTable.Item("updatedItems") IsNot Nothing Then
                    ' Updated and inserted rows go through the same updateRate. A row's
                    ' CurrencyRateKey decides which one it is, and a negative key records a new
                    ' key mapping.
                    Dim tableArray As Array = currencyDataTable.Item("updatedItems")
                    For i = 0 To tableArray.Length - 1
                        Dim row As ASObject = tableArray(i)
                        updateRate(row, tzOffset)
                    Next
                End If

                'add CurrencyRate data
                If currencyDataTable.Item("insertedItems") IsNot Nothing Then
                    ' Rows here usually carry negative client-side keys, which updateRate maps to
                    ' the keys the database returns.
                    Dim tableArray As Array = currencyDataTable.Item("insertedItems")
                    For i = 0 To tableArray.Length - 1
                        Dim row As ASObject = tableArray(i)
                        ' Called without verbose, so a row that throws is skipped silently and the
                        ' others are still saved.
                        updateRate(row, tzOffset)
                    Next
                End If

            Else
                'single CurrencyRate data
                Dim row As ASObject = request("parameters")("")
                ' Only call update if currency id is provided.
                If Not row Is Nothing Then
                    ' The single-row path saves only when CurrencyID is non-blank. Otherwise it
                    ' returns success with an empty key map.
                    If u.OverrideBlank(row.Item("CurrencyID"), "").Length > 0 Then
                        updateRate(row, tzOffset)
                    End If
                End If

            End If

            '------------------------------------------------------------
            ' Return Object
            '------------------------------------------------------------
            response("keyMap") = newKeys.getList
            ' Returns every temporary-to-server key pair recorded on this instance so the client
            ' can replace its placeholder keys.
            Return setResponse()
            '------------------------------------------------------------
        End Function
        '-------------------------------------------------------------------------------

        '-------------------------------------------------------------------------------
        ' Function: UpdateRate
        '-------------------------------------------------------------------------------
        Private Sub updateRate(ByVal Rate As ASObject, ByVal timezoneIndex As Long, Optional verbose As Boolean = False)
            ' Saves one rate row through sptCurrencyRateUpdate. A blank key becomes 0, a blank
            ' rate becomes 1.0 and a blank GL company becomes 0.
            Try
                ' Load  Input Params
                Dim currencyRateKey As Long = u.OverrideBlank(Rate.Item("CurrencyRateKey"), 0, "")
                Dim exchangeRate As Double = u.OverrideBlank(Rate.Item("ExchangeRate"), 1.0, "", 7)
                Dim glCompanyKey As Long = u.OverrideBlank(Rate.Item("GLCompanyKey"), 0, "")
                ' EffectiveDate has no default, so a missing or unconvertible value throws and the
                ' row is handled by the Catch block.
                Dim effectiveDate As Date = Rate.Item("EffectiveDate")

                ' The time of day from the client is discarded and pinned to midday: 13:00 for
                ' timezone index 290, 12:00 for any other. Example: 3/15 10:45 becomes 3/15 12:00
                ' local time before the UTC conversion, so any shift of under 12 hours leaves the
                ' calendar day unchanged.
                If timezoneIndex <> 290 Then
                    effectiveDate = New Date(effectiveDate.Year, effectiveDate.Month, effectiveDate.Day, 12, 0, 0)
                Else
                    effectiveDate = New Date(effectiveDate.Year, effectiveDate.Month, effectiveDate.Day, 13, 0, 0)
                End If

                ' The value is stored in UTC, and getData converts it back with the user's zone.
                effectiveDate = f.ToUTCTime(effectiveDate, timezoneIndex)

                With d
                    'Update database
                    .RemoveParameters(False)
                    .AddParameter("@CurrencyRateKey", SqlDbType.Int, 16, currencyRateKey, 0, 0)
                    .AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey, 0, 0)
                    .AddParameter("@GLCompanyKey", SqlDbType.Int, 16, u.DBValue(glCompanyKey), 0, 0)
                    .AddParameter("@EffectiveDate", SqlDbType.SmallDateTime, 16, effectiveDate, 0, 0)
                    .AddParameter("@ExchangeRate", SqlDbType.Decimal, 16, exchangeRate, 24, 7)
                    .AddParameter("@CurrencyID", SqlDbType.VarChar, 10, Rate.Item("CurrencyID"), 0, 0)
                    ' The procedure's ReturnValue is read as the saved row's key.
                    .ExecNonQuery("sptCurrencyRateUpdate")
                    'update keyMap
                    If .ReturnValue > 0 Then
                        ' Only rows that arrived with a negative key record a mapping, so edits to
                        ' existing rows add nothing to keyMap.
                        If u.OverrideBlank(Rate.Item("CurrencyRateKey"), 0, "") < 0 Then
                            ' Maps the client's temporary key, as text, to the database key under
                            ' the tCurrencyRate table name.
                            newKeys.addKey("tCurrencyRate", u.OverrideBlank(Rate.Item("CurrencyRateKey"), 0, "").ToString, .ReturnValue)
                        End If
                    End If
                End With
            Catch ex As Exception
                ' Errors reach the response only in verbose mode; the grid save in updateData
                ' passes no verbose flag.
                If verbose Then
                    appendError(ex.Message, "row", "", "")
                End If
            End Try

        End Sub

        ''' <summary>
        ''' Single-rate save for callers that send one row under the Rate parameter; failures are
        ''' reported because verbose is True.
        ''' </summary>
        Public Function updateRate(request As ASObject) As ASObject
            ' Standard Returned Item
            If initRequest(request, True, False) = False Then
                Return response
            End If
            ' Standard Input Parameters
            Dim Rate As ASObject = parms.Item("Rate")

            ' Loads the caller's time zone so updateRate can convert the date the same way as the
            ' grid save.
            Dim dbUser As New DBSession
            dbUser.Load("user", userKey, False)
            Dim tzOffset As Long = dbUser.TimeZoneIndex

            ' A new key recorded here goes into newKeys but is not returned in this response.
            Call updateRate(Rate, tzOffset, True)

            Return setResponse()

        End Function
        '-------------------------------------------------------------------------------

        '-------------------------------------------------------------------------------
        ' Function: DeleteRate
        '-------------------------------------------------------------------------------
        Private Sub deleteRate(ByVal Rate As ASObject)
            ' Load  Input Params
            With d
                ' Deletes by key alone, with no company check in this method.
                .RemoveParameters(False)
                ' A blank key is sent as 0.
                .AddParameter("@CurrencyRateKey", SqlDbType.Int, 16, u.OverrideBlank(Rate.Item("CurrencyRateKey"), 0, ""), 0, 0)
                .ExecNonQuery("sptCurrencyRateDelete")

            End With
        End Sub
        '-------------------------------------------------------------------------------

        '-------------------------------------------------------------------------------
        ' Function: DeleteData
        '-------------------------------------------------------------------------------
        Public Overrides Function deleteData(ByVal request As ASObject) As ASObject
            '------------------------------------------------------------
            ' Initialize Request
            '------------------------------------------------------------
            If initRequest(request, True, False) = False Then
                ' Only validates the request; rates are deleted through updateData's deletedItems
                ' list.
                Return response
            End If

            '------------------------------------------------------------
            ' Return Object
            '------------------------------------------------------------
            Return setResponse()
            '------------------------------------------------------------
        End Function
        '-------------------------------------------------------------------------------
        '-----------------------------------------------------------------------------------------
#End Region

#Region "Shared Functions"

        ''' <summary>
        ''' Certificate callback holder installed by httpPostXML.
        ''' </summary>
        Public Class CertAllPolicy
            Public Function CheckValidationResult(ByVal sender As Object, ByVal certificate As System.Security.Cryptography.X509Certificates.X509Certificate, ByVal chain As System.Security.Cryptography.X509Certificates.X509Chain, ByVal sslPolicyErrors As System.Net.Security.SslPolicyErrors) As Boolean
                ' Accepts a server certificate only when SslPolicyErrors reports no problems at
                ' all, so a name mismatch or an untrusted chain fails the HTTPS call.
                Return sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
            End Function

        End Class

#End Region

End Class
End Namespace
