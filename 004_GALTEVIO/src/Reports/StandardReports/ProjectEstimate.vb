' Prints one estimate, chosen by `EstimateKey`, after initializing with the ASPX-caller flag. It
' checks the user's customization and the company's currency-symbol preference, then loads the
' estimate header. If the header marks the estimate as actualized, it switches to the actualized
' report and loads its extra rows. It can log the printing, and finally either exports or runs the
' report when no error exists.
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
	Public Class ProjectEstimate
		Inherits StandardReportBase

		Public Sub New()
			MyBase.New()
		End Sub

		Public Overrides Function run(ByVal request As ASObject) As ASObject
			'Make sure calling caller from ASPX is set to False. 
			Dim bCallerASPX As Boolean = u.OverrideBlank(request("aspxCaller"), False, "")

			If (Not initReport(request, bCallerASPX, False)) Then
				Return response
			End If

			reportName = "ProjectEstimate"
			rpt = New rptEstimate()

			'Different behavior for Selnorex
			Dim db2 As New DBSession()
			db2.Load("user", userKey)
			If db2.HasCustomization("selnorex") Then
				rpt.mbCustomizationSelnorex = True
			End If

			'This block is to remove the currency format from the amounts on the estimate, if necessary
			Dim nPrintCulture As Long = u.OverrideBlank(permissions.printCulture, 1033, "")
			Dim nUsesCurrencySymbol As Short
			Dim sCurrencySymbolSQL As String = "Select isnull(ShowCurrencySymbols, 1) as ShowCurrencySymbols from tPreference (nolock) where CompanyKey = " & companyKey
			Dim bRemoveCurrencyFormats As Boolean
			d.RemoveParameters()
			' The SQL `isnull` covers a null column. The fallback to 1 covers a missing preference
			' row, so symbols are kept by default.
			nUsesCurrencySymbol = If(d.ExecScalar(CommandType.Text, sCurrencySymbolSQL), 1)
			If nUsesCurrencySymbol = 0 Or nPrintCulture = 14337 Then bRemoveCurrencyFormats = True

			' No `RemoveParameters` call follows, so the actualized query below runs with this
			' same `@EstimateKey` parameter.
			d.AddParameter("@EstimateKey", System.Data.SqlDbType.Int, parms.Item("EstimateKey"))
			dv = d.ExecuteDataView("sptEstimateReportHeader")
			If d.Populated Then

				' After `FileSystemSafe`, plus signs and spaces in the estimate number become
				' underscores in the report name.
				reportName &= "_" & u.FileSystemSafe(dv(0)("EstimateNumber").Trim()).Replace("+", "_").Replace(" ", "_")

				Dim nActualized As Integer = u.OverrideNull(dv(0)("Actualized"), 0)
				If nActualized = 1 Then
					rpt = New rptEstimateActualized()
					Dim dvActualized As DataView = d.ExecuteDataView("sptEstimateGetActualizedSelnorex")
					rpt.dvActualized = dvActualized
				End If
				rpt.mbRemoveCurrencyFormats = bRemoveCurrencyFormats
				rpt.conditions = conditions
				rpt.DataSource = dv
				rpt.culture = nPrintCulture
				' A log entry is written only when `logPrinting` is 1. `EstimateKey` and
				' `ProjectKey` must then convert with `CLng`.
				If u.OverrideBlank(parms("logPrinting"), 0, "") = 1 Then
					f.LogEvent(userKey, "Estimate", CLng(parms("EstimateKey")), "Estimate Printed", CLng(parms("ProjectKey")), "Estimate " & u.OverrideBlank(parms("EstimateFullName")).Trim() & " was printed by " & userName)
				End If

			Else
				Me.appendError("No Data Found")
			End If

			If (Not errorsExist) Then
				' The `exportOnly` parameter chooses the export path over rendering.
				If parms("exportOnly") Then
					exportOnly()
				Else
					runReport()
				End If
			End If

			setEndTime()

			Return response

		End Function

	End Class
End Namespace
