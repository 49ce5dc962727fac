' Runs the project recap analysis report for one request. After initReport accepts the request, it
' sends the company and any chosen filters to the spRptProjectRecapAnalysis stored procedure. It
' checks the row count for scheduled runs, sorts the rows and binds them to a new
' rptProjectRecapAnalysis. It builds a readable list of the filters that were applied, passes that
' list to the report, and renders only when no errors were recorded. The same response object
' comes back on every path.
Imports Microsoft.VisualBasic
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Framework

Namespace Reports.StandardReports

    Public Class ProjectRecapAnalysis
        Inherits GALTEVIO.Reports.Framework.StandardReportBase


        Public Overrides Function run(ByVal request As ASObject) As ASObject

            ' Loads a table of report strings before anything else runs; each string key carries
            ' English text plus FR, ES and DE versions.
            loadLanguage("{'S_35279':{'FR':'Inclut non posté sur WIP','stringKey':35279,'text':'Includes Not Posted to WIP','ES':'Incluye no publicado en WIP','DE':'Beinhaltet Nicht auf WIP gebucht'},'S_35270':{'FR':'Gestionnaire de compte ','stringKey':35270,'text':'Account Manager = ','ES':'Administrador de cuentas ? ','DE':'Account Manager = '},'S_35271':{'FR':'Campagne de campagne ','stringKey':35271,'text':'Campaign = ','ES':'Campaña ? ','DE':'Kampagne = '},'S_35272':{'FR':'Monnaie ','stringKey':35272,'text':'Currency = ','ES':'Moneda ? ','DE':'Währung = '},'S_35273':{'FR':'Début mois/année ','stringKey':35273,'text':'Starting Month/Year = ','ES':'Mes de inicio/Año ? ','DE':'Startmonat/Jahr = '},'S_35274':{'FR':'Heures d’exposition','stringKey':35274,'text':'Show Hours','ES':'Mostrar horarios','DE':'Show Hours'},'S_35275':{'FR':'Travail et dépenses','stringKey':35275,'text':'Labor And Expense','ES':'Trabajo y Gastos','DE':'Arbeit und Ausgaben'},'S_35276':{'FR':'Travail seulement','stringKey':35276,'text':'Labor Only','ES':'Sólo laboral','DE':'Nur Arbeit'},'S_35277':{'FR':'Dépenses seulement','stringKey':35277,'text':'Expense Only','ES':'Solo gasto','DE':'Nur Ausgaben'},'S_35267':{'FR':'Statut ','stringKey':35267,'text':'Status = ','ES':'Estado ? ','DE':'Status = '},'S_35268':{'FR':'Statut - Tous inactifs','stringKey':35268,'text':'Status = All Inactive','ES':'Estado: todos los inactivos','DE':'Status = Alle inaktiv'},'S_35269':{'FR':'Statut - Tous actifs','stringKey':35269,'text':'Status = All Active','ES':'Estado: todo activo','DE':'Status = Alle Aktiv'},'S_36394':{'text':'Group By = Division','DE':'Gruppe nach = Division','stringKey':36394,'ES':'Grupo por división','FR':'Groupe par = Division'},'S_35262':{'FR':'Groupe par ','stringKey':35262,'text':'Group By = ','ES':'Agrupar por ? ','DE':'Gruppe nach = '},'S_35263':{'FR':'Groupe par type de projet','stringKey':35263,'text':'Group By = Project Type','ES':'Agrupar por - Tipo de proyecto','DE':'Gruppieren nach = Projekttyp'},'S_35264':{'FR':'Groupe par \' gestionnaire de compte','stringKey':35264,'text':'Group By = Account Manager','ES':'Agrupar por - Administrador de cuentas','DE':'Gruppieren nach = Account Manager'},'S_35265':{'FR':'Statut de groupe par projet','stringKey':35265,'text':'Group By = Project Status','ES':'Agrupar por - Estado del proyecto','DE':'Gruppieren nach = Projektstatus'},'S_35266':{'FR':'Groupe par campagne','stringKey':35266,'text':'Group By = Campaign','ES':'Agrupar por - Campaña','DE':'Gruppe nach = Kampagne'},'S_35278':{'FR':'Inclut Non Billable','stringKey':35278,'text':'Includes Non Billable','ES':'Incluye No Facturable','DE':'Inklusive Nicht-Billable'}}")

            ' When initReport returns False, the method returns the response at once, so nothing
            ' below runs for that request.
            If Not initReport(request, , ) Then Return response Else reportName = "ProjectRecapAnalysis"

            ' The report object is created before the query runs; its data source and conditions
            ' are assigned only when rows come back within the limit.
            rpt = New rptProjectRecapAnalysis
            ' A session is loaded for the current userKey; its CompanyKey scopes the query and its
            ' LangS supplies the translated "Client" label.
            Dim cmp As New GALTEVIO.Framework.DBSession
            cmp.Load("user", userKey)

            ' Clears earlier parameters so filters from a previous call cannot leak into this
            ' execution.
            d.RemoveParameters()
            d.AddParameter("@CompanyKey", SqlDbType.Int, cmp.CompanyKey)
            ' Each optional key is added only when it passes the greater-than-zero test; a key of
            ' 0, or a blank one defaulted to 0, leaves that filter out of the procedure call.
            If u.OverrideBlank(parms("ClientKey"), 0) > 0 Then d.AddParameter("@ClientKey", SqlDbType.Int, u.DBValue(parms("ClientKey")))
            If u.OverrideBlank(parms("CampaignKey"), 0) > 0 Then d.AddParameter("@CampaignKey", SqlDbType.Int, u.DBValue(parms("CampaignKey")))
            If u.OverrideBlank(parms("ProjectKey"), 0) > 0 Then d.AddParameter("@ProjectKey", SqlDbType.Int, u.DBValue(parms("ProjectKey")))
            ' Only positive status keys reach the procedure; the special values -1 and -2 are not
            ' sent here and only show up in the condition text below.
            If u.OverrideBlank(parms("ProjectStatusKey"), 0) > 0 Then d.AddParameter("@ProjectStatusKey", SqlDbType.Int, u.DBValue(parms("ProjectStatusKey")))
            If u.OverrideBlank(parms("ProjectTypeKey"), 0) > 0 Then d.AddParameter("@ProjectTypeKey", SqlDbType.Int, u.DBValue(parms("ProjectTypeKey")))
            If u.OverrideBlank(parms("TimelineSegmentKey"), 0) > 0 Then d.AddParameter("@TimelineSegmentKey", SqlDbType.Int, u.DBValue(parms("TimelineSegmentKey")))
            If u.OverrideBlank(parms("AccountManagerKey"), 0) > 0 Then d.AddParameter("@AccountManagerKey", SqlDbType.Int, u.DBValue(parms("AccountManagerKey")))
            ' The six date bounds are always added, even when blank, so the procedure always
            ' receives these parameters.
            d.AddParameter("@ProjectCloseStartDate", SqlDbType.SmallDateTime, u.DBValue(parms("ProjectCloseStartDate")))
            d.AddParameter("@ProjectCloseEndDate", SqlDbType.SmallDateTime, u.DBValue(parms("ProjectCloseEndDate")))
            d.AddParameter("@LastTaskDueStartDate", SqlDbType.SmallDateTime, u.DBValue(parms("LastTaskDueStartDate")))
            d.AddParameter("@LastTaskDueEndDate", SqlDbType.SmallDateTime, u.DBValue(parms("LastTaskDueEndDate")))
            d.AddParameter("@ProjectDueStartDate", SqlDbType.SmallDateTime, u.DBValue(parms("ProjectDueStartDate")))
            d.AddParameter("@ProjectDueEndDate", SqlDbType.SmallDateTime, u.DBValue(parms("ProjectDueEndDate")))

            dv = d.ExecuteDataView("spRptProjectRecapAnalysis")

            If d.Populated Then
                '/** check row limit on scheduled reports **/
                If u.OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
                    appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
                Else
                    '/*********************************************/
                    dv.Sort = "ProjectClientDueDate ASC, ProjectOrder ASC"
                    rpt.DataSource = dv

                    '/* conditions */
                    If u.OverrideBlank(parms("ClientKey"), 0) > 0 Then addCondition(cmp.LangS("Client") & " = " & f.GetCompanyName(parms("ClientKey")))
                    ' Conditions use a pipe-delimited form. For example, campaign key 12 named
                    ' "Spring" yields "|0|Campaign = |Spring", with the display name looked up
                    ' from the key.
                    If u.OverrideBlank(parms("CampaignKey"), 0) > 0 Then addCondition("|0|" & "Campaign = |" & f.GetCampaignName(parms("CampaignKey")))
                    If u.OverrideBlank(parms("ProjectKey"), 0) > 0 Then addCondition("|0|" & "Project = |" & f.GetProjectName(parms("ProjectKey")))
                    ' The IsNumeric guard skips any non-numeric status. A value above 0 shows the
                    ' looked-up status name, -2 shows "All Inactive" and -1 shows "All Active".
                    ' Other values such as 0 or -3 add no condition.
                    If IsNumeric(parms("ProjectStatusKey")) Then
                        If parms("ProjectStatusKey") > 0 Then
                            addCondition("|0|" & "Status = |" & f.GetStatusName(parms("ProjectStatusKey")))
                        ElseIf parms("ProjectStatusKey") = -2 Then
                            addCondition("|0|" & "Status = All Inactive|")
                        ElseIf parms("ProjectStatusKey") = -1 Then
                            addCondition("|0|" & "Status = All Active|")
                        End If
                    End If
                    If u.OverrideBlank(parms("AccountManagerKey"), 0) > 0 Then addCondition("|0|" & "Account Manager = |" & f.GetUserName(parms("AccountManagerKey")))
                    If u.OverrideBlank(parms("ProjectTypeKey"), 0) > 0 Then addCondition("|0|" & "Project Type = |" & f.GetProjectTypeName(parms("ProjectTypeKey")))
                    ' The segment label comes from the separate SegmentName parameter, not from
                    ' the key, so a blank name still produces "|0|Segment = |".
                    If u.OverrideBlank(parms("TimelineSegmentKey"), 0) > 0 Then addCondition("|0|" & "Segment = |" & u.OverrideBlank(parms("SegmentName"), ""))

                    ' The have and thru strings are shared by all three date blocks and are reset
                    ' before each one, so a value from one range never appears in the next.
                    Dim have As String
                    Dim thru As String
                    'Project Close
                    have = ""
                    thru = ""
                    ' Each date range produces one of four outcomes. With both bounds set, the
                    ' text is "Between A - B". With only the start, it is "Between A -  To Date".
                    ' With only the end, it is "Through B". With neither, no condition is added.
                    ' Dates are formatted with runMgr.culture.
                    If u.OverrideBlank(parms("ProjectCloseStartDate")).Length > 0 Then
                        'have start
                        have = u.OverrideBlank(u.FormatDate(parms("ProjectCloseStartDate"), runMgr.culture), "")
                        If u.OverrideBlank(parms("ProjectCloseEndDate")).Length > 0 Then
                            'thru filled
                            thru = u.OverrideBlank(u.FormatDate(parms("ProjectCloseEndDate"), runMgr.culture), "")
                            addCondition("|0|" & "Project Close Date Between |" & have & " - " & thru)
                        Else
                            'no thru - end here
                            addCondition("|0|" & "Project Close Date Between |" & have & " -  To Date")
                        End If
                    Else
                        'no have
                        If u.OverrideBlank(parms("ProjectCloseEndDate")).Length > 0 Then
                            'need to test thru
                            thru = u.OverrideBlank(u.FormatDate(parms("ProjectCloseEndDate"), runMgr.culture), "")
                            addCondition("|0|" & "Project Close Date Through |" & thru)
                        End If
                        'no else - nothin
                    End If

                    'Last Task Due Date
                    have = ""
                    thru = ""
                    ' Follows the same four-way pattern as the project close range, using the last
                    ' task due start and end dates.
                    If u.OverrideBlank(parms("LastTaskDueStartDate")).Length > 0 Then
                        'have start
                        have = u.OverrideBlank(u.FormatDate(parms("LastTaskDueStartDate"), runMgr.culture), "")
                        If u.OverrideBlank(parms("LastTaskDueEndDate")).Length > 0 Then
                            'thru filled
                            thru = u.OverrideBlank(u.FormatDate(parms("LastTaskDueEndDate"), runMgr.culture), "")
                            addCondition("|0|" & "Last Task Due Date Between |" & have & " - " & thru)
                        Else
                            'no thru - end here
                            addCondition("|0|" & "Last Task Due Date Between |" & have & " -  To Date")
                        End If
                    Else
                        'no have
                        If u.OverrideBlank(parms("LastTaskDueEndDate")).Length > 0 Then
                            'need to test thru
                            thru = u.OverrideBlank(u.FormatDate(parms("LastTaskDueEndDate"), runMgr.culture), "")
                            addCondition("|0|" & "Last Task Due Date Through |" & thru)
                        End If
                        'no else - nothin
                    End If

                    'Project Due Date
                    have = ""
                    thru = ""
                    ' Follows the same four-way pattern again, using the project due start and end
                    ' dates.
                    If u.OverrideBlank(parms("ProjectDueStartDate")).Length > 0 Then
                        'have start
                        have = u.OverrideBlank(u.FormatDate(parms("ProjectDueStartDate"), runMgr.culture), "")
                        If u.OverrideBlank(parms("ProjectDueEndDate")).Length > 0 Then
                            'thru filled
                            thru = u.OverrideBlank(u.FormatDate(parms("ProjectDueEndDate"), runMgr.culture), "")
                            addCondition("|0|" & "Project Due Date Between |" & have & " - " & thru)
                        Else
                            'no thru - end here
                            addCondition("|0|" & "Project Due Date Between |" & have & " -  To Date")
                        End If
                    Else
                        'no have
                        If u.OverrideBlank(parms("ProjectDueEndDate")).Length > 0 Then
                            'need to test thru
                            thru = u.OverrideBlank(u.FormatDate(parms("ProjectDueEndDate"), runMgr.culture), "")
                            addCondition("|0|" & "Project Due Date Through |" & thru)
                        End If
                        'no else - nothin
                    End If

                    ' Passes the collected conditions to the report only after every addCondition
                    ' call has run, so the report sees the complete list.
                    rpt.conditions = conditions

                    '/* end conditions */
                End If

            Else
                ' An empty result records "No Data Found", and the report is never given a data
                ' source.
                appendError("No Data Found", "row")
            End If

            ' Sets AutoCloseConnection before rendering, after the query and the name lookups have
            ' finished.
            d.AutoCloseConnection = True
            ' Rendering is skipped whenever any error was recorded, such as the row limit or no
            ' data.
            If Not errorsExist Then runReport()

            ' The end time is recorded on every path that gets past initReport, whether or not the
            ' report was rendered.
            setEndTime()
            Return response
        End Function


    End Class
End Namespace
