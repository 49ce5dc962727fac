' Builds a work-in-progress analysis report and serves the data sets behind it from stored
' procedures. run calls GetData, which reads the request parameters into the class fields, fills a
' session temp table of GL company keys and returns the project rows. run then picks the report
' layout, binds the group fields, adds filter condition lines and sorts the rows. The other public
' methods each answer a separate request with one table: raw project rows, a summary, or
' drill-down detail. Every query path creates #GLCompanyKeys and keeps the connection open until
' its stored procedure has run, because a local temp table lives only on that connection.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework

Namespace Reports.StandardReports
    ''' <summary>
    ''' Every public entry point calls initReport first and returns response unchanged when it
    ''' fails. The fields below carry state from GetData into run, and from getDataPDDD into
    ''' getWIPDetail.
    ''' </summary>
    Public Class FinancialWIPAnalysis
        Inherits GALTEVIO.Reports.Framework.StandardReportBase

        ''' <summary>
        ''' Holds the sort expression. GetData appends ProjectFullName to it, and run takes that
        ''' value as the project sort before rebuilding it with the group fields in front.
        ''' </summary>
        Dim orderBy As String = ""
        ''' <summary>
        ''' Grouping choices read from GroupBy1 and GroupBy2. run maps each one through
        ''' GroupByField, and an empty field name hides that group's header and footer.
        ''' </summary>
        Dim group1, group2 As Integer
        Dim GLCompanyKey, clientKey, officeKey, projectKey, accountManager As Long
        Dim glCompanyKeys, projectFullName, asOfDate, startAgingDate, endAgingDate, entity, localAsOfDate, tranType As String
        ''' <summary>
        ''' wipAgingType 0 selects the plain project layout, and any nonzero value selects the aging
        ''' layout. days1 to days3 are passed to the project procedure unchanged.
        ''' </summary>
        Dim wipAgingType, days1, days2, days3 As Integer
        Dim useGLCompany As Boolean
        Dim glCompanyNames As String = ""

        Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            ' Registers translations for the string keys used in the condition lines below. Each
            ' condition is written as |key|default text| followed by a value, e.g. |35170|Office:
            ' | plus the office name.
            loadLanguage("{'S_35173':{'text':'No account manager specified','DE':'Kein Account Manager angegeben','stringKey':35173,'ES':'No se ha especificado ningún administrador de cuentas','FR':'Aucun gestionnaire de compte spécifié'},'S_35175':{'text':'As Of Date ','DE':'Zum Zeitpunkt des Datums ','stringKey':35175,'ES':'A partir de la fecha ','FR':'À partir de date '},'S_35169':{'text':'No office specified','DE':'Kein Büro angegeben','stringKey':35169,'ES':'No se especificó ninguna oficina','FR':'Aucun bureau spécifié'},'S_35168':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35168,'ES':'Empresa: ','FR':'Société: '},'S_35174':{'text':'Account Manager: ','DE':'Account-Manager: ','stringKey':35174,'ES':'Gerente de cuenta: ','FR':'Gestionnaire de compte: '},'S_35167':{'text':'No company specified','DE':'Kein Unternehmen angegeben','stringKey':35167,'ES':'No se especificó ninguna empresa','FR':'Aucune entreprise spécifiée'},'S_35172':{'text':'Client: ','DE':'Kunde: ','stringKey':35172,'ES':'Cliente: ','FR':'Client: '},'S_35171':{'text':'No client specified','DE':'Kein Client angegeben','stringKey':35171,'ES':'No se ha especificado ningún cliente','FR':'Aucun client spécifié'},'S_35170':{'text':'Office: ','DE':'Büro: ','stringKey':35170,'ES':'Oficina: ','FR':'Bureau: '}}")
            ' Returns early with the base response when initialization fails, before anything is
            ' queried.
            If Not initReport(request) Then Return response

            Try
                ' GetData must run first because it loads group1, group2, useGLCompany, officeKey,
                ' clientKey, accountManager and orderBy, which the steps below read. If it returns
                ' Nothing, the sort step below throws and the Catch records the message.
                Dim data As DataView = GetData()

                reportName = "WIPAnalysis"
                ' A blank or 0 aging type uses the plain project layout. Any other value uses the
                ' aging layout and points its total boxes at one unbilled column.
                If u.OverrideBlank(parms("WIPAgingType"), 0) = 0 Then
                    rpt = New rptWIPAnalysisProjects
                Else
                    rpt = New rptWIPAnalysisProjectsAging

                    Dim text As String = String.Empty

                    ' Chooses the column for the aging totals: 1 labor, 2 production, 3 media, 4
                    ' other expenses, 9 the overall total. Any other value leaves text empty, so
                    ' the boxes get an empty DataField. Example: WIPAgingType 3 binds the detail
                    ' total, the grand total and both group totals to UnbilledMediaExpenses.
                    Select Case parms("WIPAgingType")
                        Case 1
                            text = "UnbilledLabor"
                        Case 2
                            text = "UnbilledProductionExpenses"
                        Case 3
                            text = "UnbilledMediaExpenses"
                        Case 4
                            text = "UnbilledOtherExpenses"
                        Case "9"
                            text = "UnbilledTotal"
                    End Select

                    rpt.txtUnbilledTotal.DataField = text

                    'Do the same for the grand total and the totals for the two groups
                    rpt.txtGTUnbilledTotal.DataField = text
                    rpt.txtG1UnbilledTotal.DataField = text
                    rpt.txtG2UnbilledTotal.DataField = text
                End If

                ' Sets GetData's project sort aside, then rebuilds orderBy with the group fields
                ' first so rows arrive in group order. The project sort is appended last.
                Dim projectSort As String = orderBy
                orderBy = ""
                If Len(GroupByField(group1)) > 0 Then
                    rpt.GroupHeader1.DataField = GroupByField(group1)
                    rpt.txtHeader1.DataField = GroupByField(group1)
                    orderBy = GroupByField(group1)
                Else
                    rpt.GroupHeader1.Visible = False
                    rpt.GroupFooter1.Visible = False
                End If

                ' Group 2 sorts after group 1. Example: group fields A and B give "A, B" here, and
                ' "A, B, ProjectFullName" once the project sort is added.
                If Len(GroupByField(group2)) > 0 Then
                    rpt.GroupHeader2.DataField = GroupByField(group2)
                    rpt.txtHeader2.DataField = GroupByField(group2)
                    If Len(orderBy) > 0 Then
                        orderBy = orderBy & ", "
                    End If
                    orderBy = orderBy & GroupByField(group2)
                Else
                    rpt.GroupHeader2.Visible = False
                    rpt.GroupFooter2.Visible = False
                End If

                ' The company condition and logo apply only when UseGLCompany is set and keys were
                ' sent. The displayed names come from GLCompanyNames as passed in, not from a
                ' lookup.
                If useGLCompany Then
                    glCompanyKeys = u.OverrideBlank(parms("GLCompanyKeys"), "")
                    If glCompanyKeys <> "" Then
                        addCondition("|35168|Company: |" & glCompanyNames, 100)
                        Dim keys As String() = glCompanyKeys.Split(",")
                        ' A logo is used only when exactly one key was sent. Key 0 gets no logo,
                        ' and a key with no company row leaves the logo unset.
                        If keys.Length = 1 Then
                            If keys(0) = 0 Then
                            Else
                                Dim row As DataRow = f.GetGLCompanyRow(keys(0))
                                If Not (IsNothing(row)) Then
                                    rpt.msGLCompanyLogo = u.OverrideNull(row("ReportLogo"), "")
                                End If
                            End If
                        End If
                    End If
                End If
                ' Office, client and account manager all follow one rule. -1 (the default when the
                ' parameter is blank) adds no line, 0 adds a "none specified" line, and any other
                ' key adds the looked-up name.
                Select Case officeKey
                    Case -1
                    Case 0
                        addCondition("|35169|No office specified|", 100)
                    Case Else
                        addCondition("|35170|Office: |" & f.GetOfficeName(officeKey), 100)
                End Select

                Select Case clientKey
                    Case -1
                    Case 0
                        addCondition("|35171|No client specified|", 100)
                    Case Else
                        addCondition("|35172|Client: |" & f.GetCompanyName(clientKey), 100)
                End Select

                Select Case accountManager
                    Case -1
                    Case 0
                        addCondition("|35173|No account manager specified|", 100)
                    Case Else
                        addCondition("|35174|Account Manager: |" & f.GetUserName(accountManager), 100)
                End Select

                ' Appends the project sort after the group fields. With no groups, the sort is
                ' just the project sort from GetData.
                If Len(orderBy) > 0 Then
                    orderBy = orderBy & ", "
                End If
                orderBy = orderBy & projectSort
                data.Sort = orderBy

                ' Scheduled runs (calendarReportKey above 0) with more than 5000 rows get an error
                ' instead of a bound data source. Interactive runs have no row limit here.
                If u.OverrideNull(calendarReportKey, 0) > 0 And data.Count > 5000 Then
                    appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
                Else
                    rpt.conditions = conditions
                    rpt.DataSource = data
                End If

                ' runReport is skipped when errorsExist reports recorded errors.
                If Not errorsExist Then
                    runReport()
                End If

            Catch ex As Exception
                ' Any failure in layout, lookup or sorting is reported as an error row rather than
                ' thrown to the caller.
                appendError(ex.Message, "row")
            End Try

            ' setEndTime runs on both the success and failure paths, just before the response goes
            ' back.
            setEndTime()

            Return (response)
        End Function

        ''' <summary>
        ''' Returns GetData's rows as a table named report without building the printed report.
        ''' orderBy is not applied here, so rows keep the procedure's order.
        ''' </summary>
        Public Function getProjectData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initReport(request) Then Return (response)
            Dim ds As New DataSet
            Dim dv As DataView = GetData()
            ' Nothing means GetData caught an exception and has already appended its message.
            If dv Is Nothing Then Return (setResponse())
            ds.Tables.Add(dv.ToTable.Copy)
            ds.Tables(0).TableName = "report"

            If ds.Tables.Count > 0 Then
                addTable(ds.Tables(0), "report")
            End If

            Return (setResponse())
        End Function

        ''' <summary>
        ''' Reads the request parameters into the fields, fills #GLCompanyKeys and runs
        ''' spRptWIPAnalysisProjects. Blank parameters fall back to defaults: keys -1, groups and
        ''' aging 0, and today for the as-of date. On an exception it appends the message and
        ''' returns Nothing.
        ''' </summary>
        Private Function GetData() As DataView
            Dim ds As New DataSet
            Dim user As New GALTEVIO.Framework.DBSession
            user.Load("user", userKey)

            Try

                useGLCompany = u.OverrideBlank(parms("UseGLCompany"), 0)
                group1 = u.OverrideBlank(parms("GroupBy1"), 0)
                group2 = u.OverrideBlank(parms("GroupBy2"), 0)
                GLCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), -1)
                glCompanyKeys = u.OverrideBlank(parms("GLCompanyKeys"), "")
                glCompanyNames = u.OverrideBlank(parms("GLCompanyNames"), "")
                officeKey = u.OverrideBlank(parms("OfficeKey"), -1)
                clientKey = u.OverrideBlank(parms("ClientKey"), -1)
                accountManager = u.OverrideBlank(parms("AccountManager"), -1)
                asOfDate = u.OverrideBlank(parms("AsOfDate"), Now.ToShortDateString)
                localAsOfDate = u.ToLocalDate(asOfDate)

                ' The As Of condition shows the local-format date, while the procedure gets the
                ' raw asOfDate string.
                addCondition("|35175|As Of Date |" & localAsOfDate, 100)

                wipAgingType = u.OverrideBlank(parms("WIPAgingType"), 0)
                days1 = u.OverrideBlank(parms("Days1"), 0)
                days2 = u.OverrideBlank(parms("Days2"), 0)
                days3 = u.OverrideBlank(parms("Days3"), 0)

                ' Keeps the connection open across the statements below. #GLCompanyKeys is a
                ' session temp table and would be dropped if the connection closed before the
                ' procedure reads it.
                d.AutoCloseConnection = False
                d.RemoveParameters()

                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")

                ' Splits the comma list and inserts each key that is 0 or above. Negative keys are
                ' skipped and blank entries become 0. Example: "3,,-1" inserts 3 and 0.
                If glCompanyKeys <> "" Then
                    Dim Keys As String() = glCompanyKeys.Split(",")
                    Dim i As Integer
                    For i = 0 To Keys.Length - 1
                        Dim keyVal As Long = u.OverrideBlank(Keys(i), 0)

                        If keyVal >= 0 Then
                            d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & keyVal.ToString & ")")
                        End If
                    Next
                End If

                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                d.AddParameter("@AsOfDate", asOfDate)
                ' @GLCompanyKey is -2 only when UseGLCompany is on and a key list was sent;
                ' otherwise it is -1.
                If useGLCompany Then
                    If glCompanyKeys.Length > 0 Then
                        d.AddParameter("@GLCompanyKey", -2)
                    Else
                        d.AddParameter("@GLCompanyKey", -1)
                    End If
                Else
                    d.AddParameter("@GLCompanyKey", -1)
                End If
                d.AddParameter("@OfficeKey", SqlDbType.Int, officeKey)
                d.AddParameter("@ClientKey", SqlDbType.Int, clientKey)
                d.AddParameter("@AccountManager", SqlDbType.Int, accountManager)
                d.AddParameter("@WIPAgingType", SqlDbType.Int, CObj(wipAgingType))
                d.AddParameter("@Days1", SqlDbType.Int, CObj(days1))
                d.AddParameter("@Days2", SqlDbType.Int, CObj(days2))
                d.AddParameter("@Days3", SqlDbType.Int, CObj(days3))
                dv = d.ExecuteDataView("spRptWIPAnalysisProjects")
                ' Auto-close is restored once the procedure has returned and the temp table is no
                ' longer needed.
                d.AutoCloseConnection = True

                ' Adds ProjectFullName as the last sort key. run later reads this value as its
                ' project sort.
                If Len(orderBy) > 0 Then
                    orderBy = orderBy & ", ProjectFullName "
                Else
                    orderBy = " ProjectFullName "
                End If

                ' An empty result is reported as an error, but the view is still returned to the
                ' caller.
                If Not d.Populated Then
                    appendError("No Data Found")
                End If

                Return (dv)
            Catch ex As Exception
                appendError(ex.Message)
                Return (Nothing)
            End Try
        End Function

        ''' <summary>
        ''' Summary query that keeps its own local copies of the filters, so it does not touch the
        ''' class fields declared above. It has no Try, so database errors propagate to the caller.
        ''' </summary>
        Public Function getSummaryData(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initReport(request) Then Return response
            Dim GLCompanyKey As Long = u.OverrideBlank(parms("GLCompanyKey"), -1)
            Dim glCompanyKeys As String = u.OverrideBlank(parms("GLCompanyKeys"), "")
            Dim officeKey As Long = u.OverrideBlank(parms("OfficeKey"), -1)

            Dim clientKey As Long = u.OverrideBlank(parms("ClientKey"), -1)
            Dim accountManager As Long = u.OverrideBlank(parms("AccountManager"), -1)
            Dim asOfDate As String = u.OverrideBlank(parms("AsOfDate"), Now.ToShortDateString)
            Dim useGLCompany As Boolean = u.OverrideBlank(parms("UseGLCompany"), 0)

            d.AutoCloseConnection = False
            d.RemoveParameters()

            ' Uses the same temp-table and -2/-1 GL company scheme as GetData, but sends no aging
            ' or grouping parameters.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")

            If glCompanyKeys <> "" Then
                Dim Keys As String() = glCompanyKeys.Split(",")
                Dim i As Integer
                For i = 0 To Keys.Length - 1
                    Dim keyVal As Long = u.OverrideBlank(Keys(i), 0)

                    If keyVal >= 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & keyVal.ToString & ")")
                    End If
                Next
            End If

            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@AsOfDate", asOfDate)
            If useGLCompany Then
                If glCompanyKeys.Length > 0 Then
                    d.AddParameter("@GLCompanyKey", -2)
                Else
                    d.AddParameter("@GLCompanyKey", -1)
                End If
            Else
                d.AddParameter("@GLCompanyKey", -1)
            End If
            d.AddParameter("@OfficeKey", SqlDbType.Int, officeKey)
            d.AddParameter("@ClientKey", SqlDbType.Int, clientKey)
            d.AddParameter("@AccountManager", SqlDbType.Int, accountManager)

            dt = d.ExecuteDataTable("spRptWIPAnalysisSummary")
            d.AutoCloseConnection = True

            addTable(dt, "summary")

            Return setResponse()
        End Function

        ''' <summary>
        ''' Drill-down into unposted detail. The filters come from the nested searchData object
        ''' rather than from parms directly, and they are stored in the class fields.
        ''' </summary>
        Public Function getDataDD(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initReport(request) Then Return response
            Dim user As New GALTEVIO.Framework.DBSession
            user.Load("user", userKey)
            Dim data As DataTable
            Dim searchData As com.TheSilentGroup.Fluorine.ASObject = parms("searchData")

            Try
                GLCompanyKey = u.OverrideBlank(searchData("GLCompanyKey"), -1)
                glCompanyKeys = u.OverrideBlank(searchData("GLCompanyKeys"), "")
                officeKey = u.OverrideBlank(searchData("OfficeKey"), -1)
                clientKey = u.OverrideBlank(searchData("ClientKey"), -1)
                accountManager = u.OverrideBlank(searchData("AccountManager"), -1)
                asOfDate = u.OverrideBlank(searchData("AsOfDate"), Now.ToShortDateString)
                ' No default is given for tranType, so whatever OverrideBlank returns for a blank
                ' value is passed as @TranType.
                tranType = u.OverrideBlank(searchData("tranType"))
                useGLCompany = u.OverrideBlank(searchData("UseGLCompany"), 0)

                d.AutoCloseConnection = False
                d.RemoveParameters()

                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")

                If glCompanyKeys <> "" Then
                    Dim Keys As String() = glCompanyKeys.Split(",")
                    Dim i As Integer
                    For i = 0 To Keys.Length - 1
                        Dim keyVal As Long = u.OverrideBlank(Keys(i), 0)

                        If keyVal >= 0 Then
                            d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & keyVal.ToString & ")")
                        End If
                    Next
                End If

                ' Parameters are cleared again after the inserts, so only the ones below reach the
                ' procedure. This call also sends the user key.
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                d.AddParameter("@UserKey", SqlDbType.Int, userKey)
                d.AddParameter("@AsOfDate", asOfDate)
                If useGLCompany Then
                    If glCompanyKeys.Length > 0 Then
                        d.AddParameter("@GLCompanyKey", -2)
                    Else
                        d.AddParameter("@GLCompanyKey", -1)
                    End If
                Else
                    d.AddParameter("@GLCompanyKey", -1)
                End If
                d.AddParameter("@OfficeKey", SqlDbType.Int, officeKey)
                d.AddParameter("@ClientKey", SqlDbType.Int, clientKey)
                d.AddParameter("@AccountManager", SqlDbType.Int, accountManager)
                d.AddParameter("@TranType", SqlDbType.VarChar, tranType)

                data = d.ExecuteDataTable("spRptWIPAnalysisUnpostedDetail")
                d.AutoCloseConnection = True

                addTable(data, "dataDD")
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            Return setResponse()
        End Function

        ''' <summary>
        ''' Drill-down into one project's detail lines. Like getDataDD, it reads searchData and
        ''' stores the values in the class fields, which getWIPDetail also reads.
        ''' </summary>
        Public Function getDataPDDD(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
            If Not initReport(request) Then Return response
            Dim user As New GALTEVIO.Framework.DBSession
            user.Load("user", userKey)
            Dim data As DataTable
            Dim searchData As com.TheSilentGroup.Fluorine.ASObject = parms("searchData")

            Try
                projectKey = u.OverrideBlank(searchData("ProjectKey"), 0)
                asOfDate = u.OverrideBlank(searchData("AsOfDate"), Now.ToShortDateString)
                tranType = u.OverrideBlank(searchData("tranType"))
                entity = u.OverrideBlank(searchData("Entity"))
                startAgingDate = u.OverrideBlank(searchData("startAgingDate"), Now.ToShortDateString)
                endAgingDate = u.OverrideBlank(searchData("endAgingDate"), Now.ToShortDateString)
                ' The aging value comes from the WIPAgingDetail key, not from WIPAgingType as it
                ' does in GetData.
                wipAgingType = u.OverrideBlank(searchData("WIPAgingDetail"), 0)
                GLCompanyKey = u.OverrideBlank(searchData("GLCompanyKey"), -1)
                glCompanyKeys = u.OverrideBlank(searchData("GLCompanyKeys"), "")
                officeKey = u.OverrideBlank(searchData("OfficeKey"), -1)

                useGLCompany = u.OverrideBlank(searchData("UseGLCompany"), 0)

                ' A tranType of All is narrowed by source entity. tTime gives Labor,
                ' tVoucherDetail gives Both, tMiscCost gives Other Expenses, and any other entity
                ' falls back to Labor.
                If tranType = "All" Then
                    Select Case entity
                        Case "tTime"
                            tranType = "Labor"
                        Case "tVoucherDetail"
                            tranType = "Both"
                        Case "tMiscCost"
                            tranType = "Other Expenses"
                        Case Else
                            tranType = "Labor"
                    End Select
                End If

                d.AutoCloseConnection = False
                d.RemoveParameters()

                d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")

                If glCompanyKeys <> "" Then
                    Dim Keys As String() = glCompanyKeys.Split(",")
                    Dim i As Integer
                    For i = 0 To Keys.Length - 1
                        Dim keyVal As Long = u.OverrideBlank(Keys(i), 0)

                        If keyVal >= 0 Then
                            d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & keyVal.ToString & ")")
                        End If
                    Next
                End If

                ' Parameters are cleared again so the procedure gets only these. No client or
                ' account manager filter is sent here.
                d.RemoveParameters()
                d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
                d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
                d.AddParameter("@AsOfDate", asOfDate)
                d.AddParameter("@TranType", SqlDbType.VarChar, tranType)
                d.AddParameter("@Entity", SqlDbType.VarChar, entity)
                d.AddParameter("@StartAgingDate", startAgingDate)
                d.AddParameter("@EndAgingDate", endAgingDate)
                d.AddParameter("@WIPAging", SqlDbType.Int, CObj(wipAgingType))
                If useGLCompany Then
                    If glCompanyKeys.Length > 0 Then
                        d.AddParameter("@GLCompanyKey", -2)
                    Else
                        d.AddParameter("@GLCompanyKey", -1)
                    End If
                Else
                    d.AddParameter("@GLCompanyKey", -1)
                End If
                d.AddParameter("@OfficeKey", SqlDbType.Int, officeKey)
                data = d.ExecuteDataTable("spRptWIPAnalysisProjectDetail")
                d.AutoCloseConnection = True

                addTable(data, "dataPDDD")
            Catch ex As Exception
                appendError(ex.Message)
            End Try

            Return setResponse()
        End Function

        ''' <summary>
        ''' Runs the same project-detail procedure as getDataPDDD for a given transaction type and
        ''' entity. Every other filter comes from the class fields, so those must be set first;
        ''' getDataPDDD sets all of them. Errors are not caught here.
        ''' </summary>
        Private Function getWIPDetail(ByVal tranType As String, ByVal entity As String) As DataTable
            Dim data As DataTable

            d.AutoCloseConnection = False
            d.RemoveParameters()

            ' Creates #GLCompanyKeys on the open connection before filling it, as the public
            ' methods do.
            d.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)")

            If glCompanyKeys <> "" Then
                Dim Keys As String() = glCompanyKeys.Split(",")
                Dim i As Integer
                For i = 0 To Keys.Length - 1
                    Dim keyVal As Long = u.OverrideBlank(Keys(i), 0)

                    If keyVal >= 0 Then
                        d.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & keyVal.ToString & ")")
                    End If
                Next
            End If

            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
            d.AddParameter("@ProjectKey", SqlDbType.Int, projectKey)
            d.AddParameter("@AsOfDate", asOfDate)
            d.AddParameter("@TranType", SqlDbType.VarChar, tranType)
            d.AddParameter("@Entity", SqlDbType.VarChar, entity)
            d.AddParameter("@StartAgingDate", startAgingDate)
            d.AddParameter("@EndAgingDate", endAgingDate)
            d.AddParameter("@WIPAging", SqlDbType.Int, CObj(wipAgingType))
            If useGLCompany Then
                If glCompanyKeys.Length > 0 Then
                    d.AddParameter("@GLCompanyKey", -2)
                Else
                    d.AddParameter("@GLCompanyKey", -1)
                End If
            Else
                d.AddParameter("@GLCompanyKey", -1)
            End If
            d.AddParameter("@OfficeKey", SqlDbType.Int, officeKey)
            data = d.ExecuteDataTable("spRptWIPAnalysisProjectDetail")
            d.AutoCloseConnection = True

            Return data
        End Function
    End Class
End Namespace
