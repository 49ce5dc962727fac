' Builds a cash projection report from the spRptCashProjection stored procedure, plus a drill-down
' table from spRptCashProjectionDD. Both data paths first turn off AutoCloseConnection and create
' a #GLCompanyKeys temp table from a comma-separated company list. They then run the procedure on
' that same open connection, so the procedure can read the temp table. The private getData splits
' one result set into two views. Type 2 rows feed the report body, and Type 1 and 4 rows, sorted
' by StartDate, become the opening and closing totals that run copies onto the report.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GrapeCity.ActiveReports
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Translate

Namespace Reports.StandardReports
    Public Class FinancialCashProjection
        Inherits GALTEVIO.Reports.Framework.StandardReportBase

#Region "Variables"
        ''' <summary>
        ''' Filter values parsed from the request by getData or getDataDD. run reads iPostStatus,
        ''' iIncludeCredit and iGroupBy only after its call to getData has set them.
        ''' </summary>
        Dim sStartDate As String
        Dim sEndDate As String
        Dim iGroupBy As Integer
        Dim iDelayReceiptsBy As Integer
        Dim iPostStatus As Integer
        Dim iIncludeCredit As Integer
        ''' <summary>
        ''' Separate copy of the full procedure result, filtered to Type 1 and 4 rows. run takes row
        ''' 0 as the period-start AR, AP, Bank and Balance totals and row 1 as the period-end
        ''' totals.
        ''' </summary>
        Dim dvBeginEndPeriod As DataView

        ''' <summary>
        ''' An empty currencyID is shown as the home currency when useMultiCurrency is 1. cashType
        ''' is set and sent only by the drill-down.
        ''' </summary>
        Dim currencyID As String = ""
        Dim cashType As String = ""
        Dim useMultiCurrency As Integer

#End Region

#Region "Run"
        ''' <summary>
        ''' Renders the report. It loads translations, runs getData, adds condition lines, copies
        ''' the summary totals and detail view onto rptCashProjection, and renders only when no
        ''' error has been appended.
        ''' </summary>
        Public Overrides Function run(request As ASObject) As ASObject
            ' Each condition string below has the form "|key|default text|value", and its key
            ' matches one of these loaded entries, such as 35097 for "Company: ".
            loadLanguage("{'S_35103':{'text':'Start Date: ','DE':'Startdatum: ','stringKey':35103,'ES':'Fecha de inicio: ','FR':'Date de début: '},'S_35102':{'text':'Currency: ','DE':'Währung: ','stringKey':35102,'ES':'Moneda: ','FR':'Monnaie: '},'S_35101':{'text':'Home Currency','DE':'Home Währung','stringKey':35101,'ES':'Moneda local','FR':'Monnaie d’accueil'},'S_35100':{'text':'Include Credits','DE':'Credits einschließen','stringKey':35100,'ES':'Incluir créditos','FR':'Inclure les crédits'},'S_35098':{'text':'No Company Specified','DE':'Kein Unternehmen angegeben','stringKey':35098,'ES':'Ninguna empresa especificada','FR':'Aucune société spécifiée'},'S_35099':{'text':'Posted Transactions Only','DE':'Nur gebuchte Buchungen','stringKey':35099,'ES':'Solo transacciones registradas','FR':'Transactions affichées uniquement'},'S_35104':{'text':'Through Date: ','DE':'Durch Datum: ','stringKey':35104,'ES':'Hasta la fecha: ','FR':'Jusqu’à la date: '},'S_35097':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35097,'ES':'Empresa: ','FR':'Société: '}}")
            If Not initReport(request, False) Then Return response
            Try
                Dim dv As DataView = getData()
                reportName = "FinancialCashProjection"

                rpt = New rptCashProjection
                ' Only scheduled runs (calendarReportKey above 0) are capped. A result of 5001 or
                ' more Type 2 rows appends an error, which keeps runReport from running.
                If u.OverrideNull(calendarReportKey, CLng(0)) > 0 And dv.Count > 5000 Then
                    appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
                End If

                ' The company condition is added only when the UseGLCompany preference is nonzero.
                ' A blank preference becomes 0, so no line is added.
                If u.OverrideBlank(permissions.Pref("UseGLCompany"), CLng(0), "") Then
                    If u.OverrideBlank(parms("GLCompanyKey"), CLng(0), "") > 0 Then
                        addCondition("|35097|Company: |" & f.GetGLCompanyName(parms("GLCompanyKey")))
                    Else
                        addCondition("|35098|No Company Specified|")
                    End If
                End If

                If iPostStatus > 0 Then addCondition("|35099|Posted Transactions Only|")
                If iIncludeCredit > 0 Then addCondition("|35100|Include Credits|")

                ' The currency line appears only when MultiCurrency is exactly 1.
                If useMultiCurrency = 1 Then
                    If currencyID.Length = 0 Then
                        addCondition("|35101|Home Currency|")
                    Else
                        addCondition("|35102|Currency: |" & currencyID)
                    End If
                End If

                ' Relies on the StartDate sort set in getData to put the opening row first and the
                ' closing row second.
                rpt.mdARBeginPeriod = u.OverrideNull(dvBeginEndPeriod(0)("AR"), CDbl(0))
                rpt.mdAPBeginPeriod = u.OverrideNull(dvBeginEndPeriod(0)("AP"), CDbl(0))
                rpt.mdBankBeginPeriod = u.OverrideNull(dvBeginEndPeriod(0)("Bank"), CDbl(0))
                rpt.mdBalanceBeginPeriod = u.OverrideNull(dvBeginEndPeriod(0)("Balance"), CDbl(0))

                rpt.mdAREndPeriod = u.OverrideNull(dvBeginEndPeriod(1)("AR"), CDbl(0))
                rpt.mdAPEndPeriod = u.OverrideNull(dvBeginEndPeriod(1)("AP"), CDbl(0))
                rpt.mdBankEndPeriod = u.OverrideNull(dvBeginEndPeriod(1)("Bank"), CDbl(0))
                rpt.mdBalanceEndPeriod = u.OverrideNull(dvBeginEndPeriod(1)("Balance"), CDbl(0))

                rpt.miGroupBy = iGroupBy

                rpt.txtCompanyName.Text = f.CompanyName(companyKey)
                rpt.txtConditions.Text = conditions
                rpt.DataSource = dv
                ' Errors appended by getData, such as "No Data Found" or the row limit, also stop
                ' rendering here.
                If errorsExist = False Then runReport()
            Catch ex As Exception
                appendError(ex.Message)
            End Try
            setEndTime()
            Return response
        End Function
