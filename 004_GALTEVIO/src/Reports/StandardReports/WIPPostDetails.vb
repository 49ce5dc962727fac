' Lists the transactions behind one WIP posting on an accrual basis. WIPPostingKey is passed as
' the entity key for the entity 'WIP', and the rows reuse the rptWIPPost layout with no conditions
' shown.
Imports GALTEVIO.Framework
Imports GALTEVIO.Reports.Framework

Namespace Reports.StandardReports
Public Class WIPPostDetails : Inherits StandardReportBase
    Private db As GALTEVIO.Framework.DAL = d
  Public Overrides Function run(ByVal request As com.TheSilentGroup.Fluorine.ASObject) As com.TheSilentGroup.Fluorine.ASObject
    Dim aspxCaller As Boolean = OverrideBlank(request("aspxCaller"), False)
    If Not initReport(request, aspxCaller) Then Return response
    reportName = "WIPPostDetails"

    rpt = New rptWIPPost

    db.RemoveParameters()
    db.AddParameter("@Entity", "WIP")
    db.AddParameter("@EntityKey", parms.Item("WIPPostingKey"))
    db.AddParameter("@Basis", "ACCRUAL")
    dv = db.ExecuteDataView("sptTransactionGetPUList")
    ' An empty filter keeps every returned row; no sort is set, so rows keep the procedure's
    ' order.
    dv.RowFilter = ""

    If db.Populated Then
      rpt.DataSource = dv
    Else
      appendError("No Data Found", "row", "", "")
    End If

    If Not errorsExist Then runReport()
    setEndTime()
    Return response

  End Function
End Class
End Namespace
