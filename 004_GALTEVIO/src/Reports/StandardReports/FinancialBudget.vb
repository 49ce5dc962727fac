' Runs the GL budget report for the selected company, budget and optional class, client, GL
' company, office and department keys. A localized string table is loaded first, and the report
' parameters are passed to the procedure spRptGLBudget. The result set is bound to
' rptFinancialBudget. Condition lines describe the filters, using string keys from that table. The
' report is rendered only when no errors have been recorded, such as the missing-data error.
Imports System.Drawing.Printing

Imports GrapeCity.ActiveReports
Imports GrapeCity.ActiveReports.Export.Pdf
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework
Imports GALTEVIO.Reports.Rpt
Namespace Reports.StandardReports
Public Class FinancialBudget
    Inherits StandardReportBase
    Private db As GALTEVIO.Framework.DAL = d
    Private Trap As GALTEVIO.Framework.Utilities = Me

#Region "Custom Logic"
#End Region

    Public Overrides Function run(request As ASObject) As ASObject
        'language file support
        loadLanguage("{'S_35095':{'text':'Class: ','DE':'Klasse: ','stringKey':35095,'ES':'Clase: ','FR':'Classe: '},'S_35086':{'text':'Income and Expenses Only','DE':'Nur Erträge und Aufwendungen','stringKey':35086,'ES':'Ingresos y gastos solamente','FR':'Revenus et dépenses seulement'},'S_35087':{'text':'Rollup Companies','DE':'Rollup-Unternehmen','stringKey':35087,'ES':'Empresas consolidados','FR':'Entreprises Rollup'},'S_35088':{'text':'Rollup Offices','DE':'Rollup-Büros','stringKey':35088,'ES':'Oficinas de rollup','FR':'Bureaux Rollup'},'S_35089':{'text':'Rollup Departments','DE':'Rollup-Abteilungen','stringKey':35089,'ES':'Departamentos consolidados','FR':'Départements Rollup'},'S_35092':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35092,'ES':'Empresa: ','FR':'Société: '},'S_35093':{'text':'Office: ','DE':'Büro: ','stringKey':35093,'ES':'Oficina: ','FR':'Bureau: '},'S_35090':{'text':'Rollup Classes','DE':'Rollupklassen','stringKey':35090,'ES':'Clases de rollup','FR':'Cours rollup'},'S_35091':{'text':'Rollup Clients','DE':'Rollupclients','stringKey':35091,'ES':'Clientes consolidados','FR':'Rollup Clients'},'S_35096':{'text':'ClientKey: ','DE':'ClientKey: ','stringKey':35096,'ES':'ClientKey: ','FR':'ClientKey: '},'S_35094':{'text':'Department: ','DE':'Abteilung: ','stringKey':35094,'ES':'Departamento: ','FR':'Département: '}}")
        If Not Me.initReport(request) Then Return response

        ' reportName and rpt must be set before runReport renders the output.
        reportName = "FinancialBudget"
        rpt = New rptFinancialBudget()

        Dim intExpenseOnly As Short = Math.Abs(CInt(Trap.OverrideBlank(Me.parms("ExpenseOnly"), False, "")))
        db.AddParameter("@CompanyKey", SqlDbType.Int, DBValue(Me.parms("CompanyKey")))
        db.AddParameter("@GLBudgetKey", SqlDbType.Int, DBValue(Me.parms("GLBudgetKey")))
        db.AddParameter("@ClassKey", SqlDbType.Int, DBValue(Me.parms("ClassKey")))
        db.AddParameter("@ClientKey", SqlDbType.Int, DBValue(Me.parms("ClientKey")))
        db.AddParameter("@GLCompanyKey", SqlDbType.Int, DBValue(Me.parms("GLCompanyKey")))
        db.AddParameter("@OfficeKey", SqlDbType.Int, DBValue(Me.parms("OfficeKey")))
        db.AddParameter("@DepartmentKey", SqlDbType.Int, DBValue(Me.parms("DepartmentKey")))
        db.AddParameter("@IncExpOnly", intExpenseOnly, 0, 0)
        dv = db.ExecuteDataView("spRptGLBudget")
        If db.Populated Then
            rpt.DataSource = dv
        Else
            Me.appendError("No Data Found", "row", "", "")
        End If

        ' Passes 1 as the fallback when the FirstMonth preference is blank.
        rpt.FirstMonth = Trap.OverrideBlank(getPreference("FirstMonth"), 1, "")
        rpt.BudgetName = Me.parms("BudgetName")

        If intExpenseOnly = 1 Then addCondition("|35086|Income and Expenses Only|", 100)
        If Trap.OverrideBlank(Me.parms("GLCompanyKey"), 0, "") = -1 Then addCondition("|35087|Rollup Companies|", 100)
        If Trap.OverrideBlank(Me.parms("OfficeKey"), 0, "") = -1 Then addCondition("|35088|Rollup Offices|", 100)
        If Trap.OverrideBlank(Me.parms("DepartmentKey"), 0, "") = -1 Then addCondition("|35089|Rollup Departments|", 100)
        If Trap.OverrideBlank(Me.parms("ClassKey"), 0, "") = -1 Then addCondition("|35090|Rollup Classes|", 100)
        If Trap.OverrideBlank(Me.parms("ClientKey"), 0, "") = -1 Then addCondition("|35091|Rollup Clients|", 100)

        ' For example, an OfficeKey of 7 adds the "Office: " label followed by the result of
        ' GetOfficeName(7).
        If Trap.OverrideBlank(Me.parms("GLCompanyKey"), 0, "") > 0 Then addCondition("|35092|Company: |" & GetGLCompanyName(Me.parms("GLCompanyKey")), 100)
        If Trap.OverrideBlank(Me.parms("OfficeKey"), 0, "") > 0 Then addCondition("|35093|Office: |" & GetOfficeName(Me.parms("OfficeKey")), 100)
        If Trap.OverrideBlank(Me.parms("DepartmentKey"), 0, "") > 0 Then addCondition("|35094|Department: |" & GetDepartmentName(Me.parms("DepartmentKey")), 100)
        If Trap.OverrideBlank(Me.parms("ClassKey"), 0, "") > 0 Then addCondition("|35095|Class: |" & GetClassName(Me.parms("ClassKey")), 100)
        ' The ClientKey label is filled from GetCompanyName.
        If Trap.OverrideBlank(Me.parms("ClientKey"), 0, "") > 0 Then addCondition("|35096|ClientKey: |" & GetCompanyName(Me.parms("ClientKey")), 100)

        If Not Me.errorsExist Then runReport()
        ' The end time is recorded whether or not the report ran.
        Me.setEndTime()
        Return response

    End Function

End Class
End Namespace
