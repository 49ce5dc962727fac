' Builds the project tasks report from vReport_ProjectTasks. Unlike the status report, every
' filter here becomes a SQL clause, and the only access restriction is by GL company, with no
' check of the user's assignments. Each applied filter records a localized condition line through
' addCondition. Dates are filtered in one of two modes chosen by DueOnOrBeforeCompleteDate. The
' single query result then goes through the same empty-result check, scheduled 5000-row limit, and
' runReport/setEndTime sequence as the other standard reports.
Option Explicit On
Imports GALTEVIO.Framework
Imports com.theSilentGroup.Fluorine
Namespace Reports.StandardReports
Public Class TrafficProjectTasks
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private db As GALTEVIO.Framework.DAL = d
    Public Sub New()

    End Sub

    Public Overrides Function run(ByVal request As ASObject) As ASObject
        loadLanguage("{'S_35458':{'text':'Complete Dates later than ','DE':'Vollständige Termine später als ','stringKey':35458,'ES':'Fechas completas más tarde que ','FR':'Dates complètes plus tard que '},'S_35459':{'text':'Start Dates earlier than ','DE':'Startdaten vor ','stringKey':35459,'ES':'Fechas de inicio anteriores a ','FR':'Dates de début plus tôt que '},'S_35456':{'text':'Account Manager = ','DE':'Account Manager = ','stringKey':35456,'ES':'Administrador de cuentas ? ','FR':'Gestionnaire de compte '},'S_35457':{'text':'Complete Dates on or before than ','DE':'Vollständige Termine auf oder vor ','stringKey':35457,'ES':'Fechas completas en o antes de ','FR':'Dates complètes sur ou avant que '},'S_35454':{'text':'Status = All Inactive','DE':'Status = Alle inaktiv','stringKey':35454,'ES':'Estado: todos los inactivos','FR':'Statut - Tous inactifs'},'S_35455':{'text':'Status = All Active','DE':'Status = Alle Aktiv','stringKey':35455,'ES':'Estado: todo activo','FR':'Statut - Tous actifs'},'S_35452':{'text':'Only Tasks Ready to Start','DE':'Nur Starts bereit für Aufgaben','stringKey':35452,'ES':'Solo las tareas listas para comenzar','FR':'Seules les tâches prêtes à démarrer'},'S_35453':{'text':'Status = ','DE':'Status = ','stringKey':35453,'ES':'Estado ? ','FR':'Statut '},'S_35451':{'text':'Exclude Completed Tasks','DE':'Abgeschlossene Aufgaben ausschließen','stringKey':35451,'ES':'Excluir tareas completadas','FR':'Exclure les tâches accomplies'}}")  'Must be the first line of code.
        If Not initReport(request) Then Return response
        'init report object:
        reportName = "TrafficProjectTasks"
        rpt = New rptProjectAssignments
        Dim strQuery As String

        Dim dbs As New GALTEVIO.Framework.DBSession
        dbs.Load("user", userKey)
        ' Keeps only rows whose GL company appears in the user's tUserGLCompanyAccess list.
        Dim bRestrictGLCo As Boolean = restrictToGLCompany()
        strQuery = "SELECT * FROM vReport_ProjectTasks WHERE CompanyKey = " & CStr(companyKey)
        If bRestrictGLCo Then strQuery &= " and GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
        ' A blank ClientKey becomes 0, so it adds no client filter.
        If OverrideBlank(parms("ClientKey"), 0L) > 0 Then
            strQuery &= " and ClientKey = " & CLng(parms("ClientKey"))
            addCondition(dbs.LangS("Client") & " = " & GetCompanyName(parms("ClientKey")), 100)
        End If

        If OverrideBlank(parms("ExcludeCompleted"), 0L) = 1 Then
            addCondition("|35451|Exclude Completed Tasks|", 100)
            ' Tasks at 100 percent complete are excluded in the query itself.
            strQuery &= " and PercComp < 100"
        End If

        If OverrideBlank(parms("PredecessorsComplete"), 0L) = 1 Then
            addCondition("|35452|Only Tasks Ready to Start|", 100)
            ' Keeps only tasks whose predecessors are all complete.
            strQuery &= " and PredecessorsComplete = 1"
        End If

        ' A positive key filters one status, -2 selects inactive, -1 selects active, and a
        ' non-numeric value defaults to active only. A numeric 0 adds no status filter at all.
        If IsNumeric(parms("ProjectStatusKey")) Then
            If parms("ProjectStatusKey") > 0 Then
                strQuery &= " and ProjectStatusKey = " & CLng(parms("ProjectStatusKey"))
                addCondition("|35453|Status = |" & GetStatusName(parms("ProjectStatusKey")), 100)
            ElseIf parms("ProjectStatusKey") = -2 Then
                strQuery &= " and Active = 0"
                addCondition("|35454|Status = All Inactive|", 100)
            ElseIf parms("ProjectStatusKey") = -1 Then
                strQuery &= " and Active = 1"
                addCondition("|35455|Status = All Active|", 100)
            End If
        Else
            strQuery &= " and Active = 1"
            addCondition("|35455|Status = All Active|", 100)
        End If

        If OverrideBlank(parms("AccountManager"), 0L) > 0 Then
            strQuery &= " and AccountManager = " & CLng(parms("AccountManager"))
            addCondition("|35456|Account Manager = |" & GetUserName(parms("AccountManager")), 100)
        End If


        ' In due-date mode, StartDate is ignored and only CompleteDate bounds TaskComplete. The
        ' ScheduleTask = 1 restriction applies even when no CompleteDate is given.
        If OverrideBlank(parms("DueOnOrBeforeCompleteDate"), 0L) > 0 Then
            If ValueExists(parms("CompleteDate")) Then
                addCondition("|35457|Complete Dates on or before than |" & FormatDate(parms("CompleteDate"), culture), 100)
                strQuery &= " and TaskComplete <= '" & SQLEscape(parms("CompleteDate")) & "'"
            End If
            strQuery &= " and ScheduleTask = 1 "
        Else 'changing dates as of 17021 to just look at <> range
            ' In range mode, the two tests together keep tasks that overlap the window. A task
            ' that starts before StartDate but completes inside the window passes both tests.
            If ValueExists(parms("StartDate")) Then
                addCondition("|35458|Complete Dates later than |" & FormatDate(parms("StartDate"), culture), 100)
                strQuery &= " and TaskComplete >= '" & SQLEscape(parms("StartDate")) & "'"
            End If

            If ValueExists(parms("CompleteDate")) Then
                ' This condition label describes the TaskStart bound below, even though its value
                ' comes from the CompleteDate parameter.
                addCondition("|35459|Start Dates earlier than |" & FormatDate(parms("CompleteDate"), culture), 100)
                strQuery &= " and TaskStart <= '" & SQLEscape(parms("CompleteDate")) & "'"
            End If
        End If

        ' When the VisibleToClient flag is 1, rows marked hidden from the client are dropped.
        If OverrideBlank(parms("VisibleToClient"), 0L) = 1 Then
            strQuery &= " AND HideFromClient = 0"
        End If

        ' Adding ProjectOrder keeps tasks in their project sequence within each customer and
        ' project group.
        strQuery &= " ORDER BY CustomerID, ProjectNumber, ProjectOrder"

        Debug.WriteLine(strQuery)


        dv = db.ExecuteDataView(CommandType.Text, strQuery)
        If db.Populated Then
            ' The row limit applies only to scheduled runs (calendarReportKey > 0).
            If OverrideNull(calendarReportKey, 0L) > 0 And dv.Count > 5000 Then
                appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
            Else
                ' HideDescription is set only when the flag is 1, and otherwise the report object
                ' keeps its own default.
                If OverrideBlank(parms("HideDescription"), 0L) = 1 Then
                    rpt.mbHideDescription = True
                End If
                rpt.conditions = conditions
                rpt.DataSource = dv
            End If
        Else
            appendError("No Data Found", "row")
        End If


        ' Any appended error skips runReport, but the end time is still recorded and the response
        ' returned.
        If Not errorsExist Then runReport()
        setEndTime()
        Return response
    End Function
End Class
End Namespace
