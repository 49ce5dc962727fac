' Produces the multi-currency realized gain report from the spRptMCRealizedGain stored procedure.
' The Flash-facing run method renders it, and getData(request) returns the raw table with its
' conditions. Both entry points call initReport first and then the private getData. That method
' binds the request parameters, runs the procedure and, only when rows come back, records
' localized condition lines describing the filters. The GL company logo that getData looks up is
' held in a field and handed to the report object afterwards, so getData must run before the logo
' is assigned.
Imports com.TheSilentGroup.Fluorine

Namespace Reports.StandardReports

    Public Class FinancialMCRealized
        Inherits Framework.StandardReportBase

#Region " Declarations "

        ''' <summary>
        ''' Set by getData from the request and read back when choosing the company condition text.
        ''' </summary>
        Private useGLCompany As Boolean
        Private glReportLogo As String = String.Empty
        Private glCompanyKey As Long
#End Region

#Region "Run Methods"

        ''' <summary>
        ''' Loads translations before initReport so the numbered condition keys used in getData can
        ''' be resolved. A caught exception or a getData error leaves errorsExist set, which skips
        ''' rendering but still stamps the end time and returns the response.
        ''' </summary>
        Public Overrides Function run(ByVal request As ASObject) As ASObject
            loadLanguage("{'S_35139':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35139,'ES':'Empresa: ','FR':'Société: '},'S_35133':{'text':'Include Unposted Transactions','DE':'Nicht gebuchte Buchungen einschließen','stringKey':35133,'ES':'Incluir transacciones no contabilizadas','FR':'Inclure les transactions nonpostées'},'S_35132':{'text':'Using Posting Date','DE':'Verwenden des Buchungsdatums','stringKey':35132,'ES':'Uso de la fecha de contabilización','FR':'Utilisation de la date d’affichage'},'S_35131':{'text':'Using Invoice Date','DE':'Verwenden des Rechnungsdatums','stringKey':35131,'ES':'Uso de la fecha de la factura','FR':'Utilisation de la date de facture'},'S_35130':{'text':'End Date ','DE':'Enddatum ','stringKey':35130,'ES':'Fecha de finalización ','FR':'Date de fin '},'S_35137':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':35137,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_35136':{'text':'Currency ','DE':'Währung ','stringKey':35136,'ES':'Moneda ','FR':'Monnaie '},'S_35135':{'text':'All Currencies','DE':'Alle Währungen','stringKey':35135,'ES':'Todas las monedas','FR':'Toutes les devises'},'S_35129':{'text':'Start Date ','DE':'Startdatum ','stringKey':35129,'ES':'Fecha de inicio ','FR':'Date de début '},'S_35128':{'text':'Date Range: All ','DE':'Datumsbereich: Alle ','stringKey':35128,'ES':'Intervalo de fechas: Todos ','FR':'Plage de date: Tous les '},'S_35134':{'text':'Posted Transactions Only','DE':'Nur gebuchte Buchungen','stringKey':35134,'ES':'Solo transacciones registradas','FR':'Transactions affichées uniquement'},'S_35138':{'text':'Company Is Blank','DE':'Unternehmen ist leer','stringKey':35138,'ES':'La empresa está en blanco','FR':'Société est vide'}}")
            If Not initReport(request) Then Return response
            Try
                Dim dv As DataView = getData()

                reportName = "FinancialMCRealized"
                rpt = New rptFinancialMCRealized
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
        ''' Returns a copy of the data instead of rendering it, along with the condition lines that
        ''' the report would show.
        ''' </summary>
        Public Function getData(ByVal request As ASObject) As ASObject
            If Not initReport(request) Then Return response
            Dim dv As DataView = getData()
            If errorsExist Then Return response
            addTable(dv.ToTable.Copy, "table")
            data.Add("conditions", conditions)
            Return setResponse()
        End Function

#End Region

#Region "Data"
        Private Function getData() As DataView
            Dim dtvw As New DataView
            Try
                ' Falls back to -1 for GLCompanyKey and 0 for Range and UseGLCompany when these
                ' are blank.
                useGLCompany = u.OverrideBlank(parms("UseGLCompany"), 0, "")
                glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), -1, "")
                Dim nCurrentRange As Integer = u.OverrideBlank(parms("Range"), 0, "")

                d.RemoveParameters()
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                ' When GL company filtering is off, -1 is sent regardless of the requested key,
                ' which matches the "All Companies" value used below.
                If useGLCompany Then
                    d.AddParameter("@GLCompanyKey", glCompanyKey)
                Else
                    d.AddParameter("@GLCompanyKey", -1L)
                End If
                d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                d.AddParameter("@CurrencyID", SqlDbType.VarChar, u.DBValue(u.OverrideBlank(parms("CurrencyID"), "")))
                d.AddParameter("@DateOption", SqlDbType.Int, u.OverrideBlank(parms("DateOption"), 0, ""))
                d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
                d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
                d.AddParameter("@PostStatus", SqlDbType.Int, u.OverrideBlank(parms("PostStatus"), 0, ""))

                dtvw = d.ExecuteDataView("spRptMCRealizedGain")

                ' Condition lines are added only when the procedure returned rows; otherwise the
                ' request fails with "No Data Found".
                If d.Populated Then
                    ' A Range of 0 means no date limits, so only the "All" line is shown; any
                    ' other value prints both formatted dates.
                    If nCurrentRange = 0 Then
                        ' Each condition starts with a string key that appears in the table loaded
                        ' in run, followed by the default text.
                        addCondition("|35128|Date Range: All |", 100)
                    Else
                        addCondition("|35129|Start Date |" & u.FormatDate(parms("StartDate"), culture), 100)
                        addCondition("|35130|End Date |" & u.FormatDate(parms("EndDate"), culture), 100)
                    End If


                    ' DateOption 0 and 1 get a line; any other value adds no date-basis condition.
                    If u.OverrideBlank(parms("DateOption"), 0, "") = 0 Then
                        addCondition("|35131|Using Invoice Date|", 100)
                    ElseIf u.OverrideBlank(parms("DateOption"), 0, "") = 1 Then
                        addCondition("|35132|Using Posting Date|", 100)
                    End If

                    ' A PostStatus of 0, which is also the value for a blank entry, means unposted
                    ' rows are included; any other value is described as posted only.
                    If u.OverrideBlank(parms("PostStatus"), 0, "") = 0 Then
                        addCondition("|35133|Include Unposted Transactions|", 100)
                    Else
                        addCondition("|35134|Posted Transactions Only|", 100)
                    End If

                    If u.OverrideBlank(parms("CurrencyID"), "").Length = 0 Then
                        addCondition("|35135|All Currencies|", 100)
                    Else
                        addCondition("|35136|Currency |" & u.OverrideBlank(parms("CurrencyID"), ""), 100)
                    End If

                    If useGLCompany Then
                        ' A key of -1 means all companies and 0 means a blank company. Any other
                        ' key is looked up to print its name and to capture its report logo for
                        ' run.
                        Select Case glCompanyKey
                            Case -1
                                addCondition("|35137|All Companies|", 100)
                            Case 0
                                addCondition("|35138|Company Is Blank|", 100)
                            Case Else
                                Dim dr As DataRow = f.GetGLCompanyRow(glCompanyKey)
                                addCondition("|35139|Company: |" & u.OverrideNull(dr("GLCompanyName"), ""), 100)
                                glReportLogo = u.OverrideNull(dr("ReportLogo"), "")
                        End Select
                    End If


                Else
                    appendError("No Data Found")

                End If
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            ' An empty DataView comes back if the query threw before assigning the result.
            Return dtvw
        End Function

#End Region

    End Class

End Namespace
