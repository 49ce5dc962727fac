' Builds and runs a task report ordered by person and then due date, with optional department and
' assignee filters. Once initReport succeeds, it assembles one SQL string over vTaskAssignment
' from the caller's parameters and records a readable condition for each filter applied. The
' resulting view and conditions go to rptTasks_ByUserDate. Unlike the by-person report, unassigned
' rows are not filtered out. An empty result or a scheduled run over 5000 rows records an error
' instead, and runReport runs only when no error exists.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
  Public Class TrafficProjectTasksByPersonDate
    Inherits StandardReportBase

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
      '35476, 35477, 35478, 35479, 35480, 35481, 35482, 35483, 35484,
      Me.loadLanguage("{'S_35478':{'text':'Status = All Active','DE':'Status = Alle Aktiv','stringKey':35478,'ES':'Estado: todo activo','FR':'Statut - Tous actifs'},'S_35479':{'text':'Department = ','DE':'Abteilung = ','stringKey':35479,'ES':'Departamento de la página de la inde ','FR':'Département '},'S_35476':{'text':'Status = ','DE':'Status = ','stringKey':35476,'ES':'Estado ? ','FR':'Statut '},'S_35477':{'text':'Status = All Inactive','DE':'Status = Alle inaktiv','stringKey':35477,'ES':'Estado: todos los inactivos','FR':'Statut - Tous inactifs'},'S_35484':{'text':'Only Tasks Ready to Start','DE':'Nur Starts bereit für Aufgaben','stringKey':35484,'ES':'Solo las tareas listas para comenzar','FR':'Seules les tâches prêtes à démarrer'},'S_35482':{'text':'Due Dates earlier than ','DE':'Fälligkeitsdaten vor ','stringKey':35482,'ES':'Fechas de vencimiento antes de ','FR':'Dates d’échéance plus tôt que '},'S_35483':{'text':'Exclude Completed Tasks','DE':'Abgeschlossene Aufgaben ausschließen','stringKey':35483,'ES':'Excluir tareas completadas','FR':'Exclure les tâches accomplies'},'S_35480':{'text':'Assigned To = ','DE':'Zugeordnet zu = ','stringKey':35480,'ES':'Asignado a ? ','FR':'Affecté à la '},'S_35481':{'text':'Due Dates later than ','DE':'Fälligkeitstermine später als ','stringKey':35481,'ES':'Fechas de vencimiento más tarde que ','FR':'Dates d’échéance plus tard que '}}")
      ' A failed initialization returns the response unchanged, so no query runs and setEndTime is
      ' skipped.
      If Not initReport(request, False, False) Then
        Return response
      End If
      reportName = "TrafficProjectTasksByPersonDate"
      rpt = New rptTasks_ByUserDate
      ' This stays True unless the user has the prjAccessAny right. While True, the query joins
      ' tAssignment so only projects assigned to the current user are listed.
      Dim isScheduled As Boolean = True 'whether to restriction to user
      Dim sql As String

    Dim lcDBSession As New DBSession
    lcDBSession.Load("user", Me.userKey, False)

    If lcDBSession.Right("prjAccessAny") Then      'Access only users/departments of they are in any department in the company 
      isScheduled = False
    End If

    Dim restrictByGLCompany As Boolean = Me.restrictToGLCompany

    sql = "Select ps.* from vTaskAssignment ps (nolock) "
      If isScheduled Then sql += " , tAssignment a (nolock) "
      sql += " Where CompanyKey = " & companyKey
      If isScheduled Then sql += " And ps.ProjectKey = a.ProjectKey And a.UserKey = " & userKey
      ' This keeps only rows whose GLCompanyKey is granted to the current user in
      ' tUserGLCompanyAccess.
      If restrictByGLCompany Then sql += " and GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "

      'where
      If u.OverrideBlank(parms("ClientKey"), 0L, "") > 0 Then
        sql += " and ClientKey = " & CLng(parms("ClientKey"))
        addCondition(lcDBSession.LangS("Client") & " = " & f.GetCompanyName(parms("ClientKey")), 100)
      End If
      ' A positive ProjectStatusKey selects one status, -2 means all inactive and -1 all active. A
      ' blank value becomes 0 through OverrideBlank and adds no filter.
      If u.OverrideBlank(parms("ProjectStatusKey"), 0L, "") > 0 Then
        sql += " and ProjectStatusKey = " & CLng(parms("ProjectStatusKey"))
        ' The number in the |key|text| token matches a string key passed to loadLanguage above.
        addCondition("|35476|Status = |" & f.GetStatusName(parms("ProjectStatusKey")), 100)
      ElseIf u.OverrideBlank(parms("ProjectStatusKey"), 0L, "") = -2 Then
        sql += " and Active = 0"
        addCondition("|35477|Status = All Inactive|", 100)
      ElseIf u.OverrideBlank(parms("ProjectStatusKey"), 0L, "") = -1 Then
        sql += " and Active = 1"
        addCondition("|35478|Status = All Active|", 100)
      End If
      ' A blank or zero DepartmentKey leaves departments unfiltered. A positive key keeps only
      ' rows whose ps.DepartmentKey equals it.
      If u.OverrideBlank(parms("DepartmentKey"), 0L, "") > 0 Then
        sql += " and ps.DepartmentKey = " & CLng(parms("DepartmentKey"))
        addCondition("|35479|Department = |" & f.GetDepartmentName(parms("DepartmentKey")), 100)
      End If
      If u.OverrideBlank(parms("UserKey"), 0L, "") > 0 Then
        ' The column is qualified with ps because the joined tAssignment also has a UserKey, which
        ' is restricted to the current user.
        sql += " and ps.UserKey = " & CLng(parms("UserKey"))
        addCondition("|35480|Assigned To = |" & f.GetUserName(parms("UserKey")), 100)
      End If
      ' Both bounds on PlanComplete are inclusive and use an escaped, quoted literal, so supplying
      ' both keeps the tasks due within that range.
      If u.ValueExists(parms("StartDate")) Then
        sql += " and PlanComplete >= '" & u.SQLEscape(parms("StartDate")) & "'"
        addCondition("|35481|Due Dates later than |" &
                           u.FormatDate(parms("StartDate"), culture, 0), 100)
      End If
      If u.ValueExists(parms("CompleteDate")) Then
        sql += " and PlanComplete <= '" & u.SQLEscape(parms("CompleteDate")) & "'"
        addCondition("|35482|Due Dates earlier than |" &
                           u.FormatDate(parms("CompleteDate"), culture, 0), 100)
      End If
      If u.OverrideBlank(parms("ExcludeCompleted"), 0L, "") = 1 Then
        ' Completion is tested on PercCompUser, the same column the by-person report uses.
        sql += " and PercCompUser < 100"
        addCondition("|35483|Exclude Completed Tasks|", 100)
      End If
      ' Only the value 1 turns this on. Blank and any other value leave PredecessorsComplete
      ' unfiltered.
      If u.OverrideBlank(parms("PredecessorsComplete"), 0L, "") = 1 Then
        addCondition("|35484|Only Tasks Ready to Start|", 100)
        sql += " and PredecessorsComplete = 1"
      End If
      ' Ordering by UserName first groups each person's rows, then sorts them by due date with the
      ' highest Priority first.
      sql += " Order By UserName, PlanComplete, Priority DESC"

      dv = d.ExecuteDataView(CommandType.Text, sql)

      If d.Populated Then
        ' The 5000-row cap applies only when calendarReportKey is positive. For example, a
        ' scheduled run returning 5001 rows records the error and skips the report.
        If u.OverrideNull(Me.calendarReportKey, 0L) > 0 And dv.Count > 5000 Then
          Me.appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
        Else
          rpt.conditions = conditions
          rpt.DataSource = dv
        End If
      Else
        appendError("No Data Found", "row", "", "")
      End If

      ' Any recorded error, such as No Data Found, suppresses runReport, but setEndTime still runs
      ' before the response is returned.
      If Not Me.errorsExist Then
        runReport()
      End If

      setEndTime()
      Return Me.response
    End Function

  End Class
End Namespace
