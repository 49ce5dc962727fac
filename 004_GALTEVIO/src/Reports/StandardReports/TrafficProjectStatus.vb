' Builds the project status report by reading filter parameters from the request and turning each
' one into a SQL clause against vProjectStatus, a setting on the rptProjectStatus object, or both.
' Each applied filter also records a readable condition line through addCondition. The query runs
' once, and its data view becomes the report's data source. If the view is empty, or a scheduled
' run returns more than 5000 rows, an error is appended instead. run follows a fixed order:
' loadLanguage, initReport, build the query and conditions, runReport only when no errors exist,
' then setEndTime.
Option Explicit On
Imports GALTEVIO.Framework
Imports com.theSilentGroup.Fluorine
Imports GALTEVIO.Utilities
Namespace Reports.StandardReports
Public Class TrafficProjectStatus
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private db As GALTEVIO.Framework.DAL = d
    Public Sub New()

    End Sub

    Public Overrides Function run(ByVal request As ASObject) As ASObject
        ' The stringKey values here match the numbers embedded in the "|key|English text|" strings
        ' passed to addCondition below, which is how those conditions get localized.
        loadLanguage("{'S_35444':{'FR':'L’ID de tâche commence par ','stringKey':35444,'text':'Task ID Begins with ','ES':'El identificador de tarea comienza con ','DE':'Task-ID beginnt mit '},'S_35445':{'FR':'Statut ','stringKey':35445,'text':'Status = ','ES':'Estado ? ','DE':'Status = '},'S_35443':{'FR':'Exclure les tâches accomplies','stringKey':35443,'text':'Exclude Completed Tasks','ES':'Excluir tareas completadas','DE':'Abgeschlossene Aufgaben ausschließen'},'S_36792':{'text':'Project Manager = ','DE':'Projektmanager = ','stringKey':36792,'ES':'Gerente de proyectos ? ','FR':'Chef de projet = '},'S_35450':{'FR':'Dates d’échéance plus tôt que ','stringKey':35450,'text':'Due Dates earlier than ','ES':'Fechas de vencimiento antes de ','DE':'Fälligkeitsdaten vor '},'S_35448':{'FR':'Gestionnaire de compte ','stringKey':35448,'text':'Account Manager = ','ES':'Administrador de cuentas ? ','DE':'Account Manager = '},'S_35449':{'FR':'Dates d’échéance plus tard que ','stringKey':35449,'text':'Due Dates later than ','ES':'Fechas de vencimiento más tarde que ','DE':'Fälligkeitstermine später als '},'S_35446':{'FR':'Statut - Tous inactifs','stringKey':35446,'text':'Status = All Inactive','ES':'Estado: todos los inactivos','DE':'Status = Alle inaktiv'},'S_35447':{'FR':'Statut - Tous actifs','stringKey':35447,'text':'Status = All Active','ES':'Estado: todo activo','DE':'Status = Alle Aktiv'}}")  'Must be the first line of code.
        ' When initialization fails, the response is returned as initReport left it, and no query
        ' runs.
        If Not initReport(request) Then Return response
        'init report object:
        reportName = "TrafficProjectStatus"
        rpt = New rptProjectStatus
        ' Users start restricted to their assigned projects, and only the prjAccessAny right lifts
        ' that restriction.
        Dim restrictToUser As Boolean = True
        ' A blank exportType defaults to 2, so only an explicit 4 marks the run as an export, and
        ' that value later goes to rpt.notToWrap.
        Dim isExport As Boolean = False  'for column-number
        Dim strQuery As String

        Dim dbs As New GALTEVIO.Framework.DBSession
        dbs.Load("user", userKey)
        If dbs.Right("prjAccessAny") Then restrictToUser = False
        Dim bRestrictGLCo As Boolean = restrictToGLCompany()
        If OverrideBlank(parms("exportType"), 2L) = 4 Then isExport = True

        strQuery = "Select * from vProjectStatus ps (nolock) "
        ' The comma join with tAssignment is completed by the predicate added on the next
        ' restricted line, and without that predicate it would be a cross product.
        If restrictToUser Then strQuery &= " , tAssignment a (nolock) "
        strQuery &= " where CompanyKey = " & CStr(companyKey)
        If restrictToUser Then strQuery &= " And ps.ProjectKey = a.ProjectKey and a.UserKey = " & userKey
        ' Keeps only rows whose GL company appears in the user's tUserGLCompanyAccess list.
        If bRestrictGLCo Then strQuery &= " and GLCompanyKey in (select GLCompanyKey from tUserGLCompanyAccess (nolock) where UserKey = " & userKey & ") "
        ' A blank or missing ClientKey becomes 0, so it adds no client filter.
        If OverrideBlank(parms("ClientKey"), 0L) > 0 Then
            strQuery &= " and ClientKey = " & CLng(parms("ClientKey"))
            addCondition(dbs.LangS("Client") & " = " & GetCompanyName(parms("ClientKey")), 100)
        End If

        ' Completed tasks are not filtered in SQL here, because the flag is only handed to the
        ' report object.
        If OverrideBlank(parms("ExcludeCompleted"), 0L) = 1 Then
            rpt.bExludeCompleted = True
            addCondition("|35443|Exclude Completed Tasks|", 100)
        Else
            rpt.bExludeCompleted = False
        End If

        ' The TaskID prefix likewise reaches only the report object and the condition text, never
        ' the query.
        If ValueExists(parms("TaskID")) Then
            rpt.sTaskID = OverrideBlank(parms("TaskID"), "")
            addCondition("|35444|Task ID Begins with |" & OverrideBlank(parms("TaskID"), ""), 100)
        End If

        ' A positive key filters one status, -2 selects inactive projects, -1 selects active ones,
        ' and a non-numeric value falls back to active only. A numeric 0, for example, matches no
        ' branch and adds no status filter, so both active and inactive projects are returned.
        If IsNumeric(parms("ProjectStatusKey")) Then
            If parms("ProjectStatusKey") > 0 Then
                strQuery &= " and ProjectStatusKey = " & CLng(parms("ProjectStatusKey"))
                addCondition("|35445|Status = |" & GetStatusName(parms("ProjectStatusKey")), 100)
            ElseIf parms("ProjectStatusKey") = -2 Then
                strQuery &= " and Active = 0"
                addCondition("|35446|Status = All Inactive|", 100)
            ElseIf parms("ProjectStatusKey") = -1 Then
                strQuery &= " and Active = 1"
                addCondition("|35447|Status = All Active|", 100)
            End If
        Else
            strQuery &= " and Active = 1"
            addCondition("|35447|Status = All Active|", 100)
        End If


        If OverrideBlank(parms("AccountManager"), 0L) > 0 Then
            strQuery &= " and AccountManager = " & CLng(parms("AccountManager"))
            addCondition("|35448|Account Manager = |" & GetUserName(parms("AccountManager")), 100)
        End If

        If OverrideBlank(parms("ProjectManager"), 0L) > 0 Then
            strQuery &= " and ProjectManager = " & CLng(parms("ProjectManager"))
            addCondition("|36792|Project Manager = |" & GetUserName(parms("ProjectManager")), 100)
        End If

        ' The SQL CompleteDate bound is added only when ShowTasks is 0. With ShowTasks = 1 and a
        ' StartDate given, the date reaches only rpt.dteStartDate and the condition text.
        If ValueExists(parms("StartDate")) Then
            rpt.dteStartDate = parms("StartDate")
            If OverrideBlank(parms("ShowTasks"), 0L) = 0 Then strQuery &= " AND CompleteDate >= '" & SQLEscape(parms("StartDate")) & "'"

            addCondition("|35449|Due Dates later than |" & FormatDate(parms("StartDate"), culture), 100)
        Else
            ' When no date is given, a wide default range is supplied so the report object always
            ' has bounds to compare against.
            rpt.dteStartDate = "1/1/1950"
        End If

        If ValueExists(parms("CompleteDate")) Then
            rpt.dteEndDate = parms("CompleteDate")
            If OverrideBlank(parms("ShowTasks"), 0L) = 0 Then strQuery &= " AND CompleteDate <= '" & SQLEscape(parms("CompleteDate")) & "'"
            addCondition("|35450|Due Dates earlier than |" & FormatDate(parms("CompleteDate"), culture), 100)
        Else
            rpt.dteEndDate = "12/12/2050"
        End If
        ' The ORDER BY is appended after every WHERE fragment, because any filter added later
        ' would produce invalid SQL.
        strQuery &= " Order By CustomerID, ProjectNumber"

        If OverrideBlank(parms("ShowTasks"), 0L) = 1 Then
            rpt.bShowTasks = True
        Else
            rpt.bShowTasks = False
        End If
        If OverrideBlank(parms("HideHours"), 0L) = 1 Then
            rpt.bHideHours = True
        Else
            rpt.bHideHours = False
        End If


        dv = db.ExecuteDataView(CommandType.Text, strQuery)
        If db.Populated Then
            ' The row limit applies only to scheduled runs (calendarReportKey > 0), so interactive
            ' runs of any size proceed.
            If OverrideNull(calendarReportKey, 0L) > 0 And dv.Count > 5000 Then
                appendError("Your scheduled report was not sent because it exceeded the 5000 line limit.", "row")
            Else
                ' Report settings and the data source are assigned only on the success path.
                rpt.notToWrap = isExport
                rpt.conditions = conditions
                rpt.DataSource = dv
            End If
        Else
            appendError("No Data Found", "row")
        End If


        ' Any appended error, such as "No Data Found", skips runReport, but the end time is still
        ' set and the response returned.
        If Not errorsExist Then runReport()
        setEndTime()
        Return response
    End Function
End Class
End Namespace
