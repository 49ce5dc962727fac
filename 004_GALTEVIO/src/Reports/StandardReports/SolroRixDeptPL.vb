' Builds the SolroRixDeptPL report from spMeldeVioPLDept in three ways: run binds the rows to the
' report and runs it, getData(request) returns a copy of the rows, and getDataForScreen(request)
' returns the first result table. Both private loaders read the same request parameters, reset and
' fill the same procedure parameters, add filter conditions, and set the shared useGLCompany,
' glCompanyKey and glReportLogo fields. run must therefore call getData before it reads conditions
' or glReportLogo. Failures are appended as errors rather than thrown, and output is produced only
' when none exist.
Imports GALTEVIO.Framework
Imports com.TheSilentGroup.Fluorine
Imports GALTEVIO.Reports.Framework.BaseBusObj
Imports GrapeCity.ActiveReports

Namespace Reports.StandardReports
  Public Class SolroRixDeptPL
    Inherits GALTEVIO.Reports.Framework.StandardReportBase
    Private gl As New GALTEVIO.Framework.Functions
    Private db As GALTEVIO.Framework.DAL = d

    Private useGLCompany As Boolean
    ''' <summary>
    ''' Stays empty unless a specific GL company, with a key other than -1 or 0, was looked up; run
    ''' copies it onto the report.
    ''' </summary>
    Private glReportLogo As String = String.Empty
    ''' <summary>
    ''' -1 is shown as all companies and 0 as a blank company; any other key is looked up for its
    ''' name and logo.
    ''' </summary>
    Private glCompanyKey As Long

    Public Overrides Function run(request As ASObject) As ASObject
      ' Passes the texts, with German, Spanish and French versions, for string keys 35078 to
      ' 35085, which the condition strings below carry between pipes; it is called before
      ' initReport.
      Call loadLanguage("{'S_35081':{'text':'All Companies','DE':'Alle Unternehmen','stringKey':35081,'ES':'Todas las empresas','FR':'Toutes les entreprises'},'S_35084':{'text':'Sales Person: ','DE':'Vertriebsperson: ','stringKey':35084,'ES':'Persona de Ventas: ','FR':'Personne de vente : '},'S_35078':{'text':'Date Range: All ','DE':'Datumsbereich: Alle ','stringKey':35078,'ES':'Intervalo de fechas: Todos ','FR':'Plage de date: Tous les '},'S_35079':{'text':'Start Date ','DE':'Startdatum ','stringKey':35079,'ES':'Fecha de inicio ','FR':'Date de début '},'S_35085':{'text':'Account Manager: ','DE':'Account-Manager: ','stringKey':35085,'ES':'Gerente de cuenta: ','FR':'Gestionnaire de compte: '},'S_35082':{'text':'Company Is Blank','DE':'Unternehmen ist leer','stringKey':35082,'ES':'La empresa está en blanco','FR':'Société est vide'},'S_35083':{'text':'Company: ','DE':'Unternehmen: ','stringKey':35083,'ES':'Empresa: ','FR':'Société: '},'S_35080':{'text':'End Date ','DE':'Enddatum ','stringKey':35080,'ES':'Fecha de finalización ','FR':'Date de fin '}}")
      'Init report sets up data connection, report definitions, common strings
      If Not initReport(request) Then Return response

      'Do a best attempt to load any data
      Try
        'Get the data.
        Dim dv As DataView = getData()

        'Build the report definition
        reportName = "SolroRixDeptPL"
        ' conditions holds what getData added through addCondition, so this must come after the
        ' call.
        rpt.conditions = conditions
        rpt.DataSource = dv
        rpt.msGLCompanyLogo = glReportLogo

      Catch ex As Exception
        appendError(ex.Message)
      End Try

      'Only run report if there were no errors.
      If Not errorsExist Then runReport()

      setEndTime()

      Return response
    End Function

    ''' <summary>
    ''' Returns the data to the caller instead of running the report: a copy of the view's table
    ''' named table, plus the conditions.
    ''' </summary>
    Public Function getData(request As ASObject) As ASObject
      'Init report sets up data connection, report definitions, common strings
      If Not initReport(request) Then Return response

      'Get the data.
      Dim dv As DataView = getData()
      ' Stops before ToTable when getData appended an error, No Data Found included.
      If errorsExist Then Return response

      Me.addTable(dv.ToTable.Copy, "table")
      data.Add("conditions", conditions)

      Return setResponse()

    End Function

    ''' <summary>
    ''' Like getData(request), but it uses the screen loader, whose conditions also name the sales
    ''' person and account manager, and it adds the table as projects.
    ''' </summary>
    Public Function getDataForScreen(request As ASObject) As ASObject
      'Init report sets up data connection, report definitions, common strings
      If Not initReport(request) Then Return response

      'Get the data.
      Dim dt As DataTable = getDataForScreen()

      ' dt is never Nothing, because the loader returns an empty DataTable when no table came
      ' back.
      addTable(dt, "projects")
      data.Add("conditions", conditions)

      Return setResponse()

    End Function

    ''' <summary>
    ''' Resets the parameters, calls spMeldeVioPLDept, and records conditions only when rows came
    ''' back; any exception is appended as an error and the view, possibly empty, is still returned.
    ''' </summary>
    Private Function getData() As DataView
      Dim dv As New DataView
      Try

        ' The 0L and -1L passed here are the values used for a blank entry, so a blank
        ' GLCompanyKey falls into the all-companies case below.
        useGLCompany = u.OverrideBlank(parms("UseGLCompany"), 0L, "") <> 0L
        glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), -1L, "")
        Dim intDateRangeKey As Integer = CInt(u.OverrideBlank(parms("DateRangeKey"), 0L, ""))

        ' Clears parameters left by an earlier call, since both loaders add the same names.
        db.RemoveParameters()
        db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        If useGLCompany Then
          db.AddParameter("@GLCompanyKey", glCompanyKey)
        Else
          db.AddParameter("@GLCompanyKey", -1L)
        End If
        db.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
        db.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
        db.AddParameter("@SalesPersonKey", SqlDbType.Int, u.DBValue(parms("SalesPersonKey")))
        db.AddParameter("@AccountManagerKey", SqlDbType.Int, u.DBValue(parms("AccountManagerKey")))
        db.AddParameter("@Debug", 0L)
        dv = db.ExecuteDataView("spMeldeVioPLDept")
        If db.Populated Then

          ' DateRangeKey 0 gives one all-dates condition; any other key, for example 3, gives two
          ' conditions with StartDate and EndDate formatted for the current culture.
          If intDateRangeKey = 0 Then
            addCondition("|35078|Date Range: All |")
          Else
            addCondition("|35079|Start Date |" & u.FormatDate(parms("StartDate"), culture))
            addCondition("|35080|End Date |" & u.FormatDate(parms("EndDate"), culture))
          End If

          If useGLCompany Then
            Dim dr As DataRow
            ' -1 and 0 get fixed texts; only other keys call GetGLCompanyRow, whose row supplies
            ' the company name condition and the logo.
            Select Case glCompanyKey
              Case -1
                addCondition("|35081|All Companies|")
              Case 0
                addCondition("|35082|Company Is Blank|")
              Case Else
                dr = gl.GetGLCompanyRow(glCompanyKey)
                addCondition("|35083|Company: |" & u.OverrideNull(dr("GLCompanyName"), ""))
                glReportLogo = u.OverrideNull(dr("ReportLogo"), "")
            End Select
          End If


        Else
          appendError("No Data Found")
        End If

      Catch ex As Exception
        appendError(ex.Message)
      End Try

      Return dv

    End Function

    ''' <summary>
    ''' Mirrors getData but uses ExecuteDataset, adds sales person and account manager conditions,
    ''' and returns only the first table.
    ''' </summary>
    Private Function getDataForScreen() As DataTable
      Dim ds As New DataSet

      Try
        useGLCompany = u.OverrideBlank(parms("UseGLCompany"), 0L, "") <> 0L
        glCompanyKey = u.OverrideBlank(parms("GLCompanyKey"), -1L, "")
        Dim intDateRangeKey As Integer = CInt(u.OverrideBlank(parms("DateRangeKey"), 0L, ""))
        ' These names come from the request, not the query result, and a blank name adds no
        ' condition below.
        Dim strSalesPerson As String = u.OverrideBlank(parms("SalesPersonName"), "")
        Dim strAccountManger As String = u.OverrideBlank(parms("AccountManagerName"), "")

        db.RemoveParameters()
        db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
        If useGLCompany Then
          db.AddParameter("@GLCompanyKey", glCompanyKey)
        Else
          db.AddParameter("@GLCompanyKey", -1L)
        End If
        db.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
        db.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
        db.AddParameter("@SalesPersonKey", SqlDbType.Int, u.DBValue(parms("SalesPersonKey")))
        db.AddParameter("@AccountManagerKey", SqlDbType.Int, u.DBValue(parms("AccountManagerKey")))
        db.AddParameter("@Debug", 0L)
        ds = db.ExecuteDataset("spMeldeVioPLDept")
        If db.Populated Then

          If intDateRangeKey = 0 Then
            addCondition("|35078|Date Range: All |")
          Else
            addCondition("|35079|Start Date |" & u.FormatDate(parms("StartDate"), culture))
            addCondition("|35080|End Date |" & u.FormatDate(parms("EndDate"), culture))
          End If

          If useGLCompany Then
            Dim dr As DataRow
            Select Case glCompanyKey
              Case -1
                addCondition("|35081|All Companies|")
              Case 0
                addCondition("|35082|Company Is Blank|")
              Case Else
                dr = gl.GetGLCompanyRow(glCompanyKey)
                addCondition("|35083|Company: |" & u.OverrideNull(dr("GLCompanyName"), ""))
                glReportLogo = u.OverrideNull(dr("ReportLogo"), "")
            End Select
          End If

          If strSalesPerson.Length > 0 Then addCondition("|35084|Sales Person: |" & strSalesPerson)
          If strAccountManger.Length > 0 Then addCondition("|35085|Account Manager: |" & strAccountManger)

        Else
          appendError("No Data Found")
        End If


      Catch ex As Exception
        appendError(ex.Message)
      End Try

      ' An exception before ExecuteDataset leaves the DataSet with no tables, so an empty table is
      ' returned instead of indexing Tables(0).
      If ds.Tables.Count = 0 Then Return New DataTable
      Return ds.Tables(0)

    End Function
  End Class
End Namespace