#End Region

#Region "getData"
        ''' <summary>
        ''' Returns the same data as run, without rendering. The Type 2 detail goes back as table
        ''' "report" and the opening and closing rows as table "summary".
        ''' </summary>
        Public Function getData(request As ASObject) As ASObject
            If Not initReport(request, False) Then Return response
            Dim ds As New DataSet

            Dim dv As DataView = getData()
            If dv IsNot Nothing Then
                ' ToTable builds a table with only the rows the view currently exposes, which are
                ' the Type 2 rows in StartDate order.
                ds.Tables.Add(dv.ToTable.Copy)
                ds.Tables(0).TableName = "report"
            End If
            If ds.Tables.Count > 0 Then addTable(ds.Tables(0), "report")

            Dim dsSummary As New DataSet
            If dvBeginEndPeriod IsNot Nothing Then
                dsSummary.Tables.Add(dvBeginEndPeriod.ToTable.Copy)
                dsSummary.Tables(0).TableName = "summary"
            End If
            If dsSummary.Tables.Count > 0 Then addTable(dsSummary.Tables(0), "summary")

            Return setResponse()
        End Function

#End Region


#Region "getData"
        ''' <summary>
        ''' Reads the request parameters into fields, builds the temp company table, executes
        ''' spRptCashProjection and returns the detail view. It also leaves dvBeginEndPeriod for run
        ''' and the public getData to use.
        ''' </summary>
        Private Function getData() As DataView
            Dim ds As New DataSet

            Try
                sStartDate = u.OverrideBlank(parms("StartDate"), "")
                sEndDate = u.OverrideBlank(parms("EndDate"), "")
                ' GroupBy defaults to 1 when blank, and the remaining flags default to 0.
                iGroupBy = u.OverrideBlank(parms("GroupBy"), CLng(1), "")
                iDelayReceiptsBy = u.OverrideBlank(parms("DelayReceiptsBy"), CLng(0), "")

                iPostStatus = u.OverrideBlank(parms("PostStatus"), CLng(0), "")
                iIncludeCredit = u.OverrideBlank(parms("IncludeCredit"), CLng(0), "")

                currencyID = u.OverrideBlank(parms("CurrencyID"), "")
                useMultiCurrency = u.OverrideBlank(parms("MultiCurrency"), CLng(0), "")

                addCondition("|35103|Start Date: |" & u.FormatDate(sStartDate, culture, 0))
                addCondition("|35104|Through Date: |" & u.FormatDate(sEndDate, culture, 0))

                'create table of selected GLCompanyKeys
                d.AutoCloseConnection = False

                Dim glCompanyList As String = u.OverrideBlank(parms("GLCompanyKey"), "")
                d.RemoveParameters()
                ' The temp table lives only on this session's connection. For that reason,
                ' AutoCloseConnection stays False until the Finally block.
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")
                If glCompanyList <> "" Then
                    Dim sCompanyKeys() As String = glCompanyList.Split(","c)
                    Dim index As Integer = 0
                    Dim currentGLCompanyKey As Long

                    For index = 0 To sCompanyKeys.Length - 1
                        currentGLCompanyKey = u.OverrideBlank(sCompanyKeys(index), CLng(0), "")
                        ' Negative keys are skipped. For the list "3,-1,7", rows 3 and 7 are
                        ' inserted.
                        If currentGLCompanyKey >= 0 Then
                            d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & currentGLCompanyKey.ToString & ")")
                        End If
                    Next
                End If

                ' Clears any parameters left from the insert statements before the procedure
                ' parameters are added.
                d.RemoveParameters()

                ' The company selection reaches the procedure only through #GLCompanyKeys, and
                ' this parameter is always -1.
                d.AddParameter("@GLCompanyKey", CLng(-1))

                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                d.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, currencyID)
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                d.AddParameter("@StartDate", SqlDbType.SmallDateTime, sStartDate)
                d.AddParameter("@EndDate", SqlDbType.SmallDateTime, sEndDate)
                d.AddParameter("@GroupBy", SqlDbType.Int, 16, iGroupBy)
                d.AddParameter("@DelayReceiptsBy", SqlDbType.Int, 16, iDelayReceiptsBy)

                d.AddParameter("@PostStatus", SqlDbType.Int, 16, iPostStatus)
                d.AddParameter("@IncludeCredit", SqlDbType.Int, 16, iIncludeCredit)

                dv = d.ExecuteDataView("spRptCashProjection")

                If Not d.Populated Then
                    appendError("No Data Found")
                Else
                    ' The view is copied before any filter is set, so the detail filter and the
                    ' summary filter act on separate tables and do not override each other.
                    dvBeginEndPeriod = dv.Table.Copy.DefaultView

                    ' The leading and trailing spaces in the filter text are ignored by DataView
                    ' expression parsing.
                    dv.RowFilter = " Type = 2 "
                    dv.Sort = "StartDate"

                    dvBeginEndPeriod.RowFilter = " Type IN (1, 4) "
                    dvBeginEndPeriod.Sort = "StartDate"
                End If
            Catch ex As Exception
                appendError(ex.Message)
            Finally
                ' Restores automatic closing even when the procedure call throws, so later calls
                ' on d behave as before.
                d.AutoCloseConnection = True
            End Try

            Return dv
        End Function

#End Region

#Region "getDataDD"
        ''' <summary>
        ''' Drill-down data for one selection. It reads its filters from the nested "searchData"
        ''' object instead of the top-level parms, uses the StartDateDD and EndDateDD keys, and adds
        ''' a CashType filter. It returns the procedure's table as "dataDD".
        ''' </summary>
        Public Function getDataDD(request As ASObject) As ASObject
            If Not initReport(request, False) Then Return response
            Dim user As New DBSession()
            user.Load("user", userKey)
            Dim dt As DataTable

            Dim DD As ASObject = parms("searchData")
            Try
                sStartDate = u.OverrideBlank(DD("StartDateDD"), "")
                sEndDate = u.OverrideBlank(DD("EndDateDD"), "")
                iGroupBy = u.OverrideBlank(DD("GroupBy"), CLng(1), "")
                iDelayReceiptsBy = u.OverrideBlank(DD("DelayReceiptsBy"), CLng(0), "")

                iPostStatus = u.OverrideBlank(DD("PostStatus"), CLng(0), "")
                iIncludeCredit = u.OverrideBlank(DD("IncludeCredit"), CLng(0), "")

                cashType = u.OverrideBlank(DD("CashType"), "")
                currencyID = u.OverrideBlank(DD("CurrencyID"), "")

                'create table of selected GLCompanyKeys
                d.AutoCloseConnection = False

                Dim glCompanyList As String = u.OverrideBlank(DD("GLCompanyKey"), "")
                d.RemoveParameters()
                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")

                ' Keys are inserted only when the loaded user uses GL companies. Otherwise the
                ' temp table stays empty.
                If user.UseGLCompanies Then
                    If glCompanyList <> "" Then
                        Dim sCompanyKeys() As String = glCompanyList.Split(","c)
                        Dim index As Integer = 0
                        Dim currentGLCompanyKey As Long

                        For index = 0 To sCompanyKeys.Length - 1
                            currentGLCompanyKey = u.OverrideBlank(sCompanyKeys(index), CLng(0), "")
                            If currentGLCompanyKey >= 0 Then
                                d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & currentGLCompanyKey.ToString & ")")
                            End If
                        Next
                    End If
                Else
                    d.AddParameter("@GLCompanyKey", DBNull.Value)
                End If
                d.RemoveParameters()

                d.AddParameter("@GLCompanyKey", CLng(-1))

                d.AddParameter("@UserKey", SqlDbType.Int, 16, userKey)
                d.AddParameter("@CompanyKey", SqlDbType.Int, 16, companyKey)
                d.AddParameter("@StartDate", SqlDbType.SmallDateTime, sStartDate)
                d.AddParameter("@EndDate", SqlDbType.SmallDateTime, sEndDate)
                d.AddParameter("@CashType", SqlDbType.VarChar, 100, cashType)
                d.AddParameter("@DelayReceiptsBy", SqlDbType.Int, 16, iDelayReceiptsBy)


                d.AddParameter("@PostStatus", SqlDbType.Int, 16, iPostStatus)
                d.AddParameter("@IncludeCredit", SqlDbType.Int, 16, iIncludeCredit)
                d.AddParameter("@CurrencyID", currencyID)

                ' Unlike getData, no Populated check is made here, so an empty result is returned
                ' as an empty "dataDD" table without an error.
                dt = d.ExecuteDataTable("spRptCashProjectionDD")

                addTable(dt, "dataDD")

            Catch ex As Exception
                appendError(ex.Message)
            Finally
                d.AutoCloseConnection = True
            End Try
            Return setResponse()
        End Function

#End Region

    End Class

End Namespace
