' Previews a WIP posting to the GL before it is made. Posting and through dates, the header GL
' company, the opening-transaction flag and the exchange rate come from parms and are passed to
' spRptGLPrePostWIP. A negative return value becomes an error message for the user, and only a
' non-negative one leads to sorting and binding the preview rows. The conditions for both dates
' are added before the call, so they exist on either path.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class WIPPrePost : Inherits StandardReportBase
    Private db As GALTEVIO.Framework.DAL = d
  Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    loadLanguage("{'S_35503':{'text':'Select Transactions Through: ','DE':'Wählen Sie Transaktionen durch: ','stringKey':35503,'ES':'Seleccione Transacciones a través de: ','FR':'Sélectionnez les transactions par : '},'S_35502':{'text':'Posting Date: ','DE':'Buchungsdatum: ','stringKey':35502,'ES':'Fecha de contabilización: ','FR':'Date d’affichage: '}}")
    Dim aspxCaller As Boolean = OverrideBlank(request("aspxCaller"), False)
    If Not initReport(request, aspxCaller) Then Return response
    reportName = "WIPPrePost"

    rpt = New rptWIPPost

    Dim dtePostingDate As String = OverrideBlank(parms.Item("PostingDate"), "")
    Dim dteThroughDate As String = OverrideBlank(parms.Item("ThroughDate"), "")
    Dim lngHeaderGLCompanyKey As Long = OverrideBlank(parms.Item("GLCompanyKey"), 0)
    Dim bOpeningTransaction As Short = OverrideBlank(parms.Item("OpeningTransaction"), 0)
    Dim iReportOpt As Integer = OverrideBlank(parms.Item("ReportOption"), 0)
    ' The exchange rate falls back to 1 when blank.
    Dim dblGLCExchangeRate As Double = OverrideBlank(parms.Item("GLCExchangeRate"), 1, , 6)

    db.CommandTimeOut = 2400
    db.RemoveParameters()
    db.RemoveParameters()

    db.AddParameter("@CompanyKey", SqlDbType.Int, companyKey)
    ' Dates stay strings here and are sent as DateTime parameters; a blank date is passed as an
    ' empty string.
    db.AddParameter("@PostingDate", SqlDbType.DateTime, dtePostingDate)
    db.AddParameter("@ThroughDate", SqlDbType.DateTime, dteThroughDate)
    db.AddParameter("@HeaderGLCompanyKey", SqlDbType.Int, lngHeaderGLCompanyKey)
    db.AddParameter("@UserKey", SqlDbType.Int, userKey)
    db.AddParameter("@OpeningTransaction", SqlDbType.TinyInt, 16, bOpeningTransaction)
    db.AddParameter("@GLCExchangeRate", dblGLCExchangeRate)
    ' This output parameter is read only for return code -6, where it names the GL company whose
    ' mapping is missing.
    db.AddParameter("@oErrICTGLCompanyKey", SqlDbType.Int, ParameterDirection.Output)

    addCondition("|35502|Posting Date: |" & FormatDate(dtePostingDate, culture), 100)
    addCondition("|35503|Select Transactions Through: |" & FormatDate(dteThroughDate, culture), 100)
    dv = db.ExecuteDataView("spRptGLPrePostWIP")

    ' Each known negative code maps to one message, and any appended error stops runReport below.
    If db.ReturnValue < 0 Then
      Select Case db.ReturnValue
        Case -99
          appendError("There was an error posting to the GL", "row", "", "")
        Case -1
          appendError("You have not selected the option to track WIP in the GL", "row", "", "")
        Case -2
          appendError("The posting date is before the GL Closing Date", "row", "", "")
        Case -3
          appendError("Not all of the control accounts have been specified", "row", "", "")
        Case -4
          appendError("Not all vendor invoices have items specified, or there are some items without expense accounts", "row", "", "")
        Case -5
          appendError("Not all vendor invoices have items specified, or there are some items without sales accounts", "row", "", "")
        Case -6
          ' A mapped key that is null or 0 gives the general message instead of a company name.
          Dim lngMappedGLCompanyKey As Long = OverrideNull(db.GetParameterValue("@oErrICTGLCompanyKey"), 0)
          If lngMappedGLCompanyKey > 0 Then
            Dim strMappedGLCompany As String = f.GetGLCompanyName(lngMappedGLCompanyKey)
            appendError("A GL Company mapping is missing for " & strMappedGLCompany, "row", "", "")
          Else
            appendError("Some GL Company mappings are missing", "row", "", "")
          End If
      End Select
    Else
      ' Rows are sorted by transaction first, so each transaction's lines stay together, unlike
      ' the account-first order of the posted report.
      dv.Sort = "TransactionKey, AccountNumber, GLCompanyName, ClassName, CompanyName, OfficeName, DepartmentName, ProjectNumber"

      If db.Populated Then
        rpt.conditions = conditions
        rpt.DataSource = dv
      Else
        appendError("No Data Found", "row", "", "")
      End If
    End If
    ' The report renders only when no error was appended, then the end time is recorded.
    If Not errorsExist Then runReport()

    setEndTime()
    Return response

  End Function

End Class
End Namespace
