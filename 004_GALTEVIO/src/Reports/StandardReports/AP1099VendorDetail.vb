' Builds the 1099 vendor detail report. It reads request parameters and records readable filter
' conditions. It then loads the chosen payment types into a temporary table and runs
' spRpt1099Detail, whose rows become the report's data source. Automatic connection closing stays
' off from before the temp table is created until that procedure returns, so the session-scoped
' table still exists when it runs. A no-data result or an oversized scheduled run adds an error
' that skips rendering, and the end time is recorded in either case.
#Region " Imports "

Imports com.TheSilentGroup.Fluorine

#End Region

Namespace Reports.StandardReports

    Public Class AP1099VendorDetail

        Inherits GALTEVIO.Reports.Framework.StandardReportBase

#Region " Public Methods "

        Public Overrides Function run(ByVal request As ASObject) As ASObject

            loadLanguage("{'S_36789':{'text':'Credit Card Payments included','DE':'Kreditkartenzahlungen inklusive','stringKey':36789,'ES':'Pagos con tarjeta de crédito incluidos','FR':'Paiements par carte de crédit inclus'},'S_34878':{'FR':'Société: ','stringKey':34878,'text':'Company: ','ES':'Empresa: ','DE':'Unternehmen: '},'S_34879':{'FR':'Aucune entreprise spécifiée ','stringKey':34879,'text':'No company specified ','ES':'No se especificó ninguna empresa ','DE':'Kein Unternehmen angegeben '},'S_34876':{'FR':'Date de début: ','stringKey':34876,'text':'Start Date: ','ES':'Fecha de inicio: ','DE':'Startdatum: '},'S_34877':{'FR':'Date de fin: ','stringKey':34877,'text':'End Date: ','ES':'Fecha de finalización: ','DE':'Enddatum: '},'S_34875':{'FR':'Montant minimum ','stringKey':34875,'text':'Minimum Amount = ','ES':'Importe mínimo ? ','DE':'Mindestbetrag = '}}")

            ' When initialisation fails, the response is returned at once and none of the steps
            ' below run.
            If Not initReport(request) Then Return response


            'Customization for report
            reportName = "AP1099VendorDetail"

            'Instantiate the report

            rpt = New rpt1099Detail()

            'GetPassed Parameters

            Dim iGLCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), -1L, "")

            ' Filled only when a positive company key is passed; otherwise it stays unset and is
            ' never read.
            Dim drGLCompany As DataRow


            'Set filter conditions

            Dim sPaymentTypes As String = u.OverrideBlank(parms("PaymentTypes"), "")
            ' The names arrive pipe-delimited, so "Check|Wire|" becomes "Check, Wire, " here, and
            ' the trailing separator is trimmed below to give "Check, Wire".
            Dim sPaymentTypeNames As String = u.OverrideBlank(parms("PaymentTypeNames"), String.Empty).ToString().Replace("|", ", ")

            If sPaymentTypeNames.Length > 0 Then
                'remove final comma
                If sPaymentTypeNames.EndsWith(", ") Then
                    sPaymentTypeNames = sPaymentTypeNames.Substring(0, sPaymentTypeNames.Length - 2)
                    addCondition(String.Concat("|0|Include PaymentTypes: |", sPaymentTypeNames))
                Else
                    addCondition(String.Concat("|0|Include PaymentTypes: |", sPaymentTypeNames))
                End If
            End If

            ' Each condition has the form "|key|text|value"; the key matches a string loaded
            ' above, such as 34875, while 0 marks a line with no loaded translation.
            addCondition("|34875|Minimum Amount = |" & u.OverrideBlank(parms("MinAmount"), 0L, ""))

            addCondition("|34876|Start Date: |" & u.FormatDate(parms("StartDate"), culture))
            addCondition("|34877|End Date: |" & u.FormatDate(parms("EndDate"), culture))

            If u.OverrideBlank(parms("IncludeCCPayments"), 0L, "") <> 0 Then
                addCondition("|36789|Credit Card Payments included|")
            End If

            ' Keeps one open connection across the temp-table statements and the main query.
            d.AutoCloseConnection = False

            d.RemoveParameters()
            ' A # table lives only for this connection's session, which is why the connection must
            ' not close before the report query.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #PaymentTypes (PaymentType int NULL)", True)

            If sPaymentTypes <> "" Then
                Dim vTypes() As String
                vTypes = sPaymentTypes.Split(",")
                Dim iType As Integer

                For i As Integer = 0 To vTypes.Length - 1
                    iType = u.OverrideBlank(vTypes(i), 0L, "")
                    ' Entries below -1 are skipped. Each value is converted to an integer before
                    ' it is built into the INSERT text.
                    If iType >= -1 Then
                        d.RemoveParameters(False)
                        d.ExecNonQuery(CommandType.Text, "INSERT #PaymentTypes (PaymentType) VALUES (" & iType.ToString & ")", True)
                    End If
                Next
            End If

            'Get GLCompany object
            If iGLCompanyKey > 0 Then
                d.RemoveParameters(False)
                d.AddParameter("@GLCompanyKey", SqlDbType.Int, iGLCompanyKey)
                drGLCompany = d.ExecuteDataRow("sptGLCompanyGet")
                If d.Populated Then
                    addCondition("|34878|Company: |" & u.OverrideNull(drGLCompany("CompanyName"), ""))
                End If
            End If

            ' A blank company parameter becomes -1, so it adds neither this condition nor the
            ' company name; only an explicit 0 shows "No company specified".
            If iGLCompanyKey = 0 Then
                addCondition("|34879|No company specified |")
            End If

            d.RemoveParameters()

            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)

            d.AddParameter("@MinAmount", SqlDbType.Money, u.OverrideBlank(parms("MinAmount"), 0L, ""))

            d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
            d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
            d.AddParameter("@GLCompanyKey", iGLCompanyKey)
            d.AddParameter("@UserKey", userKey)
            d.AddParameter("@IncludeCCPayments", u.OverrideBlank(parms("IncludeCCPayments"), 0L, ""))
            dv = d.ExecuteDataView("spRpt1099Detail")

            ' Restored once the last query that needs the temporary table has run.
            d.AutoCloseConnection = True

            'Populate the report datasource (assuming a typed data object by default)

            If d.Populated Then

                'Generate error if report is scheduled and dataview is greater than 5000
                If u.OverrideNull(calendarReportKey, 0L) > 0 And dv.Count > 5000 Then

                    appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")

                Else
                    rpt.conditions = conditions
                    rpt.DataSource = dv
                End If
            Else

                appendError("No Data Found", "row")

            End If

            ' Any error appended above, such as no data or the row limit, stops rendering, but the
            ' end time is still set.
            If Not errorsExist Then
                runReport()
            End If

            setEndTime()

            Return response

        End Function

#End Region

    End Class

End Namespace
