' Builds and runs a task report ordered by due date. Once initReport succeeds, it assembles one
' SQL string over vTaskAssignmentNoUser from the caller's parameters and records a readable
' condition for each filter applied. The result becomes the report's DataSource. The same SQL,
' rewritten to read vTaskAssignment without the ScheduleTask filter, fills rpt.dvUsers. An empty
' result or an oversized scheduled run records an error instead, and runReport runs only when no
' error exists.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
  Public Class TrafficProjectTasksByDate
    Inherits StandardReportBase

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
      '35464, 35465,

      Me.loadLanguage("{'S_35464':{'text':'Due Dates earlier than ','DE':'Fälligkeitsdaten vor ','stringKey':35464,'ES':'Fechas de vencimiento antes de ','FR':'Dates d’échéance plus tôt que '},'S_35465':{'text':'Exclude Completed Tasks','DE':'Abgeschlossene Aufgaben ausschließen','stringKey':35465,'ES':'Excluir tareas completadas','FR':'Exclure les tâches accomplies'},'S_35462':{'text':'Status = All Active','DE':'Status = Alle Aktiv','stringKey':35462,'ES':'Estado: todo activo','FR':'Statut - Tous actifs'},'S_35463':{'text':'Due Dates later than ','DE':'Fälligkeitstermine später als ','stringKey':35463,'ES':'Fechas de vencimiento más tarde que ','FR':'Dates d’échéance plus tard que '},'S_35460':{'text':'Status = ','DE':'Status = ','stringKey':35460,'ES':'Estado ? ','FR':'Statut '},'S_35461':{'text':'Status = All Inactive','DE':'Status = Alle inaktiv','stringKey':35461,'ES':'Estado: todos los inactivos','FR':'Statut - Tous inactifs'},'S_35466':{'text':'Only Tasks Ready to Start','DE':'Nur Starts bereit für Aufgaben','stringKey':35466,'ES':'Solo las tareas listas para comenzar','FR':'Seules les tâches prêtes à démarrer'}}")
      ' A failed initialization returns the response as it stands, so no query runs and setEndTime
      ' is skipped.
      If Not initReport(request, False, False) Then
        Return response
      End If
      reportName = "TrafficProjectTasksByDate"

      rpt = New rptTasks_ByDate
      ' This stays True unless the user has the prjAccessAny right. While True, the query joins
      ' tAssignment so only projects assigned to the current user appear.
      Dim isScheduled As Boolean = True 'whether to restriction to user
      Dim sql As String

    Dim lcDBSession As New DBSession
    lcDBSession.Load("user", Me.userKey, False)

    If lcDBSession.Right("prjAccessAny") Then      'Access only users/departments of they are in any department in the company 
      isScheduled = False
    End If

      Dim restrictByGLCompany As Boolean = Me.restrictToGLCompany

      sql = "Select ps.* from vTaskAssignmentNoUser ps (nolock) "  'hide unassigned tasks
      If isScheduled Then sql += " , tAssignment a (nolock) "
      sql += " Where CompanyKey = " & companyKey
      If isScheduled Then sql += " and ps.ProjectKey = a.ProjectKey and a.UserKey = " & userKey
      ' This keeps only rows whose GLCompanyKey the current user is listed for in
      ' tUserGLCompanyAccess.
      If restrictByGLCompany Then sql += " and GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "

      'where
      If u.OverrideBlank(parms("ClientKey"), 0L, "") > 0 Then
        sql += " and ClientKey = " & CLng(parms("ClientKey"))
        addCondition(lcDBSession.LangS("Client") & " = " & f.GetCompanyName(parms("ClientKey")), 100)
      End If
      ' A positive ProjectStatusKey picks one status, -2 means all inactive and -1 all active. A
      ' blank value becomes 0 through OverrideBlank and adds no filter.
      If u.OverrideBlank(parms("ProjectStatusKey"), 0L, "") > 0 Then
        sql += " and ProjectStatusKey = " & CLng(parms("ProjectStatusKey"))
        ' The number inside the |key|text| token matches a string key passed to loadLanguage
        ' above.
        addCondition("|35460|Status = |" & f.GetStatusName(parms("ProjectStatusKey")), 100)
      ElseIf u.OverrideBlank(parms("ProjectStatusKey"), 0L, "") = -2 Then
        sql += " and Active = 0"
        addCondition("|35461|Status = All Inactive|", 100)
      ElseIf u.OverrideBlank(parms("ProjectStatusKey"), 0L, "") = -1 Then
        sql += " and Active = 1"
        addCondition("|35462|Status = All Active|", 100)
      End If
      If u.ValueExists(parms("StartDate")) Then
        ' Both date bounds are inclusive and compare PlanComplete with an escaped, quoted literal.
        sql += " and PlanComplete >= '" & u.SQLEscape(parms("StartDate")) & "'"
        addCondition("|35463|Due Dates later than |" & _
                           u.FormatDate(parms("StartDate"), culture, 0), 100)
      End If
      If u.ValueExists(parms("CompleteDate")) Then
        sql += " and PlanComplete <= '" & u.SQLEscape(parms("CompleteDate")) & "'"
        addCondition("|35464|Due Dates earlier than |" & _
                           u.FormatDate(parms("CompleteDate"), culture, 0), 100)
      End If
      If u.OverrideBlank(parms("ExcludeCompleted"), 0L, "") = 1 Then
        sql += " and PercComp < 100"
        addCondition("|35465|Exclude Completed Tasks|", 100)
      End If
      If u.OverrideBlank(parms("PredecessorsComplete"), 0L, "") = 1 Then
        addCondition("|35466|Only Tasks Ready to Start|", 100)
        sql += " and PredecessorsComplete = 1"
      End If
      ' The Replace below looks for exactly ' and ScheduleTask = 1 ', so this spacing must not
      ' change.
      sql += " and ScheduleTask = 1 "
      sql += " Order By PlanComplete, Priority, PlanStart, TaskID"

      dv = d.ExecuteDataView(CommandType.Text, sql)
      ' This runs after the main query has executed. The second query keeps every other filter and
      ' the ordering, but reads vTaskAssignment and drops the ScheduleTask condition.
      sql = Replace(sql, "vTaskAssignmentNoUser", "vTaskAssignment")
      sql = Replace(sql, " and ScheduleTask = 1 ", "")

      If d.Populated Then
        ' The 5000-row cap applies only when calendarReportKey is positive. For example, 6000 rows
        ' with a key of 0 still produce the report.
        If u.OverrideNull(Me.calendarReportKey, 0L) > 0 And dv.Count > 5000 Then
          Me.appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
        Else
          ' The second query runs only on this branch, so it is skipped when no rows were found or
          ' the cap was hit.
          rpt.dvUsers = d.ExecuteDataView(CommandType.Text, sql)
          rpt.Conditions = conditions
          rpt.DataSource = dv
        End If
      Else
        appendError("No Data Found", "row", "", "")
      End If

      ' Any appended error, such as No Data Found, suppresses the report, but setEndTime still
      ' runs.
      If Not Me.errorsExist Then
        runReport()
      End If

      setEndTime()
      Return Me.response
    End Function

  End Class
End Namespace
