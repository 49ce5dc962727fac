' Exposes currency exchange rates over the API. GET reads rates through CurrencyRate and returns
' them as a list under the currencyRate key. POST and PUT run each submitted row through an EDI
' currency-rate import and report a success or an error for each row. Both write handlers share
' the same batch guard of one to 100 rows and the same field mapping in addCurrencyRatesFields, so
' they currently behave the same. Results and errors build up through the base class's data,
' appendSuccess and appendError rather than through return values.
Imports System.Web
Imports System.Web.Script.Serialization
Imports Newtonsoft.Json.Linq
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports WJAPP.Framework
Imports MELVOTRO.Modules.Admin.GL
Imports System.IO

Namespace WJAPP.API

	Public Class CurrencyRatesX
		Inherits APIBase

		Public Sub New(path As String)
			Me.path = path
		End Sub

		Public Overrides Sub deleteHandler()
		End Sub

		Public Overrides Sub getHandler()
			Dim rc As New RemoteObjectRequest(companyKey, userKey)
			Dim ctrlIDList As Array = u.OverrideBlank(path).Split("/")
			Dim currencyRateCls As New CurrencyRate
			Dim dt As New DataTable

			' Missing query values become empty strings. The lower-cased names still match because
			' QueryString lookups ignore case.
			Dim currencyID As String = u.OverrideNull(request.QueryString("currencyID"), "")
      Dim startDate As String = u.OverrideNull(request.QueryString("startDate".ToLower()), "")
      Dim endDate As String = u.OverrideNull(request.QueryString("endDate".ToLower()), "")
			Try
				' Any query key at all, including isZap on its own, selects the filtered lookup.
				' With no keys, every rate is fetched from the list result instead.
				If request.QueryString.HasKeys() Then
					rc.clearParams()
          rc.addParam("CurrencyID", currencyID)
          rc.addParam("StartDate", startDate)
          rc.addParam("EndDate", endDate)

          Dim obj As ASObject = currencyRateCls.getRates(rc)
          dt = obj("data")("rates")
				Else
					rc.clearParams()
					Dim obj As ASObject = currencyRateCls.getAllRates(rc)
					dt = obj("data")("list")
				End If

				' isZap=1 wraps the whole row list in a one-element array, so the payload becomes
				' [[rows]] instead of [rows]. Any other value leaves the list unwrapped.
				If u.OverrideBlank(request.QueryString("isZap"), 0, "") = 1 Then
					Dim response As New ArrayList
					response.Add(getArrayListFromDataTable(dt))
					data.Add("currencyRate", response)
				Else
					data.Add("currencyRate", getArrayListFromDataTable(dt))
				End If

			Catch ex As Exception
				' Any failure is reported as a 500 carrying the exception message, including a
				' result that lacks the expected data entry.
				appendError("Unknown error: " & ex.Message, "", 500, StatusCodes.Empty)
			Finally

			End Try
		End Sub

		Public Overrides Sub postHandler()
			Dim ediImport As New EDI(EDI.ImportType.CurrencyRates, companyKey, userKey)
			Dim response As New ASObject
			Dim resultData As New ASObject
			Dim singleData As New ASObject

			' A batch of more than 100 rows is refused with 429, and an empty batch with 400. In
			' both cases no row is processed.
			If parms("array").Length > 100 Then
				response.Clear()
				response.Add("error", responseErrors("-500", "currencyRates"))
				appendError(response)
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
			ElseIf parms("array").Length = 0 Then
				response.Clear()
				response.Add("error", responseErrors("-501", "currencyRates"))
				appendError(response)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Else
				' Each row is imported on its own, so a failing row records an error and the loop
				' goes on to the next row. New objects on each pass keep one row's result out of
				' the next.
				For Each row In parms("array")
					response = New ASObject
					resultData = New ASObject
					singleData = New ASObject

					addCurrencyRatesFields(singleData, row)

					resultData = ediImport.ProcessData(singleData)

					If resultData.ContainsKey("errors") Then
						Dim _response As New ASObject

						' A non-blank gridKey from the row replaces the shared gridKey before the
						' error is built. Otherwise the value left by an earlier row stays.
						If u.OverrideBlank(row("gridKey")).Length > 0 Then gridKey = row("gridKey")

						_response.Add("error", responseErrors(resultData, "currencyRates", StatusCodes.BAD_REQUEST))
						appendError(_response)
					Else
						If resultData.ContainsKey("CurrencyRateKey") Then
							' The new key is returned encrypted, and only when the import reports
							' one.
							response.Add("currencyRateKey", Encrypt(resultData("CurrencyRateKey")))
						End If

						response.Add("data", row)
						appendSuccess(response)
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Mirrors postHandler step for step. Nothing here tells an update apart from an insert.
		''' </summary>
		Public Overrides Sub putHandler()
			Dim ediImport As New EDI(EDI.ImportType.CurrencyRates, companyKey, userKey)
			Dim response As New ASObject
			Dim resultData As New ASObject
			Dim singleData As New ASObject

			If parms("array").Length > 100 Then
				response.Clear()
				response.Add("error", responseErrors("-500", "currencyRates"))
				appendError(response)
				setupResponse(context, StatusCodes.TOO_MANY_REQUESTS, 0, "application/json")
			ElseIf parms("array").Length = 0 Then
				response.Clear()
				response.Add("error", responseErrors("-501", "currencyRates"))
				appendError(response)
				setupResponse(context, StatusCodes.BAD_REQUEST, 0, "application/json")
			Else
				For Each row In parms("array")
					response = New ASObject
					resultData = New ASObject
					singleData = New ASObject

					addCurrencyRatesFields(singleData, row)

					resultData = ediImport.ProcessData(singleData)

					If resultData.ContainsKey("errors") Then
						Dim _response As New ASObject

						If u.OverrideBlank(row("gridKey")).Length > 0 Then gridKey = row("gridKey")

						_response.Add("error", responseErrors(resultData, "currencyRates", StatusCodes.BAD_REQUEST))
						appendError(_response)
					Else
						If resultData.ContainsKey("CurrencyRateKey") Then
							response.Add("currencyRateKey", Encrypt(resultData("CurrencyRateKey")))
						End If

						response.Add("data", row)
						appendSuccess(response)
					End If
				Next
			End If
		End Sub

		''' <summary>
		''' Copies the request row's camel-case fields into the Pascal-case names the import uses,
		''' plus the handler's isImport flag. GLCompanyKey is targeted twice: first from
		''' glCompanyName, then from glCompanyKey with an extra True argument.
		''' </summary>
		Private Sub addCurrencyRatesFields(ByVal dest As ASObject, ByVal src As Object)
			dest("isImport") = Me.isImport
			addField(dest, src, "GLCompanyKey", "glCompanyName")
			addField(dest, src, "GLCompanyKey", "glCompanyKey", True)
			addField(dest, src, "EffectiveDate", "effectiveDate")
			addField(dest, src, "ExchangeRate", "exchangeRate")
			addField(dest, src, "CurrencyID", "currencyID")
			addField(dest, src, "ToCurrencyID", "toCurrencyID")
		End Sub
	End Class

End Namespace
