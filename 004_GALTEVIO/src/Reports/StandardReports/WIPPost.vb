' Prints an existing WIP posting. The posting header is read by WIPPostingKey to supply the
' posting date, the through date and the comment as conditions. The posting's lines are then
' fetched, sorted and bound to an rptWIPPost layout.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class WIPPost : Inherits StandardReportBase
    Private db As GALTEVIO.Framework.DAL = d
  Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    loadLanguage("{'S_35500':{'text':'Posting Date: ','DE':'Buchungsdatum: ','stringKey':35500,'ES':'Fecha de contabilización: ','FR':'Date d’affichage: '},'S_35501':{'text':'Select Transactions Through: ','DE':'Wählen Sie Transaktionen durch: ','stringKey':35501,'ES':'Seleccione Transacciones a través de: ','FR':'Sélectionnez les transactions par : '}}")
    Dim aspxCaller As Boolean = OverrideBlank(request("aspxCaller"), False)
    If Not initReport(request, aspxCaller) Then Return response
    reportName = "WIPPost"

    rpt = New rptWIPPost
    ' The posting key is taken from parms with no default; the header row is read only to build
    ' the conditions.
    db.AddParameter("@WIPPostingKey", SqlDbType.Int, parms.Item("WIPPostingKey"))

    Dim dr As DataRow = db.ExecuteDataRow("sptWIPPostingGet")
    If db.Populated Then
      addCondition("|35500|Posting Date: |" & FormatDate(dr("PostingDate"), culture), 100)
      addCondition("|35501|Select Transactions Through: |" & FormatDate(dr("SelectThroughDate"), culture), 100)
      addCondition(OverrideNull(dr("Comment")), 100)
    End If

    dv = db.ExecuteDataView("spRptWIPPosting")
    dv.RowFilter = ""
    ' Lines are ordered by account, then GL company, class, company, office, department, project
    ' and transaction.
    dv.Sort = "AccountNumber, GLCompanyName, ClassName, CompanyName, OfficeName, DepartmentName, ProjectNumber, TransactionKey"

    If db.Populated Then
      rpt.conditions = conditions
      rpt.DataSource = dv
    Else
      appendError("No Data Found", "row", "", "")
    End If

    If Not errorsExist Then runReport()

    ' Records the end time and returns the response field directly instead of calling setResponse.
    setEndTime()
    Return response

  End Function

End Class
End Namespace
