' Produces a billing report for the current company over an optional date range, using the stored
' procedure spRptVelvaLixBilling. Each supplied date is shown as a localized condition and also
' passed as a parameter. The report runs only when the procedure returns data and no error was
' recorded.
Namespace Reports.StandardReports

  Public Class VelvaLixBilling
    Inherits GALTEVIO.Reports.Framework.StandardReportBase

    Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject

      LoadLanguage("{'S_35040':{'text':'End Date: ','DE':'Enddatum: ','stringKey':35040,'ES':'Fecha de finalización: ','FR':'Date de fin: '},'S_35039':{'text':'Start Date: ','DE':'Startdatum: ','stringKey':35039,'ES':'Fecha de inicio: ','FR':'Date de début: '}}")
      '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      'LOAD THE COMMON REPORT DEFINITION REQUIREMENTS
      ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
      If Not initReport(request, False, False) Then
        Return response
      End If
      reportName = "VelvaLixBilling"
      rpt = New rptVelvaLixBilling

      ' A date missing from parms adds no condition, but its parameter is still added below with
      ' whatever u.DBValue produces for the blank value.
      If u.ValueExists(parms("StartDate")) Then
        addCondition("|35039|Start Date: |" & (u.FormatDate(parms("StartDate"), culture, 0)), 100)
      End If
      If u.ValueExists(parms("EndDate")) Then
        addCondition("|35040|End Date: |" & (u.FormatDate(parms("EndDate"), culture, 0)), 100)
      End If


      '''''''''''''''''''''''''''''''''''''''''''''
      'GET THE REPORT DATA
      '''''''''''''''''''''''''''''''''''''''''''''

      d.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
      d.AddParameter("@StartDate", SqlDbType.DateTime, u.DBValue(parms("StartDate")))
      d.AddParameter("@EndDate", SqlDbType.DateTime, u.DBValue(parms("EndDate")))
      dv = d.ExecuteDataView("spRptVelvaLixBilling")

      If d.Populated Then
        ' The conditions text gets its "Filter Criteria: " prefix only on this path. Without data,
        ' an error is recorded instead and runReport is skipped.
        rpt.conditions = ("Filter Criteria: " & conditions)
        rpt.DataSource = dv
      Else
        appendError("No Data Found", "row", "", "")  'otherwise generate error
      End If

      If Not errorsExist Then
        runReport()
      End If

      setEndTime()
      Return response

    End Function

  End Class


End Namespace
