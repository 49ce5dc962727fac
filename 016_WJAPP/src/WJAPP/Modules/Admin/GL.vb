' Serves client requests for general-ledger admin settings: loading tracking options, listing a
' company's currencies, and assigning or unassigning currencies. Each entry point first calls
' initRequest and returns the response as is if that fails. It then uses the shared command d,
' clearing its parameters before every stored-procedure call so values from the previous call are
' not sent again. Results go into data under fixed keys, and response is returned; addCurrency and
' removeCurrency write nothing to data.
Option Explicit On


Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports MELVOTRO

Namespace WJAPP.Modules.Admin

	Partial Public Class GL
		Inherits RemoteObjectHandler
		Implements IValidation

		Public Function loadGLTrackingOptions(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True, False) Then Return response

			' Unlike the other methods here, this one also requires the adminsetup_GLSettings
			' right and returns an access-denied response without it.
			If Not hasRight("adminsetup_GLSettings", True) Then Return setResponseAccessDenied()

			' Package and option setup runs only when the loaded flag is not set, so repeat calls
			' skip it and run only the queries below.
			If Not loaded("loaded") Then
				Dim packages As String
				Dim options As String
				Dim appTitles As String

				packages = "adminsetup_templates,prjViewRevenueSource,viewLegacyFields,gl_postjournalentry,wiprev"
				options = "UseBillingTitles,UseGLCompany,JEApprovalEnabled,AvalaraEnabled"
				appTitles = ""

				packageSetup(data, appTitles, packages, options, "", "")
			End If


			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			data("preferences") = u.ASObjectToLocalTime(d.ExecuteASObject("sptPreferenceGetGLOptionsApp"), "ActionDate", timeZoneIndex, 0)

			d.RemoveParameters()
			d.AddParameter("@List", "tGLCompanyMap")
			d.AddParameter("@CheckTime", DBNull.Value)
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", userKey)
			dt = u.TableToLocalTime(d.ExecuteDataTable("spInitLoad"), "ActionDate", timeZoneIndex, 0)
			' Only the row count of the company map is sent, not the rows; 0 means the query
			' returned no map rows.
			data("showTargetGLCompany") = dt.Rows.Count

			d.RemoveParameters()
			d.AddParameter("@List", "tGLCompany")
			d.AddParameter("@CheckTime", DBNull.Value)
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@UserKey", userKey)
			data("glCompanies") = u.TableToLocalTime(d.ExecuteDataTable("spInitLoad"), "ActionDate", timeZoneIndex, 0)

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			' With @Assigned 1 the list holds the company's assigned currencies; the next call
			' with 0 fills availableCurrencies with the rest.
			d.AddParameter("@Assigned", 1L)
			data("currencies") = d.ExecuteDataTable("sptCurrencyCompanyGetList")

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@Assigned", 0L)
			data("availableCurrencies") = d.ExecuteDataTable("sptCurrencyCompanyGetList")

			Return response

		End Function

		Public Function loadCurrencies(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True, False) Then Return response

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@Assigned", 1L)
			data("currencies") = d.ExecuteDataTable("sptCurrencyCompanyGetList")

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@Assigned", 0L)
			data("availableCurrencies") = d.ExecuteDataTable("sptCurrencyCompanyGetList")

			Return response
		End Function

		Public Function addCurrency(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True, False) Then Return response

			Dim currencies As Array = CType(parms("currencies"), Array)
			' One insert runs per element of the currencies array, each with its own CurrencyID;
			' an empty array inserts nothing.
			For Each currency As Object In currencies
				Dim currencyID As String = u.OverrideBlank(currency("CurrencyID"), "")

				d.RemoveParameters()
				d.AddParameter("@CompanyKey", companyKey)
				d.AddParameter("@CurrencyID", currencyID)
				d.ExecNonQuery("sptCurrencyCompanyInsert")
			Next

			Return response
		End Function

		Public Function removeCurrency(ByVal request As ASObject) As ASObject

			If Not initRequest(request, True, False) Then Return response

			' Takes a single CurrencyID, unlike addCurrency, which takes an array.
			Dim currencyID As String = u.OverrideBlank(parms("CurrencyID"), "")

			d.RemoveParameters()
			d.AddParameter("@CompanyKey", companyKey)
			d.AddParameter("@CurrencyID", currencyID)
			d.ExecNonQuery("sptCurrencyCompanyDelete")

			Return response
		End Function

	End Class

End Namespace
