' Builds the project timeline (Gantt) report from the request's grouping, zoom and filter options.
' Chosen group fields set the group sections of an rptTasks_Gantt and also prefix the sort of the
' data view. Each active filter is recorded as a display condition. The conditions are joined into
' rpt.conditions only when rows returned by spRptProjectTimeline are bound.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class TrafficProjectTimeline : Inherits StandardReportBase
    ''' <summary>
    ''' Data access object that is cleared and refilled before the timeline procedure runs; the
    ''' DBSession declared in the client block below hides it only inside that block.
    ''' </summary>
    Private db As GALTEVIO.Framework.DAL = d
  Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    loadLanguage("{'S_35498':{'text':'Project Type = ','DE':'Projekttyp = ','stringKey':35498,'ES':'Tipo de proyecto ? ','FR':'Type de projet '},'S_35497':{'text':'Campaign = ','DE':'Kampagne = ','stringKey':35497,'ES':'Campaña ? ','FR':'Campagne de campagne '},'S_35486':{'text':'Zoom: Day','DE':'Zoom: Tag','stringKey':35486,'ES':'Zoom: Día','FR':'Zoom: Jour'},'S_35499':{'text':'Show Summary Tasks Only','DE':'Nur Zusammenfassungsaufgaben anzeigen','stringKey':35499,'ES':'Mostrar solo tareas de resumen','FR':'Afficher les tâches sommaires uniquement'},'S_35492':{'text':'Status = All Inactive','DE':'Status = Alle inaktiv','stringKey':35492,'ES':'Estado: todos los inactivos','FR':'Statut - Tous inactifs'},'S_35488':{'text':'Zoom: Week','DE':'Zoom: Woche','stringKey':35488,'ES':'Zoom: Semana','FR':'Zoom: Semaine'},'S_35489':{'text':'# Weeks: ','DE':'Wochen: ','stringKey':35489,'ES':'• Semanas: ','FR':'Semaines: '},'S_35496':{'text':'Office = ','DE':'Büro = ','stringKey':35496,'ES':'Oficina ? ','FR':'Bureau '},'S_35487':{'text':'# Days: ','DE':'• Tage: ','stringKey':35487,'ES':'• Días: ','FR':'Jours: '},'S_35494':{'text':'Account Manager = ','DE':'Account Manager = ','stringKey':35494,'ES':'Administrador de cuentas ? ','FR':'Gestionnaire de compte '},'S_35495':{'text':'Project = ','DE':'Projekt = ','stringKey':35495,'ES':'Proyecto ? ','FR':'Projet de projet '},'S_35485':{'text':'Start Date: ','DE':'Startdatum: ','stringKey':35485,'ES':'Fecha de inicio: ','FR':'Date de début: '},'S_35493':{'text':'Status = All Active','DE':'Status = Alle Aktiv','stringKey':35493,'ES':'Estado: todo activo','FR':'Statut - Tous actifs'},'S_35490':{'text':'Zoom: Month','DE':'Zoom: Monat','stringKey':35490,'ES':'Zoom: Mes','FR':'Zoom: Mois'},'S_35491':{'text':'Status = ','DE':'Status = ','stringKey':35491,'ES':'Estado ? ','FR':'Statut '}}")
    Dim aspxCaller As Boolean = OverrideBlank(request("aspxCaller"), False)
    ' When initReport returns False, the response it holds is returned and no report is built.
    If Not initReport(request, aspxCaller) Then Return response
    reportName = "TrafficProjectTimeline"

    rpt = New rptTasks_Gantt

    Dim sGroupUnion As String = ""
    Dim sGroupDisplay As String = ""

    Dim miGroupBy1 As Integer
    Dim miGroupBy2 As Integer

    Dim sFilter5 As String = ""

    ' Missing grouping options become 0; an empty GroupByField result for an index turns that
    ' grouping level off below.
    miGroupBy1 = OverrideBlank(parms.Item("GroupBy1"), 0)
    miGroupBy2 = OverrideBlank(parms.Item("GroupBy2"), 0)

    ' The same field is never grouped twice: with GroupBy1 = 3 and GroupBy2 = 3, GroupBy2 becomes
    ' 0.
    If miGroupBy1 > 0 Then If miGroupBy1 = miGroupBy2 Then miGroupBy2 = 0
    If Len(GroupByField(miGroupBy1)) > 0 Then
      ' Each group field and a comma are collected to prefix the view sort, so rows come out in
      ' group order before project order.
      sGroupUnion = GroupByField(miGroupBy1) & ", "
      rpt.GroupHeader1.DataField = GroupByField(miGroupBy1)
      rpt.txtHeader1.DataField = GroupByField(miGroupBy1)
      sGroupDisplay = GroupByFieldDisplayName(miGroupBy1)
      If miGroupBy2 > 0 Then
        ' With a second level present, its header is moved in by 0.25 and narrowed by the same
        ' amount, so its right edge stays in place.
        rpt.txtHeader2.Left = 0.25
        rpt.txtHeader2.Width = rpt.txtHeader2.Width - 0.25
      End If
    Else
      rpt.GroupHeader1.Visible = False
    End If

    If Len(GroupByField(miGroupBy2)) > 0 Then
      sGroupUnion = sGroupUnion & GroupByField(miGroupBy2) & ", "
      rpt.GroupHeader2.DataField = GroupByField(miGroupBy2)
      rpt.txtHeader2.DataField = GroupByField(miGroupBy2)
      If Len(GroupByField(miGroupBy1)) > 0 Then sGroupDisplay = sGroupDisplay & ", "
      sGroupDisplay = sGroupDisplay & GroupByFieldDisplayName(miGroupBy2)
    Else
      rpt.GroupHeader2.Visible = False
    End If

    ' Produces text such as 'Group By: A, B, ', which is placed before 'Filter Criteria: ' when
    ' the data is bound.
    If Len(sGroupDisplay) > 0 Then sGroupDisplay = "Group By: " & sGroupDisplay & ", "

    ' Each condition holds, between pipes, a string key from the table loaded above and its
    ' English text, followed by the value, so the label can be matched to its translation.
    addCondition("|35485|Start Date: |" & FormatDate(parms.Item("StartDate"), culture), 100)
    ' Zooms 1 and 2 also show the slot count as days or weeks, month zoom shows no count, and any
    ' other value adds no zoom text.
    Select Case parms.Item("Zoom")
      Case 1
        addCondition("|35486|Zoom: Day|", 100)
        addCondition("|35487|# Days: |" & parms.Item("NumSlots"), 100)
      Case 2
        addCondition("|35488|Zoom: Week|", 100)
        addCondition("|35489|# Weeks: |" & parms.Item("NumSlots"), 100)
      Case 3
        addCondition("|35490|Zoom: Month|", 100)
    End Select

    Dim sOpt As String
    ' The client label comes from the language strings of a DBSession loaded for the current user,
    ' not from the table loaded above.
    If OverrideBlank(parms.Item("ClientKey"), 0) > 0 Then
      Dim db As New DBSession
      db.Load("user", userKey)
      sOpt = db.LangS("Client") & " = " & f.GetCompanyName(parms.Item("ClientKey"))
      addCondition(sOpt, 100)
    End If

    ' A positive key names one status, and -2 and -1 mean all inactive and all active; any other
    ' value adds no status text.
    If IsNumeric(parms.Item("ProjectStatusKey")) Then
      If parms.Item("ProjectStatusKey") > 0 Then
        addCondition("|35491|Status = |" & f.GetStatusName(parms.Item("ProjectStatusKey")), 100)
      ElseIf parms.Item("ProjectStatusKey") = -2 Then
        addCondition("|35492|Status = All Inactive|", 100)
      ElseIf parms.Item("ProjectStatusKey") = -1 Then
        addCondition("|35493|Status = All Active|", 100)
      End If
    End If

    If OverrideBlank(parms.Item("AccountManager"), 0) > 0 Then addCondition("|35494|Account Manager = |" & f.GetUserName(parms.Item("AccountManager")), 100)
    If OverrideBlank(parms.Item("ProjectKey"), 0) > 0 Then addCondition("|35495|Project = |" & f.GetProjectName(parms.Item("ProjectKey")), 100)
    If OverrideBlank(parms.Item("OfficeKey"), 0) > 0 Then addCondition("|35496|Office = |" & f.GetOfficeName(parms.Item("OfficeKey")), 100)
    If OverrideBlank(parms.Item("CampaignKey"), 0) > 0 Then addCondition("|35497|Campaign = |" & f.GetCampaignName(parms.Item("CampaignKey")), 100)
    If OverrideBlank(parms.Item("ProjectTypeKey"), 0) > 0 Then addCondition("|35498|Project Type = |" & f.GetProjectTypeName(parms.Item("ProjectTypeKey")), 100)

    If parms.Item("Break1") = 1 Then rpt.GroupFooter1.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After
    If parms.Item("Break2") = 1 Then rpt.GroupFooter2.NewPage = GrapeCity.ActiveReports.SectionReportModel.NewPage.After

    ' Blank options default to week zoom (2) and 12 slots, and a StartDate that is not a date
    ' falls back to today.
    rpt.mlZoom = OverrideBlank(parms.Item("Zoom"), 2)
    rpt.miNumSlots = OverrideBlank(parms.Item("NumSlots"), 12)
    If IsDate(parms.Item("StartDate")) Then rpt.mdteCurDate = OverrideBlank(parms.Item("StartDate"), Date.Today) Else rpt.mdteCurDate = Date.Today
    rpt.miShowBaseLine = OverrideBlank(parms.Item("ShowBaseLine"), 0)

    ' Clears any earlier parameters before the procedure's set is added; a blank status reaches
    ' the procedure as -3.
    db.RemoveParameters()
    db.AddParameter("@CompanyKey", companyKey)
    db.AddParameter("@UserKey", userKey)
    db.AddParameter("@ProjectKey", DBValue(OverrideBlank(parms.Item("ProjectKey"), 0), 0))
    db.AddParameter("@ProjectStatusKey", OverrideBlank(parms.Item("ProjectStatusKey"), -3))
    db.AddParameter("@OfficeKey", DBValue(OverrideBlank(parms.Item("OfficeKey"), 0), 0))
    db.AddParameter("@ClientKey", DBValue(OverrideBlank(parms.Item("ClientKey"), 0), 0))
    db.AddParameter("@AccountManager", DBValue(OverrideBlank(parms.Item("AccountManager"), 0), 0))
    db.AddParameter("@CampaignKey", DBValue(OverrideBlank(parms.Item("CampaignKey"), 0), 0))
    db.AddParameter("@ProjectTypeKey", DBValue(OverrideBlank(parms.Item("ProjectTypeKey"), 0), 0))
    db.AddParameter("@CheckRights", 1)
    dv = db.ExecuteDataView("spRptProjectTimeline")

    ' The two row filters are joined with AND: with both set, the filter reads 'HideFromClient = 0
    ' AND TaskType = 1 '. With neither set it stays empty and every row is kept.
    If OverrideBlank(parms.Item("FromClient"), 0) = 1 Then sFilter5 = "HideFromClient = 0"

    If OverrideBlank(parms.Item("ShowSummaryTasksOnly"), 0) = 1 Then
      If Len(sFilter5) = 0 Then
        sFilter5 = " TaskType = 1 "
      Else
        sFilter5 = sFilter5 & " AND TaskType = 1 "
      End If

      addCondition("|35499|Show Summary Tasks Only|", 100)
      rpt.miShowSummaryTasksOnly = 1
    End If

    dv.RowFilter = sFilter5
    ' Grouped by field A, the sort becomes 'A, ProjectNumber, ProjectOrder'; without grouping it
    ' is only the project sort.
    dv.Sort = sGroupUnion & "ProjectNumber, ProjectOrder"

    If db.Populated Then
      If dv.Count > 0 Then
        ' Only scheduled runs (calendarReportKey above 0) are held to 5000 rows, so 5001 rows
        ' refuses the report, while an interactive run binds any count.
        If OverrideNull(calendarReportKey, 0) > 0 And dv.Count > 5000 Then
          appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
        Else
          rpt.conditions = sGroupDisplay & "Filter Criteria: " & conditions
          rpt.DataSource = dv
        End If
      Else
        appendError("No Data Found", "row", "", "")
      End If
    Else
      appendError("No Data Found", "row", "", "")
    End If
    ' Rendering happens only when no error was appended; the response comes from setResponse
    ' either way.
    If Not errorsExist Then runReport()
    Return setResponse()
  End Function
End Class
End Namespace
