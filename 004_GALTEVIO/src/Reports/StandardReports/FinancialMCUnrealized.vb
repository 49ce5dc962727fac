' Produces the multi-currency unrealized gain report as of one date, using exchange rates that the
' caller supplies. The private getData loads those rates into a #currency temporary table on a
' connection that is held open. It then calls spRptMCUnrealizedGain with the report filters and
' records localized condition lines when rows return. run renders the report, and getData(request)
' returns the raw table. loadCurrencyRates separately returns the latest stored rates, which a
' caller can use to build the ExchangeRates parameter. As in the realized report, the company logo
' is only known after getData has run.
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports

    Public Class FinancialMCUnrealized
        Inherits Framework.StandardReportBase

#Region " Declarations "

        ''' <summary>
        ''' Filled from the request in getData and read back when the company condition and logo are
        ''' chosen.
        ''' </summary>
        Private useGLCompany As Boolean
        Private glCompanyKey As Long
        Private glReportLogo As String = String.Empty

#End Region

#Region "Run Methods"

        ''' <summary>
        ''' Translations are loaded first so the condition keys added in getData resolve. Any error
        ''' skips rendering, but the end time is still recorded.
        ''' </summary>
        Public Overrides Function run(ByVal request As ASObject) As ASObject
            loadLanguage("{'S_35149':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35149,'ES':'Empresa: ','FR':'Société: '},'S_35148':{'text':'Company Is Blank','DE':'Unternehmen ist leer','stringKey':35148,'ES':'La empresa está en blanco','FR':'Société est vide'},'S_35143':{'text':'Include Unposted Transactions','DE':'Nicht gebuchte Buchungen einschließen','stringKey':35143,'ES':'Incluir transacciones no contabilizadas','FR':'Inclure les transactions nonpostées'},'S_35142':{'text':'Using Posting Date','DE':'Verwenden des Buchungsdatums','stringKey':35142,'ES':'Uso de la fecha de contabilización','FR':'Utilisation de la date d’affichage'},'S_35141':{'text':'Using Invoice Date','DE':'Verwenden des Rechnungsdatums','stringKey':35141,'ES':'Uso de la fecha de la factura','FR':'Utilisation de la date de facture'},'S_35140':{'text':'As Of Date ','DE':'Zum Zeitpunkt des Datums ','stringKey':35140,'ES':'A partir de la fecha ','FR':'À partir de date '},'S_35147':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':35147,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_35146':{'text':'Currency ','DE':'Währung ','stringKey':35146,'ES':'Moneda ','FR':'Monnaie '},'S_35145':{'text':'All Currencies','DE':'Alle Währungen','stringKey':35145,'ES':'Todas las monedas','FR':'Toutes les devises'},'S_35144':{'text':'Posted Transactions Only','DE':'Nur gebuchte Buchungen','stringKey':35144,'ES':'Solo transacciones registradas','FR':'Transactions affichées uniquement'}}")
            If Not initReport(request) Then Return response
            Try
                Dim dv As DataView = getData()

                reportName = "FinancialMCUnrealized"
                rpt = New rptFinancialMCUnrealized
                rpt.conditions = conditions
                rpt.DataSource = dv
                rpt.msGLCompanyLogo = glReportLogo
            Catch ex As Exception
                appendError(ex.Message)
            End Try
            If Not errorsExist Then runReport()
            setEndTime()
            Return response
        End Function

        ''' <summary>
        ''' Returns a copy of the result table and its conditions without rendering a report.
        ''' </summary>
        Public Function getData(ByVal request As ASObject) As ASObject
            If Not initReport(request) Then Return response
            Dim dv As DataView = getData()
            If errorsExist Then Return response
            addTable(dv.ToTable.Copy, "table")
            data.Add("conditions", conditions)
            Return setResponse()
        End Function

        ''' <summary>
        ''' Looks up the most recent rate per currency for the company, the GL company and the as-of
        ''' date, and returns them as "CurrencyRates". It records no conditions and does not touch
        ''' #currency.
        ''' </summary>
        Public Function loadCurrencyRates(ByVal request As ASObject) As ASObject
            If Not initReport(request) Then Return response
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", companyKey)
            ' A blank GLCompanyKey becomes -1 here; unlike getData, UseGLCompany is not consulted.
            d.AddParameter("@GLCompanyKey", u.OverrideBlank(parms("GLCompanyKey"), -1, ""))
            d.AddParameter("@CurrencyID", u.OverrideBlank(parms("CurrencyID")))
            d.AddParameter("@AsOfDate", u.OverrideBlank(parms("AsOfDate")))
            Dim dt As DataTable = d.ExecuteDataTable("sptCurrencyGetLastRatesAllCurrencies")
            data.Add("CurrencyRates", dt)
            Return setResponse()
        End Function

#End Region

