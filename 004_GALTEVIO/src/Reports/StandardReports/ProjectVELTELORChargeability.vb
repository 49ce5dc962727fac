' Produces the chargeability summary report, and separately returns a count of active departments
' that have active users. run keeps the connection open while it creates a #departments temp
' table, fills it from the DepartmentKeys parameter, and then calls spRptVELTELORChargeability
' with company, GL company, date, approver, user and FilterBy values. When rows come back it adds
' a condition line per filter and sorts the view. It sets UseDepartment from the count query and
' binds the view. getCounts runs that same count query by itself.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class ProjectVELTELORChargeability
    Inherits GALTEVIO.Reports.Framework.StandardReportBase

    Public Overrides Function run(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        loadLanguage("{'S_35393':{'text':'GL Company: ','DE':'Firma GL: ','stringKey':35393,'ES':'Empresa GL: ','FR':'Société GL: '},'S_35392':{'text':'End Date: ','DE':'Enddatum: ','stringKey':35392,'ES':'Fecha de finalización: ','FR':'Date de fin: '},'S_35395':{'text':'Departments: ','DE':'Abteilungen: ','stringKey':35395,'ES':'Departamentos: ','FR':'Ministères: '},'S_35394':{'text':'GL Company: All','DE':'GL Unternehmen: Alle','stringKey':35394,'ES':'GL Company: Todos','FR':'SOCIÉTÉ GL: Tous'},'S_35397':{'text':'Manager: ','DE':'Manager: ','stringKey':35397,'ES':'director: ','FR':'Gestionnaire: '},'S_35396':{'text':'Departments: All','DE':'Abteilungen: Alle','stringKey':35396,'ES':'Departamentos: Todos','FR':'Départements: Tous'},'S_35399':{'text':'User: ','DE':'Benutzer: ','stringKey':35399,'ES':'Usuario: ','FR':'Utilisateur: '},'S_35398':{'text':'Managers: All','DE':'Manager: Alle','stringKey':35398,'ES':'Gerentes: Todos','FR':'Gestionnaires: Tous'},'S_35402':{'text':'Filter By : Contractor Only','DE':'Filter Nach : Nur Auftragnehmer','stringKey':35402,'ES':'Filtrar por : Solo contratista','FR':'Filtre par : Entrepreneur seulement'},'S_35400':{'text':'Users: All','DE':'Benutzer: Alle','stringKey':35400,'ES':'Usuarios: Todos','FR':'Utilisateurs: Tous'},'S_35401':{'text':'Filter By : Employee Only','DE':'Filter nach : Nur Mitarbeiter','stringKey':35401,'ES':'Filtrar por : Solo empleado','FR':'Filtre par : Employé seulement'},'S_35391':{'text':'Start Date: ','DE':'Startdatum: ','stringKey':35391,'ES':'Fecha de inicio: ','FR':'Date de début: '}}")
        If Not initReport(request, False, False) Then Return Me.response
        Me.reportName = "ProjectVELTELORChargeability"
        Me.rpt = New StandardReports.rptVELTELORChargeabilitySummary
        Dim cmd As DBSession = New DBSession
        cmd.Load("user", Me.userKey, False)
        Dim deptsListString As String = Me.u.OverrideBlank(Me.parms.Item("DepartmentKeys"), "")
        Dim deptsNameString As String = Me.u.OverrideBlank(Me.parms.Item("DepartmentNames"), "")
        ' A # temp table lives only as long as its connection, so the connection is held open from
        ' the create through the procedure call and released again near the end of run.
        Me.d.AutoCloseConnection = False
        Me.d.RemoveParameters(False)
        Dim cmdtext As String
        cmdtext = "create table #departments (DepartmentKey int null)"
        Me.d.ExecNonQuery(CommandType.Text, cmdtext, True)
        ' Keys may be separated by pipes or commas; '3|x,,7' yields entries 3, x, empty and 7, and
        ' only 3 and 7 are inserted because entries failing Long.TryParse are skipped. With no
        ' keys the table stays empty.
        If Len(deptsListString) > 0 Then
            deptsListString = deptsListString.Replace("|", ",")
            Dim deptKeys As Array = deptsListString.Split(",")
            For i As Integer = 0 To deptKeys.Length - 1
                Dim deptKey As Long
                If Long.TryParse(CStr(deptKeys(i)), deptKey) Then
                    ' The insert text is built from the parsed Long, not from the raw entry, with
                    ' one statement per key.
                    cmdtext = "insert #departments (DepartmentKey) "
                    cmdtext &= " values (" & deptKey & ") "
                    Me.d.ExecNonQuery(CommandType.Text, cmdtext, True)
                End If
            Next
        End If
        Me.d.RemoveParameters(False)
        Me.d.AddParameter("@CompanyKey", SqlDbType.Int, Me.companyKey)
        Me.d.AddParameter("@GLCompanyKey", SqlDbType.Int, Me.u.DBValue(Me.parms.Item("GLCompanyKey")))
        Me.d.AddParameter("@StartDate", SqlDbType.Date, Me.u.DBValue(Me.parms.Item("StartDate")))
        Me.d.AddParameter("@EndDate", SqlDbType.Date, Me.u.DBValue(Me.parms.Item("EndDate")))
        Me.d.AddParameter("@TimeApproverKey", SqlDbType.Int, Me.u.DBValue(Me.parms.Item("TimeApproverKey")))
        Me.d.AddParameter("@UserKey", SqlDbType.Int, Me.u.DBValue(Me.parms.Item("UserKey")))
        ' A blank FilterBy becomes -1. The conditions below print Employee Only for 0 and
        ' Contractor Only for 1, and print no filter line for any other value.
        Me.d.AddParameter("@FilterBy", SqlDbType.Int, Me.u.OverrideBlank(Me.parms.Item("FilterBy"), -1, ""))
        Me.dv = Me.d.ExecuteDataView("spRptVELTELORChargeability")
        If Me.d.Populated Then
            ' Date lines are added only when the value is not DBNull, and they show the value
            ' converted to text without date formatting.
            If Not IsDBNull(Me.u.DBValue(Me.parms.Item("StartDate"))) Then addCondition("|35391|Start Date: |" & Me.u.DBValue(Me.parms.Item("StartDate")), 100)
            If Not IsDBNull(Me.u.DBValue(Me.parms.Item("EndDate"))) Then addCondition("|35392|End Date: |" & Me.u.DBValue(Me.parms.Item("EndDate")), 100)
            Dim nGLCompany As Long
            ' A blank GLCompanyKey becomes -1. A positive key shows the company name, 0 shows 'Is
            ' Blank' under key 0 with no localized string, and a negative value shows All.
            nGLCompany = Me.u.OverrideBlank(Me.parms.Item("GLCompanyKey"), -1, "")
            If nGLCompany > 0 Then
                addCondition("|35393|GL Company: |" & f.GetGLCompanyName(nGLCompany), 100)
            ElseIf nGLCompany = 0 Then
                addCondition("|0|GL Company: Is Blank|", 100)
            Else
                addCondition("|35394|GL Company: All|", 100)
            End If
            ' Names arrive pipe-separated; 'Art|Media' is displayed as 'Art, Media'.
            If Len(deptsNameString) > 0 Then
                deptsNameString = deptsNameString.Replace("|", ", ")
                addCondition("|35395|Departments: |" & deptsNameString, 100)
            Else
                addCondition("|35396|Departments: All|", 100)
            End If
            ' Blank approver and user keys become 0, so a name is looked up only for a positive
            ' key; otherwise the All line is added.
            If Me.u.OverrideBlank(Me.parms.Item("TimeApproverKey"), 0, "") > 0 Then
                addCondition("|35397|Manager: |" & f.GetUserName(Me.parms("TimeApproverKey")), 100)
            Else
                addCondition("|35398|Managers: All|", 100)
            End If
            If Me.u.OverrideBlank(Me.parms.Item("UserKey"), 0, "") > 0 Then
                addCondition("|35399|User: |" & f.GetUserName(Me.parms("UserKey")), 100)
            Else
                addCondition("|35400|Users: All|", 100)
            End If

            If Me.u.OverrideBlank(Me.parms.Item("FilterBy"), -1, "") = 0 Then
                addCondition("|35401|Filter By : Employee Only|", 100)
            Else
                If Me.u.OverrideBlank(Me.parms.Item("FilterBy"), -1, "") = 1 Then
                    addCondition("|35402|Filter By : Contractor Only|", 100)
                End If
            End If
            ' count(*) over the join counts pairs of an active department with an active user in
            ' this company, so a department with three active users adds three.
            cmdtext = "Select count(*) as DepartmentCount from tDepartment d (nolock)" &
            " inner join tUser u (nolock) on d.DepartmentKey = u.DepartmentKey "
            cmdtext &= "where d.CompanyKey = " & Me.companyKey
            cmdtext &= " and d.Active = 1 and u.Active = 1 "
            Me.d.RemoveParameters(False)
            Dim countRow As DataRow = Me.d.ExecuteDataRow(CommandType.Text, cmdtext)
            Dim deptCount As Long
            ' If no row came back, deptCount keeps its default of 0 and UseDepartment ends up
            ' False.
            If Me.d.Populated Then
                deptCount = Me.u.OverrideNull(countRow("DepartmentCount"), 0)
            End If

            ' Rows are ordered by company, then department, manager and user before being bound.
            Me.dv.Sort = "CompanyName,DepartmentName,ManagerName,UserName"
            Me.rpt.UseDepartment = deptCount > 0
            Me.rpt.conditions = Me.conditions
            Me.rpt.DataSource = Me.dv

        Else
            Me.appendError("No Data Found", "row", "", "")
        End If
        ' The auto-close flag is restored whether or not data was found, before the report runs.
        Me.d.AutoCloseConnection = True
        If Not Me.errorsExist Then Me.runReport()
        Me.setEndTime()
        Return Me.response

    End Function
    ''' <summary>
    ''' Uses initRequest instead of initReport and builds no report. The count row is converted to
    ''' an object, placed under departmentCount, and then setResponse produces the reply.
    ''' </summary>
    Public Function getCounts(request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
        If Not Me.initRequest(request, True, False) Then Return Me.response
        Dim depts As DataRow
        Dim cmdtext As String = "Select count(*) as DepartmentCount from tDepartment d (nolock)" &
        " inner join tUser u (nolock) on d.DepartmentKey = u.DepartmentKey "
        cmdtext &= "where d.CompanyKey = " & Me.companyKey
        cmdtext &= " and d.Active = 1 and u.Active = 1 "
        depts = Me.d.ExecuteDataRow(CommandType.Text, cmdtext)
        Dim ado As com.TheSilentGroup.Fluorine.ASObject = Me.getASObjectFromDataRow(depts, False)
        Me.response("departmentCount") = ado
        Return Me.setResponse()
    End Function


End Class
End Namespace
