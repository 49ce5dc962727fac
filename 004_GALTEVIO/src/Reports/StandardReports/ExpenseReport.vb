' Fills an expense report for one expense envelope and runs it. If initReport fails, the response
' returns at once; otherwise decimal places come from the company preference row, and a separate
' query decides whether currency symbols are removed. runReport executes only when no error was
' appended, and setEndTime runs on every path past a successful init.
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports

    Public Class ExpenseReport
        Inherits StandardReportBase
        Private cache As New GALTEVIO.Framework.Functions
        Private db As GALTEVIO.Framework.DAL = d

        Public Overrides Function run(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initReport(request) Then
                Return response
            End If

            reportName = "ExpenseReport"
            rpt = New rptExpenseReport(companyKey)
            rpt.userKey = userKey

            Dim drCompanyPrefs As DataRow
            ' Both stay 2 when the company has no preference row or the columns are null.
            Dim pou As Integer = 2 'default to 2 decimal places
            Dim pos As Integer = 2 'default to 2 decimal places
            Dim bWriteNoCurrency As Boolean = False
            Dim sSql As String
            Dim iValue As Int16 = 0

            drCompanyPrefs = cache.GetPreferenceRow(companyKey)
            If Not IsNothing(drCompanyPrefs) Then
                pou = OverrideNull(drCompanyPrefs("POUnitCostDecimalPlaces"), 2)
                pos = OverrideNull(drCompanyPrefs("POQtyDecimalPlaces"), 2)
            End If

            rpt.UnitCostDecimalPlaces = pou
            rpt.QtyDecimalPlaces = pos

			' A null ShowCurrencySymbols reads as 1, meaning symbols are shown.
			sSql = "Select isnull(ShowCurrencySymbols, 1) as ShowCurrencySymbols from tPreference (nolock) where CompanyKey = " & companyKey
			db.RemoveParameters(False)
			Dim oValue As Object = db.ExecScalar(CommandType.Text, sSql)
			' When no preference row exists, the scalar is Nothing and symbols are shown.
			If IsNothing(oValue) Then iValue = 1 Else iValue = oValue
			' Symbols are removed when the preference is 0 or the culture value equals 14337. A
			' blank culture is read as 1033.
			If iValue = 0 Or OverrideBlank(permissions.Culture, 1033, "") = 14337 Then bWriteNoCurrency = True

			' load the data table filtering by key parameter if any
			db.AddParameter("@ExpenseEnvelopeKey", OverrideBlank(parms("ExpenseEnvelopeKey"), 0, ""), 0, 0)
            dv = db.ExecuteDataView("spvExpenseReportGet")

            If db.Populated Then
                rpt.mbRemoveCurrencyFormats = bWriteNoCurrency
                ' The logo is taken from the first row only.
                rpt.msGLCompanyLogo = OverrideNull(dv.Item(0)("ReportLogo"), "")
                rpt.DataSource = dv
            Else
                appendError("No Data Found")
            End If


            ' An empty result appends "No Data Found", so the report is not run in that case.
            If Not errorsExist Then
                runReport()
            End If

            setEndTime()

            Return response
        End Function

    End Class
End Namespace