#Region "Data"
        Private Function getData() As DataView
            Dim dtvw As New DataView
            Try
                useGLCompany = u.OverrideBlank(parms("UseGLCompany"), 0, "")
                glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), -1, "")
                ' Each element is read by the keys "CurrencyID" and "ExchangeRate".
                Dim er As Array = parms("ExchangeRates")


                ' A local temporary table lasts only for its connection's session. Automatic
                ' closing is therefore switched off so that #currency and the rows inserted below
                ' remain for the later commands on the same connection. It is turned back on at
                ' the end of the method.
                d.AutoCloseConnection = False
                Dim sql As String = ""
                ' ExchangeRate has seven decimal places, which matches the rounding applied to
                ' each incoming rate.
                sql &= "create table #currency (CurrencyID varchar(30) null, ExchangeRate decimal(24,7) null) "
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, sql)

                ' An empty rate array inserts no rows, and the table is still created.
                For Each o As Object In er
                    ' A missing rate defaults to 1.0, so that currency is valued as if no
                    ' conversion applied. For example, 1.23456789 is stored as 1.2345679.
                    Dim exchangerate As Double = u.OverrideBlank(o("ExchangeRate"), 1.0, "", 7)
                    Dim currencyid As String = u.OverrideBlank(o("CurrencyID"), "")

                    ' The values are passed as parameters instead of being concatenated into the
                    ' SQL text.
                    sql = "insert #currency (CurrencyID , ExchangeRate) values ( "
                    sql &= "@CurrencyID"
                    sql &= ", @ExchangeRate"
                    sql &= ")"
                    d.RemoveParameters()
                    d.AddParameter("@CurrencyID", SqlDbType.VarChar, currencyid)
                    d.AddParameter("@ExchangeRate", SqlDbType.Float, exchangerate)
                    d.ExecNonQuery(CommandType.Text, sql)
                Next

                ' Clears the insert parameters so they do not carry over into the report procedure
                ' call.
                d.RemoveParameters()

                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                ' When GL company filtering is off, -1 is sent, the same value shown below as "All
                ' Companies".
                If useGLCompany Then
                    d.AddParameter("@GLCompanyKey", glCompanyKey)
                Else
                    d.AddParameter("@GLCompanyKey", -1L)
                End If
                d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                d.AddParameter("@CurrencyID", SqlDbType.VarChar, u.DBValue(u.OverrideBlank(parms("CurrencyID"), "")))
                d.AddParameter("@DateOption", SqlDbType.Int, u.OverrideBlank(parms("DateOption"), 0, ""))
                ' There is no start date for an as-of report, so a null is sent, and the as-of
                ' date goes into @EndDate.
                d.AddParameter("@StartDate", SqlDbType.DateTime, System.DBNull.Value)
                d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("AsOfDate")))
                d.AddParameter("@PostStatus", SqlDbType.Int, u.OverrideBlank(parms("PostStatus"), 0, ""))

                dtvw = d.ExecuteDataView("spRptMCUnrealizedGain")

                ' Condition lines are only added when rows are returned; otherwise "No Data Found"
                ' is recorded as an error.
                If d.Populated Then
                    addCondition("|35140|As Of Date |" & u.FormatDate(parms("AsOfDate"), culture), 100)

                    ' Only DateOption values 0 and 1 produce a date-basis line.
                    If u.OverrideBlank(parms("DateOption"), 0, "") = 0 Then
                        addCondition("|35141|Using Invoice Date|", 100)
                    ElseIf u.OverrideBlank(parms("DateOption"), 0, "") = 1 Then
                        addCondition("|35142|Using Posting Date|", 100)
                    End If

                    ' PostStatus 0, including a blank entry, includes unposted transactions.
                    If u.OverrideBlank(parms("PostStatus"), 0, "") = 0 Then
                        addCondition("|35143|Include Unposted Transactions|", 100)
                    Else
                        addCondition("|35144|Posted Transactions Only|", 100)
                    End If

                    ' A blank CurrencyID means every currency is included.
                    If u.OverrideBlank(parms("CurrencyID"), "").Length = 0 Then
                        addCondition("|35145|All Currencies|", 100)
                    Else
                        addCondition("|35146|Currency |" & u.OverrideBlank(parms("CurrencyID"), ""), 100)
                    End If

                    If useGLCompany Then
                        ' A key of -1 means all companies and 0 a blank company. Any other key
                        ' fetches that company's name and the logo that run passes to the report.
                        Select Case glCompanyKey
                            Case -1
                                addCondition("|35147|All Companies|", 100)
                            Case 0
                                addCondition("|35148|Company Is Blank|", 100)
                            Case Else
                                Dim dr As DataRow = f.GetGLCompanyRow(glCompanyKey)
                                addCondition("|35149|Company: |" & u.OverrideNull(dr("GLCompanyName"), ""), 100)
                                glReportLogo = u.OverrideNull(dr("ReportLogo"), "")
                        End Select
                    End If

                Else
                    appendError("No Data Found")

                End If
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            ' This sits after the Try block, so automatic closing is restored even when an
            ' exception was caught.
            d.AutoCloseConnection = True
            Return dtvw
        End Function

#End Region

    End Class

End Namespace
