' Builds the project-actuals-by-month report once the base class's initReport accepts the request.
' It first fills two temporary key tables from comma-separated GL company and office parameters.
' It then runs the stored procedure spRptProjectActualsByMonth with the remaining filters and
' binds the returned view to rptProjectActualsByMonth. The chosen grouping sets both the view's
' sort order and the report's group header field. Every active filter becomes a condition line for
' the report heading. Scheduled runs returning more than 5000 rows, and runs returning no data,
' record an error, so no report is rendered.
Imports GALTEVIO.Framework
Imports GALTEVIO.SharedFunctions
Imports com.TheSilentGroup.Fluorine
Imports GrapeCity.ActiveReports


Namespace Reports.StandardReports
Public Class ProjectActualsByMonth
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    ''' <summary>
    ''' Used only to turn selected keys (client, status, user, campaign) into display names for the
    ''' condition lines.
    ''' </summary>
    Private lookupFunctions As New GALTEVIO.Framework.Functions
    Private db As GALTEVIO.Framework.DAL = d
    ''' <summary>
    ''' Points at this same report object typed as Utilities, so fn.OverrideBlank, fn.DBValue and
    ''' fn.OverrideNull are helpers inherited by the report itself.
    ''' </summary>
    Private fn As GALTEVIO.Framework.Utilities = Me


    ''' <summary>
    ''' Returns the base class's response object in every path; when initReport rejects the request,
    ''' nothing below is built and the response is returned as initialisation left it.
    ''' </summary>
    Public Overrides Function run(ByVal request As ASObject) As ASObject
        ' Translation table for the condition lines: the number between the first two pipes of
        ' each addCondition string matches a stringKey here (for example 35262), while conditions
        ' written with key 0 have no entry in this table.
        loadLanguage("{'S_35279':{'FR':'Inclut non posté sur WIP','stringKey':35279,'text':'Includes Not Posted to WIP','ES':'Incluye no publicado en WIP','DE':'Beinhaltet Nicht auf WIP gebucht'},'S_35270':{'FR':'Gestionnaire de compte ','stringKey':35270,'text':'Account Manager = ','ES':'Administrador de cuentas ? ','DE':'Account Manager = '},'S_35271':{'FR':'Campagne de campagne ','stringKey':35271,'text':'Campaign = ','ES':'Campaña ? ','DE':'Kampagne = '},'S_35272':{'FR':'Monnaie ','stringKey':35272,'text':'Currency = ','ES':'Moneda ? ','DE':'Währung = '},'S_35273':{'FR':'Début mois/année ','stringKey':35273,'text':'Starting Month/Year = ','ES':'Mes de inicio/Año ? ','DE':'Startmonat/Jahr = '},'S_35274':{'FR':'Heures d’exposition','stringKey':35274,'text':'Show Hours','ES':'Mostrar horarios','DE':'Show Hours'},'S_35275':{'FR':'Travail et dépenses','stringKey':35275,'text':'Labor And Expense','ES':'Trabajo y Gastos','DE':'Arbeit und Ausgaben'},'S_35276':{'FR':'Travail seulement','stringKey':35276,'text':'Labor Only','ES':'Sólo laboral','DE':'Nur Arbeit'},'S_35277':{'FR':'Dépenses seulement','stringKey':35277,'text':'Expense Only','ES':'Solo gasto','DE':'Nur Ausgaben'},'S_35267':{'FR':'Statut ','stringKey':35267,'text':'Status = ','ES':'Estado ? ','DE':'Status = '},'S_35268':{'FR':'Statut - Tous inactifs','stringKey':35268,'text':'Status = All Inactive','ES':'Estado: todos los inactivos','DE':'Status = Alle inaktiv'},'S_35269':{'FR':'Statut - Tous actifs','stringKey':35269,'text':'Status = All Active','ES':'Estado: todo activo','DE':'Status = Alle Aktiv'},'S_36394':{'text':'Group By = Division','DE':'Gruppe nach = Division','stringKey':36394,'ES':'Grupo por división','FR':'Groupe par = Division'},'S_35262':{'FR':'Groupe par ','stringKey':35262,'text':'Group By = ','ES':'Agrupar por ? ','DE':'Gruppe nach = '},'S_35263':{'FR':'Groupe par type de projet','stringKey':35263,'text':'Group By = Project Type','ES':'Agrupar por - Tipo de proyecto','DE':'Gruppieren nach = Projekttyp'},'S_35264':{'FR':'Groupe par \\' gestionnaire de compte','stringKey':35264,'text':'Group By = Account Manager','ES':'Agrupar por - Administrador de cuentas','DE':'Gruppieren nach = Account Manager'},'S_35265':{'FR':'Statut de groupe par projet','stringKey':35265,'text':'Group By = Project Status','ES':'Agrupar por - Estado del proyecto','DE':'Gruppieren nach = Projektstatus'},'S_35266':{'FR':'Groupe par campagne','stringKey':35266,'text':'Group By = Campaign','ES':'Agrupar por - Campaña','DE':'Gruppe nach = Kampagne'},'S_35278':{'FR':'Inclut Non Billable','stringKey':35278,'text':'Includes Non Billable','ES':'Incluye No Facturable','DE':'Inklusive Nicht-Billable'}}")
        If (initReport(request, False, False)) Then
            'SPECIFIC REPORT INITIALIZATION
            reportName = "ProjectActualsByMonth"
            rpt = New rptProjectActualsByMonth
            ' The user's session supplies the CompanyKey passed to the procedure and the LangS
            ' labels used in the client grouping and client filter lines.
            Dim dbSession As New GALTEVIO.Framework.DBSession
            dbSession.Load("user", userKey, False)
            Dim showNotToWrap As Boolean = False
            ' Only export type 4 switches on the report's notToWrap flag; a blank exportType
            ' defaults to 2 and leaves it off.
            If fn.OverrideBlank(parms("exportType"), 2, "") = 4 Then showNotToWrap = True
            'Get all of the non-database parameters
            Dim iLaborExpense As Integer = fn.OverrideBlank(parms("LaborExpense"), 1, "")
            Dim GLCompanyKeys As String = fn.OverrideBlank(parms("GLCompanyKeys"), "")
            Dim GLCompanyNames As String = fn.OverrideBlank(parms("GLCompanyNames"), "")

            Dim OfficeKeys As String = fn.OverrideBlank(parms("OfficeKeys"), "")
            Dim OfficeNames As String = fn.OverrideBlank(parms("OfficeNames"), "")

            'Create and Populate the #GLCompanyKeys table
            db.AutoCloseConnection = False
            ' Clears parameters left over from initialisation so the plain CREATE TABLE text runs
            ' with none attached.
            db.RemoveParameters(False)
            ' AutoCloseConnection was just set False so that this and every later command share
            ' one open connection; SQL Server drops # temporary tables when their connection
            ' closes, so they still exist when the procedure runs.
            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #GLCompanyKeys (GLCompanyKey int NULL)", True)

            If GLCompanyKeys <> "" Then
                ' Each comma-separated entry becomes one row. For "3,,7" the empty middle entry
                ' converts to 0, so rows 3, 0 and 7 are inserted. The value is a Long converted
                ' with ToString, so only digits and a sign reach the SQL text.
                Dim sSplit() As String = GLCompanyKeys.Split(","c)
                Dim lValue As Long
                Dim x As Integer
                For x = 0 To sSplit.Length - 1
                    lValue = fn.OverrideBlank(sSplit(x), 0, "") 'This will return 0 if bad data or empty string is passed in
                    If lValue >= -1 Then
                        ' Cleared before every insert because the inserts are parameterless text
                        ' commands.
                        db.RemoveParameters(False)
                        db.ExecNonQuery(CommandType.Text, "INSERT #GLCompanyKeys (GLCompanyKey) VALUES (" & lValue.ToString & ")", True)
                    End If
                Next
            End If

            'Create and Populate the #OfficeKeys table
            db.RemoveParameters(False)
            ' Same pattern as the GL company table; the table is created even when no office keys
            ' were sent, so it always exists but may be empty.
            db.ExecNonQuery(CommandType.Text, "CREATE TABLE #OfficeKeys (OfficeKey int NULL)", True)

            If OfficeKeys <> "" Then
                Dim sSplit() As String = OfficeKeys.Split(","c)
                Dim lValue As Long
                Dim x As Integer
                For x = 0 To sSplit.Length - 1
                    lValue = fn.OverrideBlank(sSplit(x), 0, "") 'This will return 0 if bad data or empty string is passed in
                    If lValue >= -1 Then
                        db.RemoveParameters(False)
                        db.ExecNonQuery(CommandType.Text, "INSERT #OfficeKeys (OfficeKey) VALUES (" & lValue.ToString & ")", True)
                    End If
                Next
            End If

            ' Removes parameters from the inserts before the procedure's own parameter list is
            ' built.
            db.RemoveParameters(False)
            db.AddParameter("@CompanyKey", SqlDbType.Int, dbSession.CompanyKey)
            db.AddParameter("@ClientKey", SqlDbType.Int, fn.DBValue(parms("ClientKey")))
            db.AddParameter("@ProjectStatusKey", SqlDbType.Int, fn.DBValue(parms("ProjectStatusKey")))
            db.AddParameter("@AccountManager", SqlDbType.Int, fn.DBValue(parms("AccountManagerKey")))
            db.AddParameter("@StartingMonth", SqlDbType.Int, fn.DBValue(parms("StartingMonth")))
            db.AddParameter("@StartingYear", SqlDbType.Int, fn.DBValue(parms("StartingYear")))
            ' CurrencyID is sent as VarChar(10), unlike the other filters, which are all Int.
            db.AddParameter("@CurrencyID", SqlDbType.VarChar, 10, fn.DBValue(parms("CurrencyID")), 0, 0)
            db.AddParameter("@LaborExpense", SqlDbType.Int, CObj(iLaborExpense))
            db.AddParameter("@IncludeNonBillable", SqlDbType.Int, fn.DBValue(parms("IncludeNonBillable")))
            db.AddParameter("@IncludeDoNotPostWIP", SqlDbType.Int, fn.DBValue(parms("IncludeDoNotPostWIP")))
            db.AddParameter("@UserKey", SqlDbType.Int, userKey)
            db.AddParameter("@CampaignKey", SqlDbType.Int, fn.DBValue(parms("CampaignKey")))
            db.AddParameter("@ExcludeZeroLaborExpense", fn.OverrideBlank(parms("ExcludeZeroLaborExpense"), 0, ""), 0, 0)
            db.AddParameter("@ProjectManager", SqlDbType.Int, fn.DBValue(parms("ProjectManagerKey")))
            db.AddParameter("@BillingManager", SqlDbType.Int, fn.DBValue(parms("BillingManagerKey")))
            ' The result is kept in Me.dv so the grouping code below can sort it before it is
            ' bound as the report's data source.
            Me.dv = db.ExecuteDataView("spRptProjectActualsByMonth")
            If db.Populated Then
                ' Only scheduled runs, marked by a calendarReportKey above zero, are capped. For
                ' example, 5001 rows from a scheduled run record an error and bind nothing, while
                ' an interactive run with the same rows proceeds.
                If fn.OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
                    appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
                Else
                    'ADD REPORT CONDITIONS
                    Dim iGroupBy As Long = fn.OverrideBlank(parms("GroupBy"), 1, "")
                    ' Each case sorts by the grouping column and then ProjectTitle. This keeps all
                    ' rows of one group together, in title order, under the group header bound to
                    ' that same column.
                    Select Case iGroupBy
                        Case 1
                            dv.Sort = "Client, ProjectTitle"
                            rpt.GroupHeader.DataField = "Client"
                            rpt.txtGroupTitle.DataField = "Client"
                            ' The client label comes from dbSession.LangS rather than the
                            ' translation table, so it is appended after the translated "Group By
                            ' = " text.
                            addCondition("|35262|Group By = |" & dbSession.LangS("Client"), 100)
                        Case 2
                            dv.Sort = "ProjectType, ProjectTitle"
                            rpt.GroupHeader.DataField = "ProjectType"
                            rpt.txtGroupTitle.DataField = "ProjectType"
                            addCondition("|35263|Group By = Project Type|", 100)
                        Case 3
                            dv.Sort = "AccountManager, ProjectTitle"
                            rpt.GroupHeader.DataField = "AccountManager"
                            rpt.txtGroupTitle.DataField = "AccountManager"
                            addCondition("|35264|Group By = Account Manager|", 100)
                        Case 4
                            dv.Sort = "ProjectStatus, ProjectTitle"
                            rpt.GroupHeader.DataField = "ProjectStatus"
                            rpt.txtGroupTitle.DataField = "ProjectStatus"
                            addCondition("|35265|Group By = Project Status|", 100)
                        Case 5
                            dv.Sort = "CampaignName, ProjectTitle"
                            rpt.GroupHeader.DataField = "CampaignName"
                            rpt.txtGroupTitle.DataField = "CampaignName"
                            addCondition("|35266|Group By = Campaign|", 100)
                        Case 6
                            dv.Sort = "DivisionName, ProjectTitle"
                            rpt.GroupHeader.DataField = "DivisionName"
                            rpt.txtGroupTitle.DataField = "DivisionName"
                            addCondition("|36394|Group By = Division|", 100)
                        Case 7
                            dv.Sort = "ProjectManager, ProjectTitle"
                            rpt.GroupHeader.DataField = "ProjectManager"
                            rpt.txtGroupTitle.DataField = "ProjectManager"
                            addCondition("|0|Group By = Project Manager|", 100)
                        Case 8
                            dv.Sort = "BillingManager, ProjectTitle"
                            rpt.GroupHeader.DataField = "BillingManager"
                            rpt.txtGroupTitle.DataField = "BillingManager"
                            addCondition("|0|Group By = Billing Manager|", 100)
                        Case Else
                            dv.Sort = "Client, ProjectTitle"
                            rpt.GroupHeader.DataField = "Client"
                            rpt.txtGroupTitle.DataField = "Client"
                            addCondition("|35262|Group By = |" & dbSession.LangS("Client"), 100)
                    End Select

                    rpt.notToWrap = showNotToWrap
                    ' Bound after dv.Sort is set, so the report reads rows in grouped order.
                    rpt.DataSource = dv
                    ' The starting month is handed to the report directly, as well as to the
                    ' procedure.
                    rpt.miStartingMonth = fn.DBValue(parms("StartingMonth"))
                    ' The client line appears only for a positive ClientKey; a blank or zero key
                    ' adds nothing.
                    If fn.OverrideBlank(parms("ClientKey"), 0, "") > 0 Then addCondition(dbSession.LangS("Client") & " = " & lookupFunctions.GetCompanyName(CLng(parms("ClientKey"))), 100)
                    ' A positive ProjectStatusKey names one status, -2 means all inactive and -1
                    ' means all active; zero or non-numeric values add no status line.
                    If IsNumeric(parms("ProjectStatusKey")) Then
                        If parms("ProjectStatusKey") > 0 Then
                            addCondition("|35267|Status = |" & lookupFunctions.GetStatusName(CLng(parms("ProjectStatusKey"))), 100)
                        ElseIf parms("ProjectStatusKey") = -2 Then
                            addCondition("|35268|Status = All Inactive|", 100)
                        ElseIf parms("ProjectStatusKey") = -1 Then
                            addCondition("|35269|Status = All Active|", 100)
                        End If
                    End If

                    If fn.OverrideBlank(parms("AccountManager"), 0, "") > 0 Then
                        addCondition("|35270|Account Manager = |" & lookupFunctions.GetUserName(CLng(parms("AccountManager"))), 100)
                    End If

                    If fn.OverrideBlank(parms("ProjectManager"), 0, "") > 0 Then
                        addCondition("|0|Project Manager = |" & lookupFunctions.GetUserName(CLng(parms("ProjectManager"))), 100)
                    End If

                    If fn.OverrideBlank(parms("BillingManager"), 0, "") > 0 Then
                        addCondition("|0|Billing Manager = |" & lookupFunctions.GetUserName(CLng(parms("BillingManager"))), 100)
                    End If

                    If fn.OverrideBlank(parms("CampaignKey"), 0, "") > 0 Then
                        addCondition("|35271|Campaign = |" & lookupFunctions.GetCampaignName(CLng(parms("CampaignKey"))), 100)
                    End If
                    ' GL company and office names arrive pipe-separated. The pipes are replaced
                    ' with commas so they do not clash with the pipe delimiters of the condition
                    ' string.
                    If GLCompanyNames.Length > 0 Then
                        addCondition("|0|GL Company:|" & GLCompanyNames.Replace("|", ","), 100)
                    End If
                    If OfficeNames.Length > 0 Then
                        addCondition("|0|Office:|" & OfficeNames.Replace("|", ","), 100)
                    End If
                    ' The currency line appears only when a CurrencyID was supplied.
                    If fn.OverrideBlank(parms("CurrencyID"), "").Length > 0 Then
                        addCondition("|35272|Currency = |" & fn.OverrideBlank(parms("CurrencyID"), ""), 100)
                    End If
                    ' Always added, even when the month or year is blank.
                    addCondition("|35273|Starting Month/Year = |" & fn.DBValue(parms("StartingMonth")) & "/" & fn.DBValue(parms("StartingYear")), 100)

                    ' Values 0 through 3 each add one line; any other value adds none, but it is
                    ' still passed to the report.
                    Select Case iLaborExpense
                        Case 0
                            addCondition("|35274|Show Hours|", 100)
                        Case 1
                            addCondition("|35275|Labor And Expense|", 100)
                        Case 2
                            addCondition("|35276|Labor Only|", 100)
                        Case 3
                            addCondition("|35277|Expense Only|", 100)
                    End Select

                    If parms("IncludeNonBillable") > 0 Then
                        addCondition("|35278|Includes Non Billable|", 100)
                    End If

                    If parms("IncludeDoNotPostWIP") > 0 Then
                        addCondition("|35279|Includes Not Posted to WIP|", 100)
                    End If


                    If parms("ExcludeZeroLaborExpense") > 0 Then
                        addCondition("|0|Exclude Zero Labor and or Expense|", 100)
                    End If

                    rpt.miLaborExpense = iLaborExpense
                    ' A Break value of 1 starts a new page after each group footer, so every group
                    ' begins on its own page.
                    If parms("Break") = 1 Then rpt.GroupFooter.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
                    rpt.conditions = conditions
                End If
            Else
                ' An empty result records an error, so runReport is skipped below.
                appendError("No Data Found", "row", "", "")
            End If
            ' Restores automatic closing after every command on the shared connection has run.
            db.AutoCloseConnection = True

            ' Rendering happens only when neither the row limit nor the no-data check recorded an
            ' error; the response is returned in both cases.
            If Not errorsExist Then runReport()
            setEndTime()
            Return response
        End If
        Return response
    End Function

End Class
End Namespace
