' Builds and runs a task report grouped by the assigned person. Once initReport succeeds, it
' assembles one SQL string over vTaskAssignment from the caller's parameters, records a readable
' condition for each filter, and hands the view and conditions to rptTasks_ByUser. Tasks without a
' UserName are excluded unless the Unassigned parameter is 1. An empty result or a scheduled run
' over 5000 rows records an error instead, and runReport runs only when no error exists.
Imports System.Data.SqlClient
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
  Public Class TrafficProjectTasksByPerson
    Inherits StandardReportBase

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
      '35467, 35468, 35469, 35470, 35471,
      Me.loadLanguage("{'S_35474':{'text':'Due Dates earlier than ','DE':'Fälligkeitsdaten vor ','stringKey':35474,'ES':'Fechas de vencimiento antes de ','FR':'Dates d’échéance plus tôt que '},'S_35475':{'text':'Exclude Completed Tasks','DE':'Abgeschlossene Aufgaben ausschließen','stringKey':35475,'ES':'Excluir tareas completadas','FR':'Exclure les tâches accomplies'},'S_35472':{'text':'Assigned To = ','DE':'Zugeordnet zu = ','stringKey':35472,'ES':'Asignado a ? ','FR':'Affecté à la '},'S_35473':{'text':'Due Dates later than ','DE':'Fälligkeitstermine später als ','stringKey':35473,'ES':'Fechas de vencimiento más tarde que ','FR':'Dates d’échéance plus tard que '},'S_35470':{'text':'Status = All Inactive','DE':'Status = Alle inaktiv','stringKey':35470,'ES':'Estado: todos los inactivos','FR':'Statut - Tous inactifs'},'S_35471':{'text':'Status = All Active','DE':'Status = Alle Aktiv','stringKey':35471,'ES':'Estado: todo activo','FR':'Statut - Tous actifs'},'S_35468':{'text':'Only Tasks Ready to Start','DE':'Nur Starts bereit für Aufgaben','stringKey':35468,'ES':'Solo las tareas listas para comenzar','FR':'Seules les tâches prêtes à démarrer'},'S_35469':{'text':'Status = ','DE':'Status = ','stringKey':35469,'ES':'Estado ? ','FR':'Statut '},'S_35467':{'text':'No Unassigned Tasks','DE':'Keine nicht zugewiesenen Aufgaben','stringKey':35467,'ES':'Sin tareas sin asignar','FR':'Pas de tâches non assignées'}}")

      ' A failed initialization returns the response unchanged, so no query runs and setEndTime is
      ' skipped.
      If Not initReport(request, False, False) Then
        Return response
      End If
      reportName = "TrafficProjectTasksByPerson"

      rpt = New rptTasks_ByUser

      ' This stays True unless the user has the prjAccessAny right. While True, tAssignment is
      ' joined so only projects assigned to the current user are listed.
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
    ' Rows are limited to the GL companies listed for the current user in tUserGLCompanyAccess.
    If restrictByGLCompany Then sql += " and GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
      'where
      If u.OverrideBlank(parms("Unassigned"), 0L, "") <> 1 Then
        sql += " and Not UserName IS NULL"
        addCondition("|35467|No Unassigned Tasks|", 100)
      End If
      If u.OverrideBlank(parms("ClientKey"), 0L, "") > 0 Then
        sql += " and ClientKey = " & CLng(parms("ClientKey"))
        addCondition(lcDBSession.LangS("Client") & " = " & f.GetCompanyName(parms("ClientKey")), 100)
      End If
      ' Only the value 1 turns this on, keeping tasks whose PredecessorsComplete is 1.
      If u.OverrideBlank(parms("PredecessorsComplete"), 0L, "") = 1 Then
        addCondition("|35468|Only Tasks Ready to Start|", 100)
        sql += " and PredecessorsComplete = 1"
      End If
      ' ProjectStatusKey is compared as given here, without OverrideBlank. A positive value picks
      ' one status, -2 means all inactive and -1 all active.
      If parms("ProjectStatusKey") > 0 Then
        sql += " and ProjectStatusKey = " & CLng(parms("ProjectStatusKey"))
        addCondition("|35469|Status = |" & f.GetStatusName(parms("ProjectStatusKey")), 100)
      ElseIf parms("ProjectStatusKey") = -2 Then
        sql += " and Active = 0"
        addCondition("|35470|Status = All Inactive|", 100)
      ElseIf parms("ProjectStatusKey") = -1 Then
        sql += " and Active = 1"
        addCondition("|35471|Status = All Active|", 100)
      End If
      If u.OverrideBlank(parms("UserKey"), 0L, "") > 0 Then
        ' The column is qualified with ps because tAssignment, when joined, also has a UserKey,
        ' which is tied to the current user.
        sql += " and ps.UserKey = " & CLng(parms("UserKey"))
        addCondition("|35472|Assigned To = |" & f.GetUserName(parms("UserKey")), 100)
      End If
      ' Both bounds on PlanComplete are inclusive and use an escaped, quoted literal, so giving
      ' both keeps the tasks due between them.
      If u.ValueExists(parms("StartDate")) Then
        sql += " and PlanComplete >= '" & u.SQLEscape(parms("StartDate")) & "'"
        addCondition("|35473|Due Dates later than |" & _
                           u.FormatDate(parms("StartDate"), culture, 0), 100)
      End If
      If u.ValueExists(parms("CompleteDate")) Then
        sql += " and PlanComplete <= '" & u.SQLEscape(parms("CompleteDate")) & "'"
        addCondition("|35474|Due Dates earlier than |" & _
                           u.FormatDate(parms("CompleteDate"), culture, 0), 100)
      End If
      If u.OverrideBlank(parms("ExcludeCompleted"), 0L, "") = 1 Then
        ' Completion is judged by PercCompUser, not the PercComp column the by-date report uses.
        sql += " and PercCompUser < 100"
        addCondition("|35475|Exclude Completed Tasks|", 100)
      End If
      ' Sorting by UserName first keeps each person's tasks together, then orders them by due date
      ' with the highest Priority first.
      sql += " Order By UserName, PlanComplete, Priority DESC"

      dv = d.ExecuteDataView(CommandType.Text, sql)

      If d.Populated Then
        ' The 5000-row cap applies only to scheduled runs, where calendarReportKey is positive.
        ' Interactive runs of any size go through.
        If u.OverrideNull(Me.calendarReportKey, 0L) > 0 And dv.Count > 5000 Then
          Me.appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row", "", "")
        Else
          rpt.conditions = conditions
          rpt.DataSource = dv
        End If
      Else
        appendError("No Data Found", "row", "", "")
      End If

      ' Any recorded error, including No Data Found, suppresses runReport, but setEndTime is
      ' always reached.
      If Not Me.errorsExist Then
        runReport()
      End If

      setEndTime()
      Return Me.response
    End Function

  End Class
End Namespace
