' Runs spMeldeVioPLClient with company, GL company, date range and sales person filters, and
' delivers the result three ways. run feeds the rows to a rendered report, getData(request)
' returns them as a table, and getDataForScreen(request) returns the first two result sets as
' projects and users tables. The two private helpers build the same parameter list and condition
' lines, and they set useGLCompany, glCompanyKey, glReportLogo and dtUsers for the public methods
' to read afterwards. Failures, including exceptions, are appended as errors rather than thrown.
Imports com.TheSilentGroup
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
    Public Class SolroRixClientPL
        Inherits StandardReportBase

        Private useGLCompany As Boolean
        ''' <summary>
        ''' Assigned only when a specific GL company key (neither -1 nor 0) is used and rows came
        ''' back. Otherwise it keeps its current value, which is String.Empty on a new instance.
        ''' </summary>
        Private glReportLogo As String = String.Empty
        Private glCompanyKey As Long
        ''' <summary>
        ''' Filled by the private getDataForScreen from the second result set, or with an empty
        ''' table. getDataForScreen(request) reads it straight afterwards.
        ''' </summary>
        Private dtUsers As DataTable

        Public Overrides Function run(request As Fluorine.ASObject) As Fluorine.ASObject
            ' Condition texts are keyed S_ plus a number, with German, Spanish and French
            ' versions. The numbers match those embedded in the addCondition strings below, for
            ' example 35071 for the Date Range: All line. Only run loads this table.
            loadLanguage("{'S_35075':{'text':'Company Is Blank','DE':'Unternehmen ist leer','stringKey':35075,'ES':'La empresa está en blanco','FR':'Société est vide'},'S_35072':{'text':'Start Date ','DE':'Startdatum ','stringKey':35072,'ES':'Fecha de inicio ','FR':'Date de début '},'S_35073':{'text':'End Date ','DE':'Enddatum ','stringKey':35073,'ES':'Fecha de finalización ','FR':'Date de fin '},'S_35071':{'text':'Date Range: All ','DE':'Datumsbereich: Alle ','stringKey':35071,'ES':'Intervalo de fechas: Todos ','FR':'Plage de date: Tous les '},'S_35076':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35076,'ES':'Empresa: ','FR':'Société: '},'S_35077':{'text':'Sales Person: ','DE':'Vertriebsperson: ','stringKey':35077,'ES':'Persona de Ventas: ','FR':'Personne de vente : '},'S_35074':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':35074,'ES':'Todas las empresas','FR':'Toutes les entreprises'}}")
            If initReport(request) Then
                Try
                    Dim dv As DataView = getData()
                    reportName = "SolroRixClientPL"
                    ' getData must run before these assignments because it fills conditions and
                    ' glReportLogo. An exception here is appended as an error, which then stops
                    ' runReport.
                    rpt.conditions = conditions
                    rpt.DataSource = dv
                    rpt.msGLCompanyLogo = glReportLogo
                Catch ex As Exception
                    appendError(ex.Message, "row")
                End Try

                If Not errorsExist Then runReport()
                setEndTime()
            End If
            Return response
        End Function

        Public Function getData(ByVal request As Fluorine.ASObject) As Fluorine.ASObject
            If initReport(request) Then
                Dim dv As DataView = getData()
                ' A failed query leaves an error appended, so the response returns without a
                ' table. Otherwise the view is copied into a DataTable under the key table, with
                ' the condition list alongside it.
                If errorsExist Then Return response
                addTable(dv.ToTable().Copy(), "table")
                data.Add("conditions", conditions)

                Return setResponse()
            End If
            Return response
        End Function

        Public Function getDataForScreen(request As Fluorine.ASObject) As Fluorine.ASObject
            If initReport(request) Then
                ' The parameterless call resolves to the private overload. That overload also sets
                ' dtUsers, which the next lines send as users.
                Dim dt As DataTable = getDataForScreen()
                addTable(dt, "projects")
                addTable(dtUsers, "users")
                data.Add("conditions", conditions)

                Return setResponse()
            End If
            Return response
        End Function

        ''' <summary>
        ''' When the query fails or throws, an empty DataView is returned, so callers rely on
        ''' errorsExist rather than on the result.
        ''' </summary>
        Private Function getData() As DataView
            Dim results As New DataView
            Try

                useGLCompany = u.OverrideBlank(parms("UseGLCompany"), 0)
                glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), -1)
                Dim dateRangeKey As Integer = u.OverrideBlank(parms("DateRangeKey"), 0)


                d.RemoveParameters()

                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                ' @AddUsers is 1 in both helpers, but only getDataForScreen keeps a second result
                ' set, as dtUsers.
                d.AddParameter("@AddUsers", SqlDbType.Int, CObj(1))

                ' When useGLCompany is False, -1 is sent whatever GLCompanyKey holds, and no
                ' company condition is added.
                If useGLCompany Then
                    d.AddParameter("@GLCompanyKey", glCompanyKey)
                Else
                    d.AddParameter("@GLCompanyKey", -1)
                End If
                d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
                d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
                d.AddParameter("@SalesPersonKey", SqlDbType.Int, u.DBValue(parms("SalesPersonKey")))
                d.AddParameter("@Debug", 0)

                results = d.ExecuteDataView("spMeldeVioPLClient")

                If d.Populated Then
                    ' A dateRangeKey of 0 prints Date Range: All. Any other value prints both the
                    ' start and end dates, formatted with culture.
                    If dateRangeKey = 0 Then
                        addCondition("|35071|Date Range: All |", 100)
                    Else
                        addCondition("|35072|Start Date |" & u.FormatDate(parms("StartDate"), culture, 0), 100)
                        addCondition("|35073|End Date |" & u.FormatDate(parms("EndDate"), culture, 0), 100)
                    End If

                    If useGLCompany Then
                        ' A key of -1 gives All Companies and 0 gives Company Is Blank. Any other
                        ' key looks up that GL company row.
                        Select Case glCompanyKey
                            Case -1
                                addCondition("|35074|All Companies|", 100)
                            Case 0
                                addCondition("|35075|Company Is Blank|", 100)
                            Case Else
                                ' The GL company row supplies both the name shown in the condition
                                ' and the logo that run passes to rpt.msGLCompanyLogo.
                                Dim glRow As DataRow = f.GetGLCompanyRow(glCompanyKey)
                                addCondition("|35076|Company: |" & u.OverrideNull(glRow("GLCompanyName"), ""), 100)
                                glReportLogo = u.OverrideNull(glRow("ReportLogo"), "")
                        End Select
                    End If
                Else
                    appendError("No Data Found", "row")
                End If
            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try
            Return results
        End Function

        ''' <summary>
        ''' Sends the same parameters as getData, but keeps the whole DataSet so the users result
        ''' set survives. It also reads SalesPersonName, which getData does not.
        ''' </summary>
        Private Function getDataForScreen() As DataTable
            Dim ds As New DataSet()
            Dim dateRangeKey As Integer
            Dim salesPersonName As String = ""
            Try

                useGLCompany = u.OverrideBlank(parms("UseGLCompany"), 0)
                glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), -1)
                dateRangeKey = u.OverrideBlank(parms("DateRangeKey"), 0)
                salesPersonName = u.OverrideBlank(parms("SalesPersonName"), "")


                d.RemoveParameters()

                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                d.AddParameter("@AddUsers", SqlDbType.Int, CObj(1))

                If useGLCompany Then
                    d.AddParameter("@GLCompanyKey", glCompanyKey)
                Else
                    d.AddParameter("@GLCompanyKey", -1)
                End If
                d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
                d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
                d.AddParameter("@SalesPersonKey", SqlDbType.Int, u.DBValue(parms("SalesPersonKey")))
                d.AddParameter("@Debug", 0)

                ds = d.ExecuteDataset("spMeldeVioPLClient")

                If d.Populated Then
                    If dateRangeKey = 0 Then
                        addCondition("|35071|Date Range: All |", 100)
                    Else
                        addCondition("|35072|Start Date |" & u.FormatDate(parms("StartDate"), culture, 0), 100)
                        addCondition("|35073|End Date |" & u.FormatDate(parms("EndDate"), culture, 0), 100)
                    End If

                    If useGLCompany Then
                        Select Case glCompanyKey
                            Case -1
                                addCondition("|35074|All Companies|", 100)
                            Case 0
                                addCondition("|35075|Company Is Blank|", 100)
                            Case Else
                                Dim glRow As DataRow = f.GetGLCompanyRow(glCompanyKey)
                                addCondition("|35076|Company: |" & u.OverrideNull(glRow("GLCompanyName"), ""), 100)
                                glReportLogo = u.OverrideNull(glRow("ReportLogo"), "")
                        End Select
                    End If

                    ' The condition appears only for a non-empty name. The filtering itself is
                    ' done by @SalesPersonKey.
                    If salesPersonName.Length > 0 Then
                        addCondition("|35077|Sales Person: |" & salesPersonName, 100)
                    End If
                Else
                    appendError("No Data Found", "row")
                End If
            Catch ex As Exception
                appendError(ex.Message, "row")
            End Try

            ' These lines run after the Try. After an exception, ds is still the empty DataSet
            ' created above, so dtUsers becomes an empty table and an empty DataTable is returned.
            If ds.Tables.Count > 1 Then dtUsers = ds.Tables(1) Else dtUsers = New DataTable()
            If ds.Tables.Count = 0 Then Return New DataTable()
            Return ds.Tables(0)

        End Function

    End Class
End Namespace
